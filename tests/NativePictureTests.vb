Imports IxvoRia
Imports System.Drawing.Imaging

' 写真の読み込み（cDrawPicture と写真 DLL の代わりの stubs/native）：テストで作った画像で確かめる
Public Class NativePictureTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder; "N" formats the
    ''' Guid as 32 hex digits without hyphens.
    ''' </summary>
    Private ReadOnly dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "NativePictureTests" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        IO.Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes every picture MakePicture wrote there.
        IO.Directory.Delete(dir, True)
    End Sub

    ' 左半分が青、右半分が赤の 300x200。orientation が 0 でなければ EXIF の Orientation を入れる
    Private Function MakePicture(name As String, format As ImageFormat, Optional orientation As Byte = 0) As String
        Dim path = IO.Path.Combine(dir, name)
        Using bmp As New Bitmap(300, 200), g = Graphics.FromImage(bmp)
            g.Clear(Color.Red)
            ' Blue covers x 0 to 149 and red covers x 150 to 299, so a rotation moves the colours
            ' to different corners.
            g.FillRectangle(Brushes.Blue, 0, 0, 150, 200)
            bmp.Save(path, format)
        End Using
        If orientation <> 0 Then
            ' JFIF の APP0 の後に APP1 "Exif"：リトルエンディアンの TIFF ヘッダと Orientation (0x0112) だけの IFD
            Dim data As New List(Of Byte)(IO.File.ReadAllBytes(path))
            Dim exif As Byte() = {&HFF, &HE1, 0, 34, &H45, &H78, &H69, &H66, 0, 0, &H49, &H49, &H2A, 0, 8, 0, 0, 0,
                                  1, 0, &H12, 1, 3, 0, 1, 0, 0, 0, orientation, 0, 0, 0, 0, 0, 0, 0}
            ' Bytes 4 and 5 hold APP0's big-endian length, which counts those two bytes
            ' themselves; for example, a length of 16 inserts the segment at offset 20, just after
            ' APP0.
            data.InsertRange(4 + data(4) * 256 + data(5), exif)
            IO.File.WriteAllBytes(path, data.ToArray())
        End If
        Return path
    End Function

    <Fact>
    Public Sub PictureSizeComesFromTheFile()
        Dim w, h As Integer
        cDrawPicture.GetPicSizeEx(MakePicture("写真.jpg", ImageFormat.Jpeg), w, h)
        Assert.Equal(New Size(300, 200), New Size(w, h))
        cDrawPicture.GetPicSizeEx(MakePicture("写真.png", ImageFormat.Png), w, h)
        Assert.Equal(New Size(300, 200), New Size(w, h))
    End Sub

    ' EXIF 6 は右に 90 度：自動回転なら左半分の青が上に来る
    <Theory>
    <InlineData(True, 200, 300)>
    <InlineData(False, 300, 200)>
    Public Sub JpegFollowsItsExifOrientationOnlyWithAutoRotation(autoRotation As Boolean, width As Integer, height As Integer)
        Dim path = MakePicture("向き.jpg", ImageFormat.Jpeg, 6)
        Dim hBitmap, bW, bH As Integer
        cPublicVar.m_FlagPicAutoRotation = autoRotation
        Try
            Assert.Equal(0, cDrawPicture.DrawPic(path, hBitmap, 0, 0, False, bW, bH))
            Assert.Equal(New Size(width, height), New Size(bW, bH))
            ' FromHbitmap makes a managed copy, so the GDI handle still has to be freed in
            ' Finally.
            Using bmp = Image.FromHbitmap(New IntPtr(hBitmap))
                Assert.Equal(New Size(width, height), bmp.Size)
                ' For example, a 90° clockwise turn makes 300x200 into 200x300 with blue on top:
                ' (10,10) is blue and (190,290) is red either way, but (190,10) is blue only when
                ' rotated, because unrotated (290,10) lies in the red half.
                Assert.True(bmp.GetPixel(10, 10).B > 200)
                Assert.True(bmp.GetPixel(width - 10, height - 10).R > 200)
                Assert.Equal(autoRotation, bmp.GetPixel(width - 10, 10).B > 200)
            End Using
        Finally
            cAPIFunctions.DeleteObject(hBitmap)
            ' Resetting the shared flag means later tests start without auto-rotation.
            cPublicVar.m_FlagPicAutoRotation = False
        End Try
    End Sub

End Class
