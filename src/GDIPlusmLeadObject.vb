' Provides the lead geometry used for drawing. The text and bounding rectangles are measured from
' the scaled end point (PX2, PY2) without the origin. The polygon and end-point functions add the
' origin and rotate points about the end point by the verified lead angle. With the line shown and
' a raw Angle above π/2, the label extends to the left of the end point; in every other case it
' extends to the right.
Option Strict Off
Option Explicit On
Imports System.Math
Module GDIPlusmLeadObject

    ''' <summary>
    ''' Used in Inflate(0, TextMargine), which adds this amount above and below the text rectangle,
    ''' making the polygon 2 units taller in total.
    ''' </summary>
    Private Const TextMargine As Single = 1 ' 1mm

    ''' <summary>
    ''' Returns the corner where the connector meets the label. With text, that is the bottom-right
    ''' corner of the bounding rectangle, or the bottom-left corner when the line is shown and the
    ''' raw Angle exceeds π/2, rotated about the end point. Without text, it is the end point
    ''' itself, so the connector has zero length. If objClass is Nothing, it returns an empty
    ''' PointF.
    ''' </summary>
    Public Function GDIPlusGetEndPointF(ByVal g As Graphics, ByVal objClass As cLead, ByVal Xorg As Single, ByVal Yorg As Single, ByVal tmpPageScale As Single) As PointF
        Dim retRectF As System.Drawing.RectangleF
        Dim XX2 As Single, YY2 As Single
        Dim X11 As Single, X22 As Single, Y11 As Single, Y22 As Single
        Dim retPointF As New PointF
        Dim mTmpAngle As Double
        If objClass Is Nothing Then
            Exit Function
        End If
        With objClass
            mTmpAngle = .Angle
            retRectF = GDIPlusGetBoundingRectF(g, objClass, tmpPageScale)
            XX2 = Xorg + .PX2 * tmpPageScale
            YY2 = Yorg + .PY2 * tmpPageScale
            If .strText <> String.Empty Then
                If mTmpAngle <= (PI / 2) Then
                    X11 = Xorg + retRectF.Right
                    Y11 = Yorg + retRectF.Bottom
                Else
                    If .FlagLineShow Then
                        X11 = Xorg + retRectF.Left
                        Y11 = Yorg + retRectF.Bottom
                    Else
                        X11 = Xorg + retRectF.Right
                        Y11 = Yorg + retRectF.Bottom
                    End If
                End If

                ' The corner is chosen using the raw Angle above, and only the rotation uses the
                ' verified angle.
                mTmpAngle = mLeadObject.VerifyLeadAngle(mTmpAngle, .FlagLineShow)
                Dim X1 As Single = 0, Y1 As Single = 0
                X22 = X11 - XX2
                Y22 = Y11 - YY2
                mArrowObject.RotateXY(X22, Y22, mTmpAngle, X1, Y1)
                retPointF.X = X1 + XX2
                retPointF.Y = Y1 + YY2
            Else
                retPointF.X = XX2
                retPointF.Y = YY2
            End If
        End With

        Return retPointF
    End Function

    ''' <summary>
    ''' Fills lpPointF(0..3) with the inflated text rectangle's corners in the order top-left,
    ''' top-right, bottom-right, bottom-left. Each corner is rotated about the shifted end point, so
    ''' the array must have at least four elements.
    ''' </summary>
    Public Sub GDIPlusGetLeadTextBackPolygon(ByVal g As Graphics, ByVal objClass As cLead, ByVal Xorg As Single, ByVal Yorg As Single, ByVal tmpPageScale As Single, ByRef lpPointF() As PointF)
        If objClass Is Nothing Then Exit Sub
        Dim mAngle As Double = mLeadObject.VerifyLeadAngle(objClass.Angle, objClass.FlagLineShow)
        Dim retRectF As System.Drawing.RectangleF
        retRectF = GDIPlusGetTextRectF(g, objClass, tmpPageScale)
        retRectF.Inflate(0, TextMargine)

        Dim XX, YY As Single
        XX = Xorg + retRectF.Left
        YY = Yorg + retRectF.Top
        Dim XX44 As Single = Xorg + retRectF.Right
        Dim YY44 As Single = Yorg + retRectF.Bottom
        Dim XX2, YY2 As Single
        XX2 = Xorg + objClass.PX2 * tmpPageScale
        YY2 = Yorg + objClass.PY2 * tmpPageScale
        Dim X1, Y1, X11, Y11 As Single
        X11 = XX - XX2
        Y11 = YY - YY2
        mArrowObject.RotateXY(X11, Y11, mAngle, X1, Y1)
        lpPointF(0).X = X1 + XX2
        lpPointF(0).Y = Y1 + YY2

        X11 = XX44 - XX2
        Y11 = YY - YY2
        mArrowObject.RotateXY(X11, Y11, mAngle, X1, Y1)
        lpPointF(1).X = X1 + XX2
        lpPointF(1).Y = Y1 + YY2

        X11 = XX44 - XX2
        Y11 = YY44 - YY2
        mArrowObject.RotateXY(X11, Y11, mAngle, X1, Y1)
        lpPointF(2).X = X1 + XX2
        lpPointF(2).Y = Y1 + YY2

        X11 = XX - XX2
        Y11 = YY44 - YY2
        mArrowObject.RotateXY(X11, Y11, mAngle, X1, Y1)
        lpPointF(3).X = X1 + XX2
        lpPointF(3).Y = Y1 + YY2
    End Sub
    ''' <summary>
    ''' Covers the text plus the W1 and W2 margins across, and the text height plus T down to the
    ''' end point's Y. For example, with tPtX=100, a text width of 40 and margins of 5 and 3, it
    ''' spans 100–148 when it extends right and 52–100 when it extends left.
    ''' </summary>
    Public Function GDIPlusGetBoundingRectF(ByVal g As Graphics, ByVal objClass As cLead, ByVal tmpPageScale As Single) As System.Drawing.RectangleF
        Dim tFont As System.Drawing.Font, tSize As System.Drawing.SizeF, tmpFontStyle As System.Drawing.FontStyle
        If objClass.RectFontBold = True Then
            tmpFontStyle = System.Drawing.FontStyle.Bold
        Else
            tmpFontStyle = System.Drawing.FontStyle.Regular
        End If
        Dim tmpHeight As Single = objClass.RectFontSize
        tmpHeight = tmpHeight * tmpPageScale
        ' Text is measured with a scaled font size of at least 3.5, which is a different floor
        ' from the one used when drawing.
        If tmpHeight < 3.5 Then
            tmpHeight = 3.5!
        End If

        Dim tmpW1 As Single, tmpW2 As Single, tmpT As Single, tPtX As Single, tPtY As Single
        tFont = New System.Drawing.Font(mFontName.GetFontNameArray(objClass.RectFontName), tmpHeight, tmpFontStyle)
        tSize = g.MeasureString(objClass.strText, tFont)
        tFont.Dispose()
        tPtX = objClass.PX2 * tmpPageScale
        tPtY = objClass.PY2 * tmpPageScale
        tmpW1 = objClass.W1 * tmpPageScale
        tmpW2 = objClass.W2 * tmpPageScale
        tmpT = objClass.T * tmpPageScale

        Dim tmpRectF As RectangleF
        If objClass.FlagLineShow Then
            If objClass.Angle <= (PI / 2) Then      '0度から90度の間なら
                tmpRectF = New RectangleF(tPtX, _
                                     tPtY - (tSize.Height + tmpT * cPublicVar.CMillToPixelY), _
                                     tSize.Width + tmpW1 * cPublicVar.CMillToPixelX + tmpW2 * cPublicVar.CMillToPixelX, _
                                     tSize.Height + tmpT * cPublicVar.CMillToPixelY)
            Else
                tmpRectF = New RectangleF(tPtX - (tSize.Width + tmpW1 * cPublicVar.CMillToPixelX + tmpW2 * cPublicVar.CMillToPixelX), _
                                     tPtY - (tSize.Height + tmpT * cPublicVar.CMillToPixelY), _
                                     tSize.Width + tmpW1 * cPublicVar.CMillToPixelX + tmpW2 * cPublicVar.CMillToPixelX, _
                                     tSize.Height + tmpT * cPublicVar.CMillToPixelY)
            End If
        Else
            tmpRectF = New RectangleF(tPtX, _
                                     tPtY - (tSize.Height + tmpT * cPublicVar.CMillToPixelY), _
                                     tSize.Width + tmpW1 * cPublicVar.CMillToPixelX + tmpW2 * cPublicVar.CMillToPixelX, _
                                     tSize.Height + tmpT * cPublicVar.CMillToPixelY)
        End If

        Return tmpRectF
    End Function

    ''' <summary>
    ''' Returns only the text area, lifted T above the end point's Y. When it extends right, it
    ''' starts W1 past PX2. When it extends left, it ends W2 before PX2. Using the figures above,
    ''' that gives 105–145 or 57–97, which sits inside the bounding rectangle.
    ''' </summary>
    Public Function GDIPlusGetTextRectF(ByVal g As Graphics, ByVal objClass As cLead, ByVal tmpPageScale As Single) As System.Drawing.RectangleF
        Dim tFont As System.Drawing.Font, tSize As System.Drawing.SizeF, tmpFontStyle As System.Drawing.FontStyle
        If objClass.RectFontBold = True Then
            tmpFontStyle = System.Drawing.FontStyle.Bold
        Else
            tmpFontStyle = System.Drawing.FontStyle.Regular
        End If
        Dim tmpHeight As Single = objClass.RectFontSize
        tmpHeight = tmpHeight * tmpPageScale
        If tmpHeight < 3.5 Then
            tmpHeight = 3.5!
        End If

        Dim tmpW1 As Single, tmpW2 As Single, tmpT As Single, tPtX As Single, tPtY As Single
        tFont = New System.Drawing.Font(mFontName.GetFontNameArray(objClass.RectFontName), tmpHeight, tmpFontStyle)
        tSize = g.MeasureString(objClass.strText, tFont)
        tFont.Dispose()
        tPtX = objClass.PX2 * tmpPageScale
        tPtY = objClass.PY2 * tmpPageScale
        tmpW1 = objClass.W1 * tmpPageScale
        tmpW2 = objClass.W2 * tmpPageScale
        tmpT = objClass.T * tmpPageScale

        Dim tmpRectF As RectangleF
        If objClass.FlagLineShow Then
            If objClass.Angle <= (PI / 2) Then      '0度から90度の間なら
                tmpRectF = New RectangleF(tPtX + tmpW1 * cPublicVar.CMillToPixelX, _
                                     tPtY - (tSize.Height + tmpT * cPublicVar.CMillToPixelY), _
                                     tSize.Width, _
                                     tSize.Height)
            Else
                tmpRectF = New RectangleF(tPtX - (tSize.Width + tmpW2 * cPublicVar.CMillToPixelX), _
                                     tPtY - (tSize.Height + tmpT * cPublicVar.CMillToPixelY), _
                                     tSize.Width, _
                                     tSize.Height)
            End If
        Else
            tmpRectF = New RectangleF(tPtX + tmpW1 * cPublicVar.CMillToPixelX, _
                                     tPtY - (tSize.Height + tmpT * cPublicVar.CMillToPixelY), _
                                     tSize.Width, _
                                     tSize.Height)
        End If

        Return tmpRectF
    End Function

End Module
