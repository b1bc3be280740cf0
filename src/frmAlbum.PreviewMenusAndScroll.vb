' Builds and shows the album's print preview and handles the main form's zoom, scrolling, menu,
' help and keyboard navigation. DoPreview hides any preview already shown, picks the output type
' from the print layout, and finds the first and last page to render from the page-selection mode.
' It then counts the preview's pages, adding cover and group-title pages, passes the range to the
' single, spread or folder renderer, and shows the preview form if the report set no error. While
' it runs it overrides shared state: album page counts, the total page number, per-album page
' start numbers and folder paper sizes, and it puts each back afterwards, so these save/restore
' pairs must stay matched. Most of the other handlers return at once while a drawing, pre-print,
' or album open/save flag is set.
Option Strict Off
Option Explicit On
Imports System.IO

Partial Public Class frmAlbum
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' PrintGroupIndex is used as the first page to render and PreviewEndPageNum as the last; every
    ''' later page count and the renderer call derive from these two values.
    ''' </summary>
    Public Sub DoPreview()
        Dim PreviewEndPageNum As Integer
        Dim PrintGroupIndex As Integer
        Dim iPrintStartPageNum As Integer
        Dim strPageRangeTest As Integer
        ' These arrays hold each album's own paper size while the folder layout swaps in its paper
        ' size, so they can be put back after rendering; they are sized to the album tab count.
        Dim PagefolderPaperHeight(cAlbumMultiShow.m_AlbumTabNum - 1) As Integer
        Dim PagefolderPaperWidth(cAlbumMultiShow.m_AlbumTabNum - 1) As Integer
        ' Holds a copy of each album's page count, so the counts changed for single-page all-page
        ' preview can be restored after rendering.
        Dim PreviewTotalPageNum() As Integer
        Dim ii As Integer
        Dim TotpageNum As Integer
        Dim iEndPageNum As Integer
        Dim lOutputType As cPublicVar.EnumOutPutType


        ' With errors resumed, a failing step is skipped and execution continues, so the restore
        ' steps after rendering still run; a failed call simply leaves its target value unchanged
        ' or zero.
        On Error Resume Next

        If cPublicVar.FlagPrintPreviewFormShown = True Then
            cPrinterSetting.PrintPreviewForm.Visible = False
        End If

        ' Without the report library nothing can be rendered, so the method leaves before any
        ' shared state is touched.
        If cAlbum1.IsVBReportDllExists() = False Then
            Exit Sub
        End If

        cPrinterSetting.m_FlagfrmPreviewNoActivate = False
        cPrinterSetting.m_FlagCoverPreview = False

        ' m_FlagCoverPreview was set False just above, so the progress form is always shown here.
        If cPrinterSetting.m_FlagCoverPreview = False Then
            frmProgressBar.Show(Me)
            frmProgressBar.Text = "〈印刷プレビュー準備中〉"
            Application.DoEvents()
        End If


        ' Any layout other than single or double print is treated as folder output.
        If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
            lOutputType = cPublicVar.EnumOutPutType.mm_Single
        Else
            If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.DoublePrint Then
                lOutputType = cPublicVar.EnumOutPutType.mm_Double
            Else
                lOutputType = cPublicVar.EnumOutPutType.mm_Folder
            End If
        End If

        ' m_FlagDraw stays set while the screen layout may be switched, so zoom, menu and other
        ' guarded handlers return instead of redrawing in between.
        cAlbumLayout.m_FlagDraw = True

        ' When m_FlagPrintFolderSelect is set, the screen layout is switched to match the print
        ' layout before pages are counted; the True argument is passed for the shown-page and
        ' indicated-page modes.
        If cPrinterSetting.m_FlagPrintFolderSelect Then
            Select Case cPrinterSetting.m_PrintPageSelect
                Case cPrinterSetting.PageSelect.MM_AllPage
                    IfSingleLayoutChangeToDoubleOrViceVersa(lOutputType, False)

                Case cPrinterSetting.PageSelect.MM_ShownPage
                    ' A left page number of 0 is mapped to 1, and after the layout switch a start
                    ' outside 1 to m_TotalpageNum is reset to 1.
                    iPrintStartPageNum = cPublicVar.m_PageNumL
                    If iPrintStartPageNum = 0 Then iPrintStartPageNum = 1

                    IfSingleLayoutChangeToDoubleOrViceVersa(lOutputType, True)

                    If iPrintStartPageNum <= 0 Or iPrintStartPageNum > cPublicVar.m_TotalpageNum Then iPrintStartPageNum = 1

                Case cPrinterSetting.PageSelect.MM_IndicatedPage
                    IfSingleLayoutChangeToDoubleOrViceVersa(lOutputType, True)
            End Select
        End If

        cAlbumLayout.m_FlagDraw = False

        ReDim PreviewTotalPageNum(cAlbumMultiShow.m_AlbumTabNum - 1)

        If cPrinterSetting.m_FlagPrintFolderSelect Then
            If cPrinterSetting.m_PrintPageSelect = cPrinterSetting.PageSelect.MM_AllPage Then
                If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
                    ' For single-page printing of all pages, each album's page count is saved
                    ' first. An album with exactly two pages whose page 2 is blank is then counted
                    ' as one page, so no empty sheet is previewed.
                    For ii = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                        PreviewTotalPageNum(cAlbumMultiShow.GetAlbumIndex(ii)) = cAlbumMultiShow.tempAlbumTotalpageNum(cAlbumMultiShow.GetAlbumIndex(ii))
                        If cAlbumMultiShow.tempAlbumTotalpageNum(cAlbumMultiShow.GetAlbumIndex(ii)) = 2 Then
                            If cAlbumMultiShow.IsAlbumPageBlank(ii, 2) Then
                                cAlbumMultiShow.tempAlbumTotalpageNum(cAlbumMultiShow.GetAlbumIndex(ii)) = 1
                            End If
                        End If
                    Next ii
                    ' TotpageNum keeps the real total so it can be restored after rendering; the
                    ' same two-page blank rule is applied to the current album's total.
                    TotpageNum = cPublicVar.m_TotalpageNum
                    If cPublicVar.m_TotalpageNum = 2 Then
                        If cAlbumMultiShow.IsAlbumPageBlank(cAlbumMultiShow.m_AlbumTabIndex, 2) Then cPublicVar.m_TotalpageNum = 1
                    End If
                End If
                ' All pages run from 1 to the end page that GetAdjustedEndPageNum gives for the
                ' total under the chosen output type.
                iEndPageNum = cPublicVar.m_TotalpageNum
                PrintGroupIndex = 1
                PreviewEndPageNum = cPrintPreviewEx.GetAdjustedEndPageNum(PrintGroupIndex, iEndPageNum, lOutputType)
            Else
                If cPrinterSetting.m_PrintPageSelect = cPrinterSetting.PageSelect.MM_ShownPage Then
                    If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
                        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
                            ' Single print of the shown page previews only the current left page.
                            ' In the two-page screen layout a left page of 0 becomes 1, but the
                            ' single-page layout uses m_PageNumL unchanged.
                            iEndPageNum = cPublicVar.m_PageNumL
                        Else
                            If cPublicVar.m_PageNumL <> 0 Then iEndPageNum = cPublicVar.m_PageNumL Else iEndPageNum = 1
                        End If
                        PrintGroupIndex = iEndPageNum
                        PreviewEndPageNum = iEndPageNum
                    Else

                        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
                            iEndPageNum = cPublicVar.m_PageNumL
                        Else
                            If cPublicVar.m_PageNumL <> 0 Then
                                iEndPageNum = cPublicVar.m_PageNumL
                            Else
                                iEndPageNum = 1
                            End If
                        End If
                        ' The start is one past the adjusted end of the page before the shown one.
                        ' For example, viewing page 5 gives GetAdjustedEndPageNum(1, 4, ...) + 1.
                        ' Folder print ends at the adjusted end of the shown page, and double
                        ' print previews only the start page.
                        PrintGroupIndex = cPrintPreviewEx.GetAdjustedEndPageNum(1, iEndPageNum - 1, lOutputType) + 1
                        If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.PageFolderPrint Then
                            PreviewEndPageNum = cPrintPreviewEx.GetAdjustedEndPageNum(1, iEndPageNum, lOutputType)
                        Else
                            PreviewEndPageNum = PrintGroupIndex
                        End If

                        ' In the two-page screen layout with folder or double print, the start is
                        ' moved back to an odd page and the end forward to an even page, so whole
                        ' spreads are covered; for example, a range of 4 to 5 becomes 3 to 6.
                        If cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage Then
                            If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.PageFolderPrint Or cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.DoublePrint Then
                                If PrintGroupIndex Mod 2 = 0 Then PrintGroupIndex = PrintGroupIndex - 1
                                If PreviewEndPageNum Mod 2 = 1 Then PreviewEndPageNum = PreviewEndPageNum + 1
                            End If
                        End If
                    End If
                ElseIf cPrinterSetting.m_PrintPageSelect = cPrinterSetting.PageSelect.MM_IndicatedPage Then
                    ' m_strPageRange is either "a-b" or a single number; Val reads the leading
                    ' number and gives 0 for non-numeric text. For example, "3-7" yields 3 and 7,
                    ' and "5" yields 5 and 5.
                    strPageRangeTest = cPrinterSetting.m_strPageRange.IndexOf("-")
                    If strPageRangeTest > -1 Then
                        PrintGroupIndex = Val(cPrinterSetting.m_strPageRange.Substring(0, strPageRangeTest))
                        iEndPageNum = Val(cPrinterSetting.m_strPageRange.Substring(strPageRangeTest + 1))
                    Else
                        PrintGroupIndex = Val(cPrinterSetting.m_strPageRange)
                        iEndPageNum = Val(cPrinterSetting.m_strPageRange)
                    End If

                    ' Both ends are adjusted as in the shown-page mode, then widened to whole
                    ' spreads below.
                    PrintGroupIndex = cPrintPreviewEx.GetAdjustedEndPageNum(1, PrintGroupIndex - 1, lOutputType) + 1
                    PreviewEndPageNum = cPrintPreviewEx.GetAdjustedEndPageNum(1, iEndPageNum, lOutputType)

                    If cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage Then
                        If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.PageFolderPrint Or cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.DoublePrint Then
                            If PrintGroupIndex Mod 2 = 0 Then PrintGroupIndex = PrintGroupIndex - 1
                            If PreviewEndPageNum Mod 2 = 1 Then PreviewEndPageNum = PreviewEndPageNum + 1
                        End If
                    End If
                End If
            End If
        Else
            ' Without m_FlagPrintFolderSelect the whole album, from page 1 to the current total,
            ' is previewed.
            PrintGroupIndex = 1
            PreviewEndPageNum = cPublicVar.m_TotalpageNum
        End If

        ' A single group means the page range is counted directly below; with more groups the
        ' count is left to GetGroupTotalPageNum.
        Dim tempPageGroupTotalNum As Integer

        ' 印刷グループの総数を設定する
        tempPageGroupTotalNum = cPageAttribute.GetGroupNum()

        Dim PageTotalNum As Integer

        ' Each branch sets the page-roll and page-folder flags read by the renderers and computes
        ' PageTotalNum. For single print the count is the range length plus one cover page plus
        ' one title page per group; for example, pages 3 to 7 with cover and titles in one group
        ' give 5 + 1 + 1 = 7.
        If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
            ' 単ページ印刷なら"Drawing única Página" とする
            cPrinterSetting.m_FlagPageRoll = False
            cPrinterSetting.m_FlagPageFolder = False

            If cPrinterSetting.m_FlagPrintFolderSelect = True Then
                If tempPageGroupTotalNum = 1 Then
                    PageTotalNum = PreviewEndPageNum - PrintGroupIndex + 1
                    If cPrinterSetting.m_FlagShowCover Then PageTotalNum = PageTotalNum + 1
                    If cPrinterSetting.m_FlagShowGroupTitle Then PageTotalNum = PageTotalNum + tempPageGroupTotalNum

                Else
                    PageTotalNum = cPrintPreviewEx.GetGroupTotalPageNum(cPrinterSetting.vbReportOutPut.MM_Preview, True)
                End If
            Else
                ' Without m_FlagPrintFolderSelect only the cover is added; group titles are not
                ' counted in this case.
                PageTotalNum = cPublicVar.m_TotalpageNum
                If cPrinterSetting.m_FlagShowCover Then PageTotalNum = PageTotalNum + 1
            End If

        Else
            If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.DoublePrint Then
                ' 見開き印刷なら"Drawing Difundir" とする
                cPrinterSetting.m_FlagPageRoll = True
                cPrinterSetting.m_FlagPageFolder = False

                If cPrinterSetting.m_FlagPrintFolderSelect Then
                    PageTotalNum = PreviewEndPageNum - PrintGroupIndex + 1
                Else
                    PageTotalNum = cPublicVar.m_TotalpageNum
                End If

                If tempPageGroupTotalNum = 1 Then
                    ' For spreads the cover and each group title count as two pages each, on top
                    ' of the spread-adjusted page count.
                    PageTotalNum = cPrintPreviewEx.GetPageRollAdjustedTotalPageNum(PrintGroupIndex, PreviewEndPageNum)
                    If cPrinterSetting.m_FlagShowCover Then PageTotalNum = PageTotalNum + 2
                    If cPrinterSetting.m_FlagShowGroupTitle Then PageTotalNum = PageTotalNum + (tempPageGroupTotalNum * 2)
                Else
                    PageTotalNum = cPrintPreviewEx.GetGroupTotalPageNum(cPrinterSetting.vbReportOutPut.MM_Preview, True)
                End If
            Else
                ' If the layout is none of the three types, PageTotalNum stays 0 and the flags
                ' keep their earlier values.
                If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.PageFolderPrint Then
                    ' 袋とじなら"Hojas de Impresión" とする
                    cPrinterSetting.m_FlagPageRoll = False
                    cPrinterSetting.m_FlagPageFolder = True

                    If tempPageGroupTotalNum = 1 Then
                        ' Folder print counts pages with the folder renderer's own adjustment,
                        ' then adds one cover page and one title page per group.
                        PageTotalNum = cPrintFolderEx.GetAdjustedTotalPageNum(PrintGroupIndex, PreviewEndPageNum)
                        If cPrinterSetting.m_FlagShowCover Then PageTotalNum = PageTotalNum + 1
                        If cPrinterSetting.m_FlagShowGroupTitle Then PageTotalNum = PageTotalNum + tempPageGroupTotalNum
                    Else
                        PageTotalNum = cPrintPreviewEx.GetGroupTotalPageNum(cPrinterSetting.vbReportOutPut.MM_Preview, True)
                    End If
                End If
            End If
        End If

        'Total PAGE NUM of preview
        Dim SinglePreviewTotalPageNum As Integer
        SinglePreviewTotalPageNum = PageTotalNum

        ' The preview form gets its total before rendering, and each branch below starts its page
        ' box at "1/total".
        cPrinterSetting.PrintPreviewForm.emTotalPageNum = SinglePreviewTotalPageNum

        Dim tempAlbumPageStartNum2(cAlbumMultiShow.m_AlbumTabNum - 1) As Integer

        ' The start numbers are saved here and restored after rendering, so the override for
        ' multiple groups never outlives this preview.
        ReservePageStartNum(tempAlbumPageStartNum2)


        If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
            '単ページ印刷なら"drawing for Únapágina" とする
            cPrinterSetting.PrintPreviewForm.txtPageNum.Text = "1/" & CStr(SinglePreviewTotalPageNum)

            cPrintPreviewEx.Print_Preview_ExcelSavePerOneSheet(cPrinterSetting.vbReportOutPut.MM_Preview, "", PrintGroupIndex, PreviewEndPageNum, 0)

        Else
            If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.DoublePrint Then
                '見開き印刷なら"drawing for Extender" とする
                cPrinterSetting.PrintPreviewForm.txtPageNum.Text = "1/" & CStr(SinglePreviewTotalPageNum)

                cPrintPreviewEx.Print_Preview_ExcelSaveEverySheet(cPrinterSetting.vbReportOutPut.MM_Preview, "", PrintGroupIndex, PreviewEndPageNum, 0)

            Else
                If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.PageFolderPrint Then

                    ' The folder branch saves each album's paper size, applies the folder size for
                    ' rendering, and then restores the saved sizes.
                    cAlbum1.GetGroupPaperSize(PagefolderPaperWidth, PagefolderPaperHeight)
                    cAlbum1.SetGroupFolderPaperSize()

                    '袋とじなら"Hojas de Impresión" とする
                    cPrinterSetting.PrintPreviewForm.txtPageNum.Text = "1/" & CStr(SinglePreviewTotalPageNum)

                    cPrintFolderEx.Print_Preview_ExcelSaveFor袋とじPerOneSheet(cPrinterSetting.vbReportOutPut.MM_Preview, "", PrintGroupIndex, PreviewEndPageNum, 0)

                    cAlbum1.ResetGroupFolerPaperSize(PagefolderPaperWidth, PagefolderPaperHeight)

                End If
            End If
        End If


        ' This undoes the page-count and total changes made for single-page all-page preview; it
        ' must follow rendering, because the renderer has to see the adjusted counts.
        If cPrinterSetting.m_FlagPrintFolderSelect Then
            If cPrinterSetting.m_PrintPageSelect = cPrinterSetting.PageSelect.MM_AllPage Then
                If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
                    For ii = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                        cAlbumMultiShow.tempAlbumTotalpageNum(cAlbumMultiShow.GetAlbumIndex(ii)) = PreviewTotalPageNum(cAlbumMultiShow.GetAlbumIndex(ii))
                    Next

                    cPublicVar.m_TotalpageNum = TotpageNum
                End If
            End If
        End If


        ' The paper error is reported even when the preview is not shown.
        Call ShowUserPaperError()

        ResetPageStartNum(tempAlbumPageStartNum2)

        ' The preview is shown only when the report's error number is 0 and m_FlagBreak is not
        ' set; the tool strip is disabled before it opens.
        If cPrinterSetting.PrintPreviewForm.XlsxReport1.ErrorNo = 0 Then
            If cPublicVar.m_FlagBreak = False Then
                Call cAlbum1.AlbumToolStripEnabled(False)
                Me.Refresh()
                cPrinterSetting.PrintPreviewForm.Show(Me)
                ' Mono without a window manager raises no Activated for the shown form, so its handler,
                ' which shows the tool strip and report hidden on close, is run here then.
                If ActiveForm IsNot cPrinterSetting.PrintPreviewForm Then cPrinterSetting.PrintPreviewForm.frmPreview_Activated(cPrinterSetting.PrintPreviewForm, System.EventArgs.Empty)
            End If
        End If

        ' Show(Me) opens the form modelessly, so this runs right after the preview appears, and it
        ' also runs when no preview was shown.
        Call cAlbum1.AlbumToolStripEnabled(True)

    End Sub
	
	''' <summary>
	''' Fills the caller's array, which must have at least m_AlbumTabNum elements, with each album's
	''' start number. With several groups it then resets every album's start to 1 for rendering.
	''' </summary>
	Private Sub ReservePageStartNum(ByRef tmpPageStartNum() As Integer)
		
		Dim i As Integer
        For i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
			' テンポラリ保存
            tmpPageStartNum(i) = cAlbumMultiShow.tempAlbumPageStartNum(i)
		Next 
        If cPageAttribute.IsMultiGroup() Then
            For i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                cAlbumMultiShow.tempAlbumPageStartNum(i) = 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the saved start numbers back; the array must come from ReservePageStartNum with the
    ''' same album count.
    ''' </summary>
    Private Sub ResetPageStartNum(ByVal tmpPageStartNum() As Integer)
        Dim i As Integer
        For i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
            cAlbumMultiShow.tempAlbumPageStartNum(i) = tmpPageStartNum(i)
        Next
    End Sub
	
	''' <summary>
	''' Reports a message only when m_FlagPaperSize is 4 and the report's error number is 5. It
	''' names a different printer if UserPaperPrinterDeviceName is set, and otherwise asks the user
	''' to choose a matching paper in the layout settings.
	''' </summary>
	Private Sub ShowUserPaperError()
		Dim msg As String
        If cPublicVar.m_FlagPaperSize = 4 Then
            If cPrinterSetting.PrintPreviewForm.XlsxReport1.ErrorNo = 5 Then
                If cPublicVar.UserPaperPrinterDeviceName <> String.Empty Then
                    msg = "現在のプリンター""" & cPrinterSetting.PrinterDeviceName & """に用紙が対応していない可能性があります。" & vbCrLf & """" & cPublicVar.UserPaperPrinterDeviceName & """で印刷してみてください。"
                Else
                    msg = "現在のプリンター""" & cPrinterSetting.PrinterDeviceName & """に用紙が対応していない可能性があります。" & vbCrLf & "「レイアウト設定」の「用紙選択」を、プリンターに合った用紙に再設定したうえで、印刷を行って下さい。"
                End If
                Call MessageBox.Show(msg, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub
	
	''' <summary>
	''' The guards stop a file from being opened during drawing, pre-printing or another open/save.
	''' </summary>
	Private Sub 開くToolStripButton1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles 開くToolStripButton1.Click
		If cAlbumLayout.m_FlagPrePrint Then Exit Sub
		If cAlbumLayout.m_FlagDraw Then Exit Sub
		If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
		Call OpenAlbumFile()
	End Sub
	
	Public Sub OpenAlbumFile()


        ' A dialog result of 0 resets the album data section, 2 returns with nothing changed, and
        ' any other value sets the page-view row's visibility from m_FlagPageViewShow.
        Select Case mFileOpenNew.AlbumOpenDialog()
            Case 0
                ' 中止
                cDrawPicture.ResetAlbumDataSection()
                Exit Sub
            Case 2
                '＆＆やり直しの場合はそのまま流す
                Exit Sub
        End Select

        'ツールバー上の「２ページ表示」を開いた時に表示する
        Call ComboPicPageViewRowVisible(cPublicVar.m_FlagPageViewShow)

    End Sub
	
	Private Sub 終了ToolStripButton1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles 終了ToolStripButton1.Click
		Call Me.Close()
	End Sub
	
	''' <summary>
	''' Steps ChangeIndex up to m_MaxChangeIndex, disabling the enlarge button when the maximum is
	''' reached. For example, with a maximum of 3, index 2 becomes 3, the button is disabled and the
	''' view is redrawn. Going past the maximum is undone without a redraw.
	''' </summary>
	Private Sub 拡大()
		If cAlbumLayout.m_FlagDraw Then Exit Sub
		If cAlbumLayout.m_FlagPrePrint Then Exit Sub
		If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
		On Error Resume Next
		ChangeIndex = ChangeIndex + 1
		If ChangeIndex >= cPublicVar.m_MaxChangeIndex Then
			拡大ToolStripButton1.Enabled = False
		End If
		If ChangeIndex > cPublicVar.m_MaxChangeIndex Then
			ChangeIndex = ChangeIndex - 1
			Exit Sub
		End If
		縮小ToolStripButton1.Enabled = True
		ToolStrip1.Refresh()
		Call LayoutChange(False)
		' m_FlagDraw is held during the redraw so the guarded handlers return instead of starting
		' a second redraw.
		cAlbumLayout.m_FlagDraw = True
        Call cAlbum1.PictureRenewal()
		cAlbumLayout.m_FlagDraw = False
	End Sub
	
	''' <summary>
	''' Steps ChangeIndex down toward 0, the lowest step. For example, index 1 becomes 0, which
	''' disables shrink and enables enlarge. The buttons are updated before the bounds check, and a
	''' step below 0 is undone without a redraw.
	''' </summary>
	Private Sub 縮小()
		If cAlbumLayout.m_FlagDraw Then Exit Sub
		If cAlbumLayout.m_FlagPrePrint Then Exit Sub
		If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
		On Error Resume Next
		ChangeIndex = ChangeIndex - 1
		If ChangeIndex <= 0 Then
			縮小ToolStripButton1.Enabled = False
		End If
		If ChangeIndex < cPublicVar.m_MaxChangeIndex Then
			拡大ToolStripButton1.Enabled = True
		End If
		ToolStrip1.Refresh()
		If ChangeIndex < 0 Then
			ChangeIndex = ChangeIndex + 1
			Exit Sub
		End If
		Call LayoutChange(False)
		cAlbumLayout.m_FlagDraw = True
        Call cAlbum1.PictureRenewal()
		cAlbumLayout.m_FlagDraw = False
	End Sub
	
	''' <summary>
	''' Jumps straight to step 0, so only enlarging remains enabled, and then redraws like the other
	''' zoom steps.
	''' </summary>
	Private Sub 全体表示()
		If cAlbumLayout.m_FlagDraw Then Exit Sub
		If cAlbumLayout.m_FlagPrePrint Then Exit Sub
		If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
		ChangeIndex = 0
		拡大ToolStripButton1.Enabled = True
		縮小ToolStripButton1.Enabled = False
		ToolStrip1.Refresh()
		Call LayoutChange(False)
		cAlbumLayout.m_FlagDraw = True
        Call cAlbum1.PictureRenewal()
		cAlbumLayout.m_FlagDraw = False
	End Sub
	
	Private Sub VScroll2_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VScroll2.ValueChanged
		VScroll2Proc(CType(eventSender, System.Windows.Forms.VScrollBar).Value)
	End Sub
	
	''' <summary>
	''' Each control's Top is set to its stored layout position minus the scroll value, so moves
	''' never accumulate; for example, a stored top of 120 with a scroll value of 30 gives 90.
	''' Nothing moves while FlagScroll is set.
	''' </summary>
	Private Sub VScroll2Proc(ByVal newScrollValue As Integer)
		
        If FlagScroll Then
            Exit Sub
        End If
		
		If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
			If txtLeftPageNum IsNot Nothing Then
                txtLeftPageNum.Top = cAlbumLayout.currtxtLeftPageNumTop1 - newScrollValue
                txtLeftPageNum.Refresh()
			End If
			PagePanel(0).Top = cAlbumLayout.currPagePanelTop1 - newScrollValue
            PageStripe(0).Top = cAlbumLayout.currPageStripeTop1 - newScrollValue
            PageStripe(0).Refresh()
            LabelPageNum(0).Top = cAlbumLayout.currLabelPageNumTop1 - newScrollValue
            LabelPageNum(0).Refresh()
            PagePanel(0).Refresh()

		Else
			If txtLeftPageNum IsNot Nothing Then
                txtLeftPageNum.Top = cAlbumLayout.currtxtLeftPageNumTop1 - newScrollValue
                txtLeftPageNum.Refresh()
			End If
			If txtRightPageNum IsNot Nothing Then
                txtRightPageNum.Top = cAlbumLayout.currtxtRightPageNumTop1 - newScrollValue
                txtRightPageNum.Refresh()
			End If
			
			PagePanel(0).Top = cAlbumLayout.currPagePanelTop1 - newScrollValue
            PageStripe(0).Top = cAlbumLayout.currPageStripeTop1 - newScrollValue
            PageStripe(0).Refresh()
            LabelPageNum(0).Top = cAlbumLayout.currLabelPageNumTop1 - newScrollValue
            LabelPageNum(0).Refresh()

			PagePanel(1).Top = cAlbumLayout.currPagePanelTop2 - newScrollValue
            PageStripe(1).Top = cAlbumLayout.currPageStripeTop2 - newScrollValue
            PageStripe(1).Refresh()
            LabelPageNum(1).Top = cAlbumLayout.currLabelPageNumTop2 - newScrollValue
            LabelPageNum(1).Refresh()
            PagePanel(0).Refresh()

            PagePanel(1).Refresh()

            If cPublicVar.m_PageNumL = 0 Then
                PageBackPanel.Refresh()
            Else
                If cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum Then
                    PageBackPanel.Refresh()
                End If
            End If
        End If

        ' The album-data and group-name labels and the index labels move in both layouts.
        LabelAlbumData.Top = cAlbumLayout.currLabelAlbumDataTop - newScrollValue
        LabelAlbumData.Refresh()
        LabelGroupName.Top = cAlbumLayout.currLabelGroupNameTop - newScrollValue
        LabelGroupName.Refresh()

        ' LabelIndexの再配置
        Call cAlbumTag.LabelIndexMove()


    End Sub
	
	Private Sub HScroll2_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HScroll2.ValueChanged
		HScroll2Proc(CType(eventSender, System.Windows.Forms.HScrollBar).Value)
	End Sub
	
	''' <summary>
	''' Works like VScroll2Proc, but sets Left from the stored horizontal positions.
	''' </summary>
	Private Sub HScroll2Proc(ByVal newScrollValue As Integer)
		
        If FlagScroll Then
            Exit Sub
        End If
		
		If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
			If txtLeftPageNum IsNot Nothing Then
                txtLeftPageNum.Left = cAlbumLayout.currtxtLeftPageNumLeft1 - newScrollValue
                txtLeftPageNum.Refresh()
			End If
			PagePanel(0).Left = cAlbumLayout.currPagePanelLeft1 - newScrollValue
            PageStripe(0).Left = cAlbumLayout.currPageStripeLeft1 - newScrollValue
            PageStripe(0).Refresh()
            LabelPageNum(0).Left = cAlbumLayout.currLabelPageNumLeft1 - newScrollValue
            PagePanel(0).Refresh()
		Else

            If txtLeftPageNum IsNot Nothing Then
                txtLeftPageNum.Left = cAlbumLayout.currtxtLeftPageNumLeft1 - newScrollValue
                txtLeftPageNum.Refresh()
            End If
            If txtRightPageNum IsNot Nothing Then
                txtRightPageNum.Left = cAlbumLayout.currtxtRightPageNumLeft1 - newScrollValue
                txtRightPageNum.Refresh()
            End If

            PagePanel(0).Left = cAlbumLayout.currPagePanelLeft1 - newScrollValue
            PageStripe(0).Left = cAlbumLayout.currPageStripeLeft1 - newScrollValue
            PageStripe(0).Refresh()
            LabelPageNum(0).Left = cAlbumLayout.currLabelPageNumLeft1 - newScrollValue
			PagePanel(1).Left = cAlbumLayout.currPagePanelLeft2 - newScrollValue
            PageStripe(1).Left = cAlbumLayout.currPageStripeLeft2 - newScrollValue
            PageStripe(1).Refresh()
            LabelPageNum(1).Left = cAlbumLayout.currLabelPageNumLeft2 - newScrollValue
            LabelPageNum(1).Refresh()

            PagePanel(0).Refresh()
            PagePanel(1).Refresh()
                If cPublicVar.m_PageNumL = 0 Then
                    PageBackPanel.Refresh()
                Else
                If cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum Then
                    PageBackPanel.Refresh()
                End If
			End If
        End If

        LabelAlbumData.Left = cAlbumLayout.currLabelAlbumDataLeft - newScrollValue
        LabelAlbumData.Refresh()
        LabelGroupName.Left = cAlbumLayout.currLabelGroupNameLeft - newScrollValue
        LabelGroupName.Refresh()

        ' LabelIndexの再配置
        Call cAlbumTag.LabelIndexMove()


    End Sub
	
	''' <summary>
	''' The menu items forward to the toolbar buttons with PerformClick, so the buttons' own guards
	''' and handlers apply.
	''' </summary>
	Private Sub mnuNewAlbum1アルバムを開く_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuNewAlbum1アルバムを開く.Click
		開くToolStripButton1.PerformClick()
	End Sub
	

	Private Sub mnuNewAlbum5アルバムを印刷プレビュー_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuNewAlbum5アルバムを印刷プレビュー.Click
		印刷プレビューToolStripButton1.PerformClick()
	End Sub
	
	Private Sub mnuNewAlbum6アルバムを印刷_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuNewAlbum6アルバムを印刷.Click
		印刷ToolStripButton1.PerformClick()
	End Sub
	
	Private Sub mnuNewAlbum7アルバムをExcel保存_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuNewAlbum7アルバムをExcel保存.Click
		Excel保存ToolStripButton1.PerformClick()
	End Sub
	
	Private Sub mnuZalrazoHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuZalrazoHelp.Click
		If cAlbumLayout.m_FlagDraw Then Exit Sub
		If cAlbumLayout.m_FlagPrePrint Then Exit Sub
		If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
		
		Dim TargetDirectory As String
		Dim TargetFile As String
		
		' The help file is looked for in the application's folder; the path separator is added
		' only if the folder path does not already end with one.
		TargetDirectory = My.Application.Info.DirectoryPath
		If TargetDirectory.Substring(TargetDirectory.Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then
			TargetDirectory = TargetDirectory & cPublicVar.m_strPathSeparatorChar
		End If
		
		TargetFile = TargetDirectory & "IxvoRia.chm"
		' A missing help file gives a warning instead of a failed ShowHelp call.
		If File.Exists(TargetFile) = False Then
			Call MessageBox.Show("ヘルプファイルが見つかりません。", "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			Exit Sub
		End If

		System.Windows.Forms.Application.DoEvents()
		Call System.Windows.Forms.Help.ShowHelp(CType(Me, System.Windows.Forms.Control), TargetFile)
    End Sub

	Private Sub バージョン情報ToolStripMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles バージョン情報ToolStripMenuItem.Click
		If cAlbumLayout.m_FlagDraw Then Exit Sub
		If cAlbumLayout.m_FlagPrePrint Then Exit Sub
		If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
		
		System.Windows.Forms.Application.DoEvents()
		' The version dialog is modal, so the main form waits until it is closed.
		frmVersion.ShowDialog()

    End Sub

	Private Sub ホームページにＧＯToolStripMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ホームページにＧＯToolStripMenuItem.Click
		If cAlbumLayout.m_FlagDraw Then Exit Sub
		If cAlbumLayout.m_FlagPrePrint Then Exit Sub
		If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
		
		System.Windows.Forms.Application.DoEvents()
		' The site is opened through the system's default handler by starting a process on the
		' address.
		Dim currentProcess As New Process
		
		currentProcess.StartInfo.FileName = "http://www.photo-album-vendor.example/"
		' Mono on Linux opens no address itself: the desktop's xdg-open is given it.
		If Environment.OSVersion.Platform = PlatformID.Unix Then
			currentProcess.StartInfo.Arguments = currentProcess.StartInfo.FileName
			currentProcess.StartInfo.FileName = "xdg-open"
		End If
		currentProcess.Start()
    End Sub

    ''' <summary>
    ''' Fits a box of size bW by bH into an area of PicW by PicH and returns the centred position
    ''' and size through pL, pt, pW and pH; bW and bH are not changed. Each Double result is rounded
    ''' to Integer on assignment.
    ''' </summary>
    Public Sub PicRect(ByRef pL As Integer, ByRef pW As Integer, ByRef pt As Integer, ByRef pH As Integer, ByRef bW As Integer, ByRef bH As Integer, ByVal PicH As Integer, ByVal PicW As Integer)

        ' A box at least as tall as the area is first scaled to full height. If it then reaches or
        ' passes the width, it is scaled to full width and centred vertically instead. For
        ' example, a 1000x600 box in a 400x300 area gives pW 500 and pL -50 at first, then pW 400,
        ' pH 240 and pt 30.
        If bH >= PicH Then
            pH = PicH
            pW = bW * pH / bH
            pL = (PicW - pW) / 2
            pt = 0
            If pL < 0.1 Then
                pW = PicW
                pH = bH * pW / bW
                pL = 0
                pt = (PicH - pH) / 2
            End If
        Else
            ' A shorter box keeps its own size and is centred; if it is as wide as the area or
            ' wider, it is scaled to full width.
            pH = bH
            pW = bW
            pL = (PicW - pW) / 2
            pt = (PicH - pH) / 2
            If pL < 0.1 Then
                pW = PicW
                pH = bH * pW / bW
                pL = 0
                pt = (PicH - pH) / 2
            End If
        End If

    End Sub

    <System.Security.Permissions.UIPermission(System.Security.Permissions.SecurityAction.LinkDemand, Window:=System.Security.Permissions.UIPermissionWindow.AllWindows)>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' The Ctrl state is read from Control.ModifierKeys rather than from keyData, while keyData
        ' gives only the key code.
        Dim modifier As Keys = Control.ModifierKeys

        ' PageUp, Left and Up move back a page; PageDown, Right and Down move forward; with Ctrl
        ' the arrows jump to the first or last page, as Home and End do. Returning True consumes
        ' the key, and focus goes to the first page panel.
        If (keyData And Keys.KeyCode) = Keys.PageUp Then
            Call PageBackward()
            If PagePanel(0) IsNot Nothing Then PagePanel(0).Select()
            Return True

        ElseIf (keyData And Keys.KeyCode) = Keys.PageDown Then
            Call PageForward()
            If PagePanel(0) IsNot Nothing Then PagePanel(0).Select()
            Return True

        ElseIf (keyData And Keys.KeyCode) = Keys.Left Or (keyData And Keys.KeyCode) = Keys.Up Then
            If (modifier And Keys.Control) <> 0 Then
                Call PageFirst()
                If PagePanel(0) IsNot Nothing Then PagePanel(0).Select()
                Return True
            Else
                Call PageBackward()
                If PagePanel(0) IsNot Nothing Then PagePanel(0).Select()
                Return True
            End If

        ElseIf (keyData And Keys.KeyCode) = Keys.Right Or (keyData And Keys.KeyCode) = Keys.Down Then
            If (modifier And Keys.Control) <> 0 Then
                Call PageLast()
                If PagePanel(0) IsNot Nothing Then PagePanel(0).Select()
                Return True
            Else
                Call PageForward()
                If PagePanel(0) IsNot Nothing Then PagePanel(0).Select()
                Return True
            End If

        ElseIf (keyData And Keys.KeyCode) = Keys.Home Then
            Call PageFirst()
            If PagePanel(0) IsNot Nothing Then PagePanel(0).Select()
            Return True

        ElseIf (keyData And Keys.KeyCode) = Keys.End Then
            Call PageLast()
            If PagePanel(0) IsNot Nothing Then PagePanel(0).Select()
            Return True

        Else
            ' Other keys get the form's default dialog-key handling.
            Return MyBase.ProcessDialogKey(keyData)
        End If

    End Function

End Class
