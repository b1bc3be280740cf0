' 印刷の確認：現在のプリンタと印刷部数を表示し、部数を cPrintSet.emCopies、結果を m_ReturnDialog に返す
Public Class frmPrint

    Private Sub frmPrint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblPrinterName.Text = cPrinterSetting.PrinterDeviceName
        ' Shows the stored copy count as the starting value. It is converted with CDec because
        ' Value takes a Decimal.
        NumericCopies.Value = CDec(cPrinterSetting.cPrintSet.emCopies)
        ' 印刷ボタン以外で閉じたときは中止
        cDrawPicture.m_ReturnDialog = DialogResult.Cancel
    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        ' emCopies is written only when Print is pressed, so closing any other way keeps the
        ' previous count.
        cPrinterSetting.cPrintSet.emCopies = Convert.ToInt32(NumericCopies.Value)
        cDrawPicture.m_ReturnDialog = DialogResult.OK
    End Sub
End Class
