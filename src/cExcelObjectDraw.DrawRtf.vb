' Copies character formatting from RTF text onto text that is already in worksheet cells, so that
' Excel shows the same colour, bold and underline runs. ExcelCommentSeparateDrawRTF spreads one
' comment over consecutive rows, one row per wrapped line as laid out in the form's shared rich
' text box, while ExcelDrawRTF formats a single cell. Both load the RTF into a hidden
' RichTextBoxEx set to the given face and size, then read each character's SelectedRtf and test it
' with GetFontColor, IsFontBold and IsFontULine. A run's style is written through
' Characters(start, length).Font only when the next character's style differs or the text ends.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel
Partial Module cExcelObjectDraw
    ''' <summary>
    ''' The target rows must already hold the wrapped line texts, with row CellRow + i - 1 holding
    ''' line i, because formatting is applied by position to what each cell shows.
    ''' </summary>
    Private Sub ExcelCommentSeparateDrawRTF(ByVal CellRow As Integer, ByVal CellCol As Integer, ByVal PageNum As Integer, ByVal strCommentText As String, ByVal rtfCommentText As String, ByVal strFontName As String, ByVal sngFontSize As Single, ByVal xlSheet As Excel.Worksheet)
        'ExcelDrawRTF モジュールのコピー
        Dim cf As CharFormat
        Dim FontBold As Boolean
        Dim FontColor As Integer
        Dim FontUnderline As Integer
        Dim i As Integer
        Dim FLine() As String
        Dim j As Integer
        Dim Num As Integer
        Dim oldFontBold As Boolean
        Dim oldFontColor As Integer
        Dim oldFontUnderline As Integer
        Dim rtb As RichTextBoxEx
        Dim rtb2 As RichTextBoxEx
        Dim sizefComment As SizeF
        Dim Start As Integer
        Dim strRTF As String
        Dim strText As String
        Dim strTemp As String
        Dim TextLen As Integer

        ' Offsets walked by l index this plain text, which falls back to the box's own text when
        ' no plain comment is given.
        Dim strRtfCommentText As String = strCommentText

        cf = New CharFormat
        Dim LineNum As Integer
        Dim l As Integer 'LineNum

        Dim xlRange As Excel.Range
        Dim xlRangeCell As Excel.Range
        Dim xlFont = Nothing
        Dim xlObj = Nothing
        ' Any failing COM call or out-of-range Substring resumes at the next statement, so one bad
        ' cell leaves partial formatting rather than stopping the export.
        On Error Resume Next

        If rtfCommentText = String.Empty Then Exit Sub

        rtb = New RichTextBoxEx
        frmAlbum.Controls.Add(rtb)
        With rtb
            .Visible = False
            .Rtf = rtfCommentText

            'フォントセット
            cf.cbSize = Marshal.SizeOf(cf)
            ' Only the face name and height are filled in before the structure is sent to the
            ' whole text, so per-character colour, bold and underline stay for the later reads.
            cf.dwMask = -1610612736
            cf.szFaceName = strFontName
            cf.yHeight = sngFontSize * CPointToTwip
            cAPIFunctions.SendMessageCharFormat(.Handle.ToInt32, EM_SETCHARFORMAT, SCF_ALL, cf)
            'RichTextBox のフォント変更

            If strRtfCommentText = String.Empty Then
                strRtfCommentText = .Text
            End If


        End With

        ' The shared form box is sized to the page's comment area so its line breaks give the
        ' rows; it is emptied and hidden at the end.
        rtb2 = frmAlbum.rtb '画像の上に書くテキスト用のテキストボックス


        Call GetAlbumCommentSize(PageNum, sizefComment, m_FlagPaperSize, True) 'with GDIpuls
        '項目の設定のコメント型のテキストボックスの座標値、サイズ値を計算
        cPrintExcelSaveCommentSeparate.SetExcelSaveRichTextBox(rtb2, PageNum, strCommentText, rtfCommentText, sizefComment)


        ' The zero-based line of the text end plus one is the line count, e.g. text wrapping onto
        ' three lines gives 2 + 1 = 3.
        LineNum = rtb2.GetLineFromCharIndex(rtb2.TextLength) + 1

        ReDim FLine(LineNum - 1)
        For l = 1 To LineNum
            FLine(l - 1) = GetLine(rtb2, l, LineNum)
        Next


        xlRange = xlSheet.Cells
        ' l is the offset into the comment text consumed by earlier lines; every line, skipped or
        ' not, must add its length so the next row reads the right characters.
        l = 0

        For i = 1 To LineNum

            If IsLineTextEmpty(FLine(i - 1)) = True Then

                If FLine(i - 1) <> String.Empty Then
                    l = l + FLine(i - 1).Length
                End If

            Else


                ' Each row starts from Excel defaults (black, not bold, underline -4142), so a row
                ' starting in plain text writes nothing until its first style change.
                oldFontColor = 0
                oldFontBold = False
                oldFontUnderline = -4142
                Start = 1

                xlRangeCell = xlRange(CellRow + i - 1, CellCol)
                strTemp = xlRangeCell.Text
                ' A row whose cell shows no text gets no formatting but still advances l.
                If strTemp = String.Empty Then
                    MRComObject(xlRangeCell, False)

                    If FLine(i - 1) <> String.Empty Then
                        l = l + FLine(i - 1).Length
                    End If


                Else


                    ' Start is the 1-based cell position where the pending run begins, and j
                    ' counts characters of this line already read.
                    TextLen = FLine(i - 1).Length
                    Start = 1
                    j = 0
                    Do
                        strText = strRtfCommentText.Substring(l, 1)

                        With rtb
                            ' The plain-text offset is turned into a box selection index by
                            ' GetSelectionStart; the one-character SelectedRtf carries the colour
                            ' table and that character's formatting.
                            .SelectionStart = GetSelectionStart(strRtfCommentText, l)
                            .SelectionLength = 1
                            strRTF = .SelectedRtf
                        End With

                        FontColor = GetFontColor(strRTF)

                        If IsFontBold(strRTF) = False Then
                            FontBold = False
                        Else
                            FontBold = True
                        End If

                        If IsFontULine(strRTF) = False Then
                            ' The values -4142 and 2 are Excel's underline styles for none and
                            ' single.
                            FontUnderline = -4142
                        Else

                            FontUnderline = 2

                        End If
                        If FontColor <> oldFontColor Or FontBold <> oldFontBold Or _
                            FontUnderline <> oldFontUnderline Then

                            ' Num is j - Start + 2, one past the finished run; that extra
                            ' character opens the new run and is rewritten later. For "abCD" with
                            ' CD bold: at j = 2, Characters(1, 3) gets plain and Start becomes 3;
                            ' at the end Characters(3, 2) gets bold, overwriting position 3.
                            Num = j + 1 - Start + 1
                            ' Keeps the range within the cell's displayed text when it is shorter
                            ' than the line.
                            If Num > strTemp.Length Then Num = strTemp.Length
                            xlFont = xlRangeCell.Characters(Start, Num)
                            xlObj = xlFont.Font


                            'フォントセット
                            With xlObj
                                .Bold = oldFontBold
                                .Color = oldFontColor
                                .Underline = oldFontUnderline
                            End With

                            oldFontColor = FontColor
                            oldFontBold = FontBold
                            oldFontUnderline = FontUnderline
                            Start = j + 1

                            MRComObject(xlFont, False)
                            MRComObject(xlObj, False)

                        End If
                        j = j + 1

                        l = l + 1

                        ' After the last character the pending run is j - Start + 1 long, styled
                        ' with the stored old values, which already hold that run's style.
                        If j >= TextLen Then

                            Num = j + 1 - 1 - Start + 1
                            If Num > strTemp.Length Then Num = strTemp.Length
                            xlFont = xlRangeCell.Characters(Start, Num)
                            xlObj = xlFont.Font


                            'フォントセット
                            With xlObj
                                .Bold = oldFontBold
                                .Color = oldFontColor
                                .Underline = oldFontUnderline
                            End With

                            MRComObject(xlFont, False)
                            MRComObject(xlObj, False)
                            Exit Do

                        End If
                    Loop Until j >= TextLen

                    MRComObject(xlRangeCell, False)

                End If
            End If

        Next
        MRComObject(xlRange, False)

        ' The hidden box is removed and disposed, and the shared box is left empty and hidden.
        frmAlbum.Controls.Remove(rtb)
        rtb.Dispose()
        rtb = Nothing

        rtb2.Text = String.Empty
        rtb2.Rtf = String.Empty
        rtb2.Visible = False
    End Sub
    Private Sub ExcelDrawRTF(ByVal CellRow As Integer, ByVal CellCol As Integer, ByVal rtfText As String, _
    ByVal strFontName As String, ByVal sngFontSize As Single, ByVal xlSheet As Excel.Worksheet)

        Dim cf As New CharFormat
        Dim FontBold As Boolean
        Dim FontColor As Integer
        Dim FontUnderline As Integer
        Dim Num As Integer
        Dim oldFontBold As Boolean
        Dim oldFontColor As Integer
        Dim oldFontUnderline As Integer
        Dim rtb As RichTextBoxEx
        Dim Start As Integer
        Dim strRTF As String
        Dim strText As String
        Dim strTemp As String
        Dim TextLen As Integer
        Dim pos As Integer

        Dim xlRange As Excel.Range
        Dim xlFont = Nothing
        Dim xlObj = Nothing
        On Error Resume Next
        xlRange = xlSheet.Cells

        ' The cell's own text supplies the character offsets, so the plain text of rtfText must
        ' match it position for position.
        Dim xlRangeCell As Excel.Range = xlRange(CellRow, CellCol)
        strTemp = xlRangeCell.Text

        ' An empty cell releases both COM references and returns before any box is created.
        If strTemp = String.Empty Then
            MRComObject(xlRangeCell, False)

            MRComObject(xlRange, False)

            Exit Sub
        End If

        ' TextLen is the last zero-based index, e.g. "abc" gives 2.
        TextLen = strTemp.Length - 1

        rtb = New RichTextBoxEx

        frmAlbum.Controls.Add(rtb)
        With rtb
            .Visible = False
            .Rtf = rtfText

            'フォントセット
            cf.cbSize = Marshal.SizeOf(cf)
            cf.dwMask = -1610612736
            cf.szFaceName = strFontName
            cf.yHeight = sngFontSize * CPointToTwip
            cAPIFunctions.SendMessageCharFormat(.Handle.ToInt32, EM_SETCHARFORMAT, SCF_ALL, cf)
            'RichTextBox のフォント変更
        End With



        oldFontColor = 0
        oldFontBold = False
        oldFontUnderline = -4142
        ' Start is a zero-based index into the cell text, pos the 1-based cell position where the
        ' pending run begins.
        Start = 0
        pos = 1


        Do
            strText = strTemp.Substring(Start, 1)

            With rtb
                .SelectionStart = GetSelectionStart(strTemp, Start)
                .SelectionLength = 1
                strRTF = .SelectedRtf
            End With


            FontColor = GetFontColor(strRTF)
            If IsFontBold(strRTF) = False Then
                FontBold = False
            Else
                FontBold = True
            End If

            If IsFontULine(strRTF) = False Then
                FontUnderline = -4142
            Else

                FontUnderline = 2

            End If


            If FontColor <> oldFontColor Or FontBold <> oldFontBold Or FontUnderline <> oldFontUnderline Then

                ' As with the comment rows, Num reaches one past the finished run. For "ab" with b
                ' red: at Start = 1, Characters(1, 2) gets black and pos becomes 2.
                Num = Start + 1 - pos + 1
                xlFont = xlRangeCell.Characters(pos, Num)
                xlObj = xlFont.Font


                'フォントセット
                With xlObj
                    .Bold = oldFontBold
                    .Color = oldFontColor
                    .Underline = oldFontUnderline
                End With
                oldFontColor = FontColor
                oldFontBold = FontBold
                oldFontUnderline = FontUnderline
                pos = Start + 1

                MRComObject(xlFont, False)
                MRComObject(xlObj, False)

            End If
            Start = Start + 1
            If Start > TextLen Then


                ' Continuing "ab": Start = 2, pos = 2 gives Num = 1, so Characters(2, 1) gets red.
                Num = Start + 1 - 1 - pos + 1
                If Num > strTemp.Length Then
                    Num = strTemp.Length
                End If
                xlFont = xlRangeCell.Characters(pos, Num)
                xlObj = xlFont.Font

                'フォントセット
                With xlObj
                    .Bold = oldFontBold
                    .Color = oldFontColor
                    .Underline = oldFontUnderline
                End With
                MRComObject(xlFont, False)
                MRComObject(xlObj, False)

                oldFontColor = FontColor
                oldFontBold = FontBold
                oldFontUnderline = FontUnderline

                pos = Start
            End If

        Loop Until Start > TextLen
        MRComObject(xlRangeCell, False)
        MRComObject(xlRange, False)
        frmAlbum.Controls.Remove(rtb)
        rtb.Dispose()
        rtb = Nothing

    End Sub

    ''' <summary>
    ''' 1文字分の選択RTF（SelectedRtf）の文字色を、Excel の Font.Color に渡す RGB 値で返す。
    ''' 色の指定（\cf）がない、または色表にない場合は黒(0)。
    ''' </summary>
    Private Function GetFontColor(ByVal strSelectedRTF As String) As Integer
        Dim ColorTable, ColorNo, c As System.Text.RegularExpressions.Match
        Dim Entries() As String
        ' Only the first colour table is used, and its body may not contain a closing brace.
        ColorTable = System.Text.RegularExpressions.Regex.Match(strSelectedRTF, "\{\\colortbl([^}]*)\}")
        If Not ColorTable.Success Then Return 0
        ' The search begins after the table, so the first \cf in the formatted text picks the
        ' entry.
        ColorNo = System.Text.RegularExpressions.Regex.Match(strSelectedRTF.Substring(ColorTable.Index + ColorTable.Length), "\\cf(\d+)")
        If Not ColorNo.Success Then Return 0
        ' Entry 0 is the text before the first semicolon, usually empty, so \cf0 finds no
        ' red/green/blue and gives 0.
        Entries = ColorTable.Groups(1).Value.Split(";"c)
        If CInt(ColorNo.Groups(1).Value) >= Entries.Length Then Return 0
        c = System.Text.RegularExpressions.Regex.Match(Entries(CInt(ColorNo.Groups(1).Value)), "\\red(\d+)\\green(\d+)\\blue(\d+)")
        If Not c.Success Then Return 0
        ' E.g. "{\colortbl ;\red255\green0\blue0;}" with \cf1 selects entry 1 and returns RGB(255,
        ' 0, 0), which is 255.
        Return RGB(CInt(c.Groups(1).Value), CInt(c.Groups(2).Value), CInt(c.Groups(3).Value))
    End Function
End Module
