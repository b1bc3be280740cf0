' Recreates one stored album drawing object as native shapes on the active sheet of an Excel
' workbook, picking the object by type, picture number and drawing-order position. Each branch
' scales the stored coordinates by CPixelToMillX or CPixelToMillY and passes them through
' ExcelSaveObjectPositioning. It then adds Xorg or Yorg and divides by ExcelRowFactor before
' creating the shape. Each new shape is selected first, because the styling steps reach it through
' xlApp.Selection, and its name is handed to SetObjectNameCandidateArray. Composite objects (pole
' bands, lead text with lines) are grouped from collected shape names. Option Strict Off lets the
' many members called on Object-typed variables resolve at run time.
Option Strict Off
Option Explicit On

Imports IxvoRia.cPrintPreviewEx
Imports IxvoRia.mObjectCommon
Imports IxvoRia.cPrinterSetting
Imports System.IO
Imports IxvoRia.mPolygonObject
Imports IxvoRia.mLeadObject
Imports Office
Partial Module cExcelObjectDraw

    ''' <summary>
    ''' Draws only the object whose number equals DrawOrderNum. Every case loops from 1 to the
    ''' stored count for picture PicNum but acts only when the counter matches, so a DrawOrderNum
    ''' outside that range draws nothing and leaves the sheet unchanged. Index chooses the
    ''' page-level collections and also the scaling source: for 0 the frame size from
    ''' GetAlbumPictureSize, otherwise the cPrintPreviewEx scale factors. ColObjectWidth and
    ''' RowObjectHeight describe the target cell area and are passed on to every positioning call.
    ''' </summary>
    Private Sub ExcelDrawObjectByZorderForAfterExcel2007(ByVal Index As Integer, ByVal PageNum As Integer, ByVal Xorg As Single, ByVal Yorg As Single, ByVal ColObjectWidth As Single, ByVal RowObjectHeight As Single, ByVal PicNum As Integer, ByVal DrawOrderNum As Integer, ByVal ObjectType As EnumObjectSelect, ByVal xlBook As Excel.Workbook)
        Dim Width As Single
        Dim Height As Single
        Dim ratio As Single
        ' Filled only when Index is 0, yet it is passed to every ExcelSaveObjectPositioning call.
        ' On other pages it keeps its default empty size. The polygon fallback divides by it only
        ' on the Index 0 path.
        Dim m_OrgFrameSize As SizeF
        Dim m_OrgTBSizeF As Size
        Dim SaveLeft As Single
        Dim SaveRight As Single
        Dim SaveTop As Single
        Dim SaveBottom As Single
        ' Collects the names of the shapes that make up one pole so they can be grouped at the end
        ' of the Pole case. Each new name is appended by growing the array by one element with
        ' ReDim Preserve.
        Dim DefaultObjectGroup() As Object
        Dim RotX As Single
        Dim RotY As Single
        Dim RectF As RectangleF
        Dim DrawRatio As Single
        Dim ojbRange As Object
        Dim Degree As Single
        Dim PolyLineType As MsoSegmentType
        Dim i As Integer
        Dim JointStartX As Single
        Dim JointStartY As Single
        Dim ItmsX As Single
        Dim ItmsY As Single
        Dim j As Integer
        Dim m As Integer
        Dim objNum As Integer
        Dim ratio2 As Single
        Dim pX As Single
        Dim pY As Single
        Dim pX_P1 As Single
        Dim pY_P1 As Single
        Dim PoleW2 As Single
        Dim freeFormObj As Object = Nothing
        Dim objX As Single
        Dim objY As Single
        Dim fileName As String
        Dim ClipPath As String
        Dim SheetObj As Object
        Dim adjValues As Object
        Dim xlApp As Excel.Application
        Dim FontObj As Object
        Dim FillObj As Object
        Dim Line As Object
        Dim SelObj As Object
        Dim Drawobj As Object
        Dim SelRangeObj As Object
        Dim ShapesClass As Excel.Shapes
        Dim TextFrame2Obj As Object
        Dim TmpDistX As Single
        Dim MeasureGroupId As Integer
        Dim OrgPaperSize As Integer
        Dim firstLeft As Single
        Dim firstTop As Single
        Dim JointMiddleX As Single
        Dim JointMiddleY As Single
        Dim ForeColorIdx As Integer
        Dim LineWeightIdx As Single
        Dim PenStyleIndex As Integer
        Dim FillForeColorIdx As Integer
        Dim FillBackColorIdx As Integer
        Dim LeftRectW As Single
        Dim Pidx As Integer
        Dim Dist As Single
        Dim ExDistance As Single
        Dim PoleW As Single
        Dim PoleAngle As Double
        Dim tempPoint As PointF
        ' In the Pole case this holds the on-sheet distance between the two pole end points, not a
        ' count.
        Dim ObjectCount As Single
        Dim L1 As Single
        Dim L2 As Single
        Dim NewDistance As Single
        Dim newJointMiddleX As Single
        Dim newJointMiddleY As Single
        Dim newJointStartX As Single
        Dim newJointStartY As Single
        Dim FlipFlag As Boolean
        Dim tmpGroup1 As String
        Dim ObjArray() As Object
        Dim YokoGroupName As String
        Dim TateGroupName As String
        Dim TextGroupName As String
        Dim SpacerPoint As PointF
        Dim MinDistance As Single
        Dim angle2 As Double
        Dim currentDegree As Single
        Dim EndX As Single
        Dim EndY As Single
        Dim DistX As Single
        Dim OutputSpacer As Single
        Try
            ' Inset that keeps an auto-sized picture-information text box off the edges of its
            ' picture rectangle: three times CPixelToPointX, computed once per call.
            DrawRatio = 3.0! * CPixelToPointX
            '最初のページ時のみ配置座標
            If Index = 0 Then
                ' The paper-size argument depends on the two layout flags. m_FlagPaperSize is used
                ' when neither m_FlagPageFolder nor m_FlagPageRoll is set; otherwise 0 is passed.
                If m_FlagPageFolder = False And m_FlagPageRoll = False Then
                    GetAlbumPictureSize(PageNum, m_OrgFrameSize, m_FlagPaperSize, False)
                Else
                    GetAlbumPictureSize(PageNum, m_OrgFrameSize, 0, False)
                End If
            End If
            ' All shapes go to whichever sheet is active in the workbook's application, so the
            ' caller must activate the target sheet before calling this routine.
            xlApp = xlBook.Application
            SheetObj = xlApp.ActiveSheet
            ShapesClass = SheetObj.Shapes
            ' Every COM holder starts as Nothing. A later MRComObject call on a holder that the
            ' running branch never assigned therefore receives Nothing.
            SelRangeObj = Nothing
            Drawobj = Nothing
            SelObj = Nothing
            Line = Nothing
            FontObj = Nothing
            adjValues = Nothing
            TextFrame2Obj = Nothing
            FillObj = Nothing
            Select Case ObjectType
                Case EnumObjectSelect.mm_YokoTextBox
                    '横書きテキスト
                    objNum = cAlbumObjectArray.YokoTextBoxArray(Index, PicNum)
                    For i = 1 To objNum
                        If i = DrawOrderNum Then
                            ' Objects are keyed by picture and position: key = (PicNum − 1) × 1000
                            ' + i as text. Picture 3, object 2 gives "2002", so each picture's
                            ' objects occupy their own block of a thousand keys within the
                            ' collection for page Index.
                            ojbRange = m_colYokoTextBox(Index)(CStr((PicNum - 1) * 1000 + i))
                            ' Picture-information text boxes follow extra rules. Bordered ones are
                            ' skipped, and so are all of them while m_FlagSATUEIBIExcelSaveAsPic
                            ' is set. Continue For creates no shape and records no name for them.
                            If ojbRange.PicInfo Then
                                '警察用
                                If ojbRange.FlagBordered Then
                                    Continue For
                                End If
                                If m_FlagSATUEIBIExcelSaveAsPic = True Then
                                    Continue For
                                End If
                                '写植指定の場合
                                If ojbRange.AutoSize Then
                                    '実寸でのサイズを求める
                                    mYokoTextBoxDraw.GetTextBoxSize(ojbRange, ojbRange.RectFontSize, m_OrgTBSizeF, EnumObjectSelect.mm_YokoTextBox)
                                    Width = m_OrgTBSizeF.Width * CPixelToMillX
                                    Height = m_OrgTBSizeF.Height * CPixelToMillY
                                    ' Below font size 8 the measured width grows by 30 percent,
                                    ' for example 40 becomes 52, before positioning.
                                    If ojbRange.RectFontSize < 8 Then
                                        Width = Width + Width * 0.3
                                    End If
                                    pX = ojbRange.PL * CPixelToMillX
                                    pY = ojbRange.pT * CPixelToMillY
                                Else
                                    With ojbRange
                                        pX = .PL * CPixelToMillX
                                        pY = .pT * CPixelToMillY
                                        Width = .pw * CPixelToMillX
                                        Height = .ph * CPixelToMillY
                                    End With
                                End If
                                'Microsoftオートシェイプ
                                ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, Width, Height, ColObjectWidth, RowObjectHeight, True)
                            Else
                                With ojbRange
                                    pX = .PL * CPixelToMillX
                                    pY = .pT * CPixelToMillY
                                    Width = .pw * CPixelToMillX
                                    Height = .ph * CPixelToMillY
                                End With
                                '写植指定でない
                                ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, Width, Height, ColObjectWidth, RowObjectHeight, True)
                            End If
                            ' Conversion shared by every case: after positioning, the sheet origin
                            ' is added and all values are divided by ExcelRowFactor. With Xorg 50,
                            ' ExcelRowFactor 2 and a positioned pX of 30, the shape's left edge
                            ' becomes 50 + 15 = 65.
                            pX = Xorg + (pX) / ExcelRowFactor
                            pY = Yorg + (pY) / ExcelRowFactor
                            Width = Width / ExcelRowFactor
                            Height = Height / ExcelRowFactor

                            ' AddTextbox receives Width and Height as they stand after
                            ' SetExcelSaveTextBoxSizeAdjust. That call must therefore stay between
                            ' the conversion and the shape creation.
                            SetExcelSaveTextBoxSizeAdjust(Width, Height)
                            Drawobj = ShapesClass.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, pX, pY, Width, Height)
                            ' SetSelectedObjectAttributeAfterExcel2007 is given the stored object
                            ' and the workbook but not the new shape. Selecting the box first
                            ' makes it the current selection when the attributes are applied.
                            Drawobj.Select()
                            SetSelectedObjectAttributeAfterExcel2007(ojbRange, xlBook, EnumObjectSelect.mm_YokoTextBox)
                            ' Pairs the stored object with the name Excel assigned to the new
                            ' shape. Later code can then find the shape by that name.
                            SetObjectNameCandidateArray(ojbRange, Drawobj.Name)

                            ' The non-short-circuit And reads both properties. The block runs only
                            ' for picture-information boxes that are auto-sized, which are
                            ' re-sized and moved into a corner of their picture.
                            If ojbRange.PicInfo And ojbRange.AutoSize Then
                                'グループに対してはセットできないので
                                SelObj = xlApp.Selection
                                SelRangeObj = SelObj.ShapeRange
                                TextFrame2Obj = SelRangeObj.TextFrame2
                                ' Turning the text frame's AutoSize off before Width and Height
                                ' are written below keeps Excel from resizing the box to fit its
                                ' text afterwards.
                                TextFrame2Obj.AutoSize = CShort(MsoTriState.msoFalse)
                                MRComObject(TextFrame2Obj, False)

                                ' 方向
                                With Drawobj
                                    ' xlMoveAndSize ties the box to the cells beneath it, so it
                                    ' moves and resizes with them. The picture case below uses
                                    ' free floating instead.
                                    .Placement = Excel.XlPlacement.xlMoveAndSize
                                    ' The width Excel actually produced is read back and enlarged
                                    ' by a font-size factor. With m_FlagWow64bit set, sizes 6 and
                                    ' 7 use 1.2 and other sizes 1.16; otherwise 1.1 and 1.06. A
                                    ' 100-wide box at size 10 on the flag path becomes 116.
                                    Width = .Width
                                    If m_FlagWow64bit = True Then
                                        '６または７には
                                        Select Case ojbRange.RectFontSize
                                            Case 6, 7 : Width = Width * 1.2
                                            Case Else : Width = Width * 1.16
                                        End Select
                                    Else
                                        Select Case ojbRange.RectFontSize
                                            Case 6, 7 : Width = Width * 1.1
                                            Case Else : Width = Width * 1.06
                                        End Select
                                    End If

                                    Height = .Height
                                    'もともとある枠の部分
                                    RectF = ExcelGetPicRect(SheetObj, New RectangleF(Xorg, Yorg, ColObjectWidth / ExcelRowFactor, RowObjectHeight / ExcelRowFactor))
                                    ' SATUEIBIArrangeIndex picks the corner. The horizontal
                                    ' position is inset by DrawRatio; bottom placements are also
                                    ' inset vertically, while top placements sit on the top edge.
                                    ' With rectangle left 100, width 200, box width 50 and
                                    ' DrawRatio 2, MM_RightDown gives pX = 248. Any other index
                                    ' keeps the converted stored position.
                                    Select Case ojbRange.SATUEIBIArrangeIndex
                                        Case cAlbumObjectDraw.SATUEIBIArrange.MM_LeftDown
                                            pX = RectF.Left + DrawRatio
                                            pY = RectF.Top + RectF.Height - Height - DrawRatio
                                        Case cAlbumObjectDraw.SATUEIBIArrange.MM_LeftUp
                                            pX = RectF.Left + DrawRatio
                                            pY = RectF.Top
                                        Case cAlbumObjectDraw.SATUEIBIArrange.MM_RightDown
                                            pX = RectF.Left + RectF.Width - Width - DrawRatio
                                            pY = RectF.Top + RectF.Height - Height - DrawRatio
                                        Case cAlbumObjectDraw.SATUEIBIArrange.MM_RightUp
                                            pX = RectF.Left + RectF.Width - Width - DrawRatio
                                            pY = RectF.Top
                                    End Select
                                    .Left = pX
                                    .Top = pY
                                    .Width = Width
                                    .Height = Height
                                End With
                            End If

                            ' When the auto-size block did not run, SelRangeObj and SelObj still
                            ' hold Nothing at this point.
                            MRComObject(SelRangeObj, False)
                            MRComObject(SelObj, False)
                            MRComObject(Drawobj, False)
                            ojbRange = Nothing
                        End If
                    Next
                ' Vertical text boxes take the plain text-box path: stored PL/pT/pw/ph,
                ' positioning, conversion and size adjustment. Picture-information and auto-size
                ' rules do not apply here.
                Case EnumObjectSelect.mm_TateTextBox
                    '縦書きテキスト
                    objNum = cAlbumObjectArray.TateTextBoxArray(Index, PicNum)
                    For i = 1 To objNum
                        If i = DrawOrderNum Then
                            ojbRange = m_colTateTextBox(Index)(CStr((PicNum - 1) * 1000 + i))
                            With ojbRange
                                pX = .PL * CPixelToMillX
                                pY = .pT * CPixelToMillY
                                Width = .pw * CPixelToMillX
                                Height = .ph * CPixelToMillY
                            End With
                            'Microsoftオートシェイプ
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, Width, Height, ColObjectWidth, RowObjectHeight, True)
                            pX = Xorg + (pX) / ExcelRowFactor
                            pY = Yorg + (pY) / ExcelRowFactor
                            Width = Width / ExcelRowFactor
                            Height = Height / ExcelRowFactor
                            SetExcelSaveTextBoxSizeAdjust(Width, Height)
                            ' msoTextOrientationVerticalFarEast makes the box lay out its text in
                            ' vertical East Asian writing direction. Otherwise the call matches
                            ' the horizontal case.
                            Drawobj = ShapesClass.AddTextbox(Office.MsoTextOrientation.msoTextOrientationVerticalFarEast, pX, pY, Width, Height)
                            Drawobj.Select()
                            SetSelectedObjectAttributeAfterExcel2007(ojbRange, xlBook, EnumObjectSelect.mm_TateTextBox)
                            SetObjectNameCandidateArray(ojbRange, Drawobj.Name)
                            MRComObject(Drawobj, False)
                            ojbRange = Nothing
                        End If
                    Next
                Case EnumObjectSelect.mm_Ellipse
                    '楕円
                    objNum = cAlbumObjectArray.EllipseArray(Index, PicNum)
                    For i = 1 To objNum
                        If i = DrawOrderNum Then
                            ojbRange = m_colEllipse(Index)(CStr((PicNum - 1) * 1000 + i))
                            ' Objects that belong to a group are replaced by the object
                            ' GetReverseRotatedObject returns. The coordinates and rotation read
                            ' below come from that object rather than from the collection entry.
                            If ojbRange.FlagGrouped Then
                                ojbRange = GetReverseRotatedObject(ojbRange, Index, PicNum, EnumObjectSelect.mm_Ellipse)
                            End If
                            With ojbRange
                                pX = .PX1 * CPixelToMillX
                                pY = .PY1 * CPixelToMillY
                                Width = (.pX2 - .PX1) * CPixelToMillX
                                Height = (.pY2 - .PY1) * CPixelToMillY
                                ' The stored rotation is in radians and is converted to degrees
                                ' before GetDegree; π/2 becomes 90. The same conversion is used by
                                ' the rectangle and polygon cases.
                                Degree = GetDegree(.rotation * 180 / Math.PI)
                            End With
                            'Microsoftオートシェイプ
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, Width, Height, ColObjectWidth, RowObjectHeight, True)
                            pX = Xorg + (pX) / ExcelRowFactor
                            pY = Yorg + (pY) / ExcelRowFactor
                            Width = Width / ExcelRowFactor
                            Height = Height / ExcelRowFactor
                            ' Only shapes that show text have their size passed through
                            ' SetExcelSaveTextBoxSizeAdjust. Shapes without text keep the
                            ' converted stored size exactly.
                            If ojbRange.FlagTextBoxShow Then
                                SetExcelSaveTextBoxSizeAdjust(Width, Height)
                            End If
                            Drawobj = ShapesClass.AddShape(MsoAutoShapeType.msoShapeOval, pX, pY, Width, Height)
                            Drawobj.Select()
                            SelObj = xlApp.Selection
                            SelRangeObj = SelObj.ShapeRange
                            ' 方向
                            SelRangeObj.IncrementRotation(Degree)
                            MRComObject(SelRangeObj, False)
                            MRComObject(SelObj, False)

                            ' Attributes are applied after the rotation, while the oval is still
                            ' the current selection. Its name is then recorded before the
                            ' references are released.
                            SetSelectedObjectAttributeAfterExcel2007(ojbRange, xlBook, EnumObjectSelect.mm_Ellipse)
                            SetObjectNameCandidateArray(ojbRange, Drawobj.Name)
                            MRComObject(Drawobj, False)
                            ojbRange = Nothing
                        End If
                    Next
                Case EnumObjectSelect.mm_Rect
                    '四角形
                    objNum = cAlbumObjectArray.RectArray(Index, PicNum)
                    For i = 1 To objNum
                        If i = DrawOrderNum Then
                            ' Same flow as the ellipse case: grouped objects are reverse-rotated,
                            ' the box comes from PX1..pY2 and the rotation is added after
                            ' creation. Only the shape type differs.
                            ojbRange = m_colRect(Index)(CStr((PicNum - 1) * 1000 + i))
                            If ojbRange.FlagGrouped Then
                                ojbRange = GetReverseRotatedObject(ojbRange, Index, PicNum, EnumObjectSelect.mm_Rect)
                            End If
                            With ojbRange
                                pX = .PX1 * CPixelToMillX
                                pY = .PY1 * CPixelToMillY
                                Width = (.pX2 - .PX1) * CPixelToMillX
                                Height = (.pY2 - .PY1) * CPixelToMillY
                                Degree = GetDegree(.rotation * 180 / Math.PI)
                            End With
                            'Microsoftオートシェイプ
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, Width, Height, ColObjectWidth, RowObjectHeight, True)
                            pX = Xorg + (pX) / ExcelRowFactor
                            pY = Yorg + (pY) / ExcelRowFactor
                            Width = Width / ExcelRowFactor
                            Height = Height / ExcelRowFactor
                            If ojbRange.FlagTextBoxShow Then
                                SetExcelSaveTextBoxSizeAdjust(Width, Height)
                            End If
                            Drawobj = ShapesClass.AddShape(MsoAutoShapeType.msoShapeRectangle, pX, pY, Width, Height)
                            Drawobj.Select()
                            SelObj = xlApp.Selection
                            SelRangeObj = SelObj.ShapeRange
                            ' 方向
                            SelRangeObj.IncrementRotation(Degree)
                            MRComObject(SelRangeObj, False)
                            MRComObject(SelObj, False)

                            SetSelectedObjectAttributeAfterExcel2007(ojbRange, xlBook, EnumObjectSelect.mm_Rect)
                            SetObjectNameCandidateArray(ojbRange, Drawobj.Name)
                            MRComObject(Drawobj, False)
                            ojbRange = Nothing
                        End If
                    Next
                ' Double brackets and the braces below are drawn without rotation and without the
                ' FlagGrouped replacement that the ellipse and rectangle cases perform.
                Case EnumObjectSelect.mm_Brackets
                    objNum = cAlbumObjectArray.BracketsArray(Index, PicNum)
                    For i = 1 To objNum
                        If i = DrawOrderNum Then
                            ojbRange = m_colBrackets(Index)(CStr((PicNum - 1) * 1000 + i))
                            With ojbRange
                                pX = .PX1 * CPixelToMillX
                                pY = .PY1 * CPixelToMillY
                                Width = (.pX2 - .PX1) * CPixelToMillX
                                Height = (.pY2 - .PY1) * CPixelToMillY
                            End With
                            'Microsoftオートシェイプ
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, Width, Height, ColObjectWidth, RowObjectHeight, True)
                            pX = Xorg + (pX) / ExcelRowFactor
                            pY = Yorg + (pY) / ExcelRowFactor
                            Width = Width / ExcelRowFactor
                            Height = Height / ExcelRowFactor
                            If ojbRange.FlagTextBoxShow Then
                                SetExcelSaveTextBoxSizeAdjust(Width, Height)
                            End If
                            ' msoShapeDoubleBracket encloses the whole box with a bracket on each
                            ' side. Attributes come from the same selection-based call as the
                            ' other shapes.
                            Drawobj = ShapesClass.AddShape(MsoAutoShapeType.msoShapeDoubleBracket, pX, pY, Width, Height)
                            Drawobj.Select()
                            SetSelectedObjectAttributeAfterExcel2007(ojbRange, xlBook, EnumObjectSelect.mm_Brackets)
                            SetObjectNameCandidateArray(ojbRange, Drawobj.Name)
                            MRComObject(Drawobj, False)
                            ojbRange = Nothing
                        End If
                    Next
                Case EnumObjectSelect.mm_CurlyBrace
                    objNum = cAlbumObjectArray.CurlyBraceArray(Index, PicNum)
                    For i = 1 To objNum
                        If i = DrawOrderNum Then
                            ojbRange = m_colCurlyBrace(Index)(CStr((PicNum - 1) * 1000 + i))
                            With ojbRange
                                pX = .PX1 * CPixelToMillX
                                pY = .PY1 * CPixelToMillY
                                Width = (.pX2 - .PX1) * CPixelToMillX
                                Height = (.pY2 - .PY1) * CPixelToMillY
                            End With
                            'Microsoftオートシェイプ
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, Width, Height, ColObjectWidth, RowObjectHeight, True)
                            pX = Xorg + (pX) / ExcelRowFactor
                            pY = Yorg + (pY) / ExcelRowFactor
                            Width = Width / ExcelRowFactor
                            Height = Height / ExcelRowFactor
                            If ojbRange.FlagTextBoxShow Then
                                SetExcelSaveTextBoxSizeAdjust(Width, Height)
                            End If
                            ' msoShapeDoubleBrace draws a brace on each side of the box. Otherwise
                            ' this branch repeats the double-bracket flow step for step.
                            Drawobj = ShapesClass.AddShape(MsoAutoShapeType.msoShapeDoubleBrace, pX, pY, Width, Height)
                            Drawobj.Select()
                            SetSelectedObjectAttributeAfterExcel2007(ojbRange, xlBook, EnumObjectSelect.mm_CurlyBrace)
                            SetObjectNameCandidateArray(ojbRange, Drawobj.Name)
                            MRComObject(Drawobj, False)
                            ojbRange = Nothing
                        End If
                    Next
                Case EnumObjectSelect.mm_LeftBracket
                    '前括弧
                    objNum = cAlbumObjectArray.LeftBracketArray(Index, PicNum)
                    For i = 1 To objNum
                        If i = DrawOrderNum Then
                            ojbRange = m_colLeftBracket(Index)(CStr((PicNum - 1) * 1000 + i))
                            With ojbRange
                                pX = .PX1 * CPixelToMillX
                                pY = .PY1 * CPixelToMillY
                                ' When the bracket shows text, the width runs from PX1 to TX2
                                ' instead of to pX2. The shape's box then also spans the text
                                ' area, and the text size adjustment below applies.
                                If .FlagTextBoxShow = False Then
                                    Width = (.pX2 - .PX1) * CPixelToMillX
                                Else
                                    Width = (.TX2 - .PX1) * CPixelToMillX
                                End If

                                Height = (.pY2 - .PY1) * CPixelToMillY
                            End With
                            'Microsoftオートシェイプ
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, Width, Height, ColObjectWidth, RowObjectHeight, True)
                            pX = Xorg + (pX) / ExcelRowFactor
                            pY = Yorg + (pY) / ExcelRowFactor
                            Width = Width / ExcelRowFactor
                            Height = Height / ExcelRowFactor
                            If ojbRange.FlagTextBoxShow Then
                                SetExcelSaveTextBoxSizeAdjust(Width, Height)
                            End If
                            Drawobj = ShapesClass.AddShape(MsoAutoShapeType.msoShapeLeftBracket, pX, pY, Width, Height)
                            Drawobj.Select()
                            SetSelectedObjectAttributeAfterExcel2007(ojbRange, xlBook, EnumObjectSelect.mm_LeftBracket)
                            SetObjectNameCandidateArray(ojbRange, Drawobj.Name)
                            MRComObject(Drawobj, False)
                            ojbRange = Nothing
                        End If
                    Next
                Case EnumObjectSelect.mm_Arrow
                    '矢印
                    objNum = cAlbumObjectArray.ArrowArray(Index, PicNum)
                    For i = 1 To objNum
                        If i = DrawOrderNum Then
                            ojbRange = m_colArrow(Index)(CStr((PicNum - 1) * 1000 + i))
                            If ojbRange.FlagGrouped Then
                                ojbRange = GetReverseRotatedObject(ojbRange, Index, PicNum, EnumObjectSelect.mm_Arrow)
                            End If
                            With ojbRange
                                pX = .PX1 * CPixelToMillX
                                pY = .PY1 * CPixelToMillY
                                pX_P1 = .pX2 * CPixelToMillX
                                pY_P1 = .pY2 * CPixelToMillY
                            End With
                            'Microsoftオートシェイプ
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, pX_P1, pY_P1, ColObjectWidth, RowObjectHeight, False)
                            pX = Xorg + (pX) / ExcelRowFactor
                            pY = Yorg + (pY) / ExcelRowFactor
                            pX_P1 = Xorg + (pX_P1) / ExcelRowFactor
                            pY_P1 = Yorg + (pY_P1) / ExcelRowFactor
                            ' AddLine runs directly from the first to the second point, so no
                            ' rotation step is needed for lines.
                            Drawobj = ShapesClass.AddLine(pX, pY, pX_P1, pY_P1)
                            Drawobj.Select()
                            SelObj = xlApp.Selection
                            SelRangeObj = SelObj.ShapeRange
                            '対象となっているLINEオブジェクトの色
                            Line = SelRangeObj.Line
                            With Line
                                .Style = MsoLineStyle.msoLineSingle
                                ' Line styling: weight from retLineWeight for the stored index,
                                ' dash pattern from SetExcelPenStyle, colour from retColor for
                                ' LineColorIndex, and arrow heads from SetExcelArrowHead.
                                .Weight = mObjectDraw.retLineWeight(ojbRange.LineWeightIndex)
                                SetExcelPenStyle(Line, CType(ojbRange.PenStyle, cPenStyle), True)
                                FontObj = Line.ForeColor
                                FontObj.RGB = mObjectDraw.retColor(ojbRange.LineColorIndex)

                                SetExcelArrowHead(ojbRange, Line)
                                SetObjectNameCandidateArray(ojbRange, Drawobj.Name)
                            End With
                            ' The measure group number is looked up for every arrow but used only
                            ' for measured ones. ExcelArrowDrawMeasure adds extra shapes for those
                            ' from the converted end points, the loop counter i and MeasureObjNum.
                            MeasureGroupId = GetMeasureGroupNum(Index, PicNum, ojbRange)
                            If ojbRange.FlagMeasured Then
                                ExcelArrowDrawMeasure(Index, xlBook, ColObjectWidth, RowObjectHeight, m_OrgFrameSize, pX, pY, pX_P1, pY_P1, PicNum, MeasureGroupId, i, ojbRange.MeasureObjNum, True)
                            End If
                            MRComObject(Line, False)
                            MRComObject(FontObj, False)
                            MRComObject(Drawobj, False)
                            MRComObject(SelObj, False)
                            MRComObject(SelRangeObj, False)
                            ojbRange = Nothing
                        End If
                    Next
                Case EnumObjectSelect.mm_LineBalloon
                    objNum = cAlbumObjectArray.LineBalloonArray(Index, PicNum)
                    For i = 1 To objNum
                        If i = DrawOrderNum Then
                            ojbRange = m_colLineBalloon(Index)(CStr((PicNum - 1) * 1000 + i))
                            With ojbRange
                                pX = .PL * CPixelToMillX
                                pY = .pT * CPixelToMillY
                                Width = .pw * CPixelToMillX
                                Height = .ph * CPixelToMillY
                            End With
                            'Microsoftオートシェイプ
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, Width, Height, ColObjectWidth, RowObjectHeight, True)
                            pX = Xorg + (pX) / ExcelRowFactor
                            pY = Yorg + (pY) / ExcelRowFactor
                            Width = Width / ExcelRowFactor
                            Height = Height / ExcelRowFactor
                            SetExcelSaveTextBoxSizeAdjust(Width, Height)
                            ' msoShapeLineCallout3 is a box with an attached callout line. The box
                            ' is placed first, and the callout line is then shaped through the
                            ' Adjustments collection below.
                            Drawobj = ShapesClass.AddShape(Office.MsoAutoShapeType.msoShapeLineCallout3, pX, pY, Width, Height)
                            Drawobj.Select()

                            With ojbRange
                                ' ItmsX/ItmsY take the stored JointStart point, and
                                ' JointStartX/JointStartY take the stored JointMiddle point. In
                                ' the adjustments below, the former feeds items 1 and 2 and the
                                ' latter items 3 to 5.
                                ItmsX = .JointStartX * CPixelToMillX
                                ItmsY = .JointStartY * CPixelToMillY
                                JointStartX = .JointMiddleX * CPixelToMillX
                                JointStartY = .JointMiddleY * CPixelToMillY
                            End With
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, ItmsX, ItmsY, JointStartX, JointStartY, ColObjectWidth, RowObjectHeight, False)
                            ItmsX = Xorg + ItmsX / ExcelRowFactor
                            ItmsY = Yorg + ItmsY / ExcelRowFactor
                            JointStartX = Xorg + JointStartX / ExcelRowFactor
                            JointStartY = Yorg + JointStartY / ExcelRowFactor
                            ' Fixed horizontal offset of 5 stored units, converted like every
                            ' other length. It feeds adjustment item 6 in every quadrant branch.
                            TmpDistX = 5.0! * CPixelToMillX / ExcelRowFactor
                            adjValues = Drawobj.Adjustments
                            ' Adjustment values are fractions of the box size measured from its
                            ' top-left corner. With pY 100, Height 40 and ItmsY 160, (ItmsY − pY)
                            ' / Height is 1.5, a point 20 below the box. The branches choose the
                            ' quadrant of ItmsX/ItmsY relative to pX and pY. When either
                            ' coordinate equals pX or pY, no branch applies and Excel's default
                            ' adjustments remain.
                            If ItmsX < pX And ItmsY > pY Then
                                '１２の位置
                                'Item [値]:= 1 は、吹き出しから指定しない場合に省略可能です。それ以外は必須です。
                                'Item 値は第 1 吹き出しの場合は従属;第 2 以降は独立になります。
                                'その意味: 第 1 吹き出し直線の垂直座標
                                'X [値]:= 2 は、吹き出しから指定しない場合に省略可能です。それ以外は必須です。
                                'その意味: 第 1 吹き出し直線の水平座標
                                'Item [value]:= 3 は、吹き出しから指定しない場合に省略可能です。それ以外は必須です。
                                'その意味:第 1 吹き出し波線の垂直座標
                                'Item [ value ]:= 4 は、吹き出しが指定しない場合に省略可能です。それ以外は必須です。
                                'その意味:第 1 吹き出し波線の水平座標
                                'Item [ value ]:= 5 は、吹き出しが指定しない場合に省略可能です。それ以外は必須です。
                                'その意味:第 2 吹き出し直線の垂直座標
                                'Item [ value ]:= 6 は、吹き出しが指定しない場合に省略可能です。それ以外は必須です。
                                'その意味:第 2 吹き出し波線の垂直座標
                                With adjValues
                                    .Item(1) = (ItmsY - pY) / Height
                                    .Item(2) = -(pX - ItmsX) / Width
                                    .Item(3) = (JointStartY - pY) / Height
                                    .Item(4) = -(pX - JointStartX) / Width
                                    .Item(5) = (JointStartY - pY) / Height
                                    .Item(6) = -TmpDistX / Width
                                End With
                            ElseIf ItmsX < pX And ItmsY < pY Then
                                '９の位置
                                With adjValues
                                    .Item(1) = -(pY - ItmsY) / Height
                                    .Item(2) = -(pX - ItmsX) / Width
                                    .Item(3) = (JointStartY - pY) / Height
                                    .Item(4) = -(pX - JointStartX) / Width
                                    .Item(5) = (JointStartY - pY) / Height
                                    .Item(6) = -TmpDistX / Width
                                End With
                            ElseIf ItmsX > pX And ItmsY > pY Then
                                '３の位置
                                With adjValues
                                    .Item(1) = (ItmsY - pY) / Height
                                    ' For points to the right, horizontal values are measured from
                                    ' the right edge (pX + Width) and negated, and the shape is
                                    ' then flipped horizontally. With pX 100, Width 50 and ItmsX
                                    ' 180, item 2 becomes −(180 − 50 − 100) / 50 = −0.6.
                                    .Item(2) = -(ItmsX - Width - pX) / Width
                                    .Item(3) = (JointStartY - pY) / Height
                                    .Item(4) = -(JointStartX - Width - pX) / Width
                                    .Item(5) = (JointStartY - pY) / Height
                                    .Item(6) = -TmpDistX / Width
                                    Drawobj.Flip(MsoFlipCmd.msoFlipHorizontal)
                                End With
                            ElseIf ItmsX > pX And ItmsY < pY Then
                                '６の位置
                                With adjValues
                                    .Item(1) = -(pY - ItmsY) / Height
                                    .Item(2) = -(ItmsX - Width - pX) / Width
                                    .Item(3) = -(pY - JointStartY) / Height
                                    .Item(4) = -(JointStartX - Width - pX) / Width
                                    .Item(5) = (JointStartY - pY) / Height
                                    .Item(6) = -TmpDistX / Width
                                    Drawobj.Flip(MsoFlipCmd.msoFlipHorizontal)
                                End With
                            End If
                            MRComObject(adjValues, False)

                            ' The selection is read again after the adjustments and the flip; it
                            ' still holds the callout shape, whose outline is styled here.
                            SelObj = xlApp.Selection
                            SelRangeObj = SelObj.ShapeRange
                            '対象となっているLINEオブジェクトの色
                            Line = SelRangeObj.Line
                            With Line
                                .Style = MsoLineStyle.msoLineSingle
                                .Weight = mObjectDraw.retLineWeight(ojbRange.LineWeightIndex)
                                SetExcelPenStyle(Line, CType(ojbRange.PenStyle, cPenStyle), True)

                                FontObj = Line.ForeColor
                                FontObj.RGB = mObjectDraw.retColor(ojbRange.LineColorIndex)
                                SetExcelArrowHead(ojbRange, Line)
                            End With
                            ' Attributes are applied after the line styling, with the callout
                            ' still selected. Then its name is recorded.
                            SetSelectedObjectAttributeAfterExcel2007(ojbRange, xlBook, EnumObjectSelect.mm_LineBalloon)
                            SetObjectNameCandidateArray(ojbRange, Drawobj.Name)
                            MRComObject(Line, False)
                            MRComObject(FontObj, False)
                            MRComObject(Drawobj, False)
                            MRComObject(SelObj, False)
                            MRComObject(SelRangeObj, False)
                            ojbRange = Nothing
                        End If
                    Next
                Case EnumObjectSelect.mm_Line
                    ' Plain lines follow the arrow flow exactly, including the grouped-object
                    ' replacement, but never create measure shapes.
                    objNum = cAlbumObjectArray.LineArray(Index, PicNum)
                    For i = 1 To objNum
                        If i = DrawOrderNum Then
                            ojbRange = m_colLine(Index)(CStr((PicNum - 1) * 1000 + i))
                            If ojbRange.FlagGrouped Then
                                ojbRange = GetReverseRotatedObject(ojbRange, Index, PicNum, EnumObjectSelect.mm_Line)
                            End If
                            With ojbRange
                                pX = .PX1 * CPixelToMillX
                                pY = .PY1 * CPixelToMillY
                                pX_P1 = .pX2 * CPixelToMillX
                                pY_P1 = .pY2 * CPixelToMillY
                            End With
                            'Microsoftオートシェイプ
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, pX_P1, pY_P1, ColObjectWidth, RowObjectHeight, False)
                            pX = Xorg + (pX) / ExcelRowFactor
                            pY = Yorg + (pY) / ExcelRowFactor
                            pX_P1 = Xorg + (pX_P1) / ExcelRowFactor
                            pY_P1 = Yorg + (pY_P1) / ExcelRowFactor
                            Drawobj = ShapesClass.AddLine(pX, pY, pX_P1, pY_P1)
                            Drawobj.Select()
                            SelObj = xlApp.Selection
                            SelRangeObj = SelObj.ShapeRange
                            '対象となっているLINEオブジェクトの色
                            Line = SelRangeObj.Line
                            With Line
                                .Style = MsoLineStyle.msoLineSingle
                                .Weight = mObjectDraw.retLineWeight(ojbRange.LineWeightIndex)
                                SetExcelPenStyle(Line, CType(ojbRange.PenStyle, cPenStyle), True)
                                FontObj = Line.ForeColor
                                FontObj.RGB = mObjectDraw.retColor(ojbRange.LineColorIndex)

                                SetExcelArrowHead(ojbRange, Line)
                            End With
                            SetObjectNameCandidateArray(ojbRange, Drawobj.Name)

                            MRComObject(Line, False)
                            MRComObject(FontObj, False)
                            MRComObject(Drawobj, False)
                            MRComObject(SelObj, False)
                            MRComObject(SelRangeObj, False)
                            ojbRange = Nothing
                        End If
                    Next
                Case EnumObjectSelect.mm_ClipPic
                    '参照ファイル
                    objNum = cAlbumObjectArray.ClipPicArray(Index, PicNum)
                    For i = 1 To objNum
                        If i = DrawOrderNum Then
                            ojbRange = m_colClipPic(Index)(CStr((PicNum - 1) * 1000 + i))
                            With ojbRange
                                'Clipdatumの場合は保存しない
                                If .Index = 1 Then
                                    ojbRange = Nothing
                                    Continue For
                                End If
                                pX = .PX1 * CPixelToMillX
                                pY = .PY1 * CPixelToMillY
                                Width = (.pX2 - .PX1) * CPixelToMillX
                                Height = (.pY2 - .PY1) * CPixelToMillY

                                ' When GetAlbumBKBoardLocation returns True, its SaveLeft,
                                ' SaveTop, SaveRight and SaveBottom replace the stored box; left
                                ' 10 and right 70 give width 60. On False the stored PX1..pY2 box
                                ' stays.
                                OrgPaperSize = GetOrgPaperSize()
                                If GetAlbumBKBoardLocation(PicNum, ojbRange, SaveLeft, SaveTop, SaveRight, SaveBottom, 0.0!, 0.0!, CPixelToMillX, OrgPaperSize) = True Then
                                    pX = SaveLeft
                                    pY = SaveTop
                                    Width = SaveRight - SaveLeft
                                    Height = SaveBottom - SaveTop
                                End If
                                fileName = .FileName
                            End With

                            ' The picture file is looked up under the album data folder plus
                            ' ClipFolder. A missing file produces no shape and no name
                            ' registration, and the loop simply moves on.
                            ClipPath = m_AlbumDataFolderPath & ClipFolder & fileName

                            If System.IO.File.Exists(ClipPath) = True Then
                                ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, Width, Height, ColObjectWidth, RowObjectHeight, True)
                                pX = Xorg + (pX) / ExcelRowFactor
                                pY = Yorg + (pY) / ExcelRowFactor
                                Width = Width / ExcelRowFactor
                                Height = Height / ExcelRowFactor
                                ' LinkToFile msoFalse with SaveWithDocument msoTrue embeds a copy
                                ' of the image in the workbook. The size passed here is the
                                ' converted stored box; the aspect lock is set only afterwards, so
                                ' it does not change that size.
                                Drawobj = ShapesClass.AddPicture(ClipPath, Office.MsoTriState.msoFalse, MsoTriState.msoTrue, pX, pY, Width, Height)
                                With Drawobj
                                    .Select()
                                    .LockAspectRatio = MsoTriState.msoTrue
                                    ' xlFreeFloating keeps the picture from moving or resizing
                                    ' with the cells, unlike the auto-sized text boxes.
                                    .Placement = Excel.XlPlacement.xlFreeFloating
                                End With
                                SelObj = xlApp.Selection
                                SelRangeObj = SelObj.ShapeRange
                                '対象となっているLINEオブジェクトの色
                                Line = SelRangeObj.Line
                                With Line
                                    .Style = MsoLineStyle.msoLineSingle
                                    .Weight = mObjectDraw.retLineWeight(ojbRange.LineWeightIndex)
                                    SetExcelPenStyle(Line, CType(ojbRange.PenStyle, cPenStyle), True)
                                    FontObj = Line.ForeColor
                                    FontObj.RGB = mObjectDraw.retColor(ojbRange.LineColorIndex)
                                End With

                                SetObjectNameCandidateArray(ojbRange, Drawobj.Name)

                                MRComObject(Line, False)
                                MRComObject(FontObj, False)
                                MRComObject(Drawobj, False)
                                MRComObject(SelObj, False)
                                MRComObject(SelRangeObj, False)
                            End If
                            ojbRange = Nothing
                        End If
                    Next
                Case EnumObjectSelect.mm_Polygon
                    '多角形
                    objNum = cAlbumObjectArray.PolygonArray(Index, PicNum)
                    For i = 1 To objNum
                        If i = DrawOrderNum Then
                            ojbRange = m_colPolygon(Index)(CStr((PicNum - 1) * 1000 + i))
                            If ojbRange.FlagGrouped Then
                                ojbRange = GetReverseRotatedObject(ojbRange, Index, PicNum, EnumObjectSelect.mm_Polygon)
                            End If
                            ' A polygon needs at least two points to form a segment. With zero or
                            ' one, the object is skipped and no shape or name is recorded.
                            If ojbRange.NumPoint <= 1 Then
                                Continue For
                            End If
                            Degree = GetDegree(ojbRange.rotation * 180 / Math.PI)
                            ' Segment type: closed polygons use straight segments, and polylines
                            ' use straight or curved segments by PolyLineType. Any other
                            ' combination jumps to the scaled path below with straight segments.
                            If ojbRange.FreeFormType = mPolygonObject.EnumFreeFormType.mm_Polygon Then
                                PolyLineType = MsoSegmentType.msoSegmentLine
                            ElseIf ojbRange.PolyLineType = mPolygonObject.EnumPolyLineType.mm_LineTypePolyLine Then
                                PolyLineType = MsoSegmentType.msoSegmentLine
                            ElseIf ojbRange.PolyLineType = mPolygonObject.EnumPolyLineType.mm_LineTypeCurve Then
                                PolyLineType = MsoSegmentType.msoSegmentCurve
                            Else
                                PolyLineType = MsoSegmentType.msoSegmentLine
                                GoTo NOTPOLYGON
                            End If
                            If PolyLineType = MsoSegmentType.msoSegmentLine Then
                                ' Straight-segment shapes for which PolygonIncludeMinDistance
                                ' reports True also take the scaled path. Curved shapes always use
                                ' the direct path.
                                If PolygonIncludeMinDistance(ojbRange) = True Then
                                    '小さいとき
                                    GoTo NOTPOLYGON
                                End If
                            End If

                            With ojbRange
                                pX = .PX(0) * CPixelToMillX
                                pY = .PY(0) * CPixelToMillY
                            End With
                            ' The first point goes into the box positions with zero size. Later
                            ' points go into the end-point positions next to Width and Height,
                            ' which are still zero because this case assigns neither before then.
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, 0, 0, ColObjectWidth, RowObjectHeight, False)
                            pX = Xorg + (pX) / ExcelRowFactor
                            pY = Yorg + (pY) / ExcelRowFactor
                            'Microsoftオートシェイプ

                            freeFormObj = ShapesClass.BuildFreeform(MsoEditingType.msoEditingAuto, pX, pY)

                            ' BuildFreeform starts at the first point. Each later point becomes a
                            ' node with the chosen segment type, and ConvertToShape turns the
                            ' finished builder into a shape on the sheet.
                            With freeFormObj
                                For j = 1 To ojbRange.NumPoint - 1
                                    pX = ojbRange.PX(j) * CPixelToMillX
                                    pY = ojbRange.PY(j) * CPixelToMillY
                                    ExcelSaveObjectPositioning(Index, m_OrgFrameSize, Width, Height, pX, pY, ColObjectWidth, RowObjectHeight, False)
                                    pX = Xorg + (pX) / ExcelRowFactor
                                    pY = Yorg + (pY) / ExcelRowFactor
                                    .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, pX, pY)
                                Next

                                ' A closing node back at point 0 is added for polygons and for
                                ' closed polylines, so the outline ends where it began. Open
                                ' polylines end at their last stored point.
                                If (ojbRange.FreeFormType = mPolygonObject.EnumFreeFormType.mm_Polygon) _
                                    Or (ojbRange.FreeFormType = mPolygonObject.EnumFreeFormType.mm_PolyLine And ojbRange.FlagClosedCurve) Then
                                    pX = ojbRange.PX(0) * CPixelToMillX
                                    pY = ojbRange.PY(0) * CPixelToMillY
                                    ExcelSaveObjectPositioning(Index, m_OrgFrameSize, Width, Height, pX, pY, ColObjectWidth, RowObjectHeight, False)
                                    pX = Xorg + (pX) / ExcelRowFactor
                                    pY = Yorg + (pY) / ExcelRowFactor
                                    .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, pX, pY)
                                End If

                                Drawobj = .ConvertToShape
                            End With
                            Drawobj.Select()
                            SelObj = xlApp.Selection
                            SelRangeObj = SelObj.ShapeRange
                            ' 方向
                            SelRangeObj.IncrementRotation(Degree)
                            ' The direct path skips the scaled construction and resumes at the
                            ' shared styling, with SelRangeObj already holding the new, rotated
                            ' shape.
                            GoTo NOTPOLYGON2

                            '通常
