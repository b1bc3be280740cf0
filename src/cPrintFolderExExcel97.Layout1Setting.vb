' Builds the Excel sheet for one page in the XlsReport control of the print-preview form. It sizes
' the pictures, the comment and title columns and the gaps from the page attributes and the paper
' size. It then writes column widths and row heights, and sets the cells that carry margin,
' header, footer, title, picture-box and comment attributes. Every margin branch sets exactly one
' of cPrintFolderEx.mTate and mYoko to 1, so the sheet always holds two sub-pages: side by side
' when mFlagTY is 0, stacked otherwise. A column pass records ColS/ColE, a row pass records
' RowH/rowF and the final LC, and a cell pass re-walks the same strides, so the three must stay in
' step. Results leave through the ByRef sizes, the cPrintPreviewEx preview fields and SetExcelVar.
Partial Module cPrintFolderExExcel97


    ''' <summary>
    ''' Fills the ByRef outputs. TCW becomes the comment width actually used and TmH the title
    ''' height without the separation mTSH. HFW becomes the full content width. CmH becomes emPicH -
    ''' mTH whenever a comment block is laid out without a title, or with both title and comment.
    ''' Index and SheetNo are only handed on to SetExcelVar at the end.
    ''' </summary>
    Private Sub Layout1SettingFor袋とじExcel97(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal SheetNo As Integer, ByVal PageNum As Integer, ByRef TCW As Single, ByRef CmH As Single, ByRef TmH As Single, ByRef HFW As Single)
        Dim mFPV, mHPV, q, FixY As Integer

        Dim mTMW(1) As Integer '写真の列位置'
        Dim mFMW(1) As Integer 'コメントの列位置'
        Dim mFootH, mHeadH, mMamezuH, mAY As Single
        Dim j, SHdr, ReH, ReH0, i, k, t As Integer
        Dim mCommentH, mCommentMaxW, mCommentMinW As Single
        Dim mDmargin, mLmargin As Integer
        Dim mPgW, FM, FH, PCH, PAW, mPCH, PaperPPH, PaperPPV As Single
        Dim mRmargin, tmk, mTate0 As Integer
        Dim mTSH As Single = cPageAttribute.GetTCV(PageNum) '間隔のセパレート幅'
        Dim mTH, mPgH As Single
        Dim mUmargin, mFlagTY, FixY1 As Integer
        Dim mflagComment, mFlagFooter, mFlagHeader As Boolean
        Dim tmpPageNum As Integer
        Dim mFlagTitle As Boolean
        Dim PCW, AX, AY As Single
        Dim LC As Integer = 0
        Dim mTateCnt, mYokoCnt, tCM, FixY2, mNoFoot As Integer
        Dim mMamezuW, mPL As Single
        Dim AddH As Single = 0
        Dim FrameH As Single = 0

        ' Height of the thin rows that open and close each sub-page. The Excel page margins are
        ' set this much smaller, so each row gives back what the margin lost. In a page-roll
        ' ExcelSave in portrait it is also the whole bottom margin.
        Dim mCM_TCW As Integer = 5

        '--------------------天枠、地枠の設定-----------------------'
        ''header,title,comment,footer の存在の有無'
        mFlagHeader = cPageAttribute.GetFlagHeader(PageNum)
        mFlagTitle = cPageAttribute.GetFlagTitle(PageNum)
        mflagComment = cPageAttribute.GetFlagComment(PageNum)
        mFlagFooter = cPageAttribute.GetFlagFooter(PageNum)
        mTateCnt = cPageAttribute.GetTateNum(PageNum)
        mYokoCnt = cPageAttribute.GetYokoNum(PageNum)
        mHPV = cPageAttribute.GetHPV(PageNum)
        mFPV = cPageAttribute.GetFPV(PageNum)

        mFlagTY = cPageAttribute.GetFlagTY(PageNum)
        ''''''''印刷用紙サイズを取得する'
        cPrintFolderEx.GetAlbumFolderPaperSizeEx(cPublicVar.m_FlagPaperSize, mFlagTY, cPrintPreviewEx.paperW, cPrintPreviewEx.paperH, True)
        'ExcelSaveのばあい
        cPrintAttr.SetExcelSavePaperH(cPrintPreviewEx.paperH, CP)

        ' The column pass writes picture and comment widths at q plus these per-sub-page offsets,
        ' while q itself advances by a fixed stride. The offsets therefore move widths inside a
        ' column group without changing how many columns the group spans. The cell pass uses the
        ' same offsets.
        mSetPicTCPos.SetColPicColTCFor袋とじ(PageNum, mTMW, mFMW)

        If mFlagHeader Then
            mHeadH = cPageAttribute.GetHeadH(PageNum) + mHPV
        Else
            mHeadH = 0
        End If
        ' With no footer, mNoFoot reserves 1 unit of height. It becomes the closing row under the
        ' last picture and is subtracted wherever vertical space is shared out.
        If mFlagFooter Then
            mFootH = cPageAttribute.GetFootH(PageNum) + mFPV
            mNoFoot = 0
        Else
            mFootH = 0
            mNoFoot = 1
        End If

        ''''PaperPPH,PaperPPV計算'
        PaperPPH = cPageAttribute.GetPPH(PageNum)
        PaperPPV = cPageAttribute.GetPPV(PageNum)
        '---------------------------------------------------------------------------------------
        ''''マージンをここで、定める'

        tmpPageNum = cPublicVar.tmPageInfo(PageNum).tmFlagSelectedPaper
        mLmargin = cPublicVar.Lmargin(tmpPageNum)
        mRmargin = cPublicVar.Rmargin(tmpPageNum)
        mUmargin = cPublicVar.Umargin(tmpPageNum)
        mDmargin = cPublicVar.Dmargin(tmpPageNum)

        ' With this floor, mDmargin - mCM_TCW, used for the rows between stacked sub-pages, is at
        ' least 2.
        If mUmargin < 7 Then mUmargin = 7
        If mDmargin < 7 Then mDmargin = 7

        ' Unless this is an ExcelSave with page roll, the margins are mirrored (tmR from mLmargin
        ' in landscape, tmD from mUmargin in portrait), so both sub-pages match. A page-roll save
        ' keeps only the smaller side margin, or the smaller top/bottom margin, on the page. It
        ' fills the difference with a spacer column or row further down.
        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) = False Or cPublicVar.m_FlagPageRollExcelSave = False Then
            If mFlagTY = 0 Then
                cPrintPreviewEx.tmL = mLmargin
                cPrintPreviewEx.tmR = mLmargin
                cPrintPreviewEx.tmU = mUmargin
                cPrintPreviewEx.tmD = mDmargin

                ' mYoko = 1 makes the column pass lay out two sub-pages side by side; the mTate =
                ' 1 branches stack two vertically instead.
                cPrintFolderEx.mTate = 0
                cPrintFolderEx.mYoko = 1

            Else
                cPrintPreviewEx.tmL = mLmargin
                cPrintPreviewEx.tmR = mRmargin
                cPrintPreviewEx.tmU = mUmargin
                cPrintPreviewEx.tmD = mUmargin

                cPrintFolderEx.mTate = 1
                cPrintFolderEx.mYoko = 0

            End If

        Else
            If mFlagTY = 0 Then
                If mLmargin >= mRmargin Then
                    cPrintPreviewEx.tmL = mRmargin
                Else
                    cPrintPreviewEx.tmL = mLmargin
                End If
                cPrintPreviewEx.tmR = 0
                cPrintPreviewEx.tmU = mUmargin
                cPrintPreviewEx.tmD = mDmargin

                cPrintFolderEx.mTate = 0
                cPrintFolderEx.mYoko = 1
            Else
                If mUmargin >= mDmargin Then
                    cPrintPreviewEx.tmU = mDmargin
                Else
                    cPrintPreviewEx.tmU = mUmargin
                End If
                cPrintPreviewEx.tmD = mCM_TCW
                cPrintPreviewEx.tmL = mLmargin
                cPrintPreviewEx.tmR = mRmargin

                cPrintFolderEx.mTate = 1
                cPrintFolderEx.mYoko = 0
            End If
        End If
        '---------------------------------------------------------------------------------------

        If mFlagTitle Then
            ' mTH carries the title plus its separation from the comment, while TmH reports the
            ' title alone.
            mTH = cPageAttribute.GetTitleH(PageNum) + mTSH
            TmH = (mTH - mTSH)
        Else
            mTH = 0
            TmH = 0
        End If
        ''コメント部分の幅と高さを求める'
        mCommentMaxW = cPageAttribute.GetCommentMaxW(PageNum)
        If mflagComment Then
            mCommentH = cPageAttribute.GetCommentH(PageNum)
        Else
            mCommentH = 0
        End If
        ' With neither title nor comment there is no comment column, so both the
        ' picture-to-comment gap and the minimum comment width drop to 0.
        If mFlagTitle = False And mflagComment = False Then
            mPCH = 0
            mCommentMinW = 0
        Else
            mPCH = cPageAttribute.GetPCH(PageNum)
            mCommentMinW = cPageAttribute.GetCommentMinW(PageNum)
        End If
        '-----------------------------------------------------------------
        mMamezuH = (cPrintPreviewEx.paperH - ((mTateCnt - 1) * PaperPPV) - mUmargin - mDmargin - mHeadH - mFootH - mNoFoot) / mTateCnt
        mMamezuW = mMamezuH * cPageAttribute.GetnRatio(PageNum)

        TCW = mCommentMinW

        ' Picture width if width is the limit, with every column also holding the minimum comment
        ' width and the gap mPCH. mAY is the height that width implies.
        mPL = (cPrintPreviewEx.paperW - mLmargin - mRmargin - (mYokoCnt * (TCW + mPCH)) - ((mYokoCnt - 1) * PaperPPH)) / mYokoCnt
        mAY = mPL / cPageAttribute.GetnRatio(PageNum)

        '---------------------------------【結局縦、横双方若い方のlayout-sizeを採用】-------------------------------------------------'
        If mMamezuW <= mPL Then
            cPrintPreviewEx.emPicW = mMamezuW
            cPrintPreviewEx.emPicH = mMamezuH
        Else
            cPrintPreviewEx.emPicW = mPL
            cPrintPreviewEx.emPicH = mAY
        End If

        If mCommentMinW = 0 Then
            TCW = 0
        Else
            ' With the picture size fixed, the comment width is recomputed to take all leftover
            ' width per column. It is wider than mCommentMinW when height was the limit, and back
            ' near it when width was.
            TCW = (cPrintPreviewEx.paperW - mLmargin - mRmargin - (mYokoCnt * (cPrintPreviewEx.emPicW + mPCH)) - ((mYokoCnt - 1) * PaperPPH)) / mYokoCnt
        End If

        ' Leftover height is shared among the tMateCnt - 1 gaps between rows, and AddH does the
        ' same for the gaps between columns. With a single row or column they stay 0.
        If mTateCnt > 1 Then FrameH = (cPrintPreviewEx.paperH - mTateCnt * cPrintPreviewEx.emPicH - mHeadH - mFootH - mNoFoot - mUmargin - mDmargin) / (mTateCnt - 1)

        If mYokoCnt > 1 Then AddH = (cPrintPreviewEx.paperW - mLmargin - mRmargin - (mYokoCnt * (cPrintPreviewEx.emPicW + mPCH + TCW))) / (mYokoCnt - 1)

        '-----------------mPCH-------------------'
        If mYokoCnt = 1 Then
            If mFlagTitle = False And mflagComment = False Then
                mPgW = (cPrintPreviewEx.paperW - mLmargin - mRmargin - cPrintPreviewEx.emPicW) / 2
            Else
                If TCW > mCommentMaxW Then
                    mPgW = (cPrintPreviewEx.paperW - mLmargin - mRmargin - cPrintPreviewEx.emPicW - mCommentMaxW - mPCH) / 2
                    TCW = mCommentMaxW
                Else
                    mPgW = 0
                End If
            End If

        Else
            mPgW = 0

        End If
        '----------------------mCmH----------------'
        If mTateCnt = 1 Then
            mPgH = (cPrintPreviewEx.paperH - mUmargin - mDmargin - mHeadH - mFootH - mNoFoot - cPrintPreviewEx.emPicH) / 2
        Else
            mPgH = 0

        End If

        '================================================================
        If mTateCnt = 1 Then
            AY = 0
        Else
            ' For two rows with a gap wider than twice PPV, only half the spare height goes
            ' between the rows, and the rest is split above and below. Example: spare 40 gives AY
            ' 20 and mPgH (40 - 20) / 2 = 10.
            If mTateCnt = 2 And FrameH > PaperPPV * 2 Then

                AY = FrameH / 2
                '縦の高さの計算方法'
                mPgH = (cPrintPreviewEx.paperH - mTateCnt * cPrintPreviewEx.emPicH - ((mTateCnt - 1) * AY) - mUmargin - mDmargin - mHeadH - mFootH - mNoFoot) / 2

            Else
                AY = FrameH
            End If
            If AY < 0 Then
                AY = 0
            End If
        End If
        If mYokoCnt = 1 Then
            AX = 0

        Else
            ' Same halving across two columns, but only when there is no comment column. The
            ' padding is taken from GetAlbumFolderPaperWidth rather than paperW.
            If mYokoCnt = 2 And mCommentMinW = 0 And AddH > PaperPPH * 2 Then

                AX = AddH / 2

                ''写真配置位置　mPgW　の計算方法'
                mPgW = ((cPrintAttr.GetAlbumFolderPaperWidth(cPublicVar.m_FlagPaperSize, mFlagTY) - mLmargin - mRmargin - (mYokoCnt * (cPrintPreviewEx.emPicW + mPCH + TCW))) - ((mYokoCnt - 1) * AX)) / 2

            Else
                AX = AddH
            End If
            If AX < 0 Then
                AX = 0

            End If

        End If
        '''''''''コメント部分のリサイズの取得'''
        If (mPCH < 3) Then
            If mPCH = 0 Then
                PCH = 0

            ElseIf mPCH <= 1 Then
                PCH = 0.1
            Else
                PCH = 0.2
            End If
            PCW = 0
        Else
            PCH = mPCH / cPrintPreviewEx.ColPoint
            PCW = mPCH
        End If

        ' The column gap follows the same rule, and AX is zeroed afterwards so the tiny gap also
        ' drops out of HFW.
        If (AX < 3) Then
            If AX <= 1 Then
                PAW = 0.1
            Else
                PAW = 0.2
            End If
            AX = 0
        Else
            PAW = AX / cPrintPreviewEx.ColPoint
        End If

        ' Example: two columns with picture 120, TCW 30, PCW 5 and AX 10 give (120 + 30 + 5) * 2 +
        ' 10 = 320.
        HFW = ((cPrintPreviewEx.emPicW + TCW + PCW) * mYokoCnt) + (AX * (mYokoCnt - 1))

        cPrintPreviewEx.PreviewPicWidth = cPrintPreviewEx.emPicW
        cPrintPreviewEx.PreviewPicHeight = cPrintPreviewEx.emPicH
        cPrintPreviewEx.PreviewPicWidthPoint = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)

        cPrintPreviewEx.PreviewMamezuWidth = TCW
        cPrintPreviewEx.PreviewMamezuWidthPoint = cPrintAttr.retColWidth(TCW / cPrintPreviewEx.ColPoint, CP)

        Dim WH As Single
        Dim Item As AxReport.AxXlsReport
        Item = cPrinterSetting.PrintPreviewForm.XlsReport1

        SetVBReportExcel97FolderPaperSize(cPublicVar.m_FlagPaperSize, mFlagTY)
        Item.Option.CanvasScale = Report.ENUM_SCALEMODE.smTwips

        ' Top and bottom margins are reduced by mCM_TCW because rows of that height are drawn
        ' inside the printable area. In page-roll portrait, where tmD is mCM_TCW, the page's
        ' bottom margin is therefore 0.
        Item.Page.Attr.Margin(cPrintPreviewEx.tmL, cPrintPreviewEx.tmR, cPrintPreviewEx.tmU - mCM_TCW, cPrintPreviewEx.tmD - mCM_TCW)

        tmk = 0

        ' In a page-roll landscape save, column 0 becomes a spacer as wide as the difference
        ' between the side margins. The layout then starts at column 1, and tmk records this for
        ' the cell pass.
        If mFlagTY = 0 Then
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And cPublicVar.m_FlagPageRollExcelSave Then
                Item.Pos(tmk, 0, tmk, 0).ColWidth = Math.Abs(mLmargin - mRmargin) / cPrintPreviewEx.ColPoint
                tmk = 1
            End If
        End If

        ' q is the next column to write; tCM advances with it and ends as the column count handed
        ' to SetExcelVar.
        q = tmk
        tCM = tmk
        For k = 0 To cPrintFolderEx.mYoko
            ' A leading padding column, if any, comes before ColS(k), so ColS(k) always points at
            ' the first picture group.
            If mPgW <> 0 Then
                Item.Pos(q, 0, q, 0).ColWidth = cPrintAttr.retColWidth(mPgW / cPrintPreviewEx.ColPoint, CP)
                q = q + 1
                tCM = tCM + 1
            End If
            cPrintFolderEx.ColS(k) = q

            ' Every picture column but the last gets a group: picture, gap and comment columns
            ' when a title or comment exists, plus an inter-column gap of PAW. That is 4 columns,
            ' or 2 without title and comment, and the cell pass steps by the same 4 or 2.
            For j = 0 To mYokoCnt - 2

                ''''''''''''枠の幅を求める'
                Item.Pos(q + mTMW(k), 0, q + mTMW(k), 0).ColWidth = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
                q = q + 1
                tCM = tCM + 1
                If mFlagTitle Or mflagComment Then
                    Item.Pos(q, 0, q, 0).ColWidth = cPrintAttr.retColWidth(PCH, CP)
                    Item.Pos(q + mFMW(k) + 1, 0, q + mFMW(k) + 1, 0).ColWidth = cPrintAttr.retColWidth(TCW / cPrintPreviewEx.ColPoint, CP)
                    q = q + 2
                    tCM = tCM + 2
                End If
                Item.Pos(q, 0, q, 0).ColWidth = cPrintAttr.retColWidth(PAW, CP)
                q = q + 1
                tCM = tCM + 1
            Next
            ''''''写真枠の幅'
            Item.Pos(q + mTMW(k), 0, q + mTMW(k), 0).ColWidth = cPrintAttr.retColWidth(cPrintPreviewEx.emPicW / cPrintPreviewEx.ColPoint, CP)
            q = q + 1
            tCM = tCM + 1
            ''''''TCW コメントラインの幅'
            If mFlagTitle Or mflagComment Then

                Item.Pos(q, 0, q, 0).ColWidth = cPrintAttr.retColWidth(PCH, CP)
                Item.Pos(q + mFMW(k) + 1, 0, q + mFMW(k) + 1, 0).ColWidth = cPrintAttr.retColWidth(TCW / cPrintPreviewEx.ColPoint, CP)

                q = q + 2
                tCM = tCM + 2
                cPrintFolderEx.ColE(k) = q - 1

                If mPgW <> 0 Then
                    Item.Pos(q, 0, q, 0).ColWidth = cPrintAttr.retColWidth(mPgW / cPrintPreviewEx.ColPoint, CP)
                    q = q + 1
                    tCM = tCM + 1
                End If
            Else
                cPrintFolderEx.ColE(k) = q - 1
                If mPgW <> 0 Then
                    Item.Pos(q, 0, q, 0).ColWidth = cPrintAttr.retColWidth(mPgW / cPrintPreviewEx.ColPoint, CP)
                    q = q + 1
                    tCM = tCM + 1
                End If
            End If

            ' Outside page-roll saves, two columns of mRmargin width separate the first
            ' side-by-side sub-page from the second. In page-roll saves the second starts right
            ' after the first.
            If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) = False Or cPublicVar.m_FlagPageRollExcelSave = False Then
                If k = 0 And cPrintFolderEx.mYoko = 1 Then
                    Item.Pos(q, 0, q, 0).ColWidth = cPrintAttr.retColWidth(mRmargin / cPrintPreviewEx.ColPoint, CP)

                    Item.Pos(q + 1, 0, q + 1, 0).ColWidth = cPrintAttr.retColWidth(mRmargin / cPrintPreviewEx.ColPoint, CP)
                    q = q + 2
                    tCM = tCM + 2
                End If
            End If

        Next

        ' With stacked sub-pages both share one column range; copying it to index 1 lets code
        ' reading either index see the same columns.
        If cPrintFolderEx.mYoko = 0 Then
            cPrintFolderEx.ColS(1) = cPrintFolderEx.ColS(0)
            cPrintFolderEx.ColE(1) = cPrintFolderEx.ColE(0)
        End If


        FixY = 0
        mTate0 = 0

        ' A page-roll portrait save opens with a spacer row for the difference between top and
        ' bottom margins, marked across all tCM columns. mTate0 counts the rows before the first
        ' sub-page's content.
        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And cPublicVar.m_FlagPageRollExcelSave = True Then
            If mFlagTY = 1 Then
                Item.Pos(0, FixY, 0, FixY).RowHeight = Math.Abs(mUmargin - mDmargin) / 0.325
                SetUpperMarginAttrExcel97(0, FixY, tCM - 1, FixY, 0)
                FixY = FixY + 1
                mTate0 = mTate0 + 1
            End If
        End If

        ''''上の余白'
        Item.Pos(0, FixY, 0, FixY).RowHeight = mCM_TCW / 0.325


        For k = 0 To cPrintFolderEx.mYoko
            If mPgW <> 0 Then
                ' When padding columns exist, the margin row is widened by one column on each side
                ' to cover them.
                SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(k) - 1, FixY, cPrintFolderEx.ColE(k) + 1, FixY, k)
            Else
                SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(k), FixY, cPrintFolderEx.ColE(k), FixY, k)
            End If
        Next

        FixY = FixY + 1
        mTate0 = mTate0 + 1

        ' FixY jumps back to SHdr around the footer, so FixY2 keeps the running row count passed
        ' to SetExcelVar.
        FixY = mTate0
        FixY2 = mTate0
        For t = 0 To cPrintFolderEx.mTate

            ' The header uses two rows: the header itself, then a spacing row of mHPV, plus the
            ' centring padding mPgH when present. Padding over 10 is truncated with Int. RowH(t)
            ' records the header row.
            If mFlagHeader Then
                If mPgH = 0 Then

                    Item.Pos(0, FixY, 0, FixY).RowHeight = (mHeadH - mHPV) / 0.325

                    Item.Pos(0, FixY + 1, 0, FixY + 1).RowHeight = mHPV / 0.325

                    SHdr = FixY
                Else

                    Item.Pos(0, FixY, 0, FixY).RowHeight = (mHeadH - mHPV) / 0.325

                    If mPgH > 10 Then
                        Item.Pos(0, FixY + 1, 0, FixY + 1).RowHeight = Int((mPgH + mHPV) / 0.325)
                    Else
                        Item.Pos(0, FixY + 1, 0, FixY + 1).RowHeight = (mPgH + mHPV) / 0.325
                    End If
                    SHdr = FixY

                End If
                cPrintFolderEx.RowH(t) = FixY
                For k = 0 To cPrintFolderEx.mYoko
                    cPrintAttr.SetHeaderAttrExExcel97(CP, PageNum, cPrintFolderEx.ColS(k), SHdr, cPrintFolderEx.ColE(k), SHdr)
                Next
                FixY = FixY + 2
                FixY2 = FixY2 + 2
            Else
                If mPgH <> 0 Then
                    If mPgH > 10 Then
                        Item.Pos(0, FixY, 0, FixY).RowHeight = Int(mPgH / 0.325)
                    Else
                        Item.Pos(0, FixY, 0, FixY).RowHeight = mPgH / 0.325
                    End If

                    FixY = FixY + 1
                    FixY2 = FixY2 + 1
                Else
                    FixY = FixY
                    FixY2 = FixY2
                End If

            End If

            ' WH is already a row height, so it is multiplied by 0.325 whenever it is compared
            ' with emPicH.
            If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType() = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then

                WH = 15    ''原則行の高さ１５ｐｔ

            Else
                WH = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(PageNum, cPrinterSetting.vbReportOutPut.MM_ExcelSave)

            End If
            ' Each picture row but the last becomes a title row, a separation row, LC comment
            ' lines, a remainder row and a gap row of AY. Example: emPicH 100, mTH 20, WH 15 gives
            ' LC = Int(80 / 4.875) = 16 and ReH0 = Int(246.15 - 240) = 6, so 20 rows.
            For j = 0 To mTateCnt - 2
                If mFlagTitle Then
                    If mflagComment Then
                        Item.Pos(0, FixY, 0, FixY).RowHeight = (mTH - mTSH) / 0.325
                        Item.Pos(0, FixY + 1, 0, FixY + 1).RowHeight = mTSH / 0.325
                        LC = Int((cPrintPreviewEx.emPicH - mTH) / (WH * 0.325))
                        If LC < 0 Then
                            LC = 0
                        End If
                        For i = 1 To LC
                            Item.Pos(0, FixY + i + 1, 0, FixY + i + 1).RowHeight = WH
                        Next i
                        ReH0 = Int(((cPrintPreviewEx.emPicH - mTH) / 0.325) - (WH * LC))
                        If ReH0 > 0 Then

                            Item.Pos(0, FixY + LC + 2, 0, FixY + LC + 2).RowHeight = ReH0

                            Item.Pos(0, FixY + LC + 3, 0, FixY + LC + 3).RowHeight = AY / 0.325

                            FixY = FixY + LC + 4
                            FixY2 = FixY2 + LC + 4
                        Else
                            Item.Pos(0, FixY + LC + 2, 0, FixY + LC + 2).RowHeight = AY / 0.325

                            FixY = FixY + LC + 3
                            FixY2 = FixY2 + LC + 3
                            ' Without a remainder row the block is one row shorter, so LC drops by
                            ' one. This keeps the cell pass's stride (LC + 4 here, LC + 3
                            ' title-only, LC + 2 without title) equal to the rows written.
                            LC = LC - 1
                        End If
                        CmH = cPrintPreviewEx.emPicH - mTH
                    Else

                        ' With a title but no comment there is no separation row; its height joins
                        ' the comment lines instead.
                        Item.Pos(0, FixY, 0, FixY).RowHeight = (mTH - mTSH) / 0.325
                        LC = Int((cPrintPreviewEx.emPicH - mTH + mTSH) / (WH * 0.325))
                        If LC < 0 Then LC = 0
                        For i = 1 To LC
                            Item.Pos(0, FixY + i, 0, FixY + i).RowHeight = WH
                        Next i
                        ReH = Int(((cPrintPreviewEx.emPicH - mTH + mTSH) / 0.325) - (WH * LC))
                        If ReH > 0 Then
                            Item.Pos(0, FixY + LC + 1, 0, FixY + LC + 1).RowHeight = ReH

                            Item.Pos(0, FixY + LC + 2, 0, FixY + LC + 2).RowHeight = AY / 0.325

                            FixY = FixY + LC + 3
                            FixY2 = FixY2 + LC + 3
                        Else
                            Item.Pos(0, FixY + LC + 1, 0, FixY + LC + 1).RowHeight = AY / 0.325

                            FixY = FixY + LC + 2
                            FixY2 = FixY2 + LC + 2
                            LC = LC - 1
                        End If
                    End If
                Else
                    ' Without a title the block is just LC lines, a remainder row and the gap row.
                    LC = Int(cPrintPreviewEx.emPicH / (WH * 0.325))

                    For i = 1 To LC
                        Item.Pos(0, FixY + i - 1, 0, FixY + i - 1).RowHeight = WH
                    Next i

                    ReH = Int(cPrintPreviewEx.emPicH / 0.325 - WH * LC)

                    If ReH > 0 Then

                        Item.Pos(0, FixY + LC, 0, FixY + LC).RowHeight = ReH

                        Item.Pos(0, FixY + LC + 1, 0, FixY + LC + 1).RowHeight = AY / 0.325

                        FixY = FixY + LC + 2
                        FixY2 = FixY2 + LC + 2
                    Else
                        Item.Pos(0, FixY + LC, 0, FixY + LC).RowHeight = AY / 0.325
                        FixY = FixY + LC + 1
                        FixY2 = FixY2 + LC + 1
                        LC = LC - 1
                    End If
                    CmH = cPrintPreviewEx.emPicH
                End If
            Next
            ' The last picture row has no gap row after it. SHdr is left on its final row so the
            ' footer or closing rows follow directly.
            If mFlagTitle Then

                If mflagComment Then
                    Item.Pos(0, FixY, 0, FixY).RowHeight = (mTH - mTSH) / 0.325
                    Item.Pos(0, FixY + 1, 0, FixY + 1).RowHeight = mTSH / 0.325
                    LC = Int((cPrintPreviewEx.emPicH - mTH) / (WH * 0.325))
                    For i = 1 To LC
                        Item.Pos(0, FixY + i + 1, 0, FixY + i + 1).RowHeight = WH
                    Next i
                    ReH0 = Int(((cPrintPreviewEx.emPicH - mTH) / 0.325) - (WH * LC))

                    If ReH0 > 0 Then

                        Item.Pos(0, FixY + LC + 2, 0, FixY + LC + 2).RowHeight = ReH0
                        Item.Pos(0, FixY + 2, 0, FixY + 2).Value = Space(1)
                        SHdr = FixY + LC + 2
                        FixY = FixY + LC + 3
                        FixY2 = FixY2 + LC + 3

                    Else
                        Item.Pos(0, FixY + 2, 0, FixY + 2).Value = Space(1)
                        SHdr = FixY + LC + 1
                        FixY = FixY + LC + 2
                        FixY2 = FixY2 + LC + 2
                        LC = LC - 1
                    End If
                    CmH = cPrintPreviewEx.emPicH - mTH
                Else
                    Item.Pos(0, FixY, 0, FixY).RowHeight = (mTH - mTSH) / 0.325
                    LC = Int((cPrintPreviewEx.emPicH - mTH + mTSH) / (WH * 0.325))
                    For i = 1 To LC
                        Item.Pos(0, FixY + i, 0, FixY + i).RowHeight = WH
                    Next i
                    ReH = Int(((cPrintPreviewEx.emPicH - mTH + mTSH) / 0.325) - (WH * LC))
                    If ReH > 0 Then

                        Item.Pos(0, FixY + LC + 1, 0, FixY + LC + 1).RowHeight = ReH
                        Item.Pos(0, FixY + 2, 0, FixY + 2).Value = Space(1)
                        SHdr = FixY + LC + 1
                        FixY = FixY + LC + 2
                        FixY2 = FixY2 + LC + 2
                    Else
                        Item.Pos(0, FixY + 2, 0, FixY + 2).Value = Space(1)
                        SHdr = FixY + LC
                        FixY = FixY + LC + 1
                        FixY2 = FixY2 + LC + 1
                        LC = LC - 1
                    End If
                End If
            Else

                LC = Int(cPrintPreviewEx.emPicH / (WH * 0.325))
                For i = 1 To LC
                    Item.Pos(0, FixY + i - 1, 0, FixY + i - 1).RowHeight = WH
                Next i
                ReH0 = Int(((cPrintPreviewEx.emPicH - mTH) / 0.325) - (WH * LC))
                If ReH0 > 0 Then

                    Item.Pos(0, FixY + LC, 0, FixY + LC).RowHeight = ReH0
                    Item.Pos(0, FixY + 2, 0, FixY + 2).Value = Space(1)
                    SHdr = FixY + LC
                    FixY = FixY + LC + 1
                    FixY2 = FixY2 + LC + 1

                Else
                    Item.Pos(0, FixY + 2, 0, FixY + 2).Value = Space(1)
                    SHdr = FixY + LC - 1
                    FixY = FixY + LC
                    FixY2 = FixY2 + LC
                    LC = LC - 1
                End If
                CmH = cPrintPreviewEx.emPicH - mTH
            End If
            ' Without vertical centring, the row above the footer takes whatever height is left,
            ' at least mFPV, which pushes the footer to the bottom. rowF(t) records the footer
            ' row.
            If mFlagFooter Then
                If mPgH = 0 Then
                    FM = cPrintPreviewEx.paperH - mUmargin - mDmargin - mHeadH - (mFootH - mNoFoot - mFPV) - (mTateCnt * (cPrintPreviewEx.emPicH + AY)) + AY
                    FH = mFPV
                    If mFPV <= FM Then
                        FH = FM
                    End If
                    Item.Pos(0, SHdr + 1, 0, SHdr + 1).RowHeight = FH / 0.325
                    Item.Pos(0, SHdr + 2, 0, SHdr + 2).RowHeight = (mFootH - mNoFoot - mFPV) / 0.325
                    FixY = SHdr + 2
                Else
                    If mPgH > 10 Then
                        Item.Pos(0, SHdr + 1, 0, SHdr + 1).RowHeight = Int((mPgH + mFPV) / 0.325)
                    Else
                        Item.Pos(0, SHdr + 1, 0, SHdr + 1).RowHeight = (mPgH + mFPV) / 0.325
                    End If
                    Item.Pos(0, SHdr + 2, 0, SHdr + 2).RowHeight = (mFootH - mNoFoot - mFPV) / 0.325
                    FixY = SHdr + 2
                End If
                cPrintFolderEx.rowF(t) = FixY
                For k = 0 To cPrintFolderEx.mYoko
                    cPrintAttr.SetFooterAttrExExcel97(CP, PageNum, cPrintFolderEx.ColS(k), SHdr + 2, cPrintFolderEx.ColE(k), SHdr + 2)
                    Item.Pos(cPrintFolderEx.ColS(k), SHdr + 2, cPrintFolderEx.ColS(k), SHdr + 2).Value = Space(1)

                Next
                FixY2 = FixY2 + 2
            Else
                ' With no footer a single closing row is written: mNoFoot (1) high, plus mPgH when
                ' centring.
                If mPgH <> 0 Then
                    If mPgH > 10 Then
                        Item.Pos(0, SHdr + 1, 0, SHdr + 1).RowHeight = Int((mPgH + mNoFoot) / 0.325)
                    Else
                        Item.Pos(0, SHdr + 1, 0, SHdr + 1).RowHeight = (mPgH + mNoFoot) / 0.325
                    End If
                    FixY = SHdr + 1
                    Item.Pos(0, SHdr + 1, 0, SHdr + 1).Value = Space(1)
                    FixY2 = FixY2 + 1
                Else
                    Item.Pos(0, SHdr + 1, 0, SHdr + 1).RowHeight = mNoFoot / 0.325
                    Item.Pos(0, SHdr + 1, 0, SHdr + 1).Value = Space(1)
                    FixY = SHdr + 1
                    FixY2 = FixY2 + 1
                End If
                cPrintFolderEx.rowF(t) = FixY
            End If

            ' Between stacked sub-pages come a lower-margin row for the first, two rows of
            ' mDmargin - mCM_TCW (skipped in page-roll saves) and an upper-margin row for the
            ' second. That is 5 or 3 rows after rowF(0), which the cell pass skips.
            If t = 0 And cPrintFolderEx.mTate = 1 Then

                FixY = FixY + 1
                Item.Pos(0, FixY, 0, FixY).RowHeight = mCM_TCW / 0.325

                For k = 0 To cPrintFolderEx.mYoko
                    If mPgW <> 0 Then
                        SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(k) - 1, FixY, cPrintFolderEx.ColE(k) + 1, FixY, k)
                    Else
                        SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(k), FixY, cPrintFolderEx.ColE(k), FixY, k)
                    End If
                Next

                FixY = FixY + 1
                FixY2 = FixY2 + 1

                If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) = False Or cPublicVar.m_FlagPageRollExcelSave = False Then
                    Item.Pos(0, FixY, 0, FixY).RowHeight = (mDmargin - mCM_TCW) / 0.325
                    If mPgW <> 0 Then
                        SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(t) - 1, FixY, cPrintFolderEx.ColE(t) + 1, FixY, t)
                    Else
                        SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(t), FixY, cPrintFolderEx.ColE(t), FixY, t)
                    End If

                    Item.Pos(0, FixY + 1, 0, FixY + 1).RowHeight = (mDmargin - mCM_TCW) / 0.325
                    If mPgW <> 0 Then
                        SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(t) - 1, FixY + 1, cPrintFolderEx.ColE(t) + 1, FixY + 1, t)
                    Else
                        SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(t), FixY + 1, cPrintFolderEx.ColE(t), FixY + 1, t)
                    End If


                    FixY = FixY + 2
                    FixY2 = FixY2 + 2
                End If

                Item.Pos(0, FixY, 0, FixY).RowHeight = mCM_TCW / 0.325

                For k = 0 To cPrintFolderEx.mYoko
                    If mPgW <> 0 Then
                        SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(k) - 1, FixY, cPrintFolderEx.ColE(k) + 1, FixY, k)
                    Else
                        SetUpperMarginAttrExcel97(cPrintFolderEx.ColS(k), FixY, cPrintFolderEx.ColE(k), FixY, k)
                    End If
                Next

                FixY = FixY + 1
                FixY2 = FixY2 + 1
            End If
        Next
        ' Closing lower-margin row of the last sub-page.
        FixY = FixY + 1
        Item.Pos(0, FixY, 0, FixY).RowHeight = mCM_TCW / 0.325

        For k = 0 To cPrintFolderEx.mYoko
            If mPgW <> 0 Then
                SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(k) - 1, FixY, cPrintFolderEx.ColE(k) + 1, FixY, k)
            Else
                SetLowerMarginAttrExcel97(cPrintFolderEx.ColS(k), FixY, cPrintFolderEx.ColE(k), FixY, k)
            End If

        Next
        FixY2 = FixY2 + 1

        FixY = mTate0
        q = tmk

        For k = 0 To cPrintFolderEx.mYoko
            For t = 0 To cPrintFolderEx.mTate
                ' After skipping the header rows, q sits at ColS(k) + 2 whether or not a padding
                ' column exists. Title and comment cells are then at q + mFMW(k) and the picture
                ' box at q + mTMW(k) - 2, matching the column pass.
                If mFlagHeader Then
                    If mPgW = 0 Then
                        FixY = FixY + 2
                        q = q + 2
                    Else
                        FixY = FixY + 2
                        q = q + 3
                    End If
                Else
                    If mPgH = 0 Then
                        FixY = FixY
                    Else
                        FixY = FixY + 1
                    End If
                    If mPgW = 0 Then
                        q = q + 2
                    Else
                        q = q + 3
                    End If
                End If

                FixY1 = FixY

                ' Each picture column is walked down using the final LC from the row pass, and
                ' FixY1 returns to the top for the next column. This relies on every picture row
                ' having the same height.
                For j = 0 To mYokoCnt - 1
                    For i = 0 To mTateCnt - 1
                        If mFlagTitle Then
                            cPrintAttr.SetTitleAttrExExcel97(CP, PageNum, q + mFMW(k), FixY)
                            If mflagComment Then

                                FixY = FixY + 2
                                ' The picture box spans from the title row to the remainder row;
                                ' the comment covers the LC lines plus the remainder row.
                                cPrintAttr.SetPicBoxLineExcel97(CP, PageNum, q + mTMW(k) - 2, FixY - 2, q + mTMW(k) - 2, FixY + LC)
                                cPrintAttr.SetCommentAttr1ExExcel97(CP, PageNum, q + mFMW(k), FixY, q + mFMW(k), FixY + LC, TCW, CmH)
                                FixY = FixY + LC + 2
                            Else

                                cPrintAttr.SetPicBoxLineExcel97(CP, PageNum, q + mTMW(k) - 2, FixY, q + mTMW(k) - 2, FixY + LC + 1)
                                FixY = FixY + LC + 3

                            End If
                        Else
                            If mflagComment Then

                                cPrintAttr.SetPicBoxLineExcel97(CP, PageNum, q + mTMW(k) - 2, FixY, q + mTMW(k) - 2, FixY + LC)
                                cPrintAttr.SetCommentAttr1ExExcel97(CP, PageNum, q + mFMW(k), FixY, q + mFMW(k), FixY + LC, TCW, CmH)
                                FixY = FixY + LC + 2

                            Else
                                cPrintAttr.SetPicBoxLineExcel97(CP, PageNum, q + mTMW(k) - 2, FixY, q + mTMW(k) - 2, FixY + LC)
                                FixY = FixY + LC + 2

                            End If
                        End If
                    Next

                    If mFlagTitle Or mflagComment Then
                        q = q + 4
                    Else
                        q = q + 2
                    End If

                    FixY = FixY1
                Next

                ' The second stacked sub-page starts 5 rows after rowF(0), or 3 in page-roll
                ' saves, matching the rows written between them.
                If t = 0 And cPrintFolderEx.mTate = 1 Then
                    q = tmk
                    FixY = cPrintFolderEx.rowF(t)
                    If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) = False Or cPublicVar.m_FlagPageRollExcelSave = False Then
                        FixY = FixY + 5
                    Else
                        FixY = FixY + 3
                    End If
                Else
                    FixY = mTate0
                End If
            Next
            ' Example, no padding and not page roll: ColE(0) = e, margin columns e+1 and e+2, so
            ' ColS(1) = e + 3; q = e + 3, and the next header step of 2 gives ColS(1) + 2.
            If k = 0 And cPrintFolderEx.mYoko = 1 Then
                If mPgW <> 0 Then
                    q = cPrintFolderEx.ColE(k) + 1
                Else
                    q = cPrintFolderEx.ColE(k)
                End If

                If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) = False Or cPublicVar.m_FlagPageRollExcelSave = False Then
                    q = q + 3
                Else
                    q = q + 1
                End If
            End If
        Next
        ' Hands over the final LC, the column count tCM, the row count FixY2 and the centring
        ' padding mPgH and mPgW.
        cPrintPreviewEx.SetExcelVar(Index, SheetNo, LC, tCM, FixY2, mPgH, mPgW)
        Item = Nothing

    End Sub


End Module
