Partial Module cDrawPicture

    ' 画像の情報（albumjpegNET1.dll GetPicInfo、albumtif.dll GetTiffPicInfo、albumpng.dll GetPNGInfo が書く）
    Public Structure PictureInfo
        Dim width As Integer
        Dim height As Integer
    End Structure

End Module
