' Lays out one sheet of the XlsxReport control in millimetre mode as one or two page panels, side
' by side when tmfY is 0 and stacked otherwise. Each panel is a grid of picture cells with
' optional title, comment, header and footer areas. The routine first derives picture,
' text-column, gap and centring sizes from the page attributes. It then sets column widths and row
' heights in that order, walks the same grid again to apply title, comment, picture-box, header
' and footer attributes, and finally reports the counters to cPrintPreviewEx.
Option Strict Off
Option Explicit On

Imports XlsxReport

Partial Module cPrintFolderEx
    ''' <summary>
    ''' Sizes and formats the sheet for page PageNum. It returns the text column width in TCW, the
    ''' comment area height in CmH, the title height without its gap in TmH, and the total cell
    ''' width in HFW. Index and SheetNo are only forwarded to cPrintPreviewEx.SetExcelVar at the
    ''' end.
    ''' </summary>
    Private Sub Layout1SettingFor袋とじ(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, _
                                         ByVal SheetNo As Integer, ByVal PageNum As Integer, _
                                         ByRef TCW As Single, ByRef CmH As Single, ByRef TmH As Single, ByRef HFW As Single)
        Dim Fph As Integer
        Dim Hph As Integer
        Dim FPicRetsu As Integer
        Dim FPicGyou As Integer
        ' Per-panel column offsets, indexed by panel 0 or 1, that are added to picture and text
        ' column positions. Both passes use the same offsets, so they address the same cells.
        Dim vPicCol(1) As Integer
        Dim vTextCol(1) As Integer
        Dim FooterHeight As Single
        Dim headerHeight As Single
        Dim ImageH As Single
        Dim ImageWidth As Single
        Dim i As Integer
        Dim ii As Integer
        Dim j As Integer
        Dim p As Integer
        Dim q As Integer
        Dim RowHeading As Integer
        Dim ResiH As Integer
        Dim commentH As Single
        Dim commentMaxW As Single
        Dim HimozukeWidth As Single
        Dim marginL, marginR, marginU, marginD As Integer
        Dim MarginW As Single
        Dim indentH, indentW As Single
        Dim imW As Single
        Dim LastColW As Single
        Dim comH As Single
        Dim PPH As Single
        Dim PPV As Single
        Dim RetsuNum As Integer
        Dim RowCurrent1 As Integer
        ' TCV is the gap between a cell's title and its comment. It is included in TitleHeight and
        ' subtracted again wherever only the title row itself is sized.
        Dim TCV As Single = cPageAttribute.GetTCV(PageNum)
        Dim TitleHeight As Single
        Dim MarginH As Single
        Dim tmfY As Integer
        Dim ColCur As Integer
        Dim fcommentflag As Boolean
        Dim FFooterflag As Boolean
        Dim Fheaderflag As Boolean
        Dim selectedPaper As Integer
        Dim Ftitileflag As Boolean
        Dim LastCol As Single
        Dim LastRow As Single
        Dim RowCommentMax As Integer
        Dim TateNum As Integer
        Dim YokoNum As Integer
        Dim FPicGyouFirst As Integer
        Dim RowCurrent As Integer
        Dim maxLinefooter As Integer
        Dim ImageHeight As Single
        Dim ImageW As Single
        Dim ColSpace As Single
        Dim maxCommentHeight As Single

        Dim BottommarginInvisibleLine As Integer = 5 ' mmモードにおいて段の下の方に入れる目に見えない部分

        'init
        Fheaderflag = cPageAttribute.GetFlagHeader(PageNum)
        Ftitileflag = cPageAttribute.GetFlagTitle(PageNum)
        fcommentflag = cPageAttribute.GetFlagComment(PageNum)
        FFooterflag = cPageAttribute.GetFlagFooter(PageNum)

        TateNum = cPageAttribute.GetTateNum(PageNum)
        YokoNum = cPageAttribute.GetYokoNum(PageNum)
        Hph = cPageAttribute.GetHPV(PageNum)
        Fph = cPageAttribute.GetFPV(PageNum)
        tmfY = cPageAttribute.GetFlagTY(PageNum)
        ' All of the size arithmetic below reads paperW and paperH after this call, so it has to
        ' come first.
        GetAlbumFolderPaperSizeEx(cPublicVar.m_FlagPaperSize, tmfY, cPrintPreviewEx.paperW, cPrintPreviewEx.paperH, True)
        cPrintAttr.SetExcelSavePaperH(cPrintPreviewEx.paperH, CP)

        'init
        mSetPicTCPos.SetColPicColTCFor袋とじ(PageNum, vPicCol, vTextCol)

        ' The header height includes its gap Hph. The header pass later splits the two back into
        ' separate rows.
        If Fheaderflag Then
            headerHeight = cPageAttribute.GetHeadH(PageNum) + Hph
        Else
            headerHeight = 0
        End If

        ' Without a footer, 1 mm is still reserved. It is subtracted from the usable height and
        ' later becomes the height of the last row under the cells.
        If FFooterflag Then
            FooterHeight = cPageAttribute.GetFootH(PageNum) + Fph
            maxLinefooter = 0
        Else
            FooterHeight = 0
            maxLinefooter = 1
        End If

        'tmPageInfoをPageNumから取得
        PPH = cPageAttribute.GetPPH(PageNum)
        PPV = cPageAttribute.GetPPV(PageNum)

        'set tmcells
        selectedPaper = cPublicVar.tmPageInfo(PageNum).tmFlagSelectedPaper

        SetVBReportExcel2007FolderMargin(selectedPaper, marginL, marginR, marginU, marginD)
        '最小値のmargin設定
        If marginU < 7 Then marginU = 7
        If marginD < 7 Then marginD = 7

        'Excel書き出し印刷の時余白を無視するかを判定
        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
            '通常のExcel書き出し、またはExcelロール紙書き込みでページロールｵﾌの時
            If tmfY = 0 Then
                ' In normal output the left margin is also used on the right in the horizontal
                ' layout, and the top margin is also used at the bottom in the vertical layout.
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
        Else
            'ExcelロールにＡ３とかＡ４とかどっちもいれるの
            If tmfY = 0 Then
                '横長の時横の余白をなしに。キリ上げの時は小さい方にあわせ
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
                '縦長の時上下の余白を小さくしてページロールに(キリ上げ)
                If marginU >= marginD Then
                    cPrintPreviewEx.tmU = marginD
                Else
                    cPrintPreviewEx.tmU = marginU
                End If
                cPrintPreviewEx.tmD = BottommarginInvisibleLine
                cPrintPreviewEx.tmL = marginL
                cPrintPreviewEx.tmR = marginR
                mTate = 1
                mYoko = 0
            End If
        End If

        ' TmH is the title height without the TCV gap. TitleHeight keeps the gap so that the
        ' comment area below it can be derived from it.
        If Ftitileflag Then
            TitleHeight = cPageAttribute.GetTitleH(PageNum) + TCV
            TmH = TitleHeight - TCV
        Else
            TitleHeight = 0
            TmH = 0
        End If

        commentMaxW = cPageAttribute.GetCommentMaxW(PageNum)

        If fcommentflag Then
            commentH = cPageAttribute.GetCommentH(PageNum)
        Else
            commentH = 0
        End If
        ' The flags are Booleans compared with 0 under Option Strict Off, so this is true only
        ' when both title and comment are off. In that case no indent or text column is reserved.
        If Ftitileflag = 0 And fcommentflag = 0 Then
            indentW = 0
            HimozukeWidth = 0
        Else
            indentW = cPageAttribute.GetPCH(PageNum)
            HimozukeWidth = cPageAttribute.GetCommentMinW(PageNum)
        End If
        '行送り幅
        ImageH = (cPrintPreviewEx.paperH - (TateNum - 1) * PPV - marginU - marginD - headerHeight - FooterHeight - maxLinefooter) / TateNum
        ImageHeight = ImageH * cPageAttribute.GetnRatio(PageNum)
        '-----------------------
        TCW = HimozukeWidth

        ' Width available for one column of cells after the margins, per-column text and indent
        ' widths, and gaps. ImageWidth is the height that this width would allow at the ratio.
        ImageW = (cPrintPreviewEx.paperW - marginL - marginR - YokoNum * (TCW + indentW) - (YokoNum - 1) * PPH) / YokoNum
        ImageWidth = ImageW / cPageAttribute.GetnRatio(PageNum)

        ' Picks whichever dimension limits the picture and keeps the ratio. For example, with
        ' ImageH 135.5 and a ratio of 1.333, the allowed width is about 180.6. If ImageW is 150,
        ' the width wins, giving emPicW 150 and emPicH about 112.5.
        If ImageHeight <= ImageW Then
            cPrintPreviewEx.emPicW = ImageHeight
            cPrintPreviewEx.emPicH = ImageH
        Else
            cPrintPreviewEx.emPicW = ImageW
            cPrintPreviewEx.emPicH = ImageWidth

        End If
        ' Once the picture size is fixed, the text column takes all the horizontal space the
        ' pictures leave over, rather than just its minimum width.
        If HimozukeWidth = 0 Then
            TCW = 0
        Else
            TCW = (cPrintPreviewEx.paperW - marginL - marginR - YokoNum * (cPrintPreviewEx.emPicW + indentW) - (YokoNum - 1) * PPH) / YokoNum
        End If

        ' Vertical space left after the pictures, header, footer and margins is spread over the
        ' gaps between rows. ColSpace below does the same for columns, including the text width.
        If TateNum > 1 Then
            indentH = (cPrintPreviewEx.paperH - TateNum * cPrintPreviewEx.emPicH - headerHeight - FooterHeight - maxLinefooter - marginU - marginD) / (TateNum - 1)

        End If

        If YokoNum > 1 Then
            ColSpace = (cPrintPreviewEx.paperW - marginL - marginR - YokoNum * (cPrintPreviewEx.emPicW + indentW + TCW)) / (YokoNum - 1)
        End If
        ' With a single column and no text, the picture is centred with equal side padding. With
        ' text, TCW is capped at commentMaxW and the excess is split between both sides. Otherwise
        ' no padding column is created.
        If YokoNum = 1 Then
            If (Ftitileflag = 0 And fcommentflag = 0) Then
                MarginW = (cPrintPreviewEx.paperW - marginL - marginR - cPrintPreviewEx.emPicW) / 2
            Else
                If TCW > commentMaxW Then
                    MarginW = (cPrintPreviewEx.paperW - marginL - marginR - cPrintPreviewEx.emPicW - commentMaxW - indentW) / 2
                    TCW = commentMaxW
                Else
                    MarginW = 0
                End If

            End If
        Else
            MarginW = 0
        End If

        ' With a single row of cells, the vertical leftover is split into equal space above and
        ' below the cells.
        If TateNum = 1 Then
            MarginH = (cPrintPreviewEx.paperH - marginU - marginD - headerHeight - FooterHeight - maxLinefooter - cPrintPreviewEx.emPicH) / 2
        Else
            MarginH = 0
        End If


        If TateNum = 1 Then
            LastRow = 0
        Else
            ' With two rows and a gap more than twice PPV, only half of the gap stays between the
            ' rows and the rest is recentred outside. For example, a 40 mm gap with PPV 5 leaves a
            ' 20 mm gap, and MarginH is recomputed around it.
            If TateNum = 2 And indentH > PPV * 2 Then
                LastRow = indentH / 2
                MarginH = (cPrintPreviewEx.paperH - TateNum * cPrintPreviewEx.emPicH - (TateNum - 1) * LastRow - marginU - marginD - headerHeight - FooterHeight - maxLinefooter) / 2
            Else
                LastRow = indentH

            End If
            If LastRow < 0 Then LastRow = 0
        End If

        If YokoNum = 1 Then
            LastCol = 0
        Else
            ' Same halving for two columns, but only when no text width is reserved. Both LastRow
            ' and LastCol are clamped at zero because the leftover can be negative.
            If YokoNum = 2 And HimozukeWidth = 0 And ColSpace > PPH * 2 Then

                LastCol = ColSpace / 2
                MarginW = (cPrintAttr.GetAlbumFolderPaperWidth(cPublicVar.m_FlagPaperSize, tmfY) - marginL - marginR - YokoNum * (cPrintPreviewEx.emPicW + indentW + TCW) - (YokoNum - 1) * LastCol) / 2
            Else

                LastCol = ColSpace
            End If
            If LastCol < 0 Then LastCol = 0
        End If

        If cPublicVar.m_FlagPageRollExcelSave = True Then
            If cPublicVar.m_FlagTCAlternated = False Then
                ' Forcing MarginW above zero also makes every later MarginW <> 0 test true. This
                ' adds padding columns and shifts the panel border ranges to ColS-1 through
                ' ColE+1.
                If MarginW < 0.5 Then MarginW = 0.5 'Excel書き出しの時一目盛り以上は必要。
            End If
        End If



        ' The preview column and row factors are chosen only for outputs other than Excel save.
        ' They depend on whether there is an indent, several columns, or a gap wider than 1. The
        ' Excel-save path leaves them as they were.
        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            If Ftitileflag Or fcommentflag Then

                If indentW > 1 Then
                    cPrintPreviewEx.ColFactor = 1.974
                Else
                    If YokoNum > 1 Then
                        If LastCol > 1 Then
                            cPrintPreviewEx.ColFactor = 1.972
                        Else
                            cPrintPreviewEx.ColFactor = 1.965
                        End If
                    Else
                        cPrintPreviewEx.ColFactor = 1.972
                    End If
                End If
            Else
                If YokoNum > 1 Then
                    If LastCol > 1 Then
                        cPrintPreviewEx.ColFactor = 1.974
                    Else
                        cPrintPreviewEx.ColFactor = 1.972
                    End If
                Else
                    cPrintPreviewEx.ColFactor = 1.974
                End If

            End If
            If LastRow > 1 Then
                cPrintPreviewEx.RowFactor = 0.325
            Else
                cPrintPreviewEx.RowFactor = 0.324
            End If

        End If
        '-------------------------------
        'mozuke width
        If (indentW < 3) Then
            If indentW = 0 Then
                imW = 0
            Else
                If indentW <= 1 Then
                    imW = 0.1
                Else
                    imW = 0.2
                End If
            End If
            comH = 0
        Else
            imW = indentW / cPrintPreviewEx.ColPoint
            comH = indentW
        End If
        ' Gaps under 3 mm likewise become a thin column, and LastCol is reset to 0 so HFW leaves
        ' them out.
        If LastCol < 3 Then
            If LastCol <= 1 Then
                LastColW = 0.1
            Else
                LastColW = 0.2
            End If
            LastCol = 0
        Else
            LastColW = LastCol / cPrintPreviewEx.ColPoint
        End If

        ' Total width of the cells and the gaps between them. For example, one column with emPicW
        ' 150, TCW 30 and no counted indent gives 180.
        HFW = (cPrintPreviewEx.emPicW + TCW + comH) * (YokoNum) + LastCol * (YokoNum - 1)
        cPrintPreviewEx.PreviewPicWidth = cPrintPreviewEx.emPicW
        cPrintPreviewEx.PreviewPicHeight = cPrintPreviewEx.emPicH
        ' The point widths for the preview are converted through retColWidth with the same output
        ' kind as the sheet columns.
        cPrintPreviewEx.PreviewPicWidthPoint = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
        cPrintPreviewEx.PreviewMamezuWidth = TCW
        cPrintPreviewEx.PreviewMamezuWidthPoint = cPrintAttr.retColWidth(TCW / cPrintPreviewEx.ColPoint, CP)
        Dim ws As AxXlsxReport.AxXlsxReport = cPrinterSetting.PrintPreviewForm.XlsxReport1
        With ws

            SetVBReportExcelFolderPaperSize(cPublicVar.m_FlagPaperSize, tmfY)
            .Option.ScaleMode = XLSX_SCALEMODE.XLSC_mm
            ' The 5 mm invisible part is taken out of the top and bottom page margins and written
            ' back later as rows of its own. A 10 mm top margin becomes a 5 mm page margin plus a
            ' 5 mm row.
            .Page.Attr.Margin(cPrintPreviewEx.tmL, cPrintPreviewEx.tmR, cPrintPreviewEx.tmU - BottommarginInvisibleLine, cPrintPreviewEx.tmD - BottommarginInvisibleLine)
            RetsuNum = 0
            ' Horizontal roll output puts the left/right margin difference into column 0, so the
            ' panel columns start at column 1.
            If tmfY = 0 And CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave Then
                .Pos(RetsuNum, 0, RetsuNum, 0).ColWidth = Math.Abs(marginL - marginR) / cPrintPreviewEx.ColPoint
                RetsuNum = 1
            End If
            ' FPicRetsu is the running column index. FPicGyouFirst advances in step with it and
            ' ends as the total column count, which is used for the full-width top row and for
            ' SetExcelVar.
            FPicRetsu = RetsuNum
            FPicGyouFirst = RetsuNum


            ' Per panel, the columns run: optional padding, then for each cell the picture, the
            ' indent and text columns when title or comment is on, and a gap column between cells,
            ' then trailing padding. For example, two cells with text and no padding from column 0
            ' give picture 0, indent 1, text 2, gap 3, picture 4, indent 5, text 6, so ColS is 0
            ' and ColE is 6.
            For p = 0 To mYoko
                If MarginW <> 0 Then
                    .Pos(FPicRetsu, 0, FPicRetsu, 0).ColWidth = cPrintAttr.retColWidth(MarginW / cPrintPreviewEx.ColPoint, CP)
                    FPicRetsu = FPicRetsu + 1
                    FPicGyouFirst = FPicGyouFirst + 1
                End If
                ' ColS and ColE store the first and last cell columns of each panel, excluding the
                ' padding columns. Later border and attribute calls widen the range by one on each
                ' side when padding exists.
                ColS(p) = FPicRetsu

                For i = 0 To YokoNum - 2
                    .Pos(FPicRetsu + vPicCol(p), 0, FPicRetsu + vPicCol(p), 0).ColWidth = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
                    FPicRetsu = FPicRetsu + 1
                    FPicGyouFirst = FPicGyouFirst + 1
                    If Ftitileflag Or fcommentflag Then
                        .Pos(FPicRetsu, 0, FPicRetsu, 0).ColWidth = cPrintAttr.retColWidth(imW, CP)
                        .Pos(FPicRetsu + vTextCol(p) + 1, 0, FPicRetsu + vTextCol(p) + 1, 0).ColWidth = cPrintAttr.retColWidth(TCW / cPrintPreviewEx.ColPoint, CP)
                        FPicRetsu = FPicRetsu + 2
                        FPicGyouFirst = FPicGyouFirst + 2
                    End If
                    .Pos(FPicRetsu, 0, FPicRetsu, 0).ColWidth = cPrintAttr.retColWidth(LastColW, CP)
                    FPicRetsu = FPicRetsu + 1
                    FPicGyouFirst = FPicGyouFirst + 1
                Next i
                .Pos(FPicRetsu + vPicCol(p), 0, FPicRetsu + vPicCol(p), 0).ColWidth = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
                FPicRetsu = FPicRetsu + 1
                FPicGyouFirst = FPicGyouFirst + 1
                If Ftitileflag Or fcommentflag Then
                    .Pos(FPicRetsu, 0, FPicRetsu, 0).ColWidth = cPrintAttr.retColWidth(imW, CP)
                    .Pos(FPicRetsu + vTextCol(p) + 1, 0, FPicRetsu + vTextCol(p) + 1, 0).ColWidth = cPrintAttr.retColWidth(TCW / cPrintPreviewEx.ColPoint, CP)
                    FPicRetsu = FPicRetsu + 2
                    FPicGyouFirst = FPicGyouFirst + 2
                    ColE(p) = FPicRetsu - 1
                    If MarginW <> 0 Then

                        .Pos(FPicRetsu, 0, FPicRetsu, 0).ColWidth = cPrintAttr.retColWidth(MarginW / cPrintPreviewEx.ColPoint, CP)
                        FPicRetsu = FPicRetsu + 1
                        FPicGyouFirst = FPicGyouFirst + 1
                    End If
                Else
                    ColE(p) = FPicRetsu - 1
                    If MarginW <> 0 Then

                        .Pos(FPicRetsu, 0, FPicRetsu, 0).ColWidth = cPrintAttr.retColWidth(MarginW / cPrintPreviewEx.ColPoint, CP)
                        FPicRetsu = FPicRetsu + 1
                        FPicGyouFirst = FPicGyouFirst + 1
                    End If

                End If
                ''''
                If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False) AndAlso _
                   (p = 0 And mYoko = 1) _
                   Then
                    .Pos(FPicRetsu, 0, FPicRetsu, 0).ColWidth = cPrintAttr.retColWidth(marginR / cPrintPreviewEx.ColPoint, CP)
                    .Pos(FPicRetsu + 1, 0, FPicRetsu + 1, 0).ColWidth = cPrintAttr.retColWidth(marginR / cPrintPreviewEx.ColPoint, CP)
                    FPicRetsu = FPicRetsu + 2
                    FPicGyouFirst = FPicGyouFirst + 2
                End If
            Next p
            ' With a single horizontal panel, index 1 repeats panel 0's bounds so that code
            ' reading either index sees valid columns.
            If mYoko = 0 Then
                ColS(1) = ColS(0)
                ColE(1) = ColE(0)
            End If

            ''''

            RowCurrent1 = 0
            FPicGyou = 0
            '袋綴じ　ロール部分の上部用紙(黒枠)
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave And tmfY = 1 Then
                .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = Math.Abs(marginU - marginD) / (0.325)
                SetUpperMarginAttr(0, FPicGyou, FPicGyouFirst - 1, FPicGyou, 0)
                FPicGyou = FPicGyou + 1
                RowCurrent1 = RowCurrent1 + 1
            End If
            'MMモードの時の目に見えない部分（白場）
            .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = BottommarginInvisibleLine / (0.325)
            '袋綴じ下部用紙
            For p = 0 To mYoko
                If MarginW <> 0 Then
                    SetUpperMarginAttr(ColS(p) - 1, FPicGyou, ColE(p) + 1, FPicGyou, p)
                Else
                    SetUpperMarginAttr(ColS(p), FPicGyou, ColE(p), FPicGyou, p)
                End If
            Next p

            FPicGyou = FPicGyou + 1
            RowCurrent1 = RowCurrent1 + 1

            ''''
            FPicGyou = RowCurrent1
            RowCurrent = RowCurrent1
            ''''

            For q = 0 To mTate

                ' A header takes two rows: the header itself and its gap. When the cells are
                ' centred vertically, the gap row also carries MarginH, and values over 10 are
                ' truncated to whole units. RowH records the header row of each vertical panel.
                If Fheaderflag Then
                    If MarginH = 0 Then
                        .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = (headerHeight - Hph) / (0.325)
                        .Pos(0, FPicGyou + 1, 0, FPicGyou + 1).RowHeight = Hph / (0.325)
                        RowHeading = FPicGyou

                    Else
                        .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = (headerHeight - Hph) / (0.325)
                        If MarginH > 10 Then
                            .Pos(0, FPicGyou + 1, 0, FPicGyou + 1).RowHeight = Int(((MarginH + Hph) / (0.325)))
                        Else
                            .Pos(0, FPicGyou + 1, 0, FPicGyou + 1).RowHeight = (MarginH + Hph) / (0.325)
                        End If


                        RowHeading = FPicGyou
                    End If
                    RowH(q) = FPicGyou
                    For p = 0 To mYoko
                        cPrintAttr.SetHeaderAttrEx(CP, PageNum, ColS(p), RowHeading, ColE(p), RowHeading)
                    Next p
                    FPicGyou = FPicGyou + 2
                    RowCurrent = RowCurrent + 2
                Else
                    If MarginH = 0 Then
                        FPicGyou = FPicGyou
                        RowCurrent = RowCurrent
                    Else
                        If MarginH > 10 Then
                            .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = Int((MarginH / (0.325)))
                        Else
                            .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = (MarginH / (0.325))
                        End If
                        FPicGyou = FPicGyou + 1
                        RowCurrent = RowCurrent + 1
                    End If
                End If
                ' Comment rows are set directly to maxCommentHeight, while mm heights elsewhere
                ' are divided by 0.325. One comment row therefore covers maxCommentHeight*0.325 mm
                ' of the cell.
                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                    If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then
                        maxCommentHeight = 15
                    Else
                        maxCommentHeight = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(PageNum, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                    End If
                Else
                    maxCommentHeight = 15
                End If
                ' Every row of cells except the last ends with a LastRow gap row. The last row is
                ' sized separately below, so that its end row can be kept as RowHeading for the
                ' footer.
                For i = 0 To TateNum - 2
                    If Ftitileflag Then
                        If fcommentflag Then
                            .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = (TitleHeight - TCV) / (0.325)
                            .Pos(0, FPicGyou + 1, 0, FPicGyou + 1).RowHeight = TCV / (0.325)
                            ' For example, emPicH 112.5, TitleHeight 10 and a 15 row height give
                            ' Int(102.5/4.875) = 21 comment rows. The remainder Int(315.38 - 315)
                            ' = 0 means no remainder row is added and the count drops to 20.
                            RowCommentMax = Int((cPrintPreviewEx.emPicH - TitleHeight) / (maxCommentHeight * 0.325))
                            If RowCommentMax < 0 Then RowCommentMax = 0
                            For ii = 1 To RowCommentMax
                                .Pos(0, FPicGyou + ii + 1, 0, FPicGyou + ii + 1).RowHeight = maxCommentHeight
                            Next ii
                            ' A positive remainder gets its own row, so the cell is title, gap,
                            ' comment rows, remainder and gap: RowCommentMax+4 rows. Without one,
                            ' the count is reduced by one, so the second pass's span
                            ' FPicGyou..FPicGyou+RowCommentMax still ends on the last comment row.
                            ResiH = Int((cPrintPreviewEx.emPicH - TitleHeight) / (0.325) - (maxCommentHeight * RowCommentMax))
                            If ResiH > 0 Then
                                .Pos(0, FPicGyou + RowCommentMax + 2, 0, FPicGyou + RowCommentMax + 2).RowHeight = ResiH
                                .Pos(0, FPicGyou + RowCommentMax + 3, 0, FPicGyou + RowCommentMax + 3).RowHeight = LastRow / (0.325)
                                FPicGyou = FPicGyou + RowCommentMax + 4
                                RowCurrent = RowCurrent + RowCommentMax + 4
                            Else
                                .Pos(0, FPicGyou + RowCommentMax + 2, 0, FPicGyou + RowCommentMax + 2).RowHeight = LastRow / (0.325)
                                FPicGyou = FPicGyou + RowCommentMax + 3
                                RowCurrent = RowCurrent + RowCommentMax + 3
                                RowCommentMax = RowCommentMax - 1
                            End If
                            CmH = cPrintPreviewEx.emPicH - TitleHeight
                        Else
                            ' Without comments, the title row is followed directly by the rows
                            ' that fill the rest of the cell. TCV is added back because there is
                            ' no separate TCV row.
                            .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = (TitleHeight - TCV) / (0.325)
                            RowCommentMax = Int(((cPrintPreviewEx.emPicH - TitleHeight + TCV) / (maxCommentHeight * 0.325)))
                            If RowCommentMax < 0 Then RowCommentMax = 0

                            For ii = 1 To RowCommentMax
                                .Pos(0, FPicGyou + ii, 0, FPicGyou + ii).RowHeight = maxCommentHeight
                            Next ii
                            ResiH = Int(((cPrintPreviewEx.emPicH - TitleHeight + TCV) / (0.325)) - (maxCommentHeight * RowCommentMax))
                            If ResiH > 0 Then
                                .Pos(0, FPicGyou + RowCommentMax + 1, 0, FPicGyou + RowCommentMax + 1).RowHeight = ResiH
                                .Pos(0, FPicGyou + RowCommentMax + 2, 0, FPicGyou + RowCommentMax + 2).RowHeight = LastRow / (0.325)
                                FPicGyou = FPicGyou + RowCommentMax + 3
                                RowCurrent = RowCurrent + RowCommentMax + 3
                            Else
                                .Pos(0, FPicGyou + RowCommentMax + 1, 0, FPicGyou + RowCommentMax + 1).RowHeight = LastRow / (0.325)
                                FPicGyou = FPicGyou + RowCommentMax + 2
                                RowCurrent = RowCurrent + RowCommentMax + 2
                                RowCommentMax = RowCommentMax - 1
                            End If
                        End If
                    Else
                        ' Without a title, the whole picture height is divided into comment-height
                        ' rows, starting at the cell's first row.
                        RowCommentMax = Int(((cPrintPreviewEx.emPicH) / (maxCommentHeight * 0.325)))

                        For ii = 1 To RowCommentMax
                            .Pos(0, FPicGyou + ii - 1, 0, FPicGyou + ii - 1).RowHeight = maxCommentHeight
                        Next ii
                        ResiH = Int(((cPrintPreviewEx.emPicH) / (0.325)) - (maxCommentHeight * RowCommentMax))
                        If ResiH > 0 Then
                            .Pos(0, FPicGyou + RowCommentMax, 0, FPicGyou + RowCommentMax).RowHeight = ResiH
                            .Pos(0, FPicGyou + RowCommentMax + 1, 0, FPicGyou + RowCommentMax + 1).RowHeight = LastRow / (0.325)
                            FPicGyou = FPicGyou + RowCommentMax + 2
                            RowCurrent = RowCurrent + RowCommentMax + 2

                        Else
                            .Pos(0, FPicGyou + RowCommentMax, 0, FPicGyou + RowCommentMax).RowHeight = LastRow / (0.325)
                            FPicGyou = FPicGyou + RowCommentMax + 1
                            RowCurrent = RowCurrent + RowCommentMax + 1
                            RowCommentMax = RowCommentMax - 1
                        End If
                        CmH = cPrintPreviewEx.emPicH
                    End If
                Next i


                ' Last row of cells: the same split as above but without a trailing gap row.
                ' RowHeading is set to the cell's last row, which the footer rows are placed
                ' after. The final RowCommentMax value here is the one the second pass uses.
                If Ftitileflag Then
                    '袋とじの左側のコメント部分を指す処理はここから
                    If fcommentflag Then
                        '袋とじのタイトルコメントギャップと写真の始まりを指す処理がここから
                        .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = (TitleHeight - TCV) / (0.325)
                        .Pos(0, FPicGyou + 1, 0, FPicGyou + 1).RowHeight = TCV / (0.325)
                        RowCommentMax = Int(((cPrintPreviewEx.emPicH - TitleHeight) / (maxCommentHeight * 0.325)))
                        For ii = 1 To RowCommentMax
                            .Pos(0, FPicGyou + ii + 1, 0, FPicGyou + ii + 1).RowHeight = maxCommentHeight
                        Next ii
                        ResiH = Int(((cPrintPreviewEx.emPicH - TitleHeight) / (0.325)) - (maxCommentHeight * RowCommentMax))
                        If ResiH > 0 Then
                            .Pos(0, FPicGyou + RowCommentMax + 2, 0, FPicGyou + RowCommentMax + 2).RowHeight = ResiH
                            .Pos(0, FPicGyou + 2, 0, FPicGyou + 2).Value = Space(1)
                            RowHeading = FPicGyou + RowCommentMax + 2
                            FPicGyou = FPicGyou + RowCommentMax + 3
                            RowCurrent = RowCurrent + RowCommentMax + 3

                        Else
                            .Pos(0, FPicGyou + 2, 0, FPicGyou + 2).Value = Space(1)
                            RowHeading = FPicGyou + RowCommentMax + 1
                            FPicGyou = FPicGyou + RowCommentMax + 2
                            RowCurrent = RowCurrent + RowCommentMax + 2
                            RowCommentMax = RowCommentMax - 1
                        End If
                        CmH = cPrintPreviewEx.emPicH - TitleHeight
                    Else
                        .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = (TitleHeight - TCV) / (0.325)
                        RowCommentMax = Int(((cPrintPreviewEx.emPicH - TitleHeight + TCV) / (maxCommentHeight * 0.325)))
                        For ii = 1 To RowCommentMax
                            .Pos(0, FPicGyou + ii, 0, FPicGyou + ii).RowHeight = maxCommentHeight
                        Next ii
                        ResiH = Int(((cPrintPreviewEx.emPicH - TitleHeight + TCV) / (0.325)) - (maxCommentHeight * RowCommentMax))
                        If ResiH > 0 Then
                            .Pos(0, FPicGyou + RowCommentMax + 1, 0, FPicGyou + RowCommentMax + 1).RowHeight = ResiH
                            .Pos(0, FPicGyou + 2, 0, FPicGyou + 2).Value = Space(1)
                            RowHeading = FPicGyou + RowCommentMax + 1
                            FPicGyou = FPicGyou + RowCommentMax + 2
                            RowCurrent = RowCurrent + RowCommentMax + 2

                        Else
                            .Pos(0, FPicGyou + 2, 0, FPicGyou + 2).Value = Space(1)
                            RowHeading = FPicGyou + RowCommentMax
                            FPicGyou = FPicGyou + RowCommentMax + 1
                            RowCurrent = RowCurrent + RowCommentMax + 1
                            RowCommentMax = RowCommentMax - 1
                        End If
                    End If
                Else
                    ' Without a title, TitleHeight is 0 here, so the remainder is computed from
                    ' the full picture height as in the loop above.
                    RowCommentMax = Int(((cPrintPreviewEx.emPicH) / (maxCommentHeight * 0.325)))
                    For ii = 1 To RowCommentMax
                        .Pos(0, FPicGyou + ii - 1, 0, FPicGyou + ii - 1).RowHeight = maxCommentHeight
                    Next ii
                    ResiH = Int(((cPrintPreviewEx.emPicH - TitleHeight) / (0.325)) - (maxCommentHeight * RowCommentMax))
                    If ResiH > 0 Then
                        .Pos(0, FPicGyou + RowCommentMax, 0, FPicGyou + RowCommentMax).RowHeight = ResiH
                        .Pos(0, FPicGyou + 2, 0, FPicGyou + 2).Value = Space(1)
                        RowHeading = FPicGyou + RowCommentMax
                        FPicGyou = FPicGyou + RowCommentMax + 1
                        RowCurrent = RowCurrent + RowCommentMax + 1

                    Else
                        .Pos(0, FPicGyou + 2, 0, FPicGyou + 2).Value = Space(1)
                        RowHeading = FPicGyou + RowCommentMax - 1
                        FPicGyou = FPicGyou + RowCommentMax
                        RowCurrent = RowCurrent + RowCommentMax
                        RowCommentMax = RowCommentMax - 1
                    End If
                    CmH = cPrintPreviewEx.emPicH - TitleHeight
                End If

                ' With a footer and no vertical centring, the gap above the footer takes whatever
                ' vertical space is left after the margins, header, footer body, cells and gaps,
                ' but never less than Fph. The ImageH variable is reused for that leftover.
                If FFooterflag Then
                    If MarginH = 0 Then
                        ImageH = cPrintPreviewEx.paperH - marginU - marginD - headerHeight - ((FooterHeight - maxLinefooter) - Fph) - (TateNum) * (cPrintPreviewEx.emPicH + LastRow) + LastRow
                        indentH = Fph
                        If Fph <= ImageH Then indentH = ImageH

                        .Pos(0, RowHeading + 1, 0, RowHeading + 1).RowHeight = indentH / (0.325)
                        .Pos(0, RowHeading + 2, 0, RowHeading + 2).RowHeight = (FooterHeight - maxLinefooter - Fph) / (0.325)

                        FPicGyou = RowHeading + 2


                    Else
                        If MarginH > 10 Then
                            .Pos(0, RowHeading + 1, 0, RowHeading + 1).RowHeight = Int(((MarginH + Fph) / (0.325)))
                        Else
                            .Pos(0, RowHeading + 1, 0, RowHeading + 1).RowHeight = (MarginH + Fph) / (0.325)
                        End If
                        .Pos(0, RowHeading + 2, 0, RowHeading + 2).RowHeight = (FooterHeight - maxLinefooter - Fph) / (0.325)
                        FPicGyou = RowHeading + 2
                    End If
                    ' rowF records the footer row of each vertical panel. The second pass uses
                    ' rowF(0) to find where the lower panel starts.
                    rowF(q) = FPicGyou
                    For p = 0 To mYoko
                        cPrintAttr.SetFooterAttrEx(CP, PageNum, ColS(p), RowHeading + 2, ColE(p), RowHeading + 2)
                        .Pos(ColS(p), RowHeading + 2, ColS(p), RowHeading + 2).Value = Space(1)
                    Next p
                    RowCurrent = RowCurrent + 2
                Else
                    ' Without a footer, one closing row carries either the centring space plus the
                    ' 1 mm spare, or just the spare.
                    If MarginH <> 0 Then
                        If MarginH > 10 Then
                            .Pos(0, RowHeading + 1, 0, RowHeading + 1).RowHeight = Int((MarginH + maxLinefooter) / (0.325))
                        Else
                            .Pos(0, RowHeading + 1, 0, RowHeading + 1).RowHeight = (MarginH + maxLinefooter) / (0.325)
                        End If
                        FPicGyou = RowHeading + 1
                        .Pos(0, RowHeading + 1, 0, RowHeading + 1).Value = Space(1)
                        RowCurrent = RowCurrent + 1
                    Else
                        .Pos(0, RowHeading + 1, 0, RowHeading + 1).RowHeight = maxLinefooter / (0.325)
                        .Pos(0, RowHeading + 1, 0, RowHeading + 1).Value = Space(1)
                        FPicGyou = RowHeading + 1
                        RowCurrent = RowCurrent + 1
                    End If

                    rowF(q) = FPicGyou
                End If
                ' Between two stacked panels: an invisible bottom row for the upper panel, then in
                ' normal output two marginD-5 mm rows for the lower and upper margins, then an
                ' invisible top row for the lower panel. That is four rows, or two in roll output.
                If q = 0 And mTate = 1 Then
                    FPicGyou = FPicGyou + 1
                    .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = BottommarginInvisibleLine / (0.325)
                    For p = 0 To mYoko
                        If MarginW <> 0 Then
                            SetLowerMarginAttr(ColS(p) - 1, FPicGyou, ColE(p) + 1, FPicGyou, p)
                        Else
                            SetLowerMarginAttr(ColS(p), FPicGyou, ColE(p), FPicGyou, p)
                        End If
                    Next p
                    FPicGyou = FPicGyou + 1
                    RowCurrent = RowCurrent + 1
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                        .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = (marginD - BottommarginInvisibleLine) / (0.325)

                        If MarginW <> 0 Then
                            SetLowerMarginAttr(ColS(q) - 1, FPicGyou, ColE(q) + 1, FPicGyou, q)
                        Else
                            SetLowerMarginAttr(ColS(q), FPicGyou, ColE(q), FPicGyou, q)
                        End If
                        .Pos(0, FPicGyou + 1, 0, FPicGyou + 1).RowHeight = (marginD - BottommarginInvisibleLine) / (0.325)
                        If MarginW <> 0 Then
                            SetUpperMarginAttr(ColS(q) - 1, FPicGyou + 1, ColE(q) + 1, FPicGyou + 1, q)
                        Else
                            SetUpperMarginAttr(ColS(q), FPicGyou + 1, ColE(q), FPicGyou + 1, q)
                        End If
                        FPicGyou = FPicGyou + 2
                        RowCurrent = RowCurrent + 2
                    End If

                    .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = BottommarginInvisibleLine / (0.325)
                    For p = 0 To mYoko
                        If MarginW <> 0 Then
                            SetUpperMarginAttr(ColS(p) - 1, FPicGyou, ColE(p) + 1, FPicGyou, p)
                        Else
                            SetUpperMarginAttr(ColS(p), FPicGyou, ColE(p), FPicGyou, p)
                        End If
                    Next p
                    FPicGyou = FPicGyou + 1
                    RowCurrent = RowCurrent + 1
                End If
            Next q

            'mmモードの場合の白場
            FPicGyou = FPicGyou + 1
            .Pos(0, FPicGyou, 0, FPicGyou).RowHeight = BottommarginInvisibleLine / (0.325)

            For p = 0 To mYoko
                If MarginW <> 0 Then
                    SetLowerMarginAttr(ColS(p) - 1, FPicGyou, ColE(p) + 1, FPicGyou, p)
                Else
                    SetLowerMarginAttr(ColS(p), FPicGyou, ColE(p), FPicGyou, p)
                End If
            Next p
            RowCurrent = RowCurrent + 1

            '----------------
            FPicGyou = RowCurrent1 'rowCurrent=0だとロールEXCEL本機いれのページロールonの場合ここで算出した値を無視して行送り０が出てしまう。
            FPicRetsu = RetsuNum
            '全体ループの始まり
            For p = 0 To mYoko
                For q = 0 To mTate

                    If Fheaderflag Then 'ヘッダーのあるなしを判定
                        If MarginW = 0 Then
                            FPicGyou = FPicGyou + 2
                            FPicRetsu = FPicRetsu + 2
                        Else
                            FPicGyou = FPicGyou + 2
                            FPicRetsu = FPicRetsu + 3
                        End If

                    Else
                        If MarginH = 0 Then
                            FPicGyou = FPicGyou
                        Else
                            FPicGyou = FPicGyou + 1

                        End If
                        If MarginW = 0 Then FPicRetsu = FPicRetsu + 2 Else FPicRetsu = FPicRetsu + 3
                    End If
                    ' ColCur keeps the panel's first cell row, so that each column of cells
                    ' restarts from it after its rows are walked.
                    ColCur = FPicGyou
                    For j = 0 To YokoNum - 1
                        For i = 0 To TateNum - 1
                            If Ftitileflag Then
                                ' Each cell gets its title at its first row. The picture box spans
                                ' the cell rows, and the comment spans RowCommentMax+1 rows
                                ' starting below the title and its gap. The advances match the row
                                ' counts written in the first pass.
                                cPrintAttr.SetTitleAttrEx(CP, PageNum, FPicRetsu + vTextCol(p), FPicGyou)
                                If fcommentflag Then
                                    FPicGyou = FPicGyou + 2
                                    cPrintAttr.SetPicBoxLine(CP, PageNum, FPicRetsu + vPicCol(p) - 2, FPicGyou - 2, FPicRetsu + vPicCol(p) - 2, FPicGyou + RowCommentMax)
                                    cPrintAttr.SetCommentAttr1Ex(CP, PageNum, FPicRetsu + vTextCol(p), FPicGyou, FPicRetsu + vTextCol(p), FPicGyou + RowCommentMax, TCW, CmH)
                                    FPicGyou = FPicGyou + RowCommentMax + 2
                                Else
                                    cPrintAttr.SetPicBoxLine(CP, PageNum, FPicRetsu + vPicCol(p) - 2, FPicGyou, FPicRetsu + vPicCol(p) - 2, FPicGyou + RowCommentMax + 1)
                                    FPicGyou = FPicGyou + RowCommentMax + 3

                                End If
                            Else
                                If fcommentflag Then
                                    cPrintAttr.SetPicBoxLine(CP, PageNum, FPicRetsu + vPicCol(p) - 2, FPicGyou, FPicRetsu + vPicCol(p) - 2, FPicGyou + RowCommentMax)
                                    cPrintAttr.SetCommentAttr1Ex(CP, PageNum, FPicRetsu + vTextCol(p), FPicGyou, FPicRetsu + vTextCol(p), FPicGyou + RowCommentMax, TCW, CmH)
                                    FPicGyou = FPicGyou + RowCommentMax + 2
                                Else
                                    cPrintAttr.SetPicBoxLine(CP, PageNum, FPicRetsu + vPicCol(p) - 2, FPicGyou, FPicRetsu + vPicCol(p) - 2, FPicGyou + RowCommentMax)
                                    FPicGyou = FPicGyou + RowCommentMax + 2
                                End If
                            End If
                        Next i
                        ''''

                        If Ftitileflag Or fcommentflag Then
                            FPicRetsu = FPicRetsu + 4
                        Else
                            FPicRetsu = FPicRetsu + 2
                        End If
                        FPicGyou = ColCur
                    Next j

                    ' After the upper stacked panel, the lower one starts 5 rows below its footer
                    ' row in normal output (invisible row, two margin rows, invisible row) or 3
                    ' rows below it in roll output. Otherwise the next panel starts again at
                    ' RowCurrent1.
                    If q = 0 And mTate = 1 Then
                        FPicRetsu = RetsuNum
                        FPicGyou = rowF(q)
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                            FPicGyou = FPicGyou + 5
                        Else
                            FPicGyou = FPicGyou + 3
                        End If
                    Else
                        FPicGyou = RowCurrent1
                    End If
                Next q
                ''''
                If p = 0 And mYoko = 1 Then
                    If MarginW <> 0 Then
                        FPicRetsu = ColE(p) + 1
                    Else
                        FPicRetsu = ColE(p)
                    End If
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                        FPicRetsu = FPicRetsu + 3
                    Else
                        FPicRetsu = FPicRetsu + 1
                    End If
                End If
            Next p

            ' Hands the final comment row count, total column count, row counter and centring
            ' padding to cPrintPreviewEx.
            cPrintPreviewEx.SetExcelVar(Index, SheetNo, RowCommentMax, FPicGyouFirst, RowCurrent, MarginH, MarginW)

        End With
    End Sub

End Module
