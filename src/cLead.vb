''' <summary>
''' Holds a lead object: start and end points, a rotation angle, widths W1 and W2 with an offset T,
''' line, arrowhead, font and colour settings, the label text and a list of group numbers.
''' GetBoundingRectF and GetTextRectF build their rectangles from three things: the end point, the
''' text's row and column counts from mLeadDraw.GetLeadMaxRowCol, and a character size measured
''' through a device context of frmAlbum. pL and pT pass the bounding rectangle through
''' GetAdjustedRectF, which shifts it when Angle is non-zero, while pW and pH read it directly.
''' Group numbers live in an array whose last valid index is m_MaxIndex; the GroupObjNum setter
''' appends, DeleteGroupObjNum removes the newest, and FlagGrouped follows those calls.
''' </summary>
Friend Class cLead
    Private m_ClassName As String = "cLead"
    Public ReadOnly Property ClassName() As String
        Get
            Return m_ClassName
        End Get
    End Property

    'オブジェクト座標(30μｍ単位)'''''''''
    Private m_pX1 As Single      '始点
    Private m_pY1 As Single

    Private m_pX2 As Single      '終点
    Private m_pY2 As Single

    ''' <summary>
    ''' Compared against Math.PI / 2 in the rectangle methods, so it is read as radians; zero makes
    ''' GetAdjustedRectF return its input unchanged.
    ''' </summary>
    Private m_Angle As Double       '角度の回転量
    '''''''''''''''''''''''''''''''''''''




    '''''''''オブジェクトプロパティ''''''''''''''''''''''''''''''''
    Private m_FlagAlphaBlend As Boolean
    Public Property FlagAlphaBlend() As Boolean
        Get
            Return m_FlagAlphaBlend
        End Get
        Set(ByVal Value As Boolean)
            m_FlagAlphaBlend = Value
        End Set
    End Property

    Private m_AlphaBlendPercent As Single = 60
    Public Property AlphaBlendPercent() As Single
        Get
            Return m_AlphaBlendPercent
        End Get
        Set(ByVal Value As Single)
            m_AlphaBlendPercent = Value
        End Set
    End Property

    Private m_FlagBKBoard As Boolean = False            '黒板かどうか
    Public Property FlagBKBoard() As Boolean
        Get
            Return m_FlagBKBoard
        End Get
        Set(ByVal Value As Boolean)
            m_FlagBKBoard = Value
        End Set
    End Property

    '#####################################
    '   座標       2009.9.16
    '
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

    Public Property Angle() As Double
        Get
            Return m_Angle
        End Get
        Set(ByVal Value As Double)
            m_Angle = Value
        End Set
    End Property
    '
    '#####################################

    'オブジェクトサイズ(30μｍ単位)'''''''''
    Private m_W1 As Single = 2      'リードの肩幅（ミリ単位）
    ''' <summary>
    ''' W1 and W2 both widen the bounding rectangle; in the text rectangle W1 is the gap right of
    ''' the end point in the 0 to π/2 case, and W2 the gap left of it otherwise.
    ''' </summary>
    Private m_W2 As Single = 2      'リードの下部幅（ミリ単位）
    ''' <summary>
    ''' Scaled and converted with CMillToPixelY, it adds to the bounding height and lifts the text
    ''' rectangle's bottom that far above the end point.
    ''' </summary>
    Private m_T As Single = 0       'リードのオフセット値（ミリ単位）
    Public Property W1() As Single
        Get
            Return m_W1
        End Get
        Set(ByVal Value As Single)
            m_W1 = Value
        End Set
    End Property


    Public Property W2() As Single
        Get
            Return m_W2
        End Get
        Set(ByVal Value As Single)
            m_W2 = Value
        End Set
    End Property

    Public Property T() As Single
        Get
            Return m_T
        End Get
        Set(ByVal Value As Single)
            m_T = Value
        End Set
    End Property

    'オブジェクト色(カラーインデックスで格納）
    Private m_BackColorIndex As Integer = -1       '背景色

    '線の太さ(カラーインデックスで格納）
    Private m_LineColorIndex As Integer = 16      '線の色

    'オブジェクト説明文字''''''''''''
    Private m_LineWeightIndex As Integer = 3     '線の太さ
    Private m_PenStyle As cPenStyle = cPenStyle.mm_PS_SOLID '線種

    Private m_AlignH As nAlignH = nAlignH.mm_hLeft       'オブジェクト内の水平配置位置
    Private m_AlignV As nAlignV = nAlignV.mm_vCenter       'オブジェクト内の垂直配置位置
    Private m_ULine As Boolean = False      'アンダーライン
    Private m_AutoSize As Boolean = False     'オートサイズ
    Private m_Orientation As mYokoTextBoxObject.EnumOrientation = mYokoTextBoxObject.EnumOrientation.mm_Horizontal  '文字列方向

    '矢印の頭形状(MyArrowHeadStyleの値で設定)
    Private m_EndArrowHeadStyle As mArrowObject.EnumArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_None
    '矢印頭の大きさ(MyArrowHeadSizeの値で設定)
    Private m_EndArrowHeadSize As mArrowObject.EnumArrowHeadSize = mArrowObject.EnumArrowHeadSize.mm_Small

    '矢印の頭形状(MyArrowHeadStyleの値で設定)
    Private m_BeginArrowHeadStyle As mArrowObject.EnumArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_OpenLine
    '矢印頭の大きさ(MyArrowHeadSizeの値で設定)
    Private m_BeginArrowHeadSize As mArrowObject.EnumArrowHeadSize = mArrowObject.EnumArrowHeadSize.mm_Small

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

    Private m_FontName As Integer = 2      '''フォントの字体(上記の配列数値）
    Private m_FontBold As Boolean = False      '''ボールド
    Private m_FontSize As Integer = 10         '''フォントの大きさ
    Private m_FontColorIndex As Integer = 16   '文字色

    Public Property RectAlignH() As nAlignH
        Get
            Return m_AlignH
        End Get
        Set(ByVal Value As nAlignH)
            m_AlignH = Value
        End Set
    End Property

    Public Property RectAlignV() As nAlignV
        Get
            Return m_AlignV
        End Get
        Set(ByVal Value As nAlignV)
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

    Public Property BackColorIndex() As Integer
        Get
            Return m_BackColorIndex
        End Get
        Set(ByVal Value As Integer)
            m_BackColorIndex = Value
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

    ''' <summary>
    ''' When GetLeadMaxRowCol finds zero rows or zero columns in this text, both rectangle methods
    ''' return RectangleF.Empty.
    ''' </summary>
    Private m_strText As String    'オブジェクト表示文字列
    Public Property strText() As String
        Get
            Return m_strText
        End Get
        Set(ByVal Value As String)
            m_strText = Value
        End Set
    End Property

    ''' <summary>
    ''' When False, Angle is ignored and both rectangles use the 0 to π/2 placement.
    ''' </summary>
    Private m_FlagLineShow As Boolean = True
    '"指示線の表示・非表示を調べる　True:表示 , False非表示

    Public Property FlagLineShow() As Boolean
        Get
            Return m_FlagLineShow
        End Get
        Set(ByVal Value As Boolean)
            m_FlagLineShow = Value
        End Set
    End Property

    '左側の座標X値　（単位：世界座標）
    Public Function pL() As Single
        ' PageScale is 1, so these values are unscaled; each call rebuilds the rectangle and
        ' measures the font again.
        Dim Rect As RectangleF = GetBoundingRectF(PageScale)
        Rect = GetAdjustedRectF(Rect)
        pL = Rect.Left
    End Function

    '上側の座標Y値　（単位：世界座標）
    Public Function pT() As Single
        Dim Rect As RectangleF = GetBoundingRectF(PageScale)
        Rect = GetAdjustedRectF(Rect)
        pT = Rect.Top
    End Function

    '幅　（単位：世界座標）
    Public Function pW() As Single
        ' Skips GetAdjustedRectF, which only moves the rectangle, so the width equals the adjusted
        ' one anyway.
        Dim Rect As RectangleF = GetBoundingRectF(PageScale)

        pW = Rect.Width
    End Function

    '高さ　（単位：世界座標）
    Public Function pH() As Single
        Dim Rect As RectangleF = GetBoundingRectF(PageScale)
        pH = Rect.Height
    End Function

    ''' <summary>
    ''' Moves the rectangle without resizing it when Angle is non-zero: it records the input's
    ''' midpoint, calls mArrowObject.RotateXY with the width, height, angle and the right and bottom
    ''' edges, then shifts Left and Top by the difference between x1 + x2 / 2, y1 + y2 / 2 and that
    ''' midpoint.
    ''' </summary>
    Private Function GetAdjustedRectF(ByVal rectF As System.Drawing.RectangleF) As RectangleF
        If m_Angle <> 0.0 Then      '角度が0ではない

            Dim fAngle As Single = CSng(m_Angle)

            Dim center1X As Single, center1Y As Single
            Dim center2X As Single, center2Y As Single

            Dim width As Single
            Dim height As Single

            Dim x1 As Single = rectF.Left
            Dim y1 As Single = rectF.Top
            Dim x2 As Single = rectF.Right
            Dim y2 As Single = rectF.Bottom

            center1X = (x1 + x2) / 2
            center1Y = (y1 + y2) / 2

            width = x2 - x1
            height = y2 - y1

            '回転後の領域作成
            mArrowObject.RotateXY(width, height, fAngle, x2, y2)

            ' Example: Left 10, Width 40 gives a midpoint of 30; if x2 is still 50 after RotateXY,
            ' this value is 10 + 25 = 35, so the rectangle moves 5 to the right.
            center2X = x1 + x2 / 2
            center2Y = y1 + y2 / 2

            Dim left As Single = center2X - center1X
            Dim top As Single = center2Y - center1Y

            rectF = New RectangleF(rectF.Left + left, rectF.Top + top, rectF.Width, rectF.Height)
        End If
        Return rectF
    End Function

    ''' <summary>
    ''' Example at scale 1 with 2 rows, 6 columns, a measured size of 20 by 24, W1 = W2 = 2, T = 0
    ''' and conversion factor k: width = 6 * 20 / 2 + 4k = 60 + 4k, height = 2 * 24 = 48, and the
    ''' bottom edge lands exactly on PY2.
    ''' </summary>
    Public Function GetBoundingRectF(ByVal tmpPageScale As Single) As System.Drawing.RectangleF

        Dim i_FontWeight As Integer = -1

        Dim iMaxRow As Integer
        Dim iMaxCol As Integer

        mLeadDraw.GetLeadMaxRowCol(m_strText, iMaxRow, iMaxCol)


        If iMaxRow = 0 Or iMaxCol = 0 Then
            Return RectangleF.Empty
        End If

        If m_FontBold Then
            i_FontWeight = 700
        Else
            i_FontWeight = 400
        End If

        ' The form's Graphics only lends a device context for measuring; it is released and
        ' disposed right after GetCharacterSize, before any rectangle arithmetic.
        Dim pGr As Graphics = frmAlbum.CreateGraphics        'Graphicオブジェクトを作成 
        Dim pDevice As Integer = pGr.GetHdc.ToInt32    'デバイスコンテキストの取得
        Dim rectF As RectangleF

        Dim fSize As Single
        Dim Size As Size
        Dim fHeight As Single
        Dim fWidth As Single

        Dim fX2 As Single
        Dim fY2 As Single

        fSize = m_FontSize * tmpPageScale
        ' Example: font size 10 at scale 0.1 gives 1, which is raised to 2, so GetCharacterSize
        ' never receives a size below 2.
        If fSize < CSng(2) Then fSize = 2.0

        ' Below, Size.Width is halved per column while Size.Height counts in full per row.
        Size = mLeadDraw.GetCharacterSize(pDevice, CInt(fSize), mFontName.GetFontNameArray(m_FontName), m_FontBold)

        pGr.ReleaseHdc(New System.IntPtr(pDevice))
        pGr.Dispose()

        fX2 = m_pX2 * tmpPageScale
        fY2 = m_pY2 * tmpPageScale

        fWidth = m_W1 * tmpPageScale
        fHeight = m_W2 * tmpPageScale

        Dim fOffset As Single
        fOffset = m_T * tmpPageScale        'オフセットは常に考慮する（XYで変えるため）

        '左下隅の座標
        If m_FlagLineShow Then
            ' Above π/2 the rectangle is mirrored to the left, so PX2 becomes its right edge
            ' instead of its left; the vertical placement is the same in every branch.
            If m_Angle <= System.Math.PI / 2 Then '０～９０度
                rectF = New RectangleF(fX2, fY2 - (iMaxRow * Size.Height + fOffset * cPublicVar.CMillToPixelY), iMaxCol * Size.Width / 2.0 + fWidth * cPublicVar.CMillToPixelX + fHeight * cPublicVar.CMillToPixelX, iMaxRow * Size.Height + fOffset * cPublicVar.CMillToPixelY)
            Else
                rectF = New RectangleF(fX2 - (iMaxCol * Size.Width / 2.0 + fWidth * cPublicVar.CMillToPixelX + fHeight * cPublicVar.CMillToPixelX), fY2 - (iMaxRow * Size.Height + fOffset * cPublicVar.CMillToPixelY), iMaxCol * Size.Width / 2.0 + fWidth * cPublicVar.CMillToPixelX + fHeight * cPublicVar.CMillToPixelX, iMaxRow * Size.Height + fOffset * cPublicVar.CMillToPixelY)
            End If
        Else
            rectF = New RectangleF(fX2, fY2 - (iMaxRow * Size.Height + fOffset * cPublicVar.CMillToPixelY), iMaxCol * Size.Width / 2.0 + fWidth * cPublicVar.CMillToPixelX + fHeight * cPublicVar.CMillToPixelX, iMaxRow * Size.Height + fOffset * cPublicVar.CMillToPixelY)
        End If


        Return rectF
    End Function

    ''' <summary>
    ''' Returns only the text box, sized by rows times character height and columns times half the
    ''' character width. Its top matches GetBoundingRectF's top at the same scale, so the two
    ''' rectangles share a top edge.
    ''' </summary>
    Public Function GetTextRectF(ByVal tmpPageScale As Single) As System.Drawing.RectangleF

        Dim i_FontWeight As Integer

        Dim iMaxRow As Integer
        Dim iMaxCol As Integer

        mLeadDraw.GetLeadMaxRowCol(m_strText, iMaxRow, iMaxCol)


        If iMaxRow = 0 Or iMaxCol = 0 Then
            Return RectangleF.Empty
        End If

        If m_FontBold Then
            i_FontWeight = 700
        Else
            i_FontWeight = 400
        End If

        Dim pGr As Graphics = frmAlbum.CreateGraphics        'Graphicオブジェクトを作成 
        Dim pDevice As Integer = pGr.GetHdc.ToInt32    'デバイスコンテキストの取得
        Dim rectF As RectangleF

        Dim fSize As Single
        Dim Size As Size

        Dim fX As Single
        Dim fY As Single

        Dim eX2 As Single
        Dim eY2 As Single

        fSize = m_FontSize * tmpPageScale
        If fSize < CSng(2) Then fSize = 2.0

        Size = mLeadDraw.GetCharacterSize(pDevice, CInt(fSize), mFontName.GetFontNameArray(m_FontName), m_FontBold)

        pGr.ReleaseHdc(New System.IntPtr(pDevice))
        pGr.Dispose()

        eX2 = m_pX2 * tmpPageScale
        eY2 = m_pY2 * tmpPageScale

        fX = m_W1 * tmpPageScale
        fY = m_W2 * tmpPageScale

        Dim fOffset As Single
        fOffset = m_T * tmpPageScale        'オフセットは常に考慮する（XYで変えるため）

        '文字枠の左下隅の座標
        If m_FlagLineShow Then
            If m_Angle <= System.Math.PI / 2 Then '０～９０度
                ' Example: PX2 100, W1 2, scale 1 and factor k give a left edge of 100 + 2k.
                rectF = New RectangleF(eX2 + fX * cPublicVar.CMillToPixelX, eY2 - (iMaxRow * Size.Height + fOffset * cPublicVar.CMillToPixelY), iMaxCol * Size.Width / 2.0, iMaxRow * Size.Height)
            Else
                ' Here the right edge is PX2 minus the scaled W2 in pixels, and the text extends
                ' leftward from it.
                rectF = New RectangleF(eX2 - (iMaxCol * Size.Width / 2.0 + fY * cPublicVar.CMillToPixelX), eY2 - (iMaxRow * Size.Height + fOffset * cPublicVar.CMillToPixelY), iMaxCol * Size.Width / 2.0, iMaxRow * Size.Height)
            End If
        Else
            rectF = New RectangleF(eX2 + fX * cPublicVar.CMillToPixelX, eY2 - (iMaxRow * Size.Height + fOffset * cPublicVar.CMillToPixelY), iMaxCol * Size.Width / 2.0, iMaxRow * Size.Height)
        End If


        Return rectF
    End Function

    '図形のグループ化(ページ内一時保存）
    Private m_FlagGrouped As Boolean = False         'グループ化フラグ
    '図形のグループ化NOは、複数適応可能
    Private m_GroupObjNum() As Integer      'グループ化オブジェクト番号
    ''' <summary>
    ''' Last valid index, not a count: -1 means no groups and 0 means one.
    ''' </summary>
    Private m_MaxIndex As Integer = -1       'グループ化オブジェクトの数（なければ０）

    Private Const PageScale As Single = 1.0F

    ''' <summary>
    ''' The GroupObjNum setter and the delete methods keep this in step with the list, but setting
    ''' it here leaves the list untouched.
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
    ''' Linear search from index 0 to m_MaxIndex; on an empty list the loop never runs, so the
    ''' erased array is never read.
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
            ' Returns the newest group number, or 0 when empty; 0 is never stored, because the
            ' setter rejects values below 1.
            If m_MaxIndex >= 0 Then
                Return m_GroupObjNum(m_MaxIndex)
            Else
                Return 0
            End If

        End Get
        Set(ByVal Value As Integer)

            ' Only distinct numbers of 1 or more are appended, in insertion order. Example:
            ' setting 3, 5, 3 leaves {3, 5} with MaxIndex 1.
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
    ''' Removes the newest number: two or more entries shrink the array by one, while one or none
    ''' erase it, reset MaxIndex to -1 and clear FlagGrouped. Example: {3, 5} becomes {3}, then
    ''' empty.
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
        ' Index must be between 0 and MaxIndex; after the array is erased it is Nothing, so any
        ' index throws.
        Return m_GroupObjNum(Index)
    End Function

    ''' <summary>
    ''' Replaces every occurrence of the old number in place; count and order stay the same, and an
    ''' absent old number changes nothing.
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
