' 予期しないエラーの通知（frmAlbum.ErrorHandle が m_Exception に入れた内容を表示）
Public Class frmExceptionDialog

    Private Sub frmExceptionDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With frmAlbum.m_Exception
            ' Shows the message first, then, after a blank line, the source and the stack trace.
            txtDetail.Text = .Message & vbCrLf & vbCrLf & "Source: " & .Source & vbCrLf & .StackTrace
        End With
    End Sub
End Class

' 例外の内容（frmAlbum.m_Exception）
Public Structure ExeptionMessage
    Dim Message As String
    Dim StackTrace As String
    Dim Source As String
End Structure
