Option Strict Off
Option Explicit On

Module mLeftBracketDraw
	
	'摘要：左括弧オブジェクトを描画するサブルーチン
	Public Sub DrawLeftBracket(ByVal pHDC As Integer, ByVal tmpPageScale As Single, ByVal cObject As cRect, ByVal PicRect As cAPIFunctions.RECTEx, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)
		' Draws the bracket in up to three layers: an optional two-pass background fill, then the
		' outline in the line pen, then the caption text. Any runtime error makes execution
		' continue at the next statement.
		On Error Resume Next
		
		Dim i As Integer
		
		Dim pX1, pY1, pX2, pY2, pX3 As Single
		'使用ペンを取得
		Dim PenHandle, PrevPenHandle As Integer
		Dim backColor, lineColor As Integer
		Dim lineWeight As Single
		Dim penStyle As mObjectCommon.cPenStyle
		Dim PosiX, PosiY As Single
		Dim x1FillPos, y1FillPos As Single
		
		'四角形で塗る
		Dim hBrush, hPrevBrush As Integer
		Dim returnPoint As System.Drawing.Point
		Dim Color1 As Integer
		
		Dim myRECT As cAPIFunctions.RECTEx
		Dim bracketR As Single
        Dim rText As Single
		
        With cObject

            '座標を求める
            pX1 = Xorg + (.PX1 * tmpPageScale)
            pY1 = Yorg + (.PY1 * tmpPageScale)
            pX2 = Xorg + (.PX2 * tmpPageScale)
            pY2 = Yorg + (.PY2 * tmpPageScale)
            ' pX3 is the right edge of the caption box, taken from TX2.
            pX3 = Xorg + (.TX2 * tmpPageScale)

            '背景色を取得
            backColor = mObjectDraw.retColor(.BackColorIndex)
            '線の太さを取得
            lineWeight = mObjectDraw.retLineWeight(.LineWeightIndex)
            '線の色を取得
            lineColor = mObjectDraw.retColor(.LineColorIndex)

            penStyle = .PenStyle

        End With

        If cObject.FlagTextBoxShow Then
            ' Runs before PosiX/PosiY are taken from pX3/pY2, so the caption uses any recalculated
            ' extent.
            If cObject.AutoSize Then mYokoTextBoxDraw.GetReCalculatedX2Y2(cObject, tmpPageScale, pX1, pY1, pX3, pY2, mObjectCommon.EnumObjectSelect.mm_LeftBracket, Xorg, Yorg)

            ' The caption is anchored at the lower-right corner (pX3, pY2) of the caption box.
            PosiX = pX3
            PosiY = pY2

            '線幅の半分
            rText = lineWeight * cPublicVar.CPointToPixelX / 2
            ' A half line width below one pixel is raised to 1, e.g. 0.4 becomes 1, so the
            ' bracket's x range widens by at least one pixel on each side.
            If rText < 1 Then rText = 1
            pX1 = pX1 - rText
            pX2 = pX2 + rText
        End If

        ' A colour of -1 from retColor means no background, so only the outline and caption are
        ' drawn.
        If Not backColor = -1 Then
            '背景あり
            Dim BackColor1 As System.Drawing.Color = cAlbum2.ToColor(backColor)

            ' The value GetLeftR derives from the vertical extent widens the seed margin passed to
            ' GetExtFloodFillPoint in the caption case.
            bracketR = mLeftBracketObject.GetLeftR(pY1, pY2)

            ' ExtFloodFill mode 0 stops at pixels of the fill colour. Pass 1 paints with red off
            ' by one (254 when red is 255), then pass 2 repaints in the real colour.
            For i = 1 To 2
                If i = 1 Then
                    '色を分ける
                    If BackColor1.R < 255 Then
                        ' For example, red 200 gives red 201 for pass 1, while red 255 gives red
                        ' 254.
                        Color1 = RGB(BackColor1.R + 1, BackColor1.G, BackColor1.B)
                    Else
                        Color1 = RGB(BackColor1.R - 1, BackColor1.G, BackColor1.B)
                    End If
                Else
                    Color1 = backColor
                End If


                '背景色でペンを生成
                PenHandle = cAPIFunctions.CreatePen(DRGDefine.PS_SOLID, 2, Color1)
                ' A 2-pixel pen in the pass colour draws the closed boundary that ExtFloodFill
                ' later stops at.
                PrevPenHandle = cAPIFunctions.SelectObject(pHDC, PenHandle)

                '背景色で描画
                Call mLeftBracketObject.DrawLeftBracketSkelton(pHDC, pX1, pY1, pX2, pY2, True)
                '文字あり
                If cObject.FlagTextBoxShow Then
                    ' The boundary runs from the bracket's upper right end along the top to pX3,
                    ' down to pY2, and back to pX2, so bracket and caption enclose one region.
                    cAPIFunctions.MoveToEx(pHDC, CInt(pX2), CInt(pY1), returnPoint)
                    cAPIFunctions.LineTo(pHDC, CInt(pX3), CInt(pY1))
                    cAPIFunctions.LineTo(pHDC, CInt(pX3), CInt(pY2))
                    cAPIFunctions.LineTo(pHDC, CInt(pX2), CInt(pY2))

                    Call cAPIFunctions.SetRect(myRECT, CInt(pX1), CInt(pY1), CInt(pX3), CInt(pY2))

                    ' The margin of bracketR + lineWeight + 2 keeps the seed point away from the
                    ' curve and its line.
                    Call mObjectCommon.GetExtFloodFillPoint(PicRect, myRECT, bracketR + lineWeight + 2, mObjectCommon.EnumObjectSelect.mm_LeftBracket, x1FillPos, y1FillPos)
                Else
                    ' Without a caption, a vertical line at pX2 closes the open side of the
                    ' bracket.
                    cAPIFunctions.MoveToEx(pHDC, CInt(pX2), CInt(pY1), returnPoint)
                    cAPIFunctions.LineTo(pHDC, CInt(pX2), CInt(pY2))
                    cAPIFunctions.SetRect(myRECT, CInt(pX1), CInt(pY1), CInt(pX2), CInt(pY2))
                    ' Without a caption, the fill seed is the centre of the visible part of the bracket rectangle.
                    Call mObjectCommon.GetExtFloodFillPoint(PicRect, myRECT, 0, mObjectCommon.EnumObjectSelect.mm_LeftBracket, x1FillPos, y1FillPos)
                End If

                '背景色のペンを解放
                Call cAPIFunctions.SelectObject(pHDC, PrevPenHandle)
                ' The pen is deselected before deletion because a GDI object still selected into a
                ' device context should not be deleted.
                Call cAPIFunctions.DeleteObject(PenHandle)

                hBrush = cAPIFunctions.CreateSolidBrush(Color1)
                hPrevBrush = cAPIFunctions.SelectObject(pHDC, hBrush)
                ' Mode 0 fills outward from the seed until pixels of Color1 are reached, which is
                ' the boundary colour just drawn.
                Call cAPIFunctions.ExtFloodFill(pHDC, CInt(x1FillPos), CInt(y1FillPos), Color1, 0)
                '背景色のブラシを解放
                Call cAPIFunctions.SelectObject(pHDC, hPrevBrush)
                Call cAPIFunctions.DeleteObject(hBrush)

            Next i

        End If

        '線色でペンを生成
        PenHandle = mObjectCommon.SetPenStyle(penStyle, lineWeight, lineColor)
        PrevPenHandle = cAPIFunctions.SelectObject(pHDC, PenHandle)

        ' The outline is drawn after the fill so it lies on top of the background.
        Call mLeftBracketObject.DrawLeftBracketSkelton(pHDC, pX1, pY1, pX2, pY2, False)

        '線色のペンを解放
        Call cAPIFunctions.SelectObject(pHDC, PrevPenHandle)
        ' The same deselect-then-delete order applies to the line pen.
        Call cAPIFunctions.DeleteObject(PenHandle)

        ' PosiX/PosiY are only set when the caption box is shown.
        If cObject.FlagTextBoxShow Then
            '文字を描く
            Call mYokoTextBoxDraw.DrawYokoText(pHDC, PosiX, PosiY, tmpPageScale, cObject, mObjectCommon.EnumObjectSelect.mm_LeftBracket, Xorg, Yorg)
        End If

    End Sub
End Module
