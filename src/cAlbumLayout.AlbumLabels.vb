' Copies one page's style settings into a slot of m_AlbumAngleInfo, trims strings to a Shift_JIS
' byte budget, and sets and positions the album data-name and group-name labels above the page
' panels on frmAlbum. SetLabelAlbumData_LabelGroupNamePos uses GetPagePanelIndex to choose the
' page panel and page-number label that set the row's height. It then centres both labels as one
' row across the shown panels and stores their final positions in the currLabel fields.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module cAlbumLayout

    'アルバム作成時のタイトル設定用================================================================================================

    'ページ全体を小さくしてイメージするための倍率===================================================================================

    Private Sub SetAlbumAngleInfo(ByVal tmpPageNumL As Integer, ByVal Index As Integer)
        Dim i As Integer
        i = Index

        ' Index picks the m_AlbumAngleInfo slot and must lie within its bounds. Every value below
        ' is read from cPageAttribute for the same page tmpPageNumL.
        m_AlbumAngleInfo(i).tmpKosu = cPageAttribute.GetKosu(tmpPageNumL)

        'ヘッダー
        m_AlbumAngleInfo(i).tmpFlagHeader = cPageAttribute.GetFlagHeader(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpHeaderStyle1 = cPageAttribute.GetHeaderStyle1(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpHeaderStyle2 = cPageAttribute.GetHeaderStyle2(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpHeaderStyleColor = cPageAttribute.GetHeaderStyleColor(tmpPageNumL)

        m_AlbumAngleInfo(i).tmpPicStyle1 = cPageAttribute.GetPicStyle1(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpPicStyle2 = cPageAttribute.GetPicStyle2(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpPicStyleColor = cPageAttribute.GetPicStyleColor(tmpPageNumL)

        'コメント
        m_AlbumAngleInfo(i).tmpFlagComment = cPageAttribute.GetFlagComment(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpCommentStyle1 = cPageAttribute.GetCommentStyle1(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpCommentStyle2 = cPageAttribute.GetCommentStyle2(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpCommentStyleColor = cPageAttribute.GetCommentStyleColor(tmpPageNumL)

        'タイトル
        m_AlbumAngleInfo(i).tmpFlagTitle = cPageAttribute.GetFlagTitle(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpTitleStyle1 = cPageAttribute.GetTitleStyle1(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpTitleStyle2 = cPageAttribute.GetTitleStyle2(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpTitleStyleColor = cPageAttribute.GetTitleStyleColor(tmpPageNumL)

        'フッター
        m_AlbumAngleInfo(i).tmpFlagFooter = cPageAttribute.GetFlagFooter(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpFooterStyle1 = cPageAttribute.GetFooterStyle1(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpFooterStyle2 = cPageAttribute.GetFooterStyle2(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpFooterStyleColor = cPageAttribute.GetFooterStyleColor(tmpPageNumL)

        m_AlbumAngleInfo(i).tmpMamezuStyle1 = cPageAttribute.GetMamezuStyle1(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpMamezuStyle2 = cPageAttribute.GetMamezuStyle2(tmpPageNumL)
        m_AlbumAngleInfo(i).tmpMamezuStyleColor = cPageAttribute.GetMamezuStyleColor(tmpPageNumL)

    End Sub
    '全角文字列は２バイト文字で数えて指定バイト数にする関数===============================================
    Public Function fStrCut(ByVal Mystring As String, ByVal nLen As Integer) As String
        Dim enc As System.Text.Encoding
        enc = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim i As Integer
        i = enc.GetByteCount(Mystring)
        fStrCut = Mystring
        ' A zero or negative byte limit, or an empty string, returns the input unchanged.
        If (nLen < 1 Or Mystring.Length < 1) Then fStrCut = Mystring : Exit Function
        Dim b() As Byte
        b = enc.GetBytes(Mystring)
        ' Cutting happens only when the Shift_JIS byte count exceeds nLen, where full-width
        ' characters count as two bytes and half-width as one.
        If nLen < b.Length Then
            'バイト数指定
            fStrCut = enc.GetString(b, 0, nLen)
            ' A cut can split a double-byte character. When the decoded text then ends in
            ' vbNullChar or ・, it is decoded again from nLen - 1 bytes. For example, "あい" is 4
            ' bytes, so nLen 3 keeps あ plus half of い, and the retry from 2 bytes returns "あ".
            If fStrCut.EndsWith(vbNullChar) Or fStrCut.EndsWith("・") Then fStrCut = enc.GetString(b, 0, nLen - 1)    '文字コードずれたら１文字削る（\0なら・もついてる）
        Else
            ' The string already fits, so all of its bytes are decoded back.
            fStrCut = enc.GetString(b)
        End If
    End Function
    Public Sub SetLabelAlbumDataText(ByVal LabelAlbumData As Label, ByVal strText As String)
        ' Empty text clears the label instead of showing the 【データ名】 prefix alone.
        If strText <> String.Empty Then
            LabelAlbumData.Text = "【データ名】" + Space(1) + strText
        Else
            LabelAlbumData.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the higher panel. When the panel tops are equal, the LabelPageNum tops
    ''' decide, and a further tie gives 1. For example, tops 120/120 and label tops 100/100 return
    ''' 1. With both panels Nothing, the function returns Integer's default of 0.
    ''' </summary>
    Private Function GetPagePanelIndex() As Integer
        '次のラベル用の変数を設定
        If Not frmAlbum.PagePanel(0) Is Nothing And Not frmAlbum.PagePanel(1) Is Nothing Then
            If frmAlbum.PagePanel(0).Top < frmAlbum.PagePanel(1).Top Then
                Return 0
            Else
                If frmAlbum.LabelPageNum(0).Top < frmAlbum.LabelPageNum(1).Top Then
                    Return 0
                End If
                Return 1
            End If
        ElseIf Not frmAlbum.PagePanel(0) Is Nothing Then
            Return 0
        ElseIf Not frmAlbum.PagePanel(1) Is Nothing Then
            Return 1
        End If
    End Function
    Public Sub SetLabelAlbumData_LabelGroupNamePos(ByVal PageBackPanel As Panel, ByVal LabelAlbumData As Label, ByVal LabelGroupName As Label)
        Dim x As Integer
        Dim y As Integer
        Dim w As Integer
        Try
            If My.Forms.m_frmAlbum Is Nothing Then Exit Sub
            Dim PagePanelIndex As Integer = 0
            ' Index 0 is used for single-page layout, and for other layouts when panel 1 is
            ' absent. Otherwise the higher panel is chosen.
            If cPublicVar.LayoutType <> LayoutPage.SinglePage Then
                If Not frmAlbum.PagePanel(1) Is Nothing Then
                    PagePanelIndex = GetPagePanelIndex()
                End If
            End If
            If cPublicVar.LayoutType = LayoutPage.DoublePage Then
                PagePanelIndex = GetPagePanelIndex()
            End If
            ' Both the chosen panel and its page-number label must exist before any position can
            ' be worked out.
            If frmAlbum.PagePanel(PagePanelIndex) Is Nothing Then Exit Sub
            If frmAlbum.LabelPageNum(PagePanelIndex) Is Nothing Then Exit Sub

            If cPublicVar.LayoutType = LayoutPage.SinglePage Then
                If Not frmAlbum.PagePanel(0) Is Nothing Then
                    x = frmAlbum.PagePanel(0).Left
                    w = frmAlbum.PagePanel(0).Width
                End If
            Else
                ' When both panels exist, the row spans from panel 0's left edge to panel 1's
                ' right edge. Otherwise the row spans the one panel that exists.
                If Not frmAlbum.PagePanel(0) Is Nothing And Not frmAlbum.PagePanel(1) Is Nothing Then
                    x = frmAlbum.PagePanel(0).Left
                    w = frmAlbum.PagePanel(1).Left + frmAlbum.PagePanel(1).Width - frmAlbum.PagePanel(0).Left
                ElseIf Not frmAlbum.PagePanel(0) Is Nothing Then
                    x = frmAlbum.PagePanel(0).Left
                    w = frmAlbum.PagePanel(0).Width
                ElseIf Not frmAlbum.PagePanel(1) Is Nothing Then
                    x = frmAlbum.PagePanel(1).Left
                    w = frmAlbum.PagePanel(1).Width
                End If
            End If
            ' The panel Top cancels out, so y is the page-number label's Top minus the data
            ' label's height minus 7. For example, Top 50 and height 20 give y = 23.
            y = frmAlbum.PagePanel(PagePanelIndex).Top - (frmAlbum.PagePanel(PagePanelIndex).Top - frmAlbum.LabelPageNum(PagePanelIndex).Top) - LabelAlbumData.Height - 7

            ' Centres the combined width of both labels plus the PageViewScaleBT gap. For example,
            ' x 10, w 600, widths 150 and 100, and gap 10 give Left = 10 + (600 - 260) / 2 = 180.
            ' With Option Strict Off, the / result is a Double rounded to Integer.
            LabelAlbumData.Location = New Point(x + ((w - (LabelAlbumData.Width + LabelGroupName.Width + PageViewScaleBT)) / 2), y)
            ' The group name follows the data label on the same row, separated by the same gap.
            LabelGroupName.Location = New Point(LabelAlbumData.Left + LabelAlbumData.Width + PageViewScaleBT, LabelAlbumData.Top)

            LabelAlbumData.Visible = True
            LabelGroupName.Visible = True
            LabelAlbumData.Refresh()
            LabelGroupName.Refresh()
            LabelAlbumData.BringToFront()
            LabelGroupName.BringToFront()

            ' Records where the labels ended up after positioning.
            currLabelAlbumDataLeft = LabelAlbumData.Left
            currLabelAlbumDataTop = LabelAlbumData.Top
            currLabelGroupNameLeft = LabelGroupName.Left
            currLabelGroupNameTop = LabelGroupName.Top
        Catch ex As Exception
        End Try
    End Sub
End Module
