' Holds the state of one ellipse object: corner and size values, color and weight indexes, pen
' style, alpha blending, an optional text box with font and alignment settings, rotation, z-order
' and group membership. Almost every member is a plain get/set pair over a private field, with no
' validation and no values derived from one another. Only the group-number members have logic.
' They keep a growable array of group numbers, where m_MaxIndex is the last used slot and -1 means
' the array is empty. The GroupObjNum setter sets FlagGrouped when it appends a number, and the
' delete methods clear it when the list becomes empty.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D

Friend Class cEllipse
    ''' <summary>
    ''' Fixed type tag exposed through the read-only ClassName property; nothing in the class
    ''' changes it.
    ''' </summary>
    Private m_ClassName As String = "cEllipse"
    Private m_pX1 As Single
    Private m_pY1 As Single
    Private m_pX2 As Single
    Private m_pY2 As Single
    ''' <summary>
    ''' Kept separately from m_pX2; nothing in this class derives either one from the other.
    ''' </summary>
    Private m_tX2 As Single
    ''' <summary>
    ''' These four values are stored independently of the corner fields, and no member here
    ''' recomputes one set from the other, so callers must update both.
    ''' </summary>
    Private m_pL As Single
    Private m_pT As Single
    Private m_pW As Single
    Private m_pH As Single
    ''' <summary>
    ''' Colors and line weight are stored as indexes, not as actual values; 39, 16 and 3 are simply
    ''' the starting values of a new instance.
    ''' </summary>
    Private m_BackColorIndex As Integer = 39
    Private m_LineColorIndex As Integer = 16
    Private m_LineWeightIndex As Integer = 3
    ''' <summary>
    ''' Initialised once from mObjectCommon.InitPenStyle when the instance is created.
    ''' </summary>
    Private m_PenStyle As mObjectCommon.cPenStyle = mObjectCommon.InitPenStyle
    Private m_FlagAlphaBlend As Boolean = False
    Private m_FlagTextBoxShow As Boolean = False
    Private m_strText As String = String.Empty
    ''' <summary>
    ''' Despite its name, the font is held as an integer index, not as a font name string.
    ''' </summary>
    Private m_FontName As Integer = 2
    Private m_FontBold As Boolean = False
    Private m_FontSize As Integer = 11
    Private m_FontColorIndex As Integer = 16
    Private m_AlignH As mObjectCommon.nAlignH = mObjectCommon.nAlignH.mm_Center      '0：左詰め, 1：中央, 2：右詰め（初期はセンタリング）
    Private m_AlignV As mObjectCommon.nAlignV = mObjectCommon.nAlignV.mm_vCenter     '0：上詰め, 1：中央, 2：下詰め（初期は中心）
    Private m_ULine As Boolean = False                  'アンダーライン
    Private m_AutoSize As Boolean = False               '自動リターン
    Private m_Orientation As mYokoTextBoxObject.EnumOrientation = mYokoTextBoxObject.EnumOrientation.mm_Horizontal
    Private m_FlagGrouped As Boolean = False
    ''' <summary>
    ''' The array stays Nothing until the first group number is added, and it is erased again when
    ''' the list empties, so reads are only valid while m_MaxIndex &gt;= 0.
    ''' </summary>
    Private m_GroupObjNum() As Integer
    ''' <summary>
    ''' Upper bound used by every loop over m_GroupObjNum; at -1 those loops run zero times and
    ''' never touch the Nothing array.
    ''' </summary>
    Private m_MaxIndex As Integer = -1
    Private m_FlagBKBoard As Boolean = False
    Private m_Zorder As Integer
    Private m_rotation As Single = 0
    ''' <summary>
    ''' Only stored here; nothing in this class enforces equal width and height.
    ''' </summary>
    Private m_FlagSameWidthAndHeight As Boolean = False
    ''' <summary>
    ''' Default of 60; the setter accepts any value without a range check.
    ''' </summary>
    Private m_AlphaBlendPercent As Single = 60.0F

    Public ReadOnly Property ClassName() As String
        Get
            ClassName = m_ClassName
        End Get
    End Property

    Public Property FlagSameWidthAndheight() As Boolean
        Get
            FlagSameWidthAndheight = m_FlagSameWidthAndHeight
        End Get
        Set(ByVal Value As Boolean)
            m_FlagSameWidthAndHeight = Value
        End Set
    End Property

    Public Property FlagAlphaBlend() As Boolean
        Get
            FlagAlphaBlend = m_FlagAlphaBlend
        End Get
        Set(ByVal Value As Boolean)
            m_FlagAlphaBlend = Value
        End Set
    End Property

    Public Property AlphaBlendPercent() As Single
        Get
            AlphaBlendPercent = m_AlphaBlendPercent
        End Get
        Set(ByVal Value As Single)
            m_AlphaBlendPercent = Value
        End Set
    End Property
    Public Property FlagBKBoard() As Boolean
        Get
            FlagBKBoard = m_FlagBKBoard
        End Get
        Set(ByVal Value As Boolean)
            m_FlagBKBoard = Value
        End Set
    End Property


    Public Property PX1() As Single
        Get
            PX1 = m_pX1
        End Get
        Set(ByVal Value As Single)
            m_pX1 = Value
        End Set
    End Property

    Public Property PY1() As Single
        Get
            PY1 = m_pY1
        End Get
        Set(ByVal Value As Single)
            m_pY1 = Value
        End Set
    End Property

    Public Property PX2() As Single
        Get
            PX2 = m_pX2
        End Get
        Set(ByVal Value As Single)
            m_pX2 = Value
        End Set
    End Property

    Public Property TX2() As Single
        Get
            TX2 = m_tX2
        End Get
        Set(ByVal Value As Single)
            m_tX2 = Value
        End Set
    End Property

    Public Property PY2() As Single
        Get
            PY2 = m_pY2
        End Get
        Set(ByVal Value As Single)
            m_pY2 = Value
        End Set
    End Property

    Public Property PL() As Single
        Get
            PL = m_pL
        End Get
        Set(ByVal Value As Single)
            m_pL = Value
        End Set
    End Property

    Public Property pt() As Single
        Get
            pt = m_pT
        End Get
        Set(ByVal Value As Single)
            m_pT = Value
        End Set
    End Property

    Public Property pW() As Single
        Get
            pW = m_pW
        End Get
        Set(ByVal Value As Single)
            m_pW = Value
        End Set
    End Property

    Public Property pH() As Single
        Get
            pH = m_pH
        End Get
        Set(ByVal Value As Single)
            m_pH = Value
        End Set
    End Property

    Public Property BackColorIndex() As Integer
        Get
            BackColorIndex = m_BackColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_BackColorIndex = Value
        End Set
    End Property

    Public Property LineWeightIndex() As Integer
        Get
            LineWeightIndex = m_LineWeightIndex
        End Get
        Set(ByVal Value As Integer)
            m_LineWeightIndex = Value
        End Set
    End Property

    Public Property PenStyle() As mObjectCommon.cPenStyle
        Get
            PenStyle = m_PenStyle
        End Get
        Set(ByVal value As mObjectCommon.cPenStyle)
            m_PenStyle = value
        End Set
    End Property


    Public Property LineColorIndex() As Integer
        Get
            LineColorIndex = m_LineColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_LineColorIndex = Value
        End Set
    End Property

    Public Property FlagTextBoxShow() As Boolean
        Get
            FlagTextBoxShow = m_FlagTextBoxShow
        End Get
        Set(ByVal Value As Boolean)
            m_FlagTextBoxShow = Value
        End Set
    End Property

    Public Property RectFontName() As Integer
        Get
            RectFontName = m_FontName
        End Get
        Set(ByVal Value As Integer)
            m_FontName = Value
        End Set
    End Property

    Public Property RectFontBold() As Boolean
        Get
            RectFontBold = m_FontBold
        End Get
        Set(ByVal Value As Boolean)
            m_FontBold = Value
        End Set
    End Property

    Public Property RectFontSize() As Integer
        Get
            RectFontSize = m_FontSize
        End Get
        Set(ByVal Value As Integer)
            m_FontSize = Value
        End Set
    End Property

    Public Property RectFontColorIndex() As Integer
        Get
            RectFontColorIndex = m_FontColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_FontColorIndex = Value
        End Set
    End Property

    Public Property RectAlignH() As mObjectCommon.nAlignH
        Get
            RectAlignH = m_AlignH
        End Get
        Set(ByVal Value As mObjectCommon.nAlignH)
            m_AlignH = Value
        End Set
    End Property

    Public Property RectAlignV() As mObjectCommon.nAlignV
        Get
            RectAlignV = m_AlignV
        End Get
        Set(ByVal Value As mObjectCommon.nAlignV)
            m_AlignV = Value
        End Set
    End Property

    Public Property RectULine() As Boolean
        Get
            RectULine = m_ULine
        End Get
        Set(ByVal Value As Boolean)
            m_ULine = Value
        End Set
    End Property

    Public Property strText() As String
        Get
            strText = m_strText
        End Get
        Set(ByVal Value As String)
            m_strText = Value
        End Set
    End Property

    Public Property AutoSize() As Boolean
        Get
            AutoSize = m_AutoSize
        End Get
        Set(ByVal Value As Boolean)
            m_AutoSize = Value
        End Set
    End Property

    Public Property Orientation() As mYokoTextBoxObject.EnumOrientation
        Get
            Orientation = m_Orientation
        End Get
        Set(ByVal Value As mYokoTextBoxObject.EnumOrientation)
            m_Orientation = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this directly does not touch the group list, so the flag and MaxIndex can disagree
    ''' unless callers keep them in step.
    ''' </summary>
    Public Property FlagGrouped() As Boolean
        Get
            FlagGrouped = m_FlagGrouped
        End Get
        Set(ByVal Value As Boolean)
            m_FlagGrouped = Value
        End Set
    End Property

    ''' <summary>
    ''' The number of stored groups is MaxIndex + 1, and -1 means there are none.
    ''' </summary>
    Public ReadOnly Property MaxIndex() As Integer
        Get
            MaxIndex = m_MaxIndex
        End Get
    End Property

    ''' <summary>
    ''' Linear scan used by the setter to reject duplicates; with an empty list it returns False at
    ''' once.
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

    ''' <summary>
    ''' The getter returns the most recently added group number. It returns 0 when the list is
    ''' empty, which works as "no group" because the setter never stores values below 1.
    ''' </summary>
    Public Property GroupObjNum() As Integer
        Get
            If m_MaxIndex >= 0 Then
                GroupObjNum = m_GroupObjNum(m_MaxIndex)
            Else
                GroupObjNum = 0
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Zero, negative and already-present values are silently ignored. For example, with
            ' {3,5}, setting 5 changes nothing, while setting 7 raises m_MaxIndex from 1 to 2 and
            ' gives {3,5,7}. ReDim Preserve keeps the earlier entries and also builds the first
            ' one-element array when the list was Nothing.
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

    ''' <summary>
    ''' Removes only the most recently added number, so the list behaves as a stack: {3,5,7} becomes
    ''' {3,5}. When one entry or none remains, the list is erased instead, m_MaxIndex returns to -1
    ''' and FlagGrouped is cleared.
    ''' </summary>
    Public Sub DeleteGroupObjNum()
        If m_MaxIndex >= 1 Then
            m_MaxIndex = m_MaxIndex - 1
            ReDim Preserve m_GroupObjNum(m_MaxIndex)
        Else
            Erase m_GroupObjNum
            m_MaxIndex = -1
            m_FlagGrouped = False
        End If
    End Sub

    ''' <summary>
    ''' Empties the whole list in one step and leaves the same state as a new instance.
    ''' </summary>
    Public Sub AllDeleteGroupObjNum()
        Erase m_GroupObjNum
        m_MaxIndex = -1
        m_FlagGrouped = False
    End Sub

    ''' <summary>
    ''' There is no bounds check, so Index must lie in 0..MaxIndex; calling this on an empty list
    ''' reads the Nothing array.
    ''' </summary>
    Public Function GetGroupObjNum(ByVal Index As Integer) As Integer
        GetGroupObjNum = m_GroupObjNum(Index)
    End Function

    ''' <summary>
    ''' Each matching entry is replaced in place, keeping its position, so the last-added order used
    ''' by GroupObjNum and DeleteGroupObjNum is kept. If no entry matches, the list is left
    ''' unchanged.
    ''' </summary>
    Public Sub ExchangeGroupObjNum(ByVal OldGroupObjNum As Integer, ByVal NewGroupObjNum As Integer)
        Dim i As Integer
        For i = 0 To m_MaxIndex
            If m_GroupObjNum(i) = OldGroupObjNum Then
                m_GroupObjNum(i) = NewGroupObjNum
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stored exactly as given, with no wrapping or range check.
    ''' </summary>
    Public Property rotation() As Single
        Get
            rotation = m_rotation
        End Get
        Set(ByVal Value As Single)
            m_rotation = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored only; nothing in this class compares or renumbers z-order values.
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
