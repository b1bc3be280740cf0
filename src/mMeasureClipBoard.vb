' Renders selected drawing objects for one page Index onto a Graphics: arrows with optional
' dimension text, plain lines, banded poles and text boxes. Each object is shifted so that the
' corner of rectF lands MetaMargine in from the origin. DrawMetaMeasure walks the selection table,
' fetches each object from this Index's collection by its number as a string key, and passes it to
' a drawer for its kind. An arrow goes through DrawMetaArrow, which draws the shaft, then the
' dimension text (ArrowMetaDrawMeasure picks horizontal, vertical or rotated placement), then the
' heads (DrawMetaArrowHead and DrawBeginMetaArrowHead). Text drawers borrow g's HDC to measure
' text and release it before drawing; rotated output ends with ResetTransform, which leaves g with
' an identity transform.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports stdole
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices


Module mMeasureClipBoard
    ''' <summary>
    ''' Offset used by every drawer below: a point at (rectF.Left, rectF.Top) is drawn at (10, 10).
    ''' For example, PX1 = 110 with rectF.Left = 100 gives Xa = 110 - (100 - 10) = 20.
    ''' </summary>
    Public Const MetaMargine As Single = 10
    ''' <summary>
    ''' Each column of SelectedObjectClass holds a pair: row 0 is the object kind and row 1 is its
    ''' number, which is also its key in the collection for this Index. Arrows and lines are drawn
    ''' only when FlagMeasured is True, poles and text boxes whenever they are found, and other
    ''' kinds are passed over. The result is always True, so it tells the caller nothing about what
    ''' was drawn.
    ''' </summary>
    Public Function DrawMetaMeasure(ByVal Index As Integer, ByVal g As Graphics, ByVal rectF As RectangleF) As Boolean
        Dim ctr As Integer
        Dim objClass As Object
        Dim tmpObjectSelect As mObjectCommon.EnumObjectSelect
        Dim tmpNumber As Integer

        ' GetUbound on dimension 1 gives the last column, so the pairs are visited once each in
        ' selection order, and later entries paint over earlier ones.
        For ctr = 0 To cDrawPicture.GetUbound(SelectedObjectClass, 1)
            tmpObjectSelect = SelectedObjectClass(0, ctr)
            tmpNumber = SelectedObjectClass(1, ctr)

            Select Case tmpObjectSelect
                Case EnumObjectSelect.mm_Arrow
                    objClass = colArrow(Index).Item(tmpNumber.ToString)
                    ' The empty branches skip an object that is Nothing or that has FlagMeasured
                    ' False.
                    If objClass Is Nothing Then
                    ElseIf objClass.FlagMeasured = False Then
                    Else
                        DrawMetaArrow(g, objClass, rectF, Index, tmpNumber)
                        objClass = Nothing
                    End If
                Case EnumObjectSelect.mm_Line
                    objClass = colLine(Index).Item(tmpNumber.ToString)
                    '↓0107
                    If objClass Is Nothing Then
                    ElseIf objClass.FlagMeasured = False Then
                    Else
                        DrawMetaLineEx(g, objClass, rectF, Index)
                        objClass = Nothing
                    End If
                Case EnumObjectSelect.mm_Pole
                    objClass = colPole(Index).Item(tmpNumber.ToString)
                    If objClass Is Nothing Then
                    Else
                        DrawMetaPole(g, objClass, rectF)
                        objClass = Nothing
                    End If
                Case EnumObjectSelect.mm_YokoTextBox
                    objClass = colYokoTextBox(Index).Item(tmpNumber.ToString)
                    If objClass Is Nothing Then
                    Else
                        DrawMetaYokoText(g, objClass, rectF)
                        objClass = Nothing
                    End If
            End Select
        Next

        DrawMetaMeasure = True
    End Function

#Region "矢印の表示"
    ''' <summary>
    ''' Draws the shaft in the shifted frame, then the dimension text when FlagMeasured is set, then
    ''' the heads. Because the text comes before the heads, the heads paint over any text background
    ''' that reaches the ends of the shaft.
    ''' </summary>
    Public Sub DrawMetaArrow(ByVal g As Graphics, ByVal cObject As cLine, ByVal rectF As RectangleF, ByVal Index As Integer, ByVal ArrowObjNum As Integer)

        Dim Xa As Single
        Dim Ya As Single
        Dim Xe As Single
        Dim Ye As Single

        Dim emLineWeight As Single
        Dim emLineColor As Integer
        Dim emPenStyle As mObjectCommon.cPenStyle
        Dim tmpArrowHead As mArrowObject.ArrowHead

        With cObject
            Xa = .PX1 - (rectF.Left - MetaMargine)
            Ya = .PY1 - (rectF.Top - MetaMargine)
            Xe = .PX2 - (rectF.Left - MetaMargine)
            Ye = .PY2 - (rectF.Top - MetaMargine)

            emLineWeight = mObjectDraw.retLineWeight(.LineWeightIndex)
            emLineColor = mObjectDraw.retColor(.LineColorIndex)
            emPenStyle = .PenStyle

            tmpArrowHead.tmBeginArrowHeadStyle = .BeginArrowHeadStyle
            tmpArrowHead.tmBeginArrowHeadSize = .BeginArrowHeadSize
            tmpArrowHead.tmEndArrowHeadStyle = .EndArrowHeadStyle
            tmpArrowHead.tmEndArrowHeadSize = .EndArrowHeadSize
        End With
        Dim cp As Pen
        cp = New Pen(cAlbum2.ToColor(emLineColor), emLineWeight)
        ' Pen styles not listed here keep the Pen's default solid dash style.
        Select Case emPenStyle
            Case cPenStyle.mm_PS_SOLID
                cp.DashStyle = Drawing2D.DashStyle.Solid
            Case cPenStyle.mm_PS_DOT
                cp.DashStyle = Drawing2D.DashStyle.Dot
            Case cPenStyle.mm_PS_DASH
                cp.DashStyle = Drawing2D.DashStyle.Dash
            Case cPenStyle.mm_PS_DASHDOT
                cp.DashStyle = Drawing2D.DashStyle.DashDot
        End Select
        g.DrawLine(cp, Xa, Ya, Xe, Ye)
        cp.Dispose()

        If cObject.FlagMeasured Then
            ArrowMetaDrawMeasure(Index, g, Xa, Ya, Xe, Ye, ArrowObjNum, cObject.MeasureObjNum)
        End If
        ' With a null pen style only the heads are skipped; the shaft and the measure text have
        ' already been drawn at this point.
        If emPenStyle = cPenStyle.mm_PS_NULL Then
            Exit Sub
        End If

        DrawMetaArrowHead(g, tmpArrowHead, emLineWeight, emLineColor, emPenStyle, Xa, Ya, Xe, Ye)
    End Sub

    ''' <summary>
    ''' Uses the same frame shift and pen set-up as DrawMetaArrow but draws only the segment, with
    ''' no heads and no measure text.
    ''' </summary>
    Public Sub DrawMetaLineEx(ByVal g As Graphics, ByVal cObject As cLine, ByVal rectF As RectangleF, ByVal Index As Integer)

        Dim Xa As Single
        Dim Ya As Single
        Dim Xe As Single
        Dim Ye As Single

        Dim emLineWeight As Single
        Dim emLineColor As Integer
        Dim emPenStyle As mObjectCommon.cPenStyle

        With cObject
            Xa = .PX1 - (rectF.Left - MetaMargine)
            Ya = .PY1 - (rectF.Top - MetaMargine)
            Xe = .PX2 - (rectF.Left - MetaMargine)
            Ye = .PY2 - (rectF.Top - MetaMargine)

            emLineWeight = mObjectDraw.retLineWeight(.LineWeightIndex)
            emLineColor = mObjectDraw.retColor(.LineColorIndex)
            emPenStyle = .PenStyle
        End With

        Dim cp As Pen
        cp = New Pen(cAlbum2.ToColor(emLineColor), emLineWeight)
        Select Case emPenStyle
            Case cPenStyle.mm_PS_SOLID
                cp.DashStyle = Drawing2D.DashStyle.Solid
            Case cPenStyle.mm_PS_DOT
                cp.DashStyle = Drawing2D.DashStyle.Dot
            Case cPenStyle.mm_PS_DASH
                cp.DashStyle = Drawing2D.DashStyle.Dash
            Case cPenStyle.mm_PS_DASHDOT
                cp.DashStyle = Drawing2D.DashStyle.DashDot
        End Select
        g.DrawLine(cp, Xa, Ya, Xe, Ye)
        cp.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the end head at (X2, Y2) and, through DrawBeginMetaArrowHead, the start head at (X1,
    ''' Y1). The start head is drawn only inside the four recognised end-style branches, so an end
    ''' style outside them draws neither head. Zoom is fixed at 1, so head size depends only on the
    ''' stored size and the line weight.
    ''' </summary>
    Public Sub DrawMetaArrowHead(ByVal g As Graphics, ByVal tmpArrowHead As mArrowObject.ArrowHead, ByVal emLineWeight As Single, ByVal emLineColor As Single, ByVal emPenStyle As mObjectCommon.cPenStyle, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)


        Dim LL As Single
        Dim P(2) As Point
        Dim Xe1 As Single, Xe2 As Single, Ye1 As Single, Ye2 As Single
        Dim Cp As Pen
        Dim Cb As SolidBrush
        Dim Zoom As Single
        Dim d As Single

        Cp = New Pen(cAlbum2.ToColor(emLineColor), emLineWeight)
        Cb = New SolidBrush(cAlbum2.ToColor(emLineColor))
        Zoom = 1

        If tmpArrowHead.tmEndArrowHeadStyle = EnumArrowHeadStyle.mm_None Then
            DrawBeginMetaArrowHead(g, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle)
        ElseIf tmpArrowHead.tmEndArrowHeadStyle = EnumArrowHeadStyle.mm_OpenLine Then
            DrawBeginMetaArrowHead(g, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle)
            ' GetEndArrowHead returns an offset from the end point rather than a point. The False
            ' and True calls give the two wings, and adding X2 and Y2 below turns them into
            ' absolute wing tips.
            GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, Xe1, Ye1, Zoom, False)
            GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, Xe2, Ye2, Zoom, True)
            Xe1 = X2 + Xe1
            Ye1 = Y2 + Ye1
            Xe2 = X2 + Xe2
            Ye2 = Y2 + Ye2
            g.DrawLine(Cp, X2, Y2, Xe1, Ye1)
            g.DrawLine(Cp, X2, Y2, Xe2, Ye2)
        ElseIf tmpArrowHead.tmEndArrowHeadStyle = EnumArrowHeadStyle.mm_Triangle Then
            DrawBeginMetaArrowHead(g, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle)
            GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, Xe1, Ye1, Zoom, False)
            GetEndArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, Xe2, Ye2, Zoom, True)
            Xe1 = X2 + Xe1
            Ye1 = Y2 + Ye1
            Xe2 = X2 + Xe2
            Ye2 = Y2 + Ye2

            LL = CSng(Sqrt((Xe1 - X2) * (Xe1 - X2) + (Ye1 - Y2) * (Ye1 - Y2)))
            LL = CSng(LL * Cos(cPublicVar.pai / 6))

            d = CSng(Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1)))
            Dim classX, classY As Single
            If d <> 0 Then
                classX = X1 + (X2 - X1) * (d - LL) / d
                classY = Y1 + (Y2 - Y1) * (d - LL) / d
            Else
                classX = X1
                classY = Y1
            End If

            Dim tPoint(2) As PointF

            tPoint(0).X = X2
            tPoint(0).Y = Y2
            tPoint(1).X = Xe1
            tPoint(1).Y = Ye1
            tPoint(2).X = Xe2
            tPoint(2).Y = Ye2
            ' Fills the triangle between the tip and the two wing tips; the shaft under it is
            ' already drawn.
            g.FillPolygon(Cb, tPoint)
        ElseIf tmpArrowHead.tmEndArrowHeadStyle = EnumArrowHeadStyle.mm_Circle Then
            DrawBeginMetaArrowHead(g, tmpArrowHead, X1, Y1, X2, Y2, emLineColor, emLineWeight, emPenStyle)
            ' The head length serves as the circle's diameter: a length of 12 gives LL = 6 and a
            ' 12 by 12 circle centred on the end point.
            LL = GetEndArrowHeadLength(tmpArrowHead, emLineWeight, Zoom) / 2
            g.FillEllipse(Cb, New RectangleF(X2 - LL, Y2 - LL, 2 * LL, 2 * LL))

        End If
        Cp.Dispose()
        Cb.Dispose()

    End Sub

    ''' <summary>
    ''' Mirrors the end-head code for the start point; mm_None and any other unlisted style draw
    ''' nothing. The dashed pen is used only for the open-line wings, while triangles and circles
    ''' are filled solid with Cb.
    ''' </summary>
    Public Sub DrawBeginMetaArrowHead(ByVal g As Graphics, ByVal tmpArrowHead As mArrowObject.ArrowHead, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal emLineColor As Integer, ByVal emLineWeight As Single, ByVal emPenStyle As mObjectCommon.cPenStyle)

        Dim Xs1 As Single, Xs2 As Single, Ys1 As Single, Ys2 As Single
        Dim D As Single
        Dim Cb As SolidBrush
        Dim Zoom As Single
        Dim cp As Pen

        Zoom = 1

        cp = New Pen(cAlbum2.ToColor(emLineColor), emLineWeight)
        Select Case emPenStyle
            Case cPenStyle.mm_PS_SOLID
                cp.DashStyle = Drawing2D.DashStyle.Solid
            Case cPenStyle.mm_PS_DOT
                cp.DashStyle = Drawing2D.DashStyle.Dot
            Case cPenStyle.mm_PS_DASH
                cp.DashStyle = Drawing2D.DashStyle.Dash
            Case cPenStyle.mm_PS_DASHDOT
                cp.DashStyle = Drawing2D.DashStyle.DashDot
        End Select

        Cb = New SolidBrush(cAlbum2.ToColor(emLineColor))

        If tmpArrowHead.tmBeginArrowHeadStyle = EnumArrowHeadStyle.mm_OpenLine Then
            ' The offsets are relative to (X1, Y1), so they are added to the start point, not the
            ' end.
            GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, Xs1, Ys1, Zoom, False)
            GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, Xs2, Ys2, Zoom, True)
            Xs1 = X1 + Xs1
            Ys1 = Y1 + Ys1
            Xs2 = X1 + Xs2
            Ys2 = Y1 + Ys2
            g.DrawLine(cp, X1, Y1, Xs1, Ys1)
            g.DrawLine(cp, X1, Y1, Xs2, Ys2)
        ElseIf tmpArrowHead.tmBeginArrowHeadStyle = EnumArrowHeadStyle.mm_Triangle Then
            GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, Xs1, Ys1, Zoom, False)
            GetBeginArrowHead(tmpArrowHead, X1, Y1, X2, Y2, emLineWeight, Xs2, Ys2, Zoom, True)
            Xs1 = X1 + Xs1
            Ys1 = Y1 + Ys1
            Xs2 = X1 + Xs2
            Ys2 = Y1 + Ys2
            Dim tPoint(2) As PointF
            tPoint(0).X = X1
            tPoint(0).Y = Y1
            tPoint(1).X = Xs1
            tPoint(1).Y = Ys1
            tPoint(2).X = Xs2
            tPoint(2).Y = Ys2
            g.FillPolygon(Cb, tPoint)
        ElseIf tmpArrowHead.tmBeginArrowHeadStyle = EnumArrowHeadStyle.mm_Circle Then
            D = GetBeginArrowHeadLength(tmpArrowHead, emLineWeight, 1) / 2
            g.FillEllipse(Cb, New RectangleF(X1 - D, Y1 - D, 2 * D, 2 * D))
        End If
        cp.Dispose()
        Cb.Dispose()

    End Sub

    ''' <summary>
    ''' Fetches the measure object by MeasureObjNum and the arrow again by ArrowObjNum from this
    ''' Index's collections. It returns without drawing when either is missing, when FlagDrawMeasure
    ''' is False, or when GetMeasureInfo yields an empty string. X1 to Y2 arrive already shifted, so
    ''' the text is placed beside the shaft as drawn.
    ''' </summary>
    Private Sub ArrowMetaDrawMeasure(ByVal Index As Integer, ByVal g As Graphics, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal ArrowObjNum As Integer, ByVal MeasureObjNum As Integer)

        Dim tmpMeasureObject As cMeasure
        Dim tmpArrowObject As cLine

        tmpMeasureObject = colMeasure(Index).Item(MeasureObjNum.ToString)
        tmpArrowObject = colArrow(Index).Item(ArrowObjNum.ToString)

        If tmpMeasureObject Is Nothing Then
            Exit Sub
        End If

        If tmpArrowObject Is Nothing Then
            Exit Sub
        End If

        If tmpMeasureObject.FlagDrawMeasure = False Then
            Exit Sub
        End If

        Dim tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo

        tmpMeasureInfo = mArrowDrawMeasure.GetMeasureInfo(tmpMeasureObject, ArrowObjNum)
        If tmpMeasureInfo.strMeasure = String.Empty Then
            Exit Sub
        End If

        DrawMetaMeasureType(g, X1, Y1, X2, Y2, tmpMeasureInfo, tmpMeasureObject, tmpArrowObject)
    End Sub


    ''' <summary>寸法線の向きにより分岐し、相当する印字局面に移動する
    ''' <para>矢印が水平の時その向きは水平、垂直、斜めの３種類が取りうる。
    ''' 水平の時は水平の寸法を、垂直の時は垂直の寸法を、斜めの時は斜めの寸法を描画する。</para>
    ''' </summary>
    ''' <param name="g"></param>
    ''' <param name="X1"></param>
    ''' <param name="Y1"></param>
    ''' <param name="X2"></param>
    ''' <param name="Y2"></param>
    ''' <param name="tmpMeasureInfo"></param>
    ''' <param name="MeasureObject"></param>
    ''' <param name="ArrowObject"></param>
    ''' <remarks>水平、垂直、斜め（回転）の３つの方向により
    ''' 矢印の種類が４種類、それぞれの寸法があり、最終的に３＊４＝12種類の矢印が必要だと思われる</remarks>
    Private Sub DrawMetaMeasureType(ByVal g As Graphics, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo, ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine)

        ' Any other Type draws no text.
        Select Case MeasureObject.Type
            Case EnumMeasureType.MM_Horz
                DrawMetaHorz(g, X1, Y1, X2, Y2, tmpMeasureInfo, MeasureObject, ArrowObject)
            Case EnumMeasureType.MM_Vert
                DrawMetaVert(g, X1, Y1, X2, Y2, tmpMeasureInfo, MeasureObject, ArrowObject)
            Case EnumMeasureType.MM_Diagonal
                DrawMetaDiagonal(g, X1, Y1, X2, Y2, tmpMeasureInfo, MeasureObject, ArrowObject)
        End Select

    End Sub

    ''' <summary>
    ''' Font name, size, colour, weight and background come from the arrow object. The measure
    ''' object only shapes the layout, through GetMeasureRectangleF and GetMeasureBT. The values 700
    ''' and 400 are the bold and normal weights handed to the text measurer; later only 700 is
    ''' turned back into FontStyle.Bold.
    ''' </summary>
    Private Sub DrawMetaHorz(ByVal g As Graphics, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo, ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine)
        Dim startX As Single
        Dim startY As Single
        Dim txt As String
        Dim strFontName As String
        Dim strSize As Integer
        Dim strColor As Integer
        Dim strStyle As Integer
        Dim backColor As Integer
        ''' <remarks>文字列の幅、高さを格納する</remarks>
        Dim msgSize As SizeF

        With ArrowObject
            txt = tmpMeasureInfo.strMeasure
            strFontName = GetFontNameArray(.RectFontName)
            strSize = .RectFontSize
            strColor = mObjectDraw.retColor(.RectFontColorIndex)
            backColor = mObjectDraw.retColor(.BackColorIndex)


            If .RectFontBold = True Then
                strStyle = 700
            Else
                strStyle = 400
            End If
        End With

        Dim hDC As Integer
        ' The HDC is held only while measuring and is released before any GDI+ drawing on g,
        ' because Graphics calls fail while its HDC is out.
        hDC = g.GetHdc
        Dim RenderUnit As Single
        ' The point size is scaled by CPointToPixelY for the measurer. The Font built later takes
        ' strSize in points, so the measured box and the drawn text describe the same size.
        RenderUnit = strSize * cPublicVar.CPointToPixelY

        msgSize = GetMeasureTextSize(hDC, txt, strFontName, RenderUnit, strStyle, mArrowDrawMeasure.EnumTargetText.MM_Album)
        g.ReleaseHdc(hDC)

        ' Centres the text along the shaft: X1 = 20, X2 = 220 and a width of 60 give startX = 20 +
        ' (200 - 60) / 2 = 90. With the ends swapped, 220 + (-200 - 60) / 2 = 90 as well.
        startX = X1 + ((X2 - X1) - msgSize.Width) / 2
        ' startY is not a coordinate. It holds the offset GetMeasureBT gives for the background
        ' colour, which is passed to GetMeasureRectangleF along with Y1.
        startY = GetMeasureBT(MeasureObject.BackColorIndex)
        Dim r As RectangleF
        r = GetMeasureRectangleF(startX, Y1, MeasureObject, tmpMeasureInfo, msgSize, startY)
        ' Widens the box by 2 on each side, so the background reaches a little past the text.
        r.Inflate(2.0F, 0.0F)
        ' A backColor of -1 skips the fill, so the text is drawn over whatever lies beneath it.
        If backColor <> -1 Then
            Dim sb As SolidBrush = New SolidBrush(cAlbum2.ToColor(backColor))
            g.FillRectangle(sb, r)
            sb.Dispose()
        End If

        Dim fs As FontStyle = System.Drawing.FontStyle.Regular
        If strStyle = 700 Then fs = fs Or System.Drawing.FontStyle.Bold
        Dim f As Font = New Font(strFontName, strSize, fs)
        Dim sf As StringFormat
        sf = New StringFormat
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        Dim cb As SolidBrush
        cb = New SolidBrush(cAlbum2.ToColor(strColor))

        ' Moves only the text layout box down 1; the background was filled at the unmoved
        ' position.
        r.Y = r.Y + 1
        g.DrawString(txt, f, cb, r, sf)
        f.Dispose()
        cb.Dispose()

    End Sub
    ''' <summary>
    ''' Vertical counterpart of DrawMetaHorz. The text is drawn rotated, so its measured width runs
    ''' along the shaft and is used to centre it in Y.
    ''' </summary>
    Private Sub DrawMetaVert(ByVal g As Graphics, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo, ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine)

        Dim startY As Single
        Dim txt As String
        Dim strName As String
        Dim strSize As Integer
        Dim strColor As Integer
        Dim strStyle As Integer
        Dim strAngle As Integer = 270
        Dim backColor As Integer

        With ArrowObject
            txt = tmpMeasureInfo.strMeasure
            strName = GetFontNameArray(.RectFontName)
            strSize = .RectFontSize
            strColor = mObjectDraw.retColor(.RectFontColorIndex)
            backColor = mObjectDraw.retColor(.BackColorIndex)

            If .RectFontBold = True Then
                strStyle = 700
            Else
                strStyle = 400
            End If
        End With

        Dim hDC As Integer
        hDC = g.GetHdc
        Dim RenderUnit As Single
        RenderUnit = strSize * cPublicVar.CPointToPixelY
        Dim msgsize As SizeF
        msgsize = GetMeasureTextSize(hDC, txt, strName, RenderUnit, strStyle, mArrowDrawMeasure.EnumTargetText.MM_Album)
        g.ReleaseHdc(hDC)

        ' Example: Y1 = 50, Y2 = 250 and a width of 60 give startY = 50 + (200 - 60) / 2 = 120.
        startY = Y1 + ((Y2 - Y1) - msgsize.Width) / 2
        Dim tmpAdjustY As Single
        tmpAdjustY = GetMeasureBT(MeasureObject.BackColorIndex)
        Dim r As RectangleF
        r = GetMeasureRectangleF(X1, startY, MeasureObject, tmpMeasureInfo, msgsize, tmpAdjustY)
        ' The extra 2 is added along Y, which is the text direction here.
        r.Inflate(0.0F, 2.0F)
        If backColor <> -1 Then
            Dim sb As SolidBrush
            sb = New SolidBrush(cAlbum2.ToColor(backColor))
            g.FillRectangle(sb, r)
            sb.Dispose()
        End If

        Dim fs As FontStyle = System.Drawing.FontStyle.Regular
        If strStyle = 700 Then fs = fs Or System.Drawing.FontStyle.Bold
        Dim f As Font = New Font(strName, strSize, fs)
        Dim cb As SolidBrush
        cb = New SolidBrush(cAlbum2.ToColor(strColor))

        r.X = r.X + 1
        ' Moves the origin to r's bottom-left and turns the axes 270 degrees, so local x runs up
        ' the screen and local y runs right. The box (0, 0, Height, Width) in that frame then
        ' covers exactly r, and the text reads bottom to top.
        g.TranslateTransform(r.Left, r.Bottom)
        g.RotateTransform(strAngle)
        Dim sf As StringFormat
        sf = New StringFormat
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        Dim r2 As RectangleF
        r2 = New RectangleF(0, 0, r.Height, r.Width)
        g.DrawString(txt, f, cb, r2, sf)
        ' ResetTransform restores the identity matrix, not the transform g had on entry, so any
        ' transform the caller set is gone after this call.
        g.ResetTransform()
        f.Dispose()
        cb.Dispose()

    End Sub
    ''' <summary>
    ''' Lays the text out as if the arrow ran horizontally from (X1, Y1) with its true length, then
    ''' turns that layout about (X1, Y1) by MeasureObject.Angle. The background becomes a rotated
    ''' four-corner polygon and the text is drawn under a rotated transform. X2 and Y2 matter only
    ''' through the length.
    ''' </summary>
    Private Sub DrawMetaDiagonal(ByVal g As Graphics, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo, ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine)


        Dim pp(3) As Point
        Dim dp As PointF
        Dim s As RectangleF
        Dim ss As RectangleF
        Dim ms As SizeF
        Dim tmpAngle As Single

        tmpAngle = MeasureObject.Angle
        Dim degAngle As Integer
        ' Angle is in radians; assigning the Double to an Integer rounds it to whole degrees, so
        ' 0.5236 becomes 30.
        degAngle = tmpAngle * 180 / (Math.PI)

        Dim txt As String
        Dim strName As String
        Dim strSize As Integer
        Dim strColor As Integer
        Dim strStyle As Integer
        Dim backColor As Integer

        With ArrowObject
            txt = tmpMeasureInfo.strMeasure
            strName = GetFontNameArray(.RectFontName)
            strSize = .RectFontSize
            strColor = mObjectDraw.retColor(.RectFontColorIndex)
            backColor = mObjectDraw.retColor(.BackColorIndex)

            If .RectFontBold = True Then
                strStyle = 700
            Else
                strStyle = 400
            End If
        End With


        Dim RenderUnit As Single
        RenderUnit = strSize * cPublicVar.CPointToPixelY
        Dim hDC As Integer
        hDC = g.GetHdc
        ms = GetMeasureTextSize(hDC, txt, strName, RenderUnit, strStyle, mArrowDrawMeasure.EnumTargetText.MM_Album)
        g.ReleaseHdc(hDC)

        Dim r As Single
        Dim ex, sx, sy As Single
        ' r is the shaft length, and sx marks where a horizontal shaft of that length would end.
        ' ex then centres the text on it: a length of 200 and a width of 60 give ex = X1 + 70.
        r = CSng(Sqrt((X1 - X2) * (X1 - X2) + (Y1 - Y2) * (Y1 - Y2)))
        sx = X1 + r
        sy = Y1
        ex = X1 + ((sx - X1) - ms.Width) / 2
        Dim tmpAdjustY As Single
        tmpAdjustY = GetMeasureBT(MeasureObject.BackColorIndex)

        ' s is the text box in the unrotated layout, before any turning.
        s = GetMeasureRectangleF(ex, Y1, MeasureObject, tmpMeasureInfo, ms, tmpAdjustY)

        ' RotateXY turns an offset from (X1, Y1) by the angle and returns it in sx and sy, which
        ' are reused here as outputs. The turned top-left of s, nudged 1 down, becomes the origin
        ' for the text.
        RotateXY(s.Left - X1, s.Top - Y1 + 1, tmpAngle, sx, sy)
        dp.X = X1 + sx
        dp.Y = Y1 + sy

        ' ss is a copy of s widened by 2 on each side; it gives the background polygon and, later,
        ' the size of the text box.
        ss = New RectangleF(s.Left, s.Top, s.Width, s.Height)
        ss.Inflate(2, 0)


        Dim px, py As Single
        ' The corners are turned in the order top-left, top-right, bottom-right, bottom-left, so
        ' the polygon does not cross itself. pp holds Points, so each turned corner is rounded to
        ' whole units.
        RotateXY(ss.Left - X1, ss.Top - Y1, tmpAngle, sx, sy)
        px = X1 + sx
        py = Y1 + sy
        pp(0).X = px
        pp(0).Y = py

        RotateXY(ss.Right - X1, ss.Top - Y1, tmpAngle, sx, sy)
        px = X1 + sx
        py = Y1 + sy
        pp(1).X = px
        pp(1).Y = py

        RotateXY(ss.Right - X1, ss.Bottom - Y1, tmpAngle, sx, sy)
        px = X1 + sx
        py = Y1 + sy
        pp(2).X = px
        pp(2).Y = py

        RotateXY(ss.Left - X1, ss.Bottom - Y1, tmpAngle, sx, sy)
        px = X1 + sx
        py = Y1 + sy
        pp(3).X = px
        pp(3).Y = py

        Dim sb As SolidBrush
        If backColor <> -1 Then


            sb = New SolidBrush(cAlbum2.ToColor(backColor))
            g.FillPolygon(sb, pp)
            sb.Dispose()
        End If

        Dim fs As FontStyle = System.Drawing.FontStyle.Regular
        If strStyle = 700 Then fs = fs Or System.Drawing.FontStyle.Bold
        Dim f As New Font(strName, strSize, fs)
        Dim cb As SolidBrush
        cb = New SolidBrush(cAlbum2.ToColor(strColor))
        ' Sets the text frame: origin at dp and axes turned by degAngle, so a box at (0, 0) with
        ' ss's size lies along the rotated layout.
        g.TranslateTransform(dp.X, dp.Y)
        g.RotateTransform(degAngle)
        Dim sf As StringFormat
        sf = New StringFormat
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        ss = New RectangleF(0, 0, ss.Width, ss.Height)
        g.DrawString(txt, f, cb, ss, sf)
        g.ResetTransform()
        f.Dispose()
        cb.Dispose()

    End Sub
