' Renders the album in the 袋とじ layout through PrintPreviewForm.XlsxReport1 and, depending on CP,
' previews it, prints it or saves it as an Excel file. An optional first pass totals page numbers
' across groups. The main pass visits each group tab marked for output, makes it the current
' album, and adds an optional cover, a group title sheet and one sheet per one or two album pages.
' The first output group creates the workbook and the last one outputs it. Every exit restores
' m_FlagPrePrint, tmPageInfo and the current tab. Smaller helpers pick the paper size, the trimmed
' paper dimensions and the margins.
Option Strict Off
Option Explicit On
Partial Module cPrintFolderEx
    ' フォルダモードのエクセル出力主ルーチン
    Public Sub Print_Preview_ExcelSaveFor袋とじEverySheet(ByVal CP As cPrinterSetting.vbReportOutPut, Optional ByVal tmpPath As String = "", Optional ByVal startPageNum As Integer = 0, Optional ByVal endPageNum As Integer = 0, Optional ByVal nCopies As Integer = 0)
        Dim bIsMultiGroup As Boolean
        ' j walks group tabs, i walks output sheets and k walks album pages. k moves one or two
        ' pages per sheet, so i and k drift apart within a group. n is reset to 1 for every group
        ' before the sheet naming call.
        Dim j, k, n As Integer
        Dim ProgressBarMax As Integer
        Dim tmpResetName1 As Boolean
        Dim i As Integer
        ' These four values are only passed to the LayoutNSetting and LayoutNDrawing calls; this
        ' routine never assigns them itself.
        Dim tmRowPoint, tmColPoint As Single
        Dim tmTatePos, tmYokoPos As Single
        Dim tmpFirstWmfRangeColPage As Integer
        Dim tmpFirstWmfRangeRowPage As Integer
        Dim tmpActualPageCount As Integer
        Dim tmFlag_Preview_Ready As Boolean
        Dim ReturnValue As Integer
        Dim tmpBookMarkID As String = ""
        Dim FlagCoverPageTateYoko As Integer
        Dim tmpLayoutStyle As Integer
        Dim tmpAdjustedGroupPageNum As Integer
        Dim tmpTotalActualGroupPageNum As Integer
        Dim tmPageFirstNum As Integer
        Dim tmPageLastNum As Integer
        Dim tmTotalPageNum As Integer
        Dim tmPageCount As Integer
        Dim tmpPageCount As Integer
        Dim tmTotalMitsumoriNum As Integer
        Dim tmp20mm As Integer
        Dim tmpTotalPicNum As Integer
        Dim tmpTotalObjectPicNum As Integer

        ' Counts every sheet begun in the workbook across all groups, covers and group title
        ' sheets included. It is passed to the drawing calls and sizes the save progress bar
        ' before Out.File.
        Dim PageCount As Integer = 0
        ' bIsMultiGroup decides whether the first counting pass runs and whether each group is
        ' output whole instead of using the caller's page range.
        bIsMultiGroup = cPageAttribute.IsMultiGroup   ' 複数階層？

        tmPageCount = 0
        tmpResetName1 = False

        Try
            ' Leaves at once while m_FlagDraw is set, before any state is touched. From the next
            ' line on, m_FlagPrePrint is True, and every exit below, the Catch block included,
            ' sets it back to False.
            If cAlbumLayout.m_FlagDraw = True Then Exit Sub
            ' VBReport初期制御設定 ****************************************************
            cAlbumLayout.m_FlagPrePrint = True  ' m_FlagDrawシフト

            Dim tmp表紙OutputValid As Boolean
            Dim tmpグループタイトル表紙OutputValid As Boolean

            ' Decides once for the whole run whether the cover sheet and the per-group title
            ' sheets are produced. Both flags come back through the arguments and steer sheet
            ' creation inside the group loop.
            cPrintPreviewEx.SetCoverAndGroupCover(CP, tmp表紙OutputValid, tmpグループタイトル表紙OutputValid)

            Dim tmpAdjustedTotalGroupNum As Integer

            ' The valid group count is only used to label the progress form with the group
            ' position through ShowGroupNum.
            tmpAdjustedTotalGroupNum = cPrintPreviewEx.GetTotalValidGroupNum       ' カウント

            ' Makes the tab at m_AlbumTabIndex current. The same index is set again on every exit,
            ' so the album the user was viewing is back in place afterwards.
            cAlbumMultiShow.AlbumMultiShowRestoreData(cAlbumMultiShow.m_AlbumTabIndex)  ' ２階層フォルダの場合は子フォルダに換える

            cPrintPreviewEx.InitializeExcelVar()    ' ワークシート、WBオブジェクトをクリアする

            ''Ver1.0.0.3
            ' 総ページ数の計算
            tmTotalPageNum = 0
            ' First pass, only for sequential numbering with several groups. It adds the adjusted
            ' sheet count of every output group, plus its title sheet through
            ' SetTotalPageNumFor袋とじ with False, into tmTotalPageNum. Each group can then print
            ' page numbers against this grand total.
            If cPublicVar.m_FlagPageNumSequence = True Then
                If bIsMultiGroup = True Then
                    For j = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                        If Not cPublicVar.m_GroupTabOutPut(j) Then ' グループタブが出力対象外の場合
                            GoTo NEXT_LOOP
                        End If
                        ' カレントアルバムを切り替える
                        cAlbumMultiShow.AlbumMultiShowSetData(j)
                        ' 開始ページ、終了ページの再設定

                        startPageNum = 1
                        ' startPageNum and endPageNum are ByVal parameters. Overwriting them here
                        ' sets the range to the whole group, 1 to the group's page count, without
                        ' affecting the caller.
                        endPageNum = cPrintPreviewEx.GetGroupPageNum(j, CP)

                        'Ver1.0.2.7
                        If CP = cPrinterSetting.vbReportOutPut.MM_Print Then
                            ' For printing, the range is clamped: a start above the end drops to
                            ' the end, and the end is capped at m_TotalpageNum. For example, a
                            ' group page count of 0 turns start 1 into 0.
                            If startPageNum > endPageNum Then startPageNum = endPageNum
                            If endPageNum > cPublicVar.m_TotalpageNum Then endPageNum = cPublicVar.m_TotalpageNum
                            tmPageFirstNum = startPageNum
                            tmPageLastNum = endPageNum
                            tmTotalPageNum = tmTotalPageNum + GetAdjustedTotalPageNum(tmPageFirstNum, tmPageLastNum)
                        Else
                            tmPageFirstNum = startPageNum
                            tmPageLastNum = endPageNum
                            tmTotalPageNum = tmTotalPageNum + GetAdjustedTotalPageNum(tmPageFirstNum, tmPageLastNum)
                        End If

                        '鑑ページをカウントする
                        SetTotalPageNumFor袋とじ(tmTotalPageNum, tmpグループタイトル表紙OutputValid, cPublicVar.m_FlagGroupTitleShowNum, False)

