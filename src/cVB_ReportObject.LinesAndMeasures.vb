' Renders line and arrow report objects, plus optional measure labels attached to arrows, onto one
' cell's canvas of XlsxReport1 on the print preview form. VBReportDrawLine and VBReportDrawArrow
' turn arrow-head style and size into canvas flag bits. They convert object pixel points, offset
' by Xorg/Yorg, into the mill-scaled space, pass them to PreviewObjectPositioning, and scale them
' to canvas units only for MoveTo/LineTo. For a measured arrow, VBReportArrowDrawMeasure finds the
' measure and arrow objects by a per-picture key, and VBReportDrawMeasure dispatches by type to
' the horizontal, vertical or diagonal label routine. Each label routine measures the text through
' a GDI device context of frmAlbum and builds a padded rectangle centred on the line. It may
' outline and fill that rectangle, then calls TextRect for layout and TextOut2 for the text.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Reflection
Imports System.Drawing.Imaging
Imports System.Drawing


Partial Module cVB_ReportObject
    ''' <summary>
    ''' Draws a plain line object onto the canvas of the single cell (ColObject, RowObject). Unlike
    ''' VBReportDrawArrow, it adds no extra head segment and draws no measure label.
    ''' </summary>
    Private Sub VBReportDrawLine(ByVal ColObject As Integer, ByVal RowObject As Integer, ByVal cObject As cLine, ByVal Xorg As Single, ByVal Yorg As Single, ByVal Index As Integer, ByVal PicNum As Integer)
        Dim StartArrow, EndArrow, LineWidth, LineStyle As Integer
        Dim X1, Y1, X2, Y2 As Single
        Dim XlsxCanvas As XlsxReport.IXlsCanvas

        ' Maps the begin head style to a canvas arrow type; a style matching none of the cases
        ' leaves StartArrow at its Integer default of 0 before the size bits are added.
        Select Case cObject.BeginArrowHeadStyle
            Case mArrowObject.EnumArrowHeadStyle.mm_OpenLine
                StartArrow = XlsxReport.XLSX_ARROWTYPE.xlsOpenArrow
            Case mArrowObject.EnumArrowHeadStyle.mm_Triangle
                StartArrow = XlsxReport.XLSX_ARROWTYPE.xlsSolidArrow
            Case mArrowObject.EnumArrowHeadStyle.mm_Circle
                StartArrow = XlsxReport.XLSX_ARROWTYPE.xlsOval
            Case mArrowObject.EnumArrowHeadStyle.mm_None
                StartArrow = XlsxReport.XLSX_ARROWTYPE.xlsArrowNone
        End Select
        ' Size bits are Or-ed onto the type, so one Integer carries both: e.g. Triangle with Big
        ' gives xlsSolidArrow Or xlsLarge Or xlsLWide. A size matching no case leaves only the
        ' type.
        Select Case cObject.BeginArrowHeadSize
            Case mArrowObject.EnumArrowHeadSize.mm_Small
                StartArrow = StartArrow Or XlsxReport.XLSX_ARROWSIZE.xlsSmall Or XlsxReport.XLSX_ARROWSIZE.xlsNarrow
            Case mArrowObject.EnumArrowHeadSize.mm_Medium
                StartArrow = StartArrow Or XlsxReport.XLSX_ARROWSIZE.xlsMedium Or XlsxReport.XLSX_ARROWSIZE.xlsmWide
            Case mArrowObject.EnumArrowHeadSize.mm_Big
                StartArrow = StartArrow Or XlsxReport.XLSX_ARROWSIZE.xlsLarge Or XlsxReport.XLSX_ARROWSIZE.xlsLWide
        End Select


        ' Same mapping as for the start head, applied to the end head; these flags go to LineTo
        ' rather than MoveTo.
        Select Case cObject.EndArrowHeadStyle
            Case mArrowObject.EnumArrowHeadStyle.mm_OpenLine
                EndArrow = XlsxReport.XLSX_ARROWTYPE.xlsOpenArrow
            Case mArrowObject.EnumArrowHeadStyle.mm_Triangle
                EndArrow = XlsxReport.XLSX_ARROWTYPE.xlsSolidArrow
            Case mArrowObject.EnumArrowHeadStyle.mm_Circle
                EndArrow = XlsxReport.XLSX_ARROWTYPE.xlsOval
            Case mArrowObject.EnumArrowHeadStyle.mm_None
                EndArrow = XlsxReport.XLSX_ARROWTYPE.xlsArrowNone
        End Select
        Select Case cObject.EndArrowHeadSize
            Case mArrowObject.EnumArrowHeadSize.mm_Small
                EndArrow = EndArrow Or XlsxReport.XLSX_ARROWSIZE.xlsSmall Or XlsxReport.XLSX_ARROWSIZE.xlsNarrow
            Case mArrowObject.EnumArrowHeadSize.mm_Medium
                EndArrow = EndArrow Or XlsxReport.XLSX_ARROWSIZE.xlsMedium Or XlsxReport.XLSX_ARROWSIZE.xlsmWide
            Case mArrowObject.EnumArrowHeadSize.mm_Big
                EndArrow = EndArrow Or XlsxReport.XLSX_ARROWSIZE.xlsLarge Or XlsxReport.XLSX_ARROWSIZE.xlsLWide
        End Select

        LineStyle = GetVBReportPenStyle(cObject)
        ' The weight from retLineWeight is scaled by CPointToTwip and stored in an Integer, so the
        ' product is rounded to a whole number.
        LineWidth = mObjectDraw.retLineWeight(cObject.LineWeightIndex) * cPublicVar.CPointToTwip

        ' Object points are in pixels relative to the object; they are scaled by the CPixelToMill
        ' factors and shifted by Xorg/Yorg. If the factor were 0.25, Xorg 10 and PX1 20 would give
        ' X1 = 15.
        X1 = Xorg + cObject.PX1 * cPublicVar.CPixelToMillX
        Y1 = Yorg + cObject.PY1 * cPublicVar.CPixelToMillY
        X2 = Xorg + cObject.PX2 * cPublicVar.CPixelToMillX
        Y2 = Yorg + cObject.PY2 * cPublicVar.CPixelToMillY


        ' Called with the mill-scaled end points before anything is drawn; the same values are
        ' then scaled by the CMillToTwip factors for the canvas.
        PreviewObjectPositioning(Index, X1, Y1, X2, Y2, False, PicNum)

        ' Pos with the same column and row twice addresses a single cell, whose canvas receives
        ' all drawing for this object.
        XlsxCanvas = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject).Canvas

        ' A null pen style skips drawing. The start arrow flags go with MoveTo, and the end arrow
        ' flags, style, width and colour go with LineTo.
        If cObject.PenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then
            XlsxCanvas.MoveTo(X1 * cPublicVar.CMillToTwipX, Y1 * cPublicVar.CMillToTwipY, StartArrow)
            XlsxCanvas.LineTo(X2 * cPublicVar.CMillToTwipX, Y2 * cPublicVar.CMillToTwipY, LineStyle, LineWidth, mObjectDraw.retColor(cObject.LineColorIndex), , EndArrow)
        End If
    End Sub


    ''' <summary>
    ''' Draws an arrow object like VBReportDrawLine. For a solid pen with an open-line start head,
    ''' it also adds a short segment from the start point along the line. It then draws the attached
    ''' measure label when FlagMeasured is set, even if the pen style is null, because that check
    ''' sits outside the pen test.
    ''' </summary>
    Private Sub VBReportDrawArrow(ByVal ColObject As Integer, ByVal RowObject As Integer, ByVal cObject As cLine, ByVal Xorg As Single, ByVal Yorg As Single, ByVal PicNum As Integer, ByVal ArrowObjNum As Integer, ByVal Index As Integer)
        Dim StartArrow, EndArrow, LineWidth, LineStyle As Integer
        Dim X1, Y1, X2, Y2 As Single
        Dim XlsxCanvas As XlsxReport.IXlsCanvas

        LineStyle = GetVBReportPenStyle(cObject)

        ' Same head-style and size flag composition as in VBReportDrawLine; the two copies must
        ' stay in step if the mapping changes.
        Select Case cObject.BeginArrowHeadStyle
            Case mArrowObject.EnumArrowHeadStyle.mm_OpenLine
                StartArrow = XlsxReport.XLSX_ARROWTYPE.xlsOpenArrow
            Case mArrowObject.EnumArrowHeadStyle.mm_Triangle
                StartArrow = XlsxReport.XLSX_ARROWTYPE.xlsSolidArrow
            Case mArrowObject.EnumArrowHeadStyle.mm_Circle
                StartArrow = XlsxReport.XLSX_ARROWTYPE.xlsOval
            Case mArrowObject.EnumArrowHeadStyle.mm_None
                StartArrow = XlsxReport.XLSX_ARROWTYPE.xlsArrowNone
        End Select
        Select Case cObject.BeginArrowHeadSize
            Case mArrowObject.EnumArrowHeadSize.mm_Small
                StartArrow = StartArrow Or XlsxReport.XLSX_ARROWSIZE.xlsSmall Or XlsxReport.XLSX_ARROWSIZE.xlsNarrow
            Case mArrowObject.EnumArrowHeadSize.mm_Medium
                StartArrow = StartArrow Or XlsxReport.XLSX_ARROWSIZE.xlsMedium Or XlsxReport.XLSX_ARROWSIZE.xlsmWide
            Case mArrowObject.EnumArrowHeadSize.mm_Big
                StartArrow = StartArrow Or XlsxReport.XLSX_ARROWSIZE.xlsLarge Or XlsxReport.XLSX_ARROWSIZE.xlsLWide
        End Select


        Select Case cObject.EndArrowHeadStyle
            Case mArrowObject.EnumArrowHeadStyle.mm_OpenLine
                EndArrow = XlsxReport.XLSX_ARROWTYPE.xlsOpenArrow
            Case mArrowObject.EnumArrowHeadStyle.mm_Triangle
                EndArrow = XlsxReport.XLSX_ARROWTYPE.xlsSolidArrow
            Case mArrowObject.EnumArrowHeadStyle.mm_Circle
                EndArrow = XlsxReport.XLSX_ARROWTYPE.xlsOval
            Case mArrowObject.EnumArrowHeadStyle.mm_None
                EndArrow = XlsxReport.XLSX_ARROWTYPE.xlsArrowNone
        End Select
        Select Case cObject.EndArrowHeadSize
            Case mArrowObject.EnumArrowHeadSize.mm_Small
                EndArrow = EndArrow Or XlsxReport.XLSX_ARROWSIZE.xlsSmall Or XlsxReport.XLSX_ARROWSIZE.xlsNarrow
            Case mArrowObject.EnumArrowHeadSize.mm_Medium
                EndArrow = EndArrow Or XlsxReport.XLSX_ARROWSIZE.xlsMedium Or XlsxReport.XLSX_ARROWSIZE.xlsmWide
            Case mArrowObject.EnumArrowHeadSize.mm_Big
                EndArrow = EndArrow Or XlsxReport.XLSX_ARROWSIZE.xlsLarge Or XlsxReport.XLSX_ARROWSIZE.xlsLWide
        End Select

        LineWidth = mObjectDraw.retLineWeight(cObject.LineWeightIndex) * cPublicVar.CPointToTwip

        X1 = Xorg + cObject.PX1 * cPublicVar.CPixelToMillX
        Y1 = Yorg + cObject.PY1 * cPublicVar.CPixelToMillY
        X2 = Xorg + cObject.PX2 * cPublicVar.CPixelToMillX
        Y2 = Yorg + cObject.PY2 * cPublicVar.CPixelToMillY


        PreviewObjectPositioning(Index, X1, Y1, X2, Y2, False, PicNum)

        XlsxCanvas = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject).Canvas


        If cObject.PenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then
            XlsxCanvas.MoveTo(X1 * cPublicVar.CMillToTwipX, Y1 * cPublicVar.CMillToTwipY, StartArrow)
            XlsxCanvas.LineTo(X2 * cPublicVar.CMillToTwipX, Y2 * cPublicVar.CMillToTwipY, LineStyle, LineWidth, mObjectDraw.retColor(cObject.LineColorIndex), , EndArrow)

            'Arrow Head
            If cObject.PenStyle = mObjectCommon.cPenStyle.mm_PS_SOLID And cObject.BeginArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_OpenLine Then
                ' Only reached for a solid pen with an open-line start head. The extra segment
                ' runs from the start point toward the end point, with length ArrowHeadLength in
                ' the mill-scaled space: 1.5 for Small, 2 for Medium, 3 for Big or any other size.
                Dim SXa, SXb, SYa, SYb, cLength, ArrowHeadLength As Double
                SXa = X1
                SYa = Y1
                SXb = X2
                SYb = Y2
                ' cLength is the full line length; end points 0,0 and 30,40 give 50.
                cLength = System.Math.Sqrt((SXb - SXa) * (SXb - SXa) + (SYb - SYa) * (SYb - SYa))
                If cObject.BeginArrowHeadSize = mArrowObject.EnumArrowHeadSize.mm_Small Then
                    ArrowHeadLength = 1.5
                ElseIf cObject.BeginArrowHeadSize = mArrowObject.EnumArrowHeadSize.mm_Medium Then
                    ArrowHeadLength = 2
                Else
                    ArrowHeadLength = 3
                End If
                ' Lines shorter than 5 get no extra segment, which also keeps the division away
                ' from a zero length. With length 50 and Medium, SXb = 30*2/50 = 1.2 and SYb =
                ' 40*2/50 = 1.6.
                If cLength >= 5 Then
                    SXb = (SXb - SXa) * ArrowHeadLength / cLength
                    SYb = (SYb - SYa) * ArrowHeadLength / cLength
                    ' The direction offset becomes an absolute point by adding the start, so the
                    ' example segment ends at (1.2, 1.6) from X1,Y1.
                    SXb = SXb + SXa
                    SYb = SYb + SYa
                    ' The extra segment has no arrow heads at either end and uses the line's own
                    ' style, width and colour.
                    XlsxCanvas.MoveTo(SXa * cPublicVar.CMillToTwipX, SYa * cPublicVar.CMillToTwipY, XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
                    XlsxCanvas.LineTo(SXb * cPublicVar.CMillToTwipX, SYb * cPublicVar.CMillToTwipY, LineStyle, LineWidth, mObjectDraw.retColor(cObject.LineColorIndex), , XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
                End If
            End If
        End If


        ''''''''''''''''''''Draw MeasureObject Start''''''''''''''''''''
        If cObject.FlagMeasured Then
            ' Passes the mill-space end points, not canvas units, and fetches a canvas reference
            ' for the same cell again.
            VBReportArrowDrawMeasure(cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject).Canvas, Index, X1, Y1, X2, Y2, PicNum, ArrowObjNum, cObject.MeasureObjNum)
        End If
        ''''''''''''''''''''Draw MeasureObject End''''''''''''''''''''
    End Sub

    ''' <summary>
    ''' Public entry for drawing an arrow's measure label on a given canvas. Both objects are looked
    ''' up in the per-Index collections with key (PicNum - 1) * 1000 + object number as a string, so
    ''' PicNum 2 with MeasureObjNum 7 gives "1007". It returns without drawing when either object is
    ''' Nothing, when FlagDrawMeasure is False, or when the measure text is empty.
    ''' </summary>
    Public Sub VBReportArrowDrawMeasure(ByVal XlsxCanvas As XlsxReport.IXlsCanvas, ByVal Index As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal PicNum As Integer, ByVal ArrowObjNum As Integer, ByVal MeasureObjNum As Integer)
        Dim MeasureObject As cMeasure
        Dim ArrowObject As cLine
        Dim tmpMeasureInfo As mArrowDrawMeasure.MeasureInfo

        MeasureObject = cAlbumObjectDraw.m_colMeasure(Index).Item(((PicNum - 1) * 1000 + MeasureObjNum).ToString)
        ArrowObject = cAlbumObjectDraw.m_colArrow(Index).Item(((PicNum - 1) * 1000 + ArrowObjNum).ToString)
        If MeasureObject Is Nothing Then
            Exit Sub
        End If
        If ArrowObject Is Nothing Then
            Exit Sub
        End If
        If MeasureObject.FlagDrawMeasure = False Then
            Exit Sub
        End If

        ' The label text and layout data come from GetMeasureInfo for this arrow number.
        tmpMeasureInfo = mArrowDrawMeasure.GetMeasureInfo(MeasureObject, ArrowObjNum)
        If tmpMeasureInfo.strMeasure = String.Empty Then
            Exit Sub
        End If

        VBReportDrawMeasure(XlsxCanvas, Index, X1, Y1, X2, Y2, tmpMeasureInfo, MeasureObject, ArrowObject, PicNum)

    End Sub

    ''' <summary>
    ''' Chooses the label routine by MeasureObject.Type; a type other than horizontal, vertical or
    ''' diagonal draws nothing.
    ''' </summary>
    Private Sub VBReportDrawMeasure(ByVal XlsxCanvas As XlsxReport.IXlsCanvas, ByVal Index As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal tmpMeasureInfo As MeasureInfo, ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine, ByVal PicNum As Integer)

        Select Case MeasureObject.Type
            Case EnumMeasureType.MM_Horz
                VBReportDrawHorz(XlsxCanvas, Index, X1, Y1, X2, Y2, tmpMeasureInfo, MeasureObject, ArrowObject, PicNum)
            Case EnumMeasureType.MM_Vert
                VBReportDrawVert(XlsxCanvas, Index, X1, Y1, X2, Y2, tmpMeasureInfo, MeasureObject, ArrowObject, PicNum)
            Case EnumMeasureType.MM_Diagonal
                VBReportDrawDiagonal(XlsxCanvas, Index, X1, Y1, X2, Y2, tmpMeasureInfo, MeasureObject, ArrowObject, PicNum)
        End Select

    End Sub

    ''' <summary>
    ''' Draws a horizontal measure label centred between X1 and X2 near Y1. The text is measured in
    ''' pixels, converted to mill units, placed by GetMeasureRectangleF and padded sideways. It may
    ''' get a background before being written with TextRect and TextOut2.
    ''' </summary>
    Private Sub VBReportDrawHorz(ByVal XlsxCanvas As XlsxReport.IXlsCanvas, ByVal Index As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal tmpMeasureInfo As MeasureInfo, ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine, ByVal PicNum As Integer)
        Dim inputBT, X, Y As Single
        Dim FontColor As Integer
        Dim FontName As String
        Dim FontSize, FontBold, BackColor As Integer
        Dim pX, pY As Single
        Dim objGraphics As Graphics
        Dim objRectF As RectangleF
        Dim mSizeF As SizeF
        Dim hWndGraphic As IntPtr
        Dim hDC As Int32
        Dim Flag, Weight, ULine, TextAlign, BackMode As Integer
        Dim TextPosturn As Integer
        Dim ForeColor As Integer

        ' Horizontal posture, right and bottom alignment flags and a transparent background are
        ' what TextRect receives below.
        TextPosturn = XlsxReport.XLSX_POSTURN.xlsHorzDraw
        ULine = 0
        Flag = XlsxReport.XLSX_FONTFORMAT.xlsTextRight Or XlsxReport.XLSX_FONTFORMAT.xlsTextBottom
        BackMode = XlsxReport.XLSX_BACKGROUNDMODE.xlsTransparent

        ' Font and colours come from the arrow, not the measure object; only the measure's
        ' BackColorIndex is used, in GetMeasureBT below.
        With ArrowObject
            FontName = mFontName.GetFontNameArray(.RectFontName)
            FontSize = .RectFontSize
            ForeColor = mObjectDraw.retColor(.RectFontColorIndex)
            BackColor = mObjectDraw.retColor(.BackColorIndex)
            ' Weight 1 or 0 is the value TextOut2 takes, while 700 or 400 are the GDI bold and
            ' normal weights used for measuring.
            If .RectFontBold = True Then
                Weight = 1
                FontBold = 700
            Else
                Weight = 0
                FontBold = 400
            End If
        End With

        ' A device context of frmAlbum is used only to measure the text; it is released and the
        ' Graphics disposed before any canvas drawing.
        objGraphics = My.Forms.frmAlbum.CreateGraphics()
        hDC = objGraphics.GetHdc.ToInt32
        Dim AdjustFontSize As Single
        ' Measuring uses the point size converted to pixels, while TextOut2 later receives the
        ' size in points.
        AdjustFontSize = FontSize * cPublicVar.CPointToPixelY
        mSizeF = GetMeasureTextSize(hDC, tmpMeasureInfo.strMeasure, FontName, AdjustFontSize, FontBold, EnumTargetText.MM_VBReport)
        objGraphics.ReleaseHdc(New System.IntPtr(hDC))
        objGraphics.Dispose()
        ' The measured pixel size is converted to mill units so it matches X1..Y2.
        mSizeF.Width = mSizeF.Width * CPixelToMillX
        mSizeF.Height = mSizeF.Height * CPixelToMillY

        ' Called with the label size as a rectangle at 0,0, through the same positioning step as
        ' the line coordinates.
        PreviewObjectPositioning(Index, 0, 0, mSizeF.Width, mSizeF.Height, False, PicNum)


        ' Centres the label along the line: X1 10, X2 50 and width 12 give X = 10 + (40 - 12) / 2
        ' = 24, so the label spans 24 to 36 around midpoint 30.
        X = X1 + ((X2 - X1) - mSizeF.Width) / 2
        ' The GetMeasureBT value, in pixels, is scaled to mill units before GetMeasureRectangleF
        ' uses it together with Y1.
        inputBT = GetMeasureBT(MeasureObject.BackColorIndex) * CPixelToMillY
        objRectF = GetMeasureRectangleF(X, Y1, MeasureObject, tmpMeasureInfo, mSizeF, inputBT)

        ' Inflate grows both sides, so the width increases by 4 * CPixelToMillX and the left edge
        ' moves left by half of that.
        objRectF.Inflate(2 * CPixelToMillX, 0)

        ' A BackColor of -1 skips the background. Otherwise the rectangle is outlined with four
        ' 1-width solid lines in BackColor and then filled.
        If BackColor <> -1 Then
            XlsxCanvas.MoveTo(objRectF.Left * cPublicVar.CMillToTwipX, objRectF.Top * cPublicVar.CMillToTwipY, XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.LineTo(objRectF.Right * cPublicVar.CMillToTwipX, objRectF.Top * cPublicVar.CMillToTwipY, XlsxReport.XLSX_SHAPELINESTYLE.xlsSolid, 1, BackColor, , XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.LineTo(objRectF.Right * cPublicVar.CMillToTwipX, objRectF.Bottom * cPublicVar.CMillToTwipY, XlsxReport.XLSX_SHAPELINESTYLE.xlsSolid, 1, BackColor, , XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.LineTo(objRectF.Left * cPublicVar.CMillToTwipX, objRectF.Bottom * cPublicVar.CMillToTwipY, XlsxReport.XLSX_SHAPELINESTYLE.xlsSolid, 1, BackColor, , XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.LineTo(objRectF.Left * cPublicVar.CMillToTwipX, objRectF.Top * cPublicVar.CMillToTwipY, XlsxReport.XLSX_SHAPELINESTYLE.xlsSolid, 1, BackColor, , XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.FillColor(BackColor, False)
        End If
        ' Sets the text rectangle in canvas units with the alignment, transparent mode and
        ' horizontal posture; TextOut2 then writes the string in the arrow's font and colour.
        Call XlsxCanvas.TextRect(objRectF.Left * cPublicVar.CMillToTwipX, objRectF.Top * cPublicVar.CMillToTwipY, objRectF.Width * cPublicVar.CMillToTwipX, objRectF.Height * cPublicVar.CMillToTwipY, Flag, BackMode, TextPosturn, True)


        XlsxCanvas.TextOut2(tmpMeasureInfo.strMeasure, FontName, FontSize, Weight, ULine, ForeColor)
    End Sub

    ''' <summary>
    ''' Draws a vertical measure label centred between Y1 and Y2 beside X1, using the 270-degree
    ''' posture. It otherwise follows the same measuring, padding, background and text steps as
    ''' VBReportDrawHorz.
    ''' </summary>
    Private Sub VBReportDrawVert(ByVal XlsxCanvas As XlsxReport.IXlsCanvas, ByVal Index As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal tmpMeasureInfo As MeasureInfo, ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine, ByVal PicNum As Integer)
        Dim inputBT, Y, X As Single
        Dim FontColor As Integer
        Dim FontName As String
        Dim FontSize, FontBold, BackColor As Integer
        Dim pX, pY As Single
        Dim objGraphics As Graphics
        Dim objRectF As RectangleF
        Dim mSizeF As SizeF
        Dim hWndGraphic As IntPtr
        Dim hDC As Int32
        Dim Flag, Weight, ULine, TextAlign, BackMode As Integer
        Dim TextPosturn As Integer
        Dim ForeColor As Integer

        TextPosturn = XlsxReport.XLSX_POSTURN.xlsVertDraw270
        ULine = 0
        Flag = XlsxReport.XLSX_FONTFORMAT.xlsTextRight Or XlsxReport.XLSX_FONTFORMAT.xlsTextBottom
        BackMode = XlsxReport.XLSX_BACKGROUNDMODE.xlsTransparent

        With ArrowObject
            FontName = mFontName.GetFontNameArray(.RectFontName)
            FontSize = .RectFontSize
            ForeColor = mObjectDraw.retColor(.RectFontColorIndex)
            BackColor = mObjectDraw.retColor(.BackColorIndex)
            If .RectFontBold = True Then
                Weight = 1
                FontBold = 700
            Else
                Weight = 0
                FontBold = 400
            End If
        End With

        objGraphics = My.Forms.frmAlbum.CreateGraphics()
        hDC = objGraphics.GetHdc.ToInt32

        ''''''Adjust Font
        Dim AdjustFontSize As Single
        AdjustFontSize = FontSize * cPublicVar.CPointToPixelY
        mSizeF = GetMeasureTextSize(hDC, tmpMeasureInfo.strMeasure, FontName, AdjustFontSize, FontBold, EnumTargetText.MM_VBReport)

        objGraphics.ReleaseHdc(New System.IntPtr(hDC))
        objGraphics.Dispose()
        mSizeF.Width = mSizeF.Width * CPixelToMillX
        mSizeF.Height = mSizeF.Height * CPixelToMillY
        PreviewObjectPositioning(Index, 0, 0, mSizeF.Width, mSizeF.Height, False, PicNum)


        ' The rotated text's width runs along the vertical line, so the measured width centres it
        ' on Y: Y1 20, Y2 60 and width 12 give Y = 20 + (40 - 12) / 2 = 34.
        Y = Y1 + ((Y2 - Y1) - mSizeF.Width) / 2
        inputBT = GetMeasureBT(MeasureObject.BackColorIndex) * CPixelToMillY
        ' Unlike the horizontal case, X1 is passed unchanged and Y carries the centring.
        objRectF = GetMeasureRectangleF(X1, Y, MeasureObject, tmpMeasureInfo, mSizeF, inputBT)

        ' Padding goes above and below, the direction the rotated text runs, by 2 * CPixelToMillX
        ' on each side.
        objRectF.Inflate(0, 2 * CPixelToMillX)

        If BackColor <> -1 Then
            XlsxCanvas.MoveTo(objRectF.Left * cPublicVar.CMillToTwipX, objRectF.Top * cPublicVar.CMillToTwipY, XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.LineTo(objRectF.Right * cPublicVar.CMillToTwipX, objRectF.Top * cPublicVar.CMillToTwipY, XlsxReport.XLSX_SHAPELINESTYLE.xlsSolid, 1, BackColor, , XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.LineTo(objRectF.Right * cPublicVar.CMillToTwipX, objRectF.Bottom * cPublicVar.CMillToTwipY, XlsxReport.XLSX_SHAPELINESTYLE.xlsSolid, 1, BackColor, , XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.LineTo(objRectF.Left * cPublicVar.CMillToTwipX, objRectF.Bottom * cPublicVar.CMillToTwipY, XlsxReport.XLSX_SHAPELINESTYLE.xlsSolid, 1, BackColor, , XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.LineTo(objRectF.Left * cPublicVar.CMillToTwipX, objRectF.Top * cPublicVar.CMillToTwipY, XlsxReport.XLSX_SHAPELINESTYLE.xlsSolid, 1, BackColor, , XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.FillColor(BackColor, False)
        End If
        ' Same TextRect call as for the horizontal label, but with xlsVertDraw270 as the posture.
        Call XlsxCanvas.TextRect(objRectF.Left * cPublicVar.CMillToTwipX, objRectF.Top * cPublicVar.CMillToTwipY, objRectF.Width * cPublicVar.CMillToTwipX, objRectF.Height * cPublicVar.CMillToTwipY, Flag, BackMode, TextPosturn, True)


        XlsxCanvas.TextOut2(tmpMeasureInfo.strMeasure, FontName, FontSize, Weight, ULine, ForeColor)
    End Sub

    ''' <summary>
    ''' Draws a measure label along a slanted line. The label box is laid out as if the line ran
    ''' horizontally from X1,Y1 at its true length. Each corner is rotated about X1,Y1 by
    ''' MeasureObject.Angle for the background outline. The corners are then turned back around
    ''' their own centre into an upright rectangle, which TextRect rotates by the angle in degrees.
    ''' </summary>
    Private Sub VBReportDrawDiagonal(ByVal XlsxCanvas As XlsxReport.IXlsCanvas, ByVal Index As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal tmpMeasureInfo As MeasureInfo, ByVal MeasureObject As cMeasure, ByVal ArrowObject As cLine, ByVal PicNum As Integer)
        Dim Theta, SideLength As Single
        Dim AngleDegree As Integer
        Dim inputBT As Single
        Dim FontColor As Integer
        Dim FontName As String
        Dim FontSize, FontBold, BackColor As Integer
        Dim pX, pY, pW, pH As Single
        Dim objGraphics As Graphics
        Dim objRectF As RectangleF
        Dim mSizeF As SizeF
        Dim hWndGraphic As IntPtr
        Dim hDC As Int32
        Dim Flag, Weight, ULine, TextAlign, BackMode As Integer
        Dim TextPosturn As Integer
        Dim ForeColor As Integer

        ' Holds the four box corners in the order top-left, top-right, bottom-right, bottom-left,
        ' so the outline is drawn as a closed loop.
        Dim udtPt(3) As PointF

        TextPosturn = XlsxReport.XLSX_POSTURN.xlsHorzDraw

        ULine = 0
        Flag = XlsxReport.XLSX_FONTFORMAT.xlsTextRight Or XlsxReport.XLSX_FONTFORMAT.xlsTextBottom
        BackMode = XlsxReport.XLSX_BACKGROUNDMODE.xlsTransparent

        ' Angle is treated as radians; AngleDegree is an Integer, so 0.5236 rad becomes 30 degrees
        ' after rounding.
        Theta = MeasureObject.Angle
        AngleDegree = Theta * 180 / System.Math.PI

        With ArrowObject
            FontName = mFontName.GetFontNameArray(.RectFontName)
            FontSize = .RectFontSize
            ForeColor = mObjectDraw.retColor(.RectFontColorIndex)
            BackColor = mObjectDraw.retColor(.BackColorIndex)
            If .RectFontBold = True Then
                Weight = 1
                FontBold = 700
            Else
                Weight = 0
                FontBold = 400
            End If
        End With

        objGraphics = My.Forms.frmAlbum.CreateGraphics()
        hDC = objGraphics.GetHdc.ToInt32

        Dim AdjustFontSize As Single
        AdjustFontSize = FontSize * cPublicVar.CPointToPixelY
        mSizeF = GetMeasureTextSize(hDC, tmpMeasureInfo.strMeasure, FontName, AdjustFontSize, FontBold, EnumTargetText.MM_VBReport)
        objGraphics.ReleaseHdc(New System.IntPtr(hDC))
        objGraphics.Dispose()
        mSizeF.Width = mSizeF.Width * CPixelToMillX
        mSizeF.Height = mSizeF.Height * CPixelToMillY
        PreviewObjectPositioning(Index, 0, 0, mSizeF.Width, mSizeF.Height, False, PicNum)


        ' The line is laid flat from X1,Y1 at the same length: end points 0,0 and 30,40 give
        ' SideLength 50 and tmpX2 = 50. A label width of 12 then gives pX1 = 19.
        SideLength = Math.Sqrt((X1 - X2) * (X1 - X2) + (Y1 - Y2) * (Y1 - Y2))
        Dim tmpX2, tmpY2 As Single
        tmpX2 = X1 + SideLength
        tmpY2 = Y1
        Dim pY1, pX1 As Single
        pX1 = X1 + ((tmpX2 - X1) - mSizeF.Width) / 2
        pY1 = Y1


        inputBT = GetMeasureBT(MeasureObject.BackColorIndex) * CPixelToMillY

        objRectF = GetMeasureRectangleF(pX1, pY1, MeasureObject, tmpMeasureInfo, mSizeF, inputBT)
        objRectF.Inflate(2 * CPixelToMillX, 0)

        With objRectF
            ' Each corner offset from X1,Y1 is rotated by Theta, read back from tmpX2 and tmpY2,
            ' and added to X1,Y1. The earlier end-point values of tmpX2/tmpY2 no longer apply
            ' here.
            RotateXY(.Left - X1, .Top - Y1, Theta, tmpX2, tmpY2)
            udtPt(0).X = X1 + tmpX2
            udtPt(0).Y = Y1 + tmpY2

            RotateXY(.Right - X1, .Top - Y1, Theta, tmpX2, tmpY2)
            udtPt(1).X = X1 + tmpX2
            udtPt(1).Y = Y1 + tmpY2

            RotateXY(.Right - X1, .Bottom - Y1, Theta, tmpX2, tmpY2)
            udtPt(2).X = X1 + tmpX2
            udtPt(2).Y = Y1 + tmpY2

            RotateXY(.Left - X1, .Bottom - Y1, Theta, tmpX2, tmpY2)
            udtPt(3).X = X1 + tmpX2
            udtPt(3).Y = Y1 + tmpY2
        End With

        ' The background outline follows the rotated corners, so it lies along the slanted line;
        ' it is skipped when BackColor is -1.
        If BackColor <> -1 Then
            XlsxCanvas.MoveTo(udtPt(0).X * cPublicVar.CMillToTwipX, udtPt(0).Y * cPublicVar.CMillToTwipY, XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.LineTo(udtPt(1).X * cPublicVar.CMillToTwipX, udtPt(1).Y * cPublicVar.CMillToTwipY, XlsxReport.XLSX_SHAPELINESTYLE.xlsSolid, 1, BackColor, , XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.LineTo(udtPt(2).X * cPublicVar.CMillToTwipX, udtPt(2).Y * cPublicVar.CMillToTwipY, XlsxReport.XLSX_SHAPELINESTYLE.xlsSolid, 1, BackColor, , XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.LineTo(udtPt(3).X * cPublicVar.CMillToTwipX, udtPt(3).Y * cPublicVar.CMillToTwipY, XlsxReport.XLSX_SHAPELINESTYLE.xlsSolid, 1, BackColor, , XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)
            XlsxCanvas.LineTo(udtPt(0).X * cPublicVar.CMillToTwipX, udtPt(0).Y * cPublicVar.CMillToTwipY, XlsxReport.XLSX_SHAPELINESTYLE.xlsSolid, 1, BackColor, , XlsxReport.XLSX_ARROWTYPE.xlsArrowNone)

            XlsxCanvas.FillColor(BackColor, False)
        End If
        ' The array's elements are changed in place, because an array is a reference type even
        ' when passed ByVal. udtPt now holds the box turned back upright around its centre.
        VBReportSetRect(udtPt, Theta, pX, pY, pW, pH)
        ' Left, top, width and height are taken from the opposite corners 0 and 2 of the upright
        ' box, replacing the values VBReportSetRect returned.
        pX = udtPt(0).X
        pY = udtPt(0).Y
        pW = udtPt(2).X - udtPt(0).X
        pH = udtPt(2).Y - udtPt(0).Y

        ' The upright rectangle goes with AngleDegree in place of a posture constant, so the
        ' canvas turns the text by that angle.
        Call XlsxCanvas.TextRect(pX * cPublicVar.CMillToTwipX, pY * cPublicVar.CMillToTwipY, pW * cPublicVar.CMillToTwipX, pH * cPublicVar.CMillToTwipY, Flag, BackMode, AngleDegree, True)


        XlsxCanvas.TextOut2(tmpMeasureInfo.strMeasure, FontName, FontSize, Weight, ULine, ForeColor)
    End Sub

    ''' <summary>
    ''' Rotates four corner points by -Theta around the midpoint of corners 0 and 2, writes them
    ''' back into lpPointF and returns their left, top, width and height. For a box rotated earlier
    ''' by Theta, this gives an axis-aligned box of the original size with the same centre.
    ''' </summary>
    Private Sub VBReportSetRect(ByVal lpPointF() As System.Drawing.PointF, ByVal Theta As Single, ByRef pL As Single, ByRef pT As Single, ByRef pW As Single, ByRef pH As Single)
        Dim Cx, Cy, pX, pY As Single

        ' The midpoint of corners 0 and 2 is the box centre, which the reverse rotation leaves
        ' fixed.
        Cx = (lpPointF(0).X + lpPointF(2).X) / 2
        Cy = (lpPointF(0).Y + lpPointF(2).Y) / 2

        pX = lpPointF(0).X - Cx
        pY = lpPointF(0).Y - Cy

        ' The rotated offset is written back into pX and pY before the centre is added again.
        RotateXY(pX, pY, -Theta, pX, pY)

        lpPointF(0).X = pX + Cx
        lpPointF(0).Y = pY + Cy

        pX = lpPointF(1).X - Cx
        pY = lpPointF(1).Y - Cy
        RotateXY(pX, pY, -Theta, pX, pY)
        lpPointF(1).X = pX + Cx
        lpPointF(1).Y = pY + Cy

        pX = lpPointF(2).X - Cx
        pY = lpPointF(2).Y - Cy
        RotateXY(pX, pY, -Theta, pX, pY)
        lpPointF(2).X = pX + Cx
        lpPointF(2).Y = pY + Cy

        pX = lpPointF(3).X - Cx
        pY = lpPointF(3).Y - Cy
        RotateXY(pX, pY, -Theta, pX, pY)
        lpPointF(3).X = pX + Cx
        lpPointF(3).Y = pY + Cy

        ' Width uses corners 0 and 1 and height uses corners 0 and 2, which matches the box's
        ' sides once it is upright.
        pL = lpPointF(0).X
        pT = lpPointF(0).Y
        pW = lpPointF(1).X - lpPointF(0).X
        pH = lpPointF(2).Y - lpPointF(0).Y
    End Sub

End Module
