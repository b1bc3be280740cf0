' Places the pages of one 袋とじ layout-3 sheet onto the Excel report XlsReport1. There is one page
' for each pair of jj in 0 to tmYoko and ii in 0 to tmTate, and each gets a header, a grid of
' frames (title, picture, comment) and a footer. Placement works by moving a row and column cursor
' through the cells, so each block starts where the one before it left off. Page settings come
' from cPageAttribute, and frame contents come from the cPublicVar arrays, indexed by a running
' frame number k. When both tmTate and tmYoko are 0, drawing ends with the reset routine: it
' repeats the column-ordered cursor moves from the same origin and clears the header, footer and
' frame cells of the areas with index 1.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Partial Module cPrintFolderExExcel97
#Region "袋とじレイアウト３"
    ''' <summary>
    ''' PageNum is the first page of the spread. PreTotalPageNum is added to the shown page number,
    ''' and PreTotalRow to the row recorded for each picture. TCW, TmH and CmH are passed on
    ''' unchanged to the title, comment and line routines as widths and heights.
    ''' </summary>
    Private Sub Layout3DrawingFor袋とじExcel97(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal tmTate As Integer, ByVal tmYoko As Integer, ByVal SheetNo As Integer, ByVal PageNum As Integer, ByVal TCW As Single, ByVal CmH As Single, ByVal TmH As Single, ByVal HFW As Single, ByVal PreTotalPageNum As Integer, ByVal tmpTotalPageNum As Integer, ByVal tmpTotalSheetNum As Integer, ByVal PreTotalRow As Integer)
        Dim px As Integer
        Dim i As Integer, j As Integer
        Dim k As Integer
        Dim PicName As String
        Dim PicHeight As Single, lLeft As Single, ltop As Single, lwidth As Single
        Dim FlagTY As Integer
        Dim TotalRow As Integer
        Dim ii As Integer, jj As Integer
        Dim sTop1 As Single
        Dim FlagHead As Boolean, FlagTitle As Boolean, FlagCmt As Boolean, FlagFOOT As Boolean, FlagKeisen As Boolean
        Dim kmTate As Integer, kmYoko As Integer
        Dim KosuTate As Integer
        Dim PicHCM As Integer, CmtHCM As Integer, TotalCol As Integer, sLeft1 As Single
        Dim mTotalKosu As Integer
        Dim PicCol(1) As Integer
        Dim TCCol(1) As Integer
        Dim colStart As Integer, rowStart As Integer
        Dim rowEnd As Integer, colEnd As Integer
        Dim StartCellCol As Integer, StartCellRow As Integer
        Dim ColEx As Integer, RowEx As Integer

        ' PicHCM and CmtHCM are the picture and comment heights in rows. sTop1 and sLeft1 are only
        ' tested against zero, to decide whether a spacer row or column comes before each page's
        ' content.
        cPrintPreviewEx.GetExcelVar(Index, SheetNo, PicHCM, TotalCol, TotalRow, sTop1, sLeft1, CmtHCM)
        '画像サイズセット
        cPrintAttr.ExCopyPicScaling(cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH, CP)

        If cPageAttribute.GetPicStyle1(PageNum) Then
            px = cPrintAttr.PicMarginSetting(CP, cPrintPreviewEx.emPicW)
        Else
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                px = 100
            Else
                px = 100
            End If
        End If

        FlagHead = cPageAttribute.GetFlagHeader(PageNum)
        FlagTitle = cPageAttribute.GetFlagTitle(PageNum)
        FlagCmt = cPageAttribute.GetFlagComment(PageNum)
        FlagFOOT = cPageAttribute.GetFlagFooter(PageNum)
        kmTate = cPageAttribute.GetTateNum(PageNum)
        kmYoko = cPageAttribute.GetYokoNum(PageNum)
        FlagKeisen = cPageAttribute.GetKeisenShow(PageNum)
        ' The value read for the previous page (PageNum - 1) is added to every frame number k as a
        ' base, so numbering continues from earlier pages.
        mTotalKosu = cPageAttribute.GetTotalKosu(PageNum - 1)

        FlagTY = cPageAttribute.GetFlagTY(PageNum)
        ' KosuTate is the frame count of one page, for example 3 rows by 2 columns gives 6. Each
        ' further page of the spread shifts k by this amount through the (jj + ii) term.
        KosuTate = kmTate * kmYoko

        Call mSetPicTCPos.SetColPicColTCFor袋とじ(PageNum, PicCol, TCCol)

        ' Only Excel save with page roll moves the origin: a FlagTY of 0 starts at column 1, row 1,
        ' and any other value at column 0, row 2. Every other output starts at column 0, row 1.
        ' The reset below gets the same origin, so it clears the same cells.
        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave) Then
            If FlagTY = 0 Then
                StartCellCol = 1
                StartCellRow = 1
            Else
                StartCellCol = 0
                StartCellRow = 2
            End If
        Else
            StartCellCol = 0
            StartCellRow = 1
        End If
        'ページ番号表示
        With cPrinterSetting.PrintPreviewForm.XlsReport1
            ' The number shown is PageNum + PreTotalPageNum, so a sheet drawn after earlier sheets
            ' continues their page count.
            Call VBReportPageNumShowFor袋とじExcel97(cPrinterSetting.PrintPreviewForm.XlsReport1, CP, PageNum + PreTotalPageNum, cPageAttribute.GetFlagTY(PageNum), tmpTotalPageNum, TotalCol, TotalRow)
            rowStart = StartCellRow
            colStart = StartCellCol
            For jj = 0 To tmYoko
                For ii = 0 To tmTate
                    If FlagHead Then
                        ' Header text is indexed by PageNum + jj + ii, so each page of the spread
                        ' takes the next header entry.
                        If Not cPublicVar.HeaderArray(PageNum + jj + ii) = String.Empty Then
                            Call cPrintPreviewExExcel97.DrawHeaderRTFTextExcel97(cPrintFolderEx.ColS(jj), cPrintFolderEx.RowH(ii), PageNum + jj + ii, HFW, CP)
                        End If
                        '題名・ロゴ
                        Call cPrintAttr.DrawHeaderLogo(CP, PageNum, cPrintFolderEx.ColS(jj), cPrintFolderEx.RowH(ii), HFW, cPageAttribute.GetHeadH(PageNum), False, Index, tmpTotalSheetNum, PreTotalRow)
                        ' The header takes two rows. The content also moves one column right when
                        ' sLeft1 is nonzero, the same rule as without a header.
                        rowStart += 2
                        If Not sLeft1 = 0 Then
                            colStart += 1
                        End If
                    Else
                        ' Without a header, one spacer row is kept only when sTop1 is nonzero.
                        If Not sTop1 = 0 Then
                            rowStart += 1
                        End If
                        If Not sLeft1 = 0 Then
                            colStart += 1
                        End If
                    End If
                    ' rowEnd and colEnd keep the top-left cell of the frame grid. The frame loops
                    ' return to them after each column (this branch) or row (the other branch) of
                    ' frames.
                    rowEnd = rowStart
                    colEnd = colStart
                    ' FlagTYArray chooses the frame order. When set, frames run down each column
                    ' before moving right; otherwise they run across each row before moving down.
                    If cPublicVar.FlagTYArray Then
                        For i = 0 To kmYoko - 1
                            For j = 0 To kmTate - 1
                                ' Worked example with kmTate 3, kmYoko 2, mTotalKosu 0: on the
                                ' first page, column 0 holds k 1 to 3 and column 1 holds k 4 to 6.
                                ' The next page of the spread (jj + ii = 1) starts at 7.
                                k = i * kmTate + j + 1 + (jj + ii) * KosuTate + mTotalKosu
                                'タイトル
                                If FlagTitle Then
                                    If Not cPublicVar.TitleArray(k) = String.Empty Then
                                        Call cPrintPreviewExExcel97.DrawTitleRTFTextExcel97(colStart, rowStart, k, PageNum, TCW, TmH, CP)
                                    End If
                                    ' The title takes two rows even when its text is empty, so
                                    ' pictures in every frame stay on the same rows.
                                    rowStart += 2
                                End If
                                'Picture
                                PicName = cPublicVar.PicArray(k)
                                ' A frame with a picture name hands its cell to
                                ' SetExcelSavePicInfo, with the row shifted by PreTotalRow. A
                                ' frame without one gets a blank frame drawn in its place.
                                If Not PicName = String.Empty Then
                                    Call cPrintAttr.SetExcelSavePicInfo(Index, k, tmpTotalSheetNum, PreTotalRow + rowStart, colStart, cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH)
                                Else
                                    Call cPrintAttr.DrawYohakuExcel97(colStart, rowStart, PageNum, k)
                                End If
                                ' The offsets and size set here are multiplied by CMillToTwipX/Y
                                ' and rounded with CInt. The tag image is then drawn on the canvas
                                ' of the single cell at the cursor, and only when ExCopyPicTag is
                                ' not Nothing.
                                Call cPrintPreviewEx.ExCopyPicTagDraw(lLeft, ltop, lwidth, PicHeight, cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH, k, CP)
                                If Not cPrintPreviewEx.ExCopyPicTag Is Nothing Then
                                    .Pos(colStart, rowStart, colStart, rowStart).Canvas.Draw(cPrintPreviewEx.ExCopyPicTag, CInt(lLeft * cPublicVar.CMillToTwipX), CInt(ltop * cPublicVar.CMillToTwipY), CInt(lwidth * cPublicVar.CMillToTwipX), CInt(PicHeight * cPublicVar.CMillToTwipY), True)
                                End If
                                ColEx = colStart
                                RowEx = rowStart
                                ' The picture block is PicHCM rows plus a 2-row gap. The comment,
                                ' if any, starts right below it.
                                rowStart = rowStart + PicHCM + 2
                                'Comment
                                If FlagCmt Then
                                    If Not cAlbum1.IsCommentEmpty(k) Then
                                        Call cPrintPreviewExExcel97.DrawCommentRTFTextExcel97(colStart, rowStart, cPrintPreviewEx.emtmpRows(Index)(SheetNo), k, PageNum, FlagKeisen, TCW, CmH, CP)
                                    Else
                                        ' An empty comment gets ruled lines only when FlagKeisen is
                                        ' set and the output is not Excel save. The outer frame
                                        ' line is drawn in every case.
                                        If FlagKeisen And cPrinterSetting.vbReportOutPut.MM_ExcelSave <> CP Then
                                            Call cPrintAttr.DrawLineExcel97(PageNum, k, colStart, rowStart, CmH, TCW)
                                        End If
                                    End If
                                    cPrintAttr.DrawCommentOuterLineExcel97(CP, PageNum, k, colStart, rowStart, TCW, CmH, cPrintPreviewEx.emtmpRows(Index)(SheetNo))
                                    ' After a frame, rowStart is its top plus 2 for a title,
                                    ' PicHCM + 2, and CmtHCM + 2 for a comment. For example,
                                    ' PicHCM 10 and CmtHCM 4 with a title gives a frame height of
                                    ' 20 rows.
                                    rowStart = rowStart + CmtHCM + 2
                                End If
                            Next
                            ' The next column of frames is two columns to the right and starts
                            ' again at the grid's top row.
                            colStart += 2
                            rowStart = rowEnd
                        Next
                    Else
                        For i = 0 To kmTate - 1
                            For j = 0 To kmYoko - 1
                                ' Frames are numbered across each row: with kmTate 3 and kmYoko 2,
                                ' row 0 holds k 1 and 2, row 1 holds 3 and 4, and row 2 holds 5
                                ' and 6.
                                k = i * kmYoko + j + 1 + (jj + ii) * KosuTate + mTotalKosu
                                'タイトル
                                If FlagTitle Then
                                    If Not cPublicVar.TitleArray(k) = String.Empty Then
                                        Call cPrintPreviewExExcel97.DrawTitleRTFTextExcel97(colStart, rowStart, k, PageNum, TCW, TmH, CP)
                                    End If
                                    rowStart = rowStart + 2
                                End If
                                'Picture
                                PicName = cPublicVar.PicArray(k)
                                If Not PicName = String.Empty Then
                                    Call cPrintAttr.SetExcelSavePicInfo(Index, k, tmpTotalSheetNum, PreTotalRow + rowStart, colStart, cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH)
                                Else
                                    Call cPrintAttr.DrawYohakuExcel97(colStart, rowStart, PageNum, k)
                                End If
                                Call cPrintPreviewEx.ExCopyPicTagDraw(lLeft, ltop, lwidth, PicHeight, cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH, k, CP)
                                If Not cPrintPreviewEx.ExCopyPicTag Is Nothing Then
                                    .Pos(colStart, rowStart, colStart, rowStart).Canvas.Draw(cPrintPreviewEx.ExCopyPicTag, CInt(lLeft * cPublicVar.CMillToTwipX), CInt(ltop * cPublicVar.CMillToTwipY), CInt(lwidth * cPublicVar.CMillToTwipX), CInt(PicHeight * cPublicVar.CMillToTwipY), True)
                                End If
                                ColEx = colStart
                                RowEx = rowStart
                                ' In this branch, drawing the comment does not move rowStart, so
                                ' the step back below only has to undo the title and picture rows.
                                rowStart = rowStart + PicHCM + 2
                                'Comment
                                If FlagCmt Then
                                    If Not cAlbum1.IsCommentEmpty(k) Then
                                        Call cPrintPreviewExExcel97.DrawCommentRTFTextExcel97(colStart, rowStart, cPrintPreviewEx.emtmpRows(Index)(SheetNo), k, PageNum, FlagKeisen, TCW, CmH, CP)
                                    Else
                                        If FlagKeisen And cPrinterSetting.vbReportOutPut.MM_ExcelSave <> CP Then
                                            Call cPrintAttr.DrawLineExcel97(PageNum, k, colStart, rowStart, CmH, TCW)
                                        End If
                                    End If
                                    cPrintAttr.DrawCommentOuterLineExcel97(CP, PageNum, k, colStart, rowStart, TCW, CmH, cPrintPreviewEx.emtmpRows(Index)(SheetNo))
                                End If
                                colStart = colStart + 2
                                'タイトル名
                                If FlagTitle Then
                                    ' Trace from a frame top r: the title gives r + 2, and the
                                    ' picture gives r + 2 + PicHCM + 2. Subtracting PicHCM + 4
                                    ' returns to r, so the next frame to the right lines up.
                                    rowStart = rowStart - (PicHCM + 4)  '2005/10/20
                                Else
                                    rowStart = rowStart - (PicHCM + 2)  '2005/10/20
                                End If
                            Next
                            ' The cursor goes back to the grid's left column and then down by one
                            ' full frame height. That height is 2 for the title, PicHCM + 2 for
                            ' the picture and CmtHCM + 2 for the comment, which gives the four
                            ' sums below.
                            colStart = colEnd
                            If FlagTitle Then
                                If FlagCmt Then
                                    rowStart = rowStart + CmtHCM + (PicHCM + 6)  '2005/10/20
                                Else
                                    rowStart = rowStart + (PicHCM + 4)  '2005/10/20
                                End If
                            Else
                                If FlagCmt Then
                                    rowStart = rowStart + CmtHCM + (PicHCM + 4)  '2005/10/20
                                Else
                                    rowStart = rowStart + (PicHCM + 2)  '2005/10/20
                                End If
                            End If
                        Next
                    End If
                    '複数ページの場合のみ
                    If FlagFOOT Then
                        ' Footer text uses the same PageNum + jj + ii index as the header, so the
                        ' header and footer of a page come from the same entry.
                        If Not cPublicVar.FooterArray(PageNum + jj + ii) = String.Empty Then
                            Call cPrintPreviewExExcel97.DrawFooterRTFTextExcel97(cPrintFolderEx.ColS(jj), cPrintFolderEx.rowF(ii), PageNum + jj + ii, HFW, CP)
                        End If
                        Call cPrintAttr.DrawFooterLogo(CP, PageNum, cPrintFolderEx.ColS(jj), cPrintFolderEx.rowF(ii), HFW, cPageAttribute.GetFootH(PageNum), False, Index, tmpTotalSheetNum, PreTotalRow)
                    End If
                    ' When pages are stacked (tmTate = 1), the lower page starts at column
                    ' StartCellCol, 5 rows below rowF(0), or 3 rows below for Excel save with page
                    ' roll. In every other case only the row goes back to StartCellRow, and
                    ' colStart keeps its value.
                    If ii = 0 And tmTate = 1 Then
                        colStart = StartCellCol
                        rowStart = cPrintFolderEx.rowF(ii)
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
                            rowStart = rowStart + 5
                        Else
                            rowStart = rowStart + 3
                        End If
                    Else
                        rowStart = StartCellRow
                    End If
                Next
                ' After the left page of a two-wide spread, the right page starts after ColE(0),
                ' one column further when sLeft1 is nonzero. The gap is 3 columns, or 1 for
                ' Excel save with page roll.
                If jj = 0 And tmYoko = 1 Then
                    '2005/02/13
                    If Not sLeft1 = 0 Then
                        colStart = cPrintFolderEx.ColE(jj) + 1
                    Else
                        colStart = cPrintFolderEx.ColE(jj)
                    End If
                    ' Worked example: with ColE(0) at 20 and sLeft1 nonzero, colStart becomes 21.
                    ' Print output then adds 3, so the right page begins at column 24; Excel save
                    ' with page roll adds 1, giving 22.
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
                        colStart = colStart + 3
                    Else
                        colStart = colStart + 1
                    End If
                End If
            Next
        End With
        ' The reset runs only for a single page with no second page across or below. It starts
        ' from the same StartCellRow and StartCellCol the drawing used.
        If tmTate = 0 And tmYoko = 0 Then
            Call Layout3CellAttributeResetFor袋とじExcel97(Index, CP, SheetNo, PageNum, StartCellRow, StartCellCol)
        End If
    End Sub
    ''' <summary>
    ''' The cursor moves with the same steps as the column-ordered drawing, but cells are cleared
    ''' only where j = 1 or k = 1. Layout counts come from cPrintFolderEx.mTate and mYoko rather
    ''' than from the caller.
    ''' </summary>
    Private Sub Layout3CellAttributeResetFor袋とじExcel97(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal SheetNo As Integer, ByVal PageNum As Integer, ByVal StartCellRow As Integer, ByVal StartCellCol As Integer)
        Dim PicCol(1) As Integer, TCCol(1) As Integer
        Dim ii As Integer, j As Integer, k As Integer, jj As Integer
        Dim rowEnd As Integer, colEnd As Integer
        Dim sTop1 As Single, sLeft1 As Single
        Dim tmpCommentRows As Integer
        Dim RowEx As Integer

        Dim FlagHead As Boolean, FlagTitle As Boolean, FlagCmt As Boolean, FlagFOOT As Boolean
        Dim kmTate As Integer, kmYoko As Integer
        Dim tmpRows As Integer

        FlagHead = cPageAttribute.GetFlagHeader(PageNum)
        FlagTitle = cPageAttribute.GetFlagTitle(PageNum)
        FlagCmt = cPageAttribute.GetFlagComment(PageNum)
        FlagFOOT = cPageAttribute.GetFlagFooter(PageNum)
        kmTate = cPageAttribute.GetTateNum(PageNum)
        kmYoko = cPageAttribute.GetYokoNum(PageNum)
        ' This call takes six arguments, unlike the one in the drawing routine. Below, tmpRows
        ' is the picture height in rows and tmpCommentRows the comment height.
        cPrintPreviewEx.GetExcelVar(Index, SheetNo, tmpRows, sTop1, sLeft1, tmpCommentRows)
        Call mSetPicTCPos.SetColPicColTCFor袋とじ(PageNum, PicCol, TCCol)
        With cPrinterSetting.PrintPreviewForm.XlsReport1
            For j = 0 To cPrintFolderEx.mTate
                For k = 0 To cPrintFolderEx.mYoko
                    '複数ページもしくは１ページ専用のエリア例
                    If j = 1 Or k = 1 Then
                        If FlagHead Then
                            .Pos(cPrintFolderEx.ColS(k), cPrintFolderEx.RowH(j), cPrintFolderEx.ColE(k), cPrintFolderEx.RowH(j)).Clear()
                        End If
                        If FlagFOOT Then
                            .Pos(cPrintFolderEx.ColS(k), cPrintFolderEx.rowF(j), cPrintFolderEx.ColE(k), cPrintFolderEx.rowF(j)).Clear()
                        End If
                    End If
                Next
            Next
            rowEnd = StartCellRow
            colEnd = StartCellCol
            For j = 0 To cPrintFolderEx.mYoko
                For k = 0 To cPrintFolderEx.mTate
                    ' These steps match the drawing: a header takes 2 rows; without a header, one
                    ' spacer row is added when sTop1 is nonzero; and one spacer column is added
                    ' when sLeft1 is nonzero.
                    If FlagHead Then
                        If sLeft1 = 0.0F Then
                            rowEnd = rowEnd + 2
                            colEnd = colEnd
                        Else
                            rowEnd = rowEnd + 2
                            colEnd = colEnd + 1
                        End If
                    Else
                        If sTop1 = 0.0F Then
                            rowEnd = rowEnd
                        Else
                            rowEnd = rowEnd + 1
                        End If
                        If sLeft1 = 0.0F Then
                            colEnd = colEnd
                        Else
                            colEnd = colEnd + 1
                        End If
                    End If
                    ' RowEx keeps the grid top, and each column of frames returns to it.
                    RowEx = rowEnd
                    'コマのエリアの書式のクリア
                    For ii = 0 To kmYoko - 1
                        For jj = 0 To kmTate - 1
                            If FlagTitle Then
                                ' The cursor still advances for the index-0 area, so the positions
                                ' reached in the index-1 area match the drawing. With a title,
                                ' this clears the title row and the picture rows rowEnd + 2 to
                                ' rowEnd + tmpRows + 2.
                                If j = 1 Or k = 1 Then
                                    .Pos(colEnd, rowEnd + 2, colEnd, rowEnd + tmpRows + 2).Clear()
                                    .Pos(colEnd, rowEnd, colEnd, rowEnd).Clear()
                                End If
                                If FlagCmt Then
                                    ' This moves past the 2-row title, the picture and its 2-row
                                    ' gap to the comment block, as the drawing does. With tmpRows
                                    ' 10 and tmpCommentRows 4, a frame advances 20 rows in total.
                                    rowEnd = rowEnd + tmpRows + 4
                                    If j = 1 Or k = 1 Then
                                        .Pos(colEnd, rowEnd, colEnd, rowEnd + tmpCommentRows).Clear()
                                    End If
                                    rowEnd = rowEnd + tmpCommentRows + 2
                                Else
                                    rowEnd = rowEnd + tmpRows + 4
                                End If
                            Else
                                ' Without a title, the picture rows start at the frame top itself,
                                ' from rowEnd to rowEnd + tmpRows.
                                If j = 1 Or k = 1 Then
                                    .Pos(colEnd, rowEnd, colEnd, rowEnd + tmpRows).Clear()
                                End If
                                If FlagCmt Then
                                    rowEnd = rowEnd + tmpRows + 2
                                    If j = 1 Or k = 1 Then
                                        .Pos(colEnd, rowEnd, colEnd, rowEnd + tmpCommentRows).Clear()
                                    End If
                                    rowEnd = rowEnd + tmpCommentRows + 2
                                Else
                                    rowEnd = rowEnd + tmpRows + 2
                                End If
                            End If
                        Next
                        ' The next column of frames is two columns to the right, matching the
                        ' drawing.
                        colEnd = colEnd + 2
                        rowEnd = RowEx
                    Next
                    ' When pages are stacked, the lower area starts 5 rows below rowF(0), or 3 for
                    ' Excel save with page roll, mirroring the drawing's move to the lower page.
                    If k = 0 And cPrintFolderEx.mTate = 1 Then
                        colEnd = StartCellCol
                        rowEnd = cPrintFolderEx.rowF(k)
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
                            rowEnd = rowEnd + 5
                        Else
                            rowEnd = rowEnd + 3
                        End If
                    Else
                        rowEnd = StartCellRow
                    End If
                Next
                ' This is the same column jump as the drawing's move to the right page, so the
                ' cleared frame columns line up with where that page would be drawn.
                If j = 0 And cPrintFolderEx.mYoko = 1 Then
                    '2005/02/13
                    If Not sLeft1 = 0 Then
                        colEnd = cPrintFolderEx.ColE(j) + 1
                    Else
                        colEnd = cPrintFolderEx.ColE(j)
                    End If
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
                        colEnd = colEnd + 3
                    Else
                        colEnd = colEnd + 1
                    End If
                End If
            Next
        End With
    End Sub
#End Region
End Module
