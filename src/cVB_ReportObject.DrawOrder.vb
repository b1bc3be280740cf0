' Works out the order in which one picture's shape objects are drawn into a report, then draws
' them one slot at a time. VBReportDrawObject sizes two parallel arrays from the picture's highest
' z-order. It fills them through cAlbumObjectDraw.MakeObjectDrawOrder, or through
' MakeVBReportObjectDrawOrder when Index is 0 and the picture holds alpha-blended objects. It then
' walks the slots from 0 upward, calling VBReportDrawObjectByZorder for each. Slot n holds the
' per-kind index and the kind of the object whose Zorder is n+1, so the lowest z-order is drawn
' first. GetVBReportPenStyle converts an object's pen style to the report library's shape line
' style.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.Office.Interop
Imports System.Reflection

Imports System.Management

Partial Module cVB_ReportObject
#Region "•`‰æ"
    ''' <summary>
    ''' Fills ObjectDrawOrderNum and ObjectDrawKind for picture PicNum by scanning, for each object
    ''' kind, the first collection of cAlbumObjectDraw, taking the count from the matching
    ''' cAlbumObjectArray entry at row 0. The target argument chooses which objects get a slot. With
    ''' the canvas target, lines, arrows, clip pictures, poles and leads are placed. With the
    ''' picture target, those kinds are skipped and text boxes and balloons are filtered by their
    ''' flags. Slots no object claims keep their previous contents, which is 0 for freshly
    ''' dimensioned arrays.
    ''' </summary>
    Private Sub MakeVBReportObjectDrawOrder(ByVal PicNum As Integer, ByVal ObjectDrawOrderNum() As Integer, _
                                ByVal ObjectDrawKind() As EnumObjectSelect, _
                                ByVal VBReportAlphaBlendTarget As EnumVBReportAlphaBlendTarget)
        ' Any error raised by a lookup, late-bound property read or array write is ignored, and
        ' execution continues with the next statement.
        On Error Resume Next

        Dim i As Integer
        Dim obj As Object
        Dim Zorder As Integer

        For i = 1 To cAlbumObjectArray.RectArray(0, PicNum)
            ' Keys reserve a block of 1000 per picture: PicNum 3 and i 5 give the key "2005".
            obj = cAlbumObjectDraw.m_colRect(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                ' Rectangles and ellipses pass True as the last argument; the three bracket kinds
                ' below pass False.
                SetObjectDrawOrderOnCaseHaveFlagTextBox(obj, i, ObjectDrawOrderNum, ObjectDrawKind, EnumObjectSelect.mm_Rect, VBReportAlphaBlendTarget, True)
                ' Resetting obj matters because a failed lookup on the next pass leaves obj
                ' untouched, so it stays Nothing and that object is skipped instead of re-using
                ' this one.
                obj = Nothing
            End If
        Next i

        For i = 1 To cAlbumObjectArray.BracketsArray(0, PicNum)
            obj = cAlbumObjectDraw.m_colBrackets(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                SetObjectDrawOrderOnCaseHaveFlagTextBox(obj, i, ObjectDrawOrderNum, ObjectDrawKind, EnumObjectSelect.mm_Brackets, VBReportAlphaBlendTarget, False)
                obj = Nothing
            End If
        Next i

        For i = 1 To cAlbumObjectArray.CurlyBraceArray(0, PicNum)
            obj = cAlbumObjectDraw.m_colCurlyBrace(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                SetObjectDrawOrderOnCaseHaveFlagTextBox(obj, i, ObjectDrawOrderNum, ObjectDrawKind, EnumObjectSelect.mm_CurlyBrace, VBReportAlphaBlendTarget, False)
                obj = Nothing
            End If
        Next i

        For i = 1 To cAlbumObjectArray.LeftBracketArray(0, PicNum)
            obj = cAlbumObjectDraw.m_colLeftBracket(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                SetObjectDrawOrderOnCaseHaveFlagTextBox(obj, i, ObjectDrawOrderNum, ObjectDrawKind, EnumObjectSelect.mm_LeftBracket, VBReportAlphaBlendTarget, False)
                obj = Nothing
            End If
        Next i

        For i = 1 To cAlbumObjectArray.LineArray(0, PicNum)
            obj = cAlbumObjectDraw.m_colLine(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                ' Lines get a slot only in the canvas pass; in the picture pass they are left out
                ' of the order.
                If VBReportAlphaBlendTarget = EnumVBReportAlphaBlendTarget.MM_AlphaBlendVBReportCanvas Then
                    Zorder = obj.Zorder
                    ' Zorder 5 writes slot 4; only the upper bound is checked against the array.
                    If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                        ObjectDrawOrderNum(Zorder - 1) = i
                        ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_Line
                    End If
                End If
                obj = Nothing
            End If
        Next i

        For i = 1 To cAlbumObjectArray.ArrowArray(0, PicNum)
            obj = cAlbumObjectDraw.m_colArrow(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                If VBReportAlphaBlendTarget = EnumVBReportAlphaBlendTarget.MM_AlphaBlendVBReportCanvas Then
                    Zorder = obj.Zorder
                    If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                        ObjectDrawOrderNum(Zorder - 1) = i
                        ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_Arrow
                    End If
                End If
                obj = Nothing
            End If
        Next i

        For i = 1 To cAlbumObjectArray.EllipseArray(0, PicNum)
            obj = cAlbumObjectDraw.m_colEllipse(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                SetObjectDrawOrderOnCaseHaveFlagTextBox(obj, i, ObjectDrawOrderNum, ObjectDrawKind, EnumObjectSelect.mm_Ellipse, VBReportAlphaBlendTarget, True)
                obj = Nothing
            End If
        Next i

        For i = 1 To cAlbumObjectArray.TateTextBoxArray(0, PicNum)
            obj = cAlbumObjectDraw.m_colTateTextBox(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                ' In the picture pass a vertical text box is placed only when FlagAlphaBlend is
                ' set; in every other pass it is always placed.
                If VBReportAlphaBlendTarget = EnumVBReportAlphaBlendTarget.MM_AlphaBlendPicture Then
                    If obj.FlagAlphaBlend Then
                        Zorder = obj.Zorder
                        If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                            ObjectDrawOrderNum(Zorder - 1) = i
                            ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_TateTextBox
                        End If
                    End If
                Else
                    Zorder = obj.Zorder
                    If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                        ObjectDrawOrderNum(Zorder - 1) = i
                        ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_TateTextBox
                    End If
                End If
                obj = Nothing
            End If
        Next i

        For i = 1 To cAlbumObjectArray.YokoTextBoxArray(0, PicNum)
            obj = cAlbumObjectDraw.m_colYokoTextBox(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                If VBReportAlphaBlendTarget = EnumVBReportAlphaBlendTarget.MM_AlphaBlendPicture Then
                    ' PicInfo And FlagBordered is evaluated first and then Or FlagAlphaBlend. A
                    ' non-zero result selects the box, so an alpha-blended box is always taken in
                    ' the picture pass.
                    If (obj.PicInfo And obj.FlagBordered) Or obj.FlagAlphaBlend Then
                        Zorder = obj.Zorder
                        If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                            ObjectDrawOrderNum(Zorder - 1) = i
                            ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_YokoTextBox
                        End If
                    End If
                Else
                    Zorder = obj.Zorder
                    If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                        ObjectDrawOrderNum(Zorder - 1) = i
                        ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_YokoTextBox
                    End If
                End If
                obj = Nothing
            End If
        Next i

        For i = 1 To cAlbumObjectArray.LineBalloonArray(0, PicNum)
            obj = cAlbumObjectDraw.m_colLineBalloon(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                ' Same rule as the vertical text box: in the picture pass the balloon is placed
                ' only when alpha-blended.
                If VBReportAlphaBlendTarget = EnumVBReportAlphaBlendTarget.MM_AlphaBlendPicture Then
                    If obj.FlagAlphaBlend Then
                        Zorder = obj.Zorder
                        If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                            ObjectDrawOrderNum(Zorder - 1) = i
                            ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_LineBalloon
                        End If
                    End If
                Else
                    Zorder = obj.Zorder
                    If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                        ObjectDrawOrderNum(Zorder - 1) = i
                        ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_LineBalloon
                    End If
                End If
                obj = Nothing
            End If
        Next i

        For i = 1 To cAlbumObjectArray.ClipPicArray(0, PicNum)
            obj = cAlbumObjectDraw.m_colClipPic(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                ' Clip pictures are ordered only for the canvas target.
                If VBReportAlphaBlendTarget = EnumVBReportAlphaBlendTarget.MM_AlphaBlendVBReportCanvas Then
                    Zorder = obj.Zorder
                    If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                        ObjectDrawOrderNum(Zorder - 1) = i
                        ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_ClipPic
                    End If
                End If
                obj = Nothing
            End If
        Next i

        For i = 1 To cAlbumObjectArray.PolygonArray(0, PicNum)
            obj = cAlbumObjectDraw.m_colPolygon(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                ' The two passes split polygon objects. The picture pass takes every mm_Polygon,
                ' plus any other freeform whose back colour is not transparent.
                If VBReportAlphaBlendTarget = EnumVBReportAlphaBlendTarget.MM_AlphaBlendPicture Then
                    If obj.FreeFormType = EnumFreeFormType.mm_Polygon Then
                        Zorder = obj.Zorder
                        If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                            ObjectDrawOrderNum(Zorder - 1) = i
                            ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_Polygon
                        End If
                    ElseIf obj.BackColorIndex <> PMColor.mm_TRANSPARENT Then
                        Zorder = obj.Zorder
                        If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                            ObjectDrawOrderNum(Zorder - 1) = i
                            ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_Polygon
                        End If
                    End If
                Else
                    ' The canvas pass takes only polylines with a transparent back colour, which
                    ' is exactly the case the picture pass leaves out for polylines.
                    If obj.FreeFormType = EnumFreeFormType.mm_PolyLine Then
                        If obj.BackColorIndex = PMColor.mm_TRANSPARENT Then
                            Zorder = obj.Zorder
                            If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                                ObjectDrawOrderNum(Zorder - 1) = i
                                ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_Polygon
                            End If
                        End If
                    End If
                End If

                obj = Nothing
            End If
        Next i

        For i = 1 To cAlbumObjectArray.PoleArray(0, PicNum)
            obj = cAlbumObjectDraw.m_colPole(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                ' Poles, like lines and arrows, are placed only for the canvas target.
                If VBReportAlphaBlendTarget = EnumVBReportAlphaBlendTarget.MM_AlphaBlendVBReportCanvas Then
                    Zorder = obj.Zorder
                    If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                        ObjectDrawOrderNum(Zorder - 1) = i
                        ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_Pole
                    End If
                End If
                obj = Nothing
            End If
        Next i

        For i = 1 To cAlbumObjectArray.LeadArray(0, PicNum)
            obj = cAlbumObjectDraw.m_colLead(0)(CStr((PicNum - 1) * 1000 + i))
            If obj Is Nothing Then
            Else
                ' Leads are placed only for the canvas target.
                If VBReportAlphaBlendTarget = EnumVBReportAlphaBlendTarget.MM_AlphaBlendVBReportCanvas Then
                    Zorder = obj.Zorder
                    If Zorder - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                        ObjectDrawOrderNum(Zorder - 1) = i
                        ObjectDrawKind(Zorder - 1) = EnumObjectSelect.mm_Lead
                    End If
                End If
                obj = Nothing
            End If
        Next i

    End Sub
#End Region

    ''' <summary>
    ''' Maps the object's PenStyle through an If chain. mm_PS_FLATDOT is returned as the raw enum
    ''' value 2 and mm_PS_NULL as 0. A style matching none of the branches reaches End Function and
    ''' returns the enum's default, 0.
    ''' </summary>
    Private Function GetVBReportPenStyle(ByVal cObject As Object) As XlsxReport.XLSX_SHAPELINESTYLE
        Dim result As Object
        ' result is declared Object, so each comparison below is evaluated late-bound against the
        ' cPenStyle constants.
        result = cObject.PenStyle
        If result = cPenStyle.mm_PS_SOLID Then
            Return XlsxReport.XLSX_SHAPELINESTYLE.XLSX_SHAPELINESTYLE_SOLID
        ElseIf result = cPenStyle.mm_PS_DOT Then
            Return XlsxReport.XLSX_SHAPELINESTYLE.XLSX_SHAPELINESTYLE_DOT
        ElseIf result = cPenStyle.mm_PS_FLATDOT Then
            Return CType(2, XlsxReport.XLSX_SHAPELINESTYLE)
        ElseIf result = cPenStyle.mm_PS_DASH Then
            Return XlsxReport.XLSX_SHAPELINESTYLE.XLSX_SHAPELINESTYLE_DASH
        ElseIf result = cPenStyle.mm_PS_DASHDOT Then
            Return XlsxReport.XLSX_SHAPELINESTYLE.XLSX_SHAPELINESTYLE_DASHDOT
        ElseIf result = cPenStyle.mm_PS_NULL Then
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Draws every object of picture PicNum in ascending z-order, passing ColObject, RowObject and
    ''' the optional Xorg and Yorg offsets to each per-object draw call.
    ''' </summary>
    Public Sub VBReportDrawObject(ByVal Index As Integer, ByVal ColObject As Integer, ByVal RowObject As Integer, _
                               ByVal PicNum As Integer, Optional ByVal Xorg As Single = 0, _
                               Optional ByVal Yorg As Single = 0)


        Dim i As Integer
        Dim MaxZorder As Integer

        'Check to see if object exists.
        If cPrinterSetting.m_FlagPrintFolderSelect = False Then
            ' Nothing is drawn unless the printer setting's folder-select flag is set.
            Exit Sub
        End If
        ' Leaves early when the picture has no objects for this Index.
        If Not cAlbumObjectDraw.IsObjectExists(Index, PicNum) Then
            Exit Sub
        End If

        ' The highest z-order sets the size of both order arrays, one slot per z-order value.
        MaxZorder = cAlbumObjectDraw.GetMaxZorder(Index, PicNum)

        ' A maximum below 1 means nothing to order, so the arrays below always have at least one
        ' slot.
        If MaxZorder < 1 Then
            Exit Sub
        End If

        ' With MaxZorder 4 both arrays run from 0 to 3, and slot k describes the object with
        ' Zorder k+1.
        Dim ObjectDrawOrderNum(MaxZorder - 1) As Integer
        Dim ObjectDrawKind(MaxZorder - 1) As EnumObjectSelect

        ' Only Index 0 can take the alpha-blend path; for any other Index the general ordering
        ' routine is always used.
        If Index = 0 Then
            If PicIncludeAlphaBlendObject(0, PicNum, cPrinterSetting.vbReportOutPut.MM_Preview) = False Then
                cAlbumObjectDraw.MakeObjectDrawOrder(Index, PicNum, ObjectDrawOrderNum, ObjectDrawKind)
            Else
                ' When the preview output contains alpha-blended objects, this draw uses the
                ' canvas-target subset from MakeVBReportObjectDrawOrder instead of the full order.
                MakeVBReportObjectDrawOrder(PicNum, ObjectDrawOrderNum, ObjectDrawKind, EnumVBReportAlphaBlendTarget.MM_AlphaBlendVBReportCanvas)
            End If
        Else
            cAlbumObjectDraw.MakeObjectDrawOrder(Index, PicNum, ObjectDrawOrderNum, ObjectDrawKind)
        End If

        ' Every slot is visited, including ones no object filled, which reach
        ' VBReportDrawObjectByZorder with a per-kind index of 0 and the default kind.
        For i = 0 To MaxZorder - 1
            VBReportDrawObjectByZorder(Index, ColObject, RowObject, PicNum, ObjectDrawOrderNum(i), ObjectDrawKind(i), Xorg, Yorg)
        Next
    End Sub

End Module
