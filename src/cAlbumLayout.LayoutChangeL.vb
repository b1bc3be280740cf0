' Rebuilds the on-screen layout of one album page. It hides and clears the controls from the
' previous layout, and when a layout change is flagged it disposes and recreates the per-cell
' picture, tag, title, comment and marker controls. It then sizes the page panel to the zoomed
' viewport and divides the panel into a grid of cells using millimetre attributes from
' cPageAttribute. Finally it places each photo, title, comment, header and footer, applies scaled
' fonts and sizes the two scroll bars. Module fields such as m_PageNumL, LayoutType,
' m_FormerLayoutType, ScrollBT, PageMarginH and PagePanelTopFactor, together with frmAlbum fields
' such as OldKosuL, FlagLayoutChange and FlagFirstLayoutChanged, carry state between this call and
' the next. Order matters: controls exist before their bounds are set, fonts are applied after the
' bounds, and the scroll bars are sized last from the final panel position.
Partial Module cAlbumLayout
    ''' <summary>
    ''' Works on the left page only; index 0 of the header, footer, panel, stripe and label arrays
    ''' belongs to it. Cells on this page use indices 0 to koma-1 of the ExPic, ExTitle and
    ''' ExComment arrays. m_FlagDraw and frmAlbum.FlagScroll are True while the body runs and are
    ''' set back to False near the end.
    ''' </summary>
    Public Sub LayoutChangeL()

        Dim idx As Integer
        Dim wPageNum As Integer
        Dim koma As Integer

        Dim PageStripeWidth As Single
        Dim ScrRatio As Single

        Dim PL1 As Integer

        Dim moji As String = String.Empty

        Dim LP0 As Panel = Nothing
        Dim VBar0 As System.Windows.Forms.HScrollBar = Nothing
        Dim LAData As Label
        Dim LGServer As Label
        Dim wKosuL As Integer
        Dim wKosuR As Integer
        Dim YokoTmp As Integer
        Dim StT As Integer
        Dim tCg As Single
        Dim tCt As Single
        Dim tCo As Single
        Dim tCi As Single
        Dim ScrX As emScrollValue

        Dim PCV As Integer
        Dim PCH As Integer

        Dim picPos As Single
        Dim ptcPos As Single
        Dim CF As Boolean
        Dim TF As Boolean
        Dim ComHbai As Single
        Dim tHbai As Single
        Dim PCHL As Single
        Dim PPHP As Single
        Dim PPVP As Single
        Dim TCVS As Single
        Dim KANo2 As Single
        Dim CnnOpx As Single
        Dim CnnOp As Single
        Dim PageCnnOpx As Single
        Dim PageCnnOp As Single
        Dim PageHh As Single
        Dim Hh As Single
        Dim ComHpv As Single
        Dim ThPv As Single
        Dim PPV As Single
        Dim PPH As Single
        Dim PTV As Single
        Dim TmP As Single
        Dim AKS As Single

        Dim FP As Single
        Dim FL As Single
        Dim FT As Single
        Dim W1 As Single
        Dim H1 As Single
        Dim PR As Single
        Dim PeG As Single
        Dim PTmp_T As Single
        Dim TmP_L As Single
        Dim TmP_W As Single
        Dim TmP_H As Single
        Dim PCL As Single
        Dim PCR As Single
        Dim PCU As Single
        Dim PCD As Single
        Dim LNo1 As Integer
        Dim LNo2 As Integer

        Dim FmL As System.Drawing.Font
        Dim FmL1 As System.Drawing.Font
        Dim PicTmp As Bitmap

        Dim Scr1 As Integer
        Dim Scr2 As Integer
        Dim G1 As Single
        Dim G2 As Single
        Dim ftsize2 As Integer
        Dim ftsize3 As Integer
        Dim ftsize4 As Integer
        Dim ftsize5 As Integer
        Dim hWnd As IntPtr
        Dim g As System.Drawing.Graphics

        Dim VBar1 As VScrollBar = Nothing
        Dim Panel2_L As Panel = Nothing
        Dim Flg5 As Boolean
        Dim Flg6 As Boolean
        Dim FpP As Integer
        Dim HpP As Integer
        Dim OldLBj As Integer
        Dim FmL_W As System.Drawing.Font
        Dim pPageNum As Integer
        Dim PageMinHP As Single
        Dim MarginV As Single
        Dim pSCR As Single
        Dim PageBW As Single

        ' Any run-time error is swallowed and execution goes on with the next statement. Examples
        ' are a Nothing control at some index, or an overflow when an out-of-range Single is
        ' turned into an Integer bound. The remaining layout steps still run after such a failure.
        On Error Resume Next

        ' Every index label is hidden before relayout; nothing later in this method shows them
        ' again.
        For idx = 0 To cDrawPicture.GetUbound(frmAlbum.LabelIndex, 0)
            If frmAlbum.LabelIndex(idx) IsNot Nothing Then
                frmAlbum.LabelIndex(idx).Visible = False
            End If
        Next idx
        cAlbum1.SetExPichBitmapArray()
        ' A page number of 0 is treated as page 1 for attribute lookups, so m_PageNumL = 0 gives
        ' wPageNum = 1. m_PageNumL itself is left unchanged and is still used directly for FpP,
        ' HpP and OldLBj.
        wPageNum = m_PageNumL
        If wPageNum = 0 Then
            wPageNum = wPageNum + 1
        End If
        SetAlbumAngleInfo(wPageNum, 0)
        ' Only positive page numbers reach GetAlbumPictureSize, so a negative m_PageNumL skips the
        ' picture-size update.
        If wPageNum > 0 Then
            cAlbumObjectDraw.GetAlbumPictureSize(wPageNum, m_sPictureSize(0), m_FlagPaperSize, True)
        End If
        If frmAlbum.PagePanel(0) IsNot Nothing Then
            ' Layout of the page panel is held while many child bounds change below; it is resumed
            ' and PerformLayout is called at the end of the method.
            frmAlbum.PagePanel(0).SuspendLayout()
        End If

        ' Local aliases only: VBar0 is the horizontal bar (HScroll2) and VBar1 the vertical bar
        ' (VScroll2), despite the names. LP0 is the viewport that holds the page panel.
        LP0 = frmAlbum.PageBackPanel
        VBar1 = frmAlbum.VScroll2
        VBar0 = frmAlbum.HScroll2
        Panel2_L = frmAlbum.PanelRight

        ' These two flags stay True until the end of the method, where they are cleared. Other
        ' code that checks them can tell that a layout pass is running.
        m_FlagDraw = True
        frmAlbum.FlagScroll = True
        LP0.Refresh()
        LP0.CreateGraphics().Dispose()
        ' On a layout change, the panel surface is cleared to its back color so drawing from the
        ' previous grid does not linger under the new controls.
        If frmAlbum.FlagLayoutChange = True Then
            If frmAlbum.PagePanel(0) IsNot Nothing Then
                g = frmAlbum.PagePanel(0).CreateGraphics()
                g.Clear(frmAlbum.PagePanel(0).BackColor)
                g.Dispose()
            End If
        End If

        ' PCV comes from GetTateNum and PCH from GetYokoNum; every per-cell loop below runs over
        ' koma = PCV * PCH controls. With counts 3 and 2, koma is 6 and the loops use indices 0 to
        ' 5.
        PCV = cPageAttribute.GetTateNum(wPageNum)
        PCH = cPageAttribute.GetYokoNum(wPageNum)
        koma = PCV * PCH

        ' Left-page controls occupy indices 0 to wKosuL-1 and right-page controls wKosuL to
        ' wKosuR-1 of the shared arrays, all taken from the previous layout. With OldKosuL 6 and
        ' OldKosuR 4, the left range is 0..5 and the right range 6..9.
        wKosuL = frmAlbum.OldKosuL
        wKosuR = frmAlbum.OldKosuR + wKosuL

        '-- 縦横配置確認
        FpP = cPageAttribute.GetFlagTY(m_PageNumL)
        ' FpP is the orientation flag of this page and HpP that of the following page. Both are
        ' read from m_PageNumL rather than wPageNum. Later branches test them against 0 and 1 to
        ' pick margins, label offsets and panel height.
        HpP = cPageAttribute.GetFlagTY(m_PageNumL + 1)

        ' Flg5 enables the header, Flg6 the titles, CF the comments and TF the footer. Each later
        ' sizing and showing step is gated on the matching flag.
        Flg5 = cPageAttribute.GetFlagHeader(wPageNum)
        Flg6 = cPageAttribute.GetFlagTitle(wPageNum)
        CF = cPageAttribute.GetFlagComment(wPageNum)
        TF = cPageAttribute.GetFlagFooter(wPageNum)

        '最初に全てのパネルを非表示
        If frmAlbum.PagePanel(0) IsNot Nothing Then
            frmAlbum.PagePanel(0).Visible = False
        End If
        If frmAlbum.PageStripe(0) IsNot Nothing Then
            frmAlbum.PageStripe(0).Visible = False
        End If

        '予め見開き2ページのコントロールを消しておく
        If (m_FormerLayoutType = LayoutPage.DoublePage Or m_FormerLayoutType = LayoutPage.Single_DoublePage) And frmAlbum.FlagFirstLayoutChanged = True Then
            If frmAlbum.PagePanel(1) IsNot Nothing Then
                frmAlbum.PagePanel(1).Visible = False
            End If
            If frmAlbum.PageStripe(1) IsNot Nothing Then
                frmAlbum.PageStripe(1).Visible = False
            End If
            If frmAlbum.TextHeader(1) IsNot Nothing Then
                frmAlbum.TextHeader(1).Visible = False
                ' Both Text and Rtf are emptied, so neither plain text nor formatting from the old
                ' page carries over into the next page shown in the box.
                DirectCast(frmAlbum.TextHeader(1), RichTextBox).Text = String.Empty
                frmAlbum.TextHeader(1).Rtf = String.Empty
            End If
            If frmAlbum.TextFooter(1) IsNot Nothing Then
                frmAlbum.TextFooter(1).Visible = False
                DirectCast(frmAlbum.TextFooter(1), RichTextBox).Text = String.Empty
                frmAlbum.TextFooter(1).Rtf = String.Empty
            End If
            For idx = wKosuL To wKosuR - 1
                ' Each index is checked against the array's upper bound before access, because the
                ' old right-page range may run past the current array length.
                If cDrawPicture.GetUbound(frmAlbum.ExPic, 0) >= idx Then
                    If frmAlbum.ExPic(idx) IsNot Nothing Then
                        frmAlbum.ExPic(idx).Visible = False
                    End If
                End If
            Next idx
            For idx = wKosuL To wKosuR - 1
                If cDrawPicture.GetUbound(frmAlbum.ExTitle, 0) >= idx Then
                    If frmAlbum.ExTitle(idx) IsNot Nothing Then
                        DirectCast(frmAlbum.ExTitle(idx), RichTextBox).Text = String.Empty
                        frmAlbum.ExTitle(idx).Rtf = String.Empty
                        frmAlbum.ExTitle(idx).Visible = False
                    End If
                End If
            Next idx
            For idx = wKosuL To wKosuR - 1
                If cDrawPicture.GetUbound(frmAlbum.ExComment, 0) >= idx Then
                    If frmAlbum.ExComment(idx) IsNot Nothing Then
                        DirectCast(frmAlbum.ExComment(idx), RichTextBox).Text = String.Empty
                        frmAlbum.ExComment(idx).Rtf = String.Empty
                        frmAlbum.ExComment(idx).Visible = False
                    End If
                End If
            Next idx
        End If

        ' The left header and footer are hidden and emptied every time. They become visible again
        ' near the end only if Flg5 or TF is set.
        If frmAlbum.TextHeader(0) IsNot Nothing Then
            frmAlbum.TextHeader(0).Visible = False
            DirectCast(frmAlbum.TextHeader(0), RichTextBox).Text = String.Empty
            frmAlbum.TextHeader(0).Rtf = String.Empty
        End If
        If frmAlbum.TextFooter(0) IsNot Nothing Then
            frmAlbum.TextFooter(0).Visible = False
            DirectCast(frmAlbum.TextFooter(0), RichTextBox).Text = String.Empty
            frmAlbum.TextFooter(0).Rtf = String.Empty
        End If

        ' The horizontal bar height is reserved at the bottom while the panel is sized. It is
        ' recomputed near the end, and becomes 0 when the horizontal bar turns out to be hidden.
        ScrollBT = VBar0.Height   '水平バーの幅を物差しの高さに入れる

        'ページパネル上のすべての写真を表示非表示にする
        '表示中の写真を取り除く
        For idx = 0 To wKosuL - 1
            ' The hide loops for photos, tags, titles and comments use the old count wKosuL, not
            ' koma, so they reach every control the previous layout placed on this page.
            If cDrawPicture.GetUbound(frmAlbum.ExPic, 0) >= idx Then
                If frmAlbum.ExPic(idx) IsNot Nothing Then
                    frmAlbum.ExPic(idx).Visible = False
                End If
            End If
        Next idx
        For idx = 0 To wKosuL - 1
            If cDrawPicture.GetUbound(frmAlbum.PicTag, 0) >= idx Then
                If frmAlbum.PicTag(idx) IsNot Nothing Then
                    frmAlbum.PicTag(idx).Visible = False
                End If
            End If
        Next idx

        ' Unlike the loops above, markers are cleared and hidden across the whole array, whatever
        ' page they were on.
        For idx = 0 To cDrawPicture.GetUbound(frmAlbum.ExMamezu, 0)
            If frmAlbum.ExMamezu(idx) IsNot Nothing Then
                cPictureShow.PictClear(frmAlbum.ExMamezu(idx))
                frmAlbum.ExMamezu(idx).Visible = False
            End If
        Next idx

        '写真のタイトル、コメントの非表示
        For idx = 0 To wKosuL - 1
            ' Titles and comments are emptied as well as hidden, so a recreated or reused box
            ' starts without the previous page's text.
            If cDrawPicture.GetUbound(frmAlbum.ExTitle, 0) >= idx Then
                If frmAlbum.ExTitle(idx) IsNot Nothing Then
                    DirectCast(frmAlbum.ExTitle(idx), RichTextBox).Text = String.Empty
                    frmAlbum.ExTitle(idx).Rtf = String.Empty
                    frmAlbum.ExTitle(idx).Visible = False
                End If
            End If
        Next idx
        For idx = 0 To wKosuL - 1
            If cDrawPicture.GetUbound(frmAlbum.ExComment, 0) >= idx Then
                If frmAlbum.ExComment(idx) IsNot Nothing Then
                    DirectCast(frmAlbum.ExComment(idx), RichTextBox).Text = String.Empty
                    frmAlbum.ExComment(idx).Rtf = String.Empty
                    frmAlbum.ExComment(idx).Visible = False
                End If
            End If
        Next idx
        '----------------------------------------------------------------
        If frmAlbum.PagePanel(0) Is Nothing Then
            ' The panel, stripe and page-number label are created if missing, because everything
            ' below dereferences them without further checks.
            frmAlbum.CreatePagePanel(0)
        End If
        If frmAlbum.PageStripe(0) Is Nothing Then
            frmAlbum.CreatePageStripe(0)
        End If

        If frmAlbum.LabelPageNum(0) Is Nothing Then
            frmAlbum.CreateLabelPageNum()
        End If
        If frmAlbum.FlagLayoutChange = True Then
            '写真の再作成
            'ムメシズクはじめ特殊な画像を先に削除しておく
            For idx = cDrawPicture.GetUbound(frmAlbum.ExMamezu, 0) To 0 Step -1
                frmAlbum.DisposeExMamezu(idx)
            Next idx
            frmAlbum.ExMamezu = Nothing

            If (m_FormerLayoutType = LayoutPage.DoublePage Or m_FormerLayoutType = LayoutPage.Single_DoublePage) And frmAlbum.FlagFirstLayoutChanged = True Then
                ' Second-page controls are disposed only in the same two-page-to-any case that hid
                ' them above. Without this, those controls would stay alive in their arrays after
                ' the switch.
                frmAlbum.DisposeHeader(1)
                frmAlbum.DisposeFooter(1)
                'タグの開放
                For idx = wKosuL To wKosuR - 1
                    If cDrawPicture.GetUbound(frmAlbum.PicTag, 0) >= idx Then
                        frmAlbum.DisposePicTag(idx)
                    End If
                Next idx
                '写真の開放
                For idx = wKosuL To wKosuR - 1
                    If cDrawPicture.GetUbound(frmAlbum.ExPic, 0) >= idx Then
                        frmAlbum.DisposeExPic(idx)
                    End If
                Next idx
                For idx = wKosuL To wKosuR - 1
                    If cDrawPicture.GetUbound(frmAlbum.PicTag, 0) >= idx Then
                        If frmAlbum.PicTag(idx) IsNot Nothing Then
                            frmAlbum.PicTag(idx).Visible = False
                        End If
                    End If
                Next idx
                'タイトルの開放
                For idx = wKosuL To wKosuR - 1
                    If cDrawPicture.GetUbound(frmAlbum.ExTitle, 0) >= idx Then
                        frmAlbum.DisposeTitle(idx)
                    End If
                Next idx
                'コメントの開放
                For idx = wKosuL To wKosuR - 1
                    If cDrawPicture.GetUbound(frmAlbum.ExComment, 0) >= idx Then
                        frmAlbum.DisposeComment(idx)
                    End If
                Next idx

                If frmAlbum.FlagFirstLayoutChanged = True Then
                    frmAlbum.DisposePagePanel(1)
                    frmAlbum.DisposePageStripe(1)
                    If frmAlbum.LabelPageNum(1) IsNot Nothing Then
                        frmAlbum.LabelPageNum(1).Dispose()
                        frmAlbum.LabelPageNum(1) = Nothing
                    End If
                End If
            End If
            'ヘッダーフッターシートの再作成
            frmAlbum.DisposeHeader(0)
            ' The left header and footer are rebuilt on every layout change, so they start with
            ' the default font before the scaled font is applied further down.
            frmAlbum.CreateHeader(0)
            frmAlbum.DisposeFooter(0)
            frmAlbum.CreateFooter(0)
            'タグの開放
            For idx = 0 To wKosuL - 1
                ' For each kind of cell control, the old wKosuL controls are disposed and the
                ' array is set to Nothing before the new ones are created. Tags, photos, titles
                ' and comments are then created for indices 0 to koma-1.
                If cDrawPicture.GetUbound(frmAlbum.PicTag, 0) >= idx Then
                    frmAlbum.DisposePicTag(idx)
                End If
            Next idx
            frmAlbum.PicTag = Nothing
            For idx = 0 To koma - 1
                frmAlbum.CreatePicTag(idx, 0)
            Next idx
            '新たな写真の再作成
            For idx = 0 To wKosuL - 1
                If cDrawPicture.GetUbound(frmAlbum.ExPic, 0) >= idx Then
                    frmAlbum.DisposeExPic(idx)
                End If
            Next idx
            frmAlbum.ExPic = Nothing
            For idx = 0 To koma - 1
                frmAlbum.CreateExPic(idx, 0)
            Next idx

            ' Markers are created when this page shows them. In any layout other than SinglePage,
            ' the next page's setting also triggers creation. In SinglePage only this page's flag
            ' counts.
            If cPageAttribute.GetMamezuShow(wPageNum) = True Then
                For idx = 0 To koma - 1
                    frmAlbum.CreateExMamezu(idx, 0)
                Next idx
            Else
                If LayoutType <> LayoutPage.SinglePage Then
                    If cPageAttribute.GetMamezuShow(m_PageNumL + 1) = True Then
                        For idx = 0 To koma - 1
                            frmAlbum.CreateExMamezu(idx, 0)
                        Next idx
                    End If
                End If
            End If

            For idx = 0 To wKosuL - 1
                If cDrawPicture.GetUbound(frmAlbum.ExTitle, 0) >= idx Then
                    frmAlbum.DisposeTitle(idx)
                End If
            Next idx
            frmAlbum.ExTitle = Nothing
            For idx = 0 To koma - 1
                frmAlbum.CreateTitle(idx, 0)
            Next idx

            For idx = 0 To wKosuL - 1
                If cDrawPicture.GetUbound(frmAlbum.ExComment, 0) >= idx Then
                    frmAlbum.DisposeComment(idx)
                End If
            Next idx
            frmAlbum.ExComment = Nothing
            For idx = 0 To koma - 1
                frmAlbum.CreateComment(idx, 0)
            Next idx
        End If
        '---- Page Number ----
        frmAlbum.CreateTextPageNum()
        '---------------------

        With LP0
            ' CnnOpx and CnnOp hold the viewport client size in pixels; the zoom, centring and
            ' scroll-bar sizes below are all measured against them.
            CnnOpx = .ClientRectangle.Width
            CnnOp = .ClientRectangle.Height
        End With

        ' Each step of ChangeIndex multiplies the target size by 1.3, and index 0 leaves it
        ' unchanged. For a 1000-pixel-wide viewport, index 2 gives G1 = 1000 * 1.69 = 1690. G1 and
        ' G2 are reused further down for header and footer heights.
        G1 = CnnOpx * (1.3F ^ frmAlbum.ChangeIndex)
        G2 = CnnOp * (1.3F ^ frmAlbum.ChangeIndex)

        pPageNum = cPageAttribute.GetLayoutStyle(wPageNum)
        If pPageNum = 1 Or pPageNum = 4 Then
            PageMinHP = 0.4F * CMillToPixelX   '改良の余地あり
        Else
            PageMinHP = 0.4F * CMillToPixelX   '改良の余地あり
        End If
        '-----------------------------------------
        ScrRatio = G2 / G1
        If LayoutType = LayoutPage.DoublePage Or LayoutType = LayoutPage.Single_DoublePage Then
            MarginV = PageMarginV
        End If
        '--------------------
        Call cAlbum1.GetAlbumPaperSizeEx(m_FlagPaperSize, FpP, PageHh, Hh, True)
        ' GetAlbumPaperSizeEx supplies the paper width (PageHh) and height (Hh). They are scaled
        ' into pixels here, and their ratio Hh / PageHh fixes the panel's aspect.
        PageHh = PageHh * CMillToPixelX
        Hh = Hh * CMillToPixelY
        PicTmp = My.Resources.ページ厚み2
        ' The horizontal page margin is the resource bitmap's width scaled by the zoom factor G1 /
        ' CnnOpx, plus one CMillToPixelX unit. A 10-pixel bitmap at zoom 1.69 with CMillToPixelX
        ' 3.78 gives 16.9 + 3.78 = 20.68.
        PageMarginH = PicTmp.Width * G1 / CnnOpx + CMillToPixelX

        ' When either page has orientation flag 1, the top offset factor is built from the scaled
        ' bitmap width and the page-number box height, both expressed in PageMarginV units.
        ' Otherwise fixed factors 3 and 1 are used. The panel top is PagePanelTopFactor *
        ' PageMarginV.
        If FpP = 1 Or HpP = 1 Then
            If frmAlbum.txtLeftPageNum IsNot Nothing Then
                PagePanelTopFactor = (PicTmp.Width * G1 / CnnOpx + frmAlbum.txtLeftPageNum.Height) / PageMarginV + 0.5
            Else
                PagePanelTopFactor = PicTmp.Width * G1 / CnnOpx / PageMarginV
            End If
            PagePanelBottomFactor = 1 * G1 / CnnOpx
        Else
            PagePanelTopFactor = 3
            PagePanelBottomFactor = 1
        End If
        PicTmp.Dispose()
        ' The bitmap is loaded again just to measure the stripe width, and is disposed after each
        ' use.
        PicTmp = My.Resources.ページ厚み2
        PageStripeWidth = GetPageStripeWidth(PicTmp)
        PicTmp.Dispose()

        Select Case m_FlagPaperSize
            Case 0
                If FpP = 0 Then
                    moji = "A4縦"
                Else
                    moji = "A4横"
                End If
            Case 1
                If FpP = 0 Then
                    moji = "A3縦"
                Else
                    moji = "A3横"
                End If
            Case 2
                If FpP = 0 Then
                    moji = "B4縦"
                Else
                    moji = "B4横"
                End If
            Case 3
                If FpP = 0 Then
                    moji = "B5縦"
                Else
                    moji = "B5横"
                End If
            Case 4
                If FpP = 0 Then
                    moji = m_UserPaperName & "縦"
                Else
                    moji = m_UserPaperName & "横"
                End If
                moji = fStrCut(moji, PageViewScaleBT)
        End Select
        Dim png As PanelEx = frmAlbum.PagePanel(0)
        g = png.CreateGraphics
        g.Clear(png.BackColor)
        g.Dispose()
        png = Nothing

        ' The display baseline is reset from the zoomed size only when the layout itself changes,
        ' not on every call.
        If frmAlbum.FlagLayoutChange = True Then
            '-------------- 基準となる表示倍率をリセット ----
            表示基準リセット(G1, G2)
            '--------------------------------------------------------
        End If

        ' Single page with OptWH fits the page to the zoomed width; without OptWH it fits the page
        ' to the zoomed height. The DoublePage helpers return scroll extents in ScrX, which are
        ' used at the end to size the scroll bars.
        If LayoutType <> LayoutPage.Single_DoublePage Then
            If OptWH = True Then
                '------------------------
                If LayoutType = LayoutPage.SinglePage Then
                    ' Width fit: the panel width is G1 minus both margins, and the height follows
                    ' the paper aspect. With G1 1000, PageMarginH 20 and 210 by 297 paper, width =
                    ' 960 and height = 960 * 297 / 210 ≈ 1357.7.
                    With frmAlbum.PagePanel(0)
                        .Left = PageMarginH
                        .Width = G1 - 2 * PageMarginH
                        .Height = .Width * Hh / PageHh
                        ' The panel is centred vertically only when the viewport has room for it
                        ' plus the top offset and the scroll strip. With CnnOp 900, height 600,
                        ' factor 3, PageMarginV 10 and ScrollBT 17, 900 > 647, so Top = 150.
                        ' Otherwise it is pinned at the top offset.
                        If CnnOp > .Height + PagePanelTopFactor * PageMarginV + ScrollBT Then
                            .Top = (CnnOp - .Height) / 2
                        Else
                            .Top = PagePanelTopFactor * PageMarginV
                        End If
                    End With
                ElseIf LayoutType = LayoutPage.DoublePage Then
                    ScrX = PageHabaKijunForTateDoublePage(FpP, HpP, 0, G1, Hh, PageHh, CnnOpx, CnnOp)
                End If
            Else
                '高さ基準は横のダブルでなくても基準が必要
                If LayoutType = LayoutPage.SinglePage Then
                    ' Height fit: the panel fills G2 below the top offset and above the scroll
                    ' strip, and loses a further PageMarginH when FpP is not 0. With G2 900,
                    ' factor 3, margin 10 and ScrollBT 17, height = 853 and width = 853 * 210 /
                    ' 297 ≈ 603. The page is then centred horizontally if it fits.
                    With frmAlbum.PagePanel(0)
                        .Top = PageMarginV * PagePanelTopFactor
                        If FpP = 0 Then
                            .Height = G2 - PagePanelTopFactor * PageMarginV - ScrollBT
                        Else
                            .Height = G2 - PagePanelTopFactor * PageMarginV - PageMarginH - ScrollBT
                        End If
                        .Width = .Height * PageHh / Hh
                        If CnnOpx > .Width + PageMarginH * 2 Then
                            .Left = (CnnOpx - .Width) / 2
                        Else
                            .Left = PageMarginH
                        End If
                    End With
                ElseIf LayoutType = LayoutPage.DoublePage Then
                    ScrX = PageTakasaKijunForTateDoublePage(FpP, HpP, 0, G2, Hh, PageHh, CnnOpx, CnnOp)
                End If
            End If
        Else
            ' m_FlagOpt is True only while one of the double-page helpers runs. At zoom index 0, a
            ' viewport at least 1.5 times as tall as it is wide (ScrRatio = G2 / G1, the same as
            ' CnnOp / CnnOpx) takes the special-case helper. Otherwise the width or height helper
            ' is chosen by OptWH.
            m_FlagOpt = True
            If frmAlbum.ChangeIndex = 0 Then
                If ScrRatio < 1.5 Then
                    If OptWH = True Then
                        ScrX = PageHabaKijunForTateDoublePage(FpP, HpP, 0, G1, Hh, PageHh, CnnOpx, CnnOp)
                    Else
                        '高さ基準は横のダブルでなくても基準が必要
                        ScrX = PageTakasaKijunForTateDoublePage(FpP, HpP, 0, G2, Hh, PageHh, CnnOpx, CnnOp)
                    End If
                Else
                    ScrX = PageSpecialCaseForDoublePage(FpP, HpP, 0, G1, G2, Hh, PageHh, CnnOpx, CnnOp)
                End If
            Else
                If OptWH = True Then
                    ScrX = PageHabaKijunForTateDoublePage(FpP, HpP, 0, G1, Hh, PageHh, CnnOpx, CnnOp)
                Else
                    ScrX = PageTakasaKijunForTateDoublePage(FpP, HpP, 0, G2, Hh, PageHh, CnnOpx, CnnOp)
                End If
            End If
            m_FlagOpt = False
        End If
        ' pSCR is the ratio of the panel's pixel width to the paper width in pixels, and every
        ' millimetre attribute below is multiplied by CMillToPixel and pSCR. A panel of 960 on
        ' paper of 210 * 3.78 = 793.8 gives pSCR ≈ 1.209. PageScale keeps the value for
        ' SetLineSpace further down.
        pSCR = frmAlbum.PagePanel(0).ClientRectangle.Width / PageHh
        frmAlbum.PageScale = pSCR
        PageBW = 1 * CMillToPixelX

        ' The stripe is added only after the panel's final size and position are set above.
        AddPageStripe(0)

        '載せるLabelのサイズ設定
        'LabelとPanelの間に間隙がないと見栄えが悪くなってしまう
        If LayoutType = LayoutPage.SinglePage Then
            ' The hidden page-number label sits one PageBW above the panel. It is left-aligned on
            ' a single page and centred over the panel otherwise. A panel at Left 100 and Width
            ' 960 with a 200-wide label gives Left = 100 + 380 = 480. When FpP is not 0 it is
            ' raised by a further stripe width.
            With frmAlbum.LabelPageNum(0)
                .Visible = False
                .Width = frmAlbum.txtLeftPageNum.Width * 2 + PageViewScaleBT
                .Left = frmAlbum.PagePanel(0).Left
                .Top = frmAlbum.PagePanel(0).Top - .Height - PageBW
            End With
        Else
            With frmAlbum.LabelPageNum(0)
                .Visible = False
                .Width = frmAlbum.txtLeftPageNum.Width * 2 + PageViewScaleBT
                .Left = frmAlbum.PagePanel(0).Left + (frmAlbum.PagePanel(0).Width - .Width) / 2
                If FpP = 0 Then
                    .Top = frmAlbum.PagePanel(0).Top - .Height - PageBW
                Else
                    'TEXTbox+pagestripe
                    .Top = frmAlbum.PagePanel(0).Top - .Height - PageBW - PageStripeWidth
                End If
            End With
        End If

        With frmAlbum.txtLeftPageNum
            ' The page-number box sits 8 pixels inside the label and is centred on it vertically.
            ' BringToFront keeps it drawn over the label.
            .Left = frmAlbum.LabelPageNum(0).Left + 8
            .Top = frmAlbum.LabelPageNum(0).Top + (frmAlbum.LabelPageNum(0).Height - .Height) / 2
            .BringToFront()
        End With

        '--- Data Album and Group Server ----
        LAData = frmAlbum.LabelAlbumData
        LGServer = frmAlbum.LabelGroupName
        SetLabelAlbumData_LabelGroupNamePos(LP0, LAData, LGServer)
        '------------------------------------
        If LayoutType = LayoutPage.SinglePage Then
            PL1 = m_PageNumL
        Else
            If m_PageNumL <> 0 Then
                PL1 = m_PageNumL
            Else
                PL1 = 1
            End If
        End If
        '-----------------------
        Scr1 = CInt(cPageAttribute.GetHPV(wPageNum) * CMillToPixelY)
        ' The header and footer gaps are read in millimetres and rounded to whole pixels by CInt.
        ' A gap whose on-screen size (times pSCR) falls below PageMinHP is replaced by
        ' CInt(PageMinHP).
        Scr2 = CInt(cPageAttribute.GetFPV(wPageNum) * CMillToPixelY)
        If Scr1 * pSCR < PageMinHP Then Scr1 = CInt(PageMinHP)
        If Scr2 * pSCR < PageMinHP Then Scr2 = CInt(PageMinHP)

        ' G1 and G2 are reused here. They now hold the header block height (header plus its gap)
        ' and the footer block height, or 0 when that part is off. They stay unscaled until
        ' multiplied by pSCR below.
        If Flg5 = True Then G1 = cPageAttribute.GetHeadH(wPageNum) * CMillToPixelY + Scr1 Else G1 = 0
        If TF = True Then G2 = cPageAttribute.GetFootH(wPageNum) * CMillToPixelY + Scr2 Else G2 = 0

        '-----------------------
        OldLBj = cPageAttribute.GetFlagSelectedPaper(m_PageNumL)
        ' The margin set is picked from the cPublicVar arrays by the selected-paper value of
        ' m_PageNumL. The grid then fills the panel's client area, PageCnnOpx by PageCnnOp.
        PageCnnOpx = frmAlbum.PagePanel(0).ClientRectangle.Width
        PageCnnOp = frmAlbum.PagePanel(0).ClientRectangle.Height

        PPH = cPageAttribute.GetPPH(wPageNum) * CMillToPixelX * pSCR
        PPV = cPageAttribute.GetPPV(wPageNum) * CMillToPixelY * pSCR
        PCL = cPublicVar.Lmargin(OldLBj) * CMillToPixelX * pSCR
        PCR = cPublicVar.Rmargin(OldLBj) * CMillToPixelX * pSCR
        PCU = cPublicVar.Umargin(OldLBj) * CMillToPixelY * pSCR
        PCD = cPublicVar.Dmargin(OldLBj) * CMillToPixelY * pSCR
        PTV = cPageAttribute.GetPTV(wPageNum) * CMillToPixelY * pSCR
        TCVS = cPageAttribute.GetTCV(wPageNum) * CMillToPixelY * pSCR
        ' In DoublePage, left and right margins are swapped when FpP is 0, and top and bottom
        ' margins otherwise, before any cell position is computed.
        If LayoutType = LayoutPage.DoublePage Then
            If FpP = 0 Then
                TmP = PCL
                PCL = PCR
                PCR = TmP
            Else
                TmP = PCU
                PCU = PCD
                PCD = TmP
            End If
        End If
        ' Each gap is raised to at least PageMinHP, so a zero or tiny attribute still leaves that
        ' much space between cells.
        If PPH < PageMinHP Then
            PPH = PageMinHP
        End If
        If PPV < PageMinHP Then
            PPV = PageMinHP
        End If
        If PTV < PageMinHP Then
            PTV = PageMinHP
        End If
        If TCVS < PageMinHP Then
            TCVS = PageMinHP
        End If

        ' ComHbai caps the side text column in the one-column branches of styles 1 and 2. When
        ' comments are off, ComHpv stays 0 so the styles that stack comments under the photo
        ' reserve no height.
        ComHbai = cPageAttribute.GetCommentMaxW(wPageNum) * CMillToPixelX * pSCR
        If CF = True Then
            'この値は不変のようだ。
            ComHpv = cPageAttribute.GetCommentH(wPageNum) * CMillToPixelY * pSCR
        Else
            ComHpv = 0
        End If

        ' Header and footer heights are now in on-screen pixels, like every other grid measure
        ' below.
        G1 = G1 * pSCR
        G2 = G2 * pSCR

        With frmAlbum
            ' The layout style fixes where text goes. In style 1, title and comment share a column
            ' beside the photo. Style 2 puts the title above the photo and the comment beside it.
            ' Style 3 runs title, photo, comment from top to bottom. Style 4 runs photo, title,
            ' comment.
            Select Case (cPageAttribute.GetLayoutStyle(wPageNum))
                Case 1
                    ' ThPv is the title block height, the title plus its TCVS gap; it is 0 when
                    ' titles are off.
                    If Flg6 = True Then
                        ThPv = cPageAttribute.GetTitleH(wPageNum) * CMillToPixelY * pSCR + TCVS
                    Else
                        ThPv = 0
                    End If
                    ' PCHL is the gap between photo and text column and PPHP the minimum column
                    ' width. Both are 0 when there is neither title nor comment, so photos may
                    ' take the full cell width.
                    If Flg6 = False And CF = False Then
                        PCHL = 0
                        PPHP = 0
                    Else
                        PCHL = cPageAttribute.GetPCH(wPageNum) * CMillToPixelX * pSCR
                        PPHP = cPageAttribute.GetCommentMinW(wPageNum) * CMillToPixelX * pSCR
                        If PCHL < PageMinHP Then PCHL = PageMinHP
                    End If

                    ' FT is the row height if photos filled all vertical space, and FP is the
                    ' width that height gives at ratio GetnRatio. FL is the column width left
                    ' after margins, gaps and text columns, and TmP_H is the height at that width.
                    ' With height 1000, 2 rows, PPV 20, PCU = PCD = 30 and no header or footer, FT
                    ' = 460 and, at ratio 1.5, FP = 690.
                    FT = (PageCnnOp - (PCV - 1) * PPV - PCU - PCD - G1 - G2) / PCV
                    FP = FT * cPageAttribute.GetnRatio(wPageNum)
                    TmP_W = PPHP
                    FL = (PageCnnOpx - PCL - PCR - PCH * (TmP_W + PCHL) - (PCH - 1) * PPH) / PCH
                    TmP_H = FL / cPageAttribute.GetnRatio(wPageNum)
                    ' The smaller fit wins. Continuing the example, width 800 with PCL = PCR = 30,
                    ' 2 columns and PPH 20 gives FL = 360; since 690 > 360, W1 = 360 and H1 = 240.
                    ' The text column is then widened to all remaining width, or kept at 0 if it
                    ' has no minimum.
                    If FP <= FL Then W1 = FP : H1 = FT Else W1 = FL : H1 = TmP_H
                    '-------------------------
                    If PPHP = 0 Then TmP_W = 0 Else TmP_W = (PageCnnOpx - PCL - PCR - PCH * (W1 + PCHL) - (PCH - 1) * PPH) / PCH

                    ' PR and PeG are the leftover space per gap once cells are sized. In the
                    ' example PR = (1000 - 480 - 60) / 1 = 460 and PeG = (800 - 60 - 720) / 1 =
                    ' 20.
                    If PCV > 1 Then
                        PR = (PageCnnOp - PCV * H1 - G1 - G2 - PCU - PCD) / (PCV - 1)
                    End If
                    If PCH > 1 Then
                        PeG = (PageCnnOpx - PCL - PCR - PCH * (W1 + PCHL + TmP_W)) / (PCH - 1)
                    End If
                    ' With one column, the block is centred. Without text the photo alone is
                    ' centred. If the text column is wider than ComHbai it is capped to ComHbai
                    ' and photo, gap and column are centred together. Otherwise TmP_L stays 0.
                    If PCH = 1 Then
                        If Flg6 = False And CF = False Then
                            TmP_L = (PageCnnOpx - PCL - PCR - W1) / 2
                        Else
                            If TmP_W > ComHbai Then
                                TmP_L = (PageCnnOpx - PCL - PCR - W1 - ComHbai - PCHL) / 2
                                TmP_W = ComHbai
                            Else
                                TmP_L = 0
                            End If
                        End If

                    Else
                        TmP_L = 0
                    End If
                    ' A single row is centred vertically by splitting the leftover height above
                    ' and below, and never gets a negative offset.
                    If PCV = 1 Then
                        FT = (PageCnnOp - PCU - PCD - G1 - G2 - H1) / 2
                        If FT < 0 Then FT = 0
                    Else
                        FT = 0
                    End If
                    If PCV = 1 Then
                        PTmp_T = 0
                    Else
                        ' When two rows leave more than twice PPV, the gap is halved and the rest
                        ' goes equally above and below. In the example PR 460 > 40, so PTmp_T =
                        ' 230 and FT = (1000 - 480 - 230 - 60) / 2 = 115. The rows then start at
                        ' 145 and 615, and the bottom edge lands at 1000. Rounding both sides to
                        ' one decimal keeps near-equal values from tipping the test.
                        If PCV = 2 And Math.Round(PR, 1) > Math.Round(PPV * 2, 1) Then
                            PTmp_T = PR / 2
                            FT = (PageCnnOp - PCV * H1 - (PCV - 1) * PTmp_T - PCU - PCD - G1 - G2) / 2
                        Else
                            PTmp_T = PR
                        End If
                        If PTmp_T < 0 Then PTmp_T = 0
                    End If
                    If PCH = 1 Then
                        PeG = 0
                    Else
                        ' With two columns, no text minimum and a gap over twice PPH, the gap is
                        ' halved and the block centred the same way. In the example PeG 20 is not
                        ' above 40, so it is kept.
                        If PCH = 2 And PPHP = 0 And PeG > PPH * 2 Then
                            PeG = PeG / 2
                            TmP_L = (PageCnnOpx - PCL - PCR - PCH * (W1 + PCHL + TmP_W) - (PCH - 1) * PeG) / 2
                        Else
                            PeG = PeG
                        End If
                        If PeG < 0 Then PeG = 0
                    End If
                    ' The photo width is shared through cPublicVar as W1 / pSCR * CMillToPixelX.
                    ' For example, W1 360, pSCR 1.2 and CMillToPixelX 3.78 give 1134.
                    cPublicVar.AlbumPicWidthL = W1 / pSCR * CMillToPixelX
                    ' AKS is the total grid width: columns times pitch minus the trailing gap. In
                    ' the example it is 2 * (360 + 20) - 20 = 740, which is exactly 800 - 60.
                    ' Header and footer span this width.
                    AKS = PCH * (W1 + PCHL + TmP_W + PeG) - PeG
                    If Flg5 = True Then
                        ' The header sits on the top margin and loses its Scr1 gap, so that gap
                        ' falls between header and first row.
                        .TextHeader(0).SetBounds(PCL + TmP_L, PCU, AKS, G1 - Scr1 * pSCR)
                    End If
                    ' tHbai is the horizontal pitch per column and KANo2 the vertical pitch per
                    ' row; each cell's origin is its index times the pitch plus a fixed offset.
                    tHbai = W1 + PCHL + TmP_W + PeG
                    KANo2 = PTmp_T + H1
                    ' SetPicAndTCPos supplies picPos and ptcPos, the x of the first column's photo
                    ' and of its text column; later columns add tHbai to each.
                    Call mSetPicTCPos.SetPicAndTCPos(wPageNum, PCL, TmP_L, PCHL, W1, TmP_W, picPos, ptcPos)
                    ' With FlagTYArray, indices run down columns first: idx = (column - 1) * PCV +
                    ' row - 1, so with 3 rows, column 2 row 1 is index 3. Otherwise they run along
                    ' rows: idx = (row - 1) * PCH + column - 1. StT and YokoTmp swap meaning
                    ' between the two branches.
                    If FlagTYArray = True Then
                        For StT = 1 To PCH
                            For YokoTmp = 1 To PCV
                                tCg = CSng(StT - 1) * tHbai + picPos
                                tCt = CSng(YokoTmp - 1) * KANo2 + PCU + G1 + FT

                                '1-1-1
                                .ExPic(((StT - 1) * PCV) + YokoTmp - 1).SetBounds(tCg, tCt, W1, H1)
                                ' In style 1 the title takes the top ThPv - TCVS of the text
                                ' column and the comment fills the rest, H1 - ThPv. Title, gap and
                                ' comment together match the photo height.
                                If Flg6 = True Then
                                    tCi = CSng(StT - 1) * tHbai + ptcPos
                                    tCo = tCt
                                    '1-2-1
                                    .ExTitle(((StT - 1) * PCV) + YokoTmp - 1).SetBounds(tCi, tCo, TmP_W, ThPv - TCVS)
                                End If
                                If CF = True Then
                                    'Comment 枠の位置設定
                                    tCi = CSng(StT - 1) * tHbai + ptcPos
                                    tCo = tCt + ThPv
                                    .ExComment(((StT - 1) * PCV) + YokoTmp - 1).SetBounds(tCi, tCo, TmP_W, H1 - ThPv)
                                End If
                            Next YokoTmp
                        Next StT
                    Else
                        For StT = 1 To PCV
                            For YokoTmp = 1 To PCH
                                tCg = CSng(YokoTmp - 1) * tHbai + picPos
                                tCt = CSng(StT - 1) * KANo2 + PCU + G1 + FT
                                '1-1-1
                                .ExPic(((StT - 1) * PCH) + YokoTmp - 1).SetBounds(tCg, tCt, W1, H1)
                                If Flg6 = True Then
                                    tCi = CSng(YokoTmp - 1) * tHbai + ptcPos
                                    tCo = tCt
                                    '1-2-1
                                    .ExTitle(((StT - 1) * PCH) + YokoTmp - 1).SetBounds(tCi, tCo, TmP_W, ThPv - TCVS)
                                End If
                                If CF = True Then
                                    'Comment 枠の位置設定
                                    tCi = CSng(YokoTmp - 1) * tHbai + ptcPos
                                    tCo = tCt + ThPv
                                    .ExComment(((StT - 1) * PCH) + YokoTmp - 1).SetBounds(tCi, tCo, TmP_W, H1 - ThPv)
                                End If
                            Next YokoTmp
                        Next StT
                    End If
                    If TF = True Then
                        ' The footer starts Scr2 below the bottom of the grid area and ends on the
                        ' bottom margin. Its height is the footer block minus that gap.
                        .TextFooter(0).SetBounds(PCL + TmP_L, PageCnnOp - PCD - G2 + Scr2 * pSCR, AKS, G2 - Scr2 * pSCR)
                    End If
                Case 2
                    If Flg6 = True Then
                        ' In style 2 the title stacks above the photo, so its block (title plus
                        ' PTV) is subtracted once per row before the row height is found.
                        ThPv = cPageAttribute.GetTitleH(wPageNum) * CMillToPixelY * pSCR + PTV
                    Else
                        ThPv = 0
                    End If
                    ' Only comments need the side column here, because titles sit above the photo;
                    ' PCHL and PPHP are 0 whenever comments are off.
                    If CF = False Then
                        PCHL = 0
                        PPHP = 0
                    Else
                        PCHL = cPageAttribute.GetPCH(wPageNum) * CMillToPixelX * pSCR
                        PPHP = cPageAttribute.GetCommentMinW(wPageNum) * CMillToPixelX * pSCR
                        If PCHL < PageMinHP Then PCHL = PageMinHP
                    End If
                    FT = (PageCnnOp - (PCV - 1) * PPV - PCV * ThPv - PCU - PCD - G1 - G2) / PCV
                    FP = FT * cPageAttribute.GetnRatio(wPageNum)
                    TmP_W = PPHP
                    FL = (PageCnnOpx - PCL - PCR - PCH * (TmP_W + PCHL) - (PCH - 1) * PPH) / PCH
                    TmP_H = FL / cPageAttribute.GetnRatio(wPageNum)
                    If FP <= FL Then W1 = FP : H1 = FT Else W1 = FL : H1 = TmP_H
                    If PPHP = 0 Then TmP_W = 0 Else TmP_W = (PageCnnOpx - PCL - PCR - PCH * (W1 + PCHL) - (PCH - 1) * PPH) / PCH

                    If PCV > 1 Then
                        ' The leftover per row gap also removes the title block of each row,
                        ' matching how KANo2 later includes ThPv.
                        PR = (PageCnnOp - PCV * (H1 + ThPv) - G1 - G2 - PCU - PCD) / (PCV - 1)
                    End If
                    If PCH > 1 Then
                        PeG = (PageCnnOpx - PCL - PCR - PCH * (W1 + PCHL + TmP_W)) / (PCH - 1)
                    End If
                    If PCH = 1 Then
                        If CF = False Then
                            TmP_L = (PageCnnOpx - PCL - PCR - W1) / 2
                        Else
                            If TmP_W > ComHbai Then
                                TmP_L = (PageCnnOpx - PCL - PCR - W1 - ComHbai - PCHL) / 2
                                TmP_W = ComHbai
                            Else
                                TmP_L = 0
                            End If
                        End If

                    Else
                        TmP_L = 0
                    End If
                    If PCV = 1 Then
                        FT = (PageCnnOp - ThPv - PCU - PCD - G1 - G2 - H1) / 2
                    Else
                        FT = 0
                    End If
                    If PCV = 1 Then
                        PTmp_T = 0
                    Else
                        If PCV = 2 And Math.Round(PR, 1) > Math.Round(PPV * 2, 1) Then
                            PTmp_T = PR / 2
                            FT = (PageCnnOp - PCV * (H1 + ThPv) - PTmp_T * (PCV - 1) - G1 - G2 - PCU - PCD) / 2
                        Else
                            PTmp_T = PR
                        End If
                        If PTmp_T < 0 Then PTmp_T = 0
                    End If

                    If PCH = 1 Then
                        PeG = 0
                    Else
                        If PCH = 2 And PPHP = 0 And PeG > PPH * 2 Then
                            PeG = PeG / 2
                            TmP_L = (PageCnnOpx - PCL - PCR - PCH * (W1 + PCHL + TmP_W) - PeG * (PCH - 1)) / 2
                        Else
                            PeG = PeG
                        End If
                        If PeG < 0 Then PeG = 0
                    End If
                    cPublicVar.AlbumPicWidthL = W1 / pSCR * CMillToPixelX
                    AKS = PCH * (W1 + PCHL + TmP_W + PeG) - PeG
                    If Flg5 = True Then
                        frmAlbum.TextHeader(0).SetBounds(PCL + TmP_L, PCU, AKS, G1 - Scr1 * pSCR)
                    End If
                    tHbai = W1 + PCHL + TmP_W + PeG
                    ' The row pitch is gap, photo and title block together; the photo is drawn
                    ' ThPv below the row top.
                    KANo2 = PTmp_T + H1 + ThPv
                    Call mSetPicTCPos.SetPicAndTCPos(wPageNum, PCL, TmP_L, PCHL, W1, TmP_W, picPos, ptcPos)
                    If FlagTYArray = True Then
                        For StT = 1 To PCH
                            For YokoTmp = 1 To PCV
                                tCg = CSng(StT - 1) * tHbai + picPos
                                tCt = CSng(YokoTmp - 1) * KANo2 + PCU + G1 + FT
                                If Flg6 = True Then
                                    '2-1-1
                                    .ExTitle(((StT - 1) * PCV) + YokoTmp - 1).SetBounds(tCg, tCt, W1, ThPv - PTV)
                                End If
                                tCi = tCg
                                tCo = tCt + ThPv
                                '2-2-1
                                .ExPic(((StT - 1) * PCV) + YokoTmp - 1).SetBounds(tCi, tCo, W1, H1)
                                If CF = True Then
                                    'Comment 枠の位置設定
                                    tCi = CSng(StT - 1) * tHbai + ptcPos
                                    tCo = tCo
                                    ' The comment lines up with the photo's top and height, in the
                                    ' side column at ptcPos.
                                    .ExComment(((StT - 1) * PCV) + YokoTmp - 1).SetBounds(tCi, tCo, TmP_W, H1)
                                End If
                            Next YokoTmp
                        Next StT
                    Else
                        For StT = 1 To PCV
                            For YokoTmp = 1 To PCH
                                tCg = CSng(YokoTmp - 1) * tHbai + picPos
                                tCt = CSng(StT - 1) * KANo2 + PCU + G1 + FT
                                If Flg6 = True Then
                                    '2-1-1
                                    .ExTitle(((StT - 1) * PCH) + YokoTmp - 1).SetBounds(tCg, tCt, W1, ThPv - PTV)
                                End If
                                tCi = tCg
                                tCo = tCt + ThPv
                                '2-2-1
                                .ExPic(((StT - 1) * PCH) + YokoTmp - 1).SetBounds(tCi, tCo, W1, H1)
                                If CF = True Then
                                    'Comment 枠の位置設定
                                    tCi = CSng(YokoTmp - 1) * tHbai + ptcPos
                                    tCo = tCo
                                    .ExComment(((StT - 1) * PCH) + YokoTmp - 1).SetBounds(tCi, tCo, TmP_W, H1)
                                End If
                            Next YokoTmp
                        Next StT
                    End If
                    If TF = True Then
                        .TextFooter(0).SetBounds(PCL + TmP_L, PageCnnOp - PCD - G2 + Scr2 * pSCR, AKS, G2 - Scr2 * pSCR)
                    End If
                Case 3
                    If Flg6 = True Then
                        ThPv = cPageAttribute.GetTitleH(wPageNum) * CMillToPixelY * pSCR + PTV
                    Else
                        ThPv = 0
                    End If
                    ' In style 3 there is no side column; the comment sits under the photo after a
                    ' PPVP gap, and PPVP is 0 when comments are off.
                    If CF = False Then
                        PPVP = 0
                    Else
                        PPVP = cPageAttribute.GetPCV(wPageNum) * CMillToPixelY * pSCR
                        If PPVP < PageMinHP Then PPVP = PageMinHP
                    End If
                    ' Each row reserves title block, comment height and PPVP besides the photo, so
                    ' all three are subtracted per row before the photo height is derived. Columns
                    ' use the full width less margins and gaps.
                    FT = (PageCnnOp - (PCV - 1) * PPV - PCV * (ThPv + ComHpv + PPVP) - PCU - PCD - G1 - G2) / PCV
                    FP = FT * cPageAttribute.GetnRatio(wPageNum)
                    FL = (PageCnnOpx - PCL - PCR - (PCH - 1) * PPH) / PCH
                    TmP_H = FL / cPageAttribute.GetnRatio(wPageNum)
                    If FP <= FL Then W1 = FP : H1 = FT Else W1 = FL : H1 = TmP_H
                    If PCV > 1 Then
                        PR = (PageCnnOp - PCV * (H1 + ThPv + ComHpv + PPVP) - G1 - G2 - PCU - PCD) / (PCV - 1)
                    End If
                    If PCH > 1 Then
                        PeG = (PageCnnOpx - PCL - PCR - PCH * W1) / (PCH - 1)
                    End If
                    If PCH = 1 Then
                        TmP_L = (PageCnnOpx - PCL - PCR - W1) / 2
                    Else
                        TmP_L = 0
                    End If
                    If PCV = 1 Then
                        FT = (PageCnnOp - ThPv - ComHpv - PPVP - PCU - PCD - G1 - G2 - H1) / 2
                    Else
                        FT = 0
                    End If
                    If PCV = 1 Then
                        PTmp_T = 0
                    Else
                        If PCV = 2 And Math.Round(PR, 1) > Math.Round(PPV * 2, 1) Then
                            PTmp_T = PR / 2
                            FT = (PageCnnOp - ((ThPv + ComHpv + PPVP + H1) * PCV + PTmp_T * (PCV - 1) + PCU _
                                 + PCD + G1 + G2)) / 2
                        Else
                            PTmp_T = PR
                        End If
                        If PTmp_T < 0 Then PTmp_T = 0
                    End If
                    If PCH = 1 Then
                        PeG = 0
                    Else
                        If PCH = 2 And PeG > PPH * 2 Then
                            PeG = PeG / 2
                            TmP_L = (PageCnnOpx - PCL - PCR - W1 * PCH - PeG * (PCH - 1)) / 2
                        Else
                            PeG = PeG
                        End If
                        If PeG < 0 Then PeG = 0
                    End If
                    cPublicVar.AlbumPicWidthL = W1 / pSCR * CMillToPixelX
                    AKS = PCH * (W1 + PeG) - PeG
                    If Flg5 = True Then
                        .TextHeader(0).SetBounds(PCL + TmP_L, PCU, AKS, G1 - Scr1 * pSCR)
                    End If
                    tHbai = W1 + PeG
                    ' Row pitch is title block, photo, PPVP, comment and row gap. Each cell's
                    ' controls are laid out top to bottom from the row origin tCt.
                    KANo2 = ThPv + H1 + ComHpv + PPVP + PTmp_T
                    If FlagTYArray = True Then
                        For StT = 1 To PCH
                            For YokoTmp = 1 To PCV
                                tCg = CSng(StT - 1) * tHbai + PCL + TmP_L
                                tCt = CSng(YokoTmp - 1) * KANo2 + PCU + G1 + FT
                                If Flg6 = True Then
                                    '3-1-1
                                    frmAlbum.ExTitle(((StT - 1) * PCV) + YokoTmp - 1).SetBounds(tCg, tCt, W1, ThPv - PTV)
                                End If
                                tCi = tCg
                                tCo = tCt + ThPv
                                '4-1-1
                                .ExPic(((StT - 1) * PCV) + YokoTmp - 1).SetBounds(tCi, tCo, W1, H1)
                                If CF = True Then
                                    'Comment 枠の位置設定
                                    tCi = tCi
                                    ' The comment starts H1 + PPVP below the photo's top and is
                                    ' ComHpv tall.
                                    tCo = tCo + H1 + PPVP
                                    .ExComment(((StT - 1) * PCV) + YokoTmp - 1).SetBounds(tCi, tCo, W1, ComHpv)
                                End If
                            Next YokoTmp
                        Next StT
                    Else
                        For StT = 1 To PCV
                            For YokoTmp = 1 To PCH
                                tCg = CSng(YokoTmp - 1) * tHbai + PCL + TmP_L
                                tCt = CSng(StT - 1) * KANo2 + PCU + G1 + FT
                                If Flg6 = True Then
                                    '3-1-1
                                    .ExTitle(((StT - 1) * PCH) + YokoTmp - 1).SetBounds(tCg, tCt, W1, ThPv - PTV)
                                End If
                                tCi = tCg
                                tCo = tCt + ThPv
                                '4-1-1
                                .ExPic(((StT - 1) * PCH) + YokoTmp - 1).SetBounds(tCi, tCo, W1, H1)
                                If CF = True Then
                                    'Comment 枠の位置設定
                                    tCi = tCi
                                    tCo = tCo + H1 + PPVP
                                    .ExComment(((StT - 1) * PCH) + YokoTmp - 1).SetBounds(tCi, tCo, W1, ComHpv)
                                End If
                            Next YokoTmp
                        Next StT
                    End If

                    If TF = True Then
                        .TextFooter(0).SetBounds(PCL + TmP_L, PageCnnOp - PCD - G2 + Scr2 * pSCR, AKS, G2 - Scr2 * pSCR)
                    End If
                Case 4
                    If Flg6 = True Then
                        ThPv = cPageAttribute.GetTitleH(wPageNum) * CMillToPixelY * pSCR + TCVS
                    Else
                        ThPv = 0
                    End If
                    ' With a title but no comment, the title block drops its TCVS gap instead of
                    ' adding it, and TCVS becomes 0. A title height of 40 with TCVS 8 then gives
                    ' ThPv 32 and a 32-tall title box, where with comments on it would be ThPv 48
                    ' and a 40-tall box.
                    If CF = False And Flg6 = True Then
                        '字数0でタイトルがある場合
                        ThPv = cPageAttribute.GetTitleH(wPageNum) * CMillToPixelY * pSCR - TCVS
                        TCVS = 0
                    End If
                    ' PPVP separates the photo from the text under it and is 0 only when both
                    ' title and comment are off.
                    If Flg6 = False And CF = False Then
                        'タイトルがなく字数0の場合
                        PPVP = 0
                    Else
                        PPVP = cPageAttribute.GetPCV(wPageNum) * CMillToPixelY * pSCR
                        If PPVP < PageMinHP Then PPVP = PageMinHP
                    End If

                    FT = (PageCnnOp - (PCV - 1) * PPV - PCV * (ThPv + ComHpv + PPVP) - PCU - PCD - G1 - G2) / PCV
                    FP = FT * cPageAttribute.GetnRatio(wPageNum)
                    FL = (PageCnnOpx - PCL - PCR - (PCH - 1) * PPH) / PCH
                    TmP_H = FL / cPageAttribute.GetnRatio(wPageNum)
                    If FP <= FL Then W1 = FP : H1 = FT Else W1 = FL : H1 = TmP_H
                    If PCV > 1 Then
                        PR = (PageCnnOp - PCV * (H1 + ThPv + ComHpv + PPVP) - G1 - G2 - PCU - PCD) / (PCV - 1)
                    End If
                    If PCH > 1 Then
                        PeG = (PageCnnOpx - PCL - PCR - PCH * W1) / (PCH - 1)
                    End If
                    If PCH = 1 Then
                        TmP_L = (PageCnnOpx - PCL - PCR - W1) / 2
                    Else
                        TmP_L = 0
                    End If
                    If PCV = 1 Then
                        FT = (PageCnnOp - ThPv - ComHpv - PPVP - PCU - PCD - G1 - G2 - H1) / 2
                    Else
                        FT = 0
                    End If
                    If PCV = 1 Then
                        PTmp_T = 0
                    Else
                        If PCV = 2 And Math.Round(PR, 1) > Math.Round(PPV * 2, 1) Then
                            PTmp_T = PR / 2
                            FT = (PageCnnOp - PCV * (H1 + ThPv + ComHpv + PPVP) - PTmp_T * (PCV - 1) - G1 - G2 - PCU - PCD) / 2
                        Else
                            PTmp_T = PR
                        End If
                        If PTmp_T < 0 Then PTmp_T = 0
                    End If
                    If PCH = 1 Then
                        PeG = 0
                    Else
                        If PCH = 2 And PeG > PPH * 2 Then
                            PeG = PeG / 2
                            TmP_L = (PageCnnOpx - PCL - PCR - PCH * W1 - PeG * (PCH - 1)) / 2
                        Else
                            PeG = PeG
                        End If
                        If PeG < 0 Then PeG = 0
                    End If
                    cPublicVar.AlbumPicWidthL = W1 / pSCR * CMillToPixelX
                    AKS = PCH * (W1 + PeG) - PeG
                    If Flg5 = True Then
                        frmAlbum.TextHeader(0).SetBounds(PCL + TmP_L, PCU, AKS, G1 - Scr1 * pSCR)
                    End If
                    tHbai = W1 + PeG
                    KANo2 = ThPv + H1 + ComHpv + PPVP + PTmp_T
                    If FlagTYArray = True Then
                        For StT = 1 To PCH
                            For YokoTmp = 1 To PCV
                                '4-1-1
                                tCg = CSng(StT - 1) * tHbai + PCL + TmP_L
                                tCt = CSng(YokoTmp - 1) * KANo2 + PCU + G1 + FT
                                .ExPic(((StT - 1) * PCV) + YokoTmp - 1).SetBounds(tCg, tCt, W1, H1)
                                '3-1-1
                                tCi = tCg
                                ' In style 4 the title starts PPVP below the photo's bottom, and
                                ' the comment follows a further ThPv down.
                                tCo = tCt + H1 + PPVP
                                If Flg6 = True Then
                                    .ExTitle(((StT - 1) * PCV) + YokoTmp - 1).SetBounds(tCi, tCo, W1, ThPv - TCVS)
                                End If
                                If CF = True Then
                                    'Comment 枠の位置設定
                                    tCi = tCi
                                    tCo = tCo + ThPv
                                    .ExComment(((StT - 1) * PCV) + YokoTmp - 1).SetBounds(tCi, tCo, W1, ComHpv)
                                End If
                            Next YokoTmp
                        Next StT
                    Else
                        For StT = 1 To PCV
                            For YokoTmp = 1 To PCH
                                '4-1-1
                                tCg = CSng(YokoTmp - 1) * tHbai + PCL + TmP_L
                                tCt = CSng(StT - 1) * KANo2 + PCU + G1 + FT
                                .ExPic(((StT - 1) * PCH) + YokoTmp - 1).SetBounds(tCg, tCt, W1, H1)
                                '3-1-1
                                tCi = tCg
                                tCo = tCt + H1 + PPVP
                                If Flg6 = True Then
                                    .ExTitle(((StT - 1) * PCH) + YokoTmp - 1).SetBounds(tCi, tCo, W1, ThPv - TCVS)
                                End If
                                If CF = True Then
                                    'Comment 枠の位置設定
                                    tCi = tCi
                                    tCo = tCo + ThPv
                                    .ExComment(((StT - 1) * PCH) + YokoTmp - 1).SetBounds(tCi, tCo, W1, ComHpv)
                                End If
                            Next YokoTmp
                        Next StT
                    End If


                    If TF = True Then
                        .TextFooter(0).SetBounds(PCL + TmP_L, PageCnnOp - PCD - G2 + Scr2 * pSCR, AKS, G2 - Scr2 * pSCR)
                    End If
            End Select
        End With

        ' Header and footer fonts are rescaled by pSCR through GetFontSize and checked by
        ' CheckFontSize. Both Font and SelectionFont are replaced, so existing and newly typed
        ' text get the new size with the old name and style.
        If Flg5 = True Then
            ftsize2 = cPageAttribute.GetHeaderFontSize(wPageNum)
            G1 = GetFontSize(ftsize2, pSCR)
            CheckFontSize(frmAlbum.TextHeader(0), G1)
            FmL = DirectCast(frmAlbum.TextHeader(0), RichTextBox).Font
            DirectCast(frmAlbum.TextHeader(0), RichTextBox).Font = New System.Drawing.Font(FmL.Name, _
                                                                                           G1, _
                                                                                           FmL.Style)

            frmAlbum.TextHeader(0).SelectionFont = New System.Drawing.Font(FmL.Name, G1, FmL.Style)
        End If

        If TF = True Then
            ftsize3 = cPageAttribute.GetFooterFontSize(wPageNum)
            G1 = GetFontSize(ftsize3, pSCR)
            CheckFontSize(frmAlbum.TextFooter(0), G1)
            FmL = DirectCast(frmAlbum.TextFooter(0), RichTextBox).Font
            DirectCast(frmAlbum.TextFooter(0), RichTextBox).Font = New System.Drawing.Font(FmL.Name, _
                                                                                           G1, _
                                                                                           FmL.Style)
            frmAlbum.TextFooter(0).SelectionFont = New System.Drawing.Font(FmL.Name, G1, FmL.Style)
        End If

        ' One Font object, built from the title font index and the scaled size, is shared by all
        ' koma title boxes; line spacing then follows PageScale.
        If Flg6 = True Then
            ftsize4 = cPageAttribute.GetTitleFontSize(wPageNum)
            G1 = GetFontSize(ftsize4, pSCR)
            CheckFontSize(frmAlbum.ExTitle(0), G1)
            FmL = DirectCast(frmAlbum.ExTitle(0), RichTextBox).Font
            LNo1 = cPageAttribute.GetTitleFontName(wPageNum)
            FmL_W = New System.Drawing.Font(mFontName.GetFontNameArray(LNo1), G1, FmL.Style)
            For idx = 0 To koma - 1
                DirectCast(frmAlbum.ExTitle(idx), RichTextBox).Font = FmL_W
                frmAlbum.ExTitle(idx).SelectionFont = FmL_W
                SetLineSpace(frmAlbum.ExTitle(idx), frmAlbum.PageScale, TextBoxType.TitleType)
            Next idx
        End If

        ' GetCommentLineStrMaxLength is called before the comment font size is derived. The
        ' comment size comes from GetAlbumCommentFontSize rather than GetFontSize, and one Font is
        ' shared by all comment boxes.
        If CF = True Then
            Call GetCommentLineStrMaxLength(wPageNum)
            ftsize5 = cPageAttribute.GetCommentFontSize(wPageNum)
            G1 = GetAlbumCommentFontSize(0, ftsize5)
            FmL = DirectCast(frmAlbum.ExComment(0), RichTextBox).Font
            LNo2 = cPageAttribute.GetCommentFontName(wPageNum)
            FmL1 = New System.Drawing.Font(mFontName.GetFontNameArray(LNo2), G1, FmL.Style)
            For idx = 0 To koma - 1
                DirectCast(frmAlbum.ExComment(idx), RichTextBox).Font = FmL1
                frmAlbum.ExComment(idx).SelectionFont = FmL1
                SetLineSpace(frmAlbum.ExComment(idx), frmAlbum.PageScale, TextBoxType.CommentType)
            Next idx
        End If

        ' The new cell count is saved so the next call's hide and dispose loops cover indices 0 to
        ' PCV * PCH - 1.
        frmAlbum.OldKosuL = PCV * PCH
        ' Both bars return to 0 so the freshly placed panel is shown from its unscrolled origin.
        VBar1.Value = 0
        VBar0.Value = 0
        If Flg5 = True Then
            With frmAlbum.TextHeader(0)
                .Visible = True
                .Refresh()
                ' The window handle is read only after bounds and fonts are set, and is passed as
                ' a 32-bit value to SetTextCharacterPitch.
                hWnd = .Handle
                SetTextCharacterPitch(hWnd.ToInt32())
            End With
        End If
        ' Photos are shown and brought to the front; comments are brought forward after them, so
        ' they end up above the photos.
        For StT = 0 To koma - 1
            With frmAlbum.ExPic(StT)
                .Visible = True
                .BringToFront()
                .Refresh()
            End With
        Next StT
        If Flg6 = True Then
            For StT = 0 To koma - 1
                With frmAlbum.ExTitle(StT)
                    .Visible = True
                    hWnd = .Handle
                    SetTextCharacterPitch(hWnd.ToInt32())
                    .Refresh()
                End With
            Next StT
        End If
        If CF = True Then
            For StT = 0 To koma - 1
                With frmAlbum.ExComment(StT)
                    .BringToFront()
                    .Visible = True
                    hWnd = .Handle
                    SetTextCharacterPitch(hWnd.ToInt32())
                End With
            Next StT
            '--- ムメシズクの位置決定
            If cPageAttribute.GetMamezuShow(wPageNum) = True Then
                SetMamezuPos(0, koma - 1, wPageNum, pSCR, 0, True)
            End If
            '----------------------------------------------------------
        End If
        If TF = True Then
            With frmAlbum.TextFooter(0)
                .Visible = True
                hWnd = .Handle
                SetTextCharacterPitch(hWnd.ToInt32())
                .Refresh()
            End With
        End If

        ' The vertical bar runs the full height of the viewport at its left edge; the horizontal
        ' bar lies along the bottom at full client width.
        With VBar1
            .Left = 0
            .Top = 0
            .Height = LP0.Height
            .Refresh()
        End With

        With VBar0
            .Left = 0
            .Top = CnnOp - .Height
            .Width = LP0.ClientRectangle.Width
            .Refresh()
        End With

        ' A WinForms bar's reachable Value is Maximum - LargeChange + 1, so each Maximum adds 500
        ' - 1 to offset the LargeChange of 500. With the panel's right edge at 1200, a 50-unit
        ' allowance of 189 and a viewport of 1000, Maximum = 888 and the bar scrolls 389 pixels.
        ' Maximum is left as it was when the sum is not positive.
        VBar0.LargeChange = 500
        VBar1.LargeChange = 500
        With frmAlbum.PagePanel(0)
            ' The unscrolled positions of panel, label, stripe and page-number box are stored in
            ' module fields once placement is final.
            currPagePanelTop1 = .Top
            currPagePanelLeft1 = .Left
            currLabelPageNumLeft1 = frmAlbum.LabelPageNum(0).Left
            currLabelPageNumTop1 = frmAlbum.LabelPageNum(0).Top
            currPageStripeLeft1 = frmAlbum.PageStripe(0).Left
            currPageStripeTop1 = frmAlbum.PageStripe(0).Top
            currtxtLeftPageNumLeft1 = frmAlbum.txtLeftPageNum.Left
            currtxtLeftPageNumTop1 = frmAlbum.txtLeftPageNum.Top

            ' The horizontal bar appears when the panel's right edge passes the viewport. The
            ' vertical bar then appears when the panel's bottom passes the viewport height less
            ' the horizontal bar's height, which is 0 if that bar is hidden.
            If LayoutType = LayoutPage.SinglePage Then
                VBar0.Visible = .Left + .Width > CnnOpx
                VBar0.BringToFront()

                If .Left + .Width + 50 * CMillToPixelX * m_SCX - CnnOpx + 500 - 1 > 0 Then
                    VBar0.Maximum = .Left + .Width + 50 * CMillToPixelX * m_SCX - CnnOpx + 500 - 1
                End If
                If VBar0.Visible = True Then
                    ScrollBT = VBar0.Height
                Else
                    ScrollBT = 0
                End If
                VBar1.Visible = .Top + .Height > CnnOp - ScrollBT
                VBar1.BringToFront()

                If .Top + .Height + 50 * CMillToPixelY * m_SCY - CnnOp + 500 - 1 > 0 Then
                    VBar1.Maximum = .Top + .Height + 50 * CMillToPixelY * m_SCY - CnnOp + 500 - 1
                End If
            Else
                ' Two-page layouts use the extents returned in ScrX instead of the panel bounds to
                ' decide visibility and range.
                VBar0.Visible = ScrX.HScrollValue > CnnOpx
                VBar0.BringToFront()

                If ScrX.HScrollValue + 50 * CMillToPixelX * m_SCX - CnnOpx + 500 - 1 > 0 Then
                    VBar0.Maximum = ScrX.HScrollValue + 50 * CMillToPixelX * m_SCX - CnnOpx + 500 - 1
                End If
                If VBar0.Visible = True Then
                    ScrollBT = VBar0.Height
                Else
                    ScrollBT = 0
                End If
                VBar1.Visible = ScrX.VScrollvalue > CnnOp
                VBar1.BringToFront()

                If ScrX.VScrollvalue + 50 * CMillToPixelY * m_SCY - CnnOp + 500 - 1 > 0 Then
                    VBar1.Maximum = ScrX.VScrollvalue + 50 * CMillToPixelY * m_SCY - CnnOp + 500 - 1
                End If
            End If
        End With

        ' The right-hand panel takes width TWTOPO while the vertical bar shows and Panel2Width
        ' otherwise.
        If VBar1.Visible = True Then
            Panel2_L.Width = TWTOPO
        Else
            Panel2_L.Width = Panel2Width
        End If

        Panel2_L.Refresh()
        ' These values tell the next call that a layout has completed and which layout it was.
        ' That decides whether second-page controls must be hidden and disposed.
        frmAlbum.FlagFirstLayoutChanged = True

        m_FormerLayoutType = LayoutType

        frmAlbum.FlagScroll = False

        ' Layout suspended at the start is resumed without an immediate pass, then run once now
        ' that all child bounds are final.
        frmAlbum.PagePanel(0).ResumeLayout(False)
        frmAlbum.PagePanel(0).PerformLayout()
        m_FlagDraw = False

    End Sub

End Module
