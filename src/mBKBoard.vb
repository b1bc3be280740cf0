' 素材板（写真に重ねる黒板）：書式の構造体と列挙、登録スタイル（レイアウト構造体設定ブロックで読み書き）、写真上の配置
Module mBKBoard

    ' 配置（MM_Free = 自由配置、ほかは写真の四隅）
    Public Enum EnumLocationIndex
        ''' <summary>
        ''' GetAlbumBKBoardLocation returns False for MM_Free, so the caller's coordinates are left
        ''' as they are. The other four values each pick one corner of the photo.
        ''' </summary>
        MM_Free = 0
        MM_LeftUp = 1
        MM_RightUp = 2
        MM_LeftDown = 3
        ''' <summary>
        ''' For the corner values, MM_LeftUp and MM_LeftDown measure from the left edge, and
        ''' MM_LeftUp and MM_RightUp measure from the top edge.
        ''' </summary>
        MM_RightDown = 4
    End Enum

    ' 項目の水平配置（均等割付あり）
    Public Enum BKAlignH
        MM_Left = 0
        MM_Right = 1
        MM_Center = 2
        MM_Distributed = 3
    End Enum

    ' 素材板の形（比率・幅・色・線・影・配置）
    Public Structure BKBoardStyle
        Dim tmRatioIndex As Integer
        Dim tmWidthIndex As Integer
        Dim tmBackColorIndex As Integer
        Dim tmLineColorIndex As Integer
        Dim tmOuterLineWeightIndex As Integer
        Dim tmInnerLineWeightIndex As Integer
        Dim tmAddShade As Boolean
        Dim tmShadeLocationIndex As EnumLocationIndex
        Dim tmLocationIndex As EnumLocationIndex
        Dim tmLocationOffset As Integer         '写真の縁からの間隔（mm）
    End Structure

    ' 項目の文字
    Public Structure RowItemFont
        Dim tmFontName As Integer
        Dim tmFontBold As Boolean
        Dim tmFontSizeIndex As Integer
        Dim tmFontColorIndex As Integer
        Dim tmBKItemAlignH As BKAlignH
        Dim tmItem1Adjust As Integer
        Dim tmItem2Adjust As Integer
    End Structure

    ' 内容の文字
    Public Structure RowContentFont
        Dim tmFontName As Integer
        Dim tmFontBold As Boolean
        Dim tmFontSizeIndex As Integer
        Dim tmFontColorIndex As Integer
        Dim tmBKContentAlignH As mObjectCommon.nAlignH
    End Structure

    ' 登録スタイル 1 件（行は cBKBoard と同じ 7 行）
    Public Structure BKBoardStyleInfo
        Dim tmStyleName As String
        ''' <summary>
        ''' When CreateBKBoardStyleInfo builds these three row arrays, each has BKBoardRowNum
        ''' entries, indexed 0 to 6.
        ''' </summary>
        Dim tmRowDesign() As String
        Dim tmRowItem1ListString() As String
        Dim tmRowItem2ListString() As String
        Dim tmBKBoardStyle As BKBoardStyle
        Dim tmRowItemFont As RowItemFont
        Dim tmRowContentFont As RowContentFont
    End Structure

    ' 登録スタイルの数と行数。アルバムファイルは件数を持たないので、書いたときと同じ大きさでないと読めない
    Private Const BKBoardStyleNum As Integer = 10
    Private Const BKBoardRowNum As Integer = 7

    ''' <summary>
    ''' This array is Nothing until CreateBKBoardStyleInfo runs. After that it holds BKBoardStyleNum
    ''' entries, indexed 0 to 9.
    ''' </summary>
    Public m_BKBoardStyleInfo() As BKBoardStyleInfo

    ' 登録スタイルの配列を作る（名前・行は空）
    Public Sub CreateBKBoardStyleInfo()
        ' ReDim without Preserve drops any styles already held, so calling this again clears every
        ' registered style.
        ReDim m_BKBoardStyleInfo(BKBoardStyleNum - 1)
        For i As Integer = 0 To BKBoardStyleNum - 1
            With m_BKBoardStyleInfo(i)
                .tmStyleName = String.Empty
                ' Each call to EmptyRows makes a new array, so no two styles or row lists share
                ' one.
                .tmRowDesign = EmptyRows()
                .tmRowItem1ListString = EmptyRows()
                .tmRowItem2ListString = EmptyRows()
            End With
        Next
    End Sub

    Private Function EmptyRows() As String()
        ' The rows start as empty strings rather than Nothing.
        Dim Rows(BKBoardRowNum - 1) As String
        For j As Integer = 0 To BKBoardRowNum - 1
            Rows(j) = String.Empty
        Next
        Return Rows
    End Function

    ' 写真 PicNum の素材板 cObject（cClipPic）の位置。配置が四隅なら、写真枠（用紙 tmpFlagPaperSize）の中の写真の隅から
    ' LocationOffset 離して板の大きさのまま置き、左上・右下を Xorg / Yorg + ピクセル * Rate で返して True。
    ' 素材板でない、または自由配置なら False（座標は変えない）
    Public Function GetAlbumBKBoardLocation(ByVal PicNum As Integer, ByVal cObject As Object, ByRef SX1 As Single, ByRef SY1 As Single, _
            ByRef SX2 As Single, ByRef SY2 As Single, ByVal Xorg As Single, ByVal Yorg As Single, ByVal Rate As Single, ByVal tmpFlagPaperSize As Integer) As Boolean
        ' OrElse stops at the flag, so m_cBKBoard is not read for objects that are not boards.
        ' cObject is typed Object, so these members are resolved at run time.
        If Not cObject.FlagBKBoard OrElse cObject.m_cBKBoard Is Nothing Then Return False
        Dim Location As EnumLocationIndex = cObject.m_cBKBoard.LocationIndex
        If Location = EnumLocationIndex.MM_Free Then Return False

        Dim FrameSize As SizeF
        ' The frame size of the photo's page is used to find the rectangle the photo is aligned to
        ' inside that frame.
        cAlbumObjectDraw.GetAlbumPictureSize(cPageAttribute.GetPicPageNum(PicNum), FrameSize, tmpFlagPaperSize, True)
        Dim PicRect As RectangleF = cAlbum1.GetPicAlignedRect(PicNum, CInt(FrameSize.Width), CInt(FrameSize.Height))
        ' The board keeps its current size. Only its position is worked out.
        Dim W As Single = cObject.pX2 - cObject.PX1
        Dim H As Single = cObject.pY2 - cObject.PY1
        ' The offset in millimetres is converted to pixels separately for each axis.
        Dim OffsetX As Single = cObject.m_cBKBoard.LocationOffset * cPublicVar.CMillToPixelX
        Dim OffsetY As Single = cObject.m_cBKBoard.LocationOffset * cPublicVar.CMillToPixelY
        Dim L, T As Single
        If Location = EnumLocationIndex.MM_LeftUp OrElse Location = EnumLocationIndex.MM_LeftDown Then
            L = PicRect.Left + OffsetX
        Else
            ' For example, PicRect.Right = 500, an offset of 20 px and W = 100 give L = 380, so
            ' the board's right edge sits at 480.
            L = PicRect.Right - OffsetX - W
        End If
        If Location = EnumLocationIndex.MM_LeftUp OrElse Location = EnumLocationIndex.MM_RightUp Then
            T = PicRect.Top + OffsetY
        Else
            ' Bottom corners work the same way. The board's bottom edge ends OffsetY above the
            ' photo's bottom edge.
            T = PicRect.Bottom - OffsetY - H
        End If
        ' For example, Xorg = 10, Rate = 0.5 and L = 380 give SX1 = 200, and SX2 = 10 + 480 * 0.5
        ' = 250.
        SX1 = Xorg + L * Rate
        SY1 = Yorg + T * Rate
        SX2 = Xorg + (L + W) * Rate
        SY2 = Yorg + (T + H) * Rate
        Return True
    End Function

End Module
