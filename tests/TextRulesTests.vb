Imports IxvoRia

' Rules on album text that opening an album rests on: a title or comment is kept as plain
' text only when it encodes in Shift-JIS without the rejected codes; otherwise it is kept as RTF.
' Its plain and RTF copies change together.
Public Class TextRulesTests

    <Fact>
    Public Sub CheckShiftJIS_AcceptsPlainJapaneseAndRejectsMachineDependentCodes()
        Assert.True(cCheckShiftJIS.CheckShiftJIS("デジカメアルバム台帳 No.1"))
        Assert.True(cCheckShiftJIS.CheckShiftJIS(vbCrLf))
        Assert.False(cCheckShiftJIS.CheckShiftJIS("①"))       ' NEC special character (&H8740)
        Assert.False(cCheckShiftJIS.CheckShiftJIS("a<b"))
        Assert.False(cCheckShiftJIS.CheckShiftJIS("a" & vbTab & "b"))
    End Sub

    ' A renamed file's era follows the eras the album shows: Reiwa after 2019, Heisei from 1989.
    <Fact>
    Public Sub NengouForReNameFile_IsReiwaAfter2019()
        Assert.Equal("R02", cAlbum1.GetFormattedNengouForReNameFile(2020))
        Assert.Equal("H07", cAlbum1.GetFormattedNengouForReNameFile(1995))
    End Sub

    ' A one-character comment given a leading line feed and then rid of it is the same again, in
    ' plain text and in its RTF copy.
    <Fact>
    Public Sub LeadingLineFeed_AttachedAndRemoved_KeepsAOneCharacterComment()
        OpenAlbum(MakeTestAlbum())
        Using box As New RichTextBox With {.Text = "A"}
            cPublicVar.CommentArray(1) = "A"
            cPublicVar.RTFCommentArray(1) = box.Rtf
            cAlbum1.AttachVBLF(False)
            cAlbum1.RemoveVBLF(False)
            box.Rtf = cPublicVar.RTFCommentArray(1)
            Assert.Equal("A", cPublicVar.CommentArray(1))
            Assert.StartsWith("A", box.Text)     ' the RTF copy keeps its "A" (and may end with a paragraph mark)
        End Using
    End Sub

End Class
