' Draws the dimension text of a measure object onto the active Excel worksheet as a text box
' placed beside its arrow. ExcelArrowDrawMeasure looks up the measure and the arrow for one
' picture, and ExcelDrawMeasure routes by measure type to a horizontal drawer, a vertical drawer,
' or one of two diagonal drawers chosen by FlagExcelVersion. Each drawer measures the text with
' GDI on the album form and creates a text box at an estimated rectangle. It then formats the box
' through SetExcelMeasureAttri and moves it using its auto-sized size and the gap from ExcelGetBT.
' Every drawer works through the application's Selection, so each Select call must come directly
' before the Selection is read.
Option Explicit On

Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core


Module cExcelMeasureDraw

	''==========================================================================================================
	''      機能 : Bottom のオフセット値を返す関数
	''    戻り値 : Bottom のオフセット値
	''==========================================================================================================
	Private Function ExcelGetBT( _
			ByVal BackColorIndex As Integer, _
			ByVal MeasureType As mMeasureObject.EnumMeasureType, _
			ByVal FlagExcelVersion As Boolean _
		) As Single

		' EditBT is used when the measure has a background colour and EditBTNoBack when it has
		' none. A type that matches no Case leaves both at 0, so the result is 0.
		Dim EditBT As Single
		Dim EditBTNoBack As Single

		Select Case MeasureType
			Case mMeasureObject.EnumMeasureType.MM_Horz, _
					mMeasureObject.EnumMeasureType.MM_Diagonal
				EditBT = 0.6
				EditBTNoBack = -0.1

			Case mMeasureObject.EnumMeasureType.MM_Vert
				' Only vertical text has a gap pair that depends on FlagExcelVersion; the
				' horizontal and diagonal pair ignores it.
				If ( Not FlagExcelVersion ) Then
					EditBT = 0.5
					EditBTNoBack = -1.3
				Else
					EditBT = 0.8
					EditBTNoBack = -0.3
				End If
		End Select

		' BackColorIndex -1 marks no background. Both values are divided by ExcelRowFactor, the
		' same factor the callers divide the text size by, so the gap and the size share one
		' scale. Example: MM_Vert, FlagExcelVersion False and no background give -1.3 /
		' ExcelRowFactor, a negative gap that pulls the box toward the line.
		If ( BackColorIndex <> -1 ) Then
			Return EditBT / cExcelObjectDraw.ExcelRowFactor
		Else
			Return EditBTNoBack / cExcelObjectDraw.ExcelRowFactor
		End If
	End Function


	''==========================================================================================================
	''      機能 : 寸法を回転した矢印上の寸法を描画します。
	''==========================================================================================================
	Public Sub ExcelArrowDrawMeasure( _
			ByVal Index As Integer, _
			ByVal xlBook As Excel.Workbook, _
			ByVal ColObjectWidth As Single, _
			ByVal RowObjectHeight As Single, _
			ByVal sPicture As SizeF, _
			ByVal X1 As Single, ByVal Y1 As Single, _
			ByVal X2 As Single, ByVal Y2 As Single, _
			ByVal PicNum As Integer, _
			ByVal GroupObjNum As Integer, _
			ByVal ArrowObjNum As Integer, _
			ByVal MeasureObjNum As Integer, _
			ByVal FlagExcelVersion As Boolean _
		)
		Dim ArrowObject As cLine
		' Both collections are keyed by the string of a running number, so each picture owns a
		' block of ObjectNumPerPic slots. With ObjectNumPerPic of 10, PicNum 2 and MeasureObjNum 3
		' give the key "13".
		With cAlbumObjectDraw.m_colMeasure(Index)
			Dim MeasureObject As cMeasure = CType( _
					.Item((((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + MeasureObjNum).ToString), _
					cMeasure _
				)

			ArrowObject = CType( _
					cAlbumObjectDraw.m_colArrow(Index).Item((((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + ArrowObjNum).ToString), _
					cLine _
				)
			' Nothing is drawn when either object is missing, when the measure's draw flag is off,
			' or when the formatted text is empty.
			If (MeasureObject Is Nothing) Then Exit Sub
			If (ArrowObject Is Nothing) Then Exit Sub
			If (MeasureObject.FlagDrawMeasure = False) Then Exit Sub

			Dim tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo
			' GetMeasureInfo supplies the text and FlagStaggered, which every drawer uses to
			' choose the side of the line the text goes on.
			tmpMeasureInfo = mArrowDrawMeasure.GetMeasureInfo(MeasureObject, ArrowObjNum)
			If (tmpMeasureInfo.strMeasure = String.Empty) Then Exit Sub

			ExcelDrawMeasure( _
					Index, xlBook, ColObjectWidth, RowObjectHeight, sPicture, _
					X1, Y1, X2, Y2, GroupObjNum, _
					tmpMeasureInfo, MeasureObject, ArrowObject, FlagExcelVersion _
				)
		End With
	End Sub


	''' <summary>
	''' Dispatches on MeasureObject.Type, and a type other than the three shown draws nothing. Only
	''' the diagonal case picks a drawer by FlagExcelVersion. Those drawers take no flag because
	''' each passes a fixed value on to ExcelGetBT and SetExcelMeasureAttri.
	''' </summary>
	Private Sub ExcelDrawMeasure( _
			ByVal Index As Integer, _
			ByVal xlBook As Excel.Workbook, _
			ByVal ColObjectWidth As Single, _
			ByVal RowObjectHeight As Single, _
			ByVal sPicture As SizeF, _
			ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, _
			ByVal GroupObjNum As Integer, _
			ByVal tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo, _
			ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine, _
			ByVal FlagExcelVersion As Boolean _
		)

		Select Case MeasureObject.Type
			Case mMeasureObject.EnumMeasureType.MM_Horz
				ExcelDrawHorz( _
						Index, xlBook, ColObjectWidth, RowObjectHeight, sPicture, _
						X1, Y1, X2, Y2, GroupObjNum, _
						tmpMeasureInfo, MeasureObject, ArrowObject, FlagExcelVersion _
					)
			Case mMeasureObject.EnumMeasureType.MM_Vert
				ExcelDrawVert( _
						Index, xlBook, ColObjectWidth, RowObjectHeight, sPicture, _
						X1, Y1, X2, Y2, GroupObjNum, _
						tmpMeasureInfo, MeasureObject, ArrowObject, FlagExcelVersion _
					)
			Case mMeasureObject.EnumMeasureType.MM_Diagonal
				If ( Not FlagExcelVersion ) Then
					ExcelDrawDiagonalForBeforeExcel2007( _
							Index, xlBook, ColObjectWidth, RowObjectHeight, sPicture, _
							X1, Y1, X2, Y2, GroupObjNum, _
							tmpMeasureInfo, MeasureObject, ArrowObject _
						)
				Else
					ExcelDrawDiagonalForAfterExcel2007( _
							Index, xlBook, ColObjectWidth, RowObjectHeight, sPicture, _
							X1, Y1, X2, Y2, GroupObjNum, _
							tmpMeasureInfo, MeasureObject, ArrowObject _
						)
				End If
		End Select
	End Sub


	''' <summary>
	''' Centres the text over the horizontal span X1..X2, above Y1 or, when staggered, below it.
	''' </summary>
	Private Sub ExcelDrawHorz( _
			ByVal Index As Integer, _
			ByVal xlBook As Excel.Workbook, _
			ByVal ColObjectWidth As Single, _
			ByVal RowObjectHeight As Single, _
			ByVal sPicture As SizeF, _
			ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, _
			ByVal GroupObjNum As Integer, _
			ByVal tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo, _
			ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine, _
			ByVal FlagExcelVersion As Boolean _
		)

		'' 寸法を描画
		Dim xlApp As Excel.Application = xlBook.Application
		' The box is added to whichever sheet is active in xlBook's application, not to a sheet
		' taken from xlBook itself.
		Dim objSheet As Object = xlApp.ActiveSheet
		Dim objShapes As Excel.Shapes = objSheet.Shapes

		Dim objMeasureText As Object = Nothing
		Dim objSelection As Object = Nothing
		Dim objMeasureRange As Object = Nothing

		Dim tmpArrowObject As cLine = ArrowObject
		Dim MeasureFontName As String = mFontName.GetFontNameArray(tmpArrowObject.RectFontName)
		Dim RectFontSize As Integer = CInt(tmpArrowObject.RectFontSize)
		Dim RectFontColor As Integer = mObjectDraw.retColor(tmpArrowObject.RectFontColorIndex)
		Dim RectFontWeight As Integer
		' 700 and 400 are the GDI bold and normal weights passed to the text measurement.
		If (tmpArrowObject.RectFontBold = True) Then
			RectFontWeight = 700
		Else
			RectFontWeight = 400
		End If
		tmpArrowObject = Nothing

		' The text is measured on a device context of the album form, with the point size turned
		' into pixels first. The DC is released and the Graphics disposed before any Excel call.
		Dim g As Graphics = My.Forms.frmAlbum.CreateGraphics()
		Dim memDC As Integer = CInt(g.GetHdc)
		Dim fontSize As Single = RectFontSize * cPublicVar.CPointToPixelY

		Dim fontWidthHeight As SizeF = mArrowDrawMeasure.GetMeasureTextSize( _
				memDC, tmpMeasureInfo.strMeasure, MeasureFontName, fontSize, RectFontWeight, _
				mArrowDrawMeasure.EnumTargetText.MM_Excel _
			)
		g.ReleaseHdc(CType(memDC, IntPtr))
		g.Dispose()

		' The pixel size is scaled by CPixelToMillX/Y. ExcelSaveObjectPositioning receives this
		' size, with a zero origin, before the division below.
		fontWidthHeight.Width = fontWidthHeight.Width * cPublicVar.CPixelToMillX
		fontWidthHeight.Height = fontWidthHeight.Height * cPublicVar.CPixelToMillY

		cPrintAttr.ExcelSaveObjectPositioning( _
				Index, sPicture, 0, 0, fontWidthHeight.Width, fontWidthHeight.Height, _
				ColObjectWidth, RowObjectHeight, False _
			)

		' After division by ExcelRowFactor the size is on the same scale as X1..Y2 and as the gap
		' from ExcelGetBT.
		fontWidthHeight.Width = fontWidthHeight.Width / cExcelObjectDraw.ExcelRowFactor
		fontWidthHeight.Height = fontWidthHeight.Height / cExcelObjectDraw.ExcelRowFactor

		' The first left edge centres the measured width on the span. X1 10, X2 50 and width 8
		' give 10 + (40 - 8) / 2 = 26, so the box covers 26..34 around 30.
		Dim XP3 As Single = X1 + ((X2 - X1 - fontWidthHeight.Width) / 2.0!)
		Dim EditBT As Single = ExcelGetBT(MeasureObject.BackColorIndex, mMeasureObject.EnumMeasureType.MM_Horz, FlagExcelVersion)

		Dim tmpRectangleF As RectangleF
		' The rectangle is only a first guess, because the box is moved again once Excel has
		' auto-sized it.
		tmpRectangleF = mArrowDrawMeasure.GetMeasureRectangleF( _
				XP3, Y1, MeasureObject, tmpMeasureInfo, fontWidthHeight, EditBT _
			)

		objMeasureText = objShapes.AddTextbox( _
				Office.MsoTextOrientation.msoTextOrientationHorizontal, _
				tmpRectangleF.Left, tmpRectangleF.Top, tmpRectangleF.Width, tmpRectangleF.Height)
		' Select makes the new box the Selection, which exposes Orientation, AddIndent, Characters
		' and AutoSize used here and in SetExcelMeasureAttri.
		objMeasureText.Select()

		objSelection = xlApp.Selection
		' ShapeRangeオブジェクト
		objMeasureRange = objSelection.ShapeRange

		' msoSendBackward moves the box one step back in the sheet's drawing order.
		objMeasureRange.ZOrder(Office.MsoZOrderCmd.msoSendBackward)
		objSelection.Orientation = Excel.XlOrientation.xlHorizontal
		objSelection.AddIndent = False

		' Formatting must come before repositioning, because it sets the text, font and auto-size
		' that decide the Width and Height read next.
		SetExcelMeasureAttri(objMeasureRange, objSelection, tmpMeasureInfo.strMeasure, ArrowObject, FlagExcelVersion)

		' Recentres the box on the span using its real width after auto-size.
		objMeasureText.Left = X1 + ((X2 - X1 - objMeasureText.Width) / 2)
		' Not staggered: the bottom edge sits EditBT above Y1. Staggered: the top edge sits EditBT
		' below Y1. A negative EditBT (no background) moves the box toward the line.
		If (tmpMeasureInfo.FlagStaggered = False) Then
			objMeasureText.Top = Y1 - objMeasureText.Height - EditBT
		Else
			objMeasureText.Top = Y1 + EditBT
		End If

		' Only a positive group number records the box's Excel name under that group.
		If (GroupObjNum > 0) Then
			cExcelObjectDraw.SetMeasureObjectNameCandidateArray( _
					GroupObjNum, CStr(objMeasureText.Name) _
				)
		End If

		' Every COM reference taken above, including xlApp, is handed to MRComObject once the
		' shape is finished.
		cPrintAttr.MRComObject(objMeasureText, False)
		cPrintAttr.MRComObject(objSelection, False)
		cPrintAttr.MRComObject(objMeasureRange, False)
		cPrintAttr.MRComObject(objShapes, False)
		cPrintAttr.MRComObject(objSheet, False)
		cPrintAttr.MRComObject(xlApp, False)
	End Sub


	''' <summary>
	''' Follows the same steps as ExcelDrawHorz, but the text reads upward and is centred on the
	''' vertical span Y1..Y2, to the left of X1 or, when staggered, to the right.
	''' </summary>
	Private Sub ExcelDrawVert( _
			ByVal Index As Integer, _
			ByVal xlBook As Excel.Workbook, _
			ByVal ColObjectWidth As Single, _
			ByVal RowObjectHeight As Single, _
			ByVal sPicture As SizeF, _
			ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, _
			ByVal GroupObjNum As Integer, _
			ByVal tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo, _
			ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine, _
			ByVal FlagExcelVersion As Boolean _
		)

		'' 寸法を描画
		Dim xlApp As Excel.Application = xlBook.Application
		Dim objSheet As Object = xlApp.ActiveSheet
		Dim objShapes As Excel.Shapes = objSheet.Shapes

		Dim objMeasureText As Object = Nothing
		Dim objSelection As Object = Nothing
		Dim objMeasureRange As Object = Nothing

		Dim tmpArrowObject As cLine = ArrowObject
		Dim MeasureFontName As String = mFontName.GetFontNameArray(tmpArrowObject.RectFontName)
		Dim RectFontSize As Integer = CInt(tmpArrowObject.RectFontSize)
		Dim RectFontColor As Integer = mObjectDraw.retColor(tmpArrowObject.RectFontColorIndex)
		Dim RectFontWeight As Integer
		If (tmpArrowObject.RectFontBold = True) Then
			RectFontWeight = 700
		Else
			RectFontWeight = 400
		End If
		tmpArrowObject = Nothing

		Dim g As Graphics = My.Forms.frmAlbum.CreateGraphics()
		Dim memDC As Integer = CInt(g.GetHdc)
		Dim fontSize As Single = RectFontSize * cPublicVar.CPointToPixelY

		Dim fontWidthHeight As SizeF = mArrowDrawMeasure.GetMeasureTextSize( _
				memDC, tmpMeasureInfo.strMeasure, MeasureFontName, fontSize, RectFontWeight, _
				mArrowDrawMeasure.EnumTargetText.MM_Excel _
			)
		g.ReleaseHdc(CType(memDC, IntPtr))
		g.Dispose()

		fontWidthHeight.Width = fontWidthHeight.Width * cPublicVar.CPixelToMillX
		fontWidthHeight.Height = fontWidthHeight.Height * cPublicVar.CPixelToMillY

		cPrintAttr.ExcelSaveObjectPositioning( _
				Index, sPicture, 0, 0, fontWidthHeight.Width, fontWidthHeight.Height, _
				ColObjectWidth, RowObjectHeight, False _
			)

		fontWidthHeight.Width = fontWidthHeight.Width / cExcelObjectDraw.ExcelRowFactor
		fontWidthHeight.Height = fontWidthHeight.Height / cExcelObjectDraw.ExcelRowFactor

		' The measured width is used along Y because the upward text runs vertically. Y1 20, Y2 80
		' and width 10 give 20 + (60 - 10) / 2 = 45.
		Dim YP3 As Single = Y1 + ((Y2 - Y1 - fontWidthHeight.Width) / 2.0!)
		Dim EditBT As Single = ExcelGetBT(MeasureObject.BackColorIndex, mMeasureObject.EnumMeasureType.MM_Vert, FlagExcelVersion)

		Dim tmpRectangleF As RectangleF
		tmpRectangleF = mArrowDrawMeasure.GetMeasureRectangleF( _
				X1, YP3, MeasureObject, tmpMeasureInfo, fontWidthHeight, EditBT _
			)

		objMeasureText = objShapes.AddTextbox( _
				Office.MsoTextOrientation.msoTextOrientationHorizontal, _
				tmpRectangleF.Left, tmpRectangleF.Top, tmpRectangleF.Width, tmpRectangleF.Height)
		objMeasureText.Select()

		objSelection = xlApp.Selection
		' ShapeRangeオブジェクト
		objMeasureRange = objSelection.ShapeRange

		objMeasureRange.ZOrder(Office.MsoZOrderCmd.msoSendBackward)
		' xlUpward turns the text so it reads bottom to top inside the box.
		objSelection.Orientation = Excel.XlOrientation.xlUpward
		objSelection.AddIndent = False

		SetExcelMeasureAttri(objMeasureRange, objSelection, tmpMeasureInfo.strMeasure, ArrowObject, FlagExcelVersion)

		' Not staggered: the right edge sits EditBT left of X1. Staggered: the left edge sits
		' EditBT right of X1.
		If (tmpMeasureInfo.FlagStaggered = False) Then
			objMeasureText.Left = X1 - objMeasureText.Width - EditBT
		Else
			objMeasureText.Left = X1 + EditBT
		End If

		' Vertical centring uses the real height after auto-size.
		objMeasureText.Top = Y1 + ((Y2 - Y1 - objMeasureText.Height) / 2)

		If (GroupObjNum > 0) Then
			cExcelObjectDraw.SetMeasureObjectNameCandidateArray( _
					GroupObjNum, CStr(objMeasureText.Name) _
				)
		End If

		cPrintAttr.MRComObject(objMeasureText, False)
		cPrintAttr.MRComObject(objSelection, False)
		cPrintAttr.MRComObject(objMeasureRange, False)
		cPrintAttr.MRComObject(objShapes, False)
		cPrintAttr.MRComObject(objSheet, False)
		cPrintAttr.MRComObject(xlApp, False)
	End Sub


	''' <summary>
	''' Draws diagonal text by building a horizontal text box, copying it, pasting it back as a
	''' picture, and then rotating and placing that picture. The text box itself is deleted.
	''' </summary>
	Private Sub ExcelDrawDiagonalForBeforeExcel2007( _
			ByVal Index As Integer, _
			ByVal xlBook As Excel.Workbook, _
			ByVal ColObjectWidth As Single, _
			ByVal RowObjectHeight As Single, _
			ByVal sPicture As SizeF, _
			ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, _
			ByVal GroupObjNum As Integer, _
			ByVal tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo, _
			ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine _
		)

		Dim xlApp As Excel.Application = xlBook.Application
		Dim objSheet As Object = xlApp.ActiveSheet
		Dim objShapes As Excel.Shapes = objSheet.Shapes

		Dim objMeasureText As Excel.Shape = Nothing
		Dim objSelection As Object = Nothing
		Dim objMeasureRange As Excel.ShapeRange = Nothing
		Dim objRange As Excel.Range = Nothing

		Dim MeasureWidth As Single
		Dim MeasureHeight As Single

		' angle is in radians and RotateAngle is whole degrees, with 360 added when it is
		' negative. For example, -0.785 rad gives CInt(-44.98) = -45, which becomes 315.
		Dim angle As Single = MeasureObject.Angle
		Dim RotateAngle As Integer = CInt(angle * 180.0! / Math.PI)
		If (RotateAngle < 0) Then
			RotateAngle = RotateAngle + 360
		End If

		Dim tmpArrowObject As cLine = ArrowObject
		Dim MeasureFontName As String = mFontName.GetFontNameArray(tmpArrowObject.RectFontName)
		Dim RectFontSize As Integer = CInt(tmpArrowObject.RectFontSize)
		Dim RectFontColor As Integer = mObjectDraw.retColor(tmpArrowObject.RectFontColorIndex)
		Dim RectFontWeight As Integer
		If (tmpArrowObject.RectFontBold = True) Then
			RectFontWeight = 700
		Else
			RectFontWeight = 400
		End If
		tmpArrowObject = Nothing

		Dim g As Graphics = My.Forms.frmAlbum.CreateGraphics()
		Dim memDC As Integer = CInt(g.GetHdc)
		Dim fontSize As Single = RectFontSize * cPublicVar.CPointToPixelY

		Dim fontWidthHeight As SizeF = mArrowDrawMeasure.GetMeasureTextSize( _
				memDC, tmpMeasureInfo.strMeasure, MeasureFontName, fontSize, RectFontWeight, _
				mArrowDrawMeasure.EnumTargetText.MM_Excel _
			)
		g.ReleaseHdc(CType(memDC, IntPtr))
		g.Dispose()

		fontWidthHeight.Width = fontWidthHeight.Width * cPublicVar.CPixelToMillX
		fontWidthHeight.Height = fontWidthHeight.Height * cPublicVar.CPixelToMillY

		cPrintAttr.ExcelSaveObjectPositioning( _
				Index, sPicture, 0, 0, fontWidthHeight.Width, fontWidthHeight.Height, _
				ColObjectWidth, RowObjectHeight, False _
			)

		fontWidthHeight.Width = fontWidthHeight.Width / cExcelObjectDraw.ExcelRowFactor
		fontWidthHeight.Height = fontWidthHeight.Height / cExcelObjectDraw.ExcelRowFactor


		' The diagonal is laid flat: its length becomes a horizontal run from (X1, Y1) to (XP2,
		' YP2), and the text is first laid out against that flat line.
		MeasureWidth = CSng(Math.Sqrt(((X1 - X2) * (X1 - X2)) + ((Y1 - Y2) * (Y1 - Y2))))

		Dim XP2 As Single = X1 + MeasureWidth
		Dim YP2 As Single = Y1


		Dim XP3 As Single = X1 + ((XP2 - X1 - fontWidthHeight.Width) / 2.0!)
		' For MM_Diagonal the flag makes no difference inside ExcelGetBT.
		Dim EditBT As Single = ExcelGetBT(MeasureObject.BackColorIndex, mMeasureObject.EnumMeasureType.MM_Diagonal, FlagExcelVersion:=False)

		Dim tmpRectangleF As RectangleF
		tmpRectangleF = mArrowDrawMeasure.GetMeasureRectangleF( _
				XP3, Y1, MeasureObject, tmpMeasureInfo, fontWidthHeight, EditBT _
			)


		objMeasureText = objShapes.AddTextbox( _
				Office.MsoTextOrientation.msoTextOrientationHorizontal, _
				tmpRectangleF.Left, tmpRectangleF.Top, tmpRectangleF.Width, tmpRectangleF.Height)
		objMeasureText.Select()

		objSelection = xlApp.Selection
		' ShapeRangeオブジェクト
		objMeasureRange = objSelection.ShapeRange

		objMeasureRange.ZOrder(Office.MsoZOrderCmd.msoSendBackward)
		objSelection.Orientation = Excel.XlOrientation.xlHorizontal
		objSelection.AddIndent = False

		SetExcelMeasureAttri(objMeasureRange, objSelection, tmpMeasureInfo.strMeasure, ArrowObject, False)


		' Copy puts the formatted box on the clipboard and Delete removes it, so from here on only
		' the pasted picture exists. The text-box references are handed to MRComObject before
		' their variables are reused.
		objSelection.Copy()
		objSelection.Delete()

		cPrintAttr.MRComObject(objMeasureText, False)
		cPrintAttr.MRComObject(objSelection, False)
		cPrintAttr.MRComObject(objMeasureRange, False)

		objRange = Nothing
		' Selecting A1 gives PasteSpecial a target. The picture is moved to its final place later,
		' so where it is pasted does not matter.
		objRange = objSheet.Range("A1")
		objRange.Select()

		' The format string names the picture format to paste. Afterwards the pasted picture is
		' the Selection, and its ShapeRange is what gets rotated, measured, moved and named.
		objSheet.PasteSpecial( _
				Format:="図 (拡張メタファイル)", link:=False, DisplayAsIcon:=False)
		objSelection = xlApp.Selection
		' ShapeRangeオブジェクト
		objMeasureRange = objSelection.ShapeRange
		objMeasureRange.ZOrder(Office.MsoZOrderCmd.msoSendBackward)
		cPrintAttr.MRComObject(objRange, False)

		' Width and Height are read before rotation, so they give the picture's unrotated frame.
		MeasureWidth = objMeasureRange.Width
		MeasureHeight = objMeasureRange.Height

		objMeasureRange.IncrementRotation(RotateAngle)

		' Unrotated top-left of the picture against the flat line, chosen as in the horizontal
		' case: centred along the line, and above it or, when staggered, below it by EditBT.
		XP3 = X1 + ((XP2 - X1 - MeasureWidth) / 2.0!)
		Dim YP3 As Single
		If (tmpMeasureInfo.FlagStaggered = False) Then
			YP3 = Y1 - MeasureHeight - EditBT
		Else
			YP3 = Y1 + EditBT
		End If
		Dim TCheck As Double = XP3 - X1
		Dim U As Double = YP3 - Y1
		Dim RX As Single
		Dim RY As Single

		' RotateXY receives the corner's offset from (X1, Y1) and angle, and returns the turned
		' offset in RX/RY.
		mArrowObject.RotateXY(TCheck, U, angle, RX, RY)
		XP3 = RX + X1
		YP3 = RY + Y1

		' The picture's centre in the flat frame: the midpoint of the line, offset by half the
		' height plus EditBT.
		Dim CheckWidth As Single = X1 + ((XP2 - X1) / 2.0!)
		Dim CheckHeight As Single

		If (tmpMeasureInfo.FlagStaggered = False) Then
			CheckHeight = Y1 - MeasureHeight / 2.0! - EditBT
		Else
			CheckHeight = Y1 + MeasureHeight / 2.0! + EditBT
		End If

		Dim TCheck1 As Double = CheckWidth - X1
		Dim U1 As Double = CheckHeight - Y1

		mArrowObject.RotateXY(TCheck1, U1, angle, RX, RY)
		CheckWidth = RX + X1
		CheckHeight = RY + Y1

		' The corner's offset from the turned centre is turned back by -angle. If RotateXY is a
		' rotation, the two turns cancel and leave the flat offset of corner minus centre. The
		' result is the unrotated frame shifted so its centre sits on the rotated centre. Excel
		' rotates a shape about its centre and keeps Left and Top for the unrotated frame, so this
		' places the rotated picture beside the diagonal.
		TCheck = XP3 - CheckWidth
		U = YP3 - CheckHeight

		mArrowObject.RotateXY(TCheck, U, -angle, RX, RY)

		XP3 = RX + CheckWidth
		YP3 = RY + CheckHeight

		objMeasureRange.Left = XP3
		objMeasureRange.Top = YP3

		' The name recorded is the picture's, because the text box no longer exists.
		If (GroupObjNum > 0) Then
			cExcelObjectDraw.SetMeasureObjectNameCandidateArray( _
					GroupObjNum, CStr(objMeasureRange.Name) _
				)
		End If

		cPrintAttr.MRComObject(objMeasureRange, False)
		cPrintAttr.MRComObject(objSelection, False)
		cPrintAttr.MRComObject(objShapes, False)
		cPrintAttr.MRComObject(objSheet, False)
		cPrintAttr.MRComObject(xlApp, False)
	End Sub


	''' <summary>
	''' Uses the same layout as the pre-2007 drawer, but rotates the formatted text box itself, with
	''' no clipboard round trip.
	''' </summary>
	Private Sub ExcelDrawDiagonalForAfterExcel2007( _
			ByVal Index As Integer, _
			ByVal xlBook As Excel.Workbook, _
			ByVal ColObjectWidth As Single, _
			ByVal RowObjectHeight As Single, _
			ByVal sPicture As SizeF, _
			ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, _
			ByVal GroupObjNum As Integer, _
			ByVal tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo, _
			ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine _
		)

		Dim xlApp As Excel.Application = xlBook.Application
		Dim objSheet As Object = xlApp.ActiveSheet
		Dim objShapes As Excel.Shapes = objSheet.Shapes

		Dim objTextBox As Object = Nothing
		Dim objSelection As Object = Nothing
		Dim objTextBoxRange As Object = Nothing

		Dim MeasureWidth As Single										'寸法の幅
		Dim MeasureHeight As Single										'寸法の高さ

		Dim angle As Single = MeasureObject.Angle
		Dim RotateAngle As Integer = CInt(angle * 180.0! / Math.PI)
		If (RotateAngle < 0) Then
			RotateAngle = RotateAngle + 360
		End If

		Dim tmpArrowObject As cLine = ArrowObject
		Dim MeasureFontName As String = mFontName.GetFontNameArray(tmpArrowObject.RectFontName)
		Dim RectFontSize As Integer = CInt(tmpArrowObject.RectFontSize)
		Dim RectFontColor As Integer = mObjectDraw.retColor(tmpArrowObject.RectFontColorIndex)
		Dim RectFontWeight As Integer
		If (tmpArrowObject.RectFontBold = True) Then
			RectFontWeight = 700
		Else
			RectFontWeight = 400
		End If
		tmpArrowObject = Nothing

		Dim g As Graphics = My.Forms.frmAlbum.CreateGraphics()
		Dim memDC As Integer = CInt(g.GetHdc)
		Dim fontSize As Single = RectFontSize * cPublicVar.CPointToPixelY

		Dim fontWidthHeight As SizeF = mArrowDrawMeasure.GetMeasureTextSize( _
				memDC, tmpMeasureInfo.strMeasure, MeasureFontName, fontSize, RectFontWeight, _
				mArrowDrawMeasure.EnumTargetText.MM_Excel _
			)
		g.ReleaseHdc(CType(memDC, IntPtr))
		g.Dispose()

		fontWidthHeight.Width = fontWidthHeight.Width * cPublicVar.CPixelToMillX
		fontWidthHeight.Height = fontWidthHeight.Height * cPublicVar.CPixelToMillY

		cPrintAttr.ExcelSaveObjectPositioning( _
				Index, sPicture, 0, 0, fontWidthHeight.Width, fontWidthHeight.Height, _
				ColObjectWidth, RowObjectHeight, False _
			)

		fontWidthHeight.Width = fontWidthHeight.Width / cExcelObjectDraw.ExcelRowFactor
		fontWidthHeight.Height = fontWidthHeight.Height / cExcelObjectDraw.ExcelRowFactor

		MeasureWidth = CSng(Math.Sqrt(((X1 - X2) * (X1 - X2)) + ((Y1 - Y2) * (Y1 - Y2))))

		Dim XP2 As Single = X1 + MeasureWidth
		Dim YP2 As Single = Y1

		Dim XP3 As Single = X1 + ((XP2 - X1 - fontWidthHeight.Width) / 2.0!)
		Dim EditBT As Single = ExcelGetBT(MeasureObject.BackColorIndex, mMeasureObject.EnumMeasureType.MM_Diagonal, FlagExcelVersion:=True)

		Dim tmpRectangleF As RectangleF
		tmpRectangleF = mArrowDrawMeasure.GetMeasureRectangleF( _
				XP3, Y1, MeasureObject, tmpMeasureInfo, fontWidthHeight, EditBT _
			)


		objTextBox = objShapes.AddTextbox( _
				Office.MsoTextOrientation.msoTextOrientationHorizontal, _
				tmpRectangleF.Left, tmpRectangleF.Top, tmpRectangleF.Width, tmpRectangleF.Height)
		objTextBox.Select()

		objSelection = xlApp.Selection
		objTextBoxRange = objSelection.ShapeRange
		objTextBoxRange.ZOrder(Office.MsoZOrderCmd.msoSendBackward)

		objSelection.Orientation = Excel.XlOrientation.xlHorizontal
		objSelection.AddIndent = False

		SetExcelMeasureAttri(objTextBoxRange, objSelection, tmpMeasureInfo.strMeasure, ArrowObject, FlagExcelVersion:=True)

		' The size is read after SetExcelMeasureAttri has auto-sized the box and before rotation,
		' so it is the unrotated frame.
		MeasureWidth = CType(objTextBoxRange.Width, Single)
		MeasureHeight = CType(objTextBoxRange.Height, Single)

		objTextBoxRange.IncrementRotation(RotateAngle)

		' From here the placement math matches ExcelDrawDiagonalForBeforeExcel2007. The corner and
		' the centre are turned about (X1, Y1), then the corner is re-expressed around the turned
		' centre.
		XP3 = X1 + ((XP2 - X1 - MeasureWidth) / 2.0!)
		Dim YP3 As Single
		If (tmpMeasureInfo.FlagStaggered = False) Then
			YP3 = Y1 - MeasureHeight - EditBT
		Else
			YP3 = Y1 + EditBT
		End If
		Dim TCheck As Double = XP3 - X1
		Dim U As Double = YP3 - Y1
		Dim RX As Single
		Dim RY As Single

		mArrowObject.RotateXY(TCheck, U, angle, RX, RY)
		XP3 = RX + X1
		YP3 = RY + Y1

		Dim CheckWidth As Single = X1 + ((XP2 - X1) / 2.0!)
		Dim CheckHeight As Single
		If (tmpMeasureInfo.FlagStaggered = False) Then
			CheckHeight = Y1 - MeasureHeight / 2.0! - EditBT
		Else
			CheckHeight = Y1 + MeasureHeight / 2.0! + EditBT
		End If

		Dim TCheck1 As Double = CheckWidth - X1
		Dim U1 As Double = CheckHeight - Y1

		mArrowObject.RotateXY(TCheck1, U1, angle, RX, RY)
		CheckWidth = RX + X1
		CheckHeight = RY + Y1

		TCheck = XP3 - CheckWidth
		U = YP3 - CheckHeight

		mArrowObject.RotateXY(TCheck, U, -angle, RX, RY)
		XP3 = RX + CheckWidth
		YP3 = RY + CheckHeight

		objTextBoxRange.Left = XP3
		objTextBoxRange.Top = YP3

		' Only a positive group number records the rotated box's name.
		If (GroupObjNum > 0) Then
			cExcelObjectDraw.SetMeasureObjectNameCandidateArray( _
					GroupObjNum, CStr(objTextBoxRange.Name) _
				)
		End If

		cPrintAttr.MRComObject(objTextBox, False)
		cPrintAttr.MRComObject(objSelection, False)
		cPrintAttr.MRComObject(objTextBoxRange, False)
		cPrintAttr.MRComObject(objShapes, False)
		cPrintAttr.MRComObject(objSheet, False)
		cPrintAttr.MRComObject(xlApp, False)
	End Sub


	''' <summary>
	''' Applies fill, border, text, font, margins and auto-size to a new box, using the arrow's font
	''' and colour settings. Callers read the box size only after this returns.
	''' </summary>
	Private Sub SetExcelMeasureAttri( _
			ByVal xlShapeRange As Object, _
			ByVal xlSelection As Object, _
			ByVal strMeasure As String, _
			ByVal ArrowObject As cLine, _
			ByVal FlagExcelVersion As Boolean _
		)

		Dim objFont As Object = Nothing
		Dim objText As Object = Nothing

		Dim objXlFill As Object = Nothing
		Dim objXlForeColor As Object = Nothing
		Dim objXlLine As Object = Nothing

		Dim objTextFrame As Object = Nothing
		Dim objTextFrame2 As Object = Nothing

		With xlShapeRange
			' BackColorIndex -1 means no background, so fill and border are hidden. Any other
			' index gives a solid fill and a 1 pt solid border in that same colour.
			If (ArrowObject.BackColorIndex <> -1) Then
				objXlFill = .Fill
				objXlFill.Solid()
				objXlForeColor = objXlFill.ForeColor
				objXlForeColor.RGB = mObjectDraw.retColor(ArrowObject.BackColorIndex)
				objXlFill.Transparency = 0
				' The fill's ForeColor reference is handed to MRComObject before the variable is
				' reused for the line colour.
				cPrintAttr.MRComObject(objXlForeColor, False)

				objXlLine = .Line
				objXlLine.Style = Office.MsoLineStyle.msoLineSingle
				objXlLine.Weight = 1
				objXlForeColor = objXlLine.ForeColor

				objXlForeColor.RGB = mObjectDraw.retColor(ArrowObject.BackColorIndex)
				objXlLine.DashStyle = Office.MsoLineDashStyle.msoLineSolid
				objXlLine.Transparency = 0
			Else
				objXlFill = .Fill
				objXlFill.Visible = Office.MsoTriState.msoFalse

				objXlLine = .Line
				objXlLine.Transparency = 1
				objXlLine.Visible = Office.MsoTriState.msoFalse
			End If
			cPrintAttr.MRComObject(objXlFill, False)
			cPrintAttr.MRComObject(objXlForeColor, False)
			cPrintAttr.MRComObject(objXlLine, False)
		End With

		' The text goes in through the Selection's Characters, so the box must still be selected
		' when this runs.
		objText = xlSelection.Characters
		objText.Text = strMeasure

		' フォント設定
		objFont = objText.Font
		With objFont
			.Name = mFontName.GetFontNameArray(ArrowObject.RectFontName)
			' Without the flag the style is set by its localized style name; with it, through the
			' Bold tri-state.
			If (FlagExcelVersion = False) Then
				If (ArrowObject.RectFontBold = False) Then
					.FontStyle = "標準"
				Else
					.FontStyle = "太字"
				End If
			Else
				If (ArrowObject.RectFontBold = False) Then
					.Bold = Office.MsoTriState.msoFalse
				Else
					.Bold = Office.MsoTriState.msoTrue
				End If
			End If
			' RectFontSize is passed as stored here, while the GDI measurement used the CInt of
			' it.
			.Size = ArrowObject.RectFontSize
			.Color = mObjectDraw.retColor(ArrowObject.RectFontColorIndex)
		End With

		' 文字設定
		xlSelection.HorizontalAlignment = Excel.Constants.xlCenter
		xlSelection.VerticalAlignment = Excel.Constants.xlCenter

		With xlShapeRange
			objTextFrame = .TextFrame
			' Margins are 1 * CMillToPointX on the left and right and none on the top and bottom,
			' so auto-size fits the text closely in height.
			objTextFrame.MarginLeft = 1 * cPublicVar.CMillToPointX
			objTextFrame.MarginRight = 1 * cPublicVar.CMillToPointX
			objTextFrame.MarginTop = 0.0
			objTextFrame.MarginBottom = 0.0
			' The value 0 is written to both overflow properties only when m_FlagOverExcel2010 is
			' set.
			If (cExcelObjectDraw.m_FlagOverExcel2010 = True) Then
				objTextFrame.HorizontalOverflow = 0
				objTextFrame.VerticalOverflow = 0
			End If
			cPrintAttr.MRComObject(objTextFrame, False)
		End With

		' Auto-size is set last, after the text and font, so the box fits the final text. Without
		' the flag the Selection's AutoSize is used. With it, TextFrame2 turns off word wrap and
		' sets AutoSize 1 (shape to fit text), which keeps the text on one line.
		If (FlagExcelVersion = False) Then
			xlSelection.AutoSize = True
		Else
			objTextFrame2 = Nothing
			objTextFrame2 = xlShapeRange.TextFrame2
			objTextFrame2.WordWrap = Office.MsoTriState.msoFalse
			objTextFrame2.AutoSize = CShort(1)
			cPrintAttr.MRComObject(objTextFrame2, False)
		End If

		cPrintAttr.MRComObject(objFont, False)
		cPrintAttr.MRComObject(objText, False)
	End Sub

End Module
