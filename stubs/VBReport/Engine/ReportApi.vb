' 代役（stand-in）: VB-Report 部品の操作の共通部分（XlsxReport.dll / XlsReport.dll に同じくリンクする）。
' Pos のセル範囲、書式、キャンバス、Page（シートとブロック）、用紙設定、Option、Out（ファイル・プレビュー・印刷）、Start。
' 両系統（XlsxReport と Report）の型はこれを継いで、列挙型で違う所だけを足す。
Imports NPOI.SS.UserModel

Namespace XlsxReportLib

    ''' <summary>Pos(列1, 行1, 列2, 行2) のセル範囲。行は Page.Start からの相対で、Start の外ではシートの先頭から。</summary>
    Public Class RptRange
        Public ReadOnly Book As RptBook
        Public ReadOnly Sheet As RptSheet
        Public ReadOnly C1, R1, C2, R2 As Integer

        Public Sub New(ByVal book As RptBook, ByVal c1 As Integer, ByVal r1 As Integer, ByVal c2 As Integer, ByVal r2 As Integer)
            Me.Book = book
            Sheet = book.Sheet()
            Me.C1 = Math.Max(0, Math.Min(c1, c2)) : Me.C2 = Math.Max(0, Math.Max(c1, c2))
            Me.R1 = Math.Max(0, Math.Min(r1, r2) + Sheet.Origin) : Me.R2 = Math.Max(0, Math.Max(r1, r2) + Sheet.Origin)
        End Sub

        Public Iterator Function Cells() As IEnumerable(Of RptCell)
            For r As Integer = R1 To R2
                For c As Integer = C1 To C2
                    Yield Sheet.Cell(c, r)
                Next
            Next
        End Function

        ''' <summary>文字列として入れる</summary>
        Public WriteOnly Property Str As String
            Set(ByVal value As String)
                For Each c In Cells()
                    c.Text = value : c.IsNumber = False
                Next
            End Set
        End Property

        ''' <summary>値として入れる（数に読めれば数値のセル）</summary>
        Public WriteOnly Property Value As Object
            Set(ByVal value As Object)
                Dim s As String = If(value Is Nothing, "", value.ToString())
                For Each c In Cells()
                    c.Text = s : c.IsNumber = s <> "" AndAlso IsNumeric(s)
                Next
            End Set
        End Property

        ''' <summary>行の高さ（pt）。読むと先頭の行の高さ。</summary>
        Public Property RowHeight As Single
            Get
                Return Sheet.RowPt(R1)
            End Get
            Set(ByVal value As Single)
                For r As Integer = R1 To R2
                    Sheet.RowHeights(r) = Math.Max(0, value)
                Next
            End Set
        End Property

        ''' <summary>列の幅（文字数）</summary>
        Public WriteOnly Property ColWidth As Single
            Set(ByVal value As Single)
                For c As Integer = C1 To C2
                    Sheet.ColWidths(c) = Math.Max(0, value)
                Next
            End Set
        End Property

        ''' <summary>True でこのセルの行の前と列の前で改ページ（0 行目・0 列目は区切らない）</summary>
        Public WriteOnly Property Break As Boolean
            Set(ByVal value As Boolean)
                If value Then
                    If R1 > 0 Then Sheet.RowBreaks.Add(R1)
                    If C1 > 0 Then Sheet.ColBreaks.Add(C1)
                Else
                    Sheet.RowBreaks.Remove(R1) : Sheet.ColBreaks.Remove(C1)
                End If
            End Set
        End Property

        ''' <summary>範囲の値・書式・結合を消す（描いたものは残る）</summary>
        Public Sub Clear()
            For r As Integer = R1 To R2
                For c As Integer = C1 To C2
                    Sheet.Cells.Remove(RptSheet.Key(c, r))
                Next
            Next
            Sheet.Merges.RemoveAll(Function(m) m.IntersectsWith(New Rectangle(C1, R1, C2 - C1 + 1, R2 - R1 + 1)))
        End Sub

        Protected Function NewCanvas() As RptCanvas
            Return New RptCanvas(Book, Sheet, C1, R1)
        End Function
    End Class

    ''' <summary>Attr: 範囲の書式。色と罫線の値の形は系統ごとに違うので、その変換は継いだ型が受け持つ。</summary>
    Public Class RptAttr
        Protected ReadOnly Range As RptRange

        Public Sub New(ByVal range As RptRange)
            Me.Range = range
        End Sub

        Public WriteOnly Property FontName As String
            Set(ByVal value As String)
                For Each c In Range.Cells() : c.FontName = value : Next
            End Set
        End Property

        Public WriteOnly Property FontPoint As Single
            Set(ByVal value As Single)
                For Each c In Range.Cells() : c.FontPoint = value : Next
            End Set
        End Property

        ''' <summary>1 で太字、0 で標準</summary>
        Public WriteOnly Property FontStyle As Integer
            Set(ByVal value As Integer)
                For Each c In Range.Cells() : c.Bold = (value And 1) <> 0 : Next
            End Set
        End Property

        ''' <summary>0 で下線なし、それ以外で下線</summary>
        Public WriteOnly Property FontULine As Integer
            Set(ByVal value As Integer)
                For Each c In Range.Cells() : c.Underline = value <> 0 : Next
            End Set
        End Property

        ''' <summary>21 左, 22 中央, 23 右, 27 均等</summary>
        Public WriteOnly Property PosHorz As Integer
            Set(ByVal value As Integer)
                For Each c In Range.Cells() : c.HAlign = value : Next
            End Set
        End Property

        ''' <summary>1 上, 2 中央, 3 下</summary>
        Public WriteOnly Property PosVert As Integer
            Set(ByVal value As Integer)
                For Each c In Range.Cells() : c.VAlign = value : Next
            End Set
        End Property

        ''' <summary>折り返して表示</summary>
        Public WriteOnly Property OverReturn As Boolean
            Set(ByVal value As Boolean)
                For Each c In Range.Cells() : c.Wrap = value : Next
            End Set
        End Property

        ''' <summary>True で範囲を結合</summary>
        Public WriteOnly Property Joint As Boolean
            Set(ByVal value As Boolean)
                Dim r As New Rectangle(Range.C1, Range.R1, Range.C2 - Range.C1 + 1, Range.R2 - Range.R1 + 1)
                Range.Sheet.Merges.RemoveAll(Function(m) m.IntersectsWith(r))
                If value Then Range.Sheet.Merges.Add(r)
            End Set
        End Property

        Protected Sub SetFontColor(ByVal col As Color)
            For Each c In Range.Cells() : c.FontColor = col : Next
        End Sub

        ''' <summary>範囲の外枠</summary>
        Protected Sub SetBox(ByVal style As BorderStyle, ByVal col As Color)
            Dim ln As New RptLine With {.Style = style, .Color = col}
            For r As Integer = Range.R1 To Range.R2
                Range.Sheet.Cell(Range.C1, r).Borders(0) = ln
                Range.Sheet.Cell(Range.C2, r).Borders(2) = ln
            Next
            For c As Integer = Range.C1 To Range.C2
                Range.Sheet.Cell(c, Range.R1).Borders(1) = ln
                Range.Sheet.Cell(c, Range.R2).Borders(3) = ln
            Next
        End Sub

        ''' <summary>範囲の下辺</summary>
        Protected Sub SetBottom(ByVal style As BorderStyle, ByVal col As Color)
            For c As Integer = Range.C1 To Range.C2
                Range.Sheet.Cell(c, Range.R2).Borders(3) = New RptLine With {.Style = style, .Color = col}
            Next
        End Sub
    End Class

    ''' <summary>Canvas: 起点セルの左上からの座標（Option の単位）で絵・線・図形・文字を描く。
    ''' 現在位置と TextRect の枠は起点セルごとに残るので、Pos を取り直しても続けて描ける。</summary>
    Public Class RptCanvas
        Private ReadOnly book As RptBook
        Private ReadOnly sheet As RptSheet
        Private ReadOnly col, row As Integer

        Public Sub New(ByVal book As RptBook, ByVal sheet As RptSheet, ByVal col As Integer, ByVal row As Integer)
            Me.book = book
            Me.sheet = sheet
            Me.col = col
            Me.row = row
        End Sub

        Private Function Pen() As RptPen
            Dim p As RptPen = Nothing
            If Not sheet.Pens.TryGetValue(RptSheet.Key(col, row), p) Then
                p = New RptPen
                sheet.Pens(RptSheet.Key(col, row)) = p
            End If
            Return p
        End Function

        Private Function Add(ByVal d As RptDrawing) As RptDrawing
            d.Col = col : d.Row = row
            sheet.Drawings.Add(d)
            Return d
        End Function

        ''' <summary>絵（stdole の絵ならその Handle のビットマップ）を写し取って置く。stretch が False なら縦横比を保って枠に収める。</summary>
        Public Sub Draw(ByVal pic As Object, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double,
                        Optional ByVal stretch As Boolean = True, Optional ByVal reserved1 As Object = Nothing, Optional ByVal reserved2 As Object = Nothing)
            Dim img As Image = Nothing
            Try
                img = If(TypeOf pic Is Image, CType(DirectCast(pic, Image).Clone(), Image), Image.FromHbitmap(New IntPtr(CInt(pic.Handle))))
                Dim r As New RectangleF(book.ToPt(x), book.ToPt(y), book.ToPt(w), book.ToPt(h))
                If Not stretch AndAlso img.Width > 0 AndAlso img.Height > 0 Then
                    Dim k As Single = Math.Min(r.Width / img.Width, r.Height / img.Height)
                    r = New RectangleF(r.X + (r.Width - img.Width * k) / 2, r.Y + (r.Height - img.Height * k) / 2, img.Width * k, img.Height * k)
                End If
                Using ms As New IO.MemoryStream
                    img.Save(ms, Imaging.ImageFormat.Png)
                    Add(New RptDrawing With {.Kind = RptKind.Picture, .X = r.X, .Y = r.Y, .W = r.Width, .H = r.Height, .Png = ms.ToArray()})
                End Using
            Catch ex As Exception
                book.SetError(481, "絵を描けません。" & ex.Message)
            Finally
                If img IsNot Nothing Then img.Dispose()
            End Try
        End Sub

        ''' <summary>現在位置を移す。arrow は次の線の始点の矢印。</summary>
        Public Sub MoveTo(ByVal x As Double, ByVal y As Double, Optional ByVal arrow As Integer = 0)
            Dim p As RptPen = Pen()
            p.Pos = New PointF(book.ToPt(x), book.ToPt(y))
            p.Arrow = arrow
            p.Path.Clear()
            p.Path.Add(p.Pos)
            p.PathFirst = sheet.Drawings.Count
            p.LastShape = Nothing
        End Sub

        ''' <summary>現在位置から線を引く。style は 0 線なし・1 実線ほか、width は twip、color は RGB。</summary>
        Public Sub LineTo(ByVal x As Double, ByVal y As Double, Optional ByVal style As Integer = 1, Optional ByVal width As Single = 0,
                          Optional ByVal color As Integer = 0, Optional ByVal reserved As Object = Nothing, Optional ByVal arrow As Integer = 0)
            Dim p As RptPen = Pen(), e As New PointF(book.ToPt(x), book.ToPt(y))
            Add(New RptDrawing With {.Kind = RptKind.Line, .X = p.Pos.X, .Y = p.Pos.Y, .W = e.X - p.Pos.X, .H = e.Y - p.Pos.Y,
                .Dash = style, .LineWidth = width / 20.0F, .LineColor = RgbColor(color), .StartArrow = p.Arrow, .EndArrow = arrow})
            If p.PathFirst < 0 Then p.PathFirst = sheet.Drawings.Count - 1 : p.Path.Add(p.Pos)
            p.Path.Add(e)
            p.Pos = e
            p.Arrow = 0
            p.LastShape = Nothing
        End Sub

        ''' <summary>直前の図形か、MoveTo から引いた線で囲んだ形を塗る。translucent は半透明。</summary>
        Public Sub FillColor(ByVal color As Integer, Optional ByVal translucent As Boolean = False)
            Dim p As RptPen = Pen(), c As Color = RgbColor(color)
            If translucent Then c = System.Drawing.Color.FromArgb(128, c)
            If p.LastShape IsNot Nothing Then
                p.LastShape.Fill = c
            ElseIf p.Path.Count >= 3 Then
                Dim minX As Single = p.Path.Min(Function(q) q.X), minY As Single = p.Path.Min(Function(q) q.Y)
                Dim d As New RptDrawing With {.Kind = RptKind.Polygon, .Col = col, .Row = row, .X = minX, .Y = minY,
                    .W = p.Path.Max(Function(q) q.X) - minX, .H = p.Path.Max(Function(q) q.Y) - minY, .Fill = c, .Dash = 0,
                    .Points = p.Path.Select(Function(q) New PointF(q.X - minX, q.Y - minY)).ToArray()}
                sheet.Drawings.Insert(Math.Min(Math.Max(0, p.PathFirst), sheet.Drawings.Count), d)
            End If
        End Sub

        ''' <summary>図形（shapeType は NPOI ShapeTypes の番号）。width は twip。</summary>
        Public Sub Shape(ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double, ByVal shapeType As Integer,
                         Optional ByVal style As Integer = 1, Optional ByVal width As Single = 0, Optional ByVal color As Integer = 0,
                         Optional ByVal reserved1 As Object = Nothing, Optional ByVal reserved2 As Object = Nothing, Optional ByVal adjust As Object = Nothing)
            Pen().LastShape = Add(New RptDrawing With {.Kind = RptKind.Shape, .ShapeType = shapeType, .X = book.ToPt(x), .Y = book.ToPt(y),
                .W = book.ToPt(w), .H = book.ToPt(h), .Dash = style, .LineWidth = width / 20.0F, .LineColor = RgbColor(color)})
        End Sub

        ''' <summary>次の TextOut2 の枠と配置。horz は 21～27（上位バイトに縦 1～3 も入れられる）、vert は 1～3（0 なら horz の上位バイト）、turn は文字の向き。</summary>
        Public Sub TextRect(ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double, ByVal horz As Integer, ByVal vert As Integer,
                            Optional ByVal turn As Integer = 0, Optional ByVal wrap As Boolean = False)
            Pen().TextBox = New RptDrawing With {.Kind = RptKind.Text, .X = book.ToPt(x), .Y = book.ToPt(y), .W = book.ToPt(w), .H = book.ToPt(h),
                .HAlign = horz And &HFF, .VAlign = If(vert >= 1 AndAlso vert <= 3, vert, (horz >> 8) And &HF), .Turn = turn, .Wrap = wrap}
        End Sub

        ''' <summary>TextRect の枠に文字を書く。weight 1 で太字、uline 0 以外で下線、color は RGB。</summary>
        Public Sub TextOut2(ByVal text As String, ByVal fontName As String, ByVal size As Single, ByVal weight As Integer, ByVal uline As Integer, ByVal color As Integer)
            Dim p As RptPen = Pen()
            Dim t As RptDrawing = If(p.TextBox, New RptDrawing With {.Kind = RptKind.Text, .W = 0, .H = 0})
            p.TextBox = Nothing
            If t.W <= 0 OrElse t.H <= 0 Then
                Dim s As SizeF = Measure(text, fontName, size, weight = 1)
                t.W = s.Width : t.H = s.Height
            End If
            t.Text = text : t.FontName = fontName : t.FontPoint = size : t.Bold = (weight And 1) <> 0 : t.Underline = uline <> 0
            t.TextColor = RgbColor(color)
            Add(t)
        End Sub

        ''' <summary>(x, y) から文字を書く。bold 1 で太字。</summary>
        Public Sub TextOut(ByVal x As Double, ByVal y As Double, ByVal text As String, ByVal fontName As String, ByVal size As Single,
                           ByVal bold As Integer, ByVal uline As Integer, ByVal color As Integer)
            Dim s As SizeF = Measure(text, fontName, size, bold = 1)
            Add(New RptDrawing With {.Kind = RptKind.Text, .X = book.ToPt(x), .Y = book.ToPt(y), .W = s.Width, .H = s.Height, .Text = text,
                .FontName = fontName, .FontPoint = size, .Bold = (bold And 1) <> 0, .Underline = uline <> 0, .TextColor = RgbColor(color)})
        End Sub

        ''' <summary>文字の大きさ（pt）</summary>
        Private Shared Function Measure(ByVal text As String, ByVal fontName As String, ByVal size As Single, ByVal bold As Boolean) As SizeF
            Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp),
                  f As New Font(If(fontName, "Arial"), Math.Max(1, size), If(bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point)
                g.PageUnit = GraphicsUnit.Point
                Dim s As SizeF = g.MeasureString(If(text, ""), f)
                Return New SizeF(s.Width + 4, s.Height)
            End Using
        End Function

        ''' <summary>VB の RGB 値（&amp;HBBGGRR）。負の値は自動（黒）、&amp;H80000000 台はシステムの色。</summary>
        Public Shared Function RgbColor(ByVal value As Integer) As Color
            If value < 0 AndAlso (value And &H7FFFFF00) = 0 Then Return ColorTranslator.FromOle(value)
            If value < 0 Then Return Color.Black
            Return Color.FromArgb(value And &HFF, (value >> 8) And &HFF, (value >> 16) And &HFF)
        End Function
    End Class

    ''' <summary>Page.Attr: 開いているシートの用紙設定（Begin の前なら次のシートの既定値）</summary>
    Public Class RptPageAttr
        Protected ReadOnly Book As RptBook

        Public Sub New(ByVal book As RptBook)
            Me.Book = book
        End Sub

        ''' <summary>余白（mm）: 左, 右, 上, 下, ヘッダー, フッター</summary>
        Public Sub Margin(ByVal left As Double, ByVal right As Double, ByVal top As Double, ByVal bottom As Double,
                          Optional ByVal header As Object = Nothing, Optional ByVal footer As Object = Nothing)
            Dim m() As Single = Book.Setup().Margin
            m(0) = CSng(Math.Max(0, left)) : m(1) = CSng(Math.Max(0, right)) : m(2) = CSng(Math.Max(0, top)) : m(3) = CSng(Math.Max(0, bottom))
            If header IsNot Nothing AndAlso IsNumeric(header) Then m(4) = CSng(Math.Max(0, CDbl(header)))
            If footer IsNot Nothing AndAlso IsNumeric(footer) Then m(5) = CSng(Math.Max(0, CDbl(footer)))
        End Sub

        ''' <summary>用紙の向きと用紙番号（省略か 0 ならそのまま）。プログラムは縦の頁（FlagTY 0、210×297 mm）に 2
        ''' （XLSX_ORIENTATION_LANDSCAPE）を、横の頁と袋とじの 2 頁並びの紙に 0 か XO_PORT を渡すので、2 で縦、ほかは横。</summary>
        Public Sub Size(ByVal orientation As Integer, Optional ByVal reserved As Object = Nothing, Optional ByVal paper As Integer = 0)
            Book.Setup().Landscape = orientation <> 2
            If paper > 0 Then Book.Setup().Paper = paper
        End Sub

        ''' <summary>任意の用紙（mm）。紙を持つプリンターで、その大きさの紙がなければ ErrorNo 5。</summary>
        Public Sub SizeFree(ByVal height As Double, ByVal width As Double, Optional ByVal name As String = "")
            If height <= 0 OrElse width <= 0 Then
                Book.SetError(5, "用紙の大きさが正しくありません。")
                Return
            End If
            Try
                Dim ps As New Printing.PrinterSettings With {.PrinterName = Book.PrinterName}
                If ps.IsValid AndAlso ps.PaperSizes.Count > 0 AndAlso Not ps.PaperSizes.Cast(Of Printing.PaperSize)().Any(
                        Function(p) Math.Abs(p.Width * 0.254 - width) < 1 AndAlso Math.Abs(p.Height * 0.254 - height) < 1) Then
                    Book.SetError(5, "プリンター """ & Book.PrinterName & """ にこの大きさの用紙がありません。")
                End If
            Catch ex As Exception
            End Try
            Dim s As RptPageSetup = Book.Setup()
            s.Paper = 256 : s.FreeH = CSng(height) : s.FreeW = CSng(width) : s.FreeName = If(name, "")
        End Sub

        ''' <summary>0 なし, 1 水平, 2 垂直, 3 両方</summary>
        Public WriteOnly Property Center As Integer
            Set(ByVal value As Integer)
                Book.Setup().CenterH = (value And 1) <> 0
                Book.Setup().CenterV = (value And 2) <> 0
            End Set
        End Property

        ''' <summary>0 下へ進んでから右へ、1 右へ進んでから下へ</summary>
        Public WriteOnly Property PageOrder As Integer
            Set(ByVal value As Integer)
                Book.Setup().OverThenDown = value = 1
            End Set
        End Property

        ''' <summary>ヘッダー（左, 中央, 右）。省略した所はそのまま。</summary>
        Public Sub Header(Optional ByVal left As Object = Nothing, Optional ByVal center As Object = Nothing, Optional ByVal right As Object = Nothing)
            SetParts(Book.Setup().Header, left, center, right)
        End Sub

        Public Sub Footer(Optional ByVal left As Object = Nothing, Optional ByVal center As Object = Nothing, Optional ByVal right As Object = Nothing)
            SetParts(Book.Setup().Footer, left, center, right)
        End Sub

        Private Shared Sub SetParts(ByVal parts() As String, ByVal ParamArray values() As Object)
            For i As Integer = 0 To 2
                If values(i) IsNot Nothing AndAlso TypeOf values(i) IsNot Reflection.Missing Then parts(i) = values(i).ToString()
            Next
        End Sub
    End Class

    ''' <summary>Page: シートを開いて閉じ、シートの中でブロック（Start ～ Next）を縦に積む</summary>
    Public Class RptPage
        Protected ReadOnly Book As RptBook

        Public Sub New(ByVal book As RptBook)
            Me.Book = book
        End Sub

        ''' <summary>新しいシートを開く（名は Page.Name で付け直せる）</summary>
        Public Sub Begin(ByVal sheetName As String, Optional ByVal pageId As Object = Nothing)
            Book.EndSheet()
            Book.BeginSheet(If(String.IsNullOrEmpty(sheetName), "sheet1", sheetName))
        End Sub

        Public Sub [End]()
            Book.EndSheet()
        End Sub

        ''' <summary>開いているシートの名前（ほかのシートと同じなら後ろに番号を付ける）</summary>
        Public WriteOnly Property Name As String
            Set(ByVal value As String)
                Dim sh As RptSheet = Book.Sheet()
                sh.Name = Book.UniqueName(value, sh)
            End Set
        End Property

        ''' <summary>rows 行のブロックを次の位置から始める。ブロックの行はシート先頭の rows 行の高さ、結合とセルの書式
        ''' （フォント・配置・折り返し・罫線）を受け継ぐ。値と描いたものは受け継がない。</summary>
        Public Sub Start(ByVal count As Integer, ByVal rows As Integer)
            Dim sh As RptSheet = Book.Sheet()
            sh.Origin = sh.NextRow
            sh.BlockRows = Math.Max(0, rows)
            If sh.Origin = 0 Then Exit Sub
            For r As Integer = 0 To sh.BlockRows - 1
                Dim h As Single
                If Not sh.RowHeights.ContainsKey(sh.Origin + r) AndAlso sh.RowHeights.TryGetValue(r, h) Then sh.RowHeights(sh.Origin + r) = h
            Next
            For Each kv In sh.Cells.Where(Function(x) x.Key \ 65536 < sh.BlockRows).ToList()
                Dim col As Integer = CInt(kv.Key Mod 65536), row As Integer = CInt(kv.Key \ 65536) + sh.Origin
                If sh.Cells.ContainsKey(RptSheet.Key(col, row)) Then Continue For
                Dim s As RptCell = kv.Value, c As RptCell = sh.Cell(col, row)
                c.FontName = s.FontName : c.FontPoint = s.FontPoint : c.Bold = s.Bold : c.Underline = s.Underline : c.Wrap = s.Wrap
                c.FontColor = s.FontColor : c.HAlign = s.HAlign : c.VAlign = s.VAlign
                s.Borders.CopyTo(c.Borders, 0)
            Next
            For Each m In sh.Merges.Where(Function(x) x.Bottom <= sh.BlockRows).ToList()
                m.Offset(0, sh.Origin)
                If Not sh.Merges.Any(Function(x) x.IntersectsWith(m)) Then sh.Merges.Add(m)
            Next
        End Sub

        ''' <summary>ブロックを閉じて次の位置へ進む。newPage が True ならそこで改ページ。</summary>
        Public Sub [Next](Optional ByVal newPage As Boolean = True)
            Dim sh As RptSheet = Book.Sheet()
            sh.NextRow = sh.Origin + sh.BlockRows
            If newPage AndAlso sh.NextRow > 0 Then sh.RowBreaks.Add(sh.NextRow)
            sh.Origin = 0
        End Sub

        Public ReadOnly Property TotalCount As Integer
            Get
                Return Book.Pages().Count
            End Get
        End Property
    End Class

    ''' <summary>Option: 表示と出力の設定。値は覚えておき、ViewPage と ViewZoom はプレビューを描き直す。</summary>
    Public Class RptOption
        Protected ReadOnly Book As RptBook

        Public Sub New(ByVal book As RptBook)
            Me.Book = book
        End Sub

        Public Property ViewPage As Integer
            Get
                Return Book.ViewPage
            End Get
            Set(ByVal value As Integer)
                Book.ViewPage = value
                Book.RaiseChanged()
            End Set
        End Property

        ''' <summary>% で読む: 合わせ方（20 未満）の間は、ページを画面に描いている %</summary>
        Public Property ViewZoom As Integer
            Get
                Return If(Book.ViewZoom < 20 AndAlso Book.ShownZoom IsNot Nothing, Book.ShownZoom(), Book.ViewZoom)
            End Get
            Set(ByVal value As Integer)
                Book.ViewZoom = value
                Book.RaiseChanged()
            End Set
        End Property

        ''' <summary>余白の枠を表示する</summary>
        Public WriteOnly Property DspMarginArea As Boolean
            Set(ByVal value As Boolean)
                Book.DspMarginArea = value
                Book.RaiseChanged()
            End Set
        End Property

        ''' <summary>ページに収まるよう縮める</summary>
        Public WriteOnly Property OverFit As Boolean
            Set(ByVal value As Boolean)
                Book.OverFit = value
            End Set
        End Property

        Public WriteOnly Property ProgressDialog As Boolean
            Set(ByVal value As Boolean)
                Book.ProgressDialog = value
            End Set
        End Property

        Public WriteOnly Property ViewCaption As String
            Set(ByVal value As String)
                Book.ViewCaption = value
            End Set
        End Property

        Public WriteOnly Property ViewSaveButtonHide As Boolean
            Set(ByVal value As Boolean)
                Book.ViewSaveButtonHide = value
            End Set
        End Property

        ''' <summary>出力先のプリンター。showDialog なら printerName と部数を入れた印刷のダイアログを出し、OK で選ばれた
        ''' プリンターと部数を取って True（キャンセルは False）。そうでなければ、入っているプリンターの名前なら選んで True。</summary>
        Public Function SetPrinter(ByVal showDialog As Boolean, ByVal printerName As String) As Boolean
            If showDialog Then
                Using dlg As New PrintDialog
                    dlg.PrinterSettings = New Printing.PrinterSettings With {.PrinterName = printerName, .Copies = CShort(Math.Max(1, Book.Copies))}
                    If dlg.ShowDialog() <> DialogResult.OK Then Return False
                    Book.PrinterName = dlg.PrinterSettings.PrinterName
                    Book.Copies = dlg.PrinterSettings.Copies
                    Return True
                End Using
            End If
            For Each p As String In Printing.PrinterSettings.InstalledPrinters
                If p = printerName Then
                    Book.PrinterName = p
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    ''' <summary>Out: ファイル、プレビュー、印刷</summary>
    Public Class RptOut
        Private ReadOnly book As RptBook

        Public Sub New(ByVal book As RptBook)
            Me.book = book
        End Sub

        Public Sub File(ByVal path As String)
            book.WriteFile(path)
        End Sub

        ''' <summary>ページを作り直してコントロールに ViewPage を表示する（作る途中の ErrorNo はそのまま残る）</summary>
        Public Sub PreView()
            book.EndSheet()
            book.RaiseChanged()
        End Sub

        ''' <summary>印刷: ページ範囲（"1-3,5" の形）のページを、選ばれたプリンターへ部数・色（ColorMode 1 でモノクロ）・両面（Duplex）を付けて System.Drawing.Printing で送る。
        ''' ページはプレビューと同じに描き、1 ページごとに進み具合（Progress）を知らせる。範囲が読めないかページがなければ ErrorNo 5。</summary>
        Public Sub DoPrint(ByVal docName As String, ByVal pageRange As String, Optional ByVal copies As Object = Nothing)
            book.ClearError()
            book.EndSheet()
            Dim all As List(Of RptPageArea) = book.Pages(), total As Integer = all.Count, pages As New List(Of Integer)
            For Each part In If(pageRange, "").Split(","c)
                Dim ab() As String = part.Split("-"c)
                Dim a As Integer, b As Integer
                If part.Trim() = "" OrElse ab.Length > 2 OrElse Not Integer.TryParse(ab(0), a) OrElse Not Integer.TryParse(ab(ab.Length - 1), b) OrElse a < 1 OrElse b < a OrElse b > total Then
                    book.SetError(5, "印刷するページ """ & pageRange & """ が正しくありません。")
                    Return
                End If
                pages.AddRange(Enumerable.Range(a, b - a + 1))
            Next
            Dim n As Integer = If(copies Is Nothing OrElse TypeOf copies Is Reflection.Missing, book.Copies, CInt(copies))
            Dim k As Integer = 0
            Using doc As New Printing.PrintDocument
                doc.DocumentName = docName
                doc.PrinterSettings.PrinterName = book.PrinterName
                doc.PrinterSettings.Copies = CShort(Math.Max(1, n))
                doc.PrinterSettings.Duplex = CType(book.Duplex, Printing.Duplex)
                doc.DefaultPageSettings.Color = book.ColorMode <> 1
                ' 紙と向きは最初のページのもの
                Dim first As RptPageSetup = all(pages(0) - 1).Sheet.Setup, paper As SizeF = first.PaperMm()
                If first.Landscape Then paper = New SizeF(paper.Height, paper.Width)
                doc.DefaultPageSettings.Landscape = first.Landscape
                doc.DefaultPageSettings.PaperSize = New Printing.PaperSize("", CInt(paper.Width / 0.254), CInt(paper.Height / 0.254))
                AddHandler doc.PrintPage,
                    Sub(sender, e)
                        ' プレビューと同じ描き方で 200 dpi の画像に描いてから紙に置く（libgdiplus の PostScript は変換した座標の文字を正しく置かない）
                        Dim area As RptPageArea = all(pages(k) - 1), mm As SizeF = area.Sheet.Setup.PaperMm(), px As Single = 200 / 25.4F
                        Using bmp As New Bitmap(CInt(mm.Width * px), CInt(mm.Height * px)), g As Graphics = Graphics.FromImage(bmp)
                            g.PageUnit = GraphicsUnit.Pixel
                            g.ScaleTransform(px, px)
                            RptPainter.PaintPage(g, area, pages(k), total, False, book.OverFit)
                            e.Graphics.PageUnit = GraphicsUnit.Millimeter
                            e.Graphics.DrawImage(bmp, 0, 0, mm.Width, mm.Height)
                        End Using
                        k += 1
                        e.HasMorePages = Not book.RaiseProgress(k, pages.Count) AndAlso k < pages.Count
                    End Sub
                doc.Print()
            End Using
        End Sub
    End Class

    Public Class RptStart
        Private ReadOnly book As RptBook

        Public Sub New(ByVal book As RptBook)
            Me.book = book
        End Sub

        ''' <summary>新しい帳票を始める。2007 以降は .xlsx、それより前は .xls を書く。</summary>
        Public Sub Create(ByVal version As Integer)
            book.Create(version)
            book.RaiseChanged()
        End Sub
    End Class

End Namespace
