' 読み込み結果（写真の見つからないアルバムを読み込んだあとに m_ReadingResult を表示）
Public Class frmReadingResult

    Private Sub frmReadingResult_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With mFileOpenNew.m_ReadingResult
            ' Builds six lines separated by CRLF from the counts in m_ReadingResult, showing each
            ' count as stored.
            lblResult.Text = "写真の総数：" & .TotalPicNum & vbCrLf & _
                "読み込んだ写真：" & .ReadPicNum & vbCrLf & _
                "復元した写真：" & .RecoveryPicNum & vbCrLf & _
                "見つからない写真：" & .MissingPicNum & vbCrLf & _
                "見つからない豆図：" & .MissingMamezuNum & vbCrLf & _
                "見つからない切り抜き画像：" & .MissingClipPicNum
        End With
    End Sub
End Class
