' 起動画面（アプリケーションの起動時に表示し、frmAlbum の表示後に閉じられる）
Public Class frmSplash

    Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The version string is shown in lower case, the same way frmVersion shows it.
        lblVersion.Text = NewVersion.ToLower
        ' frmAlbum はこのフラグが立っているときにスプラッシュを閉じる
        m_FlagfrmSplashShow = True
    End Sub
End Class
