' Builds one workbook sheet per output-enabled album group tab through
' PrintPreviewForm.XlsxReport1, then previews it, prints it or saves it as an Excel file,
' depending on CP. Print_Preview_ExcelSaveEverySheet drives the run: for each group it loads the
' group's data with AlbumMultiShowSetData and works out the page range. It creates the workbook
' and cover at the first output group, draws a group title page and each content page through the
' Layout1 to Layout4 Setting and Drawing pairs, and finishes the output at the last output group.
' GetMinGroupTabOutPutIndex and GetMaxGroupTabOutPutIndex find those first and last groups,
' GetExcelSheetName names the title sheets, and InsertPageRollSpacePage with SetVBReportPaperSize
' sets up the blank pages added in page-roll mode. The code shares module-level flags, the
' m_GroupTabOutPut switches and the currently loaded group data, so each exit after m_FlagPrePrint
' is raised reloads tab m_AlbumTabIndex and clears cAlbumLayout.m_FlagPrePrint.
Imports XlsxReport.XLSX_VERSION
Imports XlsxReport.XLSX_PAPERSIZE
Imports XlsxReport.XLSX_ORIENTATION
Imports System.Windows.Forms
Imports IxvoRia.cPrinterSetting
Partial Module cPrintPreviewEx
    ''' <summary>
    ''' Returns the group name of tab Index, cut so that it fits a 30-character budget together with
    ''' its suffixes. Tabs before Index that are output-enabled and have the same group name are
    ''' counted; a nonzero count is appended as "(n)", and a positive SheetNo follows it as
    ''' "(SheetNo)". Each suffix reserves its digits plus two characters for the parentheses.
    ''' Example: two earlier same-named tabs and SheetNo 12 give a cut length of 30-1-2-2-2 = 23 and
    ''' a result such as name(2)(12).
    ''' </summary>
    Public Function GetExcelSheetName(ByVal Index As Integer, ByVal SheetNo As Integer) As String
        Dim i As Integer
        Dim MdCount As Integer = 0
        Dim tmstr As String = GetAlbumGroupName(Index)
        ' Only earlier tabs are counted, so the first tab with a repeated name gets no number, the
        ' second gets (1) and the third gets (2).
        For i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
            If cPublicVar.m_GroupTabOutPut(i) Then
                If i < Index Then
                    If tmstr = GetAlbumGroupName(i) Then
                        MdCount = MdCount + 1
                    End If
                End If
            End If
        Next
        If MdCount > 0 Then
            If SheetNo > 0 Then
                tmstr = fStrCut(tmstr, 30 - MdCount.ToString.Length - 2 - SheetNo.ToString.Length - 2)
            Else
                tmstr = fStrCut(tmstr, 30 - MdCount.ToString.Length - 2)
            End If
            tmstr = tmstr & "(" & MdCount.ToString & ")"
        Else
            If SheetNo > 0 Then
                tmstr = fStrCut(tmstr, 30 - SheetNo.ToString.Length - 2)
            Else
                tmstr = fStrCut(tmstr, 30)
            End If
        End If
        If SheetNo > 0 Then
            tmstr = tmstr & "(" & SheetNo.ToString & ")"
        End If

        GetExcelSheetName = tmstr
    End Function
    ''' <summary>
    ''' Returns the first tab index whose m_GroupTabOutPut switch is on, scanning up from 0. When no
    ''' switch is on it also returns 0, the same value as an enabled first tab. The print loop
    ''' compares against this index so that it creates the workbook and draws the cover only once.
    ''' </summary>
    Public Function GetMinGroupTabOutPutIndex() As Integer
        Dim minIndex As Integer = 0
        Dim i As Integer
        For i = 0 To m_AlbumTabNum - 1
            If m_GroupTabOutPut(i) Then
                minIndex = i
                Exit For
            End If
        Next i
        GetMinGroupTabOutPutIndex = minIndex
    End Function
    ''' <summary>
    ''' Does the same search as the minimum, but scans down from the last tab, and also returns 0
    ''' when no tab is enabled. When only one tab is enabled, minimum and maximum are the same
    ''' index, so that group both opens and finishes the output.
    ''' </summary>
    Public Function GetMaxGroupTabOutPutIndex() As Integer
        Dim MaxIndex As Integer = 0
        Dim i As Integer
        For i = m_AlbumTabNum - 1 To 0 Step -1
            If m_GroupTabOutPut(i) Then
                MaxIndex = i
                Exit For
            End If
        Next i
        GetMaxGroupTabOutPutIndex = MaxIndex
    End Function

    ''' <summary>
    ''' Sets up one blank page in page-roll mode. It sets the paper size and orientation from
    ''' GetFlagTY for the given page, mirrors the margins by page parity and, when m_FlagShowNumber
    ''' is on, adds the page number through VBReportPageNumShow. The main loop calls it between
    ''' Page.Begin and Page.End, so all of it applies to the open page of XlsxReport1.
    ''' </summary>
    Private Sub InsertPageRollSpacePage(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal startNum As Integer, ByVal PageNum As Integer, ByVal tmpTotalPageNum As Integer, ByVal PreSheetTotalPageNum As Integer)
        Dim mgD, mgL, mgR, mgU As Integer
        Dim tmFlagTY As Integer = GetFlagTY(PageNum)
        With PrintPreviewForm.XlsxReport1
            SetVBReportPaperSize(m_FlagPaperSize, tmFlagTY)
            ' With page roll on, odd pages keep the margins as given and even pages swap them:
            ' left with right in landscape, top with bottom in portrait. Example: page 4 in
            ' portrait puts mgD at the top and mgU at the bottom. With page roll off, the margins
            ' are used unchanged.
            If m_FlagPageRoll Then
                If tmFlagTY = 0 Then
                    '// Landscape
                    If PageNum Mod 2 = 1 Then
                        tmL = mgL : tmR = mgR : tmU = mgU : tmD = mgD
                    Else
                        tmL = mgR : tmR = mgL : tmU = mgU : tmD = mgD
                    End If
                Else
                    '// Portrait
                    If PageNum Mod 2 = 1 Then
                        tmL = mgL : tmR = mgR : tmU = mgU : tmD = mgD
                    Else
                        tmL = mgL : tmR = mgR : tmU = mgD : tmD = mgU
                    End If
                End If
            Else
                tmL = mgL : tmR = mgR : tmU = mgU : tmD = mgD
            End If
            ' tmL, tmR, tmU and tmD are not local to this method, so the values chosen above stay
            ' in them after it returns.
            .Page.Attr.Margin(tmL, tmR, tmU, tmD, CInt(m_TBSpace), CInt(m_TBSpace))
            If m_FlagShowNumber Then
                If m_FlagPageRoll Then
                    ' In page-roll mode the last argument is True for even pages and False for odd
                    ' ones; with page roll off it is False.
                    If PageNum Mod 2 = 0 Then
                        VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, True)
                    Else
                        VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
                    End If
                Else
                    VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Renders all output-enabled groups into one XlsxReport workbook and ends with a preview, a
    ''' print job or an Excel file at tmpPath, as CP selects. When IsMultiGroup returns False, the
    ''' caller's startPageNum and endPageNum bound the pages; otherwise each group's range is reset
    ''' to its full page count.
    ''' </summary>
    Public Sub Print_Preview_ExcelSaveEverySheet(ByVal CP As cPrinterSetting.vbReportOutPut, Optional ByVal tmpPath As String = "", Optional ByVal startPageNum As Integer = 0, Optional ByVal endPageNum As Integer = 0, Optional ByVal nCopies As Integer = 0)

        Dim Temp_tmL As Integer
        Dim tmpendPageNum As Integer
        Dim i As Integer
        Dim Flag_MultiSheet As Boolean
        Dim FrmProgress_Step_No2 As Integer

        Dim j As Integer
        Dim k As Integer
        Dim ColPoint2 As Single
        Dim Temp_tmR As Single
        Dim Temp_tmU As Single
        Dim Temp_tmD As Single
        Dim FrmProgress_Step_No As Integer
        Dim temp_toppage As Integer
        Dim tmpPageRange As String = Nothing
        Dim tmpTotalPageNum As Integer
        Dim tmpPageNum As Integer
        Dim SheetTotalPageNum As Integer
        Dim i_Page As Integer
        Dim FlagCoverPage As Boolean
        Dim Flag_GroupTitle As Boolean
        Dim tmCoverPage As Integer = 0
        Dim PreSheetTotalPageNum As Integer
        ' Read once, before any group data is loaded, and decides for the whole run whether the
        ' ranges come from the caller or from GetGroupPageNum.
        Dim Flag_MultiGroup As Boolean = IsMultiGroup()
        Dim Total_PrintPageNum As Integer = 0
        Dim Flag_Group As Integer = 0
        Dim SubTotalPrePage As Integer = 0
        Dim Flag_Single As Boolean = False
        Dim SubTotalNextPage As Integer = 0
        Dim tmStartNum As Integer = 0
        Dim totalValidGroupNum As Integer
        Try
            ' A pending draw ends the run here, before any shared state is changed.
            If m_FlagDraw Then
                Exit Sub
            Else
                m_FlagPrePrint = True
            End If
            ' FlagCoverPage and Flag_GroupTitle get no other assignment in this method, so whether
            ' a cover page and group title pages are drawn rests on this call.
            Call SetCoverAndGroupCover(CP, FlagCoverPage, Flag_GroupTitle)
            '// All Group On/Off Print Pages set
            totalValidGroupNum = GetTotalValidGroupNum()
            ' The current tab's data is restored and the Excel working variables are reset before
            ' any group is loaded; each later exit calls EraseExcelVar again.
            Call AlbumMultiShowRestoreData(m_AlbumTabIndex)
            Call InitializeExcelVar()

            '// ページ順
            tmpTotalPageNum = 0
            ' First pass, only with sequential numbering across several groups: it sums the pages
            ' of each output-enabled group, adjusted by IncTotalPageNum with the group title
            ' settings, into tmpTotalPageNum. The second loop then uses that sum as
            ' SheetTotalPageNum, so numbering runs across sheets.
            If m_FlagPageNumSequence Then
                If Flag_MultiGroup Then
                    For i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                        If m_GroupTabOutPut(i) Then
                            cAlbumMultiShow.AlbumMultiShowSetData(i)
                            startPageNum = 1
                            endPageNum = GetGroupPageNum(i, CP)
                            ' For printing, the range is always page-roll adjusted and its end
                            ' moves to j + adjusted count - 1. Example: pages 1 to 7 with an
                            ' adjusted count of 8 end at page 8 and add 8 to the total. For the
                            ' other outputs, the adjusted count replaces the plain count only when
                            ' m_FlagPageRoll is on.
                            If CP = cPrinterSetting.vbReportOutPut.MM_Print Then
                                'Group On/Off Print pages
                                If startPageNum > endPageNum Then startPageNum = endPageNum
                                If endPageNum > m_TotalpageNum Then
                                    endPageNum = m_TotalpageNum
                                End If
                                j = startPageNum
                                tmpendPageNum = endPageNum
                                tmpPageNum = GetPageRollAdjustedTotalPageNum(j, tmpendPageNum)
                                tmpendPageNum = j + tmpPageNum - 1
                                tmpTotalPageNum = tmpTotalPageNum + (tmpendPageNum - j + 1)
                            Else
                                tmpPageNum = m_TotalpageNum
                                ' Both branches clamp in the same way: start no higher than end,
                                ' then end no higher than m_TotalpageNum.
                                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    'Group On/Off Print pages
                                    If startPageNum > endPageNum Then
                                        startPageNum = endPageNum
                                    End If
                                    If endPageNum > m_TotalpageNum Then
                                        endPageNum = m_TotalpageNum
                                    End If
                                    j = startPageNum
                                    tmpendPageNum = endPageNum
                                Else
                                    If startPageNum > endPageNum Then
                                        startPageNum = endPageNum
                                    End If
                                    If endPageNum > m_TotalpageNum Then
                                        endPageNum = m_TotalpageNum
                                    End If
                                    j = startPageNum
                                    tmpendPageNum = endPageNum
                                End If
                                tmpPageNum = tmpendPageNum - j + 1
                                If m_FlagPageRoll Then
                                    tmpPageNum = GetPageRollAdjustedTotalPageNum(j, tmpendPageNum)
                                End If
                                tmpTotalPageNum = tmpTotalPageNum + tmpPageNum
                            End If
                            Call IncTotalPageNum(tmpTotalPageNum, Flag_GroupTitle, cPublicVar.m_FlagGroupTitleShowNum)
                        End If
                    Next i
                End If
            End If

            ' PreSheetTotalPageNum is the base added to the progress counts and the value at which
            ' each group's progress bar starts.
            PreSheetTotalPageNum = 0
            ' One slot per tab; only output-enabled tabs are written, with the group's own total
            ' before sequential numbering can replace it.
            ReDim m_ExcelPageNum(cAlbumMultiShow.m_AlbumTabNum - 1)
            For i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                If m_GroupTabOutPut(i) Then
                    ' Loads group i into the shared album state. Every call below in this
                    ' iteration works on that group, which is why each exit reloads the active
                    ' tab.
                    cAlbumMultiShow.AlbumMultiShowSetData(i)
                    ' Logo pictures are built for each group and removed by
                    ' DeleteHeaderFooterLogoPicture on each exit.
                    CreateHeaderFooterLogoPicture()
                    If Flag_MultiGroup Then
                        startPageNum = 1
                        endPageNum = GetGroupPageNum(i, CP)
                    End If
                    ' The group's own total: its full page count, page-roll adjusted when that
                    ' mode is on, then passed through IncTotalPageNum with the title settings.
                    SheetTotalPageNum = GetGroupPageNum(i, CP)
                    If m_FlagPageRoll Then
                        SheetTotalPageNum = GetPageRollAdjustedTotalPageNum(1, SheetTotalPageNum)
                    End If
                    Call IncTotalPageNum(SheetTotalPageNum, Flag_GroupTitle, cPublicVar.m_FlagGroupTitleShowNum)
                    'Print Every Sheet Range
                    If CP = cPrinterSetting.vbReportOutPut.MM_Print Then
                        ' For printing, the range is always page-roll adjusted, and
                        ' SetPageRangeWithCoverGroupTitle builds tmpPageRange from it for the
                        ' final SetCollatePrint call.
                        If startPageNum > endPageNum Then startPageNum = endPageNum
                        If endPageNum > m_TotalpageNum Then endPageNum = m_TotalpageNum
                        j = startPageNum
                        tmpendPageNum = endPageNum
                        tmpPageNum = GetPageRollAdjustedTotalPageNum(j, tmpendPageNum)
                        tmpendPageNum = j + tmpPageNum - 1
                        tmpPageRange = SetPageRangeWithCoverGroupTitle(j, tmpendPageNum)
                        tmpPageNum = tmpendPageNum - j + 1
                    Else
                        tmpPageNum = m_TotalpageNum
                        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                            'Group On/Off Print pages
                            If startPageNum > endPageNum Then
                                startPageNum = endPageNum
                            End If
                            If endPageNum > m_TotalpageNum Then
                                endPageNum = m_TotalpageNum
                            End If
                            j = startPageNum
                            tmpendPageNum = endPageNum
                        Else
                            If startPageNum > endPageNum Then
                                startPageNum = endPageNum
                            End If
                            If endPageNum > m_TotalpageNum Then
                                endPageNum = m_TotalpageNum
                            End If
                            j = startPageNum
                            tmpendPageNum = endPageNum
                        End If
                        ' tmpPageNum ends up as the number of pages this group draws, and becomes
                        ' the progress bar maximum.
                        tmpPageNum = tmpendPageNum - j + 1
                        If m_FlagPageRoll Then
                            tmpPageNum = GetPageRollAdjustedTotalPageNum(j, tmpendPageNum)
                            tmpendPageNum = j + tmpPageNum - 1
                        End If
                    End If
                    m_ExcelPageNum(i) = SheetTotalPageNum
                    FrmProgress_Step_No2 = tmpPageNum
                    If m_FlagPageNumSequence Then
                        If Flag_MultiGroup Then
                            SheetTotalPageNum = tmpTotalPageNum
                        End If
                    End If
                    'Group On/Off Print pages
                    SetExcelArray(i, tmpendPageNum)
                    Flag_MultiSheet = False
                    ' Flag_MultiSheet is read only when printing, where it goes to
                    ' SetCollatePrint; it is True when IsVirtualPrinter reports so for
                    ' XlsxReport1.
                    If IsVirtualPrinter(PrintPreviewForm.XlsxReport1) Then
                        Flag_MultiSheet = True
                    End If
                    ' Cleared for each group and checked before each page. DoEvents in the page
                    ' loop lets queued UI events run, so a change made while they run is seen at
                    ' the next page.
                    m_FlagBreak = False
                    ' At the last group this decides whether the progress form moves on to the
                    ' Excel save stage or is closed.
                    If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                        m_ProgressBarFrom = cDrawPicture.ProgressBarFrom.MM_ExcelSave
                    Else
                        m_ProgressBarFrom = cDrawPicture.ProgressBarFrom.MM_PrintPreview
                    End If
                    With frmProgressBar
                        If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                            If Not IsFormShown("frmProgressBar") Then
                                .Show(frmAlbum)
                            End If
                        Else
                            If Not IsFormShown("frmProgressBar") Then
                                .Show(frmAlbum)
                            End If
                        End If
                        ' Preview and print use the fixed ColPoint of 1.97; Excel save calls
                        ' SetExcelColPointAndRowFactorAndColfactor instead.
                        If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                            ColPoint = 1.97
                            .Text = "〈印刷プレビュー準備中〉"
                        ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                            Call SetExcelColPointAndRowFactorAndColfactor()
                            .Text = "〈Excelへの保存準備中〉"
                        Else
                            ColPoint = 1.97
                            .Text = "〈印刷準備中〉"
                        End If
                        .Refresh()
                        ' The bar runs from PreSheetTotalPageNum up to this group's page count;
                        ' the label starts at 1 of that count, and lblUnit adds the group position
                        ' from ShowGroupNum.
                        FrmProgress_Step_No = FrmProgress_Step_No2
                        .ProgressBar1.Maximum = FrmProgress_Step_No
                        .ProgressBar1.Value = PreSheetTotalPageNum
                        .Label1.Text = 1 & "/" & FrmProgress_Step_No
                        .lblUnit.Text = "ページ" & ShowGroupNum(i, totalValidGroupNum)
                    End With
                    ' i_Page starts at 1 for each group and goes, with Flag_Single, to
                    ' SetXlsxReportPageName for each page.
                    i_Page = 1
                    ' Only the first output-enabled group sets the preview options, creates the
                    ' workbook and draws the cover, so later groups add their pages to the same
                    ' workbook.
                    With PrintPreviewForm.XlsxReport1
                        'Group Printing at First Page Only
                        If i = GetMinGroupTabOutPutIndex() Then
                            If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                                .Option.ViewCaption = "印刷プレビュー "
                                .Option.ViewSaveButtonHide = True
                                .Option.DspMarginArea = True
                                .Option.ViewZoom = CType(-1, XlsxReport.XLSX_ZOOMMODE)
                            End If
                            .Start.Create(CType(2007, XlsxReport.XLSX_VERSION))
                            If FlagCoverPage Then
                                .Page.Begin("sheet1", "1")
                                Call PrintCoverDraw(CP)
                                .Page.Name = "表紙"
                                .Page.End()
                                tmCoverPage = tmCoverPage + 1
                            End If
                        End If
                        ' Without sequential numbering, SubTotalPrePage restarts at 0 for each
                        ' group; with it, the count carries on across groups.
                        If m_FlagPageNumSequence = False Then
                            SubTotalPrePage = 0
                        End If
                        ' The title page is drawn from the running totals before SetGroupTitleVar
                        ' is called with them. It is named from GetExcelSheetName with SheetNo 0,
                        ' plus the suffix (鑑).
                        If Flag_GroupTitle Then
                            .Page.Begin("sheet1", "1")
                            Call DrawGroupTitle(i, CP, j, Total_PrintPageNum, SheetTotalPageNum, SubTotalPrePage)
                            Call SetGroupTitleVar(Total_PrintPageNum, Flag_Group, SubTotalPrePage, Flag_GroupTitle)
                            .Page.Name = GetExcelSheetName(i, 0) & "(鑑)"
                            .Page.End()
                            tmCoverPage = tmCoverPage + 1
                        End If
                        If m_FlagPageRoll Then
                            ' In page-roll mode tmStartNum tracks the source page apart from k,
                            ' because an inserted blank page advances k without using a source
                            ' page.
                            tmStartNum = j
                        End If
                        ' SubTotalNextPage has no other assignment here, so the start number j -
                        ' SubTotalNextPage passed to each LayoutNSetting call depends on this
                        ' call.
                        Call SetPageNumOffset(SubTotalNextPage, Total_PrintPageNum, Flag_Group, Flag_GroupTitle)
                        ' In page-roll mode k is also raised inside the loop when a blank page is
                        ' inserted; changing a For counter in VB changes the following iteration,
                        ' so that output slot is skipped.
                        For k = j To tmpendPageNum
                            With frmProgressBar
                                ' When the next step would reach the maximum, the bar is lifted
                                ' one past it, set to the top and stepped back, and then the
                                ' maximum is restored. Example: maximum 5, value 4: maximum 6,
                                ' value 6, value 5, maximum 5, leaving the bar full at 5.
                                If .ProgressBar1.Value + 1 < FrmProgress_Step_No Then
                                    .ProgressBar1.Value += 1
                                Else
                                    .ProgressBar1.Maximum += 1
                                    .ProgressBar1.Value = .ProgressBar1.Maximum
                                    .ProgressBar1.Value -= 1
                                    .ProgressBar1.Maximum -= 1
                                    .ProgressBar1.Refresh()
                                End If
                                ' Shows pages done in this group plus the base. Example: j = 3, k
                                ' = 5 and a base of 0 show 3 over the step count.
                                .Label1.Text = k - j + 1 + PreSheetTotalPageNum & "/" & FrmProgress_Step_No
                                .lblUnit.Text = "ページ" & ShowGroupNum(i, totalValidGroupNum)
                            End With
                            System.Windows.Forms.Application.DoEvents()
                            .Page.Begin("sheet1", "1")
                            .Page.Attr.Center = CType(0, XlsxReport.XLSX_PAGECENTER)
                            ' tmCoverPage counts each content page begun here, plus the cover and
                            ' group title pages; it goes to the drawing routines and to
                            ' SetExcelFileProgressBar.
                            tmCoverPage = tmCoverPage + 1
                            temp_toppage = 0
                            ' Break path: the open page is ended first, then the progress and
                            ' preview forms are put away and the pictures, Excel variables, album
                            ' data and logos are released before leaving.
                            If m_FlagBreak Then
                                Beep()

                                .Page.End()

                                Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
                                frmProgressBar.Hide()
                                frmProgressBar.Close()
                                If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                                    PrintPreviewForm.Hide()
                                End If
                                System.Windows.Forms.Application.DoEvents()
                                Call ExCopyPictureClear()
                                Call EraseExcelVar()
                                Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
                                cAlbumLayout.m_FlagPrePrint = False
                                Call DeleteHeaderFooterLogoPicture()
                                Exit Sub
                            End If
                            If Not m_FlagPageRoll Then
                                ' The layout style is stored zero-based, so +1 selects Layout1 to
                                ' Layout4. Setting runs before Drawing with the same Temp_tm and
                                ' ColPoint2 variables, which get no other assignment here. A style
                                ' outside 0 to 3 draws nothing, but the page is still named and
                                ' ended.
                                Select Case cPublicVar.tmPageInfo(k).tmLayoutStyle + 1
                                    Case 1
                                        Call Layout1Setting(i, CP, j - SubTotalNextPage, k, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, SheetTotalPageNum, SubTotalPrePage)
                                        Call Layout1Drawing(i, CP, k, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, tmCoverPage, temp_toppage)

                                    Case 2
                                        Call Layout2Setting(i, CP, j - SubTotalNextPage, k, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, SheetTotalPageNum, SubTotalPrePage)
                                        Call Layout2Drawing(i, CP, k, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, tmCoverPage, temp_toppage)

                                    Case 3
                                        Call Layout3Setting(i, CP, j - SubTotalNextPage, k, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, SheetTotalPageNum, SubTotalPrePage)
                                        Call Layout3Drawing(i, CP, k, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, tmCoverPage, temp_toppage)

                                    Case 4
                                        Call Layout4Setting(i, CP, j - SubTotalNextPage, k, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, SheetTotalPageNum, SubTotalPrePage)
                                        Call Layout4Drawing(i, CP, k, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, tmCoverPage, temp_toppage)
                                End Select
                                Call SetXlsxReportPageName(PrintPreviewForm.XlsxReport1, Flag_Single, i_Page, i, k, tmpendPageNum)

                                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    ' For Excel save, Break is set on the cell recorded in
                                    ' emTotalCol and emTotalRow for page k of group i.
                                    .Pos(emTotalCol(i)(k), emTotalRow(i)(k), emTotalCol(i)(k), emTotalRow(i)(k)).Break = True
                                End If
                                .Page.End()
                            Else
                                ' Page-roll path: the layout and the Break cell come from source
                                ' page tmStartNum, while k is the output slot, so Setting and
                                ' Drawing receive both.
                                Select Case cPublicVar.tmPageInfo(tmStartNum).tmLayoutStyle + 1
                                    Case 1
                                        Call Layout1Setting(i, CP, j - SubTotalNextPage, tmStartNum, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, SheetTotalPageNum, SubTotalPrePage)
                                        Call Layout1Drawing(i, CP, tmStartNum, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, tmCoverPage, temp_toppage)
                                    Case 2
                                        Call Layout2Setting(i, CP, j - SubTotalNextPage, tmStartNum, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, SheetTotalPageNum, SubTotalPrePage)
                                        Call Layout2Drawing(i, CP, tmStartNum, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, tmCoverPage, temp_toppage)
                                    Case 3
                                        Call Layout3Setting(i, CP, j - SubTotalNextPage, tmStartNum, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, SheetTotalPageNum, SubTotalPrePage)
                                        Call Layout3Drawing(i, CP, tmStartNum, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, tmCoverPage, temp_toppage)
                                    Case 4
                                        Call Layout4Setting(i, CP, j - SubTotalNextPage, tmStartNum, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, SheetTotalPageNum, SubTotalPrePage)
                                        Call Layout4Drawing(i, CP, tmStartNum, k, Temp_tmL, Temp_tmU, Temp_tmR, Temp_tmD, ColPoint2, tmCoverPage, temp_toppage)
                                End Select
                                Call SetXlsxReportPageName(PrintPreviewForm.XlsxReport1, Flag_Single, i_Page, i, k, tmpendPageNum)
                                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    .Pos(emTotalCol(i)(tmStartNum), emTotalRow(i)(tmStartNum), emTotalCol(i)(tmStartNum), emTotalRow(i)(tmStartNum)).Break = True
                                End If
                                .Page.End()
                                ' After an odd slot, if the next source page has a different
                                ' layout, a blank page with one space at cell 0,0 is inserted and
                                ' k is advanced. Example: k = 3 with pages 3 and 4 differing gives
                                ' a blank slot 4, k becomes 4 and then 5 at Next, and source page
                                ' 4 lands on slot 5.
                                If (k Mod 2) = 1 Then
                                    If IsLayoutDifferent(tmStartNum, tmStartNum + 1) Then
                                        .Page.Begin("sheet1", "1")
                                        .Page.Attr.Center = CType(0, XlsxReport.XLSX_PAGECENTER)
                                        Call InsertPageRollSpacePage(CP, j, tmStartNum, tmpPageNum, SubTotalPrePage)
                                        .Pos(0, 0, 0, 0).Str = Space$(1)
                                        Call SetXlsxReportPageName(PrintPreviewForm.XlsxReport1, Flag_Single, i_Page, i, k, tmpendPageNum)
                                        .Page.End()
                                        k = k + 1
                                    End If
                                End If
                                tmStartNum = tmStartNum + 1
                            End If
                            ' Counts drawn source pages; an inserted blank page does not add to
                            ' it.
                            SubTotalPrePage = SubTotalPrePage + 1
                        Next
                        Call ExCopyPictureClear()
                        ' At the last output group the progress form either moves to the first
                        ' Excel save stage or, for preview and print, is closed.
                        If i = GetMaxGroupTabOutPutIndex() Then
                            If IsFormShown("frmProgressBar") Then
                                If m_ProgressBarFrom = cDrawPicture.ProgressBarFrom.MM_ExcelSave Then
                                    Call SetExcelSaveText(EnumExcelSaveStageKind.MM_FirstSave, "")
                                Else
                                    frmProgressBar.Close()
                                End If
                            End If
                        End If
                        If i = GetMaxGroupTabOutPutIndex() Then
                            ' The final output happens once, at the last output-enabled group, and
                            ' each branch leaves the group loop or the method from here.
                            .Option.OverFit = True
                            If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                                .Option.ViewPage = 1
                                .Out.PreView()
                                Exit For
                            ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                Call SetExcelFileProgressBar(tmCoverPage)
                                ' ErrorNo is checked after writing; a nonzero value shows the
                                ' component's message through ExcelSaveErrorMessage and cleans up
                                ' as the break path does.
                                .Out.File(tmpPath)
                                If PrintPreviewForm.XlsxReport1.ErrorNo <> 0 Then
                                    If IsFormShown("frmProgressBar") Then
                                        frmProgressBar.Close()
                                    End If
                                    Call ExcelSaveErrorMessage(PrintPreviewForm.XlsxReport1.ErrorMessage, PrintPreviewForm.XlsxReport1.ErrorNo)
                                    Call ExCopyPictureClear()
                                    EraseExcelVar()
                                    Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
                                    cAlbumLayout.m_FlagPrePrint = False
                                    Call DeleteHeaderFooterLogoPicture()
                                    Exit Sub
                                Else
                                    '// Excel Save
                                    frmAlbum.Cursor = Cursors.WaitCursor
                                    Dim nRow As Integer
                                    ' The counts span startPageNum to endPageNum, which in
                                    ' multi-group mode hold the last group's full range. nRow goes
                                    ' to SetInitProgressBar, and both counts go to 画像罫線オブジェクト描画2
                                    ' together with tmpPath and pages j to tmpendPageNum.
                                    nRow = cPrintAttr.GetTotalPicKosu(startPageNum, endPageNum)
                                    Call cPrintAttr.SetInitProgressBar(nRow)
                                    Dim pictotal As Integer
                                    pictotal = cPageAttribute.GetTotalObjectDrawPicNum(startPageNum, endPageNum)
                                    System.Windows.Forms.Application.DoEvents()
                                    frmAlbum.Cursor = Cursors.Default
                                    Call 画像罫線オブジェクト描画2(tmpPath, j, tmpendPageNum, nRow, pictotal)
                                    Call EraseExcelVar()
                                    Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
                                    cAlbumLayout.m_FlagPrePrint = False
                                    Call DeleteHeaderFooterLogoPicture()
                                    Exit Sub
                                End If
                            Else
                                ' Printing passes this group's page range string, the
                                ' virtual-printer flag and the caller's range to SetCollatePrint.
                                Call SetCollatePrint(PrintPreviewForm.XlsxReport1, tmpPageRange, Flag_MultiSheet, startPageNum, endPageNum, False)
                            End If
                            Exit For
                        End If
                    End With

                    '// 最終グループでない場合
                    System.Windows.Forms.Application.DoEvents()

                    '// 最終グループ時のEXCEL破棄書き込み。
                    If (i = GetMaxGroupTabOutPutIndex()) Then
                        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                            If PrintPreviewForm.XlsxReport1.ErrorNo = 0 Then
                                If m_FlagExcelOpen Then
                                    '// Excelオープン時
                                    frmAlbum.Cursor = Cursors.WaitCursor
                                    Dim ExcelApp As Excel.Application = New Excel.ApplicationClass
                                    Dim WorkObj As Excel.Workbooks = ExcelApp.Workbooks
                                    Dim ExcelObj As Excel.Workbook = WorkObj.Open(tmpPath)
                                    ExcelApp.Visible = True
                                    Dim nRet As Integer = FindWindow("XLMAIN", Nothing)
                                    Dim ret As Integer
                                    If nRet <> 0 Then ret = SetWindowPos(nRet, cAPIFunctions.HWND_TOP, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
                                    ExcelObj.Close(False)
                                    MRComObject(ExcelObj, False)
                                    MRComObject(WorkObj, False)
                                    ExcelApp.Quit()
                                    MRComObject(ExcelApp, False)
                                    frmAlbum.Cursor = Cursors.Default
                                Else
                                    MessageBox.Show("Excelへ保存しました", "〈Excelへの保存〉", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                End If
                            Else
                                MessageBox.Show(PrintPreviewForm.XlsxReport1.ErrorMessage, "〈Excelへの保存〉", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End If
                    End If
                    ' Adds each finished group's endPageNum; DrawGroupTitle and SetPageNumOffset
                    ' receive the running value for later groups.
                    Total_PrintPageNum = Total_PrintPageNum + endPageNum
                End If
            Next i
            ' Normal end, reached after the preview or when the loop finishes, with the same
            ' cleanup as the other exits.
            Call EraseExcelVar()
            Call DeleteHeaderFooterLogoPicture()
            Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
            cAlbumLayout.m_FlagPrePrint = False

        Catch ex As Exception
            ' An exception closes the progress form and reports the message titled by output kind;
            ' Excel save goes through ExcelSaveErrorMessage with the component's error number.
            ' Preview also hides the preview form, and all kinds run the usual cleanup.
            frmProgressBar.Close()
            If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                MessageBox.Show(ex.Message, "印刷プレビューエラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                PrintPreviewForm.Hide()
            ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                Call ExcelSaveErrorMessage(ex.Message, PrintPreviewForm.XlsxReport1.ErrorNo)
            Else
                MessageBox.Show(ex.Message, "印刷エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Call EraseExcelVar()
            Call DeleteHeaderFooterLogoPicture()
            Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
            cAlbumLayout.m_FlagPrePrint = False
            Call ExCopyPictureClear()
        End Try
    End Sub
    ''' <summary>
    ''' Sets the paper size and orientation of the open XlsxReport1 page from a paper code of 0 to 4
    ''' and tmFlagTY. A tmFlagTY of 0, the case marked landscape in InsertPageRollSpacePage, passes
    ''' orientation value 2; any other value passes 0. Codes 0 to 3 choose a fixed XLSX_PAPERSIZE
    ''' value; code 4 sets only the orientation and then a free size from mUserTate, mUserYoko and
    ''' m_UserPaperName. Any other code changes nothing.
    ''' </summary>
    Public Sub SetVBReportPaperSize(ByVal tmpFlagPaperSize As Integer, ByVal tmFlagTY As Integer)
        With PrintPreviewForm.XlsxReport1
            Select Case tmpFlagPaperSize
                Case 0
                    If tmFlagTY = 0 Then
                        .Page.Attr.Size(CType(2, XlsxReport.XLSX_ORIENTATION), , CType(9, XlsxReport.XLSX_PAPERSIZE))
                    Else
                        .Page.Attr.Size(CType(0, XlsxReport.XLSX_ORIENTATION), , CType(9, XlsxReport.XLSX_PAPERSIZE))
                    End If
                Case 1
                    If tmFlagTY = 0 Then
                        .Page.Attr.Size(CType(2, XlsxReport.XLSX_ORIENTATION), , CType(8, XlsxReport.XLSX_PAPERSIZE))
                    Else
                        .Page.Attr.Size(CType(0, XlsxReport.XLSX_ORIENTATION), , CType(8, XlsxReport.XLSX_PAPERSIZE))
                    End If
                Case 2
                    If tmFlagTY = 0 Then
                        .Page.Attr.Size(CType(2, XlsxReport.XLSX_ORIENTATION), , CType(12, XlsxReport.XLSX_PAPERSIZE))
                    Else
                        .Page.Attr.Size(CType(0, XlsxReport.XLSX_ORIENTATION), , CType(12, XlsxReport.XLSX_PAPERSIZE))
                    End If
                Case 3
                    If tmFlagTY = 0 Then
                        .Page.Attr.Size(CType(2, XlsxReport.XLSX_ORIENTATION), , CType(13, XlsxReport.XLSX_PAPERSIZE))
                    Else
                        .Page.Attr.Size(CType(0, XlsxReport.XLSX_ORIENTATION), , CType(13, XlsxReport.XLSX_PAPERSIZE))
                    End If
                Case 4
                    If tmFlagTY = 0 Then
                        .Page.Attr.Size(CType(2, XlsxReport.XLSX_ORIENTATION))
                    Else
                        .Page.Attr.Size(CType(0, XlsxReport.XLSX_ORIENTATION))
                    End If
                    .Page.Attr.SizeFree(CDbl(mUserTate), CDbl(mUserYoko), m_UserPaperName)
            End Select
        End With
    End Sub
End Module
