' Draws an ellipse object onto a GDI+ surface by scaling its stored corners by the page scale and
' shifting them by the origin. It fills the background first, then draws the outline, then draws
' the attached text box last so the text sits on top. Unrotated ellipses use the built-in GDI+
' ellipse calls. Rotated ones are filled through a path and outlined by stepping along the
' parametric ellipse, with dash and dot patterns made by measuring the chord length travelled.
' Because the main routine runs under On Error Resume Next, a failing step is skipped and drawing
' carries on.
Option Strict Off
Option Explicit On
Module GDIPlusmEllipseDraw
    Public Sub GDIPlusDrawEllipse(ByVal g As Graphics, ByVal tmpPageScale As Single, ByVal mObj As cEllipse, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)
        On Error Resume Next
        With mObj
            Dim X1 As Single = Xorg + .PX1 * tmpPageScale
            Dim Y1 As Single = Yorg + .PY1 * tmpPageScale
            Dim X2 As Single = Xorg + .PX2 * tmpPageScale
            Dim Y2 As Single = Yorg + .PY2 * tmpPageScale
            Dim bkCol As Integer = mObjectDraw.retColor(.BackColorIndex)
            Dim LineWt As Single = mObjectDraw.retLineWeight(.LineWeightIndex)
            Dim LineCol As Color = cAlbum2.ToColor(mObjectDraw.retColor(.LineColorIndex))
            Dim PenStyle As mObjectCommon.cPenStyle = .PenStyle

            Dim TextY As Single, TextX As Single, R As Drawing.RectangleF
            If mObj.FlagTextBoxShow Then
                If mObj.AutoSize Then
                    ' AutoSize objects pass their scaled corners for recalculation first, before
                    ' the text anchor and the stroke padding below are worked out.
                    mYokoTextBoxDraw.GetReCalculatedX2Y2(mObj, tmpPageScale, X1, Y1, X2, Y2, mObjectCommon.EnumObjectSelect.mm_Ellipse, Xorg, Yorg)
                End If
                With mObj
                    If .rotation <> 0 Then
                        R = mEllipseObject.GetRotatedEllipseTextBoxRect(mObj)
                        ' The text anchor is the bottom-right corner of the text box (Left+Width,
                        ' Top+Height), scaled and shifted. Rotated ellipses take that box from the
                        ' rotated-rectangle helper, and unrotated ones take it from the stored
                        ' PL/pW/pt/pH values.
                        TextX = Xorg + (R.Left + R.Width) * tmpPageScale
                        TextY = Yorg + (R.Top + R.Height) * tmpPageScale
                    Else
                        TextX = Xorg + (.PL + .pW) * tmpPageScale
                        TextY = Yorg + (.pt + .pH) * tmpPageScale
                    End If
                End With

                ' When a text box is shown, the ellipse bounds are pushed outward by half the
                ' stroke width in pixels, with at least 1 on each side. For example, if
                ' LineWt*CPointToPixelX is 1.2, tx is 0.6, which is then raised to 1, so the
                ' rectangle grows by 2 in width.
                Dim tx As Single = LineWt * cPublicVar.CPointToPixelX / 2
                Dim ty As Single = LineWt * cPublicVar.CPointToPixelY / 2
                If tx < 1 Then tx = 1
                If ty < 1 Then ty = 1
                X1 = X1 - tx
                Y1 = Y1 - ty
                X2 = X2 + tx
                Y2 = Y2 + ty
            End If
            ' Width and height come straight from the corner differences, so reversed corners give
            ' a negative size here. The rotated branches use Math.Abs for the radii and the corner
            ' midpoint as the centre instead.
            Dim myEllipseF As New RectangleF(X1, Y1, X2 - X1, Y2 - Y1)
            Dim MyPen As New Pen(LineCol, LineWt)
            If bkCol <> -1 Then
                ' The fill runs only when the back color index resolves to something other than
                ' -1. The brush may be alpha-blended, and it is disposed right after the fill.
                Dim mbkBrush As SolidBrush = mObjectCommon.GetAlphaBlendSolidBrush(mObj.FlagAlphaBlend, bkCol, mObj.AlphaBlendPercent)

                If mObj.rotation = 0 Then
                    g.FillEllipse(mbkBrush, myEllipseF)
                Else
                    FillGDIPlusRotatedEllipse(g, mbkBrush, New PointF((X1 + X2) / 2, (Y1 + Y2) / 2), Math.Abs((X2 - X1) / 2), Math.Abs((Y2 - Y1) / 2), mObj.rotation)
                End If
                mbkBrush.Dispose()
            End If
            If PenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then
                If mObj.rotation = 0 Then
                    ' The pen style is applied only on the unrotated path, because the rotated
                    ' outline routine builds its own dash and dot pattern segment by segment.
                    mObjectCommon.SetGDIPlusPenStyle(MyPen, PenStyle)
                    ' The outline rectangle is rounded to whole pixels with CInt, while the fill
                    ' uses the float rectangle, so the outline and the fill can differ by under a
                    ' pixel.
                    g.DrawEllipse(MyPen, New Rectangle(CInt(myEllipseF.Left), CInt(myEllipseF.Top), CInt(myEllipseF.Width), CInt(myEllipseF.Height)))
                Else
                    DrawGDIPlusRotatedEllipse(g, LineCol, PenStyle, LineWt, MyPen, New PointF((X1 + X2) / 2, (Y1 + Y2) / 2), Math.Abs((X2 - X1) / 2), Math.Abs((Y2 - Y1) / 2), mObj.rotation)
                End If
            End If
            If mObj.FlagTextBoxShow Then
                ' The text is drawn after the fill and the outline so that neither of them covers
                ' it.
                GDIPlusmYokoTextBoxDraw.GDIPlusDrawYokoText(g, TextX, TextY, tmpPageScale, tmpPageScale, mObj, mObjectCommon.EnumObjectSelect.mm_Ellipse, Xorg, Yorg)
            End If
            MyPen.Dispose()
        End With
    End Sub
    ''' <summary>
    ''' Outlines an ellipse with radii rd1 and rd2 around CenterPT, rotated by angle in radians,
    ''' drawing short segments one parameter step at a time. Solid style links every step. Dashed
    ''' and dotted styles wait until the straight-line distance from the last anchor exceeds the
    ''' current pattern length, then switch between drawing and skipping.
    ''' </summary>
    Public Sub DrawGDIPlusRotatedEllipse(ByVal g As Graphics, ByVal emLineColor As Color, ByVal emPenStyle As mObjectCommon.cPenStyle, ByVal emLineWeight As Single, ByVal MyPen As Drawing.Pen, ByVal CenterPT As PointF, ByVal rd1 As Single, ByVal rd2 As Single, ByVal angle As Single)
        ' Despite its name, this constant holds a full turn (2π), and it ends the parameter loop.
        Const pi As Single = 3.14159274 * 2
        Dim lenBetween As Single
        Dim lenA() As Single = Nothing
        Dim isDraw As Boolean
        Dim dd As Single
        Dim ANG As Single = 0.0!
        Dim cntr As Integer = 0
        Dim pool1 As Single
        Dim myBrush As SolidBrush = Nothing

        isDraw = True
        MyPen.DashCap = System.Drawing.Drawing2D.DashCap.Flat


        ' lenA holds alternating on and off lengths scaled by the line weight, and cntr cycles
        ' through it. DASHDOT has 4 entries (6w on, 4w off, 2w on, 4w off), so the even indices
        ' draw. DOT and FLATDOT raise the weight to at least 1, and only DOT creates the brush
        ' used to stamp dots. Solid never reads lenA.
        Select Case emPenStyle
            Case mObjectCommon.cPenStyle.mm_PS_DOT
                If emLineWeight < 1 Then emLineWeight = 1
                Dim numD As Integer = 2
                ReDim lenA(numD - 1)
                lenA(0) = 2.0! * emLineWeight
                lenA(1) = 2.0! * emLineWeight
                MyPen.DashCap = System.Drawing.Drawing2D.DashCap.Round
                myBrush = New SolidBrush(emLineColor)
            Case mObjectCommon.cPenStyle.mm_PS_FLATDOT
                If emLineWeight < 1 Then emLineWeight = 1
                Dim numD As Integer = 2
                ReDim lenA(numD - 1)
                lenA(0) = 2.0! * emLineWeight
                lenA(1) = 2.0! * emLineWeight
            Case mObjectCommon.cPenStyle.mm_PS_DASH
                Dim numD As Integer = 2
                ReDim lenA(numD - 1)
                lenA(0) = 4.0! * emLineWeight
                lenA(1) = 4.0! * emLineWeight
            Case mObjectCommon.cPenStyle.mm_PS_DASHDOT
                Dim numD As Integer = 4
                ReDim lenA(numD - 1)
                lenA(0) = 6.0! * emLineWeight
                lenA(1) = 4.0! * emLineWeight
                lenA(2) = 2.0! * emLineWeight
                lenA(3) = 4.0! * emLineWeight
        End Select

        Dim sinA As Single = Math.Sin(angle)
        Dim cosA As Single = Math.Cos(angle)


        ' The step is 3 divided by the larger radius, which moves about 3 pixels per step along
        ' the long axis. For example, with rd1=100 and rd2=50, dd=0.03 rad, which gives about 210
        ' steps around the ellipse.
        If rd1 > rd2 Then
            dd = 3 / rd1
        Else
            dd = 3 / rd2
        End If

        ' Each point is the centre plus (rd1·cos t, rd2·sin t) rotated by angle. At t=0 the start
        ' point is (rd1, 0) rotated.
        pool1 = CSng(rd1 * Math.Cos(ANG))
        Dim pool2 As Single = CSng(rd2 * Math.Sin(ANG))
        Dim X As Single = CenterPT.X + pool1 * cosA - pool2 * sinA
        Dim Y As Single = CenterPT.Y + pool1 * sinA + pool2 * cosA
        Dim xo As Single = X
        Dim yo As Single = Y

        While (ANG < pi)
            ANG = ANG + dd
            pool1 = CSng(rd1 * Math.Cos(ANG))
            pool2 = CSng(rd2 * Math.Sin(ANG))

            X = CenterPT.X + pool1 * cosA - pool2 * sinA
            Y = CenterPT.Y + pool1 * sinA + pool2 * cosA

            Select Case emPenStyle
                Case mObjectCommon.cPenStyle.mm_PS_SOLID
                    g.DrawLine(MyPen, X, Y, xo, yo)
                    xo = X
                    yo = Y
                Case mObjectCommon.cPenStyle.mm_PS_DOT
                    ' In a drawing phase, a dot of size weight is stamped with its top-left corner
                    ' at the current point, so the dot is not centred on the curve. A failed fill
                    ' is ignored.
                    lenBetween = CSng(Math.Sqrt((X - xo) * (X - xo) + (Y - yo) * (Y - yo)))
                    If lenBetween > lenA(cntr) Then
                        If isDraw Then
                            Try
                                g.FillEllipse(myBrush, New RectangleF(X, Y, 1 * emLineWeight, 1 * emLineWeight))
                            Catch

                            End Try
                        End If
                        isDraw = Not isDraw
                        xo = X
                        yo = Y
                        cntr = (cntr + 1) Mod (cDrawPicture.GetUbound(lenA, 0) + 1)
                    End If

                Case Else
                    lenBetween = CSng(Math.Sqrt((X - xo) * (X - xo) + (Y - yo) * (Y - yo)))
                    If lenBetween > lenA(cntr) Then
                        If isDraw Then
                            g.DrawLine(MyPen, X, Y, xo, yo)
                        End If
                        isDraw = Not isDraw
                        xo = X
                        yo = Y
                        cntr = (cntr + 1) Mod (cDrawPicture.GetUbound(lenA, 0) + 1)
                    End If
            End Select

            ' ANG overshoots 2π by up to dd, so on the last pass a closing segment is drawn to the
            ' exact point at 2π if the pattern is in a drawing phase. DOT style is excluded.
            If ANG >= pi Then
                pool1 = CSng(rd1 * Math.Cos(pi))
                pool2 = CSng(rd2 * Math.Sin(pi))
                X = CenterPT.X + pool1 * cosA - pool2 * sinA
                Y = CenterPT.Y + pool1 * sinA + pool2 * cosA
                If isDraw AndAlso emPenStyle <> mObjectCommon.cPenStyle.mm_PS_DOT Then
                    g.DrawLine(MyPen, X, Y, xo, yo)
                End If
            End If
        End While
        ' Only the DOT style creates this brush.
        If myBrush IsNot Nothing Then myBrush.Dispose()
    End Sub
    ''' <summary>
    ''' Fills a rotated ellipse by building a path with the same centre, radii and angle, filling
    ''' it, and then disposing of the path.
    ''' </summary>
    Public Sub FillGDIPlusRotatedEllipse(ByVal g As Graphics, ByVal MyBrush As SolidBrush, ByVal CenterPT As PointF, ByVal rd1 As Single, ByVal rd2 As Single, ByVal angle As Single)
        Dim ObjRegion As New Drawing2D.GraphicsPath
        mEllipseObject.CreateGDIPlusEllipsePath(ObjRegion, CenterPT, rd1, rd2, angle)
        If ObjRegion IsNot Nothing Then
            g.FillPath(MyBrush, ObjRegion)
            ObjRegion.Dispose()
        End If
    End Sub
End Module
