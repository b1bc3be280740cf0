' Draws circled or ellipse-framed picture numbers over title rich text boxes, rules gray lines
' under comment text, pushes per-page header, footer, title and comment font settings into the
' album form's rich text boxes, and prepares stored comment RTF before loading it.
' TitleDrawRoundNumber takes the frame shape and alphabet prefix from GetTitlePicNumType, strips
' the configured format text with GetstrPicNum, and drops bracket characters with the two FormatEx
' helpers because the drawn frame replaces them. CommentDrawLine asks IsKeisenUnderMamezuVisible
' how much height a drawing covers before counting rows. The attribute setters and
' OutPutRTFCommentArray raise m_FlagText while they move the selection and lower it afterwards.
' OutPutRTFCommentArray formats RTF in a hidden box, passes it through DeleteSecondFont, then
' repairs the trailing newline with RTFLastLfFontSetting.
Option Strict Off
Option Explicit On

Imports IxvoRia.cPublicVar
Imports IxvoRia.mObjectCommon
Imports IxvoRia.cPageAttribute
Imports IxvoRia.cAlbum2
Imports IxvoRia.cAPIFunctions
Imports IxvoRia.cDrawPicture

Partial Module cAlbum1

    ''' <summary>
    ''' Measures and draws, in order, the left format text, the number inside a circle or ellipse,
    ''' and the right format text, all vertically centred on the title box. The positions are
    ''' chained: each piece starts where the previous width plus a margin ends.
    ''' </summary>
    Public Sub TitleDrawRoundNumber(ByVal ExTitle As RichTextBoxEx, ByVal lpchText As String, ByVal emFontSize As Single, ByVal emFontName As String, ByVal emFontColor As Integer, ByVal emFlagUnderLine As Boolean, ByVal FlagFontBold As Boolean)
        ' 画像タイトルの番号を丸で囲んで描画する
        Dim g As System.Drawing.Graphics
        Dim emWK As Integer
        ' The graphics object comes from the control's window handle, so the shapes are painted
        ' over whatever the control has already drawn.
        emWK = ExTitle.Handle.ToInt32
        g = System.Drawing.Graphics.FromHwnd(New System.IntPtr(emWK))
        Dim tmpFont As Font = Nothing
        Dim textBrush As System.Drawing.SolidBrush = Nothing
        Try
            ' Empty text draws nothing, but the graphics object is still released before
            ' returning.
            If lpchText = String.Empty Then
                g.Dispose()
                Exit Sub
            End If
            Dim SizeWk1 As Single
            Dim SizeWk2 As Single
            Dim CharSpace2 As Single
            Dim SizeCount As Single
            Dim BoolPicNumSizeLarge As Boolean
            Dim tmpFontStyle As System.Drawing.FontStyle
            Dim ExTitleWidth As Integer
            Dim ExTitleHeight As Integer
            Dim LineWidth As Integer
            Dim tmpFontSize As Single
            LineWidth = 1
            BoolPicNumSizeLarge = False
            ' Bold or regular is the base style; underline is OR'd on top, so both can apply
            ' together.
            If FlagFontBold = True Then
                tmpFontStyle = Drawing.FontStyle.Bold
            Else
                tmpFontStyle = Drawing.FontStyle.Regular
            End If
            If emFlagUnderLine = True Then
                tmpFontStyle = tmpFontStyle Or Drawing.FontStyle.Underline
            End If
            ExTitleWidth = ExTitle.Width
            ExTitleHeight = ExTitle.Height
            tmpFontSize = emFontSize
            ' This constructor takes the size in points, so emFontSize is used as a point size
            ' here.
            tmpFont = New System.Drawing.Font(emFontName, tmpFontSize, tmpFontStyle)
            textBrush = New System.Drawing.SolidBrush(ToColor(emFontColor))
            Dim strNumAfterDelLRText As String
            strNumAfterDelLRText = String.Empty
            Dim picNumFormatLeft As String
            Dim picNumFormatRight As String
            ' The module-wide format strings are copied into locals so that the bracket trimming
            ' below does not alter the shared values.
            picNumFormatLeft = m_strPicNumFormatLeft
            picNumFormatRight = m_strPicNumFormatRight
            Dim tmpStrFormatLeft As String
            Dim tmpTitlePicNumType As EnumTitlePicNumType
            Dim FlagCircleNum As Boolean
            ' Both variables are ByRef targets of GetTitlePicNumType. The prefix stays empty and
            ' the circle flag comes back True unless round numbers are switched on.
            tmpStrFormatLeft = String.Empty
            FlagCircleNum = True
            tmpTitlePicNumType = GetTitlePicNumType(tmpStrFormatLeft, FlagCircleNum)
            ' Both alignments are centred, so the number sits in the middle of ellipseRect when it
            ' is drawn into that rectangle.
            Dim StringFormat1 As New System.Drawing.StringFormat
            StringFormat1.LineAlignment = StringAlignment.Center
            StringFormat1.Alignment = StringAlignment.Center
            ' Strips the left and right format text by length. For example, "(12)" with formats
            ' "(" and ")" leaves "12".
            strNumAfterDelLRText = GetstrPicNum(lpchText, picNumFormatLeft, picNumFormatRight)
            ' Only the alphabet variant prefixes the letters. Prefix "A" and number "12" give
            ' "A12", which is then measured and framed as one string.
            If tmpTitlePicNumType = EnumTitlePicNumType.MM_RoundAlphabetNumber Then
                strNumAfterDelLRText = tmpStrFormatLeft & strNumAfterDelLRText
            End If
            ' Removes the bracket next to the number, so the frame replaces it. Left "No.("
            ' becomes "No.", and right ")" becomes empty, which skips the right-side drawing.
            picNumFormatLeft = GetstrPicNumFormatLeftEx(picNumFormatLeft)
            picNumFormatRight = GetstrPicNumFormatRightEx(picNumFormatRight)
            Dim picNumLeftSize As System.Drawing.SizeF
            ' When a format string is empty, its SizeF stays all zero, so the position sums below
            ' add nothing for the missing side.
            If picNumFormatLeft <> String.Empty Then
                picNumLeftSize = g.MeasureString(picNumFormatLeft, tmpFont)
            End If
            Dim picNumSize As System.Drawing.SizeF
            picNumSize = g.MeasureString(strNumAfterDelLRText, tmpFont)
            Dim picNumRightSize As System.Drawing.SizeF
            If picNumFormatRight <> String.Empty Then
                picNumRightSize = g.MeasureString(picNumFormatRight, tmpFont)
            End If
            '取りあえず最初のマージンを決める
            Dim tmpPicNumMargin As Single
            ' A single character gets a wider gap than longer numbers. At 12 pt, one digit gives
            ' CharSpace2 = 12 × CPointToPixelX × 0.25 = 3 × CPointToPixelX.
            tmpPicNumMargin = 0.125
            If strNumAfterDelLRText <> String.Empty Then
                If strNumAfterDelLRText.Length = 1 Then
                    tmpPicNumMargin = 0.25
                Else
                    tmpPicNumMargin = 0.125
                End If
            End If
            CharSpace2 = tmpFontSize * CPointToPixelX * tmpPicNumMargin
            ' SizeWk2 is a fixed 2-unit left inset where the left format text begins.
            SizeWk2 = 2
            Dim xstart As Single
            Dim ystart As Single
            If picNumFormatLeft <> String.Empty Then
                xstart = SizeWk2
                ystart = (ExTitleHeight - picNumLeftSize.Height) / 2
                g.DrawString(picNumFormatLeft, tmpFont, textBrush, xstart, ystart)
            End If
            ' SizeCount adds 2 units of padding to both the frame diameter and the line height.
            SizeCount = 2
            If strNumAfterDelLRText <> String.Empty Then
                ' The frame diameter starts as the larger of the text's width and height, so wide
                ' numbers get a wide enough circle.
                SizeWk1 = Math.Max(picNumSize.Width, picNumSize.Height)
                Dim EmGyou As Single
                ' EmGyou, the text height plus padding, becomes the ellipse height in ellipse
                ' mode.
                EmGyou = picNumSize.Height
                EmGyou += SizeCount
                '外円の横を計算する
                Dim ellipsePen As New Pen(ToColor(emFontColor), LineWidth)
                Dim ellipseRect As RectangleF
                SizeWk1 += SizeCount
                ' In circle mode, a diameter taller than the box minus 2 shrinks the font in
                ' 0.1-point steps. It stops once the padded size is below the box height, or once
                ' the font drops under 1 point, which marks the number as too large to draw.
                If FlagCircleNum = True Then
                    If SizeWk1 > (ExTitle.Height - 2) Then
                        ' The original font is released before the loop replaces it. Each failed
                        ' step disposes its own font, and the font that ends the loop stays in
                        ' tmpFont for drawing.
                        tmpFont.Dispose()
                        Do
                            tmpFontSize = tmpFontSize - 0.1
                            tmpFont = New System.Drawing.Font(emFontName, tmpFontSize, tmpFontStyle)
                            picNumSize = g.MeasureString(strNumAfterDelLRText, tmpFont)
                            SizeWk1 = Math.Max(picNumSize.Width, picNumSize.Height)
                            SizeWk1 += SizeCount
                            If SizeWk1 < ExTitle.Height Then
                                Exit Do
                            End If
                            If tmpFontSize < 1 Then
                                BoolPicNumSizeLarge = True
                                Exit Do
                            End If
                            tmpFont.Dispose()
                        Loop
                        ' Whatever size the text reached, the circle is then fixed at the box
                        ' height minus 2. For a 20-unit box this gives 18.
                        SizeWk1 = ExTitle.Height - 2
                        If BoolPicNumSizeLarge = True Then
                            ' When the text cannot fit, a nominal width of 5 keeps the centre
                            ' calculation going; the number itself is not drawn.
                            picNumSize.Width = 5
                        End If
                    End If
                Else  '楕円形だったとき
                    ' In ellipse mode, the width is never smaller than the line height, so the
                    ' ellipse is at least as wide as it is tall.
                    If SizeWk1 < EmGyou Then
                        SizeWk1 = EmGyou
                    End If
                End If
                Dim SizeWk3 As Single
                SizeWk3 = SizeWk1
                ' A short ellipse number (one or two characters) whose width/height ratio is under
                ' 1.5 is drawn as a circle instead. For example, 16×14 gives 1.14. Only the outer
                ' circle, SizeWk3, is clamped to the box height minus 2.
                If FlagCircleNum = False Then
                    If strNumAfterDelLRText.Length <= 2 Then
                        If ((picNumSize.Width / picNumSize.Height) < 1.5) Then
                            FlagCircleNum = True
                            If SizeWk1 > (ExTitle.Height - 2) Then
                                SizeWk3 = ExTitle.Height - 2
                            End If
                        End If
                    End If
                End If

                ' 中点
                Dim EmCenterX As Single
                Dim EmCenterY As Single
                ' The centre sits after the left inset, the left text, the margin and half the
                ' number's width, so the frame follows directly after the left text.
                EmCenterX = SizeWk2 + picNumLeftSize.Width + CharSpace2 + (picNumSize.Width / 2)
                EmCenterY = ExTitleHeight / 2
                '元の文字列の枠
                If FlagCircleNum = True Then
                    ' The visible circle uses SizeWk3, while ellipseRect is then rebuilt from
                    ' SizeWk1 as the text layout box. The two differ only when the clamp above
                    ' applied.
                    xstart = EmCenterX - (SizeWk3 / 2)
                    ystart = EmCenterY - (SizeWk3 / 2)
                    Dim x2end As Single
                    Dim y2end As Single
                    x2end = EmCenterX + (SizeWk3 / 2)
                    y2end = EmCenterY + (SizeWk3 / 2)
                    ellipseRect = New RectangleF(xstart, ystart, SizeWk3, SizeWk3)
                    g.DrawEllipse(ellipsePen, ellipseRect)
                    xstart = EmCenterX - (SizeWk1 / 2)
                    ystart = EmCenterY - (SizeWk1 / 2)
                    x2end = EmCenterX + (SizeWk1 / 2)
                    y2end = EmCenterY + (SizeWk1 / 2)
                    ellipseRect = New RectangleF(xstart, ystart, SizeWk1, SizeWk1)
                Else
                    ' The ellipse is SizeWk1 wide and EmGyou tall, centred on the same point as
                    ' the circle would be.
                    xstart = EmCenterX - (SizeWk1 / 2)
                    ystart = EmCenterY - (EmGyou / 2)
                    Dim x2end As Single
                    Dim y2end As Single
                    x2end = EmCenterX + (SizeWk1 / 2)
                    y2end = EmCenterY + (EmGyou / 2)
                    ellipseRect = New RectangleF(xstart, ystart, SizeWk1, EmGyou)
                    g.DrawEllipse(ellipsePen, ellipseRect)
                End If
                xstart = EmCenterX - (picNumSize.Width / 2)
                ystart = EmCenterY - (picNumSize.Height / 2)

                If BoolPicNumSizeLarge = False Then
                    ' The number is centred inside the frame's rectangle, not at the measured text
                    ' origin.
                    g.DrawString(strNumAfterDelLRText, tmpFont, textBrush, ellipseRect, StringFormat1)
                End If
                ellipsePen.Dispose()
                tmpFont.Dispose()
                ' The right-hand text is drawn with emFontSize multiplied by CPointToPixelY, not
                ' with the shrunken font. This only happens when a number was framed; otherwise
                ' the original tmpFont is kept.
                tmpFontSize = emFontSize * CPointToPixelY
                tmpFont = New System.Drawing.Font(emFontName, tmpFontSize, tmpFontStyle)

            End If

            If picNumFormatRight <> String.Empty Then
                ' The right text starts after the full frame diameter (SizeWk1), not after the
                ' number's text width, so it clears the drawn circle.
                xstart = SizeWk2 + picNumLeftSize.Width + CharSpace2 + SizeWk1
                ystart = (ExTitleHeight - picNumRightSize.Height) / 2
                g.DrawString(picNumFormatRight, tmpFont, textBrush, xstart, ystart)
            End If
            tmpFont.Dispose()
            textBrush.Dispose()
            g.Dispose()
        Catch
            If tmpFont IsNot Nothing Then tmpFont.Dispose()
            If textBrush IsNot Nothing Then textBrush.Dispose()
            g.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Picks one of three number types. It returns MM_NormalNumber when round numbers are off,
    ''' MM_RoundNumber without an alphabet, and otherwise MM_RoundAlphabetNumber with the configured
    ''' letters (lower-cased when the lowercase flag is set) in strAttatchingAlphabet. That argument
    ''' is left untouched in the first two cases, so callers pre-set it.
    ''' </summary>
    Public Function GetTitlePicNumType(ByRef strAttatchingAlphabet As String, ByRef tmpCircleOrEllipse As Boolean) As EnumTitlePicNumType
        tmpCircleOrEllipse = True
        If m_FlagTitleShowRoundNumber = False Then
            GetTitlePicNumType = EnumTitlePicNumType.MM_NormalNumber
        Else
            If m_FlagAttatchAlphabet = False Then
                GetTitlePicNumType = EnumTitlePicNumType.MM_RoundNumber
            Else
                GetTitlePicNumType = EnumTitlePicNumType.MM_RoundAlphabetNumber
                If m_FlagAttatchAlphabetLowerCase = True Then
                    strAttatchingAlphabet = m_strAttatchingAlpabet.ToLower
                Else
                    strAttatchingAlphabet = m_strAttatchingAlpabet
                End If
                If m_FlagAttatchAlphabetLowerCase = True Then
                    strAttatchingAlphabet = strAttatchingAlphabet.ToLower
                End If
            End If
            ' The circle/ellipse choice is only read from settings when round numbers are on;
            ' otherwise it stays True.
            tmpCircleOrEllipse = m_FlagRoundNumberCircleOrEllipse
        End If
    End Function

    ''' <summary>
    ''' Removes as many leading characters as the left format has, trims spaces, then removes as
    ''' many trailing characters as the right format has. The characters are not compared with the
    ''' format. For example, "No. 5" with left "No." gives "5". Text shorter than the left format
    ''' skips that step.
    ''' </summary>
    Public Function GetstrPicNum(ByVal strText As String, _
                                  ByVal strFormatLeft As String, _
                                  ByVal strFormatRight As String) As String
        GetstrPicNum = strText
        If strText = String.Empty Then
            Exit Function
        End If
        If strFormatLeft <> String.Empty Then
            If strText.Length >= strFormatLeft.Length Then
                GetstrPicNum = Trim(strText.Substring(strFormatLeft.Length))
            End If
        End If
        ' The right cut is checked against the already left-trimmed result, so a string consumed
        ' by the left format is not cut further.
        If strFormatRight <> String.Empty AndAlso GetstrPicNum.Length >= strFormatRight.Length Then
            GetstrPicNum = GetstrPicNum.Substring(0, GetstrPicNum.Length - strFormatRight.Length)
        End If
    End Function

    ''' <summary>
    ''' Drops a trailing "(" or full-width "【" from the left format. "Fig(" gives "Fig", and "("
    ''' alone gives an empty string. Empty input returns empty before Substring can fail on a
    ''' negative index.
    ''' </summary>
    Public Function GetstrPicNumFormatLeftEx(ByVal strPicNumFormatLeft As String) As String
        If strPicNumFormatLeft = String.Empty Then
            Return String.Empty
        End If
        Dim strWK As String
        strWK = strPicNumFormatLeft.Substring(strPicNumFormatLeft.Length - 1, 1)
        If strWK = "(" Or strWK = "【" Then
            strPicNumFormatLeft = strPicNumFormatLeft.Substring(0, strPicNumFormatLeft.Length - 1)
        End If
        Return strPicNumFormatLeft
    End Function

    ''' <summary>
    ''' Mirrors the left version on the first character: ")." gives ".", and a lone "】" gives an
    ''' empty string.
    ''' </summary>
    Public Function GetstrPicNumFormatRightEx(ByVal strPicNumFormatRight As String) As String
        If strPicNumFormatRight = String.Empty Then
            Return String.Empty
        End If
        Dim strWK As String
        strWK = strPicNumFormatRight.Substring(0, 1)
        If strWK = ")" Or strWK = "】" Then
            strPicNumFormatRight = strPicNumFormatRight.Substring(1)
        End If
        Return strPicNumFormatRight
    End Function

    ''' <summary>
    ''' Measures the text with a temporary bold or regular font (never underlined) on the given
    ''' graphics. The result goes to lpSizeF, and the font is released afterwards.
    ''' </summary>
    Public Sub GetTextSizeEx(ByVal g As System.Drawing.Graphics, ByVal tmpFontName As String, ByVal tmpFontSize As Single, ByVal tmpFontBold As Boolean, ByVal strText As String, ByRef lpSizeF As SizeF)
        '**********************************************
        '       機能 : 文字列の長さの取得
        'エラーレベル : 1
        '**********************************************
        Dim tmpFontStyle As System.Drawing.FontStyle
        If tmpFontBold = True Then
            tmpFontStyle = Drawing.FontStyle.Bold
        Else
            tmpFontStyle = Drawing.FontStyle.Regular
        End If
        Dim tmpFont As New System.Drawing.Font(tmpFontName, tmpFontSize, tmpFontStyle)
        lpSizeF = g.MeasureString(strText, tmpFont)
        tmpFont.Dispose()
    End Sub

    ''' <summary>
    ''' Gets the text extent on a device context through GetTextExtentPoint32, which writes the size
    ''' into lpSize.
    ''' </summary>
    Public Sub GetTextSize(ByVal pHDC As Integer, ByVal strText As String, ByRef lpSize As Drawing.Size)
        '**********************************************
        '       機能 : 文字列の長さの取得
        'エラーレベル : 1
        '**********************************************
        Dim iBytes As Integer
        ' The length passed on is the Shift_JIS byte count, not the character count: double-byte
        ' characters count 2, so "あA" gives 3.
        iBytes = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strText)

        'エラーレベル : 0
        Dim ret As Integer
        ret = GetTextExtentPoint32(pHDC, strText, iBytes, lpSize)


    End Sub

    ''' <summary>
    ''' Draws light-gray ruled lines across a comment box, one per text row, in the dash style of
    ''' the page that owns the box. The box's Tag holds its index in the spread.
    ''' </summary>
    Public Sub CommentDrawLine(ByVal ExComment As RichTextBoxEx, ByVal tmpPageScale As Single, ByVal FlagFromCommentInfo As Boolean)
        Dim emWK As Integer
        Dim IndWk As Integer
        emWK = ExComment.Handle.ToInt32
        IndWk = ExComment.Tag
        ' The handle and Tag are read before this switch is tested, so lines are skipped only
        ' after those reads.
        If m_FlagCommentKeisenDraw = False Then
            Exit Sub
        End If

        Dim g1 As System.Drawing.Graphics = Nothing
        Dim myPen As Pen = Nothing
        Try
            Dim KosuPageL As Integer
            KosuPageL = GetKosu(m_PageNumL)
            Dim tmpPageNum As Integer
            ' A single page always uses the left page. In two-page layouts, indexes below the left
            ' page's count belong to it and the rest to the next page. With 4 on the left, index 5
            ' uses m_PageNumL + 1.
            If LayoutType = LayoutPage.SinglePage Then
                tmpPageNum = m_PageNumL
            Else
                If IndWk < KosuPageL Then
                    tmpPageNum = m_PageNumL
                Else
                    tmpPageNum = m_PageNumL + 1
                End If
            End If
            Dim album_Keisen As mObjectCommon.cPenStyle
            Dim tmpKeisenBorderWidth As Single
            album_Keisen = GetAlbumKeisenStyle2(tmpPageNum, tmpKeisenBorderWidth)

            Dim topMargine As Single
            Dim LineMargine As Single
            Dim CommentWidth As Single

            ' Row spacing equals one text line height of the comment, so lines land under rows.
            topMargine = GetCommentLineHeight(ExComment)
            CommentWidth = ExComment.Width + 0.05
            Dim x2 As Single
            Dim y2 As Single
            Dim x1 As Single
            Dim y1 As Single
            x2 += CommentWidth

            ' Only calls made outside comment-info mode subtract the height covered by a drawing.
            ' A True answer forces the excluded height to 0; with FlagFromCommentInfo the full
            ' height is always used.
            If FlagFromCommentInfo = False Then
                If IsKeisenUnderMamezuVisible(ExComment.Tag, LineMargine) = True Then
                    LineMargine = 0
                End If
            End If
            Dim tmpMargine As Single
            ' The side inset is 3 points scaled by the page scale and converted with
            ' CPointToPixelX.
            tmpMargine = 3 * tmpPageScale * CPointToPixelX

            '枠内の行数を計算する
            Dim tmpKeisensu As Integer
            Dim SeparatesScale As Single
            If FlagFromCommentInfo = False Then
                tmpKeisensu = CInt(((ExComment.Height - LineMargine) / topMargine))
            Else
                tmpKeisensu = CInt((ExComment.Height / topMargine))
            End If


            Dim i As Integer
            Dim ygraph As Single
            ' ObjectTitleCommon1の全ての行に下線を引く
            SeparatesScale = 1

            g1 = System.Drawing.Graphics.FromHwnd(New System.IntPtr(emWK))

            myPen = New Pen(ToColor(RGB(192, 192, 192)), tmpKeisenBorderWidth)
            SetGDIPlusDashStyle(myPen, album_Keisen)
            y1 = topMargine
            ' The line starts at the rounded inset and ends at the width minus that inset, so both
            ' ends are indented equally.
            x1 = CInt(tmpMargine)
            x2 = CInt(x2 - x1)
            If m_FlagStepByStepInput = False Then
                For i = 1 To tmpKeisensu
                    ygraph = CInt(topMargine * i * SeparatesScale - (2 * tmpPageScale))
                    g1.DrawLine(myPen, CType(x1, Integer), CType(ygraph, Integer), CType(x2, Integer), CType(ygraph, Integer))
                Next i
            Else
                ' In step-by-step input mode, only every second row is ruled. With 5 rows, lines
                ' appear under rows 2 and 4.
                For i = 2 To tmpKeisensu Step 2
                    ygraph = CInt(topMargine * i * SeparatesScale - (2 * tmpPageScale))
                    g1.DrawLine(myPen, CType(x1, Integer), CType(ygraph, Integer), CType(x2, Integer), CType(ygraph, Integer))
                Next i
            End If
            myPen.Dispose()
            g1.Dispose()
        Catch
            If myPen IsNot Nothing Then myPen.Dispose()
            If g1 IsNot Nothing Then g1.Dispose()
        End Try


    End Sub
    ''' <summary>
    ''' Decides whether the comment's lines may run over the drawing shown in the comment box, and
    ''' returns through h how much comment height to leave unruled. With On Error Resume Next, a
    ''' failing statement is skipped rather than raised.
    ''' </summary>
    Private Function IsKeisenUnderMamezuVisible(ByVal Index As Integer, ByRef h As Single) As Boolean
        '***********************************************
        'Index> 0〜
        'h  : コメントの図面ラインが鉛筆のところより短い範囲
        '***********************************************
        On Error Resume Next

        Dim tmpWidth As Single
        Dim CommentNegaiPageColumn As Integer
        Dim tmpMamezuPageNum As Integer
        Dim bReturn As Boolean
        Dim tmpLeft As Single
        Dim tmpRight As Single
        ' In a two-page layout whose left page is page 0, the drawing page is 1 and the left
        ' page's count is subtracted from Index. Otherwise Index is taken as is.
        If LayoutType = LayoutPage.SinglePage Then
            tmpMamezuPageNum = m_PageNumL
            CommentNegaiPageColumn = 0
        Else
            If m_PageNumL = 0 Then
                Dim kosLeft As Integer
                kosLeft = GetKosu(m_PageNumL)
                tmpMamezuPageNum = 1
                CommentNegaiPageColumn = kosLeft
            Else
                tmpMamezuPageNum = m_PageNumL
                CommentNegaiPageColumn = 0
            End If
        End If
        ' Converts to a global picture number: pictures on all earlier pages, plus Index + 1,
        ' minus the column offset. If earlier pages hold 12 and Index is 1, the result is 14.
        tmpMamezuPageNum = GetTotalKosu(tmpMamezuPageNum - 1) + Index + 1 - CommentNegaiPageColumn
        If cPageAttribute.GetMamezuShow(cPageAttribute.GetPicPageNum(tmpMamezuPageNum)) Then
            ' Numbers outside MamezuShowArray's bounds are treated as "no drawing": h = 0 and the
            ' result is True.
            If tmpMamezuPageNum >= 0 And tmpMamezuPageNum <= GetUbound(MamezuShowArray, 0) Then '660枚以上の場合にエラーになっていた20061012
                If MamezuShowArray(tmpMamezuPageNum) Then
                    With frmAlbum
                        If GetUbound(.ExMamezu, 0) >= Index Then
                            If .ExMamezu(Index) IsNot Nothing Then
                                ' tmpLeft is the gap from the comment's left edge to the drawing;
                                ' tmpRight is the gap from the drawing's right edge to the
                                ' comment's right edge.
                                tmpLeft = .ExMamezu(Index).Left - .ExComment(Index).Left ' コメントの左上ｘ座標を原点として、図面の左上ｘ座標
                                tmpRight = .ExComment(Index).Width - tmpLeft - .ExMamezu(Index).Width ' コメントの幅 - 表示した図面の左上ｘ座標(tmpLeft) - 図面の幅 = コメントの右から図面の右の幅
                                tmpWidth = .ExComment(Index).Width
                                ' Comment width over the larger side gap decides the case. Width
                                ' 200, left gap 40 and drawing 100 give a right gap of 60, and 200
                                ' / 60 ≈ 3.3 ≥ 2.5, so the area below the drawing's top is
                                ' excluded. A zero larger gap divides to infinity and also takes
                                ' this branch.
                                If tmpWidth / GetMax(tmpLeft, tmpRight) >= 2.5 Then ' 図面の幅とコメントの右から図面の右の幅の比較。
                                    bReturn = False
                                    h = .ExComment(Index).Top + .ExComment(Index).Height - .ExMamezu(Index).Top ' コメントの上からコメントの幅＝コメントの縦、コメントの上からの縦−（コメントの上の座標−図面の上座標）
                                Else
                                    bReturn = True
                                    h = 0 ' コメント枠の幅に比べて図面の幅が小さいため、鉛筆の上にコメント線を引く
                                End If
                            End If
                        End If
                    End With
                    ' If no drawing control exists at Index, the result is False and h is left as
                    ' the caller passed it.
                    Return bReturn
                Else
                    h = 0
                    Return True
                End If
            Else
                h = 0
                Return True
            End If
        Else
            h = 0
            Return True
        End If

    End Function

    ''' <summary>
    ''' On equal values, the first argument is returned.
    ''' </summary>
    Private Function GetMax(ByVal c1 As Single, ByVal c2 As Single) As Single
        ' 表示座標が大きい方を返す
        If c1 >= c2 Then
            Return c1
        Else
            Return c2
        End If
    End Function

    ''' <summary>
    ''' Re-applies font attributes to the header, footer, titles and comments of the current page.
    ''' In two-page layouts the next page is also done. Left-page elements are only touched when
    ''' their page flag is on, while right-page elements always go through the setters, which set
    ''' Visible from the flag themselves.
    ''' </summary>
    Public Sub AlbumFormatSetting()
        Dim IntWk As Integer
        Dim PageKosu1 As Integer
        Dim PageKosu2 As Integer
        ' Right-page titles and comments follow the left page's controls in the same arrays. With
        ' 4 on the left and 3 on the right, the right page uses indexes 4 to 6.
        PageKosu1 = GetKosu(m_PageNumL)
        PageKosu2 = GetKosu(m_PageNumL + 1)
        Dim tmpPageNum As Integer
        tmpPageNum = m_PageNumL
        ' Each setter also sets m_FlagText on entry and clears it on exit, so the flag is already
        ' False after the first setter returns.
        m_FlagText = True
        With frmAlbum
            If GetFlagHeader(tmpPageNum) Then
                SetHeaderAttri(.TextHeader(0), tmpPageNum)
            End If
            If LayoutType = LayoutPage.DoublePage Or LayoutType = LayoutPage.Single_DoublePage Then
                SetHeaderAttri(.TextHeader(1), tmpPageNum + 1)
            End If
            If GetFlagFooter(tmpPageNum) Then
                SetFooterAttri(.TextFooter(0), tmpPageNum)
            End If
            If LayoutType = LayoutPage.DoublePage Or LayoutType = LayoutPage.Single_DoublePage Then
                SetFooterAttri(.TextFooter(1), tmpPageNum + 1)
            End If
            If GetFlagTitle(tmpPageNum) Then
                For IntWk = 1 To PageKosu1
                    SetExTitleAttri(frmAlbum.ExTitle(IntWk - 1), tmpPageNum)
                Next IntWk
            End If
            If LayoutType = LayoutPage.DoublePage Or LayoutType = LayoutPage.Single_DoublePage Then
                For IntWk = 1 To PageKosu2
                    SetExTitleAttri(frmAlbum.ExTitle(IntWk - 1 + PageKosu1), tmpPageNum + 1)
                Next
            End If
            If GetFlagComment(tmpPageNum) Then
                For IntWk = 1 To PageKosu1
                    SetExCommentAttri(frmAlbum.ExComment(IntWk - 1), tmpPageNum)
                Next IntWk
            End If
            If LayoutType = LayoutPage.DoublePage Or LayoutType = LayoutPage.Single_DoublePage Then
                For IntWk = 1 To PageKosu2
                    SetExCommentAttri(frmAlbum.ExComment(IntWk - 1 + PageKosu1), tmpPageNum + 1)
                Next
            End If
        End With
        m_FlagText = False
    End Sub
    ''' <summary>
    ''' Sets the control's default colour and font, then selects all text and reapplies face, style,
    ''' alignment and colour, keeping the current sizes. The caret is restored and visibility
    ''' follows the header flag. If the whole text mixes fonts, SelectionFont can be Nothing; the
    ''' resulting exception ends in the Catch with later settings unapplied.
    ''' </summary>
    Public Sub SetHeaderAttri(ByVal TextHeader As RichTextBoxEx, ByVal tmpPageNum As Integer)
        Dim SelectInt As Integer
        Try
            Dim tmpFontStyle As System.Drawing.FontStyle
            Dim tmpBoolShow As Boolean
            tmpBoolShow = GetFlagHeader(tmpPageNum)
            If GetHeaderFontBold(tmpPageNum) Then tmpFontStyle = tmpFontStyle Or FontStyle.Bold
            If GetHeaderULine(tmpPageNum) Then tmpFontStyle = tmpFontStyle Or FontStyle.Underline
            m_FlagText = True
            With TextHeader
                ' 16384    'RTBに多く文字列を入れると発生(2147483647文字)
                SelectInt = .SelectionStart
                .ForeColor = ToColor(GetAlbumRGBColor(GetHeaderFontColor(tmpPageNum)))
                .Font = New System.Drawing.Font(GetFontNameArray(GetHeaderFontName(tmpPageNum)), .Font.Size, tmpFontStyle)
                .SelectAll()
                .SelectionAlignment = GetHeaderAlignH(tmpPageNum)
                .SelectionFont = New System.Drawing.Font(GetFontNameArray(GetHeaderFontName(tmpPageNum)), .SelectionFont.Size, tmpFontStyle)
                .SelectionColor = ToColor(GetAlbumRGBColor(GetHeaderFontColor(tmpPageNum)))
                .SelectionLength = 0
                .SelectionStart = SelectInt
                .Visible = tmpBoolShow
            End With
            m_FlagText = False
        Catch
            m_FlagText = False
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the header setter, driven by the footer settings of the page.
    ''' </summary>
    Public Sub SetFooterAttri(ByVal TextFooter As RichTextBoxEx, ByVal tmpPageNum As Integer)
        Dim SelectInt As Integer
        Try
            Dim tmpFontStyle As System.Drawing.FontStyle
            Dim tmpBoolShow As Boolean
            tmpBoolShow = GetFlagFooter(tmpPageNum)
            If GetFooterFontBold(tmpPageNum) Then tmpFontStyle = tmpFontStyle Or FontStyle.Bold
            If GetFooterULine(tmpPageNum) Then tmpFontStyle = tmpFontStyle Or FontStyle.Underline
            m_FlagText = True
            With TextFooter
                ' 16384    'RTBに多く文字列を入れると発生(2147483647文字)
                SelectInt = .SelectionStart
                .ForeColor = ToColor(GetAlbumRGBColor(GetFooterFontColor(tmpPageNum)))
                .Font = New System.Drawing.Font(GetFontNameArray(GetFooterFontName(tmpPageNum)), .Font.Size, tmpFontStyle)
                .SelectAll()
                .SelectionAlignment = GetFooterAlignH(tmpPageNum)
                .SelectionFont = New System.Drawing.Font(GetFontNameArray(GetFooterFontName(tmpPageNum)), .SelectionFont.Size, tmpFontStyle)
                .SelectionColor = ToColor(GetAlbumRGBColor(GetFooterFontColor(tmpPageNum)))
                .SelectionLength = 0
                .SelectionStart = SelectInt
                .Visible = tmpBoolShow
            End With
            m_FlagText = False
        Catch
            m_FlagText = False
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the header setter, driven by the title settings of the page.
    ''' </summary>
    Public Sub SetExTitleAttri(ByVal ExTitle As RichTextBoxEx, ByVal tmpPageNum As Integer)
        Dim SelectInt As Integer
        Try
            Dim tmpFontStyle As System.Drawing.FontStyle
            Dim tmpBoolShow As Boolean
            tmpBoolShow = GetFlagTitle(tmpPageNum)
            If GetTitleFontBold(tmpPageNum) Then tmpFontStyle = tmpFontStyle Or FontStyle.Bold
            If GetTitleULine(tmpPageNum) Then tmpFontStyle = tmpFontStyle Or FontStyle.Underline
            m_FlagText = True
            With ExTitle
                ' 16384    'RTBに多く文字列を入れると発生(2147483647文字)
                SelectInt = .SelectionStart
                .ForeColor = ToColor(GetAlbumRGBColor(GetTitleFontColor(tmpPageNum)))
                .Font = New System.Drawing.Font(GetFontNameArray(GetTitleFontName(tmpPageNum)), .Font.Size, tmpFontStyle)
                .SelectAll()
                .SelectionAlignment = GetTitleAlignH(tmpPageNum)
                .SelectionFont = New System.Drawing.Font(GetFontNameArray(GetTitleFontName(tmpPageNum)), .SelectionFont.Size, tmpFontStyle)
                .SelectionColor = ToColor(GetAlbumRGBColor(GetTitleFontColor(tmpPageNum)))
                .SelectionLength = 0
                .SelectionStart = SelectInt
                .Visible = tmpBoolShow
            End With
            m_FlagText = False
        Catch
            m_FlagText = False
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the header setter, driven by the comment settings, except that the
    ''' selection font is applied before the alignment.
    ''' </summary>
    Public Sub SetExCommentAttri(ByVal TextComment As RichTextBoxEx, ByVal tmpPageNum As Integer)
        Dim SelectInt As Integer
        Try
            Dim tmpFontStyle As System.Drawing.FontStyle
            Dim tmpBoolShow As Boolean
            tmpBoolShow = GetFlagComment(tmpPageNum)
            If GetCommentFontBold(tmpPageNum) Then tmpFontStyle = tmpFontStyle Or FontStyle.Bold
            If GetCommentULine(tmpPageNum) Then tmpFontStyle = tmpFontStyle Or FontStyle.Underline
            m_FlagText = True
            With TextComment
                ' 16384    'RTBに多く文字列を入れると発生(2147483647文字)
                SelectInt = .SelectionStart
                .ForeColor = ToColor(GetAlbumRGBColor(GetCommentFontColor(tmpPageNum)))
                .Font = New System.Drawing.Font(GetFontNameArray(GetCommentFontName(tmpPageNum)), .Font.Size, tmpFontStyle)
                .SelectAll()
                '行の間隔を設定を入れると、全ＳＥＬＥＣＴを選択時にエラーになる
                .SelectionFont = New System.Drawing.Font(GetFontNameArray(GetCommentFontName(tmpPageNum)), .SelectionFont.Size, tmpFontStyle)
                .SelectionAlignment = GetCommentAlignH(tmpPageNum)
                .SelectionColor = ToColor(GetAlbumRGBColor(GetCommentFontColor(tmpPageNum)))
                .SelectionLength = 0
                .SelectionStart = SelectInt
                .Visible = tmpBoolShow
            End With
            m_FlagText = False
        Catch
            m_FlagText = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new control with no parent, used as an off-screen RTF work area.
    ''' </summary>
    Public Function MakeRichTextBox1() As RichTextBoxEx
        Dim RichTextBox1 As New RichTextBoxEx
        Return RichTextBox1
    End Function

    ''' <summary>
    ''' The parameter is ByVal, so setting it to Nothing does not clear the caller's variable.
    ''' Errors from Dispose are ignored.
    ''' </summary>
    Public Sub DisposeRichTextBox1(ByVal RichTextBox1 As RichTextBoxEx)
        Try
            If Not RichTextBox1 Is Nothing Then
                RichTextBox1.Dispose()
                RichTextBox1 = Nothing
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Removes from RTF the second font-size run, the font table entry for font 1, and the \f1
    ''' switches. Searches run on a masked copy where "\fswiss" and "\fscript" cannot match "\fs".
    ''' The mask keeps the length, so positions found there index the same text in strRet before any
    ''' removal.
    ''' </summary>
    Public Function DeleteSecondFont(ByVal TextRTF As String) As String
        'RichTextBoxが01\fs-20と01\f1を入れる条件
        '65535文字以上&&1番目の\fsの前に文字列がある&&1番目の\fsの後に文字列がある&&
        '2つめの\fsの後に文字がある&&2つめの\fsの後の文字列が65535文字以上
        If TextRTF = String.Empty Then Return String.Empty
        Dim t1, i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim s1 As String
        Dim strRet As String
        Dim strWK As String
        DeleteSecondFont = TextRTF
        strRet = TextRTF
        strWK = TextRTF
        strWK = Replace(strWK, "\fswiss", "\fawiss") '"\fs"があるときthirdがエラー
        strWK = Replace(strWK, "\fscript", "\facript") '"\fs"があるときthirdがエラー
        '最初の"\fs"を捜す
        i = strWK.IndexOf("\fs")
        If i > -1 Then
            '２個目の"\fs"を捜す
            j = strWK.IndexOf("\fs", i + 1)
            If j > -1 Then
                '２個目の"\fs"後にある最初の"\"を捜す
                k = strWK.IndexOf("\", j + 1)
                If k > -1 Then
                    '２個目の"\fs"から次の"\"の前までの文字列
                    s1 = strRet.Substring(j, k - j)
                    '２個目以降の"\fs"を削除する
                    strRet = strRet.Substring(0, j) & Replace(strRet, s1, "", j + 1)
                End If
            End If
        End If
        '最初の"{\f1"を捜す
        t1 = strWK.IndexOf("{\f1")
        If t1 > -1 Then
            '(2003/07/16)
            '"{\f1"後にある最初の";}"を捜す
            j = strWK.IndexOf(";}", t1 + 1)
            If j > -1 Then
                '"{\f1"から";}"までの文字列
                s1 = strRet.Substring(t1, j - t1 + 2)
                '"{\f1 ... ;}"を削除する
                strRet = Replace(strRet, s1, "")
            End If
        End If
        '"\f1"を捜す
        j = strWK.IndexOf("\f1", t1 + 1)
        If j > -1 Then
            '"\f1"を削除する
            strRet = Replace(strRet, "\f1", "")
        End If
        DeleteSecondFont = strRet
    End Function

    ''' <summary>
    ''' Copies the formatting of a trailing newline onto the empty last line, but only when the
    ''' caret position k equals the text length and the text ends with LF. Otherwise nothing
    ''' changes.
    ''' </summary>
    Public Sub RTFLastLfFontSetting(ByVal RichTextBox1 As RichTextBoxEx, ByVal k As Integer)
        Dim s As String
        Dim tmpBoolBold As Boolean
        Dim tmpBoolUnderLine As Boolean
        Dim emFontColor As System.Drawing.Color
        s = RichTextBox1.Text
        If s.Length = 0 Then Exit Sub
        With RichTextBox1
            If (k = s.Length) And s.Substring(s.Length - 1, 1).Equals(vbLf) Then
                '文字数を取得
                'End Of File (LF)コードも計算してしまう
                'End Of File (LF)コードだけ通らないとき.Selectionによりフォントの設定が先頭と

                '改行のフォント設定を続ける。
                '最後の改行キャラクタ位置にセットする
                '2380の時\fs22だけだった。
                .SelectionStart = s.Length - 1
                .SelectionLength = 0
                ' Colour and bold are read from the newline character itself, which holds the
                ' formatting of the last typed line.
                emFontColor = .SelectionColor
                tmpBoolBold = .SelectionFont.Bold
                tmpBoolUnderLine = .SelectionFont.Underline
                '次の行(空行)にカーソル位置を移動する
                .SelectionStart = s.Length
                .SelectionLength = 0
                'フォントの色を設定する
                .SelectionColor = emFontColor
                ' Bold is added, or removed with Xor only after checking it is set, so the empty
                ' line matches the newline's weight.
                If tmpBoolBold Then
                    If .SelectionFont IsNot Nothing Then
                        .SelectionFont = New System.Drawing.Font(.SelectionFont, .SelectionFont.Style Or System.Drawing.FontStyle.Bold)
                    End If
                Else
                    If .SelectionFont IsNot Nothing Then
                        If CBool(.SelectionFont.Style And System.Drawing.FontStyle.Bold) Then
                            .SelectionFont = New System.Drawing.Font(.SelectionFont, .SelectionFont.Style Xor System.Drawing.FontStyle.Bold)
                        End If
                    End If
                End If
                ' Underline follows the module's m_FontULine setting, not the newline's own
                ' underline.
                If m_FontULine Then
                    If .SelectionFont IsNot Nothing Then
                        .SelectionFont = New System.Drawing.Font(.SelectionFont, .SelectionFont.Style Or System.Drawing.FontStyle.Underline)
                    End If
                Else
                    If .SelectionFont IsNot Nothing Then
                        If CBool(.SelectionFont.Style And System.Drawing.FontStyle.Underline) Then
                            .SelectionFont = New System.Drawing.Font(.SelectionFont, .SelectionFont.Style Xor System.Drawing.FontStyle.Underline)
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Loads the stored RTF for comment IntWk into ExComment. It is first rebuilt in a hidden box
    ''' that has the comment's current face and size, the alignment of the picture's page and the
    ''' scaled line spacing, then stripped of extra font runs. Errors are skipped by On Error Resume
    ''' Next, and an index past the array's upper bound does nothing.
    ''' </summary>
    Public Sub OutPutRTFCommentArray(ByVal ExComment As RichTextBoxEx, ByVal IntWk As Integer, ByVal tmpPageScale As Single)
        On Error Resume Next
        If GetUbound(RTFCommentArray, 0) < IntWk Then
            Exit Sub
        End If

        Dim TextBox1 As RichTextBoxEx
        TextBox1 = MakeRichTextBox1()
        m_FlagText = True
        Dim TmpRTFCmtText As String
        With TextBox1
            Dim fontname As String
            .Visible = False
            Dim fontSize As Single
            fontSize = ExComment.SelectionFont.Size
            fontname = ExComment.SelectionFont.Name
            ' The font is set through the base RichTextBox property, using the name and size of
            ' ExComment's current selection with a regular style.
            CType(TextBox1, Windows.Forms.RichTextBox).Font = New System.Drawing.Font(fontname, fontSize, Drawing.FontStyle.Regular)
            .Rtf = RTFCommentArray(IntWk)
            ' Alignment comes from the page that holds picture IntWk, so comments keep their own
            ' page's setting in two-page views.
            SetRichTextSelFontAttri(TextBox1, fontname, fontSize, GetCommentAlignH(GetPicPageNum(IntWk)), False)
            SetLineSpace(TextBox1, tmpPageScale, TextBoxType.CommentType)
            TmpRTFCmtText = .Rtf
            TmpRTFCmtText = DeleteSecondFont(TmpRTFCmtText)
        End With
        Dim tmpSelInt As Integer
        With ExComment
            tmpSelInt = .SelectionStart
            .Rtf = TmpRTFCmtText
            ' The caret saved before loading is passed as k, so the trailing-newline fix only runs
            ' if that caret equals the new text length.
            RTFLastLfFontSetting(ExComment, tmpSelInt)
            .SelectionStart = tmpSelInt
            .Refresh()
        End With
        m_FlagText = False
        ' The hidden work box is released only here, after m_FlagText has been lowered.
        DisposeRichTextBox1(TextBox1)
    End Sub


End Module