#End Region

#Region "フキダシの表示"
    ''' <summary>
    ''' Draws a straight bar of width wire between (Xa, Ya) and (Xe, Ye), cut into bands that
    ''' alternate between two colours, then outlines it. Every corner is worked out in a frame
    ''' centred on the bar's midpoint, with x running along the bar from -AngleP/2 to AngleP/2 and y
    ''' across it from -wire/2 to wire/2. RotateXY then turns each corner into place.
    ''' </summary>
    Private Sub DrawMetaPole(ByVal g As Graphics, ByVal cObject As cPole, ByVal rectF As RectangleF)

        Dim Xc As Single
        Dim Yc As Single

        Dim emLineWeight As Single
        Dim emLineColor As Color
        Dim emPenStyle As mObjectCommon.cPenStyle
        Dim emColor1 As Color
        Dim emColor2 As Color
        Dim emDistance As Single
        Dim emInterval As Single
        Dim emExcludedDistance As Single
        Dim emCount As Integer


        Dim j As Integer

        '↓0117
        Dim p(3) As PointF
        Dim px(3) As PointF
        Dim bx, by As Single
        Dim wire As Single
        Dim Xa, Xe, Ya, Ye As Single
        Dim AngleP As Single
        Dim sb1, sb2 As SolidBrush
        '↑0117

        With cObject

            Xa = .PX1 - (rectF.Left - MetaMargine)
            Ya = .PY1 - (rectF.Top - MetaMargine)
            Xe = .PX2 - (rectF.Left - MetaMargine)
            Ye = .PY2 - (rectF.Top - MetaMargine)
            emLineWeight = mObjectDraw.retLineWeight(.LineWeightIndex)
            emLineColor = cAlbum2.ToColor(mObjectDraw.retColor(.LineColorIndex))

            emColor1 = cAlbum2.ToColor(mObjectDraw.retColor(.PoleBackColorIndex))
            emColor2 = cAlbum2.ToColor(mObjectDraw.retColor(.PoleForeColorIndex))
            emDistance = .Distance

            ' PoleWidth is scaled by CMillToPixelX and held to at least 2, so a thin bar stays
            ' visible.
            wire = .PoleWidth * cPublicVar.CMillToPixelX
            If wire < 2 Then wire = 2

            emInterval = .PoleInterval
            emExcludedDistance = .ExcludedDistance
            emPenStyle = .PenStyle

            ' When StartColorIndex is 0 the first band uses the fore colour and the next the back
            ' colour; any other value reverses this.
            If .StartColorIndex = 0 Then
                '↓090202
                sb1 = New SolidBrush(emColor2)
                sb2 = New SolidBrush(emColor1)
            Else
                '↓090202
                sb1 = New SolidBrush(emColor1)
                sb2 = New SolidBrush(emColor2)
            End If

        End With


        '↓0117
        Xc = (Xa + Xe) / 2
        Yc = (Ya + Ye) / 2

        ' AngleP holds the drawn length of the bar. Interval and excluded distance are in
        ' Distance's units and are scaled by AngleP / Distance: Distance 1000, AngleP 200 and an
        ' interval of 100 give bands 20 long.
        AngleP = CSng(Sqrt((Xa - Xe) * (Xa - Xe) + (Ya - Ye) * (Ya - Ye)))
        emInterval = emInterval * (AngleP / emDistance)
        emExcludedDistance = emExcludedDistance * (AngleP / emDistance)
        Dim angle As Double
        ' Atan of the slope keeps angle between -PI/2 and PI/2. A vertical bar is given PI/2
        ' directly, which avoids dividing by zero.
        If Xe <> Xa Then
            angle = Atan((Ye - Ya) / (Xe - Xa))
        Else
            angle = PI / 2
        End If
        Dim st As Single

        Dim curPoint As Single
        Dim tmpX1, tmpY1 As Single

        ' st slants the band edges: the corner at y = +wire/2 moves by -st along the bar and the
        ' corner at y = -wire/2 by +st. With wire 10 and angle PI/4, st = -5 * tan(PI/4) = -5.
        ' FlagEndRightAngle, or a bar steeper than PI/3, keeps st at 0, which leaves the edges
        ' square to the bar.
        If cObject.FlagEndRightAngle = True Then
            st = 0
        ElseIf angle >= -CSng(PI / 3) And angle <= CSng(PI / 3) Then
            st = CSng(-1 * wire / 2 * Tan(angle))
        Else
            st = 0
        End If
        '間隔において端数がある場合の調整
        If emExcludedDistance < emInterval Then
            ' curPoint is the length of the first band. For example, interval 20 with excluded 5
            ' gives 15, and excluded 50 gives Int(2.5 + 0.5) * 20 - 50 = 10.
            curPoint = emInterval - emExcludedDistance
        Else
            curPoint = CSng(Int(emExcludedDistance / emInterval + 0.5) * emInterval - emExcludedDistance)
        End If


        ' Counts the full bands after the first: AngleP 200, curPoint 10 and interval 20 give
        ' Floor(9.5) = 9, and the remainder forms the last band.
        emCount = CInt(Floor((AngleP - curPoint) / emInterval))

        ' The first band runs from the left end edge to the boundary at curPoint.
        tmpX1 = -AngleP / 2 - st
        tmpY1 = wire / 2

        RotateXY(tmpX1, tmpY1, angle, bx, by)
        px(0).X = bx + Xc
        px(0).Y = by + Yc

        tmpX1 = -AngleP / 2 + st
        tmpY1 = -wire / 2

        RotateXY(tmpX1, tmpY1, angle, bx, by)

        px(1).X = bx + Xc
        px(1).Y = by + Yc

        ' The left end corners are kept in p for the outline.
        p(0) = px(0)
        p(1) = px(1)

        tmpX1 = (-AngleP / 2 + curPoint) + st
        tmpY1 = -wire / 2
        RotateXY(tmpX1, tmpY1, angle, bx, by)
        px(2).X = bx + Xc
        px(2).Y = by + Yc
        tmpX1 = -AngleP / 2 + curPoint - st
        tmpY1 = wire / 2
        RotateXY(tmpX1, tmpY1, angle, bx, by)
        px(3).X = bx + Xc
        px(3).Y = by + Yc
        g.FillPolygon(sb1, px)

        ' The next band starts on this band's end edge. Copying px(3) to px(0) and px(2) to px(1)
        ' keeps the corner order, so every polygon winds the same way.
        px(0) = px(3)
        px(1) = px(2)
        '↓0117
        For j = 1 To emCount
            tmpX1 = (-AngleP / 2 + curPoint + j * emInterval) + st
            tmpY1 = -wire / 2
            RotateXY(tmpX1, tmpY1, angle, bx, by)
            px(2).X = bx + Xc
            px(2).Y = by + Yc
            tmpX1 = (-AngleP / 2 + curPoint + j * emInterval) - st
            tmpY1 = wire / 2
            RotateXY(tmpX1, tmpY1, angle, bx, by)
            px(3).X = bx + Xc
            px(3).Y = by + Yc

            ' Odd j uses sb2 and even j uses sb1, continuing the alternation from the first band
            ' (index 0, sb1).
            If j Mod 2 = 0 Then
                g.FillPolygon(sb1, px)
            Else
                g.FillPolygon(sb2, px)
            End If

            px(0) = px(3)
            px(1) = px(2)

        Next j

        tmpX1 = AngleP / 2 + st
        tmpY1 = -wire / 2
        RotateXY(tmpX1, tmpY1, angle, bx, by)

        px(2).X = bx + Xc
        px(2).Y = by + Yc

        tmpX1 = AngleP / 2 - st
        tmpY1 = wire / 2
        RotateXY(tmpX1, tmpY1, angle, bx, by)

        px(3).X = bx + Xc
        px(3).Y = by + Yc

        p(2) = px(2)
        p(3) = px(3)
        ' The last band has index emCount + 1, so it keeps the alternation going: with emCount 9
        ' it is band 10 and uses sb1.
        If emCount Mod 2 = 0 Then
            g.FillPolygon(sb2, px)
        Else
            g.FillPolygon(sb1, px)
        End If

        ' The outline joins only the four end corners in p, using a solid pen whatever the dash
        ' style; a null pen style leaves the bar without an outline.
        If emPenStyle <> cPenStyle.mm_PS_NULL Then
            Using op As New Pen(emLineColor, emLineWeight)
                g.DrawPolygon(op, p)
            End Using
        End If
        sb1.Dispose()
        sb2.Dispose()


    End Sub

