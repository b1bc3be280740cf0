' バージョン情報（メニュー「バージョン情報」から表示）
Public Class frmVersion

    Private Sub frmVersion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Uses the same lower-case version text as the splash screen.
        lblVersion.Text = NewVersion.ToLower
    End Sub
End Class