NOTPOLYGON:
                            ' Fit scale for this picture. On Index 0 it is the smaller of
                            ' ColObjectWidth / frame width and RowObjectHeight / frame height, so
                            ' 200/100 and 150/100 give 1.5. On other pages it is the smaller of
                            ' the two cPrintPreviewEx scale factors.
                            If Index = 0 Then
                                If ColObjectWidth / m_OrgFrameSize.Width < RowObjectHeight / m_OrgFrameSize.Height Then
                                    ratio2 = ColObjectWidth / m_OrgFrameSize.Width
                                Else
                                    ratio2 = RowObjectHeight / m_OrgFrameSize.Height
                                End If
                            ElseIf cPrintPreviewEx.MamezuAdjustScaleX < cPrintPreviewEx.MamezuAdjustScaleY Then
                                ratio2 = cPrintPreviewEx.MamezuAdjustScaleX
                            Else
                                ratio2 = cPrintPreviewEx.MamezuAdjustScaleY
                            End If

                            ' PoleW2 is reused here as a length: 3 (the square root of 9) times
                            ' CPixelToMillX and ratio2, divided by ExcelRowFactor.
                            PoleW2 = Math.Pow(9, 0.5) * CPixelToMillX * ratio2
                            PoleW2 /= ExcelRowFactor

                            ' The magnification is a multiple of 10 derived from MinPointDistance.
                            ' With MinPointDistance 45 and PoleW2 2, 45 / 2 / 10 = 2.25 rounds up
                            ' to 3, so ratio is 30. A zero or negative result still gives 10.
                            ratio = Math.Ceiling(MinPointDistance / PoleW2 / 10.0!)
                            If ratio <= 0 Then
                                ratio = 1
                            End If
                            ratio *= 10.0!

                            ' objX/objY are the top-left of the object's stored rectangle, scaled
                            ' like the page (frame fit on Index 0, preview scale elsewhere) and
                            ' divided by ExcelRowFactor. They are the fixed point of the
                            ' magnification.
                            With ojbRange
                                pX = .PX(0) * CPixelToMillX
                                pY = .PY(0) * CPixelToMillY
                                If Index = 0 Then
                                    objX = .Rect_tlX * CPixelToMillX * ColObjectWidth / m_OrgFrameSize.Width / ExcelRowFactor
                                    objY = .Rect_tlY * CPixelToMillY * RowObjectHeight / m_OrgFrameSize.Height / ExcelRowFactor
                                Else
                                    objX = .Rect_tlX * CPixelToMillX * cPrintPreviewEx.MamezuAdjustScaleX / ExcelRowFactor
                                    objY = .Rect_tlY * CPixelToMillY * cPrintPreviewEx.MamezuAdjustScaleY / ExcelRowFactor
                                End If
                            End With
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, 0, 0, ColObjectWidth, RowObjectHeight, False)
                            ' Each point is pushed away from (Xorg + objX, Yorg + objY) by ratio,
                            ' so a point 2 to the right of it with ratio 30 lands 60 to the right.
                            ' The freeform is built ratio times too large and shrunk afterwards.
                            pX = Xorg + objX + (pX / ExcelRowFactor - objX) * ratio
                            pY = Yorg + objY + (pY / ExcelRowFactor - objY) * ratio

                            firstLeft = pX
                            firstTop = pY
                            freeFormObj = ShapesClass.BuildFreeform(MsoEditingType.msoEditingAuto, pX, pY)

                            With freeFormObj
                                For j = 1 To ojbRange.NumPoint - 1
                                    pX = ojbRange.PX(j) * CPixelToMillX
                                    pY = ojbRange.PY(j) * CPixelToMillY
                                    ExcelSaveObjectPositioning(Index, m_OrgFrameSize, Width, Height, pX, pY, ColObjectWidth, RowObjectHeight, False)
                                    pX = Xorg + (objX) + (pX / ExcelRowFactor - objX) * ratio
                                    pY = Yorg + (objY) + (pY / ExcelRowFactor - objY) * ratio
                                    .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, pX, pY)
                                    firstLeft = pX
                                    firstTop = pY
                                Next

                                If (ojbRange.FreeFormType = mPolygonObject.EnumFreeFormType.mm_Polygon) _
                                    Or (ojbRange.FreeFormType = mPolygonObject.EnumFreeFormType.mm_PolyLine And ojbRange.FlagClosedCurve) Then
                                    pX = ojbRange.PX(0) * CPixelToMillX
                                    pY = ojbRange.PY(0) * CPixelToMillY
                                    ExcelSaveObjectPositioning(Index, m_OrgFrameSize, Width, Height, pX, pY, ColObjectWidth, RowObjectHeight, False)
                                    pX = Xorg + (objX) + (pX / ExcelRowFactor - objX) * ratio
                                    pY = Yorg + (objY) + (pY / ExcelRowFactor - objY) * ratio
                                    .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, pX, pY)
                                End If

                                Drawobj = .ConvertToShape
                            End With
                            Drawobj.Select()
                            SelObj = xlApp.Selection
                            ' Scaling width and height by 1 / ratio from the top-left returns the
                            ' shape to its intended size. Rotation is applied only after the
                            ' shrink, matching the direct path.
                            SelRangeObj = SelObj.ShapeRange

                            ' 方向
                            SelRangeObj.ScaleWidth((1.0! / ratio), MsoTriState.msoFalse, MsoScaleFrom.msoScaleFromTopLeft)
                            SelRangeObj.ScaleHeight((1.0! / ratio), MsoTriState.msoFalse, MsoScaleFrom.msoScaleFromTopLeft)
                            SelRangeObj.IncrementRotation(Degree)

                            '対象となっているLINEオブジェクトの色
