' Computes a photo mount page layout and writes it into the Excel97 report sheet as column widths,
' row heights and cell attributes. The procedure reads the page attributes and fits the photo to
' the paper while keeping its aspect ratio. It then sets the page margins and makes three passes
' over the sheet: column widths, then row heights with header, footer and margin bands, then
' picture, title and comment cells. In landscape the content is laid out twice side by side (mYoko
' = 1); in portrait it is laid out twice stacked (mTate = 1). The cell pass only lands on the
' right cells while its cursor steps match the row and column counts of the first two passes.
' Results leave through the ByRef arguments, module fields such as emPicW, ColS, ColE and rowF,
' and a closing SetExcelVar call.
Partial Module cPrintFolderExExcel97
    '******************************************************************
    '　機能： 袋とじアルバムの写真台紙のレイアウト設定(Excel97形式出力)
    '　引数： Index   ⇒  レポートIndex番号
    '******************************************************************
    Private Sub Layout2SettingFor袋とじExcel97(ByVal Index As Integer, ByVal CP As vbReportOutPut, _
      ByVal SheetNo As Integer, ByVal PageNum As Integer, _
      ByRef TCW As Single, ByRef CmH As Single, ByRef TmH As Single, ByRef HFW As Single)

        '同じ行に3段配置の場合のレイアウト設定
        Dim W1, W2 As Single '作業用の写真の横幅、縦幅
        ' CW is the minimum comment width, PCH the gap between a photo and its comment, RH and CH
        ' the free space between tiers and between columns.
        Dim CW, TitleGap, PCH, RH, CH As Single
        Dim DummyW As Single

        ' TateNum1 is the number of photo tiers stacked in one page copy, and PageColNum the
        ' number of photo columns side by side.
        Dim TateNum1 As Integer
        Dim FlagHeader, Title, Comment As Boolean
        Dim FlagFooter As Boolean
        ' HPV and FPV are spacings added to the header and footer heights; the row pass writes
        ' them as rows separate from the header and footer bodies.
        Dim HPV, FPV As Integer
        Dim UMargin, DMargin, RMargin, LMargin As Integer
        Dim Z As Single
        Dim RowCount2 As Integer

        Dim HeadH, FootH, PRV, PPH As Single
        Dim PageColNum As Integer
        Dim i, j, r, s, t, tmp As Integer
        Dim tmpCol As Integer
        Dim X, Y, PY1, PY2 As Single
        Dim TitleH, COH, W3, W4, RH2, CH2 As Single
        Dim PicColNum(1), TitleColNum(1) As Integer
        ' RowCount is advanced together with CntCol in the column pass, so it ends up as the total
        ' column count, not a row count. RowCountE counts the rows.
        Dim CntCol, CntRow, RowCount, RowCountE, RowLetter, tmpRow, MaxLineNum As Integer
        Dim spare As Single
        Dim mS As Single
        Dim nDH As Integer
        Dim [OF] As Single
        Dim Selected As Integer
        Dim FlagTate As Integer
        ' Height of the thin band rows written at the top and bottom of each page copy; the page
        ' margins are reduced by the same amount.
        Dim FooterH As Integer = 5

        FlagHeader = cPageAttribute.GetFlagHeader(PageNum)
        Title = cPageAttribute.GetFlagTitle(PageNum)
        Comment = cPageAttribute.GetFlagComment(PageNum)
        FlagFooter = cPageAttribute.GetFlagFooter(PageNum)
        TateNum1 = cPageAttribute.GetTateNum(PageNum)
        PageColNum = cPageAttribute.GetYokoNum(PageNum)

        HPV = cPageAttribute.GetHPV(PageNum)
        FPV = cPageAttribute.GetFPV(PageNum)
        FlagTate = cPageAttribute.GetFlagTY(PageNum)
        TitleGap = cPageAttribute.GetPTV(PageNum)

        ' Fills the module-level paperW and paperH for the selected paper size and orientation.
        GetAlbumFolderPaperSizeEx(cPublicVar.m_FlagPaperSize, FlagTate, paperW, paperH, True)

        SetExcelSavePaperH(paperH, CP)

        ' Fills the per-copy column offsets of the picture column and the title/comment column,
        ' indexed by copy 0 and 1.
        SetColPicColTCFor袋とじ(PageNum, PicColNum, TitleColNum)

        ' HeadH includes HPV; the row pass splits it again into a header-body row of HeadH - HPV
        ' and a spacing row of HPV.
        If FlagHeader Then
            HeadH = cPageAttribute.GetHeadH(PageNum) + HPV
        Else
            HeadH = 0
        End If

        If FlagFooter Then
            FootH = cPageAttribute.GetFootH(PageNum) + FPV
            nDH = 0
        Else
            FootH = 0
            ' Without a footer a 1-unit bottom row is reserved instead. It is subtracted from the
            ' height like FootH.
            nDH = 1
        End If

        PPH = cPageAttribute.GetPPH(PageNum)
        PRV = cPageAttribute.GetPPV(PageNum)
        ' Index of the selected paper, used to pick the four margins from the public tables.
        Selected = cPublicVar.tmPageInfo(PageNum).tmFlagSelectedPaper
        LMargin = cPublicVar.Lmargin(Selected)
        RMargin = cPublicVar.Rmargin(Selected)
        UMargin = cPublicVar.Umargin(Selected)
        DMargin = cPublicVar.Dmargin(Selected)
        ' The minimum of 7 keeps DMargin - FooterH and the margins passed to the page setup
        ' positive while FooterH is 5.
        If UMargin < 7 Then UMargin = 7
        If DMargin < 7 Then DMargin = 7

