''' <summary>
''' Stores the settings of one cBKBoard object with no logic beyond storage and array growth. The
''' object holds a style name, seven-slot arrays of row design names, item list strings and row
''' contents, three settings records (style, item font, content font), a free-text section with its
''' own font and alignment fields, and a growable list of member objects. Most scalar properties
''' read and write a single field inside one of the three records, so assigning BKBoardStyle as a
''' whole replaces every value that the per-field style properties expose. The member list is filled
''' index by index through MemberClass and MemberObjNum and emptied by DeleteMember.
''' </summary>
Friend Class cBKBoard
    '---------------------------------------------------------------- ’
    '   変数定義
    '---------------------------------------------------------------- ’
    Private m_ClassName As String = "cBKBoard"              'ｸﾗｽ名称
    Private m_StyleName As String                           '項目親機能定義名称
    ''' <summary>
    ''' Each of the seven-slot arrays has indices 0 to 6. The indexed properties pass Index straight
    ''' through, so an index outside that range throws IndexOutOfRangeException; the index is never
    ''' clamped and the array never grows.
    ''' </summary>
    Private m_RowDesign(0 To 6) As String                   '行機能定義名称
    ''' <summary>
    ''' Item list strings for the first item column, one per row slot, reached only through
    ''' RowItem1ListString.
    ''' </summary>
    Private m_RowItem1ListString(0 To 6) As String          '
    ''' <summary>
    ''' Same as above for the second item column, reached through RowItem2ListString.
    ''' </summary>
    Private m_RowItem2ListString(0 To 6) As String          '
    ''' <summary>
    ''' Record behind RatioIndex, WidthIndex, the colour, line weight and shade properties,
    ''' LocationIndex and LocationOffset. Each of those properties changes one field of this stored
    ''' record in place.
    ''' </summary>
    Private m_BKBoardStyle As mBKBoard.BKBoardStyle         '項目親機能
    ''' <summary>
    ''' Record behind the ItemFont properties, BKItemAlignH and the two Adjust values. The font name
    ''' is kept as an Integer, not as text.
    ''' </summary>
    Private m_RowItemFont As mBKBoard.RowItemFont           '項目フォント設定
    ''' <summary>
    ''' Record behind the ContentFont properties and BKContentAlignH.
    ''' </summary>
    Private m_RowContentsFont As mBKBoard.RowContentFont    '内容フォント設定

    ''' <summary>
    ''' Row contents, seven slots each. They are read and written through RowContents1 and
    ''' RowContents2, whose Index parameter has no declared type.
    ''' </summary>
    Private m_RowContents1(0 To 6) As String                '
    Private m_RowContents2(0 To 6) As String                '
    ''' <summary>
    ''' Unlike item and content fonts, the free section settings are separate fields rather than a
    ''' record, each mapped one-to-one to a FreeSection property.
    ''' </summary>
    Private m_FreeSectionFontName As Integer                '
    Private m_FreeSectionFontBold As Boolean                '
    Private m_FreeSectionFontSizeIndex As Integer           '
    Private m_FreeSectionFontColorIndex As Integer          '
    Private m_FreeSectionAlignH As mObjectCommon.nAlignH    '
    Private m_FreeSectionAlignV As mObjectCommon.nAlignV    '
    Private m_FreeSectionULine As Boolean                   '
    Private m_FreeSectionIndent As Integer                  '
    Private m_FreeSectionText As String                     '
    Private m_WidthIndex As Integer                         '
    ''' <summary>
    ''' Parallel arrays: entry i of each describes the same member. Both start as Nothing and are
    ''' grown separately by their own setters.
    ''' </summary>
    Private m_MemberClass() As mObjectCommon.EnumObjectSelect   '
    Private m_MemberObjNum() As Integer                         '
    ''' <summary>
    ''' Member count. It is set only when the MemberClass setter grows its array and is reset to 0
    ''' by DeleteMember. Growing m_MemberObjNum alone leaves it unchanged.
    ''' </summary>
    Private m_MemberNum As Integer                              '
    '---------------------------------------------------------------- ’
    '   プロパティー定義
    '---------------------------------------------------------------- ’
    '定数定義
    Public ReadOnly Property ClassName() As String
        Get
            Return (m_ClassName)
        End Get
    End Property
    Public Property StyleName() As String
        Get
            Return (m_StyleName)
        End Get
        Set(ByVal Value As String)
            m_StyleName = Value
        End Set
    End Property
    ''' <summary>
    ''' Default indexer, so board(3) reads or writes the row design name in slot 3, and board(7)
    ''' throws. Index has no declared type, so it arrives as Object and is converted when used as
    ''' the subscript.
    ''' </summary>
    Default Public Property RowDesign(ByVal Index) As String
        Get
            Return (m_RowDesign(Index))
        End Get
        Set(ByVal Value As String)
            m_RowDesign(Index) = Value
        End Set
    End Property


    '項目親機能定義
    Public Property BKBoardStyle() As mBKBoard.BKBoardStyle
        Get
            ' Returns the whole style record. The per-field properties below change the stored
            ' record directly, so their changes show up in later reads here.
            Return (m_BKBoardStyle)
        End Get
        Set(ByVal Value As mBKBoard.BKBoardStyle)
            m_BKBoardStyle = Value
        End Set
    End Property
    ''' <summary>
    ''' This and the other style properties store values exactly as given, with no range check, so
    ''' an index is kept even if it is outside whatever table it refers to.
    ''' </summary>
    Public Property RatioIndex() As Integer
        Get
            Return (m_BKBoardStyle.tmRatioIndex)
        End Get
        Set(ByVal Value As Integer)
            m_BKBoardStyle.tmRatioIndex = Value
        End Set
    End Property
    Public Property WidthIndex() As Integer
        Get
            Return (m_BKBoardStyle.tmWidthIndex)
        End Get
        Set(ByVal Value As Integer)
            m_BKBoardStyle.tmWidthIndex = Value
        End Set
    End Property
    Public Property BackColorIndex() As Integer
        Get
            Return (m_BKBoardStyle.tmBackColorIndex)
        End Get
        Set(ByVal Value As Integer)
            m_BKBoardStyle.tmBackColorIndex = Value
        End Set
    End Property
    Public Property LineColorIndex() As Integer
        Get
            Return (m_BKBoardStyle.tmLineColorIndex)
        End Get
        Set(ByVal Value As Integer)
            m_BKBoardStyle.tmLineColorIndex = Value
        End Set
    End Property
    Public Property OuterLineWeightIndex() As Integer
        Get
            Return (m_BKBoardStyle.tmOuterLineWeightIndex)
        End Get
        Set(ByVal Value As Integer)
            m_BKBoardStyle.tmOuterLineWeightIndex = Value
        End Set
    End Property
    Public Property InnerLineWeightIndex() As Integer
        Get
            Return (m_BKBoardStyle.tmInnerLineWeightIndex)
        End Get
        Set(ByVal Value As Integer)
            m_BKBoardStyle.tmInnerLineWeightIndex = Value
        End Set
    End Property
    Public Property AddShade() As Boolean
        Get
            Return (m_BKBoardStyle.tmAddShade)
        End Get
        Set(ByVal Value As Boolean)
            m_BKBoardStyle.tmAddShade = Value
        End Set
    End Property

    Public Property ShadeLocationIndex() As mBKBoard.EnumLocationIndex
        Get
            Return (m_BKBoardStyle.tmShadeLocationIndex)
        End Get
        Set(ByVal Value As mBKBoard.EnumLocationIndex)
            m_BKBoardStyle.tmShadeLocationIndex = Value
        End Set
    End Property
    '項目フォント設定
    Public Property ItemFontName() As Integer
        Get
            ' The item font properties all forward to m_RowItemFont. Font, size and colour are
            ' Integer indexes, stored unchecked.
            Return (m_RowItemFont.tmFontName)
        End Get
        Set(ByVal Value As Integer)
            m_RowItemFont.tmFontName = Value
        End Set
    End Property
    Public Property ItemFontBold() As Boolean
        Get
            Return (m_RowItemFont.tmFontBold)
        End Get
        Set(ByVal Value As Boolean)
            m_RowItemFont.tmFontBold = Value
        End Set
    End Property
    Public Property ItemFontSizeIndex() As Integer
        Get
            Return (m_RowItemFont.tmFontSizeIndex)
        End Get
        Set(ByVal Value As Integer)
            m_RowItemFont.tmFontSizeIndex = Value
        End Set
    End Property
    Public Property ItemFontColorIndex() As Integer
        Get
            Return (m_RowItemFont.tmFontColorIndex)
        End Get
        Set(ByVal Value As Integer)
            m_RowItemFont.tmFontColorIndex = Value
        End Set
    End Property
    ''' <summary>
    ''' Item alignment uses the mBKBoard.BKAlignH enumeration, while content and free section
    ''' alignment use mObjectCommon.nAlignH, so the two take values from different sets.
    ''' </summary>
    Public Property BKItemAlignH() As mBKBoard.BKAlignH
        Get
            Return (m_RowItemFont.tmBKItemAlignH)
        End Get
        Set(ByVal Value As mBKBoard.BKAlignH)
            m_RowItemFont.tmBKItemAlignH = Value
        End Set
    End Property
    ''' <summary>
    ''' Item1Adjust and Item2Adjust live in the item font record, so replacing that record's values
    ''' elsewhere would also replace these.
    ''' </summary>
    Public Property Item1Adjust() As Integer
        Get
            Return (m_RowItemFont.tmItem1Adjust)
        End Get
        Set(ByVal Value As Integer)
            m_RowItemFont.tmItem1Adjust = Value
        End Set
    End Property
    Public Property Item2Adjust() As Integer
        Get
            Return (m_RowItemFont.tmItem2Adjust)
        End Get
        Set(ByVal Value As Integer)
            m_RowItemFont.tmItem2Adjust = Value
        End Set
    End Property
    '内容フォント設定
    Public Property ContentFontName() As Integer
        Get
            Return (m_RowContentsFont.tmFontName)
        End Get
        Set(ByVal Value As Integer)
            m_RowContentsFont.tmFontName = Value
        End Set
    End Property
    Public Property ContentFontBold() As Boolean
        Get
            Return (m_RowContentsFont.tmFontBold)
        End Get
        Set(ByVal Value As Boolean)
            m_RowContentsFont.tmFontBold = Value
        End Set
    End Property
    Public Property ContentFontSizeIndex() As Integer
        Get
            Return (m_RowContentsFont.tmFontSizeIndex)
        End Get
        Set(ByVal Value As Integer)
            m_RowContentsFont.tmFontSizeIndex = Value
        End Set
    End Property
    Public Property ContentFontColorIndex() As Integer
        Get
            Return (m_RowContentsFont.tmFontColorIndex)
        End Get
        Set(ByVal Value As Integer)
            m_RowContentsFont.tmFontColorIndex = Value
        End Set
    End Property
    Public Property BKContentAlignH() As mObjectCommon.nAlignH
        Get
            Return (m_RowContentsFont.tmBKContentAlignH)
        End Get
        Set(ByVal Value As mObjectCommon.nAlignH)
            m_RowContentsFont.tmBKContentAlignH = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike RowContents1 and RowDesign, this index is typed Integer, so a non-integer argument is
    ''' converted before the lookup.
    ''' </summary>
    Public Property RowItem1ListString(ByVal Index As Integer) As String
        Get
            Return (m_RowItem1ListString(Index))
        End Get
        Set(ByVal Value As String)
            m_RowItem1ListString(Index) = Value
        End Set
    End Property
    Public Property RowItem2ListString(ByVal Index As Integer) As String
        Get
            Return (m_RowItem2ListString(Index))
        End Get
        Set(ByVal Value As String)
            m_RowItem2ListString(Index) = Value
        End Set
    End Property
    ''' <summary>
    ''' Untyped Index, converted from Object when used as the subscript; slots 0 to 6 are valid.
    ''' </summary>
    Public Property RowContents1(ByVal Index) As String
        Get
            Return (m_RowContents1(Index))
        End Get
        Set(ByVal Value As String)
            m_RowContents1(Index) = Value
        End Set
    End Property
    Public Property RowContents2(ByVal Index) As String
        Get
            Return (m_RowContents2(Index))
        End Get
        Set(ByVal Value As String)
            m_RowContents2(Index) = Value
        End Set
    End Property
    ''' <summary>
    ''' The free section properties from here down to FreeSectionText are plain stores with no
    ''' validation.
    ''' </summary>
    Public Property FreeSectionFontName() As Integer
        Get
            Return (m_FreeSectionFontName)
        End Get
        Set(ByVal Value As Integer)
            m_FreeSectionFontName = Value
        End Set
    End Property
    Public Property FreeSectionFontBold() As Boolean
        Get
            Return (m_FreeSectionFontBold)
        End Get
        Set(ByVal Value As Boolean)
            m_FreeSectionFontBold = Value
        End Set
    End Property
    Public Property FreeSectionFontSizeIndex() As Integer
        Get
            Return (m_FreeSectionFontSizeIndex)
        End Get
        Set(ByVal Value As Integer)
            m_FreeSectionFontSizeIndex = Value
        End Set
    End Property
    Public Property FreeSectionFontColorIndex() As Integer
        Get
            Return (m_FreeSectionFontColorIndex)
        End Get
        Set(ByVal Value As Integer)
            m_FreeSectionFontColorIndex = Value
        End Set
    End Property
    Public Property FreeSectionIndent() As Integer
        Get
            Return (m_FreeSectionIndent)
        End Get
        Set(ByVal Value As Integer)
            m_FreeSectionIndent = Value
        End Set
    End Property
    Public Property FreeSectionAlignH() As mObjectCommon.nAlignH
        Get
            Return (m_FreeSectionAlignH)
        End Get
        Set(ByVal Value As mObjectCommon.nAlignH)
            m_FreeSectionAlignH = Value
        End Set
    End Property
    Public Property FreeSectionAlignV() As mObjectCommon.nAlignV
        Get
            Return (m_FreeSectionAlignV)
        End Get
        Set(ByVal Value As mObjectCommon.nAlignV)
            m_FreeSectionAlignV = Value
        End Set
    End Property
    Public Property FreeSectionULine() As Boolean
        Get
            Return (m_FreeSectionULine)
        End Get
        Set(ByVal Value As Boolean)
            m_FreeSectionULine = Value
        End Set
    End Property
    Public Property FreeSectionText() As String
        Get
            Return (m_FreeSectionText)
        End Get
        Set(ByVal Value As String)
            m_FreeSectionText = Value
        End Set
    End Property

    '２００８／１２／２６　位置および位置調整を追加

    Public Property LocationIndex() As mBKBoard.EnumLocationIndex
        Get
            ' LocationIndex shares the location enumeration with ShadeLocationIndex but is a
            ' separate field of the style record.
            Return (m_BKBoardStyle.tmLocationIndex)
        End Get
        Set(ByVal Value As mBKBoard.EnumLocationIndex)
            m_BKBoardStyle.tmLocationIndex = Value
        End Set
    End Property
    ''' <summary>
    ''' LocationOffset is stored in the style record next to LocationIndex and is kept as an Integer
    ''' without bounds.
    ''' </summary>
    Public Property LocationOffset() As Integer
        Get
            Return (m_BKBoardStyle.tmLocationOffset)
        End Get
        Set(ByVal Value As Integer)
            m_BKBoardStyle.tmLocationOffset = Value
        End Set
    End Property
    Public Property MemberClass(ByVal Index As Integer) As mObjectCommon.EnumObjectSelect
        Get
            ' Reading needs the array to exist and Index to be within it. Before any MemberClass
            ' set, or after DeleteMember, the array is Nothing and the read throws.
            Return (m_MemberClass(Index))
        End Get
        Set(ByVal Value As mObjectCommon.EnumObjectSelect)
            ' The array grows only when Index is past the upper bound reported by
            ' cDrawPicture.GetUbound. ReDim Preserve keeps the old entries and fills new slots
            ' with defaults. E.g. with bound 2, setting index 5 gives slots 0 to 5, leaves 3 and 4
            ' at default, and sets the count to 6.
            If cDrawPicture.GetUbound(m_MemberClass, 0) < Index Then
                ReDim Preserve m_MemberClass(Index)
                ' The count follows the highest index that caused growth. Writing an index already
                ' inside the array leaves the count as it is.
                m_MemberNum = Index + 1
            End If
            m_MemberClass(Index) = Value
        End Set
    End Property
    Public Property MemberObjNum(ByVal Index As Integer) As Integer
        Get
            Return (m_MemberObjNum(Index))
        End Get
        Set(ByVal Value As Integer)
            ' This array grows independently of m_MemberClass and never updates m_MemberNum, so it
            ' can end up longer or shorter than the class array.
            If cDrawPicture.GetUbound(m_MemberObjNum, 0) < Index Then
                ReDim Preserve m_MemberObjNum(Index)
            End If
            m_MemberObjNum(Index) = Value
        End Set
    End Property
    ''' <summary>
    ''' The count is declared as String, so the Integer is returned as text, e.g. 6 comes back as
    ''' "6". Numeric comparisons need a conversion back.
    ''' </summary>
    Public ReadOnly Property MemberNum() As String
        Get
            Return (m_MemberNum)
        End Get
    End Property
    Public Sub DeleteMember()
        ' Erase sets both arrays to Nothing, so a MemberClass or MemberObjNum read throws until a
        ' setter recreates the array.
        Erase m_MemberClass
        Erase m_MemberObjNum
        m_MemberNum = 0
    End Sub
End Class
