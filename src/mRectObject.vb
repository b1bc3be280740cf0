' Holds shared state for rectangle objects and geometry helpers that work on a cRect's
' PX1/PY1/PX2/PY2 corners and rotation. GetRotatedRectTextBoxRect finds the area the rectangle's
' text occupies: either the measured text size centred in the box, or a box inscribed in the
' ellipse the corners bound, with width and height swapped for near-vertical rotations.
' GetRotatedRectPoint turns the same corners into four device-space points turned about the centre
' by a given angle.
Option Strict Off
Option Explicit On

Module mRectObject

    ' 選択ハンドルの位置
    Public Enum EnumRectHandlePos
        ''' <summary>
        ''' There are eight numbered handles plus inside, trim and rotate positions; mm_None is 0,
        ''' so an unset value reads as no handle.
        ''' </summary>
        mm_None
        mm_No1Handle
        mm_No2Handle
        mm_No3Handle
        mm_No4Handle
        mm_No5Handle
        mm_No6Handle
        mm_No7Handle
        mm_No8Handle
        mm_InRect
        mm_Trim
        mm_RotateHandle
    End Enum

    ''' <summary>
    ''' Both arrays have two slots, indexes 0 and 1.
    ''' </summary>
    Public colRect(1) As Hashtable
    Public RectNum(1) As Integer

    Public RectLeft As Single
    Public RectTop As Single
    Public RectRight As Single
    Public RectBottom As Single
    Public RectRotation As Single
    Public RectHandlePos As EnumRectHandlePos

    'Rectオブジェクトの取得
    Public Function GetRotatedRectTextBoxRect(ByVal objClass As cRect) As RectangleF
        Dim X1 As Single
        Dim Y1 As Single
        Dim X2 As Single
        Dim Y2 As Single
        With objClass
            X1 = .PX1
            Y1 = .PY1
            X2 = .PX2
            Y2 = .PY2
            Dim mSize As Size
            ' With AutoSize, the measured text size is centred on the box centre and rotation is
            ' ignored; a 100 by 40 text in a box centred at (200, 100) gives left 150 and top 80.
            If .AutoSize Then
                GetTextBoxSize(objClass, .RectFontSize, mSize, mObjectCommon.EnumObjectSelect.mm_Rect)
                Return New RectangleF((X1 + X2) / 2 - mSize.Width / 2, (Y1 + Y2) / 2 - mSize.Height / 2, CSng(mSize.Width), CSng(mSize.Height))
            End If
        End With


        Dim W As Single
        W = mObjectDraw.retLineWeight(objClass.LineWeightIndex) * cPublicVar.CPointToPixelY / 2
        If W < 1 Then W = 1

        With objClass
            Dim cx, cy, w2, h2, r As Single
            cx = (X1 + X2) / 2
            cy = (Y1 + Y2) / 2
            w2 = (X2 - X1) / 2
            h2 = (Y2 - Y1) / 2
            Dim ot As Single = 0.7
            Dim t As Double
            ' t works out to arccos(ot), so Sin(t) is about 0.714; the half-sizes 0.7·w2 and
            ' 0.714·h2 satisfy (xx/w2)² + (yy/h2)² = 1, which puts the corners on the ellipse
            ' inscribed in the box.
            t = Math.Atan(-ot / Math.Sqrt(-ot * ot + 1)) + 2 * Math.Atan(1)
            Dim yy As Single = h2 * Math.Sin(t)
            Dim xx As Single = ot * w2
            X1 = cx - xx
            Y1 = cy - yy
            X2 = cx + xx
            Y2 = cy + yy
            Dim W2Out As Single = X2 - X1
            Dim H2Out As Single = Y2 - Y1
            r = .rotation
            ' A negative angle gets 2π added once, so -π/2 becomes 3π/2 and lands in the second
            ' band, where width and height swap about the original centre.
            If r < 0 Then r += 2 * Math.PI
            If (r >= Math.PI / 4 And r <= (3 * Math.PI) / 4) Or _
                (r >= ((5 * Math.PI) / 4) And r <= (7 * Math.PI / 4)) Then
                Return New RectangleF((objClass.PX1 + objClass.PX2) / 2 - H2Out / 2, (objClass.PY1 + objClass.PY2) / 2 - W2Out / 2, H2Out, W2Out)
            Else
                Return New RectangleF(X1, Y1, W2Out, H2Out)
            End If
        End With
    End Function

    ''' <summary>
    ''' PT must hold at least four points; they come back as the top-left, top-right, bottom-right
    ''' and bottom-left corners in device space, each corner's offset from the centre being turned
    ''' by RotateXY through rotation and moved back.
    ''' </summary>
    Public Sub GetRotatedRectPoint(ByVal objClass As cRect, ByVal Xorg As Single, ByVal Yorg As Single, ByVal tmpPageScale As Single, ByVal rotation As Single, ByRef PT() As PointF)
        Dim CenterPos As PointF
        Dim sRect As RectangleF
        Dim x As Single
        Dim y As Single
        With objClass
            Dim X1 As Single = Xorg + .PX1 * tmpPageScale
            Dim y1 As Single = Yorg + .PY1 * tmpPageScale
            Dim x2 As Single = Xorg + .PX2 * tmpPageScale
            Dim y2 As Single = Yorg + .PY2 * tmpPageScale

            CenterPos.X = (X1 + x2) / 2
            CenterPos.Y = (y1 + y2) / 2

            Dim R As Single = rotation
            sRect = New RectangleF(X1, y1, x2 - X1, y2 - y1)
            Dim dx As Single = sRect.Left - CenterPos.X
            Dim dy As Single = sRect.Top - CenterPos.Y
            Call RotateXY(dx, dy, R, x, y)
            PT(0).X = x + CenterPos.X
            PT(0).Y = y + CenterPos.Y

            dx = sRect.Right - CenterPos.X
            dy = sRect.Top - CenterPos.Y
            Call RotateXY(dx, dy, R, x, y)
            PT(1).X = x + CenterPos.X
            PT(1).Y = y + CenterPos.Y

            dx = sRect.Right - CenterPos.X
            dy = sRect.Bottom - CenterPos.Y
            Call RotateXY(dx, dy, R, x, y)
            PT(2).X = x + CenterPos.X
            PT(2).Y = y + CenterPos.Y

            dx = sRect.Left - CenterPos.X
            dy = sRect.Bottom - CenterPos.Y
            Call RotateXY(dx, dy, R, x, y)
            PT(3).X = x + CenterPos.X
            PT(3).Y = y + CenterPos.Y
        End With
    End Sub

End Module
