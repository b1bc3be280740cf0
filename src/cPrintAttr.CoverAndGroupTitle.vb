' Lays out report pages as grids of cells on the preview form's report controls: one cover page,
' one group-title page per call, and a label for empty picture slots. Each page routine reads the
' paper size and orientation and indexes the margin tables with 2 * paper size + orientation. It
' then sizes a five-column grid and sets row heights before calling Page.Start, fills and styles
' cells, and finishes with Page.Next. When cPrinterSetting.m_FlagPageRoll is set, each page
' routine adds a second page holding a single space, so the drawn page is followed by a blank one.
' Methods ending in Excel97 drive XlsReport1 with Report enums, the others drive XlsxReport1 with
' XLSX enums, and grid column and row totals are published to cPrintFolderEx.
Option Strict Off
Option Explicit On

Imports stdole
Imports XlsxReport
Imports AxXlsxReport
Imports AxReport

Partial Module cPrintAttr

    '表紙行数

    '小計、グループタイトル描画用

    Public Sub PrintCoverDrawExcel97()


        Dim COL1, COL2, COL3, COL4, COL5 As Single
        Dim i, j, ii, m, N As Integer
        Dim temp As Single
        Dim PicH, PicW As Integer
        Dim m_lineStyle As XlsxReport.XLSX_SHAPELINESTYLE
        Dim ShowCoverPicture As stdole.IDispatch

        Dim CoverContentsStr As String
        Dim tmpCoverItem As Integer

        m_lineStyle = XLSX_SHAPELINESTYLE.SHAPELINESTYLE_SOLID
        tmpCoverItem = 0

        Dim lBlack As Integer = RGB(0, 0, 0)
        Dim nLeft As Integer
        Dim nRight As Integer
        Dim nTop As Integer
        Dim nBottom As Integer
        Dim lCoverRowConst As Integer
        Dim m_uHei As Single
        Dim m_uWid As Single
        Dim COLLRulepointUnit As Single
        Dim nIndex As Integer

        Dim nPaperOrientation As Integer

        ' Orientation comes from the cover-specific flag and feeds both the paper-size lookup and
        ' the margin-table index below.
        nPaperOrientation = cPublicVar.FlagCoverPrintOrientation

        GetAlbumPaperSizeEx(cPublicVar.m_FlagPaperSize, nPaperOrientation, m_uWid, m_uHei, True)
        ' Margin tables hold two entries per paper size, one per orientation value: paper size 3
        ' with orientation 1 reads entry 7.
        nIndex = 2 * cPublicVar.m_FlagPaperSize + nPaperOrientation

        nLeft = Lmargin(nIndex)
        nRight = Rmargin(nIndex)
        nTop = Umargin(nIndex)
        nBottom = Dmargin(nIndex)

        'Report縮尺 1:1

        '第１回目計算  偶数ページ        A1-A3用紙のみ
        '余白、XY座標はポイント（本文部）
        COL5 = (cPublicVar.CoverContentsWidthIndex + 5) * 10
        ' Item column width is (index + 1) * 10 and the contents column set just above is (index +
        ' 5) * 10, so index 3 gives 40 and 120; COL1 is what remains, split into two equal filler
        ' columns.
        COL4 = (cPublicVar.CoverItemWidthIndex + 1) * 10
        '左２列  ミリ制部
        COL3 = 5
        '残り部分（真ん中の2列）
        COL1 = (m_uWid - nLeft - COL4 - COL3 - COL5 - nRight) / 2

        '  幅に余裕が無い場合は項目名幅を狭くする
        If COL1 < 1 Then
            ' When the fixed columns overflow the printable width, the contents column shrinks in
            ' steps of 10 from its current index down to 5 until each filler is at least 1.
            ' Example: width 210, margins 20 and 20, item 40, gap 5 and index 10 (150) leave -12.5
            ' per side; index 9 gives -7.5, 8 gives -2.5, 7 gives 2.5 and is kept.
            nIndex = cPublicVar.CoverContentsWidthIndex

            For nI As Integer = nIndex To 5 Step -1
                COL5 = (nI + 5) * 10

                If (m_uWid - nLeft - COL4 - COL3 - COL5 - nRight) / 2 >= 1 Then
                    ' The chosen index is written back to the shared setting, so later reads of
                    ' CoverContentsWidthIndex see the narrowed width. If the loop runs without a
                    ' fit, the setting is unchanged but COL5 is left at the width for index 5,
                    ' which is 100.
                    cPublicVar.CoverContentsWidthIndex = nI
                    Exit For
                End If
            Next
        End If


        With cPrinterSetting.PrintPreviewForm.XlsReport1


            ' Row count of the cover grid; every row gets an equal share of the printable height.
            lCoverRowConst = cPrintAttr.m_CoverRowConst

            ' Paper size and orientation are applied to the control before margins and grid sizes,
            ' using the same values that produced m_uWid and m_uHei.
            cPrintPreviewExExcel97.SetVBReportPaperSizeExcel97(cPublicVar.m_FlagPaperSize, nPaperOrientation)

            ' Top and bottom spacing both take m_TBSpace, converted with CInt.
            .Page.Attr.Margin(nLeft, nRight, nTop, nBottom, CInt(cPublicVar.m_TBSpace), CInt(cPublicVar.m_TBSpace))

            .Option.CanvasScale = Report.ENUM_SCALEMODE.SCALEMODE_FLEXIBLE

            '残り部分（真ん中の2列）
            COL1 = (m_uWid - nLeft - COL4 - COL3 - COL5 - nRight) / 2

            '高さ/rowconst行
            COLLRulepointUnit = (m_uHei - nTop - nBottom) / lCoverRowConst

            'ＣＯＶＥＲエリア部
            '１列目
            j = 0

            ' Columns 0 to 4 are left filler, item names, gap, contents and right filler. Each
            ' width is divided by ColPoint and truncated with Int to get the control's column
            ' units. COL1 was recomputed just above with the final contents width, and the row
            ' unit is the printable height divided by the row count.
            .get_Pos(j, 0, j, 0).ColWidth = Int(COL1 / cPrintPreviewEx.ColPoint)
            'lastcolumn
            j = j + 1
            .get_Pos(j, 0, j, 0).ColWidth = Int(COL4 / cPrintPreviewEx.ColPoint)
            '２列目
            j = j + 1
            .get_Pos(j, 0, j, 0).ColWidth = Int(COL3 / cPrintPreviewEx.ColPoint)
            '３列目
            'lastcolumn
            j = j + 1
            .get_Pos(j, 0, j, 0).ColWidth = Int(COL5 / cPrintPreviewEx.ColPoint)
            '４列目
            'lastcolumn
            j = j + 1
            .get_Pos(j, 0, j, 0).ColWidth = Int(COL1 / cPrintPreviewEx.ColPoint)
            ' Column count, 5, is published for other code that walks the cover grid.
            cPrintFolderEx.m_CoverTotalCol = j + 1

            '行の高さパラメータです。
            m = 0            '行No
            ' Every row gets the same height: the per-row share of the printable height divided by
            ' 0.325.
            For i = 0 To lCoverRowConst - 1
                .get_Pos(0, m, 0, m).RowHeight = COLLRulepointUnit / 0.325
                m = m + 1
            Next
            ' m equals lCoverRowConst at this point.
            cPrintFolderEx.m_CoverTotalRow = m


            ' Grid sizes are set before Page.Start; the box, title and rows below are drawn on the
            ' page it opens.
            .Page.Start(1, lCoverRowConst)

            'rectangle
            'ページ描画を開始(流れオブジェクトの範囲を設定)
            If (cPublicVar.m_CoverFrameKind = cPublicVar.EnumFrameKind.MM_RuledLine) And cPublicVar.CoverOuterLineIndex = 0 Then
                ' The box is drawn only for the ruled-line frame kind with outer-line index 0;
                ' bold index 0 picks the thin style, any other value the style with a thick middle
                ' line.
                If cPublicVar.CoverOuterLineBoldIndex = 0 Then
                    .get_Pos(0, 0, 4, lCoverRowConst - 1).Attr.Box = Report.ENUM_LINESTYLE.LINESTYLE_THIN_THIN_THIN_SOLID
                Else
                    .get_Pos(0, 0, 4, lCoverRowConst - 1).Attr.Box = Report.ENUM_LINESTYLE.LINESTYLE_THIN_THICK_THIN_SOLID
                End If
            End If
            'Titleの描画
            .get_Pos(1, 1, 3, 1).Attr.Joint = True
            ' The title spans columns 1 to 3 of row 1 (item, gap and contents columns) as one
            ' joined cell, so it centers over the content block rather than over the filler
            ' columns.
            .get_Pos(1, 1, 3, 1).Attr.FontName = mFontName.GetFontNameArray(cPublicVar.CoverTitleFontNameIndex)
            .get_Pos(1, 1, 3, 1).Attr.FontPoint = retFontSize(cPublicVar.CoverTitleFontSizeIndex)
            If cPublicVar.CoverTitleFontBoldIndex = 0 Then
                .get_Pos(1, 1, 3, 1).Attr.FontStyle = Report.ENUM_FONTSTYLE.FONTSTYLE_REGULAR
            Else
                .get_Pos(1, 1, 3, 1).Attr.FontStyle = Report.ENUM_FONTSTYLE.FONTSTYLE_BOLD
            End If
            ' Underline index 0 means underlined; any other value removes the underline.
            If cPublicVar.CoverTitleUnderLineIndex = 0 Then
                .get_Pos(1, 1, 3, 1).Attr.FontULine = Report.ENUM_FONTULINE.FONTULINE_SINGLE
            Else
                .get_Pos(1, 1, 3, 1).Attr.FontULine = Report.ENUM_FONTULINE.FONTULINE_NONE
            End If
            .get_Pos(1, 1, 3, 1).Attr.PosHorz = Report.ENUM_POSHORZ.POSHORZ_CENTER
            .get_Pos(1, 1, 3, 1).Attr.PosVert = Report.ENUM_POSVERT.POSVERT_MIDDLE
            ' Text is written to the top-left cell of the joined range.
            .get_Pos(1, 1, 1, 1).Str = cPublicVar.CoverTitleCandidates(cPublicVar.CoverTitleIndex)

            '項目を描画
            temp = retFontSize(cPublicVar.CoverItemFontSizeIndex)
            ' Item rows are 3 to 12, one per slot of the ten-entry arrays; i indexes
            ' FlagCoverShowCheck, CoverItemIndex and CoverContents in step with row m = i + 3.
            m = 3
            For i = 0 To 9
                .get_Pos(1, m, 1, m).Attr.FontName = mFontName.GetFontNameArray(cPublicVar.CoverItemFontNameIndex)
                .get_Pos(1, m, 1, m).Attr.FontPoint = temp
                If cPublicVar.CoverItemFontBoldIndex = 0 Then
                    .get_Pos(1, m, 1, m).Attr.FontStyle = Report.ENUM_FONTSTYLE.FONTSTYLE_REGULAR
                Else
                    .get_Pos(1, m, 1, m).Attr.FontStyle = Report.ENUM_FONTSTYLE.FONTSTYLE_BOLD
                End If
                .get_Pos(1, m, 1, m).Attr.PosVert = Report.ENUM_POSVERT.POSVERT_MIDDLE

                ' Alignment 3 depends on chkMoji for the item's caption: False centers it, True
                ' uses the INSIDE position. Index values outside 0 to 3 leave the cell's
                ' horizontal position unchanged.
                Select Case cPublicVar.CoverItemAlignIndex
                    Case 0      'left
                        .get_Pos(1, m, 1, m).Attr.PosHorz = Report.ENUM_POSHORZ.POSHORZ_LEFT
                    Case 1      'center
                        .get_Pos(1, m, 1, m).Attr.PosHorz = Report.ENUM_POSHORZ.POSHORZ_CENTER
                    Case 2      'right
                        .get_Pos(1, m, 1, m).Attr.PosHorz = Report.ENUM_POSHORZ.POSHORZ_RIGHT
                    Case 3
                        If chkMoji(cPublicVar.CoverItemCandidates(cPublicVar.CoverItemIndex(i))) = False Then
                            .get_Pos(1, m, 1, m).Attr.PosHorz = Report.ENUM_POSHORZ.POSHORZ_CENTER
                        Else
                            .get_Pos(1, m, 1, m).Attr.PosHorz = Report.ENUM_POSHORZ.POSHORZ_INSIDE
                        End If
                End Select

                If cPublicVar.FlagCoverShowCheck(i) = True Then
                    ' A bottom rule is drawn only for non-logo items (CoverItemIndex other than 1)
                    ' and only when the underline index is 0; hidden rows get no rule.
                    If cPublicVar.CoverItemIndex(i) <> 1 And cPublicVar.CoverItemUnderLineIndex = 0 Then
                        .get_Pos(1, m, 1, m).Attr.LineBottom = Report.ENUM_LINESTYLE.LINESTYLE_THIN    'spread
                    Else
                        .get_Pos(1, m, 1, m).Attr.LineBottom = Report.ENUM_LINESTYLE.LINESTYLE_NONE
                    End If

                    '非表示処理は必ず１０項目配列の最後に設置したいです。
                    '理由は非表示の場合、[(項目名がなくて）口座番号が浮く]のを防ぐためです。
                    If cPublicVar.CoverItemIndex(i) = 0 Then
                        .get_Pos(1, m, 1, m).Str = ""
                    ElseIf cPublicVar.CoverItemIndex(i) = 1 Then

                        Dim CoverContentsPicFile As String
                        '幅、高さのプロパティ定義
                        '並んだプロパティー('登録用
                        CoverContentsPicFile = GetCoverLogoFilePath()
                        ' MakeCoverPicture fills PicW and PicH with the picture's size; when it
                        ' returns Nothing, nothing is drawn and the row stays empty.
                        ShowCoverPicture = MakeCoverPicture(CoverContentsPicFile, PicW, PicH, False)
                        If IsNothing(ShowCoverPicture) = False Then
                            Dim uwTempSuteW, uwTempSuteH As Single

                            ' Logo width is m_CoverLogoWidth * 10 and height keeps the picture's
                            ' aspect ratio: a width setting of 5 with a 200 x 100 picture gives 50
                            ' x 25.
                            uwTempSuteW = cPublicVar.m_CoverLogoWidth * 10
                            uwTempSuteH = uwTempSuteW * PicH / PicW
                            ' Drawn on column 0's canvas: x is (printable width - logo width) / 2,
                            ' centering it on the page, and y is one row height minus the logo
                            ' height, so the logo's bottom edge sits at one row height in canvas
                            ' coordinates.
                            .get_Pos(0, m, 0, m).Canvas.Draw(ShowCoverPicture, (m_uWid - nLeft - nRight - uwTempSuteW) / 2, COLLRulepointUnit - uwTempSuteH, uwTempSuteW, uwTempSuteH)
                            ' The picture is released right after drawing; if several slots select
                            ' the logo, each loads it again.
                            DeleteCoverPicture(ShowCoverPicture)
                        End If
                    Else
                        .get_Pos(1, m, 1, m).Str = cPublicVar.CoverItemCandidates(cPublicVar.CoverItemIndex(i))
                    End If
                Else
                    .get_Pos(1, m, 1, m).Attr.LineBottom = Report.ENUM_LINESTYLE.LINESTYLE_NONE
                    .get_Pos(1, m, 1, m).Str = ""
                End If
                m = m + 1
            Next i


            '内容を描画
            temp = retFontSize(cPublicVar.CoverContentsFontSizeIndex)
            '２０行目スタート  １列目は項目1-10
            m = 3
            ' Contents use the same rows 3 to 12 in column 3, so each contents cell lies beside
            ' its item name across the gap column.
            For i = 0 To 9

                ' Only contents cells get OverReturn set; item cells do not.
                .get_Pos(3, m, 3, m).Attr.OverReturn = True
                .get_Pos(3, m, 3, m).Attr.FontName = mFontName.GetFontNameArray(cPublicVar.CoverContentsFontNameIndex)
                .get_Pos(3, m, 3, m).Attr.FontPoint = temp
                If cPublicVar.CoverContentsFontBoldIndex = 0 Then
                    .get_Pos(3, m, 3, m).Attr.FontStyle = Report.ENUM_FONTSTYLE.FONTSTYLE_REGULAR
                Else
                    .get_Pos(3, m, 3, m).Attr.FontStyle = Report.ENUM_FONTSTYLE.FONTSTYLE_BOLD
                End If
                .get_Pos(3, m, 3, m).Attr.PosVert = Report.ENUM_POSVERT.POSVERT_MIDDLE
                ' Only 0 (left) and 1 (center) are handled; any other index, including 2, keeps
                ' the cell's default horizontal position.
                Select Case cPublicVar.CoverContentsAlignIndex
                    Case 0      'left
                        .get_Pos(3, m, 3, m).Attr.PosHorz = Report.ENUM_POSHORZ.POSHORZ_LEFT
                    Case 1      'center
                        .get_Pos(3, m, 3, m).Attr.PosHorz = Report.ENUM_POSHORZ.POSHORZ_CENTER
                    Case Else
                End Select


                If cPublicVar.FlagCoverShowCheck(i) = True Then
                    If cPublicVar.CoverItemIndex(i) <> 1 And cPublicVar.CoverContentsUnderLineIndex = 0 Then
                        .get_Pos(3, m, 3, m).Attr.LineBottom = Report.ENUM_LINESTYLE.LINESTYLE_THIN    'spread
                    Else
                        .get_Pos(3, m, 3, m).Attr.LineBottom = Report.ENUM_LINESTYLE.LINESTYLE_NONE
                    End If
                    ' Index 0 clears the cell, and for the logo entry (1) no text is written at
                    ' all, so the contents cell beside the picture row stays untouched.
                    If cPublicVar.CoverItemIndex(i) = 0 Then
                        .get_Pos(3, m, 3, m).Str = ""
                    ElseIf cPublicVar.CoverItemIndex(i) <> 1 Then
                        ' Contents come from CoverContents by slot number i, not from the chosen
                        ' caption.
                        .get_Pos(3, m, 3, m).Str = cPublicVar.CoverContents(i)
                    End If
                Else
                    .get_Pos(3, m, 3, m).Attr.LineBottom = Report.ENUM_LINESTYLE.LINESTYLE_NONE
                    .get_Pos(3, m, 3, m).Str = ""
                End If

                m = m + 1

            Next i

            '次ページへ
            'ページ描画を終了し、指定されたセル範囲をループ範囲として登録
            'ページのオブジェクトを印刷合成して、ページを小印刷(サムネイル)ページに記録し．
            'ページ変数を次ページに設定
            ' 見開きにする場合は次のコードを利用する
            .Page.Next(True)

            ' With page roll on, a second page with one space in cell (0,0) as its only content
            ' follows the cover, pairing it with a blank facing page.
            If cPrinterSetting.m_FlagPageRoll = True Then
                .Page.Start(1, lCoverRowConst)
                .get_Pos(0, 0, 0, 0).Str = Space(1)
                .Page.Next(True)
            End If

            ' OverFit and horizontal centering are set only after the pages have been emitted.
            .Option.OverFit = True
            .Page.Attr.Center = Report.ENUM_PAGECENTER.PAGECENTER_HORZ
            ' After the item loops m is 13, so the break flag goes on cell (5, 14): one column
            ' past the last grid column 4 and two rows below the last item row.
            .get_Pos(5, m + 1, 5, m + 1).Break = True

        End With


    End Sub

    '------------------------------------------------------------------------------------------------
    'プロセス：小計、グループタイトル描画
    '
    '補足:表紙、写真、レイアウト行数は当面rowconst=40行固定とする
    '引数１：row列No
    '------------------------------------------------------------------------------------------------
    Public Sub PrintGroupTitleDraw(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal startNum As Integer,
                                   ByVal PageNum As Integer, ByVal tmpTotalPageNum As Integer, ByVal PreSheetTotalPageNum As Integer)

        Dim ColTemp1, RowTemp As Single
        Dim m_FontName As String
        Dim lFontSize As Integer

        '用紙サイズセット
        Dim m_uWid As Single
        Dim m_uHei As Single
        Dim v_FontFamily As FontFamily
        Dim v_FontStyle As System.Drawing.FontStyle
        Dim mdcFont As System.Drawing.Font
        Dim objGraphics As System.Drawing.Graphics
        Dim i, j, ii, m, N As Integer

        Dim sF As SizeF

        Dim nLeft As Integer
        Dim nRight As Integer
        Dim nTop As Integer
        Dim nBottom As Integer

        Dim nPaperOrientation As Integer

        ' Group-title pages take orientation from the group-title format settings, while paper
        ' size comes from the shared m_FlagPaperSize.
        nPaperOrientation = cPublicVar.m_GroupTitleFormatSetting.FlagGroupTilePrintOrientation
        '用紙サイズから用紙１の幅と高さを取得 2013.04/03
        cAlbum1.GetAlbumPaperSizeEx(cPublicVar.m_FlagPaperSize, nPaperOrientation, m_uWid, m_uHei, True)
        ' Same margin index scheme as the cover: two entries per paper size.
        i = 2 * cPublicVar.m_FlagPaperSize + nPaperOrientation
        nLeft = Lmargin(i)
        nRight = Rmargin(i)
        nTop = Umargin(i)       '（ミリ）
        nBottom = Dmargin(i)

        ' Font name and size are read once and used both to measure text height and to style the
        ' title cell.
        m_FontName = mFontName.GetFontNameArray(cPublicVar.m_GroupTitleFormatSetting.GroupTitleFontNameIndex)
        lFontSize = cDrawPicture.retFontSize(cPublicVar.m_GroupTitleFormatSetting.GroupTitleFontSizeIndex)

        v_FontStyle = FontStyle.Regular
        ' The measuring font's style follows the settings: bold when the bold index is 1,
        ' underline when the underline index is 0, matching the inverted underline convention of
        ' the cell attributes.
        If cPublicVar.m_GroupTitleFormatSetting.GroupTitleFontBoldIndex = 1 Then
            v_FontStyle = v_FontStyle Or FontStyle.Bold
        End If

        If cPublicVar.m_GroupTitleFormatSetting.GroupTitleUnderLineIndex = 0 Then
            v_FontStyle = v_FontStyle Or FontStyle.Underline
        End If

        ' One full-width character is measured on the album form's graphics to get a line height
        ' in pixels; only sF.Height is used, to size the title block.
        mdcFont = New Font(m_FontName, lFontSize, v_FontStyle)
        '文字列全体のサイズを求める
        objGraphics = My.Forms.frmAlbum.CreateGraphics
        sF = objGraphics.MeasureString("あ", mdcFont)
        'メモリを解放しておく
        objGraphics.Dispose()
        mdcFont.Dispose()

        With cPrinterSetting.PrintPreviewForm.XlsxReport1

            cPrintPreviewEx.SetVBReportPaperSize(cPublicVar.m_FlagPaperSize, nPaperOrientation)

            '余白処理の関数を作る
            .Page.Attr.Margin(nLeft, nRight, nTop, nBottom, CInt(cPublicVar.m_TBSpace), CInt(cPublicVar.m_TBSpace))
            'Ｑ：$page1左上文字サイズは　　９
            'Ｑ：$page1左上文字座標(mm)は　上から　　７．８２５，左から　１９０

            'mm制部
            'ミリ制(mm)を計算する

            If cPublicVar.m_FlagGroupTitleShowNum = True Then
                ' Page numbers are drawn only when the group-title show flag is set; in page-roll
                ' mode an even PageNum passes True as the last argument and an odd one passes
                ' False, otherwise False is passed.
                If cPrinterSetting.m_FlagPageRoll Then
                    '見開きの場合は
                    If PageNum Mod 2 = 0 Then
                        VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, True)
                    Else
                        VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
                    End If
                Else
                    VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
                End If
            End If

            ' Five equal columns share the printable width less 2: width 210 with margins 20 and
            ' 20 gives 168 / 5 = 33.6 each.
            ColTemp1 = (m_uWid - nLeft - 2 - nRight) / 5
            'タイトルタイトルの高さは65ミリ固定行の高さ13.5

            RowTemp = m_GroupTitleRowH * cPublicVar.CPointToMillY

            ' Printing and preview round the row count up so the rows reach the full printable
            ' height; Excel save rounds down, keeping the rows within it.
            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then

                'row
                '帳票を印刷する場合
                m = CInt(Math.Ceiling((m_uHei - nTop - nBottom) / RowTemp))

            Else
                'エクセルの場合だけ非常に重要です。もしエクセルにして大きかったら
                '高さはプリントイメージはmを厳密に行数カウントする。
                m = CInt(Math.Floor((m_uHei - nTop - nBottom) / RowTemp))
            End If

            ' An odd row count gives a single middle row. When m is even it becomes m + 1 and
            ' RowTemp is recomputed so the rows split the height exactly. Example: 257 available
            ' with RowTemp 13.5 gives 19.04; rounding up yields 20, bumped to 21 rows of about
            ' 12.24, and rounding down yields 19, kept as is.
            If m Mod 2 = 0 Then
                '仮にChangeで指定しました。
                m = m + 1
                '高さはプリントイメージはmを厳密に行数カウントする。
                RowTemp = (m_uHei - nTop - nBottom) / m
            End If

            'copy[1]　１ページ目～最終ページ
            '表太枠
            '全体を整理する枠を印刷する指定(ミリ出力)

            'N = row行の中心点
            N = CInt(Math.Ceiling((sF.Height) / (RowTemp * cPublicVar.CMillToPixelY) / 2))

            'print column
            '列の太枠を印刷する(ミリ出力)
            '１列目のタイトルから4列目の間に枠を印刷する()
            'ＣＯＶＥＲエリア部
            '１列目
            j = 0
            ' All five columns get the same width; their count is published as
            ' m_GroupTitleTotalCol.
            For i = 0 To 4
                .get_Pos(j, 0, j, 0).ColWidth = Int(ColTemp1 / cPrintPreviewEx.ColPoint)
                'lastcolumn
                j = j + 1         'column
            Next
            cPrintFolderEx.m_GroupTitleTotalCol = j

            '行の高さパラメータです。
            ii = 0            '行No
            ' Each of the m rows gets RowTemp / 0.325, the same conversion the cover uses.
            For i = 0 To m - 1
                .get_Pos(0, ii, 0, ii).RowHeight = RowTemp / 0.325
                ii = ii + 1
            Next
            cPrintFolderEx.m_GroupTitleTotalRow = ii

            'page1から順番に取得して１ページ目にする
            .Page.Start(1, m)

            'rectangle
            'ページ描画を開始(流れオブジェクトの範囲を設定)
            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleOuterLineIndex = 0 Then
                ' The outer box is drawn only when the outer-line index is 0, around columns 0 to
                ' 4 and all m rows; bold index 0 gives a thin border, any other value a thick one.
                If cPublicVar.m_GroupTitleFormatSetting.GroupTitleOuterLineBoldIndex = 0 Then
                    .get_Pos(0, 0, 4, m - 1).Attr.Box(XLSX_BORDERSTYLE.BORDERSTYLE_THIN, , XLSX_COLOR.COLOR_NORMAL)
                Else
                    .get_Pos(0, 0, 4, m - 1).Attr.Box(XLSX_BORDERSTYLE.BORDERSTYLE_THICK, , XLSX_COLOR.COLOR_NORMAL)
                End If
            End If
            ' Index 0 places the title block's center on row (m - 1) / 3, any other value on the
            ' middle row (m - 1) / 2. j is Integer, so the one-third case is rounded by the
            ' implicit conversion: m = 21 gives 20 / 3 = 6.67, stored as 7. The half case is exact
            ' because m was made odd.
            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleAlignVIndex = 0 Then
                j = (m - 1) / 3
            Else
                j = (m - 1) / 2
            End If
            ' The title fills rows j - N to j + N across all five columns as one joined cell. N is
            ' half the measured text height in rows, rounded up: with 46-pixel rows and 40-pixel
            ' text, 40 / 46 / 2 rounds up to 1, giving three rows.
            .get_Pos(0, j - N, 4, j + N).Attr.Joint = True
            .get_Pos(0, j - N, 4, j + N).Attr.FontName = m_FontName
            .get_Pos(0, j - N, 4, j + N).Attr.FontPoint = lFontSize
            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleFontBoldIndex = 0 Then
                .get_Pos(0, j - N, 4, j + N).Attr.FontStyle = XLSX_FONTSTYLE.FONTSTYLE_REGULAR
            Else
                .get_Pos(0, j - N, 4, j + N).Attr.FontStyle = XLSX_FONTSTYLE.FONTSTYLE_BOLD
            End If
            ' Underline index 0 means underlined, matching the measuring font above.
            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleUnderLineIndex = 0 Then
                .get_Pos(0, j - N, 4, j + N).Attr.FontULine = XLSX_FONTULINE.FONTULINE_SINGLE
            Else
                .get_Pos(0, j - N, 4, j + N).Attr.FontULine = XLSX_FONTULINE.FONTULINE_NONE
            End If
            ' Alignment values other than the three listed leave the cell's horizontal position
            ' unchanged.
            Select Case (cPublicVar.m_GroupTitleFormatSetting.GroupTitleAlignHIndex)
                Case mObjectCommon.nAlignH.mm_hLeft
                    .get_Pos(0, j - N, 4, j + N).Attr.PosHorz = XLSX_POSHORZ.POSHORZ_LEFT
                Case mObjectCommon.nAlignH.mm_Center
                    .get_Pos(0, j - N, 4, j + N).Attr.PosHorz = XLSX_POSHORZ.POSHORZ_CENTER
                Case mObjectCommon.nAlignH.mm_hRight
                    .get_Pos(0, j - N, 4, j + N).Attr.PosHorz = XLSX_POSHORZ.POSHORZ_RIGHT
            End Select
            .get_Pos(0, j - N, 4, j + N).Attr.PosVert = XLSX_POSVERT.POSVERT_MIDDLE

            ' The group name is looked up by the Index argument.
            .get_Pos(0, j - N, 4, j + N).Str = cAlbumMultiShow.GetAlbumGroupName(Index)

            '次ページへ
            'ページ描画を終了し、指定されたセル範囲をループ範囲として登録
            'ページのオブジェクトを印刷合成して、ページを小印刷(サムネイル)ページに記録し．
            'ページ変数を次ページに設定
            .Page.Next(True)
            ' Page-roll mode adds a blank facing page holding a single space, as the cover does.
            If cPrinterSetting.m_FlagPageRoll = True Then
                .Page.Start(1, m)
                .get_Pos(0, 0, 0, 0).Str = Space(1)
                .Page.Next(True)
            End If

            ' OverFit is set only after the pages have been emitted.
            .Option.OverFit = True

        End With

    End Sub

    '------------------------------------------------------------------------------------------------
    'プロセス：小計、グループタイトル描画
    '
    '補足:表紙、写真、レイアウト行数は当面rowconst=40行固定とする
    '引数１：row列No
    '------------------------------------------------------------------------------------------------
    Public Sub PrintGroupTitleDrawExcel97(ByVal Index As Integer, ByVal startNum As Integer,
                                   ByVal PageNum As Integer, ByVal tmpTotalPageNum As Integer, ByVal PreSheetTotalPageNum As Integer)

        Dim ColTemp1, RowTemp As Single
        Dim m_FontName As String
        Dim lFontSize As Integer

        '用紙サイズセット
        Dim m_uWid As Single
        Dim m_uHei As Single
        Dim v_FontFamily As FontFamily
        Dim v_FontStyle As System.Drawing.FontStyle
        Dim mdcFont As System.Drawing.Font
        Dim objGraphics As System.Drawing.Graphics
        Dim i, j, ii, m, N As Integer

        Dim sF As SizeF

        Dim nLeft As Integer
        Dim nRight As Integer
        Dim nTop As Integer
        Dim nBottom As Integer

        Dim nPaperOrientation As Integer

        nPaperOrientation = cPublicVar.m_GroupTitleFormatSetting.FlagGroupTilePrintOrientation
        '用紙サイズから用紙１の幅と高さを取得 2013.04/03
        cAlbum1.GetAlbumPaperSizeEx(cPublicVar.m_FlagPaperSize, nPaperOrientation, m_uWid, m_uHei, True)
        i = 2 * cPublicVar.m_FlagPaperSize + nPaperOrientation
        nLeft = Lmargin(i)
        nRight = Rmargin(i)
        nTop = Umargin(i)       '（ミリ）
        nBottom = Dmargin(i)

        m_FontName = mFontName.GetFontNameArray(cPublicVar.m_GroupTitleFormatSetting.GroupTitleFontNameIndex)
        lFontSize = cDrawPicture.retFontSize(cPublicVar.m_GroupTitleFormatSetting.GroupTitleFontSizeIndex)

        v_FontStyle = FontStyle.Regular
        If cPublicVar.m_GroupTitleFormatSetting.GroupTitleFontBoldIndex = 1 Then
            v_FontStyle = v_FontStyle Or FontStyle.Bold
        End If

        If cPublicVar.m_GroupTitleFormatSetting.GroupTitleUnderLineIndex = 0 Then
            v_FontStyle = v_FontStyle Or FontStyle.Underline
        End If

        mdcFont = New Font(m_FontName, lFontSize, v_FontStyle)
        '文字列全体のサイズを求める
        objGraphics = My.Forms.frmAlbum.CreateGraphics
        sF = objGraphics.MeasureString("あ", mdcFont)
        'メモリを解放しておく
        objGraphics.Dispose()
        mdcFont.Dispose()

        ' Same layout steps as PrintGroupTitleDraw, but on XlsReport1 with Report enums, always
        ' with the Excel-save row count, and with the title block aligned to its top rather than
        ' its middle.
        With cPrinterSetting.PrintPreviewForm.XlsReport1

            cPrintPreviewExExcel97.SetVBReportPaperSizeExcel97(cPublicVar.m_FlagPaperSize, nPaperOrientation)

            '余白処理の関数を作る
            .Page.Attr.Margin(nLeft, nRight, nTop, nBottom, CInt(cPublicVar.m_TBSpace), CInt(cPublicVar.m_TBSpace))
            'Ｑ：$page1左上文字サイズは　　９
            'Ｑ：$page1左上文字座標(mm)は　上から　　７．８２５，左から　１９０

            'mm制部
            'ミリ制(mm)を計算する

            If cPublicVar.m_FlagGroupTitleShowNum = True Then
                If cPrinterSetting.m_FlagPageRoll Then
                    '見開きの場合は
                    If PageNum Mod 2 = 0 Then
                        ' The output kind passed to the page-number routine is always
                        ' MM_ExcelSave; the even/odd handling matches PrintGroupTitleDraw.
                        VBReportPageNumShowExcel97(cPrinterSetting.vbReportOutPut.MM_ExcelSave, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, True)
                    Else
                        VBReportPageNumShowExcel97(cPrinterSetting.vbReportOutPut.MM_ExcelSave, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
                    End If
                Else
                    VBReportPageNumShowExcel97(cPrinterSetting.vbReportOutPut.MM_ExcelSave, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
                End If
            End If

            ColTemp1 = (m_uWid - nLeft - 2 - nRight) / 5
            'タイトルタイトルの高さは65ミリ固定行の高さ13.5

            RowTemp = m_GroupTitleRowH * cPublicVar.CPointToMillY

            'エクセルの場合だけ非常に重要です。もしエクセルにして大きかったら
            '高さはプリントイメージはmを厳密に行数カウントする。
            m = CInt(Math.Floor((m_uHei - nTop - nBottom) / RowTemp))
            ' The row count is always rounded down and then forced odd: 19.04 stays 19, while 20.5
            ' gives 20, which becomes 21 with RowTemp = height / 21.
            If m Mod 2 = 0 Then
                '仮にChangeで指定しました。
                m = m + 1
                '高さはプリントイメージはmを厳密に行数カウントする。
                RowTemp = (m_uHei - nTop - nBottom) / m
            End If

            'copy[1]　１ページ目～最終ページ
            '表太枠
            '全体を整理する枠を印刷する指定(ミリ出力)

            'N = row行の中心点
            N = CInt(Math.Ceiling((sF.Height) / (RowTemp * cPublicVar.CMillToPixelY) / 2))

            'print column
            '列の太枠を印刷する(ミリ出力)
            '１列目のタイトルから4列目の間に枠を印刷する()
            'ＣＯＶＥＲエリア部
            '１列目
            j = 0
            For i = 0 To 4
                .get_Pos(j, 0, j, 0).ColWidth = Int(ColTemp1 / cPrintPreviewEx.ColPoint)
                'lastcolumn
                j = j + 1         'column
            Next
            cPrintFolderEx.m_GroupTitleTotalCol = j

            '行の高さパラメータです。
            ii = 0            '行No
            For i = 0 To m - 1
                .get_Pos(0, ii, 0, ii).RowHeight = RowTemp / 0.325
                ii = ii + 1
            Next
            cPrintFolderEx.m_GroupTitleTotalRow = ii

            'page1から順番に取得して１ページ目にする
            .Page.Start(1, m)

            'rectangle
            'ページ描画を開始(流れオブジェクトの範囲を設定)
            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleOuterLineIndex = 0 Then
                If cPublicVar.m_GroupTitleFormatSetting.GroupTitleOuterLineBoldIndex = 0 Then
                    ' Box styles use Report line styles: thin-thin-thin for bold index 0 and
                    ' thin-thick-thin otherwise.
                    .get_Pos(0, 0, 4, m - 1).Attr.Box = Report.ENUM_LINESTYLE.LINESTYLE_THIN_THIN_THIN_SOLID
                Else
                    .get_Pos(0, 0, 4, m - 1).Attr.Box = Report.ENUM_LINESTYLE.LINESTYLE_THIN_THICK_THIN_SOLID
                End If
            End If
            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleAlignVIndex = 0 Then
                ' Same row choice as PrintGroupTitleDraw: one third of the way or halfway down the
                ' odd row count, then widened by N rows on each side.
                j = (m - 1) / 3
            Else
                j = (m - 1) / 2
            End If
            .get_Pos(0, j - N, 4, j + N).Attr.Joint = True
            .get_Pos(0, j - N, 4, j + N).Attr.FontName = m_FontName
            .get_Pos(0, j - N, 4, j + N).Attr.FontPoint = lFontSize
            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleFontBoldIndex = 0 Then
                .get_Pos(0, j - N, 4, j + N).Attr.FontStyle = Report.ENUM_FONTSTYLE.FONTSTYLE_REGULAR
            Else
                .get_Pos(0, j - N, 4, j + N).Attr.FontStyle = Report.ENUM_FONTSTYLE.FONTSTYLE_BOLD
            End If
            If cPublicVar.m_GroupTitleFormatSetting.GroupTitleUnderLineIndex = 0 Then
                .get_Pos(0, j - N, 4, j + N).Attr.FontULine = Report.ENUM_FONTULINE.FONTULINE_SINGLE
            Else
                .get_Pos(0, j - N, 4, j + N).Attr.FontULine = Report.ENUM_FONTULINE.FONTULINE_NONE
            End If
            Select Case (cPublicVar.m_GroupTitleFormatSetting.GroupTitleAlignHIndex)
                Case mObjectCommon.nAlignH.mm_hLeft
                    .get_Pos(0, j - N, 4, j + N).Attr.PosHorz = Report.ENUM_POSHORZ.POSHORZ_LEFT
                Case mObjectCommon.nAlignH.mm_Center
                    .get_Pos(0, j - N, 4, j + N).Attr.PosHorz = Report.ENUM_POSHORZ.POSHORZ_CENTER
                Case mObjectCommon.nAlignH.mm_hRight
                    .get_Pos(0, j - N, 4, j + N).Attr.PosHorz = Report.ENUM_POSHORZ.POSHORZ_RIGHT
            End Select
            ' Title text is aligned to the top of the joined block, where PrintGroupTitleDraw uses
            ' the middle.
            .get_Pos(0, j - N, 4, j + N).Attr.PosVert = Report.ENUM_POSVERT.POSVERT_TOP

            .get_Pos(0, j - N, 4, j + N).Str = cAlbumMultiShow.GetAlbumGroupName(Index)

            '次ページへ
            'ページ描画を終了し、指定されたセル範囲をループ範囲として登録
            'ページのオブジェクトを印刷合成して、ページを小印刷(サムネイル)ページに記録し．
            'ページ変数を次ページに設定
            .Page.Next(True)
            ' In page-roll mode a blank facing page with a single space follows, as in the other
            ' page routines.
            If cPrinterSetting.m_FlagPageRoll = True Then
                .Page.Start(1, m)
                .get_Pos(0, 0, 0, 0).Str = Space(1)
                .Page.Next(True)
            End If

            .Option.OverFit = True

        End With

    End Sub

    '------------------------------------------------------------------------------------------------
    'プロセス：余白描画
    'パラメータ：余白を描く先m,N座標と　ページ曜日（フォント名、フォントサイズ）を取得  PicNum番号
    '------------------------------------------------------------------------------------------------
    Public Sub DrawYohaku(ByVal m As Integer, ByVal N As Integer, ByVal PageNum As Integer, ByVal PicNum As Integer)
        ' The label is written only when the show flag is set and IsObjectExists reports no object
        ' for slot PicNum. m is the column and N the row, matching the get_Pos argument order used
        ' elsewhere in this module.
        If cPublicVar.m_FlagYohakuShow = True Then
            If IsObjectExists(0, PicNum) = True Then
                Exit Sub
            End If
            With cPrinterSetting.PrintPreviewForm.XlsxReport1.get_Pos(m, N, m, N)
                ' Font name and size come from the picture font settings of page PageNum.
                .Attr.FontName = mFontName.GetFontNameArray(cPageAttribute.GetPicFontName(PageNum))
                .Attr.FontPoint = cPageAttribute.GetPicFontSize(PageNum)
                .Attr.FontColor = XLSX_COLOR.COLOR_BLACK   '黒
                .Attr.PosHorz = XLSX_POSHORZ.POSHORZ_CENTER
                .Attr.PosVert = XLSX_POSVERT.POSVERT_MIDDLE
                .Str = "余白"
            End With
        End If
    End Sub
    '------------------------------------------------------------------------------------------------
    'プロセス：余白描画
    'パラメータ：余白を描く先m,N座標と　ページ曜日（フォント名、フォントサイズ）を取得  PicNum番号
    '------------------------------------------------------------------------------------------------
    Public Sub DrawYohakuExcel97(ByVal m As Integer, ByVal N As Integer, ByVal PageNum As Integer, ByVal PicNum As Integer)
        ' Same as DrawYohaku but on XlsReport1 with Report enums, and the label is aligned to the
        ' top of its cell.
        If cPublicVar.m_FlagYohakuShow = True Then
            If IsObjectExists(0, PicNum) = True Then
                Exit Sub
            End If
            With cPrinterSetting.PrintPreviewForm.XlsReport1.get_Pos(m, N, m, N)
                .Attr.FontName = mFontName.GetFontNameArray(cPageAttribute.GetPicFontName(PageNum))
                .Attr.FontPoint = cPageAttribute.GetPicFontSize(PageNum)
                .Attr.FontColor = Report.ENUM_COLOR.COLOR_BLACK   '黒
                .Attr.PosHorz = Report.ENUM_POSHORZ.POSHORZ_CENTER
                .Attr.PosVert = Report.ENUM_POSVERT.POSVERT_TOP
                .Str = "余白"
            End With
        End If
    End Sub

End Module
