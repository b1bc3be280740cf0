' Renders two kinds of report objects, a banded pole and a lead (a leader line with a text box),
' onto the cell canvas of the print preview's XlsxReport control, and also holds a metafile
' re-recording helper. Both drawing routines follow the same path. Object coordinates are
' converted from pixels to millimetres relative to an origin, passed through
' PreviewObjectPositioning, and then scaled to twips by CMillToTwipX/Y for each canvas call. Each
' routine fetches the canvas once for the target column and row and draws every shape with
' MoveTo/LineTo outlines followed by FillColor.
Partial Module cVB_ReportObject
    ''' <summary>
    ''' Draws the pole as a strip of width PoleWidth from (PX1,PY1) to (PX2,PY2), filled with bands
    ''' that alternate between the fore and back colours. It is finished with an outline around the
    ''' whole strip. Corners are computed in a local frame centred on the strip and aligned with it,
    ''' then rotated by the strip's angle and shifted back to the centre.
    ''' </summary>
    Private Sub VBReportDrawPole(ByVal ColObject As Integer, ByVal RowObject As Integer, ByVal cObject As cPole, ByVal Xorg As Single, ByVal Yorg As Single, ByVal Index As Integer, ByVal PicNum As Integer)
        Dim DivideNum As Single
        Dim DividePitch As Single
        Dim FlagEnd As Single
        Dim PoleWidth As Single
        Dim AngleObject As Double
        Dim ShiftX As Single
        Dim ShiftY As Single
        Dim LineColor As Integer
        Dim LineStyle As Integer
        Dim LineWeight As Integer
        Dim PoleForeColor As Integer
        Dim PoleBackColor As Integer

        Dim i, pN As Integer
        Dim PointMove As Single
        Dim ObjectWidth As Single
        Dim DistanceObject As Single
        Dim PointVertex(3) As PointF
        Dim ShiftRememberX, ShiftRememberY As Single
        Dim RotatedX, RotatedY As Single
        Dim PolePoint(3) As PointF
        Dim xWorkingArea As XlsxReport.IXlsCell
        Dim XlsxCanvas As XlsxReport.IXlsCanvas
        Dim left, top, right, bottom As Single

        ' The pixel coordinates become millimetres from (Xorg, Yorg), and PreviewObjectPositioning
        ' is applied before any geometry is derived from them.
        With cObject
            left = Xorg + .PX1 * CPixelToMillX
            top = Yorg + .PY1 * CPixelToMillY
            right = Xorg + .PX2 * CPixelToMillX
            bottom = Yorg + .PY2 * CPixelToMillY
            PreviewObjectPositioning(Index, left, top, right, bottom, False, PicNum)

            LineColor = retColor(.LineColorIndex)
            LineStyle = .PenStyle
            ' The line weight is looked up in points and converted to twips, the unit the canvas
            ' expects.
            LineWeight = CInt(retLineWeight(.LineWeightIndex) * CPointToTwip)
            ' A non-zero StartColorIndex swaps the two colours, so the first band takes the colour
            ' the object stores as its back colour.
            If .StartColorIndex = 0 Then
                PoleForeColor = retColor(.PoleForeColorIndex)
                PoleBackColor = retColor(.PoleBackColorIndex)
            Else
                PoleBackColor = retColor(.PoleForeColorIndex)
                PoleForeColor = retColor(.PoleBackColorIndex)
            End If
            PoleWidth = .PoleWidth
            DividePitch = .PoleInterval
            FlagEnd = .Distance
            ObjectWidth = .ExcludedDistance
        End With
        ShiftX = (left + right) / 2
        ShiftY = (top + bottom) / 2
        ' DistanceObject is the drawn length of the strip. Pitch and excluded distance are stored
        ' against the object's own Distance, so both are rescaled by DistanceObject / Distance.
        ' For example, with Distance 50, drawn length 100 and PoleInterval 5, the pitch becomes
        ' 10.
        DistanceObject = Math.Sqrt((left - right) * (left - right) + (top - bottom) * (top - bottom))
        DividePitch *= DistanceObject / FlagEnd
        ObjectWidth *= DistanceObject / FlagEnd
        AngleObject = GetPoleAngle(left, top, right, bottom)
        ' Unless the ends are forced square, for angles within ±π/3 radians each boundary is
        ' slanted by offsetting its two long-side points in opposite directions by
        ' PoleWidth/2·tan(angle). With width 4 at 45°, PointMove is -2, so the two sides of a
        ' boundary sit 4 apart along the axis.
        If cObject.FlagEndRightAngle = True Then
            PointMove = 0
        ElseIf AngleObject >= -1.0471976F And AngleObject <= 1.0471976F Then
            PointMove = -1 * PoleWidth / 2 * Math.Tan(AngleObject)
        Else
            PointMove = 0
        End If
        ' DivideNum is the length of the first band. It is chosen so that ExcludedDistance plus
        ' the first band lands on a multiple of the pitch. With pitch 10 and excluded 3, the first
        ' band is 7. With excluded 27, rounding 2.7 up to 3 gives 30-27 = 3.
        If ObjectWidth < DividePitch Then
            DivideNum = DividePitch - ObjectWidth
        Else
            DivideNum = -Int(-ObjectWidth / DividePitch) * DividePitch - ObjectWidth
        End If
        ' This is the number of full-pitch bands after the first band. With length 100, pitch 10
        ' and a first band of 7, floor(93/10) = 9 bands end at 17, 27 … 97, and a last partial
        ' band covers 97 to 100.
        i = Math.Floor((DistanceObject - DivideNum) / DividePitch)
        ' Vertices 0 and 1 are the near end of the strip on its +W/2 and −W/2 sides. Vertices 2
        ' and 3 are the far edge of the current band, so visiting the points in the order 0→1→2→3
        ' traces a closed quadrilateral.
        ShiftRememberX = -DistanceObject / 2 - PointMove
        ShiftRememberY = PoleWidth / 2
        mArrowObject.RotateXY(ShiftRememberX, ShiftRememberY, AngleObject, RotatedX, RotatedY)
        PointVertex(0).X = RotatedX + ShiftX
        PointVertex(0).Y = RotatedY + ShiftY

        ShiftRememberX = -DistanceObject / 2 + PointMove
        ShiftRememberY = -PoleWidth / 2
        mArrowObject.RotateXY(ShiftRememberX, ShiftRememberY, AngleObject, RotatedX, RotatedY)
        PointVertex(1).X = RotatedX + ShiftX
        PointVertex(1).Y = RotatedY + ShiftY
        ' PolePoint keeps the four outer corners of the whole strip for the outline drawn at the
        ' end.
        PolePoint(0) = PointVertex(0)
        PolePoint(1) = PointVertex(1)

        ShiftRememberX = -DistanceObject / 2 + DivideNum + PointMove
        ShiftRememberY = -PoleWidth / 2
        mArrowObject.RotateXY(ShiftRememberX, ShiftRememberY, AngleObject, RotatedX, RotatedY)
        PointVertex(2).X = RotatedX + ShiftX
        PointVertex(2).Y = RotatedY + ShiftY

        ShiftRememberX = -DistanceObject / 2 + DivideNum - PointMove
        ShiftRememberY = PoleWidth / 2
        mArrowObject.RotateXY(ShiftRememberX, ShiftRememberY, AngleObject, RotatedX, RotatedY)
        PointVertex(3).X = RotatedX + ShiftX
        PointVertex(3).Y = RotatedY + ShiftY

        ' All drawing goes to the canvas of the single cell at (ColObject, RowObject).
        xWorkingArea = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject)
        ' A colour of -1 means the band is left unfilled; its position still advances.
        If PoleForeColor <> -1 Then
            xWorkingArea.Canvas.MoveTo(PointVertex(0).X * CMillToTwipX, PointVertex(0).Y * CMillToTwipY)
            xWorkingArea.Canvas.LineTo(PointVertex(1).X * CMillToTwipX, PointVertex(1).Y * CMillToTwipY, , , PoleForeColor)
            xWorkingArea.Canvas.LineTo(PointVertex(2).X * CMillToTwipX, PointVertex(2).Y * CMillToTwipY, , , PoleForeColor)
            xWorkingArea.Canvas.LineTo(PointVertex(3).X * CMillToTwipX, PointVertex(3).Y * CMillToTwipY, , , PoleForeColor)
            xWorkingArea.Canvas.LineTo(PointVertex(0).X * CMillToTwipX, PointVertex(0).Y * CMillToTwipY, , , PoleForeColor)
            xWorkingArea.Canvas.FillColor(PoleForeColor)
        End If
        ' The far edge of the band just drawn becomes the near edge of the next band. The 3→0 and
        ' 2→1 pairing keeps the same side of the strip matched up.
        PointVertex(0) = PointVertex(3)
        PointVertex(1) = PointVertex(2)

        For pN = 1 To i
            ShiftRememberX = -DistanceObject / 2 + DivideNum + pN * DividePitch + PointMove
            ShiftRememberY = -PoleWidth / 2
            mArrowObject.RotateXY(ShiftRememberX, ShiftRememberY, AngleObject, RotatedX, RotatedY)
            PointVertex(2).X = RotatedX + ShiftX
            PointVertex(2).Y = RotatedY + ShiftY

            ShiftRememberX = -DistanceObject / 2 + DivideNum + pN * DividePitch - PointMove
            ShiftRememberY = PoleWidth / 2
            mArrowObject.RotateXY(ShiftRememberX, ShiftRememberY, AngleObject, RotatedX, RotatedY)
            PointVertex(3).X = RotatedX + ShiftX
            PointVertex(3).Y = RotatedY + ShiftY
            ' The first band counts as band 0 in the fore colour. Odd pN therefore uses the back
            ' colour and even pN the fore colour, keeping the colours alternating.
            If pN Mod 2 = 0 Then
                If PoleForeColor <> -1 Then
                    xWorkingArea.Canvas.MoveTo(PointVertex(0).X * CMillToTwipX, PointVertex(0).Y * CMillToTwipY)
                    xWorkingArea.Canvas.LineTo(PointVertex(1).X * CMillToTwipX, PointVertex(1).Y * CMillToTwipY, , , PoleForeColor)
                    xWorkingArea.Canvas.LineTo(PointVertex(2).X * CMillToTwipX, PointVertex(2).Y * CMillToTwipY, , , PoleForeColor)
                    xWorkingArea.Canvas.LineTo(PointVertex(3).X * CMillToTwipX, PointVertex(3).Y * CMillToTwipY, , , PoleForeColor)
                    xWorkingArea.Canvas.LineTo(PointVertex(0).X * CMillToTwipX, PointVertex(0).Y * CMillToTwipY, , , PoleForeColor)
                    xWorkingArea.Canvas.FillColor(PoleForeColor)
                End If
            Else
                If PoleBackColor <> -1 Then
                    xWorkingArea.Canvas.MoveTo(PointVertex(0).X * CMillToTwipX, PointVertex(0).Y * CMillToTwipY)
                    xWorkingArea.Canvas.LineTo(PointVertex(1).X * CMillToTwipX, PointVertex(1).Y * CMillToTwipY, , , PoleBackColor)
                    xWorkingArea.Canvas.LineTo(PointVertex(2).X * CMillToTwipX, PointVertex(2).Y * CMillToTwipY, , , PoleBackColor)
                    xWorkingArea.Canvas.LineTo(PointVertex(3).X * CMillToTwipX, PointVertex(3).Y * CMillToTwipY, , , PoleBackColor)
                    xWorkingArea.Canvas.LineTo(PointVertex(0).X * CMillToTwipX, PointVertex(0).Y * CMillToTwipY, , , PoleBackColor)
                    xWorkingArea.Canvas.FillColor(PoleBackColor)
                End If
            End If
            PointVertex(0) = PointVertex(3)
            PointVertex(1) = PointVertex(2)
        Next pN

        ' The last band always ends at the far end of the strip, whatever its leftover length.
        ShiftRememberX = DistanceObject / 2 + PointMove
        ShiftRememberY = -PoleWidth / 2
        mArrowObject.RotateXY(ShiftRememberX, ShiftRememberY, AngleObject, RotatedX, RotatedY)
        PointVertex(2).X = RotatedX + ShiftX
        PointVertex(2).Y = RotatedY + ShiftY

        ShiftRememberX = DistanceObject / 2 - PointMove
        ShiftRememberY = PoleWidth / 2
        mArrowObject.RotateXY(ShiftRememberX, ShiftRememberY, AngleObject, RotatedX, RotatedY)
        PointVertex(3).X = RotatedX + ShiftX
        PointVertex(3).Y = RotatedY + ShiftY
        PolePoint(2) = PointVertex(2)
        PolePoint(3) = PointVertex(3)

        ' The last band is band i+1. When i is even it is odd-numbered and takes the back colour;
        ' in the 9-band example it is band 10 and takes the fore colour.
        If i Mod 2 = 0 Then
            If PoleBackColor <> -1 Then
                xWorkingArea.Canvas.MoveTo(PointVertex(0).X * CMillToTwipX, PointVertex(0).Y * CMillToTwipY)
                xWorkingArea.Canvas.LineTo(PointVertex(1).X * CMillToTwipX, PointVertex(1).Y * CMillToTwipY, , , PoleBackColor)
                xWorkingArea.Canvas.LineTo(PointVertex(2).X * CMillToTwipX, PointVertex(2).Y * CMillToTwipY, , , PoleBackColor)
                xWorkingArea.Canvas.LineTo(PointVertex(3).X * CMillToTwipX, PointVertex(3).Y * CMillToTwipY, , , PoleBackColor)
                xWorkingArea.Canvas.LineTo(PointVertex(0).X * CMillToTwipX, PointVertex(0).Y * CMillToTwipY, , , PoleBackColor)
                xWorkingArea.Canvas.FillColor(PoleBackColor)
            End If
        Else
            If PoleForeColor <> -1 Then
                xWorkingArea.Canvas.MoveTo(PointVertex(0).X * CMillToTwipX, PointVertex(0).Y * CMillToTwipY)
                xWorkingArea.Canvas.LineTo(PointVertex(1).X * CMillToTwipX, PointVertex(1).Y * CMillToTwipY, , , PoleForeColor)
                xWorkingArea.Canvas.LineTo(PointVertex(2).X * CMillToTwipX, PointVertex(2).Y * CMillToTwipY, , , PoleForeColor)
                xWorkingArea.Canvas.LineTo(PointVertex(3).X * CMillToTwipX, PointVertex(3).Y * CMillToTwipY, , , PoleForeColor)
                xWorkingArea.Canvas.LineTo(PointVertex(0).X * CMillToTwipX, PointVertex(0).Y * CMillToTwipY, , , PoleForeColor)
                xWorkingArea.Canvas.FillColor(PoleForeColor)
            End If
        End If
        ' The outline is skipped only for the null pen. Any other pen style is drawn with the
        ' fixed line style value 1, using the object's weight and colour.
        If LineStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then
            xWorkingArea.Canvas.MoveTo(PolePoint(0).X * CMillToTwipX, PolePoint(0).Y * CMillToTwipY)
            xWorkingArea.Canvas.LineTo(PolePoint(1).X * CMillToTwipX, PolePoint(1).Y * CMillToTwipY, CType(1, XlsxReport.XLSX_SHAPELINESTYLE), LineWeight, LineColor)
            xWorkingArea.Canvas.LineTo(PolePoint(2).X * CMillToTwipX, PolePoint(2).Y * CMillToTwipY, CType(1, XlsxReport.XLSX_SHAPELINESTYLE), LineWeight, LineColor)
            xWorkingArea.Canvas.LineTo(PolePoint(3).X * CMillToTwipX, PolePoint(3).Y * CMillToTwipY, CType(1, XlsxReport.XLSX_SHAPELINESTYLE), LineWeight, LineColor)
            xWorkingArea.Canvas.LineTo(PolePoint(0).X * CMillToTwipX, PolePoint(0).Y * CMillToTwipY, CType(1, XlsxReport.XLSX_SHAPELINESTYLE), LineWeight, LineColor)
        End If
        xWorkingArea = Nothing
    End Sub

    ''' <summary>
    ''' Draws a lead: an optional filled background polygon behind the text, a line from the
    ''' computed end point through (PX2,PY2) to (PX1,PY1) with an optional arrowhead, and the text
    ''' placed in a box rotated to the lead angle.
    ''' </summary>
    Private Sub VBReportDrawLead(ByVal ColObject As Integer, ByVal RowObject As Integer, ByVal cObject As cLead, ByVal Xorg As Single, ByVal Yorg As Single, ByVal Index As Integer, ByVal PicNum As Integer)
        Dim LeadAngle As Double
        Dim LeadAngleD As Integer
        Dim UseRectFont As Integer
        Dim EndArrowHeadStyle As Integer
        Dim BorderColor As Integer
        Dim BorderStyle As Integer
        Dim RectFontColor As Integer
        Dim RectFontName As String
        Dim RectFontSize As Integer
        Dim FillColor As Integer
        Dim LineWeight As Integer
        Dim RectFontBold As Integer
        Dim BackColor As Integer
        Dim LeadRectF As PointF
        Dim ClipPoint(3) As PointF
        Dim i As Integer
        Dim LeadText As String
        Dim xWorkingArea As XlsxReport.IXlsCell
        Dim XlsxCanvas As XlsxReport.IXlsCanvas
        Dim fontLine As XlsxReport.XLSX_FONTULINE
        Dim left, top, right, bottom As Single
        Dim lleft, ttop, rright, bbottom As Single

        ' The stored angle is normalised by VerifyLeadAngle, which takes FlagLineShow into
        ' account. The whole-degree value is what the text box rotation receives.
        LeadAngle = VerifyLeadAngle(cObject.Angle, cObject.FlagLineShow)
        LeadAngleD = CInt(LeadAngle * 180 / Math.PI)
        LeadText = cObject.strText
        LeadRectF = GetOutPutEndPointF(cObject, Xorg, Yorg, CPixelToMillX, CPixelToMillY)
        Dim StartX As Single = LeadRectF.X
        Dim StartY As Single = LeadRectF.Y
        PreviewObjectPositioning(Index, StartX, StartY, 0, 0, False, PicNum)
        ' ClipPoint receives the four corners of the text background. Each corner is positioned
        ' like the other points, and the results are copied back into the array.
        GetOutPutLeadTextBackPolygon(cObject, Xorg, Yorg, CPixelToMillX, CPixelToMillY, ClipPoint)
        For i = 0 To cDrawPicture.GetUbound(ClipPoint)
            lleft = ClipPoint(i).X
            ttop = ClipPoint(i).Y
            PreviewObjectPositioning(Index, lleft, ttop, 0, 0, False, PicNum)
            ClipPoint(i).Y = ttop
            ClipPoint(i).X = lleft
        Next i
        With cObject
            BorderColor = retColor(.LineColorIndex)
            If cObject.PenStyle = mObjectCommon.cPenStyle.mm_PS_NULL Then BorderColor = retColor(cObject.BackColorIndex)
            BorderStyle = GetVBReportPenStyle(cObject)
            ' A BackColorIndex of -1 means no background. In that case the polygon is not drawn
            ' and only the line and text are output.
            If cObject.BackColorIndex = -1 Then
                UseRectFont = 0
                FillColor = RGB(0, 0, 0)
            Else
                UseRectFont = 1
                FillColor = retColor(cObject.BackColorIndex)
            End If
            left = Xorg + .PX1 * CPixelToMillX
            top = Yorg + .PY1 * CPixelToMillY
            right = Xorg + .PX2 * CPixelToMillX
            bottom = Yorg + .PY2 * CPixelToMillY
            RectFontName = mFontName.GetFontNameArray(.RectFontName)
            RectFontSize = .RectFontSize
            RectFontColor = retColor(.RectFontColorIndex)
            BackColor = retColor(.BackColorIndex)
            LineWeight = CInt(retLineWeight(.LineWeightIndex) * CPointToTwip)
            If .RectFontBold Then
                RectFontBold = 1
            Else
                RectFontBold = 0
            End If
            ' The begin arrowhead style of the object is mapped to the numeric style code the
            ' canvas takes for the end of the final LineTo, which is the segment that reaches
            ' (PX1,PY1).
            Select Case .BeginArrowHeadStyle
                Case mArrowObject.EnumArrowHeadStyle.mm_OpenLine : EndArrowHeadStyle = 5
                Case mArrowObject.EnumArrowHeadStyle.mm_Triangle : EndArrowHeadStyle = 1
                Case mArrowObject.EnumArrowHeadStyle.mm_Circle : EndArrowHeadStyle = 4
                Case mArrowObject.EnumArrowHeadStyle.mm_None : EndArrowHeadStyle = 0
            End Select
            ' The size adds flag bits to the style code: none for small, one pair of bits for
            ' medium, and a different pair for big.
            Select Case .BeginArrowHeadSize
                Case mArrowObject.EnumArrowHeadSize.mm_Small : EndArrowHeadStyle = EndArrowHeadStyle Or &H0 Or &H0
                Case mArrowObject.EnumArrowHeadSize.mm_Medium : EndArrowHeadStyle = EndArrowHeadStyle Or &H40 Or &H10
                Case mArrowObject.EnumArrowHeadSize.mm_Big : EndArrowHeadStyle = EndArrowHeadStyle Or &H80 Or &H20
            End Select
            ' No arrowhead is drawn when the line is hidden or its pen is null.
            If (Not .FlagLineShow) Or (.PenStyle = mObjectCommon.cPenStyle.mm_PS_NULL) Then EndArrowHeadStyle = 0
        End With

        PreviewObjectPositioning(Index, left, top, 0, 0, False, PicNum)
        PreviewObjectPositioning(Index, right, bottom, 0, 0, False, PicNum)
        xWorkingArea = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject)
        If cObject.BackColorIndex <> -1 Then
            xWorkingArea.Canvas.MoveTo(ClipPoint(0).X * CMillToTwipX, ClipPoint(0).Y * CMillToTwipY)
            xWorkingArea.Canvas.LineTo(ClipPoint(1).X * CMillToTwipX, ClipPoint(1).Y * CMillToTwipY, UseRectFont, LineWeight, FillColor)
            xWorkingArea.Canvas.LineTo(ClipPoint(2).X * CMillToTwipX, ClipPoint(2).Y * CMillToTwipY, UseRectFont, LineWeight, FillColor)
            xWorkingArea.Canvas.LineTo(ClipPoint(3).X * CMillToTwipX, ClipPoint(3).Y * CMillToTwipY, UseRectFont, LineWeight, FillColor)
            xWorkingArea.Canvas.LineTo(ClipPoint(0).X * CMillToTwipX, ClipPoint(0).Y * CMillToTwipY, UseRectFont, LineWeight, FillColor)
            If cObject.BackColorIndex <> -1 Then xWorkingArea.Canvas.FillColor(retColor(cObject.BackColorIndex))
        End If

        ' The segment from the end point to (PX2,PY2) is drawn even when FlagLineShow is off. Only
        ' the continuation to (PX1,PY1) and its arrowhead depend on that flag.
        xWorkingArea.Canvas.MoveTo(StartX * CMillToTwipX, StartY * CMillToTwipY)
        xWorkingArea.Canvas.LineTo(right * CMillToTwipX, bottom * CMillToTwipY, BorderStyle, LineWeight, retColor(cObject.LineColorIndex))
        If cObject.FlagLineShow Then xWorkingArea.Canvas.LineTo(left * CMillToTwipX, top * CMillToTwipY, BorderStyle, LineWeight, retColor(cObject.LineColorIndex), , EndArrowHeadStyle)

        Dim dimU, RectL, RectV, RectH As Integer
        Dim RectX, RectY As Single
        Dim xdisp, ydisp, tmp, tmp1 As Single
        ' For any angle other than ±π/2, compared after rounding to 5 decimals, the corners are
        ' rotated back by the lead angle about the midpoint of the 0–2 diagonal. This gives an
        ' unrotated box, and the canvas then rotates the text by LeadAngleD. The right and bottom
        ' variables are reused to hold the box width and height.
        If (Math.Round(Math.Abs(LeadAngle), 5)) <> (Math.Round(Math.PI / 2, 5)) Then
            RectL = 21
            RectV = 2
            RectX = (ClipPoint(0).X + ClipPoint(2).X) / 2
            RectY = (ClipPoint(0).Y + ClipPoint(2).Y) / 2
            xdisp = ClipPoint(0).X - RectX
            ydisp = ClipPoint(0).Y - RectY
            RotateXY(xdisp, ydisp, -LeadAngle, tmp, tmp1)
            ClipPoint(0).X = tmp + RectX
            ClipPoint(0).Y = tmp1 + RectY
            xdisp = ClipPoint(1).X - RectX
            ydisp = ClipPoint(1).Y - RectY
            RotateXY(xdisp, ydisp, -LeadAngle, tmp, tmp1)
            ClipPoint(1).X = tmp + RectX
            ClipPoint(1).Y = tmp1 + RectY
            xdisp = ClipPoint(2).X - RectX
            ydisp = ClipPoint(2).Y - RectY
            RotateXY(xdisp, ydisp, -LeadAngle, tmp, tmp1)
            ClipPoint(2).X = tmp + RectX
            ClipPoint(2).Y = tmp1 + RectY
            xdisp = ClipPoint(3).X - RectX
            ydisp = ClipPoint(3).Y - RectY
            RotateXY(xdisp, ydisp, -LeadAngle, tmp, tmp1)
            ClipPoint(3).X = tmp + RectX
            ClipPoint(3).Y = tmp1 + RectY
            left = ClipPoint(0).X
            top = ClipPoint(0).Y
            right = ClipPoint(1).X - ClipPoint(0).X
            bottom = ClipPoint(2).Y - ClipPoint(0).Y
        Else
            ' At exactly ±90° no back-rotation is done. A fixed rotation code and anchor corner
            ' are chosen by the sign of the angle, corner 3 for positive and corner 1 for
            ' negative, with width and height taken as absolute differences.
            If LeadAngle > 0 Then
                RectL = 22
                RectV = 1
                LeadAngleD = &H66
                left = ClipPoint(3).X
                top = ClipPoint(3).Y
                right = Math.Abs(ClipPoint(0).X - ClipPoint(3).X)
                bottom = Math.Abs(ClipPoint(0).Y - ClipPoint(1).Y)
            Else
                RectL = 22
                RectV = 3
                LeadAngleD = &H67
                left = ClipPoint(1).X
                top = ClipPoint(1).Y
                right = Math.Abs(ClipPoint(2).X - ClipPoint(1).X)
                bottom = Math.Abs(ClipPoint(1).Y - ClipPoint(0).Y)
            End If
        End If
        fontLine = CType(0, XlsxReport.XLSX_FONTULINE)
        ' TextRect sets up the box and rotation, and the following TextOut2 writes the text into
        ' it without underline.
        xWorkingArea.Canvas.TextRect(left * CMillToTwipX, top * CMillToTwipY, right * CMillToTwipX, bottom * CMillToTwipY, RectL, RectV, LeadAngleD, True)
        xWorkingArea.Canvas.TextOut2(cObject.strText, RectFontName, RectFontSize, RectFontBold, fontLine, RectFontColor)
        xWorkingArea = Nothing

    End Sub

    Enum EnumVBReportAlphaBlendTarget As Integer
        MM_AlphaBlendPicture
        MM_AlphaBlendVBReportCanvas
    End Enum
    Enum EnumPrintAlphaBlendObjectOrNot As Integer
        MM_NormalObject
        MM_PrintAlphaBlendObject
    End Enum
    Enum EnumAlphaBlendObjectTarget
        MM_Album
        MM_Print
    End Enum

    ''' <summary>
    ''' Re-records an enhanced metafile into a new one with explicit bounds and returns the new
    ''' handle. The handle passed in is deleted, so the caller must use only the returned handle
    ''' afterwards.
    ''' </summary>
    Private Function GetClippedEMFHandle(ByVal hEMF As Integer) As Integer
        Dim hOutEMF As Integer
        Dim sizex As Integer
        Dim sizey As Integer

        GetEnhMetaFileSize(hEMF, sizex, sizey)
        ' CreateEnhMetaFile takes its frame rectangle in hundredths of a millimetre, so the pixel
        ' size is scaled by millimetres per pixel times 100. If CPixelToMillX were 0.25, a
        ' 200-pixel width would give a frame of 5000, that is 50 mm.
        Dim ScaleX As Single = CPixelToMillX * 100
        Dim ScaleY As Single = CPixelToMillY * 100
        Dim rc As RECTEx
        SetRect(rc, 0, 0, CInt(sizex * ScaleX), CInt(sizey * ScaleY))
        Dim saveHDC As Integer = CreateEnhMetaFile(0, vbNullString, rc, vbNullString)
        ' The same rc is then reset to the source's own pixel size, and that rectangle is used for
        ' the playback area.
        SetRect(rc, 0, 0, sizex, sizey)
        ClipPlayEnhMetaFile(saveHDC, hEMF, rc)
        DeleteEnhMetaFile(hEMF)
        ' Closing the recording context yields the new metafile handle that is returned.
        hOutEMF = CloseEnhMetaFile(saveHDC)

        GetClippedEMFHandle = hOutEMF
    End Function


End Module
