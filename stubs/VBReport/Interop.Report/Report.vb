' 代役（stand-in）: VB-Report の Excel 97（.xls）版の型ライブラリ（Interop.Report.dll、名前空間 Report）。
' ENUM_* の列挙型と、Pos が返すセル範囲・書式・キャンバス・用紙設定、Page・Option の型。仕事は XlsReport.dll の XlsxReportLib。
' 罫線の値は上位バイトが線の種類、下位バイトが .xls の色番号（0 は自動）。色は .xls のパレット番号。
Imports NPOI.HSSF.Util
Imports NPOI.SS.UserModel
Imports XlsxReportLib

Namespace Report

    Public Enum ENUM_VERSION
        VERSION_2000 = 2000
    End Enum

    Public Enum ENUM_ORIENTATION
        PORTRAIT = 1
        PA_VERTICAL = 1
        LANDSCAPE = 2
        PA_HORIZONTAL = 2
    End Enum

    Public Enum ENUM_PAPERSIZE
        A3 = 8
        PS_A3 = 8
        A4 = 9
        B4 = 12
        B5 = 13
    End Enum

    Public Enum ENUM_PAGECENTER
        CENTER_NO = 0
        CENTER_H = 1
        PAGECENTER_HORZ = 1
        CENTER_V = 2
    End Enum

    Public Enum ENUM_PAGEORDER
        PR_LEFTUP = 0
        DOWN_RIGHT = 1
    End Enum

    Public Enum ENUM_POSHORZ
        POSHORZ_LEFT = 21
        PH_LEFT = 21
        POSHORZ_CENTER = 22
        PH_CENTER = 22
        POSHORZ_RIGHT = 23
        PH_RIGHT = 23
        POSHORZ_INSIDE = 27
    End Enum

    Public Enum ENUM_POSVERT
        POSVERT_TOP = 1
        PV_TOP = 1
        POSVERT_MIDDLE = 2
        PV_CENTER = 2
        PV_BOTTOM = 3
    End Enum

    Public Enum ENUM_FONTSTYLE
        FONTSTYLE_REGULAR = 0
        FONTSTYLE_BOLD = 1
    End Enum

    Public Enum ENUM_FONTULINE
        FONTULINE_NONE = 0
        FONTULINE_SINGLE = 1
    End Enum

    ''' <summary>罫線の種類（上位バイト）: 4 は中線、5 と 7 は太線、ほかは細線。色番号を足して使う。</summary>
    Public Enum ENUM_LINESTYLE
        LINESTYLE_NONE = 0
        XLSR97_LINE_NONE = 0
        XLSR97_LINE_THIN1 = &H1000000
        LINESTYLE_THIN_THICK_THIN_SOLID = &H2000000
        XLSR97_LINE_THIN3 = &H3000000
        XLSR97_LINE_MEDIUM2 = &H4000000
        XLSR97_LINE_EXTLARGE = &H5000000
        LINESTYLE_THIN = &H7000000
        LINESTYLE_THIN_THIN_THIN_SOLID = &H7000000
    End Enum

    ''' <summary>キャンバスの線種: 0 線なし, 1 実線, 2 丸点, 3 破線, 4 点線, 5 一点鎖線, 6 長破線</summary>
    Public Enum ENUM_LINESTYLE2
        LINESTYLE2_SOLID = 1
    End Enum

    Public Enum ENUM_ARROWTYPE
        LINEARROW_NONE = 0
    End Enum

    ''' <summary>.xls のパレット番号</summary>
    Public Enum ENUM_COLOR
        COLOR_BLACK = 8
    End Enum

    ''' <summary>キャンバス座標の単位（VB の ScaleMode の番号: 1 twip, 6 mm）</summary>
    Public Enum ENUM_SCALEMODE
        smTwips = 1
        vbSCALEMODE_FITTOWIDTH = 1
        vbResizeFont = 1
        SCALEMODE_FLEXIBLE = 6
    End Enum

    Public Enum ENUM_PROGRESS
        PG_PAGE = 1
    End Enum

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

        ''' <summary>いまの行の高さ（pt）</summary>
        Public ReadOnly Property RowHeight2 As Single
            Get
                Return Sheet.RowPt(R1)
            End Get
        End Property
    End Class

    Public Class IXlsCanvas
        Inherits RptCanvas

        Public Sub New(ByVal book As RptBook, ByVal sheet As RptSheet, ByVal col As Integer, ByVal row As Integer)
            MyBase.New(book, sheet, col, row)
        End Sub
    End Class

    Public Class IXlsAttr
        Inherits RptAttr

        Public Sub New(ByVal range As RptRange)
            MyBase.New(range)
        End Sub

        ''' <summary>文字の色（パレット番号）</summary>
        Public WriteOnly Property FontColor As Integer
            Set(ByVal value As Integer)
                SetFontColor(Palette(value))
            End Set
        End Property

        ''' <summary>範囲を囲む線（ENUM_LINESTYLE + 色番号）</summary>
        Public WriteOnly Property Box As Integer
            Set(ByVal value As Integer)
                SetBox(LineOf(value), Palette(value And &HFF))
            End Set
        End Property

        ''' <summary>範囲の下の線（ENUM_LINESTYLE + 色番号）</summary>
        Public WriteOnly Property LineBottom As Integer
            Set(ByVal value As Integer)
                SetBottom(LineOf(value), Palette(value And &HFF))
            End Set
        End Property

        Private Shared Function LineOf(ByVal value As Integer) As BorderStyle
            Select Case (value >> 24) And &HFF
                Case 0 : Return BorderStyle.None
                Case 4 : Return BorderStyle.Medium
                Case 5, 7 : Return BorderStyle.Thick
                Case Else : Return BorderStyle.Thin
            End Select
        End Function

        ''' <summary>
        ''' Colours come only from NPOI's built-in default .xls palette. An index that the workbook
        ''' redefines in its own palette still shows the default colour here, and an index outside
        ''' that table becomes black.
        ''' </summary>
        Private Shared Function Palette(ByVal index As Integer) As Color
            Dim c As HSSFColor = Nothing
            If HSSFColor.GetIndexHash().TryGetValue(index, c) Then
                Dim t() As Byte = c.GetTriplet()
                Return Color.FromArgb(t(0), t(1), t(2))
            End If
            Return Color.Black
        End Function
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

        Public WriteOnly Property CanvasScale As ENUM_SCALEMODE
            Set(ByVal value As ENUM_SCALEMODE)
                Book.CanvasUnit = value
            End Set
        End Property
    End Class

End Namespace
