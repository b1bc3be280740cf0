' Lays out one album page of photos on the preview report sheet. It reads the page's grid size,
' header, footer, title and comment settings, paper size and margins. From these it finds the
' largest photo size that fits the grid at the page's aspect ratio and works out the gaps and
' centring space. It then sets the column widths and row heights of XlsxReport1 and marks the
' title, picture, comment, header and footer cells through cPrintAttr. Results go to the module
' fields below, to the ByRef arguments and to SetExcelVar. ColPoint is only read here, so it must
' already be set before the call.
Option Strict Off
Option Explicit On

Partial Module cPrintPreviewEx

    '---------------------------------
    ' レイアウトファイル対応用
    '
    '    Comment    :レイアウトファイル対応用
    '    Function   :プレビュー画面表示
    '                Layout3Setting(Index,CP,startNum,PageNum,nNo,IntWk0,TCW,CmH,TmH,HFW,tmpTotalPageNum,PreSheetTotalPageNum)
    '---------------------------------

    '編集画面と印刷用エクセルのサイズ調整の差違
    ''--受渡し方がうまく行きません。内部変数による対処
    Public Const RowPoint As Double = 0.325     'RowHeight用余白
    ''' <summary>
    ''' Divisor that turns widths into column-width units before they are passed to retColWidth;
    ''' nothing in this file assigns it.
    ''' </summary>
    Public ColPoint As Single                   'ColWidth用余白
    ''' <summary>
    ''' Set by Layout3Setting only when the output is not ExcelSave, so an ExcelSave call keeps
    ''' whatever value an earlier call left.
    ''' </summary>
    Public ColFactor As Single
    Public RowFactor As Single
    ' A4用紙内容のサイズを保管(ひな形エクセルの内容を処理)
    Public paperW As Single                     '紙幅
    Public paperH As Single                     '紙高
    ' アルバム用写真サイズを保管 (paperW,paperH,写真数より算出)
    Public emPicW As Single                     '写真幅
    Public emPicH As Single                     '写真高
    ' 印刷用印刷余白 単位はTwips
    Public tmU As Integer                       '上
    Public tmL As Integer                       '左
    Public tmR As Integer                       '右
    Public tmD As Integer                       '下
    ' プレビュー用に写真サイズを保管 (emPicW,emPicHの単位変換)
    Public PreviewPicWidth As Single           ' 写真幅
    Public PreviewPicHeight As Single          ' 写真高
    Public PreviewPicWidthPoint As Single      ' 写真幅：ポイント単位
    ' プレビュー用にキャプションサイズを保管 (TCW,CmHから算出)
    Public PreviewMamezuWidth As Single           ' 写真幅の豆図：センチメーター単位
    Public PreviewMamezuWidthPoint As Single      ' 写真幅の豆図：ポイント単位

    ''' <summary>
    ''' Computes the layout for page PageNum and writes it into the report grid. IntWk0 returns the
    ''' first photo column (0 or 1), TCW the photo width, CmH the comment height, TmH the title
    ''' height without its spacing, and HFW the width spanned by the photos and their gaps.
    ''' </summary>
    Private Sub Layout3Setting(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal startNum As Integer, ByVal PageNum As Integer, ByVal nNo As Integer, ByRef IntWk0 As Integer, ByRef TCW As Single, ByRef CmH As Single, ByRef TmH As Single, ByRef HFW As Single, ByVal tmpTotalPageNum As Integer, ByVal PreSheetTotalPageNum As Integer)
        ' In VB.NET one As clause types every name in the list, so HeadSpace and FootSpace are
        ' Integer and the attribute values read into them are rounded to whole units.
        Dim FootSpace, HeadSpace, nCol, nRow As Integer
        Dim FootH, HeadH, PicHByH, PicHByW As Single
        Dim I, LastCol, LastRow, RestH, J, K As Integer
        Dim CommentH As Single
        Dim mD, mL As Integer
        Dim SideSpace, FootSpaceCalc, FootRowH, GapColW, CommentSpace, PicSpaceH, PicSpaceV, TitleSpace As Single
        Dim mR As Integer
        Dim TitleH, TopSpace As Single
        Dim mU, FlagTY, StartRow, CommentRows As Integer
        Dim FlagComment, FlagFooter As Boolean
        Dim FlagHeader As Boolean = cPageAttribute.GetFlagHeader(PageNum)
        Dim SelPaper As Integer
        Dim FlagTitle As Boolean = cPageAttribute.GetFlagTitle(PageNum)
        FlagComment = cPageAttribute.GetFlagComment(PageNum)
        FlagFooter = cPageAttribute.GetFlagFooter(PageNum)
        Dim GapW, GapH As Single
        Dim PicRows As Integer
        Dim TateNum As Integer = cPageAttribute.GetTateNum(PageNum)
        Dim YokoNum As Integer = cPageAttribute.GetYokoNum(PageNum)
        HeadSpace = cPageAttribute.GetHPV(PageNum)
        FootSpace = cPageAttribute.GetFPV(PageNum)
        FlagTY = cPageAttribute.GetFlagTY(PageNum)
        TitleSpace = cPageAttribute.GetPTV(PageNum)
        ' Paper size depends on the global paper-size flag and this page's FlagTY.
        cAlbum1.GetAlbumPaperSizeEx(cPublicVar.m_FlagPaperSize, FlagTY, paperW, paperH, True)
        cPrintAttr.SetExcelSavePaperH(paperH, CP)
        ' HeadH counts the header plus the spacing under it; the spacing is later split off into
        ' its own row.
        If FlagHeader Then
            HeadH = cPageAttribute.GetHeadH(PageNum) + HeadSpace
        Else
            HeadH = 0.0F
        End If
        Dim ColCount, RowCount, FootAdj As Integer
        ' With no footer, FootAdj reserves one unit at the bottom, which later becomes the height
        ' of the last row.
        If FlagFooter Then
            FootH = cPageAttribute.GetFootH(PageNum) + FootSpace
            FootAdj = 0
        Else
            FootH = 0.0F
            FootAdj = 1
        End If
        PicSpaceH = cPageAttribute.GetPPH(PageNum)
        PicSpaceV = cPageAttribute.GetPPV(PageNum)
        SelPaper = cPublicVar.tmPageInfo(PageNum).tmFlagSelectedPaper
        mL = cPublicVar.Lmargin(SelPaper)
        mR = cPublicVar.Rmargin(SelPaper)
        mU = cPublicVar.Umargin(SelPaper)
        mD = cPublicVar.Dmargin(SelPaper)
        ' TitleH includes its spacing, while TmH, returned to the caller, excludes it.
        If FlagTitle Then
            TitleH = cPageAttribute.GetTitleH(PageNum) + TitleSpace
            TmH = TitleH - TitleSpace
        Else
            TitleH = 0.0F
            TmH = 0.0F
        End If
        If FlagComment Then
            CommentH = cPageAttribute.GetCommentH(PageNum)
        Else
            CommentH = 0.0F
        End If
        If Not FlagComment Then
            CommentSpace = 0.0F
        Else
            CommentSpace = cPageAttribute.GetPCV(PageNum)
        End If
        ' Height-limited photo height: free height divided by row count. Example: paperH 297, two
        ' rows, PicSpaceV 5, CommentH 20, CommentSpace 2, no title, mU and mD 10, no header or
        ' footer (FootAdj 1) gives (297-5-44-20-0-1)/2 = 113.5.
        PicHByH = (paperH - (TateNum - 1) * PicSpaceV - TateNum * (TitleH + CommentH + CommentSpace) - mU - mD - HeadH - FootH - FootAdj) / TateNum
        ' Width that this height would need at the page ratio (width over height).
        Dim PicWByH As Single = PicHByH * cPageAttribute.GetnRatio(PageNum)
        ' Width-limited photo width. Example: paperW 210, margins 10 each side, two columns,
        ' PicSpaceH 5 gives (210-20-5)/2 = 92.5.
        Dim PicWByW As Single = (paperW - mL - mR - (YokoNum - 1) * PicSpaceH) / YokoNum
        PicHByW = PicWByW / cPageAttribute.GetnRatio(PageNum)
        ' Keeps the fit that does not overflow. With ratio 4/3, 113.5 tall needs 151.3 wide, which
        ' exceeds 92.5, so the width limit wins: emPicW 92.5, emPicH 69.375.
        If PicWByH <= PicWByW Then
            emPicW = PicWByH
            emPicH = PicHByH
        Else
            emPicW = PicWByW
            emPicH = PicHByW
        End If
        Dim GapWCalc, GapHCalc As Single
        If TateNum > 1 Then
            ' Real vertical gap once the chosen photo size is known; in the example
            ' (297-2*91.375-21-20)/1 = 93.25.
            GapHCalc = (paperH - TateNum * (emPicH + TitleH + CommentH + CommentSpace) - HeadH - FootH - FootAdj - mU - mD) / (TateNum - 1)
        End If
        If YokoNum > 1 Then
            GapWCalc = (paperW - mL - mR - YokoNum * emPicW) / (YokoNum - 1)
        End If
        ' A single column or row is centred by splitting the leftover space equally on both sides.
        If YokoNum = 1 Then
            SideSpace = (paperW - mL - mR - emPicW) / 2.0F
        Else
            SideSpace = 0.0F
        End If
        If TateNum = 1 Then
            TopSpace = (paperH - TitleH - CommentH - CommentSpace - mU - mD - HeadH - FootH - FootAdj - emPicH) / 2.0F
        Else
            TopSpace = 0.0F
        End If
        If TateNum = 1 Then
            GapH = 0.0F
        Else
            ' With two rows and a gap over twice the minimum, only half the gap goes between the
            ' rows and the rest centres the block. Example: 93.25 gives GapH 46.625 and TopSpace
            ' (297-182.75-46.625-21)/2 = 23.3125.
            If TateNum = 2 And GapHCalc > PicSpaceV * 2.0F Then
                GapH = GapHCalc / 2.0F
                TopSpace = (paperH - ((TitleH + CommentH + CommentSpace + emPicH) * TateNum + GapH * (TateNum - 1) + mU + mD + HeadH + FootH + FootAdj)) / 2.0F
            Else
                GapH = GapHCalc
            End If
            ' Clamps a negative gap, which occurs when the minimum spacing alone overfills the
            ' page.
            If GapH < 0.0F Then
                GapH = 0.0F
            End If
        End If
        If YokoNum = 1 Then
            GapW = 0.0F
        Else
            If YokoNum = 2 And GapWCalc > PicSpaceH * 2.0F Then
                GapW = GapWCalc / 2.0F
                ' Centring width is taken from GetAlbumPaperWidth, not from paperW.
                SideSpace = (cPrintAttr.GetAlbumPaperWidth(cPublicVar.m_FlagPaperSize, FlagTY) - mL - mR - emPicW * YokoNum - GapW * (YokoNum - 1)) / 2.0F
            Else
                GapW = GapWCalc
            End If
            If GapW < 0.0F Then
                GapW = 0.0F
            End If
        End If
        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            If YokoNum > 1 Then
                If GapW > 1.0F Then
                    ColFactor = 1.974F
                Else
                    ColFactor = 1.972F
                End If
            Else
                ColFactor = 1.974F
            End If
            If FlagComment Then
                If CommentSpace > 1.0F Then
                    RowFactor = 0.325F
                Else
                    RowFactor = 0.324F
                End If
            ElseIf GapH > 1.0F Then
                RowFactor = 0.325F
            Else
                RowFactor = 0.324F
            End If
        End If
        Dim LineH As Single
        Dim Report1 As AxXlsxReport.AxXlsxReport = cPrinterSetting.PrintPreviewForm.XlsxReport1
        SetVBReportPaperSize(cPublicVar.m_FlagPaperSize, FlagTY)
        ' Page roll mirrors the margins on even nNo: FlagTY 0 swaps left and right, any other
        ' FlagTY swaps top and bottom.
        If cPrinterSetting.m_FlagPageRoll Then
            If FlagTY = 0 Then
                If nNo Mod 2 = 1 Then
                    tmL = mL
                    tmR = mR
                    tmU = mU
                    tmD = mD
                Else
                    tmL = mR
                    tmR = mL
                    tmU = mU
                    tmD = mD
                End If
            ElseIf nNo Mod 2 = 1 Then
                tmL = mL
                tmR = mR
                tmU = mU
                tmD = mD
            Else
                tmL = mL
                tmR = mR
                tmU = mD
                tmD = mU
            End If
        Else
            tmL = mL
            tmR = mR
            tmU = mU
            tmD = mD
        End If
        Report1.Page.Attr.Margin(tmL, tmR, tmU, tmD, CInt(cPublicVar.m_TBSpace), CInt(cPublicVar.m_TBSpace))
        Report1.Option.ScaleMode = 1
        If cPublicVar.m_FlagShowNumber Then
            If cPrinterSetting.m_FlagPageRoll Then
                ' With page roll, even PageNum passes True to the page-number routine.
                If PageNum Mod 2 = 0 Then
                    cPrintAttr.VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, True)
                Else
                    cPrintAttr.VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
                End If
            Else
                cPrintAttr.VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
            End If
        End If
        ' Columns run as an optional side column, then photo columns alternating with gap columns,
        ' then the matching side column. Example: three columns with no side space use photos at
        ' 0, 2 and 4 with gaps at 1 and 3, giving LastCol 4 and ColCount 5.
        nCol = 0
        ColCount = 0
        If SideSpace <> 0.0F Then
            Report1.Pos(nCol, 0, nCol, 0).ColWidth = cPrintAttr.retColWidth(SideSpace / ColPoint, CP)
            nCol = nCol + 1
            ColCount = ColCount + 1
        End If
        ' Gaps under 3 collapse to a 0.2-wide column, and GapW becomes 0 so HFW leaves them out.
        If GapW < 3.0F Then
            GapColW = 0.2F
            GapW = 0.0F
        Else
            GapColW = GapW / ColPoint
        End If
        HFW = emPicW * YokoNum + GapW * (YokoNum - 1)
        PreviewPicWidth = emPicW
        PreviewPicHeight = emPicH
        PreviewPicWidthPoint = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
        PreviewMamezuWidth = emPicW
        PreviewMamezuWidthPoint = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
        For I = 0 To YokoNum - 2
            Report1.Pos(nCol, 0, nCol, 0).ColWidth = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
            Report1.Pos(nCol + 1, 0, nCol + 1, 0).ColWidth = cPrintAttr.retColWidth(GapColW, CP)
            nCol = nCol + 2
            ColCount = ColCount + 2
        Next
        Report1.Pos(nCol, 0, nCol, 0).ColWidth = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
        ColCount = ColCount + 1
        LastCol = nCol
        If SideSpace <> 0.0F Then
            Report1.Pos(nCol + 1, 0, nCol + 1, 0).ColWidth = cPrintAttr.retColWidth(SideSpace / ColPoint, CP)
            ColCount = ColCount + 1
            LastCol = nCol + 1
        End If
        ' With a side column the photos start at column 1, and LastCol is pulled back from the
        ' right side column to the last photo column.
        If SideSpace = 0.0F Then
            IntWk0 = 0
        Else
            IntWk0 = 1
            LastCol = LastCol - 1
        End If
        nRow = 0
        RowCount = 0
        ' Header uses two rows, the header and its spacing. When the page is vertically centred,
        ' TopSpace is added to the spacing row; above 10 it is truncated to a whole height.
        If FlagHeader Then
            If TopSpace = 0.0F Then
                Report1.Pos(0, 0, 0, 0).RowHeight = (HeadH - HeadSpace) / RowPoint
                Report1.Pos(0, 1, 0, 1).RowHeight = HeadSpace / RowPoint
            Else
                Report1.Pos(0, 0, 0, 0).RowHeight = (HeadH - HeadSpace) / RowPoint
                If TopSpace > 10.0F Then
                    Report1.Pos(0, 1, 0, 1).RowHeight = Int((TopSpace + HeadSpace) / RowPoint)
                Else
                    Report1.Pos(0, 1, 0, 1).RowHeight = (TopSpace + HeadSpace) / RowPoint
                End If
            End If
            cPrintAttr.SetHeaderAttrEx(CP, PageNum, IntWk0, 0, LastCol, 0)
            nRow = 2
            RowCount = 2
        ElseIf Not (TopSpace = 0.0F) Then
            If TopSpace > 10.0F Then
                Report1.Pos(0, 0, 0, 0).RowHeight = Int(TopSpace / RowPoint)
            Else
                Report1.Pos(0, 0, 0, 0).RowHeight = TopSpace / RowPoint
            End If
            nRow = 1
            RowCount = 1
        Else
            nRow = 0
            RowCount = 0
        End If
        ' Line height for photo and comment rows: 15, except ExcelSave with separate comments,
        ' which uses the comment font's line height.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType() = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then
                LineH = 15.0F
            Else
                LineH = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(PageNum, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
            End If
        Else
            LineH = 15.0F
        End If
        ' Every band but the last gets title and spacing rows, photo rows, a spacer plus comment
        ' rows, and a gap row.
        For I = 0 To TateNum - 2
            If FlagTitle Then
                Report1.Pos(0, nRow, 0, nRow).RowHeight = (TitleH - TitleSpace) / RowPoint
                Report1.Pos(0, nRow + 1, 0, nRow + 1).RowHeight = TitleSpace / RowPoint
                nRow = nRow + 2
                RowCount = RowCount + 2
            End If
            ' Photo area is cut into whole LineH rows plus a remainder row. Example:
            ' 69.375/(15*0.325) = 14.2 gives 14 rows, and RestH = Int(213.46-210) = 3 adds one row
            ' of height 3.
            PicRows = CInt(Int(emPicH / (LineH * RowPoint)))
            For K = 1 To PicRows
                Report1.Pos(0, nRow + K - 1, 0, nRow + K - 1).RowHeight = LineH
            Next
            RestH = CInt(Int(emPicH / RowPoint - LineH * PicRows))
            ' Either way PicRows ends as the offset from the first to the last photo row; the Else
            ' branch subtracts 1 for that reason.
            If RestH > 0 Then
                Report1.Pos(0, nRow + PicRows, 0, nRow + PicRows).RowHeight = RestH
                nRow = nRow + PicRows + 1
                RowCount = RowCount + PicRows + 1
            Else
                nRow = nRow + PicRows
                RowCount = RowCount + PicRows
                PicRows = PicRows - 1
            End If
            If FlagComment Then
                ' Comment spacer row comes first; CommentRows then ends as the offset from the
                ' first to the last comment line.
                Report1.Pos(0, nRow, 0, nRow).RowHeight = CommentSpace / RowPoint
                CommentRows = CInt(Int(CommentH / (LineH * RowPoint)))
                For K = 1 To CommentRows
                    Report1.Pos(0, nRow + K, 0, nRow + K).RowHeight = LineH
                Next
                RestH = CInt(Int(CommentH / RowPoint - LineH * CommentRows))
                If RestH > 0 Then
                    Report1.Pos(0, nRow + CommentRows + 1, 0, nRow + CommentRows + 1).RowHeight = RestH
                    nRow = nRow + CommentRows + 2
                    RowCount = RowCount + CommentRows + 2
                Else
                    nRow = nRow + CommentRows + 1
                    RowCount = RowCount + CommentRows + 1
                    CommentRows = CommentRows - 1
                End If
            End If
            ' Gap row between bands; the last band gets none.
            Report1.Pos(0, nRow, 0, nRow).RowHeight = GapH / RowPoint
            nRow = nRow + 1
            RowCount = RowCount + 1
        Next
        ' Last band repeats the same rows and records LastRow as the last row used by a photo or a
        ' comment.
        If FlagTitle Then
            Report1.Pos(0, nRow, 0, nRow).RowHeight = (TitleH - TitleSpace) / RowPoint
            Report1.Pos(0, nRow + 1, 0, nRow + 1).RowHeight = TitleSpace / RowPoint
            nRow = nRow + 2
            RowCount = RowCount + 2
        End If
        PicRows = CInt(Int(emPicH / (LineH * RowPoint)))
        For K = 1 To PicRows
            Report1.Pos(0, nRow + K - 1, 0, nRow + K - 1).RowHeight = LineH
        Next
        RestH = CInt(Int(emPicH / RowPoint - LineH * PicRows))
        If RestH > 0 Then
            Report1.Pos(0, nRow + PicRows, 0, nRow + PicRows).RowHeight = RestH
            LastRow = nRow + PicRows
            nRow = nRow + PicRows + 1
            RowCount = RowCount + PicRows + 1
        Else
            LastRow = nRow + PicRows - 1
            nRow = nRow + PicRows
            RowCount = RowCount + PicRows
            PicRows = PicRows - 1
        End If
        If FlagComment Then
            Report1.Pos(0, nRow, 0, nRow).RowHeight = CommentSpace / RowPoint
            CommentRows = CInt(Int(CommentH / (LineH * RowPoint)))
            For K = 1 To CommentRows
                Report1.Pos(0, nRow + K, 0, nRow + K).RowHeight = LineH
            Next
            RestH = CInt(Int(CommentH / RowPoint - LineH * CommentRows))
            If RestH > 0 Then
                Report1.Pos(0, nRow + CommentRows + 1, 0, nRow + CommentRows + 1).RowHeight = RestH
                LastRow = nRow + CommentRows + 1
                nRow = nRow + CommentRows + 2
                RowCount = RowCount + CommentRows + 2
            Else
                LastRow = nRow + CommentRows
                nRow = nRow + CommentRows + 1
                RowCount = RowCount + CommentRows + 1
                CommentRows = CommentRows - 1
            End If
        End If
        TCW = emPicW
        CmH = CommentH
        If FlagFooter Then
            If TopSpace = 0.0F Then
                ' Room left above the footer body when the page is not centred; adding back one
                ' GapH cancels the gap counted for the last band, which has no gap row. The footer
                ' spacing row is never smaller than FootSpace.
                FootSpaceCalc = paperH - mU - mD - HeadH - (FootH - FootAdj - FootSpace) - TateNum * (TitleH + emPicH + CommentH + CommentSpace + GapH) + GapH
                FootRowH = FootSpace
                If FootSpace <= FootSpaceCalc Then
                    FootRowH = FootSpaceCalc
                End If
                Report1.Pos(0, LastRow + 1, 0, LastRow + 1).RowHeight = FootRowH / RowPoint
                Report1.Pos(0, LastRow + 2, 0, LastRow + 2).RowHeight = (FootH - FootAdj - FootSpace) / RowPoint
            Else
                ' When centred, the bottom spacing matches the top one, so TopSpace is added to
                ' the footer spacing.
                If TopSpace > 10.0F Then
                    Report1.Pos(0, LastRow + 1, 0, LastRow + 1).RowHeight = Int((TopSpace + FootSpace) / RowPoint)
                Else
                    Report1.Pos(0, LastRow + 1, 0, LastRow + 1).RowHeight = (TopSpace + FootSpace) / RowPoint
                End If
                Report1.Pos(0, LastRow + 2, 0, LastRow + 2).RowHeight = (FootH - FootAdj - FootSpace) / RowPoint
            End If
            cPrintAttr.SetFooterAttrEx(CP, PageNum, IntWk0, LastRow + 2, LastCol, LastRow + 2)
            Report1.Pos(IntWk0, LastRow + 2, IntWk0, LastRow + 2).Value = "   "
            RowCount = RowCount + 2
        ElseIf Not (TopSpace = 0.0F) Then
            If TopSpace > 10.0F Then
                Report1.Pos(0, LastRow + 1, 0, LastRow + 1).RowHeight = Int((TopSpace + FootAdj) / RowPoint)
            Else
                Report1.Pos(0, LastRow + 1, 0, LastRow + 1).RowHeight = (TopSpace + FootAdj) / RowPoint
            End If
            Report1.Pos(0, LastRow + 1, 0, LastRow + 1).Value = Space(1)
            RowCount = RowCount + 1
        Else
            Report1.Pos(0, LastRow + 1, 0, LastRow + 1).RowHeight = FootAdj / RowPoint
            Report1.Pos(0, LastRow + 1, 0, LastRow + 1).Value = Space(1)
            RowCount = RowCount + 1
        End If
        ' Returns to the first title or photo row and the first photo column, skipping the header
        ' rows and the side column.
        If FlagHeader Then
            If SideSpace = 0.0F Then
                nRow = 2
                nCol = 0
            Else
                nRow = 2
                nCol = 1
            End If
        Else
            If TopSpace = 0.0F Then
                nRow = 0
            Else
                nRow = 1
            End If
            If SideSpace = 0.0F Then
                nCol = 0
            Else
                nCol = 1
            End If
        End If
        StartRow = nRow
        ' Walks each column, then each band. A title takes 2 rows, a photo PicRows+1 and the
        ' comment spacer 1, so with a title the comment starts PicRows+4 rows down. Comment lines
        ' plus the gap row then add CommentRows+2.
        For I = 0 To YokoNum - 1
            For J = 0 To TateNum - 1
                If FlagTitle Then
                    cPrintAttr.SetPicBoxLine(CP, PageNum, nCol, nRow + 2, nCol, nRow + PicRows + 2)
                    cPrintAttr.SetTitleAttrEx(CP, PageNum, nCol, nRow)
                    If FlagComment Then
                        nRow = nRow + PicRows + 4
                        cPrintAttr.SetCommentAttr1Ex(CP, PageNum, nCol, nRow, nCol, nRow + CommentRows, TCW, CmH)
                        nRow = nRow + CommentRows + 2
                    Else
                        nRow = nRow + PicRows + 4
                    End If
                Else
                    cPrintAttr.SetPicBoxLine(CP, PageNum, nCol, nRow, nCol, nRow + PicRows)
                    If FlagComment Then
                        nRow = nRow + PicRows + 2
                        cPrintAttr.SetCommentAttr1Ex(CP, PageNum, nCol, nRow, nCol, nRow + CommentRows, TCW, CmH)
                        nRow = nRow + CommentRows + 2
                    Else
                        nRow = nRow + PicRows + 2
                    End If
                End If
            Next
            ' Steps over the gap column to the next photo column and restarts at the top band.
            nCol = nCol + 2
            nRow = StartRow
        Next
        ' PicRows and CommentRows are passed as offsets to the last row, not as row counts.
        SetExcelVar(Index, nNo, PicRows, ColCount, RowCount, TopSpace, SideSpace, CommentRows)
        Report1 = Nothing
    End Sub
End Module
