' Post-processes a report workbook already written to tmpPath: opens it in a hidden Excel
' instance, lays out page breaks and print areas, and then draws ruled lines, formatted text, 豆図
' shapes and picture objects onto its sheets. The work runs in three passes over the output
' groups: pagination, then ruled lines, text and 豆図, then main picture objects. Each pass walks
' the sheets in the same order through ReportPageStartNum, which starts after any cover sheet and
' steps past each group cover. Each sheet holds one run of consecutive pages that share a layout,
' stacked vertically, and every exit path saves and closes through ExcelFileSave.
Partial Module cPrintPreviewEx
    ''' <summary>
    ''' startNum and endNum are the page range to process, but when the pages are split into groups
    ''' they are overwritten for each group with 1 and that group's page count. PicTotalKosu is
    ''' passed on to the bitmap step. TotalObjectDrawPicNum is the number of picture objects to
    ''' draw, and it sizes the progress bar in the last pass. The routine returns early, after
    ''' saving the workbook, if the bitmap step fails or the user sets m_FlagBreak.
    ''' </summary>
    Public Sub 画像罫線オブジェクト描画1(ByVal tmpPath As String, ByVal startNum As Integer, ByVal endNum As Integer, ByVal PicTotalKosu As Integer, ByVal TotalObjectDrawPicNum As Integer)
        Dim iPNum As Integer
        Dim i As Integer
        Dim j As Integer
        Dim iPicCol As Integer
        Dim TitleColTC As Integer
        Dim CommentColTC As Integer
        Dim MSOVersion As Single
        Dim flgHeader As Boolean
        Dim flgComment As Boolean
        Dim flgTitle As Boolean
        Dim flgFooter As Boolean
        Dim tatenum As Integer
        Dim yokonum As Integer
        Dim Drow As Integer
        Dim Dcol As Integer
        Dim RowAbs As Integer
        Dim ColIns As Integer
        Dim CommentRow As Integer
        Dim pBreakIndex As Integer
        Dim s2 As Single
        Dim s3 As Single
        Dim sLeft As Single
        Dim [sTop] As Single
        Dim sWidth As Single
        Dim sheight As Single
        Dim commentRows As Integer
        Dim PanelRowsCol As Integer
        Dim YokoMaxRowStep As Integer
        Dim ColumnsMaxPrintWidth As Integer
        Dim JLength As Integer
        ' OverlappedRCSize is filled with the measured 豆図 rectangle. AdjustedOverlappedRCSize is
        ' passed to GetIntersectedMamezuSize and then read back to place the 豆図 and to scale it.
        Dim OverlappedRCSize As cPrinterSetting.RectFEx = Nothing
        Dim AdjustedOverlappedRCSize As cPrinterSetting.RectFEx = Nothing
        Dim IntersectedMamezuRCSize As cPrinterSetting.RectFEx = Nothing
        Dim AlbumCommentSize As SizeF
        Dim CurrentFolderPageSize As Integer
        Dim FlgExcel罫線描画 As Boolean
        Dim FlgRTFExists As Boolean
        Dim Flg豆図Exists As Boolean
        Dim OffsetActualPicNum As Integer
        Dim ProgresStrMsg As String
        Dim FlagKeisenUnderMamezu As Boolean
        Dim FlgKeisenUnderMamezu As Boolean
        Dim FlagIsPicExists As Boolean
        Dim FlagLayoutKeisenShow As Boolean
        Dim CurrentPageLayoutStyle As Integer
        Dim HeaderJudgeRow As Integer
        Dim AlbumTitleRowComment As Integer
        Dim AlbumTitleColumn As Integer
        Dim YokoRowIns As Integer
        Dim YokoColIns As Integer
        Dim Rowcounter As Integer
        Dim HeaderFooterCol As Integer
        Dim rowsComment1 As Integer
        Dim CommentFontSize As Single
        Dim CommentLineHeight As Single
        Dim RowIns As Integer
        Dim sCol1 As Single
        Dim sRow1 As Single
        Dim lngRowIns As Integer
        Dim lngColIns As Integer
        Dim Keisen_Mamezu_AutoShapePageNum As Integer
        Dim ReportPageStartNum As Integer
        Dim FlgSingleCover As Boolean
        Dim FlgGroupCover As Boolean
        Dim FlagGetSizeInfo As Boolean

        Dim oExcel As Excel.Application = New Excel.Application

        Dim objBooks As Excel.Workbooks = oExcel.Workbooks
        Dim oBook As Excel.Workbook = Nothing

        Dim HBreaks As Object = Nothing
        Dim PageBreak As Object = Nothing
        Dim oTmpWindow As Object = Nothing
        Dim oSheets As Excel.Sheets = Nothing
        Dim oSheet As Excel.Worksheet = Nothing
        Dim oShape As Object = Nothing
        Dim oTmpSheet As Excel.Range = Nothing
        Dim oRng1 As Excel.Range = Nothing
        Dim oRng2 As Excel.Range = Nothing
        Dim oRng3 As Excel.Range = Nothing
        Dim oShapes As Object = Nothing
        Dim oTmpShape As Object = Nothing
        Dim PageSetup As Object = Nothing
        ' When true, each group's page range comes from GetGroupPageNum instead of the startNum
        ' and endNum arguments.
        Dim FlgGroupPageNum As Boolean = cPageAttribute.IsMultiGroup()
        Dim GroupPageNumOffset As Integer = 0
        ' Sheet count per group, filled in the pagination pass. The later passes add it to
        ' ReportPageStartNum to skip a group's sheets when that group has nothing to draw.
        Dim arPageNumDicForExcel(cAlbumMultiShow.m_AlbumTabNum - 1) As Integer 'グループ別のシート数
        Dim oTmpObj1 As Object = Nothing
        Dim oTmpObj2 As Object = Nothing
        Dim ExcelRowFactor As Single
        ' ExcelRowFactor is read before the Try block and is used later only to convert 豆図 scale
        ' ratios into Excel units.
        SetExcelRowFactor(oExcel, ExcelRowFactor)

        Dim ActualKeisenPageNum As Integer
        Dim FlgStartPage() As Boolean
        Dim PageNumRow As Integer
        Dim run As Integer
        Dim CurrentKeisenPageNum As Integer
        Dim OffsetPageNumForReportPageStartNum As Integer
        Dim FirstPageNumber As Integer
        Dim CountOfKeisenPageBreak As Integer

        Try
            ' Stays True for the whole Try body until just before the final save, so the Catch
            ' block cleans up Excel only when the failure happens before that save.
            FlagGetSizeInfo = True

            oBook = objBooks.Open(tmpPath)
            oSheets = oBook.Worksheets

            ' Sets whether the workbook starts with a single cover sheet and whether each group
            ' has its own cover sheet. These two flags decide how many sheets every pass skips.
            SetCoverAndGroupCover(cPrinterSetting.vbReportOutPut.MM_ExcelSave, FlgSingleCover, FlgGroupCover)

            MSOVersion = CSng(oExcel.Version)

            ' With no single cover, report sheets start at sheet 1. With a cover, sheet 1 is the
            ' cover, so the offset becomes 1 and report sheets start at sheet 2.
            If FlgSingleCover = False Then
                Keisen_Mamezu_AutoShapePageNum = 0
            Else
                ' The decorative frame is applied only when the Excel version number is 14.0 or
                ' higher.
                If MSOVersion >= 14.0 Then
                    SetDecorativeFrameForExcel(oExcel, oSheets)
                End If

                oSheet = oSheets.Item(1)

                oSheet.Activate()

                ' Page breaks can be moved only through the page break preview view, so the window
                ' switches into it here and back to normal view afterwards.
                oTmpWindow = oExcel.ActiveWindow
                oTmpWindow.View = Excel.XlWindowView.xlPageBreakPreview

                HBreaks = oSheet.HPageBreaks
                PageBreak = Nothing

                ' If the first automatic break falls inside the cover's rows, dragging it off
                ' keeps the whole cover on one printed page.
                If HBreaks.Count >= 1 Then
                    PageBreak = HBreaks(1)
                    oRng1 = PageBreak.Location
                    If cPrintFolderEx.m_CoverTotalRow >= oRng1.Row Then
                        PageBreak.DragOff(Excel.XlDirection.xlDown, 1)
                    End If
                    cPrintAttr.MRComObject(oRng1, False)
                    cPrintAttr.MRComObject(PageBreak, False)
                End If

                oTmpWindow.View = Excel.XlWindowView.xlNormalView

                cPrintAttr.MRComObject(oTmpWindow, False)
                cPrintAttr.MRComObject(HBreaks, False)
                cPrintAttr.MRComObject(oSheet, False)

                ' All three passes add 1 to this value to find the first report sheet.
                Keisen_Mamezu_AutoShapePageNum = 1
            End If
            ' The workbook is processed invisibly with alerts off, and the zoom is fixed at 100,
            ' presumably so that widths and heights read from ranges stay consistent.
            oExcel.Visible = False
            oExcel.DisplayAlerts = False

            oTmpWindow = oExcel.ActiveWindow
            oTmpWindow.Zoom = 100

            cPrintAttr.MRComObject(oTmpWindow, False)

            If MSOVersion < 12.0 Then
                PageNumRow = 3
            Else
                PageNumRow = 1
            End If
            oExcel.ScreenUpdating = False

            ' Used only to label the progress bar with the current group.
            Dim TotalGroupNum As Integer = GetTotalValidGroupNum()

            FlgStartPage = Nothing

            ' ReportPageStartNum is the 1-based index of the next sheet to process. Each pass
            ' resets it here and advances it once per group cover and once per sheet.
            ReportPageStartNum = Keisen_Mamezu_AutoShapePageNum + 1

            OffsetPageNumForReportPageStartNum = 0
            ' With sequential page numbering, the first page number is the sum of m_ExcelPageNum
            ' over every group that is output, not just the current group.
            If cPublicVar.m_FlagPageNumSequence Then
                For i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                    If cPublicVar.m_GroupTabOutPut(i) = False Then
                        Continue For
                    End If
                    OffsetPageNumForReportPageStartNum += m_ExcelPageNum(i)
                Next
            End If

            ' ActualKeisenPageNum becomes the total page count used for the second progress bar in
            ' the ruled-line pass. It sums across groups when groups are in use; otherwise it is
            ' the size of the single range.
            ActualKeisenPageNum = 0
            ' First pass: sets page breaks and print areas, records which sheets are start pages,
            ' and counts the sheets of each group.
            For i1 = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                If cPublicVar.m_GroupTabOutPut(i1) = False Then
                    Continue For
                End If
                ' Loads this group's data into the shared page attributes, so every cPageAttribute
                ' and cPublicVar lookup below refers to this group until the next call.
                cAlbumMultiShow.AlbumMultiShowSetData(i1)

                ' A group cover occupies its own sheet ahead of the group's pages. Its first break
                ' is handled like the single cover's, and its print area is clipped to the group
                ' title rows and columns.
                If FlgGroupCover Then
                    oSheet = oSheets.Item(ReportPageStartNum)
                    oSheet.Activate()

                    oTmpWindow = oExcel.ActiveWindow
                    oTmpWindow.View = Excel.XlWindowView.xlPageBreakPreview

                    HBreaks = oSheet.HPageBreaks
                    PageBreak = Nothing

                    If HBreaks.Count >= 1 Then
                        PageBreak = HBreaks(1)
                        oRng1 = PageBreak.Location
                        If cPrintFolderEx.m_GroupTitleTotalRow >= oRng1.Row Then
                            PageBreak.DragOff(Excel.XlDirection.xlDown, 1)
                        End If
                        cPrintAttr.MRComObject(oRng1, False)
                        cPrintAttr.MRComObject(PageBreak, False)
                    End If
                    cPrintAttr.MRComObject(HBreaks, False)

                    oTmpSheet = oSheet.Cells

                    oRng1 = oTmpSheet(1, 1)
                    oRng2 = oTmpSheet(cPrintFolderEx.m_GroupTitleTotalRow, cPrintFolderEx.m_GroupTitleTotalCol)
                    oRng3 = oSheet.Range(oRng1, oRng2)

                    PageSetup = oSheet.PageSetup
                    PageSetup.PrintArea = oRng3.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
                    cPrintAttr.MRComObject(PageSetup, False)
                    cPrintAttr.MRComObject(oRng1, False)
                    cPrintAttr.MRComObject(oRng2, False)
                    cPrintAttr.MRComObject(oRng3, False)
                    cPrintAttr.MRComObject(oTmpSheet, False)
                    cPrintAttr.MRComObject(oSheet, False)

                    ' Steps past the group cover sheet, so the group's first page sheet is next.
                    ReportPageStartNum += 1

                    oTmpWindow.View = Excel.XlWindowView.xlNormalView

                    cPrintAttr.MRComObject(oTmpWindow, False)
                End If

                '全てのグループを表示する
                If FlgGroupPageNum Then
                    ' Each group restarts page numbering at 1 because the em* arrays are indexed
                    ' by group and then by page within the group.
                    startNum = 1
                    endNum = GetGroupPageNum(i1, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                    ActualKeisenPageNum += endNum
                Else
                    ActualKeisenPageNum = endNum - startNum + 1
                End If

                ' iPNum is also advanced inside the loop body, so each iteration handles one sheet
                ' that holds a whole run of same-layout pages, not just one page.
                For iPNum = startNum To endNum
                    oSheet = oSheets.Item(ReportPageStartNum)
                    oSheet.Activate()

                    RowIns = 0
                    ' lngRowIns is the row height of one page block on the sheet, and lngColIns is
                    ' its column width. Every page in a run shares these values because the pages
                    ' share a layout.
                    lngRowIns = emTotalRow(i1)(iPNum)
                    lngColIns = emTotalCol(i1)(iPNum)

                    PageSetup = oSheet.PageSetup
                    ' FirstPageNumber is computed here but not applied; the PageSetup object is
                    ' released right after.
                    If cPublicVar.m_FlagPageNumSequence = False Then
                        FirstPageNumber = m_ExcelPageNum(i1)
                    Else
                        FirstPageNumber = OffsetPageNumForReportPageStartNum
                    End If
                    cPrintAttr.MRComObject(PageSetup, False)
                    ' FlgStartPage is indexed by sheet number and grows as sheets are reached. An
                    ' entry is True when the page's picture style is not 0; it is later passed to
                    ' MakeBitmapAndPasteAsJpeg.
                    ReDim Preserve FlgStartPage(ReportPageStartNum)

                    If cPageAttribute.GetPicStyle1(iPNum) <> 0 Then                                   '（写真一覧専用用紙以外ならば）
                        FlgStartPage(ReportPageStartNum) = True
                    Else
                        FlgStartPage(ReportPageStartNum) = False
                    End If

                    oTmpWindow = oExcel.ActiveWindow
                    oTmpWindow.View = Excel.XlWindowView.xlPageBreakPreview

                    HBreaks = oSheet.HPageBreaks
                    ' pBreakIndex counts the pages in the run that starts at iPNum and ends at the
                    ' first layout change or at endNum. Example: with iPNum 1, endNum 3 and a
                    ' layout change between pages 2 and 3, the loop exits at 1 and the step below
                    ' makes it 2. With no change it runs to 3, and the step below is skipped
                    ' because 1+3 exceeds 3.
                    pBreakIndex = 0
                    Do
                        If iPNum + pBreakIndex < endNum AndAlso cPageAttribute.IsLayoutDifferent(iPNum + pBreakIndex, iPNum + pBreakIndex + 1) Then
                            Exit Do
                        End If
                        pBreakIndex += 1
                    Loop While iPNum + pBreakIndex <= endNum
                    ' When the loop stops at a layout change, it stops on the run's last page, so
                    ' 1 is added to turn that index into a count. When it runs off the end, it is
                    ' already a count.
                    If iPNum + pBreakIndex <= endNum Then
                        pBreakIndex += 1
                    End If
                    'ヘッダー・タイトル・コメントの無くなり分
                    Do
                        ' RowIns walks the same run as pBreakIndex. It ends as the run length
                        ' minus 1 if a layout change stopped it, or as the full run length if it
                        ' reached endNum. The print area and the iPNum step below depend on that
                        ' difference.
                        If iPNum + RowIns < endNum AndAlso cPageAttribute.IsLayoutDifferent(iPNum + RowIns, iPNum + RowIns + 1) Then
                            Exit Do
                        End If
                        PageBreak = Nothing
                        ' If the sheet has fewer breaks than expected, the exception is swallowed,
                        ' the partly acquired COM objects are released, and the loop moves on to
                        ' the next break.
                        Try
                            ' Only breaks between pages of the run are moved. Horizontal break
                            ' number RowIns+1 goes to the first row of the next page block; for
                            ' example, with 40 rows per page the first break goes to row 41 and
                            ' the second to row 81.
                            If pBreakIndex > RowIns + 1 Then
                                oTmpSheet = oSheet.Cells

                                oRng1 = oTmpSheet(lngRowIns + (lngRowIns * RowIns) + 1, 1)
                                PageBreak = HBreaks(RowIns + 1)
                                PageBreak.Location = oRng1
                                cPrintAttr.MRComObject(oRng1, False)
                                cPrintAttr.MRComObject(oTmpSheet, False)
                                cPrintAttr.MRComObject(PageBreak, False)
                            End If
                        Catch
                            cPrintAttr.MRComObject(oRng1, False)
                            cPrintAttr.MRComObject(oTmpSheet, False)
                            cPrintAttr.MRComObject(PageBreak, False)
                        End Try
                        RowIns += 1
                    Loop While iPNum + RowIns <= endNum
                    ' When at most one break was positioned above, a first break that lies within
                    ' the first page block's rows is dragged off, as long as the sheet has at
                    ' least two breaks.
                    If RowIns <= 1 Then
                        lngRowIns = emTotalRow(i1)(iPNum)                                 'コメント・写真がなくなり分
                        CountOfKeisenPageBreak = CInt(HBreaks.Count)
                        If CountOfKeisenPageBreak >= 2 Then
                            PageBreak = HBreaks(1)
                            oRng1 = PageBreak.Location
                            If lngRowIns >= oRng1.Row Then
                                PageBreak.DragOff(Excel.XlDirection.xlDown, 1)
                            End If
                            cPrintAttr.MRComObject(oRng1, False)
                            cPrintAttr.MRComObject(PageBreak, False)
                        End If
                    End If

                    oTmpWindow.View = Excel.XlWindowView.xlNormalView
                    cPrintAttr.MRComObject(oTmpWindow, False)
                    cPrintAttr.MRComObject(HBreaks, False)

                    oTmpSheet = oSheet.Cells
                    oRng1 = oTmpSheet(1, 1)
                    ' Both branches give rows from 1 to the run length times lngRowIns. Reaching
                    ' endNum leaves RowIns equal to the run length, while a layout change leaves
                    ' it one short, hence the +1. Example: a 2-page run of 40 rows gives A1 down
                    ' to row 80.
                    If iPNum + RowIns > endNum Then
                        oRng2 = oTmpSheet(lngRowIns * RowIns, lngColIns)
                    Else
                        oRng2 = oTmpSheet(lngRowIns * (RowIns + 1), lngColIns)
                    End If
                    oRng3 = oSheet.Range(oRng1, oRng2)

                    PageSetup = oSheet.PageSetup
                    PageSetup.PrintArea = oRng3.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
                    cPrintAttr.MRComObject(PageSetup, False)
                    cPrintAttr.MRComObject(oRng1, False)
                    cPrintAttr.MRComObject(oRng2, False)
                    cPrintAttr.MRComObject(oRng3, False)
                    cPrintAttr.MRComObject(oTmpSheet, False)
                    cPrintAttr.MRComObject(oSheet, False)

                    ' Exactly one sheet is used per run. The later passes rely on the same sheet
                    ' order.
                    ReportPageStartNum += 1

                    ' Counts this group's sheets so that later passes can skip them in one step.
                    arPageNumDicForExcel(i1) += 1
                    ' Together with the For loop's own increment, this moves iPNum to the first
                    ' page after the run. Example: iPNum 1 with RowIns 1 (stopped at a change)
                    ' continues at page 3. With RowIns 3 (reached endNum 3) the next value is 5
                    ' and the loop ends.
                    iPNum += RowIns
                Next

                If cPublicVar.m_FlagPageNumSequence Then
                    If FlgGroupPageNum Then
                        GroupPageNumOffset += endNum
                    End If
                End If
            Next

            'セットされたグループ情報をつかう
            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)

            ' Renders and pastes the page bitmaps before any shapes are drawn; the call above has
            ' already restored the current tab's group data. On failure the workbook is still
            ' saved in its current state and the rest of the work is skipped.
            If MakeBitmapAndPasteAsJpeg(oExcel, oBook, PicTotalKosu, FlgStartPage) = False Then
                Beep()
                cAlbumLayout.m_FlagPrePrint = False
                ReleaseMamezuObjectArrayList()
                frmProgressBar.Hide()

                ExcelFileSave(tmpPath, oSheet, oSheets, oBook, objBooks, oExcel)
                Exit Sub
            End If

            SetExcelSaveText(EnumExcelSaveStageKind.MM_Keisen_Mamezu_AutoShape, "")

            ' Second pass: rewalks the same sheets to draw ruled lines, formatted text and 豆図
            ' shapes.
            ReportPageStartNum = Keisen_Mamezu_AutoShapePageNum + 1

            ' CurrentKeisenPageNum counts every page handled in this pass, across all groups, to
            ' drive the second progress bar against ActualKeisenPageNum.
            CurrentKeisenPageNum = 0
            For i1 = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                If cPublicVar.m_GroupTabOutPut(i1) = False Then
                    Continue For
                End If
                cAlbumMultiShow.AlbumMultiShowSetData(i1)

                ' Group cover sheets get no drawing; they are only skipped.
                If FlgGroupCover Then
                    ReportPageStartNum += 1
                End If

                '全てのグループを表示する
                If FlgGroupPageNum Then
                    startNum = 1
                    endNum = GetGroupPageNum(i1, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                End If

                cPrintFolderEx.GetRealFolderPageSize(CurrentFolderPageSize)

                FlgExcel罫線描画 = cPageAttribute.IsExcel罫線描画()
                FlgRTFExists = cPageAttribute.IsRTFExists()
                Flg豆図Exists = cPageAttribute.Is豆図Exists()
                ' A group is drawn only if it needs ruled lines, formatted text or 豆図. Otherwise
                ' its sheets are skipped in one step by the count recorded in the first pass.
                If FlgExcel罫線描画 Or FlgRTFExists Or Flg豆図Exists Then
                    ' OffsetActualPicNum is the number of pictures on the pages before startNum,
                    ' so picture indexes below continue from there.
                    OffsetActualPicNum = cPageAttribute.GetTotalKosu(startNum - 1)

                    With frmProgressBar
                        .ProgressBar1.Value = 0

                        .ProgressBar1.Refresh()

                        ' The stage message joins one label per active feature with " & " and
                        ' drops a trailing separator before "中" is appended. With only ruled lines
                        ' active, the label is "罫線描画 & ", which becomes "罫線描画中".
                        ProgresStrMsg = String.Empty
                        If FlgExcel罫線描画 Then
                            ProgresStrMsg &= "罫線描画 & "
                        End If
                        If FlgRTFExists Then
                            ProgresStrMsg &= "文字列書式 & "
                        End If

                        If Flg豆図Exists Then
                            ProgresStrMsg &= "豆図図形描画"
                        End If

                        If Right(ProgresStrMsg, 3) = " & " Then
                            ProgresStrMsg = Left(ProgresStrMsg, Len(ProgresStrMsg) - 3)
                        End If

                        ProgresStrMsg &= "中"
                        SetExcelSaveText(EnumExcelSaveStageKind.MM_Keisen_Mamezu_AutoShape, ProgresStrMsg)

                        .lblUnit.Text = "ページ" & ShowGroupNum(i1, TotalGroupNum)
                        .Label1.Text = startNum.ToString & "/" & endNum.ToString
                        .Label1.Refresh()
                        .Refresh()
                    End With

                    ' As in the first pass, iPNum jumps over a whole run per iteration, so each
                    ' iteration draws one sheet.
                    For iPNum = startNum To endNum
                        tatenum = cPageAttribute.GetTateNum(iPNum)
                        yokonum = cPageAttribute.GetYokoNum(iPNum)

                        flgHeader = cPageAttribute.GetFlagHeader(iPNum)
                        flgTitle = cPageAttribute.GetFlagTitle(iPNum)
                        flgComment = cPageAttribute.GetFlagComment(iPNum)
                        flgFooter = cPageAttribute.GetFlagFooter(iPNum)
                        ' HeaderJudgeRow comes from emtmpRows and is used below as the row height
                        ' of one picture cell. commentRows is the extra row count of the comment
                        ' area in layouts 3 and 4.
                        HeaderJudgeRow = emtmpRows(i1)(iPNum)
                        ' tmLayoutStyle is stored 0-based, so adding 1 yields the layout style
                        ' numbers 1 to 4 that the Select Case blocks use.
                        CurrentPageLayoutStyle = cPublicVar.tmPageInfo(iPNum).tmLayoutStyle + 1
                        lngRowIns = emTotalRow(i1)(iPNum)

                        sRow1 = emsTop1(i1)(iPNum)
                        sCol1 = emsLeft1(i1)(iPNum)
                        commentRows = emtmpCommentRows(i1)(iPNum)

                        oSheet = oSheets.Item(ReportPageStartNum)
                        oTmpSheet = oSheet.Cells

                        oSheet.Activate()
                        oRng1 = oSheet.Range("A1")
                        oRng1.Select()

                        cPrintAttr.MRComObject(oRng1, False)

                        ' Setting CutCopyMode to 0 clears any pending copy from earlier work
                        ' before shapes are added.
                        oExcel.CutCopyMode = 0

                        FlagKeisenUnderMamezu = False

                        ' The inner progress bar measures one page's cells, tatenum times yokonum,
                        ' and it is reset for each page.
                        frmProgressBar.ProgressBar1.Maximum = tatenum * yokonum

                        ' TitleColTC and CommentColTC are column offsets added to ColIns and
                        ' YokoColIns. In layout 1 the title uses the comment's offset.
                        mSetPicTCPos.SetColPicColTC(iPNum, iPNum, TitleColTC, CommentColTC)
                        If CurrentPageLayoutStyle = 1 Then
                            TitleColTC = CommentColTC
                        End If

                        rowsComment1 = cAlbum1.GetAlbumRGBColor(cPageAttribute.GetCommentStyleColor(iPNum))

                        ' Drow and Dcol are the first comment row and column on the sheet, and
                        ' RowAbs and ColIns start there and move cell by cell. The next call gives
                        ' the starting title position, which YokoRowIns and YokoColIns track in
                        ' the same way.
                        SetStartRowCol(CurrentPageLayoutStyle, flgHeader, HeaderJudgeRow, flgTitle, Drow, Dcol, 0, sRow1, sCol1)

                        RowAbs = Drow
                        ColIns = Dcol
                        SetStartTitleRowCol(CurrentPageLayoutStyle, flgHeader, HeaderJudgeRow, AlbumTitleRowComment, AlbumTitleColumn, 0, sRow1, sCol1)

                        YokoRowIns = AlbumTitleRowComment
                        YokoColIns = AlbumTitleColumn

                        ' Header and footer text go in column 1 when the page has no left margin
                        ' column (sCol1 = 0), and in column 2 otherwise.
                        If sCol1 = 0 Then
                            HeaderFooterCol = 1
                        Else
                            HeaderFooterCol = 2
                        End If
                        ' Rowcounter tracks the header and footer row on the sheet. It starts at
                        ' row 1 for the first page of the run.
                        Rowcounter = 1

                        RowIns = 0

                        ' Loops over the pages of one run. Each page's block starts lngRowIns rows
                        ' below the previous one, and the loop stops under the same layout-change
                        ' rule as in the first pass.
                        Do            '１頁の行数ループ
                            SetProgressBar2KeisenValue(CurrentKeisenPageNum, ActualKeisenPageNum)
                            CurrentKeisenPageNum += 1

                            frmProgressBar.ProgressBar1.Value = 0
                            frmProgressBar.ProgressBar1.Refresh()

                            ' Whether ruled lines show is read for the page being drawn, iPNum +
                            ' RowIns, not just the run's first page.
                            FlagLayoutKeisenShow = cPageAttribute.GetKeisenShow(iPNum + RowIns)

                            ' Pages with neither RTF content nor comments get no header, cells or
                            ' footer. The Else branch only advances the counters so that later
                            ' pages land in the right block.
                            If cPageAttribute.DoesPageHasRTF(iPNum + RowIns) Or flgComment Then
                                If flgHeader Then
                                    If cPublicVar.RTFHeaderArray(iPNum + RowIns) <> String.Empty Then      'header
                                        cExcelObjectDraw.ExcelRTFHeaderSetting(Rowcounter, HeaderFooterCol, iPNum + RowIns, oSheet)
                                    End If
                                End If

                                ' This moves Rowcounter to the last row of the page block, where
                                ' the footer goes. Example: 40 rows per page puts the header on
                                ' row 1 and the footer on row 40, and the +1 after the footer
                                ' gives row 41 for the next page's header.
                                Rowcounter += lngRowIns - 1

                                CommentFontSize = cPageAttribute.GetCommentFontSize(iPNum + RowIns)
                                ' In step-by-step input mode the comment line height is doubled
                                ' before it is passed to 罫線描画.
                                CommentLineHeight = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(iPNum + RowIns, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                                If cPublicVar.m_FlagStepByStepInput Then
                                    CommentLineHeight *= 2
                                End If
                                ' Cells are visited column by column: j over the yokonum columns,
                                ' then i over the tatenum rows within each column.
                                For j = 0 To yokonum - 1
                                    For i = 0 To tatenum - 1
                                        With frmProgressBar
                                            ProgressBarInc(.ProgressBar1)
                                            .Label1.Text = CStr(iPNum + RowIns) & "/" & CStr(endNum)
                                            .Label1.Refresh()
                                        End With
                                        ' DoEvents keeps the progress form responsive and lets a
                                        ' cancel request set m_FlagBreak. On cancel, the group
                                        ' data is restored and the partly drawn workbook is saved
                                        ' before the routine returns.
                                        System.Windows.Forms.Application.DoEvents()

                                        If cPublicVar.m_FlagBreak = True Then
                                            Beep()
                                            cAlbumLayout.m_FlagPrePrint = False

                                            ReleaseMamezuObjectArrayList()
                                            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)

                                            frmProgressBar.Hide()

                                            ExcelFileSave(tmpPath, oSheet, oSheets, oBook, objBooks, oExcel)
                                            Exit Sub
                                        End If

                                        ' CommentRow is the row just below the comment area's top.
                                        ' In layouts 3 and 4 it adds commentRows instead of
                                        ' HeaderJudgeRow.
                                        Select Case CurrentPageLayoutStyle
                                            Case 1, 2
                                                CommentRow = RowAbs + HeaderJudgeRow
                                            Case 3, 4
                                                CommentRow = RowAbs + commentRows
                                        End Select

                                        ' The picture index follows the storage order. With
                                        ' FlagTYArray, pictures run down each column first:
                                        ' tatenum 3, yokonum 2, i 1, j 1, offset 0 gives 1*3+1+1 =
                                        ' 5. Otherwise they run across each row first, which gives
                                        ' 1*2+1+1 = 4.
                                        If cPublicVar.FlagTYArray Then
                                            iPicCol = j * tatenum + i + 1 + OffsetActualPicNum
                                        Else
                                            iPicCol = i * yokonum + j + 1 + OffsetActualPicNum
                                        End If

                                        ' The title is written when it has RTF text or when
                                        ' cAlbum1 reports a round-number title.
                                        If flgTitle Then                         'タイトル
                                            If cPublicVar.RTFTitleArray(iPicCol) <> String.Empty Or cAlbum1.IsTitleRoundNumber(iPicCol) Then
                                                cExcelObjectDraw.ExcelRTFTitleSetting(YokoRowIns, YokoColIns + TitleColTC, iPicCol, oSheet, oBook, MSOVersion)
                                            End If
                                        End If

                                        If flgComment Then
                                            If cPublicVar.RTFCommentArray(iPicCol) <> String.Empty Then
                                                cExcelObjectDraw.ExcelRTFCommentSetting(RowAbs, ColIns + CommentColTC, iPicCol, oSheet)
                                            End If
                                            FlagIsPicExists = False
                                            FlgKeisenUnderMamezu = False

                                            ' A 豆図 is handled only when the page shows 豆図 and this
                                            ' picture has a 豆図 entry. Its overlap with the comment
                                            ' cell is worked out only when the comment area
                                            ' measures at least 30 by 30.
                                            If cPageAttribute.GetMamezuShow(cPageAttribute.GetPicPageNum(iPicCol)) And cAlbumMamezuArray.MamezuPicArray(iPicCol) <> String.Empty Then
                                                cAlbumLayout.GetAlbumCommentSize(iPNum + RowIns, AlbumCommentSize, CurrentFolderPageSize, False)
                                                If AlbumCommentSize.Width >= 30 And AlbumCommentSize.Height >= 30 Then

                                                    IntersectedMamezuRCSize = GetIntersectedMamezuSize(RowAbs, ColIns + CommentColTC, CommentRow, ColIns + CommentColTC, iPicCol, iPNum + RowIns, MSOVersion, oSheet, oBook, oExcel, AdjustedOverlappedRCSize)
                                                    FlagIsPicExists = True
                                                    ' s3 is the total width of the columns left of the
                                                    ' comment column, and 0 when the comment sits in
                                                    ' column 1. s2 is the comment column's own width.
                                                    ' Together they place the comment cell for the
                                                    ' visibility check.
                                                    If ColIns + CommentColTC = 1 Then
                                                        s3 = 0.0#
                                                    Else
                                                        oRng1 = oTmpSheet(1, 1)
                                                        oRng2 = oTmpSheet(1, ColIns - 1 + CommentColTC)
                                                        oRng3 = oSheet.Range(oRng1, oRng2)
                                                        s3 = oRng3.Width

                                                        cPrintAttr.MRComObject(oRng1, False)
                                                        cPrintAttr.MRComObject(oRng2, False)
                                                        cPrintAttr.MRComObject(oRng3, False)
                                                    End If
                                                    oRng1 = oTmpSheet(1, ColIns + CommentColTC)
                                                    s2 = oRng1.Width
                                                    cPrintAttr.MRComObject(oRng1, False)

                                                    ' FlgKeisenUnderMamezu is True when the ruled lines
                                                    ' under the 豆図 are not visible. It is passed to
                                                    ' 罫線描画, which is called next for every cell, with or
                                                    ' without a 豆図.
                                                    FlgKeisenUnderMamezu = Not cPrintAttr.IsKeisenUnderMamezuVisibleForExcelSave(iPicCol, s3, s2, IntersectedMamezuRCSize)

                                                End If
                                            End If
                                        End If

                                        罫線描画(oExcel, oSheet, oTmpSheet, ColIns, RowAbs, CommentRow, CommentLineHeight, CommentColTC, iPicCol, flgComment, FlagLayoutKeisenShow, FlgKeisenUnderMamezu, IntersectedMamezuRCSize, MSOVersion)
                                        ' The 豆図 shape is drawn after the ruled lines and only
                                        ' when FlagIsPicExists was set above, which means the size
                                        ' check passed for this cell.
                                        If flgComment Then
                                            If cPageAttribute.GetMamezuShow(cPageAttribute.GetPicPageNum(iPicCol)) And cAlbumMamezuArray.MamezuPicArray(iPicCol) <> String.Empty Then
                                                If FlagIsPicExists Then
                                                    cPrintAttr.GetMamezuMeasureSize(iPNum + RowIns, AlbumCommentSize.Width, AlbumCommentSize.Height, OverlappedRCSize)
                                                    ' The scale is the placed size over the measured
                                                    ' size, times ExcelRowFactor. Example: a placed
                                                    ' width of 60, a measured width of 120 and a factor
                                                    ' of 1 give MamezuAdjustScaleX = 0.5. The values are
                                                    ' left in these shared variables, presumably for the
                                                    ' drawing call that follows.
                                                    MamezuAdjustScaleX = AdjustedOverlappedRCSize.sWidth * ExcelRowFactor / OverlappedRCSize.sWidth
                                                    MamezuAdjustScaleY = AdjustedOverlappedRCSize.sheight * ExcelRowFactor / OverlappedRCSize.sheight

                                                    ' The first argument 1 selects the 豆図 object kind.
                                                    ' The last pass uses 0 for the main picture objects.
                                                    cExcelObjectDraw.Excelオブジェクト描画(1, iPicCol, AdjustedOverlappedRCSize.sLeft, AdjustedOverlappedRCSize.sTop_Renamed, AdjustedOverlappedRCSize.sWidth, AdjustedOverlappedRCSize.sheight, MSOVersion, oBook)
                                                End If
                                            End If
                                        End If

                                        ' Moves RowAbs down one cell. Layouts 1 and 2 step by
                                        ' HeaderJudgeRow plus 4 with a title or plus 2 without.
                                        ' Layouts 3 and 4 also add commentRows: HeaderJudgeRow 5
                                        ' and commentRows 3 with a title give 5+3+6 = 14 rows.
                                        Select Case CurrentPageLayoutStyle
                                            Case 1, 2
                                                If flgTitle Then
                                                    RowAbs = RowAbs + HeaderJudgeRow + 4
                                                Else
                                                    RowAbs = RowAbs + HeaderJudgeRow + 2
                                                End If

                                            Case 3, 4
                                                If flgTitle Then
                                                    RowAbs = RowAbs + commentRows + HeaderJudgeRow + 6
                                                Else
                                                    RowAbs = RowAbs + commentRows + HeaderJudgeRow + 4
                                                End If
                                        End Select

                                        ' The title row steps by the same cell height. In layouts
                                        ' 3 and 4 the choice between +6 and +4 follows flgComment,
                                        ' not flgTitle.
                                        Select Case CurrentPageLayoutStyle
                                            Case 1, 2
                                                YokoRowIns = YokoRowIns + HeaderJudgeRow + 4
                                            Case 3, 4
                                                If flgComment Then
                                                    YokoRowIns = YokoRowIns + commentRows + HeaderJudgeRow + 6
                                                Else
                                                    YokoRowIns = YokoRowIns + commentRows + HeaderJudgeRow + 4
                                                End If
                                        End Select
                                    Next
                                    ' After a column of cells, both column trackers move right by
                                    ' 4 columns in layouts 1 and 2 and by 2 in layouts 3 and 4.
                                    ' The rows return to the top of the current page block, which
                                    ' is the start row plus RowIns times lngRowIns.
                                    Select Case CurrentPageLayoutStyle
                                        Case 1, 2
                                            ColIns = ColIns + 4
                                            YokoColIns = YokoColIns + 4
                                        Case 3, 4
                                            ColIns = ColIns + 2
                                            YokoColIns = YokoColIns + 2
                                    End Select

                                    RowAbs = Drow + RowIns * lngRowIns

                                    YokoRowIns = AlbumTitleRowComment + RowIns * lngRowIns
                                Next        'For j = 0 To yokonum - 1

                                ' Picture numbering continues on the next page after this page's
                                ' tatenum times yokonum cells.
                                OffsetActualPicNum += tatenum * yokonum
                                ColIns = Dcol
                                ' After the last column, RowAbs is still at the top of this page
                                ' block, so adding lngRowIns moves it to the top of the next
                                ' page's block. ColIns and YokoColIns return to the first column.
                                RowAbs = RowAbs + lngRowIns
                                YokoColIns = AlbumTitleColumn
                                YokoRowIns = YokoRowIns + lngRowIns

                                If flgFooter Then
                                    If cPublicVar.RTFFooterArray(iPNum + RowIns) <> String.Empty Then      'Footer1
                                        cExcelObjectDraw.ExcelRTFFooterSetting(Rowcounter, HeaderFooterCol, iPNum + RowIns, oSheet)
                                    End If
                                End If

                                ' The footer stayed on the block's last row; one more row is the
                                ' next page's header row.
                                Rowcounter = Rowcounter + 1

                                ' The run ends before the next page if its layout differs. RowIns
                                ' is then left unincremented, matching the first pass's sheet
                                ' boundaries.
                                If iPNum + RowIns < endNum AndAlso cPageAttribute.IsLayoutDifferent(iPNum + RowIns, iPNum + RowIns + 1) Then
                                    Exit Do
                                End If
                            Else
                                ' A page skipped for lack of RTF and comments still uses up its
                                ' pictures and its lngRowIns rows. Without this, later pages in
                                ' the run would be drawn at the wrong indexes and rows.
                                OffsetActualPicNum += tatenum * yokonum
                                RowAbs = RowAbs + lngRowIns
                                YokoRowIns = YokoRowIns + lngRowIns
                                Rowcounter = Rowcounter + lngRowIns
                                If iPNum + RowIns < endNum AndAlso cPageAttribute.IsLayoutDifferent(iPNum + RowIns, iPNum + RowIns + 1) Then
                                    Exit Do
                                End If
                            End If
                            RowIns += 1             '１行分の処理が終わってカウンターを一つ増やす
                        Loop While iPNum + RowIns <= endNum

                        ' One sheet per run, in the same order as the first pass.
                        ReportPageStartNum += 1             '１ページ分の処理が終わってカウンターを一つ増やす

                        ' Skips the rest of the run, as in the first pass. The For loop then adds
                        ' 1.
                        iPNum += RowIns

                        ' Selecting A1 before moving on leaves each sheet's selection at its
                        ' top-left.
                        oRng1 = oSheet.Range("A1")
                        oRng1.Select()

                        cPrintAttr.MRComObject(oRng1, False)
                        cPrintAttr.MRComObject(oTmpSheet, False)
                        cPrintAttr.MRComObject(oSheet, False)
                    Next
                Else
                    ' Skips this group's sheets when it has nothing to draw, using the count
                    ' recorded in the first pass.
                    ReportPageStartNum += arPageNumDicForExcel(i1)
                End If
            Next

            SetExcelSaveText(EnumExcelSaveStageKind.MM_MainPicAutoShape, "")

            ' With no picture objects, the progress form is cleared to a neutral 0 of 100 state so
            ' that the last pass shows no stale counts.
            If TotalObjectDrawPicNum > 0 Then
                With frmProgressBar
                    .Label1.Text = "1/" & TotalObjectDrawPicNum
                    .Label1.Refresh()

                    .ProgressBar1.Maximum = TotalObjectDrawPicNum
                    .ProgressBar1.Value = 0
                    .ProgressBar1.Refresh()
                End With
            Else
                With frmProgressBar
                    .Label1.Text = String.Empty
                    .Label1.Refresh()

                    .lblUnit.Text = String.Empty
                    .lblUnit.Refresh()

                    .ProgressBar1.Maximum = 100
                    .ProgressBar1.Value = 0
                    .ProgressBar1.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                End With
            End If

            ' run counts the picture objects drawn across all groups and drives the second
            ' progress bar against TotalObjectDrawPicNum.
            run = 0

            ' Third pass: rewalks the same sheets to place the main picture objects.
            ReportPageStartNum = Keisen_Mamezu_AutoShapePageNum + 1
            For i1 = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                If cPublicVar.m_GroupTabOutPut(i1) = False Then
                    Continue For
                End If

                cAlbumMultiShow.AlbumMultiShowSetData(i1)

                If FlgGroupCover Then
                    ReportPageStartNum += 1
                End If

                '全てのグループを表示する
                If FlgGroupPageNum Then
                    startNum = 1
                    endNum = GetGroupPageNum(i1, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                End If

                ' When TotalObjectDrawPicNum is 0, the group's sheets are skipped in one step.
                ' OffsetActualPicNum is reset to the pictures before startNum for each group, as
                ' in the second pass.
                If TotalObjectDrawPicNum <> 0 Then
                    SetExcelSaveText(EnumExcelSaveStageKind.MM_MainPicAutoShape, "")
                    OffsetActualPicNum = cPageAttribute.GetTotalKosu(startNum - 1)
                    With frmProgressBar
                        .lblUnit.Text = "枚数" & ShowGroupNum(i1, TotalGroupNum)
                        .lblUnit.Refresh()
                    End With
                    System.Windows.Forms.Application.DoEvents()

                    ' Per-page values are read as in the second pass, and iPNum again jumps over
                    ' whole runs.
                    For iPNum = startNum To endNum
                        tatenum = cPageAttribute.GetTateNum(iPNum)
                        yokonum = cPageAttribute.GetYokoNum(iPNum)
                        flgHeader = cPageAttribute.GetFlagHeader(iPNum)
                        flgTitle = cPageAttribute.GetFlagTitle(iPNum)
                        flgComment = cPageAttribute.GetFlagComment(iPNum)
                        flgFooter = cPageAttribute.GetFlagFooter(iPNum)
                        HeaderJudgeRow = emtmpRows(i1)(iPNum)
                        CurrentPageLayoutStyle = cPublicVar.tmPageInfo(iPNum).tmLayoutStyle + 1
                        lngRowIns = emTotalRow(i1)(iPNum)
                        sRow1 = emsTop1(i1)(iPNum)
                        sCol1 = emsLeft1(i1)(iPNum)
                        commentRows = emtmpCommentRows(i1)(iPNum)
                        oSheet = oSheets.Item(ReportPageStartNum)
                        oTmpSheet = oSheet.Cells

                        oSheet.Activate()
                        oRng1 = oSheet.Range("A1")
                        oRng1.Select()

                        cPrintAttr.MRComObject(oRng1, False)

                        ' PanelRowsCol is the first row of the picture panel: 1 at the top, 2 with
                        ' a top margin, 3 with a header, and 2 rows more in layouts 2 and 3 when a
                        ' title is shown. ColumnsMaxPrintWidth is the first column: 1, or 2 when
                        ' there is a left margin column (sCol1 not 0).
                        Select Case CurrentPageLayoutStyle
                            Case 1
                                If flgHeader Then
                                    PanelRowsCol = 3
                                ElseIf sRow1 = 0 Then
                                    PanelRowsCol = 1
                                Else
                                    PanelRowsCol = 2
                                End If
                                If sCol1 = 0 Then
                                    ColumnsMaxPrintWidth = 1
                                Else
                                    ColumnsMaxPrintWidth = 2
                                End If
                            Case 2
                                If flgHeader Then
                                    If flgTitle Then
                                        PanelRowsCol = 5
                                    Else
                                        PanelRowsCol = 3
                                    End If
                                ElseIf sRow1 = 0 Then
                                    If flgTitle Then
                                        PanelRowsCol = 3
                                    Else
                                        PanelRowsCol = 1
                                    End If
                                ElseIf flgTitle Then
                                    PanelRowsCol = 4
                                Else
                                    PanelRowsCol = 2
                                End If
                                If sCol1 = 0 Then
                                    ColumnsMaxPrintWidth = 1
                                Else
                                    ColumnsMaxPrintWidth = 2
                                End If
                            Case 3
                                If flgHeader Then
                                    If flgTitle Then
                                        PanelRowsCol = 5
                                    Else
                                        PanelRowsCol = 3
                                    End If
                                ElseIf sRow1 = 0 Then
                                    If flgTitle Then
                                        PanelRowsCol = 3
                                    Else
                                        PanelRowsCol = 1
                                    End If
                                ElseIf flgTitle Then
                                    PanelRowsCol = 4
                                Else
                                    PanelRowsCol = 2
                                End If
                                If sCol1 = 0 Then
                                    ColumnsMaxPrintWidth = 1
                                Else
                                    ColumnsMaxPrintWidth = 2
                                End If
                            Case 4
                                If flgHeader Then
                                    PanelRowsCol = 3
                                ElseIf sRow1 = 0 Then
                                    PanelRowsCol = 1
                                Else
                                    PanelRowsCol = 2
                                End If
                                If sCol1 = 0 Then
                                    ColumnsMaxPrintWidth = 1
                                Else
                                    ColumnsMaxPrintWidth = 2
                                End If
                        End Select

                        ' Unlike the second pass, this pass does not replace TitleColTC with
                        ' CommentColTC for layout 1.
                        mSetPicTCPos.SetColPicColTC(iPNum, iPNum, TitleColTC, CommentColTC)

                        ' JLength is fixed at 1, so each picture spans one column.
                        JLength = 1

                        ' YokoMaxRowStep is the picture's height in rows: HeaderJudgeRow plus 1,
                        ' or plus 3 in layout 1 with a title. Example: HeaderJudgeRow 5 with a
                        ' title in layout 1 gives 8 rows.
                        Select Case CurrentPageLayoutStyle
                            Case 1
                                If flgTitle Then
                                    YokoMaxRowStep = HeaderJudgeRow + 3
                                Else
                                    YokoMaxRowStep = HeaderJudgeRow + 1
                                End If
                            Case 2, 3, 4
                                YokoMaxRowStep = HeaderJudgeRow + 1
                        End Select

                        ' RowAbs and ColIns are the top-left cell of the current picture and start
                        ' at the panel origin.
                        RowAbs = PanelRowsCol
                        ColIns = ColumnsMaxPrintWidth

                        RowIns = 0

                        Do        '１頁の行数ループ
                            ' Both branches visit the same cells and compute the same indexes as
                            ' the second pass. The column-first branch steps rows inside the inner
                            ' loop, while the row-first branch steps columns there.
                            If cPublicVar.FlagTYArray = True Then

                                For j = 0 To yokonum - 1
                                    For i = 0 To tatenum - 1
                                        iPicCol = j * tatenum + i + 1 + OffsetActualPicNum

                                        ' Only cells that have an object advance the progress
                                        ' bars, so the label reads drawn objects out of
                                        ' TotalObjectDrawPicNum. The cancel check and the
                                        ' placement below run for every cell.
                                        If cAlbumObjectDraw.IsObjectExists(0, iPicCol) Then
                                            With frmProgressBar
                                                ProgressBarInc(.ProgressBar1)
                                                .Label1.Text = CStr(.ProgressBar1.Value) & "/" & CStr(TotalObjectDrawPicNum)
                                                .Label1.Refresh()

                                                run = run + 1

                                                SetProgressBar2PicObjectValue(run, TotalObjectDrawPicNum)

                                            End With
                                        End If
                                        System.Windows.Forms.Application.DoEvents()

                                        If cPublicVar.m_FlagBreak = True Then
                                            Beep()
                                            cAlbumLayout.m_FlagPrePrint = False

                                            ReleaseMamezuObjectArrayList()
                                            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)

                                            frmProgressBar.Hide()

                                            ExcelFileSave(tmpPath, oSheet, oSheets, oBook, objBooks, oExcel)
                                            Exit Sub

                                        End If
                                        With oSheet
                                            ' sLeft is the total width of the columns left of the
                                            ' picture column, and 0 for column 1. The picture
                                            ' column is ColIns plus TitleColTC.
                                            If ColIns + TitleColTC = 1 Then
                                                sLeft = 0.0#
                                            Else
                                                oRng1 = oTmpSheet(1, 1)
                                                oRng2 = oTmpSheet(1, ColIns - 1 + TitleColTC)
                                                oRng3 = .Range(oRng1, oRng2)

                                                sLeft = oRng3.Width
                                                cPrintAttr.MRComObject(oRng1, False)
                                                cPrintAttr.MRComObject(oRng2, False)
                                                cPrintAttr.MRComObject(oRng3, False)
                                            End If
                                            ' sTop is 0 for row 1 and otherwise comes from
                                            ' GetTotalRowHeight for RowAbs.
                                            If RowAbs = 1 Then
                                                [sTop] = 0
                                            Else
                                                [sTop] = GetTotalRowHeight(RowAbs, oSheet)
                                            End If
                                            ' The width and height are always measured at the
                                            ' panel's first column and first rows, not at the
                                            ' current cell, so every picture on the page gets the
                                            ' same size.
                                            oRng1 = oTmpSheet(1, ColumnsMaxPrintWidth + JLength - 1 + TitleColTC)
                                            sWidth = oRng1.Width
                                            cPrintAttr.MRComObject(oRng1, False)

                                            oRng1 = oTmpSheet(PanelRowsCol, 1)
                                            oRng2 = oTmpSheet(PanelRowsCol + YokoMaxRowStep - 1, 1)
                                            oRng3 = .Range(oRng1, oRng2)

                                            sheight = oRng3.Height
                                            cPrintAttr.MRComObject(oRng1, False)
                                            cPrintAttr.MRComObject(oRng2, False)
                                            cPrintAttr.MRComObject(oRng3, False)
                                        End With

                                        ' Kind 0 draws the main picture object, placed at sLeft
                                        ' and sTop and sized to sWidth by sheight in points.
                                        cExcelObjectDraw.Excelオブジェクト描画(0, iPicCol, sLeft, [sTop], sWidth, sheight, MSOVersion, oBook)

                                        ' Steps one cell down. Unlike the second pass, layouts 3
                                        ' and 4 add commentRows only when comments are shown:
                                        ' HeaderJudgeRow 5, commentRows 3, title and comment give
                                        ' 5+3+6 = 14 rows, and title only gives 9.
                                        Select Case CurrentPageLayoutStyle
                                            Case 1, 2
                                                If flgTitle Then
                                                    RowAbs = RowAbs + HeaderJudgeRow + 4
                                                Else
                                                    RowAbs = RowAbs + HeaderJudgeRow + 2
                                                End If
                                            Case 3, 4
                                                If flgTitle Then
                                                    If flgComment Then
                                                        RowAbs = RowAbs + commentRows + HeaderJudgeRow + 6
                                                    Else
                                                        RowAbs = RowAbs + HeaderJudgeRow + 4
                                                    End If
                                                ElseIf flgComment Then
                                                    RowAbs = RowAbs + HeaderJudgeRow + commentRows + 4
                                                Else
                                                    RowAbs = RowAbs + HeaderJudgeRow + 2
                                                End If
                                        End Select
                                    Next

                                    ' After a column, the next picture column starts 4 columns to
                                    ' the right in layouts 1 and 2 and 2 columns to the right in
                                    ' layouts 3 and 4. Rows return to the top of this page block.
                                    Select Case CurrentPageLayoutStyle
                                        Case 1, 2
                                            ColIns += 4
                                        Case 3, 4
                                            ColIns += 2
                                    End Select
                                    RowAbs = PanelRowsCol + RowIns * lngRowIns
                                Next

                                ' After the last column, the next page's pictures start lngRowIns
                                ' rows lower, back at the first column.
                                ColIns = ColumnsMaxPrintWidth
                                RowAbs = RowAbs + lngRowIns
                            Else
                                For i = 0 To tatenum - 1
                                    For j = 0 To yokonum - 1
                                        ' Row-first order: with yokonum 2, cell i 1, j 0 and
                                        ' offset 0 the index is 1*2+0+1 = 3.
                                        iPicCol = i * yokonum + j + 1 + OffsetActualPicNum

                                        If cAlbumObjectDraw.IsObjectExists(0, iPicCol) Then
                                            With frmProgressBar
                                                ProgressBarInc(.ProgressBar1)
                                                .Label1.Text = CStr(.ProgressBar1.Value) & "/" & CStr(TotalObjectDrawPicNum)
                                                .Label1.Refresh()

                                                run = run + 1
                                                SetProgressBar2PicObjectValue(run, TotalObjectDrawPicNum)

                                            End With
                                        End If
                                        System.Windows.Forms.Application.DoEvents()

                                        If cPublicVar.m_FlagBreak = True Then
                                            Beep()
                                            cAlbumLayout.m_FlagPrePrint = False

                                            ReleaseMamezuObjectArrayList()
                                            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)

                                            frmProgressBar.Hide()

                                            ExcelFileSave(tmpPath, oSheet, oSheets, oBook, objBooks, oExcel)
                                            Exit Sub

                                        End If
                                        With oSheet
                                            If ColIns + TitleColTC = 1 Then
                                                sLeft = 0.0#
                                            Else
                                                oRng1 = oTmpSheet(1, 1)
                                                oRng2 = oTmpSheet(1, ColIns - 1 + TitleColTC)
                                                oRng3 = .Range(oRng1, oRng2)

                                                sLeft = oRng3.Width

                                                cPrintAttr.MRComObject(oRng1, False)
                                                cPrintAttr.MRComObject(oRng2, False)
                                                cPrintAttr.MRComObject(oRng3, False)
                                            End If
                                            If RowAbs = 1 Then
                                                [sTop] = 0
                                            Else
                                                [sTop] = GetTotalRowHeight(RowAbs, oSheet)
                                            End If

                                            oRng1 = oTmpSheet(1, ColumnsMaxPrintWidth + JLength - 1 + TitleColTC)
                                            sWidth = oRng1.Width
                                            cPrintAttr.MRComObject(oRng1, False)

                                            oRng1 = oTmpSheet(PanelRowsCol, 1)
                                            oRng2 = oTmpSheet(PanelRowsCol + YokoMaxRowStep - 1, 1)
                                            oRng3 = .Range(oRng1, oRng2)

                                            sheight = oRng3.Height
                                            cPrintAttr.MRComObject(oRng1, False)
                                            cPrintAttr.MRComObject(oRng2, False)
                                            cPrintAttr.MRComObject(oRng3, False)
                                        End With

                                        cExcelObjectDraw.Excelオブジェクト描画(0, iPicCol, sLeft, [sTop], sWidth, sheight, MSOVersion, oBook)

                                        ' In row-first order the column step happens after each
                                        ' picture, and the row step after each full row of yokonum
                                        ' pictures.
                                        Select Case CurrentPageLayoutStyle
                                            Case 1, 2
                                                ColIns += 4
                                            Case 3, 4
                                                ColIns += 2
                                        End Select
                                    Next
                                    ColIns = ColumnsMaxPrintWidth
                                    Select Case CurrentPageLayoutStyle
                                        Case 1, 2
                                            If flgTitle Then
                                                RowAbs = RowAbs + HeaderJudgeRow + 4
                                            Else
                                                RowAbs = RowAbs + HeaderJudgeRow + 2
                                            End If
                                        Case 3, 4
                                            If flgTitle Then
                                                If flgComment Then
                                                    RowAbs = RowAbs + commentRows + HeaderJudgeRow + 6
                                                Else
                                                    RowAbs = RowAbs + HeaderJudgeRow + 4
                                                End If
                                            ElseIf flgComment Then
                                                RowAbs = RowAbs + HeaderJudgeRow + commentRows + 4
                                            Else
                                                RowAbs = RowAbs + HeaderJudgeRow + 2
                                            End If
                                    End Select
                                Next

                                ' RowAbs is recomputed from the block origin rather than from the
                                ' accumulated row steps, so the next page starts exactly lngRowIns
                                ' rows below this block's top.
                                ColIns = ColumnsMaxPrintWidth
                                RowAbs = PanelRowsCol + RowIns * lngRowIns
                                RowAbs = RowAbs + lngRowIns

                            End If
                            ' Picture numbering continues on the next page of the run after this
                            ' page's cells.
                            OffsetActualPicNum += tatenum * yokonum

                            ' Same run boundary as the earlier passes, so each sheet holds exactly
                            ' the pages paginated and drawn for it before.
                            If iPNum + RowIns < endNum AndAlso cPageAttribute.IsLayoutDifferent(iPNum + RowIns, iPNum + RowIns + 1) Then
                                Exit Do
                            End If
                            RowIns += 1             '１行分の処理が終わってカウンターを一つ増やす

                        Loop While iPNum + RowIns <= endNum

                        ' Advances to the next run's sheet; iPNum then skips the rest of this run.
                        ReportPageStartNum += 1             '１ページ分の処理が終わってカウンターを一つ増やす

                        iPNum += RowIns

                        oRng1 = oSheet.Range("A1")
                        oRng1.Select()

                        cPrintAttr.MRComObject(oRng1, False)
                        cPrintAttr.MRComObject(oTmpSheet, False)
                        cPrintAttr.MRComObject(oSheet, False)

                    Next
                Else
                    ' Skips all of this group's sheets when there are no picture objects to draw.
                    ReportPageStartNum += arPageNumDicForExcel(i1)
                End If

                cPrintAttr.MRComObject(oSheet, False)

            Next

            ' Restores the group data of the tab currently shown in the application, since each
            ' pass left the last output group loaded.
            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)

            ' Screen updating is turned back on before every sheet is activated and its A1 cell
            ' selected, which leaves the saved workbook open at the top-left of sheet 1.
            oExcel.ScreenUpdating = True

            For iPNum = 1 To oSheets.Count
                oSheet = oSheets.Item(iPNum)
                oSheet.Activate()
                oRng1 = oSheet.Range("A1")
                oRng1.Select()
                cPrintAttr.MRComObject(oRng1, False)
                cPrintAttr.MRComObject(oSheet, False)
            Next

            oSheet = oSheets.Item(1)

            oSheet.Activate()
            oRng1 = oSheet.Range("A1")
            oRng1.Select()
            cPrintAttr.MRComObject(oRng1, False)
            cPrintAttr.MRComObject(oSheet, False)

            ' Frees the collected 豆図 objects before the save. FlagGetSizeInfo is cleared so that
            ' an exception from the save itself skips the Catch cleanup.
            ReleaseMamezuObjectArrayList()

            FlagGetSizeInfo = False

            ' ExcelFileSave is the single normal exit. It is also used by the cancel and
            ' bitmap-failure exits above.
            ExcelFileSave(tmpPath, oSheet, oSheets, oBook, objBooks, oExcel)

        Catch ex As Exception
            ' Cleanup here runs only for failures before the final save. It releases the COM
            ' references still held, closes the workbook without saving and quits Excel.
            If FlagGetSizeInfo Then
                ReleaseMamezuObjectArrayList()
                frmProgressBar.Close()
                cPrintAttr.MRComObject(oRng1, False)
                cPrintAttr.MRComObject(oRng2, False)
                cPrintAttr.MRComObject(oTmpSheet, False)
                cPrintAttr.MRComObject(oSheet, False)
                cPrintAttr.MRComObject(oSheets, False)

                If oBook IsNot Nothing Then
                    oBook.Close(False)
                End If
                cPrintAttr.MRComObject(oBook, False)
                cPrintAttr.MRComObject(objBooks, False)

                oExcel.Quit()
                cPrintAttr.MRComObject(oExcel, False)
            End If

            ' The current tab's group data is restored on every failure, whether or not the
            ' cleanup ran, before the warning shows the exception message.
            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
            MessageBox.Show("Excel保存に失敗しました。" & vbCrLf & ex.Message, "Excel出力", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try
    End Sub

End Module
