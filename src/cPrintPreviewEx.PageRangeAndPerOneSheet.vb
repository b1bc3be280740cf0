' Builds the album's Excel-style report one group tab at a time, for print preview, printing or
' saving to an Excel file. The main routine, Print_Preview_ExcelSavePerOneSheet, switches the
' shared album data to each output group and clamps that group's page range. It then writes an
' optional cover sheet (first output group only) and an optional group title sheet. Consecutive
' pages that share a layout are stacked onto one sheet through the LayoutNSetting/LayoutNDrawing
' helpers, with per-page values held in arrays indexed [group][page]. After the last output group
' the report is previewed, printed or saved, and the cancel, error and completion paths each reset
' the printing flag, group data and temporary pictures.
Option Strict Off
Option Explicit On
Imports System.Drawing.Printing
Imports System.IO
Imports System.Management
Partial Module cPrintPreviewEx
    ''' <summary>
    ''' Win32 FindWindowA lookup by window class and title; it returns a top-level window handle, or
    ''' 0 when no window matches. It is used below to find the Excel main window after the saved
    ''' file is opened.
    ''' </summary>
    Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpClassName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpWindowName As String) As Integer
    ''' <summary>
    ''' Reads the stored row count, drawing origin and comment row count for page PageNum of group
    ''' Index. The per-group arrays must already cover both indexes, or the lookup throws.
    ''' </summary>
    Sub GetExcelVar(ByVal Index As Integer, ByVal PageNum As Integer, ByRef tmpRows As Integer, ByRef sTop1 As Single, ByRef sLeft1 As Single, ByRef tmpCommentRows As Integer)
        tmpRows = emtmpRows(Index)(PageNum)
        sTop1 = emsTop1(Index)(PageNum)
        sLeft1 = emsLeft1(Index)(PageNum)
        tmpCommentRows = emtmpCommentRows(Index)(PageNum)
    End Sub
    ''' <summary>
    ''' Same lookup as the overload above, but it returns the page's total row count instead of its
    ''' comment row count.
    ''' </summary>
    Sub GetExcelVar(ByVal Index As Integer, ByVal PageNum As Integer, ByRef tmpRows As Integer, ByRef TotalRow As Integer, ByRef sTop1 As Single, ByRef sLeft1 As Single)
        tmpRows = emtmpRows(Index)(PageNum)
        TotalRow = emTotalRow(Index)(PageNum)
        sTop1 = emsTop1(Index)(PageNum)
        sLeft1 = emsLeft1(Index)(PageNum)
    End Sub
    ''' <summary>
    ''' Minimal lookup returning only the row count and the drawing origin of one page.
    ''' </summary>
    Sub GetExcelVar(ByVal Index As Integer, ByVal PageNum As Integer, ByRef tmpRows As Integer, ByRef sTop1 As Single, ByRef sLeft1 As Single)
        tmpRows = emtmpRows(Index)(PageNum)
        sTop1 = emsTop1(Index)(PageNum)
        sLeft1 = emsLeft1(Index)(PageNum)
    End Sub
    ''' <summary>
    ''' Copies all six per-page layout values of page N1 onto page N2 within group Index. The page
    ''' loop calls it when the next page has the same layout, so that page is drawn on the same
    ''' sheet with the same rows, columns and origin.
    ''' </summary>
    Sub InputExcelVar(ByVal Index As Integer, ByVal N2 As Integer, ByVal N1 As Integer)
        emtmpRows(Index)(N2) = emtmpRows(Index)(N1)
        emTotalCol(Index)(N2) = emTotalCol(Index)(N1)
        emTotalRow(Index)(N2) = emTotalRow(Index)(N1)
        emsTop1(Index)(N2) = emsTop1(Index)(N1)
        emsLeft1(Index)(N2) = emsLeft1(Index)(N1)
        emtmpCommentRows(Index)(N2) = emtmpCommentRows(Index)(N1)
    End Sub
    ''' <summary>
    ''' Returns a "1-N" print range whose N counts the pages from startNum to endNum plus any cover
    ''' and group title pages.
    ''' </summary>
    Function SetPageRangeWithCoverGroupTitle(ByVal startNum As Integer, ByVal endNum As Integer) As String
        Dim TmpCoverPageNum As Integer
        Dim GroupTitlePageNum As Integer
        Dim RetPageRange As String
        Dim GroupNum As Integer
        ' When group titles are shown, each group contributes one title page, so the group count
        ' becomes the title page count.
        GroupNum = cPageAttribute.GetGroupNum()
        RetPageRange = String.Empty
        If cPrinterSetting.m_FlagShowCover Then
            'カバーのページ数1を印刷範囲に含める
            TmpCoverPageNum = 1
        Else 'カバーを含めない場合は0ページとする
            TmpCoverPageNum = 0
        End If

        If cPrinterSetting.m_FlagShowGroupTitle Then
            GroupTitlePageNum = GroupNum
        Else
            GroupTitlePageNum = 0
        End If
        ' The & operator binds looser than +, so the sum is computed before concatenation.
        ' Example: startNum 3, endNum 10, cover on, 2 titles: without roll 10+1+2-3+1 = 11 gives
        ' "1-11"; with roll each extra page counts twice, 10+2*3-3+1 = 14 gives "1-14".
        If cPrinterSetting.m_FlagPageRoll = False Then
            RetPageRange = "1-" & endNum + TmpCoverPageNum + GroupTitlePageNum - startNum + 1
        Else
            RetPageRange = "1-" & endNum + 2 * (TmpCoverPageNum + GroupTitlePageNum) - startNum + 1
        End If
        SetPageRangeWithCoverGroupTitle = RetPageRange
    End Function
    ''' <summary>
    ''' Chooses whether a cover and group titles are produced. Excel save takes both flags from
    ''' m_FlagSaveCover; every other output kind uses the printer settings' separate flags.
    ''' </summary>
    Sub SetCoverAndGroupCover(ByVal CP As cPrinterSetting.vbReportOutPut, ByRef tmpFlagShowCover As Boolean, ByRef tmpFlagShowGroupTitle As Boolean)
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            tmpFlagShowCover = cPublicVar.m_FlagSaveCover
            tmpFlagShowGroupTitle = cPublicVar.m_FlagSaveCover
        Else
            tmpFlagShowCover = cPrinterSetting.m_FlagShowCover
            tmpFlagShowGroupTitle = cPrinterSetting.m_FlagShowGroupTitle
        End If
    End Sub
    ''' <summary>
    ''' Counts the group tabs flagged for output among indexes 0 to m_AlbumTabNum-1; the result is 0
    ''' when no tab is flagged or there are no tabs.
    ''' </summary>
    Function GetTotalValidGroupNum() As Integer
        Dim ii As Integer
        Dim TotalValidGrooupNum As Integer
        TotalValidGrooupNum = 0
        For ii = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
            If cPublicVar.m_GroupTabOutPut(ii) Then
                TotalValidGrooupNum = TotalValidGrooupNum + 1
            End If
        Next ii
        GetTotalValidGroupNum = TotalValidGrooupNum
    End Function
    ''' <summary>
    ''' Returns " (group name)" for the progress label only when more than one group is output, so
    ''' single-group output shows just the unit text.
    ''' </summary>
    Function ShowGroupNum(ByVal Index As Integer, ByVal TotalValidGroupNum As Integer) As String
        If TotalValidGroupNum > 1 Then
            ShowGroupNum = Space(1) & "(" & GetAlbumGroupName(Index) & ")"
        Else
            ShowGroupNum = String.Empty
        End If
    End Function

    ''' <summary>
    ''' Advances a running page count past one group title page, by 1 normally or by 2 when
    ''' m_FlagPageRoll is on. Unlike IncTotalPageNum, it counts the title whether or not it is
    ''' numbered.
    ''' </summary>
    Sub SetPreTotalPageNum(ByRef PreTotalPageNum As Integer, ByVal tmpFlagShowGroupTitle As Boolean)
        If tmpFlagShowGroupTitle Then
            If cPrinterSetting.m_FlagPageRoll = False Then
                PreTotalPageNum = PreTotalPageNum + 1
            Else
                PreTotalPageNum = PreTotalPageNum + 2
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds the title page (1, or 2 with page roll) to a total only when titles are shown and also
    ''' included in the page numbering. Example: a 5-page group with numbered titles and no roll
    ''' becomes 6.
    ''' </summary>
    Sub IncTotalPageNum(ByRef tmpTotalPageNum As Integer, ByVal tmpFlagShowGroupTitle As Boolean, ByVal tmpFlagGroupTitleShowNum As Boolean)
        If tmpFlagShowGroupTitle Then
            If tmpFlagGroupTitleShowNum Then
                If cPrinterSetting.m_FlagPageRoll = False Then
                    tmpTotalPageNum = tmpTotalPageNum + 1
                Else
                    tmpTotalPageNum = tmpTotalPageNum + 2
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' With sequential numbering the group's start page passes through unchanged. Otherwise the
    ''' pages already counted for earlier groups are subtracted, so numbering restarts per group.
    ''' PreTotalPageNum + 1 is passed as the title's own position.
    ''' </summary>
    Private Sub DrawGroupTitle(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal startNum As Integer, _
                ByVal PreTotalPageNum As Integer, ByVal DenomTotalPageNum As Integer, ByVal PreSheetTotalPageNum As Integer)
        If cPublicVar.m_FlagPageNumSequence Then
            PrintGroupTitleDraw(Index, CP, startNum, PreTotalPageNum + 1, DenomTotalPageNum, PreSheetTotalPageNum)
        Else
            PrintGroupTitleDraw(Index, CP, startNum - PreTotalPageNum, PreTotalPageNum + 1, DenomTotalPageNum, PreSheetTotalPageNum)
        End If
    End Sub
    ''' <summary>
    ''' Must run after DrawGroupTitle, so the title is drawn with the counts from before its own
    ''' page. Both running counters always advance past the title; the per-sheet count advances only
    ''' when titles are numbered.
    ''' </summary>
    Sub SetGroupTitleVar(ByRef PreTotalPageNum As Integer, ByRef GroupTitlePageNum As Integer, ByRef PreSheetTotalPageNum As Integer, ByVal tmpFlagShowGroupTitle As Boolean)
        SetPreTotalPageNum(PreTotalPageNum, tmpFlagShowGroupTitle)
        SetPreTotalPageNum(GroupTitlePageNum, tmpFlagShowGroupTitle)
        IncTotalPageNum(PreSheetTotalPageNum, tmpFlagShowGroupTitle, cPublicVar.m_FlagGroupTitleShowNum)
    End Sub
    ''' <summary>
    ''' The result is subtracted from StartNum before each LayoutNSetting call, shifting the numbers
    ''' printed on pages. Example: non-sequential, numbered titles shown, no roll, PreTotalPageNum
    ''' 5: offset 4, so the title itself takes a page number.
    ''' </summary>
    Sub SetPageNumOffset(ByRef PageNumOffset As Integer, ByVal PreTotalPageNum As Integer, ByVal GroupTitlePageNum As Integer, ByVal tmpFlagShowGroupTitle As Boolean)
        If cPublicVar.m_FlagPageNumSequence = False Then
            If cPublicVar.m_FlagGroupTitleShowNum = False Then
                PageNumOffset = PreTotalPageNum
            Else
                If tmpFlagShowGroupTitle Then
                    If cPrinterSetting.m_FlagPageRoll = False Then
                        PageNumOffset = PreTotalPageNum - 1
                    Else
                        PageNumOffset = PreTotalPageNum - 2
                    End If
                Else
                    PageNumOffset = PreTotalPageNum
                End If
            End If
        Else
            ' In sequential mode, unnumbered titles are removed from the count via
            ' GroupTitlePageNum, while numbered titles keep every page in the count (offset 0).
            If cPublicVar.m_FlagGroupTitleShowNum = False Then
                PageNumOffset = GroupTitlePageNum
            Else
                PageNumOffset = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' Names the sheet just finished and advances SheetNo. A sheet that ends mid-range, or any
    ''' sheet after the flag is set, gets sheet number SheetNo. Only a first call that reaches the
    ''' end of the range uses name index 0, so a group drawn on a single sheet gets that name.
    ''' FlagReturn is always left True, so index 0 is used at most once until the caller resets it.
    ''' SheetNo below 1 leaves the name unchanged.
    ''' </summary>
    Sub SetXlsxReportPageName(ByVal XlsxReport As AxXlsxReport.AxXlsxReport, ByRef FlagReturn As Boolean, ByRef SheetNo As Integer, ByVal Index As Integer, ByVal nNo As Integer, ByVal endNum As Integer)
        With XlsxReport
            If nNo < endNum Then
                If SheetNo >= 1 Then
                    .Page.Name = GetExcelSheetName(Index, SheetNo)
                    SheetNo = SheetNo + 1
                End If
            Else
                If FlagReturn = False Then
                    If SheetNo >= 1 Then
                        .Page.Name = GetExcelSheetName(Index, 0)
                        SheetNo = SheetNo + 1
                    End If
                Else
                    If SheetNo >= 1 Then
                        .Page.Name = GetExcelSheetName(Index, SheetNo)
                        SheetNo = SheetNo + 1
                    End If
                End If
            End If
        End With
        FlagReturn = True
    End Sub
    ''' <summary>
    ''' Same naming rule as SetXlsxReportPageName, applied to the AxXlsReport control.
    ''' </summary>
    Sub SetXlsReportPageName(ByVal XlsReport As AxReport.AxXlsReport, ByRef FlagReturn As Boolean, ByRef SheetNo As Integer, ByVal Index As Integer, ByVal nNo As Integer, ByVal endNum As Integer)
        With XlsReport
            If nNo < endNum Then
                If SheetNo >= 1 Then
                    .Page.Name = GetExcelSheetName(Index, SheetNo)
                    SheetNo = SheetNo + 1
                End If
            Else
                If FlagReturn = False Then
                    If SheetNo >= 1 Then
                        .Page.Name = GetExcelSheetName(Index, 0)
                        SheetNo = SheetNo + 1
                    End If
                Else
                    If SheetNo >= 1 Then
                        .Page.Name = GetExcelSheetName(Index, SheetNo)
                        SheetNo = SheetNo + 1
                    End If
                End If
            End If
        End With
        FlagReturn = True
    End Sub
    ''' <summary>
    ''' Tab index, output kind and page range drive the flow. Multi-group output ignores the passed
    ''' range and uses each whole group, and only the first output group creates the workbook.
    ''' </summary>
    Public Sub Print_Preview_ExcelSavePerOneSheet _
               (ByVal CP As cPrinterSetting.vbReportOutPut, Optional ByVal tmpPath As String = "", _
                Optional ByVal startPageNum As Integer = 0, Optional ByVal endPageNum As Integer = 0, Optional ByVal nCopies As Integer = 0)
        Dim i As Integer
        Dim SheetNo As Integer
        Dim tmRows As Integer '1ページに配置する行数
        Dim tsTop1 As Single '描画開始位置Ｙ座標"
        Dim tsLeft1 As Single '描画開始位置Ｘ座標
        Dim tsColPoint As Single
        Dim tsRowFactor As Single

        Dim FlagReturnDefine As Boolean
        Dim PageNum As Integer
        Dim ZalrazoPageNum As Integer
        Dim ptr As Integer
        Dim PageNumOffset As Integer
        Dim ii As Integer
        Dim RangeName As String
        Dim t_preTotalPageNum As Integer
        Dim PreSheetTotalPageNum As Integer

        Dim GroupTitlePageNum As Integer
        Dim FlagChangeLayout As Boolean
        Dim tmpTotalPageNum As Integer '全体ページ数

        Dim k As Integer
        Dim CoverSheetNum As Integer
        Dim StartNum As Integer
        Dim EndNum As Integer
        Dim PrintPageNum As Integer

        Dim tmpFlagShowCover As Boolean
        Dim tmpFlagShowGroupTitle As Boolean
        Dim LayoutStyle As Integer
        Dim TotalValidGroupNum As Integer
        Dim TotalPictureNum As Integer
        Dim TotalObjectDrawPicNum As Integer
        Dim FlagMulti As Boolean
        Dim IsVirtual As Boolean

        ' Running counters span all groups: t_preTotalPageNum counts pages before the current
        ' group, and CoverSheetNum counts every sheet written, including cover and title sheets.
        t_preTotalPageNum = 0
        FlagMulti = cPageAttribute.IsMultiGroup() '複数グループ化の場合、True
        CoverSheetNum = 0
        GroupTitlePageNum = 0
        PreSheetTotalPageNum = 0
        FlagReturnDefine = False

        Try
            ' Returns before the printing flag is raised, so this exit needs no cleanup.
            If m_FlagDraw Then Exit Sub
            m_FlagPrePrint = True '印刷中フラグ
            SetCoverAndGroupCover(CP, tmpFlagShowCover, tmpFlagShowGroupTitle)
            TotalValidGroupNum = GetTotalValidGroupNum()
            ' The loop switches the shared album data to each group, so every exit path restores
            ' m_AlbumTabIndex afterwards.
            Call cAlbumMultiShow.AlbumMultiShowRestoreData(m_AlbumTabIndex)
            Call InitializeExcelVar()
            '''''''''''''''''''全体のページ数を得る開始'''''''''''''
            tmpTotalPageNum = 0
            ' This first pass only totals pages across groups, for numbering that runs through all
            ' groups. Example: groups of 5 and 3 pages with numbered titles and no roll give
            ' 5+1+3+1 = 10. That total later replaces each group's denominator.
            If cPublicVar.m_FlagPageNumSequence Then
                If FlagMulti = True Then
                    For k = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                        If cPublicVar.m_GroupTabOutPut(k) Then
                            Call cAlbumMultiShow.AlbumMultiShowSetData(k)
                            startPageNum = 1
                            endPageNum = GetGroupPageNum(k, CP)
                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                ' The start is first pulled down to the end, then the end is
                                ' capped at m_TotalpageNum; the same two clamps recur in each
                                ' output branch below.
                                If startPageNum > endPageNum Then
                                    startPageNum = endPageNum
                                End If
                                If endPageNum > m_TotalpageNum Then
                                    endPageNum = m_TotalpageNum
                                End If
                                StartNum = startPageNum
                                EndNum = endPageNum
                                tmpTotalPageNum += (EndNum - StartNum + 1)
                            Else
                                If startPageNum > endPageNum Then
                                    startPageNum = endPageNum
                                End If
                                If endPageNum > m_TotalpageNum Then
                                    endPageNum = m_TotalpageNum
                                End If
                                StartNum = startPageNum
                                EndNum = endPageNum
                                tmpTotalPageNum += (EndNum - StartNum + 1)
                            End If
                            IncTotalPageNum(tmpTotalPageNum, tmpFlagShowGroupTitle, m_FlagGroupTitleShowNum)
                        End If
                    Next k
                End If
            End If
            '''''''''''''''''''全体のページ数を得る終了'''''''''''''
            TotalPictureNum = 0
            ' Holds each output group's page count, numbered title pages included, indexed by tab.
            ReDim m_ExcelPageNum(cAlbumMultiShow.m_AlbumTabNum - 1)
            For k = 0 To cAlbumMultiShow.m_AlbumTabNum - 1 'グループ数ループ
                If cPublicVar.m_GroupTabOutPut(k) Then
                    Call cAlbumMultiShow.AlbumMultiShowSetData(k)
                    Call CreateHeaderFooterLogoPicture()
                    ' With several groups each group is output whole. A single group keeps the
                    ' caller's startPageNum/endPageNum.
                    If FlagMulti Then
                        startPageNum = 1
                        endPageNum = GetGroupPageNum(k, CP)
                    End If
                    Dim TmpGrpPageNum As Integer
                    ' The group's own page count plus its title page when numbered; it serves as
                    ' the page-number denominator unless replaced by the grand total.
                    TmpGrpPageNum = GetGroupPageNum(k, CP)
                    IncTotalPageNum(TmpGrpPageNum, tmpFlagShowGroupTitle, cPublicVar.m_FlagGroupTitleShowNum)
                    If CP = cPrinterSetting.vbReportOutPut.MM_Print Then
                        If startPageNum > endPageNum Then
                            startPageNum = endPageNum
                        End If
                        If endPageNum > m_TotalpageNum Then
                            endPageNum = m_TotalpageNum
                        End If
                        StartNum = startPageNum
                        EndNum = endPageNum
                        ' Only printing needs the range string; it is passed to SetCollatePrint
                        ' after the last group.
                        RangeName = SetPageRangeWithCoverGroupTitle(StartNum, EndNum)
                        PrintPageNum = EndNum - StartNum + 1
                    Else
                        PrintPageNum = m_TotalpageNum
                        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                            If startPageNum > endPageNum Then
                                startPageNum = endPageNum
                            End If
                            If endPageNum > m_TotalpageNum Then
                                endPageNum = m_TotalpageNum
                            End If
                            StartNum = startPageNum
                            EndNum = endPageNum
                            PrintPageNum = EndNum - StartNum + 1
                        Else
                            If startPageNum > endPageNum Then
                                startPageNum = endPageNum
                            End If
                            If endPageNum > m_TotalpageNum Then
                                endPageNum = m_TotalpageNum
                            End If
                            StartNum = startPageNum
                            EndNum = endPageNum
                            PrintPageNum = EndNum - StartNum + 1
                        End If
                    End If
                    m_ExcelPageNum(k) = TmpGrpPageNum
                    ' Sequential numbering across several groups shows the grand total from the
                    ' first pass as every page's denominator.
                    If cPublicVar.m_FlagPageNumSequence Then
                        If FlagMulti Then
                            TmpGrpPageNum = tmpTotalPageNum
                        End If
                    End If
                    '配置ファイルエクセル保存ページ範囲を設定
                    SetExcelArray(k, endPageNum)
                    IsVirtual = False
                    If cVirtualPrint.IsVirtualPrinter(PrintPreviewForm.XlsxReport1) Then
                        IsVirtual = True
                    End If
                    ' Reset for each group, so a stale cancel flag cannot stop the next group and
                    ' the index-0 sheet name can be used again.
                    m_FlagBreak = False
                    FlagReturnDefine = False

                    If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                        m_ProgressBarFrom = ProgressBarFrom.MM_ExcelSave
                    Else
                        m_ProgressBarFrom = ProgressBarFrom.MM_PrintPreview
                    End If
                    With frmProgressBar
                        '進行状況ステータスバー表示
                        If CP <> cPrinterSetting.vbReportOutPut.MM_Preview Or cPrinterSetting.m_FlagCoverPreview Then
                            If IsFormShown("frmProgressBar") = False Then
                                .Show(frmAlbum)
                            End If
                        Else
                            If IsFormShown("frmProgressBar") = False Then
                                .Show(frmAlbum)
                            End If
                        End If

                        ' Preview and print use a fixed column point of 1.97, while Excel save
                        ' gets its column and row factors from
                        ' SetExcelColPointAndRowFactorAndColfactor.
                        If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                            ColPoint = 1.97
                            .Text = "〈印刷プレビュー準備中〉"
                        Else
                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                Call SetExcelColPointAndRowFactorAndColfactor()
                                SetExcelSaveText(EnumExcelSaveStageKind.MM_SavePrepare, "")
                            Else
                                ColPoint = 1.97
                                .Text = "〈印刷準備中〉"
                            End If
                        End If
                        .Refresh()
                        '進行状況ステータスバーの最大値と値を設定
                        ptr = PrintPageNum
                        .ProgressBar1.Maximum = ptr
                        .ProgressBar1.Value = TotalPictureNum
                        .Label1.Text = 1 & "/" & ptr
                        .lblUnit.Text = "ページ" & ShowGroupNum(k, TotalValidGroupNum)
                    End With

                    ' Sheet numbering for names restarts at 1 in each group.
                    SheetNo = 1
                    With PrintPreviewForm.XlsxReport1
                        ' Only the lowest output group index creates the workbook and the cover,
                        ' so later groups append sheets to the same report and the cover appears
                        ' once.
                        If k = GetMinGroupTabOutPutIndex() Then
                            If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                                .Option.ViewCaption = "印刷プレビュー "
                                .Option.ViewSaveButtonHide = True
                                .Option.DspMarginArea = True
                                .Option.ViewZoom = -1
                            End If
                            .Start.Create(XlsxReport.XLSX_VERSION.XLSX_VERSION_2007)
                            If tmpFlagShowCover Then
                                .Page.Begin("sheet1")
                                PrintCoverDraw(CP)
                                .Page.Name = "表紙"
                                .Page.End()
                                CoverSheetNum += 1
                            End If
                        End If
                        ' Without sequential numbering the per-sheet page count restarts for each
                        ' group.
                        If cPublicVar.m_FlagPageNumSequence = False Then
                            PreSheetTotalPageNum = 0
                        End If
                        If tmpFlagShowGroupTitle Then
                            .Page.Begin("sheet1")
                            Call DrawGroupTitle(k, CP, StartNum, t_preTotalPageNum, TmpGrpPageNum, PreSheetTotalPageNum)
                            Call SetGroupTitleVar(t_preTotalPageNum, GroupTitlePageNum, PreSheetTotalPageNum, tmpFlagShowGroupTitle)
                            .Page.Name = GetExcelSheetName(k, 0) & "(鑑)"
                            .Page.End()

                            CoverSheetNum += 1
                        End If
                        ' Computed after the title counters advance, so the offset already
                        ' includes this group's title page.
                        Call SetPageNumOffset(PageNumOffset, t_preTotalPageNum, GroupTitlePageNum, tmpFlagShowGroupTitle)
                        For PageNum = StartNum To EndNum 'ページ数ループ()
                            .Page.Begin("sheet1")   '新しいページを設定する
                            i = 0 'PageNumのカウンタ
                            .Page.Attr.Center = XlsxReport.XLSX_PAGECENTER.XLSX_PAGECENTER_NONE
                            CoverSheetNum += 1
                            ' Stored styles are zero-based, and the +1 maps them to cases 1 to 4.
                            ' Any other value skips both the setting and the drawing step.
                            LayoutStyle = cPublicVar.tmPageInfo(PageNum).tmLayoutStyle + 1

                            Select Case LayoutStyle
                                Case 1 '1
                                    ' Setting runs once per sheet, for the page that opens it;
                                    ' pages stacked below it reuse those values through
                                    ' InputExcelVar.
                                    Call Layout1Setting(k, CP, StartNum - PageNumOffset, PageNum, PageNum, tmRows, tsTop1, tsColPoint, tsLeft1, tsRowFactor, TmpGrpPageNum, PreSheetTotalPageNum)
                                Case 2 '2
                                    Call Layout2Setting(k, CP, StartNum - PageNumOffset, PageNum, PageNum, tmRows, tsTop1, tsColPoint, tsLeft1, tsRowFactor, TmpGrpPageNum, PreSheetTotalPageNum)
                                Case 3 '3
                                    Call Layout3Setting(k, CP, StartNum - PageNumOffset, PageNum, PageNum, tmRows, tsTop1, tsColPoint, tsLeft1, tsRowFactor, TmpGrpPageNum, PreSheetTotalPageNum)
                                Case 4 '4
                                    Call Layout4Setting(k, CP, StartNum - PageNumOffset, PageNum, PageNum, tmRows, tsTop1, tsColPoint, tsLeft1, tsRowFactor, TmpGrpPageNum, PreSheetTotalPageNum)
                            End Select
                            FlagChangeLayout = False
                            ZalrazoPageNum = 0
                            ' Stacks pages onto the current sheet; ZalrazoPageNum counts pages
                            ' already placed after PageNum.
                            Do
                                '進行状況ステータスバーの値を１増やす
                                With frmProgressBar
                                    ' Near the end the bar steps past its maximum and back.
                                    ' Example: ptr 5 and value 4 give Maximum 6, Value 6, Value 5,
                                    ' Maximum 5, so the value ends at the original maximum without
                                    ' exceeding it.
                                    If .ProgressBar1.Value + 1 < ptr Then
                                        .ProgressBar1.Value += 1
                                    Else
                                        .ProgressBar1.Maximum += 1
                                        .ProgressBar1.Value = .ProgressBar1.Maximum
                                        .ProgressBar1.Value -= 1
                                        .ProgressBar1.Maximum -= 1
                                        .ProgressBar1.Refresh()
                                    End If
                                    '「～ページ」文字列を設定する
                                    .Label1.Text = (PageNum + ZalrazoPageNum - StartNum + 1 + TotalPictureNum) & "/" & ptr
                                    .lblUnit.Text = "ページ" & ShowGroupNum(k, TotalValidGroupNum)
                                End With
                                ' Processes pending UI events, so m_FlagBreak can become set while
                                ' the loop runs.
                                Application.DoEvents()
                                ' Cancel ends the open sheet, closes the progress form, hides the
                                ' preview, then frees pictures and arrays and restores group data
                                ' before returning.
                                If cPublicVar.m_FlagBreak Then
                                    Beep()
                                    .Page.End() '新しいページを終了
                                    frmProgressBar.Hide()
                                    frmProgressBar.Close()
                                    If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                                        PrintPreviewForm.Hide()
                                    End If
                                    Application.DoEvents()
                                    ExCopyPictureClear()
                                    Call EraseExcelVar()
                                    cAlbumMultiShow.AlbumMultiShowSetData(m_AlbumTabIndex)
                                    m_FlagPrePrint = False
                                    Call DeleteHeaderFooterLogoPicture()
                                    Exit Sub
                                End If
                                .Page.Start(1, emTotalRow(k)(PageNum))
                                Select Case LayoutStyle
                                    Case 1
                                        Call Layout1Drawing(k, CP, PageNum + ZalrazoPageNum, PageNum + ZalrazoPageNum, tmRows, tsTop1, tsColPoint, tsLeft1, tsRowFactor, CoverSheetNum, i)
                                    Case 2
                                        Call Layout2Drawing(k, CP, PageNum + ZalrazoPageNum, PageNum + ZalrazoPageNum, tmRows, tsTop1, tsColPoint, tsLeft1, tsRowFactor, CoverSheetNum, i)
                                    Case 3
                                        Call Layout3Drawing(k, CP, PageNum + ZalrazoPageNum, PageNum + ZalrazoPageNum, tmRows, tsTop1, tsColPoint, tsLeft1, tsRowFactor, CoverSheetNum, i)
                                    Case 4
                                        Call Layout4Drawing(k, CP, PageNum + ZalrazoPageNum, PageNum + ZalrazoPageNum, tmRows, tsTop1, tsColPoint, tsLeft1, tsRowFactor, CoverSheetNum, i)
                                End Select
                                .Page.Next(True)
                                ' Moves the row cursor by this page's row count, so the next
                                ' stacked page starts below it. Example: 40-row pages start at
                                ' rows 0, 40 and 80.
                                i = i + emTotalRow(k)(PageNum)
                                ' Layout style 2 without folder selection always ends the sheet
                                ' after one page. Otherwise the sheet ends only when the next
                                ' page's layout differs; a matching page inherits this page's
                                ' layout values.
                                If PageNum + ZalrazoPageNum < EndNum Then
                                    If (cPrinterSetting.m_FlagPrintFolderSelect = False) AndAlso (LayoutStyle = 2) Then
                                        FlagChangeLayout = True
                                        Exit Do
                                    Else
                                        '次のページのレイアウトスタイルが違う場合、Trueを返す
                                        If cPageAttribute.IsLayoutDifferent(PageNum + ZalrazoPageNum, PageNum + ZalrazoPageNum + 1) Then
                                            FlagChangeLayout = True
                                            Exit Do
                                        Else
                                            InputExcelVar(k, PageNum + ZalrazoPageNum + 1, PageNum + ZalrazoPageNum)
                                        End If
                                    End If
                                End If
                                ZalrazoPageNum = ZalrazoPageNum + 1
                            Loop While PageNum + ZalrazoPageNum <= EndNum
                            ' After a layout change PageNum points at the last page drawn, and
                            ' Next PageNum moves to the first page of the next sheet. After the
                            ' range runs out it is EndNum + 1, and the For loop stops.
                            PageNum = PageNum + ZalrazoPageNum
                            SetXlsxReportPageName(PrintPreviewForm.XlsxReport1, FlagReturnDefine, SheetNo, k, PageNum, EndNum)

                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                ' Puts a break every emTotalRow rows, ZalrazoPageNum times, so
                                ' stacked pages print on separate pages. For example, 40-row pages
                                ' with ZalrazoPageNum 3 get breaks at rows 40, 80 and 120.
                                For ii = 0 To ZalrazoPageNum - 1
                                    PrintPreviewForm.XlsxReport1.Pos(emTotalCol(k)(PageNum - 1), emTotalRow(k)(PageNum - 1) + (emTotalRow(k)(PageNum - 1) * ii), emTotalCol(k)(PageNum - 1), emTotalRow(k)(PageNum - 1) + (emTotalRow(k)(PageNum - 1) * ii)).Break = True
                                Next
                            End If

                            .Page.End() '新しいページを終了

                            ' Exit Do leaves ZalrazoPageNum one short of the pages drawn on
                            ' this sheet, so a layout change adds one. When the end of the range
                            ' stops the loop, the count is already exact.
                            If FlagChangeLayout Then
                                'レイアウトスタイルが違う場合
                                PreSheetTotalPageNum = PreSheetTotalPageNum + (ZalrazoPageNum + 1) '前ページまでのページ数を加算
                            Else
                                PreSheetTotalPageNum = PreSheetTotalPageNum + ZalrazoPageNum
                            End If
                        Next PageNum 'ページ数ループ

                    End With

                    '画像メモリーを解放
                    ExCopyPictureClear()
                    ' After the last output group, the progress form either moves to the
                    ' first-save stage for Excel save or closes.
                    If k = GetMaxGroupTabOutPutIndex() AndAlso IsFormShown("frmProgressBar") Then
                        If cDrawPicture.m_ProgressBarFrom = ProgressBarFrom.MM_ExcelSave Then
                            SetExcelSaveText(EnumExcelSaveStageKind.MM_FirstSave, "")
                        Else
                            frmProgressBar.Close()
                        End If

                    End If
                    ' Final output happens once, at the highest output group index. Preview opens
                    ' the viewer and leaves the loop, and print hands the range to
                    ' SetCollatePrint.
                    If k = GetMaxGroupTabOutPutIndex() Then
                        PrintPreviewForm.XlsxReport1.Option.OverFit = True
                        If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                            PrintPreviewForm.XlsxReport1.Option.ViewPage = 1
                            PrintPreviewForm.XlsxReport1.Out.PreView()
                            Exit For
                        Else
                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                Call cPrintAttr.SetExcelFileProgressBar(CoverSheetNum)
                                PrintPreviewForm.XlsxReport1.Out.File(tmpPath)
                                ' A nonzero ErrorNo from writing the file shows the save error and
                                ' runs the full cleanup before returning.
                                If PrintPreviewForm.XlsxReport1.ErrorNo <> 0 Then
                                    If IsFormShown("frmProgressBar") Then
                                        frmProgressBar.Close()
                                    End If
                                    ExcelSaveErrorMessage(PrintPreviewForm.XlsxReport1.ErrorMessage, PrintPreviewForm.XlsxReport1.ErrorNo)
                                    Call ExCopyPictureClear()
                                    Call EraseExcelVar()
                                    cAlbumMultiShow.AlbumMultiShowSetData(m_AlbumTabIndex)
                                    m_FlagPrePrint = False
                                    Call DeleteHeaderFooterLogoPicture()
                                    Exit Sub
                                Else
                                    frmAlbum.Cursor = Cursors.WaitCursor
                                    ' Picture and drawing-object totals use startPageNum and
                                    ' endPageNum as they stand after the last group's clamping.
                                    ' The second drawing pass then writes them into the saved
                                    ' file.
                                    TotalPictureNum = GetTotalPicKosu(startPageNum, endPageNum)
                                    Call SetInitProgressBar(TotalPictureNum)
                                    TotalObjectDrawPicNum = GetTotalObjectDrawPicNum(startPageNum, endPageNum) '描画オブジェクトの合計
                                    Application.DoEvents()
                                    frmAlbum.Cursor = Cursors.Default
                                    Call 画像罫線オブジェクト描画1(tmpPath, StartNum, EndNum, TotalPictureNum, TotalObjectDrawPicNum)
                                    EraseExcelVar()
                                    cAlbumMultiShow.AlbumMultiShowSetData(m_AlbumTabIndex)
                                    m_FlagPrePrint = False
                                    Call DeleteHeaderFooterLogoPicture()
                                    Exit Sub
                                End If
                            Else
                                SetCollatePrint(PrintPreviewForm.XlsxReport1, RangeName, IsVirtual, startPageNum, endPageNum, False)
                                Exit For
                            End If
                        End If
                    End If
                    Application.DoEvents()
                    If k = GetMaxGroupTabOutPutIndex() Then
                        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                            If PrintPreviewForm.XlsxReport1.ErrorNo = 0 Then
                                If m_FlagExcelOpen Then
                                    Dim xls As Excel.Application
                                    Dim xlbook As Excel.Workbook
                                    Dim xlbooks As Excel.Workbooks
                                    Dim r As Integer
                                    Dim ret As Integer
                                    frmAlbum.Cursor = Cursors.WaitCursor
                                    ' Opens the saved file in a new Excel instance and brings the
                                    ' first XLMAIN window to the top. It then closes the workbook
                                    ' without saving, and MRComObject releases each COM object in
                                    ' turn around Quit.
                                    xls = New Excel.ApplicationClass
                                    xlbooks = xls.Workbooks
                                    xlbook = xlbooks.Open(tmpPath)
                                    xls.Visible = True
                                    r = FindWindow("XLMAIN", vbNullString)
                                    If r Then
                                        ret = SetWindowPos(r, HWND_TOP, 0, 0, 0, 0, SWP_NOSIZE Or SWP_NOMOVE)
                                    End If
                                    xlbook.Close(False)
                                    Call MRComObject(xlbook, False)
                                    Call MRComObject(xlbooks, False)
                                    xls.Quit()
                                    Call MRComObject(xls, False)
                                    frmAlbum.Cursor = Cursors.Default
                                Else
                                    MessageBox.Show("Excelへ保存しました", "〈Excelへの保存〉", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End If
                            Else
                                Dim strMessage As String
                                strMessage = PrintPreviewForm.XlsxReport1.ErrorMessage
                                MessageBox.Show(strMessage, "〈Excelへの保存〉", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End If
                    End If
                    ' Adds this group's last page number to the count of earlier pages, which
                    ' offsets the next group's title and page numbers.
                    t_preTotalPageNum = t_preTotalPageNum + endPageNum
                End If
            Next k 'グループ数ループ
            ' Normal completion cleanup, also reached when preview or print leaves the loop with
            ' Exit For.
            EraseExcelVar()
            Call DeleteHeaderFooterLogoPicture()
            AlbumMultiShowSetData(m_AlbumTabIndex)
            m_FlagPrePrint = False '印刷中フラグ
        Catch ex As Exception
            ' Any exception closes the progress form, shows a message suited to the output kind,
            ' and then resets the same state as the other exits.
            frmProgressBar.Close() '進捗状況バーを閉じる
            If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                MessageBox.Show(ex.Message, "印刷プレビューエラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                PrintPreviewForm.Hide()
            Else
                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                    ExcelSaveErrorMessage(ex.Message, PrintPreviewForm.XlsxReport1.ErrorNo)
                Else
                    MessageBox.Show(ex.Message, "印刷エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
            cAlbumMultiShow.AlbumMultiShowSetData(m_AlbumTabIndex)
            m_FlagPrePrint = False
            Call EraseExcelVar()
            Call DeleteHeaderFooterLogoPicture()
            Call ExCopyPictureClear()
        End Try
    End Sub
    Sub ExcelSaveErrorMessage(ByVal strMessage As String, ByVal ErrorNo As Integer)
        ' For error number 214 a hint about an open file with the same name is appended.
        If ErrorNo = 214 Then
            strMessage = strMessage & "同名ファイルが開いていないかご確認下さい。"
            MessageBox.Show(strMessage, "Excelへの保存エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            ' Messages containing "メモリ" (memory) show a dedicated dialog instead of the plain
            ' message box.
            If strMessage.IndexOf("メモリ") <> -1 Then
                MessageBeep(48)
                frmExcelSaveErrorMessage.ShowDialog()
                ' Only "excel" processes without a main window are killed, so Excel windows the
                ' user can see stay open.
                Dim ps As Process() = Process.GetProcessesByName("excel")
                Dim p As Process
                For Each p In ps
                    If p.MainWindowHandle = IntPtr.Zero Then
                        p.Kill()
                    End If
                Next
            Else
                MessageBox.Show(strMessage, "Excelへの保存エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub
End Module
