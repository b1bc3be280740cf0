' Geometry and hit-testing helpers for freehand polygon and polyline shapes, with the shared
' editing state and GDI declarations they use. Curved polylines go through one chain: GetUBAndm
' picks the segment count, GetControlPoints builds four cubic control points per segment, and
' GetX/GetY are sampled from m_start_t toward m_stop_t in steps chosen by Getdt. DrawBezier,
' CalcBoundingBox and the curve branch of PointInPolygon all use this chain, so they sample the
' same curve. The intersection and hit tests start by rejecting on Rect_tl/Rect_br, so
' CalcBoundingBox must have run after the points last changed.
Option Explicit On

Module mPolygonObject
    Public Enum EnumPolyLineType
        mm_LineTypePolyLine = 0
        mm_LineTypeFreeHand = 1
        mm_LineTypeLasso = 2
        mm_None = 3
        mm_LineTypeCurve = 4

    End Enum

    Public Enum EnumPolygonMoveMode
        mm_MoveAllPoint = 0
        mm_MoveOnePoint = 1
        mm_MoveNone = 2
    End Enum

    Public Enum EnumFreeFormType
        mm_Polygon = 0
        mm_PolyLine = 1
    End Enum

    Public colPolygon(1) As Collections.Hashtable
    ''' <summary>
    ''' Chooses the line kind for the shape being drawn; mm_LineTypeCurve makes CalcBoundingBox and
    ''' PointInPolygon sample the curve rather than use the straight edges.
    ''' </summary>
    Public m_FlagPolyLineType As EnumPolyLineType 'LineTypeCurve追加あり

    Public PolygonNum(1) As Integer

    ''' <summary>
    ''' PointInPolygon reads this; in mm_MoveOnePoint mode a point near a polyline vertex returns
    ''' False before the edge band is tested.
    ''' </summary>
    Public m_PolygonMove As EnumPolygonMoveMode

    Public m_PolygonIndex As Integer = -1
    Public m_AddPolygonPoint As Vector2f
    Public m_PolygonPoint() As Vector2f
    Public m_DrawingPolygonNum As Integer

    ''' <summary>
    ''' The Point argument is ByRef, so the caller passes the first element of a Point array and the
    ''' API reads nCount consecutive points starting there.
    ''' </summary>
    Public Declare Function Polygon Lib "gdi32" (ByVal hdc As Integer, ByRef lpPoint As System.Drawing.Point, ByVal nCount As Integer) As Integer
    Public Declare Function Polyline Lib "gdi32" (ByVal hDC As Integer, ByRef Points As System.Drawing.Point, ByVal PointNum As Integer) As Integer

    Public Declare Function SetPolyFillMode Lib "gdi32" (ByVal hdc As Integer, ByVal nPolyFillMode As Integer) As Integer
    Public Declare Function GetPixel Lib "gdi32" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer) As Integer
    Public Declare Function SetPixel Lib "gdi32" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal crColor As Integer) As Integer

    Public Structure Vector2f
        Dim x As Single, y As Single
    End Structure

    ''' <summary>
    ''' Rotates (X, Y) about the centre of the shape's bounding box and returns the result through
    ''' X1/Y1. When rotation is zero or PolygonPermitRotation refuses the shape, the point comes
    ''' back unchanged. The centre comes from Rect_tlX/Rect_brX and Rect_tlY/Rect_brY, so the box
    ''' must be current. Example: a box from (0,0) to (10,10) gives centre (5,5); the point is
    ''' shifted by (-5,-5), rotated by mArrowObject.RotateXY, then shifted back.
    ''' </summary>
    Public Sub GetPolygonRotatedXY(ByVal X As Single, ByVal Y As Single, ByRef X1 As Single, ByRef Y1 As Single, objClass As cPolygon, ByVal rotation As Single)
        Dim DX As Single, DY As Single, CX As Single, CY As Single
        Dim DX1 As Single, DY1 As Single
        If Not PolygonPermitRotation(objClass) Or rotation = 0 Then
            X1 = X
            Y1 = Y
            Exit Sub
        End If
        DX = (objClass.Rect_brX + objClass.Rect_tlX) / 2
        DY = (objClass.Rect_brY + objClass.Rect_tlY) / 2
        CX = X - DX
        CY = Y - DY
        Call mArrowObject.RotateXY(CX, CY, rotation, DX1, DY1)
        X1 = DX1 + DX
        Y1 = DY1 + DY
    End Sub

    ''' <summary>
    ''' Closed polygons can always rotate. Polylines can rotate only when they are plain
    ''' straight-segment polylines, so freehand, lasso, curve and none types return False.
    ''' </summary>
    Public Function PolygonPermitRotation(ByVal poly As cPolygon) As Boolean
        If poly.FreeFormType = EnumFreeFormType.mm_Polygon Then
            PolygonPermitRotation = True
        ElseIf poly.PolyLineType = EnumPolyLineType.mm_LineTypePolyLine Then
            PolygonPermitRotation = True
        Else
            PolygonPermitRotation = False
        End If
    End Function

    ''' <summary>
    ''' With the default 0.5, GetTension returns 0.5 / 0.5 * 0.175 = 0.175. That is the fraction of
    ''' the neighbour-to-neighbour vector GetControlPoints uses to place the inner control points.
    ''' </summary>
    Private m_Tension As Single = 0.5F
    Public Function GetTension() As Single
        Return CSng(m_Tension / 0.5 * 0.175)
    End Function
    ''' <summary>
    ''' Step size for the curve parameter t, chosen from the straight distance between a segment's
    ''' first and last control points. Up to 500 units gives 0.01 (about 100 samples), up to 1000
    ''' gives 0.001, and anything longer gives 0.0001, so longer segments are sampled more finely.
    ''' </summary>
    Public Function Getdt(ByVal p1 As Vector2f, ByVal p2 As Vector2f) As Single
        Dim dist As Single = CSng(Math.Sqrt((p1.x - p2.x) * (p1.x - p2.x) + (p1.y - p2.y) * (p1.y - p2.y)))
        If dist <= 500 Then
            Return 0.01F
        ElseIf dist <= 1000 Then
            Return 0.001F
        Else
            Return 0.0001F
        End If
    End Function

    ''' <summary>
    ''' Maps a page point to device coordinates: scale, then offset by the origin. Example: pt
    ''' (10,20), origin (100,50), scale 2 gives (120,90).
    ''' </summary>
    Public Function Transform(ByVal pt As Vector2f, ByVal Xorg As Single, ByVal Yorg As Single, ByVal tmpPageScale As Single) As Vector2f
        Dim DX As Single, DY As Single
        DX = Xorg + pt.x * tmpPageScale
        DY = Yorg + pt.y * tmpPageScale
        Transform.x = DX
        Transform.y = DY
    End Function

    ''' <summary>
    ''' Parameter range shared by every curve sampler in this module; the loops start at m_start_t
    ''' and stop before t reaches m_stop_t.
    ''' </summary>
    Public m_start_t As Single = 0, m_stop_t As Single = 1

    ''' <summary>
    ''' Draws a cubic curve through the given points, one segment per pair of neighbouring points,
    ''' plus a wrap-around segment when FlagClosedCurve is set. The array is passed by reference
    ''' under the hood, so transforming its elements below also changes the caller's array. Any
    ''' exception stops drawing without being reported.
    ''' </summary>
    Public Sub DrawBezier(ByVal pHDC As Integer, ByVal emPenStyle As mObjectCommon.cPenStyle, ByVal mPoint() As Vector2f, ByVal Xorg As Single, ByVal Yorg As Single, ByVal tmpPageScale As Single, ByVal FlagClosedCurve As Boolean)

        ' Fewer than two points (an upper bound below 1) gives no segment to draw.
        If cDrawPicture.GetUbound(mPoint, 0) < 1 Then
            Exit Sub
        End If

        Dim i As Integer, UB As Integer, m As Integer
        Dim A As Single, p1 As Vector2f, p2 As Vector2f, p3 As Vector2f, p4 As Vector2f

        A = GetTension()

        ' Sets UB to the last segment index and, for closed curves, m to the point count used for
        ' wrap-around indexing.
        Call GetUBAndm(FlagClosedCurve, mPoint, UB, m)
        Try

            ' Points are moved to device space before the control points are built, so tension is
            ' applied in device units.
            For i = 0 To cDrawPicture.GetUbound(mPoint, 0)
                mPoint(i) = Transform(mPoint(i), Xorg, Yorg, tmpPageScale)
            Next

            For i = 0 To UB
                GetControlPoints(mPoint, FlagClosedCurve, i, m, A, p1, p2, p3, p4)
                DrawCurve(pHDC, emPenStyle, p1, p2, p3, p4)
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Example with 4 points: an open curve gets UB = 2 (three segments, 0-1, 1-2, 2-3). A closed
    ''' curve gets UB = 3 and m = 4, and the fourth segment runs from point 3 back to point 0. For
    ''' open curves m is left as passed in, since GetControlPoints only reads it on the closed path.
    ''' </summary>
    Public Sub GetUBAndm(ByVal FlagClosedCurve As Boolean, ByVal mPoint() As Vector2f, ByRef UB As Integer, ByRef m As Integer)
        If FlagClosedCurve = False Then
            UB = cDrawPicture.GetUbound(mPoint, 0) - 1
        Else
            UB = cDrawPicture.GetUbound(mPoint, 0)
            m = mPoint.Length
        End If
    End Sub

    ''' <summary>
    ''' Builds the cubic control points for segment i. p1 and p4 are the segment's end points. p2 =
    ''' p1 + A*(next - previous) and p3 = p4 - A*(point after next - p1), so the tangent at each end
    ''' follows its neighbours. Example, open curve through (0,0),(10,0),(20,10) with A = 0.175 and
    ''' i = 0: p0 = (0,0), p4 = (10,0), p5 = (20,10), p2 = (1.75,0), p3 = (6.5,-1.75).
    ''' </summary>
    Public Sub GetControlPoints(ByVal point() As Vector2f, _
        ByVal FlagClosedCurve As Boolean, _
        ByVal i As Integer, _
        ByVal m As Integer, _
        ByVal A As Single, _
        ByRef p1 As Vector2f, _
        ByRef p2 As Vector2f, _
        ByRef p3 As Vector2f, _
        ByRef p4 As Vector2f)
        Dim p0 As Vector2f
        Dim v0 As Vector2f
        Dim v1 As Vector2f
        Dim p5 As Vector2f
        ' On open curves the neighbours are clamped at the array ends, so the first and last
        ' segments reuse their own end points as the outer neighbours.
        If FlagClosedCurve = False Then
            p0 = point(Math.Max(i - 1, 0))
            p1 = point(i)
            p4 = point(i + 1)
            p5 = point(Math.Min(i + 2, cDrawPicture.GetUbound(point, 0)))
        Else
            ' Adding m before Mod keeps the index non-negative when i = 0, so the previous point
            ' becomes the last point.
            p0 = point((i - 1 + m) Mod m)
            p1 = point(i)
            p4 = point((i + 1) Mod m)
            p5 = point((i + 2) Mod m)
        End If
        v0.x = p4.x - p0.x
        v0.y = p4.y - p0.y
        p2.x = p1.x + A * v0.x
        p2.y = p1.y + A * v0.y
        ' v1 starts as a copy of p1, so the subtractions give p5 - p1.
        v1 = p1
        v1.x = p5.x - v1.x
        v1.y = p5.y - v1.y
        p3.x = p4.x - A * v1.x
        p3.y = p4.y - A * v1.y
    End Sub


    ''' <summary>
    ''' Traces one cubic segment as a run of short straight lines. The pen moves to the t =
    ''' m_start_t point and then draws to each later sample while t stays below m_stop_t. Any
    ''' exception ends the segment silently.
    ''' </summary>
    Private Sub DrawCurve(ByVal pHDC As Integer, ByVal emPenStyle As mObjectCommon.cPenStyle, ByVal pt0 As Vector2f, ByVal pt1 As Vector2f, ByVal pt2 As Vector2f, ByVal pt3 As Vector2f)
        Dim t As Single, x As Single, y As Single, Dim1 As System.Drawing.Point, dt As Single

        ' The step depends on the segment's span (see Getdt), so the number of line pieces grows
        ' with segment length.
        dt = Getdt(pt0, pt3)
        Try
            t = m_start_t
            x = GetX(t, pt0.x, pt1.x, pt2.x, pt3.x)
            y = GetY(t, pt0.y, pt1.y, pt2.y, pt3.y)
            cAPIFunctions.MoveToEx(pHDC, CInt(x), CInt(y), Dim1)

            t += dt
            ' Accumulating dt in Single means the last sample falls just below m_stop_t rather
            ' than exactly on it.
            While t < m_stop_t
                x = GetX(t, pt0.x, pt1.x, pt2.x, pt3.x)
                y = GetY(t, pt0.y, pt1.y, pt2.y, pt3.y)
                cAPIFunctions.LineTo(pHDC, CInt(x), CInt(y))
                t += dt
            End While
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Cubic Bernstein form: at t = 0 it returns x0 and at t = 1 it returns x3, while x1 and x2
    ''' pull the curve without being passed through. GetY is the same formula for y.
    ''' </summary>
    Public Function GetX(ByVal t As Single, ByVal x0 As Single, ByVal x1 As Single, ByVal x2 As Single, ByVal x3 As Single) As Single
        GetX = CSng(x0 * ((1 - t) ^ 3) + x1 * 3 * t * ((1 - t) ^ 2) + x2 * 3 * t ^ 2 * (1 - t) + x3 * t ^ 3)
    End Function

    Public Function GetY(ByVal t As Single, ByVal y0 As Single, ByVal y1 As Single, ByVal y2 As Single, ByVal y3 As Single) As Single
        GetY = CSng(y0 * ((1 - t) ^ 3) + y1 * 3 * t * ((1 - t) ^ 2) + y2 * 3 * t ^ 2 * (1 - t) + y3 * t ^ 3)
    End Function

    Public Function VecAdd(ByVal v1 As Vector2f, ByVal v2 As Vector2f) As Vector2f
        VecAdd.x = v1.x + v2.x
        VecAdd.y = v1.y + v2.y
    End Function

    Public Function VecSub(ByVal v1 As Vector2f, ByVal v2 As Vector2f) As Vector2f
        VecSub.x = v1.x - v2.x
        VecSub.y = v1.y - v2.y
    End Function

    Public Function VecDot(ByVal v1 As Vector2f, ByVal v2 As Vector2f) As Single
        VecDot = v1.x * v2.x + v1.y * v2.y
    End Function

    ''' <summary>
    ''' The sign shows which way v2 turns from v1, and zero means they are parallel.
    ''' CrossLineSegment and PointInPolygon use it for side tests.
    ''' </summary>
    Public Function VecCross(ByVal v1 As Vector2f, ByVal v2 As Vector2f) As Single
        VecCross = v1.x * v2.y - v1.y * v2.x
    End Function

    Public Function VecDist(ByVal v1 As Vector2f, ByVal v2 As Vector2f) As Single
        VecDist = CSng(Math.Sqrt(((v1.x - v2.x) ^ 2) + ((v1.y - v2.y) ^ 2)))
    End Function

    ''' <summary>
    ''' Returns the angle of (x, y) in radians within -π to π. When |x| is above 0.001 it uses
    ''' Atan(y/x) and adds π for negative x. Example: y = 1, x = -1 gives -π/4 + π = 3π/4. When x is
    ''' that close to zero it returns ±π/2 by the sign of y, and 0 when y is also 0.
    ''' </summary>
    Public Function Atan2(ByVal y As Double, ByVal x As Double) As Double
        If Math.Abs(x) > 0.001 Then
            Atan2 = Math.Atan(y / x)
            If x < 0 Then
                Atan2 = Atan2 + Math.PI
            End If
            ' Example: y = -1, x = -1 gives π/4 + π = 5π/4, which is brought back to -3π/4.
            If Atan2 > Math.PI Then
                Atan2 = Atan2 - 2 * Math.PI
            End If
        Else
            If y > 0 Then
                Atan2 = Math.PI / 2
            End If
            If y < 0 Then
                Atan2 = -Math.PI / 2
            End If
        End If
    End Function


    ''' <summary>
    ''' 重心の計算
    ''' </summary>
    ''' <param name="poly"></param>
    ''' <remarks></remarks>
    Public Sub CalcCenter(ByVal poly As cPolygon)
        ' The result is the plain average of the vertices, with each term divided by NumPoint as
        ' it is added. It is not an area centroid. No points, or a Nothing argument, leaves Center
        ' unchanged.
        Dim i As Integer
        Dim ptCenter As Vector2f

        If poly Is Nothing Then
            Exit Sub
        End If

        With poly
            If .NumPoint = 0 Then
                Exit Sub
            End If
            For i = 0 To .NumPoint - 1
                ptCenter.x += .PX(i) / .NumPoint
                ptCenter.y += .PY(i) / .NumPoint
            Next
            .Center = ptCenter

        End With

    End Sub

    ''' <summary>
    ''' 正方領域の計算
    ''' </summary>
    ''' <param name="poly"></param>
    ''' <remarks></remarks>
    Public Sub CalcBoundingBox(ByVal poly As cPolygon)

        Dim i As Integer
        Dim ptStart As Vector2f
        Dim ptEnd As Vector2f

        Dim tension As Single
        Dim Index As Integer
        Dim b0 As Vector2f, b1 As Vector2f, b2 As Vector2f, b3 As Vector2f
        Dim t As Single
        Dim m As Integer
        Dim x As Single, y As Single

        If poly Is Nothing Then
            Exit Sub
        End If

        ' For curved polylines the box is taken over sampled curve points, since a curve can bulge
        ' past its vertices. Every other shape uses the vertex extremes.
        If poly.FreeFormType = EnumFreeFormType.mm_PolyLine And poly.PolyLineType = EnumPolyLineType.mm_LineTypeCurve Then
            '曲線の場合

            tension = GetTension()

            ' The start values are far outside any normal coordinate range, so the first sample
            ' replaces all four.
            ptStart.x = 99999
            ptStart.y = 99999
            ptEnd.x = -99999
            ptEnd.y = -99999


            Dim point() As Vector2f
            With poly
                ' The points are copied into a plain array because GetUBAndm and GetControlPoints
                ' work on Vector2f arrays.
                ReDim point(.NumPoint - 1)
                For i = 0 To .NumPoint - 1
                    point(i) = .Point(i)
                Next

                Call GetUBAndm(poly.FlagClosedCurve, point, Index, m)

                ' Each segment is sampled exactly as DrawCurve draws it (same control points, same
                ' step and t range), so the box matches the drawn curve up to the last sample
                ' before m_stop_t.
                For i = 0 To Index
                    GetControlPoints(point, poly.FlagClosedCurve, i, m, tension, b0, b1, b2, b3)

                    t = m_start_t
                    x = GetX(t, b0.x, b1.x, b2.x, b3.x)
                    y = GetY(t, b0.y, b1.y, b2.y, b3.y)

                    If ptStart.x > x Then
                        ptStart.x = x
                    End If
                    If ptStart.y > y Then
                        ptStart.y = y
                    End If
                    If ptEnd.x < x Then
                        ptEnd.x = x
                    End If
                    If ptEnd.y < y Then
                        ptEnd.y = y
                    End If


                    Dim dt As Single = Getdt(b0, b3)

                    t += dt
                    While t < m_stop_t
                        x = GetX(t, b0.x, b1.x, b2.x, b3.x)
                        y = GetY(t, b0.y, b1.y, b2.y, b3.y)
                        If ptStart.x > x Then
                            ptStart.x = x
                        End If
                        If ptStart.y > y Then
                            ptStart.y = y
                        End If
                        If ptEnd.x < x Then
                            ptEnd.x = x
                        End If
                        If ptEnd.y < y Then
                            ptEnd.y = y
                        End If
                        t += dt
                    End While

                Next

                .Rect_tl = ptStart
                .Rect_br = ptEnd
            End With


        Else

            ' An empty shape returns early and keeps its previous Rect_tl/Rect_br.
            With poly
                If .NumPoint = 0 Then
                    Exit Sub
                End If

                ptStart.x = 99999
                ptStart.y = 99999
                ptEnd.x = -99999
                ptEnd.y = -99999

                For i = 0 To .NumPoint - 1
                    If ptStart.x > .Point(i).x Then
                        ptStart.x = .Point(i).x
                    End If
                    If ptStart.y > .Point(i).y Then
                        ptStart.y = .Point(i).y
                    End If
                    If ptEnd.x < .Point(i).x Then
                        ptEnd.x = .Point(i).x
                    End If
                    If ptEnd.y < .Point(i).y Then
                        ptEnd.y = .Point(i).y
                    End If
                Next

                .Rect_tl = ptStart
                .Rect_br = ptEnd

            End With

        End If

    End Sub

    ''' <summary>
    ''' 頂点追加判定
    ''' </summary>
    ''' <param name="poly"></param>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CanAddPolygonVertex(ByVal poly As cPolygon, ByVal x As Single, ByVal y As Single) As Boolean
        ' Returns False when there is no shape, or when the new point lies within 1 unit of the
        ' current last vertex, so near-duplicate clicks are dropped. The check starts once the
        ' shape has two or more points, because n > 0 needs NumPoint of at least 2.
        Dim n As Integer
        Dim pt As Vector2f
        If poly Is Nothing Then
            Exit Function
        End If
        n = poly.NumPoint - 1
        pt.x = x
        pt.y = y
        If n > 0 AndAlso VecDist(poly.Point(n), pt) <= 1 Then
            Exit Function
        End If
        Return True
    End Function

    ''' <summary>
    ''' ポリゴン交差判定
    ''' </summary>
    ''' <param name="poly1"></param>
    ''' <param name="poly2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IntersectPolygonToPolygon(ByVal poly1 As cPolygon, ByVal poly2 As cPolygon) As Boolean

        Dim p1 As Integer, p2 As Integer

        ' Shapes with fewer than three points return False before any test, so a two-point
        ' polyline never reports an intersection here.
        If poly1.NumPoint < 3 Then
            Exit Function
        End If

        If poly2.NumPoint < 3 Then
            Exit Function
        End If

        ' Cheap reject using each shape's cached bounding box; boxes that do not overlap on x or
        ' on y cannot intersect.
        If poly2.Rect_br.x < poly1.Rect_tl.x Or poly1.Rect_br.x < poly2.Rect_tl.x Then
            Exit Function
        End If
        If poly2.Rect_br.y < poly1.Rect_tl.y Or poly1.Rect_br.y < poly2.Rect_tl.y Then
            Exit Function
        End If

        ' Every edge pair is tested, and Mod joins the last point back to the first except on
        ' open lines.
        For p1 = 0 To poly1.NumPoint - 1
            If p1 = poly1.NumPoint - 1 AndAlso IsOpenLine(poly1) Then Exit For
            For p2 = 0 To poly2.NumPoint - 1
                If p2 = poly2.NumPoint - 1 AndAlso IsOpenLine(poly2) Then Exit For
                If CrossLineSegment(poly1.Point(p1), _
                    poly1.Point((p1 + 1) Mod poly1.NumPoint), _
                    poly2.Point(p2), _
                    poly2.Point((p2 + 1) Mod poly2.NumPoint) _
                    ) Then
                    Return True
                End If
            Next
        Next

        ' No edges cross, but one shape may still lie wholly inside a closed polygon. A single
        ' vertex inside is enough, and this is only tested against closed polygons, since
        ' polylines have no interior here.
        If poly2.FreeFormType = EnumFreeFormType.mm_Polygon Then
            For p1 = 0 To poly1.NumPoint - 1
                If PointInPolygon(poly1.Point(p1), poly2) Then
                    Return True
                End If
            Next
        End If

        If poly1.FreeFormType = EnumFreeFormType.mm_Polygon Then
            For p1 = 0 To poly2.NumPoint - 1
                If PointInPolygon(poly2.Point(p1), poly1) Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' 四角領域交差判定
    ''' </summary>
    ''' <param name="poly1"></param>
    ''' <param name="poly2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IntersectRectToPolygon(ByVal poly1 As cAPIFunctions.RECTEx, ByVal poly2 As cPolygon) As Boolean

        ' Tests a rectangle against a shape in three stages: rectangle edges against shape edges,
        ' rectangle corners inside a closed polygon, then shape vertices inside the rectangle. The
        ' last stage catches a shape lying wholly inside the rectangle.
        Dim i As Integer, j As Integer
        Dim ptRect(3) As Vector2f

        If poly2.NumPoint < 3 Then
            Exit Function
        End If

        If poly2.Rect_br.x < poly1.intLeft Or poly1.intRight < poly2.Rect_tl.x Then
            Exit Function
        End If

        If poly2.Rect_br.y < poly1.intTop Or poly1.intBottom < poly2.Rect_tl.y Then
            Exit Function
        End If

        ' Corners go around the rectangle in order, so i and (i + 1) Mod 4 always name one side,
        ' including the closing side from corner 3 back to 0.
        ptRect(0).x = poly1.intLeft : ptRect(0).y = poly1.intTop
        ptRect(1).x = poly1.intRight : ptRect(1).y = poly1.intTop
        ptRect(2).x = poly1.intRight : ptRect(2).y = poly1.intBottom
        ptRect(3).x = poly1.intLeft : ptRect(3).y = poly1.intBottom

        '四角の辺とポリゴン内の交点を判定
        For i = 0 To 3
            For j = 0 To poly2.NumPoint - 1
                If j = poly2.NumPoint - 1 AndAlso IsOpenLine(poly2) Then Exit For
                If CrossLineSegment(ptRect(i), _
                    ptRect(((i + 1) Mod 4)), _
                    poly2.Point(j), _
                    poly2.Point(((j + 1) Mod poly2.NumPoint)) _
                    ) Then
                    Return True
                End If
            Next
        Next

        If poly2.FreeFormType = EnumFreeFormType.mm_Polygon Then
            For i = 0 To 3
                If PointInPolygon(ptRect(i), poly2) Then
                    Return True
                End If
            Next
        End If

        ' Vertices are rounded with CInt before the PtInRect test, so a vertex within half a unit
        ' outside the edge can count as inside.
        For i = 0 To poly2.NumPoint - 1
            If cAPIFunctions.PtInRect(poly1, CInt(poly2.PX(i)), CInt(poly2.PY(i))) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' ポリゴン内点判定
    ''' </summary>
    ''' <param name="ppt"></param>
    ''' <param name="poly"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PointInPolygon(ByVal ppt As Vector2f, ByVal poly As cPolygon) As Boolean
        ' Hit test for a point against a shape, with a separate method for each kind. Closed
        ' polygons use a winding-angle sum. Unfilled polylines test narrow bands along each
        ' straight or sampled-curve segment. Filled straight polylines treat their vertices as a
        ' polygon. Filled curves test a GraphicsPath region.
        Dim p2(3) As Point
        Dim p1 As Integer
        Dim v1 As Vector2f, v2 As Vector2f
        Dim angle As Single
        Dim T1 As Single, t2 As Single
        Dim rectHandleBR As cAPIFunctions.RECTEx
        Dim bc As Integer
        Dim flgAns As Boolean
        Dim p3 As Point
        Dim rot As Double

        ' bc is the shape's fill colour; -1 selects the unfilled polyline branches below.
        bc = mObjectDraw.retColor(poly.BackColorIndex)

        ' Quick reject with a 5-unit margin around the bounding box. An axis is checked only when
        ' the box has width or height on it, so a box collapsed on one axis skips that axis.
        If poly.Rect_tl.x <> poly.Rect_brX Then
            If ppt.x < poly.Rect_tl.x - 5 Then
                Return False
            End If
            If ppt.x > poly.Rect_br.x + 5 Then
                Return False
            End If
        End If
        If poly.Rect_tl.y <> poly.Rect_br.y Then
            If ppt.y < poly.Rect_tl.y - 5 Then
                Return False
            End If
            If ppt.y > poly.Rect_br.y + 5 Then
                Return False
            End If
        End If

        p3.X = CInt(ppt.x) : p3.Y = CInt(ppt.y)

        With poly
            If .FreeFormType = EnumFreeFormType.mm_Polygon Then
                '//// NumPoint 回繰り返す ////
                '確実に閉じたポリゴンであること
                If .NumPoint < 3 Then
                    Exit Function
                End If

                ' Sums the signed angle each edge subtends at the point. A point inside gives a
                ' total near ±2π and a point outside gives about 0, so the 0.1 threshold separates
                ' them.
                v1 = VecSub(.Point(0), ppt)
                For p1 = 0 To .NumPoint - 1

                    '辺のベクトルを求める
                    v2 = VecSub(.Point((p1 + 1) Mod .NumPoint), ppt)
                    '２辺の外積・内積を計算する
                    T1 = VecCross(v1, v2)
                    t2 = VecDot(v1, v2)

                    'さらに，点Pが直線上にあれば内部とみなす
                    If T1 = 0 And t2 <= 0 Then
                        Return True
                    End If

                    angle += CSng(Atan2(VecCross(v1, v2), VecDot(v1, v2)))

                    v1 = v2
                Next
                If Math.Abs(angle) > 0.1 Then
                    Return True
                End If
            Else
                ' Straight polylines (every type except curve) are handled here, and need at least
                ' two points to form a segment.
                If .PolyLineType <> EnumPolyLineType.mm_LineTypeCurve Then
                    If .NumPoint < 2 Then
                        Exit Function
                    End If

                    If bc = -1 Then
                        '塗りつぶしのない場合


                        For p1 = 0 To .NumPoint - 2
                            ' The arrays are rebuilt for each segment and only the two entries for
                            ' the current segment are filled.
                            Dim x() As Single, y() As Single
                            With poly
                                ReDim x(.NumPoint - 1)
                                ReDim y(.NumPoint - 1)
                                x(p1) = .Point(p1).x
                                y(p1) = .Point(p1).y
                                y(p1 + 1) = .Point(p1 + 1).y
                                x(p1 + 1) = .Point(p1 + 1).x
                            End With

                            ' In single-point move mode, a point inside the 10 by 10 box around
                            ' either end of the segment returns False at once, before the band
                            ' test.
                            If m_PolygonMove = EnumPolygonMoveMode.mm_MoveOnePoint Then
                                cAPIFunctions.SetRect(rectHandleBR, CInt(x(p1) - 5), CInt(y(p1) - 5), CInt(x(p1) + 5), CInt(y(p1) + 5))
                                If cAPIFunctions.PtInRect(rectHandleBR, CInt(p3.X), CInt(p3.Y)) Then
                                    Return False
                                End If
                                cAPIFunctions.SetRect(rectHandleBR, CInt(x(p1 + 1) - 5), CInt(y(p1 + 1) - 5), CInt(x(p1 + 1) + 5), CInt(y(p1 + 1) + 5))
                                If cAPIFunctions.PtInRect(rectHandleBR, CInt(p3.X), CInt(p3.Y)) Then
                                    Return False
                                End If
                            End If

                            ' rot is the segment's slope angle plus 3π/2 or π/2, depending on
                            ' which way it runs in x. Vertical segments take 0 or π from the y
                            ' direction, which avoids dividing by zero.
                            If x(p1 + 1) > x(p1) Then
                                rot = 4.7123889798 + Math.Atan((y(p1 + 1) - y(p1)) / (x(p1 + 1) - x(p1)))
                            ElseIf x(p1 + 1) < x(p1) Then
                                rot = 1.5707963266 + Math.Atan((y(p1 + 1) - y(p1)) / (x(p1 + 1) - x(p1)))
                            ElseIf y(p1 + 1) > y(p1) Then
                                rot = 0
                            Else
                                rot = 3.1415926532
                            End If

                            ' The rotated offsets (5,0) and (-5,0) shift both end points to either
                            ' side of the segment. The four corners then form a band around it
                            ' that is tested as a four-point polygon.
                            mArrowObject.RotateXY(5, 0, rot, v1.x, v1.y)
                            mArrowObject.RotateXY(-5, 0, rot, v2.x, v2.y)
                            p2(0).X = CInt(x(p1) + v1.x) : p2(0).Y = CInt(y(p1) + v1.y)
                            p2(1).X = CInt(x(p1 + 1) + v1.x) : p2(1).Y = CInt(y(p1 + 1) + v1.y)
                            p2(2).X = CInt(x(p1 + 1) + v2.x) : p2(2).Y = CInt(y(p1 + 1) + v2.y)
                            p2(3).X = CInt(x(p1) + v2.x) : p2(3).Y = CInt(y(p1) + v2.y)

                            If cDrawPicture.IsPointInPolygon(p3, 4, p2(0)) Then
                                Return True
                            End If
                        Next

                        Return False
                    Else
                        ' A filled straight polyline is tested as the polygon its rounded vertices
                        ' outline.
                        Dim Pt() As Point
                        With poly
                            ReDim Pt(.NumPoint - 1)
                            For p1 = 0 To .NumPoint - 1
                                Pt(p1).X = CInt(.PX(p1))
                                Pt(p1).Y = CInt(.PY(p1))
                            Next

                        End With
                        If cDrawPicture.IsPointInPolygon(p3, cDrawPicture.GetUbound(Pt, 0) + 1, Pt(0)) Then
                            Return True
                        End If
                        Return False
                    End If
                ElseIf poly.PolyLineType = EnumPolyLineType.mm_LineTypeCurve Then
                    '//// ラインの場合，曲線区間を対象にする ////
                    If poly.NumPoint < 2 Then
                        Exit Function
                    End If

                    If bc = -1 Then
                        '塗りつぶしのない場合

                        Dim tension As Single
                        With poly
                            tension = GetTension()

                            Dim tmpPoint() As Vector2f
                            ReDim tmpPoint(.NumPoint - 1)
                            For p1 = 0 To .NumPoint - 1
                                tmpPoint(p1) = .Point(p1)
                            Next

                            Dim UB As Integer, m As Integer
                            ' UB counts one segment fewer on open curves, with the same
                            ' wrap-around as DrawBezier on closed ones.
                            Call GetUBAndm(.FlagClosedCurve, tmpPoint, UB, m)

                            Dim vp0 As Vector2f, vp1 As Vector2f, vp2 As Vector2f, vp3 As Vector2f
                            Dim dt2 As Single, dx As Single, dy As Single
                            For p1 = 0 To UB
                                Dim x() As Single, y() As Single
                                ' Sized NumPoint + 1 so that p1 + 1 stays in range on the closing
                                ' segment of a closed curve, where p1 reaches NumPoint - 1.
                                ReDim x(.NumPoint)
                                ReDim y(.NumPoint)
                                ' The vertex-handle check runs only when p1 + 1 is a real vertex
                                ' index, so the closing segment of a closed curve skips it.
                                If p1 + 1 <= .NumPoint - 1 Then
                                    x(p1) = tmpPoint(p1).x
                                    y(p1) = tmpPoint(p1).y
                                    y(p1 + 1) = tmpPoint(p1 + 1).y
                                    x(p1 + 1) = tmpPoint(p1 + 1).x

                                    If m_PolygonMove = EnumPolygonMoveMode.mm_MoveOnePoint Then
                                        cAPIFunctions.SetRect(rectHandleBR, CInt(x(p1) - 5), CInt(y(p1) - 5), CInt(x(p1) + 5), CInt(y(p1) + 5))
                                        If cAPIFunctions.PtInRect(rectHandleBR, CInt(p3.X), CInt(p3.Y)) Then
                                            Return False
                                        End If
                                        cAPIFunctions.SetRect(rectHandleBR, CInt(x(p1 + 1) - 5), CInt(y(p1 + 1) - 5), CInt(x(p1 + 1) + 5), CInt(y(p1 + 1) + 5))
                                        If cAPIFunctions.PtInRect(rectHandleBR, CInt(p3.X), CInt(p3.Y)) Then
                                            Return False
                                        End If
                                    End If
                                End If

                                ' Control points are built from the untransformed points with the
                                ' same tension DrawBezier uses, so the sampled path matches the
                                ' drawn one.
                                Call GetControlPoints(tmpPoint, .FlagClosedCurve, p1, m, tension, vp0, vp1, vp2, vp3)

                                Dim t As Single
                                t = m_start_t
                                x(p1) = GetX(t, vp0.x, vp1.x, vp2.x, vp3.x)
                                y(p1) = GetY(t, vp0.y, vp1.y, vp2.y, vp3.y)
                                dt2 = Getdt(vp0, vp3)
                                t += dt2
                                While t < m_stop_t
                                    x(p1 + 1) = GetX(t, vp0.x, vp1.x, vp2.x, vp3.x)
                                    y(p1 + 1) = GetY(t, vp0.y, vp1.y, vp2.y, vp3.y)
                                    dx = (x(p1) - x(p1 + 1)) * (x(p1) - x(p1 + 1))
                                    dy = (y(p1) - y(p1 + 1)) * (y(p1) - y(p1 + 1))
                                    ' Only samples at least 3 units from the last accepted one
                                    ' (squared distance 9 or more) form a band piece, which avoids
                                    ' near-zero-length pieces with unstable angles.
                                    If dx + dy >= 9 Then
                                        If x(p1 + 1) > x(p1) Then
                                            rot = 4.7123889798 + Math.Atan((y(p1 + 1) - y(p1)) / (x(p1 + 1) - x(p1)))
                                        ElseIf x(p1 + 1) < x(p1) Then
                                            rot = 1.5707963266 + Math.Atan((y(p1 + 1) - y(p1)) / (x(p1 + 1) - x(p1)))
                                        ElseIf y(p1 + 1) > y(p1) Then
                                            rot = 0
                                        Else
                                            rot = 3.1415926532
                                        End If

                                        ' The bands here extend 10/3 units to each side, narrower
                                        ' than the 5-unit bands used for straight polylines.
                                        mArrowObject.RotateXY(10 / 3, 0, rot, v1.x, v1.y)
                                        mArrowObject.RotateXY(-10 / 3, 0, rot, v2.x, v2.y)
                                        p2(0).X = CInt(x(p1) + v1.x) : p2(0).Y = CInt(y(p1) + v1.y)
                                        p2(1).X = CInt(x(p1 + 1) + v1.x) : p2(1).Y = CInt(y(p1 + 1) + v1.y)
                                        p2(2).X = CInt(x(p1 + 1) + v2.x) : p2(2).Y = CInt(y(p1 + 1) + v2.y)
                                        p2(3).X = CInt(x(p1) + v2.x) : p2(3).Y = CInt(y(p1) + v2.y)

                                        p3.X = CInt(ppt.x) : p3.Y = CInt(ppt.y)
                                        If cDrawPicture.IsPointInPolygon(p3, 4, p2(0)) Then
                                            Return True
                                        End If
                                        ' The accepted sample becomes the start of the next band
                                        ' piece, while samples too close to it are skipped.
                                        x(p1) = x(p1 + 1) : y(p1) = y(p1 + 1)
                                    End If
                                    t += dt2
                                End While
                            Next

                        End With
                        Return False
                    Else
                        Dim Pt() As Vector2f
                        With poly
                            ReDim Pt(.NumPoint - 1)
                            For p1 = 0 To cDrawPicture.GetUbound(Pt, 0)
                                Pt(p1) = .Point(p1)
                            Next

                        End With

                        Dim path As System.Drawing.Drawing2D.GraphicsPath
                        ' The path is built at origin (0,0) and scale 1, so it stays in the same
                        ' page coordinates as the point. The path and the region are both disposed
                        ' on every path below.
                        path = mPolygonBezierGDIPLUS.MakeBezierPath(Pt, 0, 0, 1, True, poly.FlagClosedCurve)
                        If path Is Nothing Then
                            Return False
                        End If
                        Dim r As New System.Drawing.Region(path)
                        path.Dispose()
                        If r.IsVisible(CSng(p3.X), CSng(p3.Y)) Then
                            r.Dispose()
                            Return True
                        End If
                        r.Dispose()
                        Return False
                    End If
                End If
            End If
        End With
        ' Reached only when no branch returned, for example a closed polygon whose winding total
        ' stays within 0.1; flgAns is never assigned, so the result is False.
        Return flgAns
    End Function

    ''' <summary>
    ''' True when segments a1-a2 and b1-b2 touch or cross. Segments whose bounding boxes do not
    ''' overlap are rejected first. Then each segment's end points must lie on opposite sides of the
    ''' other's line, or on it. A zero product counts as crossing, so touching and collinear
    ''' overlapping segments return True.
    ''' </summary>
    Public Function CrossLineSegment(ByVal a1 As Vector2f, ByVal a2 As Vector2f, ByVal b1 As Vector2f, ByVal b2 As Vector2f) As Boolean
        Dim vs As Vector2f
        Dim ve As Vector2f
        Dim va As Vector2f
        vs.x = CSng(IIf(a1.x < a2.x, a1.x, a2.x))
        vs.y = CSng(IIf(a1.y < a2.y, a1.y, a2.y))
        ve.x = CSng(IIf(a1.x > a2.x, a1.x, a2.x))
        ve.y = CSng(IIf(a1.y > a2.y, a1.y, a2.y))
        Dim vs1 As Vector2f, ve1 As Vector2f
        Dim v1 As Vector2f, v2 As Vector2f
        vs1.x = CSng(IIf(b1.x < b2.x, b1.x, b2.x))
        vs1.y = CSng(IIf(b1.y < b2.y, b1.y, b2.y))
        ve1.x = CSng(IIf(b1.x > b2.x, b1.x, b2.x))
        ve1.y = CSng(IIf(b1.y > b2.y, b1.y, b2.y))
        If ve1.x < vs.x Or ve.x < vs1.x Then
            Return False
        End If
        If ve1.y < vs.y Or ve.y < vs1.y Then
            Return False
        End If
        v1 = VecSub(b1, a1)
        v2 = VecSub(b2, a1)
        va = VecSub(a2, a1)

        ' Example: a from (0,0) to (10,10), b from (0,10) to (10,0). The cross products are -100
        ' and 100, and their product -10000 is not positive, so b straddles a's line.
        If VecCross(v1, va) * VecCross(v2, va) > 0 Then
            Return False
        End If

        ' Repeats the side test from b's point of view. Both tests must pass, because one straddle
        ' alone does not prove the segments meet.
        v1 = VecSub(a1, b1)
        v2 = VecSub(a2, b1)
        va = VecSub(b2, b1)
        If VecCross(v1, va) * VecCross(v2, va) > 0 Then
            Return False
        End If
        Return True
    End Function

    Private Function IsOpenLine(ByVal poly As cPolygon) As Boolean
        ' Polylines have no edge from the last point back to the first unless they are closed.
        Return poly.FreeFormType = EnumFreeFormType.mm_PolyLine AndAlso Not poly.FlagClosedCurve
    End Function

End Module
