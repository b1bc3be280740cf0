' プリンター情報のヘルプ（frmPrintSetting の Help1 から表示）
Public Class frmPrintHelp
End Class
