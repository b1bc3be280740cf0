' Holds the settings and bookkeeping of one dimension-line object: line and arrow styles, the text
' font, annotation strings placed before and after the measured values, decimal places, and
' geometry values such as RowLength, ExtendLength and several angles. Besides plain stored
' properties it keeps four growable arrays: object numbers of the auxiliary lines, object numbers
' of the arrows, the measure strings and the staggered flags. Their setters enlarge an array with
' ReDim Preserve when an index passes the bound reported by cDrawPicture.GetUbound. The getters
' read the array directly, so an index must have been written before it is read. The line and
' arrow arrays also maintain the counters m_LineNum and m_ArrowNum, which the Remove and Delete
' methods lower or reset, plus m_Col for lines, and all of these are exposed as strings.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

'寸法線のクラス
'予約語        使用する
Friend Class cMeasure


    ''' <summary>
    ''' Fixed value returned by the read-only ClassName property; no member assigns it again.
    ''' </summary>
    Private m_ClassName As String = "cMeasure"
    Public ReadOnly Property ClassName() As String
        Get
            ClassName = m_ClassName
        End Get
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

    '輪郭線のパターンパラメータ
    Private m_PenStyle As mObjectCommon.cPenStyle = mObjectCommon.InitPenStyle
    '輪郭線のパターンパラメータ
    Public Property PenStyle() As mObjectCommon.cPenStyle
        Get
            ' Starts from mObjectCommon.InitPenStyle, evaluated by the field initialiser for each
            ' new instance; the getter returns the held value as it is.
            PenStyle = m_PenStyle
        End Get
        Set(ByVal Value As mObjectCommon.cPenStyle)
            m_PenStyle = Value
        End Set
    End Property

    'エンドアローヘッドスタイル
    Private m_EndArrowHeadStyle As mArrowObject.EnumArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_Triangle
    'エンドアローヘッドスタイル
    Public Property EndArrowHeadStyle() As mArrowObject.EnumArrowHeadStyle
        Get
            ' Both arrow heads default to mm_Triangle here, unlike cLineBalloon, where they start
            ' as mm_None.
            EndArrowHeadStyle = m_EndArrowHeadStyle
        End Get
        Set(ByVal Value As mArrowObject.EnumArrowHeadStyle)
            m_EndArrowHeadStyle = Value
        End Set
    End Property

    'エンドアローヘッドの大きさ
    Private m_ArrowHeadSize As mArrowObject.EnumArrowHeadSize = mArrowObject.EnumArrowHeadSize.mm_Medium
    'エンドアローヘッドの大きさ
    Public Property ArrowHeadSize() As mArrowObject.EnumArrowHeadSize
        Get
            ' One size is stored for both ends; this class has no separate size property for the
            ' begin head.
            ArrowHeadSize = m_ArrowHeadSize
        End Get
        Set(ByVal Value As mArrowObject.EnumArrowHeadSize)
            m_ArrowHeadSize = Value
        End Set
    End Property

    'ビギンアローヘッドスタイル
    Private m_BeginArrowHeadStyle As mArrowObject.EnumArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_Triangle
    'ビギンアローヘッドスタイル
    Public Property BeginArrowHeadStyle() As mArrowObject.EnumArrowHeadStyle
        Get
            BeginArrowHeadStyle = m_BeginArrowHeadStyle
        End Get
        Set(ByVal Value As mArrowObject.EnumArrowHeadStyle)
            m_BeginArrowHeadStyle = Value
        End Set
    End Property

    '寸法線1本か平行なのか？
    Private m_Row As mMeasureObject.EnumMeasureRow = mMeasureObject.EnumMeasureRow.MM_Double
    '寸法線1本か平行なのか？
    Public Property Row() As mMeasureObject.EnumMeasureRow
        Get
            Row = m_Row
        End Get
        Set(ByVal Value As mMeasureObject.EnumMeasureRow)
            m_Row = Value
        End Set
    End Property

    '列数
    Private m_Col As Integer = 0
    '列数
    Public ReadOnly Property Col() As String
        Get
            ' m_Col is changed only by the LineObjNum setter, where it becomes the highest index
            ' written so far. It is returned as text through CStr, so 2 becomes "2", and it is 0
            ' on a new object. RemoveLineMember and DeleteLineObjNum leave it unchanged.
            Col = CStr(m_Col)
        End Get
    End Property

    '寸法線タイプ（縦か横か斜めか）
    Private m_Type As mMeasureObject.EnumMeasureType = mMeasureObject.EnumMeasureType.MM_Horz
    '寸法線タイプ（縦か横か斜めか）
    Public Property Type() As mMeasureObject.EnumMeasureType
        Get
            Type = m_Type
        End Get
        Set(ByVal Value As mMeasureObject.EnumMeasureType)
            m_Type = Value
        End Set
    End Property

    'フォント名
    Private m_FontName As Integer = 2
    'フォント名
    Public Property RectFontName() As Integer
        Get
            ' The font name is a number (default 2) that this class stores without resolving it to
            ' a font.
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
    Private m_FontSize As Single = 10.0#
    'フォントのサイズ
    Public Property RectFontSize() As Single
        Get
            ' Unlike cLineBalloon, the size is a Single (default 10), so fractional sizes are kept
            ' as assigned.
            RectFontSize = m_FontSize
        End Get
        Set(ByVal Value As Single)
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

    '背景をフィルするときの背景の色 -1:なし（透明）,39：なしでない(不透明)
    Private m_BackColorIndex As Integer = -1
    '背景をフィルするときの背景の色
    Public Property BackColorIndex() As Integer
        Get
            ' Defaults to -1, the no-fill value named above, whereas cLineBalloon starts at 39;
            ' any Integer is accepted.
            BackColorIndex = m_BackColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_BackColorIndex = Value
        End Set
    End Property

    '------------------------------------------------------------------------
    '補助ラインが何本で、各々のLineObjNum(Index)を格納している。m_LineNumには補助線が何本あるのかを入れる。
    '------------------------------------------------------------------------
    Private m_LineNum As Integer = 0
    ''' <summary>
    ''' Count of arrow object numbers, maintained together with m_ArrowObjNum by the ArrowObjNum
    ''' setter, RemoveArrowMember and DeleteArrowObjNum.
    ''' </summary>
    Private m_ArrowNum As Integer = 0
    ''' <summary>
    ''' RowLength (default 10) and ExtendLength (default 2) are only stored; nothing in this class
    ''' uses them in a calculation or checks their range.
    ''' </summary>
    Private m_RowLength As Single = 10.0#
    Public Property RowLength() As Single
        Get
            RowLength = m_RowLength
        End Get
        Set(ByVal Value As Single)
            m_RowLength = Value
        End Set
    End Property

    Private m_ExtendLength As Single = 2.0#
    Public Property ExtendLength() As Single
        Get
            ExtendLength = m_ExtendLength
        End Get
        Set(ByVal Value As Single)
            m_ExtendLength = Value
        End Set
    End Property

    ''' <summary>
    ''' No initialiser, so it starts False until a caller sets it.
    ''' </summary>
    Private m_FlagDrawMeasure As Boolean
    Public Property FlagDrawMeasure() As Boolean
        Get
            FlagDrawMeasure = m_FlagDrawMeasure
        End Get
        Set(ByVal Value As Boolean)
            m_FlagDrawMeasure = Value
        End Set
    End Property

    '寸法値の前に注記を付与
    Private m_FlagAttachPreFirstLineText As Boolean = False
    ''' <summary>
    ''' Four independent flags, all starting False, mark whether each annotation text is to be
    ''' attached; this class never joins a text to a measured value itself.
    ''' </summary>
    Public Property FlagAttachPreFirstLineText() As Boolean
        Get
            FlagAttachPreFirstLineText = m_FlagAttachPreFirstLineText
        End Get
        Set(ByVal Value As Boolean)
            m_FlagAttachPreFirstLineText = Value
        End Set
    End Property

    Private m_FlagAttachPostFirstLineText As Boolean = False
    Public Property FlagAttachPostFirstLineText() As Boolean
        Get
            FlagAttachPostFirstLineText = m_FlagAttachPostFirstLineText
        End Get
        Set(ByVal Value As Boolean)
            m_FlagAttachPostFirstLineText = Value
        End Set
    End Property

    Private m_FlagAttachPreSecondLineText As Boolean = False
    Public Property FlagAttachPreSecondLineText() As Boolean
        Get
            FlagAttachPreSecondLineText = m_FlagAttachPreSecondLineText
        End Get
        Set(ByVal Value As Boolean)
            m_FlagAttachPreSecondLineText = Value
        End Set
    End Property

    '寸法値の後に注記を付与
    Private m_FlagAttachPostSecondLineText As Boolean = False
    Public Property FlagAttachPostSecondLineText() As Boolean
        Get
            FlagAttachPostSecondLineText = m_FlagAttachPostSecondLineText
        End Get
        Set(ByVal Value As Boolean)
            m_FlagAttachPostSecondLineText = Value
        End Set
    End Property

    '先行する寸法値の前に注記を付与のテキスト
    Private m_PreFirstLineText As String = "L="
    ''' <summary>
    ''' Both the first and the second value default to "L=" before and "m" after; the setters accept
    ''' any string, including Nothing.
    ''' </summary>
    Public Property PreFirstLineText() As String
        Get
            PreFirstLineText = m_PreFirstLineText
        End Get
        Set(ByVal Value As String)
            m_PreFirstLineText = Value
        End Set
    End Property


    '先行する寸法値の後に注記を付与のテキスト
    Private m_PostFirstLineText As String = "m"
    Public Property PostFirstLineText() As String
        Get
            PostFirstLineText = m_PostFirstLineText
        End Get
        Set(ByVal Value As String)
            m_PostFirstLineText = Value
        End Set
    End Property


    '後続する寸法値の前に注記を付与のテキスト
    Private m_PreSecondLineText As String = "L="
    Public Property PreSecondLineText() As String
        Get
            PreSecondLineText = m_PreSecondLineText
        End Get
        Set(ByVal Value As String)
            m_PreSecondLineText = Value
        End Set
    End Property


    '後続する寸法値の後に注記を付与のテキスト
    Private m_PostSecondLineText As String = "m"
    Public Property PostSecondLineText() As String
        Get
            PostSecondLineText = m_PostSecondLineText
        End Get
        Set(ByVal Value As String)
            m_PostSecondLineText = Value
        End Set
    End Property


    '距離の小数点位置
    Private m_MeasureDecimal As Integer = 2
    '距離の小数点位置
    Public Property MeasureDecimal() As Integer
        Get
            ' Number of decimal places (default 2), stored only, with no check against negative
            ' values.
            MeasureDecimal = m_MeasureDecimal
        End Get
        Set(ByVal Value As Integer)
            m_MeasureDecimal = Value
        End Set
    End Property

    ''' <summary>
    ''' Auxiliary line object numbers indexed from 0; m_LineNum follows its length, and it starts as
    ''' Nothing.
    ''' </summary>
    Private m_LineObjNum() As Integer
    ''' <summary>
    ''' Arrow object numbers, kept the same way alongside m_ArrowNum.
    ''' </summary>
    Private m_ArrowObjNum() As Integer

    ''' <summary>
    ''' Backing array for the default Measure property; it is Nothing until the first write and
    ''' again after DeleteMeasure.
    ''' </summary>
    Private m_strMeasure() As String
    ''' <summary>
    ''' Drops all measure strings at once; reading Measure afterwards raises an exception until a
    ''' value is written again.
    ''' </summary>
    Public Sub DeleteMeasure()
        m_strMeasure = Nothing
    End Sub
    Private m_FlagStaggered() As Boolean
    ''' <summary>
    ''' Drops all staggered flags; as with DeleteMeasure, the getter then fails until an index is
    ''' written again.
    ''' </summary>
    Public Sub DeleteFlagStaggered()
        m_FlagStaggered = Nothing
    End Sub

    '寸法線の距離の文字列(Index)には(MM_Ue,MM_Shita,MM_Kyori)
    Default Public Property Measure(ByVal Index As Object) As String
        '-----------------------------------------------------------
        ' Method       : Measure
        '-----------------------------------------------------------
        Get
            ' Index is an Object and is converted to an integer at run time because Option Strict
            ' is Off; the getter never grows the array, so reading past the current upper bound
            ' raises an exception.
            Measure = m_strMeasure(Index)
        End Get
        Set(ByVal Value As String)
            ' Grow-on-write: when Index passes the bound from cDrawPicture.GetUbound, the array is
            ' enlarged to exactly Index and earlier strings are kept. Example: with bound 1,
            ' writing index 3 makes the bound 3 and leaves index 2 as Nothing.
            If cDrawPicture.GetUbound(m_strMeasure, 0) < Index Then
                ReDim Preserve m_strMeasure(Index)
            End If
            m_strMeasure(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' A single string kept apart from the indexed Measure array; nothing in this class links the
    ''' two.
    ''' </summary>
    Private m_strUpperMeasure As String
    Public Property strUpperMeasure() As String
        Get
            strUpperMeasure = m_strUpperMeasure
        End Get
        Set(ByVal Value As String)
            m_strUpperMeasure = Value
        End Set
    End Property

    ''' <summary>
    ''' Default MM_Kyori; the choice is only stored here and does not change how Measure strings are
    ''' held.
    ''' </summary>
    Private m_FlagMeasureInputInfoType As mMeasureObject.EnumMeasureInputInfoType = mMeasureObject.EnumMeasureInputInfoType.MM_Kyori '寸法値のものを入力するのかあるは間隔をいれるのか？
    Public Property FlagMeasureInputInfoType() As mMeasureObject.EnumMeasureInputInfoType
        Get
            FlagMeasureInputInfoType = m_FlagMeasureInputInfoType
        End Get
        Set(ByVal Value As mMeasureObject.EnumMeasureInputInfoType)
            m_FlagMeasureInputInfoType = Value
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

    '表示面が寸法値の上が表示面側にあるのか下なのか Index (1) 0:Down, 1:Up
    Public Property FlagStaggered(ByVal Index As Object) As Boolean
        '-----------------------------------------------------------
        ' Method       : FlagStaggered
        '-----------------------------------------------------------
        Get
            ' Same read rule as Measure: the index must already lie within the array.
            FlagStaggered = m_FlagStaggered(Index)
        End Get
        Set(ByVal Value As Boolean)
            ' Same grow-on-write rule as Measure; new slots between the old bound and Index start
            ' as False.
            If cDrawPicture.GetUbound(m_FlagStaggered, 0) < Index Then
                ReDim Preserve m_FlagStaggered(Index)
            End If
            m_FlagStaggered(Index) = Value
        End Set
    End Property

    '寸法線の寸法文字を描く場所を知るための変数
    Private m_Angle As Single
    ''' <summary>
    ''' Stored only; nothing in this class derives the angle from the line geometry.
    ''' </summary>
    Public Property Angle() As Single
        Get
            Angle = m_Angle
        End Get
        Set(ByVal Value As Single)
            m_Angle = Value
        End Set
    End Property
    '補助線の寸法文字を描く場所を知るための変数
    '寸法文字表示面出力時に必要
    Private m_SubLineAngle As Single = 0
    Public Property SubLineAngle() As Single
        Get
            SubLineAngle = m_SubLineAngle
        End Get
        Set(ByVal Value As Single)
            m_SubLineAngle = Value
        End Set
    End Property
    ''' <summary>
    ''' A separate stored angle; nothing in this class copies SubLineAngle into it, so keeping an
    ''' earlier value here depends entirely on what callers assign.
    ''' </summary>
    Private m_OldSubLineAngle As Single = 0
    Public Property OldSubLineAngle() As Single
        Get
            OldSubLineAngle = m_OldSubLineAngle
        End Get
        Set(ByVal Value As Single)
            m_OldSubLineAngle = Value
        End Set
    End Property

    '補助線の数を返す
    '-----------------------------------------------------------
    ' Method       : LineNum
    '-----------------------------------------------------------
    Public ReadOnly Property LineNum() As String
        Get
            ' Returned as text through CStr; m_LineNum is raised by the LineObjNum setter and
            ' lowered or reset by RemoveLineMember and DeleteLineObjNum.
            LineNum = CStr(m_LineNum)
        End Get
    End Property
    '-----------------------------------------------------------
    ' Method       : ArrowNum
    '-----------------------------------------------------------
    Public ReadOnly Property ArrowNum() As String
        Get
            ' Returned as text through CStr, tracking the length of m_ArrowObjNum in the same way.
            ArrowNum = CStr(m_ArrowNum)
        End Get
    End Property

    '-----------------------------------------------------------
    ' Property Let       : LineObjNum
    ' Property Get       : LineObjNum
    ' Arguments : Index As Integer LineObjNum Value As Integer
    ' Return              :Integer
    '-----------------------------------------------------------
    Public Property LineObjNum(ByVal Index As Integer) As Integer
        Get
            ' Reads without growing the array; Index must lie between 0 and LineNum - 1.
            LineObjNum = m_LineObjNum(Index)
        End Get
        Set(ByVal Value As Integer)
            ' Writing past the bound grows the array and sets m_LineNum to Index + 1 and m_Col to
            ' Index. Example: writing indexes 0, 1 and 2 gives LineNum "3" and Col "2", while
            ' writing index 4 straight onto an empty array gives LineNum "5" and leaves indexes 0
            ' to 3 at 0. Writes inside the bound only overwrite and leave both counters alone.
            If cDrawPicture.GetUbound(m_LineObjNum, 0) < Index Then
                ReDim Preserve m_LineObjNum(Index)
                m_LineNum = Index + 1
                m_Col = Index
            End If
            m_LineObjNum(Index) = Value
        End Set
    End Property

    '-----------------------------------------------------------
    ' Property Let       : ArrowObjNum
    ' Property Get       : ArrowObjNum
    ' Arguments : Index As Integer ArrowObjNum Value As Integer
    ' Return              :Integer
    '-----------------------------------------------------------
    Public Property ArrowObjNum(ByVal Index As Integer) As Integer
        Get
            ArrowObjNum = m_ArrowObjNum(Index)
        End Get
        Set(ByVal Value As Integer)
            ' Same growth rule as LineObjNum, but only m_ArrowNum is updated; m_Col tracks lines
            ' alone.
            If cDrawPicture.GetUbound(m_ArrowObjNum, 0) < Index Then
                ReDim Preserve m_ArrowObjNum(Index)
                m_ArrowNum = Index + 1
            End If
            m_ArrowObjNum(Index) = Value
        End Set
    End Property

    '-----------------------------------------------------------
    ' Method       : RemoveLineMember
    ' Arguments : ObjNum As Integer
    ' Return              :Integer
    '-----------------------------------------------------------
    '指定されたLineObjNumを削除し、UBound(LineObjNum)を返す
    Public Function RemoveLineMember(ByVal ObjNum As Integer) As Integer
        Dim RemoveIndex As Integer
        Dim intUBound As Integer

        RemoveIndex = -1
        ' Finds only the first entry equal to ObjNum; any later duplicates stay in the array.
        For i As Integer = 0 To cDrawPicture.GetUbound(m_LineObjNum, 0)
            If m_LineObjNum(i) = ObjNum Then
                RemoveIndex = i
                Exit For
            End If
        Next
        ' Not found returns 0 and changes nothing; 0 is also the result when a removal leaves
        ' exactly one entry, so the return value alone does not tell these cases apart.
        If RemoveIndex = -1 Then
            RemoveLineMember = 0 '存在しない
            Exit Function
        End If
        intUBound = cDrawPicture.GetUbound(m_LineObjNum, 0)
        ' Shifts every later entry one slot left over the removed one, so the last slot ends up
        ' duplicated until the ReDim below drops it. Example: removing 12 from [11, 12, 13] gives
        ' RemoveIndex 1 and intUBound 2, then [11, 13, 13], then [11, 13].
        For i As Integer = RemoveIndex To intUBound - 1
            m_LineObjNum(i) = m_LineObjNum(i + 1)
        Next
        ' With more than one entry, the array shrinks by one and the new upper bound is returned,
        ' 1 in the example; with a single entry, the array becomes Nothing, m_LineNum becomes 0
        ' and the result is -1. m_Col is not changed in either case.
        If intUBound > 0 Then
            '配列の要素数が１以上の時
            ReDim Preserve m_LineObjNum(intUBound - 1)
            m_LineNum = m_LineNum - 1
            RemoveLineMember = intUBound - 1
        Else
            '配列の要素数が０の時
            m_LineObjNum = Nothing
            m_LineNum = 0
            RemoveLineMember = -1
        End If

    End Function

    '-----------------------------------------------------------
    ' Method       : RemoveArrowMember
    ' Arguments : ObjNum As Integer
    ' Return              :Integer
    '-----------------------------------------------------------
    '指定されたArrowObjNumを削除し、UBound(ArrowObjNum)を返す
    Public Function RemoveArrowMember(ByVal ObjNum As Integer) As Integer
        Dim RemoveIndex As Integer
        Dim intUBound As Integer

        RemoveIndex = -1
        ' Same search, shift and shrink as RemoveLineMember, applied to the arrow numbers and
        ' m_ArrowNum, with the same 0, -1 and upper-bound results.
        For i As Integer = 0 To cDrawPicture.GetUbound(m_ArrowObjNum, 0)
            If m_ArrowObjNum(i) = ObjNum Then
                RemoveIndex = i
                Exit For
            End If
        Next
        If RemoveIndex = -1 Then
            RemoveArrowMember = 0 '存在しない
            Exit Function
        End If
        intUBound = cDrawPicture.GetUbound(m_ArrowObjNum, 0)
        For i As Integer = RemoveIndex To intUBound - 1
            m_ArrowObjNum(i) = m_ArrowObjNum(i + 1)
        Next
        If intUBound > 0 Then
            '配列の要素数が１以上の時
            ReDim Preserve m_ArrowObjNum(intUBound - 1)
            m_ArrowNum = m_ArrowNum - 1
            RemoveArrowMember = intUBound - 1
        Else
            '配列の要素数が０の時
            m_ArrowObjNum = Nothing
            m_ArrowNum = 0
            RemoveArrowMember = -1
        End If

    End Function

    '-----------------------------------------------------------
    ' Method       : DeleteLineObjNum
    ' Arguments : None
    ' Return              :Void
    '-----------------------------------------------------------
    Public Sub DeleteLineObjNum()

        ' Clears all line numbers and the line count together; m_Col keeps its last value.
        m_LineObjNum = Nothing
        m_LineNum = 0

    End Sub
    '-----------------------------------------------------------
    ' Method       : DeleteArrowObjNum
    ' Arguments : None
    ' Return              :Void
    '-----------------------------------------------------------
    Public Sub DeleteArrowObjNum()

        ' Clears all arrow numbers and the arrow count; the line arrays and counters are left
        ' untouched.
        m_ArrowObjNum = Nothing
        m_ArrowNum = 0

    End Sub

End Class
