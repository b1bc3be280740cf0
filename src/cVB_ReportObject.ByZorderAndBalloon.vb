' Draws annotation objects of a page picture onto the XLSX report canvas, one object per call,
' picked by kind and drawing order. VBReportDrawObjectByZorder takes the object count for the
' kind, Index and picture, finds the object whose order number equals DrawOrderNum in the matching
' keyed collection, and passes it to that kind's drawing routine with the target cell and origin
' offset. VBReportDrawLineBalloon prints the balloon text, then draws the two leader segments.
' Each point goes from pixels to millimetres, through PreviewObjectPositioning, then to twips for
' the canvas. GetLineBT gives half the pen width in millimetres, or zero when no pen is drawn.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports Microsoft.VisualBasic.Strings
Imports XlsxReport
Partial Module cVB_ReportObject
    ''' <summary>
    ''' Draws at most one object. The loop only acts when i equals DrawOrderNum, so a DrawOrderNum
    ''' of zero, below zero or above the kind's count draws nothing. Any ObjectType not listed in
    ''' the Select also draws nothing. Every branch builds the collection key the same way, so a new
    ''' kind added here must use the same key scheme as the code that fills the collections.
    ''' </summary>
    Private Sub VBReportDrawObjectByZorder(ByVal Index As Integer, ByVal ColObject As Integer, ByVal RowObject As Integer, ByVal PicNum As Integer, ByVal DrawOrderNum As Integer, ByVal ObjectType As mObjectCommon.EnumObjectSelect, ByVal Xorg As Single, ByVal Yorg As Single)
        Dim i As Integer
        Dim objAlbumobject As Object
        Dim iMaxOrderNo As Integer
        Select Case ObjectType
            Case mObjectCommon.EnumObjectSelect.mm_YokoTextBox
                ' The value read here is the number of objects of this kind stored for this Index
                ' and picture, and it is the upper bound for the order search.
                iMaxOrderNo = cAlbumObjectArray.YokoTextBoxArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        ' The key joins picture and order number: PicNum 2 and order 3 give
                        ' "1003". Keys stay distinct between pictures only while order numbers
                        ' stay below 1000, since PicNum 1 with order 1001 would also give "1001"
                        ' like PicNum 2 with order 1.
                        objAlbumobject = cAlbumObjectDraw.m_colYokoTextBox(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        ' Horizontal and vertical text boxes share one text routine, and the kind
                        ' argument tells it which layout to use.
                        VBReportDrawText(ColObject, RowObject, objAlbumobject, mObjectCommon.EnumObjectSelect.mm_YokoTextBox, Xorg, Yorg, Index, PicNum)
                        ' The reference is cleared once the object has been drawn, so the variable
                        ' holds nothing between branches.
                        objAlbumobject = Nothing
                    End If
                Next
                '線吹き出し
            Case mObjectCommon.EnumObjectSelect.mm_LineBalloon
                iMaxOrderNo = cAlbumObjectArray.LineBalloonArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        objAlbumobject = cAlbumObjectDraw.m_colLineBalloon(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        VBReportDrawLineBalloon(ColObject, RowObject, objAlbumobject, Xorg, Yorg, Index, PicNum)
                        objAlbumobject = Nothing
                    End If
                Next
            Case mObjectCommon.EnumObjectSelect.mm_TateTextBox
                iMaxOrderNo = cAlbumObjectArray.TateTextBoxArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        objAlbumobject = cAlbumObjectDraw.m_colTateTextBox(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        VBReportDrawText(ColObject, RowObject, objAlbumobject, mObjectCommon.EnumObjectSelect.mm_TateTextBox, Xorg, Yorg, Index, PicNum)
                        objAlbumobject = Nothing
                    End If
                Next
                '矢印
            Case mObjectCommon.EnumObjectSelect.mm_Arrow
                iMaxOrderNo = cAlbumObjectArray.ArrowArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        objAlbumobject = cAlbumObjectDraw.m_colArrow(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        ' Unlike the other drawing routines, the arrow routine also takes the
                        ' order number i, and it takes its arguments as PicNum, i, Index rather
                        ' than Index, PicNum.
                        VBReportDrawArrow(ColObject, RowObject, objAlbumobject, Xorg, Yorg, PicNum, i, Index)
                        objAlbumobject = Nothing
                    End If
                Next
                '楕円
            Case mObjectCommon.EnumObjectSelect.mm_Ellipse
                iMaxOrderNo = cAlbumObjectArray.EllipseArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        objAlbumobject = cAlbumObjectDraw.m_colEllipse(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        VBReportDrawEllipse(ColObject, RowObject, objAlbumobject, Xorg, Yorg, Index, PicNum)
                        objAlbumobject = Nothing
                    End If
                Next
                '四角
            Case mObjectCommon.EnumObjectSelect.mm_Rect
                iMaxOrderNo = cAlbumObjectArray.RectArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        objAlbumobject = cAlbumObjectDraw.m_colRect(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        VBReportDrawRect(ColObject, RowObject, objAlbumobject, Xorg, Yorg, Index, PicNum)
                        objAlbumobject = Nothing
                    End If
                Next
                '直線
            Case mObjectCommon.EnumObjectSelect.mm_Line
                iMaxOrderNo = cAlbumObjectArray.LineArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        objAlbumobject = cAlbumObjectDraw.m_colLine(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        VBReportDrawLine(ColObject, RowObject, objAlbumobject, Xorg, Yorg, Index, PicNum)
                        objAlbumobject = Nothing
                    End If
                Next
                '括弧
            Case mObjectCommon.EnumObjectSelect.mm_Brackets
                iMaxOrderNo = cAlbumObjectArray.BracketsArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        objAlbumobject = cAlbumObjectDraw.m_colBrackets(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        VBReportDrawBrackets(ColObject, RowObject, objAlbumobject, Xorg, Yorg, Index, PicNum)
                        objAlbumobject = Nothing
                    End If
                Next
                '波括弧
            Case mObjectCommon.EnumObjectSelect.mm_CurlyBrace
                iMaxOrderNo = cAlbumObjectArray.CurlyBraceArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        objAlbumobject = cAlbumObjectDraw.m_colCurlyBrace(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        VBReportDrawCurlyBrace(ColObject, RowObject, objAlbumobject, Xorg, Yorg, Index, PicNum)
                        objAlbumobject = Nothing
                    End If
                Next
                '左位置決め括弧
            Case mObjectCommon.EnumObjectSelect.mm_LeftBracket
                iMaxOrderNo = cAlbumObjectArray.LeftBracketArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        objAlbumobject = cAlbumObjectDraw.m_colLeftBracket(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        VBReportDrawLeftBracket(ColObject, RowObject, objAlbumobject, Xorg, Yorg, Index, PicNum)
                        objAlbumobject = Nothing
                    End If
                Next
                'クリップピクチャー
            Case mObjectCommon.EnumObjectSelect.mm_ClipPic
                iMaxOrderNo = cAlbumObjectArray.ClipPicArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        objAlbumobject = cAlbumObjectDraw.m_colClipPic(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        VBReportDrawPic(ColObject, RowObject, objAlbumobject, Xorg, Yorg, Index, PicNum)
                        objAlbumobject = Nothing
                    End If
                Next

            Case mObjectCommon.EnumObjectSelect.mm_Polygon
                iMaxOrderNo = cAlbumObjectArray.PolygonArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        objAlbumobject = cAlbumObjectDraw.m_colPolygon(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        VBReportDrawPolygon(ColObject, RowObject, objAlbumobject, Xorg, Yorg, Index, PicNum)
                        objAlbumobject = Nothing
                    End If
                Next
            Case mObjectCommon.EnumObjectSelect.mm_Pole
                iMaxOrderNo = cAlbumObjectArray.PoleArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        objAlbumobject = cAlbumObjectDraw.m_colPole(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        VBReportDrawPole(ColObject, RowObject, objAlbumobject, Xorg, Yorg, Index, PicNum)
                        objAlbumobject = Nothing
                    End If
                Next
                '引き出し線.
            Case mObjectCommon.EnumObjectSelect.mm_Lead
                iMaxOrderNo = cAlbumObjectArray.LeadArray(Index, PicNum)
                For i = 1 To iMaxOrderNo
                    If i = DrawOrderNum Then
                        objAlbumobject = cAlbumObjectDraw.m_colLead(Index).Item(CStr((PicNum - 1) * 1000 + i))
                        VBReportDrawLead(ColObject, RowObject, objAlbumobject, Xorg, Yorg, Index, PicNum)
                        objAlbumobject = Nothing
                    End If
                Next
        End Select
    End Sub

    ''' <summary>
    ''' The balloon is text plus a two-part leader. The first segment runs from the middle joint to
    ''' the start joint and carries the begin arrow head. The second runs level from the middle
    ''' joint to just outside the text box and carries the end arrow head. The text is printed even
    ''' when the leader lines are skipped.
    ''' </summary>
    Private Sub VBReportDrawLineBalloon(ByVal ColObject As Integer, ByVal RowObject As Integer, ByVal cObject As cLineBalloon, ByVal Xorg As Single, ByVal Yorg As Single, ByVal Index As Integer, ByVal PicNum As Integer)
        Dim iStartPosType As Integer
        Dim iEndPosType As Integer
        Dim iLineType As Integer
        Dim lLineWeight As Integer
        Dim PosX2 As Single, PosY2 As Single
        Dim PosX1 As Single, PosY1 As Single

        '文字を印字
        VBReportDrawText(ColObject, RowObject, cObject, mObjectCommon.EnumObjectSelect.mm_LineBalloon, Xorg, Yorg, Index, PicNum)

        ' The pen style is turned into the canvas line style once and is used for both segments.
        iLineType = CType(GetVBReportPenStyle(cObject), mPictureInfo.EnumDrawPenStyle)

        ' 開始矢印の場合    
        Select Case cObject.BeginArrowHeadStyle
            ' A head style not listed here leaves the type at its default of zero before the size
            ' is added.
            Case mArrowObject.EnumArrowHeadStyle.mm_OpenLine : iStartPosType = XLSX_ARROWTYPE.xlBump
            Case mArrowObject.EnumArrowHeadStyle.mm_Triangle : iStartPosType = XLSX_ARROWTYPE.xlTriangle
            Case mArrowObject.EnumArrowHeadStyle.mm_Circle : iStartPosType = XLSX_ARROWTYPE.xlCircle
            Case mArrowObject.EnumArrowHeadStyle.mm_None : iStartPosType = XLSX_ARROWTYPE.xlNoMark
        End Select
        Select Case cObject.BeginArrowHeadSize
            ' The canvas takes one combined arrow code: the head type plus a width code plus a
            ' length code. A small triangle, for example, becomes xlTriangle + xlSmall width +
            ' xlSmall length. A size not listed adds nothing.
            Case mArrowObject.EnumArrowHeadSize.mm_Small : iStartPosType = iStartPosType + XLSX_ARROWSIZE.xlSmall + XLSX_ARROWLENGTH.xlSmall
            Case mArrowObject.EnumArrowHeadSize.mm_Medium : iStartPosType = iStartPosType + XLSX_ARROWSIZE.xlMedium + XLSX_ARROWLENGTH.xlMedium
            Case mArrowObject.EnumArrowHeadSize.mm_Big : iStartPosType = iStartPosType + XLSX_ARROWSIZE.xlbig + XLSX_ARROWLENGTH.xlbig
        End Select

        ' 終点部分の矢印種別を求める
        Select Case cObject.EndArrowHeadStyle
            Case mArrowObject.EnumArrowHeadStyle.mm_OpenLine : iEndPosType = XLSX_ARROWTYPE.xlBump
            Case mArrowObject.EnumArrowHeadStyle.mm_Triangle : iEndPosType = XLSX_ARROWTYPE.xlTriangle
            Case mArrowObject.EnumArrowHeadStyle.mm_Circle : iEndPosType = XLSX_ARROWTYPE.xlCircle
            Case mArrowObject.EnumArrowHeadStyle.mm_None : iEndPosType = XLSX_ARROWTYPE.xlNoMark
        End Select
        Select Case cObject.EndArrowHeadSize
            ' Built the same way as the begin code, but applied only to the second segment.
            Case mArrowObject.EnumArrowHeadSize.mm_Small : iEndPosType = iEndPosType + XLSX_ARROWSIZE.xlSmall + XLSX_ARROWLENGTH.xlSmall
            Case mArrowObject.EnumArrowHeadSize.mm_Medium : iEndPosType = iEndPosType + XLSX_ARROWSIZE.xlMedium + XLSX_ARROWLENGTH.xlMedium
            Case mArrowObject.EnumArrowHeadSize.mm_Big : iEndPosType = iEndPosType + XLSX_ARROWSIZE.xlbig + XLSX_ARROWLENGTH.xlbig
        End Select

        ' 太さを求める
        lLineWeight = mObjectDraw.retLineWeight(cObject.LineWeightIndex) * cPublicVar.CPointToTwip

        ' 座標の設定
        ' --------------------
        ' 座標の取得　左上の座標を求める　
        '矢印位置補正処理には，PosX1, PosY1, PosX2, PosY2 に値をセットすることを期待しているので代入．
        With cObject
            ' Point 1 is the start joint and point 2 is the middle joint, both as pixels scaled to
            ' millimetres and shifted by the origin.
            PosX1 = Xorg + .JointStartX * cPublicVar.CPixelToMillX
            PosY1 = Yorg + .JointStartY * cPublicVar.CPixelToMillY
            PosX2 = Xorg + .JointMiddleX * cPublicVar.CPixelToMillX
            PosY2 = Yorg + .JointMiddleY * cPublicVar.CPixelToMillY
        End With

        ' The middle point goes first and the start point second. Whatever values the four
        ' variables hold after this call are what the canvas draws.
        PreviewObjectPositioning(Index, PosX2, PosY2, PosX1, PosY1, False, PicNum)


        'レポートに印字
        If cObject.FlagAlphaBlend = False Then
            ' Using the same column and row for both corners puts the drawing in a single cell.
            ' Nothing is drawn here when FlagAlphaBlend is True.
            With cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject)
                If cObject.PenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then
                    ' The pen moves to the middle joint with no mark, so the begin arrow head is
                    ' drawn only at the start-joint end of the line.
                    .Canvas.MoveTo(PosX2 * cPublicVar.CMillToTwipX, PosY2 * cPublicVar.CMillToTwipY, XlsxReport.XLSX_ARROWTYPE.xlNoMark)
                    ' Millimetres are scaled to twips on each axis, and the width and colour come
                    ' from the object's index values.
                    .Canvas.LineTo(PosX1 * cPublicVar.CMillToTwipX, PosY1 * cPublicVar.CMillToTwipY, iLineType, lLineWeight, mObjectDraw.retColor(cObject.LineColorIndex), , iStartPosType)
                End If
            End With
            ' The points are rebuilt from the object, because the first positioning call may have
            ' changed the variables.
            With cObject
                PosX2 = Xorg + .JointMiddleX * cPublicVar.CPixelToMillX
                PosY2 = Yorg + .JointMiddleY * cPublicVar.CPixelToMillY
                ' The end of the second segment goes on the side of the box that faces the start
                ' joint, 5 pixels outside the edge. With PL 100 and pW 50, a JointStartX of 80
                ' gives pixel 95, and a JointStartX of 200 gives pixel 155.
                If .JointStartX < .PL Then
                    PosX1 = Xorg + (.PL - 5) * cPublicVar.CPixelToMillX
                Else
                    PosX1 = Xorg + (.PL + .pW + 5) * cPublicVar.CPixelToMillX
                End If
                ' Both ends share the middle joint's Y, so before positioning this segment is
                ' horizontal.
                PosY1 = Yorg + .JointMiddleY * cPublicVar.CPixelToMillY
            End With
            ' The second segment gets its own positioning call in the same middle-first order.
            PreviewObjectPositioning(Index, PosX2, PosY2, PosX1, PosY1, False, PicNum)
            With cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject)

                If cObject.PenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then
                    .Canvas.MoveTo(PosX2 * cPublicVar.CMillToTwipX, PosY2 * cPublicVar.CMillToTwipY, XlsxReport.XLSX_ARROWTYPE.xlNoMark)
                    ' The end arrow code is applied here, so the end head sits at the box-side end
                    ' of the level segment.
                    .Canvas.LineTo(PosX1 * cPublicVar.CMillToTwipX, PosY1 * cPublicVar.CMillToTwipY, iLineType, lLineWeight, mObjectDraw.retColor(cObject.LineColorIndex), , iEndPosType)
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Returns half the line width in millimetres. Because the parameter is Object and Option
    ''' Strict is off, PenStyle and LineWeightIndex are resolved at run time. If any exception
    ''' occurs, the return value is never assigned, so the function gives 0.
    ''' </summary>
    Private Function GetLineBT(ByVal cObject As Object) As Single
        Dim retValue As Single = 0.0

        Try
            If cObject.PenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then
                ' The width in points is scaled to millimetres on the X axis and halved. For
                ' example, a 2-point line gives one point's worth of millimetres.
                retValue = mObjectDraw.retLineWeight(cObject.LineWeightIndex) * cPublicVar.CPointToMillX / 2
            Else
                ' With a null pen there is no visible line, so it adds no border width.
                retValue = 0
            End If
            GetLineBT = retValue
        Catch ex As Exception

        End Try
    End Function


End Module
