' Handles the album form's page layout switching, page navigation and the side slide bar with its
' page-view controls. The current left page number and total page count live in cPublicVar and are
' shared by every paging method. Each paging method moves m_PageNumL by the step of the current
' layout and asks cPageAttribute.IsLayoutDifferent whether the old and new pages are laid out
' differently. If they are, it calls LayoutChange for a full rebuild; if not, it only shows or
' hides panels. Every paging method then ends the same way: stripe marker, picture renewal, page
' number labels, panel refresh and focus.
Option Strict Off
Option Explicit On
' 最終更新日：2017/07/31

Partial Public Class frmAlbum
    Inherits System.Windows.Forms.Form
    '******************************************************************************
    '   イベント一覧
    '******************************************************************************
    '   ８．メソッド
    '      Public Sub PageFirst()
    '      Public Sub PageLast()
    '      Public Sub PageForward()
    '      Public Sub PageBackward()
    '      Private Sub CreatePageSlideBar()
    '******************************************************************************
    '   フィールド
    '******************************************************************************
    '******************************************************************************
    '   外部アクセス用プロパティ
    '******************************************************************************
    '******************************************************************************
    '   機能：NEWlayoutに変更する（フォーマット名の変更を含む）
    '         「NEW???」→「???L」
    '******************************************************************************
    Public Sub LayoutChange(Optional ByVal CP As Boolean = True)
        ' Hides the page number boxes and labels before the rebuild so stale values are not shown
        ' while the layout calls redraw the panels.
        If txtLeftPageNum IsNot Nothing Then
            txtLeftPageNum.Visible = False
        End If
        If txtRightPageNum IsNot Nothing Then
            txtRightPageNum.Visible = False
        End If
        If LabelPageNum(0) IsNot Nothing Then
            LabelPageNum(0).Visible = False
        End If
        If LabelPageNum(1) IsNot Nothing Then
            LabelPageNum(1).Visible = False
        End If
        ' Sends message 11 with 0 to each existing page panel here, and again with -1 near the end
        ' of this method for the panels that end up visible, so the layout work is bracketed by
        ' the two calls.
        If PagePanel(0) IsNot Nothing Then
            cAlbumLayout.SendMessageLong(PagePanel(0).Handle.ToInt32, 11, 0, 0)
        End If
        If PagePanel(1) IsNot Nothing Then
            cAlbumLayout.SendMessageLong(PagePanel(1).Handle.ToInt32, 11, 0, 0)
        End If
        LabelAlbumData.Visible = False
        LabelGroupName.Visible = False
        '   ページレイアウトの選択
        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
            ' In single-page layout only the left panel is used; a left page number of 0 keeps it
            ' hidden.
            cAlbumLayout.LayoutChangeL()
            LabelPageNum(0).Visible = True
            LabelPageNum(0).Refresh()
            If cPublicVar.m_PageNumL = 0 Then
                PagePanel(0).Visible = False
                PagePanel(0).Refresh()
            Else
                PagePanel(0).Visible = True
                PagePanel(0).Refresh()
            End If
        ElseIf cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage Then
            ' FlagPageBackPanelPaint is true only while the two layout calls below run and is
            ' cleared straight after them.
            FlagPageBackPanelPaint = True
            cAlbumLayout.LayoutChangeL()
            cAlbumLayout.LayoutChangeR()
            FlagPageBackPanelPaint = False
            ' In double-page layout, left page 0 is the opening spread and a left page equal to
            ' the total is the end spread; each has its own show routine, and any other page shows
            ' both panels and both number labels.
            If cPublicVar.m_PageNumL = 0 Then
                cAlbum1.PrePageShow()
            ElseIf cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum Then
                cAlbum1.EndPageShow()
            ElseIf cPublicVar.m_PageNumL >= 1 Then
                PagePanel(0).Visible = True
                PagePanel(0).Refresh()
                LabelPageNum(0).Visible = True
                LabelPageNum(0).Refresh()

                PagePanel(1).Visible = True
                PagePanel(1).Refresh()
                LabelPageNum(1).Visible = True
                LabelPageNum(1).Refresh()
            End If
        ElseIf cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
            cAlbumLayout.LayoutChangeL()
            cAlbumLayout.LayoutChangeR()
            ' In mixed layout the left page equals the total only when the last page sits alone,
            ' so the right panel and its label are hidden.
            If cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum Then
                PagePanel(0).Visible = True
                PagePanel(0).Refresh()
                PagePanel(1).Visible = False
                PagePanel(1).Refresh()
                LabelPageNum(0).Visible = True
                LabelPageNum(0).Refresh()
                LabelPageNum(1).Visible = False
                LabelPageNum(1).Refresh()
            Else
                PagePanel(0).Visible = True
                PagePanel(0).Refresh()
                PagePanel(1).Visible = True
                PagePanel(1).Refresh()
                LabelPageNum(0).Visible = True
                LabelPageNum(0).Refresh()
                LabelPageNum(1).Visible = True
                LabelPageNum(1).Refresh()
            End If
        End If
        '   ストライプのカレント表示
        cAlbum1.PageStripeVisible()
        ' Only panels left visible by the branches above get the second message and an Invalidate,
        ' so hidden panels are not repainted.
        If PagePanel(0).Visible = True Then
            cAlbumLayout.SendMessageLong(PagePanel(0).Handle.ToInt32, 11, -1, 0)
            Me.PagePanel(0).Invalidate()
        End If
        If PagePanel(1) IsNot Nothing Then
            If PagePanel(1).Visible = True Then
                cAlbumLayout.SendMessageLong(PagePanel(1).Handle.ToInt32, 11, -1, 0)
                Me.PagePanel(1).Invalidate()
            End If
        End If
        '   ノンブル表示
        LabelPageNumShow(cPublicVar.m_PageNumL, cPublicVar.m_TotalpageNum)
        '   アルバムのデータ
        LabelAlbumData.Visible = True
        '   フォーマット初期設定
        cAlbum1.AlbumFormatSetting()
        ' FlagLayoutChange is set after every full rebuild, and focus goes to the left panel when
        ' it exists.
        FlagLayoutChange = True
        If PagePanel(0) IsNot Nothing Then
            PagePanel(0).Select()
        End If
    End Sub
    '******************************************************************************
    '   機能：最初（先頭）へ
    '******************************************************************************
    Public Sub PageFirst()
        Dim PageSub As Integer
        ' The three guards skip paging while an album save or open is busy, while m_FlagDraw is
        ' set by a draw in progress, and during print preview; after On Error Resume Next, a
        ' failing statement is skipped and the method carries on.
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
        On Error Resume Next
        If cAlbumLayout.m_FlagDraw = True Then Exit Sub
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        ' PageSub keeps the old left page so each layout check compares the old page with its new
        ' page: old left with new left, and old right (PageSub + 1) with new right.
        PageSub = cPublicVar.m_PageNumL
        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
            cPublicVar.m_PageNumL = 1
            If cPageAttribute.IsLayoutDifferent(PageSub, 1) = True Then
                Call LayoutChange(False)
            End If
        ElseIf cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
            cPublicVar.m_PageNumL = 1
            If cPageAttribute.IsLayoutDifferent(PageSub, 1) = True _
                Or cPageAttribute.IsLayoutDifferent(PageSub + 1, 2) = True Then
                Call LayoutChange(False)
            Else
                cAlbum1.RightPageShow()
            End If
        Else
            ' Double-page layout starts on spread 0 (left 0, right 1), while the other layouts
            ' start on page 1.
            cPublicVar.m_PageNumL = 0
            If cPageAttribute.IsLayoutDifferent(PageSub, 0) = True _
                Or cPageAttribute.IsLayoutDifferent(PageSub + 1, 1) = True Then
                Call LayoutChange(False)
            Else
                cAlbum1.PrePageShow()
            End If
        End If
        '   ストライプのカレント表示
        cAlbum1.PageStripeVisible()
        cAlbum1.PictureRenewal()
        '   ノンブル表示
        LabelPageNumShow(cPublicVar.m_PageNumL, cPublicVar.m_TotalpageNum)
        cAlbum1.PagePanelRefresh()
        cAlbum1.PagePanelSetFocus()
    End Sub
    '******************************************************************************
    '   機能：最後（最終ページ）へ
    '******************************************************************************
    Public Sub PageLast()
        Dim PageSub As Integer
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
        On Error Resume Next
        If cAlbumLayout.m_FlagDraw = True Then Exit Sub
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        PageSub = cPublicVar.m_PageNumL

        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
            cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum
            If cPageAttribute.IsLayoutDifferent(PageSub, cPublicVar.m_PageNumL) = True Then
                Call LayoutChange(False)
            End If
        ElseIf cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
            ' In mixed layout the left page is always odd; with a total of 10 the last spread
            ' starts at 9 (pages 9 and 10), and with a total of 11 it starts at 11, which sits
            ' alone.
            If cPublicVar.m_TotalpageNum Mod 2 = 0 Then
                cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum - 1
            Else
                cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum
            End If
            If cPageAttribute.IsLayoutDifferent(PageSub, cPublicVar.m_PageNumL) = True _
                Or cPageAttribute.IsLayoutDifferent(PageSub + 1, cPublicVar.m_PageNumL + 1) = True Then
                Call LayoutChange(False)
            Else
                ' An odd total means the last page has no right-hand partner, so the right panel
                ' and label are hidden without a full rebuild.
                If cPublicVar.m_TotalpageNum Mod 2 = 1 Then
                    PagePanel(1).Visible = False
                    PagePanel(1).Refresh()
                    LabelPageNum(1).Visible = False
                    LabelPageNum(1).Refresh()
                End If
            End If
        Else
            cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum
            ' The end spread has no right page (total + 1), which always counts as a different
            ' layout, so the page is laid out again as in the other layouts; LayoutChange shows the
            ' end page and hides the right page's number box.
            Call LayoutChange(False)
        End If
        '   ストライプのカレント表示
        cAlbum1.PageStripeVisible()
        cAlbum1.PictureRenewal()
        '   ノンブル表示
        LabelPageNumShow(cPublicVar.m_PageNumL, cPublicVar.m_TotalpageNum)
        cAlbum1.PagePanelRefresh()
        cAlbum1.PagePanelSetFocus()
    End Sub
    '******************************************************************************
    '   機能：前ページへ
    '******************************************************************************
    Public Sub PageForward()
        Dim ptCursor As Point
        Dim x As Single, y As Single
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
        On Error Resume Next
        If cAlbumLayout.m_FlagDraw = True Then Exit Sub
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        ' Single-page layout steps one page; going past the total undoes the step and leaves
        ' without any redraw.
        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
            cPublicVar.m_PageNumL = cPublicVar.m_PageNumL + 1
            If cPublicVar.m_PageNumL > cPublicVar.m_TotalpageNum Then
                cPublicVar.m_PageNumL = cPublicVar.m_PageNumL - 1
                Exit Sub
            End If
            If cPageAttribute.IsLayoutDifferent(cPublicVar.m_PageNumL - 1, cPublicVar.m_PageNumL) = True Then
                Call LayoutChange(False)
            End If
        ElseIf cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
            ' Mixed layout steps two pages; with a total of 10, moving from left page 9 gives 11,
            ' which exceeds 10, so the page goes back to 9 and the method exits.
            cPublicVar.m_PageNumL = cPublicVar.m_PageNumL + 2
            If cPublicVar.m_PageNumL > cPublicVar.m_TotalpageNum Then
                cPublicVar.m_PageNumL = cPublicVar.m_PageNumL - 2
                Exit Sub
            End If
            ' Reaching the last full spread (left = total - 1) means there is nothing further, so
            ' if the mouse is over the right panel its cursor is reset to the default.
            If cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum - 1 Then
                cPictureShow.GetCursorPos(ptCursor)
                With PagePanel(1)
                    cPictureShow.ScreenToClient(.Handle.ToInt32, ptCursor)
                    x = ptCursor.X
                    y = ptCursor.Y
                    ' The screen cursor position is turned into panel client coordinates, and the
                    ' cursor is changed only when the point falls inside the panel's client area.
                    If x > 0 And x < .ClientRectangle.Width And y > 0 And y <= .ClientRectangle.Height Then
                        .Cursor = Cursors.Default
                    End If
                End With
            ElseIf cPublicVar.m_PageNumL = 3 Then
                '   １ページ→前ページは存在しない→次ページと同一機能＞カーソル表示
                cPictureShow.GetCursorPos(ptCursor)
                With PagePanel(0)
                    cPictureShow.ScreenToClient(.Handle.ToInt32, ptCursor)
                    x = ptCursor.X
                    y = ptCursor.Y
                    If x > 0 And x < .ClientRectangle.Width And y > 0 And y <= .ClientRectangle.Height Then
                        .Cursor = Cursors.Hand
                    End If
                End With
            End If
            ' Both pages of the spread are checked: the new left page against the old left (two
            ' back), and the new right against the old right.
            If cPageAttribute.IsLayoutDifferent(cPublicVar.m_PageNumL - 2, cPublicVar.m_PageNumL) = True _
                Or cPageAttribute.IsLayoutDifferent(cPublicVar.m_PageNumL - 1, cPublicVar.m_PageNumL + 1) = True Then
                Call LayoutChange(False)
            Else
                ' When the new left page equals the total, that page has no partner, so the right
                ' panel and label are hidden.
                If cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum Then
                    PagePanel(1).Visible = False
                    PagePanel(1).Refresh()
                    LabelPageNum(1).Visible = False
                    LabelPageNum(1).Refresh()
                End If
            End If
        Else
            cPublicVar.m_PageNumL = cPublicVar.m_PageNumL + 2
            If cPublicVar.m_PageNumL > cPublicVar.m_TotalpageNum Then
                cPublicVar.m_PageNumL = cPublicVar.m_PageNumL - 2
                Exit Sub
            End If
            If (cPageAttribute.IsLayoutDifferent(cPublicVar.m_PageNumL - 2, cPublicVar.m_PageNumL) = True) _
                Or (cPageAttribute.IsLayoutDifferent(cPublicVar.m_PageNumL - 1, cPublicVar.m_PageNumL + 1) = True) Then
                Call LayoutChange(False)
            Else
                ' Leaving the opening spread for left page 2 calls LeftPageShow, and reaching a
                ' left page equal to the total calls EndPageShow.
                If cPublicVar.m_PageNumL = 2 Then
                    cAlbum1.LeftPageShow()
                End If

                If cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum Then
                    cAlbum1.EndPageShow()
                End If
            End If
        End If
        ' m_FlagDraw is held true while the view is redrawn, so any paging call that arrives
        ' meanwhile exits at its guard. Because of On Error Resume Next, the reset at the end
        ' still runs if a call in between fails.
        cAlbumLayout.m_FlagDraw = True
        '   ストライプのカレント表示
        cAlbum1.PageStripeVisible()
        cAlbum1.PictureRenewal()
        '   ノンブル表示
        LabelPageNumShow(cPublicVar.m_PageNumL, cPublicVar.m_TotalpageNum)
        cAlbum1.PagePanelRefresh()
        cAlbum1.PagePanelSetFocus()
        cAlbumLayout.m_FlagDraw = False
    End Sub
    '******************************************************************************
    '   機能：後ページへ
    '******************************************************************************
    Public Sub PageBackward()
        Dim ptCursor As Point
        Dim x As Single, y As Single
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy Then Exit Sub
        On Error Resume Next
        If cAlbumLayout.m_FlagDraw = True Then Exit Sub
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
            ' Single-page layout steps back one page and clamps at 1; the clamped case exits
            ' without redrawing.
            cPublicVar.m_PageNumL = cPublicVar.m_PageNumL - 1
            If cPublicVar.m_PageNumL < 1 Then
                cPublicVar.m_PageNumL = 1
                Exit Sub
            End If
            If cPageAttribute.IsLayoutDifferent(cPublicVar.m_PageNumL, cPublicVar.m_PageNumL + 1) = True Then
                Call LayoutChange(False)
            End If
        ElseIf cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
            ' Mixed layout steps back two pages; from left page 1 the result is -1, which is
            ' clamped to 1 and exits.
            cPublicVar.m_PageNumL = cPublicVar.m_PageNumL - 2
            If cPublicVar.m_PageNumL < 1 Then
                cPublicVar.m_PageNumL = 1
                Exit Sub
            End If
            ' Arriving at the first page leaves no previous page, so a mouse over the left panel
            ' gets the default cursor.
            If cPublicVar.m_PageNumL = 1 Then
                cPictureShow.GetCursorPos(ptCursor)
                With PagePanel(0)
                    cPictureShow.ScreenToClient(.Handle.ToInt32, ptCursor)
                    x = ptCursor.X
                    y = ptCursor.Y
                    If x > 0 And x < .ClientRectangle.Width And y > 0 And y <= .ClientRectangle.Height Then
                        .Cursor = Cursors.Default
                    End If
                End With
            ElseIf cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum - 3 Then
                cPictureShow.GetCursorPos(ptCursor)
                With PagePanel(1)
                    cPictureShow.ScreenToClient(.Handle.ToInt32, ptCursor)
                    x = ptCursor.X
                    y = ptCursor.Y
                    If x > 0 And x < .ClientRectangle.Width And y > 0 And y <= .ClientRectangle.Height Then
                        .Cursor = Cursors.Hand
                    End If
                End With
            End If
            ' The old spread is two pages further on, so new left is compared with new left + 2
            ' and new right with new right + 2.
            If cPageAttribute.IsLayoutDifferent(cPublicVar.m_PageNumL, cPublicVar.m_PageNumL + 2) = True _
                Or cPageAttribute.IsLayoutDifferent(cPublicVar.m_PageNumL + 1, cPublicVar.m_PageNumL + 3) = True Then
                Call LayoutChange(False)
            Else
                ' Coming back from a lone last page restores the right page; with a total of 11,
                ' moving from 11 to 9 (total - 2) calls RightPageShow.
                If cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum - 2 Then
                    cAlbum1.RightPageShow()
                End If
            End If
        Else
            ' Double-page layout steps back two and clamps at spread 0, exiting without a redraw
            ' when the clamp applies.
            cPublicVar.m_PageNumL = cPublicVar.m_PageNumL - 2
            If cPublicVar.m_PageNumL < 0 Then
                cPublicVar.m_PageNumL = 0
                Exit Sub
            End If
            If cPageAttribute.IsLayoutDifferent(cPublicVar.m_PageNumL, cPublicVar.m_PageNumL + 2) = True _
                Or cPageAttribute.IsLayoutDifferent(cPublicVar.m_PageNumL + 1, cPublicVar.m_PageNumL + 3) = True Then

                Call LayoutChange(False)

            Else
                ' Leaving the end spread (new left = total - 2) brings the right page back, and
                ' returning to 0 shows the opening spread.
                If cPublicVar.m_PageNumL = cPublicVar.m_TotalpageNum - 2 Then
                    cAlbum1.RightPageShow()
                End If
                If cPublicVar.m_PageNumL = 0 Then
                    cAlbum1.PrePageShow()
                End If
            End If
        End If
        '   ストライプのカレント表示
        cAlbum1.PageStripeVisible()
        cAlbumLayout.m_FlagDraw = True
        cAlbum1.PictureRenewal()
        '   ノンブル表示
        LabelPageNumShow(cPublicVar.m_PageNumL, cPublicVar.m_TotalpageNum)
        cAlbum1.PagePanelRefresh()
        cAlbum1.PagePanelSetFocus()
        cAlbumLayout.m_FlagDraw = False
    End Sub
    '******************************************************************************
    '   機能：ページ・スライド・バー作成
    '******************************************************************************
    Private Sub CreatePageSlideBar()
        Dim SplitWidth As Integer
        SplitWidth = 1 * cPublicVar.CMillToPixelX
        ' PanelSlideBar
        ' ２重呼び出し対策
        DisposePageSlideBar()
        PanelSlideBar = New Panel
        ' Each control is built hidden, added to its parent, sized and docked, and only then made
        ' visible. The outer bar is shown last, after all of its children exist.
        With PanelSlideBar
            .Visible = False
            .Width = 40
            .BackColor = Color.Gray
            .BorderStyle = BorderStyle.Fixed3D
            Me.BackPanel3.Controls.Add(PanelSlideBar)
            ' Sending the bar to the back before docking it right makes it take the edge of
            ' BackPanel3 before other docked siblings are placed.
            .SendToBack()
            .Dock = DockStyle.Right
        End With
        '   １．ページビュー
        ' PanelPageView
        PanelPageView = New Panel
        With PanelPageView
            .Visible = False
            .BackColor = SystemColors.ControlLight
            .BorderStyle = BorderStyle.None
            PanelSlideBar.Controls.Add(PanelPageView)
            .Height = 25
            .Dock = DockStyle.Top
            .Visible = True
            AddHandler PanelPageView.Paint, AddressOf PanelPageView_Paint
        End With
        ' btnPageView
        btnPageView = New Button
        With btnPageView
            .Visible = False
            .BackColor = Color.White
            PanelPageView.Controls.Add(btnPageView)
            .Width = 22
            .Height = 20
            ' Places the button at the right end of the header row, centred vertically; with a
            ' height of 25 and a button height of 20 the top is (25 - 20) / 2 = 2.5, which Integer
            ' conversion rounds to 2.
            .Location = New Point(PanelPageView.ClientRectangle.Width - .Width - 2, (PanelPageView.ClientRectangle.Height - .Height) / 2)
            .Text = String.Empty
            .Image = My.Resources.ウインドウの最小化2.ToBitmap
            .Visible = True
            AddHandler btnPageView.Click, AddressOf btnPageView_Click
        End With
        ' The tooltip text follows m_FlagPageViewShow, so it matches the current minimised or
        ' maximised state of the page view.
        If cPublicVar.m_FlagPageViewShow = True Then
            Me.ToolTip1.SetToolTip(btnPageView, "ページビュー欄を最小化")
        Else
            Me.ToolTip1.SetToolTip(btnPageView, "ページビュー欄を最大化")
        End If
        ' LabelPicPageViewRow
        LabelPicPageViewRow = New Label
        With LabelPicPageViewRow
            .Visible = False
            PanelPageView.Controls.Add(LabelPicPageViewRow)
            .AutoSize = True
            .Text = "段表示"
            ' The label sits left of the button and the combo left of the label, each placed from
            ' the previous control's Left, so these controls must be created in this order. The
            ' label width used here is the auto-sized width.
            .Location = New Point(btnPageView.Left - .Width - 5, btnPageView.Top + (btnPageView.Height - .Height) / 2)
            .Visible = True
        End With
        ' ComboPicPageViewRow
        ComboPicPageViewRow = New ComboBox
        With ComboPicPageViewRow
            .Visible = False
            PanelPageView.Controls.Add(ComboPicPageViewRow)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = 40
            .Location = New Point(LabelPicPageViewRow.Left - .Width - 2, btnPageView.Top)
            .Items.Clear()
            .Items.Add("3")
            .Items.Add("5")
            ' Item 0 means 3 rows and item 1 means 5 rows; any stored value other than 3 selects
            ' item 1. The handler is attached only after this initial selection, so setting it
            ' does not trigger a redraw.
            If cAlbumLayout.m_PicPageViewRow = 3 Then
                .SelectedIndex = 0
            Else
                .SelectedIndex = 1
            End If
            .Visible = True
        End With
        AddHandler ComboPicPageViewRow.SelectedIndexChanged, AddressOf ComboPicPageViewRow_SelectedIndexChanged
        PanelTop.SendToBack()
        '   ２．スライドバー
        ' PicSlideBar
        PicSlideBar = New PictureBox
        With PicSlideBar
            .Visible = False
            .BackColor = Color.Gray
            .BorderStyle = BorderStyle.None
            PanelSlideBar.Controls.Add(PicSlideBar)
            .Dock = DockStyle.Fill
            .Visible = True
        End With
        AddHandler PicSlideBar.MouseMove, AddressOf PicSlideBar_MouseMove
        AddHandler PicSlideBar.MouseUp, AddressOf PicSlideBar_MouseUp
        AddHandler PicSlideBar.MouseWheel, AddressOf PicSlideBar_MouseWheel
        AddHandler PicSlideBar.Paint, AddressOf PicSlideBar_Paint
        '20170604 D&Dを登録
        AddHandler PicSlideBar.DragOver, AddressOf PicSlideBar_DragOver
        ' PanelFirstPageButton
        PanelFirstPageButton = New Button
        ' The first-page, last-page and slide buttons are brought in front of the filling slide
        ' picture box but left hidden here, with a fixed size and no location set in this method.
        With PanelFirstPageButton
            .Visible = False
            .BackColor = SystemColors.Window
            .ForeColor = SystemColors.GradientInactiveCaption
            PanelSlideBar.Controls.Add(PanelFirstPageButton)
            .Size = New Size(20, 20)
            .Font = New System.Drawing.Font("MS UI Gothic", 9.0!)
            .Text = String.Empty
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.上矢印2.ToBitmap
            .BringToFront()
        End With
        AddHandler PanelFirstPageButton.Click, AddressOf PanelFirstPageButton_Click
        ' PanelLastPageButton
        PanelLastPageButton = New Button
        With PanelLastPageButton
            .Visible = False
            .BackColor = SystemColors.Window
            .ForeColor = SystemColors.GradientInactiveCaption
            PanelSlideBar.Controls.Add(PanelLastPageButton)
            .Size = New Size(20, 20)
            .Font = New System.Drawing.Font("MS UI Gothic", 9.0!)
            .Text = String.Empty
            .TextAlign = ContentAlignment.MiddleCenter
            .Image = My.Resources.下矢印.ToBitmap
            .BringToFront()
        End With
        AddHandler PanelLastPageButton.Click, AddressOf PanelLastPageButton_Click
        ' PanelSlideButton
        PanelSlideButton = New Button
        With PanelSlideButton
            .Visible = False
            .BackColor = SystemColors.Window
            .ForeColor = SystemColors.GradientInactiveCaption
            PanelSlideBar.Controls.Add(PanelSlideButton)
            .Size = New Size(20, 17)
            .Image = My.Resources.スライドバー4.ToBitmap
            .BringToFront()
        End With
        '   処理
        AddHandler PanelSlideButton.Click, AddressOf PanelSlideButton_Click
        AddHandler PanelSlideButton.MouseDown, AddressOf PanelSlideButton_MouseDown
        AddHandler PanelSlideButton.MouseMove, AddressOf PanelSlideButton_MouseMove
        AddHandler PanelSlideButton.MouseUp, AddressOf PanelSlideButton_MouseUp
        PanelSlideBar.Visible = True
    End Sub
    '******************************************************************************
    '   ｺﾒﾝﾄ：ページビューの段表示の表示数を変更
    '******************************************************************************
    Private Sub ComboPicPageViewRow_SelectedIndexChanged(sender As Object, e As System.EventArgs)
        ' Ignored during a draw, during print preview, or while FlagCombo is set. Otherwise focus
        ' moves back to the form, the chosen index is mapped back to 3 or 5 rows, and
        ' OnlyAlbumShow redraws the view.
        If cAlbumLayout.m_FlagDraw = True Then Exit Sub
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        If Me.FlagCombo = True Then Exit Sub
        Call Me.Select()
        If CType(sender, ComboBox).SelectedIndex = 0 Then
            cAlbumLayout.m_PicPageViewRow = 3
        Else
            cAlbumLayout.m_PicPageViewRow = 5
        End If
        OnlyAlbumShow()
    End Sub
    '******************************************************************************
    '   機能：ページ・ビュー・ピクチャー・ボックスの幅と高さの計算
    '******************************************************************************
    Private Sub CalcPageViewWidthHeight(ByRef W As Integer, ByRef H As Integer)
        ' Derives one thumbnail's size from the slide bar height. The space below the header,
        ' minus 20 and a further 40, is split evenly among the rows. With a bar height of 600 and
        ' a header of 25: bottom = 555, H = 515 / 3 = 171.67, which rounds to 172.
        Dim PicPageViewTop As Integer, PicPageViewBottom As Integer
        PicPageViewTop = 0
        PicPageViewBottom = PanelSlideBar.ClientRectangle.Height - PanelPageView.Height - 20
        H = (PicPageViewBottom - 40) / cAlbumLayout.m_PicPageViewRow
        Select Case cPublicVar.LayoutType
            Case cPublicVar.LayoutPage.SinglePage
                ' Width uses a fixed 210:297 ratio, except when m_FlagPaperSize is 4 and both user
                ' dimensions are nonzero, in which case mUserYoko:mUserTate is used. Checking that
                ' both are nonzero avoids a zero size or a divide by zero.
                If cPublicVar.m_FlagPaperSize <> 4 Then
                    W = H * 210.0F / 297.0F
                Else
                    If cPublicVar.mUserTate <> 0 And cPublicVar.mUserYoko <> 0 Then
                        W = H * cPublicVar.mUserYoko / cPublicVar.mUserTate
                    Else
                        W = H * 210.0F / 297.0F
                    End If
                End If
            Case Else
                ' Two-page layouts show a spread: twice the page width plus 3. With H = 172 this
                ' gives 172 * 210 / 297 * 2 + 3 = 246.2, stored as 246.
                If cPublicVar.m_FlagPaperSize <> 4 Then
                    W = H * 210.0F / 297.0F * 2 + 3
                Else
                    If cPublicVar.mUserTate <> 0 And cPublicVar.mUserYoko <> 0 Then
                        W = H * cPublicVar.mUserYoko / cPublicVar.mUserTate * 2 + 3
                    Else
                        W = H * 210.0F / 297.0F * 2 + 3
                    End If
                End If
        End Select
    End Sub
    '******************************************************************************
    '   機能：ページ・ビュー・ピクチャー・ボックスの解放
    '******************************************************************************
    Private Sub DisposePicPageView()
        Dim i As Integer
        ' Each created page-view box has all of its handlers detached before it is disposed, and
        ' its slot is set to Nothing so a later pass skips it. The page-view bitmaps are then
        ' deleted and the slide bar is repainted.
        For i = 0 To cDrawPicture.GetUbound(PicPageView, 0)
            If PicPageView(i) IsNot Nothing Then
                RemoveHandler PicPageView(i).Paint, AddressOf PicPageView_Paint
                RemoveHandler PicPageView(i).Click, AddressOf PicPageView_Click
                RemoveHandler PicPageView(i).MouseDown, AddressOf PicPageView_MouseDown
                RemoveHandler PicPageView(i).DragEnter, AddressOf PicPageView_DragDrop
                RemoveHandler PicPageView(i).DragLeave, AddressOf PicPagewView_DragLeave
                RemoveHandler PicPageView(i).DragOver, AddressOf PicPageView_DragOver
                RemoveHandler PicPageView(i).DragDrop, AddressOf PicPageView_DragDrop
                RemoveHandler PicPageView(i).MouseWheel, AddressOf PicPageView_MouseWheel
                PicPageView(i).Dispose()
                PicPageView(i) = Nothing
            End If
        Next i
        Call cAlbumPageViewLayout.DeletehPageViewBitmap()
        If PicSlideBar IsNot Nothing Then
            PicSlideBar.Refresh()
        End If
    End Sub
End Class
