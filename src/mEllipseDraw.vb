''' <summary>
''' Draws an ellipse on a device context, scaling its page coordinates by tmpPageScale and
''' offsetting them by Xorg/Yorg. With its text box shown, autosize may recompute the corners first.
''' The text point is the text box left plus width and top plus height, taken from
''' GetRotatedEllipseTextBoxRect when the ellipse is rotated. The outline then grows by half the pen
''' width in pixels, at least 1, on each side. A pen and a brush are selected, with the brush hollow
''' when the back colour is -1. The ellipse is drawn plain or as a filled and stroked rotated path,
''' both objects are restored and deleted, and the text is drawn over the fill.
''' </summary>
Module mEllipseDraw
    Public Sub DrawEllipse(ByVal pHDC As Integer, ByVal tmpPageScale As Single, ByVal mObj As cEllipse, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)
        On Error Resume Next

        Dim X1 As Single = Xorg + mObj.PX1 * tmpPageScale
        Dim Y1 As Single = Yorg + mObj.PY1 * tmpPageScale
        Dim X2 As Single = Xorg + mObj.PX2 * tmpPageScale
        Dim Y2 As Single = Yorg + mObj.PY2 * tmpPageScale
        Dim mbgColor As Integer = mObjectDraw.retColor(mObj.BackColorIndex)
        Dim mlineWeight As Single = mObjectDraw.retLineWeight(mObj.LineWeightIndex)
        Dim mlinecolor As Integer = mObjectDraw.retColor(mObj.LineColorIndex)
        Dim mstyle As mObjectCommon.cPenStyle = mObj.PenStyle

        Dim TextCenterX As Single = 0
        Dim TextCenterY As Single = 0

        If mObj.FlagTextBoxShow = True Then
            If mObj.AutoSize = True Then
                mYokoTextBoxDraw.GetReCalculatedX2Y2(mObj, tmpPageScale, X1, Y1, X2, Y2, mObjectCommon.EnumObjectSelect.mm_Ellipse, Xorg, Yorg)
            End If

            With mObj
                If .rotation <> 0 Then
                    Dim rect As RectangleF = mEllipseObject.GetRotatedEllipseTextBoxRect(mObj)
                    TextCenterX = Xorg + (rect.Left + rect.Width) * tmpPageScale
                    TextCenterY = Yorg + (rect.Top + rect.Height) * tmpPageScale
                Else
                    TextCenterX = Xorg + (.PL + .pW) * tmpPageScale
                    TextCenterY = Yorg + (.pt + .pH) * tmpPageScale
                End If
            End With

            Dim dx As Single = mlineWeight * cPublicVar.CPointToPixelX / 2
            Dim dy As Single = mlineWeight * cPublicVar.CPointToPixelY / 2
            If dx < 1 Then dx = 1
            If dy < 1 Then dy = 1
            X1 = X1 - dx
            Y1 = Y1 - dy
            X2 = X2 + dx
            Y2 = Y2 + dy
        End If

        Dim i_penStyle As Integer = mObjectCommon.SetPenStyle(mstyle, mlineWeight, mlinecolor)
        Dim hPen As Integer = cAPIFunctions.SelectObject(pHDC, i_penStyle)

        'Etyle^ˆ‚Ì•ÏX‚Ì‚½‚ßBrush‚ðÝ’è
        Dim tmpBrush As Integer
        Dim OldBrush As Integer
        Dim opLogBrsh As mObjectCommon.LOGBRUSH
        If mbgColor = -1 Then
            'Transparent
            opLogBrsh.lbStyle = 1
            opLogBrsh.lbColor = 0
            opLogBrsh.lbHatch = 0
        Else
            opLogBrsh.lbStyle = 0
            opLogBrsh.lbColor = mbgColor
            opLogBrsh.lbHatch = 0
        End If
        tmpBrush = mObjectCommon.CreateBrushIndirect(opLogBrsh)
        OldBrush = cAPIFunctions.SelectObject(pHDC, tmpBrush)
        If mObj.rotation = 0 Then
            cAPIFunctions.Ellipse(pHDC, CInt(X1), CInt(Y1), CInt(X2), CInt(Y2))
        Else
            mEllipseObject.FillAPIRotatedEllipsePath(pHDC, New PointF((X1 + X2) / 2, (Y1 + Y2) / 2), Math.Abs((X2 - X1) / 2), Math.Abs((Y2 - Y1) / 2), mObj.rotation)
            mEllipseObject.DrawAPIRotatedEllipse(pHDC, New PointF((X1 + X2) / 2, (Y1 + Y2) / 2), Math.Abs((X2 - X1) / 2), Math.Abs((Y2 - Y1) / 2), mObj.rotation)
        End If

        cAPIFunctions.SelectObject(pHDC, hPen)
        cAPIFunctions.DeleteObject(i_penStyle)
        cAPIFunctions.SelectObject(pHDC, OldBrush)
        cAPIFunctions.DeleteObject(tmpBrush)

        If mObj.FlagTextBoxShow = True Then
            mYokoTextBoxDraw.DrawYokoText(pHDC, TextCenterX, TextCenterY, tmpPageScale, mObj, mObjectCommon.EnumObjectSelect.mm_Ellipse, Xorg, Yorg)
        End If
    End Sub

End Module