#If True Then   '改ページ位置を印刷可能範囲外にしない　2006/03/20
        ' In normal output, landscape gives both outer sides LMargin and keeps RMargin for the
        ' columns between the side-by-side copies. Portrait gives top and bottom UMargin and keeps
        ' DMargin for the rows between the stacked copies.
        If Not (CP = vbReportOutPut.MM_ExcelSave And _
            (cPublicVar.m_FlagPageRollExcelSave = True)) Then
            If FlagTate = 0 Then
                tmL = LMargin
                tmR = LMargin
                tmU = UMargin
                tmD = DMargin
                mTate = 0
                mYoko = 1
            Else
                tmL = LMargin
                tmR = RMargin
                tmU = UMargin
                tmD = UMargin
                mTate = 1
                mYoko = 0
            End If
        Else
            ' In page-roll Excel saving, the smaller margin goes to the page setup. The difference
            ' |LMargin - RMargin| or |UMargin - DMargin| is written later as an extra first column
            ' or first row.
            If FlagTate = 0 Then
                If LMargin >= RMargin Then
                    tmL = RMargin
                Else
                    tmL = LMargin
                End If
                tmR = 0
                tmU = UMargin
                tmD = DMargin
                mTate = 0
                mYoko = 1
            Else
                If UMargin >= DMargin Then
                    tmU = DMargin
                Else
                    tmU = UMargin
                End If
                ' With tmD equal to FooterH, the bottom page margin becomes tmD - FooterH = 0.
                tmD = FooterH
                tmL = LMargin
                tmR = RMargin
                mTate = 1
                mYoko = 0
            End If
        End If
