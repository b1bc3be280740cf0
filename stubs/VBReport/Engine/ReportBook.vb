' 代役（stand-in）: VB-Report 部品の本体（XlsxReport.dll / XlsReport.dll。同じこのファイルを両方にリンクする）。
' 帳票をセル（文字・書式・罫線・結合）、行高・列幅、改ページ、用紙設定、キャンバスに描いた絵と図形として持ち、
' NPOI で本物の .xlsx（XSSF）/.xls（HSSF）に書き出す。位置の単位は pt、キャンバス座標は Option の単位（twip か mm）。
Imports System.Drawing.Imaging
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.HSSF.Util
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports NPOI.XSSF.UserModel

Namespace XlsxReportLib

    ''' <summary>罫線 1 本: NPOI の線種と色</summary>
    Public Structure RptLine
        Public Style As BorderStyle
        Public Color As Color
    End Structure

    ''' <summary>セル 1 つ。Text が Nothing なら値なし。HAlign は 21 左・22 中央・23 右・27 均等、VAlign は 1 上・2 中央・3 下（0 は既定）。</summary>
    Public Class RptCell
        Public Text As String
        Public IsNumber As Boolean
        Public FontName As String
        Public FontPoint As Single
        Public Bold, Underline, Wrap As Boolean
        Public FontColor As Color = Color.Black
        Public HAlign, VAlign As Integer
        Public ReadOnly Borders(3) As RptLine      ' 0 左, 1 上, 2 右, 3 下

        Public Function HasContent() As Boolean
            Return Text IsNot Nothing OrElse Borders.Any(Function(b) b.Style <> BorderStyle.None)
        End Function
    End Class

    Public Enum RptKind
        Picture
        Line
        Shape
        Polygon
        Text
    End Enum

    ''' <summary>キャンバスに描いたもの。起点セルの左上から X, Y（pt）、大きさ W, H（線は終点までの差）。</summary>
    Public Class RptDrawing
        Public Kind As RptKind
        Public Col, Row As Integer
        Public X, Y, W, H As Single
        Public Png As Byte()
        Public ShapeType As Integer                 ' NPOI ShapeTypes の番号（5 四角, 35 楕円, 90 左角括弧, 92 左中括弧, 94 大括弧）
        Public Points As PointF()                   ' Polygon の頂点（X, Y からの pt）
        Public Dash As Integer = 1                  ' 0 線なし, 1 実線, 2 丸点, 3 破線, 4 点線, 5 一点鎖線, 6 長破線
        Public LineWidth As Single
        Public LineColor As Color = Color.Black
        Public Fill As Color = Color.Empty
        Public StartArrow, EndArrow As Integer      ' 下位 4 ビット: 1 三角, 2 開いた矢, 3 丸
        Public Text, FontName As String
        Public FontPoint As Single
        Public Bold, Underline, Wrap As Boolean
        Public TextColor As Color = Color.Black
        Public HAlign, VAlign, Turn As Integer      ' Turn: 0 横書き, 1 縦書き, 2 左へ 90 度, 3 右へ 90 度
    End Class

    ''' <summary>用紙設定。Paper は Windows/Excel の用紙番号（8 A3, 9 A4, 12 B4, 13 B5, 256 任意）、余白は mm（左右上下ヘッダーフッター）。</summary>
    Public Class RptPageSetup
        Public Landscape As Boolean
        Public Paper As Integer = 9
        Public FreeW, FreeH As Single
        Public FreeName As String = ""
        Public Margin() As Single = {17.8F, 17.8F, 19.1F, 19.1F, 7.6F, 7.6F}
        Public CenterH, CenterV, OverThenDown As Boolean
        Public Header() As String = {"", "", ""}
        Public Footer() As String = {"", "", ""}

        Public Function Clone() As RptPageSetup
            Dim c As RptPageSetup = DirectCast(MemberwiseClone(), RptPageSetup)
            c.Margin = CType(Margin.Clone(), Single())
            c.Header = CType(Header.Clone(), String())
            c.Footer = CType(Footer.Clone(), String())
            Return c
        End Function

        ''' <summary>向きを入れた紙の大きさ（mm）</summary>
        Public Function PaperMm() As SizeF
            Dim s As SizeF
            Select Case Paper
                Case 8 : s = New SizeF(297, 420)
                Case 11 : s = New SizeF(148, 210)
                Case 12 : s = New SizeF(257, 364)
                Case 13 : s = New SizeF(182, 257)
                Case 256 : s = New SizeF(FreeW, FreeH)
                Case Else : s = New SizeF(210, 297)
            End Select
            If Landscape Then s = New SizeF(s.Height, s.Width)
            Return s
        End Function
    End Class

    ''' <summary>印刷される 1 ページ: シートの行と列の範囲</summary>
    Public Class RptPageArea
        Public Sheet As RptSheet
        Public Row1, Row2, Col1, Col2 As Integer
    End Class

    ''' <summary>キャンバスの描き途中の状態（セルごと）: 現在位置、MoveTo からの折れ線、TextRect の枠、最後の図形</summary>
    Public Class RptPen
        Public Pos As PointF
        Public Arrow As Integer
        Public Path As New List(Of PointF)
        Public PathFirst As Integer = -1
        Public TextBox As RptDrawing
        Public LastShape As RptDrawing
    End Class

    Public Class RptSheet
        Public Name As String
        Public ReadOnly Setup As RptPageSetup
        Public ReadOnly Cells As New Dictionary(Of Long, RptCell)
        Public ReadOnly RowHeights As New Dictionary(Of Integer, Single)   ' pt
        Public ReadOnly ColWidths As New Dictionary(Of Integer, Single)    ' 文字数
        Public ReadOnly Merges As New List(Of Rectangle)                   ' X 列, Y 行, Width 列数, Height 行数
        Public ReadOnly RowBreaks As New SortedSet(Of Integer)             ' この行の前で改ページ
        Public ReadOnly ColBreaks As New SortedSet(Of Integer)
        Public ReadOnly Drawings As New List(Of RptDrawing)
        Public ReadOnly Pens As New Dictionary(Of Long, RptPen)
        Public Origin, NextRow, BlockRows As Integer                      ' Page.Start / Next の行位置

        Public Const DefaultRowPt As Single = 15
        Public Const DefaultColChars As Single = 8.43F
        Public Const DefaultFontName As String = "ＭＳ Ｐゴシック", DefaultFontPoint As Single = 11   ' 標準スタイルのフォント

        Public Sub New(ByVal name As String, ByVal setup As RptPageSetup)
            Me.Name = name
            Me.Setup = setup
        End Sub

        Public Shared Function Key(ByVal col As Integer, ByVal row As Integer) As Long
            Return CLng(row) * 65536 + col
        End Function

        Public Function Cell(ByVal col As Integer, ByVal row As Integer) As RptCell
            Dim c As RptCell = Nothing
            If Not Cells.TryGetValue(Key(col, row), c) Then
                c = New RptCell
                Cells(Key(col, row)) = c
            End If
            Return c
        End Function

        Public Function RowPt(ByVal row As Integer) As Single
            Dim h As Single
            Return If(RowHeights.TryGetValue(row, h), h, DefaultRowPt)
        End Function

        ''' <summary>列幅（pt）: 1 文字 8 ピクセル（既定のフォント ＭＳ Ｐゴシック 11 の数字の幅。プログラムの ColFactor もこの単位）、1 ピクセル 0.75 pt</summary>
        Public Function ColPt(ByVal col As Integer) As Single
            Dim w As Single
            If Not ColWidths.TryGetValue(col, w) Then w = DefaultColChars
            Return CSng(Math.Round(w * 8)) * 0.75F
        End Function

        Public Function RowTop(ByVal row As Integer) As Single
            Dim y As Single = 0
            For r As Integer = 0 To row - 1
                y += RowPt(r)
            Next
            Return y
        End Function

        Public Function ColLeft(ByVal col As Integer) As Single
            Dim x As Single = 0
            For c As Integer = 0 To col - 1
                x += ColPt(c)
            Next
            Return x
        End Function

        ''' <summary>描いたものの外枠（シート左上からの pt）</summary>
        Public Function Bounds(ByVal d As RptDrawing) As RectangleF
            Dim x As Single = ColLeft(d.Col) + d.X, y As Single = RowTop(d.Row) + d.Y
            Return RectangleF.FromLTRB(Math.Min(x, x + d.W), Math.Min(y, y + d.H), Math.Max(x, x + d.W), Math.Max(y, y + d.H))
        End Function

        ''' <summary>シート上の位置（pt）を含む行か列の番号と、その中のずれ</summary>
        Public Function Locate(ByVal pt As Single, ByVal isRow As Boolean, ByRef offset As Single) As Integer
            Dim i As Integer = 0
            Do
                Dim size As Single = If(isRow, RowPt(i), ColPt(i))
                If pt < size OrElse i > 65000 Then
                    offset = Math.Max(0, pt)
                    Return i
                End If
                pt -= size
                i += 1
            Loop
        End Function

        ''' <summary>印刷範囲の最後の行と列（中身のあるセル・結合・描いたもの）。何もなければ -1。</summary>
        Public Function UsedEnd(ByRef lastCol As Integer) As Integer
            Dim lastRow As Integer = -1
            lastCol = -1
            For Each kv In Cells
                If kv.Value.HasContent() Then
                    lastRow = Math.Max(lastRow, CInt(kv.Key \ 65536))
                    lastCol = Math.Max(lastCol, CInt(kv.Key Mod 65536))
                End If
            Next
            For Each m In Merges
                lastRow = Math.Max(lastRow, m.Bottom - 1)
                lastCol = Math.Max(lastCol, m.Right - 1)
            Next
            For Each d In Drawings
                Dim b As RectangleF = Bounds(d), off As Single
                lastRow = Math.Max(lastRow, Locate(b.Bottom - 0.01F, True, off))
                lastCol = Math.Max(lastCol, Locate(b.Right - 0.01F, False, off))
            Next
            Return lastRow
        End Function
    End Class

    ''' <summary>帳票 1 冊。Start.Create で作り直し、Page.Begin ～ End でシートを 1 枚ずつ足す。</summary>
    Public Class RptBook
        Public ReadOnly Sheets As New List(Of RptSheet)
        Public Current As RptSheet
        Public Defaults As New RptPageSetup
        Public Xlsx As Boolean = True
        Public OverFit As Boolean
        Public CanvasUnit As Integer = 1          ' VB の ScaleMode の番号: 1 twip, 2 pt, 3 ピクセル, 5 インチ, 6 mm, 7 cm
        Public ViewPage As Integer = 1
        Public ViewZoom As Integer = -1           ' 20～600 は %、-1 以下と 0 は全体、-2 横に合わせる、-3 縦に合わせる
        Public ShownZoom As Func(Of Integer)      ' 合わせ方の間、表示しているページを画面に描いている %（プレビューの画面が教える）
        Public DspMarginArea, ViewSaveButtonHide As Boolean
        Public ProgressDialog As Boolean = True   ' False の間は自前の進み具合の画面の代わりに Progress を起こす
        Public ViewCaption As String = ""
        Public PrinterName As String = ""
        Public Copies As Integer = 1
        Public ColorMode As Integer = 2, Duplex As Integer = 1, PrintQuality As Integer
        Public ErrorNo As Integer
        Public ErrorMessage As String = ""

        ''' <summary>プレビューを描き直す時</summary>
        Public Event Changed()
        ''' <summary>書き出しと印刷の進み具合。stopIt を True にすると止まる。</summary>
        Public Event Progress(ByVal count As Integer, ByVal total As Integer, ByRef stopIt As Boolean)

        Public Sub New()
            Try
                PrinterName = New Printing.PrinterSettings().PrinterName
            Catch ex As Exception
                PrinterName = ""
            End Try
        End Sub

        Public Sub Create(ByVal version As Integer)
            Sheets.Clear()
            Current = Nothing
            Defaults = New RptPageSetup
            Xlsx = version >= 2007
            OverFit = False
            ViewPage = 1
            ClearError()
        End Sub

        Public Sub ClearError()
            ErrorNo = 0
            ErrorMessage = ""
        End Sub

        Public Sub SetError(ByVal no As Integer, ByVal message As String)
            ErrorNo = no
            ErrorMessage = message
        End Sub

        ''' <summary>開いているシート（Begin 前に書かれたら新しく開く）</summary>
        Public Function Sheet() As RptSheet
            If Current Is Nothing Then BeginSheet("sheet" & (Sheets.Count + 1))
            Return Current
        End Function

        ''' <summary>開いているシートの用紙設定。Begin の前なら次のシートが受け継ぐ既定値。</summary>
        Public Function Setup() As RptPageSetup
            Return If(Current Is Nothing, Defaults, Current.Setup)
        End Function

        Public Sub BeginSheet(ByVal name As String)
            Current = New RptSheet(UniqueName(name, Nothing), Defaults.Clone())
            Sheets.Add(Current)
        End Sub

        ''' <summary>Excel のシート名にできる名前（31 文字まで、使えない文字は _）で、self 以外のシートと重ならないもの</summary>
        Public Function UniqueName(ByVal name As String, ByVal self As RptSheet) As String
            Dim baseName As String = WorkbookUtil.CreateSafeSheetName(name), n As String = baseName, i As Integer = 1
            While Sheets.Any(Function(s) s IsNot self AndAlso String.Equals(s.Name, n, StringComparison.OrdinalIgnoreCase))
                i += 1
                n = Strings.Left(baseName, 31 - 3 - CStr(i).Length) & " (" & i & ")"
            End While
            Return n
        End Function

        Public Sub EndSheet()
            If Current IsNot Nothing Then Defaults = Current.Setup.Clone()
            Current = Nothing
        End Sub

        Public Sub RaiseChanged()
            RaiseEvent Changed()
        End Sub

        ''' <summary>ProgressDialog が False なら Progress を起こし、止めるよう言われたら ErrorNo 18 にして True を返す</summary>
        Public Function RaiseProgress(ByVal count As Integer, ByVal total As Integer) As Boolean
            If ProgressDialog Then Return False
            Dim stopIt As Boolean
            RaiseEvent Progress(count, total, stopIt)
            If stopIt Then SetError(18, "中断しました。")
            Return stopIt
        End Function

        ''' <summary>印刷されるページ: シートごとに改ページで区切り、ページ順（下へ / 右へ）に並べる</summary>
        Public Function Pages() As List(Of RptPageArea)
            Dim list As New List(Of RptPageArea)
            For Each sh In Sheets
                Dim lastCol As Integer, lastRow As Integer = sh.UsedEnd(lastCol)
                If lastRow < 0 Then Continue For
                Dim rows = Segments(sh.RowBreaks, lastRow), cols = Segments(sh.ColBreaks, lastCol)
                Dim outer = If(sh.Setup.OverThenDown, rows, cols), inner = If(sh.Setup.OverThenDown, cols, rows)
                For Each o In outer
                    For Each n In inner
                        Dim r = If(sh.Setup.OverThenDown, o, n), c = If(sh.Setup.OverThenDown, n, o)
                        list.Add(New RptPageArea With {.Sheet = sh, .Row1 = r.X, .Row2 = r.Y, .Col1 = c.X, .Col2 = c.Y})
                    Next
                Next
            Next
            Return list
        End Function

        Private Shared Function Segments(ByVal breaks As SortedSet(Of Integer), ByVal last As Integer) As List(Of Point)
            Dim segs As New List(Of Point), start As Integer = 0
            For Each b In breaks
                If b > start AndAlso b <= last Then
                    segs.Add(New Point(start, b - 1))
                    start = b
                End If
            Next
            segs.Add(New Point(start, last))
            Return segs
        End Function

        ''' <summary>Out.File: 本物のブックを書く。シートごとに Progress を起こす。書けない時は ErrorNo 214（開いている同名ファイルなど）か
        ''' 7（メモリ不足）、止められた時は 18 で、ファイルは書かない。名前が .xls なら Excel 97 の形式で書く。</summary>
        Public Sub WriteFile(ByVal path As String)
            ClearError()
            Try
                Dim xls As Boolean = Not Xlsx OrElse path.EndsWith(".xls", StringComparison.OrdinalIgnoreCase)
                Dim wb As IWorkbook = If(xls, New HSSFWorkbook(), CType(New XSSFWorkbook(), IWorkbook))
                Dim normal As IFont = wb.GetFontAt(0)    ' 標準スタイルのフォント: 列幅の 1 文字の幅がこれで決まる
                normal.FontName = RptSheet.DefaultFontName
                normal.FontHeightInPoints = RptSheet.DefaultFontPoint
                If TypeOf normal Is XSSFFont Then DirectCast(normal, XSSFFont).SetScheme(FontScheme.NONE)    ' テーマのフォントに置き換えさせない
                If Sheets.Count = 0 Then BeginSheet("sheet1") : EndSheet()
                Dim w As New RptWriter(wb)
                For i As Integer = 0 To Sheets.Count - 1
                    w.WriteSheet(Sheets(i), OverFit)
                    If RaiseProgress(i + 1, Sheets.Count) Then Return
                Next
                Using fs As New FileStream(path, FileMode.Create, FileAccess.Write)
                    wb.Write(fs)
                End Using
            Catch ex As OutOfMemoryException
                SetError(7, "メモリが不足しています。")
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                SetError(214, "ファイル """ & path & """ に書き込めません。" & ex.Message)
            Catch ex As Exception
                SetError(5, ex.Message)
            End Try
        End Sub

        ''' <summary>キャンバス座標を pt に直す</summary>
        Public Function ToPt(ByVal v As Double) As Single
            Select Case CanvasUnit
                Case 2 : Return CSng(v)
                Case 3 : Return CSng(v * 0.75)
                Case 5 : Return CSng(v * 72)
                Case 6 : Return CSng(v * 72 / 25.4)
                Case 7 : Return CSng(v * 720 / 25.4)
                Case Else : Return CSng(v / 20)
            End Select
        End Function
    End Class

    ''' <summary>RptSheet を NPOI のシートに書き写す</summary>
    Public Class RptWriter
        Private ReadOnly wb As IWorkbook
        Private ReadOnly styles As New Dictionary(Of String, ICellStyle)
        Private ReadOnly fonts As New Dictionary(Of String, IFont)
        Private Const EmuPerPt As Integer = 12700

        Public Sub New(ByVal wb As IWorkbook)
            Me.wb = wb
        End Sub

        Public Sub WriteSheet(ByVal sh As RptSheet, ByVal fit As Boolean)
            Dim ws As ISheet = wb.CreateSheet(sh.Name)
            ws.DefaultRowHeightInPoints = RptSheet.DefaultRowPt
            For Each kv In sh.ColWidths
                ws.SetColumnWidth(kv.Key, CInt(Math.Min(255, Math.Max(0, kv.Value)) * 256))
            Next
            For Each kv In sh.RowHeights
                Row(ws, kv.Key).HeightInPoints = Math.Max(0, Math.Min(409, kv.Value))
            Next
            For Each kv In sh.Cells
                Dim c As RptCell = kv.Value
                Dim cell As ICell = Row(ws, CInt(kv.Key \ 65536)).CreateCell(CInt(kv.Key Mod 65536))
                If c.Text IsNot Nothing Then
                    If c.IsNumber Then cell.SetCellValue(CDbl(c.Text)) Else cell.SetCellValue(c.Text)
                End If
                cell.CellStyle = Style(c)
            Next
            For Each m In sh.Merges
                If m.Width > 1 OrElse m.Height > 1 Then ws.AddMergedRegionUnsafe(New CellRangeAddress(m.Y, m.Bottom - 1, m.X, m.Right - 1))
            Next
            For Each r In sh.RowBreaks
                If r > 0 Then ws.SetRowBreak(r - 1)
            Next
            For Each c In sh.ColBreaks
                If c > 0 Then ws.SetColumnBreak(c - 1)
            Next
            SetupPage(ws, sh.Setup, fit)
            If sh.Drawings.Count > 0 Then
                Dim dr As IDrawing = ws.CreateDrawingPatriarch()
                For Each d In sh.Drawings
                    Draw(ws, dr, sh, d)
                Next
            End If
        End Sub

        Private Shared Function Row(ByVal ws As ISheet, ByVal r As Integer) As IRow
            Return If(ws.GetRow(r), ws.CreateRow(r))
        End Function

        Private Sub SetupPage(ByVal ws As ISheet, ByVal s As RptPageSetup, ByVal fit As Boolean)
            Dim ps As IPrintSetup = ws.PrintSetup
            If s.Paper <> 256 Then ps.PaperSize = CShort(s.Paper)
            ps.Landscape = s.Landscape
            ps.LeftToRight = s.OverThenDown
            ws.SetMargin(MarginType.LeftMargin, s.Margin(0) / 25.4)
            ws.SetMargin(MarginType.RightMargin, s.Margin(1) / 25.4)
            ws.SetMargin(MarginType.TopMargin, s.Margin(2) / 25.4)
            ws.SetMargin(MarginType.BottomMargin, s.Margin(3) / 25.4)
            ws.SetMargin(MarginType.HeaderMargin, s.Margin(4) / 25.4)
            ws.SetMargin(MarginType.FooterMargin, s.Margin(5) / 25.4)
            ws.HorizontallyCenter = s.CenterH
            ws.VerticallyCenter = s.CenterV
            If fit Then
                ws.FitToPage = True
                ps.FitWidth = 1
                ps.FitHeight = 0
            End If
            ws.Header.Left = s.Header(0) : ws.Header.Center = s.Header(1) : ws.Header.Right = s.Header(2)
            ws.Footer.Left = s.Footer(0) : ws.Footer.Center = s.Footer(1) : ws.Footer.Right = s.Footer(2)
        End Sub

        Private Function Style(ByVal c As RptCell) As ICellStyle
            Dim key As String = String.Join("|", c.FontName, c.FontPoint, c.Bold, c.Underline, c.FontColor.ToArgb(), c.HAlign, c.VAlign, c.Wrap,
                String.Join(",", c.Borders.Select(Function(b) CInt(b.Style) & ":" & b.Color.ToArgb())))
            Dim st As ICellStyle = Nothing
            If styles.TryGetValue(key, st) Then Return st
            st = wb.CreateCellStyle()
            st.SetFont(Font(c.FontName, c.FontPoint, c.Bold, c.Underline, c.FontColor))
            Select Case c.HAlign
                Case 21 : st.Alignment = HorizontalAlignment.Left
                Case 22 : st.Alignment = HorizontalAlignment.Center
                Case 23 : st.Alignment = HorizontalAlignment.Right
                Case 27 : st.Alignment = HorizontalAlignment.Distributed
            End Select
            Select Case c.VAlign
                Case 1 : st.VerticalAlignment = VerticalAlignment.Top
                Case 2 : st.VerticalAlignment = VerticalAlignment.Center
                Case 3 : st.VerticalAlignment = VerticalAlignment.Bottom
            End Select
            st.WrapText = c.Wrap
            st.BorderLeft = c.Borders(0).Style : st.LeftBorderColor = ColorIndex(c.Borders(0).Color)
            st.BorderTop = c.Borders(1).Style : st.TopBorderColor = ColorIndex(c.Borders(1).Color)
            st.BorderRight = c.Borders(2).Style : st.RightBorderColor = ColorIndex(c.Borders(2).Color)
            st.BorderBottom = c.Borders(3).Style : st.BottomBorderColor = ColorIndex(c.Borders(3).Color)
            If TypeOf st Is XSSFCellStyle Then
                Dim xs As XSSFCellStyle = DirectCast(st, XSSFCellStyle)
                For i As Integer = 0 To 3
                    If c.Borders(i).Style <> BorderStyle.None Then
                        xs.SetBorderColor(CType({3, 0, 2, 1}(i), NPOI.XSSF.UserModel.Extensions.BorderSide), New XSSFColor(Rgb(c.Borders(i).Color)))
                    End If
                Next
            End If
            styles(key) = st
            Return st
        End Function

        Private Function Font(ByVal name As String, ByVal size As Single, ByVal bold As Boolean, ByVal uline As Boolean, ByVal col As Color) As IFont
            Dim key As String = String.Join("|", name, size, bold, uline, col.ToArgb())
            Dim f As IFont = Nothing
            If fonts.TryGetValue(key, f) Then Return f
            f = wb.CreateFont()
            If name IsNot Nothing Then f.FontName = name
            If size > 0 Then f.FontHeightInPoints = size
            f.IsBold = bold
            If uline Then f.Underline = FontUnderlineType.Single
            If TypeOf f Is XSSFFont Then
                DirectCast(f, XSSFFont).SetColor(New XSSFColor(Rgb(col)))
            Else
                f.Color = ColorIndex(col)
            End If
            fonts(key) = f
            Return f
        End Function

        Private Shared Function Rgb(ByVal c As Color) As Byte()
            Return {c.R, c.G, c.B}
        End Function

        ''' <summary>.xls のパレット番号（いちばん近い色）。.xlsx では色そのものを別に書く。</summary>
        Private Function ColorIndex(ByVal c As Color) As Short
            If TypeOf wb Is HSSFWorkbook Then
                Dim p As HSSFColor = DirectCast(wb, HSSFWorkbook).GetCustomPalette().FindSimilarColor(c.R, c.G, c.B)
                If p IsNot Nothing Then Return p.Indexed
            End If
            Return IndexedColors.Black.Index
        End Function

        ''' <summary>シート上の位置（pt）を、セルとそのセル内のずれを持つアンカーにする</summary>
        Private Function Anchor(ByVal ws As ISheet, ByVal sh As RptSheet, ByVal r As RectangleF) As IClientAnchor
            Dim ox1, oy1, ox2, oy2 As Single
            Dim c1 As Integer = sh.Locate(r.Left, False, ox1), r1 As Integer = sh.Locate(r.Top, True, oy1)
            Dim c2 As Integer = sh.Locate(r.Right, False, ox2), r2 As Integer = sh.Locate(r.Bottom, True, oy2)
            If TypeOf wb Is XSSFWorkbook Then
                Return New XSSFClientAnchor(CInt(ox1 * EmuPerPt), CInt(oy1 * EmuPerPt), CInt(ox2 * EmuPerPt), CInt(oy2 * EmuPerPt), c1, r1, c2, r2)
            End If
            Return New HSSFClientAnchor(Frac(ox1, sh.ColPt(c1), 1023), Frac(oy1, sh.RowPt(r1), 255), Frac(ox2, sh.ColPt(c2), 1023), Frac(oy2, sh.RowPt(r2), 255), c1, r1, c2, r2)
        End Function

        Private Shared Function Frac(ByVal off As Single, ByVal size As Single, ByVal full As Integer) As Integer
            If size <= 0 Then Return 0
            Return CInt(Math.Min(full, off / size * (full + 1)))
        End Function

        Private Sub Draw(ByVal ws As ISheet, ByVal dr As IDrawing, ByVal sh As RptSheet, ByVal d As RptDrawing)
            Dim b As RectangleF = sh.Bounds(d)
            Select Case d.Kind
                Case RptKind.Picture
                    dr.CreatePicture(Anchor(ws, sh, b), wb.AddPicture(d.Png, PictureType.PNG))
                Case RptKind.Polygon
                    DrawPolygon(ws, dr, sh, d, b)
                Case Else
                    If TypeOf dr Is XSSFDrawing Then
                        DrawXssf(DirectCast(dr, XSSFDrawing), d, DirectCast(Anchor(ws, sh, b), XSSFClientAnchor))
                    Else
                        DrawHssf(DirectCast(dr, HSSFPatriarch), d, DirectCast(Anchor(ws, sh, b), HSSFClientAnchor))
                    End If
            End Select
        End Sub

        Private Shared Function LineStyleOf(ByVal dash As Integer) As LineStyle
            Select Case dash
                Case 0 : Return LineStyle.None
                Case 2 : Return LineStyle.DotSys
                Case 3 : Return LineStyle.DashSys
                Case 4 : Return LineStyle.DotGel
                Case 5 : Return LineStyle.DashDotSys
                Case 6 : Return LineStyle.LongDashGel
                Case Else : Return LineStyle.Solid
            End Select
        End Function

        Private Sub DrawXssf(ByVal dr As XSSFDrawing, ByVal d As RptDrawing, ByVal a As XSSFClientAnchor)
            Dim s As XSSFSimpleShape = If(d.Kind = RptKind.Text, dr.CreateTextbox(a), dr.CreateSimpleShape(a))
            Select Case d.Kind
                Case RptKind.Line
                    s.ShapeType = CInt(ShapeTypes.Line)
                    Dim xf = s.GetCTShape().spPr.xfrm
                    xf.flipH = d.W < 0
                    xf.flipV = d.H < 0
                Case RptKind.Shape
                    s.ShapeType = d.ShapeType
                Case RptKind.Text
                    Dim t As New XSSFRichTextString(d.Text)
                    t.ApplyFont(Font(d.FontName, d.FontPoint, d.Bold, d.Underline, d.TextColor))
                    s.SetText(t)
                    s.WordWrap = d.Wrap
                    s.VerticalAlignment = If(d.VAlign = 1, VerticalAlignment.Top, If(d.VAlign = 2, VerticalAlignment.Center, VerticalAlignment.Bottom))
                    If d.HAlign <> 0 Then s.TextParagraphs(0).TextAlign = If(d.HAlign = 22, TextAlign.CENTER, If(d.HAlign = 23, TextAlign.RIGHT, TextAlign.LEFT))
                    If d.Turn = 1 Then s.TextDirection = TextDirection.STACKED
                    If d.Turn = 2 Then s.TextDirection = TextDirection.VERTICAL_270
                    If d.Turn = 3 Then s.TextDirection = TextDirection.VERTICAL
            End Select
            If d.Kind = RptKind.Text OrElse d.Dash = 0 Then
                s.LineStyle = LineStyle.None
            Else
                s.SetLineStyleColor(d.LineColor.R, d.LineColor.G, d.LineColor.B)
                s.LineWidth = Math.Max(0.25, d.LineWidth)
                s.LineStyle = LineStyleOf(d.Dash)
            End If
            If d.Fill.IsEmpty Then s.IsNoFill = True Else s.SetFillColor(d.Fill.R, d.Fill.G, d.Fill.B)
            If d.Kind = RptKind.Line AndAlso d.Dash <> 0 Then
                Dim ln = s.GetCTShape().spPr.ln
                If (d.StartArrow And 15) <> 0 Then ln.headEnd = ArrowOf(d.StartArrow)
                If (d.EndArrow And 15) <> 0 Then ln.tailEnd = ArrowOf(d.EndArrow)
            End If
        End Sub

        ''' <summary>矢印: 下位 4 ビットが形（1 三角, 2 開いた矢, 3 丸）、ビット 4～5 が長さ、6～7 が幅（1 小, 2 中, 3 大）</summary>
        Private Shared Function ArrowOf(ByVal a As Integer) As NPOI.OpenXmlFormats.Dml.CT_LineEndProperties
            Dim e As New NPOI.OpenXmlFormats.Dml.CT_LineEndProperties
            Select Case a And 15
                Case 2 : e.type = NPOI.OpenXmlFormats.Dml.ST_LineEndType.arrow
                Case 3 : e.type = NPOI.OpenXmlFormats.Dml.ST_LineEndType.oval
                Case Else : e.type = NPOI.OpenXmlFormats.Dml.ST_LineEndType.triangle
            End Select
            Dim l As Integer = (a >> 4) And 3, w As Integer = (a >> 6) And 3
            e.len = CType(If(l = 0, 1, l - 1), NPOI.OpenXmlFormats.Dml.ST_LineEndLength)
            e.w = CType(If(w = 0, 1, w - 1), NPOI.OpenXmlFormats.Dml.ST_LineEndWidth)
            Return e
        End Function

        Private Sub DrawHssf(ByVal dr As HSSFPatriarch, ByVal d As RptDrawing, ByVal a As HSSFClientAnchor)
            Dim s As HSSFSimpleShape
            If d.Kind = RptKind.Text Then
                Dim tb As HSSFTextbox = DirectCast(dr.CreateTextbox(a), HSSFTextbox)
                Dim t As New HSSFRichTextString(d.Text)
                t.ApplyFont(Font(d.FontName, d.FontPoint, d.Bold, d.Underline, d.TextColor))
                tb.String = t
                s = tb
            Else
                If d.Kind = RptKind.Line AndAlso (d.W < 0 Xor d.H < 0) Then a.SetAnchor(CShort(a.Col1), a.Row2, a.Dx1, a.Dy2, CShort(a.Col2), a.Row1, a.Dx2, a.Dy1)
                s = dr.CreateSimpleShape(a)
                s.ShapeType = If(d.Kind = RptKind.Line, HSSFSimpleShape.OBJECT_TYPE_LINE, If(d.ShapeType = 35, HSSFSimpleShape.OBJECT_TYPE_OVAL, HSSFSimpleShape.OBJECT_TYPE_RECTANGLE))
            End If
            If d.Kind = RptKind.Text OrElse d.Dash = 0 Then
                s.LineStyle = LineStyle.None
            Else
                s.SetLineStyleColor(d.LineColor.R, d.LineColor.G, d.LineColor.B)
                s.LineWidth = Math.Max(0.25, d.LineWidth)
                s.LineStyle = LineStyleOf(d.Dash)
            End If
            If d.Fill.IsEmpty Then s.IsNoFill = True Else s.SetFillColor(d.Fill.R, d.Fill.G, d.Fill.B)
        End Sub

        ''' <summary>塗った多角形: .xlsx は自由曲線、.xls は多角形の図形</summary>
        Private Sub DrawPolygon(ByVal ws As ISheet, ByVal dr As IDrawing, ByVal sh As RptSheet, ByVal d As RptDrawing, ByVal b As RectangleF)
            Dim x0 As Single = sh.ColLeft(d.Col) + d.X, y0 As Single = sh.RowTop(d.Row) + d.Y
            If TypeOf dr Is XSSFDrawing Then
                Dim bff As New BuildFreeForm()
                For Each p In d.Points
                    bff.AddNode(New NPOI.Util.Coords(CLng((x0 + p.X) * EmuPerPt), CLng((y0 + p.Y) * EmuPerPt)))
                Next
                bff.AddNode(New NPOI.Util.Coords(CLng((x0 + d.Points(0).X) * EmuPerPt), CLng((y0 + d.Points(0).Y) * EmuPerPt)))
                bff.Build()
                Dim s As XSSFFreeform = DirectCast(dr, XSSFDrawing).CreateFreeform(ws, bff)
                s.SetFillColor(d.Fill.R, d.Fill.G, d.Fill.B)
                s.LineStyle = LineStyle.None
            Else
                Dim s As HSSFPolygon = DirectCast(dr, HSSFPatriarch).CreatePolygon(Anchor(ws, sh, b))
                s.SetPolygonDrawArea(CInt(b.Width * 20) + 1, CInt(b.Height * 20) + 1)
                s.SetPoints(d.Points.Select(Function(p) CInt((x0 + p.X - b.Left) * 20)).ToArray(), d.Points.Select(Function(p) CInt((y0 + p.Y - b.Top) * 20)).ToArray())
                s.SetFillColor(d.Fill.R, d.Fill.G, d.Fill.B)
                s.LineStyle = LineStyle.None
            End If
        End Sub
    End Class

End Namespace
