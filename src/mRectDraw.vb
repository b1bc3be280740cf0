' Draws one rectangle object onto a GDI device context. Model coordinates are scaled and offset
' into device space, and a pen and brush are built from the object's weight and colour indexes.
' The rectangle is then painted, and the original pen and brush are restored before the new ones
' are deleted. When the object shows a text box, the outline is widened by half the pen width and
' the text is drawn last.
Option Strict Off
Option Explicit On
Module mRectDraw


    Public Sub DrawRect(ByVal pHDC As Integer, ByVal tmpPageScale As Single, ByVal mObj As cRect, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)
        ' Any failing call is skipped silently, so the remaining drawing steps still run.
        On Error Resume Next
        Dim dblDotX As Single
        Dim dblDotY As Single
        Dim sngPWeight As Single
        Dim lngPLColor As Integer
        Dim PS As mObjectCommon.cPenStyle
        Dim nNewPen As Integer
        Dim nStyle As Integer
        Dim nNewBrush As Integer
        Dim nOldPen As Integer
        Dim nOldBrush As Integer
        Dim uLB As mObjectCommon.LOGBRUSH
        Dim m_rectF As cAPIFunctions.RECTEx
        Dim bkColor As Integer
        Dim x1, y1, x2, y2 As Single
        With mObj
            ' Each model point maps to origin plus point times scale; with Xorg 10, PX1 50 and
            ' scale 2, x1 becomes 110.
            x1 = Xorg + .PX1 * tmpPageScale
            y1 = Yorg + .PY1 * tmpPageScale
            x2 = Xorg + .PX2 * tmpPageScale
            y2 = Yorg + .PY2 * tmpPageScale
            bkColor = mObjectDraw.retColor(.BackColorIndex)
            sngPWeight = mObjectDraw.retLineWeight(.LineWeightIndex)
            lngPLColor = mObjectDraw.retColor(.LineColorIndex)
            PS = .PenStyle
        End With

        If mObj.FlagTextBoxShow = True Then
            If mObj.AutoSize = True Then
                GetReCalculatedX2Y2(mObj, tmpPageScale, x1, y1, x2, y2, mObjectCommon.EnumObjectSelect.mm_Rect, Xorg, Yorg)
            End If
            Call cAPIFunctions.SetRect(m_rectF, x1, y1, x2, y2)
            ' Half the pen weight, converted from points to pixels, is added on every side, so the
            ' outline grows outward around the text box.
            dblDotX = sngPWeight * cPublicVar.CPointToPixelX / 2
            dblDotY = sngPWeight * cPublicVar.CPointToPixelY / 2
            Call cAPIFunctions.InflateRect(m_rectF, dblDotX, dblDotY)
        Else
            Call cAPIFunctions.SetRect(m_rectF, x1, y1, x2, y2)
        End If
        nNewPen = mObjectCommon.SetPenStyle(PS, sngPWeight, lngPLColor)
        nOldPen = cAPIFunctions.SelectObject(pHDC, nNewPen)
        ' A colour of -1 selects GDI brush style 1, a hollow brush that leaves the interior
        ' unpainted; style 0 fills solid with bkColor.
        If bkColor = -1 Then
            nStyle = 1 '空ブラシ
            uLB.lbColor = 0
            uLB.lbHatch = 0
        Else
            nStyle = 0
            uLB.lbColor = bkColor
            uLB.lbHatch = 0
        End If
        uLB.lbStyle = nStyle
        nNewBrush = mObjectCommon.CreateBrushIndirect(uLB)
        nOldBrush = cAPIFunctions.SelectObject(pHDC, nNewBrush)

        With m_rectF
            cAPIFunctions.RectangleEx(pHDC, .intLeft, .intTop, .intRight, .intBottom)
        End With

        ' The previous pen and brush are selected back before the new ones are deleted, since GDI
        ' objects still selected into a DC are not freed.
        nOldPen = cAPIFunctions.SelectObject(pHDC, nOldPen)
        Call cAPIFunctions.DeleteObject(nNewPen)
        nOldBrush = cAPIFunctions.SelectObject(pHDC, nOldBrush)
        Call cAPIFunctions.DeleteObject(nNewBrush)
        If mObj.FlagTextBoxShow = True Then
            ' The text is drawn after the rectangle and its fill, so the fill cannot cover it.
            DrawYokoText(pHDC, x2, y2, tmpPageScale, mObj, mObjectCommon.EnumObjectSelect.mm_Rect, Xorg, Yorg)
        End If
    End Sub

End Module
