' Exports the album's page groups into one Excel workbook through the XlsReport1 report component
' and writes it to tmpPath. An optional first pass totals page counts across groups for continuous
' numbering. The main loop then visits each group marked for output and adds an optional cover
' sheet (first output group only), an optional group-title sheet, and page sheets. Each page sheet
' stacks consecutive pages that share a layout, one block below the other. After the last output
' group, the file is saved and the picture and object pass runs. m_FlagPrePrint, the tmPageInfo
' length and the active tab's data are restored on the cancel, save-error, exception and normal
' exit paths.
Option Strict Off
Option Explicit On

Imports Report

Partial Module cPrintFolderExExcel97

    '*******************************************************************************
    '　機能：袋とじ用：Excel　Save
    '　引数：VBPrint　CP    -> 帳票の出力先（vbPrnPageInfo：プリンター、vbPrintPreView：印刷プレビュー、vbExcelSave：Excel保存)
    '　戻値：なし
    '　備考：
    '*******************************************************************************
    Public Sub Print_Preview_ExcelSaveFor袋とじPerOneSheetExcel97(ByVal CP As cPrinterSetting.vbReportOutPut, Optional ByVal tmpPath As String = "", Optional ByVal startPageNum As Integer = 0, Optional ByVal endPageNum As Integer = 0, Optional ByRef nCopies As Integer = 0)
        Dim i As Integer
        Dim k As Integer
        Dim LayoutPageNumber As Integer
        Dim tmR As Single
        Dim tmXoffset, tmYoffset As Single
        Dim tmPrintLayout As Single
        Dim j, m, RowPageNum As Integer
        Dim TotalPageNum As Integer
        Dim FlagShowGroupTitle As Boolean
        Dim TotalColNum, TotalRowNum, FlagTY As Integer
        Dim Xlscount As Integer
        Dim MarginFlag As Boolean = False
        Dim FlagMultiGroup As Boolean
        Dim NumberSetPage As Integer = 0
        Dim FlagCover As Boolean
        Dim SheetNumber, CurrentPageNo As Integer
        Dim TotalValidGroupNum As Integer
        Dim tmpLayoutStyle As Integer
        Dim FirstPageNum, LastPageNum As Integer
        Dim tmMargin As Integer

        Dim NumberShowNum As Integer
        Dim NowPageNum As Integer
        Dim SetTotalPageNum As Integer
        Dim PicKkosu, PicKkosuObj As Integer
        ' GroupNum counts every sheet started: the cover, each group-title sheet and each pass of
        ' the page loop. It goes to the drawing routines and finally to SetExcelFileProgressBar.
        Dim GroupNum As Integer = 0

        FlagMultiGroup = cPageAttribute.IsMultiGroup

        Try

            '多重表示中には、実行しない
            If cAlbumLayout.m_FlagDraw = True Then
                ' While cAlbumLayout.m_FlagDraw is set, the whole export is skipped, and
                ' m_FlagPrePrint is left untouched.
                GoTo NotExecute
            End If

            ' This flag is raised for the duration of the export and reset to False on every path
            ' that leaves after this point.
            cAlbumLayout.m_FlagPrePrint = True

            '----------------------------------------------------------------------------------------------
            '表紙、背景、鑑を表示するかをチェックする。
            '----------------------------------------------------------------------------------------------
            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                FlagCover = cPrinterSetting.m_FlagShowCover
                FlagShowGroupTitle = cPrinterSetting.m_FlagShowGroupTitle
            Else
                ' For an Excel save, both the cover and the group-title switches come from the
                ' single m_FlagSaveCover setting, not from the printer settings.
                FlagCover = cPublicVar.m_FlagSaveCover
                FlagShowGroupTitle = cPublicVar.m_FlagSaveCover
            End If

            TotalValidGroupNum = GetTotalValidGroupNum()

            AlbumMultiShowRestoreData(cAlbumMultiShow.m_AlbumTabIndex)

            InitializeExcelVar()

            ' In continuous-numbering mode with several groups, CurrentPageNo accumulates each
            ' output group's adjusted page count. With counts of 4 and 6 it passes 4 and then 10
            ' to SetTotalPageNumFor袋とじ, so it ends as the grand total.
            CurrentPageNo = 0
            '開始、終了ページ番号が設定されている場合、全頁にわたりページ通し番号を与える
            If cPublicVar.m_FlagPageNumSequence = True Then
                If FlagMultiGroup = True Then
                    For j = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                        If cPublicVar.m_GroupTabOutPut(j) = False Then GoTo Continue1
                        AlbumMultiShowSetData(j)
                        startPageNum = 1
                        endPageNum = GetGroupPageNum(j, CP)
                        FirstPageNum = startPageNum
                        LastPageNum = endPageNum
                        CurrentPageNo = CurrentPageNo + GetAdjustedTotalPageNum(FirstPageNum, LastPageNum)
                        Call SetTotalPageNumFor袋とじ(CurrentPageNo, FlagShowGroupTitle, cPublicVar.m_FlagGroupTitleShowNum, False)
