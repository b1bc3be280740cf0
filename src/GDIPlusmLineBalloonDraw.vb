' Draws a callout leader, then the callout's text, using GDI+. The leader runs from the joint
' start point to a bend point, then horizontally at the bend's height to a tip a few scaled units
' outside the box's left or right edge. The end-arrow style selects a branch; every branch draws
' the start head through GDIPlusDrawBeginArrowHead. The OpenLine, Triangle and Circle branches
' also place a head at the tip, sized from GetEndArrowHead offsets or GetEndArrowHeadLength. The
' pen and brush are disposed before the text step, which runs only when blnDraw is True. Because
' of On Error Resume Next, failing statements are skipped.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Module GDIPlusmLineBalloonDraw

    'GDI+バージョン
    'LineBalloonJointDraw
    Public Sub GDIPlusDrawLineBalloon(ByVal g As System.Drawing.Graphics, ByVal tmpPageScale As Single, ByVal cObject As cLineBalloon, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0, Optional ByVal blnDraw As Boolean = True)

        ' Gap between the box edge and the stub's tip, scaled into sW below.
        Dim sngArm As Single = 3

        On Error Resume Next
        Dim dblFontSize As Single
        Dim sngX1 As Single
        Dim sngY1 As Single
        Dim sngX2 As Single
        Dim sngY2 As Single

        Dim X3 As Single
        Dim Y3 As Single
        Dim X4 As Single
        Dim Y4 As Single
        Dim X5 As Single
        Dim Y5 As Single

        Dim sngXstart As Single
        Dim sngYstart As Single
        Dim sngXend As Single
        Dim sngYend As Single

        Dim StepLength As Single
        Dim ArrowLineLength As Single

        Dim m_sngLineWeight As Single
        Dim mObjectColor As Color
        Dim m_ObjectPenStyle As cPenStyle

        Dim m_Area As RectangleF

        Dim ICBackColor As Integer
        Dim m_arrowhead As ArrowHead
        Dim sW As Single
        Dim m_sngRadius As Single

        With cObject
            ' Box corners, joint start and bend point are all scaled and shifted by the origin in
            ' the same way.
            sngX1 = Xorg + .PL * tmpPageScale
            sngY1 = Yorg + .pt * tmpPageScale
            sngX2 = Xorg + (.PL + .pW) * tmpPageScale
            sngY2 = Yorg + (.pt + .pH) * tmpPageScale

            sngXstart = Xorg + .JointStartX * tmpPageScale
            sngYstart = Yorg + .JointStartY * tmpPageScale
            sngXend = Xorg + .JointMiddleX * tmpPageScale
            sngYend = Yorg + .JointMiddleY * tmpPageScale

            ICBackColor = retColor(.BackColorIndex)
            m_sngLineWeight = retLineWeight(.LineWeightIndex)
            mObjectColor = retColor(.LineColorIndex).ToColor
            m_ObjectPenStyle = .PenStyle

            m_arrowhead.tmBeginArrowHeadStyle = .BeginArrowHeadStyle
            m_arrowhead.tmBeginArrowHeadSize = .BeginArrowHeadSize

            m_arrowhead.tmEndArrowHeadStyle = .EndArrowHeadStyle
            m_arrowhead.tmEndArrowHeadSize = .EndArrowHeadSize

            dblFontSize = .RectFontSize * tmpPageScale
            If dblFontSize < 2 Then dblFontSize = 2
        End With

        ' A null pen style keeps every drawing call but paints it transparent, so the leader does
        ' not show.
        If cObject.PenStyle = cPenStyle.mm_PS_NULL Then
            mObjectColor = Color.Transparent
        End If

        Dim objPen As Pen
        objPen = New Pen(mObjectColor, m_sngLineWeight)

        SetGDIPlusPenStyle(objPen, m_ObjectPenStyle)

        Dim bshfColor As SolidBrush

        bshfColor = New SolidBrush(mObjectColor)

        '矢印の後ろから何ポイント内に
        '出っ張り部分を入れるか
        sW = sngArm * tmpPageScale

        m_Area = New RectangleF(sngX1, sngY1, sngX2 - sngX1, sngY2 - sngY1)

        ' An end style other than these four draws no leader, only the text.
        If cObject.EndArrowHeadStyle = EnumArrowHeadStyle.mm_None Then
            '普通の場合 矢印を描く
            GDIPlusDrawBeginArrowHead(g, m_arrowhead, sngXstart, sngYstart, sngXend, sngYend, mObjectColor, m_sngLineWeight, m_ObjectPenStyle, tmpPageScale)

            g.DrawLine(objPen, sngXstart, sngYstart, sngXend, sngYend)
            ' The side comes from comparing the start x with the box's left edge. A start left of
            ' X1 puts the tip at X1 - sW, and anything else puts it at X2 + sW. Example: box
            ' 100..200, sW 3, start x 50 gives a tip at x 97.
            If (sngXstart < sngX1) Then
                '開始点の方が終了点より左にある場合
                g.DrawLine(objPen, sngXend, sngYend, (sngX1 - sW), sngYend)
            Else
                '開始点の方が終了点より右にある場合
                g.DrawLine(objPen, sngXend, sngYend, (sngX2 + sW), sngYend)
            End If

        ElseIf cObject.EndArrowHeadStyle = EnumArrowHeadStyle.mm_OpenLine Then
            '矢印終端が OpenLine の場合 終端矢印を描く
            GDIPlusDrawBeginArrowHead(g, m_arrowhead, sngXstart, sngYstart, sngXend, sngYend, mObjectColor, m_sngLineWeight, m_ObjectPenStyle, tmpPageScale)

            If (sngXstart < sngX1) Then
                '開始点の方が終了点より左にある場合
                GetEndArrowHead(m_arrowhead, sngXend, sngYend, (sngX1 - sW), sngYend, m_sngLineWeight, X3, Y3, tmpPageScale)
                GetEndArrowHead(m_arrowhead, sngXend, sngYend, (sngX1 - sW), sngYend, m_sngLineWeight, X4, Y4, tmpPageScale, True)
                ' GetEndArrowHead is called plainly and with True to get the two barb points as
                ' offsets from the tip; adding the tip turns them into page coordinates.
                X3 = (sngX1 - sW) + X3
                Y3 = sngYend + Y3
                X4 = (sngX1 - sW) + X4
                Y4 = sngYend + Y4
            Else
                '開始点の方が終了点より右にある場合
                GetEndArrowHead(m_arrowhead, sngXend, sngYend, (sngX2 + sW), sngYend, m_sngLineWeight, X3, Y3, tmpPageScale)
                GetEndArrowHead(m_arrowhead, sngXend, sngYend, (sngX2 + sW), sngYend, m_sngLineWeight, X4, Y4, tmpPageScale, True)
                X3 = (sngX2 + sW) + X3
                Y3 = sngYend + Y3
                X4 = (sngX2 + sW) + X4
                Y4 = sngYend + Y4
            End If

            g.DrawLine(objPen, sngXstart, sngYstart, sngXend, sngYend)

            If (sngXstart < sngX1) Then
                '開始点の方が終了点より左にある場合
                g.DrawLine(objPen, sngXend, sngYend, (sngX1 - sW), sngYend)
            Else
                '開始点の方が終了点より右にある場合
                g.DrawLine(objPen, sngXend, sngYend, (sngX2 + sW), sngYend)
            End If

            ' Both barbs start at the tip, giving an open V over the stub's end.
            If (sngXstart < sngX1) Then
                '開始点の方が終了点より左にある場合
                g.DrawLine(objPen, (sngX1 - sW), sngYend, X3, Y3)
                g.DrawLine(objPen, (sngX1 - sW), sngYend, X4, Y4)
            Else
                '開始点の方が終了点より右にある場合
                g.DrawLine(objPen, (sngX2 + sW), sngYend, X3, Y3)
                g.DrawLine(objPen, (sngX2 + sW), sngYend, X4, Y4)
            End If

        ElseIf cObject.EndArrowHeadStyle = EnumArrowHeadStyle.mm_Triangle Then
            '矢印終端が Triangle の場合 終端矢印を描く
            GDIPlusDrawBeginArrowHead(g, m_arrowhead, sngXstart, sngYstart, sngXend, sngYend, mObjectColor, m_sngLineWeight, m_ObjectPenStyle, tmpPageScale)

            If (sngXstart < sngX1) Then
                '開始点の方が終了点より左にある場合
                GetEndArrowHead(m_arrowhead, sngXend, sngYend, (sngX1 - sW), sngYend, m_sngLineWeight, X3, Y3, tmpPageScale)
                GetEndArrowHead(m_arrowhead, sngXend, sngYend, (sngX1 - sW), sngYend, m_sngLineWeight, X4, Y4, tmpPageScale, True)

                X3 = (sngX1 - sW) + X3
                Y3 = sngYend + Y3
                X4 = (sngX1 - sW) + X4
                Y4 = sngYend + Y4

                'BOX の辺長を決める
                ArrowLineLength = Sqrt((X3 - (sngX1 - sW)) * (X3 - (sngX1 - sW)) + (Y3 - sngYend) * (Y3 - sngYend))

                ' sqrt(3) / 2
                ArrowLineLength = CSng(ArrowLineLength * Cos(3.1415926532 / 6))

                ' StepLength is the stub length |tip - bend x|. The stub is cut back by
                ' ArrowLineLength so it stops at the triangle's base: bend 100, tip 140, head 8.66
                ' gives X5 = 100 + 40·31.34/40 = 131.34. A zero length would divide by zero, so X5
                ' falls back to the bend.
                StepLength = Sqrt(((sngX1 - sW) - sngXend) * ((sngX1 - sW) - sngXend))
                If StepLength <> 0 Then
                    '開始点の方が終了点より左にある場合
                    X5 = sngXend + ((sngX1 - sW) - sngXend) * (StepLength - ArrowLineLength) / StepLength
                    Y5 = sngYend
                Else
                    Y5 = sngYend
                    X5 = sngXend
                End If
            Else
                '開始点の方が終了点より右にある場合
                GetEndArrowHead(m_arrowhead, sngXend, sngYend, (sngX2 + sW), sngYend, m_sngLineWeight, X3, Y3, tmpPageScale)
                GetEndArrowHead(m_arrowhead, sngXend, sngYend, (sngX2 + sW), sngYend, m_sngLineWeight, X4, Y4, tmpPageScale, True)

                X3 = (sngX2 + sW) + X3
                Y3 = sngYend + Y3
                X4 = (sngX2 + sW) + X4
                Y4 = sngYend + Y4

                'BOX の辺長を決める
                ArrowLineLength = Sqrt(((X3 - (sngX2 + sW)) * (X3 - (sngX2 + sW))) + ((Y3 - sngYend) * (Y3 - sngYend)))

                ' sqrt(3) / 2
                ArrowLineLength = CSng(ArrowLineLength * Cos(3.1415926532 / 6))

                StepLength = Sqrt(((sngX2 + sW) - sngXend) * ((sngX2 + sW) - sngXend))
                If StepLength <> 0 Then
                    X5 = sngXend + ((sngX2 + sW) - sngXend) * (StepLength - ArrowLineLength) / StepLength
                    Y5 = sngYend
                Else
                    Y5 = sngYend
                    X5 = sngXend
                End If
            End If

            ' The stub is drawn from its shortened end back to the bend, then the diagonal from
            ' the bend to the start.
            g.DrawLine(objPen, X5, Y5, sngXend, sngYend)

            g.DrawLine(objPen, sngXend, sngYend, sngXstart, sngYstart)

            ' The tip and the two barb points form the filled triangle, painted in the line color.
            Dim posGraphics(2) As PointF
            If (sngXstart < sngX1) Then
                '開始点の方が終了点より左にある場合
                '矢印の始点座標をセットする。矢印の始点は終端から1辺、２辺の座標をセットする。
                posGraphics(0).X = sngX1 - sW
                posGraphics(0).Y = sngYend
                posGraphics(1).X = X3
                posGraphics(1).Y = Y3
                posGraphics(2).X = X4
                posGraphics(2).Y = Y4

                ' 表示矢印を塗っぶす
                g.FillPolygon(bshfColor, posGraphics)
            Else
                '開始点の方が終了点より右にある場合
                '矢印の始点座標をセットする。矢印の始点は終端から1辺、２辺の座標をセットする。
                posGraphics(0).X = sngX2 + sW
                posGraphics(0).Y = sngYend
                posGraphics(1).X = X3
                posGraphics(1).Y = Y3
                posGraphics(2).X = X4
                posGraphics(2).Y = Y4

                ' 表示矢印を塗っぶす
                g.FillPolygon(bshfColor, posGraphics)
            End If
        ElseIf cObject.EndArrowHeadStyle = EnumArrowHeadStyle.mm_Circle Then
            GDIPlusDrawBeginArrowHead(g, m_arrowhead, sngXstart, sngYstart, sngXend, sngYend, mObjectColor, m_sngLineWeight, m_ObjectPenStyle, tmpPageScale)

            ' Half the end head length is the circle's radius; the stub is shortened by it as for
            ' the triangle, so it stops at the circle's edge.
            m_sngRadius = GetEndArrowHeadLength(m_arrowhead, m_sngLineWeight, tmpPageScale) / 2

            If (sngXstart < sngX1) Then
                '開始点の方が終了点より左にある場合
                StepLength = Sqrt(((sngX1 - sW) - sngXend) * ((sngX1 - sW) - sngXend))

                If StepLength <> 0 Then
                    '開始点の方が終了点より左にある場合
                    X5 = sngXend + ((sngX1 - sW) - sngXend) * (StepLength - m_sngRadius) / StepLength
                    Y5 = sngYend
                Else
                    Y5 = sngYend
                    X5 = sngXend
                End If
            Else
                StepLength = Sqrt(((sngX2 + sW) - sngXend) * ((sngX2 + sW) - sngXend))

                If StepLength <> 0 Then
                    X5 = sngXend + ((sngX2 + sW) - sngXend) * (StepLength - m_sngRadius) / StepLength
                    Y5 = sngYend
                Else
                    Y5 = sngYend
                    X5 = sngXend
                End If
            End If

            g.DrawLine(objPen, X5, Y5, sngXend, sngYend)

            g.DrawLine(objPen, sngXend, sngYend, sngXstart, sngYstart)

            ' The circle is centered on the tip with diameter 2·radius.
            If (sngXstart < sngX1) Then
                '開始点の方が終了点より左にある場合
                g.FillEllipse(bshfColor, sngX1 - sW - m_sngRadius, sngYend - m_sngRadius, 2 * m_sngRadius, 2 * m_sngRadius)
            Else
                '開始点の方が終了点より右にある場合
                g.FillEllipse(bshfColor, sngX2 + sW - m_sngRadius, sngYend - m_sngRadius, 2 * m_sngRadius, 2 * m_sngRadius)
            End If
        End If

        bshfColor.Dispose()
        objPen.Dispose()

        ' Auto-size replaces the right and bottom edges with X1/Y1 plus the measured text size;
        ' the leader above used the stored size, before this step.
        If blnDraw = True Then
            If cObject.AutoSize Then
                'AutoSize
                Dim TBSize As Size
                GetTextBoxSize(cObject, dblFontSize, TBSize, EnumObjectSelect.mm_LineBalloon)
                sngX2 = sngX1 + TBSize.Width
                sngY2 = sngY1 + TBSize.Height
            End If

            ' tmpPageScale is passed for both scale arguments.
            GDIPlusDrawYokoText(g, sngX2, sngY2, tmpPageScale, tmpPageScale, cObject, EnumObjectSelect.mm_LineBalloon, Xorg, Yorg)
        End If

    End Sub
End Module
