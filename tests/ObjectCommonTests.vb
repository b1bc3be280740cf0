Imports System.Drawing.Drawing2D
Imports IxvoRia

' Rules the drawing of a page's objects rests on: pen styles, alpha-blended fills, text placement in
' ellipses and brackets, and the label of a measure line.
Public Class ObjectCommonTests

    <Fact>
    Public Sub PenStyles_GiveTheDashPatternsOfTheRotatedEllipseAndHideTheNullPen()
        Dim styles = {mObjectCommon.cPenStyle.mm_PS_DOT, mObjectCommon.cPenStyle.mm_PS_FLATDOT, mObjectCommon.cPenStyle.mm_PS_DASH, mObjectCommon.cPenStyle.mm_PS_DASHDOT}
        Dim patterns = {New Single() {2, 2}, New Single() {2, 2}, New Single() {4, 4}, New Single() {6, 4, 2, 4}}
        For i As Integer = 0 To 3
            Using p As New Pen(Color.Black, 2)
                mObjectCommon.SetGDIPlusPenStyle(p, styles(i))
                Assert.Equal(String.Join(",", patterns(i)), String.Join(",", p.DashPattern))
                Assert.Equal(If(i = 0, DashCap.Round, DashCap.Flat), p.DashCap)
            End Using
        Next
        Using p As New Pen(Color.Black, 2)
            mObjectCommon.SetGDIPlusPenStyle(p, mObjectCommon.cPenStyle.mm_PS_NULL)
            Assert.Equal(0, CInt(p.Color.A))
            mObjectCommon.SetGDIPlusDashStyle(p, CType(3, mObjectCommon.cPenStyle))   ' as stored in an album file
            Assert.Equal(DashStyle.DashDot, p.DashStyle)
        End Using
    End Sub

    <Fact>
    Public Sub AlphaBlendPercent_IsTheTransparencyOfTheBackgroundOnlyWhenBlending()
        Using b = mObjectCommon.GetAlphaBlendSolidBrush(True, RGB(255, 0, 0), 60)
            Assert.Equal(Color.FromArgb(102, 255, 0, 0).ToArgb(), b.Color.ToArgb())
        End Using
        Using b = mObjectCommon.GetAlphaBlendSolidBrush(False, RGB(255, 0, 0), 60)
            Assert.Equal(255, CInt(b.Color.A))
        End Using
    End Sub

    <Fact>
    Public Sub TextBoxes_FitInsideEllipseAndBrackets()
        cPublicVar.CPointToPixelY = 96 / 72
        Dim e As New cEllipse With {.PX1 = 10, .PY1 = 20, .LineWeightIndex = 0}
        mEllipseObject.GetEllipseFromTextBoxRect(70, 30, e)
        Dim r As RectangleF = mEllipseObject.GetRotatedEllipseTextBoxRect(e)
        ' The text box's corner lies on the ellipse, and the unrotated text box is centred in it.
        Dim a = (e.PX2 - e.PX1) / 2, b = (e.PY2 - e.PY1) / 2
        Assert.Equal(1.0, (r.Width / 2 / a) ^ 2 + (r.Height / 2 / b) ^ 2, 3)
        Assert.Equal(CDbl((e.PX1 + e.PX2) / 2), CDbl(e.PL + e.pW / 2), 3)
        e.rotation = CSng(Math.PI / 2)
        Dim rr = mEllipseObject.GetRotatedEllipseTextBoxRect(e)
        Assert.Equal(CDbl(r.Width), CDbl(rr.Height), 3)

        ' Brackets inset the text by the corner radius, 7 % of the shorter side, at top and bottom.
        Assert.Equal(7.0, CDbl(mBracketsObject.GetR(0, 0, 100, 300)), 3)
        Dim br As New cRect With {.PX1 = 0, .PY1 = 0, .LineWeightIndex = 0}
        mBracketsObject.GetBracketsFromTextBoxRect(200, 20, br)
        Assert.Equal(20.0, CDbl(br.PY2 - 2 * mBracketsObject.GetR(br.PX1, br.PY1, br.PX2, br.PY2)), 3)
        Assert.Equal(20.0, CDbl(br.PY2 - 2 * mLeftBracketObject.GetLeftR(br.PY1, br.PY2)), 3)
    End Sub

    <Fact>
    Public Sub MeasureLabel_TakesItsArrowsTextAndSideOfTheLine()
        Dim m As New cMeasure
        m.Row = mMeasureObject.EnumMeasureRow.MM_Double
        m.ArrowObjNum(0) = 11 : m(0) = "1.20" : m.FlagStaggered(0) = False
        m.ArrowObjNum(1) = 12 : m(1) = "3.00" : m.FlagStaggered(1) = True
        m.FlagAttachPreFirstLineText = True
        m.FlagAttachPostSecondLineText = True

        Dim first = mArrowDrawMeasure.GetMeasureInfo(m, 11)
        Dim total = mArrowDrawMeasure.GetMeasureInfo(m, 12)
        Assert.Equal("L=1.20", first.strMeasure)
        Assert.Equal("3.00m", total.strMeasure)      ' the last arrow of a double row is the second line
        Assert.Equal(String.Empty, mArrowDrawMeasure.GetMeasureInfo(m, 99).strMeasure)

        Dim sz As New SizeF(40, 12)
        Assert.Equal(New RectangleF(100, 200 - 12 - 2, 40, 12), mArrowDrawMeasure.GetMeasureRectangleF(100, 200, m, first, sz, 2))
        Assert.Equal(New RectangleF(100, 202, 40, 12), mArrowDrawMeasure.GetMeasureRectangleF(100, 200, m, total, sz, 2))
        m.Type = mMeasureObject.EnumMeasureType.MM_Vert
        Assert.Equal(New RectangleF(100 - 12 - 2, 200, 12, 40), mArrowDrawMeasure.GetMeasureRectangleF(100, 200, m, first, sz, 2))

        ' A label with a background keeps a gap to the line; one without overlaps it slightly.
        cPublicVar.CMillToPixelY = 96 / 25.4F
        Assert.True(mArrowDrawMeasure.GetMeasureBT(0) > 0)
        Assert.True(mArrowDrawMeasure.GetMeasureBT(-1) < 0)
    End Sub

    ' A pole whose excluded distance is not a whole number of intervals starts with a part band
    ' inside the pole, never past its end (20 px bands, 25 px excluded: first band 15 px).
    <Fact>
    Public Sub Pole_FirstBandStaysInsideThePole()
        cPublicVar.CMillToPixelX = 96 / 25.4F
        Dim pole As New cPole With {.PX1 = 50, .PY1 = 50, .PX2 = 250, .PY2 = 50, .Distance = 10, .PoleInterval = 1, .ExcludedDistance = 1.25F,
            .PoleWidth = 5, .PoleForeColorIndex = 16, .PoleBackColorIndex = -1, .StartColorIndex = 0, .PenStyle = mObjectCommon.cPenStyle.mm_PS_NULL, .FlagEndRightAngle = True}
        Using bmp As New Bitmap(300, 100), g = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            mPoleDraw.DrawPole(g, 1, pole)
            Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(47, 50).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(57, 50).ToArgb())
        End Using
    End Sub

    ' A two-point curve with an arrow is drawn along its own two points only, at the page origin.
    <Fact>
    Public Sub TwoPointCurveWithArrow_StaysOnItsLine()
        Dim poly As New cPolygon With {.FreeFormType = mPolygonObject.EnumFreeFormType.mm_PolyLine, .PolyLineType = mPolygonObject.EnumPolyLineType.mm_LineTypeCurve,
            .BackColorIndex = -1, .LineColorIndex = 0, .LineWeightIndex = 3, .PenStyle = mObjectCommon.cPenStyle.mm_PS_SOLID,
            .BeginArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_None, .EndArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_Triangle}
        poly(0) = New mPolygonObject.Vector2f With {.x = 50, .y = 50}
        poly(1) = New mPolygonObject.Vector2f With {.x = 150, .y = 50}
        Using bmp As New Bitmap(300, 200), g = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            mPolygonDraw.DrawPolygon(g, 1, poly, 100, 100)
            Assert.True(bmp.GetPixel(200, 150).R < 128)     ' the curve itself
            For y = 0 To 139
                For x = 0 To 299
                    Assert.True(bmp.GetPixel(x, y).R > 128, "ink at " & x & "," & y)
                Next
            Next
        End Using
    End Sub

End Class
