' Renders album titles, headers, footers and comments into single cells of XlsxReport1 on the
' print preview form. Each cell gets a plain string, RTF drawn by DrawRTFText, or, for titles with
' a circled picture number, text plus an outline shape. Comment cells can also get horizontal
' ruled lines that step around the rectangle reported by GetMamezuMeasureSize. The Draw*RTFText
' entry points first convert any stored RTF to plain text and write it back to the matching
' cPublicVar text array, then choose the output by vbReportOutPut mode: Excel save writes cell
' strings, other modes draw RTF when an entry exists. The em* jagged arrays hold per-tab, per-page
' layout values; InitializeExcelVar and then SetExcelArray for each tab must size them before
' SetExcelVar or GetExcelVar, and EraseExcelVar releases them.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing

Imports System.Runtime.InteropServices
Imports XlsxReport

Partial Module cPrintPreviewEx
    ''' <summary>
    ''' Adash and Bdash form a linear correction, Adash * width + Bdash, added to the column-scaled
    ''' width in DrawComment. The early tmpHWd and the later TCW rescale use the same formula, so
    ''' changing them moves both the rule ends and the width passed to the Mamezu size query.
    ''' </summary>
    Public Const Adash As Double = -0.003785141
    Public Const Bdash As Double = 0.070303366

    ''' <summary>
    ''' Draws the comment's RTF into the cell first, then, when tmpFlagKeisenShow is set, adds
    ''' horizontal rules one text line apart on the cell canvas. Rules are spaced by the comment
    ''' font size plus 7%, start 3 points in from the left and stop 3 points plus 30 twips short of
    ''' the right edge. When the Mamezu rectangle applies, rows level with or below its top are
    ''' shortened or split around it.
    ''' </summary>
    Private Sub DrawComment(ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal TCW As Single, ByVal CmH As Single, ByVal PageNum As Integer, ByVal IntWk As Integer, ByVal tmpFlagKeisenShow As Boolean)
        Dim tmpHWd As Single
        Dim tmpHHt As Single
        Dim tmpFontName As String
        Dim tmpFontSize As Double
        Dim tmpCommentRows As Single
        Dim tmpDes As Double
        Dim sBottom As Single
        Dim sRight As Integer
        Dim pRc As cPrinterSetting.RectFEx
        Dim t As Integer
        Dim MamezuAlign As cAlbumMamezuArray.MamezuAlignH
        Dim MamezuType As cAlbumMamezuArray.MamezuType
        Dim level As Integer
        Dim color As Integer

        Dim style As XLSX_SHAPELINESTYLE

        Dim sb As Single
        ' sb goes to GetVBReportKeisenStyle2 together with the page, and is then passed as the
        ' same argument to every LineTo below, so line style and that value come from one call.
        style = cAlbum1.GetVBReportKeisenStyle2(PageNum, sb, True)
        color = RGB(0, 0, 0)
        DrawRTFText(CellCol, CellRow, TCW, CmH, PageNum, IntWk, cPublicVar.TextBoxType.CommentType)

        ' tmpHWd and tmpHHt hold the scaled cell size before the early exit; they are consumed
        ' only by the Mamezu size and visibility calls further down.
        tmpHWd = Int(TCW / ColPoint) * ColFactor + (Adash * TCW + Bdash)

        tmpHHt = CmH / RowPoint * RowFactor

        ' Without rules, the RTF text drawn above is the whole output.
        If tmpFlagKeisenShow = False Then Exit Sub

        If (1) Then

            Dim FontIndex As Integer
            FontIndex = cPageAttribute.GetCommentFontName(PageNum)
            tmpFontName = GetFontNameArray(FontIndex)
            tmpFontSize = cPageAttribute.GetCommentFontSize(PageNum)
            ' Line pitch in twips is font size times CPointToTwip times 1.07; for example, if size
            ' times CPointToTwip were 210, rows would sit every 224.7 twips.
            tmpCommentRows = tmpFontSize * CPointToTwip * (107 / 100)

            sRight += 30

            ' tmpDes is a 3-point inset used at both ends of each rule and as the gap kept beside
            ' the Mamezu rectangle.
            tmpDes = 3 * CPointToTwip

            '2012/08/28
            TCW = Int(TCW / ColPoint) * ColFactor + (Adash * TCW + Bdash)
            ' TCW and CmH are rescaled with the same formulas as tmpHWd and tmpHHt and then turned
            ' into twips; sRight ends 30 twips short of the scaled width, so each full rule ends
            ' tmpDes plus 30 twips inside the cell.
            CmH = CmH / RowPoint * RowFactor

            '2012/08/16
            'TCWをTwipに変換する
            sRight = TCW * CMillToTwipX - 30

            sBottom = CmH * CMillToTwipY

            ' t is the height the rule count is taken from, in twips, with the scaling already
            ' applied to CmH.
            t = sBottom

            ' All drawing goes to the canvas of the one cell (CellCol, CellRow), so x and y below
            ' are twips measured within that cell.
            Dim xlsx As IXlsCanvas = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow).Canvas

            Dim tmp As Integer

            ' Full-width rules are used when Mamezu display is off either for the picture page
            ' behind IntWk or for this entry in MamezuShowArray; the rectangle matters only when
            ' both are on.
            If cPageAttribute.GetMamezuShow(cPageAttribute.GetPicPageNum(IntWk)) = False Or cAlbumMamezuArray.MamezuShowArray(IntWk) = False Then

                ' Count of whole line pitches fitting in the height, truncated by Int: t = 1000
                ' with pitch 224.7 gives 4 rules, at 224.7, 449.4, 674.1 and 898.8. A pitch larger
                ' than t gives 0 and no rule.
                tmp = Int(t / tmpCommentRows)

                ' In step-by-step input mode only even levels get a rule, so rules are two pitches
                ' apart; with tmp = 4 that leaves levels 2 and 4.
                If cPublicVar.m_FlagStepByStepInput = False Then
                    For level = 1 To tmp
                        Dim x As Double = tmpDes
                        Dim y As Double = tmpCommentRows * (level)
                        Dim w As Double = sRight - tmpDes
                        xlsx.MoveTo(x, y)
                        ' MoveTo sets the start point and LineTo draws from it to (w, y), so each
                        ' rule is this pair of calls at one y.
                        xlsx.LineTo(w, y, style, sb, color)
                    Next level
                Else
                    For level = 2 To tmp Step 2
                        Dim x As Double = tmpDes
                        Dim y As Double = tmpCommentRows * (level)
                        Dim w As Double = sRight - tmpDes
                        xlsx.MoveTo(x, y)
                        xlsx.LineTo(w, y, style, sb, color)
                    Next level
                End If

            Else 'cPageAttribute.GetMamezuShow(cPageAttribute.GetPicPageNum(IntWk)) = True

                Dim MaxBottomIndex As Integer

                Dim tmpRc As System.Drawing.SizeF
                ' MaxBottomIndex is handed to GetRealFolderPageSize before GetAlbumCommentSize and
                ' GetMamezuType use it, and the call is repeated after GetMamezuMeasureSize before
                ' the index is reused.
                GetRealFolderPageSize(MaxBottomIndex)
                GetAlbumCommentSize(PageNum, tmpRc, MaxBottomIndex, False)
                ' The Mamezu branch runs only when the comment area is at least 30 in both width
                ' and height; a smaller area falls to plain full-width rules at the end.
                If tmpRc.Width >= 30 And tmpRc.Height >= 30 Then
                    ' The scaled cell size tmpHWd/tmpHHt goes to GetMamezuMeasureSize with pRc;
                    ' pRc is read in millimetres right after this.
                    cPrintAttr.GetMamezuMeasureSize(cPageAttribute.GetPicPageNum(IntWk), tmpHWd, tmpHHt, pRc)
                    '2010/04/26
                    GetRealFolderPageSize(MaxBottomIndex)

                    ' When rules under the Mamezu are not to show, the rectangle's height is taken
                    ' off the usable height before counting rows. This reads pRc.sheight in
                    ' millimetres, so it must stay ahead of the conversion to twips below.
                    If cPrintAttr.IsKeisenUnderMamezuVisibleForPrint(IntWk, tmpHWd, pRc) = False Then
                        tmp = Int((t - pRc.sheight * CMillToTwipY) / tmpCommentRows)
                    Else
                        tmp = Int(t / tmpCommentRows)
                    End If
                    ' From here pRc is in twips, the same units as x, y and sRight, so the
                    ' comparisons in the loops match.
                    pRc.sLeft = pRc.sLeft * CMillToTwipX
                    pRc.sTop_Renamed = pRc.sTop_Renamed * CMillToTwipY
                    pRc.sWidth = pRc.sWidth * CMillToTwipX
                    pRc.sheight = pRc.sheight * CMillToTwipY

                    MamezuType = cAlbumLayout.GetMamezuType(PageNum, MaxBottomIndex)
                    MamezuAlign = cPageAttribute.GetMamezuAlignH(PageNum)

                    If cPublicVar.m_FlagStepByStepInput = False Then
                        For level = 1 To tmp
                            Dim x As Double = tmpDes
                            Dim y As Double = tmpCommentRows * (level)
                            Dim w As Double = sRight - tmpDes
                            ' Rows above the rectangle's top get full-width rules. Rows at or
                            ' below it are drawn only when the type is not MM_Type1, clipped by
                            ' alignment: a left-aligned rectangle starts the rule tmpDes past its
                            ' right edge, a right-aligned one ends it tmpDes before its left edge.
                            ' Centred draws the pieces on either side when each has positive
                            ' length; MM_Type1 or any other alignment leaves those rows empty.
                            If y >= pRc.sTop_Renamed Then
                                If MamezuType <> cAlbumMamezuArray.MamezuType.MM_Type1 Then

                                    Select Case MamezuAlign
                                        Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuLeft
                                            x = pRc.sLeft + pRc.sWidth + tmpDes
                                            xlsx.MoveTo(x, y)
                                            xlsx.LineTo(w, y, style, sb, color)
                                        Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuRight
                                            w = pRc.sLeft - tmpDes
                                            xlsx.MoveTo(x, y)
                                            xlsx.LineTo(w, y, style, sb, color)
                                        ' The left piece runs up to pRc.sLeft with no gap; either
                                        ' piece is skipped when the rectangle leaves no room, e.g.
                                        ' pRc.sLeft at or left of tmpDes.
                                        Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuCenter
                                            w = pRc.sLeft
                                            If w > x Then
                                                xlsx.MoveTo(x, y)
                                                xlsx.LineTo(w, y, style, sb, color)
                                            End If
                                            x = pRc.sLeft + pRc.sWidth + tmpDes
                                            w = sRight - tmpDes
                                            If w > x Then
                                                xlsx.MoveTo(x, y)
                                                xlsx.LineTo(w, y, style, sb, color)
                                            End If
                                    End Select
                                End If
                            Else
                                xlsx.MoveTo(x, y)
                                xlsx.LineTo(w, y, style, sb, color)
                            End If
                        Next level
                    Else
                        ' Same clipping as above, applied only to even levels as in step-by-step
                        ' input mode.
                        For level = 2 To tmp Step 2

                            Dim x As Double = tmpDes
                            Dim y As Double = tmpCommentRows * (level)
                            Dim w As Double = sRight - tmpDes
                            If y >= pRc.sTop_Renamed Then
                                If MamezuType <> cAlbumMamezuArray.MamezuType.MM_Type1 Then

                                    Select Case MamezuAlign
                                        Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuLeft
                                            x = pRc.sLeft + pRc.sWidth + tmpDes
                                            xlsx.MoveTo(x, y)
                                            xlsx.LineTo(w, y, style, sb, color)
                                        Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuRight
                                            w = pRc.sLeft - tmpDes
                                            xlsx.MoveTo(x, y)
                                            xlsx.LineTo(w, y, style, sb, color)
                                        Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuCenter
                                            w = pRc.sLeft
                                            If w > x Then
                                                xlsx.MoveTo(x, y)
                                                xlsx.LineTo(w, y, style, sb, color)
                                            End If
                                            x = pRc.sLeft + pRc.sWidth + tmpDes
                                            w = sRight - tmpDes
                                            If w > x Then
                                                xlsx.MoveTo(x, y)
                                                xlsx.LineTo(w, y, style, sb, color)
                                            End If
                                    End Select
                                End If
                            Else
                                xlsx.MoveTo(x, y)
                                xlsx.LineTo(w, y, style, sb, color)
                            End If
                        Next level
                    End If

                Else

                    ' Comment area too small for the Mamezu handling: full-width rules, with the
                    ' same all-levels or even-levels choice as elsewhere.
                    tmp = Int(t / tmpCommentRows)

                    If cPublicVar.m_FlagStepByStepInput = False Then
                        For level = 1 To tmp
                            Dim x As Double = tmpDes
                            Dim y As Double = tmpCommentRows * (level)
                            Dim w As Double = sRight - tmpDes
                            xlsx.MoveTo(x, y)
                            xlsx.LineTo(w, y, style, sb, color)
                        Next level
                    Else
                        For level = 2 To tmp Step 2
                            Dim x As Double = tmpDes
                            Dim y As Double = tmpCommentRows * (level)
                            Dim w As Double = sRight - tmpDes
                            xlsx.MoveTo(x, y)
                            xlsx.LineTo(w, y, style, sb, color)
                        Next level
                    End If
                End If
            End If
            xlsx = Nothing
        End If
    End Sub

    '2011/12/13
    '2012/08/07
    Private Sub DrawTitleRoundNumber(ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal IntWk As Integer, _
                                     ByVal PageNum As Integer, _
                                     ByVal TCW As Single, ByVal TcH As Single)
        ' Draws a title as optional left text, a picture number inside an outline shape, and
        ' optional right text, left to right in one cell. Text is measured in pixels through a
        ' Graphics from frmAlbum, then converted to millimetres and twips; widths advance KeisenX
        ' so each piece starts where the previous one ended.
        Dim FontName As String
        Dim PrintFontSize As Single
        Dim PrintFontBold As Boolean
        Dim PrintFontColor As Integer
        Dim keisenStyle As Integer
        Dim keisenLength As Integer
        Dim underline As Integer
        Dim flagUnderline As Boolean
        Dim PrintFontBold2 As Integer
        Dim PrintFontColor2 As Integer
        Dim gr As Graphics
        Dim strText As String

        PrintFontSize = cPageAttribute.GetTitleFontSize(PageNum)

        PrintFontColor = GetAlbumRGBColor(cPageAttribute.GetTitleFontColor(PageNum))
        Dim FontIndex As Integer = cPageAttribute.GetTitleFontName(PageNum)
        FontName = GetFontNameArray(FontIndex)
        strText = cPublicVar.TitleArray(IntWk)
        ' An empty title draws nothing, not even the format text.
        If strText = String.Empty Then Exit Sub

        flagUnderline = cPageAttribute.GetTitleULine(PageNum)
        PrintFontColor2 = PrintFontColor
        ' keisenStyle, keisenLength (one pixel in twips) and PrintFontColor2 are the style, width
        ' and colour handed to Shape for the number's outline.
        keisenStyle = 1
        If flagUnderline = True Then
            underline = 1
        Else
            underline = 0
        End If
        If cPageAttribute.GetTitleFontBold(PageNum) = True Then
            PrintFontBold = True
            PrintFontBold2 = 1
        Else
            PrintFontBold = False
            PrintFontBold2 = 0
        End If
        keisenLength = 1 * CPixelToTwipX

        Dim RoundNumberSize As SizeF
        Dim LeftSize As SizeF
        Dim RightSize As SizeF

        Dim strPicNumFormatLeft As String
        Dim strPicNumFormatRight As String
        Dim strPicNumFormatLeftEx As String
        Dim strPicNumFormatRightEx As String

        Dim strPicNum As String
        Dim EnumPicNumType As cPublicVar.EnumTitlePicNumType
        Dim strPicNumType As String
        Dim flagPicNumOnly As Boolean

        Dim paddingX As Single
        Dim paddingY As Single

        Dim KeisenWide As Single
        Dim KeisenHigh As Single
        Dim keisenMargin As Single

        Dim KeisenX As Single
        Dim KeisenY As Single

        strPicNum = String.Empty
        strPicNumFormatLeft = mPicNum.m_strPicNumFormatLeft
        strPicNumFormatRight = mPicNum.m_strPicNumFormatRight
        strPicNumType = String.Empty
        flagPicNumOnly = True '単漢字・アルファベット1/0 
        ' GetTitlePicNumType receives strPicNumType and flagPicNumOnly before the number is
        ' extracted; flagPicNumOnly starts True, and for MM_RoundAlphabetNumber the returned
        ' prefix is joined in front of the number.
        EnumPicNumType = GetTitlePicNumType(strPicNumType, flagPicNumOnly)
        strPicNum = GetstrPicNum(strText, strPicNumFormatLeft, strPicNumFormatRight)
        If EnumPicNumType = cPublicVar.EnumTitlePicNumType.MM_RoundAlphabetNumber Then
            strPicNum = strPicNumType & strPicNum
        End If

        ' The Ex forms of the format strings are what get measured and drawn; an empty Ex string
        ' skips both its measurement and its output.
        strPicNumFormatLeftEx = GetstrPicNumFormatLeftEx(strPicNumFormatLeft)
        strPicNumFormatRightEx = GetstrPicNumFormatRightEx(strPicNumFormatRight)

        ' gr has to be disposed on both paths below: after circle sizing when there is a number,
        ' or in the Else when there is none.
        gr = frmAlbum.CreateGraphics()
        If strPicNumFormatLeftEx <> String.Empty Then
            GetTextSizeEx(gr, FontName, PrintFontSize, PrintFontBold, strPicNumFormatLeftEx, LeftSize)
        End If
        GetTextSizeEx(gr, FontName, PrintFontSize, PrintFontBold, strPicNum, RoundNumberSize)
        If strPicNumFormatRightEx <> String.Empty Then
            GetTextSizeEx(gr, FontName, PrintFontSize, PrintFontBold, strPicNumFormatRightEx, RightSize)
        End If

        ' paddingY is a fraction of the font size used to pull the number left: 0.185 for a
        ' one-character number, 0.37 otherwise. paddingX is the negative of font size converted
        ' points to millimetres to twips, times that fraction; a 10-point two-character number
        ' shifts by 3.7 points' worth of twips.
        paddingY = 0.37
        If strPicNum <> String.Empty Then
            If strPicNum.Length = 1 Then
                paddingY = 0.185
            Else
                paddingY = 0.37
            End If
        End If

        paddingX = -1 * PrintFontSize * CPointToMillX * CMillToTwipX * paddingY
        keisenMargin = 2 * CPixelToTwipX

        Dim xlsx As IXlsCell
        xlsx = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow)

        If strPicNumFormatLeftEx <> String.Empty Then
            KeisenX = keisenMargin
            ' Left text is vertically centred as half of the cell height (converted with
            ' CMillToTwipX) minus its pixel height in twips; its width then moves KeisenX to where
            ' the number starts.
            KeisenY = ((TcH * CMillToTwipX - LeftSize.Height * CPixelToTwipX) / 2)
            xlsx.Canvas.TextOut(KeisenX, KeisenY, strPicNumFormatLeftEx, FontName, PrintFontSize, _
                                         PrintFontBold2, underline, PrintFontColor)
            KeisenX += LeftSize.Width * CPixelToTwipX
        Else
            KeisenX = keisenMargin
        End If

        If strPicNum <> String.Empty Then
            Dim TextHalign As Integer = 22
            Dim TextValign As Integer = 2

            Dim MarginCircle As Single = 2

            Dim cw As Single 'Circle Width
            Dim ch As Single 'Circle Height

            Dim wd As Single

            ' The outline starts from the larger of the number's width and height, so short
            ' numbers get a round outline, plus a 2-pixel margin, then in millimetres to compare
            ' with TcH.
            cw = Math.Max(RoundNumberSize.Width, RoundNumberSize.Height)

            ch = RoundNumberSize.Height
            ch += MarginCircle
            cw += MarginCircle
            ch *= CPixelToMillX
            cw *= CPixelToMillX

            '-----単漢字対応------------------
            If flagPicNumOnly = True Then
                If cw > (TcH) - 2 * CPixelToMillX Then
                    Do
                        PrintFontSize -= 0.1
                        GetTextSizeEx(gr, FontName, PrintFontSize, PrintFontBold, strPicNum, RoundNumberSize)
                        cw = Math.Max(RoundNumberSize.Width, RoundNumberSize.Height)
                        cw += MarginCircle
                        cw *= CPixelToMillX
                        If cw < TcH Then
                            Exit Do
                        End If
                        If PrintFontSize < 1 Then Exit Do
                    Loop
                    cw = (TcH) - 2 * CPixelToMillX
                End If
            Else
                If cw < ch Then
                    cw = ch
                End If
            End If


            gr.Dispose()

            wd = cw

            ' A number of at most two characters measuring under 1.5 times as wide as tall also
            ' uses the square outline; only wd, the shape size, is clamped to the cell height,
            ' while cw keeps sizing the text rectangle.
            If strPicNum.Length <= 2 Then
                If RoundNumberSize.Width / RoundNumberSize.Height < 1.5 Then
                    flagPicNumOnly = True
                    If cw > (TcH) - 2 * CPixelToMillX Then
                        wd = (TcH) - 2 * CPixelToMillX
                    End If
                End If
            End If

            ' cw, wd and ch become half-sizes in twips, i.e. distances from the centre (X2, Y2) to
            ' the edges.
            cw = cw * CMillToTwipX / 2
            wd = wd * CMillToTwipX / 2
            ch = ch * CMillToTwipX / 2

            Dim X2 As Single
            Dim Y2 As Single

            ' Centre point: half the number's width past KeisenX plus the negative padding
            ' horizontally, half the cell height vertically.
            X2 = KeisenX + RoundNumberSize.Width * CPixelToTwipX / 2 + paddingX
            Y2 = (TcH) * CMillToTwipY / 2

            ' Square case: the text rectangle has side 2*cw but the shape has side 2*wd, so the
            ' outline can be smaller than the text box. Otherwise both use one 2*cw by 2*ch
            ' rectangle.
            If flagPicNumOnly = True Then

                KeisenX = X2 - cw
                KeisenY = Y2 - cw

                KeisenWide = cw * 2
                KeisenHigh = KeisenWide

                xlsx.Canvas.TextRect(KeisenX, KeisenY, KeisenWide, KeisenHigh, TextHalign, TextValign, 0, False)

                KeisenX = X2 - wd
                KeisenY = Y2 - wd

                KeisenWide = wd * 2
                KeisenHigh = KeisenWide

            Else
                KeisenX = X2 - cw
                KeisenY = Y2 - ch

                KeisenWide = cw * 2
                KeisenHigh = ch * 2

                xlsx.Canvas.TextRect(KeisenX, KeisenY, KeisenWide, KeisenHigh, TextHalign, TextValign, 0, False)

            End If

            ' TextOut2 carries no coordinates and follows the TextRect call; Shape then uses
            ' KeisenX, KeisenY, KeisenWide and KeisenHigh as they were last set.
            xlsx.Canvas.TextOut2(strPicNum, FontName, PrintFontSize, PrintFontBold2, underline, PrintFontColor)

            xlsx.Canvas.Shape(KeisenX, KeisenY, KeisenWide, KeisenHigh, 35, keisenStyle, keisenLength, PrintFontColor2)

            ' KeisenX advances by the number's width plus the same negative padding, so the right
            ' text starts just after the number.
            KeisenX = KeisenX + RoundNumberSize.Width * CPixelToTwipX + paddingX

        Else
            gr.Dispose()
        End If
        ' Right text reuses KeisenY as last set: the outline top when a number was drawn, the left
        ' text's centred Y when only left text was drawn, else its initial zero.
        If strPicNumFormatRightEx <> String.Empty Then
            xlsx.Canvas.TextOut(KeisenX, KeisenY, strPicNumFormatRightEx, FontName, PrintFontSize, _
                                         PrintFontBold2, underline, PrintFontColor)
        End If

        xlsx = Nothing

    End Sub

    ''' <summary>
    ''' Builds the Excel form of a round-number title: left format text, then enough spaces to cover
    ''' the number's rendered width, then right format text, leaving the number itself out of the
    ''' cell string. The number is the title with the left format removed and, when a right format
    ''' exists, that removed too, trimmed and passed through Val; "(12)" with "(" and ")" gives
    ''' "12". A 26-pixel number with 10-pixel spaces gives 3 spaces.
    ''' </summary>
    Public Function GetExcelPicNumFormatString(ByVal IntWk As Integer) As String
        Dim FontName As String
        Dim PrintFontSize As Single
        Dim PrintFontBold As Boolean
        Dim gr As Graphics
        Dim sz As SizeF
        Dim sz2 As SizeF
        Dim strText As String

        Dim strPicNum As String
        Dim strPicNumFormatLeft As String
        Dim strPicNumFormatRight As String

        Dim strSpace As String

        strSpace = Space(1)

        strText = cPublicVar.TitleArray(IntWk)
        strPicNum = String.Empty

        strPicNumFormatLeft = mPicNum.m_strPicNumFormatLeft
        strPicNumFormatRight = mPicNum.m_strPicNumFormatRight

        If strPicNumFormatLeft <> String.Empty Then
            strPicNum = strText.Replace(strPicNumFormatLeft, String.Empty)
        End If
        If strPicNumFormatRight <> String.Empty Then
            If strPicNumFormatLeft = String.Empty Then strPicNum = strText
            ' Val keeps only the leading number, so trailing text is dropped and a title without
            ' leading digits becomes "0"; with only a left format the remainder is used unchanged.
            strPicNum = Val(Trim(strPicNum.Replace(strPicNumFormatRight, String.Empty))).ToString
        End If

        strPicNumFormatLeft = GetstrPicNumFormatLeftEx(strPicNumFormatLeft)
        strPicNumFormatRight = GetstrPicNumFormatRightEx(strPicNumFormatRight)

        Dim FontIndex As Integer
        FontIndex = cPageAttribute.GetTitleFontName(IntWk)
        FontName = GetFontNameArray(FontIndex)
        PrintFontSize = cPageAttribute.GetTitleFontSize(IntWk)
        PrintFontBold = cPageAttribute.GetTitleFontBold(IntWk)

        gr = frmAlbum.CreateGraphics()
        GetTextSizeEx(gr, FontName, PrintFontSize, PrintFontBold, strPicNum, sz)
        GetTextSizeEx(gr, FontName, PrintFontSize, PrintFontBold, Space(1), sz2)
        gr.Dispose()

        Dim Cnt As Integer
        ' Space count is number width over one space's width, rounded up, so the gap is never
        ' narrower than the number.
        Cnt = Math.Ceiling(sz.Width / sz2.Width)

        Dim AddStr As String
        AddStr = New String(" "c, Cnt)

        Return strPicNumFormatLeft & AddStr & strPicNumFormatRight
    End Function

    ''' <summary>
    ''' Round-number titles are written as the padded string in Excel save or drawn by
    ''' DrawTitleRoundNumber, then return early. Other titles first have stored RTF converted into
    ''' TitleArray as plain text, so Excel save and the no-RTF cases write that text as the cell
    ''' string. RTF is drawn only in other modes when an entry exists for IntWk.
    ''' </summary>
    Public Sub DrawTitleRTFText(ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal IntWk As Integer, _
                                ByVal PageNum As Integer, _
                                ByVal TCW As Single, ByVal TcH As Single, _
                                ByVal CP As cPrinterSetting.vbReportOutPut)
        Dim rtf As New RichTextBoxEx

        '-------2012/07/24------------------
        If IsTitleRoundNumber(IntWk) = True Then
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow).Str = GetExcelPicNumFormatString(IntWk)
            Else
                DrawTitleRoundNumber(CellCol, CellRow, IntWk, PageNum, TCW, TcH)
            End If
            ' rtf is disposed on the early return as well as after the conversion below.
            rtf.Dispose()
            Exit Sub
        End If

        ' The GetUbound test keeps an IntWk beyond RTFTitleArray from being indexed; AndAlso runs
        ' the second test only when the first passes.
        If GetUbound(cPublicVar.RTFTitleArray, 0) >= IntWk AndAlso cPublicVar.RTFTitleArray(IntWk) <> String.Empty Then
            rtf.Rtf = cPublicVar.RTFTitleArray(IntWk)
            cPublicVar.TitleArray(IntWk) = rtf.Text
        End If
        rtf.Dispose()

        Dim xlsx As IXlsCell
        xlsx = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow)
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            xlsx.Str = cPublicVar.TitleArray(IntWk)
        ElseIf GetUbound(cPublicVar.RTFTitleArray, 0) < IntWk Then
            xlsx.Str = cPublicVar.TitleArray(IntWk)
        ElseIf cPublicVar.RTFTitleArray(IntWk) = String.Empty Then
            xlsx.Str = cPublicVar.TitleArray(IntWk)
        Else
            DrawRTFText(CellCol, CellRow, TCW, TcH, PageNum, IntWk, cPublicVar.TextBoxType.TitleType)
        End If
        xlsx = Nothing

    End Sub

    ''' <summary>
    ''' Same flow as titles, keyed by PageNum with HeaderArray and RTFHeaderArray.
    ''' RTFHeaderArray(PageNum) is read in the first If with no bound test, so PageNum must lie
    ''' within that array; the later bound test only picks the output.
    ''' </summary>
    Public Sub DrawHeaderRTFText(ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal PageNum As Integer, ByVal HFW As Single, ByVal CP As cPrinterSetting.vbReportOutPut)
        Dim rtf As New RichTextBoxEx

        If cPublicVar.RTFHeaderArray(PageNum) <> String.Empty Then

            rtf.Rtf = cPublicVar.RTFHeaderArray(PageNum)

            cPublicVar.HeaderArray(PageNum) = rtf.Text

        End If


        rtf.Dispose()

        Dim xlsx As IXlsCell
        xlsx = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow)

        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            xlsx.Str = cPublicVar.HeaderArray(PageNum)
        ElseIf GetUbound(cPublicVar.RTFHeaderArray, 0) < PageNum Then
            xlsx.Str = cPublicVar.HeaderArray(PageNum)
        ElseIf cPublicVar.RTFHeaderArray(PageNum) = String.Empty Then
            xlsx.Str = cPublicVar.HeaderArray(PageNum)
        Else
            ' Header RTF is drawn at width HFW and height GetHeadH(PageNum); PageNum also fills
            ' the IntWk position, as header entries are indexed by page.
            DrawRTFText(CellCol, CellRow, HFW, GetHeadH(PageNum), PageNum, PageNum, cPublicVar.TextBoxType.HeaderType)
        End If
        xlsx = Nothing
    End Sub

    ''' <summary>
    ''' Mirrors DrawHeaderRTFText with FooterArray, RTFFooterArray and GetFootH; PageNum must
    ''' likewise lie within RTFFooterArray for the first test.
    ''' </summary>
    Public Sub DrawFooterRTFText(ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal PageNum As Integer, ByVal HFW As Single, ByVal CP As cPrinterSetting.vbReportOutPut)
        Dim rtf As New RichTextBoxEx

        If cPublicVar.RTFFooterArray(PageNum) <> String.Empty Then

            rtf.Rtf = cPublicVar.RTFFooterArray(PageNum)

            cPublicVar.FooterArray(PageNum) = rtf.Text

        End If
        rtf.Dispose()

        Dim xlsx As IXlsCell
        xlsx = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow)
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            xlsx.Str = cPublicVar.FooterArray(PageNum)
        ElseIf GetUbound(cPublicVar.RTFFooterArray, 0) < PageNum Then
            xlsx.Str = cPublicVar.FooterArray(PageNum)
        ElseIf cPublicVar.RTFFooterArray(PageNum) = String.Empty Then
            xlsx.Str = cPublicVar.FooterArray(PageNum)
        Else
            DrawRTFText(CellCol, CellRow, HFW, GetFootH(PageNum), PageNum, PageNum, cPublicVar.TextBoxType.FooterType)
        End If

        xlsx = Nothing
    End Sub

    ''' <summary>
    ''' Excel save writes the whole comment into one cell for MM_Unite, or hands splitting over
    ''' tmpRows to SetExcelSaveCommentSeparateString. Other modes write plain text plus
    ''' cPrintAttr.DrawLine rules when tmpFlagKeisenShow is set, or with RTF call DrawComment, which
    ''' draws the RTF and its own rules.
    ''' </summary>
    Public Sub DrawCommentRTFText(ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal tmpRows As Integer, ByVal IntWk As Integer, ByVal PageNum As Integer, ByVal tmpFlagKeisenShow As Boolean, ByVal TCW As Single, ByVal TcH As Single, ByVal CP As cPrinterSetting.vbReportOutPut)
        Dim rtf As New RichTextBoxEx

        If GetUbound(cPublicVar.RTFCommentArray, 0) >= IntWk AndAlso cPublicVar.RTFCommentArray(IntWk) <> String.Empty Then

            rtf.Rtf = cPublicVar.RTFCommentArray(IntWk)

            cPublicVar.CommentArray(IntWk) = rtf.Text

        End If

        rtf.Dispose()

        Dim xlsx As IXlsCell
        xlsx = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow)


        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType() = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then
                xlsx.Str = cPublicVar.CommentArray(IntWk)
            Else
                cPrintExcelSaveCommentSeparate.SetExcelSaveCommentSeparateString(CellCol, CellRow, tmpRows, IntWk, PageNum)
            End If
        ElseIf GetUbound(cPublicVar.RTFCommentArray, 0) < IntWk Then
            xlsx.Str = cPublicVar.CommentArray(IntWk)
            If tmpFlagKeisenShow Then

                ' DrawLine takes the height TcH before the width TCW.
                cPrintAttr.DrawLine(PageNum, IntWk, CellCol, CellRow, TcH, TCW)

            End If
        ElseIf cPublicVar.RTFCommentArray(IntWk) = String.Empty Then
            xlsx.Str = cPublicVar.CommentArray(IntWk)
            If tmpFlagKeisenShow Then
                cPrintAttr.DrawLine(PageNum, IntWk, CellCol, CellRow, TcH, TCW)
            End If
        Else

            DrawComment(CellCol, CellRow, TCW, TcH, PageNum, IntWk, tmpFlagKeisenShow)

        End If
        xlsx = Nothing
    End Sub

    ''' <summary>
    ''' For double or folder output with single or single/double layouts, pads the end page so pages
    ''' fill spreads. Pages are walked in pairs from startPageNum: a pair with different layouts
    ''' advances one page and counts one extra, a matching pair advances two. An odd padded page
    ''' count gets one more. E.g. 1 to 4 where only pages 1 and 2 differ: cnt becomes 1, then 2
    ''' jumps to 4 and the walk stops; 4+1-1+1 = 5 is odd, so 6 is returned.
    ''' </summary>
    Public Function GetAdjustedEndPageNum(ByVal startPageNum As Integer, ByVal endPageNum As Integer, ByVal OutPutType As cPublicVar.EnumOutPutType) As Integer
        If ((OutPutType = cPublicVar.EnumOutPutType.mm_Double) Or (OutPutType = cPublicVar.EnumOutPutType.mm_Folder)) Then
            If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Or cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
                '2010/04/09
                Dim i As Integer
                Dim cnt As Integer
                Dim flagDifferent As Boolean
                i = startPageNum
                cnt = 0
                ' Loop Until tests at the end, so at least one pair is compared even when
                ' startPageNum is already at or past endPageNum - 1.
                Do
                    flagDifferent = IsLayoutDifferent(i, i + 1)
                    If flagDifferent = True Then
                        i += 1
                        cnt += 1
                    Else
                        i += 2
                    End If

                Loop Until i > endPageNum - 1
                If (endPageNum + cnt - startPageNum + 1) Mod 2 = 1 Then
                    cnt += 1
                End If
                Return endPageNum + cnt
            End If
        End If
        Return endPageNum
    End Function

    ''' <summary>
    ''' Sizes each em array to one entry per album tab, 0 to m_AlbumTabNum - 1, dropping earlier
    ''' content; each tab's per-page arrays stay empty until SetExcelArray runs for it.
    ''' </summary>
    Public Sub InitializeExcelVar()
        ReDim emtmpRows(cAlbumMultiShow.m_AlbumTabNum - 1)
        ReDim emTotalCol(cAlbumMultiShow.m_AlbumTabNum - 1)
        ReDim emTotalRow(cAlbumMultiShow.m_AlbumTabNum - 1)
        ReDim emsTop1(cAlbumMultiShow.m_AlbumTabNum - 1)
        ReDim emsLeft1(cAlbumMultiShow.m_AlbumTabNum - 1)
        ReDim emtmpCommentRows(cAlbumMultiShow.m_AlbumTabNum - 1)
    End Sub

    ''' <summary>
    ''' Sizes tab Index's per-page arrays to 0..tmpTotalPageNum; ReDim without Preserve clears
    ''' values already stored for that tab. InitializeExcelVar must run first so the outer arrays
    ''' exist.
    ''' </summary>
    Public Sub SetExcelArray(ByVal Index As Integer, ByVal tmpTotalPageNum As Integer)
        ReDim emtmpRows(Index)(tmpTotalPageNum)
        ReDim emTotalCol(Index)(tmpTotalPageNum)
        ReDim emTotalRow(Index)(tmpTotalPageNum)
        ReDim emsTop1(Index)(tmpTotalPageNum)
        ReDim emsLeft1(Index)(tmpTotalPageNum)
        ReDim emtmpCommentRows(Index)(tmpTotalPageNum)
    End Sub

    ''' <summary>
    ''' After Erase, InitializeExcelVar and SetExcelArray must run again before any SetExcelVar or
    ''' GetExcelVar.
    ''' </summary>
    Public Sub EraseExcelVar()
        Erase emtmpRows
        Erase emTotalCol
        Erase emTotalRow
        Erase emsTop1
        Erase emsLeft1
        Erase emtmpCommentRows
    End Sub

    ''' <summary>
    ''' Stores only row count and top/left, leaving that page's TotalCol, TotalRow and comment row
    ''' values as they were.
    ''' </summary>
    Public Sub SetExcelVar(ByVal Index As Integer, ByVal PageNum As Integer, ByVal tmpRows As Integer, ByVal sTop1 As Single, ByVal sLeft1 As Single)
        emtmpRows(Index)(PageNum) = tmpRows
        emsTop1(Index)(PageNum) = sTop1
        emsLeft1(Index)(PageNum) = sLeft1
    End Sub

    ''' <summary>
    ''' Stores everything but the comment row count.
    ''' </summary>
    Public Sub SetExcelVar(ByVal Index As Integer, ByVal PageNum As Integer, ByVal tmpRows As Integer, ByVal TotalCol As Integer, ByVal TotalRow As Integer, ByVal sTop1 As Single, ByVal sLeft1 As Single)
        emtmpRows(Index)(PageNum) = tmpRows
        emTotalCol(Index)(PageNum) = TotalCol
        emTotalRow(Index)(PageNum) = TotalRow
        emsTop1(Index)(PageNum) = sTop1
        emsLeft1(Index)(PageNum) = sLeft1
    End Sub

    ''' <summary>
    ''' Stores all six values for the tab and page.
    ''' </summary>
    Public Sub SetExcelVar(ByVal Index As Integer, ByVal PageNum As Integer, ByVal tmpRows As Integer, ByVal TotalCol As Integer, ByVal TotalRow As Integer, ByVal sTop1 As Single, ByVal sLeft1 As Single, ByVal tmpCommentRows As Integer)
        emtmpRows(Index)(PageNum) = tmpRows
        emTotalCol(Index)(PageNum) = TotalCol
        emTotalRow(Index)(PageNum) = TotalRow
        emsTop1(Index)(PageNum) = sTop1
        emsLeft1(Index)(PageNum) = sLeft1
        emtmpCommentRows(Index)(PageNum) = tmpCommentRows
    End Sub

    ''' <summary>
    ''' Reads everything but comment rows; PageNum must be within the range SetExcelArray gave tab
    ''' Index.
    ''' </summary>
    Public Sub GetExcelVar(ByVal Index As Integer, ByVal PageNum As Integer, ByRef tmpRows As Integer, ByRef TotalCol As Integer, ByRef TotalRow As Integer, ByRef sTop1 As Single, ByRef sLeft1 As Single)
        tmpRows = emtmpRows(Index)(PageNum)
        TotalCol = emTotalCol(Index)(PageNum)
        TotalRow = emTotalRow(Index)(PageNum)
        sTop1 = emsTop1(Index)(PageNum)
        sLeft1 = emsLeft1(Index)(PageNum)
    End Sub

    ''' <summary>
    ''' Same read, also returning the stored comment row count.
    ''' </summary>
    Public Sub GetExcelVar(ByVal Index As Integer, ByVal PageNum As Integer, ByRef tmpRows As Integer, ByRef TotalCol As Integer, ByRef TotalRow As Integer, ByRef sTop1 As Single, ByRef sLeft1 As Single, ByRef tmpCommentRows As Integer)
        tmpRows = emtmpRows(Index)(PageNum)
        TotalCol = emTotalCol(Index)(PageNum)
        TotalRow = emTotalRow(Index)(PageNum)
        sTop1 = emsTop1(Index)(PageNum)
        sLeft1 = emsLeft1(Index)(PageNum)
        tmpCommentRows = emtmpCommentRows(Index)(PageNum)
    End Sub
End Module
