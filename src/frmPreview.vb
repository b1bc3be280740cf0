' A print-preview window around the XlsxReport1 report control. It fills a printer list and a zoom
' list, moves between pages, changes zoom, switches printers and starts printing through frmPrint.
' FlagCombo is raised around every change the code makes to the two combo boxes, so their change
' handlers skip the work meant for a user edit. Each page move, from buttons, wheel, keys or the
' page box, writes XlsxReport1.Option.ViewPage and then rewrites txtPageNum as "current/total",
' bounded by the public emTotalPageNum that callers set. A user close is cancelled and the form
' only hidden, so the same instance can be shown again; module-level state such as
' PrinterDeviceName, cPrintSet and the m_ flags is shared with the rest of the program.
Option Strict On
Imports XlsxReport

Public Class frmPreview

    ''' <summary>
    ''' True while code fills or sets cbxZoom or ComboPrinter; their SelectedIndexChanged and
    ''' TextChanged handlers return at once while it is set, so programmatic changes do not re-run
    ''' the preview or switch printers.
    ''' </summary>
    Dim FlagCombo As Boolean
    ''' <summary>
    ''' Stays False until the first Shown, so Shown can tell the first display from later ones.
    ''' </summary>
    Dim FlagFormActivate As Boolean
    Dim FlagResize As Boolean
    ''' <summary>
    ''' Page count used as the upper bound by every navigation path and as the total shown in
    ''' txtPageNum; it is assigned outside this class.
    ''' </summary>
    Public emTotalPageNum As Integer
    Dim FlagFormShown As Boolean = False
    Dim FlagProgress As Boolean
    '------------------------------------------------------------------------------------------------------------------------------
    Friend Sub frmPreview_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Runs on every activation, rebuilding both lists and resetting zoom to whole-page; with
        ' On Error Resume Next a failing step is skipped and the remaining steps still run.
        On Error Resume Next

        ' Set before the lists are cleared and refilled, and before SelectedIndex is set, so
        ' cbxZoom_SelectedIndexChanged (which calls Out.PreView) and printer switching do not
        ' fire.
        FlagCombo = True

        With ComboPrinter
            ' コンボボックスをクリアする
            .Items.Clear()
            ' BeginUpdate and EndUpdate bracket the adds so the list repaints once rather than
            ' once per item.
            .BeginUpdate()
            Dim strPrinter As String
            For Each strPrinter In Printing.PrinterSettings.InstalledPrinters
                .Items.Add(strPrinter)
            Next strPrinter
            .EndUpdate()
        End With
        With cbxZoom
            ' コンボボックスをクリアする
            .Items.Clear()
            .BeginUpdate()
            ' Index 0 must stay the whole-page entry: Activated, Load and the printer change all
            ' select index 0 together with XLSX_ZOOMMODE_BEST. The first three labels are matched
            ' by text in GetComboValue, and the rest are parsed as percentages there.
            .Items.Add("全体の表示")
            .Items.Add("横に合わせる")
            .Items.Add("縦に合わせる")
            .Items.Add("50%")
            .Items.Add("60%")
            .Items.Add("70%")
            .Items.Add("80%")
            .Items.Add("90%")
            .Items.Add("100%")
            .Items.Add("150%")
            .Items.Add("200%")
            .Items.Add("300%")
            .Items.Add("600%")
            .EndUpdate()
        End With
        ToolStrip1.Visible = True
        XlsxReport1.Visible = True
        'コンボの初期値
        ComboPrinter.Text = PrinterDeviceName
        cbxZoom.SelectedIndex = 0
        ' Setting SelectedIndex with FlagCombo raised does not apply any zoom, so the best-fit
        ' mode is written to the control directly.
        XlsxReport1.Option.ViewZoom = XLSX_ZOOMMODE.XLSX_ZOOMMODE_BEST
        FlagCombo = False

        Me.Opacity = 100
        ToolStrip1.Refresh()
        ' Refreshes the paper label in the status strip each time the window is activated.
        ShowPaperSize()
    End Sub
    Private Sub ShowPaperSize()
        ' Writes paper size and orientation into the first status strip item, from m_FlagPaperSize
        ' and GetDefaultFlagTY; "縦" marks portrait and "横" landscape, after two leading spaces.
        ' For A4 in landscape the text is "  A4横：". paperOthers uses m_UserPaperName, and any
        ' other value leaves the label as it was.
        Select Case m_FlagPaperSize
            Case PaperSize.PaperA4
                If GetDefaultFlagTY() = ePrintSetup.Portrait Then
                    StatusStrip1.Items.Item(0).Text = Space(2) & "A4縦："
                Else
                    StatusStrip1.Items.Item(0).Text = Space(2) & "A4横："
                End If
            Case PaperSize.paperA3
                If GetDefaultFlagTY() = ePrintSetup.Portrait Then
                    StatusStrip1.Items.Item(0).Text = Space(2) & "A3縦："
                Else
                    StatusStrip1.Items.Item(0).Text = Space(2) & "A3横："
                End If
            Case PaperSize.PaperB4
                If GetDefaultFlagTY() = ePrintSetup.Portrait Then
                    StatusStrip1.Items.Item(0).Text = Space(2) & "B4縦："
                Else
                    StatusStrip1.Items.Item(0).Text = Space(2) & "B4横："
                End If
            Case PaperSize.PaperB5
                If GetDefaultFlagTY() = ePrintSetup.Portrait Then
                    StatusStrip1.Items.Item(0).Text = Space(2) & "B5縦："
                Else
                    StatusStrip1.Items.Item(0).Text = Space(2) & "B5横："
                End If
            Case PaperSize.paperOthers
                If GetDefaultFlagTY() = ePrintSetup.Portrait Then
                    StatusStrip1.Items.Item(0).Text = Space(2) & m_UserPaperName & "縦："
                Else
                    StatusStrip1.Items.Item(0).Text = Space(2) & m_UserPaperName & "横："
                End If
        End Select
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub frmPreview_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Only reached when the close is not cancelled in FormClosing, i.e. for reasons other than
        ' UserClosing; clearing the flag makes the next Load size and place the window again.
        m_FlagfrmPreviewLoad = False 'formが読込まれていない時有効
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub frmPreview_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The toolbar and report are hidden and repainted before the form hides. A user close is
        ' cancelled so the instance survives; for other close reasons the close goes ahead.
        ' frmAlbum is re-enabled in both cases.
        ToolStrip1.Visible = False
        ToolStrip1.Refresh()
        XlsxReport1.Visible = False
        XlsxReport1.Refresh()
        Call DoOpacity(Me)
        Me.Hide()
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
        End If
        frmAlbum.Enabled = True
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub frmPreview_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub frmPreview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(16, 16)
        ' Mono sizes a ToolStripTextBox by its text alone (0 when empty, the box inside then 1 pixel),
        ' not by the designer's width of 50.
        txtPageNum.TextBox.MinimumSize = New System.Drawing.Size(50, 0)
        ToolStrip1.CanOverflow = True
        ' Load fills the same lists as Activated, then does first-time placement of the window.
        FlagCombo = True
        With ComboPrinter
            ' コンボボックスをクリアする
            .Items.Clear()
            .BeginUpdate()
            Dim strPrinter As String
            For Each strPrinter In Printing.PrinterSettings.InstalledPrinters
                .Items.Add(strPrinter)
            Next strPrinter
            .EndUpdate()
            'コンボの初期値
            .Text = PrinterDeviceName
        End With
        FlagCombo = True
        With cbxZoom
            ' コンボボックスをクリアする
            .Items.Clear()
            .BeginUpdate()
            .Items.Add("全体の表示")
            .Items.Add("横に合わせる")
            .Items.Add("縦に合わせる")
            .Items.Add("50%")
            .Items.Add("60%")
            .Items.Add("70%")
            .Items.Add("80%")
            .Items.Add("90%")
            .Items.Add("100%")
            .Items.Add("150%")
            .Items.Add("200%")
            .Items.Add("300%")
            .Items.Add("600%")
            .EndUpdate()
            'コンボの初期値
            .SelectedIndex = 0
        End With
        FlagCombo = False
        ' FlagFormShown is reset each time Load runs.
        FlagFormShown = False


        ' Runs only while m_FlagfrmPreviewLoad is False. The printer name is taken from the report
        ' control, and the window is placed 10 px inside the top-left of the screen holding
        ' frmAlbum's centre. It is sized to the primary working area less 20 px, then maximized.
        ' Example: screen at (1920,0) and a working area of 1920x1040 give bounds
        ' (1930,10,1900,1020).
        If m_FlagfrmPreviewLoad = False Then
            PrinterDeviceName = XlsxReport1.Printer.PrinterName
            Dim p As Point = GetParentScreenLocation()
            With My.Computer.Screen.WorkingArea
                Call Me.SetBounds(p.X + 10, p.Y + 10, .Width - 20, .Height - 20)
            End With
            Me.WindowState = FormWindowState.Maximized
        End If
        ' Stays True until FormClosed, so the placement block above is skipped while it is set.
        m_FlagfrmPreviewLoad = True
        ToolStrip1.Refresh()
        XlsxReport1.Option.ViewZoom = XLSX_ZOOMMODE.XLSX_ZOOMMODE_BEST
        Me.Refresh()
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Function GetParentScreenLocation() As Point
        ' Returns the top-left of the first screen whose full bounds, taskbar included, contain
        ' frmAlbum's centre, or (0,0) if none does. Example: Left 2000 and Width 800 give xx =
        ' 2400; a screen spanning X 1920 to 3840 contains that point, so (1920, its Top) is
        ' returned.
        Dim xx As Integer, yy As Integer
        Dim LeftTop As New Point
        xx = CInt(frmAlbum.Left + (frmAlbum.Width / 2))
        yy = CInt(frmAlbum.Top + (frmAlbum.Height / 2))

        Dim scrLeftTop As New Point
        Dim rect As Rectangle
        Dim scr As Screen
        For Each scr In Screen.AllScreens
            'タスクバーを含めたスクリーン全体の表示領域を取得
            rect = scr.Bounds
            If rect.Contains(xx, yy) Then
                scrLeftTop.X = rect.Left
                scrLeftTop.Y = rect.Top
                Return scrLeftTop
            End If
        Next scr
        Return LeftTop
    End Function
    '------------------------------------------------------------------------------------------------------------------------------
    Private Function GetComboValue() As Integer
        ' Turns cbxZoom's text into the value written to ViewZoom. The three fit labels map to
        ' their XLSX_ZOOMMODE values; anything else is read as a number before "%". Text below 20,
        ' or text that does not parse, gives 0. Examples: "150%" gives 150, "15%" gives 0, "abc"
        ' gives 0.
        Dim retVal As Integer
        Dim inputText As String
        Dim pos As Integer
        inputText = cbxZoom.Text

        Select Case inputText
            Case "全体の表示"
                Return CInt(XLSX_ZOOMMODE.XLSX_ZOOMMODE_BEST)    '全体表示 
            Case "横に合わせる"
                Return CInt(XLSX_ZOOMMODE.XLSX_ZOOMMODE_HORIZON) '横に合わせる
            Case "縦に合わせる"
                Return CInt(XLSX_ZOOMMODE.XLSX_ZOOMMODE_VERTICAL)    '縦に合わせる
            Case Else
        End Select

        ' Only the digits before "%" are kept for Val.
        pos = inputText.IndexOf("%")
        If pos <> -1 Then
            inputText = inputText.Substring(0, pos)
        Else
            ' With no "%" present, one is appended and the caret is put just before it. Example:
            ' typing "8" makes the text "8%" with the caret at 1, so the next digit lands before
            ' the sign. Writing Text raises TextChanged again, and that pass sees the "%".
            cbxZoom.Text = inputText & "%"
            cbxZoom.SelectionStart = inputText.Length
        End If
        ' Val stops at the first character that is not part of a number, so empty or non-numeric
        ' text returns 0 here.
        If Val(inputText) = 0 Then Return 0
        retVal = CInt(Val(inputText))
        ' Values under 20 become 0 so callers range-checking 20 to 600 reject them.
        If retVal < 20 Then retVal = 0
        Return retVal

    End Function
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub btn閉じる_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn閉じる.Click
        ' Same hiding steps as FormClosing, without closing the form; frmAlbum is re-enabled
        ' afterwards.
        ToolStrip1.Visible = False
        ToolStrip1.Refresh()
        XlsxReport1.Visible = False
        XlsxReport1.Refresh()
        FlagPrintPreviewFormShown = False
        Call DoOpacity(Me)
        Me.Hide()
        frmAlbum.Enabled = True
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub btn印刷_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn印刷.Click
        Dim FlagVirtualPrint As Boolean
        Dim lnNowPageNo As Integer
        Dim strSelectPage As String
        ' PrintFromWhere tells frmPrint it was opened from the preview; the dialog reports back
        ' through m_ReturnDialog, m_PrintPageSelect and m_strPageRange.
        PrintFromWhere = PrintFrom.MM_PrintFormPreview
        frmPrint.ShowDialog()

        ' Lets pending window messages run, such as repainting after the dialog closes, before
        ' printing starts.
        System.Windows.Forms.Application.DoEvents()

        If m_ReturnDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
        FlagVirtualPrint = IsVirtualPrinter(XlsxReport1)
        ' Virtual printing stays on only when the group page count does not exceed emTotalPageNum.
        ' Example: a group total of 12 against 10 pages turns it off.
        If GetGroupTotalPageNum(vbReportOutPut.MM_Preview, True) > emTotalPageNum Then
            FlagVirtualPrint = False
        End If
        ' All pages prints "1-N", and only this branch can pass virtual printing through. The
        ' shown page prints "p-p" from ViewPage, and the remaining case uses the range string
        ' typed in frmPrint.
        If m_PrintPageSelect = PageSelect.MM_AllPage Then
            SetCollatePrint(XlsxReport1, 1 & "-" & emTotalPageNum, FlagVirtualPrint, 1, emTotalPageNum, True)
        ElseIf m_PrintPageSelect = PageSelect.MM_ShownPage Then
            lnNowPageNo = XlsxReport1.Option.ViewPage
            strSelectPage = lnNowPageNo & "-" & lnNowPageNo
            SetCollatePrint(XlsxReport1, strSelectPage, False, lnNowPageNo, lnNowPageNo, True)
        Else
            SetCollatePrint(XlsxReport1, m_strPageRange, False, lnNowPageNo, lnNowPageNo, True)
        End If


    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub btn最初のページ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn最初のページ.Click
        ' Jumps to page 1 and rewrites the page box as "1/total".
        XlsxReport1.Option.ViewPage = 1
        txtPageNum.Text = "1/" & CStr(emTotalPageNum)

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub btn前ページ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn前ページ.Click
        Dim lnNowPageNo As Integer

        lnNowPageNo = XlsxReport1.Option.ViewPage
        ' Stops at page 1; on page 1 a click does nothing.
        If lnNowPageNo - 1 < 1 Then Exit Sub

        XlsxReport1.Option.ViewPage = lnNowPageNo - 1
        txtPageNum.Text = CStr(lnNowPageNo - 1) & "/" & CStr(emTotalPageNum)
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub btn次ページ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn次ページ.Click
        Dim lnNowPageNo As Integer
        lnNowPageNo = XlsxReport1.Option.ViewPage
        ' Stops at emTotalPageNum; on the last page a click does nothing.
        If lnNowPageNo + 1 > emTotalPageNum Then Exit Sub

        XlsxReport1.Option.ViewPage = lnNowPageNo + 1
        txtPageNum.Text = CStr(lnNowPageNo + 1) & "/" & CStr(emTotalPageNum)
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub btn最後のページ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn最後のページ.Click
        XlsxReport1.Option.ViewPage = emTotalPageNum
        txtPageNum.Text = CStr(emTotalPageNum) & "/" & CStr(emTotalPageNum)
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub btn拡大_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn拡大.Click
        Dim lnZoom As Integer
        ' Steps zoom up by 10 as long as the result stays at or under 600. The combo text is
        ' written without "%" while FlagCombo is raised, so TextChanged does not apply the zoom a
        ' second time. Example: 100 becomes 110 and the combo shows "110".
        lnZoom = CInt(XlsxReport1.Option.ViewZoom)
        If lnZoom + 10 > 600 Then Exit Sub

        XlsxReport1.Option.ViewZoom = CType(lnZoom + 10, XLSX_ZOOMMODE)
        FlagCombo = True
        cbxZoom.Text = CStr(lnZoom + 10)
        FlagCombo = False
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub btn縮小_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn縮小.Click
        Dim lnZoom As Integer
        lnZoom = CInt(XlsxReport1.Option.ViewZoom)

        ' Steps zoom down by 10 with 20 as the floor. Example: 30 goes to 20, while 25 would give
        ' 15 and is refused.
        If lnZoom - 10 < 20 Then Exit Sub
        XlsxReport1.Option.ViewZoom = CType(lnZoom - 10, XLSX_ZOOMMODE)
        FlagCombo = True
        cbxZoom.Text = CStr(lnZoom - 10)
        FlagCombo = False

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub cbxZoom_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cbxZoom.KeyDown
        Dim ps As Integer
        ' When the caret sits directly before "%", Delete is marked handled so the sign is kept.
        Select Case e.KeyCode
            Case Keys.Delete
                Dim v As String = CType(sender, ToolStripComboBox).Text
                ps = v.IndexOf("%")
                If ps > -1 Then
                    If CType(sender, ToolStripComboBox).SelectionStart = ps Then
                        e.Handled = True
                    End If
                End If
            Case Else
        End Select
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub cbxZoom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cbxZoom.KeyPress
        Dim v As String
        Dim ps As Integer
        ' Enter is swallowed, and Backspace is swallowed when the caret is directly after "%".
        ' Digits pass and every other character is dropped. Together with the KeyDown handler,
        ' this keeps the text a number followed by "%".
        Select Case e.KeyChar  'キーが入力された時の処理
            Case ControlChars.Cr
                e.Handled = True
                Exit Sub
            Case ControlChars.Back
                v = CType(sender, ToolStripComboBox).Text
                ps = v.IndexOf("%")
                If ps > -1 Then
                    If cbxZoom.SelectionStart = ps + 1 Then
                        e.Handled = True
                    End If
                End If
            ' Digits are allowed through; every other key, including the characters from "`" to
            ' "i", is dropped.
            Case "0"c To "9"c
            Case "`"c To "i"c
                e.Handled = True
            Case Else
                e.Handled = True
        End Select
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub cbxZoom_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxZoom.SelectedIndexChanged
        On Error Resume Next
        ' Runs only for a user pick. The report gets focus and Out.PreView runs again before the
        ' chosen zoom is applied; On Error Resume Next lets later steps run if one fails.
        If FlagCombo = True Then Exit Sub
        XlsxReport1.Select()
        XlsxReport1.Out.PreView()
        If Me.cbxZoom.SelectedItem Is Nothing Then
            Exit Sub
        Else
            Dim lngZoom As Integer = GetComboValue()
            XlsxReport1.Option.ViewZoom = CType(lngZoom, XLSX_ZOOMMODE)
        End If
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub frmPreview_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        Dim lnNowPageNo As Integer
        lnNowPageNo = XlsxReport1.Option.ViewPage
        ' m_FlagPageMoveWheelDirection sets the wheel direction. When True, turning up (Delta > 0)
        ' goes to the previous page and down to the next; when False the directions swap. Both are
        ' bounded by 1 and emTotalPageNum.
        If m_FlagPageMoveWheelDirection = True Then
            If e.Delta > 0 Then
                If lnNowPageNo - 1 < 1 Then Exit Sub
                XlsxReport1.Option.ViewPage = lnNowPageNo - 1
                txtPageNum.Text = CStr(lnNowPageNo - 1) & "/" & CStr(emTotalPageNum)
            Else
                If lnNowPageNo + 1 > emTotalPageNum Then Exit Sub
                XlsxReport1.Option.ViewPage = lnNowPageNo + 1
                txtPageNum.Text = CStr(lnNowPageNo + 1) & "/" & CStr(emTotalPageNum)
            End If
        Else
            If e.Delta > 0 Then
                If lnNowPageNo + 1 > emTotalPageNum Then Exit Sub
                XlsxReport1.Option.ViewPage = lnNowPageNo + 1
                txtPageNum.Text = CStr(lnNowPageNo + 1) & "/" & CStr(emTotalPageNum)
            Else
                If lnNowPageNo - 1 < 1 Then Exit Sub
                XlsxReport1.Option.ViewPage = lnNowPageNo - 1
                txtPageNum.Text = CStr(lnNowPageNo - 1) & "/" & CStr(emTotalPageNum)
            End If
        End If
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    <System.Security.Permissions.UIPermission(System.Security.Permissions.SecurityAction.LinkDemand, Window:=System.Security.Permissions.UIPermissionWindow.AllWindows)> _
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Masking with Keys.KeyCode drops the modifiers, so Shift+PageUp counts as PageUp; Ctrl is
        ' read separately from Control.ModifierKeys as held at the time of the call.
        Dim mk As Keys = Control.ModifierKeys
        Dim lnNowPageNo As Integer
        lnNowPageNo = XlsxReport1.Option.ViewPage

        If CInt(keyData And Keys.KeyCode) = CInt(Keys.PageUp) Then
            ' True is returned even when no move is possible, so the key is consumed and never
            ' reaches the default handling.
            If lnNowPageNo - 1 < 1 Then
                Return True
            End If
            XlsxReport1.Option.ViewPage = lnNowPageNo - 1
            txtPageNum.Text = CStr(lnNowPageNo - 1) & "/" & CStr(emTotalPageNum)
            Return True
        ElseIf CInt(keyData And Keys.KeyCode) = CInt(Keys.PageDown) Then
            If lnNowPageNo + 1 > emTotalPageNum Then
                Return True
            End If
            XlsxReport1.Option.ViewPage = lnNowPageNo + 1
            txtPageNum.Text = CStr(lnNowPageNo + 1) & "/" & CStr(emTotalPageNum)
            Return True
        ElseIf CInt(keyData And Keys.KeyCode) = CInt(Keys.Home) Then
            XlsxReport1.Option.ViewPage = 1
            txtPageNum.Text = "1/" & CStr(emTotalPageNum)
            Return True
        ElseIf CInt(keyData And Keys.KeyCode) = CInt(Keys.End) Then
            XlsxReport1.Option.ViewPage = emTotalPageNum
            txtPageNum.Text = CStr(emTotalPageNum) & "/" & CStr(emTotalPageNum)
            Return True
        ElseIf CInt(keyData And Keys.KeyCode) = CInt(Keys.Left) Or CInt(keyData And Keys.KeyCode) = CInt(Keys.Up) Then
            ' Ctrl+Left or Ctrl+Up jumps to the first page; without Ctrl the arrow steps back one
            ' page.
            If (mk And Keys.Control) <> 0 Then
                XlsxReport1.Option.ViewPage = 1
                txtPageNum.Text = "1/" & CStr(emTotalPageNum)
                Return True
            End If

            If lnNowPageNo - 1 < 1 Then
                Return True
            End If
            XlsxReport1.Option.ViewPage = lnNowPageNo - 1
            txtPageNum.Text = CStr(lnNowPageNo - 1) & "/" & CStr(emTotalPageNum)
            Return True
        ElseIf CInt(keyData And Keys.KeyCode) = CInt(Keys.Right) Or CInt(keyData And Keys.KeyCode) = CInt(Keys.Down) Then
            ' Ctrl+Right or Ctrl+Down jumps to the last page; without Ctrl the arrow steps forward
            ' one page.
            If (mk And Keys.Control) <> 0 Then
                XlsxReport1.Option.ViewPage = emTotalPageNum
                txtPageNum.Text = CStr(emTotalPageNum) & "/" & CStr(emTotalPageNum)
                Return True
            End If

            If lnNowPageNo + 1 > emTotalPageNum Then
                Return True
            End If
            XlsxReport1.Option.ViewPage = lnNowPageNo + 1
            txtPageNum.Text = CStr(lnNowPageNo + 1) & "/" & CStr(emTotalPageNum)
            Return True
        ElseIf CInt(keyData And Keys.KeyCode) = CInt(Keys.Enter) AndAlso txtPageNum.Selected = False Then
            btn閉じる.PerformClick()
            Return True
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub frmPreview_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Fits the report between toolbar and status strip. Example: a 1000x700 client area with a
        ' 25 px toolbar and a 22 px status strip gives (0, 25, 1000, 653).
        XlsxReport1.SetBounds(0, ToolStrip1.Height, Me.ClientRectangle.Width, Me.ClientRectangle.Height - ToolStrip1.Height - StatusStrip1.Height)
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub frmPreview_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        ' Skipped entirely while m_FlagfrmPreviewNoActivate is set.
        If m_FlagfrmPreviewNoActivate = True Then Exit Sub
        ' Once FlagFormActivate is set, this path also resets the zoom text to whole-page and
        ' focuses the report if it is visible. Both texts are written under FlagCombo so no
        ' handler re-runs the preview.
        If FlagFormActivate = True Then
            ShowPaperSize()
            FlagCombo = True
            ComboPrinter.Text = PrinterDeviceName
            cbxZoom.Text = "全体の表示"
            FlagCombo = False

            If XlsxReport1.Visible = True Then XlsxReport1.Select()
        Else
            FlagFormActivate = True
            ShowPaperSize()
            FlagCombo = True
            ComboPrinter.Text = PrinterDeviceName
            FlagCombo = False
        End If
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub cbxZoom_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxZoom.TextChanged
        ' Applies a typed zoom as it changes. A value from GetComboValue outside 20 to 600 is
        ' ignored, leaving the current zoom. Examples: "250%" applies 250, while "7%" (0) and
        ' "700%" are ignored.
        If FlagCombo = True Then Exit Sub
        Dim lngZoom As Integer = GetComboValue()
        If lngZoom < 20 Or lngZoom > 600 Then Exit Sub
        XlsxReport1.Option.ViewZoom = CType(lngZoom, XLSX_ZOOMMODE)
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub ComboPrinter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboPrinter.SelectedIndexChanged
        On Error Resume Next
        ' Ignored during programmatic updates and when the chosen name equals PrinterDeviceName.
        If FlagCombo = True Then Exit Sub
        XlsxReport1.Select()
        Dim lngAdobePrintQuality As Integer
        Dim lngRetQuality As Integer
        Dim flagResult As Boolean
        Dim OldPrinterName As String = PrinterDeviceName
        Dim newPrinterName As String
        newPrinterName = ComboPrinter.Text
        If newPrinterName = PrinterDeviceName Then
            Exit Sub
        End If
        ' Long-edge duplex is set for the double-print layout and normal duplex otherwise; it is
        ' applied to the printer further down.
        If m_PrintLayoutType = PrintType.DoublePrint Then
            cPrintSet.emDuplex = XLSX_DUPLEX.XLSX_DUPLEX_LONG
        Else
            cPrintSet.emDuplex = XLSX_DUPLEX.XLSX_DUPLEX_NORMAL
        End If
        System.Windows.Forms.Application.DoEvents()
        With XlsxReport1
            ' If the switch fails, the combo goes back to the old name under FlagCombo and nothing
            ' else changes.
            flagResult = .Option.SetPrinter(False, newPrinterName)
            If flagResult = False Then
                FlagCombo = True
                ComboPrinter.Text = PrinterDeviceName
                FlagCombo = False
                Exit Sub
            End If
            PrinterDeviceName = newPrinterName
            lngAdobePrintQuality = GetDefaultPrintQuality(Me.Handle.ToInt32, PrinterDeviceName)
            lngRetQuality = GetPrintQuality(Me.Handle.ToInt32, PrinterDeviceName, cPrintSet)
            ' With a positive default quality, quality is changed only for a printer that
            ' IsPaperPrinter rejects. When a paper printer is known, the control is switched to it
            ' and back before the stored quality is applied; otherwise the default quality is
            ' used. With a non-positive default, the stored quality is applied directly.
            If lngAdobePrintQuality > 0 Then
                If IsPaperPrinter(Me.Handle.ToInt32, PrinterDeviceName) = False Then
                    If m_PaperPrinterName <> String.Empty Then
                        flagResult = .Option.SetPrinter(False, m_PaperPrinterName)
                        flagResult = .Option.SetPrinter(False, PrinterDeviceName)
                        .Printer.PrintQuality = CType(lngRetQuality, XLSX_PRINTQUALITY)
                    Else
                        .Printer.PrintQuality = CType(lngAdobePrintQuality, XLSX_PRINTQUALITY)
                    End If
                End If
            Else
                .Printer.PrintQuality = CType(lngRetQuality, XLSX_PRINTQUALITY)
            End If

            .Printer.ColorMode = cPrintSet.emColorMode
            .Printer.Duplex = cPrintSet.emDuplex


            ' The quality now in effect is written back into cPrintSet and stored per printer name
            ' by SetPrintQualityToArray.
            cPrintSet.emPrinterQuality = .Printer.PrintQuality
            SetPrintQualityToArray(PrinterDeviceName, cPrintSet)

            ' The preview is rebuilt for the new printer and zoom resets to whole-page, with the
            ' combo set to index 0 under FlagCombo.
            .Out.PreView()
            .Option.ViewZoom = XLSX_ZOOMMODE.XLSX_ZOOMMODE_BEST
            FlagCombo = True
            cbxZoom.SelectedIndex = 0
            FlagCombo = False
        End With
        Me.Activate()
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub btnプリンタ設定_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnプリンタ設定.Click
        Dim lngQuality As Integer
        Dim lngRetQuality As Integer
        Dim flagResult As Boolean
        Dim OldPrinterName As String

        With XlsxReport1
            ' Copies come from cPrintSet before the settings call; a False result ends the click
            ' with nothing changed.
            OldPrinterName = PrinterDeviceName
            .Printer.Copies = cPrintSet.emCopies
            flagResult = .Option.SetPrinter(True, PrinterDeviceName)
            If flagResult = False Then Exit Sub
            System.Windows.Forms.Application.DoEvents()
            ' The name is read back from the control because it may change during the settings
            ' call, and the combo is updated under FlagCombo.
            PrinterDeviceName = .Printer.PrinterName
            FlagCombo = True
            ComboPrinter.Text = PrinterDeviceName
            FlagCombo = False
            ' Only when the printer changed to one IsAdobePDFPrinter accepts, a paper printer is
            ' known and the current quality equals that printer's default is the stored quality
            ' re-applied, by switching to the paper printer and back.
            If OldPrinterName <> PrinterDeviceName Then
                If IsAdobePDFPrinter(PrinterDeviceName) = True Then
                    If m_PaperPrinterName <> String.Empty Then
                        lngQuality = GetDefaultPrintQuality(Me.Handle.ToInt32, PrinterDeviceName)
                        If lngQuality > 0 And lngQuality = CInt(.Printer.PrintQuality) Then
                            lngRetQuality = GetPrintQuality(Me.Handle.ToInt32, PrinterDeviceName, cPrintSet)
                            If lngRetQuality > 0 Then
                                flagResult = .Option.SetPrinter(False, m_PaperPrinterName)
                                flagResult = .Option.SetPrinter(False, PrinterDeviceName)
                                .Printer.PrintQuality = CType(lngRetQuality, XLSX_PRINTQUALITY)
                            End If
                        End If
                    End If

                End If
            End If
            ' Colour mode, duplex and quality are copied from the control into cPrintSet and
            ' stored per printer name.
            cPrintSet.emColorMode = .Printer.ColorMode
            cPrintSet.emDuplex = .Printer.Duplex
            cPrintSet.emPrinterQuality = .Printer.PrintQuality
            SetPrintQualityToArray(PrinterDeviceName, cPrintSet)
            .Option.ViewZoom = XLSX_ZOOMMODE.XLSX_ZOOMMODE_BEST
        End With


    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub XlsxReport1_Progress(ByVal sender As System.Object, ByVal e As AxXlsxReport._XlsReportEvents_ProgressEvent) Handles XlsxReport1.Progress
        ' Only page progress is shown. m_FlagBreak sets bStop to stop the run. A count outside the
        ' bar's Minimum to Maximum range makes the Value assignment throw. Each Refresh repaints
        ' at once so the bar moves while the job runs.
        If e.pgType <> XLSX_PROGRESS.XLSX_PROGRESS_PAGE Then Exit Sub
        If m_FlagBreak Then
            e.bStop = True
            Return
        End If

        With frmProgressBar
            .ProgressBar1.Value = e.nCount
            .ProgressBar1.Refresh()
            .Label1.Text = e.nCount.ToString & "/" & e.nTotal.ToString
            .Label1.Refresh()
        End With

    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub XlsReport1_Progress(ByVal sender As Object, ByVal e As AxReport._XlsReportEvents_ProgressEvent) Handles XlsReport1.Progress
        ' Same steps for XlsReport1, whose event reports through Report.ENUM_PROGRESS.PG_PAGE and
        ' the count and total fields.
        If e.pgType <> Report.ENUM_PROGRESS.PG_PAGE Then Exit Sub
        If m_FlagBreak Then
            e.bStop = True
            Return
        End If

        With frmProgressBar
            .ProgressBar1.Value = e.count
            .ProgressBar1.Refresh()
            .Label1.Text = e.count.ToString & "/" & e.total.ToString
            .Label1.Refresh()
        End With

    End Sub

    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub frmPreview_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Keeps FlagPrintPreviewFormShown equal to visibility, so every Hide also clears it.
        FlagPrintPreviewFormShown = Me.Visible
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub txtPageNum_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPageNum.KeyPress
        Select Case e.KeyChar
            ' On Enter the leading number is read with Val and kept within 1 and
            ' XlsxReport1.Page.TotalCount, and the box is rewritten as "page/emTotalPageNum".
            ' Examples: "7/10" reads 7 because Val stops at "/"; "0" becomes 1; "99" with 10 pages
            ' becomes 10.
            Case ControlChars.Cr
                Dim page As Integer = CInt(Val(CType(sender, ToolStripTextBox).Text))
                If page < 1 Then page = 1
                If page > XlsxReport1.Page.TotalCount Then
                    page = XlsxReport1.Page.TotalCount
                End If
                CType(sender, ToolStripTextBox).Text = page.ToString & "/" & emTotalPageNum.ToString
                XlsxReport1.Option.ViewPage = page
                e.Handled = True
            ' Backspace and digits reach the text box unchanged.
            Case ControlChars.Back, "0"c To "9"c
            Case "`"c To "i"c
                ' For these characters the selection length is cleared and the character is
                ' dropped.
                CType(sender, ToolStripTextBox).SelectionLength = 0
                e.Handled = True
            Case Else
                e.Handled = True
        End Select
    End Sub
    '-----------------------------------------------------------------------------------------------------------------------------
    Private Sub txtPageNum_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtPageNum.MouseDown
        ' Selecting all on click lets typing replace the whole "page/total" text.
        With CType(sender, ToolStripTextBox)
            .SelectAll()
            .Select()
        End With
    End Sub
    '-----------------------------------------------------------------------------------------------------------------------------
End Class
