' Paints the measurement label that can accompany an arrow. GDIPlusArrowDrawMeasure looks up the
' measure object and arrow object and fetches the label text. It then sets high-quality rendering
' on the Graphics and dispatches through DrawMeasure to a horizontal, vertical or diagonal layout
' chosen by the measure type. Each layout takes its font and colours from the arrow object, sizes
' the text with GDIPlusGetMeasureTextSize and centres it along the line's span. It then gets the
' label rectangle from mArrowDrawMeasure, may fill a background and draws the text. Vertical and
' diagonal labels rotate the Graphics, and the transform is reset to identity before they return.
Imports System.Drawing.Drawing2D
Module GDIPlusmArrowDrawMeasure

    Public Const VERTICALADJUST As Integer = 1

    Public Sub GDIPlusArrowDrawMeasure(ByVal Index As Integer, ByVal g As Graphics, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Xorg As Single, ByVal Yorg As Single, ByVal PicNum As Integer, ByVal ArrowObjNum As Integer, ByVal MeasureObjNum As Integer, ByVal DrawMeasureTarget As mArrowDraw.EnumDrawMeasureTarget, ByVal tmpPageScale As Single)

        Dim mMeasure As cMeasure
        Dim mArrow As cLine
        Dim tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo

        'get the measure object and arrow object
        If DrawMeasureTarget = mArrowDraw.EnumDrawMeasureTarget.MM_CommentInfo Then
            ' Comment-info targets key both collections by the raw object numbers. Album targets
            ' offset the key by picture, e.g. with 50 objects per picture, picture 3 and measure
            ' number 4 give key "104".
            mMeasure = mMeasureObject.colMeasure(Index).Item(MeasureObjNum.ToString)
            mArrow = mArrowObject.colArrow(Index).Item(ArrowObjNum.ToString)
        Else
            mMeasure = cAlbumObjectDraw.m_colMeasure(Index).Item(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + MeasureObjNum).ToString)
            mArrow = cAlbumObjectDraw.m_colArrow(Index).Item(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + ArrowObjNum).ToString)
        End If
        ' Nothing is drawn when either lookup yields Nothing, the measure's draw flag is off, or
        ' the measure text is empty.
        If mMeasure Is Nothing Then Exit Sub
        If mArrow Is Nothing Then Exit Sub

        If mMeasure.FlagDrawMeasure = False Then Exit Sub

        'get the  measure info
        tmpMeasureInfo = mArrowDrawMeasure.GetMeasureInfo(mMeasure, ArrowObjNum)
        If tmpMeasureInfo.strMeasure = String.Empty Then Exit Sub

        ' These settings remain on g after this call, so the shaft and heads that GDIPLusDrawArrow
        ' draws afterwards are antialiased too.
        g.InterpolationMode = InterpolationMode.HighQualityBicubic
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit

        DrawMeasure(g, X1, Y1, X2, Y2, tmpMeasureInfo, tmpPageScale, mMeasure, mArrow, Xorg, Yorg)

    End Sub

    Private Sub DrawMeasure(ByVal g As Graphics, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo, ByVal tmpPageScale As Single, ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine, ByVal Xorg As Single, ByVal Yorg As Single)

        ' Measure types other than horizontal, vertical and diagonal fall through and draw
        ' nothing.
        Select Case MeasureObject.Type
            Case mMeasureObject.EnumMeasureType.MM_Horz
                DrawHorz(g, X1, Y1, X2, Y2, tmpMeasureInfo, tmpPageScale, MeasureObject, ArrowObject, Xorg, Yorg)
            Case mMeasureObject.EnumMeasureType.MM_Vert
                DrawVert(g, X1, Y1, X2, Y2, tmpMeasureInfo, tmpPageScale, MeasureObject, ArrowObject, Xorg, Yorg)
            Case mMeasureObject.EnumMeasureType.MM_Diagonal
                DrawDiagonal(g, X1, Y1, X2, Y2, tmpMeasureInfo, tmpPageScale, MeasureObject, ArrowObject, Xorg, Yorg)
        End Select

    End Sub

    Private Sub DrawHorz(ByVal g As Graphics, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo, ByVal tmpPageScale As Single, ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine, ByVal Xorg As Single, ByVal Yorg As Single)

        Dim i As Single, FlagFontBold As Boolean
        Dim tmpMeasure As String, emFontName As String, emFontSize As Single, emFontColor As Integer, emBackColor As Integer, tmpRectangleF As RectangleF, tmpSize As SizeF

        ' Font, text colour and background colour come from the arrow object, not the measure; the
        ' font size is scaled with the page.
        With ArrowObject
            tmpMeasure = tmpMeasureInfo.strMeasure
            emFontName = mFontName.GetFontNameArray(.RectFontName)
            emFontSize = .RectFontSize * tmpPageScale
            emFontColor = mObjectDraw.retColor(.RectFontColorIndex)
            emBackColor = mObjectDraw.retColor(.BackColorIndex)
            FlagFontBold = .RectFontBold
        End With

        tmpSize = GDIPlusGetMeasureTextSize(g, tmpMeasure, emFontName, emFontSize, FlagFontBold)

        With MeasureObject
            Dim x3 As Single
            ' Centres the text width between the end points, e.g. X1 = 100, X2 = 300 and a 60-wide
            ' text give x3 = 170. Swapping the end points also gives 170, so direction does not
            ' matter.
            x3 = X1 + (X2 - X1 - tmpSize.Width) / 2
            ' Inside this With block, .BackColorIndex is the measure's own index, whereas the fill
            ' colour below comes from the arrow's index.
            i = mArrowDrawMeasure.GetMeasureBT(.BackColorIndex) * tmpPageScale

            tmpRectangleF = mArrowDrawMeasure.GetMeasureRectangleF(x3, Y1, MeasureObject, tmpMeasureInfo, tmpSize, i)
            ' Widens the box by 2 units on each side; the 2 is not multiplied by tmpPageScale.
            tmpRectangleF.Inflate(2, 0)
            ' A colour value of -1 from retColor means no background, so the fill is skipped.
            If emBackColor <> -1 Then
                Dim sBrush As SolidBrush = New SolidBrush(cAlbum2.ToColor(emBackColor))
                g.FillRectangle(sBrush, tmpRectangleF)
                sBrush.Dispose()
            End If

            Dim emFontStyle As System.Drawing.FontStyle = Drawing.FontStyle.Regular
            If FlagFontBold = True Then
                emFontStyle = emFontStyle Or Drawing.FontStyle.Bold
            End If
            Dim tmpfont As Font = New Font(emFontName, emFontSize, emFontStyle)
            Dim sformat As StringFormat = New StringFormat
            sformat.Alignment = StringAlignment.Center
            sformat.LineAlignment = StringAlignment.Center

            Dim fBrush As SolidBrush = New SolidBrush(cAlbum2.ToColor(emFontColor))

            ' Because the shift comes after the fill, only the text moves down one scaled unit and
            ' the background stays in place.
            tmpRectangleF.Y = tmpRectangleF.Y + 1 * tmpPageScale
            g.DrawString(tmpMeasure, tmpfont, fBrush, tmpRectangleF, sformat)
            sformat.Dispose()

            tmpfont.Dispose()
            fBrush.Dispose()

        End With
    End Sub

    Private Sub DrawVert(ByVal g As Graphics, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo, ByVal tmpPageScale As Single, ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine, ByVal Xorg As Single, ByVal Yorg As Single)

        Dim FlagFontBold As Boolean
        Dim tmpMeasure As String, emFontName As String, emFontSize As Single, emFontColor As Integer, emBackColor As Integer, tmpRectangleF As RectangleF, tmpSize As SizeF

        Const RotateAngle As Integer = 270 '0, 90, 180, 270

        With ArrowObject
            tmpMeasure = tmpMeasureInfo.strMeasure
            emFontName = mFontName.GetFontNameArray(.RectFontName)
            emFontSize = .RectFontSize * tmpPageScale
            emFontColor = mObjectDraw.retColor(.RectFontColorIndex)
            emBackColor = mObjectDraw.retColor(.BackColorIndex)
            FlagFontBold = .RectFontBold
        End With

        tmpSize = GDIPlusGetMeasureTextSize(g, tmpMeasure, emFontName, emFontSize, FlagFontBold)

        Dim i As Single
        With MeasureObject
            Dim y3 As Single

            ' The text is stood on end, so its width is centred along the vertical span: Y1 = 50,
            ' Y2 = 250 and a 60-wide text give y3 = 120.
            y3 = Y1 + (Y2 - Y1 - tmpSize.Width) / 2
            i = mArrowDrawMeasure.GetMeasureBT(.BackColorIndex) * tmpPageScale
            tmpRectangleF = mArrowDrawMeasure.GetMeasureRectangleF(X1, y3, MeasureObject, tmpMeasureInfo, tmpSize, i)
            ' Pads along the line's direction, which for a vertical label is Y.
            tmpRectangleF.Inflate(0, 2)

            If emBackColor <> -1 Then
                Dim sBrush As SolidBrush = New SolidBrush(cAlbum2.ToColor(emBackColor))
                g.FillRectangle(sBrush, tmpRectangleF)
                sBrush.Dispose()
            End If

            Dim emFontStyle As System.Drawing.FontStyle = Drawing.FontStyle.Regular
            If FlagFontBold = True Then
                emFontStyle = emFontStyle Or Drawing.FontStyle.Bold
            End If
            Dim tmpfont As Font = New Font(emFontName, emFontSize, emFontStyle)

            Dim fBrush As SolidBrush = New SolidBrush(cAlbum2.ToColor(emFontColor))

            tmpRectangleF.X = tmpRectangleF.X + 1 * tmpPageScale

            ' Rotating 270 degrees about the box's bottom-left corner turns local X upward and
            ' local Y rightward. A box with width and height swapped therefore covers the
            ' unrotated rectangle, and the text reads bottom to top.
            g.TranslateTransform(tmpRectangleF.Left, tmpRectangleF.Bottom)
            g.RotateTransform(RotateAngle)

            Dim sFormat As New StringFormat
            sFormat.Alignment = StringAlignment.Center
            sFormat.LineAlignment = StringAlignment.Center

            Dim tmpRectF As New RectangleF(0, 0, tmpRectangleF.Height, tmpRectangleF.Width)
            g.DrawString(tmpMeasure, tmpfont, fBrush, tmpRectF, sFormat)
            sFormat.Dispose()
            ' ResetTransform restores identity, not whatever transform g carried before this call.
            g.ResetTransform()

            tmpfont.Dispose()
            fBrush.Dispose()

        End With
    End Sub

    Private Sub DrawDiagonal(ByVal g As Graphics, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo, ByVal tmpPageScale As Single, ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine, ByVal Xorg As Single, ByVal Yorg As Single)

        Dim i As Single, Length As Single, FlagFontBold As Boolean
        Dim tmpMeasure As String, emFontName As String, emFontSize As Single, emFontColor As Integer, emBackColor As Integer

        Dim Angle As Single = MeasureObject.Angle
        ' The measure angle is in radians, while GDI+ rotation takes degrees; the value is rounded
        ' to a whole number, e.g. 0.5236 rad gives 30.
        Dim RotateAngle As Integer = CInt(Angle * 180 / Math.PI)

        Dim pts(3) As Point
        Dim ptF As PointF
        Dim tmpRectangleF As RectangleF, tmpSize As SizeF
        Dim NewX As Single, NewY As Single, tmpX As Single, tmpY As Single

        ' Get information from the arrow object.
        With ArrowObject
            tmpMeasure = tmpMeasureInfo.strMeasure
            emFontName = mFontName.GetFontNameArray(.RectFontName)
            emFontSize = .RectFontSize * tmpPageScale
            emFontColor = mObjectDraw.retColor(.RectFontColorIndex)
            emBackColor = mObjectDraw.retColor(.BackColorIndex)
            FlagFontBold = .RectFontBold
        End With

        tmpSize = GDIPlusGetMeasureTextSize(g, tmpMeasure, emFontName, emFontSize, FlagFontBold)

        'distance between new X1 and new X2
        Length = Math.Sqrt((X1 - X2) * (X1 - X2) + (Y1 - Y2) * (Y1 - Y2))
        ' The label is first laid out as if the line ran horizontally from X1, Y1 with its true
        ' length, and is then rotated about X1, Y1 into place.
        NewY = Y1
        NewX = X1 + Length

        ' Get reference point to draw the diagonal text 
        Dim NewX1 As Single

        ' Centres the text width on that unrotated line, e.g. length 200 and text width 60 put
        ' NewX1 70 units right of X1.
        NewX1 = X1 + (NewX - X1 - tmpSize.Width) / 2

        i = mArrowDrawMeasure.GetMeasureBT(MeasureObject.BackColorIndex) * tmpPageScale
        tmpRectangleF = mArrowDrawMeasure.GetMeasureRectangleF(NewX1, Y1, MeasureObject, tmpMeasureInfo, tmpSize, i)

        ' RotateXY takes an offset from X1, Y1 and returns the rotated offset through NewX and
        ' NewY, which serve as outputs from here on. This first point is the box's top-left
        ' corner, nudged down one scaled unit, and it becomes the text origin.
        mArrowObject.RotateXY(tmpRectangleF.Left - X1, tmpRectangleF.Top - Y1 + 1 * tmpPageScale, Angle, NewX, NewY)
        tmpY = NewY
        tmpX = NewX
        ptF.X = X1 + tmpX
        ptF.Y = Y1 + tmpY

        ' Draw the background color to the measure.
        tmpRectangleF = New RectangleF(tmpRectangleF.Left, tmpRectangleF.Top, tmpRectangleF.Width, tmpRectangleF.Height)
        ' The background box is widened after the text origin was taken, so the text stays
        ' anchored at the unwidened corner.
        tmpRectangleF.Inflate(2, 0)

        ' Each corner of the widened box is rotated the same way. The order top-left, top-right,
        ' bottom-right, bottom-left keeps the polygon from crossing itself.
        mArrowObject.RotateXY(tmpRectangleF.Left - X1, tmpRectangleF.Top - Y1, Angle, NewX, NewY)
        tmpY = NewY
        tmpX = NewX
        Dim tmpX1 As Single = X1 + tmpX
        Dim tmpY1 As Single = Y1 + tmpY

        mArrowObject.RotateXY(tmpRectangleF.Right - X1, tmpRectangleF.Top - Y1, Angle, NewX, NewY)
        tmpY = NewY
        tmpX = NewX
        Dim tmpX2 As Single = X1 + tmpX
        Dim tmpY2 As Single = Y1 + tmpY

        mArrowObject.RotateXY(tmpRectangleF.Right - X1, tmpRectangleF.Bottom - Y1, Angle, NewX, NewY)
        tmpY = NewY
        tmpX = NewX
        Dim tmpX3 As Single = X1 + tmpX
        Dim tmpY3 As Single = Y1 + tmpY

        mArrowObject.RotateXY(tmpRectangleF.Left - X1, tmpRectangleF.Bottom - Y1, Angle, NewX, NewY)
        tmpY = NewY
        tmpX = NewX

        Dim tmpX4 As Single = X1 + tmpX
        Dim tmpY4 As Single = Y1 + tmpY

        ' Corners are rounded to whole values because the polygon uses integer Points.
        pts(0).X = CInt(tmpX1)
        pts(0).Y = CInt(tmpY1)
        pts(1).X = CInt(tmpX2)
        pts(1).Y = CInt(tmpY2)
        pts(2).X = CInt(tmpX3)
        pts(2).Y = CInt(tmpY3)
        pts(3).X = CInt(tmpX4)
        pts(3).Y = CInt(tmpY4)
        Dim bBrush As SolidBrush
        If emBackColor <> -1 Then
            bBrush = New SolidBrush(cAlbum2.ToColor(emBackColor))
            g.FillPolygon(bBrush, pts)
            bBrush.Dispose()
        End If

        ' Draw the text.
        Dim emFontStyle As System.Drawing.FontStyle = Drawing.FontStyle.Regular
        If FlagFontBold = True Then
            emFontStyle = emFontStyle Or Drawing.FontStyle.Bold
        End If
        Dim tmpfont As Font = New Font(emFontName, emFontSize, emFontStyle)
        Dim fBrush As SolidBrush = New SolidBrush(cAlbum2.ToColor(emFontColor))

        ' Text is drawn in a local frame whose origin is the rotated corner and whose X axis
        ' follows the line's angle, so a box at 0,0 lines up with the filled polygon.
        g.TranslateTransform(ptF.X, ptF.Y)
        g.RotateTransform(RotateAngle)
        Dim sFormat As New StringFormat
        sFormat.Alignment = StringAlignment.Center
        sFormat.LineAlignment = StringAlignment.Center
        Dim tRectangleF As New RectangleF(0, 0, tmpRectangleF.Width, tmpRectangleF.Height)

        g.DrawString(tmpMeasure, tmpfont, fBrush, tRectangleF, sFormat)
        sFormat.Dispose()
        g.ResetTransform()

        tmpfont.Dispose()
        fBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Measures text with the same font settings the layouts use, then pads it by the system's 3D
    ''' edge width and height.
    ''' </summary>
    Public Function GDIPlusGetMeasureTextSize(ByVal g As Graphics, ByVal strMeasure As String, ByVal emFontName As String, ByVal emFontSize As Single, ByVal FlagFontBold As Boolean) As SizeF

        Dim OldScale As Integer
        OldScale = -1
        ' Font's constructor rejects a size of zero or less, so such sizes are measured at 2
        ' instead.
        If emFontSize <= 0 Then
            emFontSize = 2
        End If

        Dim x As Integer, y As Integer, tmpSizef As SizeF
        Dim ff As Font, emFontStyle As Drawing.FontStyle
        If FlagFontBold = True Then
            emFontStyle = Drawing.FontStyle.Bold
        Else
            emFontStyle = Drawing.FontStyle.Regular
        End If

        ff = New Font(emFontName, emFontSize, emFontStyle)

        ' GetSystemMetrics returns pixels, and these are added unscaled whatever tmpPageScale the
        ' caller used.
        x = cAPIFunctions.GetSystemMetrics(SM_CXEDGE) 'SM_CXEDGE
        y = cAPIFunctions.GetSystemMetrics(SM_CYEDGE) 'SM_CYEDGE

        tmpSizef = g.MeasureString(strMeasure, ff)
        ff.Dispose()
        tmpSizef.Width = tmpSizef.Width + x
        tmpSizef.Height = tmpSizef.Height + y

        Return tmpSizef

    End Function

End Module