#End Region

#Region "文字の貼り付け"
    ''' <summary>
    ''' Draws a text box: an optional background fill, an optional outline, then the text laid out
    ''' in the box with its stored alignment and one of four orientations. The box is shifted into
    ''' the same frame as the other drawers.
    ''' </summary>
    Private Sub DrawMetaYokoText(ByVal g As Graphics, ByVal objClass As cTextBox, ByVal rectF As RectangleF)

        Dim strName As String = "MS UI Gothic"
        Dim strSize As Integer
        Dim strColor As Integer
        Dim strStyle As FontStyle
        Dim backColor As Integer
        Dim arrowwidth As Integer
        Dim arrowHeight As Integer
        Dim sf As StringFormat
        sf = New StringFormat
        strStyle = Drawing.FontStyle.Regular

        arrowwidth = cAPIFunctions.GetSystemMetrics(cAPIFunctions.SM_CXEDGE)
        arrowHeight = cAPIFunctions.GetSystemMetrics(cAPIFunctions.SM_CYEDGE)

        Dim PC1x, PC1y, PC2x, PC2y As Single
        Dim lineWeight As Single
        Dim lineColor As Integer
        Dim penStyle As mObjectCommon.cPenStyle

        Dim ss As String
        Dim TextOrientation As mYokoTextBoxObject.EnumOrientation


        With objClass
            ss = .strText
            strName = GetFontNameArray(.RectFontName)
            strSize = .RectFontSize
            strColor = mObjectDraw.retColor(.RectFontColorIndex)
            TextOrientation = .Orientation

            PC1x = .PL - (rectF.Left - MetaMargine)
            PC1y = .pt - (rectF.Top - MetaMargine)
            PC2x = .PL + .pW - (rectF.Left - MetaMargine)
            PC2y = .pt + .pH - (rectF.Top - MetaMargine)

            lineWeight = mObjectDraw.retLineWeight(.LineWeightIndex)
            lineColor = mObjectDraw.retColor(.LineColorIndex)
            penStyle = .PenStyle
            backColor = mObjectDraw.retColor(.BackColorIndex)

        End With

        Dim nR As RectangleF
        Dim r As RectangleF

        nR = New RectangleF _
            (PC1x, PC1y, PC2x - PC1x, PC2y - PC1y)
        r = New RectangleF _
           (PC1x, PC1y, PC2x - PC1x, PC2y - PC1y)
        Dim sb As SolidBrush
        If backColor <> -1 Then

            sb = New SolidBrush(cAlbum2.ToColor(backColor))

            g.FillRectangle(sb, r)
            sb.Dispose()
        End If

        If penStyle <> cPenStyle.mm_PS_NULL Then
            Dim rc As Rectangle
            ' The outline uses a Rectangle rounded to whole units, while the fill and the text use
            ' the unrounded RectangleF.
            rc = New Rectangle _
                (CInt(PC1x), CInt(PC1y), CInt(PC2x - PC1x), CInt(PC2y - PC1y))
            Dim p As Pen
            p = New Pen(cAlbum2.ToColor(lineColor), lineWeight)
            g.DrawRectangle(p, rc)
            p.Dispose()
        End If

        If objClass.RectFontBold = True Then
            strStyle = strStyle Or Drawing.FontStyle.Bold
        End If
        If objClass.RectULine = True Then
            strStyle = strStyle Or Drawing.FontStyle.Underline
        End If

        ' Alignment values outside the three listed keep StringFormat's default of Near.
        Select Case objClass.RectAlignH
            Case nAlignH.mm_hLeft
                sf.Alignment = StringAlignment.Near
            Case nAlignH.mm_hRight
                sf.Alignment = StringAlignment.Far
            Case nAlignH.mm_Center
                sf.Alignment = StringAlignment.Center
        End Select

        Select Case objClass.RectAlignV
            Case nAlignV.mm_vUp
                sf.LineAlignment = StringAlignment.Near
            Case nAlignV.mm_vDown
                sf.LineAlignment = StringAlignment.Far
            Case nAlignV.mm_vCenter
                sf.LineAlignment = StringAlignment.Center
        End Select


        Dim f As Font = Nothing
        sb = New SolidBrush(cAlbum2.ToColor(strColor))
        Select Case TextOrientation
            Case mYokoTextBoxObject.EnumOrientation.mm_Horizontal
                f = New Font(strName, strSize, strStyle)
                g.DrawString(ss, f, sb, nR, sf)
            Case mYokoTextBoxObject.EnumOrientation.mm_Upward
                f = New Font(strName, strSize, strStyle)

                Dim strAngle As Integer = 270
                ' Same frame as DrawMetaVert: the origin is at the bottom-left, the axes are
                ' turned 270 degrees, and the text reads bottom to top.
                g.TranslateTransform(nR.Left, nR.Bottom)
                g.RotateTransform(strAngle)
                Dim r2 As RectangleF
                r2 = New RectangleF(0, 0, nR.Height, nR.Width)
                g.DrawString(ss, f, sb, r2, sf)
                g.ResetTransform()
            Case mYokoTextBoxObject.EnumOrientation.mm_Downward
                f = New Font(strName, strSize, strStyle)

                Dim strAngle As Integer = 90
                ' The origin is at the top-right and the axes are turned 90 degrees, so local x
                ' runs down the screen and local y runs left. The box (0, 0, Height, Width) then
                ' covers nR, and the text reads top to bottom.
                g.TranslateTransform(nR.Right, nR.Top)
                g.RotateTransform(strAngle)
                Dim r2 As RectangleF
                r2 = New RectangleF(0, 0, nR.Height, nR.Width)
                g.DrawString(ss, f, sb, r2, sf)
                g.ResetTransform()
            Case mYokoTextBoxObject.EnumOrientation.mm_Vertical
                sf.FormatFlags = _
                    StringFormatFlags.DirectionVertical
                ' An "@" before a face name selects the Windows vertical-writing form of that
                ' font, which is used together with DirectionVertical.
                f = New Font("@" & strName, strSize, strStyle)
                g.DrawString(ss, f, sb, nR, sf)
        End Select

        ' f stays Nothing when the orientation matches no case; then no text is drawn and only the
        ' brush is released.
        If f IsNot Nothing Then f.Dispose()
        If sb IsNot Nothing Then sb.Dispose()
    End Sub
#End Region

End Module
