' Holds the settings of one text box drawing object: its position and size, its text, font,
' alignment, frame line style, background colour, orientation, and draw options such as
' translucency, outlined text and Z order. Almost every member is a plain get/set pair over a
' private field, and the constructor sets the starting values. The only real logic is the group
' number list. GroupObjNum's setter appends positive numbers that are not already in
' m_GroupObjNum. m_MaxIndex tracks the last filled slot and is -1 when the list is empty.
' DeleteGroupObjNum and AllDeleteGroupObjNum shrink or clear the list, and clearing it also lowers
' m_FlagGrouped.
Option Strict Off
Option Explicit On
Friend Class cTextBox
	
	''' <summary>
	''' Set to "cTextBox" in the constructor and exposed only through the read-only ClassName, so it
	''' never changes after construction.
	''' </summary>
	Private m_ClassName As String
	Private m_PicInfo As Boolean
	Private m_pL As Single
	Private m_pT As Single
	Private m_pW As Single
	Private m_pH As Single
	Private m_BackColorIndex As Integer
	
	'罫線属性
	Private m_strText As String
	Private m_FontName As Integer
	Private m_FontBold As Boolean
	Private m_FontSize As Integer
	Private m_FontColorIndex As Integer
	Private m_AlignH As mObjectCommon.nAlignH
	Private m_AlignV As mObjectCommon.nAlignV
	Private m_ULine As Boolean
	Private m_LineColorIndex As Integer
	Private m_LineWeightIndex As Integer
	Private m_PenStyle As mObjectCommon.cPenStyle
	Private m_AutoSize As Boolean
	Private m_Orientation As mYokoTextBoxObject.EnumOrientation

    'グループ化対応
	Private m_FlagGrouped As Boolean
    ''' <summary>
    ''' Group numbers in the order they were added, kept unique by the GroupObjNum setter. The array
    ''' is unallocated (erased) whenever m_MaxIndex is -1.
    ''' </summary>
    Private m_GroupObjNum() As Integer
    ''' <summary>
    ''' Index of the last element of m_GroupObjNum, or -1 for an empty list. Every loop over the
    ''' array runs 0 To m_MaxIndex, so the array and this value must always change together.
    ''' </summary>
    Private m_MaxIndex As Integer

    'デジタルMAP類似図機能追加(2011/11/18)
    Private m_FlagBKBoard As Boolean
    Private m_Zorder As Integer 'Zオーダー(小さい方が前面)
    Private m_FlagAlphaBlend As Boolean '半透明合成
    Private m_AlphaBlendPercent As Single
    'デジタルMAP類似図機能追加(2012/01/13)
    Private m_FlagBordered As Boolean   '文字の縁取り(デジタルMAPと同じ表現)
    Private m_FontBorderColorIndex As Integer
    Private m_BorderWeight As Single
    Private m_SATUEIBIArrangeIndex As cAlbumObjectDraw.SATUEIBIArrange

    ''' <summary>
    ''' Fills in the defaults for a new text box, for example font size 11, line weight index 3, 60
    ''' percent translucency and border weight 1. m_strText, m_Zorder and the four position and size
    ''' fields are not set here, so they keep their type defaults of Nothing and 0.
    ''' </summary>
    Public Sub New()
        m_ClassName = "cTextBox"
        m_PicInfo = False
        m_BackColorIndex = 39
        m_FontName = 2
        m_FontBold = False
        m_FontSize = 11
        m_FontColorIndex = 16
        m_AlignH = mObjectCommon.nAlignH.mm_Center
        m_AlignV = mObjectCommon.nAlignV.mm_vCenter
        m_ULine = False
        m_PenStyle = mObjectCommon.InitPenStyle
        m_LineColorIndex = 16
        m_LineWeightIndex = 3
        m_AutoSize = False
        m_Orientation = mYokoTextBoxObject.EnumOrientation.mm_Horizontal
        m_FlagGrouped = False
        m_MaxIndex = -1
        m_FlagBKBoard = False
        m_FlagAlphaBlend = False
        m_AlphaBlendPercent = 60
        m_FlagBordered = False
        m_FontBorderColorIndex = 0
        m_BorderWeight = 1
        m_SATUEIBIArrangeIndex = cAlbumObjectDraw.SATUEIBIArrange.MM_LeftDown
    End Sub

    Public Property SATUEIBIArrangeIndex() As cAlbumObjectDraw.SATUEIBIArrange
        Get
            SATUEIBIArrangeIndex = m_SATUEIBIArrangeIndex
        End Get
        Set(ByVal Value As cAlbumObjectDraw.SATUEIBIArrange)
            m_SATUEIBIArrangeIndex = Value
        End Set
    End Property

    Public Property FlagBordered() As Boolean
        Get
            FlagBordered = m_FlagBordered
        End Get
        Set(ByVal Value As Boolean)
            m_FlagBordered = Value
        End Set
    End Property

    Public Property BorderWeight() As Single
        Get
            BorderWeight = m_BorderWeight
        End Get
        Set(ByVal Value As Single)
            m_BorderWeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Wraps m_FontBorderColorIndex under a different name; its default is 0.
    ''' </summary>
    Public Property RectFontBorderColorIndex() As Integer
        Get
            RectFontBorderColorIndex = m_FontBorderColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_FontBorderColorIndex = Value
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

	
	Public ReadOnly Property ClassName() As String
		Get
			ClassName = m_ClassName
		End Get
	End Property
	
	Public Property PicInfo() As Boolean
		Get
			PicInfo = m_PicInfo
		End Get
		Set(ByVal Value As Boolean)
			m_PicInfo = Value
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
	
	Public Property PL() As Single
		Get
			PL = m_pL
		End Get
		Set(ByVal Value As Single)
			m_pL = Value
		End Set
	End Property
	
	''' <summary>
	''' Lower-case name, but it reads and writes m_pT, the top coordinate paired with PL, pW and pH.
	''' </summary>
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
	
	Public Property LineColorIndex() As Integer
		Get
			LineColorIndex = m_LineColorIndex
		End Get
		Set(ByVal Value As Integer)
			m_LineColorIndex = Value
		End Set
	End Property
	
	Public Property PenStyle() As mObjectCommon.cPenStyle
		Get
			PenStyle = m_PenStyle
		End Get
		Set(ByVal Value As mObjectCommon.cPenStyle)
			m_PenStyle = Value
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
	
	Public Property FlagGrouped() As Boolean
		Get
			FlagGrouped = m_FlagGrouped
		End Get
		Set(ByVal Value As Boolean)
			m_FlagGrouped = Value
		End Set
    End Property

    ''' <summary>
    ''' The number of stored group numbers is MaxIndex + 1, so -1 means the object belongs to no
    ''' group.
    ''' </summary>
    Public ReadOnly Property MaxIndex() As Integer
        Get
            MaxIndex = m_MaxIndex
        End Get
    End Property

	''' <summary>
	''' Linear search of the group list. When m_MaxIndex is -1 the loop body never runs, so the
	''' unallocated array is not touched and the result is False.
	''' </summary>
	Private Function Contain(ByVal Value As Integer) As Boolean
		Dim i As Integer
		
		For i = 0 To m_MaxIndex
			If Value = m_GroupObjNum(i) Then
				Contain = True
				Exit Function
			End If
		Next i
		Contain = False
	End Function
	
    ''' <summary>
    ''' Get returns the most recently added group number, or 0 when the list is empty. 0 cannot be a
    ''' stored value because the setter ignores anything below 1.
    ''' </summary>
    Public Property GroupObjNum() As Integer
        Get
            If (m_MaxIndex >= 0) Then
                GroupObjNum = m_GroupObjNum(m_MaxIndex)
            Else
                GroupObjNum = 0
            End If
        End Get
        Set(ByVal Value As Integer)

            ' Only new positive values are appended. For example, with {3,5} and MaxIndex 1,
            ' setting 7 gives {3,5,7} and MaxIndex 2; setting 5 or 0 afterwards leaves the list
            ' unchanged.
            If Value >= 1 Then
                If Not Contain(Value) Then
                    m_MaxIndex = m_MaxIndex + 1
                    ' ReDim Preserve grows the array by one slot and keeps the earlier entries.
                    ' After an Erase, this creates a fresh one-element array.
                    ReDim Preserve m_GroupObjNum(m_MaxIndex)
                    m_GroupObjNum(m_MaxIndex) = Value
                    m_FlagGrouped = True
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Removes only the last group number, the one the GroupObjNum getter returns, so the list
    ''' behaves like a stack. For example, {3,5,7} becomes {3,5}. When one entry or none remains,
    ''' the array is erased and the grouped flag is cleared instead.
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
    ''' Empties the whole list in one step and leaves the same state as a newly constructed object:
    ''' no array, index -1, not grouped.
    ''' </summary>
    Public Sub AllDeleteGroupObjNum()
        Erase m_GroupObjNum
        m_MaxIndex = -1
        m_FlagGrouped = False
    End Sub
    ''' <summary>
    ''' Does no bounds check. Index must be from 0 to MaxIndex, otherwise the array access raises an
    ''' error; on an empty list any index raises.
    ''' </summary>
    Public Function GetGroupObjNum(ByVal Index As Integer) As Integer
        GetGroupObjNum = m_GroupObjNum(Index)
    End Function
    ''' <summary>
    ''' Replaces every entry equal to OldGroupObjNum in place, so the order and count of the list
    ''' stay the same. With an empty list the loop does not run.
    ''' </summary>
    Public Sub ExchangeGroupObjNum(ByVal OldGroupObjNum As Integer, ByVal NewGroupObjNum As Integer)
        Dim i As Integer
        For i = 0 To m_MaxIndex
            If m_GroupObjNum(i) = OldGroupObjNum Then
                m_GroupObjNum(i) = NewGroupObjNum
            End If
        Next i
    End Sub

	''' <summary>
	''' The constructor does not assign this, so a new text box starts at Z order 0.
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
