' Renders a polygon object's points as a chain of cubic Bezier segments with GDI+, optionally
' filled, and draws arrowheads at the curve's two ends. GDIPlusDrawBezier maps the points to
' device space with Transform. It then either builds one path through MakeBezierPath to stroke and
' fill, or strokes each segment with DrawBezier when there is no fill colour; both paths ask
' GetControlPoints for each segment's four points. GDIPlusDrawBezierArrowHead works from the
' object's own points, picks a direction point near each end, and calls GDIPlusDrawArrowHead once
' per end, which in turn calls GDIPlusDrawBeginArrowHead. Drawing errors are caught and ignored,
' and pens and brushes are disposed in Finally blocks.
Imports System.Drawing.Drawing2D

Module mPolygonBezierGDIPLUS

    ''' <summary>
    ''' Strokes and optionally fills the curve. The point array is overwritten element by element
    ''' with transformed coordinates, so the caller's array holds device coordinates afterwards, and
    ''' calling this twice on the same array would transform the points twice.
    ''' </summary>
    Public Sub GDIPlusDrawBezier(g As Graphics, cObject As cPolygon, MyPen As Pen, mPoint() As mPolygonObject.Vector2f, Xorg As Single, Yorg As Single, tmpPageScale As Single)
        Dim ForeColor As Integer
        Dim SolidBrush1 As SolidBrush = Nothing
        Dim myPath As GraphicsPath
        Dim i As Integer

        ' An upper bound below 1 means fewer than two points, too few for any segment, so nothing
        ' is drawn.
        If cDrawPicture.GetUbound(mPoint, 0) < 1 Then Exit Sub

        Try
            For i = 0 To cDrawPicture.GetUbound(mPoint, 0)
                With mPoint(i)
                    mPoint(i) = Transform(mPoint(i), Xorg, Yorg, tmpPageScale)
                End With
            Next i

            g.SmoothingMode = SmoothingMode.AntiAlias
            ' A retColor result of -1 marks no fill colour; in that case only the outline is
            ' stroked, segment by segment, through DrawBezier.
            ForeColor = retColor(cObject.BackColorIndex)

            If ForeColor <> -1 Then
                SolidBrush1 = Nothing
                SolidBrush1 = GetAlphaBlendSolidBrush(cObject.FlagAlphaBlend, ForeColor, cObject.AlphaBlendPercent)

                ' The path is built open (FlagPathClose False), so the stroked outline has no
                ' straight chord from the last point back to the first; the figure is closed only
                ' afterwards, for the fill. The points passed here are already transformed.
                myPath = MakeBezierPath(mPoint, Xorg, Yorg, tmpPageScale, False, cObject.FlagClosedCurve)
                ' Exiting here still runs the Finally block, so the brush is disposed.
                If myPath Is Nothing Then Exit Sub

                g.DrawPath(MyPen, myPath)
                myPath.CloseFigure()
                ' The fill is painted after the outline, so it lies over the part of the stroke
                ' that falls inside the shape.
                g.FillPath(SolidBrush1, myPath)

                myPath.Dispose()
            Else
                DrawBezier(g, MyPen, mPoint, Xorg, Yorg, tmpPageScale, cObject.FlagClosedCurve)
            End If
        Catch ex As Exception
        Finally
            ' SolidBrush1 stays Nothing on the stroke-only branch, hence the check.
            If SolidBrush1 IsNot Nothing Then SolidBrush1.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Builds one figure from consecutive cubic Bezier segments; each AddBezier in the same figure
    ''' continues from the previous segment's end. GetUBAndm supplies the last segment index and the
    ''' length value that GetControlPoints takes. The caller owns the returned path and must dispose
    ''' it.
    ''' </summary>
    Public Function MakeBezierPath(ByVal mPoint() As mPolygonObject.Vector2f, ByVal Xorg As Single, ByVal Yorg As Single, ByVal tmpPageScale As Single, ByVal FlagPathClose As Boolean, ByVal FlagClosedCurve As Boolean) As GraphicsPath
        Dim Tension As Single = GetTension()
        Dim VectorLength As Integer
        Dim p1 As Vector2f, p2 As Vector2f, p3 As Vector2f, p4 As Vector2f
        Dim myPath As GraphicsPath = Nothing
        myPath = New GraphicsPath
        myPath.StartFigure()

        Dim pt1 As PointF, pt2 As PointF, pt3 As PointF, pt4 As PointF
        Dim i As Integer, StartIndex As Integer

        Call GetUBAndm(FlagClosedCurve, mPoint, StartIndex, VectorLength)

        ' StartIndex is the index of the last segment, so the loop emits StartIndex + 1 segments.
        For i = 0 To StartIndex
            Call GetControlPoints(mPoint, FlagClosedCurve, i, VectorLength, Tension, p1, p2, p3, p4)

            pt1 = New PointF(p1.x, p1.y)
            pt2 = New PointF(p2.x, p2.y)
            pt3 = New PointF(p3.x, p3.y)
            pt4 = New PointF(p4.x, p4.y)
            myPath.AddBezier(pt1, pt2, pt3, pt4)
        Next i
        If FlagPathClose = True Then myPath.CloseFigure()
        MakeBezierPath = myPath
    End Function

    ' Draw a  Curve.
    Private Sub DrawBezier(ByVal g As Graphics, ByVal MyPen As Pen, ByVal mPoint() As mPolygonObject.Vector2f, ByVal Xorg As Single, ByVal Yorg As Single, ByVal tmpPageScale As Single, ByVal FlagClosedCurve As Boolean)
        ' Strokes each segment with its own DrawBezier call, so the pen applies no line join where
        ' segments meet. It works out the segment count itself rather than calling GetUBAndm.
        Dim Tension As Single = GetTension()
        Dim p1 As Vector2f, p2 As Vector2f, p3 As Vector2f, p4 As Vector2f
        Dim pt1 As PointF, pt2 As PointF, pt3 As PointF, pt4 As PointF
        Dim VectorLength As Integer
        Dim StartIndex As Integer
        Dim i As Integer
        ' An open curve of n points gives n - 1 segments: with 4 points the upper bound is 3 and i
        ' runs from 0 to 2. A closed curve gets one more segment, with i running from 0 to 3, and
        ' passes the array length. For an open curve VectorLength stays 0.
        If FlagClosedCurve = False Then
            StartIndex = cDrawPicture.GetUbound(mPoint, 0) - 1
        Else
            StartIndex = cDrawPicture.GetUbound(mPoint, 0)
            VectorLength = mPoint.Length
        End If
        For i = 0 To StartIndex
            Call GetControlPoints(mPoint, FlagClosedCurve, i, VectorLength, Tension, p1, p2, p3, p4)
            pt1.X = p1.x : pt1.Y = p1.y
            pt2.X = p2.x : pt2.Y = p2.y
            pt3.X = p3.x : pt3.Y = p3.y
            pt4.X = p4.x : pt4.Y = p4.y

            g.DrawBezier(MyPen, pt1, pt2, pt3, pt4)
        Next i

    End Sub

    ''' <summary>
    ''' Draws the begin and end arrowheads from the object's own points, scaling them by
    ''' tmpPageScale and offsetting them by Xorg, Yorg. Each end needs a tip and a second point that
    ''' sets the direction.
    ''' </summary>
    Public Sub GDIPlusDrawBezierArrowHead(g As Graphics, cObject As cPolygon, Xorg As Single, Yorg As Single, tmpPageScale As Single, emPenStyle As cPenStyle, emLineWeight As Single)
        Dim X1 As Single, Y1 As Single, X2 As Single, Y2 As Single
        Dim tmpArrowHead As ArrowHead
        Dim tmpColor As Color
        Dim tmpPoint2f As Vector2f
        Dim FlagVerify As Boolean
        FlagVerify = True

        With cObject
            If .NumPoint < 2 Then Exit Sub

            X1 = Xorg + .PX(0) * tmpPageScale
            Y1 = Yorg + .PY(0) * tmpPageScale

            ' With three or more points, the direction comes from GetArrowHeadOnBezierCurve over
            ' the first three points; with exactly two, it is simply the second point, as for a
            ' straight line.
            If .NumPoint >= 3 Then
                tmpPoint2f = GetArrowHeadOnBezierCurve(.Point(0), .Point(1), .Point(2), Xorg, Yorg, tmpPageScale, True)
            Else
                tmpPoint2f = Transform(.Point(1), Xorg, Yorg, tmpPageScale)
            End If

            X2 = tmpPoint2f.x
            Y2 = tmpPoint2f.y
        End With

        With cObject
            tmpColor = cAlbum2.ToColor(retColor(.LineColorIndex))
            tmpArrowHead.tmBeginArrowHeadStyle = .BeginArrowHeadStyle
            tmpArrowHead.tmBeginArrowHeadSize = .BeginArrowHeadSize
            ' Setting the end style to None makes GDIPlusDrawArrowHead draw only the begin head.
            ' Because FlagVerify is True, it also draws the straight shaft from the tip to the
            ' direction point.
            tmpArrowHead.tmEndArrowHeadStyle = EnumArrowHeadStyle.mm_None
            tmpArrowHead.tmEndArrowHeadSize = .EndArrowHeadSize
        End With

        Call GDIPlusDrawArrowHead(g, tmpArrowHead, emLineWeight, tmpColor, emPenStyle, tmpPageScale, X1, Y1, X2, Y2, FlagVerify)

        With cObject
            If .NumPoint < 2 Then Exit Sub
            ' For the end arrowhead the roles swap: X2, Y2 is the last point and the tip, while
            ' X1, Y1 is the direction point, taken from the last three points (flag False) or from
            ' the second-to-last point.
            X2 = Xorg + .PX(.NumPoint - 1) * tmpPageScale
            Y2 = Yorg + .PY(.NumPoint - 1) * tmpPageScale
            If .NumPoint >= 3 Then
                tmpPoint2f = GetArrowHeadOnBezierCurve(.Point(.NumPoint - 3), .Point(.NumPoint - 2), .Point(.NumPoint - 1), Xorg, Yorg, tmpPageScale, False)
            Else
                tmpPoint2f = Transform(.Point(.NumPoint - 2), Xorg, Yorg, tmpPageScale)
            End If
            X1 = tmpPoint2f.x
            Y1 = tmpPoint2f.y
        End With

        With cObject
            tmpColor = cAlbum2.ToColor(retColor(.LineColorIndex))
            ' With the begin style set to None, this second call draws only the end head, along
            ' with whatever shaft its end-style branch draws.
            tmpArrowHead.tmBeginArrowHeadStyle = EnumArrowHeadStyle.mm_None
            tmpArrowHead.tmBeginArrowHeadSize = .BeginArrowHeadSize
            tmpArrowHead.tmEndArrowHeadStyle = .EndArrowHeadStyle
            tmpArrowHead.tmEndArrowHeadSize = .EndArrowHeadSize
        End With

        Call GDIPlusDrawArrowHead(g, tmpArrowHead, emLineWeight, tmpColor, emPenStyle, tmpPageScale, X1, Y1, X2, Y2, FlagVerify)
    End Sub

    ''' <summary>
    ''' Dispatches on the end style, and every handled branch first draws the begin head at X1, Y1.
    ''' An end style outside the four handled ones draws nothing, not even the begin head, and a
    ''' null pen style also draws nothing. The pen and brush are created before Try, so Finally
    ''' disposes them on every exit.
    ''' </summary>
    Private Sub GDIPlusDrawArrowHead(g As Graphics, tmpArrowHead As ArrowHead, emLineWeight As Single, emLineColor As Color, emPenStyle As cPenStyle, tmpPageScale As Single, X1 As Single, Y1 As Single, X2 As Single, Y2 As Single, Optional FlagVerify As Boolean = True)
        Dim tmpPoint(2) As PointF, X3 As Single, Y3 As Single, X4 As Single, Y4 As Single, Length As Single, Radius As Single
        Dim X As Single, Y As Single
        Dim MyPen As Pen
        Dim MyBrush As SolidBrush
        MyPen = New Pen(emLineColor, emLineWeight)
        MyBrush = New SolidBrush(emLineColor)
        Try
            If emPenStyle = cPenStyle.mm_PS_NULL Then Exit Sub

            If tmpArrowHead.tmEndArrowHeadStyle = EnumArrowHeadStyle.mm_None Then
                Call GDIPlusDrawBeginArrowHead(g, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle, tmpPageScale)
                If FlagVerify = True Then g.DrawLine(MyPen, X1, Y1, X2, Y2)

            ElseIf tmpArrowHead.tmEndArrowHeadStyle = EnumArrowHeadStyle.mm_OpenLine Then
                Call GDIPlusDrawBeginArrowHead(g, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle, tmpPageScale)
                g.DrawLine(MyPen, X1, Y1, X2, Y2)

                ' GetEndArrowHead returns each wing as an offset from the tip, with the last
                ' argument picking the wing side; adding X2, Y2 turns the offsets into absolute
                ' points.
                Call GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, X3, Y3, tmpPageScale, False)
                Call GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, X4, Y4, tmpPageScale, True)
                X3 = X2 + X3 : Y3 = Y2 + Y3
                X4 = X2 + X4 : Y4 = Y2 + Y4
                g.DrawLine(MyPen, X2, Y2, X3, Y3)
                g.DrawLine(MyPen, X2, Y2, X4, Y4)

            ElseIf tmpArrowHead.tmEndArrowHeadStyle = EnumArrowHeadStyle.mm_Triangle Then '绘制箭头端点

                Call GDIPlusDrawBeginArrowHead(g, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle, tmpPageScale)

                Call GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, X3, Y3, tmpPageScale, False)
                Call GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, X4, Y4, tmpPageScale, True)
                X3 = X2 + X3 : Y3 = Y2 + Y3
                X4 = X2 + X4 : Y4 = Y2 + Y4
                ' Radius is the wing length times cos 30 degrees, and the shaft is cut that far
                ' short of the tip. Example: wings of length 10 give a Radius of about 8.66, so on
                ' a 100-unit line the shaft ends 91.34 units from X1.
                Radius = CSng(Math.Sqrt((X3 - X2) * (X3 - X2) + (Y3 - Y2) * (Y3 - Y2)))
                Radius = CSng(Radius * Math.Cos(0.5235987755333333))
                Length = CSng(Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1)))

                ' A zero length would divide by zero, so the shaft collapses to the start point
                ' instead.
                If Length <> 0 Then
                    X = X1 + (X2 - X1) * (Length - Radius) / Length
                    Y = Y1 + (Y2 - Y1) * (Length - Radius) / Length
                Else
                    X = X1
                    Y = Y1
                End If

                g.DrawLine(MyPen, X1, Y1, X, Y)

                ' A degenerate triangle is skipped; the shaft has already been drawn by this
                ' point.
                If IsTriangleAreaValid(X3, Y3, X4, Y4, X2, Y2) = False Then Exit Sub
                tmpPoint(0).X = X3 : tmpPoint(0).Y = Y3
                tmpPoint(1).X = X4 : tmpPoint(1).Y = Y4
                tmpPoint(2).X = X2 : tmpPoint(2).Y = Y2
                g.FillPolygon(MyBrush, tmpPoint)

            ElseIf tmpArrowHead.tmEndArrowHeadStyle = EnumArrowHeadStyle.mm_Circle Then
                Call GDIPlusDrawBeginArrowHead(g, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle, tmpPageScale)
                ' The circle's diameter is the end arrowhead length. The shaft stops at the
                ' circle's edge, Radius short of X2, Y2, and the circle is centred on the tip.
                Radius = GetEndArrowHeadLength(tmpArrowHead, emLineWeight, tmpPageScale) / 2
                Length = CSng(Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1)))
                If Length <> 0 Then
                    X = X1 + (X2 - X1) * (Length - Radius) / Length
                    Y = Y1 + (Y2 - Y1) * (Length - Radius) / Length
                Else
                    X = X1
                    Y = Y1
                End If
                g.DrawLine(MyPen, X1, Y1, X, Y)
                g.FillEllipse(MyBrush, New RectangleF(X2 - Radius, Y2 - Radius, 2 * Radius, 2 * Radius))
            End If

        Catch ex As Exception
        Finally
            MyPen.Dispose()
            MyBrush.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Draws only the begin arrowhead at X1, Y1, facing away from X2, Y2, and never draws the
    ''' shaft, which the caller handles. None or any other unhandled style draws nothing.
    ''' </summary>
    Private Sub GDIPlusDrawBeginArrowHead(g As Graphics, tmpArrowHead As ArrowHead, X1 As Single, Y1 As Single, X2 As Single, Y2 As Single, emLineColor As Color, emLineWeight As Single, emPenStyle As cPenStyle, tmpPageScale As Single)
        Dim tmpPoint(2) As PointF, X3 As Single, Y3 As Single, X4 As Single, Y4 As Single, Radius As Single
        Dim MyPen As Pen
        Dim MyBrush As SolidBrush
        MyPen = New Pen(emLineColor, emLineWeight)
        MyBrush = New SolidBrush(emLineColor)
        Try
            If emPenStyle = cPenStyle.mm_PS_NULL Then Exit Sub

            If tmpArrowHead.tmBeginArrowHeadStyle = EnumArrowHeadStyle.mm_OpenLine Then
                Call GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, X3, Y3, tmpPageScale, False)
                Call GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, X4, Y4, tmpPageScale, True)
                ' GetBeginArrowHead offsets are relative to the start point, so X1, Y1 is added to
                ' place both wings.
                X3 = X1 + X3 : Y3 = Y1 + Y3 : X4 = X1 + X4 : Y4 = Y1 + Y4
                g.DrawLine(MyPen, X1, Y1, X3, Y3)
                g.DrawLine(MyPen, X1, Y1, X4, Y4)

            ElseIf tmpArrowHead.tmBeginArrowHeadStyle = EnumArrowHeadStyle.mm_Triangle Then '绘制起始点线段
                Call GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, X3, Y3, tmpPageScale, False)
                Call GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, X4, Y4, tmpPageScale, True)
                X3 = X1 + X3 : Y3 = Y1 + Y3 : X4 = X1 + X4 : Y4 = Y1 + Y4
                ' The tip is at X1, Y1 and the wings are at X3, Y3 and X4, Y4; a zero-area
                ' triangle is not filled.
                If IsTriangleAreaValid(X3, Y3, X4, Y4, X1, Y1) = False Then Exit Sub
                tmpPoint(0).X = X3 : tmpPoint(0).Y = Y3
                tmpPoint(1).X = X4 : tmpPoint(1).Y = Y4
                tmpPoint(2).X = X1 : tmpPoint(2).Y = Y1
                g.FillPolygon(MyBrush, tmpPoint)

            ElseIf tmpArrowHead.tmBeginArrowHeadStyle = EnumArrowHeadStyle.mm_Circle Then
                ' The circle is centred on the start point, with a diameter equal to the begin
                ' arrowhead length. The caller's shaft starts at the circle's centre, so the
                ' circle covers the shaft's first Radius units.
                Radius = GetBeginArrowHeadLength(tmpArrowHead, emLineWeight, tmpPageScale) / 2
                g.FillEllipse(MyBrush, New RectangleF(X1 - Radius, Y1 - Radius, 2 * Radius, 2 * Radius))
            End If

        Catch ex As Exception
        Finally
            MyPen.Dispose()
            MyBrush.Dispose()
        End Try
    End Sub

End Module
