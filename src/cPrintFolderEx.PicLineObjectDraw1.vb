#Region "Imports"
Imports Excel = Microsoft.Office.Interop.Excel
#End Region

Partial Module cPrintFolderEx
#Region "Excel"
#Region "袋とじ"
    ''' <summary>
    ''' Builds the bound-spread (袋とじ) Excel output by walking the same worksheets in several passes.
    ''' The first pass sets page breaks and print areas, then MakeBitmapAndPasteAsJpeg runs, then
    ''' the grid, rich text and sketch pass runs, and last the picture object pass. Every pass
    ''' restarts the sheet index at coverKosu + 1 and skips sheets by the same rules, so a change to
    ''' how one pass advances startTotalKosu has to be made in all of them.
    ''' </summary>
    Public Sub 画像罫線オブジェクト描画1For袋とじ(ByVal CP As cPrinterSetting.vbReportOutPut, _
                                            ByVal tmpPath As String, _
                                            ByVal startNum As Integer, _
                                            ByVal endNum As Integer, _
                                            ByVal PicTotalKosu As Integer, _
                                            ByVal TotalObjectDrawPicNum As Integer)
        ' tateKosu and yokoKosu are the picture counts of a page, read per page from
        ' cPageAttribute. The j loops run tateKosu times and move xL down; the i loops run
        ' yokoKosu times and move yL across. xL and yL are the current picture's row and column.
        ' xHLP and yHLP hold the block or half origin that xL and yL return to after each column
        ' or half.
        Dim yokoKosu As Integer, tateKosu As Integer, _
            xL As Integer, yL As Integer, xHLP As Integer, yHLP As Integer
        ' ii counts the blocks already placed on the current sheet and multiplies TotalRow in
        ' every row offset. ii1 and jj1 walk the two halves of a pair. i and j walk picture
        ' columns and rows, and kc walks all sheets at the end.
        Dim ii As Integer, i As Integer, j As Integer, ii1 As Integer, jj1 As Integer, kc As Integer 'ループ用カウンタ
        ' pageLP drives the per-sheet loops and indexes the per-group em tables and the progress
        ' label. curPage is the page whose attributes are read. layoutPage and numP are used only
        ' by the block count of the first pass, and startNum1 keeps the sheet's first page for
        ' that pass's FlagTY lookup.
        Dim pageLP As Integer, curPage As Integer, layoutPage As Integer, startNum1 As Integer, numP As Integer
        ' Per-page switches, read again for curPage at the top of every sheet in the grid and
        ' object passes. They choose whether headers, titles, comments and footers are drawn and
        ' which row steps apply.
        Dim FlagHeader As Boolean, FlagFooter As Boolean, FlagComment As Boolean, FlagTitle As Boolean
        ' Zero puts the two pages of a pair side by side; any other value stacks them. The break
        ' moves, the half split, Number and the one-column shifts in roll save all branch on it.
        Dim FlagTY As Integer
        ' True when several groups are output. Each group then numbers its pages from 1 and gets
        ' its own adjusted endNum, in every pass.
        Dim FlagMulti As Boolean
        ' tmpRows and tpCommRows come from the em tables and feed the row steps and emRow1.
        ' tmpCols is the column layout, 1 to 4, and every Select Case below branches on it.
        Dim tmpRows As Integer, tmpCols As Integer, tpCommRows As Integer
        ' TotalRow and TotalCol are one block's size in rows and columns. TotalRow is also the
        ' stride between blocks stacked on a sheet and the unit of the print area. TotalRow1 is
        ' the height of one half when the halves are stacked, or all of TotalRow when they sit
        ' side by side.
        Dim TotalRow As Integer, TotalCol As Integer, TotalRow1 As Integer
        ' Loop bounds for the half loops. Exactly one of them is 1, so the nested For ii1 and For
        ' jj1 run two halves in total, never four.
        Dim YokoKosu1 As Integer, TateKosu1 As Integer
        ' Page count returned by GetAdjustedTotalPageNum. The group's endNum is rebuilt from it in
        ' every pass, so all passes loop over the same pages.
        Dim adjustedPageNum As Integer

        ' Top and left margin values from the em tables. A value of zero picks the smaller start
        ' row or column in tpHP, YH and cntr3.
        Dim tateSP As Single, yokoSP As Single
        ' The Excel version as a number. It is compared with 14 for the decorative frame and
        ' passed on to the title, sketch and object drawing calls.
        Dim Version As Single
        Dim GazouTouhyouBai As Single    '画像全体（採用＆カット採用）倍率

        ' Start row and column of the comment grid for the current page, as given to
        ' SetStartRowCol. xL, yL and xHLP start from them in the grid pass.
        Dim stRows As Integer, stCols As Integer
        ' Start row and column for titles, as given to SetStartTitleRowCol. The Tmp copies track
        ' the current title cell, and the Tmp1 copies track the block or half origin, as xL and
        ' xHLP do for comments.
        Dim ssRow As Integer, ssCol As Integer
        Dim ssRowTmp As Integer, ssColTmp As Integer, ssRowTmp1 As Integer, ssColTmp1 As Integer
        ' Column for the header and footer text. It depends on the left margin and, in
        ' side-by-side roll save, moves one column further right.
        Dim YH As Integer
        ' yokoMojiRow1Tmp is the header row in block 0, and yokoMojiRowTmp is the header row in
        ' the current block or half. yokoMojiRow2Tmp and footerRowTmp do the same for the footer,
        ' and yokoMojiColumnTmp is the current header and footer column.
        Dim yokoMojiRowTmp As Integer, yokoMojiRow1Tmp As Integer, yokoMojiRow2Tmp As Integer
        Dim footerRowTmp As Integer, yokoMojiColumnTmp As Integer
        ' Object-pass geometry. tpHP is the first picture row and cntr3 the first picture column.
        ' cntr4 is a fixed 1 in the column formula. tmpCellRows is the height in rows that every
        ' picture object is measured on.
        Dim tpHP As Integer, cntr3 As Integer, cntr4 As Integer, tmpCellRows As Integer
        Dim emRow1 As Integer    '当該ブロックの下端セル位置
        ' 1-based picture index of the current picture across the group's pages. It is TotalKosu
        ' plus the position on the page, and it indexes the title, comment, sketch and object
        ' data.
        Dim tmpPageIndex As Integer
        ' Running count of pictures before the current half. It starts from GetTotalKosu(startNum
        ' − 1) for each group and grows by tateKosu × yokoKosu per half, whether that half was
        ' drawn or skipped.
        Dim TotalKosu As Integer
        ' Passed to GetRealFolderPageSize in the first pass and to GetAlbumCommentSize in the grid
        ' pass.
        Dim gTotalKosu As Integer
        ' Row offset for the start cells and the header: 2 for stacked halves in roll save, 1
        ' otherwise. The object pass adds it to tpHP for layouts 1 to 3.
        Dim Number As Integer
        Dim LeftTop2 As Integer

        ' coverKosu is the number of sheets before the first group, 0 or 1. startTotalKosu is the
        ' 1-based index of the sheet being worked on. Every pass resets it to coverKosu + 1 and
        ' moves it the same way, and that is what ties each page to its sheet.
        Dim coverKosu As Integer, startTotalKosu As Integer
        ' In multi-group mode this is the sum of the page counts of all output groups; in single
        ' mode it is the adjusted count. The second progress bar is scaled against it in the grid
        ' pass.
        Dim totalMainPageNum As Integer
        ' Steps done on the second progress bar during the grid pass. It keeps growing across
        ' groups and is passed to SetProgressBar2KeisenValue together with totalMainPageNum.
        Dim AddTotalPageNum As Integer
        ' Number of pictures with an object met so far in the object pass, across all groups. It
        ' drives the second progress bar against TotalObjectDrawPicNum.
        Dim OutPutPicNum As Integer
        Dim TotalValidGroupNum As Integer
        ' Number of horizontal page breaks on a sheet that holds at most one block, read before
        ' any break there is dragged off.
        Dim c1 As Integer

        ' OneLineHeightTwips is the comment line height for the page, doubled for step-by-step
        ' input, and it is passed to the grid drawing.
        Dim CommentFontSize As Single, OneLineHeightTwips As Single
        ' Left edge and width, in points, of the comment column. They are measured only when a
        ' sketch is laid out for the picture.
        Dim tMamezuLeft As Single, CellW As Single
        ' Position and size, in points, of a picture object in the object pass. The brackets
        ' around sTop only escape the identifier.
        Dim [sTop] As Single, sLeft As Single, sWidth As Single, sHeight As Single
        ' Comment area size from GetAlbumCommentSize. Both sides must be at least 30 for a sketch,
        ' and the same values are passed to GetMamezuMeasureSize.
        Dim SizeF As System.Drawing.SizeF
        ' Measured sketch size for the page. Its width and height are the divisors of the sketch
        ' scale.
        Dim myMamezuMeasureSize As cPrinterSetting.RectFEx
        ' Sketch table rectangle passed along with GetIntersectedMamezuSize. Its left, top, width
        ' and height place the sketch object, and its width and height are the numerators of the
        ' scale.
        Dim mamezuMaxTable As cPrinterSetting.RectFEx
        ' Rectangle returned by GetIntersectedMamezuSize. It is passed to the visibility test and
        ' to the grid drawing.
        Dim mamezuIntersectRect As cPrinterSetting.RectFEx

        ' Both flags are set by SetCoverAndGroupCover. bCoverOK adds one sheet before all groups,
        ' and bGroupCoverOK adds one sheet before each output group in every pass.
        Dim bCoverOK As Boolean, bGroupCoverOK As Boolean
        ' Per-page grid switch passed to the grid drawing. The three flags below it are per group
        ' and decide whether the grid pass visits a group at all.
        Dim FlagKeisenShow As Boolean
        Dim FlagExcel罫線描画 As Boolean
        Dim FlagRTFExists As Boolean
        Dim Flag豆図Exists As Boolean
        ' flagDrawMamezu1 records that the sketch was laid out for the current picture, so its
        ' object is drawn after the grid lines. flagMamezuDraw is the value the grid drawing
        ' receives about the sketch.
        Dim flagDrawMamezu1 As Boolean
        Dim flagMamezuDraw As Boolean
        ' Chooses what the handler does. True means the workbook is closed unsaved and Excel
        ' quits.
        Dim bForceExit As Boolean

        ' Progress caption naming the grid pass's active tasks for the group.
        Dim strLabel As String
        ' Picture style flag for each worksheet index. Indexes that are never visited, such as the
        ' album cover and group covers, keep the Boolean default False.
        Dim flagPic() As Boolean
        ' Column offsets for the two halves of a pair, filled by SetColPicColTCFor袋とじ. Index 0 is
        ' the first half and index 1 the second.
        Dim RealColNum() As Integer, RealTemp1() As Integer

        'Excel用
        Dim crApp As Excel.Application = New Excel.Application     'Excelオブジェクト
        ' The workbook opened from tmpPath. Every pass writes into it, and it is handed to
        ' ExcelFileSave on every saving return.
        Dim gwb As Excel.Workbook
        ' The Workbooks collection has its own variable, so MRComObject can release it separately
        ' both in the open failure path and in the handler.
        Dim gwbs As Excel.Workbooks = crApp.Workbooks
        ' The Excel instance and the template are opened before the Try, so a failure here goes to
        ' the caller instead of the handler below, after Excel is quit.
        Try
            ' gwb is assigned only if Open succeeds; otherwise the Catch below runs and gwb is
            ' never used.
            gwb = gwbs.Open(tmpPath)
        Catch
            ' Releases what exists at this point, the Workbooks collection and the Excel instance.
            ' Throw then passes the same exception on to the caller.
            MRComObject(gwbs)
            crApp.Quit()
            MRComObject(crApp)
            Throw
        End Try

        Dim Cells As Excel.Range
        ' These are declared As Object, so View, Zoom, DragOff, Location and Count are resolved at
        ' run time by late binding.
        Dim XX As Object, pg As Object, hPB As Object, pgSetup As Object
        ' RG1 and RG2 are corner cells and RG is the range between them. They are reused for print
        ' areas, widths and heights, and released right after each use.
        Dim RG1 As Excel.Range, RG2 As Excel.Range, RG As Excel.Range
        Dim ws As Excel.Worksheet
        ' All worksheets of the workbook, indexed from 1. The cover is item 1 when there is a
        ' cover.
        Dim wss As Excel.Sheets = gwb.Worksheets

        ' Starts as Nothing because the page loops check it before releasing the previous sheet.
        ws = Nothing

        ' Two entries each, one per half of a page pair.
        ReDim RealTemp1(1), RealColNum(1)

        ' Each COM variable starts as Nothing, so it has a defined value when the handler passes
        ' it to MRComObject.
        Cells = Nothing
        RG1 = Nothing
        RG2 = Nothing
        RG = Nothing
        pgSetup = Nothing

        ' Read once. For every group in every pass it decides whether startNum and endNum come
        ' from the group instead of the arguments.
        FlagMulti = cPageAttribute.IsMultiGroup()
        ' Number of sheets each group took in the first pass, indexed by group. Later passes add
        ' it to startTotalKosu for a group they do not draw, so the sheet index stays aligned.
        Dim AlbumTabNumCount(cAlbumMultiShow.m_AlbumTabNum - 1) As Integer

        Try
            ' Stays True until all passes finish. While it is True, the handler closes the
            ' workbook unsaved and quits Excel.
            bForceExit = True

            ' GazouTouhyouBai is passed here before any other use; later it multiplies the sketch
            ' scale.
            cPrintPreviewEx.SetExcelRowFactor(crApp, GazouTouhyouBai)

            ' Decides whether the album cover and the group covers are output for Excel save. The
            ' sheet counting in every pass depends on both flags.
            cPrintPreviewEx.SetCoverAndGroupCover(cPrinterSetting.vbReportOutPut.MM_ExcelSave, bCoverOK, bGroupCoverOK)

            ' Val reads the leading number of the version string, so "14.0" gives 14. The
            ' decorative frame is set only from 14 on.
            Version = Val(crApp.Version)

            ' No cover, so the first group's sheets start on sheet 1.
            If bCoverOK = False Then
                coverKosu = 0
            Else
                If Version >= 14 Then
                    ' The decorative frame setting receives the whole sheet collection, before the
                    ' cover sheet is fetched.
                    cPrintPreviewEx.SetDecorativeFrameForExcel(crApp, wss)
                End If
                ' The cover is always worksheet 1; content sheets then start at coverKosu + 1.
                ws = CType(wss.Item(1), Excel.Worksheet)
                ' Activating the sheet makes its window the ActiveWindow whose view is switched
                ' below.
                ws.Activate()

                With crApp
                    XX = .ActiveWindow
                    XX.View = Excel.XlWindowView.xlPageBreakPreview

                    ' HPageBreaks is read and moved while the window is in page break preview; the
                    ' view is set back to normal afterwards.
                    hPB = ws.HPageBreaks
                    pg = Nothing
                    ' A sheet with no horizontal break has nothing to drag off. HPageBreaks is
                    ' indexed from 1.
                    If hPB.Count >= 1 Then
                        pg = hPB(1)

                        ' Location is the cell just below the break, so RG1.Row is the first row
                        ' of the second printed page.
                        RG1 = pg.Location

                        ' A first break at or above the last cover row would split the cover, so
                        ' it is dragged off and the cover prints on one page. Example: a 40-row
                        ' cover with a break at row 30 loses that break.
                        If m_CoverTotalRow >= RG1.Row Then
                            ' DragOff drags the break downward out of the print area, which
                            ' removes it.
                            pg.DragOff(Excel.XlDirection.xlDown, 1)
                        End If

                        MRComObject(RG1)
                        MRComObject(pg)
                    End If

                    XX.View = Excel.XlWindowView.xlNormalView

                    MRComObject(XX)
                    MRComObject(hPB)
                    ' The cover sheet is released here. It is not touched again until the final
                    ' loop that selects A1 on every sheet.
                    MRComObject(ws)

                    ' One cover sheet, so the group pages start on sheet 2.
                    coverKosu = 1
                End With
            End If

            With crApp
                ' Excel stays hidden and without screen updates until all passes end. Alerts are
                ' off, so Excel shows no prompts during the save.
                .Visible = False
                .DisplayAlerts = False
                ' The zoom goes to the window that is active at this point, the cover's window
                ' when there is a cover.
                XX = .ActiveWindow
                XX.Zoom = 100

                MRComObject(XX)

                .ScreenUpdating = False

                ' Number of valid groups. It is used only to label the group in the progress form.
                TotalValidGroupNum = cPrintPreviewEx.GetTotalValidGroupNum()

                ' flagPic starts empty; the ReDim Preserve in the page loop creates it.
                flagPic = Nothing

                'Group01の前に表紙を入れているため該当ページが２枚目からとなることへの対応
                startTotalKosu = coverKosu + 1
                ' Reset once. In multi-group mode every group adds to it, so it ends as the total
                ' over all groups; in single mode each group overwrites it.
                totalMainPageNum = 0
                ' First pass: each output group gets a run of worksheets with page breaks and a
                ' print area set. The loop visits every group index, and its first statement skips
                ' groups not selected for output.
                For groupLP As Integer = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                    ' Unselected groups are skipped in every pass, so they take no sheets.
                    If cPublicVar.m_GroupTabOutPut(groupLP) = False Then Continue For
                    ' Switches the shared album data to this group before any of its page
                    ' attributes are read. Every pass does this again for each group, and the
                    ' displayed tab is restored at the end.
                    cAlbumMultiShow.AlbumMultiShowSetData(groupLP)

                    'group表紙出力
                    If bGroupCoverOK = True Then
                        ' A group cover comes before the group's pages. It gets the same
                        ' single-page break handling as the album cover, and its print area is set
                        ' to its title block.
                        ws = CType(wss.Item(startTotalKosu), Excel.Worksheet)
                        ' The group cover uses the next unused sheet, startTotalKosu.
                        ws.Activate()

                        XX = crApp.ActiveWindow
                        XX.View = Excel.XlWindowView.xlPageBreakPreview

                        hPB = ws.HPageBreaks
                        pg = Nothing
                        If hPB.Count >= 1 Then
                            pg = hPB(1)

                            RG1 = pg.Location

                            ' m_GroupTitleTotalRow is the last row of the group cover block, so
                            ' the album cover's rule applies here too: a break inside the block is
                            ' removed.
                            If m_GroupTitleTotalRow >= RG1.Row Then
                                pg.DragOff(Excel.XlDirection.xlDown, 1)
                            End If

                            MRComObject(RG1)
                            MRComObject(pg)
                        End If

                        MRComObject(hPB)

                        Cells = ws.Cells
                        ' Example: m_GroupTitleTotalRow = 30 and m_GroupTitleTotalCol = 12 give
                        ' the print area $A$1:$L$30.
                        RG1 = CType(Cells.Item(1, 1), Excel.Range)
                        RG2 = CType(Cells.Item(m_GroupTitleTotalRow, m_GroupTitleTotalCol), Excel.Range)

                        RG = ws.Range(RG1, RG2)

                        pgSetup = ws.PageSetup
                        ' Address in xlA1 style, with its default absolute flags, gives a string
                        ' such as "$A$1:$L$30", which is the form PrintArea takes.
                        pgSetup.PrintArea = RG.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)

                        MRComObject(pgSetup)
                        MRComObject(RG1)
                        MRComObject(RG2)
                        MRComObject(RG)
                        MRComObject(Cells)

                        MRComObject(ws)

                        ' The group cover sheet is not counted in AlbumTabNumCount. Later passes
                        ' step over it separately when bGroupCoverOK is True.
                        startTotalKosu = startTotalKosu + 1

                        XX.View = Excel.XlWindowView.xlNormalView
                        MRComObject(XX)
                    End If

                    ' In multi-group mode every group numbers its pages from 1, and endNum becomes
                    ' the adjusted page count. Example: 7 adjusted pages give endNum 7.
                    ' totalMainPageNum sums endNum over all groups and is the total for the second
                    ' progress bar.
                    If FlagMulti = True Then
                        ' startNum and endNum are ByVal, so overwriting them leaves the caller's
                        ' values unchanged. Every later pass recomputes them the same way.
                        startNum = 1
                        endNum = cPrintPreviewEx.GetGroupPageNum(groupLP, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                        '2015.09.15
                        adjustedPageNum = GetAdjustedTotalPageNum(startNum, endNum)

                        endNum = startNum + adjustedPageNum - 1
                        totalMainPageNum = totalMainPageNum + endNum
                    Else
                        ' Single group: the caller's startNum and endNum are kept as given; only
                        ' the progress total uses the adjusted count.
                        totalMainPageNum = GetAdjustedTotalPageNum(startNum, endNum)
                    End If

                    ' Called once per group in this pass, before the group's sheets are visited.
                    GetRealFolderPageSize(gTotalKosu)

                    ' Three walkers start on the group's first page. Each loop below moves its own
                    ' walker, and layoutPage and startNum1 carry over from one sheet to the next
                    ' within the group.
                    curPage = startNum
                    layoutPage = startNum
                    startNum1 = curPage

                    ' Each iteration fills one worksheet. Pages with a shared layout are gathered
                    ' onto it, and pageLP is moved past them at the end.
                    For pageLP = startNum To endNum
                        ' The previous sheet is released before the next one is fetched.
                        If Not ws Is Nothing Then MRComObject(ws)
                        ' The sheet at startTotalKosu must exist in the opened workbook. An index
                        ' beyond wss.Count raises an exception, and the handler runs with
                        ' bForceExit still True.
                        ws = CType(wss.Item(startTotalKosu), Excel.Worksheet)
                        ws.Activate()

                        ' ii is the block counter of the break walk below and is reset for every
                        ' sheet.
                        ii = 0
                        ' The em tables are indexed first by group and then by pageLP.
                        TotalRow = cPrintPreviewEx.emTotalRow(groupLP)(pageLP)
                        TotalCol = cPrintPreviewEx.emTotalCol(groupLP)(pageLP)

                        ' flagPic is indexed by worksheet index and grows as sheets are visited;
                        ' ReDim Preserve creates the array on first use. Each entry records
                        ' whether the first page on that sheet has a picture style. The array is
                        ' handed to MakeBitmapAndPasteAsJpeg.
                        ReDim Preserve flagPic(ws.Index)

                        ' Any non-zero picture style marks the sheet as True.
                        If Not cPageAttribute.GetPicStyle1(pageLP) = 0 Then
                            flagPic(ws.Index) = True
                        Else
                            flagPic(ws.Index) = False
                        End If

                        With crApp
                            XX = .ActiveWindow
                            ' Break preview again, so Location and DragOff act on this sheet's
                            ' page breaks.
                            XX.View = Excel.XlWindowView.xlPageBreakPreview

                            hPB = ws.HPageBreaks
                            pg = Nothing

                            numP = 0
                            ' Counts in numP how many blocks this sheet will hold. Pages are taken
                            ' in pairs. When a page and the next share a layout, both go into one
                            ' block and the walk moves on by 2. A layout change at the very next
                            ' page closes the sheet after that single page. Example: pages 1–4
                            ' where page 3 differs from page 1. Pages 1 and 2 match, page 3
                            ' differs, so layoutPage becomes 3 and numP ends at 1 after the
                            ' adjustment below.
                            Do
                                ' IsLayoutDifferent is False when the two pages share a layout.
                                ' Here it compares layoutPage with the page right after it.
                                If cPageAttribute.IsLayoutDifferent(layoutPage, layoutPage + 1) = False Then
                                    ' The check two pages ahead runs only while another pair can
                                    ' come before endNum. When it finds a different layout,
                                    ' layoutPage skips the current pair and the loop ends without
                                    ' counting it; the step after the loop counts it.
                                    If pageLP + numP < endNum AndAlso _
                                        cPageAttribute.IsLayoutDifferent(layoutPage, layoutPage + 2) Then
                                        layoutPage = layoutPage + 2

                                        Exit Do
                                    End If

                                    numP = numP + 1

                                    ' A matching pair was counted, so move to the next pair.
                                    layoutPage = layoutPage + 2
                                Else
                                    ' Single-page block: layoutPage moves one page and the sheet
                                    ' is closed.
                                    layoutPage = layoutPage + 1
                                    Exit Do
                                End If
                            Loop While (pageLP + numP) <= endNum

                            ' Also counts the block on which the loop stopped, as long as that
                            ' block is still within endNum.
                            If (pageLP + numP) <= endNum Then
                                numP = numP + 1
                            End If

                            ' Walks the same pages again with curPage and ii, moving one
                            ' horizontal break to the bottom of every block except the last. This
                            ' loop must stop on the same page as the numP loop above, or the
                            ' breaks and the print area will disagree.
                            Do
                                If cPageAttribute.IsLayoutDifferent(curPage, curPage + 1) = False Then
                                    If pageLP + ii < endNum AndAlso _
                                        cPageAttribute.IsLayoutDifferent(curPage, curPage + 2) Then
                                        curPage = curPage + 2

                                        Exit Do
                                    End If

                                    ' Cleared so the Catch releases either the break just fetched
                                    ' or Nothing, never a break left from an earlier block.
                                    pg = Nothing

                                    ' Any exception while a break is moved is caught once the COM
                                    ' references are released. The sheet then keeps the break it
                                    ' had and the loop goes on to the next block.
                                    Try
                                        ' Only a block with another block below it needs a break.
                                        ' With TotalRow = 50, the break after block 0 goes to row
                                        ' 51 and the one after block 1 to row 101.
                                        If numP > ii + 1 Then
                                            ' Cells is fetched inside the guarded block, so the
                                            ' Catch can release it with the rest.
                                            Cells = ws.Cells

                                            ' Roll save and folder save use different break rules.
                                            ' When neither flag is set, no break is moved.
                                            If cPublicVar.m_FlagPageRollExcelSave = True Then
                                                ' FlagTY is read for the pair's first page, which
                                                ' decides between one and two breaks for the block.
                                                FlagTY = cPageAttribute.GetFlagTY(curPage)

                                                If FlagTY = 0 Then
                                                    RG1 = CType(Cells.Item(TotalRow + TotalRow * ii + 1, 1), Excel.Range)

                                                    ' Break ii + 1, counted from the top, is the one
                                                    ' below block ii.
                                                    pg = hPB(ii + 1)
                                                    ' Setting Location moves the break so that it lies
                                                    ' on the top edge of RG1.
                                                    pg.Location = RG1
                                                    MRComObject(RG1)
                                                Else
                                                    ' Stacked halves in roll save need two breaks per
                                                    ' block, one after the upper half and one after the
                                                    ' whole block. With TotalRow = 51 and ii = 0 they
                                                    ' land on rows 27 and 52. Break 2·ii + 2 has to
                                                    ' exist on the sheet for the move to take place.
                                                    RG1 = CType(Cells.Item((TotalRow - 1) / 2 + 1 + TotalRow * ii + 1, 1), Excel.Range)

                                                    pg = hPB(2 * ii + 1)
                                                    pg.Location = RG1

                                                    MRComObject(pg)
                                                    MRComObject(RG1)

                                                    RG1 = CType(Cells.Item(TotalRow + TotalRow * ii + 1, 1), Excel.Range)

                                                    pg = hPB(2 * ii + 2)
                                                    pg.Location = RG1

                                                    MRComObject(RG1)
                                                End If
                                            ElseIf cPublicVar.m_FlagPageFolderExcelSave = True Then
                                                ' Folder save: one break per block, placed as in the
                                                ' side-by-side roll case.
                                                RG1 = CType(Cells.Item(TotalRow + TotalRow * ii + 1, 1), Excel.Range)

                                                pg = hPB(ii + 1)
                                                pg.Location = RG1
                                                MRComObject(RG1)
                                            End If

                                            MRComObject(Cells)
                                            MRComObject(pg)
                                        End If
                                    Catch
                                        MRComObject(RG1)
                                        MRComObject(Cells)
                                        MRComObject(pg)
                                    End Try

                                    ' A pair was processed, so the block count and the page move
                                    ' on together.
                                    ii = ii + 1

                                    curPage = curPage + 2
                                Else
                                    ' A single-page block ends the walk without adding to ii.
                                    curPage = curPage + 1
                                    Exit Do
                                End If
                            Loop While (pageLP + ii) <= endNum

                            ' With at most one block there is nothing to separate. An automatic
                            ' break falling inside the block (at or above TotalRow) is dragged off
                            ' instead. The exception is stacked halves in roll save, where the
                            ' first break is moved to the row just after the upper half.
                            If ii <= 1 Then
                                TotalRow = cPrintPreviewEx.emTotalRow(groupLP)(pageLP)

                                ' The count is read once, before any break is dragged off.
                                c1 = hPB.Count

                                If cPublicVar.m_FlagPageRollExcelSave = True Then
                                    ' The sheet's first page decides the half arrangement here,
                                    ' because curPage has already moved past the sheet.
                                    FlagTY = cPageAttribute.GetFlagTY(startNum1)

                                    If FlagTY = 0 Then
                                        ' In roll save with side-by-side halves, only a sheet with
                                        ' two or more breaks has its first break checked.
                                        If c1 >= 2 Then
                                            pg = hPB(1)

                                            RG1 = pg.Location

                                            ' Example: TotalRow = 50 and an automatic break at row
                                            ' 40 give 50 ≥ 40, so the break is dragged off and the
                                            ' block prints on one page.
                                            If TotalRow >= RG1.Row Then
                                                pg.DragOff(Excel.XlDirection.xlDown, 1)
                                            End If

                                            MRComObject(RG1)
                                            MRComObject(pg)
                                        End If
                                    Else
                                        If c1 >= 1 Then
                                            Cells = ws.Cells

                                            ' Example: TotalRow = 51 gives row 50 / 2 + 2 = 27,
                                            ' the same row the upper-half break gets when a sheet
                                            ' holds several blocks.
                                            RG1 = CType(Cells.Item((TotalRow - 1) / 2 + 2, 1), Excel.Range)

                                            pg = hPB(1)
                                            pg.Location = RG1

                                            MRComObject(pg)
                                            MRComObject(RG1)
                                            MRComObject(Cells)
                                        End If
                                    End If
                                ElseIf cPublicVar.m_FlagPageFolderExcelSave = True Then
                                    ' Folder save: a first break inside the single block is
                                    ' dragged off, the same test as for the covers.
                                    If c1 >= 1 Then
                                        pg = hPB(1)

                                        RG1 = pg.Location

                                        If TotalRow >= RG1.Row Then
                                            pg.DragOff(Excel.XlDirection.xlDown, 1)
                                        End If

                                        MRComObject(RG1)
                                        MRComObject(pg)
                                    End If
                                End If
                            End If

                            ' The break work is done, so normal view returns before the print area
                            ' is set.
                            XX.View = Excel.XlWindowView.xlNormalView

                            MRComObject(XX)
                            MRComObject(hPB)

                            ' The print area always starts at A1.
                            Cells = ws.Cells
                            RG1 = CType(Cells.Item(1, 1), Excel.Range)

                            ' The print area covers every block placed on the sheet. If the loop
                            ' ran past endNum, ii already counts all blocks; otherwise the block
                            ' the loop stopped on is added as well. Example: TotalRow = 50,
                            ' TotalCol = 30, ii = 2 gives A1 down to row 100 or row 150, column
                            ' 30.
                            If (pageLP + ii) > endNum Then
                                RG2 = CType(Cells.Item(TotalRow * ii, TotalCol), Excel.Range)
                            Else
                                RG2 = CType(Cells.Item(TotalRow * (ii + 1), TotalCol), Excel.Range)
                            End If

                            RG = ws.Range(RG1, RG2)

                            pgSetup = ws.PageSetup
                            ' The print area is set after the breaks are moved, so it covers the
                            ' blocks as they are now separated.
                            pgSetup.PrintArea = RG.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)

                            MRComObject(pgSetup)
                            MRComObject(RG1)
                            MRComObject(RG2)
                            MRComObject(RG)
                            MRComObject(Cells)
                            ' Exactly one sheet per For iteration, however many blocks it holds.
                            startTotalKosu = startTotalKosu + 1

                            ' Sheets used by this group; later passes skip this many sheets when
                            ' the group has nothing to draw.
                            AlbumTabNumCount(groupLP) = AlbumTabNumCount(groupLP) + 1

                            ' Skips the pages that were merged into this sheet. Next adds the
                            ' final 1, so the next sheet starts on the first page not yet placed.
                            pageLP += ii
                            ' The next sheet's FlagTY lookup starts at the page where the break
                            ' walk stopped.
                            startNum1 = curPage
                        End With
                    Next
                    ' Releases the group's last sheet; the next group fetches its own.
                    MRComObject(ws)
                Next

                ' On a False result the bell sounds and the progress form is hidden. The workbook
                ' is still saved through ExcelFileSave before the method returns, with nothing
                ' further drawn.
                If cPrintPreviewEx.MakeBitmapAndPasteAsJpeg(crApp, gwb, PicTotalKosu, flagPic) = False Then
                    Beep()
                    ' Clears the pre-print flag. Every early return in this method does the same
                    ' before it saves.
                    cAlbumLayout.m_FlagPrePrint = False

                    frmProgressBar.Hide()

                    '2018.11.19
                    cPrintPreviewEx.ExcelFileSave(tmpPath, ws, wss, gwb, gwbs, crApp)
                    ' This is a normal return, so the Catch below is not entered even though
                    ' bForceExit is still True.
                    Exit Sub
                End If

                '（１）罫線描画
                cPrintPreviewEx.SetExcelSaveText(cPrintPreviewEx.EnumExcelSaveStageKind.MM_Keisen_Mamezu_AutoShape, "")

                ' Second pass. The sheet counter restarts after the cover and follows the same
                ' rules as the first pass: group cover first, unselected groups left out. This
                ' keeps every page on the sheet whose breaks and print area were set for it.
                startTotalKosu = coverKosu + 1

                ' Reset once for the whole pass; it keeps counting across groups.
                AddTotalPageNum = 0

                For groupLP As Integer = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                    If cPublicVar.m_GroupTabOutPut(groupLP) = False Then Continue For
                    cAlbumMultiShow.AlbumMultiShowSetData(groupLP)

                    ' Steps over the group cover sheet, as the first pass did.
                    If bGroupCoverOK = True Then
                        startTotalKosu = startTotalKosu + 1
                    End If

                    If FlagMulti = True Then
                        startNum = 1
                        endNum = cPrintPreviewEx.GetGroupPageNum(groupLP, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                        '2015.09.15
                        adjustedPageNum = GetAdjustedTotalPageNum(startNum, endNum)
                        endNum = startNum + adjustedPageNum - 1
                    End If

                    ' curPage starts at the group's first page. The grid and object passes have no
                    ' separate layoutPage walker.
                    curPage = startNum

                    ' These flags take no page argument, so the decision is made per group, after
                    ' AlbumMultiShowSetData has switched to that group.
                    FlagExcel罫線描画 = cPageAttribute.IsExcel罫線描画()
                    FlagRTFExists = cPageAttribute.IsRTFExists()
                    Flag豆図Exists = cPageAttribute.Is豆図Exists()

                    ' Only groups with grid lines, rich text or sketches are drawn. The rest are
                    ' stepped over using the sheet count recorded in the first pass.
                    If FlagExcel罫線描画 = True Or FlagRTFExists = True Or Flag豆図Exists = True Then
                        ' TotalKosu is the number of pictures before startNum. Picture indexes on
                        ' these pages continue from it, starting at TotalKosu + 1.
                        TotalKosu = cPageAttribute.GetTotalKosu(startNum - 1)
                        With frmProgressBar
                            .ProgressBar1.Value = 0
                            .ProgressBar1.Refresh()

                            ' The caption lists only the tasks present in the group, joined by " &
                            ' ".
                            strLabel = System.String.Empty

                            If FlagExcel罫線描画 = True Then
                                strLabel = strLabel & "罫線描画" & " & "
                            End If

                            If FlagRTFExists = True Then
                                strLabel = strLabel & "文字列書式" & " & "
                            End If

                            If Flag豆図Exists = True Then
                                strLabel = strLabel & "豆図図形描画"
                            End If

                            ' The sketch label adds no separator, so the trailing " & " is cut
                            ' only when that label is absent. Example: grid lines alone give
                            ' "罫線描画" before "中" is appended.
                            If Right(strLabel, 3) = " & " Then
                                strLabel = Left(strLabel, (Len(strLabel) - 3))
                            End If

                            strLabel = strLabel & "中"

                            cPrintPreviewEx.SetExcelSaveText(cPrintPreviewEx.EnumExcelSaveStageKind.MM_Keisen_Mamezu_AutoShape, strLabel)
                            ' lblUnit names the unit and the group being drawn.
                            .lblUnit.Text = "ページ" & cPrintPreviewEx.ShowGroupNum(groupLP, TotalValidGroupNum)

                            ' Example: a group of 12 pages shows "1/12" until the first drawn
                            ' block updates the label.
                            .Label1.Text = startNum.ToString & "/" & endNum.ToString
                            .Label1.Refresh()

                            .Refresh()
                        End With

                        ' The same outer loop as the first pass: one iteration per sheet, with
                        ' pageLP moved by ii at the end.
                        For pageLP = startNum To endNum
                            tateKosu = cPageAttribute.GetTateNum(curPage)
                            yokoKosu = cPageAttribute.GetYokoNum(curPage)

                            FlagHeader = cPageAttribute.GetFlagHeader(curPage)
                            FlagTitle = cPageAttribute.GetFlagTitle(curPage)
                            FlagComment = cPageAttribute.GetFlagComment(curPage)
                            FlagFooter = cPageAttribute.GetFlagFooter(curPage)

                            ' FlagTY of the sheet's first page decides the half arrangement for
                            ' all blocks on that sheet.
                            FlagTY = cPageAttribute.GetFlagTY(curPage)

                            ' The layout style plus one, so style 0 is one column and style 3 is
                            ' four. The Select Case blocks below handle only 1 to 4.
                            tmpCols = cPublicVar.tmPageInfo(curPage).tmLayoutStyle + 1
                            '2015.01.08
                            FlagKeisenShow = cPageAttribute.GetKeisenShow(curPage)

                            ' Per-sheet row counts from the tables filled before this method,
                            ' indexed like TotalRow.
                            tmpRows = cPrintPreviewEx.emtmpRows(groupLP)(pageLP)
                            TotalRow = cPrintPreviewEx.emTotalRow(groupLP)(pageLP)
                            TotalCol = cPrintPreviewEx.emTotalCol(groupLP)(pageLP)

                            tateSP = cPrintPreviewEx.emsTop1(groupLP)(pageLP)
                            yokoSP = cPrintPreviewEx.emsLeft1(groupLP)(pageLP)

                            tpCommRows = cPrintPreviewEx.emtmpCommentRows(groupLP)(pageLP)

                            If Not ws Is Nothing Then MRComObject(ws)

                            ws = CType(wss.Item(startTotalKosu), Excel.Worksheet)

                            ' Cells is fetched once per sheet and passed to the grid drawing. It
                            ' is released after the block loop.
                            Cells = ws.Cells
                            ws.Activate()

                            ' Selects A1 and leaves cut or copy mode before any cell on the sheet
                            ' is changed.
                            RG1 = ws.Range("A1")
                            ' Selecting A1 moves the selection to the top-left cell before
                            ' anything is drawn.
                            RG1.Select()
                            MRComObject(RG1)

                            ' Setting CutCopyMode to False cancels any pending cut or copy.
                            crApp.CutCopyMode = False

                            ' FlagTY = 0 puts the two pages of a pair side by side: TateKosu1 = 1
                            ' gives two column halves. Any other value stacks them: YokoKosu1 = 1
                            ' gives two row halves. TotalRow1 is the height in rows of one row
                            ' half.
                            If FlagTY = 0 Then
                                'Yoko線を引くため、TY判定
                                YokoKosu1 = 0
                                TateKosu1 = 1
                                TotalRow1 = TotalRow
                            Else
                                'Yoko線を引くため、TY判定
                                YokoKosu1 = 1
                                TateKosu1 = 0

                                ' "/" divides as floating point, and the result is rounded to
                                ' Integer on assignment, with halves going to the even number.
                                ' TotalRow = 51 outside roll save gives 25.5, stored as 26, while
                                ' in roll save (51 − 1) / 2 is exactly 25.
                                If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) _
                                Or cPublicVar.m_FlagPageRollExcelSave = False Then
                                    ' Example: TotalRow = 50 gives halves of 25 rows.
                                    TotalRow1 = TotalRow / 2
                                Else
                                    ' Example: in roll save TotalRow = 51 gives halves of 25 rows.
                                    TotalRow1 = (TotalRow - 1) / 2
                                End If
                            End If

                            ' Fills RealColNum, used for title columns, and RealTemp1, used for
                            ' comment and grid columns, for the two halves. Both arrays have only
                            ' indexes 0 and 1, matching ii1.
                            Call mSetPicTCPos.SetColPicColTCFor袋とじ(curPage, RealColNum, RealTemp1)

                            ' With one picture column the title offsets are copied from the
                            ' comment offsets, so titles and comments line up.
                            If tmpCols = 1 Then
                                RealColNum(0) = RealTemp1(0)
                                RealColNum(1) = RealTemp1(1)
                            End If

                            LeftTop2 = cAlbum1.GetAlbumRGBColor(cPageAttribute.GetCommentStyleColor(curPage))

                            ' Number is the start row offset: 2 for stacked halves in roll save, 1
                            ' otherwise. It moves the start rows and the header row.
                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And _
                            cPublicVar.m_FlagPageRollExcelSave = True Then
                                If FlagTY = 0 Then
                                    Number = 1
                                Else
                                    Number = 2
                                End If
                            Else
                                Number = 1
                            End If

                            ' SetStartRowCol receives the layout switches, the margins and Number.
                            ' stRows and stCols are read afterwards as the first comment cell.
                            Call cPrintPreviewEx.SetStartRowCol(tmpCols, FlagHeader, tmpRows, FlagTitle, stRows, stCols, Number, tateSP, yokoSP)

                            '2018.11.22
                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And _
                            cPublicVar.m_FlagPageRollExcelSave = True Then
                                ' In roll save, side-by-side halves start one column further
                                ' right. The same shift is applied below to the title column and
                                ' the header column, and in the object pass to cntr3; all four
                                ' have to stay in step.
                                If FlagTY = 0 Then
                                    stCols = stCols + 1
                                End If
                            End If

                            ' These are only starting values. Each block resets xL and yL from
                            ' stRows and stCols, with ii × TotalRow added to the row.
                            xL = stRows
                            yL = stCols

                            ' Works like SetStartRowCol, but for the title start cell ssRow,
                            ' ssCol.
                            Call cPrintPreviewEx.SetStartTitleRowCol(tmpCols, FlagHeader, tmpRows, ssRow, ssCol, Number, tateSP, yokoSP)

                            '2018.11.22
                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And _
                            cPublicVar.m_FlagPageRollExcelSave = True Then
                                If FlagTY = 0 Then
                                    ssCol = ssCol + 1
                                End If
                            End If

                            ' Starting values only; each block recomputes them.
                            ssRowTmp = ssRow
                            ssColTmp = ssCol

                            '1行目の枚数位置へ
                            If yokoSP = 0 Then
                                ' Header and footer column: 1 with no left margin (yokoSP = 0), 2
                                ' otherwise.
                                YH = 1
                            Else
                                YH = 2
                            End If

                            '2018.11.22
                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And _
                            cPublicVar.m_FlagPageRollExcelSave = True Then
                                If FlagTY = 0 Then
                                    YH = YH + 1
                                End If
                            End If

                            ' The header row sits just below the start offset and the footer row
                            ' just above the end of the half. Example: Number = 1, TotalRow1 = 50
                            ' gives header row 2 and footer row 49.
                            yokoMojiRow1Tmp = Number + 1
                            yokoMojiRow2Tmp = TotalRow1 - 1

                            ' Header row, footer row and column for block 0. Each block and each
                            ' half moves them on.
                            yokoMojiRowTmp = yokoMojiRow1Tmp
                            footerRowTmp = yokoMojiRow2Tmp
                            yokoMojiColumnTmp = YH

                            ' ii again counts the blocks on the sheet, now used to move every row
                            ' down by ii × TotalRow.
                            ii = 0
                            ' One iteration per block, i.e. per page pair with a shared layout;
                            ' blocks stack down the sheet every TotalRow rows. The pages must be
                            ' split into sheets exactly as the break loop of the first pass split
                            ' them, because each sheet's breaks and print area were sized for that
                            ' split.
                            Do
                                'プログレスバー２
                                cPrintPreviewEx.SetProgressBar2KeisenValue(AddTotalPageNum, totalMainPageNum)
                                ' The second progress bar moves once for every block visited and
                                ' once more below for every block that is drawn.
                                AddTotalPageNum += 1

                                'プログレスバー
                                With frmProgressBar
                                    .ProgressBar1.Value = 0
                                    .ProgressBar1.Refresh()
                                End With

                                ' Both pages of the pair share the layout, so both halves are
                                ' drawn and the bar maximum is two pages' worth of pictures.
                                If cPageAttribute.IsLayoutDifferent(curPage, curPage + 1) = False Then
                                    ' Everything for this block, grid lines included, is drawn
                                    ' only when the page has rich text or comments are on.
                                    ' Otherwise only the page walk moves on.
                                    If cPageAttribute.DoesPageHasRTF(curPage) = True Or FlagComment = True Then
                                        ' Example: 3 rows by 2 columns gives a maximum of 12, one
                                        ' step for each picture in both halves.
                                        frmProgressBar.ProgressBar1.Maximum = 2 * tateKosu * yokoKosu

                                        CommentFontSize = cPageAttribute.GetCommentFontSize(curPage)

                                        ' The line height is looked up for the page's comment font
                                        ' in Excel save terms and passed to the grid drawing.
                                        OneLineHeightTwips = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(curPage, cPrinterSetting.vbReportOutPut.MM_ExcelSave)

                                        ' Step-by-step input uses twice the comment line height.
                                        If cPublicVar.m_FlagStepByStepInput = True Then
                                            OneLineHeightTwips = 2 * OneLineHeightTwips
                                        End If

                                        'プログレスバー２
                                        cPrintPreviewEx.SetProgressBar2KeisenValue(AddTotalPageNum, totalMainPageNum)
                                        ' The second step, taken only for a drawn block.
                                        AddTotalPageNum += 1

                                        With frmProgressBar
                                            ' Example: pageLP = 3 with ii = 1 in a group of 10
                                            ' pages shows "4/10".
                                            .Label1.Text = CType((pageLP + ii), String) & "/" & CType(endNum, String)
                                            .Label1.Refresh()

                                            .ProgressBar1.Value = 0
                                            .ProgressBar1.Refresh()
                                        End With

                                        ' Block origin row. Example: stRows = 4, TotalRow = 50, ii
                                        ' = 1 gives row 54.
                                        xHLP = stRows + ii * TotalRow
                                        ' The block's left edge is always stCols; only the row
                                        ' depends on ii.
                                        yHLP = stCols
                                        xL = xHLP
                                        yL = yHLP

                                        ' Title rows follow the block in the same way, at ssRow +
                                        ' ii × TotalRow.
                                        ssRowTmp1 = ssRow + ii * TotalRow
                                        ssColTmp1 = ssCol

                                        ssRowTmp = ssRowTmp1
                                        ssColTmp = ssColTmp1

                                        yokoMojiColumnTmp = YH
                                        yokoMojiRowTmp = yokoMojiRow1Tmp + ii * TotalRow
                                        ' Header and footer rows of this block, TotalRow further
                                        ' down for each earlier block.
                                        footerRowTmp = yokoMojiRow2Tmp + ii * TotalRow

                                        '1枚単位の格子処理
                                        For ii1 = 0 To TateKosu1
                                            ' Visits the two halves of the pair: ii1 runs 0..1 for
                                            ' side-by-side halves, jj1 runs 0..1 for stacked
                                            ' halves. Only one of them is ever above 0, so curPage
                                            ' + ii1 + jj1 is either curPage or curPage + 1. ii1
                                            ' also picks the column offsets for the half.
                                            For jj1 = 0 To YokoKosu1

                                                If FlagHeader = True AndAlso _
                                                    cPublicVar.RTFHeaderArray(curPage + ii1 + jj1) <> "" Then
                                                    ' Header and footer belong to the page of the half,
                                                    ' curPage + ii1 + jj1. They are skipped when that
                                                    ' page's text is empty.
                                                    Call cExcelObjectDraw.ExcelRTFHeaderSetting(yokoMojiRowTmp, yokoMojiColumnTmp, curPage + ii1 + jj1, ws)
                                                End If

                                                ' i walks picture columns and j walks pictures down
                                                ' a column. So xL steps inside the j loop, and yL
                                                ' steps after each column.
                                                For i = 0 To yokoKosu - 1
                                                    For j = 0 To tateKosu - 1
                                                        With frmProgressBar
                                                            ' One step per picture, whether or not anything is
                                                            ' drawn for it.
                                                            cPrintPreviewEx.ProgressBarInc(.ProgressBar1)
                                                        End With

                                                        ' DoEvents lets a cancel from the progress form set
                                                        ' m_FlagBreak. On cancel, the workbook is saved as
                                                        ' drawn so far and the method returns without going
                                                        ' through the handler below.
                                                        System.Windows.Forms.Application.DoEvents()

                                                        If cPublicVar.m_FlagBreak = True Then
                                                            Beep()
                                                            cAlbumLayout.m_FlagPrePrint = False

                                                            frmProgressBar.Hide()

                                                            ' The sheet being drawn is passed along with the
                                                            ' other COM references.
                                                            cPrintPreviewEx.ExcelFileSave(tmpPath, ws, wss, gwb, gwbs, crApp)

                                                            Exit Sub
                                                        End If

                                                        ' emRow1 is the bottom row of the current picture's
                                                        ' block, handed to the grid and sketch code. It lies
                                                        ' tmpRows below xL for one or two columns and
                                                        ' tpCommRows below xL for three or four.
                                                        Select Case tmpCols
                                                            Case 1, 2
                                                                emRow1 = xL + tmpRows
                                                            Case 3, 4
                                                                emRow1 = xL + tpCommRows
                                                        End Select

                                                        '８画像の場合、交互に出現するためのTYの上下処理
                                                        If cPublicVar.FlagTYArray = True Then
                                                            '順列画像配列
                                                            tmpPageIndex = i * tateKosu + j + 1 + TotalKosu
                                                        Else
                                                            '順列画像配列
                                                            tmpPageIndex = j * yokoKosu + i + 1 + TotalKosu
                                                        End If

                                                        ' tmpPageIndex above counts down each column with
                                                        ' FlagTYArray and across each row without it.
                                                        ' Example: tateKosu = 3, yokoKosu = 2, TotalKosu =
                                                        ' 0, i = 1, j = 0 gives 4 in the first case and 2 in
                                                        ' the second. A title is drawn when it has text or
                                                        ' IsTitleRoundNumber is True.
                                                        If FlagTitle = True AndAlso _
                                                            (cPublicVar.RTFTitleArray(tmpPageIndex) <> "" Or _
                                                            cAlbum1.IsTitleRoundNumber(tmpPageIndex) = True) Then
                                                            '2016.08.19
                                                            cExcelObjectDraw.ExcelRTFTitleSetting(ssRowTmp, ssColTmp + RealColNum(ii1), tmpPageIndex, ws, gwb, Version)
                                                        End If

                                                        If FlagComment = True Then
                                                            ' Comment text is written only when the picture has
                                                            ' some. The sketch check below runs either way while
                                                            ' comments are on.
                                                            If cPublicVar.RTFCommentArray(tmpPageIndex) <> "" Then
                                                                ' The comment column for this half is yL plus the
                                                                ' half's offset RealTemp1(ii1).
                                                                Call cExcelObjectDraw.ExcelRTFCommentSetting(xL, yL + RealTemp1(ii1), tmpPageIndex, ws)
                                                            End If

                                                            ' Both sketch flags are reset for every picture, so
                                                            ' one picture's result never carries over to the
                                                            ' next.
                                                            flagDrawMamezu1 = False
                                                            'コメント描画サイズがカラム縦幅を超える場合、まめ図バックグラウンドオブジェクト描画抑止
                                                            flagMamezuDraw = False

                                                            '2017.12.07
                                                            If cPageAttribute.GetMamezuShow(cPageAttribute.GetPicPageNum(tmpPageIndex)) = True And _
                                                            cAlbumMamezuArray.MamezuPicArray(tmpPageIndex) <> "" Then
                                                                ' Comment area size for the page, used to decide
                                                                ' whether a sketch fits.
                                                                cAlbumLayout.GetAlbumCommentSize(curPage, SizeF, gTotalKosu, False)

                                                                ' A sketch is laid out only when the comment size is
                                                                ' at least 30 in both directions. Smaller comment
                                                                ' areas leave both flags False, so no sketch object
                                                                ' is placed.
                                                                If SizeF.Width >= (30) And _
                                                                SizeF.Height >= (30) Then
                                                                    ' The same column is passed as both left and right,
                                                                    ' the comment column, and the rows run from xL to
                                                                    ' emRow1. mamezuMaxTable is passed in here and read
                                                                    ' later to place the sketch.
                                                                    mamezuIntersectRect = cPrintPreviewEx.GetIntersectedMamezuSize(xL, _
                                                                        yL + RealTemp1(ii1), _
                                                                        emRow1, _
                                                                        yL + RealTemp1(ii1), _
                                                                        tmpPageIndex, curPage, Version, ws, gwb, crApp, mamezuMaxTable)

                                                                    ' Marks the sketch for drawing after this picture's
                                                                    ' grid lines.
                                                                    flagDrawMamezu1 = True

                                                                    '2019.01.17
                                                                    If yL + RealTemp1(ii1) = 1 Then
                                                                        ' Column 1 has nothing to its left, so its left edge
                                                                        ' is 0.
                                                                        tMamezuLeft = 0
                                                                    Else
                                                                        ' Left edge of the comment column in points is the
                                                                        ' width of columns 1 through the column before it.
                                                                        ' Example: column 3 gives the width of A:B. Column 1
                                                                        ' gives 0.
                                                                        RG1 = CType(Cells.Item(1, 1), Excel.Range)
                                                                        RG2 = CType(Cells.Item(1, (yL - 1 + RealTemp1(ii1))), Excel.Range)

                                                                        RG = ws.Range(RG1, RG2)
                                                                        tMamezuLeft = CSng(RG.Width)
                                                                        MRComObject(RG1)
                                                                        MRComObject(RG2)
                                                                        MRComObject(RG)
                                                                    End If

                                                                    ' CellW is the comment column width. Together with
                                                                    ' tMamezuLeft it decides, through
                                                                    ' IsKeisenUnderMamezuVisibleForExcelSave, the
                                                                    ' flagMamezuDraw handed to the grid drawing.
                                                                    RG1 = CType(Cells.Item(1, yL + RealTemp1(ii1)), Excel.Range)
                                                                    ' Width of the comment column in points.
                                                                    CellW = CSng(RG1.Width)
                                                                    MRComObject(RG1)

                                                                    '2018.12.07
                                                                    flagMamezuDraw = Not cPrintAttr.IsKeisenUnderMamezuVisibleForExcelSave(tmpPageIndex, tMamezuLeft, CellW, mamezuIntersectRect)
                                                                End If
                                                            End If
                                                        End If

                                                        ' Grid lines are drawn after the comment text and
                                                        ' before the sketch object for the same picture.
                                                        cPrintPreviewEx.罫線描画(crApp, _
                                                                   ws, _
                                                                   Cells, _
                                                                   yL, _
                                                                   xL, _
                                                                   emRow1, _
                                                                   OneLineHeightTwips, _
                                                                   RealTemp1(ii1), _
                                                                   tmpPageIndex, _
                                                                   FlagComment, _
                                                                   FlagKeisenShow, _
                                                                   flagMamezuDraw, _
                                                                   mamezuIntersectRect, _
                                                                   Version)

                                                        ' The same condition as the layout step above.
                                                        ' flagDrawMamezu1 then makes sure a sketch is drawn
                                                        ' only if it was laid out.
                                                        If FlagComment = True AndAlso _
                                                            (cPageAttribute.GetMamezuShow(cPageAttribute.GetPicPageNum(tmpPageIndex)) = True And _
                                                            cAlbumMamezuArray.MamezuPicArray(tmpPageIndex) <> "") Then
                                                            If flagDrawMamezu1 = True Then
                                                                ' The measured size sets the sketch scale in each
                                                                ' direction: table size × GazouTouhyouBai / measured
                                                                ' size. Example: 120 × 1.5 / 90 = 2.
                                                                cPrintAttr.GetMamezuMeasureSize(curPage, SizeF.Width, SizeF.Height, myMamezuMeasureSize)

                                                                'まめ図調整倍率＝（まめ図幅×まめ図調整倍率）／コメント幅
                                                                cPrintPreviewEx.MamezuAdjustScaleX = mamezuMaxTable.sWidth * GazouTouhyouBai / myMamezuMeasureSize.sWidth
                                                                cPrintPreviewEx.MamezuAdjustScaleY = mamezuMaxTable.sheight * GazouTouhyouBai / myMamezuMeasureSize.sheight

                                                                ' The first argument is 1 here and 0 in the object
                                                                ' pass. The sketch is placed at the sketch table
                                                                ' rectangle.
                                                                cExcelObjectDraw.Excelオブジェクト描画(1, tmpPageIndex, mamezuMaxTable.sLeft, mamezuMaxTable.sTop_Renamed, mamezuMaxTable.sWidth, mamezuMaxTable.sheight, Version, gwb)
                                                            End If
                                                        End If

                                                        ' Row step to the next picture down. For one or two
                                                        ' columns it is tmpRows + 4 with a title and tmpRows
                                                        ' + 2 without. For three or four columns tpCommRows
                                                        ' is added and the constant is 6 or 4. Example:
                                                        ' tmpRows = 10, two columns with titles moves 14
                                                        ' rows.
                                                        Select Case tmpCols
                                                            Case 1, 2
                                                                If FlagTitle = True Then
                                                                    'タイトルがある場合
                                                                    xL = xL + tmpRows + 4
                                                                Else
                                                                    'タイトル未使用の場合
                                                                    xL = xL + tmpRows + 2
                                                                End If

                                                            Case 3, 4
                                                                If FlagTitle = True Then
                                                                    'タイトルがある場合
                                                                    xL = xL + tpCommRows + tmpRows + 6
                                                                Else
                                                                    'タイトル未使用の場合
                                                                    xL = xL + tpCommRows + tmpRows + 4
                                                                End If
                                                        End Select

                                                        '2018.08.11
                                                        Select Case tmpCols
                                                            ' Title rows move by the same sizes. For three or
                                                            ' four columns, though, the choice between + 6 and +
                                                            ' 4 follows FlagComment, not FlagTitle.
                                                            Case 1, 2
                                                                ssRowTmp = ssRowTmp + tmpRows + 4
                                                            Case 3
                                                                If FlagComment = True Then
                                                                    ssRowTmp = ssRowTmp + tpCommRows + tmpRows + 6
                                                                Else
                                                                    ssRowTmp = ssRowTmp + tpCommRows + tmpRows + 4
                                                                End If
                                                            Case 4
                                                                If FlagComment = True Then
                                                                    ssRowTmp = ssRowTmp + tpCommRows + tmpRows + 6
                                                                Else
                                                                    ssRowTmp = ssRowTmp + tpCommRows + tmpRows + 4
                                                                End If

                                                        End Select

                                                    Next '縦写真枚数

                                                    ' Column step to the next picture across: 4 columns
                                                    ' for one- or two-column layouts, 2 for three or
                                                    ' four. Rows go back to the top of the block.
                                                    Select Case tmpCols
                                                        Case 1, 2
                                                            yL = yL + 4
                                                            ssColTmp = ssColTmp + 4
                                                        Case 3, 4
                                                            yL = yL + 2
                                                            ssColTmp = ssColTmp + 2
                                                    End Select

                                                    ' After a column, rows go back to the block or half
                                                    ' top, and title rows go back to the matching title
                                                    ' row.
                                                    xL = xHLP
                                                    ssRowTmp = ssRowTmp1
                                                Next  '横写真枚数

                                                If FlagFooter = True AndAlso _
                                                    cPublicVar.RTFFooterArray(curPage + ii1 + jj1) <> "" Then
                                                    ' The footer goes on footerRowTmp for the half's
                                                    ' page.
                                                    Call cExcelObjectDraw.ExcelRTFFooterSetting(footerRowTmp, yokoMojiColumnTmp, curPage + ii1 + jj1, ws)
                                                End If

                                                ' Picture numbering carries on into the second half,
                                                ' so its indexes follow on from the first half.
                                                TotalKosu = TotalKosu + tateKosu * yokoKosu

                                                ' Stacked halves: move down one half and back to the
                                                ' left edge. Outside roll save one separating row is
                                                ' added. Example: TotalRow1 = 25 moves 26 rows.
                                                If YokoKosu1 = 1 Then
                                                    yL = yHLP

                                                    If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) _
                                                    Or cPublicVar.m_FlagPageRollExcelSave = False Then
                                                        '2015.04.16
                                                        xL = xHLP + TotalRow1 + 1
                                                        ' Example outside roll save: xHLP = 4 and TotalRow1
                                                        ' = 25 put the lower half's first comment row at 30.
                                                        ssRowTmp = ssRowTmp1 + TotalRow1 + 1
                                                        yokoMojiRowTmp = yokoMojiRowTmp + TotalRow1 + 1
                                                        footerRowTmp = footerRowTmp + TotalRow1 + 1
                                                    Else
                                                        xL = xHLP + TotalRow1
                                                        ssRowTmp = ssRowTmp1 + TotalRow1
                                                        yokoMojiRowTmp = yokoMojiRowTmp + TotalRow1
                                                        footerRowTmp = footerRowTmp + TotalRow1
                                                    End If

                                                    ' The lower half's origin replaces xHLP, so that
                                                    ' half's column loop returns there. The next block
                                                    ' recomputes xHLP from stRows.
                                                    xHLP = xL
                                                    ssRowTmp1 = ssRowTmp
                                                Else
                                                    ' Side by side: rows go back to the block top for
                                                    ' the right half.
                                                    xL = xHLP
                                                    ssRowTmp = ssRowTmp1

                                                    yokoMojiRowTmp = yokoMojiRow1Tmp + ii * TotalRow
                                                    footerRowTmp = yokoMojiRow2Tmp + ii * TotalRow
                                                End If
                                            Next
                                            ' Side-by-side halves: jump to the right half. Outside
                                            ' roll save the offset is TotalCol / 2 + 1; example:
                                            ' TotalCol = 40 gives 21, added to the left start
                                            ' column. In roll save the offset is (TotalCol − 1) /
                                            ' 2; example: 41 gives 20. The header column moves by
                                            ' the same amount.
                                            If TateKosu1 = 1 Then
                                                If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) _
                                                Or cPublicVar.m_FlagPageRollExcelSave = False Then
                                                    '2014.08.09
                                                    yL = CInt(TotalCol / 2 + 1)
                                                    ' CInt rounds halves to even: TotalCol = 41 gives 41
                                                    ' / 2 + 1 = 21.5, stored as 22.
                                                    ssColTmp = CInt(TotalCol / 2 + 1)
                                                    yokoMojiColumnTmp = CInt(yokoMojiColumnTmp + TotalCol / 2 + 1)
                                                Else
                                                    yL = CInt((TotalCol - 1) / 2)
                                                    ssColTmp = CInt((TotalCol - 1) / 2)
                                                    yokoMojiColumnTmp = CInt(yokoMojiColumnTmp + (TotalCol - 1) / 2)
                                                End If

                                                ' The half's offset is added to the left start
                                                ' column. Example: stCols = 2 with an offset of 21
                                                ' makes the right half start in column 23.
                                                yL = yL + yHLP
                                                ' The title column moves by the same offset from the
                                                ' block's title column ssColTmp1.
                                                ssColTmp = ssColTmp + ssColTmp1

                                                ' Header and footer rows go back to the top half's
                                                ' rows for the right half.
                                                yokoMojiRowTmp = yokoMojiRow1Tmp + ii * TotalRow
                                                footerRowTmp = yokoMojiRow2Tmp + ii * TotalRow
                                            End If

                                        Next '１ページ分の縦写真数

                                        ' A different layout two pages on ends the sheet here.
                                        ' curPage still moves past the current pair first.
                                        If pageLP + ii < endNum Then
                                            ' The check two pages ahead runs only while another
                                            ' pair can follow before endNum.
                                            If cPageAttribute.IsLayoutDifferent(curPage, curPage + 2) = True Then
                                                '2つ目pageがdifferentになる場合
                                                curPage = curPage + 2

                                                Exit Do
                                            End If
                                        End If
                                    Else
                                        ' The same sheet-ending check, for a pair that had nothing
                                        ' to draw.
                                        TotalKosu = TotalKosu + 2 * tateKosu * yokoKosu

                                        If pageLP + ii < endNum AndAlso _
                                            cPageAttribute.IsLayoutDifferent(curPage, curPage + 2) = True Then
                                            curPage = curPage + 2

                                            Exit Do
                                        End If
                                    End If

                                    ' A full pair was handled: one more block on the sheet, and
                                    ' two pages on.
                                    ii = ii + 1

                                    curPage = curPage + 2
                                Else
                                    ' The next page has a different layout. Only the first half is
                                    ' drawn, offsets come from index 0, curPage moves on by 1 and
                                    ' the sheet ends.
                                    If cPageAttribute.DoesPageHasRTF(curPage) = True Or FlagComment = True Then
                                        ' Only one page's pictures are drawn in this branch.
                                        frmProgressBar.ProgressBar1.Maximum = tateKosu * yokoKosu

                                        CommentFontSize = cPageAttribute.GetCommentFontSize(curPage)

                                        OneLineHeightTwips = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(curPage, cPrinterSetting.vbReportOutPut.MM_ExcelSave)

                                        If cPublicVar.m_FlagStepByStepInput = True Then
                                            OneLineHeightTwips = 2 * OneLineHeightTwips
                                        End If

                                        'プログレスバー２index値増加
                                        cPrintPreviewEx.SetProgressBar2KeisenValue(AddTotalPageNum, totalMainPageNum)
                                        AddTotalPageNum += 1

                                        With frmProgressBar
                                            .Label1.Text = CType((pageLP + ii), String) & "/" & CType(endNum, String)
                                            .Label1.Refresh()
                                            .ProgressBar1.Value = 0
                                            .ProgressBar1.Refresh()
                                        End With

                                        ' The same block origin as for a pair.
                                        xHLP = stRows + ii * TotalRow
                                        yHLP = stCols
                                        xL = xHLP
                                        yL = yHLP

                                        ssRowTmp1 = ssRow + ii * TotalRow
                                        ssColTmp1 = ssCol

                                        ssRowTmp = ssRowTmp1
                                        ssColTmp = ssColTmp1

                                        yokoMojiColumnTmp = YH
                                        yokoMojiRowTmp = yokoMojiRow1Tmp + ii * TotalRow
                                        footerRowTmp = yokoMojiRow2Tmp + ii * TotalRow

                                        '1枚単位の格子処理
                                        If FlagHeader = True AndAlso _
                                            cPublicVar.RTFHeaderArray(curPage) <> "" Then
                                            ' Only curPage's header is drawn, since there is no
                                            ' second half.
                                            Call cExcelObjectDraw.ExcelRTFHeaderSetting(yokoMojiRowTmp, yokoMojiColumnTmp, curPage, ws)
                                        End If

                                        For i = 0 To yokoKosu - 1
                                            For j = 0 To tateKosu - 1

                                                With frmProgressBar
                                                    cPrintPreviewEx.ProgressBarInc(.ProgressBar1)
                                                End With

                                                System.Windows.Forms.Application.DoEvents()

                                                If cPublicVar.m_FlagBreak = True Then
                                                    Beep()
                                                    cAlbumLayout.m_FlagPrePrint = False

                                                    frmProgressBar.Hide()

                                                    '2018.11.19
                                                    cPrintPreviewEx.ExcelFileSave(tmpPath, ws, wss, gwb, gwbs, crApp)

                                                    Exit Sub
                                                End If

                                                Select Case tmpCols
                                                    Case 1, 2
                                                        emRow1 = xL + tmpRows
                                                    Case 3, 4
                                                        emRow1 = xL + tpCommRows
                                                End Select

                                                '８画像の場合、交互に出現するためのTYの上下処理
                                                If cPublicVar.FlagTYArray = True Then
                                                    '順列画像配列
                                                    tmpPageIndex = i * tateKosu + j + 1 + TotalKosu
                                                Else
                                                    '順列画像配列
                                                    tmpPageIndex = j * yokoKosu + i + 1 + TotalKosu
                                                End If

                                                If FlagTitle = True AndAlso _
                                                    (cPublicVar.RTFTitleArray(tmpPageIndex) <> "" Or _
                                                    cAlbum1.IsTitleRoundNumber(tmpPageIndex) = True) Then
                                                    '2016.08.19
                                                    cExcelObjectDraw.ExcelRTFTitleSetting(ssRowTmp, ssColTmp + RealColNum(0), tmpPageIndex, ws, gwb, Version)
                                                End If

                                                If FlagComment = True Then
                                                    If cPublicVar.RTFCommentArray(tmpPageIndex) <> "" Then
                                                        ' Offsets come from index 0, the first half.
                                                        Call cExcelObjectDraw.ExcelRTFCommentSetting(xL, yL + RealTemp1(0), tmpPageIndex, ws)
                                                    End If

                                                    flagDrawMamezu1 = False
                                                    'コメント描画サイズがカラム縦幅を超える場合、まめ図バックグラウンドオブジェクト描画抑止
                                                    flagMamezuDraw = False

                                                    '2017.12.07
                                                    If cPageAttribute.GetMamezuShow(cPageAttribute.GetPicPageNum(tmpPageIndex)) = True And _
                                                    cAlbumMamezuArray.MamezuPicArray(tmpPageIndex) <> "" Then
                                                        cAlbumLayout.GetAlbumCommentSize(curPage, SizeF, gTotalKosu, False)

                                                        If SizeF.Width >= (30) And _
                                                        SizeF.Height >= (30) Then
                                                            mamezuIntersectRect = cPrintPreviewEx.GetIntersectedMamezuSize(xL, _
                                                                yL + RealTemp1(0), _
                                                                emRow1, _
                                                                yL + RealTemp1(0), _
                                                                tmpPageIndex, curPage, Version, ws, gwb, crApp, mamezuMaxTable)

                                                            flagDrawMamezu1 = True

                                                            '2019.01.17
                                                            If yL + RealTemp1(0) = 1 Then
                                                                tMamezuLeft = 0
                                                            Else
                                                                RG1 = CType(Cells.Item(1, 1), Excel.Range)
                                                                RG2 = CType(Cells.Item(1, (yL - 1 + RealTemp1(0))), Excel.Range)

                                                                RG = ws.Range(RG1, RG2)
                                                                tMamezuLeft = CSng(RG.Width)
                                                                MRComObject(RG1)
                                                                MRComObject(RG2)
                                                                MRComObject(RG)
                                                            End If

                                                            RG1 = CType(Cells.Item(1, yL + RealTemp1(0)), Excel.Range)
                                                            CellW = CSng(RG1.Width)
                                                            MRComObject(RG1)

                                                            '2018.11.22
                                                            flagMamezuDraw = Not cPrintAttr.IsKeisenUnderMamezuVisibleForExcelSave(tmpPageIndex, tMamezuLeft, CellW, mamezuIntersectRect)
                                                        End If
                                                    End If
                                                End If

                                                cPrintPreviewEx.罫線描画(crApp, _
                                                           ws, _
                                                           Cells, _
                                                           yL, _
                                                           xL, _
                                                           emRow1, _
                                                           OneLineHeightTwips, _
                                                           RealTemp1(0), _
                                                           tmpPageIndex, _
                                                           FlagComment, _
                                                           FlagKeisenShow, _
                                                           flagMamezuDraw, _
                                                           mamezuIntersectRect, _
                                                           Version)

                                                If FlagComment = True AndAlso _
                                                    (cPageAttribute.GetMamezuShow(cPageAttribute.GetPicPageNum(tmpPageIndex)) = True And _
                                                    cAlbumMamezuArray.MamezuPicArray(tmpPageIndex) <> "") Then
                                                    If flagDrawMamezu1 = True Then
                                                        cPrintAttr.GetMamezuMeasureSize(curPage, SizeF.Width, SizeF.Height, myMamezuMeasureSize)

                                                        'まめ図調整倍率＝（まめ図幅×まめ図調整倍率）／コメント幅
                                                        cPrintPreviewEx.MamezuAdjustScaleX = mamezuMaxTable.sWidth * GazouTouhyouBai / myMamezuMeasureSize.sWidth
                                                        cPrintPreviewEx.MamezuAdjustScaleY = mamezuMaxTable.sheight * GazouTouhyouBai / myMamezuMeasureSize.sheight

                                                        cExcelObjectDraw.Excelオブジェクト描画(1, tmpPageIndex, mamezuMaxTable.sLeft, mamezuMaxTable.sTop_Renamed, mamezuMaxTable.sWidth, mamezuMaxTable.sheight, Version, gwb)
                                                    End If
                                                End If

                                                Select Case tmpCols
                                                    Case 1, 2
                                                        If FlagTitle = True Then
                                                            'タイトルがある場合
                                                            xL = xL + tmpRows + 4
                                                        Else
                                                            'タイトル未使用の場合
                                                            xL = xL + tmpRows + 2
                                                        End If
                                                    Case 3, 4
                                                        If FlagTitle = True Then
                                                            'タイトルがある場合
                                                            xL = xL + tpCommRows + tmpRows + 6
                                                        Else
                                                            'タイトル未使用の場合
                                                            xL = xL + tpCommRows + tmpRows + 4
                                                        End If
                                                End Select

                                                '2018.08.11
                                                Select Case tmpCols
                                                    Case 1, 2
                                                        ssRowTmp = ssRowTmp + tmpRows + 4
                                                    Case 3
                                                        If FlagComment = True Then
                                                            ssRowTmp = ssRowTmp + tpCommRows + tmpRows + 6
                                                        Else
                                                            ssRowTmp = ssRowTmp + tpCommRows + tmpRows + 4
                                                        End If
                                                    Case 4
                                                        If FlagComment = True Then
                                                            ssRowTmp = ssRowTmp + tpCommRows + tmpRows + 6
                                                        Else
                                                            ssRowTmp = ssRowTmp + tpCommRows + tmpRows + 4
                                                        End If

                                                End Select

                                            Next '縦写真枚数
                                            Select Case tmpCols
                                                Case 1, 2
                                                    yL = yL + 4
                                                    ssColTmp = ssColTmp + 4
                                                Case 3, 4
                                                    yL = yL + 2
                                                    ssColTmp = ssColTmp + 2
                                            End Select

                                            xL = xHLP
                                            ssRowTmp = ssRowTmp1

                                        Next  '横写真枚数

                                        If FlagFooter = True AndAlso _
                                            cPublicVar.RTFFooterArray(curPage) <> "" Then
                                            Call cExcelObjectDraw.ExcelRTFFooterSetting(footerRowTmp, yokoMojiColumnTmp, curPage, ws)
                                        End If

                                        ' One page of pictures is counted.
                                        TotalKosu = TotalKosu + tateKosu * yokoKosu

                                        If YokoKosu1 = 1 Then
                                            yL = yHLP

                                            If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) _
                                            Or cPublicVar.m_FlagPageRollExcelSave = False Then
                                                '2015.04.16
                                                xL = xHLP + TotalRow1 + 1
                                                ssRowTmp = ssRowTmp1 + TotalRow1 + 1
                                                yokoMojiRowTmp = yokoMojiRowTmp + TotalRow1 + 1
                                                footerRowTmp = footerRowTmp + TotalRow1 + 1
                                            Else
                                                xL = xHLP + TotalRow1
                                                ssRowTmp = ssRowTmp1 + TotalRow1
                                                yokoMojiRowTmp = yokoMojiRowTmp + TotalRow1
                                                footerRowTmp = footerRowTmp + TotalRow1
                                            End If

                                            xHLP = xL
                                            ssRowTmp1 = ssRowTmp
                                        Else
                                            xL = xHLP

                                            ssRowTmp = ssRowTmp1

                                            yokoMojiRowTmp = yokoMojiRow1Tmp
                                            footerRowTmp = yokoMojiRow2Tmp
                                        End If
                                    Else
                                        ' Nothing is drawn, but the page's pictures are still
                                        ' counted, so picture indexes stay aligned with the pages
                                        ' that follow.
                                        TotalKosu = TotalKosu + tateKosu * yokoKosu
                                    End If

                                    ' One page was used, and the sheet ends here.
                                    curPage = curPage + 1

                                    Exit Do
                                End If
                            Loop While pageLP + ii <= endNum

                            ' One sheet per outer iteration, the same count as the first pass.
                            startTotalKosu = startTotalKosu + 1
                            ' Together with Next, pageLP moves on by ii + 1 per sheet, as in the
                            ' first pass.
                            pageLP = pageLP + ii

                            'コメント位置を第１行第１列へ移動
                            RG1 = ws.Range("A1")
                            RG1.Select()
                            MRComObject(RG1)

                            MRComObject(Cells)

                            MRComObject(ws)
                        Next
                    Else
                        ' Nothing to draw in this group, so the sheets it was given are stepped
                        ' over.
                        startTotalKosu = startTotalKosu + AlbumTabNumCount(groupLP)
                    End If
                Next

                ' Switches the save stage text to the picture object stage.
                cPrintPreviewEx.SetExcelSaveText(cPrintPreviewEx.EnumExcelSaveStageKind.MM_MainPicAutoShape, "")

                '2019.07.09
                If TotalObjectDrawPicNum > 0 Then
                    ' Object progress counts only pictures that have an object, across all groups
                    ' together.
                    With frmProgressBar
                        ' Example: 8 pictures with objects show "1/8" at the start.
                        .Label1.Text = "1/" & CType(TotalObjectDrawPicNum, String)
                        .Label1.Refresh()

                        .ProgressBar1.Maximum = TotalObjectDrawPicNum
                        .ProgressBar1.Value = 0
                        .ProgressBar1.Refresh()
                    End With
                Else
                    '2020.01.17
                    With frmProgressBar
                        ' No pictures have objects, so the labels left from the previous stage are
                        ' cleared.
                        .Label1.Text = System.String.Empty
                        .Label1.Refresh()

                        .lblUnit.Text = System.String.Empty
                        .lblUnit.Refresh()

                        ' With no object pictures, the bar is set to a maximum of 100 and a value
                        ' of 0.
                        .ProgressBar1.Maximum = 100
                        .ProgressBar1.Value = 0
                        .ProgressBar1.Refresh()

                        System.Windows.Forms.Application.DoEvents()
                    End With
                End If

                ' Counted once across all groups.
                OutPutPicNum = 0
                ' Third pass; sheets are counted exactly as in the two passes before.
                startTotalKosu = coverKosu + 1

                For groupLP As Integer = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                    If cPublicVar.m_GroupTabOutPut(groupLP) = False Then Continue For
                    ' As in the other passes, the group's data is loaded before its attributes are
                    ' read.
                    cAlbumMultiShow.AlbumMultiShowSetData(groupLP)

                    If bGroupCoverOK = True Then
                        startTotalKosu = startTotalKosu + 1
                    End If

                    If FlagMulti = True Then
                        startNum = 1
                        endNum = cPrintPreviewEx.GetGroupPageNum(groupLP, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                        '2015.09.15
                        adjustedPageNum = GetAdjustedTotalPageNum(startNum, endNum)
                        endNum = startNum + adjustedPageNum - 1
                    End If

                    ' When no picture has an object, the whole group is stepped over.
                    If TotalObjectDrawPicNum <> 0 Then
                        ' Picture numbering starts from the count before the group's start page,
                        ' as in the grid pass.
                        TotalKosu = cPageAttribute.GetTotalKosu(startNum - 1)

                        curPage = startNum
                        cPrintPreviewEx.SetExcelSaveText(cPrintPreviewEx.EnumExcelSaveStageKind.MM_MainPicAutoShape, "")

                        With frmProgressBar
                            .lblUnit.Text = "枚数" & cPrintPreviewEx.ShowGroupNum(groupLP, TotalValidGroupNum)
                            .lblUnit.Refresh()
                        End With

                        ' Lets the progress form repaint, and lets a cancel register, before the
                        ' group starts.
                        System.Windows.Forms.Application.DoEvents()

                        ' The same sheet walk as the grid pass. Every sheet of the group is
                        ' visited, whether or not its pictures have objects.
                        For pageLP = startNum To endNum
                            tateKosu = cPageAttribute.GetTateNum(curPage)
                            yokoKosu = cPageAttribute.GetYokoNum(curPage)

                            FlagHeader = cPageAttribute.GetFlagHeader(curPage)
                            FlagTitle = cPageAttribute.GetFlagTitle(curPage)
                            FlagComment = cPageAttribute.GetFlagComment(curPage)
                            FlagFooter = cPageAttribute.GetFlagFooter(curPage)

                            FlagTY = cPageAttribute.GetFlagTY(curPage)

                            tmpCols = cPublicVar.tmPageInfo(curPage).tmLayoutStyle + 1
                            '2015.01.08
                            FlagKeisenShow = cPageAttribute.GetKeisenShow(curPage)

                            tmpRows = cPrintPreviewEx.emtmpRows(groupLP)(pageLP)
                            TotalRow = cPrintPreviewEx.emTotalRow(groupLP)(pageLP)
                            TotalCol = cPrintPreviewEx.emTotalCol(groupLP)(pageLP)
                            tateSP = cPrintPreviewEx.emsTop1(groupLP)(pageLP)
                            yokoSP = cPrintPreviewEx.emsLeft1(groupLP)(pageLP)

                            tpCommRows = cPrintPreviewEx.emtmpCommentRows(groupLP)(pageLP)

                            ' The sheet the first pass prepared for this run of blocks.
                            ws = CType(wss.Item(startTotalKosu), Excel.Worksheet)

                            Cells = ws.Cells
                            ws.Activate()

                            RG1 = ws.Range("A1")
                            RG1.Select()
                            MRComObject(RG1)

                            ' The same half split as in the grid pass, so objects land on the same
                            ' blocks.
                            If FlagTY = 0 Then
                                'Yoko線を引くため、TY判定
                                YokoKosu1 = 0
                                TateKosu1 = 1
                                TotalRow1 = TotalRow
                            Else
                                'Yoko線を引くため、TY判定
                                YokoKosu1 = 1
                                TateKosu1 = 0
                                If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) _
                                Or cPublicVar.m_FlagPageRollExcelSave = False Then
                                    TotalRow1 = TotalRow / 2
                                Else
                                    TotalRow1 = (TotalRow - 1) / 2
                                End If
                            End If

                            ' The same column offsets as in the grid pass.
                            Call mSetPicTCPos.SetColPicColTCFor袋とじ(curPage, RealColNum, RealTemp1)

                            ' Number is chosen as in the grid pass, and here it only feeds tpHP.
                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And _
                            cPublicVar.m_FlagPageRollExcelSave = True Then
                                'Excel保存時の画像配置位置が１行目にずれる
                                '2012.01.17
                                If FlagTY = 0 Then
                                    Number = 1
                                Else
                                    Number = 2
                                End If
                            Else
                                Number = 1
                            End If

                            ' tpHP is the first picture row on the sheet, built from header,
                            ' title, top margin (tateSP) and Number. Example: two columns with
                            ' header and title and Number = 1 gives row 6. Layout 4 does not add
                            ' Number.
                            Select Case tmpCols
                                Case 1
                                    If FlagHeader = True Then
                                        ' Single column: a header pushes the first picture row
                                        ' down; otherwise the top margin decides. Example: a
                                        ' header with Number = 2 gives row 5.
                                        tpHP = 3 + Number
                                    Else
                                        If tateSP = 0 Then
                                            tpHP = 1 + Number
                                        Else
                                            tpHP = 2 + Number
                                        End If
                                    End If

                                    Exit Select
                                Case 2
                                    If FlagHeader = True Then
                                        If FlagTitle = True Then
                                            ' With both a header and a title, the first picture
                                            ' sits two rows lower than with a header alone.
                                            tpHP = 5 + Number
                                        Else
                                            tpHP = 3 + Number
                                        End If
                                    Else
                                        If tateSP = 0 Then
                                            If FlagTitle = True Then
                                                tpHP = 3 + Number
                                            Else
                                                tpHP = 1 + Number
                                            End If
                                        Else
                                            If FlagTitle = True Then
                                                tpHP = 4 + Number
                                            Else
                                                tpHP = 2 + Number
                                            End If
                                        End If
                                    End If

                                    Exit Select
                                Case 3
                                    If FlagHeader = True Then
                                        If FlagTitle = True Then
                                            tpHP = 5 + Number
                                        Else
                                            tpHP = 3 + Number
                                        End If
                                    Else
                                        If tateSP = 0 Then
                                            If FlagTitle = True Then
                                                tpHP = 3 + Number
                                            Else
                                                tpHP = 1 + Number
                                            End If
                                        Else
                                            If FlagTitle = True Then
                                                tpHP = 4 + Number
                                            Else
                                                tpHP = 2 + Number
                                            End If
                                        End If
                                    End If

                                    Exit Select
                                Case 4
                                    '写コメント記載有
                                    If FlagHeader = True Then
                                        ' Layout 4 uses fixed rows: 3 with a header, otherwise 1
                                        ' or 2 depending on the top margin.
                                        tpHP = 3
                                    Else
                                        If tateSP = 0 Then
                                            tpHP = 1
                                        Else
                                            tpHP = 2
                                        End If
                                    End If

                                    Exit Select
                            End Select

                            ' cntr3 is the first picture column. It gets the same one-column shift
                            ' for side-by-side roll save as the grid pass. cntr4 stays 1, so cntr3
                            ' + cntr4 − 1 is cntr3.
                            If yokoSP = 0 Then
                                ' First picture column: 1 with no left margin, 2 otherwise.
                                cntr3 = 1
                            Else
                                cntr3 = 2
                            End If

                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And _
                            cPublicVar.m_FlagPageRollExcelSave = True AndAlso _
                            FlagTY = 0 Then
                                'Excel保存時の画像配置位置が１行目にずれる
                                cntr3 = cntr3 + 1
                            End If

                            ' cntr4 never changes, so the width is always measured at column cntr3
                            ' + RealColNum(0).
                            cntr4 = 1

                            ' tmpCellRows is the picture height in rows: tmpRows + 3 for a single
                            ' column with a title, tmpRows + 1 otherwise.
                            Select Case tmpCols
                                Case 1
                                    If FlagTitle = True Then
                                        ' Example: tmpRows = 8 with a title gives 11 rows.
                                        tmpCellRows = tmpRows + 3
                                    Else
                                        tmpCellRows = tmpRows + 1
                                    End If

                                    Exit Select
                                Case 2, 3, 4
                                    tmpCellRows = tmpRows + 1

                                    Exit Select
                            End Select

                            ' Starting values only; each block recomputes them from tpHP and ii.
                            xL = tpHP
                            yL = cntr3

                            ' Block counter, reset for every sheet.
                            ii = 0

                            Do
                                If cPageAttribute.IsLayoutDifferent(curPage, curPage + 1) = False Then
                                    ' Block origin is tpHP plus ii × TotalRow. Example: tpHP = 4,
                                    ' TotalRow = 50 and ii = 1 give row 54.
                                    xHLP = tpHP + ii * TotalRow
                                    yHLP = cntr3
                                    xL = xHLP
                                    yL = yHLP

                                    For ii1 = 0 To TateKosu1
                                        For jj1 = 0 To YokoKosu1
                                            ' The two orders walk the pictures differently, but
                                            ' each gives a picture position the same index the
                                            ' grid pass gives it.
                                            If cPublicVar.FlagTYArray = True Then
                                                For i = 0 To yokoKosu - 1
                                                    For j = 0 To tateKosu - 1
                                                        ' Picture index with FlagTYArray: numbering runs
                                                        ' down each column first. Example: tateKosu = 3,
                                                        ' TotalKosu = 12, i = 1, j = 0 gives 3 + 0 + 1 + 12
                                                        ' = 16.
                                                        tmpPageIndex = i * tateKosu + j + 1 + TotalKosu

                                                        ' Progress counts only pictures that have an object,
                                                        ' while the draw call below runs for every picture
                                                        ' position.
                                                        If cAlbumObjectDraw.IsObjectExists(0, tmpPageIndex) Then
                                                            ' Only pictures with an object move the progress bar
                                                            ' on. The label shows the bar's own value against
                                                            ' the total.
                                                            With frmProgressBar
                                                                cPrintPreviewEx.ProgressBarInc(.ProgressBar1)
                                                                .Label1.Text = CType(.ProgressBar1.Value, String) & "/" & CType(TotalObjectDrawPicNum, String)
                                                                .Label1.Refresh()
                                                                OutPutPicNum = OutPutPicNum + 1
                                                                cPrintPreviewEx.SetProgressBar2PicObjectValue(OutPutPicNum, TotalObjectDrawPicNum)
                                                            End With
                                                        End If

                                                        System.Windows.Forms.Application.DoEvents()

                                                        ' A cancel saves what has been drawn so far and
                                                        ' returns, as in the grid pass.
                                                        If cPublicVar.m_FlagBreak = True Then
                                                            Beep()
                                                            cAlbumLayout.m_FlagPrePrint = False

                                                            frmProgressBar.Hide()

                                                            cPrintPreviewEx.ExcelFileSave(tmpPath, ws, wss, gwb, gwbs, crApp)

                                                            Exit Sub
                                                        End If

                                                        With ws
                                                            ' The left edge in points is the width of the
                                                            ' columns before the picture column. Example: yL = 2
                                                            ' and RealColNum(ii1) = 1 measure columns A:B.
                                                            If yL + RealColNum(ii1) = 1 Then
                                                                sLeft = 0
                                                            Else
                                                                RG1 = CType(Cells.Item(1, 1), Excel.Range)
                                                                RG2 = CType(Cells.Item(1, yL - 1 + RealColNum(ii1)), Excel.Range)
                                                                RG = .Range(RG1, RG2)
                                                                sLeft = CSng(RG.Width)
                                                                MRComObject(RG1)
                                                                MRComObject(RG2)
                                                                MRComObject(RG)
                                                            End If

                                                            ' Top edge in points: 0 in row 1, otherwise the
                                                            ' total height of the rows above xL as given by
                                                            ' GetTotalRowHeight.
                                                            If xL = 1 Then
                                                                [sTop] = 0
                                                            Else
                                                                ' GetTotalRowHeight receives the row and the sheet.
                                                                ' Row 1 is handled here directly as 0.
                                                                [sTop] = cPrintPreviewEx.GetTotalRowHeight(xL, ws)
                                                            End If

                                                            ' Width and height are always measured on the first
                                                            ' picture column and the first picture rows (tpHP),
                                                            ' so every picture object on the page gets the same
                                                            ' size. Only its position changes from one picture
                                                            ' to the next.
                                                            RG1 = CType(Cells.Item(1, cntr3 + cntr4 - 1 + RealColNum(0)), Excel.Range)
                                                            ' The width of one picture column.
                                                            sWidth = CSng(RG1.Width)
                                                            MRComObject(RG1)

                                                            ' Example: tpHP = 4 and tmpCellRows = 11 measure
                                                            ' rows 4 to 14.
                                                            RG1 = CType(Cells.Item(tpHP, 1), Excel.Range)
                                                            RG2 = CType(Cells.Item(tpHP + tmpCellRows - 1, 1), Excel.Range)
                                                            RG = .Range(RG1, RG2)
                                                            sHeight = CSng(RG.Height)
                                                            MRComObject(RG1)
                                                            MRComObject(RG2)
                                                            MRComObject(RG)
                                                        End With

                                                        ' The object is drawn with first argument 0, at the
                                                        ' measured rectangle.
                                                        cExcelObjectDraw.Excelオブジェクト描画(0, tmpPageIndex, sLeft, [sTop], sWidth, sHeight, Version, gwb)

                                                        ' For three or four columns this row step adds
                                                        ' tpCommRows only when comments are on, unlike the
                                                        ' grid pass.
                                                        Select Case tmpCols
                                                            Case 1, 2
                                                                If FlagTitle = True Then
                                                                    xL = xL + tmpRows + 4
                                                                Else
                                                                    xL = xL + tmpRows + 2
                                                                End If
                                                            Case 3, 4
                                                                If FlagTitle = True Then
                                                                    If FlagComment = True Then
                                                                        xL = xL + tpCommRows + tmpRows + 6
                                                                    Else
                                                                        xL = xL + tmpRows + 4
                                                                    End If
                                                                Else
                                                                    If FlagComment = True Then
                                                                        xL = xL + tmpRows + tpCommRows + 4
                                                                    Else
                                                                        xL = xL + tmpRows + 2
                                                                    End If
                                                                End If
                                                        End Select
                                                    Next

                                                    ' After a column, the column moves right by the
                                                    ' layout's column step and the rows return to the
                                                    ' origin.
                                                    Select Case tmpCols
                                                        Case 1, 2
                                                            yL = yL + 4
                                                        Case 3, 4
                                                            yL = yL + 2
                                                    End Select

                                                    xL = xHLP
                                                Next
                                            Else
                                                ' Row-first order: i walks rows and j walks columns.
                                                ' So yL steps inside the j loop, and xL steps after
                                                ' each row.
                                                For i = 0 To tateKosu - 1
                                                    For j = 0 To yokoKosu - 1
                                                        ' Otherwise numbering runs across each row first.
                                                        ' Example: yokoKosu = 2, TotalKosu = 12, i = 0, j =
                                                        ' 1 gives 14. The grid pass computes the same index
                                                        ' for the same picture position.
                                                        tmpPageIndex = i * yokoKosu + j + 1 + TotalKosu

                                                        If cAlbumObjectDraw.IsObjectExists(0, tmpPageIndex) Then
                                                            With frmProgressBar
                                                                cPrintPreviewEx.ProgressBarInc(.ProgressBar1)
                                                                .Label1.Text = CType(.ProgressBar1.Value, String) & "/" & CType(TotalObjectDrawPicNum, String)
                                                                .Label1.Refresh()
                                                                OutPutPicNum = OutPutPicNum + 1
                                                                cPrintPreviewEx.SetProgressBar2PicObjectValue(OutPutPicNum, TotalObjectDrawPicNum)
                                                            End With
                                                        End If

                                                        System.Windows.Forms.Application.DoEvents()

                                                        If cPublicVar.m_FlagBreak = True Then
                                                            Beep()
                                                            cAlbumLayout.m_FlagPrePrint = False

                                                            frmProgressBar.Hide()

                                                            cPrintPreviewEx.ExcelFileSave(tmpPath, ws, wss, gwb, gwbs, crApp)

                                                            Exit Sub
                                                        End If

                                                        With ws
                                                            If yL + RealColNum(ii1) = 1 Then
                                                                sLeft = 0
                                                            Else
                                                                RG1 = CType(Cells.Item(1, 1), Excel.Range)
                                                                RG2 = CType(Cells.Item(1, yL - 1 + RealColNum(ii1)), Excel.Range)
                                                                RG = .Range(RG1, RG2)
                                                                sLeft = CSng(RG.Width)
                                                                MRComObject(RG1)
                                                                MRComObject(RG2)
                                                                MRComObject(RG)
                                                            End If

                                                            If xL = 1 Then
                                                                [sTop] = 0
                                                            Else
                                                                [sTop] = cPrintPreviewEx.GetTotalRowHeight(xL, ws)
                                                            End If

                                                            RG1 = CType(Cells.Item(1, cntr3 + cntr4 - 1 + RealColNum(0)), Excel.Range)
                                                            sWidth = CSng(RG1.Width)
                                                            MRComObject(RG1)

                                                            RG1 = CType(Cells.Item(tpHP, 1), Excel.Range)
                                                            RG2 = CType(Cells.Item(tpHP + tmpCellRows - 1, 1), Excel.Range)
                                                            RG = .Range(RG1, RG2)
                                                            sHeight = CSng(RG.Height)
                                                            MRComObject(RG1)
                                                            MRComObject(RG2)
                                                            MRComObject(RG)
                                                        End With

                                                        cExcelObjectDraw.Excelオブジェクト描画(0, tmpPageIndex, sLeft, [sTop], sWidth, sHeight, Version, gwb)

                                                        Select Case tmpCols
                                                            Case 1, 2
                                                                ' Column step within the row.
                                                                yL = yL + 4
                                                            Case 3, 4
                                                                yL = yL + 2
                                                        End Select
                                                    Next

                                                    ' Back to the half's left edge before the next row.
                                                    yL = yHLP

                                                    Select Case tmpCols
                                                        Case 1, 2
                                                            If FlagTitle = True Then
                                                                xL = xL + tmpRows + 4
                                                            Else
                                                                xL = xL + tmpRows + 2
                                                            End If
                                                        Case 3, 4
                                                            If FlagTitle = True Then
                                                                If FlagComment = True Then
                                                                    xL = xL + tpCommRows + tmpRows + 6
                                                                Else
                                                                    xL = xL + tmpRows + 4
                                                                End If
                                                            Else
                                                                If FlagComment = True Then
                                                                    xL = xL + tmpRows + tpCommRows + 4
                                                                Else
                                                                    xL = xL + tmpRows + 2
                                                                End If
                                                            End If
                                                    End Select
                                                Next
                                            End If

                                            ' Numbering carries on into the second half, as in the
                                            ' grid pass.
                                            TotalKosu = TotalKosu + tateKosu * yokoKosu

                                            ' Stacked halves: the lower half starts TotalRow1 rows
                                            ' further down, plus one separating row outside roll
                                            ' save.
                                            If YokoKosu1 = 1 Then
                                                yL = yHLP

                                                If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) _
                                                Or cPublicVar.m_FlagPageRollExcelSave = False Then
                                                    xL = xHLP + TotalRow1 + 1
                                                Else
                                                    xL = xHLP + TotalRow1
                                                End If

                                                ' The lower half's origin replaces xHLP.
                                                xHLP = xL
                                            Else
                                                ' Side by side: back to the block's top row for the
                                                ' right half.
                                                xL = xHLP
                                            End If
                                        Next

                                        ' Right half of a side-by-side pair; yHLP follows the
                                        ' move.
                                        If TateKosu1 = 1 Then
                                            If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) _
                                            Or cPublicVar.m_FlagPageRollExcelSave = False Then
                                                yL = CInt(TotalCol / 2 + 1)
                                            Else
                                                yL = CInt((TotalCol - 1) / 2)
                                            End If

                                            yL = yL + yHLP
                                            ' yHLP also follows here, so the right half's rows
                                            ' return to its own left edge.
                                            yHLP = yL
                                        End If
                                    Next

                                    ' The same sheet-ending rule as in the other passes, which
                                    ' keeps the split into sheets identical.
                                    If pageLP + ii < endNum AndAlso _
                                        cPageAttribute.IsLayoutDifferent(curPage, curPage + 2) = True Then
                                        '2つ目pageがdifferentになる場合
                                        curPage = curPage + 2

                                        Exit Do
                                    End If

                                    ' A pair was handled: one block and two pages on.
                                    ii = ii + 1
                                    curPage = curPage + 2
                                Else
                                    ' Single-page block: the same placement as above using index 0
                                    ' only, after which the sheet ends.
                                    xHLP = tpHP + ii * TotalRow
                                    ' The same origin as a pair's block.
                                    yHLP = cntr3
                                    xL = xHLP
                                    yL = yHLP

                                    If cPublicVar.FlagTYArray = True Then
                                        For i = 0 To yokoKosu - 1
                                            For j = 0 To tateKosu - 1
                                                tmpPageIndex = i * tateKosu + j + 1 + TotalKosu

                                                If cAlbumObjectDraw.IsObjectExists(0, tmpPageIndex) Then
                                                    With frmProgressBar
                                                        cPrintPreviewEx.ProgressBarInc(.ProgressBar1)
                                                        .Label1.Text = CType(.ProgressBar1.Value, String) & "/" & CType(TotalObjectDrawPicNum, String)
                                                        .Label1.Refresh()
                                                        OutPutPicNum = OutPutPicNum + 1
                                                        cPrintPreviewEx.SetProgressBar2PicObjectValue(OutPutPicNum, TotalObjectDrawPicNum)
                                                    End With
                                                End If

                                                System.Windows.Forms.Application.DoEvents()

                                                If cPublicVar.m_FlagBreak = True Then
                                                    Beep()
                                                    cAlbumLayout.m_FlagPrePrint = False

                                                    frmProgressBar.Hide()

                                                    cPrintPreviewEx.ExcelFileSave(tmpPath, ws, wss, gwb, gwbs, crApp)

                                                    Exit Sub
                                                End If

                                                With ws
                                                    If yL + RealColNum(0) = 1 Then
                                                        sLeft = 0
                                                    Else
                                                        RG1 = CType(Cells.Item(1, 1), Excel.Range)
                                                        RG2 = CType(Cells.Item(1, yL - 1 + RealColNum(0)), Excel.Range)
                                                        RG = .Range(RG1, RG2)
                                                        sLeft = CSng(RG.Width)
                                                        MRComObject(RG1)
                                                        MRComObject(RG2)
                                                        MRComObject(RG)
                                                    End If

                                                    If xL = 1 Then
                                                        [sTop] = 0
                                                    Else
                                                        [sTop] = cPrintPreviewEx.GetTotalRowHeight(xL, ws)
                                                    End If

                                                    RG1 = CType(Cells.Item(1, cntr3 + cntr4 - 1 + RealColNum(0)), Excel.Range)
                                                    sWidth = CSng(RG1.Width)
                                                    MRComObject(RG1)

                                                    RG1 = CType(Cells.Item(tpHP, 1), Excel.Range)
                                                    RG2 = CType(Cells.Item(tpHP + tmpCellRows - 1, 1), Excel.Range)
                                                    RG = .Range(RG1, RG2)
                                                    sHeight = CSng(RG.Height)
                                                    MRComObject(RG1)
                                                    MRComObject(RG2)
                                                    MRComObject(RG)
                                                End With

                                                cExcelObjectDraw.Excelオブジェクト描画(0, tmpPageIndex, sLeft, [sTop], sWidth, sHeight, Version, gwb)

                                                Select Case tmpCols
                                                    Case 1, 2
                                                        If FlagTitle = True Then
                                                            xL = xL + tmpRows + 4
                                                        Else
                                                            xL = xL + tmpRows + 2
                                                        End If
                                                    Case 3, 4
                                                        If FlagTitle = True Then
                                                            If FlagComment = True Then
                                                                xL = xL + tpCommRows + tmpRows + 6
                                                            Else
                                                                xL = xL + tmpRows + 4
                                                            End If
                                                        Else
                                                            If FlagComment = True Then
                                                                xL = xL + tmpRows + tpCommRows + 4
                                                            Else
                                                                xL = xL + tmpRows + 2
                                                            End If
                                                        End If
                                                End Select
                                            Next

                                            Select Case tmpCols
                                                Case 1, 2
                                                    yL = yL + 4
                                                Case 3, 4
                                                    yL = yL + 2
                                            End Select

                                            xL = xHLP
                                        Next
                                    Else
                                        For i = 0 To tateKosu - 1
                                            For j = 0 To yokoKosu - 1
                                                tmpPageIndex = i * yokoKosu + j + 1 + TotalKosu

                                                If cAlbumObjectDraw.IsObjectExists(0, tmpPageIndex) Then
                                                    With frmProgressBar
                                                        cPrintPreviewEx.ProgressBarInc(.ProgressBar1)
                                                        .Label1.Text = CType(.ProgressBar1.Value, String) & "/" & CType(TotalObjectDrawPicNum, String)
                                                        .Label1.Refresh()
                                                        OutPutPicNum = OutPutPicNum + 1
                                                        cPrintPreviewEx.SetProgressBar2PicObjectValue(OutPutPicNum, TotalObjectDrawPicNum)
                                                    End With
                                                End If

                                                System.Windows.Forms.Application.DoEvents()

                                                If cPublicVar.m_FlagBreak = True Then
                                                    Beep()
                                                    cAlbumLayout.m_FlagPrePrint = False

                                                    frmProgressBar.Hide()

                                                    cPrintPreviewEx.ExcelFileSave(tmpPath, ws, wss, gwb, gwbs, crApp)

                                                    Exit Sub
                                                End If

                                                With ws
                                                    If yL + RealColNum(0) = 1 Then
                                                        sLeft = 0
                                                    Else
                                                        RG1 = CType(Cells.Item(1, 1), Excel.Range)
                                                        RG2 = CType(Cells.Item(1, yL - 1 + RealColNum(0)), Excel.Range)
                                                        RG = .Range(RG1, RG2)
                                                        sLeft = CSng(RG.Width)
                                                        MRComObject(RG1)
                                                        MRComObject(RG2)
                                                        MRComObject(RG)
                                                    End If

                                                    If xL = 1 Then
                                                        [sTop] = 0
                                                    Else
                                                        [sTop] = cPrintPreviewEx.GetTotalRowHeight(xL, ws)
                                                    End If

                                                    RG1 = CType(Cells.Item(1, cntr3 + cntr4 - 1 + RealColNum(0)), Excel.Range)
                                                    sWidth = CSng(RG1.Width)
                                                    MRComObject(RG1)

                                                    RG1 = CType(Cells.Item(tpHP, 1), Excel.Range)
                                                    RG2 = CType(Cells.Item(tpHP + tmpCellRows - 1, 1), Excel.Range)
                                                    RG = .Range(RG1, RG2)
                                                    sHeight = CSng(RG.Height)
                                                    MRComObject(RG1)
                                                    MRComObject(RG2)
                                                    MRComObject(RG)
                                                End With

                                                cExcelObjectDraw.Excelオブジェクト描画(0, tmpPageIndex, sLeft, [sTop], sWidth, sHeight, Version, gwb)

                                                Select Case tmpCols
                                                    Case 1, 2
                                                        yL = yL + 4
                                                    Case 3, 4
                                                        yL = yL + 2
                                                End Select
                                            Next

                                            yL = yHLP

                                            Select Case tmpCols
                                                Case 1, 2
                                                    If FlagTitle = True Then
                                                        xL = xL + tmpRows + 4
                                                    Else
                                                        xL = xL + tmpRows + 2
                                                    End If
                                                Case 3, 4
                                                    If FlagTitle = True Then
                                                        If FlagComment = True Then
                                                            xL = xL + tpCommRows + tmpRows + 6
                                                        Else
                                                            xL = xL + tmpRows + 4
                                                        End If
                                                    Else
                                                        If FlagComment = True Then
                                                            xL = xL + tmpRows + tpCommRows + 4
                                                        Else
                                                            xL = xL + tmpRows + 2
                                                        End If
                                                    End If
                                            End Select
                                        Next
                                    End If

                                    ' Counts the single page's pictures.
                                    TotalKosu = TotalKosu + tateKosu * yokoKosu

                                    If YokoKosu1 = 1 Then
                                        yL = yHLP

                                        If (CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave) _
                                        Or cPublicVar.m_FlagPageRollExcelSave = False Then
                                            xL = xHLP + TotalRow1 + 1
                                        Else
                                            xL = xHLP + TotalRow1
                                        End If

                                        xHLP = xL
                                    Else
                                        xL = xHLP
                                    End If

                                    ' One page was used, and the sheet ends.
                                    curPage = curPage + 1

                                    Exit Do
                                End If
                            Loop While pageLP + ii <= endNum

                            ' One sheet per outer iteration, as in the other passes.
                            startTotalKosu = startTotalKosu + 1
                            ' pageLP moves on with Next as in the other passes.
                            pageLP = pageLP + ii

                            RG1 = ws.Range("A1")
                            RG1.Select()
                            MRComObject(RG1)
                            MRComObject(Cells)
                            ' The sheet is released at the end of each iteration.
                            MRComObject(ws)
                        Next
                    Else
                        ' Steps over the group's sheets when no picture has an object.
                        startTotalKosu = startTotalKosu + AlbumTabNumCount(groupLP)
                    End If
                Next

                'm_AlbumTabIndex（現在のタブ位置）に表示固定する
                cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)

                ' Screen updating comes back on only after every pass. The displayed group tab was
                ' restored just before, because each pass switches the group data.
                .ScreenUpdating = True

                ' Releases the last sheet reference before the sheets are walked once more.
                MRComObject(ws)

                'カーソル位置微調整
                For kc = 1 To wss.Count
                    ' Leaves A1 selected on every sheet and sheet 1 active in the saved workbook.
                    ws = CType(wss.Item(kc), Excel.Worksheet)
                    ws.Activate()

                    RG1 = ws.Range("A1")
                    RG1.Select()
                    MRComObject(RG1)
                    MRComObject(ws)
                Next

                ws = CType(wss.Item(1), Excel.Worksheet)
                ' Sheet 1 is left active.
                ws.Activate()

                RG1 = ws.Range("A1")
                RG1.Select()
                MRComObject(RG1)
                MRComObject(ws)

                ' The sketch object list is released here on success and in the handler on
                ' failure.
                cPrintPreviewEx.ReleaseMamezuObjectArrayList()

                ' From here on, an exception no longer closes the workbook or quits Excel. The
                ' handler then only restores the group data and shows the message.
                bForceExit = False

                ' Saves the workbook. An exception raised here is still caught, but with
                ' bForceExit False the handler neither closes the workbook nor quits Excel.
                cPrintPreviewEx.ExcelFileSave(tmpPath, ws, wss, gwb, gwbs, crApp)
            End With

        Catch ee As Exception

            ' Failure while building: the workbook is closed without saving, so no half-built file
            ' is written, and Excel is told to quit.
            If bForceExit = True Then
                ' The sketch list is released first on the failure path, before the COM
                ' references.
                cPrintPreviewEx.ReleaseMamezuObjectArrayList()

                ' Closes the progress form; the cancel paths only hide it.
                frmProgressBar.Close()

                ' These COM variables were set to Nothing at the start, so each has a defined
                ' value when it is released here.
                MRComObject(RG1)
                MRComObject(RG2)
                MRComObject(Cells)

                MRComObject(ws)
                MRComObject(wss)

                ' Closes without saving, so the close itself writes none of this run's changes.
                gwb.Close(SaveChanges:=False)
                MRComObject(gwb)

                MRComObject(gwbs)

                ' Excel is quit, and its application object is released last.
                crApp.Quit()
                MRComObject(crApp)
            End If

            '2019.01.15
            cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)

            '2010.03.08
            MessageBox.Show("Excel保存に失敗しました。" + ControlChars.CrLf + ee.Message, "Excel出力", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

#End Region

#End Region

End Module
