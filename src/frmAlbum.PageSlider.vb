' Drives the vertical page slider and the page-view strip beside the album. Dragging the slide
' button between the first-page and last-page buttons turns its top edge into a page number. That
' page is previewed through cAlbumPageSlideLayout, and on release the album moves there through
' PanelPageMove. Page number and button position are converted both ways with the same linear
' scale, the usable track length divided by (m_TotalpageNum - 1), so SetPageSlideButton, the scale
' drawing and the drag handlers agree. A one-shot timer defers the full preview redraw until the
' pointer rests on one page, coordinated through m_PageSlideViewPageNumL and m_emPicSlideViewInfo.
' Form-level flags such as FlagPanelSlideButtonMouseDown, m_FlagHatchBrush and
' FlagPanelSlideBarSetted carry state between these handlers.
Partial Public Class frmAlbum
    Inherits System.Windows.Forms.Form


    'ページスライドバー関連
    Private Sub PanelSlideButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Only a left press starts a drag; other buttons fall through to the empty Case Else and
        ' leave all slider state untouched.
        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left
                Call AlbumPageVisibleChange(False)
                m_FlagHatchBrush = True
                ' m_FlagHatchBrush is set before the refresh so every existing thumbnail repaints
                ' with the flag already True.
                For i As Integer = 0 To cDrawPicture.GetUbound(PicPageView, 0)
                    If Not PicPageView(i) Is Nothing Then
                        PicPageView(i).Refresh()
                    End If
                Next i

                ' Offset of the press inside the button; MouseMove subtracts it so the button
                ' keeps the same grab point under the cursor instead of snapping its top edge to
                ' the pointer.
                SlideButtonMouseDownY = e.Y
                Call CreatePicSlideView()

                ' Seeds the preview with the page currently shown and draws a quick (False)
                ' version. ReDrawCompleted = False tells the timer a full redraw of this page is
                ' still owed.
                cAlbumPageSlideLayout.m_PageSlideViewPageNumL = m_PageNumL
                Call cAlbumPageSlideLayout.GethViewBitmap(m_PageNumL, False)
                cAlbumPageSlideLayout.m_emPicSlideViewInfo.emPageNum = m_PageNumL
                cAlbumPageSlideLayout.m_emPicSlideViewInfo.ReDrawCompleted = False

                PicSlideBar.Refresh()
                ' While FlagPanelSlideButtonMouseDown is True, SetPageSlideButton leaves the
                ' button where the user is dragging it.
                TimerPageSlideView.Enabled = True
                FlagPanelSlideButtonMouseDown = True

            Case Else

        End Select

    End Sub

    Private Sub PanelSlideButton_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim i As Integer
        ' New top is the button's current top plus the pointer's movement since the press, because
        ' e.Y is relative to the button. A press at y=6 followed by a move at y=10 shifts the
        ' button down 4 pixels.
        Dim SendY As Single = (DirectCast(sender, System.Windows.Forms.Button).Top) - SlideButtonMouseDownY + e.Y

        ' The hand cursor is set on every move, even when no button is held.
        DirectCast(sender, System.Windows.Forms.Button).Cursor = Cursors.Hand

        Select Case e.Button
            Case Windows.Forms.MouseButtons.Left

                ' Moves that would put the button above the bottom of the first-page button, or
                ' past the last-page button (2 pixels of slack), are ignored. The button stays
                ' where it last was rather than being clamped to the end.
                If SendY >= PanelFirstPageButton.Top + PanelFirstPageButton.Height And SendY <= PanelLastPageButton.Top - DirectCast(sender, System.Windows.Forms.Button).Height + 2 Then

                    ' Skips the work when the pointer offset inside the button is unchanged from
                    ' the previous event.
                    If OldPanelSlideButtonY = e.Y Then Exit Sub
                    DirectCast(sender, System.Windows.Forms.Button).Location = New Point(DirectCast(sender, System.Windows.Forms.Button).Left, SendY)
                    DirectCast(sender, System.Windows.Forms.Button).Refresh()
                    ' The page is read back from the button's new position, so the tooltip and
                    ' preview follow the same scale as the final page move on MouseUp.
                    i = GetPageNumFromSliderButtonPos()
                    PicSlideBar.Refresh()
                    ' Past the last page, the tooltip and preview keep showing the previous page;
                    ' only the remembered offset is updated.
                    If i > m_TotalpageNum Then
                        OldPanelSlideButtonY = e.Y
                        Exit Sub
                    End If
                    ToolTip1.SetToolTip(DirectCast(sender, System.Windows.Forms.Button), i.ToString)

                    ' Snaps to the first page of a spread. With Single_DoublePage, odd pages start
                    ' a spread, so 6 becomes 5. With DoublePage, even pages start it, so 7 becomes
                    ' 6.
                    If LayoutType = LayoutPage.Single_DoublePage Then
                        If i Mod 2 = 0 Then
                            i = i - 1
                        End If
                    ElseIf LayoutType = LayoutPage.DoublePage Then
                        If i Mod 2 = 1 Then
                            i = i - 1
                        End If
                    End If

                    ' Still on the same spread, so no new quick preview is drawn. Re-enabling the
                    ' timer lets a pending full redraw finish once the pointer rests.
                    If OldSlidePageNum = i Then
                        TimerPageSlideView.Enabled = True
                        OldPanelSlideButtonY = e.Y
                        Exit Sub
                    Else
                        ' The timer is stopped while the quick preview of the new page is drawn,
                        ' then restarted below. The full redraw therefore waits a whole interval
                        ' after the last page change.
                        TimerPageSlideView.Enabled = False
                    End If

                    cAlbumPageSlideLayout.m_PageSlideViewPageNumL = i
                    Call cAlbumPageSlideLayout.GethViewBitmap(i, False)

                    cAlbumPageSlideLayout.m_emPicSlideViewInfo.emPageNum = i
                    cAlbumPageSlideLayout.m_emPicSlideViewInfo.ReDrawCompleted = False


                    ' Remembered so that later moves within the same spread take the early exit
                    ' above.
                    OldSlidePageNum = i

                    TimerPageSlideView.Enabled = True

                End If
            Case Else
                '何もしない
        End Select

        ' Updated for every event, including moves with no button held, so the next comparison
        ' uses the latest offset.
        OldPanelSlideButtonY = e.Y

    End Sub

    Private Sub TimerPageSlideView_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerPageSlideView.Tick
        ' Nothing is left to do once the page marked as redrawn matches the requested page and its
        ' full redraw has completed.
        If cAlbumPageSlideLayout.m_emPicSlideViewInfo.emPageNum = cAlbumPageSlideLayout.m_PageSlideViewPageNumL AndAlso cAlbumPageSlideLayout.m_emPicSlideViewInfo.ReDrawCompleted Then
            DirectCast(sender, System.Windows.Forms.Timer).Enabled = False
            Exit Sub
        End If
        ' Full-quality (True) redraw of the page the slider last settled on. It runs only if
        ' MouseMove has not restarted the timer within the interval, so fast drags get only quick
        ' previews.
        Call cAlbumPageSlideLayout.GethViewBitmap(cAlbumPageSlideLayout.m_PageSlideViewPageNumL, True)

        cAlbumPageSlideLayout.m_emPicSlideViewInfo.emPageNum = cAlbumPageSlideLayout.m_PageSlideViewPageNumL
        cAlbumPageSlideLayout.m_emPicSlideViewInfo.ReDrawCompleted = True

        PicSlideBar.Refresh()
        ' One-shot: the timer disables itself after each redraw, and the mouse handlers re-enable
        ' it.
        DirectCast(sender, System.Windows.Forms.Timer).Enabled = False
    End Sub

    Private Sub PanelSlideButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' The page is read from the button's final position before the preview is torn down.
        Dim tmpPageNum As Integer = GetPageNumFromSliderButtonPos()
        TimerPageSlideView.Enabled = False
        Call DisposePicSlideView()
        ' DoEvents processes pending messages, such as repaints after the preview is removed,
        ' before the potentially slow page move starts.
        System.Windows.Forms.Application.DoEvents()
        Call PanelPageMove(tmpPageNum)
        ' Cleared only after PanelPageMove returns, so any SetPageSlideButton call made during the
        ' move leaves the button where it was released.
        FlagPanelSlideButtonMouseDown = False
    End Sub

    ''' <summary>
    ''' Moves the album to tmpPageNum unless that page is already on screen. In that case it only
    ''' restores the album pages and thumbnails that a drag hid, and clears m_FlagHatchBrush.
    ''' </summary>
    Private Sub PanelPageMove(ByVal tmpPageNum As Integer)

        Dim i, j As Integer

        '紙芝居 
        Select Case LayoutType
            ' In single-page layout, only the exact current page counts as no move.
            Case LayoutPage.SinglePage
                '現在表示ページと同じならページ移動なし
                If tmpPageNum = m_PageNumL Then
                    Call AlbumPageVisibleChange(True)
                    m_FlagHatchBrush = False
                    For i = 0 To cDrawPicture.GetUbound(PicPageView, 0)
                        If Not PicPageView(i) Is Nothing Then
                            PicPageView(i).Refresh()
                        End If
                    Next i
                    Exit Sub
                End If
            ' In spread layouts both m_PageNumL and its facing page m_PageNumL + 1 count, so
            ' releasing on page 5 while pages 4-5 are shown changes nothing.
            Case Else
                '現在表示ページと同じならページ移動なし
                If tmpPageNum = m_PageNumL Or tmpPageNum = m_PageNumL + 1 Then
                    Call AlbumPageVisibleChange(True)
                    m_FlagHatchBrush = False
                    For j = 0 To cDrawPicture.GetUbound(PicPageView, 0)
                        If Not PicPageView(j) Is Nothing Then
                            PicPageView(j).Refresh()
                        End If
                    Next j
                    Exit Sub
                End If

        End Select

        ' The slide-bar panel is refreshed here only when no drag state is active, i.e.
        ' m_FlagHatchBrush is False.
        If Not m_FlagHatchBrush Then
            PanelSlideBar.Refresh()
        End If
        ' Navigation itself and the page-panel repaint are delegated to cAlbum1.
        cAlbum1.ShowIndicatedPage(tmpPageNum, True, True)
        cAlbum1.PagePanelRefresh()

    End Sub

    Private Sub PanelFirstPageButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Goes through PanelPageMove, so clicking the first-page button while page 1 is shown only
        ' restores the view.
        Call PanelPageMove(1)
    End Sub

    Private Sub PanelLastPageButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call PanelPageMove(m_TotalpageNum)
    End Sub

    Private Sub PageSlideButttonVisibleFalse()

        ' Each Nothing check exits early. The page-number text boxes are hidden even when the
        ' slider buttons do not exist, but the scale bitmap is freed only when all three buttons
        ' exist.
        If txtLeftPageNum Is Nothing Then Exit Sub
        If txtRightPageNum Is Nothing Then Exit Sub
        txtLeftPageNum.Visible = False
        txtRightPageNum.Visible = False
        If PanelFirstPageButton Is Nothing Then Exit Sub
        If PanelLastPageButton Is Nothing Then Exit Sub
        If PanelSlideButton Is Nothing Then Exit Sub

        If Not PicSlideBar Is Nothing Then
            If PicSlideBar.Image IsNot Nothing Then
                ' The image is disposed and detached so DrawPicSlideBarScale can later build a
                ' fresh bitmap without leaking the old one.
                PicSlideBar.Image.Dispose()
                PicSlideBar.Image = Nothing
            End If
        End If

        PanelFirstPageButton.Visible = False
        PanelLastPageButton.Visible = False
        PanelSlideButton.Visible = False

    End Sub


    Private Sub ComboPicPageViewRowVisible(ByVal blnWk As Boolean)

        If Not LabelPicPageViewRow Is Nothing Then
            With LabelPicPageViewRow
                .Visible = False
                ' Vertically centres the label between the container's top and btnPageView's
                ' bottom edge. With button top 4, button height 20 and label height 12: y = (4 +
                ' 20 - 12) / 2 = 6.
                .Location = New Point(btnPageView.Left - .Width - 5, (btnPageView.Top + btnPageView.Height - .Height) / 2)
                .Visible = blnWk
            End With
        End If

        If Not ComboPicPageViewRow Is Nothing Then
            ' FlagCombo stays True for exactly the span in which SelectedIndex is changed by code
            ' below.
            FlagCombo = True
            With ComboPicPageViewRow
                .Visible = False
                ' Placed left of the label, using the label's position set just above, so the
                ' label block must run first.
                .Location = New Point(LabelPicPageViewRow.Left - .Width - 2, (btnPageView.Top + btnPageView.Height - .Height) / 2)
                ' m_PicPageViewRow 3 selects index 0; every other value selects index 1.
                If m_PicPageViewRow = 3 Then
                    .SelectedIndex = 0
                Else
                    .SelectedIndex = 1
                End If
                .Visible = blnWk
            End With
            FlagCombo = False
        End If

    End Sub

    ''' <summary>
    ''' Inverse of GetSliderButtonPosFromPageNum. Pages are sPerLine pixels apart along the track
    ''' between the first-page button's bottom and the last-page button's top, minus the slide
    ''' button's height. Returns the Integer default 0 when any button is Nothing or the calculation
    ''' throws.
    ''' </summary>
    Private Function GetPageNumFromSliderButtonPos() As Integer

        If PanelFirstPageButton Is Nothing Then Exit Function
        If PanelLastPageButton Is Nothing Then Exit Function
        If PanelSlideButton Is Nothing Then Exit Function

        Try
            Dim tmpPageNum As Integer
            Dim sPerLine As Single
            Dim TotalL As Single
            Dim StartTop As Single = PanelFirstPageButton.Top + PanelFirstPageButton.Height
            Dim tmpPanelSlideButtonTop As Single = PanelSlideButton.Top - StartTop

            ' A button sitting above the track start is treated as page 1.
            If tmpPanelSlideButtonTop < 0 Then tmpPanelSlideButtonTop = 0

            TotalL = PanelLastPageButton.Top - (PanelFirstPageButton.Top + PanelFirstPageButton.Height) - PanelSlideButton.Height

            If m_TotalpageNum > 1 Then
                sPerLine = TotalL / (m_TotalpageNum - 1)
                ' With a 180-pixel track and 10 pages, sPerLine = 20. A button 45 pixels below
                ' StartTop gives Floor(45/20) + 1 = 3, and one at 180 pixels gives 10.
                tmpPageNum = Math.Floor(tmpPanelSlideButtonTop / sPerLine) + 1
                ' Caps rounding beyond the track end at the last page.
                If tmpPageNum > m_TotalpageNum Then
                    tmpPageNum = m_TotalpageNum
                End If
                GetPageNumFromSliderButtonPos = tmpPageNum
            Else
                ' With one page (or none) the slider always reports page 1.
                GetPageNumFromSliderButtonPos = 1
            End If

        Catch
            GetPageNumFromSliderButtonPos = 0
        End Try


    End Function

    Private Sub SetSliderButtonPos()

    End Sub


    ''' <summary>
    ''' Maps m_PageNumL to the slide button's top on the same scale used for reading it back. Page 0
    ''' and single-page albums sit at the track start; an exception yields 0.
    ''' </summary>
    Private Function GetSliderButtonPosFromPageNum() As Single

        If PanelFirstPageButton Is Nothing Then Exit Function
        If PanelLastPageButton Is Nothing Then Exit Function
        If PanelSlideButton Is Nothing Then Exit Function

        Try
            Dim tmpPageNum As Single
            Dim TotalL As Single

            Dim StartTop As Single = PanelFirstPageButton.Top + PanelFirstPageButton.Height
            If m_PageNumL = 0 Then
                GetSliderButtonPosFromPageNum = StartTop
                Exit Function
            End If

            TotalL = PanelLastPageButton.Top - (PanelFirstPageButton.Top + PanelFirstPageButton.Height) - PanelSlideButton.Height

            If m_TotalpageNum > 1 Then
                tmpPageNum = TotalL / (m_TotalpageNum - 1)
                ' Ceiling rounds up so the position reads back as the same page through Floor.
                ' With a 100-pixel track and 4 pages, spacing is 33.33; page 3 gives
                ' Ceiling(66.67) = 67, and Floor(67/33.33) + 1 = 3.
                GetSliderButtonPosFromPageNum = StartTop + Math.Ceiling(tmpPageNum * (m_PageNumL - 1))
            Else
                GetSliderButtonPosFromPageNum = StartTop
            End If

        Catch
            GetSliderButtonPosFromPageNum = 0
        End Try


    End Function

    Public Sub SetPageSlideButton()

        Dim i As Integer


        If PanelSlideBar Is Nothing Then Exit Sub
        If PanelFirstPageButton Is Nothing Then Exit Sub
        If PanelLastPageButton Is Nothing Then Exit Sub
        If PanelSlideButton Is Nothing Then Exit Sub


        ' The first-page button sits at the right edge just below PanelPageView; the last-page
        ' button sits at the bottom right. Their positions define the track used by every
        ' conversion in this file.
        PanelFirstPageButton.Location = New Point(PanelSlideBar.ClientRectangle.Width - PanelFirstPageButton.Width - 2, PanelPageView.Height + 3)
        PanelFirstPageButton.BringToFront()

        PanelLastPageButton.Location = New Point(PanelSlideBar.ClientRectangle.Width - PanelLastPageButton.Width - 2, PanelSlideBar.ClientRectangle.Height - PanelLastPageButton.Height - 3)
        PanelLastPageButton.BringToFront()

        ' During a drag the user owns the button position, so only the end buttons are relaid out.
        If FlagPanelSlideButtonMouseDown = False Then
            PanelSlideButton.Location = New Point(PanelSlideBar.ClientRectangle.Width - PanelSlideButton.Width - 2, GetSliderButtonPosFromPageNum)
            PanelSlideButton.BringToFront()
        End If

        ' The scale reads the buttons' new positions, so it must be drawn after they are placed.
        Call DrawPicSlideBarScale()

        PanelFirstPageButton.Visible = True
        PanelLastPageButton.Visible = True
        PanelSlideButton.Visible = True


        ' The tooltip page is read back from the button position rather than taken from
        ' m_PageNumL, so it matches what the slider shows.
        i = GetPageNumFromSliderButtonPos()


        ToolTip1.SetToolTip(PanelSlideButton, i.ToString)

    End Sub

    ''' <summary>
    ''' Renders the scale into a new bitmap that replaces and disposes PicSlideBar.Image. It draws a
    ''' two-tone groove from the first-page to the last-page button, plus tick labels placed with
    ''' the same spacing as the slider. Any exception is swallowed, leaving whatever image was
    ''' assigned by then.
    ''' </summary>
    Private Sub DrawPicSlideBarScale()

        Dim Page2Top As Single
        Dim j As Integer
        Dim sPerLine As Single
        Dim TotalPixelL As Single
        Dim LineNum As Single
        Dim rFont As Font
        Dim Repeat As Integer
        Dim Leftposition1 As Single
        Dim Leftposition2 As Single
        Dim Top1 As Single
        Dim LeftX As Single
        Dim Move As Integer
        Dim VScrollOffset As Integer

        If PanelFirstPageButton Is Nothing Then Exit Sub
        If PanelLastPageButton Is Nothing Then Exit Sub
        If PanelSlideButton Is Nothing Then Exit Sub
        If m_TotalpageNum = 0 Then Exit Sub

        Try
            If Not PicSlideBar.Image Is Nothing Then
                PicSlideBar.Image.Dispose()
                PicSlideBar.Image = Nothing
            End If

            Dim bmp As New Bitmap(PicSlideBar.ClientRectangle.Width, PicSlideBar.ClientRectangle.Height)
            PicSlideBar.Image = bmp
            Dim g As Graphics = Graphics.FromImage(bmp)

            TotalPixelL = PanelLastPageButton.Top - (PanelFirstPageButton.Top + PanelFirstPageButton.Height) - PanelSlideButton.Height
            ' Up to 10 pages, every page gets a tick: 5 pages gives Repeat 4, ticks 2, 3 and 4,
            ' then 5. Above 10, there are four ticks every Floor(n/4) pages. For 25 pages, Move =
            ' 6, so ticks read 7, 13 and 19, then 25.
            If m_TotalpageNum = 1 Then
                Move = 1
                Repeat = 1
                sPerLine = TotalPixelL
            ElseIf m_TotalpageNum <= 10 Then
                Move = 1
                Repeat = m_TotalpageNum - 1
                sPerLine = TotalPixelL / Repeat
            Else
                Move = Math.Floor(m_TotalpageNum / 4)
                Repeat = 4
                sPerLine = TotalPixelL / (m_TotalpageNum - 1)
            End If

            rFont = New Font("MS UI Gothic", 9)


            LeftX = PanelFirstPageButton.Left + PanelFirstPageButton.Width / 2
            Top1 = PanelFirstPageButton.Top + PanelFirstPageButton.Height

            Leftposition2 = PanelLastPageButton.Left + PanelLastPageButton.Width / 2
            Page2Top = PanelLastPageButton.Top

            Dim size As SizeF = TextRenderer.MeasureText(g, "1", rFont)

            ' Page 1 is labelled just below the track start, left of the groove.
            g.DrawString("1", rFont, Brushes.White, LeftX - 2 - size.Width + 2, Top1 + 2)
            ' A light line offset right and a dark line offset left together draw the groove.
            g.DrawLine(New Pen(ToColor(RGB(192, 192, 192)), 1),
                LeftX + 1, Top1, Leftposition2 + 1, Page2Top)
            g.DrawLine(New Pen(ToColor(RGB(51, 51, 51)), 1),
               LeftX - 1, Top1, Leftposition2 - 1, Page2Top)

            ' A single page in single-page layout needs no ticks beyond the "1" label, so drawing
            ' resources are released here before the early exit.
            If LayoutType = LayoutPage.SinglePage And m_TotalpageNum = 1 Then
                g.Dispose()
                rFont.Dispose()
                Exit Sub
            End If

            For j = 1 To Repeat Step 1

                ' Intermediate ticks sit at multiples of Move pages. The last iteration instead
                ' uses the last page's position, so the bottom tick always marks m_TotalpageNum
                ' whatever Move is.
                If j < Repeat Then
                    VScrollOffset = Math.Floor(sPerLine * j * Move)
                    g.DrawLine(New Pen(Color.White, 1),
                               LeftX - 1, Top1 + VScrollOffset, LeftX - 10, Top1 + VScrollOffset)
                    size = TextRenderer.MeasureText(g, (j * Move + 1).ToString, rFont)
                    g.DrawString((j * Move + 1).ToString, rFont, Brushes.White,
                               LeftX - 2 - size.Width, Top1 + VScrollOffset - size.Height - 2)
                Else
                    VScrollOffset = Math.Floor(sPerLine * (m_TotalpageNum - 1))
                    g.DrawLine(New Pen(Color.White, 1),
                               LeftX - 1, Top1 + VScrollOffset, LeftX - 10, Top1 + VScrollOffset)
                    size = TextRenderer.MeasureText(g, m_TotalpageNum.ToString, rFont)
                    g.DrawString(m_TotalpageNum.ToString, rFont, Brushes.White,
                               LeftX - 2 - size.Width + 2, Top1 + VScrollOffset - size.Height - 2)
                End If

            Next j


            g.Dispose()
            rFont.Dispose()

            PicSlideBar.Refresh()

        Catch
        End Try

    End Sub


    ''' <summary>
    ''' Hides the page panels and thumbnails first, then either builds and sizes the slide bar or
    ''' tears it down. It always ends with the slider buttons hidden, so SetPageSlideButton must run
    ''' afterwards to show them.
    ''' </summary>
    Private Sub SetPageSlideBar()


        If Not PicSlideBar Is Nothing Then PicSlideBar.Refresh()

        If Not PagePanel(0) Is Nothing Then PagePanel(0).Visible = False
        If Not PagePanel(1) Is Nothing Then PagePanel(1).Visible = False

        For i As Integer = 0 To cDrawPicture.GetUbound(PicPageView, 0)
            If Not PicPageView(i) Is Nothing Then
                PicPageView(i).Visible = False
            End If
        Next i


        If m_FlagPageSlideBarShow Then

            PanelRight.Width = Panel2Width

            ' FlagPanelSlideBarSetted ensures CreatePageSlideBar runs once per show, and
            ' DisposePageSlideBar once per hide.
            If FlagPanelSlideBarSetted = False Then
                Call CreatePageSlideBar()
                FlagPanelSlideBarSetted = True
            End If

            Dim tmpWidth, tmpHeight As Integer
            Call CalcPageViewWidthHeight(tmpWidth, tmpHeight)

            If m_FlagPageViewShow Then

                If LayoutType = LayoutPage.SinglePage Then
                    ' Single-page layout doubles the thumbnail width plus a 3-pixel gap, so the
                    ' panel keeps the width of a two-page spread.
                    tmpWidth = tmpWidth * 2 + 3
                End If

                ' Adds room for the scale and buttons. A 100-pixel thumbnail width gives a
                ' 160-pixel panel, and collapsed view leaves just the 40-pixel scale strip.
                PanelSlideBar.Width = tmpWidth + 20 + 40
                btnPageView.Image = My.Resources.ウインドウの最小化2.ToBitmap
                btnPageView.Location = New Point(PanelPageView.ClientRectangle.Width - btnPageView.Width - 6,
                                                 (PanelPageView.ClientRectangle.Height - btnPageView.Height) / 2)

            Else
                PanelSlideBar.Width = 40
                btnPageView.Image = My.Resources.ビュー.ToBitmap
                btnPageView.Location = New Point(PanelPageView.ClientRectangle.Width - btnPageView.Width - 4,
                                                 (PanelPageView.ClientRectangle.Height - btnPageView.Height) / 2)

            End If

            btnPageView.Enabled = True
            PanelSlideBar.SendToBack()
            PanelTop.SendToBack()

            PanelSlideBar.Refresh()
        Else

            ' With the slide bar off, the right panel narrows to 20 pixels unless VScroll2 is
            ' visible and needs the full width.
            If Not VScroll2.Visible Then
                PanelRight.Width = 20
            Else
                PanelRight.Width = Panel2Width
            End If

            If FlagPanelSlideBarSetted Then
                Call DisposePageSlideBar()
                FlagPanelSlideBarSetted = False
            End If


            PanelRight.SendToBack()
            PanelTop.SendToBack()
            PanelLeft.SendToBack()

            FlagPanelSlideBarSetted = False


        End If

        ' Runs in both branches, so the slider buttons are hidden even when the bar has just been
        ' built.
        Call PageSlideButttonVisibleFalse()

    End Sub


    Private Sub PicSlideView_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)


        ' The preview is drawn first so the caption bar and frame painted below overlay it.
        DrawPicSlideView(e.Graphics)

        Dim rFont As Font = New Font("MS UI Gothic", 9)
        Dim sf As New StringFormat()
        Dim tmpAlbumName As String = m_AlbumName
        Dim strClaimCaption As String
        Dim ClaimCaptionColor As Color

        ' The caption includes the album name only when one is set.
        If tmpAlbumName <> String.Empty Then
            strClaimCaption = "PageView Window" & " - " & tmpAlbumName
        Else
            strClaimCaption = "PageView Window"
        End If

        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        ClaimCaptionColor = ToColor(RGB(51, 51, 51))

        With DirectCast(sender, System.Windows.Forms.PictureBox)

            Using captionBrush As New SolidBrush(ClaimCaptionColor)
                e.Graphics.FillRectangle(
                    captionBrush,
                    New Rectangle(0, 0, .Width, 25))
            End Using

            '文字列描画
            e.Graphics.DrawString(strClaimCaption, rFont, Brushes.White,
                       New Rectangle(0, 0, .Width, 25), sf)
            e.Graphics.DrawLine(Pens.Black, 0, 0, 0, .ClientRectangle.Height)
            '外枠描画
            Using blackPen3 As New Pen(Color.Black, 3)
                ' The 3-pixel dark right and bottom edges and the white inner lines below give the
                ' window a raised frame under the 25-pixel caption.
                e.Graphics.DrawLine(blackPen3, .ClientRectangle.Width - 2, 0,
                    .ClientRectangle.Width - 2, .ClientRectangle.Height)

                e.Graphics.DrawLine(blackPen3, 0, .ClientRectangle.Height - 2,
                    .ClientRectangle.Width, .ClientRectangle.Height - 2)
            End Using

            e.Graphics.DrawLine(Pens.White, .ClientRectangle.Width - 4, 25,
                .ClientRectangle.Width - 4, .ClientRectangle.Height - 4)

            e.Graphics.DrawLine(Pens.White, 1, .ClientRectangle.Height - 4,
                .ClientRectangle.Width - 4, .ClientRectangle.Height - 4)

        End With

        sf.Dispose()
        rFont.Dispose()

    End Sub

    Private Sub PanelPageView_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

        ' The raised border is drawn whether the page view is expanded or collapsed; the icon and
        ' title only when expanded.
        ControlPaint.DrawBorder3D(e.Graphics, 0, 0, DirectCast(sender, System.Windows.Forms.Panel).Width, DirectCast(sender, System.Windows.Forms.Panel).Height, Border3DStyle.Raised)

        If m_FlagPageViewShow = False Then Exit Sub

        Dim rFont As Font = New Font("MS UI Gothic", 9)
        Dim tmpSize As SizeF
        tmpSize = e.Graphics.MeasureString("Page-View", rFont)

        e.Graphics.DrawIcon(My.Resources.ビュー, 3, 4)
        ' The title is dropped when the icon plus text would reach the combo box, avoiding overlap
        ' on a narrow panel.
        If ComboPicPageViewRow.Left < My.Resources.ビュー.Width + tmpSize.Width Then
            rFont.Dispose()
            Exit Sub
        Else
            e.Graphics.DrawString("Page-View", rFont, Brushes.Black, 25 - 2, (26 - 14) / 2)

        End If

        rFont.Dispose()

    End Sub

    Private Sub btnPageView_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Ignored until album data has been shown once, so the toggle cannot run before the layout
        ' exists.
        If FlagAlbumDataOnceShow = False Then Exit Sub
        m_FlagPageViewShow = Not m_FlagPageViewShow

        If m_FlagPageViewShow Then
            Call ToolTip1.SetToolTip(DirectCast(sender, Button), "ページビュー欄を最小化")
        Else
            Call ToolTip1.SetToolTip(DirectCast(sender, Button), "ページビュー欄を最大化")
        End If

        ' The tooltip now names the next action, and OnlyAlbumShow rebuilds the layout for the new
        ' m_FlagPageViewShow value.
        Call OnlyAlbumShow()

    End Sub

    Private Sub PicSlideBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim CurrentPos As Integer

        If m_FlagPageSlideBarShow = True And m_FlagPageViewShow = True Then
            ' The middle thumbnail is the current page: 3 rows give index 1, and 5 rows give index
            ' 2.
            CurrentPos = (m_PicPageViewRow \ 2)

            For i As Integer = 0 To m_PicPageViewRow - 1
                If Not PicPageView(i) Is Nothing Then
                    If PicPageView(i).Visible = False Then Continue For
                    With PicPageView(i)
                        ' White top/left lines and 2-pixel black bottom/right lines give each
                        ' visible thumbnail a raised bevel on the bar's surface.
                        e.Graphics.DrawLine(Pens.White, .Left - 1, .Top, .Left - 1, .Top + .Height)
                        e.Graphics.DrawLine(Pens.White, .Left, .Top - 1, .Left + .Width, .Top - 1)
                        Using blackPen2 As New Pen(Color.Black, 2)
                            e.Graphics.DrawLine(blackPen2, .Left + .Width + 2, .Top, .Left + .Width + 2, .Top + .Height + 2)
                            e.Graphics.DrawLine(blackPen2, .Left, .Top + .Height + 2, .Left + .Width + 2, .Top + .Height + 2)
                        End Using
                    End With

                End If
            Next i

            If Not PicPageView(CurrentPos) Is Nothing Then
                If PicPageView(CurrentPos).Visible = True Then
                    With PicPageView(CurrentPos)
                        ' The current thumbnail gets a cyan frame and a marker icon at its left,
                        ' vertically centred.
                        e.Graphics.DrawRectangle(New Pen(Color.Cyan, 2), New Rectangle(.Left - 3, .Top - 3, .Width + 6, .Height + 6))
                        e.Graphics.DrawIcon(My.Resources.カレントページ, .Left - 15, (.Top + .Height / 2))

                    End With
                End If
            End If
        End If

    End Sub

    Private Sub PicPageView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim PicPageViewIndex As Integer
        Dim PicNum As Integer
        Dim PageNumL As Integer
        Dim Kosu As Integer
        Dim PageNum As Integer
        Dim KosuOffset As Integer

        ' Each thumbnail's Tag holds its index in PicPageView.
        PicPageViewIndex = CInt(DirectCast(sender, PictureBox).Tag)
        PicNum = cAlbumPageViewLayout.GetPicPageViewDropTargetPicNum(DirectCast(sender, PictureBox),
                                                                     PicPageViewIndex, New Point(e.X, e.Y))
        ' -1 means the point hit no picture, so the selection state is left untouched.
        If PicNum = -1 Then Exit Sub
        m_FlagHeaderSelectedIndex = -1
        m_FlagFooterSelectedIndex = -1
        ' Outside single-page layout, the page is normalised to the first page of its spread with
        ' the same odd/even rule as the slider drag.
        If LayoutType = LayoutPage.SinglePage Then
            KosuOffset = 0
            PageNumL = cPageAttribute.GetPicPageNum(PicNum)
        Else
            PageNumL = cPageAttribute.GetPicPageNum(PicNum)
            If LayoutType = LayoutPage.Single_DoublePage Then
                If PageNumL Mod 2 = 0 Then PageNumL = PageNumL - 1
            ElseIf LayoutType = LayoutPage.DoublePage Then
                If PageNumL Mod 2 = 1 Then PageNumL = PageNumL - 1
            End If
            Kosu = cPageAttribute.GetKosu(PageNumL)
            ' Only page 0 takes its own Kosu as an offset; every other page uses 0.
            If PageNumL = 0 Then
                KosuOffset = Kosu
            Else
                KosuOffset = 0
            End If
        End If

        PageNum = PicNum - cPageAttribute.GetTotalKosu(PageNumL - 1) - 1 + KosuOffset
        cAlbum1.PagePanelRefresh()
        DirectCast(sender, PictureBox).Refresh()



    End Sub

    Private Sub PicPageView_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim PicPageViewIndex As Integer
        Dim tmpPageNum As Integer
        Dim i As Integer

        PicPageViewIndex = CInt(DirectCast(sender, PictureBox).Tag)

        tmpPageNum = cAlbumPageViewLayout.GetPageNumLFromPageViewIndex(PicPageViewIndex)
        ' Page 0 is accepted as well as 1 through m_TotalpageNum; anything else is ignored.
        If tmpPageNum >= 0 And tmpPageNum <= m_TotalpageNum Then
            ' PanelPageMove either navigates or, if the page is already shown, only restores the
            ' view; thumbnails and page panel are refreshed afterwards in both cases.
            PanelPageMove(tmpPageNum)
            For i = 0 To cDrawPicture.GetUbound(PicPageView, 0)
                If Not PicPageView(i) Is Nothing Then
                    PicPageView(i).Refresh()
                End If
            Next i

            cAlbum1.PagePanelRefresh()
        End If

    End Sub

    Private Sub PicSlideBar_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' m_FlagPageMoveWheelDirection flips the mapping: set, wheel-up (positive Delta) goes
        ' backward; clear, wheel-up goes forward.
        If m_FlagPageMoveWheelDirection Then
            If e.Delta > 0 Then
                Call PageBackward()
            Else
                Call PageForward()
            End If
        Else
            If e.Delta > 0 Then
                Call PageForward()
            Else
                Call PageBackward()
            End If
        End If

    End Sub

    Private Sub PicPageView_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Same mapping as the slide bar, so wheeling over a thumbnail and over the bar turn pages
        ' the same way.
        If m_FlagPageMoveWheelDirection Then
            If e.Delta > 0 Then
                Call PageBackward()
            Else
                Call PageForward()
            End If
        Else
            If e.Delta > 0 Then
                Call PageForward()
            Else
                Call PageBackward()
            End If
        End If

    End Sub

End Class
