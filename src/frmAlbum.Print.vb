' Runs the album form's print and preview commands and keeps album layouts and page counts
' consistent around them. DoPrint and PrintPreview first run the same checks: printable data, an
' installed printer and groups selected for print output. They then show the print settings dialog
' and read m_ReturnDialog to detect cancellation. DoPrint goes on to the print dialog, turns the
' chosen layout and page selection into a start and end page, and converts tab layouts through
' IfSingleLayoutChangeToDoubleOrViceVersa. It then calls the print routine for that layout and
' restores saved page counts and page start numbers. Settings and album state are shared through
' cPrinterSetting, cAlbumMultiShow and cPublicVar.
Option Strict Off
Option Explicit On


Imports System.Drawing.Printing
Imports xlsxreport
Imports System.Math
Partial Public Class frmAlbum
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Each failed check shows a warning and returns, except the report DLL check, which returns
    ''' without a message of its own here. Printing happens only when neither frmPrintSetting nor
    ''' frmPrint was cancelled.
    ''' </summary>
    Public Sub DoPrint()


        ' iPageStart and iPageEnd are 1-based page numbers, worked out by the page-selection
        ' branch below and passed unchanged to the print routine.
        Dim iPageCount As Integer
        Dim iPageStart As Integer
        Dim iPageEnd As Integer

        Dim iCount As Integer
        Dim Temp() As Integer
        Dim Temp2() As Integer
        Dim ErrMsg As String
        Dim ExistedPDFPrinter As Boolean


        ' Temp and Temp2 get one slot per album tab; only folder printing uses them, to save each
        ' group's paper size and put it back.
        ReDim Temp(cAlbumMultiShow.m_AlbumTabNum - 1)
        ReDim Temp2(cAlbumMultiShow.m_AlbumTabNum - 1)
        '印刷可能なアルバムデータあるかどうか調べる

        If CanPrint() = False Then
            ErrMsg = "印刷可能なアルバムデータがありません。"
            MessageBox.Show(ErrMsg, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' PrinterSettings.InstalledPrinters lists the printers installed on the machine, so a
        ' count of zero means nothing can print.
        If PrinterSettings.InstalledPrinters.Count = 0 Then
            'プリンタがインストールされていなければ印刷できない

            MessageBox.Show("プリンタがインストールされていません", "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If cAlbum1.IsVBReportDllExists() = False Then
            Exit Sub
        End If

        '印刷否のデータは印刷しない
        If cAlbumMultiShow.SetGroupOutPut(cPublicVar.EnumOutPut.MM_Print) = False Then
            ErrMsg = "印刷出力対象アルバムデータがありません。"
            MessageBox.Show(ErrMsg, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        'ここの印刷設定は　m_FenumPrinterKind　をどんな場合でも
        'プリンタ、又はＰＤＦ印刷となる

        cPrinterSetting.m_FlagPrintFolderSelect = True
        ' Setting m_FlagPrintFolderSelect just before this modal dialog makes the folder-printing
        ' choice available in it.
        frmPrintSetting.ShowDialog()

        ' DoEvents lets pending window messages, such as repainting after the dialog closes, run
        ' before the long print path starts.
        Application.DoEvents()

        If m_ReturnDialog <> DialogResult.Cancel Then


            ' Maps the layout type to two flags: single print sets neither, double sets page roll,
            ' folder sets page folder. Any other value leaves both flags as they were.
            If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
                cPrinterSetting.m_FlagPageRoll = False
                cPrinterSetting.m_FlagPageFolder = False
            ElseIf cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.DoublePrint Then
                cPrinterSetting.m_FlagPageRoll = True
                cPrinterSetting.m_FlagPageFolder = False
            ElseIf cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.PageFolderPrint Then
                cPrinterSetting.m_FlagPageRoll = False
                cPrinterSetting.m_FlagPageFolder = True
            End If


            Me.Cursor = Cursors.WaitCursor
            'フォーカスは外部プリンタへのため、フォーカス移動チェックをしない
            cPrinterSetting.m_FlagfrmPreviewNoActivate = True

            ' Records that printing started from the thumbnail view before frmPrint opens. The
            ' result is checked again afterwards, because the user can still cancel there.
            cPrinterSetting.PrintFromWhere = cPrinterSetting.PrintFrom.MM_PrintFromThumbnail
            frmPrint.ShowDialog()

            ' The wait cursor set above must be reset on this early exit.
            If m_ReturnDialog = DialogResult.Cancel Then
                Me.Cursor = Cursors.Default
                Exit Sub
            End If

            System.Windows.Forms.Application.DoEvents()
            '
            Dim iprinterDeviceName = cPrinterSetting.PrinterDeviceName

            'ユーザ設定印刷品質設定前処理
            With cPrinterSetting.PrintPreviewForm.XlsxReport1
                ' Copies the saved copy count into the report's printer before any quality
                ' adjustment.
                .Printer.Copies = cPrinterSetting.cPrintSet.emCopies

                ' The quality block runs only when the device name differs from the value captured
                ' just above, the device is an Adobe PDF printer and a paper printer name is set.
                If iprinterDeviceName <> cPrinterSetting.PrinterDeviceName AndAlso
                   cPrinterSetting.IsAdobePDFPrinter(cPrinterSetting.PrinterDeviceName) AndAlso
                   cPrinterSetting.m_PaperPrinterName <> String.Empty Then

                    'デフォルトのプリンタの印刷品質と違っていたら、デフォルトのプリンタのプリントキューを開く前にセッティングしておく
                    Dim nDefaultQuality As Integer = cPrinterSetting.GetDefaultPrintQuality(Me.Handle.ToInt32, cPrinterSetting.PrinterDeviceName)

                    ' A stored quality is applied only when the default quality is positive and
                    ' equals the report's current quality. Because of And, both sides are always
                    ' evaluated.
                    If nDefaultQuality > 0 And nDefaultQuality = CInt(.Printer.PrintQuality) Then
                        '前回設定した印刷品質を取得
                        Dim nQuality As Integer = cPrinterSetting.GetPrintQuality(Me.Handle.ToInt32, cPrinterSetting.PrinterDeviceName, cPrinterSetting.cPrintSet)

                        If nQuality > 0 Then
                            'ユーザ設定印刷品質セット処理
                            Dim bOptionReturn As Boolean
                            'キュー=>レポート
                            bOptionReturn = .Option.SetPrinter(False, cPrinterSetting.m_PaperPrinterName) 'キュー=>レポート
                            ' SetPrinter is called first with the paper printer and then with the
                            ' PDF device, per the inline notes. Both results are ignored, and the
                            ' quality is set after switching back.
                            bOptionReturn = .Option.SetPrinter(False, cPrinterSetting.PrinterDeviceName) 'レポート=>キュー
                            .Printer.PrintQuality = nQuality

                        End If
                    End If
                End If
                '印刷設定保存
                cPrinterSetting.cPrintSet.emColorMode = .Printer.ColorMode
                ' Saves the report printer's colour, duplex and quality into cPrintSet.
                ' SetPrintQualityToArray then keeps them under the current device name for the
                ' next run.
                cPrinterSetting.cPrintSet.emDuplex = .Printer.Duplex
                cPrinterSetting.cPrintSet.emPrinterQuality = CInt(.Printer.PrintQuality)
                cPrinterSetting.SetPrintQualityToArray(cPrinterSetting.PrinterDeviceName, cPrinterSetting.cPrintSet)
            End With


            cPrinterSetting.m_FlagPrintFolderSelect = True
            '時給白紙の為にアルバムの印刷ページ数を変更する。

            Dim ChangePrintType As cPublicVar.EnumOutPutType
            ' Any layout other than single or double print is treated as folder output.
            If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
                ChangePrintType = cPublicVar.EnumOutPutType.mm_Single
            ElseIf cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.DoublePrint Then
                ChangePrintType = cPublicVar.EnumOutPutType.mm_Double
            Else
                ChangePrintType = cPublicVar.EnumOutPutType.mm_Folder
            End If

            ' m_FlagDraw stays True while page ranges are worked out and is cleared further down.
            ' The preview button handler does nothing while it is set.
            cAlbumLayout.m_FlagDraw = True
            Dim SaveBeforeChangedAlbumPage() As Integer
            Dim iTotalpageNum As Integer
            ' Holds each album's page count before the single-print trim below, indexed by album
            ' index, so it can be restored after printing or on a PDF abort.
            ReDim SaveBeforeChangedAlbumPage(cAlbumMultiShow.m_AlbumTabNum - 1)

            If cPrinterSetting.m_PrintPageSelect = cPrinterSetting.PageSelect.MM_AllPage Then
                'すべて
                Call IfSingleLayoutChangeToDoubleOrViceVersa(ChangePrintType)


                ' For single print of all pages, an album of exactly 2 pages whose page 2 is blank
                ' counts as 1 page, so the blank page is not printed.
                If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
                    For i As Integer = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                        SaveBeforeChangedAlbumPage(cAlbumMultiShow.GetAlbumIndex(i)) = cAlbumMultiShow.tempAlbumTotalpageNum(cAlbumMultiShow.GetAlbumIndex(i))
                        If cAlbumMultiShow.tempAlbumTotalpageNum(cAlbumMultiShow.GetAlbumIndex(i)) = 2 AndAlso cAlbumMultiShow.IsAlbumPageBlank(i, 2) Then
                            cAlbumMultiShow.tempAlbumTotalpageNum(cAlbumMultiShow.GetAlbumIndex(i)) = 1
                        End If
                    Next
                    ' The global total is saved before the same 2-to-1 trim is applied to the
                    ' current tab, and restored after printing.
                    iTotalpageNum = cPublicVar.m_TotalpageNum
                    If cPublicVar.m_TotalpageNum = 2 AndAlso cAlbumMultiShow.IsAlbumPageBlank(cAlbumMultiShow.m_AlbumTabIndex, 2) Then
                        cPublicVar.m_TotalpageNum = 1
                    End If

                End If

                iPageStart = 1
                ' All pages: the range starts at 1 and ends at the total page count, adjusted by
                ' GetAdjustedEndPageNum for the output type.
                iPageEnd = cPrintPreviewEx.GetAdjustedEndPageNum(iPageStart, m_TotalpageNum, ChangePrintType)
            ElseIf cPrinterSetting.m_PrintPageSelect = cPrinterSetting.PageSelect.MM_ShownPage Then
                '表示中

                iPageCount = cPublicVar.m_PageNumL

                ' The shown-page and indicated-page branches pass True as the CP argument; the
                ' all-pages branch leaves it at its default of False.
                Call IfSingleLayoutChangeToDoubleOrViceVersa(ChangePrintType, True)

                If iPageCount <= 0 Or iPageCount > cPublicVar.m_TotalpageNum Then
                    iPageCount = 1
                End If

                If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
                    '1ページ印刷 登録された次の白紙ページを表示中と同じにする

                    Dim iLeftInner As Integer
                    ' In non-single layouts, a zero m_PageNumL falls back to page 1. In
                    ' single-page layout it is used as it stands.
                    If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
                        iLeftInner = (cPublicVar.m_PageNumL)
                    ElseIf cPublicVar.m_PageNumL <> 0 Then
                        iLeftInner = (cPublicVar.m_PageNumL)
                    Else
                        iLeftInner = 1

                    End If
                    ' Single print of the shown page prints just that page: with m_PageNumL = 3
                    ' the range is 3..3.
                    iPageStart = iLeftInner
                    iPageEnd = iLeftInner

                Else
                    '2ページ印刷 登録された次の白紙ページを登録されている前の白紙ページの番号とする
                    Dim iLeftInner As Integer
                    If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
                        iLeftInner = (cPublicVar.m_PageNumL)
                    ElseIf cPublicVar.m_PageNumL <> 0 Then
                        iLeftInner = (cPublicVar.m_PageNumL)
                    Else
                        iLeftInner = 1

                    End If

                    ' The start is one past the adjusted end of all pages before the shown one.
                    ' For example, if GetAdjustedEndPageNum(1, 4, ...) returned 4, shown page 5
                    ' would start at 5.
                    iPageStart = cPrintPreviewEx.GetAdjustedEndPageNum(1, iLeftInner - 1, ChangePrintType) + 1
                    ' Folder print ends at the adjusted end through the shown page. Double print
                    ' prints the single position iPageStart.
                    If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.PageFolderPrint Then
                        iPageEnd = cPrintPreviewEx.GetAdjustedEndPageNum(1, iLeftInner, ChangePrintType)
                    Else
                        iPageEnd = iPageStart
                    End If

                    ' In double-page layout with double or folder print, the range is widened to
                    ' whole spreads: the start becomes odd and the end even, so 4..5 becomes 3..6.
                    If cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage AndAlso (cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.PageFolderPrint Or cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.DoublePrint) Then
                        If iPageStart Mod 2 = 0 Then
                            iPageStart = iPageStart - 1
                        End If
                        If iPageEnd Mod 2 = 1 Then
                            iPageEnd = iPageEnd + 1
                        End If
                    End If

                End If


            ElseIf cPrinterSetting.m_PrintPageSelect = cPrinterSetting.PageSelect.MM_IndicatedPage Then
                '指定ページ

                Call IfSingleLayoutChangeToDoubleOrViceVersa(ChangePrintType, True)

                ' The range text is split at the first hyphen, so "3-7" gives 3 and 7. Without a
                ' hyphen, "5" gives 5..5. Val reads the leading number of each part.
                iCount = cPrinterSetting.m_strPageRange.IndexOf("-")
                If iCount > -1 Then
                    iPageStart = CInt(Val(cPrinterSetting.m_strPageRange.Substring(0, iCount)))
                    iPageEnd = CInt(Val(cPrinterSetting.m_strPageRange.Substring(iCount + 1)))
                Else
                    iPageStart = CInt(Val(cPrinterSetting.m_strPageRange))
                    iPageEnd = CInt(Val(cPrinterSetting.m_strPageRange))
                End If

                ' User page numbers are converted the same way as the shown page: the start is one
                ' past the adjusted end of the pages before it.
                iPageStart = cPrintPreviewEx.GetAdjustedEndPageNum(1, iPageStart - 1, ChangePrintType) + 1
                iPageEnd = cPrintPreviewEx.GetAdjustedEndPageNum(1, iPageEnd, ChangePrintType)

                ' The same spread widening as in the shown-page branch, so double and folder
                ' output never start on an even page.
                If cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage AndAlso (cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.PageFolderPrint Or cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.DoublePrint) Then
                    If iPageStart Mod 2 = 0 Then
                        iPageStart = iPageStart - 1
                    End If
                    If iPageEnd Mod 2 = 1 Then
                        iPageEnd = iPageEnd + 1
                    End If
                End If
            End If


            ' Cleared before the printer checks, so the preview button works again once the range
            ' is fixed.
            cAlbumLayout.m_FlagDraw = False

            ExistedPDFPrinter = False
            If cVirtualPrint.IsVirtualPrinter(cPrinterSetting.PrintPreviewForm.XlsxReport1) = True Then
                ExistedPDFPrinter = True
            End If
            ' Without a virtual printer, the orientation and PDF notice checks are skipped.
            If ExistedPDFPrinter = False Then
                GoTo LblConfirmPrintSettingChanged
            End If
            ' When the cover flag matches FlagCoverPrintOrientation and all paper sizes and
            ' orientations agree, the printer-type check is skipped. Otherwise, and also when the
            ' flag does not match, control jumps to it.
            If cPageAttribute.GetFlagTY(1) = cPublicVar.FlagCoverPrintOrientation Then
LblConfirmPrintOrientation:
                If cVirtualPrint.IsAllPaperSizeAndOrientationSame() = False Then GoTo LblConfirmPrinterType
                GoTo LblReturnPrintOrientationCheck
LblConfirmPrinterType:
                If cVirtualPrint.emVirtualPrinterType = cVirtualPrint.VirtualPrinterType.mm_AdobePDF Then
                    ' For Adobe PDF, a False result from frmPDFNoticeShow aborts printing. Before
                    ' returning, it undoes the single-print page trim under the same condition
                    ' used below and resets the preview flag and cursor.
                    If cVirtualPrint.frmPDFNoticeShow = False Then
                        If cPrinterSetting.m_FlagPrintFolderSelect AndAlso cPrinterSetting.m_PrintPageSelect = cPrinterSetting.PageSelect.MM_AllPage AndAlso cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
                            For i As Integer = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                                cAlbumMultiShow.tempAlbumTotalpageNum(i) = SaveBeforeChangedAlbumPage(i)
                            Next
                            cPublicVar.m_TotalpageNum = iTotalpageNum
                        End If
                        cPrinterSetting.m_FlagfrmPreviewNoActivate = False
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End If
                End If
LblReturnPrintOrientationCheck:
            Else
                GoTo LblConfirmPrinterType
            End If
LblConfirmPrintSettingChanged:

            Dim iPageStartTaori() As Integer
            ' Saves each tab's page start number before printing, because the print may renumber
            ' them. ResetPageStartNum puts them back afterwards.
            ReDim iPageStartTaori(cAlbumMultiShow.m_AlbumTabNum - 1)    '保存用袋とじPageStart
            'ページ番号を保存してから袋とじページ番号を再設定
            Call ReservePageStartNum(iPageStartTaori)

            ' The album toolbar is disabled while printing and re-enabled at the end of a
            ' completed print.
            Call cAlbum1.AlbumToolStripEnabled(False)

            '20070917　印刷単位を決める。シングルページのとき、全シートで印刷になる
            '現在の値を取得してから、印刷単位に応じた関数を呼び出す必要がある
            If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
                ' Single print uses the per-one-sheet routine and double print the every-sheet
                ' routine. Both receive the print output kind, an empty string, the page range and
                ' 0.
                Call cPrintPreviewEx.Print_Preview_ExcelSavePerOneSheet(cPrinterSetting.vbReportOutPut.MM_Print, "", iPageStart, iPageEnd, 0)
            ElseIf cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.DoublePrint Then
                Call cPrintPreviewEx.Print_Preview_ExcelSaveEverySheet(cPrinterSetting.vbReportOutPut.MM_Print, "", iPageStart, iPageEnd, 0)

            ElseIf cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.PageFolderPrint Then
                ' The order matters: current group paper sizes are saved into Temp and Temp2,
                ' folder sizes are applied, the print runs, and the saved sizes are restored.
                Call cAlbum1.GetGroupPaperSize(Temp, Temp2)
                Call cAlbum1.SetGroupFolderPaperSize()
                Call cPrintFolderEx.Print_Preview_ExcelSaveFor袋とじPerOneSheet(cPrinterSetting.vbReportOutPut.MM_Print, "", iPageStart, iPageEnd, 0)
                Call cAlbum1.ResetGroupFolerPaperSize(Temp, Temp2)
            End If

            ' Undoes the 2-to-1 page trim done for single print of all pages, under the same
            ' conditions that applied it.
            If cPrinterSetting.m_FlagPrintFolderSelect AndAlso cPrinterSetting.m_PrintPageSelect = cPrinterSetting.PageSelect.MM_AllPage AndAlso cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
                '前シートのアルバム総ページ数
                For i As Integer = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                    cAlbumMultiShow.tempAlbumTotalpageNum(i) = SaveBeforeChangedAlbumPage(i)
                Next
                'アルバム総ページ数
                cPublicVar.m_TotalpageNum = iTotalpageNum
            End If

            '20070917　アルバムページ番号を再設定
            Call ResetPageStartNum(iPageStartTaori)
            ' Clearing the no-activate flag turns focus-move checks back on now that printing has
            ' finished.
            cPrinterSetting.m_FlagfrmPreviewNoActivate = False
            Me.Cursor = Cursors.Default

            ' ShowUserPaperError runs after printing completes, before the toolbar is re-enabled.
            ShowUserPaperError()

            Call cAlbum1.AlbumToolStripEnabled(True)

        End If
    End Sub

    ''' <summary>
    ''' The preview button is ignored until album data has been shown once, and while pre-printing,
    ''' range calculation or a file save/open is in progress.
    ''' </summary>
    Private Sub 印刷プレビューToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 印刷プレビューToolStripButton1.Click

        If FlagAlbumDataOnceShow = False Then Exit Sub
        If cAlbumLayout.m_FlagPrePrint = True Then Exit Sub
        If cAlbumLayout.m_FlagDraw = True Then Exit Sub
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy = True Then Exit Sub

        PrintPreview()
    End Sub

    ''' <summary>
    ''' Returns True at the first group that is not blank. It returns False when there are no tabs
    ''' or every group is blank.
    ''' </summary>
    Public Function CanPrint() As Boolean

        Dim i As Integer

        For i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
            If Not cAlbumMultiShow.IsAlbumGroupBlank(i) Then
                Return True
            End If
        Next

        Return False

    End Function

    Public Sub PrintPreview()
        Dim ErrMsg As String
        ' With On Error Resume Next, a runtime error in any statement moves on to the next
        ' statement instead of leaving the method.
        On Error Resume Next

        '印刷可能なアルバムデータあるかどうか調べる
        If CanPrint() = False Then
            ErrMsg = "印刷可能なアルバムデータがありません。"
            MessageBox.Show(ErrMsg, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If


        If PrinterSettings.InstalledPrinters.Count = 0 Then
            'プリンタがインストールされていなければ印刷できない
            MessageBox.Show("プリンタがインストールされていません", "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If


        '印刷否のデータは印刷しない

        If cAlbumMultiShow.SetGroupOutPut(cPublicVar.EnumOutPut.MM_Print) = False Then
            ErrMsg = "印刷出力対象アルバムデータがありません。"
            MessageBox.Show(ErrMsg, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        cPrinterSetting.m_FlagPrintFolderSelect = True
        frmPrintSetting.ShowDialog()

        Application.DoEvents()

        ' Only frmPrintSetting's result is checked here; there is no frmPrint step, and DoPreview
        ' takes over from this point.
        If m_ReturnDialog = DialogResult.Cancel Then
            Exit Sub
        End If


        Call DoPreview()

    End Sub

    'CP単一ページでプレビューしていてページ印刷なら２ページに
    '２ページ印刷でCP単一ページを印刷するとき単一２ページの白紙位置を確定させて、次のページが前になるようにする
    Private Sub IfSingleLayoutChangeToDoubleOrViceVersa(ByVal OutPutType As cPublicVar.EnumOutPutType, Optional ByVal CP As Boolean = False)
        ' Double or folder output turns single-style layouts into double pages. Each other tab
        ' marked for output is wrapped in SetData, the layout change and RestoreData, and
        ' LayoutType is read after SetData(i), so it refers to tab i. The current tab comes last
        ' with True as the third argument.
        If OutPutType = cPublicVar.EnumOutPutType.mm_Double Or OutPutType = cPublicVar.EnumOutPutType.mm_Folder Then
            cAlbumMultiShow.AlbumMultiShowRestoreData(cAlbumMultiShow.m_AlbumTabIndex)
            'ほかのタブをダブルページに
            For i As Integer = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                If Not i = cAlbumMultiShow.m_AlbumTabIndex AndAlso cPublicVar.m_GroupTabOutPut(i) Then 'アウトプット対象タブCP単一はダブルに
                    cAlbumMultiShow.AlbumMultiShowSetData(i)
                    If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Or cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then 'CP単一の時は２ページにする
                        cAlbum1.AlbumPageChange(cPublicVar.LayoutPage.DoublePage, CP, False)
                    End If
                    cAlbumMultiShow.AlbumMultiShowRestoreData(i)
                End If
            Next
            If cPublicVar.m_GroupTabOutPut(cAlbumMultiShow.m_AlbumTabIndex) Then
                cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
                If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Or cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then 'CP単一の時は２ページにする
                    cAlbum1.AlbumPageChange(cPublicVar.LayoutPage.DoublePage, CP, True)
                End If
                cAlbumMultiShow.AlbumMultiShowRestoreData(cAlbumMultiShow.m_AlbumTabIndex)
            Else
                ' When the current tab is not marked for output, it is only passed to SetData,
                ' with no layout change.
                cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
            End If
        ElseIf OutPutType = cPublicVar.EnumOutPutType.mm_Single Then
            ' Single output mirrors the double case: only a DoublePage layout changes, and it
            ' becomes Single_DoublePage. Pure single layouts stay as they are.
            cAlbumMultiShow.AlbumMultiShowRestoreData(cAlbumMultiShow.m_AlbumTabIndex)
            'ほかのタブをシングルページに
            For i As Integer = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                If Not i = cAlbumMultiShow.m_AlbumTabIndex AndAlso cPublicVar.m_GroupTabOutPut(i) Then
                    cAlbumMultiShow.AlbumMultiShowSetData(i)
                    If cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage Then 'ダブルははCP単一ではなくCP単−２ページに
                        cAlbum1.AlbumPageChange(cPublicVar.LayoutPage.Single_DoublePage, CP, False)
                    End If
                    cAlbumMultiShow.AlbumMultiShowRestoreData(i)
                End If
            Next
            If cPublicVar.m_GroupTabOutPut(cAlbumMultiShow.m_AlbumTabIndex) Then
                cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
                If cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage Then 'ダブルははCP単一ではなくCP単−２ページに
                    cAlbum1.AlbumPageChange(cPublicVar.LayoutPage.Single_DoublePage, CP, True)
                End If
                cAlbumMultiShow.AlbumMultiShowRestoreData(cAlbumMultiShow.m_AlbumTabIndex)
            Else
                ' As in the double case, a current tab that is not marked for output is only
                ' passed to SetData.
                cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
            End If
        End If
    End Sub

End Class
