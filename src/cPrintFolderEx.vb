' Builds one cover page for the 袋とじ layout on the preview form's XlsxReport1 grid, taking every
' setting from cPublicVar. It first sizes the grid to the page and margins: a side filler, an
' item-name column, a fixed 5-unit gap, a contents column and a second side filler, across 14
' equal rows. The contents width is narrowed when nothing would be left for the fillers. It then
' draws the outer frame, the title row and ten item/contents rows, and closes the page. For Excel
' save with page roll it adds a leading offset column or row and swaps the paper orientation. Text
' goes into cells, except with a decorative frame picture, where it is drawn on cell canvases
' instead. m_CoverTotalCol and m_CoverTotalRow are written during layout and read at the end to
' place the break cell.
Option Strict Off
Option Explicit On

Imports stdole




Partial Module cPrintFolderEx

    Public mTate As Integer
    Public mYoko As Integer
    ''' <summary>
    ''' Count of grid rows the cover uses: 14, or 15 when a leading offset row is added. It is the
    ''' row index just below the layout and is used for the closing break cell.
    ''' </summary>
    Public m_CoverTotalRow As Integer
    ''' <summary>
    ''' Count of grid columns the cover uses: 5, or 6 when a leading offset column is added. It is
    ''' the column index just right of the layout.
    ''' </summary>
    Public m_CoverTotalCol As Integer
    Public m_GroupTitleTotalRow As Integer
    Public m_GroupTitleTotalCol As Integer
    ''' <summary>
    ''' Each of these four arrays has two elements, indexes 0 and 1, because a Visual Basic array
    ''' bound gives the upper index.
    ''' </summary>
    Public ColS(1) As Integer
    Public ColE(1) As Integer
    Public RowH(1) As Integer
    Public rowF(1) As Integer

    '=================================================================================
    'OBJ       : Cover袋とじ印刷
    '=================================================================================
    Private Sub PrintCoverDrawFor袋とじ(ByVal CP As cPrinterSetting.vbReportOutPut)

        ' Despite the comments, m_PointX and m_PointY are used as column and row indexes into
        ' XlsxReport1 and are advanced one cell at a time, not as drawing coordinates.
        Dim m_PointX As Integer         'Reportのx座標
        Dim m_picWidth As Integer           'PictureのWidth
        Dim m_PointY As Integer         'Reportのy座標
        Dim m_picHeight As Integer          'PictureのHeight
        ' mpicWidth is the width of the contents column, and itemWidth below is the width of the
        ' item-name column. Both are in the same report units as the page size and margins.
        Dim mpicWidth As Single         '水平方向
        Dim mpicHeight As Single            '垂直方向
        ' xx is the height of each of the 14 rows. Canvas drawing inside a cell uses it as the
        ' cell's bottom edge.
        Dim xx As Single
        Dim yy As Single
        Dim itemWidth As Single
        Dim itemHeight As Integer
        Dim mItem As Integer
        ' Both pictures come from cPrintAttr.MakeCoverPicture and are handed to DeleteCoverPicture
        ' right after they are drawn.
        Dim mFramePicture As stdole.IDispatch
        Dim mLogoPicture As stdole.IDispatch
        Dim mLogoWidth As Single
        Dim mLogoHeight As Single
        ' These two values are passed to MakeCoverPicture. The logo height is derived from their
        ' ratio after that call.
        Dim mPicWidthAdj As Integer
        Dim mPicHeightAdj As Integer


        Dim mBlue As Integer
        Dim mGreen As Integer
        Dim mRed As Integer
        Dim mColor As Integer        '色
        Dim mBold As Integer            '太さ
        ' mShape, mBold, mColor and mArrowType are set once below. They are passed to
        ' Canvas.LineTo for the underlines drawn in decorative mode.
        Dim mShape As XlsxReport.XLSX_SHAPELINESTYLE           '種類
        Dim mArrowType As XlsxReport.XLSX_ARROWTYPE     '矢印
        Dim mFontStyle As XlsxReport.XLSX_FONTSTYLE
        Dim mUline As Integer       'アンダーライン有効

        Dim mFontSize As Single         'フォントサイズ
        Dim mFontBold As Boolean
        Dim mItemAlign As Integer
        Dim mContentsAlign As Integer
        Dim mHorz As XlsxReport.XLSX_POSHORZ
        Dim mVert As XlsxReport.XLSX_POSVERT

        Dim mTarget As String
        Dim mResult As String
        Dim mFlag As Integer
        Dim mUnderLineFlag As Integer
        Dim cnt As Integer

        Dim j As Integer
        Dim m_BasePointX As Integer
        Dim m_BasePointY As Integer

        ' m_TateSize and mMaxPageSize are first passed to GetAlbumFolderPaperSizeEx and are then
        ' used as the page height and width for all sizing below.
        Dim m_TateSize As Single    '一部品欄の縦方向のサイズ

        Dim mMaxPageSize As Single  '封筒幅

        Dim i As Integer

        Dim mColor2 As Integer        '色
        ' mColor2 (black) is the text colour passed to every Canvas.TextOut2 call.
        mColor2 = RGB(0, 0, 0)
        mShape = 1
        mBold = 0
        mColor = RGB(0, 0, 0)
        mArrowType = 0

        ' When true, text and underlines are drawn on cell canvases over the frame picture instead
        ' of being written as cell strings and cell borders.
        Dim vFlagDecorative As Boolean = False

        Dim mFlagOverFit As Integer

        ' Decorative mode needs all three: output other than Excel save, outer line index 0, and
        ' the decorative frame kind. Excel save therefore always writes plain cell text and draws
        ' no frame picture.
        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.CoverOuterLineIndex = 0 And cPublicVar.m_CoverFrameKind = EnumFrameKind.MM_DecorativeFrame Then
            vFlagDecorative = True
        End If

        ' Orientation 0 is portrait and 1 is landscape, as the 縦/横 branches further down treat
        ' them.
        Dim vOrientation As Integer = cPublicVar.FlagCoverPrintOrientation

        '用紙枠デフォルトの設定
        Call GetAlbumFolderPaperSizeEx(cPublicVar.m_FlagPaperSize, vOrientation, mMaxPageSize, m_TateSize, True)

        Dim vLeft As Integer
        Dim vRight As Integer
        Dim vTop As Integer
        Dim vBottom As Integer

        Dim vExLeft As Integer
        Dim vExRight As Integer
        Dim vExTop As Integer
        Dim vExBottom As Integer

        ' Picks the margin table index for SetVBReportExcel2007FolderMargin. Paper size 1 gives 0
        ' or 1 and paper size 2 gives 6 or 7, by orientation. Any other paper size leaves j at its
        ' default 0.
        Select Case cPublicVar.m_FlagPaperSize
            Case 1
                If vOrientation = 0 Then
                    j = 0
                Else
                    j = 1
                End If

            Case 2
                If vOrientation = 0 Then
                    j = 6
                Else
                    j = 7
                End If

        End Select

        ' vLeft, vRight, vTop and vBottom are passed in here before being used, so the margins
        ' applied below are whatever this call leaves in them.
        Call SetVBReportExcel2007FolderMargin(j, vLeft, vRight, vTop, vBottom)


        ' The contents width is (index + 5) × 10 and the item width is (index + 1) × 10. For
        ' example, contents index 60 gives 650 and item index 19 gives 200.
        mpicWidth = (cPublicVar.CoverContentsWidthIndex + 5) * 10       '商品名称

        itemWidth = (cPublicVar.CoverItemWidthIndex + 1) * 10               '項目名称

        '余りがない場合はラベル幅を調整する
        Dim m_Width As Single

        ' m_Width is what remains for each side filler after the item column, the 5-unit gap, the
        ' contents column and both margins. With page 1000, margins 100 each, item 200 and
        ' contents 650, it is (1000-200-5-650-200)/2 = -27.5, so the narrowing loop runs.
        m_Width = (mMaxPageSize - itemWidth - 5 - mpicWidth - vLeft - vRight) / 2
        If m_Width < 1 Then
            ' Steps the contents index down until each filler gets at least 1 unit. In the
            ' example, index 54 gives width 590 and (595-590)/2 = 2.5, so 54 is written back to
            ' cPublicVar and later calls start from it. If the index is already below 5 the loop
            ' does not run. If no index fits, mpicWidth ends at 100 and the stored index is
            ' unchanged.
            For i = cPublicVar.CoverContentsWidthIndex To 5 Step -1
                mpicWidth = (i + 5) * 10
                If (mMaxPageSize - itemWidth - 5 - mpicWidth - vLeft - vRight) / 2 >= 1 Then
                    cPublicVar.CoverContentsWidthIndex = i
                    Exit For
                End If
            Next
        End If

        ' The page is divided into this fixed number of equal rows: row base+1 holds the title and
        ' rows base+3 to base+12 hold the ten items.
        mItem = 14

        With cPrinterSetting.PrintPreviewForm.XlsxReport1
            'ページ設定
            Call SetVBReportExcelFolderPaperSize(cPublicVar.m_FlagPaperSize, vOrientation)

            ' Fit scale mode is set per the existing note that no print magnification is used.
            .Option.ScaleMode = XlsxReport.XLSX_SCALEMODE.XlsxScaleFit                      '印刷時に倍率を使わない

            ' Normal output applies the table margins directly. Excel save with page roll instead
            ' shrinks one margin pair, and the difference is rebuilt below as a leading column or
            ' row.
            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not cPublicVar.m_FlagPageRollExcelSave Then
                If vOrientation = 0 Then
                    .Page.Attr.Margin(vLeft, vLeft, vTop, vBottom)
                Else
                    .Page.Attr.Margin(vLeft, vRight, vTop, vTop)
                End If
            Else
                '出力倍率
                If vOrientation = 0 Then
                    ' Portrait: the left margin becomes the smaller of left and right and the
                    ' right margin becomes 0. The gap |vLeft-vRight| is given to the extra leading
                    ' column.
                    If vLeft >= vRight Then
                        vExLeft = vRight
                    Else
                        vExLeft = vLeft
                    End If
                    vExRight = 0
                    vExTop = vTop
                    vExBottom = vBottom

                    .Page.Attr.Margin(vExLeft, vExRight, vExTop, vExBottom)
                Else
                    ' Landscape: the top margin becomes the smaller of top and bottom and the
                    ' bottom margin becomes 0. The gap |vTop-vBottom| is given to the extra
                    ' leading row.
                    If vTop >= vBottom Then
                        vExTop = vBottom
                    Else
                        vExTop = vTop
                    End If

                    vExBottom = 0
                    vExLeft = vLeft
                    vExRight = vRight

                    .Page.Attr.Margin(vExLeft, vExRight, vExTop, vExBottom)
                End If
            End If

            .Option.ViewCaption = "印刷プレビュー "
            .Option.ViewSaveButtonHide = True
            .Option.DspMarginArea = True    'Margin表示
            .Option.ViewZoom = XlsxReport.XLSX_ZOOMMODE.XlsxZoomBest


            '=============================================================
            Dim m_Height As Single

            ' Recomputed so the fillers use mpicWidth as the narrowing loop may have reduced it.
            m_Width = (mMaxPageSize - itemWidth - 5 - mpicWidth - vLeft - vRight) / 2
            ' The row height is the printable height split into 14. For example, a page height of
            ' 2800 with top and bottom margins of 100 gives 2600/14 ≈ 185.7.
            xx = (m_TateSize - vTop - vBottom) / mItem

            m_PointX = 0            'カラム幅
            m_BasePointX = 0


            If vOrientation = 0 Then
                'セルの幅
                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave Then
                    ' The offset column is only added for Excel save with page roll in portrait.
                    ' It shifts every layout column right by one through m_BasePointX, and its
                    ' width is not truncated by Int like the others.
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, 0, m_PointX, 0).ColWidth = Math.Abs(vLeft - vRight) / cPrintPreviewEx.ColPoint
                    m_PointX = m_PointX + 1
                    m_BasePointX = 1
                End If
            End If

            ' Layout columns in order: left filler, item name, 5-unit gap, contents, right filler.
            ' Widths are converted with cPrintPreviewEx.ColPoint and truncated by Int.
            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, 0, m_PointX, 0).ColWidth = Int(m_Width / cPrintPreviewEx.ColPoint)
            m_PointX = m_PointX + 1

            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, 0, m_PointX, 0).ColWidth = Int(itemWidth / cPrintPreviewEx.ColPoint)
            m_PointX = m_PointX + 1

            ' This fixed gap column sits between item names and contents. The merged title cell
            ' spans the item, gap and contents columns.
            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, 0, m_PointX, 0).ColWidth = Int(5 / cPrintPreviewEx.ColPoint)
            m_PointX = m_PointX + 1


            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, 0, m_PointX, 0).ColWidth = Int(mpicWidth / cPrintPreviewEx.ColPoint)
            m_PointX = m_PointX + 1

            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, 0, m_PointX, 0).ColWidth = Int(m_Width / cPrintPreviewEx.ColPoint)

            ' m_PointX is the index of the right filler here, so adding 1 gives the used column
            ' count: 5 normally, 6 with the offset column.
            m_CoverTotalCol = m_PointX + 1

            'セルの高さ
            m_PointY = 0            '行幅
            m_BasePointY = 0

            If vOrientation = 1 Then
                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave Then
                    ' The offset row is only added for Excel save with page roll in landscape. It
                    ' pushes every layout row down by one through m_BasePointY.
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(0, m_PointY, 0, m_PointY).RowHeight = Math.Abs(vTop - vBottom) / 0.325
                    m_PointY = m_PointY + 1
                    m_BasePointY = 1
                End If
            End If

            For i = 0 To mItem - 1
                ' Each of the 14 rows gets the same height. The row height is xx divided by the
                ' same 0.325 factor used for the offset row.
                cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(0, m_PointY, 0, m_PointY).RowHeight = xx / 0.325
                m_PointY = m_PointY + 1
            Next

            ' After the loop m_PointY is one past the last row: 14, or 15 with the offset row.
            m_CoverTotalRow = m_PointY

            ' The row count passed here includes the offset row, so it matches m_CoverTotalRow.
            Call cPrinterSetting.PrintPreviewForm.XlsxReport1.Page.Start(1, mItem + m_BasePointY)

            '枠の出力===============================================================================
            If cPublicVar.CoverOuterLineIndex = 0 Then
                ' The frame is drawn only when the outer line index is 0. The frame kind then
                ' chooses between a decorative picture and ruled borders.
                If cPublicVar.m_CoverFrameKind = EnumFrameKind.MM_DecorativeFrame Then
                    '飾り枠対応

                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then

                        'ファイル名の抽出()
                        mTarget = cAlbum1.GetDecorativeFrameFilePath()

                        ' The frame picture is skipped for Excel save. If MakeCoverPicture returns
                        ' Nothing, no frame is drawn and the page still gets its text.
                        mFramePicture = cPrintAttr.MakeCoverPicture(mTarget, mPicWidthAdj, mPicHeightAdj, True)

                        If mFramePicture IsNot Nothing Then
                            ' The picture is anchored at the first layout cell and stretched over
                            ' the printable area: page width minus both side margins by page
                            ' height minus top and bottom margins.
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_BasePointX, m_BasePointY, m_BasePointX, m_BasePointY).Canvas.Draw(mFramePicture, 0, 0, mMaxPageSize - vLeft - vRight, m_TateSize - vTop - vBottom, True)
                            Call cPrintAttr.DeleteCoverPicture(mFramePicture)
                        End If

                    End If
                Else
                    If cPublicVar.CoverOuterLineBoldIndex = 0 Then
                        ' The box covers the five layout columns and all 14 rows from the base
                        ' cell. Bold index 0 gives 1.5 lines with an extra bottom line, and any
                        ' other value gives a single 1.0 box.
                        cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_BasePointX, m_BasePointY, m_BasePointX + 4, m_BasePointY + mItem - 1).Attr.Box(XlsxReport.XLSX_BORDERSTYLE.BD_RGB1P5, , CType(&H80000008, XlsxReport.XLSX_COLOR))                       '表の罫線
                        cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_BasePointX, m_BasePointY, m_BasePointX + 4, m_BasePointY + mItem - 1).Attr.LineBottom(XlsxReport.XLSX_BORDERSTYLE.BD_RGB1P5)
                    Else
                        cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_BasePointX, m_BasePointY, m_BasePointX + 4, m_BasePointY + mItem - 1).Attr.Box(XlsxReport.XLSX_BORDERSTYLE.BD_RGB1P0, , CType(&H80000008, XlsxReport.XLSX_COLOR))                       '表の罫線
                    End If
                End If


            End If
            '=======================================================================================
            '品名
            m_PointX = m_BasePointX + 1
            m_PointY = m_BasePointY + 1

            ' The title cell is merged over the item, gap and contents columns in row base+1. Row
            ' base+2 is left empty.
            .Pos(m_PointX, m_PointY, m_PointX + 2, m_PointY).Attr.Joint = True

            .Pos(m_PointX, m_PointY, m_PointX + 2, m_PointY).Attr.FontName = mFontName.GetFontNameArray(cPublicVar.CoverTitleFontNameIndex)        'フォント名
            .Pos(m_PointX, m_PointY, m_PointX + 2, m_PointY).Attr.FontPoint = cDrawPicture.retFontSize(cPublicVar.CoverTitleFontSizeIndex)     'フォントサイズ

            ' Bold index 0 means normal weight. The style is also kept in mFontStyle for canvas
            ' drawing in decorative mode.
            If cPublicVar.CoverTitleFontBoldIndex = 0 Then
                .Pos(m_PointX, m_PointY, m_PointX + 2, m_PointY).Attr.FontStyle = XlsxReport.XLSX_FONTSTYLE.XlsxFontNomal
                mFontStyle = XlsxReport.XLSX_FONTSTYLE.XlsxFontNomal
            Else
                .Pos(m_PointX, m_PointY, m_PointX + 2, m_PointY).Attr.FontStyle = XlsxReport.XLSX_FONTSTYLE.XlsxFontBold                                  '太字
                mFontStyle = XlsxReport.XLSX_FONTSTYLE.XlsxFontBold
            End If

            ' For the title, underline index 0 means underlined, the opposite sense to the bold
            ' index. The value is copied to mUnderLineFlag for TextOut2.
            If cPublicVar.CoverTitleUnderLineIndex = 0 Then
                .Pos(m_PointX, m_PointY, m_PointX + 2, m_PointY).Attr.FontULine = XlsxReport.XLSX_FONTULINE.FontLine                                      '下線
                mUnderLineFlag = XlsxReport.XLSX_FONTULINE.FontLine
            Else
                .Pos(m_PointX, m_PointY, m_PointX + 2, m_PointY).Attr.FontULine = XlsxReport.XLSX_FONTULINE.FontNoLine    '下線
                mUnderLineFlag = XlsxReport.XLSX_FONTULINE.FontNoLine
            End If

            .Pos(m_PointX, m_PointY, m_PointX + 2, m_PointY).Attr.PosHorz = XlsxReport.XLSX_POSHORZ.XlsxPosCenter                 '項目中央
            .Pos(m_PointX, m_PointY, m_PointX + 2, m_PointY).Attr.PosVert = XlsxReport.XLSX_POSVERT.XlsxPosMIDDLE

            If vFlagDecorative = False Then
                cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Str = cPublicVar.CoverTitleCandidates(cPublicVar.CoverTitleIndex)        '品名
            Else

                ' In decorative mode the text rectangle is the merged width itemWidth+5+mpicWidth
                ' by one row height, centred both ways.
                cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Canvas.TextRect(0, 0, itemWidth + 5 + mpicWidth, xx, XlsxReport.XLSX_POSHORZ.XlsxPosCenter, XlsxReport.XLSX_POSVERT.XlsxPosMIDDLE, XlsxReport.XLSX_POSTURN.XlsxPostureHole, True)
                cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Canvas.TextOut2(cPublicVar.CoverTitleCandidates(cPublicVar.CoverTitleIndex), mFontName.GetFontNameArray(cPublicVar.CoverTitleFontNameIndex), cDrawPicture.retFontSize(cPublicVar.CoverTitleFontSizeIndex), mFontStyle, mUnderLineFlag, mColor2)
            End If

            '項目品名==================================================================
            mFontSize = cDrawPicture.retFontSize(cPublicVar.CoverItemFontSizeIndex)             'フォントサイズ
            ' Item names start two rows below the title, at row base+3 in column base+1, and fill
            ' rows base+3 to base+12.
            m_PointY = m_BasePointY + 3
            m_PointX = m_BasePointX + 1
            '商品名
            For i = 0 To 9

                cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.FontName = mFontName.GetFontNameArray(cPublicVar.CoverItemFontNameIndex)     'フォント名
                cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.FontPoint = mFontSize                 'フォントサイズ

                If cPublicVar.CoverItemFontBoldIndex = 0 Then
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.FontStyle = XlsxReport.XLSX_FONTSTYLE.XlsxFontNomal
                    mFontStyle = XlsxReport.XLSX_FONTSTYLE.XlsxFontNomal
                Else
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.FontStyle = XlsxReport.XLSX_FONTSTYLE.XlsxFontBold      '太字
                    mFontStyle = XlsxReport.XLSX_FONTSTYLE.XlsxFontBold
                End If

                cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.PosVert = XlsxReport.XLSX_POSVERT.XlsxPosMIDDLE
                mVert = XlsxReport.XLSX_POSVERT.XlsxPosMIDDLE

                ' Alignment index 0 gives justify, 1 centre and 2 right. Any other value sets no
                ' horizontal position, and mHorz keeps its value from the previous row, or 0 on
                ' the first.
                Select Case cPublicVar.CoverItemAlignIndex                   '配置
                    Case 0                  '均等
                        cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.PosHorz = XlsxReport.XLSX_POSHORZ.XlsxPosJustify
                        mHorz = XlsxReport.XLSX_POSHORZ.XlsxPosJustify
                    Case 1                  '中央
                        cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.PosHorz = XlsxReport.XLSX_POSHORZ.XlsxPosCenter
                        mHorz = XlsxReport.XLSX_POSHORZ.XlsxPosCenter
                    Case 2                  '右寄せ
                        cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.PosHorz = XlsxReport.XLSX_POSHORZ.XlsxPosRight
                        mHorz = XlsxReport.XLSX_POSHORZ.XlsxPosRight
                    Case 3                  '自動
                        ' Auto mode uses horizontal position 27 when chkMoji returns true for the
                        ' item text, and centre otherwise.
                        If cAlbum2.chkMoji(cPublicVar.CoverItemCandidates(cPublicVar.CoverItemIndex(i))) Then                   '文字有り
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.PosHorz = CType(27, XlsxReport.XLSX_POSHORZ)
                            mHorz = CType(27, XlsxReport.XLSX_POSHORZ)
                        Else
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.PosHorz = XlsxReport.XLSX_POSHORZ.XlsxPosCenter
                            mHorz = XlsxReport.XLSX_POSHORZ.XlsxPosCenter
                        End If
                End Select


                ' Reset for every item so canvas text is never drawn with a font underline.
                ' Underlines in decorative mode are drawn as lines instead, and this 0 is still in
                ' effect for the contents loop.
                mUnderLineFlag = 0
                ' Hidden items get no border and an empty string. For shown items, a cell
                ' underline is drawn only when the item kind is not 1 (the logo) and the underline
                ' index is 0.
                If cPublicVar.FlagCoverShowCheck(i) = True Then
                    If vFlagDecorative = False Then
                        '下線
                        If cPublicVar.CoverItemIndex(i) <> 1 And cPublicVar.CoverItemUnderLineIndex = 0 Then

                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.LineBottom(XlsxReport.XLSX_BORDERSTYLE.BD_RGB1P5)

                        Else
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.LineBottom(XlsxReport.XLSX_BORDERSTYLE.BD_NoBoard) '下線
                        End If
                    Else

                        ' In decorative mode the underline is a canvas line along the cell's
                        ' bottom edge, from (0, xx) to (itemWidth, xx).
                        If cPublicVar.CoverItemIndex(i) <> 1 And cPublicVar.CoverItemUnderLineIndex = 0 Then
                            mBold = 0

                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Canvas.MoveTo(0, xx, XlsxReport.XLSX_ARROWTYPE.XlsxArrowNone)     '始点
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Canvas.LineTo(itemWidth, xx, mShape, mBold, mColor, , mArrowType)      '終点

                        End If

                    End If


                    ' Item kind 0 writes an empty cell, kind 1 draws the logo picture, and any
                    ' other kind writes the candidate text chosen by that kind.
                    If cPublicVar.CoverItemIndex(i) = 0 Then
                        cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Str = ""

                    ElseIf cPublicVar.CoverItemIndex(i) = 1 Then                                '素材
                        '素材(いらすとや）

                        'ファイル名の抽出()
                        mTarget = cAlbum1.GetCoverLogoFilePath()

                        mLogoPicture = cPrintAttr.MakeCoverPicture(mTarget, mPicWidthAdj, mPicHeightAdj, False)

                        If mLogoPicture IsNot Nothing Then

                            ' The logo width is the setting × 10. A setting of 5 gives 50,
                            ' matching the existing 5mm note.
                            mLogoWidth = cPublicVar.m_CoverLogoWidth * 10               '5mm

                            ' The height keeps the ratio mPicHeightAdj:mPicWidthAdj. For example,
                            ' a width of 50 with values 400 and 200 gives 50 × 200 / 400 = 25.
                            mLogoHeight = mLogoWidth * mPicHeightAdj / mPicWidthAdj

                            ' The logo is drawn on the column 0 cell of the item row. It is
                            ' centred across the printable width at x = (page width - margins -
                            ' logo width)/2 and sits on the row's bottom edge at y = xx - logo
                            ' height.
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(0, m_PointY, 0, m_PointY).Canvas.Draw(mLogoPicture, (mMaxPageSize - vLeft - vRight - mLogoWidth) / 2, xx - mLogoHeight, mLogoWidth, mLogoHeight, False)
                            Call cPrintAttr.DeleteCoverPicture(mLogoPicture)

                        End If

                    Else            '通常文字

                        ' Plain mode writes the text into the cell. Decorative mode draws it on
                        ' the canvas in a rectangle the size of the item cell, using the alignment
                        ' chosen above.
                        If vFlagDecorative = False Then
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Str = cPublicVar.CoverItemCandidates(cPublicVar.CoverItemIndex(i))
                        Else
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Canvas.TextRect(0, 0, itemWidth, xx, mHorz, mVert, XlsxReport.XLSX_POSTURN.XlsxPostureHole, True)
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Canvas.TextOut2(cPublicVar.CoverItemCandidates(cPublicVar.CoverItemIndex(i)), mFontName.GetFontNameArray(cPublicVar.CoverItemFontNameIndex), mFontSize, mFontStyle, mUnderLineFlag, mColor2)

                        End If
                    End If
                Else
                    ' A hidden item still clears its border and text, so the cell shows nothing.
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.LineBottom(XlsxReport.XLSX_BORDERSTYLE.BD_NoBoard)
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Str = ""
                End If

                m_PointY = m_PointY + 1
            Next
            '項目内容==================================================================
            mFontSize = cDrawPicture.retFontSize(cPublicVar.CoverContentsFontSizeIndex)             'フォントサイズ
            ' Contents use the same rows as the item names, base+3 to base+12, in column base+3
            ' after the gap column.
            m_PointY = m_BasePointY + 3
            m_PointX = m_BasePointX + 3
            For i = 0 To 9

                ' Contents cells wrap so longer text stays inside the contents width.
                cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.OverReturn = True           '折り返し

                cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.FontName = mFontName.GetFontNameArray(cPublicVar.CoverContentsFontNameIndex)     'フォント名
                cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.FontPoint = mFontSize                 'フォントサイズ

                If cPublicVar.CoverContentsFontBoldIndex = 0 Then
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.FontStyle = XlsxReport.XLSX_FONTSTYLE.XlsxFontNomal
                    mFontStyle = XlsxReport.XLSX_FONTSTYLE.XlsxFontNomal
                Else
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.FontStyle = XlsxReport.XLSX_FONTSTYLE.XlsxFontBold      '太字
                    mFontStyle = XlsxReport.XLSX_FONTSTYLE.XlsxFontBold
                End If

                cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.PosVert = XlsxReport.XLSX_POSVERT.XlsxPosMIDDLE
                mVert = XlsxReport.XLSX_POSVERT.XlsxPosMIDDLE


                ' Contents support only justify (0) and centre (1). Any other index leaves the
                ' horizontal position unset.
                Select Case cPublicVar.CoverContentsAlignIndex                   '配置
                    Case 0                  '均等
                        cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.PosHorz = XlsxReport.XLSX_POSHORZ.XlsxPosJustify
                        mHorz = XlsxReport.XLSX_POSHORZ.XlsxPosJustify
                    Case 1                  '中央
                        cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.PosHorz = XlsxReport.XLSX_POSHORZ.XlsxPosCenter
                        mHorz = XlsxReport.XLSX_POSHORZ.XlsxPosCenter
                End Select

                If cPublicVar.FlagCoverShowCheck(i) = True Then

                    If vFlagDecorative = False Then
                        '下線
                        If cPublicVar.CoverItemIndex(i) <> 1 And cPublicVar.CoverContentsUnderLineIndex = 0 Then

                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.LineBottom(XlsxReport.XLSX_BORDERSTYLE.BD_RGB1P5)

                        Else
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.LineBottom(XlsxReport.XLSX_BORDERSTYLE.BD_NoBoard) '下線
                        End If
                    Else

                        ' Same rule as the item names, but using the contents underline index and
                        ' a line the full contents width.
                        If cPublicVar.CoverItemIndex(i) <> 1 And cPublicVar.CoverContentsUnderLineIndex = 0 Then
                            mBold = 0

                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Canvas.MoveTo(0, xx, XlsxReport.XLSX_ARROWTYPE.XlsxArrowNone)     '始点
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Canvas.LineTo(mpicWidth, xx, mShape, mBold, mColor, , mArrowType)      '終点

                        End If

                    End If

                    ' For kind 1 the contents cell is left as it is, because the logo drawn from
                    ' the item loop spans the row.
                    If cPublicVar.CoverItemIndex(i) = 0 Then
                        cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Str = ""
                    ElseIf cPublicVar.CoverItemIndex(i) = 1 Then                                '素材
                        '素材(いらすとや）

                    Else            '通常文字

                        If vFlagDecorative = False Then
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Str = cPublicVar.CoverContents(i)
                        Else
                            ' TextOut2 receives mUnderLineFlag, which is still 0 from the item
                            ' loop, so contents text is never font-underlined on the canvas.
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Canvas.TextRect(0, 0, mpicWidth, xx, mHorz, mVert, XlsxReport.XLSX_POSTURN.XlsxPostureHole, True)
                            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Canvas.TextOut2(cPublicVar.CoverContents(i), mFontName.GetFontNameArray(cPublicVar.CoverContentsFontNameIndex), mFontSize, mFontStyle, mUnderLineFlag, mColor2)

                        End If

                    End If
                Else
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Attr.LineBottom(XlsxReport.XLSX_BORDERSTYLE.BD_NoBoard)
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX, m_PointY, m_PointX, m_PointY).Str = ""


                End If


                m_PointY = m_PointY + 1
            Next

            ' In portrait printing or preview with page roll, a single space is written at row 0,
            ' two columns right of the contents. With no offset column that is column 5, the same
            ' column as m_CoverTotalCol.
            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                If cPrinterSetting.m_FlagPageRoll = True Then
                    If vOrientation = 0 Then            '縦
                        cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m_PointX + 2, 0, m_PointX + 2, 0).Str = Space(1)
                    End If
                End If
            End If


            ' Closes the cover page with everything placed above.
            Call cPrinterSetting.PrintPreviewForm.XlsxReport1.Page.Next(True)
            '＝Next====================================================

            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then


                ' In landscape printing or preview with page roll, a second page of mItem rows is
                ' opened, holding only a space in its first cell, so a page break follows the
                ' cover.
                If cPrinterSetting.m_FlagPageRoll = True Then
                    If vOrientation = 1 Then            '横の場合
                        '改ページさせる
                        Call cPrinterSetting.PrintPreviewForm.XlsxReport1.Page.Start(1, mItem)

                        cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(0, 0, 0, 0).Str = Space(1)
                        Call cPrinterSetting.PrintPreviewForm.XlsxReport1.Page.Next(True)
                    End If
                End If
            End If



            ' This condition matches the one under which the vEx margins were computed, so they
            ' are always set when reapplied here.
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True Then

                '用紙方向をエクセル出力で縦になっていたときは横を縦にする
                cPrinterSetting.PrintPreviewForm.XlsxReport1.Page.Attr.PageOrder = 1                '右下がりに印刷
                If vOrientation = 0 Then
                    ' The paper orientation is swapped for the Excel file. A portrait layout is
                    ' saved with the orientation value 2 and a landscape one with 0, both on A4,
                    ' and the shrunken margins are reused.
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Page.Attr.Size(CType(2, XlsxReport.XLSX_ORIENTATION), , XlsxReport.XLSX_PAPERSIZE.XlsxA4)      '横
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Page.Attr.Margin(vExLeft, vExRight, vExTop, vExBottom)
                Else
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Page.Attr.Size(CType(0, XlsxReport.XLSX_ORIENTATION), , XlsxReport.XLSX_PAPERSIZE.XlsxA4)      '縦
                    cPrinterSetting.PrintPreviewForm.XlsxReport1.Page.Attr.Margin(vExLeft, vExRight, vExTop, vExBottom)
                End If


            End If

            '======================================================================================


            .Option.OverFit = True      '指定された行数に収まらない時、外を指定された印刷範囲とする
            ' The break is placed on the cell just past the last used column and row: (5,14)
            ' normally, (6,14) with the offset column and (5,15) with the offset row.
            .Pos(m_CoverTotalCol, m_CoverTotalRow, m_CoverTotalCol, m_CoverTotalRow).Break = True

        End With
    End Sub
End Module
