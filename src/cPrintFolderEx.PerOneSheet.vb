' Builds the 袋とじ output for the album groups, one report sheet per run of pages, and sends it to
' print preview, an Excel file or the printer, depending on CP. GetAdjustedTotalPageNum turns a
' source page range into a count of output units by pairing adjacent pages of the same layout.
' SetTotalPageNumFor袋とじ adds room for a numbered group title. The main routine totals units across
' groups for continuous numbering, then for each output group switches the module's data to it,
' adds cover, title and page sheets to the one XlsxReport1 report, and at the last group previews,
' saves or prints.
Partial Module cPrintFolderEx
    ' 通番管理

    Public Function GetAdjustedTotalPageNum(ByVal startPageNum As Integer, ByVal endPageNum As Integer) As Integer
        ' Counts output units from startPageNum to endPageNum. When IsLayoutDifferent returns True
        ' for a page and the next one, that page is a unit on its own; otherwise the page and the
        ' next form one unit. The main routine uses this count as each group's unit total and as
        ' the unit-based end of its drawing loop.
        Dim cnt As Integer
        Dim pageNum As Integer = startPageNum

        cnt = 0

        ' The Do body runs at least once, so a one-page range still gives 1. Example, pages 1 to 5
        ' all alike: 1→3 (cnt 1), then 3→5 (cnt 2); 5 is not ≤ 4, so the loop stops.
        Do
            If cPageAttribute.IsLayoutDifferent(pageNum, pageNum + 1) = True Then
                pageNum = pageNum + 1
            Else
                pageNum = pageNum + 2
            End If
            cnt = cnt + 1
        Loop While pageNum <= endPageNum - 1

        ' A lone page left exactly at endPageNum still needs its own unit. In the example, pageNum
        ' is 5 = endPageNum, so the result is 3. With pages 1 to 4, pageNum ends at 5 and the
        ' result stays 2.
        If pageNum = endPageNum Then
            cnt = cnt + 1
        End If

        GetAdjustedTotalPageNum = cnt

    End Function


