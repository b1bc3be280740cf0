' Holds a grouping of drawn objects: two corner points, a rotation, two flags, and parallel arrays
' giving each member's object class and its number within that class. Setting MemberClass past the
' end grows that array and sets the member count to Index + 1, while MemberObjNum grows only its
' own array, so both must be set for every index to keep the arrays the same length. RemoveMember
' and DeleteMember shrink or clear both arrays together with the count.
Option Explicit On

Friend Class cGroup

    Private m_ClassName As String = "cGroup"

    Private m_pX1 As Single
    Private m_pY1 As Single

    Private m_pX2 As Single
    Private m_pY2 As Single

    ''' <summary>
    ''' Entry n of both arrays describes the same member; RemoveMember reads them in step over the
    ''' class array's bounds.
    ''' </summary>
    Private m_MemberClass() As EnumObjectSelect
    Private m_MemberObjNum() As Integer
    Private m_MemberNum As Integer = 0

    Private m_FlagBKBoard As Boolean = False
    Private m_rotation As Single
    Private m_FlagTextBoxShow As Boolean

    Public Property FlagTextBoxShow() As Boolean
        Get
            Return m_FlagTextBoxShow
        End Get
        Set(ByVal Value As Boolean)
            m_FlagTextBoxShow = Value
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


    Public Property FlagBKBoard() As Boolean
        Get
            Return m_FlagBKBoard
        End Get
        Set(ByVal Value As Boolean)
            m_FlagBKBoard = Value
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


    '**********************************************************************
    'メンバーのクラスを格納
    Default Public Property MemberClass(ByVal Index As Integer) As EnumObjectSelect
        Get
            Return m_MemberClass(Index)
        End Get
        Set(ByVal Value As EnumObjectSelect)
            ' Growth happens only past the upper bound: setting index 3 when the bound is 1 gives
            ' four members, with index 2 left at the enum's zero value, while rewriting an
            ' existing index leaves the count alone.
            If cDrawPicture.GetUbound(m_MemberClass, 0) < Index Then
                ReDim Preserve m_MemberClass(Index)
                m_MemberNum = Index + 1
            End If
            m_MemberClass(Index) = Value
        End Set
    End Property


    '**********************************************************************
    'メンバーのクラスの格納番号を格納
    Public Property MemberObjNum(ByVal Index As Integer) As Integer
        Get
            Return m_MemberObjNum(Index)
        End Get
        Set(ByVal Value As Integer)
            ' Unlike MemberClass, growing here never changes the member count.
            If cDrawPicture.GetUbound(m_MemberObjNum, 0) < Index Then
                ReDim Preserve m_MemberObjNum(Index)
            End If
            m_MemberObjNum(Index) = Value
        End Set
    End Property


    '**********************************************************************
    'メンバーの数をセット
    Public ReadOnly Property MemberNum() As String
        Get
            ' The count is returned as a string.
            Return CStr(m_MemberNum)
        End Get
    End Property

    '**********************************************************************
    Public Function RemoveMember(ByVal ObjType As EnumObjectSelect, _
            ByVal ObjNum As Integer) As Integer

        Dim n, i As Integer
        Dim Num As Integer = -1

        ' Only the first matching pair is removed; duplicates need one call each.
        For n = 0 To GetUbound(m_MemberClass, 0)
            If m_MemberClass(n) = ObjType And m_MemberObjNum(n) = ObjNum Then
                Num = n
                Exit For
            End If
        Next

        ' Returns 0 when no member matches, and nothing changes.
        If Num = -1 Then Return 0

        i = GetUbound(m_MemberClass, 0)
        ' Later members move down one place, keeping the two arrays aligned.
        For n = Num To i - 1
            m_MemberClass(n) = m_MemberClass(n + 1)
            m_MemberObjNum(n) = m_MemberObjNum(n + 1)
        Next

        ' Returns the new upper bound, e.g. 3 members down to 2 returns 1; removing the only
        ' member empties both arrays and returns -1.
        If i > 0 Then
            ReDim Preserve m_MemberClass(i - 1)
            ReDim Preserve m_MemberObjNum(i - 1)
            m_MemberNum = m_MemberNum - 1
            Return i - 1
        Else
            m_MemberClass = Nothing
            m_MemberObjNum = Nothing
            m_MemberNum = 0
            Return -1
        End If


    End Function

    '2017.8.30  控え無しの場合 値の初期化
    Public Sub DeleteMember()
        m_MemberClass = Nothing
        m_MemberObjNum = Nothing
        m_MemberNum = 0
    End Sub

End Class
