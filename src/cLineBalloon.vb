' Holds every setting of one balloon drawing object: fill and transparency, arrow heads at both
' ends, text font and alignment, the rectangle's position and size, two joint points, outline
' style, text, orientation and stacking order. Almost all members are plain stored values whose
' defaults come from the field initialisers, and no setter checks ranges or recomputes other
' members. The only logic is the group list, an Integer array used as a stack together with
' m_MaxIndex and m_FlagGrouped. The GroupObjNum setter pushes distinct numbers, its getter reads
' the top, and DeleteGroupObjNum pops. The group methods change all three fields together, while
' the public FlagGrouped setter changes the flag alone.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

'吹き出しのクラス
'予約語        使用する
Class cLineBalloon

    ''' <summary>
    ''' Fixed value returned by the read-only ClassName property; no member of the class assigns it
    ''' again.
    ''' </summary>
    Private m_ClassName As String = "cLineBalloon"
    Public ReadOnly Property ClassName() As String
        Get
            ClassName = m_ClassName
        End Get
    End Property
    '半透明で塗りつぶし
    Private m_FlagAlphaBlend As Boolean = False
    ''' <summary>
    ''' Only the on/off state is stored here; the amount lives in AlphaBlendPercent and is kept even
    ''' while this flag is False.
    ''' </summary>
    Public Property FlagAlphaBlend() As Boolean
        Get
            FlagAlphaBlend = m_FlagAlphaBlend
        End Get
        Set(ByVal Value As Boolean)
            m_FlagAlphaBlend = Value
        End Set
    End Property

    ''' <summary>
    ''' Default 60; the setter stores any Single as given, so values outside 0 to 100 are not
    ''' clamped here.
    ''' </summary>
    Private m_AlphaBlendPercent As Single = 60.0#
    Public Property AlphaBlendPercent() As Single
        Get
            AlphaBlendPercent = m_AlphaBlendPercent
        End Get
        Set(ByVal Value As Single)
            m_AlphaBlendPercent = Value
        End Set
    End Property

    '背景ボードの表示フラグ
    Private m_FlagBKBoard As Boolean = False
    Public Property FlagBKBoard() As Boolean
        Get
            FlagBKBoard = m_FlagBKBoard
        End Get
        Set(ByVal Value As Boolean)
            m_FlagBKBoard = Value
        End Set
    End Property

    'ビギンアローヘッドスタイル
    Private m_BeginArrowHeadStyle As mArrowObject.EnumArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_None
    'ビギンアローヘッドスタイル
    Public Property BeginArrowHeadStyle() As mArrowObject.EnumArrowHeadStyle
        Get
            BeginArrowHeadStyle = m_BeginArrowHeadStyle
        End Get
        Set(ByVal Value As mArrowObject.EnumArrowHeadStyle)
            m_BeginArrowHeadStyle = Value
        End Set
    End Property

    'ビギンアローヘッドの大きさ
    Private m_BeginArrowHeadSize As mArrowObject.EnumArrowHeadSize = mArrowObject.EnumArrowHeadSize.mm_Medium
    'ビギンアローヘッドの大きさ
    Public Property BeginArrowHeadSize() As mArrowObject.EnumArrowHeadSize
        Get
            BeginArrowHeadSize = m_BeginArrowHeadSize
        End Get
        Set(ByVal Value As mArrowObject.EnumArrowHeadSize)
            m_BeginArrowHeadSize = Value
        End Set
    End Property

    'エンドアローヘッドスタイル
    Private m_EndArrowHeadStyle As mArrowObject.EnumArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_None
    'エンドアローヘッドスタイル
    Public Property EndArrowHeadStyle() As mArrowObject.EnumArrowHeadStyle
        Get
            EndArrowHeadStyle = m_EndArrowHeadStyle
        End Get
        Set(ByVal Value As mArrowObject.EnumArrowHeadStyle)
            m_EndArrowHeadStyle = Value
        End Set
    End Property

    'エンドアローヘッドの大きさ
    Private m_EndArrowHeadSize As mArrowObject.EnumArrowHeadSize = mArrowObject.EnumArrowHeadSize.mm_Medium
    'エンドアローヘッドの大きさ
    Public Property EndArrowHeadSize() As mArrowObject.EnumArrowHeadSize
        Get
            EndArrowHeadSize = m_EndArrowHeadSize
        End Get
        Set(ByVal Value As mArrowObject.EnumArrowHeadSize)
            m_EndArrowHeadSize = Value
        End Set
    End Property

    'フォント名
    Private m_FontName As Integer = 2
    'フォント名
    Public Property RectFontName() As Integer
        Get
            ' The font name is held as an Integer (default 2), and this class stores the number
            ' only, never resolving it to a font.
            RectFontName = m_FontName
        End Get
        Set(ByVal Value As Integer)
            m_FontName = Value
        End Set
    End Property

    'フォントのボールド
    Private m_FontBold As Boolean = False
    'フォントのボールド
    Public Property RectFontBold() As Boolean
        Get
            RectFontBold = m_FontBold
        End Get
        Set(ByVal Value As Boolean)
            m_FontBold = Value
        End Set
    End Property

    'フォントのサイズ
    Private m_FontSize As Integer = 11
    'フォントのサイズ
    Public Property RectFontSize() As Integer
        Get
            ' Whole-number size (default 11); a fractional value assigned under Option Strict Off
            ' is converted to Integer on the way in.
            RectFontSize = m_FontSize
        End Get
        Set(ByVal Value As Integer)
            m_FontSize = Value
        End Set
    End Property

    'フォントのカラー
    Private m_FontColorIndex As Integer = 16
    'フォントのカラー
    Public Property RectFontColorIndex() As Integer
        Get
            RectFontColorIndex = m_FontColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_FontColorIndex = Value
        End Set
    End Property

    'テキストのアライメントH
    Private m_AlignH As mObjectCommon.nAlignH = mObjectCommon.nAlignH.mm_Center
    'テキストのアライメントH
    Public Property RectAlignH() As mObjectCommon.nAlignH
        Get
            RectAlignH = m_AlignH
        End Get
        Set(ByVal Value As mObjectCommon.nAlignH)
            m_AlignH = Value
        End Set
    End Property

    'テキストのアライメントV
    Private m_AlignV As mObjectCommon.nAlignV = mObjectCommon.nAlignV.mm_vCenter
    'テキストのアライメントV
    Public Property RectAlignV() As mObjectCommon.nAlignV
        Get
            RectAlignV = m_AlignV
        End Get
        Set(ByVal Value As mObjectCommon.nAlignV)
            m_AlignV = Value
        End Set
    End Property

    'UnderLineのパラメータ
    Private m_ULine As Boolean = False

    'UnderLineのパラメータ
    Public Property RectULine() As Boolean
        Get
            RectULine = m_ULine
        End Get
        Set(ByVal Value As Boolean)
            m_ULine = Value
        End Set
    End Property

    '四角の位置Left
    Private m_pL As Single
    '四角の位置Left
    Public Property PL() As Single
        Get
            ' Left, top, width and height are stored exactly as assigned; nothing keeps width or
            ' height positive, and nothing recomputes them, even when AutoSize is True.
            PL = m_pL
        End Get
        Set(ByVal Value As Single)
            m_pL = Value
        End Set
    End Property

    '四角の位置Top
    Private m_pT As Single
    '四角の位置Top
    Public Property pt() As Single
        Get
            pt = m_pT
        End Get
        Set(ByVal Value As Single)
            m_pT = Value
        End Set
    End Property

    '四角の幅
    Private m_pW As Single
    '四角の幅
    Public Property pW() As Single
        Get
            pW = m_pW
        End Get
        Set(ByVal Value As Single)
            m_pW = Value
        End Set
    End Property

    '四角の高さ
    Private m_pH As Single
    '四角の高さ
    Public Property pH() As Single
        Get
            pH = m_pH
        End Get
        Set(ByVal Value As Single)
            m_pH = Value
        End Set
    End Property

    'ジョイントスタートX
    Private m_JointStartX As Single
    'ジョイントスタートX
    Public Property JointStartX() As Single
        Get
            ' The joint start and middle points are kept apart from the rectangle, and no member
            ' keeps them relative to PL and pt or inside the rectangle.
            JointStartX = m_JointStartX
        End Get
        Set(ByVal Value As Single)
            m_JointStartX = Value
        End Set
    End Property

    'ジョイントスタートY
    Private m_JointStartY As Single
    'ジョイントスタートY
    Public Property JointStartY() As Single
        Get
            JointStartY = m_JointStartY
        End Get
        Set(ByVal Value As Single)
            m_JointStartY = Value
        End Set
    End Property

    'ジョイントミドルX
    Private m_JointMiddleX As Single
    'ジョイントミドルX
    Public Property JointMiddleX() As Single
        Get
            JointMiddleX = m_JointMiddleX
        End Get
        Set(ByVal Value As Single)
            m_JointMiddleX = Value
        End Set
    End Property

    'ジョイントミドルY
    Private m_JointMiddleY As Single
    'ジョイントミドルY
    Public Property JointMiddleY() As Single
        Get
            JointMiddleY = m_JointMiddleY
        End Get
        Set(ByVal Value As Single)
            m_JointMiddleY = Value
        End Set
    End Property

    '背景をフィルするときの背景の色 -1:なし（透明）,39：なしでない(不透明)
    Private m_BackColorIndex As Integer = 39
    '背景をフィルするときの背景の色
    Public Property BackColorIndex() As Integer
        Get
            ' The setter accepts any Integer without checking it against the -1 and 39 values
            ' described above.
            BackColorIndex = m_BackColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_BackColorIndex = Value
        End Set
    End Property

    'パターンラインの太さのインデックス
    Private m_LineWeightIndex As Integer = 3
    'パターンラインの太さのインデックス
    Public Property LineWeightIndex() As Integer
        Get
            LineWeightIndex = m_LineWeightIndex
        End Get
        Set(ByVal Value As Integer)
            m_LineWeightIndex = Value
        End Set
    End Property

    'パターンラインの色
    Private m_LineColorIndex As Integer = 16
    'パターンラインの色
    Public Property LineColorIndex() As Integer
        Get
            LineColorIndex = m_LineColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_LineColorIndex = Value
        End Set
    End Property

    '輪郭線のパターンパラメータ
    Private m_PenStyle As mObjectCommon.cPenStyle = mObjectCommon.InitPenStyle '輪郭線のパターン
    '輪郭線のパターンパラメータ
    Public Property PenStyle() As mObjectCommon.cPenStyle
        Get
            ' Starts from mObjectCommon.InitPenStyle, evaluated by the field initialiser for each
            ' new instance; the getter returns the held cPenStyle as it is.
            PenStyle = m_PenStyle
        End Get
        Set(ByVal Value As mObjectCommon.cPenStyle)
            m_PenStyle = Value
        End Set
    End Property

    Private m_strText As String '文字列
    '文字列
    Public Property strText() As String
        Get
            ' m_strText has no initialiser, so reading strText before any assignment returns
            ' Nothing rather than an empty string.
            strText = m_strText
        End Get
        Set(ByVal Value As String)
            m_strText = Value
        End Set
    End Property

    '文字列量に応じて四角の大きさを変える
    Private m_AutoSize As Boolean = False
    '文字列量に応じて四角の大きさを変える
    Public Property AutoSize() As Boolean
        Get
            ' Only a flag; nothing in this class measures the text or changes pW or pH when it is
            ' True.
            AutoSize = m_AutoSize
        End Get
        Set(ByVal Value As Boolean)
            m_AutoSize = Value
        End Set
    End Property

    'テキストの方向
    Private m_Orientation As mYokoTextBoxObject.EnumOrientation = mYokoTextBoxObject.EnumOrientation.mm_Horizontal
    Public Property Orientation() As mYokoTextBoxObject.EnumOrientation
        Get
            Orientation = m_Orientation
        End Get
        Set(ByVal Value As mYokoTextBoxObject.EnumOrientation)
            m_Orientation = Value
        End Set
    End Property
    'グループ化されているか？
    Private m_FlagGrouped As Boolean = False
    'グループ化されているか？
    Public Property FlagGrouped() As Boolean
        Get
            ' Normally set by the GroupObjNum setter and cleared by the delete methods; assigning
            ' it directly neither adds to nor empties the group list, so the flag and MaxIndex can
            ' then disagree.
            FlagGrouped = m_FlagGrouped
        End Get
        Set(ByVal Value As Boolean)
            m_FlagGrouped = Value
        End Set
    End Property

    ''' <summary>
    ''' Entries 0 to m_MaxIndex are live, in the order they were added; the array is Nothing while
    ''' m_MaxIndex is -1.
    ''' </summary>
    Private m_GroupObjNum() As Integer 'グループを作っているオブジェクトのオブジェクト番号を格納している
    ''' <summary>
    ''' -1 means the list is empty; any other value is the upper bound of m_GroupObjNum.
    ''' </summary>
    Private m_MaxIndex As Integer = -1
    Public ReadOnly Property MaxIndex() As Integer
        Get
            MaxIndex = m_MaxIndex
        End Get
    End Property
    ''' <summary>
    ''' Linear search over the live entries only; with m_MaxIndex at -1 the loop runs zero times and
    ''' returns False without touching the Nothing array, so the setter can call it on an empty
    ''' list.
    ''' </summary>
    Private Function Contain(ByVal Value As Integer) As Boolean

        For i As Integer = 0 To m_MaxIndex
            If Value = m_GroupObjNum(i) Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Property GroupObjNum() As Integer
        Get
            ' Reads the top of the stack, the most recently added number; an empty list yields 0,
            ' which the setter can never store because it accepts only values from 1 up.
            If m_MaxIndex >= 0 Then
                GroupObjNum = m_GroupObjNum(m_MaxIndex)
            Else
                GroupObjNum = 0
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Push step: values below 1 and numbers already in the list are ignored without error.
            ' Example: setting 5, then 7, then 5 again leaves [5, 7] with m_MaxIndex 1, and the
            ' getter returns 7.
            If Value >= 1 Then
                If Not Contain(Value) Then
                    m_MaxIndex = m_MaxIndex + 1
                    ' ReDim Preserve grows the array by one and keeps earlier entries; on the
                    ' first push it also creates the array from Nothing.
                    ReDim Preserve m_GroupObjNum(m_MaxIndex)
                    m_GroupObjNum(m_MaxIndex) = Value
                    m_FlagGrouped = True
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Pop step that removes only the newest number. Continuing the example, [5, 7] becomes [5] and
    ''' FlagGrouped stays True; a second call empties the list, sets m_MaxIndex to -1 and clears
    ''' FlagGrouped, and further calls leave that state unchanged.
    ''' </summary>
    Public Sub DeleteGroupObjNum()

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
    ''' Empties the list in one step and reaches the same end state as popping until empty.
    ''' </summary>
    Public Sub AllDeleteGroupObjNum()
        m_GroupObjNum = Nothing
        m_MaxIndex = -1
        m_FlagGrouped = False
    End Sub
    ''' <summary>
    ''' Index must lie between 0 and MaxIndex; any other index, or any call while the list is empty,
    ''' raises an exception from the array access.
    ''' </summary>
    Public Function GetGroupObjNum(ByVal Index As Integer) As Integer
        GetGroupObjNum = m_GroupObjNum(Index)
    End Function
    ''' <summary>
    ''' Replaces every entry equal to OldGroupObjNum in place and keeps positions and m_MaxIndex;
    ''' unlike the setter, it does not check NewGroupObjNum for duplicates or require it to be 1 or
    ''' more.
    ''' </summary>
    Public Sub ExchangeGroupObjNum(ByVal OldGroupObjNum As Integer, ByVal NewGroupObjNum As Integer)
        For i As Integer = 0 To m_MaxIndex
            If m_GroupObjNum(i) = OldGroupObjNum Then
                m_GroupObjNum(i) = NewGroupObjNum
            End If
        Next
    End Sub

    Private m_Zorder As Integer
    ''' <summary>
    ''' Stored stacking position only; this class does not compare or renumber it against other
    ''' objects.
    ''' </summary>
    Public Property Zorder() As Integer
        Get
            Zorder = m_Zorder
        End Get
        Set(ByVal Value As Integer)
            m_Zorder = Value
        End Set
    End Property
End Class
