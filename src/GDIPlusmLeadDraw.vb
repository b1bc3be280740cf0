' Draws a lead object, a label tied to an end point (PX2, PY2). The drawing order is: a filled
' background polygon behind the text, a connector line from the end point to a corner of the text
' area, the arrowed line from (X1, Y1) to the end point when FlagLineShow is set, and finally the
' text. The polygon, the connector corner and the text position are all rotated about the end
' point by the same angle from VerifyLeadAngle, so they stay aligned. Under On Error Resume Next,
' a failing step is skipped.
Option Strict Off
Option Explicit On
Module GDIPlusmLeadDraw
    Public Sub GDIPlusDrawLead(ByVal g As Graphics, ByVal tmpPageScale As Single, ByVal cObject As cLead, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)
        Dim tmpSngRetValus As Single
        Dim tmpColor As Integer
        Dim tmpFlg As Boolean
        Dim tmpStr As String, tmpFontHeight As Single
        Dim tmpFontStyle As System.Drawing.FontStyle, tmpTextColor As System.Drawing.Color
        Dim tmpPenStyle As mObjectCommon.cPenStyle
        Dim tmpFontWeight As Integer
        Dim lpPT4(3) As PointF
        On Error Resume Next
        ' These quality settings remain on the Graphics after this routine returns, because only
        ' the transform is reset at the end.
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
        Dim tRct As System.Drawing.RectangleF
        Dim tPt As System.Drawing.PointF
        Dim tmpInteger As Integer
        Dim tmpSB As System.Drawing.SolidBrush
        Dim tmpFontAngle As Integer, tmpString As String
        Dim tmpRadianAngle As Double
        Dim Arrow As mArrowObject.ArrowHead
        Dim X1 As Single, Y1 As Single, X2 As Single, Y2 As Single, rX As Single = 0, rY As Single = 0, ReturnX As Single = 0, ReturnY As Single = 0
        Dim ptsI() As Point, MyPen As System.Drawing.Pen
        Dim ii As Integer
        With cObject
            X1 = Xorg + .PX1 * tmpPageScale
            Y1 = Yorg + .PY1 * tmpPageScale
            X2 = Xorg + .PX2 * tmpPageScale
            Y2 = Yorg + .PY2 * tmpPageScale
            tmpColor = mObjectDraw.retColor(.BackColorIndex)
            tmpSngRetValus = mObjectDraw.retLineWeight(.LineWeightIndex)
            tmpTextColor = cAlbum2.ToColor(mObjectDraw.retColor(.LineColorIndex))
            tmpPenStyle = .PenStyle

            Arrow.tmBeginArrowHeadSize = .BeginArrowHeadSize
            Arrow.tmBeginArrowHeadStyle = .BeginArrowHeadStyle
            Arrow.tmEndArrowHeadSize = .EndArrowHeadSize
            Arrow.tmEndArrowHeadStyle = .EndArrowHeadStyle
        End With
        tRct = GDIPlusmLeadObject.GDIPlusGetTextRectF(g, cObject, tmpPageScale)
        ' The text rectangle is computed without the origin, which is why Xorg and Yorg are added
        ' next. The anchor is the rectangle's top-left corner moved down by one scaled unit.
        tPt = New System.Drawing.PointF(tRct.Left, tRct.Top + 1 * tmpPageScale)

        tPt.X = Xorg + tPt.X
        tPt.Y = Yorg + tPt.Y

        tmpString = cObject.strText
        tmpStr = mFontName.GetFontNameArray(cObject.RectFontName)
        tmpFontHeight = cObject.RectFontSize
        tmpFontHeight = tmpFontHeight * tmpPageScale
        ' The drawn font size has a floor of 2 scaled units.
        If tmpFontHeight < (2 * tmpPageScale) Then
            tmpFontHeight = (2 * tmpPageScale)
        End If
        tmpInteger = mObjectDraw.retColor(cObject.RectFontColorIndex)
        If cObject.RectFontBold = True Then
            tmpFontWeight = 700
        Else
            tmpFontWeight = 400
        End If
        tmpFlg = cObject.RectFontBold
        ' The verified angle is in radians, and it is converted to whole degrees for
        ' RotateTransform. For example, 0.5236 rad becomes 30.0, which CInt rounds to 30.
        tmpRadianAngle = mLeadObject.VerifyLeadAngle(cObject.Angle, cObject.FlagLineShow)
        tmpFontAngle = CInt(tmpRadianAngle * 180 / Math.PI)


        ' The background polygon and the connector are drawn only when there is text, so an empty
        ' label shows just the arrow line.
        If cObject.strText <> String.Empty Then
            ReDim ptsI(3)
            GDIPlusmLeadObject.GDIPlusGetLeadTextBackPolygon(g, cObject, Xorg, Yorg, tmpPageScale, lpPT4)
            ' The polygon corners are rounded to integer Points for FillPolygon.
            For ii = 0 To cDrawPicture.GetUbound(lpPT4, 0)
                ptsI(ii).X = CInt(lpPT4(ii).X)
                ptsI(ii).Y = CInt(lpPT4(ii).Y)
            Next ii

            If tmpColor <> -1 Then
                tmpSB = New System.Drawing.SolidBrush(cAlbum2.ToColor(tmpColor))
                g.FillPolygon(tmpSB, ptsI, System.Drawing.Drawing2D.FillMode.Alternate)
                tmpSB.Dispose()
            End If
            If tmpPenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then
                MyPen = New Pen(tmpTextColor, tmpSngRetValus)
                mObjectCommon.SetGDIPlusPenStyle(MyPen, tmpPenStyle)
                ' The connector runs from the end point to the rotated corner of the text bounding
                ' area returned by GDIPlusGetEndPointF.
                Dim ptF As PointF = GDIPlusmLeadObject.GDIPlusGetEndPointF(g, cObject, Xorg, Yorg, tmpPageScale)
                g.DrawLine(MyPen, X2, Y2, ptF.X, ptF.Y)
                MyPen.Dispose()
            End If
        End If

        If cObject.FlagLineShow = True Then
            If tmpPenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then
                GDIPlusmArrowDraw.GDIPlusDrawArrowHead(g, Arrow, tmpSngRetValus, tmpTextColor, tmpPenStyle, tmpPageScale, X1, Y1, X2, Y2, True)
            End If
        End If

        tmpFontStyle = System.Drawing.FontStyle.Regular
        If tmpFontWeight = 700 Then tmpFontStyle = tmpFontStyle Or System.Drawing.FontStyle.Bold

        Dim tmpFont2 As Font = New Font(tmpStr, tmpFontHeight, tmpFontStyle)
        Dim tmpBrush As SolidBrush = New System.Drawing.SolidBrush(cAlbum2.ToColor(tmpInteger))


        Dim mStrFormatX As Single
        Dim mStrFormatY As Single

        ' The text anchor is rotated about the end point by the same radian angle as the polygon.
        ' The device is then translated to that point and rotated, so the string's local (0,0)
        ' lands on it.
        rX = tPt.X - X2
        rY = tPt.Y - Y2
        mArrowObject.RotateXY(rX, rY, tmpRadianAngle, ReturnX, ReturnY)
        mStrFormatY = ReturnY
        mStrFormatX = ReturnX
        tPt.X = mStrFormatX + X2
        tPt.Y = mStrFormatY + Y2

        g.TranslateTransform(tPt.X, tPt.Y)
        g.RotateTransform(tmpFontAngle)
        g.DrawString(tmpString, tmpFont2, tmpBrush, 0, 0)
        ' ResetTransform clears the whole transform, including any transform the caller had set
        ' before this call.
        g.ResetTransform()


        tmpFont2.Dispose()

        tmpBrush.Dispose()
    End Sub
End Module