NEXT_LOOP:
                    Next
                End If
            End If

            ' Loop for group first to last
            tmpPageCount = 0
            ' One slot per group tab, indexed by j. It holds that group's adjusted sheet count,
            ' including any title sheet.
            ReDim cPrintPreviewEx.m_ExcelPageNum(cAlbumMultiShow.m_AlbumTabNum - 1)

            ' Main pass, one iteration per group tab. Tabs not marked for output jump to
            ' NEXT_GROUP and leave tmPageCount unchanged.
            For j = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                If Not cPublicVar.m_GroupTabOutPut(j) Then ' グループタブが出力対象外の場合
                    GoTo NEXT_GROUP
                End If

                ' Makes tab j the current album. The header/footer logo pictures are then built
                ' from that data, and every exit deletes them again.
                cAlbumMultiShow.AlbumMultiShowSetData(j)
                ' シートタブ及びヘッダー&フッダーに描く画像を生成する
                cPrintPreviewEx.CreateHeaderFooterLogoPicture()

                ' 開始ページ、終了ページの再設定
                If bIsMultiGroup = True Then
                    ' With several groups, each group is output whole. With a single group, the
                    ' caller's startPageNum and endPageNum stay in force.
                    startPageNum = 1
                    endPageNum = cPrintPreviewEx.GetGroupPageNum(j, CP)
                End If

                tmpAdjustedGroupPageNum = cPrintPreviewEx.GetGroupPageNum(j, CP)
                ' Turns the group's page count into the adjusted sheet count for pages 1 to N.
                ' After the next call the count also includes the title sheet, and that total is
                ' stored in m_ExcelPageNum(j).
                tmpAdjustedGroupPageNum = GetAdjustedTotalPageNum(1, tmpAdjustedGroupPageNum)

                '鑑ページをカウントする
                SetTotalPageNumFor袋とじ(tmpAdjustedGroupPageNum, tmpグループタイトル表紙OutputValid, cPublicVar.m_FlagGroupTitleShowNum, False)

                ''Ver1.0.2.7
                If CP = cPrinterSetting.vbReportOutPut.MM_Print Then
                    If startPageNum > endPageNum Then startPageNum = endPageNum
                    If endPageNum > cPublicVar.m_TotalpageNum Then endPageNum = cPublicVar.m_TotalpageNum
                    tmPageFirstNum = startPageNum
                    tmPageLastNum = endPageNum
                    tmpTotalActualGroupPageNum = GetAdjustedTotalPageNum(tmPageFirstNum, tmPageLastNum)
                    ' The last index becomes first + adjusted count - 1, so the sheet loop runs
                    ' once per output sheet, not once per album page. For example, first 1 with 5
                    ' adjusted sheets gives a loop from 1 to 5.
                    tmPageLastNum = tmPageFirstNum + tmpTotalActualGroupPageNum - 1
                    ' Only the print path gets a bookmark ID here. For preview and save,
                    ' tmpBookMarkID stays the empty string it started as.
                    tmpBookMarkID = cPrintPreviewEx.SetPageRangeWithCoverGroupTitle(tmPageFirstNum, tmPageLastNum)
                Else
                    tmPageFirstNum = startPageNum
                    tmPageLastNum = endPageNum
                    tmpTotalActualGroupPageNum = GetAdjustedTotalPageNum(tmPageFirstNum, tmPageLastNum)
                    tmPageLastNum = tmPageFirstNum + tmpTotalActualGroupPageNum - 1
                End If

                cPrintPreviewEx.m_ExcelPageNum(j) = tmpAdjustedGroupPageNum
                ' The progress bar maximum for this group is the group's own sheet count, taken
                ' before any switch to the grand total below.
                tmpActualPageCount = tmpTotalActualGroupPageNum

                ' 通しページ番号の場合は全体の調整ページ数に置き換える
                If cPublicVar.m_FlagPageNumSequence = True Then
                    If bIsMultiGroup = True Then
                        ' From here on, tmpAdjustedGroupPageNum is the total passed to the title
                        ' and drawing calls. With sequential numbering across groups, those calls
                        ' therefore receive the grand total from the first pass.
                        tmpAdjustedGroupPageNum = tmTotalPageNum
                    End If
                End If

                ' Called before the sheet loop, which reads emTotalCol(j)(i) and emTotalRow(j)(i)
                ' for each i up to tmPageLastNum.
                cPrintPreviewEx.SetExcelArray(j, tmPageLastNum)

                '帳票ページ数
                ReDim Preserve tmPageInfo(cPublicVar.m_TotalpageNum + 1)
                ' Grows tmPageInfo by one slot past m_TotalpageNum and copies the last entry into
                ' it, so an index one beyond the last page holds that page's data. Every exit
                ' shrinks the array back to m_TotalpageNum with ReDim Preserve.
                tmPageInfo(cPublicVar.m_TotalpageNum + 1) = tmPageInfo(cPublicVar.m_TotalpageNum)

                ' window 標準の高さ 20mmを除く
                tmp20mm = 5
                ' Virtual Printerにプリンタを切り換える場合に使用
                tmFlag_Preview_Ready = False

                'Virtual Printerに使うプリンターかどうか
                If IsVirtualPrinter(PrintPreviewForm.XlsxReport1) Then
                    ' tmFlag_Preview_Ready is only used by SetCollatePrint when printing.
                    tmFlag_Preview_Ready = True
                End If

                ' 印刷プレビューと印刷の場合に進捗メータ表示
                cPublicVar.m_FlagBreak = False

                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                    ' The progress source chosen here is read again at the last group. It decides
                    ' whether the progress form moves to the first-save stage or closes.
                    cDrawPicture.m_ProgressBarFrom = cDrawPicture.ProgressBarFrom.MM_ExcelSave
                Else
                    cDrawPicture.m_ProgressBarFrom = cDrawPicture.ProgressBarFrom.MM_PrintPreview
                End If

                With frmProgressBar
                    ' The form is shown for printing and saving, and for preview only when cover
                    ' preview is on. IsFormShown prevents a second Show on later groups, since the
                    ' form stays open until the last group.
                    If (CP <> cPrinterSetting.vbReportOutPut.MM_Preview Or cPrinterSetting.m_FlagCoverPreview = True) AndAlso Not cAlbum1.IsFormShown("frmProgressBar") Then
                        .Show(frmAlbum)
                    End If
                    If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                        cPrintPreviewEx.ColPoint = 1.97!
                        .Text = "〈印刷プレビュー準備中〉"
                    ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                        ' エクセル変換用セル幅と行幅の調整
                        cPrintAttr.SetExcelColPointAndRowFactorAndColfactor()
                        ' Unlike the preview and print branches, which fix ColPoint at 1.97, the
                        ' save branch leaves column and row sizing to cPrintAttr and takes the
                        ' form text from SetExcelSaveText.
                        cPrintPreviewEx.SetExcelSaveText(cPrintPreviewEx.EnumExcelSaveStageKind.MM_SavePrepare, "")
                    Else
                        cPrintPreviewEx.ColPoint = 1.97!
                        .Text = "〈印刷準備中〉"
                    End If
                    .Refresh()
                    ProgressBarMax = tmpActualPageCount
                    .ProgressBar1.Maximum = ProgressBarMax
                    .ProgressBar1.Value = tmpPageCount
                    ' The label starts at 1 of this group's sheet count, and the unit text adds
                    ' the group position.
                    .Label1.Text = 1 & "/" & ProgressBarMax
                    .lblUnit.Text = "ページ" & cPrintPreviewEx.ShowGroupNum(j, tmpAdjustedTotalGroupNum)
                End With
                ' =====================================

                ' ***** PageInfo Ver1.0.6.0　変更　******
                n = 1
                ' ***** グループタブ　Ver1.0.6.0　変更　******
                k = tmPageFirstNum
                With PrintPreviewForm.XlsxReport1

                    ' Only the first output group creates the workbook, applies the preview window
                    ' options and adds the cover. Later groups append their sheets to the same
                    ' workbook.
                    If j = cPrintPreviewEx.GetMinGroupTabOutPutIndex() Then
                        If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                            .Option.ViewCaption = "印刷プレビュー "
                            ' 印刷、エクセル保存ボタン隠し
                            .Option.ViewSaveButtonHide = True
                            .Option.DspMarginArea = True
                            .Option.ViewZoom = CType(-1, XlsxReport.XLSX_ZOOMMODE)
                        End If

                        .Start.Create(XlsxReport.XLSX_VERSION.XV_2007)
                        ' 表紙の出力
                        If tmp表紙OutputValid = True Then
                            ' Every sheet has its own Page.Begin and Page.End pair. The sheet name
                            ' is set after drawing but before End.
                            .Page.Begin("sheet1", "1")
                            ' 表紙
                            PrintCoverDrawFor袋とじ(CP)
                            .Page.Name = "表紙"

                            .Page.End()
                            PageCount = PageCount + 1
                        End If
                    End If

                    ' 鑑の出力
                    If tmpグループタイトル表紙OutputValid = True Then
                        ' When enabled, a title sheet is emitted for every output group. Its
                        ' drawing gets tmPageCount + 1 as the first page number and
                        ' tmpAdjustedGroupPageNum as the total.
                        .Page.Begin("sheet1", "1")
                        ' 鑑のプリント制御（袋とじ）
                        PrintGroupTitleDrawFor袋とじ(j, CP, tmPageCount + 1, tmpAdjustedGroupPageNum)
                        ' Unlike the counting calls above, this call passes True and works on
                        ' tmPageCount, the running page number, after the title sheet has been
                        ' drawn.
                        SetTotalPageNumFor袋とじ(tmPageCount, tmpグループタイトル表紙OutputValid, cPublicVar.m_FlagGroupTitleShowNum, True)
                        ' A title sheet is named after the group's sheet name for index 0 plus a
                        ' suffix, which keeps it apart from the content sheets named later.
                        .Page.Name = cPrintPreviewEx.GetExcelSheetName(j, 0) & "(鑑)"
                        .Page.End()
                        PageCount = PageCount + 1
                    End If

                    ' One iteration per output sheet. Each sheet holds one or two album pages,
                    ' starting at page k.
                    For i = tmPageFirstNum To tmPageLastNum
                        ' プログレスバー表示
                        With frmProgressBar
                            If .ProgressBar1.Value + 1 < ProgressBarMax Then
                                .ProgressBar1.Value = .ProgressBar1.Value + 1
                            Else
                                ' At the top of the range the bar is stretched and pulled back.
                                ' With Maximum 10, it becomes 11, Value becomes 11, then Value 10
                                ' and Maximum 10, leaving the bar full before Refresh.
                                .ProgressBar1.Maximum = .ProgressBar1.Maximum + 1
                                .ProgressBar1.Value = .ProgressBar1.Maximum
                                .ProgressBar1.Value = .ProgressBar1.Value - 1
                                .ProgressBar1.Maximum = .ProgressBar1.Maximum - 1
                                .ProgressBar1.Refresh()
                            End If
                            ' tmpPageCount stays 0 in this routine, so the label shows the sheet's
                            ' position within the group. For example, sheet 3 of a group starting
                            ' at 1 shows 3/N.
                            .Label1.Text = i - tmPageFirstNum + 1 + tmpPageCount & "/" & ProgressBarMax
                            .lblUnit.Text = "ページ" & cPrintPreviewEx.ShowGroupNum(j, tmpAdjustedTotalGroupNum)
                        End With

                        ' Pumps window messages so the progress form repaints and any handler that
                        ' sets m_FlagBreak runs before the check below.
                        System.Windows.Forms.Application.DoEvents()

                        ' エクセルに保存の場合は１枚、１枚保存するためBegin 〜　Endが必要
                        .Page.Begin("sheet1", "1")
                        ' Centering is reset to none for each sheet and is only changed below, for
                        ' folder Excel save.
                        .Page.Attr.Center = XlsxReport.XLSX_PAGECENTER.XPC_NONE

                        PageCount = PageCount + 1
                        ' Reset for each sheet before being passed to the drawing call.
                        tmTotalMitsumoriNum = 0
                        ' Cancel path. The page already begun is ended so Begin and End stay
                        ' paired. Then the progress form and preview are hidden, the Excel objects
                        ' are cleared, and the shared state is restored as on the other exits.
                        If cPublicVar.m_FlagBreak = True Then
                            Beep()
                            ' プログレスバーを閉じる
                            .Page.End()
                            frmProgressBar.Hide()
                            frmProgressBar.Close()
                            If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                                PrintPreviewForm.Hide()
                            End If
                            System.Windows.Forms.Application.DoEvents()

                            ' エクセルコピーオブジェクト消去
                            cPrintAttr.ExCopyPictureClear()
                            ' エクセル保存　終了
                            cPrintPreviewEx.EraseExcelVar()

                            ' PageInfoの再呼び出し
                            ReDim Preserve tmPageInfo(cPublicVar.m_TotalpageNum)
                            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
                            ' VBReportノーマル初期中制御解除
                            cAlbumLayout.m_FlagPrePrint = False

                            cPrintPreviewEx.DeleteHeaderFooterLogoPicture()
                            Exit Sub
                        End If

                        ' The stored layout style is zero-based, so adding 1 maps it to 1 to 4.
                        ' Any other value selects no setting and no drawing, but the sheet is
                        ' still named and ended.
                        tmpLayoutStyle = cPublicVar.tmPageInfo(k).tmLayoutStyle + 1
                        ''Ver1.0.1.3
                        FlagCoverPageTateYoko = cPageAttribute.GetFlagTY(k)
                        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPrinterSetting.m_FlagPageFolder = True Then
                            If FlagCoverPageTateYoko = 0 Then
                                .Page.Attr.Center = XlsxReport.XLSX_PAGECENTER.XPC_HORZ
                            Else
                                .Page.Attr.Center = XlsxReport.XLSX_PAGECENTER.XPC_VERT
                            End If
                        End If

                        ' The setting call and the drawing call for a sheet use the same layout
                        ' number and share tmRowPoint, tmColPoint, tmTatePos and tmYokoPos.
                        Select Case tmpLayoutStyle
                            Case 1
                                ' VBReportページ設定
                                Layout1SettingFor袋とじ(j, CP, i, k, tmRowPoint, tmColPoint, tmTatePos, tmYokoPos)
                            Case 2
                                ' VBReportページ設定
                                Layout2SettingFor袋とじ(j, CP, i, k, tmRowPoint, tmColPoint, tmTatePos, tmYokoPos)
                            Case 3
                                ' VBReportページ設定
                                Layout3SettingFor袋とじ(j, CP, i, k, tmRowPoint, tmColPoint, tmTatePos, tmYokoPos)
                            Case 4
                                ' VBReportページ設定
                                Layout4SettingFor袋とじ(j, CP, i, k, tmRowPoint, tmColPoint, tmTatePos, tmYokoPos)
                        End Select

                        ' The sheet's column and row extent is read before drawing. It is used by
                        ' the single-page branch and by the page breaks below.
                        tmpFirstWmfRangeColPage = emTotalCol(j)(i)
                        tmpFirstWmfRangeRowPage = emTotalRow(j)(i)

                        ' When pages k and k + 1 share a layout, both go on this sheet and k
                        ' advances by 2. Otherwise only page k is drawn, with 0 passed in place of
                        ' mTate and mYoko, and k advances by 1. For example, if pages 1 and 2
                        ' share a layout, both go on sheet 1 and sheet 2 starts at page 3.
                        If cPageAttribute.IsLayoutDifferent(k, k + 1) = False Then
                            ' VBReport WMF出力
                            Select Case tmpLayoutStyle
                                Case 1
                                    Layout1DrawingFor袋とじ(j, CP, mTate, mYoko, i, k, tmRowPoint, tmColPoint, tmTatePos, tmYokoPos, tmPageCount, tmpAdjustedGroupPageNum, PageCount, tmTotalMitsumoriNum)
                                Case 2
                                    Layout2DrawingFor袋とじ(j, CP, mTate, mYoko, i, k, tmRowPoint, tmColPoint, tmTatePos, tmYokoPos, tmPageCount, tmpAdjustedGroupPageNum, PageCount, tmTotalMitsumoriNum)
                                Case 3
                                    Layout3DrawingFor袋とじ(j, CP, mTate, mYoko, i, k, tmRowPoint, tmColPoint, tmTatePos, tmYokoPos, tmPageCount, tmpAdjustedGroupPageNum, PageCount, tmTotalMitsumoriNum)
                                Case 4
                                    Layout4DrawingFor袋とじ(j, CP, mTate, mYoko, i, k, tmRowPoint, tmColPoint, tmTatePos, tmYokoPos, tmPageCount, tmpAdjustedGroupPageNum, PageCount, tmTotalMitsumoriNum)
                            End Select

                            k = k + 2

                        Else    ' ２ページ目が空白の場合
                            ' VBReport WMF出力
                            Select Case tmpLayoutStyle
                                Case 1
                                    Layout1DrawingFor袋とじ(j, CP, 0, 0, i, k, tmRowPoint, tmColPoint, tmTatePos, tmYokoPos, tmPageCount, tmpAdjustedGroupPageNum, PageCount, tmTotalMitsumoriNum)
                                Case 2
                                    Layout2DrawingFor袋とじ(j, CP, 0, 0, i, k, tmRowPoint, tmColPoint, tmTatePos, tmYokoPos, tmPageCount, tmpAdjustedGroupPageNum, PageCount, tmTotalMitsumoriNum)
                                Case 3
                                    Layout3DrawingFor袋とじ(j, CP, 0, 0, i, k, tmRowPoint, tmColPoint, tmTatePos, tmYokoPos, tmPageCount, tmpAdjustedGroupPageNum, PageCount, tmTotalMitsumoriNum)
                                Case 4
                                    Layout4DrawingFor袋とじ(j, CP, 0, 0, i, k, tmRowPoint, tmColPoint, tmTatePos, tmYokoPos, tmPageCount, tmpAdjustedGroupPageNum, PageCount, tmTotalMitsumoriNum)
                            End Select

                            .Pos(0, tmpFirstWmfRangeColPage, 0, tmpFirstWmfRangeColPage).Str = Space(1)
                            k = k + 1
                        End If

                        'VBReportのページ名設定
                        cPrintPreviewEx.SetXlsxReportPageName(PrintPreviewForm.XlsxReport1, tmpResetName1, n, j, i, tmPageLastNum)

                        ' Per-sheet paper size, margins, page breaks and page order are set here
                        ' only for Excel save with roll output.
                        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True Then
                            ' ここでRoll/Sheet全てに渡る用紙サイズ設定を変更する
                            Select Case cPublicVar.m_FlagPaperSize
                                ' Paper flag 1 gives A4 and 2 gives B5. Orientation flag 0 means
                                ' landscape and any other value portrait. Other paper flags leave
                                ' the size untouched.
                                Case 1      ' A4 Ver1.0.1.4
                                    If FlagCoverPageTateYoko = 0 Then
                                        .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XO_LND, , XlsxReport.XLSX_PAPERSIZE.XPS_A4)
                                    Else
                                        .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XO_PORT, , XlsxReport.XLSX_PAPERSIZE.XPS_A4)
                                    End If
                                Case 2      ' B5
                                    If FlagCoverPageTateYoko = 0 Then
                                        .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XO_LND, , XlsxReport.XLSX_PAPERSIZE.XPS_B5)
                                    Else
                                        .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XO_PORT, , XlsxReport.XLSX_PAPERSIZE.XPS_B5)
                                    End If
                            End Select

                            ' マージンの算出にて左右、上下逆設定
                            If FlagCoverPageTateYoko = 0 Then
                                ' ワイドフォーマット
                                ' マージン値変更後サイズ設定
                                .Page.Attr.Margin(tmL, tmR, tmU - tmp20mm, tmD - tmp20mm)
                                ' Both branches first lower the top and bottom margins by tmp20mm,
                                ' so 20 becomes 15. Wide format then breaks at the middle column,
                                ' (cols - 1) / 2 + 1, so 41 columns give 21.
                                .Pos(CInt((tmpFirstWmfRangeColPage - 1) / 2 + 1), tmpFirstWmfRangeRowPage, (tmpFirstWmfRangeColPage - 1) / 2 + 1, tmpFirstWmfRangeRowPage).Break = True
                            Else
                                ' アルバムフォーマット
                                ' マージン値変更後サイズ設定
                                .Page.Attr.Margin(tmL, tmR, tmU - tmp20mm, tmD - tmp20mm)
                                ' Album format breaks at the middle row instead, using the same
                                ' formula on the row count.
                                .Pos(tmpFirstWmfRangeColPage, (tmpFirstWmfRangeRowPage - 1) / 2 + 1, tmpFirstWmfRangeColPage, (tmpFirstWmfRangeRowPage - 1) / 2 + 1).Break = True
                            End If
                            ' A further break at the sheet's last column and row closes the range,
                            ' and the page order runs to the right.
                            .Pos(tmpFirstWmfRangeColPage, tmpFirstWmfRangeRowPage, tmpFirstWmfRangeColPage, tmpFirstWmfRangeRowPage).Break = True
                            .Page.Attr.PageOrder = XlsxReport.XLSX_PAGEORDER.XPO_RIGHT
                        End If
                        .Page.End()
                    Next

                    ' The Excel copy pictures are cleared once per group, after its sheets and
                    ' before the next group or the final output.
                    cPrintAttr.ExCopyPictureClear()

                    ' プログレスバーを閉じる
                    If j = cPrintPreviewEx.GetMaxGroupTabOutPutIndex() Then
                        If cAlbum1.IsFormShown("frmProgressBar") Then
                            If cDrawPicture.m_ProgressBarFrom = cDrawPicture.ProgressBarFrom.MM_ExcelSave Then
                                cPrintPreviewEx.SetExcelSaveText(cPrintPreviewEx.EnumExcelSaveStageKind.MM_FirstSave, "")
                            Else
                                frmProgressBar.Close()
                            End If
                        End If
                    End If

                    If j = cPrintPreviewEx.GetMaxGroupTabOutPutIndex() Then
                        ' Final output happens only at the last output group, once every group's
                        ' sheets are in the workbook.
                        .Option.OverFit = True
                        If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                            .Option.ViewPage = 1

                            ' Preview shows the whole workbook from page 1. Exit For then leaves
                            ' the group loop, not the sheet loop, and the common cleanup after it
                            ' runs.
                            .Out.PreView()
                            ' 印刷プレビュー終了
                            Exit For
                        Else
                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                ' The save progress bar is sized by PageCount, the number of
                                ' sheets begun, before the workbook is written to tmpPath.
                                cPrintAttr.SetExcelFileProgressBar(PageCount)
                                ' エクセル保存の場合
                                .Out.File(tmpPath)

                                ' A non-zero ErrorNo after Out.File means the write failed. The
                                ' error is reported and the same cleanup as on the cancel path
                                ' runs before leaving.
                                If PrintPreviewForm.XlsxReport1.ErrorNo <> 0 Then
                                    If cAlbum1.IsFormShown("frmProgressBar") Then
                                        frmProgressBar.Close()
                                    End If
                                    cPrintPreviewEx.ExcelSaveErrorMessage(PrintPreviewForm.XlsxReport1.ErrorMessage, PrintPreviewForm.XlsxReport1.ErrorNo)
                                    ' エクセルコピーオブジェクト消去
                                    cPrintAttr.ExCopyPictureClear()
                                    ' エクセル保存　終了
                                    cPrintPreviewEx.EraseExcelVar()

                                    ' PageInfoの再呼び出し
                                    ReDim Preserve tmPageInfo(cPublicVar.m_TotalpageNum)
                                    cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
                                    ' VBReportノーマル初期中制御解除
                                    cAlbumLayout.m_FlagPrePrint = False

                                    cPrintPreviewEx.DeleteHeaderFooterLogoPicture()
                                    Exit Sub
                                End If

                                ' 出力したラストページの方が大きい場合は終了ページを置き換える
                                If tmPageLastNum > endPageNum Then
                                    ' The counts below use startPageNum to endPageNum, widened to
                                    ' at least the last sheet index output. When start and end are
                                    ' equal the end is pushed one higher, so 3 to 3 becomes 3 to
                                    ' 4.
                                    endPageNum = tmPageLastNum
                                End If

                                If startPageNum = endPageNum Then
                                    endPageNum = startPageNum + 1
                                End If

                                ' エクセル保存の場合の後処理
                                ' マウスポインタ砂時計
                                frmAlbum.Cursor = Cursors.WaitCursor

                                ' 画像枚数の取得
                                tmpTotalPicNum = cPrintAttr.GetTotalPicKosu(startPageNum, endPageNum)

                                ' プログレスバーの初期化
                                Call cPrintAttr.SetInitProgressBar(tmpTotalPicNum)

                                ' 描画オブジェクト数の取得
                                tmpTotalObjectPicNum = cPageAttribute.GetTotalObjectDrawPicNum(startPageNum, endPageNum)
                                ' Lets the wait cursor and progress bar show before the second
                                ' drawing pass. That pass works on tmPageFirstNum to
                                ' tmPageLastNum, the range of the last group, and writes into the
                                ' file at tmpPath.
                                System.Windows.Forms.Application.DoEvents()

                                ' マウスポインタを元に戻す
                                frmAlbum.Cursor = Cursors.Default

                                ' 画像と罫線オブジェクトの描画
                                画像罫線オブジェクト描画2For袋とじ(CP, tmpPath, tmPageFirstNum, tmPageLastNum, tmpTotalPicNum, tmpTotalObjectPicNum)

                                ' エクセル保存　終了
                                Call cPrintPreviewEx.EraseExcelVar()

                                ' PageInfoの再呼び出し
                                ReDim Preserve tmPageInfo(cPublicVar.m_TotalpageNum)
                                ' The save path restores the shared state itself and leaves the
                                ' routine here.
                                cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
                                ' VBReportノーマル初期中制御解除
                                cAlbumLayout.m_FlagPrePrint = False

                                cPrintPreviewEx.DeleteHeaderFooterLogoPicture()
                                Exit Sub
                            Else
                                ' 印刷の場合 PrintOut
                                Call cPrintPreviewEx.SetCollatePrint(PrintPreviewForm.XlsxReport1, tmpBookMarkID, tmFlag_Preview_Ready, startPageNum, endPageNum, False)
                                Exit For
                            End If
                            ' VBReport end
                        End If
                    End If
                End With

                System.Windows.Forms.Application.DoEvents() ''Ver1.0.1.0

                ' Opens the saved file in Excel when m_FlagExcelOpen is set, and otherwise
                ' confirms the save in a message box. A non-zero ErrorNo shows the report's error
                ' text instead.
                If j = cPrintPreviewEx.GetMaxGroupTabOutPutIndex() Then
                    If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                        If PrintPreviewForm.XlsxReport1.ErrorNo = 0 Then
                            If cPublicVar.m_FlagExcelOpen Then
                                Dim tmpExcelApp As Excel.Application
                                Dim tmpWorkbooks As Excel.Workbooks
                                Dim tmpWB As Excel.Workbook
                                ' マウスポインタ砂時計
                                frmAlbum.Cursor = Cursors.WaitCursor

                                ' オブジェクト生成
                                tmpExcelApp = New Excel.ApplicationClass
                                tmpWorkbooks = tmpExcelApp.Workbooks
                                tmpWB = tmpWorkbooks.Open(tmpPath)
                                tmpExcelApp.Visible = True

                                Dim wh As Integer
                                ' FindWindow looks up the Excel main window by class name so
                                ' SetWindowPos can act on it. A zero handle skips the call.
                                wh = cPrintPreviewEx.FindWindow("XLMAIN", vbNullString)
                                If Not wh = 0 Then
                                    ReturnValue = cAPIFunctions.SetWindowPos(wh, 0, 0, 0, 0, 0, 3)
                                End If

                                ' COM references are released in order: the workbook first, then
                                ' the Workbooks collection, then the application after Quit.
                                tmpWB.Close(False)
                                cPrintAttr.MRComObject(tmpWB, False)
                                cPrintAttr.MRComObject(tmpWorkbooks, False)
                                tmpExcelApp.Quit()
                                cPrintAttr.MRComObject(tmpExcelApp, False)

                                ' マウスポインタを元に戻す
                                frmAlbum.Cursor = Cursors.Default
                            Else
                                MessageBox.Show("Excelへ保存しました", "〈Excelへの保存〉", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        Else
                            MessageBox.Show(PrintPreviewForm.XlsxReport1.ErrorMessage, "〈Excelへの保存〉", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    End If
                End If

                ' PageInfoの再呼び出し
                ReDim Preserve tmPageInfo(cPublicVar.m_TotalpageNum)

                ' With sequential numbering, the group's endPageNum is added to tmPageCount so the
                ' next group's title page starts after it. Otherwise each group restarts numbering
                ' from 0.
                If cPublicVar.m_FlagPageNumSequence = True Then
                    tmPageCount = tmPageCount + endPageNum
                Else
                    tmPageCount = 0
                End If

NEXT_GROUP:
            Next

            ' エクセル保存　終了
            cPrintPreviewEx.EraseExcelVar()   ' クリアー後コピーを再び行うまでオブジェクトの操作ができない

            ' PageInfoの再呼び出し
            ReDim Preserve tmPageInfo(cPublicVar.m_TotalpageNum)

            ' Common cleanup after the group loop, reached after preview or printing. It mirrors
            ' the restoration done on the cancel and error paths.
            cPrintPreviewEx.DeleteHeaderFooterLogoPicture()

            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
            ' VBReportノーマル初期中制御解除
            cAlbumLayout.m_FlagPrePrint = False

        Catch ex As Exception
            ' Error handler. It closes the progress form, reports the message according to the
            ' mode, and performs the same restoration as the other exits, clearing the copy
            ' pictures last.
            With frmProgressBar
                .Close()
                If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                    MessageBox.Show(ex.Message, "印刷プレビューエラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    PrintPreviewForm.Hide()
                ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                    cPrintPreviewEx.ExcelSaveErrorMessage(ex.Message, PrintPreviewForm.XlsxReport1.ErrorNo)
                Else
                    MessageBox.Show(ex.Message, "印刷エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End With

            cPrintPreviewEx.EraseExcelVar()

            cPrintPreviewEx.DeleteHeaderFooterLogoPicture()

            ' PageInfoの再呼び出し
            ReDim Preserve tmPageInfo(cPublicVar.m_TotalpageNum)
            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
            ' VBReportノーマル初期中制御解除
            cAlbumLayout.m_FlagPrePrint = False
            cPrintAttr.ExCopyPictureClear()
        End Try
    End Sub

    ''' <summary>
    ''' Sets the report's paper size for folder output: flag 1 is A3 and flag 2 is B4. Orientation
    ''' flag 0 gives portrait and any other value landscape, the reverse of the roll save branch
    ''' above. Other paper flags change nothing.
    ''' </summary>
    Private Sub SetVBReportExcelFolderPaperSize(ByVal tmpFlagPaperSize As Integer, ByVal tmFlagTY As Integer)
        With PrintPreviewForm.XlsxReport1
            Select Case tmpFlagPaperSize
                Case 1      ' A3
                    If tmFlagTY = 0 Then
                        .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XO_PORT, , XlsxReport.XLSX_PAPERSIZE.XPS_A3)
                    Else
                        .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XO_LND, , XlsxReport.XLSX_PAPERSIZE.XPS_A3)
                    End If
                Case 2      ' B4
                    If tmFlagTY = 0 Then
                        .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XO_PORT, , XlsxReport.XLSX_PAPERSIZE.XPS_B4)
                    Else
                        .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XO_LND, , XlsxReport.XLSX_PAPERSIZE.XPS_B4)
                    End If
            End Select
        End With
    End Sub

    ' フォルダ出力時の用紙サイズ番号を取得する
    Sub GetRealFolderPageSize(ByRef tmpFlagPaperSize As Integer)
        ' Without folder or roll output, the paper flag passes through unchanged. With either, 1
        ' becomes 0 and 2 becomes 3, and any other value leaves the ByRef argument as the caller
        ' passed it.
        If cPrinterSetting.m_FlagPageFolder = False And cPrinterSetting.m_FlagPageRoll = False Then
            tmpFlagPaperSize = cPublicVar.m_FlagPaperSize
        Else
            Select Case cPublicVar.m_FlagPaperSize
                Case 1
                    tmpFlagPaperSize = 0
                Case 2
                    tmpFlagPaperSize = 3
            End Select
        End If
    End Sub

    ' アルバム出力サイズの取得
    Sub GetAlbumFolderPaperSizeEx(ByVal tmpFlagPaperSize As Integer, ByVal tmFlagTY As Integer, ByRef paperW As Single, ByRef paperH As Single, Optional ByVal FlagMargin As Boolean = True)
        ' tmTM is taken off both dimensions: 1 for A4 and 0.5 for B5 when FlagMargin is True, and
        ' 0 otherwise. For example, A4 with orientation flag 0 gives 209 by 296, and with any
        ' other flag 296 by 209. Other paper flags leave paperW and paperH unchanged.
        Dim tmTM As Single
        ' 余白
        If FlagMargin = True Then
            Select Case tmpFlagPaperSize
                Case 1      ' A4
                    tmTM = 1
                Case 2      ' B5
                    tmTM = 0.5
            End Select
        Else
            tmTM = 0
        End If

        Select Case tmpFlagPaperSize
            Case 1      ' A4
                If tmFlagTY = 0 Then
                    paperW = 210 - tmTM
                    paperH = 297 - tmTM
                Else
                    paperW = 297 - tmTM
                    paperH = 210 - tmTM
                End If
            Case 2      ' B5
                If tmFlagTY = 0 Then
                    paperW = 182 - tmTM
                    paperH = 257 - tmTM
                Else
                    paperW = 257 - tmTM
                    paperH = 182 - tmTM
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Copies the four margins for the selected paper index from the cPublicVar margin arrays into
    ''' the ByRef outputs. The index must lie within those arrays.
    ''' </summary>
    Private Sub SetVBReportExcel2007FolderMargin(ByVal tmpFlagSelectedPaper As Integer, ByRef sL As Integer, ByRef sR As Integer, ByRef sU As Integer, ByRef sD As Integer)
        ' VBReport2007用　マージン取得用
        sL = cPublicVar.Lmargin(tmpFlagSelectedPaper)
        sR = cPublicVar.Rmargin(tmpFlagSelectedPaper)

        sU = cPublicVar.Umargin(tmpFlagSelectedPaper)
        sD = cPublicVar.Dmargin(tmpFlagSelectedPaper)
    End Sub
End Module
