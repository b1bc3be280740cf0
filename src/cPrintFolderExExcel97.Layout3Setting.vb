' Builds the worksheet grid for one page of the report on XlsReport1. It first derives the picture
' size, the gaps between pictures and the centering offsets from the page attributes, the margins
' and the paper size. It then writes column widths for one or two column groups and row heights
' for one or two stacked sections, and records their bounds in cPrintFolderEx.ColS, ColE, RowH and
' rowF. A second pass walks the same grid, using those bounds and the normalized PicLineNum and
' CommentLineNum, to place the picture box, title and comment attributes. The margin fields and
' mTate/mYoko must be set before the column loop, and the grid must be built before the attribute
' pass and the final SetExcelVar call.
Partial Module cPrintFolderExExcel97
    ''' <summary>
    ''' TCW, CmH, TmH and HFW are outputs only: the picture width, the comment area height, the
    ''' title height without its gap, and the total width the pictures span.
    ''' </summary>
    Private Sub Layout3SettingFor袋とじExcel97(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal SheetNo As Integer, ByVal PageNum As Integer, _
                                    ByRef TCW As Single, ByRef CmH As Single, _
                                    ByRef TmH As Single, ByRef HFW As Single)

        Dim FPV As Integer, HPV As Integer
        Dim cc As Integer, tmUpper As Integer
        Dim ColPicColTC() As Integer = New Integer(1) {}
        Dim ColPicColBC() As Integer = New Integer(1) {}
        Dim Foot As Single, Head As Single
        Dim PicSize As Single, PicHByW As Single
        Dim RowLoop As Integer, BaseRow As Integer, RestH As Integer
        Dim PicRow As Integer, ColLoop As Integer, GapRow As Integer, TateLoop As Integer
        Dim CommentAreaHeight As Single, WCW As Single
        Dim Dmargin As Integer, Lmargin As Integer
        Dim ColWa As Single, TabHeightOnFooter As Single, FooterGap As Single
        Dim GapColW As Single, CPV As Single, PPH As Single, PPV As Single, TCPH As Single
        Dim Rmargin As Integer, XX As Integer, TopRow As Integer
        Dim TitleHight As Single, TCPV As Single
        Dim Umargin As Integer, FlagTateYoko As Integer, ColTop As Integer, CommentLineNum As Integer
        Dim FlagComment As Boolean, FlagFooter As Boolean, FlagHeader As Boolean
        Dim NowPicNum As Integer
        Dim FlagTitle As Boolean
        Dim PicGapH As Single, PicGapV As Single
        Dim PicLineNum As Integer, PicTate As Integer, PicYoko As Integer
        Dim WW As Integer, NowRowHeight As Integer, CRHFootOnly As Integer
        Dim PicWByH As Single, PicWByW As Single
        Dim SpaceH As Single, SpaceV As Single
        Dim tmM As Integer = 5

        FlagHeader = cPageAttribute.GetFlagHeader(PageNum)
        FlagTitle = cPageAttribute.GetFlagTitle(PageNum)
        FlagComment = cPageAttribute.GetFlagComment(PageNum)
        FlagFooter = cPageAttribute.GetFlagFooter(PageNum)

        PicTate = cPageAttribute.GetTateNum(PageNum)
        PicYoko = cPageAttribute.GetYokoNum(PageNum)

        HPV = cPageAttribute.GetHPV(PageNum)
        FPV = cPageAttribute.GetFPV(PageNum)

        FlagTateYoko = cPageAttribute.GetFlagTY(PageNum)
        TCPH = cPageAttribute.GetPTV(PageNum)

        ' Fills cPrintPreviewEx.paperW and paperH for the chosen paper size and FlagTateYoko.
        ' Every size and gap computed below depends on them.
        cPrintFolderEx.GetAlbumFolderPaperSizeEx(cPublicVar.m_FlagPaperSize, FlagTateYoko, cPrintPreviewEx.paperW, cPrintPreviewEx.paperH, True)

        cPrintAttr.SetExcelSavePaperH(cPrintPreviewEx.paperH, CP)

        mSetPicTCPos.SetColPicColTCFor袋とじ(PageNum, ColPicColTC, ColPicColBC)

        ' The header and footer heights include their gaps to the content (HPV, FPV). They are
        ' later split into a body row and a spacer row.
        If FlagHeader = True Then
            Head = cPageAttribute.GetHeadH(PageNum) + HPV
        Else
            Head = 0
        End If
        ' With no footer, CRHFootOnly reserves 1 unit at the bottom. It is subtracted from the
        ' available height and later written as its own row.
        If FlagFooter = True Then
            Foot = cPageAttribute.GetFootH(PageNum) + FPV
            CRHFootOnly = 0
        Else
            Foot = 0
            CRHFootOnly = 1
        End If

        PPH = cPageAttribute.GetPPH(PageNum)
        PPV = cPageAttribute.GetPPV(PageNum)

        ' The page's selected paper index picks the entries of the shared margin arrays.
        NowPicNum = cPublicVar.tmPageInfo(PageNum).tmFlagSelectedPaper
        Lmargin = cPublicVar.Lmargin(NowPicNum)
        Rmargin = cPublicVar.Rmargin(NowPicNum)
        Umargin = cPublicVar.Umargin(NowPicNum)
        Dmargin = cPublicVar.Dmargin(NowPicNum)

        ' Top and bottom margins are raised to at least 7, so that subtracting tmM (5) from them
        ' for the page margin stays positive.
        If Umargin < 7 Then Umargin = 7
        If Dmargin < 7 Then Dmargin = 7

        ' In roll-save Excel output, the smaller of the two opposite margins becomes the page
        ' margin. The difference is added later as an extra first column (FlagTateYoko 0) or first
        ' row (FlagTateYoko 1). mTate/mYoko choose two stacked sections or two side-by-side column
        ' groups.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True Then
            If FlagTateYoko = 0 Then
                If Lmargin >= Rmargin Then
                    cPrintPreviewEx.tmL = Rmargin
                Else
                    cPrintPreviewEx.tmL = Lmargin
                End If
                cPrintPreviewEx.tmR = 0
                cPrintPreviewEx.tmU = Umargin
                cPrintPreviewEx.tmD = Dmargin
                cPrintFolderEx.mTate = 0
                cPrintFolderEx.mYoko = 1
            Else
                If Umargin >= Dmargin Then
                    cPrintPreviewEx.tmU = Dmargin
                Else
                    cPrintPreviewEx.tmU = Umargin
                End If
                cPrintPreviewEx.tmD = tmM
                cPrintPreviewEx.tmL = Lmargin
                cPrintPreviewEx.tmR = Rmargin
                cPrintFolderEx.mTate = 1
                cPrintFolderEx.mYoko = 0
            End If
        Else
            ' Outside roll-save, FlagTateYoko 0 uses Lmargin for both the left and right page
            ' margins, and FlagTateYoko 1 uses Umargin for both top and bottom.
            If FlagTateYoko = 0 Then
                cPrintPreviewEx.tmL = Lmargin
                cPrintPreviewEx.tmR = Lmargin
                cPrintPreviewEx.tmU = Umargin
                cPrintPreviewEx.tmD = Dmargin
                cPrintFolderEx.mTate = 0
                cPrintFolderEx.mYoko = 1
            Else
                cPrintPreviewEx.tmL = Lmargin
                cPrintPreviewEx.tmR = Rmargin
                cPrintPreviewEx.tmU = Umargin
                cPrintPreviewEx.tmD = Umargin
                cPrintFolderEx.mTate = 1
                cPrintFolderEx.mYoko = 0
            End If
        End If

        If FlagTitle = True Then
            TitleHight = cPageAttribute.GetTitleH(PageNum) + TCPH
            TmH = TitleHight - TCPH
        Else
            TitleHight = 0
            TmH = 0
        End If
        WCW = cPageAttribute.GetCommentMaxW(PageNum)
        If FlagComment = True Then
            CommentAreaHeight = cPageAttribute.GetCommentH(PageNum)
        Else
            CommentAreaHeight = 0
        End If
        If FlagComment = False Then
            CPV = 0
        Else
            CPV = cPageAttribute.GetPCV(PageNum)
        End If

        ' Picture height when limited by the page height. Example: paperH 297, PicTate 2, PPV 5,
        ' title+comment+CPV 20, Umargin=Dmargin 10, no header, no footer (CRHFootOnly 1) gives
        ' (297-(5+40)-20-1)/2 = 115.5.
        PicSize = (cPrintPreviewEx.paperH - ((PicTate - 1) * PPV + ((TitleHight + CommentAreaHeight + CPV) * PicTate)) - Umargin - Dmargin - Head - Foot - CRHFootOnly) / PicTate
        ' GetnRatio is width per height. The picture size is computed both ways, and the smaller
        ' width wins so the picture fits both dimensions. Example: height 115.5 with ratio 1.5
        ' gives width 173.25. Against paperW 210 and side margins of 10 with one column (width
        ' 190), the height-limited size is kept.
        PicWByH = PicSize * cPageAttribute.GetnRatio(PageNum)
        PicWByW = (cPrintPreviewEx.paperW - Lmargin - Rmargin - (PicYoko - 1) * PPH) / PicYoko
        PicHByW = PicWByW / cPageAttribute.GetnRatio(PageNum)
        If PicWByH <= PicWByW Then
            cPrintPreviewEx.emPicW = PicWByH
            cPrintPreviewEx.emPicH = PicSize
        Else
            cPrintPreviewEx.emPicW = PicWByW
            cPrintPreviewEx.emPicH = PicHByW
        End If

        ' SpaceV and SpaceH are the space left over between pictures once the final size is fixed,
        ' divided over PicTate-1 or PicYoko-1 gaps.
        If PicTate > 1 Then
            SpaceV = (cPrintPreviewEx.paperH - PicTate * (cPrintPreviewEx.emPicH + TitleHight + CommentAreaHeight + CPV) - Head - Foot - CRHFootOnly - Umargin - Dmargin) / (PicTate - 1)
        End If
        If PicYoko > 1 Then
            SpaceH = (cPrintPreviewEx.paperW - Lmargin - Rmargin - PicYoko * cPrintPreviewEx.emPicW) / (PicYoko - 1)
        End If

        ' With a single column, ColWa is the side filler that centers the picture. In the example
        ' above, (210-20-173.25)/2 = 8.375.
        If PicYoko = 1 Then
            ColWa = (cPrintPreviewEx.paperW - Lmargin - Rmargin - cPrintPreviewEx.emPicW) / 2
        Else
            ColWa = 0
        End If
        ' With a single row, TCPV is half the leftover height. It is added to the header spacer
        ' and footer spacer rows to center the picture vertically.
        If PicTate = 1 Then
            TCPV = (cPrintPreviewEx.paperH - TitleHight - CommentAreaHeight - CPV - Umargin - Dmargin - Head - Foot - CRHFootOnly - cPrintPreviewEx.emPicH) / 2
        Else
            TCPV = 0
        End If

        If PicTate = 1 Then
            PicGapV = 0
        Else
            ' With exactly two rows and leftover space above twice PPV, only half of that space
            ' becomes the gap. The rest is split above and below through TCPV. Example: SpaceV 30,
            ' PPV 5 gives a gap of 15 and TCPV 7.5.
            If PicTate = 2 And SpaceV > PPV * 2 Then
                PicGapV = SpaceV / 2
                TCPV = (cPrintPreviewEx.paperH - ((TitleHight + CommentAreaHeight + CPV + cPrintPreviewEx.emPicH) * PicTate + PicGapV * (PicTate - 1) + Umargin + Dmargin + Head + Foot + CRHFootOnly)) / 2
            Else
                PicGapV = SpaceV
            End If
            If PicGapV < 0 Then
                PicGapV = 0
            End If
        End If

        If PicYoko = 1 Then
            PicGapH = 0
        Else
            ' The same halving applies across two columns, with ColWa recomputed from
            ' GetAlbumFolderPaperWidth to center the pair.
            If PicYoko = 2 And SpaceH > PPH * 2 Then
                PicGapH = SpaceH / 2
                ColWa = (cPrintAttr.GetAlbumFolderPaperWidth(cPublicVar.m_FlagPaperSize, FlagTateYoko) - Lmargin - Rmargin - cPrintPreviewEx.emPicW * PicYoko - PicGapH * (PicYoko - 1)) / 2
            Else
                PicGapH = SpaceH
            End If
            If PicGapH < 0 Then
                PicGapH = 0
            End If
        End If

        ' Horizontal gaps under 3 are dropped from the layout. Their separator column keeps a
        ' fixed width: 0.1 when the gap is 1 or less, otherwise 0.2. Larger gaps are converted
        ' through ColPoint.
        If PicGapH < 3 Then
            If PicGapH <= 1 Then
                GapColW = 0.1F
            Else
                GapColW = 0.2F
            End If
            PicGapH = 0
        Else
            GapColW = PicGapH / cPrintPreviewEx.ColPoint
        End If

        ' HFW does not include ColWa or the margins.
        HFW = cPrintPreviewEx.emPicW * PicYoko + PicGapH * (PicYoko - 1)
        cPrintPreviewEx.PreviewPicWidth = cPrintPreviewEx.emPicW
        cPrintPreviewEx.PreviewPicHeight = cPrintPreviewEx.emPicH
        cPrintPreviewEx.PreviewPicWidthPoint = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
        cPrintPreviewEx.PreviewMamezuWidth = cPrintPreviewEx.emPicW
        cPrintPreviewEx.PreviewMamezuWidthPoint = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)

        Dim CommentLineHeight As Single

        ' Everything below writes into the report sheet through .Pos(col1,row1,col2,row2). Heights
        ' in page units are divided by 0.325 before being used as row heights.
        With cPrinterSetting.PrintPreviewForm.XlsReport1

            SetVBReportExcel97FolderPaperSize(cPublicVar.m_FlagPaperSize, FlagTateYoko)

            ' Top and bottom page margins are reduced by tmM because a tmM-high row is emitted
            ' inside the sheet at the top and bottom of each section.
            .Page.Attr.Margin(cPrintPreviewEx.tmL, _
                                   cPrintPreviewEx.tmR, _
                                   cPrintPreviewEx.tmU - tmM, _
                                   cPrintPreviewEx.tmD - tmM)
            .Option.CanvasScale = Report.ENUM_SCALEMODE.vbResizeFont

            XX = 0
            ' Roll-save with FlagTateYoko 0: column 0 absorbs the difference between the left and
            ' right margins, and all later columns start at XX = 1.
            If FlagTateYoko = 0 AndAlso (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True) Then
                .Pos(XX, 0, XX, 0).ColWidth = Math.Abs(Lmargin - Rmargin) / cPrintPreviewEx.ColPoint
                XX = 1
            End If

            cc = XX
            WW = XX
            ' Builds one column group, or two when mYoko is 1. Each group is [ColWa filler]
            ' picture (gap picture)… [ColWa filler], with ColS/ColE recording the first and last
            ' picture column. WW counts all columns. Example: XX 0, two pictures, ColWa 0, not
            ' roll-save: group 0 uses columns 0–2, columns 3 and 4 get Rmargin width, and group 1
            ' uses columns 5–7, so WW is 8.
            For GapRow = 0 To cPrintFolderEx.mYoko
                If ColWa <> 0 Then
                    .Pos(cc, 0, cc, 0).ColWidth = cPrintAttr.retColWidth(ColWa / cPrintPreviewEx.ColPoint, CP)
                    cc = cc + 1
                    WW = WW + 1
                End If
                cPrintFolderEx.ColS(GapRow) = cc
                For RowLoop = 0 To PicYoko - 2
                    .Pos(cc, 0, cc, 0).ColWidth = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
                    .Pos(cc + 1, 0, cc + 1, 0).ColWidth = cPrintAttr.retColWidth(GapColW, CP)
                    cc = cc + 2
                    WW = WW + 2
                Next
                .Pos(cc, 0, cc, 0).ColWidth = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
                cc = cc + 1
                WW = WW + 1
                cPrintFolderEx.ColE(GapRow) = cc - 1
                If ColWa <> 0 Then
                    .Pos(cc, 0, cc, 0).ColWidth = cPrintAttr.retColWidth(ColWa / cPrintPreviewEx.ColPoint, CP)
                    cc = cc + 1
                    WW = WW + 1
                End If
                ' Outside roll-save, two Rmargin-wide columns separate the first group from the
                ' second.
                If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                    If GapRow = 0 And cPrintFolderEx.mYoko = 1 Then
                        .Pos(cc, 0, cc, 0).ColWidth = cPrintAttr.retColWidth(Rmargin / cPrintPreviewEx.ColPoint, CP)
                        .Pos(cc + 1, 0, cc + 1, 0).ColWidth = cPrintAttr.retColWidth(Rmargin / cPrintPreviewEx.ColPoint, CP)
                        cc = cc + 2
                        WW = WW + 2
                    End If
                End If
            Next

            ' With one group, index 1 repeats group 0's bounds so both entries of ColS/ColE are
            ' set.
            If cPrintFolderEx.mYoko = 0 Then
                cPrintFolderEx.ColS(1) = cPrintFolderEx.ColS(0)
                cPrintFolderEx.ColE(1) = cPrintFolderEx.ColE(0)
            End If

            tmUpper = 0
            TopRow = 0
            ' Roll-save with FlagTateYoko 1: row 0 absorbs the difference between the top and
            ' bottom margins, and every later row index is shifted by one through TopRow.
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True AndAlso FlagTateYoko = 1 Then
                .Pos(0, tmUpper, 0, tmUpper).RowHeight = Math.Abs(Umargin - Dmargin) / 0.325
                SetUpperMarginAttrExcel97(0, tmUpper, WW - 1, tmUpper, 0)
                tmUpper = tmUpper + 1
                TopRow = TopRow + 1
            End If

            ' First in-sheet tmM row. When ColWa is not 0, the attribute range is widened by one
            ' column on each side to cover the filler columns.
            .Pos(0, tmUpper, 0, tmUpper).RowHeight = tmM / 0.325

            For ColLoop = 0 To cPrintFolderEx.mYoko
                If ColWa <> 0 Then
                    SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(ColLoop) - 1, tmUpper, _
                                              cPrintFolderEx.ColE(ColLoop) + 1, tmUpper, ColLoop)
                Else
                    SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(ColLoop), tmUpper, _
                                              cPrintFolderEx.ColE(ColLoop), tmUpper, ColLoop)
                End If
            Next
            tmUpper = tmUpper + 1
            TopRow = TopRow + 1

            tmUpper = TopRow
            NowRowHeight = TopRow

            ' Builds one section, or two stacked sections when mTate is 1. Each section is header,
            ' picture rows with title and comment, footer, and, between sections, margin rows.
            For GapRow = 0 To cPrintFolderEx.mTate
                ' The header uses two rows: the body (Head-HPV), then the spacer HPV, plus TCPV
                ' when centering. Header attributes go on the body row, and RowH records it.
                ' Spacer heights are truncated to whole units only when TCPV exceeds 10.
                If FlagHeader = True Then
                    If TCPV = 0 Then
                        .Pos(0, tmUpper, 0, tmUpper).RowHeight = (Head - HPV) / 0.325
                        .Pos(0, tmUpper + 1, 0, tmUpper + 1).RowHeight = HPV / 0.325
                        BaseRow = tmUpper
                    Else
                        .Pos(0, tmUpper, 0, tmUpper).RowHeight = (Head - HPV) / 0.325
                        If TCPV > 10 Then
                            .Pos(0, tmUpper + 1, 0, tmUpper + 1).RowHeight = Int((TCPV + HPV) / 0.325)
                        Else
                            .Pos(0, tmUpper + 1, 0, tmUpper + 1).RowHeight = (TCPV + HPV) / 0.325
                        End If
                        BaseRow = tmUpper
                    End If
                    cPrintFolderEx.RowH(GapRow) = tmUpper
                    For ColLoop = 0 To cPrintFolderEx.mYoko
                        cPrintAttr.SetHeaderAttrExExcel97(CP, PageNum, cPrintFolderEx.ColS(ColLoop), BaseRow, cPrintFolderEx.ColE(ColLoop), BaseRow)
                    Next
                    tmUpper = tmUpper + 2
                    NowRowHeight = NowRowHeight + 2
                ElseIf TCPV <> 0 Then
                    If TCPV > 10 Then
                        .Pos(0, tmUpper, 0, tmUpper).RowHeight = Int(TCPV / 0.325)
                    Else
                        .Pos(0, tmUpper, 0, tmUpper).RowHeight = TCPV / 0.325
                    End If
                    tmUpper = tmUpper + 1
                    NowRowHeight = NowRowHeight + 1
                Else
                    tmUpper = tmUpper
                    NowRowHeight = NowRowHeight
                End If

                ' Picture and comment areas are cut into rows of this height so they line up with
                ' comment text lines.
                If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType() = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then
                    CommentLineHeight = 15
                Else
                    CommentLineHeight = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(PageNum, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                End If

                ' Handles every picture row except the last, each followed by a gap row. The last
                ' row is laid out separately below so that no trailing gap row is added and
                ' BaseRow ends on the last content row.
                For RowLoop = 0 To PicTate - 2
                    If FlagTitle = True Then
                        .Pos(0, tmUpper, 0, tmUpper).RowHeight = (TitleHight - TCPH) / 0.325
                        .Pos(0, tmUpper + 1, 0, tmUpper + 1).RowHeight = TCPH / 0.325
                        tmUpper = tmUpper + 2
                        NowRowHeight = NowRowHeight + 2
                    End If
                    ' Example: emPicH 100 with line height 15 gives Int(100/4.875) = 20 full rows.
                    ' RestH = Int(307.69-300) = 7 goes in a 21st row.
                    PicLineNum = CInt(Int(cPrintPreviewEx.emPicH / (CommentLineHeight * 0.325)))
                    For ColLoop = 1 To PicLineNum
                        .Pos(0, tmUpper + ColLoop - 1, 0, tmUpper + ColLoop - 1).RowHeight = CommentLineHeight
                    Next
                    RestH = CInt(Int(cPrintPreviewEx.emPicH / 0.325 - CommentLineHeight * PicLineNum))
                    If RestH > 0 Then
                        .Pos(0, tmUpper + PicLineNum, 0, tmUpper + PicLineNum).RowHeight = RestH
                        tmUpper = tmUpper + PicLineNum + 1
                        NowRowHeight = NowRowHeight + PicLineNum + 1
                    Else
                        tmUpper = tmUpper + PicLineNum
                        NowRowHeight = NowRowHeight + PicLineNum
                        ' When there is no remainder row, PicLineNum is reduced by one. This keeps
                        ' PicLineNum+1 equal to the row count of the picture, which the attribute
                        ' pass below relies on.
                        PicLineNum = PicLineNum - 1
                    End If

                    If FlagComment = True Then
                        ' The comment area starts with a CPV spacer row, then CommentLineNum full
                        ' rows and an optional remainder row. CommentLineNum is normalized the
                        ' same way as PicLineNum.
                        .Pos(0, tmUpper, 0, tmUpper).RowHeight = CPV / 0.325
                        CommentLineNum = CInt(Int(CommentAreaHeight / (CommentLineHeight * 0.325)))
                        For ColLoop = 1 To CommentLineNum
                            .Pos(0, tmUpper + ColLoop, 0, tmUpper + ColLoop).RowHeight = CommentLineHeight
                        Next
                        RestH = CInt(Int(CommentAreaHeight / 0.325 - CommentLineHeight * CommentLineNum))
                        If RestH > 0 Then
                            .Pos(0, tmUpper + CommentLineNum + 1, 0, tmUpper + CommentLineNum + 1).RowHeight = RestH
                            tmUpper = tmUpper + CommentLineNum + 2
                            NowRowHeight = NowRowHeight + CommentLineNum + 2
                        Else
                            tmUpper = tmUpper + CommentLineNum + 1
                            NowRowHeight = NowRowHeight + CommentLineNum + 1
                            CommentLineNum = CommentLineNum - 1
                        End If
                    End If

                    .Pos(0, tmUpper, 0, tmUpper).RowHeight = PicGapV / 0.325
                    tmUpper = tmUpper + 1
                    NowRowHeight = NowRowHeight + 1
                Next

                If FlagTitle = True Then
                    .Pos(0, tmUpper, 0, tmUpper).RowHeight = (TitleHight - TCPH) / 0.325
                    .Pos(0, tmUpper + 1, 0, tmUpper + 1).RowHeight = TCPH / 0.325
                    tmUpper = tmUpper + 2
                    NowRowHeight = NowRowHeight + 2
                End If

                ' Last picture row. BaseRow tracks its final row so the footer can be placed
                ' directly after it.
                PicLineNum = CInt(Int(cPrintPreviewEx.emPicH / (CommentLineHeight * 0.325)))
                For ColLoop = 1 To PicLineNum
                    .Pos(0, tmUpper + ColLoop - 1, 0, tmUpper + ColLoop - 1).RowHeight = CommentLineHeight
                Next
                RestH = CInt(Int(cPrintPreviewEx.emPicH / 0.325 - CommentLineHeight * PicLineNum))
                If RestH > 0 Then
                    .Pos(0, tmUpper + PicLineNum, 0, tmUpper + PicLineNum).RowHeight = RestH
                    BaseRow = tmUpper + PicLineNum
                    tmUpper = tmUpper + PicLineNum + 1
                    NowRowHeight = NowRowHeight + PicLineNum + 1
                Else
                    BaseRow = tmUpper + PicLineNum - 1
                    tmUpper = tmUpper + PicLineNum
                    NowRowHeight = NowRowHeight + PicLineNum
                    PicLineNum = PicLineNum - 1
                End If

                ' With comments, BaseRow moves to the last comment row instead.
                If FlagComment = True Then
                    .Pos(0, tmUpper, 0, tmUpper).RowHeight = CPV / 0.325
                    CommentLineNum = CInt(Int(CommentAreaHeight / (CommentLineHeight * 0.325)))
                    For ColLoop = 1 To CommentLineNum
                        .Pos(0, tmUpper + ColLoop, 0, tmUpper + ColLoop).RowHeight = CommentLineHeight
                    Next
                    RestH = CInt(Int(CommentAreaHeight / 0.325 - CommentLineHeight * CommentLineNum))
                    If RestH > 0 Then
                        .Pos(0, tmUpper + CommentLineNum + 1, 0, tmUpper + CommentLineNum + 1).RowHeight = RestH
                        BaseRow = tmUpper + CommentLineNum + 1
                        tmUpper = tmUpper + CommentLineNum + 2
                        NowRowHeight = NowRowHeight + CommentLineNum + 2
                    Else
                        BaseRow = tmUpper + CommentLineNum
                        tmUpper = tmUpper + CommentLineNum + 1
                        NowRowHeight = NowRowHeight + CommentLineNum + 1
                        CommentLineNum = CommentLineNum - 1
                    End If
                End If

                TCW = cPrintPreviewEx.emPicW
                CmH = CommentAreaHeight
                ' The footer uses BaseRow+1 as spacer and BaseRow+2 as body. Without centering,
                ' the spacer takes the larger of FPV and whatever page height is still unused.
                ' PicGapV is added back because the block total counts PicTate gaps but only
                ' PicTate-1 exist.
                If FlagFooter = True Then
                    If TCPV = 0 Then
                        TabHeightOnFooter = cPrintPreviewEx.paperH - Umargin - Dmargin - Head - (Foot - CRHFootOnly - FPV) - PicTate * (TitleHight + cPrintPreviewEx.emPicH + CommentAreaHeight + CPV + PicGapV) + PicGapV
                        FooterGap = FPV
                        If FPV <= TabHeightOnFooter Then
                            FooterGap = TabHeightOnFooter
                        End If
                        .Pos(0, BaseRow + 1, 0, BaseRow + 1).RowHeight = FooterGap / 0.325
                        .Pos(0, BaseRow + 2, 0, BaseRow + 2).RowHeight = (Foot - CRHFootOnly - FPV) / 0.325
                        tmUpper = BaseRow + 2
                    Else
                        If TCPV > 10 Then
                            .Pos(0, BaseRow + 1, 0, BaseRow + 1).RowHeight = Int((TCPV + FPV) / 0.325)
                        Else
                            .Pos(0, BaseRow + 1, 0, BaseRow + 1).RowHeight = (TCPV + FPV) / 0.325
                        End If
                        .Pos(0, BaseRow + 2, 0, BaseRow + 2).RowHeight = (Foot - CRHFootOnly - FPV) / 0.325
                        tmUpper = BaseRow + 2
                    End If
                    cPrintFolderEx.rowF(GapRow) = tmUpper
                    For ColLoop = 0 To cPrintFolderEx.mYoko
                        cPrintAttr.SetFooterAttrExExcel97(CP, PageNum, cPrintFolderEx.ColS(ColLoop), BaseRow + 2, cPrintFolderEx.ColE(ColLoop), BaseRow + 2)
                        ' Writes a single space into the first column of each footer range.
                        .Pos(cPrintFolderEx.ColS(ColLoop), BaseRow + 2, cPrintFolderEx.ColS(ColLoop), BaseRow + 2).Value = Space(1)
                    Next
                    NowRowHeight = NowRowHeight + 2
                Else
                    ' Without a footer, one closing row holds TCPV plus CRHFootOnly, or just
                    ' CRHFootOnly. rowF points at it.
                    If TCPV <> 0 Then
                        If TCPV > 10 Then
                            .Pos(0, BaseRow + 1, 0, BaseRow + 1).RowHeight = Int((TCPV + CRHFootOnly) / 0.325)
                        Else
                            .Pos(0, BaseRow + 1, 0, BaseRow + 1).RowHeight = (TCPV + CRHFootOnly) / 0.325
                        End If
                        tmUpper = BaseRow + 1
                        .Pos(0, BaseRow + 1, 0, BaseRow + 1).Value = Space(1)
                        NowRowHeight = NowRowHeight + 1
                    Else
                        .Pos(0, BaseRow + 1, 0, BaseRow + 1).RowHeight = CRHFootOnly / 0.325
                        tmUpper = BaseRow + 1
                        .Pos(0, BaseRow + 1, 0, BaseRow + 1).Value = Space(1)
                        NowRowHeight = NowRowHeight + 1
                    End If
                    cPrintFolderEx.rowF(GapRow) = tmUpper
                End If

                ' Between the two stacked sections: a lower tmM row, then, outside roll-save, two
                ' Dmargin-tmM rows (lower margin, then upper margin), then an upper tmM row. From
                ' the footer row R, the next section therefore starts at R+5, or R+3 in roll-save.
                ' The attribute pass below uses those offsets.
                If GapRow = 0 And cPrintFolderEx.mTate = 1 Then
                    tmUpper = tmUpper + 1
                    .Pos(0, tmUpper, 0, tmUpper).RowHeight = tmM / 0.325
                    For ColLoop = 0 To cPrintFolderEx.mYoko
                        If ColWa <> 0 Then
                            SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(ColLoop) - 1, tmUpper, cPrintFolderEx.ColE(ColLoop) + 1, tmUpper, ColLoop)
                        Else
                            SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(ColLoop), tmUpper, cPrintFolderEx.ColE(ColLoop), tmUpper, ColLoop)
                        End If
                    Next

                    tmUpper = tmUpper + 1
                    NowRowHeight = NowRowHeight + 1

                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                        .Pos(0, tmUpper, 0, tmUpper).RowHeight = (Dmargin - tmM) / 0.325

                        If ColWa <> 0 Then
                            ' GapRow is 0 here, so group 0's column bounds are used.
                            SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(GapRow) - 1, tmUpper, cPrintFolderEx.ColE(GapRow) + 1, tmUpper, GapRow)
                        Else
                            SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(GapRow), tmUpper, cPrintFolderEx.ColE(GapRow), tmUpper, GapRow)
                        End If

                        .Pos(0, tmUpper + 1, 0, tmUpper + 1).RowHeight = (Dmargin - tmM) / 0.325
                        If ColWa <> 0 Then
                            SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(GapRow) - 1, tmUpper + 1, cPrintFolderEx.ColE(GapRow) + 1, tmUpper + 1, GapRow)
                        Else
                            SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(GapRow), tmUpper + 1, cPrintFolderEx.ColE(GapRow), tmUpper + 1, GapRow)
                        End If
                        tmUpper = tmUpper + 2
                        NowRowHeight = NowRowHeight + 2
                    End If

                    .Pos(0, tmUpper, 0, tmUpper).RowHeight = tmM / 0.325

                    For ColLoop = 0 To cPrintFolderEx.mYoko
                        If ColWa <> 0 Then
                            SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(ColLoop) - 1, tmUpper, cPrintFolderEx.ColE(ColLoop) + 1, tmUpper, ColLoop)
                        Else
                            SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(ColLoop), tmUpper, cPrintFolderEx.ColE(ColLoop), tmUpper, ColLoop)
                        End If
                    Next

                    tmUpper = tmUpper + 1
                    NowRowHeight = NowRowHeight + 1
                End If
            Next

            ' tmUpper still points at the last footer or closing row, so the closing tmM row goes
            ' one below it.
            tmUpper = tmUpper + 1
            .Pos(0, tmUpper, 0, tmUpper).RowHeight = tmM / 0.325
            For ColLoop = 0 To cPrintFolderEx.mYoko
                If ColWa <> 0 Then
                    SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(ColLoop) - 1, tmUpper, cPrintFolderEx.ColE(ColLoop) + 1, tmUpper, ColLoop)
                Else
                    SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(ColLoop), tmUpper, cPrintFolderEx.ColE(ColLoop), tmUpper, ColLoop)
                End If
            Next
            NowRowHeight = NowRowHeight + 1

            ' Second pass: retraces the rows and columns written above, starting from the same
            ' TopRow and XX, to place the per-picture attributes.
            tmUpper = TopRow
            cc = XX

            For GapRow = 0 To cPrintFolderEx.mYoko
                For TateLoop = 0 To cPrintFolderEx.mTate
                    ' Skips the two header rows or the single centering row, and steps past the
                    ' ColWa filler column when present.
                    If FlagHeader = True Then
                        If ColWa = 0 Then
                            tmUpper = tmUpper + 2
                            cc = cc
                        Else
                            tmUpper = tmUpper + 2
                            cc = cc + 1
                        End If
                    Else
                        If TCPV = 0 Then
                            tmUpper = tmUpper
                        Else
                            tmUpper = tmUpper + 1
                        End If
                        If ColWa = 0 Then
                            cc = cc
                        Else
                            cc = cc + 1
                        End If
                    End If

                    ColTop = tmUpper
                    ' Steps across the pictures of one section; cc moves by 2 to skip each gap
                    ' column. For each picture, the rows run down from ColTop using the same
                    ' counts as the row pass.
                    For RowLoop = 0 To PicYoko - 1
                        For PicRow = 0 To PicTate - 1
                            If FlagTitle = True Then
                                ' With a title, the picture box starts two rows lower. The step of
                                ' PicLineNum+4 covers 2 title rows, PicLineNum+1 picture rows and
                                ' the CPV spacer, or the gap row when there is no comment. The
                                ' following step of CommentLineNum+2 covers the comment rows and
                                ' the gap row.
                                cPrintAttr.SetPicBoxLineExcel97(CP, PageNum, cc, tmUpper + 2, cc, tmUpper + PicLineNum + 2)
                                cPrintAttr.SetTitleAttrExExcel97(CP, PageNum, cc, tmUpper)
                                If FlagComment = True Then
                                    tmUpper = tmUpper + PicLineNum + 4
                                    cPrintAttr.SetCommentAttr1ExExcel97(CP, PageNum, cc, tmUpper, cc, tmUpper + CommentLineNum, TCW, CmH)
                                    tmUpper = tmUpper + CommentLineNum + 2
                                Else
                                    tmUpper = tmUpper + PicLineNum + 4
                                End If
                            Else
                                cPrintAttr.SetPicBoxLineExcel97(CP, PageNum, cc, tmUpper, cc, tmUpper + PicLineNum)
                                If FlagComment = True Then
                                    tmUpper = tmUpper + PicLineNum + 2
                                    cPrintAttr.SetCommentAttr1ExExcel97(CP, PageNum, cc, tmUpper, cc, tmUpper + CommentLineNum, TCW, CmH)
                                    tmUpper = tmUpper + CommentLineNum + 2
                                Else
                                    tmUpper = tmUpper + PicLineNum + 2
                                End If
                            End If
                        Next
                        cc = cc + 2
                        tmUpper = ColTop
                    Next

                    ' After the first of two stacked sections, the column resets to XX and the row
                    ' jumps to that section's footer row plus 5 (3 in roll-save), the offset built
                    ' in the row pass.
                    If TateLoop = 0 And cPrintFolderEx.mTate = 1 Then
                        cc = XX
                        tmUpper = cPrintFolderEx.rowF(TateLoop)
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                            tmUpper = tmUpper + 5
                        Else
                            tmUpper = tmUpper + 3
                        End If
                    Else
                        tmUpper = TopRow
                    End If
                Next

                ' After the first of two column groups, cc moves to one column before ColS(1). The
                ' next section's step past the filler column, when ColWa is not 0, then lands
                ' exactly on ColS(1). Example: ColE(0) 2 + 3 = 5.
                If GapRow = 0 And cPrintFolderEx.mYoko = 1 Then

                    If ColWa <> 0 Then
                        cc = cPrintFolderEx.ColE(GapRow) + 1
                    Else
                        cc = cPrintFolderEx.ColE(GapRow)
                    End If

                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                        cc = cc + 3
                    Else
                        cc = cc + 1
                    End If
                End If
            Next
            ' Hands the derived layout values to SetExcelVar. PicLineNum and CommentLineNum are
            ' passed in their normalized form: one less than the row count.
            cPrintPreviewEx.SetExcelVar(Index, SheetNo, PicLineNum, WW, NowRowHeight, TCPV, ColWa, CommentLineNum)
        End With
    End Sub
End Module
