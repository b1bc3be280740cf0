' Lays out one 袋とじ page on the XlsReport1 sheet of the preview form and, for a page with a single
' half, clears cells of the other halves. Layout1DrawingFor袋とじExcel97 walks each half-page (rSub
' across, cSub down), drawing header, the picture grid with titles and comments, and footer, while
' moving a cell cursor (ScoreStartRow, ScoreStartCol) by fixed steps per picture.
' Layout1CellAttributeResetFor袋とじExcel97 replays the same cursor walk column by column and clears
' header, footer, picture and text cells in halves where rSub or cSub is 1; here it is called only
' when tmTate and tmYoko are both 0. Both read page settings from cPageAttribute, the column
' offsets PicColTC and mColS1 from SetColPicColTCFor袋とじ, and the half bounds ColS, ColE, RowH and
' rowF from cPrintFolderEx, so the step sizes in the two routines must stay matched.
Partial Module cPrintFolderExExcel97
	
	''' <summary>
	''' Loops rSub from 0 to tmYoko and cSub from 0 to tmTate; each pair is one half-page whose
	''' pictures are numbered from PicTotalKosu + (rSub + cSub) * PicRowNum + 1.
	''' </summary>
	Private Sub Layout1DrawingFor袋とじExcel97(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal tmTate As Integer, ByVal tmYoko As Integer, ByVal SheetNo As Integer, ByVal PageNum As Integer, ByVal TCW As Single, ByVal CmH As Single, ByVal TmH As Single, ByVal HFW As Single, ByVal PreTotalPageNum As Integer, ByVal tmpTotalPageNum As Integer, ByVal tmpTotalSheetNum As Integer, ByVal PreTotalRow As Integer)
		'-----------------------------------------------------------------------------------------------------------------------
		'・概要      : レイアウト１での描画
		'・返り値    : なし
		'・機能      : 写真を配置する
		'・備考      : None
		'・起動時引数: Index As Integer          : ページインデックス
		'              CP As cPrinterSetting.vbReportOutPut            : プリンタ用紙サイズ
		'              tmTate As Integer         : 印刷する写真の縦の段数
		'              tmYoko As Integer         : 印刷する写真の横の段数
		'・終了時引数: なし
		'・備考      : なし
		'-----------------------------------------------------------------------------------------------------------------------
		Dim cSub As Integer, rSub As Integer, CopyPicColEnd As Integer
		Dim PicW As Single, PicX As Single, PicY As Single, PicH As Single, TotalCol As Integer, TotalRow As Integer
		Dim strImage As String
		Dim CopyPicRowS As Integer, tmpCol As Integer, tmpRows As Integer
		Dim FlagHeader As Boolean, FlagComment As Boolean, FlagTitle As Boolean, FlagFooter As Boolean, FlagKeisen As Boolean
		Dim TateNum As Integer, YokoNum As Integer, PicTotalKosu As Integer, FlagTY As Integer
		Dim PicRowNum As Integer, PicMargin As Integer
		'-----
		Dim tmpPicRowNum As Integer
		Dim sTop1 As Single, sLeft1 As Single
		Dim PicColTC(1) As Integer, mColS1(1) As Integer, i_Tate As Integer, i_Yoko As Integer, PageLine As Integer
		Dim ScoreStartRow As Integer, ScoreStartCol As Integer, StartRow As Integer, StartCol As Integer
		'-----
		Call cPrintPreviewEx.GetExcelVar(Index, SheetNo, tmpRows, TotalCol, TotalRow, sTop1, sLeft1)
		Call cPrintAttr.ExCopyPicScaling(cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH, CP)
		If cPageAttribute.GetPicStyle1(PageNum) <> 0 Then
			PicMargin = cPrintAttr.PicMarginSetting(CP, cPrintPreviewEx.emPicW)
		Else
			'2005/04/09 Exceleの場合でも写真の余白設定で行う様に修正
			If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then PicMargin = 100 Else PicMargin = 100
		End If
		FlagHeader = cPageAttribute.GetFlagHeader(PageNum)
		FlagTitle = cPageAttribute.GetFlagTitle(PageNum)
		FlagComment = cPageAttribute.GetFlagComment(PageNum)
		FlagFooter = cPageAttribute.GetFlagFooter(PageNum)
		TateNum = cPageAttribute.GetTateNum(PageNum)
		YokoNum = cPageAttribute.GetYokoNum(PageNum)
		FlagKeisen = cPageAttribute.GetKeisenShow(PageNum)
		FlagTY = cPageAttribute.GetFlagTY(PageNum)
		' The count read for PageNum - 1 is the base of every PageLine, so PicArray, TitleArray
		' and comments are read by a 1-based number continuing from earlier pages.
		PicTotalKosu = cPageAttribute.GetTotalKosu(PageNum - 1)
		PicRowNum = TateNum * YokoNum '１画面の写真中数
		Call mSetPicTCPos.SetColPicColTCFor袋とじ(PageNum, PicColTC, mColS1) '登録写真段の左端設定(yokoがいくつでも縦ページ間該当列数は不変)
		' Cursor start cell: Excel save with page roll starts at column 1, row 1 when FlagTY is 0,
		' else column 0, row 2; any other output starts at column 0, row 1. The reset routine
		' receives these same values.
		If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True Then
			If FlagTY = 0 Then 'Tate_1 : 縦優先  Yoko_0 : 横優先
				StartCol = 1 : StartRow = 1
			Else
				StartCol = 0 : StartRow = 2
			End If
		Else
			StartCol = 0 : StartRow = 1
		End If
		With cPrinterSetting.PrintPreviewForm.XlsReport1
			' The page number shown is PageNum offset by PreTotalPageNum.
			Call VBReportPageNumShowFor袋とじExcel97(cPrinterSetting.PrintPreviewForm.XlsReport1, CP, PageNum + PreTotalPageNum, cPageAttribute.GetFlagTY(PageNum), tmpTotalPageNum, TotalCol, TotalRow)
			' The loops below only add to this cursor, and reset it at column, grid and half-page
			' boundaries.
			ScoreStartRow = StartRow
			ScoreStartCol = StartCol
			For rSub = 0 To tmYoko
				For cSub = 0 To tmTate
					'ヘッダー描画
					If FlagHeader = True Then
						' The header index is PageNum + rSub + cSub, so the half at rSub 1, cSub 1
						' reads PageNum + 2.
						If cPublicVar.HeaderArray(PageNum + rSub + cSub) <> String.Empty Then Call cPrintPreviewExExcel97.DrawHeaderRTFTextExcel97(cPrintFolderEx.ColS(rSub), cPrintFolderEx.RowH(cSub), PageNum + rSub + cSub, HFW, CP)
						Call cPrintAttr.DrawHeaderLogo(CP, PageNum, cPrintFolderEx.ColS(rSub), cPrintFolderEx.RowH(cSub), HFW, cPageAttribute.GetHeadH(PageNum), False, Index, tmpTotalSheetNum, PreTotalRow)
						' A header takes two rows; with no header a nonzero sTop1 still takes one.
						' A nonzero sLeft1 adds one column either way.
						ScoreStartRow = ScoreStartRow + 2
						If sLeft1 <> 0 Then ScoreStartCol = ScoreStartCol + 1
					Else
						If sTop1 <> 0 Then ScoreStartRow = ScoreStartRow + 1
						If sLeft1 <> 0 Then ScoreStartCol = ScoreStartCol + 1
					End If
					tmpPicRowNum = ScoreStartRow : tmpCol = ScoreStartCol
					' FlagTYArray selects column order: each column of TateNum pictures is filled
					' top to bottom before moving right, the same order the reset routine replays.
					If cPublicVar.FlagTYArray Then
						'=============================================================================================
						For i_Tate = 0 To YokoNum - 1
							For i_Yoko = 0 To TateNum - 1
								ScoreStartCol = tmpCol
								' e.g. TateNum 2, YokoNum 3 (PicRowNum 6), PicTotalKosu 10, rSub
								' 0, cSub 1, i_Tate 1, i_Yoko 0 gives 1*2 + 0 + 1 + 6 + 10 = 19.
								PageLine = i_Tate * TateNum + i_Yoko + 1 + (rSub + cSub) * PicRowNum + PicTotalKosu
								strImage = cPublicVar.PicArray(PageLine)
								If strImage <> String.Empty Then
									' The picture is recorded for Excel save at row PreTotalRow +
									' ScoreStartRow; an empty entry gets DrawYohakuExcel97 on the
									' picture cell instead.
									Call cPrintAttr.SetExcelSavePicInfo(Index, PageLine, tmpTotalSheetNum, PreTotalRow + ScoreStartRow, ScoreStartCol + PicColTC(rSub), cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH)
								Else
									Call cPrintAttr.DrawYohakuExcel97(ScoreStartCol + PicColTC(rSub), ScoreStartRow, PageNum, PageLine)
								End If
								' Computes PicX, PicY, PicW and PicH in millimetres and sets
								' ExCopyPicTag, which the next line checks, so these two calls
								' must stay in this order.
								Call cPrintPreviewEx.ExCopyPicTagDraw(PicX, PicY, PicW, PicH, cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH, PageLine, CP)
								' Draws the tag image inside the picture cell, turning millimetres
								' into twips with CMillToTwipX and CMillToTwipY.
								If cPrintPreviewEx.ExCopyPicTag Is Nothing = False Then .Pos(ScoreStartCol + PicColTC(rSub), ScoreStartRow, ScoreStartCol + PicColTC(rSub), ScoreStartRow).Canvas.Draw(cPrintPreviewEx.ExCopyPicTag, CInt(PicX * cPublicVar.CMillToTwipX), CInt(PicY * cPublicVar.CMillToTwipY), CInt(PicW * cPublicVar.CMillToTwipX), CInt(PicH * cPublicVar.CMillToTwipY), True)
								CopyPicColEnd = ScoreStartCol + PicColTC(rSub) : CopyPicRowS = ScoreStartRow
								If FlagTitle Then
									' Title and comment sit two columns right of the picture cell,
									' at ScoreStartCol + mColS1(rSub).
									ScoreStartCol = ScoreStartCol + 2
									If cPublicVar.TitleArray(PageLine) <> String.Empty Then Call cPrintPreviewExExcel97.DrawTitleRTFTextExcel97(ScoreStartCol + mColS1(rSub), ScoreStartRow, PageLine, PageNum, TCW, TmH, CP)
									If FlagComment Then
										' The comment starts two rows below the title.
										ScoreStartRow = ScoreStartRow + 2
										If cAlbum1.IsCommentEmpty(PageLine) = False Then
											Call cPrintPreviewExExcel97.DrawCommentRTFTextExcel97(ScoreStartCol + mColS1(rSub), ScoreStartRow, cPrintPreviewEx.emtmpRows(Index)(SheetNo), PageLine, PageNum, FlagKeisen, TCW, CmH, CP)
										ElseIf FlagKeisen = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then 'Excel保存は罫線を描画しない
											Call cPrintAttr.DrawLineExcel97(PageNum, PageLine, ScoreStartCol + mColS1(rSub), ScoreStartRow, CmH, TCW)
										End If
										' The comment frame is drawn whether the comment is empty
										' or not.
										Call cPrintAttr.DrawCommentOuterLineExcel97(CP, PageNum, PageLine, ScoreStartCol + mColS1(rSub), ScoreStartRow, TCW, CmH, cPrintPreviewEx.emtmpRows(Index)(SheetNo))
										' Rows per picture: tmpRows + 4 with title and
										' comment, + 3 with title only, + 2 otherwise. With
										' tmpRows 5 that is 9, 8 or 7.
										ScoreStartRow = ScoreStartRow + tmpRows + 2
									Else
										ScoreStartRow = ScoreStartRow + tmpRows + 3
									End If
								ElseIf FlagComment Then
									ScoreStartCol = ScoreStartCol + 2
									If cAlbum1.IsCommentEmpty(PageLine) = False Then
										Call cPrintPreviewExExcel97.DrawCommentRTFTextExcel97(ScoreStartCol + mColS1(rSub), ScoreStartRow, cPrintPreviewEx.emtmpRows(Index)(SheetNo), PageLine, PageNum, FlagKeisen, TCW, CmH, CP)
									ElseIf FlagKeisen = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then 'Excel保存は罫線を描画しない
										Call cPrintAttr.DrawLineExcel97(PageNum, PageLine, ScoreStartCol + mColS1(rSub), ScoreStartRow, CmH, TCW)
									End If
									Call cPrintAttr.DrawCommentOuterLineExcel97(CP, PageNum, PageLine, ScoreStartCol + mColS1(rSub), ScoreStartRow, TCW, CmH, cPrintPreviewEx.emtmpRows(Index)(SheetNo))
									ScoreStartRow = ScoreStartRow + tmpRows + 2
								Else
									ScoreStartRow = ScoreStartRow + tmpRows + 2
								End If
							Next
							' The next column starts two past the last one: tmpCol grows by 4 when
							' a title or comment moved ScoreStartCol by 2, else by 2, and rows go
							' back to the grid top.
							tmpCol = ScoreStartCol + 2 : ScoreStartRow = tmpPicRowNum
						Next
						'=================================================================================================================
					Else
						'=================================================================================================================
						For i_Tate = 0 To TateNum - 1
							For i_Yoko = 0 To YokoNum - 1
								' Same numbering with the roles swapped: YokoNum 3, i_Tate 1,
								' i_Yoko 2, PicRowNum 6, PicTotalKosu 0, rSub and cSub 0 gives 3 +
								' 2 + 1 = 6.
								PageLine = i_Tate * YokoNum + i_Yoko + 1 + (rSub + cSub) * PicRowNum + PicTotalKosu
								strImage = cPublicVar.PicArray(PageLine)
								If strImage <> String.Empty Then
									Call cPrintAttr.SetExcelSavePicInfo(Index, PageLine, tmpTotalSheetNum, PreTotalRow + ScoreStartRow, ScoreStartCol + PicColTC(rSub), cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH)
								Else
									Call cPrintAttr.DrawYohakuExcel97(ScoreStartCol + PicColTC(rSub), ScoreStartRow, PageNum, PageLine)
								End If
								Call cPrintPreviewEx.ExCopyPicTagDraw(PicX, PicY, PicW, PicH, cPrintPreviewEx.emPicW, cPrintPreviewEx.emPicH, PageLine, CP)
								If cPrintPreviewEx.ExCopyPicTag Is Nothing = False Then .Pos(ScoreStartCol + PicColTC(rSub), ScoreStartRow, ScoreStartCol + PicColTC(rSub), ScoreStartRow).Canvas.Draw(cPrintPreviewEx.ExCopyPicTag, CInt(PicX * cPublicVar.CMillToTwipX), CInt(PicY * cPublicVar.CMillToTwipY), CInt(PicW * cPublicVar.CMillToTwipX), CInt(PicH * cPublicVar.CMillToTwipY), True)
								CopyPicColEnd = ScoreStartCol + PicColTC(rSub) : CopyPicRowS = ScoreStartRow
								If FlagTitle Then
									ScoreStartCol = ScoreStartCol + 2
									If cPublicVar.TitleArray(PageLine) <> String.Empty Then Call cPrintPreviewExExcel97.DrawTitleRTFTextExcel97(ScoreStartCol + mColS1(rSub), ScoreStartRow, PageLine, PageNum, TCW, TmH, CP)
									If FlagComment Then
										ScoreStartRow = ScoreStartRow + 2
										If cAlbum1.IsCommentEmpty(PageLine) = False Then
											Call cPrintPreviewExExcel97.DrawCommentRTFTextExcel97(ScoreStartCol + mColS1(rSub), ScoreStartRow, cPrintPreviewEx.emtmpRows(Index)(SheetNo), PageLine, PageNum, FlagKeisen, TCW, CmH, CP)
										ElseIf FlagKeisen = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
											Call cPrintAttr.DrawLineExcel97(PageNum, PageLine, ScoreStartCol + mColS1(rSub), ScoreStartRow, CmH, TCW)
										End If
										Call cPrintAttr.DrawCommentOuterLineExcel97(CP, PageNum, PageLine, ScoreStartCol + mColS1(rSub), ScoreStartRow, TCW, CmH, cPrintPreviewEx.emtmpRows(Index)(SheetNo))
										' Takes back the two comment rows so the next picture in
										' this grid row starts on the same row; the tmpRows + 4
										' step after the row covers them.
										ScoreStartRow = ScoreStartRow - 2
										ScoreStartCol = ScoreStartCol + 2
									Else
										ScoreStartCol = ScoreStartCol + 2
									End If
								Else
									If FlagComment Then
										ScoreStartCol = ScoreStartCol + 2
										If cAlbum1.IsCommentEmpty(PageLine) = False Then
											Call cPrintPreviewExExcel97.DrawCommentRTFTextExcel97(ScoreStartCol + mColS1(rSub), ScoreStartRow, cPrintPreviewEx.emtmpRows(Index)(SheetNo), PageLine, PageNum, FlagKeisen, TCW, CmH, CP)
										ElseIf FlagKeisen = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
											Call cPrintAttr.DrawLineExcel97(PageNum, PageLine, ScoreStartCol + mColS1(rSub), ScoreStartRow, CmH, TCW)
										End If
										Call cPrintAttr.DrawCommentOuterLineExcel97(CP, PageNum, PageLine, ScoreStartCol + mColS1(rSub), ScoreStartRow, TCW, CmH, cPrintPreviewEx.emtmpRows(Index)(SheetNo))
									End If
									' Every picture moves four columns when a title or comment is
									' shown (two to reach the text, two past it) and two
									' otherwise, as in the reset routine.
									ScoreStartCol = ScoreStartCol + 2
								End If
							Next
							' Back to the grid's first column before stepping down one grid row.
							ScoreStartCol = tmpCol
							If FlagTitle Then
								If FlagComment Then
									ScoreStartRow = ScoreStartRow + tmpRows + 4
								Else
									ScoreStartRow = ScoreStartRow + tmpRows + 3
								End If
							Else
								ScoreStartRow = ScoreStartRow + tmpRows + 2
							End If
						Next
					End If
					' The footer uses the same PageNum + rSub + cSub index as the header, at row
					' rowF(cSub).
					If FlagFooter = True Then
						'############### フッダー表示 ##############################
						If cPublicVar.FooterArray(PageNum + rSub + cSub) <> String.Empty Then Call cPrintPreviewExExcel97.DrawFooterRTFTextExcel97(cPrintFolderEx.ColS(rSub), cPrintFolderEx.rowF(cSub), PageNum + rSub + cSub, HFW, CP)
						Call cPrintAttr.DrawFooterLogo(CP, PageNum, cPrintFolderEx.ColS(rSub), cPrintFolderEx.rowF(cSub), HFW, cPageAttribute.GetFootH(PageNum), False, Index, tmpTotalSheetNum, PreTotalRow)
					End If
					' After the upper half of a two-high page the cursor goes to StartCol and
					' below the upper footer row: rowF(0) 40 gives row 45, or 43 for Excel save
					' with page roll. Otherwise rows return to StartRow.
					If cSub = 0 And tmTate = 1 Then
						ScoreStartCol = StartCol
						ScoreStartRow = cPrintFolderEx.rowF(cSub)
						If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
							ScoreStartRow = ScoreStartRow + 5
						Else
							ScoreStartRow = ScoreStartRow + 3
						End If
					Else
						ScoreStartRow = StartRow
					End If
				Next
				' After the left half, the cursor jumps past ColE(0), with one more column when
				' sLeft1 is nonzero. It then adds 3 when printing, or 1 when saving to Excel with
				' page roll.
				If rSub = 0 And tmYoko = 1 Then
					' e.g. ColE(0) 20 with nonzero sLeft1 gives 21, then 24, or 22 for Excel save
					' with page roll.
					If sLeft1 <> 0 Then ScoreStartCol = cPrintFolderEx.ColE(rSub) + 1 Else ScoreStartCol = cPrintFolderEx.ColE(rSub)
					If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then ScoreStartCol = ScoreStartCol + 3 Else ScoreStartCol = ScoreStartCol + 1
				End If
			Next
		End With
		' Only a page with a single half gets the clearing pass, which takes its own half counts
		' from cPrintFolderEx.mTate and mYoko.
		If tmTate = 0 And tmYoko = 0 Then
			Call Layout1CellAttributeResetFor袋とじExcel97(Index, CP, SheetNo, PageNum, StartRow, StartCol)
		End If
	End Sub

	
	
	
	''' <summary>
	''' Replays the drawing cursor walk but clears cells instead of drawing, always in column order
	''' whatever FlagTYArray holds.
	''' </summary>
	Private Sub Layout1CellAttributeResetFor袋とじExcel97(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal SheetNo As Integer, ByVal PageNum As Integer, ByVal StartCellRow As Integer, ByVal StartCellCol As Integer)
		'-----------------------------------------------------------------------------------------------------------------------
		'・概要      : レイアウト１でのセル設定のクリア
		'・返り値    : なし
		'・機能      : レイアウト１でのセル設定のクリア(Floatには設定されないため)
		'・備考      : None
		'・起動時引数: Index As Integer          : ページインデックス
		'・終了時引数: なし
		'・備考      : なし
		'-----------------------------------------------------------------------------------------------------------------------
		Dim cSub As Integer, rSub As Integer, CopyPicColEnd As Integer, CopyPicRowS As Integer
		Dim ScoreStartCol As Integer, ScoreStartRow As Integer, PicColTC(1) As Integer, mColS1(1) As Integer
		Dim sLeft1 As Single, sTop1 As Single
		Dim CopyPicRowLastTC As Integer, tmpRows As Integer
		Dim FlagHeader As Boolean, FlagComment As Boolean, FlagTitle As Boolean, FlagFooter As Boolean
		Dim TateNum As Integer, YokoNum As Integer
		FlagHeader = cPageAttribute.GetFlagHeader(PageNum)
		FlagTitle = cPageAttribute.GetFlagTitle(PageNum)
		FlagComment = cPageAttribute.GetFlagComment(PageNum)
		FlagFooter = cPageAttribute.GetFlagFooter(PageNum)
		TateNum = cPageAttribute.GetTateNum(PageNum)
		YokoNum = cPageAttribute.GetYokoNum(PageNum)
		' Fills tmpRows, sTop1 and sLeft1 for this sheet; tmpRows sizes every cleared span.
		Call cPrintPreviewEx.GetExcelVar(Index, SheetNo, tmpRows, sTop1, sLeft1)
		'================================================
		Call mSetPicTCPos.SetColPicColTCFor袋とじ(PageNum, PicColTC, mColS1)
		With cPrinterSetting.PrintPreviewForm.XlsReport1
			For rSub = 0 To cPrintFolderEx.mTate
				For cSub = 0 To cPrintFolderEx.mYoko
					' Header and footer rows are cleared from ColS to ColE in every half except
					' rSub 0, cSub 0.
					If rSub = 1 Or cSub = 1 Then
						If FlagHeader = True Then .Pos(cPrintFolderEx.ColS(cSub), cPrintFolderEx.RowH(rSub), cPrintFolderEx.ColE(cSub), cPrintFolderEx.RowH(rSub)).Clear()
						If FlagFooter = True Then .Pos(cPrintFolderEx.ColS(cSub), cPrintFolderEx.rowF(rSub), cPrintFolderEx.ColE(cSub), cPrintFolderEx.rowF(rSub)).Clear()
					End If
				Next
			Next
			' Starts from the same start cell the drawing pass used.
			ScoreStartRow = StartCellRow
			ScoreStartCol = StartCellCol
			For rSub = 0 To cPrintFolderEx.mYoko
				For cSub = 0 To cPrintFolderEx.mTate
					If FlagHeader = True Then
						If sLeft1 = 0 Then
							' The cursor here runs two columns ahead of the drawing one (+2 or +3
							' against +0 or +1), so picture cells are reached at PicColTC(rSub) -
							' 2 while text cells at mColS1(rSub) match the drawing's title column.
							ScoreStartRow = ScoreStartRow + 2 : ScoreStartCol = ScoreStartCol + 2
						Else
							ScoreStartRow = ScoreStartRow + 2 : ScoreStartCol = ScoreStartCol + 3
						End If
					Else
						' The row stays unchanged when sTop1 is 0, as in the drawing walk.
						If sTop1 = 0 Then ScoreStartRow = ScoreStartRow Else ScoreStartRow = ScoreStartRow + 1
						If sLeft1 = 0 Then ScoreStartCol = ScoreStartCol + 2 Else ScoreStartCol = ScoreStartCol + 3
					End If
					' Grid top row, restored after each column.
					CopyPicRowS = ScoreStartRow
					For CopyPicRowLastTC = 0 To YokoNum - 1
						For CopyPicColEnd = 0 To TateNum - 1
							If FlagTitle Then
								If rSub = 1 Or cSub = 1 Then
									.Pos(ScoreStartCol + mColS1(rSub), ScoreStartRow, ScoreStartCol + mColS1(rSub), ScoreStartRow).Clear()
								End If
								If FlagComment Then
									ScoreStartRow = ScoreStartRow + 2
									If rSub = 1 Or cSub = 1 Then
										' Clears the picture column from the title row, two above,
										' down to tmpRows below the comment start, then the
										' comment column over the same depth.
										.Pos(ScoreStartCol + PicColTC(rSub) - 2, ScoreStartRow - 2, ScoreStartCol + PicColTC(rSub) - 2, ScoreStartRow + tmpRows).Clear()
										.Pos(ScoreStartCol + mColS1(rSub), ScoreStartRow, ScoreStartCol + mColS1(rSub), ScoreStartRow + tmpRows).Clear()
									End If
									ScoreStartRow = ScoreStartRow + tmpRows + 2
								Else
									If rSub = 1 Or cSub = 1 Then
										' With a title and no comment, the cleared span is one row
										' taller, to match the tmpRows + 3 row step.
										.Pos(ScoreStartCol + PicColTC(rSub) - 2, ScoreStartRow, ScoreStartCol + PicColTC(rSub) - 2, ScoreStartRow + tmpRows + 1).Clear()
									End If
									ScoreStartRow = ScoreStartRow + tmpRows + 3
								End If
							ElseIf FlagComment Then
								If rSub = 1 Or cSub = 1 Then
									.Pos(ScoreStartCol + PicColTC(rSub) - 2, ScoreStartRow, ScoreStartCol + PicColTC(rSub) - 2, ScoreStartRow + tmpRows).Clear()
									.Pos(ScoreStartCol + mColS1(rSub), ScoreStartRow, ScoreStartCol + mColS1(rSub), ScoreStartRow + tmpRows).Clear()
								End If
								ScoreStartRow = ScoreStartRow + tmpRows + 2
							Else
								If rSub = 1 Or cSub = 1 Then
									.Pos(ScoreStartCol + PicColTC(rSub) - 2, ScoreStartRow, ScoreStartCol + PicColTC(rSub) - 2, ScoreStartRow + tmpRows).Clear()
								End If
								ScoreStartRow = ScoreStartRow + tmpRows + 2
							End If
						Next
						' Column step matches the drawing pass: four with a title or comment, two
						' without.
						If FlagTitle Or FlagComment Then ScoreStartCol = ScoreStartCol + 4 Else ScoreStartCol = ScoreStartCol + 2
						ScoreStartRow = CopyPicRowS
					Next
					' Mirrors the drawing pass: below the upper footer row for the lower half,
					' else back to the start row.
					If cSub = 0 And cPrintFolderEx.mTate = 1 Then
						ScoreStartCol = StartCellCol
						ScoreStartRow = cPrintFolderEx.rowF(cSub)
						If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
							ScoreStartRow = ScoreStartRow + 5
						Else
							ScoreStartRow = ScoreStartRow + 3
						End If
					Else
						ScoreStartRow = StartCellRow
					End If
				Next
				' Mirrors the drawing pass's jump past ColE(0) into the right half.
				If rSub = 0 And cPrintFolderEx.mYoko = 1 Then
					If sLeft1 <> 0 Then ScoreStartCol = cPrintFolderEx.ColE(rSub) + 1 Else ScoreStartCol = cPrintFolderEx.ColE(rSub)
					If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then ScoreStartCol = ScoreStartCol + 3 Else ScoreStartCol = ScoreStartCol + 1
				End If
			Next
		End With
	End Sub
	
End Module
