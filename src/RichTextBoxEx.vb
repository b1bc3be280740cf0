' 画像タイトル・コメント・ヘッダー・フッター用のリッチテキストボックス
' 自分の描画が済むたびに DrawTextBoxLine を起こし、フォームがその上に罫線・丸数字・ロゴを描く
Public Class RichTextBoxEx
    Inherits RichTextBox

    Public Event DrawTextBoxLine(ByVal sender As Object)

    Private Const WM_PAINT As Integer = &HF

    Protected Overrides Sub WndProc(ByRef m As Message)
        MyBase.WndProc(m)
        ' 描画のあとで知らせる（先に描くとテキストの描画で消される）
        If m.Msg = WM_PAINT Then RaiseEvent DrawTextBoxLine(Me)
    End Sub

End Class
