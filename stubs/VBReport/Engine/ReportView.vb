' 代役（stand-in）: VB-Report 部品のプレビュー画面（ActiveX コントロールの代わりの普通の Control。XlsxReport.dll / XlsReport.dll にリンク）。
' Option.ViewPage のページ 1 枚を Option.ViewZoom の倍率で、紙・セルの文字と罫線・描いたもの・ヘッダーとフッターだけの素朴な形で描く。
' 本物の描画エンジンは作らない。
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions

Namespace XlsxReportLib

    Public Class RptView
        Inherits ScrollableControl
        Implements ISupportInitialize

        Public ReadOnly Book As New RptBook

        Public Sub New()
            DoubleBuffered = True
            AutoScroll = True
            BackColor = SystemColors.AppWorkspace
            AddHandler Book.Changed, AddressOf BookChanged
            Book.ShownZoom = Function()
                                 Dim pages = Book.Pages()
                                 Dim setup = If(pages.Count = 0, Book.Defaults, pages(Math.Max(1, Math.Min(pages.Count, Book.ViewPage)) - 1).Sheet.Setup)
                                 Return CInt(Scale(setup.PaperMm()) * 2540 / 96)
                             End Function
        End Sub

        ''' <summary>デザイナーが入れる ActiveX の保存状態。覚えておくだけ。</summary>
        Public Property OcxState As AxHost.State

        ''' <summary>
        ''' Both initialization hooks are empty, so nothing is held back until EndInit; AxHost, the
        ''' base of a designer-generated ActiveX wrapper, uses this pair to delay creating the
        ''' control until its properties are set.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Private Sub BookChanged()
            Dim pages = Book.Pages()
            Dim sz As Size = Size.Empty
            If pages.Count > 0 AndAlso Book.ViewZoom >= 20 Then
                Dim p As SizeF = pages(Math.Max(1, Math.Min(pages.Count, Book.ViewPage)) - 1).Sheet.Setup.PaperMm()
                Dim k As Single = Scale(p)
                sz = New Size(CInt(p.Width * k) + 20, CInt(p.Height * k) + 20)
            End If
            AutoScrollMinSize = sz
            Invalidate()
        End Sub

        ''' <summary>1 mm の画面上のピクセル数</summary>
        Private Shadows Function Scale(ByVal paper As SizeF) As Single
            Dim full As Single = 96 / 25.4F
            Dim w As Single = Math.Max(1, ClientSize.Width - 20), h As Single = Math.Max(1, ClientSize.Height - 20)
            Select Case Book.ViewZoom
                Case Is >= 20 : Return full * Book.ViewZoom / 100
                Case -2 : Return w / paper.Width
                Case -3 : Return h / paper.Height
                Case Else : Return Math.Min(w / paper.Width, h / paper.Height)
            End Select
        End Function

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim pages = Book.Pages()
            If pages.Count = 0 Then Return
            Dim no As Integer = Math.Max(1, Math.Min(pages.Count, Book.ViewPage))
            Dim area As RptPageArea = pages(no - 1)
            Dim paper As SizeF = area.Sheet.Setup.PaperMm(), k As Single = Scale(paper)
            Dim g As Graphics = e.Graphics
            Dim x As Single = Math.Max(10, (ClientSize.Width - paper.Width * k) / 2) + AutoScrollPosition.X
            Dim y As Single = Math.Max(10, (ClientSize.Height - paper.Height * k) / 2) + AutoScrollPosition.Y
            g.TranslateTransform(x, y)
            g.ScaleTransform(k, k)
            g.PageUnit = GraphicsUnit.Pixel
            RptPainter.PaintPage(g, area, no, pages.Count, Book.DspMarginArea, Book.OverFit)
        End Sub
    End Class

    ''' <summary>ページ 1 枚を mm の座標で描く</summary>
    Public Class RptPainter
        Private Const MmPerPt As Single = 25.4F / 72

        Public Shared Sub PaintPage(ByVal g As Graphics, ByVal a As RptPageArea, ByVal pageNo As Integer, ByVal pageCount As Integer, ByVal showMargin As Boolean, ByVal fit As Boolean)
            Dim sh As RptSheet = a.Sheet, s As RptPageSetup = sh.Setup
            Dim paper As SizeF = s.PaperMm()
            g.FillRectangle(Brushes.White, 0, 0, paper.Width, paper.Height)
            g.DrawRectangle(New Pen(Color.Black, 0), 0, 0, paper.Width, paper.Height)
            Dim printable As RectangleF = RectangleF.FromLTRB(s.Margin(0), s.Margin(2), paper.Width - s.Margin(1), paper.Height - s.Margin(3))
            If showMargin Then
                Using p As New Pen(Color.Gray, 0) With {.DashStyle = DashStyle.Dot}
                    g.DrawRectangle(p, printable.X, printable.Y, printable.Width, printable.Height)
                End Using
            End If
            HeaderFooter(g, s.Header, s.Margin(4), paper, False, pageNo, pageCount)
            HeaderFooter(g, s.Footer, paper.Height - s.Margin(5), paper, True, pageNo, pageCount)

            Dim left As Single = sh.ColLeft(a.Col1), top As Single = sh.RowTop(a.Row1)
            Dim w As Single = sh.ColLeft(a.Col2 + 1) - left, h As Single = sh.RowTop(a.Row2 + 1) - top
            Dim k As Single = MmPerPt
            If fit AndAlso w > 0 AndAlso h > 0 Then k = Math.Min(k, Math.Min(printable.Width / w, printable.Height / h))
            Dim ox As Single = printable.X + If(s.CenterH, (printable.Width - w * k) / 2, 0)
            Dim oy As Single = printable.Y + If(s.CenterV, (printable.Height - h * k) / 2, 0)
            Dim state As GraphicsState = g.Save()
            g.SetClip(New RectangleF(ox, oy, w * k, h * k))
            g.TranslateTransform(ox, oy)
            g.ScaleTransform(k, k)
            g.TranslateTransform(-left, -top)
            Cells(g, sh, a)
            For Each d In sh.Drawings
                Drawing(g, sh, d)
            Next
            g.Restore(state)
        End Sub

        Private Shared Sub Cells(ByVal g As Graphics, ByVal sh As RptSheet, ByVal a As RptPageArea)
            For Each kv In sh.Cells
                Dim r As Integer = CInt(kv.Key \ 65536), c As Integer = CInt(kv.Key Mod 65536)
                If r < a.Row1 OrElse r > a.Row2 OrElse c < a.Col1 OrElse c > a.Col2 Then Continue For
                Dim cell As RptCell = kv.Value
                Dim box As New RectangleF(sh.ColLeft(c), sh.RowTop(r), sh.ColPt(c), sh.RowPt(r))
                For i As Integer = 0 To 3
                    Dim b As RptLine = cell.Borders(i)
                    If b.Style = NPOI.SS.UserModel.BorderStyle.None Then Continue For
                    ' Only the width follows the border style. Dashed, dotted, double and hairline
                    ' borders, which Excel draws with their own pattern, all come out here as one
                    ' solid line.
                    Dim wpt As Single = If(b.Style = NPOI.SS.UserModel.BorderStyle.Thick, 2.25F, If(b.Style = NPOI.SS.UserModel.BorderStyle.Medium, 1.5F, 0.75F))
                    Using p As New Pen(b.Color, wpt)
                        Select Case i
                            Case 0 : g.DrawLine(p, box.Left, box.Top, box.Left, box.Bottom)
                            Case 1 : g.DrawLine(p, box.Left, box.Top, box.Right, box.Top)
                            Case 2 : g.DrawLine(p, box.Right, box.Top, box.Right, box.Bottom)
                            Case 3 : g.DrawLine(p, box.Left, box.Bottom, box.Right, box.Bottom)
                        End Select
                    End Using
                Next
                If String.IsNullOrEmpty(cell.Text) Then Continue For
                Dim m As Rectangle = sh.Merges.FirstOrDefault(Function(x) x.Contains(c, r))
                If Not m.IsEmpty Then
                    If m.X <> c OrElse m.Y <> r Then Continue For
                    box = RectangleF.FromLTRB(sh.ColLeft(m.X), sh.RowTop(m.Y), sh.ColLeft(m.Right), sh.RowTop(m.Bottom))
                End If
                ' GDI+ clips the string to this box, so unwrapped text longer than the cell is cut
                ' off at the cell edge. Excel instead lets such text run into empty neighbouring
                ' cells.
                Text(g, cell.Text, box, cell.FontName, cell.FontPoint, cell.Bold, cell.Underline, cell.FontColor, cell.HAlign, If(cell.VAlign = 0, 3, cell.VAlign), cell.Wrap, 0)
            Next
        End Sub

        Private Shared Sub Drawing(ByVal g As Graphics, ByVal sh As RptSheet, ByVal d As RptDrawing)
            Dim x As Single = sh.ColLeft(d.Col) + d.X, y As Single = sh.RowTop(d.Row) + d.Y
            Dim b As RectangleF = sh.Bounds(d)
            Using p As New Pen(d.LineColor, Math.Max(0.25F, d.LineWidth))
                p.DashStyle = If(d.Dash = 2 OrElse d.Dash = 4, DashStyle.Dot, If(d.Dash = 3 OrElse d.Dash = 6, DashStyle.Dash, If(d.Dash = 5, DashStyle.DashDot, DashStyle.Solid)))
                ' Any non-zero arrow type gets the same filled 4 x 4 cap. The length and width
                ' bits are ignored, and the open-arrow and oval heads that Excel draws differently
                ' are not shown.
                If d.StartArrow And 15 Then p.CustomStartCap = New AdjustableArrowCap(4, 4)
                If d.EndArrow And 15 Then p.CustomEndCap = New AdjustableArrowCap(4, 4)
                Select Case d.Kind
                    Case RptKind.Picture
                        Using ms As New IO.MemoryStream(d.Png), img As Image = Image.FromStream(ms)
                            g.DrawImage(img, b)
                        End Using
                    Case RptKind.Line
                        If d.Dash <> 0 Then g.DrawLine(p, x, y, x + d.W, y + d.H)
                    Case RptKind.Polygon
                        Using br As New SolidBrush(d.Fill)
                            g.FillPolygon(br, d.Points.Select(Function(q) New PointF(x + q.X, y + q.Y)).ToArray())
                        End Using
                    Case RptKind.Shape
                        If Not d.Fill.IsEmpty Then
                            Using br As New SolidBrush(d.Fill)
                                If d.ShapeType = 35 Then g.FillEllipse(br, b) Else g.FillRectangle(br, b)
                            End Using
                        End If
                        If d.Dash <> 0 Then
                            Select Case d.ShapeType
                                Case 35 : g.DrawEllipse(p, b)
                                Case 90, 92 : g.DrawLines(p, {New PointF(b.Right, b.Top), New PointF(b.Left, b.Top), New PointF(b.Left, b.Bottom), New PointF(b.Right, b.Bottom)})
                                Case 94
                                    g.DrawLines(p, {New PointF(b.Left + b.Width / 8, b.Top), New PointF(b.Left, b.Top), New PointF(b.Left, b.Bottom), New PointF(b.Left + b.Width / 8, b.Bottom)})
                                    g.DrawLines(p, {New PointF(b.Right - b.Width / 8, b.Top), New PointF(b.Right, b.Top), New PointF(b.Right, b.Bottom), New PointF(b.Right - b.Width / 8, b.Bottom)})
                                Case Else : g.DrawRectangle(p, b.X, b.Y, b.Width, b.Height)
                            End Select
                        End If
                    Case RptKind.Text
                        Text(g, d.Text, b, d.FontName, d.FontPoint, d.Bold, d.Underline, d.TextColor, d.HAlign, d.VAlign, d.Wrap, d.Turn)
                End Select
            End Using
        End Sub

        ''' <summary>文字を枠の中に配置して書く（pt の座標）</summary>
        Private Shared Sub Text(ByVal g As Graphics, ByVal s As String, ByVal box As RectangleF, ByVal fontName As String, ByVal size As Single,
                                ByVal bold As Boolean, ByVal uline As Boolean, ByVal col As Color, ByVal horz As Integer, ByVal vert As Integer, ByVal wrap As Boolean, ByVal turn As Integer)
            Dim st As FontStyle = If(bold, FontStyle.Bold, FontStyle.Regular) Or If(uline, FontStyle.Underline, FontStyle.Regular)
            Using f As New Font(If(fontName, RptSheet.DefaultFontName), If(size > 0, size, RptSheet.DefaultFontPoint), st, GraphicsUnit.Point), br As New SolidBrush(col),
                  sf As New StringFormat
                sf.Alignment = If(horz = 22, StringAlignment.Center, If(horz = 23, StringAlignment.Far, StringAlignment.Near))
                sf.LineAlignment = If(vert = 1, StringAlignment.Near, If(vert = 2, StringAlignment.Center, StringAlignment.Far))
                If Not wrap Then sf.FormatFlags = StringFormatFlags.NoWrap
                ' Every non-zero turn gets the same GDI+ vertical layout, which runs top to
                ' bottom. Text that Excel turns 90 degrees to read upward therefore runs downward
                ' here.
                If turn <> 0 Then sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionVertical
                ' フォントの pt を、いまの座標（pt）の大きさで描くための補正
                Dim st2 As GraphicsState = g.Save()
                Dim k As Single = 72.0F / g.DpiY
                g.TranslateTransform(box.X, box.Y)
                g.ScaleTransform(k, k)
                g.DrawString(s, f, br, New RectangleF(0, 0, box.Width / k, box.Height / k), sf)
                g.Restore(st2)
            End Using
        End Sub

        ''' <summary>ヘッダー・フッターの 3 つの部分。Excel の書式記号は取り除き、&amp;P（&amp;P+n、&amp;P-n）と &amp;N はページ番号と総数にする。</summary>
        Private Shared Sub HeaderFooter(ByVal g As Graphics, ByVal parts() As String, ByVal y As Single, ByVal paper As SizeF, ByVal bottom As Boolean, ByVal no As Integer, ByVal total As Integer)
            For i As Integer = 0 To 2
                If String.IsNullOrEmpty(parts(i)) Then Continue For
                Dim s As String = Regex.Replace(parts(i), "&""[^""]*""|&\d+", "")
                s = Regex.Replace(s, "&P([+-]\d+)?", Function(m) (no + If(m.Groups(1).Success, CInt(m.Groups(1).Value), 0)).ToString())
                ' Excel replaces &D, &T, &A and &F with the date, time, sheet name and file name.
                ' Here this pattern removes them, just as it removes the bold, italic and
                ' underline switches.
                s = Regex.Replace(s.Replace("&N", total.ToString()), "&[A-Za-z]", "").Replace("&&", "&")
                Dim st As GraphicsState = g.Save()
                g.ScaleTransform(MmPerPt, MmPerPt)
                Dim box As New RectangleF(10 / MmPerPt, If(bottom, y - 10, y) / MmPerPt, (paper.Width - 20) / MmPerPt, 10 / MmPerPt)
                Text(g, s, box, Nothing, 10, False, False, Color.Black, 21 + i, If(bottom, 3, 1), False, 0)
                g.Restore(st)
            Next
        End Sub
    End Class

End Namespace
