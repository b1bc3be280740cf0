' Lays out one 袋とじ page on the print preview's XlsxReport1 cell grid: the page number, a header
' and footer per tile, and each tile's block of photos with title and comment cells.
' Layout4DrawingFor袋とじ moves a cell cursor (TX column, TY row) through the tiles and works out
' each photo's number from its tile and grid slot. For each photo it either draws the picture, tag
' and frames onto the canvas, or, for MM_ExcelSave output, records where the picture goes through
' SetExcelSavePicInfo. When only a single tile is laid out, it then calls
' Layout4CellAttributeResetFor袋とじ, which follows the same cursor walk with the module-level mTate
' and mYoko and clears the cells of tiles whose row or column index is 1. Both methods depend on
' shared module state: ColS, ColE, RowH and rowF give tile bounds, and PicArray, TitleArray,
' HeaderArray and FooterArray hold the content.
Partial Module cPrintFolderEx

#Region "袋とじ"

    ''' <summary>
    ''' Draws tile (J, K) for J in 0..tmYoko across and K in 0..tmTate down. TCW, CmH and TmH are
    ''' passed ByRef, and GetExcelVar fills TmH and TCW again at entry, so the caller sees the
    ''' refreshed values. PreTotalPageNum shifts the printed page number, and PreTotalRow shifts
    ''' rows for the Excel-save records.
    ''' </summary>
    Private Sub Layout4DrawingFor袋とじ(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal tmTate As Integer, ByVal tmYoko As Integer, ByRef SheetNo As Integer, ByVal PageNum As Integer _
                               , ByRef TCW As Single, ByRef CmH As Single, ByRef TmH As Single, ByVal HFW As Single _
                               , ByVal PreTotalPageNum As Integer, ByVal tmpTotalPageNum As Integer, ByVal tmpTotalSheetNum As Integer, ByVal PreTotalRow As Integer) 'ver1.0.0.4
        Dim PicNo As Integer
        Dim K As Integer
        Dim j As Integer
        Dim I As Integer
        Dim i1 As Integer

        Dim PicX As Single
        Dim PicY As Single
        Dim PicW As Single
        Dim PicH As Single
        Dim PicMargin As Integer

        Dim TX As Integer
        Dim TY As Integer
        Dim tmpTX As Integer
        Dim tmpTY As Integer
        Dim TmpTX2 As Integer
        Dim TmpTY2 As Integer

        Dim str As String

        Dim FlagTitle As Boolean
        Dim FlagComment As Boolean
        Dim FlagFooter As Boolean
        Dim FlagHeader As Boolean

        Dim TitleMaxLine As Integer
        Dim tateNum As Integer 'ver1.0.0.2
        Dim yokoNum As Integer
        Dim keisen As Boolean
        Dim TotalPageKosu As Integer 'ver1.0.0.4
        Dim NW As Integer '名前の幅 ver1.0.0.6
        Dim FlagTY As Integer '1:縦位置、内外　2;縦位置、外内 ver1.0.0.8
        Dim TotalTPage As Integer '1頁の枚数　ver1.0.0.8
        ' Filled by SetColPicColTCFor袋とじ. The cursor below starts from tmpStartPicColLoc and
        ' tmpStartPicRowLoc, not from these arrays.
        Dim tmpStartRowLoc(1) As Integer '各頁の開始行位置
        Dim tmpStartColLoc(1) As Integer '各頁の開始列位置
        Dim tmpStartPicRowLoc As Integer '写真の開始行位置
        Dim tmpStartPicColLoc As Integer '写真の開始列位置
        ' This must run first: TitleMaxLine, TmH, TCW and NW are all read by the row arithmetic
        ' below. NW is added to TY only when comments are shown.
        GetExcelVar(Index, SheetNo, TitleMaxLine, TmH, TCW, NW) '属性を取り直す
        '写真のサイズを取得
        ExCopyPicScaling(emPicW, emPicH, CP)
        ' A nonzero photo style takes its margin from PicMarginSetting. Otherwise the margin is
        ' 100 for every output type.
        If GetPicStyle1(PageNum) <> 0 Then
            PicMargin = PicMarginSetting(CP, emPicW)
        Else
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then 'ver1.0.0.8
                PicMargin = 100
            Else
                PicMargin = 100
            End If
        End If
        FlagHeader = GetFlagHeader(PageNum)
        FlagTitle = GetFlagTitle(PageNum)
        FlagComment = GetFlagComment(PageNum)
        FlagFooter = GetFlagFooter(PageNum)
        tateNum = GetTateNum(PageNum) 'ver1.0.0.2
        yokoNum = GetYokoNum(PageNum)
        keisen = GetKeisenShow(PageNum)
        ' Offset added to every photo number, so this page continues numbering after the count
        ' GetTotalKosu returns for PageNum - 1.
        TotalPageKosu = GetTotalKosu(PageNum - 1)
        FlagTY = GetFlagTY(PageNum) 'ver1.0.0.8

        ' Number of photos in one tile. Each later tile's numbers are shifted by (J + K) times
        ' this value.
        TotalTPage = tateNum * yokoNum
        Call SetColPicColTCFor袋とじ(PageNum, tmpStartColLoc, tmpStartRowLoc) ' 項目と写真の開始列行位置
        ' Page-roll Excel save leaves room before the photo area: column 3, then row 2 when FlagTY
        ' is 0 and row 3 otherwise. Every other output starts at cell (1, 1).
        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageRollExcelSave) Then 'ver1.0.0.8
            If FlagTY = 0 Then
                tmpStartPicColLoc = 1 + 1 + 1 : tmpStartPicRowLoc = 1 + 1
            Else
                tmpStartPicColLoc = 1 + 1 + 1 : tmpStartPicRowLoc = 1 + 2
            End If
        Else
            tmpStartPicColLoc = 1 : tmpStartPicRowLoc = 1
        End If

        '頁数を出力
        With cPrinterSetting.PrintPreviewForm
            ' The page number is printed once per page, before any tile, with PreTotalPageNum
            ' added so numbering runs on across earlier output.
            VBReportPageNumShowFor袋とじ(.XlsxReport1, CP, PageNum + PreTotalPageNum, GetFlagTY(PageNum), tmpTotalPageNum, TitleMaxLine, NW)
            ' TY and TX are the row and column cursor for the current photo cell. They are moved
            ' in place and reset at tile boundaries, not recomputed from scratch.
            TY = tmpStartPicRowLoc
            TX = tmpStartPicColLoc 'ver1.0.0.8
            ' J is the tile column and K the tile row. The header and footer entry is PageNum + J
            ' + K, and the photo block offset is (J + K) * TotalTPage.
            For J = 0 To tmYoko
                For K = 0 To tmTate
                    '見出し
                    If FlagHeader = True Then
                        '項目見出し
                        If HeaderArray(PageNum + J + K) <> String.Empty Then 'ver1.0.0.2
                            Call DrawHeaderRTFText(ColS(J), RowH(K), PageNum + J + K, HFW, CP)
                        End If
                        ' The header frame is drawn even when the header text is empty, so the
                        ' header box keeps its outline.
                        Call DrawHeaderOuterLine(CP, PageNum, ColS(J), RowH(K), HFW, GetHeadH(PageNum), Index, tmpTotalSheetNum, PreTotalRow)
                        ' The header takes two rows. A name column, when NW is nonzero, shifts the
                        ' photos one column right.
                        TY = TY + 2
                        If NW <> 0 Then TX = TX + 1 'ver1.0.0.8
                    Else
                        ' With no header, one spacer row is skipped only when TmH is nonzero.
                        If TmH <> 0 Then TY = TY + 1
                        If NW <> 0 Then TX = TX + 1 'ver1.0.0.8
                    End If

                    ' Saves the top-left photo cell of the tile, used to restore TY after each
                    ' column or TX after each row.
                    TmpTY2 = TY : TmpTX2 = TX
                    '項目
                    If FlagTYArray = True Then
                        ' Column-first fill: the outer loop walks columns and the inner loop fills
                        ' rows downward. With tateNum 3, TotalTPage 6, J + K = 1 and TotalTPage
                        ' offset 10, slot I = 1, i1 = 2 gives PicNo 3 + 2 + 1 + 6 + 10 = 22.
                        For I = 0 To yokoNum - 1
                            For i1 = 0 To tateNum - 1
                                PicNo = I * tateNum + i1 + 1 + (J + K) * TotalTPage + TotalPageKosu
                                str = PicArray(PicNo)
                                '写真がある場合　；ない場合　空白
                                If (str <> String.Empty) Or (PicIncludeAlphaBlendObject(Index, PicNo, CP)) Then 'ver1.0.0.8
                                    ' Excel save only records the picture against the absolute
                                    ' sheet row PreTotalRow + TY. Preview and print draw it
                                    ' straight onto the canvas.
                                    If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then 'ver1.0.0.8
                                        Call SetExcelSavePicInfo(Index, PicNo, tmpTotalSheetNum, PreTotalRow + TY, TX, _
                                                            emPicW, emPicH)
                                    Else
                                        ' ExCopyPicDraw and PreviewPicPositioning fill PicX, PicY,
                                        ' PicW and PicH in millimetres. These are scaled by
                                        ' CMillToTwipX and CMillToTwipY to twips when drawn inside
                                        ' cell (TX, TY).
                                        Call ExCopyPicDraw(PicX, PicY, PicW, PicH, emPicW, emPicH, PicMargin, PicNo, CP)
                                        '**************************************************************
                                        'ExCopyPicの大きさ設定。以後、写真の位置は、すべてExCopyPicを使用する
                                        'emPicW=ExCopyPic幅
                                        'emPicH
                                        '***************************************************************
                                        Call PreviewPicPositioning(PicX, PicY, PicW, PicH, emPicW, emPicH, PicNo)
                                        If Not ExCopyPicture Is Nothing Then
                                            .XlsxReport1.Pos(TX, TY, TX, TY).Canvas.Draw(ExCopyPicture, PicX * CMillToTwipX, PicY * CMillToTwipY, PicW * CMillToTwipX, PicH * CMillToTwipY, True)
                                        End If
                                    End If
                                Else
                                    ' A slot with no picture path and no alpha-blend object gets
                                    ' the blank-slot drawing instead.
                                    Call DrawYohaku(TX, TY, PageNum, PicNo)
                                End If
                                ' The frame and tag are drawn for every slot, filled or blank. The
                                ' tag reuses PicX through PicH as set by ExCopyPicTagDraw.
                                Call DrawPicBoxOuterLine(CP, PageNum, TX, TY, emPicW, emPicH)
                                Call ExCopyPicTagDraw(PicX, PicY, PicW, PicH, emPicW, emPicH, PicNo, CP)
                                If Not ExCopyPicTag Is Nothing Then
                                    .XlsxReport1.Pos(TX, TY, TX, TY).Canvas.Draw(ExCopyPicTag, PicX * CMillToTwipX, PicY * CMillToTwipY, PicW * CMillToTwipX, PicH * CMillToTwipY, True)
                                End If
                                ' Keeps the photo's own cell, because TY moves on to the title and
                                ' comment rows before VBReportDrawObject needs it.
                                tmpTX = TX : tmpTY = TY
                                ' Moves from the photo's top row past its emPicH rows and a
                                ' two-row gap to the title row.
                                TY = TY + emPicH + 2
                                If FlagTitle = True Then
                                    If TitleArray(PicNo) <> String.Empty Then 'ver1.0.0.2
                                        Call DrawTitleRTFText(TX, TY, PicNo, PageNum, TCW, TmH, CP)
                                    End If
                                    ' The title frame is drawn even when the title text is empty.
                                    Call DrawTitleOuterLine(CP, PageNum, TX, TY, TCW, TmH)
                                    If FlagComment = True Then
                                        TY = TY + 2
                                        If IsCommentEmpty(PicNo) = False Then
                                            Call DrawCommentRTFText(TX, TY, emtmpRows(Index)(SheetNo), PicNo, PageNum, keisen, TCW, CmH, CP)
                                        Else
                                            ' Ruled lines for an empty comment are drawn only on
                                            ' the preview and print canvas, never into an Excel
                                            ' save.
                                            If keisen = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then 'ver1.0.0.8
                                                Call DrawLine(PageNum, PicNo, TX, TY, CmH, TCW)
                                            End If
                                        End If
                                        Call DrawCommentOuterLine(CP, PageNum, PicNo, TX, TY, TCW, CmH, emtmpRows(Index)(SheetNo))
                                        ' In this column-first branch the comment block advances
                                        ' TY by NW plus two. With title shown, the next photo in
                                        ' the column starts emPicH + 2 + 2 + NW + 2 rows below.
                                        TY = TY + NW + 2
                                    Else
                                        ' Title without comment: only the two-row gap after the
                                        ' title is skipped.
                                        TY = TY + 2
                                    End If
                                Else
                                    If FlagComment = True Then 'ver1.0.0.8
                                        If IsCommentEmpty(PicNo) = False Then
                                            Call DrawCommentRTFText(TX, TY, emtmpRows(Index)(SheetNo), PicNo, PageNum, keisen, TCW, CmH, CP)
                                        Else
                                            If keisen = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then 'ver1.0.0.8
                                                Call DrawLine(PageNum, PicNo, TX, TY, CmH, TCW)
                                            End If
                                        End If
                                        Call DrawCommentOuterLine(CP, PageNum, PicNo, TX, TY, TCW, CmH, emtmpRows(Index)(SheetNo))
                                        TY = TY + NW + 2
                                    End If
                                End If
                                ' Other drawn objects are placed at the photo cell saved before
                                ' title and comment, and only for canvas output.
                                If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    Call VBReportDrawObject(Index, tmpTX, tmpTY, PicNo, 0, 0) 'ver1.0.0.8
                                End If
                            Next
                            ' The next column starts two columns right and back at the tile's top
                            ' photo row.
                            TX = TX + 2
                            TY = TmpTY2
                        Next
                    Else
                        '1列優先
                        For I = 0 To tateNum - 1 'ver1.0.0.8
                            For i1 = 0 To yokoNum - 1
                                ' Uses yokoNum as the stride, unlike the column-first branch,
                                ' which uses tateNum.
                                PicNo = I * yokoNum + i1 + 1 + (J + K) * TotalTPage + TotalPageKosu
                                str = PicArray(PicNo)
                                If (str <> String.Empty) Or (PicIncludeAlphaBlendObject(Index, PicNo, CP)) Then 'ver1.0.0.8
                                    '###################################### ver1.0.0.3
                                    If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then 'ver1.0.0.8
                                        Call SetExcelSavePicInfo(Index, PicNo, tmpTotalSheetNum, PreTotalRow + TY, TX, _
                                                            emPicW, emPicH)
                                    Else
                                        Call ExCopyPicDraw(PicX, PicY, PicW, PicH, emPicW, emPicH, PicMargin, PicNo, CP)
                                        '**************************************************************
                                        'ExCopyPicの大きさ設定。以後、写真の位置は、すべてExCopyPicを使用する
                                        'emPicW=ExCopyPic幅
                                        'emPicH
                                        '***************************************************************
                                        Call PreviewPicPositioning(PicX, PicY, PicW, PicH, emPicW, emPicH, PicNo)
                                        If Not ExCopyPicture Is Nothing Then
                                           .XlsxReport1.Pos(TX, TY, TX, TY).Canvas.Draw(ExCopyPicture, PicX * CMillToTwipX, PicY * CMillToTwipY, PicW * CMillToTwipX, PicH * CMillToTwipY, True)
                                        End If
                                    End If
                                Else
                                    Call DrawYohaku(TX, TY, PageNum, PicNo)
                                End If
                                Call DrawPicBoxOuterLine(CP, PageNum, TX, TY, emPicW, emPicH)
                                Call ExCopyPicTagDraw(PicX, PicY, PicW, PicH, emPicW, emPicH, PicNo, CP)
                                If Not ExCopyPicTag Is Nothing Then
                                    .XlsxReport1.Pos(TX, TY, TX, TY).Canvas.Draw(ExCopyPicTag, PicX * CMillToTwipX, PicY * CMillToTwipY, PicW * CMillToTwipX, PicH * CMillToTwipY, True)
                                End If
                                ' Same per-photo drawing as the column-first branch. The
                                ' difference lies in how TX and TY move afterwards.
                                tmpTX = TX : tmpTY = TY
                                TY = TY + emPicH + 2
                                If FlagTitle = True Then 'ver1.0.0.8
                                    If TitleArray(PicNo) <> String.Empty Then 'ver1.0.0.2
                                        Call DrawTitleRTFText(TX, TY, PicNo, PageNum, TCW, TmH, CP)
                                    End If
                                    Call DrawTitleOuterLine(CP, PageNum, TX, TY, TCW, TmH)
                                    If FlagComment = True Then
                                        TY = TY + 2
                                        If IsCommentEmpty(PicNo) = False Then
                                            Call DrawCommentRTFText(TX, TY, emtmpRows(Index)(SheetNo), PicNo, PageNum, keisen, TCW, CmH, CP)
                                        Else
                                            If keisen = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then 'ver1.0.0.8 
                                                Call DrawLine(PageNum, PicNo, TX, TY, CmH, TCW)
                                            End If
                                        End If
                                        Call DrawCommentOuterLine(CP, PageNum, PicNo, TX, TY, TCW, CmH, emtmpRows(Index)(SheetNo))
                                    End If
                                Else
                                    If FlagComment = True Then
                                        If IsCommentEmpty(PicNo) = False Then
                                            Call DrawCommentRTFText(TX, TY, emtmpRows(Index)(SheetNo), PicNo, PageNum, keisen, TCW, CmH, CP)
                                        Else
                                            If keisen = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then 'ver1.0.0.8
                                                Call DrawLine(PageNum, PicNo, TX, TY, CmH, TCW)
                                            End If
                                        End If
                                        Call DrawCommentOuterLine(CP, PageNum, PicNo, TX, TY, TCW, CmH, emtmpRows(Index)(SheetNo))
                                    End If
                                End If
                                ' Moves right to the next photo in the same row. TY is then pulled
                                ' back to this row's top.
                                TX = TX + 2
                                If FlagTitle = True Then
                                    If FlagComment = True Then
                                        ' TY goes back up by exactly what was added for this
                                        ' photo, so the next photo in the row starts on the same
                                        ' row. That is emPicH+2, plus 2 more with title and
                                        ' comment. NW is never added inside this row, so it is
                                        ' not taken off here either.
                                        TY = TY - (emPicH + 4)
                                    Else
                                        TY = TY - (emPicH + 2)
                                    End If
                                Else
                                    TY = TY - (emPicH + 2)
                                End If
                                If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    Call VBReportDrawObject(Index, tmpTX, tmpTY, PicNo, 0, 0) 'ver1.0.0.8
                                End If
                            Next
                            ' After a full row, TX returns to the tile's first photo column.
                            TX = TmpTX2
                            If FlagTitle = True Then
                                If FlagComment = True Then
                                    ' Moves TY down to the next photo row: the photo height plus
                                    ' the gaps for title and comment, plus NW when comments
                                    ' are shown. With emPicH 10, NW 4 and both title and
                                    ' comment on, that is 4 + 10 + 6 = 20 rows.
                                    TY = TY + NW + (emPicH + 6)
                                Else
                                    ' Title only: the photo height, two rows to the title and two
                                    ' rows after it.
                                    TY = TY + (emPicH + 4)
                                End If
                            Else
                                If FlagComment = True Then
                                    ' Comment without title: the comment starts right at TY +
                                    ' emPicH + 2, so NW plus that step moves to the next row.
                                    TY = TY + NW + (emPicH + 4)
                                Else
                                    ' Neither title nor comment: the photo height plus the two-row
                                    ' gap.
                                    TY = TY + (emPicH + 2)
                                End If
                            End If
                        Next
                    End If
                    '見出し
                    If FlagFooter = True Then
                        '項目見出し
                        If FooterArray(PageNum + J + K) <> String.Empty Then
                            Call DrawFooterRTFText(ColS(J), rowF(K), PageNum + J + K, HFW, CP)
                        End If
                        ' Like the header, the footer frame is drawn even when the footer text is
                        ' empty.
                        Call DrawFooterOuterLine(CP, PageNum, ColS(J), rowF(K), HFW, GetFootH(PageNum), Index, tmpTotalSheetNum, PreTotalRow)
                    End If
                    ' With two tiles down, the lower tile starts at tmpStartPicColLoc, 5 rows
                    ' below rowF(0) in preview or plain export and 3 rows below it in page-roll
                    ' export.
                    If K = 0 And tmTate = 1 Then '縦1段目
                        ' After the top tile of a two-tile-high layout, the cursor drops to the
                        ' lower tile, just below the top tile's footer row rowF(0).
                        TX = tmpStartPicColLoc
                        TY = rowF(K)
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then 'ver1.0.0.8
                            TY = TY + 5                 'ver1.0.0.8
                        Else
                            TY = TY + 3                 'ver1.0.0.8
                        End If
                    Else
                        ' Any other tile starts from the original photo row. TX is left where the
                        ' column step below sets it.
                        TY = tmpStartPicRowLoc
                    End If
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                    End If
                Next
                ' After the left tile column of a two-wide layout, TX jumps past ColE(0). For
                ' example, with ColE(0) 20 and TCW nonzero in preview, TX becomes 21 + 3 = 24. In
                ' page-roll Excel save it becomes 21 + 1 = 22.
                If J = 0 And tmYoko = 1 Then '縦1段目
                    If TCW <> 0 Then 'ver1.0.0.3
                        ' Without a title column (TCW 0) the extra column past ColE is not
                        ' skipped.
                        TX = ColE(J) + 1
                    Else
                        TX = ColE(J)
                    End If
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then 'ver1.0.0.8
                        TX = TX + 3 'ver1.0.0.8
                    Else
                        TX = TX + 1 'ver1.0.0.8
                    End If
                End If
            Next
        End With 'ver1.0.0.8
        ' The cell reset runs only after a single-tile layout, and uses the module-level mTate and
        ' mYoko.
        If tmTate = 0 And tmYoko = 0 Then 'ver1.0.11
            Call Layout4CellAttributeResetFor袋とじ(Index, CP, SheetNo, PageNum, tmpStartPicRowLoc, tmpStartPicColLoc)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same tile and photo cell walk as the column-first drawing and clears cells, but
    ''' only in tiles whose row or column index is 1. Tile (0, 0) is never touched. It takes
    ''' StartCellRow and StartCellCol as the first photo cell.
    ''' </summary>
    Private Sub Layout4CellAttributeResetFor袋とじ(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal SheetNo As Integer, ByVal PageNum As Integer, ByVal StartCellRow As Integer, ByVal StartCellCol As Integer)
        Dim TX As Integer
        Dim TY As Integer
        Dim J As Integer
        Dim K As Integer
        Dim I As Integer
        Dim i1 As Integer
        Dim tmpStartPicColLoc(1) As Integer '写真を挿入する開始列行位置
        Dim tmpStartPicRowLoc(1) As Integer
        Dim TCW As Single
        Dim TmH As Single
        Dim CmtY As Integer
        Dim FlagTitle As Boolean
        Dim FlagComment As Boolean
        Dim FlagHeader As Boolean
        Dim FlagFooter As Boolean
        Dim TateNum As Integer
        Dim YokoNum As Integer
        FlagHeader = GetFlagHeader(PageNum)
        FlagTitle = GetFlagTitle(PageNum)
        FlagComment = GetFlagComment(PageNum)
        FlagFooter = GetFlagFooter(PageNum)
        Dim mPicTate As Integer
        Dim CmH As Integer
        TateNum = GetTateNum(PageNum)
        YokoNum = GetYokoNum(PageNum)
        ' The values GetExcelVar returns in third and sixth place are used here as the photo row
        ' span (mPicTate) and the comment row span (CmH).
        Call GetExcelVar(Index, SheetNo, mPicTate, TmH, TCW, CmH) 'ver1.0.0.9
        Call SetColPicColTCFor袋とじ(PageNum, tmpStartPicColLoc, tmpStartPicRowLoc)
        With cPrinterSetting.PrintPreviewForm
            '項目見出
            For J = 0 To mTate
                For K = 0 To mYoko
                    ' Only header and footer rows of tiles at index 1 are cleared, across each
                    ' tile's full ColS to ColE width.
                    If J = 1 Or K = 1 Then 'ver1.0.0.8
                        If FlagHeader = True Then
                            .XlsxReport1.Pos(ColS(K), RowH(J), ColE(K), RowH(J)).Clear()
                        End If
                        If FlagFooter = True Then
                            .XlsxReport1.Pos(ColS(K), rowF(J), ColE(K), rowF(J)).Clear()
                        End If
                    End If
                Next
            Next
            '項目
            TY = StartCellRow
            ' The cursor starts at the same photo origin the drawing used and moves by the same
            ' steps, so the cleared cells line up with what was laid out.
            TX = StartCellCol
            For J = 0 To mYoko
                For K = 0 To mTate
                    ' The header again takes two rows. Here the one-column shift depends on TCW,
                    ' not on NW as in the drawing.
                    If FlagHeader = True Then
                        If TCW = 0 Then
                            TY = TY + 2
                            TX = TX
                        Else
                            TY = TY + 2
                            TX = TX + 1
                        End If
                    Else
                        ' Without a header, one row is skipped only when TmH is nonzero, matching
                        ' the drawing.
                        If TmH = 0 Then
                            TY = TY
                        Else
                            TY = TY + 1
                        End If
                        If TCW = 0 Then
                            TX = TX
                        Else
                            TX = TX + 1
                        End If
                    End If
                    ' Keeps the tile's top photo row so each new column restarts there.
                    CmtY = TY
                    ' Column-first: the outer loop walks columns (YokoNum) and the inner loop
                    ' walks photos down each column (TateNum).
                    For I = 0 To YokoNum - 1
                        For i1 = 0 To TateNum - 1
                            ' Clears the photo cells from TY down to TY + mPicTate.
                            If J = 1 Or K = 1 Then 'ver1.0.0.8
                                .XlsxReport1.Pos(TX, TY, TX, TY + mPicTate).Clear()
                            End If
                            If FlagTitle = True Then
                                ' The title row lies mPicTate + 2 rows below the photo's top, and
                                ' only that single cell is cleared.
                                TY = TY + mPicTate + 2
                                If J = 1 Or K = 1 Then 'ver1.0.0.8
                                    .XlsxReport1.Pos(TX, TY, TX, TY).Clear()
                                End If
                                If FlagComment = True Then
                                    TY = TY + 2
                                    If J = 1 Or K = 1 Then 'ver1.0.0.8
                                        ' The comment block spans CmH + 1 rows from its first row.
                                        .XlsxReport1.Pos(TX, TY, TX, TY + CmH).Clear()
                                    End If
                                    ' Steps past the comment block and a two-row gap to the next
                                    ' photo in the column.
                                    TY = TY + CmH + 2
                                Else
                                    TY = TY + 2
                                End If
                            Else
                                If FlagComment = True Then
                                    TY = TY + mPicTate + 2
                                    If J = 1 Or K = 1 Then 'ver1.0.0.8
                                        .XlsxReport1.Pos(TX, TY, TX, TY + CmH).Clear()
                                    End If
                                    TY = TY + CmH + 2
                                Else
                                    ' Neither title nor comment: only the photo height and the gap
                                    ' are skipped.
                                    TY = TY + mPicTate + 2
                                End If
                            End If
                        Next
                        ' Next column of photos: two columns right, back at the tile's top row.
                        TX = TX + 2
                        TY = CmtY
                    Next
                    ' Moves to the lower tile using the same offsets from rowF(0) as the drawing:
                    ' 5 rows, or 3 in page-roll Excel save.
                    If K = 0 And mTate = 1 Then '1列のみ設定がある場合
                        TX = StartCellCol
                        TY = rowF(K)
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then 'ver1.0.0.8
                            TY = TY + 5                 'ver1.0.0.8
                        Else
                            TY = TY + 3                 'ver1.0.0.8
                        End If
                    Else
                        TY = StartCellRow
                    End If
                Next
                ' Steps past the left tile column in the same way as the drawing, so the
                ' right-hand tiles are cleared at the columns where they were drawn.
                If J = 0 And mYoko = 1 Then '縦1段目
                    If TCW <> 0 Then
                        TX = ColE(J) + 1
                    Else
                        TX = ColE(J)
                    End If
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then 'ver1.0.0.8
                        TX = TX + 3 'ver1.0.0.8
                    Else
                        TX = TX + 1 'ver1.0.0.8
                    End If
                End If
            Next
       End With
    End Sub
#End Region

End Module
