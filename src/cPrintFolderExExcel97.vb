' Lays out and writes the cover page of a folder print onto the print preview form's XlsReport
' component, as a grid of five columns and fourteen rows. The paper size and orientation come from
' the shared settings in cPublicVar, and they choose the margins, the column widths and the row
' heights. The title, ten label/contents row pairs and an optional logo image are then written
' into that grid, along with an optional outer frame. For an Excel save with page roll, an extra
' offset column (portrait) or row (landscape) is placed first, and every later position is shifted
' by LineBottom (columns) or LineTop (rows). The method ends by moving to the next page and
' storing the grid size in cPrintFolderEx.m_CoverTotalCol and m_CoverTotalRow, where the closing
' page break is placed.
Partial Module cPrintFolderExExcel97

    '---------------------------------------------------------------------------
    '   印刷　表紙
    '---------------------------------------------------------------------------
    Private Sub PrintCoverDrawFor袋とじExcel97(ByVal CP As cPrinterSetting.vbReportOutPut)
        Dim hgt As Integer
        Dim wid As Integer
        ' Width of the contents column in millimetres, derived from CoverContentsWidthIndex; once
        ' the columns are sized it is reused to hold a font size.
        Dim CDrawSp As Single
        Dim Xind As Integer
        Dim shp As XlsxReport.XLSX_SHAPELINESTYLE
        Dim f2 As Single
        Dim f1 As Single
        Dim PicWF As Single
        Dim PicHF As Single
        Dim PicW As Single
        Dim PicH As Single
        Dim PicFN As stdole.IDispatch
        Dim PicKukakuMp As Integer
        Dim myPath As String
        Dim PicType As Integer
        Dim CellColCnt As Integer
        Dim CellRowCnt As Integer
        ' LineTop and LineBottom are 0 or 1 offsets; despite their names, LineTop shifts rows and
        ' LineBottom shifts columns.
        Dim LineTop As Integer
        Dim LineRight As Integer
        Dim LineBottom As Integer
        Dim LineLeft As Integer
        Dim PaperHeight As Single
        Dim photowidth As Integer
        Dim ContentsIdx As Integer

        Dim MarginR As Integer
        Dim MarginT As Integer
        Dim LpX As Integer
        Dim fcolor As Integer
        Dim LpY As Integer
        Dim MarginB As Integer
        Dim FlagOutLine As Integer
        Dim CoverPaperSize As String

        Dim ppp As Single
        Dim PaperOrientation As Integer
        Dim FixPaper As Integer
        Dim sp As Integer
        Dim tp As Integer
        Dim lp As Integer
        Dim rp As Integer
        Dim PaperWidth As Single
        Dim MarginL As Integer

        shp = 1
        FlagOutLine = 0

        Xind = RGB(0, 0, 0)

        ' 用紙サイズと向きを印刷フォームに設定
        '   FlagCoverPrintOrientation = 0:縦
        '                             = 1:横
        ' 判定　アルバムフォルダに設定されている用紙サイズ
        PaperOrientation = cPublicVar.FlagCoverPrintOrientation
        ' PaperWidth and PaperHeight get no other assignment in this method, so every width and
        ' height below rests on what this call leaves in them.
        cPrintFolderEx.GetAlbumFolderPaperSizeEx(cPublicVar.m_FlagPaperSize, _
                         PaperOrientation, PaperWidth, PaperHeight, True)

        ' 用紙サイズ・向きによる定型紙ID
        Select Case cPublicVar.m_FlagPaperSize
            Case 1      ' A4
                If PaperOrientation = 0 Then
                    FixPaper = 0
                Else
                    FixPaper = 1
                End If
            Case 2      ' L版
                If PaperOrientation = 0 Then
                    FixPaper = 6
                Else
                    FixPaper = 7
                End If
                ' 2014.04.15サイズ変更
            Case 3, 4, 5, 6      ' L版
                If PaperOrientation = 0 Then
                    FixPaper = 6
                Else
                    FixPaper = 7
                End If
                ' サイズ増　end
        End Select

        ' 余白設定
        lp = cPublicVar.Lmargin(FixPaper)
        rp = cPublicVar.Rmargin(FixPaper)
        tp = cPublicVar.Umargin(FixPaper)
        sp = cPublicVar.Dmargin(FixPaper)

        ' 表紙内容の幅
        CDrawSp = (cPublicVar.CoverContentsWidthIndex + 5) * 10

        ' 項目幅
        wid = (cPublicVar.CoverItemWidthIndex + 1) * 10

        ' 余白幅
        '2端に余白スペースを作り印刷領域を求める
        f1 = (PaperWidth - wid - 5 - CDrawSp - lp - rp) / 2
        ' f1 is each side gap left after the label, the 5-wide spacer, the contents width and
        ' both margins. With PaperWidth 210, wid 30 (index 2), CDrawSp 100 (index 5) and lp = rp =
        ' 10, f1 is (210-30-5-100-20)/2 = 27.5.
        If f1 < 1 Then
            'スペース作成でならなければ枠幅を小さくする
            ContentsIdx = cPublicVar.CoverContentsWidthIndex
            ' Steps the contents width index down until both side gaps are at least 1. For
            ' example, PaperWidth 210, wid 50, lp = rp = 10 and index 12 give f1 = -17.5; indexes
            ' 11, 10 and 9 still give negative gaps, and index 8 (CDrawSp 130) gives 2.5, so 8 is
            ' kept. If index 5 still fails, or the index is already below 5, the stored index is
            ' unchanged and f1 stays below 1.
            For LpY = ContentsIdx To 5 Step -1
                CDrawSp = (LpY + 5) * 10
                f1 = (PaperWidth - wid - 5 - CDrawSp - lp - rp) / 2
                If f1 >= 1 Then
                    ' The narrowed index is written back to the shared setting, so it also affects
                    ' later covers and anything else that reads it.
                    cPublicVar.CoverContentsWidthIndex = LpY
                    Exit For
                End If
            Next LpY
        End If

        ' 行数
        Dim HeightLine As Integer = 14

        ' 余白設定
        With cPrinterSetting.PrintPreviewForm.XlsReport1
            ' 印刷用紙の設定
            SetVBReportExcel97FolderPaperSize(cPublicVar.m_FlagPaperSize, PaperOrientation)

            ' Margins come from the folder settings except for an Excel save with page roll.
            ' There, portrait keeps the smaller of lp/rp and sets MarginR to 0, and landscape
            ' keeps the smaller of tp/sp and sets MarginB to 0. The difference is added back as the
            ' extra grid column or row below, so the printed area still sits where the other
            ' outputs place it.
            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                If PaperOrientation = 0 Then
                    .Page.Attr.Margin(lp, lp, tp, sp)
                Else
                    .Page.Attr.Margin(lp, rp, tp, tp)
                End If
            Else
                If PaperOrientation = 0 Then
                    If lp >= rp Then
                        MarginL = rp
                    Else
                        MarginL = lp
                    End If
                    MarginR = 0
                    MarginT = tp
                    MarginB = sp
                    .Page.Attr.Margin(MarginL, MarginR, MarginT, MarginB)
                Else
                    If tp >= sp Then
                        MarginT = sp
                    Else
                        MarginT = tp
                    End If
                    MarginB = 0
                    MarginL = lp
                    MarginR = rp
                    .Page.Attr.Margin(MarginL, MarginR, MarginT, MarginB)
                End If
            End If

            ' 縦横サイズ比率は1mmが0.26行、1.5mmが1行
            '           12mmが83行、22mmが150行

            ' プレビュー時のキャプション設定
            cPrinterSetting.PrintPreviewForm.XlsReport1.Option.ViewCaption = "印刷プレビュー "

            'ダイアログのプレビューボタンを隠し　サイズを縮小
            cPrinterSetting.PrintPreviewForm.XlsReport1.Option.ViewSaveButtonHide = True

            '『プリント領域を薄い色で表示します』
            cPrinterSetting.PrintPreviewForm.XlsReport1.Option.DspMarginArea = True

            'プレビュー表示なるべくウィンドウ枠に合わせる
            cPrinterSetting.PrintPreviewForm.XlsReport1.Option.ViewZoom = -1

            '自動ズーム時の倍率の判定の仕方
            cPrinterSetting.PrintPreviewForm.XlsReport1.Option.CanvasScale = 6


            ' 行は行数、列は一列のミリ数で計算　要注意
            ' 行数の拡大率
            f1 = (PaperWidth - wid - 5 - CDrawSp - lp - rp) / 2
            ' Fourteen equal rows share the height left after the top and bottom margins. For
            ' example, PaperHeight 297 with tp = sp = 10 gives 277/14 ≈ 19.79, and the row height
            ' set is 19.79/0.325 ≈ 60.9.
            f2 = (PaperHeight - tp - sp) / HeightLine

            ' In the column setup below, LpY counts columns; later in the method it is reused for
            ' rows.
            LpY = 0
            LineBottom = 0
            'ポイントは1ミリが2.845で　　　12列単位が測定限界
            'スペースが例えば2　とすると　2/2.845＝0.703　　12列がこの場合は43.316となる
            If PaperOrientation = 0 And (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True) Then
                '余白A4専用　エクセル出力時のみ
                .Pos(LpY, 0, LpY, 0).ColWidth = Math.Abs(lp - rp) / cPrintPreviewEx.ColPoint
                ' The offset column is column 0, so every cover column that follows moves one to
                ' the right.
                LpY += 1
                LineBottom = 1
            End If
            '計算を幅広にし　カラムがかからないようにしてみる
            .Pos(LpY, 0, LpY, 0).ColWidth = Int(f1 / cPrintPreviewEx.ColPoint)
            LpY += 1
            ' Label column, wid millimetres wide; Int truncates each column width, so the sum can
            ' fall slightly short of the paper width.
            .Pos(LpY, 0, LpY, 0).ColWidth = Int(wid / cPrintPreviewEx.ColPoint)
            LpY += 1
            ' Fixed 5 mm spacer between the label and contents columns.
            .Pos(LpY, 0, LpY, 0).ColWidth = Int(5 / cPrintPreviewEx.ColPoint)
            LpY += 1
            ' Contents column; it stays CDrawSp wide even when f1 could not be made positive.
            .Pos(LpY, 0, LpY, 0).ColWidth = Int(CDrawSp / cPrintPreviewEx.ColPoint)
            LpY += 1
            ' The right gap equals the left gap, which centres the label, spacer and contents
            ' block between the margins.
            .Pos(LpY, 0, LpY, 0).ColWidth = Int(f1 / cPrintPreviewEx.ColPoint)
            ' Column count: 5, or 6 with the offset column; it is later used as the column of the
            ' closing page break.
            cPrintFolderEx.m_CoverTotalCol = LpY + 1

            ' LpX counts rows here.
            LpX = 0
            LineTop = 0
            If PaperOrientation = 1 And (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True) Then
                '余白A4専用　ボード出力時のみ
                .Pos(0, LpX, 0, LpX).RowHeight = Math.Abs(tp - sp) / 0.325
                LpX += 1
                LineTop = 1
            End If
            ' All fourteen rows get the same height, taken from f2.
            For LpY = 0 To HeightLine - 1
                .Pos(0, LpX, 0, LpX).RowHeight = f2 / 0.325
                LpX += 1
            Next LpY
            ' Row count: 14, or 15 with the offset row; it is later used as the row of the closing
            ' page break.
            cPrintFolderEx.m_CoverTotalRow = LpX
            ' 使用開始は1と14のようだ
            .Page.Start(1, HeightLine + LineTop)

            ' 表紙枠外罫線
            If cPublicVar.m_CoverFrameKind = cPublicVar.EnumFrameKind.MM_RuledLine And cPublicVar.CoverOuterLineIndex = 0 Then
                ' The box spans the five cover columns and all fourteen rows, starting after any
                ' offset column or row.
                If cPublicVar.CoverOuterLineBoldIndex = 0 Then
                    .Pos(LineBottom, LineTop, LineBottom + 4, LineTop + HeightLine - 1).Attr.Box() = 117440520
                Else
                    .Pos(LineBottom, LineTop, LineBottom + 4, LineTop + HeightLine - 1).Attr.Box() = 33554440
                End If
            End If

            ' 表紙タイトル
            LpY = LineBottom + 1
            ' The title row is the first cover row after the offset, and the title starts in the
            ' label column.
            LpX = LineTop + 1

            ' == 項目 ==
            .Pos(LpY, LpX, LpY + 2, LpX).Attr.Joint = True

            ' フォントの設定
            .Pos(LpY, LpX, LpY + 2, LpX).Attr.FontName = _
                mFontName.GetFontNameArray(cPublicVar.CoverTitleFontNameIndex)

            ' retFontSize turns the stored index into the point size.
            .Pos(LpY, LpX, LpY + 2, LpX).Attr.FontPoint = _
                cDrawPicture.retFontSize(cPublicVar.CoverTitleFontSizeIndex)

            ' A bold index of 0 means regular weight.
            If cPublicVar.CoverTitleFontBoldIndex = 0 Then
                .Pos(LpY, LpX, LpY + 2, LpX).Attr.FontStyle = 0
            Else
                .Pos(LpY, LpX, LpY + 2, LpX).Attr.FontStyle = 1
            End If
            ' The underline index is inverted: 0 turns underlining on and any other value turns it
            ' off.
            If cPublicVar.CoverTitleUnderLineIndex = 0 Then
                .Pos(LpY, LpX, LpY + 2, LpX).Attr.FontULine = 1
            Else
                .Pos(LpY, LpX, LpY + 2, LpX).Attr.FontULine = 0
            End If

            '表紙の配置
            .Pos(LpY, LpX, LpY + 2, LpX).Attr.PosHorz() = 22
            .Pos(LpY, LpX, LpY + 2, LpX).Attr.PosVert = 2

            ' The text goes into the first cell of the joined range, so it spans the label, spacer
            ' and contents columns.
            .Pos(LpY, LpX, LpY, LpX).Str() = cPublicVar.CoverTitleCandidates(cPublicVar.CoverTitleIndex)

            ' == 項目 ==
            CDrawSp = cDrawPicture.retFontSize(cPublicVar.CoverItemFontSizeIndex)

            ' The roles swap here: LpY now walks rows 3 to 12 after the offset, and LpX is the
            ' label column.
            LpY = 3 + LineTop
            LpX = 1 + LineBottom
            ' Ten items, one per row; Xind indexes FlagCoverShowCheck, CoverItemIndex and
            ' CoverContents in step.
            For Xind = 0 To 9
                .Pos(LpX, LpY, LpX, LpY).Attr.FontName = _
                    mFontName.GetFontNameArray(cPublicVar.CoverItemFontNameIndex)
                .Pos(LpX, LpY, LpX, LpY).Attr.FontPoint = CDrawSp
                If cPublicVar.CoverItemFontBoldIndex = 0 Then
                    .Pos(LpX, LpY, LpX, LpY).Attr.FontStyle = 0
                Else
                    .Pos(LpX, LpY, LpX, LpY).Attr.FontStyle = 1
                End If
                .Pos(LpX, LpY, LpX, LpY).Attr.PosVert = 2

                ' Alignment values other than 0 to 3 leave the cell's horizontal position unset.
                Select Case cPublicVar.CoverItemAlignIndex
                    Case 0
                        .Pos(LpX, LpY, LpX, LpY).Attr.PosHorz() = 21
                    Case 1
                        .Pos(LpX, LpY, LpX, LpY).Attr.PosHorz() = 22
                    Case 2
                        .Pos(LpX, LpY, LpX, LpY).Attr.PosHorz() = 23
                    Case 3
                        ' In mode 3 the position depends on chkMoji's result for the item's label
                        ' text.
                        If cAlbum2.chkMoji(cPublicVar.CoverItemCandidates(cPublicVar.CoverItemIndex(Xind))) = False Then
                            .Pos(LpX, LpY, LpX, LpY).Attr.PosHorz() = 22
                        Else
                            .Pos(LpX, LpY, LpX, LpY).Attr.PosHorz() = 27
                        End If
                End Select

                If cPublicVar.FlagCoverShowCheck(Xind) = True Then
                    ' Item 1 is the logo row, so it never gets a bottom line, whatever the
                    ' underline setting.
                    If cPublicVar.CoverItemIndex(Xind) <> 1 And _
                            cPublicVar.CoverItemUnderLineIndex = 0 Then
                        .Pos(LpX, LpY, LpX, LpY).Attr.LineBottom() = 117440512
                    Else
                        .Pos(LpX, LpY, LpX, LpY).Attr.LineBottom() = 0
                    End If

                    ' Item index 0 shows as a blank cell that can still carry the underline.
                    If cPublicVar.CoverItemIndex(Xind) = 0 Then
                        .Pos(LpX, LpY, LpX, LpY).Str() = ""
                    Else
                        If cPublicVar.CoverItemIndex(Xind) = 1 Then
                            ' 表紙ロゴマークの獲得
                            ' 写真セルの位置計算
                            myPath = cAlbum1.GetCoverLogoFilePath
                            ' If no picture comes back, the logo row stays empty.
                            PicFN = cPrintAttr.MakeCoverPicture(myPath, PicKukakuMp, PicType, False)
                            If Not PicFN Is Nothing Then
                                ' The logo is m_CoverLogoWidth * 10 millimetres wide, and its
                                ' height follows the ratio PicType / PicKukakuMp; width 50 with
                                ' ratio 3/4 gives a height of 37.5.
                                PicW = cPublicVar.m_CoverLogoWidth * 10
                                PicH = PicW * PicType / PicKukakuMp

                                ' The logo is anchored at column 0 of the logo row and centred
                                ' across the printable width; y = f2 - PicH puts its bottom edge
                                ' at f2 below the cell's top.
                                .Pos(0, LpY, 0, LpY).Canvas.Draw(PicFN, (PaperWidth - lp - rp - PicW) / 2, _
                                         f2 - PicH, PicW, PicH, False)
                                ' The picture object is released right after drawing, so it is not
                                ' reused on later calls.
                                cPrintAttr.DeleteCoverPicture(PicFN)
                            End If
                        Else
                            .Pos(LpX, LpY, LpX, LpY).Str() = cPublicVar.CoverItemCandidates(cPublicVar.CoverItemIndex(Xind))
                        End If
                    End If
                Else
                    ' Hidden rows are cleared of both text and bottom line, which removes anything
                    ' an earlier cover left in the cell.
                    .Pos(LpX, LpY, LpX, LpY).Attr.LineBottom() = 0
                    .Pos(LpX, LpY, LpX, LpY).Str() = ""
                End If
                LpY += 1
            Next

            ' 表紙内容
            CDrawSp = cDrawPicture.retFontSize(cPublicVar.CoverContentsFontSizeIndex)

            ' Contents go in column 3 after the offset, on the same rows as their labels.
            LpY = 3 + LineTop
            LpX = 3 + LineBottom
            For Xind = 0 To 9
                ' OverReturn lets long contents wrap within the fixed-width contents column.
                .Pos(LpX, LpY, LpX, LpY).Attr.OverReturn = True
                .Pos(LpX, LpY, LpX, LpY).Attr.FontName = _
                    mFontName.GetFontNameArray(cPublicVar.CoverContentsFontNameIndex)
                .Pos(LpX, LpY, LpX, LpY).Attr.FontPoint = CDrawSp
                If cPublicVar.CoverContentsFontBoldIndex = 0 Then
                    .Pos(LpX, LpY, LpX, LpY).Attr.FontStyle = 0
                Else
                    .Pos(LpX, LpY, LpX, LpY).Attr.FontStyle = 1
                End If
                .Pos(LpX, LpY, LpX, LpY).Attr.PosVert = 2
                ' Only alignment 0 and 1 are handled for contents; other values leave the position
                ' unset.
                Select Case cPublicVar.CoverContentsAlignIndex
                    Case 0
                        .Pos(LpX, LpY, LpX, LpY).Attr.PosHorz() = 21
                    Case 1
                        .Pos(LpX, LpY, LpX, LpY).Attr.PosHorz() = 22
                End Select
                ' The underline rule matches the label column, so a label and its contents are
                ' underlined together.
                If cPublicVar.FlagCoverShowCheck(Xind) = True Then
                    If cPublicVar.CoverItemIndex(Xind) <> 1 And _
                            cPublicVar.CoverContentsUnderLineIndex = 0 Then
                        .Pos(LpX, LpY, LpX, LpY).Attr.LineBottom() = 117440512
                    Else
                        .Pos(LpX, LpY, LpX, LpY).Attr.LineBottom() = 0
                    End If

                    If cPublicVar.CoverItemIndex(Xind) = 0 Then
                        .Pos(LpX, LpY, LpX, LpY).Str() = ""
                    Else
                        If cPublicVar.CoverItemIndex(Xind) = 1 Then
                            ' do Nothing
                        Else
                            ' Contents are taken by row position Xind, not by the item index
                            ' chosen for that row.
                            .Pos(LpX, LpY, LpX, LpY).Str() = cPublicVar.CoverContents(Xind)
                        End If
                    End If
                Else
                    .Pos(LpX, LpY, LpX, LpY).Attr.LineBottom() = 0
                    .Pos(LpX, LpY, LpX, LpY).Str() = ""
                End If
                LpY += 1
            Next

            ' 表紙内容=========================================
            ' 余白設定
            .Page.Next(True)

            ' MarginL, MarginR, MarginT and MarginB are set only in the roll-save branch above, and
            ' this is the same condition. The new page repeats them because its page settings
            ' are not carried over.
            If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True) Then
                '新ページに移行時Hページサイズの設定が無効なため　エクセル出力時のみ
                .Page.Attr.PageOrder() = 1
                ' The margin variables reused here were set by the same roll-save condition
                ' earlier, so they hold this cover's values.
                If PaperOrientation = 0 Then
                    .Page.Attr.Size(2, , 9)
                    .Page.Attr.Margin(MarginL, MarginR, MarginT, MarginB)
                Else
                    .Page.Attr.Size(0, , 9)
                    .Page.Attr.Margin(MarginL, MarginR, MarginT, MarginB)
                End If
            End If
            ' OverFit is switched on after the cover is written, for the output that follows.
            .Option.OverFit = True
            ' The break sits at the cell just past the last cover column and row.
            .Pos(cPrintFolderEx.m_CoverTotalCol, cPrintFolderEx.m_CoverTotalRow, cPrintFolderEx.m_CoverTotalCol, cPrintFolderEx.m_CoverTotalRow).Break = True

        End With
    End Sub

End Module
