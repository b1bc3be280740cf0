' Switches the album between single, single-double and double-page layouts and keeps the comment
' text in step with the page layout. AlbumPageChange is the entry point. It runs DoDoublePage or
' UnDoDoublePage to insert or delete pages around the page endings that IsOnComplexLayout reports,
' then recounts pages, resizes the shared page and item arrays, and redraws through
' LabelPageNumShow, which sizes its labels with GetSpaceNum. RemoveVBLF and AttachVBLF strip or
' add a leading line feed on each comment in both CommentArray and RTFCommentArray, editing the
' RTF in a scratch RichTextBoxEx. AttachLastDoubleLf and RemoveLastLf do the same at the end of
' one comment. All of them read and write module-wide state such as m_TotalpageNum, m_PageNumL,
' LayoutType and the comment arrays.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System.Drawing.Drawing2D

Partial Module cAlbum1

    ''' <summary>
    ''' Walks the items from index 1, asking IsOnComplexLayout for the page each run ends on, and
    ''' deletes a blank page just before that ending when endOfThePage - II is even. i is the next
    ''' item index to test and II the page the run starts on, and both are rebuilt from GetTotalKosu
    ''' after every step. The walk stops when IsOnComplexLayout returns False or i reaches the
    ''' total, and errors are skipped.
    ''' </summary>
    Sub UnDoDoublePage()

        On Error Resume Next

        Dim i, II, IIs As Integer
        Dim endOfThePage As Integer
        Dim TotalKosu As Integer
        TotalKosu = cPageAttribute.GetTotalKosu(m_TotalpageNum)

        i = 1
        II = 1
        Do

            If IsOnComplexLayout(i, endOfThePage) = True Then

                'In the present version, blank page has to be removed for the next page turning
                If (endOfThePage - II) Mod 2 = 0 Then  'this page is normal page

                    ' Example: with II = 1 and endOfThePage = 3 the difference 2 is even, so page
                    ' 2 is tested, and if it is blank it is deleted.
                    If IsThisPageBlank(endOfThePage - 1) = True Then

                        SubPageDelete(endOfThePage - 1, False)
                        ' The total is re-read after SubPageDelete, and the scan restarts with the
                        ' first item after page endOfThePage - 2 and II = endOfThePage - 1, one
                        ' page earlier than when nothing was deleted.
                        TotalKosu = cPageAttribute.GetTotalKosu(m_TotalpageNum)
                        i = cPageAttribute.GetTotalKosu(endOfThePage - 2) + 1
                        II = endOfThePage - 1

                    Else

                        TotalKosu = cPageAttribute.GetTotalKosu(m_TotalpageNum)
                        i = cPageAttribute.GetTotalKosu(endOfThePage - 1) + 1
                        II = endOfThePage

                    End If

                Else 'this page contains lf code

                    ' An odd difference, such as II = 1 with endOfThePage = 4, deletes nothing,
                    ' and the scan resumes at page 4.
                    TotalKosu = cPageAttribute.GetTotalKosu(m_TotalpageNum)
                    i = cPageAttribute.GetTotalKosu(endOfThePage - 1) + 1
                    II = endOfThePage

                End If

            Else
                Exit Do
            End If

        Loop Until i >= TotalKosu

    End Sub

    ''' <summary>
    ''' Mirror of UnDoDoublePage. Where endOfThePage - II is odd, SubPageInsertForward is called
    ''' with endOfThePage and endOfThePage - 1, passing blnFlagShow on, and the scan resumes after
    ''' that ending. SetPageByLastPicNum runs once after the whole walk.
    ''' </summary>
    Sub DoDoublePage(Optional ByVal blnFlagShow As Boolean = True)

        On Error Resume Next

        Dim i, II, IIs As Integer
        Dim endOfThePage As Integer
        Dim TotalKosu As Integer
        TotalKosu = cPageAttribute.GetTotalKosu(m_TotalpageNum)

        i = 1
        II = 1
        Do

            If IsOnComplexLayout(i, endOfThePage) = True Then

                If (endOfThePage - II) Mod 2 <> 0 Then 'this page contains odd arrays.

                    '    'Empty arrays are added in the end of the page or before the lf code.
                    SubPageInsertForward(endOfThePage, endOfThePage - 1, False, blnFlagShow)
                    TotalKosu = cPageAttribute.GetTotalKosu(m_TotalpageNum)
                    ' Example: II = 1 and endOfThePage = 2 give an odd difference, so a page is
                    ' inserted and the next scan starts after page 2 with II = 3. For endOfThePage
                    ' = 3 the even difference leaves the pages alone and the scan resumes at page
                    ' 3.
                    i = cPageAttribute.GetTotalKosu(endOfThePage) + 1
                    II = endOfThePage + 1

                Else 'this page is a normal page

                    TotalKosu = cPageAttribute.GetTotalKosu(m_TotalpageNum)
                    i = cPageAttribute.GetTotalKosu(endOfThePage - 1) + 1
                    II = endOfThePage

                End If

            Else
                Exit Do
            End If

        Loop Until i >= TotalKosu

        SetPageByLastPicNum()

    End Sub

    ''' <summary>
    ''' Switches to tmpLayoutType in several steps. It updates the toolbar when blnFlagShow is set,
    ''' inserts or removes pages, and picks the new left-hand page. It then recomputes
    ''' m_TotalpageNum, resizes the page and item arrays to match, rebuilds the album objects and
    ''' redraws. CP keeps the current position only in double-page layout, and the cursor is reset
    ''' to the default at the end even when nothing is shown.
    ''' </summary>
    Sub AlbumPageChange(ByVal tmpLayoutType As LayoutPage, Optional ByVal CP As Boolean = False, Optional ByVal blnFlagShow As Boolean = True)

        Dim tmpPageNum, tmpTotalPage As Integer
        Dim tmpPageNumOnCP As Integer  'CP = current page

        If blnFlagShow = True Then

            frmAlbum.Cursor = System.Windows.Forms.Cursors.WaitCursor


            With frmAlbum

                .ChangeIndex = 0
                .拡大ToolStripButton1.Enabled = True
                .縮小ToolStripButton1.Enabled = False
                .全体表示ToolStripButton1.Enabled = True

                '説明
                LayoutType = tmpLayoutType

                .単ページ表示ToolStripButton1.Checked = False
                .複ページ表示ToolStripButton1.Checked = False
                .見開き表示ToolStripButton1.Checked = False

                ' The layout check buttons are set only once the album data has been shown; before
                ' that all three stay unchecked.
                If .FlagAlbumDataOnceShow = True Then
                    If tmpLayoutType = LayoutPage.SinglePage Then
                        .単ページ表示ToolStripButton1.Checked = True
                    ElseIf tmpLayoutType = LayoutPage.Single_DoublePage Then
                        .複ページ表示ToolStripButton1.Checked = True
                    Else
                        .見開き表示ToolStripButton1.Checked = True
                    End If
                End If

            End With

        Else
            '説明
            LayoutType = tmpLayoutType
        End If

        ' Only DoublePage inserts pages, and both other layouts run UnDoDoublePage.
        If tmpLayoutType = LayoutPage.DoublePage Then
            DoDoublePage(blnFlagShow)
        Else
            UnDoDoublePage()
        End If

        ' The page count before renumbering is kept so the arrays below can be grown or trimmed
        ' from it.
        tmpTotalPage = m_TotalpageNum

        'insert 2004/11/17
        If CP = False Then

            ' Without CP each layout returns to its first view: page 1 alone, or the spread
            ' starting at page 0 in double-page layout.
            If tmpLayoutType = LayoutPage.SinglePage Then
                m_PageNumL = 1
            ElseIf tmpLayoutType = LayoutPage.Single_DoublePage Then
                m_PageNumL = 1
            Else
                m_PageNumL = 0
            End If

        Else

            ' In double-page layout the left page is kept even, so 5 becomes 4 and 1 becomes 0.
            ' With 0, LabelPageNumShow hides the left number and shows page 1 on the right.
            If tmpLayoutType = LayoutPage.DoublePage Then
                If m_PageNumL Mod 2 = 1 Then
                    m_PageNumL = m_PageNumL - 1
                    If m_PageNumL < 0 Then
                        m_PageNumL = 0
                    End If
                End If
            Else
                If tmpLayoutType = LayoutPage.SinglePage Then
                    m_PageNumL = 1
                ElseIf tmpLayoutType = LayoutPage.Single_DoublePage Then
                    m_PageNumL = 1
                Else
                    m_PageNumL = 0
                End If
            End If

        End If
        'end of the insert 2004/11/17

        tmpPageNum = cPageAttribute.GetSubstantialTotalPageNum()

        ' A double-page album needs an even page count, so 7 pages become 8, and a single-double
        ' album with one page is counted as two.
        If tmpLayoutType = LayoutPage.DoublePage Then
            If tmpPageNum Mod 2 = 1 Then
                tmpPageNum = tmpPageNum + 1
            End If
        Else
            '09/04/18
            If tmpLayoutType = LayoutPage.Single_DoublePage Then
                If tmpPageNum = 1 Then
                    tmpPageNum = 2
                End If
            End If
        End If

        m_TotalpageNum = tmpPageNum

        ' A grown album extends its arrays through AddArraySizeWithPageInfo, starting from the old
        ' count. Otherwise the per-page arrays are cut to m_TotalpageNum and the per-item arrays
        ' to the item count through the last page.
        If m_TotalpageNum > tmpTotalPage Then

            AddArraySizeWithPageInfo(m_TotalpageNum, tmpTotalPage, cPageAttribute.GetTotalKosu(tmpTotalPage))

        Else

            ReDim Preserve tmPageInfo(m_TotalpageNum)
            tmpPageNumOnCP = cPageAttribute.GetTotalKosu(m_TotalpageNum)

            ReDim Preserve HeaderArray(m_TotalpageNum)
            ReDim Preserve FooterArray(m_TotalpageNum)
            ReDim Preserve RTFHeaderArray(m_TotalpageNum)
            ReDim Preserve RTFFooterArray(m_TotalpageNum)

            ReDim Preserve PicArray(tmpPageNumOnCP)
            ReDim Preserve TitleArray(tmpPageNumOnCP)
            ReDim Preserve CommentArray(tmpPageNumOnCP)

        End If

        ' Both rebuilds read the resized arrays, so they must follow the resizing.
        Call SetAlbumObjectArray()

        Call cPageAttribute.SetRTFArray()

        '表示
        If blnFlagShow = True Then

            frmAlbum.LayoutChange(True)

            frmAlbum.CreatePicPageView_Arrange()
            PictureRenewal()

            LabelPageNumShow(m_PageNumL, m_TotalpageNum)

        End If

        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Finds how many digit slots fit in the page-number text box. It measures "〈 " followed by a
    ''' growing run of "1" characters in the label's font until the text is wider than the box plus
    ''' 20, then returns that count plus one. Example: if four 1s fit and five do not, the loop
    ''' exits at 5 and 6 is returned. Any exception returns 0.
    ''' </summary>
    Public Function GetSpaceNum() As Integer

        Dim strFontName As String
        Dim lngFontSize As Single
        Dim mFont As System.Drawing.Font
        Dim gr As System.Drawing.Graphics
        Dim mSize As System.Drawing.SizeF
        Dim intWk As Integer
        Dim remainingWidthOfTextBox As Integer
        Dim txt As String

        Try

            strFontName = frmAlbum.LabelPageNum(0).Font.Name
            lngFontSize = frmAlbum.LabelPageNum(0).Font.Size

            mFont = New System.Drawing.Font(strFontName, lngFontSize, System.Drawing.FontStyle.Regular)

            intWk = 0

            'TextBoxの幅
            remainingWidthOfTextBox = frmAlbum.txtLeftPageNum.Width + 20

            gr = frmAlbum.LabelPageNum(0).CreateGraphics()

            Do

                intWk = intWk + 1
                txt = "〈 " & New String("1", intWk)
                mSize = gr.MeasureString(txt, mFont)

                If mSize.Width > remainingWidthOfTextBox Then Exit Do

            Loop

            mFont.Dispose()
            gr.Dispose()

            Return intWk + 1

        Catch

            Return 0

        End Try

    End Function

    '最大ＰＡＧＥ番号の表示
    Public Sub LabelPageNumShow(ByVal tmpPageNum As Integer, ByVal tmpTotalpageNum As Integer)

        ' Writes "〈 /total 〉" into each page label with KosuOfSpace spaces where the number goes,
        ' and puts the page number itself in the matching text box. The label width is measured
        ' with 1s in place of the spaces, so it matches the width of digits.
        Dim strFontName As String
        Dim lngFontSize As Single
        Dim KosuOfSpace As Integer

        ' The left controls must exist in every layout and the right ones whenever the layout is
        ' not SinglePage; a missing one ends the call with nothing drawn.
        If frmAlbum.LabelPageNum(0) Is Nothing = True Then Exit Sub
        If frmAlbum.txtLeftPageNum Is Nothing = True Then Exit Sub

        If LayoutType <> LayoutPage.SinglePage Then
            If frmAlbum.LabelPageNum(1) Is Nothing = True Then Exit Sub
            If frmAlbum.txtRightPageNum Is Nothing = True Then Exit Sub
        End If

        Try

            KosuOfSpace = GetSpaceNum()

            ' 0 comes from a failed GetSpaceNum, so nothing is drawn.
            If KosuOfSpace = 0 Then Exit Sub

            strFontName = frmAlbum.LabelPageNum(0).Font.Name
            lngFontSize = frmAlbum.LabelPageNum(0).Font.Size
            Dim mFont As System.Drawing.Font
            mFont = New System.Drawing.Font(strFontName, lngFontSize, System.Drawing.FontStyle.Regular)
            Dim gr As System.Drawing.Graphics
            gr = frmAlbum.LabelPageNum(0).CreateGraphics()
            Dim mSize As System.Drawing.SizeF
            mSize = gr.MeasureString("〈 " & New String("1", KosuOfSpace) & "/" & tmpTotalpageNum.ToString & " 〉", mFont)


            With frmAlbum
                ' The range is checked against m_TotalpageNum, not the tmpTotalpageNum shown in
                ' the text. Left page 0 of the first spread fails this check, so only the right
                ' label is updated.
                If tmpPageNum >= 1 And tmpPageNum <= m_TotalpageNum Then

                    .LabelPageNum(0).Width = mSize.Width
                    .LabelPageNum(0).Text = "〈 " & New String(" ", KosuOfSpace) & "/" & tmpTotalpageNum.ToString & " 〉"
                    .LabelPageNum(0).Visible = True
                    .LabelPageNum(0).Refresh()

                    .txtLeftPageNum.Text = tmpPageNum.ToString
                    .txtLeftPageNum.Visible = True
                    .txtLeftPageNum.Refresh()

                End If

                ' The right label shows tmpPageNum + 1, so spread 4/5 fills both labels, while a
                ' spread whose right page passes the total fills only the left one.
                If LayoutType = LayoutPage.DoublePage Or LayoutType = LayoutPage.Single_DoublePage Then

                    If tmpPageNum + 1 >= 1 And tmpPageNum + 1 <= m_TotalpageNum Then

                        .LabelPageNum(1).Width = mSize.Width
                        .LabelPageNum(1).Text = "〈 " & New String(" ", KosuOfSpace) & "/" & tmpTotalpageNum.ToString & " 〉"
                        .LabelPageNum(1).Visible = True
                        .LabelPageNum(1).Refresh()

                        .txtRightPageNum.Text = (tmpPageNum + 1).ToString
                        .txtRightPageNum.Visible = True
                        .txtRightPageNum.Refresh()

                    End If

                End If

                .SetPageSlideButton()

            End With

            mFont.Dispose()
            gr.Dispose()


        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Strips one leading line feed (vbLf or vbCrLf) from each comment, first in its RTF form and
    ''' then in plain text, and, when CP is set, realigns the comment boxes on the current page or
    ''' spread. The RTF pass uses one scratch RichTextBoxEx, disposed after the loop, and only
    ''' touches comments of at least two characters. The plain-text pass also trims a comment that
    ''' is a single vbLf. Errors are skipped.
    ''' </summary>
    Public Sub RemoveVBLF(Optional ByVal CP As Boolean = True)

        On Error Resume Next

        Dim i As Integer
        Dim strText As String
        Dim strRTFText As String
        Dim ExComment As RichTextBoxEx
        Dim tRFst As Integer
        Dim tRFed As Integer
        Dim tCFst As Integer
        Dim tCFed As Integer
        Dim PreCP As Integer
        Dim FstPara As Integer
        Dim EdPara As Integer

        ExComment = MakeRichTextBox1()

        For i = 1 To GetUbound(cPublicVar.RTFCommentArray, 0)

            If CommentArray(i) <> String.Empty Then

                If CommentArray(i).Length >= 2 Then
                    ' A vbLf prefix deletes one character from the start of the RTF text, and a
                    ' vbCrLf prefix deletes two.
                    If CommentArray(i).Substring(0, 1) = vbLf Then

                        strText = RTFCommentArray(i)

                        If strText <> String.Empty Then

                            With ExComment
                                ' After the deletion the page's comment font, size and alignment
                                ' are reapplied with line spacing 1, so the stored RTF keeps the
                                ' page's formatting at scale 1, and DeleteSecondFont is applied
                                ' before storing.
                                .Font = New Font(.Font.Name, GetCommentFontSize(GetPicPageNum(i)), .Font.Style)
                                .Rtf = strText
                                .SelectionStart = 0
                                .SelectionLength = 1
                                .SelectedText = String.Empty
                            End With

                            SetRichTextSelFontAttri(ExComment, GetFontNameArray(GetCommentFontName(GetPicPageNum(i))), GetCommentFontSize(GetPicPageNum(i)), GetCommentAlignH(GetPicPageNum(i)), False)

                            SetLineSpace(ExComment, 1, TextBoxType.CommentType)

                            RTFCommentArray(i) = DeleteSecondFont(ExComment.Rtf)

                        End If

                    ElseIf CommentArray(i).Substring(0, 2) = vbCrLf Then

                        strText = RTFCommentArray(i)

                        If strText <> String.Empty Then

                            With ExComment
                                .Font = New Font(.Font.Name, GetCommentFontSize(GetPicPageNum(i)), .Font.Style)
                                .Rtf = strText
                                .SelectionStart = 0
                                .SelectionLength = 2
                                .SelectedText = String.Empty
                            End With

                            SetRichTextSelFontAttri(ExComment, GetFontNameArray(GetCommentFontName(GetPicPageNum(i))), GetCommentFontSize(GetPicPageNum(i)), GetCommentAlignH(GetPicPageNum(i)), False)

                            SetLineSpace(ExComment, 1, TextBoxType.CommentType)

                            RTFCommentArray(i) = DeleteSecondFont(ExComment.Rtf)

                        End If

                    End If
                End If
            End If
        Next i

        Call DisposeRichTextBox1(ExComment)

        ' The plain text is trimmed only after the RTF pass, because the RTF pass decides what to
        ' delete by reading CommentArray.
        For i = 1 To GetUbound(cPublicVar.CommentArray, 0)

            strText = CommentArray(i)

            If strText.Length > 0 Then
                If strText.Substring(0, 1) = vbLf Then
                    cPublicVar.CommentArray(i) = strText.Substring(1)
                Else
                    If strText.Substring(0, 2) = vbCrLf Then
                        cPublicVar.CommentArray(i) = strText.Substring(2)
                    End If
                End If
            End If

        Next i

        '表示
        If CP = True Then

            m_FlagDraw = True

            ' Picks the items shown now. In single-page view these are the items of page
            ' m_PageNumL, placed into boxes from 0. In a spread, page 0 shows only the right
            ' page's items, placed after FstPara boxes; the last page shows only the left page's
            ' items; any other spread shows both.
            If LayoutType = LayoutPage.SinglePage Then

                tCFst = GetTotalKosu(m_PageNumL - 1)
                tCFed = 0
                EdPara = GetKosu(m_PageNumL)

            Else

                PreCP = 0
                FstPara = GetKosu(m_PageNumL)
                PreCP = GetKosu(m_PageNumL + 1)

                Select Case m_PageNumL

                    Case 0
                        tCFst = 0
                        tCFed = FstPara
                        EdPara = PreCP
                    Case m_TotalpageNum
                        tCFst = GetTotalKosu(m_PageNumL - 1)
                        tCFed = 0
                        EdPara = FstPara
                    Case Else
                        tCFst = GetTotalKosu(m_PageNumL - 1)
                        tCFed = 0
                        EdPara = FstPara + PreCP

                End Select

            End If

            With frmAlbum
                ' Example: for spread 2/3 with 3 items on page 2 and 4 on page 3, EdPara is 7, and
                ' items GetTotalKosu(1) + 1 to + 7 go to boxes 0 to 6.
                For i = 1 To EdPara
                    VerticalAlignment(CommentArray(tCFst + i), .ExComment(i - 1 + tCFed), i - 1 + tCFed, TextBoxType.CommentType, -1, True)
                Next i
            End With

            m_FlagDraw = False

        End If

    End Sub

    ''' <summary>
    ''' Inverse of RemoveVBLF. Prefixes one vbLf to each non-empty comment that does not already
    ''' start with vbLf, first in RTF through a hidden scratch RichTextBoxEx and then in plain text,
    ''' and realigns the visible boxes when CP is set. A second run adds nothing, since the prefix
    ''' check skips those comments. A comment starting with vbCrLf still gains a vbLf, because its
    ''' first character is vbCr.
    ''' </summary>
    Public Sub AttachVBLF(Optional ByVal CP As Boolean = True)

        On Error Resume Next

        Dim i As Integer
        Dim strText As String
        Dim strRTFText As String
        Dim strCell As String
        Dim ExComment As RichTextBoxEx
        Dim tRFst As Integer
        Dim tRFed As Integer
        Dim tCFst As Integer
        Dim tCFed As Integer
        Dim PreCP As Integer
        Dim FstPara As Integer
        Dim EdPara As Integer

        ExComment = MakeRichTextBox1()

        For i = 1 To GetUbound(cPublicVar.RTFCommentArray, 0)

            If CommentArray(i) <> String.Empty Then
                If CommentArray(i).Length >= 1 Then
                    If CommentArray(i).Substring(0, 1) <> vbLf Then

                        strText = RTFCommentArray(i)

                        If strText <> String.Empty Then

                            With ExComment
                                .Font = New Font(.Font.Name, GetCommentFontSize(GetPicPageNum(i)), .Font.Style)
                                .Visible = False
                                .Rtf = strText
                                .SelectionStart = 0
                                .SelectionLength = 0
                                ' An empty selection at position 0 puts the line feed before all
                                ' existing text, and the page's font, alignment and line spacing 1
                                ' are reapplied afterwards.
                                .SelectedText = vbLf
                            End With

                            SetRichTextSelFontAttri(ExComment, GetFontNameArray(GetCommentFontName(GetPicPageNum(i))), GetCommentFontSize(GetPicPageNum(i)), GetCommentAlignH(GetPicPageNum(i)), False)

                            SetLineSpace(ExComment, 1, TextBoxType.CommentType)

                            RTFCommentArray(i) = DeleteSecondFont(ExComment.Rtf)

                        End If
                    End If
                End If
            End If
        Next i

        Call DisposeRichTextBox1(ExComment)

        ' As in RemoveVBLF, the plain text is changed last because the RTF pass reads it to choose
        ' which comments to change.
        For i = 1 To GetUbound(cPublicVar.CommentArray, 0)

            strText = CommentArray(i)

            If strText.Length > 0 Then
                strCell = strText.Substring(0, 1)

                If strCell <> vbLf Then
                    CommentArray(i) = vbLf & strText
                End If
            End If

        Next i

        '表示
        If CP = True Then

            m_FlagDraw = True

            ' The same page-to-box mapping as in RemoveVBLF picks the boxes to realign.
            If LayoutType = LayoutPage.SinglePage Then

                tCFst = GetTotalKosu(m_PageNumL - 1)
                tCFed = 0
                EdPara = GetKosu(m_PageNumL)

            Else

                PreCP = 0
                FstPara = GetKosu(m_PageNumL)
                PreCP = GetKosu(m_PageNumL + 1)

                Select Case m_PageNumL

                    Case 0
                        tCFst = 0
                        tCFed = FstPara
                        EdPara = PreCP
                    Case m_TotalpageNum
                        tCFst = GetTotalKosu(m_PageNumL - 1)
                        tCFed = 0
                        EdPara = FstPara
                    Case Else
                        tCFst = GetTotalKosu(m_PageNumL - 1)
                        tCFed = 0
                        EdPara = FstPara + PreCP

                End Select

            End If

            With frmAlbum
                For i = 1 To EdPara
                    VerticalAlignment(CommentArray(tCFst + i), .ExComment(i - 1 + tCFed), i - 1 + tCFed, TextBoxType.CommentType, -1, True)
                Next i
            End With

            m_FlagDraw = False

        End If

    End Sub

    ''' <summary>
    ''' Appends two line feeds to comment IntWk and shows the result in the on-screen box ExComment,
    ''' keeping its caret position. With RTF text, a scratch box at the page's comment size and line
    ''' spacing 1 appends the feeds, and the result is stored in RTFCommentArray(IntWk). That stored
    ''' RTF is then reloaded at ExComment's font with spacing tmpPageScale for display. Without RTF,
    ''' strText gets the feeds and becomes ExComment's text. CommentArray(IntWk) is finally taken
    ''' from ExComment.Text.
    ''' </summary>
    Public Sub AttachLastDoubleLf(ByVal ExComment As RichTextBoxEx, ByRef strText As String, ByRef strRTFText As String, ByVal IntWk As Integer, ByVal tmpPageScale As Single)

        On Error Resume Next

        Dim IntSelectionStart As Integer
        Dim strFontName As String
        Dim sngFontSize As Single
        Dim strAlignH As nAlignH
        Dim exComment1 As RichTextBoxEx

        m_FlagText = True

        If strRTFText <> String.Empty Then

            strFontName = GetFontNameArray(GetCommentFontName(GetPicPageNum(IntWk)))
            sngFontSize = GetCommentFontSize(GetPicPageNum(IntWk))
            strAlignH = GetCommentAlignH(GetPicPageNum(IntWk))


            exComment1 = MakeRichTextBox1()

            With exComment1
                .Font = New Font(.Font.Name, GetCommentFontSize(GetPicPageNum(IntWk)), .Font.Style)
                .Visible = False
                .Rtf = strRTFText

                SetRichTextSelFontAttri(exComment1, strFontName, sngFontSize, strAlignH, False)
                SetLineSpace(exComment1, 1, TextBoxType.CommentType)

                ' Placing the selection at the end of the text turns the insertion into an append.
                .SelectionStart = .Text.Length
                .SelectionLength = 0
                .SelectedText = vbLf & vbLf

                SetRichTextSelFontAttri(exComment1, strFontName, sngFontSize, strAlignH, False)
                RTFCommentArray(IntWk) = DeleteSecondFont(.Rtf)

                ' This reload only converts the stored scale-1 copy to the display's font size and
                ' tmpPageScale spacing for ExComment, and RTFCommentArray is not written again.
                .Font = New Font(.Font.Name, ExComment.Font.Size, .Font.Style)
                .Rtf = RTFCommentArray(IntWk)
                SetRichTextSelFontAttri(exComment1, ExComment.SelectionFont.Name, ExComment.SelectionFont.Size, strAlignH, False)
                SetLineSpace(exComment1, tmpPageScale, TextBoxType.CommentType)

                ' The caret is saved here and set back after the content is replaced, so typing
                ' continues where it was.
                IntSelectionStart = ExComment.SelectionStart

                ExComment.Rtf = DeleteSecondFont(.Rtf)

                ExComment.SelectionStart = IntSelectionStart

                ExComment.Refresh()

            End With

            DisposeRichTextBox1(exComment1)

        Else

            strText = strText & vbLf & vbLf

            IntSelectionStart = ExComment.SelectionStart
            ExComment.Text = strText
            SetLineSpace(ExComment, tmpPageScale, TextBoxType.CommentType)

            ExComment.SelectionStart = IntSelectionStart

        End If

        m_FlagText = False

        CommentArray(IntWk) = ExComment.Text

    End Sub

    ''' <summary>
    ''' Strips trailing vbLf characters from strText. When comment IntWk has stored RTF, it deletes
    ''' the same number of final characters from that RTF, returning both results through the ByRef
    ''' arguments without writing RTFCommentArray. Example: "abc" &amp; vbLf &amp; vbLf takes two
    ''' passes, each removing one last character from the RTF and from strText, leaving "abc".
    ''' </summary>
    Public Sub RemoveLastLf(ByRef strText As String, ByRef strRTFText As String, ByVal IntWk As Integer)

        On Error Resume Next

        Dim MyChar As String
        Dim StrExComment As RichTextBoxEx
        Dim strFontName As String
        Dim sngFontSize As Single
        Dim StrAlignH As nAlignH

        strRTFText = String.Empty

        ' strRTFText is cleared and refilled only from an in-range, non-empty RTF entry, so
        ' whatever the caller passed in is ignored.
        If GetUbound(cPublicVar.RTFCommentArray, 0) >= IntWk Then
            If RTFCommentArray(IntWk) <> String.Empty Then
                strRTFText = RTFCommentArray(IntWk)
            End If
        End If

        If strRTFText <> String.Empty Then

            strFontName = GetFontNameArray(GetCommentFontName(GetPicPageNum(IntWk)))
            sngFontSize = GetCommentFontSize(GetPicPageNum(IntWk))
            StrAlignH = GetCommentAlignH(GetPicPageNum(IntWk))

            StrExComment = MakeRichTextBox1()

            Do Until strText.Length <= 0

                MyChar = strText.Substring(strText.Length - 1, 1)

                If MyChar = vbLf Then

                    With StrExComment
                        .Font = New Font(.Font.Name, GetCommentFontSize(GetPicPageNum(IntWk)), .Font.Style)
                        .Visible = False
                        .Rtf = strRTFText
                        ' Each pass reloads the RTF left by the previous pass and deletes its
                        ' final character, with the number of deletions following strText rather
                        ' than the RTF content; formatting is reapplied at line spacing 1.
                        .SelectionStart = .Text.Length - 1
                        .SelectionLength = 1
                        .SelectedText = String.Empty
                        SetRichTextSelFontAttri(StrExComment, strFontName, sngFontSize, StrAlignH, False)

                        SetLineSpace(StrExComment, 1, TextBoxType.CommentType)

                        strRTFText = DeleteSecondFont(.Rtf)

                    End With

                    strText = strText.Substring(0, strText.Length - 1)

                Else
                    Exit Do
                End If

            Loop

            DisposeRichTextBox1(StrExComment)

        End If

        ' This loop does the trimming when there is no RTF; after the RTF loop no trailing vbLf
        ' remains for it.
        Do Until strText.Length <= 0

            MyChar = strText.Substring(strText.Length - 1, 1)

            If MyChar = vbLf Then
                strText = strText.Substring(0, strText.Length - 1)
            Else
                Exit Do
            End If

        Loop

    End Sub

    ''' <summary>
    ''' Treats comment IntWk as empty when the index is out of range, the entry is Nothing or empty,
    ''' or it holds only half-width spaces, full-width spaces, vbCr and vbLf; tabs and any other
    ''' character count as content. Example: " " &amp; vbCrLf gives True, while " a" gives False.
    ''' </summary>
    Public Function IsCommentEmpty(ByVal IntWk As Integer) As Boolean

        IsCommentEmpty = True

        If IntWk >= 0 And IntWk <= GetUbound(cPublicVar.CommentArray, 0) Then
            If cPublicVar.CommentArray(IntWk) Is Nothing = True Then
                Return True
            ElseIf cPublicVar.CommentArray(IntWk) = String.Empty Then
                Return True
            Else
                Dim tmp As String
                tmp = cPublicVar.CommentArray(IntWk)
                tmp = tmp.Replace(Space(1), String.Empty)
                tmp = tmp.Replace("　", String.Empty)
                tmp = tmp.Replace(vbCr, String.Empty)
                tmp = tmp.Replace(vbLf, String.Empty)
                If tmp = String.Empty Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Syncs the toolbar with the current state without changing that state. The zoom buttons
    ''' follow frmAlbum.ChangeIndex, and the layout check buttons follow LayoutType but are set only
    ''' after the album data has been shown once. Unlike AlbumPageChange, it neither resets
    ''' ChangeIndex nor switches the layout.
    ''' </summary>
    Public Sub SetAlbumAttribute()

        With frmAlbum

            ' The zoom buttons follow the zoom step kept for the album or group: zoom in is off at
            ' 6, zoom out at 0.
            If .ChangeIndex >= 6 Then
                .拡大ToolStripButton1.Enabled = False
            Else
                .拡大ToolStripButton1.Enabled = True
            End If
            .縮小ToolStripButton1.Enabled = .ChangeIndex > 0

            '説明
            .単ページ表示ToolStripButton1.Checked = False
            .複ページ表示ToolStripButton1.Checked = False
            .見開き表示ToolStripButton1.Checked = False

            If .FlagAlbumDataOnceShow = True Then
                If LayoutType = LayoutPage.SinglePage Then
                    .単ページ表示ToolStripButton1.Checked = True
                ElseIf LayoutType = LayoutPage.Single_DoublePage Then
                    .複ページ表示ToolStripButton1.Checked = True
                Else
                    .見開き表示ToolStripButton1.Checked = True
                End If
            End If

        End With

    End Sub

End Module
