Partial Module cPrintPreviewEx

    '-------------------------------------------------------------------------------
    '   機能：写真 PicNum の付箋の絵を ExCopyPicTag に作り、写真枠（PictW×PictH mm）の右上に置く
    '         位置と大きさ（PL, pT, pw, ph mm）を返す
    '   備考：大きさは画面（cPictureShow.SetPicTagPos）と同じく枠の短い辺の 2/3（小さい付箋はその 1/3）、
    '         10～60mm。付箋を表示しない写真と、付箋を印刷・保存しない（m_FlagPrintTag が False）ときは
    '         ExCopyPicTag は Nothing
    '-------------------------------------------------------------------------------
    Public Sub ExCopyPicTagDraw(ByRef PL As Single, ByRef pT As Single, ByRef pw As Single, ByRef ph As Single, _
                                ByVal PictW As Single, ByVal PictH As Single, ByVal PicNum As Integer, ByVal CP As cPrinterSetting.vbReportOutPut)
        Dim TagSize As Single
        Dim Graphic As Graphics
        Dim hL As Integer

        '前に作った付箋を解放
        If Not (ExCopyPicTag Is Nothing) Then
            ' A nonzero handle is passed to DeleteObject before the object goes to MRComObject, so
            ' the previous tag bitmap is freed before a new one is built.
            If ExCopyPicTag.Handle <> 0 Then DeleteObject(ExCopyPicTag.Handle)
            MRComObject(ExCopyPicTag)
        End If
        ' The reference is cleared even when nothing was released, so every early exit below
        ' leaves ExCopyPicTag as Nothing.
        ExCopyPicTag = Nothing

        ' These exits happen before PL, pT, pw and ph are set, so on these paths the ByRef outputs
        ' keep whatever the caller passed in. A PicNum above the upper bound of m_AlbumPicInfo
        ' also exits here.
        If Not m_FlagPrintTag OrElse GetUbound(m_AlbumPicInfo, 0) < PicNum Then Exit Sub
        If Not m_AlbumPicInfo(PicNum).tmpTagIndexInfo.tmpFlagTagShow Then Exit Sub

        ' The tag is two thirds of the frame's shorter side. For example, a 90×60 mm frame gives
        ' 40 mm, and a non-standard tag size gives 40/3 ≈ 13.3 mm. A 120×150 frame gives 80 mm,
        ' which is then clamped to 60.
        TagSize = Math.Min(PictW, PictH) * 2 / 3
        If m_AlbumPicInfo(PicNum).tmpTagIndexInfo.tmpTagSize <> EnumTagSize.MM_Standard Then TagSize = TagSize / 3
        If TagSize < 10 Then TagSize = 10
        If TagSize > 60 Then TagSize = 60
        ' The tag is right-aligned at the top of the frame, with positions relative to the frame.
        ' With PictW 90 and TagSize 40, the tag starts 50 mm from the frame's left edge.
        PL = PictW - TagSize
        pT = 0
        pw = TagSize
        ph = TagSize

        ' Width and height are converted from mm to pixels separately for each axis, and CInt
        ' rounds each result.
        Dim bmp As New Bitmap(CInt(TagSize * CMillToPixelX), CInt(TagSize * CMillToPixelY))
        Graphic = Graphics.FromImage(bmp)
        ' The background is filled with white first, because a new Bitmap starts out transparent.
        Graphic.Clear(Color.White)
        ' DrawTagImage draws through a device context. ReleaseHdc must come before Graphic is
        ' disposed or the bitmap is used.
        hL = Graphic.GetHdc()
        cPictureShow.DrawTagImage(hL, PicNum, New Rectangle(0, 0, bmp.Width, bmp.Height))
        Graphic.ReleaseHdc(hL)
        Graphic.Dispose()
        ' GetHbitmap makes a separate GDI bitmap from bmp, so disposing bmp afterwards does not
        ' affect the picture.
        ExCopyPicTag = CreateOLEPictureFromHandle(bmp.GetHbitmap, mClipBoard.EnumPicType.MM_Bitmap)
        bmp.Dispose()
    End Sub

    '-------------------------------------------------------------------------------
    '   機能：RTF のタイトル・コメント・ヘッダー・フッターをセルに描く
    '   備考：フォント名と大きさはページの設定（画面の SetRichTextSelFontAttri と同じ）、太字・下線・色は
    '         文字ごとの RTF の書式。行の間隔は罫線（DrawComment）と同じで、セルの幅で折り返し、
    '         横位置は段落の配置、縦位置はページの設定に従う
    '-------------------------------------------------------------------------------
    Public Sub DrawRTFText(ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal TCW As Single, ByVal TcH As Single, _
                           ByVal PageNum As Integer, ByVal IntWk As Integer, ByVal emType As cPublicVar.TextBoxType)
        Dim strRTF As String
        Dim FontIndex As Integer
        Dim FontSize As Single
        Dim AlignV As mObjectCommon.nAlignV

        ' The RTF comes from the array for emType at IntWk, and the font and vertical alignment
        ' come from the settings for PageNum. Any type not listed is treated as a footer.
        Select Case emType
            Case cPublicVar.TextBoxType.TitleType
                strRTF = cPublicVar.RTFTitleArray(IntWk) : FontIndex = GetTitleFontName(PageNum) : FontSize = GetTitleFontSize(PageNum) : AlignV = GetTitleAlignV(PageNum)
            Case cPublicVar.TextBoxType.CommentType
                strRTF = cPublicVar.RTFCommentArray(IntWk) : FontIndex = GetCommentFontName(PageNum) : FontSize = GetCommentFontSize(PageNum) : AlignV = GetCommentAlignV(PageNum)
            Case cPublicVar.TextBoxType.HeaderType
                strRTF = cPublicVar.RTFHeaderArray(IntWk) : FontIndex = GetHeaderFontName(PageNum) : FontSize = GetHeaderFontSize(PageNum) : AlignV = GetHeaderAlignV(PageNum)
            Case Else
                strRTF = cPublicVar.RTFFooterArray(IntWk) : FontIndex = GetFooterFontName(PageNum) : FontSize = GetFooterFontSize(PageNum) : AlignV = GetFooterAlignV(PageNum)
        End Select
        ' RTF that is empty or Nothing draws nothing.
        If String.IsNullOrEmpty(strRTF) Then Exit Sub

        Dim FontName As String = GetFontNameArray(FontIndex)
        ' Cell size is converted to twips. The width drives wrapping and horizontal alignment, and
        ' the height drives only vertical alignment.
        Dim CellW As Single = (Int(TCW / ColPoint) * ColFactor + (Adash * TCW + Bdash)) * CMillToTwipX
        Dim CellH As Single = TcH / RowPoint * RowFactor * CMillToTwipY
        ' The pitch is 107% of the font size. For example, a 10.5 pt font gives 11.235 pt per
        ' line, expressed in twips.
        Dim LinePitch As Single = FontSize * CPointToTwip * (107 / 100)
        ' A 3 pt margin is kept on the left and on the right, so the usable width is CellW −
        ' 2×Margin.
        Dim Margin As Single = 3 * CPointToTwip

        '行ごとに、書式の同じ文字の並びを集める（位置は twip）
        Dim Lines As New List(Of List(Of Object()))
        ' LineW and LineAlign run parallel to Lines: entry k holds line k's measured width and its
        ' paragraph alignment.
        Dim LineW As New List(Of Single)
        Dim LineAlign As New List(Of HorizontalAlignment)
        ' Each run is stored as {text, start X in twips, bold 0/1, underline 0/1, Win32 color},
        ' and the code below reads these by position.
        Dim Line As New List(Of Object())
        Dim X As Single = 0
        ' This Graphics is used only to measure characters, and each measured pixel width is
        ' converted to twips.
        Dim gr As Graphics = frmAlbum.CreateGraphics()
        Dim sf As StringFormat = CType(StringFormat.GenericTypographic.Clone, StringFormat)
        ' GenericTypographic drops padding, and MeasureTrailingSpaces gives a space real width, so
        ' spaces still advance X.
        sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
        ' Bold (0 or 1) indexes this array. Underline does not change the measured width.
        Dim Fonts() As Font = {New Font(FontName, FontSize, FontStyle.Regular), New Font(FontName, FontSize, FontStyle.Bold)}
        ' The RTF is loaded into the control so that each character's formatting can be read
        ' through its selection.
        Dim rtf As New RichTextBoxEx
        rtf.Rtf = strRTF
        Dim strText As String = rtf.Text
        Dim Align As HorizontalAlignment = HorizontalAlignment.Left

        ' The loop runs one past the end so the last line is flushed even without a trailing line
        ' feed. Empty text still yields one empty line.
        For i As Integer = 0 To strText.Length
            ' A line feed ends the line and is not drawn. An empty line still takes up one pitch.
            If i = strText.Length OrElse strText(i) = vbLf Then
                Lines.Add(Line) : LineW.Add(X) : LineAlign.Add(Align)
                Line = New List(Of Object()) : X = 0
                Continue For
            End If
            rtf.Select(i, 1)
            ' Align is read only when X is 0, before the wrap check. A wrapped continuation line
            ' therefore keeps its paragraph's alignment.
            If X = 0 Then Align = rtf.SelectionAlignment
            ' A character counts as neither bold nor underlined when SelectionFont is Nothing.
            Dim Bold As Integer = If(rtf.SelectionFont IsNot Nothing AndAlso rtf.SelectionFont.Bold, 1, 0)
            Dim ULine As Integer = If(rtf.SelectionFont IsNot Nothing AndAlso rtf.SelectionFont.Underline, 1, 0)
            Dim RGBColor As Integer = ColorTranslator.ToWin32(rtf.SelectionColor)
            ' Each character is measured alone, so kerning between characters is ignored.
            Dim W As Single = gr.MeasureString(strText(i), Fonts(Bold), PointF.Empty, sf).Width * CPixelToTwipX
            '幅を超える文字は次の行へ
            If X > 0 AndAlso X + W > CellW - Margin * 2 Then
                Lines.Add(Line) : LineW.Add(X) : LineAlign.Add(Align)
                Line = New List(Of Object()) : X = 0
            End If
            ' Consecutive characters with the same bold, underline and color merge into one run,
            ' which keeps the X of its first character.
            If Line.Count > 0 AndAlso Line(Line.Count - 1)(2) = Bold AndAlso Line(Line.Count - 1)(3) = ULine AndAlso Line(Line.Count - 1)(4) = RGBColor Then
                Line(Line.Count - 1)(0) = Line(Line.Count - 1)(0) & strText(i)
            Else
                Line.Add(New Object() {CStr(strText(i)), X, Bold, ULine, RGBColor})
            End If
            X += W
        Next
        rtf.Dispose()
        Fonts(0).Dispose() : Fonts(1).Dispose()
        gr.Dispose()

        ' Top and any other alignment start at 0. For example, 3 lines at pitch 200 in a 1000-twip
        ' cell give Y 200 when centred and 400 at the bottom.
        Dim Y As Single = 0
        Select Case AlignV
            Case mObjectCommon.nAlignV.mm_vCenter : Y = (CellH - Lines.Count * LinePitch) / 2
            Case mObjectCommon.nAlignV.mm_vDown : Y = CellH - Lines.Count * LinePitch
        End Select
        ' Text taller than the cell is pinned to the top rather than pushed above it.
        If Y < 0 Then Y = 0

        Dim xlsx As XlsxReport.IXlsCanvas = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow).Canvas
        For k As Integer = 0 To Lines.Count - 1
            Dim Offset As Single = Margin
            ' The spare width shifts the whole line. For example, a usable width of 2000 and a
            ' line of 1200 give +400 when centred and +800 for right alignment.
            If LineAlign(k) = HorizontalAlignment.Center Then Offset += (CellW - Margin * 2 - LineW(k)) / 2
            If LineAlign(k) = HorizontalAlignment.Right Then Offset += CellW - Margin * 2 - LineW(k)
            For Each Run As Object() In Lines(k)
                ' Run(1) is the run's X within its line, so every run keeps its measured place
                ' after the line shift.
                xlsx.TextOut(Offset + Run(1), Y + k * LinePitch, Run(0), FontName, FontSize, Run(2), Run(3), Run(4))
            Next
        Next
        xlsx = Nothing
    End Sub

    '全角文字（Shift_JIS で 2 バイト）かどうか
    Public Function IsZenkaku(ByVal strChar As String) As Boolean
        ' This is True only when every character takes two Shift_JIS bytes, for example 1 kanji
        ' gives 2 bytes for length 1. Any single-byte character makes it False.
        Return strChar <> String.Empty AndAlso System.Text.Encoding.GetEncoding("shift_jis").GetByteCount(strChar) = strChar.Length * 2
    End Function

    '表紙に社名ロゴを載せる項目があるかどうか
    Public Function CoverLogoShow() As Boolean
        ' The ten cover slots 0 to 9 are scanned. A slot counts only if it is shown and holds the
        ' logo item.
        For j As Integer = 0 To 9
            If FlagCoverShowCheck(j) AndAlso CoverItemIndex(j) = m_CoverItemLogoIndex Then Return True
        Next
        Return False
    End Function

    '表紙を飾り枠でくくるかどうか（cPrintAttr.PrintCoverDraw と同じ条件）
    Public Function DecorativeFrameShow() As Boolean
        ' Both conditions must hold: the outer line index is 0 and the frame kind is the
        ' decorative frame.
        Return CoverOuterLineIndex = 0 AndAlso m_CoverFrameKind = EnumFrameKind.MM_DecorativeFrame
    End Function

End Module