#Region "袋とじ"

    ''' <summary>
    ''' Adds the group title's share to a running page total, but only when the title is shown and
    ''' carries a number; otherwise the total is unchanged. FlagHalfPageCount True adds 2 instead of
    ''' 1. The main routine passes False when sizing totals and True when advancing the title's
    ''' starting number.
    ''' </summary>
    Public Sub SetTotalPageNumFor袋とじ(ByRef tmpTotalPageNum As Integer, ByVal tmpFlagShowGroupTitle As Boolean, _
    ByVal tmpFlagGroupTitleShowNum As Boolean, Optional ByVal FlagHalfPageCount As Boolean = False)

        If tmpFlagShowGroupTitle = True Then
            If tmpFlagGroupTitleShowNum = True Then
                If FlagHalfPageCount = False Then
                    tmpTotalPageNum = tmpTotalPageNum + 1
                Else
                    tmpTotalPageNum = tmpTotalPageNum + 2
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' 印刷プレビュー、Excel保存、印刷清書を行う関数（1Sheetに１ページ作成）
    ''' </summary>
    ''' <param name="CP"></param>
    ''' <param name="tmpPath"></param>
    ''' <param name="startPageNum"></param>
    ''' <param name="endPageNum"></param>
    ''' <remarks></remarks>
    Public Sub Print_Preview_ExcelSaveFor袋とじPerOneSheet(ByVal CP As cPrinterSetting.vbReportOutPut, Optional ByVal tmpPath As String = "", _
    Optional ByVal startPageNum As Integer = 0, Optional ByVal endPageNum As Integer = 0, _
    Optional ByRef nCopies As Integer = 0)

        ' The two Original values hold the clamped range for the current group. After
        ' GetAdjustedTotalPageNum the end is rewritten in units, so intJ below counts output units
        ' while intM tracks source pages in tmPageInfo.
        Dim endPageNumOriginal As Integer
        Dim startPageNumOriginal As Integer

        Dim intI As Integer
        Dim intJ As Integer
        Dim intK As Integer
        Dim intL As Integer
        Dim intM As Integer
        Dim intN As Integer

        Dim intTmpEndPageNum As Integer

        Dim intTmpLayoutNum As Integer

        Dim intStartPageNumForSheetName As Integer

        Dim intStartPageNumForExcelSave As Integer
        Dim intSheetCount As Integer

        Dim intTatefu As Integer

        Dim sngPicW As Single
        Dim sngPicH As Single
        Dim sngPicTop As Single
        Dim sngPicLeft As Single

        Dim intMarginCenter As Integer
        Dim strExcelFile As String = String.Empty

        Dim intTotalCol As Integer
        Dim intTotalRow As Integer
        Dim intCurrentCol As Integer

        Dim intTotalValidGroupNum As Integer '印刷したいグループの総数を求める
        Dim intNumber As Integer

        Dim intProgressBarCount As Integer

        Dim FlagBak As Boolean
        Dim FlagVirtualPrinter As Boolean
        Dim intAdjustedTotalPageNum As Integer

        Dim intPageNum As Integer = 0

        Dim intAllGroupPageNum As Integer

        Dim intTotalPicKosu As Integer
        Dim intTotalDrawableObjectNum As Integer

        Dim FlagCoverExist As Boolean
        Dim FlagGroupTitleExist As Boolean

        Dim FlagPrintMultiGroup As Boolean

        ' Decides whether each group is printed over its full range (1 to its page count) or over
        ' the caller's startPageNum and endPageNum as passed.
        FlagPrintMultiGroup = cPageAttribute.IsMultiGroup()

        intStartPageNumForExcelSave = 0

        FlagBak = False

        Try

            ' Leaves before any state is changed, so m_FlagPrePrint and the Excel variables are
            ' untouched on this path.
            If m_FlagDraw = True Then Exit Sub


            ' Stays True for the whole run; each exit below sets it back to False.
            m_FlagPrePrint = True '全てのプレビューの描画を防止0910

            'まず、表紙とグループ鑑を使うかチェック


            SetCoverAndGroupCover(CP, FlagCoverExist, FlagGroupTitleExist)

            ' Number of groups to output; ShowGroupNum combines it with intK for the progress
            ' label.
            intTotalValidGroupNum = GetTotalValidGroupNum()

            AlbumMultiShowRestoreData(m_AlbumTabIndex) ' 配列の大きさを元に戻す 2/20

            ' Prepares the module's Excel arrays; EraseExcelVar releases them on each exit below.
            InitializeExcelVar()

            intAllGroupPageNum = 0


            ' First pass, only for continuous numbering across several groups. It sums each output
            ' group's unit count, plus one page for a numbered title, into intAllGroupPageNum,
            ' which later replaces the per-group total given to the drawing calls.
            If m_FlagPageNumSequence = True Then
                If FlagPrintMultiGroup = True Then

                    For intK = 0 To m_AlbumTabNum - 1

                        If m_GroupTabOutPut(intK) = True Then

                            ' Switches the module's page data to group intK. The main loop repeats
                            ' this before drawing each group, and the exits call it again with
                            ' m_AlbumTabIndex.
                            AlbumMultiShowSetData(intK)

                            startPageNum = 1
                            endPageNum = GetGroupPageNum(intK, CP)

                            ' All three modes clamp the same way: start is lowered to end if it is
                            ' above it, then end is capped at m_TotalpageNum. Example: a 12-page
                            ' group with m_TotalpageNum 10 gives 1..10.
                            If CP = cPrinterSetting.vbReportOutPut.MM_Print Then
                                ' 20101019ここを訂正
                                If startPageNum > endPageNum Then startPageNum = endPageNum

                                If endPageNum > m_TotalpageNum Then
                                    endPageNum = m_TotalpageNum
                                End If

                                startPageNumOriginal = startPageNum
                                endPageNumOriginal = endPageNum
                                intAllGroupPageNum = intAllGroupPageNum + GetAdjustedTotalPageNum(startPageNumOriginal, endPageNumOriginal)
                            Else
                                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    ' 20101019ここを訂正
                                    If startPageNum > endPageNum Then startPageNum = endPageNum

                                    If endPageNum > m_TotalpageNum Then
                                        endPageNum = m_TotalpageNum
                                    End If

                                    startPageNumOriginal = startPageNum
                                    endPageNumOriginal = endPageNum
                                Else
                                    ' 20101019ここを訂正
                                    If startPageNum > endPageNum Then startPageNum = endPageNum

                                    If endPageNum > m_TotalpageNum Then
                                        endPageNum = m_TotalpageNum
                                    End If

                                    startPageNumOriginal = startPageNum
                                    endPageNumOriginal = endPageNum
                                End If
                                intAllGroupPageNum = intAllGroupPageNum + GetAdjustedTotalPageNum(startPageNumOriginal, endPageNumOriginal)
                            End If

                            ' Counts one extra page per group for its numbered title.
                            SetTotalPageNumFor袋とじ(intAllGroupPageNum, FlagGroupTitleExist, m_FlagGroupTitleShowNum, False)

                        End If

                    Next intK

                End If
            End If

            '通し番号 end


            intNumber = 0


            ' One entry per tab. Each output group stores its own unit count plus title, set
            ' before any continuous-numbering override.
            ReDim m_ExcelPageNum(m_AlbumTabNum - 1)

            For intK = 0 To m_AlbumTabNum - 1
                If m_GroupTabOutPut(intK) = True Then

                    AlbumMultiShowSetData(intK) '

                    ' Logo pictures are created per group; DeleteHeaderFooterLogoPicture removes
                    ' them on the exits.
                    CreateHeaderFooterLogoPicture()

                    '*******************

                    '通し番号 start

                    If FlagPrintMultiGroup = True Then
                        ' With several groups, each one prints in full. With one group the
                        ' caller's startPageNum and endPageNum stay, so a partial range is
                        ' possible.
                        startPageNum = 1
                        endPageNum = GetGroupPageNum(intK, CP)
                    End If

                    '通し番号 end

                    'ここを今回変更 2/15
                    intStartPageNumForSheetName = GetGroupPageNum(intK, CP)

                    ' Converted from source pages to units, and the title is added on the next
                    ' line. For example, a 5-page group of one layout gives 3, or 4 with a
                    ' numbered title.
                    intStartPageNumForSheetName = GetAdjustedTotalPageNum(1, intStartPageNumForSheetName)

                    SetTotalPageNumFor袋とじ(intStartPageNumForSheetName, FlagGroupTitleExist, m_FlagGroupTitleShowNum, False)

                    'ここを今回変更 2/15

                    If CP = cPrinterSetting.vbReportOutPut.MM_Print Then
                        ' 20101019ここを訂正
                        If startPageNum > endPageNum Then startPageNum = endPageNum

                        If endPageNum > m_TotalpageNum Then
                            endPageNum = m_TotalpageNum
                        End If

                        startPageNumOriginal = startPageNum
                        endPageNumOriginal = endPageNum

                        ' Example: pages 1..5 in one layout give 3 units, so the unit range
                        ' becomes 1..3.
                        intAdjustedTotalPageNum = GetAdjustedTotalPageNum(startPageNumOriginal, endPageNumOriginal)

                        endPageNumOriginal = startPageNumOriginal + intAdjustedTotalPageNum - 1


                        ' Only the print mode sets strExcelFile; it is handed to SetCollatePrint
                        ' at the end.
                        strExcelFile = SetPageRangeWithCoverGroupTitle(startPageNumOriginal, endPageNumOriginal)
                        ' 複数グループの印刷の処理はここから（1回印刷が完了したという意味かも）2/24

                    Else

                        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                            ' 20101019ここを訂正
                            If startPageNum > endPageNum Then startPageNum = endPageNum

                            If endPageNum > m_TotalpageNum Then
                                endPageNum = m_TotalpageNum
                            End If

                            startPageNumOriginal = startPageNum
                            endPageNumOriginal = endPageNum
                        Else
                            ' 20101019ここを訂正
                            If startPageNum > endPageNum Then startPageNum = endPageNum

                            If endPageNum > m_TotalpageNum Then
                                endPageNum = m_TotalpageNum
                            End If

                            startPageNumOriginal = startPageNum
                            endPageNumOriginal = endPageNum
                        End If

                        intAdjustedTotalPageNum = GetAdjustedTotalPageNum(startPageNumOriginal, endPageNumOriginal)
                        endPageNumOriginal = startPageNumOriginal + intAdjustedTotalPageNum - 1

                    End If

                    m_ExcelPageNum(intK) = intStartPageNumForSheetName


                    ' The progress bar maximum is this group's unit count, not its source page
                    ' count.
                    intSheetCount = intAdjustedTotalPageNum

                    If m_FlagPageNumSequence = True Then
                        If FlagPrintMultiGroup = True Then
                            ' With continuous numbering across groups, the drawing calls receive
                            ' the grand total from the first pass instead of this group's count.
                            intStartPageNumForSheetName = intAllGroupPageNum
                        End If
                    End If

                    SetExcelArray(intK, endPageNumOriginal)


                    '*******************

                    ReDim Preserve tmPageInfo(m_TotalpageNum + 1)

                    ' Adds one slot after the last page, holding a copy of the last page's info,
                    ' so an index of m_TotalpageNum + 1 is in range during drawing. ReDim Preserve
                    ' back to m_TotalpageNum removes it again.
                    tmPageInfo(m_TotalpageNum + 1) = tmPageInfo(m_TotalpageNum)

                    intMarginCenter = 5
                    FlagVirtualPrinter = False

                    ' The result is passed to SetCollatePrint in print mode.
                    If IsVirtualPrinter(PrintPreviewForm.XlsxReport1) = True Then
                        FlagVirtualPrinter = True
                    End If

                    m_FlagBreak = False
                    FlagBak = False

                    ' Selects which progress text applies. At the last group, MM_ExcelSave keeps
                    ' the bar open for the save stages, while the other modes close it.
                    If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                        m_ProgressBarFrom = ProgressBarFrom.MM_ExcelSave
                    Else
                        m_ProgressBarFrom = ProgressBarFrom.MM_PrintPreview
                    End If


                    Dim fm As frmProgressBar

                    fm = frmProgressBar

                    ' Preview does not show the bar here; the updates below still go to the
                    ' frmProgressBar default instance.
                    If CP <> cPrinterSetting.vbReportOutPut.MM_Preview Then
                        If IsFormShown("frmProgressBar") = False Then
                            fm.Show(frmAlbum)
                        End If
                    End If

                    ' ColPoint is fixed at 1.97 for preview and print. Excel save computes it,
                    ' along with the row and column factors, in
                    ' SetExcelColPointAndRowFactorAndColfactor.
                    If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then

                        ColPoint = 1.97F

                        fm.Text = "〈印刷プレビュー準備中〉"

                    Else
                        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then

                            SetExcelColPointAndRowFactorAndColfactor() 'Excel用の行高さ調整係数もここできめている

                            SetExcelSaveText(EnumExcelSaveStageKind.MM_SavePrepare, "")

                        Else
                            ColPoint = 1.97F

                            fm.Text = "〈印刷準備中〉"
                        End If
                    End If

                    fm.Refresh()

                    intProgressBarCount = intSheetCount
                    fm.ProgressBar1.Maximum = intProgressBarCount


                    fm.ProgressBar1.Value = intNumber
                    fm.Label1.Text = 1 & "/" & intProgressBarCount
                    fm.lblUnit.Text = "ページ" & ShowGroupNum(intK, intTotalValidGroupNum)

                    ' Drops only the local reference; later code uses frmProgressBar directly.
                    fm = Nothing


                    'ここから
                    intL = 1

                    ' intM is the source page being drawn. It moves by 2 for a pair and by 1 for a
                    ' single page.
                    intM = startPageNumOriginal
                    intN = startPageNumOriginal

                    With PrintPreviewForm.XlsxReport1

                        ''一回目の時の処理

                        If intK = GetMinGroupTabOutPutIndex() Then

                            ' Runs only for the first output group. Viewer options are set,
                            ' Start.Create makes the one report that every later group adds sheets
                            ' to, and the cover goes in first.
                            If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then '印刷プレビュー


                                .Option.ViewCaption = "印刷プレビュー "
                                .Option.ViewSaveButtonHide = True
                                .Option.DspMarginArea = True
                                .Option.ViewZoom = XlsxReport.XLSX_ZOOMMODE.XLSX_ZOOMMODE_AUTO
                            End If

                            '必ず行う

                            .Start.Create(XlsxReport.XLSX_VERSION.XLSX_VERSION_2007)

                            '表紙の印刷
                            If FlagCoverExist = True Then
                                .Page.Begin("sheet1", "1")
                                PrintCoverDrawFor袋とじ(CP)
                                .Page.Name = "表紙"
                                .Page.End()
                                ' intPageNum counts each sheet emitted across groups, cover and
                                ' titles included; SetExcelFileProgressBar receives it.
                                intPageNum = intPageNum + 1
                            End If

                            '一回目の時の処理　終了

                        End If

                        'グループ鑑の印刷
                        If FlagGroupTitleExist = True Then

                            ' Each group gets its own title sheet, numbered from
                            ' intStartPageNumForExcelSave + 1.
                            .Page.Begin("sheet1", "1")
                            PrintGroupTitleDrawFor袋とじ(intK, CP, intStartPageNumForExcelSave + 1, intStartPageNumForSheetName)

                            ' Moves the title numbering on by 2 when the title is numbered.
                            SetTotalPageNumFor袋とじ(intStartPageNumForExcelSave, FlagGroupTitleExist, m_FlagGroupTitleShowNum, True)

                            .Page.Name = GetExcelSheetName(intK, 0) & "(鑑)"
                            .Page.End()
                            intPageNum = intPageNum + 1
                        End If

                        '******

                        For intJ = startPageNumOriginal To endPageNumOriginal

                            intPageNum = intPageNum + 1

                            .Page.Begin("sheet1", "1")

                            ' The default is no centering; only Excel save with m_FlagPageFolder
                            ' changes it below.
                            .Page.Attr.Center = XlsxReport.XLSX_PAGECENTER.XLSX_PAGECENTER_NONE 'Excel保存時の中心位置を設定
                            'ユーザー定義コマンドのXlsxPageEndに関係しているらしい


                            intCurrentCol = 0

                            ' tmLayoutStyle is zero-based: styles 0 to 3 select Layout1 to
                            ' Layout4, and other values match no Case.
                            intTmpLayoutNum = tmPageInfo(intM).tmLayoutStyle + 1

                            ' intTatefu 0 takes the horizontal choices for centering, landscape
                            ' paper and column breaks; any other value takes the vertical ones.
                            intTatefu = cPageAttribute.GetFlagTY(intM)

                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageFolder = True Then
                                If m_FlagPageFolder = True Then


                                    If intTatefu = 0 Then
                                        '袋とじ
                                        .Page.Attr.Center = XlsxReport.XLSX_PAGECENTER.XLSX_PAGECENTER_HORZ 'Excel保存時の中心位置を設定
                                    Else
                                        .Page.Attr.Center = XlsxReport.XLSX_PAGECENTER.XLSX_PAGECENTER_VERT 'Excel保存時の中心位置を設定
                                    End If



                                End If

                            End If


                            Select Case intTmpLayoutNum

                                Case 1

                                    ' Each setting call receives the group, mode, unit and page.
                                    ' The four picture metrics are then passed unchanged to the
                                    ' matching drawing calls.
                                    Layout1SettingFor袋とじ(intK, CP, intJ, intM, sngPicW, sngPicH, sngPicTop, sngPicLeft)

                                Case 2

                                    Layout2SettingFor袋とじ(intK, CP, intJ, intM, sngPicW, sngPicH, sngPicTop, sngPicLeft)

                                Case 3

                                    Layout3SettingFor袋とじ(intK, CP, intJ, intM, sngPicW, sngPicH, sngPicTop, sngPicLeft)

                                Case 4

                                    Layout4SettingFor袋とじ(intK, CP, intJ, intM, sngPicW, sngPicH, sngPicTop, sngPicLeft)

                            End Select

                            intTotalCol = emTotalCol(intK)(intJ)
                            intTotalRow = emTotalRow(intK)(intJ)

                            intTmpEndPageNum = 0

                            ' Draws consecutive units onto this one sheet, stacked by rows, for as
                            ' long as pages keep pairing in the same layout. intTmpEndPageNum
                            ' counts the units added after the first.
                            Do

                                With frmProgressBar
                                    If .ProgressBar1.Value + 1 < intProgressBarCount Then
                                        .ProgressBar1.Value = .ProgressBar1.Value + 1
                                    Else
                                        ' At the end of the range, the maximum is raised by one,
                                        ' the value is set to it and stepped back, and the maximum
                                        ' is restored. This leaves Value equal to the original
                                        ' Maximum; moving the value backward draws the bar at once
                                        ' instead of animating it.
                                        .ProgressBar1.Maximum = .ProgressBar1.Maximum + 1
                                        .ProgressBar1.Value = .ProgressBar1.Maximum
                                        .ProgressBar1.Value = .ProgressBar1.Value - 1
                                        .ProgressBar1.Maximum = .ProgressBar1.Maximum - 1
                                        .ProgressBar1.Refresh()
                                    End If

                                    ''新発想のプログレスバーを使う
                                    .Label1.Text = (intJ + intTmpEndPageNum - startPageNumOriginal + 1 + intNumber) & "/" & intProgressBarCount
                                    .lblUnit.Text = "ページ" & ShowGroupNum(intK, intTotalValidGroupNum)
                                End With

                                ' Lets pending UI events run before m_FlagBreak is checked.
                                System.Windows.Forms.Application.DoEvents()

                                '中断を調べる

                                If m_FlagBreak = True Then
                                    ' Cancel: closes the open sheet and undoes the per-run state,
                                    ' as the other exits do, before leaving.
                                    Beep()
                                    .Page.End()
                                    frmProgressBar.Hide()
                                    frmProgressBar.Close()
                                    If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                                        PrintPreviewForm.Hide()
                                    End If
                                    System.Windows.Forms.Application.DoEvents()
                                    EraseExcelVar() '2/28
                                    ReDim Preserve tmPageInfo(m_TotalpageNum)
                                    AlbumMultiShowSetData(m_AlbumTabIndex)

                                    m_FlagPrePrint = False
                                    DeleteHeaderFooterLogoPicture()
                                    Exit Sub
                                End If
                                '******************

                                If cPageAttribute.IsLayoutDifferent(intM, intM + 1) = False Then

                                    ' Page intM pairs with intM+1: both halves are drawn with
                                    ' mTate and mYoko as one unit of emTotalRow rows.
                                    .Page.Start(1, emTotalRow(intK)(intJ + intTmpEndPageNum))

                                    Select Case intTmpLayoutNum

                                        Case 1

                                            Layout1DrawingFor袋とじ(intK, CP, mTate, mYoko, intJ + intTmpEndPageNum, intM, sngPicW, sngPicH, sngPicTop, sngPicLeft, intStartPageNumForExcelSave, intStartPageNumForSheetName, intPageNum, intCurrentCol)

                                        Case 2

                                            Layout2DrawingFor袋とじ(intK, CP, mTate, mYoko, intJ + intTmpEndPageNum, intM, sngPicW, sngPicH, sngPicTop, sngPicLeft, intStartPageNumForExcelSave, intStartPageNumForSheetName, intPageNum, intCurrentCol)

                                        Case 3

                                            Layout3DrawingFor袋とじ(intK, CP, mTate, mYoko, intJ + intTmpEndPageNum, intM, sngPicW, sngPicH, sngPicTop, sngPicLeft, intStartPageNumForExcelSave, intStartPageNumForSheetName, intPageNum, intCurrentCol)

                                        Case 4

                                            Layout4DrawingFor袋とじ(intK, CP, mTate, mYoko, intJ + intTmpEndPageNum, intM, sngPicW, sngPicH, sngPicTop, sngPicLeft, intStartPageNumForExcelSave, intStartPageNumForSheetName, intPageNum, intCurrentCol)

                                    End Select


                                    .Page.Next(True)

                                    ' Adds the unit's row count, so intCurrentCol holds the rows
                                    ' already used on this sheet and is passed to the next drawing
                                    ' call.
                                    intCurrentCol = intCurrentCol + emTotalRow(intK)(intJ + intTmpEndPageNum)


                                    ' With units left, a layout change at intM+2 ends the sheet so
                                    ' the next pair starts a new one; otherwise InputExcelVar gets
                                    ' the next and current unit and the loop stays on this sheet.
                                    ' Example: pages 1–6 in one layout give unit range 1..3; all
                                    ' three units land on one sheet, and intTmpEndPageNum ends at
                                    ' 3.
                                    If intJ + intTmpEndPageNum < endPageNumOriginal Then
                                        If cPageAttribute.IsLayoutDifferent(intM, intM + 2) = True Then
                                            intM = intM + 2
                                            intN = intM
                                            Exit Do
                                        End If
                                        InputExcelVar(intK, intJ + intTmpEndPageNum + 1, intJ + intTmpEndPageNum)
                                    End If

                                    ' On the last unit the count still increases; this ends the
                                    ' loop and is undone after it.
                                    intM = intM + 2
                                    intTmpEndPageNum = intTmpEndPageNum + 1
                                Else

                                    ' Page intM stands alone. It is drawn with 0, 0 in place of
                                    ' mTate and mYoko, a space is written into one cell, and the
                                    ' sheet ends after this unit.
                                    .Page.Start(1, emTotalRow(intK)(intJ + intTmpEndPageNum))

                                    'スペースを書く

                                    Select Case intTmpLayoutNum

                                        Case 1

                                            Layout1DrawingFor袋とじ(intK, CP, 0, 0, intJ + intTmpEndPageNum, intM, sngPicW, sngPicH, sngPicTop, sngPicLeft, intStartPageNumForExcelSave, intStartPageNumForSheetName, intPageNum, intCurrentCol)

                                        Case 2

                                            Layout2DrawingFor袋とじ(intK, CP, 0, 0, intJ + intTmpEndPageNum, intM, sngPicW, sngPicH, sngPicTop, sngPicLeft, intStartPageNumForExcelSave, intStartPageNumForSheetName, intPageNum, intCurrentCol)

                                        Case 3

                                            Layout3DrawingFor袋とじ(intK, CP, 0, 0, intJ + intTmpEndPageNum, intM, sngPicW, sngPicH, sngPicTop, sngPicLeft, intStartPageNumForExcelSave, intStartPageNumForSheetName, intPageNum, intCurrentCol)

                                        Case 4

                                            Layout4DrawingFor袋とじ(intK, CP, 0, 0, intJ + intTmpEndPageNum, intM, sngPicW, sngPicH, sngPicTop, sngPicLeft, intStartPageNumForExcelSave, intStartPageNumForSheetName, intPageNum, intCurrentCol)

                                    End Select

                                    .get_Pos(0, intTotalCol, 0, intTotalCol).Str = Space(1)

                                    .Page.Next(True)

                                    intCurrentCol = intCurrentCol + emTotalRow(intK)(intJ + intTmpEndPageNum)

                                    ' A single page uses up one source page instead of two.
                                    intM = intM + 1
                                    intN = intM
                                    Exit Do
                                End If
                            Loop While intJ + intTmpEndPageNum <= endPageNumOriginal

                            ' Moves the For counter past the units stacked on this sheet. When the
                            ' loop ran past endPageNumOriginal, intTmpEndPageNum drops back to the
                            ' number of extra units (2 in the pages 1–6 example), which the break
                            ' loops below use as their upper bound.
                            intJ = intJ + intTmpEndPageNum
                            If intJ > endPageNumOriginal Then intTmpEndPageNum = intTmpEndPageNum - 1

                            ''Excel保存時、もしも奇数ページだったら最後は空白ページになっている。その処理
                            ''奇数ページだったら次のシートへは移動しない

                            'ここから
                            SetXlsxReportPageName(PrintPreviewForm.XlsxReport1, FlagBak, intL, intK, intJ, endPageNumOriginal)

                            ' Roll layout for Excel save: paper size 1 is A4 and 2 is B4,
                            ' landscape when intTatefu is 0 and portrait otherwise; other sizes
                            ' set no paper.
                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageRollExcelSave = True Then

                                Select Case m_FlagPaperSize

                                    Case 1
                                        If intTatefu = 0 Then
                                            .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XLSX_ORIENTATION_LANDSCAPE, , XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4_Short_Edge)
                                        Else
                                            .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XLSX_ORIENTATION_PORTRAIT, , XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4_Short_Edge)
                                        End If


                                    Case 2

                                        If intTatefu = 0 Then
                                            .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XLSX_ORIENTATION_LANDSCAPE, , XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4_Short_Edge)
                                        Else
                                            .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XLSX_ORIENTATION_PORTRAIT, , XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4_Short_Edge)
                                        End If


                                        'Break処理をしなくてはならないセルも記録しておく必要

                                End Select

                                If intTatefu = 0 Then
                                    ' Top and bottom margins are reduced by intMarginCenter, which
                                    ' is 5.
                                    .Page.Attr.Margin(tmL, tmR, tmU - intMarginCenter, tmD - intMarginCenter)

                                    For intI = 0 To intTmpEndPageNum

                                        ' For each stacked unit i, Break is set at the middle and
                                        ' the last column on the unit's last row,
                                        ' intTotalRow*(i+1). Example: 21 columns and 40 rows give
                                        ' columns 11 and 21 on rows 40, 80 and so on. With 20
                                        ' columns, 19/2+1 is 10.5, which VB rounds to 10.
                                        .get_Pos(CInt((intTotalCol - 1) / 2 + 1), intTotalRow + intTotalRow * intI, (intTotalCol - 1) / 2 + 1, intTotalRow + intTotalRow * intI).Break = True
                                        .get_Pos(intTotalCol, intTotalRow + intTotalRow * intI, intTotalCol, intTotalRow + intTotalRow * intI).Break = True
                                    Next intI

                                Else ''縦縁の処理

                                    .Page.Attr.Margin(tmL, tmR, tmU - intMarginCenter, tmD - intMarginCenter)

                                    For intI = 0 To intTmpEndPageNum
                                        ' Vertical case: Break is set in the last column at each
                                        ' unit's middle row and last row. For example, 40 rows
                                        ' give 20.5, rounded to 20, and 40 for the first unit.
                                        .get_Pos(intTotalCol, (intTotalRow - 1) / 2 + 1 + intTotalRow * intI, intTotalCol, (intTotalRow - 1) / 2 + 1 + intTotalRow * intI).Break = True
                                        .get_Pos(intTotalCol, intTotalRow + intTotalRow * intI, intTotalCol, intTotalRow + intTotalRow * intI).Break = True
                                    Next intI
                                End If

                                ' Fixes the order in which the split parts of the sheet are paged.
                                .Page.Attr.PageOrder = XlsxReport.XLSX_PAGEORDER.XLSX_PAGEORDER_RIGHT_DOWN
                            Else
                                ' A plain folded Excel save marks only the last cell of each unit.
                                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageFolderExcelSave = True Then

                                    For intI = 0 To intTmpEndPageNum
                                        .get_Pos(intTotalCol, intTotalRow + intTotalRow * intI, intTotalCol, intTotalRow + intTotalRow * intI).Break = True
                                    Next intI
                                End If
                            End If
                            '20100624

                            .Page.End()

                        Next intJ

                        ' Runs after each group's sheets are finished.
                        ExCopyPictureClear()


                        '＃＃＃＃＃
                        If intK = GetMaxGroupTabOutPutIndex() Then
                            ' At the last group, Excel save keeps the bar open and moves it to the
                            ' first-save stage text; the other modes close it.
                            If IsFormShown("frmProgressBar") = True Then
                                If m_ProgressBarFrom = ProgressBarFrom.MM_ExcelSave Then
                                    SetExcelSaveText(EnumExcelSaveStageKind.MM_FirstSave, "")
                                Else
                                    frmProgressBar.Close()
                                End If
                            End If
                        End If
                        '＃＃＃＃＃


                        '''ここから

                        If intK = GetMaxGroupTabOutPutIndex() Then

                            .Option.OverFit = True '情報を縮小する
                            ' Preview opens on page 1. Exit For skips the rest of the loop body
                            ' and goes to the cleanup after the loop.
                            If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                                .Option.ViewPage = 1
                                .Out.PreView()
                                Exit For

                            ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then

                                ' Receives the total sheet count, including the cover and titles.
                                SetExcelFileProgressBar(intPageNum)

                                ' Writes the whole report, covering all groups, to tmpPath;
                                ' ErrorNo is checked next.
                                .Out.File(tmpPath)

                                ' On a save error, the bar is closed, the error is reported and
                                ' the run state is undone before leaving.
                                If PrintPreviewForm.XlsxReport1.ErrorNo <> 0 Then

                                    If IsFormShown("frmProgressBar") = True Then frmProgressBar.Close()

                                    ExcelSaveErrorMessage(PrintPreviewForm.XlsxReport1.ErrorMessage, PrintPreviewForm.XlsxReport1.ErrorNo)

                                    'シェルを再度開く部分はもっと後に移す必要。ダイアログが消えないとシェルが開いてこないことに注意  2/17
                                    ExCopyPictureClear()
                                    EraseExcelVar()
                                    ReDim Preserve tmPageInfo(m_TotalpageNum)
                                    AlbumMultiShowSetData(m_AlbumTabIndex)

                                    m_FlagPrePrint = False
                                    DeleteHeaderFooterLogoPicture()
                                    Exit Sub

                                Else

                                    '************************************************

                                    If endPageNumOriginal > endPageNum Then endPageNum = endPageNumOriginal

                                    ' startPageNumとendPageNumを取得する
                                    If startPageNum = endPageNum Then endPageNum = startPageNum + 1

                                    frmAlbum.Cursor = Cursors.WaitCursor

                                    ' Just above, startPageNum..endPageNum was widened to reach at
                                    ' least endPageNumOriginal and to two pages when start equals
                                    ' end, so 3..3 becomes 3..4. The picture and drawable-object
                                    ' counts cover that range.
                                    intTotalPicKosu = GetTotalPicKosu(startPageNum, endPageNum)

                                    SetInitProgressBar(intTotalPicKosu) '全写真枚数を計算

                                    intTotalDrawableObjectNum = GetTotalObjectDrawPicNum(startPageNum, endPageNum)

                                    '32最大色互換モードへの対応は不要（印刷跡が各社各様なため）2/22

                                    System.Windows.Forms.Application.DoEvents()
                                    ' The picture and line-object pass that follows receives
                                    ' tmpPath, the unit range and the two counts, and then the
                                    ' method cleans up and leaves.
                                    frmAlbum.Cursor = Cursors.Default

                                    画像罫線オブジェクト描画1For袋とじ(CP, tmpPath, startPageNumOriginal, endPageNumOriginal, _
                                                             intTotalPicKosu, intTotalDrawableObjectNum)
                                    EraseExcelVar()
                                    ReDim Preserve tmPageInfo(m_TotalpageNum)
                                    AlbumMultiShowSetData(m_AlbumTabIndex)

                                    m_FlagPrePrint = False
                                    DeleteHeaderFooterLogoPicture()
                                    Exit Sub
                                End If
                            Else '印刷

                                ' Print mode hands the report to SetCollatePrint with
                                ' strExcelFile, the virtual printer flag and the page range. Exit
                                ' For then leads to the cleanup after the loop.
                                SetCollatePrint(PrintPreviewForm.XlsxReport1, strExcelFile, _
                                FlagVirtualPrinter, startPageNum, endPageNum, False)

                                Exit For

                            End If
                        End If
                    End With

                    ' Lets the UI catch up between groups.
                    System.Windows.Forms.Application.DoEvents()


                    '印刷プレビューのとき以外でAAAAAAAAAAAAAAAAAAAAAAAAAAAAA
                    If intK = GetMaxGroupTabOutPutIndex() Then

                        '印刷プレビューのとき以外に印刷シェルを呼ぶ
                        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then


                            If PrintPreviewForm.XlsxReport1.ErrorNo = 0 Then

                                If m_FlagExcelOpen = True Then

                                    frmAlbum.Cursor = Cursors.WaitCursor

                                    Dim app As Excel.Application


                                    Dim xlBook As Excel.Workbook
                                    Dim xlBooks As Excel.Workbooks

                                    app = New Excel.Application

                                    xlBooks = app.Workbooks
                                    xlBook = xlBooks.Open(tmpPath)

                                    app.Visible = True


                                    Dim foundWindow As Integer = FindWindow("XLMAIN", Nothing)

                                    If foundWindow <> 0 Then

                                        Dim ok As Integer = SetWindowPos(foundWindow, 0, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)

                                    End If

                                    xlBook.Close(False)

                                    MRComObject(xlBook, False)
                                    MRComObject(xlBooks, False)
                                    app.Quit()
                                    MRComObject(app, False)

                                    frmAlbum.Cursor = Cursors.Default

                                Else
                                    MessageBox.Show("Excelへ保存しました", "〈Excelへの保存〉", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                End If
                            Else
                                MessageBox.Show(PrintPreviewForm.XlsxReport1.ErrorMessage, "〈Excelへの保存〉", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End If

                        ' ここまでAAAAAAAAAAAAAAAAAAAAAAAAAAAAA
                    End If
                    '''ここまで

                    ReDim Preserve tmPageInfo(m_TotalpageNum)

                    ' Just before this, tmPageInfo is trimmed back to m_TotalpageNum. With
                    ' continuous numbering, the next group's title number follows this group's
                    ' endPageNum; otherwise each title counts from 1 again.
                    If m_FlagPageNumSequence = True Then
                        intStartPageNumForExcelSave = intStartPageNumForExcelSave + endPageNum
                    Else
                        intStartPageNumForExcelSave = 0
                    End If

                End If

            Next intK

            ' Reached after the preview or print Exit For, or when the loop ends without either.
            ' It releases the Excel arrays and logo pictures and restores the active tab's data.
            EraseExcelVar()

            DeleteHeaderFooterLogoPicture()

            AlbumMultiShowSetData(m_AlbumTabIndex) '配列の大きさを元に戻す 2/20

            m_FlagPrePrint = False

        Catch ex As Exception
            ' Any exception closes the bar, reports the message in the current mode's own way, and
            ' undoes the same state as the normal exits.
            frmProgressBar.Close()
            If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                MessageBox.Show(ex.Message, "印刷プレビューエラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                PrintPreviewForm.Hide()
            ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                ExcelSaveErrorMessage(ex.Message, PrintPreviewForm.XlsxReport1.ErrorNo)
            Else
                MessageBox.Show(ex.Message, "印刷エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            EraseExcelVar()
            DeleteHeaderFooterLogoPicture()

            ReDim Preserve tmPageInfo(m_TotalpageNum)
            AlbumMultiShowSetData(m_AlbumTabIndex)

            m_FlagPrePrint = False

            ExCopyPictureClear()

        End Try

    End Sub

#End Region

End Module
