' Places header, footer, title and comment text on an Excel worksheet at a given cell. The text
' comes from the shared arrays in cPublicVar, and the font name and size come from the page
' attributes. Drawing is handed to ExcelDrawRTF or ExcelCommentSeparateDrawRTF. Titles flagged as
' round numbers go through ExcelDrawRoundNumber instead, which measures the number text, draws a
' hollow oval and a borderless textbox around it, and groups the two. Each Excel COM object is
' passed to cPrintAttr.MRComObject once it is no longer needed, and shape styling reads
' xlApp.Selection right after each Select, so that order must be kept.
Imports Office
Imports System.Runtime.InteropServices
Partial Module cExcelObjectDraw
	''' <summary>
	''' Header text and font are both looked up by page number, and the font name is resolved from
	''' the page's header font index through mFontName.GetFontNameArray.
	''' </summary>
	Public Sub ExcelRTFHeaderSetting(ByVal CellRow As Integer, ByVal CellCol As Integer, ByVal tmpPageNum As Integer, ByVal xlSheet As Excel.Worksheet)
		Dim tmpText As String = cPublicVar.RTFHeaderArray(tmpPageNum)
		Dim tmpHeaderFontSize As Single
		Dim tmpHeaderFontName As String
		
		tmpHeaderFontName = mFontName.GetFontNameArray(cPageAttribute.GetHeaderFontName(tmpPageNum))
		tmpHeaderFontSize = cPageAttribute.GetHeaderFontSize(tmpPageNum)
		
		Call ExcelDrawRTF(CellRow, CellCol, tmpText, tmpHeaderFontName, tmpHeaderFontSize, xlSheet)
		
	End Sub
	''' <summary>
	''' Footer counterpart of ExcelRTFHeaderSetting, using the same lookup pattern on the footer
	''' arrays and attributes.
	''' </summary>
	Public Sub ExcelRTFFooterSetting(ByVal CellRow As Integer, ByVal CellCol As Integer, ByVal tmpPageNum As Integer, ByVal xlSheet As Excel.Worksheet)
		Dim tmpText As String = cPublicVar.RTFFooterArray(tmpPageNum)
		Dim tmpFooterFontSize As Single
		Dim tmpFooterFontName As String
		
		tmpFooterFontName = mFontName.GetFontNameArray(cPageAttribute.GetFooterFontName(tmpPageNum))
		tmpFooterFontSize = cPageAttribute.GetFooterFontSize(tmpPageNum)
		
		Call ExcelDrawRTF(CellRow, CellCol, tmpText, tmpFooterFontName, tmpFooterFontSize, xlSheet)
		
	End Sub
	''' <summary>
	''' Draws the title number of picture IntWk inside an oval anchored at the given cell. Text
	''' sizes are measured in pixels with GetTextSizeEx and turned into sheet units by multiplying
	''' by CPixelToMillX / ExcelRowFactor.
	''' </summary>
	Private Sub ExcelDrawRoundNumber(ByVal CellRow As Integer, ByVal CellCol As Integer, ByVal IntWk As Integer, ByVal xlSheet As Excel.Worksheet, ByVal xlBook As Excel.Workbook, ByVal ExcelVersion As Single)
		Dim TextPosLeft As Single 'ÈŠÒ‚Ìˆ—ÌˆæÀ•W‚ÆƒTƒCƒY
		Dim TextPosTop As Single
		Dim TextwidthHalf As Single
		
		Dim tmpFontName As String
		Dim tmpFontSize As Single
		Dim tmpFontColor As Integer
		Dim tmpFontBold As Boolean
		Dim tmpFontULine As Boolean
		Dim CellTopMargin As Single
		Dim CellLeftMargin As Single
		
		Dim OneCellHeight As Single
		Dim OneCellWidth As Single
		
		Dim tmpg As Graphics
		Dim Marginal As Single
		Dim imgSize As SizeF
		Dim imgNumSize As SizeF
		Dim imgNumSizeMax As Single
		Dim imgNumSizeMin As Single
		Dim RoundTextRateY As Single 'TXõ{—¦
		Dim RoundTextRateX As Single
		Dim EmptySize As Single 'ŒÅ’èÁ”‚³‚ÑoF1.5Œ…+ˆø”—]”’0.5
		Const sngExcelEmptyAddX As Single = 2.0
		
		Dim tmpTitle As String
		tmpTitle = TitleArray(IntWk)
		' An empty title leaves before any shape is added or any COM object is obtained.
		If tmpTitle = String.Empty Then Exit Sub
		Dim ptRoundNumlayerRoundFont As SizeF
		Dim ptRoundNumlayerFrame As SizeF
		Dim PicNumTextMargin As Single
		Dim PicPageNum As Integer
		Dim PicNumText As String
		Dim PicNumTextFormatLeft As String
		Dim PicNumTextFormatRight As String
		Dim xlApp As Excel.Application = xlBook.Application
		PicPageNum = GetPicPageNum(IntWk)
		PicNumText = String.Empty
		PicNumTextFormatLeft = m_strPicNumFormatLeft
		PicNumTextFormatRight = m_strPicNumFormatRight
		
		tmpFontName = mFontName.GetFontNameArray(cPageAttribute.GetTitleFontName(PicPageNum))
		tmpFontSize = GetTitleFontSize(PicPageNum)
		tmpFontColor = GetAlbumRGBColor(GetTitleFontColor(PicPageNum))
		tmpFontBold = cPageAttribute.GetTitleFontBold(PicPageNum)
		tmpFontULine = cPageAttribute.GetTitleULine(PicPageNum)
		
		
		
		Dim xlObjTitleDraw As Excel.Shapes
		Dim xlCircle As Excel.ShapeRange
		Dim xlObjTitleDraw2 As Excel.Shape
		Dim xlObjSelection As Object
		
		xlObjTitleDraw = xlSheet.Shapes
		xlCircle = Nothing
		xlObjTitleDraw2 = Nothing
		xlObjSelection = Nothing
		
		Dim strPicNumFooterFormatExtent As String = String.Empty
		' boolExtentExists starts True; after the sizing below, it picks between a circle and an
		' ellipse sized from the text height.
		Dim boolExtentExists As Boolean = True
		Dim typeTitlePicNumType As EnumTitlePicNumType
		typeTitlePicNumType = GetTitlePicNumType(strPicNumFooterFormatExtent, boolExtentExists)
		
		Dim Sq As Integer
		PicNumText = GetstrPicNum(tmpTitle, PicNumTextFormatLeft, PicNumTextFormatRight)
		' For the alphabet-number type, the extent string is put in front of the number text
		' before it is measured.
		If typeTitlePicNumType = cPublicVar.EnumTitlePicNumType.MM_RoundAlphabetNumber Then
			PicNumText = strPicNumFooterFormatExtent & PicNumText
		End If
		
		' The left format is transformed after PicNumText is built, so the prefix width measured
		' below uses the transformed form.
		PicNumTextFormatLeft = GetstrPicNumFormatLeftEx(PicNumTextFormatLeft)
		
		
		
		Dim xlObjTitleRange As Excel.Range
		Dim xlObjTitleCells As Excel.Range

		'ƒZƒ‹ˆÊ’u‰ü‘P
		xlObjTitleRange = Nothing
		xlObjTitleCells = Nothing
		
		xlObjTitleRange = xlSheet.Cells
		xlObjTitleCells = xlObjTitleRange(CellRow, CellCol)
		CellLeftMargin = xlObjTitleCells.Left
		CellTopMargin = xlObjTitleCells.Top
		OneCellHeight = xlObjTitleCells.Height
		' Cell width is estimated from the cell height using ExcelRowFactor / CPixelToMillX, the
		' inverse of the later pixel-to-sheet factor. This keeps OneCellWidth in the same pixel
		' units as the measured text, so the shrink test below compares like with like.
		OneCellWidth = OneCellHeight * ExcelRowFactor / CPixelToMillX '‚‚³‚ğ‰¡•‚É•ÏŠ·
		
		'ˆø”—]”’
		PicNumTextMargin = 2
		RoundTextRateY = 0.8 '“ü‚è—Ìˆæ‚ª10‚¾‚Æ‚·‚é‚ÆA90%‚Ìã‚¯‚é
		
		' The cell and range wrappers are released once Left, Top and Height have been read.
		cPrintAttr.MRComObject(xlObjTitleCells, False)
		cPrintAttr.MRComObject(xlObjTitleRange, False)
		
		
		' This Graphics object is used only for text measurement and is disposed once all
		' measuring is done.
		tmpg = My.Forms.frmAlbum.CreateGraphics
		
		cAlbum1.GetTextSizeEx(tmpg, tmpFontName, tmpFontSize, tmpFontBold, PicNumTextFormatLeft, imgSize)
		cAlbum1.GetTextSizeEx(tmpg, tmpFontName, tmpFontSize, tmpFontBold, PicNumText, imgNumSize)
		
		
		' The larger side becomes the circle diameter so the text fits either way, while
		' imgNumSizeMin keeps only the height for the flat ellipse.
		imgNumSizeMax = System.Math.Max(imgNumSize.Width, imgNumSize.Height)
		imgNumSizeMin = imgNumSize.Height
		
		PicNumTextMargin = 2
		
		
		imgNumSizeMin += PicNumTextMargin
		imgNumSizeMax += PicNumTextMargin
		
		' imgNumSizeMin is converted to sheet units here, but imgNumSizeMax stays in pixels until
		' after the shrink loop, because that loop compares it with OneCellWidth.
		imgNumSizeMin *= CPixelToMillX / ExcelRowFactor
		If boolExtentExists = True Then
			
			' Shrinks the font in 0.1 steps and remeasures until text plus margin is narrower than
			' the cell, or the size drops below 1. For example, with OneCellWidth 20 and text
			' measuring 24 + 2, the sizes go 10.9, 10.8 and so on until the measurement falls
			' under 20. The diameter is then fixed at the cell width minus 2, converted, whatever
			' the final measurement.
			If imgNumSizeMax > OneCellWidth - sngExcelEmptyAddX Then
				Do
					tmpFontSize -= 0.1
					cAlbum1.GetTextSizeEx(tmpg, tmpFontName, tmpFontSize, tmpFontBold, PicNumText, imgNumSize)
					imgNumSizeMax = System.Math.Max(imgNumSize.Width, imgNumSize.Height)
					'imgNumSizeÈŠÒRectangleæ‚è‚à‚¿‚å‚Á‚Æã‚ªˆø”—]”’ˆó‚«
					imgNumSizeMax += PicNumTextMargin
					
					If imgNumSizeMax < OneCellWidth Then
						Exit Do
					End If
					If tmpFontSize < 1 Then
						Exit Do
					End If
				Loop
				imgNumSizeMax = (OneCellWidth - sngExcelEmptyAddX) * CPixelToMillX / ExcelRowFactor 'xMMŒ…‚ğˆø‚«Õ‚ß‚é
			Else
				imgNumSizeMax *= CPixelToMillX / ExcelRowFactor
			End If
		Else
			imgNumSizeMax *= CPixelToMillX / ExcelRowFactor
			If imgNumSizeMax < imgNumSizeMin Then
				imgNumSizeMax = imgNumSizeMin
			End If
		End If
		tmpg.Dispose()
		EmptySize = imgNumSizeMax
		' Texts of one or two characters whose measured width is under 1.5 times their height
		' switch to the circle layout. A "12" measuring 16 by 14 gives a ratio of about 1.14, so
		' its diameter is capped at the cell width minus 2.
		If PicNumText.Length <= 2 Then
			If imgNumSize.Width / imgNumSize.Height < 1.5 Then 'ˆø”—]”’+‹óŠÔİ’è¤exceléô‚ª2‚¾‚ÆŒ…Ô‚·‚¬‚é(©—ğ“I‚È”»’f)
				boolExtentExists = True
				If imgNumSizeMax > (OneCellWidth - sngExcelEmptyAddX) * CPixelToMillX / ExcelRowFactor Then
					EmptySize = (OneCellWidth - sngExcelEmptyAddX) * CPixelToMillX / ExcelRowFactor
				End If
			End If
			
		End If
		
		' Half the text width is estimated from the point size scaled by CPointToMillX /
		' ExcelRowFactor and 0.8, and it becomes the horizontal offset from the cell's left edge.
		TextwidthHalf = tmpFontSize * CPointToMillX / ExcelRowFactor * RoundTextRateY 'ˆø”—]”’‚ğˆø‚«AƒZƒ‹‚Ìº•ª‚Å‚©‚¯‚é
		'ˆø”—]”’‚Í•¶š‚Ìdbl‚ÆŒˆ‚ß‚Æ‚«A•¶š‡‚í‚¹8.4‚Ì‰Â•Wn‚©‚çŒˆ‚ß‚é
		If PicNumTextFormatLeft <> String.Empty Then
			' When there is a left prefix, its measured width is added so the oval sits after the
			' prefix text.
			TextPosLeft = CellLeftMargin + imgSize.Width * CPixelToMillX / ExcelRowFactor + TextwidthHalf
		Else
			TextPosLeft = CellLeftMargin + TextwidthHalf
		End If
		TextPosTop = CellTopMargin + OneCellHeight / 2
		
		
		Dim TextCenterX As Single 'ˆ—ÌˆæŒ`ó‚Ì’†S
		Dim TextCenterY As Single
		' The centre moves right by 0.7 of half the number's measured width; vertically it is the
		' middle of the cell.
		TextCenterX = TextPosLeft + imgNumSize.Width / 2 * CPixelToMillX / ExcelRowFactor * 0.7
		TextCenterY = TextPosTop
		
		'ŠÈˆÕ–Ê“Ü(‹ó)’ÇŠ
		If boolExtentExists = True Then
			xlObjTitleDraw2 = xlObjTitleDraw.AddShape(MsoAutoShapeType.msoShapeOval, _
															 TextCenterX - EmptySize / 2, TextCenterY - EmptySize / 2, EmptySize, EmptySize)
		Else
			xlObjTitleDraw2 = xlObjTitleDraw.AddShape(MsoAutoShapeType.msoShapeOval, _
															 TextCenterX - imgNumSizeMax / 2, TextCenterY - imgNumSizeMin / 2, imgNumSizeMax, imgNumSizeMin)
		End If
		' The new shape must be the selection, because its fill and line are reached through
		' xlApp.Selection.ShapeRange.
		xlObjTitleDraw2.Select()
		
		' Šù‘¶••’†
		xlObjSelection = xlApp.Selection
		xlCircle = xlObjSelection.ShapeRange
		'wiˆ—
		Dim xlCircleFill As Excel.FillFormat
		'xl·ü
		Dim xlCircleLine As Excel.LineFormat
		'xlF
		Dim xlCircleForeColor As Excel.ColorFormat
		
		'À‘Ì‚Ìwiİ’è
		xlCircleFill = Nothing
		xlCircleLine = Nothing
		xlCircleForeColor = Nothing
		
		xlCircleFill = xlCircle.Fill
		' The oval is left unfilled, and its 1-point solid outline takes the title font colour.
		xlCircleFill.Visible = MsoTriState.msoFalse
		cPrintAttr.MRComObject(xlCircleFill, False)
		
		' À‘Ì‚Ì Œr ‚ğˆó‚«Ø‚é (‚±‚ê‚µ‚Ü‚·)
		xlCircleLine = xlCircle.Line
		xlCircleLine.Style = MsoLineStyle.msoLineSingle
		xlCircleLine.Weight = 1
		xlCircleForeColor = xlCircleLine.ForeColor
		xlCircleForeColor.RGB = tmpFontColor
		xlCircleLine.DashStyle = MsoLineDashStyle.msoLineSolid
		xlCircleLine.Transparency = 0
		
		
		cPrintAttr.MRComObject(xlCircleForeColor, False)
		cPrintAttr.MRComObject(xlCircleLine, False)
		Dim xlNumText As Excel.Characters
		Dim xlNumTextFont As Excel.Font
		Dim xlNumFrame As Excel.TextFrame
		xlNumText = Nothing
		xlNumTextFont = Nothing
		xlNumFrame = Nothing
		
		
		Dim tmpGroupArray() As Object
		' Both branches add a textbox over the oval, store the two shape names and group them by
		' name. Version 12 and above sets bold through MsoTriState and fonts through TextFrame2;
		' the older branch uses FontStyle strings and re-centres the box by hand.
		If ExcelVersion >= 12 Then
			' Upper bound 1 gives two slots: index 0 holds the oval's name and index 1 the
			' textbox's name.
			tmpGroupArray = New Object(1) {}
			tmpGroupArray(0) = xlObjTitleDraw2.Name
			
			
			
			' Only the wrappers are released; the oval stays on the sheet and is later found again
			' by name for grouping.
			cPrintAttr.MRComObject(xlCircle, False)
			cPrintAttr.MRComObject(xlObjSelection, False)
			cPrintAttr.MRComObject(xlObjTitleDraw2, False)
			

			' Font2016‚Å‰ü— --------------------------------------------------------------
			
			If boolExtentExists = True Then
				xlObjTitleDraw2 = xlObjTitleDraw.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, _
																 TextCenterX - imgNumSizeMax / 2, TextCenterY - imgNumSizeMax / 2, imgNumSizeMax, imgNumSizeMax)
			Else
				xlObjTitleDraw2 = xlObjTitleDraw.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, _
																 TextCenterX - imgNumSizeMax / 2, TextCenterY - imgNumSizeMin / 2, imgNumSizeMax, imgNumSizeMin)
			End If
			xlObjTitleDraw2.Select()
			
			tmpGroupArray(1) = xlObjTitleDraw2.Name

			' Šù‘¶••’†
			xlObjSelection = xlApp.Selection
			xlCircle = xlObjSelection.ShapeRange
			
			' À‘Ì‚Ìwiİ’è
			xlCircleFill = xlCircle.Fill
			xlCircleFill.Visible = MsoTriState.msoFalse
			cPrintAttr.MRComObject(xlCircleFill, False)
			' À‘Ì‚Ì Œr ‚ğˆó‚«Ø‚é (‚±‚ê‚µ‚Ü‚·)
			xlCircleLine = xlCircle.Line
			' The textbox border is hidden, so the only visible outline is the oval's.
			xlCircleLine.Visible = MsoTriState.msoFalse
			

			cPrintAttr.MRComObject(xlCircleLine, False)
			
			xlNumText = xlObjSelection.Characters
			' The text is set before the font is styled, so the formatting covers all of it.
			xlNumText.Text = PicNumText
			
			
			xlNumTextFont = xlNumText.Font
			
			' ã‚¯@@@@@@ƒpƒX‚Å‚Å‚«‚é‚Á‚Û‚¢‚±‚Æ‚ğŒ©‚é -------------------------------------------------------------
			
			With xlNumTextFont
				.Name = tmpFontName
				If tmpFontBold = False Then
					.Bold = MsoTriState.msoFalse
				Else
					.Bold = MsoTriState.msoTrue
				End If
				.Size = tmpFontSize
				
				If tmpFontULine = False Then
					.Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
				Else
					.Underline = Excel.XlUnderlineStyle.xlUnderlineStyleSingle
				End If
				.Color = tmpFontColor
				
			End With
			
			
			' ƒtƒHƒ“ƒgÀ‘Ì‚Ìİ’è ------------------------------------------------------------
			
			Dim xlTextFrame2 As Object
			Dim xlTextRange2 As Object
			Dim xlFont2 As Object
			xlTextFrame2 = Nothing
			' TextFrame2 is reached late-bound; turning off word wrap keeps the number on one
			' line, and setting NameFarEast makes East Asian characters use the same font.
			xlTextFrame2 = xlCircle.TextFrame2
			xlTextRange2 = xlTextFrame2.TextRange
			xlFont2 = xlTextRange2.Font
			xlTextFrame2.WordWrap = Office.MsoTriState.msoFalse
			xlFont2.Name = tmpFontName
			xlFont2.NameFarEast = tmpFontName
			
			
			cPrintAttr.MRComObject(xlFont2, False)
			cPrintAttr.MRComObject(xlTextRange2, False)
			cPrintAttr.MRComObject(xlTextFrame2, False)
			
			' Font2016‚Å‰ü— --------------------------------------------------------------
			
			
			'œ—ª
			xlNumFrame = xlCircle.TextFrame
			With xlNumFrame
				.MarginLeft = 0
				.MarginRight = 0
				.MarginTop = 0
				.MarginBottom = 0
				
				'–i“y‘Î‚Ìˆ×‰¡
				If ExcelVersion >= 14 Then
					.HorizontalOverflow = 0
					.VerticalOverflow = 0
				End If
			End With
			cPrintAttr.MRComObject(xlNumFrame, False)
			With xlObjSelection
				.HorizontalAlignment = Excel.Constants.xlCenter
				.VerticalAlignment = Excel.Constants.xlCenter
				.Orientation = Excel.XlOrientation.xlHorizontal
				.AddIndent = False
				' AutoSize resizes the textbox to fit its text; this branch does not reposition it
				' afterwards.
				.AutoSize = True
			End With
			
			'------------------------Offset
			
			cPrintAttr.MRComObject(xlCircle, False)
			cPrintAttr.MRComObject(xlObjSelection, False)
			cPrintAttr.MRComObject(xlObjTitleDraw2, False)
			' The two named shapes are fetched as one range and grouped so the oval and its number
			' move together, and then every reference is released.
			xlCircle = xlObjTitleDraw.Range(tmpGroupArray)
			xlObjTitleDraw2 = xlCircle.Group()
			cPrintAttr.MRComObject(xlObjSelection, False)
			cPrintAttr.MRComObject(xlCircle, False)
			cPrintAttr.MRComObject(xlObjTitleDraw2, False)
			
			cPrintAttr.MRComObject(xlObjTitleDraw, False)
			
			
		Else
			Dim tmpSelect() As Object = New Object(1) {}
			tmpSelect(0) = xlObjTitleDraw2.Name
			
			cPrintAttr.MRComObject(xlCircle, False)
			cPrintAttr.MRComObject(xlObjSelection, False)
			cPrintAttr.MRComObject(xlObjTitleDraw2, False)
			

			' Font2016‚Å‰ü— --------------------------------------------------------------
			
			If boolExtentExists = True Then
				xlObjTitleDraw2 = xlObjTitleDraw.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, _
																TextCenterX - imgNumSizeMax / 2, TextCenterY - imgNumSizeMax / 2, imgNumSizeMax, imgNumSizeMax)
			Else
				xlObjTitleDraw2 = xlObjTitleDraw.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, _
																TextCenterX - imgNumSizeMax / 2, TextCenterY - imgNumSizeMin / 2, imgNumSizeMax, imgNumSizeMin)
			End If
			xlObjTitleDraw2.Select()
			tmpSelect(1) = xlObjTitleDraw2.Name
			' Šù‘¶••’†
			xlObjSelection = xlApp.Selection
			xlCircle = xlObjSelection.ShapeRange
			
			' À‘Ì‚Ìwiİ’è
			xlCircleFill = xlCircle.Fill
			xlCircleFill.Visible = MsoTriState.msoFalse
			cPrintAttr.MRComObject(xlCircleFill, False)
			' À‘Ì‚Ì Œr ‚ğˆó‚«Ø‚é (‚±‚ê‚µ‚Ü‚·)
			xlCircleLine = xlCircle.Line
			xlCircleLine.Visible = MsoTriState.msoFalse
			

			cPrintAttr.MRComObject(xlCircleLine, False)
			
			xlNumText = xlObjSelection.Characters
			xlNumText.Text = PicNumText
			
			
			xlNumTextFont = xlNumText.Font
			
			' ã‚¯@@@@@@ƒpƒX‚Å‚Å‚«‚é‚Á‚Û‚¢‚±‚Æ‚ğŒ©‚é -------------------------------------------------------------
			
			With xlNumTextFont
				.Name = tmpFontName
				If tmpFontBold = False Then
					' The two strings are the font style names used for regular and bold text.
					.FontStyle = "標準"
				Else
					.FontStyle = "太字"
				End If
				.Size = tmpFontSize
				
				If tmpFontULine = False Then
					.Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
				Else
					.Underline = Excel.XlUnderlineStyle.xlUnderlineStyleSingle
				End If
				.Color = tmpFontColor
				
			End With
			
			'œ—ª
			xlNumFrame = xlCircle.TextFrame
			With xlNumFrame
				.MarginLeft = 0
				.MarginRight = 0
				.MarginTop = 0
				.MarginBottom = 0
				
			End With
			cPrintAttr.MRComObject(xlNumFrame, False)
			With xlObjSelection
				.HorizontalAlignment = Excel.Constants.xlCenter
				.VerticalAlignment = Excel.Constants.xlCenter
				.Orientation = Excel.XlOrientation.xlHorizontal
				.AddIndent = False
				.AutoSize = True
				If boolExtentExists = True Then
					' AutoSize has changed Width and Height, so the box moves by half the
					' difference to stay centred in the planned area. With imgNumSizeMax 20 and an
					' autosized width of 12, Left moves by 4.
					.Left = .Left + (imgNumSizeMax - .Width) / 2
					.Top = .Top + (imgNumSizeMax - .Height) / 2
				Else
					.Left = .Left + (imgNumSizeMax - .Width) / 2
					.Top = .Top + (imgNumSizeMin - .Height) / 2
				End If
				
				
			End With
			
			'------------------------Offset
			
			cPrintAttr.MRComObject(xlCircle, False)
			cPrintAttr.MRComObject(xlObjSelection, False)
			cPrintAttr.MRComObject(xlObjTitleDraw2, False)
			xlCircle = xlObjTitleDraw.Range(tmpSelect)
			xlObjTitleDraw2 = xlCircle.Group()
			cPrintAttr.MRComObject(xlCircle, False)
			cPrintAttr.MRComObject(xlObjTitleDraw2, False)
			
			cPrintAttr.MRComObject(xlObjTitleDraw, False)
			
		End If
		
		' The application reference is released last, after every shape wrapper derived from it.
		cPrintAttr.MRComObject(xlApp, False)
	End Sub
	''' <summary>
	''' IntWk is mapped to its page through GetPicPageNum. The font is looked up on both paths, but
	''' the round-number path reads its own font settings.
	''' </summary>
	Public Sub ExcelRTFTitleSetting(ByVal CellRow As Integer, ByVal CellCol As Integer, ByVal IntWk As Integer, ByVal xlSheet As Excel.Worksheet, ByVal xlBook As Excel.Workbook, ByVal ExcelVersion As Single)
		Dim tmpText As String
		Dim tmpHeaderFontSize As Single
		Dim tmpHeaderFontName As String
		Dim PicPageNum As Integer
		
		PicPageNum = GetPicPageNum(IntWk)
		
		tmpText = cPublicVar.RTFTitleArray(IntWk)
		tmpHeaderFontName = mFontName.GetFontNameArray(cPageAttribute.GetTitleFontName(PicPageNum))
		tmpHeaderFontSize = GetTitleFontSize(PicPageNum)
		
		If IsTitleRoundNumber(IntWk) = True Then
			Call ExcelDrawRoundNumber(CellRow, CellCol, IntWk, xlSheet, xlBook, ExcelVersion)
		Else
			Call ExcelDrawRTF(CellRow, CellCol, tmpText, tmpHeaderFontName, tmpHeaderFontSize, xlSheet)
		End If
		
	End Sub
	Public Sub ExcelRTFCommentSetting(ByVal CellRow As Integer, ByVal CellCol As Integer, ByVal IntWk As Integer, ByVal xlSheet As Excel.Worksheet)
		' A picture index beyond the upper bound of CommentArray draws nothing.
		If IntWk > GetUbound(CommentArray, 0) Then Exit Sub
		Dim tmpText As String
		Dim tmpText2 As String
		Dim tmpHeaderFontSize As Single
		Dim tmpHeaderFontName As String
		Dim PicPageNum As Integer
		
		PicPageNum = GetPicPageNum(IntWk)
		
		tmpText = cPublicVar.RTFCommentArray(IntWk)
		tmpText2 = cPublicVar.CommentArray(IntWk)
		tmpHeaderFontName = mFontName.GetFontNameArray(cPageAttribute.GetCommentFontName(PicPageNum))
		tmpHeaderFontSize = GetCommentFontSize(PicPageNum)
		' Unite mode draws only the rich text; otherwise the plain text, the rich text and the
		' page number all go to the separate-drawing routine.
		If GetExcelSaveCommentType() = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then
			Call ExcelDrawRTF(CellRow, CellCol, tmpText, tmpHeaderFontName, tmpHeaderFontSize, xlSheet)
		Else
			Call ExcelCommentSeparateDrawRTF(CellRow, CellCol, PicPageNum, tmpText2, tmpText, tmpHeaderFontName, tmpHeaderFontSize, xlSheet)
		End If
		
	End Sub
	''' <summary>
	''' Returns LoopCounter unchanged, and strText is not used.
	''' </summary>
	Private Function GetSelectionStart(ByVal strText As String, ByVal LoopCounter As Integer) As Integer
		
		GetSelectionStart = LoopCounter
	End Function
	''' <summary>
	''' Removes CR and LF and reports True only when nothing is left, so a line holding spaces
	''' counts as not empty.
	''' </summary>
	Private Function IsLineTextEmpty(ByVal strText As String) As Boolean
		strText = strText.Replace(vbCr, String.Empty)
		strText = strText.Replace(vbLf, String.Empty)
		If strText = String.Empty Then Return True
		Return False
	End Function
End Module
