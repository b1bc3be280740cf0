' プリンタの選択（frmPrintSetting の「機種変更」から表示）：選んだプリンタを呼び出し元の
' emPrinterDeviceName、結果を m_ReturnDialog に返す
Public Class frmPrinterSetUP

    Private Sub frmPrinterSetUP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ComboPrinter.Items.Clear()
        ' Lists every installed printer name in the order that PrinterSettings.InstalledPrinters
        ' returns them.
        For Each strPrinter As String In Printing.PrinterSettings.InstalledPrinters
            ComboPrinter.Items.Add(strPrinter)
        Next
        ' The owner must be a frmPrintSetting or the cast fails. If the owner's current name is
        ' not in the list, nothing is selected.
        ComboPrinter.SelectedItem = CType(Me.Owner, frmPrintSetting).emPrinterDeviceName
        cDrawPicture.m_ReturnDialog = DialogResult.Cancel
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' プリンタが一つも無いときは、キャンセルと同じ
        If ComboPrinter.SelectedItem Is Nothing Then Exit Sub
        ' The combo text, which is the selected printer name, is written back to the owner.
        CType(Me.Owner, frmPrintSetting).emPrinterDeviceName = ComboPrinter.Text
        cDrawPicture.m_ReturnDialog = DialogResult.OK
    End Sub
End Class
