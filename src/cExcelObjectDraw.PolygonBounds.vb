' Measures polygon edge lengths, works out a scale ratio and finds the top-left corner of a point
' set. GetTopLeftAndRatio picks a fitting scale, converts a fixed distance of 3 into drawing units
' with it, and derives a ratio in steps of 10. It then takes X and Y from the two minimum helpers.
Imports IxvoRia.cPrintPreviewEx
Partial Module cExcelObjectDraw

    Private Function PolygonIncludeMinDistance(ByVal objClass As cPolygon) As Boolean
        Dim Shape As cPolygon = objClass
        Dim i As Integer
        Dim flgMinusSmallPoint As Single
        ' Checks each consecutive edge, then the closing edge from the last point back to the
        ' first. With one point the loop is skipped and the closing edge has length 0, so the
        ' result is True.
        For i = 0 To Shape.NumPoint - 2
            flgMinusSmallPoint = Math.Sqrt((Shape.PX(i) - Shape.PX(i + 1)) * (Shape.PX(i) - Shape.PX(i + 1)) + (Shape.PY(i) - Shape.PY(i + 1)) * (Shape.PY(i) - Shape.PY(i + 1)))
            If flgMinusSmallPoint < 9 Then
                Return True
            End If
        Next i
        flgMinusSmallPoint = Math.Sqrt((Shape.PX(Shape.NumPoint - 1) - Shape.PX(0)) * (Shape.PX(Shape.NumPoint - 1) - Shape.PX(0)) + (Shape.PY(Shape.NumPoint - 1) - Shape.PY(0)) * (Shape.PY(Shape.NumPoint - 1) - Shape.PY(0)))
        If flgMinusSmallPoint < 9 Then
            Return True
        End If

        Shape = Nothing
        Return False
    End Function

    Private Function GetTopLeftAndRatio(ByVal Index As Integer, ByVal tmpPole() As PointF, ByVal sPicture As SizeF, ByVal ColObjectWidth As Single, ByVal RowObjectHeight As Single, ByRef ratio As Single) As PointF


        Dim MamezuAdjustScaleTemp As Single
        ' For index 0 the smaller of the width and height fractions is used so the picture fits
        ' both ways; other indexes reuse the module-level X and Y scales in the same way.
        If Index = 0 Then
            If ColObjectWidth / sPicture.Width < RowObjectHeight / sPicture.Height Then
                MamezuAdjustScaleTemp = (ColObjectWidth) / sPicture.Width 'X方向変形の場合
            Else
                MamezuAdjustScaleTemp = (RowObjectHeight) / sPicture.Height 'Y方向変形の場合
            End If
        Else
            If MamezuAdjustScaleX < MamezuAdjustScaleY Then
                MamezuAdjustScaleTemp = MamezuAdjustScaleX 'X方向変形の場合
            Else
                MamezuAdjustScaleTemp = MamezuAdjustScaleY 'Y方向変形の場合
            End If

        End If

        Dim PointDist As Single
        ' 9 ^ 0.5 is 3.
        PointDist = (9 ^ 0.5) * cPublicVar.CPixelToMillX * MamezuAdjustScaleTemp
        PointDist /= ExcelRowFactor

        ' The ratio is rounded up to a multiple of 10 and is at least 10. For example, a quotient
        ' of 25 gives Ceiling(2.5) = 3, so the ratio is 30.
        ratio = Math.Ceiling(MinPointDistance / PointDist / 10)
        If ratio <= 0 Then ratio = 1
        ratio = ratio * 10
        GetTopLeftAndRatio.X = GetMinLeft(tmpPole)
        GetTopLeftAndRatio.Y = GetMinTop(tmpPole)
    End Function


    Private Function GetMinTop(ByVal tmpPole() As PointF) As Single
        Dim MinY As Single
        Dim i As Integer
        ' Starting at 10000 means a set whose Y values all exceed 10000 still returns 10000.
        MinY = 10000
        For i = 0 To cDrawPicture.GetUbound(tmpPole, 0)
            If MinY > tmpPole(i).Y Then
                MinY = tmpPole(i).Y
            End If
        Next i
        Return MinY
    End Function
    Private Function GetMinLeft(ByVal tmpPole() As PointF) As Single
        Dim MinX As Single
        Dim i As Integer
        ' Starting at 10000 means a set whose X values all exceed 10000 still returns 10000.
        MinX = 10000
        For i = 0 To cDrawPicture.GetUbound(tmpPole, 0)
            If MinX > tmpPole(i).X Then
                MinX = tmpPole(i).X
            End If
        Next i
        Return MinX
    End Function
End Module
