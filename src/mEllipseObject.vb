' 楕円オブジェクト：オブジェクト保持配列、文字枠、回転した楕円の描画
Module mEllipseObject

    ''' <summary>
    ''' The array holds two tables, at indices 0 and 1.
    ''' </summary>
    Public colEllipse(1) As Hashtable

    ' 文字枠の角 (0.7·w2, √0.51·h2) が楕円の上に乗る（w2、h2 は半径）
    Private Const TextRateX As Single = 0.7!
    ''' <summary>
    ''' This is √(1 − 0.49) ≈ 0.714, so 0.7² + 0.714² = 1 and the text box corner lands on the
    ''' ellipse. It cannot be a Const because Math.Sqrt is not a constant expression.
    ''' </summary>
    Private ReadOnly TextRateY As Single = CSng(Math.Sqrt(1 - TextRateX * TextRateX))

    ' 回転した楕円の文字枠。1/4・3/4 回転の前後 45°では縦横を入れ替える
    Public Function GetRotatedEllipseTextBoxRect(ByVal objClass As cEllipse) As RectangleF
        With objClass
            Dim W As Single = (.PX2 - .PX1) * TextRateX
            Dim H As Single = (.PY2 - .PY1) * TextRateY
            Dim r As Single = .rotation
            ' A single addition of 2π maps a negative rotation into the 0 to 2π range. Rotations
            ' below −2π stay negative.
            If r < 0 Then r += 2 * Math.PI
            ' For example, r = π/2 (a quarter turn) falls in the first band, so the box's width
            ' and height are swapped.
            If (r >= Math.PI / 4 And r <= 3 * Math.PI / 4) Or (r >= 5 * Math.PI / 4 And r <= 7 * Math.PI / 4) Then
                Dim t As Single = W : W = H : H = t
            End If
            ' The box is centred on the ellipse's centre whether or not it was swapped.
            Return New RectangleF((.PX1 + .PX2) / 2 - W / 2, (.PY1 + .PY2) / 2 - H / 2, W, H)
        End With
    End Function

    ' 幅 pW、高さ pH の文字枠が内接するように楕円 (PX2、PY2) と文字枠 (PL、pt、pW、pH) を決める（PX1、PY1 はそのまま）
    Public Sub GetEllipseFromTextBoxRect(ByVal pW As Single, ByVal pH As Single, ByVal mObj As cEllipse)
        Dim dw As Single = mObjectDraw.retLineWeight(mObj.LineWeightIndex) * cPublicVar.CPointToPixelY / 2
        If dw < 1 Then dw = 1
        ' Dividing by the rates reverses GetRotatedEllipseTextBoxRect. For example, pW = 70 and dw
        ' = 1 give W = 72 / 0.7 ≈ 102.9.
        Dim W As Single = (pW + 2 * dw) / TextRateX
        Dim H As Single = (pH + 2 * dw) / TextRateY
        With mObj
            .PX2 = .PX1 + W
            .PY2 = .PY1 + H
            ' PL and pt centre the unpadded text box inside the ellipse's bounding box.
            .PL = .PX1 + (W - pW) / 2
            .pt = .PY1 + (H - pH) / 2
            .pW = pW
            .pH = pH
        End With
    End Sub

    ' 中心 CenterPT、半径 rd1・rd2 の楕円を angle（ラジアン）回転した点列。点の間隔は長い半径の上で約 3 ピクセル
    Private Function GetRotatedEllipsePoints(ByVal CenterPT As PointF, ByVal rd1 As Single, ByVal rd2 As Single, ByVal angle As Single) As Point()
        ' dd is the angle step in radians. The Max with 1 avoids dividing by zero when both radii
        ' are 0. For example, a radius of 100 gives dd = 0.03 and n = 210.
        Dim dd As Double = 3 / Math.Max(Math.Max(rd1, rd2), 1)
        Dim n As Integer = CInt(Math.Ceiling(2 * Math.PI / dd))
        ' The array has n + 1 points. The last one, at a = 2π, repeats the first, which closes the
        ' outline.
        Dim pts(n) As Point
        Dim sinA As Double = Math.Sin(angle), cosA As Double = Math.Cos(angle)
        For i As Integer = 0 To n
            Dim a As Double = 2 * Math.PI * i / n
            Dim x As Double = rd1 * Math.Cos(a), y As Double = rd2 * Math.Sin(a)
            ' Each point on the unrotated ellipse is rotated by angle about the centre. CInt
            ' rounds it to a whole pixel.
            pts(i) = New Point(CInt(CenterPT.X + x * cosA - y * sinA), CInt(CenterPT.Y + x * sinA + y * cosA))
        Next
        Return pts
    End Function

    ' 現在のペンで輪郭を描く
    Public Sub DrawAPIRotatedEllipse(ByVal pHDC As Integer, ByVal CenterPT As PointF, ByVal rd1 As Single, ByVal rd2 As Single, ByVal angle As Single)
        Dim pts() As Point = GetRotatedEllipsePoints(CenterPT, rd1, rd2, angle)
        ' The first element and the point count are passed so the API reads the whole array.
        mPolygonObject.Polyline(pHDC, pts(0), pts.Length)
    End Sub

    ' 現在のブラシで内側を塗る
    Public Sub FillAPIRotatedEllipsePath(ByVal pHDC As Integer, ByVal CenterPT As PointF, ByVal rd1 As Single, ByVal rd2 As Single, ByVal angle As Single)
        Dim pts() As Point = GetRotatedEllipsePoints(CenterPT, rd1, rd2, angle)
        mPolygonObject.Polygon(pHDC, pts(0), pts.Length)
    End Sub

    ''' <summary>
    ''' The path is built as an axis-aligned ellipse and then rotated about its centre, with the
    ''' angle converted from radians to degrees for Matrix.RotateAt.
    ''' </summary>
    Public Sub CreateGDIPlusEllipsePath(ByVal ObjRegion As Drawing2D.GraphicsPath, ByVal CenterPT As PointF, ByVal rd1 As Single, ByVal rd2 As Single, ByVal angle As Single)
        ObjRegion.AddEllipse(CenterPT.X - rd1, CenterPT.Y - rd2, 2 * rd1, 2 * rd2)
        Using m As New Drawing2D.Matrix
            m.RotateAt(CSng(angle * 180 / Math.PI), CenterPT)
            ObjRegion.Transform(m)
        End Using
    End Sub

    ' ハンドルの移動量 (pX, pY) を angle（ラジアン）回転する
    Public Sub RotateDeltaXY(ByRef pX As Single, ByRef pY As Single, ByVal angle As Single, ByVal tmpHandlePos As mRectObject.EnumRectHandlePos)
        Dim X As Double, Y As Double
        mArrowObject.RotateXY(pX, pY, angle, X, Y)
        pX = CSng(X)
        pY = CSng(Y)
    End Sub

End Module
