' Part of the album window that sets up printing and preview at startup, tracks window size and
' moves, handles the toolbar buttons, and runs the Excel save dialogs. Resizing uses shared form
' flags in a fixed order: WndProc marks a title-bar press, ResizeBegin sets FlagResizing, Resize
' skips redrawing while a drag is too small or still running, and ResizeEnd stores the bounds in
' cPublicVar and redraws through OnlyAlbumShow unless the window was only moved. Most toolbar
' handlers do nothing while printing, drawing or saving/opening is busy, or before album data has
' been shown once. ShowExcelSaveDialog loops over the save dialogs until it has a target path and
' then passes that path to DoExcelSave.
Imports System.Drawing.Printing
Imports System.Management

Partial Public Class frmAlbum
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enumerates Win32_Printer through WMI and calls the WMI SetDefaultPrinter method on each
    ''' printer whose Name equals printerName exactly; if no name matches, the default printer is
    ''' left as it was.
    ''' </summary>
    Public Sub SetDefaultPrinter(ByVal printerName As String)
        'get the reference to Win32_printer objects
        Dim _ManagementObjectSearcher As New ManagementObjectSearcher _
        ("Select * from Win32_Printer")
        Dim _ManagementObjectCollection As ManagementObjectCollection
        _ManagementObjectCollection = _ManagementObjectSearcher.Get()

        Dim _ManagementObject As ManagementObject

        ' Each printer object from the query result is checked by its Name property only.
        For Each _ManagementObject In _ManagementObjectCollection

            'check whether you got the printer you are looking for.
            If (CType(_ManagementObject("Name"), String) = printerName) Then

                'calling the method SetDefaultPrinter

                Dim returnValue As ManagementBaseObject = _ManagementObject.InvokeMethod("SetDefaultPrinter", Nothing, Nothing)
                ' The out-parameters object returned by InvokeMethod holds the WMI method's
                ' numeric result in its returnValue property.
                Dim returnCode As Long = System.Convert.ToInt64(returnValue("returnValue"))

            End If
        Next

    End Sub
    '============================================================================
    ' 機能     : ファイルオープン時にコントロール外観を作成する
    '
    ' 返り値   : なし
    '
    ' 機能説明 : （ｺﾝﾄﾛｰﾙ名の配列は必ず配列[0] からスタートすること／添え字[1] ではｽﾀｰﾄしないこと）
    '============================================================================
    Private Sub ControlSetting()
        ' Sets up printer and preview state first, then builds the page panels, header, footer,
        ' stripe and page-number label, each at index 0, plus a hidden third page panel.
        Dim str As String
        Dim PgSetup As PrintDocument
        Dim XlsObj As AxXlsxReport.AxXlsxReport


        ' Built in advance because it is only shown when the preview form cannot be created; it
        ' tells the user the program has a problem and will close, and suggests reinstalling or
        ' repairing it.
        str = "プログラムに問題が発生しました！プログラムを起動できないため、このまま閉じます。" & vbCrLf & vbCrLf
        str = str & "【解決方法】この問題は、以下の操作で解決します。" & vbCrLf
        str = str & "→ プログラムを再インストール(もしくは修復)する。"

        ' Cleared before the preview form is created below.
        cPrinterSetting.m_FlagfrmPreviewLoad = False
        ' All printer and preview setup is skipped when the report DLL is absent; the panel setup
        ' after End If runs either way.
        If cAlbum1.IsVBReportDllExists Then
            PgSetup = New PrintDocument
            ' A new PrintDocument's PrinterSettings start out on the system default printer, so
            ' this records the default printer's name before CheckDefaultPrinter is given it.
            cPrinterSetting.PrinterDeviceName = PgSetup.PrinterSettings.PrinterName
            PgSetup.Dispose()
            '   デフォルトプリンタの設定を行う。
            CheckDefaultPrinter(cPrinterSetting.PrinterDeviceName)
            cPrinterSetting.PrinterDeviceName = PgSetup.PrinterSettings.PrinterName

            ' Creating frmPreview is the point where a missing or broken report component shows
            ' up; on failure the flag is cleared, the message is shown and the application is
            ' asked to exit, and Exit Sub stops any further controls from being built.
            Try
                cPrinterSetting.PrintPreviewForm = New frmPreview
            Catch
                FlagVBReportDLLExist = False
                MessageBox.Show(str, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Application.Exit()
                Exit Sub
            End Try

            ' Builds and previews a one-sheet 2007 workbook so that the printer's Duplex setting
            ' can be read into cPrintSet.emDuplex; any exception here shows a "no default printer
            ' is set" message, and startup continues.
            Try
                With cPrinterSetting.PrintPreviewForm.XlsxReport1
                    .Start.Create(XlsxReport.XLSX_VERSION.XlsxVer2007)
                    .Page.Begin("sheet1", 1)
                    .Page.End()
                    .Out.PreView()

                    cPrinterSetting.cPrintSet.emDuplex = .Printer.Duplex

                End With
                XlsObj = Nothing
            Catch
                MessageBox.Show("規定のプリンタが設定されていません。", "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End If

        '■ページパネル初期設定
        CreatePagePanel(0)                                              'パネル生成
        '■スジ１のスジ幅
        cAlbumLayout.PageStripeWidth = 2 * cPublicVar.CMillToPixelX     'スジ幅が 2mm の時
        '■ヘッダー初期設定
        CreateHeader(0)
        '■フッター初期設定
        CreateFooter(0)
        '■スジ初期設定
        CreatePageStripe(0)
        '■メッセージラベル初期設定
        lblMessage.AllowDrop = True

        '■ページ番号ラベル初期設定
        CreateLabelPageNum()
        '-----------------------------------------------------------
        'PagePanel2の生成
        '-----------------------------------------------------------
        PagePanel(2) = New PanelEx
        ' The third page panel starts hidden and is placed at the back of the form's z-order,
        ' behind the controls already added.
        With PagePanel(2)
            .Visible = False
            Me.Controls.Add(PagePanel(2))
            .SendToBack()
        End With
    End Sub
    '--------------------------------------------------------------------------
    '
    '      関数名 : IsLocationValid()
    '
    '      機能   : FORMの位置チェック
    '
    '      引数   : pL - FORMのLEFT、pT - FORMのTOP、
    '               pW - 外側幅、pH - 外側高さ、ws - ウィンドウの状態
    '
    '     戻り値  : True - 有効 / False - 無効
    '--------------------------------------------------------------------------
    Public Function IsLocationValid(ByVal pL As Integer, ByVal pT As Integer, ByVal pW As Integer, ByVal pH As Integer, ByVal ws As FormWindowState) As Boolean
        ' Decides whether saved window bounds would still be on a connected screen. Zero width or
        ' height is rejected outright. When not maximized, the bounds pass if any of the four
        ' corners lies inside any screen; for example, with one 1920x1080 screen at the origin,
        ' pL=-100, pT=50, pW=800, pH=600 fails at the top-left corner but passes at the top-right
        ' (700,50). Rectangle.Contains counts the right and bottom edges as outside, so a corner
        ' at x=1920 does not count.
        Dim MyRect As Rectangle
        Dim s As Screen
        Dim intPnt_x, intPnt_y As Integer
        Dim s_Max As Screen

        ' Only exact zero is checked here; the corner tests below handle every other size.
        If pW = 0 Or pH = 0 Then
            Return False
        End If

        '１）状態が通常：
        '　外枠が一つでもスクリーンに食い込んでいればOK。
        If ws <> FormWindowState.Maximized Then
            For Each s In Screen.AllScreens
                MyRect = s.Bounds
                '１）左上部分
                If MyRect.Contains(pL, pT) Then
                    Return True
                End If
                '２）右上部分
                If MyRect.Contains(pL + pW, pT) Then
                    Return True
                End If
                '３）右下部分
                If (MyRect.Contains(pL + pW, pT + pH)) Then
                    Return True
                End If
                '４）左下部分
                If MyRect.Contains(pL, pT + pH) Then
                    Return True
                End If
            Next
        Else
            '２）状態が最大化：
            '中心点がスクリーンに含まれていればOK。
            intPnt_x = pL + pW / 2
            ' The halves are computed as Double and rounded to Integer on assignment. When
            ' maximized only the centre point counts: bounds 1920,0,1920,1080 give centre
            ' (2880,540), which passes only if a second screen covers it.
            intPnt_y = pT + pH / 2
            For Each s_Max In Screen.AllScreens
                MyRect = s_Max.Bounds
                If MyRect.Contains(intPnt_x, intPnt_y) Then
                    Return True
                End If
            Next
        End If
        ' No screen contained a tested point.
        Return False
    End Function

    ''' <summary>
    ''' Remembers the window state and the normal client size, and redraws the album when the size
    ''' has really changed. While the user is dragging, the redraw is left to ResizeEnd.
    ''' </summary>
    Private Sub frmAlbum_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            ' Before the form is shown, only a maximized state is recorded in OldWindowState.
            If Not FlagFormShown And WindowState = FormWindowState.Maximized Then
                OldWindowState = WindowState
                If WindowState = FormWindowState.Normal Then
                    OldScaleWidth = Me.ClientRectangle.Width
                    OldScaleHeight = Me.ClientRectangle.Height
                End If
            End If
            If FlagFormShown Then
                ' FlagResize turns off all of this handler's work while it is set.
                If FlagResize Then Exit Sub
                ' A restore from maximized to normal skips the minimum-size check below, so it is
                ' always recorded.
                If Not (OldWindowState = FormWindowState.Maximized And WindowState = FormWindowState.Normal) Then
                    If WindowState = FormWindowState.Minimized Then
                        FlagOldWindowStateMinimized = True
                    End If
                    ' During a user drag, a form smaller than 800 by 500 scaled by m_SCX/m_SCY is
                    ' neither recorded nor redrawn. For example, with m_SCX = 1.25 any width under
                    ' 1000 pixels exits here.
                    If FlagResizing Then
                        'フォームの最小サイズより小さい時は再描画しない
                        If Me.Width < 800 * cPublicVar.m_SCX Then
                            OldWindowState = FormWindowState.Normal
                            If WindowState <> FormWindowState.Minimized Then
                                FlagOldWindowStateMinimized = False
                            End If
                            Exit Sub
                        End If
                        If Me.Height < 500 * cPublicVar.m_SCY Then
                            OldWindowState = FormWindowState.Normal
                            If WindowState <> FormWindowState.Minimized Then
                                FlagOldWindowStateMinimized = False
                            End If
                            Exit Sub
                        End If
                    End If
                End If
                ' The client size is saved only in the normal state, and only when it fits the
                ' primary screen's working area. For example, with a 1920-wide working area a
                ' 2000-wide client leaves the old OldScaleWidth in place.
                OldWindowState = WindowState
                If WindowState = FormWindowState.Normal Then
                    If Me.ClientRectangle.Width <= My.Computer.Screen.WorkingArea.Width Then
                        OldScaleWidth = Me.ClientRectangle.Width
                    End If
                    If Me.ClientRectangle.Height <= My.Computer.Screen.WorkingArea.Height Then
                        OldScaleHeight = Me.ClientRectangle.Height
                    End If
                End If
                ' The remembered sizes are passed to cAlbum1.CheckOldScaleWidthAndOldScaleHeight.
                cAlbum1.CheckOldScaleWidthAndOldScaleHeight(OldScaleWidth, OldScaleHeight)
                ' No redraw while dragging or before album data has been shown once; after a drag,
                ' ResizeEnd does the redraw.
                If Not FlagResizing And FlagAlbumDataOnceShow Then
                    OnlyAlbumShow()
                End If
                ' Keeps the minimized flag in step with the final state of this event.
                If WindowState = FormWindowState.Minimized Then
                    FlagOldWindowStateMinimized = True
                Else
                    FlagOldWindowStateMinimized = False
                End If
            End If
        Catch ex As System.Exception
            ' Any failure in the resize logic is reported in a message box rather than raised.
            MessageBox.Show(ex.Message, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' ResizeBegin fires for both move and resize drags; FlagResizing makes the Resize handler hold
    ''' off redrawing until ResizeEnd clears it.
    ''' </summary>
    Private Sub frmAlbum_ResizeBegin(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeBegin
        FlagResizing = True
        If WindowState = FormWindowState.Maximized Then
            ' A drag that starts maximized is never treated as a plain title-bar move, so
            ' ResizeEnd will redraw.
            FlagCaptionTitleMouseDown = False
        End If
    End Sub

    ''' <summary>
    ''' Before the form is shown nothing is stored or redrawn.
    ''' </summary>
    Private Sub Album_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        If Not FlagFormShown Then Exit Sub
        ' Stores the final position and outer size in the shared cPublicVar fields.
        cPublicVar.m_AlbumLeft = Me.Left
        cPublicVar.m_AlbumTop = Me.Top
        cPublicVar.m_AlbumWidth = Me.Width
        cPublicVar.m_AlbumHeight = Me.Height
        FlagResizing = False
        'タイトルバーのドラッグによる移動だけの時は再描画しない
        If WindowState <> FormWindowState.Maximized AndAlso FlagCaptionTitleMouseDown Then
            FlagCaptionTitleMouseDown = False
            Exit Sub
        End If
        If FlagAlbumDataOnceShow Then
            OnlyAlbumShow()
        End If
    End Sub

    ''' <summary>
    ''' Watches for non-client left-button presses so that a title-bar move can be told apart from a
    ''' border resize.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Try
            'WM_NCLBUTTONDOWN（HTCAPTION：タイトルバー上）
            If m.Msg = &HA1 AndAlso m.WParam.ToInt32() = 2 Then
                FlagCaptionTitleMouseDown = True
            ElseIf m.Msg = &HA1 AndAlso m.WParam.ToInt32() <> 2 Then
                FlagCaptionTitleMouseDown = False
            End If
            ' The base handler must still run so that the window manager carries out the move or
            ' resize.
            MyBase.WndProc(m)
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' In double-page layout, with at least one page panel visible, draws the pre-page when the
    ''' left page number is 0 and the end page when it equals the total page count. For example,
    ''' with 10 pages and m_PageNumL = 10, DrawEndPage is used.
    ''' </summary>
    Private Sub PageBackPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PageBackPanel.Paint
        ' Either flag suppresses this painting.
        If FlagPaint Then Exit Sub
        If FlagPageBackPanelPaint Then Exit Sub
        Try
            Dim blnPanelVisible As Boolean = False
            If PagePanel(0) IsNot Nothing AndAlso PagePanel(0).Visible Then
                blnPanelVisible = True
            End If
            If PagePanel(1) IsNot Nothing AndAlso PagePanel(1).Visible Then
                blnPanelVisible = True
            End If
            If blnPanelVisible AndAlso cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage Then
                If cPublicVar.m_PageNumL = 0 Then
                    cAlbum1.DrawPrePage(e.Graphics)
                ElseIf cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum Then
                    cAlbum1.DrawEndPage(e.Graphics)
                End If
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps PanelButton1 centred horizontally, and the message label centred horizontally at two
    ''' fifths of the height. For example, a panel 1000 wide and 500 high with a 200-wide button
    ''' gives Left = 400 and a label top of 200.
    ''' </summary>
    Private Sub PageBackPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageBackPanel.Resize
        If Not FlagFormShown Then Exit Sub
        PanelButton1.Left = CInt((CType(sender, Panel).ClientRectangle.Width - PanelButton1.Width) / 2)
        If lblMessage.Visible Then
            lblMessage.Location = New Point(CInt((CType(sender, Panel).Width - lblMessage.Width) / 2), CInt(CType(sender, Panel).Height * 2 / 5))
        End If
        ' Unless FlagPageBackPanelResize is set, every page panel, stripe, page-number label and
        ' page-number text box is hidden on each resize; nothing in this handler shows them again.
        If FlagPageBackPanelResize Then Exit Sub
        If PagePanel(0) IsNot Nothing Then
            PagePanel(0).Visible = False
        End If
        If LabelPageNum(0) IsNot Nothing Then
            LabelPageNum(0).Visible = False
        End If
        If PageStripe(0) IsNot Nothing Then
            PageStripe(0).Visible = False
        End If
        ' These two labels are hidden without a null check, unlike the indexed controls around
        ' them.
        LabelAlbumData.Visible = False
        LabelGroupName.Visible = False
        If PagePanel(1) IsNot Nothing Then
            PagePanel(1).Visible = False
        End If
        If PageStripe(1) IsNot Nothing Then
            PageStripe(1).Visible = False
        End If
        If LabelPageNum(1) IsNot Nothing Then
            LabelPageNum(1).Visible = False
        End If
        If txtLeftPageNum IsNot Nothing Then
            txtLeftPageNum.Visible = False
        End If
        If txtRightPageNum IsNot Nothing Then
            txtRightPageNum.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The four navigation buttons call PageForward, PageBackward, PageLast and PageFirst directly,
    ''' without the busy-flag checks that the view and zoom buttons use.
    ''' </summary>
    Private Sub btnForward_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnForward.Click
        PageForward()
    End Sub

    Private Sub btnBackWard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBackWard.Click
        PageBackward()
    End Sub

    Private Sub btnLastPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLastPage.Click
        PageLast()
    End Sub

    Private Sub btnFirstPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFirstPage.Click
        PageFirst()
    End Sub

    ''' <summary>
    ''' The view and zoom buttons share four checks: they do nothing during pre-printing, during
    ''' drawing, while a save or open is busy, or before album data has been shown once. This one
    ''' switches to the two-page spread layout.
    ''' </summary>
    Private Sub 見開き表示ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles 見開き表示ToolStripButton1.Click
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        If cAlbumLayout.m_FlagDraw Then Exit Sub
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
        If Not FlagAlbumDataOnceShow Then Exit Sub
        cAlbum1.AlbumPageChange(cPublicVar.LayoutPage.DoublePage, False, True)
    End Sub

    ''' <summary>
    ''' Same checks, then switches to the Single_DoublePage layout.
    ''' </summary>
    Private Sub 複ページ表示ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles 複ページ表示ToolStripButton1.Click
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        If cAlbumLayout.m_FlagDraw Then Exit Sub
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
        If Not FlagAlbumDataOnceShow Then Exit Sub
        cAlbum1.AlbumPageChange(cPublicVar.LayoutPage.Single_DoublePage, False, True)
    End Sub

    ''' <summary>
    ''' Same checks, then switches to the single-page layout.
    ''' </summary>
    Private Sub 単ページ表示ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles 単ページ表示ToolStripButton1.Click
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        If cAlbumLayout.m_FlagDraw Then Exit Sub
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
        If Not FlagAlbumDataOnceShow Then Exit Sub
        cAlbum1.AlbumPageChange(cPublicVar.LayoutPage.SinglePage, False, True)
    End Sub

    ''' <summary>
    ''' Same checks, then calls the zoom-in routine.
    ''' </summary>
    Private Sub 拡大ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles 拡大ToolStripButton1.Click
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        If cAlbumLayout.m_FlagDraw Then Exit Sub
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
        If Not FlagAlbumDataOnceShow Then Exit Sub
        拡大()
    End Sub

    ''' <summary>
    ''' Same checks, then calls the zoom-out routine.
    ''' </summary>
    Private Sub 縮小ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles 縮小ToolStripButton1.Click
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        If cAlbumLayout.m_FlagDraw Then Exit Sub
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
        If Not FlagAlbumDataOnceShow Then Exit Sub
        縮小()
    End Sub

    ''' <summary>
    ''' Same checks, then calls the whole-view routine.
    ''' </summary>
    Private Sub 全体表示ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles 全体表示ToolStripButton1.Click
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        If cAlbumLayout.m_FlagDraw Then Exit Sub
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
        If Not FlagAlbumDataOnceShow Then Exit Sub
        全体表示()
    End Sub

    ''' <summary>
    ''' Checks the same four conditions, in a different order, before opening the save flow.
    ''' </summary>
    Private Sub Excel保存ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Excel保存ToolStripButton1.Click
        If Not FlagAlbumDataOnceShow Then Exit Sub
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        If cAlbumLayout.m_FlagDraw Then Exit Sub
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
        ShowExcelSaveDialog()
    End Sub

    ''' <summary>
    ''' Public entry point, so it repeats the busy checks itself. The steps run in this order:
    ''' report DLL present, CanPrint, SetGroupOutPut for Excel, the options dialog, then the target
    ''' dialogs and DoExcelSave.
    ''' </summary>
    Public Sub ShowExcelSaveDialog()
        Dim str, strFilePath As String

        strFilePath = String.Empty

        If cAlbumLayout.m_FlagDraw = True Or mFileOpenNew.m_FlagAlbumSaveOrOpenBusy = True Then Exit Sub
        '再描画中判定
        If cAlbumLayout.m_FlagPrePrint = True Then Exit Sub '印刷中

        ' Without the report DLL it returns without any message.
        If cAlbum1.IsVBReportDllExists = False Then Exit Sub

        If CanPrint() = False Then
            str = "保存可能なアルバムデータがありません。"
            MessageBox.Show(str, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' A False result from SetGroupOutPut stops the save.
        If cAlbumMultiShow.SetGroupOutPut(cPublicVar.EnumOutPut.MM_Excel) = False Then Exit Sub

        Dim ExcelVersion As cPublicVar.EnumExcelVersion
        Try
            frmExcelSave.ShowDialog()

            ' The options dialog's result is read from cDrawPicture.m_ReturnDialog, not from the
            ' ShowDialog return value.
            If cDrawPicture.m_ReturnDialog = DialogResult.Cancel Then Exit Sub

            Application.DoEvents()

            Dim strDefaultExcelSaveFileName As String = String.Empty

            ' The album name becomes the suggested file name; an unnamed album suggests nothing.
            If cPublicVar.m_AlbumName <> String.Empty Then
                strDefaultExcelSaveFileName = cPublicVar.m_AlbumName
            Else
                strDefaultExcelSaveFileName = String.Empty
            End If

            ' The loop runs once unless the .xls warning below sends the user back to the file
            ' dialog.
            Do While (True)

                ' The version choice is read again on every pass.
                ExcelVersion = cAlbum1.GetExcelVersion

                ' In one-workbook-per-group mode a folder is chosen instead of a file.
                If cPublicVar.m_CPSelection = cPublicVar.EnumSheet.mm_GroupEveryFile Then   '複数Excelブックに保存
                    '-----------------------------------------
                    'フォルダを指定
                    '-----------------------------------------
                    Dim readFolder As New FolderBrowserDialog
                    Dim str1, str2 As String
                    str2 = cPublicVar.m_ExcelSaveFolderPath
                    ' A trailing separator is removed before the path is used as SelectedPath; for
                    ' example, "C:\Out\" becomes "C:\Out".
                    If str2.Substring(str2.Length - 1, 1) = cPublicVar.m_strPathSeparatorChar Then
                        str2 = str2.Substring(0, str2.Length - 1)
                    End If

                    With readFolder
                        .Description = "希望のﾌｫﾙﾀﾞｰ名をｸﾘｯｸして、ﾌｫﾙﾀﾞｰｱｲｺﾝをｵｰﾌﾟﾝ状態にし、[OK]を押してください"
                        .RootFolder = System.Environment.SpecialFolder.Desktop '★初期表示
                        .SelectedPath = str2
                        'フォルダを作成することを可能に指定
                        .ShowNewFolderButton = True
                    End With

                    ' The chosen folder gets a trailing separator, must exist, and is then stored
                    ' as the default Excel folder for later saves.
                    If readFolder.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        str1 = readFolder.SelectedPath
                        If str1.Substring(str1.Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then
                            str1 = str1 & cPublicVar.m_strPathSeparatorChar
                        End If

                        If cAlbum1.DirectoryExists(str1) = False Then
                            MessageBox.Show("パスが存在しません。", "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                        readFolder.Dispose()

                        strFilePath = str1

                        cPublicVar.m_ExcelSaveFolderPath = str1      'Excel表示時のパス設定

                        cPublicVar.m_ExcelVersion = ExcelVersion
                    Else
                        readFolder.Dispose()
                        Exit Sub
                    End If
                Else
                    ' Single-file mode: suggests a name and filter that match the configured Excel
                    ' version.
                    Using SaveFileDialog1 As New SaveFileDialog

                    With SaveFileDialog1
                        'Default Excel Save Dir
                        .InitialDirectory = cPublicVar.m_ExcelSaveFolderPath

                        ' In 2007 mode the suggested name's own extension (compared in upper case)
                        ' decides which filter comes first, because FilterIndex 1 selects the
                        ' first one. For example, "Site.xls" puts the .xls filter first and is
                        ' kept unchanged, while "Site" becomes "Site.xlsx".
                        If ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then
                            If strDefaultExcelSaveFileName <> String.Empty Then
                                If cAlbum1.GetKAKUTYOSI(strDefaultExcelSaveFileName) = ".XLSX" Then
                                    .DefaultExt = ".xlsx"
                                    .Filter = "Excelブック(*.xlsx)|*.xlsx|Excel97-2003ブック(*.xls)|*.xls"
                                    .FileName = strDefaultExcelSaveFileName

                                ElseIf cAlbum1.GetKAKUTYOSI(strDefaultExcelSaveFileName) = ".XLS" Then
                                    .DefaultExt = ".xls"
                                    .Filter = "Excel97-2003ブック(*.xls)|*.xls|Excelブック(*.xlsx)|*.xlsx"
                                    .FileName = strDefaultExcelSaveFileName
                                Else
                                    .DefaultExt = ".xlsx"
                                    .Filter = "Excelブック(*.xlsx)|*.xlsx|Excel97-2003ブック(*.xls)|*.xls"
                                    .FileName = strDefaultExcelSaveFileName & ".xlsx"
                                End If
                            Else
                                .DefaultExt = ".xlsx"
                                .Filter = "Excelブック(*.xlsx)|*.xlsx|Excel97-2003ブック(*.xls)|*.xls"
                                .FileName = String.Empty
                            End If
                        Else
                            ' In the other mode only .xls is offered, and any other name gets
                            ' ".xls" appended; for example, "Site.xlsx" becomes "Site.xlsx.xls".
                            .Filter = "Excelファイル(*.xls)|*.xls|すべてのファイル(*.*)|*.*"
                            .DefaultExt = ".xls"
                            If strDefaultExcelSaveFileName <> String.Empty Then
                                If cAlbum1.GetKAKUTYOSI(strDefaultExcelSaveFileName) = ".XLS" Then
                                    .FileName = strDefaultExcelSaveFileName
                                Else
                                    .FileName = strDefaultExcelSaveFileName & ".xls"
                                End If
                            Else
                                .FileName = String.Empty
                            End If
                        End If

                        ' OverwritePrompt asks before replacing an existing file, and
                        ' RestoreDirectory puts the process's current directory back after the
                        ' dialog closes.
                        .FilterIndex = 1
                        .Title = "Excelファイルへの保存"
                        .OverwritePrompt = True
                        .CheckPathExists = True
                        .RestoreDirectory = True
                    End With
                    If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then
                        SaveFileDialog1.Dispose()
                        Exit Sub
                    End If
                    strFilePath = SaveFileDialog1.FileName

                    ' The extension actually chosen decides the format written: .XLS means
                    ' Excel97, and anything else means Excel2007.
                    If cAlbum1.GetKAKUTYOSI(strFilePath) = ".XLS" Then

                        If ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then
                            ' A 2007-mode save as .xls with diagonal or vertical measures or
                            ' angled leads triggers the alarm dialog; answering No reopens the
                            ' file dialog with the chosen file name suggested.
                            If IsMeasureOrLeadObjectExists() = True Then
                                cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
                                frmExcelSaveAlarm.ShowDialog()
                                Application.DoEvents()
                                If cDrawPicture.m_ReturnDialog = DialogResult.No Then
                                    strDefaultExcelSaveFileName = System.IO.Path.GetFileName(strFilePath)
                                    Continue Do
                                End If
                            End If
                        End If
                        cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel97
                    Else
                        cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007
                    End If
                    SaveFileDialog1.Dispose()
                    End Using
                End If

                Exit Do
            Loop

            ' The sheet selection is reset to one sheet after the save, whether it succeeds or
            ' fails.
            DoExcelSave(strFilePath)    'Excel作表する
            cPublicVar.m_CPSelection = cPublicVar.EnumSheet.mm_OneSheet   '印刷選択初期化
        Catch exp As System.Exception
            cPublicVar.m_CPSelection = cPublicVar.EnumSheet.mm_OneSheet   '印刷選択初期化
            MessageBox.Show(exp.Message, "Excelファイル保存", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' After a failure the preview's progress dialog option is switched back on.
            cPrinterSetting.PrintPreviewForm.XlsxReport1.Option.ProgressDialog = True
        End Try

    End Sub

    ''' <summary>
    ''' Tells whether any album tab contains a measured line whose measure is diagonal or vertical,
    ''' or a lead with a non-zero angle. Each tab's objects are loaded through SetObject, and the
    ''' current tab's objects are loaded back before every return, including the exception path,
    ''' which returns False.
    ''' </summary>
    Private Function IsMeasureOrLeadObjectExists() As Boolean
        Dim l_mMaxObjectNum As Integer
        Dim l_mGroup As Integer = 0

        Try

            ' The current tab's data is restored first so that the scan starts from a consistent
            ' state.
            cAlbumMultiShow.AlbumMultiShowRestoreData(cAlbumMultiShow.m_AlbumTabIndex)

            cAlbumMultiShow.RestoreObject(cAlbumMultiShow.GetAlbumIndex(cAlbumMultiShow.m_AlbumTabIndex))

            For arraycnt As Integer = 0 To cAlbumMultiShow.m_AlbumTabNum - 1

                Dim intAlbumPagePicIndex As Integer = cAlbumMultiShow.GetAlbumIndex(arraycnt)
                cAlbumMultiShow.SetObject(intAlbumPagePicIndex)

                ' Picture numbers run from 1 to the upper bound of dimension 0 of the tab's
                ' picture array; index 0 is not scanned.
                Dim upper As Integer = cDrawPicture.GetUbound(cAlbumMultiShow.tempAlbumPicArray(intAlbumPagePicIndex), 0)

                Dim LinePic As cLine
                Dim Measure As cMeasure
                'LINE OBJECT
                For l As Integer = 1 To upper
                    ' LineArray holds the line count for picture l in group 0.
                    l_mMaxObjectNum = cAlbumObjectArray.LineArray(l_mGroup, l)
                    For i As Integer = 1 To l_mMaxObjectNum
                        LinePic = cAlbumObjectDraw.m_colLine(l_mGroup)(CStr((l - 1) * 1000 + i))
                        If LinePic Is Nothing Then Continue For
                        If LinePic.FlagMeasured = True Then '現在DIAGONAL VERTICAL以外は作図しない為
                            ' The linked measure is looked up by the line's MeasureObjNum, not by
                            ' the loop index.
                            Measure = cAlbumObjectDraw.m_colMeasure(l_mGroup)(CStr(((l - 1) * 1000 + LinePic.MeasureObjNum)))
                            If Measure Is Nothing Then Continue For
                            If Measure.Type = mMeasureObject.EnumMeasureType.MM_Diagonal Or Measure.Type = mMeasureObject.EnumMeasureType.MM_Vert Then
                                LinePic = Nothing : Measure = Nothing
                                cAlbumMultiShow.SetObject(cAlbumMultiShow.GetAlbumIndex(cAlbumMultiShow.m_AlbumTabIndex))
                                Return True
                            End If
                            Measure = Nothing
                        End If
                        LinePic = Nothing
                    Next


                Next

                'LEAD OBJECT
                For l As Integer = 1 To upper
                    ' Leads use the same key scheme, and any non-zero Angle counts.
                    l_mMaxObjectNum = cAlbumObjectArray.LeadArray(l_mGroup, l)
                    For i As Integer = 1 To l_mMaxObjectNum
                        Dim LeadPic As cLead
                        LeadPic = cAlbumObjectDraw.m_colLead(l_mGroup)(CStr((l - 1) * 1000 + i))
                        If LeadPic Is Nothing Then Continue For
                        If LeadPic.Angle <> 0 Then
                            cAlbumMultiShow.SetObject(cAlbumMultiShow.GetAlbumIndex(cAlbumMultiShow.m_AlbumTabIndex))
                            Return True
                        End If
                    Next
                Next

            Next

            ' Nothing was found, so the current tab's objects are put back before returning False.
            cAlbumMultiShow.SetObject(cAlbumMultiShow.GetAlbumIndex(cAlbumMultiShow.m_AlbumTabIndex))

            Return False

        Catch
            cAlbumMultiShow.SetObject(cAlbumMultiShow.GetAlbumIndex(cAlbumMultiShow.m_AlbumTabIndex))
            Return False
        End Try
    End Function
    ''' <summary>
    ''' A broader check than IsMeasureOrLeadObjectExists: True for any measured line of any type, or
    ''' for any picture whose pole count plus lead count is at least 1. For example, 0 poles and 2
    ''' leads gives 2, so it returns True. It uses the same key scheme and tab loading, but has no
    ''' Try block.
    ''' </summary>
    Private Function IsMeasureObjectExists() As Boolean
        Dim l_mMaxObjectNum, p_mMaxObjectNum As Integer
        Dim l_mGroup As Integer = 0

        cAlbumMultiShow.AlbumMultiShowRestoreData(cAlbumMultiShow.m_AlbumTabIndex)

        cAlbumMultiShow.RestoreObject(cAlbumMultiShow.GetAlbumIndex(cAlbumMultiShow.m_AlbumTabIndex))

        For arraycnt As Integer = 0 To cAlbumMultiShow.m_AlbumTabNum - 1

            Dim intAlbumPagePicIndex As Integer = cAlbumMultiShow.GetAlbumIndex(arraycnt)

            cAlbumMultiShow.SetObject(intAlbumPagePicIndex)

            Dim upper As Integer = cDrawPicture.GetUbound(cAlbumMultiShow.tempAlbumPicArray(intAlbumPagePicIndex), 0)

            Dim LinePic As cLine
            'LINE OBJECT
            For l As Integer = 1 To upper
                l_mMaxObjectNum = cAlbumObjectArray.LineArray(l_mGroup, l)
                For i As Integer = 1 To l_mMaxObjectNum
                    LinePic = cAlbumObjectDraw.m_colLine(l_mGroup)(CStr((l - 1) * 1000 + i))
                    If LinePic Is Nothing Then Continue For
                    If LinePic.FlagMeasured = True Then
                        LinePic = Nothing
                        cAlbumMultiShow.SetObject(cAlbumMultiShow.GetAlbumIndex(cAlbumMultiShow.m_AlbumTabIndex))
                        Return True
                    End If
                    LinePic = Nothing
                Next
            Next

            For l As Integer = 1 To upper
                ' Poles and leads are only counted, not loaded.
                p_mMaxObjectNum = cAlbumObjectArray.PoleArray(l_mGroup, l) + cAlbumObjectArray.LeadArray(l_mGroup, l)
                If p_mMaxObjectNum >= 1 Then
                    cAlbumMultiShow.SetObject(cAlbumMultiShow.GetAlbumIndex(cAlbumMultiShow.m_AlbumTabIndex))
                    Return True
                End If
            Next

        Next

        ' The current tab's objects are loaded back before returning False.
        cAlbumMultiShow.SetObject(cAlbumMultiShow.GetAlbumIndex(cAlbumMultiShow.m_AlbumTabIndex))
        Return False

    End Function
End Class
