' Lays out a page spread of picture cells on the preview report sheet, or, for Excel save, records
' where each picture goes. It does this by moving a row cursor `a` and a column cursor `x` across
' header, title, picture, comment and footer cells. A spread holds (tmTate+1)×(tmYoko+1) page
' slots. Each slot gets a grid of tmTateNum×tmYokoNum picture cells, numbered row by row or column
' by column depending on cPublicVar.FlagTYArray. When both spread counts are zero,
' Layout2DrawingFor袋とじ ends by calling Layout2CellAttributeResetFor袋とじ, which repeats the
' column-by-column cursor steps from the same start cell and clears the cells of second-page
' slots. A change to a step size in one walk therefore needs the same change in the other, or the
' cleared cells stop matching the drawn ones.
Imports AxXlsxReport.AxXlsxReport

Partial Module cPrintFolderEx

    ''' <summary>
    ''' Draws one spread whose first page is PageNum. tmTate and tmYoko are inclusive loop bounds,
    ''' so a value of 1 means two pages in that direction. PreTotalPageNum shifts the printed page
    ''' number, and PreTotalRow shifts the rows recorded for Excel save so they continue below
    ''' earlier content.
    ''' </summary>
    Private Sub Layout2DrawingFor袋とじ(ByVal Index As Integer, _
                              ByVal CP As cPrinterSetting.vbReportOutPut, _
                              ByVal tmTate As Integer, _
                              ByVal tmYoko As Integer, _
                              ByVal SheetNo As Integer, _
                              ByVal PageNum As Integer, _
                              ByVal TCW As Single, ByVal CmH As Single, _
                              ByVal TmH As Single, ByVal HFW As Single, _
                              ByVal PreTotalPageNum As Integer, ByVal tmpTotalPageNum As Integer, ByVal tmpTotalSheetNum As Integer, ByVal PreTotalRow As Integer)
        Dim c, a, dummy_xRollColumnNum, dummy_xRollRowNum As Integer
        Dim th(1), tw(1) As Integer
        Dim x, y, i, j, PicNo, LayoutAreaMaxCellKosu As Integer
        Dim HFCopyMargin As Integer
        Dim PreTotalKosu As Integer
        Dim picL, picT, picW, picH As Single
        Dim CellPicH, CellPicW As Single
        Dim PicName As String
        Dim FlagComment, FlagHeader, FlagFooter, FlagTitle As Boolean
        Dim sKeisen As Boolean
        Dim tmCellH, tmTateNum, tmYokoNum As Integer
        Dim FlagRotate As Integer
        Dim SheetCellStartColumn, SheetCellStartRow, FreeCellColumn, FreeCellRow As Integer
        Dim BaseCol, BaseRow As Integer

        ' Fills tmCellH (rows per picture), the free cell used for the page number, and
        ' CellPicH/CellPicW, whose zero or nonzero values decide the one-row and one-column shifts
        ' below.
        GetExcelVar(Index, SheetNo, tmCellH, FreeCellRow, FreeCellColumn, CellPicH, CellPicW)

        ' emPicW and emPicH are the sizes passed to every title, picture, frame and tag call that
        ' follows.
        ExCopyPicScaling(emPicW, emPicH, CP)

        ' PageNum に対して計算する(ページ＝セル1つ)
        If GetPicStyle1(PageNum) <> 0 Then
            HFCopyMargin = PicMarginSetting(CP, emPicW)
        Else
            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                HFCopyMargin = 100
            Else
                HFCopyMargin = 100
            End If
        End If

        FlagHeader = GetFlagHeader(PageNum)
        FlagTitle = GetFlagTitle(PageNum)
        FlagComment = GetFlagComment(PageNum)
        FlagFooter = GetFlagFooter(PageNum)
        tmTateNum = GetTateNum(PageNum)
        tmYokoNum = GetYokoNum(PageNum)
        sKeisen = GetKeisenShow(PageNum)
        ' PreTotalKosu is the picture count of the pages before PageNum, so picture numbers
        ' continue from the previous page.
        PreTotalKosu = GetTotalKosu(PageNum - 1)
        FlagRotate = GetFlagTY(PageNum)
        ' Each page slot of the spread consumes this many picture numbers, which is why (y + c) is
        ' multiplied by it below.
        LayoutAreaMaxCellKosu = tmTateNum * tmYokoNum

        '■■■■■　イニシャライズ　■■■■■
        SetColPicColTCFor袋とじ(PageNum, tw, th)

        ' Start offsets for the cursor: Excel save with page roll gives column 1/row 1 when
        ' FlagRotate is 0 and column 0/row 2 otherwise; every other case gives column 0/row 1. The
        ' cursor also returns to these values between slots.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageRollExcelSave Then
            If FlagRotate = 0 Then
                dummy_xRollColumnNum = 1        'Ex0改良
                dummy_xRollRowNum = 1           'Ex0改良
            Else
                dummy_xRollColumnNum = 0        'Ex0改良
                dummy_xRollRowNum = 2           'Ex0改良
            End If
        Else
            dummy_xRollColumnNum = 0        'Ex0改良
            dummy_xRollRowNum = 1           'Ex0改良
        End If

        With cPrinterSetting.PrintPreviewForm.XlsxReport1

            ' The shown page number adds PreTotalPageNum, so numbering runs across earlier output;
            ' it is placed at FreeCellRow/FreeCellColumn.
            VBReportPageNumShowFor袋とじ(cPrinterSetting.PrintPreviewForm.XlsxReport1, _
                                                      CP, _
                                                      PageNum + PreTotalPageNum, _
                                                      cPageAttribute.GetFlagTY(PageNum), _
                                                      tmpTotalPageNum, _
                                                      FreeCellRow, _
                                                      FreeCellColumn)

            a = dummy_xRollRowNum                  'Ex0改良
            x = dummy_xRollColumnNum               'Ex0改良

            ' Header and footer text is looked up at PageNum + y + c; with tmTate = tmYoko = 0
            ' only PageNum itself is used.
            For y = 0 To tmYoko
                For c = 0 To tmTate
                    '■■■　ヘッダーー本体共通描画　ここで行わねば　■■■
                    If FlagHeader = True Then
                        '■　ヘッダー描画
                        If cPublicVar.HeaderArray(PageNum + y + c) <> vbNullString Then
                            DrawHeaderRTFText(ColS(y), RowH(c), PageNum + y + c, HFW, CP)
                        End If
                        DrawHeaderOuterLine(CP, PageNum, ColS(y), RowH(c), HFW, GetHeadH(PageNum), Index, tmpTotalSheetNum, PreTotalRow)
                        ' The header takes two rows, so the first cell starts two rows lower; the
                        ' one-column shift happens only when CellPicW is nonzero.
                        a = a + 2               'Ex0
                        If CellPicW <> 0 Then
                            x = x + 1       'Ex0
                        End If
                    Else
                        If CellPicH <> 0 Then
                            a = a + 1       'Ex0
                        End If
                        If CellPicW <> 0 Then
                            x = x + 1       'Ex0
                        End If
                    End If

                    ' BaseRow and BaseCol keep the slot's first cell so each column (or row) of
                    ' cells restarts from it.
                    BaseRow = a
                    BaseCol = x

                    If cPublicVar.FlagTYArray Then
                        For i = 0 To tmYokoNum - 1
                            For j = 0 To tmTateNum - 1
                                ' Column-major numbering: with tmTateNum=2, tmYokoNum=3,
                                ' PreTotalKosu=10 and y+c=0, the cells (i,j) = (0,0),(0,1),(1,0)
                                ' get 11, 12, 13, so numbers run down a column before moving
                                ' right.
                                PicNo = i * tmTateNum + j + 1 + (y + c) * LayoutAreaMaxCellKosu + PreTotalKosu

                                '■■■　枠・タイトル描画　■■■
                                If FlagTitle = True Then
                                    '■　タイトル描画
                                    If cPublicVar.TitleArray(PicNo) <> vbNullString Then
                                        DrawTitleRTFText(x + tw(y), a, PicNo, PageNum, emPicW, TmH, CP)
                                    End If
                                    DrawTitleOuterLine(CP, PageNum, x + tw(y), a, emPicW, TmH)
                                    ' In this branch the title's two rows are not given back, so
                                    ' the next cell in the column sits below both title and
                                    ' picture.
                                    a = a + 2         'Ex0
                                End If

                                PicName = cPublicVar.PicArray(PicNo)
                                ' A cell counts as filled when it has a picture name or
                                ' PicIncludeAlphaBlendObject reports an object for it; otherwise
                                ' DrawYohaku draws the empty cell.
                                If PicName <> "" OrElse PicIncludeAlphaBlendObject(0, PicNo, CP) Then
                                    If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                        ' Nothing is drawn for Excel save; the position is
                                        ' recorded with PreTotalRow + a so the row is counted from
                                        ' the top of the saved sheet.
                                        SetExcelSavePicInfo(Index, PicNo, tmpTotalSheetNum, PreTotalRow + a, x + tw(y), emPicW, emPicH)
                                    Else
                                        ExCopyPicDraw(picL, picT, picW, picH, emPicW, emPicH, HFCopyMargin, PicNo, CP)
                                        PreviewPicPositioning(picL, picT, picW, picH, emPicW, emPicH, PicNo)
                                        If ExCopyPicture IsNot Nothing Then
                                            ' Offsets and sizes from
                                            ' ExCopyPicDraw/PreviewPicPositioning are in
                                            ' millimetres; they are scaled by CMillToTwipX/Y and
                                            ' rounded by CInt, relative to the single cell at (x +
                                            ' tw(y), a).
                                            .Pos(x + tw(y), a, x + tw(y), a).Canvas.Draw(ExCopyPicture, _
                                                CInt(picL * cPublicVar.CMillToTwipX), _
                                                CInt(picT * cPublicVar.CMillToTwipY), _
                                                CInt(picW * cPublicVar.CMillToTwipX), _
                                                CInt(picH * cPublicVar.CMillToTwipY), _
                                                True)
                                        End If
                                    End If
                                Else
                                    DrawYohaku(x + tw(y), a, PageNum, PicNo)
                                End If

                                DrawPicBoxOuterLine(CP, PageNum, x + tw(y), a, emPicW, emPicH)
                                ' The tag overlay is requested for every cell, filled or empty,
                                ' and in every output mode; it is drawn only when one was
                                ' produced.
                                ExCopyPicTagDraw(picL, picT, picW, picH, emPicW, emPicH, PicNo, CP)
                                If ExCopyPicTag IsNot Nothing Then
                                    .Pos(x + tw(y), a, x + tw(y), a).Canvas.Draw(ExCopyPicTag, _
                                        CInt(picL * cPublicVar.CMillToTwipX), _
                                        CInt(picT * cPublicVar.CMillToTwipY), _
                                        CInt(picW * cPublicVar.CMillToTwipX), _
                                        CInt(picH * cPublicVar.CMillToTwipY), _
                                        True)
                                End If

                                ' The picture cell is saved before `a` and `x` move, so
                                ' VBReportDrawObject below gets the picture's own cell rather than
                                ' the next one.
                                SheetCellStartColumn = x + tw(y)
                                SheetCellStartRow = a

                                If FlagComment = True Then
                                    If Not IsCommentEmpty(PicNo) Then
                                        ' The comment sits two columns to the right of the th(y)
                                        ' offset, beside the picture column at tw(y).
                                        DrawCommentRTFText(x + th(y) + 2, a, emtmpRows(Index)(SheetNo), PicNo, PageNum, sKeisen, TCW, CmH, CP)
                                    ElseIf sKeisen And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                        DrawLine(PageNum, PicNo, x + th(y) + 2, a, CmH, TCW)
                                    End If
                                    DrawCommentOuterLine(CP, PageNum, PicNo, x + th(y) + 2, a, TCW, CmH, emtmpRows(Index)(SheetNo))
                                End If

                                ' Per-cell vertical step: picture rows plus 2. With tmCellH=10 and
                                ' a title, `a` goes 3 → 5 after the title → 17 for the next cell.
                                a = a + tmCellH + 2

                                If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    VBReportDrawObject(0, SheetCellStartColumn, SheetCellStartRow, PicNo, 0, 0)
                                End If
                            Next    '//row

                            ' A column of cells is two columns wide, or four with comments
                            ' (picture plus comment). `a` returns to BaseRow for the next column.
                            If FlagComment = True Then
                                x = x + 4
                            Else
                                x = x + 2
                            End If
                            a = BaseRow
                        Next    '//count

                    Else

                        For i = 0 To tmTateNum - 1
                            For j = 0 To tmYokoNum - 1
                                ' Row-major numbering: with tmTateNum=2, tmYokoNum=3,
                                ' PreTotalKosu=0 and y+c=0, row i=0 gets 1, 2, 3 and row i=1 gets
                                ' 4, 5, 6; with y+c=1 the same cells get 7 to 12.
                                PicNo = i * tmYokoNum + j + 1 + (y + c) * LayoutAreaMaxCellKosu + PreTotalKosu

                                '■■■　枠・タイトル描画　■■■
                                If FlagTitle = True Then
                                    '■　タイトル描画
                                    If cPublicVar.TitleArray(PicNo) <> vbNullString Then
                                        DrawTitleRTFText(x + tw(y), a, PicNo, PageNum, emPicW, TmH, CP)
                                    End If
                                    DrawTitleOuterLine(CP, PageNum, x + tw(y), a, emPicW, TmH)
                                    a = a + 2         'Ex0
                                End If

                                PicName = cPublicVar.PicArray(PicNo)
                                If PicName <> "" OrElse PicIncludeAlphaBlendObject(0, PicNo, CP) Then
                                    If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                        SetExcelSavePicInfo(Index, PicNo, tmpTotalSheetNum, PreTotalRow + a, x + tw(y), emPicW, emPicH)
                                    Else
                                        ExCopyPicDraw(picL, picT, picW, picH, emPicW, emPicH, HFCopyMargin, PicNo, CP)
                                        PreviewPicPositioning(picL, picT, picW, picH, emPicW, emPicH, PicNo)
                                        If ExCopyPicture IsNot Nothing Then
                                            .Pos(x + tw(y), a, x + tw(y), a).Canvas.Draw(ExCopyPicture, _
                                                CInt(picL * cPublicVar.CMillToTwipX), _
                                                CInt(picT * cPublicVar.CMillToTwipY), _
                                                CInt(picW * cPublicVar.CMillToTwipX), _
                                                CInt(picH * cPublicVar.CMillToTwipY), _
                                                True)
                                        End If
                                    End If
                                Else
                                    DrawYohaku(x + tw(y), a, PageNum, PicNo)
                                End If

                                DrawPicBoxOuterLine(CP, PageNum, x + tw(y), a, emPicW, emPicH)
                                ExCopyPicTagDraw(picL, picT, picW, picH, emPicW, emPicH, PicNo, CP)
                                If ExCopyPicTag IsNot Nothing Then
                                    .Pos(x + tw(y), a, x + tw(y), a).Canvas.Draw(ExCopyPicTag, _
                                        CInt(picL * cPublicVar.CMillToTwipX), _
                                        CInt(picT * cPublicVar.CMillToTwipY), _
                                        CInt(picW * cPublicVar.CMillToTwipX), _
                                        CInt(picH * cPublicVar.CMillToTwipY), _
                                        True)
                                End If

                                SheetCellStartColumn = x + tw(y)
                                SheetCellStartRow = a

                                If FlagComment = True Then
                                    ' `x` moves by 2 before the comment is drawn, so x + th(y)
                                    ' here lands on the same column as x + th(y) + 2 in the
                                    ' column-major branch.
                                    x = x + 2
                                    If Not IsCommentEmpty(PicNo) Then
                                        DrawCommentRTFText(x + th(y), a, emtmpRows(Index)(SheetNo), PicNo, PageNum, sKeisen, TCW, CmH, CP)
                                    ElseIf sKeisen And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                        DrawLine(PageNum, PicNo, x + th(y), a, CmH, TCW)
                                    End If
                                    DrawCommentOuterLine(CP, PageNum, PicNo, x + th(y), a, TCW, CmH, emtmpRows(Index)(SheetNo))
                                End If

                                ' The title rows are taken back so every cell in a row starts at
                                ' the same `a`; the title height is added once per row further
                                ' down.
                                If FlagTitle = True Then
                                    a = a - 2
                                End If
                                ' The second half of the per-cell step: 2 columns without
                                ' comments, 4 in total with them.
                                x = x + 2

                                If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    VBReportDrawObject(0, SheetCellStartColumn, SheetCellStartRow, PicNo, 0, 0)
                                End If
                            Next    '//row

                            ' Each row restarts at BaseCol and moves down by picture rows + 2, or
                            ' + 4 when a title occupies two more rows.
                            x = BaseCol
                            If FlagTitle = True Then
                                a = a + tmCellH + 4
                            Else
                                a = a + tmCellH + 2
                            End If
                        Next    '//count

                    End If

                    If FlagFooter = True Then
                        If cPublicVar.FooterArray(PageNum + y + c) <> vbNullString Then
                            ' The footer uses rowF(c) from the same spread row as the header's
                            ' RowH(c).
                            DrawFooterRTFText(ColS(y), rowF(c), PageNum + y + c, HFW, CP)
                        End If
                        DrawFooterOuterLine(CP, PageNum, ColS(y), rowF(c), HFW, GetFootH(PageNum), Index, tmpTotalSheetNum, PreTotalRow)
                    End If

                    ' tmTate > 1 の時はヘッダー開始位置を移動しない
                    If c = 0 And tmTate = 1 Then
                        x = dummy_xRollColumnNum                  'Ex0改良
                        a = rowF(c)

                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or (Not m_FlagPageRollExcelSave) Then
                            a = a + 5   'Ex0改良
                        Else
                            a = a + 3   'Ex0改良
                        End If
                    Else
                        a = dummy_xRollRowNum                  'Ex0改良
                    End If

                    '■■　次ページ描画のための初期化　■■
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                    End If

                Next    '//TT

                ' After the left one of two side-by-side pages, `x` jumps past ColE(0). It adds 1
                ' when CellPicW is nonzero, then 3 more, or only 1 more for Excel save with page
                ' roll.
                If y = 0 And tmYoko = 1 Then
                    If CellPicW <> 0 Then
                        x = ColE(y) + 1
                    Else
                        x = ColE(y)
                    End If

                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or (Not m_FlagPageRollExcelSave) Then
                        x = x + 3   'Ex0改良
                    Else
                        x = x + 1   'Ex0改良
                    End If
                End If
            Next    '//YY
        End With

        ' Only a single-page spread triggers the reset, and it gets the same start offsets so its
        ' walk begins exactly where drawing began.
        If tmTate = 0 And tmYoko = 0 Then
            Layout2CellAttributeResetFor袋とじ(Index, CP, SheetNo, PageNum, dummy_xRollRowNum, dummy_xRollColumnNum)
        End If

    End Sub

    ''' <summary>
    ''' Clears the header/footer rows and the title, picture and comment cells of every slot where y
    ''' = 1 or c = 1, over the module counts mTate/mYoko. Slot (0,0) is only walked to advance the
    ''' cursor. The local tmTate/tmYoko here are picture counts per page, not spread counts as in
    ''' the drawing method.
    ''' </summary>
    Private Sub Layout2CellAttributeResetFor袋とじ(ByVal Index As Integer, _
                                          ByVal CP As cPrinterSetting.vbReportOutPut, _
                                          ByVal SheetNo As Integer, _
                                          ByVal PageNum As Integer, _
                                          ByVal StartCellRow As Integer, _
                                          ByVal StartCellCol As Integer)
        Dim c, a As Integer
        Dim th(1), tw(1) As Integer
        Dim x, y As Integer
        Dim i, j As Integer
        Dim PicH, PicW As Single
        Dim FlagHeader, FlagTitle, FlagComment, FlagFooter As Boolean
        Dim CellH As Integer
        Dim tmTate, tmYoko As Integer

        FlagHeader = GetFlagHeader(PageNum)
        FlagTitle = GetFlagTitle(PageNum)
        FlagComment = GetFlagComment(PageNum)
        FlagFooter = GetFlagFooter(PageNum)
        tmTate = GetTateNum(PageNum)
        tmYoko = GetYokoNum(PageNum)
        ' This overload fills CellH and the PicH/PicW values that decide the one-row and
        ' one-column shifts, as CellPicH/CellPicW do in the drawing method.
        GetExcelVar(Index, SheetNo, CellH, PicH, PicW)
        SetColPicColTCFor袋とじ(PageNum, tw, th)

        With cPrinterSetting.PrintPreviewForm.XlsxReport1

            ' First pass: for each second-page slot, clears the whole header and footer row span
            ' from ColS to ColE.
            For y = 0 To mTate
                For c = 0 To mYoko

                    If y = 1 Or c = 1 Then

                        'ColS = 左位置
                        'ColE = 終了位置

                        If FlagHeader = True Then
                            .Pos(ColS(c), RowH(y), ColE(c), RowH(y)).Clear()
                        End If

                        If FlagFooter = True Then
                            .Pos(ColS(c), rowF(y), ColE(c), rowF(y)).Clear()
                        End If

                    End If
                Next    '//count
            Next    '//row

            ' Second pass: replays the drawing cursor from the same start cell, clearing only in
            ' second-page slots.
            a = StartCellRow
            x = StartCellCol

            For y = 0 To mYoko
                For c = 0 To mTate

                    '■■■　ヘッダーー本体共通描画　ここで行わねば　■■■
                    If FlagHeader = True Then
                        '■　ヘッダー
                        If PicW = 0 Then                '■　絵を使わない振り分け
                            a = a + 2
                            x = x + 0
                        Else
                            a = a + 2
                            x = x + 1       'Ex0
                        End If

                        ' ヘッダー行終了
                    Else
                        If PicH = 0 Then                 '■　絵を使わない振り分け
                            a = a
                        Else
                            a = a + 1
                        End If

                        If PicW = 0 Then                 '■　絵を使わない振り分け
                            x = x
                        Else
                            x = x + 1
                        End If
                    End If

                    ' `po` holds the slot's first-cell row so each column restarts there, like
                    ' BaseRow in the drawing method.
                    Dim po As Integer = a

                    ' Column-major order, the same as the FlagTYArray branch of the drawing
                    ' method: j steps across columns and i steps down cells.
                    For j = 0 To tmYoko - 1
                        For i = 0 To tmTate - 1
                            '■■■　枠・タイトル描画　■■■
                            If FlagTitle = True Then     '■　タイトル
                                If y = 1 Or c = 1 Then

                                    ' With a title the picture spans rows a + 2 to a + CellH + 2
                                    ' below the title row `a`, and both ranges are cleared before
                                    ' `a` moves down by 2.
                                    .Pos(x + tw(y), _
                                         a + 2, _
                                         x + tw(y), _
                                         a + CellH + 2).Clear()

                                    .Pos(x + tw(y), _
                                        a, _
                                        x + tw(y), _
                                        a).Clear()
                                End If
                                a = a + 2
                            Else
                                If y = 1 Or c = 1 Then

                                    .Pos(x + tw(y), _
                                         a, _
                                         x + tw(y), _
                                         a + CellH).Clear()

                                End If
                            End If
                            If FlagComment = True Then
                                If y = 1 Or c = 1 Then

                                    ' The comment column is x + th(y) + 2, the same column the
                                    ' drawing method used.
                                    .Pos(x + th(y) + 2, _
                                         a, _
                                         x + th(y) + 2, _
                                         a + CellH).Clear()
                                End If
                            End If
                            ' The same per-cell step as drawing: CellH picture rows plus 2.
                            a = a + CellH + 2
                        Next

                        ' The same column step as drawing: 4 columns with comments, otherwise 2.
                        If FlagComment = True Then                  '■　コメント
                            x = x + 4
                        Else
                            x = x + 2
                        End If

                        a = po
                    Next

                    ' Mirrors the stacked-page move of the drawing method, tested with mTate; the
                    ' second page starts below rowF(0) + 5, or + 3 for Excel save with page roll.
                    If c = 0 And mTate = 1 Then
                        x = StartCellCol
                        a = rowF(c)

                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or (Not m_FlagPageRollExcelSave) Then
                            a = a + 5   'Ex0
                        Else
                            a = a + 3   'Ex0
                        End If
                    Else
                        a = StartCellRow
                    End If
                Next

                ' Mirrors the side-by-side move past ColE(0), using PicW in place of CellPicW.
                If y = 0 And mYoko = 1 Then
                    If PicW <> 0 Then
                        x = ColE(y) + 1
                    Else
                        x = ColE(y)
                    End If

                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or (Not m_FlagPageRollExcelSave) Then
                        x = x + 3   'Ex0
                    Else
                        x = x + 1   'Ex0
                    End If
                End If
            Next
        End With
    End Sub


End Module
