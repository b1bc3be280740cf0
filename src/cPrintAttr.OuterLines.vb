' Draws the frames, pictures and header logo for one album page onto cells of the preview form's
' report controls. XlsxReport1 is used for the Excel 2007 path and XlsReport1 for the Excel97
' path. Each routine turns a cell size into millimetres through the ColPoint, ColFactor and
' RowFactor values of cPrintPreviewEx. It then turns millimetres into canvas twips with
' CMillToTwipX and CMillToTwipY. The output mode CP picks the path: print and preview draw canvas
' lines, while Excel save uses cell border attributes or, for the header logo, stores a record in
' a shared list for later. The comment routines also overwrite the module-level MamezuAdjustScaleX
' and MamezuAdjustScaleY, and read m_FlagStepByStepInput.
Imports System.Runtime.InteropServices

Partial Module cPrintAttr

#Region "コメントの外枠でくくる"    '2008.10.20

    '-------------------------------------------------------------------------------
    '   機能：コメントの外枠でくくる
    '   引数：
    '   戻値：
    '   備考：
    '-------------------------------------------------------------------------------
    Public Sub DrawCommentOuterLine(ByVal CP As cPrinterSetting.vbReportOutPut, _
                                   ByVal PageNum As Integer, _
                                   ByVal IntWk As Integer, _
                                   ByVal CellCol As Integer, _
                                   ByVal CellRow As Integer, _
                                   ByVal TCW As Single, _
                                   ByVal CmH As Single, _
                                   ByVal tmpRows As Integer _
                                    )
        ' CommenrW and CommenrH are the comment block size derived from TCW and CmH. They are
        ' treated as millimetres, since every drawing call multiplies them by CMillToTwipX. They
        ' drive both the picture rectangle lookup and the outer frame of the comment block.
        Dim CommenrH As Single
        Dim CommenrW As Single
        ' Pic holds a COM picture. Its GDI handle is released in this method right after drawing,
        ' and the variable is then set back to Nothing.
        Dim Pic As stdole.IPictureDisp = Nothing
        ' wRectFEx is the picture rectangle measured from the converted comment size, and it is
        ' where the picture and its frame are drawn. mRectFEx is measured from the raw TCW and CmH
        ' and is used only to form the scale ratio.
        Dim wRectFEx As cPrinterSetting.RectFEx     '-- 2008.09.29
        Dim mRectFEx As cPrinterSetting.RectFEx     '-- 2008.09.29
        ' MamezuExCopyPicScaling fills these two pixel sizes, and they are then passed on to
        ' whichever picture builder is chosen below.
        Dim wDestWidthDot As Integer                '-- 2008.09.29 オリジナルのサイズ（DOT)
        Dim wDestHeightDot As Integer               '-- 2008.09.29 オリジナルのサイズ（DOT)
        Dim wFolderPageSize As Integer
        Dim wCommentSize As SizeF
        Dim wExt As String
        Dim wRGBColor As Integer
        Dim wStyle As Integer
        Dim wweight As Integer
        ' Set to True only when the picture branch runs with a comment size of at least 30 in both
        ' directions. Later it limits the Excel bottom borders to the rows above the picture's top
        ' edge.
        Dim FlagDraw As Boolean = False '-- 2008.10.20
        Dim EMFDestWidthMM As Single
        Dim EMFDestHeightMM As Single
        Dim FlagDropFrame As Boolean                    '-- 2009.07.04
        ' Border style for the Excel bottom lines, chosen from the page's keisen width setting.
        Dim LineWidth As XlsxReport.XLSX_BORDERSTYLE    '-- 2010.01.08

        '------------------------------------------
        '   エクセル出力時の設定
        '------------------------------------------
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            ' Width is the whole number of ColPoint units in TCW times ColFactor, plus a linear
            ' correction in TCW. Int drops the fraction, so if TCW / ColPoint is 4.7, only 4 *
            ' ColFactor is taken before the correction is added. Excel save uses one pair of
            ' correction coefficients here.
            CommenrW = Int(TCW / cPrintPreviewEx.ColPoint) * cPrintPreviewEx.ColFactor + _
                       (-0.008069336 * TCW + 1.244709985)
            ' Height is CmH divided by 0.325 and multiplied by RowFactor. It is the same formula
            ' in both branches; only the width correction differs.
            CommenrH = (CmH / 0.325 * cPrintPreviewEx.RowFactor)
        Else
            ' Print and preview use the same width coefficients as DrawTitleOuterLine and
            ' DrawHeaderLogo, so comment, title and logo sizes agree on paper.
            CommenrW = Int(TCW / cPrintPreviewEx.ColPoint) * cPrintPreviewEx.ColFactor + _
                       (-0.003785141 * TCW + 0.070303366)
            CommenrH = (CmH / 0.325 * cPrintPreviewEx.RowFactor)
        End If

        ' Reset here so that the Excel bottom-border step at the end of the method only reacts to
        ' a picture drawn in this call.
        FlagDraw = False

        ' All canvas coordinates below are offsets in twips from the single cell (CellCol,
        ' CellRow). The comment frame starts at (0, 0), which this code treats as the cell's
        ' top-left corner.
        With cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow)
            '------------------------------------------------------
            '   コメントブロックを外枠でくくる
            '------------------------------------------------------
            If (GetMamezuShow(GetPicPageNum(IntWk))) And (cAlbumMamezuArray.MamezuShowArray(IntWk)) Then

                '------------------------------------------
                '   画像枠の位置、寸法を取得
                '------------------------------------------
                Call GetRealFolderPageSize(wFolderPageSize)
                ' wCommentSize is only used for the size gate of 30 below. wFolderPageSize from
                ' the previous call is its input.
                Call GetAlbumCommentSize(PageNum, wCommentSize, wFolderPageSize, True)

                ' Measures the picture rectangle for the picture page that belongs to IntWk, using
                ' the converted comment size. Left, top, width and height come back in millimetres
                ' and position both the picture and its frame.
                Call GetMamezuMeasureSize(GetPicPageNum(IntWk), CommenrW, CommenrH, wRectFEx)

                '-- コメント設定が表示されている時のみ表示 2008.09.27
                If (wCommentSize.Width >= 30) And (wCommentSize.Height >= 30) Then
                    '-------------------------------------------------
                    '   表示する画像のオリジナルのサイズを算出する
                    '-------------------------------------------------
                    '-- コメントの外枠で囲っている場合は、書き込みフラグに対して敏感に反応する	2008.09.28
                    FlagDraw = True

                    ' 拡大率からサイズのスケール調整をして表示する
                    Call MamezuExCopyPicScaling(wRectFEx.sWidth, wRectFEx.sheight, wDestHeightDot, wDestWidthDot, CP)

                    '-----------------------------------------------------------------
                    '   設定したポジションのサイズを取得する（画像の大きさを変更する場合に使用）
                    '-----------------------------------------------------------------
                    Call GetMamezuMeasureSize(GetPicPageNum(IntWk), TCW, CmH, mRectFEx)

                    '-------------------------
                    '   倍率を求める
                    '-------------------------
                    MamezuAdjustScaleX = wRectFEx.sWidth / mRectFEx.sWidth
                    ' Each ratio is the rectangle at the converted size divided by the rectangle
                    ' at the raw size, and is stored in module-level fields for other routines to
                    ' read. This is Single division, so a zero width or height in mRectFEx gives
                    ' Infinity or NaN instead of an exception.
                    MamezuAdjustScaleY = wRectFEx.sheight / mRectFEx.sheight

                    ' The extension is upper-cased so that .emf and .EMF take the same branch.
                    wExt = System.IO.Path.GetExtension(cAlbumMamezuArray.MamezuPicArray(IntWk)).ToUpper

                    ' Non-EMF images go through MamezuExCopyPicDraw in every output mode. Only EMF
                    ' files split by output mode.
                    If wExt <> ".EMF" Then
                        Pic = MamezuExCopyPicDraw(cAlbumMamezuArray.MamezuPicArray(IntWk), IntWk, CommenrW, CommenrH, wDestHeightDot, wDestWidthDot)
                    Else

                        '-----------------------------
                        '   エクセル出力時の設定
                        '-----------------------------
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                            '-------------------
                            '   印刷時の設定
                            '-------------------
                            '-------------------------------------------------------------------------------
                            '   機能：メタファイルにサイズを合わせ込む
                            '-------------------------------------------------------------------------------
                            FlagDropFrame = False

                            ' For print and preview, MetaFileSizeAdjust gets the rectangle size
                            ' with FlagDropFrame False and fills the two EMF millimetre sizes.
                            ' CreateMamezuEMFPicture then builds the picture from the pixel sizes
                            ' found by MamezuExCopyPicScaling.
                            Call MetaFileSizeAdjust(wRectFEx.sWidth, wRectFEx.sheight, EMFDestWidthMM, EMFDestHeightMM, FlagDropFrame)
                            Pic = CreateMamezuEMFPicture(cAlbumMamezuArray.MamezuPicArray(IntWk), IntWk, wDestHeightDot, wDestWidthDot, CP)

                        Else
                            '---------------------------------------------
                            '   エクセル出力時の設定（２００７用）
                            '---------------------------------------------
                            Pic = MakeMamezuExCopyDummyPic()

                        End If

                    End If
                    '------------------------------------------
                    '   コメントブロックに画像を書き込む
                    '   2007.12.13
                    '------------------------------------------
                    If Not Pic Is Nothing Then
                        ' Places the picture in the millimetre rectangle, converting X values with
                        ' CMillToTwipX and Y values with CMillToTwipY.
                        .Canvas.Draw(Pic, _
                                   CInt(wRectFEx.sLeft * CMillToTwipX), _
                                  CInt(wRectFEx.sTop_Renamed * CMillToTwipY), _
                                   CInt(wRectFEx.sWidth * CMillToTwipX), _
                                  CInt(wRectFEx.sheight * CMillToTwipY), _
                                   True)
                    End If

                    '------------------------------------------
                    '   ハンドルを開放する
                    '------------------------------------------
                    If Not Pic Is Nothing Then
                        ' Runs after Draw, so the canvas has used the picture before its GDI
                        ' handle is deleted. The handle is deleted only when it is nonzero, and
                        ' the COM wrapper is then released through MRComObject.
                        If Pic.Handle <> 0 Then
                            Call DeleteObject(Pic.Handle)
                        End If

                        Call MRComObject(Pic, False)

                    End If

                    ' Cleared so that no later statement can reach the released object.
                    Pic = Nothing
                    '------------------------------------------
                    '   ポジション枠（ビットマップ）を載せる
                    '------------------------------------------
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                        ' Print and preview only: draws object kind 1 at the rectangle's top-left.
                        ' Excel save skips both this call and the frame below.
                        Call VBReportDrawObject(1, CellCol, CellRow, IntWk, wRectFEx.sLeft, wRectFEx.sTop_Renamed)

                        '-----------------------------------------------------------------------
                        '  設定したポジションに枠を書く（ビットマップを張り込んだ場合）
                        '-----------------------------------------------------------------------
                        If GetMamezuStyle1(PageNum) = OnOffMode.mOn Then
                            ' The picture frame is drawn only when the page's picture style 1 is
                            ' on. Its colour comes from the page's picture style colour through
                            ' GetAlbumRGBColor.
                            wRGBColor = GetAlbumRGBColor(GetMamezuStyleColor(PageNum))

                            ' Maps the width setting to a (style, weight) pair: 0_1 gives (1,1),
                            ' 0_5 gives (1,20), 0_08 gives (3,1), 0_4 gives (4,1). An unmatched
                            ' value leaves both variables as they were. The frame is then traced
                            ' with MoveTo at the top-left, then clockwise to top-right,
                            ' bottom-right and bottom-left, and back to the start.
                            Select Case GetMamezuStyle2(PageNum)

                                Case cBorder.LineWidth_0_1    ' 0.1mm
                                    wStyle = 1 : wweight = 1
                                Case cBorder.LineWidth_0_5    ' 0.5mm
                                    wStyle = 1 : wweight = 20
                                Case cBorder.LineWidth_0_08   ' 0.3mm
                                    wStyle = 3 : wweight = 1
                                Case cBorder.LineWidth_0_4   ' 0.4mm(Double)
                                    wStyle = 4 : wweight = 1
                            End Select

                            '------------------------------------------
                            '   上
                            '------------------------------------------
                            .Canvas.MoveTo(CInt(wRectFEx.sLeft * CMillToTwipX), _
                                           CInt(wRectFEx.sTop_Renamed * CMillToTwipY), _
                                           XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                            '------------------------------------------
                            '   右
                            '------------------------------------------
                            .Canvas.LineTo(CInt((wRectFEx.sLeft + wRectFEx.sWidth) * CMillToTwipX), _
                                           CInt(wRectFEx.sTop_Renamed * CMillToTwipY), _
                                            wStyle, wweight, _
                                            wRGBColor, , _
                                            XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                            '------------------------------------------
                            '   下
                            '------------------------------------------
                            .Canvas.LineTo(CInt((wRectFEx.sLeft + wRectFEx.sWidth) * CMillToTwipX), _
                                           CInt((wRectFEx.sTop_Renamed + wRectFEx.sheight) * CMillToTwipY), _
                                           wStyle, wweight, _
                                           wRGBColor, , _
                                           XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                            '------------------------------------------
                            '   左
                            '------------------------------------------
                            .Canvas.LineTo(CInt(wRectFEx.sLeft * CMillToTwipX), _
                                           CInt((wRectFEx.sTop_Renamed + wRectFEx.sheight) * CMillToTwipY), _
                                           wStyle, wweight, _
                                           wRGBColor, , _
                                           XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)

                            '------------------------------------------
                            '   上
                            '------------------------------------------
                            .Canvas.LineTo(CInt(wRectFEx.sLeft * CMillToTwipX), _
                                           CInt(wRectFEx.sTop_Renamed * CMillToTwipY), _
                                           wStyle, wweight, _
                                           wRGBColor, , _
                                           XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)

                        End If
                    End If
                End If
            End If

            '------------------------------------------
            '   コメントブロックの枠をかく
            '------------------------------------------
            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                ' The comment-block frame is drawn for print and preview even when the picture
                ' branch above was skipped. It takes its colour from the page's comment style
                ' colour.
                wRGBColor = GetAlbumRGBColor(GetCommentStyleColor(PageNum))

                ' Comment style 1 off sets style 0. Any other value uses the same width-to-(style,
                ' weight) mapping as the picture frame. The rectangle then runs from (0,0) through
                ' (CommenrW,0), (CommenrW,CommenrH) and (0,CommenrH), and back to the origin.
                Select Case GetCommentStyle1(PageNum)
                    Case OnOffMode.mOff     ' なし
                        wStyle = 0
                    Case Else               ' あり

                        Select Case GetCommentStyle2(PageNum)
                            Case cBorder.LineWidth_0_1    ' 0.1mm
                                wStyle = 1 : wweight = 1
                            Case cBorder.LineWidth_0_5    ' 0.5mm
                                wStyle = 1 : wweight = 20
                            Case cBorder.LineWidth_0_08      ' 0.3mm
                                wStyle = 3 : wweight = 1
                            Case cBorder.LineWidth_0_4   ' 0.4mm(Double)
                                wStyle = 4 : wweight = 1
                        End Select
                End Select

                '------------------------------------------
                ' 上
                '------------------------------------------
                .Canvas.MoveTo(0, 0, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                '------------------------------------------
                '   右
                '------------------------------------------
                .Canvas.LineTo(CInt(CommenrW * CMillToTwipX), 0, _
                                wStyle, wweight, _
                                wRGBColor, , _
                                XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                '------------------------------------------
                ' 下
                '------------------------------------------
                .Canvas.LineTo(CInt(CommenrW * CMillToTwipX), CInt(CommenrH * CMillToTwipX), _
                               wStyle, wweight, _
                               wRGBColor, , _
                               XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                '------------------------------------------
                '   左
                '------------------------------------------
                .Canvas.LineTo(0, CInt(CommenrH * CMillToTwipX), _
                               wStyle, wweight, _
                               wRGBColor, , _
                               XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                '------------------------------------------
                '   上
                '------------------------------------------
                .Canvas.LineTo(0, 0, _
                               wStyle, wweight, _
                               wRGBColor, , _
                               XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)

            End If

        End With

        '------------------------------------------------
        '   画像外枠 (限定的なのでコメント枠の概念はない
        '             ため外枠は画像しか関係しない 2008.11.11
        '------------------------------------------------

        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) Then
            ' Excel save only, in separate-comment mode with keisen shown: instead of canvas
            ' lines, the comment column gets bottom cell borders.
            If (cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType = cPublicVar.EnumExcelSaveCommentType.MM_Separate) Then
                If (GetKeisenShow(PageNum)) Then

                    '-- 2008.03.18
                    Select Case GetKeisenStyle2(PageNum)
                        ' Same width-to-pen mapping as SetPicBoxLine: 0_1 gives PEN1, 0_5 gives
                        ' PEN16, 0_08 gives PEN4, 0_4 gives PEN3.
                        Case cBorder.LineWidth_0_1
                            LineWidth = XlsxReport.XLSX_BORDERSTYLE.XLSX_BORDER_PEN1
                        Case cBorder.LineWidth_0_5
                            LineWidth = XlsxReport.XLSX_BORDERSTYLE.XLSX_BORDER_PEN16
                        Case cBorder.LineWidth_0_08
                            LineWidth = XlsxReport.XLSX_BORDERSTYLE.XLSX_BORDER_PEN4
                        Case cBorder.LineWidth_0_4
                            LineWidth = XlsxReport.XLSX_BORDERSTYLE.XLSX_BORDER_PEN3
                    End Select

                    Dim tmpHeight1 As Single
                    Dim tmpHeight2 As Single

                    ' The default last row is CellRow + tmpRows, one row less when the first and
                    ' last rows differ in height. For example, with CellRow 5 and tmpRows 4,
                    ' borders cover rows 5 to 9, or rows 5 to 8 when rows 5 and 9 differ in
                    ' height.
                    Dim tmpRowIndex As Integer = CellRow + tmpRows  '２００９．１０．１４
                    tmpHeight1 = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow).RowHeight
                    tmpHeight2 = cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow + tmpRows, CellCol, CellRow + tmpRows).RowHeight
                    If tmpHeight1 <> tmpHeight2 Then
                        tmpRowIndex = tmpRowIndex - 1
                    End If

                    Dim tmpNISUBA As Single = 0
                    ' When a picture was drawn, row heights are summed from CellRow down. The
                    ' first row whose running total exceeds the picture's top (scaled by
                    ' CMillToPointX) ends the range, and the row before it becomes the last.
                    ' Example: rows of 15 and a scaled top of 40 give totals 15, 30, 45, so
                    ' tmpRowIndex becomes CellRow + 1. If CellRow itself crosses, tmpRowIndex is
                    ' CellRow - 1 and the loops below run zero times. If no row crosses, the
                    ' earlier value stays.
                    If (FlagDraw) Then
                        For j As Integer = CellRow To CellRow + tmpRows
                            tmpNISUBA = tmpNISUBA + cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, j, CellCol, j).RowHeight
                            If (tmpNISUBA > wRectFEx.sTop_Renamed * CMillToPointX) Then
                                tmpRowIndex = j - 1         '２００９．１０．１４
                                Exit For
                            End If

                        Next
                    End If

                    ' In normal mode every row from CellRow to tmpRowIndex gets a black bottom
                    ' border. In step-by-step mode only every second row from CellRow + 1 does.
                    ' For example, CellRow 10 and tmpRowIndex 15 give rows 11, 13 and 15.
                    If m_FlagStepByStepInput = False Then
                        For i As Integer = CellRow To tmpRowIndex  '２００９．１０．１４
                            Call cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, i, CellCol, i).Attr.LineBottom(LineWidth, RGB(0, 0, 0))
                        Next
                    Else
                        For i As Integer = CellRow + 1 To tmpRowIndex Step 2  '２００９．１０．１４
                            Call cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, i, CellCol, i).Attr.LineBottom(LineWidth, RGB(0, 0, 0))
                        Next
                    End If

                End If
            End If

        End If

    End Sub

    '-------------------------------------------------------------------------------
    '   機能：コメントの外枠でくくる
    '   引数：
    '   戻値：
    '   備考：
    '-------------------------------------------------------------------------------
    Public Sub DrawCommentOuterLineExcel97(ByVal CP As cPrinterSetting.vbReportOutPut, _
                                           ByVal PageNum As Integer, _
                                           ByVal IntWk As Integer, _
                                           ByVal CellCol As Integer, _
                                           ByVal CellRow As Integer, _
                                           ByVal TCW As Single, _
                                           ByVal CmH As Single, _
                                           ByVal tmpRows As Integer _
                                           )
        ' Follows DrawCommentOuterLine on XlsReport1. It always uses the Excel-save width
        ' coefficients whatever CP is, draws no canvas frames, skips MetaFileSizeAdjust and reads
        ' RowHeight2 for the row walk.
        Dim CommenrH As Single
        Dim CommenrW As Single
        Dim Pic As stdole.IPictureDisp = Nothing
        Dim wRectFEx As cPrinterSetting.RectFEx     '-- 2008.09.29
        Dim mRectFEx As cPrinterSetting.RectFEx     '-- 2008.09.29
        Dim wDestWidthDot As Integer                '-- 2008.09.29 オリジナルのサイズ（DOT)
        Dim wDestHeightDot As Integer               '-- 2008.09.29 オリジナルのサイズ（DOT)
        Dim wFolderPageSize As Integer
        Dim wCommentSize As SizeF
        Dim wExt As String
        Dim FlagDraw As Boolean = False '-- 2008.10.20
        ' Report.ENUM_LINESTYLE value for the Excel97 bottom borders.
        Dim LineWidth As Report.ENUM_LINESTYLE                       '-- 2010.01.08


        '------------------------------------------
        '   エクセル出力時の設定
        '------------------------------------------
        CommenrW = Int(TCW / cPrintPreviewEx.ColPoint) * cPrintPreviewEx.ColFactor + _
                   (-0.008069336 * TCW + 1.244709985)
        ' Same height formula as in DrawCommentOuterLine.
        CommenrH = (CmH / 0.325 * cPrintPreviewEx.RowFactor)

        ' Canvas offsets below are taken from the cell (CellCol, CellRow) of the Excel97 report.
        With cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(CellCol, CellRow, CellCol, CellRow)
            '------------------------------------------------------
            '   コメントブロックを外枠でくくる
            '------------------------------------------------------
            If (GetMamezuShow(GetPicPageNum(IntWk))) And (cAlbumMamezuArray.MamezuShowArray(IntWk)) Then

                '------------------------------------------
                '   画像枠の位置、寸法を取得
                '------------------------------------------
                Call GetRealFolderPageSize(wFolderPageSize)
                Call GetAlbumCommentSize(PageNum, wCommentSize, wFolderPageSize, True)

                ' The picture rectangle is measured from the converted size, as in the Excel 2007
                ' routine.
                Call GetMamezuMeasureSize(GetPicPageNum(IntWk), CommenrW, CommenrH, wRectFEx)

                '-- コメント設定が表示されている時のみ表示 2008.09.27
                If (wCommentSize.Width >= 30) And (wCommentSize.Height >= 30) Then
                    '-------------------------------------------------
                    '   表示する画像のオリジナルのサイズを算出する
                    '-------------------------------------------------
                    '-- コメントの外枠で囲っている場合は、書き込みフラグに対して敏感に反応する	2008.09.28
                    FlagDraw = True

                    ' 拡大率からサイズのスケール調整をして表示する
                    Call MamezuExCopyPicScaling(wRectFEx.sWidth, wRectFEx.sheight, wDestHeightDot, wDestWidthDot, CP)

                    '-----------------------------------------------------------------
                    '   設定したポジションのサイズを取得する（画像の大きさを変更する場合に使用）
                    '-----------------------------------------------------------------
                    Call GetMamezuMeasureSize(GetPicPageNum(IntWk), TCW, CmH, mRectFEx)

                    '-------------------------
                    '   倍率を求める
                    '-------------------------
                    MamezuAdjustScaleX = wRectFEx.sWidth / mRectFEx.sWidth
                    ' These lines overwrite the same module-level scale fields that
                    ' DrawCommentOuterLine sets. Whichever routine ran last decides the values
                    ' that other code sees.
                    MamezuAdjustScaleY = wRectFEx.sheight / mRectFEx.sheight

                    wExt = System.IO.Path.GetExtension(cAlbumMamezuArray.MamezuPicArray(IntWk)).ToUpper

                    ' EMF files become a CreateMamezuEMFPicture result when not saving to Excel,
                    ' and a dummy picture when saving. Other formats always use
                    ' MamezuExCopyPicDraw.
                    If wExt <> ".EMF" Then
                        Pic = MamezuExCopyPicDraw(cAlbumMamezuArray.MamezuPicArray(IntWk), IntWk, CommenrW, CommenrH, wDestHeightDot, wDestWidthDot)
                    Else

                        '-----------------------------
                        '   エクセル出力時の設定
                        '-----------------------------
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                            '-------------------
                            '   印刷時の設定
                            '-------------------
                            Pic = CreateMamezuEMFPicture(cAlbumMamezuArray.MamezuPicArray(IntWk), IntWk, wDestHeightDot, wDestWidthDot, CP)

                        Else
                            '---------------------------------------------
                            '   エクセル出力時の設定（２００７用）
                            '---------------------------------------------
                            Pic = MakeMamezuExCopyDummyPic()

                        End If

                    End If
                    '------------------------------------------
                    '   コメントブロックに画像を書き込む
                    '   2007.12.13
                    '------------------------------------------
                    If Not Pic Is Nothing Then
                        ' Millimetres are converted to twips per axis, as in the Excel 2007
                        ' routine.
                        .Canvas.Draw(Pic, _
                                   CInt(wRectFEx.sLeft * CMillToTwipX), _
                                  CInt(wRectFEx.sTop_Renamed * CMillToTwipY), _
                                   CInt(wRectFEx.sWidth * CMillToTwipX), _
                                  CInt(wRectFEx.sheight * CMillToTwipY), _
                                   True)
                    End If

                    '------------------------------------------
                    '   ハンドルを開放する
                    '------------------------------------------
                    If Not Pic Is Nothing Then
                        ' The handle is deleted only if nonzero, and then the COM wrapper is
                        ' released, after the picture has been drawn.
                        If Pic.Handle <> 0 Then
                            Call DeleteObject(Pic.Handle)
                        End If

                        Call MRComObject(Pic, False)

                    End If

                    Pic = Nothing

                End If
            End If

        End With

        '------------------------------------------------
        '   画像外枠 (限定的なのでコメント枠の概念はない
        '             ため外枠は画像しか関係しない 2008.11.11
        '------------------------------------------------

        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) Then
            ' Bottom borders are written only for Excel save, in separate-comment mode, with
            ' keisen shown.
            If (cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType = cPublicVar.EnumExcelSaveCommentType.MM_Separate) Then
                If (GetKeisenShow(PageNum)) Then

                    '-- 2008.03.18
                    Select Case GetKeisenStyle2(PageNum)
                        ' Same mapping as SetPicBoxLineExcel97: 0_1 gives THIN1, 0_5 gives
                        ' EXTLARGE, 0_08 gives THIN3, 0_4 gives MEDIUM2.
                        Case cBorder.LineWidth_0_1
                            LineWidth = Report.ENUM_LINESTYLE.XLSR97_LINE_THIN1
                        Case cBorder.LineWidth_0_5
                            LineWidth = Report.ENUM_LINESTYLE.XLSR97_LINE_EXTLARGE
                        Case cBorder.LineWidth_0_08
                            LineWidth = Report.ENUM_LINESTYLE.XLSR97_LINE_THIN3
                        Case cBorder.LineWidth_0_4
                            LineWidth = Report.ENUM_LINESTYLE.XLSR97_LINE_MEDIUM2
                    End Select

                    Dim tmpHeight1 As Single
                    Dim tmpHeight2 As Single

                    ' The last row defaults to CellRow + tmpRows, minus one when RowHeight2
                    ' differs between the first and last row.
                    Dim tmpRowIndex As Integer = CellRow + tmpRows  '２００９．１０．１４
                    tmpHeight1 = cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(CellCol, CellRow, CellCol, CellRow).RowHeight2
                    tmpHeight2 = cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(CellCol, CellRow + tmpRows, CellCol, CellRow + tmpRows).RowHeight2
                    If tmpHeight1 <> tmpHeight2 Then
                        tmpRowIndex = tmpRowIndex - 1
                    End If

                    Dim tmpNISUBA As Single = 0
                    ' The same row walk as the Excel 2007 routine, summing RowHeight2 until the
                    ' total passes the scaled picture top. The row before the crossing row becomes
                    ' the last bordered row.
                    If (FlagDraw) Then
                        For j As Integer = CellRow To CellRow + tmpRows
                            tmpNISUBA = tmpNISUBA + cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(CellCol, j, CellCol, j).RowHeight2
                            If (tmpNISUBA > wRectFEx.sTop_Renamed * CMillToPointX) Then
                                tmpRowIndex = j - 1         '２００９．１０．１４
                                Exit For
                            End If

                        Next
                    End If

                    ' Every row in normal mode, every second row from CellRow + 1 in step-by-step
                    ' mode.
                    If m_FlagStepByStepInput = False Then
                        For i As Integer = CellRow To tmpRowIndex  '２００９．１０．１４
                            ' RGB(0,0,0) is 0, so the Or leaves the assigned value equal to
                            ' LineWidth.
                            cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(CellCol, i, CellCol, i).Attr.LineBottom = LineWidth Or RGB(0, 0, 0)
                        Next
                    Else
                        For i As Integer = CellRow + 1 To tmpRowIndex Step 2  '２００９．１０．１４
                            cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(CellCol, i, CellCol, i).Attr.LineBottom = LineWidth Or RGB(0, 0, 0)
                        Next
                    End If

                End If
            End If

        End If

    End Sub

#End Region

#Region "タイトルの外枠でくくる"    '2008.11.21

    '-------------------------------------------------------------------------------
    '   機能：タイトルの外枠でくくる
    '   引数：
    '   戻値：
    '   備考：
    '-------------------------------------------------------------------------------
    Public Sub DrawTitleOuterLine(ByVal CP As cPrinterSetting.vbReportOutPut, _
                                   ByVal PageNum As Integer, _
                                   ByVal CellCol As Integer, _
                                   ByVal CellRow As Integer, _
                                   ByVal TCW As Single, _
                                   ByVal TCH As Single _
                                   )
        ' Ｗ and Ｈ are the title cell size, using the print and preview width coefficients shared
        ' with the comment frame.
        Dim Ｗ As Double
        Dim Ｈ As Double
        Dim RGBColor As Integer
        Dim LineStyle As Integer
        Dim Weight As Integer

        ' Excel save draws no title frame at all.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            Exit Sub
        End If

        Ｗ = Int(TCW / cPrintPreviewEx.ColPoint) * cPrintPreviewEx.ColFactor + (-0.003785141 * TCW + 0.070303366)
        Ｈ = TCH / 0.325 * cPrintPreviewEx.RowFactor

        '------------------------------------------
        '   色
        '------------------------------------------
        RGBColor = GetAlbumRGBColor(cPageAttribute.GetTitleStyleColor(PageNum))

        '------------------------------------------------------------------------
        ' MM_PgNumberStyles1 = 0: MM_PgNumberStyles2 = 1    なしの場合
        ' MM_PgNumberStyles1 = 1: MM_PgNumberStyles2     0    基本罫線１回転
        ' MM_PgNumberStyles1 = 1: MM_PgNumberStyles2     1    基本罫線２回転
        ' MM_PgNumberStyles1 = 1: MM_PgNumberStyles2     2    二重罫線１回転
        ' MM_PgNumberStyles1 = 1: MM_PgNumberStyles2     3    二重罫線２回転
        '------------------------------------------------------------------------
        '-- タイトルブロック
        If cPageAttribute.GetTitleStyle1(PageNum) = OnOffMode.mOff Then
            ' With title style 1 off, only LineStyle is set and no line is drawn.
            LineStyle = 0

        ElseIf cPageAttribute.GetTitleStyle1(PageNum) = OnOffMode.mOn Then

            ' With style 1 on, the width maps to (style, weight) as the other frames do. A full
            ' rectangle is then traced around the cell from (0,0), clockwise, back to the origin.
            Select Case cPageAttribute.GetTitleStyle2(PageNum)
                Case cBorder.LineWidth_0_1   ' LineStyle = 0.1mm
                    LineStyle = 1 : Weight = 1
                Case cBorder.LineWidth_0_5 ' 0.5mm
                    LineStyle = 1 : Weight = 20
                Case cBorder.LineWidth_0_08   ' 0.3mm
                    LineStyle = 3 : Weight = 1
                Case cBorder.LineWidth_0_4
                    LineStyle = 4 : Weight = 1
            End Select

            With cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow)
                '------------------------------------------
                '   上
                '------------------------------------------
                .Canvas.MoveTo(0, 0, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                '------------------------------------------
                '   右
                '------------------------------------------
                .Canvas.LineTo(CInt(Ｗ * CMillToTwipX), 0, _
                            LineStyle, Weight, _
                            RGBColor, , _
                            XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                '------------------------------------------
                '   下
                '------------------------------------------
                .Canvas.LineTo(CInt(Ｗ * CMillToTwipX), CInt(Ｈ * CMillToTwipX), _
                           LineStyle, Weight, _
                           RGBColor, , _
                           XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                '------------------------------------------
                '   左
                '------------------------------------------
                .Canvas.LineTo(0, CInt(Ｈ * CMillToTwipX), _
                           LineStyle, Weight, _
                           RGBColor, , _
                           XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                '------------------------------------------
                '   上
                '------------------------------------------
                .Canvas.LineTo(0, 0, _
                           LineStyle, Weight, _
                           RGBColor, , _
                           XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
            End With

        Else
            ' Any style 1 value other than off or on draws only the bottom edge, from (0, Ｈ) to
            ' (Ｗ, Ｈ), using the same width mapping.
            Select Case cPageAttribute.GetTitleStyle2(PageNum)
                Case cBorder.LineWidth_0_1   ' LineStyle = 0.1mm
                    LineStyle = 1 : Weight = 1
                Case cBorder.LineWidth_0_5   ' 0.5mm
                    LineStyle = 1 : Weight = 20
                Case cBorder.LineWidth_0_08    ' 0.3mm
                    LineStyle = 3 : Weight = 1
                Case cBorder.LineWidth_0_4
                    LineStyle = 4 : Weight = 1
            End Select

            '------------------------------------------
            '   右
            '------------------------------------------
            With cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow)

                .Canvas.MoveTo(0, CInt(Ｈ * CMillToTwipX))
                ' This LineTo passes no arrow type, unlike the full-rectangle branch.
                .Canvas.LineTo(CInt(Ｗ * CMillToTwipX), CInt(Ｈ * CMillToTwipX), _
                                LineStyle, Weight, _
                                RGBColor)
            End With
        End If

    End Sub

#End Region

#Region "表示写真"
    '-------------------------------------------------------------------------------
    '   機能：表示写真
    '   引数：
    '   戻値：
    '   備考：エクセル出力時のみ実行
    '-------------------------------------------------------------------------------
    Public Sub SetPicBoxLine(ByVal CP As cPrinterSetting.vbReportOutPut, _
                              ByVal PageNum As Integer, _
                              ByVal m As Integer, ByVal N As Integer, _
                              ByVal p As Integer, ByVal Q As Integer)
        ' Colour for the cell border, used only in Excel save.
        Dim RGBColor As Integer
        '------------------------------------------
        '   枠消去
        '------------------------------------------
        cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m, N, p, Q).Clear()
        ' The range is cleared in every output mode. For print and preview it is left cleared and
        ' possibly joined, with no box.
        With cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m, N, p, Q).Attr

            ' Columns m and p and rows N and Q follow the Pos argument order used elsewhere. The
            ' range is joined only when it covers more than one cell.
            If (m <> p) Or (N <> Q) Then
                .Joint = True
            End If


            '-- エクセル出力の場合は白枠を取り除く
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                ' The border colour comes from the page's picture style colour.
                RGBColor = GetAlbumRGBColor(cPageAttribute.GetPicStyleColor(PageNum))

                ' Picture style 1 off sets an explicit no-border box. Otherwise the width maps to
                ' PEN1, PEN16, PEN4 or PEN3, and an unmatched width leaves the cleared range with
                ' no box.
                If GetPicStyle1(PageNum) = OnOffMode.mOff Then

                    .Box(XlsxReport.XLSX_BORDERSTYLE.XLSX_BORDER_NONE)
                Else
                    Select Case GetPicStyle2(PageNum)
                        Case cBorder.LineWidth_0_1 ' 0.1mm
                            .Box(XlsxReport.XLSX_BORDERSTYLE.XLSX_BORDER_PEN1, , RGBColor)

                        Case cBorder.LineWidth_0_5    '-- 0.5mm
                            .Box(XlsxReport.XLSX_BORDERSTYLE.XLSX_BORDER_PEN16, , RGBColor)

                        Case cBorder.LineWidth_0_08   '-- 0.3mm
                            .Box(XlsxReport.XLSX_BORDERSTYLE.XLSX_BORDER_PEN4, , RGBColor)

                        Case cBorder.LineWidth_0_4
                            .Box(XlsxReport.XLSX_BORDERSTYLE.XLSX_BORDER_PEN3, , RGBColor)


                    End Select

                End If

            End If

        End With
    End Sub
#End Region

    '-------------------------------------------------------------------------------
    '   機能：
    '   引数：
    '   戻値：
    '   備考：エクセル出力時のみ実行
    '-------------------------------------------------------------------------------
    Public Sub SetPicBoxLineExcel97(ByVal CP As cPrinterSetting.vbReportOutPut, _
                                    ByVal PageNum As Integer, _
                                    ByVal m As Integer, ByVal N As Integer, _
                                    ByVal p As Integer, ByVal Q As Integer)

        Dim RGBColor As Integer

        '------------------------------------------
        '   枠消去
        '------------------------------------------
        cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(m, N, p, Q).Clear()
        ' Same flow as SetPicBoxLine, but on the Excel97 report, where Box is a property set to
        ' one value.
        With cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(m, N, p, Q).Attr

            If (m <> p) Or (N <> Q) Then
                .Joint = True
            End If


            '-- エクセル出力の場合は白枠を取り除く
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                ' The Excel97 path uses a colour index from GetVBReportExcel97RGBColorIndex rather
                ' than an RGB value, and adds it to the line style enum below.
                RGBColor = GetVBReportExcel97RGBColorIndex(cPageAttribute.GetPicStyleColor(PageNum))

                ' Off gives XLSR97_LINE_NONE. Otherwise Box gets line style plus colour index. An
                ' unmatched width assigns nothing after the Clear.
                If GetPicStyle1(PageNum) = OnOffMode.mOff Then

                    .Box = Report.ENUM_LINESTYLE.XLSR97_LINE_NONE
                Else
                    Select Case GetPicStyle2(PageNum)
                        Case cBorder.LineWidth_0_1 ' 0.1mm
                            .Box = Report.ENUM_LINESTYLE.XLSR97_LINE_THIN1 + RGBColor

                        Case cBorder.LineWidth_0_5    '-- 0.5mm
                            .Box = Report.ENUM_LINESTYLE.XLSR97_LINE_EXTLARGE + RGBColor

                        Case cBorder.LineWidth_0_08   '-- 0.3mm
                            .Box = Report.ENUM_LINESTYLE.XLSR97_LINE_THIN3 + RGBColor

                        Case cBorder.LineWidth_0_4
                            .Box = Report.ENUM_LINESTYLE.XLSR97_LINE_MEDIUM2 + RGBColor

                    End Select

                End If

            End If

        End With

    End Sub

#Region "ヘッダーロゴ"

    '-------------------------------------------------------------------------------
    '   機能：ヘッダーロゴ
    '   引数：
    '   戻値：
    '   備考：
    '-------------------------------------------------------------------------------
    Public Sub DrawHeaderLogo(ByVal CP As cPrinterSetting.vbReportOutPut, _
                               ByVal PageNum As Integer, _
                               ByVal CellCol As Integer, _
                               ByVal CellRow As Integer, _
                               ByVal HeaderW As Single, _
                               ByVal HeaderH As Single, _
                               ByVal FlagExcel2007 As Boolean, _
                               ByVal Index As Integer, _
                               ByVal tmpTotalSheetNum As Integer, _
                               ByVal PreTotalRow As Integer _
                               )

        ' GetBitmapObject fills bm, and its pixel width and height size the logo.
        Dim bm As cPublicVar.BitmapEx
        Dim wwidth As Single
        Dim wheight As Single
        Dim Ｗ As Single
        Dim Ｈ As Single
        Dim ImageH As Single
        Dim ScaleRate As Single
        Dim ImageW As Single
        Dim ImageY As Single
        Dim ImageX As Single
        '--------------------------------------------
        '   表示しない場合は処理を抜ける	2010.02.09
        '--------------------------------------------
        If (cPageAttribute.GetHeaderLogoFlagShow(PageNum) = False) Then Exit Sub

        '--------------------------------------------
        '   イメージが存在しない場合は処理を抜ける
        '--------------------------------------------
        If (cPrintPreviewEx.HeaderLogoPicture Is Nothing) Then Exit Sub
        '------------------------------------

        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            Ｗ = Int(HeaderW / cPrintPreviewEx.ColPoint) * cPrintPreviewEx.ColFactor + _
                       (-0.003785141 * HeaderW + 0.070303366)
            Ｈ = (HeaderH / 0.325 * cPrintPreviewEx.RowFactor)
        Else '二〇〇八．一〇．二〇

            ' The list is created on first use and then kept, so records from every Excel-save
            ' call build up in it.
            If cPrintPreviewEx.m_ExcelSaveHeaderLogoInfoArrayList Is Nothing Then
                cPrintPreviewEx.m_ExcelSaveHeaderLogoInfoArrayList = New ArrayList
            End If

            ' In Excel save, each call records where the logo belongs and returns without drawing.
            ' RowIndex is made absolute by adding PreTotalRow: for example, PreTotalRow 40 and
            ' CellRow 3 give 43.
            Dim mExcelSaveHeaderLogoInfo As cPrintPreviewEx.ExcelSaveLogoInfo '-- 2008.01.09  1ページ分設定

            mExcelSaveHeaderLogoInfo.GroupIndex = Index
            mExcelSaveHeaderLogoInfo.SheetNum = tmpTotalSheetNum
            mExcelSaveHeaderLogoInfo.ColIndex = CellCol
            mExcelSaveHeaderLogoInfo.RowIndex = PreTotalRow + CellRow
            mExcelSaveHeaderLogoInfo.PageNum = PageNum
            cPrintPreviewEx.m_ExcelSaveHeaderLogoInfoArrayList.Add(mExcelSaveHeaderLogoInfo)
            Exit Sub

        End If

        '------------------------------------------------------------------
        '   画像の大きさにより各セル範囲にフィットさせる
        '------------------------------------------------------------------

        'イメージの幅、高さ用パラメータの定義

        '------------------------------------------------------------------
        '   オリジナル画像のサイズをミリにて算出
        '------------------------------------------------------------------
        Call GetBitmapObject(cPrintPreviewEx.HeaderLogoPicture.Handle, Marshal.SizeOf(GetType(cPublicVar.BitmapEx)), bm)

        ' Bitmap pixels are converted to millimetres per axis.
        wwidth = bm.bmWidth * CPixelToMillX
        wheight = bm.bmHeight * CPixelToMillY

        '-------------------------------------------------------------------
        '   オリジナル画像を縮小する場合、ｙ軸からアスペクト比を求める
        '-------------------------------------------------------------------
        ImageH = cPageAttribute.GetHeaderLogoHeight(PageNum)
        ' The logo is scaled to the configured height while keeping its aspect ratio. For example,
        ' ImageH 10 with a bitmap of 60 by 20 mm gives ScaleRate 0.5 and ImageW 30. A zero bitmap
        ' height makes this Single division give Infinity.
        ScaleRate = ImageH / wheight
        ImageW = wwidth * ScaleRate

        '-------------------------------------------------------------------
        '   縦横位置合わせ
        '-------------------------------------------------------------------

        ImageY = ImageH

        ' Left alignment insets 1 mm, centre gives (Ｗ - ImageW) / 2, and right leaves 1 mm on the
        ' right. For example, Ｗ 100 and ImageW 30 give 35 for centre and 69 for right. An
        ' unmatched value leaves ImageX at 0.
        Select Case cPageAttribute.GetHeaderLogoAlignH(PageNum)
            Case mObjectCommon.nAlignH.mm_hLeft
                ImageX = 1
            Case mObjectCommon.nAlignH.mm_Center
                ImageX = (Ｗ - ImageW) / 2
            Case mObjectCommon.nAlignH.mm_hRight
                If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                    ImageX = Ｗ - ImageW - 1
                Else
                    ImageX = Ｗ - ImageW
                End If
        End Select

        ' ImageY was preset to ImageH, so centre and down subtract the logo height. For example, Ｈ
        ' 20 and ImageH 10 give 0 for up, 5 for centre and 10 for down. An unmatched value keeps
        ' ImageY equal to ImageH.
        Select Case cPageAttribute.GetHeaderLogoAlignV(PageNum)
            Case mObjectCommon.nAlignV.mm_vUp
                ImageY = 0
            Case mObjectCommon.nAlignV.mm_vCenter
                ImageY = (Ｈ - ImageY) / 2
            Case mObjectCommon.nAlignV.mm_vDown
                ImageY = Ｈ - ImageY
        End Select


        ' FlagExcel2007 picks which report canvas gets the logo. Both convert the millimetre
        ' position and size to twips per axis.
        If FlagExcel2007 = True Then
            With cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow)
                .Canvas.Draw(cPrintPreviewEx.HeaderLogoPicture, CInt(ImageX * CMillToTwipX), CInt(ImageY * CMillToTwipY), CInt(ImageW * CMillToTwipX), CInt(ImageH * CMillToTwipY), False)
            End With
        Else

            With cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(CellCol, CellRow, CellCol, CellRow)
                .Canvas.Draw(cPrintPreviewEx.HeaderLogoPicture, CInt(ImageX * CMillToTwipX), CInt(ImageY * CMillToTwipY), CInt(ImageW * CMillToTwipX), CInt(ImageH * CMillToTwipY), False)
            End With

        End If

    End Sub

#End Region

End Module
