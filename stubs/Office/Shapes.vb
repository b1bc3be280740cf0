' Excel の代役（stand-in）: 図形（オートシェイプ、テキストボックス、直線、画像、フリーフォーム、グループ）と書式。
' 図形はシートごとの一覧に値として持ち、保存のときに NpoiDrawing が NPOI の描画へ書き出す。
' 一覧の順が重なり順（先頭が最背面）。位置と大きさはシート左上からのポイント、回転は度。

Namespace Microsoft.Office.Interop.Excel

    Friend Enum ShapeKind
        AutoShape
        TextBox
        Line
        Picture
        Freeform
        Group
        Native      ' 開いたファイルにもとからあった図形（NPOI の図形をそのまま残す）
    End Enum

    Public Class Shapes
        Implements IEnumerable
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly Items As New List(Of Shape)
        Private m_LastId As Integer

        Friend Sub New(ByVal sheet As Worksheet)
            Me.Sheet = sheet
            NpoiDrawing.Load(Me)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>1 から始まる番号か図形の名前。</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Shape
            Get
                If TypeOf Index Is String Then
                    Dim s As Shape = Items.Find(Function(x) x.Name = CStr(Index))
                    If s Is Nothing Then Throw New ArgumentException("The item with the specified name wasn't found.")
                    Return s
                End If
                Return Items(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>名前（または番号）の配列か一つの名前で選んだ図形の集まり。</summary>
        Public Function Range(ByVal Index As Object) As ShapeRange
            Dim picked As New List(Of Shape)
            If TypeOf Index Is Array Then
                For Each o As Object In CType(Index, Array)
                    If o IsNot Nothing Then picked.Add(Item(o))
                Next
            Else
                picked.Add(Item(Index))
            End If
            Return New ShapeRange(picked)
        End Function

        Friend Function NewName(ByVal prefix As String) As String
            m_LastId += 1
            While Items.Exists(Function(x) x.Name.EndsWith(" " & m_LastId))
                m_LastId += 1
            End While
            Return prefix & " " & m_LastId
        End Function

        Private Function Add(ByVal s As Shape, ByVal prefix As String) As Shape
            s.Owner = Me
            s.Name = NewName(prefix)
            Items.Add(s)
            Return s
        End Function

        Public Function AddShape(ByVal Type As MsoAutoShapeType, ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single) As Shape
            Dim s As New Shape(ShapeKind.AutoShape, Left, Top, Width, Height) With {.AutoShapeType = Type}
            Return Add(s, If(Type = MsoAutoShapeType.msoShapeOval, "Oval", If(Type = MsoAutoShapeType.msoShapeRectangle, "Rectangle", "AutoShape")))
        End Function

        Public Function AddTextbox(ByVal Orientation As MsoTextOrientation, ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single) As Shape
            Dim s As New Shape(ShapeKind.TextBox, Left, Top, Width, Height) With {.TextOrientation = Orientation}
            Return Add(s, "TextBox")
        End Function

        ''' <summary>始点から終点への直線。枠は二点を囲む四角で、向きは左右・上下の反転で持つ。</summary>
        Public Function AddLine(ByVal BeginX As Single, ByVal BeginY As Single, ByVal EndX As Single, ByVal EndY As Single) As Shape
            Dim s As New Shape(ShapeKind.Line, Math.Min(BeginX, EndX), Math.Min(BeginY, EndY), Math.Abs(EndX - BeginX), Math.Abs(EndY - BeginY))
            s.FlipH = EndX < BeginX
            s.FlipV = EndY < BeginY
            Return Add(s, "Straight Connector")
        End Function

        ''' <summary>
        ''' 画像ファイルを埋め込む（内容はこの時点で読み込むので、同じファイルを次の画像に上書きしてよい）。
        ''' Width・Height が負ならファイルの大きさのまま。
        ''' </summary>
        Public Function AddPicture(ByVal Filename As String, ByVal LinkToFile As MsoTriState, ByVal SaveWithDocument As MsoTriState, ByVal Left As Single, ByVal Top As Single, Optional ByVal Width As Single = -1, Optional ByVal Height As Single = -1) As Shape
            Dim data As Byte() = System.IO.File.ReadAllBytes(Filename)
            If Width < 0 OrElse Height < 0 Then
                Dim size As Drawing.SizeF = NpoiDrawing.ImageSize(data)
                If Width < 0 Then Width = size.Width
                If Height < 0 Then Height = size.Height
            End If
            Dim s As New Shape(ShapeKind.Picture, Left, Top, Width, Height) With {.PictureData = data, .LockAspectRatio = MsoTriState.msoTrue}
            s.Fill.Visible = MsoTriState.msoFalse
            s.Line.Visible = MsoTriState.msoFalse
            Return Add(s, "Picture")
        End Function

        Public Function BuildFreeform(ByVal EditingType As MsoEditingType, ByVal X1 As Single, ByVal Y1 As Single) As FreeformBuilder
            Return New FreeformBuilder(Me, X1, Y1)
        End Function

        Friend Function AddFreeform(ByVal pts As List(Of Drawing.PointF)) As Shape
            Dim l = pts.Min(Function(p) p.X), t = pts.Min(Function(p) p.Y)
            Dim s As New Shape(ShapeKind.Freeform, l, t, pts.Max(Function(p) p.X) - l, pts.Max(Function(p) p.Y) - t)
            s.Points = pts.Select(Function(p) New Drawing.PointF(p.X - l, p.Y - t)).ToList()
            s.PointsSize = New Drawing.SizeF(CSng(s.Width), CSng(s.Height))
            Return Add(s, "Freeform")
        End Function

        ''' <summary>図形をまとめたグループを、まとめた中で最前面だった位置に置く。</summary>
        Friend Function Group(ByVal members As List(Of Shape)) As Shape
            Dim ordered = members.OrderBy(Function(m) Items.IndexOf(m)).ToList()
            Dim at As Integer = Items.IndexOf(ordered.Last()) - ordered.Count + 1
            Dim l = ordered.Min(Function(m) m.Left), t = ordered.Min(Function(m) m.Top)
            Dim g As New Shape(ShapeKind.Group, l, t, ordered.Max(Function(m) m.Left + m.Width) - l, ordered.Max(Function(m) m.Top + m.Height) - t)
            g.Children = ordered
            For Each m In ordered
                Items.Remove(m)
            Next
            g.Owner = Me
            g.Name = NewName("Group")
            Items.Insert(Math.Max(at, 0), g)
            Return g
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>図形。Application.Selection として選ばれた描画オブジェクトの役も兼ねる。</summary>
    Public Class Shape
        Friend Kind As ShapeKind
        Friend Owner As Shapes
        Friend AutoShapeType As MsoAutoShapeType
        Friend TextOrientation As MsoTextOrientation = MsoTextOrientation.msoTextOrientationHorizontal
        Friend m_Left, m_Top, m_Width, m_Height As Double
        Friend Rotation As Double
        Friend FlipH, FlipV As Boolean
        Friend Text As String = String.Empty
        Friend TextFont As New Font
        Friend PictureData As Byte()
        Friend Points As List(Of Drawing.PointF)    ' フリーフォームの頂点（枠の左上から、PointsSize の大きさのとき）
        Friend PointsSize As Drawing.SizeF
        Friend Children As List(Of Shape)
        Friend NativeShape As Object
        Friend Written As Boolean       ' 保存で書き出し済み
        Friend m_Line As LineFormat, m_Fill As FillFormat, m_TextFrame As TextFrame, m_TextFrame2 As TextFrame2
        Friend m_Adjustments As New Adjustments, m_PictureFormat As New PictureFormat

        Friend Sub New(ByVal kind As ShapeKind, ByVal left As Double, ByVal top As Double, ByVal width As Double, ByVal height As Double)
            Me.Kind = kind
            m_Left = left : m_Top = top : m_Width = width : m_Height = height
            m_Line = New LineFormat(Me)
            m_Fill = New FillFormat()
            m_TextFrame = New TextFrame()
            m_TextFrame2 = New TextFrame2(Me)
            If kind = ShapeKind.Line Then m_Fill.Visible = MsoTriState.msoFalse
        End Sub

        Public Property Name As String
        Public ReadOnly Property Line As LineFormat
            Get
                Return m_Line
            End Get
        End Property
        Public ReadOnly Property Fill As FillFormat
            Get
                Return m_Fill
            End Get
        End Property
        Public ReadOnly Property TextFrame As TextFrame
            Get
                Return m_TextFrame
            End Get
        End Property
        Public ReadOnly Property TextFrame2 As TextFrame2
            Get
                Return m_TextFrame2
            End Get
        End Property
        Public ReadOnly Property Adjustments As Adjustments
            Get
                Return m_Adjustments
            End Get
        End Property
        Public ReadOnly Property PictureFormat As PictureFormat
            Get
                Return m_PictureFormat
            End Get
        End Property
        Public Property Placement As XlPlacement = XlPlacement.xlMoveAndSize
        Public Property LockAspectRatio As MsoTriState = MsoTriState.msoFalse
        Public Property Visible As MsoTriState = MsoTriState.msoTrue
        Public Property HorizontalAlignment As Integer = Constants.xlLeft
        Public Property VerticalAlignment As Integer = Constants.xlTop
        Public Property Orientation As Integer = XlOrientation.xlHorizontal
        Public Property AddIndent As Boolean

        Public ReadOnly Property Type As MsoShapeType
            Get
                Select Case Kind
                    Case ShapeKind.Picture : Return MsoShapeType.msoPicture
                    Case ShapeKind.TextBox : Return MsoShapeType.msoTextBox
                    Case ShapeKind.Line : Return MsoShapeType.msoLine
                    Case ShapeKind.Freeform : Return MsoShapeType.msoFreeform
                    Case ShapeKind.Group : Return MsoShapeType.msoGroup
                    Case ShapeKind.Native : Return If(PictureData IsNot Nothing, MsoShapeType.msoPicture, MsoShapeType.msoAutoShape)
                End Select
                Return MsoShapeType.msoAutoShape
            End Get
        End Property

        Public Property Left As Double
            Get
                Return m_Left
            End Get
            Set(ByVal value As Double)
                If Children IsNot Nothing Then Children.ForEach(Sub(c) c.Left += value - m_Left)
                m_Left = value
            End Set
        End Property

        Public Property Top As Double
            Get
                Return m_Top
            End Get
            Set(ByVal value As Double)
                If Children IsNot Nothing Then Children.ForEach(Sub(c) c.Top += value - m_Top)
                m_Top = value
            End Set
        End Property

        ''' <summary>縦横比を固定しているときは高さも同じ比率で変わる。</summary>
        Public Property Width As Double
            Get
                Return m_Width
            End Get
            Set(ByVal value As Double)
                Dim f As Double = If(m_Width = 0, 1, value / m_Width)
                Resize(value, If(LockAspectRatio = MsoTriState.msoTrue, m_Height * f, m_Height))
            End Set
        End Property

        Public Property Height As Double
            Get
                Return m_Height
            End Get
            Set(ByVal value As Double)
                Dim f As Double = If(m_Height = 0, 1, value / m_Height)
                Resize(If(LockAspectRatio = MsoTriState.msoTrue, m_Width * f, m_Width), value)
            End Set
        End Property

        ''' <summary>左上を動かさずに大きさを変える。グループは中の図形も同じ比率で動かし伸ばす。</summary>
        Friend Sub Resize(ByVal w As Double, ByVal h As Double)
            If Children IsNot Nothing Then
                Dim fx As Double = If(m_Width = 0, 1, w / m_Width), fy As Double = If(m_Height = 0, 1, h / m_Height)
                For Each c In Children
                    c.Left = m_Left + (c.Left - m_Left) * fx
                    c.Top = m_Top + (c.Top - m_Top) * fy
                    c.Resize(c.Width * fx, c.Height * fy)
                Next
            End If
            m_Width = w
            m_Height = h
        End Sub

        Public ReadOnly Property TopLeftCell As Range
            Get
                Return CellAt(m_Left, m_Top)
            End Get
        End Property

        Public ReadOnly Property BottomRightCell As Range
            Get
                Return CellAt(m_Left + m_Width, m_Top + m_Height)
            End Get
        End Property

        Private Function CellAt(ByVal x As Double, ByVal y As Double) As Range
            Dim c, r As Integer, off As Double
            Owner.Sheet.Locate(x, True, c, off)
            Owner.Sheet.Locate(y, False, r, off)
            Return New Range(Owner.Sheet, r, c, r, c)
        End Function

        Public ReadOnly Property ShapeRange As ShapeRange
            Get
                Return New ShapeRange(New List(Of Shape) From {Me})
            End Get
        End Property

        ''' <summary>
        ''' Start and Length are ignored in this stub, unlike Excel, where they pick out a run of
        ''' the shape's text.
        ''' </summary>
        Public Function Characters(Optional ByVal Start As Object = Nothing, Optional ByVal Length As Object = Nothing) As Characters
            Return New Characters(Me)
        End Function

        ''' <summary>True で図形を文字列の大きさ（余白込み）に合わせる。</summary>
        Public Property AutoSize As Boolean
            Get
                ' Reading gives False in this stub whatever was set before, unlike Excel, which
                ' reports whether the shape currently sizes to its text. Setting False changes
                ' nothing here.
                Return False
            End Get
            Set(ByVal value As Boolean)
                If value Then FitToText()
            End Set
        End Property

        Friend Sub FitToText()
            If Text = String.Empty Then Return
            Dim size As Drawing.SizeF
            Dim style As Drawing.FontStyle = If(TextFont.Bold, Drawing.FontStyle.Bold, Drawing.FontStyle.Regular)
            Using bmp As New Drawing.Bitmap(1, 1), g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp),
                  f As New Drawing.Font(TextFont.Name, CSng(TextFont.Size), style, Drawing.GraphicsUnit.Point)
                g.PageUnit = Drawing.GraphicsUnit.Point
                size = g.MeasureString(Text, f, New Drawing.PointF(0, 0), Drawing.StringFormat.GenericTypographic)
            End Using
            Dim w As Double = size.Width + TextFrame.MarginLeft + TextFrame.MarginRight
            Dim h As Double = size.Height + TextFrame.MarginTop + TextFrame.MarginBottom
            If IsVertical() Then Resize(h, w) Else Resize(w, h)
        End Sub

        Friend Function IsVertical() As Boolean
            Return TextOrientation = MsoTextOrientation.msoTextOrientationVerticalFarEast OrElse Orientation <> XlOrientation.xlHorizontal
        End Function

        ''' <summary>
        ''' Replace is ignored, so the shape always becomes the whole selection. In Excel, Replace
        ''' False adds the shape to the current selection instead.
        ''' </summary>
        Public Sub [Select](Optional ByVal Replace As Object = Nothing)
            Owner.Sheet.Application.m_Selection = Me
        End Sub

        Public Sub Delete()
            Owner.Items.Remove(Me)
            If NativeShape IsNot Nothing Then NpoiDrawing.Remove(Me)
        End Sub

        ''' <summary>クリップボードへ写す（その時点の複製を持つ）。</summary>
        Public Sub Copy()
            Owner.Sheet.Application.Clipboard = Clone(Nothing)
        End Sub

        Public Sub Flip(ByVal FlipCmd As MsoFlipCmd)
            If FlipCmd = MsoFlipCmd.msoFlipHorizontal Then FlipH = Not FlipH Else FlipV = Not FlipV
        End Sub

        Public Sub IncrementRotation(ByVal Increment As Single)
            Rotation = (Rotation + Increment) Mod 360
        End Sub

        ''' <summary>
        ''' RelativeToOriginalSize and Scale are ignored, so the factor always applies to the
        ''' current size with the top left kept in place. In Excel, msoTrue scales a picture from
        ''' its original size, and msoScaleFromMiddle or msoScaleFromBottomRight keep another point
        ''' fixed.
        ''' </summary>
        Public Sub ScaleWidth(ByVal Factor As Single, ByVal RelativeToOriginalSize As MsoTriState, Optional ByVal Scale As MsoScaleFrom = MsoScaleFrom.msoScaleFromTopLeft)
            Resize(m_Width * Factor, m_Height)
        End Sub

        ''' <summary>
        ''' As in ScaleWidth, RelativeToOriginalSize and Scale are ignored here, unlike Excel. The
        ''' factor always applies to the current height.
        ''' </summary>
        Public Sub ScaleHeight(ByVal Factor As Single, ByVal RelativeToOriginalSize As MsoTriState, Optional ByVal Scale As MsoScaleFrom = MsoScaleFrom.msoScaleFromTopLeft)
            Resize(m_Width, m_Height * Factor)
        End Sub

        Public Sub ZOrder(ByVal ZOrderCmd As MsoZOrderCmd)
            Dim i As Integer = Owner.Items.IndexOf(Me)
            If i < 0 Then Return
            Owner.Items.RemoveAt(i)
            ' Every command other than msoSendToBack moves the shape one step toward the back of
            ' the list in this stub. In Excel, msoBringToFront and msoBringForward move it toward
            ' the front.
            Owner.Items.Insert(If(ZOrderCmd = MsoZOrderCmd.msoSendToBack, 0, Math.Max(i - 1, 0)), Me)
        End Sub

        ''' <summary>書式ごとの複製。target を渡すとその一覧の新しい名前を付ける（一覧へは加えない）。</summary>
        Friend Function Clone(ByVal target As Shapes) As Shape
            Dim s As Shape = CType(MemberwiseClone(), Shape)
            s.m_Line = m_Line.Clone(s)
            s.m_Fill = m_Fill.Clone()
            s.m_TextFrame = CType(m_TextFrame.Clone(), TextFrame)
            s.m_TextFrame2 = New TextFrame2(s) With {.WordWrap = m_TextFrame2.WordWrap}
            s.m_Adjustments = m_Adjustments.Clone()
            s.m_PictureFormat = CType(m_PictureFormat.Clone(), PictureFormat)
            s.TextFont = TextFont.Clone()
            s.NativeShape = Nothing
            If Kind = ShapeKind.Native Then s.Kind = If(PictureData IsNot Nothing, ShapeKind.Picture, ShapeKind.AutoShape)
            If Children IsNot Nothing Then s.Children = Children.Select(Function(c) c.Clone(target)).ToList()
            If target IsNot Nothing Then
                s.Owner = target
                s.Name = target.NewName(Name.Substring(0, Math.Max(Name.LastIndexOf(" "c), 0)))
            End If
            Return s
        End Function
    End Class

    ''' <summary>図形の集まり。設定は全部に、読み取りは先頭の図形から。</summary>
    Public Class ShapeRange
        Implements IEnumerable
        Friend ReadOnly Items As List(Of Shape)

        Friend Sub New(ByVal items As List(Of Shape))
            Me.Items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Shape
            Get
                Return Items(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return Items(0).Name
            End Get
        End Property

        Public Property Left As Double
            Get
                Return Items(0).Left
            End Get
            Set(ByVal value As Double)
                Items.ForEach(Sub(s) s.Left = value)
            End Set
        End Property

        Public Property Top As Double
            Get
                Return Items(0).Top
            End Get
            Set(ByVal value As Double)
                Items.ForEach(Sub(s) s.Top = value)
            End Set
        End Property

        Public Property Width As Double
            Get
                Return Items(0).Width
            End Get
            Set(ByVal value As Double)
                Items.ForEach(Sub(s) s.Width = value)
            End Set
        End Property

        Public Property Height As Double
            Get
                Return Items(0).Height
            End Get
            Set(ByVal value As Double)
                Items.ForEach(Sub(s) s.Height = value)
            End Set
        End Property

        Public Property LockAspectRatio As MsoTriState
            Get
                Return Items(0).LockAspectRatio
            End Get
            Set(ByVal value As MsoTriState)
                Items.ForEach(Sub(s) s.LockAspectRatio = value)
            End Set
        End Property

        Public Property Visible As MsoTriState
            Get
                Return Items(0).Visible
            End Get
            Set(ByVal value As MsoTriState)
                Items.ForEach(Sub(s) s.Visible = value)
            End Set
        End Property

        Public Property Placement As XlPlacement
            Get
                Return Items(0).Placement
            End Get
            Set(ByVal value As XlPlacement)
                Items.ForEach(Sub(s) s.Placement = value)
            End Set
        End Property

        Public ReadOnly Property Line As LineFormat
            Get
                Return Items(0).Line
            End Get
        End Property

        Public ReadOnly Property Fill As FillFormat
            Get
                Return Items(0).Fill
            End Get
        End Property

        Public ReadOnly Property TextFrame As TextFrame
            Get
                Return Items(0).TextFrame
            End Get
        End Property

        Public ReadOnly Property TextFrame2 As TextFrame2
            Get
                Return Items(0).TextFrame2
            End Get
        End Property

        Public ReadOnly Property PictureFormat As PictureFormat
            Get
                Return Items(0).PictureFormat
            End Get
        End Property

        Public Function Group() As Shape
            Return Items(0).Owner.Group(Items)
        End Function

        Public Sub IncrementRotation(ByVal Increment As Single)
            Items.ForEach(Sub(s) s.IncrementRotation(Increment))
        End Sub

        Public Sub ScaleWidth(ByVal Factor As Single, ByVal RelativeToOriginalSize As MsoTriState, Optional ByVal Scale As MsoScaleFrom = MsoScaleFrom.msoScaleFromTopLeft)
            Items.ForEach(Sub(s) s.ScaleWidth(Factor, RelativeToOriginalSize, Scale))
        End Sub

        Public Sub ScaleHeight(ByVal Factor As Single, ByVal RelativeToOriginalSize As MsoTriState, Optional ByVal Scale As MsoScaleFrom = MsoScaleFrom.msoScaleFromTopLeft)
            Items.ForEach(Sub(s) s.ScaleHeight(Factor, RelativeToOriginalSize, Scale))
        End Sub

        Public Sub ZOrder(ByVal ZOrderCmd As MsoZOrderCmd)
            Dim list = If(ZOrderCmd = MsoZOrderCmd.msoSendToBack, Items.AsEnumerable().Reverse(), Items)
            For Each s In list.ToList()
                s.ZOrder(ZOrderCmd)
            Next
        End Sub

        ''' <summary>
        ''' Replace is ignored here as in Shape.Select; Excel would extend the current selection
        ''' when it is False.
        ''' </summary>
        Public Sub [Select](Optional ByVal Replace As Object = Nothing)
            Items(0).Owner.Sheet.Application.m_Selection = If(Items.Count = 1, CObj(Items(0)), Me)
        End Sub

        Public Sub Delete()
            Items.ForEach(Sub(s) s.Delete())
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class LineFormat
        Private m_Shape As Shape
        Private m_ForeColor As New ColorFormat, m_BackColor As New ColorFormat With {.RGB = &HFFFFFF}
        Friend Sub New(ByVal shape As Shape)
            m_Shape = shape
        End Sub
        Public ReadOnly Property Parent As Shape
            Get
                Return m_Shape
            End Get
        End Property
        Public ReadOnly Property ForeColor As ColorFormat
            Get
                Return m_ForeColor
            End Get
        End Property
        Public ReadOnly Property BackColor As ColorFormat
            Get
                Return m_BackColor
            End Get
        End Property
        Public Property Visible As MsoTriState = MsoTriState.msoTrue
        Public Property Weight As Single = 0.75
        Public Property Style As MsoLineStyle = MsoLineStyle.msoLineSingle
        Public Property DashStyle As MsoLineDashStyle = MsoLineDashStyle.msoLineSolid
        Public Property Transparency As Single
        Public Property BeginArrowheadStyle As MsoArrowheadStyle = MsoArrowheadStyle.msoArrowheadNone
        Public Property BeginArrowheadLength As MsoArrowheadLength = MsoArrowheadLength.msoArrowheadLengthMedium
        Public Property BeginArrowheadWidth As MsoArrowheadWidth = MsoArrowheadWidth.msoArrowheadWidthMedium
        Public Property EndArrowheadStyle As MsoArrowheadStyle = MsoArrowheadStyle.msoArrowheadNone
        Public Property EndArrowheadLength As MsoArrowheadLength = MsoArrowheadLength.msoArrowheadLengthMedium
        Public Property EndArrowheadWidth As MsoArrowheadWidth = MsoArrowheadWidth.msoArrowheadWidthMedium

        Friend Function Clone(ByVal owner As Shape) As LineFormat
            Dim l As LineFormat = CType(MemberwiseClone(), LineFormat)
            l.m_Shape = owner
            l.m_ForeColor = New ColorFormat With {.RGB = m_ForeColor.RGB}
            l.m_BackColor = New ColorFormat With {.RGB = m_BackColor.RGB}
            Return l
        End Function
    End Class

    Public Class FillFormat
        Private m_ForeColor As New ColorFormat With {.RGB = &HFFFFFF}
        Public Property Visible As MsoTriState = MsoTriState.msoTrue
        Public ReadOnly Property ForeColor As ColorFormat
            Get
                Return m_ForeColor
            End Get
        End Property
        Public Property Transparency As Single

        Public Sub Solid()
            Visible = MsoTriState.msoTrue
        End Sub

        Friend Function Clone() As FillFormat
            Dim f As FillFormat = CType(MemberwiseClone(), FillFormat)
            f.m_ForeColor = New ColorFormat With {.RGB = m_ForeColor.RGB}
            Return f
        End Function
    End Class

    ''' <summary>RGB 関数の値（赤が下位バイト）。</summary>
    Public Class ColorFormat
        Public Property RGB As Integer
    End Class

    Public Class TextFrame
        Public Property MarginLeft As Single = 7.2
        Public Property MarginRight As Single = 7.2
        Public Property MarginTop As Single = 3.6
        Public Property MarginBottom As Single = 3.6
        Public Property HorizontalOverflow As Integer
        Public Property VerticalOverflow As Integer

        Friend Function Clone() As Object
            Return MemberwiseClone()
        End Function
    End Class

    Public Class TextFrame2
        Private ReadOnly m_Shape As Shape
        Friend Sub New(ByVal shape As Shape)
            m_Shape = shape
        End Sub

        ''' <summary>1（msoAutoSizeShapeToFitText）で図形を文字列に合わせる。</summary>
        Public Property AutoSize As Integer
            Get
                ' Reading gives 0 here whatever was set, unlike Excel, which returns the current
                ' MsoAutoSize value. Only 1 has an effect, so setting msoAutoSizeNone does not
                ' undo an earlier fit.
                Return 0
            End Get
            Set(ByVal value As Integer)
                If value = 1 Then m_Shape.FitToText()
            End Set
        End Property

        Public Property WordWrap As MsoTriState = MsoTriState.msoTrue

        Public ReadOnly Property TextRange As TextRange2
            Get
                Return New TextRange2(m_Shape)
            End Get
        End Property
    End Class

    Public Class TextRange2
        Private ReadOnly m_Shape As Shape
        Friend Sub New(ByVal shape As Shape)
            m_Shape = shape
        End Sub
        Public ReadOnly Property Font As Font2
            Get
                Return New Font2(m_Shape)
            End Get
        End Property
    End Class

    ''' <summary>欧文・東アジアの書体名。どちらも図形の文字の書体になる。</summary>
    Public Class Font2
        Private ReadOnly m_Shape As Shape
        Friend Sub New(ByVal shape As Shape)
            m_Shape = shape
        End Sub
        Public Property Name As String
            Get
                Return m_Shape.TextFont.Name
            End Get
            Set(ByVal value As String)
                m_Shape.TextFont.Name = value
            End Set
        End Property
        Public Property NameFarEast As String
            Get
                Return m_Shape.TextFont.Name
            End Get
            Set(ByVal value As String)
                m_Shape.TextFont.Name = value
            End Set
        End Property
    End Class

    ''' <summary>調整ハンドルの値（1 から）。</summary>
    Public Class Adjustments
        Friend Values As New SortedDictionary(Of Integer, Single)
        Default Public Property Item(ByVal Index As Integer) As Single
            Get
                Dim v As Single
                ' An index that was never set reads as 0 in this stub, unlike Excel, which returns
                ' the shape type's default adjustment value.
                Values.TryGetValue(Index, v)
                Return v
            End Get
            Set(ByVal value As Single)
                Values(Index) = value
            End Set
        End Property
        Friend Function Clone() As Adjustments
            Return New Adjustments With {.Values = New SortedDictionary(Of Integer, Single)(Values)}
        End Function
    End Class

    ''' <summary>画像の上下左右の切り取り（元の画像の大きさでのポイント）。</summary>
    Public Class PictureFormat
        Public Property CropLeft As Single
        Public Property CropRight As Single
        Public Property CropTop As Single
        Public Property CropBottom As Single
        Friend Function Clone() As Object
            Return MemberwiseClone()
        End Function
    End Class

    ''' <summary>頂点をつないだフリーフォーム。曲線の区間も頂点を直線でつなぐ。</summary>
    Public Class FreeformBuilder
        Private ReadOnly m_Shapes As Shapes
        Private ReadOnly m_Points As New List(Of Drawing.PointF)

        Friend Sub New(ByVal shapes As Shapes, ByVal x As Single, ByVal y As Single)
            m_Shapes = shapes
            m_Points.Add(New Drawing.PointF(x, y))
        End Sub

        Public Sub AddNodes(ByVal SegmentType As MsoSegmentType, ByVal EditingType As MsoEditingType, ByVal X1 As Single, ByVal Y1 As Single,
                            Optional ByVal X2 As Object = Nothing, Optional ByVal Y2 As Object = Nothing, Optional ByVal X3 As Object = Nothing, Optional ByVal Y3 As Object = Nothing)
            ' X1 and Y1 always become the next vertex, and SegmentType and the other coordinates
            ' are ignored. In Excel, a curve segment added with msoEditingCorner treats X1, Y1 and
            ' X2, Y2 as control points and X3, Y3 as the end point.
            m_Points.Add(New Drawing.PointF(X1, Y1))
        End Sub

        Public Function ConvertToShape() As Shape
            Return m_Shapes.AddFreeform(m_Points)
        End Function
    End Class

End Namespace
