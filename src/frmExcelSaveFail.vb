' Excel保存がうまくできなかったときの対処（frmExcelSave の「こちら」から表示）
Public Class frmExcelSaveFail
End Class
