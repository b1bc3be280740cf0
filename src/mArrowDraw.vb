' Draws a line object onto a GDI device context as a shaft with optional begin and end heads: open
' barbs, a filled triangle or a circle. DrawArrow scales the object's stored points by the page
' scale and offsets them by an origin, resolves weight and colour from their indexes, and may hand
' the same coordinates to the measurement drawer before calling DrawArrowHead. DrawArrowHead picks
' a branch by the end-head style and, in each of its four branches, calls DrawBeginArrowHead
' first, then draws the shaft and the end head. Barb positions come from mArrowObject as offsets
' that are added to the matching end point. Each pen and brush made here is swapped back out for
' the previous one before DeleteObject frees it.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Drawing

Module mArrowDraw

    ''' <summary>
    ''' Passed unchanged from DrawArrow to ArrowDrawMeasure; nothing in this module branches on its
    ''' value.
    ''' </summary>
    Enum EnumDrawMeasureTarget
        MM_Album = 0
        MM_CommentInfo
    End Enum

    Sub DrawArrow(ByVal pHDC As Integer, ByVal tmpPageScale As Single, ByVal cObject As cLine, ByVal Index As Integer, ByVal ArrowObjNum As Integer, ByVal PicNum As Integer, ByVal DrawMeasureTarget As EnumDrawMeasureTarget, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)
        Dim X1 As Single, Y1 As Single, X2 As Single, Y2 As Single
        Dim emLineWeight As Single
        Dim emLineColor As Integer
        Dim emPenStyle As mObjectCommon.cPenStyle
        Dim tmpArrowHead As mArrowObject.ArrowHead
        With cObject
            ' Device coordinates are the origin plus the stored point times the scale. For
            ' example, PX1 = 40 with scale 2.5 and Xorg = 10 gives X1 = 110.
            X1 = Xorg + .PX1 * tmpPageScale
            Y1 = Yorg + .PY1 * tmpPageScale
            X2 = Xorg + .PX2 * tmpPageScale
            Y2 = Yorg + .PY2 * tmpPageScale

            ' Weight and colour are stored as indexes and resolved once through mObjectDraw here,
            ' so every drawing call below receives plain values.
            emLineWeight = mObjectDraw.retLineWeight(.LineWeightIndex)
            emLineColor = mObjectDraw.retColor(.LineColorIndex)
            emPenStyle = .PenStyle
            tmpArrowHead.tmBeginArrowHeadStyle = .BeginArrowHeadStyle
            tmpArrowHead.tmBeginArrowHeadSize = .BeginArrowHeadSize
            tmpArrowHead.tmEndArrowHeadStyle = .EndArrowHeadStyle
            tmpArrowHead.tmEndArrowHeadSize = .EndArrowHeadSize

            ' The measurement is drawn with the already scaled end points plus the raw origin and
            ' scale. It runs before the pen-style check, so a measured line whose pen style is
            ' null still gets its measurement drawn.
            If .FlagMeasured Then mArrowDrawMeasure.ArrowDrawMeasure(Index, pHDC, X1, Y1, X2, Y2, Xorg, Yorg, PicNum, ArrowObjNum, _
                                                                     .MeasureObjNum, DrawMeasureTarget, tmpPageScale)
        End With
        ' A null pen style skips the shaft and both heads together, since DrawArrowHead is the
        ' only place here where any of them is drawn.
        If emPenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then
            DrawArrowHead(pHDC, tmpArrowHead, emLineWeight, emLineColor, emPenStyle, tmpPageScale, X1, Y1, X2, Y2)
        End If
    End Sub
    ''' <summary>
    ''' Returns False as soon as any two of the three vertices are 2 units apart or closer, and True
    ''' otherwise; only side lengths are measured. Example: (0,0), (2,0), (5,5) fails on the first
    ''' pair because that side is exactly 2.
    ''' </summary>
    Function IsTriangleAreaValid(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, _
                                     ByVal X3 As Single, ByVal Y3 As Single) As Boolean
        If Math.Sqrt((X1 - X2) * (X1 - X2) + (Y1 - Y2) * (Y1 - Y2)) <= 2 Then
            IsTriangleAreaValid = False : Exit Function
        End If
        If Math.Sqrt((X1 - X3) * (X1 - X3) + (Y1 - Y3) * (Y1 - Y3)) <= 2 Then
            IsTriangleAreaValid = False : Exit Function
        End If
        If Math.Sqrt((X3 - X2) * (X3 - X2) + (Y3 - Y2) * (Y3 - Y2)) <= 2 Then
            IsTriangleAreaValid = False : Exit Function
        End If
        IsTriangleAreaValid = True
    End Function
    ''' <summary>
    ''' Coordinates arrive already in device units; tmpPageScale is only forwarded for sizing heads.
    ''' FlagVerify matters only when there is no end head: with it False the begin head is drawn but
    ''' the shaft is not.
    ''' </summary>
    Sub DrawArrowHead(ByVal pHDC As Integer, ByVal tmpArrowHead As mArrowObject.ArrowHead, ByVal emLineWeight As Single, _
            ByVal emLineColor As Integer, ByVal emPenStyle As mObjectCommon.cPenStyle, ByVal tmpPageScale As Single, _
            ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, Optional ByVal FlagVerify As Boolean = True)
        Dim aEndLength As Single, TriangleAPT(2) As Point
        ' A failing GDI or helper call is skipped and drawing carries on with the next statement,
        ' so one bad handle does not stop the rest of the arrow.
        On Error Resume Next
        Dim tmpX2 As Single, tmpY2 As Single, tmpX1 As Single
        Dim arrowSrcX As Single, arrowSrcY As Single, arrowDesX As Single, arrowDesY As Single
        Dim tmpColor As Integer
        Dim hBrush As Integer, OldhBrush As Integer
        Dim PenColor As Integer, hOldPen As Integer
        Dim emCenterX As Single, emCenterY As Single
        Dim handleloop As Integer

        Dim arrowPoint As Point, PC As Point
        ' Each branch draws the begin head before the shaft, so the shaft is painted over it. An
        ' end style that none of the four branches matches draws nothing at all, not even the
        ' begin head.
        If tmpArrowHead.tmEndArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_None Then 'No Arrow
            DrawBeginArrowHead(pHDC, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle, tmpPageScale)
            If FlagVerify Then
                PenColor = mObjectCommon.SetPenStyle(emPenStyle, emLineWeight, emLineColor)
                hOldPen = cAPIFunctions.SelectObject(pHDC, PenColor)
                Call cAPIFunctions.MoveToEx(pHDC, CInt(X1), CInt(Y1), arrowPoint)
                Call cAPIFunctions.LineTo(pHDC, CInt(X2), CInt(Y2))
                cAPIFunctions.SelectObject(pHDC, hOldPen)
                cAPIFunctions.DeleteObject(PenColor)
            End If
        ElseIf tmpArrowHead.tmEndArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_OpenLine Then 'open line Arrow
            DrawBeginArrowHead(pHDC, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle, tmpPageScale)
            PenColor = mObjectCommon.SetPenStyle(emPenStyle, emLineWeight, emLineColor)
            hOldPen = cAPIFunctions.SelectObject(pHDC, PenColor)
            Call cAPIFunctions.MoveToEx(pHDC, CInt(X1), CInt(Y1), arrowPoint)
            Call cAPIFunctions.LineTo(pHDC, CInt(X2), CInt(Y2))

            ' The two calls return the two barb offsets relative to the line end, with the True
            ' flag selecting the second side; adding X2, Y2 turns them into absolute points.
            mArrowObject.GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, arrowSrcX, arrowSrcY, tmpPageScale)
            mArrowObject.GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, arrowDesX, arrowDesY, tmpPageScale, True)
            arrowSrcX = X2 + arrowSrcX : arrowSrcY = Y2 + arrowSrcY
            arrowDesX = X2 + arrowDesX : arrowDesY = Y2 + arrowDesY

            ' Each barb needs its own MoveToEx back to the tip, because LineTo leaves the current
            ' position at the end of the previous segment.
            Call cAPIFunctions.MoveToEx(pHDC, CInt(X2), CInt(Y2), arrowPoint)
            Call cAPIFunctions.LineTo(pHDC, CInt(arrowSrcX), CInt(arrowSrcY))
            Call cAPIFunctions.MoveToEx(pHDC, CInt(X2), CInt(Y2), arrowPoint)
            Call cAPIFunctions.LineTo(pHDC, CInt(arrowDesX), CInt(arrowDesY))

            cAPIFunctions.SelectObject(pHDC, hOldPen)
            cAPIFunctions.DeleteObject(PenColor)
        ElseIf tmpArrowHead.tmEndArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_Triangle Then 'Triangle
            DrawBeginArrowHead(pHDC, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle, tmpPageScale)
            mArrowObject.GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, arrowSrcX, arrowSrcY, tmpPageScale) 'get a arrow head begin point
            mArrowObject.GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, arrowDesX, arrowDesY, tmpPageScale, True) 'get a arrow head end point
            arrowSrcX = X2 + arrowSrcX : arrowSrcY = Y2 + arrowSrcY
            arrowDesX = X2 + arrowDesX : arrowDesY = Y2 + arrowDesY
            'Calc J point  (K = 0.5235987755)
            aEndLength = Math.Sqrt((arrowSrcX - X2) * (arrowSrcX - X2) + (arrowSrcY - Y2) * (arrowSrcY - Y2))
            ' The shaft is pulled back from the tip by the barb length times cos(0.5235987755…),
            ' about 0.866 of it. The shaft then ends that far short of the tip, under the filled
            ' triangle.
            aEndLength = aEndLength * Math.Cos(0.5235987755333333)
            tmpX1 = Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1)) 'SL
            ' The shaft end is the point at distance (length − pullback) from X1 along the line.
            ' Example: (0,0) to (100,0) with pullback 10 ends at (90,0). A zero-length line keeps
            ' the end at X1 to avoid dividing by zero. A pullback longer than the line puts the
            ' end behind X1.
            If tmpX1 <> 0 Then
                tmpX2 = X1 + (X2 - X1) * (tmpX1 - aEndLength) / tmpX1
                tmpY2 = Y1 + (Y2 - Y1) * (tmpX1 - aEndLength) / tmpX1
            Else
                tmpX2 = X1 : tmpY2 = Y1
            End If
            'Draw line
            PenColor = mObjectCommon.SetPenStyle(emPenStyle, emLineWeight, emLineColor)
            ' The styled pen is used only for the shaft; the triangle below gets its own pens.
            hOldPen = cAPIFunctions.SelectObject(pHDC, PenColor)
            Call cAPIFunctions.MoveToEx(pHDC, CInt(X1), CInt(Y1), arrowPoint)
            Call cAPIFunctions.LineTo(pHDC, CInt(tmpX2), CInt(tmpY2))
            cAPIFunctions.SelectObject(pHDC, hOldPen)
            cAPIFunctions.DeleteObject(PenColor)

            '(2) paint triangle
            For handleloop = 1 To 2
                ' Pass 1 outlines and fills the triangle in the system control colour, and pass 2
                ' does the same in the line colour. ExtFloodFill with FLOODFILLBORDER stops only
                ' at pixels of the border colour. Pass 1 therefore overwrites any line-coloured
                ' pixels already inside the outline, which would otherwise halt the second fill
                ' early.
                If handleloop = 1 Then
                    tmpColor = cAlbum2.FromColor(SystemColors.Control)
                Else
                    tmpColor = emLineColor
                End If
                ' A solid 1-pixel pen in exactly tmpColor gives the flood fill an unbroken border
                ' of the colour it stops at.
                PenColor = cAPIFunctions.CreatePen(DRGDefine.PS_SOLID, 1, tmpColor) 'PS_SOLID
                hOldPen = cAPIFunctions.SelectObject(pHDC, PenColor)
                Call cAPIFunctions.MoveToEx(pHDC, CInt(X2), CInt(Y2), arrowPoint)
                Call cAPIFunctions.LineTo(pHDC, CInt(arrowSrcX), CInt(arrowSrcY))
                Call cAPIFunctions.LineTo(pHDC, CInt(arrowDesX), CInt(arrowDesY))
                Call cAPIFunctions.LineTo(pHDC, CInt(X2), CInt(Y2))

                ' The brush selected here is what ExtFloodFill paints with; the fill spreads out
                ' from the centroid of the three points.
                hBrush = cAPIFunctions.CreateSolidBrush(tmpColor)
                OldhBrush = cAPIFunctions.SelectObject(pHDC, hBrush)
                emCenterX = (arrowSrcX + arrowDesX + X2) / 3
                emCenterY = (arrowSrcY + arrowDesY + Y2) / 3
                ' A side of 2 units or less ends the whole Sub after releasing this pass's pen and
                ' brush. A failure in pass 1 therefore also skips pass 2, and only the
                ' control-colour outline remains.
                If Not IsTriangleAreaValid(arrowSrcX, arrowSrcY, arrowDesX, arrowDesY, X2, Y2) Then
                    cAPIFunctions.SelectObject(pHDC, hOldPen)
                    cAPIFunctions.DeleteObject(PenColor)

                    cAPIFunctions.SelectObject(pHDC, OldhBrush)
                    cAPIFunctions.DeleteObject(hBrush)
                    Exit Sub
                End If

                ' The vertices are stored in integer Points, so the inside test works on rounded
                ' coordinates. The fill runs only when IsPointInPolygon reports the rounded
                ' centroid as inside (nonzero).
                TriangleAPT(0).X = arrowSrcX : TriangleAPT(0).Y = arrowSrcY
                TriangleAPT(1).X = arrowDesX : TriangleAPT(1).Y = arrowDesY
                TriangleAPT(2).X = X2 : TriangleAPT(2).Y = Y2
                PC.X = emCenterX : PC.Y = emCenterY
                If cDrawPicture.IsPointInPolygon(PC, 3, TriangleAPT(0)) <> 0 Then
                    Call cAPIFunctions.ExtFloodFill(pHDC, CInt(emCenterX), CInt(emCenterY), tmpColor, GDI_EXTFLOODFILL.FLOODFILLBORDER)
                End If

                cAPIFunctions.SelectObject(pHDC, hOldPen)
                cAPIFunctions.DeleteObject(PenColor)

                cAPIFunctions.SelectObject(pHDC, OldhBrush)
                cAPIFunctions.DeleteObject(hBrush)
            Next
        ElseIf tmpArrowHead.tmEndArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_Circle Then 'Circle
            DrawBeginArrowHead(pHDC, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle, tmpPageScale)

            ' The circle's radius is half the end-head length, and the shaft is pulled back by
            ' that radius so it stops at the circle's edge. For example, a 100-unit line with
            ' radius 5 ends 95 units from X1.
            aEndLength = mArrowObject.GetEndArrowHeadLength(tmpArrowHead, emLineWeight, tmpPageScale) / 2
            tmpX1 = Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1)) 'SL
            If tmpX1 <> 0 Then
                tmpX2 = X1 + (X2 - X1) * (tmpX1 - aEndLength) / tmpX1
                tmpY2 = Y1 + (Y2 - Y1) * (tmpX1 - aEndLength) / tmpX1
            Else
                tmpX2 = X1 : tmpY2 = Y1
            End If
            'Draw line
            PenColor = mObjectCommon.SetPenStyle(emPenStyle, emLineWeight, emLineColor)
            hOldPen = cAPIFunctions.SelectObject(pHDC, PenColor)
            Call cAPIFunctions.MoveToEx(pHDC, CInt(X1), CInt(Y1), arrowPoint)
            Call cAPIFunctions.LineTo(pHDC, CInt(tmpX2), CInt(tmpY2))
            cAPIFunctions.SelectObject(pHDC, hOldPen)
            cAPIFunctions.DeleteObject(PenColor)

            ' The end circle is drawn only for a non-null pen style. This repeats DrawArrow's
            ' check for callers that reach DrawArrowHead directly.
            If emPenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then
                For handleloop = 1 To 2
                    ' Uses the same control-colour then line-colour two-pass scheme as the
                    ' triangle, with a solid pen of the line weight for the ellipse outline.
                    If handleloop = 1 Then
                        tmpColor = cAlbum2.FromColor(SystemColors.Control)
                    Else
                        tmpColor = emLineColor
                    End If
                    PenColor = mObjectCommon.SetPenStyle(mObjectCommon.cPenStyle.mm_PS_SOLID, emLineWeight, tmpColor)
                    hOldPen = cAPIFunctions.SelectObject(pHDC, PenColor)
                    cAPIFunctions.Ellipse(pHDC, CInt(X2 - aEndLength), CInt(Y2 - aEndLength), CInt(X2 + aEndLength), CInt(Y2 + aEndLength))

                    hBrush = cAPIFunctions.CreateSolidBrush(tmpColor)
                    OldhBrush = cAPIFunctions.SelectObject(pHDC, hBrush)
                    ' The centre flood fill runs only for a radius of at least 2; smaller circles
                    ' get just the Ellipse call.
                    If aEndLength >= 2.0# Then
                        cAPIFunctions.ExtFloodFill(pHDC, CInt(X2), CInt(Y2), tmpColor, GDI_EXTFLOODFILL.FLOODFILLBORDER)
                    End If
                    cAPIFunctions.SelectObject(pHDC, hOldPen)
                    cAPIFunctions.DeleteObject(PenColor)

                    cAPIFunctions.SelectObject(pHDC, OldhBrush)
                    cAPIFunctions.DeleteObject(hBrush)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the end-head drawing at X1, Y1 but never draws the shaft, which the caller draws
    ''' afterwards. Styles other than open line, triangle and circle draw nothing here.
    ''' </summary>
    Sub DrawBeginArrowHead(ByVal pHDC As Integer, ByVal tmpArrowHead As mArrowObject.ArrowHead, ByVal X1 As Single, ByVal Y1 As Single, _
           ByVal X2 As Single, ByVal Y2 As Single, ByVal emLineColor As Integer, ByVal emLineWeight As Single, _
           ByVal emPenStyle As mObjectCommon.cPenStyle, ByVal tmpPageScale As Single)
        Dim arrowSrcX As Single, arrowSrcY As Single, arrowDesX As Single, arrowDesY As Single
        Dim hBrush As Integer, OldhBrush As Integer
        Dim PenColor As Integer, hOldPen As Integer
        Dim emLogBrush As mObjectCommon.LOGBRUSH
        Dim emCenterX As Single, emCenterY As Single
        Dim emArcR As Single
        Dim handleloop As Integer
        Dim tmpColor As Integer
        Dim arrowPoint As Point

        If tmpArrowHead.tmBeginArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_OpenLine Then 'open line
            ' The offsets are relative to the start point, so X1, Y1 is added; the True call gives
            ' the opposite barb.
            mArrowObject.GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, arrowSrcX, arrowSrcY, tmpPageScale) 'get a arrow head begin point
            mArrowObject.GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, arrowDesX, arrowDesY, tmpPageScale, True) 'get a arrow head end point
            arrowSrcX = X1 + arrowSrcX : arrowSrcY = Y1 + arrowSrcY
            arrowDesX = X1 + arrowDesX : arrowDesY = Y1 + arrowDesY
            'Draw a cut line
            PenColor = mObjectCommon.SetPenStyle(emPenStyle, emLineWeight, emLineColor)
            hOldPen = cAPIFunctions.SelectObject(pHDC, PenColor)
            Call cAPIFunctions.MoveToEx(pHDC, CInt(X1), CInt(Y1), arrowPoint)
            Call cAPIFunctions.LineTo(pHDC, CInt(arrowSrcX), CInt(arrowSrcY))
            Call cAPIFunctions.MoveToEx(pHDC, CInt(X1), CInt(Y1), arrowPoint)
            Call cAPIFunctions.LineTo(pHDC, CInt(arrowDesX), CInt(arrowDesY))
            cAPIFunctions.SelectObject(pHDC, hOldPen)
            cAPIFunctions.DeleteObject(PenColor)
        ElseIf tmpArrowHead.tmBeginArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_Triangle Then 'Triangle
            mArrowObject.GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, arrowSrcX, arrowSrcY, tmpPageScale) 'get a arrow head begin point
            mArrowObject.GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, arrowDesX, arrowDesY, tmpPageScale, True) 'get a arrow head end point
            arrowSrcX = X1 + arrowSrcX : arrowSrcY = Y1 + arrowSrcY
            arrowDesX = X1 + arrowDesX : arrowDesY = Y1 + arrowDesY
            'Draw a triangle
            For handleloop = 1 To 2
                ' Same control-colour then line-colour flood-fill passes as the end triangle, but
                ' the fill starts at the centroid without the point-in-polygon test.
                If handleloop = 1 Then
                    tmpColor = cAlbum2.FromColor(SystemColors.Control)
                Else
                    tmpColor = emLineColor
                End If
                PenColor = cAPIFunctions.CreatePen(DRGDefine.PS_SOLID, 1, tmpColor) 'PS_SOLID
                hOldPen = cAPIFunctions.SelectObject(pHDC, PenColor)
                Call cAPIFunctions.MoveToEx(pHDC, CInt(X1), CInt(Y1), arrowPoint)
                Call cAPIFunctions.LineTo(pHDC, CInt(arrowSrcX), CInt(arrowSrcY))
                Call cAPIFunctions.LineTo(pHDC, CInt(arrowDesX), CInt(arrowDesY))
                Call cAPIFunctions.LineTo(pHDC, CInt(X1), CInt(Y1))

                hBrush = cAPIFunctions.CreateSolidBrush(tmpColor)
                OldhBrush = cAPIFunctions.SelectObject(pHDC, hBrush)
                emCenterX = (arrowSrcX + arrowDesX + X1) / 3
                emCenterY = (arrowSrcY + arrowDesY + Y1) / 3
                ' Exit Sub leaves only this routine, so the caller still draws the shaft and end
                ' head even when the begin triangle is too small to fill.
                If Not IsTriangleAreaValid(arrowSrcX, arrowSrcY, arrowDesX, arrowDesY, X1, Y1) Then
                    cAPIFunctions.SelectObject(pHDC, hOldPen)
                    cAPIFunctions.DeleteObject(PenColor)

                    cAPIFunctions.SelectObject(pHDC, OldhBrush)
                    cAPIFunctions.DeleteObject(hBrush)
                    Exit Sub
                End If
                Call cAPIFunctions.ExtFloodFill(pHDC, CInt(emCenterX), CInt(emCenterY), tmpColor, GDI_EXTFLOODFILL.FLOODFILLBORDER)
                cAPIFunctions.SelectObject(pHDC, hOldPen)
                cAPIFunctions.DeleteObject(PenColor)

                cAPIFunctions.SelectObject(pHDC, OldhBrush)
                cAPIFunctions.DeleteObject(hBrush)
            Next
        ElseIf tmpArrowHead.tmBeginArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_Circle Then
            'Draw a ellipse
            emArcR = mArrowObject.GetBeginArrowHeadLength(tmpArrowHead, emLineWeight, tmpPageScale) / 2
            ' No flood fill is needed here: Ellipse fills the circle with this solid brush in the
            ' line colour and outlines it with a 1-pixel pen of the same colour. lbHatch has no
            ' effect on a solid brush.
            emLogBrush.lbStyle = BrushStyle.BS_SOLID
            emLogBrush.lbColor = emLineColor
            emLogBrush.lbHatch = HatchStyles.HS_HORIZONTAL
            hBrush = mObjectCommon.CreateBrushIndirect(emLogBrush)
            OldhBrush = cAPIFunctions.SelectObject(pHDC, hBrush)
            PenColor = mObjectCommon.SetPenStyle(mObjectCommon.cPenStyle.mm_PS_SOLID, 1, emLineColor)
            hOldPen = cAPIFunctions.SelectObject(pHDC, PenColor)
            ' The bounding box spans emArcR on each side of X1, Y1. Unlike the end circle, the
            ' shaft is not shortened for a begin circle.
            cAPIFunctions.Ellipse(pHDC, CInt(X1 - emArcR), CInt(Y1 - emArcR), CInt(X1 + emArcR), CInt(Y1 + emArcR))
            ' The old pen and brush are reselected before deletion, because a GDI object should
            ' not be deleted while it is selected into a device context.
            cAPIFunctions.SelectObject(pHDC, hOldPen)
            cAPIFunctions.DeleteObject(PenColor)

            cAPIFunctions.SelectObject(pHDC, OldhBrush)
            cAPIFunctions.DeleteObject(hBrush)
        End If


    End Sub
End Module
