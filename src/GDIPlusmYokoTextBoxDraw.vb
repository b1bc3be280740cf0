' Draws the text of a text-bearing drawing object with GDI+, scaling its stored page coordinates
' by the page scale and shifting them by Xorg/Yorg, with X2 and Y2 taken as the already scaled far
' corner. The object type picks the layout rectangle. Horizontal text boxes and line balloons also
' get a background fill and frame. Rectangles, ellipses and bracket shapes take their rectangle
' from the rotated-shape helpers or trim it by the GetR and GetLeftR margins. The text is then
' laid out in one of four orientations: as a filled and outlined GraphicsPath for a bordered
' picture-info text box, otherwise with DrawString when the alpha-blend target is the album.
Option Strict Off
Option Explicit On

Module GDIPlusmYokoTextBoxDraw
    Public Sub GDIPlusDrawYokoText(ByVal g As System.Drawing.Graphics, ByVal X2 As Single, ByVal Y2 As Single, ByVal tmpPageScaleX As Single, ByVal tmpPageScaleY As Single, ByVal mObj As Object, ByVal cObjType As EnumObjectSelect, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)
        Dim W As RectangleF
        Dim V1 As Drawing.RectangleF
        Dim X1, Y1, X11, Y11, X21, Y21 As Single
        Dim tmpX1, tmpY1 As Single
        Dim FlagULine As Boolean
        Dim FlagBold As Boolean
        Dim FlagBordered As Boolean

        Dim PenColor2 As System.Drawing.Color
        Dim BorderLineWeight As Single

        Dim PenColor As System.Drawing.Color
        Dim LineWeight As Single
        Dim cFont As String
        Dim cFontSize As Integer
        Dim FontStyle As Drawing.FontStyle
        Dim TextColor As System.Drawing.Color

        Dim PenStyle As cPenStyle

        Dim BackColorIndex As Integer

        Dim BT As Single
        Dim MS As String

        Dim SF As New Drawing.StringFormat()
        Dim Graphics1 As Drawing.Graphics
        Dim SolidBrush1 As Drawing.SolidBrush
        Dim Font1 As Drawing.Font
        Dim Pen1 As Drawing.Pen

        '確信オブジェクト
        Dim mInfoObject As mYokoTextBoxObject.EnumOrientation
        Dim Angle As Integer
        Dim M As Single

        FontStyle = FontStyle.Regular

        ' From here any runtime error moves on to the next statement, so a member missing on the
        ' late-bound mObj, or a font that cannot be built, leaves that step undone instead of
        ' stopping the drawing.
        On Error Resume Next

        Dim tmpModifyFrameX As Integer
        Dim tmpModifyFrameY As Integer
        tmpModifyFrameX = cAPIFunctions.GetSystemMetrics(SM_CXEDGE)
        tmpModifyFrameY = cAPIFunctions.GetSystemMetrics(SM_CYEDGE)

        With mObj
            MS = .strText
            cFont = mFontName.GetFontNameArray(.RectFontName)
            cFontSize = .RectFontSize
            TextColor = cAlbum2.ToColor(retColor(.RectFontColorIndex))
            mInfoObject = .Orientation
            FlagULine = .RectULine
            FlagBold = .RectFontBold
            LineWeight = retLineWeight(.LineWeightIndex)
            PenColor = cAlbum2.ToColor(retColor(.LineColorIndex))
            PenStyle = .PenStyle
            BackColorIndex = retColor(.BackColorIndex)


            ' This pen draws the box frame below; the outlined-text path later disposes it and
            ' builds a pen in the border colour instead.
            Pen1 = New Drawing.Pen(PenColor, LineWeight)
            SetGDIPlusPenStyle(Pen1, PenStyle)

            If cObjType = EnumObjectSelect.mm_YokoTextBox Or cObjType = EnumObjectSelect.mm_LineBalloon Then

                If cObjType = EnumObjectSelect.mm_YokoTextBox Then
                    ' When both PicInfo and AutoSize are set, X1 and Y1 are derived from X2/Y2 and
                    ' the scaled size (pw, ph) as well as from the scaled left/top, with Xorg/Yorg
                    ' entering twice; otherwise the scaled left/top plus the offset gives the
                    ' corner.
                    If .PicInfo And .AutoSize Then
                        X1 = (Xorg + (.PL * tmpPageScaleX) - X2 + Xorg) + ((.PL + .pw) * tmpPageScaleX)
                        Y1 = (Yorg + (.pT * tmpPageScaleY) - Y2 + Yorg) + ((.pT + .ph) * tmpPageScaleY)
                    Else
                        X1 = Xorg + ((.PL) * tmpPageScaleX)
                        Y1 = Yorg + ((.pT) * tmpPageScaleY)
                    End If
                Else
                    X1 = Xorg + ((.PL) * tmpPageScaleX)
                    Y1 = Yorg + ((.pT) * tmpPageScaleY)
                End If

                ' W runs from the computed near corner to the passed far corner and is the text
                ' layout rectangle; v is a copy that is grown for the background and frame.
                W = New Drawing.RectangleF(X1, Y1, X2 - X1, Y2 - Y1)

                Dim v As Drawing.RectangleF = New Drawing.RectangleF(W.Left, W.Top, W.Width, W.Height)

                '枠の場合は線幅を考慮する
                Dim lpWidthY As Single
                Dim lpWidthX As Single

                ' Half the line weight in pixels, at least 1, is added on every side so the frame
                ' stroke lies outside the text area; a weight of 4 with a factor of 1.5 gives 3,
                ' and Inflate moves each edge out by 3, making the box 6 wider and 6 taller.
                lpWidthX = LineWeight * cPublicVar.CPointToPixelX / 2
                lpWidthY = LineWeight * cPublicVar.CPointToPixelY / 2

                If lpWidthX < 1 Then lpWidthX = 1
                If lpWidthY < 1 Then lpWidthY = 1

                v.Inflate(lpWidthX, lpWidthY)

                ' A value of -1 from retColor means no background, so nothing is filled; otherwise
                ' the brush may carry the alpha-blend flag and percent.
                If BackColorIndex <> -1 Then
                    SolidBrush1 = GetAlphaBlendSolidBrush(.FlagAlphaBlend, BackColorIndex, .AlphaBlendPercent)
                    g.FillRectangle(SolidBrush1, v)
                    SolidBrush1.Dispose()
                End If

                ' A null pen style means no frame. The Rectangle constructor takes integers, so
                ' the Single edges are rounded to whole units here.
                If PenStyle <> cPenStyle.mm_PS_NULL Then
                    g.DrawRectangle(Pen1, New Rectangle(v.Left, v.Top, v.Width, v.Height))
                End If
            ElseIf cObjType = EnumObjectSelect.mm_Rect Then

                ' Unrotated rectangles use PX1/PY1 as the near corner; rotated ones take the text
                ' rectangle from GetRotatedRectTextBoxRect in unscaled units, then scale and
                ' offset all four edges, replacing the X2/Y2 passed in.
                If .rotation = 0 Then

                    X1 = Xorg + ((.PX1) * tmpPageScaleX)
                    Y1 = Yorg + ((.PY1) * tmpPageScaleY)

                    W = New Drawing.RectangleF(X1, Y1, X2 - X1, Y2 - Y1)

                Else
                    '回転の場合はGDI＋を使う

                    W = GetRotatedRectTextBoxRect(mObj)

                    X1 = Xorg + (W.Left * tmpPageScaleX)
                    Y1 = Yorg + (W.Top * tmpPageScaleY)
                    X2 = Xorg + (W.Right * tmpPageScaleX)
                    Y2 = Yorg + (W.Bottom * tmpPageScaleY)

                    W = New Drawing.RectangleF(X1, Y1, X2 - X1, Y2 - Y1)
                End If
            ElseIf cObjType = EnumObjectSelect.mm_Ellipse Then


                ' Unrotated ellipses start at PL/pt; a rotated ellipse takes only its left and top
                ' from GetRotatedEllipseTextBoxRect, while right and bottom stay the passed X2/Y2.
                If .rotation = 0 Then

                    X1 = Xorg + ((.PL) * tmpPageScaleX)
                    Y1 = Yorg + ((.pt) * tmpPageScaleY)

                    W = New Drawing.RectangleF(X1, Y1, X2 - X1, Y2 - Y1)

                Else
                    '回転の場合はGDI＋を使う

                    Dim E As RectangleF = GetRotatedEllipseTextBoxRect(mObj)

                    X1 = Xorg + (E.Left * tmpPageScaleX)
                    Y1 = Yorg + (E.Top * tmpPageScaleY)

                    W = New Drawing.RectangleF(X1, Y1, X2 - X1, Y2 - Y1)

                End If
            ElseIf cObjType = EnumObjectSelect.mm_Brackets Then
                X1 = Xorg + ((.PX1) * tmpPageScaleX)
                Y1 = Yorg + ((.PY1) * tmpPageScaleY)

                ' GetR gives a margin cut from top and bottom so the text stays inside the
                ' bracket's ends; Y1 = 100, Y2 = 200 and M = 10 leave a text band from 110 to 190.
                M = GetR(X1, Y1, X2, Y2)
                Y1 = Y1 + M
                Y2 = Y2 - M
                W = New Drawing.RectangleF(X1, Y1, X2 - X1, Y2 - Y1)
            ElseIf cObjType = EnumObjectSelect.mm_CurlyBrace Then
                X1 = Xorg + ((.PX1) * tmpPageScaleX)
                Y1 = Yorg + ((.PY1) * tmpPageScaleY)

                ' For the curly brace the same kind of margin is cut from all four sides, so X1 =
                ' 50, X2 = 150 and M = 10 give a text width of 80.
                M = GetR(X1, Y1, X2, Y2)
                X1 = X1 + M
                Y1 = Y1 + M

                X2 = X2 - M
                Y2 = Y2 - M
                W = New Drawing.RectangleF(X1, Y1, X2 - X1, Y2 - Y1)
            ElseIf cObjType = EnumObjectSelect.mm_LeftBracket Then
                X1 = Xorg + ((.PX1) * tmpPageScaleX)
                Y1 = Yorg + ((.PY1) * tmpPageScaleY)

                ' The left bracket's margin comes from its top and bottom alone and, as with
                ' brackets, trims only top and bottom.
                M = GetLeftR(Y1, Y2)
                Y1 = Y1 + M
                Y2 = Y2 - M
                W = New Drawing.RectangleF(X1, Y1, X2 - X1, Y2 - Y1)
            End If

            ' V1 starts as a copy of W; the rotated orientations below replace it with a rectangle
            ' in the rotated coordinate system.
            V1 = New Drawing.RectangleF(W.Left, W.Top, W.Width, W.Height)

            If .RectFontBold Then FontStyle = FontStyle Or Drawing.FontStyle.Bold
            If .RectULine Then FontStyle = FontStyle Or Drawing.FontStyle.Underline

        End With

        ' The font size is scaled by the horizontal page scale only and held to at least 2, so
        ' size 10 at scale 0.15 gives 1.5, which is raised to 2.
        BT = cFontSize * tmpPageScaleX
        If BT < 2 Then BT = 2

        SolidBrush1 = New Drawing.SolidBrush(TextColor)

        ' An alignment value outside these cases leaves the StringFormat at its default, Near.
        Select Case mObj.RectAlignH
            Case mObjectCommon.nAlignH.mm_hLeft : SF.Alignment = Drawing.StringAlignment.Near
            Case mObjectCommon.nAlignH.mm_hRight : SF.Alignment = Drawing.StringAlignment.Far
            Case mObjectCommon.nAlignH.mm_Center : SF.Alignment = Drawing.StringAlignment.Center
        End Select

        Select Case mObj.RectAlignV
            Case mObjectCommon.nAlignV.mm_vUp : SF.LineAlignment = Drawing.StringAlignment.Near
            Case mObjectCommon.nAlignV.mm_vDown : SF.LineAlignment = Drawing.StringAlignment.Far
            Case mObjectCommon.nAlignV.mm_vCenter : SF.LineAlignment = Drawing.StringAlignment.Center
        End Select


        ' Outlined text is used only for a horizontal text box whose PicInfo and FlagBordered are
        ' both set; every other object goes to the DrawString path.
        FlagBordered = False
        If cObjType = EnumObjectSelect.mm_YokoTextBox Then
            If mObj.PicInfo And mObj.FlagBordered Then
                FlagBordered = True
            End If
        End If

        If FlagBordered Then
            ' The current smoothing mode is saved so anti-aliasing can be switched on for the
            ' outline and put back afterwards.
            Dim Quality As System.Drawing.Drawing2D.SmoothingMode
            Quality = g.SmoothingMode
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

            BorderLineWeight = mObj.BorderWeight
            PenColor2 = cAlbum2.ToColor(retColor(mObj.RectFontBorderColorIndex))
            ' The brush and frame pen are replaced: glyph interiors are filled with the text
            ' colour and their edges stroked with the border colour at BorderWeight.
            If SolidBrush1 IsNot Nothing Then SolidBrush1.Dispose()
            SolidBrush1 = New Drawing.SolidBrush(TextColor)
            If Pen1 IsNot Nothing Then Pen1.Dispose()
            Pen1 = New Drawing.Pen(PenColor2, BorderLineWeight)

            Dim GPath As New System.Drawing.Drawing2D.GraphicsPath()
            Dim fFamily As System.Drawing.FontFamily = Nothing

            Select Case mInfoObject
                Case mYokoTextBoxObject.EnumOrientation.mm_Horizontal
                    fFamily = New System.Drawing.FontFamily(cFont)
                    ' AddString treats BT as the em height in the Graphics' world units, not as a
                    ' point size.
                    GPath.AddString(MS, fFamily, FontStyle, BT, W, SF)
                    g.FillPath(SolidBrush1, GPath)
                    g.DrawPath(Pen1, GPath)
                Case mYokoTextBoxObject.EnumOrientation.mm_Upward
                    fFamily = New System.Drawing.FontFamily(cFont)
                    Angle = 270
                    ' Moving the origin to the box's bottom-left and rotating 270 degrees makes
                    ' the x axis point up, so width and height swap; for W = (10, 20, 100, 40) the
                    ' origin is (10, 60) and V1 is 40 long along the upward run and 100 deep
                    ' toward the right.
                    g.TranslateTransform(W.Left, W.Bottom)
                    g.RotateTransform(Angle)
                    V1 = New Drawing.RectangleF(0, 0, W.Height, W.Width)
                    GPath.AddString(MS, fFamily, FontStyle, BT, V1, SF)
                    g.FillPath(SolidBrush1, GPath)
                    g.DrawPath(Pen1, GPath)

                    ' ResetTransform returns g to the identity transform so later drawing is not
                    ' rotated.
                    g.ResetTransform()
                Case mYokoTextBoxObject.EnumOrientation.mm_Downward
                    fFamily = New System.Drawing.FontFamily(cFont)
                    Angle = 90
                    ' Here the origin is the box's top-right, and a 90 degree turn makes x run
                    ' downward while lines stack toward the left, again with width and height
                    ' swapped.
                    g.TranslateTransform(W.Right, W.Top)
                    g.RotateTransform(Angle)
                    V1 = New Drawing.RectangleF(0, 0, W.Height, W.Width)
                    GPath.AddString(MS, fFamily, FontStyle, BT, V1, SF)
                    g.FillPath(SolidBrush1, GPath)
                    g.DrawPath(Pen1, GPath)

                    g.ResetTransform()
                Case mYokoTextBoxObject.EnumOrientation.mm_Vertical
                    ' The @ prefix selects the font's vertical-writing face, and the two flags lay
                    ' the text out in vertical columns that advance from right to left.
                    SF.FormatFlags = Drawing.StringFormatFlags.DirectionRightToLeft Or Drawing.StringFormatFlags.DirectionVertical
                    fFamily = New System.Drawing.FontFamily("@" & cFont)
                    GPath.AddString(MS, fFamily, FontStyle, BT, W, SF)
                    g.FillPath(SolidBrush1, GPath)
                    g.DrawPath(Pen1, GPath)
            End Select

            ' Only the path and family are released here; the brush and pen are disposed at the
            ' end together with the objects from the other path.
            g.SmoothingMode = Quality
            If fFamily IsNot Nothing Then fFamily.Dispose()
            If GPath IsNot Nothing Then GPath.Dispose()
        Else
            ' Without an outline, text is drawn only when the alpha-blend target is the album; for
            ' any other target this method draws no text.
            If cVB_ReportObject.m_AlphaBlendObjectTarget = cVB_ReportObject.EnumAlphaBlendObjectTarget.MM_Album Then
                Select Case mInfoObject
                    Case mYokoTextBoxObject.EnumOrientation.mm_Horizontal
                        Font1 = New Drawing.Font(cFont, BT, FontStyle)
                        g.DrawString(MS, Font1, SolidBrush1, W, SF)
                    Case mYokoTextBoxObject.EnumOrientation.mm_Upward
                        Font1 = New Drawing.Font(cFont, BT, FontStyle)
                        Angle = 270
                        g.TranslateTransform(W.Left, W.Bottom)
                        g.RotateTransform(Angle)
                        V1 = New Drawing.RectangleF(0, 0, W.Height, W.Width)
                        g.DrawString(MS, Font1, SolidBrush1, V1, SF)
                        g.ResetTransform()
                    Case mYokoTextBoxObject.EnumOrientation.mm_Downward
                        Font1 = New Drawing.Font(cFont, BT, FontStyle)
                        Angle = 90
                        g.TranslateTransform(W.Right, W.Top)
                        g.RotateTransform(Angle)
                        V1 = New Drawing.RectangleF(0, 0, W.Height, W.Width)
                        g.DrawString(MS, Font1, SolidBrush1, V1, SF)
                        g.ResetTransform()
                    Case mYokoTextBoxObject.EnumOrientation.mm_Vertical
                        SF.FormatFlags = Drawing.StringFormatFlags.DirectionRightToLeft Or _
                                         Drawing.StringFormatFlags.DirectionVertical
                        Font1 = New Drawing.Font("@" & cFont, BT, FontStyle)
                        g.DrawString(MS, Font1, SolidBrush1, W, SF)
                End Select
            End If
        End If

        ' Font1 stays Nothing on the outline path, so it is checked before disposing.
        SF.Dispose()
        If Font1 IsNot Nothing Then Font1.Dispose()
        If SolidBrush1 IsNot Nothing Then SolidBrush1.Dispose()
        If Pen1 IsNot Nothing Then Pen1.Dispose()
    End Sub

End Module
