' 付箋と索引：写真ごとの付箋・索引情報（m_AlbumPicInfo().tmpTagIndexInfo）の消去と、
' 表示中のページの外側に付ける索引ラベル（frmAlbum.LabelIndex）の作成・配置
Module cAlbumTag

    ' 索引ラベルを付けた写真枠（frmAlbum.LabelIndex と同じ添字で frmAlbum.ExPic の添字）
    Private m_LabelExPicIndex() As Integer

    ' 写真 PicNum の付箋と索引を消す（書式はそのまま）
    Public Sub DeleteTag(ByVal PicNum As Integer)
        ' Only the flags and texts are cleared, and there is no bounds check, so PicNum must be a
        ' valid index of m_AlbumPicInfo.
        With cPublicVar.m_AlbumPicInfo(PicNum).tmpTagIndexInfo
            .tmpFlagIndexShow = False
            .tmpFlagTagShow = False
            .tmpTagMessage = String.Empty
            .tmpIndexString = String.Empty
        End With
    End Sub

    ' 表示中の写真のうち索引を表示するものにラベルを作る。内容はページ番号か索引文字列（m_IndexContents）
    Public Sub SetLabelIndex()
        With frmAlbum
            ' Disposing the old labels also removes them from the containers they were added to.
            For i As Integer = 0 To cDrawPicture.GetUbound(.LabelIndex, 0)
                If .LabelIndex(i) IsNot Nothing Then .LabelIndex(i).Dispose()
            Next
            ' Both arrays are reset together because the same index in each refers to one label
            ' and its slot.
            .LabelIndex = Nothing
            m_LabelExPicIndex = Nothing
            Dim n As Integer = 0
            For Index As Integer = 0 To cDrawPicture.GetUbound(.ExPic, 0)
                If .ExPic(Index) Is Nothing OrElse Not .ExPic(Index).Visible Then Continue For
                Dim PicNum As Integer = cPageAttribute.GetPicNum(Index)
                If PicNum < 1 OrElse PicNum > cDrawPicture.GetUbound(cPublicVar.m_AlbumPicInfo, 0) Then Continue For
                Dim Info As cPublicVar.TagIndexInfo = cPublicVar.m_AlbumPicInfo(PicNum).tmpTagIndexInfo
                If Not Info.tmpFlagIndexShow Then Continue For
                Dim strText As String = Info.tmpIndexString
                ' With page-number content, the page number replaces the index string, so a page
                ' label appears even when no index text was set.
                If cPublicVar.m_IndexContents = cPublicVar.EnumIndexContents.MM_Page Then strText = cPageAttribute.GetPicPageNum(PicNum).ToString
                If String.IsNullOrEmpty(strText) Then Continue For

                ' The size follows the page zoom, grows by half again for the large setting, and
                ' never goes below 2; a size of 10 at a scale of 0.5 gives 5, or 7.5 when large.
                Dim FontSize As Single = cPublicVar.m_IndexFontSize * .PageScale
                If cPublicVar.m_IndexSize = cPublicVar.EnumIndexSize.MM_Large Then FontSize *= 1.5F
                If FontSize < 2 Then FontSize = 2
                Dim Label As New Label
                With Label
                    .AutoSize = True
                    .BorderStyle = BorderStyle.FixedSingle
                    .BackColor = Color.White
                    .ForeColor = cAlbum2.ToColor(cAlbum1.GetAlbumRGBColor(cPublicVar.m_IndexFontColorIndex))
                    .Font = New Font(mFontName.GetFontNameArray(cPublicVar.m_IndexFontName), FontSize, If(cPublicVar.m_IndexFontBold, FontStyle.Bold, FontStyle.Regular))
                    .Text = strText
                End With
                ' The label is added to the container of the page panel rather than to the page
                ' itself, so that it can sit outside the page's edge.
                .ExPic(Index).Parent.Parent.Controls.Add(Label)
                ' Both arrays grow by one element at a time, which keeps their indexes aligned.
                ReDim Preserve .LabelIndex(n)
                ReDim Preserve m_LabelExPicIndex(n)
                .LabelIndex(n) = Label
                m_LabelExPicIndex(n) = Index
                n += 1
            Next
        End With
        LabelIndexMove()
    End Sub

    ' 索引ラベルをページの外側（見開きの左ページは左、ほかは右）の写真の高さに置き直す（スクロール後にも呼ぶ）
    Public Sub LabelIndexMove()
        For i As Integer = 0 To cDrawPicture.GetUbound(frmAlbum.LabelIndex, 0)
            Dim Label As Label = frmAlbum.LabelIndex(i)
            If Label Is Nothing Then Continue For
            Dim Pic As Control = frmAlbum.ExPic(m_LabelExPicIndex(i))
            Dim Page As Control = Pic.Parent
            ' The left page of a spread puts the label's right edge on the page's left edge, and
            ' every other page puts its left edge on the page's right edge.
            If Page Is frmAlbum.PagePanel(0) AndAlso cPublicVar.LayoutType <> cPublicVar.LayoutPage.SinglePage Then
                Label.Left = Page.Left - Label.Width
            Else
                Label.Left = Page.Right
            End If
            ' The picture's Top is relative to its page, so adding the page's Top gives a position
            ' in the container that holds both the page and the label.
            Label.Top = Page.Top + Pic.Top
            ' Brought to the front so that the page panels do not cover the label.
            Label.BringToFront()
        Next
    End Sub

End Module
