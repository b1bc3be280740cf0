' Lays out one Excel sheet that holds two pages per sheet in the 袋とじ style, writing into the
' XlsReport1 cells of the preview form. Layout4DrawingFor袋とじExcel97 first writes the two page
' numbers through VBReportPageNumShowFor袋とじExcel97. It then walks each half of the sheet, placing
' the header, the picture grid with titles and comments, and the footer, using Men1 as the running
' row and tmPicNo as the running column. When only one half is drawn,
' Layout4CellAttributeResetFor袋とじExcel97 replays the same row and column steps to clear cells
' belonging to halves with index 1. Positions come from the shared cPrintFolderEx ColS, ColE, RowH
' and rowF arrays, and content comes from the cPublicVar arrays.
Option Strict Off
Option Explicit On

Partial Module cPrintFolderExExcel97

    ''' <summary>
    ''' Draws one sheet's halves. tmTate and tmYoko are the upper bounds of the vertical and
    ''' horizontal half loops, and only the value 1 changes the row or column jumps between halves.
    ''' TCW, CmH and TmH are passed by reference straight through to the title and comment drawing
    ''' calls.
    ''' </summary>
    Private Sub Layout4DrawingFor袋とじExcel97(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal tmTate As Integer, ByVal tmYoko As Integer, ByRef SheetNo As Integer, ByVal PageNum As Integer, ByRef TCW As Single, ByRef CmH As Single, ByRef TmH As Single, ByVal HFW As Single, ByVal PreTotalPageNum As Integer, ByVal tmpTotalPageNum As Integer, ByVal tmpTotalSheetNum As Integer, ByVal PreTotalRow As Integer)
        Dim spi, spj As Integer
        Dim ColH(1), rowH(1) As Integer
        Dim kk, ll, ColP, RowP, tmTY, tmSC As Integer
        Dim sngTW, sngTX, sngTY As Single
        Dim tmPicNo, WC2, WR2, MenNo, Men1, Men2 As Integer
        Dim tmPath As String
        Dim FlagFooter, FlagComment, FlagKeisen, FlagHeader, FlagTitle As Boolean
        Dim spTotalPic, spTotalPi, tmpCommentRows, spTateNum, spYokoNum, TotalCol, TotalRow As Integer
        Dim sTop1, sLeft1 As Single
        Dim tmADW As Integer
        Dim tmpRows As Integer
        Dim PicH As Single

        ' Fills tmpRows (rows per picture), TotalCol, TotalRow, sTop1, sLeft1 and tmpCommentRows
        ' for this sheet. Every row and column step below is built from these values.
        Call cPrintPreviewEx.GetExcelVar(Index, SheetNo, tmpRows, TotalCol, TotalRow, sTop1, sLeft1, tmpCommentRows)
        ' Scaling is set once per sheet, before the loop that reads emPicW and emPicH for each
        ' picture.
        Call cPrintAttr.ExCopyPicScaling(cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH, CP)
        If cPageAttribute.GetPicStyle1(PageNum) <> 0 Then
            tmADW = cPrintAttr.PicMarginSetting(CP, cPrintPreviewEx.emPicW)
        ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            tmADW = 100
        Else
            tmADW = 100
        End If
        FlagHeader = cPageAttribute.GetFlagHeader(PageNum)
        FlagTitle = cPageAttribute.GetFlagTitle(PageNum)
        FlagComment = cPageAttribute.GetFlagComment(PageNum)
        FlagFooter = cPageAttribute.GetFlagFooter(PageNum)
        spTateNum = cPageAttribute.GetTateNum(PageNum)
        spYokoNum = cPageAttribute.GetYokoNum(PageNum)
        FlagKeisen = cPageAttribute.GetKeisenShow(PageNum)
        ' spTotalPic is read for the previous page and added to every picture index below, so
        ' indices on this page follow on from it. spTotalPi is the number of pictures in one half.
        spTotalPic = cPageAttribute.GetTotalKosu(PageNum - 1)
        tmTY = cPageAttribute.GetFlagTY(PageNum)
        spTotalPi = spTateNum * spYokoNum
        Call mSetPicTCPos.SetColPicColTCFor袋とじ(PageNum, ColH, rowH)
        ' Sets the first column (MenNo) and first row (Men2) of a half. An Excel save with page
        ' roll starts at column 1, row 1 when tmTY is 0, and at column 0, row 2 otherwise. Every
        ' other output starts at column 0, row 1. Men2 is kept so the row can be reset for the
        ' next half.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave Then
            If tmTY = 0 Then
                MenNo = 1 : Men2 = 1
            Else
                MenNo = 0 : Men2 = 2
            End If
        Else
            MenNo = 0 : Men2 = 1
        End If

        With cPrinterSetting.PrintPreviewForm.XlsReport1
            ' Page numbers are written before any half is drawn. The page passed is PageNum +
            ' PreTotalPageNum, so numbering continues from the pages of earlier sheets.
            Call VBReportPageNumShowFor袋とじExcel97(cPrinterSetting.PrintPreviewForm.XlsReport1, CP, PageNum + PreTotalPageNum, cPageAttribute.GetFlagTY(PageNum), tmpTotalPageNum, TotalCol, TotalRow)
            Men1 = Men2
            tmPicNo = MenNo

            ' spj walks the horizontal halves and spi walks the vertical ones. The sum spj + spi
            ' is the half number that picks the header text, the footer text and the block of
            ' picture indices.
            For spj = 0 To tmYoko
                For spi = 0 To tmTate
                    If FlagHeader Then
                        ' The header text is drawn only when the array entry for PageNum + spj +
                        ' spi is not empty. The header logo is drawn either way.
                        If cPublicVar.HeaderArray(PageNum + spj + spi) <> String.Empty Then
                            Call cPrintPreviewExExcel97.DrawHeaderRTFTextExcel97(cPrintFolderEx.ColS(spj), cPrintFolderEx.RowH(spi), PageNum + spj + spi, HFW, CP)
                        End If
                        Call cPrintAttr.DrawHeaderLogo(CP, PageNum, cPrintFolderEx.ColS(spj), cPrintFolderEx.RowH(spi), HFW, cPageAttribute.GetHeadH(PageNum), False, Index, tmpTotalSheetNum, PreTotalRow)

                        ' A header takes two rows. Without a header, one row is skipped only when
                        ' sTop1 is non-zero. A column is skipped only when sLeft1 is non-zero.
                        Men1 = Men1 + 2
                        If sLeft1 <> 0 Then
                            tmPicNo = tmPicNo + 1
                        End If
                    Else
                        If sTop1 <> 0 Then
                            Men1 = Men1 + 1
                        End If
                        If sLeft1 <> 0 Then
                            tmPicNo = tmPicNo + 1
                        End If
                    End If
                    ' These hold the top row and left column of this half's picture grid, so each
                    ' new column of pictures (or each new row) can start from them.
                    WR2 = Men1
                    WC2 = tmPicNo
                    ' When FlagTYArray is set, pictures fill down a column first and then move two
                    ' columns right. Otherwise they fill across a row first and then move down.
                    If cPublicVar.FlagTYArray Then
                        For ll = 0 To spYokoNum - 1
                            For kk = 0 To spTateNum - 1
                                ' Picture indices are 1-based. For example, spTateNum = 2,
                                ' spYokoNum = 3 (so spTotalPi = 6), spTotalPic = 10, spj = 0, spi
                                ' = 1, ll = 1 and kk = 0 give 1*2 + 0 + 1 + 1*6 + 10 = 19.
                                tmSC = (ll) * spTateNum + kk + 1 + (spj + spi) * spTotalPi + spTotalPic
                                tmPath = cPublicVar.PicArray(tmSC)

                                If tmPath <> String.Empty Then
                                    ' The row passed is PreTotalRow + Men1, so the stored position
                                    ' also counts the rows of earlier sheets.
                                    Call cPrintAttr.SetExcelSavePicInfo(Index, tmSC, tmpTotalSheetNum, PreTotalRow + Men1, tmPicNo, cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH)
                                Else
                                    ' A picture slot with no path gets a blank drawn in its cell
                                    ' instead of saved picture info.
                                    Call cPrintAttr.DrawYohakuExcel97(tmPicNo, Men1, PageNum, tmSC)
                                End If
                                ' ExCopyPicTagDraw returns the offsets and height in millimetres.
                                ' They are converted to twips with the X factor for sngTW and
                                ' sngTY and the Y factor for sngTX and PicH. The tag is drawn only
                                ' when ExCopyPicTag was set.
                                Call cPrintPreviewEx.ExCopyPicTagDraw(sngTW, sngTX, sngTY, PicH, cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH, tmSC, CP)
                                If cPrintPreviewEx.ExCopyPicTag IsNot Nothing Then
                                    .get_Pos(tmPicNo, Men1, tmPicNo, Men1).Canvas.Draw(cPrintPreviewEx.ExCopyPicTag, CInt(sngTW * cPublicVar.CMillToTwipX), CInt(sngTX * cPublicVar.CMillToTwipY), CInt(sngTY * cPublicVar.CMillToTwipX), CInt(PicH * cPublicVar.CMillToTwipY), True)
                                End If
                                ColP = tmPicNo
                                RowP = Men1

                                ' A picture spans tmpRows rows plus 2 spacing rows, so Men1 now
                                ' points at the title row. For example, Men1 = 3 and tmpRows = 10
                                ' put the title at row 15.
                                Men1 = Men1 + tmpRows + 2

                                If FlagTitle Then
                                    If cPublicVar.TitleArray(tmSC) <> String.Empty Then
                                        Call cPrintPreviewExExcel97.DrawTitleRTFTextExcel97(tmPicNo, Men1, tmSC, PageNum, TCW, TmH, CP)
                                    End If
                                    ' With both a title and a comment, the comment starts 2 rows
                                    ' below the title. After it, Men1 skips the tmpCommentRows
                                    ' rows of the comment plus 2.
                                    If FlagComment Then
                                        Men1 = Men1 + 2
                                        ' The comment text is drawn when present. Otherwise only
                                        ' the ruled lines are drawn, and only when FlagKeisen is
                                        ' set and the output is not an Excel save. The outer
                                        ' comment line is drawn in both cases.
                                        If Not (cAlbum1.IsCommentEmpty(tmSC)) Then
                                            Call cPrintPreviewExExcel97.DrawCommentRTFTextExcel97(tmPicNo, Men1, cPrintPreviewEx.emtmpRows(Index)(SheetNo), tmSC, PageNum, FlagKeisen, TCW, CmH, CP)
                                        ElseIf FlagKeisen And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                            Call cPrintAttr.DrawLineExcel97(PageNum, tmSC, tmPicNo, Men1, CmH, TCW)
                                        End If
                                        Call cPrintAttr.DrawCommentOuterLineExcel97(CP, PageNum, tmSC, tmPicNo, Men1, TCW, CmH, cPrintPreviewEx.emtmpRows(Index)(SheetNo))
                                        Men1 = Men1 + tmpCommentRows + 2
                                    Else
                                        Men1 = Men1 + 2
                                    End If
                                Else
                                    ' Without a title, the comment starts on the row right after
                                    ' the picture and its 2 spacing rows.
                                    If FlagComment Then
                                        If Not (cAlbum1.IsCommentEmpty(tmSC)) Then
                                            Call cPrintPreviewExExcel97.DrawCommentRTFTextExcel97(tmPicNo, Men1, cPrintPreviewEx.emtmpRows(Index)(SheetNo), tmSC, PageNum, FlagKeisen, TCW, CmH, CP)
                                        ElseIf FlagKeisen And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                            Call cPrintAttr.DrawLineExcel97(PageNum, tmSC, tmPicNo, Men1, CmH, TCW)
                                        End If
                                        Call cPrintAttr.DrawCommentOuterLineExcel97(CP, PageNum, tmSC, tmPicNo, Men1, TCW, CmH, cPrintPreviewEx.emtmpRows(Index)(SheetNo))
                                        Men1 = Men1 + tmpCommentRows + 2
                                    End If
                                End If

                            Next kk
                            ' After a full column of pictures, move two columns right and return
                            ' to the grid's top row.
                            tmPicNo = tmPicNo + 2
                            Men1 = WR2
                        Next ll
                    Else
                        For kk = 0 To spTateNum - 1
                            For ll = 0 To spYokoNum - 1
                                ' Row-first index: kk is the row and ll the column. For example,
                                ' spYokoNum = 3, spTotalPi = 6, spTotalPic = 10, spj + spi = 0, kk
                                ' = 1 and ll = 2 give 1*3 + 2 + 1 + 0 + 10 = 16.
                                tmSC = (kk) * spYokoNum + ll + 1 + (spj + spi) * spTotalPi + spTotalPic
                                tmPath = cPublicVar.PicArray(tmSC)

                                If tmPath <> String.Empty Then
                                    Call cPrintAttr.SetExcelSavePicInfo(Index, tmSC, tmpTotalSheetNum, PreTotalRow + Men1, tmPicNo, cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH)
                                Else
                                    Call cPrintAttr.DrawYohakuExcel97(tmPicNo, Men1, PageNum, tmSC)
                                End If
                                Call cPrintPreviewEx.ExCopyPicTagDraw(sngTW, sngTX, sngTY, PicH, cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH, tmSC, CP)
                                If cPrintPreviewEx.ExCopyPicTag IsNot Nothing Then
                                    .get_Pos(tmPicNo, Men1, tmPicNo, Men1).Canvas.Draw(cPrintPreviewEx.ExCopyPicTag, CInt(sngTW * cPublicVar.CMillToTwipX), CInt(sngTX * cPublicVar.CMillToTwipY), CInt(sngTY * cPublicVar.CMillToTwipX), CInt(PicH * cPublicVar.CMillToTwipY), True)
                                End If
                                ColP = tmPicNo
                                RowP = Men1

                                Men1 = Men1 + tmpRows + 2

                                If FlagTitle Then
                                    If cPublicVar.TitleArray(tmSC) <> String.Empty Then
                                        Call cPrintPreviewExExcel97.DrawTitleRTFTextExcel97(tmPicNo, Men1, tmSC, PageNum, TCW, TmH, CP)
                                    End If
                                    ' Unlike the column-first branch, Men1 is not moved past the
                                    ' comment block here. The rollback after this picture takes
                                    ' back only the picture, title and spacing rows.
                                    If FlagComment Then
                                        Men1 = Men1 + 2
                                        If Not (cAlbum1.IsCommentEmpty(tmSC)) Then
                                            Call cPrintPreviewExExcel97.DrawCommentRTFTextExcel97(tmPicNo, Men1, cPrintPreviewEx.emtmpRows(Index)(SheetNo), tmSC, PageNum, FlagKeisen, TCW, CmH, CP)
                                        ElseIf FlagKeisen And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                            Call cPrintAttr.DrawLineExcel97(PageNum, tmSC, tmPicNo, Men1, CmH, TCW)
                                        End If
                                        Call cPrintAttr.DrawCommentOuterLineExcel97(CP, PageNum, tmSC, tmPicNo, Men1, TCW, CmH, cPrintPreviewEx.emtmpRows(Index)(SheetNo))
                                    End If
                                Else
                                    If FlagComment Then
                                        If Not (cAlbum1.IsCommentEmpty(tmSC)) Then
                                            Call cPrintPreviewExExcel97.DrawCommentRTFTextExcel97(tmPicNo, Men1, cPrintPreviewEx.emtmpRows(Index)(SheetNo), tmSC, PageNum, FlagKeisen, TCW, CmH, CP)
                                        ElseIf FlagKeisen And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                            Call cPrintAttr.DrawLineExcel97(PageNum, tmSC, tmPicNo, Men1, CmH, TCW)
                                        End If
                                        Call cPrintAttr.DrawCommentOuterLineExcel97(CP, PageNum, tmSC, tmPicNo, Men1, TCW, CmH, cPrintPreviewEx.emtmpRows(Index)(SheetNo))
                                    End If
                                End If

                                tmPicNo = tmPicNo + 2
                                If FlagTitle Then
                                    If FlagComment Then
                                        ' Each picture in a row must leave Men1 where it started,
                                        ' so the next picture two columns right shares the row.
                                        ' The amount taken back equals what this picture added:
                                        ' tmpRows + 4 with title and comment, tmpRows + 2 otherwise.
                                        Men1 = Men1 - (tmpRows + 4)
                                    Else
                                        Men1 = Men1 - (tmpRows + 2)
                                    End If
                                Else
                                    Men1 = Men1 - (tmpRows + 2)
                                End If
                            Next ll
                            ' After a full row of pictures, return to the grid's left column and
                            ' move Men1 down by the height of one picture row.
                            tmPicNo = WC2
                            If FlagTitle Then
                                If FlagComment Then
                                    ' The row heights here must equal the per-picture advance in
                                    ' the column-first branch. For example, title and comment give
                                    ' tmpRows + 2 + 2 + tmpCommentRows + 2 =
                                    ' tmpCommentRows + tmpRows + 6. Change both branches together.
                                    Men1 = Men1 + tmpCommentRows + (tmpRows + 6)
                                Else
                                    Men1 = Men1 + (tmpRows + 4)
                                End If
                            Else
                                If FlagComment Then
                                    ' Comment without title: tmpRows + 2 for the picture, then
                                    ' tmpCommentRows + 2 for the comment. For example, tmpRows =
                                    ' 10 and tmpCommentRows = 3 give a step of 17 rows.
                                    Men1 = Men1 + tmpCommentRows + (tmpRows + 4)
                                Else
                                    Men1 = Men1 + (tmpRows + 2)
                                End If
                            End If
                        Next kk
                    End If

                    ' The footer goes at rowF(spi), not at the running row, so the footer position
                    ' does not depend on how many picture rows were drawn.
                    If FlagFooter Then
                        If cPublicVar.FooterArray(PageNum + spj + spi) <> String.Empty Then
                            Call cPrintPreviewExExcel97.DrawFooterRTFTextExcel97(cPrintFolderEx.ColS(spj), cPrintFolderEx.rowF(spi), PageNum + spj + spi, HFW, CP)
                        End If
                        Call cPrintAttr.DrawFooterLogo(CP, PageNum, cPrintFolderEx.ColS(spj), cPrintFolderEx.rowF(spi), HFW, cPageAttribute.GetFootH(PageNum), False, Index, tmpTotalSheetNum, PreTotalRow)
                    End If
                    ' After the top half of two stacked halves, the column returns to MenNo and
                    ' the row jumps to below the first footer. For example, rowF(0) = 30 gives row
                    ' 35, or row 33 for an Excel save with page roll. In every other case the row
                    ' resets to Men2 and the column is left as it is.
                    If spi = 0 And tmTate = 1 Then
                        tmPicNo = MenNo
                        Men1 = cPrintFolderEx.rowF(spi)
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
                            Men1 = Men1 + 5
                        Else
                            Men1 = Men1 + 3
                        End If
                    Else
                        Men1 = Men2
                    End If
                Next spi

                ' The next column of halves starts after ColE(0), one further when sLeft1 is
                ' non-zero. Then it moves 3 more columns, or 1 for an Excel save with page roll.
                If spj = 0 And tmYoko = 1 Then
                    If (sLeft1) Then
                        tmPicNo = cPrintFolderEx.ColE(spj) + 1
                    Else
                        tmPicNo = cPrintFolderEx.ColE(spj)
                    End If
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
                        tmPicNo = tmPicNo + 3
                    Else
                        tmPicNo = tmPicNo + 1
                    End If
                End If
            Next spj
        End With

        ' Only when a single half was drawn are the cells of the other halves cleared. The clear
        ' starts from the same first row (Men2) and first column (MenNo) used here.
        If tmTate = 0 And tmYoko = 0 Then
            Call Layout4CellAttributeResetFor袋とじExcel97(Index, CP, SheetNo, PageNum, Men2, MenNo)
        End If

    End Sub

    ''' <summary>
    ''' Clears the cells of each half whose vertical or horizontal index is 1, walking the
    ''' cPrintFolderEx.mTate and mYoko bounds rather than the layout's arguments. In this method spi
    ''' is the running row and spj the running column. StartCellRow and StartCellCol must match the
    ''' starting row and column the layout used, or the cleared cells will not line up.
    ''' </summary>
    Private Sub Layout4CellAttributeResetFor袋とじExcel97(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal SheetNo As Integer, ByVal PageNum As Integer, ByVal StartCellRow As Integer, ByVal StartCellCol As Integer)
        Dim spi, spj As Integer
        Dim ColH(1), rowH(1) As Integer
        Dim kk, ll, ii, jj As Integer
        Dim sTop1, sLeft1 As Single
        Dim WR1, tmpCommentRows As Integer
        Dim FlagFooter, FlagComment, FlagHeader, FlagTitle As Boolean
        Dim tmpRows, spTateNum, spYokoNum As Integer

        FlagHeader = cPageAttribute.GetFlagHeader(PageNum)
        FlagTitle = cPageAttribute.GetFlagTitle(PageNum)
        FlagComment = cPageAttribute.GetFlagComment(PageNum)
        FlagFooter = cPageAttribute.GetFlagFooter(PageNum)
        spTateNum = cPageAttribute.GetTateNum(PageNum)
        spYokoNum = cPageAttribute.GetYokoNum(PageNum)
        ' This call has fewer arguments than the one in the layout. Here tmpCommentRows receives the
        ' comment row span used in the clears below; it is not a running row.
        Call cPrintPreviewEx.GetExcelVar(Index, SheetNo, tmpRows, sTop1, sLeft1, tmpCommentRows)
        Call mSetPicTCPos.SetColPicColTCFor袋とじ(PageNum, ColH, rowH)

        With cPrinterSetting.PrintPreviewForm.XlsReport1
            'ヘッダー・フッター罫線クリア

            For spj = 0 To cPrintFolderEx.mTate
                For kk = 0 To cPrintFolderEx.mYoko
                    If spj = 1 Or kk = 1 Then
                        If FlagHeader Then
                            .get_Pos(cPrintFolderEx.ColS(kk), cPrintFolderEx.RowH(spj), cPrintFolderEx.ColE(kk), cPrintFolderEx.RowH(spj)).Clear()
                        End If
                        If FlagFooter Then
                            .get_Pos(cPrintFolderEx.ColS(kk), cPrintFolderEx.rowF(spj), cPrintFolderEx.ColE(kk), cPrintFolderEx.rowF(spj)).Clear()
                        End If
                    End If
                Next kk
            Next spj


            spi = StartCellRow
            spj = StartCellCol
            For kk = 0 To cPrintFolderEx.mYoko
                For ll = 0 To cPrintFolderEx.mTate

                    ' Row and column steps for the header mirror the layout: 2 rows for a header,
                    ' then 1 row only when sTop1 is non-zero without a header, and 1 column when
                    ' sLeft1 is non-zero.
                    If FlagHeader Then
                        If sLeft1 = 0 Then
                            spi = spi + 2
                            spj = spj
                        Else
                            spi = spi + 2
                            spj = spj + 1
                        End If
                    Else
                        If sTop1 = 0 Then
                            spi = spi
                        Else
                            spi = spi + 1
                        End If
                        If sLeft1 = 0 Then
                            spj = spj
                        Else
                            spj = spj + 1
                        End If
                    End If

                    WR1 = spi
                    ' Pictures are always visited column-first here. The cells still match the
                    ' row-first layout, because both layout branches step two columns per picture
                    ' and use the same row height per picture.
                    For ii = 0 To spYokoNum - 1
                        For jj = 0 To spTateNum - 1
                            If kk = 1 Or ll = 1 Then
                                ' Each picture clears column spj from its top row down tmpRows
                                ' rows, then the title cell and the comment span. The rows follow
                                ' the same step sums as the layout.
                                .get_Pos(spj, spi, spj, spi + tmpRows).Clear()
                            End If

                            If FlagTitle Then

                                spi = spi + tmpRows + 2
                                If kk = 1 Or ll = 1 Then
                                    .get_Pos(spj, spi, spj, spi).Clear()
                                End If

                                If FlagComment Then
                                    spi = spi + 2
                                    If kk = 1 Or ll = 1 Then
                                        .get_Pos(spj, spi, spj, spi + tmpCommentRows).Clear()
                                    End If
                                    spi = spi + tmpCommentRows + 2

                                Else
                                    spi = spi + 2
                                End If
                            ElseIf FlagComment Then
                                spi = spi + tmpRows + 2
                                If kk = 1 Or ll = 1 Then
                                    .get_Pos(spj, spi, spj, spi + tmpCommentRows).Clear()
                                End If
                                spi = spi + tmpCommentRows + 2
                            Else
                                spi = spi + tmpRows + 2
                            End If
                        Next jj
                        ' The next picture column is two to the right, starting again at this
                        ' half's top row WR1.
                        spj = spj + 2
                        spi = WR1
                    Next ii

                    ' Same move between stacked halves as in the layout: back to the start column,
                    ' and the row below the first footer plus 5, or plus 3 for an Excel save with
                    ' page roll.
                    If ll = 0 And cPrintFolderEx.mTate = 1 Then
                        spj = StartCellCol
                        spi = cPrintFolderEx.rowF(ll)
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
                            spi = spi + 5
                        Else
                            spi = spi + 3
                        End If
                    Else
                        spi = StartCellRow
                    End If

                Next ll

                ' Same column jump as in the layout: past ColE(0), one further when sLeft1 is
                ' non-zero, then 3 more, or 1 for an Excel save with page roll.
                If kk = 0 And cPrintFolderEx.mYoko = 1 Then
                    If (sLeft1) Then
                        spj = cPrintFolderEx.ColE(kk) + 1
                    Else
                        spj = cPrintFolderEx.ColE(kk)
                    End If
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
                        spj = spj + 3
                    Else
                        spj = spj + 1
                    End If
                End If
            Next kk
        End With
    End Sub

    ''' <summary>
    ''' Writes two page numbers, one per half, into two cells of the report. PageNum is the first
    ''' half's page, and the second half's page is one higher. TotalCol and TotalRow give the cell
    ''' positions.
    ''' </summary>
    Private Sub VBReportPageNumShowFor袋とじExcel97(ByVal emXlsReport As AxReport.AxXlsReport, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal tmFlagTY As Integer, ByVal tmpTotalPageNum As Integer, ByVal TotalCol As Integer, ByVal TotalRow As Integer)
        Dim tmSp As Integer
        Dim PPHname As String = String.Empty
        Dim PPFname As String = String.Empty
        Dim tmNumFormat1, tmNumFormat2 As String
        Dim Col1, Row1, Col2, Row2 As Integer

        tmNumFormat1 = String.Empty
        tmNumFormat2 = String.Empty
        ' Nothing is written when page numbers are turned off.
        If Not cPublicVar.m_FlagShowNumber Then Exit Sub

        ' The format is split at its first "#" into a prefix and a suffix. For example, "- # -"
        ' gives "- " and " -". With "#" as the last character the suffix stays empty. With no "#"
        ' both parts stay empty, so only the number is written.
        tmSp = cPublicVar.m_PageNumFormat.IndexOf("#")
        If tmSp >= 0 Then
            tmNumFormat1 = cPublicVar.m_PageNumFormat.Substring(0, tmSp)
            If tmSp < cPublicVar.m_PageNumFormat.Length - 1 Then
                tmNumFormat2 = cPublicVar.m_PageNumFormat.Substring(tmSp + 1)
            End If
            ' The total passed is doubled, matching the two page numbers written per sheet.
            tmNumFormat1 = cPrintAttr.ChangeNToTotalPageNum(tmNumFormat1, tmpTotalPageNum * 2)
            tmNumFormat2 = cPrintAttr.ChangeNToTotalPageNum(tmNumFormat2, tmpTotalPageNum * 2)
        End If

        ' Values of m_FlagPosition other than 1, 2 and 3 leave both strings empty, and the empty
        ' strings are still written to the cells below.
        Select Case cPublicVar.m_FlagPosition
            Case 1
                If tmFlagTY = 0 Then
                    ' For example, PageNum = 3 and m_PageStartNum = 1 give 3 for the first half
                    ' and 4 for the second. Space(2) and m_LRSpace pad the outer side of each
                    ' number.
                    PPHname = Space(2) & Space(cPublicVar.m_LRSpace) & tmNumFormat1 & PageNum + cPublicVar.m_PageStartNum - 1 & tmNumFormat2
                    PPFname = Space(cPublicVar.m_LRSpace) & tmNumFormat1 & PageNum + 1 + cPublicVar.m_PageStartNum - 1 & tmNumFormat2 & Space(2)
                Else
                    PPHname = Space(2) & Space(cPublicVar.m_LRSpace) & tmNumFormat1 & PageNum + cPublicVar.m_PageStartNum - 1 & tmNumFormat2
                    PPFname = Space(2) & Space(cPublicVar.m_LRSpace) & tmNumFormat1 & PageNum + 1 + cPublicVar.m_PageStartNum - 1 & tmNumFormat2
                End If
            Case 2
                PPHname = Space(cPublicVar.m_LRSpace) & tmNumFormat1 & PageNum + cPublicVar.m_PageStartNum - 1 & tmNumFormat2
                PPFname = Space(cPublicVar.m_LRSpace) & tmNumFormat1 & PageNum + 1 + cPublicVar.m_PageStartNum - 1 & tmNumFormat2
            Case 3
                If tmFlagTY = 0 Then
                    PPHname = tmNumFormat1 & PageNum + cPublicVar.m_PageStartNum - 1 & tmNumFormat2 & Space(cPublicVar.m_LRSpace) & Space(2)
                    PPFname = Space(2) & tmNumFormat1 & PageNum + 1 + cPublicVar.m_PageStartNum - 1 & tmNumFormat2 & Space(cPublicVar.m_LRSpace)
                Else
                    PPHname = tmNumFormat1 & PageNum + cPublicVar.m_PageStartNum - 1 & tmNumFormat2 & Space(cPublicVar.m_LRSpace) & Space(2)
                    PPFname = tmNumFormat1 & PageNum + 1 + cPublicVar.m_PageStartNum - 1 & tmNumFormat2 & Space(cPublicVar.m_LRSpace) & Space(2)
                End If
        End Select

        ' Picks the two target cells. m_FlagTBSelect puts them at the top (row 0 or 1) instead of
        ' the bottom rows. With tmFlagTY = 0 both sit on one row in two columns. Otherwise both
        ' sit in column 0 on two rows.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave Then
            If cPublicVar.m_FlagTBSelect Then
                If tmFlagTY = 0 Then
                    Col1 = 1
                    Row1 = 0
                    ' The Double result is rounded to even when stored in an Integer. TotalCol = 9
                    ' gives 8/2 + 1 = 5, and TotalCol = 10 gives 5.5, which rounds to 6.
                    Col2 = (TotalCol - 1) / 2 + 1
                    Row2 = 0
                Else
                    Col1 = 0
                    Row1 = 1
                    Col2 = 0
                    Row2 = TotalRow - 1
                End If
            Else
                If tmFlagTY = 0 Then
                    Col1 = 1
                    Row1 = TotalRow - 1
                    Col2 = (TotalCol - 1) / 2 + 1
                    Row2 = TotalRow - 1
                Else
                    Col1 = 0
                    Row1 = TotalRow - 1
                    Col2 = 0
                    Row2 = TotalRow
                End If

            End If
        Else
            If cPublicVar.m_FlagTBSelect Then
                If tmFlagTY = 0 Then
                    Col1 = 0
                    Row1 = 0
                    ' Same rounding rule: TotalCol = 9 gives 5.5, which rounds to 6, and TotalCol
                    ' = 11 gives 6.5, which also rounds to 6.
                    Col2 = TotalCol / 2 + 1
                    Row2 = 0
                Else
                    Col1 = 0
                    Row1 = 0
                    Col2 = 0
                    Row2 = TotalRow - 1
                End If
            Else
                If tmFlagTY = 0 Then
                    Col1 = 0
                    Row1 = TotalRow - 1
                    Col2 = TotalCol / 2 + 1
                    Row2 = TotalRow - 1
                Else
                    Col1 = 0
                    ' For example, TotalRow = 40 gives row 19 for the first number and row 20 for
                    ' the second, so both sit at the middle of the sheet.
                    Row1 = CInt(TotalRow / 2 - 1)
                    Col2 = 0
                    Row2 = TotalRow / 2
                End If
            End If
        End If


        ' Each string is written to a single cell, given by the same start and end position.
        With emXlsReport
            .get_Pos(Col1, Row1, Col1, Row1).Str = PPHname
            .get_Pos(Col2, Row2, Col2, Row2).Str = PPFname
        End With
    End Sub

    ''' <summary>
    ''' Returns the height unchanged for an Excel save. For every other output, Int rounds it down,
    ''' so 12.7 becomes 12 and -1.5 becomes -2.
    ''' </summary>
    Private Function retRowHeight(ByVal sngVal As Single, ByVal CP As cPrinterSetting.vbReportOutPut) As Single
        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) Then
            retRowHeight = sngVal
        Else
            retRowHeight = Int(sngVal)
        End If
    End Function

End Module
