''' <summary>
''' Draws a straight arrow on a GDI+ surface. GDIPLusDrawArrow scales a line object's endpoints to
''' page coordinates, may paint its measurement label, and then hands the endpoints and styling to
''' GDIPlusDrawArrowHead. That method draws the shaft and the end head. In each of its four
''' end-style branches it first calls GDIPlusDrawBeginArrowHead, so the start head is painted before
''' the shaft. Head geometry comes from mArrowObject as wing offsets relative to the tip, which each
''' method adds to the endpoint. Both head methods create and dispose their own pen and brush and
''' swallow any drawing exception.
''' </summary>
Module GDIPlusmArrowDraw

    Public Sub GDIPLusDrawArrow(ByVal g As Graphics, ByVal tmpPageScale As Single, ByVal cObject As cLine, ByVal Index As Integer, ByVal ArrowObjNum As Integer, ByVal PicNum As Integer, ByVal DrawMeasureTarget As mArrowDraw.EnumDrawMeasureTarget, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)
        Dim X1 As Single
        Dim Y1 As Single
        Dim X2 As Single
        Dim Y2 As Single
        Dim emLineWeight As Single
        Dim emLineColor As Color
        Dim emPenStyle As mObjectCommon.cPenStyle
        Dim tmpArrowHead As mArrowObject.ArrowHead

        With cObject

            ' Stored points are unscaled: scaling by tmpPageScale and then adding the origin gives
            ' drawing coordinates, e.g. PX1 = 40 at scale 1.5 with Xorg 10 gives X1 = 70.
            X1 = Xorg + .PX1 * tmpPageScale
            Y1 = Yorg + .PY1 * tmpPageScale
            X2 = Xorg + .PX2 * tmpPageScale
            Y2 = Yorg + .PY2 * tmpPageScale

            emLineWeight = mObjectDraw.retLineWeight(.LineWeightIndex)
            emLineColor = cAlbum2.ToColor(mObjectDraw.retColor(.LineColorIndex))
            emPenStyle = .PenStyle
            tmpArrowHead.tmBeginArrowHeadStyle = .BeginArrowHeadStyle
            tmpArrowHead.tmBeginArrowHeadSize = .BeginArrowHeadSize
            tmpArrowHead.tmEndArrowHeadStyle = .EndArrowHeadStyle
            tmpArrowHead.tmEndArrowHeadSize = .EndArrowHeadSize

            ' The label is painted before the shaft and heads, so the line is drawn over any part
            ' of the label it crosses. The measure routine receives the already scaled endpoints
            ' plus the origin.
            If .FlagMeasured = True Then
                GDIPlusmArrowDrawMeasure.GDIPlusArrowDrawMeasure(Index, g, X1, Y1, X2, Y2, Xorg, Yorg, PicNum, ArrowObjNum, .MeasureObjNum, DrawMeasureTarget, tmpPageScale)
            End If

        End With

        ' Only the head style and size fields were copied into tmpArrowHead; weight, colour and
        ' pen style travel as separate arguments.
        GDIPlusDrawArrowHead(g, tmpArrowHead, emLineWeight, emLineColor, emPenStyle, tmpPageScale, X1, Y1, X2, Y2)

    End Sub

    Public Sub GDIPlusDrawArrowHead(ByVal g As Graphics, ByVal tmpArrowHead As mArrowObject.ArrowHead, ByVal emLineWeight As Single, ByVal emLineColor As Color, ByVal emPenStyle As mObjectCommon.cPenStyle, ByVal tmpPageScale As Single, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, Optional ByVal FlagVerify As Boolean = True)

        Dim IsTriangleValid As Boolean
        Dim pts(2) As PointF
        Dim x3 As Single, y3 As Single, x4 As Single, y4 As Single, OppoLen As Single, Length As Single
        ' Created before the null-style check so the Finally block disposes them on every exit
        ' path, including the early Exit Sub.
        Dim pen As Pen = New Pen(emLineColor, emLineWeight)
        Dim sBrush As SolidBrush = New SolidBrush(emLineColor)

        ' Any exception raised while drawing is caught and discarded, so a failure can leave the
        ' arrow partly drawn without any error reaching the caller.
        Try

            ' A null pen style means the arrow is invisible: neither the shaft nor either head is
            ' drawn.
            If emPenStyle = mObjectCommon.cPenStyle.mm_PS_NULL Then Exit Sub

            If tmpArrowHead.tmEndArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_None Then

                GDIPlusDrawBeginArrowHead(g, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle, tmpPageScale)

                ' With no end head, the shaft is drawn only when FlagVerify is True; the other end
                ' styles ignore the flag and draw it regardless.
                If FlagVerify = True Then
                    mObjectCommon.SetGDIPlusPenStyle(pen, emPenStyle)
                    g.DrawLine(pen, X1, Y1, X2, Y2)
                    pen.DashStyle = Drawing2D.DashStyle.Solid
                End If

            ElseIf tmpArrowHead.tmEndArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_OpenLine Then

                GDIPlusDrawBeginArrowHead(g, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle, tmpPageScale)

                mObjectCommon.SetGDIPlusPenStyle(pen, emPenStyle)
                g.DrawLine(pen, X1, Y1, X2, Y2)
                ' Switching back to solid makes the two wing strokes below solid even when the
                ' shaft is dashed.
                pen.DashStyle = Drawing2D.DashStyle.Solid

                ' The last argument picks which of the two wings is returned; each result is an
                ' offset from the tip, so it is added to X2, Y2 below.
                mArrowObject.GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, x3, y3, tmpPageScale, False)
                mArrowObject.GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, x4, y4, tmpPageScale, True)
                x3 = X2 + x3
                y3 = Y2 + y3
                x4 = X2 + x4
                y4 = Y2 + y4
                g.DrawLine(pen, X2, Y2, x3, y3)
                g.DrawLine(pen, X2, Y2, x4, y4)

            ElseIf tmpArrowHead.tmEndArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_Triangle Then

                Dim tmpRatio As Single, x5 As Single, y5 As Single
                GDIPlusDrawBeginArrowHead(g, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle, tmpPageScale)

                mArrowObject.GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, x3, y3, tmpPageScale, False)
                mArrowObject.GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, x4, y4, tmpPageScale, True)
                x3 = X2 + x3
                y3 = Y2 + y3
                x4 = X2 + x4
                y4 = Y2 + y4
                ' Length is the wing length; with the wings taken as 30 degrees off the shaft,
                ' OppoLen is how far back from the tip the triangle's base lies.
                Length = Math.Sqrt((x3 - X2) * (x3 - X2) + (y3 - Y2) * (y3 - Y2))
                OppoLen = Length * Math.Cos(30 / 180 * Math.PI)
                tmpRatio = Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1))
                ' The shaft is cut at the triangle's base so it ends where the filled head begins:
                ' for a shaft from (0,0) to (100,0) with 10-unit wings, OppoLen is about 8.66 and
                ' x5 about 91.34. A zero-length shaft skips the division and leaves x5, y5 at X1,
                ' Y1.
                If tmpRatio <> 0 Then
                    x5 = X1 + (X2 - X1) * (tmpRatio - OppoLen) / tmpRatio
                    y5 = Y1 + (Y2 - Y1) * (tmpRatio - OppoLen) / tmpRatio
                Else
                    x5 = X1
                    y5 = Y1
                End If

                mObjectCommon.SetGDIPlusPenStyle(pen, emPenStyle)
                g.DrawLine(pen, X1, Y1, x5, y5)

                pen.DashStyle = Drawing2D.DashStyle.Solid

                IsTriangleValid = mArrowDraw.IsTriangleAreaValid(x3, y3, x4, y4, X2, Y2)

                ' A degenerate triangle is not filled, but the shortened shaft and the start head
                ' have already been drawn by this point.
                If IsTriangleValid = False Then Exit Sub

                pts(0).X = x3
                pts(0).Y = y3
                pts(1).X = x4
                pts(1).Y = y4
                pts(2).X = X2
                pts(2).Y = Y2
                g.FillPolygon(sBrush, pts)

            ElseIf tmpArrowHead.tmEndArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_Circle Then

                Dim lCircleRadius As Single, tmpRatio As Single, x5 As Single, y5 As Single
                GDIPlusDrawBeginArrowHead(g, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle, tmpPageScale)

                ' The circle's diameter is the end head length. The shaft stops one radius short
                ' of X2 so it meets the circle's edge, e.g. a 100-unit shaft with a 10-unit head
                ' stops at 95.
                lCircleRadius = mArrowObject.GetEndArrowHeadLength(tmpArrowHead, emLineWeight, tmpPageScale) / 2
                tmpRatio = Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1))
                If tmpRatio <> 0 Then
                    x5 = X1 + (X2 - X1) * (tmpRatio - lCircleRadius) / tmpRatio
                    y5 = Y1 + (Y2 - Y1) * (tmpRatio - lCircleRadius) / tmpRatio
                Else
                    x5 = X1
                    y5 = Y1
                End If

                mObjectCommon.SetGDIPlusPenStyle(pen, emPenStyle)
                g.DrawLine(pen, X1, Y1, x5, y5)

                pen.DashStyle = Drawing2D.DashStyle.Solid

                ' Centred on the line's end point, so the circle extends one radius beyond X2, Y2.
                g.FillEllipse(sBrush, X2 - lCircleRadius, Y2 - lCircleRadius, lCircleRadius * 2, lCircleRadius * 2)

            End If

        Catch
        Finally
            pen.Dispose()
            sBrush.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Draws only the head at X1, Y1, mirroring the end-head branches; mm_None or any other style
    ''' draws nothing. This pen is never given the dash style, so open-line wings at the start are
    ''' always solid.
    ''' </summary>
    Public Sub GDIPlusDrawBeginArrowHead(ByVal g As Graphics, ByVal tmpArrowHead As mArrowObject.ArrowHead, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal emLineColor As Color, ByVal emLineWeight As Single, ByVal emPenStyle As mObjectCommon.cPenStyle, ByVal tmpPageScale As Single)

        Dim pts(2) As PointF
        Dim x3 As Single, y3 As Single, x4 As Single, y4 As Single, circleRadius As Single
        Dim IsTrianglevalid As Boolean
        Dim pen As Pen = New Pen(emLineColor, emLineWeight)
        Dim sBrush As SolidBrush = New SolidBrush(emLineColor)

        Try

            ' Checked again here so direct callers also skip invisible arrows.
            If emPenStyle = mObjectCommon.cPenStyle.mm_PS_NULL Then Exit Sub

            If tmpArrowHead.tmBeginArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_OpenLine Then

                ' Offsets from GetBeginArrowHead are relative to the start point and are added to
                ' X1, Y1.
                mArrowObject.GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, x3, y3, tmpPageScale, False)
                mArrowObject.GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, x4, y4, tmpPageScale, True)
                x3 = X1 + x3
                y3 = Y1 + y3
                x4 = X1 + x4
                y4 = Y1 + y4

                g.DrawLine(pen, X1, Y1, x3, y3)
                g.DrawLine(pen, X1, Y1, x4, y4)

            ElseIf tmpArrowHead.tmBeginArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_Triangle Then
                mArrowObject.GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, x3, y3, tmpPageScale, False)
                mArrowObject.GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, x4, y4, tmpPageScale, True)
                x3 = X1 + x3
                y3 = Y1 + y3
                x4 = X1 + x4
                y4 = Y1 + y4

                ' The tip is the start point itself; a degenerate triangle is skipped rather than
                ' filled.
                IsTrianglevalid = mArrowDraw.IsTriangleAreaValid(x3, y3, x4, y4, X1, Y1)
                If IsTrianglevalid = False Then Exit Sub

                pts(0).X = x3
                pts(0).Y = y3
                pts(1).X = x4
                pts(1).Y = y4
                pts(2).X = X1
                pts(2).Y = Y1

                g.FillPolygon(sBrush, pts)

            ElseIf tmpArrowHead.tmBeginArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_Circle Then

                ' Half the begin head length gives the radius. The circle is centred on X1, Y1,
                ' and the caller's shaft is not shortened at this end.
                circleRadius = mArrowObject.GetBeginArrowHeadLength(tmpArrowHead, emLineWeight, tmpPageScale) / 2
                g.FillEllipse(sBrush, X1 - circleRadius, Y1 - circleRadius, 2 * circleRadius, 2 * circleRadius)
            End If

        Catch

        Finally
            pen.Dispose()
            sBrush.Dispose()
        End Try

    End Sub

End Module
