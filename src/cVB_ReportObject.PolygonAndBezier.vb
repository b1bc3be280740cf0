' Renders a polygon or poly-line object from the report model onto the canvas of one report sheet
' cell, including its fill and optional arrowheads at both ends. VBReportDrawPolygon is the entry
' point. It picks the colour and pen width, then draws either a smoothed curve through
' VBReportDrawBezier or straight segments between rotated points, and then closes or fills the
' shape. For open shapes it draws two short extra segments that carry the start and finish
' line-end styles, finding their inner point on a curve through VBReportGetArrowHeadOnBezierCurve
' and VBReportGetArrowHeadPos. Coordinates go from stored pixel units, through Xorg/Yorg plus the
' CPixelToMill factors, to the canvas via the CMillToTwip factors, and each point is also passed
' to PreviewObjectPositioning in the intermediate units.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module cVB_ReportObject
    ''' <summary>
    ''' Draws one cPolygon at the cell (ColObject, RowObject), offset by Xorg/Yorg; Index and PicNum
    ''' are only forwarded to PreviewObjectPositioning and VBReportDrawBezier.
    ''' </summary>
    Private Sub VBReportDrawPolygon(ByVal ColObject As Integer, ByVal RowObject As Integer, ByVal cObject As cPolygon, ByVal Xorg As Single, ByVal Yorg As Single, ByVal Index As Integer, ByVal PicNum As Integer)
        Dim teLineEndStartStyle As Integer
        Dim teLineEndFinishStyle As Integer
        Dim teRed As Integer
        Dim teLineStyle As Integer, teLineWeightThin As Integer
        Dim i As Integer
        Dim Xhead As Single, Yhead As Single, X1 As Single, Y1 As Single, X2 As Single, Y2 As Single
        Dim X0 As Single, Y0 As Single
        Dim ArrowHeadVector As mPolygonObject.Vector2f
        Dim XlsCell As XlsxReport.IXlsCell

        ' When the pen is null, teRed falls back to the fill colour, so any outline segments still
        ' drawn blend with the fill.
        teRed = retColor(cObject.LineColorIndex)
        If cObject.PenStyle = cPenStyle.mm_PS_NULL Then
            teRed = retColor(cObject.BackColorIndex)
        End If

        teLineStyle = GetVBReportPenStyle(cObject)

        ' No pen and no fill (-1) leaves nothing visible, so the method exits before the cell is
        ' fetched.
        If cObject.PenStyle = cPenStyle.mm_PS_NULL And cObject.BackColorIndex = -1 Then
            Exit Sub
        End If

        ' Pen width in twips, rounded to an integer; for example 0.75 pt at the standard 20 twips
        ' per point gives 15.
        teLineWeightThin = Math.Round(retLineWeight(cObject.LineWeightIndex) * CPointToTwip)

        XlsCell = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject)
        ' Curved poly-lines are smoothed by VBReportDrawBezier; every other kind is drawn as
        ' straight segments through its stored points in order.
        If cObject.FreeFormType = mPolygonObject.EnumFreeFormType.mm_PolyLine And cObject.PolyLineType = mPolygonObject.EnumPolyLineType.mm_LineTypeCurve Then
            VBReportDrawBezier(cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject), Index, cObject, teLineStyle, teLineWeightThin, teRed, Xorg, Yorg, PicNum)
            If cObject.BackColorIndex <> -1 Then
                XlsCell.Canvas.FillColor(retColor(cObject.BackColorIndex), cObject.FlagAlphaBlend)
            End If
        Else
            With cObject
                ' Each stored point is first rotated by the object's rotation, then offset by
                ' Xorg/Yorg and scaled; the canvas calls apply a further twip conversion.
                mPolygonObject.GetPolygonRotatedXY(.PX(0), .PY(0), X0, Y0, cObject, cObject.rotation)
                X1 = Xorg + X0 * CPixelToMillX
                Y1 = Yorg + Y0 * CPixelToMillY

                ' Xhead/Yhead hold the previous point so each PreviewObjectPositioning call gets a
                ' whole segment; the polygon closing step below also reads them as the last drawn
                ' point.
                Xhead = X1
                Yhead = Y1

                PreviewObjectPositioning(Index, X1, Y1, 0, 0, False, PicNum)

                ' MoveTo starts the path at point 0, and each LineTo below extends it from the
                ' previous point.
                XlsCell.Canvas.MoveTo(X1 * CMillToTwipX, Y1 * CMillToTwipY)
                For i = 1 To .NumPoint - 1
                    mPolygonObject.GetPolygonRotatedXY(.PX(i), .PY(i), X0, Y0, cObject, cObject.rotation)
                    X1 = Xorg + X0 * CPixelToMillX
                    Y1 = Yorg + Y0 * CPixelToMillY

                    PreviewObjectPositioning(Index, Xhead, Yhead, X1, Y1, False, PicNum)
                    Xhead = X1
                    Yhead = Y1

                    'Draw the Line segments from start arrow tip to the end arrow tip

                    XlsCell.Canvas.LineTo(X1 * CMillToTwipX, Y1 * CMillToTwipY, teLineStyle, teLineWeightThin, teRed)
                Next i

                ' A closed free-hand poly-line gets one more segment back to point 0, using its
                ' stored coordinates without the rotation step.
                If .FreeFormType = mPolygonObject.EnumFreeFormType.mm_PolyLine AndAlso .PolyLineType = mPolygonObject.EnumPolyLineType.mm_LineTypeFreeHand Then
                    If .FlagClosedCurve = True Then
                        X1 = Xorg + .PX(0) * CPixelToMillX
                        Y1 = Yorg + .PY(0) * CPixelToMillY

                        PreviewObjectPositioning(Index, X1, Y1, 0, 0, False, PicNum)

                        XlsCell.Canvas.LineTo(X1 * CMillToTwipX, Y1 * CMillToTwipY, teLineStyle, teLineWeightThin, teRed)
                    End If
                End If

                ' The fill is applied after the outline path is complete.
                If cObject.BackColorIndex <> -1 Then
                    XlsCell.Canvas.FillColor(retColor(cObject.BackColorIndex), cObject.FlagAlphaBlend)
                End If
            End With
        End If

        ' Polygons are closed by a final segment from the last drawn point back to the rotated
        ' point 0 and then filled; they get no arrowheads.
        If cObject.FreeFormType = mPolygonObject.EnumFreeFormType.mm_Polygon Then
            mPolygonObject.GetPolygonRotatedXY(cObject.PX(0), cObject.PY(0), X0, Y0, cObject, cObject.rotation)
            X1 = Xorg + X0 * CPixelToMillX
            Y1 = Yorg + Y0 * CPixelToMillY

            PreviewObjectPositioning(Index, Xhead, Yhead, X1, Y1, False, PicNum)

            XlsCell.Canvas.LineTo(X1 * CMillToTwipX, Y1 * CMillToTwipY, teLineStyle, teLineWeightThin, teRed)

            If cObject.BackColorIndex <> -1 Then
                XlsCell.Canvas.FillColor(retColor(cObject.BackColorIndex), cObject.FlagAlphaBlend)
            End If

        Else
            ' Open shapes: build the start and finish line-end styles. The base number from the
            ' head style is combined with size bits by Or, and Small adds nothing; for example
            ' Triangle with Big gives 1 Or &H80 Or &H20.
            teLineEndStartStyle = 0
            teLineEndFinishStyle = 0

            'Start Arrow
            Select Case cObject.BeginArrowHeadStyle
                Case mArrowObject.EnumArrowHeadStyle.mm_OpenLine
                    teLineEndStartStyle = 5
                Case mArrowObject.EnumArrowHeadStyle.mm_Triangle
                    teLineEndStartStyle = 1
                Case mArrowObject.EnumArrowHeadStyle.mm_Circle
                    teLineEndStartStyle = 4
                Case mArrowObject.EnumArrowHeadStyle.mm_None
                    teLineEndStartStyle = 0
            End Select

            Select Case cObject.BeginArrowHeadSize
                Case mArrowObject.EnumArrowHeadSize.mm_Small
                    teLineEndStartStyle = teLineEndStartStyle Or &H0 Or &H0
                Case mArrowObject.EnumArrowHeadSize.mm_Medium
                    teLineEndStartStyle = teLineEndStartStyle Or &H40 Or &H10
                Case mArrowObject.EnumArrowHeadSize.mm_Big
                    teLineEndStartStyle = teLineEndStartStyle Or &H80 Or &H20
            End Select

            'End Arrow
            Select Case cObject.EndArrowHeadStyle
                Case mArrowObject.EnumArrowHeadStyle.mm_OpenLine
                    teLineEndFinishStyle = 5
                Case mArrowObject.EnumArrowHeadStyle.mm_Triangle
                    teLineEndFinishStyle = 1
                Case mArrowObject.EnumArrowHeadStyle.mm_Circle
                    teLineEndFinishStyle = 4
                Case mArrowObject.EnumArrowHeadStyle.mm_None
                    teLineEndFinishStyle = 0
            End Select

            Select Case cObject.EndArrowHeadSize
                Case mArrowObject.EnumArrowHeadSize.mm_Small
                    teLineEndFinishStyle = teLineEndFinishStyle Or &H0 Or &H0
                Case mArrowObject.EnumArrowHeadSize.mm_Medium
                    teLineEndFinishStyle = teLineEndFinishStyle Or &H40 Or &H10
                Case mArrowObject.EnumArrowHeadSize.mm_Big
                    teLineEndFinishStyle = teLineEndFinishStyle Or &H80 Or &H20
            End Select

            ' Closed or filled shapes never carry line ends, so both styles are reset to 0 even
            ' when arrowheads are set on the object.
            If cObject.FlagClosedCurve = True Then
                teLineEndStartStyle = 0
                teLineEndFinishStyle = 0
            ElseIf cObject.BackColorIndex <> -1 Then
                teLineEndStartStyle = 0
                teLineEndFinishStyle = 0
            End If
            XlsCell = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject)

            With cObject
                ' X2/Y2 is the start endpoint and X1/Y1 below is an inner point; a short segment
                ' from X1 to X2 carries the start line end at X2.
                mPolygonObject.GetPolygonRotatedXY(.PX(0), .PY(0), X0, Y0, cObject, cObject.rotation)
                X2 = (Xorg + X0 * CPixelToMillX)
                Y2 = (Yorg + Y0 * CPixelToMillY)

                ' Poly-lines use point 1 as the inner point, or point 0 again when there is only
                ' one point.
                If .PolyLineType = mPolygonObject.EnumPolyLineType.mm_LineTypePolyLine Then
                    If .NumPoint > 1 Then
                        i = 1
                    Else
                        i = 0
                    End If
                    mPolygonObject.GetPolygonRotatedXY(.PX(i), .PY(i), X0, Y0, cObject, cObject.rotation)
                    X1 = (Xorg + X0 * CPixelToMillX)
                    Y1 = (Yorg + Y0 * CPixelToMillY)
                ' Curves take the inner point on the first curved span near its start; with two
                ' points the other endpoint is used unrotated, and with one point the stored point
                ' 0 is used as is.
                ElseIf .PolyLineType = mPolygonObject.EnumPolyLineType.mm_LineTypeCurve Then
                    If .NumPoint >= 3 Then
                        ArrowHeadVector = VBReportGetArrowHeadOnBezierCurve(.Point(0), .Point(1), .Point(2), Xorg, Yorg, True)
                    ElseIf .NumPoint >= 2 Then
                        ArrowHeadVector.x = Xorg + .PX(1) * CPixelToMillX
                        ArrowHeadVector.y = Yorg + .PY(1) * CPixelToMillY
                    Else
                        ArrowHeadVector = .Point(0)
                    End If
                    X1 = ArrowHeadVector.x
                    Y1 = ArrowHeadVector.y
                Else    'PolyLine Type Straight
                    ' Straight type: the inner index comes from GetBeginArrowHeadIndex, clamped to
                    ' the last point so the array read stays in range.
                    i = mPolygonDraw.GetBeginArrowHeadIndex(cObject)
                    If i > .NumPoint - 1 Then i = .NumPoint - 1
                    mPolygonObject.GetPolygonRotatedXY(.PX(i), .PY(i), X0, Y0, cObject, cObject.rotation)
                    X1 = (Xorg + X0 * CPixelToMillX)
                    Y1 = (Yorg + Y0 * CPixelToMillY)
                End If
                PreviewObjectPositioning(Index, X1, Y1, X2, Y2, False, PicNum)

                ' The end segments are drawn with line style 0 and the real line colour, only when
                ' a pen exists; the last argument carries the line-end style.
                If .PenStyle <> cPenStyle.mm_PS_NULL Then
                    XlsCell.Canvas.MoveTo(X1 * CMillToTwipX, Y1 * CMillToTwipY)
                    XlsCell.Canvas.LineTo(X2 * CMillToTwipX, Y2 * CMillToTwipY, CType(0, XlsxReport.XLSX_SHAPELINESTYLE), teLineWeightThin, retColor(cObject.LineColorIndex), , teLineEndStartStyle)
                End If


                ' The finish end mirrors the start: the inner point is point NumPoint-2 (or the
                ' last point if there is only one), and X2/Y2 below is the rotated last point.
                If .PolyLineType = mPolygonObject.EnumPolyLineType.mm_LineTypePolyLine Then
                    If .NumPoint > 1 Then
                        i = .NumPoint - 2
                    Else
                        i = .NumPoint - 1
                    End If
                    mPolygonObject.GetPolygonRotatedXY(.PX(i), .PY(i), X0, Y0, cObject, cObject.rotation)
                    X1 = (Xorg + X0 * CPixelToMillX)
                    Y1 = (Yorg + Y0 * CPixelToMillY)
                ElseIf .PolyLineType = mPolygonObject.EnumPolyLineType.mm_LineTypeCurve Then
                    If .NumPoint >= 3 Then
                        ' Curves pass the last three points; with two points the inner point is
                        ' point 0, unrotated.
                        ArrowHeadVector = VBReportGetArrowHeadOnBezierCurve(.Point(.NumPoint - 3), .Point(.NumPoint - 2), .Point(.NumPoint - 1), Xorg, Yorg, False)
                    ElseIf .NumPoint >= 2 Then
                        ArrowHeadVector.x = Xorg + .PX(.NumPoint - 2) * CPixelToMillX
                        ArrowHeadVector.y = Yorg + .PY(.NumPoint - 2) * CPixelToMillY
                    Else
                        ArrowHeadVector = .Point(.NumPoint - 1)
                    End If
                    X1 = ArrowHeadVector.x
                    Y1 = ArrowHeadVector.y
                Else
                    ' Straight type: GetEndArrowHeadIndex, clamped to no lower than 0.
                    i = mPolygonDraw.GetEndArrowHeadIndex(cObject)
                    If i < 0 Then i = 0
                    mPolygonObject.GetPolygonRotatedXY(.PX(i), .PY(i), X0, Y0, cObject, cObject.rotation)
                    X1 = (Xorg + X0 * CPixelToMillX)
                    Y1 = (Yorg + Y0 * CPixelToMillY)
                End If
                mPolygonObject.GetPolygonRotatedXY(.PX(.NumPoint - 1), .PY(.NumPoint - 1), X0, Y0, cObject, cObject.rotation)
                X2 = (Xorg + X0 * CPixelToMillX)
                Y2 = (Yorg + Y0 * CPixelToMillY)

                PreviewObjectPositioning(Index, X1, Y1, X2, Y2, False, PicNum)

                If .PenStyle <> cPenStyle.mm_PS_NULL Then
                    XlsCell.Canvas.MoveTo(X1 * CMillToTwipX, Y1 * CMillToTwipY)
                    XlsCell.Canvas.LineTo(X2 * CMillToTwipX, Y2 * CMillToTwipY, CType(0, XlsxReport.XLSX_SHAPELINESTYLE), teLineWeightThin, retColor(cObject.LineColorIndex), , teLineEndFinishStyle)
                End If

            End With
            XlsCell = Nothing

        End If

        XlsCell = Nothing
    End Sub

    ''' <summary>
    ''' Draws a smoothed curve through the object's points as chained curve spans, each sampled at
    ''' steps of dt and joined with LineTo. Open curves have NumPoint-1 spans and closed ones have
    ''' NumPoint spans.
    ''' </summary>
    Sub VBReportDrawBezier(ByVal XlsxCell As XlsxReport.IXlsCell, ByVal Index As Integer, ByVal objClass As cPolygon, ByVal emPenStyle As Integer, ByVal emLineWeight As Integer, ByVal emLineColor As Integer, ByVal Xorg As Single, ByVal Yorg As Single, ByVal PicNum As Integer)
        ' The tension ratio from GetTension is passed to GetControlPoints for every span.
        Dim tensionratio As Single = GetTension()

        Dim i As Integer
        Dim p1 As mPolygonObject.Vector2f, p2 As mPolygonObject.Vector2f, p3 As mPolygonObject.Vector2f, p4 As mPolygonObject.Vector2f
        Dim t As Single, dt As Single
        Dim LastIndex As Integer, Dindex As Integer
        Dim X As Single, Y As Single
        Dim strPoints() As mPolygonObject.Vector2f

        With objClass
            ' Fewer than two points give no span, so nothing is drawn.
            If .NumPoint <= 1 Then Exit Sub

            ' Dindex stays 0 for open curves and is NumPoint for closed ones, and both go to
            ' GetControlPoints with the span index i. For 4 points, an open curve runs i = 0..2
            ' and a closed one i = 0..3.
            If objClass.FlagClosedCurve = False Then
                LastIndex = .NumPoint - 2
            Else
                LastIndex = .NumPoint - 1
                Dindex = .NumPoint
            End If

            'Collect control points.
            ReDim strPoints(.NumPoint - 1)
            ' The points are copied into a zero-based array of size NumPoint so that
            ' GetControlPoints can index them.
            Dim PointIdx As Integer
            For PointIdx = 0 To UBound(strPoints)
                strPoints(PointIdx) = .Point(PointIdx)
            Next PointIdx

            For i = 0 To LastIndex
                'Get the control points.
                mPolygonObject.GetControlPoints(strPoints, objClass.FlagClosedCurve, i, Dindex, tensionratio, p1, p2, p3, p4)

                ' All four control points move from pixel units into report units before sampling,
                ' so the step and the canvas conversion work on the same scale.
                p1.x = Xorg + p1.x * CPixelToMillX
                p1.y = Yorg + p1.y * CPixelToMillY
                PreviewObjectPositioning(Index, p1.x, p1.y, 0, 0, False, PicNum)

                p2.x = Xorg + p2.x * CPixelToMillX
                p2.y = Yorg + p2.y * CPixelToMillY
                PreviewObjectPositioning(Index, p2.x, p2.y, 0, 0, False, PicNum)

                p3.x = Xorg + p3.x * CPixelToMillX
                p3.y = Yorg + p3.y * CPixelToMillY
                PreviewObjectPositioning(Index, p3.x, p3.y, 0, 0, False, PicNum)

                p4.x = Xorg + p4.x * CPixelToMillX
                p4.y = Yorg + p4.y * CPixelToMillY
                PreviewObjectPositioning(Index, p4.x, p4.y, 0, 0, False, PicNum)

                ' Sampling starts at m_start_t. The path is started with MoveTo only for the first
                ' span, so later spans continue the same path from where the previous one stopped.
                t = m_start_t

                X = GetX(t, p1.x, p2.x, p3.x, p4.x)
                Y = GetY(t, p1.y, p2.y, p3.y, p4.y)

                If i = 0 Then
                    XlsxCell.Canvas.MoveTo(X * CMillToTwipX, Y * CMillToTwipY)
                End If

                ' The step depends on the span's endpoints through Getdt, so spans of different
                ' lengths can get different sample counts.
                dt = Getdt(p1, p4)

                t = t + dt
                ' Only samples strictly below m_stop_t are drawn, and each one becomes one
                ' straight piece.
                Do While t < m_stop_t

                    X = GetX(t, p1.x, p2.x, p3.x, p4.x)
                    Y = GetY(t, p1.y, p2.y, p3.y, p4.y)

                    XlsxCell.Canvas.LineTo(X * CMillToTwipX, Y * CMillToTwipY, emPenStyle, emLineWeight, emLineColor)

                    t = t + dt
                Loop
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Builds a single curved span near one end of a curve from three consecutive stored points in
    ''' pixel units, and returns the inner arrowhead point found on it. With FlagHeadOrFoot True the
    ''' span runs from mPoint1 to mPoint2; otherwise it runs from mPoint2 to mPoint3.
    ''' </summary>
    Private Function VBReportGetArrowHeadOnBezierCurve(ByVal mPoint1 As mPolygonObject.Vector2f, ByVal mPoint2 As mPolygonObject.Vector2f, ByVal mPoint3 As mPolygonObject.Vector2f, ByVal Xorg As Single, ByVal Yorg As Single, ByVal FlagHeadOrFoot As Boolean) As mPolygonObject.Vector2f

        Dim tensionratio As Single = GetTension()

        Dim BpointFwd As mPolygonObject.Vector2f
        Dim BpointBwd As mPolygonObject.Vector2f
        Dim actualPoint0 As mPolygonObject.Vector2f
        Dim actualPoint3 As mPolygonObject.Vector2f

        Dim tempPoint As mPolygonObject.Vector2f
        Dim tempPoint1 As mPolygonObject.Vector2f
        Dim tempPoint2 As mPolygonObject.Vector2f
        Dim tempPoint3 As mPolygonObject.Vector2f

        'Get b formula vector Forward & backward.
        Dim vectorb1 As mPolygonObject.Vector2f
        Dim vectorb2 As mPolygonObject.Vector2f

        'Get temporary points.
        If FlagHeadOrFoot Then
            ' Head: the first control point is mPoint1 + tension*(mPoint2 - mPoint1), and the
            ' second works out to mPoint2 - tension*(mPoint3 - mPoint1). With (0,0), (10,0),
            ' (20,10) and tension 0.25 these are (2.5,0) and (5,-2.5).
            tempPoint = mPoint1
            tempPoint1 = mPoint1
            tempPoint2 = mPoint2
            tempPoint3 = mPoint3

            'Copy and save temporary points temporaryly
            actualPoint0 = mPoint1
            actualPoint3 = mPoint2

            'Get B Points.
            vectorb1.x = tempPoint2.x - tempPoint.x
            vectorb1.y = tempPoint2.y - tempPoint.y
            BpointFwd.x = tempPoint1.x + tensionratio * vectorb1.x
            BpointFwd.y = tempPoint1.y + tensionratio * vectorb1.y
            BpointBwd = mPoint1
        Else
            ' Foot: the first control point is mPoint2 + tension*(mPoint3 - mPoint1). Since
            ' tempPoint2 and tempPoint3 are both mPoint3, the second is mPoint3 - tension*(mPoint3
            ' - mPoint2).
            tempPoint = mPoint1
            tempPoint1 = mPoint2
            tempPoint2 = mPoint3
            tempPoint3 = mPoint3

            'Copy and save temporary points temporaryly
            actualPoint0 = mPoint2
            actualPoint3 = mPoint3

            'Get B Points.
            vectorb1.x = tempPoint2.x - tempPoint.x
            vectorb1.y = tempPoint2.y - tempPoint.y
            BpointFwd.x = tempPoint1.x + tensionratio * vectorb1.x
            BpointFwd.y = tempPoint1.y + tensionratio * vectorb1.y
            BpointBwd = mPoint2
        End If

        vectorb2.x = tempPoint3.x - BpointBwd.x
        vectorb2.y = tempPoint3.y - BpointBwd.y

        'Get B Point in reverse
        Dim BpointBwdin As mPolygonObject.Vector2f
        BpointBwdin.x = tempPoint2.x - tensionratio * vectorb2.x
        BpointBwdin.y = tempPoint2.y - tensionratio * vectorb2.y

        ' Only now are the four span points converted to report units, so the returned point is in
        ' the same units as the other X1/Y1 values in VBReportDrawPolygon.
        actualPoint0.x = Xorg + actualPoint0.x * CPixelToMillX
        actualPoint0.y = Yorg + actualPoint0.y * CPixelToMillY

        BpointFwd.x = Xorg + BpointFwd.x * CPixelToMillX
        BpointFwd.y = Yorg + BpointFwd.y * CPixelToMillY

        BpointBwdin.x = Xorg + BpointBwdin.x * CPixelToMillX
        BpointBwdin.y = Yorg + BpointBwdin.y * CPixelToMillY

        actualPoint3.x = Xorg + actualPoint3.x * CPixelToMillX
        actualPoint3.y = Yorg + actualPoint3.y * CPixelToMillY

        'Set the current position and get current position's nearest current position with time interval reasonable.
        Return VBReportGetArrowHeadPos(actualPoint0, BpointFwd, BpointBwdin, actualPoint3, FlagHeadOrFoot)

    End Function

    ''' <summary>
    ''' Walks the span pt0..pt3 from m_start_t in steps of Getdt and returns a sample point. Head:
    ''' the first sample at least 5 units from pt0, or pt3 if there is none. Foot: the first sample
    ''' within 5 units of pt3, or pt0 if there is none.
    ''' </summary>
    Private Function VBReportGetArrowHeadPos(ByVal pt0 As mPolygonObject.Vector2f, ByVal pt1 As mPolygonObject.Vector2f, ByVal pt2 As mPolygonObject.Vector2f, ByVal pt3 As mPolygonObject.Vector2f, ByVal FlagHeadOrFoot As Boolean) As mPolygonObject.Vector2f
        Dim ReturnVector As mPolygonObject.Vector2f

        Dim t As Single, dt As Single
        Dim X As Single, Y As Single
        Dim preX As Single, preY As Single

        dt = mPolygonObject.Getdt(pt0, pt3)

        'Move to the start point
        t = m_start_t
        If FlagHeadOrFoot Then
            X = pt0.x
            Y = pt0.y
        Else
            X = pt3.x
            Y = pt3.y
        End If
        ' preX/preY is a fixed reference point, pt0 for the head and pt3 for the foot; it is not
        ' updated inside the loop.
        preX = X
        preY = Y

        t = t + dt
        Do While t < m_stop_t
            X = GetX(t, pt0.x, pt1.x, pt2.x, pt3.x)
            Y = GetY(t, pt0.y, pt1.y, pt2.y, pt3.y)
            If FlagHeadOrFoot = True Then
                ' Distances are measured in the converted units of the span points, so the
                ' threshold of 5 is in those units.
                If Math.Sqrt((X - preX) * (X - preX) + (Y - preY) * (Y - preY)) >= 5 Then
                    ReturnVector.x = X
                    ReturnVector.y = Y
                    Return ReturnVector
                End If
            Else
                If Math.Sqrt((X - preX) * (X - preX) + (Y - preY) * (Y - preY)) <= 5 Then
                    ReturnVector.x = X
                    ReturnVector.y = Y
                    Return ReturnVector
                End If
            End If
            t = t + dt

        Loop
        ' These are the fallbacks when no sample met the test, for example a head span shorter
        ' than 5 units.
        If FlagHeadOrFoot = True Then
            ReturnVector.x = pt3.x
            ReturnVector.y = pt3.y
            Return ReturnVector
        Else
            ReturnVector.x = pt0.x
            ReturnVector.y = pt0.y
            Return ReturnVector
        End If

    End Function

End Module
