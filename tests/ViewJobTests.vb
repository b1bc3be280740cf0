Imports System.Reflection
Imports IxvoRia

' Turning pages, page layouts, zoom, scrolling, group tabs, the page-view strip, the
' window size and the tag menu, driven through frmAlbum's own handlers on albums made from the
' test album.
Public Class ViewJobTests

    ' The test album with its group spread over Pages pages of two pictures (p1.jpg.., titles
    ' タイトル1..), with Groups 2 a second group in its own folder (titles G2タイトル1..), and with
    ' Tagged a tag on picture 1.
    Friend Shared Function MakeBigAlbum(ByVal Pages As Integer, Optional ByVal Groups As Integer = 1, Optional ByVal Tagged As Boolean = False) As String
        Dim alm = MakeTestAlbum()
        Dim dir = IO.Path.GetDirectoryName(alm)
        Dim sjis = Text.Encoding.GetEncoding("shift_jis")
        Dim alb = IO.Path.Combine(dir, "01テスト.alb")
        Dim src = IO.File.ReadAllLines(alb, sjis)
        Dim Tk = Pages * 2
        Dim out As New List(Of String)
        Dim i = 0
        While i < src.Length
            ' one block: "65535", its name, its lines up to the next "65535"
            Dim name = src(i + 1)
            Dim j = i + 2
            While j < src.Length AndAlso src(j) <> "65535"
                j += 1
            End While
            Dim body = src.Skip(i + 2).Take(j - i - 2).ToList()
            Dim Texts = Function(f As Func(Of Integer, String), n As Integer) Enumerable.Range(1, n).SelectMany(Function(k) {f(k), "###############"}).ToList()
            Dim Repeat = Function(v As String) Enumerable.Repeat(v, Tk).ToList()
            Select Case name
                Case "画面設定" : body = {body(0), CStr(Tk), body(2), CStr(Tk), CStr(Pages), body(5), CStr(Tk)}.ToList()
                Case "写真名" : body = Texts(Function(k) "p" & k & ".jpg", Tk)
                Case "タイトル" : body = Texts(Function(k) "タイトル" & k, Tk)
                Case "コメント" : body = Texts(Function(k) "コメント" & k, Tk)
                Case "タイトル部分書式", "コメント部分書式" : body = Texts(Function(k) "", Tk)
                Case "ヘッダ", "ヘッダ部分書式", "フッタ", "フッタ部分書式" : body = Texts(Function(k) "", Pages)
                Case "レイアウト情報設定" : body = Enumerable.Range(0, Pages + 1).SelectMany(Function(k) body.Take(3)).Concat({body.Last()}).ToList()
                Case "主画像オートシェイプ(全写真欄個数)", "豆図オートシェイプ(全写真欄個数)" : body = {CStr(Tk)}.ToList()
                Case "写真番号除外設定", "写真枠伸縮設定" : body = Repeat("False")
                Case "豆図設定" : body = {body(0)}.Concat(Texts(Function(k) "", Tk)).Concat(Repeat("False")).Concat(Repeat("0")).ToList()
                Case "付箋設定"
                    ' picture 1 carries a standard yellow tag with a message when Tagged
                    body = Enumerable.Range(1, Tk).SelectMany(Function(k) If(Tagged AndAlso k = 1,
                        {"1", "True", "True", "True", "0", "False", "12", "0", "メモ", "###############", "0", "0", "", "###############"},
                        {CStr(k), "False"})).Concat(body.Skip(4)).ToList()
                Case Else
                    If name.Contains("オートシェイプ(") Then body = Repeat("0")
            End Select
            out.Add("65535") : out.Add(name) : out.AddRange(body)
            i = j
        End While
        Dim colors = {Color.Red, Color.Blue, Color.Green, Color.Orange, Color.Purple, Color.Cyan, Color.Brown, Color.Pink}
        EditAlbumFile(alm, Sub(lines) If Groups > 1 Then lines(3) = CStr(Groups))
        IO.File.Delete(alb)
        For g = 1 To Groups
            Dim gname = If(g = 1, "01テスト", "02グループ2")
            Dim gdir = If(Groups > 1, IO.Path.Combine(dir, gname), dir)
            IO.Directory.CreateDirectory(gdir)
            IO.File.WriteAllText(IO.Path.Combine(gdir, gname & ".alb"), String.Join(vbCrLf, out.Select(Function(l) If(g > 1 AndAlso l Like "タイトル#*", "G" & g & l, l))) & vbCrLf, sjis)
            For k = 1 To Tk
                SavePicture(IO.Path.Combine(gdir, "p" & k & ".jpg"), If(k Mod 2 = 1, 400, 300), If(k Mod 2 = 1, 300, 400), colors((k + g) Mod colors.Length))
            Next
        Next
        Return alm
    End Function

    ' Raises a control's event as Windows does (its protected On... method).
    Private Shared Sub Raise(ByVal c As Object, ByVal name As String, ByVal e As EventArgs)
        c.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
        Pump(200)
    End Sub

    ' Holds modifier keys in Mono's X11 keyboard state, which Control.ModifierKeys reads.
    Private Shared Sub Hold(ByVal mods As Keys)
        Dim xp = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUIX11")
        Dim kb = xp.GetField("Keyboard", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim table = CType(kb.GetType().GetField("key_state_table", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(kb), Byte())
        table(&H10) = If((mods And Keys.Shift) <> 0, &H80, 0)
        table(&H11) = If((mods And Keys.Control) <> 0, &H80, 0)
    End Sub

    ' A wheel turn (WM_MOUSEWHEEL) through control c's window procedure, as X11 delivers it to the
    ' focused control.
    Private Shared Sub Wheel(ByVal c As Control, ByVal delta As Integer, Optional ByVal mods As Keys = Keys.None)
        Dim asm = GetType(Control).Assembly
        Dim msgType = asm.GetType("System.Windows.Forms.Msg")
        Dim send = asm.GetType("System.Windows.Forms.XplatUI").GetMethod("SendMessage", BindingFlags.NonPublic Or BindingFlags.Static, Nothing, {GetType(IntPtr), msgType, GetType(IntPtr), GetType(IntPtr)}, Nothing)
        Hold(mods)
        Try
            send.Invoke(Nothing, {c.Handle, [Enum].ToObject(msgType, &H20A), New IntPtr(delta << 16), IntPtr.Zero})
        Finally
            Hold(Keys.None)
        End Try
        Pump(200)
    End Sub

    ' A key press (WM_KEYDOWN) on control c as the message loop hands it on, up to ProcessDialogKey.
    Private Shared Sub Key(ByVal c As Control, ByVal k As Keys, Optional ByVal mods As Keys = Keys.None)
        Hold(mods)
        Try
            c.PreProcessMessage(Message.Create(c.Handle, &H100, New IntPtr(k), IntPtr.Zero))
        Finally
            Hold(Keys.None)
        End Try
        Pump(200)
    End Sub

    Private Shared Function OpenBig(ByVal Pages As Integer, Optional ByVal Groups As Integer = 1, Optional ByVal Tagged As Boolean = False) As frmAlbum
        Dim f = ProgramFixture.Main
        Dialogs.Clear()
        OpenAlbum(MakeBigAlbum(Pages, Groups, Tagged))
        Assert.Empty(Dialogs)
        Return f
    End Function

    ' Left page, total and the first title shown on the page.
    Private Shared Function Shown(ByVal f As frmAlbum) As String
        Return cPublicVar.m_PageNumL & "/" & cPublicVar.m_TotalpageNum & " " & f.ExTitle(0).Text
    End Function

    ' |< < > >|, PgDn/End/Home/Ctrl+→ and the wheel over a page turn the page and redraw it;
    ' nothing moves past the first or the last page.
    <Fact>
    Public Sub TurnPages_ButtonsKeysAndWheel()
        Dim f = OpenBig(5)
        Assert.Equal("1/5 タイトル1", Shown(f))
        f.btnForward.PerformClick()
        Assert.Equal("2/5 タイトル3", Shown(f))
        Assert.Equal("2", f.txtLeftPageNum.Text)
        f.btnLastPage.PerformClick()
        f.btnForward.PerformClick()
        Assert.Equal("5/5 タイトル9", Shown(f))
        f.btnBackWard.PerformClick()
        Assert.Equal(4, cPublicVar.m_PageNumL)
        f.btnFirstPage.PerformClick()
        f.btnBackWard.PerformClick()
        Assert.Equal("1/5 タイトル1", Shown(f))

        Key(f.PagePanel(0), Keys.PageDown)
        Assert.Equal(2, cPublicVar.m_PageNumL)
        Key(f.PagePanel(0), Keys.End)
        Assert.Equal(5, cPublicVar.m_PageNumL)
        Key(f.PagePanel(0), Keys.Home)
        Assert.Equal(1, cPublicVar.m_PageNumL)
        Key(f.PagePanel(0), Keys.Right, Keys.Control)
        Assert.Equal("5/5 タイトル9", Shown(f))

        ' a page passes the wheel on to the page area, which turns the page (down: forward)
        Wheel(f.PagePanel(0), 120)
        Assert.Equal("4/5 タイトル7", Shown(f))
        Wheel(f.PagePanel(0), -120)
        Assert.Equal(5, cPublicVar.m_PageNumL)
    End Sub

    ' Page number + Enter (clamped to the pages), the slide bar with its live preview, its
    ' end buttons and the page-view thumbnails.
    <Fact>
    Public Sub TurnPages_PageNumberSlideBarAndPageView()
        Dim f = OpenBig(5)
        f.txtLeftPageNum.Text = "4"
        Raise(f.txtLeftPageNum, "OnKeyPress", New KeyPressEventArgs(Chr(13)))
        Assert.Equal("4/5 タイトル7", Shown(f))
        f.txtLeftPageNum.Text = "9"
        Raise(f.txtLeftPageNum, "OnKeyPress", New KeyPressEventArgs(Chr(13)))
        Assert.Equal(5, cPublicVar.m_PageNumL)

        ' drag the slider up to page 2: the pages give way to a preview of the page under it
        Dim b = f.PanelSlideButton
        Raise(b, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Assert.False(f.PagePanel(0).Visible)
        Dim paints = 0
        AddHandler f.PicSlideView.Paint, Sub() paints += 1
        Dim page2 = f.PanelFirstPageButton.Bottom + (f.PanelLastPageButton.Top - f.PanelFirstPageButton.Bottom - b.Height) \ 4 + 2
        Raise(b, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 5, 5 + page2 - b.Top, 0))
        Assert.Equal(2, cAlbumPageSlideLayout.m_PageSlideViewPageNumL)
        Assert.True(paints > 0, "the preview shows the page under the slider")
        Pump(800)
        Assert.True(cAlbumPageSlideLayout.m_emPicSlideViewInfo.ReDrawCompleted)
        Raise(b, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Assert.Null(f.PicSlideView)
        Assert.True(f.PagePanel(0).Visible)
        Assert.Equal("2/5 タイトル3", Shown(f))

        f.PanelLastPageButton.PerformClick()
        Assert.Equal(5, cPublicVar.m_PageNumL)
        ' five thumbnails centred on the page shown: the first is page 3
        Raise(f.PicPageView(0), "OnClick", EventArgs.Empty)
        Assert.Equal("3/5 タイトル5", Shown(f))
    End Sub

    ' In the two-page layout a click on a page's margin or on a binding strip turns back
    ' (left) or forward (right); a click on the picture area does not.
    <Fact>
    Public Sub TurnPages_MarginAndBindingStripInTwoPages()
        Dim f = OpenBig(5)
        f.複ページ表示ToolStripButton1.PerformClick()
        Raise(f.PageStripe(1), "OnClick", EventArgs.Empty)
        Assert.Equal(3, cPublicVar.m_PageNumL)
        Dim p = f.PagePanel(0)
        Raise(p, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, p.Width \ 2, p.Height \ 2, 0))
        Raise(p, "OnClick", EventArgs.Empty)
        Assert.Equal(3, cPublicVar.m_PageNumL)
        Raise(p, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0))
        Raise(p, "OnClick", EventArgs.Empty)
        Assert.Equal(1, cPublicVar.m_PageNumL)
        Raise(f.PageStripe(0), "OnClick", EventArgs.Empty)
        Assert.Equal(1, cPublicVar.m_PageNumL)
    End Sub

    ' 2頁 shows pages side by side from page 1, 見開き shows spreads from the cover position
    ' (page 0, an even page count) and 1頁 goes back, all pictures kept.
    <Fact>
    Public Sub PageLayout_OnePageTwoPagesAndSpreads()
        Dim f = OpenBig(5)
        f.btnForward.PerformClick()
        f.複ページ表示ToolStripButton1.PerformClick()
        Assert.Equal(cPublicVar.LayoutPage.Single_DoublePage, cPublicVar.LayoutType)
        Assert.True(f.複ページ表示ToolStripButton1.Checked)
        Assert.Equal("1/5 タイトル1", Shown(f))
        Assert.True(f.PagePanel(0).Visible And f.PagePanel(1).Visible)
        Assert.Equal("タイトル3", f.ExTitle(2).Text)

        f.見開き表示ToolStripButton1.PerformClick()
        Assert.Equal(cPublicVar.LayoutPage.DoublePage, cPublicVar.LayoutType)
        Assert.Equal("0/6", Shown(f).Split(" "c)(0))
        Assert.False(f.PagePanel(0).Visible)
        Assert.True(f.PagePanel(1).Visible)
        f.btnForward.PerformClick()
        Assert.Equal(2, cPublicVar.m_PageNumL)

        f.単ページ表示ToolStripButton1.PerformClick()
        Assert.Equal("1/5 タイトル1", Shown(f))
        Assert.False(f.見開き表示ToolStripButton1.Checked)
        Assert.Equal(Enumerable.Range(1, 10).Select(Function(k) "p" & k & ".jpg"), cPublicVar.PicArray.Skip(1))
    End Sub

    ' In 2頁 with layout style 4 (photo, gap, title, comment) the right page lays out its
    ' photos and titles as the left page does.
    <Fact>
    Public Sub PageLayout_TwoPagesInStyle4LayOutBothPagesAlike()
        Dim alm = MakeBigAlbum(3)
        EditAlbumFile(IO.Path.Combine(IO.Path.GetDirectoryName(alm), "01テスト.alb"),
                      Sub(lines)
                          Dim k = Array.IndexOf(lines, "レイアウト情報設定") + 1
                          For p = 0 To 3
                              lines(k + p * 3) = "3"
                          Next
                      End Sub)
        Dim f = ProgramFixture.Main
        Dialogs.Clear()
        OpenAlbum(alm)
        Assert.Empty(Dialogs)
        f.複ページ表示ToolStripButton1.PerformClick()
        Assert.Equal(4, cPageAttribute.GetLayoutStyle(2))
        Assert.Equal(f.ExPic(0).Bounds, f.ExPic(2).Bounds)
        Assert.Equal(f.ExTitle(0).Bounds, f.ExTitle(2).Bounds)
    End Sub

    ' In spreads, |>| from the cover shows the end page alone: no right page and no number box for it.
    <Fact>
    Public Sub Spreads_LastFromTheCoverShowsTheEndPageAlone()
        Dim f = OpenBig(5)
        f.見開き表示ToolStripButton1.PerformClick()
        f.btnLastPage.PerformClick()
        Assert.Equal("6/6", Shown(f).Split(" "c)(0))
        Assert.True(f.PagePanel(0).Visible And f.txtLeftPageNum.Visible)
        Assert.False(f.PagePanel(1).Visible Or f.txtRightPageNum.Visible)
    End Sub

    ' 拡大/縮小 step the zoom 0..6 (the buttons disable at the ends), Ctrl+wheel does the
    ' same, 全体表示 goes back to the whole page.
    <Fact>
    Public Sub Zoom_ButtonsCtrlWheelAndWholePage()
        Dim f = OpenBig(2)
        Dim whole = f.PageScale
        Assert.False(f.縮小ToolStripButton1.Enabled)
        f.拡大ToolStripButton1.PerformClick()
        Assert.Equal(1, f.ChangeIndex)
        Assert.True(f.PageScale > whole)
        Assert.True(f.VScroll2.Visible)
        Wheel(f.PagePanel(0), 120, Keys.Control)
        Assert.Equal(2, f.ChangeIndex)
        Wheel(f.PagePanel(0), -120, Keys.Control)
        Assert.Equal(1, f.ChangeIndex)
        For i = 1 To 6
            f.拡大ToolStripButton1.PerformClick()
        Next
        Assert.Equal(6, f.ChangeIndex)
        Assert.False(f.拡大ToolStripButton1.Enabled)
        f.全体表示ToolStripButton1.PerformClick()
        Assert.Equal(0, f.ChangeIndex)
        Assert.Equal(whole, f.PageScale)
        Assert.Equal(1, cPublicVar.m_PageNumL)
    End Sub

    ' Each group keeps its own zoom step, and the zoom buttons follow the group shown: a group at
    ' the whole page can be zoomed in even when the other one is at the largest step.
    <Fact>
    Public Sub Zoom_ButtonsFollowTheGroupShown()
        Dim f = OpenBig(2, 2)
        For i = 1 To 6
            f.拡大ToolStripButton1.PerformClick()
        Next
        Assert.False(f.拡大ToolStripButton1.Enabled)
        f.TabControl2.SelectedIndex = 1
        Pump(300)
        Assert.Equal(0, f.ChangeIndex)
        Assert.False(f.縮小ToolStripButton1.Enabled)
        f.拡大ToolStripButton1.PerformClick()
        Assert.Equal(1, f.ChangeIndex)
        f.TabControl2.SelectedIndex = 0
        Pump(300)
        Assert.Equal(6, f.ChangeIndex)
        Assert.False(f.拡大ToolStripButton1.Enabled)
        Assert.True(f.縮小ToolStripButton1.Enabled)
    End Sub

    ' A picture too wide for its frame fills the frame's width at every zoom step, not only
    ' on the whole page.
    <Fact>
    Public Sub Zoom_WidePictureFillsTheFrameWidth()
        Dim alm = MakeBigAlbum(1)
        SavePicture(IO.Path.Combine(IO.Path.GetDirectoryName(alm), "p1.jpg"), 600, 200, Color.Red)
        Dim f = ProgramFixture.Main
        OpenAlbum(alm)
        Assert.Equal(0.0F, cPublicVar.ExPichBitmap(0).pL)
        f.拡大ToolStripButton1.PerformClick()
        f.拡大ToolStripButton1.PerformClick()
        Pump(300)
        Assert.True(600 * f.PageScale > f.ExPic(0).Width And 600 < f.ExPic(0).Width)
        Assert.Equal(0.0F, cPublicVar.ExPichBitmap(0).pL)
    End Sub

    ' On a zoomed page the scroll bars and Shift+wheel move the page, its strip and its number.
    <Fact>
    Public Sub Scroll_ZoomedPage()
        Dim f = OpenBig(2)
        f.拡大ToolStripButton1.PerformClick()
        f.拡大ToolStripButton1.PerformClick()
        f.VScroll2.Value = 40
        Pump(200)
        Assert.Equal(cAlbumLayout.currPagePanelTop1 - 40, f.PagePanel(0).Top)
        Assert.Equal(cAlbumLayout.currLabelPageNumTop1 - 40, f.LabelPageNum(0).Top)
        f.HScroll2.Value = 30
        Pump(200)
        Assert.Equal(cAlbumLayout.currPagePanelLeft1 - 30, f.PagePanel(0).Left)
        Wheel(f.PagePanel(0), -120, Keys.Shift)
        Assert.Equal(40 + frmAlbum.m_PageVScrollValue, f.VScroll2.Value)
        Assert.Equal(cAlbumLayout.currPagePanelTop1 - f.VScroll2.Value, f.PagePanel(0).Top)
        Assert.Equal(1, cPublicVar.m_PageNumL)
    End Sub

    ' Another group's tab shows that group's pages; coming back shows the first group at
    ' the page it was left on.
    <Fact>
    Public Sub GroupTab_ShowsThatGroupAndKeepsThePage()
        Dim f = OpenBig(3, 2)
        f.btnForward.PerformClick()
        f.TabControl2.SelectedIndex = 1
        Pump(300)
        Assert.Equal(1, cAlbumMultiShow.m_AlbumTabIndex)
        Assert.Same(f.TabControl2.TabPages(1), f.PageBackPanel.Parent)
        Assert.Equal("1/3 G2タイトル1", Shown(f))
        f.btnForward.PerformClick()
        Assert.Equal("2/3 G2タイトル3", Shown(f))
        f.TabControl2.SelectedIndex = 0
        Pump(300)
        Assert.Equal("2/3 タイトル3", Shown(f))
        Assert.Same(f.TabControl2.TabPages(0), f.PageBackPanel.Parent)
    End Sub

    ' The page-view button folds the strip to its slide bar and back; the row selector
    ' switches between 5 and 3 thumbnails. The first album shown turns the strip on with its
    ' row selector.
    <Fact>
    Public Sub PageViewStrip_ShowHideAndRows()
        Dim f = ProgramFixture.Main
        OpenBig(5)
        If cPublicVar.m_FlagPageViewShow Then f.btnPageView.PerformClick()
        f.NewlyReset(False)
        OpenBig(5)
        Assert.True(cPublicVar.m_FlagPageViewShow)
        Assert.True(f.ComboPicPageViewRow.Visible)
        Dim wide = f.PanelSlideBar.Width

        f.btnPageView.PerformClick()
        Assert.False(cPublicVar.m_FlagPageViewShow)
        Assert.Equal(40, f.PanelSlideBar.Width)
        Assert.All(f.PicPageView, Sub(v) Assert.Null(v))
        Assert.True(f.PagePanel(0).Visible)
        f.btnPageView.PerformClick()
        Assert.Equal(wide, f.PanelSlideBar.Width)

        f.ComboPicPageViewRow.SelectedIndex = 1
        Pump(300)
        Assert.Equal(5, cAlbumLayout.m_PicPageViewRow)
        Dim h5 = f.PicPageView(0).Height
        f.ComboPicPageViewRow.SelectedIndex = 0
        Pump(300)
        Assert.Equal(3, cAlbumLayout.m_PicPageViewRow)
        Assert.True(f.PicPageView(0).Height > h5)
        ' three thumbnails centred on page 1: none before it
        Assert.Equal({False, True, True}, f.PicPageView.Take(3).Select(Function(v) v.Visible))
    End Sub

    ' A new window size lays the page out again to fit; closing keeps the window's place
    ' and size in the settings.
    <Fact>
    Public Sub Window_ResizeLaysOutAgainAndClosingKeepsTheBounds()
        Dim f = OpenBig(2)
        Dim scale = f.PageScale, old = f.Bounds
        f.Bounds = New Rectangle(old.X + 20, old.Y + 30, old.Width - 200, old.Height - 150)
        Pump(500)
        Assert.True(f.PageScale < scale)
        Assert.True(f.PagePanel(0).Bottom <= f.PageBackPanel.ClientSize.Height)

        Dim ini = IO.Path.Combine(cDrawPicture.GetSettingFileFolderPath(), "IxvoRiaOption.ini")
        Raise(f, "OnFormClosing", New FormClosingEventArgs(CloseReason.UserClosing, False))
        Dim lines = IO.File.ReadAllLines(ini, Text.Encoding.GetEncoding("shift_jis"))
        IO.File.Delete(ini)
        Assert.Equal({f.Left, f.Top, f.Width, f.Height}.Select(Function(v) CStr(v)), lines.Skip(2).Take(4))
        f.Bounds = old
        Pump(500)
    End Sub

    ' A tag that is not listed in the tag index is still shown on its picture.
    <Fact>
    Public Sub Tag_ShownWhenNotInTheIndex()
        Dim alm = MakeBigAlbum(2, 1, True)
        ' picture 1's tag: number, has tag info, listed in the index (→ False), tag shown
        EditAlbumFile(IO.Path.Combine(IO.Path.GetDirectoryName(alm), "01テスト.alb"),
                      Sub(lines) lines(Array.IndexOf(lines, "付箋設定") + 3) = "False")
        Dim f = ProgramFixture.Main
        OpenAlbum(alm)
        Assert.True(f.PicTag(0).Visible)
    End Sub

    ' The tag's context menu makes every tag small or standard and redraws them.
    <Fact>
    Public Sub TagMenu_MakesAllTagsSmallOrStandard()
        Dim f = OpenBig(2, 1, True)
        Dim tag = f.PicTag(0)
        Assert.True(tag.Visible)
        Assert.Same(f.mnuPicTag, tag.ContextMenuStrip)
        Dim standard = tag.Width
        f.mnuAllTagSmall.PerformClick()
        Pump(300)
        Assert.All(cPublicVar.m_AlbumPicInfo.Skip(1), Sub(i) Assert.Equal(cPublicVar.EnumTagSize.MM_Small, i.tmpTagIndexInfo.tmpTagSize))
        Assert.True(f.PicTag(0).Width < standard)
        f.mnuAllTagStandard.PerformClick()
        Pump(300)
        Assert.Equal(standard, f.PicTag(0).Width)
    End Sub

End Class
