' Formats each album comment in the album form's shared rich text box with its page's comment
' font, size and width, so the box's word wrapping fixes where the lines break. GetEachLineText
' reads the wrapped lines back through GetLine and strips their line breaks. The two
' SetExcelSaveCommentSeparateString variants then write those lines into consecutive rows of the
' xlsx or xls report. IsCommentTextOverFlow uses the same formatting to check, before saving,
' whether any comment wraps past the line count its comment area can hold. All of these routines
' reuse frmAlbum.rtb and leave it cleared and hidden afterwards.
Imports System.Runtime.InteropServices

Module cPrintExcelSaveCommentSeparate
    Public Const m_ExcelSaveCommentMargine As Single = 2

#Region "Ex関数"
    ''' <summary>
    ''' Reads the shared Excel-save comment mode and margin flag; CheckTotalPageCommentText
    ''' overrides both while it runs and restores them on exit.
    ''' </summary>
    Public Function GetExcelSaveCommentType() As cPublicVar.EnumExcelSaveCommentType
        Return cPublicVar.m_ExcelSaveCommentType
    End Function
    Public Function GetFlagExcelSaveCommentMargine() As Boolean
        Return cPublicVar.m_FlagExcelSaveCommentMargine
    End Function
#End Region


#Region "サブルーチン"
    ''' <summary>
    ''' Prepares rtb so its wrapping matches the page: it sets the text, applies the page's comment
    ''' font through EM_SETCHARFORMAT, widens the box, then sets the line spacing. Callers read line
    ''' counts from rtb afterwards, so all four steps must happen before any line is measured.
    ''' </summary>
    Public Sub SetExcelSaveRichTextBox( _
           ByVal rtb As RichTextBoxEx, _
           ByVal PageNum As Integer, _
           ByVal strText As String, _
           ByVal strRTFText As String, _
           ByVal sCommentSize As SizeF)

        'コメントエリアの文字を取得する場合のフォントの影響を回避する為に
        '描画処理をシュミレートする。
        Dim CharFormat As New cAPIFunctions.CharFormat
        Dim bFontBold As Boolean
        Dim bFontUline As Boolean
        Dim strFontName As String
        Dim sngCommentFontSize As Single
        Dim TextAreaSizeW As Single
        Dim TextWidth As Single


        strFontName = GetFontNameArray(cPageAttribute.GetCommentFontName(PageNum))
        sngCommentFontSize = cPageAttribute.GetCommentFontSize(PageNum)
        bFontBold = cPageAttribute.GetCommentFontBold(PageNum)
        bFontUline = cPageAttribute.GetCommentULine(PageNum)


        With rtb
            .ScrollBars = RichTextBoxScrollBars.None
            .BorderStyle = BorderStyle.None
            ' The height comes from the comment area. The width set here is replaced below once
            ' the text width is known.
            .Size = New Size(CInt(sCommentSize.Width), CInt(sCommentSize.Height))
            .Visible = True
            'テキストの設定
            If strRTFText <> String.Empty Then
                .Rtf = strRTFText
            Else
                .Text = strText
            End If

            ' The Win32 CHARFORMAT call needs cbSize set to the structure's marshalled size, or
            ' the message is ignored.
            CharFormat.cbSize = Marshal.SizeOf(CharFormat)
            ' The Win32 CFM mask selects the bold, underline, face name and size members, so only
            ' those are applied from this structure.
            CharFormat.dwMask = &HA0000005
            CharFormat.dwEffects = 0
            ' The effect bits follow the Win32 CFE values: 1 is bold and 4 is underline. They are
            ' ORed so that both can be set together.
            If bFontBold = True Then
                CharFormat.dwEffects = 1
            End If
            If bFontUline = True Then
                CharFormat.dwEffects = CharFormat.dwEffects Or &H4
            End If

            CharFormat.szFaceName = strFontName
            ' CHARFORMAT expects yHeight in twips, so the point size is scaled by the
            ' points-to-twips factor.
            CharFormat.yHeight = CInt(sngCommentFontSize * cPublicVar.CPointToTwip)
            ' SCF_ALL applies the format to the whole text, overriding any fonts carried in the
            ' RTF.
            cAPIFunctions.SendMessageCharFormat(.Handle.ToInt32, EM_SETCHARFORMAT, SCF_ALL, CharFormat)

            'テキストボックスの横幅調整
            'テキストボックスの横幅(テキスト本文で使用出来る幅)を取得する
            TextAreaSizeW = cAlbumLayout.GetTextWidth(PageNum, sngCommentFontSize)
            TextWidth = cAlbumLayout.GetTextCommentWidth(PageNum, rtb)
            ' Adds a margin on both sides of the comment text width. For example, a text width of
            ' 300 and a margin width of 10 give a box 320 wide.
            .Width = CInt(TextWidth + (TextAreaSizeW * 2))

            '行間設定
            cAlbumLayout.SetLineSpace(rtb, 1, cPublicVar.TextBoxType.CommentType)

        End With
    End Sub
    ''' <summary>
    ''' Returns wrapped line LineNo (1-based) of rtb, including its trailing line break if it has
    ''' one. TotalLine marks the last line, which runs to the end of the text.
    ''' </summary>
    Public Function GetLine(ByVal rtb As RichTextBoxEx, ByVal LineNo As Integer, ByVal TotalLine As Integer) As String
        Dim NextLineFirstCharIndex As Integer
        Dim strEachLineText As String

        'テキストの指定した行の文字列を取り出す
        Dim FirstCharIndex As Integer = rtb.GetFirstCharIndexFromLine(LineNo - 1)
        If LineNo < TotalLine Then
            NextLineFirstCharIndex = rtb.GetFirstCharIndexFromLine(LineNo) - 1
        Else
            NextLineFirstCharIndex = rtb.Text.Length - 1
        End If

        With rtb
            strEachLineText = .Text
            strEachLineText = strEachLineText.Substring(FirstCharIndex, NextLineFirstCharIndex - FirstCharIndex + 1)
        End With

        Return strEachLineText
    End Function
    ''' <summary>
    ''' Splits comment IntWk into its wrapped lines for PageNum. On an out-of-range index or an
    ''' empty comment it returns early, leaving LineTextArray and TotalLine as the caller passed
    ''' them.
    ''' </summary>
    Private Sub GetEachLineText( _
                ByVal IntWk As Integer, _
                ByVal PageNum As Integer, _
                ByRef LineTextArray() As String, _
                ByRef TotalLine As Integer)

        Dim strLineText As String
        Dim tmpRichTextBoxEx As RichTextBoxEx
        Dim sCommentSize As SizeF
        Dim strComment As String
        Dim strRTFComment As String

        If IntWk > GetUbound(cPublicVar.CommentArray, 0) Then
            Exit Sub
        End If

        strComment = cPublicVar.CommentArray(IntWk)
        strRTFComment = cPublicVar.RTFCommentArray(IntWk)

        If strComment = String.Empty And strRTFComment = String.Empty Then
            Exit Sub
        End If

        ' The album form's rich text box serves as the measuring surface, so it is cleared and
        ' hidden again at the end.
        tmpRichTextBoxEx = frmAlbum.rtb
        cAlbumLayout.GetAlbumCommentSize(PageNum, sCommentSize, cPublicVar.m_FlagPaperSize, True)

        SetExcelSaveRichTextBox(tmpRichTextBoxEx, PageNum, strComment, strRTFComment, sCommentSize)

        ' The line containing the last character, plus one, gives the number of wrapped lines.
        TotalLine = tmpRichTextBoxEx.GetLineFromCharIndex(tmpRichTextBoxEx.TextLength) + 1

        ReDim LineTextArray(TotalLine - 1)
        For wkLine As Integer = 1 To TotalLine
            strLineText = GetLine(tmpRichTextBoxEx, wkLine, TotalLine)
            ' GetLine keeps the line break, so CR and LF are removed before the text goes into a
            ' cell.
            strLineText = strLineText.Replace(ControlChars.Cr, String.Empty)
            strLineText = strLineText.Replace(ControlChars.Lf, String.Empty)
            LineTextArray(wkLine - 1) = strLineText
        Next

        tmpRichTextBoxEx.Text = String.Empty
        tmpRichTextBoxEx.Rtf = String.Empty
        tmpRichTextBoxEx.Visible = False
    End Sub
    ''' <summary>
    ''' Writes the wrapped lines of comment IntWk down column CellCol of the xlsx report, starting
    ''' at CellRow. At most tmpRows rows are filled, or tmpRows + 1 when the row just below that
    ''' range has the same height as the first row.
    ''' </summary>
    Public Sub SetExcelSaveCommentSeparateString( _
                            ByVal CellCol As Integer, _
                            ByVal CellRow As Integer, _
                            ByVal tmpRows As Integer, _
                            ByVal IntWk As Integer, _
                            ByVal PageNum As Integer)
        Dim strLines() As String = Nothing
        Dim sngCurrentRowHeight As Single
        Dim sngDownRowHeight As Single
        Dim TotalLine As Integer  'コメント行数

        GetEachLineText(IntWk, PageNum, strLines, TotalLine)

        ' Nothing is written when the comment produced no lines.
        If GetUbound(strLines, 0) = -1 Then
            Exit Sub
        End If

        sngCurrentRowHeight = CSng(cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow).RowHeight)
        sngDownRowHeight = _
                        CSng(cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow + tmpRows, CellCol, CellRow + tmpRows).RowHeight)

        ' Example: with tmpRows = 3 and equal heights at CellRow and CellRow + 3, four rows are
        ' allowed. A six-line comment then fills four rows and the last two lines are dropped.
        If sngCurrentRowHeight = sngDownRowHeight Then
            tmpRows = tmpRows + 1
        End If

        If TotalLine > tmpRows Then
            TotalLine = tmpRows
        End If

        ' Each line goes into its own cell, one row further down per line.
        For wkLine As Integer = 1 To TotalLine
            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow + wkLine - 1, CellCol, CellRow + wkLine - 1).Str = strLines(wkLine - 1)
        Next
    End Sub
    ''' <summary>
    ''' Same row-capacity rule and line placement as the xlsx version, but for the xls report, whose
    ''' row heights are read from RowHeight2.
    ''' </summary>
    Public Sub SetExcelSaveCommentSeparateStringExcel97( _
                            ByVal CellCol As Integer, _
                            ByVal CellRow As Integer, _
                            ByVal tmpRows As Integer, _
                            ByVal IntWk As Integer, _
                            ByVal PageNum As Integer)
        Dim strLines() As String = Nothing
        Dim sngCurrentRowHeight As Single
        Dim sngDownRowHeight As Single
        Dim TotalLine As Integer  'コメント行数

        GetEachLineText(IntWk, PageNum, strLines, TotalLine)

        If GetUbound(strLines, 0) = -1 Then
            Exit Sub
        End If

        sngCurrentRowHeight = CSng(cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(CellCol, CellRow, CellCol, CellRow).RowHeight2)
        sngDownRowHeight = _
                        CSng(cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(CellCol, CellRow + tmpRows, CellCol, CellRow + tmpRows).RowHeight2)

        If sngCurrentRowHeight = sngDownRowHeight Then
            tmpRows = tmpRows + 1
        End If

        If TotalLine > tmpRows Then
            TotalLine = tmpRows
        End If

        For wkLine As Integer = 1 To TotalLine
            cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(CellCol, CellRow + wkLine - 1, CellCol, CellRow + wkLine - 1).Str = strLines(wkLine - 1)
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Returns True when every checked comment fits its area, or when the check throws, and False
    ''' as soon as a wrapped line beyond the area's capacity holds text. All pages of every tab
    ''' marked for output are checked for the all-pages selection; otherwise the
    ''' StartPageNum..EndPageNum range of the current tab is checked.
    ''' </summary>
    Public Function IsCommentTextOverFlow( _
                    ByVal tmpExcelPageSelect As cPrinterSetting.PageSelect, _
                    ByVal StartPageNum As Integer, _
                    ByVal EndPageNum As Integer) As Boolean
        If tmpExcelPageSelect = cPrinterSetting.PageSelect.MM_AllPage Then
            Return CheckTotalPageCommentText()
        Else
            Return CheckIndicatedPageCommentText(StartPageNum, EndPageNum)
        End If
    End Function

#Region "全てのページのコメントがはみ出さずにセット出来るかチェック"
    ''' <summary>
    ''' Walks every output tab and every page with comments, formats each non-empty comment in the
    ''' shared box and looks for text on lines past the area's capacity.
    ''' </summary>
    Private Function CheckTotalPageCommentText() As Boolean
        '全てのページのコメントがはみ出さずにセット出来るかチェック

        Dim tmpRtb As RichTextBoxEx = frmAlbum.rtb

        Dim blnCheck As Boolean = True
        Dim TotalPageNum As Integer
        Dim wkKosu As Integer
        Dim aryPageKosu As Integer
        Dim strComment As String
        Dim strRTFComment As String
        Dim sngLineHeight As Single
        Dim sngCommentSize As SizeF
        Dim intMaxLine As Integer
        Dim wkCurLine As Integer

        Dim tmpCommentType As cPublicVar.EnumExcelSaveCommentType = cPublicVar.m_ExcelSaveCommentType
        Dim tmpExcelSaveCommentMargine As Boolean = cPublicVar.m_FlagExcelSaveCommentMargine

        Dim strPartOfText As String

        Try
            ' The comment sizes are computed with the mode forced to separate and the margin off.
            ' The saved values are put back on both the normal and the exception path.
            cPublicVar.m_ExcelSaveCommentType = cPublicVar.EnumExcelSaveCommentType.MM_Separate
            cPublicVar.m_FlagExcelSaveCommentMargine = False

            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)

            cAlbumLayout.m_FlagDraw = True

            For intTabCount As Integer = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                ' Tabs not marked for output are skipped entirely.
                If cPublicVar.m_GroupTabOutPut(intTabCount) = False Then
                    Continue For
                End If
                cAlbumMultiShow.AlbumMultiShowSetData(intTabCount)

                TotalPageNum = cPublicVar.m_TotalpageNum

                ' The comment arrays are indexed from 1 within each tab's data, so the index
                ' restarts for every tab.
                aryPageKosu = 1

                For PageCount As Integer = 1 To TotalPageNum
                    If cPageAttribute.GetFlagComment(PageCount) = True Then
                        wkKosu = cPageAttribute.GetKosu(PageCount)
                        cAlbumLayout.GetAlbumCommentSize(PageCount, sngCommentSize, cPublicVar.m_FlagPaperSize, False)

                        'その設定で実際にテキストボックスに文字を入れてみる
                        sngLineHeight = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(PageCount, cPrinterSetting.vbReportOutPut.MM_ExcelSave)

                        ' Example: a comment area 100 high with a line height of 40 gives 100 / 13
                        ' = 7.69, which truncates to 7 lines.
                        intMaxLine = CInt(Int(sngCommentSize.Height / (sngLineHeight * 0.325)))

                        For wkKosuNum As Integer = 1 To wkKosu

                            strComment = cPublicVar.CommentArray(aryPageKosu)
                            strRTFComment = cPublicVar.RTFCommentArray(aryPageKosu)

                            If strComment <> String.Empty Or _
                               strRTFComment <> String.Empty Then

                                SetExcelSaveRichTextBox(tmpRtb, PageCount, strComment, strRTFComment, sngCommentSize)


                                '行数が取れるか？
                                wkCurLine = tmpRtb.GetLineFromCharIndex(tmpRtb.TextLength) + 1

                                '行数がオーバーした時の行の文字は無いか？
                                If wkCurLine > intMaxLine Then
                                    ' Only the lines past capacity are inspected. A comment that
                                    ' wraps long but has only blank lines there still fits.
                                    For LinePosition As Integer = intMaxLine + 1 To wkCurLine

                                        strPartOfText = GetLine(tmpRtb, LinePosition, wkCurLine)
                                        ' GetLine returns line breaks too, so a line holding only
                                        ' a break is not counted as overflowing text.
                                        If strPartOfText <> String.Empty And _
                                            strPartOfText <> vbCrLf And _
                                            strPartOfText <> vbLf Then
                                            blnCheck = False
                                            ' The first overflowing comment ends both loops, and
                                            ' the cleanup below still runs.
                                            GoTo CheckEnd
                                        End If

                                    Next LinePosition

                                End If


                            End If
                            ' Pages whose comment flag is off consume no array entries. The index
                            ' advances once for each comment counted on a flagged page, including
                            ' empty ones.
                            aryPageKosu = aryPageKosu + 1
                        Next wkKosuNum
                    End If

                Next PageCount

            Next intTabCount

' Reloads the tab that was current, then hides and clears the box and restores the overridden
' settings.
CheckEnd:
            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)

            '全体画像表示OFF
            tmpRtb.Visible = False


            cAlbumLayout.m_FlagDraw = False
            cPublicVar.m_ExcelSaveCommentType = tmpCommentType
            cPublicVar.m_FlagExcelSaveCommentMargine = tmpExcelSaveCommentMargine
            tmpRtb.Text = String.Empty
            tmpRtb.Rtf = String.Empty

            Return blnCheck
        Catch
            cAlbumLayout.m_FlagDraw = False
            tmpRtb.Visible = False
            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
            cPublicVar.m_ExcelSaveCommentType = tmpCommentType
            cPublicVar.m_FlagExcelSaveCommentMargine = tmpExcelSaveCommentMargine
            Return True
        End Try
    End Function
#End Region

#Region "指定されたページのコメントがはみ出さずにセット出来るかチェック"
    ''' <summary>
    ''' Performs the same overflow test for pages StartPageNum through EndPageNum of the current tab
    ''' only, under the existing comment mode and margin settings.
    ''' </summary>
    Private Function CheckIndicatedPageCommentText(ByVal StartPageNum As Integer, ByVal EndPageNum As Integer) As Boolean
        '指定されたページのコメントがはみ出さずにセット出来るかチェック

        Dim tmpRtb As RichTextBoxEx = frmAlbum.rtb

        Dim blnCheck As Boolean = True
        Dim TotalPageNum As Integer
        Dim wkKosu As Integer
        Dim aryPageKosu As Integer
        Dim strComment As String
        Dim strRTFComment As String
        Dim sngLineHeight As Single
        Dim sngCommentSize As SizeF
        Dim intMaxLine As Integer
        Dim wkCurLine As Integer


        Dim strPartOfText As String

        Try
            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
            cAlbumLayout.m_FlagDraw = True

            TotalPageNum = cPublicVar.m_TotalpageNum
            '開始の加算トータル頁数を取り出す
            aryPageKosu = cPageAttribute.GetTotalKosu(StartPageNum - 1) + 1

            For PageCount As Integer = StartPageNum To EndPageNum
                If cPageAttribute.GetFlagComment(PageCount) = True Then
                    wkKosu = cPageAttribute.GetKosu(PageCount)
                    cAlbumLayout.GetAlbumCommentSize(PageCount, sngCommentSize, cPublicVar.m_FlagPaperSize, False)

                    'その設定で実際にテキストボックスに文字を入れてみる
                    sngLineHeight = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(PageCount, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                    ' Same capacity formula as the all-pages check, so both paths accept exactly
                    ' the same text.
                    intMaxLine = CInt(Int(sngCommentSize.Height / (sngLineHeight * 0.325)))

                    For wkKosuNum As Integer = 1 To wkKosu

                        strComment = cPublicVar.CommentArray(aryPageKosu)
                        strRTFComment = cPublicVar.RTFCommentArray(aryPageKosu)

                        If strComment <> String.Empty Or strRTFComment <> String.Empty Then

                            SetExcelSaveRichTextBox(tmpRtb, PageCount, strComment, strRTFComment, sngCommentSize)

                            '行数が取れるか？
                            wkCurLine = tmpRtb.GetLineFromCharIndex(tmpRtb.TextLength) + 1

                            '行数がオーバーした時の行の文字は無いか？
                            If wkCurLine > intMaxLine Then

                                For LinePosition As Integer = intMaxLine + 1 To wkCurLine

                                    strPartOfText = GetLine(tmpRtb, LinePosition, wkCurLine)

                                    '算出したインデックスに文字が切り捨てられる程の文字数があればFalseをかえす
                                    If strPartOfText <> String.Empty And strPartOfText <> vbCrLf And strPartOfText <> vbLf Then
                                        blnCheck = False
                                        GoTo CheckEnd
                                    End If

                                Next LinePosition


                            End If

                        End If
                        aryPageKosu = aryPageKosu + 1
                    Next wkKosuNum
                End If

            Next PageCount

' Cleans up the box and the draw flag whether the loop ended normally or by jumping here.
CheckEnd:
            '全体画像表示OFF
            tmpRtb.Visible = False
            cAlbumLayout.m_FlagDraw = False
            tmpRtb.Text = String.Empty
            tmpRtb.Rtf = String.Empty

            Return blnCheck


        Catch
            ' On any exception the draw flag and box visibility are reset, and the range is
            ' reported as fitting.
            cAlbumLayout.m_FlagDraw = False
            tmpRtb.Visible = False
            Return True
        End Try
    End Function
#End Region
End Module
