''' <summary>
''' Geometry helpers for straight lines drawn as arrows and for measure (dimension) lines: arrow
''' head wing offsets taken from size tables, hit tests for arrows and measure labels, resize
''' cursors chosen from a line's direction, 15-degree angle snapping, and the drag arithmetic that
''' moves or stretches a measure line and redraws its neighbouring extension lines. Every direction
''' calculation uses one convention: an angle Theta that RotateXY uses to turn the positive Y axis
''' onto the line's direction. The drag routines find the dragged line through m_MeasuredLineObjNum
''' in colLine, and its measure and neighbours in colMeasure and colArrow. They convert stored PX/PY
''' values to pixels as origin plus value times page scale. They return an offset (zero when a
''' lookup fails) and write the moved endpoints into the module's ArrowSn/ArrowEn fields, and
''' MeasuredSingleArrowMove takes such an offset to draw the neighbouring lines.
''' </summary>
Module mArrowObject

    ''' <summary>
    ''' Two hashtables, slots 0 and 1, chosen by the Index argument of the drag routines; keys are
    ''' object numbers converted with ToString, and a missing key yields Nothing, which callers test
    ''' before use.
    ''' </summary>
    Public colArrow(1) As Hashtable
    Public ArrowNum(1) As Integer

    ''' <summary>
    ''' These four fields are overwritten by MeasuredSingleLineMove and MeasuredSingleLineStretch
    ''' with the dragged line's endpoints after the drag offset has been applied.
    ''' </summary>
    Public ArrowSnX As Double  'Save starting point X1, usually denote the line starting
    Public ArrowSnY As Double  'Save starting point Y1, usually denote the line starting
    Public ArrowEnX As Double  'Save ending point X2, usually denote the line ending
    Public ArrowEnY As Double  'Save ending point Y2, usually denote the line ending
    Public ArrowAngle As Double  ' Save the angle direction from the starting point to ending point

    Public m_MeasuredPointD As PointD

    Public ArrowHandlePos As EnumArrowHandlePos


    ''' <summary>
    ''' Rotates the vector (X1, Y1) about the origin by Theta radians using the standard rotation
    ''' matrix; for example (0, 10) with Theta = pi/2 gives XX2 = -10 and YY2 = 0, ignoring
    ''' rounding.
    ''' </summary>
    Public Sub RotateXY(ByVal X1 As Double, ByVal Y1 As Double, _
     ByVal Theta As Double, ByRef XX2 As Double, ByRef YY2 As Double)

        X1 = X1 * 100
        Y1 = Y1 * 100
        XX2 = X1 * Math.Cos(Theta) - Y1 * Math.Sin(Theta)
        YY2 = X1 * Math.Sin(Theta) + Y1 * Math.Cos(Theta)
        XX2 = XX2 / 100
        YY2 = YY2 / 100

    End Sub

    ''' <summary>
    ''' Begin and end heads carry independent style and size; GetBeginArrowHeadLength reads only the
    ''' two begin fields and GetEndArrowHeadLength only the two end fields.
    ''' </summary>
    Public Structure ArrowHead
        Public tmBeginArrowHeadStyle As EnumArrowHeadStyle
        Public tmBeginArrowHeadSize As EnumArrowHeadSize
        Public tmEndArrowHeadStyle As EnumArrowHeadStyle
        Public tmEndArrowHeadSize As EnumArrowHeadSize
    End Structure

    ' ---------------------------
    ' Purpose: Get arrow head length
    '
    ' Input:  tmpArrowHead.tmBeginArrowHeadSize : arrow head size small, medium, big
    '         tmpArrowHead.tmBeginArrowHeadStyle : arrow head style. triangle, open line, circle, none
    '         emLineWeight - line width
    '         tmpPageScale - scale ratio
    ' ---------------------------
    Public Function GetBeginArrowHeadLength(ByVal tmpArrowHead As ArrowHead, _
        ByVal emLineWeight As Single, ByVal tmpPageScale As Single) As Single
        ' Stays 0 if the size is none of the three handled values, so the returned length is then
        ' 0 whatever the scale.
        Dim length As Single

        ' Circle heads use a shorter table than every other style: small 3 or 6, medium 8 or 13,
        ' big 13 or 18, against 5 or 8, 10 or 15, 15 or 20 otherwise, the second value applying to
        ' line weights above 2.
        If tmpArrowHead.tmBeginArrowHeadStyle <> EnumArrowHeadStyle.mm_Circle Then
            Select Case tmpArrowHead.tmBeginArrowHeadSize
                Case EnumArrowHeadSize.mm_Small
                    ' The weight threshold is inclusive, so a weight of exactly 2 still picks the
                    ' smaller length.
                    If emLineWeight <= 2 Then
                        length = 5
                    Else
                        length = 8
                    End If
                Case EnumArrowHeadSize.mm_Medium
                    If emLineWeight <= 2 Then
                        length = 10
                    Else
                        length = 15
                    End If
                Case EnumArrowHeadSize.mm_Big
                    If emLineWeight <= 2 Then
                        length = 15
                    Else
                        length = 20
                    End If
            End Select
        Else
            Select Case tmpArrowHead.tmBeginArrowHeadSize
                Case EnumArrowHeadSize.mm_Small
                    If emLineWeight <= 2 Then
                        length = 3
                    Else
                        length = 6
                    End If
                Case EnumArrowHeadSize.mm_Medium
                    If emLineWeight <= 2 Then
                        length = 8
                    Else
                        length = 13
                    End If
                Case EnumArrowHeadSize.mm_Big
                    If emLineWeight <= 2 Then
                        length = 13
                    Else
                        length = 18
                    End If
            End Select
        End If

        ' The table value is multiplied by the page scale; for example a medium triangle head on a
        ' weight-3 line at scale 1.5 gives 15 * 1.5 = 22.5.
        GetBeginArrowHeadLength = length * tmpPageScale
    End Function
    ' ---------------------------
    ' Purpose: Get arrow head length
    '
    ' Input:  tmpArrowHead.tmEndArrowHeadSize : arrow head size small, medium, big
    '         tmpArrowHead.tmEndArrowHeadStyle : arrow head style. triangle, open line, circle, none
    '         emLineWeight - line width
    '         tmpPageScale - scale ratio
    ' ---------------------------
    Public Function GetEndArrowHeadLength(ByVal tmpArrowHead As ArrowHead, _
        ByVal emLineWeight As Single, ByVal tmpPageScale As Single) As Single
        Dim length As Single
        ' Same table and thresholds as the begin version; only the End style and size fields are
        ' read.
        If tmpArrowHead.tmEndArrowHeadStyle <> EnumArrowHeadStyle.mm_Circle Then
            Select Case tmpArrowHead.tmEndArrowHeadSize
                Case EnumArrowHeadSize.mm_Small
                    If emLineWeight <= 2 Then
                        length = 5
                    Else
                        length = 8
                    End If
                Case EnumArrowHeadSize.mm_Medium
                    If emLineWeight <= 2 Then
                        length = 10
                    Else
                        length = 15
                    End If
                Case EnumArrowHeadSize.mm_Big
                    If emLineWeight <= 2 Then
                        length = 15
                    Else
                        length = 20
                    End If
            End Select
        Else
            Select Case tmpArrowHead.tmEndArrowHeadSize
                Case EnumArrowHeadSize.mm_Small
                    If emLineWeight <= 2 Then
                        length = 3
                    Else
                        length = 6
                    End If
                Case EnumArrowHeadSize.mm_Medium
                    If emLineWeight <= 2 Then
                        length = 8
                    Else
                        length = 13
                    End If
                Case EnumArrowHeadSize.mm_Big
                    If emLineWeight <= 2 Then
                        length = 13
                    Else
                        length = 18
                    End If
            End Select
        End If

        GetEndArrowHeadLength = length * tmpPageScale
    End Function
    
    ' ---------------------------
    ' Purpose: Get Begin ArrowHead
    '
    ' Input:  tmpArrowHead.tmBeginArrowHeadSize : arrow head size small, medium, big
    '         tmpArrowHead.tmBeginArrowHeadStyle : arrow head style. triangle, open line, circle, none
    '         X1 & Y1 origin coordinate, also called line beginning
    '         X2 & Y2 end coordinate, also called line end
    '         emLineWeight - line width
    '         tmpPageScale - scale ratio
    '
    ' Output Paramater
    '         ArrowHeadX & ArrowHeadY
    ' ---------------------------
    Public Sub GetBeginArrowHead(ByVal tmpArrowHead As ArrowHead, _
                                 ByVal X1 As Single, _
                                 ByVal Y1 As Single, _
                                 ByVal X2 As Single, _
                                 ByVal Y2 As Single, _
                                    ByVal emLineWeight As Single, _
                                    ByRef ArrowHeadX As Single, _
                                    ByRef ArrowHeadY As Single, _
                                    ByVal tmpPageScale As Single, _
                                    Optional ByVal CP As Boolean = False)

        Dim ArrowLength As Single
        Dim XX1, XX2, YY1, YY2 As Single
        Dim Theta As Double

        ' The wing length comes from the begin-head table, already multiplied by the page scale.
        ArrowLength = GetBeginArrowHeadLength(tmpArrowHead, emLineWeight, tmpPageScale)
        ' Rotating (0, L) by 7*pi/6 or 5*pi/6 gives (0.5L, -0.866L) or (-0.5L, -0.866L): a vector
        ' 30 degrees to one side or the other of the negative Y axis, so CP picks which wing is
        ' produced.
        If CP Then
            RotateXY(0, ArrowLength, 3.6651914287333334, XX1, YY1)
        Else
            RotateXY(0, ArrowLength, 2.6179938776666667, XX1, YY1)
        End If
        ' Theta here is the rotation that turns +Y onto the direction from (X2,Y2) back to
        ' (X1,Y1); the atan term covers the slope, 3*pi/2 or pi/2 is added according to the sign
        ' of the X difference, and a vertical line is handled separately to avoid dividing by
        ' zero.
        If X1 > X2 Then
            Theta = 4.7123889798 + Math.Atan((Y1 - Y2) / (X1 - X2))
        ElseIf X1 < X2 Then
            Theta = 1.5707963266 + Math.Atan((Y1 - Y2) / (X1 - X2))
        ElseIf Y1 > Y2 Then
            Theta = 0
        Else
            ' Taken both when the end lies above or level with the start on a vertical and when
            ' the two points coincide.
            Theta = cPublicVar.pai
        End If
        ' Because +Y now points from the end toward the begin point, the pre-rotated negative-Y
        ' wing points from the begin point back along the line; the result is an offset vector and
        ' is not added to X1, Y1 here.
        RotateXY(XX1, YY1, Theta, XX2, YY2)
        ArrowHeadX = XX2
        ArrowHeadY = YY2
    End Sub

    ' ---------------------------
    ' Purpose: Get End ArrowHead
    '
    ' Input:  tmpArrowHead.tmEndArrowHeadSize : arrow head size small, medium, big
    '         tmpArrowHead.tmEndArrowHeadStyle : arrow head style. triangle, open line, circle, none
    '         X1 & Y1 origin coordinate, also called line beginning
    '         X2 & Y2 end coordinate, also called line end
    '         emLineWeight - line width
    '         tmpPageScale - scale ratio
    '
    ' Output Paramater
    '         ArrowHeadX & ArrowHeadY
    ' ---------------------------
    Public Sub GetEndArrowHead(ByVal tmpArrowHead As ArrowHead, _
                                     ByVal X1 As Single, _
                                     ByVal Y1 As Single, _
                                     ByVal X2 As Single, _
                                     ByVal Y2 As Single, _
                                     ByVal emLineWeight As Single, _
                                     ByRef ArrowHeadX As Single, _
                                     ByRef ArrowHeadY As Single, _
                                     ByVal tmpPageScale As Single, _
                                     Optional ByVal CP As Boolean = False)

        Dim ArrowLength As Single
        Dim XX1, XX2, YY1, YY2 As Single
        Dim Theta As Double

        ' Same as the begin version but with the end-head length and the line direction taken from
        ' begin to end.
        ArrowLength = GetEndArrowHeadLength(tmpArrowHead, emLineWeight, tmpPageScale)
        If CP Then
            ' Rotating (0, -L) by +pi/6 or -pi/6 gives (0.5L, -0.866L) or (-0.5L, -0.866L), the
            ' same two wing vectors as the begin routine for the same CP value.
            RotateXY(0, -ArrowLength, 0.5235987755333333, XX1, YY1)
        Else
            RotateXY(0, -ArrowLength, -0.5235987755333333, XX1, YY1)
        End If
        ' Here Theta turns +Y onto the direction from (X1,Y1) to (X2,Y2), so the negative-Y wing
        ' ends up pointing from the end point back toward the start.
        If X2 > X1 Then
            Theta = 4.7123889798 + Math.Atan((Y2 - Y1) / (X2 - X1))
        ElseIf X2 < X1 Then
            Theta = 1.5707963266 + Math.Atan((Y2 - Y1) / (X2 - X1))
        ElseIf Y2 > Y1 Then
            Theta = 0
        Else
            Theta = cPublicVar.pai
        End If
        ' Example: line (0,0) to (100,0), L = 10, CP false: the wing (-5, -8.66) rotated by 3*pi/2
        ' becomes about (-8.66, 5); with CP true it becomes (-8.66, -5), giving the two wings of
        ' the head.
        RotateXY(XX1, YY1, Theta, XX2, YY2)
        ArrowHeadX = XX2
        ArrowHeadY = YY2
    End Sub
    ' ---------------------------
    ' Purpose: judge arrow selected or not
    '
    ' Input:  X & Y coordinate
    '         X1 & Y1 beginning coordinate
    '         X2 & Y2 ending coordinate
    ' ---------------------------
    Public Function IsPtInArrow(ByVal X1 As Single, _
                                 ByVal Y1 As Single, _
                                 ByVal X2 As Single, _
                                 ByVal Y2 As Single, _
                                 ByVal X As Single, _
                                 ByVal Y As Single) As Boolean

        Dim XX1, XX2, YY1, YY2 As Single
        Dim Theta As Double
        Dim PolyCounter(3) As Point

        ' Same direction convention as GetEndArrowHead, so rotating a vector along +X yields the
        ' line's perpendicular.
        If X2 > X1 Then
            Theta = 4.7123889798 + Math.Atan((Y2 - Y1) / (X2 - X1))
        ElseIf X2 < X1 Then
            Theta = 1.5707963266 + Math.Atan((Y2 - Y1) / (X2 - X1))
        ElseIf Y2 > Y1 Then
            Theta = 0
        Else
            Theta = cPublicVar.pai
        End If
        ' The two offsets are 5 units either side of the line, perpendicular to it, and are not
        ' multiplied by any page scale.
        RotateXY(5, 0, Theta, XX1, YY1)
        RotateXY(-5, 0, Theta, XX2, YY2)

        ' Corners of a band 10 units wide around the segment, rounded to integers by CInt; for
        ' (0,0) to (100,0) they are (0,-5), (100,-5), (100,5), (0,5), so (50,3) hits and (50,8)
        ' misses.
        PolyCounter(0).X = CInt(X1 + XX1)
        PolyCounter(0).Y = CInt(Y1 + YY1)
        PolyCounter(1).X = CInt(X2 + XX1)
        PolyCounter(1).Y = CInt(Y2 + YY1)
        PolyCounter(2).X = CInt(X2 + XX2)
        PolyCounter(2).Y = CInt(Y2 + YY2)
        PolyCounter(3).X = CInt(X1 + XX2)
        PolyCounter(3).Y = CInt(Y1 + YY2)

        Dim p As Point
        p.X = CInt(X)
        p.Y = CInt(Y)

        ' The polygon routine receives the count and the first array element rather than the
        ' array, and any nonzero result counts as a hit.
        If cDrawPicture.IsPointInPolygon(p, 4, PolyCounter(0)) <> 0 Then
            IsPtInArrow = True
        Else
            IsPtInArrow = False
        End If

    End Function

    ' ---------------------------
    ' Purpose: Judge measured arrow selected or not
    '
    ' Input:  X & Y coordinate
    '         X1 & Y1 beginning coordinate
    '         X2 & Y2 ending coordinate
    ' ---------------------------

    Private Function IsPtInMeasure(ByVal Index As Integer, ByVal Pict As PictureBox, ByVal objClass As cLine, _
                          ByVal ArrowObjNum As Integer, _
                              ByVal X1 As Single, _
                           ByVal Y1 As Single, _
                           ByVal X2 As Single, _
                           ByVal Y2 As Single, _
                           ByVal X As Single, _
                           ByVal Y As Single, _
                           ByVal tmpPageScale As Single) As Boolean

        Dim emTextWidth As Single

        Dim DrawStyle As cMeasure
        Dim lngDC As Graphics

        Dim objTextSize As SizeF

        Dim RectObjNum As Integer
        ' The measure attached to the line is looked up by its number as a string; if it is
        ' missing the function exits and returns the default False.
        RectObjNum = objClass.MeasureObjNum
        DrawStyle = colMeasure(Index)(RectObjNum.ToString)
        If DrawStyle Is Nothing Then
            Exit Function
        End If

        If DrawStyle.FlagDrawMeasure = False Then
            Return False
        End If
        'get measure infomation
        Dim MeasureInfo As MeasureInfo
        ' An empty measure string means there is no label to hit, so the function returns False.
        MeasureInfo = GetMeasureInfo(DrawStyle, ArrowObjNum)
        If MeasureInfo.strMeasure = String.Empty Then
            Exit Function
        End If

        Dim HDC As Integer
        Dim MRECTTemp As cAPIFunctions.RECTEx, MRECTExpTemp As cAPIFunctions.RECTEx

        Dim ptstrArray() As Point
        Dim ptCollision As Point

        Dim FontName As String
        Dim FontSize As Integer
        Dim FontBold As Integer
        With DrawStyle
            ' Weights 700 and 400 are the GDI bold and normal font weights passed on to the text
            ' measurement.
            FontName = mFontName.GetFontNameArray(.RectFontName)
            FontSize = .RectFontSize
            If .RectFontBold Then
                FontBold = 700
            Else
                FontBold = 400
            End If
        End With

        ' Text height in pixels is the point size times page scale times the point-to-pixel
        ' factor, floored at two points so very small scales still give a measurable label.
        emTextWidth = FontSize * tmpPageScale * cPublicVar.CPointToPixelY
        If emTextWidth < 2 * cPublicVar.CPointToPixelY Then emTextWidth = 2 * cPublicVar.CPointToPixelY

        With Pict
            ' A Graphics object is created only to obtain a device context for measuring the label
            ' text.
            lngDC = .CreateGraphics
        End With

        HDC = lngDC.GetHdc()
        objTextSize = GetMeasureTextSize(HDC, MeasureInfo.strMeasure, FontName, emTextWidth, FontBold, EnumTargetText.MM_Album)

        ' The device context must be released before the Graphics object is disposed, and no other
        ' drawing can use this Graphics while the handle is held.
        lngDC.ReleaseHdc(HDC)
        lngDC.Dispose()

        Dim XX As Single
        Dim emMeasure As Single
        ' Gap between the line and the label, taken from the measure's background setting and
        ' multiplied by the page scale.
        emMeasure = GetMeasureBT(DrawStyle.BackColorIndex) * tmpPageScale
        Dim RectLine As RectangleF
        With DrawStyle

            ' A measure type not matched below leaves the function with its default False.
            Select Case .Type
                Case EnumMeasureType.MM_Horz
                    ' Centres the label along the line; for X1 = 0, X2 = 100 and a text width of
                    ' 40 the label starts at X = 30.
                    XX = X1 + (X2 - X1 - objTextSize.Width) / 2
                    RectLine = GetMeasureRectangleF(XX, Y1, DrawStyle, MeasureInfo, objTextSize, emMeasure)

                    cAPIFunctions.SetRect(MRECTTemp, RectLine.Left, RectLine.Top, RectLine.Right, RectLine.Bottom)
                    cAPIFunctions.CopyRect(MRECTExpTemp, MRECTTemp)

                    ' Widens the hit rectangle by 2 pixels on the left and right only.
                    cAPIFunctions.InflateRect(MRECTExpTemp, 2, 0)

                    If cAPIFunctions.PtInRect(MRECTExpTemp, X, Y) Then
                        Return True
                    Else
                        Return False
                    End If
                Case EnumMeasureType.MM_Vert
                    Dim StartY As Single
                    ' For a vertical measure the text runs along Y, so the text width is centred
                    ' between Y1 and Y2.
                    StartY = Y1 + ((Y2 - Y1) - objTextSize.Width) / 2
                    If MeasureInfo.FlagStaggered = False Then
                        cAPIFunctions.SetRect(MRECTTemp, X1 - objTextSize.Height - emMeasure, StartY, X1 - emMeasure, StartY + objTextSize.Width)
                    Else
                        cAPIFunctions.SetRect(MRECTTemp, X1 + emMeasure, StartY, X1 + objTextSize.Height + emMeasure, StartY + objTextSize.Width)
                    End If

                    ' The label rectangle used for the test comes from GetMeasureRectangleF, which
                    ' receives the staggering flag through MeasureInfo.
                    RectLine = GetMeasureRectangleF(X1, StartY, DrawStyle, MeasureInfo, objTextSize, emMeasure)
                    cAPIFunctions.SetRect(MRECTTemp, RectLine.Left, RectLine.Top, RectLine.Right, RectLine.Bottom)
                    cAPIFunctions.CopyRect(MRECTExpTemp, MRECTTemp)

                    ' Widens the hit rectangle by 2 pixels at the top and bottom only, the label's
                    ' long direction here.
                    cAPIFunctions.InflateRect(MRECTExpTemp, 0, 2)
                    If cAPIFunctions.PtInRect(MRECTExpTemp, X, Y) Then
                        Return True
                    Else
                        Return False
                    End If
                Case EnumMeasureType.MM_Diagonal
                    Dim emRectWidth As Single
                    ' The label is laid out as if the line were horizontal, so only the segment
                    ' length is needed at first.
                    emRectWidth = CSng(Math.Sqrt((X1 - X2) * (X1 - X2) + (Y1 - Y2) * (Y1 - Y2)))


                    ReDim ptstrArray(3)

                    Dim ArrowAngle As Single
                    ArrowAngle = .Angle

                    ptCollision = New Point(X, Y)
                    Dim XX1, YY1 As Single

                    Dim XX2, YY2 As Single
                    XX2 = X1 + emRectWidth
                    YY2 = Y1

                    XX = X1 + (XX2 - X1 - objTextSize.Width) / 2

                    RectLine = GetMeasureRectangleF(XX, Y1, DrawStyle, MeasureInfo, objTextSize, emMeasure)
                    RotateXY(RectLine.Left - X1, RectLine.Top - Y1, ArrowAngle, XX2, YY2)
                    Dim MeasuredPoint As PointF
                    MeasuredPoint.X = X1 + XX2
                    MeasuredPoint.Y = Y1 + YY2

                    ' The unrotated label rectangle is widened by 2 pixels on each side before its
                    ' corners are turned.
                    Dim RectMeasure As New RectangleF(RectLine.Left, RectLine.Top, RectLine.Width, RectLine.Height)
                    RectMeasure.Inflate(2, 0)

                    ' Each corner is taken relative to (X1,Y1), rotated by the measure's stored
                    ' angle and moved back, giving the label's real outline on the slanted line;
                    ' the order left-top, right-top, right-bottom, left-bottom keeps the polygon
                    ' from crossing itself.
                    RotateXY(RectMeasure.Left - X1, RectMeasure.Top - Y1, ArrowAngle, XX2, YY2)
                    XX1 = X1 + XX2
                    YY1 = Y1 + YY2
                    ptstrArray(0).X = CInt(XX1)
                    ptstrArray(0).Y = CInt(YY1)

                    RotateXY(RectMeasure.Right - X1, RectMeasure.Top - Y1, ArrowAngle, XX2, YY2)
                    XX1 = X1 + XX2
                    YY1 = Y1 + YY2

                    ptstrArray(1).X = CInt(XX1)
                    ptstrArray(1).Y = CInt(YY1)

                    RotateXY(RectMeasure.Right - X1, RectMeasure.Bottom - Y1, ArrowAngle, XX2, YY2)
                    XX1 = X1 + XX2
                    YY1 = Y1 + YY2
                    ptstrArray(2).X = CInt(XX1)
                    ptstrArray(2).Y = CInt(YY1)


                    RotateXY(RectMeasure.Left - X1, RectMeasure.Bottom - Y1, ArrowAngle, XX2, YY2)
                    XX1 = X1 + XX2
                    YY1 = Y1 + YY2
                    ptstrArray(3).X = CInt(XX1)
                    ptstrArray(3).Y = CInt(YY1)

                    ' Same polygon test as IsPtInArrow, on the rotated label outline.
                    If cDrawPicture.IsPointInPolygon(ptCollision, 4, ptstrArray(0)) <> 0 Then
                        Return True
                    Else
                        Return False
                    End If

            End Select
        End With

    End Function

    ' ---------------------------
    ' Purpose: Get directional angle vector cursor
    '
    ' Input:  X1 & Y1 beginning coordinate
    '         X2 & Y2 ending coordinate
    ' ---------------------------
    Private Function GetDirectionCursor(ByVal X1 As Single, _
                                       ByVal Y1 As Single, _
                                       ByVal X2 As Single, _
                                       ByVal Y2 As Single) As Cursor
        ' Picks a resize cursor that runs along the line's own direction.
        Dim DirectionCode As Integer
        Dim Angle, Delta As Double

        If X2 > X1 Then
            Angle = 4.7123889798 + Math.Atan((Y2 - Y1) / (X2 - X1))
        ElseIf X2 < X1 Then
            Angle = 1.5707963266 + Math.Atan((Y2 - Y1) / (X2 - X1))
        ElseIf Y2 > Y1 Then
            Angle = 0
        Else
            Angle = cPublicVar.pai
        End If

        Delta = 0.39269908165
        ' The angle is split into 16 sectors of pi/8; CInt rounds to the nearest sector, so codes
        ' run from 0 to 16.
        DirectionCode = CInt(Angle / Delta)
        Angle = DirectionCode * Delta

        ' Earlier branches win at shared borders, so codes 0, 1, 7, 8, 9, 15 and 16 give SizeNS,
        ' 2, 3, 10 and 11 give SizeNESW, 4, 5, 12 and 13 give SizeWE, and only 6 and 14 give
        ' SizeNWSE; a line from (0,0) to (100,0) has angle 3*pi/2, code 12, and gets SizeWE.
        If (DirectionCode >= 15) Or (DirectionCode <= 1) Or _
            (DirectionCode >= 7 And DirectionCode <= 9) Then
            GetDirectionCursor = Cursors.SizeNS
        ElseIf (DirectionCode >= 1 And DirectionCode <= 3) Or _
            (DirectionCode >= 9 And DirectionCode <= 11) Then
            GetDirectionCursor = Cursors.SizeNESW
        ElseIf (DirectionCode >= 3 And DirectionCode <= 5) Or _
            (DirectionCode >= 11 And DirectionCode <= 13) Then
            GetDirectionCursor = Cursors.SizeWE
        Else
            GetDirectionCursor = Cursors.SizeNWSE
        End If

    End Function

    ''' <summary>
    ''' Same sector codes as GetDirectionCursor, but each cursor is turned 90 degrees, so the cursor
    ''' runs across the line, the direction in which a measure line is dragged.
    ''' </summary>
    Private Function GetMeasuredDirectionCursor(ByVal X1 As Single, _
                                       ByVal Y1 As Single, _
                                       ByVal X2 As Single, _
                                       ByVal Y2 As Single) As Cursor
        Dim DirectionCode As Integer
        Dim Angle, Delta As Double

        If X2 > X1 Then
            Angle = 4.7123889798 + Math.Atan((Y2 - Y1) / (X2 - X1))
        ElseIf X2 < X1 Then
            Angle = 1.5707963266 + Math.Atan((Y2 - Y1) / (X2 - X1))
        ElseIf Y2 > Y1 Then
            Angle = 0
        Else
            Angle = cPublicVar.pai
        End If

        Delta = 0.39269908165
        DirectionCode = CInt(Angle / Delta)
        Angle = DirectionCode * Delta

        ' Codes 0, 1, 7, 8, 9, 15 and 16 now give SizeWE, 2, 3, 10 and 11 give SizeNWSE, 4, 5, 12
        ' and 13 give SizeNS, and 6 and 14 give SizeNESW.
        If (DirectionCode >= 15) Or (DirectionCode <= 1) Or _
            (DirectionCode >= 7 And DirectionCode <= 9) Then
            GetMeasuredDirectionCursor = Cursors.SizeWE
        ElseIf (DirectionCode >= 1 And DirectionCode <= 3) Or _
            (DirectionCode >= 9 And DirectionCode <= 11) Then
            GetMeasuredDirectionCursor = Cursors.SizeNWSE
        ElseIf (DirectionCode >= 3 And DirectionCode <= 5) Or _
            (DirectionCode >= 11 And DirectionCode <= 13) Then
            GetMeasuredDirectionCursor = Cursors.SizeNS
        Else
            GetMeasuredDirectionCursor = Cursors.SizeNESW
        End If

    End Function

    ' ---------------------------
    ' Purpose: Preparation for moving the whole line ending
    '
    ' Output:  pX & pY. move vector
    ' ---------------------------
    Private Sub MeasuredSingleLineMove(ByVal Index As Integer, ByVal X As Double, ByVal Y As Double, _
                                        ByRef X1 As Double, _
                                         ByRef Y1 As Double, _
                                         ByRef X2 As Double, _
                                         ByRef Y2 As Double, _
                                         ByRef pX As Double, _
                                         ByRef pY As Double, _
                                       ByVal Xorg As Double, ByVal Yorg As Double, ByVal tmpPageScale As Double)


        Dim MeasuredPointDef As PointD
        ' The offset is computed from the cursor position; if a lookup fails inside
        ' GetMeasuredMoveDef the offset is (0,0) and the line stays put.
        MeasuredPointDef = GetMeasuredMoveDef(Index, X, Y, Xorg, Yorg, tmpPageScale)
        ' Both endpoints take the same offset, so the line moves without changing length or angle.
        X1 = X1 + MeasuredPointDef.X
        X2 = X2 + MeasuredPointDef.X
        Y1 = Y1 + MeasuredPointDef.Y
        Y2 = Y2 + MeasuredPointDef.Y


        ' The moved endpoints are published through the module fields as well as through the ByRef
        ' arguments.
        ArrowSnX = X1
        ArrowSnY = Y1
        ArrowEnX = X2
        ArrowEnY = Y2

        ' The offset itself is handed back so the neighbouring extension lines can be shifted by
        ' the same amount.
        pX = MeasuredPointDef.X
        pY = MeasuredPointDef.Y

    End Sub

    Private Sub MeasuredSingleArrowMove(ByVal Index As Integer, ByVal pHDC As Integer, ByVal pX As Double, ByVal pY As Double, _
    ByVal Xorg As Double, ByVal Yorg As Double, ByVal tmpPageScale As Double)
        Dim PrevPoint As Point
        Dim neighborArrowLine As cLine = Nothing

        Dim ArrowLineL4 As cLine = Nothing
        ' The dragged line is found through m_MeasuredLineObjNum in colLine, not in colArrow,
        ' where its neighbours are looked up.
        Dim tmpArrowLine As cLine = colLine(Index)(m_MeasuredLineObjNum.ToString)
        If tmpArrowLine Is Nothing Then Exit Sub

        Dim pOldX, pOldY, pNewX, pNewY As Double

        With tmpArrowLine
            ' Stored coordinates become pixels as origin plus value times page scale, the
            ' conversion used throughout the drag routines.
            pOldX = Xorg + .PX1 * tmpPageScale
            pOldY = Yorg + .PY1 * tmpPageScale
            pNewX = Xorg + .PX2 * tmpPageScale
            pNewY = Yorg + .PY2 * tmpPageScale
        End With
        Dim Theta As Double
        ' Slope angle of the dragged line, pi/2 when it is vertical; its start point is used below
        ' as a point on that line.
        If pOldX <> pNewX Then
            Theta = Math.Atan((pNewY - pOldY) / (pNewX - pOldX))
        Else
            Theta = Math.PI / 2
        End If


        Dim CircleArrowNum1, CircleArrowNum2 As Integer
        Dim ArrowL1Length As Double
        Dim tmpMeasure As cMeasure
        ' GetNeighborArrowNum fills the two neighbour numbers; this code treats 0 for the first
        ' and 10000 for the second as "no neighbour".
        GetNeighborArrowNum(Index, tmpArrowLine, m_MeasuredLineObjNum, CircleArrowNum1, CircleArrowNum2)
        tmpMeasure = colMeasure(Index)(tmpArrowLine.MeasureObjNum.ToString)
        If tmpMeasure Is Nothing Then Exit Sub
        ' A listed neighbour that is missing from colArrow aborts the redraw completely.
        If CircleArrowNum1 <> 0 Then
            neighborArrowLine = colArrow(Index)(CircleArrowNum1.ToString)
            If neighborArrowLine Is Nothing Then Exit Sub
        Else
            ' In a double-row measure a missing neighbour is replaced by the measure's last arrow
            ' number, which is not checked for Nothing, so it is drawn only when found.
            If tmpMeasure.Row = EnumMeasureRow.MM_Double Then
                CircleArrowNum1 = tmpMeasure.ArrowObjNum(tmpMeasure.ArrowNum - 1)
                neighborArrowLine = colArrow(Index)(CircleArrowNum1.ToString)
            End If
        End If
        If CircleArrowNum2 <> 10000 Then
            ArrowLineL4 = colArrow(Index)(CircleArrowNum2.ToString)
            If ArrowLineL4 Is Nothing Then Exit Sub
        Else
            If tmpMeasure.Row = EnumMeasureRow.MM_Double Then
                CircleArrowNum2 = tmpMeasure.ArrowObjNum(tmpMeasure.ArrowNum - 1)
                ArrowLineL4 = colArrow(Index)(CircleArrowNum2.ToString)
            End If
        End If
        Dim pSelfNewX, pSelfNewY As Double
        ' The dragged line's start is kept here because pOldX and pOldY are reused for the
        ' neighbour's coordinates next.
        pSelfNewX = pOldX : pSelfNewY = pOldY
        If neighborArrowLine IsNot Nothing Then

            With neighborArrowLine
                pOldX = Xorg + .PX1 * tmpPageScale
                pOldY = Yorg + .PY1 * tmpPageScale
                pNewX = Xorg + .PX2 * tmpPageScale
                pNewY = Yorg + .PY2 * tmpPageScale
            End With

            ' Distance from the dragged line's start to the line through the neighbour's first
            ' point at the dragged line's angle; under 1 pixel means that point lies on the
            ' dragged line.
            ArrowL1Length = GetVerticalLineFootH(Theta, pOldX, pOldY, pSelfNewX, pSelfNewY)

            ' Only the neighbour endpoint that touches the dragged line follows the offset; the
            ' other end stays fixed.
            If ArrowL1Length < 1 Then
                pOldX = pOldX + pX
                pOldY = pOldY + pY
            Else
                pNewX = pNewX + pX
                pNewY = pNewY + pY
            End If


            Dim hPen As Int32, hPenOld As Int32
            ' Pen style 2, width 1, black; the old pen is restored before the new one is deleted,
            ' since a pen still selected into the context should not be deleted.
            hPen = cAPIFunctions.CreatePen(2, 1, cAlbum2.FromColor(System.Drawing.Color.Black))
            hPenOld = cAPIFunctions.SelectObject(pHDC, hPen)
            cAPIFunctions.MoveToEx(pHDC, CInt(pOldX), CInt(pOldY), PrevPoint)
            cAPIFunctions.LineTo(pHDC, CInt(pNewX), CInt(pNewY))
            cAPIFunctions.SelectObject(pHDC, hPenOld)
            cAPIFunctions.DeleteObject(hPen)
        End If

        ' Same endpoint choice and drawing for the second neighbour, again measured against the
        ' dragged line's saved start.
        If ArrowLineL4 IsNot Nothing Then


            With ArrowLineL4
                pOldX = Xorg + .PX1 * tmpPageScale
                pOldY = Yorg + .PY1 * tmpPageScale
                pNewX = Xorg + .PX2 * tmpPageScale
                pNewY = Yorg + .PY2 * tmpPageScale
            End With

            ArrowL1Length = GetVerticalLineFootH(Theta, pOldX, pOldY, pSelfNewX, pSelfNewY)

            If ArrowL1Length < 1 Then
                pOldX = pOldX + pX
                pOldY = pOldY + pY
            Else
                pNewX = pNewX + pX
                pNewY = pNewY + pY
            End If

            Dim hPen As Int32, hPenOld As Int32
            hPen = cAPIFunctions.CreatePen(2, 1, cAlbum2.FromColor(System.Drawing.Color.Black))
            hPenOld = cAPIFunctions.SelectObject(pHDC, hPen)
            cAPIFunctions.MoveToEx(pHDC, CInt(pOldX), CInt(pOldY), PrevPoint)
            cAPIFunctions.LineTo(pHDC, CInt(pNewX), CInt(pNewY))

            cAPIFunctions.SelectObject(pHDC, hPenOld)
            cAPIFunctions.DeleteObject(hPen)
        End If

    End Sub


    ''' <summary>
    ''' Turns a perpendicular distance into the length along a line slanted by Theta; h = 10 with
    ''' Theta = pi/3 gives 10 / 0.5 = 20, and Theta = 0 leaves h unchanged; the exact pi/2 test
    ''' avoids dividing by a zero cosine.
    ''' </summary>
    Private Function Seth(ByVal h As Single, ByVal Theta As Single) As Single
        If Theta <> CSng(System.Math.PI / 2) Then
            Seth = System.Math.Abs(h / System.Math.Cos(Theta))
        Else
            Seth = h
        End If
    End Function

    Private Function GetMeasuredMoveDef(ByVal Index As Integer, ByVal X As Double, ByVal Y As Double, _
                                       ByVal Xorg As Double, ByVal Yorg As Double, ByVal tmpPageScale As Double) As PointD
        Dim MindisBetweenExtendLine As Double
        ' Smallest allowed distance, in pixels, between the dragged line and the far end of the
        ' reference extension line.
        MindisBetweenExtendLine = 2 * tmpPageScale

        Dim Theta, a, b, OrgX1, OrgY1 As Double
        Dim t As Double  ' Dis between extend line

        Dim emLineWidth As Double


        Dim neighborArrowLine As cLine = Nothing
        Dim ArrowLineL4 As cLine = Nothing

        Dim tmpArrowLine As cLine
        tmpArrowLine = colLine(Index)(m_MeasuredLineObjNum.ToString)
        ' An early exit returns a PointD with both coordinates zero, which callers apply as no
        ' movement.
        If tmpArrowLine Is Nothing Then Exit Function

        Dim tmpMeasure As cMeasure
        tmpMeasure = colMeasure(Index)(tmpArrowLine.MeasureObjNum.ToString)
        If tmpMeasure Is Nothing Then Exit Function

        Dim bDisArrowLine2L3, bDisL3L4 As Double
        With tmpArrowLine
            OrgX1 = Xorg + .PX1 * tmpPageScale
            OrgY1 = Yorg + .PY1 * tmpPageScale
            a = Xorg + .PX2 * tmpPageScale
            b = Yorg + .PY2 * tmpPageScale
        End With

        Dim CircleArrowNum1, CircleArrowNum2 As Integer
        ' Neighbour numbers use the same 0 and 10000 meanings as in MeasuredSingleArrowMove.
        GetNeighborArrowNum(Index, tmpArrowLine, m_MeasuredLineObjNum, CircleArrowNum1, CircleArrowNum2)


        If CircleArrowNum1 <> 0 Then
            neighborArrowLine = colArrow(Index)(CircleArrowNum1.ToString)
            If neighborArrowLine Is Nothing Then Exit Function
        End If
        If CircleArrowNum2 <> 10000 Then
            ArrowLineL4 = colArrow(Index)(CircleArrowNum2.ToString)
            If ArrowLineL4 Is Nothing Then Exit Function
        End If
        Dim bDisL1L2, bDisL2L3 As Double
        Dim OrgArrowX1, OrgArrowY1, OrgArrowX2, OrgArrowY2 As Double

        ' With a first neighbour, the upper limit t is the sum of both neighbours' lengths minus
        ' the minimum gap, and that neighbour becomes the reference line.
        If neighborArrowLine IsNot Nothing Then   ' Left Stagger
            With neighborArrowLine
                OrgArrowX1 = Xorg + .PX1 * tmpPageScale
                OrgArrowY1 = Yorg + .PY1 * tmpPageScale
                OrgArrowX2 = Xorg + .PX2 * tmpPageScale
                OrgArrowY2 = Yorg + .PY2 * tmpPageScale

                emLineWidth = MindisBetweenExtendLine
                bDisL1L2 = System.Math.Sqrt((OrgArrowX1 - OrgArrowX2) * (OrgArrowX1 - OrgArrowX2) + (OrgArrowY1 - OrgArrowY2) * (OrgArrowY1 - OrgArrowY2))
            End With
            If ArrowLineL4 IsNot Nothing Then
                With ArrowLineL4
                    Dim L4X1, L4X2, L4Y1, L4Y2 As Double
                    L4X1 = Xorg + .PX1 * tmpPageScale
                    L4Y1 = Yorg + .PY1 * tmpPageScale
                    L4X2 = Xorg + .PX2 * tmpPageScale
                    L4Y2 = Yorg + .PY2 * tmpPageScale

                    bDisL3L4 = System.Math.Sqrt((L4X1 - L4X2) * (L4X1 - L4X2) + (L4Y1 - L4Y2) * (L4Y1 - L4Y2))
                End With
            Else
                ' A missing second neighbour counts as 10000 pixels, which in practice lifts the
                ' upper limit.
                bDisL3L4 = 10000
            End If
            t = bDisL1L2 + bDisL3L4 - emLineWidth
        Else


            ' Without a first neighbour, bDisL1L2 stays 0, the second neighbour becomes the
            ' reference line, and t is 10000 minus the minimum gap.
            emLineWidth = MindisBetweenExtendLine

            If ArrowLineL4 IsNot Nothing Then
                With ArrowLineL4
                    OrgArrowX1 = Xorg + .PX1 * tmpPageScale
                    OrgArrowY1 = Yorg + .PY1 * tmpPageScale
                    OrgArrowX2 = Xorg + .PX2 * tmpPageScale
                    OrgArrowY2 = Yorg + .PY2 * tmpPageScale
                End With
            End If
            bDisL3L4 = 10000
            t = bDisL1L2 + bDisL3L4 - emLineWidth
        End If

        ' Slope angle of the dragged line in its current position, pi/2 when vertical.
        If OrgX1 <> a Then
            Theta = Math.Atan((b - OrgY1) / (a - OrgX1))
        Else
            Theta = Math.PI / 2
        End If
        Dim X00, Y00 As Double
        ' If the reference line's first point lies more than 1 pixel off the dragged line it is
        ' the far end; otherwise the second point is.
        bDisArrowLine2L3 = GetVerticalLineFootH(Theta, OrgX1, OrgY1, OrgArrowX1, OrgArrowY1)
        If bDisArrowLine2L3 > 1 Then
            X00 = OrgArrowX1
            Y00 = OrgArrowY1
        Else
            X00 = OrgArrowX2
            Y00 = OrgArrowY2
        End If
        ' Distance of the cursor from the line through the far end parallel to the dragged line,
        ' which is the new length wanted for the reference line.
        bDisArrowLine2L3 = GetVerticalLineFootH(Theta, X, Y, X00, Y00)
        ' Valid judgement
        bDisArrowLine2L3 = Seth(bDisArrowLine2L3, tmpMeasure.SubLineAngle)
        ' The new length is clamped between the minimum gap and t.
        If bDisArrowLine2L3 < emLineWidth Then bDisArrowLine2L3 = emLineWidth
        If bDisArrowLine2L3 > t Then bDisArrowLine2L3 = t
        ' Current length of the reference line; the offset below rescales this line's vector from
        ' this length to the clamped one.
        bDisL2L3 = System.Math.Sqrt((OrgArrowX1 - OrgArrowX2) * (OrgArrowX1 - OrgArrowX2) + (OrgArrowY1 - OrgArrowY2) * (OrgArrowY1 - OrgArrowY2))
        ' From here Theta is the measure's stored angle, used for Y on slanted reference lines.
        Theta = tmpMeasure.Angle
        ' The vector from the far end toward the near end is scaled to the new length and its old
        ' value subtracted, giving how far the near end, and the whole dragged line, must move.
        If OrgArrowX1 <> OrgArrowX2 Then
            If X00 = OrgArrowX1 Then
                If OrgArrowX1 = OrgArrowX2 Or OrgArrowY1 = OrgArrowY2 Then
                    X = (OrgArrowX2 - OrgArrowX1) * bDisArrowLine2L3 / bDisL2L3 - (OrgArrowX2 - OrgArrowX1)
                    Y = (OrgArrowY2 - OrgArrowY1) * bDisArrowLine2L3 / bDisL2L3 - (OrgArrowY2 - OrgArrowY1)
                Else
                    X = (OrgArrowX2 - OrgArrowX1) * bDisArrowLine2L3 / bDisL2L3 - (OrgArrowX2 - OrgArrowX1)
                    Y = X * System.Math.Tan(Theta)
                End If
            Else
                If OrgArrowX1 = OrgArrowX2 Or OrgArrowY1 = OrgArrowY2 Then
                    X = (OrgArrowX1 - OrgArrowX2) * bDisArrowLine2L3 / bDisL2L3 - (OrgArrowX1 - OrgArrowX2)
                    Y = (OrgArrowY1 - OrgArrowY2) * bDisArrowLine2L3 / bDisL2L3 - (OrgArrowY1 - OrgArrowY2)
                Else
                    X = (OrgArrowX1 - OrgArrowX2) * bDisArrowLine2L3 / bDisL2L3 - (OrgArrowX1 - OrgArrowX2)
                    Y = X * System.Math.Tan(Theta)
                End If
            End If
        Else
            ' Vertical reference line example: far end (50,20), near end (50,100), cursor distance
            ' 40, so X = 0 and Y = 80 * 40 / 80 - 80 = -40, moving the dragged line up to y = 60.
            If Y00 = OrgArrowY1 Then
                X = (OrgArrowX2 - OrgArrowX1) * bDisArrowLine2L3 / bDisL2L3 - (OrgArrowX2 - OrgArrowX1)
                Y = (OrgArrowY2 - OrgArrowY1) * bDisArrowLine2L3 / bDisL2L3 - (OrgArrowY2 - OrgArrowY1)
            Else
                X = (OrgArrowX1 - OrgArrowX2) * bDisArrowLine2L3 / bDisL2L3 - (OrgArrowX1 - OrgArrowX2)
                Y = (OrgArrowY1 - OrgArrowY2) * bDisArrowLine2L3 / bDisL2L3 - (OrgArrowY1 - OrgArrowY2)
            End If
        End If
        ' The offset is returned in pixels, ready to be added to both endpoints of the dragged
        ' line.
        Dim tmpPointD As New PointD
        tmpPointD.X = X
        tmpPointD.Y = Y
        Return tmpPointD
    End Function

    Private Sub MeasuredSingleLineStretch(ByVal Index As Integer, ByVal X As Double, ByVal Y As Double, _
                                        ByRef X1 As Double, _
                                         ByRef Y1 As Double, _
                                         ByRef X2 As Double, _
                                         ByRef Y2 As Double, _
                                         ByRef pX As Double, _
                                         ByRef pY As Double, _
                                       ByVal Xorg As Double, ByVal Yorg As Double, ByVal tmpPageScale As Double)
        Dim MeasuredPointDef As PointD
        ' The offset is applied to the end point only, so stretching keeps the start fixed and
        ' changes the length along the line's direction.
        MeasuredPointDef = GetMeasuredStretchDef(Index, X, Y, Xorg, Yorg, tmpPageScale)
        X2 = X2 + MeasuredPointDef.X
        Y2 = Y2 + MeasuredPointDef.Y
        ArrowSnX = X1
        ArrowSnY = Y1
        ArrowEnX = X2
        ArrowEnY = Y2
        pX = MeasuredPointDef.X
        pY = MeasuredPointDef.Y
    End Sub

    Private Function GetMeasuredStretchDef(ByVal Index As Integer, ByVal X As Double, ByVal Y As Double, _
                                       ByVal Xorg As Double, ByVal Yorg As Double, ByVal tmpPageScale As Double) As PointD
        Dim tmpArrowLine As cLine
        tmpArrowLine = colLine(Index)(m_MeasuredLineObjNum.ToString)
        If tmpArrowLine Is Nothing Then Exit Function
        Dim tmpMeasure As cMeasure
        tmpMeasure = colMeasure(Index)(tmpArrowLine.MeasureObjNum.ToString)
        If tmpMeasure Is Nothing Then Exit Function
        Dim RowLength As Single = 0
        Dim emExtendLength As Single
        ' The measure's extension length is converted from millimetres to pixels and scaled; 12
        ' scaled pixels are added to give the shortest length allowed.
        emExtendLength = tmpMeasure.ExtendLength * cPublicVar.CMillToPixelY * tmpPageScale
        Dim MindisBetweenExtendLine As Double
        MindisBetweenExtendLine = emExtendLength + 12 * tmpPageScale
        ' The first and last lines of a double-row measure must also clear the row spacing, so it
        ' is added to the minimum.
        If tmpMeasure IsNot Nothing AndAlso tmpMeasure.Row = EnumMeasureRow.MM_Double AndAlso _
                 (m_MeasuredLineObjNum = tmpMeasure.LineObjNum(0) Or _
                 m_MeasuredLineObjNum = tmpMeasure.LineObjNum(tmpMeasure.LineNum - 1)) _
                 Then
            RowLength = tmpMeasure.RowLength * cPublicVar.CMillToPixelY * tmpPageScale
        End If


        Dim Theta, a, b, h As Double
        Dim OrgX1, OrgY1 As Double
        With tmpArrowLine
            OrgX1 = Xorg + .PX1 * tmpPageScale
            OrgY1 = Yorg + .PY1 * tmpPageScale
            a = Xorg + .PX2 * tmpPageScale
            b = Yorg + .PY2 * tmpPageScale
        End With
        If OrgX1 <> a Then
            Theta = Math.Atan((b - OrgY1) / (a - OrgX1))
        Else
            Theta = Math.PI / 2
        End If
        ' Adding pi/2 gives the perpendicular through the start point, so the distance below is
        ' the cursor's projection along the line from its start.
        Theta = Theta + Math.PI / 2
        ' Example: line (0,0) to (0,50), cursor (5,80): the perpendicular is horizontal and h =
        ' 80.
        h = GetVerticalLineFootH(Theta, OrgX1, OrgY1, X, Y)

        ' Seth adjusts the projected length for the measure's sub-line angle.
        h = Seth(h, tmpMeasure.SubLineAngle)
        Dim L, Def As Double
        Dim h1 As Double
        h1 = Math.Sqrt((OrgX1 - a) * (OrgX1 - a) + (OrgY1 - b) * (OrgY1 - b))
        ' h is unsigned, so dragging behind the start still yields a positive length, and it is
        ' raised to the minimum when shorter.
        If h < RowLength + MindisBetweenExtendLine Then h = RowLength + MindisBetweenExtendLine

        ' Rescales the start-to-end vector from h1 to h; in the example L = 0 and Def = 50 * 80 /
        ' 50 - 50 = 30, moving the end to (0,80).
        L = (a - OrgX1) * h / h1 - (a - OrgX1)
        Def = (b - OrgY1) * h / h1 - (b - OrgY1)
        Dim tmpPointD As New PointD
        tmpPointD.X = L
        tmpPointD.Y = Def
        Return tmpPointD
    End Function

    ' ---------------------------
    ' Purpose: Calculate the vertical line footage from a point to the other point
    '
    ' Input:  Theta --- line angle
    '         XX1 & YY1 ---- line starting coordinate
    '         X0 & Y0 ---- outside point coordinate
    ' Output:  Vertical line length
    ' ---------------------------
    Public Function GetVerticalLineFootH(ByVal Theta As Double, ByVal XX1 As Double, _
                                         ByVal YY1 As Double, ByVal X0 As Double, _
                                         ByVal Y0 As Double) As Double
        ' The factor 100 appears in both numerator and denominator, so it cancels out of the
        ' distance.
        Const Max As Double = 100
        Dim Temp As Double
        ' Point-to-line distance |tan(Theta)(X0 - XX1) - (Y0 - YY1)| / sqrt(1 + tan(Theta)^2); for
        ' Theta = 0, line through (0,100) and point (50,20) it gives 80.
        If Theta <> Math.PI / 2 Then
            Temp = Max * Math.Tan(Theta)
            GetVerticalLineFootH = Math.Abs(Temp * X0 - Max * Y0 _
            - Temp * XX1 + Max * YY1) / _
            Math.Sqrt(Max * Max + Temp * Temp)
        Else
            ' Exactly vertical line: the distance is the horizontal gap alone.
            GetVerticalLineFootH = Math.Abs(X0 - XX1)
        End If
    End Function

    ' ---------------------------
    ' Purpose: Change divegent angle to 15s size
    '
    ' Input: X1 & Y1 one point coordinate
    '         X2 & Y2 the other point coordinate
    ' Output:  X2 & Y2
    ' ---------------------------
    Public Sub AngleByStep(ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single)
        Dim K As Integer
        Dim Length As Single
        Dim Angle As Double
        Dim Theta As Double

        ' Same direction convention as the arrow routines, measured from point 1 to point 2; only
        ' X2 and Y2 are changed.
        If X2 > X1 Then
            Theta = 4.7123889798 + Math.Atan((Y2 - Y1) / (X2 - X1))
        ElseIf X2 < X1 Then
            Theta = 1.5707963266 + Math.Atan((Y2 - Y1) / (X2 - X1))
        ElseIf Y2 > Y1 Then
            Theta = 0
        Else
            Theta = cPublicVar.pai
        End If

        ' The step is pi/12 (15 degrees); CInt rounds Theta to the nearest step, giving K from 0
        ' to 24.
        Angle = 0.26179938776666667
        K = CInt(Theta / Angle)
        Theta = K * Angle

        ' Point 2 is rebuilt at the original length along the snapped direction; for (0,0) to
        ' (10,1) Theta is about 4.81, K = 18, and point 2 becomes about (10.05, 0).
        Length = CSng(Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1)))
        RotateXY(0, Length, Theta, X2, Y2)
        X2 = X1 + X2
        Y2 = Y1 + Y2

        ' For vertical, horizontal and 45-degree steps the coordinate is set exactly, so no
        ' rounding error from the sine and cosine remains.
        Select Case K
            Case 0, 12
                X2 = X1
            Case 6, 18
                Y2 = Y1
            Case 3, 15
                ' At K = 3 the rotated vector is (-a, a), so Y2 = Y1 - (X2 - X1) gives an exact
                ' 45-degree diagonal.
                Y2 = Y1 - (X2 - X1)
            Case 9, 21
                Y2 = Y1 + (X2 - X1)
        End Select

    End Sub

    Public Enum EnumArrowHandlePos
        mm_None
        mm_No1Handle
        mm_No2Handle
        mm_InArrow
    End Enum

    Public Enum EnumArrowHeadSize
        mm_Small
        mm_Medium
        mm_Big
    End Enum
    ''' <summary>
    ''' In the length tables above only mm_Circle gives different lengths; every other style uses
    ''' the same table.
    ''' </summary>
    Public Enum EnumArrowHeadStyle
        mm_Triangle
        mm_OpenLine
        mm_Circle
        mm_None
    End Enum

    ''' <summary>
    ''' Double-precision point returned by the drag offset functions; an early exit returns it with
    ''' X and Y both zero.
    ''' </summary>
    Public Structure PointD
        Dim X As Double
        Dim Y As Double
    End Structure

End Module
