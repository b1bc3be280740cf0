' 画像タイトル・コメント・ヘッダー・フッター用のリッチテキストボックス
' 自分の描画が済むたびに DrawTextBoxLine を起こし、フォームがその上に罫線・丸数字・ロゴを描く
Public Class RichTextBoxEx
    Inherits RichTextBox

    ''' <summary>
    ''' Handlers receive the control itself as sender, so one handler can serve every box and tell
    ''' them apart by sender.
    ''' </summary>
    Public Event DrawTextBoxLine(ByVal sender As Object)

    Private Const WM_PAINT As Integer = &HF

    ' Mono の RichTextBox は \'hh を 1 バイトずつ読み（2 バイト文字が化ける）、最後の \par を改行として残す。
    ' 2 バイト文字は \uN? に直し、最後の \par を落としてから渡す
    Public Shadows Property Rtf As String
        Get
            Return MyBase.Rtf
        End Get
        Set(ByVal value As String)
            ' Decoding happens only when the header names a code page other than 1252; without an
            ' \ansicpg tag, hex escapes pass through unchanged.
            Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(value, "\\ansicpg(\d+)")
            If m.Success AndAlso m.Groups(1).Value <> "1252" Then
                Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(CInt(m.Groups(1).Value))
                ' Each run of consecutive \'hh escapes is decoded as a single byte sequence, so a
                ' two-byte character split over two escapes is rebuilt as one character.
                value = System.Text.RegularExpressions.Regex.Replace(value, "(\\'[0-9a-fA-F]{2})+",
                    Function(r)
                        ' Each escape is four characters long, so "\'82\'a0" (length 8) gives 2
                        ' bytes, and the hex digits of escape i start at offset i * 4 + 2.
                        Dim bytes(r.Value.Length \ 4 - 1) As Byte
                        For i As Integer = 0 To bytes.Length - 1
                            bytes(i) = Convert.ToByte(r.Value.Substring(i * 4 + 2, 2), 16)
                        Next
                        Dim sb As New System.Text.StringBuilder
                        For Each ch As Char In enc.GetString(bytes)
                            sb.Append("\u" & AscW(ch) & "?")
                        Next
                        Return sb.ToString
                    End Function)
            End If
            ' Only a \par directly before the final closing brace is removed, with whitespace
            ' allowed between them: "...text\par\r\n}" becomes "...text}".
            MyBase.Rtf = System.Text.RegularExpressions.Regex.Replace(value, "\\par\s*\}\s*$", "}")
        End Set
    End Property

    ' Windows の RichTextBox はフォントの写しを持つので、渡したフォントを呼び出し側が Dispose してよい。
    ' Mono の RichTextBox は渡された Font そのものを行の計算に使うため、写しを持たせる
    Public Overrides Property Font As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As Font)
            ' Nothing passes through as it is; any other font is cloned, so the caller keeps
            ' ownership of the instance it passed.
            MyBase.Font = If(value Is Nothing, Nothing, CType(value.Clone(), Font))
        End Set
    End Property

    Public Shadows Property SelectionFont As Font
        Get
            Return MyBase.SelectionFont
        End Get
        Set(ByVal value As Font)
            MyBase.SelectionFont = If(value Is Nothing, Nothing, CType(value.Clone(), Font))
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The base class handles every message first, including WM_PAINT.
        MyBase.WndProc(m)
        ' 描画のあとで知らせる（先に描くとテキストの描画で消される）
        If m.Msg = WM_PAINT Then RaiseEvent DrawTextBoxLine(Me)
    End Sub

End Class
