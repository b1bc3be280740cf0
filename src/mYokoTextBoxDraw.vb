' Draws horizontal-layout text boxes and the text inside shapes onto a caller-supplied GDI device
' context, works out how large a box must be to fit its text, and shifts the text inside edit
' controls to a vertical alignment. DrawYokoText first builds a paint rectangle from the object
' type and, for text boxes and balloons, draws their frame and fill. It then either passes rotated
' or vertical text to other drawing modules or draws wrapped horizontal text itself.
' GetReCalculatedX2Y2 and GetAutoSizeTextBox both size boxes through GetTextBoxSize, which uses
' GetTextMaxColRow to count lines and find the longest line. Each GDI pen, brush and font this
' module selects into the context is selected back out and deleted before its branch ends.
#Region "Imports"
Imports System.Math
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
#End Region

Module mYokoTextBoxDraw
    ''' <summary>
    ''' Lets a BLENDFUNCTION structure be copied byte for byte into an Integer, so it can be handed
    ''' to API declarations that take the blend settings as a single packed integer.
    ''' </summary>
    Declare Sub MoveMemoryBLENDFUNCTION Lib "kernel32" Alias "RtlMoveMemory" (ByRef Dest As Integer, ByRef Source As cAPIFunctions.BLENDFUNCTION, ByVal Length As Integer)


    ''' <summary>
    ''' X2/Y2 are the already-scaled bottom-right corner in device pixels. The top-left corner is
    ''' rebuilt here from the object's page coordinates times tmpPageScale, plus the Xorg/Yorg
    ''' origin. mObj is late-bound, so every member read below must exist on whatever object type
    ''' cObjType names.
    ''' </summary>
    Public Sub DrawYokoText(ByVal pHDC As Integer, ByVal X2 As Single, ByVal Y2 As Single, _
                            ByVal tmpPageScale As Single, ByVal mObj As Object, ByVal cObjType As mObjectCommon.EnumObjectSelect, _
                            Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)


        ' With Resume Next, a failing call or a missing late-bound member does not stop drawing.
        ' Execution continues with the next statement, and the affected locals keep their
        ' defaults, for example zero handles or an empty rectangle.
        On Error Resume Next

        Dim FontFaceName As String = "MS UI Gothic"
        Dim FontColor As Integer
        Dim LineColor As Integer
        Dim fWidth As Single
        Dim LineOffsetX As Single, LineOffsetY As Single
        Dim cFontItalic As Boolean
        Dim Line As Integer, LineX As Integer, LineY As Integer
        Dim PenStyle As mObjectCommon.cPenStyle
        Dim strText As String
        Dim nAlignH As Integer
        Dim FontSize As Integer
        Dim nWeight As Integer
        Dim nULine As Integer
        Dim hBrush As Integer, oldBrush As Integer
        Dim hPen As Integer, oldPen As Integer
        Dim hFont As Integer, oldFont As Integer
        Dim lpRect As cAPIFunctions.RECTEx
        Dim lpPaintRect As cAPIFunctions.RECTEx
        Dim lbBrush As mObjectCommon.LOGBRUSH
        Dim nOrientation As mYokoTextBoxObject.EnumOrientation
        Dim sbVHeight As Integer
        Dim nRotation As Single
        Dim aWidth As Integer, aHeight As Integer
        Dim tmpX1 As Single, tmpY1 As Single
        Dim FlagPic As Short
        Dim BackColorIndex As Integer
        Dim clSize As Integer
        Dim BackColor As Integer
        Dim InvFlg As Boolean
        Dim CDiv As Integer
        Dim FlagRotation_ As Boolean
        Dim Ry As Single

        Dim VertOffset As Integer

        'テキスト枠のサイズ
        Dim HOffset As Single
        Dim VOffset As Single
        'フォントの縦
        Dim fHeight As Single

        ' The edge thickness from the system metrics is used later to inset the text rectangle by
        ' the same margin an edit control leaves, so drawn text lines up with text shown while
        ' editing.
        Dim nHOffset As Integer = cAPIFunctions.GetSystemMetrics(SM_CXEDGE)
        Dim nVOffset As Integer = cAPIFunctions.GetSystemMetrics(SM_CYEDGE)

        'テキストの改行数
        Dim nCharHeight As Integer

        Dim ClientRect As cAPIFunctions.RECTEx

        Dim nRet As Integer

        'テキストの行数
        Dim nRow As Integer
        ' A length of -1 tells DrawTextEx that the string is null-terminated, so the whole text is
        ' measured and drawn without passing its length.
        nCharHeight = -1

        'テキスト
        strText = mObj.strText
        'フォントタイプ
        FontFaceName = mFontName.GetFontNameArray(mObj.RectFontName)
        'フォントサイズ
        FontSize = mObj.RectFontSize
        'フォントカラー
        FontColor = mObjectDraw.retColor(mObj.RectFontColorIndex)
        'アンダーライン
        If mObj.RectULine Then
            ' nULine goes straight into CreateFont's underline argument; 1 turns underlining on
            ' and 0 leaves it off.
            nULine = 1
        Else
            nULine = False
        End If

        'テキストの方向
        nOrientation = mObj.Orientation

        ' Only text boxes and line balloons get a frame and a background drawn here. The other
        ' shape types only compute where their text goes, because the shape itself is drawn
        ' elsewhere.
        If cObjType = mObjectCommon.EnumObjectSelect.mm_YokoTextBox Or cObjType = mObjectCommon.EnumObjectSelect.mm_LineBalloon Then
            '線
            If cObjType = mObjectCommon.EnumObjectSelect.mm_YokoTextBox Then
                If mObj.PicInfo And mObj.AutoSize Then
                    ' The terms simplify to tmpX1 = X2 - pw * tmpPageScale, so an auto-sized box
                    ' with a picture keeps its right and bottom edges at X2/Y2 and grows up and
                    ' left. For example, with X2 = 300, pw = 100 and scale 1.5, tmpX1 = 150.
                    tmpX1 = Xorg + mObj.PL * tmpPageScale + X2 - Xorg - (mObj.PL + mObj.pw) * tmpPageScale
                    tmpY1 = Yorg + mObj.pT * tmpPageScale + Y2 - Yorg - (mObj.pT + mObj.ph) * tmpPageScale
                Else
                    tmpX1 = Xorg + mObj.PL * tmpPageScale
                    tmpY1 = Yorg + mObj.pT * tmpPageScale
                End If
            Else
                tmpX1 = Xorg + mObj.PL * tmpPageScale
                tmpY1 = Yorg + mObj.pT * tmpPageScale
            End If

            '線cPen
            fWidth = mObjectDraw.retLineWeight(mObj.LineWeightIndex)
            LineColor = mObjectDraw.retColor(mObj.LineColorIndex)
            PenStyle = mObj.PenStyle

            '背景色
            BackColor = mObjectDraw.retColor(mObj.BackColorIndex)

            '矩形設定

            cAPIFunctions.SetRect(lpPaintRect, CInt(tmpX1), CInt(tmpY1), CInt(X2), CInt(Y2))

            '線の太さ分だけ枠を広げる
            cAPIFunctions.CopyRect(lpRect, lpPaintRect)
            ' The frame is inflated by half the pen width in pixels, clamped to at least 1, so the
            ' outline sits outside the text area. For example, a pen 3 points wide with 1.33
            ' pixels per point gives about 2, and CInt rounds that to 2 on each side.
            LineOffsetX = fWidth * cPublicVar.CPointToPixelX / 2
            LineOffsetY = fWidth * cPublicVar.CPointToPixelY / 2
            If LineOffsetX < 1 Then LineOffsetX = 1
            If LineOffsetY < 1 Then LineOffsetY = 1
            cAPIFunctions.InflateRect(lpRect, CInt(LineOffsetX), CInt(LineOffsetY))

            'ペン設定
            hPen = mObjectCommon.SetPenStyle(PenStyle, fWidth, LineColor)
            ' The previous pen is kept so every branch below can put it back before deleting hPen;
            ' deleting a pen that is still selected into the context would leave it in use.
            oldPen = cAPIFunctions.SelectObject(pHDC, hPen)

            If cObjType = mObjectCommon.EnumObjectSelect.mm_YokoTextBox Then

                ' A background colour of -1 means transparent. A brush of style 1 (null) makes
                ' Rectangle draw only the outline, leaving whatever is underneath visible.
                If BackColor = -1 Then

                    '透明指定の場合、NULLブラシを使う
                    lbBrush.lbStyle = 1
                    lbBrush.lbColor = 0
                    lbBrush.lbHatch = 0

                    'ブラシ設定
                    hBrush = mObjectCommon.CreateBrushIndirect(lbBrush)
                    oldBrush = cAPIFunctions.SelectObject(pHDC, hBrush)

                    cAPIFunctions.RectangleEx(pHDC, lpRect.intLeft, lpRect.intTop, lpRect.intRight, lpRect.intBottom)

                    cAPIFunctions.SelectObject(pHDC, oldBrush)
                    cAPIFunctions.DeleteObject(hBrush)

                    cAPIFunctions.SelectObject(pHDC, oldPen)
                    cAPIFunctions.DeleteObject(hPen)

                    GoTo JumpText

                ElseIf mObj.PicInfo = False Then

                    'ブラシ設定
                    lbBrush.lbStyle = 0
                    ' No picture behind the box, so the background is a solid brush of BackColor
                    ' and is filled together with the outline in one Rectangle call.
                    lbBrush.lbColor = BackColor
                    lbBrush.lbHatch = 0
                    hBrush = mObjectCommon.CreateBrushIndirect(lbBrush)
                    'ブラシ設定
                    oldBrush = cAPIFunctions.SelectObject(pHDC, hBrush)

                    cAPIFunctions.RectangleEx(pHDC, lpRect.intLeft, lpRect.intTop, lpRect.intRight, lpRect.intBottom)

                    cAPIFunctions.SelectObject(pHDC, oldBrush)
                    cAPIFunctions.DeleteObject(hBrush)

                    cAPIFunctions.SelectObject(pHDC, oldPen)
                    cAPIFunctions.DeleteObject(hPen)

                    GoTo JumpText

                ElseIf mObj.PicInfo = True And cAlbumObjectDraw.m_AlphaBlend = False Then

                    'ブラシ設定
                    lbBrush.lbStyle = 0
                    ' A picture is present but alpha blending is switched off through the shared
                    ' cAlbumObjectDraw.m_AlphaBlend flag, so the box is filled solid just as it is
                    ' without a picture.
                    lbBrush.lbColor = BackColor
                    lbBrush.lbHatch = 0
                    hBrush = mObjectCommon.CreateBrushIndirect(lbBrush)
                    'ブラシ設定
                    oldBrush = cAPIFunctions.SelectObject(pHDC, hBrush)

                    cAPIFunctions.RectangleEx(pHDC, lpRect.intLeft, lpRect.intTop, lpRect.intRight, lpRect.intBottom)

                    cAPIFunctions.SelectObject(pHDC, oldBrush)
                    cAPIFunctions.DeleteObject(hBrush)

                    cAPIFunctions.SelectObject(pHDC, oldPen)
                    cAPIFunctions.DeleteObject(hPen)

                    GoTo JumpText

                Else

                    Dim nWidth As Integer
                    Dim nHeight As Integer

                    ' With a picture and alpha blending on, the inflated frame area is filled
                    ' semi-transparently by DrawGDIAlphaBlend. In this branch no Rectangle call is
                    ' made with the selected pen before it is released.
                    nWidth = lpRect.intRight - lpRect.intLeft
                    nHeight = lpRect.intBottom - lpRect.intTop

                    'アルファブレンド描画
                    mObjectCommon.DrawGDIAlphaBlend(pHDC, _
                        lpRect.intLeft, lpRect.intTop, _
                        nWidth, nHeight, _
                        BackColor)

                    cAPIFunctions.SelectObject(pHDC, oldPen)
                    cAPIFunctions.DeleteObject(hPen)
                End If

            Else    'ふきだしのテキスト

                ' Balloon text areas use the same fill rule as text boxes: -1 gives an
                ' outline-only null brush, and any other value gives a solid fill. There is no
                ' picture or alpha-blend case here.
                If BackColor = -1 Then
                    '透明指定の場合、NULLブラシを使う
                    lbBrush.lbStyle = 1
                    lbBrush.lbColor = 0
                    lbBrush.lbHatch = 0

                    'ブラシ設定
                    hBrush = mObjectCommon.CreateBrushIndirect(lbBrush)
                    oldBrush = cAPIFunctions.SelectObject(pHDC, hBrush)

                    cAPIFunctions.RectangleEx(pHDC, lpRect.intLeft, lpRect.intTop, lpRect.intRight, lpRect.intBottom)

                    cAPIFunctions.SelectObject(pHDC, oldBrush)
                    cAPIFunctions.DeleteObject(hBrush)

                Else
                    'ブラシ設定
                    lbBrush.lbStyle = 0
                    lbBrush.lbColor = BackColor
                    lbBrush.lbHatch = 0
                    hBrush = mObjectCommon.CreateBrushIndirect(lbBrush)
                    'ブラシ設定
                    oldBrush = cAPIFunctions.SelectObject(pHDC, hBrush)

                    cAPIFunctions.RectangleEx(pHDC, lpRect.intLeft, lpRect.intTop, lpRect.intRight, lpRect.intBottom)

                    cAPIFunctions.SelectObject(pHDC, oldBrush)
                    cAPIFunctions.DeleteObject(hBrush)
                End If

                cAPIFunctions.SelectObject(pHDC, oldPen)
                cAPIFunctions.DeleteObject(hPen)
            End If

            'Rect
        ElseIf cObjType = mObjectCommon.EnumObjectSelect.mm_Rect Then
            ' For rectangles, the text area starts at the shape's first corner point and runs to
            ' the passed X2/Y2; no frame is drawn here.
            tmpX1 = Xorg + mObj.PX1 * tmpPageScale
            tmpY1 = Yorg + mObj.PY1 * tmpPageScale

            cAPIFunctions.SetRect(lpPaintRect, CInt(tmpX1), CInt(tmpY1), CInt(X2), CInt(Y2))
            'Ellipse
        ElseIf cObjType = mObjectCommon.EnumObjectSelect.mm_Ellipse Then

            '描画開始位置X1,Y1を求める
            If mObj.rotation = 0 Then
                ' An unrotated ellipse uses its own left/top. A rotated one takes the top-left of
                ' the text rectangle that GetRotatedEllipseTextBoxRect fits inside the rotated
                ' outline.
                tmpX1 = Xorg + mObj.PL * tmpPageScale
                tmpY1 = Yorg + mObj.pt * tmpPageScale
            Else
                With mEllipseObject.GetRotatedEllipseTextBoxRect(mObj)
                    tmpX1 = Xorg + .Left * tmpPageScale
                    tmpY1 = Yorg + .Top * tmpPageScale
                End With
            End If

            cAPIFunctions.SetRect(lpPaintRect, CInt(tmpX1), CInt(tmpY1), CInt(X2), CInt(Y2))

            'Brackets
        ElseIf cObjType = mObjectCommon.EnumObjectSelect.mm_Brackets Then

            ' The bracket radius from GetR is removed from the top and the bottom, so the text
            ' stays clear of the curved ends. Left and right are unchanged.
            tmpX1 = Xorg + mObj.PX1 * tmpPageScale
            tmpY1 = Yorg + mObj.PY1 * tmpPageScale

            Dim nr As Single

            nr = mBracketsObject.GetR(tmpX1, tmpY1, X2, Y2)

            tmpY1 = tmpY1 + nr

            Y2 = Y2 - nr

            cAPIFunctions.SetRect(lpPaintRect, CInt(tmpX1), CInt(tmpY1), CInt(X2), CInt(Y2))

        ElseIf cObjType = mObjectCommon.EnumObjectSelect.mm_CurlyBrace Then
            'CurlyBrace
            tmpX1 = Xorg + mObj.PX1 * tmpPageScale
            ' Curly braces lose the radius on all four sides. For example, a box from (10,10) to
            ' (110,60) with nr = 5 becomes (15,15)-(105,55).
            tmpY1 = Yorg + mObj.PY1 * tmpPageScale

            Dim nr As Single

            nr = mBracketsObject.GetR(tmpX1, tmpY1, X2, Y2)

            tmpX1 = tmpX1 + nr
            tmpY1 = tmpY1 + nr

            X2 = X2 - nr
            Y2 = Y2 - nr

            cAPIFunctions.SetRect(lpPaintRect, CInt(tmpX1), CInt(tmpY1), CInt(X2), CInt(Y2))

        ElseIf cObjType = mObjectCommon.EnumObjectSelect.mm_LeftBracket Then
            'Brackets
            Dim ResultCalc As Boolean
            Dim Py1 As Single

            ' A left bracket is trimmed only vertically, by the radius that GetLeftR derives from
            ' the top and bottom alone.
            tmpX1 = Xorg + mObj.PX1 * tmpPageScale
            tmpY1 = Yorg + mObj.PY1 * tmpPageScale

            Dim nr As Single

            nr = mLeftBracketObject.GetLeftR(tmpY1, Y2)

            tmpY1 = tmpY1 + nr

            Y2 = Y2 - nr

            cAPIFunctions.SetRect(lpPaintRect, CInt(tmpX1), CInt(tmpY1), CInt(X2), CInt(Y2))

        End If

