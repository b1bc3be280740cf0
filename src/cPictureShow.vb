' Fits album pictures into their frames and paints them, together with a sticky-note tag and a
' small inset figure for each frame slot. PictureShow works out the picture's number from the page
' layout and the box's Tag, then calls ShowPicTag, which calls SetPicTagPos, DrawTagImage and
' DrawTagText. It then loads the file through DrawPic and resizes it with GetResizedhBitmap into a
' DIB whose handle it caches in ExPichBitmap. PaintPicture later reads that cached handle: a real
' handle is blitted, while the sentinels 0, -1 and -2 lead to nothing, a "余白" placeholder or an
' error message. PictureShow must therefore fill a slot before PaintPicture can show it. The
' sizing helpers fit a source size into a box while keeping its aspect ratio, and two RTF helpers
' test for underline and bold.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Module cPictureShow
    ''' <summary>
    ''' When True, SetPicTagPos always uses the larger two-thirds tag size and ignores the picture's
    ''' tag-size setting.
    ''' </summary>
    Public m_FlagSmallPicTagMouseOver As Boolean     '小さい付箋の上にマウスがあるかどうか
    Public Declare Function GetDC Lib "user32.dll" (ByVal hwnd As IntPtr) As Integer
    Public Declare Function ReleaseDC Lib "user32.dll" (ByVal hwnd As Integer, ByVal hDC As Integer) As Integer
    ''' <summary>
    ''' The W variant is bound with an LPWStr string, so cbString is a count of characters, not
    ''' bytes.
    ''' </summary>
    Public Declare Function TextOut Lib "gdi32" Alias "TextOutW" (ByVal hDC As Integer, ByVal nXStart As Integer, ByVal nYStart As Integer, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpString As String, ByVal cbString As Integer) As Integer
    Public Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As System.Drawing.Point) As Integer
    Public Declare Function ScreenToClient Lib "user32" (ByVal hwnd As Integer, ByRef lpPoint As System.Drawing.Point) As Integer


    ''' <summary>
    ''' These values are stored in place of a GDI handle in ExPichBitmap(i).Handle.
    ''' IsExPichBitmapValid treats only values other than these three as real bitmaps, and only real
    ''' bitmaps are ever passed to DeleteObject.
    ''' </summary>
    Public Const hBitmapNULL As Integer = 0
    ''' <summary>
    ''' Marks a slot with no file that should show the "余白" placeholder in PaintPicture.
    ''' </summary>
    Public Const hBItmapYOHAKU As Integer = -1
    ''' <summary>
    ''' Marks a slot whose image could not be loaded or resized; PaintPicture then draws
    ''' "画像を表示できません".
    ''' </summary>
    Public Const hBitmapERROR As Integer = -2

    'File paths of recent searched picture folders
    Public strRecentFolderPath(9) As String
    ''' <summary>
    ''' Both arrays have ten elements, indexes 0 to 9.
    ''' </summary>
    Public strRecentVirtualPath(9) As String


    ''' <summary>
    ''' Disposes the image before dropping the reference so its GDI memory is freed at once. The box
    ''' is refreshed only when there was an image, and a Nothing box is ignored.
    ''' </summary>
    Public Sub PictClear(ByVal PictBox As Windows.Forms.PictureBox)
        If PictBox Is Nothing Then
            Exit Sub
        End If

        With PictBox
            If Not .Image Is Nothing Then
                .Image.Dispose()
                .Image = Nothing
                .Refresh()
            End If
        End With
    End Sub

    Public Function IsExPichBitmapValid(ByVal Handle As Integer) As Boolean
        ' Plain And evaluates all three comparisons, which is harmless here because they have no
        ' side effects. Any other value, positive or negative, counts as a bitmap.
        If Handle <> hBitmapNULL And Handle <> hBItmapYOHAKU And Handle <> hBitmapERROR Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sizes a square tag from the shorter side of the picture rect and places it in the rect's
    ''' top-right corner. For a 300x200 rect with the standard tag size, TagSize is 200*2/3 = 133.
    ''' With any other size setting it is 200*1/3*2/3 = 44. Either result is then clamped to 10 to
    ''' 60 mm, scaled by PageScale.
    ''' </summary>
    Private Sub SetPicTagPos(ByVal PicTag As Windows.Forms.PictureBox, ByVal PicNum As Integer, ByVal rect As Rectangle)
        Dim TagSize As Integer

        ' Hovering over a small tag enlarges it to the standard size.
        If Not m_FlagSmallPicTagMouseOver Then
            If m_AlbumPicInfo(PicNum).tmpTagIndexInfo.tmpTagSize = EnumTagSize.MM_Standard Then
                If rect.Width < rect.Height Then
                    TagSize = CInt(rect.Width * 2 / 3)
                Else
                    TagSize = CInt(rect.Height * 2 / 3)
                End If
            Else
                If rect.Width < rect.Height Then
                    TagSize = CInt(rect.Width * 1 / 3 * 2 / 3)
                Else
                    TagSize = CInt(rect.Height * 1 / 3 * 2 / 3)
                End If
            End If
        Else
            If rect.Width < rect.Height Then
                TagSize = CInt(rect.Width * 2 / 3)
            Else
                TagSize = CInt(rect.Height * 2 / 3)
            End If
        End If

        '付箋の大きさを10mm～60mmに収める
        If TagSize < 10 * CMillToPixelX * frmAlbum.PageScale Then
            TagSize = CInt(10 * CMillToPixelX * frmAlbum.PageScale)
        End If
        ' The lower bound is applied first, so a value raised to 10 mm is then checked against the
        ' 60 mm ceiling.
        If TagSize > 60 * CMillToPixelX * frmAlbum.PageScale Then
            TagSize = CInt(60 * CMillToPixelX * frmAlbum.PageScale)
        End If

        ' The left edge is the rect's right edge minus TagSize, so the tag sits flush with the
        ' right and top of the picture.
        PicTag.SetBounds(rect.Left + rect.Width - TagSize, rect.Top, TagSize, TagSize)
    End Sub

    ''' <summary>
    ''' Draws the tag's text into a DC whose size is PicTagSizeF, using coordinates laid out on the
    ''' tag resource bitmap and scaled by Tagtmpr. The first pass draws a red box and then a white
    ''' "付箋" label in a fixed 9-point font. The second pass draws the picture's tag message in its
    ''' own font, size, weight and colour below that band. Each brush, pen and font is selected,
    ''' used, re-selected back to the old object and then deleted.
    ''' </summary>
    Public Sub DrawTagText(ByVal pHDC As Integer, ByVal PicNum As Integer, ByVal PicTagSizeF As SizeF)
        Dim tmpTagFontName As String = mFontName.GetFontNameArray(m_AlbumPicInfo(PicNum).tmpTagIndexInfo.tmpTagFontName)
        Dim tmpTagFontSize As Single = m_AlbumPicInfo(PicNum).tmpTagIndexInfo.tmpTagFontSize
        Dim tmpTagFontBold As Boolean = m_AlbumPicInfo(PicNum).tmpTagIndexInfo.tmpTagFontBold
        Dim tmpTagFontColor As Integer = GetAlbumRGBColor(m_AlbumPicInfo(PicNum).tmpTagIndexInfo.tmpTagFontColorIndex)

        Dim lf As Integer = 0
        Dim FontWeight As Integer
        Dim hBrush As Integer
        Dim fnt As Integer
        Dim oldhBrush As Integer
        Dim oldfnt As Integer
        Dim oldhPen As Integer
        Dim hPen As Integer
        Dim ScaleHeight As Integer
        Dim ScaleWidth As Integer

        'フォントの文字セット
        Const FontCode As Integer = 1
        Const MoziSize As Single = 9

        Dim Moji As String = m_AlbumPicInfo(PicNum).tmpTagIndexInfo.tmpTagMessage
        Dim TagWidth As Single = 18
        Dim Upper As Single = 3
        Dim LeftSpace As Single = 1		'付箋左マージン
        Dim plb As LOGBRUSH
        Dim Rect1 As RECTEx
        Dim Tagtmpx As Single = 5
        Dim FormatCount As Integer = -1
        Dim FormatFlag As Integer
        Dim ResultHeight As Integer
        Dim FontSize As Single
        Dim Tagtmpr As Single
        Dim Rect2 As RECTEx
        Dim TagImageWidth As Integer
        ' Only the resource's width is needed, and Using disposes the loaded bitmap at once.
        Using TagImage As Bitmap = My.Resources.付箋_黄色_1
            TagImageWidth = TagImage.Width
        End Using

        ' Scale from resource coordinates to target pixels. If the resource is 100 wide and the
        ' target 50, Tagtmpr is 0.5, and the red box runs from (CInt(4), CInt(2.5)) = (4, 2) to
        ' (10, 8).
        Tagtmpr = PicTagSizeF.Width / TagImageWidth

        ScaleHeight = GetSystemMetrics(SM_CXEDGE)
        ScaleWidth = GetSystemMetrics(SM_CYEDGE)

        plb.lbStyle = BrushStyle.BS_SOLID
        plb.lbColor = FromColor(Color.Red)
        plb.lbHatch = 0

        hBrush = CreateBrushIndirect(plb)
        oldhBrush = SelectObject(pHDC, hBrush)
        hPen = SetPenStyle(cPenStyle.mm_PS_SOLID, 1, FromColor(Color.Red))
        oldhPen = SelectObject(pHDC, hPen)
        ' The box spans x from Tagtmpx+Upper to Tagtmpx+TagWidth-Upper and y from Upper+2 to
        ' TagWidth-Upper+1, all in resource units.
        Call RectangleEx(pHDC, CInt((Tagtmpx + Upper) * Tagtmpr), CInt((Upper + 2) * Tagtmpr), CInt((Tagtmpx + (TagWidth - Upper)) * Tagtmpr), CInt((TagWidth - Upper + 1) * Tagtmpr))
        Call SelectObject(pHDC, oldhPen)
        Call DeleteObject(hPen)
        Call SelectObject(pHDC, oldhBrush)
        Call DeleteObject(hBrush)

        ' The label font height is 9 points times the tag scale, converted to pixels. The tag's
        ' configured font name is still used for it.
        FontSize = MoziSize * Tagtmpr * CPointToPixelY
        FontWeight = 400
        FormatFlag = &O0
        ' Moji is overwritten with the fixed label here. The message loaded above is read again
        ' for the second pass.
        Moji = "付箋"
        Call SetTextColor(pHDC, FromColor(Color.White))
        Call SetBkMode(pHDC, TRANSPARENT)
        Call SetMapMode(pHDC, MM_TEXT)
        ' The first CreateFont argument is the height in pixels. Weight 400 is normal and 700 is
        ' bold.
        fnt = CreateFont(CInt(FontSize), 0, 0, 0, FontWeight, 0, lf, 0, FontCode, 0, 0, 0, 0, tmpTagFontName)
        oldfnt = SelectObject(pHDC, fnt)  '新しく作ったフォント

        ' The label rectangle starts to the right of the red box at (Tagtmpx+TagWidth)*Tagtmpr and
        ' runs to the full tag width.
        Call SetRect(Rect1, CInt((Tagtmpx + TagWidth) * Tagtmpr), CInt((Upper + 1) * Tagtmpr), CInt(PicTagSizeF.Width), CInt((TagWidth - Upper + 1) * Tagtmpr))
        ' DrawTextEx may change the rectangle it is given, so it receives a copy.
        Call CopyRect(Rect2, Rect1)
        FormatFlag = FormatFlag Or DT_EDITCONTROL Or DT_WORDBREAK 'DT_EDITCONTROL Or DT_WORDBREAK
        ' A count of -1 makes DrawTextEx measure the string itself. DT_WORDBREAK wraps text at the
        ' rectangle's right edge.
        ResultHeight = DrawTextExLong(pHDC, Moji, FormatCount, Rect2, FormatFlag, 0)

        Call SelectObject(pHDC, oldfnt)
        Call DeleteObject(fnt)

        ' Message text uses the picture's own point size and the same tag scale, so it shrinks and
        ' grows with the tag.
        FontSize = tmpTagFontSize * Tagtmpr * CPointToPixelY
        If tmpTagFontBold Then
            FontWeight = 700
        Else
            FontWeight = 400
        End If
        FormatFlag = &O0
        Moji = m_AlbumPicInfo(PicNum).tmpTagIndexInfo.tmpTagMessage
        Call SetTextColor(pHDC, tmpTagFontColor)
        Call SetBkMode(pHDC, TRANSPARENT)
        Call SetMapMode(pHDC, MM_TEXT)
        fnt = CreateFont(CInt(FontSize), 0, 0, 0, FontWeight, 0, lf, 0, FontCode, 0, 0, 0, 0, tmpTagFontName)
        oldfnt = SelectObject(pHDC, fnt)  '新しく作ったフォント

        ' The message area starts below the red band (TagWidth*Tagtmpr plus the system edge size)
        ' and fills the rest of the tag.
        Call SetRect(Rect1, ScaleHeight, CInt(TagWidth * Tagtmpr + ScaleWidth), CInt(PicTagSizeF.Width), CInt(PicTagSizeF.Height))
        Call CopyRect(Rect2, Rect1)
        FormatFlag = FormatFlag Or DT_EDITCONTROL Or DT_WORDBREAK 'DT_EDITCONTROL Or DT_WORDBREAK
        ResultHeight = DrawTextExLong(pHDC, Moji, FormatCount, Rect2, FormatFlag, 0)

        Call SelectObject(pHDC, oldfnt)
        Call DeleteObject(fnt)

    End Sub

    ''' <summary>
    ''' Composes a tag into an off-screen 24-bit DIB the size of rect. It fills the DIB, stretches
    ''' the yellow or red tag resource across it, draws the text on top through DrawTagText and
    ''' copies the result to pHDC at rect's position. It does nothing if PicNum is past
    ''' m_AlbumPicInfo or the picture's tag is turned off.
    ''' </summary>
    Public Sub DrawTagImage(ByVal pHDC As Integer, ByVal PicNum As Integer, ByVal rect As Rectangle)
        Dim hBitmap2 As Integer
        Dim hDCSrc As Integer
        Dim hDCDest As Integer
        Dim hBitmapOld As Integer
        Dim VoidBits As Integer
        Dim BITMAPINFO_Renamed As BITMAPINFO = New BITMAPINFO
        Dim hBrush As Integer
        Dim Rect2 As RECTEx
        Dim oldhbrush As Integer

        Dim OldStretchBltMode As Integer

        Dim Pict As Bitmap
        Dim hBitmap As Integer

        Dim PictTagWidth, PictTagHeight As Integer


        If GetUbound(m_AlbumPicInfo, 0) < PicNum Then
            Exit Sub
        End If

        If Not m_AlbumPicInfo(PicNum).tmpTagIndexInfo.tmpFlagTagShow Then
            Exit Sub
        End If

        ' 付箋の画像を取得
        If m_AlbumPicInfo(PicNum).tmpTagIndexInfo.tmpTagColor = EnumTagColor.MM_Yellow Then
            ' Any colour other than MM_Yellow uses the red resource.
            Pict = My.Resources.付箋_黄色_1
        Else
            Pict = My.Resources.付箋_赤色_1
        End If
        If Pict Is Nothing Then
            Exit Sub
        End If


        PictTagWidth = Pict.Width
        PictTagHeight = Pict.Height
        '付箋のビットマップハンドル
        hBitmap = Pict.GetHbitmap

        ' Only the dimensions were needed from the managed Bitmap, so it can be disposed now.
        Pict.Dispose()

        If hBitmap = 0 Then
            Exit Sub
        End If


        Dim pL As Integer
        Dim pT As Integer
        Dim RbW, RbH As Integer

        RbW = rect.Width
        RbH = rect.Height
        pL = rect.Left
        pT = rect.Top

        ' 描画先に互換のデバイスコンテキストを作成
        hDCSrc = CreateCompatibleDC(pHDC)
        '付箋のデバイスコンテキスト

        hBitmapOld = SelectObject(hDCSrc, hBitmap)

        BITMAPINFO_Renamed.Initialize()
        BITMAPINFO_Renamed.bmiHeader.biSize = Marshal.SizeOf(BITMAPINFO_Renamed.bmiHeader)
        BITMAPINFO_Renamed.bmiHeader.biBitCount = 24

        ' A positive height gives a bottom-up DIB, but because the whole tag is drawn through GDI
        ' calls the row order has no visible effect.
        BITMAPINFO_Renamed.bmiHeader.biHeight = RbH
        BITMAPINFO_Renamed.bmiHeader.biWidth = RbW

        ' Make sure this is in 24 bit to match the screen bit depth
        BITMAPINFO_Renamed.bmiHeader.biPlanes = 1
        BITMAPINFO_Renamed.bmiHeader.biCompression = BI_RGB
        ' If the DIB cannot be created, the else branch releases only the source DC and the tag
        ' bitmap, and nothing is drawn.
        hBitmap2 = CreateDIBSection(pHDC, BITMAPINFO_Renamed, DIB_RGB_COLORS, VoidBits, 0, 0)

        '付箋枠内に描画する背景用デバイスコンテキスト
        If hBitmap2 <> 0 Then
            hDCDest = CreateCompatibleDC(pHDC)

            Dim hDCDestOldBitMap As Integer
            hDCDestOldBitMap = SelectObject(hDCDest, hBitmap2)

            ' If PatBlt returns 0, the block below fills the same area with a white brush instead.
            Dim Result As Integer = PatBlt(hDCDest, 0, 0, RbW, RbH, &HFF0062)

            ' クリアできなかった場合
            If Result = 0 Then
                ' 四角形を白で塗りつぶし
                Call SetRect(Rect2, 0, 0, RbW, RbH)
                hBrush = CreateSolidBrush(RGB(255, 255, 255))
                oldhbrush = SelectObject(hDCDest, hBrush)
                Call FillRect(hDCDest, Rect2, hBrush)
                Call SelectObject(hDCDest, oldhbrush)
                Call DeleteObject(hBrush)
            End If

            ' ストレッチブリットのモードを設定（マスク拡大用）
            OldStretchBltMode = SetStretchBltMode(hDCDest, HALFTONE)
            ' ストレッチブリットのブラシを設定（マスク拡大用）
            Call SetBrushOrgEx(hDCDest, 0, 0, 0)

            ' 付箋の画像をサイズ変換して描画
            Result = StretchBlt(hDCDest, 0, 0, RbW, RbH, hDCSrc, 0, 0, PictTagWidth, PictTagHeight, SRCCOPY)

            ' ストレッチブリットのモードを元に戻す
            Call SetStretchBltMode(hDCDest, OldStretchBltMode)

            ' The source DC and tag bitmap are released before the text is drawn, since only the
            ' destination DIB is needed from here on.
            Call SelectObject(hDCSrc, hBitmapOld)  '古いビットマップに戻す
            Call DeleteDC(hDCSrc)
            Call DeleteObject(hBitmap)

            ' The text is drawn after the stretch so it lands on top of the tag image. Passing the
            ' DIB's size makes DrawTagText scale to this tag.
            DrawTagText(hDCDest, PicNum, New SizeF(RbW, RbH))

            ' ウィンドウにブリットしてデバイスコンテキストを破棄
            Result = BitBlt(pHDC, pL, pT, RbW, RbH, hDCDest, 0, 0, SRCCOPY)
            Call SelectObject(hDCDest, hDCDestOldBitMap)  '古いビットマップに戻す
            Call DeleteDC(hDCDest)
            Call DeleteObject(hBitmap2)

        Else
            Call SelectObject(hDCSrc, hBitmapOld)  '古いビットマップに戻す
            Call DeleteDC(hDCSrc)
            Call DeleteObject(hBitmap)

        End If

    End Sub

    ''' <summary>
    ''' Index is the slot in frmAlbum.PicTag, and PicNum is the picture number in m_AlbumPicInfo.
    ''' Any existing tag in the slot is hidden and its image freed before the checks run, so a stale
    ''' tag disappears even when this method exits early.
    ''' </summary>
    Private Sub ShowPicTag(ByVal PicNum As Integer, ByVal Index As Integer, ByVal rect As Rectangle)
        Dim PictTagWidth, PictTagHeight As Integer
        Dim hBitmap As Bitmap
        Dim Graphic As Graphics
        Dim hL As Integer
        Dim TagRect As Rectangle
        Dim PicTag As Windows.Forms.PictureBox

        If GetUbound(frmAlbum.PicTag, 0) < Index Then
            Exit Sub
        End If

        If Not frmAlbum.PicTag(Index) Is Nothing Then
            With frmAlbum.PicTag(Index)
                If Not .Image Is Nothing Then
                    .Image.Dispose()
                    .Image = Nothing
                End If
                .Visible = False
            End With
        End If


        If GetUbound(m_AlbumPicInfo, 0) < PicNum Then
            Exit Sub
        End If

        If GetUbound(frmAlbum.PicTag, 0) < Index Then
            Exit Sub
        End If

        If frmAlbum.PicTag(Index) Is Nothing Then
            Exit Sub
        End If

        ' This checks tmpFlagTagShow, the same flag that DrawTagImage checks.
        If Not m_AlbumPicInfo(PicNum).tmpTagIndexInfo.tmpFlagTagShow Then
            Exit Sub
        End If

        ' Positioning runs before the size is read, because SetPicTagPos sets the box's bounds.
        PicTag = frmAlbum.PicTag(Index)

        SetPicTagPos(frmAlbum.PicTag(Index), PicNum, rect)

        PictTagWidth = PicTag.Width
        PictTagHeight = PicTag.Height
        PicTag.BackColor = Color.Black
        If Not PicTag.Image Is Nothing Then
            PicTag.Image.Dispose()
            PicTag.Image = Nothing
        End If

        ' The new bitmap exactly matches the resized box. The old image was already disposed
        ' above, so it is not leaked.
        hBitmap = New Drawing.Bitmap(PictTagWidth, PictTagHeight)

        PicTag.Image = hBitmap
        Graphic = Graphics.FromImage(PicTag.Image)
        Graphic.Clear(Color.Black)
        ' GetHdc locks the Graphics object, so no GDI+ drawing can happen until ReleaseHdc.
        ' ReleaseHdc must also run before Dispose.
        hL = Graphic.GetHdc()
        TagRect = New Rectangle(0, 0, PictTagWidth, PictTagHeight)

        ' The tag fills the whole box, so the rect starts at 0,0.
        DrawTagImage(hL, PicNum, TagRect)

        Graphic.ReleaseHdc(hL)

        Graphic.Dispose()

        ' BringToFront keeps the tag above the picture box it overlaps.
        PicTag.BringToFront()
        PicTag.Visible = True
        PicTag.Refresh()
        PicTag = Nothing

    End Sub

    ''' <summary>
    ''' 画像を取り込み、ウィンドウに合わせた比率で取り込んだ画像を返す
    ''' </summary>
    ''' <param name="PictBox">ウィンドウ</param>
    ''' <param name="strFileName">画像ファイル名</param>
    ''' <param name="FlagFolderPath">画像の取得元</param>
    ''' <param name="intFlagPictureBoxSize">フラグによって大きさを変える</param>
    ''' <remarks></remarks>
    Public Sub PictureShow(ByVal PictBox As Windows.Forms.PictureBox, ByVal strFileName As String, ByVal FlagFolderPath As cAlbumObjectDraw.PictureFrom, Optional ByVal intFlagPictureBoxSize As Integer = 0, Optional ByVal flg As Boolean = True)
        ' Caches a resized bitmap for the box's slot in ExPichBitmap, shows the slot's tag and
        ' inset figure, and refreshes the box so it repaints from the cache. The box's Tag must
        ' convert to the slot number; a conversion error is caught below and shown in a message
        ' box.
        Dim hBitmap As Integer
        Dim ExBitmap As cPublicVar.BitmapEx
        Dim Ret_Long As Integer
        Dim Ret_Integer As Integer
        Dim CalcSize As Integer
        Dim PageNum As Integer
        Dim picNo As Integer
        Dim pL As Integer
        Dim pT As Integer
        Dim ph As Integer
        Dim pw As Integer
        Dim bw As Integer
        Dim bh As Integer
        Dim PicH As Integer
        Dim PicW As Integer
        Dim RbW As Integer
        Dim RbH As Integer
        Dim tmpPageNum As Integer
        Dim PicNum As Integer
        Dim Graphic As Graphics
        Dim hL As Integer
        Try
            If PictBox Is Nothing Then
                Exit Sub
            End If

            With PictBox
                picNo = CType(.Tag, Integer)
                PicW = .Width
                PicH = .Height
            End With
            PageNum = GetKosu(m_PageNumL)

            ' Chooses the page the slot belongs to and an offset subtracted from the picture
            ' number. On a spread, slots below the left page's count belong to the left page and
            ' the rest to m_PageNumL + 1. When m_PageNumL is 0, the page is 1 and the left page's
            ' count is subtracted.
            If LayoutType = LayoutPage.SinglePage Then
                tmpPageNum = m_PageNumL
                CalcSize = 0
            Else
                If m_PageNumL = 0 Then
                    tmpPageNum = 1
                    CalcSize = PageNum
                Else
                    CalcSize = 0
                    If picNo < PageNum Then
                        tmpPageNum = m_PageNumL
                    Else
                        tmpPageNum = m_PageNumL + 1
                    End If

                End If
            End If

            ' One-based picture number. For example, if GetTotalKosu(m_PageNumL - 1) returns 10,
            ' picNo is 2 and CalcSize is 0, then PicNum is 13.
            PicNum = (GetTotalKosu(m_PageNumL - 1) + picNo + 1) - CalcSize

            Dim tmpRect As New Rectangle(PictBox.Left, PictBox.Top, PictBox.Width, PictBox.Height)
            'ピクチャータグの表示
            ShowPicTag(PicNum, picNo, tmpRect)

            If picNo > GetUbound(ExPichBitmap, 0) Then
                Exit Sub
            End If

            ' Frees the previous cached bitmap before a new one is stored. Sentinel values are not
            ' GDI objects and are left unchanged.
            If IsExPichBitmapValid(ExPichBitmap(picNo).Handle) Then
                Call DeleteObject(ExPichBitmap(picNo).Handle)
                ExPichBitmap(picNo).Handle = hBitmapNULL
            End If

            '表示する画像ファイルがないとき
            If strFileName = String.Empty Then
                ExPichBitmap(picNo).Handle = hBitmapNULL
                ExPichBitmap(picNo).RbW = Nothing
                ExPichBitmap(picNo).RbH = Nothing
                ExPichBitmap(picNo).pL = pL
                ExPichBitmap(picNo).pT = pT

                If LastPicNum <> 0 AndAlso m_FlagYohakuShow Then
                    ExPichBitmap(picNo).Handle = hBItmapYOHAKU
                End If

                PictBox.Refresh()
                DrawMamezu(picNo, tmpPageNum)
                Exit Sub
            End If

            Dim strPicPath As String
            '表示する画像ファイルがあるとき
            '最終的に表示するコントロールの大きさにあわせた画像を取り出しhBitmapへセットするコードは全てDrawPic内に移動
            strPicPath = m_AlbumDataFolderPath & strFileName

            ' A return of 0 with a non-zero handle is treated as success. Any other outcome stores
            ' hBitmapERROR.
            Ret_Long = DrawPic(strPicPath, hBitmap, PicW, PicH, False, RbW, RbH, 0)
            '取得できた場合
            If Ret_Long = 0 Then
                If hBitmap <> 0 Then
                    '移し終わった画像の大きさを取得
                    If intFlagPictureBoxSize = 1 Then
                        'ボックスを画像の大きさに合わす
                        Ret_Integer = GetBitmapObject(hBitmap, Marshal.SizeOf(GetType(BitmapEx)), ExBitmap)

                        bw = ExBitmap.bmWidth
                        bh = ExBitmap.bmHeight

                        Call DeleteObject(hBitmap)
                        ' Fits the bitmap's size into the current box. The box is then resized to
                        ' pw x ph and given a fresh black image, so the offsets become 0.
                        GetPicRect(pL, pw, pT, ph, bw, bh, PicH, PicW)

                        With PictBox
                            If Not .Image Is Nothing Then
                                .Image.Dispose()
                                .Image = Nothing
                            End If
                            .Width = pw
                            .Height = ph
                            PicW = .Width
                            PicH = .Height
                            .Image = New Bitmap(PicW, PicH)
                            Graphic = Graphics.FromImage(.Image)
                        End With
                        Graphic.Clear(Color.Black)
                        hL = Graphic.GetHdc()
                        Graphic.ReleaseHdc(hL)
                        Graphic.Dispose()

                        pL = 0
                        pT = 0

                    Else
                        '画像サイズが表示領域より小さかったら拡大してサイズ合わせた画像を返し、大きかったら縮小してサイズを合わせる
                        ExPichBitmap(picNo).Handle = GetResizedhBitmap(PictBox, hBitmap, PicW, PicH, RbW, RbH, pL, pT, PicNum)

                        ExPichBitmap(picNo).RbW = RbW
                        ExPichBitmap(picNo).RbH = RbH
                        ExPichBitmap(picNo).pL = pL
                        ExPichBitmap(picNo).pT = pT

                    End If

                Else
                    ExPichBitmap(picNo).Handle = hBitmapERROR
                End If
            Else
                ExPichBitmap(picNo).Handle = hBitmapERROR
            End If

            ' Repaints the box after the cache is updated, then updates the inset figure for the
            ' same slot and page.
            PictBox.Refresh()

            DrawMamezu(picNo, tmpPageNum)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            PictBox.Refresh()
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Returns a new PictW x PictH DIB, filled and with hBitmap stretched into the fitted and
    ''' aligned rectangle, or hBitmapERROR if the DIB cannot be created. It writes the rectangle's
    ''' left and top to pL and pT. When CP is True, the default, the source hBitmap is deleted in
    ''' both outcomes; with False, the caller keeps ownership of it.
    ''' </summary>
    Public Function GetResizedhBitmap(ByVal PictBox As Windows.Forms.PictureBox, ByVal hBitmap As Integer, ByVal PictW As Integer, ByVal PictH As Integer, ByRef RbW As Integer, ByRef RbH As Integer, ByRef pL As Integer, ByRef pT As Integer, ByVal PicNum As Integer, Optional ByVal CP As Boolean = True) As Integer
        Dim ExBitmap As cPublicVar.BitmapEx
        Dim Ret_Long As Integer
        Dim RetGetResizedhBitmap As Integer = 0
        Dim bw As Integer
        Dim bh As Integer
        Dim BITMAPINFO_Renamed As BITMAPINFO = New BITMAPINFO
        Dim Graphics As Graphics
        Dim OldStretchBltMode As Integer
        Dim hdc As Integer
        Dim hDCSrc As Integer
        Dim hBitmapSrcOld As Integer
        Dim hDCDest As Integer
        Dim hDCDestOld As Integer
        Dim Rect As RECTEx
        Dim oldhbrush As Integer
        Dim hBrush As Integer
        Dim VoidBits As Integer
        Dim DrawPicW As Integer
        Dim DrawPicH As Integer

        ' Grows the per-picture rate and alignment arrays so they reach PicNum. Only element
        ' PicNum gets the explicit defaults; any other new elements keep the enums' zero value.
        If GetUbound(m_PicSizeRates, 0) < PicNum Then
            ReDim Preserve m_PicSizeRates(PicNum)
            ReDim Preserve m_PicAlignH(PicNum)
            ReDim Preserve m_PicAlignV(PicNum)

            m_PicSizeRates(PicNum) = EnumPicSizeRate.mm_Rate1
            m_PicAlignH(PicNum) = nAlignH.mm_Center
            m_PicAlignV(PicNum) = nAlignV.mm_vCenter
        End If

        ' 作成するビットマップのデフォルト設定
        BITMAPINFO_Renamed.Initialize()
        BITMAPINFO_Renamed.bmiHeader.biSize = Marshal.SizeOf(BITMAPINFO_Renamed.bmiHeader)
        BITMAPINFO_Renamed.bmiHeader.biBitCount = 24

        ' A negative height makes the DIB top-down, so row 0 is the top of the picture.
        BITMAPINFO_Renamed.bmiHeader.biHeight = -PictH
        BITMAPINFO_Renamed.bmiHeader.biWidth = PictW

        ' Make sure this is in 24 bit to match the screen bit depth
        BITMAPINFO_Renamed.bmiHeader.biPlanes = 1
        BITMAPINFO_Renamed.bmiHeader.biCompression = BI_RGB

        ' The box's Graphics is used only to get a screen-compatible HDC for creating the DCs and
        ' the DIB.
        Graphics = PictBox.CreateGraphics

        '------------------------------------------------
        '取得したハンドルがどんな大きさのものかを見る===========(1)
        hdc = Graphics.GetHdc
        hDCSrc = CreateCompatibleDC(hdc)

        ' bw and bh are the source bitmap's real size and are used as the source rectangle of the
        ' stretch below.
        Ret_Long = GetBitmapObject(hBitmap, Marshal.SizeOf(GetType(BitmapEx)), ExBitmap)
        'pictureBoxの大きさに対する画像の大きさの割合
        bw = ExBitmap.bmWidth
        bh = ExBitmap.bmHeight
        '---------------------------------------------
        'ウィンドウに合わせた大きさに変換
        PicRectPictureShow(pL, DrawPicW, pT, DrawPicH, RbW, RbH, PictH, PictW, frmAlbum.PageScale)

        If GetUbound(m_AlbumPicInfo, 0) >= PicNum Then
            '画像を拡大して表示するとき
            If m_AlbumPicInfo(PicNum).FlagPicStretch Then
                pL = 0
                pT = 0
                DrawPicW = PictW
                DrawPicH = PictH
            End If
        End If

        '大伸ばし表示の時の取込倍率
        GetPicSizeRateLocation(pL, pT, DrawPicW, DrawPicH, PictW, PictH, m_PicSizeRates(PicNum), m_PicAlignH(PicNum), m_PicAlignV(PicNum))

        '移し終わった画像のハンドルを返す----------------------------------------
        'ハンドルをビットマップに設定
        hBitmapSrcOld = SelectObject(hDCSrc, hBitmap)

        'hDCDestに紐づけるビットマップをVoidBitsで指定されたビットマップハンドルに設定
        RetGetResizedhBitmap = CreateDIBSection(hdc, BITMAPINFO_Renamed, DIB_RGB_COLORS, VoidBits, 0, 0)

        If RetGetResizedhBitmap <> 0 Then
            ' 描画先用デバイスコンテキスト
            hDCDest = CreateCompatibleDC(hdc)

            hDCDestOld = SelectObject(hDCDest, RetGetResizedhBitmap)

            'こうして全て白に塗りつぶしてる
            Ret_Long = PatBlt(hDCDest, 0, 0, PictW, PictH, &HFF0062)

            ' クリアできなかった場合
            If Ret_Long = 0 Then
                ' 四角形を白で塗りつぶし
                Call SetRect(Rect, 0, 0, PictW, PictH)
                hBrush = CreateSolidBrush(RGB(255, 255, 255))
                oldhbrush = SelectObject(hDCDest, hBrush)
                Call FillRect(hDCDest, Rect, hBrush)
                Call SelectObject(hDCDest, oldhbrush)
                Call DeleteObject(hBrush)
            End If

            ' ストレッチブリットのモードを設定（マスク拡大用）
            OldStretchBltMode = SetStretchBltMode(hDCDest, HALFTONE)
            ' ストレッチブリットのブラシを設定（マスク拡大用）
            Call SetBrushOrgEx(hDCDest, 0, 0, 0)

            ' 画像をサイズ変換して正規の位置に描画
            Ret_Long = StretchBlt(hDCDest, pL, pT, DrawPicW, DrawPicH, hDCSrc, 0, 0, bw, bh, SRCCOPY)

            ' ストレッチブリットのモードを元に戻す
            Call SetStretchBltMode(hDCDest, OldStretchBltMode)

            '与えられたデバイスコンテキストを解放
            Call SelectObject(hDCDest, hDCDestOld)  '古いビットマップに戻す
            Call DeleteDC(hDCDest)

            Call SelectObject(hDCSrc, hBitmapSrcOld)  '古いビットマップに戻す
            Call DeleteDC(hDCSrc)
            'ビットマップ削除
            If CP Then
                Call DeleteObject(hBitmap)
            End If

        Else
            Call SelectObject(hDCSrc, hBitmapSrcOld)  '古いビットマップに戻す
            Call DeleteDC(hDCSrc)
            If CP Then
                Call DeleteObject(hBitmap)
            End If
            ' On failure the caller gets the error sentinel and zero sizes, which PictureShow
            ' stores in the slot.
            RetGetResizedhBitmap = hBitmapERROR
            RbW = 0
            RbH = 0
        End If

        ' PictBoxのGraphicsオブジェクトのデバイスコンテキストを解放
        Graphics.ReleaseHdc(hdc)
        Graphics.Dispose()
        Return RetGetResizedhBitmap
    End Function

    ''' <summary>
    ''' 画像を描画する
    ''' </summary>
    ''' <param name="g">Graphicsオブジェクト</param>
    ''' <param name="Index">mShow内でのIndex</param>
    ''' <remarks></remarks>
    Public Sub PaintPicture(ByVal g As Graphics, ByVal Index As Integer)
        If m_FlagReadAlbumDataBusy Then
            Exit Sub
        End If

        Dim hDCDest As Integer
        Dim hBitmapOld As Integer
        Dim rect As RECTEx
        Dim hdc As Integer
        Dim hBitmap As Integer
        Dim Ret_Long As Integer

        Dim RbW As Integer
        Dim RbH As Integer

        Dim PageNum As Integer
        Dim tmpPageNum As Integer

        Dim Format As SizeF
        Dim FontSize As Single
        Dim ms As Size
        Dim picNo As Integer
        Dim YohakuFont As Font
        Dim ErrorFont As Font

        Try
            If Index > GetUbound(ExPichBitmap, 0) Then
                Exit Sub
            End If

            '画像のハンドルを保持
            hBitmap = ExPichBitmap(Index).Handle

            With frmAlbum.ExPic(Index)
                RbW = .Width
                RbH = .Height
            End With

            If IsExPichBitmapValid(hBitmap) Then
                '描画先用のデバイスコンテキストの操作
                hdc = g.GetHdc
                '描画先用デバイスコンテキスト
                hDCDest = CreateCompatibleDC(hdc)
                '描画先用デバイスコンテキストにビットマップハンドルを設定
                hBitmapOld = SelectObject(hDCDest, hBitmap)

                'ピクチャーフレームからバッファにコピー
                Ret_Long = BitBlt(hdc, 0, 0, RbW, RbH, hDCDest, 0, 0, SRCCOPY)

                '与えられたデバイスコンテキストを解放（先に関連づけたビットマップを戻してやらなきゃ）
                SelectObject(hDCDest, hBitmapOld)
                DeleteDC(hDCDest)

                'アルバムオブジェクトを描画
                SetRect(rect, 0, 0, RbW, RbH)
                DrawAlbumObject(g, hdc, Index, rect)

                g.ReleaseHdc(hdc)
                ' Assigning Nothing to an Integer gives 0, so the Catch block will not release
                ' this HDC a second time.
                hdc = Nothing
                Exit Sub

            ElseIf hBitmap = hBItmapYOHAKU Then
                If LastPicNum <> 0 AndAlso m_FlagYohakuShow Then

                    PageNum = GetKosu(m_PageNumL)

                    If LayoutType = LayoutPage.SinglePage Then
                        tmpPageNum = m_PageNumL
                    Else
                        If m_PageNumL = 0 Then
                            tmpPageNum = 1

                        Else
                            If Index < PageNum Then
                                tmpPageNum = m_PageNumL
                            Else
                                tmpPageNum = m_PageNumL + 1
                            End If

                        End If
                    End If
                    ' This second pass turns Index into a position within its own page,
                    ' subtracting the left page's count on the first page and on the right page of
                    ' a spread.
                    PageNum = GetKosu(m_PageNumL)

                    If LayoutType = LayoutPage.SinglePage Then
                        picNo = Index
                    Else
                        If m_PageNumL = 0 Then
                            picNo = Index - PageNum
                        Else
                            If Index < PageNum Then
                                picNo = Index
                            Else
                                picNo = Index - PageNum
                            End If
                        End If
                    End If
                    ' PicNumは表に対するIndex?
                    Dim PicNum As Integer
                    ' Adding 1 below matches the +1 that PictureShow adds when it numbers
                    ' pictures.
                    PicNum = (GetTotalKosu(tmpPageNum - 1) + picNo)
                    If Not IsObjectExists(0, PicNum + 1) Then
                        FontSize = GetPicFontSize(tmpPageNum) * frmAlbum.PageScale

                        YohakuFont = New Font(mFontName.GetFontNameArray(GetPicFontName(tmpPageNum)), FontSize)
                        ms = New Size(RbW, RbH)

                        Format = g.MeasureString("余白", YohakuFont)
                        Using YohakuBrush As New SolidBrush(ToColor(RGB(130, 130, 130)))
                            ' Text is centred by subtracting its measured size. A 200x100 box with
                            ' 60x20 text puts it at (70, 40).
                            g.DrawString("余白", YohakuFont, YohakuBrush, (ms.Width - Format.Width) / 2, (ms.Height - Format.Height) / 2)
                        End Using
                        YohakuFont.Dispose()
                    End If

                    SetRect(rect, 0, 0, RbW, RbH)
                    hdc = g.GetHdc
                    DrawAlbumObject(g, hdc, Index, rect)
                    g.ReleaseHdc(hdc)
                    hdc = Nothing
                End If
            ElseIf hBitmap <> hBitmapNULL AndAlso hBitmap = hBitmapERROR Then
                FontSize = 10
                PageNum = GetKosu(m_PageNumL)
                If LayoutType = LayoutPage.SinglePage Then
                    tmpPageNum = m_PageNumL
                Else
                    If m_PageNumL = 0 Then
                        tmpPageNum = 1

                    Else
                        If Index < PageNum Then
                            tmpPageNum = m_PageNumL
                        Else
                            tmpPageNum = m_PageNumL + 1
                        End If

                    End If
                End If

                FontSize *= frmAlbum.PageScale
                ErrorFont = New Font(mFontName.GetFontNameArray(GetPicFontName(tmpPageNum)), FontSize)
                ms = New Size(RbW, RbH)

                Format = g.MeasureString("画像を表示できません", ErrorFont)
                Using ErrorBrush As New SolidBrush(ToColor(RGB(130, 130, 130)))
                    g.DrawString("画像を表示できません", ErrorFont, ErrorBrush, ((ms.Width - Format.Width) / 2), ((ms.Height - Format.Height) / 2))
                End Using
                ErrorFont.Dispose()
            End If

            '描画用のデバイスコンテキストの操作
            SetRect(rect, 0, 0, RbW, RbH)
            hdc = g.GetHdc
            DrawAlbumObject(g, hdc, Index, rect)


            g.ReleaseHdc(hdc)
            hdc = Nothing

        Catch

            ' hdc is 0 unless GetHdc succeeded and was not yet released. Releasing it here stops
            ' the Graphics object from staying locked after an error.
            If hdc <> Nothing Then
                If Not g Is Nothing Then
                    g.ReleaseHdc(hdc)
                End If
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Shows or hides the small inset figure in slot Index for page tmpPageNum. On Error Resume
    ''' Next makes any failing statement be skipped silently. Each hide path clears the image only
    ''' if the figure was visible, and refreshes the ExComment box in the same slot.
    ''' </summary>
    Private Sub DrawMamezu(ByVal Index As Integer, ByVal tmpPageNum As Integer)
        On Error Resume Next
        If Index > GetUbound(frmAlbum.ExMamezu, 0) Then
            Exit Sub
        End If

        Dim PicNum As Integer
        Dim tmpPageCount As Integer
        Dim PageNum As Integer
        Dim CalcSize As Integer
        Dim MamezuSize As SizeF


        If frmAlbum.ExMamezu(Index) Is Nothing Then
            Exit Sub
        End If

        With frmAlbum
            ' With comments off for the page, the figure is hidden whatever its own flag says.
            If Not cPageAttribute.GetFlagComment(tmpPageNum) Then
                If Index <= GetUbound(.ExMamezu, 0) Then
                    .ExMamezu(Index).Visible = False
                    .ExMamezu(Index).Refresh()
                End If

                Exit Sub
            End If

            'マメ図表示
            If cPageAttribute.GetMamezuShow(tmpPageNum) Then
                'マメ図取得
                '表示している１ページ前からの数
                PageNum = GetKosu(m_PageNumL)
                ' Same page offset as in PictureShow, except that a spread always counts from
                ' m_PageNumL, and from page 1 when m_PageNumL is 0.
                If LayoutType = LayoutPage.SinglePage Then
                    tmpPageCount = m_PageNumL
                    CalcSize = 0
                Else
                    If m_PageNumL = 0 Then
                        PageNum = GetKosu(m_PageNumL)
                        tmpPageCount = 1
                        CalcSize = PageNum
                    Else
                        tmpPageCount = m_PageNumL
                        CalcSize = 0
                    End If
                End If

                PicNum = (GetTotalKosu(tmpPageCount - 1) + Index + 1) - CalcSize

                ' A picture number outside MamezuShowArray hides the figure instead of indexing
                ' past the array.
                If PicNum < 1 Or PicNum > GetUbound(MamezuShowArray, 0) Then
                    If Index <= GetUbound(.ExMamezu, 0) Then
                        If .ExMamezu(Index).Visible Then
                            PictClear(.ExMamezu(Index))
                            .ExComment(Index).Refresh()
                        End If
                        .ExMamezu(Index).Visible = False
                        .ExMamezu(Index).Refresh()
                    End If

                    Exit Sub
                End If

                GetAlbumCommentSize(tmpPageNum, MamezuSize, m_FlagPaperSize, True)

                ' A comment area under 30 in either dimension is too small for a figure, so the
                ' figure is hidden.
                If MamezuSize.Width < 30 Or MamezuSize.Height < 30 Then
                    If Index <= GetUbound(.ExMamezu, 0) Then
                        If .ExMamezu(Index).Visible Then
                            PictClear(.ExMamezu(Index))
                            .ExComment(Index).Refresh()
                        End If

                        .ExMamezu(Index).Visible = False
                        .ExMamezu(Index).Refresh()

                    End If
                    Exit Sub
                End If

                'マメ図表示フラグによってマメ図を表示
                If MamezuShowArray(PicNum) Then
                    If Index <= GetUbound(.ExMamezu, 0) Then
                        ' The per-picture flag decides whether the figure is shown, and the figure
                        ' is then brought above the other controls.
                        MamezuPictureShow(.ExMamezu(Index), PicNum, MamezuPicArray(PicNum), cAlbumObjectDraw.PictureFrom.MM_FromAlbum)
                        .ExMamezu(Index).Visible = True
                        .ExMamezu(Index).Refresh()
                        .ExMamezu(Index).BringToFront()
                    End If
                Else
                    If Index <= GetUbound(.ExMamezu, 0) Then
                        If .ExMamezu(Index).Visible Then
                            PictClear(.ExMamezu(Index))
                            .ExComment(Index).Refresh()
                        End If

                        .ExMamezu(Index).Visible = False
                        .ExMamezu(Index).Refresh()
                    End If
                End If

            Else
                If Index <= GetUbound(.ExMamezu, 0) Then
                    If .ExMamezu(Index).Visible Then
                        PictClear(.ExMamezu(Index))
                        .ExComment(Index).Refresh()
                    End If
                    .ExMamezu(Index).Visible = False
                    .ExMamezu(Index).Refresh()
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Fits a bW x bH image, scaled by PageScale, into a PicW x PicH box while keeping its aspect
    ''' ratio, and centres it. An image that already fits is not enlarged. Results are assigned to
    ''' Integer parameters, so they round to the nearest whole number, ties to even. For example,
    ''' 400x300 into 200x200 at scale 1 first gives ph=200 and pw=267. pL is then -34, so the width
    ''' is fitted instead, giving pw=200, ph=150, pL=0 and pT=25.
    ''' </summary>
    Public Sub PicRectPictureShow(ByRef pL As Integer, ByRef pw As Integer, ByRef pT As Integer, ByRef ph As Integer, ByVal bW As Integer, ByVal bH As Integer, ByVal PicH As Single, ByVal PicW As Single, ByVal PageScale As Single)
        '画面の大きさより大きい場合いくら大きくても縮小表示してよいので
        If bW * PageScale > PicW Or bH * PageScale > PicH Then
            If bH * PageScale >= PicH Then
                '大きさを指定 高さをピクチャの大きさに縮小
                ph = PicH
                '縮小した時の比率をもとに幅算出
                pw = CSng(bW) * ph / bH
                '横いっぱいにした時左右中央寄せにする為に左上値取得
                pL = (PicW - pw) / 2
                pT = 0
                '横いっぱいにしようとすると左上座標がマイナスになる場合は縦いっぱいにする
                If pL < 0.1 Then
                    '横の長さをピクチャの大きさに
                    pw = PicW
                    'その時の比率をもとに高さを設定
                    ph = CSng(bH) * pw / bW
                    '左上座標を設定 横寄せの時上下中央寄せにする
                    pL = 0
                    pT = (PicH - ph) / 2
                End If
            Else
                '小さいけど倍率１倍に表示はできない時
                ph = bH * PageScale
                pw = bW * PageScale
                '中央寄せする為左上座標を取得
                pL = (PicW - pw) / 2
                pT = (PicH - ph) / 2
                '横に中央寄せすると左上座標がマイナスの時
                If pL < 0.1 Then
                    '横の長さをピクチャの大きさに
                    pw = PicW
                    'その時の比率をもとに高さを設定
                    ph = CSng(bH) * pw / bW
                    '左上座標を設定 横寄せの時上下中央寄せにする
                    pL = 0
                    pT = (PicH - ph) / 2
                End If
            End If
        Else
            '画像と表示領域との割合を取ると大きさは倍率１倍でよい
            pw = bW * PageScale
            ph = bH * PageScale
            'こうすると左上座標は中央寄せになる
            pL = (PicW - pw) / 2
            pT = (PicH - ph) / 2
        End If
    End Sub
    ''' <summary>
    ''' ピクチャーフレームに合わせた大きさになる
    ''' </summary>
    ''' <param name="pL">左上座標</param>
    ''' <param name="pw">表示する大きさ</param>
    ''' <param name="pT">左上座標</param>
    ''' <param name="ph">表示する大きさ</param>
    ''' <param name="bW">元々の大きさ</param>
    ''' <param name="bH">元々の大きさ</param>
    ''' <param name="PicH">ピクチャーフレームの大きさ</param>
    ''' <param name="PicW">ピクチャーフレームの大きさ</param>
    ''' <remarks></remarks>
    Public Sub GetPicRect(ByRef pL As Integer, ByRef pw As Integer, ByRef pT As Integer, ByRef ph As Integer, ByVal bW As Integer, ByVal bH As Integer, ByVal PicH As Integer, ByVal PicW As Integer)

        If bH >= PicH Then
            '大きさを指定 高さをピクチャの大きさに縮小
            ph = PicH
            '縮小した時の比率をもとに幅算出
            pw = CSng(bW) * ph / bH
            '横いっぱいにした時左右中央寄せにする為に左上値取得
            pL = (PicW - pw) / 2.0F
            pT = 0
            '横いっぱいにしようとすると左上座標がマイナスになる場合は縦いっぱいにする
            If pL < 0.1 Then
                '横の長さをピクチャの大きさに
                pw = PicW
                'その時の比率をもとに高さを設定
                ph = CSng(bH) * pw / bW
                '左上座標を設定 横寄せの時上下中央寄せにする
                pL = 0
                pT = (PicH - ph) / 2.0F
            End If
        Else
            '小さいけど倍率１倍に表示はできない時
            ph = bH
            pw = bW
            '中央寄せする為左上座標を取得
            pL = (PicW - pw) / 2.0F
            pT = (PicH - ph) / 2.0F
            '横に中央寄せすると左上座標がマイナスの時
            If pL < 0.1 Then
                '横の長さをピクチャの大きさに
                pw = PicW
                'その時の比率をもとに高さを設定
                ph = CSng(bH) * pw / bW
                '左上座標を設定 横寄せの時上下中央寄せにする
                pL = 0
                pT = (PicH - ph) / 2.0F
            End If
        End If
    End Sub

    ''' <summary>
    ''' PictureBoxの大きさの1/4を表示する
    ''' </summary>
    ''' <param name="PL">左上座標</param>
    ''' <param name="pw">表示する大きさ</param>
    ''' <param name="pT">左上座標</param>
    ''' <param name="ph">表示する大きさ</param>
    ''' <param name="bW">元々の大きさ</param>
    ''' <param name="bH">元々の大きさ</param>
    ''' <param name="PicW">表示領域の大きさ（PictureBoxの大きさ / 4）</param>
    ''' <param name="PicH">表示領域の大きさ（PictureBoxの大きさ / 4）</param>
    ''' <remarks></remarks>
    Public Sub GetMamezuRect(ByRef PL As Integer, ByRef pw As Integer, ByRef pT As Integer, ByRef ph As Integer, ByVal bW As Integer, ByVal bH As Integer, ByVal PicH As Integer, ByVal PicW As Integer)

        '大きさを指定 高さをピクチャの大きさに縮小
        ph = PicH
        '縮小した時の比率をもとに幅算出
        pw = CSng(bW) * ph / bH
        '横いっぱいにした時左右中央寄せにする為に左上値取得
        PL = (PicW - pw) / 2.0F
        pT = 0
        '横いっぱいにしようとすると左上座標がマイナスになる場合は縦いっぱいにする
        If PL < 0.1 Then
            '横の長さをピクチャの大きさに
            pw = PicW
            'その時の比率をもとに高さを設定
            ph = CSng(bH) * pw / bW
            '左上座標を設定 横寄せの時上下中央寄せにする
            PL = 0
            pT = (PicH - ph) / 2.0F
        End If

    End Sub

    Public Function IsFontULine(ByVal strSelectedRTF As String) As Boolean
        If InStr(1, strSelectedRTF, "\ul") = 0 Then
            IsFontULine = False
        Else
            IsFontULine = True
        End If
    End Function

    ''' <summary>
    ''' "\blue" in the colour table also contains "\b". It is replaced in this local copy first so a
    ''' coloured selection is not reported as bold. Any other occurrence of "\b" still returns True.
    ''' </summary>
    Public Function IsFontBold(ByVal strSelectedRTF As String) As Boolean
        '青色も文字が太くなる仕様なので調整
        strSelectedRTF = Replace(strSelectedRTF, "\blue", ChrW(2))
        If InStr(1, strSelectedRTF, "\b") = 0 Then
            IsFontBold = False
        Else
            IsFontBold = True
        End If
    End Function

End Module
