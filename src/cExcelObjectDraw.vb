' Draws one picture's objects onto the active Excel sheet and then rebuilds their grouping there.
' Excelオブジェクト描画 resets module-level tables, hands each object to a version-specific draw routine
' in z-order, and then calls ExcelMakeGroup. ExcelMakeGroup groups the shapes whose names were
' recorded per group number through SetObjectNameCandidateArray or
' SetMeasureObjectNameCandidateArray, nests inner groups into outer ones and applies each group's
' rotation. The tables are only valid between the reset at the start of Excelオブジェクト描画 and the
' Erase at its end, so the recording subs must run inside that window. The remaining helpers
' convert pen styles, undo a group's rotation on a copy of an object, normalise angles, locate
' picture shapes and map the paper size.
Option Strict Off
Option Explicit On

Partial Module cExcelObjectDraw

	Public Const MinPixelDistance As Single = 9
    Private Const MinPointDistance As Single = 25

    Public Const msoLineSysDash As Short = 10
    Public Const msoLineSysDot As Short = 11
    Public Const msoLineSysDashDot As Short = 12

	''' <summary>
	''' Reassigned on every drawing call: True when the ExcelVersion passed in is 14 or higher.
	''' </summary>
	Public m_FlagOverExcel2010 As Boolean

	''' <summary>
	''' The row is the group number minus one (0 to 999) and the column is the order in which a
	''' shape name was added. Only the column dimension grows, because ReDim Preserve can resize
	''' just the last dimension.
	''' </summary>
	Private ObjectNameCandidateArray(,) As String = Nothing
    ''' <summary>
    ''' Holds the last used column for each group row, or -1 when the group has no names yet;
    ''' ExcelMakeGroup skips rows still at -1.
    ''' </summary>
    Private ObjectNameCandidateArrayIndex() As Integer
    ''' <summary>
    ''' Holds the parent group number for each group, indexed by group number minus one. A value of
    ''' 0 means there is no parent, so the finished group is not nested into another.
    ''' </summary>
    Private ParentGroupObjectNumArray() As Integer
    ''' <summary>
    ''' Holds each group's rotation in degrees, indexed by group number minus one; ExcelMakeGroup
    ''' applies it to the finished Excel group.
    ''' </summary>
    Private GroupRotationArray() As Single

    Public ExcelRowFactor As Single = 0.35277787F
    Public Const msoAutoSizeShapeToFitText As Short = 1
	Public Const msoAutoSizeNone As Short = 0
	Public Const msoAutoSizeTextToFitShape As Short = 2
	Public Const xlOartHorizontalOverflowOverflow As Integer = 0


    Public Sub Excelオブジェクト描画(ByVal Index As Integer, ByVal PicNum As Integer, ByVal Xorg As Single, ByVal Yorg As Single, ByVal ColObjectWidth As Single, ByVal RowObjectHeight As Single, ByVal ExcelVersion As Single, ByVal xlBook As Excel.Workbook)

        Dim maxZorder As Integer
        Dim j As Integer
        Dim GroupNum As Integer
        Dim tmpGroup As cGroup
        Dim ObjectNum As Integer
        Dim ObjectSelect() As mObjectCommon.EnumObjectSelect
        Dim ObjectDrawOrder() As Integer
        Dim PageNum As Integer
        Dim xlActiveSheet As Object = Nothing
        Dim xlApp As Excel.Application
        Dim xlShapes As Excel.Shapes

        If cAlbumObjectDraw.IsObjectExists(Index, PicNum) = False Then Exit Sub


        ' The flag is set before any drawing so that every draw routine called below sees the
        ' version of this call.
        If ExcelVersion >= 14 Then
            m_FlagOverExcel2010 = True
        Else
            m_FlagOverExcel2010 = False
        End If

        ' Resets the name tables so every group row starts empty at -1; names from a previous
        ' picture cannot leak into this one.
        Erase ObjectNameCandidateArray
        ReDim ObjectNameCandidateArrayIndex(999)
        For ObjectNum = 0 To cDrawPicture.GetUbound(ObjectNameCandidateArrayIndex, 0)
            ObjectNameCandidateArrayIndex(ObjectNum) = -1
        Next ObjectNum

        ReDim ParentGroupObjectNumArray(999)
        ReDim GroupRotationArray(999)
        GroupNum = cAlbumObjectArray.GroupArray(Index, PicNum)
        For ObjectNum = 1 To GroupNum
            ' The collection key combines picture and object number: picture 2 and group 5 give
            ' "1005". A missing group leaves its rotation at 0, so that group is not rotated
            ' later.
            tmpGroup = cAlbumObjectDraw.m_colGroup(Index).Item(CStr((PicNum - 1) * 1000 + ObjectNum))
            If tmpGroup Is Nothing Then GoTo NextObjectNum
            ' Stored rotation is in radians and is converted to degrees here, for example π/2
            ' becomes 90.
            GroupRotationArray(ObjectNum - 1) = tmpGroup.rotation * 180 / Math.PI
            tmpGroup = Nothing
