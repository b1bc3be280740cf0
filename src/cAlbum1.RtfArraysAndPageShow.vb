' Moves the album's title, header, footer and comment rich text between the on-screen
' RichTextBoxEx controls and the per-picture RTF arrays, and drives page-level display: stripe and
' panel visibility, clearing of picture slots, fitted picture rectangles and a progress bar. The
' InPut routines read a control's Rtf, force every run to the page's configured face through
' DeleteSecondFontName, pass the result through DeleteSecondFont and store it at index IntWk. The
' OutPut routines go the other way: they load the stored RTF into a hidden scratch box from
' MakeRichTextBox1, apply font, alignment and line spacing there, and then copy the RTF into the
' visible control. Both the OutPut routines and the page routines set the shared m_FlagText to
' True while they rewrite text and back to False when done. The page routines read the shared page
' state m_PageNumL, m_TotalpageNum and LayoutType, and address controls on frmAlbum by
' page-relative offsets.
Partial Module cAlbum1
    
    '---------------------------------------------------------------------------------------
    ' Procedure :   OutPutRTFTitleArray
    ' Date      : 
    ' Purpose   : アルバムのタイトルをRichText形式で保管
    '---------------------------------------------------------------------------------------
    Public Sub OutPutRTFTitleArray(ByVal ExTitle As RichTextBoxEx, ByVal IntWk As Integer, ByVal tmpPageScale As Single)
        
        ' With Resume Next, a failing step is skipped and execution continues, so m_FlagText is
        ' still set back to False and the scratch box is still disposed at the end.
        On Error Resume Next
        
        ' Guard: an IntWk above the value GetUbound returns for RTFTitleArray ends the call before
        ' the scratch box is made or any flag or control is touched, so ExTitle keeps its current
        ' content.
        If GetUbound(RTFTitleArray, 0) < IntWk Then Exit Sub
        
        Dim tmpRichTextBox As RichTextBoxEx
        Dim FontSizeWk As Single
        Dim FontNameWk As String
        Dim OutPutTextRTF As String
        Dim OutPutTextLength As Integer
        Dim TextLength As Integer
        Dim TextCR As Boolean
        Dim TextLF As Boolean
        
        ' タイトルテキストのフォント情報の取得
        tmpRichTextBox = MakeRichTextBox1

        ' Held True for the whole rebuild of ExTitle and cleared only at the end of this routine.
        m_FlagText = True
         
        With tmpRichTextBox
            .Visible = False
            ' The face and size come from the target control's current selection, not from the
            ' stored RTF, so the stored text is re-rendered in whatever font ExTitle shows at its
            ' caret.
            FontSizeWk = ExTitle.SelectionFont.Size
            FontNameWk = ExTitle.SelectionFont.Name
            .Font = New System.Drawing.Font(FontNameWk, FontSizeWk, FontStyle.Regular)
            ' The stored RTF for this picture goes into the hidden box. The next call overrides
            ' face and size for all of it and applies the horizontal title alignment of the page
            ' that GetPicPageNum gives for IntWk.
            .Rtf = RTFTitleArray(IntWk)
            SetRichTextSelFontAttri(tmpRichTextBox, FontNameWk, FontSizeWk, GetTitleAlignH(GetPicPageNum(IntWk)))
            '  テキストの最終行行送りテキストの行間を設定
            SetLineSpace(tmpRichTextBox, tmpPageScale, TextBoxType.CommentType)
        
            ' Read back only after line spacing is set, so the RTF carries the font, alignment and
            ' spacing just applied.
            OutPutTextRTF = .Rtf
            ' 設定フォント以外のフォントの時、ポイントを１８にして２番目のフォントを設定
            OutPutTextRTF = DeleteSecondFont(OutPutTextRTF)
        End With
        
        ' ２番目のフォントを設定
        With ExTitle
            '  特殊フォントなし

            '  ポイントを１８にして２番目のフォントを設定
            OutPutTextLength = .SelectionStart
            ' Replacing .Rtf swaps out the whole content of ExTitle. OutPutTextLength holds the
            ' caret offset from before the swap and is given to RTFLastLfFontSetting.
            .Rtf = OutPutTextRTF
            '　 最終改行のフォント設定
            Call RTFLastLfFontSetting(ExTitle, OutPutTextLength)
            ' Puts the caret back at the offset it had before the content was replaced.
            .SelectionStart = OutPutTextLength
            .Refresh()
            
        End With
        
        m_FlagText = False
        ' The scratch box is released only after its RTF has been copied out and applied to
        ' ExTitle.
        DisposeRichTextBox1(tmpRichTextBox)
        
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure :   OutPutRTFHeaderArray
    ' Date      : 09/05/29
    ' Purpose   : アルバムのヘッダをRichText形式で保管
    '---------------------------------------------------------------------------------------
    '
    Public Sub OutPutRTFHeaderArray(ByVal TextHeader As RichTextBoxEx, ByVal IntWk As Integer, ByVal tmpPageScale As Single)
        
        ' Same flow as OutPutRTFTitleArray, but it reads RTFHeaderArray, uses the header alignment
        ' of the picture's page, and applies HeaderType line spacing. Resume Next keeps the
        ' cleanup at the end reachable.
        On Error Resume Next
        
        ' An index past what GetUbound reports for RTFHeaderArray leaves TextHeader untouched.
        If GetUbound(RTFHeaderArray, 0) < IntWk Then Exit Sub
        
        Dim tmpRichTextBox As RichTextBoxEx
        Dim FontSizeWk As Single
        Dim FontNameWk As String
        Dim OutPutTextRTF As String
        Dim OutPutTextLength As Integer
        Dim TextLength As Integer
        Dim TextCR As Boolean
        Dim TextLF As Boolean
        
        ' タイトルテキストのフォント情報の取得
        tmpRichTextBox = MakeRichTextBox1

        m_FlagText = True
         
        With tmpRichTextBox
            .Visible = False
            ' As for titles, the rendering font is whatever TextHeader's current selection uses,
            ' and the one in the stored RTF is not used.
            FontSizeWk = TextHeader.SelectionFont.Size
            FontNameWk = TextHeader.SelectionFont.Name
            .Font = New System.Drawing.Font(FontNameWk, FontSizeWk, FontStyle.Regular)
            .Rtf = RTFHeaderArray(IntWk)
            ' The header alignment is looked up by page through GetPicPageNum(IntWk), even though
            ' the matching InPut routine looks up the header font with IntWk itself.
            SetRichTextSelFontAttri(tmpRichTextBox, FontNameWk, FontSizeWk, GetHeaderAlignH(GetPicPageNum(IntWk)))
            '  テキストの最終行行送りテキストの行間を設定
            SetLineSpace(tmpRichTextBox, tmpPageScale, TextBoxType.HeaderType)
        
            OutPutTextRTF = .Rtf
            ' 設定フォント以外のフォントの時、ポイントを１８にして２番目のフォントを設定
            OutPutTextRTF = DeleteSecondFont(OutPutTextRTF)
        End With
        
        ' ２番目のフォントを設定
        With TextHeader
            '  特殊フォントなし

            '  ポイントを１８にして２番目のフォントを設定
            OutPutTextLength = .SelectionStart
            ' The whole header content is replaced. The saved caret offset is then used for the
            ' last line-feed font and restored below.
            .Rtf = OutPutTextRTF
            '　 最終改行のフォント設定
            Call RTFLastLfFontSetting(TextHeader, OutPutTextLength)
            .SelectionStart = OutPutTextLength
            .Refresh()
            
        End With
        
        ' The flag is cleared before the scratch control is disposed, and both run even if an
        ' earlier step failed.
        m_FlagText = False
        DisposeRichTextBox1(tmpRichTextBox)
        
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure :   OutPutRTFFooterArray
    ' Date      : 09/05/29
    ' Purpose   : アルバムのフッタをRichText形式で保管
    '---------------------------------------------------------------------------------------
    '
    Public Sub OutPutRTFFooterArray(ByVal TextFooter As RichTextBoxEx, ByVal IntWk As Integer, ByVal tmpPageScale As Single)
        
        ' Footer counterpart of the title and header output: it uses RTFFooterArray, the footer
        ' alignment of the picture's page, and FooterType line spacing.
        On Error Resume Next
        
        ' An IntWk beyond the bound GetUbound returns for RTFFooterArray exits with no change to
        ' TextFooter.
        If GetUbound(RTFFooterArray, 0) < IntWk Then Exit Sub
        
        Dim tmpRichTextBox As RichTextBoxEx
        Dim FontSizeWk As Single
        Dim FontNameWk As String
        Dim OutPutTextRTF As String
        Dim OutPutTextLength As Integer
        Dim TextLength As Integer
        Dim TextCR As Boolean
        Dim TextLF As Boolean
        
        ' タイトルテキストのフォント情報の取得
        tmpRichTextBox = MakeRichTextBox1

        
        m_FlagText = True
         
        With tmpRichTextBox
            .Visible = False
            FontSizeWk = TextFooter.SelectionFont.Size
            FontNameWk = TextFooter.SelectionFont.Name
            .Font = New System.Drawing.Font(FontNameWk, FontSizeWk, FontStyle.Regular)
            ' Loaded after .Font is set, so the face and size applied next, not the stored ones,
            ' decide how the footer is rendered.
            .Rtf = RTFFooterArray(IntWk)
            SetRichTextSelFontAttri(tmpRichTextBox, FontNameWk, FontSizeWk, GetFooterAlignH(GetPicPageNum(IntWk)))
            '  テキストの最終行行送りテキストの行間を設定
            SetLineSpace(tmpRichTextBox, tmpPageScale, TextBoxType.FooterType)
        
            OutPutTextRTF = .Rtf
            ' 設定フォント以外のフォントの時、ポイントを１８にして２番目のフォントを設定
            OutPutTextRTF = DeleteSecondFont(OutPutTextRTF)
        End With
        
        ' ２番目のフォントを設定
        With TextFooter
            '  特殊フォントなし

            '  ポイントを１８にして２番目のフォントを設定
            OutPutTextLength = .SelectionStart
            ' The whole content of TextFooter is replaced, and OutPutTextLength keeps the caret
            ' position taken just before.
            .Rtf = OutPutTextRTF
            '　 最終改行のフォント設定
            Call RTFLastLfFontSetting(TextFooter, OutPutTextLength)
            .SelectionStart = OutPutTextLength
            .Refresh()
            
        End With
        
        m_FlagText = False
        DisposeRichTextBox1(tmpRichTextBox)
        
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure :   DeleteSecondFontName
    ' Date      : 
    ' Purpose   : 指定されたフォント以外のフォントを削除
    '---------------------------------------------------------------------------------------
    '
    Public Function DeleteSecondFontName(ByVal TextRTF As String, ByVal SelFontName As String) As String
        
        ' Rewrites the face of every run to SelFontName and returns the new RTF. It loads TextRTF
        ' into a throw-away control and sends one EM_SETCHARFORMAT with SCF_ALL whose mask selects
        ' only the face name, so sizes, styles and colours in the RTF stay as they were.
        Dim CharFormatW As CharFormat
        ' CharFormat構造体の初期化
        CharFormatW = New CharFormat()
      
        Dim RTBTextBox As RichTextBoxEx
        ' A private control is used so the caller's box, its selection and its visibility are
        ' never disturbed.
        RTBTextBox = New RichTextBoxEx()

        With RTBTextBox
            .Visible = False
            ' There is no error handler here, so a failure while loading this RTF or sending the
            ' message propagates to the caller.
            .Rtf = TextRTF

            ' フォントを削除
            .SelectionStart = .Text.Length
            ' The caret is collapsed to the end before the message. With SCF_ALL the face change
            ' covers all text no matter where the selection is.
            .SelectionLength = 0

            ' CharFormat構造体のサイズを設定
            CharFormatW.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(CharFormatW)
            ' フォント名を設定するように設定
            CharFormatW.dwMask = &H20000000

            'フォント名指定
            CharFormatW.szFaceName = SelFontName
             

            ' これが成功すると全体のフォントが変更される
            SendMessageCharFormat(.Handle.ToInt32(), EM_SETCHARFORMAT, SCF_ALL, CharFormatW)
            .SelectionStart = .Text.Length
            .SelectionLength = 0
            
            ' The result is the whole document's RTF after the face change. Only that string
            ' leaves the function.
            DeleteSecondFontName = .Rtf
            
        End With
        
        ' Accessing .Handle created a window for this control, so it is disposed explicitly once
        ' the result has been taken.
        RTBTextBox.Dispose()

    End Function
    
    '---------------------------------------------------------------------------------------
    ' Procedure :   InPutRTFCommentArray
    ' Date      : 08/10/10
    ' Purpose   : アルバムのコメントよりRTFを設定
    '---------------------------------------------------------------------------------------
    '
    Public Sub InPutRTFCommentArray(ByVal ExComment As RichTextBoxEx, ByVal IntWk As Integer)
        ' A comment box that is empty or holds only a single line feed counts as blank, and
        ' RTFCommentArray(IntWk) keeps its previous value. The title, header and footer versions
        ' test only for empty text.
        If ExComment.Text = String.Empty Or ExComment.Text = vbLf Then Exit Sub
 
        Dim OutPutTextRTF As String
        
        ' OutPutTextRTF starts as Nothing, and concatenating Nothing with a string yields that
        ' string, so this is just the control's RTF.
        OutPutTextRTF = OutPutTextRTF & ExComment.Rtf
        ' The face is the comment font setting of the page GetPicPageNum assigns to picture IntWk,
        ' passed through GetFontNameArray. It is applied to every run before DeleteSecondFont
        ' runs.
        OutPutTextRTF = DeleteSecondFontName(OutPutTextRTF, GetFontNameArray(GetCommentFontName(GetPicPageNum(IntWk))))
        ' 設定フォント以外のフォントの時、ポイントを１８にして２番目のフォントを設定
        RTFCommentArray(IntWk) = DeleteSecondFont(OutPutTextRTF)

       
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure :   InPutRTFTitleArray
    ' Date      : 
    ' Purpose   : アルバムのタイトルよりRTFを設定
    '---------------------------------------------------------------------------------------
    '
    Public Sub InPutRTFTitleArray(ByVal Extitle As RichTextBoxEx, ByVal IntWk As Integer)
        ' Only empty text is skipped here. A title holding just a line feed is still processed and
        ' stored.
        If Extitle.Text = String.Empty Then Exit Sub
        
      
        Dim OutPutTextRTF As String
        
        OutPutTextRTF = OutPutTextRTF & Extitle.Rtf
        ' The title face is chosen by page, as for comments, and then forced onto every run of the
        ' title RTF.
        OutPutTextRTF = DeleteSecondFontName(OutPutTextRTF, GetFontNameArray(GetTitleFontName(GetPicPageNum(IntWk))))
        ' 設定フォント以外のフォントの時、ポイントを１８にして２番目のフォントを設定
        RTFTitleArray(IntWk) = DeleteSecondFont(OutPutTextRTF)
       
    End Sub
    '---------------------------------------------------------------------------------------
    ' Procedure :   InPutRTFHeaderArray
    ' Date      : 09/05/29
    ' Purpose   : アルバムのメモよりRTFを設定
    '---------------------------------------------------------------------------------------
    '
    Public Sub InPutRTFHeaderArray(ByVal TextHeader As RichTextBoxEx, ByVal IntWk As Integer)
        ' An empty header leaves RTFHeaderArray(IntWk) unchanged.
        If TextHeader.Text = String.Empty Then Exit Sub
        
                  
        Dim OutPutTextRTF As String
        
        OutPutTextRTF = OutPutTextRTF & TextHeader.Rtf
        ' GetHeaderFontName receives IntWk itself rather than a page number from GetPicPageNum,
        ' and the result is stored at the same index IntWk.
        OutPutTextRTF = DeleteSecondFontName(OutPutTextRTF, GetFontNameArray(GetHeaderFontName(IntWk)))
        ' 設定フォント以外のフォントの時、ポイントを１８にして２番目のフォントを設定
        RTFHeaderArray(IntWk) = DeleteSecondFont(OutPutTextRTF)
       
    End Sub
    '---------------------------------------------------------------------------------------
    ' Procedure :   InPutRTFFooterArray
    ' Date      : 09/05/29
    ' Purpose   : アルバムのメモよりRTFを設定
    '---------------------------------------------------------------------------------------
    '
    Public Sub InPutRTFFooterArray(ByVal TextFooter As RichTextBoxEx, ByVal IntWk As Integer)
        ' An empty footer leaves RTFFooterArray(IntWk) unchanged.
        If TextFooter.Text = String.Empty Then Exit Sub
                  
        Dim OutPutTextRTF As String
        
        OutPutTextRTF = OutPutTextRTF & TextFooter.Rtf
        ' Like the header, the footer font lookup takes IntWk directly, and the processed RTF
        ' replaces RTFFooterArray(IntWk).
        OutPutTextRTF = DeleteSecondFontName(OutPutTextRTF, GetFontNameArray(GetFooterFontName(IntWk)))
        ' 設定フォント以外のフォントの時、ポイントを１８にして２番目のフォントを設定
        RTFFooterArray(IntWk) = DeleteSecondFont(OutPutTextRTF)
       
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure :   SetRichTextSelFontAttri
    ' Date      : 再設計
    ' Purpose   : テキストのフォント名とサイズを変更する + テキストのアライメント変更
    '---------------------------------------------------------------------------------------
    '
    Public Sub SetRichTextSelFontAttri(ByVal RichTextBox1 As RichTextBoxEx, ByVal SelFontName As String, ByVal SelFontSize As Single, ByVal SelFontAlignH As mObjectCommon.nAlignH, Optional ByVal blnVisible As Boolean = False)

        ' Sets face and size on all text with one EM_SETCHARFORMAT using SCF_ALL. It then selects
        ' everything to set paragraph alignment and restores the caller's selection. The box ends
        ' visible only when blnVisible is True, and that argument defaults to False.
        Dim CharFormatW As CharFormat

        CharFormatW = New CharFormat()
        
        ' The empty Catch swallows any exception, so a failure partway leaves the box hidden or
        ' with its selection wherever it had got to.
        Try
            
            Dim nSelStart As Integer
            Dim nSelLength As Integer
            
            With RichTextBox1
            
                '選択記憶
                nSelStart = .SelectionStart
                ' The selection is saved because SelectAll below replaces it.
                nSelLength = .SelectionLength
    
                'テキスト表示が遅いので。
                If m_emFontSetting <> FontSetting.MM_None Then
                    .Visible = False
    
                End If
            
    
                ' CharFormat構造体のサイズを設定
                CharFormatW.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(CharFormatW)
                ' CharFormatW構造体の dwMask メンバにあるフラグによって設定する属性が決まる。
                CharFormatW.dwMask = &HA0000000
                ' The mask asks for face and size only, so bold, underline and colour already in
                ' the text are kept.
                CharFormatW.szFaceName = SelFontName
                ' yHeight is in twips, so a 12 pt size is stored as 12 × CPointToTwip.
                CharFormatW.yHeight = SelFontSize * CPointToTwip
                
                SendMessageCharFormat(.Handle.ToInt32, EM_SETCHARFORMAT, SCF_ALL, CharFormatW)
                
                '選択範囲をすべて選択状態にする
                .SelectAll()
                ' Alignment is a paragraph property, so it is set through a full selection rather
                ' than through the character-format message. CType converts nAlignH by numeric
                ' value onto HorizontalAlignment (Left 0, Right 1, Center 2).
                .SelectionAlignment = CType(SelFontAlignH, System.Windows.Forms.HorizontalAlignment)
                             
                '選択解除
                '入力フォームに戻る
                .SelectionLength = 0
                ' The saved start and length are put back in that order, after the length has been
                ' zeroed.
                .SelectionStart = nSelStart
                .SelectionLength = nSelLength
                       
                ' Visibility is assigned whatever m_emFontSetting was, so under the default
                ' argument a box that was visible before the call ends hidden.
                .Visible = blnVisible
            
            End With

        Catch
        End Try

    End Sub
    '---------------------------------------------------------------------------------------
    ' Procedure :   SetRichTextSelFontInitialAttri
    ' Date      : 再設計
    ' Purpose   : テキストのフォント属性を初期設定する + テキストのアライメント変更
    '---------------------------------------------------------------------------------------
    '
    Public Sub SetRichTextSelFontInitialAttri(ByVal RichTextBox1 As RichTextBoxEx, ByVal SelFontName As String, ByVal SelFontSize As Single, ByVal SelFontAlignH As mObjectCommon.nAlignH, ByVal SelFontBold As Boolean, ByVal SelFontULine As Boolean, ByVal SelFontColorIndex As Integer, Optional ByVal blnVisible As Boolean = False)

        ' Same flow as SetRichTextSelFontAttri, but it also sets bold, underline and text colour
        ' on all text and first clears the back colour of the current selection. It restores the
        ' selection without zeroing the length first.
        Dim CharFormatW As CharFormat
        CharFormatW = New CharFormat()
        
        Try
                               
            Dim nSelStart As Integer
            Dim nSelLength As Integer
            
            With RichTextBox1
            
                '選択記憶
                .SelectionBackColor = Color.Transparent
     
                ' The back colour goes to the caller's selection before it is saved, so only that
                ' range gets Color.Transparent.
                nSelStart = .SelectionStart
                nSelLength = .SelectionLength
                
                'テキスト表示が遅いので。
                If m_emFontSetting <> FontSetting.MM_None Then
                    .Visible = False
                    
                End If
            
                ' CharFormat構造体のサイズを設定
                CharFormatW.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(CharFormatW)
                ' CharFormatW構造体の dwMask メンバにあるフラグによって設定する属性が決まる。
                CharFormatW.dwMask = &HE0000005
                ' The mask covers face, size, colour, bold and underline. Because dwEffects starts
                ' at 0, a False argument actively removes that style from all text rather than
                ' leaving it as it was.
                CharFormatW.dwEffects = 0
                ' Bold is assigned and underline is OR-ed in, so with both True the effects are
                ' CFE_BOLD Or CFE_UNDERLINE.
                If SelFontBold Then CharFormatW.dwEffects = CFE_BOLD
                If SelFontULine Then CharFormatW.dwEffects = CharFormatW.dwEffects Or CFE_UNDERLINE
                CharFormatW.szFaceName = SelFontName
                CharFormatW.yHeight = SelFontSize * CPointToTwip
                ' The colour comes from the album palette index through GetAlbumRGBColor. Since no
                ' auto-colour bit is set in dwEffects, this colour is the one the text shows.
                CharFormatW.crTextColor = GetAlbumRGBColor(SelFontColorIndex)
                
                SendMessageCharFormat(.Handle.ToInt32, EM_SETCHARFORMAT, SCF_ALL, CharFormatW)
                
                '選択範囲をすべて選択状態にする
                .SelectAll()
                ' The whole text gets the alignment, as in SetRichTextSelFontAttri.
                .SelectionAlignment = CType(SelFontAlignH, System.Windows.Forms.HorizontalAlignment)
                             
                '選択解除
                '入力フォームに戻る
                .SelectionStart = nSelStart
                .SelectionLength = nSelLength
                          
                ' As in the other routine, visibility is decided by blnVisible alone at the end.
                .Visible = blnVisible
            
            End With

        Catch
        End Try
    
    End Sub
        
    '---------------------------------------------------------------------------------------
    ' Procedure :   PageStripeVisible
    ' Date      : 09/08/23
    ' Purpose   : ４角いストライプのVisible設定
    '---------------------------------------------------------------------------------------
    '
    Public Sub PageStripeVisible()
    
        Dim tmpPageNum As Integer

        ' Any exception stops the remaining updates silently, and stripes already changed keep
        ' their new state.
        Try
            ' Single layout uses one stripe. It is shown only when there are at least two pages
            ' and the left page number is below the total, so with 5 pages it shows on pages 1 to
            ' 4 and hides on page 5.
            If LayoutType = LayoutPage.SinglePage Then
                If m_TotalpageNum >= 2 Then
                    If m_PageNumL < m_TotalpageNum Then
                        frmAlbum.PageStripe(0).Visible = True
                        frmAlbum.PageStripe(0).Refresh()
                    Else
                        frmAlbum.PageStripe(0).Visible = False
                        frmAlbum.PageStripe(0).Refresh()
                    End If
                Else
                    frmAlbum.PageStripe(0).Visible = False
                    frmAlbum.PageStripe(0).Refresh()
                End If
            ElseIf LayoutType = LayoutPage.Single_DoublePage Then
                ' In the single/double layout with three or more pages, page 1 shows only the
                ' right stripe, left-page numbers total−1 and total show only the left stripe, and
                ' any other page shows both. With fewer than three pages both are hidden.
                If m_TotalpageNum >= 3 Then
                    If m_PageNumL = 1 Then
                        frmAlbum.PageStripe(0).Visible = False
                        frmAlbum.PageStripe(0).Refresh()
                        
                        frmAlbum.PageStripe(1).Visible = True
                        frmAlbum.PageStripe(1).Refresh()
                    ElseIf m_PageNumL = m_TotalpageNum - 1 Then
                        ' 最終の２ページの左のページのストライプを表示
                        frmAlbum.PageStripe(0).Visible = True
                        frmAlbum.PageStripe(0).Refresh()
                        
                        frmAlbum.PageStripe(1).Visible = False
                        frmAlbum.PageStripe(1).Refresh()
                    
                    ElseIf m_PageNumL = m_TotalpageNum Then
                        ' 最終の２ページの左のページのストライプを表示
                        frmAlbum.PageStripe(0).Visible = True
                        frmAlbum.PageStripe(0).Refresh()
                        
                        frmAlbum.PageStripe(1).Visible = False
                        frmAlbum.PageStripe(1).Refresh()
                   Else
                        frmAlbum.PageStripe(0).Visible = True
                        frmAlbum.PageStripe(0).Refresh()
                        
                        frmAlbum.PageStripe(1).Visible = True
                        frmAlbum.PageStripe(1).Refresh()

                    End If
                
                Else
                    frmAlbum.PageStripe(0).Visible = False
                    frmAlbum.PageStripe(0).Refresh()
                    
                    frmAlbum.PageStripe(1).Visible = False
                    frmAlbum.PageStripe(1).Refresh()

                End If
            Else
                ' In any other layout, the left stripe is hidden only at page 0. The right stripe
                ' is hidden only when m_PageNumL equals m_TotalpageNum, so with 6 pages, page 0
                ' shows the right stripe only, page 6 the left only, and page 2 both.
                Select Case m_PageNumL
                    Case 0
                        frmAlbum.PageStripe(0).Visible = False
                        frmAlbum.PageStripe(0).Refresh()
                    Case Else
                        frmAlbum.PageStripe(0).Visible = True
                        frmAlbum.PageStripe(0).Refresh()
                 End Select
            
                 Select Case m_PageNumL
                    Case m_TotalpageNum
                        frmAlbum.PageStripe(1).Visible = False
                        frmAlbum.PageStripe(1).Refresh()
                    Case Else
                        frmAlbum.PageStripe(1).Visible = True
                        frmAlbum.PageStripe(1).Refresh()
                 End Select
                                                   
            End If
        Catch
        End Try

    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure :   SetPicArrayStringEmpty
    ' Date      : 10/12/27
    ' Purpose   : 画像の保管Array のクリア
    '---------------------------------------------------------------------------------------
    '
    Private Sub SetPicArrayStringEmpty(ByVal IntWk As Integer)
        ' Clears the stored picture path for IntWk. If that picture lies on the shown left page,
        ' or in two-page layouts on the page after it, it also frees its thumbnail bitmap and
        ' repaints the matching ExPic control.
        Dim PictIndex As Integer
        Dim PicPageNum As Integer
        Dim ExPIC_Index As Integer
        Dim ExPIC_IndexWk As Integer
        Dim iKosu As Integer
        
        
        
        PicPageNum = GetPicPageNum(IntWk)
        ' iKosu is the picture count of the left page currently shown, and it only matters at left
        ' page 0 below.
        iKosu = GetKosu(m_PageNumL)
       
        ' The path is cleared whether or not the picture is on screen.
        PicArray(IntWk) = String.Empty
        ' ExPIC_Indexの設定
                    
        ' 現在のLeftページのインデックス
        If LayoutType = LayoutPage.SinglePage Then
        
            ' ExPIC_Index is an offset added to the slot number when indexing ExPichBitmap and
            ' ExPic. It is 0 except at left page 0 in a non-single layout, where it equals iKosu.
            ExPIC_Index = 0
        Else
            Select Case m_PageNumL
                Case 0
                    ExPIC_Index = iKosu
                    
                Case m_TotalpageNum
                    ExPIC_Index = 0
                    
                    
                Case Else
                    ExPIC_Index = 0
                    
            End Select
    
        End If

        ' PIC_IndexはPicExの配列のインデックス iWkは配列PicArray()のインデックス
        
        If LayoutType = LayoutPage.SinglePage Then
            ' R/Lの設定のないときは左も右もIntWk
            

            If PicPageNum = m_PageNumL Then
                ' The slot is IntWk minus the value GetTotalKosu gives for the previous page,
                ' minus 1. For example, if GetTotalKosu(PicPageNum − 1) returns 8, IntWk 9 gives
                ' slot 0 and IntWk 10 gives slot 1.
                PictIndex = IntWk - GetTotalKosu(PicPageNum - 1) - 1
            Else
                ' −1 marks a picture that is not on screen, and no bitmap is touched.
                PictIndex = -1
            End If
        Else
            If PicPageNum = m_PageNumL Then
            ' 現在のページの場合
                PictIndex = IntWk - GetTotalKosu(PicPageNum - 1) - 1
            Else
            ' 次のページの場合
                If PicPageNum = m_PageNumL + 1 Then
                    ' For the page after the left one, the count is taken two pages back, so the
                    ' slot continues past the left page's pictures. If GetTotalKosu(PicPageNum −
                    ' 2) returns 8, IntWk 14 gives 14 − 8 − 1 = 5.
                    PictIndex = IntWk - GetTotalKosu(PicPageNum - 2) - 1
                Else
                    ' A picture on any other page is left alone apart from its cleared path.
                    PictIndex = -1
                End If
            End If
        End If
        '前ページの処理
        If PictIndex >= 0 Then
                        
            'イメージクリア
            ' サムネイル部の変更
            If IsExPichBitmapValid(cPublicVar.ExPichBitmap(PictIndex + ExPIC_Index).Handle) Then
                ' The GDI bitmap is deleted only when its handle passes IsExPichBitmapValid. The
                ' handle then becomes −1 when m_FlagYohakuShow is set and 0 otherwise, while a
                ' handle that fails the check is always reset to 0.
                DeleteObject(cPublicVar.ExPichBitmap(PictIndex + ExPIC_Index).Handle)
                If cPublicVar.m_FlagYohakuShow Then
                    cPublicVar.ExPichBitmap(PictIndex + ExPIC_Index).Handle = -1
                Else
                    cPublicVar.ExPichBitmap(PictIndex + ExPIC_Index).Handle = 0
                    
                End If
            Else
                cPublicVar.ExPichBitmap(PictIndex + ExPIC_Index).Handle = 0
            End If
            ' The repaint makes the control draw from the updated handle.
            frmAlbum.ExPic(PictIndex + ExPIC_Index).Refresh()

        End If

    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure :   SetOrientation
    ' Date      : 09/10/16
    ' Purpose   : Orientation設定
    '---------------------------------------------------------------------------------------
    '
    Public Sub SetOrientation(ByVal Orientation As Integer, ByRef Width As Integer, ByRef Height As Integer)
        ' Values 0 to 4 keep the stored size, and the other listed values swap width and
        ' height. Any value outside 0 to 8 leaves both untouched.
        Select Case Orientation
            Case 0, 1
                ' 変化なし

            Case 2
                ' 変化なし

            Case 3
                ' 変化なし

            Case 4
                ' 変化なし

            Case 5
                ' 幅と高さを入れ替え
                Swap(Width, Height)

            ' In the EXIF orientation scale that GetJPEGOrientation values follow, 5 to 8 each
            ' include a quarter turn. A 4000×3000 stored image with value 6 is therefore treated
            ' as 3000×4000.
            Case 6
                ' 幅と高さを入れ替え
                Swap(Width, Height)

            Case 7
                ' 幅と高さを入れ替え
                Swap(Width, Height)

            Case 8
                ' 幅と高さを入れ替え
                Swap(Width, Height)

        End Select
        
    End Sub
    '---------------------------------------------------------------------------------------
    ' Procedure :   GetPicAlignedRect
    ' Date      : 09/07/06
    ' Purpose   : 写真のサイズと位置の取得
    '---------------------------------------------------------------------------------------
    '
    Public Function GetPicAlignedRect(ByVal PicNum As Integer, ByVal PictW As Integer, ByVal PictH As Integer) As System.Drawing.RectangleF
    ' 画像の左上座標とサイズ(単位：ピクセル)
        Dim DrawImgLeft As Integer
        ' Computes where picture PicNum is drawn inside a PictW×PictH box. It reads the file's
        ' pixel size, swaps it for rotated JPEGs when auto-rotation is on, fits it with
        ' PicRectPictureShow, and then applies the picture's size rate and horizontal and vertical
        ' alignment.
        Dim DrawImgTop As Integer
        Dim DrawImgHeight As Integer
        Dim DrawImgWidth As Integer
        Dim PatOrgWidth As Integer
        Dim PatOrgHeight As Integer
    
        ' The path is the album data folder joined to the name stored for this picture.
        Dim strPicPath As String = m_AlbumDataFolderPath & PicArray(PicNum)
       
        If Not My.Computer.FileSystem.FileExists(strPicPath) Then
            ' A missing file yields the full box at the origin, so callers always get a rectangle.
            Return New System.Drawing.RectangleF(0, 0, PictW, PictH)
        End If
        
        ' 画像の大きさの取得
        Call GetPicSizeEx(strPicPath, PatOrgWidth, PatOrgHeight)

        '----------------------------------------------------------------------
        '　縦横の補正
        '----------------------------------------------------------------------
        If m_FlagPicAutoRotation Then
            Dim LenStr As String
            LenStr = GetKAKUTYOSI(strPicPath)
        
            ' Only an extension string equal to .JPG or .JPEG from GetKAKUTYOSI leads to an
            ' orientation read.
            If LenStr = ".JPG" Or LenStr = ".JPEG" Then
                Dim Orientation As Integer
                Dim Result As Integer
             
                Result = GetJPEGOrientation(strPicPath, Orientation)
                ' A non-zero Result leaves the size unrotated.
                If Result = 0 Then
                    SetOrientation(Orientation, PatOrgWidth, PatOrgHeight)
                End If
            End If

        End If

        ' 元の画像の大きさの確認

        If PatOrgWidth = 0 Or PatOrgHeight = 0 Then
            ' A zero width or height also falls back to the full box, before any fitting is tried.
            Return New System.Drawing.RectangleF(0, 0, PictW, PictH)
        End If

        ' Pictureコントロールに画像を表示する最適表示矩形を計算する

        PicRectPictureShow(DrawImgLeft, DrawImgWidth, DrawImgTop, DrawImgHeight, PatOrgWidth, PatOrgHeight, PictH, PictW, 1)

          
        ' Size rate and both alignments are per-picture arrays indexed by PicNum, the same index
        ' as PicArray.
        Call GetPicSizeRateLocation(DrawImgLeft, DrawImgTop, DrawImgWidth, DrawImgHeight, PictW, PictH, m_PicSizeRates(PicNum), m_PicAlignH(PicNum), m_PicAlignV(PicNum))
        
        ' The rectangle is built from whole-pixel integers even though RectangleF could hold
        ' fractions.
        Return New System.Drawing.RectangleF(DrawImgLeft, DrawImgTop, DrawImgWidth, DrawImgHeight)
        

    End Function
   
    ' ** Create Date: 10:00 2004/08/22
    ' ** Last Modified: 5:28 2004/08/24
    Public Sub UpdateStatus(ByVal pic As System.Windows.Forms.PictureBox, ByVal sngPercent As Single)
       
        '------------------------------------------------------------------------------
        'バーの描画
        ' 0 ～ 1（0% ～ 100%）であることが前提
        '------------------------------------------------------------------------------

        Dim graph As System.Drawing.Graphics = pic.CreateGraphics

        ' Draws with raw GDI on the PictureBox's device context: a white background, the centred
        ' percentage text, then a blue bar over the left sngPercent of the width in NOTXOR mode.
        ' On white, NOT(white XOR blue) is blue, while black text pixels become NOT(black XOR
        ' blue), which is yellow, so digits under the bar stay readable.
        Dim RBrush1 As Integer
        Dim RBrush2 As Integer
        Dim RFont1 As Integer
        Dim RFont2 As Integer
        Dim RPen As Integer
        Dim RPen2 As Integer
        Dim oDC As Integer
        Dim lngWidthEx As Integer
        
        Dim lng_HeightEx As Integer
       
        ' ピクチャーの背景色変更
        pic.BackColor = ToColor(RGB(255, 255, 255))
        ' 幅と高さ
        lngWidthEx = pic.Width
        lng_HeightEx = pic.Height
        ' ％
        Dim lngText As Integer
        Dim lngPos As Integer
        Dim lngHeight As Integer
        Dim lngNum As Integer

        ' CInt rounds to the nearest whole percent. For example, 0.456 becomes
        ' 45.6, which gives 46 and the text "46%".
        lngText = CInt(100 * sngPercent)

        Dim s As String = lngText.ToString & "%"
        Dim strFont As New Font("ＭＳ Ｐゴシック", 9)
        Dim strSize As System.Drawing.SizeF = graph.MeasureString(s, strFont)
        strFont.Dispose()
        ' テキストの位置を中央に調整
        lngPos = CType((lngWidthEx - strSize.Width) / 2, Int32)
        lngHeight = CType((lng_HeightEx - strSize.Height) / 2, Int32)

        ' This HDC must be given back with ReleaseHdc before the Graphics object is disposed. Each
        ' GDI object selected into it below is put back before it is deleted.
        oDC = CType(CType(graph.GetHdc, Integer), Integer)
        
        ' 描画モードをコピーペンにして背景を描画
        Call SetROP2(oDC, 13)
        
        ' A null-style pen means RectangleEx fills without drawing an outline.
        RPen = SetPenStyle(mObjectCommon.cPenStyle.mm_PS_NULL, 1, RGB(0, 0, 255))
        RPen2 = SelectObject(oDC, RPen)

        ' 白のブラシ作成

        RBrush1 = CreateSolidBrush(RGB(255, 255, 255))

        RBrush2 = SelectObject(oDC, RBrush1)
        
        ' Paints the whole control white so earlier bars and text are covered before redrawing.
        Call RectangleEx(oDC, 0, 0, lngWidthEx, lng_HeightEx)

        Call SelectObject(oDC, RBrush2)
        Call SelectObject(oDC, RPen2)

        Call DeleteObject(RBrush1)
        Call DeleteObject(RPen)
       
                         
        ' 進捗状況配置
        Dim StrByteCount As Integer
        ' For digits and the percent sign each character is one Shift_JIS byte, so "46%" gives 3.
        StrByteCount = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(s)
        
        ' The text is measured with a 9 pt .NET font but drawn with a GDI font whose height is 9
        ' pt converted by CPointToPixelY.
        Dim sngFontHeight As Single = 9 * CPointToPixelY
       
        RFont1 = CreateFont(CInt(sngFontHeight), 0, 0, 0, 0, 0, 0, 0, 1, 0, 0, 0, 0, "ＭＳ Ｐゴシック")
        RFont2 = SelectObject(oDC, RFont1)

        ' Drawn while the copy-pen mode is still in force, before the switch to NOTXOR for the
        ' bar.
        Call TextOut(oDC, lngPos, lngHeight, s, StrByteCount)

        Call SelectObject(oDC, RFont2)
        Call DeleteObject(RFont1)
        
        ' 描画モードをNOTXORにしてバーを描画
        Call SetROP2(oDC, 10)

        If sngPercent > 0 Then
            ' ちょっとでも値が入ったらば、その値の分だけ青を塗る。
            RBrush1 = CreateSolidBrush(RGB(0, 0, 255))
            RBrush2 = SelectObject(oDC, RBrush1)
            RPen = SetPenStyle(mObjectCommon.cPenStyle.mm_PS_NULL, 1, RGB(0, 0, 255))
            RPen2 = SelectObject(oDC, RPen)
            

            ' The bar width is the given fraction of the box width, so 0.46 of 200 px gives 92 px.
            Call RectangleEx(oDC, 0, 0, CType(lngWidthEx * sngPercent, Int32), lng_HeightEx)

            Call SelectObject(oDC, RBrush2)
            Call SelectObject(oDC, RPen2)

            Call DeleteObject(RBrush1)
            Call DeleteObject(RPen)
        Else
            ' 値が０だったらば、背景色で塗る
            RBrush1 = CreateSolidBrush(FromColor(pic.BackColor))

            RBrush2 = SelectObject(oDC, RBrush1)
            RPen = SetPenStyle(mObjectCommon.cPenStyle.mm_PS_NULL, 1, RGB(0, 0, 255))
            RPen2 = SelectObject(oDC, RPen)

            Call RectangleEx(oDC, 0, 0, lngWidthEx, lng_HeightEx)

            Call SelectObject(oDC, RBrush2)
            Call SelectObject(oDC, RPen2)

            Call DeleteObject(RBrush1)
            Call DeleteObject(RPen)

        End If

        ' The HDC is released before the Graphics object is disposed, in that order.
        graph.ReleaseHdc(CType(oDC, IntPtr))
        graph.Dispose()

    End Sub

  
    '---------------------------------------------------------------------------------------
    ' Procedure :   PagePanelControlRefresh
    ' Date      : 09/08/11
    ' Purpose   : PagePanel上のコントロールリフレッシュ
    '---------------------------------------------------------------------------------------
    '
    Public Sub PagePanelControlRefresh(ByVal PagePanel As Panel)
        ' Only the panel's direct child controls are iterated. tmpControl is typed Object, so
        ' Refresh is bound at run time.
        Dim tmpControl As Object
        For Each tmpControl In PagePanel.Controls
            tmpControl.Refresh()
        Next

    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure :   PrePageShow
    ' Date      : 09/07/07
    ' Purpose   : 前のページの表示
    '---------------------------------------------------------------------------------------
    '
    Public Sub PrePageShow()
        ' Shows only the right page panel, stripe and page label and hides the left ones. It then
        ' outlines, in dashed white, where PagePanel(0) sits, drawing on PageBackPanel.
        Dim PageBackPanel As Panel = Nothing
        PageBackPanel = frmAlbum.PageBackPanel
        With frmAlbum
            .PagePanel(1).Visible = True
            .PagePanel(1).Refresh()
            
            .PageStripe(1).Visible = True
            .PageStripe(1).Refresh()
        
            .PagePanel(0).Visible = False
            .PagePanel(0).Refresh()
            
            .PageStripe(0).Visible = False
            .PageStripe(0).Refresh()
            
            .LabelPageNum(0).Visible = False
            .LabelPageNum(0).Refresh()
            
            .LabelPageNum(1).Visible = True
            .LabelPageNum(1).Refresh()
            
        End With
        ' Drawing through CreateGraphics is not kept by the panel, so the outline lasts only until
        ' PageBackPanel next repaints.
        Dim gPre As System.Drawing.Graphics = PageBackPanel.CreateGraphics
        DrawPrePage(gPre)
        gPre.Dispose()
        
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure :   EndPageShow
    ' Date      : 09/07/07
    ' Purpose   : エンドページの表示
    '---------------------------------------------------------------------------------------
    '
    Public Sub EndPageShow()
        
        Dim PageBackPanel As Panel = Nothing
        ' Resume Next lets the routine carry on if a control is missing. The Is Nothing tests skip
        ' index-1 entries that exist but are empty.
        On Error Resume Next
        PageBackPanel = frmAlbum.PageBackPanel
        With frmAlbum
        
            ' The mirror of PrePageShow: the left panel, stripe and label are shown, the right
            ' ones hidden, and PagePanel(1) is outlined.
            .PagePanel(0).Visible = True
            .PagePanel(0).Refresh()
            
            .PageStripe(0).Visible = True
            .PageStripe(0).Refresh()
        
            If Not .PagePanel(1) Is Nothing Then
                .PagePanel(1).Visible = False
                .PagePanel(1).Refresh()
                
                .PageStripe(1).Visible = False
                .PageStripe(1).Refresh()
                
            
            End If
            .LabelPageNum(0).Visible = True
            .LabelPageNum(0).Refresh()
            
            If Not .LabelPageNum(1) Is Nothing Then
                .LabelPageNum(1).Visible = False
                .LabelPageNum(1).Refresh()
            
            End If
                
            
            
        End With
        
        Dim gEnd As System.Drawing.Graphics = PageBackPanel.CreateGraphics
        DrawEndPage(gEnd)
        gEnd.Dispose()
        
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure :   LeftPageShow
    ' Date      : 09/07/07
    ' Purpose   : 左のページの表示
    '---------------------------------------------------------------------------------------
    '
    Public Sub LeftPageShow()
        ' Blanks the left page's boxes and shows its panel, stripe and label, all with index 0.
        Dim i As Integer
        Dim iKosuL As Integer
        Dim PageBackPanel As Panel = Nothing
        
        PageBackPanel = frmAlbum.PageBackPanel

        With frmAlbum
            m_FlagText = True
            ' Controls 0 to iKosuL − 1 in the shared ExPic, ExTitle and ExComment arrays belong to
            ' the left page. With iKosuL 0 the loops do nothing.
            iKosuL = GetKosu(m_PageNumL)

            ' Header, footer, title and comment text are cleared only when the left page's
            ' matching flag is set, while PictClear is called for every picture slot.
            If GetFlagHeader(m_PageNumL) Then
                .TextHeader(0).Text = String.Empty
            End If
            If GetFlagFooter(m_PageNumL) Then
                .TextFooter(0).Text = String.Empty
            End If
            For i = 0 To iKosuL - 1
                
                Call PictClear(.ExPic(i))
            Next i
            If GetFlagTitle(m_PageNumL) Then
                For i = 0 To iKosuL - 1
                    .ExTitle(i).Text = String.Empty
                Next i
            End If

            If GetFlagComment(m_PageNumL) Then
                For i = 0 To iKosuL - 1
                        
                    .ExComment(i).Text = String.Empty
                Next i
            End If
        
          
            .PagePanel(0).Visible = True
            .PagePanel(0).Refresh()
            .PageStripe(0).Visible = True
            .PageStripe(0).Refresh()
            .LabelPageNum(0).Visible = True
            .LabelPageNum(0).Refresh()
            
            ' Cleared before PageBackPanel.Refresh runs.
            m_FlagText = False
            
        End With
        PageBackPanel.Refresh()
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure :   RightPageShow
    ' Date      : 09/07/07
    ' Purpose   : ページの表示
    '---------------------------------------------------------------------------------------
    '
    Public Sub RightPageShow()
        Dim i As Integer
        Dim iKosuR As Integer
        Dim iKosuL As Integer
        
        Dim PageBackPanel As Panel = Nothing
        PageBackPanel = frmAlbum.PageBackPanel

        With frmAlbum
            m_FlagText = True
            ' The right page's controls follow the left page's in the shared arrays, so right-page
            ' slot i is control i + iKosuL. With 4 pictures on the left, the right page's first
            ' picture is ExPic(4).
            iKosuR = GetKosu(m_PageNumL + 1)
            iKosuL = GetKosu(m_PageNumL)
            ' Flags are read for page m_PageNumL + 1, and the header and footer boxes for this
            ' page have index 1.
            If GetFlagHeader(m_PageNumL + 1) Then
                .TextHeader(1).Text = String.Empty
            End If
            If GetFlagFooter(m_PageNumL + 1) Then
                .TextFooter(1).Text = String.Empty
            End If
            For i = 0 To iKosuR - 1
                
                Call PictClear(.ExPic(i + iKosuL))
            Next i
            If GetFlagTitle(m_PageNumL + 1) Then
                For i = 0 To iKosuR - 1
                    .ExTitle(i + iKosuL).Text = String.Empty
                Next i
            End If

            If GetFlagComment(m_PageNumL + 1) Then
                For i = 0 To iKosuR - 1
                    ' コメントテキストボックスの設定
                    
                    .ExComment(i + iKosuL).Text = String.Empty
                Next i
            End If
            ' Only the right-page panel, stripe and label are made visible, and the left ones are
            ' left as they were.
            .PagePanel(1).Visible = True
            .PagePanel(1).Refresh()
            .PageStripe(1).Visible = True
            .PageStripe(1).Refresh()
            .LabelPageNum(1).Visible = True
            .LabelPageNum(1).Refresh()
            
            m_FlagText = False
        End With

        PageBackPanel.Refresh()
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure :   DrawPrePage
    ' Date      : 09/07/06
    ' Purpose   : Frameの描画
    '---------------------------------------------------------------------------------------
    '
    Public Sub DrawPrePage(ByVal g As System.Drawing.Graphics)
        ' Draws a 1 px white dashed outline at PagePanel(0)'s bounds. DrawRectangle treats Width
        ' and Height as the size, so the right and bottom edges land one pixel beyond the panel.
        Dim PW As Pen
        PW = New Pen(Color.White, 1)
        PW.DashStyle = Drawing2D.DashStyle.Dash
        With frmAlbum
            ' When PagePanel(0) is Nothing nothing is drawn, and the pen is still disposed.
            If .PagePanel(0) Is Nothing Then
            Else
                g.DrawRectangle(PW, .PagePanel(0).Left, .PagePanel(0).Top, .PagePanel(0).Width, .PagePanel(0).Height)
            End If
        End With
        PW.Dispose()
       
    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure :   DrawEndPage
    ' Date      : 09/07/06
    ' Purpose   : Frameの描画
    '---------------------------------------------------------------------------------------
    '
    Public Sub DrawEndPage(ByVal g As System.Drawing.Graphics)
        ' Same outline as DrawPrePage, but around PagePanel(1), and skipped when that entry is
        ' Nothing.
        Dim PW As Pen
        PW = New Pen(Color.White, 1)
        PW.DashStyle = Drawing2D.DashStyle.Dash
        With frmAlbum
            If .PagePanel(1) Is Nothing Then
            Else
                g.DrawRectangle(PW, .PagePanel(1).Left, .PagePanel(1).Top, .PagePanel(1).Width, .PagePanel(1).Height)
            End If
        End With
        PW.Dispose()
       
    End Sub

  

End Module
