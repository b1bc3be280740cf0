''' <summary>
''' Holds the state of one picture object: its two anchor points, handle and file name, picture
''' type, drawing order, pen and blending settings, board options, and a list of object numbers
''' grouped with it. Apart from plain properties, its only logic manages that group list as a stack.
''' GroupObjNum appends only new values of 1 or more and reads the top entry. DeleteGroupObjNum pops
''' the top entry, AllDeleteGroupObjNum clears the list, and ExchangeGroupObjNum renumbers entries.
''' m_MaxIndex is the shared marker all of these read, with -1 meaning empty.
''' </summary>
Friend Class cClipPic
    '---------------------------------------------------------------- ’
    '   変数定義
    '---------------------------------------------------------------- ’
    Private m_ClassName As String = "cClipPic"                          'ｸﾗｽ名称
    Private m_pX1 As Single                                             '矢印の始点座標
    Private m_pY1 As Single                                             '   ”
    Private m_pX2 As Single                                             '終点または矢印の根元座標
    Private m_pY2 As Single                                             '   ”
    Private m_Handle As Integer                                         '参照ドロップハンドル
    Private m_FileName As String                                        '参照ファイル名
    Private m_PicType As mClipBoard.EnumPicType                         '図面の種類
    Private m_Zorder As Integer                                         '描画優先順位
    Private m_FlagTextBoxShow As Boolean = False                        'TextBox内に中心揃えで表示する場合TRUE
    Private m_LineColorIndex As Integer = 16                            '線画色タグ 初期値：黒
    Private m_LineWeightIndex As Integer = 3                            '線幅タグ
    Private m_PenStyle As mObjectCommon.cPenStyle = mObjectCommon.InitPenStyle  '実行時仮設定值
    Private m_FlagGrouped As Boolean = False                            'グループ設定されている場合TRUE
    Private m_GroupObjNum() As Integer                                  'グループに入っているオブジェクト番号
    ''' <summary>
    ''' Highest used subscript of m_GroupObjNum, so the entry count is m_MaxIndex + 1. At -1 every
    ''' loop that runs from 0 To m_MaxIndex does no work, and so never touches the unallocated
    ''' array.
    ''' </summary>
    Private m_MaxIndex As Integer = -1                                  'GroupObjNumの最大要素数
    ''' <summary>
    ''' Nothing until a caller assigns a board; nothing in this class creates one or ties it to
    ''' m_FlagBKBoard.
    ''' </summary>
    Public m_cBKBoard As cBKBoard = Nothing                             '2008/12/22追加
    Private m_FlagBKBoard As Boolean = False                            '2008/12/22追加
    Private m_FlagAlphaBlend As Boolean = False                         '2009/01/06追加
    Private m_FlagSameWidthAndHeight As Boolean = False                 '2009/01/06追加"幅と高さを合わせる"
    Private m_AlphaBlendPercent As Single = 60                          '2008/12/22追加
    Private m_Index As Integer = 0                                  'クリップボードとのリンクインデックス
    '---------------------------------------------------------------- ’
    '   プロパティー定義
    '---------------------------------------------------------------- ’
    Public ReadOnly Property ClassName() As String
        Get
            Return (m_ClassName)
        End Get
    End Property
    Public Property Index() As Integer
        Get
            Return (m_Index)
        End Get
        Set(ByVal Value As Integer)
            m_Index = Value
        End Set
    End Property
    Public Property FlagSameWidthAndheight() As Boolean
        Get
            Return (m_FlagSameWidthAndHeight)
        End Get
        Set(ByVal Value As Boolean)
            m_FlagSameWidthAndHeight = Value
        End Set
    End Property

    Public Property FlagAlphaBlend() As Boolean
        Get
            Return (m_FlagAlphaBlend)
        End Get
        Set(ByVal Value As Boolean)
            m_FlagAlphaBlend = Value
        End Set
    End Property
    Public Property AlphaBlendPercent() As Single
        Get
            Return (m_AlphaBlendPercent)
        End Get
        Set(ByVal Value As Single)
            m_AlphaBlendPercent = Value
        End Set
    End Property
    Public Property FlagTextBoxShow() As Boolean
        Get
            Return (m_FlagTextBoxShow)
        End Get
        Set(ByVal Value As Boolean)
            m_FlagTextBoxShow = Value
        End Set
    End Property
    Public Property PicType() As mClipBoard.EnumPicType
        Get
            Return (m_PicType)
        End Get
        Set(ByVal Value As mClipBoard.EnumPicType)
            m_PicType = Value
        End Set
    End Property
    Public Property PX1() As Single
        Get
            Return (m_pX1)
        End Get
        Set(ByVal Value As Single)
            m_pX1 = Value
        End Set
    End Property

    Public Property PY1() As Single
        Get
            Return (m_pY1)
        End Get
        Set(ByVal Value As Single)
            m_pY1 = Value
        End Set
    End Property
    '----------------------------------------------------------------------------------
    Public Property pX2() As Single
        Get
            Return (m_pX2)
        End Get
        Set(ByVal Value As Single)
            m_pX2 = Value
        End Set
    End Property
    Public Property pY2() As Single
        Get
            Return (m_pY2)
        End Get
        Set(ByVal Value As Single)
            m_pY2 = Value
        End Set
    End Property
    '----------------------------------------------------------------------------------
    Public Property Handle() As Integer
        Get
            Return (m_Handle)
        End Get
        Set(ByVal Value As Integer)
            m_Handle = Value
        End Set
    End Property
    Public Property FileName() As String
        Get
            Return (m_FileName)
        End Get
        Set(ByVal Value As String)
            m_FileName = Value
        End Set
    End Property

    Public Property LineWeightIndex() As Integer
        Get
            Return (m_LineWeightIndex)
        End Get
        Set(ByVal Value As Integer)
            m_LineWeightIndex = Value
        End Set
    End Property
    Public Property PenStyle() As mObjectCommon.cPenStyle
        Get
            Return (m_PenStyle)
        End Get
        Set(ByVal Value As mObjectCommon.cPenStyle)
            m_PenStyle = Value
        End Set
    End Property

    Public Property LineColorIndex() As Integer
        Get
            Return (m_LineColorIndex)
        End Get
        Set(ByVal Value As Integer)
            m_LineColorIndex = Value
        End Set
    End Property

''' <summary>
''' Can be set directly without touching the group list, so it may disagree with MaxIndex. Only the
''' group methods keep the two in step.
''' </summary>
Public Property FlagGrouped() As Boolean
    Get
        Return (m_FlagGrouped)
    End Get
    Set(ByVal Value As Boolean)
        m_FlagGrouped = Value
    End Set
End Property
    Public Property FlagBKBoard() As Boolean
        Get
            Return (m_FlagBKBoard)
        End Get
        Set(ByVal Value As Boolean)
            m_FlagBKBoard = Value
        End Set
    End Property
    Public ReadOnly Property MaxIndex() As Integer
        Get
            Return (m_MaxIndex)
        End Get
    End Property
    ''' <summary>
    ''' Linear search over the used entries only. With an empty list it returns False at once.
    ''' </summary>
    Private Function Contain(ByVal Value As Integer) As Boolean
        Dim I As Integer
        For I = 0 To m_MaxIndex
            If Value = m_GroupObjNum(I) Then Return True
        Next
        Return False
    End Function
    Public Property GroupObjNum() As Integer
        Get
            If m_MaxIndex >= 0 Then
                ' Returns the most recently appended number. When the list is empty it returns
                ' Nothing, which is 0 for Integer; 0 cannot be a stored entry because the setter
                ' rejects values below 1.
                GroupObjNum = m_GroupObjNum(m_MaxIndex)
            Else
                GroupObjNum = Nothing
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Values below 1 and values already present are ignored. E.g. with {4, 7}, setting 7
            ' or 0 changes nothing, while setting 9 gives {4, 7, 9} with m_MaxIndex 2 and
            ' FlagGrouped True.
            If Value >= 1 Then
                If Contain(Value) = False Then
                    m_MaxIndex = m_MaxIndex + 1
                    ReDim Preserve m_GroupObjNum(m_MaxIndex)
                    m_GroupObjNum(m_MaxIndex) = Value
                    m_FlagGrouped = True
                End If
            End If
        End Set
    End Property
    Public Sub DeleteGroupObjNum()
        ' Pops the last entry. With two or more entries the array shrinks by one; with one entry
        ' or none the list resets to empty and FlagGrouped is cleared. E.g. {4, 7} becomes {4},
        ' then {4} becomes empty.
        If m_MaxIndex >= 1 Then
            m_MaxIndex = m_MaxIndex - 1
            ReDim Preserve m_GroupObjNum(m_MaxIndex)
        Else
            m_GroupObjNum = Nothing
            m_MaxIndex = -1
            m_FlagGrouped = False
        End If
    End Sub

    ''' <summary>
    ''' Resets to the empty state whatever the list size, leaving MaxIndex at -1 and FlagGrouped
    ''' False.
    ''' </summary>
    Public Sub AllDeleteGroupObjNum()
        m_GroupObjNum = Nothing
        m_MaxIndex = -1
        m_FlagGrouped = False
    End Sub

    Public Function GetGroupObjNum(ByVal Index As Integer) As Integer
        ' No bounds check: Index must be 0 to MaxIndex. On an empty list the array is Nothing and
        ' the call throws.
        GetGroupObjNum = m_GroupObjNum(Index)
    End Function
    Public Sub ExchangeGroupObjNum(ByVal OldGroupObjNum As Integer, ByVal NewGroupObjNum As Integer)
        Dim I As Integer
        ' Replaces every entry equal to the old number. Unlike the GroupObjNum setter, the new
        ' number is not checked for being 1 or more or for already being present.
        For I = 0 To m_MaxIndex
            If m_GroupObjNum(I) = OldGroupObjNum Then
                m_GroupObjNum(I) = NewGroupObjNum
            End If
        Next I
    End Sub
    Public Property Zorder() As Integer
        Get
            Return (m_Zorder)
        End Get
        Set(ByVal Value As Integer)
            m_Zorder = Value
        End Set
    End Property
End Class
