' Excel の代役（stand-in）: 図形とファイルの間をつなぐ NPOI の描画（.xlsx は XSSF、.xls は HSSF）。
' 開くときにもとからある図形を読み、保存のときに加えた図形を書き出す。グループは中の図形を一つずつ書く。
' .xls では角かっこ・中かっこ・吹き出しを四角形で書く（HSSF の図形の種類にないため）。

Namespace Microsoft.Office.Interop.Excel

    Friend Module NpoiDrawing
        Private Const Emu As Double = 12700     ' 1 ポイントの EMU

        Private Structure Placed
            Dim Shape As Shape
            Dim Left, Top, Rotation As Double
        End Structure

        ''' <summary>シートの描画にもとからある図形を、位置と大きさ（画像は中身も）付きで一覧に入れる。</summary>
        Friend Sub Load(ByVal shapes As Shapes)
            Dim ws As Worksheet = shapes.Sheet
            Dim dr As IDrawing = ws.Native.DrawingPatriarch
            If dr Is Nothing Then Return
            Dim natives As IEnumerable(Of Object)
            If TypeOf dr Is XSSFDrawing Then
                natives = CType(dr, XSSFDrawing).GetShapes().Cast(Of Object)()
            Else
                natives = CType(dr, HSSFPatriarch).Children.Cast(Of Object)()
            End If
            For Each n As Object In natives
                Dim a As IClientAnchor = TryCast(If(TypeOf n Is XSSFShape, CType(n, XSSFShape).GetAnchor(), CType(n, HSSFShape).Anchor), IClientAnchor)
                If a Is Nothing Then Continue For
                Dim l As Double = AnchorX(ws, a.Col1, a.Dx1, dr), t As Double = AnchorY(ws, a.Row1, a.Dy1, dr)
                Dim s As New Shape(ShapeKind.Native, l, t, AnchorX(ws, a.Col2, a.Dx2, dr) - l, AnchorY(ws, a.Row2, a.Dy2, dr) - t)
                s.NativeShape = n
                s.Owner = shapes
                ' Excel gives every shape a non-empty name, but here a shape read from a .xls file
                ' can be left with an empty name.
                s.Name = If(NativeName(n), String.Empty)    ' .xls の図形は名前を持たないことがある
                If TypeOf n Is IPicture Then s.PictureData = CType(n, IPicture).PictureData.Data
                shapes.Items.Add(s)
            Next
        End Sub

        Private Function NativeName(ByVal n As Object) As String
            Return If(TypeOf n Is XSSFShape, CType(n, XSSFShape).Name, CType(n, HSSFShape).Name)
        End Function

        Private Function AnchorX(ByVal ws As Worksheet, ByVal col As Integer, ByVal dx As Integer, ByVal dr As IDrawing) As Double
            Return ws.ColLeft(col + 1) + If(TypeOf dr Is XSSFDrawing, dx / Emu, dx / 1024.0 * ws.ColWidth(col + 1))
        End Function

        Private Function AnchorY(ByVal ws As Worksheet, ByVal row As Integer, ByVal dy As Integer, ByVal dr As IDrawing) As Double
            Return ws.RowTop(row + 1) + If(TypeOf dr Is XSSFDrawing, dy / Emu, dy / 256.0 * ws.RowHeight(row + 1))
        End Function

        ''' <summary>もとからある図形をファイルの描画から取り除く。</summary>
        Friend Sub Remove(ByVal s As Shape)
            If TypeOf s.NativeShape Is XSSFShape Then
                Dim xs As XSSFShape = CType(s.NativeShape, XSSFShape)
                xs.GetDrawing().GetCTDrawing().CellAnchors.Remove(xs.cellanchor)
            Else
                CType(s.Owner.Sheet.Native.DrawingPatriarch, HSSFPatriarch).RemoveShape(CType(s.NativeShape, HSSFShape))
            End If
            s.NativeShape = Nothing
        End Sub

        ''' <summary>加えた図形を重なり順にシートの描画へ書き出す。</summary>
        Friend Sub Write(ByVal ws As Worksheet)
            If ws.m_Shapes Is Nothing Then Return
            Dim placed As New List(Of Placed)
            For Each s In ws.m_Shapes.Items
                Flatten(s, New List(Of KeyValuePair(Of Double, Drawing.PointF)), placed)
                s.Written = True
            Next
            If placed.Count = 0 Then Return
            Dim dr As IDrawing = If(ws.Native.DrawingPatriarch, ws.Native.CreateDrawingPatriarch())
            For Each p In placed
                Dim a As IClientAnchor = MakeAnchor(ws, p.Left, p.Top, p.Shape.Width, p.Shape.Height, TypeOf dr Is XSSFDrawing)
                a.AnchorType = If(p.Shape.Placement = XlPlacement.xlMove, AnchorType.MoveDontResize,
                               If(p.Shape.Placement = XlPlacement.xlFreeFloating, AnchorType.DontMoveAndResize, AnchorType.MoveAndResize))
                If TypeOf dr Is XSSFDrawing Then
                    WriteXssf(ws, CType(dr, XSSFDrawing), CType(a, XSSFClientAnchor), p)
                Else
                    WriteHssf(ws, CType(dr, HSSFPatriarch), CType(a, HSSFClientAnchor), p)
                End If
            Next
        End Sub

        ' グループの中の図形は、外側へ向かって順にグループの回転をグループの中心の周りに受ける。
        Private Sub Flatten(ByVal s As Shape, ByVal turns As List(Of KeyValuePair(Of Double, Drawing.PointF)), ByVal placed As List(Of Placed))
            If s.Kind = ShapeKind.Native OrElse s.Written Then Return
            Dim c As New Drawing.PointF(CSng(s.Left + s.Width / 2), CSng(s.Top + s.Height / 2))
            If s.Kind = ShapeKind.Group Then
                Dim inner As New List(Of KeyValuePair(Of Double, Drawing.PointF)) From {New KeyValuePair(Of Double, Drawing.PointF)(s.Rotation, c)}
                inner.AddRange(turns)
                s.Children.ForEach(Sub(ch) Flatten(ch, inner, placed))
                Return
            End If
            Dim rot As Double = s.Rotation
            For Each t In turns
                Dim rad As Double = t.Key * Math.PI / 180, dx As Double = c.X - t.Value.X, dy As Double = c.Y - t.Value.Y
                c = New Drawing.PointF(CSng(t.Value.X + dx * Math.Cos(rad) - dy * Math.Sin(rad)), CSng(t.Value.Y + dx * Math.Sin(rad) + dy * Math.Cos(rad)))
                rot += t.Key
            Next
            placed.Add(New Placed With {.Shape = s, .Left = c.X - s.Width / 2, .Top = c.Y - s.Height / 2, .Rotation = rot})
        End Sub

        Private Function MakeAnchor(ByVal ws As Worksheet, ByVal l As Double, ByVal t As Double, ByVal w As Double, ByVal h As Double, ByVal xssf As Boolean) As IClientAnchor
            Dim c1, r1, c2, r2 As Integer, x1, y1, x2, y2 As Double
            ws.Locate(l, True, c1, x1)
            ws.Locate(t, False, r1, y1)
            ws.Locate(l + w, True, c2, x2)
            ws.Locate(t + h, False, r2, y2)
            If xssf Then Return New XSSFClientAnchor(CInt(x1 * Emu), CInt(y1 * Emu), CInt(x2 * Emu), CInt(y2 * Emu), c1 - 1, r1 - 1, c2 - 1, r2 - 1)
            Return New HSSFClientAnchor(Part(x1, ws.ColWidth(c1), 1023), Part(y1, ws.RowHeight(r1), 255), Part(x2, ws.ColWidth(c2), 1023), Part(y2, ws.RowHeight(r2), 255), c1 - 1, r1 - 1, c2 - 1, r2 - 1)
        End Function

        Private Function Part(ByVal offset As Double, ByVal size As Double, ByVal full As Integer) As Integer
            Return If(size <= 0, 0, Math.Min(full, CInt(offset / size * full)))
        End Function

        Private Sub WriteXssf(ByVal ws As Worksheet, ByVal dr As XSSFDrawing, ByVal a As XSSFClientAnchor, ByVal p As Placed)
            Dim s As Shape = p.Shape
            Dim spPr As NPOI.OpenXmlFormats.Dml.Spreadsheet.CT_ShapeProperties
            Select Case s.Kind
                Case ShapeKind.Picture
                    Dim pic As XSSFPicture = CType(dr.CreatePicture(a, ws.Book.Native.AddPicture(s.PictureData, PictureTypeOf(s.PictureData))), XSSFPicture)
                    spPr = pic.GetCTPicture().spPr
                    pic.GetCTPicture().nvPicPr.cNvPr.name = s.Name
                    Dim pf As PictureFormat = s.PictureFormat
                    If pf.CropLeft <> 0 OrElse pf.CropRight <> 0 OrElse pf.CropTop <> 0 OrElse pf.CropBottom <> 0 Then
                        Dim size As Drawing.SizeF = ImageSize(s.PictureData)
                        pic.GetCTPicture().blipFill.srcRect = New CT_RelativeRect With {
                            .l = CInt(pf.CropLeft / size.Width * 100000), .r = CInt(pf.CropRight / size.Width * 100000),
                            .t = CInt(pf.CropTop / size.Height * 100000), .b = CInt(pf.CropBottom / size.Height * 100000)}
                    End If
                Case ShapeKind.Line
                    Dim cx As XSSFConnector = dr.CreateConnector(a)
                    cx.ShapeType = ST_ShapeType.line
                    spPr = cx.GetCTConnector().spPr
                    cx.GetCTConnector().nvCxnSpPr.cNvPr.name = s.Name
                Case Else
                    Dim sh As XSSFSimpleShape = If(s.Kind = ShapeKind.TextBox, dr.CreateTextbox(a), dr.CreateSimpleShape(a))
                    spPr = sh.GetCTShape().spPr
                    sh.GetCTShape().nvSpPr.cNvPr.name = s.Name
                    If s.Kind = ShapeKind.AutoShape Then
                        sh.ShapeType = CInt(PresetOf(s.AutoShapeType))
                        If s.Adjustments.Values.Count > 0 Then
                            spPr.prstGeom.avLst = New CT_GeomGuideList With {.gd = s.Adjustments.Values.Select(
                                Function(kv) New CT_GeomGuide With {.name = "adj" & kv.Key, .fmla = "val " & CLng(kv.Value * 100000)}).ToList()}
                        End If
                    ElseIf s.Kind = ShapeKind.Freeform Then
                        spPr.prstGeom = Nothing
                        spPr.custGeom = PathOf(s)
                    End If
                    If s.Text <> String.Empty Then TextXssf(ws.Book, sh, s)
            End Select
            spPr.xfrm = New CT_Transform2D With {.off = New CT_Point2D With {.x = CLng(p.Left * Emu), .y = CLng(p.Top * Emu)},
                                                 .ext = New CT_PositiveSize2D With {.cx = CLng(s.Width * Emu), .cy = CLng(s.Height * Emu)}}
            spPr.xfrm.rot = CInt(p.Rotation * 60000)
            spPr.xfrm.flipH = s.FlipH
            spPr.xfrm.flipV = s.FlipV
            Dim ln As CT_LineProperties = If(spPr.ln, spPr.AddNewLn())
            ln.solidFill = Nothing
            ln.noFill = Nothing
            If s.Line.Visible = MsoTriState.msoFalse Then
                ln.noFill = New CT_NoFillProperties()
            Else
                ln.w = CInt(s.Line.Weight * Emu)
                ln.solidFill = SolidOf(s.Line.ForeColor.RGB)
                ln.prstDash = New CT_PresetLineDashProperties With {.val = DashOf(s.Line.DashStyle)}
                If s.Line.BeginArrowheadStyle <> MsoArrowheadStyle.msoArrowheadNone Then ln.headEnd = ArrowOf(s.Line.BeginArrowheadStyle, s.Line.BeginArrowheadWidth, s.Line.BeginArrowheadLength)
                If s.Line.EndArrowheadStyle <> MsoArrowheadStyle.msoArrowheadNone Then ln.tailEnd = ArrowOf(s.Line.EndArrowheadStyle, s.Line.EndArrowheadWidth, s.Line.EndArrowheadLength)
            End If
            If s.Kind <> ShapeKind.Line Then
                spPr.solidFill = Nothing
                spPr.noFill = Nothing
                If s.Fill.Visible = MsoTriState.msoFalse Then spPr.noFill = New CT_NoFillProperties() Else spPr.solidFill = SolidOf(s.Fill.ForeColor.RGB)
            End If
        End Sub

        Private Sub TextXssf(ByVal book As Workbook, ByVal sh As XSSFSimpleShape, ByVal s As Shape)
            Dim rts As New XSSFRichTextString(s.Text)
            rts.ApplyFont(s.TextFont.ToNative(book))
            sh.SetText(rts)
            For Each para As XSSFTextParagraph In sh.TextParagraphs
                para.TextAlign = If(s.HorizontalAlignment = Constants.xlCenter, TextAlign.CENTER, If(s.HorizontalAlignment = Constants.xlRight, TextAlign.RIGHT, TextAlign.LEFT))
            Next
            sh.VerticalAlignment = If(s.VerticalAlignment = Constants.xlCenter, VerticalAlignment.Center, If(s.VerticalAlignment = Constants.xlBottom, VerticalAlignment.Bottom, VerticalAlignment.Top))
            sh.LeftInset = s.TextFrame.MarginLeft
            sh.RightInset = s.TextFrame.MarginRight
            sh.TopInset = s.TextFrame.MarginTop
            sh.BottomInset = s.TextFrame.MarginBottom
            sh.WordWrap = s.TextFrame2.WordWrap <> MsoTriState.msoFalse
            If s.IsVertical() Then
                sh.GetCTShape().txBody.bodyPr.vert = If(s.Orientation = XlOrientation.xlUpward, ST_TextVerticalType.vert270,
                                                     If(s.Orientation = XlOrientation.xlDownward, ST_TextVerticalType.vert, ST_TextVerticalType.eaVert))
            End If
        End Sub

        ' フリーフォームの頂点を、いまの大きさに合わせた直線の区間（3 次ベジェで表す）の道筋にする。
        Private Function PathOf(ByVal s As Shape) As CT_CustomGeometry2D
            Dim w As Long = Math.Max(1L, CLng(s.Width * Emu)), h As Long = Math.Max(1L, CLng(s.Height * Emu))
            Dim pt = Function(q As Drawing.PointF) New CT_AdjPoint2D With {
                .x = CLng(If(s.PointsSize.Width = 0, 0, q.X / s.PointsSize.Width * w)).ToString(),
                .y = CLng(If(s.PointsSize.Height = 0, 0, q.Y / s.PointsSize.Height * h)).ToString()}
            Dim path As New CT_Path2D With {.w = w, .h = h, .moveto = New CT_Path2DMoveTo With {.pt = pt(s.Points(0))}}
            For i As Integer = 1 To s.Points.Count - 1
                path.cubicBezTo.Add(New CT_Path2DCubicBezierTo With {.pt = New List(Of CT_AdjPoint2D) From {pt(s.Points(i - 1)), pt(s.Points(i)), pt(s.Points(i))}})
            Next
            Return New CT_CustomGeometry2D With {.avLst = New CT_GeomGuideList, .gdLst = New CT_GeomGuideList,
                .rect = New CT_GeomRect With {.l = "l", .t = "t", .r = "r", .b = "b"},
                .pathLst = New CT_Path2DList With {.path = New List(Of CT_Path2D) From {path}}}
        End Function

        Private Function SolidOf(ByVal rgb As Integer) As CT_SolidColorFillProperties
            Dim f As New CT_SolidColorFillProperties
            f.AddNewSrgbClr().val = New Byte() {CByte(rgb And &HFF), CByte((rgb >> 8) And &HFF), CByte((rgb >> 16) And &HFF)}
            Return f
        End Function

        ''' <summary>
        ''' Dash styles not listed fall back to a solid line, and styles 2, 3 and 11 all become the
        ''' same system dot, while Excel keeps the dash style that was set.
        ''' </summary>
        Private Function DashOf(ByVal d As MsoLineDashStyle) As ST_PresetLineDashVal
            Select Case CInt(d)
                Case 2, 3, 11 : Return ST_PresetLineDashVal.sysDot
                Case 4 : Return ST_PresetLineDashVal.dash
                Case 5 : Return ST_PresetLineDashVal.dashDot
                Case 7 : Return ST_PresetLineDashVal.lgDash
                Case 10 : Return ST_PresetLineDashVal.sysDash
            End Select
            Return ST_PresetLineDashVal.solid
        End Function

        Private Function ArrowOf(ByVal style As MsoArrowheadStyle, ByVal w As MsoArrowheadWidth, ByVal len As MsoArrowheadLength) As CT_LineEndProperties
            Return New CT_LineEndProperties With {
                .type = If(style = MsoArrowheadStyle.msoArrowheadOpen, ST_LineEndType.arrow, If(style = MsoArrowheadStyle.msoArrowheadOval, ST_LineEndType.oval, ST_LineEndType.triangle)),
                .w = If(w = MsoArrowheadWidth.msoArrowheadNarrow, ST_LineEndWidth.sm, If(w = MsoArrowheadWidth.msoArrowheadWide, ST_LineEndWidth.lg, ST_LineEndWidth.med)),
                .len = If(len = MsoArrowheadLength.msoArrowheadShort, ST_LineEndLength.sm, If(len = MsoArrowheadLength.msoArrowheadLong, ST_LineEndLength.lg, ST_LineEndLength.med))}
        End Function

        Private Function PresetOf(ByVal t As MsoAutoShapeType) As ST_ShapeType
            ' Only ovals, double brackets, double braces, left brackets and line callout 3 keep
            ' their own preset here, and every other autoshape type is saved as a rectangle,
            ' whereas Excel saves each autoshape with the type it was given.
            Select Case t
                Case MsoAutoShapeType.msoShapeOval : Return ST_ShapeType.ellipse
                Case MsoAutoShapeType.msoShapeDoubleBracket : Return ST_ShapeType.bracketPair
                Case MsoAutoShapeType.msoShapeDoubleBrace : Return ST_ShapeType.bracePair
                Case MsoAutoShapeType.msoShapeLeftBracket : Return ST_ShapeType.leftBracket
                Case MsoAutoShapeType.msoShapeLineCallout3 : Return ST_ShapeType.borderCallout3
            End Select
            Return ST_ShapeType.rect
        End Function

        Private Sub WriteHssf(ByVal ws As Worksheet, ByVal dr As HSSFPatriarch, ByVal a As HSSFClientAnchor, ByVal p As Placed)
            Dim s As Shape = p.Shape
            Dim hs As HSSFShape
            Select Case s.Kind
                Case ShapeKind.Picture
                    hs = CType(dr.CreatePicture(a, ws.Book.Native.AddPicture(s.PictureData, PictureTypeOf(s.PictureData))), HSSFShape)
                Case ShapeKind.TextBox
                    Dim tb As HSSFTextbox = CType(dr.CreateTextbox(a), HSSFTextbox)
                    tb.MarginLeft = CInt(s.TextFrame.MarginLeft * Emu)
                    tb.MarginRight = CInt(s.TextFrame.MarginRight * Emu)
                    tb.MarginTop = CInt(s.TextFrame.MarginTop * Emu)
                    tb.MarginBottom = CInt(s.TextFrame.MarginBottom * Emu)
                    tb.HorizontalAlignment = If(s.HorizontalAlignment = Constants.xlCenter, NPOI.HSSF.Record.HorizontalTextAlignment.Center,
                                             If(s.HorizontalAlignment = Constants.xlRight, NPOI.HSSF.Record.HorizontalTextAlignment.Right, NPOI.HSSF.Record.HorizontalTextAlignment.Left))
                    tb.VerticalAlignment = If(s.VerticalAlignment = Constants.xlCenter, NPOI.HSSF.Record.VerticalTextAlignment.Center,
                                           If(s.VerticalAlignment = Constants.xlBottom, NPOI.HSSF.Record.VerticalTextAlignment.Bottom, NPOI.HSSF.Record.VerticalTextAlignment.Top))
                    hs = tb
                Case ShapeKind.Freeform
                    Dim poly As HSSFPolygon = dr.CreatePolygon(a)
                    Dim w As Integer = Math.Max(1, CInt(s.PointsSize.Width * 20)), h As Integer = Math.Max(1, CInt(s.PointsSize.Height * 20))
                    poly.SetPolygonDrawArea(w, h)
                    poly.SetPoints(s.Points.Select(Function(q) CInt(q.X * 20)).ToArray(), s.Points.Select(Function(q) CInt(q.Y * 20)).ToArray())
                    hs = poly
                Case Else
                    Dim ss As HSSFSimpleShape = dr.CreateSimpleShape(a)
                    ' In .xls any autoshape other than an oval becomes a rectangle, not only the
                    ' bracket, brace and callout kinds.
                    ss.ShapeType = If(s.Kind = ShapeKind.Line, HSSFSimpleShape.OBJECT_TYPE_LINE,
                                      If(s.AutoShapeType = MsoAutoShapeType.msoShapeOval, HSSFSimpleShape.OBJECT_TYPE_OVAL, HSSFSimpleShape.OBJECT_TYPE_RECTANGLE))
                    hs = ss
            End Select
            ' Rotation is rounded to whole degrees for .xls, while Excel's Rotation property keeps
            ' fractional degrees.
            hs.RotationDegree = CShort(Math.Round(p.Rotation))
            hs.IsFlipHorizontal = s.FlipH
            hs.IsFlipVertical = s.FlipV
            If s.Line.Visible = MsoTriState.msoFalse Then
                hs.LineStyle = LineStyle.None
            Else
                hs.LineWidth = CInt(s.Line.Weight * Emu)
                Dim c As Integer = s.Line.ForeColor.RGB
                hs.SetLineStyleColor(c And &HFF, (c >> 8) And &HFF, (c >> 16) And &HFF)
                ' For .xls every dash style collapses to one of three: solid, system dash or
                ' system dot.
                hs.LineStyle = If(s.Line.DashStyle = MsoLineDashStyle.msoLineSolid, LineStyle.Solid, If(CInt(s.Line.DashStyle) >= 4 AndAlso CInt(s.Line.DashStyle) <> 11, LineStyle.DashSys, LineStyle.DotSys))
            End If
            hs.IsNoFill = s.Fill.Visible = MsoTriState.msoFalse OrElse s.Kind = ShapeKind.Line
            If Not hs.IsNoFill Then
                Dim c As Integer = s.Fill.ForeColor.RGB
                hs.SetFillColor(c And &HFF, (c >> 8) And &HFF, (c >> 16) And &HFF)
            End If
            If s.Text <> String.Empty AndAlso TypeOf hs Is HSSFSimpleShape AndAlso s.Kind <> ShapeKind.Picture Then
                Dim rts As New HSSFRichTextString(s.Text)
                rts.ApplyFont(s.TextFont.ToNative(ws.Book))
                CType(hs, HSSFSimpleShape).String = rts
            End If
        End Sub

        Private Function PictureTypeOf(ByVal d As Byte()) As PictureType
            If d.Length > 3 AndAlso d(0) = &H89 AndAlso d(1) = &H50 Then Return PictureType.PNG
            If d.Length > 3 AndAlso d(0) = &H47 AndAlso d(1) = &H49 Then Return PictureType.GIF
            If d.Length > 3 AndAlso d(0) = &H42 AndAlso d(1) = &H4D Then Return PictureType.BMP
            If d.Length > 44 AndAlso d(40) = &H20 AndAlso d(41) = &H45 AndAlso d(42) = &H4D AndAlso d(43) = &H46 Then Return PictureType.EMF
            Return PictureType.JPEG
        End Function

        ''' <summary>画像の大きさ（ポイント）。拡張メタファイルはヘッダーの枠（0.01mm 単位）から。読めなければ 1 インチ四方。</summary>
        Friend Function ImageSize(ByVal data As Byte()) As Drawing.SizeF
            If PictureTypeOf(data) = PictureType.EMF Then
                Return New Drawing.SizeF((BitConverter.ToInt32(data, 32) - BitConverter.ToInt32(data, 24)) * 72.0F / 2540,
                                         (BitConverter.ToInt32(data, 36) - BitConverter.ToInt32(data, 28)) * 72.0F / 2540)
            End If
            Try
                Using ms As New MemoryStream(data), img As Drawing.Image = Drawing.Image.FromStream(ms)
                    Dim dx As Single = If(img.HorizontalResolution > 0, img.HorizontalResolution, 96), dy As Single = If(img.VerticalResolution > 0, img.VerticalResolution, 96)
                    Return New Drawing.SizeF(img.Width * 72.0F / dx, img.Height * 72.0F / dy)
                End Using
            Catch
                Return New Drawing.SizeF(72, 72)
            End Try
        End Function
    End Module

End Namespace
