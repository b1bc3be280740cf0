' Lays out one album page as a spreadsheet grid for printing or Excel saving. From per-page
' settings and the paper size, it sizes pictures, comment columns, gaps and margins for an nTate
' by nYoko set of picture groups. That set is repeated over two halves, side by side when TY is 0
' and stacked when TY is 1. The work runs in three passes: a size calculation that also fills
' module-level results such as emPicW, emPicH and the tm margins; a column and row pass that
' writes widths and heights through the preview form's XlsxReport control while recording ColS,
' ColE, RowH and rowF; and a cell pass that uses those recorded indexes to place title, picture
' box and comment attributes. The cell pass steps through exactly the rows and columns the second
' pass created, so the two must be changed together.
Imports XlsxReport
Imports Microsoft.Office.Interop.Excel

Partial Module cPrintFolderEx

    ''' <summary>
    ''' PageNum selects every per-page setting read below, while Index and SheetNo are only passed
    ''' on to SetExcelVar at the end. On return, TCW holds the final comment column width, CmH the
    ''' picture height, TmH the title height without AdV, and HFW the content width of one half.
    ''' </summary>
    Private Sub Layout2SettingFor袋とじ(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal SheetNo As Integer, _
                                  ByVal PageNum As Integer, _
                                  ByRef TCW As Single, ByRef CmH As Single, _
                                  ByRef TmH As Single, ByRef HFW As Single)

        ' Both arrays are filled by SetColPicColTCFor袋とじ and indexed by half (0 or 1). They are
        ' added to the picture and comment column positions of that half. CFt advances by the same
        ' amount whatever they hold, so they move where widths and attributes land without
        ' changing the column count.
        Dim HfactorP(1) As Integer  'picを置く場所に対応する、ユーザカラム設定値（袋とじ検討用）
        Dim HfactorC(1) As Integer  'picを置く場所に対応する、ユーザカラム設定値（袋とじ検討用）

        Dim marginL As Integer, marginU As Integer, marginD As Integer, marginR As Integer    'ポイント数標記
        Dim HFH As Single, TBH As Single
        Dim TmpicH As Single, picH As Single, picW As Single, TmpicW As Single, TCH As Single
        Dim RFt As Integer, CFt As Integer
        Dim RowS As Integer, RowE As Integer
        Dim RowMergin As Single, ColMergin As Single
        Dim RowP As Single, FootSpace As Single
        Dim RowCI As Integer, ColCI As Single
        Dim HPV As Integer, FPV As Integer
        Dim ColA As Single, ColB As Single
        Dim PPV As Single, PPH As Single
        Dim AdjME As Integer   'Excel出力の為のカウント、及び、調整加算数として
        Dim temP As Single, LineH As Single
        Dim RowHL As Integer
        Dim FlagHeader As Boolean, FlagTitle As Boolean, FlagComment As Boolean, FlagFooter As Boolean
        Dim nTate As Integer, nYoko As Integer, commentH As Single, adH As Single
        Dim nColCount As Integer, nRowMargin As Integer, LineNum As Integer
        Dim commentMaxW As Single, ColP2 As Single
        Dim Rc As Integer, Tc As Integer, Cc As Integer, Cc2 As Integer, Rc2 As Integer
        Dim TY As Integer
        Dim AdV As Single
        Dim PageRow As Single, AdjCV As Single, PageCol As Single
        Dim FlagSelectedPaper As Integer, FooterFlag As Integer

        ' SH is the height of the thin edge rows written at the top and bottom of each half, which
        ' carry the upper and lower margin attributes.
        Dim SH As Integer = 5

        ' Every flag and size below is read once for this page, and later steps only use these
        ' locals.
        FlagHeader = cPageAttribute.GetFlagHeader(PageNum)
        FlagTitle = cPageAttribute.GetFlagTitle(PageNum)
        FlagComment = cPageAttribute.GetFlagComment(PageNum)
        FlagFooter = cPageAttribute.GetFlagFooter(PageNum)
        nTate = cPageAttribute.GetTateNum(PageNum)
        nYoko = cPageAttribute.GetYokoNum(PageNum)
        HPV = cPageAttribute.GetHPV(PageNum)  'change size header footer
        FPV = cPageAttribute.GetFPV(PageNum)
        TY = cPageAttribute.GetFlagTY(PageNum)
        AdV = cPageAttribute.GetPTV(PageNum)

        ' paperW and paperH, used by every later size calculation, are obtained here for the paper
        ' size and orientation TY.
        GetAlbumFolderPaperSizeEx(m_FlagPaperSize, TY, paperW, paperH, True)

        cPrintAttr.SetExcelSavePaperH(paperH, CP)
        mSetPicTCPos.SetColPicColTCFor袋とじ(PageNum, HfactorP, HfactorC)

        '使用する紙の選択
        If FlagHeader Then
            ' The header height includes HPV, and the header is later written as two rows of HFH -
            ' HPV and HPV.
            HFH = cPageAttribute.GetHeadH(PageNum) + HPV
        Else
            HFH = 0
        End If

        If FlagFooter Then
            ' When there is no footer, FooterFlag is 1 and a 1-point row still stands in for it.
            ' That point is taken out of every vertical budget below.
            TBH = cPageAttribute.GetFootH(PageNum) + FPV
            FooterFlag = 0
        Else
            TBH = 0
            FooterFlag = 1
        End If

        PPH = cPageAttribute.GetPPH(PageNum)  'printpageHorizontal
        PPV = cPageAttribute.GetPPV(PageNum)  'printpageVelticar

        FlagSelectedPaper = tmPageInfo(PageNum).tmFlagSelectedPaper

        SetVBReportExcel2007FolderMargin(FlagSelectedPaper, marginL, marginR, marginU, marginD)

        ' Margin subtracts SH (5) from these, so 7 keeps the sheet margin at 2 or more. It also
        ' keeps the (marginD - SH) gutter rows positive.
        If marginU < 7 Then marginU = 7
        If marginD < 7 Then marginD = 7

        ' mTate and mYoko are the upper bounds of the half loops (For ... To mTate/mYoko): 0 means
        ' one pass and 1 means two halves. Each branch sets exactly one of them to 1, so they are
        ' never both 1.
        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or _
            m_FlagPageRollExcelSave = False Then       '外寸計測による
            If TY = 0 Then
                tmL = marginL
                tmR = marginL
                tmU = marginU
                tmD = marginD
                mTate = 0
                mYoko = 1
            Else
                tmL = marginL
                tmR = marginR
                tmU = marginU
                tmD = marginU
                mTate = 1
                mYoko = 0
            End If
        Else   'Excel Page統一の場合
            ' In page-roll Excel saving, the smaller side margin goes to the sheet and tmR is 0.
            ' The difference is made up by an extra first column further down.
            If TY = 0 Then  '横のページの場合                                      'mm_excel2007保存
                If marginL >= marginR Then  'デフォルトに設定
                    tmL = marginR
                Else
                    tmL = marginL
                End If
                tmR = 0
                tmU = marginU
                tmD = marginD
                mTate = 0
                mYoko = 1
            Else  '縦のページの場合
                ' Likewise for stacked halves: the smaller of top and bottom becomes the sheet top
                ' margin, and tmD = SH makes the sheet bottom margin 0 after Margin subtracts SH.
                ' An extra first row adds the difference.
                If marginU >= marginD Then  'デフォルトに設定
                    tmU = marginD
                Else
                    tmU = marginU
                End If

                tmD = SH
                tmL = marginL
                tmR = marginR
                mTate = 1
                mYoko = 0
            End If
        End If

        If FlagTitle Then  'タイトル、ヘッダーの計算
            ' TmpicH, the full title band, includes AdV. The title is written as two rows, TmpicH
            ' - AdV and AdV, and TmH returns the part without AdV.
            TmpicH = cPageAttribute.GetTitleH(PageNum) + AdV
            TmH = TmpicH - AdV
        Else
            TmpicH = 0
            TmH = 0
        End If

        commentMaxW = cPageAttribute.GetCommentMaxW(PageNum)

        If FlagComment Then  'comment part
            commentH = cPageAttribute.GetCommentH(PageNum)
        Else
            commentH = 0
        End If

        ' ColCI is the gap between a picture and its comment, and ColP2 is the minimum comment
        ' width. With comments off, both are 0 so they take no width.
        If FlagComment = False Then
            ColCI = 0
            ColP2 = 0
        Else
            ColCI = cPageAttribute.GetPCH(PageNum)
            ColP2 = cPageAttribute.GetCommentMinW(PageNum)
        End If

        ' nTate must be at least 1. FooterFlag takes 1 off when there is no footer; that unit is
        ' the row written for it further down. Example: paperH 800, nTate 2, PPV 10, TmpicH 20,
        ' both margins 20, HFH 30, TBH 30, FooterFlag 0 gives (800 - 10 - 40 - 40 - 60) / 2 = 325.
        picH = (paperH - (nTate - 1) * PPV - nTate * TmpicH - marginU - marginD - HFH - TBH - FooterFlag) / nTate

        ' picW is the width that the height-limited picture would need at the page's aspect ratio.
        picW = picH * cPageAttribute.GetnRatio(PageNum)

        TCW = ColP2
        ' TmpicW is the widest picture that fits across when each group also holds TCW + ColCI and
        ' the groups are PPH apart, and TCH is its height at the same ratio.
        TmpicW = (paperW - marginL - marginR - nYoko * (TCW + ColCI) - (nYoko - 1) * PPH) / nYoko

        TCH = TmpicW / cPageAttribute.GetnRatio(PageNum)

        ' The smaller of the two fitting sizes is used. Example: picH 325 at ratio 1.5 gives picW
        ' 487.5; if TmpicW is 400, emPicW becomes 400 and emPicH becomes 400 / 1.5 = 266.7.
        If picW <= TmpicW Then
            emPicW = picW
            emPicH = picH
        Else
            emPicW = TmpicW
            emPicH = TCH
        End If

        If ColP2 = 0 Then
            TCW = 0
        Else
            ' The comment column is recomputed as whatever width remains per group after the
            ' chosen picture, so it absorbs the leftover space.
            TCW = (paperW - marginL - marginR - nYoko * (emPicW + ColCI) - (nYoko - 1) * PPH) / nYoko
        End If

        ' PageRow is the leftover height per gap between picture rows and PageCol the leftover
        ' width per gap between groups. Each stays 0 when there is a single row or column.
        If nTate > 1 Then ' PPV = 間隔  
            PageRow = (paperH - nTate * (emPicH + TmpicH) - HFH - TBH - FooterFlag - marginU - marginD) / (nTate - 1)
        End If

        If nYoko > 1 Then
            PageCol = (paperW - marginL - marginR - nYoko * (emPicW + ColCI + TCW)) / (nYoko - 1)
        End If

        ' RowMergin is the horizontal side space of each half. It is kept as a column on each
        ' side, and only when it is not 0.
        If nYoko = 1 Then
            If FlagComment = False Then
                RowMergin = (paperW - marginL - marginR - emPicW) / 2
            Else
                ' A single column whose comment would exceed commentMaxW is capped at commentMaxW, and the content
                ' is centred with side margins.
                If TCW > commentMaxW Then
                    ' Example: paperW 600, margins 20 each, emPicW 300, commentMaxW 150, ColCI 10
                    ' gives (600 - 40 - 300 - 150 - 10) / 2 = 50 on each side.
                    RowMergin = (paperW - marginL - marginR - emPicW - commentMaxW - ColCI) / 2
                    TCW = commentMaxW
                Else
                    RowMergin = 0
                End If
            End If
        Else
            RowMergin = 0
        End If

        ' ColMergin is vertical centring space, used only for a single picture row. Example:
        ' paperH 800, TmpicH 20, margins 20 and 20, HFH 30, TBH 30, FooterFlag 0, emPicH 600 gives
        ' (800 - 20 - 40 - 60 - 600) / 2 = 40.
        If nTate = 1 Then
            ColMergin = (paperH - TmpicH - marginU - marginD - HFH - TBH - FooterFlag - emPicH) / 2
        Else
            ColMergin = 0
        End If

        If nTate = 1 Then
            adH = 0
        Else
            ' With two rows and a wide gap, half the gap stays between the rows and the rest is
            ' split into top and bottom space. Example: PageRow 60, PPV 10 gives adH 30 and
            ' ColMergin 15.
            If nTate = 2 And PageRow > PPV * 2 Then
                adH = PageRow / 2
                ColMergin = (paperH - nTate * (emPicH + TmpicH) - adH * (nTate - 1) - HFH - TBH - FooterFlag - marginU - marginD) / 2
            Else
                adH = PageRow
            End If

            ' A negative leftover means the pictures already fill the height, so the row gap falls
            ' to 0 rather than overlapping rows.
            If adH < 0 Then adH = 0
        End If

        If nYoko = 1 Then
            AdjCV = 0
        Else
            ' For two groups without comments and a wide gap, half the gap stays between them and
            ' the rest becomes side space. That side space uses GetAlbumFolderPaperWidth rather
            ' than paperW.
            If nYoko = 2 And ColP2 = 0 And PageCol > PPH * 2 Then
                AdjCV = PageCol / 2
                RowMergin = (cPrintAttr.GetAlbumFolderPaperWidth(m_FlagPaperSize, TY) - marginL - marginR - nYoko * (emPicW + ColCI + _
                              TCW) - AdjCV * (nYoko - 1)) / 2
            Else
                AdjCV = PageCol
            End If

            If AdjCV < 0 Then AdjCV = 0
        End If

        If m_FlagPageRollExcelSave = True And m_FlagTCAlternated = False Then
            ' Raising RowMergin to at least 0.5 makes it non-zero, so the side margin columns are
            ' always created in this mode and the ColS - 1 / ColE + 1 ranges below exist.
            If RowMergin < 0.5 Then RowMergin = 0.5
        End If

        ' ColFactor and RowFactor are module-level values set only for output other than
        ' MM_ExcelSave. For Excel saving they keep whatever they held before.
        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then   '修正90.06.22
            If FlagComment Then
                If ColCI > 1 Then
                    ColFactor = 1.974
                Else
                    If nYoko > 1 Then
                        If AdjCV > 1 Then
                            ColFactor = 1.972
                        Else
                            ColFactor = 1.965
                        End If
                    Else
                        ColFactor = 1.972
                    End If
                End If
            Else
                If nYoko > 1 Then
                    If AdjCV > 1 Then
                        ColFactor = 1.974
                    Else
                        ColFactor = 1.972
                    End If
                Else
                    ColFactor = 1.974
                End If
            End If

            If adH > 1 Then
                RowFactor = 0.325
            Else
                RowFactor = 0.324
            End If
        End If

        ' Gaps under 3 points get a fixed small column width, already in column units and not
        ' divided by ColPoint. temP is then 0, so such a gap does not count toward HFW.
        If ColCI < 3 Then
            If ColCI = 0 Then
                ColA = 0
            ElseIf ColCI <= 1 Then
                ColA = 0.1
            Else
                ColA = 0.2
            End If
            temP = 0
        Else
            ColA = ColCI / ColPoint
            temP = ColCI
        End If

        ' The same applies to the spacing column between groups. Zeroing AdjCV removes a small gap
        ' from HFW while ColB still gives the column its width.
        If AdjCV < 3 Then
            If AdjCV <= 1 Then
                ColB = 0.1
            Else
                ColB = 0.2
            End If
            AdjCV = 0
        Else
            ColB = AdjCV / ColPoint
        End If

        ' Example: emPicW 200, TCW 100, temP 0, nYoko 2, AdjCV 20 gives HFW = 300 * 2 + 20 = 620.
        HFW = (emPicW + TCW + temP) * nYoko + AdjCV * (nYoko - 1)

        PreviewPicWidth = emPicW
        PreviewPicHeight = emPicH
        ' The point values here go through retColWidth, so they are in the same units that are
        ' written as column widths for CP.
        PreviewPicWidthPoint = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
        PreviewMamezuWidth = TCW
        PreviewMamezuWidthPoint = cPrintAttr.retColWidth(TCW / ColPoint, CP)
        Dim XlsxReport As AxXlsxReport.AxXlsxReport = cPrinterSetting.PrintPreviewForm.XlsxReport1

        SetVBReportExcelFolderPaperSize(m_FlagPaperSize, TY)
        XlsxReport.Option.ScaleMode = XLSX_SCALEMODE.USER

        XlsxReport.Page.Attr.Margin(tmL, tmR, tmU - SH, tmD - SH)

        ' RowHL is 0 or 1. It offsets every layout column so that an optional first column can sit
        ' before them, and the cell pass restarts from it.
        RowHL = 0

        If TY = 0 Then
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageRollExcelSave Then
                ' Left margin plus this column equals the larger of marginL and marginR. RowHL = 1 then
                ' shifts every later column by one.
                XlsxReport.Pos(RowHL, 0, RowHL, 0).ColWidth = Math.Abs(marginL - marginR) / ColPoint
                RowHL = 1
            End If
        End If

        ' CFt is the next free column index. nColCount is advanced in step with it and is passed
        ' on as the column total.
        CFt = RowHL : nColCount = RowHL

        ' Each half is laid out as: an optional side column, then per group a picture column, a
        ' gap column and a comment column when comments are on, and a ColB spacing column between
        ' groups. The last group has no ColB column and is followed by the other side column. ColS
        ' and ColE record the first and last content columns of the half.
        For Rc = 0 To mYoko
            If RowMergin <> 0 Then
                XlsxReport.Pos(CFt, 0, CFt, 0).ColWidth = cPrintAttr.retColWidth(RowMergin / ColPoint, CP)
                CFt = CFt + 1 : nColCount = nColCount + 1
            End If

            ColS(Rc) = CFt

            For Cc2 = 0 To nYoko - 2
                XlsxReport.Pos(CFt + HfactorP(Rc), 0, CFt + HfactorP(Rc), 0).ColWidth = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
                CFt = CFt + 1 : nColCount = nColCount + 1

                If FlagComment Then
                    XlsxReport.Pos(CFt, 0, CFt, 0).ColWidth = cPrintAttr.retColWidth(ColA, CP)
                    ' The comment column lands at group start + HfactorC(Rc) + 2, the same offset
                    ' the cell pass uses for SetCommentAttr1Ex.
                    XlsxReport.Pos(CFt + HfactorC(Rc) + 1, 0, CFt + HfactorC(Rc) + 1, 0).ColWidth = cPrintAttr.retColWidth(TCW / ColPoint, CP)
                    CFt = CFt + 2
                    nColCount = nColCount + 2
                End If
                XlsxReport.Pos(CFt, 0, CFt, 0).ColWidth = cPrintAttr.retColWidth(ColB, CP)   ' 2009.07.06 = colB  2013/08/06

                CFt = CFt + 1
                nColCount = nColCount + 1
            Next

            XlsxReport.Pos(CFt + HfactorP(Rc), 0, CFt + HfactorP(Rc), 0).ColWidth = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
            CFt = CFt + 1 : nColCount = nColCount + 1

            If FlagComment Then
                XlsxReport.Pos(CFt, 0, CFt, 0).ColWidth = cPrintAttr.retColWidth(ColA, CP)
                XlsxReport.Pos(CFt + HfactorC(Rc) + 1, 0, CFt + HfactorC(Rc) + 1, 0).ColWidth = cPrintAttr.retColWidth(TCW / ColPoint, CP)
                CFt = CFt + 2 : nColCount = nColCount + 2
                ColE(Rc) = CFt - 1
                If RowMergin <> 0 Then
                    XlsxReport.Pos(CFt, 0, CFt, 0).ColWidth = cPrintAttr.retColWidth(RowMergin / ColPoint, CP)
                    CFt = CFt + 1 : nColCount = nColCount + 1
                End If
            Else
                ColE(Rc) = CFt - 1
                If RowMergin <> 0 Then
                    XlsxReport.Pos(CFt, 0, CFt, 0).ColWidth = cPrintAttr.retColWidth(RowMergin / ColPoint, CP)
                    CFt = CFt + 1 : nColCount = nColCount + 1
                End If
            End If

            'print page adjust
            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                ' In print and ordinary save, two marginR-wide gutter columns separate the
                ' side-by-side halves.
                If Rc = 0 And mYoko = 1 Then
                    XlsxReport.Pos(CFt, 0, CFt, 0).ColWidth = cPrintAttr.retColWidth(marginR / ColPoint, CP)
                    XlsxReport.Pos(CFt + 1, 0, CFt + 1, 0).ColWidth = cPrintAttr.retColWidth(marginR / ColPoint, CP)    'print page adjust 
                    CFt = CFt + 2 : nColCount = nColCount + 2
                End If
            End If
        Next

        ' With a single half, the second entries copy the first, so loops and lookups using index
        ' 1 still get valid columns.
        If mYoko = 0 Then ColS(1) = ColS(0) : ColE(1) = ColE(0)

        RFt = 0
        RowS = 0

        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageRollExcelSave Then

            If TY = 1 Then
                ' This extra top row holds the difference between the top and bottom margins that
                ' was left off the sheet margin for stacked halves.
                XlsxReport.Pos(0, RFt, 0, RFt).RowHeight = Math.Abs(marginU - marginD) / 0.325
                SetUpperMarginAttr(0, RFt, nColCount - 1, RFt, 0)
                RFt = RFt + 1
                RowS = RowS + 1
            End If
        End If

        ' This is the top edge row of every half. With side columns present, the margin attribute
        ' range widens by one column on each side to cover them.
        XlsxReport.Pos(0, RFt, 0, RFt).RowHeight = SH / 0.325

        For Cc = 0 To mYoko
            If RowMergin <> 0 Then
                SetUpperMarginAttr(ColS(Cc) - 1, RFt, ColE(Cc) + 1, RFt, Cc)
            Else
                SetUpperMarginAttr(ColS(Cc), RFt, ColE(Cc), RFt, Cc)
            End If
        Next

        RFt = RFt + 1 : RowS = RowS + 1

        ' RowS is the first row after the top edge rows, and the cell pass returns to it. RowE
        ' counts rows in step with RFt and becomes the row total.
        RFt = RowS
        RowE = RowS

        For Rc = 0 To mTate
            If FlagHeader Then
                ' Two header rows are written, and the second also absorbs the centring space
                ' ColMergin when there is one. Heights with ColMergin over 10 are cut to whole
                ' units by Int, while smaller values keep their fraction.
                If ColMergin = 0 Then
                    XlsxReport.Pos(0, RFt, 0, RFt).RowHeight = (HFH - HPV) / 0.325
                    XlsxReport.Pos(0, RFt + 1, 0, RFt + 1).RowHeight = HPV / 0.325
                    RowCI = RFt
                Else
                    XlsxReport.Pos(0, RFt, 0, RFt).RowHeight = (HFH - HPV) / 0.325
                    If ColMergin > 10 Then
                        XlsxReport.Pos(0, RFt + 1, 0, RFt + 1).RowHeight = Int((ColMergin + HPV) / 0.325)
                    Else
                        XlsxReport.Pos(0, RFt + 1, 0, RFt + 1).RowHeight = (ColMergin + HPV) / 0.325
                    End If
                    RowCI = RFt
                End If
                ' RowH and rowF keep each half's header and footer rows, and later steps locate
                ' the halves through them.
                RowH(Rc) = RFt

                For Cc = 0 To mYoko
                    cPrintAttr.SetHeaderAttrEx(CP, PageNum, ColS(Cc), RowCI, ColE(Cc), RowCI)
                Next

                RFt = RFt + 2 : RowE = RowE + 2
            Else
                If ColMergin <> 0 Then
                    If ColMergin > 10 Then
                        XlsxReport.Pos(0, RFt, 0, RFt).RowHeight = Int(ColMergin / 0.325)
                    Else
                        XlsxReport.Pos(0, RFt, 0, RFt).RowHeight = ColMergin / 0.325
                    End If
                    RFt = RFt + 1 : RowE = RowE + 1
                Else
                    RFt = RFt : RowE = RowE
                End If
            End If

            ' LineH is used directly as a row height, unlike the point values divided by 0.325
            ' elsewhere. It may depend on the comment font only in Excel saving.
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then   '改行数変更の為 90.07.20
                If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then
                    LineH = 15
                Else
                    LineH = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(PageNum, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                End If
            Else
                LineH = 15
            End If

            ' Each picture row except the last becomes optional title rows, LineNum comment line
            ' rows, a remainder row when the height does not divide evenly, and an adH gap row.
            ' The last row is built below without the gap.
            For Cc2 = 0 To nTate - 2

                If FlagTitle Then
                    XlsxReport.Pos(0, RFt, 0, RFt).RowHeight = (TmpicH - AdV) / 0.325
                    XlsxReport.Pos(0, RFt + 1, 0, RFt + 1).RowHeight = AdV / 0.325

                    ' Example: emPicH 300 and LineH 15 give LineNum = Int(300 / 4.875) = 61, and
                    ' the remainder row is Int(923.08 - 915) = 8.
                    LineNum = CInt(Int(emPicH / (LineH * 0.325)))
                    For Cc = 1 To LineNum
                        XlsxReport.Pos(0, RFt + Cc + 1, 0, RFt + Cc + 1).RowHeight = LineH
                    Next

                    nRowMargin = CInt(Int(emPicH / 0.325 - LineH * LineNum))

                    If nRowMargin > 0 Then
                        XlsxReport.Pos(0, RFt + LineNum + 2, 0, RFt + LineNum + 2).RowHeight = nRowMargin
                        XlsxReport.Pos(0, RFt + LineNum + 3, 0, RFt + LineNum + 3).RowHeight = adH / 0.325
                        RFt = RFt + LineNum + 4
                        RowE = RowE + LineNum + 4
                    Else
                        XlsxReport.Pos(0, RFt + LineNum + 2, 0, RFt + LineNum + 2).RowHeight = adH / 0.325
                        RFt = RFt + LineNum + 3
                        RowE = RowE + LineNum + 3
                        ' Without a remainder row, the decrement keeps RFt + LineNum on the last
                        ' row of the picture block. That keeps each row's block (title rows aside)
                        ' at LineNum + 2 rows, which is the step the cell pass uses.
                        LineNum = LineNum - 1
                    End If
                Else
                    LineNum = CInt(Int(emPicH / (LineH * 0.325)))

                    For Cc = 1 To LineNum
                        XlsxReport.Pos(0, RFt + Cc - 1, 0, RFt + Cc - 1).RowHeight = LineH
                    Next

                    nRowMargin = CInt(Int(emPicH / 0.325 - LineH * LineNum))

                    If nRowMargin > 0 Then
                        XlsxReport.Pos(0, RFt + LineNum, 0, RFt + LineNum).RowHeight = nRowMargin
                        XlsxReport.Pos(0, RFt + LineNum + 1, 0, RFt + LineNum + 1).RowHeight = adH / 0.325
                        RFt = RFt + LineNum + 2
                        RowE = RowE + LineNum + 2
                    Else
                        XlsxReport.Pos(0, RFt + LineNum, 0, RFt + LineNum).RowHeight = adH / 0.325
                        RFt = RFt + LineNum + 1
                        RowE = RowE + LineNum + 1
                        LineNum = LineNum - 1
                    End If
                End If
            Next

            If FlagTitle Then
                XlsxReport.Pos(0, RFt, 0, RFt).RowHeight = (TmpicH - AdV) / 0.325
                XlsxReport.Pos(0, RFt + 1, 0, RFt + 1).RowHeight = AdV / 0.325

                LineNum = CInt(Int(emPicH / (LineH * 0.325)))
                For Cc = 1 To LineNum
                    XlsxReport.Pos(0, RFt + Cc + 1, 0, RFt + Cc + 1).RowHeight = LineH
                Next

                nRowMargin = CInt(Int(emPicH / 0.325 - LineH * LineNum))

                XlsxReport.Pos(0, RFt + 2, 0, RFt + 2).Value = Space(1)

                If nRowMargin > 0 Then
                    XlsxReport.Pos(0, RFt + LineNum + 2, 0, RFt + LineNum + 2).RowHeight = nRowMargin
                    ' RowCI ends as the last row of this half's picture area, and the footer rows
                    ' are placed right after it.
                    RowCI = RFt + LineNum + 2
                    RFt = RFt + LineNum + 3
                    RowE = RowE + LineNum + 3
                Else
                    RowCI = RFt + LineNum + 1
                    RFt = RFt + LineNum + 2
                    RowE = RowE + LineNum + 2
                    LineNum = LineNum - 1
                End If
            Else
                LineNum = CInt(Int(emPicH / (LineH * 0.325)))

                For Cc = 1 To LineNum
                    XlsxReport.Pos(0, RFt + Cc - 1, 0, RFt + Cc - 1).RowHeight = LineH
                Next

                nRowMargin = CInt(Int(emPicH / 0.325 - LineH * LineNum))

                XlsxReport.Pos(0, RFt, 0, RFt).Value = Space(1)

                If nRowMargin > 0 Then
                    XlsxReport.Pos(0, RFt + LineNum, 0, RFt + LineNum).RowHeight = nRowMargin
                    RowCI = RFt + LineNum
                    RFt = RFt + LineNum + 1
                    RowE = RowE + LineNum + 1
                Else
                    RowCI = RFt + LineNum - 1
                    RFt = RFt + LineNum
                    RowE = RowE + LineNum
                    LineNum = LineNum - 1
                End If
            End If

            CmH = emPicH

            If FlagFooter Then
                If ColMergin = 0 Then
                    ' FootSpace is the height left over once every row above is counted. Only
                    ' nTate - 1 gaps exist, so one adH is added back. Example: paperH 800, margins
                    ' 20 + 20, HFH 30, footer content 25, nTate 2, emPicH 300, TmpicH 20, adH 10
                    ' gives 800 - 40 - 30 - 25 - 660 + 10 = 55.
                    FootSpace = paperH - marginU - marginD - HFH - (TBH - FooterFlag - FPV) - nTate * (emPicH + TmpicH + adH) _
                            + adH
                    ' The row above the footer is never lower than FPV.
                    If FPV > FootSpace Then
                        RowP = FPV
                    Else
                        RowP = FootSpace
                    End If

                    XlsxReport.Pos(0, RowCI + 1, 0, RowCI + 1).RowHeight = RowP / 0.325
                    XlsxReport.Pos(0, RowCI + 2, 0, RowCI + 2).RowHeight = (TBH - FooterFlag - FPV) / 0.325

                    RFt = RowCI + 2
                Else
                    If ColMergin > 10 Then
                        XlsxReport.Pos(0, RowCI + 1, 0, RowCI + 1).RowHeight = Int((ColMergin + FPV) / 0.325)
                    Else
                        XlsxReport.Pos(0, RowCI + 1, 0, RowCI + 1).RowHeight = (ColMergin + FPV) / 0.325
                    End If

                    XlsxReport.Pos(0, RowCI + 2, 0, RowCI + 2).RowHeight = (TBH - FooterFlag - FPV) / 0.325
                    RFt = RowCI + 2
                End If

                rowF(Rc) = RFt

                For Cc = 0 To mYoko
                    ' The footer attributes span each half's ColS to ColE on the single footer
                    ' row.
                    cPrintAttr.SetFooterAttrEx(CP, PageNum, ColS(Cc), RowCI + 2, ColE(Cc), RowCI + 2)
                    XlsxReport.Pos(ColS(Cc), RowCI + 2, ColS(Cc), RowCI + 2).Value = Space(1)
                Next

                RowE = RowE + 2
            Else
                If Not ColMergin = 0 Then
                    If ColMergin > 10 Then
                        XlsxReport.Pos(0, RowCI + 1, 0, RowCI + 1).RowHeight = Int((ColMergin + FooterFlag) / 0.325)
                    Else
                        XlsxReport.Pos(0, RowCI + 1, 0, RowCI + 1).RowHeight = (ColMergin + FooterFlag) / 0.325
                    End If

                    RFt = RowCI + 1
                    XlsxReport.Pos(0, RowCI + 1, 0, RowCI + 1).Value = Space(1)

                    RowE = RowE + 1
                Else
                    ' Without a footer, the 1-point row kept in the height budget is written here
                    ' and serves as this half's last row.
                    XlsxReport.Pos(0, RowCI + 1, 0, RowCI + 1).RowHeight = FooterFlag / 0.325
                    RFt = RowCI + 1
                    XlsxReport.Pos(0, RowCI + 1, 0, RowCI + 1).Value = Space(1)

                    RowE = RowE + 1
                End If

                rowF(Rc) = RFt
            End If

            ' Between stacked halves this writes the first half's bottom edge row, then, outside
            ' page-roll saving, two (marginD - SH) gutter rows, then the second half's top edge
            ' row. mTate = 1 means mYoko = 0, so index Rc (0) names the only half's columns.
            If Rc = 0 And mTate = 1 Then
                RFt = RFt + 1
                XlsxReport.Pos(0, RFt, 0, RFt).RowHeight = SH / 0.325

                For Cc = 0 To mYoko
                    If RowMergin <> 0 Then
                        SetLowerMarginAttr(ColS(Cc) - 1, RFt, ColE(Cc) + 1, RFt, Cc)
                    Else
                        SetLowerMarginAttr(ColS(Cc), RFt, ColE(Cc), RFt, Cc)
                    End If

                Next
                RFt = RFt + 1 : RowE = RowE + 1

                If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                    XlsxReport.Pos(0, RFt, 0, RFt).RowHeight = (marginD - SH) / 0.325
                    If RowMergin <> 0 Then
                        SetLowerMarginAttr(ColS(Rc) - 1, RFt, ColE(Rc) + 1, RFt, Rc)
                    Else
                        SetLowerMarginAttr(ColS(Rc), RFt, ColE(Rc), RFt, Rc)
                    End If

                    XlsxReport.Pos(0, RFt + 1, 0, RFt + 1).RowHeight = (marginD - SH) / 0.325
                    If RowMergin <> 0 Then
                        SetUpperMarginAttr(ColS(Rc) - 1, RFt + 1, ColE(Rc) + 1, RFt + 1, Rc)
                    Else
                        SetUpperMarginAttr(ColS(Rc), RFt + 1, ColE(Rc), RFt + 1, Rc)
                    End If

                    RFt = RFt + 2 : RowE = RowE + 2
                End If
                XlsxReport.Pos(0, RFt, 0, RFt).RowHeight = SH / 0.325

                For Cc = 0 To mYoko
                    If RowMergin <> 0 Then
                        SetUpperMarginAttr(ColS(Cc) - 1, RFt, ColE(Cc) + 1, RFt, Cc)
                    Else
                        SetUpperMarginAttr(ColS(Cc), RFt, ColE(Cc), RFt, Cc)
                    End If
                Next

                RFt = RFt + 1 : RowE = RowE + 1
            End If
        Next

        ' This is the bottom edge row of the last half.
        RFt = RFt + 1

        XlsxReport.Pos(0, RFt, 0, RFt).RowHeight = SH / 0.325

        For Cc = 0 To mYoko
            If RowMergin <> 0 Then
                SetLowerMarginAttr(ColS(Cc) - 1, RFt, ColE(Cc) + 1, RFt, Cc)
            Else
                SetLowerMarginAttr(ColS(Cc), RFt, ColE(Cc), RFt, Cc)
            End If

        Next
        RowE = RowE + 1

        ' The cell pass walks the same grid again from RowS and RowHL. It skips the header rows
        ' (2) or the centring row (1), and the left side column when RowMergin is not 0.
        RFt = RowS : CFt = RowHL
        For Rc = 0 To mYoko
            For Tc = 0 To mTate

                If FlagHeader Then

                    If RowMergin = 0 Then
                        RFt = RFt + 2 : CFt = CFt + 0
                    Else
                        RFt = RFt + 2 : CFt = CFt + 1
                    End If
                Else
                    If ColMergin = 0 Then
                        RFt = RFt
                    Else
                        RFt = RFt + 1
                    End If

                    If RowMergin = 0 Then
                        CFt = CFt
                    Else
                        CFt = CFt + 1
                    End If

                End If

                ' AdjME keeps the first picture row so each group can restart from it.
                AdjME = RFt

                For Cc2 = 0 To nYoko - 1 ' 袋とじ構造に対応の為
                    For Rc2 = 0 To nTate - 1
                        If FlagTitle Then
                            ' The box spans from the first line row to RFt + LineNum, which with
                            ' the decrement above covers the remainder row when there is one.
                            cPrintAttr.SetPicBoxLine(CP, PageNum, CFt + HfactorP(Rc), RFt + 2, CFt + HfactorP(Rc), RFt + LineNum + 2)
                            cPrintAttr.SetTitleAttrEx(CP, PageNum, CFt + HfactorP(Rc), RFt)
                            RFt = RFt + 2
                        Else
                            cPrintAttr.SetPicBoxLine(CP, PageNum, CFt + HfactorP(Rc), RFt, CFt + HfactorP(Rc), RFt + LineNum)
                        End If

                        If FlagComment Then
                            cPrintAttr.SetCommentAttr1Ex(CP, PageNum, CFt + HfactorC(Rc) + 2, RFt, CFt + HfactorC(Rc) + 2, RFt + LineNum, TCW, CmH)
                        End If

                        ' LineNum + 2 skips the line rows, the remainder or gap row, and so on,
                        ' matching the row pass block size.
                        RFt = RFt + LineNum + 2
                    Next

                    If FlagComment Then
                        ' This is 4 columns per group with comments (picture, gap, comment,
                        ' spacing) and 2 without, as in the column pass.
                        CFt = CFt + 4
                    Else
                        CFt = CFt + 2
                    End If

                    RFt = AdjME
                Next

                ' rowF(0) + 5 passes the bottom edge row, the two gutter rows and the top edge row
                ' to reach the second half's first row. In page-roll saving only the two edge rows
                ' lie between, hence + 3.
                If Tc = 0 And mTate = 1 Then   '2段の場合は、下記部分を実行          'print page adjust
                    CFt = RowHL
                    RFt = rowF(Tc)

                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then    'print page adjust
                        RFt = RFt + 5
                    Else
                        RFt = RFt + 3
                    End If
                Else
                    RFt = RowS
                End If
            Next

            ' This moves to the right half so that, after the side column skip, CFt equals
            ' ColS(1). Example with side columns outside page-roll saving: ColE(0) = 10 gives 11 +
            ' 3 = 14, plus 1 = 15, which is the first content column after the right side column,
            ' two gutters and the left side column.
            If Rc = 0 And mYoko = 1 Then
                If RowMergin <> 0 Then
                    CFt = ColE(Rc) + 1
                Else
                    CFt = ColE(Rc)
                End If

                If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then    'print page adjust
                    CFt = CFt + 3
                Else
                    CFt = CFt + 1
                End If

            End If
        Next

        ' LineNum is passed as adjusted above, so it is the row span used for the picture boxes,
        ' not always the count of line rows.
        cPrintPreviewEx.SetExcelVar(Index, SheetNo, LineNum, nColCount, RowE, ColMergin, RowMergin)
        XlsxReport = Nothing

    End Sub

End Module
