''' <summary>
''' Keeps the drag-handle state of the different drawing object kinds in step when several objects
''' are selected, and supplies lookups used while drawing: the arrows on either side of a line
''' within a measure, palette colours and line widths. SetHandlePos reads the handle positions held
''' in shared fields of the group, rect, YokoTextBox, TateTextBox, line balloon, arrow and lead
''' modules. It picks one of them as the source and writes matching positions into the others.
''' IncludeRectHandlePos and IncludeArrowHandlePos scan the shared selection array so that only
''' object kinds actually in the selection are updated. retColor and retLineWeight are index
''' lookups, and line widths are scaled when the print alpha-blend mode is on.
''' </summary>
Module mObjectDraw
	'------------------------------------------------------------------------------------
	' 全選択オブジェクトのハンドル表示選択
	'------------------------------------------------------------------------------------
	Private Function IncludeRectHandlePos() As Boolean
		Dim i As Int32
		' Row 0 of SelectedObjectClass holds each selected object's kind, one column per object,
		' so the loop walks dimension 1. It returns True at the first kind below, the kinds whose
		' handle state is RectHandlePos in SetHandlePos. If nothing matches, the loop ends and the
		' function returns the default False.
		For i = 0 To cDrawPicture.GetUbound(mObjectCommon.SelectedObjectClass, 1)
			Select Case mObjectCommon.SelectedObjectClass(0, i)
				Case mObjectCommon.EnumObjectSelect.mm_Ellipse
					Return True
				Case mObjectCommon.EnumObjectSelect.mm_Rect
					Return True
				Case mObjectCommon.EnumObjectSelect.mm_Brackets
					Return True
				Case mObjectCommon.EnumObjectSelect.mm_CurlyBrace
					Return True
				Case mObjectCommon.EnumObjectSelect.mm_LeftBracket
					Return True
				Case mObjectCommon.EnumObjectSelect.mm_ClipPic
					Return True
				Case mObjectCommon.EnumObjectSelect.mm_Polygon
					Return True
			End Select
		Next
	End Function
	'------------------------------------------------------------------------------------
	' 矢印を含む時True
	'------------------------------------------------------------------------------------
	Private Function IncludeArrowHandlePos() As Boolean
		Dim i As Int32
		' Same scan as IncludeRectHandlePos, but for the kinds that SetHandlePos drives through
		' ArrowHandlePos. With no match it returns the default False.
		For i = 0 To cDrawPicture.GetUbound(mObjectCommon.SelectedObjectClass, 1)
			Select Case mObjectCommon.SelectedObjectClass(0, i)
				Case mObjectCommon.EnumObjectSelect.mm_Line
					Return True
				Case mObjectCommon.EnumObjectSelect.mm_Arrow
					Return True
				Case mObjectCommon.EnumObjectSelect.mm_Pole
					Return True
				Case mObjectCommon.EnumObjectSelect.mm_Lead
					Return True
				Case mObjectCommon.EnumObjectSelect.mm_AddLine
					Return True
			End Select
		Next
	End Function
	'------------------------------------------------------------------------------------
	' グループ後　ハンドル表示の選択
	'------------------------------------------------------------------------------------
	Private Sub SetHandlePos(ByVal Index As Int32)
		Dim i As Int32
		' First pass: if any member of group Index is flagged as selected and a group handle is
		' set, the group handle wins and the method exits. The bound check stops i from running
		' past m_FlagGroupSelected when GroupNum is larger than the flag array.
		For i = 0 To mGroupObject.GroupNum(Index) - 1
			If i <= cDrawPicture.GetUbound(mGroupObject.m_FlagGroupSelected, 0) Then
				If mGroupObject.m_FlagGroupSelected(i) = True Then
					If mGroupObject.GroupRectHandlePos <> mRectObject.EnumRectHandlePos.mm_None Then
						If IncludeRectHandlePos() Then
							' Handle values are copied between different enums unchanged, here and
							' throughout, so this relies on those enums numbering their shared
							' handles alike.
							mRectObject.RectHandlePos = mGroupObject.GroupRectHandlePos
						End If
						' Text boxes and balloons take the group value whenever their kind is in
						' the selection, whatever IncludeRectHandlePos returned.
						If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_YokoTextBox) = True Then
							mYokoTextBoxObject.YokoTextHandlePos = mGroupObject.GroupRectHandlePos
						End If
						If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_TateTextBox) = True Then
							mTateTextBoxObject.TateTextHandlePos = mGroupObject.GroupRectHandlePos
						End If
						If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_LineBalloon) Then
							mLineBalloonObject.LineBalloonHandlePos = mGroupObject.GroupRectHandlePos
						End If
						' Leaving here keeps the individual handle fields checked below from
						' overriding the group handle.
						Exit Sub
					End If
				End If
			End If
		Next

		' Second pass runs only when the upper bound of the selection exceeds zero. The first
		' handle field found set, in the order Rect, YokoText, TateText, LineBalloon, Arrow, Lead,
		' becomes the source and is pushed to the other selected kinds. Later fields are not
		' consulted even if they are also set.
		If cDrawPicture.GetUbound(mObjectCommon.SelectedObjectClass, 1) > 0 Then
			If mRectObject.RectHandlePos <> mRectObject.EnumRectHandlePos.mm_None Then
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_YokoTextBox) = True Then
					mYokoTextBoxObject.YokoTextHandlePos = mRectObject.RectHandlePos
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_TateTextBox) = True Then
					mTateTextBoxObject.TateTextHandlePos = mRectObject.RectHandlePos
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_LineBalloon) Then
					mLineBalloonObject.LineBalloonHandlePos = mRectObject.RectHandlePos
				End If
				' Only the interior hit has an arrow equivalent: InRect becomes InArrow, and any
				' other rect handle leaves ArrowHandlePos untouched. Lead is handled the same way
				' with InRegion.
				If IncludeArrowHandlePos() Then
					If mRectObject.RectHandlePos = mRectObject.EnumRectHandlePos.mm_InRect Then
						mArrowObject.ArrowHandlePos = mArrowObject.EnumArrowHandlePos.mm_InArrow
					End If
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_Lead) Then
					If mRectObject.RectHandlePos = mRectObject.EnumRectHandlePos.mm_InRect Then
						mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_InRegion
					End If
				End If
				Exit Sub

			ElseIf mYokoTextBoxObject.YokoTextHandlePos <> mYokoTextBoxObject.TextBoxHandlePos.mm_None Then
				If IncludeRectHandlePos() Then
					mRectObject.RectHandlePos = mYokoTextBoxObject.YokoTextHandlePos
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_TateTextBox) = True Then
					mTateTextBoxObject.TateTextHandlePos = mYokoTextBoxObject.YokoTextHandlePos
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_LineBalloon) Then
					mLineBalloonObject.LineBalloonHandlePos = mYokoTextBoxObject.YokoTextHandlePos
				End If
				' This tests RectHandlePos, which holds the YokoText value only if the assignment
				' above ran.
				If IncludeArrowHandlePos() Then
					If mRectObject.RectHandlePos = mRectObject.EnumRectHandlePos.mm_InRect Then
						mArrowObject.ArrowHandlePos = mArrowObject.EnumArrowHandlePos.mm_InArrow
					End If
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_Lead) Then
					If mYokoTextBoxObject.YokoTextHandlePos = mYokoTextBoxObject.TextBoxHandlePos.mm_InRect Then
						mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_InRegion
					End If
				End If
				Exit Sub

			ElseIf mTateTextBoxObject.TateTextHandlePos <> mYokoTextBoxObject.TextBoxHandlePos.mm_None Then
				If IncludeRectHandlePos() Then
					mRectObject.RectHandlePos = mTateTextBoxObject.TateTextHandlePos
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_YokoTextBox) = True Then
					mYokoTextBoxObject.YokoTextHandlePos = mTateTextBoxObject.TateTextHandlePos
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_LineBalloon) Then
					mLineBalloonObject.LineBalloonHandlePos = mTateTextBoxObject.TateTextHandlePos
				End If
				If IncludeArrowHandlePos() Then
					If mRectObject.RectHandlePos = mRectObject.EnumRectHandlePos.mm_InRect Then
						mArrowObject.ArrowHandlePos = mArrowObject.EnumArrowHandlePos.mm_InArrow
					End If
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_Lead) Then
					If mTateTextBoxObject.TateTextHandlePos = mYokoTextBoxObject.TextBoxHandlePos.mm_InRect Then
						mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_InRegion
					End If
				End If

			ElseIf (mLineBalloonObject.LineBalloonHandlePos <> mLineBalloonObject.BalloonHandlePos.mm_None And mLineBalloonObject.LineBalloonHandlePos <= 10) Or mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_PolyLine Then
				If IncludeRectHandlePos() Then
					' Assigned first and then overwritten for mm_PolyLine, so in that case the
					' rect position ends as InRect.
					mRectObject.RectHandlePos = mLineBalloonObject.LineBalloonHandlePos
					If mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_PolyLine Then
						mRectObject.RectHandlePos = mRectObject.EnumRectHandlePos.mm_InRect
					End If
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_YokoTextBox) = True Then
					mYokoTextBoxObject.YokoTextHandlePos = mLineBalloonObject.LineBalloonHandlePos
					If mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_PolyLine Then
						mYokoTextBoxObject.YokoTextHandlePos = mYokoTextBoxObject.TextBoxHandlePos.mm_InRect
					End If
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_TateTextBox) = True Then
					mTateTextBoxObject.TateTextHandlePos = mLineBalloonObject.LineBalloonHandlePos
					If mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_PolyLine Then
						mTateTextBoxObject.TateTextHandlePos = mYokoTextBoxObject.TextBoxHandlePos.mm_InRect
					End If
				End If
				If IncludeArrowHandlePos() Then
					' InRect, Trim and PolyLine on the balloon drag arrows as a whole. Other
					' balloon handles leave the arrow position unchanged.
					If mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_InRect Or _
					   mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_Trim Or _
					   mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_PolyLine Then
						mArrowObject.ArrowHandlePos = mArrowObject.EnumArrowHandlePos.mm_InArrow
					End If
				End If
				' Lead follows the same three balloon handles as the arrow above and is set to
				' InRegion for them. Other balloon handles leave it unchanged.
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_Lead) Then
					If mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_InRect Or _
					   mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_Trim Or _
					   mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_PolyLine Then
						mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_InRegion
					End If
				End If

			ElseIf mArrowObject.ArrowHandlePos <> mArrowObject.EnumArrowHandlePos.mm_None Then
				If IncludeRectHandlePos() Then
					If mArrowObject.ArrowHandlePos = mArrowObject.EnumArrowHandlePos.mm_InArrow Then
						mRectObject.RectHandlePos = mRectObject.EnumRectHandlePos.mm_InRect
					Else
						mRectObject.RectHandlePos = mRectObject.EnumRectHandlePos.mm_None
					End If
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_YokoTextBox) = True Then
					If mArrowObject.ArrowHandlePos = mArrowObject.EnumArrowHandlePos.mm_InArrow Then
						mYokoTextBoxObject.YokoTextHandlePos = mYokoTextBoxObject.TextBoxHandlePos.mm_Trim
					Else
						mYokoTextBoxObject.YokoTextHandlePos = mYokoTextBoxObject.TextBoxHandlePos.mm_None
					End If
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_TateTextBox) = True Then
					If mArrowObject.ArrowHandlePos = mArrowObject.EnumArrowHandlePos.mm_InArrow Then
						mTateTextBoxObject.TateTextHandlePos = mYokoTextBoxObject.TextBoxHandlePos.mm_Trim
					Else
						mTateTextBoxObject.TateTextHandlePos = mYokoTextBoxObject.TextBoxHandlePos.mm_None
					End If
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_LineBalloon) = True Then
					If mArrowObject.ArrowHandlePos = mArrowObject.EnumArrowHandlePos.mm_InArrow Then
						mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_Trim
					Else
						mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_None
					End If
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_Lead) Then
					If mArrowObject.ArrowHandlePos = mArrowObject.EnumArrowHandlePos.mm_InArrow Then
						mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_InRegion
					End If
				End If
			ElseIf mLeadObject.LeadHandlePos <> mLeadObject.EnumLeadHandlePos.mm_None Then
				If IncludeRectHandlePos() Then
					If mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_PolyLine Or _
					   mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_InRegion Then
						mRectObject.RectHandlePos = mRectObject.EnumRectHandlePos.mm_InRect
					Else
						mRectObject.RectHandlePos = mRectObject.EnumRectHandlePos.mm_None
					End If
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_YokoTextBox) = True Then
					If mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_PolyLine Or _
					   mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_InRegion Then
						mYokoTextBoxObject.YokoTextHandlePos = mYokoTextBoxObject.TextBoxHandlePos.mm_Trim
					Else
						mYokoTextBoxObject.YokoTextHandlePos = mYokoTextBoxObject.TextBoxHandlePos.mm_None
					End If
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_TateTextBox) = True Then
					If mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_PolyLine Or _
					   mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_InRegion Then
						mTateTextBoxObject.TateTextHandlePos = mYokoTextBoxObject.TextBoxHandlePos.mm_Trim
					Else
						mTateTextBoxObject.TateTextHandlePos = mYokoTextBoxObject.TextBoxHandlePos.mm_None
					End If
				End If
				If IncludeArrowHandlePos() Then
					If mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_InRegion Or _
					   mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_PolyLine Then
						mArrowObject.ArrowHandlePos = mArrowObject.EnumArrowHandlePos.mm_InArrow
					End If
				End If
				If mObjectCommon.SelectedObjectClassIncludeClass(mObjectCommon.EnumObjectSelect.mm_LineBalloon) = True Then
					If mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_PolyLine Or _
					   mLeadObject.LeadHandlePos = mLeadObject.EnumLeadHandlePos.mm_InRegion Then
						mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_Trim
					Else
						mLineBalloonObject.LineBalloonHandlePos = mLineBalloonObject.BalloonHandlePos.mm_None
					End If
				End If
			End If
		End If
	End Sub
	'------------------------------------------------------------------------------------
	' 指示線取得
	'------------------------------------------------------------------------------------
	Public Sub GetNeighborArrowNum(ByVal Index As Int32, ByVal objClass As cLine, ByVal LineObjNum As Int32, ByRef SmallArrowNum As Int32, ByRef LargeArrowNum As Int32)
		Dim i As Int32
		Dim Flag As Boolean = False
		Dim MeasureClass As cMeasure
		Dim ArrowPos As Int32

		Try
			' The measure is looked up in the Index-th measure collection, using the line's
			' MeasureObjNum as a string key. An exception raised here leaves both ByRef outputs
			' holding the caller's values, because they are reset only afterwards, and the empty
			' Catch swallows it.
			MeasureClass = CType(mMeasureObject.colMeasure(Index).Item(objClass.MeasureObjNum.ToString), cMeasure)

			' Defaults are 0 below and 10000 above. They are returned as they are when the measure
			' is Nothing or the line is not among its lines.
			SmallArrowNum = 0
			LargeArrowNum = 10000
			If Not (MeasureClass Is Nothing) Then
				' Linear search for the line's position among the measure's LineNum lines; the
				' first match wins.
				For i = 0 To MeasureClass.LineNum - 1
					If LineObjNum = MeasureClass.LineObjNum(i) Then
						Flag = True
						ArrowPos = i
						Exit For
					End If
				Next
			End If

			' ArrowObjNum(i) is treated as lying between line i and line i+1, so a line's
			' neighbours are the arrows at ArrowPos-1 and ArrowPos. With lines L0, L1, L2 and
			' arrows A0, A1, L1 gives Small=A0 and Large=A1, L0 gives 0 and A0, and L2 gives A1
			' and 10000.
			If Flag Then
				' The first-line case is tested before the last-line case, so a measure with a
				' single line returns 0 and ArrowObjNum(0).
				If ArrowPos = 0 Then
					SmallArrowNum = 0
					LargeArrowNum = MeasureClass.ArrowObjNum(ArrowPos)
				ElseIf ArrowPos = MeasureClass.LineNum - 1 Then
					SmallArrowNum = MeasureClass.ArrowObjNum(ArrowPos - 1)
					LargeArrowNum = 10000
				Else
					SmallArrowNum = MeasureClass.ArrowObjNum(ArrowPos - 1)
					LargeArrowNum = MeasureClass.ArrowObjNum(ArrowPos)
				End If
			End If
		Catch

		End Try
	End Sub
	'------------------------------------------------------------------------------------
	' 色設定
	'------------------------------------------------------------------------------------
	Public Function retColor(ByVal emColorIndex As Int32) As Int32
		' Index -1 means no colour and is returned as -1. It must be matched before Case Is < 0,
		' or it would be sent to the conversion. Other negative values are treated as indexed
		' colours and converted by cAlbum1.
		Select Case emColorIndex
			Case -1
				retColor = -1								' 無色
			Case Is < 0
				retColor = cAlbum1.IndexedRGBColorToRGBColor(emColorIndex)
			Case Else
				' Indexes 0 to 41 pick a fixed palette entry. RGB packs red + green*256 +
				' blue*65536, so index 1 gives 153 + 51*256 = 13209. Any index above 41 matches no
				' case and returns the default 0, the same value as black.
				Select Case emColorIndex
					Case 0
						retColor = RGB(0, 0, 0)
					Case 1
						retColor = RGB(153, 51, 0)
					Case 2
						retColor = RGB(51, 51, 0)
					Case 3
						retColor = RGB(0, 51, 0)
					Case 4
						retColor = RGB(0, 51, 102)
					Case 5
						retColor = RGB(0, 0, 128)
					Case 6
						retColor = RGB(51, 51, 153)
					Case 7
						retColor = RGB(51, 51, 51)
					Case 8
						retColor = RGB(128, 0, 0)
					Case 9
						retColor = RGB(255, 102, 0)
					Case 10
						retColor = RGB(128, 128, 0)
					Case 11
						retColor = RGB(0, 128, 0)
					Case 12
						retColor = RGB(0, 128, 128)
					Case 13
						retColor = RGB(0, 0, 255)
					Case 14
						retColor = RGB(102, 102, 153)
					Case 15
						retColor = RGB(128, 128, 128)
					Case 16
						retColor = RGB(255, 0, 0)
					Case 17
						retColor = RGB(255, 153, 0)
					Case 18
						retColor = RGB(153, 204, 0)
					Case 19
						retColor = RGB(51, 153, 102)
					Case 20
						retColor = RGB(51, 204, 204)
					Case 21
						retColor = RGB(51, 102, 255)
					Case 22
						retColor = RGB(128, 0, 128)
					Case 23
						retColor = RGB(150, 150, 150)
					Case 24
						retColor = RGB(255, 0, 255)
					Case 25
						retColor = RGB(255, 204, 0)
					Case 26
						retColor = RGB(255, 255, 0)
					Case 27
						retColor = RGB(0, 255, 0)
					Case 28
						retColor = RGB(0, 255, 255)
					Case 29
						retColor = RGB(0, 204, 255)
					Case 30
						retColor = RGB(153, 51, 102)
					Case 31
						retColor = RGB(192, 192, 192)
					Case 32
						retColor = RGB(255, 153, 204)
					Case 33
						retColor = RGB(255, 204, 153)
					Case 34
						retColor = RGB(255, 255, 153)
					Case 35
						retColor = RGB(204, 255, 204)
					Case 36
						retColor = RGB(204, 255, 255)
					Case 37
						retColor = RGB(153, 204, 255)
					Case 38
						retColor = RGB(204, 153, 255)
					Case 39
						retColor = RGB(255, 255, 255)
					Case 40
						retColor = RGB(0, 93, 53)
					Case 41
						retColor = RGB(1, 78, 0)
				End Select
		End Select

	End Function
	'----------------------------------------------
	' 線の太リ設定
	'----------------------------------------------
	Public Function retLineWeight(ByVal emLineWeightIndex As Int32) As Single
		' Indexes 0 to 9 map to fixed widths from 0.25 to 6. Any other index returns the default
		' 0, which the scaling below keeps at 0.
		Select Case emLineWeightIndex
			Case 0
				retLineWeight = 0.25
			Case 1
				retLineWeight = 0.5
			Case 2
				retLineWeight = 0.75
			Case 3
				retLineWeight = 1
			Case 4
				retLineWeight = 1.5
			Case 5
				retLineWeight = 2
			Case 6
				retLineWeight = 3
			Case 7
				retLineWeight = 4
			Case 8
				retLineWeight = 5
			Case 9
				retLineWeight = 6
		End Select
		' When printing alpha-blended objects, the width is multiplied by the page scale; for
		' example, index 4 (1.5) at a scale of 2 gives 3.
		If cVB_ReportObject.m_PrintAlphaBlendObjectOrNot = cVB_ReportObject.EnumPrintAlphaBlendObjectOrNot.MM_PrintAlphaBlendObject Then
			retLineWeight = retLineWeight * cVB_ReportObject.m_PrintAlphaBlendObjectPageScale
		End If
	End Function

End Module
