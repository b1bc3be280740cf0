Partial Public Class frmAlbum

    ' 付箋（写真枠 i の右上に cPictureShow.ShowPicTag が置く）を PagePanel(k) に作る
    Public Sub CreatePicTag(ByVal i As Integer, ByVal k As Integer)
        ' Any control already in slot i is disposed first, so its image and control are released
        ' before the slot is reused. An index past the current upper bound skips this check
        ' because the array is about to grow.
        If i <= cDrawPicture.GetUbound(PicTag, 0) Then
            If Not PicTag(i) Is Nothing Then DisposePicTag(i)
        End If
        ' ReDim Preserve keeps the existing entries and sets the upper bound to exactly i.
        ReDim Preserve PicTag(i)
        PicTag(i) = New PictureBox
        With PicTag(i)
            .Visible = False
            .Tag = i
            .BorderStyle = BorderStyle.None
            .ContextMenuStrip = mnuPicTag
        End With
        PagePanel(k).Controls.Add(PicTag(i))
        ' This puts the tag above the controls already added to the same page panel.
        PicTag(i).BringToFront()
    End Sub

    ' 付箋の右クリックメニュー：表示中のグループの全付箋の大きさを「標準」か「小」にして描き直す
    Private Sub mnuAllTagStandard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAllTagStandard.Click
        SetAllTagSize(EnumTagSize.MM_Standard)
    End Sub

    Private Sub mnuAllTagSmall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAllTagSmall.Click
        SetAllTagSize(EnumTagSize.MM_Small)
    End Sub

    Private Sub SetAllTagSize(ByVal TagSize As EnumTagSize)
        ' Nothing changes while a redraw or print preparation is running, because both set these
        ' flags.
        If cAlbumLayout.m_FlagDraw Then Exit Sub
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        ' The loop starts at 1, so element 0 is never touched. With an upper bound of 0 no size
        ' changes, but PictureRenewal still redraws.
        For i As Integer = 1 To cDrawPicture.GetUbound(m_AlbumPicInfo, 0)
            m_AlbumPicInfo(i).tmpTagIndexInfo.tmpTagSize = TagSize
        Next
        cAlbum1.PictureRenewal()
    End Sub

    Public Sub DisposePicTag(ByVal i As Integer)
        ' An empty slot is ignored, so callers need not check it first. The index must still be
        ' within the array bounds.
        If PicTag(i) Is Nothing Then Exit Sub
        If Not PicTag(i).Image Is Nothing Then PicTag(i).Image.Dispose()
        PicTag(i).Dispose()
        PicTag(i) = Nothing
    End Sub

    ' アルバムデータを消して新規の状態に戻した後の画面。FlagShow が False なら起動直後と同じく
    ' ページとページビューを隠して案内（lblMessage）を出し、次に読むアルバムを初めての表示として扱う
    Public Sub NewlyReset(ByVal FlagShow As Boolean)
        FlagAlbumDataOnceShow = FlagShow
        FlagLayoutChange = True
        OldKosuL = 0
        OldKosuR = 0
        ' The left page number starts at 0 in spread layout and at 1 in single layout.
        If LayoutType = LayoutPage.DoublePage Then m_PageNumL = 0 Else m_PageNumL = 1
        ' With FlagShow True only the counters above are reset, and the page controls stay as they
        ' are.
        If FlagShow Then Exit Sub

        For i As Integer = 0 To 1
            If PagePanel(i) IsNot Nothing Then PagePanel(i).Visible = False
            If PageStripe(i) IsNot Nothing Then PageStripe(i).Visible = False
            If LabelPageNum(i) IsNot Nothing Then LabelPageNum(i).Visible = False
        Next
        If txtLeftPageNum IsNot Nothing Then txtLeftPageNum.Visible = False
        If txtRightPageNum IsNot Nothing Then txtRightPageNum.Visible = False
        LabelAlbumData.Visible = False
        LabelGroupName.Visible = False
        DisposePicPageView()
        lblMessage.Visible = True
        lblMessage.BringToFront()
    End Sub

    ' ページビュー欄の表示の切替え、段数の変更、ウインドウの大きさの変更の後に、ページビュー欄の幅を
    ' 合わせ、残りの広さにアルバムのページを並べ直して描き直す
    Public Sub OnlyAlbumShow()
        If cAlbumLayout.m_FlagDraw Then Exit Sub
        If cAlbumLayout.m_FlagPrePrint Then Exit Sub
        SetPageSlideBar()
        ComboPicPageViewRowVisible(m_FlagPageViewShow)
        ' The slide bar and page view row are updated even before any album has been shown. Layout
        ' and redraw wait until FlagAlbumDataOnceShow is set.
        If Not FlagAlbumDataOnceShow Then Exit Sub
        LayoutChange(False)
        CreatePicPageView_Arrange()
        ' Holding m_FlagDraw True during the redraw makes the guarded handlers, including this
        ' one, return at once.
        cAlbumLayout.m_FlagDraw = True
        cAlbum1.PictureRenewal()
        cAlbumLayout.m_FlagDraw = False
    End Sub

    ' 縮小アイコン（タイトルバーの小さいアイコン）の大きさ
    Private Sub SetSmallIconSize()
        emSmallIconWidth = SystemInformation.SmallIconSize.Width
        emSmallIconHeight = SystemInformation.SmallIconSize.Height
    End Sub

End Class
