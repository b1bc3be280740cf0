''' <summary>
''' Renders one line object with GDI+: its stored endpoints are scaled by the page scale and shifted
''' by the origin, a pen is built from its weight, colour and pen style, and its arrow-head settings
''' go to the arrow routine along with the same scaled endpoints.
''' </summary>
Module GDIPlusmDrawLine

    ''' <summary>
    ''' Draws the shaft itself and then only the heads. FlagVerify False stops the mm_None case from
    ''' drawing the shaft a second time.
    ''' </summary>
    Public Sub GDIPlusDrawLineEx(ByVal g As Graphics, ByVal tmpPageScale As Single, ByVal cObject As cLine, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)

        'On Error Resume Next

        Dim X1 As Single
        Dim Y1 As Single
        Dim X2 As Single
        Dim Y2 As Single
        Dim emLineWeight As Single
        Dim emLineColor As Color
        Dim emPenStyle As mObjectCommon.cPenStyle
        Dim pen As Pen
        Dim tmparrowHead As mArrowObject.ArrowHead

        With cObject
            ' Only the stored coordinates are scaled, not the origin; for example, PX1 10 at scale
            ' 2 with Xorg 5 gives X1 25.
            X1 = Xorg + .PX1 * tmpPageScale
            Y1 = Yorg + .PY1 * tmpPageScale
            X2 = Xorg + .PX2 * tmpPageScale
            Y2 = Yorg + .PY2 * tmpPageScale
            emLineWeight = mObjectDraw.retLineWeight(.LineWeightIndex)
            emLineColor = cAlbum2.ToColor(mObjectDraw.retColor(.LineColorIndex))
            emPenStyle = .PenStyle

            tmparrowHead.tmBeginArrowHeadStyle = .BeginArrowHeadStyle
            tmparrowHead.tmBeginArrowHeadSize = .BeginArrowHeadSize
            tmparrowHead.tmEndArrowHeadStyle = .EndArrowHeadStyle
            tmparrowHead.tmEndArrowHeadSize = .EndArrowHeadSize
        End With

        ' Draw line object using GDI+
        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

        pen = New Pen(emLineColor, emLineWeight)

        mObjectCommon.SetGDIPlusPenStyle(pen, emPenStyle)

        g.DrawLine(pen, X1, Y1, X2, Y2)

        pen.DashStyle = Drawing2D.DashStyle.Solid

        ' The heads get the scaled endpoints, so they land on the drawn ends, and they take
        ' weight, colour and style as values rather than this pen.
        GDIPlusmArrowDraw.GDIPlusDrawArrowHead(g, tmparrowHead, emLineWeight, emLineColor, emPenStyle, tmpPageScale, X1, Y1, X2, Y2, False)

        pen.Dispose()

    End Sub

End Module
