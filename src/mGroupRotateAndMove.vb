' Rotates drawing objects and point arrays about a pivot, and recomputes a group's bounding box
' from its members. GetObjectCenter and RotateObjectAroundPoint take any shape as Object and read
' its corner fields by late binding, which Option Strict Off permits. They pick those fields by
' the EnumObjectSelect value the caller passes. ExtendGroupBoundary combines them: it copies each
' group member from the per-page hashtables, moves the copy into the group's unrotated frame, and
' folds its corners into new extents that it writes back to the group. Every rotation goes through
' mArrowObject.RotateXY applied to offsets from the pivot.
Option Strict Off

Module mGroupRotateAndMove

    ''' <summary>
    ''' Returns in CX, CY the midpoint of the object's two stored corners. Groups, rectangles and
    ''' ellipses use PX1..PY2, and polygons use their Rect_tl/Rect_br box. For any other kind the
    ''' temporaries stay at zero, so the result is (0, 0). Lines and arrows get no branch here,
    ''' which is why ExtendGroupBoundary averages their endpoints itself. Example: corners (10, 20)
    ''' and (30, 60) give (20, 40).
    ''' </summary>
    Public Sub GetObjectCenter(ByVal mObj As Object, ByRef CX As Single, ByRef CY As Single, ByVal tmpObjectSelect As mObjectCommon.EnumObjectSelect)
        Dim tmpX1 As Single, tmpX2 As Single
        Dim tmpY1 As Single, tmpY2 As Single

        If (tmpObjectSelect = mObjectCommon.EnumObjectSelect.mm_Group) Or (tmpObjectSelect = mObjectCommon.EnumObjectSelect.mm_Rect) Or (tmpObjectSelect = mObjectCommon.EnumObjectSelect.mm_Ellipse) Then
            With mObj
                tmpX1 = .PX1
                tmpY1 = .PY1
                tmpX2 = .PX2
                tmpY2 = .PY2
            End With
        ElseIf tmpObjectSelect = mObjectCommon.EnumObjectSelect.mm_Polygon Then
            With mObj
                tmpX1 = .Rect_tl.x
                tmpY1 = .Rect_tl.y
                tmpX2 = .Rect_br.x
                tmpY2 = .Rect_br.y
            End With
        End If
        CX = (tmpX1 + tmpX2) / 2
        CY = (tmpY1 + tmpY2) / 2
    End Sub

    ''' <summary>
    ''' Rotates an object in place about ptF by the given rotation. Each stored point is shifted to
    ''' be relative to the pivot, turned by RotateXY, and shifted back. Two-corner kinds (group,
    ''' rectangle, ellipse, lead, arrow, line) have both PX/PY corners moved. Polygons have their
    ''' bounding corners and each vertex moved. Any other kind is left untouched.
    ''' </summary>
    Public Sub RotateObjectAroundPoint(ByVal objClass As Object, ByVal rotation As Single, ByVal ptF As PointF, ByVal tmpObjectSelect As mObjectCommon.EnumObjectSelect)
        '*****************************
        Dim Old_X As Single = ptF.X 'Old X and Y of refer point 
        Dim Old_Y As Single = ptF.Y
        '**************************
        Dim tmpX1 As Single, tmpX2 As Single
        Dim tmpY1 As Single, tmpY2 As Single
        Dim tmpPoint As mPolygonObject.Vector2f
        Dim aX As Single, aY As Single

        If (tmpObjectSelect = mObjectCommon.EnumObjectSelect.mm_Group) Or (tmpObjectSelect = mObjectCommon.EnumObjectSelect.mm_Rect) Or (tmpObjectSelect = mObjectCommon.EnumObjectSelect.mm_Ellipse) Or _
        (tmpObjectSelect = mObjectCommon.EnumObjectSelect.mm_Lead) Or (tmpObjectSelect = mObjectCommon.EnumObjectSelect.mm_Arrow) Or (tmpObjectSelect = mObjectCommon.EnumObjectSelect.mm_Line) Then
            With objClass
                tmpX1 = .PX1
                tmpY1 = .PY1
                tmpX2 = .PX2
                tmpY2 = .PY2

                ' RotateXY works on offsets, so the subtraction before it and the addition after
                ' it make the pivot, not the origin, the centre of rotation.
                mArrowObject.RotateXY(tmpX1 - Old_X, tmpY1 - Old_Y, rotation, aX, aY)
                .PX1 = aX + Old_X
                .PY1 = aY + Old_Y

                mArrowObject.RotateXY(tmpX2 - Old_X, tmpY2 - Old_Y, rotation, aX, aY)
                .PX2 = aX + Old_X
                .PY2 = aY + Old_Y
            End With
        ElseIf tmpObjectSelect = mObjectCommon.EnumObjectSelect.mm_Polygon Then
            ' The polygon's box corners are rotated like any other point, so after a non-zero
            ' rotation Rect_tl need not stay above and left of Rect_br.
            With objClass
                tmpX1 = .Rect_tl.x
                tmpY1 = .Rect_tl.y
                tmpX2 = .Rect_br.x
                tmpY2 = .Rect_br.y

                mArrowObject.RotateXY(tmpX1 - Old_X, tmpY1 - Old_Y, rotation, aX, aY)
                ' Vector2f is used here without New, so it is a structure. The rotated point is
                ' built in tmpPoint and assigned as a whole value, which lets tmpPoint be reused
                ' for the next corner and each vertex.
                tmpPoint.x = aX + Old_X
                tmpPoint.y = aY + Old_Y
                .Rect_tl = tmpPoint

                mArrowObject.RotateXY(tmpX2 - Old_X, tmpY2 - Old_Y, rotation, aX, aY)
                tmpPoint.x = aX + Old_X
                tmpPoint.y = aY + Old_Y
                .Rect_br = tmpPoint

                ' Vertices 0 through NumPoint - 1 are rotated. With NumPoint at zero the loop does
                ' nothing and only the box corners move.
                For i As Integer = 0 To .NumPoint - 1
                    tmpX1 = .Point(i).x
                    tmpY1 = .Point(i).y


                    mArrowObject.RotateXY(tmpX1 - Old_X, tmpY1 - Old_Y, rotation, aX, aY)
                    tmpPoint.x = aX + Old_X
                    tmpPoint.y = aY + Old_Y
                    .Point(i) = tmpPoint
                Next
            End With
        End If


    End Sub
    ''' <summary>
    ''' Rotates each point of PT in place around ptF, using the same pivot-relative RotateXY step as
    ''' RotateObjectAroundPoint. PointF is a structure, so PT(i).X and PT(i).Y are set directly on
    ''' the array element. The upper bound comes from cDrawPicture.GetUbound for dimension 0.
    ''' </summary>
    Public Sub RotateArrayPointAroundPoint(ByRef PT() As PointF, ByVal rotation As Single, ByVal ptF As PointF)
        '*****************************
        Dim Old_X As Single = ptF.X 'Old X and Y of refer point 
        Dim Old_Y As Single = ptF.Y
        '**************************
        Dim tmpX1 As Single, tmpX2 As Single
        Dim tmpY1 As Single, tmpY2 As Single
        For i As Integer = 0 To cDrawPicture.GetUbound(PT, 0)
            tmpX1 = PT(i).X
            tmpY1 = PT(i).Y


            mArrowObject.RotateXY(tmpX1 - Old_X, tmpY1 - Old_Y, rotation, tmpX2, tmpY2)
            PT(i).X = tmpX2 + Old_X
            PT(i).Y = tmpY2 + Old_Y
        Next
    End Sub

    ''' <summary>
    ''' Recomputes the group's stored box PX1..PY2 after a handle drag of (pX, pY) on page Index.
    ''' The drag first goes through mEllipseObject.RotateDeltaXY with minus the group's rotation and
    ''' the handle position, and is then divided by tmpPageScale. Half of it is added to the group's
    ''' centre to form the pivot, and each member is measured in the group's unrotated frame around
    ''' that pivot.
    ''' </summary>
    Private Sub ExtendGroupBoundary(ByVal mObj As cGroup, ByVal Index As Integer, ByVal pX As Single, ByVal pY As Single, ByVal tmpPageScale As Single, ByVal tmpGroupRectHandlePos As mRectObject.EnumRectHandlePos)
        Dim tmpX1 As Single, tmpX2 As Single, tmpY1 As Single, tmpY2 As Single, EX1 As Single, EY1 As Single, EX2 As Single, EY2 As Single
        Dim ee As Object = Nothing, tmpObject As Object = Nothing
        Dim tmpL As Single, tmpT As Single, tmpR As Single, tmpB As Single
        Dim tmpItemID As Integer
        Dim tmpGroupIndex As Integer

        tmpGroupIndex = 1
        mEllipseObject.RotateDeltaXY(pX, pY, -mObj.rotation, tmpGroupRectHandlePos)
        pX = pX / tmpPageScale
        pY = pY / tmpPageScale
        ' The extents start far out: left and top at 100000, right and bottom at Single.MinValue,
        ' so the first member read replaces them.
        tmpL = 100000
        tmpT = 100000

        tmpR = Single.MinValue
        tmpB = Single.MinValue
        GetObjectCenter(mObj, tmpX1, tmpY1, mObjectCommon.EnumObjectSelect.mm_Group)

        ' The pivot is the group centre plus half the drag. Example: a group from (0, 0) to (100,
        ' 50) has centre (50, 25), and a drag of (20, 10) at scale 1 gives the pivot (60, 30).
        tmpX1 = tmpX1 + pX / 2
        tmpY1 = tmpY1 + pY / 2

        For i As Integer = 0 To (mObj.MemberNum - 1)
            Select Case mObj.MemberClass(i)
                Case mObjectCommon.EnumObjectSelect.mm_Ellipse
                    Dim e As Hashtable = mEllipseObject.colEllipse(Index)
                    tmpItemID = mObj.MemberObjNum(i)
                    ' Members are looked up in the page's table by their object number, used as a
                    ' string key. A member not present is skipped and leaves the extents
                    ' unchanged.
                    tmpObject = e(CStr(tmpItemID))
                    If tmpObject Is Nothing Then GoTo NextI2
                    ' Only the corner values are copied into a new cEllipse, so the rotations
                    ' below change the working copy and not the stored member.
                    ee = New cEllipse
                    With ee
                        .PX1 = tmpObject.PX1
                        .PY1 = tmpObject.PY1
                        .PX2 = tmpObject.PX2
                        .PY2 = tmpObject.PY2
                    End With
                    ' Turning by minus the group's rotation about the pivot places the member in
                    ' the group's unrotated frame. Turning back by the group's rotation about the
                    ' copy's own centre restores the member's orientation while keeping that new
                    ' centre. With a group rotation of zero, both steps leave the corners as they
                    ' were.
                    RotateObjectAroundPoint(ee, -1 * mObj.rotation, New PointF(tmpX1, tmpY1), mObjectCommon.EnumObjectSelect.mm_Ellipse)
                    GetObjectCenter(ee, tmpX2, tmpY2, mObjectCommon.EnumObjectSelect.mm_Ellipse)
                    RotateObjectAroundPoint(ee, mObj.rotation, New PointF(tmpX2, tmpY2), mObjectCommon.EnumObjectSelect.mm_Ellipse)

                    With ee
                        EX1 = .PX1
                        EY1 = .PY1
                        EX2 = .PX2
                        EY2 = .PY2
                    End With
                Case mObjectCommon.EnumObjectSelect.mm_Rect
                    Dim e As Hashtable = mRectObject.colRect(Index)
                    tmpItemID = mObj.MemberObjNum(i)
                    tmpObject = e(CStr(tmpItemID))
                    If tmpObject Is Nothing Then GoTo NextI2
                    ee = New cRect
                    With ee
                        .PX1 = tmpObject.PX1
                        .PY1 = tmpObject.PY1
                        .PX2 = tmpObject.PX2
                        .PY2 = tmpObject.PY2
                    End With
                    RotateObjectAroundPoint(ee, -1 * mObj.rotation, New PointF(tmpX1, tmpY1), mObjectCommon.EnumObjectSelect.mm_Rect)
                    GetObjectCenter(ee, tmpX2, tmpY2, mObjectCommon.EnumObjectSelect.mm_Rect)
                    RotateObjectAroundPoint(ee, mObj.rotation, New PointF(tmpX2, tmpY2), mObjectCommon.EnumObjectSelect.mm_Rect)

                    With ee
                        EX1 = .PX1
                        EY1 = .PY1
                        EX2 = .PX2
                        EY2 = .PY2
                    End With
                Case mObjectCommon.EnumObjectSelect.mm_Lead
                    Dim e As Hashtable = mLeadObject.colLead(Index)
                    tmpItemID = mObj.MemberObjNum(i)
                    tmpObject = e(CStr(tmpItemID))
                    If tmpObject Is Nothing Then GoTo NextI2
                    ee = New cLead
                    With ee
                        .PX1 = tmpObject.PX1
                        .PY1 = tmpObject.PY1
                        .PX2 = tmpObject.PX2
                        .PY2 = tmpObject.PY2
                        ' A lead keeps its tilt in Angle. So instead of a second rotation about
                        ' its own centre, the group's rotation is subtracted from the copy's angle
                        ' and only the pivot rotation is applied.
                        .Angle = tmpObject.Angle - mObj.rotation
                    End With
                    RotateObjectAroundPoint(ee, -1 * mObj.rotation, New PointF(tmpX1, tmpY1), mObjectCommon.EnumObjectSelect.mm_Lead)

                    With ee
                        ' The lead's extents come from its pL, pT, pW and pH properties rather
                        ' than from its two stored points.
                        EX1 = .pL
                        EY1 = .pT
                        EX2 = .pL + .pW
                        EY2 = .pT + .pH
                    End With
                Case mObjectCommon.EnumObjectSelect.mm_Line
                    Dim e As Hashtable = mLineObject.colLine(Index)
                    tmpItemID = mObj.MemberObjNum(i)
                    tmpObject = e(CStr(tmpItemID))
                    If tmpObject Is Nothing Then GoTo NextI2
                    ee = New cLine
                    With ee
                        .PX1 = tmpObject.PX1
                        .PY1 = tmpObject.PY1
                        .PX2 = tmpObject.PX2
                        .PY2 = tmpObject.PY2
                    End With
                    RotateObjectAroundPoint(ee, -1 * mObj.rotation, New PointF(tmpX1, tmpY1), mObjectCommon.EnumObjectSelect.mm_Line)
                    ' GetObjectCenter has no branch for lines and would return (0, 0), so the
                    ' midpoint of the endpoints is computed here instead.
                    tmpX2 = (ee.PX1 + ee.PX2) / 2
                    tmpY2 = (ee.PY1 + ee.PY2) / 2
                    RotateObjectAroundPoint(ee, mObj.rotation, New PointF(tmpX2, tmpY2), mObjectCommon.EnumObjectSelect.mm_Line)

                    With ee
                        EX1 = .PX1
                        EY1 = .PY1
                        EX2 = .PX2
                        EY2 = .PY2
                    End With
                Case mObjectCommon.EnumObjectSelect.mm_Arrow
                    Dim e As Hashtable = mArrowObject.colArrow(Index)
                    tmpItemID = mObj.MemberObjNum(i)
                    tmpObject = e(CStr(tmpItemID))
                    If tmpObject Is Nothing Then GoTo NextI2
                    ' Arrows are copied into a cLine and rotated as lines, because only their two
                    ' endpoints feed the extents.
                    ee = New cLine
                    With ee
                        .PX1 = tmpObject.PX1
                        .PY1 = tmpObject.PY1
                        .PX2 = tmpObject.PX2
                        .PY2 = tmpObject.PY2
                    End With
                    RotateObjectAroundPoint(ee, -1 * mObj.rotation, New PointF(tmpX1, tmpY1), mObjectCommon.EnumObjectSelect.mm_Line)
                    tmpX2 = (ee.PX1 + ee.PX2) / 2
                    tmpY2 = (ee.PY1 + ee.PY2) / 2
                    RotateObjectAroundPoint(ee, mObj.rotation, New PointF(tmpX2, tmpY2), mObjectCommon.EnumObjectSelect.mm_Line)

                    With ee
                        EX1 = .PX1
                        EY1 = .PY1
                        EX2 = .PX2
                        EY2 = .PY2
                    End With
                Case mObjectCommon.EnumObjectSelect.mm_Polygon
                    Dim e As Hashtable = mPolygonObject.colPolygon(Index)
                    tmpItemID = mObj.MemberObjNum(i)
                    tmpObject = e(CStr(tmpItemID))
                    If tmpObject Is Nothing Then GoTo NextI2
                    ee = New cPolygon
                    With ee
                        .Rect_tl = tmpObject.Rect_tl
                        .Rect_br = tmpObject.Rect_br
                        ' Vertices are copied index by index into the new polygon so that the
                        ' rotations below move the copy's points along with its box.
                        For ni As Integer = 0 To .NumPoint - 1
                            .Point(ni) = tmpObject.Point(ni)
                        Next
                    End With
                    RotateObjectAroundPoint(ee, -1 * mObj.rotation, New PointF(tmpX1, tmpY1), mObjectCommon.EnumObjectSelect.mm_Polygon)
                    GetObjectCenter(ee, tmpX2, tmpY2, mObjectCommon.EnumObjectSelect.mm_Polygon)
                    RotateObjectAroundPoint(ee, mObj.rotation, New PointF(tmpX2, tmpY2), mObjectCommon.EnumObjectSelect.mm_Polygon)

                    With ee
                        ' Only the rotated bounding corners feed the extents. The vertices are
                        ' rotated with them but not measured.
                        EX1 = .Rect_tl.x
                        EY1 = .Rect_tl.y
                        EX2 = .Rect_br.x
                        EY2 = .Rect_br.y
                    End With
            End Select
            ' Both corners are tested against both limits, because a rotated copy can have PX1
            ' greater than PX2 or PY1 greater than PY2.
            If EX1 < tmpL Then tmpL = EX1
            If EY1 < tmpT Then tmpT = EY1
            If EX2 < tmpL Then tmpL = EX2
            If EY2 < tmpT Then tmpT = EY2
            If EX1 > tmpR Then tmpR = EX1
            If EY1 > tmpB Then tmpB = EY1
            If EX2 > tmpR Then tmpR = EX2
            If EY2 > tmpB Then tmpB = EY2
            ee = Nothing

' Skipped members jump here, past the extent update.
NextI2:
        Next
        ' If no member was found, right and bottom are set to -1 while left and top keep their
        ' start value of 100000.
        If tmpR = Single.MinValue Then
            tmpR = -1
            tmpB = -1
        End If
        ' Only the box is rewritten; the group's rotation value is not changed here.
        With mObj
            .PX1 = tmpL
            .PY1 = tmpT
            .PX2 = tmpR
            .PY2 = tmpB
        End With
    End Sub


    ''' <summary>
    ''' Rotates (PX, PY) about (CX, CY) by Theta and returns the result in X and Y. The offsets are
    ''' held as Double and narrowed to Single when stored, which Option Strict Off allows without an
    ''' explicit conversion.
    ''' </summary>
    Private Sub GetRotatedPointF(ByVal PX As Single, ByVal PY As Single, ByVal CX As Single, ByVal CY As Single, ByRef X As Single, ByRef Y As Single, ByVal Theta As Single)
        Dim tmpX As Double, tmpY As Double, b As Double, c As Double
        tmpX = PX - CX
        tmpY = PY - CY
        mArrowObject.RotateXY(tmpX, tmpY, Theta, b, c)
        X = b + CX
        Y = c + CY
    End Sub


End Module
