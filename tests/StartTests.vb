Imports IxvoRia

' The program starts to its empty window, and an album given to it opens at its
' first page with the pictures, titles and comments of that page.
Public Class StartTests

    <Fact>
    Public Sub StartsToTheEmptyWindowThenOpensTheAlbumAtItsFirstPage()
        Dim f = ProgramFixture.Main
        Assert.True(f.Visible)
        Assert.StartsWith("IxvoRia ", f.Text)
        Dialogs.Clear()

        OpenAlbum(MakeTestAlbum())

        Assert.Empty(Dialogs)
        Assert.Equal(1, cPublicVar.m_TotalpageNum)
        Assert.Equal({"a.jpg", "b.jpg"}, cPublicVar.PicArray.Skip(1).Take(2).ToArray())
        Assert.Equal({"タイトル1", "タイトル2"}, cPublicVar.TitleArray.Skip(1).Take(2).ToArray())
        Assert.Equal({"コメント1", "コメント2"}, cPublicVar.CommentArray.Skip(1).Take(2).ToArray())
    End Sub

End Class