NextObjectNum:
        Next

        maxZorder = cAlbumObjectDraw.GetMaxZorder(Index, PicNum)
        If maxZorder < 1 Then Exit Sub '描画オブジェクトが無ければ終了

        ' Allocates one slot per z-order position, from 0 to maxZorder - 1.
        ReDim ObjectDrawOrder(maxZorder - 1)
		ReDim ObjectSelect(maxZorder - 1)

        PageNum = cPageAttribute.GetPicPageNum(PicNum)

        ' Column width and row height are scaled once here, before being passed to every draw
        ' call.
        ColObjectWidth *= ExcelRowFactor
        RowObjectHeight *= ExcelRowFactor

        ' Fills both arrays so that entry j holds the object number and kind drawn in position j.
        ' Drawing in this order makes later objects sit above earlier ones in Excel.
        Call cAlbumObjectDraw.MakeObjectDrawOrder(Index, PicNum, ObjectDrawOrder, ObjectSelect)

        ' Versions below 12 use the pre-2007 routine; versions 12 and above use the other routine,
        ' with identical arguments.
        If ExcelVersion < 12 Then
            For j = 0 To maxZorder - 1
                Call ExcelDrawObjectByZorderForBeforeExcel2007(Index, PageNum, Xorg, Yorg, ColObjectWidth, RowObjectHeight, PicNum, ObjectDrawOrder(j), ObjectSelect(j), xlBook)
            Next j
        Else
            For j = 0 To maxZorder - 1
                Call ExcelDrawObjectByZorderForAfterExcel2007(Index, PageNum, Xorg, Yorg, ColObjectWidth, RowObjectHeight, PicNum, ObjectDrawOrder(j), ObjectSelect(j), xlBook)
            Next j
        End If

        xlApp = xlBook.Application
		xlActiveSheet = xlApp.ActiveSheet
        xlShapes = xlActiveSheet.Shapes

		' Grouping has to follow drawing, because Shapes.Range looks the shapes up by the names
		' recorded while they were drawn.
		Call ExcelMakeGroup(xlShapes, xlApp)

        Call cPrintAttr.MRComObject(xlShapes, False)
		Call cPrintAttr.MRComObject(xlActiveSheet, False)
        Call cPrintAttr.MRComObject(xlApp, False)

        ' Clearing the tables means nothing recorded for this picture carries into the next one.
        Erase ObjectNameCandidateArray
        Erase ObjectNameCandidateArrayIndex
        Erase ParentGroupObjectNumArray
        Erase GroupRotationArray

    End Sub

    ''' <summary>
    ''' For an object that belongs to a group, appends ShapeName to the row of the first group in
    ''' its chain. For each level of that chain, it also records entry i+1 as the parent of entry i.
    ''' Objects that are not grouped are ignored.
    ''' </summary>
    Private Sub SetObjectNameCandidateArray(ByVal objClass As Object, ByVal ShapeName As String)

        Dim GroupNum As Integer
        Dim Index As Integer
        Dim RelationalIndex As Integer
        Dim MaxIndex As Integer

        If objClass.FlagGrouped Then
            MaxIndex = objClass.MaxIndex
            GroupNum = objClass.GetGroupObjNum(0)
            Index = ObjectNameCandidateArrayIndex(GroupNum - 1)
            Index += 1
            ObjectNameCandidateArrayIndex(GroupNum - 1) = Index
            ' Example: the second name for group 3 gets column 1; if the columns currently end at
            ' 0, the array is widened to 1 and earlier names are kept.
            If Index > cDrawPicture.GetUbound(ObjectNameCandidateArray, 1) Then
                ReDim Preserve ObjectNameCandidateArray(999, Index)
            End If
            ObjectNameCandidateArray(GroupNum - 1, Index) = ShapeName
            ' Loops MaxIndex times and reads up to entry MaxIndex, so the last entry of the chain
            ' gets no parent assigned here.
            For RelationalIndex = 0 To MaxIndex - 1
                GroupNum = objClass.GetGroupObjNum(RelationalIndex)
                ParentGroupObjectNumArray(GroupNum - 1) = objClass.GetGroupObjNum(RelationalIndex + 1)
            Next RelationalIndex
        End If
    End Sub

	''' <summary>
	''' Performs the same append as the grouped path, but for a group number supplied by the caller,
	''' and does no parent bookkeeping.
	''' </summary>
	Public Sub SetMeasureObjectNameCandidateArray(ByVal GroupObjNum As Integer, ByVal ShapeName As String)
		Dim Index As Integer

        Index = ObjectNameCandidateArrayIndex(GroupObjNum - 1)
        Index += 1
        ObjectNameCandidateArrayIndex(GroupObjNum - 1) = Index
        If Index > cDrawPicture.GetUbound(ObjectNameCandidateArray, 1) Then
            ReDim Preserve ObjectNameCandidateArray(999, Index)
        End If
        ObjectNameCandidateArray(GroupObjNum - 1, Index) = ShapeName

	End Sub

    ''' <summary>
    ''' Walks the group rows in ascending order. For each row with names, it builds an Excel group
    ''' from them, rotates it and clears the row. If the group has a parent, it appends the new
    ''' group's name to the parent's row, so the parent lists it as one member instead of its
    ''' separate shapes.
    ''' </summary>
    Private Sub ExcelMakeGroup(ByVal xlShapes As Excel.Shapes, ByVal xlApp As Excel.Application)

        Dim GroupNum As Integer
        Dim Index As Integer
        Dim ParentIndex As Integer
        Dim BeforeGroupedObjectArray() As Object = Nothing
        Dim xlGroupedRange As Object
        Dim xlGroup As Object = Nothing
        Dim xlTmpSelection As Object = Nothing
        Dim xlTmpShapeRange As Object = Nothing

        xlGroupedRange = Nothing
        xlGroup = Nothing

        ' If no row ever reached column 1, no group holds two names, so nothing is grouped.
        If cDrawPicture.GetUbound(ObjectNameCandidateArray, 1) <= 0 Then GoTo ExitSub

        For GroupNum = 0 To cDrawPicture.GetUbound(ObjectNameCandidateArray, 0)
            If ObjectNameCandidateArrayIndex(GroupNum) < 0 Then GoTo NextGroupNum
            Erase BeforeGroupedObjectArray
            ' Empty names leave Nothing slots; VerifyObjectNameArray removes them before
            ' Shapes.Range is called.
            ReDim BeforeGroupedObjectArray(ObjectNameCandidateArrayIndex(GroupNum))
            For Index = 0 To ObjectNameCandidateArrayIndex(GroupNum)
                If ObjectNameCandidateArray(GroupNum, Index) <> String.Empty Then
                    BeforeGroupedObjectArray(Index) = ObjectNameCandidateArray(GroupNum, Index)
                End If
            Next Index
            ' A row with a single slot (upper bound 0) cannot form a group and is skipped.
            If cDrawPicture.GetUbound(BeforeGroupedObjectArray, 0) <= 0 Then GoTo NextGroupNum
            Call VerifyObjectNameArray(BeforeGroupedObjectArray)
            xlGroupedRange = xlShapes.Range(BeforeGroupedObjectArray)
            xlGroup = xlGroupedRange.Group
            ' The new group is selected so that its ShapeRange can be read back through
            ' xlApp.Selection; the rotation is then applied to that range.
            xlGroup.Select()

            Call cPrintAttr.MRComObject(xlGroupedRange, False)
            xlTmpSelection = xlApp.Selection
            xlTmpShapeRange = xlTmpSelection.ShapeRange

            ' Adds the stored rotation in degrees; a zero rotation skips the call.
            If GroupRotationArray(GroupNum) <> 0 Then
                xlTmpShapeRange.IncrementRotation(GroupRotationArray(GroupNum))
            End If

            ' Clearing the row keeps its names from being grouped a second time.
            For Index = 0 To ObjectNameCandidateArrayIndex(GroupNum)
                ObjectNameCandidateArray(GroupNum, Index) = String.Empty
            Next Index

            ' A parent number of 0 marks a top-level group, whose name is not passed upward.
            ParentIndex = ParentGroupObjectNumArray(GroupNum)
            If ParentIndex > 0 Then '2段目のグルーピングを保持
                Index = ObjectNameCandidateArrayIndex(ParentIndex - 1)
                Index += 1
                ObjectNameCandidateArrayIndex(ParentIndex - 1) = Index
                If Index > cDrawPicture.GetUbound(ObjectNameCandidateArray, 1) Then
                    ReDim Preserve ObjectNameCandidateArray(999, Index)
                End If
                ObjectNameCandidateArray(ParentIndex - 1, Index) = xlGroup.Name
            End If

            Call cPrintAttr.MRComObject(xlTmpShapeRange, False)
            Call cPrintAttr.MRComObject(xlTmpSelection, False)
            Call cPrintAttr.MRComObject(xlGroup, False)
NextGroupNum:
			Erase BeforeGroupedObjectArray
        Next

ExitSub:
    End Sub

    ''' <summary>
    ''' Compacts the array in place, dropping Nothing entries and keeping the order; for example
    ''' {"A", Nothing, "B"} becomes {"A", "B"}. The array is left untouched when it contains no
    ''' Nothing.
    ''' </summary>
    Private Sub VerifyObjectNameArray(ByRef ObjectNameArray() As Object)

        Dim Index As Integer
        Dim ResultIndex As Integer
        Dim FlagNullFound As Boolean
        Dim ObjectNameArrayBefore() As Object = Nothing

        ResultIndex = -1
        FlagNullFound = False

        For Index = 0 To cDrawPicture.GetUbound(ObjectNameArray, 0)
            If ObjectNameArray(Index) Is Nothing Then
                FlagNullFound = True
                Exit For
            End If
        Next Index

        If FlagNullFound = True Then
            For Index = 0 To cDrawPicture.GetUbound(ObjectNameArray, 0)
                If ObjectNameArray(Index) IsNot Nothing Then
                    ResultIndex += 1
                    ReDim Preserve ObjectNameArrayBefore(ResultIndex)
                    ObjectNameArrayBefore(ResultIndex) = ObjectNameArray(Index)
                End If
            Next Index
            ReDim ObjectNameArray(cDrawPicture.GetUbound(ObjectNameArrayBefore, 0))
            For Index = 0 To cDrawPicture.GetUbound(ObjectNameArrayBefore, 0)
                ObjectNameArray(Index) = ObjectNameArrayBefore(Index)
            Next Index
        End If
    End Sub


    ''' <summary>
    ''' Returns the first group number in the line's chain, checking entries 0 to MaxIndex, whose
    ''' arrow and line members all belong to the line's measure object; members of other kinds do
    ''' not disqualify a group. Returns 0 when the line has no measure, the measure is not found or
    ''' no group qualifies.
    ''' </summary>
    Private Function GetMeasureGroupNum(ByVal Index As Integer, ByVal PicNum As Integer, ByVal objClass As cLine) As Integer

        Dim i As Integer
        Dim GroupObjNum As Integer
        Dim objGroup As cGroup
        Dim tmpMeasure As cMeasure
        Dim MeasureObjNum As Integer
        Dim MemberIndex As Integer
        Dim flagFound As Boolean
        Dim LineObjNum As Integer

        GroupObjNum = 0
        GetMeasureGroupNum = GroupObjNum

        MeasureObjNum = objClass.MeasureObjNum
        If MeasureObjNum = 0 Then Exit Function
        tmpMeasure = cAlbumObjectDraw.m_colMeasure(Index).Item(CStr((PicNum - 1) * 1000 + MeasureObjNum))
        If tmpMeasure Is Nothing Then Exit Function

        For i = 0 To objClass.MaxIndex '2段目と1段目の両方の指示線を処理するため、for文でｽｷｬﾝ
            GroupObjNum = objClass.GetGroupObjNum(i)
            objGroup = cAlbumObjectDraw.m_colGroup(Index).Item(CStr((PicNum - 1) * 1000 + GroupObjNum))
            If objGroup Is Nothing Then GoTo NextPicture

            For MemberIndex = 0 To objGroup.MemberNum - 1

                ' A matched arrow jumps straight to the next member; an unmatched arrow rejects
                ' the whole group.
                If objGroup.MemberClass(MemberIndex) = mObjectCommon.EnumObjectSelect.mm_Arrow Then
                    flagFound = False
                    For LineObjNum = 0 To tmpMeasure.ArrowNum - 1
                        If objGroup.MemberObjNum(MemberIndex) = tmpMeasure.ArrowObjNum(LineObjNum) Then
                            flagFound = True
                            Exit For
                        End If
                    Next LineObjNum
                    If flagFound = False Then
                        GoTo NextPicture
                    Else
                        GoTo NextMember
                    End If

                ElseIf objGroup.MemberClass(MemberIndex) = mObjectCommon.EnumObjectSelect.mm_Line Then
                    flagFound = False
                    For LineObjNum = 0 To tmpMeasure.LineNum - 1
                        If objGroup.MemberObjNum(MemberIndex) = tmpMeasure.LineObjNum(LineObjNum) Then
                            flagFound = True
                            Exit For
                        End If
                    Next LineObjNum
                    If flagFound = False Then
                        GoTo NextPicture
                    End If
                End If
