Imports IxvoRia

' Opening an album turns each title, comment and name that was stored as RTF (text that
' Shift-JIS can't hold) back into plain text through a RichTextBoxEx.
Public Class ControlsTests

    <Fact>
    Public Sub AlbumRtfText_ComesBackAsItsPlainText()
        ' RTF as a RichTextBox on Japanese Windows writes it: ①部品 in code page 932, a tab, a closing \par
        Dim stored = "ZalrazoRichTextFormat{\rtf1\ansi\ansicpg932\deff0\deflang1033\deflangfe1041{\fonttbl{\f0\fnil\fcharset128 MS UI Gothic;}}" & vbCrLf &
                     "\viewkind4\uc1\pard\lang1041\f0\fs18\'87\'40\'95\'94\'95\'69 a<b\tab c\par" & vbCrLf & "}" & vbCrLf
        Assert.Equal("①部品 a<b" & vbTab & "c", mFileOpenNew.ChangeRichTextFormat(stored))
        ' what CheckstrText wraps as RTF reads back unchanged; text without the prefix stays as it is
        Assert.Equal("a<b", mFileOpenNew.ChangeRichTextFormat(mFileOpenNew.CheckstrText("a<b")))
        Assert.Equal("写真{\rtf1}", mFileOpenNew.ChangeRichTextFormat("写真{\rtf1}"))
    End Sub

End Class