NOTPOLYGON2:

                            ' Both polygon paths meet here with SelRangeObj holding the selected
                            ' freeform. Line and fill are set the same way for both.
                            Line = SelRangeObj.Line

                            With Line
                                .Style = MsoLineStyle.msoLineSingle
                                .Weight = mObjectDraw.retLineWeight(ojbRange.LineWeightIndex)
                                SetExcelPenStyle(Line, CType(ojbRange.PenStyle, cPenStyle), True)
                                FontObj = Line.ForeColor
                                FontObj.RGB = mObjectDraw.retColor(ojbRange.LineColorIndex)

                                ' Arrow heads are applied only to open polylines with a
                                ' transparent back colour. Polygons and closed or filled shapes
                                ' get none.
                                If ojbRange.FreeFormType = mPolygonObject.EnumFreeFormType.mm_PolyLine AndAlso (ojbRange.FlagClosedCurve = False And ojbRange.BackColorIndex = PMColor.mm_TRANSPARENT) Then
                                    SetExcelArrowHead(ojbRange, Line)
                                End If
                                MRComObject(FontObj, False)
                            End With
                            '塗り色
                            FillObj = SelRangeObj.Fill

                            '不透明にします。ただし、"Background1" (白) の場合は透過
                            FillObj.Solid()
                            FontObj = FillObj.ForeColor

                            ' A fill colour makes the fill opaque, or partly transparent by
                            ' GetExcelTransparency of AlphaBlendPercent when FlagAlphaBlend is
                            ' set. A transparent BackColorIndex keeps the solid fill but sets
                            ' Transparency to 1.
                            If ojbRange.BackColorIndex <> PMColor.mm_TRANSPARENT Then

                                FontObj.RGB = mObjectDraw.retColor(ojbRange.BackColorIndex)
                                If ojbRange.FlagAlphaBlend Then
                                    FillObj.Transparency = GetExcelTransparency(ojbRange.AlphaBlendPercent)
                                Else
                                    FillObj.Transparency = 0
                                End If
                            Else
                                FillObj.Transparency = 1
                            End If
                            SetObjectNameCandidateArray(ojbRange, Drawobj.Name)

                            ' Cleanup shared by both paths. freeFormObj has been assigned on
                            ' either path before it reaches MRComObject.
                            ojbRange = Nothing
                            MRComObject(FontObj, False)
                            MRComObject(FillObj, False)
                            MRComObject(Line, False)
                            MRComObject(freeFormObj, False)
                            MRComObject(Drawobj, False)
                            MRComObject(SelObj, False)
                            MRComObject(SelRangeObj, False)
                        End If
                    Next
                Case EnumObjectSelect.mm_Pole
                    ' Poles are drawn as a row of filled four-cornered bands along the line
                    ' between the two stored points, plus an optional outline, all grouped into
                    ' one shape. poleRect holds the current band's corners; poleBaseRect keeps the
                    ' whole pole's corners for the outline.
                    Dim poleRect(3) As PointF
                    Dim poleBaseRect(3) As PointF
                    objNum = cAlbumObjectArray.PoleArray(Index, PicNum)
                    For i = 1 To objNum
                        If i = DrawOrderNum Then
                            ojbRange = m_colPole(Index)(CStr((PicNum - 1) * 1000 + i))
                            PolyLineType = MsoSegmentType.msoSegmentLine
                            With ojbRange
                                L1 = .PX1 * CPixelToMillX
                                L2 = .PY1 * CPixelToMillY
                                ItmsX = .PX2 * CPixelToMillX
                                ItmsY = .PY2 * CPixelToMillY

                                ' A pole whose two points coincide has no direction or length and
                                ' is skipped without drawing or recording anything.
                                If L1 = ItmsX And L2 = ItmsY Then
                                    ojbRange = Nothing
                                    Continue For
                                End If

                                ForeColorIdx = mObjectDraw.retColor(.LineColorIndex)
                                PenStyleIndex = .PenStyle
                                LineWeightIdx = mObjectDraw.retLineWeight(.LineWeightIndex)
                                ' StartColorIndex 0 keeps the fore and back colours as stored. Any
                                ' other value swaps them, which changes the colour of the first
                                ' band and therefore the whole pattern.
                                If .StartColorIndex = 0 Then
                                    FillForeColorIdx = mObjectDraw.retColor(.PoleForeColorIndex)
                                    FillBackColorIdx = mObjectDraw.retColor(.PoleBackColorIndex)
                                Else
                                    FillBackColorIdx = mObjectDraw.retColor(.PoleForeColorIndex)
                                    FillForeColorIdx = mObjectDraw.retColor(.PoleBackColorIndex)
                                End If
                                Dist = .Distance
                                ExDistance = .ExcludedDistance
                                PoleW = .PoleWidth
                                PoleW2 = .PoleInterval
                            End With
                            ' Only the width is divided by ExcelRowFactor here. The end points are
                            ' converted after positioning, and the interval is rescaled below.
                            PoleW = PoleW / ExcelRowFactor

                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, L1, L2, ItmsX, ItmsY, ColObjectWidth, RowObjectHeight, False)
                            L1 = Xorg + (L1) / ExcelRowFactor
                            L2 = Yorg + (L2) / ExcelRowFactor
                            ItmsX = Xorg + (ItmsX) / ExcelRowFactor
                            ItmsY = Yorg + (ItmsY) / ExcelRowFactor

                            JointMiddleX = (L1 + ItmsX) / 2.0!
                            JointMiddleY = (L2 + ItmsY) / 2.0!

                            ' The pole length on the sheet; ends at (0,0) and (30,40) give 50.
                            ObjectCount = Math.Sqrt((L1 - ItmsX) * (L1 - ItmsX) + (L2 - ItmsY) * (L2 - ItmsY))

                            ' Interval and excluded distance are rescaled by the ratio of sheet
                            ' length to the stored Distance. With Distance 100, sheet length 50
                            ' and interval 20, the interval becomes 10.
                            PoleW2 *= ObjectCount / Dist
                            ExDistance *= ObjectCount / Dist

                            PoleAngle = mPoleObject.GetPoleAngle(L1, L2, ItmsX, ItmsY)

                            ' Band ends are slanted unless FlagEndRightAngle is set. The corners
                            ' on each side shift along the pole by ±LeftRectW = −PoleW / 2 ×
                            ' tan(PoleAngle), but only for angles within ±60°; steeper poles get
                            ' square ends. PoleW 4 at 45° gives LeftRectW −2.
                            If ojbRange.FlagEndRightAngle Then
                                LeftRectW = 0
                            Else
                                If PoleAngle >= -60 * CSng(Math.PI) / 180.0! And PoleAngle <= 60 * CSng(Math.PI) / 180.0! Then
                                    LeftRectW = -1 * PoleW / 2.0! * Math.Tan(PoleAngle)
                                Else
                                    LeftRectW = 0
                                End If
                            End If
                            ' NewDistance is the length of the first band. An excluded distance
                            ' shorter than one interval leaves the rest of that interval: interval
                            ' 20 with 5 excluded gives 15. Otherwise the excluded distance is
                            ' rounded up to a whole number of intervals and the difference is
                            ' taken: 55 excluded gives 3 × 20 − 55 = 5.
                            If ExDistance < PoleW2 Then
                                NewDistance = PoleW2 - ExDistance
                            Else
                                NewDistance = Math.Ceiling(ExDistance / PoleW2) * PoleW2 - ExDistance
                            End If
                            ' Number of full intervals after the first band. Length 100,
                            ' NewDistance 5 and interval 20 give Floor(95 / 20) = 4 middle bands,
                            ' and the last band covers what remains.
                            Pidx = CInt(Math.Floor((ObjectCount - NewDistance) / PoleW2))
                            '終点
                            objY = -ObjectCount / 2.0! - LeftRectW
                            objX = PoleW / 2.0!
                            mArrowObject.RotateXY(objY, objX, PoleAngle, RotX, RotY)
                            poleRect(0).X = RotX + JointMiddleX
                            poleRect(0).Y = RotY + JointMiddleY

                            objY = -ObjectCount / 2.0! + LeftRectW
                            objX = -PoleW / 2.0!
                            mArrowObject.RotateXY(objY, objX, PoleAngle, RotX, RotY)
                            poleRect(1).X = RotX + JointMiddleX
                            poleRect(1).Y = RotY + JointMiddleY

                            ' The first two corners are also the outline's corners at this end of
                            ' the pole.
                            poleBaseRect(0) = poleRect(0)
                            poleBaseRect(1) = poleRect(1)

                            '終了矩形
                            objY = -ObjectCount / 2.0! + NewDistance + LeftRectW
                            objX = -PoleW / 2.0!
                            mArrowObject.RotateXY(objY, objX, PoleAngle, RotX, RotY)
                            poleRect(2).X = RotX + JointMiddleX
                            poleRect(2).Y = RotY + JointMiddleY

                            objY = -ObjectCount / 2.0! + NewDistance - LeftRectW
                            objX = PoleW / 2.0!
                            mArrowObject.RotateXY(objY, objX, PoleAngle, RotX, RotY)
                            poleRect(3).X = RotX + JointMiddleX
                            poleRect(3).Y = RotY + JointMiddleY

                            ' Bands use the same magnify-then-shrink method as the polygon
                            ' fallback. GetTopLeftAndRatio supplies the anchor tempPoint and the
                            ' ratio used in the node coordinates. Each corner is placed ratio
                            ' times farther from tempPoint, and ScaleWidth and ScaleHeight by 1 /
                            ' ratio shrink the shape back.
                            tempPoint = GetTopLeftAndRatio(Index, poleRect, m_OrgFrameSize, ColObjectWidth, RowObjectHeight, ratio)

                            '終点矩形
                            freeFormObj = ShapesClass.BuildFreeform(MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(0).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(0).Y - tempPoint.Y) * ratio)
                            With freeFormObj
                                .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(1).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(1).Y - tempPoint.Y) * ratio)
                                .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(2).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(2).Y - tempPoint.Y) * ratio)
                                .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(3).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(3).Y - tempPoint.Y) * ratio)
                                .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(0).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(0).Y - tempPoint.Y) * ratio)

                                Drawobj = .ConvertToShape
                                ' Each band's shape name is appended to DefaultObjectGroup for the
                                ' final grouping step.
                                ReDim Preserve DefaultObjectGroup(GetUbound(DefaultObjectGroup, 0) + 1)
                                DefaultObjectGroup(GetUbound(DefaultObjectGroup, 0)) = Drawobj.Name
                            End With
                            Drawobj.Select()
                            SelObj = xlApp.Selection
                            SelRangeObj = SelObj.ShapeRange

                            ' 方向
                            SelRangeObj.ScaleWidth((1.0! / ratio), MsoTriState.msoFalse, MsoScaleFrom.msoScaleFromTopLeft)
                            SelRangeObj.ScaleHeight((1.0! / ratio), MsoTriState.msoFalse, MsoScaleFrom.msoScaleFromTopLeft)
                            '終了矩形の線
                            Line = SelRangeObj.Line
                            ' Bands carry no visible border. Only the separate outline shape below
                            ' draws a line around the pole.
                            With Line
                                .Style = MsoLineStyle.msoLineSingle
                                .Transparency = 1
                                .Visible = MsoTriState.msoFalse
                                MRComObject(FontObj, False)
                            End With
                            '終了矩形の塗り色

                            FillObj = SelRangeObj.Fill
                            '不透明にします。ただし、"Background1" (白) の場合は透過
                            FillObj.Solid()
                            ' A colour of −1 hides the fill instead of painting it. The first band
                            ' always takes FillForeColorIdx.
                            If FillForeColorIdx <> -1 Then
                                FillObj.Transparency = 0
                                FontObj = FillObj.ForeColor
                                FontObj.RGB = FillForeColorIdx
                            Else
                                FillObj.Visible = MsoTriState.msoFalse
                            End If
                            MRComObject(FontObj, False)
                            MRComObject(FillObj, False)
                            MRComObject(Line, False)
                            MRComObject(freeFormObj, False)
                            MRComObject(Drawobj, False)
                            MRComObject(SelObj, False)
                            MRComObject(SelRangeObj, False)

                            ' The far edge of one band becomes the near edge of the next, corner 3
                            ' to 0 and 2 to 1. Adjacent bands therefore share an edge with no gap
                            ' or overlap.
                            poleRect(0) = poleRect(3)
                            poleRect(1) = poleRect(2)
                            ' Middle bands start one interval apart from the end of the first
                            ' band. m runs to Pidx, so no middle band is drawn when Pidx is 0 or
                            ' negative.
                            For m = 1 To Pidx
                                objY = -ObjectCount / 2.0! + NewDistance + m * PoleW2 + LeftRectW
                                objX = -PoleW / 2.0!
                                mArrowObject.RotateXY(objY, objX, PoleAngle, RotX, RotY)
                                poleRect(2).X = RotX + JointMiddleX
                                poleRect(2).Y = RotY + JointMiddleY

                                objY = -ObjectCount / 2.0! + NewDistance + m * PoleW2 - LeftRectW
                                objX = PoleW / 2.0!
                                mArrowObject.RotateXY(objY, objX, PoleAngle, RotX, RotY)
                                poleRect(3).X = RotX + JointMiddleX
                                poleRect(3).Y = RotY + JointMiddleY

                                tempPoint = GetTopLeftAndRatio(Index, poleRect, m_OrgFrameSize, ColObjectWidth, RowObjectHeight, ratio)

                                freeFormObj = ShapesClass.BuildFreeform(MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(0).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(0).Y - tempPoint.Y) * ratio)
                                With freeFormObj
                                    .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(1).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(1).Y - tempPoint.Y) * ratio)
                                    .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(2).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(2).Y - tempPoint.Y) * ratio)
                                    .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(3).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(3).Y - tempPoint.Y) * ratio)
                                    .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(0).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(0).Y - tempPoint.Y) * ratio)

                                    Drawobj = .ConvertToShape
                                    ReDim Preserve DefaultObjectGroup(GetUbound(DefaultObjectGroup, 0) + 1)
                                    DefaultObjectGroup(GetUbound(DefaultObjectGroup, 0)) = Drawobj.Name
                                End With
                                Drawobj.Select()
                                SelObj = xlApp.Selection
                                SelRangeObj = SelObj.ShapeRange

                                ' 方向
                                SelRangeObj.ScaleWidth((1.0! / ratio), MsoTriState.msoFalse, MsoScaleFrom.msoScaleFromTopLeft)
                                SelRangeObj.ScaleHeight((1.0! / ratio), MsoTriState.msoFalse, MsoScaleFrom.msoScaleFromTopLeft)
                                Line = SelRangeObj.Line
                                With Line
                                    .Style = MsoLineStyle.msoLineSingle
                                    .Transparency = 1
                                    .Visible = MsoTriState.msoFalse
                                    MRComObject(FontObj, False)
                                End With
                                '矩形の塗り色
                                FillObj = SelRangeObj.Fill
                                '不透明にします。ただし、"Background1" (白) の場合は透過
                                FillObj.Solid()
                                ' Middle bands alternate colours: even m takes the fore colour and
                                ' odd m the back colour, so band 1 differs from the first band.
                                If m Mod 2 = 0 Then

                                    If FillForeColorIdx <> -1 Then
                                        FillObj.Transparency = 0
                                        FontObj = FillObj.ForeColor
                                        FontObj.RGB = FillForeColorIdx
                                    Else
                                        FillObj.Visible = MsoTriState.msoFalse
                                    End If
                                Else
                                    If FillBackColorIdx <> -1 Then

                                        FillObj.Transparency = 0
                                        FontObj = FillObj.ForeColor
                                        FontObj.RGB = FillBackColorIdx
                                    Else
                                        FillObj.Visible = MsoTriState.msoFalse
                                    End If
                                End If
                                MRComObject(FontObj, False)
                                MRComObject(FillObj, False)
                                MRComObject(Line, False)
                                MRComObject(freeFormObj, False)
                                MRComObject(Drawobj, False)
                                MRComObject(SelObj, False)
                                MRComObject(SelRangeObj, False)

                                poleRect(0) = poleRect(3)
                                poleRect(1) = poleRect(2)
                            Next

                            ' The last band closes at the pole's far end, +length/2, covering
                            ' whatever remains after the middle bands. Its corners are also the
                            ' outline's far corners.
                            objY = ObjectCount / 2.0! + LeftRectW
                            objX = -PoleW / 2.0!
                            mArrowObject.RotateXY(objY, objX, PoleAngle, RotX, RotY)
                            poleRect(2).X = RotX + JointMiddleX
                            poleRect(2).Y = RotY + JointMiddleY

                            objY = ObjectCount / 2.0! - LeftRectW
                            objX = PoleW / 2.0!
                            mArrowObject.RotateXY(objY, objX, PoleAngle, RotX, RotY)
                            poleRect(3).X = RotX + JointMiddleX
                            poleRect(3).Y = RotY + JointMiddleY

                            poleBaseRect(2) = poleRect(2)
                            poleBaseRect(3) = poleRect(3)

                            tempPoint = GetTopLeftAndRatio(Index, poleRect, m_OrgFrameSize, ColObjectWidth, RowObjectHeight, ratio)
                            '始点矩形
                            freeFormObj = ShapesClass.BuildFreeform(MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(0).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(0).Y - tempPoint.Y) * ratio)
                            With freeFormObj
                                .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(1).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(1).Y - tempPoint.Y) * ratio)
                                .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(2).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(2).Y - tempPoint.Y) * ratio)
                                .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(3).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(3).Y - tempPoint.Y) * ratio)
                                .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleRect(0).X - tempPoint.X) * ratio, tempPoint.Y + (poleRect(0).Y - tempPoint.Y) * ratio)

                                Drawobj = .ConvertToShape
                                ReDim Preserve DefaultObjectGroup(GetUbound(DefaultObjectGroup, 0) + 1)
                                DefaultObjectGroup(GetUbound(DefaultObjectGroup, 0)) = Drawobj.Name
                            End With
                            Drawobj.Select()
                            SelObj = xlApp.Selection
                            SelRangeObj = SelObj.ShapeRange

                            ' 方向
                            SelRangeObj.ScaleWidth((1.0! / ratio), MsoTriState.msoFalse, MsoScaleFrom.msoScaleFromTopLeft)
                            SelRangeObj.ScaleHeight((1.0! / ratio), MsoTriState.msoFalse, MsoScaleFrom.msoScaleFromTopLeft)
                            Line = SelRangeObj.Line
                            With Line
                                .Style = MsoLineStyle.msoLineSingle
                                .Transparency = 1
                                .Visible = MsoTriState.msoFalse
                                MRComObject(FontObj, False)
                            End With
                            '始点矩形の塗り色
                            FillObj = SelRangeObj.Fill
                            '不透明にします。ただし、"Background1" (白) の場合は透過
                            FillObj.Solid()
                            ' The last band continues the alternation. After an even number of
                            ' middle bands it takes the back colour, after an odd number the fore
                            ' colour. With Pidx 3 the sequence is fore, back, fore, back, fore;
                            ' with Pidx 0 it is fore, back.
                            If Pidx Mod 2 = 0 Then
                                If FillBackColorIdx <> -1 Then
                                    FillObj.Transparency = 0
                                    FontObj = FillObj.ForeColor
                                    FontObj.RGB = FillBackColorIdx
                                Else
                                    FillObj.Visible = MsoTriState.msoFalse
                                End If
                            Else
                                If FillForeColorIdx <> -1 Then
                                    FillObj.Transparency = 0
                                    FontObj = FillObj.ForeColor
                                    FontObj.RGB = FillForeColorIdx
                                Else
                                    FillObj.Visible = MsoTriState.msoFalse
                                End If
                            End If
                            MRComObject(FontObj, False)
                            MRComObject(FillObj, False)
                            MRComObject(Line, False)
                            MRComObject(freeFormObj, False)
                            MRComObject(Drawobj, False)
                            MRComObject(SelObj, False)
                            MRComObject(SelRangeObj, False)

                            ' The outline is a shape through the four outer corners, with the
                            ' stored line weight and colour, a solid dash and no fill. It is drawn
                            ' only when the pen style is not mm_PS_NULL.
                            If PenStyleIndex <> cPenStyle.mm_PS_NULL Then

                                tempPoint = GetTopLeftAndRatio(Index, poleBaseRect, m_OrgFrameSize, ColObjectWidth, RowObjectHeight, ratio)

                                '外枠
                                freeFormObj = ShapesClass.BuildFreeform(MsoEditingType.msoEditingAuto, tempPoint.X + (poleBaseRect(0).X - tempPoint.X) * ratio, tempPoint.Y + (poleBaseRect(0).Y - tempPoint.Y) * ratio)
                                With freeFormObj
                                    .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleBaseRect(1).X - tempPoint.X) * ratio, tempPoint.Y + (poleBaseRect(1).Y - tempPoint.Y) * ratio)
                                    .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleBaseRect(2).X - tempPoint.X) * ratio, tempPoint.Y + (poleBaseRect(2).Y - tempPoint.Y) * ratio)
                                    .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleBaseRect(3).X - tempPoint.X) * ratio, tempPoint.Y + (poleBaseRect(3).Y - tempPoint.Y) * ratio)
                                    .AddNodes(PolyLineType, MsoEditingType.msoEditingAuto, tempPoint.X + (poleBaseRect(0).X - tempPoint.X) * ratio, tempPoint.Y + (poleBaseRect(0).Y - tempPoint.Y) * ratio)

                                    Drawobj = .ConvertToShape
                                    ReDim Preserve DefaultObjectGroup(GetUbound(DefaultObjectGroup, 0) + 1)
                                    DefaultObjectGroup(GetUbound(DefaultObjectGroup, 0)) = Drawobj.Name
                                End With
                                Drawobj.Select()
                                SelObj = xlApp.Selection
                                SelRangeObj = SelObj.ShapeRange

                                ' 方向
                                SelRangeObj.ScaleWidth((1.0! / ratio), MsoTriState.msoFalse, MsoScaleFrom.msoScaleFromTopLeft)
                                SelRangeObj.ScaleHeight((1.0! / ratio), MsoTriState.msoFalse, MsoScaleFrom.msoScaleFromTopLeft)
                                Line = SelRangeObj.Line
                                With Line
                                    .Style = MsoLineStyle.msoLineSingle
                                    .Weight = LineWeightIdx
                                    .DashStyle = MsoLineDashStyle.msoLineSolid
                                    .Transparency = 0

                                    'フォント色
                                    FontObj = Line.ForeColor
                                    FontObj.RGB = ForeColorIdx
                                    MRComObject(FontObj, False)
                                End With
                                '外枠の塗り色
                                FillObj = SelRangeObj.Fill
                                FillObj.Solid()
                                FillObj.Transparency = 1
                                FillObj.Visible = MsoTriState.msoFalse

                                MRComObject(FontObj, False)
                                MRComObject(FillObj, False)
                                MRComObject(Line, False)
                                MRComObject(freeFormObj, False)
                                MRComObject(Drawobj, False)
                                MRComObject(SelObj, False)
                                MRComObject(SelRangeObj, False)

                            End If
                            'グループを作成する
                            SelRangeObj = ShapesClass.Range(DefaultObjectGroup)
                            ' All collected band and outline names form one ShapeRange that is
                            ' grouped. The group's name is what SetObjectNameCandidateArray
                            ' records for the pole.
                            Drawobj = SelRangeObj.Group
                            SetObjectNameCandidateArray(ojbRange, Drawobj.Name)
                            ojbRange = Nothing

                            MRComObject(SelRangeObj, False)
                            MRComObject(Drawobj, False)
                        End If
                    Next

                Case EnumObjectSelect.mm_Lead
                    '文字と線セットでグループとする
                    YokoGroupName = String.Empty
                    TateGroupName = String.Empty
                    ' ObjArray holds exactly two names for each grouping step at the end of this
                    ' case.
                    ObjArray = New Object(1) {}
                    objNum = cAlbumObjectArray.LeadArray(Index, PicNum)
                    ' This case loops with j rather than i but picks the object by DrawOrderNum in
                    ' the same way as the others.
                    For j = 1 To objNum
                        If j = DrawOrderNum Then
                            ojbRange = m_colLead(Index)(CStr((PicNum - 1) * 1000 + j))
                            If ojbRange.FlagGrouped Then
                                ojbRange = GetReverseRotatedObject(ojbRange, Index, PicNum, EnumObjectSelect.mm_Lead)
                            End If
                            With ojbRange

                                JointStartX = .PX1 * CPixelToMillX
                                JointStartY = .PY1 * CPixelToMillY
                                JointMiddleX = .PX2 * CPixelToMillX
                                JointMiddleY = .PY2 * CPixelToMillY
                                RectF = .GetTextRectF(1.0)
                                ' FlipFlag records whether the stored angle is at most π/2 before
                                ' VerifyLeadAngle adjusts it. It decides later which side of the
                                ' joint the text sits on.
                                angle2 = .Angle
                                If angle2 <= Math.PI / 2 Then
                                    FlipFlag = True
                                Else
                                    FlipFlag = False
                                End If

                                angle2 = VerifyLeadAngle(angle2, .FlagLineShow)
                                currentDegree = GetDegree(CSng(angle2 * 180 / Math.PI))

                                ' W1, W2 and T are the gaps used to place the text: L1 and L2
                                ' beside the joint, MinDistance above it. All three are divided by
                                ' ExcelRowFactor below.
                                L1 = .W1
                                L2 = .W2
                                MinDistance = .T

                                ' With the line hidden, the stored object's BeginArrowHeadStyle is
                                ' overwritten with mm_None. The change stays on the collection
                                ' entry after this call.
                                If .FlagLineShow = False Then
                                    .BeginArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_None
                                End If

                            End With

                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, JointStartX, JointStartY, JointMiddleX, JointMiddleY, ColObjectWidth, RowObjectHeight, False)
                            JointStartX = Xorg + (JointStartX) / ExcelRowFactor
                            JointStartY = Yorg + (JointStartY) / ExcelRowFactor
                            JointMiddleX = Xorg + (JointMiddleX) / ExcelRowFactor
                            JointMiddleY = Yorg + (JointMiddleY) / ExcelRowFactor
                            L1 = L1 / ExcelRowFactor
                            L2 = L2 / ExcelRowFactor
                            MinDistance = MinDistance / ExcelRowFactor
                            ' The first leg, from PX1/PY1 to PX2/PY2, is drawn only when the pen
                            ' style is not mm_PS_NULL and FlagLineShow is set. Its name goes into
                            ' YokoGroupName for grouping.
                            If ojbRange.PenStyle <> cPenStyle.mm_PS_NULL And ojbRange.FlagLineShow Then
                                Drawobj = ShapesClass.AddLine(JointStartX, JointStartY, JointMiddleX, JointMiddleY)
                                Drawobj.Select()
                                SelObj = xlApp.Selection
                                SelRangeObj = SelObj.ShapeRange
                                YokoGroupName = Drawobj.Name
                                '対象となっているLINEオブジェクトの色
                                Line = SelRangeObj.Line
                                With Line
                                    .Style = MsoLineStyle.msoLineSingle
                                    .Weight = mObjectDraw.retLineWeight(ojbRange.LineWeightIndex)

                                    SetExcelPenStyle(Line, CType(ojbRange.PenStyle, cPenStyle), True)
                                    FontObj = Line.ForeColor
                                    FontObj.RGB = mObjectDraw.retColor(ojbRange.LineColorIndex)

                                    ' The start arrow head is mapped from the stored style and
                                    ' size. Any other stored style leaves Excel's setting
                                    ' unchanged, the size is applied only when a head exists, and
                                    ' the end is always headless.
                                    Select Case ojbRange.BeginArrowHeadStyle
                                        Case mArrowObject.EnumArrowHeadStyle.mm_OpenLine
                                            .BeginArrowheadStyle = MsoArrowheadStyle.msoArrowheadOpen
                                        Case mArrowObject.EnumArrowHeadStyle.mm_Triangle
                                            .BeginArrowheadStyle = MsoArrowheadStyle.msoArrowheadTriangle
                                        Case mArrowObject.EnumArrowHeadStyle.mm_Circle
                                            .BeginArrowheadStyle = MsoArrowheadStyle.msoArrowheadOval
                                        Case mArrowObject.EnumArrowHeadStyle.mm_None
                                            .BeginArrowheadStyle = MsoArrowheadStyle.msoArrowheadNone
                                    End Select
                                    If ojbRange.BeginArrowHeadStyle <> mArrowObject.EnumArrowHeadStyle.mm_None Then
                                        Select Case ojbRange.BeginArrowHeadSize
                                            Case mArrowObject.EnumArrowHeadSize.mm_Small
                                                .BeginArrowheadLength = MsoArrowheadLength.msoArrowheadShort
                                                .BeginArrowheadWidth = MsoArrowheadWidth.msoArrowheadNarrow
                                            Case mArrowObject.EnumArrowHeadSize.mm_Medium
                                                .BeginArrowheadLength = MsoArrowheadLength.msoArrowheadLengthMedium
                                                .BeginArrowheadWidth = MsoArrowheadWidth.msoArrowheadWidthMedium
                                            Case mArrowObject.EnumArrowHeadSize.mm_Big
                                                .BeginArrowheadLength = MsoArrowheadLength.msoArrowheadLong
                                                .BeginArrowheadWidth = MsoArrowheadWidth.msoArrowheadWide
                                        End Select
                                    End If
                                    .EndArrowheadStyle = MsoArrowheadStyle.msoArrowheadNone
                                End With
                                MRComObject(Line, False)
                                MRComObject(FontObj, False)
                                MRComObject(Drawobj, False)
                                MRComObject(SelObj, False)
                                MRComObject(SelRangeObj, False)
                            End If

                            pX = RectF.Left * CPixelToMillX
                            pY = RectF.Top * CPixelToMillY
                            Width = RectF.Width * CPixelToMillX
                            Height = RectF.Height * CPixelToMillY
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, pX, pY, Width, Height, ColObjectWidth, RowObjectHeight, True)
                            pX = Xorg + (pX) / ExcelRowFactor
                            pY = Yorg + (pY) / ExcelRowFactor
                            Width = Width / ExcelRowFactor
                            Height = Height / ExcelRowFactor

                            SetExcelSaveTextBoxSizeAdjust(Width, Height)
                            Drawobj = ShapesClass.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, pX, pY, Width, Height)
                            Drawobj.Select()
                            SelObj = xlApp.Selection
                            SelRangeObj = SelObj.ShapeRange
                            TextGroupName = Drawobj.Name
                            '最後の色に反映する
                            ojbRange.Autosize = True
                            SetSelectedObjectAttributeAfterExcel2007(ojbRange, xlBook, EnumObjectSelect.mm_Lead)
                            ojbRange.Autosize = False
                            Width = SelRangeObj.Width
                            Height = SelRangeObj.Height

                            ' 方向
                            SelRangeObj.IncrementRotation(currentDegree)
                            ' When the pen style is mm_PS_NULL no lines exist and nothing is
                            ' grouped, so the text box itself is registered by name here.
                            If ojbRange.PenStyle = cPenStyle.mm_PS_NULL Then
                                'グループとかぶるので
                                SetObjectNameCandidateArray(ojbRange, SelRangeObj.Name)
                            End If
                            ' Unrotated position of the box: its bottom sits MinDistance above the
                            ' joint. It starts L1 to the right of the joint, or ends L2 to its
                            ' left when the line is shown and FlipFlag is False.
                            If ojbRange.FlagLineShow Then
                                pY = JointMiddleY - Height - MinDistance
                                If FlipFlag = True Then
                                    pX = JointMiddleX + L1
                                Else
                                    pX = JointMiddleX - Width - L2
                                End If
                            Else
                                pX = JointMiddleX + L1
                                pY = JointMiddleY - Height - MinDistance
                            End If

                            ' Excel rotates a shape about its centre while Left and Top still
                            ' describe the unrotated box. So the top-left and the centre are each
                            ' rotated about the joint, and the rotated top-left is turned back by
                            ' −angle2 about the new centre. That point is the Left/Top that puts
                            ' the rotated box where the text belongs.
                            mArrowObject.RotateXY(pX - JointMiddleX, pY - JointMiddleY, angle2, RotX, RotY)
                            newJointStartX = RotX + JointMiddleX
                            newJointStartY = RotY + JointMiddleY

                            newJointMiddleX = pX + Width / 2.0!
                            newJointMiddleY = pY + Height / 2.0!

                            mArrowObject.RotateXY(newJointMiddleX - JointMiddleX, newJointMiddleY - JointMiddleY, angle2, RotX, RotY)
                            newJointMiddleX = RotX + JointMiddleX
                            newJointMiddleY = RotY + JointMiddleY

                            mArrowObject.RotateXY(newJointStartX - newJointMiddleX, newJointStartY - newJointMiddleY, -angle2, RotX, RotY)
                            newJointStartX = RotX + newJointMiddleX
                            newJointStartY = RotY + newJointMiddleY

                            SelRangeObj.Left = newJointStartX
                            SelRangeObj.Top = newJointStartY
                            MRComObject(Drawobj, False)
                            MRComObject(SelRangeObj, False)
                            MRComObject(SelObj, False)

                            ' The second leg ends at GetOutPutEndPointF's point, positioned and
                            ' converted like the rest. pX_P1 and pY_P1 are never assigned in this
                            ' case and go in as zero.
                            SpacerPoint = mLeadObject.GetOutPutEndPointF(ojbRange, 0.0!, 0.0!, CPixelToMillX, CPixelToMillY)
                            EndX = SpacerPoint.X
                            EndY = SpacerPoint.Y
                            ExcelSaveObjectPositioning(Index, m_OrgFrameSize, EndX, EndY, pX_P1, pY_P1, ColObjectWidth, RowObjectHeight, False)
                            EndX = Xorg + (EndX) / ExcelRowFactor
                            EndY = Yorg + (EndY) / ExcelRowFactor

                            ' The second leg keeps the direction from the joint to that end point,
                            ' but its length becomes OutputSpacer = L1 + 0.92 × text width + L2.
                            ' With the end 50 away at offset (40, 30) and OutputSpacer 30, the end
                            ' moves to offset (24, 18).
                            DistX = Math.Sqrt((JointMiddleX - EndX) * (JointMiddleX - EndX) + (JointMiddleY - EndY) * (JointMiddleY - EndY))

                            OutputSpacer = L1 + Width * 0.92 + L2
                            RotX = (EndX - JointMiddleX) * OutputSpacer / DistX
                            RotY = (EndY - JointMiddleY) * OutputSpacer / DistX
                            EndX = JointMiddleX + RotX
                            EndY = JointMiddleY + RotY
                            ' The second leg is drawn whenever the pen style is not mm_PS_NULL,
                            ' even when FlagLineShow has hidden the first leg. Its name goes into
                            ' TateGroupName.
                            If ojbRange.PenStyle <> cPenStyle.mm_PS_NULL Then
                                Drawobj = ShapesClass.AddLine(JointMiddleX, JointMiddleY, EndX, EndY)
                                Drawobj.Select()
                                SelObj = xlApp.Selection
                                SelRangeObj = SelObj.ShapeRange
                                TateGroupName = Drawobj.Name
                                '対象となっているLINEオブジェクトの色
                                Line = SelRangeObj.Line
                                With Line
                                    .Style = MsoLineStyle.msoLineSingle
                                    .Weight = mObjectDraw.retLineWeight(ojbRange.LineWeightIndex)

                                    SetExcelPenStyle(Line, CType(ojbRange.PenStyle, cPenStyle), True)
                                    FontObj = .ForeColor
                                    FontObj.RGB = mObjectDraw.retColor(ojbRange.LineColorIndex)
                                    .BeginArrowheadStyle = MsoArrowheadStyle.msoArrowheadNone
                                    .EndArrowheadStyle = MsoArrowheadStyle.msoArrowheadNone
                                End With
                                MRComObject(Line, False)
                                MRComObject(FontObj, False)
                                MRComObject(Drawobj, False)
                                MRComObject(SelObj, False)
                                MRComObject(SelRangeObj, False)
                            End If

                            ' Grouping follows what was drawn. With both legs, the legs are
                            ' grouped first and that group is grouped with the text, giving a
                            ' nested group. With one leg, it is grouped directly with the text.
                            ' With neither, nothing is grouped here.
                            If YokoGroupName <> String.Empty And TateGroupName <> String.Empty Then
                                ObjArray(0) = YokoGroupName
                                ObjArray(1) = TateGroupName
                                SelRangeObj = ShapesClass.Range(ObjArray)
                                Drawobj = SelRangeObj.Group
                                tmpGroup1 = Drawobj.Name
                                MRComObject(SelRangeObj, False)
                                MRComObject(Drawobj, False)

                                ObjArray(0) = tmpGroup1
                                ObjArray(1) = TextGroupName
                                SelRangeObj = ShapesClass.Range(ObjArray)
                                Drawobj = SelRangeObj.Group
                                SetObjectNameCandidateArray(ojbRange, Drawobj.Name)
                            ElseIf YokoGroupName <> String.Empty Then
                                ObjArray(0) = YokoGroupName
                                ObjArray(1) = TextGroupName
                                SelRangeObj = ShapesClass.Range(ObjArray)
                                Drawobj = SelRangeObj.Group
                                SetObjectNameCandidateArray(ojbRange, Drawobj.Name)
                            ElseIf TateGroupName <> String.Empty Then
                                ObjArray(0) = TateGroupName
                                ObjArray(1) = TextGroupName
                                SelRangeObj = ShapesClass.Range(ObjArray)
                                Drawobj = SelRangeObj.Group
                                SetObjectNameCandidateArray(ojbRange, Drawobj.Name)
                            End If

                            ojbRange = Nothing
                            MRComObject(SelRangeObj, False)
                            MRComObject(Drawobj, False)
                        End If
                    Next
            End Select
            ' Sheet-level references are handed to MRComObject only when the selected case
            ' completes without an exception.
            MRComObject(ShapesClass, False)
            MRComObject(SheetObj, False)
            MRComObject(xlApp, False)
        Catch ex As Exception
            ' Any exception ends the drawing of this object with a message box, and the caller is
            ' not told. References still held at that moment are not passed to MRComObject.
            MessageBox.Show(ex.Message, "Excel保存", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
End Module
