' Renders cPolygon shapes onto a GDI+ Graphics. Each routine rotates the stored vertices with
' GetPolygonRotatedXY and maps them to device space as origin plus coordinate times page scale.
' DrawPolygonSkelton draws only a plain outline. DrawPolygon chooses between a closed polygon, a
' curve and an open line, and fills with an alpha-blend brush when a back color is set. Open,
' unfilled non-polygon shapes get arrowheads; for line types, DrawPolygonArrowHead chooses the two
' points that set each head's direction, using the index searches or the Bezier helpers below.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Module mPolygonDraw
	
	Private Const ArrowLength As Single = 15
	
	''' <summary>
	''' Draws the outline as an open polyline through integer device points. The line is not closed
	''' back to the first vertex, and nothing is filled.
	''' </summary>
	Public Sub DrawPolygonSkelton(ByVal g As Graphics, ByVal tmpPageScale As Single, ByVal cObject As cPolygon, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)
		' Any runtime error is ignored and execution resumes at the next statement, so a failed
		' step leaves earlier values in place instead of aborting the paint.
		On Error Resume Next
		
		Dim i As Integer
		Dim tmpLineColor As Color
        Dim tmpLineWeight As Single
		Dim tmpPenStyle As cPenStyle
		Dim mPoints() As Point
        Dim gPen As Pen
        Dim PX As Single, PY As Single

        With cObject

            ' A single point cannot form a segment, and curves are skipped entirely by this
            ' routine.
            If .NumPoint = 1 Then Exit Sub
            If .PolyLineType = EnumPolyLineType.mm_LineTypeCurve Then Exit Sub

            '座標を確定
            ReDim mPoints(.NumPoint - 1)
            For i = 0 To .NumPoint - 1
                Call GetPolygonRotatedXY(.PX(i), .PY(i), PX, PY, cObject, cObject.rotation)
                ' CInt rounds to the nearest integer, with ties to even, so 2.5 becomes 2 and 3.5
                ' becomes 4.
                mPoints(i).X = CInt(Xorg + (PX) * tmpPageScale)
                mPoints(i).Y = CInt(Yorg + (PY) * tmpPageScale)
            Next

            tmpLineWeight = retLineWeight((.LineWeightIndex))
            tmpLineColor = cAlbum2.ToColor(retColor((.LineColorIndex)))
            tmpPenStyle = .PenStyle
            gPen = New Pen(tmpLineColor, tmpLineWeight)
            ' A pen style that matches no case, such as mm_PS_NULL, keeps the pen's default solid
            ' dash style.
            Select Case tmpPenStyle
                Case cPenStyle.mm_PS_SOLID
                    gPen.DashStyle = DashStyle.Solid
                Case cPenStyle.mm_PS_DOT
                    gPen.DashStyle = DashStyle.Dot
                Case cPenStyle.mm_PS_DASH
                    gPen.DashStyle = DashStyle.Dash
                Case cPenStyle.mm_PS_DASHDOT
                    gPen.DashStyle = DashStyle.DashDot
            End Select
            g.DrawLines(gPen, mPoints)
            gPen.Dispose()

        End With

    End Sub
	
	''' <summary>
	''' Fills and outlines a shape according to FreeFormType, PolyLineType and its flags. It uses
	''' floating-point points, so no rounding happens before GDI+ draws them.
	''' </summary>
	Public Sub DrawPolygon(ByVal g As Graphics, ByVal tmpPageScale As Single, ByVal cObject As cPolygon, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)
		On Error Resume Next
		
		Dim i As Integer
		Dim tmpLineColor As Color
        Dim tmpLineWeight As Single
        Dim tmpPenStyle As cPenStyle
        Dim mPoints() As PointF
		Dim tmpBackColor As Integer
        Dim mBrush As SolidBrush
        Dim gPen As Pen
        Dim PX As Single, PY As Single
		Dim PBz() As Vector2f
        With cObject
            ' Fewer than two vertices cannot form a segment, so a single-point shape draws
            ' nothing.
            If .NumPoint < 2 Then Exit Sub

            '座標を確定
            ReDim mPoints(.NumPoint - 1)
            For i = 0 To .NumPoint - 1
                Call GetPolygonRotatedXY(.PX(i), .PY(i), PX, PY, cObject, cObject.rotation)
                mPoints(i).X = Xorg + (PX) * tmpPageScale
                mPoints(i).Y = Yorg + (PY) * tmpPageScale
            Next

            tmpLineWeight = retLineWeight((.LineWeightIndex))
            tmpPenStyle = .PenStyle
            tmpBackColor = retColor((.BackColorIndex))
            ' With a null pen style, the pen takes the back color instead, so any outline that is
            ' still drawn merges with the fill.
            If tmpPenStyle <> cPenStyle.mm_PS_NULL Then
                tmpLineColor = cAlbum2.ToColor(retColor((.LineColorIndex)))
            Else
                tmpLineColor = cAlbum2.ToColor(retColor((.BackColorIndex)))
            End If


            If .FreeFormType = EnumFreeFormType.mm_Polygon Then
                ' A back color of -1 means the shape is not filled; only the outline can be drawn.
                If tmpBackColor = -1 Then

                    '----------
                    '輪郭線
                    '----------
                    If tmpPenStyle <> cPenStyle.mm_PS_NULL Then
                        gPen = New Pen(tmpLineColor, tmpLineWeight)
                        SetGDIPlusPenStyle(gPen, tmpPenStyle)
                        g.DrawPolygon(gPen, mPoints)
                        gPen.Dispose()
                    End If

                Else

                    '-------------------------
                    '図形内部のアルファブレンド
                    '-------------------------
                    mBrush = GetAlphaBlendSolidBrush(cObject.FlagAlphaBlend, tmpBackColor, cObject.AlphaBlendPercent)
                    ' This outline is drawn even when the pen style is mm_PS_NULL, in which case
                    ' it carries the fill color.
                    gPen = New Pen(tmpLineColor, tmpLineWeight)
                    SetGDIPlusPenStyle(gPen, tmpPenStyle)
                    '現在設定されているFilresモードシステムでAlternate にする
                    g.FillPolygon(mBrush, mPoints, Drawing2D.FillMode.Alternate)
                    mBrush.Dispose()
                    '-------------------------

                    '----------
                    '輪郭線
                    '----------
                    g.DrawPolygon(gPen, mPoints)
                    gPen.Dispose()

                End If

            Else

                ' For non-polygon shapes, a null pen style skips everything, including the fill.
                If tmpPenStyle <> cPenStyle.mm_PS_NULL Then

                    If .PolyLineType = EnumPolyLineType.mm_LineTypeCurve Then

                        '-------
                        '描画
                        '-------
                        gPen = New Pen(tmpLineColor, tmpLineWeight)
                        SetGDIPlusPenStyle(gPen, tmpPenStyle)
                        With cObject
                            ' The array holds one Vector2f per vertex, read through the object's
                            ' default indexer, so the upper bound equals NumPoint - 1.
                            ReDim PBz(.NumPoint - 1)
                            For i = 0 To cDrawPicture.GetUbound(PBz, 0)
                                PBz(i) = cObject(i)
                            Next
                        End With
                        Call GDIPlusDrawBezier(g, cObject, gPen, PBz, Xorg, Yorg, tmpPageScale)

                        '-------------
                        'アローヘッド
                        '-------------
                        If cObject.FlagClosedCurve = False Then
                            'タイプが曲線の場合、アローヘッドは輪郭に１つのみ
                            If tmpBackColor = -1 Then
                                ' The curve gets arrowheads only when it is open and unfilled.
                                Call GDIPlusDrawBezierArrowHead(g, cObject, Xorg, Yorg, tmpPageScale, tmpPenStyle, tmpLineWeight)
                            End If
                        End If
                        gPen.Dispose()

                    Else

                        '-------------------------
                        '図形内部のアルファブレンド
                        '-------------------------
                        If tmpBackColor <> -1 Then
                            mBrush = GetAlphaBlendSolidBrush(cObject.FlagAlphaBlend, tmpBackColor, cObject.AlphaBlendPercent)
                            gPen = New Pen(tmpLineColor, tmpLineWeight)
                            SetGDIPlusPenStyle(gPen, tmpPenStyle)
                            '現在設定されているFilresモードシステムでAlternate にする
                            g.FillPolygon(mBrush, mPoints, Drawing2D.FillMode.Alternate)
                            mBrush.Dispose()
                            gPen.Dispose()
                        End If
                        '-------------------------

                        '----------
                        '輪郭線
                        '----------
                        gPen = New Pen(tmpLineColor, tmpLineWeight)
                        SetGDIPlusPenStyle(gPen, tmpPenStyle)
                        ' Appending a copy of the first point makes DrawLines close the shape. For
                        ' example, three vertices become four, the last equal to the first.
                        If .FlagClosedCurve = True Then
                            '必ず閉じる なお既に閉じていてもかまわない(何も起こらない)
                            ReDim Preserve mPoints(cDrawPicture.GetUbound(mPoints, 0) + 1)
                            mPoints(cDrawPicture.GetUbound(mPoints, 0)) = mPoints(0)
                        End If
                        g.DrawLines(gPen, mPoints)
                        gPen.Dispose()

                        '-------------
                        'アローヘッド
                        '-------------
                        If cObject.FlagClosedCurve = False Then
                            'タイプが線分の場合
                            If tmpBackColor = -1 Then
                                '内部で塗りつぶしがない場合にのみアローヘッドを描画
                                Call DrawPolygonArrowHead(g, cObject, Xorg, Yorg, tmpPageScale, tmpPenStyle, _
                                                            tmpLineWeight)
                            End If
                        End If

                    End If

                End If

            End If
        End With

    End Sub
	'******************************************************************************
	'   多角形 描画
	'******************************************************************************
	Private Sub DrawPolygonArrowHead(ByVal g As Graphics, ByVal cObject As cPolygon, ByVal Xorg As Single, ByVal Yorg As Single, ByVal tmpPageScale As Single, ByVal emPenStyle As cPenStyle, ByVal emLineWeight As Single)
		' Draws the begin arrowhead and then the end arrowhead as two GDIPlusDrawArrowHead calls.
		' Each call passes a point pair ordered from the path's start toward its end: the begin
		' call gets the first vertex and a following point, the end call gets a preceding point
		' and the last vertex.
		Dim FlagVerify As Boolean
		Dim tmpIndex1 As Integer
		Dim X1 As Single
        Dim Y1 As Single
		Dim X2 As Single
		Dim Y2 As Single
		Dim tmp As Vector2f
		Dim it As mArrowObject.ArrowHead
		Dim LineColor As Color
		'矢印を描画するのは輪郭のみのためFALSEにする
		FlagVerify = False
		
        Dim PX As Single, PY As Single

        ' A polyline takes its direction from its first two vertices. Vertex 1 must exist, which
        ' the NumPoint check below and the caller's own check ensure.
        If cObject.PolyLineType = EnumPolyLineType.mm_LineTypePolyLine Then

            tmpIndex1 = 1

            With cObject
                '始点のXY座標を求める
                If .NumPoint = 1 Then Exit Sub
                Call GetPolygonRotatedXY(.PX(0), .PY(0), PX, PY, cObject, cObject.rotation)
                X1 = Xorg + (PX) * tmpPageScale
                Y1 = Yorg + (PY) * tmpPageScale
                '終点のXY座標を求める
                Call GetPolygonRotatedXY(.PX(tmpIndex1), .PY(tmpIndex1), PX, PY, cObject, cObject.rotation)
                X2 = Xorg + (PX) * tmpPageScale
                Y2 = Yorg + (PY) * tmpPageScale
            End With

        ElseIf cObject.PolyLineType = EnumPolyLineType.mm_LineTypeCurve Then

            With cObject
                '始点のXY座標を求める
                If .NumPoint < 2 Then Exit Sub
                ' Unlike the other branches, the curve branch scales the vertex without rotating
                ' it first.
                X1 = Xorg + .PX(0) * tmpPageScale
                Y1 = Yorg + .PY(0) * tmpPageScale
                '終点のXY座標を求める
                If .NumPoint >= 3 Then
                    ' With three or more points, the direction point lies on the first curve
                    ' segment, near the start. With exactly two, the raw second vertex is used.
                    tmp = GetArrowHeadOnBezierCurve(cObject(0), cObject(1), cObject(2), Xorg, Yorg, tmpPageScale, True)
                Else
                    tmp = cObject(1)
                End If
                X2 = tmp.x
                Y2 = tmp.y
            End With

        Else

            ' The search returns NumPoint when no vertex is far enough away, and the clamp then
            ' turns that into the last index.
            tmpIndex1 = GetBeginArrowHeadIndex(cObject)
            With cObject
                If tmpIndex1 > .NumPoint - 1 Then tmpIndex1 = .NumPoint - 1

                '始点のXY座標を求める
                Call GetPolygonRotatedXY(.PX(0), .PY(0), PX, PY, cObject, cObject.rotation)
                X1 = Xorg + (PX) * tmpPageScale
                Y1 = Yorg + (PY) * tmpPageScale
                '終点のXY座標を求める
                Call GetPolygonRotatedXY(.PX(tmpIndex1), .PY(tmpIndex1), PX, PY, cObject, cObject.rotation)
                X2 = Xorg + (PX) * tmpPageScale
                Y2 = Yorg + (PY) * tmpPageScale
            End With

        End If

        With cObject
            LineColor = cAlbum2.ToColor(retColor((.LineColorIndex)))
            ' Only the begin style is set here, so this call draws no head at the far end. The
            ' second pass reverses this.
            it.tmBeginArrowHeadStyle = .BeginArrowHeadStyle
            it.tmBeginArrowHeadSize = .BeginArrowHeadSize
            it.tmEndArrowHeadStyle = EnumArrowHeadStyle.mm_None
            it.tmEndArrowHeadSize = .EndArrowHeadSize
        End With
        Call GDIPlusDrawArrowHead(g, it, emLineWeight, LineColor, emPenStyle, tmpPageScale, X1, Y1, X2, Y2, _
                                    FlagVerify)

        Dim tmp2 As Vector2f
        If cObject.PolyLineType = EnumPolyLineType.mm_LineTypePolyLine Then

            If cObject.NumPoint = 1 Then Exit Sub
            ' The end pass uses the last two vertices: the second-to-last as the first point of
            ' the pair and the last as the second.
            tmpIndex1 = cObject.NumPoint - 2
            With cObject
                '始点のXY座標を求める
                Call GetPolygonRotatedXY(.PX(tmpIndex1), .PY(tmpIndex1), PX, PY, cObject, cObject.rotation)
                X1 = Xorg + (PX) * tmpPageScale
                Y1 = Yorg + (PY) * tmpPageScale
                '終点のXY座標を求める
                Call GetPolygonRotatedXY(.PX(.NumPoint - 1), .PY(.NumPoint - 1), PX, PY, cObject, cObject.rotation)
                X2 = Xorg + (PX) * tmpPageScale
                Y2 = Yorg + (PY) * tmpPageScale
            End With

        ElseIf cObject.PolyLineType = EnumPolyLineType.mm_LineTypeCurve Then

            With cObject
                '始点のXY座標を求める
                If .NumPoint < 2 Then Exit Sub
                ' The tip is the last vertex, and the direction point comes from the final curve
                ' segment.
                X2 = Xorg + .PX(.NumPoint - 1) * tmpPageScale
                Y2 = Yorg + .PY(.NumPoint - 1) * tmpPageScale
                '終点のXY座標を求める
                If .NumPoint >= 3 Then
                    tmp2 = GetArrowHeadOnBezierCurve(cObject(.NumPoint - 3), cObject(.NumPoint - 2), cObject(.NumPoint - 1), Xorg, Yorg, tmpPageScale, False)
                Else
                    tmp2 = cObject(.NumPoint - 2)
                End If
                X1 = tmp2.x
                Y1 = tmp2.y
            End With

        Else

            tmpIndex1 = GetEndArrowHeadIndex(cObject)
            With cObject
                ' The search returns -1 when no vertex is far enough from the end, and the clamp
                ' turns that into 0.
                If tmpIndex1 < 0 Then tmpIndex1 = 0

                '始点のXY座標を求める
                Call GetPolygonRotatedXY(.PX(tmpIndex1), .PY(tmpIndex1), PX, PY, cObject, cObject.rotation)
                X1 = Xorg + (PX) * tmpPageScale
                Y1 = Yorg + (PY) * tmpPageScale
                '終点のXY座標を求める
                Call GetPolygonRotatedXY(.PX(.NumPoint - 1), .PY(.NumPoint - 1), PX, PY, cObject, cObject.rotation)
                X2 = Xorg + (PX) * tmpPageScale
                Y2 = Yorg + (PY) * tmpPageScale
            End With

        End If

        With cObject
            LineColor = cAlbum2.ToColor(retColor((.LineColorIndex)))
            ' Only the end style is set, so the begin head is not drawn a second time.
            it.tmBeginArrowHeadStyle = EnumArrowHeadStyle.mm_None
            it.tmBeginArrowHeadSize = .BeginArrowHeadSize
            it.tmEndArrowHeadStyle = .EndArrowHeadStyle
            it.tmEndArrowHeadSize = .EndArrowHeadSize
        End With
        Call GDIPlusDrawArrowHead(g, it, emLineWeight, LineColor, emPenStyle, tmpPageScale, X1, Y1, X2, Y2, _
                                    FlagVerify)

    End Sub
	
	''' <summary>
	''' Builds the cubic Bezier control points for the first or last segment of a curve through
	''' three points, then locates a point on that segment near the tip. With tension T, the head
	''' case uses P0 = p1, P1 = p1 + T(p2 - p1), P2 = p2 - T(p3 - p1) and P3 = p2.
	''' </summary>
	Public Function GetArrowHeadOnBezierCurve(ByVal mPoint1 As Vector2f, ByVal mPoint2 As Vector2f, ByVal mPoint3 As Vector2f, ByVal Xorg As Single, ByVal Yorg As Single, ByVal tmpPageScale As Single, ByVal FlagHeadOrFoot As Boolean) As Vector2f
        Dim mTension As Single
        Dim pt0 As Vector2f
        Dim pt1 As Vector2f
        Dim pt2 As Vector2f
        Dim pt3 As Vector2f
        Dim Vect12 As Vector2f
        Dim pt12 As Vector2f
        Dim pt21 As Vector2f
        Dim Vect23 As Vector2f
        Dim pt32 As Vector2f
        Dim pt23 As Vector2f

        mTension = GetTension()

        If FlagHeadOrFoot = True Then
            '図形の1番目の矢印
            pt12 = Transform(mPoint1, Xorg, Yorg, tmpPageScale)
            pt0 = Transform(mPoint1, Xorg, Yorg, tmpPageScale)
            pt1 = Transform(mPoint2, Xorg, Yorg, tmpPageScale)
            pt2 = Transform(mPoint3, Xorg, Yorg, tmpPageScale)
            pt21 = Transform(mPoint1, Xorg, Yorg, tmpPageScale)
            pt32 = Transform(mPoint2, Xorg, Yorg, tmpPageScale)
            Vect12.x = pt1.x - pt12.x
            Vect12.y = pt1.y - pt12.y
            ' Worked case: p1 = (0,0), p2 = (30,0) and p3 = (30,30) give P1 = (30T, 0) and P2 =
            ' (30 - 30T, -30T). Here pt23 stands for P1.
            pt23.x = pt0.x + mTension * Vect12.x
            pt23.y = pt0.y + mTension * Vect12.y
            pt3 = Transform(mPoint1, Xorg, Yorg, tmpPageScale)
        Else
            '図形の最後の矢印
            pt12 = Transform(mPoint1, Xorg, Yorg, tmpPageScale)
            pt0 = Transform(mPoint2, Xorg, Yorg, tmpPageScale)
            pt1 = Transform(mPoint3, Xorg, Yorg, tmpPageScale)
            pt2 = Transform(mPoint3, Xorg, Yorg, tmpPageScale)
            pt21 = Transform(mPoint2, Xorg, Yorg, tmpPageScale)
            pt32 = Transform(mPoint3, Xorg, Yorg, tmpPageScale)
            Vect12.x = pt1.x - pt12.x
            Vect12.y = pt1.y - pt12.y
            pt23.x = pt0.x + mTension * Vect12.x
            pt23.y = pt0.y + mTension * Vect12.y
            pt3 = Transform(mPoint2, Xorg, Yorg, tmpPageScale)
        End If
        Vect23.x = pt2.x - pt3.x
        Vect23.y = pt2.y - pt3.y
        ' pt12 is reused here as the second interior control point, overwriting its earlier use as
        ' a reference point.
        pt12.x = pt1.x - mTension * Vect23.x
        pt12.y = pt1.y - mTension * Vect23.y
        ' The arguments are passed in order as P0, P1, P2 and P3: pt21 is the segment start and
        ' pt32 its end.
        GetArrowHeadOnBezierCurve = GetArrowHeadPos(pt21, pt23, pt12, pt32, FlagHeadOrFoot)

    End Function
	
	''' <summary>
	''' Walks the curve parameter from m_start_t in steps of dt. It returns the first sampled point
	''' that is at least 5 units from P0 (head), or within 5 units of P3 (foot).
	''' </summary>
	Private Function GetArrowHeadPos(ByVal pt0 As Vector2f, ByVal pt1 As Vector2f, ByVal pt2 As Vector2f, ByVal pt3 As Vector2f, ByVal FlagHeadOrFoot As Boolean) As Vector2f
        Dim dt As Single
        Dim t As Single
        Dim X0 As Single
        Dim Y0 As Single
        Dim X As Single
        Dim Y As Single
		
		' The step size depends on the two endpoints, through Getdt.
		dt = Getdt(pt0, pt3)
		
		t = m_start_t
		If FlagHeadOrFoot = True Then
			X0 = pt0.X
			Y0 = pt0.Y
		Else
			X0 = pt3.X
			Y0 = pt3.Y
		End If
		' X and Y hold the fixed reference point, either P0 for the head or P3 for the foot. X0
		' and Y0 are then reused for each sample.
		X = X0
		Y = Y0
		
		' The first sample lies one step past the start parameter, so the start point itself is
		' never returned.
		t = t + dt
        Do While t < m_stop_t
            X0 = GetX(t, pt0.x, pt1.x, pt2.x, pt3.x)
            Y0 = GetY(t, pt0.y, pt1.y, pt2.y, pt3.y)
			' The foot search scans forward, so it returns the earliest sample that already lies
			' within 5 units of the end.
			If FlagHeadOrFoot = True Then
				'頭
                If Math.Sqrt((X0 - X) * (X0 - X) + (Y0 - Y) * (Y0 - Y)) >= 5 Then
                    GetArrowHeadPos.x = X0
                    GetArrowHeadPos.y = Y0
                    Exit Function
                End If
            Else
                '足
                If Math.Sqrt((X0 - X) * (X0 - X) + (Y0 - Y) * (Y0 - Y)) <= 5 Then
                    GetArrowHeadPos.x = X0
                    GetArrowHeadPos.y = Y0
                    Exit Function
                End If
            End If
            t = t + dt
        Loop 
		' If no sample qualifies, the opposite endpoint of the segment is returned: P3 for the
		' head and P0 for the foot.
		If FlagHeadOrFoot = True Then
			GetArrowHeadPos.X = pt3.X
			GetArrowHeadPos.Y = pt3.Y
		Else
			GetArrowHeadPos.X = pt0.X
			GetArrowHeadPos.Y = pt0.Y
		End If
	End Function
	
	''' <summary>
	''' Returns the index of the first vertex after vertex 0 whose distance from vertex 0 is at
	''' least 15 units, using unrotated coordinates. For (0,0), (10,0), (20,0), index 1 fails (100
	''' &lt; 225) and index 2 matches (400).
	''' </summary>
	Public Function GetBeginArrowHeadIndex(ByVal objClass As cPolygon) As Integer
        Dim i As Integer
        Dim X1 As Single
        Dim X2 As Single
        Dim Y1 As Single
        Dim Y2 As Single
        i = 0

        With objClass
            X1 = .PX(0)
            Y1 = .PY(0)
            Do
                i = i + 1
                If i <= .NumPoint - 1 Then
                    X2 = .PX(i)
                    Y2 = .PY(i)
                    ' 225 is 15 squared, so comparing squared distances avoids taking a square
                    ' root.
                    If ((X1 - X2) * (X1 - X2) + (Y1 - Y2) * (Y1 - Y2)) >= 225 Then
                        GetBeginArrowHeadIndex = i
                        Exit Function
                    End If
                End If
            Loop Until i > .NumPoint - 1
        End With

        ' This is reached only when no vertex qualifies. Here i equals NumPoint, one past the last
        ' index, so callers must clamp it.
        GetBeginArrowHeadIndex = i

    End Function
	
	''' <summary>
	''' Mirrors GetBeginArrowHeadIndex by scanning backward from the second-to-last vertex. It
	''' returns the first index found at least 15 units from the last vertex.
	''' </summary>
	Public Function GetEndArrowHeadIndex(ByVal objClass As cPolygon) As Integer

		'終点から2番めの座標
		Dim X1 As Single, X2 As Single
		Dim Y1 As Single, Y2 As Single
		Dim i As Integer
		
        With objClass

            i = .NumPoint - 1
            X1 = .PX(i)
            Y1 = .PY(i)
            i = .NumPoint - 1

            Do
                i = i - 1
                If i >= 0 Then
                    X2 = .PX(i)
                    Y2 = .PY(i)
                    If ((X1 - X2) * (X1 - X2) + (Y1 - Y2) * (Y1 - Y2)) >= 225 Then
                        GetEndArrowHeadIndex = i
                        Exit Function
                    End If
                End If
            Loop Until i < 0

        End With

        ' When nothing qualifies, the loop exits with i = -1, which the caller clamps to 0.
        GetEndArrowHeadIndex = i

    End Function
End Module