#End If

        If Title Then
            TitleH = cPageAttribute.GetTitleH(PageNum) + TitleGap
            ' TmH is the title height alone. TitleH adds the gap TitleGap, which is written as a
            ' row below the title.
            TmH = TitleH - TitleGap
        Else
            TitleH = 0
            TmH = 0
        End If

        ' Z is the widest comment allowed; it caps TCW only in the single-column layout.
        Z = cPageAttribute.GetCommentMaxW(PageNum)
        If Comment Then
            COH = cPageAttribute.GetCommentH(PageNum)
        Else
            COH = 0
        End If
        ' Without comments, both the photo-to-comment gap and the comment width are zero, so the
        ' width formulas below reserve nothing for them.
        If Comment = False Then
            PCH = 0
            CW = 0
        Else
            PCH = cPageAttribute.GetPCH(PageNum)
            CW = cPageAttribute.GetCommentMinW(PageNum)
        End If


        '１段の写真の縦幅
        W1 = (paperH - (TateNum1 - 1) * PRV - TateNum1 * TitleH - UMargin - DMargin - HeadH - FootH - nDH) / _
             TateNum1
        mS = W1 * cPageAttribute.GetnRatio(PageNum)    '写真の横幅

        TCW = CW


        ' Width-limited photo width per column, after reserving the minimum comment width and gap
        ' for each column and PPH between columns. OF is the photo height that matches this width.
        W2 = (paperW - LMargin - RMargin - PageColNum * (TCW + PCH) - (PageColNum - 1) * PPH) / PageColNum
        [OF] = W2 / cPageAttribute.GetnRatio(PageNum)     '写真の横幅

        ' Picks whichever bound is tighter, so the photo keeps its ratio and fits both ways.
        ' Example: W1 128.5 and ratio 1.5 give mS 192.75; with W2 150 the width bound wins, so
        ' emPicW is 150 and emPicH is 100.
        If mS <= W2 Then
            emPicW = mS '写真の横幅(emPicW)
            emPicH = W1  '写真の縦幅(emPicH)
        Else
            emPicW = W2
            emPicH = [OF]
        End If

        ' With comments, TCW is recomputed to absorb all leftover width. CH below then works out
        ' to exactly PPH, because n*TCW already removes everything except (n - 1)*PPH.
        If CW = 0 Then
            TCW = 0
        Else
            TCW = (paperW - LMargin - RMargin - PageColNum * (emPicW + PCH) - (PageColNum - 1) * PPH) / PageColNum
        End If
        ' RH spreads the vertical leftover over the gaps between tiers. With one tier it is not
        ' assigned and stays 0.
        If TateNum1 > 1 Then
            RH = (paperH - TateNum1 * (emPicH + TitleH) - HeadH - FootH - nDH - UMargin - DMargin) / (TateNum1 - 1)
        End If
        ' Without comments TCW is 0, so CH takes the whole horizontal leftover divided among the
        ' column gaps.
        If PageColNum > 1 Then
            CH = (paperW - LMargin - RMargin - PageColNum * (emPicW + PCH + TCW)) / (PageColNum - 1)
        End If

        ' X is a horizontal centering offset used only in the single-column layout. Without
        ' comments it centers the photo. With comments it caps TCW at Z and centers photo, gap and
        ' comment together. A nonzero X adds a padding column on each side.
        If PageColNum = 1 Then
            If Comment = False Then
                X = (paperW - LMargin - RMargin - emPicW) / 2
            Else
                If TCW > Z Then
                    X = (paperW - LMargin - RMargin - emPicW - Z - PCH) / 2
                    TCW = Z
                Else
                    X = 0
                End If
            End If
        Else
            X = 0
        End If

        If TateNum1 = 1 Then
            ' Example: paperH 297, TitleH 10, UMargin and DMargin 7, nDH 1 and emPicH 200 give
            ' Y = 72 / 2 = 36.
            Y = (paperH - TitleH - UMargin - DMargin - HeadH - FootH - nDH - emPicH) / 2
        Else
            Y = 0
        End If

        '写真の余白(行)
        If TateNum1 = 1 Then
            RH2 = 0
        Else
            ' For two tiers whose gap exceeds twice PRV, half the gap is kept between them and the
            ' rest goes to Y to center the block. Example: paperH 297, emPicH 100, TitleH 10,
            ' margins 14, nDH 1, PRV 5 give RH 62, RH2 31 and Y 15.5.
            If TateNum1 = 2 And RH > PRV * 2 Then
                RH2 = RH / 2
                Y = (paperH - TateNum1 * (emPicH + TitleH) - RH2 * (TateNum1 - 1) - HeadH - FootH - nDH - UMargin - DMargin) / 2
            Else
                RH2 = RH
            End If
            ' A negative gap arises when the tiers overflow the page; it is clamped so no row gets
            ' a negative height.
            If RH2 < 0 Then RH2 = 0
        End If


        '写真の余白(列)
        If PageColNum = 1 Then
            CH2 = 0
        Else
            ' Same halving for two columns without comments: half of CH stays between the columns
            ' and X centers the pair, using the width returned by GetAlbumFolderPaperWidth.
            If PageColNum = 2 And CW = 0 And CH > PPH * 2 Then
                CH2 = CH / 2
                X = (cPrintAttr.GetAlbumFolderPaperWidth(cPublicVar.m_FlagPaperSize, FlagTate) - LMargin - RMargin - PageColNum * (emPicW + PCH + TCW) - CH2 * (PageColNum - 1)) / 2
            Else
                CH2 = CH
            End If
            If CH2 < 0 Then CH2 = 0
        End If

        'Title Comment 
        If PCH < 3 Then
            If PCH = 0 Then
                W3 = 0
            ElseIf PCH <= 1 Then
                W3 = 0.1
            Else
                W3 = 0.2
            End If
            DummyW = 0
        Else
            W3 = PCH / ColPoint
            DummyW = PCH
        End If

        ' W4 is the width of the gap column between photo columns. Gaps under 3 get a fixed small
        ' width and CH2 is zeroed, so HFW leaves them out.
        If CH2 < 3 Then
            If CH2 <= 1 Then
                W4 = 0.1
            Else
                W4 = 0.2
            End If
            CH2 = 0
        Else
            W4 = CH2 / ColPoint
        End If

        ' Width of one copy's content, returned as the header/footer width. Example: emPicW 150,
        ' TCW 20, DummyW 5, two columns and CH2 5 give 175 * 2 + 5 = 355.
        HFW = (emPicW + TCW + DummyW) * PageColNum + CH2 * (PageColNum - 1)

        ' Picture and comment sizes are published for the preview, both in layout units and
        ' converted to column widths.
        PreviewPicWidth = emPicW
        PreviewPicHeight = emPicH
        PreviewPicWidthPoint = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
        PreviewMamezuWidth = TCW
        PreviewMamezuWidthPoint = cPrintAttr.retColWidth(TCW / ColPoint, CP)

        With cPrinterSetting.PrintPreviewForm.XlsReport1

            SetVBReportExcel97FolderPaperSize(cPublicVar.m_FlagPaperSize, FlagTate)

            ' The canvas is scaled to the page width.
            .Option.CanvasScale = Report.ENUM_SCALEMODE.vbSCALEMODE_FITTOWIDTH
            ' The top and bottom FooterH bands are written as sheet rows, so they are taken out of
            ' the page margins. UMargin and DMargin are at least 7, so the result stays positive,
            ' except the page-roll portrait bottom, which becomes 0.
            .Page.Attr.Margin(tmL, tmR, tmU - FooterH, tmD - FooterH)

            ' tmpCol is the first content column; it becomes 1 when page-roll landscape saving
            ' spends column 0 on the margin difference.
            tmpCol = 0
            If FlagTate = 0 Then
                If CP = vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave Then
                    .Pos(tmpCol, 0, tmpCol, 0).ColWidth = Math.Abs(LMargin - RMargin) / ColPoint
                    tmpCol = 1
                End If
            End If
            CntCol = tmpCol
            RowCount = tmpCol
            ' One pass for portrait and two for landscape, one for each side-by-side copy; each
            ' pass lays down the same column sequence.
            For s = 0 To mYoko
                ' X is a Single used as a condition, so any nonzero offset adds the left padding
                ' column.
                If X Then
                    .Pos(CntCol, 0, CntCol, 0).ColWidth = cPrintAttr.retColWidth(X / ColPoint, CP)
                    CntCol = CntCol + 1
                    RowCount = RowCount + 1
                End If

                ColS(s) = CntCol    'ColTate的に必要 一旦保留 2005/03/16
                ' Every photo column except the last takes a picture column, a gap and a comment
                ' column when comments are on, then a W4 gap column. That makes 4 or 2 columns,
                ' matching the CntCol steps of the cell pass.
                For i = 0 To PageColNum - 2
                    .Pos(CntCol + PicColNum(s), 0, CntCol + PicColNum(s), 0).ColWidth = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
                    CntCol = CntCol + 1
                    RowCount = RowCount + 1

                    If Comment Then
                        .Pos(CntCol, 0, CntCol, 0).ColWidth = cPrintAttr.retColWidth(W3, CP)
                        .Pos(CntCol + TitleColNum(s) + 1, 0, CntCol + TitleColNum(s) + 1, 0).ColWidth = cPrintAttr.retColWidth(TCW / ColPoint, CP)
                        CntCol = CntCol + 2
                        RowCount = RowCount + 2
                    End If

                    .Pos(CntCol, 0, CntCol, 0).ColWidth = cPrintAttr.retColWidth(W4, CP)
                    CntCol = CntCol + 1
                    RowCount = RowCount + 1
                Next

                ' The last photo column gets no trailing W4 gap column.
                .Pos(CntCol + PicColNum(s), 0, CntCol + PicColNum(s), 0).ColWidth = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
                CntCol = CntCol + 1
                RowCount = RowCount + 1

                If Comment Then
                    .Pos(CntCol, 0, CntCol, 0).ColWidth = cPrintAttr.retColWidth(W3, CP)
                    .Pos(CntCol + TitleColNum(s) + 1, 0, CntCol + TitleColNum(s) + 1, 0).ColWidth = cPrintAttr.retColWidth(TCW / ColPoint, CP)

                    CntCol = CntCol + 2
                    RowCount = RowCount + 2
                    ' ColE(s) is the last content column of this copy, before any right padding
                    ' column; ColS(s) and ColE(s) bound the band and header/footer ranges.
                    ColE(s) = CntCol - 1
                    If X Then
                        .Pos(CntCol, 0, CntCol, 0).ColWidth = cPrintAttr.retColWidth(X / ColPoint, CP)
                        CntCol = CntCol + 1
                        RowCount = RowCount + 1
                    End If
                Else
                    ColE(s) = CntCol - 1
                    If X Then
                        .Pos(CntCol, 0, CntCol, 0).ColWidth = cPrintAttr.retColWidth(X / ColPoint, CP)
                        CntCol = CntCol + 1
                        RowCount = RowCount + 1
                    End If
                End If

                '外余白対応
                If Not (CP = vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave) Then
                    ' Runs only after the first of two side-by-side copies, so the margin columns
                    ' fall between the copies and not after the second.
                    If s = 0 And mYoko = 1 Then
                        ' Two columns of RMargin width separate the side-by-side pages.
                        .Pos(CntCol, 0, CntCol, 0).ColWidth = cPrintAttr.retColWidth(RMargin / ColPoint, CP)
                        .Pos(CntCol + 1, 0, CntCol + 1, 0).ColWidth = cPrintAttr.retColWidth(RMargin / ColPoint, CP)
                        CntCol = CntCol + 2
                        RowCount = RowCount + 2
                    End If
                End If


            Next
            ' With a single copy across, entry 1 mirrors entry 0, so both entries hold the same
            ' column range.
            If mYoko = 0 Then
                ColS(1) = ColS(0)
                ColE(1) = ColE(0)
            End If

            CntRow = 0
            RowLetter = 0
            ' Page-roll portrait saving starts with a row of height |UMargin - DMargin| spanning
            ' every column (0 to RowCount - 1), because the page setup got only the smaller
            ' margin.
            If CP = vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave Then
                If FlagTate = 1 Then
                    .Pos(0, CntRow, 0, CntRow).RowHeight = Math.Abs(UMargin - DMargin) / 0.325
                    Call SetUpperMarginAttrExcel97(0, CntRow, RowCount - 1, CntRow, 0)
                    CntRow = CntRow + 1
                    RowLetter = RowLetter + 1
                End If
            End If

            ' Top band row of FooterH. When X padding exists, the band is widened by one column on
            ' each side to cover the padding columns.
            .Pos(0, CntRow, 0, CntRow).RowHeight = FooterH / 0.325
            For r = 0 To mYoko
                If X Then
                    SetUpperMarginAttrExcel97(ColS(r) - 1, CntRow, ColE(r) + 1, CntRow, r)
                Else
                    Call SetUpperMarginAttrExcel97(ColS(r), CntRow, ColE(r), CntRow, r)
                End If
            Next
            CntRow = CntRow + 1
            RowLetter = RowLetter + 1

            ' RowLetter marks the first row after the top bands; the cell pass restarts from it.
            CntRow = RowLetter
            RowCountE = RowLetter
            ' One pass per stacked copy: two in portrait, one in landscape.
            For s = 0 To mTate

                ' A header takes two rows: the header body, then HPV plus the centering offset Y.
                ' For Y over 10 the height is truncated with Int.
                If FlagHeader = True Then
                    If Y = 0 Then
                        .Pos(0, CntRow, 0, CntRow).RowHeight = (HeadH - HPV) / 0.325
                        .Pos(0, CntRow + 1, 0, CntRow + 1).RowHeight = HPV / 0.325
                        RowCount2 = CntRow
                    Else
                        .Pos(0, CntRow, 0, CntRow).RowHeight = (HeadH - HPV) / 0.325
                        If Y > 10 Then '2005/03/14
                            .Pos(0, CntRow + 1, 0, CntRow + 1).RowHeight = _
                                Int((Y + HPV) / 0.325)
                        Else
                            .Pos(0, CntRow + 1, 0, CntRow + 1).RowHeight = (Y + HPV) / 0.325
                        End If
                        RowCount2 = CntRow
                    End If
                    RowH(s) = CntRow
                    For r = 0 To mYoko
                        SetHeaderAttrExExcel97(CP, PageNum, ColS(r), RowCount2, ColE(r), RowCount2)
                    Next
                    CntRow = CntRow + 2
                    RowCountE = RowCountE + 2
                Else
                    ' Without a header, a row is written only to carry a nonzero Y.
                    If Y = 0 Then
                        CntRow = CntRow
                        RowCountE = RowCountE
                    Else
                        If Y > 10 Then
                            .Pos(0, CntRow, 0, CntRow).RowHeight = Int(Y / 0.325)
                        Else
                            .Pos(0, CntRow, 0, CntRow).RowHeight = Y / 0.325
                        End If
                        CntRow = CntRow + 1
                        RowCountE = RowCountE + 1
                    End If
                End If

                ' spare is one comment line's row height, given directly in row-height units;
                ' multiplying it by 0.325 converts it back to layout units.
                If GetExcelSaveCommentType() = EnumExcelSaveCommentType.MM_Unite Then
                    spare = 15
                Else
                    spare = GetCommentLineHeightByFontNameAndFontSize(PageNum, vbReportOutPut.MM_ExcelSave)
                End If
                ' Each tier except the last gets rows in this order: title row, title-gap row,
                ' MaxLineNum line rows of height spare, a remainder row when positive, and the RH2
                ' gap row.
                For i = 0 To TateNum1 - 2
                    If Title = True Then
                        .Pos(0, CntRow, 0, CntRow).RowHeight = (TitleH - TitleGap) / 0.325
                        .Pos(0, CntRow + 1, 0, CntRow + 1).RowHeight = TitleGap / 0.325
                        ' Example: emPicH 100 and spare 15 give Int(100 / 4.875) = 20 line rows,
                        ' and tmp = Int(307.69 - 300) = 7 for the remainder row.
                        MaxLineNum = Int(emPicH / (spare * 0.325))
                        For r = 1 To MaxLineNum
                            '１行の高さ
                            .Pos(0, CntRow + r + 1, 0, CntRow + r + 1).RowHeight = spare
                        Next
                        tmp = Int(emPicH / 0.325 - spare * MaxLineNum)
                        If tmp > 0 Then

                            .Pos(0, CntRow + MaxLineNum + 2, 0, CntRow + MaxLineNum + 2).RowHeight = tmp
                            .Pos(0, CntRow + MaxLineNum + 3, 0, CntRow + MaxLineNum + 3).RowHeight = RH2 / 0.325
                            CntRow = CntRow + MaxLineNum + 4
                            RowCountE = RowCountE + MaxLineNum + 4
                        Else
                            .Pos(0, CntRow + MaxLineNum + 2, 0, CntRow + MaxLineNum + 2).RowHeight = RH2 / 0.325
                            CntRow = CntRow + MaxLineNum + 3
                            RowCountE = RowCountE + MaxLineNum + 3
                            MaxLineNum = MaxLineNum - 1
                        End If
                    Else
                        MaxLineNum = Int(emPicH / (spare * 0.325))
                        For r = 1 To MaxLineNum
                            .Pos(0, CntRow + r - 1, 0, CntRow + r - 1).RowHeight = spare
                        Next
                        tmp = Int(emPicH / 0.325 - spare * MaxLineNum)
                        If tmp > 0 Then
                            .Pos(0, CntRow + MaxLineNum, 0, CntRow + MaxLineNum).RowHeight = tmp
                            .Pos(0, CntRow + MaxLineNum + 1, 0, CntRow + MaxLineNum + 1).RowHeight = RH2 / 0.325
                            CntRow = CntRow + MaxLineNum + 2
                            RowCountE = RowCountE + MaxLineNum + 2
                        Else
                            .Pos(0, CntRow + MaxLineNum, 0, CntRow + MaxLineNum).RowHeight = RH2 / 0.325
                            CntRow = CntRow + MaxLineNum + 1
                            RowCountE = RowCountE + MaxLineNum + 1
                            MaxLineNum = MaxLineNum - 1
                        End If
                    End If
                Next
                ' The last tier gets the same rows but no RH2 gap row. RowCount2 is set to its
                ' last row so the footer rows follow it directly.
                If Title Then
                    .Pos(0, CntRow, 0, CntRow).RowHeight = (TitleH - TitleGap) / 0.325
                    .Pos(0, CntRow + 1, 0, CntRow + 1).RowHeight = TitleGap / 0.325
                    MaxLineNum = Int(emPicH / (spare * 0.325))
                    For r = 1 To MaxLineNum
                        '１行の高さ
                        .Pos(0, CntRow + r + 1, 0, CntRow + r + 1).RowHeight = spare
                    Next
                    tmp = Int(emPicH / 0.325 - spare * MaxLineNum)
                    ' A single space is written into the cell of the first line row.
                    .Pos(0, CntRow + 2, 0, CntRow + 2).Value = Space(1)
                    If tmp > 0 Then
                        '１段目の写真領域下
                        .Pos(0, CntRow + MaxLineNum + 2, 0, CntRow + MaxLineNum + 2).RowHeight = tmp
                        RowCount2 = CntRow + MaxLineNum + 2
                        CntRow = CntRow + MaxLineNum + 3
                        RowCountE = RowCountE + MaxLineNum + 3
                    Else
                        ' Without a remainder row, the photo area ends on the last line row, so
                        ' RowCount2 points there.
                        RowCount2 = CntRow + MaxLineNum + 1
                        CntRow = CntRow + MaxLineNum + 2
                        RowCountE = RowCountE + MaxLineNum + 2
                        MaxLineNum = MaxLineNum - 1
                    End If
                Else
                    MaxLineNum = Int(emPicH / (spare * 0.325))
                    For r = 1 To MaxLineNum
                        '１行の高さ
                        .Pos(0, CntRow + r - 1, 0, CntRow + r - 1).RowHeight = spare
                    Next
                    tmp = Int(emPicH / 0.325 - spare * MaxLineNum)
                    .Pos(0, CntRow, 0, CntRow).Value = Space(1)
                    If tmp > 0 Then
                        '１段目の写真領域下
                        .Pos(0, CntRow + MaxLineNum, 0, CntRow + MaxLineNum).RowHeight = tmp
                        RowCount2 = CntRow + MaxLineNum
                        CntRow = CntRow + MaxLineNum + 1
                        RowCountE = RowCountE + MaxLineNum + 1
                    Else
                        RowCount2 = CntRow + MaxLineNum - 1
                        CntRow = CntRow + MaxLineNum
                        RowCountE = RowCountE + MaxLineNum
                        MaxLineNum = MaxLineNum - 1
                    End If
                End If

                ' The comment height returned to the caller equals the photo height.
                CmH = emPicH
                ' The footer uses the two rows after RowCount2: a spacing row, then the footer
                ' body of FootH - FPV (nDH is 0 here). rowF(s) records the body row.
                If FlagFooter Then
                    If Y = 0 Then
                        '１段目の写真領域下
                        PY1 = paperH - UMargin - DMargin - HeadH - (FootH - nDH - FPV) - _
                              TateNum1 * (emPicH + TitleH + RH2) + RH2
                        PY2 = FPV
                        If FPV <= PY1 Then PY2 = PY1
                        .Pos(0, RowCount2 + 1, 0, RowCount2 + 1).RowHeight = PY2 / 0.325

                        .Pos(0, RowCount2 + 2, 0, RowCount2 + 2).RowHeight = (FootH - nDH - FPV) / 0.325
                        CntRow = RowCount2 + 2
                    Else
                        '２段目以降の写真の余白
                        If Y > 10 Then
                            .Pos(0, RowCount2 + 1, 0, RowCount2 + 1).RowHeight = Int((Y + FPV) / 0.325)
                        Else
                            .Pos(0, RowCount2 + 1, 0, RowCount2 + 1).RowHeight = (Y + FPV) / 0.325
                        End If
                        '２段目以降の２段目写真領域下
                        .Pos(0, RowCount2 + 2, 0, RowCount2 + 2).RowHeight = (FootH - nDH - FPV) / 0.325
                        CntRow = RowCount2 + 2
                    End If
                    rowF(s) = CntRow
                    For r = 0 To mYoko
                        ' Footer attributes and a placeholder space go on the body row of each
                        ' side-by-side copy.
                        SetFooterAttrExExcel97(CP, PageNum, ColS(r), RowCount2 + 2, ColE(r), RowCount2 + 2)
                        .Pos(ColS(r), RowCount2 + 2, ColS(r), RowCount2 + 2).Value = Space(1)
                    Next
                    RowCountE = RowCountE + 2
                Else
                    ' Without a footer, one bottom row carries nDH plus any centering offset Y,
                    ' and rowF(s) records it.
                    If Y = 0 Then
                        '下余白
                        .Pos(0, RowCount2 + 1, 0, RowCount2 + 1).RowHeight = nDH / 0.325
                        CntRow = RowCount2 + 1
                        .Pos(0, RowCount2 + 1, 0, RowCount2 + 1).Value = Space(1)
                        RowCountE = RowCountE + 1
                    Else
                        If Y > 10 Then
                            .Pos(0, RowCount2 + 1, 0, RowCount2 + 1).RowHeight = Int((Y + nDH) / 0.325)
                        Else
                            .Pos(0, RowCount2 + 1, 0, RowCount2 + 1).RowHeight = (Y + nDH) / 0.325
                        End If
                        CntRow = RowCount2 + 1
                        .Pos(0, RowCount2 + 1, 0, RowCount2 + 1).Value = Space(1)
                        RowCountE = RowCountE + 1
                    End If
                    rowF(s) = CntRow
                End If

                ' Between the two stacked copies the rows are: lower band, then two DMargin -
                ' FooterH margin rows (not in page-roll), then the upper band. The cell pass
                ' therefore skips 5 rows, or 3 in page-roll.
                If s = 0 And mTate = 1 Then
                    CntRow = CntRow + 1
                    .Pos(0, CntRow, 0, CntRow).RowHeight = FooterH / 0.325
                    For r = 0 To mYoko
                        If X Then
                            SetLowerMarginAttrExcel97(ColS(r) - 1, CntRow, ColE(r) + 1, CntRow, r)
                        Else
                            SetLowerMarginAttrExcel97(ColS(r), CntRow, ColE(r), CntRow, r)
                        End If
                    Next
                    CntRow = CntRow + 1
                    RowCountE = RowCountE + 1

                    If Not (CP = vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave) Then
                        ' Inner margin between the stacked pages, written as a bottom row for the
                        ' first page and a top row for the second. The FooterH bands cover the
                        ' rest of DMargin.
                        .Pos(0, CntRow, 0, CntRow).RowHeight = (DMargin - FooterH) / 0.325
                        ' Here s is the stacked-copy index (0), used with ColS and ColE, which
                        ' mirror each other in portrait.
                        If X Then
                            SetLowerMarginAttrExcel97(ColS(s) - 1, CntRow, ColE(s) + 1, CntRow, s)
                        Else
                            SetLowerMarginAttrExcel97(ColS(s), CntRow, ColE(s), CntRow, s)
                        End If

                        '２段目の上余白
                        .Pos(0, CntRow + 1, 0, CntRow + 1).RowHeight = (DMargin - FooterH) / 0.325
                        If X Then
                            SetUpperMarginAttrExcel97(ColS(s) - 1, CntRow + 1, ColE(s) + 1, CntRow + 1, s)
                        Else
                            SetUpperMarginAttrExcel97(ColS(s), CntRow + 1, ColE(s), CntRow + 1, s)
                        End If
                        CntRow = CntRow + 2
                        RowCountE = RowCountE + 2
                    End If

                    '２段目の上余白
                    .Pos(0, CntRow, 0, CntRow).RowHeight = FooterH / 0.325
                    For r = 0 To mYoko
                        If X Then
                            SetUpperMarginAttrExcel97(ColS(r) - 1, CntRow, ColE(r) + 1, CntRow, r)
                        Else
                            SetUpperMarginAttrExcel97(ColS(r), CntRow, ColE(r), CntRow, r)
                        End If
                    Next
                    CntRow = CntRow + 1
                    RowCountE = RowCountE + 1
                End If
            Next
            ' Closing lower band row after the last copy; RowCountE then holds the total row
            ' count.
            CntRow = CntRow + 1
            .Pos(0, CntRow, 0, CntRow).RowHeight = FooterH / 0.325
            For r = 0 To mYoko
                If X Then
                    SetLowerMarginAttrExcel97(ColS(r) - 1, CntRow, ColE(r) + 1, CntRow, r)
                Else
                    SetLowerMarginAttrExcel97(ColS(r), CntRow, ColE(r), CntRow, r)
                End If
            Next
            RowCountE = RowCountE + 1
            ' The cell pass restarts at the first content row and column, replaying the cursor
            ' steps of the row and column passes.
            CntRow = RowLetter
            CntCol = tmpCol
            '写真の設定
            For s = 0 To mYoko
                For t = 0 To mTate
                    '写真の行,列の開始点の設定
                    If FlagHeader = True Then
                        If X = 0 Then
                            CntRow = CntRow + 2
                            CntCol = CntCol + 0
                        Else
                            CntRow = CntRow + 2
                            CntCol = CntCol + 1
                        End If
                    Else
                        If Y = 0 Then
                            CntRow = CntRow
                        Else
                            CntRow = CntRow + 1
                        End If
                        If X = 0 Then
                            CntCol = CntCol
                        Else
                            CntCol = CntCol + 1
                        End If
                    End If
                    tmpRow = CntRow
                    ' Each tier's picture box spans MaxLineNum + 1 rows starting below the title
                    ' rows. Advancing by MaxLineNum + 2 (plus 2 for titles) skips the remainder
                    ' and gap rows. This holds only because MaxLineNum was lowered when the
                    ' remainder row was skipped.
                    For i = 0 To PageColNum - 1
                        For j = 0 To TateNum1 - 1
                            If Title = True Then
                                Call cPrintAttr.SetPicBoxLineExcel97(CP, PageNum, CntCol + PicColNum(s), CntRow + 2, CntCol + PicColNum(s), CntRow + MaxLineNum + 2)
                                cPrintAttr.SetTitleAttrExExcel97(CP, PageNum, CntCol + PicColNum(s), CntRow)
                                CntRow = CntRow + 2
                            Else
                                Call cPrintAttr.SetPicBoxLineExcel97(CP, PageNum, CntCol + PicColNum(s), CntRow, CntCol + PicColNum(s), CntRow + MaxLineNum)
                            End If
                            If Comment Then
                                ' The comment box spans the same rows as the picture box, in the
                                ' column after the gap column.
                                Call cPrintAttr.SetCommentAttr1ExExcel97(CP, PageNum, CntCol + TitleColNum(s) + 2, CntRow, CntCol + TitleColNum(s) + 2, CntRow + MaxLineNum, TCW, CmH)
                            End If
                            CntRow = CntRow + MaxLineNum + 2
                        Next
                        ' Column groups are 4 or 2 columns wide, as laid down in the column pass.
                        If Comment Then
                            CntCol = CntCol + 4
                        Else
                            CntCol = CntCol + 2
                        End If
                        CntRow = tmpRow
                    Next
                    ' After the first stacked copy, the cursor jumps to its footer row plus the 5
                    ' or 3 separator rows, and returns to the first content column.
                    If t = 0 And mTate = 1 Then
                        CntCol = tmpCol
                        CntRow = rowF(t)
                        If Not (CP = vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave) Then
                            CntRow = CntRow + 5
                        Else
                            CntRow = CntRow + 3
                        End If
                    Else
                        CntRow = RowLetter
                    End If
                Next

                ' Moves past the right padding and the two RMargin columns (only the padding in
                ' page-roll). With the later padding skip, this lands on ColS(1).
                If s = 0 And mYoko = 1 Then
                    If X Then
                        CntCol = ColE(s) + 1
                    Else
                        CntCol = ColE(s)
                    End If
                    'ヘッダーの横余白対応
                    If Not (CP = vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave) Then
                        CntCol = CntCol + 3
                    Else
                        CntCol = CntCol + 1
                    End If
                End If
            Next

            ' Hands on the final line count, total column count (RowCount), total row count, and
            ' the centering offsets for this report and sheet.
            SetExcelVar(Index, SheetNo, MaxLineNum, RowCount, RowCountE, Y, X)
        End With
    End Sub


End Module
