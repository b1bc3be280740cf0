' Helpers for the album pages: styling the selected text of a rich text box from shared module
' fields, stretching the page background bitmap onto a page panel, and drawing page numbers and
' white binder-hole circles. It also converts between Color and Win32 colour integers and checks
' whether a string holds non-ASCII characters. Callers set the module-level selection and font
' fields before SetRichText reads them. The drawing routines read their layout settings from
' cPublicVar and the sizes of frmAlbum's page panels, and they draw nothing while
' m_FlagAlbumDataGroupReading is True.
Option Strict Off
Option Explicit On

Imports IxvoRia.cAPIFunctions
Imports IxvoRia.cAlbumLayout
Imports CustomTabControl
Imports IxvoRia.cPageAttribute


Module cAlbum2
	''' <summary>
	''' Shared state read by SetRichText: the selection range, a palette colour index (1 to 40, as
	''' in GetAlbumColorIndex), bold and underline flags, the setting being changed, and which
	''' caller path applies.
	''' </summary>
	Public m_SelectedStart As Integer
	Public m_SelectedEnd As Integer
	Public m_FontColorIndex As Integer
	Public m_FontBold As Boolean
	Public m_FontULine As Boolean
	Public m_emFontSetting As FontSetting
	Public emFontSettingFrom As FontSettingFrom
	
	''' <summary>
	''' MM_None (-1) tells SetRichText to keep the box's current selection rather than apply the
	''' stored range.
	''' </summary>
	Public Enum FontSetting
		MM_None = -1
		MM_FontName = 0
		MM_FontSize
		mm_FontColor
		MM_FontBold
		MM_FontHAlign
		MM_FontVAlign
		MM_FontULine
		MM_OuterLine
	End Enum
	
	''' <summary>
	''' Applies the stored colour, bold and underline to part of the box's text. Which text is
	''' changed depends on emFontSettingFrom. Any exception inside is caught and discarded, so the
	''' caller gets no error.
	''' </summary>
	Private Sub SetRichText(ByVal RichText As RichTextBoxEx)
		Dim tmpBegin As Integer
		Dim newFontStyle As FontStyle = FontStyle.Regular
		
		Try
			With RichText
				' In the form path the stored range is applied only when a specific setting is
				' named. m_SelectedEnd is used directly as the selection length, and the selection
				' is left in place afterwards.
				If emFontSettingFrom = FontSettingFrom.MM_FromfrmForm Then
					If m_emFontSetting <> FontSetting.MM_None Then
						.SelectionStart = m_SelectedStart
						.SelectionLength = m_SelectedEnd
					End If
					
					.SelectionColor = ToColor(GetAlbumRGBColor(m_FontColorIndex))
					' The style is built from scratch: Regular, then Bold, then Underline ORed in.
					' Because New Font(font, style) replaces the whole style, any other style on
					' the selection, such as italic, is dropped.
					If m_FontBold Then
						newFontStyle = FontStyle.Bold
					End If
					If m_FontULine Then
						newFontStyle = newFontStyle Or FontStyle.Underline
					End If
					If (.SelectionFont Is Nothing) = False Then
						.SelectionFont = New Font(.SelectionFont, newFontStyle)
					End If
				ElseIf emFontSettingFrom = FontSettingFrom.MM_FromAlbum Then
					' The album path restyles the text from m_SelectedStart up to the caret and
					' then puts the caret back with an empty selection. Example: caret 10 and
					' start 4 give a length of 6, so characters 4 to 9 change. A caret before the
					' start gives a length of 0.
					tmpBegin = .SelectionStart
					.SelectionStart = m_SelectedStart
					If tmpBegin - m_SelectedStart >= 0 Then
						.SelectionLength = tmpBegin - m_SelectedStart
					Else
						.SelectionLength = 0
					End If
					.SelectionColor = ToColor(GetAlbumRGBColor(m_FontColorIndex))
					If m_FontBold Then
						newFontStyle = FontStyle.Bold
					End If
					If m_FontULine Then
						newFontStyle = newFontStyle Or FontStyle.Underline
					End If
					If (.SelectionFont Is Nothing) = False Then
						.SelectionFont = New Font(.SelectionFont, newFontStyle)
					End If
					.SelectionStart = tmpBegin
					.SelectionLength = 0
				End If
			End With
		Catch ex As Exception
		End Try
		
	End Sub
	
	''' <summary>
	''' Copies the GDI bitmap held in hPagePictBitmap onto the page panel at that panel's full size.
	''' The bitmap is selected into a memory DC built from the Graphics' own HDC, then stretched
	''' from its real size, which is read back through GetBitmapObject, to the panel's width and
	''' height.
	''' </summary>
	Public Sub DrawPagePanelBackImage(ByVal g As Graphics, ByVal Index As Integer)
		Dim tmpHdc, mem, hBitmapOld, RetValue As Integer
		Dim Bm As BitmapEx
		' A zero handle means there is no background image, so nothing is drawn.
		If hPagePictBitmap = 0 Then Exit Sub
		
		Dim W, H As Integer
		mem = hPagePictBitmap
		With frmAlbum.PagePanel(Index)
			W = .Width
			H = .Height
			tmpHdc = CInt(g.GetHdc())
			Dim MemDC As Integer = CreateCompatibleDC(tmpHdc)
			hBitmapOld = SelectObject(MemDC, mem)
			' Fills Bm with the bitmap's header, giving the source width and height for the
			' stretch.
			RetValue = GetBitmapObject(mem, System.Runtime.InteropServices.Marshal.SizeOf(GetType(BitmapEx)), Bm)
			Dim tmpW As Integer = Bm.bmWidth
			Dim tmpH As Integer = Bm.bmHeight
			Dim nOld As Integer = SetStretchBltMode(tmpHdc, 3)
			
			Call SetBrushOrgEx(tmpHdc, 0, 0, 0)
			
			' Small panels take one StretchBlt. If either side reaches 3000 pixels, the copy is
			' split into a top band and a bottom band. Example: H = 3001 gives a first band of
			' 1500 rows and a second band starting at row 1500 with 1501 rows, matched by the same
			' split of the source height.
			If W < 3000 And H < 3000 Then
				RetValue = StretchBlt(tmpHdc, 0, 0, W, H, MemDC, 0, 0, tmpW, tmpH, SRCCOPY)
			Else
				RetValue = StretchBlt(tmpHdc, 0, 0, W, H \ 2, MemDC, 0, 0, tmpW, tmpH \ 2, SRCCOPY)
				RetValue = StretchBlt(tmpHdc, 0, H \ 2, W, H - H \ 2, MemDC, 0, tmpH \ 2, tmpW, tmpH - tmpH \ 2, SRCCOPY)
			End If
			
			' The stretch mode and the old object are restored and the DC is deleted before the
			' HDC is released. The Graphics must not be used while its HDC is held.
			Call SetStretchBltMode(tmpHdc, nOld)
			Call SelectObject(MemDC, hBitmapOld)
			Call DeleteDC(MemDC)
			Call g.ReleaseHdc(CType(tmpHdc, System.IntPtr))
		End With
	End Sub
	
	
	''' <summary>
	''' Returns True as soon as Asc gives a character code outside 0 to 127. An empty string, or one
	''' made only of ASCII characters, falls through and returns False.
	''' </summary>
	Public Function chkMoji(ByVal strData As String) As Boolean
		Dim i As Integer
		Dim j As Integer
		
		'半角文字のチェック
		For i = 1 To strData.Length
			j = Asc(strData.Substring(i - 1, 1))
			If (j < 0) Or (j > 127) Then
				chkMoji = True
				Exit Function
			End If
		Next 
		
		Exit Function
		
	End Function
	
	''' <summary>
	''' FromWin32 reads the integer as a COLORREF (red in the low byte), the same layout RGB
	''' produces. FromColor does the reverse, so the two round-trip.
	''' </summary>
	<System.Runtime.CompilerServices.Extension> Public Function ToColor(ByVal RGB As Integer) As Color
		Return ColorTranslator.FromWin32(RGB)
	End Function
	
	
	Public Function FromColor(ByVal nColor As Color) As Integer
		Return ColorTranslator.ToWin32(nColor)
	End Function
	
	
	'///////////////////////////////////////////////////////
	'
	'   名称：PageNumDrawR
	'   機能：アルバムページノンブル描画
	'
	'///////////////////////////////////////////////////////
	Public Sub PageNumDrawR(ByVal Index As Integer, ByVal g As Graphics, ByVal tmpPageNum As Integer, ByVal PageScale As Single)
		Dim FontHeight As Single
		Dim FontWidth As Single
		Dim MarginCnt As Single
		Dim YohakuCnt As Single
		Dim PageNum As String
		Dim totalHeight As Single
		Dim totalWidth As Single
		Dim FontSizeTmp As Single
		Dim m_NumFontTmp As Font = Nothing
		Dim thePanel As Panel
		Dim leftMargin As Single
		Dim PageNumMesure As SizeF
		Dim sizeTmp As SizeF
		
		' Draws the formatted page number on the given panel. The font is the configured number
		' font scaled by PageScale. The width of one "A" is the unit for the horizontal spacing
		' m_LRSpace, and the fixed 15 mm margin is converted to pixels at the same scale.
		PageNum = GetFormattedPageNum(tmpPageNum)
		leftMargin = 15 * cPublicVar.CMillToPixelX * PageScale
		
		'アルバムデータ読込中は処理を行わない
		If m_FlagAlbumDataGroupReading = True Then
			Exit Sub
		Else
			thePanel = frmAlbum.PagePanel(Index)
			
			'フォント高さの取得
			FontSizeTmp = cPublicVar.m_NumFontSize * PageScale
			
			m_NumFontTmp = New Font(CStr(cPublicVar.m_NumFontName), FontSizeTmp)
			
			'フォントサイズ取得用文字を描画
			sizeTmp = g.MeasureString("A", m_NumFontTmp)
			
			'フォント高さ算出
			FontHeight = sizeTmp.Height
			'フォント幅算出
			FontWidth = sizeTmp.Width
			
			PageNumMesure = g.MeasureString(PageNum, m_NumFontTmp)
			
			' Top placement puts the text (m_TBSpace - 1) mm below the top edge, clamped at 0.
			' Example: m_TBSpace = 5, 4 px per mm and scale 1 give y = 16. m_FlagPosition 1, 2 and
			' 3 give left, centred and right-mirrored x; any other value leaves x at 0.
			If cPublicVar.m_FlagTBSelect = True Then
				'文字をセット位置から描画
				'上余白の算定
				YohakuCnt = (cPublicVar.m_TBSpace - 1) * cPublicVar.CMillToPixelY * PageScale
				If YohakuCnt < 0 Then
					YohakuCnt = 0
				End If
				
				'左寄せ
				If cPublicVar.m_FlagPosition = 1 Then
					'マージンの算定
					MarginCnt = leftMargin + (cPublicVar.m_LRSpace * FontWidth)
					
					totalWidth = (MarginCnt)
					
					'センタリング
				ElseIf cPublicVar.m_FlagPosition = 2 Then
					'みだしの長さを取得し、相対位置を算定
					MarginCnt = (thePanel.ClientRectangle.Width - PageNumMesure.Width) / 2
					
					' Centring example: a panel 800 wide and text 40 wide give x = 380.
					totalWidth = (MarginCnt)
					
					'右寄せ
				ElseIf cPublicVar.m_FlagPosition = 3 Then
					'マージンの算定
					MarginCnt = thePanel.ClientRectangle.Width - (leftMargin + (cPublicVar.m_LRSpace * FontWidth) + PageNumMesure.Width)
					
					totalWidth = (MarginCnt)
				End If
				
				totalHeight = (YohakuCnt)
				
			Else
				'文字を下部から描画
				YohakuCnt = (cPublicVar.m_TBSpace - 2) * cPublicVar.CMillToPixelY * PageScale
				If YohakuCnt < 0 Then
					YohakuCnt = 0
				End If
				
				'左寄せ
				If cPublicVar.m_FlagPosition = 1 Then
					'マージンの算定
					MarginCnt = leftMargin + (cPublicVar.m_LRSpace * FontWidth)
					
					totalWidth = (MarginCnt)
					
					'センタリング
				ElseIf cPublicVar.m_FlagPosition = 2 Then
					'みだしの長さを取得し、相対位置を算定
					MarginCnt = (thePanel.ClientRectangle.Width - PageNumMesure.Width) / 2
					
					totalWidth = (MarginCnt)
					
					'右寄せ
				ElseIf cPublicVar.m_FlagPosition = 3 Then
					'マージンの算定
					MarginCnt = thePanel.ClientRectangle.Width - (leftMargin + (cPublicVar.m_LRSpace * FontWidth) + PageNumMesure.Width)
					
					totalWidth = (MarginCnt)
				End If
				
				' Bottom placement measures (m_TBSpace - 2) mm up from the bottom edge and
				' subtracts one font height. Example: offset 12, panel height 1000 and font height
				' 20 give y = 968.
				totalHeight = (thePanel.ClientRectangle.Height) - ((YohakuCnt) + (FontHeight))
			End If
			
			' ノンブルを描画
			g.DrawString(PageNum, m_NumFontTmp, System.Drawing.Brushes.Black, totalWidth, totalHeight)
			' The font is created on every call, so it is disposed here after drawing.
			m_NumFontTmp.Dispose()
		End If
	End Sub
	
	
	'////////////////////////////////////////////////////////////////////////////////////////////
	'
	'   名称：PageNumDrawL
	'   機能：アルバムページノンブル描画()
	'
	'////////////////////////////////////////////////////////////////////////////////////////////
	Public Sub PageNumDrawL(ByVal Index As Integer, ByVal g As Graphics, ByVal tmpPageNum As Integer, ByVal PageScale As Single)
		Dim FontHeight As Single
		Dim FontWidth As Single
		Dim MarginCnt As Single
		Dim YohakuCnt As Single
		Dim totalHeight As Single
		Dim totalWidth As Single
		Dim FontSizeTmp As Single
		Dim TmpFlagTBSelect As Boolean
		Dim m_NumFontTmp As Font = Nothing
		
		Dim TmpFlagPosition As Integer
		Dim PageNum As String
		Dim leftMargin As Single
		Dim thePanel As Panel
		Dim PageNumMesure As SizeF
		Dim sizeTmp As SizeF
		
		' Draws a page number in the same way as PageNumDrawR, except that both placement flags
		' may be mirrored depending on the page's GetFlagTY value and the layout type.
		PageNum = GetFormattedPageNum(tmpPageNum)
		leftMargin = 15 * cPublicVar.CMillToPixelX * PageScale
		'アルバムデータ読込中は処理を行わない
		If m_FlagAlbumDataGroupReading = True Then Exit Sub
		
		thePanel = frmAlbum.PagePanel(Index)
		
		'フォント高さの取得
		FontSizeTmp = cPublicVar.m_NumFontSize * PageScale
		
		m_NumFontTmp = New Font(CStr(cPublicVar.m_NumFontName), FontSizeTmp)
		
		'フォントサイズ取得用文字を描画
		sizeTmp = g.MeasureString("A", m_NumFontTmp)
		
		'フォント高さ算出
		FontHeight = sizeTmp.Height
		'フォント幅算出
		FontWidth = sizeTmp.Width
		
		PageNumMesure = g.MeasureString(PageNum, m_NumFontTmp)
		
		'アルバムのページ設定
		If GetFlagTY(tmpPageNum) = 0 Then
			TmpFlagTBSelect = cPublicVar.m_FlagTBSelect
			TmpFlagPosition = cPublicVar.m_FlagPosition
			'見開の場合
		ElseIf LayoutType = cPublicVar.LayoutPage.DoublePage Then 
			TmpFlagTBSelect = (Not cPublicVar.m_FlagTBSelect)
			If cPublicVar.m_FlagPosition = 1 Then
				TmpFlagPosition = 3
			ElseIf cPublicVar.m_FlagPosition = 3 Then 
				TmpFlagPosition = 1
			Else
				TmpFlagPosition = 2
			End If
			'コールズの場合
		Else
			TmpFlagTBSelect = cPublicVar.m_FlagTBSelect
			TmpFlagPosition = cPublicVar.m_FlagPosition
		End If
		
		If TmpFlagTBSelect = True Then
			'文字をセット位置から描画
			'上余白の算定
			YohakuCnt = (cPublicVar.m_TBSpace - 1) * cPublicVar.CMillToPixelY * PageScale
			If YohakuCnt < 0 Then YohakuCnt = 0
			
			'左寄せの場合
			If TmpFlagPosition = 1 Then
				' For DoublePage layouts the left and right formulas are exchanged again here. So
				' with GetFlagTY 0 and position 1 the number lands at the right edge, while with a
				' nonzero GetFlagTY position 1 becomes 3 and lands at the left edge.
				If LayoutType = cPublicVar.LayoutPage.DoublePage Then
					
					'マージンの算定
					MarginCnt = thePanel.ClientRectangle.Width - (leftMargin + (cPublicVar.m_LRSpace * FontWidth) + PageNumMesure.Width)
					totalWidth = (MarginCnt)
					
				Else
					
					'マージンの算定
					MarginCnt = leftMargin + (cPublicVar.m_LRSpace * FontWidth)
					totalWidth = (MarginCnt)
				End If
				
				
				'センタリング
			ElseIf TmpFlagPosition = 2 Then 
				'みだしの長さを取得し、相対位置を算定
				MarginCnt = (thePanel.ClientRectangle.Width - PageNumMesure.Width) / 2
				totalWidth = (MarginCnt)
				
				
				'右寄せの場合
			ElseIf TmpFlagPosition = 3 Then 
				If LayoutType = cPublicVar.LayoutPage.DoublePage Then
					'マージンの算定
					MarginCnt = leftMargin + (cPublicVar.m_LRSpace * FontWidth)
					totalWidth = (MarginCnt)
					
					
				Else
					'マージンの算定
					MarginCnt = thePanel.ClientRectangle.Width - (leftMargin + (cPublicVar.m_LRSpace * FontWidth) + PageNumMesure.Width)
					totalWidth = (MarginCnt)
				End If
			End If
			
			totalHeight = (YohakuCnt)
			
		Else
			'文字を下部から描画
			YohakuCnt = (cPublicVar.m_TBSpace - 2) * cPublicVar.CMillToPixelY * PageScale
			If YohakuCnt < 0 Then
				YohakuCnt = 0
			End If
			
			'左寄せ
			If TmpFlagPosition = 1 Then
				If LayoutType = cPublicVar.LayoutPage.DoublePage Then
					
					'マージンの算定
					MarginCnt = thePanel.ClientRectangle.Width - (leftMargin + (cPublicVar.m_LRSpace * FontWidth) + PageNumMesure.Width)
					
					totalWidth = (MarginCnt)
					
				Else
					'マージンの算定
					MarginCnt = leftMargin + (cPublicVar.m_LRSpace * FontWidth)
					totalWidth = (MarginCnt)
					
				End If
				
				'センタリング
			ElseIf TmpFlagPosition = 2 Then 
				'みだしの長さを取得し、相対位置を算定
				MarginCnt = (thePanel.ClientRectangle.Width - PageNumMesure.Width) / 2
				
				totalWidth = (MarginCnt)
				
				'右寄せの場合
			ElseIf TmpFlagPosition = 3 Then 
				If LayoutType = cPublicVar.LayoutPage.DoublePage Then
					'マージンの算定
					MarginCnt = leftMargin + (cPublicVar.m_LRSpace * FontWidth)
					totalWidth = (MarginCnt)
				Else
					'マージンの算定
					MarginCnt = thePanel.ClientRectangle.Width - (leftMargin + (cPublicVar.m_LRSpace * FontWidth) + PageNumMesure.Width)
					totalWidth = (MarginCnt)
				End If
			End If
			
			totalHeight = (thePanel.ClientRectangle.Height) - (YohakuCnt + FontHeight)
		End If
		
		' ノンブルを描画
		Call g.DrawString(PageNum, m_NumFontTmp, System.Drawing.Brushes.Black, totalWidth, totalHeight)
		m_NumFontTmp.Dispose()
		
	End Sub
	
	
	
	Public Sub RoundHoleDrawR(ByVal g As Graphics, ByVal tmpPageScale As Single)
		Dim HoleH As Single
		Dim PageWidth As Single
		
		Dim TmpFlagTY As Short
		Dim YohakuCnt As Single
		Dim RowCnt As Single
		
		Dim totalHeight As Single
		Dim totalWidth As Single
		Dim background_width As Single
		Dim background_height As Single
		
		'アルバムデータ読込中は処理を行わない
		If m_FlagAlbumDataGroupReading = True Then Exit Sub
		
		' Draws two white circles on PagePanel(1) using that panel's size. Which edge they sit on
		' is chosen by the GetFlagTY value of the page after m_PageNumL.
		TmpFlagTY = CShort(cPageAttribute.GetFlagTY(cPublicVar.m_PageNumL + 1))
		
		' YohakuCnt (4 mm) is the circle radius and RowCnt (5 mm) is the gap from the edge. Each
		' circle is therefore 8 mm across, with its centre 9 mm in from the edge.
		YohakuCnt = 4 * cPublicVar.CMillToPixelX * tmpPageScale
		RowCnt = 5 * cPublicVar.CMillToPixelX * tmpPageScale
		
		' When GetFlagTY is 0 the long side of the paper in millimetres is used (A4 297, A3 420,
		' B4 364, B5 257, or the user height). A paper size flag not listed leaves PageWidth 0, so
		' the two circles overlap.
		If TmpFlagTY = 0 Then
			Select Case cPublicVar.m_FlagPaperSize
				Case 0 'A4
					PageWidth = 297
				Case 1 'A3
					PageWidth = 420
				Case 2 'B4
					PageWidth = 364
				Case 3 'B5
					PageWidth = 257
				Case 4 'ユーザー定義
					PageWidth = CSng(cPublicVar.mUserTate)
			End Select
			
			' The circle centres sit at ±HoleH/6 around the panel's middle, so they are HoleH/3
			' apart. For A4 at scale 1 that is 99 mm.
			HoleH = PageWidth * cPublicVar.CMillToPixelX * tmpPageScale
			
			
			With frmAlbum.PagePanel(1)
				
				'描画Rect(1かつ上)
				totalWidth = RowCnt
				' The top-left corner is (RowCnt, centre - HoleH/6 - radius), and both width and
				' height come out to 2 × YohakuCnt.
				totalHeight = (.ClientRectangle.Height / 2) - (HoleH / 6) - YohakuCnt
				
				background_width = (2 * YohakuCnt) + RowCnt
				background_height = (.ClientRectangle.Height / 2) - (HoleH / 6) + YohakuCnt
				Call g.FillEllipse(System.Drawing.Brushes.White, totalWidth, totalHeight, background_width - totalWidth, background_height - totalHeight)
				
				'描画Rect(1かつ下)
				totalWidth = RowCnt
				totalHeight = (.ClientRectangle.Height / 2) + (HoleH / 6) - YohakuCnt
				
				background_width = (2 * YohakuCnt) + RowCnt
				background_height = (.ClientRectangle.Height / 2) + (HoleH / 6) + YohakuCnt
				'描画
				Call g.FillEllipse(System.Drawing.Brushes.White, totalWidth, totalHeight, background_width - totalWidth, background_height - totalHeight)
				
			End With
			
		Else
			
			Select Case cPublicVar.m_FlagPaperSize
				Case 0 'A4
					PageWidth = 210
				Case 1 'A3
					PageWidth = 297
				Case 2 'B4
					PageWidth = 257
				Case 3 'B5
					PageWidth = 182
				Case 4 'ユーザー定義
					PageWidth = CSng(cPublicVar.mUserYoko)
			End Select
			
			HoleH = PageWidth * cPublicVar.CMillToPixelX * tmpPageScale
			
			With frmAlbum.PagePanel(1)
				'描画Rect(1かつ上)
				totalWidth = (.ClientRectangle.Width / 2) - (HoleH / 6) - YohakuCnt
				totalHeight = RowCnt
				background_width = (.ClientRectangle.Width / 2) - (HoleH / 6) + YohakuCnt
				background_height = RowCnt + (2 * YohakuCnt)
				'描画
				Call g.FillEllipse(System.Drawing.Brushes.White, totalWidth, totalHeight, background_width - totalWidth, background_height - totalHeight)
				
				'描画Rect(1かつ上)
				totalWidth = (.ClientRectangle.Width / 2) + (HoleH / 6) - YohakuCnt
				totalHeight = RowCnt
				background_width = (.ClientRectangle.Width / 2) + (HoleH / 6) + YohakuCnt
				background_height = RowCnt + (2 * YohakuCnt)
				'描画
				Call g.FillEllipse(System.Drawing.Brushes.White, totalWidth, totalHeight, background_width - totalWidth, background_height - totalHeight)
			End With
		End If
	End Sub
	
	Public Sub RoundHoleDrawL(ByVal g As Graphics, ByVal tmpPageScale As Single)
		Dim PageWidth As Single
		Dim HoleH As Single
		Dim TmpFlagTY As Integer
		Dim YohakuCnt As Single
		Dim RowCnt As Single
		Dim totalHeight As Single
		Dim totalWidth As Single
		Dim background_width As Single
		Dim background_height As Single
		'アルバムデータ読込中は処理を行わない
		If m_FlagAlbumDataGroupReading = True Then Exit Sub
		
		'アルバムのページ設定
		If cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage Then
			' Mirror of RoundHoleDrawR for PagePanel(0), using GetFlagTY of m_PageNumL. It draws
			' only for DoublePage layouts; any other layout draws nothing.
			TmpFlagTY = cPageAttribute.GetFlagTY(cPublicVar.m_PageNumL)
			YohakuCnt = 4 * cPublicVar.CMillToPixelX * tmpPageScale
			RowCnt = 5 * cPublicVar.CMillToPixelX * tmpPageScale
			If TmpFlagTY = 0 Then
				Select Case cPublicVar.m_FlagPaperSize
					Case 0 'A4
						PageWidth = 297
					Case 1 'A3
						PageWidth = 420
					Case 2 'B4
						PageWidth = 364
					Case 3 'B5
						PageWidth = 257
					Case 4 'ユーザー定義
						PageWidth = CSng(cPublicVar.mUserTate)
				End Select
				HoleH = PageWidth * cPublicVar.CMillToPixelX * tmpPageScale
				With frmAlbum.PagePanel(0)
					'描画Rect(0かつ上)
					totalWidth = .ClientRectangle.Width - (2 * YohakuCnt) - RowCnt
					totalHeight = (.ClientRectangle.Height / 2) - (HoleH / 6) - YohakuCnt
					background_width = .ClientRectangle.Width - RowCnt
					background_height = (.ClientRectangle.Height / 2) - (HoleH / 6) + YohakuCnt
					Call g.FillEllipse(System.Drawing.Brushes.White, totalWidth, totalHeight, background_width - totalWidth, background_height - totalHeight)
					
					'描画Rect(0かつ下)
					totalWidth = .ClientRectangle.Width - (2 * YohakuCnt) - RowCnt
					totalHeight = (.ClientRectangle.Height / 2) + (HoleH / 6) - YohakuCnt
					background_width = .ClientRectangle.Width - RowCnt
					background_height = (.ClientRectangle.Height / 2) + (HoleH / 6) + YohakuCnt
					'描画
					Call g.FillEllipse(System.Drawing.Brushes.White, totalWidth, totalHeight, background_width - totalWidth, background_height - totalHeight)
				End With
			Else
				
				Select Case cPublicVar.m_FlagPaperSize
					Case 0 'A4
						PageWidth = 210
					Case 1 'A3
						PageWidth = 297
					Case 2 'B4
						PageWidth = 257
					Case 3 'B5
						PageWidth = 182
					Case 4 'ユーザー定義
						PageWidth = CSng(cPublicVar.mUserYoko)
				End Select
				HoleH = PageWidth * cPublicVar.CMillToPixelX * tmpPageScale
				With frmAlbum.PagePanel(0)
					
					'描画Rect(0かつ上)
					totalWidth = (.ClientRectangle.Width / 2) - (HoleH / 6) - YohakuCnt
					' In the other orientation the circles sit against the bottom edge, placed
					' horizontally in the same way.
					totalHeight = .ClientRectangle.Height - (2 * YohakuCnt) - RowCnt
					background_width = (.ClientRectangle.Width / 2) - (HoleH / 6) + YohakuCnt
					background_height = .ClientRectangle.Height - RowCnt
					'描画
					Call g.FillEllipse(System.Drawing.Brushes.White, totalWidth, totalHeight, background_width - totalWidth, background_height - totalHeight)
					
					'描画Rect(0かつ下)
					totalWidth = (.ClientRectangle.Width / 2) + (HoleH / 6) - YohakuCnt
					totalHeight = .ClientRectangle.Height - (2 * YohakuCnt) - RowCnt
					background_width = (.ClientRectangle.Width / 2) + (HoleH / 6) + YohakuCnt
					background_height = .ClientRectangle.Height - RowCnt
					'描画
					Call g.FillEllipse(System.Drawing.Brushes.White, totalWidth, totalHeight, background_width - totalWidth, background_height - totalHeight)
				End With
			End If
		End If
	End Sub
	
	
	
	''' <summary>
	''' Chooses which branch SetRichText takes; any other value leaves the text unchanged.
	''' </summary>
	Public Enum FontSettingFrom
		MM_FromAlbum = 0
		MM_FromfrmForm
	End Enum
	
	
End Module
