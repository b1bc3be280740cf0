''' <summary>
''' Holds the state of one drawing object as plain fields behind properties: the point pairs (PX1,
''' PY1) and (PX2, PY2) plus a separate TX2, colour and line settings as integers, text box and font
''' settings, orientation, z-order, translucency and rotation. Apart from the group list, each
''' property is a straight get/set with no validation, so callers own the ranges of these values.
''' The group list is an array whose upper bound is tracked in m_MaxIndex. The GroupObjNum setter
''' appends to it, DeleteGroupObjNum removes the newest entry and AllDeleteGroupObjNum empties it,
''' and each of them raises or lowers FlagGrouped along the way.
''' </summary>
Friend Class cRect

    ''' <summary>
    ''' Exposed read-only through ClassName; nothing in the class changes it.
    ''' </summary>
    Private m_ClassName As String = "cRect"

    ''' <summary>
    ''' Coordinates are stored exactly as given; nothing here orders them, so PX1 may be greater
    ''' than PX2 and PY1 greater than PY2.
    ''' </summary>
    Private m_pX1 As Single
    Private m_pY1 As Single
    Private m_pX2 As Single
    Private m_pY2 As Single
    ''' <summary>
    ''' Kept separately from m_pX2; no property keeps the two in step.
    ''' </summary>
    Private m_tX2 As Single

    ''' <summary>
    ''' Colour and line settings are plain integers with these defaults until a setter overrides
    ''' them; no range check is made anywhere in the class.
    ''' </summary>
    Private m_BackColorIndex As Integer = 39 '背景色

    Private m_LineColorIndex As Integer = 16 '描画色
    Private m_LineWeightIndex As Integer = 3 '線の太さ
    ''' <summary>
    ''' The default pen style is taken from mObjectCommon.InitPenStyle when the object is created.
    ''' </summary>
    Private m_PenStyle As mObjectCommon.cPenStyle = mObjectCommon.InitPenStyle '破線種類

    '■■■■テキスト関連プロパティー  Object utility使用
    Private m_FlagTextBoxShow As Boolean = False 'テキストボックスを表示するフラグ
    Private m_strText As String = String.Empty     'テキスト 

    ''' <summary>
    ''' The font is chosen by an integer rather than a name string; RectFontName passes it through
    ''' unchanged.
    ''' </summary>
    Private m_FontName As Integer = 2
    Private m_FontBold As Boolean = False
    Private m_FontSize As Integer = 11
    Private m_FontColorIndex As Integer = 16
    Private m_AlignH As mObjectCommon.nAlignH = mObjectCommon.nAlignH.mm_Center   'TextBoxの左右配置
    Private m_AlignV As mObjectCommon.nAlignV = mObjectCommon.nAlignV.mm_vCenter  'TextBoxの上下配置
    Private m_ULine As Boolean = False '下線を引くフラグ

    Private m_AutoSize As Boolean = False

    '■■■縦書き、横書き  Object utility  使用
    Private m_Orientation As mYokoTextBoxObject.EnumOrientation = mYokoTextBoxObject.EnumOrientation.mm_Horizontal

    '■■■グループ化　Object utility使用
    Private m_FlagGrouped As Boolean = False
    ''' <summary>
    ''' Group numbers, valid from index 0 to m_MaxIndex; the array is Nothing while the list is
    ''' empty.
    ''' </summary>
    Private m_GroupObjNum() As Integer
    ''' <summary>
    ''' -1 marks an empty list, and every group method relies on this value matching the array's
    ''' upper bound.
    ''' </summary>
    Private m_MaxIndex As Integer = -1

    '■■■背景ボードのフラグ　Object utility使用
    Private m_FlagBKBoard As Boolean = False

    '■■■ zorder　Object utility使用
    Private m_Zorder As Integer

    '■■■半透明ノプロパティー　 Object utility使用
    Private m_FlagAlphaBlend As Boolean = False
    Private m_FlagSameWidthAndHeight As Boolean = False
    ''' <summary>
    ''' Stored without a range check; 60 is returned until AlphaBlendPercent is set.
    ''' </summary>
    Private m_AlphaBlendPercent As Single = 60.0!

    Private m_rotation As Single = 0

    Public ReadOnly Property ClassName() As String
        Get
            Return m_ClassName
        End Get
    End Property

    Public Property FlagSameWidthAndheight() As Boolean
        Get
            Return m_FlagSameWidthAndHeight
        End Get
        Set(ByVal Value As Boolean)
            m_FlagSameWidthAndHeight = Value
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

    '半透明描画オン・オフ
    Public Property AlphaBlendPercent() As Single
        Get
            Return m_AlphaBlendPercent
        End Get
        Set(ByVal Value As Single)
            m_AlphaBlendPercent = Value
        End Set
    End Property

    Public Property FlagBKBoard() As Boolean   '白地矩形、四角、楕円の場合は四角モードにすること
        Get
            Return m_FlagBKBoard
        End Get
        Set(ByVal Value As Boolean)
            m_FlagBKBoard = Value
        End Set
    End Property

    '*******************************************************
    '*セッター、ゲッター　（オブジェクト用プロパティー）
    '*******************************************************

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

    Public Property TX2() As Single
        Get
            Return m_tX2
        End Get
        Set(ByVal Value As Single)
            m_tX2 = Value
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

    Public Property BackColorIndex() As Integer
        Get
            Return m_BackColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_BackColorIndex = Value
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
        Set(ByVal Value As mObjectCommon.cPenStyle)
            m_PenStyle = Value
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

    Public Property FlagTextBoxShow() As Boolean
        Get
            Return m_FlagTextBoxShow
        End Get
        Set(ByVal Value As Boolean)
            m_FlagTextBoxShow = Value
        End Set
    End Property
    Public Property RectFontName() As Integer
        Get
            Return m_FontName
        End Get
        Set(ByVal Value As Integer)
            m_FontName = Value
        End Set
    End Property

    Public Property RectFontBold() As Boolean
        Get
            Return m_FontBold
        End Get
        Set(ByVal Value As Boolean)
            m_FontBold = Value
        End Set
    End Property

    Public Property RectFontSize() As Integer
        Get
            Return m_FontSize
        End Get
        Set(ByVal Value As Integer)
            m_FontSize = Value
        End Set
    End Property

    Public Property RectFontColorIndex() As Integer
        Get
            Return m_FontColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_FontColorIndex = Value
        End Set
    End Property

    Public Property RectAlignH() As mObjectCommon.nAlignH
        Get
            Return m_AlignH
        End Get
        Set(ByVal Value As mObjectCommon.nAlignH)
            m_AlignH = Value
        End Set
    End Property

    Public Property RectAlignV() As mObjectCommon.nAlignV
        Get
            Return m_AlignV
        End Get
        Set(ByVal Value As mObjectCommon.nAlignV)
            m_AlignV = Value
        End Set
    End Property

    Public Property RectULine() As Boolean
        Get
            Return m_ULine
        End Get
        Set(ByVal Value As Boolean)
            m_ULine = Value
        End Set
    End Property

    '変更禁止コード
    Public Property strText() As String
        Get
            Return m_strText
        End Get
        Set(ByVal Value As String)
            m_strText = Value
        End Set
    End Property

    Public Property AutoSize() As Boolean
        Get
            Return m_AutoSize
        End Get
        Set(ByVal Value As Boolean)
            m_AutoSize = Value
        End Set
    End Property

    Public Property Orientation() As mYokoTextBoxObject.EnumOrientation
        Get
            Return m_Orientation
        End Get
        Set(ByVal Value As mYokoTextBoxObject.EnumOrientation)
            m_Orientation = Value
        End Set
    End Property

    ''' <summary>
    ''' Can be set directly, independent of the group list, and the group methods below overwrite it
    ''' as they add or clear entries.
    ''' </summary>
    Public Property FlagGrouped() As Boolean
        Get
            Return m_FlagGrouped
        End Get
        Set(ByVal Value As Boolean)
            m_FlagGrouped = Value
        End Set
    End Property

    ''' <summary>
    ''' Upper bound of the group list, so the entry count is MaxIndex + 1 and -1 means there are
    ''' none.
    ''' </summary>
    Public ReadOnly Property MaxIndex() As Integer
        Get
            Return m_MaxIndex
        End Get
    End Property

    ''' <summary>
    ''' Linear scan of the group list. On an empty list the loop runs 0 To -1, zero times, so the
    ''' Nothing array is never indexed and the result is False.
    ''' </summary>
    Private Function Contain(ByVal Value As Integer) As Boolean
        For i As Integer = 0 To m_MaxIndex
            If Value = m_GroupObjNum(i) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Reading gives the most recently added group number, or 0 when the list is empty; writing
    ''' appends instead of replacing.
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
            ' Values below 1 and duplicates are ignored silently. Example: setting 5, then 7, then
            ' 5 again leaves [5, 7] with MaxIndex 1, and the getter returns 7.
            If Value >= 1 Then
                If Contain(Value) = False Then
                    m_MaxIndex = m_MaxIndex + 1
                    ' ReDim Preserve copies the existing entries into an array one slot longer; on
                    ' the first add the Nothing array becomes a one-element array.
                    ReDim Preserve m_GroupObjNum(m_MaxIndex)
                    m_GroupObjNum(m_MaxIndex) = Value
                    m_FlagGrouped = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Removes the most recently added group number. Example: [5, 7] becomes [5] with MaxIndex 0,
    ''' and a second call takes the Else branch and empties the list.
    ''' </summary>
    Public Sub DeleteGroupObjNum()
        If m_MaxIndex >= 1 Then
            m_MaxIndex = m_MaxIndex - 1
            ReDim Preserve m_GroupObjNum(m_MaxIndex)
        Else
            ' With one entry or none left, the list returns to its empty state and FlagGrouped is
            ' cleared, the same result as AllDeleteGroupObjNum.
            m_GroupObjNum = Nothing
            m_MaxIndex = -1
            m_FlagGrouped = False
        End If
    End Sub

    Public Sub AllDeleteGroupObjNum()
        m_GroupObjNum = Nothing
        m_MaxIndex = -1
        m_FlagGrouped = False
    End Sub

    ''' <summary>
    ''' Index must lie in 0 To MaxIndex, and it is not checked; on an empty list the array is
    ''' Nothing, so the call fails.
    ''' </summary>
    Public Function GetGroupObjNum(ByVal Index As Integer) As Integer
        Return m_GroupObjNum(Index)
    End Function

    ''' <summary>
    ''' Replaces every occurrence of the old number. Unlike the GroupObjNum setter, it makes no
    ''' duplicate or range check and leaves FlagGrouped as it is.
    ''' </summary>
    Public Sub ExchangeGroupObjNum(ByVal OldGroupObjNum As Integer, ByVal NewGroupObjNum As Integer)
        For i As Integer = 0 To m_MaxIndex
            If m_GroupObjNum(i) = OldGroupObjNum Then
                m_GroupObjNum(i) = NewGroupObjNum
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stored as given, with no normalisation into any angle range.
    ''' </summary>
    Public Property rotation() As Single
        Get
            Return m_rotation
        End Get
        Set(ByVal Value As Single)
            m_rotation = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; nothing here adjusts it against other objects.
    ''' </summary>
    Public Property Zorder() As Integer
        Get
            Return m_Zorder
        End Get
        Set(ByVal Value As Integer)
            m_Zorder = Value
        End Set
    End Property
End Class
