' 寸法線の寸法文字：文字列、文字の大きさ、文字枠、矢印との間隔、API での描画（GDI+ 版は GDIPlusmArrowDrawMeasure）
Module mArrowDrawMeasure

    ''' <summary>
    ''' Returned by GetMeasureInfo: the text to draw for one arrow and which side of the line it
    ''' goes on.
    ''' </summary>
    Public Structure MeasureInfo
        Dim strMeasure As String
        ' False：寸法線の上（縦寸法は左）、True：下（縦寸法は右）
        Dim FlagStaggered As Boolean
    End Structure

    ' 文字の大きさを測る出力先
    Public Enum EnumTargetText
        MM_Album
        MM_VBReport
        MM_Excel
    End Enum

    ' 移動中の寸法線の番号
    Public m_MeasuredLineObjNum As Integer

    ' 寸法オブジェクトの中の矢印 ArrowObjNum の寸法文字。2 段寸法の最後の矢印（全体寸法）は 2 段目の前後文字を付ける
    Public Function GetMeasureInfo(ByVal MeasureObject As cMeasure, ByVal ArrowObjNum As Integer) As MeasureInfo
        ' The text starts empty and FlagStaggered starts False. This is what the caller gets when
        ' no arrow slot matches, and ArrowDrawMeasure then draws nothing.
        Dim info As MeasureInfo
        info.strMeasure = String.Empty
        With MeasureObject
            ' Searches slots 0 to ArrowNum − 1 for the slot holding ArrowObjNum. Only the first
            ' match is used.
            Dim n As Integer = CInt(.ArrowNum)
            For j As Integer = 0 To n - 1
                If .ArrowObjNum(j) = ArrowObjNum Then
                    info.FlagStaggered = .FlagStaggered(j)
                    ' Reads slot j's raw text through cMeasure's default property. Empty text gets
                    ' no prefix or suffix, so it stays empty.
                    Dim s As String = MeasureObject(j)
                    If s <> String.Empty Then
                        ' In a double-row measure with 3 arrows, slot 2 (the overall dimension)
                        ' takes the second-line texts and slots 0 and 1 take the first-line texts.
                        ' A single-row measure uses the first-line texts for every slot.
                        If .Row = mMeasureObject.EnumMeasureRow.MM_Double And j = n - 1 Then
                            If .FlagAttachPreSecondLineText Then s = .PreSecondLineText & s
                            If .FlagAttachPostSecondLineText Then s = s & .PostSecondLineText
                        Else
                            If .FlagAttachPreFirstLineText Then s = .PreFirstLineText & s
                            If .FlagAttachPostFirstLineText Then s = s & .PostFirstLineText
                        End If
                    End If
                    info.strMeasure = s
                    Exit For
                End If
            Next
        End With
        Return info
    End Function

    ' 寸法文字の大きさ（ピクセル）。FontHeight はピクセル、FontWeight は 400／700。GDI+ 版と同じく 3D 枠の幅を足す
    Public Function GetMeasureTextSize(ByVal hDC As Integer, ByVal strMeasure As String, ByVal FontName As String, ByVal FontHeight As Single, ByVal FontWeight As Integer, ByVal TargetText As EnumTargetText) As SizeF
        ' Width 0 lets the font mapper derive the width from the height. Escapement is 0 because
        ' the size is measured unrotated.
        Dim hFont As Integer = cAPIFunctions.CreateFont(CInt(FontHeight), 0, 0, 0, FontWeight, 0, 0, 0, 1, _
                                                        cAPIFunctions.OUT_DEFAULT_PRECIS, cAPIFunctions.CLIP_DEFAULT_PRECIS, cAPIFunctions.DEFAULT_QUALITY, 0, FontName)
        Dim oldFont As Integer = cAPIFunctions.SelectObject(hDC, hFont)
        Dim rc As cAPIFunctions.RECTEx
        ' DT_CALCRECT only measures and does not draw. A count of −1 means the whole string.
        cAPIFunctions.DrawTextExLong(hDC, strMeasure, -1, rc, cAPIFunctions.DT_CALCRECT, 0)
        ' The old font is put back before ours is deleted, so no DC is left holding a deleted
        ' font.
        cAPIFunctions.SelectObject(hDC, oldFont)
        cAPIFunctions.DeleteObject(hFont)
        ' A measured 40×16 text with 2-pixel edge metrics returns 42×18.
        Return New SizeF(rc.intRight - rc.intLeft + cAPIFunctions.GetSystemMetrics(cAPIFunctions.SM_CXEDGE), _
                         rc.intBottom - rc.intTop + cAPIFunctions.GetSystemMetrics(cAPIFunctions.SM_CYEDGE))
    End Function

    ' 寸法線と寸法文字の間隔（ピクセル）。背景色ありは 0.6mm 離し、背景なしは 0.1mm 重ねる（Excel 保存と同じ値）
    Public Function GetMeasureBT(ByVal BackColorIndex As Integer) As Single
        If BackColorIndex <> mObjectCommon.PMColor.mm_TRANSPARENT Then
            Return 0.6! * cPublicVar.CMillToPixelY
        End If
        Return -0.1! * cPublicVar.CMillToPixelY
    End Function

    ' 寸法文字の枠。横・斜め寸法は (X, Y) の寸法線の上か下、縦寸法は左か右に BT 離して置く（縦寸法の枠は幅と高さが入れ替わる）
    Public Function GetMeasureRectangleF(ByVal X As Single, ByVal Y As Single, ByVal MeasureObject As cMeasure, ByVal tmpMeasureInfo As MeasureInfo, ByVal TextSize As SizeF, ByVal BT As Single) As RectangleF
        If MeasureObject.Type = mMeasureObject.EnumMeasureType.MM_Vert Then
            If tmpMeasureInfo.FlagStaggered Then Return New RectangleF(X + BT, Y, TextSize.Height, TextSize.Width)
            ' A vertical text 40×16 at X = 100 with BT = 3 gives a box left of 81, 16 wide and 40
            ' tall.
            Return New RectangleF(X - TextSize.Height - BT, Y, TextSize.Height, TextSize.Width)
        End If
        If tmpMeasureInfo.FlagStaggered Then Return New RectangleF(X, Y + BT, TextSize.Width, TextSize.Height)
        ' A text 16 high with Y = 50 and BT = 3 gives a box top of 31, so its bottom sits 3 above
        ' the line.
        Return New RectangleF(X, Y - TextSize.Height - BT, TextSize.Width, TextSize.Height)
    End Function

    ' 矢印の寸法文字を pHDC に描く（背景色があれば先に塗る）
    Public Sub ArrowDrawMeasure(ByVal Index As Integer, ByVal pHDC As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Xorg As Single, ByVal Yorg As Single, ByVal PicNum As Integer, ByVal ArrowObjNum As Integer, ByVal MeasureObjNum As Integer, ByVal DrawMeasureTarget As mArrowDraw.EnumDrawMeasureTarget, ByVal tmpPageScale As Single)
        Dim mMeasure As cMeasure
        Dim mArrow As cLine
        ' Comment-info drawing looks objects up by plain object number. Other targets use
        ' album-wide keys: with N objects per picture, object 5 of picture 2 has the key N + 5.
        If DrawMeasureTarget = mArrowDraw.EnumDrawMeasureTarget.MM_CommentInfo Then
            mMeasure = mMeasureObject.colMeasure(Index).Item(MeasureObjNum.ToString)
            mArrow = mArrowObject.colArrow(Index).Item(ArrowObjNum.ToString)
        Else
            mMeasure = cAlbumObjectDraw.m_colMeasure(Index).Item(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + MeasureObjNum).ToString)
            mArrow = cAlbumObjectDraw.m_colArrow(Index).Item(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + ArrowObjNum).ToString)
        End If
        ' A missing measure or arrow, or a measure with display turned off, draws nothing.
        If mMeasure Is Nothing OrElse mArrow Is Nothing Then Exit Sub
        If mMeasure.FlagDrawMeasure = False Then Exit Sub

        Dim info As MeasureInfo = GetMeasureInfo(mMeasure, ArrowObjNum)
        ' Empty text draws nothing at all, not even the background.
        If info.strMeasure = String.Empty Then Exit Sub

        Dim FontName As String = mFontName.GetFontNameArray(mArrow.RectFontName)
        ' Height in pixels is point size × page scale × pixels per point. It is clamped to at
        ' least 2 points, so very small scales still give a usable font.
        Dim FontHeight As Single = mArrow.RectFontSize * tmpPageScale * cPublicVar.CPointToPixelY
        If FontHeight < 2 * cPublicVar.CPointToPixelY Then FontHeight = 2 * cPublicVar.CPointToPixelY
        Dim FontWeight As Integer = If(mArrow.RectFontBold, DRGDefine.FW_BOLD, DRGDefine.FW_NORMAL)
        Dim FontColor As Integer = mObjectDraw.retColor(mArrow.RectFontColorIndex)
        Dim BackColor As Integer = mObjectDraw.retColor(mArrow.BackColorIndex)

        Dim sz As SizeF = GetMeasureTextSize(pHDC, info.strMeasure, FontName, FontHeight, FontWeight, EnumTargetText.MM_Album)
        ' The gap is scaled by the page scale like the font, so it stays in proportion to the
        ' text.
        Dim BT As Single = GetMeasureBT(mMeasure.BackColorIndex) * tmpPageScale
        Dim r As RectangleF
        Dim angle As Single = 0                 ' 文字枠を (X1, Y1) の周りに回す角度（ラジアン）
        Dim nEscapement As Integer = 0
        Dim TextPos As PointF
        Select Case mMeasure.Type
            Case mMeasureObject.EnumMeasureType.MM_Vert
                ' The turned text's on-screen height is sz.Width, so centring uses it. With Y1 =
                ' 0, Y2 = 100 and a width of 40, the box top is 30.
                r = GetMeasureRectangleF(X1, Y1 + (Y2 - Y1 - sz.Width) / 2, mMeasure, info, sz, BT)
                ' Escapement is in tenths of a degree, so 900 turns the text 90°. That is why the
                ' text is drawn from the box's bottom-left corner.
                nEscapement = 900
                TextPos = New PointF(r.Left, r.Bottom)
            Case mMeasureObject.EnumMeasureType.MM_Diagonal
                ' 寸法線を (X1, Y1) から水平に伸ばしたとして置き、寸法の角度だけ回す
                Dim Length As Single = CSng(Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1)))
                r = GetMeasureRectangleF(X1 + (Length - sz.Width) / 2, Y1, mMeasure, info, sz, BT)
                angle = mMeasure.Angle
                ' Mod binds tighter than minus. An angle of π/2 gives 900, then 3600 − 900 = 2700.
                ' An angle of 0 gives 3600, which the outer Mod turns into 0. An angle of −π/2
                ' gives 4500 Mod 3600 = 900.
                nEscapement = (3600 - CInt(angle * 1800 / Math.PI) Mod 3600) Mod 3600
                TextPos = r.Location
            Case Else
                ' Horizontal text is centred between X1 and X2, with no rotation.
                r = GetMeasureRectangleF(X1 + (X2 - X1 - sz.Width) / 2, Y1, mMeasure, info, sz, BT)
                TextPos = r.Location
        End Select

        ' The corners are turned about (X1, Y1). The angle is non-zero only for diagonal measures,
        ' so other types pass through only rounded to whole pixels.
        Dim pts() As Point = {TurnPoint(r.Left, r.Top, X1, Y1, angle), TurnPoint(r.Right, r.Top, X1, Y1, angle), _
                              TurnPoint(r.Right, r.Bottom, X1, Y1, angle), TurnPoint(r.Left, r.Bottom, X1, Y1, angle)}
        ' The fill uses the arrow's back colour. A null pen gives a filled box with no outline.
        If BackColor <> mObjectCommon.PMColor.mm_TRANSPARENT Then
            Dim hPen As Integer = mObjectCommon.SetPenStyle(mObjectCommon.cPenStyle.mm_PS_NULL, 1, BackColor)
            Dim hBrush As Integer = cAPIFunctions.CreateSolidBrush(BackColor)
            Dim oldPen As Integer = cAPIFunctions.SelectObject(pHDC, hPen)
            Dim oldBrush As Integer = cAPIFunctions.SelectObject(pHDC, hBrush)
            mPolygonObject.Polygon(pHDC, pts(0), 4)
            cAPIFunctions.SelectObject(pHDC, oldBrush)
            cAPIFunctions.SelectObject(pHDC, oldPen)
            cAPIFunctions.DeleteObject(hBrush)
            cAPIFunctions.DeleteObject(hPen)
        End If

        ' The font is created again with both escapement and orientation set, so the glyphs turn
        ' together with the box.
        Dim hFont As Integer = cAPIFunctions.CreateFont(CInt(FontHeight), 0, nEscapement, nEscapement, FontWeight, 0, 0, 0, 1, _
                                                        cAPIFunctions.OUT_DEFAULT_PRECIS, cAPIFunctions.CLIP_DEFAULT_PRECIS, cAPIFunctions.DEFAULT_QUALITY, 0, FontName)
        Dim oldFont As Integer = cAPIFunctions.SelectObject(pHDC, hFont)
        cAPIFunctions.SetTextColor(pHDC, FontColor)
        ' Transparent mode keeps TextOut from painting the DC's background colour over the filled
        ' box or the picture.
        cAPIFunctions.SetBkMode(pHDC, cAPIFunctions.TRANSPARENT)
        ' The text origin is turned by the same angle as the corners, so it lands on the matching
        ' corner of the turned box.
        Dim p As Point = TurnPoint(TextPos.X, TextPos.Y, X1, Y1, angle)
        cPictureShow.TextOut(pHDC, p.X, p.Y, info.strMeasure, info.strMeasure.Length)
        cAPIFunctions.SelectObject(pHDC, oldFont)
        cAPIFunctions.DeleteObject(hFont)
    End Sub

    ''' <summary>
    ''' Rotates the offset from (CX, CY) with RotateXY, adds the centre back, and rounds each
    ''' coordinate to whole pixels with CInt.
    ''' </summary>
    Private Function TurnPoint(ByVal X As Single, ByVal Y As Single, ByVal CX As Single, ByVal CY As Single, ByVal angle As Single) As Point
        Dim tx As Double, ty As Double
        mArrowObject.RotateXY(X - CX, Y - CY, angle, tx, ty)
        Return New Point(CInt(CX + tx), CInt(CY + ty))
    End Function

End Module
