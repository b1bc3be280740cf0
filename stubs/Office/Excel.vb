' Excel の代役（stand-in）: アプリケーション、ブック、シート、セル範囲、改ページ、ページ設定。
' COM ではない普通のクラスで、Workbooks.Open と SaveAs は NPOI で実ファイルを読み書きする。
' 画面・ウィンドウのように保存ファイルに残らないものは値を持つだけ。位置と大きさはポイント単位。

Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Private m_CutCopyMode As Integer
        Friend Clipboard As Shape
        Friend ActiveWorkbook As Workbook
        Friend m_Selection As Object

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        Public ReadOnly Property Workbooks As Workbooks
        Public Property Visible As Boolean
        Public Property DisplayAlerts As Boolean = True
        Public Property ScreenUpdating As Boolean = True

        ''' <summary>False（0）でコピー状態を解き、クリップボードの図形を捨てる。</summary>
        Public Property CutCopyMode As Integer
            Get
                Return m_CutCopyMode
            End Get
            Set(ByVal value As Integer)
                m_CutCopyMode = value
                If value = 0 Then Clipboard = Nothing
            End Set
        End Property

        ''' <summary>代役アセンブリのファイルバージョン（例 "12.0"）。GetExcelVersion が読む値と揃う。</summary>
        Public ReadOnly Property Version As String
            Get
                Dim fv = FileVersionInfo.GetVersionInfo(GetType(Application).Assembly.Location)
                Return fv.FileMajorPart & "." & fv.FileMinorPart
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                If ActiveWorkbook Is Nothing Then Return Nothing
                Return ActiveWorkbook.ActiveSheet
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return New Window(CType(ActiveSheet, Worksheet))
            End Get
        End Property

        ''' <summary>最後に Select・Activate されたセル範囲か図形。</summary>
        Public ReadOnly Property Selection As Object
            Get
                Return m_Selection
            End Get
        End Property

        Public Function CentimetersToPoints(ByVal Centimeters As Double) As Double
            Return Centimeters * 72.0 / 2.54
        End Function

        ''' <summary>同じシートの二つの範囲の重なり。重ならなければ Nothing。</summary>
        Public Function Intersect(ByVal Arg1 As Range, ByVal Arg2 As Range) As Range
            Dim r1 = Math.Max(Arg1.R1, Arg2.R1), c1 = Math.Max(Arg1.C1, Arg2.C1)
            Dim r2 = Math.Min(Arg1.R2, Arg2.R2), c2 = Math.Min(Arg1.C2, Arg2.C2)
            If Arg1.Sheet IsNot Arg2.Sheet OrElse r1 > r2 OrElse c1 > c2 Then Return Nothing
            Return New Range(Arg1.Sheet, r1, c1, r2, c2)
        End Function

        Public Sub Quit()
            Workbooks.Items.Clear()
            ActiveWorkbook = Nothing
            Clipboard = Nothing
        End Sub
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of Workbook)
        Private ReadOnly m_App As Application

        Friend Sub New(ByVal app As Application)
            m_App = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>.xlsx / .xls を NPOI で読み込む（ファイルは閉じたまま、同じパスへ上書き保存できる）。</summary>
        Public Function Open(ByVal Filename As String) As Workbook
            Dim book As New Workbook(m_App, Filename)
            Items.Add(book)
            m_App.ActiveWorkbook = book
            Return book
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly Native As IWorkbook
        Friend ReadOnly FullName As String
        Friend m_ActiveSheet As Worksheet
        Friend ReadOnly FontCache As New Dictionary(Of String, IFont)
        Private ReadOnly m_Sheets As Sheets

        Friend Sub New(ByVal app As Application, ByVal path As String)
            Me.Application = app
            FullName = path
            Native = WorkbookFactory.Create(New MemoryStream(File.ReadAllBytes(path)))
            m_Sheets = New Sheets()
            For i As Integer = 0 To Native.NumberOfSheets - 1
                m_Sheets.Items.Add(New Worksheet(Me, Native.GetSheetAt(i)))
            Next
            If m_Sheets.Items.Count > 0 Then m_ActiveSheet = m_Sheets.Items(Native.ActiveSheetIndex)
        End Sub

        Public ReadOnly Property Application As Application
        Public ReadOnly Property Worksheets As Sheets
            Get
                Return m_Sheets
            End Get
        End Property
        Public ReadOnly Property Sheets As Sheets
            Get
                Return m_Sheets
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Object
            Get
                Return m_ActiveSheet
            End Get
        End Property

        ''' <summary>図形をシートの描画へ書き出してからファイルへ保存する。</summary>
        Public Sub SaveAs(Optional ByVal Filename As Object = Nothing, Optional ByVal AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange)
            Dim path As String = If(Filename Is Nothing, FullName, CStr(Filename))
            For Each ws As Worksheet In m_Sheets.Items
                NpoiDrawing.Write(ws)
            Next
            Native.SetActiveSheet(m_ActiveSheet.Index - 1)
            Using fs As New FileStream(path, FileMode.Create, FileAccess.Write)
                Native.Write(fs)
            End Using
        End Sub

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            ' When SaveChanges is left out or False, the book closes without saving and without
            ' any prompt. Excel asks about unsaved changes when alerts are on.
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then SaveAs()
            Application.Workbooks.Items.Remove(Me)
            If Application.ActiveWorkbook Is Me Then Application.ActiveWorkbook = Nothing
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of Worksheet)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>1 から始まる番号かシート名。</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Worksheet
            Get
                ' Here a name is matched case-sensitively, and an unknown name gives Nothing.
                ' Excel ignores case in sheet names and raises an error for a name it cannot find.
                If TypeOf Index Is String Then Return Items.Find(Function(s) s.Name = CStr(Index))
                Return Items(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Native As ISheet
        Friend ReadOnly Book As Workbook
        Friend ActiveCell As Range
        Friend m_Shapes As Shapes

        Friend Sub New(ByVal book As Workbook, ByVal sheet As ISheet)
            Me.Book = book
            Native = sheet
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Native.SheetName
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return Book.Native.GetSheetIndex(Native) + 1
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return Book.Application
            End Get
        End Property

        Public Sub Activate()
            Book.m_ActiveSheet = Me
            Book.Application.ActiveWorkbook = Book
        End Sub

        Public Sub [Select]()
            Activate()
        End Sub

        ''' <summary>シート全体。Item(行, 列) で 1 セルを返す。</summary>
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol)
            End Get
        End Property

        ''' <summary>"A1"、"A1:E14"、"A:E"、"1:1" のような参照か、二つの Range を角とする範囲。</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Get
                Dim a As Range = If(TypeOf Cell1 Is Range, CType(Cell1, Range), Parse(CStr(Cell1)))
                If Cell2 Is Nothing Then Return a
                Dim b As Range = If(TypeOf Cell2 Is Range, CType(Cell2, Range), Parse(CStr(Cell2)))
                Return New Range(Me, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2))
            End Get
        End Property

        Public ReadOnly Property Shapes As Shapes
            Get
                If m_Shapes Is Nothing Then m_Shapes = New Shapes(Me)
                Return m_Shapes
            End Get
        End Property

        Public ReadOnly Property HPageBreaks As HPageBreaks
            Get
                Return New HPageBreaks(Me)
            End Get
        End Property

        Public ReadOnly Property PageSetup As PageSetup
            Get
                Return New PageSetup(Me)
            End Get
        End Property

        Public Function Pictures() As Pictures
            Return New Pictures(Me)
        End Function

        ''' <summary>クリップボードの図形の複製をアクティブセルの位置に貼り付けて選択する。空なら例外。</summary>
        Public Sub Paste()
            Dim src As Shape = Application.Clipboard
            If src Is Nothing Then Throw New InvalidOperationException("Paste method of Worksheet class failed")
            Dim s As Shape = src.Clone(Shapes)
            If ActiveCell IsNot Nothing Then
                s.Left = ActiveCell.Left
                s.Top = ActiveCell.Top
            End If
            Shapes.Items.Add(s)
            s.Select()
        End Sub

        ''' <summary>形式（"図 (JPEG)" など）は問わず、Paste と同じく複製を貼る。</summary>
        Public Sub PasteSpecial(Optional ByVal Format As Object = Nothing, Optional ByVal Link As Object = Nothing, Optional ByVal DisplayAsIcon As Object = Nothing)
            Paste()
        End Sub

        Friend ReadOnly Property MaxRow As Integer
            Get
                Return Book.Native.SpreadsheetVersion.MaxRows
            End Get
        End Property

        Friend ReadOnly Property MaxCol As Integer
            Get
                Return Book.Native.SpreadsheetVersion.MaxColumns
            End Get
        End Property

        ''' <summary>
        ''' Defined names are not resolved here. Excel's Range accepts a workbook or sheet name in
        ''' place of an address.
        ''' </summary>
        Private Function Parse(ByVal ref As String) As Range
            ref = ref.Replace("$", "")
            Dim parts = ref.Split(":"c)
            If parts.Length = 2 AndAlso parts(0).Length > 0 AndAlso Char.IsDigit(parts(0)(0)) Then
                Return New Range(Me, CInt(parts(0)), 1, CInt(parts(1)), MaxCol)
            End If
            If parts.Length = 2 AndAlso Not parts(0).Any(AddressOf Char.IsDigit) Then
                Return New Range(Me, 1, CellReference.ConvertColStringToIndex(parts(0)) + 1, MaxRow, CellReference.ConvertColStringToIndex(parts(1)) + 1)
            End If
            Dim a As New CellReference(parts(0))
            Dim b As New CellReference(parts(parts.Length - 1))
            Return New Range(Me, a.Row + 1, a.Col + 1, b.Row + 1, b.Col + 1)
        End Function

        ' 列の幅と行の高さ（ポイント）。列幅は 1 文字 8 ピクセル（ブックの既定のフォント ＭＳ Ｐゴシック 11 の数字の幅。プログラムの
        ' ColFactor もこの単位）でピクセルに直し 96dpi でポイントにする。
        Friend Function ColWidth(ByVal col As Integer) As Double
            Return Math.Round(Native.GetColumnWidth(col - 1) / 256.0 * 8) * 0.75
        End Function

        Friend Function RowHeight(ByVal row As Integer) As Double
            Dim r As IRow = Native.GetRow(row - 1)
            Return If(r Is Nothing, Native.DefaultRowHeightInPoints, r.HeightInPoints)
        End Function

        ' 列の左端・行の上端（シート左上から）。行の高さと列の幅は開いている間変わらないので、必要な所まで足して覚えておく。
        Private ReadOnly m_ColLefts As New List(Of Double) From {0.0}
        Private ReadOnly m_RowTops As New List(Of Double) From {0.0}

        Friend Function Edge(ByVal index As Integer, ByVal isCol As Boolean) As Double
            Dim edges As List(Of Double) = If(isCol, m_ColLefts, m_RowTops)
            While edges.Count < index
                edges.Add(edges(edges.Count - 1) + If(isCol, ColWidth(edges.Count), RowHeight(edges.Count)))
            End While
            Return edges(index - 1)
        End Function

        Friend Function ColLeft(ByVal col As Integer) As Double
            Return Edge(col, True)
        End Function

        Friend Function RowTop(ByVal row As Integer) As Double
            Return Edge(row, False)
        End Function

        ''' <summary>シート上の位置 pos（ポイント）が入る列（行）番号（1 から）と、その左端（上端）からの距離。</summary>
        Friend Sub Locate(ByVal pos As Double, ByVal isCol As Boolean, ByRef index As Integer, ByRef offset As Double)
            Dim edges As List(Of Double) = If(isCol, m_ColLefts, m_RowTops)
            Dim max As Integer = If(isCol, MaxCol, MaxRow)
            pos = Math.Max(pos, 0)
            While edges(edges.Count - 1) <= pos AndAlso edges.Count < max
                Edge(edges.Count + 1, isCol)
            End While
            Dim i As Integer = edges.BinarySearch(pos)
            If i < 0 Then i = (Not i) - 1
            index = i + 1
            offset = pos - edges(i)
        End Sub
    End Class

    Public Class Window
        Private ReadOnly m_Sheet As Worksheet
        Friend Sub New(ByVal sheet As Worksheet)
            m_Sheet = sheet
        End Sub
        ''' <summary>
        ''' The view is stored only on this Window object, and ActiveWindow returns a new Window on
        ''' every call. A View set through ActiveWindow is therefore gone at the next read and the
        ''' display never changes, whereas Excel switches the window's view.
        ''' </summary>
        Public Property View As XlWindowView = XlWindowView.xlNormalView
        ''' <summary>アクティブシートの表示倍率（ファイルに残る）。</summary>
        Public Property Zoom As Object
            Get
                ' This always returns 100, whatever was set, while Excel returns the window's
                ' current zoom. A set value goes only to the sheet's NPOI zoom.
                Return 100
            End Get
            Set(ByVal value As Object)
                If m_Sheet IsNot Nothing Then m_Sheet.Native.SetZoom(CInt(value))
            End Set
        End Property
    End Class

    Public Class HPageBreaks
        Private ReadOnly m_Sheet As Worksheet
        Friend Sub New(ByVal sheet As Worksheet)
            m_Sheet = sheet
        End Sub

        ''' <summary>シートの手動の行改ページ（上から順）。</summary>
        Public ReadOnly Property Count As Integer
            Get
                ' Only manual row breaks stored in the sheet are counted here. Excel's collection
                ' also holds the automatic breaks it places from the page size.
                Return m_Sheet.Native.RowBreaks.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As HPageBreak
            Get
                Dim rows = m_Sheet.Native.RowBreaks
                Array.Sort(rows)
                Return New HPageBreak(m_Sheet, rows(Index - 1))
            End Get
        End Property
    End Class

    Public Class HPageBreak
        Private ReadOnly m_Sheet As Worksheet
        Private m_Row As Integer    ' NPOI の改ページ行（0 から、この行の下で改ページ）

        Friend Sub New(ByVal sheet As Worksheet, ByVal row As Integer)
            m_Sheet = sheet
            m_Row = row
        End Sub

        ''' <summary>改ページ直後の行の A 列のセル。設定すると改ページをそのセルの上へ移す。</summary>
        Public Property Location As Range
            Get
                Return New Range(m_Sheet, m_Row + 2, 1, m_Row + 2, 1)
            End Get
            Set(ByVal value As Range)
                m_Sheet.Native.RemoveRowBreak(m_Row)
                m_Row = value.R1 - 2
                m_Sheet.Native.SetRowBreak(m_Row)
            End Set
        End Property

        ''' <summary>改ページを印刷範囲の外へドラッグする操作、つまり改ページを取り除く。</summary>
        Public Sub DragOff(ByVal Direction As XlDirection, ByVal RegionIndex As Integer)
            ' Direction and RegionIndex are ignored here, and the break is simply removed rather
            ' than dragged in a direction.
            m_Sheet.Native.RemoveRowBreak(m_Row)
        End Sub
    End Class

    Public Class PageSetup
        Private ReadOnly m_Sheet As Worksheet
        Friend Sub New(ByVal sheet As Worksheet)
            m_Sheet = sheet
        End Sub

        Public Property PrintArea As String
            Get
                Return m_Sheet.Book.Native.GetPrintArea(m_Sheet.Index - 1)
            End Get
            Set(ByVal value As String)
                m_Sheet.Book.Native.SetPrintArea(m_Sheet.Index - 1, value)
            End Set
        End Property

        Public Property CenterHeader As String
            Get
                Return m_Sheet.Native.Header.Center
            End Get
            Set(ByVal value As String)
                m_Sheet.Native.Header.Center = value
            End Set
        End Property

        ''' <summary>ポイント。NPOI はインチで持つ。</summary>
        Public Property TopMargin As Double
            Get
                Return m_Sheet.Native.GetMargin(MarginType.TopMargin) * 72
            End Get
            Set(ByVal value As Double)
                m_Sheet.Native.SetMargin(MarginType.TopMargin, value / 72)
            End Set
        End Property

        Public Property HeaderMargin As Double
            Get
                Return m_Sheet.Native.GetMargin(MarginType.HeaderMargin) * 72
            End Get
            Set(ByVal value As Double)
                m_Sheet.Native.SetMargin(MarginType.HeaderMargin, value / 72)
            End Set
        End Property

        ''' <summary>ヘッダーの画像。NPOI はヘッダー画像を書けないので値を持つだけ。</summary>
        Public ReadOnly Property CenterHeaderPicture As New Graphic
    End Class

    Public Class Graphic
        Public Property FileName As String
        Public Property LockAspectRatio As Object
        Public Property Width As Double
        Public Property Height As Double
    End Class

    Public Class Pictures
        Private ReadOnly m_Sheet As Worksheet
        Friend Sub New(ByVal sheet As Worksheet)
            m_Sheet = sheet
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return m_Sheet.Shapes.Items.Where(Function(s) s.Type = Microsoft.Office.Core.MsoShapeType.msoPicture).Count()
            End Get
        End Property
    End Class

    Public Class Range
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer   ' 1 から、両端を含む

        Friend Sub New(ByVal sheet As Worksheet, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            Me.Sheet = sheet
            Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
        End Sub

        ''' <summary>範囲の左上から数えたセル（1 から）。</summary>
        Default Public ReadOnly Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Range
            Get
                ' With one argument, this steps down the rows of the first column, so
                ' Range("A1:C3").Item(2) is A2 here. Excel counts across each row first and gives
                ' B1.
                Dim r As Integer = R1 + CInt(RowIndex) - 1
                Dim c As Integer = C1 + If(ColumnIndex Is Nothing, 1, CInt(ColumnIndex)) - 1
                Return New Range(Sheet, r, c, r, c)
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return R1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return C1
            End Get
        End Property

        Public ReadOnly Property Left As Double
            Get
                Return Sheet.ColLeft(C1)
            End Get
        End Property

        Public ReadOnly Property Top As Double
            Get
                Return Sheet.RowTop(R1)
            End Get
        End Property

        Public ReadOnly Property Width As Double
            Get
                Return Sheet.Edge(C2 + 1, True) - Sheet.Edge(C1, True)
            End Get
        End Property

        Public ReadOnly Property Height As Double
            Get
                Return Sheet.Edge(R2 + 1, False) - Sheet.Edge(R1, False)
            End Get
        End Property

        ''' <summary>先頭列の幅（標準フォントの文字数）。</summary>
        Public ReadOnly Property ColumnWidth As Double
            Get
                Return Sheet.Native.GetColumnWidth(C1 - 1) / 256.0
            End Get
        End Property

        Public ReadOnly Property RowHeight As Double
            Get
                Return Sheet.RowHeight(R1)
            End Get
        End Property

        ''' <summary>"$A$1:$E$14" の形（1 セルなら "$A$1"）。</summary>
        Public Function Address(Optional ByVal RowAbsolute As Object = True, Optional ByVal ColumnAbsolute As Object = True, Optional ByVal ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1) As String
            ' RowAbsolute, ColumnAbsolute and ReferenceStyle are ignored, and the address is
            ' always absolute A1 style. In Excel, passing False gives relative parts such as "A1".
            Dim a As String = New CellReference(R1 - 1, C1 - 1, True, True).FormatAsString()
            If R1 = R2 AndAlso C1 = C2 Then Return a
            Return a & ":" & New CellReference(R2 - 1, C2 - 1, True, True).FormatAsString()
        End Function

        ''' <summary>左上のセルを含む結合範囲。結合していなければそのセル。</summary>
        Public ReadOnly Property MergeArea As Range
            Get
                For Each m As CellRangeAddress In Sheet.Native.MergedRegions
                    If m.IsInRange(R1 - 1, C1 - 1) Then Return New Range(Sheet, m.FirstRow + 1, m.FirstColumn + 1, m.LastRow + 1, m.LastColumn + 1)
                Next
                Return New Range(Sheet, R1, C1, R1, C1)
            End Get
        End Property

        ''' <summary>左上のセルの表示文字列。</summary>
        Public ReadOnly Property Text As String
            Get
                Dim cell As ICell = NativeCell(False)
                If cell Is Nothing Then Return String.Empty
                Return New DataFormatter().FormatCellValue(cell)
            End Get
        End Property

        Public Sub [Select]()
            Activate()
        End Sub

        Public Sub Activate()
            Sheet.Activate()
            Sheet.ActiveCell = New Range(Sheet, R1, C1, R1, C1)
            Sheet.Application.m_Selection = Me
        End Sub

        ''' <summary>左上のセルの文字列のうち Start 文字目（1 から）から Length 文字。</summary>
        Public Function Characters(Optional ByVal Start As Object = Nothing, Optional ByVal Length As Object = Nothing) As Characters
            Dim len As Integer = Text.Length
            Dim s As Integer = If(Start Is Nothing, 1, CInt(Start))
            Return New Characters(Me, s, If(Length Is Nothing, len - s + 1, CInt(Length)))
        End Function

        Friend Function NativeCell(ByVal create As Boolean) As ICell
            Dim r As IRow = Sheet.Native.GetRow(R1 - 1)
            If r Is Nothing Then
                If Not create Then Return Nothing
                r = Sheet.Native.CreateRow(R1 - 1)
            End If
            Dim c As ICell = r.GetCell(C1 - 1)
            If c Is Nothing AndAlso create Then c = r.CreateCell(C1 - 1)
            Return c
        End Function

        ''' <summary>
        ''' セルの文字 [first, first+count)（0 から）のフォントを change で書き換えた書式付き文字列に置き換える。
        ''' 他の文字はいまのフォントのまま。フォントは同じ属性なら使い回す。
        ''' </summary>
        Friend Sub ApplyFont(ByVal first As Integer, ByVal count As Integer, ByVal change As Action(Of Font))
            Dim cell As ICell = NativeCell(False)
            If cell Is Nothing OrElse cell.CellType <> CellType.String Then Return
            Dim book As IWorkbook = Sheet.Book.Native
            Dim old As IRichTextString = cell.RichStringCellValue
            Dim text As String = old.String
            Dim rts As IRichTextString = book.GetCreationHelper().CreateRichTextString(text)
            Dim baseFont As IFont = cell.CellStyle.GetFont(book)
            For i As Integer = 0 To text.Length - 1
                Dim f As IFont = FontAt(old, i, baseFont)
                Dim spec As Font = Font.FromNative(f, book)
                If i >= first AndAlso i < first + count Then change(spec)
                rts.ApplyFont(i, i + 1, spec.ToNative(Sheet.Book))
            Next
            cell.SetCellValue(rts)
        End Sub

        Private Function FontAt(ByVal rts As IRichTextString, ByVal i As Integer, ByVal baseFont As IFont) As IFont
            If TypeOf rts Is XSSFRichTextString Then
                Return If(CType(rts, XSSFRichTextString).GetFontAtIndex(i), baseFont)
            End If
            Dim idx As Short = CType(rts, HSSFRichTextString).GetFontAtIndex(i)
            Return If(idx = HSSFRichTextString.NO_FONT, baseFont, Sheet.Book.Native.GetFontAt(idx))
        End Function
    End Class

    ''' <summary>図形の文字列全体、またはセルの文字列の一部。</summary>
    Public Class Characters
        Private ReadOnly m_Shape As Shape
        Private ReadOnly m_Cell As Range
        Private ReadOnly m_Start, m_Length As Integer

        Friend Sub New(ByVal shape As Shape)
            m_Shape = shape
        End Sub

        Friend Sub New(ByVal cell As Range, ByVal start As Integer, ByVal length As Integer)
            m_Cell = cell
            m_Start = start
            m_Length = length
        End Sub

        Public Property Text As String
            Get
                If m_Shape IsNot Nothing Then Return m_Shape.Text
                Return m_Cell.Text.Substring(m_Start - 1, m_Length)
            End Get
            Set(ByVal value As String)
                ' Setting Text on part of a cell's string does nothing here, whereas Excel
                ' replaces those characters.
                If m_Shape IsNot Nothing Then m_Shape.Text = value
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                If m_Shape IsNot Nothing Then Return m_Shape.TextFont
                ' Each read makes a new Font with default values (ＭＳ Ｐゴシック, 11, not bold, colour
                ' 0) rather than the cell's current font, which Excel would report. Only setting
                ' its properties reaches the cell.
                Return New Font With {.Target = m_Cell, .TargetStart = m_Start - 1, .TargetLength = m_Length}
            End Get
        End Property
    End Class

    ''' <summary>
    ''' 文字の書式。図形の文字では値を持ち、保存時に書き出す。セルの文字（Target あり）では設定するたびに
    ''' その文字範囲へ NPOI のフォントとして当てる。Color は Excel と同じ RGB 関数の値（赤が下位バイト）。
    ''' </summary>
    Public Class Font
        Private m_Name As String = "ＭＳ Ｐゴシック"
        Private m_Size As Double = 11
        Private m_Bold As Boolean
        Private m_Underline As Integer = XlUnderlineStyle.xlUnderlineStyleNone
        Private m_Color As Integer
        Friend Target As Range
        Friend TargetStart, TargetLength As Integer

        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
                Changed(Sub(f) f.m_Name = value)
            End Set
        End Property

        Public Property Size As Double
            Get
                Return m_Size
            End Get
            Set(ByVal value As Double)
                m_Size = value
                Changed(Sub(f) f.m_Size = value)
            End Set
        End Property

        Public Property Bold As Boolean
            Get
                Return m_Bold
            End Get
            Set(ByVal value As Boolean)
                m_Bold = value
                Changed(Sub(f) f.m_Bold = value)
            End Set
        End Property

        ''' <summary>"太字" か "標準"（Excel 2003 までの書き方）。</summary>
        Public Property FontStyle As String
            Get
                Return If(m_Bold, "太字", "標準")
            End Get
            Set(ByVal value As String)
                ' Any other text clears bold. For example, "太字 斜体" or "Bold Italic" leaves the
                ' text not bold and keeps no italic, whereas Excel sets both bold and italic.
                Bold = (value = "太字" OrElse value = "Bold")
            End Set
        End Property

        Public Property Underline As Integer
            Get
                Return m_Underline
            End Get
            Set(ByVal value As Integer)
                ' Any value is stored, but ToNative writes an underline only for
                ' xlUnderlineStyleSingle. Other Excel styles, such as double underline, are saved
                ' without one.
                m_Underline = value
                Changed(Sub(f) f.m_Underline = value)
            End Set
        End Property

        Public Property Color As Integer
            Get
                Return m_Color
            End Get
            Set(ByVal value As Integer)
                m_Color = value
                Changed(Sub(f) f.m_Color = value)
            End Set
        End Property

        Private Sub Changed(ByVal change As Action(Of Font))
            If Target IsNot Nothing Then Target.ApplyFont(TargetStart, TargetLength, change)
        End Sub

        Friend Function Clone() As Font
            Return CType(MemberwiseClone(), Font)
        End Function

        Friend Shared Function FromNative(ByVal f As IFont, ByVal book As IWorkbook) As Font
            Dim spec As New Font With {.m_Name = f.FontName, .m_Size = f.FontHeightInPoints, .m_Bold = f.IsBold,
                                       .m_Underline = If(f.Underline = FontUnderlineType.None, XlUnderlineStyle.xlUnderlineStyleNone, XlUnderlineStyle.xlUnderlineStyleSingle)}
            Dim rgb As Byte() = Nothing
            If TypeOf f Is XSSFFont Then
                Dim c As XSSFColor = CType(f, XSSFFont).GetXSSFColor()
                If c IsNot Nothing Then rgb = c.RGB
            Else
                Dim c = CType(book, HSSFWorkbook).GetCustomPalette().GetColor(f.Color)
                If c IsNot Nothing Then rgb = c.RGB
            End If
            If rgb IsNot Nothing Then spec.m_Color = rgb(0) Or (CInt(rgb(1)) << 8) Or (CInt(rgb(2)) << 16)
            Return spec
        End Function

        ''' <summary>この書式の NPOI フォント。同じ書式のものがあればそれを返す。</summary>
        Friend Function ToNative(ByVal book As Workbook) As IFont
            Dim key As String = String.Join("|", m_Name, m_Size, m_Bold, m_Underline, m_Color)
            Dim f As IFont = Nothing
            If book.FontCache.TryGetValue(key, f) Then Return f
            f = book.Native.CreateFont()
            f.FontName = m_Name
            f.FontHeightInPoints = m_Size
            f.IsBold = m_Bold
            f.Underline = If(m_Underline = XlUnderlineStyle.xlUnderlineStyleSingle, FontUnderlineType.Single, FontUnderlineType.None)
            Dim r As Byte = CByte(m_Color And &HFF), g As Byte = CByte((m_Color >> 8) And &HFF), b As Byte = CByte((m_Color >> 16) And &HFF)
            If TypeOf f Is XSSFFont Then
                CType(f, XSSFFont).SetColor(New XSSFColor(New Byte() {r, g, b}))
            Else
                f.Color = CType(book.Native, HSSFWorkbook).GetCustomPalette().FindSimilarColor(r, g, b).Indexed
            End If
            book.FontCache(key) = f
            Return f
        End Function
    End Class

End Namespace
