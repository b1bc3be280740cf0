''' <summary>
''' Holds the state of two kinds of drawable objects as plain property bags with no drawing logic: a
''' pole defined by two end points, and a polygon defined by a point list. Both carry style indices,
''' a pen style, alpha blending settings, a background-board flag, a z-order and a list of group
''' numbers. In each class the group list is a growable array whose last used slot is tracked by
''' m_MaxIndex, with -1 meaning empty. The GroupObjNum setter appends to it, DeleteGroupObjNum pops
''' the newest entry and AllDeleteGroupObjNum clears it, each keeping FlagGrouped in step. cPolygon
''' also keeps its point array and NumPoint count in agreement through the indexed Point setter,
''' AddAtPoint and RemoveAtPoint.
''' </summary>
Class cPole

    Private m_ClassName As String = "cPole"

    ''' <summary>
    ''' The pole's two end points are stored independently; nothing in this class derives one pair
    ''' from the other or from Distance.
    ''' </summary>
    Private m_pX1 As Single
    Private m_pY1 As Single
    Private m_pX2 As Single
    Private m_pY2 As Single

    Private m_LineColorIndex As Integer = 0
    Private m_LineWeightIndex As Integer = 3
    Private m_PoleBackColorIndex As Integer = 39
    Private m_PoleForeColorIndex As Integer = 16

    Private m_PoleInterval As Single = 1
    Private m_PoleWidth As Single = 1.5
    Private m_PenStyle As mObjectCommon.cPenStyle = mObjectCommon.InitPenStyle

    Private m_FlagGrouped As Boolean = False
    ''' <summary>
    ''' Group numbers this pole belongs to, oldest first. Only entries 0 through m_MaxIndex are in
    ''' use, and the array is Nothing while the list is empty.
    ''' </summary>
    Private m_GroupObjNum() As Integer
    Private m_Distance As Single = 0
    Private m_ExcludedDistance As Single = 0
    Private m_StartColorIndex As Integer = 0
    Private m_StartID As Integer = -1
    Private m_FlagEndRightAngle As Boolean = True
    ''' <summary>
    ''' Upper bound of the used part of m_GroupObjNum. A value of -1 means there are no group
    ''' numbers, so loops written as 0 To m_MaxIndex run zero times on an empty list.
    ''' </summary>
    Private m_MaxIndex As Integer = -1
    Private m_FlagMeasurePole As Boolean = False
    Private m_FlagBKBoard As Boolean = False
    Private m_Zorder As Integer

    Private m_FlagAlphaBlend As Boolean = False
    Private m_AlphaBlendPercent As Single = 60


    Public ReadOnly Property ClassName() As String
        Get
            Return m_ClassName
        End Get
    End Property

    ''' <summary>
    ''' Pairs with AlphaBlendPercent; the class stores both as given and does not check that the
    ''' percent stays in any range.
    ''' </summary>
    Public Property FlagAlphaBlend() As Boolean
        Get
            Return m_FlagAlphaBlend
        End Get
        Set(ByVal Value As Boolean)
            m_FlagAlphaBlend = Value
        End Set
    End Property


    Public Property AlphaBlendPercent() As Single
        Get
            Return m_AlphaBlendPercent
        End Get
        Set(ByVal Value As Single)
            m_AlphaBlendPercent = Value
        End Set
    End Property

    Public Property FlagBKBoard() As Boolean
        Get
            Return m_FlagBKBoard
        End Get
        Set(ByVal Value As Boolean)
            m_FlagBKBoard = Value
        End Set
    End Property


    Public Property StartID() As Integer
        Get
            Return m_StartID
        End Get
        Set(ByVal Value As Integer)
            m_StartID = Value
        End Set
    End Property

    Public Property FlagMeasurePole() As Boolean
        Get
            Return m_FlagMeasurePole
        End Get
        Set(ByVal Value As Boolean)
            m_FlagMeasurePole = Value
        End Set
    End Property


    Public Property PX1() As Single
        Get
            Return m_pX1
        End Get
        Set(ByVal Value As Single)
            m_pX1 = Value
        End Set
    End Property

    Public Property PY1() As Single
        Get
            Return m_pY1
        End Get
        Set(ByVal Value As Single)
            m_pY1 = Value
        End Set
    End Property

    Public Property PX2() As Single
        Get
            Return m_pX2
        End Get
        Set(ByVal Value As Single)
            m_pX2 = Value
        End Set
    End Property

    Public Property PY2() As Single
        Get
            Return m_pY2
        End Get
        Set(ByVal Value As Single)
            m_pY2 = Value
        End Set
    End Property

    Public Property LineWeightIndex() As Integer
        Get
            Return m_LineWeightIndex
        End Get
        Set(ByVal Value As Integer)
            m_LineWeightIndex = Value
        End Set
    End Property

    Public Property LineColorIndex() As Integer
        Get
            Return m_LineColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_LineColorIndex = Value
        End Set
    End Property

    Public Property PoleBackColorIndex() As Integer
        Get
            Return m_PoleBackColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_PoleBackColorIndex = Value
        End Set
    End Property

    Public Property PoleForeColorIndex() As Integer
        Get
            Return m_PoleForeColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_PoleForeColorIndex = Value
        End Set
    End Property


    Public Property PoleInterval() As Single
        Get
            Return m_PoleInterval
        End Get
        Set(ByVal Value As Single)
            m_PoleInterval = Value
        End Set
    End Property

    Public Property PoleWidth() As Single
        Get
            Return m_PoleWidth
        End Get
        Set(ByVal Value As Single)
            m_PoleWidth = Value
        End Set
    End Property


    Public Property PenStyle() As mObjectCommon.cPenStyle
        Get
            Return m_PenStyle
        End Get
        Set(ByVal Value As mObjectCommon.cPenStyle)
            m_PenStyle = Value
        End Set
    End Property

    Public Property Distance() As Single
        Get
            Return m_Distance
        End Get
        Set(ByVal Value As Single)
            m_Distance = Value
        End Set
    End Property

    Public Property ExcludedDistance() As Single
        Get
            Return m_ExcludedDistance
        End Get
        Set(ByVal Value As Single)
            m_ExcludedDistance = Value
        End Set
    End Property

    Public Property StartColorIndex() As Integer
        Get
            Return m_StartColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_StartColorIndex = Value
        End Set
    End Property


    Public Property FlagEndRightAngle() As Boolean
        Get
            Return m_FlagEndRightAngle
        End Get
        Set(ByVal Value As Boolean)
            m_FlagEndRightAngle = Value
        End Set
    End Property

    Public Property FlagGrouped() As Boolean
        Get
            Return m_FlagGrouped
        End Get
        Set(ByVal Value As Boolean)
            m_FlagGrouped = Value
        End Set
    End Property

    Public ReadOnly Property MaxIndex() As Integer
        Get
            Return m_MaxIndex
        End Get
    End Property

    'InGroup
    Private Function Contain(ByVal Value As Integer) As Boolean
        ' Linear search over the used slots. With m_MaxIndex at -1 the loop body never runs, so
        ' the Nothing array is never indexed and the result is False.
        Dim i As Integer
        For i = 0 To m_MaxIndex
            If Value = m_GroupObjNum(i) Then
                Return True
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Reading returns the most recently added group number, or 0 when the list is empty. Because
    ''' the setter accepts only values of 1 or more, 0 can stand for no group.
    ''' </summary>
    Public Property GroupObjNum() As Integer
        Get
            If m_MaxIndex >= 0 Then
                Return m_GroupObjNum(m_MaxIndex)
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Values below 1 and numbers already in the list are ignored. For example, setting 5,
            ' then 7, then 5 again leaves the list as 5, 7 with m_MaxIndex 1, and the getter then
            ' returns 7.
            If Value >= 1 Then
                If Not Contain(Value) Then
                    m_MaxIndex = m_MaxIndex + 1
                    ' ReDim Preserve grows the array by one slot while keeping earlier entries; on
                    ' the first add it creates the array from Nothing.
                    ReDim Preserve m_GroupObjNum(m_MaxIndex)
                    m_GroupObjNum(m_MaxIndex) = Value
                    m_FlagGrouped = True
                End If
            End If
        End Set
    End Property

    'Delete
    Public Sub DeleteGroupObjNum()
        ' Removes only the newest entry. With two or more entries the array shrinks by one and
        ' FlagGrouped stays as it was. With one entry, or none, the list is reset to the empty
        ' state and FlagGrouped is cleared. For example, 5, 7 becomes 5, and a second call empties
        ' it.
        If m_MaxIndex >= 1 Then
            m_MaxIndex = m_MaxIndex - 1
            ReDim Preserve m_GroupObjNum(m_MaxIndex)
        Else
            m_GroupObjNum = Nothing
            m_MaxIndex = -1
            m_FlagGrouped = False
        End If
    End Sub

    'All Delete
    Public Sub AllDeleteGroupObjNum()
        ' Unlike DeleteGroupObjNum, this drops every entry at once and returns to the same empty
        ' state the fields start in.
        m_GroupObjNum = Nothing
        m_MaxIndex = -1
        m_FlagGrouped = False
    End Sub

    'Get
    Public Function GetGroupObjNum(ByVal Index As Integer) As Integer
        ' Index must lie in 0 to MaxIndex and is not checked here, so callers bound their loops by
        ' MaxIndex rather than reading an empty list.
        Return m_GroupObjNum(Index)
    End Function

    ''' <summary>
    ''' Replaces every occurrence of the old number with the new one in place, keeping list order.
    ''' The new value is written as given, without the setter's minimum or duplicate checks, and
    ''' nothing changes if the old number is absent.
    ''' </summary>
    Public Sub ExchangeGroupObjNum(ByVal OldGroupObjNum As Integer, ByVal NewGroupObjNum As Integer)
        Dim i As Integer
        For i = 0 To m_MaxIndex
            If m_GroupObjNum(i) = OldGroupObjNum Then
                m_GroupObjNum(i) = NewGroupObjNum
            End If
        Next i
    End Sub

    Public Property Zorder() As Integer
        Get
            Return m_Zorder
        End Get
        Set(ByVal Value As Integer)
            m_Zorder = Value
        End Set
    End Property


End Class

''' <summary>
''' A polygon or free-form shape whose vertices live in m_p, with the count kept in m_numpoint. Its
''' style, alpha blending, z-order and group list follow the same rules as cPole. The extras are
''' arrow heads for each end, a closed-curve flag, a rotation, and a stored bounding box and center.
''' </summary>
Class cPolygon

    Private m_ClassName As String = "cPolygon"

    ''' <summary>
    ''' Vertex array whose upper bound is normally NumPoint - 1; Point, AddAtPoint and RemoveAtPoint
    ''' keep it that way.
    ''' </summary>
    Private m_p() As mPolygonObject.Vector2f
    Private m_center As mPolygonObject.Vector2f

    ''' <summary>
    ''' Vertex count, stored apart from the array length. The public NumPoint setter writes it
    ''' without resizing m_p, so anything that sets it directly must keep the two in agreement.
    ''' </summary>
    Private m_numpoint As Integer
    ''' <summary>
    ''' The bounding box corners and the center are only stored; nothing here recomputes them when
    ''' points are added, moved or removed.
    ''' </summary>
    Private m_rect_tl As mPolygonObject.Vector2f
    Private m_rect_br As mPolygonObject.Vector2f

    Private m_BackColorIndex As Integer = 39
    Private m_LineColorIndex As Integer = 16
    Private m_LineWeightIndex As Integer = 3
    Private m_PenStyle As mObjectCommon.cPenStyle = mObjectCommon.InitPenStyle
    Private m_FlagAlphaBlend As Boolean = False

    Private m_FreeFormType As mPolygonObject.EnumFreeFormType
    Private m_PolyLineType As mPolygonObject.EnumPolyLineType
    Private m_BeginArrowHeadStyle As mArrowObject.EnumArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_None
    Private m_BeginArrowHeadSize As mArrowObject.EnumArrowHeadSize = mArrowObject.EnumArrowHeadSize.mm_Medium
    Private m_EndArrowHeadStyle As mArrowObject.EnumArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_None
    Private m_EndArrowHeadSize As mArrowObject.EnumArrowHeadSize = mArrowObject.EnumArrowHeadSize.mm_Medium
    Private m_FlagGrouped As Boolean = False
    Private m_GroupObjNum() As Integer
    ''' <summary>
    ''' Same meaning as in cPole: the upper bound of the used group slots, or -1 when the list is
    ''' empty.
    ''' </summary>
    Private m_MaxIndex As Integer = -1
    Private m_FlagBKBoard As Boolean = False
    Private m_Zorder As Integer

    Private m_AlphaBlendPercent As Single = 60
    Private m_FlagClosedCurve As Boolean = False
    ''' <summary>
    ''' Stored as given; nothing in this class transforms the point coordinates with it.
    ''' </summary>
    Private m_rotation As Single = 0

    Public ReadOnly Property ClassName() As String
        Get
            Return m_ClassName
        End Get
    End Property

    Public Property FlagBKBoard() As Boolean
        Get
            Return m_FlagBKBoard
        End Get
        Set(ByVal Value As Boolean)
            m_FlagBKBoard = Value
        End Set
    End Property

    Public Property FreeFormType() As mPolygonObject.EnumFreeFormType
        Get
            Return m_FreeFormType
        End Get
        Set(ByVal Value As mPolygonObject.EnumFreeFormType)
            m_FreeFormType = Value
        End Set
    End Property

    Public Property PolyLineType() As mPolygonObject.EnumPolyLineType
        Get
            Return m_PolyLineType
        End Get
        Set(ByVal Value As mPolygonObject.EnumPolyLineType)
            m_PolyLineType = Value
        End Set
    End Property

    Public Property FlagClosedCurve() As Boolean
        Get
            Return m_FlagClosedCurve
        End Get
        Set(ByVal Value As Boolean)
            m_FlagClosedCurve = Value
        End Set
    End Property

    Public Property FlagAlphaBlend() As Boolean
        Get
            Return m_FlagAlphaBlend
        End Get
        Set(ByVal Value As Boolean)
            m_FlagAlphaBlend = Value
        End Set
    End Property

    Public Property AlphaBlendPercent() As Single
        Get
            Return m_AlphaBlendPercent
        End Get
        Set(ByVal Value As Single)
            m_AlphaBlendPercent = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts p so that it ends up at position Index, shifting later points up by one. Index may
    ''' range from 0 to the old NumPoint; using the old NumPoint appends, because the shift loop
    ''' then runs zero times.
    ''' </summary>
    Public Sub AddAtPoint(ByVal Index As Integer, ByVal p As mPolygonObject.Vector2f)
        NumPoint = NumPoint + 1
        ' The array must be grown before shifting, so that the slot at the new last position
        ' exists to receive the former last point.
        ReDim Preserve m_p(NumPoint - 1)
        Dim i As Integer
        ' Copies run from the end downward so each point is moved before its slot is overwritten.
        ' Example: with points A, B, C and Index 1, NumPoint becomes 4; i = 3 copies C, i = 2
        ' copies B, then slot 1 takes p, giving A, p, B, C.
        For i = NumPoint - 1 To Index + 1 Step -1
            Point(i) = Point(i - 1)
        Next i
        Point(Index) = p
    End Sub

    Public Sub RemoveAtPoint(ByVal Index As Integer)
        Dim i As Integer
        ' Shifts every point after Index down one slot, overwriting the removed one. The copies
        ' run upward so each source is read before it is replaced. Example: A, p, B, C with Index
        ' 1 becomes A, B, C, C before trimming.
        For i = Index To NumPoint - 2
            Point(i) = Point(i + 1)
        Next i
        NumPoint = NumPoint - 1
        ' Trims the duplicated last slot so the bound again equals NumPoint - 1; removing the only
        ' point leaves an array with upper bound -1.
        ReDim Preserve m_p(NumPoint - 1)
    End Sub


    ''' <summary>
    ''' Default property, so an instance can be indexed directly as obj(i). Reading returns the
    ''' element without any bounds handling, while writing beyond the current upper bound grows the
    ''' array first.
    ''' </summary>
    Default Public Property Point(ByVal Index) As mPolygonObject.Vector2f
        Get
            Return m_p(Index)
        End Get
        Set(ByVal Value As mPolygonObject.Vector2f)
            ' When Index lies past the bound, the array is extended to end exactly at Index and
            ' NumPoint becomes Index + 1. Any slots skipped between the old end and Index keep
            ' their default value. Writing at or below the bound leaves NumPoint unchanged.
            If cDrawPicture.GetUbound(m_p, 0) < Index Then
                ReDim Preserve m_p(Index)
                NumPoint = Index + 1
            End If
            m_p(Index) = Value
        End Set
    End Property

    Public Property Rect_br() As mPolygonObject.Vector2f
        Get
            Return m_rect_br
        End Get
        Set(ByVal Value As mPolygonObject.Vector2f)
            m_rect_br = Value
        End Set
    End Property

    Public Property Rect_tl() As mPolygonObject.Vector2f
        Get
            Return m_rect_tl
        End Get
        Set(ByVal Value As mPolygonObject.Vector2f)
            m_rect_tl = Value
        End Set
    End Property

    Public Property Center() As mPolygonObject.Vector2f
        Get
            Return m_center
        End Get
        Set(ByVal Value As mPolygonObject.Vector2f)
            m_center = Value
        End Set
    End Property

    Public Property NumPoint() As Integer
        Get
            Return m_numpoint
        End Get
        Set(ByVal Value As Integer)
            m_numpoint = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads or writes one coordinate of an existing vertex directly in the array. Unlike the Point
    ''' setter it never grows m_p, so Index must already be within bounds.
    ''' </summary>
    Public Property PX(ByVal Index As Integer) As Single
        Get
            Return m_p(Index).x
        End Get
        Set(ByVal value As Single)
            m_p(Index).x = value
        End Set
    End Property

    Public Property PY(ByVal Index As Integer) As Single
        Get
            Return m_p(Index).y
        End Get
        Set(ByVal value As Single)
            m_p(Index).y = value
        End Set
    End Property


    Public Property Rect_brX() As Single
        Get
            Return m_rect_br.x
        End Get
        Set(ByVal Value As Single)
            m_rect_br.x = Value
        End Set
    End Property

    Public Property Rect_brY() As Single
        Get
            Return m_rect_br.y
        End Get
        Set(ByVal Value As Single)
            m_rect_br.y = Value
        End Set
    End Property

    Public Property Rect_tlX() As Single
        Get
            Return m_rect_tl.x
        End Get
        Set(ByVal Value As Single)
            m_rect_tl.x = Value
        End Set
    End Property

    Public Property Rect_tlY() As Single
        Get
            Return m_rect_tl.y
        End Get
        Set(ByVal Value As Single)
            m_rect_tl.y = Value
        End Set
    End Property

    Public Property CenterX() As Single
        Get
            Return m_center.x
        End Get
        Set(ByVal Value As Single)
            m_center.x = Value
        End Set
    End Property

    Public Property CenterY() As Single
        Get
            Return m_center.y
        End Get
        Set(ByVal Value As Single)
            m_center.y = Value
        End Set
    End Property

    Public Property LineWeightIndex() As Integer
        Get
            Return m_LineWeightIndex
        End Get
        Set(ByVal Value As Integer)
            m_LineWeightIndex = Value
        End Set
    End Property

    Public Property PenStyle() As mObjectCommon.cPenStyle
        Get
            Return m_PenStyle
        End Get
        Set(ByVal value As mObjectCommon.cPenStyle)
            m_PenStyle = value
        End Set
    End Property

    Public Property BackColorIndex() As Integer
        Get
            Return m_BackColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_BackColorIndex = Value
        End Set
    End Property

    Public Property LineColorIndex() As Integer
        Get
            Return m_LineColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_LineColorIndex = Value
        End Set
    End Property

    Public Property BeginArrowHeadStyle() As mArrowObject.EnumArrowHeadStyle
        Get
            Return m_BeginArrowHeadStyle
        End Get
        Set(ByVal Value As mArrowObject.EnumArrowHeadStyle)
            m_BeginArrowHeadStyle = Value
        End Set
    End Property

    Public Property BeginArrowHeadSize() As mArrowObject.EnumArrowHeadSize
        Get
            Return m_BeginArrowHeadSize
        End Get
        Set(ByVal Value As mArrowObject.EnumArrowHeadSize)
            m_BeginArrowHeadSize = Value
        End Set
    End Property

    Public Property EndArrowHeadStyle() As mArrowObject.EnumArrowHeadStyle
        Get
            Return m_EndArrowHeadStyle
        End Get
        Set(ByVal Value As mArrowObject.EnumArrowHeadStyle)
            m_EndArrowHeadStyle = Value
        End Set
    End Property

    Public Property EndArrowHeadSize() As mArrowObject.EnumArrowHeadSize
        Get
            Return m_EndArrowHeadSize
        End Get
        Set(ByVal Value As mArrowObject.EnumArrowHeadSize)
            m_EndArrowHeadSize = Value
        End Set
    End Property


    Public Property FlagGrouped() As Boolean
        Get
            Return m_FlagGrouped
        End Get
        Set(ByVal Value As Boolean)
            m_FlagGrouped = Value
        End Set
    End Property

    Public ReadOnly Property MaxIndex() As Integer
        Get
            Return m_MaxIndex
        End Get
    End Property

    'InGroup
    Private Function Contain(ByVal Value As Integer) As Boolean
        Dim i As Integer
        ' Same linear search as in cPole: an empty list, with m_MaxIndex at -1, returns False
        ' without touching the array.
        For i = 0 To m_MaxIndex
            If Value = m_GroupObjNum(i) Then
                Return True
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Returns the newest group number, or 0 when the list is empty. Writing appends a number of 1
    ''' or more unless it is already present, and marks the shape as grouped.
    ''' </summary>
    Public Property GroupObjNum() As Integer
        Get
            If m_MaxIndex >= 0 Then
                Return m_GroupObjNum(m_MaxIndex)
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If Value >= 1 Then
                If Not Contain(Value) Then
                    m_MaxIndex = m_MaxIndex + 1
                    ReDim Preserve m_GroupObjNum(m_MaxIndex)
                    m_GroupObjNum(m_MaxIndex) = Value
                    m_FlagGrouped = True
                End If
            End If
        End Set
    End Property

    'Delete
    Public Sub DeleteGroupObjNum()
        ' Pops the newest group number. When at most one remained, the list returns to empty and
        ' FlagGrouped is cleared.
        If m_MaxIndex >= 1 Then
            m_MaxIndex = m_MaxIndex - 1
            ReDim Preserve m_GroupObjNum(m_MaxIndex)
        Else
            m_GroupObjNum = Nothing
            m_MaxIndex = -1
            m_FlagGrouped = False
        End If
    End Sub

    'All Delete
    Public Sub AllDeleteGroupObjNum()
        m_GroupObjNum = Nothing
        m_MaxIndex = -1
        m_FlagGrouped = False
    End Sub

    'Get
    Public Function GetGroupObjNum(ByVal Index As Integer) As Integer
        ' Index must be between 0 and MaxIndex; it is not checked here.
        Return m_GroupObjNum(Index)
    End Function

    ''' <summary>
    ''' Renames a group number wherever it appears, keeping list order and storing the new value
    ''' without validation.
    ''' </summary>
    Public Sub ExchangeGroupObjNum(ByVal OldGroupObjNum As Integer, ByVal NewGroupObjNum As Integer)
        Dim i As Integer
        For i = 0 To m_MaxIndex
            If m_GroupObjNum(i) = OldGroupObjNum Then
                m_GroupObjNum(i) = NewGroupObjNum
            End If
        Next i
    End Sub

    Public Property Zorder() As Integer
        Get
            Return m_Zorder
        End Get
        Set(ByVal Value As Integer)
            m_Zorder = Value
        End Set
    End Property

    Public Property rotation() As Single
        Get
            Return m_rotation
        End Get
        Set(ByVal Value As Single)
            m_rotation = Value
        End Set
    End Property


End Class
