' Drives the album window's tab strip, page slider and per-page child controls. A tab change,
' whether the user picks a tab or SetTabIndex is called, funnels into SetTabControl. Under a
' drawing flag and a window lock, SetTabControl loads the new tab's album data, moves the shared
' PageBackPanel onto the new tab page and relays out the pages. The shared flags FlagTab,
' FlagTabControl2Changed and cAlbumLayout.m_FlagDraw keep these paths from re-entering one
' another, and they make TabControl2_Selecting refuse a new tab mid-switch. Each Create and
' Dispose pair builds or tears down hidden picture, title, comment, header, footer or ExMamezu
' controls on the page panels, adding and removing the same event handlers, and a drop on any of
' them goes to OpenDragDropAlbumFile.
Partial Public Class frmAlbum
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs when the selected tab changes. FlagTab is True only inside SetTabIndex, which makes its
    ''' own SetTabControl call, so a programmatic change is ignored here; pre-print also blocks the
    ''' switch.
    ''' </summary>
    Private Sub TabControl2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If FlagTab = True Then Exit Sub
        If cAlbumLayout.m_FlagPrePrint = True Then Exit Sub

        ' Held False during the switch so TabControl2_Selecting cancels any further tab pick until
        ' the new tab is fully set up; emOldAlbumTabIndex supplies the tab being left, and True
        ' asks for its data to be restored first.
        FlagTabControl2Changed = False
        Call SetTabControl(CType(sender, CustomTabControl), CType(sender, CustomTabControl).SelectedIndex, emOldAlbumTabIndex, True)
        ' PagePanelSelect and the header/footer refresh run after SetTabControl so they act on the
        ' new tab's pages.
        PagePanelSelect()
        cAlbum1.HeaderFooterRefresh() 'フッダー位置調整
        FlagTabControl2Changed = True
    End Sub

    ''' <summary>
    ''' Shows a tooltip with the group name when the hovered tab's caption does not match the group
    ''' name plus picture count, and only re-evaluates when the cursor moves onto a different tab.
    ''' m_MouseOnTabIndex and m_OldTabIndex on cAlbumMultiShow carry the hover state between calls.
    ''' </summary>
    Private Sub TabControl2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim tmpButton As MouseButtons, tmpPoint As Point, tmpNum As Integer, tmpName As String

        tmpButton = e.Button
        ' The mouse position is converted to screen coordinates for IsCursorOnTab.
        tmpPoint = CType(sender, CustomTabControl).PointToScreen(New Point(e.X, e.Y))

        If FlagFormShown = False Then Exit Sub

        ' Hover tracking is done only when no button is held, so a drag leaves the tooltip state
        ' alone.
        If tmpButton = MouseButtons.None Then  'マウスボタンが押されていない時
            'カーソル位置のタブを調べる
            tmpNum = -1
            ' tmpNum is seeded with -1, the value the rest of the method treats as no tab under
            ' the cursor.
            Call cAlbumMultiShow.IsCursorOnTab(CType(sender, CustomTabControl), tmpPoint.X, tmpPoint.Y, tmpNum)

            ' Leaving the previously hovered tab clears the tooltip so a stale name is not shown
            ' over another tab.
            If tmpNum <> cAlbumMultiShow.m_OldTabIndex Then
                '前に表示したタブと異なるタブの場合
                ToolTip1.SetToolTip(CType(sender, CustomTabControl), String.Empty)
            End If

            If tmpNum <> -1 Then
                ' The caption check runs once per entry into a tab, not on every mouse move.
                If tmpNum <> cAlbumMultiShow.m_MouseOnTabIndex Then
                    Dim intPicNum As Integer, strPicNum As String
                    ' The expected caption is the group name plus the picture count in
                    ' parentheses; for example, a group named Trip with 12 pictures gives Trip
                    ' (12), while a count of 0 or less adds no suffix.
                    intPicNum = cAlbumMultiShow.GetPicFileNum(tmpNum, False)
                    If intPicNum > 0 Then
                        strPicNum = Space(1) & "(" & intPicNum.ToString & ")"
                    Else
                        strPicNum = String.Empty
                    End If
                    tmpName = cAlbumMultiShow.GetAlbumGroupName(tmpNum) & strPicNum

                    ' A tooltip is set only when the tab's own text differs from that expected
                    ' caption, and it then shows the group name without the count.
                    If tmpName <> CType(sender, CustomTabControl).TabPages.Item(tmpNum).Text Then
                        ToolTip1.SetToolTip(CType(sender, CustomTabControl), cAlbumMultiShow.GetAlbumGroupName(tmpNum))
                    End If

                    cAlbumMultiShow.m_MouseOnTabIndex = tmpNum
                End If
            Else
                ' Off every tab, the hover index is reset so that re-entering any tab, even the
                ' same one, evaluates its tooltip again.
                cAlbumMultiShow.m_MouseOnTabIndex = -1
                ToolTip1.SetToolTip(TabControl2, String.Empty)
            End If

            ' Remembered so the next move can detect a change of tab.
            cAlbumMultiShow.m_OldTabIndex = tmpNum
        End If
    End Sub

    Private Sub TabControl2_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Public way to switch album tabs. FlagTab is raised before SelectedIndex is set so
    ''' TabControl2_SelectedIndexChanged skips the change, and SetTabControl is then called directly
    ''' with the caller's old index and restore choice.
    ''' </summary>
    Public Sub SetTabIndex(ByVal tmpNewTabIndex As Integer, ByVal tmpOldTabIndex As Integer, ByVal FlagRestore As Boolean)
        '-----------------------------------------------
        'アルバムタブインデックス設定
        '-----------------------------------------------

        FlagTab = True
        TabControl2.SelectedIndex = tmpNewTabIndex
        cAlbumMultiShow.m_AlbumTabIndex = tmpNewTabIndex
        SetTabControl(TabControl2, tmpNewTabIndex, tmpOldTabIndex, FlagRestore)
        FlagTab = False

    End Sub


    ''' <summary>
    ''' Cancels a user tab pick while a switch is still in progress, while pages are being drawn
    ''' (m_FlagDraw, set by SetTabControl), during pre-print, or while an album is being saved or
    ''' opened.
    ''' </summary>
    Private Sub TabControl2_Selecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs)
        If FlagTabControl2Changed = False Or cAlbumLayout.m_FlagDraw = True Or cAlbumLayout.m_FlagPrePrint = True _
            Or mFileOpenNew.m_FlagAlbumSaveOrOpenBusy = True Then
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Does the work of a tab switch. m_FlagDraw stays True for the whole run, which blocks
    ''' TabControl2_Selecting. The tab control's window is locked via cDrawPicture.LockWindow and
    ''' released with 0 at the end, so the intermediate steps are not painted.
    ''' </summary>
    Private Sub SetTabControl(ByVal tabcontrol As CustomTabControl, ByVal tmpNewTabIndex As Integer, ByVal tmpOldTabIndex As Integer, ByVal FlagRestore As Boolean)

        cAlbumLayout.m_FlagDraw = True

        'TabControl2のハンドルをロックする
        cDrawPicture.LockWindow(tabcontrol.Handle.ToInt32)

        ' The old tab is passed to AlbumMultiShowRestoreData only when restore is requested and
        ' the old index is a real tab, 0 to m_AlbumTabNum-1; an index of -1 or one out of range
        ' skips it.
        If FlagRestore = True Then
            If tmpOldTabIndex >= 0 And tmpOldTabIndex <= cAlbumMultiShow.m_AlbumTabNum - 1 Then
                Call cAlbumMultiShow.AlbumMultiShowRestoreData(tmpOldTabIndex)
            End If
        End If

        ' The new index is stored before AlbumMultiShowSetData and SetAlbumPage run, so both see
        ' the new tab as current.
        cAlbumMultiShow.m_AlbumTabIndex = tmpNewTabIndex

        Call cAlbumMultiShow.AlbumMultiShowSetData(tmpNewTabIndex)

        Call SetAlbumPage(tmpNewTabIndex, tmpOldTabIndex)

        Call cAlbum1.SetAlbumAttribute()

        ' Page relayout and picture renewal happen only once album data has been shown;
        ' FlagLayoutChange is set before LayoutChange is called.
        If FlagAlbumDataOnceShow = True Then
            FlagLayoutChange = True
            Call LayoutChange(True)
            Call CreatePicPageView_Arrange()

            cAlbum1.PictureRenewal()


        End If

        'ロックしていたZオーダーを再会する
        cDrawPicture.LockWindow(0)

        tabcontrol.Refresh()

        ' Remembered as the old index that TabControl2_SelectedIndexChanged passes to the next
        ' switch.
        emOldAlbumTabIndex = cAlbumMultiShow.m_AlbumTabIndex
        cAlbumLayout.m_FlagDraw = False
    End Sub
    ''' <summary>
    ''' Moves the single PageBackPanel from the old tab page to the new one, so the page area
    ''' appears inside the selected tab. Indices outside the tab page range are skipped, and On
    ''' Error Resume Next lets any other error pass silently.
    ''' </summary>
    Private Sub SetAlbumPage(ByVal tmpNewTabIndex As Integer, ByVal tmpOldTabIndex As Integer)
        On Error Resume Next
        If tmpOldTabIndex >= 0 And tmpOldTabIndex <= TabControl2.TabPages.Count - 1 Then
            TabControl2.TabPages.Item(tmpOldTabIndex).Controls.Remove(PageBackPanel)
        End If

        If tmpNewTabIndex >= 0 And tmpNewTabIndex <= TabControl2.TabPages.Count - 1 Then
            TabControl2.TabPages.Item(tmpNewTabIndex).Controls.Add(PageBackPanel)
        End If
    End Sub


    ''' <summary>
    ''' Creates the hidden, read-only comment box with index i on page panel k. A box already at i
    ''' is disposed first, so calling this again for the same i replaces the box and unhooks the old
    ''' one's handlers.
    ''' </summary>
    Public Sub CreateComment(ByVal i As Integer, ByVal k As Integer)
        With ExComment
            ' The slot is read only when i lies within the bound from cDrawPicture.GetUbound,
            ' which keeps the lookup in range before the array is resized.
            If i <= cDrawPicture.GetUbound(ExComment, 0) Then
                If Not ExComment(i) Is Nothing Then DisposeComment(i)
            End If
            ' ReDim Preserve sets the upper bound to exactly i, so entries 0 to i-1 are kept and
            ' anything above i is dropped from the array. For example, with a bound of 5,
            ' CreateComment(3, k) leaves a bound of 3, so creating boxes in ascending order keeps
            ' the earlier ones.
            ReDim Preserve ExComment(i)
            ExComment(i) = New RichTextBoxEx
            With ExComment(i)
                .Visible = False
                .ReadOnly = True
                .AllowDrop = True
                ' Tag holds the index so event handlers can map a sender back to its slot.
                .Tag = i
                .ScrollBars = RichTextBoxScrollBars.None
                .BackColor = Color.White
                .BorderStyle = BorderStyle.None
                .Multiline = True
            End With

            With ExComment(i)
                ' BringToFront places the box above the panel's other children.
                PagePanel(k).Controls.Add(ExComment(i))
                .BringToFront()
            End With

            ' A drop on the box opens an album file via OpenDragDropAlbumFile; DrawTextBoxLine
            ' lets ExComment_DrawTextBoxLine draw lines over the text.
            AddHandler ExComment(i).DragDrop, AddressOf ExComment_DragDrop
            AddHandler ExComment(i).DragOver, AddressOf ExComment_DragOver
            AddHandler ExComment(i).DragEnter, AddressOf ExComment_DragEnter
            AddHandler ExComment(i).DragLeave, AddressOf ExComment_DragLeave
            AddHandler ExComment(i).DrawTextBoxLine, AddressOf ExComment_DrawTextBoxLine
            AddHandler ExComment(i).GiveFeedback, AddressOf ExComment_GiveFeedback
        End With
    End Sub
    ''' <summary>
    ''' Removes exactly the handlers CreateComment added, then disposes the box and clears the slot;
    ''' the array keeps its size. An empty slot is left as it is.
    ''' </summary>
    Public Sub DisposeComment(ByVal i As Integer)
        If ExComment(i) Is Nothing Then Exit Sub
        With ExComment(i)
            RemoveHandler ExComment(i).DragDrop, AddressOf ExComment_DragDrop
            RemoveHandler ExComment(i).DragOver, AddressOf ExComment_DragOver
            RemoveHandler ExComment(i).DragEnter, AddressOf ExComment_DragEnter
            RemoveHandler ExComment(i).DragLeave, AddressOf ExComment_DragLeave
            RemoveHandler ExComment(i).DrawTextBoxLine, AddressOf ExComment_DrawTextBoxLine
            RemoveHandler ExComment(i).GiveFeedback, AddressOf ExComment_GiveFeedback

            .Dispose()
            ExComment(i) = Nothing
        End With
    End Sub
    Private Sub ExComment_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs)

    End Sub
    Private Sub ExComment_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        OpenDragDropAlbumFile(e)
    End Sub
    Private Sub ExComment_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
    End Sub
    Private Sub ExComment_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        SetDragDropEffect(e)
    End Sub
    Private Sub ExComment_DragLeave(ByVal sender As Object, ByVal e As EventArgs)

    End Sub
    ''' <summary>
    ''' Lines are drawn into the comment box only while cPublicVar.m_FlagCommentKeisenDraw is set,
    ''' using the page's current PageScale.
    ''' </summary>
    Private Sub ExComment_DrawTextBoxLine(ByVal sender As Object) '新
        If cPublicVar.m_FlagCommentKeisenDraw = True Then
            Call cAlbum1.CommentDrawLine(CType(sender, RichTextBoxEx), PageScale, False)
        End If
    End Sub
    ''' <summary>
    ''' Draws the round-number title for the title box that raised the event, using the font
    ''' settings of the page that box belongs to. The box's Tag is its caption index, which
    ''' GetPicNumFromIndex turns into a picture number.
    ''' </summary>
    Private Sub ExTitle_DrawTextBoxLine(ByVal sender As Object)
        Dim tmpNum As Integer
        tmpNum = CType(sender, RichTextBoxEx).Tag     'キャプション番号を取得
        Dim tmpPicNum As Integer
        tmpPicNum = cAlbum1.GetPicNumFromIndex(tmpNum)

        If cAlbum1.IsTitleRoundNumber(tmpPicNum) = True Then
            Dim blnUL As Boolean, LColor As Integer, tmpPageNum As Integer
            Dim tmpFontScale As Single, tmpFontName As String, tmpBold As Integer

            Dim intLeftKosu As Integer
            intLeftKosu = cPageAttribute.GetKosu(cPublicVar.m_PageNumL)
            ' In single-page layout every box is on the left page. In double-page layout, indices
            ' below the left page's count from GetKosu belong to the left page and the rest to the
            ' next page; for example, with 4 boxes on left page 6, index 3 uses page 6 and index 5
            ' uses page 7.
            If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
                tmpPageNum = cPublicVar.m_PageNumL
            ElseIf tmpNum < intLeftKosu Then
                tmpPageNum = cPublicVar.m_PageNumL
            Else
                tmpPageNum = cPublicVar.m_PageNumL + 1
            End If

            Dim tmpFontNum As Integer
            tmpFontNum = cPageAttribute.GetTitleFontName(tmpPageNum)

            tmpFontName = mFontName.GetFontNameArray(tmpFontNum)
            ' The size comes from the box's current font, not from the page settings.
            tmpFontScale = CType(sender, RichTextBoxEx).Font.Size

            LColor = cAlbum1.GetAlbumRGBColor(cPageAttribute.GetTitleFontColor(tmpPageNum))
            If cPageAttribute.GetTitleULine(tmpPageNum) = True Then
                blnUL = True
            Else
                blnUL = False
            End If

            ' 700 and 400 are the standard bold and normal font weights.
            If cPageAttribute.GetTitleFontBold(tmpPageNum) = True Then tmpBold = 700 Else tmpBold = 400

            ' The text drawn is cPublicVar.TitleArray for the picture number, not the box's own
            ' text.
            Call cAlbum1.TitleDrawRoundNumber(CType(sender, RichTextBoxEx), cPublicVar.TitleArray(tmpPicNum), tmpFontScale, tmpFontName, LColor, blnUL, tmpBold)

        End If
    End Sub

    ''' <summary>
    ''' Header and footer boxes share one drawing routine, told apart by the EnumPHFTC value.
    ''' </summary>
    Private Sub TextHeader_DrawTextBoxLine(ByVal sender As Object)
        Call cAlbum1.DrawHeaderFooterLogo(CType(sender, RichTextBoxEx), cPublicVar.EnumPHFTC.mm_TextHeader)
    End Sub
    Private Sub TextFooter_DrawTextBoxLine(ByVal sender As Object)
        Call cAlbum1.DrawHeaderFooterLogo(CType(sender, RichTextBoxEx), cPublicVar.EnumPHFTC.mm_TextFooter)
    End Sub

    ''' <summary>
    ''' Follows the same pattern as CreateComment, for a plain PictureBox in ExMamezu. Any box
    ''' already at i is disposed, the array is resized to bound i, and the new hidden box is added
    ''' on page panel k with its drag and Paint handlers.
    ''' </summary>
    Public Sub CreateExMamezu(ByVal i As Integer, ByVal k As Integer) '豆図
        With ExMamezu
            If i <= cDrawPicture.GetUbound(ExMamezu, 0) Then
                If Not ExMamezu(i) Is Nothing Then DisposeExMamezu(i)
            End If
            ReDim Preserve ExMamezu(i)
            ExMamezu(i) = New PictureBox
            With ExMamezu(i)
                .Visible = False
                .Tag = i
                .BackColor = Color.White
                .BorderStyle = BorderStyle.None
            End With

            With ExMamezu(i)
                PagePanel(k).Controls.Add(ExMamezu(i))
                .BringToFront()
            End With

            AddHandler ExMamezu(i).DragDrop, AddressOf ExMamezu_DragDrop
            AddHandler ExMamezu(i).DragEnter, AddressOf ExMamezu_DragEnter
            AddHandler ExMamezu(i).DragLeave, AddressOf ExMamezu_DragLeave
            AddHandler ExMamezu(i).DragOver, AddressOf ExMamezu_DragOver
            AddHandler ExMamezu(i).Paint, AddressOf ExMamezu_Paint
            AddHandler ExMamezu(i).GiveFeedback, AddressOf ExMamezu_GiveFeedback
        End With

    End Sub

    ''' <summary>
    ''' Must remove the same six handlers CreateExMamezu adds; the slot is set to Nothing but the
    ''' array is not shrunk.
    ''' </summary>
    Public Sub DisposeExMamezu(ByVal i As Integer)
        If ExMamezu(i) Is Nothing Then Exit Sub
        With ExMamezu(i)
            RemoveHandler ExMamezu(i).DragDrop, AddressOf ExMamezu_DragDrop
            RemoveHandler ExMamezu(i).DragEnter, AddressOf ExMamezu_DragEnter
            RemoveHandler ExMamezu(i).DragLeave, AddressOf ExMamezu_DragLeave
            RemoveHandler ExMamezu(i).DragOver, AddressOf ExMamezu_DragOver
            RemoveHandler ExMamezu(i).Paint, AddressOf ExMamezu_Paint
            RemoveHandler ExMamezu(i).GiveFeedback, AddressOf ExMamezu_GiveFeedback

            .Dispose()
            ExMamezu(i) = Nothing
        End With
    End Sub
    Private Sub ExMamezu_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs)

    End Sub
    Private Sub ExMamezu_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        OpenDragDropAlbumFile(e)
    End Sub
    Private Sub ExMamezu_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        SetDragDropEffect(e)
    End Sub
    Private Sub ExMamezu_DragLeave(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
    Private Sub ExMamezu_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)

    End Sub

    Private Sub ExMamezu_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy = True Then Exit Sub
        Dim tmpNum As Integer
        tmpNum = CType(sender, PictureBox).Tag

    End Sub

    ''' <summary>
    ''' Counts the image files directly inside a folder, ignoring subfolders, by their extension.
    ''' Returns 0 when the folder does not exist.
    ''' </summary>
    Public Function FileCount(ByVal strFolderPath As String) As Integer

        Dim strFiles As String()
        Dim i As Integer
        Dim fileKakushi As String
        Dim intCount As Integer

        intCount = 0
        ' A separator is appended when the path does not already end in one; the path must be
        ' non-empty for this last-character check.
        If strFolderPath.Substring(strFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
            strFolderPath = strFolderPath & m_strPathSeparatorChar
        End If

        If My.Computer.FileSystem.DirectoryExists(strFolderPath) = False Then Return intCount

        strFiles = System.IO.Directory.GetFiles(strFolderPath, "*", System.IO.SearchOption.TopDirectoryOnly)

        If strFiles Is Nothing Then
        Else '名前があるので

            For i = 0 To strFiles.Length - 1
                ' A file counts only when the value from GetKAKUTYOSI equals one of the seven
                ' upper-case entries; for example, a folder holding a.JPG, b.PNG and c.TXT gives
                ' 2.
                fileKakushi = GetKAKUTYOSI(strFiles(i))
                Select Case fileKakushi
                    Case ".JPG", ".JPEG", ".BMP", ".GIF", ".PNG", ".TIF", ".TIFF"
                        intCount = intCount + 1

                End Select

            Next

        End If
        Return intCount
    End Function

    ''' <summary>
    ''' Creates the picture box with index i on page panel k, using CreateComment's
    ''' replace-then-ReDim pattern; unlike the text boxes, it also handles MouseDown and Paint.
    ''' </summary>
    Public Sub CreateExPic(ByVal i As Integer, ByVal k As Integer)
        With ExPic
            If i <= cDrawPicture.GetUbound(ExPic, 0) Then
                If Not ExPic(i) Is Nothing Then DisposeExPic(i)
            End If
            ReDim Preserve ExPic(i)
            ExPic(i) = New PictureBoxEx
            With ExPic(i)
                .Visible = False
                ' AllowDrop lets files be dropped straight onto a picture.
                .AllowDrop = True
                .Tag = i
                .BackColor = Color.White
                .BorderStyle = BorderStyle.None
            End With

            With ExPic(i)
                PagePanel(k).Controls.Add(ExPic(i))
                .BringToFront()
            End With

            AddHandler ExPic(i).DragDrop, AddressOf ExPic_DragDrop
            AddHandler ExPic(i).DragEnter, AddressOf ExPic_DragEnter
            AddHandler ExPic(i).DragLeave, AddressOf ExPic_DragLeave
            AddHandler ExPic(i).DragOver, AddressOf ExPic_DragOver
            AddHandler ExPic(i).Paint, AddressOf ExPic_Paint
            AddHandler ExPic(i).GiveFeedback, AddressOf ExPic_GiveFeedback
            AddHandler ExPic(i).MouseDown, AddressOf ExPic_MouseDown
        End With

    End Sub

    ''' <summary>
    ''' Must mirror the seven handlers that CreateExPic adds.
    ''' </summary>
    Public Sub DisposeExPic(ByVal i As Integer)
        If ExPic(i) Is Nothing Then Exit Sub
        With ExPic(i)
            RemoveHandler ExPic(i).DragDrop, AddressOf ExPic_DragDrop
            RemoveHandler ExPic(i).DragEnter, AddressOf ExPic_DragEnter
            RemoveHandler ExPic(i).DragLeave, AddressOf ExPic_DragLeave
            RemoveHandler ExPic(i).DragOver, AddressOf ExPic_DragOver
            RemoveHandler ExPic(i).Paint, AddressOf ExPic_Paint
            RemoveHandler ExPic(i).GiveFeedback, AddressOf ExPic_GiveFeedback
            RemoveHandler ExPic(i).MouseDown, AddressOf ExPic_MouseDown

            .Dispose()
            ExPic(i) = Nothing
        End With
    End Sub
    ''' <summary>
    ''' Clicking a picture moves focus to PageBackPanel.
    ''' </summary>
    Private Sub ExPic_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        PageBackPanel.Select()
    End Sub
    Private Sub ExPic_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs)

    End Sub
    Private Sub ExPic_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        OpenDragDropAlbumFile(e)
    End Sub
    Private Sub ExPic_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        SetDragDropEffect(e)
    End Sub
    Private Sub ExPic_DragLeave(ByVal sender As Object, ByVal e As EventArgs)

    End Sub
    Private Sub ExPic_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)

    End Sub

    ''' <summary>
    ''' Painting is skipped while an album is being saved or opened; otherwise
    ''' cPictureShow.PaintPicture draws the picture for index Tag into the box's Graphics.
    ''' </summary>
    Private Sub ExPic_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy = True Then Exit Sub
        Dim tmpNum As Integer = CType(sender, PictureBoxEx).Tag
        Call cPictureShow.PaintPicture(e.Graphics, tmpNum)

    End Sub

    ''' <summary>
    ''' Creates the title box with index i on page panel k in the same way as CreateComment; its
    ''' DrawTextBoxLine handler is ExTitle_DrawTextBoxLine, which draws round-number titles.
    ''' </summary>
    Public Sub CreateTitle(ByVal i As Integer, ByVal k As Integer)
        With ExTitle
            If i <= cDrawPicture.GetUbound(ExTitle, 0) Then
                If Not ExTitle(i) Is Nothing Then DisposeTitle(i)
            End If

            ReDim Preserve ExTitle(i)
            ExTitle(i) = New RichTextBoxEx
            With ExTitle(i)
                .Visible = False
                .ReadOnly = True
                .AllowDrop = True
                .Tag = i
                .ScrollBars = RichTextBoxScrollBars.None
                .BackColor = Color.White
                .BorderStyle = BorderStyle.None
                .Multiline = True
            End With

            With ExTitle(i)
                PagePanel(k).Controls.Add(ExTitle(i))
                .BringToFront()
            End With

            AddHandler ExTitle(i).DragDrop, AddressOf ExTitle_DragDrop
            AddHandler ExTitle(i).DragOver, AddressOf ExTitle_DragOver
            AddHandler ExTitle(i).DragEnter, AddressOf ExTitle_DragEnter
            AddHandler ExTitle(i).DragLeave, AddressOf ExTitle_DragLeave
            AddHandler ExTitle(i).GiveFeedback, AddressOf ExTitle_GiveFeedback
            AddHandler ExTitle(i).DrawTextBoxLine, AddressOf ExTitle_DrawTextBoxLine
        End With
    End Sub

    ''' <summary>
    ''' Removes the six handlers CreateTitle adds before disposing the box.
    ''' </summary>
    Public Sub DisposeTitle(ByVal i As Integer)
        If ExTitle(i) Is Nothing Then Exit Sub
        With ExTitle(i)
            RemoveHandler ExTitle(i).DragDrop, AddressOf ExTitle_DragDrop
            RemoveHandler ExTitle(i).DragOver, AddressOf ExTitle_DragOver
            RemoveHandler ExTitle(i).DragEnter, AddressOf ExTitle_DragEnter
            RemoveHandler ExTitle(i).DragLeave, AddressOf ExTitle_DragLeave
            RemoveHandler ExTitle(i).GiveFeedback, AddressOf ExTitle_GiveFeedback
            RemoveHandler ExTitle(i).DrawTextBoxLine, AddressOf ExTitle_DrawTextBoxLine

            .Dispose()
            ExTitle(i) = Nothing
        End With
    End Sub
    Private Sub ExTitle_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs)
    End Sub

    Private Sub ExTitle_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        OpenDragDropAlbumFile(e)
    End Sub
    Private Sub ExTitle_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        SetDragDropEffect(e)
    End Sub
    Private Sub ExTitle_DragLeave(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
    Private Sub ExTitle_DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
    End Sub

    ''' <summary>
    ''' Creates the header box for page panel i, so the same index picks both the array slot and the
    ''' panel. TextHeader is not resized here, so it must already have a slot at i.
    ''' </summary>
    Public Sub CreateHeader(ByVal i As Integer)
        With TextHeader
            If i <= cDrawPicture.GetUbound(TextHeader, 0) Then
                If Not TextHeader(i) Is Nothing Then DisposeHeader(i)
            End If
            TextHeader(i) = New RichTextBoxEx
            With TextHeader(i)
                .Visible = False
                .ReadOnly = True
                .Tag = i
                .ScrollBars = RichTextBoxScrollBars.None
                .BackColor = Color.White
                .BorderStyle = BorderStyle.None
                .Multiline = True
            End With

            With TextHeader(i)
                PagePanel(i).Controls.Add(TextHeader(i))
                .BringToFront()
            End With
            AddHandler TextHeader(i).DragDrop, AddressOf TextHeader_DragDrop
            AddHandler TextHeader(i).DragEnter, AddressOf TextHeader_DragEnter
            AddHandler TextHeader(i).GiveFeedback, AddressOf TextHeader_GiveFeedback
            AddHandler TextHeader(i).DrawTextBoxLine, AddressOf TextHeader_DrawTextBoxLine
        End With

    End Sub
    ''' <summary>
    ''' Mirrors the four handlers CreateHeader adds.
    ''' </summary>
    Public Sub DisposeHeader(ByVal i As Integer)
        If TextHeader(i) Is Nothing Then Exit Sub
        With TextHeader(i)
            RemoveHandler TextHeader(i).DragDrop, AddressOf TextHeader_DragDrop
            RemoveHandler TextHeader(i).DragEnter, AddressOf TextHeader_DragEnter
            RemoveHandler TextHeader(i).GiveFeedback, AddressOf TextHeader_GiveFeedback
            RemoveHandler TextHeader(i).DrawTextBoxLine, AddressOf TextHeader_DrawTextBoxLine

            .Dispose()
            TextHeader(i) = Nothing
        End With
    End Sub
    Private Sub TextHeader_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs)
    End Sub
    Private Sub TextHeader_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        OpenDragDropAlbumFile(e)
    End Sub
    Private Sub TextHeader_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        SetDragDropEffect(e)
    End Sub

    ''' <summary>
    ''' Works like CreateHeader for the footer: one box per page panel i, and TextFooter must
    ''' already have a slot at i.
    ''' </summary>
    Public Sub CreateFooter(ByVal i As Integer)
        With TextFooter
            If i <= cDrawPicture.GetUbound(TextFooter, 0) Then
                If Not TextFooter(i) Is Nothing Then DisposeFooter(i)
            End If
            TextFooter(i) = New RichTextBoxEx
            With TextFooter(i)
                .Visible = False
                .ReadOnly = True
                .Tag = i
                .ScrollBars = RichTextBoxScrollBars.None
                .BackColor = Color.White
                .BorderStyle = BorderStyle.None
                .Multiline = True
            End With
            With TextFooter(i)
                PagePanel(i).Controls.Add(TextFooter(i))
                .BringToFront()
            End With
            AddHandler TextFooter(i).DragDrop, AddressOf TextFooter_DragDrop
            AddHandler TextFooter(i).DragEnter, AddressOf TextFooter_DragEnter
            AddHandler TextFooter(i).GiveFeedback, AddressOf TextFooter_GiveFeedback
            AddHandler TextFooter(i).DrawTextBoxLine, AddressOf TextFooter_DrawTextBoxLine
        End With
    End Sub
    ''' <summary>
    ''' Mirrors the four handlers CreateFooter adds.
    ''' </summary>
    Public Sub DisposeFooter(ByVal i As Integer)
        If TextFooter(i) Is Nothing Then Exit Sub
        With TextFooter(i)
            RemoveHandler TextFooter(i).DragDrop, AddressOf TextFooter_DragDrop
            RemoveHandler TextFooter(i).DragEnter, AddressOf TextFooter_DragEnter
            RemoveHandler TextFooter(i).GiveFeedback, AddressOf TextFooter_GiveFeedback
            RemoveHandler TextFooter(i).DrawTextBoxLine, AddressOf TextFooter_DrawTextBoxLine

            .Dispose()
            TextFooter(i) = Nothing
        End With
    End Sub
    Private Sub TextFooter_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs)
    End Sub
    Private Sub TextFooter_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        OpenDragDropAlbumFile(e)
    End Sub
    Private Sub TextFooter_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        SetDragDropEffect(e)
    End Sub

    ''' <summary>
    ''' Hovering over the slider strip gives it focus.
    ''' </summary>
    Private Sub PicSlideBar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        CType(sender, PictureBox).Select()

    End Sub

    ''' <summary>
    ''' Clicking the slider strip jumps to a page by position. Between the bottom of the first-page
    ''' button and the last point where the slide button still fits above the last-page button, the
    ''' button moves to the click and the page comes from GetPageNumFromSliderButtonPos. In the band
    ''' just above the last-page button, the last page is shown. Clicks outside both bands do
    ''' nothing.
    ''' </summary>
    Private Sub PicSlideBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim tmpPageNum As Integer


        ' For example, with PanelLastPageButton.Top at 300 and a slide button 20 high, a click at
        ' y 250 takes this branch, while one at y 290 goes to page m_TotalpageNum.
        If e.Y >= (PanelFirstPageButton.Top + PanelFirstPageButton.Height) And e.Y <= (PanelLastPageButton.Top - PanelSlideButton.Height) Then
            PanelSlideButton.Top = e.Y
            tmpPageNum = GetPageNumFromSliderButtonPos()
            ToolTip1.SetToolTip(PanelSlideButton, tmpPageNum.ToString)
            Call PanelPageMove(tmpPageNum)

        ElseIf e.Y > (PanelLastPageButton.Top - PanelSlideButton.Height) And e.Y <= PanelLastPageButton.Top Then
            PanelSlideButton.Top = e.Y
            ToolTip1.SetToolTip(PanelSlideButton, cPublicVar.m_TotalpageNum.ToString)
            Call PanelPageMove(cPublicVar.m_TotalpageNum)
        End If

    End Sub

    Private Sub PanelSlideButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Shows or hides the page area as a whole: the index labels, the left page's panel, number
    ''' box, label and stripe, LabelAlbumData, and the right page's matching set. The right page is
    ''' always hidden in single-page layout or when m_PageNumL equals m_TotalpageNum. In double-page
    ''' layout, the left page is hidden when m_PageNumL is 0.
    ''' </summary>
    Private Sub AlbumPageVisibleChange(ByVal blnWk As Boolean)
        Dim j As Integer

        For j = 0 To cDrawPicture.GetUbound(LabelIndex, 0)
            If LabelIndex(j) Is Nothing = False Then
                LabelIndex(j).Visible = blnWk
            End If
        Next

        ' When hiding a double-page spread at the first or last page, PageBackPanel is repainted
        ' with FlagPageBackPanelPaint set; the flag is True only for the duration of the
        ' synchronous Refresh.
        If blnWk = False Then
            If LayoutType = LayoutPage.DoublePage Then
                If m_PageNumL = 0 Or m_PageNumL = m_TotalpageNum Then
                    FlagPageBackPanelPaint = True
                    PageBackPanel.Refresh()
                    FlagPageBackPanelPaint = False
                End If
            End If
        End If

        If PagePanel(0) Is Nothing = False Then PagePanel(0).Visible = blnWk
        If Not txtLeftPageNum Is Nothing Then txtLeftPageNum.Visible = blnWk
        If Not LabelPageNum(0) Is Nothing Then LabelPageNum(0).Visible = blnWk
        If PageStripe(0) Is Nothing = False Then PageStripe(0).Visible = blnWk

        If cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage Then
            If m_PageNumL = 0 Then
                If PagePanel(0) Is Nothing = False Then PagePanel(0).Visible = False
                If Not txtLeftPageNum Is Nothing Then txtLeftPageNum.Visible = False
                If Not LabelPageNum(0) Is Nothing Then LabelPageNum(0).Visible = False
                If PageStripe(0) Is Nothing = False Then PageStripe(0).Visible = False
            End If
        End If

        LabelAlbumData.Visible = blnWk


        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
            ' From here on, blnWk decides only the right page; for example, double-page layout
            ' with 10 pages and m_PageNumL at 10 hides the right page even when showing.
            blnWk = False
        ElseIf m_PageNumL = m_TotalpageNum Then

            blnWk = False
        End If

        If PagePanel(1) Is Nothing = False Then PagePanel(1).Visible = blnWk
        If Not txtRightPageNum Is Nothing Then txtRightPageNum.Visible = blnWk
        If Not LabelPageNum(1) Is Nothing Then LabelPageNum(1).Visible = blnWk
        If PageStripe(1) Is Nothing = False Then PageStripe(1).Visible = blnWk


    End Sub

End Class
