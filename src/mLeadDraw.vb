' Draws a lead object onto a GDI device context in four layers: a mask polygon behind its text, a
' connector stroke from the lead's end point to a text-box corner, an optional arrow along the
' lead, and finally the text, one character at a time. DrawLead turns the cLead into scaled
' coordinates and colours, gets the mask corners and the connector end from the mLeadObject
' helpers, and calls DrawLeadText last so the glyphs land on top. DrawLeadText sets characters on
' a grid of half-width columns whose size comes from GetCharacterSize, and applies the corrected
' lead angle both to glyph positions and to the font escapement. GetLeadMaxRowCol counts rows and
' columns by the same rules (LF breaks a line, CR is ignored, a full-width character takes two
' columns), and mLeadObject uses it to size a virtual text box. Each GDI pen, brush and font is
' created, selected, used, restored and deleted inside a single method.
Option Strict Off
Option Explicit On

Module mLeadDraw

	'摘要：引出線オブジェクトを描画するサブルーチン
	Public Sub DrawLead(ByVal pHDC As Integer, ByVal tmpPageScale As Single, ByVal cObject As cLead, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)
		
		' The lead's start (PX1, PY1) and end (PX2, PY2) are scaled by tmpPageScale and shifted by
		' (Xorg, Yorg). PointF holds the four mask corners, indices 0 to 3, which are exactly what
		' GetLeadTextBackPolygon writes.
		Dim PointF(3) As System.Drawing.PointF
		' From here on, any runtime error is passed over and the next statement runs, so a failing
		' GDI call does not stop the later drawing steps.
		On Error Resume Next
		
		Dim RectF As System.Drawing.RectangleF
		Dim TextPointF As System.Drawing.PointF
		Dim backColor As Integer
		Dim lineColor As Integer
		Dim lineWeight As Single
		Dim penStyle As mObjectCommon.cPenStyle
		Dim ArrowHeadA As mArrowObject.ArrowHead
		Dim PenHandle, PrevPenHandle As Integer
		Dim record As Integer
		Dim lpBrush As mObjectCommon.LOGBRUSH
		Dim hBrush, hPrevBrush As Integer
		Dim apt() As System.Drawing.Point
		Dim returnPoint As System.Drawing.Point
		Dim pX1, pY1, pX2, pY2 As Single
		Dim PointEnd As System.Drawing.PointF
		
		With cObject
			'引出線始点の座標取得
			pX1 = Xorg + .PX1 * tmpPageScale
			pY1 = Yorg + .PY1 * tmpPageScale
			
			'引出線終点の座標取得
			pX2 = Xorg + .PX2 * tmpPageScale
			pY2 = Yorg + .PY2 * tmpPageScale
			
			'スタイル，文字の情報取得
			backColor = mObjectDraw.retColor(.BackColorIndex)
			lineWeight = mObjectDraw.retLineWeight(.LineWeightIndex)
			lineColor = mObjectDraw.retColor(.LineColorIndex)
			
			' penStyle starts as the object's own style. The text branch overwrites it for the
			' mask and then sets it back to cObject.PenStyle, so the arrow check at the end sees
			' the object's style in both cases.
			penStyle = .PenStyle
			ArrowHeadA.tmBeginArrowHeadSize = .BeginArrowHeadSize
			ArrowHeadA.tmBeginArrowHeadStyle = .BeginArrowHeadStyle
			ArrowHeadA.tmEndArrowHeadSize = .EndArrowHeadSize
			ArrowHeadA.tmEndArrowHeadStyle = .EndArrowHeadStyle
			
			' GetTextRectF receives tmpPageScale, so only Xorg and Yorg are added to its corner
			' below.
			RectF = .GetTextRectF(tmpPageScale)
			
			'文字位置の始点座標取得
			If .FlagLineShow Then
				TextPointF = New System.Drawing.PointF(RectF.Left, RectF.Top)
			Else
				TextPointF = New System.Drawing.PointF(RectF.Left, RectF.Top)
			End If
			TextPointF.X += Xorg
			TextPointF.Y += Yorg
			
		End With
		'----------------------------------------------------------------------
		'引き出し線の情報があれば再現
		'----------------------------------------------------------------------
		If Not (cObject.strText = System.String.Empty) Then
			
			'透過指定なら黒に指定
			If backColor = -1 Then
				' A backColor of -1 gets a hollow brush (lbStyle 1 in GDI) and a null pen, so the
				' mask polygon paints nothing and whatever lies under the text stays visible.
				With lpBrush
					.lbStyle = 1
					.lbColor = 0
					.lbHatch = 0
				End With
				backColor = RGB(0, 0, 0)
				penStyle = mObjectCommon.cPenStyle.mm_PS_NULL
			Else
				' Otherwise the mask is filled with a solid brush (lbStyle 0) and outlined with a
				' solid pen, both in backColor, which covers anything already drawn beneath the
				' text box.
				With lpBrush
					.lbStyle = 0
					.lbColor = backColor
					.lbHatch = 0
				End With
				penStyle = mObjectCommon.cPenStyle.mm_PS_SOLID
			End If
			
			'マスク色でペンを生成
			PenHandle = mObjectCommon.SetPenStyle(penStyle, lineWeight, backColor)
			PrevPenHandle = cAPIFunctions.SelectObject(pHDC, PenHandle)
			
			' apt holds the four corners as integer Points for the Polygon call, which is given
			' the first element and a count of 4.
			ReDim apt(3)
			'マスク部分の4頂点を獲得
			GetLeadTextBackPolygon(cObject, Xorg, Yorg, tmpPageScale, PointF)
			For record = 0 To cDrawPicture.GetUbound(PointF, 0)
				apt(record).X = PointF(record).X
				apt(record).Y = PointF(record).Y
			Next record
			
			'マスク色でブラシを生成して塗る
			hBrush = mObjectCommon.CreateBrushIndirect(lpBrush)
			hPrevBrush = cAPIFunctions.SelectObject(pHDC, hBrush)
			
			' The polygon is drawn while both the mask pen and the mask brush are selected. The
			' pen is swapped out right after, but the brush stays selected until the end of this
			' branch.
			Call mPolygonObject.Polygon(pHDC, apt(0), 4)
			
			'マスク色のペンを解放
			Call cAPIFunctions.SelectObject(pHDC, PrevPenHandle)
			' Each handle is deselected by restoring the previous object before DeleteObject runs,
			' the order GDI requires before a selected object can be deleted.
			Call cAPIFunctions.DeleteObject(PenHandle)
			
			'線色でペンを生成
			penStyle = cObject.PenStyle
			' The connector uses the object's line colour and style. It runs from the lead's end
			' point (pX2, pY2) to the text-box corner that GetEndPointF picks and turns by the
			' lead angle.
			PenHandle = mObjectCommon.SetPenStyle(penStyle, lineWeight, lineColor)
			PrevPenHandle = cAPIFunctions.SelectObject(pHDC, PenHandle)
			
			'終点を次回の開始座標に設定
			PointEnd = GetEndPointF(cObject, Xorg, Yorg, tmpPageScale)
			'描画を開始
			cAPIFunctions.MoveToEx(pHDC, CInt(pX2), CInt(pY2), returnPoint)
			
			cAPIFunctions.LineTo(pHDC, CInt(PointEnd.X), CInt(PointEnd.Y))
			
			'線色のペンを解放
			Call cAPIFunctions.SelectObject(pHDC, PrevPenHandle)
			Call cAPIFunctions.DeleteObject(PenHandle)
			'----------------------------------------------------------------------
			
			'マスク色のブラシを解放
			Call cAPIFunctions.SelectObject(pHDC, hPrevBrush)
			Call cAPIFunctions.DeleteObject(hBrush)
			
		End If
		
		' The arrow follows the lead itself, from (pX1, pY1) to (pX2, pY2), and is skipped when
		' the object's pen style is null.
		If cObject.FlagLineShow = True Then
			If Not (penStyle = mObjectCommon.cPenStyle.mm_PS_NULL) Then
				mArrowDraw.DrawArrowHead(pHDC, ArrowHeadA, lineWeight, lineColor, penStyle, tmpPageScale, pX1, pY1, pX2, pY2, True)
			End If
		End If
		
		' Text comes last so it sits over the mask and the connector. (pX2, pY2) is passed as the
		' point that character positions are turned about.
		Call DrawLeadText(pHDC, cObject, pX2, pY2, tmpPageScale, TextPointF)
		
	End Sub
	
	'摘要：引出線上テキストバックを描画するサブルーチン
	Public Sub DrawLeadText(ByVal pHDC As Integer, ByVal objClass As cLead, ByVal pX As Single, ByVal pY As Single, ByVal tmpPageScale As Single, ByVal lpTextPointF As System.Drawing.PointF)
		
		' Characters are placed on a grid anchored at lpTextPointF. A column is half the width of
		' a measured full-width character and a row is its full height, and each position is then
		' turned about (pX, pY) by the corrected lead angle.
		Dim emFontName As String
		Dim emFontSize As Integer
		Dim emFontColor As Integer
		Dim emFontWeight As Integer
		Dim emFontBold As Boolean
		
		Dim fSize As Single
		Dim fAngle As Integer
		Dim hFont, hPrevFont As Integer
		Dim pRow, pCol As Integer
		Dim pChar As String
		Dim strText As String
		Dim drawSpace As Integer
		Dim cLen As Integer
		Dim ch As Integer
		Dim lpViewX, lpViewY, lpBaseX, lpBaseY As Single
		Dim lpViewBaseSize As System.Drawing.Size
        Dim maxRowInt As Integer

        'ビュー上の回転した座標を求める
        Dim LeadAngle As Double
		LeadAngle = VerifyLeadAngle(objClass.Angle, objClass.FlagLineShow)

		' GDI escapement is in tenths of a degree, so the radians are converted and negated. For
		' example, LeadAngle π/6 gives -300, which the later wrap turns into 3300.
		fAngle = CInt((-1 * LeadAngle * 180 / Math.PI) * 10)
		
		'文字列を取得
		strText = objClass.strText
		
		maxRowInt = 1
		
		'文字列がない場合
		If strText = System.String.Empty Then Exit Sub
		
		'フォント情報を取得
		With objClass
            '文字列の情報
            emFontName = mFontName.GetFontNameArray(.RectFontName)

            emFontSize = .RectFontSize
			emFontColor = mObjectDraw.retColor(.RectFontColorIndex)
			If .RectFontBold Then
				emFontWeight = DRGDefine.FW_BOLD
			Else
				emFontWeight = DRGDefine.FW_NORMAL
			End If
			emFontBold = .RectFontBold
			
		End With
		
		'角度を合わせる
		If fAngle < 0 Then fAngle = fAngle + 3600
		
		'文字列の大きさを求める
        fSize = emFontSize * tmpPageScale
		
		'２以下に行かないよう制限する 2007.03
        If fSize < 2 Then fSize = 2

		'1文字の大きさを求める
        lpViewBaseSize = GetCharacterSize(pHDC, CInt(fSize), emFontName, emFontBold)

		'文字色の変更
		Call cAPIFunctions.SetTextColor(pHDC, emFontColor)
		
		'バックカラーの設定（背景透過）
		Call cAPIFunctions.SetBkMode(pHDC, cAPIFunctions.TRANSPARENT)
		
		'マッピングモードの設定
		Call cAPIFunctions.SetMapMode(pHDC, DRGDefine.MM_TEXT)
        ' fSize here still equals the value GetCharacterSize received (rounded) and multiplied by
        ' the same CPointToPixelY, so the measured cell and the drawn glyphs share one height.
        ' Only this font carries the rotated escapement.
        fSize = fSize * cPublicVar.CPointToPixelY
        hFont = cAPIFunctions.CreateFont(CInt(fSize), 0, fAngle, 0, emFontWeight, 0, 0, 0, 1, 0, 0, 0, 0, emFontName)
		hPrevFont = cAPIFunctions.SelectObject(pHDC, hFont)
		
		'文字数の取得
		cLen = strText.Length
		
        '行数と桁位置をカウント
        pRow = 1
        pCol = 0

		' CR is skipped and LF starts a new row at column 0, so both CRLF and a bare LF break
		' lines, matching GetLeadMaxRowCol.
		For ch = 1 To cLen
			'----------------------------------------------
			pChar = strText.Substring(ch - 1, 1)
			
			If pChar = vbLf Then
				pRow = pRow + 1
				pCol = 0
			ElseIf pChar = vbCr Then
				
			Else
				
				'文字を取得
				
				'半角かどうか調べる
				drawSpace = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(pChar)
				
				'表示位置を求める
                '2008.8.19 Zalrazo Ver.3.24.03 
                '問題1-1-04,6 引き出し線上文字列でスペースが入ってずれる対応
                lpViewX = lpTextPointF.X + (CSng(maxRowInt) * pCol * lpViewBaseSize.Width / 2.0F) - pX
                ' Offsets are taken from (pX, pY) so that RotateXY turns them about that point.
                ' For example, with a 20-wide full-width cell, a character at pCol 2 sits 20 to
                ' the right of lpTextPointF.X before turning.
                lpViewY = lpTextPointF.Y + (CSng(maxRowInt) * (pRow - 1) * lpViewBaseSize.Height) - pY
                '****************************************************************

                Call mArrowObject.RotateXY(lpViewX, lpViewY, LeadAngle, lpBaseX, lpBaseY)
				' drawSpace, the character's Shift_JIS byte count, is handed to TextOut together
				' with the character.
				lpViewX = lpBaseX + pX
				lpViewY = lpBaseY + pY
				
				'文字を描く
				Call cPictureShow.TextOut(pHDC, CInt(lpViewX), CInt(lpViewY), pChar, drawSpace)
				
				'次に書くべきカラム
				If cPrintPreviewEx.IsZenkaku(pChar) Then
					'半角判断
					pCol = pCol + 2
				Else
					' Characters that IsZenkaku rejects advance one column; full-width ones
					' advance two.
					pCol = pCol + 1
				End If
				
			End If
		Next ch
		'フォントを解放
		Call cAPIFunctions.SelectObject(pHDC, hPrevFont)
		Call cAPIFunctions.DeleteObject(hFont)
		
	End Sub

    '摘要：1文字の大きさを求める関数
    Public Function GetCharacterSize(ByVal pHDC As Integer, ByVal emFontSize As Integer, ByVal emFontName As String, ByVal emFontBold As Boolean) As System.Drawing.Size

        ' A textLength of -1 makes DrawTextEx measure up to the terminating null, and DT_CALCRECT
        ' computes the rectangle without drawing. The result is the unrotated cell of one
        ' full-width character, which callers use as two columns.
        Dim textLength As Integer = -1
        Dim fontWeight As Integer
        Dim hFont, hPrevFont As Integer
        Dim textRect As cAPIFunctions.RECTEx
        Dim charSize As System.Drawing.Size
        Dim result As Integer
        ' The caller has already page-scaled and clamped emFontSize; it is converted with the same
        ' CPointToPixelY factor that DrawLeadText uses.
        Dim fontHeight As Single = emFontSize * cPublicVar.CPointToPixelY

        If emFontBold Then
            fontWeight = DRGDefine.FW_BOLD
        Else
            fontWeight = DRGDefine.FW_NORMAL
        End If

        'フォントを生成
        hFont = cAPIFunctions.CreateFont(CInt(fontHeight), 0, 0, 0, fontWeight, 0, 0, 0, DRGDefine.SHIFTJIS_CHARSET, 0, 0, 0, 0, emFontName)
        hPrevFont = cAPIFunctions.SelectObject(pHDC, hFont)

        '全角1文字の矩形を計算
        Call cAPIFunctions.SetRect(textRect, 0, 0, 10, 10)
        result = cAPIFunctions.DrawTextExLong(pHDC, "あ", textLength, textRect, cAPIFunctions.DT_CALCRECT, 0)
        ' DT_CALCRECT resizes the starting 10×10 rectangle to fit the text, so only its computed
        ' extents matter.
        charSize.Width = textRect.intRight - textRect.intLeft
        charSize.Height = textRect.intBottom - textRect.intTop

        'フォントを解放
        Call cAPIFunctions.SelectObject(pHDC, hPrevFont)
        Call cAPIFunctions.DeleteObject(hFont)

        Return charSize
    End Function

    '概要：Lead文字列の行数及び桁数を取得する。
    '履歴：2008.01.31
    Public Sub GetLeadMaxRowCol(ByVal strText As String, ByRef MaxRow As Integer, ByRef MaxCol As Integer)
        
        ' Rows are one plus the number of LFs, and MaxCol is the widest row in half-width columns.
        ' For example, "abc" + LF + "あい" gives MaxRow 2 and MaxCol 4, and a trailing LF adds an
        ' empty row.
        Dim drawSpace, pCol, pRow, pTextLen, ch As Integer
        Dim pChar As String

        ' Empty text reports 0 rows and 0 columns, which GetVirtualTextRectF treats as having no
        ' text box.
        If strText = System.String.Empty Then
            MaxRow = 0
            MaxCol = 0
            Exit Sub
        End If
        '行数と桁位置をカウント
        pRow = 1
        pCol = 0
        MaxRow = 0
        MaxCol = 0
        pTextLen = strText.Length
        For ch = 1 To pTextLen
            pChar = strText.Substring(ch - 1, 1)

            If pChar = vbLf Then
                pRow = pRow + 1
                If MaxCol < pCol Then MaxCol = pCol
                pCol = 0
            ElseIf pChar = vbCr Then

            Else
                '半角かどうか調べる
                If cPrintPreviewEx.IsZenkaku(pChar) Then
                    drawSpace = 2
                Else
                    drawSpace = 1
                End If

                pCol = pCol + drawSpace
            End If
        Next ch

        MaxRow = pRow
        ' The last row has no LF after it, so its width is checked here.
        If MaxCol < pCol Then MaxCol = pCol

    End Sub
End Module
