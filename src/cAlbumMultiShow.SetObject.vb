' Caches each album tab's page layouts, styles and per-row drawing-object counts, and swaps one
' tab's objects into the shared drawing state. SetObject rebuilds the two-layer hashtables in
' cAlbumObjectDraw and the count arrays in cAlbumObjectArray from the tempAlbum arrays and
' collections for one tab index, so those must already be filled for that tab. The page helpers
' resolve a page number to its PageInfo entry. They then index tempAlbumStyles by that page's
' layout style, picture sheet number, paper flag and the album index, to read a logo flag or the
' vertical-by-horizontal slot count. Page totals and picture-to-page lookups add up those slot
' counts, and pages past the stored range fall back to the last stored page or to cPageAttribute.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Module cAlbumMultiShow
	'カスタムタブコントロールインデックス番号
	Public m_AlbumTabIndex As Integer
	
	
	''' <summary>
	''' Page count stored per album index; tempAlbumGetPicPageNum walks pages 1 up to this value
	''' before it switches to counting extra pages.
	''' </summary>
	Public tempAlbumTotalpageNum() As Integer
	
	''' <summary>
	''' Per album index, the page entries from 0 to the upper bound. The page helpers treat 1 upward
	''' as page numbers, while tempAlbumGetDefaultFlagTY reads entry 0.
	''' </summary>
	Public tempAlbumPageInfo()() As cPublicVar.PageInfo
	''' <summary>
	''' Indexed by tab index, then layer (0 or 1), then row, each holds how many objects of that
	''' kind the row has. SetObject copies these counts and uses them to know how many keys to fetch
	''' per row; the arrays below have the same shape for the other object kinds.
	''' </summary>
	Public tempAlbumYokoTextBoxArray()()() As Integer
	Public tempAlbumTateTextBoxArray()()() As Integer
	Public tempAlbumArrowArray()()() As Integer
	Public tempAlbumEllipseArray()()() As Integer
	Public tempAlbumRectArray()()() As Integer
	Public tempAlbumLineArray()()() As Integer
	Public tempAlbumBracketsArray()()() As Integer
	Public tempAlbumCurlyBraceArray()()() As Integer
	Public tempAlbumLeftBracketArray()()() As Integer
	Public tempAlbumClipPicArray()()() As Integer
	Public tempAlbumLineBalloonArray()()() As Integer
	Public tempAlbumPolygonArray()()() As Integer
	Public tempAlbumPoleArray()()() As Integer
	Public tempAlbumGroupArray()()() As Integer
	Public tempAlbumMeasureArray()()() As Integer
	Public tempAlbumLeadArray()()() As Integer
	Public tempAlbumAddLineArray()()() As Integer
	''' <summary>
	''' Indexed as (layout style, picture sheet number, paper flag, album index), the order every
	''' lookup in this module uses with the fields of a PageInfo entry.
	''' </summary>
	Public tempAlbumStyles(,,,) As cPublicVar.StyleInfo
	
	
	'mobj_AlubmTab.selectedIndexが示す参照オブジェクトを変更する
	'変更するAlbumTabIndexを引数に与える
	Public Sub SetObject(ByVal tmpTabIndex As Integer)
		Dim i As Short
		Dim iRow As Integer
		Dim YokoLineNum As Integer
		Dim obj As Object
		Dim TateLineNum As Integer
		'エラー発生時、次へ
		On Error Resume Next
		'コレクションの初期化
		For i = 0 To 1
            ' Layers 0 and 1 each get every hashtable emptied, released and replaced with a new
            ' one, so no object from the previously shown tab remains. Under On Error Resume Next,
            ' a Clear on a table that is still Nothing raises, is skipped, and the New assignment
            ' below still runs.
            cAlbumObjectDraw.m_colYokoTextBox(i).Clear()
            cAlbumObjectDraw.m_colTateTextBox(i).Clear()
            cAlbumObjectDraw.m_colArrow(i).Clear()
            cAlbumObjectDraw.m_colEllipse(i).Clear()
            cAlbumObjectDraw.m_colRect(i).Clear()
            cAlbumObjectDraw.m_colLine(i).Clear()
            cAlbumObjectDraw.m_colBrackets(i).Clear()
            cAlbumObjectDraw.m_colCurlyBrace(i).Clear()
            cAlbumObjectDraw.m_colLeftBracket(i).Clear()
            cAlbumObjectDraw.m_colClipPic(i).Clear()
            cAlbumObjectDraw.m_colLineBalloon(i).Clear()
            cAlbumObjectDraw.m_colPolygon(i).Clear()
            cAlbumObjectDraw.m_colPole(i).Clear()
            cAlbumObjectDraw.m_colGroup(i).Clear()
            cAlbumObjectDraw.m_colMeasure(i).Clear()
            cAlbumObjectDraw.m_colLead(i).Clear()
            cAlbumObjectDraw.m_colAddLine(i).Clear()

            cAlbumObjectDraw.m_colYokoTextBox(i) = Nothing
            cAlbumObjectDraw.m_colTateTextBox(i) = Nothing
            cAlbumObjectDraw.m_colArrow(i) = Nothing
            cAlbumObjectDraw.m_colEllipse(i) = Nothing
            cAlbumObjectDraw.m_colRect(i) = Nothing
            cAlbumObjectDraw.m_colLine(i) = Nothing
            cAlbumObjectDraw.m_colBrackets(i) = Nothing
            cAlbumObjectDraw.m_colCurlyBrace(i) = Nothing
            cAlbumObjectDraw.m_colLeftBracket(i) = Nothing
            cAlbumObjectDraw.m_colClipPic(i) = Nothing
            cAlbumObjectDraw.m_colLineBalloon(i) = Nothing
            cAlbumObjectDraw.m_colPolygon(i) = Nothing
            cAlbumObjectDraw.m_colPole(i) = Nothing
            cAlbumObjectDraw.m_colGroup(i) = Nothing
            cAlbumObjectDraw.m_colMeasure(i) = Nothing
            cAlbumObjectDraw.m_colLead(i) = Nothing
            cAlbumObjectDraw.m_colAddLine(i) = Nothing

            cAlbumObjectDraw.m_colYokoTextBox(i) = New Hashtable
            cAlbumObjectDraw.m_colTateTextBox(i) = New Hashtable
            cAlbumObjectDraw.m_colArrow(i) = New Hashtable
            cAlbumObjectDraw.m_colEllipse(i) = New Hashtable
            cAlbumObjectDraw.m_colRect(i) = New Hashtable
            cAlbumObjectDraw.m_colLine(i) = New Hashtable
            cAlbumObjectDraw.m_colBrackets(i) = New Hashtable
            cAlbumObjectDraw.m_colCurlyBrace(i) = New Hashtable
            cAlbumObjectDraw.m_colLeftBracket(i) = New Hashtable
            cAlbumObjectDraw.m_colClipPic(i) = New Hashtable
            cAlbumObjectDraw.m_colLineBalloon(i) = New Hashtable
            cAlbumObjectDraw.m_colPolygon(i) = New Hashtable
            cAlbumObjectDraw.m_colPole(i) = New Hashtable
            cAlbumObjectDraw.m_colGroup(i) = New Hashtable
            cAlbumObjectDraw.m_colMeasure(i) = New Hashtable
            cAlbumObjectDraw.m_colLead(i) = New Hashtable
            cAlbumObjectDraw.m_colAddLine(i) = New Hashtable
		Next 
		
		' The row count for every object kind and both layers comes from the upper bound of layer
		' 0 of this tab's horizontal text box counts. For example, an array dimensioned 0 to 4
		' gives rows 1 to 4, since row 0 is never read below.
		TateLineNum = cDrawPicture.GetUbound(tempAlbumYokoTextBoxArray(tmpTabIndex)(0), 0)
		
		'レイヤ―ごとのループ(レイヤ―１と２）
		ReDim cAlbumObjectArray.YokoTextBoxArray(1, TateLineNum)
		' These ReDims, like the one above, size each count array to two layers by TateLineNum + 1
		' rows without Preserve, so the previous tab's counts are discarded and row 0 stays 0.
		ReDim cAlbumObjectArray.TateTextBoxArray(1, TateLineNum)
		ReDim cAlbumObjectArray.ArrowArray(1, TateLineNum)
		ReDim cAlbumObjectArray.EllipseArray(1, TateLineNum)
		ReDim cAlbumObjectArray.RectArray(1, TateLineNum)
		ReDim cAlbumObjectArray.LineArray(1, TateLineNum)
		ReDim cAlbumObjectArray.BracketsArray(1, TateLineNum)
		ReDim cAlbumObjectArray.CurlyBraceArray(1, TateLineNum)
		ReDim cAlbumObjectArray.LeftBracketArray(1, TateLineNum)
		ReDim cAlbumObjectArray.ClipPicArray(1, TateLineNum)
		ReDim cAlbumObjectArray.LineBalloonArray(1, TateLineNum)
		ReDim cAlbumObjectArray.PolygonArray(1, TateLineNum)
		ReDim cAlbumObjectArray.PoleArray(1, TateLineNum)
		ReDim cAlbumObjectArray.GroupArray(1, TateLineNum)
		ReDim cAlbumObjectArray.MeasureArray(1, TateLineNum)
		ReDim cAlbumObjectArray.LeadArray(1, TateLineNum)
        ReDim cAlbumObjectArray.AddLineArray(1, TateLineNum)
		
		For i = 0 To 1
			'行ごとのループ
			For iRow = 1 To TateLineNum 
				' The stored count for this layer and row bounds the column loop; a count of 0
				' skips the loop and adds nothing of this kind for the row.
				YokoLineNum = tempAlbumYokoTextBoxArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.YokoTextBoxArray(i, iRow) = YokoLineNum
				'列ごとのループ
				Dim iCol As Integer
				For iCol = 0 To YokoLineNum - 1
					' Keys are 1-based with ObjectNumPerPic slots per row: key = (row - 1) *
					' ObjectNumPerPic + column + 1. With 10 slots per row, row 3 column 0 is "21"
					' and column 2 is "23". The draw table gets the same key as the source
					' collection, so an object keeps its key in both.
					obj = tempAlbumcolYokoTextBox(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					' Hashtable.Add raises when the key is already present; the error handler
					' skips that add and the earlier entry stays.
					cAlbumObjectDraw.m_colYokoTextBox(i).Add((CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1)), obj)
					' obj is cleared after each add. If the next lookup fails and is skipped by On
					' Error Resume Next, Nothing is then added under that key instead of the
					' previous object.
					obj = Nothing
					
				Next iCol
				
				' The remaining kinds repeat the same count-then-copy steps for this row, each
				' into its own layer table. Because no two kinds share a table, the order of the
				' kinds does not change the result.
				YokoLineNum = tempAlbumLineBalloonArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.LineBalloonArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolLineBalloon(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colLineBalloon(i).Add((CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1)), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumTateTextBoxArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.TateTextBoxArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolTateTextBox(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colTateTextBox(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumArrowArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.ArrowArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolArrow(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colArrow(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumEllipseArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.EllipseArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolEllipse(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colEllipse(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumRectArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.RectArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolRect(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colRect(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumLineArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.LineArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolLine(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colLine(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumBracketsArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.BracketsArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolBrackets(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colBrackets(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumCurlyBraceArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.CurlyBraceArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolCurlyBrace(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colCurlyBrace(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumLeftBracketArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.LeftBracketArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolLeftBracket(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colLeftBracket(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumClipPicArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.ClipPicArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolClipPic(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colClipPic(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumPolygonArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.PolygonArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolPolygon(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colPolygon(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumPoleArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.PoleArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolPole(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colPole(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumGroupArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.GroupArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolGroup(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colGroup(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumMeasureArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.MeasureArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolMeasure(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colMeasure(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
				
				YokoLineNum = tempAlbumLeadArray(tmpTabIndex)(i)(iRow)
				cAlbumObjectArray.LeadArray(i, iRow) = YokoLineNum
				For iCol = 0 To YokoLineNum - 1
					obj = tempAlbumcolLead(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
					cAlbumObjectDraw.m_colLead(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
					obj = Nothing
				Next iCol
                ' Added lines follow the same steps, keyed with the same row and column formula.
                YokoLineNum = tempAlbumAddLineArray(tmpTabIndex)(i)(iRow)
                cAlbumObjectArray.AddLineArray(i, iRow) = YokoLineNum
                For iCol = 0 To YokoLineNum - 1
                    obj = tempAlbumcolAddLine(tmpTabIndex)(i)(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1))
                    cAlbumObjectDraw.m_colAddLine(i).Add(CStr((iRow - 1) * cAlbumObjectArray.ObjectNumPerPic + iCol + 1), obj)
                    obj = Nothing
                Next iCol
            Next iRow
		Next i
	End Sub
	
	'アルバムグループのプレビュー表示開始　ページ名が白紙の処理
    Public Function IsAlbumGroupBlank(ByVal tmpTabIndex As Integer) As Boolean
        Dim i As Integer
        Dim selectedIndex As Integer
        Dim globalIndex As Integer
        Dim PageNum As Integer
        ' The requested tab and the current tab m_AlbumTabIndex are compared by the values
        ' GetAlbumIndex returns for them, not by their raw tab numbers.
        selectedIndex = GetAlbumIndex(tmpTabIndex)
        globalIndex = GetAlbumIndex(m_AlbumTabIndex)
        PageNum = GetAlbumTotalpageNum(tmpTabIndex)
        ' For an album other than the current one, the page count comes from GetAlbumTotalpageNum.
        ' For the current album, the live cPublicVar.m_TotalpageNum replaces the value fetched
        ' just above.
        If selectedIndex <> globalIndex Then
            PageNum = GetAlbumTotalpageNum(tmpTabIndex)
        Else
            PageNum = cPublicVar.m_TotalpageNum
        End If
        ' The group is blank only if every page from 1 to PageNum passes IsAlbumPageBlank. The
        ' first non-blank page ends the search, and a PageNum of 0 or less returns True without
        ' checking any page.
        For i = 1 To PageNum
            If Not IsAlbumPageBlank(tmpTabIndex, i) Then
                IsAlbumGroupBlank = False
                Exit Function
            End If
        Next i
        IsAlbumGroupBlank = True
    End Function
	
	'------------------------------------------------------ V13
	
	Private Function tempAlbumGetOnCaseOfInvalidPageNum(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        ' The PageNum argument is not used: any out-of-range page maps to the last stored page,
        ' the upper bound of this album's page array. With entries 0 to 5, page 9 becomes 5.
        tempAlbumGetOnCaseOfInvalidPageNum = cDrawPicture.GetUbound(tempAlbumPageInfo(Index), 0)
	End Function

	'ヘッダーロゴの表示設定フラグを返す　V13
    Public Function tempGetHeaderLogoFlagShow(ByVal Index As Integer, ByVal PageNum As Integer) As Boolean
        ' Page 0 is read as page 1, and a page past the last stored one is moved back to it. This
        ' way page 0 or a page beyond the stored range still resolves to a stored page's style.
        If PageNum = 0 Then PageNum = 1
        If cDrawPicture.GetUbound(tempAlbumPageInfo(Index), 0) < PageNum Then
            PageNum = tempAlbumGetOnCaseOfInvalidPageNum(Index, PageNum)
        End If

        ' The page's layout style, picture sheet number and paper flag, together with the album
        ' index, select the StyleInfo whose header logo setting is returned.
        tempGetHeaderLogoFlagShow = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, _
                                              tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, _
                                              tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, _
                                              Index).tmHeaderLogoinfo.FlagShow
    End Function

	'フッターロゴの表示設定フラグを返す　V13
	Public Function tempGetFooterLogoFlagShow(ByVal Index As Integer, ByVal PageNum As Integer) As Boolean
		' Same page resolution as the header flag: 0 becomes 1, and pages beyond the stored range
		' fall back to the last stored one; only the footer logo setting is read instead.
		If PageNum = 0 Then PageNum = 1
        If cDrawPicture.GetUbound(tempAlbumPageInfo(Index), 0) < PageNum Then
            PageNum = tempAlbumGetOnCaseOfInvalidPageNum(Index, PageNum)
        End If
        tempGetFooterLogoFlagShow = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, _
                                              tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, _
                                              tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, _
                                              Index).tmFooterLogoinfo.FlagShow
    End Function

    ''' <summary>
    ''' Returns the number of picture slots on one page, the style's vertical count times its
    ''' horizontal count (2 by 3 gives 6). It first applies the same page-0 and out-of-range
    ''' remapping as the logo flag functions.
    ''' </summary>
    Public Function tempAlbumGetKosu(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        If PageNum = 0 Then PageNum = 1
        If cDrawPicture.GetUbound(tempAlbumPageInfo(Index), 0) < PageNum Then
            PageNum = tempAlbumGetOnCaseOfInvalidPageNum(Index, PageNum)
        End If
        tempAlbumGetKosu = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, _
                                              tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, _
                                              tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, _
                                              Index).tmTatenum * _
                                            tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, _
                                              tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, _
                                              tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, _
                                              Index).tmYokonum
    End Function

    ' 指定ページまでの合計枚数を返す V13
    Public Function tempAlbumGetTotalKosu(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        Dim KosuISP, i, PageMax As Integer
        ' A page count of 0 or less sums no pages.
        If PageNum <= 0 Then
            tempAlbumGetTotalKosu = 0
        Else
            ' Pages up to PageMax use their own style's slot count, and later pages take theirs
            ' from cPageAttribute.GetAddKosu. With pages 1 and 2 stored at 4 slots each, PageNum 3
            ' returns 4 + 4 + GetAddKosu(3).
            PageMax = cDrawPicture.GetUbound(tempAlbumPageInfo(Index), 0)
            tempAlbumGetTotalKosu = 0
            For i = 1 To PageNum
                If i <= PageMax Then
                    KosuISP = tempAlbumStyles(tempAlbumPageInfo(Index)(i).tmLayoutStyle, _
                                              tempAlbumPageInfo(Index)(i).tmSelectedPicSheetNum, _
                                              tempAlbumPageInfo(Index)(i).tmFlagSelectedPaper, Index).tmTatenum * _
                              tempAlbumStyles(tempAlbumPageInfo(Index)(i).tmLayoutStyle, _
                                              tempAlbumPageInfo(Index)(i).tmSelectedPicSheetNum, _
                                              tempAlbumPageInfo(Index)(i).tmFlagSelectedPaper, Index).tmYokonum
                Else
                    'tempAlbumPageInfoに無い場合、0を返したらクラッシュする
                    KosuISP = cPageAttribute.GetAddKosu(i)
                End If
                ' The running sum accumulates directly in the function's return value.
                tempAlbumGetTotalKosu = tempAlbumGetTotalKosu + KosuISP
            Next
        End If
    End Function

    ' 指定の写真番号を表示するのに必要なページ数を返す V13
    Public Function tempAlbumGetPicPageNum(ByVal Index As Integer, ByVal tmpPicNum As Integer) As Integer
        Dim KosuISP As Integer
        Dim tmpPic As Integer
        Dim PageCount As Integer
        Dim i As Integer

        ' Picture number 0 is treated as lying on page 1.
        If tmpPicNum = 0 Then
            tempAlbumGetPicPageNum = 1
            Exit Function
        End If
        tmpPic = 0
        PageCount = 1

        '途中のページから始まる場合のための処理
        For i = 1 To tempAlbumTotalpageNum(Index)
            ' Stored pages are walked in order, each adding its slot count, and the first page
            ' where the running total reaches tmpPicNum is the answer. With 4 slots per page,
            ' picture 6 gives 4 after page 1 and 8 after page 2, so 2 is returned.
            KosuISP = tempAlbumStyles(tempAlbumPageInfo(Index)(i).tmLayoutStyle, _
                                      tempAlbumPageInfo(Index)(i).tmSelectedPicSheetNum, _
                                      tempAlbumPageInfo(Index)(i).tmFlagSelectedPaper, Index).tmTatenum * _
                      tempAlbumStyles(tempAlbumPageInfo(Index)(i).tmLayoutStyle, _
                                      tempAlbumPageInfo(Index)(i).tmSelectedPicSheetNum, _
                                      tempAlbumPageInfo(Index)(i).tmFlagSelectedPaper, Index).tmYokonum

            tmpPic = tmpPic + KosuISP
            If tmpPic >= tmpPicNum Then
                Exit For
            End If
            ' PageCount advances only when the picture was not yet reached. After the last stored
            ' page it already names the first page beyond the stored ones.
            PageCount = PageCount + 1
        Next

        '追加分の検索処理
        If i > tempAlbumTotalpageNum(Index) Then
            ' One slot count is used for every further page: tempAlbumGetAddKosu for the first
            ' extra page, which falls back to the last stored page's style. Continuing the 4-slot
            ' example with two stored pages, picture 11 has 8 after page 2 and 12 on page 3,
            ' giving 3.
            KosuISP = tempAlbumGetAddKosu(Index, PageCount)
            Do
                tmpPic = tmpPic + KosuISP
                If tmpPic >= tmpPicNum Then
                    Exit Do
                End If
                PageCount = PageCount + 1
            Loop
        End If

        tempAlbumGetPicPageNum = PageCount

	End Function
	
	'ページ属性画面　規定位置Ｔ＝０、Ｙ＝１　V13
	Public Function tempAlbumGetDefaultFlagTY(ByVal Index As Integer) As Integer
		' Entry 0 of the album's page array is read, not a numbered page. Even paper flags from 0
		' to 8 give 0, and any other value, including larger even ones, gives 1.
		Select Case tempAlbumPageInfo(Index)(0).tmFlagSelectedPaper
			Case 0, 2, 4, 6, 8
				tempAlbumGetDefaultFlagTY = 0
			Case Else
				tempAlbumGetDefaultFlagTY = 1
		End Select
	End Function

    ' 指定ページにレイアウトされた枚数を返す V4.07 Fix V13
    Public Function tempAlbumGetAddKosu(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        ' Unlike tempAlbumGetKosu, page 0 is not remapped here and reads entry 0; only pages past
        ' the upper bound fall back to the last stored page's slot count.
        If cDrawPicture.GetUbound(tempAlbumPageInfo(Index), 0) >= PageNum Then
            tempAlbumGetAddKosu = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, _
                                              tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, _
                                              tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, _
                                              Index).tmTatenum * _
                                            tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, _
                                             tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, _
                                             tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, _
                                             Index).tmYokonum

        Else
            ' V13
            tempAlbumGetAddKosu = tempAlbumStyles(tempAlbumPageInfo(Index)(tempAlbumGetOnCaseOfInvalidPageNum(Index, PageNum)).tmLayoutStyle, _
                                              tempAlbumPageInfo(Index)(tempAlbumGetOnCaseOfInvalidPageNum(Index, PageNum)).tmSelectedPicSheetNum, _
                                              tempAlbumPageInfo(Index)(tempAlbumGetOnCaseOfInvalidPageNum(Index, PageNum)).tmFlagSelectedPaper, _
                                              Index).tmTatenum * _
                                            tempAlbumStyles(tempAlbumPageInfo(Index)(tempAlbumGetOnCaseOfInvalidPageNum(Index, PageNum)).tmLayoutStyle, _
                                              tempAlbumPageInfo(Index)(tempAlbumGetOnCaseOfInvalidPageNum(Index, PageNum)).tmSelectedPicSheetNum, _
                                              tempAlbumPageInfo(Index)(tempAlbumGetOnCaseOfInvalidPageNum(Index, PageNum)).tmFlagSelectedPaper, _
                                              Index).tmYokonum
        End If

	End Function
	
End Module
