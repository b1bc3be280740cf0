' Rebuilds the right-hand page of the album view after a layout change, and works out the size and
' position of the page panels. LayoutChangeRightOnly first disposes the right page's controls
' using the counts held on frmAlbum. It then cuts the module's ExPichBitmap array down to the
' pictures of the pages that stay, freeing handles past that point. Only after that does it call
' LayoutChangeR and RightPageShow. 表示基準リセット picks a reference page width and height and passes
' them to GetAutoOptWH to set OptWH. The three Kijun functions lay out PagePanel(0) and then
' PagePanel(1) from it, and return scroll extents.
Option Explicit On

Partial Module cAlbumLayout
#Region "レイアウト変更　右ページのデータのみ更新1ページ、2ページ両対応用"
    ''' <summary>
    ''' The left page's data is kept and only entries past it are touched. The order matters:
    ''' disposal reads frmAlbum.OldKosuL and OldKosuR, the array must be trimmed before
    ''' LayoutChangeR fills it, and the panel is shown last.
    ''' </summary>
    Public Sub LayoutChangeRightOnly()
        'まず前のページのPanelの表示を無くす
        '前のページのページ枚数を求める
        Dim LeftKosu As Integer
        Dim RightKosu As Integer
        Dim i As Integer
        DisposePagePanelRightCtrl()

        ' ExPichBitmap keeps the left page's entries at indexes 0 to LeftKosu-1, and in two-page
        ' mode the right page's entries follow them.
        LeftKosu = GetKosu(m_PageNumL)
        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
            ' Example: LeftKosu 3 with an upper bound of 5 frees indexes 3 to 5, then ReDim
            ' Preserve keeps 0 to 2. If the array is already no longer than LeftKosu, the loop is
            ' skipped and ReDim Preserve grows it instead. A LeftKosu of 0 leaves an empty array.
            If LeftKosu - 1 < GetUbound(ExPichBitmap, 0) Then
                For i = LeftKosu To GetUbound(ExPichBitmap, 0)
                    ' Only handles that IsExPichBitmapValid accepts go to DeleteObject; the stored
                    ' handle is set to 0 in both branches.
                    If IsExPichBitmapValid(ExPichBitmap(i).Handle) Then
                        DeleteObject(ExPichBitmap(i).Handle)
                        ExPichBitmap(i).Handle = 0
                    Else
                        ExPichBitmap(i).Handle = 0
                    End If
                Next
            End If
            ReDim Preserve ExPichBitmap(LeftKosu - 1)
        Else
            ' Example: LeftKosu 2, RightKosu 3 and an upper bound of 7 free indexes 5 to 7, and
            ' the array keeps 0 to 4 for both pages.
            RightKosu = GetKosu(m_PageNumL + 1)
            If LeftKosu + RightKosu - 1 < GetUbound(ExPichBitmap, 0) Then
                For i = LeftKosu + RightKosu To GetUbound(ExPichBitmap, 0)
                    If IsExPichBitmapValid(ExPichBitmap(i).Handle) Then
                        DeleteObject(ExPichBitmap(i).Handle)
                        ExPichBitmap(i).Handle = 0
                    Else
                        ExPichBitmap(i).Handle = 0
                    End If
                Next
            End If
            ReDim Preserve ExPichBitmap(LeftKosu + RightKosu - 1)
        End If
        ' The flag is raised before LayoutChangeR runs, and nothing in this method clears it
        ' again.
        frmAlbum.FlagLayoutChange = True
        '枚数分の配列を確保した状態になったので、そこに新しいページのデータを設定することとする
        LayoutChangeR()
        '次に新しいページを表示する
        With frmAlbum
            ' Refresh repaints panel 1 and its page label at once, instead of waiting for the next
            ' paint message.
            RightPageShow()
            .PagePanel(1).Visible = True
            .PagePanel(1).Refresh()
            .LabelPageNum(1).Visible = True
            .LabelPageNum(1).Refresh()
        End With

    End Sub
    '右だけ変更するときのdisposes

    Private Sub DisposePagePanelRightCtrl()
        ' With On Error Resume Next, a dispose call that fails (for example on an index outside a
        ' control array) is skipped, and the remaining disposals still run.
        On Error Resume Next
        Dim i As Integer, LeftKosu As Integer, RightFinalKosu As Integer
        With frmAlbum
            ' The old counts decide the range: right-page controls sit at LeftKosu to
            ' LeftKosu+OldKosuR-1. Example: OldKosuL 4 and OldKosuR 2 dispose indexes 4 and 5.
            LeftKosu = .OldKosuL
            RightFinalKosu = .OldKosuR + LeftKosu
            .DisposeHeader(1)      'ヘッダー
            .DisposeFooter(1)      'フッター
            For i = LeftKosu To RightFinalKosu - 1 'exPic
                .DisposeExPic(i)
            Next
            For i = LeftKosu To RightFinalKosu - 1
                .DisposeTitle(i)
            Next
            ' ExMamezu is walked down from the upper bound that GetUbound reports to LeftKosu.
            ' This range is not limited by OldKosuR, so every entry above the left page is
            ' disposed.
            For i = GetUbound(.ExMamezu, 1) To LeftKosu Step -1
                .DisposeExMamezu(i)
            Next
            For i = LeftKosu To RightFinalKosu - 1 'Comment
                .DisposeComment(i)
            Next
            ' Until FlagFirstLayoutChanged is True, panel 1, its stripe and its page label are
            ' left in place; only the per-item controls above are disposed.
            If .FlagFirstLayoutChanged = True Then
                .DisposePagePanel(1)
                .DisposePageStripe(1)
                ' The label slot is set to Nothing after disposal, so that the Is Nothing test
                ' skips it on a later call.
                If .LabelPageNum(1) Is Nothing = False Then
                    .LabelPageNum(1).Dispose()
                    .LabelPageNum(1) = Nothing
                End If
            End If
        End With
    End Sub
#End Region
    ''' <summary>
    ''' Returns True when a page fitted to the window width still fits in the height. The usable
    ''' width is ScaleW minus both horizontal margins and the stripe, and the page height follows
    ''' from the PageW:pageH ratio. Example: ScaleW 1000, PageMarginH 20 and stripe 10 give 950;
    ''' with 210 by 297 the height is about 1343.6. ScaleH must then exceed that plus the top margin
    ''' and ScrollBT.
    ''' </summary>
    Private Function GetAutoOptWH(ByVal ScaleW As Single, ByVal ScaleH As Single, ByVal PageW As Single, ByVal pageH As Single) As Boolean
        Dim vScale As Single
        Dim KomaMargin As Single
        Dim porWPixel As Single
        KomaMargin = PageMarginV
        porWPixel = ScaleW - (PageMarginH) * 2 - PageStripeWidth
        vScale = porWPixel * pageH / PageW
        If ScaleH > vScale + (PagePanelTopFactor) * PageMarginV + ScrollBT Then
            GetAutoOptWH = True
        Else
            GetAutoOptWH = False
        End If
    End Function
    ''' <summary>
    ''' Chooses a reference page size from the paper-size setting, the flags of the left and right
    ''' pages (GetFlagTY) and the window's aspect ratio, then recomputes OptWH. When the size is not
    ''' paperOthers, fixed sizes are used; otherwise mUserYoko and mUserTate are used.
    ''' </summary>
    Private Sub 表示基準リセット(ByVal ScaleW As Single, ByVal ScaleH As Single)
        Dim RightFlagPage As Integer, LeftFlagPage As Integer
        Dim PageBackPanel As Panel = Nothing
        Dim PageW As Single, pageH As Single, ExAreaScaleW As Single, ExAreaScaleH As Single
        Dim KomaMargin As Single
        Dim PageNum As Integer

        PageNum = m_PageNumL
        KomaMargin = PageMarginV
        If frmAlbum Is frmAlbum Then
            PageBackPanel = frmAlbum.PageBackPanel
        Else
            PageBackPanel = frmAlbum.PageBackPanel
        End If
        LeftFlagPage = GetFlagTY(PageNum)
        RightFlagPage = GetFlagTY(PageNum + 1)
        Dim MyRatio As Single
        ' MyRatio is height over width, so a small value means a wide window. With Single
        ' arithmetic, a zero ScaleW gives Infinity (or NaN if ScaleH is also 0) rather than an
        ' error, and either one takes the Else branches of the WideRatio tests.
        MyRatio = ScaleH / ScaleW
        Select Case LayoutType
            Case cPublicVar.LayoutPage.SinglePage
                If m_FlagPaperSize <> cPublicVar.PaperSize.paperOthers Then
                    If LeftFlagPage = cPublicVar.emFlagPage.Tate Then
                        PageW = 210
                        pageH = 297  'その枚数分の基準幅
                    Else
                        PageW = 297
                        pageH = 210
                    End If
                Else
                    If LeftFlagPage = cPublicVar.emFlagPage.Tate Then
                        PageW = mUserYoko
                        pageH = mUserTate
                    Else
                        PageW = mUserTate
                        pageH = mUserYoko
                    End If
                End If
            Case Else
                If m_FlagPaperSize <> cPublicVar.PaperSize.paperOthers Then
                    ' Two-page sizes put both pages side by side with KomaMargin between them. The
                    ' exception is when both pages are Yoko and MyRatio is above WideRatio: then
                    ' they are stacked, and the margin is added to the height instead.
                    If LeftFlagPage = cPublicVar.emFlagPage.Tate And RightFlagPage = cPublicVar.emFlagPage.Tate Then
                        PageW = 420 + KomaMargin
                        pageH = 297
                    ElseIf LeftFlagPage = cPublicVar.emFlagPage.Yoko And RightFlagPage = cPublicVar.emFlagPage.Yoko Then
                        If MyRatio <= WideRatio Then
                            PageW = 594 + KomaMargin
                            pageH = 210
                        Else
                            PageW = 297
                            pageH = 420 + KomaMargin 'その枚数分の基準幅
                        End If
                    Else
                        ' Mixed flags, and any value other than Tate or Yoko, end here. The width
                        ' is the long side plus the short side plus the margin, so 297 + 210 gives
                        ' 507 for the fixed size.
                        PageW = 507 + KomaMargin
                        pageH = 297
                    End If
                Else
                    If LeftFlagPage = cPublicVar.emFlagPage.Tate And RightFlagPage = cPublicVar.emFlagPage.Tate Then
                        PageW = 2 * mUserYoko + KomaMargin
                        pageH = mUserTate
                    ElseIf LeftFlagPage = cPublicVar.emFlagPage.Yoko And RightFlagPage = cPublicVar.emFlagPage.Yoko Then
                        If MyRatio <= WideRatio Then
                            PageW = 2 * mUserTate + KomaMargin
                            pageH = mUserYoko
                        Else
                            PageW = mUserTate
                            pageH = 2 * mUserYoko + KomaMargin 'その枚数分の基準幅

                        End If
                    Else
                        PageW = mUserTate + mUserYoko + KomaMargin
                        pageH = mUserTate
                    End If
                End If
        End Select
        ''OptWHの再計算
        OptWH = GetAutoOptWH(ScaleW, ScaleH, PageW, pageH)
        ' m_FlagOpt is cleared every time the reference size is reset.
        m_FlagOpt = False
    End Sub
    ''' <summary>
    ''' Width-driven layout of a two-page spread; FlagTYLeft and FlagTYRight are compared with 0 and
    ''' 1. With FlagPage 0, the panel size comes from VirtualScaleW, the panel is centred vertically
    ''' when it fits in ScaleH, and the spread's scroll extent is returned. With FlagPage 1, the
    ''' panel copies panel 0, so panel 0 must be laid out first, and the returned emScrollValue is
    ''' left at its default. Flag pairs other than 0 and 1 change nothing.
    ''' </summary>
    Private Function PageHabaKijunForTateDoublePage(ByVal FlagTYLeft As Integer, ByVal FlagTYRight As Integer, ByVal FlagPage As Integer, ByVal VirtualScaleW As Single, ByVal Tatehaba As Single, ByVal Yokohaba As Single, ByVal ScaleW As Single, ByVal ScaleH As Single) As emScrollValue
        Dim PageBackPanel As Panel = Nothing
        If frmAlbum Is frmAlbum Then
            PageBackPanel = frmAlbum.PageBackPanel
        Else
            PageBackPanel = frmAlbum.PageBackPanel
        End If
        Dim KomaMargin As Single

        KomaMargin = PageMarginV
        Dim xPanelScrollValue As emScrollValue
        Dim PanelTop As Integer
        With frmAlbum.PagePanel(FlagPage)
            If FlagTYLeft = 0 And FlagTYRight = 0 Then 'Tate-Tate
                If FlagPage = 0 Then
                    ' Example: VirtualScaleW 1000, PageMarginH 20, KomaMargin 10 and stripe 10
                    ' give (1000-40-10-10)/2 = 470 per page. The height then follows the
                    ' Tatehaba:Yokohaba ratio.
                    .Width = (VirtualScaleW - (PageMarginH) * 2 - KomaMargin - PageStripeWidth) / 2
                    .Height = .Width * Tatehaba / Yokohaba
                    .Left = PageMarginH
                    If ScaleH > .Height + ((PagePanelTopFactor) + (PagePanelBottomFactor)) * PageMarginV + ScrollBT Then
                        .Top = (ScaleH - .Height) / 2
                        PanelTop = .Top
                    Else
                        .Top = PageMarginV * PagePanelTopFactor
                    End If
                    ' The horizontal extent is the right edge of panel 1 plus two stripe widths;
                    ' the vertical extent is the panel bottom plus ScrollBT.
                    xPanelScrollValue.HScrollValue = .Left + KomaMargin + .Width * 2 + PageStripeWidth * 2
                    xPanelScrollValue.VScrollvalue = .Top + .Height + ScrollBT
                Else
                    .Width = frmAlbum.PagePanel(0).Width
                    .Height = frmAlbum.PagePanel(0).Height
                    ' Panel 1 sits one width plus KomaMargin to the right of PageMarginH, which is
                    ' where panel 0 starts.
                    .Left = PageMarginH + .Width + KomaMargin
                    .Top = frmAlbum.PagePanel(0).Top
                End If
            ElseIf FlagTYLeft = 0 And FlagTYRight = 1 Then 'Tate-Yoko
                If FlagPage = 0 Then
                    ' The space is split so that panel 0's width and panel 1's turned width share
                    ' it as Yokohaba:Tatehaba. Example: 900 available with Tatehaba 297 and
                    ' Yokohaba 210 gives panel 0 about 372.8 by 527.2. Panel 1 is then 527.2 by
                    ' 372.8, and the two widths add up to 900.
                    .Width = ((VirtualScaleW - 2 * PageMarginH - KomaMargin) * Yokohaba / (Tatehaba + Yokohaba))
                    .Height = .Width * Tatehaba / Yokohaba
                    .Left = PageMarginH
                    If ScaleH > .Height + ((PagePanelTopFactor) + (PagePanelBottomFactor)) * PageMarginV + ScrollBT Then
                        .Top = (ScaleH - .Height) / 2
                    Else
                        .Top = PageMarginV * PagePanelTopFactor
                    End If
                    'PageBackPanelに収まっていればPageが中央に、
                    'ScrollBarが必要な時はPageの上部がしかるべき場所に来る
                    xPanelScrollValue.HScrollValue = .Left + KomaMargin + .Width + .Height
                    xPanelScrollValue.VScrollvalue = .Top + .Height
                Else
                    ' Panel 1 swaps panel 0's width and height. It is placed after panel 0's width
                    ' plus KomaMargin, and moved down by half the height difference (77.2 in the
                    ' example) so that it is centred on panel 0.
                    .Width = frmAlbum.PagePanel(0).Height
                    .Height = frmAlbum.PagePanel(0).Width
                    .Left = PageMarginH + .Height + KomaMargin
                    .Top = frmAlbum.PagePanel(0).Top + (.Width - .Height) / 2
                End If
            ElseIf FlagTYLeft = 1 And FlagTYRight = 0 Then 'Yoko-Tate
                If FlagPage = 0 Then
                    .Width = ((VirtualScaleW - 2 * PageMarginH - KomaMargin) * Yokohaba / (Tatehaba + Yokohaba))
                    .Height = .Width * Tatehaba / Yokohaba
                    .Left = PageMarginH
                    ' In this branch both the fit test and the vertical extent use the panel's
                    ' Width, the height that the turned panel 1 takes up.
                    If ScaleH > .Width + ((PagePanelTopFactor) + (PagePanelBottomFactor)) * PageMarginV + ScrollBT Then
                        .Top = (ScaleH - .Height) / 2
                        ' When the spread is centred, its bottom lies at (ScaleH + .Width)/2.
                        xPanelScrollValue.VScrollvalue = (ScaleH + .Width) / 2
                    Else
                        .Top = PageMarginV * PagePanelTopFactor + (.Width - .Height) / 2
                        xPanelScrollValue.VScrollvalue = PageMarginV * PagePanelTopFactor + .Width
                    End If
                    xPanelScrollValue.HScrollValue = .Left + KomaMargin + .Width + .Height
                Else
                    ' Panel 1 is panel 0 turned. It is placed after panel 0 plus KomaMargin, and
                    ' its top is moved by half the difference between its width and height.
                    .Width = frmAlbum.PagePanel(0).Height
                    .Height = frmAlbum.PagePanel(0).Width
                    .Left = PageMarginH + .Height + KomaMargin
                    .Top = frmAlbum.PagePanel(0).Top + (.Width - .Height) / 2
                End If
            ElseIf FlagTYLeft = 1 And FlagTYRight = 1 Then 'Yoko-Yoko
                Dim ExAreaWideRatio As Single
                ' The client area's width-to-height ratio decides between stacking the two pages
                ' (below the threshold) and placing them side by side. A zero client height makes
                ' the ratio Infinity or NaN, and both of those take the side-by-side branch.
                ExAreaWideRatio = PageBackPanel.ClientRectangle.Width / PageBackPanel.ClientRectangle.Height
                If ExAreaWideRatio < 1.717327837884252 Then
                    If FlagPage = 0 Then
                        .Left = PageMarginH
                        ' In the stacked layout each page takes the full width less the margins.
                        ' Panel 1 goes under panel 0, with KomaMargin between them.
                        .Width = VirtualScaleW - 2 * PageMarginH
                        .Height = .Width * Tatehaba / Yokohaba
                        If ScaleH > (PagePanelTopFactor + PagePanelBottomFactor) * PageMarginV + (.Height * 2) + KomaMargin + ScrollBT - PageStripeWidth Then
                            .Top = (ScaleH - 2 * .Height - KomaMargin) / 2
                        Else
                            .Top = PagePanelTopFactor * PageMarginV
                        End If

                        xPanelScrollValue.HScrollValue = .Left + .Width
                        xPanelScrollValue.VScrollvalue = .Top + KomaMargin + .Height * 2 + ScrollBT + PageStripeWidth
                    Else
                        .Width = frmAlbum.PagePanel(0).Width
                        .Height = frmAlbum.PagePanel(0).Height
                        .Left = PageMarginH
                        .Top = frmAlbum.PagePanel(0).Top + KomaMargin + .Height
                    End If
                Else
                    If FlagPage = 0 Then
                        .Left = PageMarginH
                        ' Side by side, each page gets half of the width left after the margins
                        ' and KomaMargin.
                        .Width = (VirtualScaleW - 2 * PageMarginH - KomaMargin) / 2
                        .Height = .Width * Tatehaba / Yokohaba
                        If ScaleH > (PagePanelTopFactor + PagePanelBottomFactor) * PageMarginV + (.Height) + KomaMargin + ScrollBT - PageStripeWidth Then
                            .Top = (ScaleH - .Height - KomaMargin) / 2
                        Else
                            .Top = PagePanelTopFactor * PageMarginV
                        End If

                        xPanelScrollValue.HScrollValue = .Left + .Width * 2 + KomaMargin
                        xPanelScrollValue.VScrollvalue = .Top + .Height + ScrollBT + PageStripeWidth
                    Else
                        .Width = frmAlbum.PagePanel(0).Width
                        .Height = frmAlbum.PagePanel(0).Height
                        .Left = PageMarginH + .Width + KomaMargin
                        .Top = frmAlbum.PagePanel(0).Top
                    End If
                End If
            End If
            PageHabaKijunForTateDoublePage = xPanelScrollValue
        End With
    End Function
    ''' <summary>
    ''' Same contract as the Tate variant: panel 0 first, then panel 1 derived from it, with the
    ''' extent returned only for FlagPage 0. In the three branches that mix or pair the Yoko value,
    ''' the pages are stacked vertically and the gap widens to 2.5 times PageMarginV.
    ''' </summary>
    Private Function PageHabaKijunForYokoDoublePage(ByVal FlagTYLeft As Integer, ByVal FlagTYRight As Integer, ByVal FlagPage As Integer, ByVal VirtualScaleW As Single, ByVal Tatehaba As Single, ByVal Yokohaba As Single, ByVal ScaleW As Single, ByVal ScaleH As Single) As emScrollValue
        Dim KomaMargin As Single
        Dim xPanelScrollValue As emScrollValue
        KomaMargin = PageMarginV
        With frmAlbum.PagePanel(FlagPage)
            If FlagTYLeft = 0 And FlagTYRight = 0 Then 'Tate-Tate
                If FlagPage = 0 Then
                    .Width = (VirtualScaleW - 2 * PageMarginH - KomaMargin - PageStripeWidth) / 2
                    .Height = .Width * Tatehaba / Yokohaba
                    .Left = PageMarginH
                    If ScaleH > .Height + ((PagePanelTopFactor) + (PagePanelBottomFactor)) * PageMarginV + ScrollBT Then
                        .Top = (ScaleH - .Height) / 2
                    Else
                        .Top = PageMarginV * PagePanelTopFactor
                    End If
                    xPanelScrollValue.HScrollValue = .Left + KomaMargin + .Width * 2 + PageStripeWidth * 2
                    xPanelScrollValue.VScrollvalue = .Top + .Height + ScrollBT
                Else
                    .Width = frmAlbum.PagePanel(0).Width
                    .Height = frmAlbum.PagePanel(0).Height
                    .Left = PageMarginH + KomaMargin + .Width
                    .Top = frmAlbum.PagePanel(0).Top
                End If
            ElseIf FlagTYLeft = 0 And FlagTYRight = 1 Then 'Tate-yoko'ExpicAreaに収まればOK
                KomaMargin = 2.5 * PageMarginV
                If FlagPage = 0 Then
                    .Top = (PagePanelTopFactor) * PageMarginV
                    ' Panel 0's height takes the Tatehaba share of the usable width, and its width
                    ' follows from the ratio. Panel 1 is turned, so its width equals this height,
                    ' and the horizontal fit test below uses .Height.
                    .Height = (VirtualScaleW - 2 * PageMarginH) * Tatehaba / (Tatehaba + Yokohaba)
                    .Width = .Height * Yokohaba / Tatehaba
                    If ScaleW > .Height + PageMarginH * 2 Then
                        .Left = (ScaleW - .Width) / 2
                        xPanelScrollValue.HScrollValue = (ScaleW + .Height) / 2
                    Else
                        .Left = PageMarginH + (.Height - .Width) / 2
                        xPanelScrollValue.HScrollValue = PageMarginH + .Height
                    End If
                    ' The vertical extent is the bottom of panel 1: panel 0's bottom, plus the
                    ' gap, plus panel 1's height (panel 0's width).
                    xPanelScrollValue.VScrollvalue = .Top + .Height + KomaMargin + .Width
                Else
                    .Width = frmAlbum.PagePanel(0).Height
                    .Height = frmAlbum.PagePanel(0).Width
                    ' Panel 1's top is computed from the top margin, which is where panel 0 was
                    ' placed. It is centred horizontally on panel 0 by half the size difference.
                    .Top = (PagePanelTopFactor) * PageMarginV + KomaMargin + .Width
                    .Left = frmAlbum.PagePanel(0).Left + (.Height - .Width) / 2
                End If
            ElseIf FlagTYLeft = 1 And FlagTYRight = 0 Then 'yoko-tate
                KomaMargin = 2.5 * PageMarginV
                If FlagPage = 0 Then
                    .Left = PageMarginH
                    .Width = VirtualScaleW - 2 * PageMarginH
                    .Height = .Width * Tatehaba / Yokohaba

                    'ExpicAreaから見る
                    If ScaleH > ((PagePanelTopFactor) + (PagePanelBottomFactor)) * PageMarginV * 2 + .Height + .Width + KomaMargin Then
                        'ExpicAreaに収まればpageは中央
                        .Top = (ScaleH - .Height - .Width - KomaMargin) / 2
                    Else
                        'ExpicAreaに収まらない場合でScaleに収まればページの上部が収まる位置へ来る
                        .Top = PagePanelTopFactor * PageMarginV

                    End If


                    xPanelScrollValue.HScrollValue = .Left + .Width
                    xPanelScrollValue.VScrollvalue = .Top + .Height + KomaMargin + .Width
                Else
                    .Width = frmAlbum.PagePanel(0).Height
                    .Height = frmAlbum.PagePanel(0).Width
                    ' Panel 1, turned, is centred under the full-width panel 0 and placed one gap
                    ' below it.
                    .Left = PageMarginH + (.Height - .Width) / 2
                    .Top = frmAlbum.PagePanel(0).Top + KomaMargin + .Width
                End If
            ElseIf FlagTYLeft = 1 And FlagTYRight = 1 Then 'Yoko-Yoko
                KomaMargin = 2.5 * PageMarginV
                If FlagPage = 0 Then
                    .Left = PageMarginH
                    .Width = VirtualScaleW - 2 * PageMarginH
                    .Height = .Width * Tatehaba / Yokohaba
                    ' This fit test adds both ScrollBT and the stripe width to the two stacked
                    ' heights and the gap.
                    If ScaleH > (PagePanelTopFactor + PagePanelBottomFactor) * PageMarginV + (.Height * 2) + KomaMargin + ScrollBT + PageStripeWidth Then
                        .Top = (ScaleH - 2 * .Height - KomaMargin) / 2
                    Else
                        .Top = PagePanelTopFactor * PageMarginV

                    End If


                    xPanelScrollValue.HScrollValue = .Left + .Width
                    xPanelScrollValue.VScrollvalue = .Top + .Height + KomaMargin + .Height + ScrollBT + PageStripeWidth
                Else
                    .Width = frmAlbum.PagePanel(0).Width
                    .Height = frmAlbum.PagePanel(0).Height
                    .Left = PageMarginH
                    .Top = frmAlbum.PagePanel(0).Top + KomaMargin + .Height
                End If
            End If
            PageHabaKijunForYokoDoublePage = xPanelScrollValue
        End With
    End Function
    ''' <summary>
    ''' Height-driven layout of a two-page spread. For FlagPage 0, the panel size comes from
    ''' VirtualScaleH, the top is fixed at the top margin, and the spread is centred horizontally
    ''' when it fits in ScaleW, or placed at PageMarginH when it does not. Panel 1 is derived from
    ''' panel 0 afterwards, and only the FlagPage 0 call returns a scroll extent.
    ''' </summary>
    Private Function PageTakasaKijunForTateDoublePage(ByVal FlagTYLeft As Integer, ByVal FlagTYRight As Integer, ByVal FlagPage As Integer, ByVal VirtualScaleH As Single, ByVal Tatehaba As Single, ByVal Yokohaba As Single, ByVal ScaleW As Single, ByVal ScaleH As Single) As emScrollValue
        Dim KomaMargin As Single
        Dim xPanelScrollValue As emScrollValue

        KomaMargin = PageMarginV

        With frmAlbum.PagePanel(FlagPage)
            If FlagTYLeft = 0 And FlagTYRight = 0 Then 'Tate-Tate
                If FlagPage = 0 Then
                    .Top = PageMarginV * PagePanelTopFactor
                    ' Example: VirtualScaleH 800, with 30 for the top margin and 20 for ScrollBT,
                    ' gives a height of 750. The width is then 750 × Yokohaba / Tatehaba.
                    .Height = VirtualScaleH - (PagePanelTopFactor) * PageMarginV - ScrollBT
                    .Width = .Height * Yokohaba / Tatehaba
                    If ScaleW > .Width * 2 + (PageMarginH) * 2 + KomaMargin + PageStripeWidth Then
                        .Left = (ScaleW - .Width * 2 - KomaMargin) / 2
                    Else
                        .Left = PageMarginH
                    End If
                    xPanelScrollValue.HScrollValue = .Left + KomaMargin + .Width * 2 + PageStripeWidth * 2
                    xPanelScrollValue.VScrollvalue = .Top + .Height
                Else
                    .Width = frmAlbum.PagePanel(0).Width
                    .Height = frmAlbum.PagePanel(0).Height
                    .Top = (PagePanelTopFactor) * PageMarginV
                    .Left = (frmAlbum.PagePanel(0).Left) + KomaMargin + .Width
                End If
            ElseIf FlagTYLeft = 0 And FlagTYRight = 1 Then 'Tate-Yoko
                If FlagPage = 0 Then
                    .Top = (PagePanelTopFactor) * PageMarginV
                    .Height = VirtualScaleH - (PagePanelTopFactor) * PageMarginV - ScrollBT
                    .Width = .Height * Yokohaba / Tatehaba
                    ' Panel 1 is turned, so its width equals panel 0's height, and the spread's
                    ' width is .Width + .Height + KomaMargin.
                    If ScaleW > .Width + .Height + KomaMargin + PageMarginH * 2 Then
                        .Left = (ScaleW - .Width - .Height - KomaMargin) / 2
                    Else
                        .Left = PageMarginH
                    End If
                    xPanelScrollValue.HScrollValue = .Left + KomaMargin + .Width + .Height
                    xPanelScrollValue.VScrollvalue = .Top + .Height
                Else
                    .Width = frmAlbum.PagePanel(0).Height
                    .Height = frmAlbum.PagePanel(0).Width
                    .Top = (PagePanelTopFactor) * PageMarginV + (.Width - .Height) / 2
                    .Left = (frmAlbum.PagePanel(0).Left) + KomaMargin + .Height
                End If
            ElseIf FlagTYLeft = 1 And FlagTYRight = 0 Then 'Yoko-Tate
                If FlagPage = 0 Then
                    ' Panel 0's width is taken from the usable height because panel 1, turned,
                    ' stands that tall. Panel 0 is then centred vertically inside that height by
                    ' half the difference.
                    .Width = (VirtualScaleH - PagePanelTopFactor * PageMarginV - ScrollBT)
                    .Height = .Width * Tatehaba / Yokohaba
                    .Top = (PageMarginV * PagePanelTopFactor + (.Width - .Height) / 2)
                    If ScaleW > .Width + .Height + KomaMargin + PageMarginH * 2 Then
                        .Left = (ScaleW - .Width - .Height - KomaMargin) / 2
                    Else
                        .Left = PageMarginH
                    End If
                    xPanelScrollValue.HScrollValue = .Left + KomaMargin + .Width + .Height
                    ' The vertical extent is the bottom of panel 1, which starts at the top margin
                    ' and is panel 0's width tall.
                    xPanelScrollValue.VScrollvalue = PageMarginV * PagePanelTopFactor + .Width
                Else
                    .Width = frmAlbum.PagePanel(0).Height
                    .Height = frmAlbum.PagePanel(0).Width
                    .Top = PageMarginV * PagePanelTopFactor
                    .Left = frmAlbum.PagePanel(0).Left + KomaMargin + .Height
                End If
            ElseIf FlagTYLeft = 1 And FlagTYRight = 1 Then 'Yoko-Yoko
                Dim ExAreaWideRatio As Single
                If frmAlbum Is frmAlbum Then
                    ExAreaWideRatio = frmAlbum.PageBackPanel.ClientRectangle.Width / frmAlbum.PageBackPanel.ClientRectangle.Height
                Else
                    ExAreaWideRatio = frmAlbum.PageBackPanel.ClientRectangle.Width / frmAlbum.PageBackPanel.ClientRectangle.Height
                End If
                ' Same client-area ratio test as in the width-driven layout: below the threshold
                ' the pages are stacked, otherwise they are side by side.
                If ExAreaWideRatio < 1.717327837884252 Then
                    If FlagPage = 0 Then
                        .Top = (PagePanelTopFactor) * PageMarginV
                        ' In the stacked layout, two page heights share what remains after both
                        ' margins, ScrollBT and the stripe. Example: 800 with 60 of margins, 20
                        ' and 10 leaves 710, so each page is 355 high. KomaMargin is not
                        ' subtracted here, even though it is placed between the pages.
                        .Height = (VirtualScaleH - (PagePanelTopFactor + PagePanelBottomFactor) * PageMarginV - ScrollBT - PageStripeWidth) / 2
                        .Width = .Height * Yokohaba / Tatehaba
                        If ScaleW > .Width + PageMarginH * 2 Then
                            .Left = (ScaleW - .Width) / 2
                        Else
                            .Left = PageMarginH
                        End If
                        xPanelScrollValue.HScrollValue = .Left + .Width
                        xPanelScrollValue.VScrollvalue = .Top + KomaMargin + .Height * 2 + ScrollBT + PageStripeWidth

                    Else
                        .Width = frmAlbum.PagePanel(0).Width
                        .Height = frmAlbum.PagePanel(0).Height
                        .Top = (PagePanelTopFactor) * PageMarginV + KomaMargin + .Height
                        .Left = frmAlbum.PagePanel(0).Left
                    End If
                Else
                    If FlagPage = 0 Then
                        .Top = (PagePanelTopFactor) * PageMarginV
                        ' Side by side, each page takes the full remaining height, and the two
                        ' widths plus KomaMargin must fit in ScaleW for the spread to be centred.
                        .Height = VirtualScaleH - (PagePanelTopFactor) * PageMarginV - KomaMargin - ScrollBT - PageStripeWidth
                        .Width = .Height * Yokohaba / Tatehaba
                        If ScaleW > .Width * 2 + KomaMargin + (PageMarginH) * 2 Then
                            .Left = (ScaleW - .Width * 2 - KomaMargin) / 2
                        Else
                            .Left = PageMarginH
                        End If
                        xPanelScrollValue.HScrollValue = .Left + 2 * .Width + KomaMargin
                        xPanelScrollValue.VScrollvalue = .Top + .Height + ScrollBT + PageStripeWidth
                    Else
                        .Width = frmAlbum.PagePanel(0).Width
                        .Height = frmAlbum.PagePanel(0).Height
                        .Left = frmAlbum.PagePanel(0).Left + .Width + KomaMargin
                        .Top = frmAlbum.PagePanel(0).Top
                    End If
                End If
            End If
            PageTakasaKijunForTateDoublePage = xPanelScrollValue
        End With
    End Function
End Module
