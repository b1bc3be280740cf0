' Turns the settings of one bound-booklet page into an Excel 97 sheet layout. It runs in two
' passes and writes through an AxXlsReport. The first pass works out margins, picture size and
' gaps in millimetres. It then writes the column widths for one or two halves and the row heights
' for margins, header, picture blocks, titles, comments and footer. The second pass walks the same
' rows and columns again to place picture frames, titles and comment areas, so both passes must
' agree on the row offsets. Results are left in shared cPrintPreviewEx and cPrintFolderEx fields
' and are handed on through SetExcelVar.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Partial Module cPrintFolderExExcel97

    ''' <summary>
    ''' Lays out one bound-booklet page of two halves, side by side when FlagTY is 0 and stacked
    ''' otherwise. Works out margins, picture size and gaps, writes column widths and row heights
    ''' with margin, header and footer rows, then places picture frames, titles and comments.
    ''' Returns TCW as picture width, CmH as comment height, TmH as title height and HFW as header
    ''' and footer width. Heights are divided by 0.325 to become row heights, e.g. 5 / 0.325 ≈ 15.4.
    ''' </summary>
    Private Sub Layout4SettingFor袋とじExcel97(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal SheetNo As Integer, ByVal PageNum As Integer, ByRef TCW As Single, ByRef CmH As Single, ByRef TmH As Single, ByRef HFW As Single)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim nRPos(1) As Integer
        Dim nCPos(1) As Integer
        Dim nGyoukan As Single
        Dim HeadH As Single
        Dim nRetsukan As Single
        Dim ValueJ As Integer
        Dim PicTop As Single
        Dim PicLeft As Single
        Dim PicBottom As Single
        Dim PicRight As Single
        ' Width of the narrow gap column between picture columns. It is already in column units,
        ' not millimetres.
        Dim ColR As Single
        Dim FlagTY As Integer
        ' Counts every column written for the page, including padding and binding columns. It is
        ' reported through SetExcelVar.
        Dim nPageCol As Integer
        Dim BaseRowPos As Single
        Dim TitleH As Single
        Dim CommentMaxW As Single
        Dim CommentH As Single
        Dim ColStartPos As Integer
        Dim ColBasePos As Integer
        Dim RowStartPos As Integer
        ' Row of the last written line of a block. Header attributes are set at it, and the footer
        ' rows are placed one and two rows below it.
        Dim RowStartPos2 As Integer
        ' First row after the top margin rows. The placement pass and each side-by-side half
        ' restart from here.
        Dim RowBasePos As Integer
        Dim TitleFontH As Single 'タイトルの行フォントサイズｍｍ
        Dim RemRPic As Integer
        Dim RemRComment As Integer
        Dim FlagHead As Boolean
        Dim FlagTitle As Boolean
        Dim FlagComment As Boolean
        Dim FlagFoot As Boolean
        Dim pageTate As Integer
        Dim pageYoko As Integer
        Dim HPV As Integer
        Dim FPV As Integer
        Dim PCV As Single
        Dim PPH As Single
        Dim PPV As Single
        Dim FootH As Single
        Dim LMarginW As Integer
        Dim RMarginW As Integer
        Dim MM_UMargine As Integer
        Dim MM_DMargine As Integer
        Dim BaseRowPos2 As Integer
        ' After a comment block this holds the offset of its last row from the block start. The
        ' placement pass relies on that when it sizes comment areas.
        Dim CommentRowNum As Integer
        Dim RemRPic2 As Single
        Dim FooterBottomH As Integer ''  袋とじフッター下空欄の行高
        ' Running row count that tracks RowStartPos through the row pass. Its final value is
        ' passed to SetExcelVar.
        Dim ExcelSaveBaseRowPos As Integer
        ' Height in mm of each margin row written into the sheet. Top and bottom page margins are
        ' reduced by this amount, so the row and the margin together give the full margin.
        Const EXCELSAVEHEADERWIDTH As Integer = 5
        Dim nselectedPaperSize As Integer  ''作成される帳票の用紙サイズを表す添え字
        Dim PicMamezuH As Single
        ' Number of full CaptionDanH-point rows in one picture. After the remainder check it
        ' becomes the offset of the picture's last row.
        Dim PicRowNum As Integer
        Const EXCELSAVEFOOTERWIDTH As Integer = 5
        '
        '' タイトルの行番号を得る
        '
        FlagHead = cPageAttribute.GetFlagHeader(PageNum)
        FlagTitle = cPageAttribute.GetFlagTitle(PageNum)
        FlagComment = cPageAttribute.GetFlagComment(PageNum)
        FlagFoot = cPageAttribute.GetFlagFooter(PageNum)
        '' タテ，ヨコのコマ数を得る
        pageTate = cPageAttribute.GetTateNum(PageNum)
        pageYoko = cPageAttribute.GetYokoNum(PageNum)
        '' ヘッダーのコマＹ方向の垂直位置
        HPV = cPageAttribute.GetHPV(PageNum) '' mmを単位とする
        '' フッターのコマＹ方向の垂直位置
        FPV = cPageAttribute.GetFPV(PageNum) '' mmを単位とする
        FlagTY = cPageAttribute.GetFlagTY(PageNum)
        ' paperW and paperH are read right after this call, and every size below is derived from
        ' them.
        cPrintFolderEx.GetAlbumFolderPaperSizeEx(cPublicVar.m_FlagPaperSize, FlagTY, cPrintPreviewEx.paperW, cPrintPreviewEx.paperH, True)
        cPrintAttr.SetExcelSavePaperH(cPrintPreviewEx.paperH, CP)
        '' 画像の枠セルを初期化
        mSetPicTCPos.SetColPicColTCFor袋とじ(PageNum, nRPos, nCPos)
        ' Header height includes the HPV spacing below it. The header row pass later splits it
        ' back into HeadH - HPV and HPV.
        If FlagHead = True Then
            HeadH = cPageAttribute.GetHeadH(PageNum) + HPV
        Else
            HeadH = 0
        End If
        ' With no footer, a 1 mm blank row (FooterBottomH) is reserved at the bottom instead, and
        ' it enters every height sum below.
        If FlagFoot = True Then
            FootH = cPageAttribute.GetFootH(PageNum) + FPV
            FooterBottomH = 0
        Else
            FootH = 0
            FooterBottomH = 1
        End If
        '' コマＹ方向の間隔
        PPH = cPageAttribute.GetPPH(PageNum)
        PPV = cPageAttribute.GetPPV(PageNum)
        '' 余白の幅を設定
        nselectedPaperSize = cPublicVar.tmPageInfo(PageNum).tmFlagSelectedPaper
        ' Margins come from per-paper-size tables, indexed by the paper chosen for this page.
        LMarginW = cPublicVar.Lmargin(nselectedPaperSize)
        RMarginW = cPublicVar.Rmargin(nselectedPaperSize)
        MM_UMargine = cPublicVar.Umargin(nselectedPaperSize)
        MM_DMargine = cPublicVar.Dmargin(nselectedPaperSize)
        ' Top and bottom margins are raised to at least 7 mm. The sheet takes 5 mm of each as a
        ' margin row, so at least 2 mm stay as the printer margin.
        If MM_UMargine < 7 Then MM_UMargine = 7
        If MM_DMargine < 7 Then MM_DMargine = 7
        ' The normal case: FlagTY 0 sets two halves side by side (mYoko 1, with the left margin on
        ' both outer edges), and any other value sets them stacked (mTate 1, with the top margin
        ' also used at the bottom).
        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then '-- 法規専用の Excel ではないとき
            If FlagTY = 0 Then
                cPrintPreviewEx.tmL = LMarginW
                cPrintPreviewEx.tmR = LMarginW
                cPrintPreviewEx.tmU = MM_UMargine
                cPrintPreviewEx.tmD = MM_DMargine
                cPrintFolderEx.mTate = 0 : cPrintFolderEx.mYoko = 1
            Else
                cPrintPreviewEx.tmL = LMarginW
                cPrintPreviewEx.tmR = RMarginW
                cPrintPreviewEx.tmU = MM_UMargine
                cPrintPreviewEx.tmD = MM_UMargine
                cPrintFolderEx.mTate = 1 : cPrintFolderEx.mYoko = 0
            End If
        Else  ''法規専用の Excel であるとき
            ' Page-roll Excel save: side by side keeps only the smaller of the left and right
            ' margins and no right margin. Stacked keeps the smaller of top and bottom, and uses
            ' the 5 mm margin row width at the bottom.
            If FlagTY = 0 Then
                If LMarginW >= RMarginW Then
                    cPrintPreviewEx.tmL = RMarginW
                Else
                    cPrintPreviewEx.tmL = LMarginW
                End If
                cPrintPreviewEx.tmR = 0
                cPrintPreviewEx.tmU = MM_UMargine
                cPrintPreviewEx.tmD = MM_DMargine
                cPrintFolderEx.mTate = 0 : cPrintFolderEx.mYoko = 1
            Else
                If MM_UMargine >= MM_DMargine Then
                    cPrintPreviewEx.tmU = MM_DMargine
                Else
                    cPrintPreviewEx.tmU = MM_UMargine
                End If
                cPrintPreviewEx.tmD = EXCELSAVEHEADERWIDTH
                cPrintPreviewEx.tmL = LMarginW
                cPrintPreviewEx.tmR = RMarginW
                cPrintFolderEx.mTate = 1 : cPrintFolderEx.mYoko = 0
            End If
        End If
        ''タイトルの行に関するもの
        If FlagTitle = True Then
            ' TitleFontH is only read in this method, so it stays 0 here. TitleH and TmH therefore
            ' both equal the value from GetTitleH.
            TitleH = cPageAttribute.GetTitleH(PageNum) + TitleFontH
            TmH = TitleH - TitleFontH
        Else
            TitleH = 0
            TmH = 0
        End If

        CommentMaxW = cPageAttribute.GetCommentMaxW(PageNum)
        If FlagComment = True Then
            CommentH = cPageAttribute.GetCommentH(PageNum)
        Else
            CommentH = 0
        End If
        ' With no comment the title-font row is folded into the title. Zeroing TitleFontH makes
        ' TitleH - TitleFontH equal TitleH in the row pass.
        If FlagComment = False And FlagTitle = True Then
            TitleH = TitleH - TitleFontH
            TitleFontH = 0
        End If
        '' コメントとタイトルとの間隔
        If FlagTitle = False And FlagComment = False Then
            PCV = 0
        Else
            PCV = cPageAttribute.GetPCV(PageNum)
        End If


        ''画像のサイズ（水平・垂直位置）を設定
        PicMamezuH = ((cPrintPreviewEx.paperH - ((pageTate - 1) * PPV)) _
            - (pageTate * (TitleH + CommentH + PCV)) _
            - MM_UMargine - MM_DMargine - HeadH - FootH - FooterBottomH) / pageTate
        Dim PicMamezuW1 As Single
        Dim PicMamezuW As Single
        Dim PicMamezuH1 As Single
        ' The height-limited width is compared with the width that fits across the page, and the
        ' smaller one wins. Example: ratio 1.5, PicMamezuH 100 gives W1 150; if only 120 fits
        ' across, the picture becomes 120 wide and 120 / 1.5 = 80 high.
        PicMamezuW1 = PicMamezuH * cPageAttribute.GetnRatio(PageNum)
        PicMamezuW = (cPrintPreviewEx.paperW - LMarginW - RMarginW - (pageYoko - 1) * PPH) / pageYoko
        PicMamezuH1 = PicMamezuW / cPageAttribute.GetnRatio(PageNum)
        If PicMamezuW1 <= PicMamezuW Then
            cPrintPreviewEx.emPicW = PicMamezuW1
            cPrintPreviewEx.emPicH = PicMamezuH
        Else
            cPrintPreviewEx.emPicW = PicMamezuW
            cPrintPreviewEx.emPicH = PicMamezuH1
        End If

        '' 上段，下段の画像とコメント間のギャップを設定
        'rem上下段間すべての隙間のサイズを１つのコマの高さおきに計算

        If pageTate > 1 Then
            nGyoukan = (cPrintPreviewEx.paperH - (pageTate * (cPrintPreviewEx.emPicH + TitleH + CommentH + PCV)) _
                                  - HeadH - FootH - FooterBottomH - MM_UMargine - MM_DMargine) / (pageTate - 1)
        End If
        '' 左右の画像間のギャップを設定

        If pageYoko > 1 Then
            nRetsukan = (cPrintPreviewEx.paperW - LMarginW - RMarginW - (pageYoko * cPrintPreviewEx.emPicW)) / (pageYoko - 1)
        End If


        ''幅方向センタリングの値
        If pageYoko = 1 Then
            PicLeft = (cPrintPreviewEx.paperW - LMarginW - RMarginW - cPrintPreviewEx.emPicW) / 2
        Else
            PicLeft = 0
        End If

        ' A single picture row is centred vertically: half the leftover height goes above and half
        ' below.
        If pageTate = 1 Then
            PicTop = (cPrintPreviewEx.paperH - TitleH - CommentH - PCV - MM_UMargine - MM_DMargine - HeadH - FootH - FooterBottomH - cPrintPreviewEx.emPicH) / 2
        Else
            PicTop = 0
        End If

        '間隔の上下段間の隙間がページの上部・下部タイトル行フォントサイズ(約4プント)より少ない場合考慮する
        If pageTate = 1 Then
            PicBottom = 0
        Else
            ' With two rows and a gap over twice PPV, half the gap is kept between the rows and
            ' the rest is split above and below. Example: leftover 30, PPV 5 gives PicBottom 15
            ' and PicTop (30 - 15) / 2 = 7.5.
            If pageTate = 2 And nGyoukan > (PPV * 2) Then
                PicBottom = nGyoukan / 2
                PicTop = (cPrintPreviewEx.paperH - (pageTate * (cPrintPreviewEx.emPicH + TitleH + CommentH + PCV)) - (PicBottom * (pageTate - 1)) - HeadH - FootH - FooterBottomH - MM_UMargine - MM_DMargine) / 2
            Else
                PicBottom = nGyoukan
            End If

            ' A negative leftover means the pictures already fill the page, so the gap is clamped
            ' to zero.
            If PicBottom < 0 Then
                PicBottom = 0
            End If
        End If

        '' 左右の画像間のギャップを調整
        ''間隔の左右の隙間がページの左右部ギャップ(約4プント)より少ない場合考慮する
        If pageYoko = 1 Then
            PicRight = 0
        Else
            ' Same rule across the page: with two columns and a wide gap, half the gap stays
            ' between them and the rest becomes equal side padding.
            If pageYoko = 2 And nRetsukan > (PPH * 2) Then
                PicRight = nRetsukan / 2
                PicLeft = (cPrintAttr.GetAlbumFolderPaperWidth(cPublicVar.m_FlagPaperSize, FlagTY) - LMarginW - RMarginW - (pageYoko * cPrintPreviewEx.emPicW) - (PicRight * (pageYoko - 1))) / 2
            Else
                PicRight = nRetsukan
            End If

            If PicRight < 0 Then
                PicRight = 0
            End If
        End If

        ' Gaps under 3 mm get a fixed narrow column, 0.1 up to 1 mm and 0.2 otherwise. PicRight is
        ' then treated as 0, so the header and footer width below counts no gap.
        If PicRight < 3 Then
            If PicRight <= 1 Then

                ColR = 0.1
            Else

                ColR = 0.2
            End If
            PicRight = 0
        Else
            ColR = PicRight / cPrintPreviewEx.ColPoint
        End If


        ' Header and footer span all picture columns of one half plus the gaps between them.
        HFW = (cPrintPreviewEx.emPicW * pageYoko) + PicRight * (pageYoko - 1) '--Excel 用ヘッダーフッター幅

        cPrintPreviewEx.PreviewPicWidth = cPrintPreviewEx.emPicW
        cPrintPreviewEx.PreviewPicHeight = cPrintPreviewEx.emPicH
        ' Preview sizes are stored in mm, and also as column widths through retColWidth for the
        ' chosen output.
        cPrintPreviewEx.PreviewPicWidthPoint = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
        cPrintPreviewEx.PreviewMamezuWidth = cPrintPreviewEx.emPicW
        cPrintPreviewEx.PreviewMamezuWidthPoint = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
        Dim CaptionDanH As Single
        Dim XlsRep As AxReport.AxXlsReport
        XlsRep = cPrinterSetting.PrintPreviewForm.XlsReport1
        Call SetVBReportExcel97FolderPaperSize(cPublicVar.m_FlagPaperSize, FlagTY)
        '' 余白用ダミーセルを定義
        XlsRep.Page.Attr.Margin(cPrintPreviewEx.tmL, cPrintPreviewEx.tmR, (cPrintPreviewEx.tmU - EXCELSAVEFOOTERWIDTH), (cPrintPreviewEx.tmD - EXCELSAVEFOOTERWIDTH))
        XlsRep.Option.CanvasScale = 1
        '' 余白関連
        ''セルアドレス設定
        ColBasePos = 0 ''列開始位置

        ' Page-roll save side by side adds a leading column as wide as the difference between the
        ' left and right margins, so the pictures shift by that amount.
        If FlagTY = 0 Then  ''横に貼る場合
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True Then
                XlsRep.Pos(ColBasePos, 0, ColBasePos, 0).colWidth = Math.Abs(LMarginW - RMarginW) / cPrintPreviewEx.ColPoint
                ColBasePos = ColBasePos + 1
            End If
        End If

        ' Column pass. Each half gets an optional padding column, then picture and gap column
        ' pairs, a last picture column and another optional padding column. ColS and ColE record
        ' the first and last picture column of each half.
        ColStartPos = ColBasePos
        nPageCol = ColBasePos

        ' Example with pageYoko 2, no padding, two halves, normal output: half 0 uses columns 0 to
        ' 2, the binding takes 3 and 4, and half 1 uses 5 to 7, so nPageCol ends at 8.
        For i = 0 To cPrintFolderEx.mYoko
            If PicLeft <> 0 Then
                XlsRep.Pos(ColStartPos, 0, ColStartPos, 0).colWidth = cPrintAttr.retColWidth(PicLeft / cPrintPreviewEx.ColPoint, CP)
                ColStartPos = ColStartPos + 1
                nPageCol = nPageCol + 1
            End If
            cPrintFolderEx.ColS(i) = ColStartPos
            ' Each column except the last is followed by a gap column, so picture columns sit at
            ' every second index. The placement pass steps by 2 for that reason.
            For j = 0 To pageYoko - 2
                XlsRep.Pos(ColStartPos, 0, ColStartPos, 0).colWidth = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
                XlsRep.Pos(ColStartPos + 1, 0, ColStartPos + 1, 0).colWidth = cPrintAttr.retColWidth(ColR, CP)
                ColStartPos = ColStartPos + 2
                nPageCol = nPageCol + 2
            Next j
            XlsRep.Pos(ColStartPos, 0, ColStartPos, 0).colWidth = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
            ColStartPos = ColStartPos + 1
            nPageCol = nPageCol + 1
            cPrintFolderEx.ColE(i) = ColStartPos - 1

            ' The right padding matches the left, which keeps the half centred.
            If PicLeft <> 0 Then
                XlsRep.Pos(ColStartPos, 0, ColStartPos, 0).colWidth = cPrintAttr.retColWidth(PicLeft / cPrintPreviewEx.ColPoint, CP)
                ColStartPos = ColStartPos + 1
                nPageCol = nPageCol + 1
            End If
            ' 右に押す要素を追加
            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                If i = 0 And cPrintFolderEx.mYoko = 1 Then
                    XlsRep.Pos(ColStartPos, 0, ColStartPos, 0).colWidth = cPrintAttr.retColWidth(RMarginW / cPrintPreviewEx.ColPoint, CP)
                    XlsRep.Pos(ColStartPos + 1, 0, ColStartPos + 1, 0).colWidth = cPrintAttr.retColWidth((RMarginW) / cPrintPreviewEx.ColPoint, CP)
                    ColStartPos = ColStartPos + 2
                    nPageCol = nPageCol + 2
                End If
            End If
        Next i

        ' With a single half across, both ColS and ColE entries are given the same column span.
        If cPrintFolderEx.mYoko = 0 Then
            cPrintFolderEx.ColS(1) = cPrintFolderEx.ColS(0)
            cPrintFolderEx.ColE(1) = cPrintFolderEx.ColE(0)
        End If

        RowStartPos = 0
        RowBasePos = 0
        ' Page-roll save with stacked halves starts with a row as tall as the difference between
        ' the top and bottom margins, marked as upper margin across all columns.
        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave = True) AndAlso FlagTY = 1 Then
            XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = Math.Abs(MM_UMargine - MM_DMargine) / 0.325
            SetUpperMarginAttrExcel97(0, RowStartPos, nPageCol - 1, RowStartPos, 0)
            RowStartPos = RowStartPos + 1
            RowBasePos = RowBasePos + 1
        End If
        ' A 5 mm upper margin row for each half, one column wider on each side when padding
        ' columns exist.
        XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = EXCELSAVEFOOTERWIDTH / 0.325
        For k = 0 To cPrintFolderEx.mYoko
            If PicLeft <> 0 Then
                SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(k) - 1, RowStartPos, cPrintFolderEx.ColE(k) + 1, RowStartPos, k)
            Else
                SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(k), RowStartPos, cPrintFolderEx.ColE(k), RowStartPos, k)
            End If
        Next
        RowStartPos = RowStartPos + 1
        RowBasePos = RowBasePos + 1

        ' Row pass. Each pass of j lays out one stacked half from top to bottom. Side-by-side
        ' halves share these rows and differ only in their columns.
        RowStartPos = RowBasePos

        ' ExcelSaveBaseRowPos advances in step with RowStartPos from here on.
        ExcelSaveBaseRowPos = RowBasePos

        For j = 0 To cPrintFolderEx.mTate
            ' The header takes two rows: the header itself (HeadH - HPV) and the spacing under
            ' it (HPV, plus PicTop when centering). When PicTop is above 10 the spacing row height
            ' is truncated to a whole number.
            If FlagHead = True Then
                If PicTop = 0 Then
                    XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = (HeadH - HPV) / 0.325
                    XlsRep.Pos(0, RowStartPos + 1, 0, RowStartPos + 1).rowHeight = HPV / 0.325
                    RowStartPos2 = RowStartPos
                Else
                    XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = (HeadH - HPV) / 0.325
                    If PicTop > 10 Then
                        XlsRep.Pos(0, RowStartPos + 1, 0, RowStartPos + 1).rowHeight = Int((PicTop + HPV) / 0.325)
                    Else
                        XlsRep.Pos(0, RowStartPos + 1, 0, RowStartPos + 1).rowHeight = (PicTop + HPV) / 0.325
                    End If
                    RowStartPos2 = RowStartPos
                End If
                ' RowH records the header row of this half.
                cPrintFolderEx.RowH(j) = RowStartPos
                For k = 0 To cPrintFolderEx.mYoko
                    cPrintAttr.SetHeaderAttrExExcel97(CP, PageNum, cPrintFolderEx.ColS(k), RowStartPos2, cPrintFolderEx.ColE(k), RowStartPos2)
                Next
                RowStartPos = RowStartPos + 2
                ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + 2

            Else
                ' With no header, a centring offset still needs its own spacer row. With no
                ' offset, no row is added.
                If PicTop <> 0 Then

                    If PicTop > 10 Then
                        XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = Int((PicTop) / 0.325)
                    Else
                        XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = (PicTop) / 0.325
                    End If
                    RowStartPos = RowStartPos + 1
                    ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + 1
                Else
                    RowStartPos = RowStartPos
                    ExcelSaveBaseRowPos = ExcelSaveBaseRowPos

                End If
            End If

            ' Picture and comment blocks are cut into rows of CaptionDanH points: 15 when comments
            ' are united, otherwise a line height from the comment font.
            If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType() = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then
                CaptionDanH = 15
            Else
                CaptionDanH = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(PageNum, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
            End If


            ' Every picture row of the grid except the last gets its picture, title and comment
            ' rows and a PicBottom gap row. The last row is done after the loop so the footer can
            ' follow it directly.
            For i = 0 To pageTate - 2
                ' Example: emPicH 50 mm with CaptionDanH 15 gives 50 / 4.875 = 10.26, so PicRowNum
                ' is 10. RemRPic is then Int(153.8 - 150) = 3 points, one extra row, and the
                ' picture spans 11 rows.
                PicRowNum = Int(cPrintPreviewEx.emPicH / (CaptionDanH * 0.325))
                For ValueJ = 1 To PicRowNum
                    XlsRep.Pos(0, RowStartPos + ValueJ - 1, 0, RowStartPos + ValueJ - 1).rowHeight = CaptionDanH
                Next
                RemRPic = Int(cPrintPreviewEx.emPicH / 0.325 - (CaptionDanH * PicRowNum))
                If RemRPic > 0 Then
                    XlsRep.Pos(0, RowStartPos + PicRowNum, 0, RowStartPos + PicRowNum).rowHeight = RemRPic
                    RowStartPos = RowStartPos + PicRowNum + 1
                    ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + PicRowNum + 1
                Else
                    ' With no remainder row, PicRowNum is reduced by one, so in both cases it
                    ' stays the offset of the picture's last row.
                    RowStartPos = RowStartPos + PicRowNum
                    ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + PicRowNum
                    PicRowNum = PicRowNum - 1
                End If

                ' Title and comment rows, in order: PCV spacing, title, title-font row, comment
                ' lines, then a comment remainder row if any. The placement pass counts on this
                ' order.
                If FlagTitle = True Then
                    If FlagComment = True Then
                        XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = PCV / 0.325
                        XlsRep.Pos(0, RowStartPos + 1, 0, RowStartPos + 1).rowHeight = (TitleH - TitleFontH) / 0.325
                        XlsRep.Pos(0, RowStartPos + 2, 0, RowStartPos + 2).rowHeight = TitleFontH / 0.325
                        ' Comment lines use the same split as the picture: full CaptionDanH rows
                        ' plus one remainder row, with CommentRowNum reduced when there is no
                        ' remainder.
                        CommentRowNum = Int(CommentH / (CaptionDanH * 0.325))
                        For ValueJ = 1 To CommentRowNum
                            XlsRep.Pos(0, RowStartPos + ValueJ + 2, 0, RowStartPos + ValueJ + 2).rowHeight = CaptionDanH
                        Next
                        RemRComment = Int(CommentH / 0.325 - (CaptionDanH * CommentRowNum))
                        If RemRComment > 0 Then
                            XlsRep.Pos(0, RowStartPos + CommentRowNum + 3, 0, RowStartPos + CommentRowNum + 3).rowHeight = RemRComment
                            RowStartPos = RowStartPos + CommentRowNum + 4
                            ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + CommentRowNum + 4
                        Else
                            RowStartPos = RowStartPos + CommentRowNum + 3
                            ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + CommentRowNum + 3
                            CommentRowNum = CommentRowNum - 1
                        End If
                    Else
                        ' Without a comment, TitleH already holds the whole title height, because
                        ' TitleFontH was set to 0 earlier.
                        XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = PCV / 0.325
                        XlsRep.Pos(0, RowStartPos + 1, 0, RowStartPos + 1).rowHeight = TitleH / 0.325
                        RowStartPos = RowStartPos + 2
                        ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + 2

                    End If
                Else
                    If FlagComment = True Then
                        ' Comment with no title: PCV spacing row, then the comment rows directly.
                        XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = PCV / 0.325
                        CommentRowNum = Int(CommentH / (CaptionDanH * 0.325))
                        For ValueJ = 1 To CommentRowNum
                            XlsRep.Pos(0, RowStartPos + ValueJ, 0, RowStartPos + ValueJ).rowHeight = CaptionDanH
                        Next
                        RemRComment = Int(CommentH / 0.325 - (CaptionDanH * CommentRowNum))
                        If RemRComment > 0 Then
                            XlsRep.Pos(0, RowStartPos + CommentRowNum + 1, 0, RowStartPos + CommentRowNum + 1).rowHeight = RemRComment
                            RowStartPos = RowStartPos + CommentRowNum + 2
                            ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + CommentRowNum + 2
                        Else
                            RowStartPos = RowStartPos + CommentRowNum + 1
                            ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + CommentRowNum + 1
                            CommentRowNum = CommentRowNum - 1
                        End If
                    End If
                End If

                ' Gap row between this picture block and the next.
                XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = (PicBottom) / 0.325
                RowStartPos = RowStartPos + 1
                ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + 1

            Next i

            ' Last picture row of the half. It is sized as above and also sets RowStartPos2 to its
            ' last row in case nothing follows.
            PicRowNum = Int(cPrintPreviewEx.emPicH / (CaptionDanH * 0.325))
            For ValueJ = 1 To PicRowNum
                XlsRep.Pos(0, RowStartPos + ValueJ - 1, 0, RowStartPos + ValueJ - 1).rowHeight = CaptionDanH
            Next
            RemRPic = Int(cPrintPreviewEx.emPicH / 0.325 - (CaptionDanH * PicRowNum))
            If RemRPic > 0 Then
                XlsRep.Pos(0, RowStartPos + PicRowNum, 0, RowStartPos + PicRowNum).rowHeight = RemRPic
                ' RowStartPos2 tracks the last written row of the block, so the footer rows can be
                ' placed right after it.
                RowStartPos2 = RowStartPos + PicRowNum
                RowStartPos = RowStartPos + PicRowNum + 1
                ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + PicRowNum + 1
            Else
                RowStartPos2 = RowStartPos + PicRowNum - 1
                RowStartPos = RowStartPos + PicRowNum
                ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + PicRowNum
                PicRowNum = PicRowNum - 1
            End If

            ' Same title and comment rows as inside the loop, but each branch also moves
            ' RowStartPos2 to the last row it wrote.
            If FlagTitle = True Then
                If FlagComment = True Then
                    XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = PCV / 0.325
                    XlsRep.Pos(0, RowStartPos + 1, 0, RowStartPos + 1).rowHeight = (TitleH - TitleFontH) / 0.325
                    XlsRep.Pos(0, RowStartPos + 2, 0, RowStartPos + 2).rowHeight = TitleFontH / 0.325
                    If FlagComment = True Then
                        CommentRowNum = Int(CommentH / (CaptionDanH * 0.325))
                        For ValueJ = 1 To CommentRowNum
                            XlsRep.Pos(0, RowStartPos + ValueJ + 2, 0, RowStartPos + ValueJ + 2).rowHeight = CaptionDanH
                        Next
                        RemRComment = Int(CommentH / 0.325 - (CaptionDanH * CommentRowNum))
                        If RemRComment > 0 Then
                            XlsRep.Pos(0, RowStartPos + CommentRowNum + 3, 0, RowStartPos + CommentRowNum + 3).rowHeight = RemRComment
                            RowStartPos2 = RowStartPos + CommentRowNum + 3
                            RowStartPos = RowStartPos + CommentRowNum + 4
                            ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + CommentRowNum + 4
                        Else
                            RowStartPos2 = RowStartPos + CommentRowNum + 2
                            RowStartPos = RowStartPos + CommentRowNum + 3
                            ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + CommentRowNum + 3
                            CommentRowNum = CommentRowNum - 1
                        End If
                    End If
                Else
                    ' TitleFontH is 0 whenever there is no comment, so this row gets the full
                    ' TitleH, the same as inside the loop.
                    XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = PCV / 0.325
                    XlsRep.Pos(0, RowStartPos + 1, 0, RowStartPos + 1).rowHeight = (TitleH - TitleFontH) / 0.325
                    RowStartPos2 = RowStartPos + 1
                    RowStartPos = RowStartPos + 2
                    ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + 2
                End If
            Else
                If FlagComment = True Then
                    XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = PCV / 0.325

                    CommentRowNum = Int(CommentH / (CaptionDanH * 0.325))
                    For ValueJ = 1 To CommentRowNum
                        XlsRep.Pos(0, RowStartPos + ValueJ, 0, RowStartPos + ValueJ).rowHeight = CaptionDanH
                    Next
                    RemRComment = Int(CommentH / 0.325 - (CaptionDanH * CommentRowNum))
                    If RemRComment > 0 Then
                        XlsRep.Pos(0, RowStartPos + CommentRowNum + 1, 0, RowStartPos + CommentRowNum + 1).rowHeight = RemRComment
                        RowStartPos2 = RowStartPos + CommentRowNum + 1
                        RowStartPos = RowStartPos + CommentRowNum + 2
                        ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + CommentRowNum + 2
                    Else
                        RowStartPos2 = RowStartPos + CommentRowNum
                        RowStartPos = RowStartPos + CommentRowNum + 1
                        ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + CommentRowNum + 1
                        CommentRowNum = CommentRowNum - 1
                    End If
                End If
            End If

            ' Picture width and comment height are returned to the caller.
            TCW = cPrintPreviewEx.emPicW
            CmH = CommentH
            If FlagFoot = True Then
                If PicTop = 0 Then
                    ' Vertical space left below the last block once the footer text row is taken
                    ' out. This row is always at least FPV high, and any extra slack is added to
                    ' it.
                    BaseRowPos = cPrintPreviewEx.paperH - MM_UMargine - MM_DMargine - HeadH - (FootH - FooterBottomH - FPV) - (pageTate * (TitleH + cPrintPreviewEx.emPicH + CommentH + PCV + PicBottom)) + PicBottom
                    RemRPic2 = FPV
                    If FPV <= BaseRowPos Then
                        RemRPic2 = BaseRowPos
                    End If

                    ' Footer takes two rows: spacing (RemRPic2, or PicTop + FPV when centring) and
                    ' the footer text of FootH - FPV.
                    XlsRep.Pos(0, RowStartPos2 + 1, 0, RowStartPos2 + 1).rowHeight = RemRPic2 / 0.325
                    XlsRep.Pos(0, RowStartPos2 + 2, 0, RowStartPos2 + 2).rowHeight = (FootH - FooterBottomH - FPV) / 0.325
                    RowStartPos = RowStartPos2 + 2
                Else
                    ' When centring, the spacing row mirrors the header side. Above 10 mm its row
                    ' height is truncated to a whole number.
                    If PicTop > 10 Then
                        XlsRep.Pos(0, RowStartPos2 + 1, 0, RowStartPos2 + 1).rowHeight = Int((PicTop + FPV) / 0.325)
                    Else
                        XlsRep.Pos(0, RowStartPos2 + 1, 0, RowStartPos2 + 1).rowHeight = (PicTop + FPV) / 0.325
                    End If
                    XlsRep.Pos(0, RowStartPos2 + 2, 0, RowStartPos2 + 2).rowHeight = (FootH - FooterBottomH - FPV) / 0.325
                    RowStartPos = RowStartPos2 + 2
                End If
                ' rowF records the footer text row of this half. The placement pass restarts the
                ' second stacked half from it.
                cPrintFolderEx.rowF(j) = RowStartPos
                For k = 0 To cPrintFolderEx.mYoko
                    ' Footer attributes cover each half's picture columns. A single space is
                    ' written into the footer cell.
                    cPrintAttr.SetFooterAttrExExcel97(CP, PageNum, cPrintFolderEx.ColS(k), RowStartPos2 + 2, cPrintFolderEx.ColE(k), RowStartPos2 + 2)
                    XlsRep.Pos(cPrintFolderEx.ColS(k), RowStartPos2 + 2, cPrintFolderEx.ColS(k), RowStartPos2 + 2).Value = Space(1)
                Next
                ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + 2
            Else
                ' With no footer, one bottom row holds the centring offset plus the 1 mm blank, or
                ' just the blank. A single space is written into column 0.
                If PicTop <> 0 Then
                    If PicTop > 10 Then
                        XlsRep.Pos(0, RowStartPos2 + 1, 0, RowStartPos2 + 1).rowHeight = Int((PicTop + FooterBottomH) / 0.325)
                    Else
                        XlsRep.Pos(0, RowStartPos2 + 1, 0, RowStartPos2 + 1).rowHeight = (PicTop + FooterBottomH) / 0.325
                    End If
                    RowStartPos = RowStartPos2 + 1
                    XlsRep.Pos(0, RowStartPos2 + 1, 0, RowStartPos2 + 1).Value = Space(1)
                    ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + 1

                Else
                    XlsRep.Pos(0, RowStartPos2 + 1, 0, RowStartPos2 + 1).rowHeight = (FooterBottomH) / 0.325
                    RowStartPos = RowStartPos2 + 1
                    XlsRep.Pos(0, RowStartPos2 + 1, 0, RowStartPos2 + 1).Value = Space(1)
                    ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + 1

                End If
                cPrintFolderEx.rowF(j) = RowStartPos
            End If
            ' フッター下部
            If j = 0 And cPrintFolderEx.mTate = 1 Then
                ' Only between stacked halves. RowStartPos points at the last footer row, so it is
                ' moved down one row first, and then the lower 5 mm margin row of the first half
                ' is written.
                RowStartPos = RowStartPos + 1
                XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = EXCELSAVEFOOTERWIDTH / 0.325
                For k = 0 To cPrintFolderEx.mYoko
                    If PicLeft <> 0 Then
                        SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(k) - 1, RowStartPos, cPrintFolderEx.ColE(k) + 1, RowStartPos, k)
                    Else
                        SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(k), RowStartPos, cPrintFolderEx.ColE(k), RowStartPos, k)
                    End If
                Next
                RowStartPos = RowStartPos + 1
                ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + 1

                ' Normal output adds two binding rows, each the bottom margin less 5 mm: the first
                ' is the lower margin of half 0 and the second the upper margin of the next half.
                ' Page-roll save skips them.
                If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                    XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = (MM_DMargine - EXCELSAVEFOOTERWIDTH) / 0.325
                    If PicLeft <> 0 Then
                        SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(j) - 1, RowStartPos, cPrintFolderEx.ColE(j) + 1, RowStartPos, j)
                    Else
                        SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(j), RowStartPos, cPrintFolderEx.ColE(j), RowStartPos, j)
                    End If
                    XlsRep.Pos(0, RowStartPos + 1, 0, RowStartPos + 1).rowHeight = (MM_DMargine - EXCELSAVEFOOTERWIDTH) / 0.325
                    If PicLeft <> 0 Then
                        SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(j) - 1, RowStartPos + 1, cPrintFolderEx.ColE(j) + 1, RowStartPos + 1, j)
                    Else
                        SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(j), RowStartPos + 1, cPrintFolderEx.ColE(j), RowStartPos + 1, j)
                    End If

                    RowStartPos = RowStartPos + 2
                    ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + 2

                End If

                ' The 5 mm upper margin row of the second stacked half.
                XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = EXCELSAVEFOOTERWIDTH / 0.325
                For k = 0 To cPrintFolderEx.mYoko
                    If PicLeft <> 0 Then
                        SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(k) - 1, RowStartPos, cPrintFolderEx.ColE(k) + 1, RowStartPos, k)

                    Else
                        SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(k), RowStartPos, cPrintFolderEx.ColE(k), RowStartPos, k)

                    End If
                Next
                RowStartPos = RowStartPos + 1
                ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + 1
            End If
        Next j

        ' RowStartPos still points at the last footer row, so the closing 5 mm lower margin row
        ' goes one row below it.
        RowStartPos = RowStartPos + 1
        XlsRep.Pos(0, RowStartPos, 0, RowStartPos).rowHeight = EXCELSAVEFOOTERWIDTH / 0.325
        For k = 0 To cPrintFolderEx.mYoko
            If PicLeft <> 0 Then
                SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(k) - 1, RowStartPos, cPrintFolderEx.ColE(k) + 1, RowStartPos, k)
            Else
                SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(k), RowStartPos, cPrintFolderEx.ColE(k), RowStartPos, k)
            End If
        Next

        ' The count includes the closing margin row.
        ExcelSaveBaseRowPos = ExcelSaveBaseRowPos + 1

        ' Placement pass. It walks the same grid from the first row after the top margin and must
        ' match the row offsets written above.
        RowStartPos = RowBasePos
        ColStartPos = ColBasePos

        For i = 0 To cPrintFolderEx.mYoko
            For j = 0 To cPrintFolderEx.mTate
                ' A header always takes two rows, including any centring offset. Without a header,
                ' a spacer row exists only when PicTop is not 0. A padding column moves the start
                ' one column right.
                If FlagHead = True Then
                    If PicLeft = 0 Then
                        RowStartPos = RowStartPos + 2
                        ColStartPos = ColStartPos + 0
                    Else
                        RowStartPos = RowStartPos + 2
                        ColStartPos = ColStartPos + 1
                    End If
                Else

                    If PicTop = 0 Then
                        RowStartPos = RowStartPos + 0
                    Else
                        RowStartPos = RowStartPos + 1
                    End If
                    If PicLeft = 0 Then
                        ColStartPos = ColStartPos + 0
                    Else
                        ColStartPos = ColStartPos + 1
                    End If
                End If
                ' Start row of the current picture column, restored after each column.
                BaseRowPos2 = RowStartPos

                For k = 0 To pageYoko - 1
                    For l = 0 To pageTate - 1
                        ' Frame spans from the picture's first row to its last row, which is
                        ' PicRowNum rows below.
                        Call cPrintAttr.SetPicBoxLineExcel97(CP, PageNum, ColStartPos, RowStartPos, ColStartPos, RowStartPos + PicRowNum)

                        If FlagTitle = True Then
                            ' PicRowNum + 2 moves past the last picture row and the PCV spacing
                            ' row onto the title row.
                            RowStartPos = RowStartPos + PicRowNum + 2
                            Call cPrintAttr.SetTitleAttrExExcel97(CP, PageNum, ColStartPos, RowStartPos)
                            If FlagComment = True Then
                                ' +2 moves past the title and title-font rows to the first comment
                                ' line.
                                RowStartPos = RowStartPos + 2
                                Call cPrintAttr.SetCommentAttr1ExExcel97(CP, PageNum, ColStartPos, RowStartPos, ColStartPos, RowStartPos + CommentRowNum, TCW, CmH)
                                ' Moves past the last comment line and the gap row to the next
                                ' picture block.
                                RowStartPos = RowStartPos + CommentRowNum + 2
                            Else
                                RowStartPos = RowStartPos + 2

                            End If
                        Else

                            If FlagComment = True Then
                                ' Without a title, the comment starts right after the PCV spacing
                                ' row.
                                RowStartPos = RowStartPos + PicRowNum + 2
                                Call cPrintAttr.SetCommentAttr1ExExcel97(CP, PageNum, ColStartPos, RowStartPos, ColStartPos, RowStartPos + CommentRowNum, TCW, CmH)
                                RowStartPos = RowStartPos + CommentRowNum + 2
                            Else
                                ' With neither title nor comment, no PCV row was written, so only
                                ' the gap row is skipped.
                                RowStartPos = RowStartPos + PicRowNum + 2

                            End If
                        End If

                    Next

                    ' Next picture column: +2 skips the picture column and the gap column after
                    ' it.
                    ColStartPos = ColStartPos + 2
                    RowStartPos = BaseRowPos2
                Next
                ' After the first stacked half, the column position is reset, and rows resume
                ' under its footer.
                If j = 0 And cPrintFolderEx.mTate = 1 Then
                    ColStartPos = ColBasePos
                    '' フッター

                    RowStartPos = cPrintFolderEx.rowF(j)
                    ' Rows after the footer row: the lower margin, two binding rows and the upper
                    ' margin in normal output make +5; page-roll save has only the two margin
                    ' rows, which makes +3.
                    If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                        RowStartPos = RowStartPos + 5
                    Else
                        RowStartPos = RowStartPos + 3
                    End If
                Else

                    ' The next side-by-side half starts again at the top row.
                    RowStartPos = RowBasePos
                End If

            Next

            ' Moves to the second side-by-side half. Example with no padding and ColE(0) 2: normal
            ' output gives 2 + 3 = 5, which is ColS(1). With padding, the loop head adds the last
            ' column.
            If i = 0 And cPrintFolderEx.mYoko = 1 Then
                If PicLeft <> 0 Then
                    ColStartPos = cPrintFolderEx.ColE(i) + 1
                Else
                    ColStartPos = cPrintFolderEx.ColE(i)
                End If
                ' The +3 skips the right padding or last picture column and the two binding
                ' columns. Page-roll save has no binding columns, so +1 is enough.
                If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or cPublicVar.m_FlagPageRollExcelSave = False Then
                    ColStartPos = ColStartPos + 3
                Else
                    ColStartPos = ColStartPos + 1

                End If
            End If
        Next

        ' PicRowNum and CommentRowNum are offsets of a block's last row, and ExcelSaveBaseRowPos
        ' is the total row count.
        cPrintPreviewEx.SetExcelVar(Index, SheetNo, PicRowNum, nPageCol, ExcelSaveBaseRowPos, PicTop, PicLeft, CommentRowNum)
        ' Only this local reference to the report control is cleared.
        XlsRep = Nothing
    End Sub

End Module
