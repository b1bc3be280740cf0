' Adobe PDF印刷時の注意（frmPrintSetting の Help2 から表示）：解像度の上限を表示
Public Class frmAdobePDFNotice

    Private Sub frmAdobePDFNotice_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The two resolution limits are read from cPrinterSetting each time the form loads, so the
        ' notice shows the values set at that moment for A4/B5 and A3/B4 paper.
        Label1.Text = "Adobe PDFへの印刷で、2ページ目以降が正常に印刷されないなどの症状が出た場合は、" & vbCrLf & _
            "「Adobe PDF」プリンターの印刷設定で、解像度を次の値以下にして下さい。" & vbCrLf & vbCrLf & _
            "　A4・B5用紙：" & cPrinterSetting.PrintQualityA4DPI & " dpi" & vbCrLf & _
            "　A3・B4用紙：" & cPrinterSetting.PrintQualityA3DPI & " dpi"
    End Sub
End Class
