' Excelへの保存のヘルプ（frmExcelSave の Help から表示）
Public Class frmExcelHelp
End Class
