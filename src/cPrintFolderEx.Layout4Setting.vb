' Lays out one album page on cPrinterSetting.PrintPreviewForm.XlsxReport1. It reads the page's
' flags and sizes, fits one picture size to the paper, sets column widths and row heights, and
' then attaches header, footer, margin, picture-box, title and comment attributes to the cells.
' The work runs in three passes: columns across mYoko+1 side-by-side panels, rows down mTate+1
' stacked panels, and a placement pass that walks the same grid again. The passes share ColS/ColE,
' rowF, HP and CommentH. The placement pass must step its row and column counters exactly as the
' row and column passes did, or attributes land on the wrong cells. Results leave through the
' ByRef arguments, through values held outside the procedure such as emPicW, tmL, ColFactor and
' the Preview fields, and through SetExcelVar.
Partial Module cPrintFolderEx

    ''' <summary>
    ''' Index and SheetNo are only passed on to SetExcelVar. CP switches between normal output and
    ''' Excel save. On return, TCW holds the picture width, CmH the comment height and TmH the bare
    ''' title height. HFW holds the width of all picture columns plus the gaps counted between them.
    ''' </summary>
    Private Sub Layout4SettingFor袋とじ(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal SheetNo As Integer, _
                                         ByVal PageNum As Integer, ByRef TCW As Single, ByRef CmH As Single, ByRef TmH As Single, ByRef HFW As Single)

        Dim Fv, Hv As Integer
        Dim j, m As Integer
        Dim ColPic() As Integer = New Integer(1) {}
        Dim ColTC() As Integer = New Integer(1) {}
        Dim mFmargin, mHmargin As Single
        Dim picHByH As Single
        Dim picHByW As Single
        Dim n, r1, p, q, r, s, t As Integer
        Dim PTH As Single
        Dim PTW As Single
        Dim mMarginB, mMarginL As Integer
        Dim mOuterW As Single
        Dim footSpace As Single
        Dim footRowH As Single
        Dim mMamezuW As Single
        Dim PCV As Single
        Dim PPH As Single
        Dim PPV As Single
        Dim mMarginR As Integer
        Dim mColStart, mRowStart As Integer
        ' TCV is read before the flags because the title-only case below resets it to 0, and that
        ' reset changes TCH too.
        Dim TCV As Single = cPageAttribute.GetTCV(PageNum)
        Dim TCH As Single
        Dim mOuterH As Single
        Dim mMarginT As Integer
        Dim MFlagTY As Integer
        Dim TR As Integer
        Dim CommentH As Integer
        Dim MFlagComment, MFlagFooter, MFlagHeader As Boolean
        Dim mFlagSelectedPaper As Integer
        Dim MFlagTitle As Boolean
        Dim mColGap, mRowGap As Single
        Dim HP As Integer
        Dim TateNum, YokoNum As Integer
        Dim mColCount, mRowCount As Integer
        Dim mBottom As Integer
        Dim picWByH, picWByW As Single
        Dim Col_LeftPage, Col_UpPage As Single
        ' TSR is a fixed strip height. It is taken off tmU and tmD in the margin call and laid
        ' back as separate strip rows at the top, at the bottom and between stacked panels, so
        ' those rows can carry margin attributes.
        Dim TSR As Integer = 5

        MFlagHeader = cPageAttribute.GetFlagHeader(PageNum)
        MFlagTitle = cPageAttribute.GetFlagTitle(PageNum)
        MFlagComment = cPageAttribute.GetFlagComment(PageNum)
        MFlagFooter = cPageAttribute.GetFlagFooter(PageNum)

        TateNum = cPageAttribute.GetTateNum(PageNum)
        YokoNum = cPageAttribute.GetYokoNum(PageNum)

        Hv = cPageAttribute.GetHPV(PageNum)
        Fv = cPageAttribute.GetFPV(PageNum)

        MFlagTY = cPageAttribute.GetFlagTY(PageNum)

        ' The paper size depends on the orientation flag MFlagTY as well as the global paper size,
        ' so the same page size can give different paperW and paperH values.
        GetAlbumFolderPaperSizeEx(cPublicVar.m_FlagPaperSize, MFlagTY, paperW, paperH, True)
        SetExcelSavePaperH(paperH, CP)
        SetColPicColTCFor袋とじ(PageNum, ColPic, ColTC)

        ' mHmargin is the whole header allowance. The row pass later splits it into two rows: the
        ' header itself (mHmargin - Hv) and the Hv spacing row.
        If MFlagHeader Then
            mHmargin = cPageAttribute.GetHeadH(PageNum) + Hv
        Else
            mHmargin = 0
        End If

        ' mBottom is 1 only when there is no footer. That unit is reserved in every height sum and
        ' becomes the closing row of the panel.
        If MFlagFooter Then
            mFmargin = cPageAttribute.GetFootH(PageNum) + Fv
            mBottom = 0
        Else
            mFmargin = 0
            mBottom = 1
        End If

        PPH = cPageAttribute.GetPPH(PageNum)
        PPV = cPageAttribute.GetPPV(PageNum)

        mFlagSelectedPaper = tmPageInfo(PageNum).tmFlagSelectedPaper
        SetVBReportExcel2007FolderMargin(mFlagSelectedPaper, mMarginL, mMarginR, mMarginT, mMarginB)

        ' Top and bottom margins are kept at 7 or more, so the TSR-reduced margin passed to the
        ' report (tmU - TSR) stays at 2 or more.
        If mMarginT < 7 Then
            mMarginT = 7
        End If

        If mMarginB < 7 Then
            mMarginB = 7
        End If

        ' In normal output, MFlagTY 0 gives two panels side by side (mYoko 1) and MFlagTY 1 gives
        ' two stacked panels (mTate 1). In page-roll Excel save, the smaller side margin becomes
        ' the report margin. The difference between the two margins is then laid as a leading
        ' column or row further down.
        If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) Or (m_FlagPageRollExcelSave = False) Then

            If MFlagTY = 0 Then

                tmL = mMarginL
                tmR = mMarginL
                tmU = mMarginT
                tmD = mMarginB

                mTate = 0
                mYoko = 1
            Else

                tmL = mMarginL
                tmR = mMarginR
                tmU = mMarginT
                tmD = mMarginT
                mTate = 1
                mYoko = 0
            End If

        Else

            If MFlagTY = 0 Then

                If mMarginL >= mMarginR Then
                    tmL = mMarginR
                Else
                    tmL = mMarginL
                End If
                tmR = 0
                tmU = mMarginT
                tmD = mMarginB

                mTate = 0
                mYoko = 1
            Else

                If mMarginT >= mMarginB Then
                    tmU = mMarginB
                Else
                    tmU = mMarginT
                End If
                tmD = TSR
                tmL = mMarginL
                tmR = mMarginR
                mTate = 1
                mYoko = 0
            End If

        End If

        '袋とじアルバム
        If MFlagTitle = True Then
            ' TCH includes the TCV spacing under the title, and TmH returns the title height
            ' without it. With title 8 and TCV 2, TCH is 10 and TmH is 8.
            TCH = cPageAttribute.GetTitleH(PageNum) + TCV
            TmH = TCH - TCV
        Else
            TCH = 0
            TmH = 0
        End If

        PTW = cPageAttribute.GetCommentMaxW(PageNum)
        If MFlagComment = True Then
            PTH = cPageAttribute.GetCommentH(PageNum)
        Else
            PTH = 0
        End If

        ' With a title but no comment there is no spacing below the title. TCH drops back to the
        ' bare title height (10 becomes 8) and TCV becomes 0 for the rest of the layout.
        If MFlagComment = False And MFlagTitle = True Then

            TCH = TCH - TCV
            TCV = 0

        End If

        ' The PCV gap between picture and text only exists when there is a title or comment block
        ' under the picture.
        If MFlagTitle = False And MFlagComment = False Then
            PCV = 0
        Else
            PCV = cPageAttribute.GetPCV(PageNum)
        End If

        ' Picture height available per row once gaps, title/comment blocks, margins, header,
        ' footer and mBottom are removed. With paperH 297, TateNum 2, PPV 10, TCH+PTH+PCV 20, top
        ' and bottom margins 10 and mBottom 1: (297-10-40-20-1)/2 = 113.
        picHByH = (paperH - (TateNum - 1) * PPV - TateNum * (TCH + PTH + PCV) - mMarginT - mMarginB - mHmargin - _
                  mFmargin - mBottom) / TateNum
        ' picWByH is the width that height picHByH implies at nRatio, and picHByW is the height that width
        ' picWByW implies. The smaller fit wins. With picHByH 113, ratio 1.5 and picWByW 90: picWByH
        ' 169.5 exceeds 90, so the picture is width-bound at 90 by 60.
        picWByH = picHByH * cPageAttribute.GetnRatio(PageNum)

        ' Width per picture column after margins and gaps. Paper 210 wide, margins 10 and 10,
        ' YokoNum 2 and PPH 10 give (210-20-10)/2 = 90.
        picWByW = (paperW - mMarginL - mMarginR - (YokoNum - 1) * PPH) / YokoNum
        picHByW = picWByW / cPageAttribute.GetnRatio(PageNum)

        If picWByH <= picWByW Then
            emPicW = picWByH
            emPicH = picHByH
        Else
            emPicW = picWByW
            emPicH = picHByW
        End If

        ' Col_UpPage is the leftover height per row gap once the fitted picture and its text block
        ' are placed. It is only defined for two or more rows, since it divides by TateNum - 1.
        ' With paperH 297, emPicH 60, block 20 and 41 used by margins, header, footer and mBottom:
        ' 297 - 160 - 41 = 96.
        If TateNum > 1 Then
            Col_UpPage = (paperH - TateNum * (emPicH + TCH + PTH + PCV) - mHmargin - mFmargin - mBottom - mMarginT - mMarginB) / (TateNum - 1)
        End If

        If YokoNum > 1 Then
            Col_LeftPage = (paperW - mMarginL - mMarginR - YokoNum * emPicW) / (YokoNum - 1)
        End If

        ' A single column is centred, and mOuterW is the space on each side. Paper 210, margins
        ' totalling 20 and emPicW 90 give (210-20-90)/2 = 50.
        If YokoNum = 1 Then
            mOuterW = (paperW - mMarginL - mMarginR - emPicW) / 2
        Else
            mOuterW = 0
        End If

        ' A single row is centred vertically in the same way. mOuterH is the space above and below
        ' the picture with its text block.
        If TateNum = 1 Then
            mOuterH = (paperH - TCH - PTH - PCV - mMarginT - mMarginB - mHmargin - mFmargin - mBottom - emPicH) / 2
        Else
            mOuterH = 0
        End If

        If TateNum = 1 Then
            mRowGap = 0
        Else

            ' With two rows and more leftover than twice PPV, only half the leftover goes between
            ' the rows. The rest is split above and below. Leftover 40 with PPV 10 gives a row
            ' gap of 20 and outer rows of 10 each.
            If TateNum = 2 And Col_UpPage > PPV * 2 Then
                mRowGap = Col_UpPage / 2
                mOuterH = (paperH - TateNum * (emPicH + TCH + PTH + PCV) - mRowGap * (TateNum - 1) - mHmargin - mFmargin - mBottom - mMarginT - mMarginB) / 2
            Else
                mRowGap = Col_UpPage
            End If

            ' A tight fit can leave a negative leftover, so the row gap is floored at 0.
            If mRowGap < 0 Then
                mRowGap = 0
            End If

        End If

        If YokoNum = 1 Then
            mColGap = 0
        Else
            ' Same rule as for rows. With two columns and a leftover above twice PPH, half the
            ' leftover goes between the columns and the rest is split into outer columns on both
            ' sides.
            If YokoNum = 2 And Col_LeftPage > PPH * 2 Then
                mColGap = Col_LeftPage / 2
                mOuterW = (cPrintAttr.GetAlbumFolderPaperWidth(m_FlagPaperSize, MFlagTY) - mMarginL - mMarginR - YokoNum * emPicW - _
                        mColGap * (YokoNum - 1)) / 2
            Else
                mColGap = Col_LeftPage
            End If

            If mColGap < 0 Then
                mColGap = 0
            End If
        End If

        ' ColFactor and RowFactor are set only for non-Excel output. Each takes the larger of its
        ' two values when the matching gap (column gap, PCV or row gap) is above 1.
        If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) Then
            If YokoNum > 1 Then
                If mColGap > 1 Then
                    ColFactor = 1.974
                Else
                    ColFactor = 1.972
                End If
            Else
                ColFactor = 1.974
            End If

            If MFlagTitle Or MFlagComment Then
                If PCV > 1 Then
                    RowFactor = 0.325
                Else
                    RowFactor = 0.324
                End If
            Else

                If mRowGap > 1 Then
                    RowFactor = 0.325
                Else
                    RowFactor = 0.324
                End If
            End If
        End If

        ' Gaps under 3 are not laid out as real space. The gap column gets a fixed narrow width of
        ' 0.2, or 0.1 for gaps of 1 or less, and mColGap becomes 0 so HFW leaves it out. mMamezuW
        ' is already in column units, which is why the gap-column loop passes it to retColWidth
        ' without dividing by ColPoint.
        If mColGap < 3 Then

            If mColGap <= 1 Then
                mMamezuW = 0.1
            Else
                mMamezuW = 0.2
            End If

            mColGap = 0
        Else
            mMamezuW = mColGap / ColPoint
        End If

        ' With emPicW 90, YokoNum 2 and mColGap 10, HFW = 180 + 10 = 190.
        HFW = emPicW * YokoNum + mColGap * (YokoNum - 1)

        PreviewPicWidth = emPicW
        PreviewPicHeight = emPicH
        PreviewPicWidthPoint = retColWidth(emPicW / ColPoint, CP)

        PreviewMamezuWidth = emPicW
        PreviewMamezuWidthPoint = retColWidth(emPicW / ColPoint, CP)

        Dim mPrintRowsH As Single

        With cPrinterSetting.PrintPreviewForm.XlsxReport1

            SetVBReportExcelFolderPaperSize(m_FlagPaperSize, MFlagTY)
            ' The report margins leave out TSR because a TSR-high strip row is added inside the
            ' grid at the top and at the bottom.
            .Page.Attr.Margin(tmL, tmR, tmU - TSR, tmD - TSR)
            .Option.ScaleMode = 1

            mColStart = 0
            If MFlagTY = 0 Then
                If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageRollExcelSave = True) Then
                    ' In page-roll save the report's left margin is the smaller side margin, and
                    ' this leading column adds the difference. With L 15 and R 10, tmL is 10 and
                    ' the column is 5 wide.
                    .Get_Pos(mColStart, 0, mColStart, 0).ColWidth = Math.Abs(mMarginL - mMarginR) / ColPoint
                    mColStart = 1
                End If
            End If

            j = mColStart
            mColCount = mColStart

            ' For each side-by-side panel the columns run: optional outer column, then picture,
            ' gap, picture … picture, then optional outer column. ColS and ColE record the first
            ' and last picture column. With YokoNum 2, no outer columns and a start of 0, the
            ' columns are 0 picture, 1 gap, 2 picture, so ColS is 0 and ColE is 2.
            For s = 0 To mYoko

                If mOuterW <> 0 Then
                    .Get_Pos(j, 0, j, 0).ColWidth = retColWidth(mOuterW / ColPoint, CP)
                    j = j + 1
                    mColCount = mColCount + 1
                End If

                ColS(s) = j

                For n = 0 To YokoNum - 2
                    .Get_Pos(j, 0, j, 0).ColWidth = retColWidth(emPicW / ColPoint, CP)
                    .Get_Pos(j + 1, 0, j + 1, 0).ColWidth = retColWidth(mMamezuW, CP)
                    j = j + 2
                    mColCount = mColCount + 2
                Next

                .Get_Pos(j, 0, j, 0).ColWidth = retColWidth(emPicW / ColPoint, CP)
                j = j + 1
                mColCount = mColCount + 1

                ColE(s) = j - 1

                If mOuterW <> 0 Then
                    .Get_Pos(j, 0, j, 0).ColWidth = retColWidth(mOuterW / ColPoint, CP)
                    j = j + 1
                    mColCount = mColCount + 1
                End If

                '右頁
                If ((CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) Or (m_FlagPageRollExcelSave = False)) AndAlso (s = 0 And mYoko = 1) Then
                    ' In normal output two columns of width mMarginR separate the left panel from
                    ' the right one. The placement pass skips them when it moves to the right
                    ' panel.
                    .get_Pos(j, 0, j, 0).ColWidth = retColWidth(mMarginR / ColPoint, CP)
                    .get_Pos(j + 1, 0, j + 1, 0).ColWidth = retColWidth(mMarginR / ColPoint, CP)
                    j = j + 2
                    mColCount = mColCount + 2
                End If

            Next s

            ' With one panel across, entry 1 mirrors entry 0. The stacked-panel margin rows index
            ' ColS(s) by the vertical panel number, so they find the same columns.
            If mYoko = 0 Then
                ColS(1) = ColS(0)
                ColE(1) = ColE(0)
            End If

            m = 0
            mRowStart = 0

            ' In page-roll save with stacked panels, a leading row holds the difference between
            ' the top and bottom margins, mirroring the leading column of the side-by-side case.
            If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageRollExcelSave = True) Then
                If MFlagTY = 1 Then
                    .Get_Pos(0, m, 0, m).RowHeight = Math.Abs(mMarginT - mMarginB) / 0.325
                    SetUpperMarginAttr(0, m, mColCount - 1, m, 0)
                    m = m + 1
                    mRowStart = mRowStart + 1
                End If
            End If
            ' Top TSR strip. Its attribute range is widened by one column on each side when outer
            ' columns exist, so it covers them too.
            .Get_Pos(0, m, 0, m).RowHeight = TSR / 0.325
            For r = 0 To mYoko

                If mOuterW <> 0 Then
                    SetUpperMarginAttr(ColS(r) - 1, m, ColE(r) + 1, m, r)
                Else
                    SetUpperMarginAttr(ColS(r), m, ColE(r), m, r)
                End If

            Next r
            m = m + 1
            mRowStart = mRowStart + 1

            ' mRowStart is the first row after the leading rows. The placement pass restarts from
            ' it.
            m = mRowStart
            mRowCount = mRowStart

            For s = 0 To mTate

                If MFlagHeader = True Then

                    ' The header takes two rows: the header height and the Hv spacing. When the
                    ' page is centred vertically, mOuterH is added to the spacing row. Above 10
                    ' the height is truncated with Int.
                    If mOuterH = 0 Then
                        .Get_Pos(0, m, 0, m).RowHeight = (mHmargin - Hv) / 0.325
                        .get_Pos(0, m + 1, 0, m + 1).RowHeight = Hv / 0.325
                        r1 = m
                    Else
                        .Get_Pos(0, m, 0, m).RowHeight = (mHmargin - Hv) / 0.325
                        If mOuterH > 10 Then
                            .get_Pos(0, m + 1, 0, m + 1).RowHeight = Int((mOuterH + Hv) / 0.325)
                        Else
                            .get_Pos(0, m + 1, 0, m + 1).RowHeight = (mOuterH + Hv) / 0.325
                        End If

                        r1 = m
                    End If

                    RowH(s) = m

                    For r = 0 To mYoko
                        SetHeaderAttrEx(CP, PageNum, ColS(r), r1, ColE(r), r1)
                    Next r

                    m = m + 2
                    mRowCount = mRowCount + 2

                Else

                    ' Without a header, only a centred page gets a leading outer row. Otherwise no
                    ' row is added.
                    If mOuterH <> 0 Then
                        If mOuterH > 10 Then
                            .Get_Pos(0, m, 0, m).RowHeight = Int(mOuterH / 0.325)
                        Else
                            .Get_Pos(0, m, 0, m).RowHeight = mOuterH / 0.325
                        End If
                        m = m + 1
                        mRowCount = mRowCount + 1
                    Else
                        m = m
                        mRowCount = mRowCount
                    End If

                End If

                'EXCELのコメント仕様を「全体」「各頁」で切り替える。
                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                    If GetExcelSaveCommentType() = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then
                        mPrintRowsH = 15
                    Else
                        mPrintRowsH = GetCommentLineHeightByFontNameAndFontSize(PageNum, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                    End If

                Else
                    mPrintRowsH = 15
                End If

                ' Every picture in the column except the last is sliced into HP full rows plus a
                ' remainder row p. With emPicH 60 and unit 15: HP = Int(60/4.875) = 12 and p =
                ' Int(184.6 - 180) = 4, so the picture takes 13 rows.
                For n = 0 To TateNum - 2

                    HP = Int(emPicH / (mPrintRowsH * 0.325))

                    For r = 1 To HP
                        .get_Pos(0, m + r - 1, 0, m + r - 1).RowHeight = mPrintRowsH
                    Next

                    p = Int(emPicH / 0.325 - mPrintRowsH * HP)
                    If p > 0 Then
                        .get_Pos(0, m + HP, 0, m + HP).RowHeight = p
                        m = m + HP + 1
                        mRowCount = mRowCount + HP + 1
                    Else
                        m = m + HP
                        mRowCount = mRowCount + HP
                        ' With no remainder row, HP drops by one so that it is always the offset
                        ' of the last picture row from the first. SetPicBoxLine relies on this
                        ' when it spans m to m+HP.
                        HP = HP - 1
                    End If

                    ' Below the picture come the PCV gap row, the title row (TCH - TCV), the TCV
                    ' spacing row and the comment rows. The comment rows are sliced like the
                    ' picture, and CommentH ends as the offset of the last comment row.
                    If MFlagTitle = True Then

                        If MFlagComment = True Then

                            .Get_Pos(0, m, 0, m).RowHeight = PCV / 0.325
                            .get_Pos(0, m + 1, 0, m + 1).RowHeight = (TCH - TCV) / 0.325
                            .get_Pos(0, m + 2, 0, m + 2).RowHeight = TCV / 0.325

                            CommentH = Int(PTH / (mPrintRowsH * 0.325))
                            For r = 1 To CommentH
                                .get_Pos(0, m + r + 2, 0, m + r + 2).RowHeight = mPrintRowsH
                            Next
                            p = Int(PTH / 0.325 - mPrintRowsH * CommentH)
                            If p > 0 Then
                                .get_Pos(0, m + CommentH + 3, 0, m + CommentH + 3).RowHeight = p
                                m = m + CommentH + 4
                                mRowCount = mRowCount + CommentH + 4
                            Else
                                m = m + CommentH + 3
                                mRowCount = mRowCount + CommentH + 3
                                CommentH = CommentH - 1
                            End If

                        Else
                            '袋とじ下段白抜け部分
                            .get_Pos(0, m, 0, m).RowHeight = PCV / 0.325
                            ' TCV is 0 in this branch, so TCH here is the bare title height.
                            .get_Pos(0, m + 1, 0, m + 1).RowHeight = TCH / 0.325
                            m = m + 2
                            mRowCount = mRowCount + 2

                        End If

                    ElseIf MFlagComment = True Then
                        .get_Pos(0, m, 0, m).RowHeight = PCV / 0.325

                        CommentH = Int(PTH / (mPrintRowsH * 0.325))
                        For r = 1 To CommentH
                            .get_Pos(0, m + r, 0, m + r).RowHeight = mPrintRowsH
                        Next
                        p = Int(PTH / 0.325 - mPrintRowsH * CommentH)
                        If p > 0 Then
                            .get_Pos(0, m + CommentH + 1, 0, m + CommentH + 1).RowHeight = p
                            m = m + CommentH + 2
                            mRowCount = mRowCount + CommentH + 2
                        Else
                            m = m + CommentH + 1
                            mRowCount = mRowCount + CommentH + 1
                            CommentH = CommentH - 1
                        End If
                    End If

                    ' One gap row follows each picture and its text block. The placement pass
                    ' counts on this single row between stacked pictures.
                    .Get_Pos(0, m, 0, m).RowHeight = mRowGap / 0.325
                    m = m + 1
                    mRowCount = mRowCount + 1

                Next

                ' The last picture in the column is sliced the same way. Here r1 also tracks the
                ' last row of the panel's content, so the footer or closing rows go directly after
                ' it.
                HP = Int(emPicH / (mPrintRowsH * 0.325))

                For r = 1 To HP
                    .get_Pos(0, m + r - 1, 0, m + r - 1).RowHeight = mPrintRowsH
                Next

                p = Int(emPicH / 0.325 - mPrintRowsH * HP)
                If p > 0 Then
                    .get_Pos(0, m + HP, 0, m + HP).RowHeight = p
                    r1 = m + HP
                    m = m + HP + 1
                    mRowCount = mRowCount + HP + 1
                Else
                    r1 = m + HP - 1
                    m = m + HP
                    mRowCount = mRowCount + HP
                    HP = HP - 1

                End If

                If MFlagTitle = True Then

                    If MFlagComment = True Then

                        .Get_Pos(0, m, 0, m).RowHeight = PCV / 0.325
                        .get_Pos(0, m + 1, 0, m + 1).RowHeight = (TCH - TCV) / 0.325
                        .get_Pos(0, m + 2, 0, m + 2).RowHeight = TCV / 0.325

                        If MFlagComment = True Then
                            CommentH = Int(PTH / (mPrintRowsH * 0.325))
                            For r = 1 To CommentH
                                .get_Pos(0, m + r + 2, 0, m + r + 2).RowHeight = mPrintRowsH
                            Next
                            p = Int(PTH / 0.325 - mPrintRowsH * CommentH)
                            If p > 0 Then
                                .get_Pos(0, m + CommentH + 3, 0, m + CommentH + 3).RowHeight = p
                                r1 = m + CommentH + 3
                                m = m + CommentH + 4
                                mRowCount = mRowCount + CommentH + 4
                            Else
                                r1 = m + CommentH + 2
                                m = m + CommentH + 3
                                mRowCount = mRowCount + CommentH + 3
                                CommentH = CommentH - 1
                            End If
                        End If

                    Else

                        ' TCV is 0 when there is no comment, so this row is the bare title and r1
                        ' points at it.
                        .Get_Pos(0, m, 0, m).RowHeight = PCV / 0.325
                        .get_Pos(0, m + 1, 0, m + 1).RowHeight = (TCH - TCV) / 0.325
                        r1 = m + 1
                        m = m + 2
                        mRowCount = mRowCount + 2

                    End If

                ElseIf MFlagComment = True Then

                    .Get_Pos(0, m, 0, m).RowHeight = PCV / 0.325

                    CommentH = Int(PTH / (mPrintRowsH * 0.325))
                    For r = 1 To CommentH
                        .get_Pos(0, m + r, 0, m + r).RowHeight = mPrintRowsH
                    Next
                    p = Int(PTH / 0.325 - mPrintRowsH * CommentH)
                    If p > 0 Then
                        .get_Pos(0, m + CommentH + 1, 0, m + CommentH + 1).RowHeight = p
                        r1 = m + CommentH + 1
                        m = m + CommentH + 2
                        mRowCount = mRowCount + CommentH + 2
                    Else
                        r1 = m + CommentH
                        m = m + CommentH + 1
                        mRowCount = mRowCount + CommentH + 1
                        CommentH = CommentH - 1
                    End If
                End If

                ' The outputs take the final picture width and comment height.
                TCW = emPicW
                CmH = PTH

                ' The footer uses two rows after r1: a spacer and the footer band. Without
                ' centring, the spacer takes whatever height is left on the page, but never less
                ' than Fv. With centring it is mOuterH + Fv.
                If MFlagFooter = True Then
                    If mOuterH = 0 Then
                        footSpace = paperH - mMarginT - mMarginB - mHmargin - (mFmargin - mBottom - Fv) - _
                               TateNum * (TCH + emPicH + PTH + PCV + mRowGap) + mRowGap
                        footRowH = Fv
                        If Fv <= footSpace Then
                            footRowH = footSpace
                        End If

                        .get_Pos(0, r1 + 1, 0, r1 + 1).RowHeight = footRowH / 0.325
                        .get_Pos(0, r1 + 2, 0, r1 + 2).RowHeight = (mFmargin - mBottom - Fv) / 0.325
                        m = r1 + 2

                    Else
                        If mOuterH > 10 Then
                            .get_Pos(0, r1 + 1, 0, r1 + 1).RowHeight = Int((mOuterH + Fv) / 0.325)
                        Else
                            .get_Pos(0, r1 + 1, 0, r1 + 1).RowHeight = (mOuterH + Fv) / 0.325
                        End If
                        .get_Pos(0, r1 + 2, 0, r1 + 2).RowHeight = (mFmargin - mBottom - Fv) / 0.325
                        m = r1 + 2
                    End If

                    ' rowF(s) records the last footer row of this panel. The placement pass uses
                    ' it to find where the lower panel starts.
                    rowF(s) = m

                    For r = 0 To mYoko
                        SetFooterAttrEx(CP, PageNum, ColS(r), r1 + 2, ColE(r), r1 + 2)
                        .Get_Pos(ColS(r), r1 + 2, ColS(r), r1 + 2).Value = Space(1)
                    Next

                    mRowCount = mRowCount + 2

                Else
                    ' Without a footer, a single closing row holds mBottom, plus mOuterH when the
                    ' page is centred.
                    If mOuterH <> 0 Then
                        If mOuterH > 10 Then
                            .get_Pos(0, r1 + 1, 0, r1 + 1).RowHeight = Int((mOuterH + mBottom) / 0.325)
                        Else
                            .get_Pos(0, r1 + 1, 0, r1 + 1).RowHeight = (mOuterH + mBottom) / 0.325
                        End If
                        m = r1 + 1
                        .get_Pos(0, r1 + 1, 0, r1 + 1).Value = Space(1)
                        mRowCount = mRowCount + 1

                    Else

                        .get_Pos(0, r1 + 1, 0, r1 + 1).RowHeight = mBottom / 0.325
                        m = r1 + 1
                        .get_Pos(0, r1 + 1, 0, r1 + 1).Value = Space(1)
                        mRowCount = mRowCount + 1

                    End If

                    rowF(s) = m

                End If


                ' Between stacked panels come a TSR lower strip, two mMarginB - TSR margin rows in
                ' normal output, and a TSR upper strip. That is 5 rows after rowF in normal output
                ' and 3 in page-roll save, the same offsets the placement pass adds.
                If s = 0 And mTate = 1 Then

                    m = m + 1
                    .Get_Pos(0, m, 0, m).RowHeight = TSR / 0.325
                    For r = 0 To mYoko
                        If mOuterW <> 0 Then
                            SetLowerMarginAttr(ColS(r) - 1, m, ColE(r) + 1, m, r)
                        Else
                            SetLowerMarginAttr(ColS(r), m, ColE(r), m, r)
                        End If

                    Next
                    m = m + 1
                    mRowCount = mRowCount + 1

                    If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) Or (m_FlagPageRollExcelSave = False) Then
                        .Get_Pos(0, m, 0, m).RowHeight = (mMarginB - TSR) / 0.325
                        If mOuterW <> 0 Then
                            SetLowerMarginAttr(ColS(s) - 1, m, ColE(s) + 1, m, s)
                        Else
                            SetLowerMarginAttr(ColS(s), m, ColE(s), m, s)
                        End If

                        .Get_Pos(0, m + 1, 0, m + 1).RowHeight = (mMarginB - TSR) / 0.325
                        If mOuterW <> 0 Then
                            SetUpperMarginAttr(ColS(s) - 1, m + 1, ColE(s) + 1, m + 1, s)
                        Else
                            SetUpperMarginAttr(ColS(s), m + 1, ColE(s), m + 1, s)
                        End If
                        m = m + 2
                        mRowCount = mRowCount + 2

                    End If

                    .Get_Pos(0, m, 0, m).RowHeight = TSR / 0.325

                    For r = 0 To mYoko
                        If mOuterW <> 0 Then
                            SetUpperMarginAttr(ColS(r) - 1, m, ColE(r) + 1, m, r)
                        Else
                            SetUpperMarginAttr(ColS(r), m, ColE(r), m, r)
                        End If

                    Next
                    m = m + 1
                    mRowCount = mRowCount + 1

                End If

            Next

            ' A closing TSR lower strip follows the last panel.
            m = m + 1
            .Get_Pos(0, m, 0, m).RowHeight = TSR / 0.325
            For r = 0 To mYoko
                If mOuterW <> 0 Then
                    SetLowerMarginAttr(ColS(r) - 1, m, ColE(r) + 1, m, r)
                Else
                    SetLowerMarginAttr(ColS(r), m, ColE(r), m, r)
                End If
            Next
            mRowCount = mRowCount + 1

            ' Placement pass. It starts again at the first panel's start row and column and
            ' repeats the row pass's steps to reach each picture, title and comment cell.
            m = mRowStart
            j = mColStart

            For s = 0 To mYoko
                For t = 0 To mTate
                    ' Skips the header's two rows or the centred outer row, plus the outer column,
                    ' exactly as the row and column passes laid them.
                    If MFlagHeader = True Then

                        If mOuterW = 0 Then
                            m = m + 2
                            j = j
                        Else
                            m = m + 2
                            j = j + 1
                        End If

                    Else
                        If mOuterH = 0 Then
                            m = m
                        Else
                            m = m + 1
                        End If


                        If mOuterW = 0 Then
                            j = j
                        Else
                            j = j + 1
                        End If
                    End If

                    TR = m
                    ' For each picture column n and row q: the picture spans m to m+HP, the title
                    ' sits 2 rows later (past the PCV row), and the comment starts 2 rows after
                    ' the title (past the TCV row). Because the HP and CommentH of the last slice
                    ' are reused for every row, all pictures and comments are assumed to slice
                    ' into the same row count.
                    For n = 0 To YokoNum - 1
                        For q = 0 To TateNum - 1
                            SetPicBoxLine(CP, PageNum, j, m, j, m + HP)
                            If MFlagTitle = True Then
                                m = m + HP + 2
                                SetTitleAttrEx(CP, PageNum, j, m)

                                If MFlagComment = True Then

                                    m = m + 2
                                    SetCommentAttr1Ex(CP, PageNum, j, m, j, m + CommentH, TCW, CmH)
                                    m = m + CommentH + 2
                                Else
                                    m = m + 2
                                End If

                            Else

                                If MFlagComment = True Then
                                    m = m + HP + 2
                                    SetCommentAttr1Ex(CP, PageNum, j, m, j, m + CommentH, TCW, CmH)
                                    m = m + CommentH + 2
                                Else
                                    m = m + HP + 2
                                End If

                            End If

                        Next
                        ' Adding 2 skips the gap column to reach the next picture column.
                        j = j + 2
                        m = TR
                    Next

                    ' Moving to the lower stacked panel means jumping past its footer rows to
                    ' rowF(0) + 5 in normal output, or + 3 in page-roll save. This matches the
                    ' rows added between panels.
                    If t = 0 And mTate = 1 Then
                        j = mColStart
                        m = rowF(t)
                        If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) Or (m_FlagPageRollExcelSave = False) Then
                            m = m + 5
                        Else
                            m = m + 3
                        End If
                    Else
                        m = mRowStart
                    End If

                Next

                ' Moving to the right panel means passing the last picture column, the outer
                ' column if any, and the two margin columns in normal output (+3). In page-roll
                ' save there are no margin columns (+1).
                If s = 0 And mYoko = 1 Then
                    If mOuterW <> 0 Then
                        j = ColE(s) + 1
                    Else
                        j = ColE(s)
                    End If

                    If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) Or (m_FlagPageRollExcelSave = False) Then
                        j = j + 3
                    Else
                        j = j + 1
                    End If

                End If

            Next s

            ' HP and CommentH passed here are the last slice's offsets, the same values the
            ' placement pass used for every picture.
            SetExcelVar(Index, SheetNo, HP, mColCount, mRowCount, mOuterH, mOuterW, CommentH)

        End With
    End Sub

End Module
