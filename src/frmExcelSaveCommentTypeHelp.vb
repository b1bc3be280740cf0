' コメント欄の構造のヘルプ（frmExcelSave のコメント欄の Help から表示）
Public Class frmExcelSaveCommentTypeHelp
End Class
