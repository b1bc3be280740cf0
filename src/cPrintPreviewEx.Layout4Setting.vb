' Lays out one report page as a grid of blocks on the preview form's XlsxReport1 sheet, tatenum
' tiers high and yokonum columns wide, where each block is a picture area optionally followed by a
' title and a comment. Layout4Setting first reads the page attributes and paper size and works
' out, in millimetres, the block size, the gaps between blocks and the centring offsets. It then
' turns these into page margins, page numbers, column widths and row heights, including header and
' footer rows. A second pass walks the same row and column grid to hand each block's frame, title
' and comment cells to cPrintAttr, and SetExcelVar finally receives the resulting counts. The
' block width, comment height, title height and total content width go back to the caller through
' the ByRef parameters.
Option Strict Off
Option Explicit On

Partial Module cPrintPreviewEx

    '----------------------------------------------------------------------------
    '部分変数定義
    '----------------------------------------------------------------------------
    'Excel出力時の計算係数 2008/03/19
    '行の高さのポイントを定数として指定　2008/03/24----
    '--------------------------------------------------

    'レイアウトと明細書定義の変数を追加　2008/03/19
    '定義体用 2008/03/19----------------------------------------
    '----------------------------------------------------------

    '-------------------------------------------------------
    'プレビューファームのピクチャーボックスサイズに変更
    '-------------------------------------------------------
    '-------------------------------------------------------

    '----------------------------------------------------------------------------
    '
    '   機能:レイアウト設定（タテ複数）
    '   返り値:なし
    '
    '----------------------------------------------------------------------------
    Private Sub Layout4Setting(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, _
    ByRef startNum As Integer, ByVal PageNum As Integer, ByVal nNo As Integer, _
    ByRef IntWk0 As Integer, ByRef TCW As Single, _
    ByRef CmH As Single, ByRef TmH As Single, ByRef HFW As Single, _
    ByVal tmpTotalPageNum As Integer, ByVal PreSheetTotalPageNum As Integer)
        Dim nFPVPos As Integer  '印字エリア間隔（下）
        Dim nHPVPos As Integer 'HeadAreaVPos&
        ' T is a one-unit reserve at the bottom of the page: it is 0 when a footer exists and 1
        ' when it does not. It is subtracted from every height budget below, and without a footer
        ' it also becomes the height of the closing row.
        Dim i, T, ti As Integer
        Dim ts As Single
        Dim nMnHeight As Single '面取得するときの領域
        Dim dblHWk, dblFWk, dblPPH, dblPPV, dblPCV As Single
        Dim nCATHgt As Single '１ブロックの高さ
        Dim TotPHgt As Single

        '追加 2008/02/06
        Dim IX As Integer
        Dim IY As Integer '表の開始位置
        Dim P, ii, IY1 As Integer


        Dim TCV As Single   'タイトルコメント上
        Dim nTateR As Integer '画面縦行数
        Dim nSelectedPaper As Integer
        Dim Lmargin As Integer
        Dim Rmargin As Integer
        Dim Umargin As Integer
        Dim Dmargin As Integer
        Dim TmHWk As Single

        Dim PC As Single 'コメント部の高さ
        Dim flagH, flagT, flagC, flagF As Boolean '編集判断
        Dim FlagWk As Integer '用紙の向き
        Dim nRemain As Integer
        Dim yokonum, tatenum As Integer
        Dim PicHTmp As Single
        Dim MarGrowA, graWk1 As Single
        Dim nTateRWkFst As Integer
        Dim nYKChoWkFst As Single
        Dim nLine, ir As Integer
        Dim LastRow As Integer

        ' TCV is the gap between the title row and the comment rows. It is zeroed further down
        ' when the title has no comment under it.
        TCV = cPageAttribute.GetTCV(PageNum)

        flagH = cPageAttribute.GetFlagHeader(PageNum) 'ヘッダー OK
        flagT = cPageAttribute.GetFlagTitle(PageNum) 'タイトル独立なら"1"
        flagC = cPageAttribute.GetFlagComment(PageNum)
        flagF = cPageAttribute.GetFlagFooter(PageNum) 'フッター

        tatenum = cPageAttribute.GetTateNum(PageNum) '縦数取得
        yokonum = cPageAttribute.GetYokoNum(PageNum) '横数取得
        nHPVPos = cPageAttribute.GetHPV(PageNum)
        nFPVPos = cPageAttribute.GetFPV(PageNum)
        FlagWk = cPageAttribute.GetFlagTY(PageNum) '用紙の向き
        ' Fills paperW and paperH for the current paper size and orientation FlagWk; every size
        ' below is derived from these two values.
        Call cAlbum1.GetAlbumPaperSizeEx(cPublicVar.m_FlagPaperSize, FlagWk, _
                                         paperW, paperH, True)

        Call cPrintAttr.SetExcelSavePaperH(paperH, CP)

        ' dblHWk and dblFWk are the full vertical space taken by the header and footer, each
        ' including its gap to the print area, or 0 when that part is off.
        If flagH = True Then
            dblHWk = cPageAttribute.GetHeadH(PageNum) + nHPVPos
        Else
            dblHWk = 0
        End If
        If flagF = True Then
            dblFWk = cPageAttribute.GetFootH(PageNum) + nFPVPos
            T = 0 'Downside Flag
        Else
            dblFWk = 0
            T = 1 'DownSIde Flag
        End If

        dblPPH = cPageAttribute.GetPPH(PageNum) '横位置設定
        dblPPV = cPageAttribute.GetPPV(PageNum)

        ' Margins are looked up per paper selection of this page, not per sheet, so pages of one
        ' sheet can differ.
        nSelectedPaper = tmPageInfo(PageNum).tmFlagSelectedPaper
        Lmargin = cPublicVar.Lmargin(nSelectedPaper)
        Rmargin = cPublicVar.Rmargin(nSelectedPaper)
        Umargin = cPublicVar.Umargin(nSelectedPaper)
        Dmargin = cPublicVar.Dmargin(nSelectedPaper)

        '-----------------------------------
        'タイトルエリア(上)がＯＮならば
        '-----------------------------------
        If flagT Then

            ' TmHWk is the title height plus its gap to the comment, while TmH returned to the
            ' caller is the bare title height.
            TmHWk = cPageAttribute.GetTitleH(PageNum) + TCV
            TmH = TmHWk - TCV
        Else
            '編集すべきブロックがない場合
            TmHWk = 0
            TmH = 0
        End If

        '---------------------------------------------
        'コメントエリア(上)がＯＮならば
        '---------------------------------------------
        If flagC = True Then
            PC = cPageAttribute.GetCommentH(PageNum)
        Else
            PC = 0
        End If

        '------------------------------------------------------------
        'タイトルとコメントがどちらもないのならlayout2でplusになるよう
        'TmHWkのtcvをカットにする
        '------------------------------------------------------------
        If flagC = False And flagT = True Then
            ' With a title but no comment there is no title-to-comment gap, so TCV is removed from
            ' TmHWk and set to 0. The title row height TmHWk - TCV used later then equals TmHWk.
            TmHWk = TmHWk - TCV
            TCV = 0
        End If

        '2013/06/07
        If flagT = False And flagC = False Then
            ' dblPCV is the gap between the picture and the title or comment below it, and it only
            ' exists when one of them is shown.
            dblPCV = 0.0
        Else
            dblPCV = cPageAttribute.GetPCV(PageNum)


            '1016追加（ポイント固定））

            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                ' For printer and preview output, a comment-only block whose two gaps are both at
                ' most 3.0 gets its picture-to-comment gap raised to 3.0. Excel save keeps the
                ' stored value.
                If flagT = False AndAlso dblPCV <= 3.0 And dblPPV <= 3.0 Then dblPCV = 3.0
            End If
        End If

        ' Height available to one picture: the paper height minus the tatenum-1 vertical gaps, the
        ' title and comment share of every tier, the margins, header, footer and T, divided by
        ' tatenum. Example: paperH 297, tatenum 2, dblPPV 5, TmHWk 10, PC 20, dblPCV 3, margins 10
        ' and 10, no header, no footer, T 1 gives (297-5-66-20-1)/2 = 102.5.
        nMnHeight = ((paperH - (tatenum - 1) * dblPPV) - _
                        (tatenum * (TmHWk + PC + dblPCV)) - Umargin - Dmargin - dblHWk - dblFWk - T) / tatenum

        '用紙の端数を調整
        nCATHgt = nMnHeight * cPageAttribute.GetnRatio(PageNum) 'ブロック高さ
        ' nCATHgt is the picture width that height would need at the page's width-to-height ratio,
        ' and TotPHgt is the width actually available per column.
        TotPHgt = (paperW - Lmargin - Rmargin - (yokonum - 1) * dblPPH) / yokonum

        PicHTmp = TotPHgt / cPageAttribute.GetnRatio(PageNum)

        ' Keeps the page's aspect ratio and picks whichever dimension is the limit. Example:
        ' nMnHeight 102.5 and ratio 1.5 give width 153.75, which fits a 190-wide column, so the
        ' picture is 153.75 by 102.5; had it exceeded 190, the width would be 190 and the height
        ' 190/1.5.
        If (nCATHgt <= TotPHgt) Then

            emPicW = nCATHgt : emPicH = nMnHeight

        Else
            emPicW = TotPHgt : emPicH = PicHTmp
        End If

        ' nRowPara is the vertical slack left once the pictures are fixed, spread evenly over the
        ' tatenum-1 gaps between tiers. With a single tier it is never assigned and stays 0.
        Dim nRowPara, nRowPara1 As Single
        ' ミリ単位の寸法
        If tatenum > 1 Then
            '１ブロックの高さ / ２ - ヘッダー、フッター、天地マージン
            nRowPara = ((paperH - (tatenum * (emPicH + TmHWk + PC + dblPCV)) - dblHWk - dblFWk - T - Umargin - Dmargin) / (tatenum - 1))

        End If

        Dim nColPara, nColPara1 As Single
        ' nColPara is the same slack for columns: the unused width divided by yokonum-1.
        If yokonum > 1 Then
            '１ブロックの幅 / ２ - ヘッダー、フッター、天地マージン
            nColPara = ((paperW - Lmargin - Rmargin - (yokonum * emPicW)) / (yokonum - 1))

        End If

        '-------------------------------------------------
        'タイトル前の横の余白を計算
        '-------------------------------------------------
        If yokonum = 1 Then
            ' ts is the left and right padding that centres a single column. Example: paperW 210,
            ' margins 10 and 10, picture 153.75 gives (190-153.75)/2 = 18.125.
            ts = ((paperW - Lmargin - Rmargin - emPicW) / 2)
        Else
            ts = 0
        End If

        '------------------------------------------------
        'タイトル前の縦の余白を計算
        '------------------------------------------------
        If tatenum = 1 Then
            ' nYKChoWkFst is the top and bottom padding that centres a single tier vertically. The
            ' tatenum = 2 branch below may also set it.
            nYKChoWkFst = ((paperH - TmHWk - PC - dblPCV - Umargin - Dmargin - dblHWk - dblFWk - T) - emPicH) / 2
        Else
            nYKChoWkFst = 0
        End If

        ' With exactly two tiers and a gap larger than twice the configured spacing, the gap is
        ' halved and the height freed by this is split as top and bottom padding. This keeps the
        ' pair centred instead of pushing the tiers to the page edges.
        If tatenum = 1 Then
            nRowPara1 = 0 ' タテ：余白なし
        ElseIf tatenum = 2 And nRowPara > (dblPPV * 2) Then
            nRowPara1 = (nRowPara / 2)
            nYKChoWkFst = ((paperH - (tatenum * (emPicH + TmHWk + PC + dblPCV)) - (nRowPara1 * (tatenum - 1)) - dblHWk - dblFWk - T - Umargin - Dmargin) / 2)
        Else
            nRowPara1 = nRowPara
        End If

        If nRowPara1 < 0 Then nRowPara1 = 0 'マイナスなら0にする。

        If yokonum = 1 Then
            nColPara1 = 0 'ヨコ：余白なし
        ElseIf yokonum = 2 And nColPara > (dblPPH * 2) Then
            ' Two columns with a wide gap are handled like two tiers: the gap is halved and the
            ' leftover width becomes side padding ts. This uses the width from GetAlbumPaperWidth
            ' rather than paperW.
            nColPara1 = (nColPara / 2)
            ts = (cPrintAttr.GetAlbumPaperWidth(cPublicVar.m_FlagPaperSize, FlagWk) - Lmargin - Rmargin - _
                (yokonum * emPicW) - (nColPara1 * (yokonum - 1))) / 2
        Else
            nColPara1 = nColPara
        End If

        ' A negative gap means the pictures overfill the page; clamping to 0 keeps the row heights
        ' and column widths from going negative.
        If nColPara1 < 0 Then nColPara1 = 0 'マイナスなら0にする。

        '------------------------------------------------
        'ColFactorのテストセッティング　2008/05/07
        '------------------------------------------------
        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then

            ' ColFactor and RowFactor are only set for printer and preview output, with the larger
            ' value chosen when a column gap or picture gap of more than 1 exists. Excel save
            ' leaves both as they were.
            If yokonum > 1 Then

                If nColPara1 > 1 Then
                    ColFactor = 1.974
                Else
                    ColFactor = 1.972
                End If
            Else
                ColFactor = 1.974
            End If

            If flagT = True Or flagC = True Then

                If dblPCV > 1 Then
                    RowFactor = 0.325
                Else
                    RowFactor = 0.324
                End If

            ElseIf nRowPara1 > 1 Then

                RowFactor = 0.325
            Else
                RowFactor = 0.324
            End If
        End If

        Dim nCmmLineH As Single
        ' Everything below writes into the XlsxReport1 sheet, with column and row indexes counted
        ' from 0.
        With (cPrinterSetting.PrintPreviewForm.XlsxReport1)
            Call SetVBReportPaperSize(cPublicVar.m_FlagPaperSize, FlagWk)

            ' For double-sided rolling, even-numbered nNo pages mirror the margins. Portrait pages
            ' (FlagWk 0) swap left and right, other orientations swap top and bottom, and odd
            ' pages and non-rolling output use the margins as configured.
            If (cPrinterSetting.m_FlagPageRoll = True) Then

                If (FlagWk = 0) Then

                    If (nNo Mod 2 = 1) Then
                        tmL = Lmargin
                        tmR = Rmargin
                        tmU = Umargin
                        tmD = Dmargin
                    Else
                        tmL = Rmargin
                        tmR = Lmargin
                        tmU = Umargin
                        tmD = Dmargin
                    End If

                Else
                    If (nNo Mod 2 = 1) Then
                        tmL = Lmargin
                        tmR = Rmargin
                        tmU = Umargin
                        tmD = Dmargin
                    Else
                        tmL = Lmargin
                        tmR = Rmargin
                        tmU = Dmargin
                        tmD = Umargin
                    End If

                End If

            Else
                tmL = Lmargin
                tmR = Rmargin
                tmU = Umargin
                tmD = Dmargin
            End If

            .Page.Attr.Margin(tmL, tmR, tmU, tmD, CInt(cPublicVar.m_TBSpace), CInt(cPublicVar.m_TBSpace))

            ' The fit scale mode lets the built grid be scaled onto the page.
            .Option.ScaleMode = XlsxReport.XLSX_SCALEMODE.XLSX_OPTSCALE_FIT '見やすくする

            If cPublicVar.m_FlagShowNumber = True Then
                If cPrinterSetting.m_FlagPageRoll = True Then
                    ' With page rolling, even PageNum values pass True and odd values pass False,
                    ' so the two sides can place their numbers differently; without rolling, False
                    ' is always passed.
                    If PageNum Mod 2 = 0 Then
                        Call cPrintAttr.VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, True)
                    Else
                        Call cPrintAttr.VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
                    End If
                Else
                    Call cPrintAttr.VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
                End If
            End If

            ' ColValue walks the sheet columns while IX counts how many columns were sized.
            ' Columns go in the order: optional left padding, then picture, gap, picture, ...,
            ' picture, then optional right padding.
            Dim ColValue As Integer = 0
            Dim RowValue As Integer

            IX = 0

            '-------------------------------
            '左余白
            '-------------------------------
            If ts <> 0 Then

                .Pos(ColValue, 0, ColValue, 0).ColWidth = cPrintAttr.retColWidth(ts / ColPoint, CP)
                ColValue += 1
                IX += 1
            End If

            '-------------------------------
            '横の幅を差分計算
            '-------------------------------

            Dim hokan As Single
            ' Column gaps under 3.0 are reduced to a fixed narrow spacer column, and nColPara1 is
            ' zeroed so that HFW and later calculations count no gap.
            If nColPara1 < 3.0 Then
                hokan = 0.2
                nColPara1 = 0
            Else
                hokan = nColPara1 / ColPoint
            End If

            ' HFW is the total content width: every picture plus every counted gap. Example: three
            ' pictures of 60 with gaps of 5 give 190.
            HFW = (emPicW * yokonum) + (nColPara1 * (yokonum - 1))
            'プレビューファームのピクチャーボックスサイズに変更
            PreviewPicWidth = emPicW 'ピクチャーボックスの幅を記録　2009/03/27
            PreviewPicHeight = emPicH 'ピクチャーボックスの高さを記録　2009/12/21
            ' The picture size is recorded in millimetres and as a converted column width, so the
            ' preview can size its picture boxes to the sheet cells.
            PreviewPicWidthPoint = cPrintAttr.retColWidth(emPicW / ColPoint, CP) 'ピクチャーボックスの幅を記録　2009/04/17

            'プレビュー画面の豆図の幅を記録　2009/09/21
            PreviewMamezuWidth = emPicW
            PreviewMamezuWidthPoint = cPrintAttr.retColWidth(emPicW / ColPoint, CP)

            ' Emits yokonum-1 picture and gap pairs; the last picture column is written after the
            ' loop so that no trailing gap column is produced.
            For i = 0 To (yokonum - 2)
                .Pos(ColValue, 0, ColValue, 0).ColWidth = cPrintAttr.retColWidth(emPicW / ColPoint, CP)

                .Pos(ColValue + 1, 0, ColValue + 1, 0).ColWidth = cPrintAttr.retColWidth(hokan, CP)

                ColValue += 2
                IX += 2
            Next i

            .Pos(ColValue, 0, ColValue, 0).ColWidth = cPrintAttr.retColWidth((emPicW / ColPoint), CP)
            IX += 1
            ' IY1 ends as the index of the last picture column whether or not padding columns
            ' exist, because the padding case adds 1 and then takes it back at 381. Header and
            ' footer span IntWk0 to IY1.
            IY1 = ColValue

            '-------------------------------
            '右余白
            '-------------------------------
            If ts <> 0 Then

                .Pos(ColValue + 1, 0, ColValue + 1, 0).ColWidth = cPrintAttr.retColWidth(ts / ColPoint, CP)
                IX += 1
                IY1 = ColValue + 1
            End If

            ' IntWk0 is the first picture column: 0 without side padding, 1 with it. Example:
            ' three columns with padding give columns 0 to 6, IX 7, IntWk0 1 and IY1 5.
            If ts = 0 Then
                IntWk0 = 0
            Else
                IntWk0 = 1
                IY1 -= 1

            End If

            'ヘッダー有ればヘッダー部作成
            RowValue = 0
            ' RowValue is the next row to size and IY counts rows for SetExcelVar; both advance
            ' together from here on.
            IY = 0

            '縦の場合もあるので修正　2008/04/18
            If flagH = True Then

                ' Row 0 holds the header and row 1 the gap under it, and any vertical centring
                ' padding is merged into that gap row.
                If ((nYKChoWkFst) = 0) Then
                    .Pos(0, 0, 0, 0).RowHeight = (dblHWk - nHPVPos) / RowPoint
                    .Pos(0, 1, 0, 1).RowHeight = nHPVPos / RowPoint
                Else
                    .Pos(0, 0, 0, 0).RowHeight = (dblHWk - nHPVPos) / RowPoint

                    ' Padding over 10 is truncated to a whole row height, while smaller values
                    ' keep their fraction.
                    If nYKChoWkFst > 10 Then

                        .Pos(0, 1, 0, 1).RowHeight = Int((nYKChoWkFst + nHPVPos) / RowPoint)
                    Else
                        .Pos(0, 1, 0, 1).RowHeight = (nYKChoWkFst + nHPVPos) / RowPoint
                    End If
                End If

                Call cPrintAttr.SetHeaderAttrEx(CP, PageNum, IntWk0, 0, IY1, 0)

                RowValue = 2
                IY = 2
            Else
                ' Without a header, a single padding row is added only when the page is vertically
                ' centred.
                If nYKChoWkFst <> 0 Then

                    If nYKChoWkFst > 10 Then

                        .Pos(0, 0, 0, 0).RowHeight = Int(nYKChoWkFst / RowPoint)
                    Else
                        .Pos(0, 0, 0, 0).RowHeight = nYKChoWkFst / RowPoint
                    End If

                    RowValue = 1
                    IY = 1
                Else
                    RowValue = 0
                    IY = 0
                End If
            End If

            ' nCmmLineH is the standard row height for picture and comment rows. It is 15 except
            ' for Excel save with separated comments, where it follows the comment font.
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then   '統合の場合

                    nCmmLineH = 15.0
                Else
                    'Excel帳票（タテ複数）のコメント行の高さ
                    nCmmLineH = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(PageNum, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                End If
            Else
                nCmmLineH = 15.0
            End If

            ' Lays out every tier except the last one, each followed by a gap row; the last tier
            ' is written after this loop because the footer must know its final row.
            For i = 0 To tatenum - 2
                ' A picture is made of whole nCmmLineH rows plus one remainder row. Example: if
                ' emPicH / RowPoint is 290 and nCmmLineH is 15, nTateR is 19 rows of 15 and the
                ' remainder row is Int(290 - 285) = 5.
                nTateR = Int(emPicH / (nCmmLineH * RowPoint))


                For nLine = 1 To nTateR
                    .Pos(0, RowValue + nLine - 1, 0, RowValue + nLine - 1).RowHeight = nCmmLineH
                Next

                '残った分(端数)を計算
                nRemain = Int(emPicH / RowPoint - (nCmmLineH * nTateR))
                If nRemain > 0 Then

                    .Pos(0, RowValue + nTateR, 0, RowValue + nTateR).RowHeight = nRemain
                    RowValue = RowValue + nTateR + 1
                    IY = IY + nTateR + 1
                Else
                    RowValue = RowValue + nTateR
                    IY = IY + nTateR
                    ' Without a remainder row, nTateR is lowered by one, so in both cases it
                    ' becomes the offset of the block's last picture row from its first. The frame
                    ' pass below relies on that meaning.
                    nTateR = nTateR - 1

                End If

                '--------------------------------------------------
                '行の高さ変更 12 / RowPoint = 3.9
                '--------------------------------------------------
                If flagT = True Then

                    '-------------------------------
                    'コメントを入力するか？
                    '-------------------------------
                    If flagC = True Then
                        ' Title-and-comment block: a picture-to-title gap row, the title row, the
                        ' title-to-comment gap row, then whole comment rows plus a remainder row,
                        ' using the same counting as the picture rows.
                        .Pos(0, RowValue, 0, RowValue).RowHeight = (dblPCV / RowPoint)
                        .Pos(0, RowValue + 1, 0, RowValue + 1).RowHeight = (TmHWk - TCV) / RowPoint
                        .Pos(0, RowValue + 2, 0, RowValue + 2).RowHeight = TCV / RowPoint
                        ' nTateRWkFst likewise ends as the offset of the last comment row from the
                        ' first one.
                        nTateRWkFst = Int(PC / (nCmmLineH * RowPoint))

                        '最後までコメントを入れる
                        For nLine = 1 To nTateRWkFst
                            .Pos(0, RowValue + nLine + 2, 0, RowValue + nLine + 2).RowHeight = nCmmLineH
                        Next

                        '残った分(端数)を計算
                        '98/10/05修正開始 自動調整では、1/10行以下の数が計算されるので
                        '自動調整後の長さでは正確に１行単位の基本サイズとでなくなる
                        'ために計算が狂う。
                        'を修正する。
                        nRemain = Int(PC / RowPoint - (nCmmLineH * nTateRWkFst))
                        '98/10/05修正終了
                        If (nRemain > 0) Then
                            .Pos(0, RowValue + nTateRWkFst + 3, 0, RowValue + nTateRWkFst + 3).RowHeight = nRemain
                            RowValue = RowValue + nTateRWkFst + 4
                            IY = IY + nTateRWkFst + 4
                        Else
                            RowValue = RowValue + nTateRWkFst + 3
                            IY = IY + nTateRWkFst + 3
                            nTateRWkFst = nTateRWkFst - 1
                        End If

                    Else
                        '作成されるはずのないルートだけど一応入れる
                        .Pos(0, RowValue, 0, RowValue).RowHeight = (dblPCV / RowPoint)
                        ' TCV is 0 here, so this title row is as high as the title-only row
                        ' written for the last tier.
                        .Pos(0, RowValue + 1, 0, RowValue + 1).RowHeight = TmHWk / RowPoint
                        RowValue = RowValue + 2
                        IY = IY + 2
                    End If
                Else

                    '-------------------------------
                    'コメントを入力するか？
                    '-------------------------------
                    If flagC = True Then

                        ' Comment-only block: a picture-to-comment gap row, then the comment rows.
                        .Pos(0, RowValue, 0, RowValue).RowHeight = (dblPCV / RowPoint)
                        'コメントのみの行数を計算
                        nTateRWkFst = Int(PC / (nCmmLineH * RowPoint))

                        '最後までコメントを入れる
                        For nLine = 1 To nTateRWkFst
                            .Pos(0, RowValue + nLine, 0, RowValue + nLine).RowHeight = nCmmLineH
                        Next

                        '残った分(端数)を計算
                        '98/10/05修正開始 自動調整では、1/10行以下の数が計算されるので
                        '自動調整後の長さでは正確に１行単位の基本サイズとでなくなる
                        'ために計算が狂う。
                        'を修正する。
                        nRemain = Int(PC / RowPoint - (nCmmLineH * nTateRWkFst))
                        '98/10/05修正終了
                        If (nRemain > 0) Then
                            .Pos(0, RowValue + nTateRWkFst + 1, 0, RowValue + nTateRWkFst + 1).RowHeight = nRemain
                            RowValue = RowValue + nTateRWkFst + 2
                            IY = IY + nTateRWkFst + 2
                        Else
                            RowValue = RowValue + nTateRWkFst + 1
                            IY = IY + nTateRWkFst + 1
                            nTateRWkFst = nTateRWkFst - 1
                        End If

                    End If
                End If
                ' Gap row between this tier and the next; it may be 0 when the tiers fill the
                ' page.
                .Pos(0, RowValue, 0, RowValue).RowHeight = nRowPara1 / RowPoint
                RowValue = RowValue + 1
                IY = IY + 1

            Next i

            ' Last tier: same row pattern as in the loop, but LastRow records the final content
            ' row so that the footer rows can be placed just after it.
            nTateR = Int(emPicH / (nCmmLineH * RowPoint))

            For nLine = 1 To nTateR
                .Pos(0, RowValue + nLine - 1, 0, RowValue + nLine - 1).RowHeight = nCmmLineH
            Next

            '残った分(端数)を計算
            nRemain = Int(emPicH / RowPoint - (nCmmLineH * nTateR))
            If nRemain > 0 Then
                .Pos(0, RowValue + nTateR, 0, RowValue + nTateR).RowHeight = nRemain
                LastRow = RowValue + nTateR
                RowValue = RowValue + nTateR + 1
                IY = IY + nTateR + 1
            Else
                LastRow = RowValue + nTateR - 1
                RowValue = RowValue + nTateR
                IY = IY + nTateR
                ' After this, nTateR holds the last-picture-row offset that the frame pass uses
                ' for every tier; this is valid only because every tier has the same picture
                ' height.
                nTateR = nTateR - 1

            End If

            '--------------------------------------------------
            '行の高さ変更 12 / RowPoint = 3.9
            '--------------------------------------------------
            If flagT = True Then


                '-------------------------------
                'コメントを入力するか？
                '-------------------------------

                If flagC = True Then
                    ' In every branch below, LastRow is set to the row just written last, before
                    ' RowValue moves past it.
                    .Pos(0, RowValue, 0, RowValue).RowHeight = (dblPCV / RowPoint)
                    .Pos(0, RowValue + 1, 0, RowValue + 1).RowHeight = (TmHWk - TCV) / RowPoint
                    .Pos(0, RowValue + 2, 0, RowValue + 2).RowHeight = TCV / RowPoint
                    nTateRWkFst = Int(PC / (nCmmLineH * RowPoint))

                    '最後までコメントを入れる
                    For nLine = 1 To nTateRWkFst
                        .Pos(0, RowValue + nLine + 2, 0, RowValue + nLine + 2).RowHeight = nCmmLineH
                    Next
                    '残った分(端数)を計算
                    '98/10/05修正開始 自動調整では、1/10行以下の数が計算されるので
                    '自動調整後の長さでは正確に１行単位の基本サイズとでなくなる
                    'ために計算が狂う。
                    'を修正する。
                    nRemain = Int(PC / RowPoint - (nCmmLineH * nTateRWkFst))
                    '98/10/05修正終了
                    If (nRemain > 0) Then
                        .Pos(0, RowValue + nTateRWkFst + 3, 0, RowValue + nTateRWkFst + 3).RowHeight = nRemain
                        LastRow = RowValue + nTateRWkFst + 3
                        RowValue = RowValue + nTateRWkFst + 4
                        IY = IY + nTateRWkFst + 4
                    Else
                        LastRow = RowValue + nTateRWkFst + 2
                        RowValue = RowValue + nTateRWkFst + 3
                        IY = IY + nTateRWkFst + 3
                        nTateRWkFst = nTateRWkFst - 1

                    End If
                Else

                    ' Title-only last tier: gap row and title row, and the title row becomes
                    ' LastRow.
                    .Pos(0, RowValue, 0, RowValue).RowHeight = (dblPCV / RowPoint)
                    .Pos(0, RowValue + 1, 0, RowValue + 1).RowHeight = (TmHWk - TCV) / RowPoint
                    LastRow = RowValue + 1
                    RowValue = RowValue + 2
                    IY = IY + 2
                End If

            Else
                '-------------------------------
                'コメントを入力するか？
                '-------------------------------

                If flagC = True Then

                    ' Comment-only last tier, mirroring the loop's layout.
                    .Pos(0, RowValue, 0, RowValue).RowHeight = dblPCV / RowPoint
                    nTateRWkFst = Int(PC / (nCmmLineH * RowPoint))
                    '最後までコメントを入れる
                    For nLine = 1 To nTateRWkFst
                        .Pos(0, RowValue + nLine, 0, RowValue + nLine).RowHeight = nCmmLineH
                    Next

                    '残った分(端数)を計算
                    '98/10/05修正開始 自動調整では、1/10行以下の数が計算されるので
                    '自動調整後の長さでは正確に１行単位の基本サイズとでなくなる
                    'ために計算が狂う。
                    'を修正する。
                    nRemain = Int(PC / RowPoint - (nCmmLineH * nTateRWkFst))
                    '98/10/05修正終了
                    If (nRemain > 0) Then
                        .Pos(0, RowValue + nTateRWkFst + 1, 0, RowValue + nTateRWkFst + 1).RowHeight = nRemain
                        LastRow = RowValue + nTateRWkFst + 1
                        RowValue = RowValue + nTateRWkFst + 2
                        IY = IY + nTateRWkFst + 2
                    Else
                        LastRow = RowValue + nTateRWkFst
                        RowValue = RowValue + nTateRWkFst + 1
                        IY = IY + nTateRWkFst + 1
                        nTateRWkFst = nTateRWkFst - 1
                    End If
                End If
            End If

            'ブロック高さを記録
            TCW = emPicW
            ' CmH returns the full comment height, and it is also passed with TCW to each comment
            ' cell below.
            CmH = PC

            'フッター有ればフッター部作成
            If flagF Then

                ' When not centred, the row above the footer takes whatever height is left on the
                ' page, but never less than the footer gap nFPVPos. T is 0 in this branch, so the
                ' footer row is the footer height itself.
                If ((nYKChoWkFst) = 0) Then
                    MarGrowA = paperH - Umargin - Dmargin - dblHWk - (dblFWk - T - nFPVPos) - _
                    tatenum * (TmHWk + emPicH + PC + dblPCV + nRowPara1) + nRowPara1
                    graWk1 = nFPVPos
                    '2009/04/28 追加
                    If nFPVPos <= MarGrowA Then graWk1 = MarGrowA '2009/04/28
                    .Pos(0, LastRow + 1, 0, LastRow + 1).RowHeight = graWk1 / RowPoint
                    .Pos(0, LastRow + 2, 0, LastRow + 2).RowHeight = (dblFWk - T - nFPVPos) / RowPoint
                Else
                    If nYKChoWkFst > 10 Then

                        .Pos(0, LastRow + 1, 0, LastRow + 1).RowHeight = Int((nYKChoWkFst + nFPVPos) / RowPoint)
                    Else
                        .Pos(0, LastRow + 1, 0, LastRow + 1).RowHeight = (nYKChoWkFst + nFPVPos) / RowPoint
                    End If
                    .Pos(0, LastRow + 2, 0, LastRow + 2).RowHeight = (dblFWk - T - nFPVPos) / RowPoint
                End If

                ' The footer spans the picture columns on row LastRow+2, and a single space is
                ' written into it so that the row is not empty.
                Call cPrintAttr.SetFooterAttrEx(CP, PageNum, IntWk0, LastRow + 2, IY1, LastRow + 2)
                .Pos(IntWk0, LastRow + 2, IntWk0, LastRow + 2).Value = Space(1)
                IY = IY + 2
            Else
                If ((nYKChoWkFst) = 0) Then
                    ' Without a footer, one closing row of height T, plus any centring padding, is
                    ' added and given a space, so the sheet's used range reaches the bottom of the
                    ' layout.
                    .Pos(0, LastRow + 1, 0, LastRow + 1).RowHeight = T / RowPoint
                    .Pos(0, LastRow + 1, 0, LastRow + 1).Value = Space(1)

                Else
                    If nYKChoWkFst > 10 Then

                        .Pos(0, LastRow + 1, 0, LastRow + 1).RowHeight = Int((nYKChoWkFst + T) / RowPoint)
                    Else
                        .Pos(0, LastRow + 1, 0, LastRow + 1).RowHeight = (nYKChoWkFst + T) / RowPoint
                    End If
                    .Pos(0, LastRow + 1, 0, LastRow + 1).Value = Space(1)

                End If

                IY = IY + 1
            End If

            ' ti is the first picture row of the top tier: 2 after the header and gap rows, 1
            ' after a padding row, otherwise 0. P is the first picture column, which is the same
            ' as IntWk0.
            If flagH Then
                If ts = 0 Then
                    ti = 2
                    P = 0
                Else
                    ti = 2
                    P = 1
                End If
            Else
                If ((nYKChoWkFst) = 0) Then
                    ti = 0
                Else
                    ti = 1
                End If
                If ts = 0 Then
                    P = 0
                Else
                    P = 1
                End If
            End If

            '枠を表示する 1998/01/19-------------------------
            'PicBox_Mamezu_Photoboxを枠線を経由して見えるようにする
            '2008/01/30
            ii = ti
            ' Walks the same grid that the row and column loops built, column by column and then
            ' tier by tier, so the step sizes here must match the rows written above.
            For i = 0 To yokonum - 1

                For ir = 0 To tatenum - 1

                    ' Frames the picture cells from row ti to ti+nTateR.
                    Call cPrintAttr.SetPicBoxLine(CP, PageNum, P, ti, P, ti + nTateR)

                    '---------------------------------
                    'タイトル部処理をいれる 98/08/14
                    'タイトル部をコメントの上に設定 2002.07.01
                    '---------------------------------
                    If flagT = True Then
                        ' Skips the picture rows (nTateR+1) and the picture-to-title gap row to
                        ' reach the title row.
                        ti = ti + nTateR + 2

                        Call cPrintAttr.SetTitleAttrEx(CP, PageNum, P, ti)

                        'コメントを独立するかのチェックを行う
                        If flagC = True Then

                            'コメント欄が入力する。
                            ti = ti + 2

                            ' Skips the title row and the TCV gap row to the first comment row,
                            ' and the comment spans nTateRWkFst+1 rows.
                            Call cPrintAttr.SetCommentAttr1Ex(CP, PageNum, P, ti, P, ti + nTateRWkFst, _
                                TCW, CmH)
                            ' Moves past the comment rows and the tier gap row to the next tier's
                            ' first picture row. The title-only step of 2 and the no-title steps
                            ' likewise land on the next tier.
                            ti = ti + nTateRWkFst + 2
                        Else
                            'コメント欄がなし。
                            'タイトルのみ作成した場合
                            ti = ti + 2
                        End If
                    Else

                        '-------------------------------
                        'コメントを入力するか？
                        '-------------------------------

                        If flagC = True Then

                            'コメント欄が入力する。
                            ti = ti + nTateR + 2

                            Call cPrintAttr.SetCommentAttr1Ex(CP, PageNum, P, ti, P, ti + nTateRWkFst, _
                                TCW, CmH)

                            ti = ti + nTateRWkFst + 2
                        Else
                            'コメント欄がなし。
                            ti = ti + nTateR + 2
                        End If
                    End If
                Next ir
                ' Picture columns alternate with gap columns, so the next picture column is two to
                ' the right, and each column starts again at the top tier's row.
                P = P + 2
                ti = ii
            Next i
            '**** ＥＸＣＥＬ　帳票用の定数を設定
            Call SetExcelVar(Index, nNo, nTateR, IX, IY, nYKChoWkFst, ts, nTateRWkFst)

        End With

    End Sub

End Module
