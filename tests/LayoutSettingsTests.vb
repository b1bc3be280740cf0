Imports IxvoRia

' The layout table behind every page of an album: with no RayoutSettings.ini, or a damaged
' one, it is written out from My.Resources.RayoutSettings and read back, and then every style,
' sheet and paper gives a page its pictures. Sheets 0 to 5 hold 1, 2, 3, 4, 6 and 8 pictures.
Public Class LayoutSettingsTests

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub TableFromResource_GivesEveryPageItsPictureCount(ByVal damagedIni As Boolean)
        cPublicVar.m_strPathSeparatorChar = IO.Path.DirectorySeparatorChar
        Dim ini As String = IO.Path.Combine(cDrawPicture.GetSettingFileFolderPath(), "RayoutSettings.ini")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(ini))
        If damagedIni Then IO.File.WriteAllText(ini, "") Else IO.File.Delete(ini)
        ReDim cPublicVar.tmStyle(3, 5, 9)

        cDrawPicture.ReadLayoutSettingInitialFile()

        ' A damaged file is read from the resource and removed, so the next start writes it again.
        Assert.Equal(Not damagedIni, IO.File.Exists(ini))
        Dim counts() As Integer = {1, 2, 3, 4, 6, 8}
        ReDim cPublicVar.tmPageInfo(240)
        cPublicVar.m_TotalpageNum = 240
        Dim page As Integer = 0
        Dim total As Integer = 0
        For style As Integer = 0 To 3
            For sheet As Integer = 0 To 5
                For paper As Integer = 0 To 9
                    page += 1
                    cPublicVar.tmPageInfo(page).tmLayoutStyle = style
                    cPublicVar.tmPageInfo(page).tmSelectedPicSheetNum = sheet
                    cPublicVar.tmPageInfo(page).tmFlagSelectedPaper = paper
                    Assert.Equal(counts(sheet), cPageAttribute.GetKosu(page))
                    total += counts(sheet)
                Next
            Next
        Next
        Assert.Equal(total, cPageAttribute.GetTotalKosu(240))
    End Sub

End Class
