' 代役（stand-in）: VB-Report の .xlsx 版の型ライブラリ（Interop.XlsxReport.dll、名前空間 XlsxReport）。
' XLSX_* の列挙型と、Pos が返すセル範囲・書式・キャンバス・用紙設定、Page・Option・Printer の型。
' 仕事は XlsxReport.dll の XlsxReportLib が受け持つ。列挙の値は呼び出し側の使い方から決めた
' （配置 21～27 と 1～3、用紙と向きは Windows の番号、図形は NPOI の ShapeTypes、キャンバスの単位は VB の ScaleMode）。
Imports NPOI.SS.UserModel
Imports XlsxReportLib

Namespace XlsxReport

    Public Enum XLSX_VERSION
        XLSX_VERSION_2007 = 2007
        XlsxVer2007 = 2007
        XV_2007 = 2007
    End Enum

    Public Enum XLSX_ORIENTATION
        XLSX_PORTRAIT = 1
        XLSX_ORIENTATION_PORTRAIT = 1
        XO_PORT = 1
        XLSX_LANDSCAPE = 2
        XLSX_ORIENTATION_LANDSCAPE = 2
        XO_LND = 2
    End Enum

    ''' <summary>用紙（Windows と Excel の用紙番号）。Short_Edge はその紙の短辺綴じで、紙は同じ。</summary>
    Public Enum XLSX_PAPERSIZE
        XLSX_PAPERSIZE_A3 = 8
        XPS_A3 = 8
        XLSX_PAPERSIZE_A4 = 9
        XLSX_PAPER_A4 = 9
        XlsxA4 = 9
        XPS_A4 = 9
        XLSX_PAPERSIZE_A4_Short_Edge = 9
        XLSX_PAPERSIZE_B4 = 12
        XPS_B4 = 12
        XLSX_PAPERSIZE_B4_Short_Edge = 12
        XLSX_PAPERSIZE_B5 = 13
        XPS_B5 = 13
        XLSX_PAPERSIZE_USER_DEFINED = 256
    End Enum

    Public Enum XLSX_PAGECENTER
        XLSX_PAGECENTER_NONE = 0
        XPC_NONE = 0
        XLSX_PAGECENTER_HORZ = 1
        XPC_HORZ = 1
        XLSX_PAGECENTER_VERT = 2
        XPC_VERT = 2
        XLSX_PAGECENTER_BOTH = 3
    End Enum

    Public Enum XLSX_PAGEORDER
        XLSX_PAGEORDER_DOWNTHENOVER = 0
        XLSX_PAGEORDER_RIGHT_DOWN = 1
        XPO_RIGHT = 1
    End Enum

    Public Enum XLSX_POSHORZ
        XLSX_POSHORZ_LEFT = 21
        XLSX_POS_HLEFT = 21
        POSHORZ_LEFT = 21
        XLSX_POSHORZ_CENTER = 22
        XlsxPosCenter = 22
        XLSX_POS_HCENTER = 22
        POSHORZ_CENTER = 22
        XLSX_POSHORZ_RIGHT = 23
        XlsxPosRight = 23
        XLSX_POS_HRIGHT = 23
        POSHORZ_RIGHT = 23
        XLSX_POSHORZ_ALIGN = 27
        XlsxPosJustify = 27
    End Enum

    Public Enum XLSX_POSVERT
        XLSX_POS_VTOP = 1
        XLSX_POSVERT_MIDDLE = 2
        XlsxPosMIDDLE = 2
        POSVERT_MIDDLE = 2
        XLSX_POS_VMIDDLE = 2
        XLSX_POS_VBOTTOM = 3
    End Enum

    ''' <summary>TextRect の配置をまとめて渡す形: 下位バイトに横（XLSX_POSHORZ）、その上に縦（XLSX_POSVERT）</summary>
    Public Enum XLSX_FONTFORMAT
        xlsTextRight = 23
        xlsTextBottom = &H300
    End Enum

    ''' <summary>TextRect の縦の位置の所に渡す背景の指定。透明は 0（縦は XLSX_FONTFORMAT の方で決まる）。</summary>
    Public Enum XLSX_BACKGROUNDMODE
        xlsTransparent = 0
    End Enum

    Public Enum XLSX_FONTSTYLE
        XLSX_FONTSTYLE_NORMAL = 0
        XlsxFontNomal = 0
        FONTSTYLE_REGULAR = 0
        XLSX_FONT_REGULAR = 0
        XLSX_FONTSTYLE_BOLD = 1
        XlsxFontBold = 1
        FONTSTYLE_BOLD = 1
        XLSX_FONT_BOLD = 1
    End Enum

    Public Enum XLSX_FONTULINE
        XLSX_FONTULINE_NONE = 0
        FontNoLine = 0
        FONTULINE_NONE = 0
        XLSX_UNDERLINE_NONE = 0
        XLSX_FONTULINE_SINGLE = 1
        FontLine = 1
        FONTULINE_SINGLE = 1
        XLSX_UNDERLINE = 1
    End Enum

    ''' <summary>罫線: 下位バイトが NPOI の線種（1 細, 2 中, 5 太）。T5 は線種に重ねる印で太さは変えない。</summary>
    Public Enum XLSX_BORDERSTYLE
        XLSX_BORDERSTYLE_NONE = 0
        XLSX_BORDER_NONE = 0
        BD_NoBoard = 0
        XLSX_BORDERSTYLE_1 = 1
        BORDERSTYLE_THIN = 1
        XLSX_BORDER_SIMPLE = 1
        BD_RGB1P0 = 1
        XLSX_BORDER_PEN1 = 1
        XLSX_BORDER_PEN4 = 1
        BD_RGB1P5 = 2
        XLSX_BORDER_PEN3 = 2
        XLSX_BORDERSTYLE_5 = 5
        BORDERSTYLE_THICK = 5
        XLSX_BORDER_EX_BOLD = 5
        XLSX_BORDER_PEN16 = 5
        XLSX_BORDERSTYLE_T5 = &H100
    End Enum

    ''' <summary>色は VB の RGB 値。-1 は自動（黒）。</summary>
    Public Enum XLSX_COLOR
        XLSX_COLOR_AUTOMATIC = -1
        COLOR_NORMAL = -1
        XLSX_COLOR_BLACK = 0
        COLOR_BLACK = 0
    End Enum

    ''' <summary>矢印の形（下位 4 ビット）。大きさは XLSX_ARROWSIZE / XLSX_ARROWLENGTH を足す。</summary>
    Public Enum XLSX_ARROWTYPE
        XLSX_ARROW_NONE = 0
        xlsArrowNone = 0
        XLSX_ARROWTYPE_NONE = 0
        xlNoMark = 0
        XlsxArrowNone = 0
        xlsSolidArrow = 1
        xlTriangle = 1
        xlsOpenArrow = 2
        xlBump = 2
        xlsOval = 3
        xlCircle = 3
    End Enum

    ''' <summary>矢印の長さ（ビット 4～5）と幅（ビット 6～7）</summary>
    Public Enum XLSX_ARROWSIZE
        xlsSmall = &H10
        xlsMedium = &H20
        xlsLarge = &H30
        xlsNarrow = &H40
        xlsmWide = &H80
        xlsLWide = &HC0
        xlSmall = &H40
        xlMedium = &H80
        xlbig = &HC0
    End Enum

    Public Enum XLSX_ARROWLENGTH
        xlSmall = &H10
        xlMedium = &H20
        xlbig = &H30
    End Enum

    ''' <summary>キャンバスの線種: 0 線なし, 1 実線, 2 丸点, 3 破線, 4 点線, 5 一点鎖線, 6 長破線</summary>
    Public Enum XLSX_SHAPELINESTYLE
        xlsSolid = 1
        XLSX_SHAPELINESTYLE_SINGLE = 1
        SHAPELINESTYLE_SOLID = 1
        XLSX_SHAPELINESTYLE_SOLID = 1
        XLSX_SHAPELINESTYLE_DOT = 4
        XLSX_SHAPELINESTYLE_DASHDOT = 5
        XLSX_SHAPELINESTYLE_DASH = 6
    End Enum

    ''' <summary>図形（NPOI ShapeTypes の番号）</summary>
    Public Enum XLSX_SHAPETYPE
        PRT_SQUARE = 5
        XLSX_SHAPETYPE_RECTANGLE = 5
        XLSX_SHAPETYPE_OVAL = 35
        XLSX_SHAPETYPE_LEFTBRACKET = 90
        XLSX_SHAPETYPE_LEFTCURLYBRACE = 92
        XLSX_SHAPETYPE_BRACKET = 94
    End Enum

    ''' <summary>文字の向き: 0 横書き, 1 縦書き, 2 左へ 90 度（下から上）, 3 右へ 90 度（上から下）</summary>
    Public Enum XLSX_POSTURN
        XLSX_POSTURN_100 = 0
        XlsxPostureHole = 0
        xlsHorzDraw = 0
        PRT_YOKO = 0
        PRT_TATE = 1
        PRT_KAKU90 = 2
        xlsVertDraw270 = 2
        PRT_KAKU_90 = 3
    End Enum

    ''' <summary>キャンバス座標の単位（VB の ScaleMode の番号: 1 twip, 6 mm）。表紙は mm、写真と図形の頁は twip で描かれる。</summary>
    Public Enum XLSX_SCALEMODE
        XLSX_SCALEMODE_FIT = 6
        XlsxScaleFit = 6
        XLSX_OPTSCALE_FIT = 1
        xlsxScaleMillimeter = 1
        xsmMillimeter = 1
        XLSC_mm = 1
        USER = 1
    End Enum

    ''' <summary>20～600 は % で、これらは合わせ方</summary>
    Public Enum XLSX_ZOOMMODE
        XLSX_ZOOMMODE_BEST = -1
        XLSX_ZOOM_ALLVIEW = -1
        XlsxZoomBest = -1
        XLSX_ZOOMMODE_HORIZON = -2
        XLSX_ZOOMMODE_VERTICAL = -3
        XLSX_ZOOMMODE_AUTO = 0
    End Enum

    Public Enum XLSX_COLORMODE
        XLSX_COLORMODE_MONO = 1
        XLSX_COLORMODE_COLOR = 2
        XlColorModeColor = 2
    End Enum

    Public Enum XLSX_DUPLEX
        XLSX_DUPLEX_OFF = 1
        XLSX_DUPLEX_NORMAL = 1
        XLSX_DUPLEX_VERTICAL = 2
        XLSX_DUPLEX_LONG = 2
    End Enum

    ''' <summary>印刷品質（dpi。負の値は Windows の DMRES_*）</summary>
    Public Enum XLSX_PRINTQUALITY
        XLSX_PRINTQUALITY_DEFAULT = 0
    End Enum

    Public Enum XLSX_PROGRESS
        XLSX_PROGRESS_PAGE = 1
    End Enum

    ''' <summary>型ライブラリの定数</summary>
    Public Module XlsxReportConstants
        ''' <summary>MoveTo の始点に矢印を付けない</summary>
        Public Const xlsTOP As XLSX_ARROWTYPE = XLSX_ARROWTYPE.XLSX_ARROW_NONE
    End Module

    ''' <summary>Pos(列1, 行1, 列2, 行2) のセル範囲</summary>
    Public Class IXlsCell
        Inherits RptRange

        Public Sub New(ByVal book As RptBook, ByVal c1 As Integer, ByVal r1 As Integer, ByVal c2 As Integer, ByVal r2 As Integer)
            MyBase.New(book, c1, r1, c2, r2)
        End Sub

        Public ReadOnly Property Attr As IXlsAttr
            Get
                Return New IXlsAttr(Me)
            End Get
        End Property

        Public ReadOnly Property Canvas As IXlsCanvas
            Get
                Return New IXlsCanvas(Book, Sheet, C1, R1)
            End Get
        End Property
    End Class

    Public Class IXlsCanvas
        Inherits RptCanvas

        Public Sub New(ByVal book As RptBook, ByVal sheet As RptSheet, ByVal col As Integer, ByVal row As Integer)
            MyBase.New(book, sheet, col, row)
        End Sub
    End Class

    ''' <summary>セル範囲の書式。色は VB の RGB 値、罫線は XLSX_BORDERSTYLE。</summary>
    Public Class IXlsAttr
        Inherits RptAttr

        Public Sub New(ByVal range As RptRange)
            MyBase.New(range)
        End Sub

        Public WriteOnly Property FontColor As Integer
            Set(ByVal value As Integer)
                SetFontColor(RptCanvas.RgbColor(value))
            End Set
        End Property

        ''' <summary>範囲を線で囲む</summary>
        Public Sub Box(ByVal style As Integer, Optional ByVal reserved As Object = Nothing, Optional ByVal color As Integer = -1)
            SetBox(CType(style And &HFF, BorderStyle), RptCanvas.RgbColor(color))
        End Sub

        ''' <summary>範囲の下に線を引く</summary>
        Public Sub LineBottom(ByVal style As Integer, Optional ByVal color As Integer = -1)
            SetBottom(CType(style And &HFF, BorderStyle), RptCanvas.RgbColor(color))
        End Sub
    End Class

    Public Class IXlsPageAttr
        Inherits RptPageAttr

        Public Sub New(ByVal book As RptBook)
            MyBase.New(book)
        End Sub
    End Class

    Public Class XlsPage
        Inherits RptPage

        Public Sub New(ByVal book As RptBook)
            MyBase.New(book)
        End Sub

        Public ReadOnly Property Attr As IXlsPageAttr
            Get
                Return New IXlsPageAttr(Book)
            End Get
        End Property
    End Class

    Public Class XlsOption
        Inherits RptOption

        Public Sub New(ByVal book As RptBook)
            MyBase.New(book)
        End Sub

        Public WriteOnly Property ScaleMode As XLSX_SCALEMODE
            Set(ByVal value As XLSX_SCALEMODE)
                Book.CanvasUnit = value
            End Set
        End Property
    End Class

    ''' <summary>出力先のプリンターの設定（色と両面は Out.DoPrint が印刷に付け、品質は覚えておくだけ。プリンターは Option.SetPrinter で選ぶ）</summary>
    Public Class XlsPrinter
        Private ReadOnly book As RptBook

        Public Sub New(ByVal book As RptBook)
            Me.book = book
        End Sub

        Public ReadOnly Property PrinterName As String
            Get
                Return book.PrinterName
            End Get
        End Property

        Public WriteOnly Property Copies As Integer
            Set(ByVal value As Integer)
                book.Copies = value
            End Set
        End Property

        Public Property ColorMode As XLSX_COLORMODE
            Get
                Return CType(book.ColorMode, XLSX_COLORMODE)
            End Get
            Set(ByVal value As XLSX_COLORMODE)
                book.ColorMode = value
            End Set
        End Property

        Public Property Duplex As XLSX_DUPLEX
            Get
                Return CType(book.Duplex, XLSX_DUPLEX)
            End Get
            Set(ByVal value As XLSX_DUPLEX)
                book.Duplex = value
            End Set
        End Property

        Public Property PrintQuality As XLSX_PRINTQUALITY
            Get
                Return CType(book.PrintQuality, XLSX_PRINTQUALITY)
            End Get
            Set(ByVal value As XLSX_PRINTQUALITY)
                book.PrintQuality = value
            End Set
        End Property
    End Class

End Namespace