NextMember:
            Next MemberIndex

            ' Every member passed, so this group is the result.
            GetMeasureGroupNum = GroupObjNum
            Exit Function
NextPicture:
            objGroup = Nothing
        Next i

        tmpMeasure = Nothing

    End Function


    ''' <summary>
    ''' Returns the bounds of the first picture shape lying wholly inside rectF after rectF is
    ''' enlarged by a margin. If no such shape exists, or any error occurs, it returns the enlarged
    ''' rectangle itself.
    ''' </summary>
    Private Function ExcelGetPicRect(ByVal xlActiveSheet As Object, ByVal rectF As System.Drawing.RectangleF) As System.Drawing.RectangleF

        Dim W As Single
        Dim H As Single
        Dim X As Single
        Dim Y As Single
        Dim xlPicResult As Excel.Shape
        Dim xlShapes As Excel.Shapes

        Try
            ' Adds 5 on each side: (100,100,50,50) becomes (95,95,60,60). Because RectangleF is a
            ' structure passed ByVal, the caller's rectangle is not changed.
            rectF.Inflate(5, 5)

            xlShapes = xlActiveSheet.Shapes
            For Each xlPicResult In xlShapes
                If xlPicResult.Type = Office.MsoShapeType.msoPicture Then
                    With xlPicResult
                        X = .Left
                        Y = .Top
                        W = .Width
                        H = .Height
                    End With
                    ' Both the top-left and the bottom-right corner must fall inside the enlarged
                    ' rectangle; the first shape that matches wins.
                    If rectF.Contains(X, Y) And rectF.Contains(X + W, Y + H) Then
                        Call cPrintAttr.MRComObject(xlPicResult, False)
                        Call cPrintAttr.MRComObject(xlShapes, False)
                        Return New System.Drawing.RectangleF(X, Y, W, H)
                    End If
                End If
                Call cPrintAttr.MRComObject(xlPicResult, False)
            Next
            Call cPrintAttr.MRComObject(xlShapes, False)
            Return rectF
        Catch
            Return rectF
        End Try

    End Function

    ''' <summary>
    ''' Sets the dash style and visibility on the line format passed in. When the flag is True, the
    ''' dot and flat-dot styles use the module constants msoLineSysDot and msoLineSysDash instead of
    ''' the Office round and square dot. Pen styles that are not listed leave the format unchanged.
    ''' </summary>
    Private Function SetExcelPenStyle(ByRef xlLineFormat As Object, ByVal emPenStyle As mObjectCommon.cPenStyle, ByVal FlagExcelVersion As Boolean) As Office.MsoLineDashStyle

        With xlLineFormat

            Select Case emPenStyle

                Case mObjectCommon.cPenStyle.mm_PS_SOLID
                    .DashStyle = Office.MsoLineDashStyle.msoLineSolid
                    .Transparency = 0

                Case mObjectCommon.cPenStyle.mm_PS_DOT
                    If FlagExcelVersion = False Then
                        .DashStyle = Office.MsoLineDashStyle.msoLineRoundDot
                    Else
                        .DashStyle = msoLineSysDot
                    End If
                    .Transparency = 0

                Case mObjectCommon.cPenStyle.mm_PS_FLATDOT
                    If FlagExcelVersion = False Then
                        .DashStyle = Office.MsoLineDashStyle.msoLineSquareDot
                    Else
                        .DashStyle = msoLineSysDash
                    End If
                    .Transparency = 0

                Case mObjectCommon.cPenStyle.mm_PS_DASH
                    .DashStyle = Office.MsoLineDashStyle.msoLineDash
                    .Transparency = 0

                Case mObjectCommon.cPenStyle.mm_PS_DASHDOT
                    .DashStyle = Office.MsoLineDashStyle.msoLineDashDot
                    .Transparency = 0

                ' A null pen hides the line completely rather than giving it a dash style.
                Case mObjectCommon.cPenStyle.mm_PS_NULL
                    .Transparency = 1
                    .Visible = Office.MsoTriState.msoFalse
            End Select

        End With

    End Function

    ''' <summary>
    ''' Adds 1 to the width or height when the matching correction ratio is below 1. For example, a
    ''' ratio X of 0.98 turns W = 40 into 41, while H stays the same if the Y ratio is 1 or more.
    ''' </summary>
    Private Sub SetExcelSaveTextBoxSizeAdjust(ByRef W As Single, ByRef H As Single)

        If cPublicVar.m_ExcelWidthCorrectRatioX < 1 Then W = W + 1
        If cPublicVar.m_ExcelWidthCorrectRatioY < 1 Then H = H + 1

    End Sub

    ''' <summary>
    ''' For an object in a rotated group, returns a new object of the same kind built with the
    ''' cAlbumObjectArray copy routines, with the group rotation taken off. Ellipses, rectangles and
    ''' polygons also have their own rotation reduced by the group rotation.
    ''' </summary>
    Private Function GetReverseRotatedObject(ByVal mObj As Object, ByVal Index As Integer, ByVal PicNum As Integer, ByVal tmpObjectSelect As mObjectCommon.EnumObjectSelect) As Object

        Dim centerX As Single
        Dim centerY As Single
        Dim ObjGroup As cGroup
        Dim GroupObjNum As Integer
        Dim RetObj As Object

        GroupObjNum = mObj.GetGroupObjNum(0)
        ObjGroup = cAlbumObjectDraw.m_colGroup(Index).Item(CStr((PicNum - 1) * 1000 + GroupObjNum))
        ' Objects whose first group is missing or not rotated are returned as they are, without a
        ' copy.
        If ObjGroup Is Nothing Then Return (mObj)
        If ObjGroup.rotation = 0 Then Return (mObj)
        Call mGroupRotateAndMove.GetObjectCenter(ObjGroup, centerX, centerY, mObjectCommon.EnumObjectSelect.mm_Group)
        Select Case tmpObjectSelect
            Case mObjectCommon.EnumObjectSelect.mm_Ellipse
                RetObj = New cEllipse
                Call cAlbumObjectArray.cEllipseCopy(CType(mObj, cEllipse), RetObj)
                RetObj.rotation = RetObj.rotation - ObjGroup.rotation
                ' First moves the copy around the group centre by minus the group rotation, then
                ' turns it by the group rotation about its own new centre.
                Call mGroupRotateAndMove.RotateObjectAroundPoint(RetObj, -1 * ObjGroup.rotation, New System.Drawing.PointF(centerX, centerY), mObjectCommon.EnumObjectSelect.mm_Ellipse)
                Call mGroupRotateAndMove.GetObjectCenter(RetObj, centerX, centerY, mObjectCommon.EnumObjectSelect.mm_Ellipse)
                Call mGroupRotateAndMove.RotateObjectAroundPoint(RetObj, ObjGroup.rotation, New System.Drawing.PointF(centerX, centerY), mObjectCommon.EnumObjectSelect.mm_Ellipse)

            Case mObjectCommon.EnumObjectSelect.mm_Rect
                RetObj = New cRect
                Call cAlbumObjectArray.cRectCopy(CType(mObj, cRect), RetObj)
                RetObj.rotation = RetObj.rotation - ObjGroup.rotation
                Call mGroupRotateAndMove.RotateObjectAroundPoint(RetObj, -1 * ObjGroup.rotation, New System.Drawing.PointF(centerX, centerY), mObjectCommon.EnumObjectSelect.mm_Rect)
                Call mGroupRotateAndMove.GetObjectCenter(RetObj, centerX, centerY, mObjectCommon.EnumObjectSelect.mm_Rect)
                Call mGroupRotateAndMove.RotateObjectAroundPoint(RetObj, ObjGroup.rotation, New System.Drawing.PointF(centerX, centerY), mObjectCommon.EnumObjectSelect.mm_Rect)

			Case mObjectCommon.EnumObjectSelect.mm_Lead
                RetObj = New cLead
                Call cAlbumObjectArray.cLeadCopy(CType(mObj, cLead), RetObj)
				' Leads adjust Angle instead of rotation and only get the move around the group
				' centre.
				RetObj.Angle = RetObj.Angle - ObjGroup.rotation
				Call mGroupRotateAndMove.RotateObjectAroundPoint(RetObj, -1 * ObjGroup.rotation, New System.Drawing.PointF(centerX, centerY), mObjectCommon.EnumObjectSelect.mm_Lead)

			Case mObjectCommon.EnumObjectSelect.mm_Arrow, mObjectCommon.EnumObjectSelect.mm_Line
                RetObj = New cLine
                Call cAlbumObjectArray.cLineCopy(CType(mObj, cLine), RetObj)
				' Lines and arrows only get the move around the group centre; no rotation property
				' is changed.
				Call mGroupRotateAndMove.RotateObjectAroundPoint(RetObj, -1 * ObjGroup.rotation, New System.Drawing.PointF(centerX, centerY), mObjectCommon.EnumObjectSelect.mm_Line)

            Case mObjectCommon.EnumObjectSelect.mm_Polygon
                RetObj = New cPolygon
                Call cAlbumObjectArray.cPolygonCopy(CType(mObj, cPolygon), RetObj)
                RetObj.rotation = RetObj.rotation - ObjGroup.rotation
                Call mGroupRotateAndMove.RotateObjectAroundPoint(RetObj, -1 * ObjGroup.rotation, New System.Drawing.PointF(centerX, centerY), mObjectCommon.EnumObjectSelect.mm_Polygon)
                Call mGroupRotateAndMove.GetObjectCenter(RetObj, centerX, centerY, mObjectCommon.EnumObjectSelect.mm_Polygon)
                Call mGroupRotateAndMove.RotateObjectAroundPoint(RetObj, ObjGroup.rotation, New System.Drawing.PointF(centerX, centerY), mObjectCommon.EnumObjectSelect.mm_Polygon)

			Case Else
				' Any other object kind is returned unchanged.
				Return (mObj)
		End Select

        Return (RetObj)
    End Function

    ''' <summary>
    ''' Brings an angle in degrees into the range 0 to below 360 by repeated steps of 360. For
    ''' example, -30 becomes 330, and 725 becomes 365 and then 5.
    ''' </summary>
    Private Function GetDegree(ByVal rotation As Single) As Single

        Do Until rotation >= 0 And rotation < 360
            If rotation >= 360 Then
                rotation = rotation - 360
            ElseIf rotation < 0 Then
                rotation = rotation + 360
            End If
        Loop

        GetDegree = rotation
    End Function

    ''' <summary>
    ''' Returns the paper-size flag unchanged unless the roll or folder flag is set. When either is
    ''' set, a value of 1 maps to 0, 3 maps to 2, and any other value gives 0.
    ''' </summary>
    Public Function GetOrgPaperSize() As Integer

        GetOrgPaperSize = 0
        If cPrinterSetting.m_FlagPageRoll = False And cPrinterSetting.m_FlagPageFolder = False Then
            Return cPublicVar.m_FlagPaperSize
        End If

        If cPublicVar.m_FlagPaperSize = 1 Then
            GetOrgPaperSize = 0
        ElseIf cPublicVar.m_FlagPaperSize = 3 Then
            GetOrgPaperSize = 2
        End If
    End Function

End Module
