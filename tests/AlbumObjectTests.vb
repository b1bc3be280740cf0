Imports IxvoRia

' Rules that showing a page rests on: which pictures have objects (blank frames, printing), the
' order objects are drawn in, the size of a picture frame that object coordinates refer to, and
' where a background board sits on its photo.
Public Class AlbumObjectTests

    <Fact>
    Public Sub IsObjectExists_CountsObjectsPerLayerButNotGuideLinesOrPicturesPastTheArrays()
        cAlbumObjectArray.ResetAlbumTotalObject(3)
        cAlbumObjectArray.RectArray(0, 2) = 1
        cAlbumObjectArray.AddLineArray(0, 3) = 1

        Assert.True(cAlbumObjectDraw.IsObjectExists(0, 2))
        Assert.False(cAlbumObjectDraw.IsObjectExists(1, 2))    ' the mini-drawing layer is separate
        Assert.False(cAlbumObjectDraw.IsObjectExists(0, 3))    ' guide lines alone are no objects
        Assert.False(cAlbumObjectDraw.IsObjectExists(0, 4))    ' a picture on a page past the album
    End Sub

    <Fact>
    Public Sub MakeObjectDrawOrder_SortsAllKindsByZorderAndDropsZordersPastTheTable()
        cAlbumObjectArray.ResetAlbumTotalObject(2)
        ' picture 2: two lines, a rectangle and a text box with Zorders 2, 1, 3 and 5
        cAlbumObjectArray.LineArray(0, 2) = 2
        cAlbumObjectDraw.m_colLine(0).Add("1001", New cLine With {.Zorder = 2})
        cAlbumObjectDraw.m_colLine(0).Add("1002", New cLine With {.Zorder = 1})
        cAlbumObjectArray.RectArray(0, 2) = 1
        cAlbumObjectDraw.m_colRect(0).Add("1001", New cRect With {.Zorder = 3})
        cAlbumObjectArray.YokoTextBoxArray(0, 2) = 1
        cAlbumObjectDraw.m_colYokoTextBox(0).Add("1001", New cTextBox With {.Zorder = 5})

        Assert.Equal(5, cAlbumObjectDraw.GetMaxZorder(0, 2))
        Assert.Equal(0, cAlbumObjectDraw.GetMaxZorder(0, 1))

        Dim Order(2) As Integer
        Dim Kind(2) As mObjectCommon.EnumObjectSelect
        cAlbumObjectDraw.MakeObjectDrawOrder(0, 2, Order, Kind)
        Assert.Equal(New Integer() {2, 1, 1}, Order)
        Assert.Equal(New mObjectCommon.EnumObjectSelect() {mObjectCommon.EnumObjectSelect.mm_Line, mObjectCommon.EnumObjectSelect.mm_Line, mObjectCommon.EnumObjectSelect.mm_Rect}, Kind)
    End Sub

    ' A4 upright (209 x 296 mm), margins 10 mm, 2 rows x 1 column, 6 mm between rows, photos 4:3.
    Private Sub SetOnePageLayout(ByVal FlagSideColumn As Boolean)
        ReDim cPublicVar.tmPageInfo(1)
        cPublicVar.m_TotalpageNum = 1
        cPublicVar.Lmargin(0) = 10 : cPublicVar.Rmargin(0) = 10
        cPublicVar.Umargin(0) = 10 : cPublicVar.Dmargin(0) = 10
        cPublicVar.CMillToPixelX = 4 : cPublicVar.CMillToPixelY = 4
        With cPublicVar.tmStyle(0, 0, 0)
            .tmTatenum = 2 : .tmYokonum = 1 : .tmPPV = 6 : .tmnRatio = 4 / 3
            .tmFlagHeader = False : .tmFlagFooter = False
            .tmFlagTitle = FlagSideColumn : .tmFlagComment = FlagSideColumn
            .tmPCH = 3 : .tmCommentMinW = 40 : .tmTitleH = 8
        End With
    End Sub

    <Fact>
    Public Sub GetAlbumPictureSize_FitsThePhotoRatioIntoRowAndColumn()
        Dim Size As SizeF
        ' (296 - 20 - 1 mm kept under a missing footer - 6) / 2 = 134.5 high, 179.33 wide
        SetOnePageLayout(False)
        cAlbumObjectDraw.GetAlbumPictureSize(1, Size, 0, False)
        Assert.Equal(134.5F, Size.Height, 3)
        Assert.Equal(179.333F, Size.Width, 2)
        ' a title and comment column beside the photo (3 + 40 mm) leaves 146 mm, so the width limits
        SetOnePageLayout(True)
        cAlbumObjectDraw.GetAlbumPictureSize(1, Size, 0, True)
        Assert.Equal(146 * 4, Size.Width, 2)
        Assert.Equal(109.5 * 4, Size.Height, 2)
    End Sub

    <Fact>
    Public Sub GetAlbumBKBoardLocation_PutsACornerBoardInsideThePhotoAndLeavesAFreeOneAlone()
        SetOnePageLayout(False)             ' frame 717 x 538 pixels; no photo file, so the photo fills it
        ReDim cPublicVar.PicArray(2)
        Dim Board As New cClipPic With {.FlagBKBoard = True, .PX1 = 30, .PY1 = 40, .pX2 = 130, .pY2 = 100}
        Board.m_cBKBoard = New cBKBoard With {.LocationIndex = mBKBoard.EnumLocationIndex.MM_RightDown, .LocationOffset = 5}
        Dim X1, Y1, X2, Y2 As Single

        Assert.True(mBKBoard.GetAlbumBKBoardLocation(1, Board, X1, Y1, X2, Y2, 10, 20, 0.5F, 0))
        ' 100 x 60 board, 5 mm (20 px) from the right and bottom edges: 597..697 x 458..518, halved, plus origin
        Assert.Equal(New Single() {308.5F, 249, 358.5F, 279}, New Single() {X1, Y1, X2, Y2})

        Board.m_cBKBoard.LocationIndex = mBKBoard.EnumLocationIndex.MM_Free
        Assert.False(mBKBoard.GetAlbumBKBoardLocation(1, Board, X1, Y1, X2, Y2, 10, 20, 0.5F, 0))
        Assert.Equal(308.5F, X1)
    End Sub

    ' A photo turned upside down by its EXIF Orientation 3 keeps its width and height, so with
    ' auto rotation a corner board sits where it sits on the upright photo.
    <Fact>
    Public Sub GetAlbumBKBoardLocation_AnUpsideDownPhotoKeepsItsSize()
        SetOnePageLayout(False)
        Dim dir = IO.Path.GetDirectoryName(MakeTestAlbum())
        Dim path = IO.Path.Combine(dir, "up.jpg")
        SavePicture(path, 800, 600, Color.Red)
        ' APP1 "Exif" after the JFIF APP0: a little-endian TIFF header and one IFD entry, Orientation 3
        Dim data As New List(Of Byte)(IO.File.ReadAllBytes(path))
        data.InsertRange(4 + data(4) * 256 + data(5), New Byte() {&HFF, &HE1, 0, 34, &H45, &H78, &H69, &H66, 0, 0, &H49, &H49, &H2A, 0, 8, 0, 0, 0,
                                                                  1, 0, &H12, 1, 3, 0, 1, 0, 0, 0, 3, 0, 0, 0, 0, 0, 0, 0})
        IO.File.WriteAllBytes(path, data.ToArray())
        cPublicVar.m_AlbumDataFolderPath = dir & "\"
        cPublicVar.PicArray = {"", "up.jpg"}
        cPicSizeRate.m_PicSizeRates = {cPicSizeRate.EnumPicSizeRate.mm_Rate1, cPicSizeRate.EnumPicSizeRate.mm_Rate1}
        cPicSizeRate.m_PicAlignH = {mObjectCommon.nAlignH.mm_Center, mObjectCommon.nAlignH.mm_Center}
        cPicSizeRate.m_PicAlignV = {mObjectCommon.nAlignV.mm_vCenter, mObjectCommon.nAlignV.mm_vCenter}
        Dim Board As New cClipPic With {.FlagBKBoard = True, .PX1 = 30, .PY1 = 40, .pX2 = 130, .pY2 = 100}
        Board.m_cBKBoard = New cBKBoard With {.LocationIndex = mBKBoard.EnumLocationIndex.MM_RightDown, .LocationOffset = 5}
        Dim X1, Y1, X2, Y2 As Single
        cPublicVar.m_FlagPicAutoRotation = True
        Try
            Assert.True(mBKBoard.GetAlbumBKBoardLocation(1, Board, X1, Y1, X2, Y2, 0, 0, 1, 0))
        Finally
            cPublicVar.m_FlagPicAutoRotation = False
        End Try
        ' the 4:3 photo fills the 717 x 538 frame: 20 px in from its right edge
        Assert.Equal(597, X1, 0)
    End Sub

End Class
