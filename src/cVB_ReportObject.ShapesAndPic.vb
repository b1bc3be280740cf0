' Draws report shapes (ellipse, rectangle, brackets, curly brace) and clip pictures onto the
' print-preview XlsxReport canvas at one cell position. Each routine converts the object's pixel
' box to millimetres with the CPixelToMill factors, offset by Xorg/Yorg, and registers it with
' PreviewObjectPositioning. It then issues canvas calls in twips through the CMillToTwip factors.
' Colours, pen styles and widths come from retColor, GetVBReportPenStyle and retLineWeight, and
' text boxes go to VBReportDrawText after the outline and fill. MetaFileSizeAdjust rescales a
' metafile box by screen resolution and returns the ratios VBReportDrawPic later uses to size the
' picture frame.
Option Strict Off
Option Explicit On

Imports XlsxReport


Partial Module cVB_ReportObject
#Region "Draw Report"

    ''' <summary>
    ''' Draws an ellipse object: a library oval when unrotated, otherwise a traced polyline rotated
    ''' about the ellipse centre, followed by the fill and the optional text box.
    ''' </summary>
    Private Sub VBReportDrawEllipse(ByVal ColObject As Integer, ByVal RowObject As Integer, ByVal cObject As cEllipse, ByVal Xorg As Single, ByVal Yorg As Single, ByVal Index As Integer, ByVal PicNum As Integer)
        Dim Margin As Single
        Dim PenColor As Integer
        Dim PenStyle As Integer
        Dim PenWidth As Integer

        Dim X As Single, Y As Single, Width As Single, Height As Single
        ' Outline colour defaults to the line colour; with a null pen it becomes the background
        ' colour, so any stroke still drawn matches the fill.
        PenColor = retColor(cObject.LineColorIndex)

        If cObject.PenStyle = cPenStyle.mm_PS_NULL Then
            PenColor = retColor(cObject.BackColorIndex)
        End If
        PenStyle = GetVBReportPenStyle(cObject)

        ' Line weight is in points and is converted to twips; assigning to an Integer rounds the
        ' result.
        PenWidth = retLineWeight(cObject.LineWeightIndex) * CPointToTwip

        ' The object's corners are in pixels; they are scaled to millimetres and shifted by the
        ' page origin Xorg/Yorg.
        X = Xorg + cObject.PX1 * CPixelToMillX
        Y = Yorg + cObject.PY1 * CPixelToMillY
        Width = (cObject.PX2 - cObject.PX1) * CPixelToMillX
        Height = (cObject.PY2 - cObject.PY1) * CPixelToMillY
        If cObject.FlagTextBoxShow Then
            Margin = 0
            X = X - Margin
            Width = Width + Margin * 2
            Y = Y - Margin
            Height = Height + Margin * 2
        End If

        ' Registers the final millimetre box for this object and picture before anything is drawn.
        PreviewObjectPositioning(Index, X, Y, Width, Height, True, PicNum)

        Dim oRange As XlsxReport.IXlsCell
        ' A full turn, 2π radians, so the trace below covers the whole ellipse.
        Const TwoPI As Single = 3.14159265359 * 2
        Dim angle As Single
        Dim temp As PointF
        Dim X1, Y1, RadX, RadY, beta, newX, newY, Delta, sgX, sgY As Single


        With cPrinterSetting.PrintPreviewForm.XlsxReport1
            oRange = .Pos(ColObject, RowObject, ColObject, RowObject)
            'Draw the shape
            If cObject.FlagAlphaBlend = False Then
                ' The shape is skipped only when the fill is transparent (-1) and the pen is null
                ' at the same time; either one alone still draws it.
                If cObject.BackColorIndex <> -1 Or cObject.PenStyle <> cPenStyle.mm_PS_NULL Then
                    If cObject.rotation = 0 Then
                        oRange.Canvas.Shape(X * CMillToTwipX, Y * CMillToTwipY, Width * CMillToTwipX, Height * CMillToTwipY, XlsxReport.XLSX_SHAPETYPE.XLSX_SHAPETYPE_OVAL, PenStyle, PenWidth, PenColor, , ,)
                    Else
                        ' Math.Sin and Math.Cos treat the rotation value as radians.
                        angle = cObject.rotation
                        RadX = Math.Abs(Width / 2)
                        RadY = Math.Abs(Height / 2)
                        ' The trace runs around the centre of the box, with RadX and RadY as the
                        ' half-width and half-height.
                        temp = New PointF(X + Width / 2, Y + Height / 2)
                        sgY = Math.Sin(angle)
                        sgX = Math.Cos(angle)
                        beta = 0
                        ' Delta is the angular step, sized so the step along the larger radius is
                        ' about 3 millimetres: for RadX = 30 and RadY = 20, Delta = 0.1, giving
                        ' about 63 segments per turn.
                        If RadX > RadY Then ' Chia phan giac theo goc lon
                            Delta = 3 / RadX
                        Else
                            Delta = 3 / RadY
                        End If
                        ' Each point is the unrotated ellipse point (RadX·cos β, RadY·sin β),
                        ' rotated by the standard 2D rotation (cos, sin of the angle) and shifted
                        ' to the centre.
                        X1 = RadX * Math.Cos(beta)
                        Y1 = RadY * Math.Sin(beta)
                        newX = (temp.X + X1 * sgX - Y1 * sgY)
                        newY = (temp.Y + X1 * sgY + Y1 * sgX)
                        oRange.Canvas.MoveTo(newX * CMillToTwipX, newY * CMillToTwipY, XLSX_ARROWTYPE.XLSX_ARROWTYPE_NONE)
                        While beta < TwoPI
                            oRange.Canvas.LineTo(newX * CMillToTwipX, newY * CMillToTwipY, PenStyle, PenWidth, PenColor, , XLSX_ARROWTYPE.XLSX_ARROWTYPE_NONE)
                            beta = beta + Delta
                            X1 = RadX * Math.Cos(beta)
                            Y1 = RadY * Math.Sin(beta)
                            newX = (temp.X + X1 * sgX - Y1 * sgY)
                            newY = (temp.Y + X1 * sgY + Y1 * sgX)

                            ' When the step passes 2π, one more segment goes to the 2π point,
                            ' which equals the start point, so the outline closes.
                            If beta >= TwoPI Then
                                X1 = RadX * Math.Cos(TwoPI)
                                Y1 = RadY * Math.Sin(TwoPI)
                                newX = (temp.X + X1 * sgX - Y1 * sgY)
                                newY = (temp.Y + X1 * sgY + Y1 * sgX)
                                oRange.Canvas.LineTo(newX * CMillToTwipX, newY * CMillToTwipY, PenStyle, PenWidth, PenColor, , XLSX_ARROWTYPE.XLSX_ARROWTYPE_NONE)
                            End If
                        End While
                    End If

                End If

                'Background
                If cObject.BackColorIndex <> -1 Then 'Transparent
                    ' The fill is issued after the outline on the same canvas and only when a
                    ' background colour is set.
                    oRange.Canvas.FillColor(retColor(cObject.BackColorIndex), False)
                End If

            End If

            'TextBox
            If cObject.FlagTextBoxShow Then
                ' The text box is drawn last, on top of the shape, whether or not alpha blending
                ' suppressed the outline and fill.
                VBReportDrawText(ColObject, RowObject, cObject, EnumObjectSelect.mm_Ellipse, Xorg, Yorg, Index, PicNum)
            End If

        End With
        oRange = Nothing
    End Sub

    ''' <summary>
    ''' Draws a rectangle object: a library rectangle when unrotated, otherwise four edges through
    ''' the rotated corner points, then the fill and optional text box.
    ''' </summary>
    Private Sub VBReportDrawRect(ByVal ColObject As Integer, ByVal RowObject As Integer, ByVal cObject As cRect, ByVal Xorg As Single, ByVal Yorg As Single, ByVal Index As Integer, ByVal PicNum As Integer)
        Dim Margin As Single
        Dim PenColor As Integer
        Dim PenStyle As Integer
        Dim PenWidth As Integer

        Dim X As Single, Y As Single, Width As Single, Height As Single
        PenColor = retColor(cObject.LineColorIndex)

        If cObject.PenStyle = cPenStyle.mm_PS_NULL Then
            PenColor = retColor(cObject.BackColorIndex)
        End If
        PenStyle = GetVBReportPenStyle(cObject)

        PenWidth = retLineWeight(cObject.LineWeightIndex) * CPointToTwip

        X = Xorg + cObject.PX1 * CPixelToMillX
        Y = Yorg + cObject.PY1 * CPixelToMillY
        Width = (cObject.PX2 - cObject.PX1) * CPixelToMillX
        Height = (cObject.PY2 - cObject.PY1) * CPixelToMillY

        If cObject.FlagTextBoxShow Then
            Margin = 0
            X = X - Margin
            Width = Width + Margin * 2
            Y = Y - Margin
            Height = Height + Margin * 2
        End If

        PreviewObjectPositioning(Index, X, Y, Width, Height, True, PicNum)

        Dim oRange As XlsxReport.IXlsCell
        Dim Xtemp, Ytemp As Single
        Dim pntPoint() As System.Drawing.PointF
        Dim i As Integer
        Dim NewX, NewY As Single

        With cPrinterSetting.PrintPreviewForm.XlsxReport1

            oRange = .Pos(ColObject, RowObject, ColObject, RowObject)
            'background 
            If cObject.FlagAlphaBlend = False Then
                ' As with the ellipse, nothing is outlined only when the fill is transparent and
                ' the pen is null.
                If cObject.BackColorIndex <> -1 Or cObject.PenStyle <> cPenStyle.mm_PS_NULL Then
                    If cObject.rotation = 0 Then
                        oRange.Canvas.Shape(X * CMillToTwipX, Y * CMillToTwipY, Width * CMillToTwipX, Height * CMillToTwipY, XLSX_SHAPETYPE.XLSX_SHAPETYPE_RECTANGLE, PenStyle, PenWidth, PenColor, , ,)
                    Else
                        ' Four corner slots, indices 0 to 3, are filled by GetRotatedRectPoint in
                        ' pixel units relative to the page origin.
                        ReDim pntPoint(3)
                        GetRotatedRectPoint(cObject, 0, 0, 1, cObject.rotation, pntPoint)
                        NewX = Xorg + pntPoint(0).X * CPixelToMillX
                        NewY = Yorg + pntPoint(0).Y * CPixelToMillY

                        ' Xtemp/Ytemp keep the previous corner, so each edge can be reported to
                        ' PreviewObjectPositioning as a start and end point.
                        Xtemp = NewX
                        Ytemp = NewY
                        PreviewObjectPositioning(Index, NewX, NewY, 0, 0, False, PicNum)

                        oRange.Canvas.MoveTo(NewX * CMillToTwipX, NewY * CMillToTwipY, XLSX_ARROWTYPE.XLSX_ARROWTYPE_NONE)

                        ' Edges run from corner 0 to 1, 1 to 2 and 2 to 3; the edge from 3 back to
                        ' 0 is drawn after the loop.
                        For i = 1 To GetUbound(pntPoint, 0)
                            NewX = Xorg + pntPoint(i).X * CPixelToMillX
                            NewY = Yorg + pntPoint(i).Y * CPixelToMillY
                            PreviewObjectPositioning(Index, Xtemp, Ytemp, NewX, NewY, False, PicNum)
                            Xtemp = NewX
                            Ytemp = NewY
                            oRange.Canvas.LineTo(NewX * CMillToTwipX, NewY * CMillToTwipY, PenStyle, PenWidth, PenColor, , XLSX_ARROWTYPE.XLSX_ARROWTYPE_NONE)
                        Next i

                        ' Closing edge returns to corner 0 so the outline forms a closed
                        ' quadrilateral.
                        NewX = Xorg + pntPoint(0).X * CPixelToMillX
                        NewY = Yorg + pntPoint(0).Y * CPixelToMillY
                        PreviewObjectPositioning(Index, Xtemp, Ytemp, NewX, NewY, False, PicNum)

                        oRange.Canvas.LineTo(NewX * CMillToTwipX, NewY * CMillToTwipY, PenStyle, PenWidth, PenColor, , XLSX_ARROWTYPE.XLSX_ARROWTYPE_NONE)
                    End If
                End If

                If cObject.BackColorIndex <> -1 Then
                    oRange.Canvas.FillColor(retColor(cObject.BackColorIndex), False)
                End If
            End If

            If cObject.FlagTextBoxShow Then 'Draw textbox
                VBReportDrawText(ColObject, RowObject, cObject, EnumObjectSelect.mm_Rect, Xorg, Yorg, Index, PicNum)
            End If
        End With

        oRange = Nothing
    End Sub

    ''' <summary>
    ''' Draws a double bracket shape, passing a corner size computed from the object's pixel box to
    ''' the canvas shape call.
    ''' </summary>
    Private Sub VBReportDrawBrackets(ByVal ColObject As Integer, ByVal RowObject As Integer, ByVal cObject As cRect, ByVal Xorg As Single, ByVal Yorg As Single, ByVal Index As Integer, ByVal PicNum As Integer)
        Dim Margin As Single
        Dim PenColor As Integer
        Dim PenStyle As Integer
        Dim PenWidth As Integer

        Dim X As Single, Y As Single, Width As Single, Height As Single
        PenColor = retColor(cObject.LineColorIndex)

        If cObject.PenStyle = cPenStyle.mm_PS_NULL Then
            PenColor = retColor(cObject.BackColorIndex)
        End If
        PenStyle = GetVBReportPenStyle(cObject)

        PenWidth = retLineWeight(cObject.LineWeightIndex) * CPointToTwip

        X = Xorg + cObject.PX1 * CPixelToMillX
        Y = Yorg + cObject.PY1 * CPixelToMillY
        Width = (cObject.PX2 - cObject.PX1) * CPixelToMillX
        Height = (cObject.PY2 - cObject.PY1) * CPixelToMillY

        ' Only the horizontal extent is widened by the margin for this shape; Y and Height stay as
        ' computed.
        If cObject.FlagTextBoxShow Then
            Margin = 0
            X = X - Margin
            Width = Width + Margin * 2

        End If

        PreviewObjectPositioning(Index, X, Y, Width, Height, True, PicNum)

        Dim R As Integer

        'Ratio
        R = GetR(cObject.PX1, cObject.PY1, cObject.PX2, cObject.PY2) * CPixelToTwipY
        Dim oRange As XlsxReport.IXlsCell
        With cPrinterSetting.PrintPreviewForm.XlsxReport1
            oRange = .Pos(ColObject, RowObject, ColObject, RowObject)
            'Draw the crampon
            If cObject.BackColorIndex <> -1 Or cObject.PenStyle <> cPenStyle.mm_PS_NULL Then
                ' R is passed as the final Shape argument together with the bracket shape type.
                oRange.Canvas.Shape(X * CMillToTwipX, Y * CMillToTwipY, Width * CMillToTwipX, Height * CMillToTwipY, XLSX_SHAPETYPE.XLSX_SHAPETYPE_BRACKET, PenStyle, PenWidth, PenColor, , , R)
            End If
            'fill color
            If cObject.BackColorIndex <> -1 Then
                oRange.Canvas.FillColor(retColor(cObject.BackColorIndex), False)
            End If

            'Draw Text
            If cObject.FlagTextBoxShow Then
                VBReportDrawText(ColObject, RowObject, cObject, EnumObjectSelect.mm_Brackets, Xorg, Yorg, Index, PicNum)
            End If

        End With

        oRange = Nothing
    End Sub

    ''' <summary>
    ''' Draws a left bracket; when a text box is shown with a background, it also fills a rectangle
    ''' from the bracket's right edge to the text box's right edge.
    ''' </summary>
    Private Sub VBReportDrawLeftBracket(ByVal ColObject As Integer, ByVal RowObject As Integer, ByVal cObject As cRect, ByVal Xorg As Single, ByVal Yorg As Single, ByVal Index As Integer, ByVal PicNum As Integer)
        Dim Margin As Single
        Dim PenColor As Integer
        Dim PenStyle As Integer
        Dim PenWidth As Integer

        Dim X As Single, Y As Single, Width As Single, Height As Single
        PenColor = retColor(cObject.LineColorIndex)

        If cObject.PenStyle = cPenStyle.mm_PS_NULL Then
            PenColor = retColor(cObject.BackColorIndex)
        End If
        PenStyle = GetVBReportPenStyle(cObject)
        PenWidth = retLineWeight(cObject.LineWeightIndex) * CPointToTwip

        X = Xorg + cObject.PX1 * CPixelToMillX
        Y = Yorg + cObject.PY1 * CPixelToMillY
        Width = (cObject.PX2 - cObject.PX1) * CPixelToMillX
        Height = (cObject.PY2 - cObject.PY1) * CPixelToMillY

        If cObject.FlagTextBoxShow Then
            Margin = 0
            X = X - Margin
            Width = Width + Margin * 2
        End If

        PreviewObjectPositioning(Index, X, Y, Width, Height, True, PicNum)

        Dim R As Integer


        ' The corner size for a left bracket depends only on the vertical extent PY1 to PY2.
        R = GetLeftR(cObject.PY1, cObject.PY2) * CPixelToTwipY
        Dim oRange As XlsxReport.IXlsCell
        With cPrinterSetting.PrintPreviewForm.XlsxReport1

            oRange = .Pos(ColObject, RowObject, ColObject, RowObject)
            'Draw the crampon
            If cObject.BackColorIndex <> -1 Or cObject.PenStyle <> cPenStyle.mm_PS_NULL Then
                oRange.Canvas.Shape(X * CMillToTwipX, Y * CMillToTwipY, Width * CMillToTwipX, Height * CMillToTwipY, XLSX_SHAPETYPE.XLSX_SHAPETYPE_LEFTBRACKET, PenStyle, PenWidth, PenColor, , , R)
            End If

            'Drawing textbox if it has
            If cObject.FlagTextBoxShow And cObject.BackColorIndex <> -1 Then
                ' This branch needs both a shown text box and a non-transparent background; the
                ' bracket itself is filled first.
                oRange.Canvas.FillColor(retColor(cObject.BackColorIndex), False)

                ' The backing rectangle starts 2 pixels left of PX2 so it overlaps the bracket:
                ' for PX2 = 100 and TX2 = 180 it spans pixels 98 to 180, which is 82 pixels wide.
                X = Xorg + (cObject.PX2 - 2) * CPixelToMillX
                Y = Yorg + (cObject.PY1) * CPixelToMillY
                Width = (cObject.TX2 - (cObject.PX2 - 2)) * CPixelToMillX
                Height = (cObject.PY2 - cObject.PY1) * CPixelToMillY

                PreviewObjectPositioning(Index, X, Y, Width, Height, True, PicNum)

                ' The rectangle is outlined at width 1 in the background colour and then filled,
                ' so it shows as one solid block.
                oRange.Canvas.Shape(X * CMillToTwipX, Y * CMillToTwipY, Width * CMillToTwipX, Height * CMillToTwipY, XLSX_SHAPETYPE.XLSX_SHAPETYPE_RECTANGLE, XlsxReport.XLSX_SHAPELINESTYLE.XLSX_SHAPELINESTYLE_SINGLE, 1, retColor(cObject.BackColorIndex))
                oRange.Canvas.FillColor(retColor(cObject.BackColorIndex), False)

            ElseIf cObject.FlagTextBoxShow = False And cObject.BackColorIndex <> -1 Then
                ' Without a text box, only the bracket itself is filled.
                oRange.Canvas.FillColor(retColor(cObject.BackColorIndex), False)
            End If

            If cObject.FlagTextBoxShow Then
                VBReportDrawText(ColObject, RowObject, cObject, EnumObjectSelect.mm_LeftBracket, Xorg, Yorg, Index, PicNum)
            End If
        End With

        oRange = Nothing
    End Sub

    ''' <summary>
    ''' Draws a left curly brace; its shape, fill and text steps follow the double bracket routine,
    ''' with the corner size from GetR.
    ''' </summary>
    Private Sub VBReportDrawCurlyBrace(ByVal ColObject As Integer, ByVal RowObject As Integer, ByVal cObject As cRect, ByVal Xorg As Single, ByVal Yorg As Single, ByVal Index As Integer, ByVal PicNum As Integer)
        Dim Margin As Single
        Dim PenColor As Integer
        Dim PenStyle As Integer
        Dim PenWidth As Integer

        Dim X As Single, Y As Single, Width As Single, Height As Single
        PenColor = retColor(cObject.LineColorIndex)

        If cObject.PenStyle = cPenStyle.mm_PS_NULL Then
            PenColor = retColor(cObject.BackColorIndex)
        End If
        PenStyle = GetVBReportPenStyle(cObject)
        PenWidth = retLineWeight(cObject.LineWeightIndex) * CPointToTwip

        X = Xorg + cObject.PX1 * CPixelToMillX
        Y = Yorg + cObject.PY1 * CPixelToMillY
        Width = (cObject.PX2 - cObject.PX1) * CPixelToMillX
        Height = (cObject.PY2 - cObject.PY1) * CPixelToMillY

        If cObject.FlagTextBoxShow Then
            Margin = 0
            X = X - Margin
            Width = Width + Margin * 2
        End If

        PreviewObjectPositioning(Index, X, Y, Width, Height, True, PicNum)

        Dim R As Integer


        R = GetR(cObject.PX1, cObject.PY1, cObject.PX2, cObject.PY2) * CPixelToTwipY

        Dim oRange As XlsxReport.IXlsCell
        With cPrinterSetting.PrintPreviewForm.XlsxReport1

            oRange = .Pos(ColObject, RowObject, ColObject, RowObject)
            'Draw the crampon
            If cObject.BackColorIndex <> -1 Or cObject.PenStyle <> cPenStyle.mm_PS_NULL Then
                oRange.Canvas.Shape(X * CMillToTwipX, Y * CMillToTwipY, Width * CMillToTwipX, Height * CMillToTwipY, XLSX_SHAPETYPE.XLSX_SHAPETYPE_LEFTCURLYBRACE, PenStyle, PenWidth, PenColor, , , R)
            End If
            'Fill color
            If cObject.BackColorIndex <> -1 Then
                oRange.Canvas.FillColor(retColor(cObject.BackColorIndex), False)
            End If

            'Drawing textbox if it has
            If cObject.FlagTextBoxShow Then
                VBReportDrawText(ColObject, RowObject, cObject, EnumObjectSelect.mm_CurlyBrace, Xorg, Yorg, Index, PicNum)
            End If
        End With

        oRange = Nothing
    End Sub

    ''' <summary>
    ''' Scales a metafile box (pw, ph) by screen resolution and returns the ratios it used in
    ''' ratioX/ratioY, with FlagDPI set, all through ByRef.
    ''' </summary>
    Public Sub MetaFileSizeAdjust(ByRef pw As Single, ByRef ph As Single, ByRef ratioX As Single, ByRef ratioY As Single, ByRef FlagDPI As Boolean)
        Dim ScreenResolution, DesktopHandle, DC As Integer
        Dim WidthMM As Integer, ScreenWidth As Integer
        Dim ScreenHeight, HeightMM As Integer
        Dim FlagNormal As Boolean

        FlagNormal = IsDPINormal(ratioX, ratioY)

        Dim VerticalSize As Integer = SystemInformation.PrimaryMonitorSize.Width
        Dim g As Graphics
        ' Screen DPI is read from a Graphics object on the album page panel, which is disposed
        ' right after the read.
        g = frmAlbum.PageBackPanel.CreateGraphics
        ScreenResolution = g.DpiX
        g.Dispose()

        'new code for multiple monitor
        DesktopHandle = GetDesktopWindow()

        ' The desktop device context is obtained here and released once the physical sizes and the
        ' resolution have been read.
        DC = GetDC(DesktopHandle)
        ' Index 4 is HORZSIZE and index 6 is VERTSIZE, both physical sizes in millimetres.
        WidthMM = GetDeviceCaps(DC, 4)
        HeightMM = GetDeviceCaps(DC, 6)

        GetResolution(ScreenWidth, ScreenHeight)
        ReleaseDC(DesktopHandle, DC)

        ' FlagDPI is set on every call, which tells the caller that the ratios are valid for
        ' undoing the scale.
        FlagDPI = True
        ' Incoming ratios are percentages: 125 becomes 1.25.
        ratioX = ratioX / 100
        ratioY = ratioY / 100
        ' Above 96 DPI the box is divided by the ratio: pw = 100 with ratioX = 1.25 gives 80.
        If ScreenResolution > 96 Then
            pw = pw * (1 / ratioX)
            ph = ph * (1 / ratioY)
        Else
            ' Here / is floating-point division. WidthMM is the width in millimetres from
            ' GetDeviceCaps, and dividing it by 25.4 gives inches. For ScreenWidth = 1920 and
            ' WidthMM = 508, that is 1920 / 20 = 96 per inch, and at 96 DPI ratioX = 1.0.
            ratioX = ScreenWidth / (WidthMM / 25.4) / ScreenResolution
            ratioY = ScreenHeight / (HeightMM / 25.4) / ScreenResolution

            ' At or below 96 DPI the box is multiplied by the ratio just computed, which is 1.0
            ' when pixels per inch match the reported DPI.
            pw = pw * ratioX
            ph = ph * ratioY
        End If
    End Sub

    ''' <summary>
    ''' Draws a clip picture (bitmap or enhanced metafile) from the album's clip folder into its
    ''' box, then an optional rectangular frame.
    ''' </summary>
    Private Sub VBReportDrawPic(ByVal ColObject As Integer, ByVal RowObject As Integer, ByVal cObject As cClipPic, ByVal Xorg As Single, ByVal Yorg As Single, ByVal Index As Integer, ByVal PicNum As Integer)
        Dim PenColor As Integer
        Dim PenStyle As Integer
        Dim PenWidth As Integer
        Dim FileName As String
        Dim X As Single, Y As Single, Width As Single, Height As Single
        Dim hBitMap, hMetaFile As Integer
        Dim refPic As stdole.IPictureDisp
        Dim Inner_w As Single
        Dim Inner_h As Single
        Dim FlagDPI As Boolean

        With cObject
            ' An object whose Index is 1 is skipped entirely: no picture, no frame and no
            ' positioning entry.
            If .Index = 1 Then Exit Sub

            X = Xorg + .PX1 * CPixelToMillX
            Y = Yorg + .PY1 * CPixelToMillY

            If cObject.PicType = EnumPicType.MM_Bitmap Then
                Width = (.pX2 - .PX1) * CPixelToMillX
                Height = (.pY2 - .PY1) * CPixelToMillY
            Else
                ' Metafiles start from the same pixel box, but the background-board location and
                ' the DPI adjustment below may replace it.
                Width = (.pX2 - .PX1) * CPixelToMillX
                Height = (.pY2 - .PY1) * CPixelToMillY

                Dim RetVal3 As Integer
                Dim tempSX1 As Single
                Dim tempSY1 As Single
                Dim tempSX2 As Single
                Dim tempSY2 As Single

                'Note : record the paper size of the first page
                'Bug : in the page value changed in the pre-defined table
                'in the last page of album - saving in the vbr file
                RetVal3 = GetOrgPaperSize()
                ' When the album board location is found, the returned coordinates already include
                ' the origin and replace X, Y, Width and Height.
                If GetAlbumBKBoardLocation(PicNum, cObject, tempSX1, tempSY1, tempSX2, tempSY2, Xorg, Yorg, CPixelToMillX, RetVal3) = True Then
                    X = tempSX1
                    Y = tempSY1
                    Width = tempSX2 - tempSX1
                    Height = tempSY2 - tempSY1
                End If
                ' Width and Height are rescaled in place; Inner_w/Inner_h receive the ratios and
                ' FlagDPI is set, and these are used only for the frame at the end.
                MetaFileSizeAdjust(Width, Height, Inner_w, Inner_h, FlagDPI)
            End If


            FileName = .FileName
            PenColor = retColor(.LineColorIndex)
            PenStyle = GetVBReportPenStyle(cObject)
            PenWidth = retLineWeight(.LineWeightIndex) * CPointToTwip

        End With

        Dim PNGFilePath As String

        ' Path is the album data folder, then the clip folder, then the object's file name, joined
        ' with no separator added here.
        PNGFilePath = m_AlbumDataFolderPath & ClipFolder & FileName
        ' A missing file ends the routine before positioning, so neither the picture nor its frame
        ' is drawn.
        If System.IO.File.Exists(PNGFilePath) = False Then Exit Sub

        PreviewObjectPositioning(Index, X, Y, Width, Height, True, PicNum)

        If cObject.PicType = EnumPicType.MM_Bitmap Then

            ' A zero handle means no bitmap was loaded, and the picture step is skipped while the
            ' frame can still be drawn.
            hBitMap = GetClipBmp(FileName)
            If hBitMap <> 0 Then

                refPic = CreateOLEPictureFromHandle(hBitMap, EnumPicType.MM_Bitmap)
                If Not (refPic Is Nothing) Then
                    With cPrinterSetting.PrintPreviewForm
                        Dim oRange As XlsxReport.IXlsCell

                        oRange = .XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject)

                        ' Coordinates are converted to twips and rounded by CInt; the picture is
                        ' stretched to the computed box.
                        oRange.Canvas.Draw(refPic, CInt(X * CMillToTwipX), CInt(Y * CMillToTwipY), CInt(Width * CMillToTwipX), CInt(Height * CMillToTwipY), True)
                    End With
                End If
                refPic = Nothing
            End If
        Else
            hMetaFile = GetClipEmf(FileName)
            If hMetaFile <> 0 Then
                ' The metafile handle passes through GetClippedEMFHandle before it is wrapped as
                ' an OLE picture.
                refPic = CreateOLEPictureFromHandle(GetClippedEMFHandle(hMetaFile), EnumPicType.MM_EnhMetaFile)
                If Not (refPic Is Nothing) Then
                    With cPrinterSetting.PrintPreviewForm
                        Dim oRange As XlsxReport.IXlsCell

                        oRange = .XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject)
                        oRange.Canvas.Draw(refPic, CInt(X * CMillToTwipX), CInt(Y * CMillToTwipY), CInt(Width * CMillToTwipX), CInt(Height * CMillToTwipY), True)
                    End With
                End If
                refPic = Nothing
            End If
        End If

        'Draw the framework if the shape has
        If cObject.PenStyle <> cPenStyle.mm_PS_NULL Then
            Dim oRange As XlsxReport.IXlsCell

            oRange = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(ColObject, RowObject, ColObject, RowObject)

            ' FlagDPI is only set on the metafile path, where Width/Height are divided by the
            ' returned ratios; at or below 96 DPI this reverses the multiplication, e.g. 120 × 1.2
            ' = 144, then 144 / 1.2 = 120.
            If FlagDPI = True Then
                Width = Width / Inner_w
                Height = Height / Inner_h
            End If

            ' The frame is drawn only when the pen is not null, as a plain rectangle using the
            ' object's line colour, style and weight.
            oRange.Canvas.Shape(CInt(X * CMillToTwipX), CInt(Y * CMillToTwipY), CInt(Width * CMillToTwipX), CInt(Height * CMillToTwipY), XLSX_SHAPETYPE.XLSX_SHAPETYPE_RECTANGLE, PenStyle, PenWidth, PenColor, , ,)
            oRange = Nothing
        End If
    End Sub
#End Region

End Module
