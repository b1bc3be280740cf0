''' <summary>
''' Sizes, draws and hit-tests a curly-brace frame. Sizing sets PX2 and PY2 so that the text width
''' plus the pen fills 86% of the width, r is 7% of that width, and the height is the text height
''' plus 2r. If that width is not below the height, the text height fills 86% of the height instead.
''' With PX1=PY1=0, text 86 by 200 and a half pen of 1, the width is 88/0.86=102.33, r=7.16 and the
''' height is 214.33. Drawing and hit-testing both take r from mBracketsObject.GetR and share one
''' outline: side lines inset by r, corner arcs, and mid-height tips touching the outer edge. Points
''' between the braces also count as hits.
''' </summary>
Module mCurlyBraceObject

	Public colCurlyBrace(1) As Hashtable
	Public CurlyBraceNum(1) As Integer

	Public Sub GetCurlyBraceFromTextBoxRect(ByVal pW As Single, ByVal pH As Single, ByVal mObj As cRect)

		Dim dw As Single = mObjectDraw.retLineWeight(mObj.LineWeightIndex) * cPublicVar.CPointToPixelY / 2
		If dw < 1 Then dw = 1

		Dim r As Single
		Dim hL As Single, hT As Single, hw As Single, hh As Single

		hw = pW
		hh = pH
		hL = mObj.PX1
		hT = mObj.PY1

		'w
		Dim w1 As Single
		w1 = (hw + hL * 0.86 + 2 * dw) / 0.86
		r = (w1 - hL) * 0.07

		Dim h1 As Single
		h1 = hh + hT + r * 2

		If w1 - hL < h1 - hT Then
			mObj.PX2 = w1
			mObj.PY2 = h1
			Exit Sub
		End If

		h1 = (hh + hT * 0.86) / 0.86
		r = (h1 - hT) * 0.07
		w1 = hw + hL + r * 2 + 2 * dw
		mObj.PX2 = w1
		mObj.PY2 = h1
	End Sub


	'Curly Brace
	Public Sub DrawCurlyBraceSkelton(ByVal pHDC As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
		If X1 = 0 And Y1 = 0 And X2 = 0 And Y2 = 0 Then
			Exit Sub
		End If
		Dim r As Single
		Dim pt As Point
		r = mBracketsObject.GetR(X1, Y1, X2, Y2)

		cAPIFunctions.MoveToEx(pHDC, X1 + r, Y1 + r, pt)
		cAPIFunctions.LineTo(pHDC, X1 + r, Y1 + (Y2 - Y1) / 2 - r)
		cAPIFunctions.MoveToEx(pHDC, X1 + r, Y1 + (Y2 - Y1) / 2 + r, pt)
		cAPIFunctions.LineTo(pHDC, X1 + r, Y2 - r)

		cAPIFunctions.MoveToEx(pHDC, X2 - r, Y1 + r, pt)
		cAPIFunctions.LineTo(pHDC, X2 - r, Y1 + (Y2 - Y1) / 2 - r)
		cAPIFunctions.MoveToEx(pHDC, X2 - r, Y1 + (Y2 - Y1) / 2 + r, pt)
		cAPIFunctions.LineTo(pHDC, X2 - r, Y2 - r)

		'Curve
		cAPIFunctions.Arc(pHDC, X1 + r, Y1, X1 + 3 * r, Y1 + 2 * r, X1 + 2 * r, Y1, X1 + r, Y1 + r)
		cAPIFunctions.Arc(pHDC, X2 - 3 * r, Y1, X2 - r, Y1 + 2 * r, X2 - r, Y1 + r, X2 - 2 * r, Y1)
		cAPIFunctions.Arc(pHDC, X2 - 3 * r, Y2 - 2 * r, X2 - r, Y2, X2 - 2 * r, Y2, X2 - r, Y2 - r)
		cAPIFunctions.Arc(pHDC, X1 + r, Y2 - 2 * r, X1 + 3 * r, Y2, X1 - r, Y2 - r, X1 + 2 * r, Y2)

		cAPIFunctions.Arc(pHDC, X1 - r, Y1 + (Y2 - Y1) / 2 - 2 * r, X1 + r, Y1 + (Y2 - Y1) / 2, X1, Y1 + (Y2 - Y1) / 2, X1 + r, Y1 + (Y2 - Y1) / 2 - r)
		cAPIFunctions.Arc(pHDC, X1 - r, Y1 + (Y2 - Y1) / 2, X1 + r, Y1 + (Y2 - Y1) / 2 + 2 * r, X1 + r, Y1 + (Y2 - Y1) / 2 + r, X1, Y1 + (Y2 - Y1) / 2)
		cAPIFunctions.Arc(pHDC, X2 - r, Y1 + (Y2 - Y1) / 2 - 2 * r, X2 + r, Y1 + (Y2 - Y1) / 2, X2 - r, Y1 + (Y2 - Y1) / 2 - r, X2, Y1 + (Y2 - Y1) / 2)
		cAPIFunctions.Arc(pHDC, X2 - r, Y1 + (Y2 - Y1) / 2, X2 + r, Y1 + (Y2 - Y1) / 2 + 2 * r, X2, Y1 + (Y2 - Y1) / 2, X2 - r, Y1 + (Y2 - Y1) / 2 + r)
	End Sub

	Public Function PtInCurlyBrace(ByVal lpRect As cAPIFunctions.RECTEx, ByVal X As Single, Y As Single) As Boolean
		Dim rct2 As cAPIFunctions.RECTEx
		Dim ptx As Single
		Dim pty As Single
		Dim r As Single

		Dim x1 As Single = lpRect.intLeft

		Dim y1 As Single = lpRect.intTop
		Dim x2 As Single = lpRect.intRight
		Dim y2 As Single = lpRect.intBottom
		r = mBracketsObject.GetR(x1, y1, x2, y2)

		cAPIFunctions.SetRect(rct2, x1 + 2 * r, y1, x2 - 2 * r, y2)
		If cAPIFunctions.PtInRect(rct2, X, Y) Then
			PtInCurlyBrace = True
			Exit Function
		End If

		cAPIFunctions.SetRect(rct2, x1 + r, y1 + r, x1 + 2 * r, y2 - r)
		If cAPIFunctions.PtInRect(rct2, X, Y) Then
			PtInCurlyBrace = True
			Exit Function
		End If

		cAPIFunctions.SetRect(rct2, x2 - 2 * r, y1 + r, x2 - r, y2 - r)
		If cAPIFunctions.PtInRect(rct2, X, Y) Then
			PtInCurlyBrace = True
			Exit Function
		End If

		ptx = x1 + 2 * r
		pty = y1 + r
		If (X - ptx) * (X - ptx) + (Y - pty) * (Y - pty) <= r * r Then
			PtInCurlyBrace = True
			Exit Function
		End If

		ptx = x2 - 2 * r
		pty = y1 + r
		If (X - ptx) * (X - ptx) + (Y - pty) * (Y - pty) <= r * r Then
			PtInCurlyBrace = True
			Exit Function
		End If

		ptx = x2 - 2 * r
		pty = y2 - r
		If (X - ptx) * (X - ptx) + (Y - pty) * (Y - pty) <= r * r Then
			PtInCurlyBrace = True
			Exit Function
		End If

		ptx = x1 + 2 * r
		pty = y2 - r
		If (X - ptx) * (X - ptx) + (Y - pty) * (Y - pty) <= r * r Then
			PtInCurlyBrace = True
			Exit Function
		End If


		ptx = x1
		pty = y1 + (y2 - y1) / 2 - r
		If (X - ptx) * (X - ptx) + (Y - pty) * (Y - pty) >= r * r Then
			ptx = x1
			pty = y1 + (y2 - y1) / 2 + r
			If (X - ptx) * (X - ptx) + (Y - pty) * (Y - pty) >= r * r Then
				cAPIFunctions.SetRect(rct2, x1, y1 + (y2 - y1) / 2 - r, x1 + r, y1 + (y2 - y1) / 2 + r)
				If cAPIFunctions.PtInRect(rct2, X, Y) Then
					PtInCurlyBrace = True
					Exit Function
				End If
			End If
		End If


		ptx = x2
		pty = y1 + (y2 - y1) / 2 - r
		If (X - ptx) * (X - ptx) + (Y - pty) * (Y - pty) >= r * r Then
			ptx = x2
			pty = y1 + (y2 - y1) / 2 + r
			If (X - ptx) * (X - ptx) + (Y - pty) * (Y - pty) >= r * r Then
				cAPIFunctions.SetRect(rct2, x2 - r, y1 + (y2 - y1) / 2 - r, x2, y1 + (y2 - y1) / 2 + r)
				If cAPIFunctions.PtInRect(rct2, X, Y) Then
					PtInCurlyBrace = True
					Exit Function
				End If
			End If
		End If
	End Function
End Module
