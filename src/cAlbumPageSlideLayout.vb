' ページスライドビュー：スライドバーを動かす間に表示するページ（見開き）の縮小図と、
' ページビュー（cAlbumPageViewLayout）と共用のページ図（白紙・写真枠・サムネール・ページ番号）
Imports System.Runtime.InteropServices

''' <summary>
''' Builds small white bitmaps of one page, or of a two-page spread, for the slide view and blits
''' them below the caption. GethViewBitmap frees the previous pair through DeletehViewBitmap, sizes
''' each page with GetSlideViewPageRect, creates it with GethBitmap, fills it with TemplateDraw and
''' refreshes the picture box. DrawPicSlideView then copies the bitmaps into a Graphics. The two
''' handles in m_hViewBitmap are owned by this module, and a zero entry means that side has no page.
''' TemplateDraw1 to TemplateDraw4 all forward to one TemplateDraw, which scales the page view's
''' slot rectangles to the bitmap width.
''' </summary>
Module cAlbumPageSlideLayout

    Public Structure PicSlideViewInfo
        Dim emPageNum As Integer            '描いたページ（見開きでは左ページ）
        Dim ReDrawCompleted As Boolean      '写真（サムネール）まで描いた
    End Structure
    Public m_emPicSlideViewInfo As PicSlideViewInfo

    ' スライドビューに表示するページ（見開きでは左ページ）
    Public m_PageSlideViewPageNumL As Integer

    ' スライドビューの左右ページのビットマップ（0 = 無し）
    Public m_hViewBitmap(1) As Integer

    ' スライドビューの見出し（frmAlbum.PicSlideView_Paint が描く）の高さと、見開きのページの間隔
    Private Const CaptionHeight As Integer = 25
    ''' <summary>
    ''' GetSlideViewPageRect also subtracts this value twice from each dimension as a margin before
    ''' it fits the page.
    ''' </summary>
    Private Const PageGap As Integer = 3
    ''' <summary>
    ''' The Win32 WHITENESS raster operation, which makes PatBlt fill with white whatever brush is
    ''' selected.
    ''' </summary>
    Private Const WHITENESS As Integer = &HFF0062

    ' ページ tmpPageNumL（見開きでは次のページも）の縮小図を作ってスライドビューに出す。FlagPicture で写真のサムネールまで描く
    Public Sub GethViewBitmap(ByVal tmpPageNumL As Integer, ByVal FlagPicture As Boolean)
        ' The old handles are released before the array entries are overwritten, so an early exit
        ' leaves both sides at zero.
        DeletehViewBitmap()
        If frmAlbum.PicSlideView Is Nothing Then Exit Sub
        ' Any layout other than SinglePage is treated as a spread, so the right side is
        ' tmpPageNumL + 1.
        Dim FlagDouble As Boolean = cPublicVar.LayoutType <> cPublicVar.LayoutPage.SinglePage
        For Side As Integer = 0 To If(FlagDouble, 1, 0)
            Dim PageNum As Integer = tmpPageNumL + Side
            ' Out-of-range pages leave their side at zero, which DrawPicSlideView skips; with 10
            ' pages and tmpPageNumL = 10 in a spread, page 11 is skipped and only the left side
            ' shows.
            If PageNum < 1 OrElse PageNum > cPublicVar.m_TotalpageNum Then Continue For
            m_hViewBitmap(Side) = GethBitmap(GetSlideViewPageRect(PageNum, FlagDouble))
            ' The page number is always drawn here; a zero handle (area too small, or creation
            ' failed) leaves that side blank.
            If m_hViewBitmap(Side) <> 0 Then TemplateDraw(m_hViewBitmap(Side), PageNum, FlagPicture, True)
        Next
        frmAlbum.PicSlideView.Refresh()
    End Sub

    Public Sub DeletehViewBitmap()
        For i As Integer = 0 To 1
            If m_hViewBitmap(i) <> 0 Then
                cAPIFunctions.DeleteObject(m_hViewBitmap(i))
                m_hViewBitmap(i) = 0
            End If
        Next
    End Sub

    ' 見出しの下に縮小図を描く。1 ページは中央、見開きは中央の間隔の左右
    Public Sub DrawPicSlideView(ByVal g As Graphics)
        Dim View As PictureBox = frmAlbum.PicSlideView
        If View Is Nothing Then Exit Sub
        ' The DC stays locked until ReleaseHdc at the end, so Graphics drawing calls must not be
        ' mixed in between.
        Dim hDC As Integer = g.GetHdc().ToInt32()
        Dim FlagDouble As Boolean = cPublicVar.LayoutType <> cPublicVar.LayoutPage.SinglePage
        For Side As Integer = 0 To 1
            If m_hViewBitmap(Side) = 0 Then Continue For
            Dim bm As cPublicVar.BitmapEx
            cAPIFunctions.GetBitmapObject(m_hViewBitmap(Side), Marshal.SizeOf(GetType(cPublicVar.BitmapEx)), bm)
            Dim X As Integer
            If Not FlagDouble Then
                ' Worked example with a client width of 300 and a bitmap width of 100: a single
                ' page gets X = 100; in a spread the left page gets (297 \ 2) - 100 = 48 and ends
                ' at 148, and the right page starts at 303 \ 2 = 151, leaving the 3-pixel gap.
                X = (View.ClientSize.Width - bm.bmWidth) \ 2
            ElseIf Side = 0 Then
                X = (View.ClientSize.Width - PageGap) \ 2 - bm.bmWidth
            Else
                X = (View.ClientSize.Width + PageGap) \ 2
            End If
            ' Centres the page in the area below the caption; a height of 225 and a bitmap height
            ' of 150 give 25 + (225 - 25 - 150) \ 2 = 50.
            Dim Y As Integer = CaptionHeight + (View.ClientSize.Height - CaptionHeight - bm.bmHeight) \ 2
            Dim hMemDC As Integer = cAPIFunctions.CreateCompatibleDC(hDC)
            Dim hOld As Integer = cAPIFunctions.SelectObject(hMemDC, m_hViewBitmap(Side))
            cAPIFunctions.BitBlt(hDC, X, Y, bm.bmWidth, bm.bmHeight, hMemDC, 0, 0, cAPIFunctions.SRCCOPY)
            ' The old object is restored before DeleteDC, so the page bitmap is not left selected
            ' and DeletehViewBitmap can free it later.
            cAPIFunctions.SelectObject(hMemDC, hOld)
            cAPIFunctions.DeleteDC(hMemDC)
        Next
        g.ReleaseHdc(New IntPtr(hDC))
    End Sub

    ' スライドビューの 1 ページの大きさ：見出しの下（見開きは半分）に用紙の縦横比で収まる大きさ。
    ' 縦横比はページビューと同じ（用紙 8・9 はユーザー定義、ほかは 297 × 210）
    Private Function GetSlideViewPageRect(ByVal PageNum As Integer, ByVal FlagDouble As Boolean) As cAPIFunctions.RECTEx
        Dim Rect As cAPIFunctions.RECTEx
        Dim AreaW As Single = frmAlbum.PicSlideView.ClientSize.Width - 2 * PageGap
        Dim AreaH As Single = frmAlbum.PicSlideView.ClientSize.Height - CaptionHeight - 2 * PageGap
        ' A spread gives each page half of the width that remains after the centre gap.
        If FlagDouble Then AreaW = (AreaW - PageGap) / 2
        Dim Tate As Single = 297, Yoko As Single = 210
        ' Paper types 8 and 9 take the user-defined size, and every other type keeps 297 by 210.
        Select Case cPageAttribute.GetFlagSelectedPaper(PageNum)
            Case 8, 9
                Tate = cPublicVar.mUserTate
                Yoko = cPublicVar.mUserYoko
        End Select
        ' 幅 / 高さ（横置きは逆）
        Dim Ratio As Single = If(cPageAttribute.GetFlagTY(PageNum) = cPublicVar.emFlagPage.Tate, Yoko / Tate, Tate / Yoko)
        ' The page is fitted to the height first and refitted to the width if it is too wide. With
        ' an area of 145.5 by 194, a portrait page (ratio 0.707) comes out about 137 by 194, and a
        ' landscape page (ratio 1.414) would be 274 wide, so it becomes 145.5 by about 103.
        Dim W As Single = AreaH * Ratio
        Dim H As Single = AreaH
        If W > AreaW Then
            W = AreaW
            H = AreaW / Ratio
        End If
        ' The rectangle always starts at the origin, and only its width and height matter to
        ' GethBitmap.
        cAPIFunctions.SetRect(Rect, 0, 0, W, H)
        Return Rect
    End Function

    ' Rect の大きさの白いビットマップを作る（失敗・空の大きさは 0）。解放は呼び出し側
    Public Function GethBitmap(ByVal Rect As cAPIFunctions.RECTEx) As Integer
        Dim W As Integer = Rect.intRight - Rect.intLeft
        Dim H As Integer = Rect.intBottom - Rect.intTop
        ' A view too small for the margins and caption yields a zero or negative size here, and
        ' callers treat the returned 0 as no page.
        If W <= 0 OrElse H <= 0 Then Return 0
        Dim BMI As New cPublicVar.BITMAPINFO
        BMI.Initialize()
        BMI.bmiHeader.biSize = Marshal.SizeOf(BMI.bmiHeader)
        ' A 24-bit DIB with a positive height is stored bottom-up, and BI_RGB means it is
        ' uncompressed.
        BMI.bmiHeader.biBitCount = 24
        BMI.bmiHeader.biWidth = W
        BMI.bmiHeader.biHeight = H
        BMI.bmiHeader.biPlanes = 1
        BMI.bmiHeader.biCompression = cAPIFunctions.BI_RGB
        Dim lpBits As Integer
        Dim hBitmap As Integer = cAPIFunctions.CreateDIBSection(0, BMI, cAPIFunctions.DIB_RGB_COLORS, lpBits, 0, 0)
        If hBitmap = 0 Then Return 0
        Dim hDC As Integer = cAPIFunctions.CreateCompatibleDC(0)
        Dim hOld As Integer = cAPIFunctions.SelectObject(hDC, hBitmap)
        ' The whole bitmap is filled white so that the page starts blank before TemplateDraw adds
        ' the slots.
        cAPIFunctions.PatBlt(hDC, 0, 0, W, H, WHITENESS)
        cAPIFunctions.SelectObject(hDC, hOld)
        ' The bitmap is deselected and the DC deleted, but the bitmap itself is returned to the
        ' caller, which must free it with DeleteObject.
        cAPIFunctions.DeleteDC(hDC)
        Return hBitmap
    End Function

    ' レイアウト 1～4 のページ図（写真枠の位置はどのレイアウトもページビューの枠計算 GetPageViewPicRect による）
    Public Sub TemplateDraw1(ByVal hBitmap As Integer, ByVal tmpPageNum As Integer, ByVal FlagPicture As Boolean, ByVal FlagPageNum As Boolean)
        ' All four variants draw the same way, because the slot positions depend only on the page
        ' and not on the variant called.
        TemplateDraw(hBitmap, tmpPageNum, FlagPicture, FlagPageNum)
    End Sub
    Public Sub TemplateDraw2(ByVal hBitmap As Integer, ByVal tmpPageNum As Integer, ByVal FlagPicture As Boolean, ByVal FlagPageNum As Boolean)
        TemplateDraw(hBitmap, tmpPageNum, FlagPicture, FlagPageNum)
    End Sub
    Public Sub TemplateDraw3(ByVal hBitmap As Integer, ByVal tmpPageNum As Integer, ByVal FlagPicture As Boolean, ByVal FlagPageNum As Boolean)
        TemplateDraw(hBitmap, tmpPageNum, FlagPicture, FlagPageNum)
    End Sub
    Public Sub TemplateDraw4(ByVal hBitmap As Integer, ByVal tmpPageNum As Integer, ByVal FlagPicture As Boolean, ByVal FlagPageNum As Boolean)
        TemplateDraw(hBitmap, tmpPageNum, FlagPicture, FlagPageNum)
    End Sub

    ' hBitmap にページ tmpPageNum を描く：外枠、写真枠（写真のあるものは濃く、FlagPicture ならサムネール）、
    ' FlagPageNum ならページ番号。枠はページビューの大きさで求めてビットマップの大きさに拡大する
    ' （ページビューが無いときは枠を描かない）
    Private Sub TemplateDraw(ByVal hBitmap As Integer, ByVal tmpPageNum As Integer, ByVal FlagPicture As Boolean, ByVal FlagPageNum As Boolean)
        Dim bm As cPublicVar.BitmapEx
        cAPIFunctions.GetBitmapObject(hBitmap, Marshal.SizeOf(GetType(cPublicVar.BitmapEx)), bm)
        ' This stays empty when there is no page view reference, so the slot loops do nothing and
        ' only the outline and page number are drawn.
        Dim Slots(-1) As Rectangle
        Dim RefRect As cAPIFunctions.RECTEx = cAlbumPageViewLayout.SetPageViewRect(tmpPageNum)
        If RefRect.intRight - RefRect.intLeft > 0 Then
            Dim Whole() As cAPIFunctions.RECTEx = Nothing
            cAlbumPageViewLayout.GetPageViewPicRect(tmpPageNum, Whole)
            ' One width-based scale is applied to both axes; with a reference width of 600 and a
            ' bitmap width of 150, the scale is 0.25 and a slot at (40, 80) that is 200 wide
            ' becomes (10, 20) and 50 wide.
            Dim Scale As Single = bm.bmWidth / (RefRect.intRight - RefRect.intLeft)
            ReDim Slots(cDrawPicture.GetUbound(Whole, 0))
            For i As Integer = 0 To Slots.Length - 1
                Slots(i) = Rectangle.Round(New RectangleF(Whole(i).intLeft * Scale, Whole(i).intTop * Scale, _
                    (Whole(i).intRight - Whole(i).intLeft) * Scale, (Whole(i).intBottom - Whole(i).intTop) * Scale))
            Next
        End If
        ' The count of pictures on the earlier pages gives the offset, so slot i holds picture
        ' FirstPicNum + i + 1; with 12 pictures before this page, slot 0 shows picture 13.
        Dim FirstPicNum As Integer = cPageAttribute.GetTotalKosu(tmpPageNum - 1)

        Dim hDC As Integer = cAPIFunctions.CreateCompatibleDC(0)
        Dim hOld As Integer = cAPIFunctions.SelectObject(hDC, hBitmap)
        ' Every entry stays False when FlagPicture is off, so every slot then gets a grey fill.
        Dim FlagThumb(Slots.Length - 1) As Boolean
        If FlagPicture Then
            For i As Integer = 0 To Slots.Length - 1
                ' Thumbnails are blitted through GDI before a Graphics is opened on the same DC.
                FlagThumb(i) = DrawThumbnail(hDC, FirstPicNum + i + 1, Slots(i))
            Next
        End If
        Using g As Graphics = Graphics.FromHdc(New IntPtr(hDC)), FontNum As New Font("MS UI Gothic", 9, FontStyle.Bold)
            For i As Integer = 0 To Slots.Length - 1
                Dim PicNum As Integer = FirstPicNum + i + 1
                If Not FlagThumb(i) Then
                    ' A slot with a non-empty PicArray entry is filled dark, and an empty slot or
                    ' one beyond the array is filled light.
                    If PicNum <= cDrawPicture.GetUbound(cPublicVar.PicArray, 0) AndAlso cPublicVar.PicArray(PicNum) <> String.Empty Then
                        g.FillRectangle(Brushes.DarkGray, Slots(i))
                    Else
                        g.FillRectangle(Brushes.Gainsboro, Slots(i))
                    End If
                End If
                ' The slot border is drawn over thumbnails as well as over fills.
                g.DrawRectangle(Pens.DimGray, Slots(i))
            Next
            ' The size is reduced by one so that the right and bottom edges fall inside the
            ' bitmap.
            g.DrawRectangle(Pens.Gray, 0, 0, bm.bmWidth - 1, bm.bmHeight - 1)
            If FlagPageNum Then g.DrawString(tmpPageNum.ToString, FontNum, Brushes.Black, 2, 2)
        End Using
        ' The Using block has already disposed the Graphics, so its drawing is finished before the
        ' DC is restored and deleted.
        cAPIFunctions.SelectObject(hDC, hOld)
        cAPIFunctions.DeleteDC(hDC)
    End Sub

    ' 写真 PicNum のサムネールを枠 Slot の中央に縦横比のまま描く。サムネールが無ければ False
    Private Function DrawThumbnail(ByVal hDC As Integer, ByVal PicNum As Integer, ByVal Slot As Rectangle) As Boolean
        ' Returning False makes TemplateDraw fall back to a grey fill for this slot.
        If PicNum > cDrawPicture.GetUbound(cPublicVar.m_AlbumThumbBitmap, 0) Then Return False
        Dim hThumb As Integer = cPublicVar.m_AlbumThumbBitmap(PicNum).hBitmap
        If hThumb = 0 Then Return False
        Dim bm As cPublicVar.BitmapEx
        cAPIFunctions.GetBitmapObject(hThumb, Marshal.SizeOf(GetType(cPublicVar.BitmapEx)), bm)
        If bm.bmWidth <= 0 OrElse bm.bmHeight <= 0 Then Return False
        Dim pL, pW, pT, pH As Integer
        ' Gets the offset and size that fit the thumbnail inside the slot, passing the slot's
        ' height before its width.
        cPictureShow.GetPicRect(pL, pW, pT, pH, bm.bmWidth, bm.bmHeight, Slot.Height, Slot.Width)
        Dim hMemDC As Integer = cAPIFunctions.CreateCompatibleDC(hDC)
        Dim hOld As Integer = cAPIFunctions.SelectObject(hMemDC, hThumb)
        ' HALFTONE gives a smoother reduction, and the old mode is restored afterwards so later
        ' drawing on hDC is unaffected.
        Dim OldMode As Integer = cAPIFunctions.SetStretchBltMode(hDC, cAPIFunctions.HALFTONE)
        cAPIFunctions.StretchBlt(hDC, Slot.Left + pL, Slot.Top + pT, pW, pH, hMemDC, 0, 0, bm.bmWidth, bm.bmHeight, cAPIFunctions.SRCCOPY)
        cAPIFunctions.SetStretchBltMode(hDC, OldMode)
        cAPIFunctions.SelectObject(hMemDC, hOld)
        cAPIFunctions.DeleteDC(hMemDC)
        Return True
    End Function

End Module
