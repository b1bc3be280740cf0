''' <summary>
''' Notice dialog whose icon cAlbum1 paints and whose OK button records whether the notice should
''' appear again.
''' </summary>
Public Class frmNetworkAvailableNoticeShow

    Private Sub PicIcon_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PicIcon.Paint
        cAlbum1.DrawExclamationIcon(e.Graphics)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' A ticked box stores False, turning the notice off.
        cPublicVar.m_FlagNetworkAvailableNoticeShow = Not Check1.Checked
        Me.Close()
    End Sub
End Class
