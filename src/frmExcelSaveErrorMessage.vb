' メモリ不足によるExcel保存エラーの通知（cPrintPreviewEx.ExcelSaveErrorMessage から表示）
Public Class frmExcelSaveErrorMessage
End Class
