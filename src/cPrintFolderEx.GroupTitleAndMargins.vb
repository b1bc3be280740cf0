' Lays out a group-title sheet in the shared XlsxReport1 preview control. The sheet is a grid of
' five equal columns per panel and a computed odd number of rows. It holds two title panels, side
' by side on a landscape page (tmTY = 0) or stacked on a portrait page (tmTY = 1), and gets the
' group name, an optional frame, margin cells and two page-number labels.
' PrintGroupTitleDrawFor袋とじ drives the layout. It calls SetUpperMarginAttr and SetLowerMarginAttr
' to format each panel's margin cells, and VBReportPageNumShowFor袋とじ to place the labels. The
' margins it picks for page-roll Excel saving are kept in cPrintPreviewEx.tmL/tmR/tmU/tmD so they
' can be applied again after Page.Next. CanCentering, IsPageBlank and IsAutoShapeExists form a
' separate check over album page contents, using cPageAttribute slot counts and
' cPublicVar.PicArray.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module cPrintFolderEx

    ''' <summary>
    ''' Builds the group-title sheet for Index in a fixed order: margins, column widths, row
    ''' heights, margin cells, page numbers, frame, title text, then page breaks. The order matters
    ''' because the margin helpers and the page breaks address cells by the column and row indices
    ''' set up earlier. PageNum and tmpTotalPageNum only feed the page-number labels.
    ''' </summary>
    Private Sub PrintGroupTitleDrawFor袋とじ(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal tmpTotalPageNum As Integer)
        Dim i As Integer
        Dim m_Width As Single
        Dim m_Height As Single
        Dim tmL As Integer
        Dim tmR As Integer
        Dim tmU As Integer
        Dim tmD As Integer
        '2005/11/09
        Dim tmTY As Integer
        Dim tmGroupTitleOnePicHeightMM As Single

        '外枠の太さ
        Dim tmOuterLineMargin As Integer
        ' The outer frame thickness of 5 is taken off the top and bottom page margins and is also
        ' the height of the thin border rows around each panel.
        tmOuterLineMargin = 5

        ' tmTY 0 gives a landscape page and 1 a portrait page, as the A4 sizes set near the end
        ' show; m_Width and m_Height come back from GetAlbumFolderPaperSizeEx for that
        ' orientation.
        tmTY = cPublicVar.m_GroupTitleFormatSetting.FlagGroupTilePrintOrientation
        Call GetAlbumFolderPaperSizeEx(cPublicVar.m_FlagPaperSize, tmTY, m_Width, m_Height, True)

        Dim tmFlagPaperSize As Integer

        ' Maps paper size and orientation to the code SetVBReportExcel2007FolderMargin takes: A3
        ' gives 0 or 1 and A4 gives 6 or 7. Any other size leaves the default 0, the same code as
        ' A3 landscape.
        Select Case cPublicVar.m_FlagPaperSize
            Case 1 'A3
                If tmTY = 0 Then
                    tmFlagPaperSize = 0
                Else
                    tmFlagPaperSize = 1
                End If
            Case 2 'A4
                If tmTY = 0 Then
                    tmFlagPaperSize = 6
                Else
                    tmFlagPaperSize = 7
                End If
        End Select

        Call SetVBReportExcel2007FolderMargin(tmFlagPaperSize, tmL, tmR, tmU, tmD)

        With cPrinterSetting.PrintPreviewForm.XlsxReport1

            Dim tmFlagFontStyle As System.Drawing.FontStyle
            Dim tmFontName As String
            Dim tmGraphics As System.Drawing.Graphics
            Dim tmFont As System.Drawing.Font
            Dim k As Integer
            Dim dPageWidth As Integer
            Dim dPageHeight As Integer
            Dim tmAryY As Integer
            Dim tmAryYFolder As Integer
            Dim tmTYFolder As Integer
            Dim tmP As System.Drawing.SizeF
            Dim tmFolderSpaceMM As Single
            Dim tmFontSize As Integer
            Dim tmCharaSuu As Integer
            Dim tmRowSP As Single
            Dim tmGroupTitleMargin As Integer
            Dim j_Start As Integer
            Dim tmFolderMargin As Integer
            Dim tmFolderIndex As Integer

            ''--ExcelSheet設定 ---------------------------------------------------------------------

            Call SetVBReportExcelFolderPaperSize(cPublicVar.m_FlagPaperSize, tmTY)

            ' Print, preview and folder-style Excel saving use the folder margins directly; only
            ' page-roll Excel saving takes the else branch.
            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                If tmTY = 0 Then
                    .Page.Attr.Margin(tmL, tmL, tmU - tmOuterLineMargin, tmD - tmOuterLineMargin)
                Else
                    .Page.Attr.Margin(tmL, tmR, tmU - tmOuterLineMargin, tmU - tmOuterLineMargin)
                End If
            Else
                If tmTY = 0 Then
                    ' In page-roll Excel landscape the smaller side margin becomes the left margin
                    ' and the right margin is 0; the difference reappears as the width of the
                    ' folder column added below. For example, tmL 20 and tmR 15 give a left margin
                    ' of 15 and a first column 5 wide.
                    If tmL >= tmR Then
                        cPrintPreviewEx.tmL = tmR
                    Else
                        cPrintPreviewEx.tmL = tmL
                    End If
                    cPrintPreviewEx.tmR = 0
                    cPrintPreviewEx.tmU = tmU
                    cPrintPreviewEx.tmD = tmD

                    .Page.Attr.Margin(cPrintPreviewEx.tmL, cPrintPreviewEx.tmR, cPrintPreviewEx.tmU - tmOuterLineMargin, cPrintPreviewEx.tmD - tmOuterLineMargin)
                Else
                    ' This is the portrait counterpart: the smaller of top and bottom becomes the
                    ' top margin and the bottom margin is 0, while |tmU - tmD| reappears as the
                    ' height of the first row.
                    If tmU >= tmD Then
                        cPrintPreviewEx.tmU = tmD
                    Else
                        cPrintPreviewEx.tmU = tmU
                    End If
                    cPrintPreviewEx.tmD = 0
                    cPrintPreviewEx.tmL = tmL
                    cPrintPreviewEx.tmR = tmR

                    .Page.Attr.Margin(cPrintPreviewEx.tmL, cPrintPreviewEx.tmR, cPrintPreviewEx.tmU - tmOuterLineMargin, cPrintPreviewEx.tmD - tmOuterLineMargin)
                End If
            End If

            .Option.ViewCaption = "印刷プレビュー "
            .Option.ViewSaveButtonHide = True
            .Option.DspMarginArea = True
            .Option.ViewZoom = XlsxReport.XLSX_ZOOMMODE.XLSX_ZOOM_ALLVIEW


            '--グループ名称-------------------------------------------------------------------------

            'フォント
            tmFontName = mFontName.GetFontNameArray(cPublicVar.m_GroupTitleFormatSetting.GroupTitleFontNameIndex)

            'ポイント数
            tmFontSize = cDrawPicture.retFontSize(cPublicVar.m_GroupTitleFormatSetting.GroupTitleFontSizeIndex)

            'ふとじ
            tmFlagFontStyle = System.Drawing.FontStyle.Regular
            ' Builds a GDI+ font from the title settings only to measure it. An underline index of
            ' 0 means underline on, the same convention the sheet cells use further down.
            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleFontBoldIndex = 1 Then
                tmFlagFontStyle = tmFlagFontStyle Or System.Drawing.FontStyle.Bold
            End If

            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleUnderLineIndex = 0 Then
                tmFlagFontStyle = tmFlagFontStyle Or System.Drawing.FontStyle.Underline
            End If

            tmFont = New System.Drawing.Font(tmFontName, tmFontSize, tmFlagFontStyle)

            ' The pixel height of one full-width character, measured on frmAlbum's graphics,
            ' decides how many rows the title cell spans; the graphics and the font are disposed
            ' right after measuring.
            tmGraphics = frmAlbum.CreateGraphics
            tmP = tmGraphics.MeasureString("あ", tmFont)

            tmGraphics.Dispose()
            tmFont.Dispose()

            '--段組み-----------------------------------------------------------------------------
            'グループ名称を含む２００字に設定

            '1行の幅

            '2006/06/05 修正 ここから
            tmRowSP = (m_Width - tmL - 2 - tmR) / 5

            '2006/06/05 修正 ここまで

            'フォルダ用空白行の幅
            tmFolderSpaceMM = 0
            ' In portrait the gap |tmU - tmD| is reserved for a folder row, so it is subtracted
            ' from the height available to title rows.
            If tmTY = 1 Then
                tmFolderSpaceMM = System.Math.Abs(tmU - tmD)
            End If

            '１行の高さ
            tmGroupTitleOnePicHeightMM = 13.5F * cPublicVar.CPointToMillY

            ' Print and preview round the row count up, while Excel saving rounds it down. For
            ' example, a usable height of 275 with rows 13 high gives 21.15, so 22 rows for print
            ' and 21 for Excel.
            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                tmAryY = System.Math.Ceiling((m_Height - tmU - tmD - tmFolderSpaceMM) / tmGroupTitleOnePicHeightMM)
            Else
                tmAryY = System.Math.Floor((m_Height - tmU - tmD - tmFolderSpaceMM) / tmGroupTitleOnePicHeightMM)
            End If

            '2006/03/27 修正 ここから
            'なるべく２００字詰を利用する。
            If tmAryY Mod 2 = 0 Then
                ' An even row count is raised to the next odd one and the row height is recomputed
                ' so the rows exactly fill the usable height; 20 rows over 270 become 21 rows of
                ' about 12.86. An odd count keeps the original row height.
                tmAryY = tmAryY + 1

                tmGroupTitleOnePicHeightMM = (m_Height - tmU - tmD - tmFolderSpaceMM) / tmAryY
            End If
            '2006/03/27 修正 ここまで


            tmCharaSuu = System.Math.Ceiling(tmP.Height / (tmGroupTitleOnePicHeightMM * cPublicVar.CMillToPixelY) / 2)


            ' j_Start is the next free column and k is the column where the first panel starts. k
            ' becomes 1 only when a folder column is put in front for page-roll Excel landscape.
            j_Start = 0
            k = 0
            'フォルダ用空白列追加
            If tmTY = 0 Then
                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True Then

                    ' The folder column takes the side-margin difference that was dropped from the
                    ' page margins above, converted with ColPoint.
                    .Pos(j_Start, 0, j_Start, 0).ColWidth = (System.Math.Abs(tmL - tmR) / ColPoint)
                    j_Start = j_Start + 1
                    k = 1
                End If
            End If

            ' The first panel is five equal columns of tmRowSP, which is the width between the
            ' margins less 2, split five ways: (297 - 20 - 2 - 15) / 5 = 52. VB.Int truncates the
            ' converted width.
            For i = 0 To 4
                .Pos(j_Start, 0, j_Start, 0).ColWidth = VB.Int(tmRowSP / ColPoint)

                j_Start = j_Start + 1
            Next

            ' Landscape adds a second five-column panel. For print, preview and folder Excel, two
            ' spacer columns of right-margin width sit between the panels, so the second panel
            ' starts at column 7; page-roll Excel leaves the spacers out, so it starts at column
            ' 6.
            If tmTY = 0 Then

                If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                    .Pos(j_Start, 0, j_Start, 0).ColWidth = cPrintAttr.retColWidth(tmR / ColPoint, CP)
                    .Pos(j_Start + 1, 0, j_Start + 1, 0).ColWidth = cPrintAttr.retColWidth(tmR / ColPoint, CP)
                    j_Start = j_Start + 2
                End If

                '２００字詰のグループ名称追加
                tmGroupTitleMargin = j_Start

                For i = 0 To 4
                    .Pos(j_Start, 0, j_Start, 0).ColWidth = VB.Int(tmRowSP / ColPoint)

                    j_Start = j_Start + 1
                Next
            End If

            ' tmTYFolder walks down the rows. tmFolderMargin becomes 1 when page-roll Excel
            ' portrait puts a folder row of height |tmU - tmD| on top, and every later row index
            ' is offset by it.
            tmTYFolder = 0
            tmFolderMargin = 0
            If tmTY = 1 Then

                '並行の時に隣の欄と繋ぎます 2005/10/28 '背綴じ部分の印刷と合わせてる *2005/07/20
                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True Then

                    .Pos(0, tmTYFolder, 0, tmTYFolder).RowHeight = System.Math.Abs(tmU - tmD) / 0.325
                    tmTYFolder = tmTYFolder + 1
                    tmFolderMargin = 1

                End If
            End If

            ' Rows are one thin border row followed by tmAryY title rows, so the title rows run
            ' from tmFolderMargin + 1 to tmFolderMargin + tmAryY; every row height is a length
            ' divided by 0.325.
            .Pos(0, tmTYFolder, 0, tmTYFolder).RowHeight = tmOuterLineMargin / 0.325
            tmTYFolder = tmTYFolder + 1

            '２００字部分
            For i = 0 To tmAryY - 1
                .Pos(0, tmTYFolder, 0, tmTYFolder).RowHeight = tmGroupTitleOnePicHeightMM / 0.325
                tmTYFolder = tmTYFolder + 1
            Next

            '並行の時に隣の欄と繋ぎます 2005/10/28 '背綴じ部分の印刷と合わせてる *2005/07/20
            If tmTY = 1 Then

                ' Portrait stacks a second panel below. It gets a border row, which outside
                ' page-roll Excel is overwritten together with the next row by two rows of
                ' bottom-margin height, and then the second panel's top row. That top row's index,
                ' tmAryYFolder, anchors the second panel's margin cells.
                .Pos(0, tmTYFolder, 0, tmTYFolder).RowHeight = tmOuterLineMargin / 0.325

                If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                    .Pos(0, tmTYFolder, 0, tmTYFolder).RowHeight = (tmD - tmOuterLineMargin) / 0.325
                    .Pos(0, tmTYFolder + 1, 0, tmTYFolder + 1).RowHeight = (tmD - tmOuterLineMargin) / 0.325

                    tmTYFolder = tmTYFolder + 2
                End If

                tmAryYFolder = tmTYFolder
                .Pos(0, tmTYFolder, 0, tmTYFolder).RowHeight = tmOuterLineMargin / 0.325
                tmTYFolder = tmTYFolder + 1
            End If


            ' The closing border row sits one past the last row any panel uses.
            .Pos(0, tmTYFolder, 0, tmTYFolder).RowHeight = tmOuterLineMargin / 0.325

            ' Each panel gets a joined top margin cell on its border row and a joined bottom
            ' margin cell on its last title row. In landscape the second panel passes k = 1, so
            ' its alignment is mirrored.
            If tmTY = 0 Then  '横
                .Pos(k, tmFolderMargin, k + 4, tmFolderMargin).Attr.Joint = True
                Call SetUpperMarginAttr(k, tmFolderMargin, k + 4, tmFolderMargin, 0)

                .Pos(k, tmFolderMargin + tmAryY, k + 4, tmFolderMargin + tmAryY).Attr.Joint = True
                Call SetLowerMarginAttr(k, tmFolderMargin + tmAryY, k + 4, tmFolderMargin + tmAryY, 0)

                '２つ目の印刷欄
                .Pos(tmGroupTitleMargin, tmFolderMargin, tmGroupTitleMargin + 4, tmFolderMargin).Attr.Joint = True
                Call SetUpperMarginAttr(tmGroupTitleMargin, tmFolderMargin, tmGroupTitleMargin + 4, tmFolderMargin, 1)

                .Pos(tmGroupTitleMargin, tmFolderMargin + tmAryY, tmGroupTitleMargin + 4, tmFolderMargin + tmAryY).Attr.Joint = True
                Call SetLowerMarginAttr(tmGroupTitleMargin, tmFolderMargin + tmAryY, tmGroupTitleMargin + 4, tmFolderMargin + tmAryY, 1)

                ' dPageWidth and dPageHeight are one past the last used column and row. Landscape
                ' with spacers gives 7 + 4 + 1 = 12 columns, and page-roll Excel gives 6 + 4 + 1 =
                ' 11.
                dPageWidth = tmGroupTitleMargin + 4 + 1  'goErr 2007/07/25
                dPageHeight = tmFolderMargin + tmAryY + 1  'goErr 2007/07/27

            Else

                .Pos(k, tmFolderMargin, k + 4, tmFolderMargin).Attr.Joint = True
                Call SetUpperMarginAttr(k, tmFolderMargin, k + 4, tmFolderMargin, 0)

                .Pos(k, tmFolderMargin + tmAryY, k + 4, tmFolderMargin + tmAryY).Attr.Joint = True
                Call SetLowerMarginAttr(k, tmFolderMargin + tmAryY, k + 4, tmFolderMargin + tmAryY, 0)

                '２つ目の印刷欄
                .Pos(k, tmAryYFolder, k + 4, tmAryYFolder).Attr.Joint = True
                Call SetUpperMarginAttr(k, tmAryYFolder, k + 4, tmAryYFolder, 0)

                .Pos(0, tmAryYFolder + tmAryY, 4, tmAryYFolder + tmAryY).Attr.Joint = True
                Call SetLowerMarginAttr(k, tmAryYFolder + tmAryY, k + 4, tmAryYFolder + tmAryY, 0)

                ' Portrait is one panel of five columns wide, and its height counts both stacked
                ' panels: with 21 rows, 2 * 21 + 3 = 45 rows in page-roll Excel and 2 * 21 + 4 =
                ' 46 otherwise.
                dPageWidth = 4 + 1  'goErr 2007/07/25
                dPageHeight = tmAryYFolder + tmAryY + 1  'goErr 2007/07/27

            End If

            'ページ番号表示 2005/10/28 2000字の領域を追加
            If cPublicVar.m_FlagGroupTitleShowNum = True Then
                ' Labels are written with the full sheet extent before Page.Start. They appear
                ' only when m_FlagGroupTitleShowNum is set here and m_FlagShowNumber is set in the
                ' callee.
                Call VBReportPageNumShowFor袋とじ(cPrinterSetting.PrintPreviewForm.XlsxReport1, CP, PageNum, tmTY, tmpTotalPageNum, dPageWidth, dPageHeight)
            End If

            'ページ幅を外枠を含めて変更 2005/10/28 2000字の領域を追加
            .Page.Start(1, tmAryY + tmFolderMargin + 1)

            '印刷枠処理

            '印刷枠設定範囲
            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleOuterLineIndex = 0 Then
                ' The optional frame covers columns k to k + 4 of the first panel, from its first
                ' title row to the row above its last, so the bottom margin cell stays outside it.
                If cPublicVar.m_GroupTitleFormatSetting.GroupTitleOuterLineBoldIndex = 0 Then
                    .Pos(k, tmFolderMargin + 1, k + 4, tmFolderMargin + 1 + tmAryY - 2).Attr.Box(XlsxReport.XLSX_BORDERSTYLE.XLSX_BORDER_SIMPLE, , XlsxReport.XLSX_COLOR.XLSX_COLOR_AUTOMATIC)
                Else
                    .Pos(k, tmFolderMargin + 1, k + 4, tmFolderMargin + 1 + tmAryY - 2).Attr.Box(XlsxReport.XLSX_BORDERSTYLE.XLSX_BORDER_EX_BOLD, , XlsxReport.XLSX_COLOR.XLSX_COLOR_AUTOMATIC)
                End If
            End If

            'グループ名称設定
            j_Start = k
            tmTYFolder = tmFolderMargin

            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleAlignVIndex = 0 Then
                ' The title is centred on row tmFolderIndex, a third or half of the way down: with
                ' 21 rows, CInt(20 / 3) = 7 or CInt(20 / 2) = 10. tmCharaSuu is the glyph height
                ' over twice the row height in pixels, rounded up, so the title cell spans 2 *
                ' tmCharaSuu + 1 rows; a 40-pixel glyph on 50-pixel rows gives 1, spanning 3 rows.
                tmFolderIndex = CInt((tmAryY - 1) / 3)
            Else
                tmFolderIndex = CInt((tmAryY - 1) / 2)
            End If


            '2006/06/05 修正 ここから
            .Pos(j_Start, tmFolderIndex - tmCharaSuu, j_Start + 4, tmFolderIndex + tmCharaSuu).Attr.Joint = True
            ' Font, weight, underline and alignment are applied to the same joined range, then the
            ' group name for Index from cAlbumMultiShow is written into it. The title goes only
            ' into the first panel's columns.
            .Pos(j_Start, tmFolderIndex - tmCharaSuu, j_Start + 4, tmFolderIndex + tmCharaSuu).Attr.FontName = tmFontName
            .Pos(j_Start, tmFolderIndex - tmCharaSuu, j_Start + 4, tmFolderIndex + tmCharaSuu).Attr.FontPoint = tmFontSize
            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleFontBoldIndex = 0 Then
                .Pos(j_Start, tmFolderIndex - tmCharaSuu, j_Start + 4, tmFolderIndex + tmCharaSuu).Attr.FontStyle = XlsxReport.XLSX_FONTSTYLE.XLSX_FONT_REGULAR
            Else
                .Pos(j_Start, tmFolderIndex - tmCharaSuu, j_Start + 4, tmFolderIndex + tmCharaSuu).Attr.FontStyle = XlsxReport.XLSX_FONTSTYLE.XLSX_FONT_BOLD
            End If

            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleUnderLineIndex = 0 Then
                .Pos(j_Start, tmFolderIndex - tmCharaSuu, j_Start + 4, tmFolderIndex + tmCharaSuu).Attr.FontULine = XlsxReport.XLSX_FONTULINE.XLSX_UNDERLINE
            Else
                .Pos(j_Start, tmFolderIndex - tmCharaSuu, j_Start + 4, tmFolderIndex + tmCharaSuu).Attr.FontULine = XlsxReport.XLSX_FONTULINE.XLSX_UNDERLINE_NONE
            End If

            Select Case cPublicVar.m_GroupTitleFormatSetting.GroupTitleAlignHIndex
                Case nAlignH.mm_hLeft
                    .Pos(j_Start, tmFolderIndex - tmCharaSuu, j_Start + 4, tmFolderIndex + tmCharaSuu).Attr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HLEFT
                Case nAlignH.mm_Center
                    .Pos(j_Start, tmFolderIndex - tmCharaSuu, j_Start + 4, tmFolderIndex + tmCharaSuu).Attr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HCENTER
                Case nAlignH.mm_hRight
                    .Pos(j_Start, tmFolderIndex - tmCharaSuu, j_Start + 4, tmFolderIndex + tmCharaSuu).Attr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HRIGHT
            End Select

            .Pos(j_Start, tmFolderIndex - tmCharaSuu, j_Start + 4, tmFolderIndex + tmCharaSuu).Attr.PosVert = XlsxReport.XLSX_POSVERT.XLSX_POS_VMIDDLE
            .Pos(j_Start, tmFolderIndex - tmCharaSuu, j_Start + 4, tmFolderIndex + tmCharaSuu).Str = cAlbumMultiShow.GetAlbumGroupName(Index)

            ' With page roll on, landscape puts a single space in column k + 5, the first column
            ' after the first panel.
            If cPrinterSetting.m_FlagPageRoll = True Then
                If tmTY = 0 Then
                    .Pos(k + 5, 0, k + 5, 0).Str = Space(1)
                End If
            End If

            ' Ends the page. In the portrait page-roll branch below, one more page is started with
            ' tmAryY and holds only a space at cell 0,0.
            .Page.Next(True)

            '並行の時に隣の欄と繋ぎます 2005/10/28 '背綴じ部分の印刷と合わせてる *2005/07/20
            If cPrinterSetting.m_FlagPageRoll = True Then
                If tmTY = 1 Then
                    .Page.Start(1, tmAryY)
                    .Pos(0, 0, 0, 0).Str = Space(1)
                    .Page.Next(True)
                End If
            End If

            ' The paper size is set again after Page.Next, now always A4, along with the margins
            ' kept in cPrintPreviewEx and a down-then-over page order.
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True Then
                '２００字部分の改ページ処理
                .Page.Attr.PageOrder = XlsxReport.XLSX_PAGEORDER.XLSX_PAGEORDER_DOWNTHENOVER
                If tmTY = 0 Then
                    .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XLSX_ORIENTATION_LANDSCAPE, , XlsxReport.XLSX_PAPERSIZE.XLSX_PAPER_A4)
                    .Page.Attr.Margin(cPrintPreviewEx.tmL, cPrintPreviewEx.tmR, cPrintPreviewEx.tmU - tmOuterLineMargin, cPrintPreviewEx.tmD - tmOuterLineMargin)
                Else
                    .Page.Attr.Size(XlsxReport.XLSX_ORIENTATION.XLSX_ORIENTATION_PORTRAIT, , XlsxReport.XLSX_PAPERSIZE.XLSX_PAPER_A4)
                    .Page.Attr.Margin(cPrintPreviewEx.tmL, cPrintPreviewEx.tmR, cPrintPreviewEx.tmU - tmOuterLineMargin, cPrintPreviewEx.tmD - tmOuterLineMargin)
                End If
            End If

            ' Page-roll Excel breaks the sheet between the two panels and after the last cell, and
            ' m_GroupTitleTotalCol and m_GroupTitleTotalRow record one panel's extent. Landscape
            ' with 11 columns breaks at (11 - 1) / 2 + 1 = 6, and portrait with 45 rows breaks at
            ' row 23, each the second panel's start. Folder Excel saving breaks only after the
            ' last cell and records the whole extent.
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True Then
                If tmTY = 0 Then
                    .Pos((dPageWidth - 1) / 2 + 1, dPageHeight, (dPageWidth - 1) / 2 + 1, dPageHeight).Break = True
                    .Pos(dPageWidth, dPageHeight, dPageWidth, dPageHeight).Break = True
                    m_GroupTitleTotalCol = (dPageWidth - 1) / 2 + 1
                    m_GroupTitleTotalRow = dPageHeight
                Else
                    .Pos(dPageWidth, (dPageHeight - 1) / 2 + 1, dPageWidth, (dPageHeight - 1) / 2 + 1).Break = True
                    .Pos(dPageWidth, dPageHeight, dPageWidth, dPageHeight).Break = True
                    m_GroupTitleTotalCol = dPageWidth
                    m_GroupTitleTotalRow = (dPageHeight - 1) / 2 + 1
                End If

            ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageFolderExcelSave = True Then
                .Pos(dPageWidth, dPageHeight, dPageWidth, dPageHeight).Break = True
                m_GroupTitleTotalCol = dPageWidth
                m_GroupTitleTotalRow = dPageHeight
            End If

            .Option.OverFit = True
        End With

    End Sub

    '2005/10/29
    Private Sub SetUpperMarginAttr(ByVal m As Integer, ByVal N As Integer, ByVal p As Integer, ByVal Q As Integer, ByVal k As Integer)

        ' Clears the range, joins it when it spans more than one cell, and sets the page-number
        ' font. m_FlagPosition 1, 2 and 3 align left, centre and right when k is 0, and any other
        ' k swaps left and right, so setting 1 right-aligns the second landscape panel. Text is
        ' anchored to the top, and a value outside 1 to 3 sets no horizontal alignment.
        Dim tmAttr As XlsxReport.IXlsAttr

        With cPrinterSetting.PrintPreviewForm.XlsxReport1
            .Pos(m, N, p, Q).Clear()

            tmAttr = .Pos(m, N, p, Q).Attr
            If m <> p Or N <> Q Then tmAttr.Joint = True

            tmAttr.FontName = mFontName.GetFontNameArray(cPublicVar.m_NumFontName)
            tmAttr.FontPoint = cPublicVar.m_NumFontSize

            If k = 0 Then
                Select Case cPublicVar.m_FlagPosition
                    Case 1 '左
                        tmAttr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HLEFT

                    Case 2 '中央
                        tmAttr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HCENTER

                    Case 3 '右
                        tmAttr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HRIGHT
                End Select

            Else
                Select Case cPublicVar.m_FlagPosition
                    Case 1 '左
                        tmAttr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HRIGHT
                    Case 2 '中央
                        tmAttr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HCENTER
                    Case 3 '右
                        tmAttr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HLEFT
                End Select
            End If

            tmAttr.PosVert = XlsxReport.XLSX_POSVERT.XLSX_POS_VTOP


            tmAttr = Nothing

        End With

    End Sub
    '2005/10/29
    Private Sub SetLowerMarginAttr(ByVal m As Integer, ByVal N As Integer, ByVal p As Integer, ByVal Q As Integer, ByVal k As Integer)

        ' Works like SetUpperMarginAttr, with the same mirroring for k, except that the text is
        ' anchored to the bottom of the cell.
        Dim tmAttr As XlsxReport.IXlsAttr

        With cPrinterSetting.PrintPreviewForm.XlsxReport1
            .Pos(m, N, p, Q).Clear()

            tmAttr = .Pos(m, N, p, Q).Attr
            If m <> p Or N <> Q Then tmAttr.Joint = True

            tmAttr.FontName = mFontName.GetFontNameArray(cPublicVar.m_NumFontName)
            tmAttr.FontPoint = cPublicVar.m_NumFontSize

            If k = 0 Then
                Select Case cPublicVar.m_FlagPosition
                    Case 1 '左
                        tmAttr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HLEFT

                    Case 2 '中央
                        tmAttr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HCENTER

                    Case 3 '右
                        tmAttr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HRIGHT
                End Select

            Else
                Select Case cPublicVar.m_FlagPosition
                    Case 1 '左
                        tmAttr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HRIGHT
                    Case 2 '中央
                        tmAttr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HCENTER
                    Case 3 '右
                        tmAttr.PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POS_HLEFT
                End Select
            End If

            tmAttr.PosVert = XlsxReport.XLSX_POSVERT.XLSX_POS_VBOTTOM


            tmAttr = Nothing

        End With

    End Sub

    '    ページ番号を表示する 2005/10/28 '背綴じ部分の印刷と合わせてる *2005/07/20
    Private Sub VBReportPageNumShowFor袋とじ(ByVal emXlsReport As AxXlsxReport.AxXlsxReport, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal tmFlagTY As Integer, ByVal tmpTotalPageNum As Integer, ByVal TotalCol As Integer, ByVal TotalRow As Integer)
        ' Builds the labels for the facing pages PageNum and PageNum + 1 and writes them into two
        ' cells chosen from the sheet extent TotalCol and TotalRow; nothing is written when
        ' m_FlagShowNumber is off.
        Dim tmMsgStr As String = String.Empty
        Dim tmMsgStr2 As String = String.Empty
        Dim ptr As Integer
        Dim tmMItemValue As String = String.Empty
        Dim tmFItemValue As String = String.Empty

        '表示設定かどうかを検査
        If cPublicVar.m_FlagShowNumber = False Then Exit Sub

        ' --- 2010/11/06 ページ番号対応
        ptr = cPublicVar.m_PageNumFormat.IndexOf("#")
        ' m_PageNumFormat is split at its first '#': the text before it becomes the prefix and the
        ' text after it the suffix, each passed through ChangeNToTotalPageNum with twice
        ' tmpTotalPageNum. Without a '#' both stay empty and only the number shows; a format of P#
        ' gives prefix P and no suffix.
        If ptr >= 0 Then
            tmMItemValue = cPublicVar.m_PageNumFormat.Substring(0, ptr)
            If ptr < cPublicVar.m_PageNumFormat.Length - 1 Then
                tmFItemValue = cPublicVar.m_PageNumFormat.Substring(ptr + 1)
            End If

            '--- 2011/03/14 総ページ数対応
            tmMItemValue = cPrintAttr.ChangeNToTotalPageNum(tmMItemValue, tmpTotalPageNum * 2)
            tmFItemValue = cPrintAttr.ChangeNToTotalPageNum(tmFItemValue, tmpTotalPageNum * 2)
            ' ---
        End If
        ' --- 2010/11/06

        Select Case cPublicVar.m_FlagPosition
            ' The labels show PageNum + m_PageStartNum - 1 and the next number, so PageNum 3 with
            ' a start of 1 gives 3 and 4. Padding is m_LRSpace spaces plus two more, placed
            ' according to alignment and orientation.
            Case 1      '左
                If tmFlagTY = 0 Then '横
                    tmMsgStr = Space(2) & Space(cPublicVar.m_LRSpace) & tmMItemValue & (PageNum + cPublicVar.m_PageStartNum - 1) & tmFItemValue
                    tmMsgStr2 = Space(cPublicVar.m_LRSpace) & tmMItemValue & (PageNum + 1 + cPublicVar.m_PageStartNum - 1) & tmFItemValue & Space(2)
                Else                '縦
                    tmMsgStr = Space(2) & Space(cPublicVar.m_LRSpace) & tmMItemValue & (PageNum + cPublicVar.m_PageStartNum - 1) & tmFItemValue
                    tmMsgStr2 = Space(2) & Space(cPublicVar.m_LRSpace) & tmMItemValue & (PageNum + 1 + cPublicVar.m_PageStartNum - 1) & tmFItemValue
                End If

            Case 2      '中央
                tmMsgStr = Space(cPublicVar.m_LRSpace) & tmMItemValue & (PageNum + cPublicVar.m_PageStartNum - 1) & tmFItemValue
                tmMsgStr2 = Space(cPublicVar.m_LRSpace) & tmMItemValue & (PageNum + 1 + cPublicVar.m_PageStartNum - 1) & tmFItemValue

            Case 3      '右
                If tmFlagTY = 0 Then '横
                    tmMsgStr = tmMItemValue & (PageNum + cPublicVar.m_PageStartNum - 1) & tmFItemValue & Space(cPublicVar.m_LRSpace) & Space(2)
                    tmMsgStr2 = Space(2) & tmMItemValue & (PageNum + 1 + cPublicVar.m_PageStartNum - 1) & tmFItemValue & Space(cPublicVar.m_LRSpace)
                Else                '縦
                    tmMsgStr = tmMItemValue & (PageNum + cPublicVar.m_PageStartNum - 1) & tmFItemValue & Space(cPublicVar.m_LRSpace) & Space(2)
                    tmMsgStr2 = tmMItemValue & (PageNum + 1 + cPublicVar.m_PageStartNum - 1) & tmFItemValue & Space(cPublicVar.m_LRSpace) & Space(2)
                End If

        End Select

        'VBReportExcelシート
        Dim colNum As Integer               'ページ番号を書き込む列
        Dim rowNum As Integer               'ページ番号を書き込む行
        Dim colNum2 As Integer              'ページ番号を書き込む列
        Dim rowNum2 As Integer              'ページ番号を書き込む行

        '--- 2010/10/27
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True Then

            ' Page-roll Excel puts the labels in the top row when m_FlagTBSelect is set, otherwise
            ' in the bottom row. Landscape uses column 1, after the folder column, and column
            ' (TotalCol - 1) / 2 + 1, which is 6 for 11 columns. Portrait uses column 0, with rows
            ' 1 and TotalRow - 1 at the top or TotalRow - 1 and TotalRow at the bottom. With
            ' Option Strict Off, each / result is rounded to Integer using banker's rounding.
            If cPublicVar.m_FlagTBSelect = True Then
                If tmFlagTY = 0 Then    '横
                    colNum = 1
                    rowNum = 0
                    colNum2 = (TotalCol - 1) / 2 + 1
                    rowNum2 = 0
                Else    '縦
                    colNum = 0
                    rowNum = 1
                    colNum2 = 0
                    rowNum2 = TotalRow - 1
                End If
            Else
                If tmFlagTY = 0 Then    '横
                    colNum = 1
                    rowNum = TotalRow - 1
                    colNum2 = (TotalCol - 1) / 2 + 1
                    rowNum2 = TotalRow - 1
                Else    '縦
                    colNum = 0
                    rowNum = TotalRow - 1
                    colNum2 = 0
                    rowNum2 = TotalRow
                End If
            End If
        Else    '非エクセル
            ' For other outputs, landscape uses columns 0 and TotalCol / 2 + 1, which is 7 for 12
            ' columns, the second panel's first column. Portrait at the top uses rows 0 and
            ' TotalRow - 1. Portrait at the bottom uses TotalRow / 2 - 1 and TotalRow / 2, rows 22
            ' and 23 of 46, the two rows between the stacked panels.
            If cPublicVar.m_FlagTBSelect = True Then
                If tmFlagTY = 0 Then    '横
                    colNum = 0
                    rowNum = 0
                    colNum2 = (TotalCol) / 2 + 1
                    rowNum2 = 0
                Else    '縦
                    colNum = 0
                    rowNum = 0
                    colNum2 = 0
                    rowNum2 = TotalRow - 1
                End If
            Else
                If tmFlagTY = 0 Then    '横
                    colNum = 0
                    rowNum = TotalRow - 1
                    colNum2 = (TotalCol) / 2 + 1
                    rowNum2 = TotalRow - 1
                Else    '縦
                    colNum = 0
                    rowNum = TotalRow / 2 - 1
                    colNum2 = 0
                    rowNum2 = TotalRow / 2
                End If
            End If
            '--- 2010/10/27

        End If
        '!!エクセルに出力

        With emXlsReport
            ' Both cells are always written, with empty text when m_FlagPosition is outside 1 to
            ' 3.
            .Pos(colNum, rowNum, colNum, rowNum).Str = tmMsgStr
            .Pos(colNum2, rowNum2, colNum2, rowNum2).Str = tmMsgStr2
        End With
    End Sub

    ''' <summary>
    ''' Excel saving keeps the fractional height, while other outputs truncate it with VB.Int, so
    ''' 12.9 becomes 12.
    ''' </summary>
    Private Function retRowHeight(ByVal sngVal As Single, ByVal CP As cPrinterSetting.vbReportOutPut) As Single
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            retRowHeight = sngVal
        Else
            retRowHeight = VB.Int(sngVal)
        End If
    End Function

    ''' <summary>
    ''' Excel saving always returns True. Otherwise every page from StartPageNum to EndPageNum
    ''' inclusive must be neither blank, as IsPageBlank judges, nor hold an object. When
    ''' StartPageNum is greater than EndPageNum the loop does not run and the result is True.
    ''' </summary>
    Public Function CanCentering(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal StartPageNum As Integer, ByVal EndPageNum As Integer) As Boolean
        Dim i As Integer

        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            Return True
        End If

        For i = StartPageNum To EndPageNum
            If IsPageBlank(i) Or IsAutoShapeExists(i) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' A page's slots run from GetTotalKosu(tmpPageNum - 1) + 1 for GetKosu(tmpPageNum) slots. The
    ''' page has an object if IsObjectExists reports one for any of those slots with a first
    ''' argument of 0 or 1.
    ''' </summary>
    Private Function IsAutoShapeExists(ByVal tmpPageNum As Integer) As Boolean
        Dim i As Integer
        Dim tmKosu As Integer
        Dim tmTotalKosu As Integer = cPageAttribute.GetTotalKosu(tmpPageNum - 1)

        tmKosu = cPageAttribute.GetKosu(tmpPageNum)

        For i = 1 To tmKosu
            If cAlbumObjectDraw.IsObjectExists(0, tmTotalKosu + i) Then
                Return True
            End If
            If cAlbumObjectDraw.IsObjectExists(1, tmTotalKosu + i) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns True at once when PicArray's upper bound is no greater than the end of the page's
    ''' first slot range. Otherwise it scans the page's tmKosu slots and the tmKosu slots after them
    ''' for non-empty entries. The page is not blank when both halves hold one, or when a picture
    ''' style, an enabled title or comment style, or an enabled comment with rules shown is set.
    ''' Pictures in only the first half, with all styles 0, still count as blank.
    ''' </summary>
    Private Function IsPageBlank(ByVal tmpPageNum As Integer) As Boolean
        Dim i As Integer
        Dim tmFlagFirst As Boolean
        Dim tmFlagSecond As Boolean
        Dim tmKosu As Integer
        Dim tmTotalKosu As Integer = cPageAttribute.GetTotalKosu(tmpPageNum - 1)

        tmKosu = cPageAttribute.GetKosu(tmpPageNum)
        tmFlagFirst = False
        tmFlagSecond = False

        If cDrawPicture.GetUbound(cPublicVar.PicArray, 0) <= tmTotalKosu + tmKosu Then
            Return True
        End If

        For i = 1 To tmKosu
            If cPublicVar.PicArray(tmTotalKosu + i) <> String.Empty Then
                tmFlagFirst = True
                Exit For
            End If
        Next

        For i = 1 To tmKosu
            If cPublicVar.PicArray(tmTotalKosu + tmKosu + i) <> String.Empty Then
                tmFlagSecond = True
                Exit For
            End If
        Next

        If tmFlagFirst And tmFlagSecond Then
            Return False
        End If

        If cPageAttribute.GetPicStyle1(tmpPageNum) <> 0 Then
            Return False
        End If

        If cPageAttribute.GetFlagTitle(tmpPageNum) AndAlso cPageAttribute.GetTitleStyle1(tmpPageNum) <> 0 Then
            Return False
        End If

        If cPageAttribute.GetFlagComment(tmpPageNum) AndAlso cPageAttribute.GetCommentStyle1(tmpPageNum) <> 0 Then
            Return False
        End If

        If cPageAttribute.GetFlagComment(tmpPageNum) And cPageAttribute.GetKeisenShow(tmpPageNum) Then
            Return False
        End If

        Return True
    End Function


End Module
