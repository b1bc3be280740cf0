' Lays out one page of a picture grid on the print preview form's XlsxReport sheet by turning a
' millimetre layout into column widths and row heights. It reads the page's attributes (grid
' counts, header/title/comment/footer flags, sizes and spacing), then picks the largest picture
' size that fits the paper both across and down while keeping the page's ratio. Columns are set
' first: an optional centring column, then per grid column a picture column, optional spacer and
' text columns, and a gap column. Rows are set next: header, then per grid row the title, comment
' lines, remainder and gap, then the footer. Title, frame and comment cells are placed through the
' cPrintAttr setters, and results leave through ByRef parameters, module fields such as emPicW,
' emPicH, ColFactor and RowFactor, and SetExcelVar.
Partial Module cPrintPreviewEx


    ''' <summary>
    ''' ByRef outputs: IntWk0 is the first header/footer column (1 when a leading centring column
    ''' was added, else 0). TCW is the final title/comment column width and CmH the comment area
    ''' height. TmH is the title height without TCV, and HFW is the total width of pictures, text
    ''' columns and gaps. The parity of nNo selects mirrored margins, and PageNum indexes every page
    ''' attribute read below.
    ''' </summary>
    Private Sub Layout1Setting(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal startNum As Integer, ByVal PageNum As Integer, ByVal nNo As Integer, ByRef IntWk0 As Integer, ByRef TCW As Single, ByRef CmH As Single, ByRef TmH As Single, ByRef HFW As Single, ByVal tmpTotalPageNum As Integer, ByVal PreSheetTotalPageNum As Integer)

        Dim wkP As Single
        Dim wkQ As Single
        Dim wkR As Single
        Dim PicBox1rec As Integer
        Dim PicBox1coloum As Integer
        Dim TitleTop As Integer
        Dim IntI As Integer
        Dim IntJ As Integer
        Dim wkk As Integer
        Dim IntK As Integer
        Dim IntL As Integer
        Dim IntM As Integer
        Dim IntN As Integer
        Dim IntO As Integer
        Dim IntS As Integer
        Dim wkE As Single
        Dim PicTopMargin As Single
        Dim CmRowNum As Integer

        Dim wkC0 As Single
        Dim wkC1 As Single
        Dim wkC2 As Single
        Dim WkF As Single
        Dim WkG As Single
        Dim MaxPicH As Single
        Dim MaxPicH2 As Single
        Dim MaxPicW As Single
        Dim MaxPicW2 As Single
        Dim yokomod As Single
        Dim tatemod As Single
        Dim TitleH As Single
        Dim CnrH As Single
        Dim HeadH As Single
        Dim FootH As Single
        Dim TCV As Single
        Dim HFlag As Boolean
        Dim TFlag As Boolean
        Dim FtFlag As Boolean
        Dim CmFlag As Boolean
        Dim TateNum As Integer
        Dim YokoNum As Integer
        Dim FPV As Integer
        Dim HPV As Integer
        Dim PPH As Single
        Dim PPV As Single

        Dim selectPaper As Integer

        Dim wkLmargin As Integer
        Dim wkRmargin As Integer
        Dim wkUmargin As Integer
        Dim wkDmargin As Integer

        Dim FlagTateYoko As Integer

        Dim FooterSpace As Integer
        Dim celcunt As Integer

        Dim CommentFontH As Single

        TCV = cPageAttribute.GetTCV(PageNum)

        HFlag = cPageAttribute.GetFlagHeader(PageNum)

        TFlag = cPageAttribute.GetFlagTitle(PageNum)

        CmFlag = cPageAttribute.GetFlagComment(PageNum)

        FtFlag = cPageAttribute.GetFlagFooter(PageNum)

        Dim wkCmaxW As Single
        Dim wkC5 As Single

        TateNum = cPageAttribute.GetTateNum(PageNum)
        YokoNum = cPageAttribute.GetYokoNum(PageNum)

        HPV = cPageAttribute.GetHPV(PageNum)

        FPV = cPageAttribute.GetFPV(PageNum)

        FlagTateYoko = cPageAttribute.GetFlagTY(PageNum)

        ' paperW and paperH are read as the page size by every size calculation below, so they
        ' must hold the current paper's dimensions once this call returns.
        cAlbum1.GetAlbumPaperSizeEx(cPublicVar.m_FlagPaperSize, FlagTateYoko, paperW, paperH, True)

        cPrintAttr.SetExcelSavePaperH(paperH, CP)

        ' PicBox1rec and PicBox1coloum are offsets added to the running column index when the
        ' picture and text columns are sized and placed.
        mSetPicTCPos.SetColPicColTC(PageNum, nNo, PicBox1rec, PicBox1coloum)

        If HFlag Then
            HeadH = cPageAttribute.GetHeadH(PageNum) + HPV
        Else
            HeadH = 0
        End If

        ' When there is no footer, one unit of height (FooterSpace) is still reserved at the
        ' bottom. It is subtracted in each height calculation and later given its own row.
        If FtFlag Then
            FootH = cPageAttribute.GetFootH(PageNum) + FPV
            FooterSpace = 0
        Else
            FootH = 0
            FooterSpace = 1
        End If

        PPH = cPageAttribute.GetPPH(PageNum)
        PPV = cPageAttribute.GetPPV(PageNum)

        selectPaper = cPublicVar.tmPageInfo(PageNum).tmFlagSelectedPaper

        wkLmargin = cPublicVar.Lmargin(selectPaper)
        wkRmargin = cPublicVar.Rmargin(selectPaper)
        wkUmargin = cPublicVar.Umargin(selectPaper)
        wkDmargin = cPublicVar.Dmargin(selectPaper)

        ' TitleH includes the TCV gap so that it can be subtracted from picture height as one
        ' block, while TmH reports the title height alone.
        If TFlag Then
            TitleH = cPageAttribute.GetTitleH(PageNum) + TCV
            TmH = TitleH - TCV
        Else
            TitleH = 0.0
            TmH = 0
        End If

        wkCmaxW = cPageAttribute.GetCommentMaxW(PageNum)

        If CmFlag Then
            CnrH = cPageAttribute.GetCommentH(PageNum)
        Else
            CnrH = 0
        End If

        ' With neither a title nor a comment, both the gap before the text column (wkC1) and its
        ' minimum width (wkC5) become zero, so the text column takes no space.
        If TFlag = 0 And CmFlag = 0 Then
            wkC1 = 0
            wkC5 = 0
        Else
            wkC1 = cPageAttribute.GetPCH(PageNum)
            wkC5 = cPageAttribute.GetCommentMinW(PageNum)
        End If

        ' Height-limited picture size. For example, paperH 297, margins 10 and 10, no header or
        ' footer (FooterSpace 1), TateNum 2 and PPV 5 give (297-5-20-1)/2 = 135.5.
        MaxPicH = (paperH - (TateNum - 1) * PPV - wkUmargin - wkDmargin - HeadH - FootH - FooterSpace) / TateNum

        MaxPicW = MaxPicH * cPageAttribute.GetnRatio(PageNum)

        TCW = wkC5

        ' Width-limited picture size. Each grid column reserves the minimum text width plus wkC1,
        ' and the gaps between grid columns are PPH each.
        MaxPicW2 = (paperW - wkLmargin - wkRmargin - YokoNum * (TCW + wkC1) - (YokoNum - 1) * PPH) / YokoNum

        MaxPicH2 = MaxPicW2 / cPageAttribute.GetnRatio(PageNum)

        ' The smaller candidate is kept so the picture fits both directions at the page ratio. For
        ' example, with ratio 1.333, MaxPicH 135.5 gives MaxPicW 180.6. If MaxPicW2 is 85, the
        ' width limit wins and the picture is 85 by about 63.8.
        If MaxPicW <= MaxPicW2 Then
            emPicW = MaxPicW
            emPicH = MaxPicH
        Else
            emPicW = MaxPicW2
            emPicH = MaxPicH2
        End If

        ' Once the picture size is fixed, the text column grows to take all horizontal space left
        ' over; it stays 0 when no minimum text width applies.
        If wkC5 = 0 Then
            TCW = 0
        Else
            TCW = (paperW - wkLmargin - wkRmargin - YokoNum * (emPicW + wkC1) - (YokoNum - 1) * PPH) / YokoNum
        End If

        ' WkG and WkF are the free space between grid rows and between grid columns. They are only
        ' computed when there are two or more, because the divisor is otherwise zero, and they
        ' stay 0 in that case.
        If TateNum > 1 Then
            WkG = (paperH - TateNum * emPicH - HeadH - FootH - FooterSpace - wkUmargin - wkDmargin) / (TateNum - 1)
        End If
        If YokoNum > 1 Then
            WkF = (paperW - wkLmargin - wkRmargin - YokoNum * (emPicW + wkC1 + TCW)) / (YokoNum - 1)
        End If

        ' With a single grid column, a picture with no text is centred with wkE on each side. If
        ' the text column would exceed its maximum width, TCW is capped and the picture and text
        ' are centred together.
        If YokoNum = 1 Then
            If Not TFlag And Not CmFlag Then
                wkE = (paperW - wkLmargin - wkRmargin - emPicW) / 2
            ElseIf TCW > wkCmaxW Then
                wkE = (paperW - wkLmargin - wkRmargin - emPicW - wkCmaxW - wkC1) / 2
                TCW = wkCmaxW
            Else
                wkE = 0
            End If
        Else
            wkE = 0
        End If

        ' With a single grid row, the free height is split evenly above and below the picture.
        If TateNum = 1 Then
            PicTopMargin = (paperH - wkUmargin - wkDmargin - HeadH - FootH - FooterSpace - emPicH) / 2
        Else
            PicTopMargin = 0
        End If

        If TateNum = 1 Then
            tatemod = 0
        Else
            ' With two grid rows and a gap over twice PPV, the gap is halved and the rest is split
            ' above and below. For example, WkG 40 and PPV 5 give tatemod 20 and PicTopMargin
            ' (40-20)/2 = 10.
            If TateNum = 2 And WkG > PPV * 2 Then
                tatemod = WkG / 2
                PicTopMargin = (paperH - TateNum * emPicH - (TateNum - 1) * tatemod - wkUmargin - wkDmargin - HeadH - FootH - FooterSpace) / 2
            Else
                tatemod = WkG
            End If
            ' A negative gap, when pictures overfill the height, is clamped so no row gets a
            ' negative height.
            If tatemod < 0 Then
                tatemod = 0
            End If
        End If

        If YokoNum = 1 Then
            yokomod = 0
        Else
            ' Two grid columns with no text and a wide gap are handled like the two-row case. The
            ' gap is halved and wkE centres the pair, with the width taken from GetAlbumPaperWidth
            ' rather than paperW.
            If YokoNum = 2 And wkC5 = 0 And WkF > PPH * 2 Then
                yokomod = WkF / 2
                wkE = (cPrintAttr.GetAlbumPaperWidth(cPublicVar.m_FlagPaperSize, FlagTateYoko) - wkLmargin - wkRmargin - YokoNum * (emPicW + wkC1 + TCW) - (YokoNum - 1) * yokomod) / 2
            Else
                yokomod = WkF
            End If
            If yokomod < 0 Then
                yokomod = 0
            End If
        End If

        ' ColFactor and RowFactor are module-level factors set from the text, gap and row layout
        ' only for outputs other than Excel save. For Excel save they keep whatever values they
        ' already hold.
        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            If CmFlag Then
                If wkC1 > 1 Then
                    ColFactor = 1.974
                ElseIf YokoNum > 1 Then
                    If yokomod > 1 Then
                        ColFactor = 1.972
                    Else
                        ColFactor = 1.965
                    End If
                Else
                    ColFactor = 1.972
                End If
            ElseIf YokoNum > 1 Then
                If yokomod > 1 Then
                    ColFactor = 1.974
                Else
                    ColFactor = 1.972
                End If
            Else
                ColFactor = 1.974
            End If

            If tatemod > 1 Then
                RowFactor = 0.325
            Else
                RowFactor = 0.324
            End If
        End If

        With cPrinterSetting.PrintPreviewForm.XlsxReport1

            SetVBReportPaperSize(cPublicVar.m_FlagPaperSize, FlagTateYoko)

            ' In page-roll mode, an even nNo mirrors the margins: portrait pages swap left and
            ' right, landscape pages swap top and bottom. Odd nNo and non-roll pages keep the
            ' configured margins.
            If cPrinterSetting.m_FlagPageRoll Then
                If FlagTateYoko = 0 Then
                    If nNo Mod 2 = 1 Then
                        tmL = wkLmargin
                        tmR = wkRmargin
                        tmU = wkUmargin
                        tmD = wkDmargin
                    Else
                        tmL = wkRmargin
                        tmR = wkLmargin
                        tmU = wkUmargin
                        tmD = wkDmargin
                    End If
                ElseIf nNo Mod 2 = 1 Then
                    tmL = wkLmargin
                    tmR = wkRmargin
                    tmU = wkUmargin
                    tmD = wkDmargin
                Else
                    tmL = wkLmargin
                    tmR = wkRmargin
                    tmU = wkDmargin
                    tmD = wkUmargin
                End If
            Else
                tmL = wkLmargin
                tmR = wkRmargin
                tmU = wkUmargin
                tmD = wkDmargin
            End If

            ' Margins are applied before the scale is switched to millimetres, and m_TBSpace is
            ' passed for the two remaining margin values.
            .Page.Attr.Margin(tmL, tmR, tmU, tmD, CInt(cPublicVar.m_TBSpace), CInt(cPublicVar.m_TBSpace))
            .Option.ScaleMode = XlsxReport.XLSX_SCALEMODE.xlsxScaleMillimeter

            ' In page-roll mode, even page numbers pass True to the page number routine, while odd
            ' pages and non-roll pages pass False.
            If cPublicVar.m_FlagShowNumber Then
                If cPrinterSetting.m_FlagPageRoll Then
                    If PageNum Mod 2 = 0 Then
                        cPrintAttr.VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, True)
                    Else
                        cPrintAttr.VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
                    End If
                Else
                    cPrintAttr.VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
                End If
            End If

            ' IntI is the running column index and celcunt counts the columns given a width; both
            ' start at the optional leading centring column.
            IntI = 0
            celcunt = 0
            If wkE <> 0 Then
                .Pos(IntI, 0, IntI, 0).ColWidth = cPrintAttr.retColWidth(wkE / ColPoint, CP)
                IntI = IntI + 1
                celcunt = celcunt + 1
            End If

            ' A wkC1 under 3 becomes a narrow spacer already in column units (0,
            ' emPicPasteStartRate, or 0.2), and wkR stays 0 so HFW leaves it out. From 3 up it is
            ' converted through ColPoint and counted in HFW.
            If wkC1 < 3 Then
                If wkC1 = 0 Then
                    wkC0 = 0
                ElseIf wkC1 <= 1 Then
                    wkC0 = emPicPasteStartRate
                Else
                    wkC0 = 0.2
                End If
                wkR = 0
            Else
                wkC0 = wkC1 / ColPoint
                wkR = wkC1
            End If

            ' A gap under 3 becomes a 0.2 spacer column, and yokomod is zeroed so that HFW does
            ' not count it.
            If yokomod < 3 Then
                wkC2 = 0.2
                yokomod = 0
            Else
                wkC2 = yokomod / ColPoint
            End If

            ' For example, emPicW 85, TCW 40, wkR 0, YokoNum 2 and yokomod 10 give HFW = 125*2 +
            ' 10 = 260.
            HFW = (emPicW + TCW + wkR) * YokoNum + yokomod * (YokoNum - 1)

            PreviewPicWidth = emPicW
            PreviewPicHeight = emPicH
            PreviewPicWidthPoint = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
            PreviewMamezuWidth = TCW
            PreviewMamezuWidthPoint = cPrintAttr.retColWidth(TCW / ColPoint, CP)

            ' Every grid column but the last gets a picture column, then (with text) a spacer
            ' column and a text column, then a gap column. IntI advances 4 per grid column with
            ' text or 2 without, which matches the column step in the placement loop below.
            For IntK = 0 To YokoNum - 2
                .Pos(IntI + PicBox1rec, 0, IntI + PicBox1rec, 0).ColWidth = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
                IntI = IntI + 1
                celcunt = celcunt + 1
                If TFlag Or CmFlag Then
                    .Pos(IntI, 0, IntI, 0).ColWidth = cPrintAttr.retColWidth(wkC0, CP)
                    .Pos(IntI + PicBox1coloum + 1, 0, IntI + PicBox1coloum + 1, 0).ColWidth = cPrintAttr.retColWidth(TCW / ColPoint, CP)
                    IntI = IntI + 2
                    celcunt = celcunt + 2
                End If
                .Pos(IntI, 0, IntI, 0).ColWidth = cPrintAttr.retColWidth(wkC2, CP)
                IntI = IntI + 1
                celcunt = celcunt + 1
            Next

            ' The last grid column has no trailing gap. IntO tracks the last column used, which
            ' closes the header and footer span started at IntWk0.
            .Pos(IntI + PicBox1rec, 0, IntI + PicBox1rec, 0).ColWidth = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
            celcunt = celcunt + 1
            IntO = IntI

            If TFlag Or CmFlag Then
                .Pos(IntI + 1, 0, IntI + 1, 0).ColWidth = cPrintAttr.retColWidth(wkC0, CP)
                .Pos(IntI + PicBox1coloum + 2, 0, IntI + PicBox1coloum + 2, 0).ColWidth = cPrintAttr.retColWidth(TCW / ColPoint, CP)
                celcunt = celcunt + 2
                IntO = IntI + 2
                If wkE <> 0 Then
                    .Pos(IntI + 3, 0, IntI + 3, 0).ColWidth = cPrintAttr.retColWidth(wkE / ColPoint, CP)
                    celcunt = celcunt + 1
                    IntO = IntI + 3
                End If
            ElseIf wkE <> 0 Then
                .Pos(IntI + 1, 0, IntI + 1, 0).ColWidth = cPrintAttr.retColWidth(wkE / ColPoint, CP)
                celcunt = celcunt + 1
                IntO = IntI + 1
            End If

            ' When a leading centring column exists, header and footer cells start at column 1
            ' instead of 0, and IntO is pulled back by one.
            If wkE = 0 Then
                IntWk0 = 0
            Else
                IntWk0 = 1
                IntO = IntO - 1
            End If

            ' IntJ is the running row index and wkk counts the rows laid out; both are handed on
            ' to SetExcelVar at the end.
            IntJ = 0
            wkk = 0
            ' The header uses row 0 for its height without HPV and row 1 for HPV plus any top
            ' centring margin. Margins over 10 are truncated to whole row units with Int.
            If HFlag Then
                If PicTopMargin = 0 Then
                    .Pos(0, 0, 0, 0).RowHeight = (HeadH - HPV) / RowPoint
                    .Pos(0, 1, 0, 1).RowHeight = HPV / RowPoint
                Else
                    .Pos(0, 0, 0, 0).RowHeight = (HeadH - HPV) / RowPoint
                    If PicTopMargin > 10 Then
                        .Pos(0, 1, 0, 1).RowHeight = Int((PicTopMargin + HPV) / RowPoint)
                    Else
                        .Pos(0, 1, 0, 1).RowHeight = (PicTopMargin + HPV) / RowPoint
                    End If
                End If
                cPrintAttr.SetHeaderAttrEx(CP, PageNum, IntWk0, 0, IntO, 0)
                IntJ = 2
                wkk = 2
            ElseIf PicTopMargin <> 0 Then
                If PicTopMargin > 10 Then
                    .Pos(0, 0, 0, 0).RowHeight = Int(PicTopMargin / RowPoint)
                Else
                    .Pos(0, 0, 0, 0).RowHeight = PicTopMargin / RowPoint
                End If
                IntJ = 1
                wkk = 1
            Else
                IntJ = 0
                wkk = 0
            End If

            ' CommentFontH is the height of one comment line row. It is 15 except for Excel save
            ' in separate-comment mode, where it is derived from the page's comment font.
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then

                If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType() = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then
                    CommentFontH = 15.0
                Else
                    CommentFontH = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(PageNum, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                End If

            Else
                CommentFontH = 15.0

            End If

            ' Each grid row except the last gets title rows, as many comment rows of CommentFontH
            ' as fit, a remainder row IntM and a gap row of tatemod. For example, if
            ' (emPicH-TitleH)/RowPoint were 53.8 with CommentFontH 15, CmRowNum would be 3 and
            ' IntM Int(53.8-45) = 8.
            For IntK = 0 To TateNum - 2
                If TFlag Then
                    If CmFlag Then
                        .Pos(0, IntJ, 0, IntJ).RowHeight = (TitleH - TCV) / RowPoint
                        .Pos(0, IntJ + 1, 0, IntJ + 1).RowHeight = TCV / RowPoint
                        CmRowNum = CInt(Int((emPicH - TitleH) / (CommentFontH * RowPoint)))
                        If CmRowNum < 0 Then
                            CmRowNum = 0
                        End If
                        For IntS = 1 To CmRowNum
                            .Pos(0, IntJ + IntS + 1, 0, IntJ + IntS + 1).RowHeight = CommentFontH
                        Next
                        IntM = CInt(Int((emPicH - TitleH) / RowPoint - CommentFontH * CmRowNum))
                        If IntM > 0 Then
                            .Pos(0, IntJ + CmRowNum + 2, 0, IntJ + CmRowNum + 2).RowHeight = IntM
                            .Pos(0, IntJ + CmRowNum + 3, 0, IntJ + CmRowNum + 3).RowHeight = tatemod / RowPoint
                            IntJ = IntJ + CmRowNum + 4
                            wkk = wkk + CmRowNum + 4
                        Else
                            .Pos(0, IntJ + CmRowNum + 2, 0, IntJ + CmRowNum + 2).RowHeight = tatemod / RowPoint
                            IntJ = IntJ + CmRowNum + 3
                            wkk = wkk + CmRowNum + 3
                            CmRowNum = CmRowNum - 1
                        End If
                        CmH = emPicH - TitleH
                    Else
                        ' With a title but no comment, TCV has no row of its own and its height
                        ' goes to the comment-line rows.
                        .Pos(0, IntJ, 0, IntJ).RowHeight = (TitleH - TCV) / RowPoint
                        CmRowNum = CInt(Int((emPicH - TitleH + TCV) / (CommentFontH * RowPoint)))
                        If CmRowNum < 0 Then
                            CmRowNum = 0
                        End If
                        For IntS = 1 To CmRowNum
                            .Pos(0, IntJ + IntS, 0, IntJ + IntS).RowHeight = CommentFontH
                        Next
                        IntM = CInt(Int((emPicH - TitleH + TCV) / RowPoint - CommentFontH * CmRowNum))
                        If IntM > 0 Then
                            .Pos(0, IntJ + CmRowNum + 1, 0, IntJ + CmRowNum + 1).RowHeight = IntM
                            .Pos(0, IntJ + CmRowNum + 2, 0, IntJ + CmRowNum + 2).RowHeight = tatemod / RowPoint
                            IntJ = IntJ + CmRowNum + 3
                            wkk = wkk + CmRowNum + 3
                        Else
                            .Pos(0, IntJ + CmRowNum + 1, 0, IntJ + CmRowNum + 1).RowHeight = tatemod / RowPoint
                            IntJ = IntJ + CmRowNum + 2
                            wkk = wkk + CmRowNum + 2
                            CmRowNum = CmRowNum - 1
                        End If
                    End If
                Else
                    ' Without a title, the whole picture height is filled by comment-line rows, a
                    ' remainder row and the gap row.
                    CmRowNum = CInt(Int(emPicH / (CommentFontH * RowPoint)))
                    For IntS = 1 To CmRowNum
                        .Pos(0, IntJ + IntS - 1, 0, IntJ + IntS - 1).RowHeight = CommentFontH
                    Next
                    IntM = CInt(Int(emPicH / RowPoint - CommentFontH * CmRowNum))
                    If IntM > 0 Then
                        .Pos(0, IntJ + CmRowNum, 0, IntJ + CmRowNum).RowHeight = IntM
                        .Pos(0, IntJ + CmRowNum + 1, 0, IntJ + CmRowNum + 1).RowHeight = tatemod / RowPoint
                        IntJ = IntJ + CmRowNum + 2
                        wkk = wkk + CmRowNum + 2
                    Else
                        .Pos(0, IntJ + CmRowNum, 0, IntJ + CmRowNum).RowHeight = tatemod / RowPoint
                        IntJ = IntJ + CmRowNum + 1
                        wkk = wkk + CmRowNum + 1
                        CmRowNum = CmRowNum - 1
                    End If
                    CmH = emPicH
                End If
            Next

            ' The last grid row repeats the same pattern without a gap row and puts a space into
            ' one of its rows. IntL records the last row of the picture area, and the footer rows
            ' are placed right after it.
            If TFlag Then
                If CmFlag Then
                    .Pos(0, IntJ, 0, IntJ).RowHeight = (TitleH - TCV) / RowPoint
                    .Pos(0, IntJ + 1, 0, IntJ + 1).RowHeight = TCV / RowPoint
                    CmRowNum = CInt(Int((emPicH - TitleH) / (CommentFontH * RowPoint)))
                    If CmRowNum < 0 Then
                        CmRowNum = 0
                    End If
                    For IntS = 1 To CmRowNum
                        .Pos(0, IntJ + IntS + 1, 0, IntJ + IntS + 1).RowHeight = CommentFontH
                    Next
                    IntM = CInt(Int((emPicH - TitleH) / RowPoint - CommentFontH * CmRowNum))
                    If IntM > 0 Then
                        .Pos(0, IntJ + CmRowNum + 2, 0, IntJ + CmRowNum + 2).RowHeight = IntM
                        .Pos(0, IntJ + 2, 0, IntJ + 2).Value = Space(1)
                        IntL = IntJ + CmRowNum + 2
                        IntJ = IntJ + CmRowNum + 3
                        wkk = wkk + CmRowNum + 3
                    Else
                        .Pos(0, IntJ + 2, 0, IntJ + 2).Value = Space(1)
                        IntL = IntJ + CmRowNum + 1
                        IntJ = IntJ + CmRowNum + 2
                        wkk = wkk + CmRowNum + 2
                        CmRowNum = CmRowNum - 1
                    End If
                    CmH = emPicH - TitleH
                Else
                    .Pos(0, IntJ, 0, IntJ).RowHeight = (TitleH - TCV) / RowPoint
                    CmRowNum = CInt(Int((emPicH - TitleH + TCV) / (CommentFontH * RowPoint)))
                    For IntS = 1 To CmRowNum
                        .Pos(0, IntJ + IntS, 0, IntJ + IntS).RowHeight = CommentFontH
                    Next
                    IntM = CInt(Int((emPicH - TitleH + TCV) / RowPoint - CommentFontH * CmRowNum))
                    If IntM > 0 Then
                        .Pos(0, IntJ + CmRowNum + 1, 0, IntJ + CmRowNum + 1).RowHeight = IntM
                        .Pos(0, IntJ + 2, 0, IntJ + 2).Value = Space(1)
                        IntL = IntJ + CmRowNum + 1
                        IntJ = IntJ + CmRowNum + 2
                        wkk = wkk + CmRowNum + 2
                    Else
                        .Pos(0, IntJ + 2, 0, IntJ + 2).Value = Space(1)
                        IntL = IntJ + CmRowNum
                        IntJ = IntJ + CmRowNum + 1
                        wkk = wkk + CmRowNum + 1
                        CmRowNum = CmRowNum - 1
                    End If
                End If
            Else
                CmRowNum = CInt(Int(emPicH / (CommentFontH * RowPoint)))
                For IntS = 1 To CmRowNum
                    .Pos(0, IntJ + IntS - 1, 0, IntJ + IntS - 1).RowHeight = CommentFontH
                Next
                IntM = CInt(Int((emPicH - TitleH) / RowPoint - CommentFontH * CmRowNum))
                If IntM > 0 Then
                    .Pos(0, IntJ + CmRowNum, 0, IntJ + CmRowNum).RowHeight = IntM
                    .Pos(0, IntJ + 2, 0, IntJ + 2).Value = Space(1)
                    IntL = IntJ + CmRowNum
                    IntJ = IntJ + CmRowNum + 1
                    wkk = wkk + CmRowNum + 1
                Else
                    .Pos(0, IntJ + 2, 0, IntJ + 2).Value = Space(1)
                    IntL = IntJ + CmRowNum - 1
                    IntJ = IntJ + CmRowNum
                    wkk = wkk + CmRowNum
                    CmRowNum = CmRowNum - 1
                End If
                CmH = emPicH - TitleH
            End If

            ' With a footer and no vertical centring, the row above the footer takes the leftover
            ' height wkP when that is at least FPV, so the page is filled. Otherwise it takes FPV,
            ' and the footer text row follows.
            If FtFlag Then
                If PicTopMargin = 0 Then
                    wkP = paperH - wkUmargin - wkDmargin - HeadH - (FootH - FooterSpace - FPV) - TateNum * (emPicH + tatemod) + tatemod
                    wkQ = FPV
                    If FPV <= wkP Then
                        wkQ = wkP
                    End If
                    .Pos(0, IntL + 1, 0, IntL + 1).RowHeight = wkQ / RowPoint
                    .Pos(0, IntL + 2, 0, IntL + 2).RowHeight = (FootH - FooterSpace - FPV) / RowPoint
                Else
                    If PicTopMargin > 10 Then
                        .Pos(0, IntL + 1, 0, IntL + 1).RowHeight = Int((PicTopMargin + FPV) / RowPoint)
                    Else
                        .Pos(0, IntL + 1, 0, IntL + 1).RowHeight = (PicTopMargin + FPV) / RowPoint
                    End If
                    .Pos(0, IntL + 2, 0, IntL + 2).RowHeight = (FootH - FooterSpace - FPV) / RowPoint
                End If
                cPrintAttr.SetFooterAttrEx(CP, PageNum, IntWk0, IntL + 2, IntO, IntL + 2)
                .Pos(IntWk0, IntL + 2, IntWk0, IntL + 2).Value = Space(1)
                wkk = wkk + 2
            ElseIf PicTopMargin <> 0 Then
                If PicTopMargin > 10 Then
                    .Pos(0, IntL + 1, 0, IntL + 1).RowHeight = Int((PicTopMargin + FooterSpace) / RowPoint)
                Else
                    .Pos(0, IntL + 1, 0, IntL + 1).RowHeight = (PicTopMargin + FooterSpace) / RowPoint
                End If
                .Pos(0, IntL + 1, 0, IntL + 1).Value = Space(1)
                wkk = wkk + 1
            Else
                .Pos(0, IntL + 1, 0, IntL + 1).RowHeight = FooterSpace / RowPoint
                .Pos(0, IntL + 1, 0, IntL + 1).Value = Space(1)
                wkk = wkk + 1
            End If

            ' Placement restarts at the first picture row (after the header rows, the top margin
            ' row, or row 0). The base column is 2, or 3 with a leading centring column, and the
            ' calls below subtract 2 to reach the picture column.
            If HFlag Then
                If wkE = 0 Then
                    IntJ = 2
                    IntI = 2
                Else
                    IntJ = 2
                    IntI = 3
                End If
            Else
                If PicTopMargin = 0 Then
                    IntJ = 0
                Else
                    IntJ = 1
                End If
                If wkE = 0 Then
                    IntI = 2
                Else
                    IntI = 3
                End If
            End If

            ' TitleTop remembers the first picture row so each grid column restarts from it.
            TitleTop = IntJ

            ' Cells are placed column by column. The title goes at IntJ, then the picture frame
            ' spans the block of rows and the comment area takes the comment rows. IntJ advances
            ' by the same row counts used when the heights were set, so each block lands on its
            ' rows.
            For IntK = 0 To YokoNum - 1
                For IntN = 0 To TateNum - 1
                    If TFlag Then
                        cPrintAttr.SetTitleAttrEx(CP, PageNum, IntI + PicBox1coloum, IntJ)
                        If CmFlag Then
                            IntJ = IntJ + 2
                            cPrintAttr.SetPicBoxLine(CP, PageNum, IntI + PicBox1rec - 2, IntJ - 2, IntI + PicBox1rec - 2, IntJ + CmRowNum)
                            cPrintAttr.SetCommentAttr1Ex(CP, PageNum, IntI + PicBox1coloum, IntJ, IntI + PicBox1coloum, IntJ + CmRowNum, TCW, CmH)
                            IntJ = IntJ + CmRowNum + 2
                        Else
                            cPrintAttr.SetPicBoxLine(CP, PageNum, IntI + PicBox1rec - 2, IntJ, IntI + PicBox1rec - 2, IntJ + CmRowNum + 1)
                            IntJ = IntJ + CmRowNum + 3
                        End If
                    ElseIf CmFlag Then
                        cPrintAttr.SetPicBoxLine(CP, PageNum, IntI + PicBox1rec - 2, IntJ, IntI + PicBox1rec - 2, IntJ + CmRowNum)
                        cPrintAttr.SetCommentAttr1Ex(CP, PageNum, IntI + PicBox1coloum, IntJ, IntI + PicBox1coloum, IntJ + CmRowNum, TCW, CmH)
                        IntJ = IntJ + CmRowNum + 2
                    Else
                        cPrintAttr.SetPicBoxLine(CP, PageNum, IntI + PicBox1rec - 2, IntJ, IntI + PicBox1rec - 2, IntJ + CmRowNum)
                        IntJ = IntJ + CmRowNum + 2
                    End If
                Next

                If IntK = YokoNum Then
                    Exit For
                End If

                ' The column step of 4 with text or 2 without must match how far the width loop
                ' above advanced IntI for each grid column.
                If TFlag Or CmFlag Then
                    IntI = IntI + 4
                Else
                    IntI = IntI + 2
                End If
                IntJ = TitleTop
            Next

            ' CmRowNum here is the value from the last grid row's block, and wkk and celcunt are
            ' the final row and column counts for this page.
            SetExcelVar(Index, nNo, CmRowNum, celcunt, wkk, PicTopMargin, wkE)

        End With

    End Sub


End Module
