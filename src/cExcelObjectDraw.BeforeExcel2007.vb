' Draws one annotation object of a picture page onto the active worksheet of an Excel workbook,
' using the shape calls that work before Excel 2007. The routine looks up the object in the
' per-type collection for its type, picture number and draw order. It converts the object's pixel
' geometry through ExcelSaveObjectPositioning and ExcelRowFactor, offsets it by Xorg/Yorg, creates
' the matching Excel shape and styles it. Each new shape is selected right after creation, because
' its formats are read through Application.Selection and SetSelectedObjectAttributeBeforeExcel2007
' is given only the object data and workbook. Poles and leaders are built from several shapes
' whose names are collected and grouped at the end. COM references are released through
' MRComObject, and an exception ends in a warning message box.
Imports System.Runtime.InteropServices
Imports Office
Imports System.Drawing
Imports System.Math

Partial Module cExcelObjectDraw

    ''' <summary>
    ''' Draws only the object whose order number equals DrawOrderNum, taken from the collection
    ''' chosen by ObjectType and Index. Xorg/Yorg are added to every mapped position but not to
    ''' widths and heights. ColObjectWidth/RowObjectHeight are the cell-area extents passed to the
    ''' positioning helpers. PicNum selects the picture inside the collections, and xlBook supplies
    ''' the application whose active sheet receives the shapes.
    ''' </summary>
    Private Sub ExcelDrawObjectByZorderForBeforeExcel2007(ByVal Index As Integer, ByVal PageNum As Integer, _
                                                     ByVal Xorg As Single, ByVal Yorg As Single, _
                                                     ByVal ColObjectWidth As Single, _
                                                     ByVal RowObjectHeight As Single, ByVal PicNum As Integer, _
                                                     ByVal DrawOrderNum As Integer, ByVal ObjectType As EnumObjectSelect, _
                                                     ByVal xlBook As Excel.Workbook)

        ' Any exception raised while drawing, including COM errors from Excel, is caught below and
        ' shown in a message box instead of reaching the caller. Shapes already added to the sheet
        ' before the failure stay there.
        Try


            ' The locals are shared by all Select Case branches; branches reuse the same names for
            ' different meanings, so check each branch before relying on a variable's content.
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            ' Inset used when a photo-info text box is pushed into a corner of the picture
            ' rectangle; it is three times CPixelToPointX.
            Dim Resolution As Single = 3 * CPixelToPointX
            ' Filled only when Index is 0; for other indexes it keeps its default value, and the
            ' scaled polygon path uses the MamezuAdjustScale values instead.
            Dim PageSize As SizeF
            Dim TempCopyImgSize As Size
            Dim ScaleRatio As Single
            Dim TempLong As Single
            Dim ScaleCount As Single
            Dim temp As Object
            Dim ExcelObject As Object
            ' Segment type passed to every AddNodes call of the current freeform; the pole branch
            ' always uses straight segments.
            Dim FreeFormType As Office.MsoSegmentType
            Dim ObjectCount As Integer
            Dim VectorDegree As Single
            Dim TempWidth As Single
            Dim TempHeight As Single
            Dim PX2 As Single
            Dim PY2 As Single
            Dim XRatio As Single
            Dim YRatio As Single
            ' Builder returned by Shapes.BuildFreeform: nodes are added to it one by one, and
            ' ConvertToShape turns it into the actual shape.
            Dim FreeForm As Excel.FreeformBuilder
            Dim ShapeTopLeftX As Single
            Dim ShapeTopLeftY As Single
            Dim ButtomRightX As Single
            Dim ButtomRightY As Single
            Dim PaperSize As Integer
            Dim sFileName As String
            Dim sFilePath As String
            ' Adjustment values of the line callout; each value set here is a fraction of the
            ' shape's width or height.
            Dim Adjust As Excel.Adjustments
            Dim ExcelAppliction As Excel.Application
            Dim colorFormat As Excel.ColorFormat
            Dim Fill As Excel.FillFormat
            Dim MyLineFormat As Excel.LineFormat
            ' Late-bound handle to Application.Selection; ShapeRange, Line and Fill formats are
            ' read through it after each Select call.
            Dim SelectedObj As Object
            Dim MyShape As Excel.Shape
            Dim ShapeRange As Excel.ShapeRange
            Dim MyShapes As Excel.Shapes
            Dim LineLength As Single
            ' Measure group number of an arrow, passed on to ExcelArrowDrawMeasure together with
            ' the mapped endpoints.
            Dim Num As Integer
            ' True when the leader's original angle is at most PI / 2; it decides on which side of
            ' the joint the text picture is placed.
            Dim FlagLeftBalloon As Boolean
            Dim TextCenterX As Single
            Dim TextCenterY As Single
            ' Names of every quadrilateral drawn for one pole, grown one slot at a time and
            ' finally handed to Shapes.Range so the parts become one group.
            Dim PoleShapeNames() As Object
            ' Reference point from GetTopLeftAndRatio; pole nodes are scaled about it by
            ' AdjheightOrgX.
            Dim ClipPoint As System.Drawing.PointF
            ' Four corners of the pole band being built. After each band, corners 3 and 2 become
            ' corners 0 and 1 of the next band, so neighbouring bands share an edge.
            Dim DrawPoint() As System.Drawing.PointF
            ' Corners of the whole pole outline: slots 0 and 1 take the start corners of the first
            ' band, and slots 2 and 3 the end corners of the last band.
            Dim PrevDrawPoint() As System.Drawing.PointF
            Dim TempCenterX As Single
            Dim TempCenterY As Single
            Dim ScalePoleWidth As Single
            Dim ScalePoleInterval As Single
            Dim ScalePoleExcludedDistance As Single
            Dim ScaleDistance As Single
            Dim RectAngle As Double
            Dim TempB As Single
            Dim TempL As Single
            Dim PoleCount As Integer
            Dim RectAngleObjCenterX As Single
            Dim RectAngleObjCenterY As Single
            Dim RectCenterX As Single
            Dim RectCenterY As Single
            Dim BPColorIndex As Integer
            Dim ForeColor As Integer
            Dim BackColor As Integer
            Dim PoleStyle As Integer
            Dim PoleLineWeight As Single
            ' Factor returned by GetTopLeftAndRatio for the current pole part: node offsets from
            ' ClipPoint are multiplied by it, and the finished shape is scaled by its reciprocal.
            Dim AdjheightOrgX As Single
            Dim TextBoxName As String
            Dim strTextBoxName As String
            Dim strGroupName As String
            ' Two-slot array of shape names handed to Shapes.Range when grouping the leader parts.
            Dim arrshapename() As Object
            Dim LeaderRect As Drawing.RectangleF
            Dim LeaderAngle As Double
            Dim LeaderVectorDegree As Single
            Dim LeaderW1 As Single
            Dim LeaderW2 As Single
            Dim LeaderT As Single
            ' Length of the leader's second line: W1 plus 0.92 of the picture width plus W2.
            Dim LeadLineLength As Single
            Dim TempPrevousLeft As Single
            Dim TempPrevousTop As Single
            Dim ShapeName As String
            ' LG/LH and LX1/LY1 are two mapped points: the callout joints for line balloons, and
            ' the start and joint points for leaders.
            Dim LG As Single
            Dim LH As Single
            Dim LX1 As Single
            Dim LY1 As Single
            Dim OutPutPoint As System.Drawing.PointF
            Dim PAx1 As Single
            Dim Pay1 As Single
            Dim PX1 As Single
            Dim PY1 As Single
            ' Shifted pole end point; in the pole branch PX2/PY2 keep the unshifted x and y of the
            ' end.
            Dim PX2Temp As Single
            Dim PY2Temp As Single
            Dim PasteRange As Excel.Range


            ' Page size is computed only for Index 0. Folder and roll modes pass 0 as the paper
            ' size; otherwise the current m_FlagPaperSize value is passed.
            If Index = 0 Then
                If m_FlagPageFolder = True Or (m_FlagPageRoll = True) Then
                    GetAlbumPictureSize(PageNum, PageSize, 0, False)
                Else
                    GetAlbumPictureSize(PageNum, PageSize, m_FlagPaperSize, False)
                End If
            End If

            ' Shapes always go to the active sheet of the workbook's application, not to a sheet
            ' chosen by the caller, so the right sheet must be active before this call.
            ExcelAppliction = xlBook.Application
            ExcelObject = ExcelAppliction.ActiveSheet
            MyShapes = ExcelObject.Shapes
            ' Reset the COM references so the MRComObject calls later receive Nothing for formats
            ' a branch never fetched.
            ShapeRange = Nothing
            MyShape = Nothing
            SelectedObj = Nothing
            MyLineFormat = Nothing
            colorFormat = Nothing
            Adjust = Nothing
            Fill = Nothing

            ' Every case uses the same lookup. The per-type count array gives how many objects the
            ' picture has, and the collection key is (PicNum - 1) * 1000 + i, so PicNum 3 with
            ' order 5 reads key "2005". Only the order equal to DrawOrderNum is drawn; if
            ' DrawOrderNum is outside 1 to the count, no shape is added.
            Select Case ObjectType

                Case EnumObjectSelect.mm_YokoTextBox
                    ObjectCount = YokoTextBoxArray(Index, PicNum)
                    For i = 1 To ObjectCount

                        If (i = DrawOrderNum) Then
                            temp = m_colYokoTextBox(Index).Item(CStr((PicNum - 1) * 1000 + i))

                            ' Photo-info text boxes are skipped when bordered, and all of them are
                            ' skipped while m_FlagSATUEIBIExcelSaveAsPic is set, so no shape is
                            ' added for them in this call.
                            If temp.PicInfo Then


                                If temp.FlagBordered Then
                                    Continue For
                                End If

                                If m_FlagSATUEIBIExcelSaveAsPic = True Then
                                    Continue For
                                End If

                                ' With AutoSize the size comes from measuring the text through
                                ' GetTextBoxSize instead of the stored pw/ph. Fonts under 8 get
                                ' 30% extra width, so a measured width of 40 becomes 52.
                                If temp.AutoSize Then
                                    'テキストボックス部分の大きさを出して、
                                    Call GetTextBoxSize(temp, temp.RectFontSize, TempCopyImgSize, EnumObjectSelect.mm_YokoTextBox)
                                    TempWidth = TempCopyImgSize.Width * CPixelToMillX
                                    TempHeight = TempCopyImgSize.Height * CPixelToMillY

                                    If temp.RectFontSize < 8 Then
                                        TempWidth = TempWidth + (TempWidth * 0.3)
                                    End If

                                    ' PY1 receives the horizontal position and PX1 the vertical
                                    ' one; they feed the Left and Top arguments of the Add calls
                                    ' below, and this pairing holds for PY1/PX1 throughout the
                                    ' routine.
                                    PY1 = temp.PL * CPixelToMillX
                                    PX1 = temp.pT * CPixelToMillY

                                Else
                                    ' Photo info without AutoSize uses the stored rectangle as it
                                    ' is, the same as an ordinary text box.
                                    With temp
                                        PY1 = .PL * CPixelToMillX
                                        PX1 = .pT * CPixelToMillY
                                        TempWidth = .pw * CPixelToMillX
                                        TempHeight = .ph * CPixelToMillY
                                    End With
                                End If

                                ' The last argument True marks the third and fourth values as a
                                ' width and height. The two-point branches pass False and give a
                                ' second point instead.
                                Call ExcelSaveObjectPositioning(Index, PageSize, _
                                        PY1, PX1, _
                                        TempWidth, TempHeight, _
                                        ColObjectWidth, _
                                        RowObjectHeight, True)

                            Else
                                ' Text boxes without photo info take their rectangle straight from
                                ' the stored pl/pT/pw/ph values, with no text measuring.
                                With temp
                                    PY1 = .PL * CPixelToMillX
                                    PX1 = .pT * CPixelToMillY
                                    TempWidth = .pw * CPixelToMillX
                                    TempHeight = .ph * CPixelToMillY
                                End With
                                Call ExcelSaveObjectPositioning(Index, PageSize, _
                                                               PY1, PX1, _
                                                               TempWidth, TempHeight, _
                                                               ColObjectWidth, _
                                                               RowObjectHeight, True)
                            End If

                            ' Mapped values are divided by ExcelRowFactor and offset by Xorg/Yorg
                            ' to land inside the cell area; width and height are only divided,
                            ' since they are sizes, not positions.
                            PY1 = Xorg + PY1 / ExcelRowFactor
                            PX1 = Yorg + PX1 / ExcelRowFactor
                            TempWidth = TempWidth / ExcelRowFactor
                            TempHeight = TempHeight / ExcelRowFactor
                            ' SetExcelSaveTextBoxSizeAdjust receives the final width and height
                            ' just before AddTextbox; the same call precedes the other
                            ' text-bearing shapes in this routine.
                            Call SetExcelSaveTextBoxSizeAdjust(TempWidth, TempHeight)
                            MyShape = MyShapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, _
                                                                PY1, PX1, _
                                                                TempWidth, TempHeight)


                            ' The new shape is selected before
                            ' SetSelectedObjectAttributeBeforeExcel2007, which receives only the
                            ' object data and the workbook, not the shape. The shape's name is
                            ' recorded after the attributes are set.
                            MyShape.Select()
                            Call SetSelectedObjectAttributeBeforeExcel2007(temp, xlBook, EnumObjectSelect.mm_YokoTextBox)
                            SetObjectNameCandidateArray(temp, MyShape.Name)

                            ' For auto-sized photo info, Excel's own AutoSize is switched off so
                            ' the width and height written below are not recalculated. The box is
                            ' set to move and size with cells and is moved into the picture corner
                            ' given by SATUEIBIArrangeIndex.
                            If temp.PicInfo And temp.AutoSize Then

                                SelectedObj = ExcelAppliction.Selection
                                SelectedObj.AutoSize = False
                                With MyShape
                                    .Placement = Excel.XlPlacement.xlMoveAndSize
                                    TempWidth = .Width

                                    ' Under m_FlagWow64bit the read-back width is widened by 10%
                                    ' for 6 and 7 point fonts and by 6% otherwise, so a width of
                                    ' 100 becomes 110 or 106.
                                    If m_FlagWow64bit = True Then
                                        Select Case temp.RectFontSize
                                            Case 6, 7
                                                TempWidth = 1.1 * TempWidth
                                            Case Else
                                                TempWidth = 1.06 * TempWidth
                                        End Select
                                    End If
                                    TempHeight = .Height

                                    ' Picture rectangle on the sheet, found from the cell area at
                                    ' Xorg/Yorg with the cell extents divided by ExcelRowFactor.
                                    Dim tempPicRect As System.Drawing.RectangleF = ExcelGetPicRect(ExcelObject, New System.Drawing.RectangleF(Xorg, Yorg, ColObjectWidth / ExcelRowFactor, RowObjectHeight / ExcelRowFactor))

                                    ' Left corners sit Resolution in from the left edge. Right
                                    ' corners sit Resolution in from the right edge, minus the box
                                    ' width. Lower corners sit Resolution above the bottom, and
                                    ' upper corners are flush with the top. With Left 100, Width
                                    ' 200, a box width of 50 and a Resolution of 2, a right corner
                                    ' gives Left 248. Any other arrange value leaves the position
                                    ' computed before.
                                    Select Case temp.SATUEIBIArrangeIndex
                                        Case cAlbumObjectDraw.SATUEIBIArrange.MM_LeftDown
                                            PY1 = tempPicRect.Left + Resolution
                                            PX1 = tempPicRect.Top + tempPicRect.Height - TempHeight - Resolution
                                        Case cAlbumObjectDraw.SATUEIBIArrange.MM_LeftUp
                                            PY1 = tempPicRect.Left + Resolution
                                            PX1 = tempPicRect.Top
                                        Case cAlbumObjectDraw.SATUEIBIArrange.MM_RightDown
                                            PY1 = tempPicRect.Left + tempPicRect.Width - TempWidth - Resolution
                                            PX1 = tempPicRect.Top + tempPicRect.Height - TempHeight - Resolution
                                        Case cAlbumObjectDraw.SATUEIBIArrange.MM_RightUp
                                            PY1 = tempPicRect.Left + tempPicRect.Width - TempWidth - Resolution
                                            PX1 = tempPicRect.Top

                                    End Select

                                    .Left = PY1
                                    .Top = PX1
                                    .Width = TempWidth
                                    .Height = TempHeight

                                End With
                            End If

                            ' The wrappers are released and temp is cleared because the loop still
                            ' runs on to ObjectCount after the drawn order.
                            MRComObject(MyShape, False)
                            Call MRComObject(SelectedObj, False)
                            temp = Nothing
                        End If

                    Next

                ' Vertical text boxes follow the plain text-box path, without the photo-info
                ' handling, and use the far-east vertical orientation.
                Case EnumObjectSelect.mm_TateTextBox
                    ObjectCount = TateTextBoxArray(Index, PicNum)

                    For i = 1 To ObjectCount
                        If (i = DrawOrderNum) Then
                            temp = m_colTateTextBox(Index).Item(CStr((PicNum - 1) * 1000 + i))

                            With temp
                                PY1 = .PL * CPixelToMillX
                                PX1 = .pT * CPixelToMillY
                                TempWidth = .pw * CPixelToMillX
                                TempHeight = .ph * CPixelToMillY
                            End With

                            Call ExcelSaveObjectPositioning(Index, PageSize, _
                                                           PY1, PX1, _
                                                           TempWidth, TempHeight, _
                                                           ColObjectWidth, _
                                                           RowObjectHeight, True)
                            PY1 = Xorg + PY1 / ExcelRowFactor
                            PX1 = Yorg + PX1 / ExcelRowFactor
                            TempWidth = TempWidth / ExcelRowFactor
                            TempHeight = TempHeight / ExcelRowFactor
                            Call SetExcelSaveTextBoxSizeAdjust(TempWidth, TempHeight)
                            MyShape = MyShapes.AddTextbox(MsoTextOrientation.msoTextOrientationVerticalFarEast, _
                                                               PY1, PX1, _
                                                               TempWidth, TempHeight)


                            MyShape.Select()
                            Call SetSelectedObjectAttributeBeforeExcel2007(temp, xlBook, EnumObjectSelect.mm_TateTextBox)
                            SetObjectNameCandidateArray(temp, MyShape.Name)
                            temp = Nothing
                            MRComObject(MyShape, False)

                        End If
                    Next


                ' Grouped ellipses are replaced by GetReverseRotatedObject before their
                ' coordinates are read. The stored rotation in radians is turned into degrees for
                ' GetDegree and applied once the shape exists.
                Case EnumObjectSelect.mm_Ellipse
                    ObjectCount = EllipseArray(Index, PicNum)
                    For i = 1 To ObjectCount
                        If (i = DrawOrderNum) Then
                            temp = m_colEllipse(Index).Item(CStr((PicNum - 1) * 1000 + i))
                            If temp.FlagGrouped Then
                                ' The object returned here replaces temp for the rest of this
                                ' iteration, including attribute setting and name recording.
                                temp = GetReverseRotatedObject(temp, Index, PicNum, EnumObjectSelect.mm_Ellipse)
                            End If

                            PY1 = temp.PX1 * CPixelToMillX
                            PX1 = temp.PY1 * CPixelToMillY
                            TempWidth = (temp.pX2 - temp.PX1) * CPixelToMillX
                            TempHeight = (temp.pY2 - temp.PY1) * CPixelToMillY
                            ' The radians are converted to degrees before GetDegree: a rotation of
                            ' PI / 2 gives 90 as its input.
                            VectorDegree = GetDegree(temp.rotation * 180 / PI)
                            Call ExcelSaveObjectPositioning(Index, PageSize, _
                                                           PY1, _
                                                           PX1, _
                                                           TempWidth, _
                                                           TempHeight, _
                                                           ColObjectWidth, _
                                                           RowObjectHeight, True)
                            PY1 = Xorg + PY1 / ExcelRowFactor
                            PX1 = Yorg + PX1 / ExcelRowFactor
                            TempWidth = TempWidth / ExcelRowFactor
                            TempHeight = TempHeight / ExcelRowFactor
                            ' テキストされている場合
                            If temp.FlagTextBoxShow Then
                                Call SetExcelSaveTextBoxSizeAdjust(TempWidth, TempHeight)
                            End If

                            MyShape = MyShapes.AddShape(MsoAutoShapeType.msoShapeOval, _
                                                           PY1, PX1, _
                                                           TempWidth, TempHeight)


                            ' Rotation is applied to the selection's ShapeRange. IncrementRotation
                            ' adds to the current angle, which is 0 for a newly added shape, so
                            ' the result equals VectorDegree.
                            MyShape.Select()
                            SelectedObj = ExcelAppliction.Selection
                            ShapeRange = SelectedObj.ShapeRange
                            ShapeRange.IncrementRotation(VectorDegree)

                            Call MRComObject(ShapeRange, False)
                            Call MRComObject(SelectedObj, False)
                            ' Attributes are applied after rotation and after the ShapeRange
                            ' wrappers are released, while the ellipse is still the selection.
                            Call SetSelectedObjectAttributeBeforeExcel2007(temp, xlBook, EnumObjectSelect.mm_Ellipse)
                            SetObjectNameCandidateArray(temp, MyShape.Name)
                            temp = Nothing
                            MRComObject(MyShape, False)
                        End If
                    Next


                ' Same path as the ellipse, with a rectangle and without the text-box size
                ' adjustment.
                Case EnumObjectSelect.mm_Rect
                    ObjectCount = RectArray(Index, PicNum)
                    For i = 1 To ObjectCount
                        If (i = DrawOrderNum) Then
                            temp = m_colRect(Index).Item(CStr((PicNum - 1) * 1000 + i))

                            If temp.FlagGrouped Then
                                temp = GetReverseRotatedObject(temp, Index, PicNum, EnumObjectSelect.mm_Rect)
                            End If

                            PY1 = temp.PX1 * CPixelToMillX
                            PX1 = temp.PY1 * CPixelToMillY
                            TempWidth = (temp.pX2 - temp.PX1) * CPixelToMillX
                            TempHeight = (temp.pY2 - temp.PY1) * CPixelToMillY
                            VectorDegree = GetDegree(temp.rotation * 180 / PI)
                            Call ExcelSaveObjectPositioning(Index, PageSize, _
                                                           PY1, _
                                                           PX1, _
                                                           TempWidth, _
                                                           TempHeight, _
                                                           ColObjectWidth, _
                                                           RowObjectHeight, True)

                            PY1 = Xorg + PY1 / ExcelRowFactor
                            PX1 = Yorg + PX1 / ExcelRowFactor
                            TempWidth = TempWidth / ExcelRowFactor
                            TempHeight = TempHeight / ExcelRowFactor

                            MyShape = MyShapes.AddShape(MsoAutoShapeType.msoShapeRectangle, _
                                                            PY1, PX1, _
                                                           TempWidth, TempHeight)
                            MyShape.Select()
                            SelectedObj = ExcelAppliction.Selection
                            ShapeRange = SelectedObj.ShapeRange
                            ShapeRange.IncrementRotation(VectorDegree)
                            Call MRComObject(ShapeRange, False)
                            Call MRComObject(SelectedObj, False)
                            Call SetSelectedObjectAttributeBeforeExcel2007(temp, xlBook, EnumObjectSelect.mm_Rect)
                            SetObjectNameCandidateArray(temp, MyShape.Name)
                            temp = Nothing
                            MRComObject(MyShape, False)
                        End If
                    Next


                ' Double-bracket shape; unlike the ellipse and rectangle it is neither
                ' reverse-rotated for groups nor rotated.
                Case EnumObjectSelect.mm_Brackets
                    ObjectCount = BracketsArray(Index, PicNum)
                    For i = 1 To ObjectCount
                        If (i = DrawOrderNum) Then
                            temp = m_colBrackets(Index).Item(CStr((PicNum - 1) * 1000 + i))


                            With temp
                                PY1 = .PX1 * CPixelToMillX
                                PX1 = .PY1 * CPixelToMillY
                                TempWidth = (.pX2 - .PX1) * CPixelToMillX
                                TempHeight = (.pY2 - .PY1) * CPixelToMillY
                            End With

                            Call ExcelSaveObjectPositioning(Index, PageSize, _
                                                           PY1, _
                                                           PX1, _
                                                           TempWidth, _
                                                           TempHeight, _
                                                           ColObjectWidth, _
                                                           RowObjectHeight, True)

                            PY1 = Xorg + PY1 / ExcelRowFactor
                            PX1 = Yorg + PX1 / ExcelRowFactor
                            TempWidth = TempWidth / ExcelRowFactor
                            TempHeight = TempHeight / ExcelRowFactor


                            ' テキストされている場合
                            If temp.FlagTextBoxShow Then
                                Call SetExcelSaveTextBoxSizeAdjust(TempWidth, TempHeight)
                            End If
                            MyShape = MyShapes.AddShape(MsoAutoShapeType.msoShapeDoubleBracket, _
                                                           PY1, PX1, _
                                                           TempWidth, TempHeight)
                            MyShape.Select()
                            Call SetSelectedObjectAttributeBeforeExcel2007(temp, xlBook, EnumObjectSelect.mm_Brackets)
                            SetObjectNameCandidateArray(temp, MyShape.Name)
                            temp = Nothing
                            MRComObject(MyShape, False)
                        End If
                    Next

                ' Double-brace shape, handled like the double bracket apart from the shape type.
                Case EnumObjectSelect.mm_CurlyBrace
                    ObjectCount = CurlyBraceArray(Index, PicNum)
                    For i = 1 To ObjectCount

                        If (i = DrawOrderNum) Then
                            temp = m_colCurlyBrace(Index).Item(CStr((PicNum - 1) * 1000 + i))

                            With temp

                                PY1 = .PX1 * CPixelToMillX
                                PX1 = .PY1 * CPixelToMillY
                                TempWidth = (.pX2 - .PX1) * CPixelToMillX
                                TempHeight = (.pY2 - .PY1) * CPixelToMillY

                            End With

                            Call ExcelSaveObjectPositioning(Index, PageSize, _
                                                           PY1, _
                                                           PX1, _
                                                           TempWidth, _
                                                           TempHeight, _
                                                           ColObjectWidth, _
                                                           RowObjectHeight, True)

                            PY1 = Xorg + PY1 / ExcelRowFactor
                            PX1 = Yorg + PX1 / ExcelRowFactor
                            TempWidth = TempWidth / ExcelRowFactor
                            TempHeight = TempHeight / ExcelRowFactor

                            ' テキストされている場合
                            If temp.FlagTextBoxShow Then
                                Call SetExcelSaveTextBoxSizeAdjust(TempWidth, TempHeight)
                            End If
                            MyShape = MyShapes.AddShape(MsoAutoShapeType.msoShapeDoubleBrace, _
                                                           PY1, PX1, _
                                                           TempWidth, TempHeight)
                            MyShape.Select()
                            Call SetSelectedObjectAttributeBeforeExcel2007(temp, xlBook, EnumObjectSelect.mm_CurlyBrace)
                            SetObjectNameCandidateArray(temp, MyShape.Name)
                            temp = Nothing
                            MRComObject(MyShape, False)

                        End If

                    Next

                Case EnumObjectSelect.mm_LeftBracket
                    ObjectCount = LeftBracketArray(Index, PicNum)
                    For i = 1 To ObjectCount

                        If (i = DrawOrderNum) Then
                            temp = m_colLeftBracket(Index).Item(CStr((PicNum - 1) * 1000 + i))

                            With temp

                                PY1 = .PX1 * CPixelToMillX
                                PX1 = .PY1 * CPixelToMillY
                                ' With text shown the width runs from PX1 to TX2 instead of pX2,
                                ' so the shape spans the text area as well as the bracket.
                                If .FlagTextBoxShow = False Then
                                    TempWidth = (.pX2 - .PX1) * CPixelToMillX
                                Else
                                    TempWidth = (.TX2 - .PX1) * CPixelToMillX
                                End If
                                TempHeight = (.pY2 - .PY1) * CPixelToMillY
                            End With

                            Call ExcelSaveObjectPositioning(Index, PageSize, _
                                                           PY1, _
                                                           PX1, _
                                                           TempWidth, _
                                                           TempHeight, _
                                                           ColObjectWidth, _
                                                           RowObjectHeight, True)

                            PY1 = Xorg + PY1 / ExcelRowFactor
                            PX1 = Yorg + PX1 / ExcelRowFactor
                            TempWidth = TempWidth / ExcelRowFactor
                            TempHeight = TempHeight / ExcelRowFactor

                            ' テキストされている場合
                            If temp.FlagTextBoxShow Then
                                Call SetExcelSaveTextBoxSizeAdjust(TempWidth, TempHeight)
                            End If

                            MyShape = MyShapes.AddShape(MsoAutoShapeType.msoShapeLeftBracket, _
                                                           PY1, PX1, _
                                                           TempWidth, TempHeight)
                            MyShape.Select()
                            Call SetSelectedObjectAttributeBeforeExcel2007(temp, xlBook, EnumObjectSelect.mm_LeftBracket)
                            SetObjectNameCandidateArray(temp, MyShape.Name)
                            temp = Nothing
                            MRComObject(MyShape, False)

                        End If


                    Next

                ' Arrows become straight lines between two mapped points. Both ends get the
                ' Xorg/Yorg offset because both are positions, not sizes.
                Case EnumObjectSelect.mm_Arrow
                    ObjectCount = ArrowArray(Index, PicNum)

                    For i = 1 To ObjectCount

                        If (i = DrawOrderNum) Then
                            temp = m_colArrow(Index).Item(CStr((PicNum - 1) * 1000 + i))

                            If temp.FlagGrouped Then
                                temp = GetReverseRotatedObject(temp, Index, PicNum, EnumObjectSelect.mm_Arrow)
                            End If

                            With temp
                                PY1 = .PX1 * CPixelToMillX
                                PX1 = .PY1 * CPixelToMillY
                                PY2 = .PX2 * CPixelToMillX
                                PX2 = .PY2 * CPixelToMillY
                            End With

                            ' False: PY2/PX2 hold the second endpoint here, not a size.
                            Call ExcelSaveObjectPositioning(Index, PageSize, PY1, PX1, PY2, PX2, ColObjectWidth, RowObjectHeight, False)

                            PY1 = Xorg + PY1 / ExcelRowFactor
                            PX1 = Yorg + PX1 / ExcelRowFactor
                            PY2 = Xorg + PY2 / ExcelRowFactor
                            PX2 = Yorg + PX2 / ExcelRowFactor

                            MyShape = MyShapes.AddLine(PY1, PX1, PY2, PX2)

                            MyShape.Select()
                            SelectedObj = ExcelAppliction.Selection
                            ShapeRange = SelectedObj.ShapeRange
                            MyLineFormat = ShapeRange.Line

                            ' Lines are styled through the selection's Line format: single style,
                            ' weight from retLineWeight, dash through SetExcelPenStyle, color from
                            ' retColor, and heads through SetExcelArrowHead. The line and balloon
                            ' branches repeat this sequence.
                            With MyLineFormat '.style, .ForeColor, .Weight, dashstyle, 
                                .Style = Office.MsoLineStyle.msoLineSingle
                                .Weight = retLineWeight(temp.LineWeightIndex)
                                Call SetExcelPenStyle(MyLineFormat, temp.PenStyle, False)
                                colorFormat = MyLineFormat.ForeColor
                                colorFormat.RGB = retColor(temp.LineColorIndex)
                                Call SetExcelArrowHead(temp, MyLineFormat)
                                SetObjectNameCandidateArray(temp, MyShape.Name)
                            End With

                            ' The measure group number is looked up for every arrow drawn, but
                            ' ExcelArrowDrawMeasure runs only for measured arrows and receives the
                            ' already mapped sheet endpoints.
                            Num = GetMeasureGroupNum(Index, PicNum, temp)

                            If temp.FlagMeasured Then '計測されている場合
                                Call ExcelArrowDrawMeasure(Index, xlBook, ColObjectWidth, RowObjectHeight, PageSize, _
                                                        PY1, PX1, PY2, PX2, PicNum, Num, i, temp.MeasureObjNum, False)
                            End If

                            temp = Nothing

                            MRComObject(MyLineFormat, False)
                            MRComObject(colorFormat, False)
                            MRComObject(MyShape, False)
                            MRComObject(SelectedObj, False)
                            MRComObject(ShapeRange, False)

                        End If
                    Next

                ' Line balloons take pl/pT as the box position and pw/ph as its size. The joint
                ' points are mapped separately and then written as callout adjustment values.
                Case EnumObjectSelect.mm_LineBalloon
                    ObjectCount = LineBalloonArray(Index, PicNum)

                    For i = 1 To ObjectCount

                        If (i = DrawOrderNum) Then
                            temp = m_colLineBalloon(Index).Item(CStr((PicNum - 1) * 1000 + i))

                            With temp

                                PY1 = .PL * CPixelToMillX
                                PX1 = .pT * CPixelToMillY
                                PY2 = .pw * CPixelToMillX
                                PX2 = .ph * CPixelToMillY

                            End With
                            Call ExcelSaveObjectPositioning(Index, PageSize, _
                                           PY1, PX1, _
                                           PY2, PX2, ColObjectWidth, _
                                           RowObjectHeight, True)

                            PY1 = Xorg + PY1 / ExcelRowFactor
                            PX1 = Yorg + PX1 / ExcelRowFactor
                            ' Only the position is offset. PY2/PX2 stay the width and height, and
                            ' they become the divisors of the adjustment fractions below.
                            PY2 = PY2 / ExcelRowFactor
                            PX2 = PX2 / ExcelRowFactor

                            Call SetExcelSaveTextBoxSizeAdjust(PY2, PX2)
                            ' The callout's six adjustments are set below from the joint points,
                            ' relative to this box.
                            MyShape = MyShapes.AddShape(MsoAutoShapeType.msoShapeLineCallout3, _
                                                                    PY1, PX1, _
                                                                    PY2, PX2)

                            MyShape.Select()
                            With temp
                                LG = .JointStartX * CPixelToMillX
                                LH = .JointStartY * CPixelToMillY
                                LX1 = .JointMiddleX * CPixelToMillX
                                LY1 = .JointMiddleY * CPixelToMillY
                            End With

                            ' False: both joint points are positions, so each pair is mapped as a
                            ' point.
                            Call ExcelSaveObjectPositioning(Index, PageSize, LG, LH, LX1, LY1, ColObjectWidth, RowObjectHeight, False)

                            LG = Xorg + LG / ExcelRowFactor
                            LH = Yorg + LH / ExcelRowFactor
                            LX1 = Xorg + LX1 / ExcelRowFactor
                            LY1 = Yorg + LY1 / ExcelRowFactor
                            ' Length of the last callout segment: five times CPixelToMillX,
                            ' divided by ExcelRowFactor, and stored as a negative fraction of the
                            ' width in Item(5).
                            LineLength = 5 * CPixelToMillX / ExcelRowFactor
                            Adjust = MyShape.Adjustments

                            ' Branches by where the joint start (LG, LH) lies relative to the
                            ' box's left-top corner. Adjustments are fractions of the box width
                            ' (PY2) and height (PX2): with left 100, width 50 and LG 80, Item(1)
                            ' is -(100 - 80) / 50 = -0.4. When LG equals PY1 or LH equals PX1, no
                            ' branch matches and the callout keeps its default adjustments.
                            If LG < PY1 And LH > PX1 Then

                                With Adjust
                                    .Item(1) = -(PY1 - LG) / PY2
                                    .Item(2) = (LH - PX1) / PX2

                                    .Item(3) = -(PY1 - LX1) / PY2
                                    .Item(4) = (LY1 - PX1) / PX2

                                    .Item(5) = -LineLength / PY2
                                    .Item(6) = (LY1 - PX1) / PX2

                                End With

                            ElseIf LG < PY1 And LH < PX1 Then

                                With Adjust
                                    .Item(1) = -(PY1 - LG) / PY2
                                    .Item(2) = -(PX1 - LH) / PX2

                                    .Item(3) = -(PY1 - LX1) / PY2
                                    .Item(4) = (LY1 - PX1) / PX2

                                    .Item(5) = -LineLength / PY2
                                    .Item(6) = (LY1 - PX1) / PX2

                                End With
                            ElseIf LG > PY1 And LH > PX1 Then

                                With Adjust
                                    .Item(1) = -(LG - PY2 - PY1) / PY2
                                    .Item(2) = (LH - PX1) / PX2
                                    .Item(3) = -(LX1 - PY2 - PY1) / PY2
                                    .Item(4) = (LY1 - PX1) / PX2
                                    .Item(5) = -LineLength / PY2
                                    .Item(6) = (LY1 - PX1) / PX2
                                    MyShape.Flip(Office.MsoFlipCmd.msoFlipHorizontal)
                                End With
                            ElseIf LG > PY1 And LH < PX1 Then

                                With Adjust
                                    .Item(1) = -(LG - PY2 - PY1) / PY2
                                    .Item(2) = -(PX1 - LH) / PX2

                                    .Item(3) = -(LX1 - PY2 - PY1) / PY2
                                    .Item(4) = -(PX1 - LY1) / PX2

                                    .Item(5) = -LineLength / PY2
                                    .Item(6) = (LY1 - PX1) / PX2

                                    MyShape.Flip(Office.MsoFlipCmd.msoFlipHorizontal)

                                End With

                            End If

                            ' Adjustments is released before the selection is read again for the
                            ' line format.
                            MRComObject(Adjust, False)

                            ' The balloon's outline gets the same line styling as arrows,
                            ' including arrow heads, before its text attributes are applied.
                            SelectedObj = ExcelAppliction.Selection
                            ShapeRange = SelectedObj.ShapeRange
                            MyLineFormat = ShapeRange.Line

                            With MyLineFormat
                                .Style = Office.MsoLineStyle.msoLineSingle
                                .Weight = retLineWeight(temp.LineWeightIndex)
                                Call SetExcelPenStyle(MyLineFormat, temp.PenStyle, False)
                                colorFormat = MyLineFormat.ForeColor
                                colorFormat.RGB = retColor(temp.LineColorIndex)
                                Call SetExcelArrowHead(temp, MyLineFormat)
                            End With

                            Call SetSelectedObjectAttributeBeforeExcel2007(temp, xlBook, EnumObjectSelect.mm_LineBalloon)
                            SetObjectNameCandidateArray(temp, MyShape.Name)

                            MRComObject(MyLineFormat, False)
                            MRComObject(colorFormat, False)
                            MRComObject(MyShape, False)
                            MRComObject(SelectedObj, False)
                            MRComObject(ShapeRange, False)

                            temp = Nothing

                        End If

                    Next

                ' Straight lines use the same endpoint mapping and styling as arrows, without the
                ' measurement step.
                Case EnumObjectSelect.mm_Line
                    ObjectCount = LineArray(Index, PicNum)

                    For i = 1 To ObjectCount

                        If (i = DrawOrderNum) Then
                            temp = m_colLine(Index).Item(CStr((PicNum - 1) * 1000 + i))

                            If temp.FlagGrouped Then
                                temp = GetReverseRotatedObject(temp, Index, PicNum, EnumObjectSelect.mm_Line)
                            End If

                            With temp
                                PY1 = .PX1 * CPixelToMillX
                                PX1 = .PY1 * CPixelToMillY
                                PY2 = .pX2 * CPixelToMillX
                                PX2 = .pY2 * CPixelToMillY
                            End With

                            Call ExcelSaveObjectPositioning(Index, PageSize, PY1, PX1, PY2, PX2, ColObjectWidth, RowObjectHeight, False)

                            PY1 = Xorg + PY1 / ExcelRowFactor
                            PX1 = Yorg + PX1 / ExcelRowFactor
                            PY2 = Xorg + PY2 / ExcelRowFactor
                            PX2 = Yorg + PX2 / ExcelRowFactor

                            MyShape = MyShapes.AddLine(PY1, PX1, PY2, PX2)

                            MyShape.Select()
                            SelectedObj = ExcelAppliction.Selection
                            ShapeRange = SelectedObj.ShapeRange
                            MyLineFormat = ShapeRange.Line

                            With MyLineFormat '.style, .ForeColor, .Weight, dashstyle, 
                                .Style = Office.MsoLineStyle.msoLineSingle
                                .Weight = retLineWeight(temp.LineWeightIndex)
                                Call SetExcelPenStyle(MyLineFormat, temp.PenStyle, False)
                                colorFormat = MyLineFormat.ForeColor
                                colorFormat.RGB = retColor(temp.LineColorIndex)
                                Call SetExcelArrowHead(temp, MyLineFormat)
                            End With
                            SetObjectNameCandidateArray(temp, MyShape.Name)

                            MRComObject(MyLineFormat, False)
                            MRComObject(colorFormat, False)
                            MRComObject(MyShape, False)
                            MRComObject(SelectedObj, False)
                            MRComObject(ShapeRange, False)
                            temp = Nothing
                        End If
                    Next


                ' Clip pictures are inserted from image files in the album's clip folder, keeping
                ' the file's image on the sheet.
                Case EnumObjectSelect.mm_ClipPic
                    ObjectCount = ClipPicArray(Index, PicNum)
                    For i = 1 To ObjectCount
                        If (i = DrawOrderNum) Then
                            temp = m_colClipPic(Index).Item(CStr((PicNum - 1) * 1000 + i))

                            With temp

                                ' Clip pictures whose Index property is 1 are not drawn by this
                                ' routine.
                                If .Index = 1 Then
                                    temp = Nothing
                                    Continue For
                                End If
                                PY1 = .PX1 * CPixelToMillX
                                PX1 = .PY1 * CPixelToMillY
                                PY2 = (.pX2 - .PX1) * CPixelToMillX
                                PX2 = (.pY2 - .PY1) * CPixelToMillY
                                ' When GetAlbumBKBoardLocation returns True, its corners replace
                                ' the stored rectangle, and width and height come from their
                                ' differences.
                                PaperSize = GetOrgPaperSize() 'add 20070511

                                If GetAlbumBKBoardLocation(PicNum, CType(temp, cClipPic), ShapeTopLeftX, ShapeTopLeftY, _
                                                    ButtomRightX, ButtomRightY, 0, 0, CPixelToMillX, PaperSize) Then
                                    PY1 = ShapeTopLeftX
                                    PX1 = ShapeTopLeftY
                                    PY2 = ButtomRightX - ShapeTopLeftX
                                    PX2 = ButtomRightY - ShapeTopLeftY
                                End If

                                sFileName = .FileName
                            End With

                            ' The path is built by plain concatenation of the album folder,
                            ' ClipFolder and the file name, so the folder values must carry their
                            ' own separators.
                            sFilePath = m_AlbumDataFolderPath & ClipFolder & sFileName
                            ' A missing image file skips the object without a message, and no
                            ' shape is added.
                            If Not System.IO.File.Exists(sFilePath) Then temp = Nothing : Continue For

                            Call ExcelSaveObjectPositioning(Index, PageSize, PY1, PX1, PY2, PX2, ColObjectWidth, RowObjectHeight, True)

                            PY1 = Xorg + PY1 / ExcelRowFactor
                            PX1 = Yorg + PX1 / ExcelRowFactor
                            PY2 = PY2 / ExcelRowFactor
                            PX2 = PX2 / ExcelRowFactor

                            ' LinkToFile is False and SaveWithDocument True, so the image is
                            ' stored in the workbook rather than linked to the file.
                            MyShape = MyShapes.AddPicture(sFilePath, Office.MsoTriState.msoFalse, _
                                                              Office.MsoTriState.msoTrue, PY1, PX1, _
                                                              PY2, PX2)
                            With MyShape
                                .Select()
                                ' Aspect ratio is locked after insertion, and free-floating
                                ' placement keeps the picture from moving or resizing with cells.
                                .LockAspectRatio = MsoTriState.msoTrue
                                .Placement = Excel.XlPlacement.xlFreeFloating
                            End With

                            ' The picture's border uses the object's line weight, pen style and
                            ' color; no arrow heads are applied here.
                            SelectedObj = ExcelAppliction.Selection
                            ShapeRange = SelectedObj.ShapeRange
                            MyLineFormat = ShapeRange.Line

                            With MyLineFormat
                                .Style = Office.MsoLineStyle.msoLineSingle
                                .Weight = retLineWeight(temp.LineWeightIndex)
                                Call SetExcelPenStyle(MyLineFormat, temp.PenStyle, False)
                                colorFormat = MyLineFormat.ForeColor
                                colorFormat.RGB = retColor(temp.LineColorIndex)
                            End With
                            SetObjectNameCandidateArray(temp, MyShape.Name)

                            MRComObject(MyLineFormat, False)
                            MRComObject(colorFormat, False)
                            MRComObject(MyShape, False)
                            MRComObject(SelectedObj, False)
                            MRComObject(ShapeRange, False)

                            temp = Nothing

                        End If

                    Next


                ' Polygons and polylines are rebuilt node by node as freeform shapes. Objects with
                ' one point or fewer are skipped.
                Case EnumObjectSelect.mm_Polygon
                    ObjectCount = PolygonArray(Index, PicNum)

                    For i = 1 To ObjectCount

                        If (i = DrawOrderNum) Then
                            temp = m_colPolygon(Index).Item(CStr((PicNum - 1) * 1000 + i))

                            If temp.FlagGrouped Then
                                temp = GetReverseRotatedObject(temp, Index, PicNum, EnumObjectSelect.mm_Polygon)
                            End If
                            If temp.NumPoint <= 1 Then Continue For

                            VectorDegree = GetDegree(temp.rotation * 180 / PI)

                            ' Closed polygons and straight polylines use straight segments, and
                            ' curve polylines use curved ones. Any other polyline type falls back
                            ' to straight segments and jumps to the scaled build at NextStep.
                            If temp.FreeFormType = mPolygonObject.EnumFreeFormType.mm_Polygon Then
                                FreeFormType = MsoSegmentType.msoSegmentLine
                            ElseIf temp.PolyLineType = mPolygonObject.EnumPolyLineType.mm_LineTypePolyLine Then
                                FreeFormType = MsoSegmentType.msoSegmentLine
                            ElseIf temp.PolyLineType = mPolygonObject.EnumPolyLineType.mm_LineTypeCurve Then
                                FreeFormType = MsoSegmentType.msoSegmentCurve
                            Else
                                FreeFormType = MsoSegmentType.msoSegmentLine

                                GoTo NextStep
                            End If
                            ' Add 20080226 -----
                            If FreeFormType = MsoSegmentType.msoSegmentLine AndAlso _
                            PolygonIncludeMinDistance(CType(temp, cPolygon)) = True Then
                                ' Straight-segment shapes for which PolygonIncludeMinDistance
                                ' returns True also take the scaled build instead of the direct
                                ' one below.
                                GoTo NextStep
                            End If
                            ' Add 20080226 -----
                            With temp
                                PY1 = .PX(0) * CPixelToMillX
                                PX1 = .PY(0) * CPixelToMillY
                            End With

                            ' First node: only the first pair is a position; the zeros fill the
                            ' second pair, and the False flag marks it as a point.
                            Call ExcelSaveObjectPositioning(Index, PageSize, PY1, PX1, 0, 0, ColObjectWidth, RowObjectHeight, False)

                            PY1 = Xorg + PY1 / ExcelRowFactor
                            PX1 = Yorg + PX1 / ExcelRowFactor

                            FreeForm = MyShapes.BuildFreeform(Office.MsoEditingType.msoEditingAuto, _
                                                              PY1, PX1)

                            With FreeForm
                                ' Each further point is mapped and added as a node; the current
                                ' point travels in the second pair of ExcelSaveObjectPositioning.
                                For j = 1 To temp.NumPoint - 1

                                    PY1 = temp.PX(j) * CPixelToMillX
                                    PX1 = temp.PY(j) * CPixelToMillY
                                    Call ExcelSaveObjectPositioning(Index, PageSize, PY2, PX2, PY1, PX1, ColObjectWidth, RowObjectHeight, False)
                                    PY1 = Xorg + PY1 / ExcelRowFactor
                                    PX1 = Yorg + PX1 / ExcelRowFactor
                                    .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                    PY1, PX1)

                                Next

                                ' Closed outlines repeat the first point as the last node: always
                                ' for polygons, and for polylines only when FlagClosedCurve is
                                ' set.
                                If (temp.FreeFormType = mPolygonObject.EnumFreeFormType.mm_Polygon) Or _
                                    (temp.FreeFormType = mPolygonObject.EnumFreeFormType.mm_PolyLine And temp.FlagClosedCurve) Then

                                    PY1 = temp.PX(0) * CPixelToMillX
                                    PX1 = temp.PY(0) * CPixelToMillY

                                    Call ExcelSaveObjectPositioning(Index, PageSize, PY2, PX2, PY1, PX1, ColObjectWidth, RowObjectHeight, False)

                                    PY1 = Xorg + PY1 / ExcelRowFactor
                                    PX1 = Yorg + PX1 / ExcelRowFactor

                                    .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                    PY1, PX1)
                                End If

                                ' ConvertToShape turns the builder into a real shape, which is
                                ' then selected so its ShapeRange can be rotated.
                                MyShape = .ConvertToShape()
                            End With
                            MyShape.Select()

                            SelectedObj = ExcelAppliction.Selection
                            ShapeRange = SelectedObj.ShapeRange
                            ShapeRange.IncrementRotation(VectorDegree)

                            ' The direct build jumps over the scaled build and continues with the
                            ' shared styling at Step02.
                            GoTo Step02
NextStep:
                            ' Scaled build: the freeform is drawn ScaleCount times larger around a
                            ' reference point and shrunk back afterwards. ScaleRatio is the
                            ' smaller of the two fit ratios: for Index 0, the cell extents against
                            ' the page size; otherwise MamezuAdjustScaleX against
                            ' MamezuAdjustScaleY.
                            If Index = 0 Then
                                If ColObjectWidth / PageSize.Width < RowObjectHeight / PageSize.Height Then
                                    ScaleRatio = ColObjectWidth / PageSize.Width
                                Else
                                    ScaleRatio = RowObjectHeight / PageSize.Height
                                End If
                            Else
                                If MamezuAdjustScaleX < MamezuAdjustScaleY Then
                                    ScaleRatio = MamezuAdjustScaleX
                                Else
                                    ScaleRatio = MamezuAdjustScaleY
                                End If

                            End If

                            ' 9 ^ 0.5 is 3, so TempLong is three CPixelToMillX units at
                            ' ScaleRatio, divided by ExcelRowFactor. ScaleCount rounds
                            ' MinPointDistance / TempLong up to a multiple of ten: a ratio of 25
                            ' gives Ceiling(2.5) = 3, then 30. A ratio of 0 or below is forced to
                            ' 1 and gives 10.
                            TempLong = 9 ^ 0.5 * CPixelToMillX * ScaleRatio
                            TempLong = TempLong / ExcelRowFactor
                            ScaleCount = Ceiling(MinPointDistance / TempLong / 10)
                            If ScaleCount <= 0 Then ScaleCount = 1
                            ScaleCount = ScaleCount * 10

                            With temp
                                PY1 = .PX(0) * CPixelToMillX
                                PX1 = .PY(0) * CPixelToMillY

                                ' XRatio/YRatio are the top-left (Rect_tlX/Rect_tlY) scaled by the
                                ' page fit for Index 0, or by the MamezuAdjustScale values
                                ' otherwise, and divided by ExcelRowFactor. Offset by Xorg/Yorg,
                                ' they are the fixed point of the enlargement.
                                If Index = 0 Then
                                    XRatio = .Rect_tlX * CPixelToMillX * ColObjectWidth / PageSize.Width / ExcelRowFactor
                                    YRatio = .Rect_tlY * CPixelToMillY * RowObjectHeight / PageSize.Height / ExcelRowFactor
                                Else
                                    XRatio = .Rect_tlX * CPixelToMillX * MamezuAdjustScaleX / ExcelRowFactor
                                    YRatio = .Rect_tlY * CPixelToMillY * MamezuAdjustScaleY / ExcelRowFactor
                                End If
                            End With

                            Call ExcelSaveObjectPositioning(Index, PageSize, PY1, PX1, 0, 0, ColObjectWidth, RowObjectHeight, False)

                            ' Each point keeps the origin (Xorg + XRatio, Yorg + YRatio) and
                            ' multiplies its distance from it by ScaleCount. With XRatio 20, a
                            ' divided x of 25 and ScaleCount 10, the node lands at Xorg + 20 + 5 *
                            ' 10 = Xorg + 70.
                            PY1 = Xorg + XRatio + (PY1 / ExcelRowFactor - XRatio) * ScaleCount
                            PX1 = Yorg + YRatio + (PX1 / ExcelRowFactor - YRatio) * ScaleCount
                            ShapeTopLeftX = PY1
                            ShapeTopLeftY = PX1


                            FreeForm = MyShapes.BuildFreeform(Office.MsoEditingType.msoEditingAuto, _
                                                              PY1, PX1)

                            With FreeForm
                                For j = 1 To temp.NumPoint - 1

                                    PY1 = temp.PX(j) * CPixelToMillX
                                    PX1 = temp.PY(j) * CPixelToMillY
                                    Call ExcelSaveObjectPositioning(Index, PageSize, PY2, PX2, PY1, PX1, ColObjectWidth, RowObjectHeight, False)
                                    PY1 = Xorg + XRatio + (PY1 / ExcelRowFactor - XRatio) * ScaleCount
                                    PX1 = Yorg + YRatio + (PX1 / ExcelRowFactor - YRatio) * ScaleCount
                                    .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                    PY1, PX1)
                                    ShapeTopLeftX = PY1
                                    ShapeTopLeftY = PX1
                                Next

                                If (temp.FreeFormType = mPolygonObject.EnumFreeFormType.mm_Polygon) Or _
                                    (temp.FreeFormType = mPolygonObject.EnumFreeFormType.mm_PolyLine And temp.FlagClosedCurve) Then

                                    PY1 = temp.PX(0) * CPixelToMillX
                                    PX1 = temp.PY(0) * CPixelToMillY

                                    Call ExcelSaveObjectPositioning(Index, PageSize, PY2, PX2, PY1, PX1, ColObjectWidth, RowObjectHeight, False)

                                    PY1 = Xorg + XRatio + (PY1 / ExcelRowFactor - XRatio) * ScaleCount
                                    PX1 = Yorg + YRatio + (PX1 / ExcelRowFactor - YRatio) * ScaleCount
                                    .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                    PY1, PX1)
                                End If

                                MyShape = .ConvertToShape()
                            End With

                            MyShape.Select()
                            SelectedObj = ExcelAppliction.Selection
                            ShapeRange = SelectedObj.ShapeRange
                            ' Shrinking by 1 / ScaleCount in both directions reverses the
                            ' enlargement. The shrink keeps the shape's own top-left corner in
                            ' place.
                            ShapeRange.ScaleWidth(1 / ScaleCount, MsoTriState.msoFalse, Office.MsoScaleFrom.msoScaleFromTopLeft)
                            ShapeRange.ScaleHeight(1 / ScaleCount, MsoTriState.msoFalse, Office.MsoScaleFrom.msoScaleFromTopLeft)
                            ' Rotation is applied after the shrink, so it acts on the final-size
                            ' shape.
                            ShapeRange.IncrementRotation(VectorDegree)

' Shared styling for both builds; ShapeRange and MyShape come from whichever path reached this
' label.
Step02:
                            MyLineFormat = ShapeRange.Line
                            With MyLineFormat '.style, .ForeColor, .Weight, dashstyle,
                                .Style = Office.MsoLineStyle.msoLineSingle
                                .Weight = retLineWeight(temp.LineWeightIndex)
                                Call SetExcelPenStyle(MyLineFormat, temp.PenStyle, False)
                                colorFormat = MyLineFormat.ForeColor
                                colorFormat.RGB = retColor(temp.LineColorIndex)
                                ' Arrow heads are set only on open polylines with a transparent
                                ' background; closed or filled shapes get none.
                                If temp.FreeFormType = mPolygonObject.EnumFreeFormType.mm_PolyLine AndAlso _
                                    (temp.FlagClosedCurve = False And temp.BackColorIndex = PMColor.mm_TRANSPARENT) Then
                                    Call SetExcelArrowHead(temp, MyLineFormat)
                                End If

                                MRComObject(colorFormat, False)
                            End With

                            ' The fill is always made solid. A transparent background is expressed
                            ' as Transparency 1 rather than by hiding the fill, and alpha blending
                            ' goes through GetExcelTransparency of AlphaBlendPercent.
                            Fill = ShapeRange.Fill
                            Fill.Solid()
                            colorFormat = Fill.ForeColor

                            If temp.BackColorIndex <> PMColor.mm_TRANSPARENT Then

                                colorFormat.RGB = retColor(temp.BackColorIndex)
                                If temp.FlagAlphaBlend Then
                                    Fill.Transparency = GetExcelTransparency(temp.AlphaBlendPercent)
                                Else
                                    Fill.Transparency = 0.0
                                End If

                            Else
                                Fill.Transparency = 1
                            End If

                            SetObjectNameCandidateArray(temp, MyShape.Name)
                            temp = Nothing
                            MRComObject(colorFormat, False)
                            MRComObject(Fill, False)
                            MRComObject(MyLineFormat, False)
                            MRComObject(FreeForm, False)
                            MRComObject(MyShape, False)
                            MRComObject(SelectedObj, False)
                            MRComObject(ShapeRange, False)
                        End If

                    Next


                ' Poles are drawn as a striped band along a segment. The parts are a first partial
                ' band, PoleCount bands of one interval each, a last band to the far end, an
                ' optional outline, and a group of all of them.
                Case EnumObjectSelect.mm_Pole
                    ' Four corners per band in sheet coordinates; PrevDrawPoint collects the
                    ' outline corners.
                    ReDim DrawPoint(3)
                    ReDim PrevDrawPoint(3)
                    ObjectCount = PoleArray(Index, PicNum)

                    For i = 1 To ObjectCount

                        If (i = DrawOrderNum) Then
                            temp = m_colPole(Index).Item(CStr((PicNum - 1) * 1000 + i))

                            FreeFormType = MsoSegmentType.msoSegmentLine

                            With temp

                                PAx1 = .PX1 * CPixelToMillX
                                Pay1 = .PY1 * CPixelToMillY
                                PX2 = .PX2 * CPixelToMillX
                                PY2 = .PY2 * CPixelToMillY
                                ' A pole whose two ends coincide has no direction and is skipped.
                                If PAx1 = PX2 And Pay1 = PY2 Then
                                    temp = Nothing
                                    Continue For
                                Else
                                    BackColor = retColor(.LineColorIndex)
                                    PoleStyle = .PenStyle
                                    PoleLineWeight = retLineWeight(.LineWeightIndex)
                                    ' A StartColorIndex other than 0 swaps the two band colors, so
                                    ' the first band takes the back color. BackColor itself holds
                                    ' the outline's line color from LineColorIndex.
                                    If .StartColorIndex = 0 Then
                                        ForeColor = retColor(.PoleForeColorIndex)
                                        BPColorIndex = retColor(.PoleBackColorIndex)
                                    Else
                                        BPColorIndex = retColor(.PoleForeColorIndex)
                                        ForeColor = retColor(.PoleBackColorIndex)
                                    End If
                                    ' Interval and excluded distance are in the same measure as
                                    ' Distance and are rescaled below so that Distance matches the
                                    ' drawn line length.
                                    ScaleDistance = .Distance
                                    ScalePoleExcludedDistance = .ExcludedDistance
                                    ScalePoleWidth = .PoleWidth
                                    ScalePoleInterval = .PoleInterval
                                End If
                            End With
                            '2. 一本の直線を描きます。
                            ScalePoleWidth = ScalePoleWidth / ExcelRowFactor

                            ' Both ends are positions (False). Unlike the other branches, PX2 and
                            ' PY2 hold the end's x and y here, and the shifted copies go into
                            ' PX2Temp/PY2Temp.
                            Call ExcelSaveObjectPositioning(Index, PageSize, PAx1, Pay1, PX2, PY2, ColObjectWidth, RowObjectHeight, False)
                            PAx1 = Xorg + PAx1 / ExcelRowFactor
                            Pay1 = Yorg + Pay1 / ExcelRowFactor
                            PX2Temp = Xorg + PX2 / ExcelRowFactor
                            PY2Temp = Yorg + PY2 / ExcelRowFactor
                            ' Bands are laid out in a local frame centred on the segment midpoint,
                            ' with x along the pole. They are then rotated by RectAngle and moved
                            ' back by RectCenter.
                            RectCenterX = (PAx1 + PX2Temp) / 2
                            RectCenterY = (Pay1 + PY2Temp) / 2
                            LineLength = CSng(Sqrt((PAx1 - PX2Temp) * (PAx1 - PX2Temp) + (Pay1 - PY2Temp) * (Pay1 - PY2Temp)))

                            ' Example: Distance 100, interval 10 and a drawn length of 200 give an
                            ' interval of 20; the excluded distance is scaled by the same factor.
                            ScalePoleInterval *= LineLength / ScaleDistance

                            ScalePoleExcludedDistance *= LineLength / ScaleDistance

                            RectAngle = GetPoleAngle(PAx1, Pay1, PX2Temp, PY2Temp)
                            ' TempB moves the corners of the two long sides in opposite directions
                            ' along the pole, slanting each band edge by -W/2 * tan(RectAngle). At
                            ' 45 degrees with width 4, TempB is -2. Ends stay square when
                            ' FlagEndRightAngle is set or the angle is outside ±PI/3.
                            If temp.FlagEndRightAngle Then
                                TempB = 0
                            Else
                                If RectAngle >= -CSng(PI / 3) And RectAngle <= CSng(PI / 3) Then
                                    TempB = -1 * ScalePoleWidth / 2 * Tan(RectAngle)
                                Else
                                    TempB = 0
                                End If
                            End If

                            ' TempL is the length of the first band, before the regular intervals
                            ' start. Example: interval 50 with excluded 20 gives 30. With excluded
                            ' 130, Ceiling(2.6) gives 3 intervals, so 150 - 130 = 20.
                            If ScalePoleExcludedDistance < ScalePoleInterval Then
                                TempL = ScalePoleInterval - ScalePoleExcludedDistance
                            Else
                                TempL = CSng(Ceiling(ScalePoleExcludedDistance / ScalePoleInterval)) * ScalePoleInterval - ScalePoleExcludedDistance
                            End If

                            ' Full bands after the first are Floor((length - TempL) / interval).
                            ' Length 200, TempL 30 and interval 50 give Floor(3.4) = 3, and the
                            ' remaining 20 form the last band.
                            PoleCount = CInt(Floor((LineLength - TempL) / ScalePoleInterval))

                            ' First band corners: 0 at the start on the +W/2 side, 1 at the start
                            ' on the -W/2 side, and 2 and 3 at TempL on the -W/2 and +W/2 sides.
                            ' Each corner is shifted by plus or minus TempB.
                            RectAngleObjCenterX = -LineLength / 2 - TempB
                            RectAngleObjCenterY = ScalePoleWidth / 2
                            ' RotateXY returns the rotated local offset in
                            ' TempCenterX/TempCenterY; adding RectCenter gives the sheet position.
                            RotateXY(RectAngleObjCenterX, RectAngleObjCenterY, RectAngle, TempCenterX, TempCenterY)

                            DrawPoint(0).X = TempCenterX + RectCenterX
                            DrawPoint(0).Y = TempCenterY + RectCenterY

                            RectAngleObjCenterX = -LineLength / 2 + TempB
                            RectAngleObjCenterY = -ScalePoleWidth / 2
                            RotateXY(RectAngleObjCenterX, RectAngleObjCenterY, RectAngle, TempCenterX, TempCenterY)

                            DrawPoint(1).X = TempCenterX + RectCenterX
                            DrawPoint(1).Y = TempCenterY + RectCenterY
                            ' The start corners are saved now for the outline drawn after the last
                            ' band.
                            PrevDrawPoint(0) = DrawPoint(0)
                            PrevDrawPoint(1) = DrawPoint(1)

                            RectAngleObjCenterX = -LineLength / 2 + TempL + TempB
                            RectAngleObjCenterY = -ScalePoleWidth / 2
                            RotateXY(RectAngleObjCenterX, RectAngleObjCenterY, RectAngle, TempCenterX, TempCenterY)

                            DrawPoint(2).X = TempCenterX + RectCenterX
                            DrawPoint(2).Y = TempCenterY + RectCenterY

                            RectAngleObjCenterX = -LineLength / 2 + TempL - TempB
                            RectAngleObjCenterY = ScalePoleWidth / 2
                            RotateXY(RectAngleObjCenterX, RectAngleObjCenterY, RectAngle, TempCenterX, TempCenterY)
                            DrawPoint(3).X = TempCenterX + RectCenterX
                            DrawPoint(3).Y = TempCenterY + RectCenterY
                            ' GetTopLeftAndRatio returns ClipPoint and sets AdjheightOrgX. The
                            ' nodes are placed at that factor about ClipPoint, and the shape is
                            ' later scaled by the reciprocal from its top-left, the same
                            ' enlarge-then-shrink approach as the scaled polygon build.
                            ClipPoint = GetTopLeftAndRatio(Index, DrawPoint, PageSize, _
                                                            ColObjectWidth, RowObjectHeight, AdjheightOrgX)

                            FreeForm = MyShapes.BuildFreeform(Office.MsoEditingType.msoEditingAuto, _
                                                              ClipPoint.X + (DrawPoint(0).X - ClipPoint.X) * AdjheightOrgX, _
                                                              ClipPoint.Y + (DrawPoint(0).Y - ClipPoint.Y) * AdjheightOrgX)
                            With FreeForm
                                .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                ClipPoint.X + (DrawPoint(1).X - ClipPoint.X) * AdjheightOrgX, _
                                                                ClipPoint.Y + (DrawPoint(1).Y - ClipPoint.Y) * AdjheightOrgX)
                                .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                ClipPoint.X + (DrawPoint(2).X - ClipPoint.X) * AdjheightOrgX, _
                                                                ClipPoint.Y + (DrawPoint(2).Y - ClipPoint.Y) * AdjheightOrgX)
                                .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                ClipPoint.X + (DrawPoint(3).X - ClipPoint.X) * AdjheightOrgX, _
                                                                ClipPoint.Y + (DrawPoint(3).Y - ClipPoint.Y) * AdjheightOrgX)
                                .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                ClipPoint.X + (DrawPoint(0).X - ClipPoint.X) * AdjheightOrgX, _
                                                                ClipPoint.Y + (DrawPoint(0).Y - ClipPoint.Y) * AdjheightOrgX)
                                MyShape = .ConvertToShape()
                                ' Every part's name goes into PoleShapeNames so the bands and the outline can
                                ' be grouped at the end.
                                ReDim Preserve PoleShapeNames(cDrawPicture.GetUbound(PoleShapeNames, 0) + 1)
                                PoleShapeNames(cDrawPicture.GetUbound(PoleShapeNames, 0)) = MyShape.Name
                            End With

                            MyShape.Select()
                            SelectedObj = ExcelAppliction.Selection
                            ShapeRange = SelectedObj.ShapeRange
                            ' Undo the AdjheightOrgX scaling, keeping the shape's top-left corner
                            ' fixed.
                            ShapeRange.ScaleWidth(1 / AdjheightOrgX, MsoTriState.msoFalse, Office.MsoScaleFrom.msoScaleFromTopLeft)
                            ShapeRange.ScaleHeight(1 / AdjheightOrgX, MsoTriState.msoFalse, Office.MsoScaleFrom.msoScaleFromTopLeft)
                            'Add 20080115 極細線対応
                            MyLineFormat = ShapeRange.Line
                            ' Band outlines are hidden and fully transparent, so only the fills
                            ' show; the outline is drawn as a separate shape at the end.
                            With MyLineFormat
                                .Style = Office.MsoLineStyle.msoLineSingle
                                .Transparency = 1
                                .Visible = MsoTriState.msoFalse
                                Call MRComObject(colorFormat, False)
                            End With
                            '-----------------------
                            Fill = ShapeRange.Fill
                            Fill.Solid()
                            ' A color value of -1 hides the fill entirely instead of painting it;
                            ' the first band uses ForeColor.
                            If ForeColor <> -1 Then
                                Fill.Transparency = 0
                                colorFormat = Fill.ForeColor
                                colorFormat.RGB = ForeColor
                            Else
                                Fill.Visible = MsoTriState.msoFalse
                            End If

                            Call MRComObject(colorFormat, False)
                            Call MRComObject(Fill, False)
                            Call MRComObject(MyLineFormat, False)
                            Call MRComObject(FreeForm, False)
                            Call MRComObject(MyShape, False)
                            Call MRComObject(SelectedObj, False)
                            Call MRComObject(ShapeRange, False)
                            ' The next band starts where this one ended: its corners 0 and 1 are
                            ' the old corners 3 and 2.
                            DrawPoint(0) = DrawPoint(3)
                            DrawPoint(1) = DrawPoint(2)
                            ' Band k ends at TempL + k * interval. Odd k takes BPColorIndex and
                            ' even k takes ForeColor, so colors alternate after the first band's
                            ' ForeColor. With PoleCount 0 or below the loop does nothing, and the
                            ' last band follows the first directly.
                            For k = 1 To PoleCount
                                'X(2k+1),Y(2k+1)ーX(2k+2),Y(2k+2)
                                RectAngleObjCenterX = -LineLength / 2 + TempL + k * ScalePoleInterval + TempB
                                RectAngleObjCenterY = -ScalePoleWidth / 2
                                RotateXY(RectAngleObjCenterX, RectAngleObjCenterY, RectAngle, TempCenterX, TempCenterY)
                                DrawPoint(2).X = TempCenterX + RectCenterX
                                DrawPoint(2).Y = TempCenterY + RectCenterY
                                RectAngleObjCenterX = -LineLength / 2 + TempL + k * ScalePoleInterval - TempB
                                RectAngleObjCenterY = ScalePoleWidth / 2
                                RotateXY(RectAngleObjCenterX, RectAngleObjCenterY, RectAngle, TempCenterX, TempCenterY)
                                DrawPoint(3).X = TempCenterX + RectCenterX
                                DrawPoint(3).Y = TempCenterY + RectCenterY
                                ClipPoint = GetTopLeftAndRatio(Index, DrawPoint, PageSize, _
                                                                ColObjectWidth, RowObjectHeight, AdjheightOrgX)

                                FreeForm = MyShapes.BuildFreeform(Office.MsoEditingType.msoEditingAuto, _
                                                  ClipPoint.X + (DrawPoint(0).X - ClipPoint.X) * AdjheightOrgX, _
                                                  ClipPoint.Y + (DrawPoint(0).Y - ClipPoint.Y) * AdjheightOrgX)
                                With FreeForm
                                    .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                    ClipPoint.X + (DrawPoint(1).X - ClipPoint.X) * AdjheightOrgX, _
                                                                    ClipPoint.Y + (DrawPoint(1).Y - ClipPoint.Y) * AdjheightOrgX)
                                    .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                    ClipPoint.X + (DrawPoint(2).X - ClipPoint.X) * AdjheightOrgX, _
                                                                    ClipPoint.Y + (DrawPoint(2).Y - ClipPoint.Y) * AdjheightOrgX)
                                    .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                    ClipPoint.X + (DrawPoint(3).X - ClipPoint.X) * AdjheightOrgX, _
                                                                    ClipPoint.Y + (DrawPoint(3).Y - ClipPoint.Y) * AdjheightOrgX)
                                    .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                    ClipPoint.X + (DrawPoint(0).X - ClipPoint.X) * AdjheightOrgX, _
                                                                    ClipPoint.Y + (DrawPoint(0).Y - ClipPoint.Y) * AdjheightOrgX)
                                    MyShape = .ConvertToShape()
                                    ReDim Preserve PoleShapeNames(cDrawPicture.GetUbound(PoleShapeNames, 0) + 1)
                                    PoleShapeNames(cDrawPicture.GetUbound(PoleShapeNames, 0)) = MyShape.Name
                                End With

                                MyShape.Select()
                                SelectedObj = ExcelAppliction.Selection
                                ShapeRange = SelectedObj.ShapeRange
                                ShapeRange.ScaleWidth(1 / AdjheightOrgX, MsoTriState.msoFalse, Office.MsoScaleFrom.msoScaleFromTopLeft)
                                ShapeRange.ScaleHeight(1 / AdjheightOrgX, MsoTriState.msoFalse, Office.MsoScaleFrom.msoScaleFromTopLeft)
                                'Add 20080115 極細線対応
                                MyLineFormat = ShapeRange.Line
                                With MyLineFormat
                                    .Style = Office.MsoLineStyle.msoLineSingle
                                    .Transparency = 1
                                    .Visible = MsoTriState.msoFalse
                                    Call MRComObject(colorFormat, False)
                                End With
                                '-----------------------
                                Fill = ShapeRange.Fill
                                Fill.Solid()

                                If k Mod 2 = 0 Then
                                    If ForeColor <> -1 Then
                                        Fill.Transparency = 0
                                        colorFormat = Fill.ForeColor
                                        colorFormat.RGB = ForeColor
                                    Else
                                        Fill.Visible = MsoTriState.msoFalse
                                    End If

                                Else
                                    If BPColorIndex <> -1 Then
                                        Fill.Transparency = 0
                                        colorFormat = Fill.ForeColor
                                        colorFormat.RGB = BPColorIndex
                                    Else
                                        Fill.Visible = MsoTriState.msoFalse
                                    End If
                                End If
                                Call MRComObject(colorFormat, False)
                                Call MRComObject(Fill, False)
                                Call MRComObject(MyLineFormat, False)
                                Call MRComObject(FreeForm, False)
                                Call MRComObject(MyShape, False)
                                Call MRComObject(SelectedObj, False)
                                Call MRComObject(ShapeRange, False)
                                DrawPoint(0) = DrawPoint(3)
                                DrawPoint(1) = DrawPoint(2)
                            Next

                            ' The last band runs from the previous end to LineLength / 2, the far
                            ' end of the pole. Its end corners also complete the outline in
                            ' PrevDrawPoint.
                            RectAngleObjCenterX = LineLength / 2 + TempB
                            RectAngleObjCenterY = -ScalePoleWidth / 2
                            RotateXY(RectAngleObjCenterX, RectAngleObjCenterY, RectAngle, TempCenterX, TempCenterY)
                            DrawPoint(2).X = TempCenterX + RectCenterX
                            DrawPoint(2).Y = TempCenterY + RectCenterY
                            RectAngleObjCenterX = LineLength / 2 - TempB
                            RectAngleObjCenterY = ScalePoleWidth / 2
                            RotateXY(RectAngleObjCenterX, RectAngleObjCenterY, RectAngle, TempCenterX, TempCenterY)
                            DrawPoint(3).X = TempCenterX + RectCenterX
                            DrawPoint(3).Y = TempCenterY + RectCenterY
                            PrevDrawPoint(2) = DrawPoint(2)
                            PrevDrawPoint(3) = DrawPoint(3)
                            ClipPoint = GetTopLeftAndRatio(Index, DrawPoint, PageSize, _
                                                            ColObjectWidth, RowObjectHeight, AdjheightOrgX)

                            FreeForm = MyShapes.BuildFreeform(Office.MsoEditingType.msoEditingAuto, _
                                                              ClipPoint.X + (DrawPoint(0).X - ClipPoint.X) * AdjheightOrgX, _
                                                              ClipPoint.Y + (DrawPoint(0).Y - ClipPoint.Y) * AdjheightOrgX)
                            With FreeForm
                                .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                ClipPoint.X + (DrawPoint(1).X - ClipPoint.X) * AdjheightOrgX, _
                                                                ClipPoint.Y + (DrawPoint(1).Y - ClipPoint.Y) * AdjheightOrgX)
                                .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                ClipPoint.X + (DrawPoint(2).X - ClipPoint.X) * AdjheightOrgX, _
                                                                ClipPoint.Y + (DrawPoint(2).Y - ClipPoint.Y) * AdjheightOrgX)
                                .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                ClipPoint.X + (DrawPoint(3).X - ClipPoint.X) * AdjheightOrgX, _
                                                                ClipPoint.Y + (DrawPoint(3).Y - ClipPoint.Y) * AdjheightOrgX)
                                .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                ClipPoint.X + (DrawPoint(0).X - ClipPoint.X) * AdjheightOrgX, _
                                                                ClipPoint.Y + (DrawPoint(0).Y - ClipPoint.Y) * AdjheightOrgX)
                                MyShape = .ConvertToShape()
                                ReDim Preserve PoleShapeNames(cDrawPicture.GetUbound(PoleShapeNames, 0) + 1)
                                PoleShapeNames(cDrawPicture.GetUbound(PoleShapeNames, 0)) = MyShape.Name
                            End With

                            MyShape.Select()
                            SelectedObj = ExcelAppliction.Selection
                            ShapeRange = SelectedObj.ShapeRange
                            ShapeRange.ScaleWidth(1 / AdjheightOrgX, MsoTriState.msoFalse, Office.MsoScaleFrom.msoScaleFromTopLeft)
                            ShapeRange.ScaleHeight(1 / AdjheightOrgX, MsoTriState.msoFalse, Office.MsoScaleFrom.msoScaleFromTopLeft)

                            'Add 20080115 極細線対応
                            MyLineFormat = ShapeRange.Line
                            With MyLineFormat
                                .Style = Office.MsoLineStyle.msoLineSingle
                                .Transparency = 1
                                .Visible = MsoTriState.msoFalse
                                Call MRComObject(colorFormat, False)
                            End With
                            '-----------------------

                            Fill = ShapeRange.Fill
                            Fill.Solid()
                            ' Continues the alternation: with PoleCount 3 the bands run fore,
                            ' back, fore, back, and this last one is fore. An even PoleCount makes
                            ' it back.
                            If PoleCount Mod 2 = 0 Then
                                If BPColorIndex <> -1 Then
                                    Fill.Transparency = 0
                                    colorFormat = Fill.ForeColor
                                    colorFormat.RGB = BPColorIndex
                                Else
                                    Fill.Visible = MsoTriState.msoFalse
                                End If

                            Else
                                If ForeColor <> -1 Then
                                    Fill.Transparency = 0
                                    colorFormat = Fill.ForeColor
                                    colorFormat.RGB = ForeColor
                                Else
                                    Fill.Visible = MsoTriState.msoFalse
                                End If
                            End If

                            Call MRComObject(colorFormat, False)
                            Call MRComObject(Fill, False)
                            Call MRComObject(MyLineFormat, False)
                            Call MRComObject(FreeForm, False)
                            Call MRComObject(MyShape, False)
                            Call MRComObject(SelectedObj, False)
                            Call MRComObject(ShapeRange, False)

                            ' Outline rectangle over the whole pole from the saved start and end
                            ' corners. It uses PoleLineWeight, the line color and a solid dash,
                            ' with a hidden fill. A PoleStyle of 5 leaves it out.
                            If PoleStyle <> 5 Then

                                ClipPoint = GetTopLeftAndRatio(Index, PrevDrawPoint, PageSize, _
                                                                ColObjectWidth, RowObjectHeight, AdjheightOrgX)

                                ' The outline uses the same AdjheightOrgX scaling, with ClipPoint
                                ' computed from the outline corners.
                                FreeForm = MyShapes.BuildFreeform(Office.MsoEditingType.msoEditingAuto, _
                                                                  ClipPoint.X + (PrevDrawPoint(0).X - ClipPoint.X) * AdjheightOrgX, _
                                                                  ClipPoint.Y + (PrevDrawPoint(0).Y - ClipPoint.Y) * AdjheightOrgX)

                                With FreeForm
                                    .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                    ClipPoint.X + (PrevDrawPoint(1).X - ClipPoint.X) * AdjheightOrgX, _
                                                                    ClipPoint.Y + (PrevDrawPoint(1).Y - ClipPoint.Y) * AdjheightOrgX)
                                    .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                    ClipPoint.X + (PrevDrawPoint(2).X - ClipPoint.X) * AdjheightOrgX, _
                                                                    ClipPoint.Y + (PrevDrawPoint(2).Y - ClipPoint.Y) * AdjheightOrgX)
                                    .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                    ClipPoint.X + (PrevDrawPoint(3).X - ClipPoint.X) * AdjheightOrgX, _
                                                                    ClipPoint.Y + (PrevDrawPoint(3).Y - ClipPoint.Y) * AdjheightOrgX)
                                    .AddNodes(FreeFormType, Office.MsoEditingType.msoEditingAuto, _
                                                                    ClipPoint.X + (PrevDrawPoint(0).X - ClipPoint.X) * AdjheightOrgX, _
                                                                    ClipPoint.Y + (PrevDrawPoint(0).Y - ClipPoint.Y) * AdjheightOrgX)
                                    MyShape = .ConvertToShape()
                                    ReDim Preserve PoleShapeNames(cDrawPicture.GetUbound(PoleShapeNames, 0) + 1)
                                    PoleShapeNames(cDrawPicture.GetUbound(PoleShapeNames, 0)) = MyShape.Name
                                End With

                                MyShape.Select()
                                SelectedObj = ExcelAppliction.Selection
                                ShapeRange = SelectedObj.ShapeRange
                                ShapeRange.ScaleWidth(1 / AdjheightOrgX, MsoTriState.msoFalse, Office.MsoScaleFrom.msoScaleFromTopLeft)
                                ShapeRange.ScaleHeight(1 / AdjheightOrgX, MsoTriState.msoFalse, Office.MsoScaleFrom.msoScaleFromTopLeft)

                                MyLineFormat = ShapeRange.Line
                                With MyLineFormat
                                    .Style = Office.MsoLineStyle.msoLineSingle
                                    .Weight = PoleLineWeight
                                    .DashStyle = Office.MsoLineDashStyle.msoLineSolid
                                    .Transparency = 0
                                    colorFormat = MyLineFormat.ForeColor
                                    colorFormat.RGB = BackColor
                                    Call MRComObject(colorFormat, False)
                                End With

                                Fill = ShapeRange.Fill
                                Fill.Solid()
                                ' Drawn last, the outline sits above the bands; its fill is hidden
                                ' so the bands stay visible.
                                Fill.Transparency = 1
                                Fill.Visible = MsoTriState.msoFalse

                                Call MRComObject(colorFormat, False)
                                Call MRComObject(Fill, False)
                                Call MRComObject(MyLineFormat, False)
                                Call MRComObject(FreeForm, False)
                                Call MRComObject(MyShape, False)
                                Call MRComObject(SelectedObj, False)
                                Call MRComObject(ShapeRange, False)

                            End If

                            ' The bands and the outline are grouped, and the group's name, not the
                            ' parts' names, is recorded for the object.
                            ShapeRange = MyShapes.Range(PoleShapeNames)
                            MyShape = ShapeRange.Group()
                            SetObjectNameCandidateArray(temp, MyShape.Name)
                            temp = Nothing
                            MRComObject(ShapeRange, False)
                            MRComObject(MyShape, False)
                        End If

                    Next

                ' Leaders combine a pointer line, the text turned into a rotated picture, and a
                ' second line from the joint, grouped together.
                Case EnumObjectSelect.mm_Lead
                    strTextBoxName = String.Empty
                    strGroupName = String.Empty
                    ReDim arrshapename(1)

                    ObjectCount = LeadArray(Index, PicNum)

                    For i = 1 To ObjectCount

                        If (i = DrawOrderNum) Then

                            temp = m_colLead(Index).Item(CStr((PicNum - 1) * 1000 + i))
                            If temp.FlagGrouped Then
                                temp = GetReverseRotatedObject(temp, Index, PicNum, EnumObjectSelect.mm_Lead)
                            End If

                            With temp
                                LG = .PX1 * CPixelToMillX
                                LH = .PY1 * CPixelToMillY
                                LX1 = .PX2 * CPixelToMillX
                                LY1 = .PY2 * CPixelToMillY

                                ' Text rectangle at a scale of 1.0 in the object's pixel units; it
                                ' is mapped like the other positions further down.
                                LeaderRect = .GetTextRectF(1.0)

                                LeaderAngle = .Angle

                                ' The side is decided from the stored angle before VerifyLeadAngle
                                ' changes it. Up to PI / 2, the text is placed to the right of the
                                ' joint.
                                If LeaderAngle <= PI / 2 Then
                                    FlagLeftBalloon = True
                                Else
                                    FlagLeftBalloon = False
                                End If

                                LeaderAngle = VerifyLeadAngle(LeaderAngle, .FlagLineShow)

                                ' LeaderVectorDegree is the rotation given to the pasted picture;
                                ' LeaderAngle stays in radians for the placement math.
                                LeaderVectorDegree = GetDegree(LeaderAngle * 180 / PI)
                                LeaderW1 = .W1
                                LeaderW2 = .W2
                                LeaderT = .T
                                ' With the line hidden, the begin arrow head is set to none on
                                ' temp before anything is drawn.
                                If .FlagLineShow = False Then .BeginArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_None

                            End With

                            ' Start (LG, LH) and joint (LX1, LY1) are both positions. W1, W2 and T
                            ' are only divided by ExcelRowFactor, since they are distances.
                            Call ExcelSaveObjectPositioning(Index, PageSize, LG, LH, LX1, LY1, ColObjectWidth, RowObjectHeight, False)
                            LG = Xorg + LG / ExcelRowFactor
                            LH = Yorg + LH / ExcelRowFactor
                            LX1 = Xorg + LX1 / ExcelRowFactor
                            LY1 = Yorg + LY1 / ExcelRowFactor


                            LeaderW1 = LeaderW1 / ExcelRowFactor
                            LeaderW2 = LeaderW2 / ExcelRowFactor
                            LeaderT = LeaderT / ExcelRowFactor

                            ' The pointer line is drawn only when a pen is set and the line is
                            ' shown; its name is kept in strTextBoxName for grouping.
                            If temp.PenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL And temp.FlagLineShow Then

                                MyShape = MyShapes.AddLine(LG, LH, LX1, LY1)
                                MyShape.Select()
                                SelectedObj = ExcelAppliction.Selection
                                ShapeRange = SelectedObj.ShapeRange
                                strTextBoxName = MyShape.Name
                                MyLineFormat = ShapeRange.Line

                                With MyLineFormat '.style, .ForeColor, .Weight, dashstyle, 
                                    .Style = Office.MsoLineStyle.msoLineSingle
                                    .Weight = retLineWeight(temp.LineWeightIndex)
                                    Call SetExcelPenStyle(MyLineFormat, temp.PenStyle, False)
                                    colorFormat = MyLineFormat.ForeColor
                                    colorFormat.RGB = retColor(temp.LineColorIndex)

                                    ' Only the begin end gets a head: open, triangle or oval per
                                    ' BeginArrowHeadStyle. Small, medium and big map to
                                    ' short/narrow, medium/medium and long/wide, and the end head
                                    ' is always none.
                                    Select Case temp.BeginArrowHeadStyle
                                        Case mArrowObject.EnumArrowHeadStyle.mm_OpenLine
                                            .BeginArrowheadStyle = Office.MsoArrowheadStyle.msoArrowheadOpen
                                        Case mArrowObject.EnumArrowHeadStyle.mm_Triangle
                                            .BeginArrowheadStyle = Office.MsoArrowheadStyle.msoArrowheadTriangle
                                        Case mArrowObject.EnumArrowHeadStyle.mm_Circle
                                            .BeginArrowheadStyle = Office.MsoArrowheadStyle.msoArrowheadOval
                                        Case mArrowObject.EnumArrowHeadStyle.mm_None
                                            .BeginArrowheadStyle = Office.MsoArrowheadStyle.msoArrowheadNone
                                    End Select
                                    If temp.BeginArrowHeadStyle <> mArrowObject.EnumArrowHeadStyle.mm_None Then
                                        Select Case temp.BeginArrowHeadSize
                                            Case mArrowObject.EnumArrowHeadSize.mm_Small
                                                .BeginArrowheadLength = Office.MsoArrowheadLength.msoArrowheadShort
                                                .BeginArrowheadWidth = Office.MsoArrowheadWidth.msoArrowheadNarrow
                                            Case mArrowObject.EnumArrowHeadSize.mm_Medium
                                                .BeginArrowheadLength = Office.MsoArrowheadLength.msoArrowheadLengthMedium
                                                .BeginArrowheadWidth = Office.MsoArrowheadWidth.msoArrowheadWidthMedium
                                            Case mArrowObject.EnumArrowHeadSize.mm_Big
                                                .BeginArrowheadLength = Office.MsoArrowheadLength.msoArrowheadLong
                                                .BeginArrowheadWidth = Office.MsoArrowheadWidth.msoArrowheadWide
                                        End Select
                                    End If

                                    .EndArrowheadStyle = Office.MsoArrowheadStyle.msoArrowheadNone
                                End With

                                MRComObject(MyLineFormat, False)
                                MRComObject(colorFormat, False)
                                MRComObject(MyShape, False)
                                MRComObject(SelectedObj, False)
                                MRComObject(ShapeRange, False)
                            End If

                            ' The text rectangle is mapped with True because its third and fourth
                            ' values are width and height.
                            TempWidth = LeaderRect.Left * CPixelToMillX
                            TempHeight = LeaderRect.Top * CPixelToMillY
                            PY2 = LeaderRect.Width * CPixelToMillX
                            PX2 = LeaderRect.Height * CPixelToMillY

                            Call ExcelSaveObjectPositioning(Index, PageSize, _
                                                           TempWidth, TempHeight, _
                                                           PY2, PX2, _
                                                           ColObjectWidth, RowObjectHeight, True)

                            PY1 = Xorg + TempWidth / ExcelRowFactor
                            PX1 = Yorg + TempHeight / ExcelRowFactor
                            PY2 = PY2 / ExcelRowFactor
                            PX2 = PX2 / ExcelRowFactor
                            Call SetExcelSaveTextBoxSizeAdjust(PY2, PX2)
                            MyShape = MyShapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, _
                                                                PY1, PX1, _
                                                                PY2, PX2)

                            MyShape.Select()
                            SelectedObj = ExcelAppliction.Selection
                            ShapeRange = SelectedObj.ShapeRange

                            ' Autosize is switched on only while the attributes are applied, then
                            ' set back to False on temp.
                            temp.Autosize = True
                            Call SetSelectedObjectAttributeBeforeExcel2007(temp, xlBook, EnumObjectSelect.mm_Lead)

                            temp.Autosize = False

                            ' The formatted text box is copied to the clipboard and deleted. It
                            ' returns as a picture pasted at A1 in the format named in the call,
                            ' and that picture is what gets rotated and placed.
                            With SelectedObj
                                .Copy()
                                .Delete()
                            End With

                            MRComObject(MyShape, False)
                            MRComObject(SelectedObj, False)
                            MRComObject(ShapeRange, False)

                            PasteRange = Nothing
                            ' Selecting A1 decides where PasteSpecial puts the picture; its final
                            ' position comes from the rotation math below.
                            PasteRange = ExcelObject.Range("A1")
                            PasteRange.Select()
                            ExcelObject.PasteSpecial(Format:="図 (拡張メタファイル)", link:=False, DisplayAsIcon:=False)

                            SelectedObj = ExcelAppliction.Selection

                            ShapeRange = SelectedObj.ShapeRange

                            ' The pasted picture's name becomes the last member of the final
                            ' group.
                            ShapeName = ShapeRange.Name

                            MRComObject(PasteRange, False)

                            ' Width and height are read before rotating, so they are the unrotated
                            ' size used for placement and for the second line's length.
                            PY2 = ShapeRange.Width
                            PX2 = ShapeRange.Height

                            ShapeRange.IncrementRotation(LeaderVectorDegree)
                            ' With no pen, neither line is drawn and no group is made later, so
                            ' the picture's own name is recorded here.
                            If temp.PenStyle = mObjectCommon.cPenStyle.mm_PS_NULL Then
                                SetObjectNameCandidateArray(temp, ShapeRange.Name)
                            End If

                            ' Unrotated top-left of the text relative to the joint: T above it
                            ' (top = joint y - height - T). Horizontally it sits W1 to the right,
                            ' or W2 plus its width to the left when the angle put the text on the
                            ' left. Without a line, the right-hand placement is used.
                            If temp.FlagLineShow Then
                                PX1 = LY1 - PX2 - LeaderT
                                If FlagLeftBalloon = True Then
                                    PY1 = LX1 + LeaderW1
                                Else
                                    PY1 = LX1 - PY2 - LeaderW2

                                End If
                            Else
                                PY1 = LX1 + LeaderW1
                                PX1 = LY1 - PX2 - LeaderT

                            End If

                            ' The top-left and the text centre are both rotated about the joint,
                            ' and the rotated top-left is then turned back by -LeaderAngle about
                            ' the rotated centre. If RotateXY rotates by its angle argument, the
                            ' result is the rotated centre minus half the width and height. That
                            ' matches Left and Top of a shape Excel rotates about its centre.
                            RotateXY(PY1 - LX1, PX1 - LY1, LeaderAngle, TempCenterX, TempCenterY)
                            TempPrevousLeft = TempCenterX + LX1
                            TempPrevousTop = TempCenterY + LY1

                            TextCenterX = PY1 + PY2 / 2
                            TextCenterY = PX1 + PX2 / 2
                            RotateXY(TextCenterX - LX1, TextCenterY - LY1, LeaderAngle, TempCenterX, TempCenterY)
                            TextCenterX = TempCenterX + LX1
                            TextCenterY = TempCenterY + LY1

                            RotateXY(TempPrevousLeft - TextCenterX, _
                                    TempPrevousTop - TextCenterY, -LeaderAngle, TempCenterX, TempCenterY)
                            TempPrevousLeft = TempCenterX + TextCenterX
                            TempPrevousTop = TempCenterY + TextCenterY

                            ShapeRange.Left = TempPrevousLeft
                            ShapeRange.Top = TempPrevousTop

                            MRComObject(ShapeRange, False)
                            MRComObject(SelectedObj, False)
                            ' Only the direction from the joint to this point is used; the second
                            ' line's length is set from the picture width instead.
                            OutPutPoint = GetOutPutEndPointF(CType(temp, cLead), 0, 0, CPixelToMillX, CPixelToMillY)

                            PAx1 = OutPutPoint.X
                            Pay1 = OutPutPoint.Y

                            Call ExcelSaveObjectPositioning(Index, PageSize, PAx1, Pay1, 0, 0, ColObjectWidth, RowObjectHeight, False)
                            PAx1 = Xorg + PAx1 / ExcelRowFactor
                            Pay1 = Yorg + Pay1 / ExcelRowFactor

                            ' The second line runs from the joint toward the output point, with
                            ' length W1 + 0.92 * picture width + W2. Example: joint (0, 0), point
                            ' (10, 0) and a length of 25 put the end at (25, 0).
                            LineLength = CSng(Sqrt((LX1 - PAx1) * (LX1 - PAx1) + (LY1 - Pay1) * (LY1 - Pay1)))
                            LeadLineLength = LeaderW1 + PY2 * 0.92 + LeaderW2

                            TempCenterX = (PAx1 - LX1) * LeadLineLength / LineLength
                            TempCenterY = (Pay1 - LY1) * LeadLineLength / LineLength

                            PAx1 = LX1 + TempCenterX
                            Pay1 = LY1 + TempCenterY
                            ' The second line is drawn for any pen other than NULL, even when
                            ' FlagLineShow is off; its name goes to strGroupName.
                            If temp.PenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then
                                MyShape = MyShapes.AddLine(LX1, LY1, PAx1, Pay1)
                                MyShape.Select()
                                SelectedObj = ExcelAppliction.Selection
                                ShapeRange = SelectedObj.ShapeRange
                                strGroupName = MyShape.Name
                                MyLineFormat = ShapeRange.Line

                                With MyLineFormat '.style, .ForeColor, .Weight, dashstyle, 
                                    .Style = Office.MsoLineStyle.msoLineSingle
                                    .Weight = retLineWeight(temp.LineWeightIndex)
                                    Call SetExcelPenStyle(MyLineFormat, temp.PenStyle, False)
                                    colorFormat = .ForeColor
                                    colorFormat.RGB = retColor(temp.LineColorIndex)
                                    .BeginArrowheadStyle = MsoArrowheadStyle.msoArrowheadNone
                                    .EndArrowheadStyle = MsoArrowheadStyle.msoArrowheadNone

                                End With

                                MRComObject(MyLineFormat, False)
                                MRComObject(colorFormat, False)
                                MRComObject(MyShape, False)
                                MRComObject(SelectedObj, False)
                                MRComObject(ShapeRange, False)
                            End If

                            ' With both lines, they are grouped first, and that group is then
                            ' grouped with the picture. With one line, that line and the picture
                            ' form the group. The final group's name is recorded for the object.
                            If strTextBoxName <> String.Empty And strGroupName <> String.Empty Then
                                arrshapename(0) = strTextBoxName
                                arrshapename(1) = strGroupName
                                ShapeRange = MyShapes.Range(arrshapename)
                                MyShape = ShapeRange.Group()
                                TextBoxName = MyShape.Name

                                MRComObject(ShapeRange, False)
                                MRComObject(MyShape, False)

                                arrshapename(0) = TextBoxName
                                arrshapename(1) = ShapeName

                                ShapeRange = MyShapes.Range(arrshapename)

                                MyShape = ShapeRange.Group()
                                SetObjectNameCandidateArray(temp, MyShape.Name)

                            ElseIf strTextBoxName <> String.Empty Then
                                arrshapename(0) = strTextBoxName
                                arrshapename(1) = ShapeName
                                ShapeRange = MyShapes.Range(arrshapename)

                                MyShape = ShapeRange.Group()
                                SetObjectNameCandidateArray(temp, MyShape.Name)
                            ElseIf strGroupName <> String.Empty Then

                                arrshapename(0) = strGroupName
                                arrshapename(1) = ShapeName
                                ShapeRange = MyShapes.Range(arrshapename)

                                MyShape = ShapeRange.Group()

                                SetObjectNameCandidateArray(temp, MyShape.Name)
                            End If

                            temp = Nothing
                            MRComObject(ShapeRange, False)
                            MRComObject(MyShape, False)
                        End If

                    Next

            End Select

            ' Release the sheet-level references taken at the start; the object-level ones were
            ' released inside each case.
            MRComObject(MyShapes, False)
            MRComObject(ExcelObject, False)
            MRComObject(ExcelAppliction, False)

        Catch ex As Exception

            ' The warning shows the exception message under the caption given in the call; the
            ' caller receives no error back.
            MessageBox.Show(ex.Message, "Excel保存", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Sub

End Module
