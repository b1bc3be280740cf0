Imports Microsoft.Office.Interop.Excel
Partial Module cPrintFolderExExcel97

    ''' <summary>
    ''' tmTate and tmYoko are the upper bounds of the slot loops down and across, and the moves
    ''' between slots happen only when a bound equals 1. PreTotalPageNum and PreTotalRow are added
    ''' to the page number and to the picture row.
    ''' </summary>
    Private Sub Layout2DrawingFor袋とじExcel97( _
       ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, _
       ByVal tmTate As Integer, ByVal tmYoko As Integer, ByVal SheetNo As Integer, _
       ByVal PageNum As Integer, ByVal TCW As Single, _
       ByVal CmH As Single, ByVal TmH As Single, ByVal HFW As Single, _
       ByVal PreTotalPageNum As Integer, ByVal tmpTotalPageNum As Integer, ByVal tmpTotalSheetNum As Integer, ByVal PreTotalRow As Integer)

        Dim iPosX(1) As Integer '１頁印刷時の印刷開始列
        Dim iPosXT(1) As Integer 'Ｔ・Ｃ用列
        Dim k As Integer '頁番号
        Dim l As Integer '行番号
        Dim m As Integer '列番号
        Dim n As Integer

        Dim tmPic As String
        Dim tmPastRowCol As Integer
        Dim tmPastRowCol1 As Integer
        Dim tmSectionPastRowCol As Integer
        Dim tmSectionPastRowCol1 As Integer

        Dim ExCopyPicInPrevWForTagXPos As Single
        Dim ExCopyPicInPrevWForTagYPos As Single
        Dim ExCopyPicInPrevWForTagW As Single
        Dim ExCopyPicInPrevWForTagH As Single

        Dim ExStartRow As Integer
        Dim ExStartCol As Integer

        Dim sum As Integer
        Dim tmHeader As Boolean, tmTitle As Boolean, tmComment As Boolean, tmFooter As Boolean
        Dim tmWari As Boolean
        Dim sLeft1 As Single
        Dim sTop1 As Single
        Dim SectionI As Integer

        Dim tmTotalKosu As Integer
        Dim TotalCol As Integer
        Dim tmTotalRow As Integer
        Dim tmSheetRow As Integer

        Dim tmFlagTY As Integer

        ' The values GetExcelVar leaves in these variables drive all placement below. tmSheetRow
        ' is the row span of a picture, and sTop1 and sLeft1 matter only as zero or non-zero, each
        ' adding one spare row or column.
        GetExcelVar(Index, SheetNo, tmSheetRow, TotalCol, tmTotalRow, sTop1, sLeft1)

        ' ExCopyPicScaling gets emPicW, emPicH and the output target before any section is placed,
        ' and those two sizes then go to every picture, title and tag call.
        ExCopyPicScaling(emPicW, emPicH, CP)
        Dim tmPicMargin As Integer
        If GetPicStyle1(PageNum) <> 0 Then
            tmPicMargin = PicMarginSetting(CP, emPicW)
        Else
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then tmPicMargin = 100 Else tmPicMargin = 100
        End If

        tmHeader = GetFlagHeader(PageNum)
        tmTitle = GetFlagTitle(PageNum)
        tmComment = GetFlagComment(PageNum)
        tmFooter = GetFlagFooter(PageNum)

        Dim tmTateNum, tmYokoNum As Integer
        tmTateNum = GetTateNum(PageNum)
        tmYokoNum = GetYokoNum(PageNum)

        tmWari = GetKeisenShow(PageNum)

        ' tmTotalKosu is read for the previous page and is added to every SectionI below.
        tmTotalKosu = GetTotalKosu(PageNum - 1)

        tmFlagTY = GetFlagTY(PageNum)

        ' sum is the number of sections in one slot and steps SectionI from one slot to the next;
        ' for example, 3 down by 2 across gives 6.
        sum = tmTateNum * tmYokoNum

        '1頁単位で印刷情報をセットする。
        Call SetColPicColTCFor袋とじ(PageNum, iPosX, iPosXT)

        Dim ExStartAddRow, ExStartAddCol As Integer

        ' Start offsets differ only for an Excel save with m_FlagPageRollExcelSave set: 1 and 1
        ' when tmFlagTY is 0, and 0 and 2 otherwise. Every other case uses 0 and 1.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True Then
            If tmFlagTY = 0 Then

                ExStartAddRow = 1
                ExStartAddCol = 1
            Else
                ExStartAddRow = 0
                ExStartAddCol = 2
            End If
        Else
            ExStartAddRow = 0
            ExStartAddCol = 1
        End If

        ' All cell writes go through XlsReport1, and the page number PageNum + PreTotalPageNum is
        ' drawn once for the whole block before any slot.
        With cPrinterSetting.PrintPreviewForm.XlsReport1

            '頁の印刷
            Call VBReportPageNumShowFor袋とじExcel97(cPrinterSetting.PrintPreviewForm.XlsReport1, CP, PageNum + PreTotalPageNum, GetFlagTY(PageNum), tmpTotalPageNum, TotalCol, tmTotalRow)

            ' The start row takes ExStartAddCol and the start column takes ExStartAddRow, and this
            ' same pairing is used for the resets after each slot and for the clearing call; for a
            ' rolled Excel save with tmFlagTY non-zero, that gives row 2 and column 0.
            ExStartRow = ExStartAddCol
            ExStartCol = ExStartAddRow

            ' m walks slots across and n walks slots down. Header and footer text are looked up at
            ' PageNum + m + n, and ColS(m), RowH(n) and RowF(n) give the slot's header and footer
            ' cells.
            For m = 0 To tmYoko
                For n = 0 To tmTate

                    ' A header takes two rows, so the section grid starts two rows lower, and one
                    ' column further right when there is a left offset. DrawHeaderLogo runs even
                    ' when the header text is empty.
                    If tmHeader Then 'HeaderをExcel97でセット
                        If HeaderArray(PageNum + m + n) <> String.Empty Then
                            Call DrawHeaderRTFTextExcel97(ColS(m), RowH(n), PageNum + m + n, HFW, CP)
                        End If
                        Call DrawHeaderLogo(CP, PageNum, ColS(m), RowH(n), _
                                HFW, GetHeadH(PageNum), False, Index, tmpTotalSheetNum, PreTotalRow) 'ロゴの位置を考えて

                        'コメント・タイトルパーツ印刷開始行をＨｅａｄヘッダーの後にセット 
                        ExStartRow = ExStartRow + 2
                        If sLeft1 <> 0 Then ExStartCol = ExStartCol + 1
                    Else
                        ' Without a header, a non-zero top or left offset still pushes the grid
                        ' one row down or one column right.
                        If sTop1 <> 0 Then ExStartRow = ExStartRow + 1
                        If sLeft1 <> 0 Then ExStartCol = ExStartCol + 1
                    End If
                    ' These save the grid's top-left cell so that each column or row of sections
                    ' can restart from it.
                    tmSectionPastRowCol = ExStartRow
                    tmSectionPastRowCol1 = ExStartCol
                    ' FlagTYArray picks the fill order. This branch fills top to bottom within a
                    ' column and then moves right, while the Else branch fills left to right
                    ' within a row and then moves down.
                    If FlagTYArray = True Then
                        ' SectionI counts down each column first. With tmTateNum 3, tmYokoNum 2
                        ' (sum 6), l 1, k 2, m+n 1 and tmTotalKosu 10, it is 1*3 + 2 + 1 + 1*6 +
                        ' 10 = 22.
                        For l = 0 To tmYokoNum - 1
                            '列数のループ
                            For k = 0 To tmTateNum - 1
                                'ページ配列の初期位置を決定
                                SectionI = ((l * tmTateNum) + k + 1) + ((m + n) * sum) + tmTotalKosu

                                ' When titles are shown, two rows are reserved above the picture
                                ' whether or not this section has title text, so every section
                                ' keeps the same pitch.
                                If tmTitle = True Then
                                    If TitleArray(SectionI) <> String.Empty Then
                                        Call DrawTitleRTFTextExcel97(ExStartCol + iPosX(m), ExStartRow, SectionI, PageNum, emPicW, TmH, CP)
                                    End If
                                    ExStartRow = ExStartRow + 2
                                End If
                                ''''''''''''''''''''''''''''''''''''''''''''
                                tmPic = PicArray(SectionI)
                                If tmPic <> String.Empty Then
                                    ' A picture path is only recorded here, at the row made
                                    ' absolute by adding PreTotalRow. An empty path gets
                                    ' DrawYohakuExcel97 at the sheet-relative cell instead.
                                    Call SetExcelSavePicInfo(Index, SectionI, tmpTotalSheetNum, PreTotalRow + ExStartRow, ExStartCol + iPosX(m), emPicW, emPicH)
                                Else
                                    Call DrawYohakuExcel97(ExStartCol + iPosX(m), ExStartRow, PageNum, SectionI)
                                End If
                                ' After ExCopyPicTagDraw, the four tag values and ExCopyPicTag are
                                ' read. A tag image is drawn on the picture's top-left cell, with
                                ' its position and size scaled by CMillToTwipX and CMillToTwipY
                                ' and rounded by CInt.
                                Call ExCopyPicTagDraw(ExCopyPicInPrevWForTagXPos, ExCopyPicInPrevWForTagYPos, _
                                                      ExCopyPicInPrevWForTagW, ExCopyPicInPrevWForTagH, _
                                                      emPicW, emPicH, SectionI, CP)
                                If Not (ExCopyPicTag Is Nothing) Then

                                    .Pos(ExStartCol + iPosX(m), ExStartRow, ExStartCol + iPosX(m), ExStartRow).Canvas.Draw(ExCopyPicTag, _
                                                     CInt(ExCopyPicInPrevWForTagXPos * CMillToTwipX), _
                                                     CInt(ExCopyPicInPrevWForTagYPos * CMillToTwipY), _
                                                     CInt(ExCopyPicInPrevWForTagW * CMillToTwipX), _
                                                     CInt(ExCopyPicInPrevWForTagH * CMillToTwipY), True)
                                End If

                                tmPastRowCol = ExStartCol + iPosX(m)
                                tmPastRowCol1 = ExStartRow
                                ' The comment sits two columns right of iPosXT(m). Non-empty
                                ' comments are drawn, and empty ones get ruled lines only when
                                ' tmWari is set and the output is not an Excel save. The outer
                                ' frame is drawn for every section either way.
                                If tmComment Then
                                    If Not IsCommentEmpty(SectionI) Then
                                        Call DrawCommentRTFTextExcel97(ExStartCol + iPosXT(m) + 2, ExStartRow, emtmpRows(Index)(SheetNo), SectionI, PageNum, tmWari, TCW, CmH, CP) 'InnerLineよりも後ろにしないとだめかも
                                    ElseIf tmWari = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                        Call DrawLineExcel97(PageNum, SectionI, ExStartCol + iPosXT(m) + 2, ExStartRow, CmH, TCW)
                                    End If
                                    Call DrawCommentOuterLineExcel97(CP, PageNum, SectionI, ExStartCol + iPosXT(m) + 2, ExStartRow, TCW, CmH, emtmpRows(Index)(SheetNo))
                                End If
                                ' The next section down starts after the picture's tmSheetRow rows
                                ' plus a two-row gap, on top of any two title rows already added.
                                ExStartRow = ExStartRow + tmSheetRow + 2
                            Next
                            ' A column of sections is four columns wide with comments or two
                            ' without, and the row then returns to the grid's top.
                            If tmComment Then
                                ExStartCol = ExStartCol + 4
                            Else
                                ExStartCol = ExStartCol + 2
                            End If
                            ExStartRow = tmSectionPastRowCol
                        Next
                    Else
                        ' Here l is the row and k the column, so sections are numbered across
                        ' first; with tmYokoNum 2, l 1 and k 0, the number is 1*2 + 0 + 1 = 3
                        ' before the slot and tmTotalKosu offsets.
                        For l = 0 To tmTateNum - 1
                            '列数のループ
                            For k = 0 To tmYokoNum - 1
                                'ページ配列の初期位置を決定
                                SectionI = ((l * tmYokoNum) + k + 1) + ((m + n) * sum) + tmTotalKosu
                                If tmTitle = True Then
                                    If TitleArray(SectionI) <> String.Empty Then
                                        Call DrawTitleRTFTextExcel97(ExStartCol + iPosX(m), ExStartRow, SectionI, PageNum, emPicW, TmH, CP)
                                    End If
                                    ExStartRow = ExStartRow + 2
                                End If
                                ''''''''''''''''''''''''''''''''''''''''''''
                                tmPic = PicArray(SectionI)
                                If tmPic <> String.Empty Then
                                    Call SetExcelSavePicInfo(Index, SectionI, tmpTotalSheetNum, PreTotalRow + ExStartRow, ExStartCol + iPosX(m), emPicW, emPicH)
                                Else
                                    Call DrawYohakuExcel97(ExStartCol + iPosX(m), ExStartRow, PageNum, SectionI)
                                End If
                                Call ExCopyPicTagDraw(ExCopyPicInPrevWForTagXPos, ExCopyPicInPrevWForTagYPos, _
                                                      ExCopyPicInPrevWForTagW, ExCopyPicInPrevWForTagH, _
                                                      emPicW, emPicH, SectionI, CP)
                                If Not (ExCopyPicTag Is Nothing) Then
                                    .Pos(ExStartCol + iPosX(m), ExStartRow, ExStartCol + iPosX(m), ExStartRow).Canvas.Draw(ExCopyPicTag, _
                                                   CInt(ExCopyPicInPrevWForTagXPos * CMillToTwipX), _
                                                   CInt(ExCopyPicInPrevWForTagYPos * CMillToTwipY), _
                                                   CInt(ExCopyPicInPrevWForTagW * CMillToTwipX), _
                                                   CInt(ExCopyPicInPrevWForTagH * CMillToTwipY), True)
                                End If

                                tmPastRowCol = ExStartCol + iPosX(m)
                                tmPastRowCol1 = ExStartRow
                                If tmComment Then
                                    ' The column moves two right before the comment, so the
                                    ' comment lands at the same offset as in the other branch.
                                    ' Together with the two columns added after the section, each
                                    ' section is four columns wide with comments and two without.
                                    ExStartCol = ExStartCol + 2
                                    If Not IsCommentEmpty(SectionI) Then
                                        Call DrawCommentRTFTextExcel97(ExStartCol + iPosXT(m), ExStartRow, emtmpRows(Index)(SheetNo), SectionI, PageNum, tmWari, TCW, CmH, CP) 'InnerLineよりも後ろにしないとだめかも
                                    ElseIf tmWari = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                        Call DrawLineExcel97(PageNum, SectionI, ExStartCol + iPosXT(m), ExStartRow, CmH, TCW)
                                    End If
                                    Call DrawCommentOuterLineExcel97(CP, PageNum, SectionI, ExStartCol + iPosXT(m), ExStartRow, TCW, CmH, emtmpRows(Index)(SheetNo))
                                End If
                                ' This takes back the title's two rows so the next section in this
                                ' row starts at the same top.
                                If tmTitle = True Then
                                    ExStartRow = ExStartRow - 2
                                End If
                                ExStartCol = ExStartCol + 2
                            Next
                            ' After a row of sections, the column returns to the first one and the
                            ' row drops tmSheetRow + 4 with titles (two title rows plus the gap)
                            ' or tmSheetRow + 2 without.
                            ExStartCol = tmSectionPastRowCol1

                            If tmTitle = True Then
                                ExStartRow = ExStartRow + tmSheetRow + 4
                            Else
                                ExStartRow = ExStartRow + tmSheetRow + 2

                            End If

                        Next
                    End If
                    'Footerの印刷
                    If tmFooter Then
                        ' The footer goes at RowF(n), and DrawFooterLogo runs even when the footer
                        ' text is empty.
                        If FooterArray(PageNum + m + n) <> String.Empty Then
                            Call DrawFooterRTFTextExcel97(ColS(m), RowF(n), PageNum + m + n, HFW, CP)
                        End If
                        Call DrawFooterLogo(CP, PageNum, ColS(m), RowF(n), _
                                 HFW, GetFootH(PageNum), False, Index, tmpTotalSheetNum, PreTotalRow)
                    End If
                    ' To move to the lower slot, the column returns to its left start and the row
                    ' starts below the upper footer. It goes 5 rows down for printing and unrolled
                    ' saves and 3 for a rolled Excel save, so RowF(0) = 40 gives 45 or 43.
                    ' Otherwise only the row resets and the column is kept.
                    If n = 0 And tmTate = 1 Then
                        ExStartCol = ExStartAddRow
                        ExStartRow = RowF(n)
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                            ExStartRow = ExStartRow + 5
                        Else
                            ExStartRow = ExStartRow + 3
                        End If
                    Else
                        ExStartRow = ExStartAddCol
                    End If
                Next
                ' The right-hand slot starts after ColE(0), one column further with a left offset,
                ' then 3 more, or 1 for a rolled Excel save. For example, ColE(0) = 20 with a left
                ' offset while printing gives 24.
                If m = 0 And tmYoko = 1 Then
                    If sLeft1 <> 0 Then
                        ExStartCol = ColE(m) + 1
                    Else
                        ExStartCol = ColE(m)
                    End If
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                        ExStartCol = ExStartCol + 3
                    Else
                        ExStartCol = ExStartCol + 1
                    End If
                End If
            Next
        End With
        ' Only a single drawn slot, with both bounds 0, triggers the clearing pass, and it gets
        ' the start row and column in the same pairing used above.
        If tmTate = 0 And tmYoko = 0 Then
            Call Layout2CellAttributeResetFor袋とじExcel97(Index, CP, SheetNo, PageNum, ExStartAddCol, ExStartAddRow)
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' Clears every slot in a second row or column, sized by the module's mTate and mYoko, using
    ''' the column-by-column header, title, picture and comment geometry of the drawing. cPosY holds
    ''' a column number and eY a row number, and the start values must match the ones the drawing
    ''' used.
    ''' </summary>
    Private Sub Layout2CellAttributeResetFor袋とじExcel97( _
       ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal SheetNo As Integer, ByVal PageNum As Integer, ByVal StartCellRow As Integer, ByVal StartCellCol As Integer)

        Dim iPosX(1) As Integer
        Dim iPosXT(1) As Integer '１頁印刷時の印刷開始列
        Dim k As Integer '頁番号
        Dim l As Integer '行番号
        Dim m As Integer '列番号

        Dim n As Integer

        'タイトルパーツの印刷開始行
        Dim cPosY As Integer

        Dim eY As Integer

        Dim tmHeader As Boolean
        Dim tmTitle As Boolean
        Dim tmComment As Boolean
        Dim tmFooter As Boolean

        Dim sLeft1 As Single
        Dim sTop1 As Single
        Dim tmSheetRow As Integer
        Dim tmPastRowCol As Integer
        Dim tmTateNum As Integer
        Dim tmYokoNum As Integer

        tmHeader = GetFlagHeader(PageNum)
        tmTitle = GetFlagTitle(PageNum)
        tmComment = GetFlagComment(PageNum)
        tmFooter = GetFlagFooter(PageNum)

        tmTateNum = GetTateNum(PageNum)
        tmYokoNum = GetYokoNum(PageNum)

        Call GetExcelVar(Index, SheetNo, tmSheetRow, sTop1, sLeft1)


        Call SetColPicColTCFor袋とじ(PageNum, iPosX, iPosXT)

        With cPrinterSetting.PrintPreviewForm.XlsReport1

            ' Header and footer rows are cleared across the slot's full ColS to ColE span, here
            ' with n as the column and m as the row, for every slot except the first.
            For m = 0 To mTate
                For n = 0 To mYoko
                    If m = 1 Or n = 1 Then
                        If tmHeader = True Then
                            .Pos(ColS(n), RowH(m), ColE(n), RowH(m)).Clear()
                        End If
                        If tmFooter = True Then
                            .Pos(ColS(n), RowF(m), ColE(n), RowF(m)).Clear()
                        End If
                    End If
                Next
            Next

            ' The walk below uses l across and m down, starting from the values passed in.
            eY = StartCellRow
            cPosY = StartCellCol
            For l = 0 To mYoko
                For m = 0 To mTate
                    ' These are the same start shifts as the drawing: two rows for a header, and
                    ' one row or column for a non-zero top or left offset.
                    If tmHeader = True Then
                        If sLeft1 = 0 Then
                            eY = eY + 2
                            cPosY = cPosY + 0
                        Else
                            eY = eY + 2
                            cPosY = cPosY + 1
                        End If
                    Else
                        If sTop1 = 0 Then
                            eY = eY
                        Else
                            eY = eY + 1
                        End If
                        If sLeft1 = 0 Then
                            cPosY = cPosY
                        Else
                            cPosY = cPosY + 1
                        End If
                    End If

                    tmPastRowCol = eY
                    '列数のループ
                    For k = 0 To tmYokoNum - 1
                        For n = 0 To tmTateNum - 1
                            ' With titles, the title cell at eY and the picture rows eY+2 to
                            ' eY+tmSheetRow+2 are cleared before eY moves past the title; without
                            ' titles, rows eY to eY+tmSheetRow are cleared.
                            If tmTitle = True Then
                                If l = 1 Or m = 1 Then
                                    .Pos(cPosY + iPosX(l), eY + 2, cPosY + iPosX(l), eY + tmSheetRow + 2).Clear()
                                    .Pos(cPosY + iPosX(l), eY, cPosY + iPosX(l), eY).Clear()
                                End If

                                eY = eY + 2

                            Else
                                If l = 1 Or m = 1 Then
                                    .Pos(cPosY + iPosX(l), eY, cPosY + iPosX(l), eY + tmSheetRow).Clear()

                                End If
                            End If
                            ' The comment column, two columns right of iPosXT(l), is cleared over
                            ' the same rows as the picture.
                            If tmComment Then
                                If l = 1 Or m = 1 Then
                                    .Pos(cPosY + iPosXT(l) + 2, eY, cPosY + iPosXT(l) + 2, eY + tmSheetRow).Clear()
                                End If
                            End If
                            ' Steps match the drawing's column-by-column branch: tmSheetRow + 2
                            ' rows per section, and 4 or 2 columns per column of sections.
                            eY = eY + tmSheetRow + 2
                        Next

                        If tmComment Then
                            cPosY = cPosY + 4
                        Else
                            cPosY = cPosY + 2

                        End If
                        eY = tmPastRowCol
                    Next
                    ' Slot moves use the drawing's offsets: 5 or 3 rows below RowF(0), and 3 or 1
                    ' columns right of ColE(0) plus one for a left offset.
                    If m = 0 And mTate = 1 Then
                        cPosY = StartCellCol
                        eY = rowF(m)
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                            eY = eY + 5
                        Else
                            eY = eY + 3
                        End If
                    Else
                        eY = StartCellRow
                    End If
                Next
                If l = 0 And mYoko = 1 Then
                    If sLeft1 <> 0 Then
                        cPosY = ColE(l) + 1
                    Else
                        cPosY = ColE(l)
                    End If
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                        cPosY = cPosY + 3
                    Else
                        cPosY = cPosY + 1
                    End If
                End If
            Next
        End With
    End Sub

End Module
