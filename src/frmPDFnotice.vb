''' <summary>
''' Confirmation dialog shown before an album with layouts of differing paper orientation is
''' exported to PDF. Load fills in the message and places the dialog over its owner. It also presets
''' cDrawPicture.m_ReturnDialog to Cancel, so only Start reports OK. Either button clears
''' cPrinterSetting's notice flag when Check1 is ticked.
''' </summary>
Public Class frmPDFnotice

    Private Sub Check1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Check1.CheckedChanged
        ' Toggling the box moves focus back to Start.
        btnStart.Select()
    End Sub

    Private Sub btnAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbort.Click
        If Check1.Checked Then cPrinterSetting.m_FlagAdobeNoticeShow = False
        cDrawPicture.m_ReturnDialog = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        If Check1.Checked Then cPrinterSetting.m_FlagAdobeNoticeShow = False
        cDrawPicture.m_ReturnDialog = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmPDFnotice_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        cAlbum1.DoOpacity(Me)
    End Sub

    Private Sub frmPDFnotice_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Opacity = 100

        Dim Mes As String

        Mes = " これより、用紙方向の異なる複数のレイアウトのアルバムを「Adobe PDF」に出力します。" + Chr(&HD) + Chr(&HA) + _
        "出力時には、用紙方向の異なるレイアウト毎に「PDFファイルの保存」画面が開きますので、それぞれ異なるファイル名を付けて保存して下さい。" + Chr(&HD) + Chr(&HA) + _
        " なお、保存した複数のPDF文書を結合する場合は、Adobe Acrobatの機能をご利用下さい。"

        Label1.Text = Mes
        ' The owner is the print preview form when printing began there, and frmAlbum otherwise.
        If cPrinterSetting.PrintFromWhere = cPrinterSetting.PrintFrom.MM_PrintFormPreview Then
            ' Centred horizontally, and 0.4 of the spare height down. For example, owner Top 100,
            ' owner Height 600 and dialog Height 200 give Y = 100 + 400 × 0.4 = 260.
            Me.Location = New System.Drawing.Point( _
               ((cPrinterSetting.PrintPreviewForm.Left + ((cPrinterSetting.PrintPreviewForm.Width - Me.Width) / 2))), _
               ((cPrinterSetting.PrintPreviewForm.Top + ((cPrinterSetting.PrintPreviewForm.Height - Me.Height) * 0.4))))
        Else
            Me.Location = New System.Drawing.Point( _
               ((frmAlbum.Left + ((frmAlbum.Width - Me.Width) / 2))), _
               ((frmAlbum.Top + ((frmAlbum.Height - Me.Height) * 0.4))))
        End If

        cDrawPicture.m_ReturnDialog = DialogResult.Cancel
    End Sub
End Class
