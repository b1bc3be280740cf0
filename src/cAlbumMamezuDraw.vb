' 豆図（コメント欄の見本図、データフォルダの豆図フォルダのファイル）：表示、貼り付けた豆図の保存、
' ファイルの削除、印刷用の画像。豆図のオブジェクトは cAlbumObjectDraw の添字 1
Imports System.Drawing.Imaging

Module cAlbumMamezuDraw

    ''' <summary>
    ''' The path is the data folder, the mamezu folder and the file name joined by plain
    ''' concatenation, so any separators must already be part of those values.
    ''' </summary>
    Private Function GetMamezuFilePath(ByVal strFileName As String) As String
        Return cPublicVar.m_AlbumDataFolderPath & cAlbumMamezuArray.MamezuFolder & strFileName
    End Function

    ' 豆図 strFileName を Pict に表示する：豆図の大きさ（MamezuSizeArray）の範囲に画像を描き、オブジェクトを重ねる
    Public Sub MamezuPictureShow(ByVal Pict As PictureBox, ByVal PicNum As Integer, ByVal strFileName As String, ByVal FlagFolderPath As cAlbumObjectDraw.PictureFrom)
        cPictureShow.PictClear(Pict)
        If Pict Is Nothing OrElse Pict.Width < 1 OrElse Pict.Height < 1 Then Exit Sub
        ' ViewW and ViewH start as the whole box and DefX and DefY start at 0. The box size and
        ' the stored mamezu size for PicNum are passed to SetMamezuSizeView together with these
        ' four.
        Dim ViewW As Integer = Pict.Width, ViewH As Integer = Pict.Height, DefX As Integer, DefY As Integer
        cAlbumMamezuArray.SetMamezuSizeView(Pict.Width, Pict.Height, ViewW, ViewH, DefX, DefY, cAlbumMamezuArray.MamezuSizeArray(PicNum))
        ' The bitmap covers the whole box on a white background. The image and objects are drawn
        ' only inside the rectangle at DefX, DefY of size ViewW by ViewH.
        Pict.Image = RenderMamezu(strFileName, PicNum, Pict.Width, Pict.Height, New Rectangle(DefX, DefY, ViewW, ViewH), False)
    End Sub

    ' W × H の白地の View に豆図の画像とオブジェクト（豆図の元の大きさ GetMamezuRealSize に対する倍率）を描く
    Private Function RenderMamezu(ByVal strFileName As String, ByVal PicNum As Integer, ByVal W As Integer, ByVal H As Integer, ByVal View As Rectangle, ByVal FlagPrint As Boolean) As Bitmap
        Dim bmp As New Bitmap(W, H)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            Dim strFilePath As String = GetMamezuFilePath(strFileName)
            ' An empty name or a missing file leaves the view white, but the objects are still
            ' drawn over it.
            If strFileName <> String.Empty AndAlso IO.File.Exists(strFilePath) Then
                ' Disposing the image releases the lock Image.FromFile holds on the file, so
                ' DeleteMamezuFile can remove it later.
                Using img As Image = Image.FromFile(strFilePath)
                    g.DrawImage(img, View)
                End Using
            End If
            Dim RealSize As SizeF
            ' Objects are scaled by view width over the mamezu's real width. For example, a
            ' 200-pixel view and a real width of 50 give a factor of 4. A width of 0 or less skips
            ' the objects.
            cAlbumLayout.GetMamezuRealSize(cPageAttribute.GetPicPageNum(PicNum), RealSize, cPublicVar.m_FlagPaperSize)
            If RealSize.Width > 0 Then
                Dim Rect As cAPIFunctions.RECTEx
                cAPIFunctions.SetRect(Rect, View.Left, View.Top, View.Right, View.Bottom)
                Dim hDC As Integer = g.GetHdc().ToInt32()
                cAlbumObjectDraw.DrawObjectsByZorder(1, PicNum, g, hDC, View.Width / RealSize.Width, Rect, FlagPrint)
                ' The device context must be released before the Graphics is disposed.
                g.ReleaseHdc(New IntPtr(hDC))
            End If
        End Using
        Return bmp
    End Function

    ' 印刷用：豆図（画像ファイル）とオブジェクトを DestWidthDot × DestHeightDot で描いたピクチャ
    Public Function MamezuExCopyPicDraw(ByVal strFileName As String, ByVal PicNum As Integer, ByVal CommentW As Single, ByVal CommentH As Single, _
            ByVal DestHeightDot As Integer, ByVal DestWidthDot As Integer) As stdole.IPictureDisp
        ' Bitmap cannot be created with a size of 0 or less, so such sizes return Nothing.
        If DestWidthDot < 1 OrElse DestHeightDot < 1 Then Return Nothing
        Using bmp As Bitmap = RenderMamezu(strFileName, PicNum, DestWidthDot, DestHeightDot, New Rectangle(0, 0, DestWidthDot, DestHeightDot), True)
            ' GetHbitmap makes a separate GDI bitmap, so the managed bitmap can be disposed after
            ' its handle is wrapped.
            Return cPrintPreviewEx.CreateOLEPictureFromHandle(CInt(bmp.GetHbitmap()), mClipBoard.EnumPicType.MM_Bitmap)
        End Using
    End Function

    ' 印刷用：メタファイルの豆図。オブジェクトが無ければメタファイルのまま、あれば画像に描いたもの
    Public Function CreateMamezuEMFPicture(ByVal strFileName As String, ByVal PicNum As Integer, ByVal DestHeightDot As Integer, ByVal DestWidthDot As Integer, _
            ByVal CP As cPrinterSetting.vbReportOutPut) As stdole.IPictureDisp
        ' Any object on the mamezu sends it through the raster path, so the objects appear on top
        ' of the image.
        If cAlbumObjectDraw.IsObjectExists(1, PicNum) Then
            Return MamezuExCopyPicDraw(strFileName, PicNum, 0, 0, DestHeightDot, DestWidthDot)
        End If
        Return cPrintPreviewEx.CreateOLEPictureFromHandle(cAPIFunctions.GetEnhMetaFile(GetMamezuFilePath(strFileName)), mClipBoard.EnumPicType.MM_EnhMetaFile)
    End Function

    ' 貼り付ける豆図（ビットマップかメタファイルのハンドル）を新しい名前で豆図フォルダに保存し、その名前を返す。
    ' 種類と形式は元の名前 strFileName の拡張子による
    Public Function SaveCopiedMamezu(ByVal lPictureSource As Integer, ByVal strFileName As String, ByVal FlagFolderPath As cAlbumObjectDraw.PictureFrom) As String
        ' Upper-casing makes the checks case-insensitive. For example, "a.Jpeg" gives ".JPEG" and
        ' is saved as JPEG.
        Dim strExtension As String = IO.Path.GetExtension(strFileName).ToUpper
        Dim PicType As mClipBoard.EnumPicType = If(strExtension = ".EMF", mClipBoard.EnumPicType.MM_EnhMetaFile, mClipBoard.EnumPicType.MM_Bitmap)
        Dim strNewName As String = cAlbumMamezuArray.MakeMamezuFileName(strFileName, PicType)
        Dim strFilePath As String = GetMamezuFilePath(strNewName)
        If PicType = mClipBoard.EnumPicType.MM_EnhMetaFile Then
            ' The copy is written to the file, and the handle returned for that copy is deleted at
            ' once, leaving only the file.
            cAPIFunctions.DeleteEnhMetaFile(cAPIFunctions.CopyEnhMetaFile(lPictureSource, strFilePath))
        Else
            ' Extensions not listed below, such as ".BMP" or none, are saved as BMP.
            Dim Format As ImageFormat = ImageFormat.Bmp
            Select Case strExtension
                Case ".JPG", ".JPEG" : Format = ImageFormat.Jpeg
                Case ".PNG" : Format = ImageFormat.Png
                Case ".GIF" : Format = ImageFormat.Gif
                Case ".TIF", ".TIFF" : Format = ImageFormat.Tiff
            End Select
            Using bmp As Bitmap = Image.FromHbitmap(New IntPtr(lPictureSource))
                bmp.Save(strFilePath, Format)
            End Using
        End If
        ' The new file name is returned, not the full path.
        Return strNewName
    End Function

    ' 写真 startNum～endNum の豆図ファイルを消す（配列の名前は呼び出し側が消す）
    Public Sub DeleteMamezuFile(ByVal startNum As Integer, ByVal endNum As Integer)
        ' The range is inclusive, and indexes outside MamezuPicArray are skipped, so startNum
        ' greater than endNum deletes nothing.
        For i As Integer = startNum To endNum
            If i < 0 OrElse i > cDrawPicture.GetUbound(cAlbumMamezuArray.MamezuPicArray, 0) Then Continue For
            If String.IsNullOrEmpty(cAlbumMamezuArray.MamezuPicArray(i)) Then Continue For
            Dim strFilePath As String = GetMamezuFilePath(cAlbumMamezuArray.MamezuPicArray(i))
            ' A file that is already gone is skipped without an error.
            If IO.File.Exists(strFilePath) Then IO.File.Delete(strFilePath)
        Next
    End Sub

End Module
