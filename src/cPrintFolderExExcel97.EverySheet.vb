' Builds a 袋とじ report through the XlsReport1 object and saves it to tmpPath as an Excel workbook,
' or shows it as a preview. For each album group whose output flag is set, it loads that group's
' data and writes an optional cover sheet (only for the first output group) and an optional group
' title sheet. It then writes one sheet per adjusted page, choosing one of four LayoutN setting
' and drawing routines from the page's tmPageInfo layout style. Every Page.Begin is matched by a
' Page.End, and Out.File runs only on the last output group. Each exit path (cancel, report error,
' exception, normal end) erases the Excel variables, deletes the header/footer logo pictures,
' shrinks tmPageInfo back to m_TotalpageNum, reselects the current album tab and clears
' m_FlagPrePrint.
Imports Report

Partial Module cPrintFolderExExcel97
 '袋とじ印刷の中くり印刷の利用を無くしました(200106)

    ''' <summary>
    ''' 袋とじ印刷をExcel97のシートにセットする
    ''' </summary>
    ''' <param name="CP"></param>
    ''' <param name="tmpPath"></param>
    ''' <param name="startPageNum"></param>
    ''' <param name="endPageNum"></param>
    ''' <param name="nCopies"></param>
    ''' <remarks>ToPastExcel.vb(Excel97用)のPrint_Preview_ExcelSaveEverySheetExcel97と類似している
    ''' <para>印刷設定の用紙サイズの参照方法を変更(Ver4.10.1 2013/4/14)</para></remarks>
    Public Sub Print_Preview_ExcelSaveFor袋とじEverySheetExcel97(ByVal CP As cPrinterSetting.vbReportOutPut, _
                                                        Optional ByVal tmpPath As String = "", _
                                                        Optional ByVal startPageNum As Integer = 0, Optional ByVal endPageNum As Integer = 0, _
                                                       Optional ByVal nCopies As Integer = 0)

        ' None of these four are assigned in this routine. They are handed to the LayoutN setting
        ' call and then to the matching drawing call for the same sheet, so whatever the setting
        ' routine leaves in them reaches the drawing routine.
        Dim hStart As Single
        Dim xPointStart As Single
        Dim wRate_LR As Single
        Dim hRate_TB As Single

        Dim strMLF As String = String.Empty
        Dim nSetumeiConst As Integer
        Dim FlagCoverShow As Boolean
        Dim FlagGroupTitleShow As Boolean
        Dim totalPageNumFor袋とじ As Integer

        Dim PageNumDifference As Integer
        Dim maxPageNum As Integer
        Dim totalPageNum As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim NumForExcelSave As Integer
        Dim endPageNo As Integer
        Dim tmpTotalCol As Integer
        Dim tmpTotalRow As Integer
        Dim tmYoriginStart As Integer

        Dim pageSyuturyoku As Integer
        Dim rJustStart As Integer
        Dim bIsMultiGroup As Boolean
        Dim tmpTotalGroupNum As Integer
        Dim tmpGroupOutPageNum As Integer
        Dim progressMaxNum As Integer
        ' Counts sheets begun: one for the cover, one per group title and one per page sheet. For
        ' example, a cover plus two groups, each with a title and three pages, gives 1 + 2 × (1 +
        ' 3) = 9, the value later passed to SetExcelFileProgressBar.
        Dim tmpPageNumDifference As Integer
        ' Running page offset handed to the title and drawing routines. After each group it grows
        ' by endPageNum when m_FlagPageNumSequence is set, and is reset to 0 otherwise.
        Dim GroupPageNumSumForNum As Integer
        Dim bAnyColSizeFalg As Boolean

        tmpPageNumDifference = 0
        GroupPageNumSumForNum = 0
        ' Decides whether the caller's startPageNum/endPageNum are kept (single group) or replaced
        ' per group by 1 and that group's page count.
        bIsMultiGroup = cPageAttribute.IsMultiGroup()


        bAnyColSizeFalg = False

        Try

            ' Returns before any state is changed, so this early exit has nothing to restore.
            If cAlbumLayout.m_FlagDraw = True Then
                Exit Sub
            End If

            ' Set here and cleared again on every exit path below, including cancel, report error
            ' and exceptions.
            cAlbumLayout.m_FlagPrePrint = True
            '印刷プレビュー利用前(1.2.0.2より以下追加)
            '画面上の元の情報を保存
            Call cPrintPreviewEx.SetCoverAndGroupCover(CP, FlagCoverShow, FlagGroupTitleShow)

            ' Used only to build the group part of the progress label through ShowGroupNum.
            tmpTotalGroupNum = cPrintPreviewEx.GetTotalValidGroupNum()
            Call cAlbumMultiShow.AlbumMultiShowRestoreData(cAlbumMultiShow.m_AlbumTabIndex)

            'エクセルオブジェクトの作成(ユーザーエスケープ時に破壊するため)
            Call cPrintPreviewEx.InitializeExcelVar()


            ' First pass, used only for sequential numbering across several groups. It sums the
            ' adjusted page count of every output group, so later sheets can show one overall
            ' total. For example, adjusted counts of 4 and 2 leave totalPageNumFor袋とじ at 6.
            totalPageNumFor袋とじ = 0
            '通して番号にセットされている場合
            If m_FlagPageNumSequence = True Then
                'ページ数を調べるためだけのセット
                If bIsMultiGroup = True Then
                    For i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                        '印刷対象グループチェック(ページ数カウントのためのセットなので対象群に何もないのはおかしい)
                        If cPublicVar.m_GroupTabOutPut(i) = False Then
                            Continue For
                        End If

                        'グループのセット
                        cAlbumMultiShow.AlbumMultiShowSetData(i)

                        ' The page parameters are ByVal, so overwriting them here does not change
                        ' the caller's values.
                        startPageNum = 1
                        endPageNum = cPrintPreviewEx.GetGroupPageNum(i, CP)
                        '袋とじに対応済み(2007.11.10)
                        j = startPageNum
                        endPageNo = endPageNum
                        totalPageNumFor袋とじ = totalPageNumFor袋とじ + GetAdjustedTotalPageNum(j, endPageNo)
                        ' Called after every group with the running sum; the last call in this
                        ' pass receives the full total.
                        Call SetTotalPageNumFor袋とじ(totalPageNumFor袋とじ, FlagGroupTitleShow, cPublicVar.m_FlagGroupTitleShowNum)
                    Next i

                End If

            End If

            ' Stays 0 in this routine, so the progress label below counts from the first sheet of
            ' each group.
            PageNumDifference = 0
            '全てのグループのページ数を取得
            ReDim m_ExcelPageNum(cAlbumMultiShow.m_AlbumTabNum - 1)

            ' Main pass: each output group appends its sheets to the single report created on the
            ' lowest output group index.
            For i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                '印刷対象グループチェック
                If cPublicVar.m_GroupTabOutPut(i) = False Then
                    Continue For
                End If

                'グループのセット
                cAlbumMultiShow.AlbumMultiShowSetData(i)

                'エクセル印刷のための準備
                Call CreateHeaderFooterLogoPicture()

                ' In multi-group mode every group is written from page 1 to its own page count.
                ' Otherwise the caller's range is used as given.
                If bIsMultiGroup = True Then
                    startPageNum = 1
                    endPageNum = cPrintPreviewEx.GetGroupPageNum(i, CP)
                End If

                ' The group's own adjusted page count is stored in m_ExcelPageNum(i) before it may
                ' be replaced by the overall total below.
                maxPageNum = cPrintPreviewEx.GetGroupPageNum(i, CP)
                '袋とじ(Ver2.0.4.5)
                maxPageNum = GetAdjustedTotalPageNum(1, maxPageNum)

                Call SetTotalPageNumFor袋とじ(maxPageNum, FlagGroupTitleShow, cPublicVar.m_FlagGroupTitleShowNum)
                '袋とじ対応済み(2007.11.10)
                j = startPageNum
                endPageNo = endPageNum
                ' l is the adjusted sheet count for the range, and endPageNo is recomputed so the
                ' k loop runs exactly l times. For example, j = 3 and l = 4 give endPageNo = 6.
                l = GetAdjustedTotalPageNum(j, endPageNo)
                endPageNo = j + l - 1

                cPrintPreviewEx.m_ExcelPageNum(i) = maxPageNum

                ' Becomes the progress bar maximum for this group.
                tmpGroupOutPageNum = l

                '袋とじ
                If m_FlagPageNumSequence = True Then
                    ' With sequential numbering across groups, the title and drawing routines
                    ' receive the overall total from the first pass instead of this group's count.
                    If bIsMultiGroup = True Then
                        maxPageNum = totalPageNumFor袋とじ
                    End If
                End If


                '受け皿の配列(ReportControlコンポーネント用)の取得
                Call cPrintPreviewEx.SetExcelArray(i, endPageNo)

                ' Adds one slot that copies the last entry, so index m_TotalpageNum + 1 exists for
                ' the IsLayoutDifferent(totalPageNum, totalPageNum + 1) check on the last page.
                ' Each group and each exit path shrinks the array back with ReDim Preserve
                ' tmPageInfo(m_TotalpageNum).
                ReDim Preserve tmPageInfo(m_TotalpageNum + 1)
                tmPageInfo(m_TotalpageNum + 1) = tmPageInfo(m_TotalpageNum)

                ' Subtracted from the top and bottom margins when automatic page breaks are set
                ' below.
                rJustStart = 5
                '中止フラグのセット
                m_FlagBreak = False

                ' Checked again at the last group, through cDrawPicture.m_ProgressBarFrom, to
                ' decide whether the progress form stays open.
                m_ProgressBarFrom = ProgressBarFrom.MM_ExcelSave
                With frmProgressBar
                    ' The form is shown only once, so the second and later groups reuse the same
                    ' window.
                    If cAlbum1.IsFormShown("frmProgressBar") = False Then
                        '中止ボタンがないとプレビューや中止が出来ないため
                        .Show(frmAlbum)
                    End If
                    'プリンターのサイズからカラム取得(ポイントに無いからカラムにミリが無いと拡大印刷出来ないので、カラムでなくして)
                    'ミリを取得できるフラグ(袋とじ)
                    SetExcelColPointAndRowFactorAndColfactor()
                    'プレビュー情報出力
                    Call SetExcelSaveText(cPrintPreviewEx.EnumExcelSaveStageKind.MM_SavePrepare)
                    .Refresh()

                    ' The per-group maximum equals the number of page sheets this group will
                    ' write.
                    progressMaxNum = tmpGroupOutPageNum
                    .ProgressBar1.Maximum = progressMaxNum
                    .ProgressBar1.Value = 0
                    .Label1.Text = 1 & "/" & progressMaxNum
                    .lblUnit.Text = "ページ" & ShowGroupNum(i, tmpTotalGroupNum)
                End With


                ' Passed to SetXlsReportPageName for every page sheet.
                NumForExcelSave = 1

                ' totalPageNum indexes tmPageInfo. It starts at j and advances by 1 or 2 per
                ' sheet, while k always advances by 1.
                totalPageNum = j


                With PrintPreviewForm.XlsReport1
                    ' The report is created once, on the lowest output group index, and later
                    ' groups add sheets to it. The preview options apply only to preview output.
                    If i = GetMinGroupTabOutPutIndex() Then
                        If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                            .Option.ViewCaption = "印刷プレビュー "
                            .Option.ViewSaveButtonHide = True
                            .Option.DspMarginArea = True
                            .Option.ViewZoom = -1
                        End If

                        ' Must run before the first Page.Begin. The surrounding index check limits
                        ' it to one call per report.
                        .Start.Create(CType(2000, ENUM_VERSION))
                        'レポートの開始(表紙)
                        If FlagCoverShow = True Then
                            .Page.Begin("sheet1", "1")
                            Call PrintCoverDrawFor袋とじExcel97(CP)

                            .Page.Name = "表紙"
                            .Page.End()
                            ' The cover sheet is counted like any other sheet in
                            ' tmpPageNumDifference.
                            tmpPageNumDifference = tmpPageNumDifference + 1
                        End If
                    End If

                    'レポートの開始(グループ名)
                    If FlagGroupTitleShow = True Then
                        .Page.Begin("sheet1", "1")
                        ' Draws the title with the running offset and the page total, then
                        ' refreshes the 袋とじ page total, passing True as the last argument.
                        Call PrintGroupTitleDrawFor袋とじExcel97(i, CP, GroupPageNumSumForNum, maxPageNum)
                        Call SetTotalPageNumFor袋とじ(GroupPageNumSumForNum, FlagGroupTitleShow, cPublicVar.m_FlagGroupTitleShowNum, True)
                        ' The title sheet is named after the group's first sheet name.
                        .Page.Name = cPrintPreviewEx.GetExcelSheetName(i, 0) & "(鑑)"
                        .Page.End()

                        tmpPageNumDifference = tmpPageNumDifference + 1
                    End If


                    ' One report sheet per adjusted page. Each iteration begins and ends exactly
                    ' one sheet.
                    For k = j To endPageNo
                        '実際のプログレスバーの動き(印刷中)
                        With frmProgressBar

                            ' When the next step would reach the maximum, the code raises the
                            ' maximum by one, sets the value, steps it back and restores the
                            ' maximum. For example, with Maximum 3 and Value 2 the sequence is
                            ' Maximum 4, Value 4, Value 3, Maximum 3, so the bar ends full.
                            If .ProgressBar1.Value + 1 < progressMaxNum Then
                                .ProgressBar1.Value = .ProgressBar1.Value + 1
                            Else
                                .ProgressBar1.Maximum = .ProgressBar1.Maximum + 1
                                .ProgressBar1.Value = .ProgressBar1.Maximum
                                .ProgressBar1.Value = .ProgressBar1.Value - 1
                                .ProgressBar1.Maximum = .ProgressBar1.Maximum - 1
                                ' プログレスバーの表示を更新する
                                .ProgressBar1.Refresh()
                            End If

                            ' k - j + 1 is the 1-based position of this sheet within the group,
                            ' for example 2/5 on the second sheet of five.
                            .Label1.Text = (k - j + 1 + PageNumDifference) & "/" & progressMaxNum
                            .lblUnit.Text = "ページ" & ShowGroupNum(i, tmpTotalGroupNum)

                        End With

                        ' Lets the progress form repaint and handle input before m_FlagBreak is
                        ' checked below.
                        Application.DoEvents()

                        ' The sheet is begun before the cancel check, which is why the cancel
                        ' branch calls Page.End first.
                        .Page.Begin("sheet1", "1")
                        .Page.Attr.Center = ENUM_PAGECENTER.CENTER_NO
                        tmpPageNumDifference = tmpPageNumDifference + 1
                        tmYoriginStart = 0

                        '実際の印刷処理はここから
                        If m_FlagBreak = True Then
                            ' Cancel path: closes the open sheet and the forms, then performs the
                            ' same teardown as the error paths. It returns before Out.File, so no
                            ' file is written.
                            Beep()
                            .Page.End()
                            frmProgressBar.Hide()
                            frmProgressBar.Close()

                            If CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                                '印刷プレビューフォームの名前で非表示にする
                                PrintPreviewForm.Hide()
                            End If

                            Application.DoEvents()

                            Call cPrintAttr.ExCopyPictureClear()

                            'エクセルオブジェクトの破壊
                            Call cPrintPreviewEx.EraseExcelVar()


                            ' Removes the extra tmPageInfo slot added for this group.
                            ReDim Preserve tmPageInfo(m_TotalpageNum)


                            ' Reloads the tab that was current before the group loop switched
                            ' data.
                            Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)


                            cAlbumLayout.m_FlagPrePrint = False

                            cPrintPreviewEx.DeleteHeaderFooterLogoPicture()


                            Exit Sub
                        End If

                        '地色設定(厚紙)
                        nSetumeiConst = tmPageInfo(totalPageNum).tmLayoutStyle + 1

                        ' A value of 0 selects the portrait branches here and in the paper size
                        ' routines; any other value selects the other branch.
                        pageSyuturyoku = GetFlagTY(totalPageNum)

                        ' Excel97はシートが変わる際に用紙向き設定が可能なタイプ

                        '印刷する用紙に向き設定
                        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageFolder = True Then
                            ' Centering is applied only for Excel save with m_FlagPageFolder set:
                            ' vertical for 0, horizontal otherwise.
                            If m_FlagPageFolder = True Then
                                If pageSyuturyoku = 0 Then  '0が縦位置
                                    .Page.Attr.Center = ENUM_PAGECENTER.CENTER_V
                                Else
                                    .Page.Attr.Center = ENUM_PAGECENTER.CENTER_H
                                End If
                            End If
                        End If
                        'エクセルページ設定(縦横,サイズ)
                        Call SetVBReportExcel97FolderPaperSize(m_FlagPaperSize, pageSyuturyoku)

                        ' Layout styles 0 to 3 select routines 1 to 4. Any other style runs no
                        ' setting routine and no drawing routine for this sheet.
                        Select Case nSetumeiConst

                            Case 1
                                Call Layout1SettingFor袋とじExcel97(i, CP, k, totalPageNum, wRate_LR, hRate_TB, xPointStart, hStart)
                            Case 2
                                Call Layout2SettingFor袋とじExcel97(i, CP, k, totalPageNum, wRate_LR, hRate_TB, xPointStart, hStart)
                            Case 3
                                Call Layout3SettingFor袋とじExcel97(i, CP, k, totalPageNum, wRate_LR, hRate_TB, xPointStart, hStart)
                            Case 4
                                Call Layout4SettingFor袋とじExcel97(i, CP, k, totalPageNum, wRate_LR, hRate_TB, xPointStart, hStart)

                        End Select


                        ' Read after the setting routine. These counts place the filler cell and
                        ' the page breaks for this sheet.
                        tmpTotalCol = emTotalCol(i)(k)
                        tmpTotalRow = emTotalRow(i)(k)

                        '片綴じの場合の描画
                        If IsLayoutDifferent(totalPageNum, totalPageNum + 1) = False Then

                            ' When the next tmPageInfo entry has the same layout, the drawing
                            ' routine receives mTate and mYoko and two entries are consumed.
                            ' Otherwise it receives zeros and one entry is consumed.
                            Select Case nSetumeiConst
                                Case 1
                                    '指定された座標に図を描く
                                    Call Layout1DrawingFor袋とじExcel97(i, CP, mTate, mYoko, k, totalPageNum, wRate_LR, hRate_TB, xPointStart, hStart, GroupPageNumSumForNum, maxPageNum, tmpPageNumDifference, tmYoriginStart)
                                Case 2
                                    Call Layout2DrawingFor袋とじExcel97(i, CP, mTate, mYoko, k, totalPageNum, wRate_LR, hRate_TB, xPointStart, hStart, GroupPageNumSumForNum, maxPageNum, tmpPageNumDifference, tmYoriginStart)
                                Case 3
                                    '指定された座標に図を描く   
                                    Call Layout3DrawingFor袋とじExcel97(i, CP, mTate, mYoko, k, totalPageNum, wRate_LR, hRate_TB, xPointStart, hStart, GroupPageNumSumForNum, maxPageNum, tmpPageNumDifference, tmYoriginStart)
                                Case 4
                                    Call Layout4DrawingFor袋とじExcel97(i, CP, mTate, mYoko, k, totalPageNum, wRate_LR, hRate_TB, xPointStart, hStart, GroupPageNumSumForNum, maxPageNum, tmpPageNumDifference, tmYoriginStart)


                            End Select

                            ' Skips past both entries drawn on this sheet.
                            totalPageNum = totalPageNum + 2
                        Else
                            Select Case nSetumeiConst
                                Case 1
                                    Call Layout1DrawingFor袋とじExcel97(i, CP, 0, 0, k, totalPageNum, wRate_LR, hRate_TB, xPointStart, hStart, GroupPageNumSumForNum, maxPageNum, tmpPageNumDifference, tmYoriginStart)
                                Case 2
                                    Call Layout2DrawingFor袋とじExcel97(i, CP, 0, 0, k, totalPageNum, wRate_LR, hRate_TB, xPointStart, hStart, GroupPageNumSumForNum, maxPageNum, tmpPageNumDifference, tmYoriginStart)
                                Case 3
                                    Call Layout3DrawingFor袋とじExcel97(i, CP, 0, 0, k, totalPageNum, wRate_LR, hRate_TB, xPointStart, hStart, GroupPageNumSumForNum, maxPageNum, tmpPageNumDifference, tmYoriginStart)
                                Case 4
                                    Call Layout4DrawingFor袋とじExcel97(i, CP, 0, 0, k, totalPageNum, wRate_LR, hRate_TB, xPointStart, hStart, GroupPageNumSumForNum, maxPageNum, tmpPageNumDifference, tmYoriginStart)


                            End Select

                            '同期に向けて(これがないと次ページが空白になります)
                            .Pos(0, tmpTotalCol, 0, tmpTotalCol).Str = Space(1)

                            ' Only one entry was drawn, so the next sheet starts at the following
                            ' page.
                            totalPageNum = totalPageNum + 1

                        End If

                        '印刷ページを設定(シート名を通し番号にする)(Ver2.0.3.3)
                        'ライセンス認証に伴う新設(2010/5/4)
                        Call SetXlsReportPageName(cPrinterSetting.PrintPreviewForm.XlsReport1, bAnyColSizeFalg, NumForExcelSave, i, k, endPageNo)

                        '自動的にページを改ページする場合はフラグセット(縦横)
                        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True Then
                            ' For automatic page breaks the size is switched to A4 or B5, with
                            ' orientation opposite to SetVBReportExcel97FolderPaperSize. For
                            ' example, flag 1 with pageSyuturyoku 0 changes LANDSCAPE A3 to
                            ' PORTRAIT A4. Other paper flags keep the earlier size.
                            Select Case cPublicVar.m_FlagPaperSize
                                Case 1
                                    If pageSyuturyoku = 0 Then
                                        .Page.Attr.Size(ENUM_ORIENTATION.PORTRAIT, , ENUM_PAPERSIZE.A4)
                                    Else
                                        .Page.Attr.Size(ENUM_ORIENTATION.LANDSCAPE, , ENUM_PAPERSIZE.A4)
                                    End If

                                Case 2
                                    If pageSyuturyoku = 0 Then
                                        .Page.Attr.Size(ENUM_ORIENTATION.PORTRAIT, , ENUM_PAPERSIZE.B5)
                                    Else
                                        .Page.Attr.Size(ENUM_ORIENTATION.LANDSCAPE, , ENUM_PAPERSIZE.B5)
                                    End If

                            End Select

                            'ここで用紙サイズを変えるとこちらの用紙サイズが使用される(2002.11.12)
                            '袋とじ時修正(2007.11.10)
                            If pageSyuturyoku = 0 Then
                                ' Portrait sheets break after the middle column and the last
                                ' column, splitting the sheet into two printed pages. Landscape
                                ' sheets break after the middle row and the last row instead. For
                                ' example, 21 columns give a break at (21 - 1) / 2 + 1 = 11.
                                .Page.Attr.Margin(tmL, tmR, tmU - rJustStart, tmD - rJustStart)
                                .Pos((tmpTotalCol - 1) / 2 + 1, tmpTotalRow, (tmpTotalCol - 1) / 2 + 1, tmpTotalRow).Break = True
                                .Pos(tmpTotalCol, tmpTotalRow, tmpTotalCol, tmpTotalRow).Break = True
                            Else
                                .Page.Attr.Margin(tmL, tmR, tmU - rJustStart, tmD - rJustStart)
                                .Pos(tmpTotalCol, (tmpTotalRow - 1) / 2 + 1, tmpTotalCol, (tmpTotalRow - 1) / 2 + 1).Break = True
                                .Pos(tmpTotalCol, tmpTotalRow, tmpTotalCol, tmpTotalRow).Break = True
                            End If
                            '改ページ(縦)
                            .Page.Attr.PageOrder = ENUM_PAGEORDER.DOWN_RIGHT
                        End If

                        ' Closes the sheet begun at the top of this iteration.
                        .Page.End()

                    Next k


                    ' Clears the copied picture after each group's sheets are written.
                    Call cPrintAttr.ExCopyPictureClear()


                    ' At the last output group, an Excel-save progress form is kept open with the
                    ' first-save text; a form opened for any other source is closed.
                    If i = cPrintPreviewEx.GetMaxGroupTabOutPutIndex Then
                        If cAlbum1.IsFormShown("frmProgressBar") = True Then
                            If cDrawPicture.m_ProgressBarFrom = cDrawPicture.ProgressBarFrom.MM_ExcelSave Then
                                'エクセル印刷の場合、同時保存でなければまだ残っている必要がある
                                Call SetExcelSaveText(cPrintPreviewEx.EnumExcelSaveStageKind.MM_FirstSave)
                            Else
                                frmProgressBar.Close()
                            End If
                        End If

                    End If

                    '描画設定(ReportControlコンポーネントのPropertyでは正しくレイアウトされないので)
                    If i = cPrintPreviewEx.GetMaxGroupTabOutPutIndex Then
                        'ExcelSaveの場合 ミリ単位かカラムかの選択を行う
                        .Option.OverFit = True

                        '順番を逆にしたためのフラグセット(2000.02.27)
                        '総ファイル数を以下の関数にセット(同時保存の場合はレイアウト行数)
                        Call SetExcelFileProgressBar(tmpPageNumDifference)
                        ' Writes every sheet accumulated across all groups in one call. A nonzero
                        ' ErrorNo afterwards stops processing before any object drawing.
                        Call .Out.File(tmpPath)

                        'エラーの場合、処理を中断する(2010/5/17 エラー対応を追加)
                        If cPrinterSetting.PrintPreviewForm.XlsReport1.ErrorNo <> 0 Then
                            If cAlbum1.IsFormShown("frmProgressBar") = True Then
                                frmProgressBar.Close()
                            End If


                            Call cPrintPreviewEx.ExcelSaveErrorMessage(cPrinterSetting.PrintPreviewForm.XlsReport1.ErrorMessage, cPrinterSetting.PrintPreviewForm.XlsReport1.ErrorNo)

                            Call cPrintAttr.ExCopyPictureClear()

                            'エクセルオブジェクトの破壊
                            Call cPrintPreviewEx.EraseExcelVar()


                            ' The same teardown as the cancel path, run after the error message is
                            ' shown.
                            ReDim Preserve tmPageInfo(m_TotalpageNum)

                            Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)


                            cAlbumLayout.m_FlagPrePrint = False

                            cPrintPreviewEx.DeleteHeaderFooterLogoPicture()


                            Exit Sub
                        End If

                        ' (2.3.0.6)
                        If endPageNo > endPageNum Then
                            ' Widens the range when the adjustment made the last page number
                            ' larger. If start and end then coincide, the end is pushed one
                            ' further, so 1..1 becomes 1..2.
                            endPageNum = endPageNo
                        End If

                        If startPageNum = endPageNum Then
                            endPageNum = startPageNum + 1
                        End If

                        '画像のない罫線のみのオブジェクトがある場合、選択する方がよい(2002.01.16)
                        'For文での判定を高速化するため
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.WaitCursor
                        Dim selectedPicPpKosu As Integer

                        ' The picture count over startPageNum..endPageNum initialises the progress
                        ' bar for the drawing stage that follows.
                        selectedPicPpKosu = cPrintAttr.GetTotalPicKosu(startPageNum, endPageNum)
                        ' プログレスバー初期設定
                        cPrintAttr.SetInitProgressBar(selectedPicPpKosu)
                        ' (※□表示オブジェクトが複数なら単一選択時でも個数が変わってしまう)
                        Dim totalObjectDrawPicNum As Integer

                        ' Both counts are passed to the final drawing routine together with the
                        ' j..endPageNo sheet range.
                        totalObjectDrawPicNum = GetTotalObjectDrawPicNum(startPageNum, endPageNum)
                        Application.DoEvents()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default

                        '基本的な枠などの描画部分はこちらへいっています！
                        画像罫線オブジェクト描画2For袋とじ(CP, tmpPath, j, endPageNo, selectedPicPpKosu, totalObjectDrawPicNum)
                    End If
                    ' Trims tmPageInfo after each group, so the ReDim at the top of the next group
                    ' again adds exactly one slot.
                    ReDim Preserve tmPageInfo(m_TotalpageNum)
                End With

                ' With sequential numbering, the next group's offset is the sum of the previous
                ' groups' endPageNum values. For example, 4 and 6 give offsets 0, 4 and 10.
                If m_FlagPageNumSequence = True Then
                    GroupPageNumSumForNum = GroupPageNumSumForNum + endPageNum
                Else
                    GroupPageNumSumForNum = 0
                End If
            Next i


            'エクセルオブジェクトの破壊
            Call cPrintPreviewEx.EraseExcelVar()

            ' Normal-exit teardown, in the same order as the cancel and error paths.
            Call cPrintPreviewEx.DeleteHeaderFooterLogoPicture()

            Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)

            cAlbumLayout.m_FlagPrePrint = False


        Catch ex As Exception
            ' The exception message is shown with the report's current ErrorNo, followed by the
            ' same teardown as the other exit paths.
            frmProgressBar.Close()

            Call cPrintPreviewEx.ExcelSaveErrorMessage(ex.Message, cPrinterSetting.PrintPreviewForm.XlsReport1.ErrorNo)


            'エクセルオブジェクトの破壊
            Call cPrintPreviewEx.EraseExcelVar()


            Call cPrintPreviewEx.DeleteHeaderFooterLogoPicture()
            ReDim Preserve tmPageInfo(m_TotalpageNum)


            Call cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)


            cAlbumLayout.m_FlagPrePrint = False

            Call cPrintAttr.ExCopyPictureClear()

            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Sets the sheet size from the paper flag: 1 gives A3 and 2 gives B4, LANDSCAPE when tmFlagTY
    ''' is 0 and PORTRAIT otherwise. Any other paper flag leaves the size unchanged. It runs for
    ''' every page sheet before the layout routines, and the automatic page-break block may override
    ''' it with A4 or B5.
    ''' </summary>
    Private Sub SetVBReportExcel97FolderPaperSize(ByVal tmpFlagPaperSize As Integer, ByVal tmFlagTY As Integer)
        ' Excel97はシートが変わる際に用紙向き設定が可能なタイプ
        With PrintPreviewForm.XlsReport1
            Select Case tmpFlagPaperSize
                Case 1
                    If tmFlagTY = 0 Then
                        .Page.Attr.Size(ENUM_ORIENTATION.LANDSCAPE, , ENUM_PAPERSIZE.A3)
                    Else
                        .Page.Attr.Size(ENUM_ORIENTATION.PORTRAIT, , ENUM_PAPERSIZE.A3)

                    End If

                Case 2
                    If tmFlagTY = 0 Then
                        .Page.Attr.Size(ENUM_ORIENTATION.LANDSCAPE, , ENUM_PAPERSIZE.B4)
                    Else
                        .Page.Attr.Size(ENUM_ORIENTATION.PORTRAIT, , ENUM_PAPERSIZE.B4)

                    End If

            End Select
        End With

    End Sub
End Module
