''' <summary>
''' Notice dialog that offers to open a web page or to close. Its icon is drawn by cAlbum1 on every
''' paint.
''' </summary>
Public Class frmNewVersionNotice

    Private Sub btnHomePage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHomePage.Click
        Try
            Dim cp As New Process()
            cp.StartInfo.FileName = "http://www.vendor.example/"
            ' Mono on Linux opens no address itself: the desktop's xdg-open is given it.
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                ' The address moves into Arguments so that xdg-open receives it as its parameter.
                cp.StartInfo.Arguments = cp.StartInfo.FileName
                cp.StartInfo.FileName = "xdg-open"
            End If
            ' Any failure to start the process is swallowed, so the dialog stays open.
            cp.Start()
        Catch
        End Try
    End Sub

    Private Sub PicIcon_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PicIcon.Paint
        cAlbum1.DrawExclamationIcon(e.Graphics)
    End Sub

    Private Sub btnLater_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLater.Click
        Me.Close()
    End Sub
End Class