JumpText:

        'フォント設定
        If mObj.RectFontBold Then
            ' 700 and 400 are the standard GDI bold and normal font weights passed to CreateFont
            ' and to the orientation-specific drawers.
            nWeight = 700
        Else
            nWeight = 400
        End If

        '水平方向の位置指定
        Select Case mObj.RectAlignH
            Case mObjectCommon.nAlignH.mm_hLeft
                ' 0, 2 and 1 match the DrawText flags for left, right and centre alignment. They
                ' are combined with the wrapping flags further down.
                nAlignH = 0
            Case mObjectCommon.nAlignH.mm_hRight
                nAlignH = 2
            Case mObjectCommon.nAlignH.mm_Center
                nAlignH = 1
        End Select

        ' The font size in points is scaled to the page and converted to device pixels. For
        ' example, 12 pt at scale 0.5 with 1.33 pixels per point gives about 8 pixels.
        fHeight = FontSize * tmpPageScale * cPublicVar.CPointToPixelY

        ' At least two points' worth of pixels is kept, so heavily zoomed-out pages still get a
        ' font of non-zero size.
        If fHeight < 2 * cPublicVar.CPointToPixelY Then fHeight = 2 * cPublicVar.CPointToPixelY

        ' Horizontal text falls through to the drawing code below; the other orientations are
        ' drawn entirely by their own routines and return early.
        Select Case nOrientation

            Case mYokoTextBoxObject.EnumOrientation.mm_Horizontal

            Case mYokoTextBoxObject.EnumOrientation.mm_Upward
                ' Returning here skips font creation and cleanup, because the called routine
                ' builds and releases its own font from the face name, weight and pixel height
                ' passed in.
                mYokoTextDrawUpwardDownwardCharacter.DrawUpwardCharacter(pHDC, strText, FontColor, FontFaceName, nWeight, fHeight, mObj.RectAlignH, mObj.RectAlignV, lpPaintRect)
                Exit Sub

            Case mYokoTextBoxObject.EnumOrientation.mm_Downward
                mYokoTextDrawUpwardDownwardCharacter.DrawDownwardCharacter(pHDC, strText, FontColor, FontFaceName, nWeight, fHeight, mObj.RectAlignH, mObj.RectAlignV, lpPaintRect)
                Exit Sub

            Case mYokoTextBoxObject.EnumOrientation.mm_Vertical
                mTateTextBoxDraw.DrawTateCharacter(pHDC, strText, FontColor, FontFaceName, nWeight, fHeight, mObj.RectAlignH, mObj.RectAlignV, lpPaintRect)
                Exit Sub
        End Select

        'フォントカラーをデバイスコンテキストへ設定
        cAPIFunctions.SetTextColor(pHDC, FontColor)

        'テキストの背景モードを設定
        cAPIFunctions.SetBkMode(pHDC, cAPIFunctions.TRANSPARENT)

        'マッピングモードをセット 最重要
        cAPIFunctions.SetMapMode(pHDC, cAPIFunctions.MM_TEXT)
        'フォント作成
        hFont = cAPIFunctions.CreateFont( _
                CInt(fHeight), _
                0, _
                0, _
                0, _
                nWeight, _
                cFontItalic, _
                nULine, _
                0, _
                1, _
                cAPIFunctions.OUT_DEFAULT_PRECIS, _
                cAPIFunctions.CLIP_DEFAULT_PRECIS, _
                cAPIFunctions.DEFAULT_QUALITY, _
                0, _
                FontFaceName)
        ' CreateFont with a positive height asks for that cell height. Setting the MM_TEXT mapping
        ' mode just before makes one logical unit one device pixel, so fHeight and the pixel
        ' rectangles stay in the same units.
        oldFont = cAPIFunctions.SelectObject(pHDC, hFont)

        '戻す
        cAPIFunctions.CopyRect(lpRect, lpPaintRect)

        Dim lpAutoSizeRect As cAPIFunctions.RECTEx
        ' Two copies are taken: lpRect is overwritten by the measuring call, while lpAutoSizeRect
        ' keeps the box's own size for the actual drawing.
        cAPIFunctions.CopyRect(lpAutoSizeRect, lpPaintRect)

        ' DT_CALCRECT only measures: it keeps lpRect's width, wraps the text with the same flags
        ' used for drawing, and shrinks or grows lpRect's bottom to the height the wrapped text
        ' needs.
        cAPIFunctions.DrawTextExLong(pHDC, _
                                     strText, _
                                     nCharHeight, lpRect, _
                                     cAPIFunctions.DT_CALCRECT Or cAPIFunctions.DT_EDITCONTROL Or cAPIFunctions.DT_WORDBREAK, 0)

        ' Insetting by the edge metrics mirrors an edit control's margins, so a drawn box and an
        ' edited box place text at the same spot.
        cAPIFunctions.InflateRect(lpAutoSizeRect, -nHOffset, -nVOffset)

        Select Case mObj.RectAlignV

            Case mObjectCommon.nAlignV.mm_vUp

            Case mObjectCommon.nAlignV.mm_vDown
                ' The free space is the box height minus the measured text height, and bottom
                ' alignment moves the whole rectangle down by all of it. For example, a 96-pixel
                ' box and 40 pixels of text shift by 56. If the text overflows, the difference is
                ' not positive and the text stays at the top.
                VertOffset = lpAutoSizeRect.intBottom - lpAutoSizeRect.intTop - (lpRect.intBottom - lpRect.intTop)
                If VertOffset > 0 Then
                    cAPIFunctions.OffsetRect(lpAutoSizeRect, 0, VertOffset)
                End If

            Case mObjectCommon.nAlignV.mm_vCenter
                ' Centring moves the rectangle by half the free space. The result is rounded to an
                ' Integer, so 57 / 2 becomes 28 under banker's rounding; overflowing text again
                ' stays top-aligned.
                VertOffset = (lpAutoSizeRect.intBottom - lpAutoSizeRect.intTop - (lpRect.intBottom - lpRect.intTop)) / 2

                If VertOffset > 0 Then
                    cAPIFunctions.OffsetRect(lpAutoSizeRect, 0, VertOffset)
                End If
        End Select

        ' The drawing call must use the same edit-control and word-break flags as the measuring
        ' call, or the line breaks, and so the height used for alignment, would differ.
        nAlignH = nAlignH Or cAPIFunctions.DT_EDITCONTROL Or cAPIFunctions.DT_WORDBREAK

        ' The text is drawn into the shifted rectangle using the horizontal alignment chosen
        ' above.
        nRet = cAPIFunctions.DrawTextExLong(pHDC, _
                                            strText, _
                                            nCharHeight, lpAutoSizeRect, _
                                            nAlignH, 0)


        '元に戻す
        cAPIFunctions.SelectObject(pHDC, oldFont)
        ' The original font is selected back before hFont is deleted, because a GDI object still
        ' selected into a device context is not freed.
        cAPIFunctions.DeleteObject(hFont)

    End Sub

    ''' <summary>
    ''' Recomputes the corner coordinates of an auto-sized shape from the size its text needs.
    ''' Ellipse and Rect are handled; for any other ObjectType, X1–Y2 come back unchanged.
    ''' </summary>
    Public Sub GetReCalculatedX2Y2(ByVal mObj As Object, ByVal tmpPageScale As Single, ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single, ByVal ObjectType As mObjectCommon.EnumObjectSelect, ByVal Xorg As Single, ByVal Yorg As Single)
        Dim TextBoxSize As Size
        Dim FontPoint As Single = mObj.RectFontSize * tmpPageScale

        ' The scaled font size is clamped to at least 2 points so measurement never uses a
        ' vanishing font.
        If FontPoint < 2 Then
            FontPoint = 2
        End If

        Select Case ObjectType

            Case mObjectCommon.EnumObjectSelect.mm_Ellipse
                GetTextBoxSize(mObj, FontPoint, TextBoxSize, mObjectCommon.EnumObjectSelect.mm_Ellipse)
                ' The pixel text-box size is divided by the scale to get back to page units.
                ' GetEllipseFromTextBoxRect then derives the ellipse that encloses a text
                ' rectangle of that size and writes its bounds into mObj.
                mEllipseObject.GetEllipseFromTextBoxRect(TextBoxSize.Width / tmpPageScale, TextBoxSize.Height / tmpPageScale, mObj)

                With mObj
                    ' The corners are read back from mObj after the ellipse update and converted
                    ' to pixels with the same origin-plus-scale mapping DrawYokoText uses.
                    X1 = Xorg + .PX1 * tmpPageScale
                    Y1 = Yorg + .PY1 * tmpPageScale
                    X2 = Xorg + .pX2 * tmpPageScale
                    Y2 = Yorg + .pY2 * tmpPageScale
                End With

            Case mObjectCommon.EnumObjectSelect.mm_Rect
                FontPoint = mObj.RectFontSize * tmpPageScale
                If FontPoint < 2 Then
                    FontPoint = 2
                End If
                GetTextBoxSize(mObj, FontPoint, TextBoxSize, mObjectCommon.EnumObjectSelect.mm_Rect)

                ' For rectangles, X1/Y1 are kept as given and the box simply grows right and down
                ' to the measured text size.
                X2 = X1 + TextBoxSize.Width
                Y2 = Y1 + TextBoxSize.Height

        End Select

    End Sub

    ''' <summary>
    ''' Returns, in pixels, the box size the object's text needs at this page scale, with the font
    ''' size clamped to at least 2 points before measuring.
    ''' </summary>
    Public Function GetAutoSizeTextBox(ByVal objClass As Object, ByVal tmpPageScale As Single, ByVal ObjectType As mObjectCommon.EnumObjectSelect) As Size
        Dim TextBoxSize As Size
        Dim FontPoint As Single = objClass.RectFontSize * tmpPageScale

        If FontPoint < 2 Then
            FontPoint = 2
        End If

        GetTextBoxSize(objClass, FontPoint, TextBoxSize, ObjectType)
        Return TextBoxSize
    End Function

    ''' <summary>
    ''' Measures the text box needed for mObj's text at tmpFontSize points and returns it through
    ''' lpSize. Horizontal text is measured whole. Vertical and rotated text are sized from one
    ''' full-width character cell multiplied by the line count and the longest line.
    ''' </summary>
    Public Sub GetTextBoxSize(ByVal mObj As Object, ByVal tmpFontSize As Single, ByRef lpSize As Size, ByVal cObjType As mObjectCommon.EnumObjectSelect)
        Dim CBold As Integer
        Dim nByteCount As Integer
        Dim hResult As Integer
        Dim InternalLeading As Integer
        Dim aHeight As Integer
        Dim lpSpace As Integer
        Dim nWeight As Integer
        Dim FontName As String
        Dim lpaRect As cAPIFunctions.RECTEx
        Dim CBold2 As Boolean
        Dim gFont As System.Drawing.Font
        Dim fs As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular
        Dim lpBold As Integer
        Dim FlagGDI_ As Boolean = False
        Dim hdc As Integer
        Dim oldFont As Integer
        Dim tmp As Single
        Dim tmp2 As Single

        '1-17-2016
        FlagGDI_ = True

        'テキスト
        FontName = mObj.strText
        Dim textColumns As Integer
        Dim textRowCount As Integer

        Dim lpBuffer As Size
        Dim FontSizeOption As Single
        Dim myFontSize As Single
        Dim FontFaceName As String

        'フォントタイプ
        FontFaceName = mFontName.GetFontNameArray(mObj.RectFontName)

        'ボールド
        CBold2 = mObj.RectFontBold

        ' -1 is passed as the string length to DrawTextEx, so the calls that use it treat the text
        ' as null-terminated.
        lpBold = -1
        If CBold2 Then
            CBold = 700
        Else
            CBold = 400
        End If

        ' Measurements are taken on a Graphics for frmAlbum, so they follow that form's screen
        ' resolution; it is disposed at the end of the method.
        Dim g As Graphics = frmAlbum.CreateGraphics()
        ''フォントとテキストの高さ、幅を決定する

        If Not cObjType = mObjectCommon.EnumObjectSelect.mm_TateTextBox And mObj.Orientation = mYokoTextBoxObject.EnumOrientation.mm_Horizontal Then
            ' This branch measures through GDI: a font is built at the pixel height and selected
            ' into the form's device context, the text rectangle is found with DT_CALCRECT, and
            ' then the context is restored and the font deleted.
            If FlagGDI_ = False Then
                tmpFontSize = tmpFontSize * cPublicVar.CPointToPixelY

                hdc = g.GetHdc

                Dim hFont As Integer = cAPIFunctions.CreateFont(CInt(tmpFontSize), 0, 0, 0, CBold, False, 0, 0, _
                                                              128, cAPIFunctions.OUT_DEFAULT_PRECIS, cAPIFunctions.CLIP_DEFAULT_PRECIS, cAPIFunctions.DEFAULT_QUALITY, _
                                                              0, FontFaceName)
                oldFont = cAPIFunctions.SelectObject(hdc, hFont)

                'フォントバイト数を得る
                nByteCount = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount("あ")
                '画面に表示した場合の、文字数・文字の高さを得る
                hResult = cAPIFunctions.GetTextExtentPoint32(hdc, "あ", nByteCount, lpSize)
                hResult = cAPIFunctions.DrawTextExLong(hdc, "あ", lpBold, lpaRect, cAPIFunctions.DT_CALCRECT, 0)

                '取得したサイズをセットする
                InternalLeading = lpSize.Width
                aHeight = lpSize.Height

                If FontName = String.Empty Then FontName = "あ"
                hResult = cAPIFunctions.DrawTextExLong(hdc, FontName, lpBold, lpaRect, cAPIFunctions.DT_CALCRECT, _
                                                       0)

                'デバイスコンテキストを元へ戻す
                cAPIFunctions.SelectObject(hdc, oldFont)

                cAPIFunctions.DeleteObject(hFont)
                ' Padding is a quarter of one character's height, but never less than 4. For
                ' example, a height of 20 gives 5, and a height of 12 gives 3, which is raised to
                ' 4.
                lpSpace = aHeight \ 4
                If lpSpace < 4 Then lpSpace = 4

                lpSize.Width = lpaRect.intRight - lpaRect.intLeft + lpSpace
                lpSize.Height = lpaRect.intBottom - lpaRect.intTop + lpSpace

                g.ReleaseHdc(hdc)

            Else

                If CBold2 Then
                    fs = fs Or Drawing.FontStyle.Bold
                End If

                ' GDI+ takes the size in points directly. The full-width character gives the cell
                ' height used for padding, and FontName, which holds the box text here, is then
                ' measured whole.
                gFont = New System.Drawing.Font(FontFaceName, tmpFontSize, fs)
                Dim SF As SizeF
                SF = g.MeasureString("あ", gFont)
                InternalLeading = SF.Width
                aHeight = SF.Height

                ' MeasureString keeps the line breaks in the text, so the width and height
                ' returned cover every line; the padding is added to both.
                SF = g.MeasureString(FontName, gFont)
                lpSize.Width = SF.Width
                lpSize.Height = SF.Height
                lpSpace = aHeight \ 4
                If lpSpace < 4 Then lpSpace = 4
                lpSize.Width += lpSpace
                lpSize.Height += lpSpace
            End If

        Else

            ' Vertical and rotated text are not measured as a whole string. Only the cell of one
            ' full-width character is taken, and the box is built from that cell and the line and
            ' character counts.
            If FlagGDI_ = False Then
                tmpFontSize = tmpFontSize * cPublicVar.CPointToPixelY
                hdc = g.GetHdc
                Dim hFont As Integer = cAPIFunctions.CreateFont(CInt(tmpFontSize), 0, 0, 0, CBold, False, 0, 0, _
                                                              128, cAPIFunctions.OUT_DEFAULT_PRECIS, cAPIFunctions.CLIP_DEFAULT_PRECIS, cAPIFunctions.DEFAULT_QUALITY, _
                                                              0, FontFaceName)
                oldFont = cAPIFunctions.SelectObject(hdc, hFont)

                '画面に表示した場合の、文字数・文字の高さを得る
                cAPIFunctions.SetRect(lpaRect, 0, 0, 10, 10)
                hResult = cAPIFunctions.DrawTextExLong(hdc, "あ", lpBold, lpaRect, cAPIFunctions.DT_CALCRECT, 0)

                cAPIFunctions.SelectObject(hdc, oldFont)
                cAPIFunctions.DeleteObject(hFont)

                '取得したサイズをセットする
                InternalLeading = lpaRect.intRight - lpaRect.intLeft
                aHeight = lpaRect.intBottom - lpaRect.intTop
                lpSpace = aHeight \ 4
                If lpSpace < 4 Then lpSpace = 4

                g.ReleaseHdc(hdc)

            Else

                If CBold2 Then
                    fs = fs Or Drawing.FontStyle.Bold
                End If

                gFont = New System.Drawing.Font(FontFaceName, tmpFontSize, fs)
                Dim SF As SizeF
                SF = g.MeasureString("あ", gFont)
                InternalLeading = SF.Width
                aHeight = SF.Height
                lpSpace = aHeight \ 4
                If lpSpace < 4 Then lpSpace = 4
            End If

            'ヨコ方向2007-01-18-thu以前だった
            Dim nHOffset_ As Integer = cAPIFunctions.GetSystemMetrics(SM_CXEDGE)
            Dim nVOffset_ As Integer = cAPIFunctions.GetSystemMetrics(SM_CYEDGE)

            ' The same trim is applied on every path here: the cell width loses the padding and
            ' the cell height loses the edge thickness.
            If cObjType = mObjectCommon.EnumObjectSelect.mm_YokoTextBox Then
                If mObj.Orientation = mYokoTextBoxObject.EnumOrientation.mm_Upward _
                    Or mObj.Orientation = mYokoTextBoxObject.EnumOrientation.mm_Downward Then
                    InternalLeading = InternalLeading - lpSpace
                    aHeight = aHeight - nVOffset_
                Else
                    InternalLeading = InternalLeading - lpSpace
                    aHeight = aHeight - nVOffset_
                End If
            Else
                InternalLeading = InternalLeading - lpSpace
                aHeight = aHeight - nVOffset_
            End If

            '縦方向
            If cObjType = mObjectCommon.EnumObjectSelect.mm_TateTextBox Or mObj.Orientation = mYokoTextBoxObject.EnumOrientation.mm_Vertical Then

                ' In vertical text each line becomes a column. Width is the cell width times the
                ' number of lines, and height is the cell height times the longest line's
                ' character count.
                GetTextMaxColRow(FontName, textColumns, textRowCount, False)

                tmp = InternalLeading * textColumns
                tmp2 = aHeight * textRowCount

                lpSize.Width = CInt(tmp + lpSpace)
                lpSize.Height = CInt(tmp2 + lpSpace)
            Else

                '等幅
                GetTextMaxColRow(FontName, textColumns, textRowCount, True)
                ' Rotated text lays its lines side by side, so width is the cell height per line.
                ' The longest line is counted with GetLenB, since the hankaku flag is True.
                tmp = aHeight * textColumns
                ' Half a cell width, rounded up, is allowed per counted unit. For example, a cell
                ' 15 wide gives Ceiling(7.5) = 8, and a longest line of 6 units gives a height of
                ' 48 before padding.
                tmp2 = Ceiling(InternalLeading / 2) * textRowCount

                lpSize.Width = CInt(tmp + lpSpace)
                lpSize.Height = CInt(tmp2 + lpSpace)
            End If
        End If

        ' gFont exists only if a GDI+ branch built it, hence the Nothing check; the Graphics is
        ' always disposed.
        If gFont IsNot Nothing Then gFont.Dispose()
        g.Dispose()

    End Sub

    ''' <summary>
    ''' Splits the text on CrLf. textCol receives the number of lines and textRow the length of the
    ''' longest line, counted with GetLenB when FlagHankaku is set and by characters otherwise.
    ''' </summary>
    Private Sub GetTextMaxColRow(ByVal strText As String, ByRef textCol As Integer, ByRef textRow As Integer, ByVal FlagHankaku As Boolean)
        Dim nRet As Integer
        Dim RowText As String, MaxByte As Integer

        ' Empty text still yields one line of length 2, so an empty box keeps a usable size.
        If strText = String.Empty Then
            textRow = 2
            textCol = 1

            Exit Sub
        End If

        textCol = 0
        Dim maxRow As Integer = 0
        Do
            ' Each pass cuts off one line up to the next CrLf and updates the maximum. When no
            ' CrLf remains, the rest is the last line. For example, "ab" & vbCrLf & "cde" ends
            ' with textCol = 2 and textRow = 3.
            nRet = strText.IndexOf(vbCrLf)

            If nRet = -1 Then
                If FlagHankaku Then
                    textRow = mYokoTextDrawUpwardDownwardCharacter.GetLenB(strText)
                Else
                    textRow = strText.Length
                End If
                If maxRow < textRow Then maxRow = textRow
                textCol += 1

                Exit Do
            End If

            '取り出し
            RowText = strText.Substring(0, nRet)
            If FlagHankaku Then
                textRow = mYokoTextDrawUpwardDownwardCharacter.GetLenB(RowText)
            Else
                textRow = RowText.Length
            End If

            If maxRow < textRow Then maxRow = textRow

            '残り取り出し
            strText = strText.Substring(nRet + 2)

            '戻す
            textCol += 1

            ' Text ending in CrLf counts one extra line for the empty last line. For example, "ab"
            ' & vbCrLf gives textCol = 2.
            If strText = String.Empty Then
                textCol += 1

                Exit Do
            End If

        Loop Until strText = String.Empty

        ' textRow was overwritten on each pass, so the running maximum is stored as the result.
        textRow = maxRow

    End Sub

    ''' <summary>
    ''' Aligns the text of a plain TextBox vertically by moving the top of its formatting rectangle.
    ''' The control's window handle is passed as a 32-bit integer to the edit-control messages.
    ''' </summary>
    Public Sub YokoTextBoxVerticalAlignment(ByVal strText As String, ByVal myText As TextBox, ByVal vAlignment As mObjectCommon.nAlignV)
        Dim hwndEdit As Integer
        Dim iClient As Integer
        Dim lpRect As cAPIFunctions.RECTEx
        Dim EditHeight As Integer
        Dim nRet As Integer
        Dim clLine As Integer
        Dim CFont As Integer
        Dim gFont As System.Drawing.Font
        Dim g As System.Drawing.Graphics
        Dim myHeight As Single
        Dim gHeight As Single
        Dim gSize As SizeF
        Dim NonClientWidth As Integer
        Dim NonClientHeight As Integer
        Dim clLeft As Integer
        Dim ctTop As Integer
        Dim clRight As Integer
        Dim ctBottom As Integer

        Try

            NonClientWidth = cAPIFunctions.GetSystemMetrics(SM_CXEDGE)
            NonClientHeight = cAPIFunctions.GetSystemMetrics(SM_CYEDGE)

            hwndEdit = myText.Handle.ToInt32
            'クライアント領域の座標
            nRet = cAPIFunctions.GetClientRect(hwndEdit, lpRect)
            ctTop = lpRect.intTop
            clLeft = lpRect.intLeft
            clRight = lpRect.intRight
            ctBottom = lpRect.intBottom


            '=============================================

            Dim lpCl As cAPIFunctions.RECTEx
            ' The formatting rectangle is first reset to the full client area inset by the edge
            ' metrics, so the line count below is taken at the wrapping width the final layout
            ' will use.
            lpCl.intTop = NonClientHeight
            lpCl.intLeft = NonClientWidth
            lpCl.intRight = clRight - NonClientWidth
            lpCl.intBottom = ctBottom + 1
            nRet = cAPIFunctions.SendMessageRectangle(hwndEdit, cAPIFunctions.EM_SETRECT, 0, lpCl)

            '書式設定
            'データセット
            cAlbum1.m_FlagText = True   '2014
            ' cAlbum1.m_FlagText is raised only while the text is assigned, so code reading that
            ' shared flag can tell this programmatic change apart from typing.
            myText.Text = strText
            cAlbum1.m_FlagText = False  '2014

            clLine = cAPIFunctions.SendMessageByRefInt(hwndEdit, cAPIFunctions.EM_GETLINECOUNT, 0, 0)
            ' The edit control's wrapped line count is clamped to at least 1, so empty text is
            ' still aligned like one line.
            If clLine < 1 Then clLine = 1
            'ヨコ方向の時は終了
            Select Case CInt(vAlignment)
                ' Alignment values above 2 leave the rectangle set above and return without
                ' measuring.
                Case Is > 2
                    Exit Sub
            End Select

            'フォント選択
            g = myText.CreateGraphics()


            gFont = New System.Drawing.Font(myText.Font.Name, myText.Font.Size, myText.Font.Style)
            ' The height of one full-width character, multiplied by the line count, stands for the
            ' height of the whole text.
            gSize = System.Windows.Forms.TextRenderer.MeasureText(g, "花", gFont)
            gFont.Dispose()
            g.Dispose()

            myHeight = gSize.Height '
            myHeight = myHeight * clLine

            '縦方向の中央寄せ、上寄せ
            gHeight = ctBottom - myHeight
            '全体の高さ
            If gHeight > 0 Then
                ' Free space is the client height minus the text height. For example, with a
                ' client 100 high, 3 lines of 16 (48) and an edge of 2, the free space is 52:
                ' centring puts the top at 26, and bottom alignment puts it at 50.
                If vAlignment = mObjectCommon.nAlignV.mm_vCenter Then
                    lpCl.intTop = gHeight / 2
                ElseIf vAlignment = mObjectCommon.nAlignV.mm_vUp Then
                    lpCl.intTop = NonClientHeight
                Else
                    '下寄せの時
                    If gHeight - NonClientHeight > 0 Then
                        ' Bottom alignment leaves one edge's thickness below the text; if that
                        ' leaves no room, the top edge margin is used instead.
                        lpCl.intTop = gHeight - NonClientHeight
                    Else
                        lpCl.intTop = NonClientHeight
                    End If
                End If
            Else
                lpCl.intTop = NonClientHeight
            End If

            lpCl.intLeft = NonClientWidth
            lpCl.intRight = clRight - NonClientWidth
            lpCl.intBottom = ctBottom + 1
            ' The bottom is one pixel past the client area so the last line is not cut off.
            ' Refresh makes the control repaint with the new formatting rectangle.
            nRet = cAPIFunctions.SendMessageRectangle(hwndEdit, cAPIFunctions.EM_SETRECT, 0, lpCl)
            myText.Refresh()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Rich text variant: the text is not assigned here, a Latin letter is measured for the line
    ''' height, and a 2-pixel gap is added between lines.
    ''' </summary>
    Public Sub YokoTextBoxVerticalAlignment(ByVal strText As String, ByVal myText As RichTextBoxEx, ByVal vAlignment As mObjectCommon.nAlignV)
        Dim hwndEdit As Integer
        Dim iClient As Integer
        Dim lpRect As cAPIFunctions.RECTEx
        Dim EditHeight As Integer
        Dim nRet As Integer
        Dim clLine As Integer
        Dim CFont As Integer
        Dim gFont As System.Drawing.Font
        Dim g As System.Drawing.Graphics
        Dim myHeight As Single
        Dim gHeight As Single
        Dim gSize As SizeF
        Dim NonClientWidth As Integer
        Dim NonClientHeight As Integer
        Dim clLeft As Integer
        Dim ctTop As Integer
        Dim clRight As Integer
        Dim ctBottom As Integer

        Try

            NonClientWidth = cAPIFunctions.GetSystemMetrics(SM_CXEDGE)
            NonClientHeight = cAPIFunctions.GetSystemMetrics(SM_CYEDGE)

            hwndEdit = myText.Handle.ToInt32
            'クライアント領域の座標
            nRet = cAPIFunctions.GetClientRect(hwndEdit, lpRect)
            ctTop = lpRect.intTop
            clLeft = lpRect.intLeft
            clRight = lpRect.intRight
            ctBottom = lpRect.intBottom


            '=============================================

            Dim EditRectHeight As Integer = myText.ClientRectangle.Height

            Dim lpCl As cAPIFunctions.RECTEx
            lpCl.intTop = NonClientHeight
            lpCl.intLeft = NonClientWidth
            lpCl.intRight = clRight - NonClientWidth
            lpCl.intBottom = ctBottom + 1
            nRet = cAPIFunctions.SendMessageRectangle(hwndEdit, cAPIFunctions.EM_SETRECT, 0, lpCl)

            '書式設定
            'データセット

            clLine = cAPIFunctions.SendMessageByRefInt(hwndEdit, cAPIFunctions.EM_GETLINECOUNT, 0, 0)
            If clLine < 1 Then clLine = 1
            'ヨコ方向の時は終了
            Select Case CInt(vAlignment)
                Case Is > 2
                    Exit Sub
            End Select

            'フォント選択
            g = myText.CreateGraphics()

            gFont = New System.Drawing.Font(myText.Font.Name, myText.Font.Size, myText.Font.Style)
            ' The current font is copied before measuring so the control's own Font object is
            ' never disposed; only the copy is.
            gSize = System.Windows.Forms.TextRenderer.MeasureText(g, "A", gFont)
            gFont.Dispose()
            g.Dispose()

            myHeight = gSize.Height '
            myHeight = myHeight * clLine

            ' Two pixels are added for each gap between lines. For example, 3 lines of 15 pixels
            ' give 45 + 4 = 49.
            Dim DeltaY As Integer = 2 * (clLine - 1)
            myHeight += DeltaY

            '縦方向の中央寄せ、上寄せ
            gHeight = ctBottom - myHeight
            '全体の高さ
            If gHeight > 0 Then
                If vAlignment = mObjectCommon.nAlignV.mm_vCenter Then
                    lpCl.intTop = gHeight / 2
                ElseIf vAlignment = mObjectCommon.nAlignV.mm_vUp Then
                    lpCl.intTop = NonClientHeight
                Else
                    '下寄せの時
                    If gHeight - NonClientHeight > 0 Then
                        lpCl.intTop = gHeight - NonClientHeight
                    Else
                        lpCl.intTop = NonClientHeight
                    End If
                End If
            Else
                lpCl.intTop = NonClientHeight
            End If

            lpCl.intLeft = NonClientWidth
            lpCl.intRight = clRight - NonClientWidth
            lpCl.intBottom = ctBottom + 1
            nRet = cAPIFunctions.SendMessageRectangle(hwndEdit, cAPIFunctions.EM_SETRECT, 0, lpCl)
            ' The new formatting rectangle is sent with the same margins as the first one and then
            ' repainted. Any exception in this method is caught and discarded, leaving the control
            ' as it was at the point of failure.
            myText.Refresh()
        Catch
        End Try
    End Sub

End Module
