' Writes one report object's text onto the canvas of a single worksheet cell, and for text boxes
' and line balloons also draws their frame and background fill first. The object type picks how
' the text rectangle is built from the object's pixel geometry; that rectangle is turned into
' millimetres offset by Xorg/Yorg and then into twips for every canvas call. Each branch hands the
' millimetre rectangle to PreviewObjectPositioning before drawing. Every path that does not exit
' early ends with TextRect followed by TextOut2, so the text area is set before the string is
' written.
Imports System.Math
Imports Microsoft.Office.Interop
Imports IxvoRia.Report_Template_Config.Enums

Partial Module cVB_ReportObject
    '-------------------------------------------------------------------------------
    ' VBReportオブジェクトを作成する
    ' ColObject  : オブジェクトを作成するシートのカラム
    ' RowObject  : オブジェクトを作成するシートのロウ
    ' cObject    : オブジェクト
    ' Xorg       : フレームの基準点
    ' Yorg       : フレームの基準点
    '-------------------------------------------------------------------------------
    Private Sub VBReportDrawText(ByVal ColObject As Integer, ByVal RowObject As Integer, _
                                ByVal cObject As Object, ByVal cObjType As mObjectCommon.EnumObjectSelect, _
                                ByVal Xorg As Single, ByVal Yorg As Single, _
                                Optional ByVal Index As Integer = 0, _
                                Optional ByVal PicNum As Integer = 0)

        ' cObject is an untyped Object, so every member used inside this block is resolved at run
        ' time.
        With cObject

            '写真がある場合で且つ枠がある場合は文字を描かない（文字をダブルクリックで入力・編集を行う）
            If cObjType = mObjectCommon.EnumObjectSelect.mm_YokoTextBox AndAlso (cObject.PicInfo And cObject.FlagBordered) Then
                ' Leaving here skips the frame, the fill and the text, so nothing at all is
                ' written for such a box.
                Exit Sub
            End If

            Dim FrameC As Single
            Dim TextColor As Integer
            Dim LineColor As Integer
            Dim LineWeight1 As Integer
            Dim TextAngle As XlsxReport.XLSX_POSTURN
            Dim LineStyle1 As Integer
            Dim RectUnderLine As Integer
            Dim RectFontBold As Integer
            Dim TextAlignH As Integer
            Dim TextAlignV As Integer
            Dim pX As Single
            Dim pY As Single
            Dim pW As Single
            Dim pH As Single

            ' Vertical text boxes are always drawn vertically. Every other type reads Orientation,
            ' and a value outside the four cases leaves TextAngle at its default.
            If cObjType = mObjectCommon.EnumObjectSelect.mm_TateTextBox Then
                TextAngle = XlsxReport.XLSX_POSTURN.PRT_TATE
            Else
                Dim lOrientation = cObject.Orientation()

                Select Case lOrientation
                    Case mYokoTextBoxObject.EnumOrientation.mm_Horizontal
                        TextAngle = XlsxReport.XLSX_POSTURN.PRT_YOKO
                    Case mYokoTextBoxObject.EnumOrientation.mm_Vertical
                        TextAngle = XlsxReport.XLSX_POSTURN.PRT_TATE
                    Case mYokoTextBoxObject.EnumOrientation.mm_Upward
                        TextAngle = XlsxReport.XLSX_POSTURN.PRT_KAKU90
                    Case mYokoTextBoxObject.EnumOrientation.mm_Downward
                        TextAngle = XlsxReport.XLSX_POSTURN.PRT_KAKU_90
                End Select

            End If

            ' Left, centre and right map to the codes 21, 22 and 23 that TextRect takes. An
            ' unmatched alignment leaves the code at 0, and the same holds for the vertical codes
            ' 1 to 3 below.
            Select Case .RectAlignH() 'テキスト横位置
                Case mObjectCommon.nAlignH.mm_hLeft
                    TextAlignH = 21
                Case mObjectCommon.nAlignH.mm_hRight
                    TextAlignH = 23
                Case mObjectCommon.nAlignH.mm_Center
                    TextAlignH = 22
            End Select
            Select Case .RectAlignV()  'テキスト縦位置
                Case mObjectCommon.nAlignV.mm_vUp
                    TextAlignV = 1
                Case mObjectCommon.nAlignV.mm_vDown
                    TextAlignV = 3
                Case mObjectCommon.nAlignV.mm_vCenter
                    TextAlignV = 2
            End Select

            ' The colour index is turned into a colour value once and reused for the final
            ' TextOut2 call.
            TextColor = retColor(.RectFontColorIndex)

            If .RectFontBold Then  '文字（太字）
                RectFontBold = 1
            Else
                RectFontBold = 0
            End If

            If .RectULine Then  '文字（下線）
                RectUnderLine = 1
            Else
                RectUnderLine = 0
            End If

            ' The same column and row are passed as both corners, so the range is one cell. Its
            ' canvas receives the shape, the fill and the text.
            Dim xlsCell As XlsxReport.IXlsCell = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject)

            If _
                cObjType = mObjectCommon.EnumObjectSelect.mm_YokoTextBox Or _
                cObjType = mObjectCommon.EnumObjectSelect.mm_TateTextBox Or _
                cObjType = mObjectCommon.EnumObjectSelect.mm_LineBalloon _
                Then

                ' The weight from the index table is scaled by CPointToTwip, so the frame width is
                ' already in canvas units when it reaches Shape.
                LineWeight1 = retLineWeight(.LineWeightIndex) * CPointToTwip '枠の太さ
                LineColor = retColor(.LineColorIndex)  '枠の色

                ' With a null pen the outline takes the background colour. If the square is still
                ' drawn because the background is opaque, its edge then matches the fill.
                If .PenStyle = mObjectCommon.cPenStyle.mm_PS_NULL Then
                    LineColor = retColor(.BackColorIndex)
                End If

                LineStyle1 = GetVBReportPenStyle(cObject)

                '写真が有る場合の枠と文字
                If cObjType = mObjectCommon.EnumObjectSelect.mm_YokoTextBox Then
                    ' When a photo is attached, the box is placed inside a corner of the photo's
                    ' aligned rectangle rather than at its own stored position.
                    If .PicInfo Then
                        Dim cw As Integer, ch As Integer

                        '枠の自動リサイズ対応
                        If .AutoSize Then
                            Dim ts As Size
                            mYokoTextBoxDraw.GetTextBoxSize(cObject, .RectFontSize, ts, mObjectCommon.EnumObjectSelect.mm_YokoTextBox)
                            ' Only the width is scaled by 0.8. For example, a measured size of 100
                            ' by 20 pixels gives a width worth 80 pixels and a height worth 20.
                            pW = ts.Width * CPixelToMillX * 0.8
                            pH = ts.Height * CPixelToMillY
                        Else
                            pW = .pw * CPixelToMillX
                            pH = .ph * CPixelToMillY
                        End If

                        ' The preview picture size in millimetres is converted to whole pixels so
                        ' GetPicAlignedRect can align the picture for PicNum.
                        cw = cPrintPreviewEx.PreviewPicWidth * CMillToPixelX
                        ch = cPrintPreviewEx.PreviewPicHeight * CMillToPixelY

                        Dim rect As RectangleF = cAlbum1.GetPicAlignedRect(PicNum, cw, ch)

                        Dim ms As Object = .SATUEIBIArrangeIndex

                        ' Each corner keeps a 3-pixel inset from the photo edge. For example, with
                        ' rect.Left = 10, LeftUp gives pX = Xorg + 13 × CPixelToMillX. The right
                        ' cases subtract pW, so the box's right edge sits 3 pixels inside
                        ' rect.Left + rect.Width. A value that matches no case leaves pX and pY at
                        ' 0.
                        Select Case ms
                            Case cAlbumObjectDraw.SATUEIBIArrange.MM_LeftDown
                                pX = Xorg + rect.Left * CPixelToMillX + 3 * CPixelToMillX
                                pY = Yorg + (rect.Top + rect.Height) * CPixelToMillY - pH - 3 * CPixelToMillY
                            Case cAlbumObjectDraw.SATUEIBIArrange.MM_LeftUp
                                pX = Xorg + rect.Left * CPixelToMillX + 3 * CPixelToMillX
                                pY = Yorg + rect.Top * CPixelToMillY + 3 * CPixelToMillY
                            Case cAlbumObjectDraw.SATUEIBIArrange.MM_RightDown
                                pX = Xorg + (rect.Left + rect.Width) * CPixelToMillX - pW - 3 * CPixelToMillX
                                pY = Yorg + (rect.Top + rect.Height) * CPixelToMillY - pH - 3 * CPixelToMillY
                            Case cAlbumObjectDraw.SATUEIBIArrange.MM_RightUp
                                pX = Xorg + (rect.Left + rect.Width) * CPixelToMillX - pW - 3 * CPixelToMillX
                                pY = Yorg + rect.Top * CPixelToMillY + 3 * CPixelToMillY
                        End Select

                        ' The final rectangle is registered for this Index and PicNum before
                        ' anything is drawn on the canvas.
                        cPrintAttr.PreviewObjectPositioning(Index, pX, pY, pW, pH, True, PicNum)

                        ' When FlagAlphaBlend is set, neither frame nor fill is drawn here, but
                        ' the text is still written at the end.
                        If .FlagAlphaBlend = False Then
                            ' The square is drawn when the background is opaque or a pen is set,
                            ' so a transparent, penless box gets no shape.
                            If .BackColorIndex <> mObjectCommon.PMColor.mm_TRANSPARENT Or
                            .PenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then

                                xlsCell.Canvas.Shape(pX * CMillToTwipX, pY * CMillToTwipY, pW * CMillToTwipX, pH * CMillToTwipY, XlsxReport.XLSX_SHAPETYPE.PRT_SQUARE, LineStyle1, LineWeight1, LineColor)
                            End If

                            If .BackColorIndex <> mObjectCommon.PMColor.mm_TRANSPARENT Then
                                ' The fill comes after the Shape call, and only for a
                                ' non-transparent background.
                                xlsCell.Canvas.FillColor(retColor(.BackColorIndex), False)
                            End If
                        End If
                    Else
                        ' With FrameC at 0 the frame rectangle equals the object's own rectangle:
                        ' PL/pT give the corner, and pw/ph give the size.
                        FrameC = 0
                        pX = Xorg + .PL * CPixelToMillX - FrameC
                        pW = .pw * CPixelToMillX + 2 * FrameC
                        pY = Yorg + .pT * CPixelToMillY - FrameC
                        pH = .ph * CPixelToMillY + 2 * FrameC

                        cPrintAttr.PreviewObjectPositioning(Index, pX, pY, pW, pH, True, PicNum)

                        If .FlagAlphaBlend = False Then
                            If .BackColorIndex <> mObjectCommon.PMColor.mm_TRANSPARENT Or
                            .PenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then

                                xlsCell.Canvas.Shape(pX * CMillToTwipX, pY * CMillToTwipY, pW * CMillToTwipX, pH * CMillToTwipY, XlsxReport.XLSX_SHAPETYPE.PRT_SQUARE, LineStyle1, LineWeight1, LineColor)

                            End If

                            If .BackColorIndex <> mObjectCommon.PMColor.mm_TRANSPARENT Then
                                xlsCell.Canvas.FillColor(retColor(.BackColorIndex), False)
                            End If
                        End If

                        ' The text rectangle is rebuilt without FrameC and registered again. With
                        ' FrameC at 0 these values equal the frame rectangle above.
                        pX = Xorg + .PL * CPixelToMillX
                        pY = Yorg + .pT * CPixelToMillY
                        pW = .pw * CPixelToMillX
                        pH = .ph * CPixelToMillY

                        cPrintAttr.PreviewObjectPositioning(Index, pX, pY, pW, pH, True, PicNum)
                    End If
                Else
                    ' Vertical text boxes, line balloons and horizontal boxes without a photo come
                    ' here, with the same frame, fill and text steps.
                    FrameC = 0
                    pX = Xorg + .PL * CPixelToMillX - FrameC
                    pW = .pw * CPixelToMillX + 2 * FrameC
                    pY = Yorg + .pT * CPixelToMillY - FrameC
                    pH = .ph * CPixelToMillY + 2 * FrameC

                    cPrintAttr.PreviewObjectPositioning(Index, pX, pY, pW, pH, True, PicNum)

                    If .FlagAlphaBlend = False Then
                        If .BackColorIndex <> mObjectCommon.PMColor.mm_TRANSPARENT Or
                        .PenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then

                            xlsCell.Canvas.Shape(pX * CMillToTwipX, pY * CMillToTwipY, pW * CMillToTwipX, pH * CMillToTwipY, XlsxReport.XLSX_SHAPETYPE.PRT_SQUARE, LineStyle1, LineWeight1, LineColor)

                        End If

                        If .BackColorIndex <> mObjectCommon.PMColor.mm_TRANSPARENT Then
                            xlsCell.Canvas.FillColor(retColor(.BackColorIndex), False)
                        End If
                    End If

                    pX = Xorg + .PL * CPixelToMillX
                    pY = Yorg + .pT * CPixelToMillY
                    pW = .pw * CPixelToMillX
                    pH = .ph * CPixelToMillY

                    cPrintAttr.PreviewObjectPositioning(Index, pX, pY, pW, pH, True, PicNum)
                End If
            ElseIf cObjType = mObjectCommon.EnumObjectSelect.mm_Rect Then
                ' The unrotated size is the corner difference. For example, PX1 = 10 and pX2 = 50
                ' give a width of 40 × CPixelToMillX.
                If .rotation = 0 Then
                    pX = Xorg + .PX1 * CPixelToMillX
                    pY = Yorg + .PY1 * CPixelToMillY
                    pW = (.pX2 - .PX1) * CPixelToMillX
                    pH = (.pY2 - .PY1) * CPixelToMillY
                ElseIf .rotation <> 0 Then

                    ' A rotated rectangle takes its text area from the helper's rectangle instead
                    ' of the corner points.
                    Dim tt = mRectObject.GetRotatedRectTextBoxRect(cObject)

                    pX = Xorg + tt.Left * CPixelToMillX
                    pY = Yorg + tt.Top * CPixelToMillY
                    pW = tt.Width * CPixelToMillX
                    pH = tt.Height * CPixelToMillY
                End If

                cPrintAttr.PreviewObjectPositioning(Index, pX, pY, pW, pH, True, PicNum)
            ElseIf cObjType = mObjectCommon.EnumObjectSelect.mm_Ellipse Then
                ' Ellipses use PL/pT/pw/ph when unrotated, like text boxes, and a helper rectangle
                ' when rotated.
                If .rotation = 0 Then
                    pX = Xorg + .PL * CPixelToMillX
                    pY = Yorg + .pT * CPixelToMillY
                    pW = .pw * CPixelToMillX
                    pH = .ph * CPixelToMillY
                ElseIf .rotation <> 0 Then
                    Dim tt = mEllipseObject.GetRotatedEllipseTextBoxRect(cObject)

                    pX = Xorg + tt.Left * CPixelToMillX
                    pY = Yorg + tt.Top * CPixelToMillY
                    pW = tt.Width * CPixelToMillX
                    pH = tt.Height * CPixelToMillY
                End If

                cPrintAttr.PreviewObjectPositioning(Index, pX, pY, pW, pH, True, PicNum)
            ElseIf cObjType = mObjectCommon.EnumObjectSelect.mm_Brackets Then
                ' The bracket radius is scaled with the X factor even where it shifts Y values.
                ' The text area is shrunk by r at the top and at the bottom, so a height of 100
                ' pixels yields 100 × CPixelToMillY − 2r.
                Dim r As Single = mBracketsObject.GetR(.PX1, .PY1, .pX2, .pY2) * CPixelToMillX

                pX = Xorg + .PX1 * CPixelToMillX
                pY = Yorg + .PY1 * CPixelToMillY + r
                pW = (.pX2 - .PX1) * CPixelToMillX
                pH = (.pY2 - .PY1) * CPixelToMillY - 2 * r

                cPrintAttr.PreviewObjectPositioning(Index, pX, pY, pW, pH, True, PicNum)
            ElseIf cObjType = mObjectCommon.EnumObjectSelect.mm_CurlyBrace Then
                Dim r As Single = mBracketsObject.GetR(.PX1, .PY1, .pX2, .pY2) * CPixelToMillX

                ' The left edge moves in by 2r and the width shrinks by the same 2r, so the right
                ' edge stays at Xorg + pX2 × CPixelToMillX. The top and bottom are inset by r.
                pX = Xorg + .PX1 * CPixelToMillX + 2 * r
                pY = Yorg + .PY1 * CPixelToMillY + r
                pW = (.pX2 - .PX1) * CPixelToMillX - 2 * r
                pH = (.pY2 - .PY1) * CPixelToMillY - 2 * r

                cPrintAttr.PreviewObjectPositioning(Index, pX, pY, pW, pH, True, PicNum)

            ElseIf cObjType = mObjectCommon.EnumObjectSelect.mm_LeftBracket Then

                ' The radius depends only on the vertical span. The width runs to TX2 rather than
                ' pX2, and the height loses r at each end.
                Dim r As Single = mLeftBracketObject.GetLeftR(.PY1, .pY2) * CPixelToMillX

                pX = Xorg + .PX1 * CPixelToMillX
                pY = Yorg + .PY1 * CPixelToMillY + r
                pW = (.TX2 - .PX1) * CPixelToMillX
                pH = (.pY2 - .PY1) * CPixelToMillY - 2 * r

                cPrintAttr.PreviewObjectPositioning(Index, pX, pY, pW, pH, True, PicNum)
            End If

            ' Any object type not handled above reaches this point with pX, pY, pW and pH still at
            ' 0. AutoSize only changes the last TextRect argument.
            If .AutoSize Then
                xlsCell.Canvas.TextRect(pX * CMillToTwipX, pY * CMillToTwipY, pW * CMillToTwipX, pH * CMillToTwipY, TextAlignH, TextAlignV, TextAngle, True)
            Else
                xlsCell.Canvas.TextRect(pX * CMillToTwipX, pY * CMillToTwipY, pW * CMillToTwipX, pH * CMillToTwipY, TextAlignH, TextAlignV, TextAngle, False)
            End If

            ' The text, the font name array, the size, the bold and underline flags (0 or 1) and
            ' the colour prepared earlier are written into the area just set by TextRect.
            xlsCell.Canvas.TextOut2(cObject.strText(), mFontName.GetFontNameArray(cObject.RectFontName()), cObject.RectFontSize(), RectFontBold, RectUnderLine, TextColor)

            ' Dropping the cell reference ends this call's use of the canvas.
            xlsCell = Nothing
        End With
    End Sub

End Module
