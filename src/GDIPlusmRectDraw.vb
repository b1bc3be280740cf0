' Draws a rectangle, optionally rotated and optionally carrying a horizontal text box, using GDI+.
' Corners are scaled and shifted by the origin. An unrotated shape is drawn from tmpRect, and a
' rotated one from the four points in posG; both are filled with the alpha-blend brush and
' outlined with the styled pen. The text is drawn last, to a bottom-right corner worked out in the
' text-box branch. Because of On Error Resume Next, failing statements are skipped.
Imports System.Drawing.Drawing2D
Imports System.Math

Module GDIPlusmRectDraw

    'GDIPlus版
    Public Sub GDIPlusDrawRect(ByVal g As System.Drawing.Graphics, ByVal tmpPageScale As Single, ByVal mObj As cRect, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)

        Dim X1 As Single
        Dim Y1 As Single
        Dim X2 As Single
        Dim Y2 As Single

        Dim tmpRect As RectangleF
        Dim DX As Single
        Dim DY As Single

        Dim m_sngLineWeight As Single
        Dim mObjectColor As Color
        Dim m_ObjectPenStyle As cPenStyle

        Dim ICBackColor As Integer
        Dim bshBrush As SolidBrush
        Dim objPen As Pen

        Dim posG(3) As PointF
        On Error Resume Next
        Dim tmpPos As PointF
        Dim tX As Single
        Dim tY As Single
        Dim rX As Single
        Dim rY As Single

        With mObj
            X1 = Xorg + .PX1 * tmpPageScale
            Y1 = Yorg + .PY1 * tmpPageScale
            X2 = Xorg + .PX2 * tmpPageScale
            Y2 = Yorg + .PY2 * tmpPageScale

            '背景色の取得
            ICBackColor = retColor(.BackColorIndex)
            '線幅の取得
            m_sngLineWeight = retLineWeight(.LineWeightIndex)

            '線色の取得
            mObjectColor = retColor(.LineColorIndex).ToColor
            m_ObjectPenStyle = .PenStyle
        End With

        Dim sngTBX2 As Single
        Dim sngTBY2 As Single

        If mObj.FlagTextBoxShow Then
            If mObj.AutoSize Then
                ' The rotation below works on X1..Y2 as they stand after GetReCalculatedX2Y2.
                GetReCalculatedX2Y2(mObj, tmpPageScale, X1, Y1, X2, Y2, EnumObjectSelect.mm_Rect, Xorg, Yorg)

                If mObj.rotation <> 0 Then
                    '回転している場合 矩形の座標を求める
                    ' 回転した座標を求める
                    ' 原点取得
                    tmpPos = New PointF((X1 + X2) / 2, (Y1 + Y2) / 2)

                    tX = X1 - tmpPos.X
                    tY = Y1 - tmpPos.Y

                    RotateXY(tX, tY, mObj.rotation, rX, rY)

                    posG(0).X = rX + tmpPos.X
                    posG(0).Y = rY + tmpPos.Y
                    tX = X2 - tmpPos.X
                    tY = Y1 - tmpPos.Y

                    RotateXY(tX, tY, mObj.rotation, rX, rY)

                    posG(1).X = rX + tmpPos.X
                    posG(1).Y = rY + tmpPos.Y

                    tX = X2 - tmpPos.X
                    tY = Y2 - tmpPos.Y

                    RotateXY(tX, tY, mObj.rotation, rX, rY)

                    posG(2).X = rX + tmpPos.X
                    posG(2).Y = rY + tmpPos.Y

                    tX = X1 - tmpPos.X
                    tY = Y2 - tmpPos.Y

                    RotateXY(tX, tY, mObj.rotation, rX, rY)

                    posG(3).X = rX + tmpPos.X
                    posG(3).Y = rY + tmpPos.Y
                End If
            End If

            ' Any nonzero rotation counts as True here.
            If mObj.rotation Then
                'textboxの回転矩形内に収まるように
                tmpRect = GetRotatedRectTextBoxRect(mObj)
                ' GetRotatedRectTextBoxRect gives an unscaled rectangle, whose right and bottom
                ' edges are scaled and shifted to get the text corner.
                sngTBX2 = Xorg + (tmpRect.Left + tmpRect.Width) * tmpPageScale
                sngTBY2 = Yorg + (tmpRect.Top + tmpRect.Height) * tmpPageScale
            Else
                sngTBX2 = X2
                sngTBY2 = Y2

                tmpRect = New RectangleF(X1, Y1, X2 - X1, Y2 - Y1)

                ' With text shown and no rotation, the box grows by half the line weight on every
                ' side, with no lower bound.
                DX = m_sngLineWeight * CPointToPixelX / 2
                DY = m_sngLineWeight * CPointToPixelY / 2

                tmpRect.Inflate(DX, DY)
            End If
        Else
            If mObj.rotation = 0 Then
                ' Without text, the unrotated rectangle keeps its exact corners with no inflation.
                tmpRect = New RectangleF(X1, Y1, X2 - X1, Y2 - Y1)
            End If
        End If

        If mObj.rotation <> 0 Then
            If mObj.FlagTextBoxShow Then
                ' Rotated auto-size shapes keep the points computed above; every other rotated
                ' shape gets posG from GetRotatedRectPoint.
                If mObj.AutoSize = True Then
                Else
                    GetRotatedRectPoint(mObj, Xorg, Yorg, tmpPageScale, mObj.rotation, posG)
                End If
            Else
                '回転している場合 矩形の座標を求める
                GetRotatedRectPoint(mObj, Xorg, Yorg, tmpPageScale, mObj.rotation, posG)
            End If
        End If

        objPen = New Pen(mObjectColor, m_sngLineWeight)

        SetGDIPlusPenStyle(objPen, m_ObjectPenStyle)

        ' A background lookup of -1 means no fill.
        If ICBackColor <> -1 Then
            bshBrush = GetAlphaBlendSolidBrush(mObj.FlagAlphaBlend, ICBackColor, mObj.AlphaBlendPercent)

            If mObj.rotation = 0 Then
                g.FillRectangle(bshBrush, tmpRect)
            Else
                g.FillPolygon(bshBrush, posG, FillMode.Alternate)
            End If

            bshBrush.Dispose()
        End If

        If m_ObjectPenStyle <> cPenStyle.mm_PS_NULL Then
            If mObj.rotation = 0 Then
                ' CInt rounds the outline to whole pixels.
                g.DrawRectangle(objPen, New Rectangle(CInt(tmpRect.Left), CInt(tmpRect.Top), CInt(tmpRect.Width), CInt(tmpRect.Height)))
            Else
                g.DrawPolygon(objPen, posG)
            End If
        End If

        objPen.Dispose()

        ' Text is drawn after the fill and outline, so it sits on top.
        If mObj.FlagTextBoxShow Then
            GDIPlusDrawYokoText(g, sngTBX2, sngTBY2, tmpPageScale, tmpPageScale, mObj, EnumObjectSelect.mm_Rect, Xorg, Yorg)
        End If
    End Sub

End Module
