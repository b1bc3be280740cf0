' コメント欄に収まらないページの確認：設定を変更する(Retry)／このまま保存(OK)／中止(Cancel) を
' m_ReturnDialog に返す
Public Class frmExcelSaveCommentTypeCheck

    Private Sub frmExcelSaveCommentTypeCheck_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cancel is preset, so closing the window without pressing a button aborts the save.
        cDrawPicture.m_ReturnDialog = DialogResult.Cancel
    End Sub

    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRetry.Click, btnOK.Click, btnCancel.Click
        ' Each button returns its own DialogResult (Retry, OK or Cancel), as set on the button.
        cDrawPicture.m_ReturnDialog = CType(sender, Button).DialogResult
    End Sub
End Class
