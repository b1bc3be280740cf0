' Works out the sizes of an album page's comment box, title and photo cell from each page's stored
' settings, and tunes comment fonts and line spacing so the text fits those boxes.
' GetAlbumCommentSize turns a page's rows, columns, margins, header, footer and photo aspect ratio
' into the comment area, and GetAlbumTitleWidth repeats that derivation for the title.
' GetCommentLineStrMaxLength divides that width by a measured per-character width and stores the
' result in the shared cPublicVar.m_CommentStrMaxLength. GetTextWidthEx and
' GetAlbumCommentFontSize read that shared count, so it must be refreshed for the same page first.
' SetLineSpace writes an exact line spacing into a rich text box with EM_SETPARAFORMAT, and
' GetCommentLineHeight reads it back in pixels.
Option Strict Off
Option Explicit On

Imports PIcture_Management
Imports System.Drawing.Printing
Imports System.Drawing
Imports Excel = Microsoft.Office.Interop.Excel
Imports XlsxReport
Imports System.Runtime.InteropServices.Marshal
Imports System.Management

Partial Module cAlbumLayout
    Private Const c1 As Single = 1.0#
    Private Const D1 As Single = 1.0#
    Private Const c2 As Single = 1.0#
    Private Const D2 As Single = 2.0#

    Private Const D3 As Single = 1.0#
    Private Const D4 As Single = 2.0#
    'GetLayoutStyle の値。このモジュールの中では cPublicVar.LayoutStyle より優先される
    Private Enum LayoutStyle
        TypeA = 1
        TypeB = 2
        TypeC = 3
        TypeD = 4
    End Enum

    Public ScrollBT As Integer
    ''' <summary>
    ''' Handle set by GetPagePictBitmap only when DrawPic returns 0 with a nonzero bitmap; on any
    ''' other outcome it keeps its earlier value, which starts at 0.
    ''' </summary>
    Public hPagePictBitmap As Integer

    Public currPagePanelTop1 As Integer     'oMainMergin = 0
    Public currPagePanelTop2 As Integer     'oMainMergin = 5
    Public currPagePanelLeft1 As Integer    'oMainMergin = 0
    Public currPagePanelLeft2 As Integer    'oMainMergin = 5
    Public currLabelPageNumLeft1 As Integer
    Public currLabelPageNumLeft2 As Integer
    Public currLabelPageNumTop1 As Integer
    Public currLabelPageNumTop2 As Integer
    Public currLabelAlbumDataLeft As Integer
    Public currLabelAlbumDataTop As Integer
    Public currLabelGroupNameLeft As Integer
    Public currLabelGroupNameTop As Integer
    Public currPageStripeTop1 As Integer
    Public currPageStripeTop2 As Integer
    Public currPageStripeLeft1 As Integer
    Public currPageStripeLeft2 As Integer
    Public currtxtLeftPageNumTop1 As Integer
    Public currtxtLeftPageNumLeft1 As Integer
    Public currtxtRightPageNumTop1 As Integer
    Public currtxtRightPageNumLeft1 As Integer
    ''' <summary>
    ''' PageStripeWidth is recomputed on every AddPageStripe call from the stripe resource width and
    ''' the current frmAlbum.PageScale, so it follows the latest zoom.
    ''' </summary>
    Public PageMarginV As Single
    Public PageMarginH As Single
    Public PageStripeWidth As Single

    Private Const WideRatio As Double = 0.5823

    ''' <summary>
    ''' Extra pixels that SetLineSpace adds to the measured height of one character; comment boxes
    ''' pick 5, 4 or 3 by font size, titles add 2 and every other box type adds 2.
    ''' </summary>
    Public Const LineSpaceTitle = 2
    Public Const LineSpaceComment11 = 5
    Public Const LineSpaceComment12 = 4
    Public Const LineSpaceComment14 = 3
    Public Const LineSpaceComment = 3
    Public Const LineSpaceHeaderFooter = 2

    Public m_FlagDraw As Boolean
    Public m_FlagPrePrint As Boolean

    Public Const m_PageLeft As Integer = 0
    Public Const m_PageRight As Integer = 1

    Public Panel2Width As Integer

    Public Const MinPanelSlideBarWidth As Integer = 40
    Public Const PicPageViewRightBT As Integer = 25
    Public Const PageViewBTX As Integer = 3
    Public Const PageViewScaleBT As Integer = 10

    Private PagePanelTopFactor As Single = 3
    Private PagePanelBottomFactor As Single = 1

    ''' <summary>
    ''' Win32 message values: EM_SETPARAFORMAT and EM_GETPARAFORMAT are offsets from WM_USER.
    ''' WM_USER's value &amp;H400 is also passed as the DrawTextEx format flag in the text measuring
    ''' functions, where it is DT_CALCRECT, so those calls fill a rectangle instead of painting.
    ''' </summary>
    Public Const WM_USER = &H400
    Public Const WM_SETREDRAW = &HB
    ''' <summary>
    ''' As bLineSpacingRule, 4 makes dyLineSpacing the exact spacing between lines in twips, so the
    ''' line height no longer depends on the font.
    ''' </summary>
    Public Const LINESPACEEXACTLY = 4

    Public Const EM_SETPARAFORMAT = (WM_USER + 71)
    Public Const EM_GETPARAFORMAT = (WM_USER + 61)

    ''' <summary>
    ''' With start 0 and end -1 this selects all text; with start -1 it removes the selection.
    ''' </summary>
    Public Const EM_SETSEL = &HB1

    ''' <summary>
    ''' Used as the count of sample characters in GetTextWidth; the measured width is divided by
    ''' this same number to get one character's width.
    ''' </summary>
    Private Const TWTOPO = 20

    ''' <summary>
    ''' Mask bit telling the rich edit control that only the line spacing fields of PARAFORMAT2 are
    ''' to be read or written.
    ''' </summary>
    Public Const PFM_LINESPACING = &H100&

    Private Const emMinBT23 As Single = 0.4
    Private Const emMinBT14 As Single = 0.4

    ''' <summary>
    ''' ANSI SendMessage with every argument passed as Integer, so window handles must fit in 32
    ''' bits.
    ''' </summary>
    Public Declare Function SendMessageLong Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, _
                                                                             ByVal wMsg As Integer, _
                                                                             ByVal wParam As Integer, _
                                                                             ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' Passing the structure ByRef lets EM_GETPARAFORMAT write the paragraph format back into the
    ''' caller's variable.
    ''' </summary>
    Public Declare Function SendMessagePARAFORMAT2 Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, _
                                                                                    ByVal wMsg As Integer, _
                                                                                    ByVal wParam As Integer, _
                                                                                    ByRef lParam As PARAFORMAT2) As Integer

    ''' <summary>
    ''' Upper bound 1 gives two entries, indexed 0 and 1.
    ''' </summary>
    Public m_AlbumAngleInfo() As AlbumAngleInfo = New AlbumAngleInfo(1) {}
    Public m_sPictureSize(1) As SizeF

    Public m_PicPageViewDropTargetPicNum As Integer = -1
    Public m_PicPageViewRow As Integer = 5

    ''' <summary>
    ''' Measures the height of one "A" in the box's font, adds a spacing constant chosen by box type
    ''' and font size, converts pixels to twips and applies the total as exact line spacing to every
    ''' paragraph. Any exception is swallowed, so a failure leaves the spacing unchanged. Example: a
    ''' 12 point comment box whose "A" measures 18 pixels gets 18 + 4 = 22 pixels of spacing.
    ''' </summary>
    Public Sub SetLineSpace(ByVal myText As RichTextBoxEx, _
                            ByVal tmpPageScale As Single, _
                            ByVal emType As cPublicVar.TextBoxType)
        Try
            Dim hwnd As Integer = myText.Handle.ToInt32
            ' RichTextBox returns no SelectionFont when the selection spans several fonts; the sub
            ' then leaves the spacing alone.
            If myText.SelectionFont Is Nothing Then
                Exit Sub
            End If

            ' The caret is moved to the start so the font size is read from the first character,
            ' and the saved position is put back once measuring ends.
            Dim sTmp As Integer = myText.SelectionStart
            myText.SelectionStart = 0

            Dim emSize As Single = myText.SelectionFont.Size
            ' A separate Font is built for measuring so it can be disposed without touching the
            ' control's own font.
            Dim TmpFont As New System.Drawing.Font(myText.SelectionFont.Name, emSize, myText.SelectionFont.Style)
            Dim takasa As Single
            Dim g As Graphics = myText.CreateGraphics
            Dim Str As String = "A"

            Dim sz As SizeF = TextRenderer.MeasureText(g, Str, TmpFont)
            takasa = sz.Height
            TmpFont.Dispose()
            g.Dispose()
            myText.SelectionStart = sTmp

            If emType = cPublicVar.TextBoxType.TitleType Then
                takasa += LineSpaceTitle
            ElseIf emType = cPublicVar.TextBoxType.CommentType Then
                ' Comment boxes use wider spacing for small fonts: up to 11 points adds 5, up to
                ' 13 adds 4, anything larger adds 3.
                If emSize <= 11 Then
                    takasa += LineSpaceComment11
                ElseIf emSize <= 13 Then
                    takasa += LineSpaceComment12
                Else
                    takasa += LineSpaceComment14
                End If
            Else
                takasa += LineSpaceHeaderFooter
            End If

            Dim myPf As New PARAFORMAT2
            myPf.cbSize = SizeOf(myPf)
            myPf.dwMask = PFM_LINESPACING
            myPf.bLineSpacingRule = LINESPACEEXACTLY 'EXACTLY()

            ' CPixelToTwipY converts the pixel height into the twips the rich edit control
            ' expects; Option Strict Off allows the Single result to be narrowed implicitly.
            myPf.dyLineSpacing = takasa * cPublicVar.CPixelToTwipY

            ' EM_SETPARAFORMAT affects only paragraphs in the current selection, so the whole text
            ' is selected first to format every line.
            SendMessageLong(hwnd, EM_SETSEL, 0, -1)

            Dim ReturnValue As Integer = SendMessagePARAFORMAT2(hwnd, EM_SETPARAFORMAT, 0, myPf)

            ' Clearing the selection afterwards keeps the select-all from being left visible to
            ' the user.
            SendMessageLong(hwnd, EM_SETSEL, -1, -1)

            myText.Refresh()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of SetLineSpace: reads the paragraph format at the current selection and divides
    ''' dyLineSpacing by CPixelToTwipY to get pixels. If SetLineSpace stored 22 pixels, this returns
    ''' about 22, give or take twip rounding.
    ''' </summary>
    Public Function GetCommentLineHeight(ByVal ExComment As RichTextBoxEx) As Single
        Dim hwnd As Integer = ExComment.Handle.ToInt32
        Dim myPf As New PARAFORMAT2
        myPf.cbSize = SizeOf(myPf)
        myPf.dwMask = PFM_LINESPACING
        myPf.bLineSpacingRule = LINESPACEEXACTLY 'EXACTLY()
        ' EM_GETPARAFORMAT fills myPf in place through the ByRef declaration; the mask and rule
        ' set above are overwritten by what the control reports.
        SendMessagePARAFORMAT2(hwnd, EM_GETPARAFORMAT, 0, myPf)

        Dim LineHeight As Single = myPf.dyLineSpacing / cPublicVar.CPixelToTwipY

        GetCommentLineHeight = LineHeight

    End Function

    ' ﾃﾞﾌｫﾙﾄて い る ペ ー ジ 模様を得る
    Public Sub GetPagePictBitmap()
        ' ﾃﾞﾌｫﾙﾄて い る ペ ー ジ 模様を得て、Bitmapを得る。
        Dim ret As Integer
        ' ﾃﾞﾌｫﾙﾄ の ペ ー ジパ タ ー ン の名称
        ' 背景画像の取り出し
        ' Bitmapとして取得
        Dim m_Path As String = My.Application.Info.DirectoryPath
        ' Guarantees a trailing separator before the relative picture path is appended.
        If m_Path.Substring(m_Path.Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then
            m_Path = m_Path & cPublicVar.m_strPathSeparatorChar
        End If

        Dim m_PagePictFilePath As String
        Dim NuLBM As Boolean
        Dim tmpBMP As Integer
        ' The page background is taken from paper1.jpg under the application folder. A missing
        ' file, a nonzero DrawPic result or a zero handle all leave hPagePictBitmap untouched.
        m_PagePictFilePath = m_Path & "\picture\paper1.jpg"
        If System.IO.File.Exists(m_PagePictFilePath) Then
            ret = DrawPic(m_PagePictFilePath, tmpBMP, 0, 0, NuLBM, 0, 0, 0)
            If ret = 0 Then
                If Not tmpBMP = 0 Then
                    hPagePictBitmap = tmpBMP
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stripe thickness in screen pixels is the bitmap width times the page zoom times 1.5; an 8
    ''' pixel bitmap at scale 0.5 gives 6.
    ''' </summary>
    Public Function GetPageStripeWidth(ByVal bmp As Bitmap) As Single
        GetPageStripeWidth = bmp.Width * frmAlbum.PageScale * 1.5
    End Function

    ''' <summary>
    ''' Places the page-thickness strip next to page panel Index, disposing the previous image
    ''' first. Each panel follows its own page's orientation: panel 0 reads m_PageNumL and panel 1
    ''' reads m_PageNumL + 1, where 0 means portrait and 1 landscape.
    ''' </summary>
    Private Sub AddPageStripe(ByVal Index As Integer)
        ' The resource accessor returns a new Bitmap on each read, so the RotateFlip below changes
        ' only this copy and the shared resource stays upright.
        Dim b As Bitmap = My.Resources.ページ厚み2
        ' The old image is disposed before it is replaced so its GDI memory is released on every
        ' relayout.
        If frmAlbum.PageStripe(Index).Image IsNot Nothing Then
            frmAlbum.PageStripe(Index).Image.Dispose()
            frmAlbum.PageStripe(Index).Image = Nothing
        End If

        PageStripeWidth = GetPageStripeWidth(b)

        ' Panel 0 puts the strip on its right or bottom edge when one page is shown and on its
        ' left or top edge otherwise; panel 1 always uses the right or bottom edge.
        If Index = 0 Then
            With frmAlbum.PageStripe(Index)
                .SizeMode = PictureBoxSizeMode.StretchImage
                If GetFlagTY(m_PageNumL) = 0 Then
                    '縦
                    .Image = b
                    ' Option Strict Off narrows the Single width to the control's Integer size.
                    .Width = PageStripeWidth
                    If LayoutType = LayoutPage.SinglePage Then
                        .Left = frmAlbum.PagePanel(Index).Left + frmAlbum.PagePanel(Index).Width
                    Else
                        .Left = frmAlbum.PagePanel(Index).Left - .Width
                    End If
                    .Top = frmAlbum.PagePanel(Index).Top
                    .Height = frmAlbum.PagePanel(Index).Height
                Else
                    '横
                    b.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    .Image = b
                    .Height = PageStripeWidth
                    If LayoutType = LayoutPage.SinglePage Then
                        .Top = frmAlbum.PagePanel(Index).Top + frmAlbum.PagePanel(Index).Height
                    Else
                        .Top = frmAlbum.PagePanel(Index).Top - .Height
                    End If
                    .Left = frmAlbum.PagePanel(Index).Left
                    .Width = frmAlbum.PagePanel(Index).Width
                End If
            End With
        Else
            With frmAlbum.PageStripe(Index)
                .SizeMode = PictureBoxSizeMode.StretchImage
                ' The right panel shows the page after m_PageNumL, so its orientation is read from
                ' m_PageNumL + 1.
                If GetFlagTY(m_PageNumL + 1) = 0 Then
                    '縦
                    .Image = b
                    .Width = PageStripeWidth
                    .Left = frmAlbum.PagePanel(Index).Left + frmAlbum.PagePanel(Index).Width
                    .Top = frmAlbum.PagePanel(Index).Top
                    .Height = frmAlbum.PagePanel(Index).Height
                Else
                    '横
                    b.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    .Image = b
                    .Height = PageStripeWidth
                    .Left = frmAlbum.PagePanel(Index).Left
                    .Top = frmAlbum.PagePanel(Index).Top + frmAlbum.PagePanel(Index).Height
                    .Width = frmAlbum.PagePanel(Index).Width
                End If
            End With
        End If
    End Sub

    'フォントサイズの端数内外処理
    Public Function GetFontSize(ByVal emFontSize As Single, ByVal tmpPageScale As Single) As Single
        ' フォントサイズの端数内外処理
        Dim sf As Single
        Dim ss As Single
        Dim Kosu As Single

        ' Scales the point size by the page zoom and snaps the fraction to .0, .5 or the next
        ' whole number at the 0.33 and 0.66 thresholds, then always subtracts 0.5. Example: 10 at
        ' scale 1.25 gives 12.5, stays 12.5 and returns 12; 10 at scale 0.7 gives 7 and returns
        ' 6.5.
        Kosu = emFontSize * tmpPageScale

        ' Int rounds down, so the fraction is always from 0 up to but not including 1 and one
        ' branch applies to every input.
        sf = Kosu - Int(Kosu)
        If sf >= 0.0# And sf < 0.33 Then
            Kosu = Int(Kosu)
        ElseIf sf >= 0.33 And sf < 0.66 Then
            Kosu = Int(Kosu) + 0.5
        ElseIf sf >= 0.66 And sf < 1.0# Then
            Kosu = Int(Kosu) + 1.0#
        End If

        Kosu = Kosu - 0.5

        GetFontSize = Kosu

    End Function

    ''' <summary>
    ''' Chooses a comment font size for box Index. The stored size is scaled by the ratio of the
    ''' box's actual width to the computed comment area and snapped to half points. If a line of
    ''' m_CommentStrMaxLength characters still overflows at that size, it steps down by 0.5 until
    ''' the line fits; the result is never below 2.
    ''' </summary>
    Public Function GetAlbumCommentFontSize(ByVal Index As Integer, _
                                            ByVal emFontSize As Single) As Single

        Dim emFontSize1 As Single
        Dim emFontSizeMax As Single
        Dim emFontSizeMin As Single
        Dim FrmWidth As Single
        Dim emTextWidth As Single    ' テキストの幅
        Dim emTextWidth1 As Single
        Dim Kosu As Single
        Dim GomaSurMIN As Single
        Dim GomaSurMAX As Single

        Dim smin As Single
        Dim s1 As Single
        Dim sf As Single
        Dim HMargin As Single
        Dim tmpPageNum As Integer
        Dim m_TekiyoInchSize As SizeF
        Dim m_emInchSizeWidth As Single

        ' Box indices below the left page's GetKosu count belong to the left page and the rest to
        ' the right page.
        If Index < cPageAttribute.GetKosu(cPublicVar.m_PageNumL) Then
            tmpPageNum = cPublicVar.m_PageNumL
        Else
            tmpPageNum = cPublicVar.m_PageNumL + 1
        End If

        ' Called with the default CP = True, so FrmWidth is in pixels, the same unit as the box
        ' width it is compared with.
        GetAlbumCommentSize(tmpPageNum, m_TekiyoInchSize, cPublicVar.m_FlagPaperSize)
        FrmWidth = m_TekiyoInchSize.Width

        emTextWidth = frmAlbum.ExComment(Index).Width

        Dim wt As Single
        ' Example: a 300 pixel box against a 400 pixel area gives wt 0.75, so 12 points becomes 9.
        wt = emTextWidth / FrmWidth

        emFontSize1 = emFontSize * wt
        GomaSurMIN = emFontSize * cPublicVar.CPointToPixelY * wt / 2

        Kosu = emFontSize1 - Int(emFontSize1)

        If Kosu >= 0.0# And Kosu < 0.33 Then
            emFontSize1 = Int(emFontSize1)
        ElseIf Kosu >= 0.33 And Kosu < 0.66 Then
            emFontSize1 = Int(emFontSize1) + 0.5
        ElseIf Kosu >= 0.66 And Kosu < 1.0# Then
            emFontSize1 = Int(emFontSize1) + 1.0#
        End If

        smin = emFontSize1
        'テキスト幅とフォントサイズの関係を測る

        emTextWidth1 = emTextWidth - GetTextWidthEx(tmpPageNum, emFontSize1)

        ' emTextWidth1 holds the spare width at the starting size; from here each pass measures
        ' the next size 0.5 smaller.
        emFontSize1 = emFontSize1 - 0.5

        ' GetTextWidthEx measures m_CommentStrMaxLength characters, so that shared count must
        ' already be set for tmpPageNum, as GetCommentLineStrMaxLength does.
        Do
            s1 = emTextWidth - GetTextWidthEx(tmpPageNum, emFontSize1)
            ' The previous size overflowed and this one fits, so this one is kept. Example: -20
            ' pixels spare at 9, 0 at 8.5, result 8.5.
            If emTextWidth1 <= 0 And s1 >= 0 Then
                Exit Do
            End If
            ' The previous size already fitted and shrinking only adds space, so the previous size
            ' is restored; a fitting starting size is therefore kept on the first pass.
            If emTextWidth1 >= 0 And s1 >= emTextWidth1 Then
                emFontSize1 = smin
                Exit Do
            End If

            smin = emFontSize1
            emTextWidth1 = s1
            emFontSize1 = emFontSize1 - 0.5
            ' Stops the descent at 1 when nothing fits; the clamp below then lifts the result to
            ' 2.
            If emFontSize1 <= 1 Then
                emFontSize1 = 1
                Exit Do
            End If
        Loop

        If emFontSize1 < 2 Then
            emFontSize1 = 2
        End If

        GetAlbumCommentFontSize = emFontSize1

    End Function

    ''' <summary>
    ''' Returns the pixel width of a line of m_CommentStrMaxLength letter "A"s in the page's comment
    ''' font and weight at tmpFontSize points. It borrows frmAlbum's device context, selects a
    ''' temporary GDI font, measures, restores the old font, deletes the temporary one and releases
    ''' the DC.
    ''' </summary>
    Public Function GetTextWidthEx(ByVal tmpPageNum As Integer, _
                                     ByVal tmpFontSize As Single) As Single
        ' emFontSizeに基づくＴｅｘｔBoxの1文字を圧縮する必要な横幅をとり、TextComment.SelectionFontに設定する。
        Dim TmpGraphics As Graphics = frmAlbum.CreateGraphics
        Dim hDC As Integer
        Dim hFont As Integer
        Dim hFontOld As Integer
        Dim FLG As Integer
        Dim Rect As cAPIFunctions.RECTEx
        Dim m_FontName As String
        Dim m_Bold As Boolean

        hDC = TmpGraphics.GetHdc

        ' The font name is the page's stored comment font, passed through GetFontNameArray.
        m_FontName = GetFontNameArray(cPageAttribute.GetCommentFontName(tmpPageNum))
        'Formatは Pixels

        tmpFontSize = tmpFontSize * cPublicVar.CPointToPixelY
        m_Bold = cPageAttribute.GetCommentFontBold(tmpPageNum)
        FLG = -1

        ' The point size has been converted to pixels with CPointToPixelY; a positive height asks
        ' GDI for that cell height.
        hFont = cAPIFunctions.CreateFont(tmpFontSize, 0, 0, 0, m_Bold, 0, 0, 0, 1, 0, 0, 0, 0, m_FontName)

        hFontOld = cAPIFunctions.SelectObject(hDC, hFont)

        ' Length -1 makes DrawTextEx take the string up to its terminator; with the &H400 format
        ' only Rect is filled, starting from an empty rectangle.
        cAPIFunctions.DrawTextExLong(hDC, New String("A"c, cPublicVar.m_CommentStrMaxLength), FLG, Rect, WM_USER, 0)

        ' The previous font goes back into the DC before DeleteObject, because a font still
        ' selected into a DC cannot be deleted.
        cAPIFunctions.SelectObject(hDC, hFontOld)
        cAPIFunctions.DeleteObject(hFont)

        GetTextWidthEx = Rect.intRight - Rect.intLeft
        TmpGraphics.ReleaseHdc(hDC)
        TmpGraphics.Dispose()

    End Function
    ''' <summary>
    ''' Refreshes m_CommentStrMaxLength for the page, then multiplies it by the per-character width
    ''' at the box's selection font size and adds 10 pixels; 20 characters at 7.5 pixels gives 160.
    ''' The box must have a SelectionFont for this to work.
    ''' </summary>
    Public Function GetTextCommentWidth(ByVal tmpPageNum As Integer, _
                                       ByVal TextComment As RichTextBoxEx) As Single
        GetCommentInfoCommentLineStrMaxLength(tmpPageNum)

        GetTextCommentWidth = cPublicVar.m_CommentStrMaxLength * GetTextWidth(tmpPageNum, _
                                                              TextComment.SelectionFont.SizeInPoints) + 10
    End Function


    ''' <summary>
    ''' Forwards to GetCommentLineStrMaxLength, so callers of either name get the same shared value
    ''' updated.
    ''' </summary>
    Public Sub GetCommentInfoCommentLineStrMaxLength(ByVal tmpPageNum As Integer)
        GetCommentLineStrMaxLength(tmpPageNum)

    End Sub

    ''' <summary>
    ''' Stores in cPublicVar.m_CommentStrMaxLength how many comment characters fit on one line of
    ''' the page's comment area, always an even number.
    ''' </summary>
    Public Sub GetCommentLineStrMaxLength(ByVal tmpPageNum As Integer)
        '１行に入る文字数を求める
        Dim m_TekiyoInchSize As SizeF

        GetAlbumCommentSize(tmpPageNum, m_TekiyoInchSize, cPublicVar.m_FlagPaperSize)

        Dim FrmWidth As Single

        FrmWidth = m_TekiyoInchSize.Width
        ' A zero area width is replaced by 50, and 4 pixels are then taken off for the box border.
        If FrmWidth = 0 Then
            FrmWidth = 50
        End If
        FrmWidth -= 4

        Dim m_emTxtWidth As Single
        Dim m_TxtCommentWidth As Integer

        'テキスト幅とフォントサイズの関係を測る

        m_TxtCommentWidth = GetTextWidth(tmpPageNum, cPageAttribute.GetCommentFontSize(tmpPageNum))
        ' The per-character width was stored in an Integer and so rounded before this division.
        ' Example: area 204 becomes 200, a width of 7.6 rounds to 8, 200 / 8 = 25.
        m_emTxtWidth = CSng((FrmWidth) / m_TxtCommentWidth)
        cPublicVar.m_CommentStrMaxLength = m_emTxtWidth
        ' An odd count is lowered by one, so the 25 above becomes 24.
        If cPublicVar.m_CommentStrMaxLength Mod 2 = 1 Then
            cPublicVar.m_CommentStrMaxLength -= 1
        End If

    End Sub

    ''' <summary>
    ''' Same GDI measurement as GetTextWidthEx, but on a fixed run of TWTOPO "A"s; dividing by
    ''' TWTOPO gives one character's average width with fractional precision instead of one glyph's
    ''' whole-pixel width.
    ''' </summary>
    Public Function GetTextWidth(ByVal tmpPageNum As Integer, _
                                 ByVal tmpFontSize As Single) As Single

        ' emFontSizeに基づくＴｅｘｔBoxの1文字を圧縮する必要な横幅をとり、TextComment.SelectionFontに設定する。
        Dim TmpGraphics As Graphics = frmAlbum.CreateGraphics
        Dim hDC As Integer
        Dim hFont As Integer
        Dim hFontOld As Integer
        Dim FLG As Integer
        Dim Rect As cAPIFunctions.RECTEx
        Dim m_FontName As String
        Dim m_Bold As Boolean

        hDC = TmpGraphics.GetHdc

        m_FontName = GetFontNameArray(cPageAttribute.GetCommentFontName(tmpPageNum))
        'Formatは Pixels 
        tmpFontSize = tmpFontSize * cPublicVar.CPointToPixelY
        m_Bold = cPageAttribute.GetCommentFontBold(tmpPageNum)
        FLG = -1

        hFont = cAPIFunctions.CreateFont(tmpFontSize, 0, 0, 0, m_Bold, 0, 0, 0, 1, 0, 0, 0, 0, m_FontName)

        hFontOld = cAPIFunctions.SelectObject(hDC, hFont)

        cAPIFunctions.DrawTextExLong(hDC, New String("A"c, TWTOPO), FLG, Rect, WM_USER, 0)

        cAPIFunctions.SelectObject(hDC, hFontOld)
        cAPIFunctions.DeleteObject(hFont)

        GetTextWidth = (Rect.intRight - Rect.intLeft) / TWTOPO

        TmpGraphics.ReleaseHdc(hDC)
        TmpGraphics.Dispose()

    End Function

    ''' <summary>
    ''' Computes the comment area of page tmpPageNum from its stored layout: rows (TateNum), columns
    ''' (YokoNum), gaps (PPV, PPH), paper margins, header, footer and photo aspect ratio. Each photo
    ''' cell is sized twice, limited by height and limited by width, and the smaller one wins. TypeA
    ''' and TypeB put the comment in a column beside the photo; TypeC and TypeD put it below the
    ''' photo at the photo's width. With CP True the result is scaled by CMillToPixelX/Y, otherwise
    ''' it stays in page units.
    ''' </summary>
    Public Sub GetAlbumCommentSize(ByVal tmpPageNum As Integer, _
                                   ByRef sCommentSize As SizeF, _
                                   ByVal tmpFlagPaperSize As Integer, Optional ByVal CP As Boolean = True)
        'ＣａｌｃｕｌａｔｓｉｚｅＳｑｕｒｅ（）関数により ﾍﾟｰ ｼﾞのあて い るインチｻｲｽﾞを取得する

        Dim iPage As Integer


        Dim WPP As Single
        Dim HPP As Single

        Dim PageHeight As Single
        Dim PageWidth As Single

        Dim TextHM1 As Integer
        Dim TextHM2 As Integer

        Dim FlagHeader As Boolean   'ﾍﾀﾞｰを使用する場合 、Ｆａｌｓｅにする。
        Dim FlagTitle As Boolean    'タイプを使用する場合 、Ｆａｌｓｅにする。
        Dim FlagAlbumComment As Boolean   ' 使用する場合 、Ｆａｌｓｅにする。
        Dim FlagFooter As Boolean   'フッタを使用する場合 、Ｆａｌｓｅにする。

        Dim TateNum As Integer
        Dim YokoNum As Integer
        Dim IGyou As Integer
        Dim HPositionV As Integer
        Dim FPositionV As Integer

        Dim HeadH As Single
        Dim FootH As Single
        Dim TitleH As Single
        Dim CommentH As Single
        Dim TitleGH As Single
        Dim CommentGH As Single

        Dim PPH As Single
        Dim PPV As Single

        Dim SelectedPaper As Integer
        Dim LMargin As Single
        Dim RMargin As Single
        Dim UMargin As Single
        Dim DMargin As Single
        Dim PCV As Single
        Dim nRatio As Single
        Dim tmpPageAngle As Integer

        Dim tCarray As Single
        Dim yCarray As Single
        Dim tCarrayF As Single
        Dim yCarrayF As Single
        Dim TekiyoCW As Single 'の幅
        Dim TekiyoCH As Single 'の高さ
        Dim TekiyoCWF As Single 'の幅
        Dim TekiyoCHF As Single 'の高さ

        Dim FlagTY As Integer '縦=0 横=1

        Dim PCH As Single
        Dim PCW As Single
        Dim CommentMinW As Single
        Dim CommentMaxW As Single

        ' FlagAlbumComment is set True here rather than read from the page, so every comment
        ' height and width below is computed from the page's values.
        FlagHeader = GetFlagHeader(tmpPageNum)
        FlagTitle = GetFlagTitle(tmpPageNum)
        FlagAlbumComment = True
        FlagFooter = GetFlagFooter(tmpPageNum)

        TateNum = GetTateNum(tmpPageNum)
        YokoNum = GetYokoNum(tmpPageNum)
        HPositionV = GetHPV(tmpPageNum)
        FPositionV = GetFPV(tmpPageNum)
        FlagTY = GetFlagTY(tmpPageNum)

        ' Page width and height are returned for the paper size turned to the page's orientation.
        GetAlbumPaperSizeEx(tmpFlagPaperSize, FlagTY, PageWidth, PageHeight, True)

        IGyou = 1
        If FlagTitle Then
            TitleH = GetTitleH(tmpPageNum)
        Else
            TitleH = 0
        End If

        If FlagAlbumComment Then
            CommentH = GetCommentH(tmpPageNum)
        Else
            CommentH = 0
        End If

        If FlagHeader Then
            HeadH = GetHeadH(tmpPageNum) + HPositionV
        Else
            HeadH = 0
        End If

        ' With no footer, one unit (TextHM2 = 1) is still reserved at the bottom of the page.
        If FlagFooter Then
            FootH = GetFootH(tmpPageNum) + FPositionV
            TextHM2 = 0
        Else
            FootH = 0
            TextHM2 = 1
        End If

        PPH = GetPPH(tmpPageNum)
        PPV = GetPPV(tmpPageNum)
        SelectedPaper = GetFlagSelectedPaper(tmpPageNum)

        LMargin = cPublicVar.Lmargin(SelectedPaper)
        RMargin = cPublicVar.Rmargin(SelectedPaper)
        UMargin = cPublicVar.Umargin(SelectedPaper)
        DMargin = cPublicVar.Dmargin(SelectedPaper)

        ' The page's own layout style selects the formulas, independently of
        ' cPublicVar.LayoutStyle.
        Select Case GetLayoutStyle(tmpPageNum)
            Case LayoutStyle.TypeA
                If FlagTitle Then
                    TitleH = TitleH + IGyou
                End If
                CommentMaxW = GetCommentMaxW(tmpPageNum)

                If FlagTitle = False And FlagAlbumComment = False Then
                    PCH = 0
                    CommentMinW = 0
                Else
                    PCH = GetPCH(tmpPageNum)
                    CommentMinW = GetCommentMinW(tmpPageNum)
                End If

                'プレヘッダー、プレフッター、プレコメントを除いた高さと幅
                TekiyoCH = (PageHeight - (TateNum - 1) * PPV - UMargin - DMargin - HeadH - FootH - TextHM2) / TateNum
                ' nRatio is width over height: the height-limited cell is TekiyoCH wide times
                ' nRatio, and the width-limited cell is TekiyoCW high divided by nRatio.
                TekiyoCWF = TekiyoCH * GetnRatio(tmpPageNum)

                PCW = CommentMinW
                TekiyoCW = (PageWidth - LMargin - RMargin - YokoNum * (PCW + PCH) - (YokoNum - 1) * PPH) / YokoNum
                TekiyoCHF = TekiyoCW / GetnRatio(tmpPageNum)


                ' The narrower candidate fits both ways. Example: a 297 by 210 page with 10
                ' margins, two rows, gap 5, no header or footer gives TekiyoCH 135.5; nRatio 1.5
                ' makes it 203.25 wide, but one column with a 40 wide comment and gap 5 allows
                ' only 145, so the cell is 145 by about 96.7.
                If TekiyoCWF <= TekiyoCW Then
                    tCarray = TekiyoCWF
                    yCarray = TekiyoCH
                Else
                    tCarray = TekiyoCW
                    yCarray = TekiyoCHF
                End If
                If CommentMinW = 0 Then
                    PCW = 0
                Else
                    ' Once the photo width is fixed, the comment column takes all the width left
                    ' in each column; in the example above, 210 - 20 - (145 + 5) = 40.
                    PCW = (PageWidth - LMargin - RMargin - YokoNum * (tCarray + PCH) - (YokoNum - 1) * PPH) / YokoNum
                End If

                If TateNum > 1 Then
                    Dim TekiyoGV As Single
                    TekiyoGV = (PageHeight - TateNum * yCarray - HeadH - FootH - TextHM2 - UMargin - DMargin) / (TateNum - 1)    'ﾍﾞ ｰｽｱｯﾌﾟ分を引く
                End If

                If YokoNum > 1 Then
                    Dim TekiyoGH As Single
                    TekiyoGH = (PageWidth - LMargin - RMargin - YokoNum * (tCarray + PCH + PCW)) / (YokoNum - 1)
                End If

                ' Only in a single-column layout is the comment column capped at CommentMaxW; with
                ' several columns it keeps the leftover width.
                If YokoNum = 1 Then
                    If FlagTitle Or FlagAlbumComment Then
                        If PCW > CommentMaxW Then
                            PCW = CommentMaxW
                        End If
                    End If
                End If
                ' In TypeA the title sits above the comment in the same column, so the title
                ' height is taken out of the cell height.
                If CP Then
                    sCommentSize.Width = PCW * cPublicVar.CMillToPixelX
                    sCommentSize.Height = (yCarray - TitleH) * cPublicVar.CMillToPixelY
                Else
                    sCommentSize.Width = PCW
                    sCommentSize.Height = (yCarray - TitleH)
                End If

            Case LayoutStyle.TypeB
                CommentMaxW = GetCommentMaxW(tmpPageNum)

                If FlagTitle Then
                    TitleH = TitleH + IGyou
                End If

                CommentMaxW = GetCommentMaxW(tmpPageNum)

                If FlagAlbumComment Then
                    CommentH = GetCommentH(tmpPageNum)
                Else
                    CommentH = 0
                End If

                If FlagAlbumComment = False Then
                    PCH = 0
                    CommentMinW = 0
                Else
                    PCH = GetPCH(tmpPageNum)
                    CommentMinW = GetCommentMinW(tmpPageNum)
                End If

                'プレヘッダー、プレフッター、プレコメントを除いた高さと幅
                TekiyoCH = (PageHeight - (TateNum - 1) * PPV - TateNum * TitleH - UMargin - DMargin - HeadH - FootH - TextHM2) / TateNum
                ' In TypeB the title height of every row is taken out before the cell is sized, so
                ' the comment later gets the full cell height yCarray.
                TekiyoCWF = TekiyoCH * GetnRatio(tmpPageNum)

                PCW = CommentMinW
                TekiyoCW = (PageWidth - LMargin - RMargin - YokoNum * (PCW + PCH) - (YokoNum - 1) * PPH) / YokoNum
                TekiyoCHF = TekiyoCW / GetnRatio(tmpPageNum)


                If TekiyoCWF <= TekiyoCW Then
                    tCarray = TekiyoCWF
                    yCarray = TekiyoCH
                Else
                    tCarray = TekiyoCW
                    yCarray = TekiyoCHF
                End If
                If CommentMinW = 0 Then
                    PCW = 0
                Else
                    PCW = (PageWidth - LMargin - RMargin - YokoNum * (tCarray + PCH) - (YokoNum - 1) * PPH) / YokoNum
                End If

                If YokoNum = 1 Then
                    If FlagAlbumComment Then
                        If PCW > CommentMaxW Then
                            PCW = CommentMaxW
                        End If
                    End If
                End If
                If CP Then
                    sCommentSize.Width = PCW * cPublicVar.CMillToPixelX
                    sCommentSize.Height = ((yCarray) * cPublicVar.CMillToPixelY)
                Else
                    sCommentSize.Width = PCW
                    sCommentSize.Height = (yCarray)
                End If

            ' TypeC stacks title, comment and the PCV gap under each photo, so every row deducts
            ' TitleH + CommentH + PCV from the height.
            Case LayoutStyle.TypeC


                If FlagTitle Then
                    TitleH = TitleH + IGyou
                End If

                If FlagAlbumComment = False Then
                    PCV = 0
                Else
                    PCV = GetPCV(tmpPageNum)
                End If

                ' Width has no comment column here: each column is the page width less margins and
                ' gaps, shared equally.
                TekiyoCH = (PageHeight - (TateNum - 1) * PPV - TateNum * (TitleH + CommentH + PCV) - UMargin - DMargin - HeadH - FootH - TextHM2) / TateNum
                TekiyoCWF = TekiyoCH * GetnRatio(tmpPageNum)

                TekiyoCW = (PageWidth - LMargin - RMargin - (YokoNum - 1) * PPH) / YokoNum
                TekiyoCHF = TekiyoCW / GetnRatio(tmpPageNum)


                If TekiyoCWF <= TekiyoCW Then
                    tCarray = TekiyoCWF
                    yCarray = TekiyoCH
                Else
                    tCarray = TekiyoCW
                    yCarray = TekiyoCHF
                End If
                ' The comment below the photo is as wide as the photo and as tall as the stored
                ' comment height.
                If CP Then
                    sCommentSize.Width = tCarray * cPublicVar.CMillToPixelX
                    sCommentSize.Height = CommentH * cPublicVar.CMillToPixelY
                Else
                    sCommentSize.Width = tCarray
                    sCommentSize.Height = CommentH
                End If

            Case LayoutStyle.TypeD

                If FlagTitle Then
                    TitleH = TitleH + IGyou
                End If
                ' In TypeD the extra title line is taken back when there is no comment, and the
                ' PCV gap is reserved whenever either a title or a comment is shown.
                If FlagAlbumComment = False And FlagTitle Then
                    TitleH = TitleH - IGyou
                    IGyou = 0
                End If
                If FlagTitle = False And FlagAlbumComment = False Then
                    PCV = 0
                Else
                    PCV = GetPCV(tmpPageNum)
                End If

                TekiyoCH = (PageHeight - (TateNum - 1) * PPV - TateNum * (TitleH + CommentH + PCV) - UMargin - DMargin - HeadH - FootH - TextHM2) / TateNum
                TekiyoCWF = TekiyoCH * GetnRatio(tmpPageNum)

                TekiyoCW = (PageWidth - LMargin - RMargin - (YokoNum - 1) * PPH) / YokoNum
                TekiyoCHF = TekiyoCW / GetnRatio(tmpPageNum)


                If TekiyoCWF <= TekiyoCW Then
                    tCarray = TekiyoCWF
                    yCarray = TekiyoCH
                Else
                    tCarray = TekiyoCW
                    yCarray = TekiyoCHF
                End If
                If CP Then
                    sCommentSize.Width = tCarray * cPublicVar.CMillToPixelX
                    sCommentSize.Height = CommentH * cPublicVar.CMillToPixelY
                Else
                    sCommentSize.Width = tCarray
                    sCommentSize.Height = CommentH
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Repeats GetAlbumCommentSize's per-style cell derivation for the title and always returns
    ''' pixels. TypeA returns the comment column width, since the title sits over that column;
    ''' TypeB, TypeC and TypeD return the photo cell width.
    ''' </summary>
    Public Function GetAlbumTitleWidth(ByVal tmpPageNum As Integer, _
                                       ByVal tmpFlagPaperSize As Integer) As Single
        'ＣａｌｃｕｌａｔｓｉｚｅＳｑｕｒｅ（）関数により ﾍﾟｰ ｼﾞのあて い るインチｻｲｽﾞを取得する

        Dim iPage As Integer

        Dim WPP As Single
        Dim HPP As Single

        Dim PageHeight As Single
        Dim PageWidth As Single

        Dim TextHM1 As Integer
        Dim TextHM2 As Integer

        Dim FlagHeader As Boolean   'ﾍﾀﾞｰを使用する場合 、Ｆａｌｓｅにする。
        Dim FlagTitle As Boolean    'タイプを使用する場合 、Ｆａｌｓｅにする。
        Dim FlagAlbumComment As Boolean   ' 使用する場合 、Ｆａｌｓｅにする。
        Dim FlagFooter As Boolean   'フッタを使用する場合 、Ｆａｌｓｅにする。

        Dim TateNum As Integer
        Dim YokoNum As Integer
        Dim IGyou As Integer
        Dim HPositionV As Integer
        Dim FPositionV As Integer

        Dim HeadH As Single
        Dim FootH As Single
        Dim TitleH As Single
        Dim CommentH As Single
        Dim TitleGH As Single
        Dim CommentGH As Single

        Dim PPH As Single
        Dim PPV As Single

        Dim SelectedPaper As Integer
        Dim LMargin As Single
        Dim RMargin As Single
        Dim UMargin As Single
        Dim DMargin As Single
        Dim PCV As Single
        Dim nRatio As Single
        Dim tmpPageAngle As Integer

        Dim tCarray As Single
        Dim yCarray As Single
        Dim tCarrayF As Single
        Dim yCarrayF As Single
        Dim TekiyoCW As Single 'の幅
        Dim TekiyoCH As Single 'の高さ
        Dim TekiyoCWF As Single 'の幅
        Dim TekiyoCHF As Single 'の高さ

        Dim FlagTY As Integer '縦=0 横=1

        Dim PCH As Single
        Dim PCW As Single
        Dim CommentMinW As Single
        Dim CommentMaxW As Single

        FlagHeader = GetFlagHeader(tmpPageNum)
        FlagTitle = GetFlagTitle(tmpPageNum)
        FlagAlbumComment = True
        FlagFooter = GetFlagFooter(tmpPageNum)

        TateNum = GetTateNum(tmpPageNum)
        YokoNum = GetYokoNum(tmpPageNum)
        HPositionV = GetHPV(tmpPageNum)
        FPositionV = GetFPV(tmpPageNum)
        FlagTY = GetFlagTY(tmpPageNum)
        GetAlbumPaperSizeEx(tmpFlagPaperSize, FlagTY, PageWidth, PageHeight, True)

        IGyou = 1
        If FlagTitle Then
            TitleH = GetTitleH(tmpPageNum)
        Else
            TitleH = 0
        End If

        If FlagAlbumComment Then
            CommentH = GetCommentH(tmpPageNum)
        Else
            CommentH = 0
        End If

        If FlagHeader Then
            HeadH = GetHeadH(tmpPageNum) + HPositionV
        Else
            HeadH = 0
        End If

        If FlagFooter Then
            FootH = GetFootH(tmpPageNum) + FPositionV
            TextHM2 = 0
        Else
            FootH = 0
            TextHM2 = 1
        End If

        PPH = GetPPH(tmpPageNum)
        PPV = GetPPV(tmpPageNum)
        SelectedPaper = GetFlagSelectedPaper(tmpPageNum)

        LMargin = cPublicVar.Lmargin(SelectedPaper)
        RMargin = cPublicVar.Rmargin(SelectedPaper)
        UMargin = cPublicVar.Umargin(SelectedPaper)
        DMargin = cPublicVar.Dmargin(SelectedPaper)

        ' Values 1 to 4 must match the LayoutStyle members TypeA to TypeD, because
        ' GetAlbumCommentSize selects the same formulas by name.
        Select Case GetLayoutStyle(tmpPageNum)
            Case 1 'LayoutStyle_TypeA
                If FlagTitle Then
                    TitleH = TitleH + IGyou
                End If
                CommentMaxW = GetCommentMaxW(tmpPageNum)

                If FlagTitle = False And FlagAlbumComment = False Then
                    PCH = 0
                    CommentMinW = 0
                Else
                    PCH = GetPCH(tmpPageNum)
                    CommentMinW = GetCommentMinW(tmpPageNum)
                End If

                'プレヘッダー、プレフッター、プレコメントを除いた高さと幅
                TekiyoCH = (PageHeight - (TateNum - 1) * PPV - UMargin - DMargin - HeadH - FootH - TextHM2) / TateNum
                TekiyoCWF = TekiyoCH * GetnRatio(tmpPageNum)

                PCW = CommentMinW
                TekiyoCW = (PageWidth - LMargin - RMargin - YokoNum * (PCW + PCH) - (YokoNum - 1) * PPH) / YokoNum
                TekiyoCHF = TekiyoCW / GetnRatio(tmpPageNum)


                If TekiyoCWF <= TekiyoCW Then
                    tCarray = TekiyoCWF
                    yCarray = TekiyoCH
                Else
                    tCarray = TekiyoCW
                    yCarray = TekiyoCHF
                End If
                If CommentMinW = 0 Then
                    PCW = 0
                Else
                    PCW = (PageWidth - LMargin - RMargin - YokoNum * (tCarray + PCH) - (YokoNum - 1) * PPH) / YokoNum
                End If

                If TateNum > 1 Then
                    Dim tekiyoGV As Single
                    tekiyoGV = (PageHeight - TateNum * yCarray - HeadH - FootH - TextHM2 - UMargin - DMargin) / (TateNum - 1)
                End If

                If YokoNum > 1 Then
                    Dim tekiyoGH As Single
                    tekiyoGH = (PageWidth - LMargin - RMargin - YokoNum * (tCarray + PCH + PCW)) / (YokoNum - 1)
                End If

                If YokoNum = 1 Then
                    If FlagTitle Or FlagAlbumComment Then
                        If PCW > CommentMaxW Then
                            PCW = CommentMaxW
                        End If
                    End If
                End If
                ' In a single column the title is capped at CommentMaxW just like the comment
                ' column.
                GetAlbumTitleWidth = (PCW) * cPublicVar.CMillToPixelX


            Case 2 'LayoutStyle_TypeB
                If FlagTitle Then
                    TitleH = TitleH + IGyou
                End If

                If FlagAlbumComment = False Then
                    PCH = 0
                    CommentMinW = 0
                Else
                    PCH = GetPCH(tmpPageNum)
                    CommentMinW = GetCommentMinW(tmpPageNum)
                End If

                ' The comment column is reserved as in GetAlbumCommentSize, so the title spans
                ' the photo column.
                TekiyoCH = (PageHeight - (TateNum - 1) * PPV - TateNum * TitleH - UMargin - DMargin - HeadH - FootH - TextHM2) / TateNum
                TekiyoCWF = TekiyoCH * GetnRatio(tmpPageNum)

                PCW = CommentMinW
                TekiyoCW = (PageWidth - LMargin - RMargin - YokoNum * (PCW + PCH) - (YokoNum - 1) * PPH) / YokoNum
                TekiyoCHF = TekiyoCW / GetnRatio(tmpPageNum)


                If TekiyoCWF <= TekiyoCW Then
                    tCarray = TekiyoCWF
                    yCarray = TekiyoCH
                Else
                    tCarray = TekiyoCW
                    yCarray = TekiyoCHF
                End If

                ' TypeB's title spans the photo, so its width is the photo cell width tCarray.
                GetAlbumTitleWidth = (tCarray) * cPublicVar.CMillToPixelX

            Case 3 'LayoutStyle_TypeC

                If FlagTitle Then
                    TitleH = TitleH + IGyou
                End If

                If FlagAlbumComment = False Then
                    PCV = 0
                Else
                    PCV = GetPCV(tmpPageNum)
                End If

                TekiyoCH = (PageHeight - (TateNum - 1) * PPV - TateNum * (TitleH + CommentH + PCV) - UMargin - DMargin - HeadH - FootH - TextHM2) / TateNum
                TekiyoCWF = TekiyoCH * GetnRatio(tmpPageNum)

                TekiyoCW = (PageWidth - LMargin - RMargin - (YokoNum - 1) * PPH) / YokoNum
                TekiyoCHF = TekiyoCW / GetnRatio(tmpPageNum)


                If TekiyoCWF <= TekiyoCW Then
                    tCarray = TekiyoCWF
                    yCarray = TekiyoCH
                Else
                    tCarray = TekiyoCW
                    yCarray = TekiyoCHF
                End If

                GetAlbumTitleWidth = (tCarray) * cPublicVar.CMillToPixelX

            Case 4 'LayoutStyle_TypeD
                If FlagTitle Then
                    TitleH = TitleH + IGyou
                End If
                If FlagAlbumComment = False And FlagTitle Then
                    TitleH = TitleH - IGyou
                    IGyou = 0
                End If
                If FlagTitle = False And FlagAlbumComment = False Then
                    PCV = 0
                Else
                    PCV = GetPCV(tmpPageNum)
                End If

                TekiyoCH = (PageHeight - (TateNum - 1) * PPV - TateNum * (TitleH + CommentH + PCV) - UMargin - DMargin - HeadH - FootH - TextHM2) / TateNum
                TekiyoCWF = TekiyoCH * GetnRatio(tmpPageNum)

                TekiyoCW = (PageWidth - LMargin - RMargin - (YokoNum - 1) * PPH) / YokoNum
                TekiyoCHF = TekiyoCW / GetnRatio(tmpPageNum)


                If TekiyoCWF <= TekiyoCW Then
                    tCarray = TekiyoCWF
                    yCarray = TekiyoCH
                Else
                    tCarray = TekiyoCW
                    yCarray = TekiyoCHF
                End If

                GetAlbumTitleWidth = (tCarray) * cPublicVar.CMillToPixelX
        End Select

    End Function

    Private Sub SetTextCharacterPitch(ByVal hwnd As Integer)

    End Sub


End Module