Continue1:
                    Next j
                End If
            End If

            NowPageNum = 0

            ' Each entry of m_ExcelPageNum receives its group's adjusted page count below. Entries
            ' for skipped groups stay 0.
            ReDim m_ExcelPageNum(cAlbumMultiShow.m_AlbumTabNum - 1)

            For j = 0 To cAlbumMultiShow.m_AlbumTabNum - 1

                ' Groups not flagged in m_GroupTabOutPut produce no sheets and do not touch
                ' NumberSetPage.
                If cPublicVar.m_GroupTabOutPut(j) = False Then GoTo Continue2

                '各グループを表す台帳データを設定する。
                AlbumMultiShowSetData(j)

                ' The pictures created here are removed by DeleteHeaderFooterLogoPicture on every
                ' exit path.
                Call CreateHeaderFooterLogoPicture()

                ' With several groups, the caller's page range is ignored and each group is
                ' exported whole, from page 1 to its own page count. Because the parameters are
                ' ByVal, this only changes the local copies.
                If FlagMultiGroup = True Then
                    startPageNum = 1
                    endPageNum = GetGroupPageNum(j, CP)
                End If

                RowPageNum = GetGroupPageNum(j, CP)

                ' RowPageNum becomes the group's adjusted total page count, which is used as the
                ' page total passed to the title and drawing routines.
                RowPageNum = GetAdjustedTotalPageNum(1, RowPageNum)

                Call SetTotalPageNumFor袋とじ(RowPageNum, FlagShowGroupTitle, cPublicVar.m_FlagGroupTitleShowNum, False)

                '出力グループで出力する最後のページを決定する
                FirstPageNum = startPageNum
                LastPageNum = endPageNum
                ' The last page is recomputed from the adjusted count: FirstPageNum 3 with an
                ' adjusted total of 4 gives LastPageNum 6, even if endPageNum said otherwise.
                TotalPageNum = GetAdjustedTotalPageNum(FirstPageNum, LastPageNum)
                LastPageNum = FirstPageNum + TotalPageNum - 1

                m_ExcelPageNum(j) = RowPageNum
                SetTotalPageNum = TotalPageNum

                '開始、終了ページ番号が設定されている場合、全頁にわたりページ通し番号を与える
                If cPublicVar.m_FlagPageNumSequence = True Then
                    If FlagMultiGroup = True Then
                        ' In continuous-numbering mode, the group's own total is replaced by the
                        ' grand total from the first pass, so page labels read against all groups.
                        RowPageNum = CurrentPageNo
                    End If
                End If

                SetExcelArray(j, LastPageNum)

                '罫線ブレー防止
                ReDim Preserve tmPageInfo(m_TotalpageNum + 1)
                ' tmPageInfo is grown by one slot holding a copy of its last entry, so lookups one
                ' past m_TotalpageNum find data. It is trimmed back to m_TotalpageNum after each
                ' group and on every exit.
                tmPageInfo(m_TotalpageNum + 1) = tmPageInfo(m_TotalpageNum)

                tmMargin = 5

                ' m_FlagBreak is cleared per group. It is polled after DoEvents inside the page
                ' loop to detect cancellation.
                m_FlagBreak = False

                MarginFlag = False

                '自動印刷(プレビュー)から呼び出された場合に、ファイル保存はプログレパーを利用していないのでプログレスバーを表示
                m_ProgressBarFrom = ProgressBarFrom.MM_ExcelSave
                With frmProgressBar
                    If IsFormShown("frmProgressBar") = False Then
                        .Show(frmAlbum)
                    End If

                    Call SetExcelColPointAndRowFactorAndColfactor()

                    Call SetExcelSaveText(EnumExcelSaveStageKind.MM_SavePrepare, "")
                    .Refresh()

                    NumberShowNum = SetTotalPageNum   '合計ページ数

                    ' The bar's range is this group's page count. The value starts at NowPageNum.
                    .ProgressBar1.Maximum = NumberShowNum

                    .ProgressBar1.Value = NowPageNum

                    .Label1.Text = CStr(1) & "/" & CStr(NumberShowNum)
                    .lblUnit.Text = "ページ" & ShowGroupNum(j, TotalValidGroupNum)

                End With

                SheetNumber = 1

                '各グループの台帳開始ページ番号を設定する。
                LayoutPageNumber = FirstPageNum

                With cPrinterSetting.PrintPreviewForm.XlsReport1

                    '各グループ毎に先頭のエクセルシート作成時に出力基本情報を初期化する。
                    If j = GetMinGroupTabOutPutIndex() Then
                        ' The workbook is created only when handling the lowest output group
                        ' index. Later groups append sheets to the same workbook, and the cover
                        ' can appear only here.
                        .Start.Create(CType(2000, ENUM_VERSION))

                        '表紙の出力の場合　　　　　　　　　　　　
                        If FlagCover = True Then
                            ' The cover sheet is begun, drawn by PrintCoverDrawFor袋とじExcel97,
                            ' renamed and closed before any group sheet exists.
                            .Page.Begin("sheet1", "1")
                            Call PrintCoverDrawFor袋とじExcel97(CP)

                            .Page.Name = "表紙"

                            .Page.End()
                            GroupNum = GroupNum + 1

                        End If
                    End If

                    If FlagShowGroupTitle = True Then

                        .Page.Begin("sheet1", "1")

                        ' The title sheet gets numbering that starts at NumberSetPage + 1, so in
                        ' continuous mode it follows the previous groups' pages.
                        PrintGroupTitleDrawFor袋とじExcel97(j, CP, NumberSetPage + 1, RowPageNum)

                        '各頁にわたる連続台帳番号を空にする
                        Call SetTotalPageNumFor袋とじ(NumberSetPage, FlagShowGroupTitle, cPublicVar.m_FlagGroupTitleShowNum, True)

                        ' Title sheets are named after the group's sheet name with a fixed suffix,
                        ' which keeps them distinct from the page sheets named later.
                        .Page.Name = GetExcelSheetName(j, 0) & "(鑑)"
                        .Page.End()

                        GroupNum = GroupNum + 1

                    End If

                    ' Each pass starts one sheet. The inner loop may put several pages on that
                    ' sheet, and m is then advanced past them.
                    For m = FirstPageNum To LastPageNum

                        GroupNum = GroupNum + 1

                        'エクセル出力する
                        .Page.Begin("sheet1", "1")
                        .Page.Attr.Center = CType(0, ENUM_PAGECENTER)

                        Xlscount = 0

                        ' Stored layout styles are zero-based. After the +1, cases 1 to 4 select
                        ' the setting and drawing routines, and any other value draws nothing on
                        ' the sheet.
                        tmpLayoutStyle = tmPageInfo(LayoutPageNumber).tmLayoutStyle + 1

                        FlagTY = GetFlagTY(LayoutPageNumber)
                        'レイアウトや用紙を切り替えて出力する場合の処理
                        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPrinterSetting.m_FlagPageFolder Then
                            ' Page centering is changed only for an Excel save with page folding
                            ' on: FlagTY 0 uses centering value 1, and anything else uses 2.
                            If FlagTY = 0 Then
                                .Page.Attr.Center = CType(1, ENUM_PAGECENTER)
                            Else
                                .Page.Attr.Center = CType(2, ENUM_PAGECENTER)
                            End If
                        End If

                        Select Case tmpLayoutStyle

                            Case 1
                                ' The setting routine fills tmR, tmXoffset, tmYoffset and
                                ' tmPrintLayout, which are then handed unchanged to the matching
                                ' drawing routine for every page on this sheet.
                                Call Layout1SettingFor袋とじExcel97(j, CP, m, LayoutPageNumber, tmR, tmXoffset, tmYoffset, tmPrintLayout)
                            Case 2
                                Call Layout2SettingFor袋とじExcel97(j, CP, m, LayoutPageNumber, tmR, tmXoffset, tmYoffset, tmPrintLayout)
                            Case 3
                                Call Layout3SettingFor袋とじExcel97(j, CP, m, LayoutPageNumber, tmR, tmXoffset, tmYoffset, tmPrintLayout)
                            Case 4
                                Call Layout4SettingFor袋とじExcel97(j, CP, m, LayoutPageNumber, tmR, tmXoffset, tmYoffset, tmPrintLayout)
                        End Select


                        ' TotalColNum and TotalRowNum give the cell size of one page block. They
                        ' are used later for page-break positions.
                        TotalColNum = emTotalCol(j)(m)

                        TotalRowNum = emTotalRow(j)(m)

                        k = 0

                        '同じレイアウトの場合、一つのシートは複数頁出力するため
                        'エクセル出力する nパターンを聞く
                        Do

                            ' The bar is advanced once per page drawn, not per sheet.
                            With frmProgressBar
                                If .ProgressBar1.Value + 1 < NumberShowNum Then
                                    .ProgressBar1.Value = .ProgressBar1.Value + 1
                                Else
                                    ' Once the next step would reach the maximum, the code raises
                                    ' the maximum, sets the value to it, steps back and restores
                                    ' the maximum. This leaves the bar full and forces it to
                                    ' repaint at that position.
                                    .ProgressBar1.Maximum = .ProgressBar1.Maximum + 1
                                    .ProgressBar1.Value = .ProgressBar1.Maximum
                                    .ProgressBar1.Value = .ProgressBar1.Value - 1
                                    .ProgressBar1.Maximum = .ProgressBar1.Maximum - 1
                                    .ProgressBar1.Refresh()
                                End If

                                ' The label shows the page's position within the group: with
                                ' FirstPageNum 3, m 5 and k 1 it reads 4/total.
                                .Label1.Text = CStr(m + k - FirstPageNum + 1 + NowPageNum) & "/" & CStr(NumberShowNum)
                                .lblUnit.Text = "ページ" & ShowGroupNum(j, TotalValidGroupNum)
                            End With

                            ' DoEvents lets the progress form process input, which is how
                            ' m_FlagBreak can become True between pages.
                            System.Windows.Forms.Application.DoEvents()

                            ' On cancel, the current sheet is closed, the forms are hidden or
                            ' closed and state is restored. No file is written, because Out.File
                            ' is never reached.
                            If m_FlagBreak = True Then
                                Beep()

                                .Page.End()
                                Call frmProgressBar.Hide()
                                Call frmProgressBar.Close()

                                '印刷プレビュー？
                                If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                                    Call PrintPreviewForm.Hide()
                                End If

                                System.Windows.Forms.Application.DoEvents()

                                Call EraseExcelVar()
                                '罫線ブレー防止
                                ReDim Preserve tmPageInfo(m_TotalpageNum)

                                Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
                                cAlbumLayout.m_FlagPrePrint = False
                                Call DeleteHeaderFooterLogoPicture()

                                Exit Sub
                            End If

                            ' When the next layout entry matches, this page is drawn with the
                            ' mTate and mYoko values. The sheet may then continue with further
                            ' pages stacked below it.
                            If IsLayoutDifferent(LayoutPageNumber, LayoutPageNumber + 1) = False Then

                                .Page.Start(1, emTotalRow(j)(m + k))

                                Select Case tmpLayoutStyle

                                    Case 1  ''topLayoutStyle01     'SPREAD
                                        Call Layout1DrawingFor袋とじExcel97(j, CP, mTate, mYoko, m + k, LayoutPageNumber, _
                                                              tmR, tmXoffset, tmYoffset, tmPrintLayout, NumberSetPage, RowPageNum, GroupNum, Xlscount)
                                    Case 2  ''topLayoutStyle02     'SPREAD
                                        Call Layout2DrawingFor袋とじExcel97(j, CP, mTate, mYoko, m + k, LayoutPageNumber, _
                                                              tmR, tmXoffset, tmYoffset, tmPrintLayout, NumberSetPage, RowPageNum, GroupNum, Xlscount)
                                    Case 3  ''topLayoutStyle03     'SPREAD
                                        Call Layout3DrawingFor袋とじExcel97(j, CP, mTate, mYoko, m + k, LayoutPageNumber, _
                                                              tmR, tmXoffset, tmYoffset, tmPrintLayout, NumberSetPage, RowPageNum, GroupNum, Xlscount)
                                    Case 4  ''topLayoutStyle04     'Template
                                        Call Layout4DrawingFor袋とじExcel97(j, CP, mTate, mYoko, m + k, LayoutPageNumber, _
                                                              tmR, tmXoffset, tmYoffset, tmPrintLayout, NumberSetPage, RowPageNum, GroupNum, Xlscount)
                                End Select

                                .Page.Next(True)
                                ' Xlscount is the row offset for the next block on this sheet; it
                                ' grows by each drawn page's row count.
                                Xlscount = Xlscount + emTotalRow(j)(m + k)

                                If m + k < LastPageNum Then
                                    'ここは、レイアウトの指定をみて次の偶数・奇数頁に切り替える
                                    If IsLayoutDifferent(LayoutPageNumber, LayoutPageNumber + 2) = True Then
                                        ' Layout entries advance by two per page. If the entry two
                                        ' ahead differs, the next page needs its own sheet, so the
                                        ' loop ends with k unchanged.
                                        LayoutPageNumber = LayoutPageNumber + 2
                                        Exit Do
                                    Else
                                        '中級　カールペーパーの折り返し禁止の場合は、レイアウトを設定しないと印刷プレビューの枠が表示されない。
                                        Call InputExcelVar(j, m + k + 1, m + k)
                                        LayoutPageNumber = LayoutPageNumber + 2
                                        k = k + 1
                                    End If
                                Else
                                    LayoutPageNumber = LayoutPageNumber + 2
                                    k = k + 1
                                End If

                            Else

                                ' When the following layout entry differs, this page is drawn
                                ' alone with zero passed in place of mTate and mYoko, and the
                                ' layout index advances by one instead of two.
                                .Page.Start(1, emTotalRow(j)(m + k))

                                Select Case tmpLayoutStyle

                                    Case 1  ''topLayoutStyle01     'SPREAD
                                        Call Layout1DrawingFor袋とじExcel97(j, CP, 0, 0, m + k, LayoutPageNumber, _
                                                              tmR, tmXoffset, tmYoffset, tmPrintLayout, NumberSetPage, RowPageNum, GroupNum, Xlscount)
                                    Case 2  ''topLayoutStyle02     'SPREAD
                                        Call Layout2DrawingFor袋とじExcel97(j, CP, 0, 0, m + k, LayoutPageNumber, _
                                                              tmR, tmXoffset, tmYoffset, tmPrintLayout, NumberSetPage, RowPageNum, GroupNum, Xlscount)
                                    Case 3  ''topLayoutStyle03     'SPREAD
                                        Call Layout3DrawingFor袋とじExcel97(j, CP, 0, 0, m + k, LayoutPageNumber, _
                                                              tmR, tmXoffset, tmYoffset, tmPrintLayout, NumberSetPage, RowPageNum, GroupNum, Xlscount)
                                    Case 4  ''topLayoutStyle04     'Template
                                        Call Layout4DrawingFor袋とじExcel97(j, CP, 0, 0, m + k, LayoutPageNumber, _
                                                              tmR, tmXoffset, tmYoffset, tmPrintLayout, NumberSetPage, RowPageNum, GroupNum, Xlscount)
                                End Select

                                ' A single space is written to the cell at column TotalColNum of
                                ' row 0.
                                .Pos(0, TotalColNum, 0, TotalColNum).Str = Space(1)

                                LayoutPageNumber = LayoutPageNumber + 1

                                .Page.Next(True)
                                Xlscount = Xlscount + emTotalRow(j)(m + k)
                                Exit Do
                            End If


                        Loop While (m + k) <= LastPageNum

                        ' m jumps past the pages stacked on this sheet, and For's Next adds one
                        ' more. If the loop ran past LastPageNum, k is reduced so 0..k counts the
                        ' pages drawn. Example: m 5, Last 6 draws pages 5 and 6, k becomes 2, m
                        ' becomes 7, and k drops to 1.
                        m = m + k
                        If m > LastPageNum Then k = k - 1

                        ' The sheet name is set from the group, sheet counter and current page,
                        ' with MarginFlag passed along.
                        SetXlsReportPageName(cPrinterSetting.PrintPreviewForm.XlsReport1, MarginFlag, SheetNumber, j, m, LastPageNum)

                        'レイアウトや用紙を切り替えて出力する場合の処理
                        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave Then

                            ' For roll-paper Excel saves, m_FlagPaperSize 1 and 2 choose between
                            ' two paper codes. FlagTY 0 chooses orientation code 2, and other
                            ' values choose 0. Other paper settings leave the size unchanged.
                            Select Case cPublicVar.m_FlagPaperSize
                                Case 1
                                    If FlagTY = 0 Then
                                        .Page.Attr.Size(CType(2, ENUM_ORIENTATION), , CType(9, ENUM_PAPERSIZE))
                                    Else
                                        .Page.Attr.Size(CType(0, ENUM_ORIENTATION), , CType(9, ENUM_PAPERSIZE))
                                    End If
                                Case 2
                                    If FlagTY = 0 Then
                                        .Page.Attr.Size(CType(2, ENUM_ORIENTATION), , CType(13, ENUM_PAPERSIZE))
                                    Else
                                        .Page.Attr.Size(CType(0, ENUM_ORIENTATION), , CType(13, ENUM_PAPERSIZE))
                                    End If
                            End Select

                            If FlagTY = 0 Then
                                ' Top and bottom margins are reduced by tmMargin (5). Left and
                                ' right come from tmL and cPrintPreviewEx.tmR, not from the local
                                ' tmR.
                                .Page.Attr.Margin(tmL, cPrintPreviewEx.tmR, tmU - tmMargin, tmD - tmMargin)

                                For i = 0 To k
                                    ' Breaks are placed on the last row of every stacked block: at
                                    ' the middle column and the last column for FlagTY 0, or at
                                    ' the middle row and the last row otherwise. With TotalRowNum
                                    ' 41 and k 1, the row breaks fall at 41 and 82, and the middle
                                    ' rows at 21 and 62.
                                    .Pos((TotalColNum - 1) / 2 + 1, TotalRowNum + TotalRowNum * i, (TotalColNum - 1) / 2 + 1, TotalRowNum + TotalRowNum * i).Break = True
                                    .Pos(TotalColNum, TotalRowNum + TotalRowNum * i, TotalColNum, TotalRowNum + TotalRowNum * i).Break = True
                                Next i
                            Else
                                .Page.Attr.Margin(tmL, cPrintPreviewEx.tmR, tmU - tmMargin, tmD - tmMargin)

                                For i = 0 To k
                                    .Pos(TotalColNum, (TotalRowNum - 1) / 2 + 1 + TotalRowNum * i, TotalColNum, (TotalRowNum - 1) / 2 + 1 + TotalRowNum * i).Break = True
                                    .Pos(TotalColNum, TotalRowNum + TotalRowNum * i, TotalColNum, TotalRowNum + TotalRowNum * i).Break = True
                                Next i

                            End If

                            ' Page order is set to the value the existing comment marks as
                            ' continuous paper.
                            .Page.Attr.PageOrder = CType(1, ENUM_PAGEORDER)  '連続用紙

                        ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageFolderExcelSave Then
                            For i = 0 To k
                                ' In page-folding mode, only the break at the end of each block is
                                ' set.
                                .Pos(TotalColNum, TotalRowNum + TotalRowNum * i, TotalColNum, TotalRowNum + TotalRowNum * i).Break = True
                            Next i
                        End If

                        .Page.End()

                    Next m

                End With

                ' ExCopyPictureClear runs after each group's sheets are finished.
                Call ExCopyPictureClear()

                ' At the last output group, the progress form switches to the first-save stage if
                ' this export opened it in save mode; otherwise it is closed.
                If j = GetMaxGroupTabOutPutIndex() Then
                    If IsFormShown("frmProgressBar") = True Then
                        If m_ProgressBarFrom = ProgressBarFrom.MM_ExcelSave Then
                            Call SetExcelSaveText(EnumExcelSaveStageKind.MM_FirstSave, "")
                        Else
                            Call frmProgressBar.Close()
                        End If
                    End If
                End If

                '印刷範囲からはみ出しても仕方がない
                If j = GetMaxGroupTabOutPutIndex() Then

                    ' OverFit is enabled just before saving, so content that exceeds the print
                    ' area is accepted.
                    PrintPreviewForm.XlsReport1.Option.OverFit = True

                    Call SetExcelFileProgressBar(GroupNum)

                    ' The workbook is written only once, after the last output group has added its
                    ' sheets.
                    PrintPreviewForm.XlsReport1.Out.File(tmpPath)

                    '//////////////////////////////////////////////////////////////
                    If PrintPreviewForm.XlsReport1.ErrorNo <> 0 Then

                        ' A nonzero ErrorNo after saving shows the component's message, performs
                        ' the same cleanup as cancellation and leaves before the picture pass.
                        If IsFormShown("frmProgressBar") Then
                            Call frmProgressBar.Close()
                        End If
                        'グローバルモジュール
                        Call ExcelSaveErrorMessage(PrintPreviewForm.XlsReport1.ErrorMessage, cPrinterSetting.PrintPreviewForm.XlsReport1.ErrorNo)

                        Call ExCopyPictureClear()

                        Call EraseExcelVar()
                        '罫線ブレー防止
                        ReDim Preserve tmPageInfo(m_TotalpageNum)

                        Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
                        cAlbumLayout.m_FlagPrePrint = False
                        ' 一時フォルダを削除する
                        Call DeleteHeaderFooterLogoPicture()

                        Exit Sub
                    End If

                    ' The range given to the picture counters uses the last group's values. It is
                    ' widened to LastPageNum, and a one-page range such as 3 to 3 becomes 3 to 4.
                    If LastPageNum > endPageNum Then
                        endPageNum = LastPageNum
                    End If

                    If startPageNum = endPageNum Then
                        endPageNum = startPageNum + 1
                    End If

                    frmAlbum.Cursor = System.Windows.Forms.Cursors.WaitCursor

                    PicKkosu = GetTotalPicKosu(startPageNum, endPageNum)
                    Call SetInitProgressBar(PicKkosu)

                    PicKkosuObj = GetTotalObjectDrawPicNum(startPageNum, endPageNum)

                    System.Windows.Forms.Application.DoEvents()

                    ' The wait cursor covers only the two counting calls. The picture and object
                    ' drawing pass then runs on the saved file path with the counts just computed.
                    frmAlbum.Cursor = System.Windows.Forms.Cursors.Default

                    '印刷範囲からはみ出しても仕方がなく、オブジェクトファイルの画像を描画する
                    Call 画像罫線オブジェクト描画1For袋とじ(CP, tmpPath, FirstPageNum, LastPageNum, PicKkosu, PicKkosuObj)

                End If

                '罫線ブレー防止
                ReDim Preserve tmPageInfo(m_TotalpageNum)

                ' In continuous mode, NumberSetPage accumulates each group's end page, so a group
                ' ending at 8 makes the next title number start at 9. Otherwise, numbering
                ' restarts for every group.
                If cPublicVar.m_FlagPageNumSequence = True Then
                    NumberSetPage = NumberSetPage + endPageNum
                Else
                    NumberSetPage = 0
                End If

Continue2:

            Next j

            ' Normal completion releases the Excel arrays and header pictures, reloads the active
            ' tab's data and clears m_FlagPrePrint.
            Call EraseExcelVar()

            Call DeleteHeaderFooterLogoPicture()

            Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
            cAlbumLayout.m_FlagPrePrint = False

NotExecute:

        Catch objException As System.Exception
            ' Any exception closes the progress form and reports the message together with the
            ' component's current ErrorNo. The same state restoration then runs as on the other
            ' exit paths.
            Call frmProgressBar.Close()

            Call ExcelSaveErrorMessage(objException.Message, cPrinterSetting.PrintPreviewForm.XlsReport1.ErrorNo)

            Call EraseExcelVar()

            ' 一時フォルダを削除する
            Call DeleteHeaderFooterLogoPicture()
            '罫線ブレー防止
            ReDim Preserve tmPageInfo(m_TotalpageNum)

            Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
            cAlbumLayout.m_FlagPrePrint = False
            Call ExCopyPictureClear()
        End Try

    End Sub

 
End Module
