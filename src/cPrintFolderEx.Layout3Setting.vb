' Lays out one bound-folder (袋とじ) page as a grid of Excel-style columns and rows on the preview
' report control, where one sheet holds two copies of the page, side by side or stacked depending
' on flagTY. It first reads the page's attributes and margins, then sizes each picture as large as
' fits both the paper height and width, and spreads the leftover space into gaps and padding. It
' then writes column widths and row heights, recording picture column spans in ColS/ColE and
' footer rows in rowF. A final pass walks the same grid to apply title, picture-frame and comment
' attributes, and SetExcelVar receives the resulting counts.
Option Strict Off
Option Explicit On

Imports Excel = Microsoft.Office.Interop.Excel

Partial Module cPrintFolderEx
	
	'複数ページを一括してDBから読み込んでプレビューを表示する場合
	'1ページプレビューは別で存在する
	
	'UPGRADE_NOTE: 行/列数は、 に再設計されました。 詳細については、'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DDEF2597367"' をクリックしてください。

    '袋とじのレイアウト設定
    Private Sub Layout3SettingFor袋とじ(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal SheetNo As Integer, ByVal PageNum As Integer, ByRef TCW As Single, ByRef CmH As Single, ByRef TmH As Single, ByRef HFW As Single)
        Dim FPV, HPV, curCol, curRow As Integer
        Dim picCol(1) As Integer
        Dim picColTC(1) As Integer
        Dim footH, headH, picHByH, picHByW As Single
        Dim idxA, rowWork, restH, idxB, idxR, idxS, idxT As Integer
        Dim commentH, commentMaxW As Single
        Dim marginD, marginL As Integer
        Dim sideSpace, footSpace, footRowH, gapColWidth, commentPad, picGapH, picGapV, titlePad As Single
        Dim marginR, startCol, startRow As Integer
        Dim titleH, vertSpace As Single
        Dim marginU, flagTY, rowBase, commentRows As Integer
        Dim flagComment, flagFooter, flagHeader As Boolean
        Dim selectedPaper As Integer
        Dim flagTitle As Boolean
        Dim gapW, gapH As Single
        Dim picRows, tateNum, yokoNum, colCount, rowCount, footAdj As Integer
        Dim picWByH, picWByW, spaceW, spaceH As Single
        ' Height of the thin edge rows written at the very top, the very bottom and on both sides
        ' of the fold between halves. The sheet margins handed to the control are reduced by this
        ' amount, so the edge rows stand in for it.
        Dim edgeH As Integer = 5

        ' Every size below depends on these per-page settings; tateNum and yokoNum are the picture
        ' counts down and across one half.
        flagHeader = cPageAttribute.GetFlagHeader(PageNum)
        flagTitle = cPageAttribute.GetFlagTitle(PageNum)
        flagComment = cPageAttribute.GetFlagComment(PageNum)
        flagFooter = cPageAttribute.GetFlagFooter(PageNum)
        tateNum = cPageAttribute.GetTateNum(PageNum)
        yokoNum = cPageAttribute.GetYokoNum(PageNum)
        HPV = cPageAttribute.GetHPV(PageNum)
        FPV = cPageAttribute.GetFPV(PageNum)
        flagTY = cPageAttribute.GetFlagTY(PageNum)
        titlePad = cPageAttribute.GetPTV(PageNum)

        ' Fills the shared paperW/paperH for the chosen paper and orientation; every height and
        ' width formula below subtracts from these two values.
        GetAlbumFolderPaperSizeEx(cPublicVar.m_FlagPaperSize, flagTY, cPrintPreviewEx.paperW, cPrintPreviewEx.paperH, True)
        cPrintAttr.SetExcelSavePaperH(cPrintPreviewEx.paperH, CP)
        mSetPicTCPos.SetColPicColTCFor袋とじ(PageNum, picCol, picColTC)

        ' Header height includes its padding HPV, because the header is later written as two rows:
        ' the text row (headH - HPV) and a padding row.
        If flagHeader Then
            headH = cPageAttribute.GetHeadH(PageNum) + HPV
        Else
            headH = 0.0F
        End If
        ' With no footer, footAdj = 1 reserves a one-unit row in place of the footer, so the
        ' height formulas still subtract it.
        If flagFooter Then
            footH = cPageAttribute.GetFootH(PageNum) + FPV
            footAdj = 0
        Else
            footH = 0.0F
            footAdj = 1
        End If

        picGapH = cPageAttribute.GetPPH(PageNum)
        picGapV = cPageAttribute.GetPPV(PageNum)

        selectedPaper = cPublicVar.tmPageInfo(PageNum).tmFlagSelectedPaper
        SetVBReportExcel2007FolderMargin(selectedPaper, marginL, marginR, marginU, marginD)
        ' Margins are raised to at least 7 so that marginU - edgeH and marginD - edgeH, used for
        ' the sheet margin and the fold rows, stay at least 2.
        If marginU < 7 Then
            marginU = 7
        End If
        If marginD < 7 Then
            marginD = 7
        End If

        ' Normal case (anything other than Excel save with page roll): with flagTY = 0 the halves
        ' sit left and right, both outer sides use marginL and mYoko = 1. Otherwise they stack,
        ' top and bottom both use marginU and mTate = 1.
        If Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
            If flagTY = 0 Then
                cPrintPreviewEx.tmL = marginL
                cPrintPreviewEx.tmR = marginL
                cPrintPreviewEx.tmU = marginU
                cPrintPreviewEx.tmD = marginD
                mTate = 0
                mYoko = 1
            Else
                cPrintPreviewEx.tmL = marginL
                cPrintPreviewEx.tmR = marginR
                cPrintPreviewEx.tmU = marginU
                cPrintPreviewEx.tmD = marginU
                mTate = 1
                mYoko = 0
            End If
        ElseIf flagTY = 0 Then
            If marginL >= marginR Then
                cPrintPreviewEx.tmL = marginR
            Else
                cPrintPreviewEx.tmL = marginL
            End If
            cPrintPreviewEx.tmR = 0
            cPrintPreviewEx.tmU = marginU
            cPrintPreviewEx.tmD = marginD
            mTate = 0
            mYoko = 1
        Else
            If marginU >= marginD Then
                cPrintPreviewEx.tmU = marginD
            Else
                cPrintPreviewEx.tmU = marginU
            End If
            cPrintPreviewEx.tmD = edgeH
            cPrintPreviewEx.tmL = marginL
            cPrintPreviewEx.tmR = marginR
            mTate = 1
            mYoko = 0
        End If

        ' titleH includes the title padding; TmH hands back only the text height for the caller.
        If flagTitle Then
            titleH = cPageAttribute.GetTitleH(PageNum) + titlePad
            TmH = titleH - titlePad
        Else
            titleH = 0.0F
            TmH = 0.0F
        End If

        commentMaxW = cPageAttribute.GetCommentMaxW(PageNum)
        If flagComment Then
            commentH = cPageAttribute.GetCommentH(PageNum)
        Else
            commentH = 0.0F
        End If
        ' Comment padding is the row between a picture and its comment, so it only counts when
        ' comments are shown.
        If Not flagComment Then
            commentPad = 0.0F
        Else
            commentPad = cPageAttribute.GetPCV(PageNum)
        End If

        ' Height per picture when the page height is the limit. For example, paperH 297, tateNum
        ' 2, picGapV 5, no title, comment 20 + pad 2, margins 10 + 10, no header or footer,
        ' footAdj 1 gives (297 - 5 - 44 - 20 - 1) / 2 = 113.5.
        picHByH = (cPrintPreviewEx.paperH - (tateNum - 1) * picGapV - tateNum * (titleH + commentH + commentPad) - marginU - marginD - headH - footH - footAdj) / tateNum
        picWByH = picHByH * cPageAttribute.GetnRatio(PageNum)
        ' Width per picture when the page width is the limit; each of the two candidates is
        ' converted to the other dimension through the page ratio.
        picWByW = (cPrintPreviewEx.paperW - marginL - marginR - (yokoNum - 1) * picGapH) / yokoNum
        picHByW = picWByW / cPageAttribute.GetnRatio(PageNum)

        ' The smaller width wins, so the picture fits both ways while keeping the page ratio.
        If picWByH <= picWByW Then
            cPrintPreviewEx.emPicW = picWByH
            cPrintPreviewEx.emPicH = picHByH
        Else
            cPrintPreviewEx.emPicW = picWByW
            cPrintPreviewEx.emPicH = picHByW
        End If

        ' Vertical leftover split evenly between picture rows once the chosen height is known; it
        ' is left at 0 when there is a single row.
        If tateNum > 1 Then
            spaceH = (cPrintPreviewEx.paperH - tateNum * (cPrintPreviewEx.emPicH + titleH + commentH + commentPad) - headH - footH - footAdj - marginU - marginD) / (tateNum - 1)
        End If
        If yokoNum > 1 Then
            spaceW = (cPrintPreviewEx.paperW - marginL - marginR - yokoNum * cPrintPreviewEx.emPicW) / (yokoNum - 1)
        End If

        ' With one picture across, the spare width is split evenly into a side column on the left
        ' and on the right of each half.
        If yokoNum = 1 Then
            sideSpace = (cPrintPreviewEx.paperW - marginL - marginR - cPrintPreviewEx.emPicW) / 2.0F
        Else
            sideSpace = 0.0F
        End If
        If tateNum = 1 Then
            vertSpace = (cPrintPreviewEx.paperH - titleH - commentH - commentPad - marginU - marginD - headH - footH - footAdj - cPrintPreviewEx.emPicH) / 2.0F
        Else
            vertSpace = 0.0F
        End If

        If tateNum = 1 Then
            gapH = 0.0F
        Else
            ' With two rows and a large leftover, only half of it becomes the gap and the rest is
            ' centred above and below. For example, spaceH 30 and picGapV 5 give gapH 15 and
            ' vertSpace (30 - 15) / 2 = 7.5.
            If tateNum = 2 And spaceH > picGapV * 2.0F Then
                gapH = spaceH / 2.0F
                vertSpace = (cPrintPreviewEx.paperH - ((titleH + commentH + commentPad + cPrintPreviewEx.emPicH) * tateNum + gapH * (tateNum - 1) + marginU + marginD + headH + footH + footAdj)) / 2.0F
            Else
                gapH = spaceH
            End If
            If gapH < 0.0F Then
                gapH = 0.0F
            End If
        End If

        If yokoNum = 1 Then
            gapW = 0.0F
        Else
            ' Same rule across: with two columns and a wide leftover, half goes to the gap and
            ' sideSpace takes the rest, here measured against GetAlbumFolderPaperWidth.
            If yokoNum = 2 And spaceW > picGapH * 2.0F Then
                gapW = spaceW / 2.0F
                sideSpace = (cPrintAttr.GetAlbumFolderPaperWidth(cPublicVar.m_FlagPaperSize, flagTY) - marginL - marginR - cPrintPreviewEx.emPicW * yokoNum - gapW * (yokoNum - 1)) / 2.0F
            Else
                gapW = spaceW
            End If
            If gapW < 0.0F Then
                gapW = 0.0F
            End If
        End If

        ' The column and row factors are picked only for output other than Excel save, choosing
        ' between two close constants by whether the relevant gap or padding exceeds 1.
        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            If yokoNum > 1 Then
                If gapW > 1.0F Then
                    cPrintPreviewEx.ColFactor = 1.974F
                Else
                    cPrintPreviewEx.ColFactor = 1.972F
                End If
            Else
                cPrintPreviewEx.ColFactor = 1.974F
            End If
            If flagComment Then
                If commentPad > 1.0F Then
                    cPrintPreviewEx.RowFactor = 0.325F
                Else
                    cPrintPreviewEx.RowFactor = 0.324F
                End If
            ElseIf gapH > 1.0F Then
                cPrintPreviewEx.RowFactor = 0.325F
            Else
                cPrintPreviewEx.RowFactor = 0.324F
            End If
        End If

        ' Gaps under 3 are not kept as real space: the gap column gets a fixed narrow width (0.1
        ' or 0.2) and gapW becomes 0, so HFW below leaves it out.
        If gapW < 3.0F Then
            If gapW <= 1.0F Then
                gapColWidth = 0.1F
            Else
                gapColWidth = 0.2F
            End If
            gapW = 0.0F
        Else
            gapColWidth = gapW / cPrintPreviewEx.ColPoint
        End If

        ' HFW is the width of one half's picture block, pictures plus kept gaps, returned to the
        ' caller for header and footer width.
        HFW = cPrintPreviewEx.emPicW * yokoNum + gapW * (yokoNum - 1)

        cPrintPreviewEx.PreviewPicWidth = cPrintPreviewEx.emPicW
        cPrintPreviewEx.PreviewPicHeight = cPrintPreviewEx.emPicH
        cPrintPreviewEx.PreviewPicWidthPoint = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
        cPrintPreviewEx.PreviewMamezuWidth = cPrintPreviewEx.emPicW
        cPrintPreviewEx.PreviewMamezuWidthPoint = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)

        Dim lineH As Single
        Dim xlsx As AxXlsxReport.AxXlsxReport = cPrinterSetting.PrintPreviewForm.XlsxReport1

        SetVBReportExcelFolderPaperSize(cPublicVar.m_FlagPaperSize, flagTY)
        ' Top and bottom margins are reduced by edgeH because an edgeH-high row is written at each
        ' end of the sheet.
        xlsx.Page.Attr.Margin(cPrintPreviewEx.tmL, cPrintPreviewEx.tmR, cPrintPreviewEx.tmU - edgeH, cPrintPreviewEx.tmD - edgeH)
        xlsx.Option.ScaleMode = CType(1, XlsxReport.XLSX_SCALEMODE)

        '列幅の設定
        startCol = 0
        ' Excel save with page roll, halves side by side: column 0 absorbs the difference between
        ' the two side margins, so the grid starts at column 1.
        If flagTY = 0 AndAlso (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave) Then
            xlsx.Pos(startCol, 0, startCol, 0).ColWidth = Math.Abs(marginL - marginR) / cPrintPreviewEx.ColPoint
            startCol = 1
        End If
        curCol = startCol
        colCount = startCol
        ' One pass per half. For example, with yokoNum 2, a side space and startCol 0: col 0 side,
        ' col 1 picture (ColS), col 2 gap, col 3 picture (ColE), col 4 side, then cols 5 and 6 as
        ' the fold margin, and the second half's side at col 7.
        For idxS = 0 To mYoko
            If sideSpace <> 0.0F Then
                xlsx.Pos(curCol, 0, curCol, 0).ColWidth = cPrintAttr.retColWidth(sideSpace / cPrintPreviewEx.ColPoint, CP)
                curCol = curCol + 1
                colCount = colCount + 1
            End If
            ColS(idxS) = curCol
            For idxA = 0 To yokoNum - 2
                xlsx.Pos(curCol, 0, curCol, 0).ColWidth = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
                xlsx.Pos(curCol + 1, 0, curCol + 1, 0).ColWidth = cPrintAttr.retColWidth(gapColWidth, CP)
                curCol = curCol + 2
                colCount = colCount + 2
            Next idxA
            xlsx.Pos(curCol, 0, curCol, 0).ColWidth = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
            curCol = curCol + 1
            colCount = colCount + 1
            ColE(idxS) = curCol - 1
            If sideSpace <> 0.0F Then
                xlsx.Pos(curCol, 0, curCol, 0).ColWidth = cPrintAttr.retColWidth(sideSpace / cPrintPreviewEx.ColPoint, CP)
                curCol = curCol + 1
                colCount = colCount + 1
            End If
            ' Between the two side-by-side halves, two columns of marginR width form the fold,
            ' except when saving to Excel with page roll.
            If (Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave) AndAlso (idxS = 0 And mYoko = 1) Then
                xlsx.Pos(curCol, 0, curCol, 0).ColWidth = cPrintAttr.retColWidth(marginR / cPrintPreviewEx.ColPoint, CP)
                xlsx.Pos(curCol + 1, 0, curCol + 1, 0).ColWidth = cPrintAttr.retColWidth(marginR / cPrintPreviewEx.ColPoint, CP)
                curCol = curCol + 2
                colCount = colCount + 2
            End If
        Next idxS
        ' With stacked halves, only one column set exists, so slot 1 mirrors slot 0.
        If mYoko = 0 Then
            ColS(1) = ColS(0)
            ColE(1) = ColE(0)
        End If

        '行高の設定
        curRow = 0
        startRow = 0
        ' Excel save with page roll, stacked halves: row 0 absorbs the difference between top and
        ' bottom margins, and everything moves down one row.
        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave) AndAlso flagTY = 1 Then
            xlsx.Pos(0, curRow, 0, curRow).RowHeight = Math.Abs(marginU - marginD) / 0.325
            SetUpperMarginAttr(0, curRow, colCount - 1, curRow, 0)
            curRow = curRow + 1
            startRow = startRow + 1
        End If
        ' Top edge row; when side columns exist, its margin attribute spans them too (ColS - 1 to
        ' ColE + 1).
        xlsx.Pos(0, curRow, 0, curRow).RowHeight = edgeH / 0.325
        For idxR = 0 To mYoko
            If sideSpace <> 0.0F Then
                SetUpperMarginAttr(ColS(idxR) - 1, curRow, ColE(idxR) + 1, curRow, idxR)
            Else
                SetUpperMarginAttr(ColS(idxR), curRow, ColE(idxR), curRow, idxR)
            End If
        Next idxR
        curRow = curRow + 1
        startRow = startRow + 1

        curRow = startRow
        rowCount = startRow
        ' One pass per stacked half (only one when mTate = 0). Each pass writes header, picture
        ' rows, footer and, after the first half, the fold rows.
        For idxS = 0 To mTate
            ' The header takes two rows: text height, then HPV padding plus any centring space
            ' vertSpace. Values above 10 are truncated to whole units.
            If flagHeader Then
                If vertSpace = 0.0F Then
                    xlsx.Pos(0, curRow, 0, curRow).RowHeight = (headH - HPV) / 0.325
                    xlsx.Pos(0, curRow + 1, 0, curRow + 1).RowHeight = HPV / 0.325
                    rowWork = curRow
                Else
                    xlsx.Pos(0, curRow, 0, curRow).RowHeight = (headH - HPV) / 0.325
                    If vertSpace > 10.0F Then
                        xlsx.Pos(0, curRow + 1, 0, curRow + 1).RowHeight = Int((vertSpace + HPV) / 0.325)
                    Else
                        xlsx.Pos(0, curRow + 1, 0, curRow + 1).RowHeight = (vertSpace + HPV) / 0.325
                    End If
                    rowWork = curRow
                End If
                RowH(idxS) = curRow
                For idxR = 0 To mYoko
                    cPrintAttr.SetHeaderAttrEx(CP, PageNum, ColS(idxR), rowWork, ColE(idxR), rowWork)
                Next idxR
                curRow = curRow + 2
                rowCount = rowCount + 2
            ElseIf Not vertSpace = 0.0F Then
                If vertSpace > 10.0F Then
                    xlsx.Pos(0, curRow, 0, curRow).RowHeight = Int(vertSpace / 0.325)
                Else
                    xlsx.Pos(0, curRow, 0, curRow).RowHeight = vertSpace / 0.325
                End If
                curRow = curRow + 1
                rowCount = rowCount + 1
            Else
                curRow = curRow
                rowCount = rowCount
            End If

            ' Height of each text line used to slice pictures and comments into rows: 15 except
            ' for Excel save with a comment type other than MM_Unite, where it comes from the
            ' comment font.
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType() = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then
                    lineH = 15.0F
                Else
                    lineH = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(PageNum, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                End If
            Else
                lineH = 15.0F
            End If

            ' All picture rows but the last are followed by a gap row; the last row is written
            ' after the loop, where rowWork tracks the final row for the footer.
            For idxA = 0 To tateNum - 2
                If flagTitle Then
                    xlsx.Pos(0, curRow, 0, curRow).RowHeight = (titleH - titlePad) / 0.325
                    xlsx.Pos(0, curRow + 1, 0, curRow + 1).RowHeight = titlePad / 0.325
                    curRow = curRow + 2
                    rowCount = rowCount + 2
                End If
                ' A picture becomes whole rows of lineH plus one remainder row. For example,
                ' emPicH 100 and lineH 15: 100 / 4.875 gives 20 rows of 15, and Int(307.69 - 300)
                ' = 7 for the remainder row.
                picRows = CInt(Int(cPrintPreviewEx.emPicH / (lineH * 0.325)))
                For idxR = 1 To picRows
                    xlsx.Pos(0, curRow + idxR - 1, 0, curRow + idxR - 1).RowHeight = lineH
                Next idxR
                restH = CInt(Int(cPrintPreviewEx.emPicH / 0.325 - lineH * picRows))
                ' Without a remainder row, picRows is decreased so that, in both branches, it ends
                ' as the offset of the picture's last row from its first; the cell pass relies on
                ' this.
                If restH > 0 Then
                    xlsx.Pos(0, curRow + picRows, 0, curRow + picRows).RowHeight = restH
                    curRow = curRow + picRows + 1
                    rowCount = rowCount + picRows + 1
                Else
                    curRow = curRow + picRows
                    rowCount = rowCount + picRows
                    picRows = picRows - 1
                End If
                ' Comment block: one padding row, then whole lineH rows and an optional remainder
                ' row. commentRows ends as the offset of the last comment row, as picRows does.
                If flagComment Then
                    xlsx.Pos(0, curRow, 0, curRow).RowHeight = commentPad / 0.325
                    commentRows = CInt(Int(commentH / (lineH * 0.325)))
                    For idxR = 1 To commentRows
                        xlsx.Pos(0, curRow + idxR, 0, curRow + idxR).RowHeight = lineH
                    Next idxR
                    restH = CInt(Int(commentH / 0.325 - lineH * commentRows))
                    If restH > 0 Then
                        xlsx.Pos(0, curRow + commentRows + 1, 0, curRow + commentRows + 1).RowHeight = restH
                        curRow = curRow + commentRows + 2
                        rowCount = rowCount + commentRows + 2
                    Else
                        curRow = curRow + commentRows + 1
                        rowCount = rowCount + commentRows + 1
                        commentRows = commentRows - 1
                    End If
                End If
                ' Gap row between picture rows, already clamped to be non-negative.
                xlsx.Pos(0, curRow, 0, curRow).RowHeight = gapH / 0.325
                curRow = curRow + 1
                rowCount = rowCount + 1
            Next idxA

            ' The last picture row in the half is written like the others, but without a trailing
            ' gap. rowWork tracks its final row so the footer lands right after it.
            If flagTitle Then
                xlsx.Pos(0, curRow, 0, curRow).RowHeight = (titleH - titlePad) / 0.325
                xlsx.Pos(0, curRow + 1, 0, curRow + 1).RowHeight = titlePad / 0.325
                curRow = curRow + 2
                rowCount = rowCount + 2
            End If
            picRows = CInt(Int(cPrintPreviewEx.emPicH / (lineH * 0.325)))
            For idxR = 1 To picRows
                xlsx.Pos(0, curRow + idxR - 1, 0, curRow + idxR - 1).RowHeight = lineH
            Next idxR
            restH = CInt(Int(cPrintPreviewEx.emPicH / 0.325 - lineH * picRows))
            If restH > 0 Then
                xlsx.Pos(0, curRow + picRows, 0, curRow + picRows).RowHeight = restH
                rowWork = curRow + picRows
                curRow = curRow + picRows + 1
                rowCount = rowCount + picRows + 1
            Else
                rowWork = curRow + picRows - 1
                curRow = curRow + picRows
                rowCount = rowCount + picRows
                picRows = picRows - 1
            End If
            If flagComment Then
                xlsx.Pos(0, curRow, 0, curRow).RowHeight = commentPad / 0.325
                commentRows = CInt(Int(commentH / (lineH * 0.325)))
                For idxR = 1 To commentRows
                    xlsx.Pos(0, curRow + idxR, 0, curRow + idxR).RowHeight = lineH
                Next idxR
                restH = CInt(Int(commentH / 0.325 - lineH * commentRows))
                If restH > 0 Then
                    xlsx.Pos(0, curRow + commentRows + 1, 0, curRow + commentRows + 1).RowHeight = restH
                    rowWork = curRow + commentRows + 1
                    curRow = curRow + commentRows + 2
                    rowCount = rowCount + commentRows + 2
                Else
                    rowWork = curRow + commentRows
                    curRow = curRow + commentRows + 1
                    rowCount = rowCount + commentRows + 1
                    commentRows = commentRows - 1
                End If
            End If

            ' The picture width and comment height are passed back by reference, and also go to
            ' SetCommentAttr1Ex below.
            TCW = cPrintPreviewEx.emPicW
            CmH = commentH

            If flagFooter Then
                If vertSpace = 0.0F Then
                    ' Space left above the footer text once headers, pictures, comments, gaps and
                    ' the footer text are taken from the paper; one gapH is added back because the
                    ' last row has no gap.
                    footSpace = cPrintPreviewEx.paperH - marginU - marginD - headH - (footH - footAdj - FPV) - tateNum * (titleH + cPrintPreviewEx.emPicH + commentH + commentPad + gapH) + gapH
                    footRowH = FPV
                    ' The padding row above the footer takes whichever is larger, FPV or
                    ' footSpace, so the footer stays pinned to the bottom margin.
                    If FPV <= footSpace Then
                        footRowH = footSpace
                    End If
                    xlsx.Pos(0, rowWork + 1, 0, rowWork + 1).RowHeight = footRowH / 0.325
                    xlsx.Pos(0, rowWork + 2, 0, rowWork + 2).RowHeight = (footH - footAdj - FPV) / 0.325
                    curRow = rowWork + 2
                Else
                    If vertSpace > 10.0F Then
                        xlsx.Pos(0, rowWork + 1, 0, rowWork + 1).RowHeight = Int((vertSpace + FPV) / 0.325)
                    Else
                        xlsx.Pos(0, rowWork + 1, 0, rowWork + 1).RowHeight = (vertSpace + FPV) / 0.325
                    End If
                    xlsx.Pos(0, rowWork + 2, 0, rowWork + 2).RowHeight = (footH - footAdj - FPV) / 0.325
                    curRow = rowWork + 2
                End If
                ' rowF keeps the footer's last row per half; the cell pass uses it to find where
                ' the second stacked half starts.
                rowF(idxS) = curRow
                For idxR = 0 To mYoko
                    cPrintAttr.SetFooterAttrEx(CP, PageNum, ColS(idxR), rowWork + 2, ColE(idxR), rowWork + 2)
                    ' A single space is written into the first picture column of the footer row
                    ' for each half.
                    xlsx.Pos(ColS(idxR), rowWork + 2, ColS(idxR), rowWork + 2).Value = Space(1)
                Next idxR
                rowCount = rowCount + 2
            Else
                ' Without a footer, one closing row holds footAdj, plus vertSpace when the block
                ' is centred, and a single space.
                If Not vertSpace = 0.0F Then
                    If vertSpace > 10.0F Then
                        xlsx.Pos(0, rowWork + 1, 0, rowWork + 1).RowHeight = Int((vertSpace + footAdj) / 0.325)
                    Else
                        xlsx.Pos(0, rowWork + 1, 0, rowWork + 1).RowHeight = (vertSpace + footAdj) / 0.325
                    End If
                    curRow = rowWork + 1
                    xlsx.Pos(0, rowWork + 1, 0, rowWork + 1).Value = Space(1)
                    rowCount = rowCount + 1
                Else
                    xlsx.Pos(0, rowWork + 1, 0, rowWork + 1).RowHeight = footAdj / 0.325
                    curRow = rowWork + 1
                    xlsx.Pos(0, rowWork + 1, 0, rowWork + 1).Value = Space(1)
                    rowCount = rowCount + 1
                End If
                rowF(idxS) = curRow
            End If

            ' Fold between stacked halves: a lower edge row, two marginD - edgeH rows (except for
            ' Excel save with page roll), then an upper edge row for the second half.
            If idxS = 0 And mTate = 1 Then
                curRow = curRow + 1
                xlsx.Pos(0, curRow, 0, curRow).RowHeight = edgeH / 0.325
                For idxR = 0 To mYoko
                    If sideSpace <> 0.0F Then
                        SetLowerMarginAttr(ColS(idxR) - 1, curRow, ColE(idxR) + 1, curRow, idxR)
                    Else
                        SetLowerMarginAttr(ColS(idxR), curRow, ColE(idxR), curRow, idxR)
                    End If
                Next idxR
                curRow = curRow + 1
                rowCount = rowCount + 1
                If Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
                    xlsx.Pos(0, curRow, 0, curRow).RowHeight = (marginD - edgeH) / 0.325
                    If sideSpace <> 0.0F Then
                        SetLowerMarginAttr(ColS(idxS) - 1, curRow, ColE(idxS) + 1, curRow, idxS)
                    Else
                        SetLowerMarginAttr(ColS(idxS), curRow, ColE(idxS), curRow, idxS)
                    End If
                    xlsx.Pos(0, curRow + 1, 0, curRow + 1).RowHeight = (marginD - edgeH) / 0.325
                    If sideSpace <> 0.0F Then
                        SetUpperMarginAttr(ColS(idxS) - 1, curRow + 1, ColE(idxS) + 1, curRow + 1, idxS)
                    Else
                        SetUpperMarginAttr(ColS(idxS), curRow + 1, ColE(idxS), curRow + 1, idxS)
                    End If
                    curRow = curRow + 2
                    rowCount = rowCount + 2
                End If
                xlsx.Pos(0, curRow, 0, curRow).RowHeight = edgeH / 0.325
                For idxR = 0 To mYoko
                    If sideSpace <> 0.0F Then
                        SetUpperMarginAttr(ColS(idxR) - 1, curRow, ColE(idxR) + 1, curRow, idxR)
                    Else
                        SetUpperMarginAttr(ColS(idxR), curRow, ColE(idxR), curRow, idxR)
                    End If
                Next idxR
                curRow = curRow + 1
                rowCount = rowCount + 1
            End If
        Next idxS

        ' Bottom edge row closing the last half; rowCount includes it and is passed on to
        ' SetExcelVar.
        curRow = curRow + 1
        xlsx.Pos(0, curRow, 0, curRow).RowHeight = edgeH / 0.325
        For idxR = 0 To mYoko
            If sideSpace <> 0.0F Then
                SetLowerMarginAttr(ColS(idxR) - 1, curRow, ColE(idxR) + 1, curRow, idxR)
            Else
                SetLowerMarginAttr(ColS(idxR), curRow, ColE(idxR), curRow, idxR)
            End If
        Next idxR
        rowCount = rowCount + 1

        'セル属性の設定
        curRow = startRow
        ' The cell pass retraces the row and column layout written above, so its step sizes must
        ' match it exactly.
        curCol = startCol
        For idxS = 0 To mYoko
            For idxT = 0 To mTate
                ' Skips the two header rows, or the single vertSpace row, and the side-space
                ' column, to reach the first picture cell.
                If flagHeader Then
                    If sideSpace = 0.0F Then
                        curRow = curRow + 2
                        curCol = curCol
                    Else
                        curRow = curRow + 2
                        curCol = curCol + 1
                    End If
                Else
                    If vertSpace = 0.0F Then
                        curRow = curRow
                    Else
                        curRow = curRow + 1
                    End If
                    If sideSpace = 0.0F Then
                        curCol = curCol
                    Else
                        curCol = curCol + 1
                    End If
                End If
                rowBase = curRow
                ' Walks each picture column, then each row in it, applying a frame over its
                ' picture rows and title or comment attributes at the matching rows.
                For idxA = 0 To yokoNum - 1
                    For idxB = 0 To tateNum - 1
                        If flagTitle Then
                            ' With a title, the picture starts 2 rows lower. Adding picRows + 4
                            ' (title 2, picture picRows + 1, padding 1) reaches the first comment
                            ' row, and commentRows + 2 then steps over the comment and the gap
                            ' row.
                            cPrintAttr.SetPicBoxLine(CP, PageNum, curCol, curRow + 2, curCol, curRow + picRows + 2)
                            cPrintAttr.SetTitleAttrEx(CP, PageNum, curCol, curRow)
                            If flagComment Then
                                curRow = curRow + picRows + 4
                                cPrintAttr.SetCommentAttr1Ex(CP, PageNum, curCol, curRow, curCol, curRow + commentRows, TCW, CmH)
                                curRow = curRow + commentRows + 2
                            Else
                                curRow = curRow + picRows + 4
                            End If
                        Else
                            cPrintAttr.SetPicBoxLine(CP, PageNum, curCol, curRow, curCol, curRow + picRows)
                            If flagComment Then
                                curRow = curRow + picRows + 2
                                cPrintAttr.SetCommentAttr1Ex(CP, PageNum, curCol, curRow, curCol, curRow + commentRows, TCW, CmH)
                                curRow = curRow + commentRows + 2
                            Else
                                curRow = curRow + picRows + 2
                            End If
                        End If
                    Next idxB
                    ' Each picture column is followed by a gap column, so the next picture is 2
                    ' columns on; the row goes back to the top of the block.
                    curCol = curCol + 2
                    curRow = rowBase
                Next idxA
                ' The second stacked half starts after the footer row, lower edge, two margin rows
                ' and upper edge: rowF + 5, or rowF + 3 when saving to Excel with page roll, which
                ' has no margin rows.
                If idxT = 0 And mTate = 1 Then
                    curCol = startCol
                    curRow = rowF(idxT)
                    If Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
                        curRow = curRow + 5
                    Else
                        curRow = curRow + 3
                    End If
                Else
                    curRow = startRow
                End If
            Next idxT
            ' The second side-by-side half starts after the first half's side column (if any) and
            ' the two fold columns, or right after it when saving to Excel with page roll. The
            ' header/side skip above then lands on ColS(1).
            If idxS = 0 And mYoko = 1 Then
                If sideSpace <> 0.0F Then
                    curCol = ColE(idxS) + 1
                Else
                    curCol = ColE(idxS)
                End If
                If Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
                    curCol = curCol + 3
                Else
                    curCol = curCol + 1
                End If
            End If
        Next idxS

        ' picRows and commentRows passed here are the last-row offsets from the final picture
        ' block, which are the same for every block because emPicH and commentH are fixed for the
        ' page.
        cPrintPreviewEx.SetExcelVar(Index, SheetNo, picRows, colCount, rowCount, vertSpace, sideSpace, commentRows)
        xlsx = Nothing
    End Sub

End Module
