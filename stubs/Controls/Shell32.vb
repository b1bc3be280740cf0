' 代役: COM ライブラリ Shell32（Microsoft Shell Controls and Automation）の型 Folder
' cAlbum1.GetShell32NameSpace の戻り値の型として名前だけが使われる
Namespace Shell32

    Public Class Folder
    End Class

End Namespace
