''' <summary>
''' Holds a straight line object: start and end points, line colour, weight and pen style, begin and
''' end arrowheads, font and background settings, a measurement link and a list of group numbers.
''' Apart from the group-number members, each property only stores and returns its field. Its
''' defaults differ from cLead: a medium triangle at the end and no head at the start. The group
''' list follows the same rules as cLead's: m_MaxIndex is the last valid index, -1 when empty, the
''' GroupObjNum setter appends distinct numbers of 1 or more, and DeleteGroupObjNum removes the
''' newest entry.
''' </summary>
Friend Class cLine
    Private m_ClassName As String = "cLine"
    Public ReadOnly Property ClassName() As String
        Get
            Return m_ClassName
        End Get
    End Property

    Private m_FlagBKBoard As Boolean = False '黒板かどうか
    Public Property FlagBKBoard() As Boolean
        Get
            Return m_FlagBKBoard
        End Get
        Set(ByVal Value As Boolean)
            m_FlagBKBoard = Value
        End Set
    End Property

    'オブジェクト座標(30μｍ単位)'''''''''
    Private m_pX1 As Single      '始点
    Private m_pY1 As Single

    Private m_pX2 As Single      '終点
    Private m_pY2 As Single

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

    '線の太さ(カラーインデックスで格納）
    Private m_LineColorIndex As Integer = 16      '線の色
    Private m_LineWeightIndex As Integer = 3     '線の太さ
    Private m_PenStyle As cPenStyle = InitPenStyle '線種


    '矢印の頭形状(MyArrowHeadStyleの値で設定)
    Private m_EndArrowHeadStyle As mArrowObject.EnumArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_Triangle
    '矢印頭の大きさ(MyArrowHeadSizeの値で設定)
    Private m_EndArrowHeadSize As mArrowObject.EnumArrowHeadSize = mArrowObject.EnumArrowHeadSize.mm_Medium

    '矢印の頭形状(MyArrowHeadStyleの値で設定)
    Private m_BeginArrowHeadStyle As mArrowObject.EnumArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_None
    '矢印頭の大きさ(MyArrowHeadSizeの値で設定)
    Private m_BeginArrowHeadSize As mArrowObject.EnumArrowHeadSize = mArrowObject.EnumArrowHeadSize.mm_Medium


    Private m_FontName As Integer = 2      '''フォントの字体(上記の配列数値）
    Private m_FontBold As Boolean = False      '''ボールド
    ''' <summary>
    ''' Declared Single here, while cLead keeps the same setting as an Integer.
    ''' </summary>
    Private m_FontSize As Single = 10
    Private m_FontColorIndex As Integer = 16         'デフォルト黒
    Private m_BackColorIndex As Integer = -1        '背景色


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

    Public Property PenStyle() As cPenStyle
        Get
            Return m_PenStyle
        End Get
        Set(ByVal Value As cPenStyle)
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

    Public Property RectFontSize() As Single
        Get
            Return m_FontSize
        End Get
        Set(ByVal Value As Single)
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

    '図形のグループ化(ページ内一時保存）
    Private m_FlagGrouped As Boolean = False         'グループ化フラグ
    '図形のグループ化NOは、複数適応可能
    Private m_GroupObjNum() As Integer      'グループ化オブジェクト番号
    ''' <summary>
    ''' Index of the last stored group number, so -1 means none and 0 means one.
    ''' </summary>
    Private m_MaxIndex As Integer = -1       'グループ化オブジェクトの数（なければ０）

    ''' <summary>
    ''' Setting this directly does not add to or clear m_GroupObjNum, so it can disagree with
    ''' MaxIndex.
    ''' </summary>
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

    ''' <summary>
    ''' With MaxIndex at -1 the loop body never runs, so an erased array is never touched.
    ''' </summary>
    Private Function Contain(ByVal Value As Integer) As Boolean
        Dim i As Integer

        For i = 0 To m_MaxIndex
            If Value = m_GroupObjNum(i) Then
                Return True
            End If
        Next i

        Return False
    End Function

    Public Property GroupObjNum() As Integer
        Get
            ' Gives the most recently appended number, or 0 when the list is empty.
            If m_MaxIndex >= 0 Then
                Return m_GroupObjNum(m_MaxIndex)
            Else
                Return 0
            End If

        End Get
        Set(ByVal Value As Integer)

            ' Example: setting 4, 4, 7 stores {4, 7} and MaxIndex becomes 1; setting 0 or a
            ' negative value does nothing.
            If Value >= 1 Then
                If Not Contain(Value) Then
                    m_MaxIndex += 1
                    ReDim Preserve m_GroupObjNum(m_MaxIndex)    'Preserveを付ければ後ろの追加だけ。．
                    m_GroupObjNum(m_MaxIndex) = Value
                    m_FlagGrouped = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pops only the newest number; once at most one remains, the array is erased and FlagGrouped
    ''' is cleared. Example: {4, 7} becomes {4}, then empty with MaxIndex -1.
    ''' </summary>
    Public Sub DeleteGroupObjNum()
        '
        If m_MaxIndex >= 1 Then
            m_MaxIndex -= 1
            ReDim Preserve m_GroupObjNum(m_MaxIndex)    'Preserveを付ければ後ろの追加だけ。．
        Else
            Erase m_GroupObjNum
            m_MaxIndex = -1
            m_FlagGrouped = False
        End If
    End Sub

    Public Sub AllDeleteGroupObjNum()
        '
        Erase m_GroupObjNum
        m_MaxIndex = -1
        m_FlagGrouped = False
    End Sub

    '//2004.08.19追加↓
    Public Function GetGroupObjNum(ByVal Index As Integer) As Integer
        ' Valid only for indexes 0 to MaxIndex; after Erase the array is Nothing and any call
        ' throws.
        Return m_GroupObjNum(Index)
    End Function

    ''' <summary>
    ''' Renames a group across every matching entry without changing how many entries there are.
    ''' </summary>
    Public Sub ExchangeGroupObjNum(ByVal OldGroupObjNum As Integer, ByVal NewGroupObjNum As Integer)
        Dim i As Integer

        For i = 0 To m_MaxIndex
            If m_GroupObjNum(i) = OldGroupObjNum Then
                m_GroupObjNum(i) = NewGroupObjNum
            End If
        Next
    End Sub
    '//追加↑


    Private m_FlagMeasured As Boolean = False         '計測中などオブジェクトに貼り付いているか？
    Public Property FlagMeasured() As Boolean
        Get
            Return m_FlagMeasured
        End Get
        Set(ByVal Value As Boolean)
            m_FlagMeasured = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored separately from FlagMeasured; clearing the flag leaves this number as it was.
    ''' </summary>
    Private m_MeasureObjNum As Integer   '計測ビットの場合は、オブジェクトNOを記憶
    Public Property MeasureObjNum() As Integer
        Get
            Return m_MeasureObjNum
        End Get
        Set(ByVal Value As Integer)
            m_MeasureObjNum = Value
        End Set
    End Property

    Private m_Zorder As Integer

    Public Property Zorder() As Integer
        Get
            Return m_Zorder
        End Get
        Set(ByVal Value As Integer)
            m_Zorder = Value
        End Set
    End Property

End Class
