' Builds and tears down the album form's dynamic controls: the thumbnail column inside
' PanelSlideBar, the centred slide view, the page panels and stripes, and the page-number labels
' and text boxes. Each Create routine adds a new control to its container and wires handlers, and
' each Dispose routine detaches those handlers, disposes the control and sets the field to
' Nothing, so the pairs can be run again on a rebuild. Thumbnail visibility is worked out from
' m_PageNumL, m_TotalpageNum, m_PicPageViewRow and LayoutType. The drop-target index
' m_PicPageViewDropTargetPicNum is reset to -1 by refresh, drag-leave and slide-bar drag-over. A
' mouse press on a page panel records whether it fell in the margin (FlagYohakuClick), and the
' Click that follows reads that flag to turn pages.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class frmAlbum
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Rebuilds the thumbnail column. It disposes the old boxes first. When both the slide-bar flag
    ''' and the page-view flag are set, it sizes the boxes with CalcPageViewWidthHeight and stacks
    ''' m_PicPageViewRow of them under PanelPageView with a LineSpace gap. If either flag is off, it
    ''' only repaints PicSlideBar when that exists.
    ''' </summary>
    Public Sub CreatePicPageView_Arrange()
        Const LineSpace As Integer = 10
        Dim i As Integer
        Dim PageViewPicWidth As Integer
        Dim PageViewPicHeight As Integer
        '
        Call DisposePicPageView()
        '
        If m_FlagPageSlideBarShow And m_FlagPageViewShow Then
            Call CalcPageViewWidthHeight(PageViewPicWidth, PageViewPicHeight)
            '
            Dim LocateLeft As Integer
            Dim LocateTop As Integer
            ' Horizontal centring with 25 pixels taken off the panel width before halving.
            ' Example: width 200 and thumbnail width 125 give (200-25-125)/2 = 25. CInt rounds the
            ' Double result to the nearest even integer on a tie.
            LocateLeft = CInt((PanelSlideBar.ClientRectangle.Width - 25 - PageViewPicWidth) / 2)
            ' Vertical centring of the whole stack in the space below PanelPageView. Example:
            ' panel height 600, PanelPageView height 40, thumbnail height 100 and 3 rows give
            ' (600-40-300-2*10)/2 = 120.
            LocateTop = CInt((PanelSlideBar.ClientRectangle.Height - PanelPageView.Height - PageViewPicHeight * m_PicPageViewRow - LineSpace * (m_PicPageViewRow - 1)) / 2)
            '
            For i = 0 To m_PicPageViewRow - 1
                PicPageView(i) = New PictureBox
                With PicPageView(i)
                    .Visible = False
                    .AllowDrop = True
                    .BorderStyle = BorderStyle.None
                    .BackColor = Color.Gray
                    PanelSlideBar.Controls.Add(PicPageView(i))
                    ' The slot index kept in Tag is read back by the Paint, DragDrop and DragLeave
                    ' handlers to know which slot raised the event.
                    .Tag = i
                    ' Top is the bottom of PanelPageView, plus the centring offset, plus i steps
                    ' of height+LineSpace. With the numbers above, slot 2 sits at
                    ' PanelPageView.Top+40+120+220.
                    .SetBounds(LocateLeft, PanelPageView.Top + PanelPageView.Height + LocateTop + i * (PageViewPicHeight + LineSpace), PageViewPicWidth, PageViewPicHeight)
                End With
                AddHandler PicPageView(i).Paint, AddressOf PicPageView_Paint
                AddHandler PicPageView(i).Click, AddressOf PicPageView_Click
                AddHandler PicPageView(i).MouseDown, AddressOf PicPageView_MouseDown
                AddHandler PicPageView(i).DragEnter, AddressOf PicPageView_DragDrop
                AddHandler PicPageView(i).DragLeave, AddressOf PicPagewView_DragLeave
                AddHandler PicPageView(i).DragOver, AddressOf PicPageView_DragOver
                AddHandler PicPageView(i).DragDrop, AddressOf PicPageView_DragDrop
                AddHandler PicPageView(i).MouseWheel, AddressOf PicPageView_MouseWheel
            Next i
            '
            For i = m_PicPageViewRow To GetUbound(PicPageView, 0)
                PicPageView(i) = New PictureBox
                With PicPageView(i)
                    .Visible = False
                    AddHandler PicPageView(i).Paint, AddressOf PicPageView_Paint
                    AddHandler PicPageView(i).Click, AddressOf PicPageView_Click
                    AddHandler PicPageView(i).MouseDown, AddressOf PicPageView_MouseDown
                    AddHandler PicPageView(i).DragEnter, AddressOf PicPageView_DragDrop
                    AddHandler PicPageView(i).DragLeave, AddressOf PicPagewView_DragLeave
                    AddHandler PicPageView(i).DragOver, AddressOf PicPageView_DragOver
                    AddHandler PicPageView(i).DragDrop, AddressOf PicPageView_DragDrop
                    AddHandler PicPageView(i).MouseWheel, AddressOf PicPageView_MouseWheel
                End With
            Next i
            '
            Call PicPageViewVisibleChange()
            '
        ElseIf Not PicSlideBar Is Nothing Then
            PicSlideBar.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Reads the slot index, then returns at once when the drag carries no effect or when no drop
    ''' target is recorded (-1).
    ''' </summary>
    Private Sub PicPageView_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        '
        Dim TagNum As Integer
        '
        TagNum = CInt(CType(sender, PictureBox).Tag)
        '
        If e.Effect = DragDropEffects.None Then Exit Sub
        If m_PicPageViewDropTargetPicNum = -1 Then Exit Sub
        '
    End Sub
    ''' <summary>
    ''' Clears the recorded drop target before repainting each existing thumbnail, so every Paint
    ''' runs with the target at -1. The Nothing check covers slots emptied by DisposePageSlideBar.
    ''' </summary>
    Private Sub PicPageViewRefresh()
        Dim i As Integer
        m_PicPageViewDropTargetPicNum = -1
        For i = 0 To GetUbound(PicPageView, 0)
            If Not PicPageView(i) Is Nothing Then
                PicPageView(i).Refresh()
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Clears the drop target and repaints only the box the drag left, so that box redraws with no
    ''' target recorded.
    ''' </summary>
    Private Sub PicPagewView_DragLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim TagNum As Integer
        '
        TagNum = CInt(CType(sender, PictureBox).Tag)
        '
        m_PicPageViewDropTargetPicNum = -1

        CType(sender, PictureBox).Refresh()

    End Sub
    Private Sub PicPageView_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        '
        Dim TagNum As Integer
        Dim sp As Point
        '
        TagNum = CInt(CType(sender, PictureBox).Tag)
        sp = New Point(e.X, e.Y)
        '
    End Sub
    ''' <summary>
    ''' A drag over the slide bar's own surface is refused and any recorded target is cleared.
    ''' </summary>
    Private Sub PicSlideBar_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        e.Effect = DragDropEffects.None
        m_PicPageViewDropTargetPicNum = -1
    End Sub
    ''' <summary>
    ''' Painting is handed to DrawPicPageView with the box, its Graphics and the slot index from
    ''' Tag.
    ''' </summary>
    Private Sub PicPageView_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim TagNum As Integer
        TagNum = CInt(CType(sender, PictureBox).Tag)
        DrawPicPageView(CType(sender, PictureBox), e.Graphics, TagNum)
    End Sub
    ''' <summary>
    ''' Haba is half the row count with integer division, so the current page m_PageNumL lands in
    ''' the middle slot. Each branch works out the page shown in slot i and shows the box only when
    ''' that page lies in range. It then brings the box to the front and repaints it. The slide bar
    ''' is repainted last.
    ''' </summary>
    Public Sub PicPageViewVisibleChange()
        Dim i As Integer
        Dim Haba As Integer
        '
        Haba = m_PicPageViewRow \ 2
        '
        If LayoutType = LayoutPage.SinglePage Then
            For i = 0 To GetUbound(PicPageView, 0)
                If Not PicPageView(i) Is Nothing Then
                    ' Single-page layout, one page per slot: page = m_PageNumL-Haba+i, shown when
                    ' 1 <= page <= m_TotalpageNum. Example: 5 rows, m_PageNumL 2 and total 10 give
                    ' Haba 2 and pages 0..4, so slot 0 is hidden and slots 1 to 4 are shown.
                    PicPageView(i).Visible = (m_TotalpageNum >= (m_PageNumL - Haba + i) And (m_PageNumL - Haba + i) > 0)
                    PicPageView(i).BringToFront()
                    PicPageView(i).Refresh()
                End If
            Next i
        ElseIf LayoutType = LayoutPage.Single_DoublePage Then
            For i = 0 To GetUbound(PicPageView, 0)
                If Not PicPageView(i) Is Nothing Then
                    ' Single_DoublePage layout, two pages per slot: page = m_PageNumL-2*Haba+2*i,
                    ' which must be above 0. Example: 3 rows and m_PageNumL 5 give pages 3, 5 and
                    ' 7.
                    PicPageView(i).Visible = (m_TotalpageNum >= (m_PageNumL - Haba * 2 + i * 2) And (m_PageNumL - Haba * 2 + i * 2) > 0)
                    PicPageView(i).BringToFront()
                    PicPageView(i).Refresh()
                End If
            Next i
        Else
            For i = 0 To GetUbound(PicPageView, 0)
                If Not PicPageView(i) Is Nothing Then
                    ' The other layout uses the same two-page step but accepts page 0. Example: 3
                    ' rows and m_PageNumL 0 give -2, 0 and 2, so slot 0 is hidden and slots 1 and
                    ' 2 are shown when the total is at least 2.
                    PicPageView(i).Visible = (m_TotalpageNum >= (m_PageNumL - Haba * 2 + i * 2) And (m_PageNumL - Haba * 2 + i * 2) >= 0)
                    PicPageView(i).BringToFront()
                    PicPageView(i).Refresh()
                End If
            Next i
        End If
        If Not PicSlideBar Is Nothing Then
            PicSlideBar.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Any click on the slide view closes it.
    ''' </summary>
    Private Sub PicSlideView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call DisposePicSlideView()
    End Sub
    ' スライドビュー（ページの縮小図を cAlbumPageSlideLayout が描く）をページ表示欄の中央に作る
    Private Sub CreatePicSlideView()
        ' Removes any earlier slide view first, so at most one exists.
        Call DisposePicSlideView()
        PicSlideView = New PictureBox
        With PicSlideView
            .Visible = False
            .BackColor = Color.Gray
            .BorderStyle = BorderStyle.None
            BackPanel3.Controls.Add(PicSlideView)
            ' The view fills the middle three fifths of BackPanel3, with one fifth of margin on
            ' each side. A 500x400 client area gives bounds (100, 80, 300, 240).
            .SetBounds(BackPanel3.ClientSize.Width \ 5, BackPanel3.ClientSize.Height \ 5, BackPanel3.ClientSize.Width * 3 \ 5, BackPanel3.ClientSize.Height * 3 \ 5)
            .BringToFront()
            .Visible = True
        End With
        AddHandler PicSlideView.Click, AddressOf PicSlideView_Click
        AddHandler PicSlideView.Paint, AddressOf PicSlideView_Paint
    End Sub
    ''' <summary>
    ''' Hides and repaints the view before detaching its handlers and disposing it.
    ''' </summary>
    Private Sub DisposePicSlideView()
        If Not PicSlideView Is Nothing Then
            PicSlideView.Visible = False
            PicSlideView.Refresh()
            RemoveHandler PicSlideView.Click, AddressOf PicSlideView_Click
            RemoveHandler PicSlideView.Paint, AddressOf PicSlideView_Paint
            PicSlideView.Dispose()
            PicSlideView = Nothing
        End If
        ' DeletehViewBitmap runs even when no slide view exists.
        Call DeletehViewBitmap()
    End Sub
    ''' <summary>
    ''' Tears down every slide-bar control that exists, detaching its handlers before Dispose and
    ''' setting its field to Nothing. Each step checks for Nothing first, so calling this twice does
    ''' no harm.
    ''' </summary>
    Public Sub DisposePageSlideBar()
        If Not PanelSlideBar Is Nothing Then
            PanelSlideBar.Dispose()
            PanelSlideBar = Nothing
        End If
        If Not PanelPageView Is Nothing Then
            RemoveHandler PanelPageView.Paint, AddressOf PanelPageView_Paint
            PanelPageView.Dispose()
            PanelPageView = Nothing
        End If
        If Not btnPageView Is Nothing Then
            RemoveHandler btnPageView.Click, AddressOf btnPageView_Click
            btnPageView.Dispose()
            btnPageView = Nothing
        End If
        If Not LabelPicPageViewRow Is Nothing Then
            LabelPicPageViewRow.Dispose()
            LabelPicPageViewRow = Nothing
        End If
        If Not ComboPicPageViewRow Is Nothing Then
            RemoveHandler ComboPicPageViewRow.SelectedIndexChanged, AddressOf ComboPicPageViewRow_SelectedIndexChanged
            ComboPicPageViewRow.Dispose()
            ComboPicPageViewRow = Nothing
        End If
        Dim i As Integer
        ' This loop also reaches the hidden, unparented slots past m_PicPageViewRow and sets every
        ' slot back to Nothing.
        For i = 0 To GetUbound(PicPageView, 0)
            If Not PicPageView(i) Is Nothing Then
                RemoveHandler PicPageView(i).Paint, AddressOf PicPageView_Paint
                PicPageView(i).Dispose()
                PicPageView(i) = Nothing
            End If
        Next i
        If Not PicSlideBar Is Nothing Then
            RemoveHandler PicSlideBar.MouseMove, AddressOf PicSlideBar_MouseMove
            RemoveHandler PicSlideBar.MouseUp, AddressOf PicSlideBar_MouseUp
            RemoveHandler PicSlideBar.MouseWheel, AddressOf PicSlideBar_MouseWheel
            RemoveHandler PicSlideBar.Paint, AddressOf PicSlideBar_Paint
            RemoveHandler PicSlideBar.DragOver, AddressOf PicSlideBar_DragOver
            PicSlideBar.Dispose()
            PicSlideBar = Nothing
        End If
        If Not PanelFirstPageButton Is Nothing Then
            RemoveHandler PanelFirstPageButton.Click, AddressOf PanelFirstPageButton_Click
            PanelFirstPageButton.Dispose()
            PanelFirstPageButton = Nothing
        End If
        If Not PanelLastPageButton Is Nothing Then
            RemoveHandler PanelLastPageButton.Click, AddressOf PanelLastPageButton_Click
            PanelLastPageButton.Dispose()
            PanelLastPageButton = Nothing
        End If
        If Not PanelSlideButton Is Nothing Then
            RemoveHandler PanelSlideButton.Click, AddressOf PanelSlideButton_Click
            RemoveHandler PanelSlideButton.MouseDown, AddressOf PanelSlideButton_MouseDown
            RemoveHandler PanelSlideButton.MouseMove, AddressOf PanelSlideButton_MouseMove
            RemoveHandler PanelSlideButton.MouseUp, AddressOf PanelSlideButton_MouseUp
            PanelSlideButton.Dispose()
            PanelSlideButton = Nothing
        End If
        ' Clearing this flag marks the slide bar as no longer set up.
        FlagPanelSlideBarSetted = False
    End Sub
    ''' <summary>
    ''' Enter parses the text and clamps it to 1..m_TotalpageNum before PanelPageMove. Example: with
    ''' 12 pages, 40 becomes 12 and 0 becomes 1. Text that doesn't parse is swallowed and no move
    ''' happens. Setting Handled stops the Enter from being inserted into the multiline box.
    ''' </summary>
    Private Sub txtLeftPageNum_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim tmpnum As Integer
        Select Case e.KeyChar
            Case Chr(13)       'Enterキー
                If Not Integer.TryParse(CType(sender, TextBox).Text, tmpnum) Then
                    e.Handled = True
                    Exit Sub
                End If
                If tmpnum < 1 Then
                    tmpnum = 1
                End If
                If tmpnum > m_TotalpageNum Then
                    tmpnum = m_TotalpageNum
                End If
                Call Me.PanelPageMove(tmpnum)
                e.Handled = True
            ' Backspace, digits and the listed ranges are left unhandled, so the TextBox inserts
            ' them. Any other character is discarded.
            Case Chr(8), "0" To "9", "`" To "i", "`" To "i"
            Case Else       '他のキー
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Needs LabelPageNum(0) and txtLeftPageNum, plus LabelPageNum(1) and txtRightPageNum unless
    ''' the layout is single-page. If any is missing, it returns without changes. Label widths come
    ''' from measuring a string with ts copies of '1'. The label text keeps ts blanks before
    ''' "/total", and the page number itself goes into the text box.
    ''' </summary>
    Public Sub LabelPageNumShow(ByVal tmpPageNum As Integer, ByVal tmpTotalpageNum As Integer)
        If LabelPageNum(0) Is Nothing Then Exit Sub
        If txtLeftPageNum Is Nothing Then Exit Sub
        If Not LayoutType = LayoutPage.SinglePage Then
            If LabelPageNum(1) Is Nothing Then Exit Sub
            If txtRightPageNum Is Nothing Then Exit Sub
        End If
        ' Any exception in this block is discarded by the empty Catch.
        Try
            Dim ts As Integer
            ts = GetSpaceNum()
            ' A space count of 0 ends the update before anything is measured or changed.
            If ts = 0 Then Exit Sub
            Dim fn As String
            Dim fs As Single
            fn = LabelPageNum(0).Font.Name
            fs = LabelPageNum(0).Font.Size
            Dim tf As New Font(fn, fs, FontStyle.Regular)
            Dim g As System.Drawing.Graphics = LabelPageNum(0).CreateGraphics()
            Dim sizef As SizeF
            ' Example: ts 3 and total 120 measure "〈 111/120 〉". The label width is that measured
            ' width cast to an integer.
            sizef = g.MeasureString("〈 " & New String("1", ts) & "/" & tmpTotalpageNum.ToString & " 〉", tf)
            ' The left controls are updated only for a page in 1..m_TotalpageNum. A page of 0
            ' leaves them as they were.
            If tmpPageNum >= 1 And tmpPageNum <= m_TotalpageNum Then
                LabelPageNum(0).Width = CInt(sizef.Width)
                LabelPageNum(0).Text = "〈 " & New String(" ", ts) & "/" & tmpTotalpageNum.ToString & " 〉"
                LabelPageNum(0).Visible = True
                LabelPageNum(0).Refresh()
                txtLeftPageNum.Text = tmpPageNum.ToString
                txtLeftPageNum.Visible = True
                txtLeftPageNum.Refresh()
            End If
            If LayoutType = LayoutPage.DoublePage Or _
                LayoutType = LayoutPage.Single_DoublePage Then
                ' The right side always shows tmpPageNum+1, in both two-page layouts. Example:
                ' tmpPageNum 0 with 5 pages skips the left side but shows 1 on the right.
                If tmpPageNum + 1 >= 1 And tmpPageNum + 1 <= m_TotalpageNum Then
                    LabelPageNum(1).Width = CInt(sizef.Width)
                    LabelPageNum(1).Text = "〈 " & New String(" ", ts) & "/" & tmpTotalpageNum.ToString & " 〉"
                    LabelPageNum(1).Visible = True
                    LabelPageNum(1).Refresh()
                    txtRightPageNum.Text = (tmpPageNum + 1).ToString
                    txtRightPageNum.Visible = True
                    txtRightPageNum.Refresh()
                End If
            End If
            ' The slide button is set only after the labels and text boxes carry the new numbers.
            Call SetPageSlideButton()
            tf.Dispose()
            g.Dispose()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Same handling as the left box: Enter parses, clamps to 1..m_TotalpageNum and moves to that
    ''' page number.
    ''' </summary>
    Private Sub txtRightPageNum_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim tmpnum As Integer
        Select Case e.KeyChar
            Case Chr(13)       'Enterキー
                If Not Integer.TryParse(CType(sender, TextBox).Text, tmpnum) Then
                    e.Handled = True
                    Exit Sub
                End If
                If tmpnum < 1 Then
                    tmpnum = 1
                End If
                If tmpnum > m_TotalpageNum Then
                    tmpnum = m_TotalpageNum
                End If
                Call Me.PanelPageMove(tmpnum)
                e.Handled = True
            Case Chr(8), "0" To "9", "`" To "i"
            Case Else       '他のキー
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Resetting Tag to False makes the next mouse press in this box select all its text.
    ''' </summary>
    Private Sub txtLeftPageNum_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CType(sender, TextBox).Tag = False
    End Sub
    Private Sub txtRightPageNum_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CType(sender, TextBox).Tag = False
    End Sub
    ''' <summary>
    ''' Tag starts as Nothing, and CBool(Nothing) is False, so the first press selects all. Tag is
    ''' then set True, so later presses place the caret normally until focus is lost.
    ''' </summary>
    Private Sub txtLeftPageNum_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not CBool(CType(sender, TextBox).Tag) Then
            CType(sender, TextBox).SelectAll()
            CType(sender, TextBox).Tag = True
        End If
    End Sub
    Private Sub txtRightPageNum_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not CBool(CType(sender, TextBox).Tag) Then
            CType(sender, TextBox).SelectAll()
            CType(sender, TextBox).Tag = True
        End If
    End Sub
    ''' <summary>
    ''' Each box is created only when its field is Nothing, so repeated calls keep the existing
    ''' boxes and don't add handlers twice. Both start hidden until LabelPageNumShow shows them.
    ''' </summary>
    Public Sub CreateTextPageNum()
        '
        If txtLeftPageNum Is Nothing Then
            txtLeftPageNum = New System.Windows.Forms.TextBox
            With txtLeftPageNum
                .BorderStyle = BorderStyle.Fixed3D
                .ShortcutsEnabled = False
                .Visible = False
                .BackColor = System.Drawing.SystemColors.Window
                .ForeColor = System.Drawing.SystemColors.WindowText
                .TextAlign = HorizontalAlignment.Right
                .Text = String.Empty
                .Multiline = True
                .Size = New System.Drawing.Size(32, 17)
                PageBackPanel.Controls.Add(txtLeftPageNum)
                .BringToFront()
            End With
            AddHandler txtLeftPageNum.KeyPress, AddressOf txtLeftPageNum_KeyPress
            AddHandler txtLeftPageNum.LostFocus, AddressOf txtLeftPageNum_LostFocus
            AddHandler txtLeftPageNum.MouseDown, AddressOf txtLeftPageNum_MouseDown
        End If
        '
        If txtRightPageNum Is Nothing Then
            txtRightPageNum = New System.Windows.Forms.TextBox
            With txtRightPageNum
                .BorderStyle = BorderStyle.Fixed3D
                .ShortcutsEnabled = False
                .Visible = False
                .BackColor = System.Drawing.SystemColors.Window
                .ForeColor = System.Drawing.SystemColors.WindowText
                .TextAlign = HorizontalAlignment.Right
                .Text = String.Empty
                .Multiline = True
                .Size = New System.Drawing.Size(32, 17)
                PageBackPanel.Controls.Add(txtRightPageNum)
                .BringToFront()
            End With
            AddHandler txtRightPageNum.KeyPress, AddressOf txtRightPageNum_KeyPress
            AddHandler txtRightPageNum.LostFocus, AddressOf txtRightPageNum_LostFocus
            AddHandler txtRightPageNum.MouseDown, AddressOf txtRightPageNum_MouseDown
        End If
        '
    End Sub
    ''' <summary>
    ''' Detaches the same three handlers CreateTextPageNum attached before disposing each box.
    ''' </summary>
    Public Sub DisposeTextPageNum()
        '
        If Not txtLeftPageNum Is Nothing Then
            RemoveHandler txtLeftPageNum.KeyPress, AddressOf txtLeftPageNum_KeyPress
            RemoveHandler txtLeftPageNum.LostFocus, AddressOf txtLeftPageNum_LostFocus
            RemoveHandler txtLeftPageNum.MouseDown, AddressOf txtLeftPageNum_MouseDown
            txtLeftPageNum.Dispose()
            txtLeftPageNum = Nothing
        End If
        '
        If Not txtRightPageNum Is Nothing Then
            RemoveHandler txtRightPageNum.KeyPress, AddressOf txtRightPageNum_KeyPress
            RemoveHandler txtRightPageNum.LostFocus, AddressOf txtRightPageNum_LostFocus
            RemoveHandler txtRightPageNum.MouseDown, AddressOf txtRightPageNum_MouseDown
            txtRightPageNum.Dispose()
            txtRightPageNum = Nothing
        End If
        '
    End Sub
    ''' <summary>
    ''' An occupied slot within the array bound is disposed first, so no old panel or handler set is
    ''' left behind. Tag carries the slot index: the Click handler treats 0 as the left panel (page
    ''' backward) and 1 as the right panel (page forward).
    ''' </summary>
    Public Sub CreatePagePanel(ByVal i As Integer)
        If i <= GetUbound(PagePanel, 0) Then
            If Not PagePanel(i) Is Nothing Then
                DisposePagePanel(i)
            End If
        End If
        PagePanel(i) = New PanelEx
        With PagePanel(i)
            .Visible = False
            .AllowDrop = True
            .Tag = i
            .BackColor = Color.Silver
            .BorderStyle = BorderStyle.None
            PageBackPanel.Controls.Add(PagePanel(i))
            .BringToFront()
        End With

        AddHandler PagePanel(i).MouseDown, AddressOf PagePanel_MouseDown
        AddHandler PagePanel(i).MouseMove, AddressOf PagePanel_MouseMove
        AddHandler PagePanel(i).MouseUp, AddressOf PagePanel_MouseUp
        AddHandler PagePanel(i).DragDrop, AddressOf PagePanel_DragDrop
        AddHandler PagePanel(i).DragEnter, AddressOf PagePanel_DragEnter
        AddHandler PagePanel(i).DragLeave, AddressOf PagePanel_DragLeave
        AddHandler PagePanel(i).DragOver, AddressOf PagePanel_DragOver
        AddHandler PagePanel(i).Click, AddressOf PagePanel_Click
        AddHandler PagePanel(i).Paint, AddressOf PagePanel_Paint
        AddHandler PagePanel(i).MouseWheel, AddressOf PagePanel_MouseWheel
    End Sub

    ''' <summary>
    ''' Does nothing for an empty slot. Otherwise it detaches all ten handlers attached in
    ''' CreatePagePanel, then disposes the panel and clears the slot.
    ''' </summary>
    Public Sub DisposePagePanel(ByVal i As Integer)
        If PagePanel(i) Is Nothing Then Exit Sub

        RemoveHandler PagePanel(i).MouseDown, AddressOf PagePanel_MouseDown
        RemoveHandler PagePanel(i).MouseMove, AddressOf PagePanel_MouseMove
        RemoveHandler PagePanel(i).MouseUp, AddressOf PagePanel_MouseUp
        RemoveHandler PagePanel(i).DragDrop, AddressOf PagePanel_DragDrop
        RemoveHandler PagePanel(i).DragEnter, AddressOf PagePanel_DragEnter
        RemoveHandler PagePanel(i).DragLeave, AddressOf PagePanel_DragLeave
        RemoveHandler PagePanel(i).DragOver, AddressOf PagePanel_DragOver
        RemoveHandler PagePanel(i).Click, AddressOf PagePanel_Click
        RemoveHandler PagePanel(i).Paint, AddressOf PagePanel_Paint
        RemoveHandler PagePanel(i).MouseWheel, AddressOf PagePanel_MouseWheel
        '
        PagePanel(i).Dispose()
        PagePanel(i) = Nothing
        '
    End Sub
    ''' <summary>
    ''' Each label is created only if missing. The fixed 100x15 size is a starting value, since
    ''' LabelPageNumShow later sets the width from the measured text.
    ''' </summary>
    Public Sub CreateLabelPageNum()
        '
        If LabelPageNum(0) Is Nothing Then
            LabelPageNum(0) = New System.Windows.Forms.Label()
            Me.PageBackPanel.Controls.Add(LabelPageNum(0))
            With LabelPageNum(0)
                .ForeColor = System.Drawing.Color.White
                .AutoSize = False
                .Size = New System.Drawing.Size(100, 15)
                ' The background colour is copied from PageBackPanel when the label is created. A
                ' later change to the panel's colour doesn't reach the label.
                .BackColor = PageBackPanel.BackColor
                .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            End With
        End If
        '
        If LabelPageNum(1) Is Nothing Then
            LabelPageNum(1) = New System.Windows.Forms.Label()
            Me.PageBackPanel.Controls.Add(LabelPageNum(1))
            With LabelPageNum(1)
                .ForeColor = System.Drawing.Color.White
                .AutoSize = False
                .Size = New System.Drawing.Size(100, 15)
                .BackColor = PageBackPanel.BackColor
                .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            End With
        End If
        '
    End Sub
    ''' <summary>
    ''' Clears both label slots, so CreateLabelPageNum will build new ones.
    ''' </summary>
    Public Sub DisposeLabelPageNum()
        '
        If Not LabelPageNum(0) Is Nothing Then
            LabelPageNum(0).Dispose()
            LabelPageNum(0) = Nothing
        End If
        '
        If Not LabelPageNum(1) Is Nothing Then
            LabelPageNum(1).Dispose()
            LabelPageNum(1) = Nothing
        End If
        '
    End Sub
    ''' <summary>
    ''' Same replace-then-create pattern as CreatePagePanel. Tag holds the stripe's index.
    ''' </summary>
    Public Sub CreatePageStripe(ByVal i As Integer)
        If i <= GetUbound(PageStripe, 0) Then
            If Not PageStripe(i) Is Nothing Then
                DisposePageStripe(i)
            End If
        End If
        PageStripe(i) = New PictureBox
        With PageStripe(i)
            .Visible = False
            .Tag = i
            .BackColor = Color.White
            .BorderStyle = BorderStyle.None
            PageBackPanel.Controls.Add(PageStripe(i))
            .BringToFront()
        End With
        AddHandler PageStripe(i).Click, AddressOf PageStripe_Click
        AddHandler PageStripe(i).MouseMove, AddressOf PageStripe_MouseMove
    End Sub
    ''' <summary>
    ''' Does nothing for an empty slot. Otherwise it detaches the Click and MouseMove handlers
    ''' before disposing.
    ''' </summary>
    Public Sub DisposePageStripe(ByVal i As Integer)
        If PageStripe(i) Is Nothing Then Exit Sub
        RemoveHandler PageStripe(i).Click, AddressOf PageStripe_Click
        RemoveHandler PageStripe(i).MouseMove, AddressOf PageStripe_MouseMove
        PageStripe(i).Dispose()
        PageStripe(i) = Nothing
    End Sub
    '''<summary>ページパネルがクリックされた時</summary>
    Private Sub PagePanel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Ignored while m_FlagPrePrint is set. Otherwise the panel takes focus. Pages turn only in
        ' a two-page layout, and only when the MouseDown just before found the press in the
        ' margin. Panel 0 then goes backward and panel 1 forward.
        Dim TagNum As Integer
        TagNum = CInt(CType(sender, PanelEx).Tag)
        If m_FlagPrePrint Then Exit Sub
        PagePanel(TagNum).Select()
        If LayoutType = LayoutPage.SinglePage Then Exit Sub
        If FlagYohakuClick = False Then Exit Sub

        Select Case TagNum
            Case 0
                Call Me.PageBackward()
            Case 1
                Call Me.PageForward()
        End Select

    End Sub
    ''' <summary>
    ''' WinForms raises MouseDown before Click, so this handler decides FlagYohakuClick for the
    ''' Click that follows. For a left press it builds the image rectangle inside the paper margins:
    ''' millimetres times CMillToPixelX/Y times PageScale. It sets the flag when the point falls
    ''' outside that rectangle.
    ''' </summary>
    Private Sub PagePanel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim b As MouseButtons
        Dim px As Single
        Dim py As Single
        Dim TagNum As Integer
        Dim LeftPageNum As Integer
        Dim RightPageNum As Integer
        Dim Kosu As Integer
        Dim ModKeys As Keys

        'マウスがクリックされたボタン(ボタンの種類)...b
        'ボタンのX座標...px
        'ボタンのY座標...py
        px = e.X
        py = e.Y
        b = e.Button
        ModKeys = Control.ModifierKeys

        TagNum = CInt(CType(sender, PanelEx).Tag)

        Kosu = GetKosu(m_PageNumL)
        If LayoutType = LayoutPage.SinglePage Then
            LeftPageNum = m_PageNumL
            RightPageNum = 0
        Else
            If m_PageNumL = 0 Then
                LeftPageNum = 1
                RightPageNum = Kosu
            Else
                LeftPageNum = m_PageNumL
                RightPageNum = 0
            End If
        End If
        '
        FlagYohakuClick = False

        Call cAlbum1.PagePanelRefresh()

        If b = System.Windows.Forms.MouseButtons.Right Then

        ElseIf b = System.Windows.Forms.MouseButtons.Left Then

            Dim sf As Single
            Dim PaperNum As Integer
            Dim nPageFlagTY As Integer
            Dim Rimage As System.Drawing.Rectangle
            Dim dRmargin As Single
            Dim dLmargin As Single
            Dim dUmargin As Single
            Dim dDmargin As Single
            Dim pWidth As Single
            Dim pHeight As Single
            '
            PaperNum = m_FlagSelectedPaper
            sf = PageScale
            '
            If TagNum = 0 Then
                ' On the left panel, GetFlagTY for the page chooses the margins. A result of 0
                ' keeps the paper's own margins, and any other value swaps left/right and
                ' top/bottom. The right panel always swaps left/right and keeps top/bottom.
                nPageFlagTY = GetFlagTY(m_PageNumL + TagNum)
                If nPageFlagTY = 0 Then
                    ' Example: if CMillToPixelX were 4 and PageScale 0.5, a 10 mm margin would
                    ' become 20 pixels.
                    dRmargin = Rmargin(PaperNum) * CMillToPixelX * sf
                    dLmargin = Lmargin(PaperNum) * CMillToPixelX * sf
                    dUmargin = Umargin(PaperNum) * CMillToPixelY * sf
                    dDmargin = Dmargin(PaperNum) * CMillToPixelY * sf
                Else
                    dRmargin = Lmargin(PaperNum) * CMillToPixelX * sf
                    dLmargin = Rmargin(PaperNum) * CMillToPixelX * sf
                    dUmargin = Dmargin(PaperNum) * CMillToPixelY * sf
                    dDmargin = Umargin(PaperNum) * CMillToPixelY * sf
                End If
            Else
                dRmargin = Lmargin(PaperNum) * CMillToPixelX * sf
                dLmargin = Rmargin(PaperNum) * CMillToPixelX * sf
                dUmargin = Umargin(PaperNum) * CMillToPixelY * sf
                dDmargin = Dmargin(PaperNum) * CMillToPixelY * sf
            End If
            pWidth = PagePanel(TagNum).ClientRectangle.Width
            pHeight = PagePanel(TagNum).ClientRectangle.Height

            ' dRmargin is used as the rectangle's left offset. Example: a 400x600 panel with
            ' margins R 20, L 30, U 10 and D 40 gives (20, 10, 350, 550). A press at (10, 300) is
            ' outside it, so the flag becomes True.
            Rimage = New System.Drawing.Rectangle(CInt(dRmargin), CInt(dUmargin), CInt(pWidth - dRmargin - dLmargin), CInt(pHeight - dUmargin - dDmargin))
            FlagYohakuClick = Not Rimage.Contains(CInt(px), CInt(py))
        End If

    End Sub
    ''' <summary>
    ''' Presses before FlagFormShown is set are ignored, and any exception from the selection is
    ''' discarded.
    ''' </summary>
    Private Sub PageBackPanel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PageBackPanel.MouseDown
        If Not FlagFormShown Then Exit Sub
        Try
            Call PagePanelSelect()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Focuses PagePanel(0) when it is visible. Otherwise it focuses PagePanel(1) if that exists,
    ''' and it does nothing when slot 0 is empty.
    ''' </summary>
    Private Sub PagePanelSelect()
        Try
            If PagePanel(0) IsNot Nothing Then
                If PagePanel(0).Visible = True Then
                    PagePanel(0).Select()
                Else
                    If PagePanel(1) IsNot Nothing Then
                        PagePanel(1).Select()
                    End If
                End If
            End If
        Catch
        End Try
    End Sub
End Class
