' Excel97形式で保存できないオブジェクトの警告：はい／いいえを m_ReturnDialog に返す
Public Class frmExcelSaveAlarm

    Private Sub frmExcelSaveAlarm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ボタン以外で閉じたときは「いいえ」（ファイルを選び直す）
        cDrawPicture.m_ReturnDialog = DialogResult.No
    End Sub

    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYes.Click, btnNo.Click
        ' The result comes from each button's own DialogResult property, so the Yes/No values set
        ' on the buttons decide what is returned.
        cDrawPicture.m_ReturnDialog = CType(sender, Button).DialogResult
    End Sub
End Class
