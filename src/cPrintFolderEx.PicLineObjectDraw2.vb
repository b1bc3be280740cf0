Imports Excel = Microsoft.Office.Interop.Excel

Partial Module cPrintFolderEx

    ''' <summary>
    ''' Works on the workbook already written at tmpPath, visiting the same sheet sequence three
    ''' times. The first visit sets print areas and page breaks. After MakeBitmapAndPasteAsJpeg
    ''' pastes the page images, the second visit draws lines, titles, comments, headers, footers
    ''' and Mamezu. The third visit places picture objects. Zero for both startNum and endNum
    ''' means each tab's own full page range. TotalObjectDrawPicNum drives the last progress
    ''' bar, and a value of 0 leaves that pass unrun while RowNum still advances.
    ''' </summary>
    Public Sub 画像罫線オブジェクト描画2For袋とじ(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal tmpPath As String, _
                                              ByVal startNum As Integer, ByVal endNum As Integer, _
                                              ByVal PicTotalKosu As Integer, ByVal TotalObjectDrawPicNum As Integer)

        ' SStartRowN and SStartColN are the moving row and column of the current picture cell.
        ' XStep1 and XStep2 hold the top row and left column of the current half, and the cursor
        ' returns to them after each column or row of pictures. StartRowS and StartColS keep the
        ' sheet's origin so the next sheet can start again from it.
        Dim SStartColN As Integer
        Dim XStep2 As Integer
        Dim StartColS As Integer
        Dim scWidthBefore As Single
        Dim XStep1 As Integer
        Dim StartRowS As Integer
        Dim scWidthTTL As Single
        Dim ObjStartCol As Integer
        Dim ObjColCount As Integer
        Dim scObjWidthTTL As Single
        ' dHV holds the numeric Excel version read once from the running instance. It chooses the
        ' decorative frame for the cover, and it is passed to the title, line and object helpers.
        Dim dHV As Single
        Dim sScaleWithoutReport As Single
        Dim FlagPageRoll As Boolean
        Dim FlagAutoTotalPageNum As Boolean
        Dim FlagMamezu As Boolean
        Dim FlagKeisenAutoShape As Boolean
        Dim blnMamezuHide As Boolean
        Dim blnPictureHide As Boolean
        Dim blnTitleHide As Boolean
        Dim FlagExcelWorking As Boolean
        Dim rowXEnd1_2 As Integer
        Dim rowXEnd1 As Integer
        Dim colYEnd1 As Integer
        Dim colYStart1 As Integer
        Dim rowYEnd1_2 As Integer
        Dim rowYEnd1 As Integer
        Dim lngOuter As Integer
        Dim lngInner As Integer
        Dim lngTateNumTY As Integer
        Dim FolderNum As Integer
        Dim CommentStyleColor As Integer
        Dim lngYokoNumTY As Integer
        Dim CommentFontSize As Single
        ' mMeasureSize is filled by GetMamezuMeasureSize and used only as the divisor of the two
        ' Mamezu scale factors.
        Dim mMeasureSize As cPrinterSetting.RectFEx
        ' asMamezu is handed to GetIntersectedMamezuSize and read after that call. Its left, top,
        ' width and height are the placement given to the Mamezu draw with kind 1.
        Dim asMamezu As cPrinterSetting.RectFEx
        ' asPic holds the value returned by GetIntersectedMamezuSize. It goes both to the
        ' line-visibility test and to 罫線描画.
        Dim asPic As cPrinterSetting.RectFEx
        Dim lngPageNum As Integer
        Dim PicNum As Integer
        Dim YEND As Integer
        Dim TotalKosu As Integer
        Dim SStartRowN As Integer
        Dim scObjWidthBefore As Single
        Dim tmpEndRow As Integer
        Dim scHeightBefore As Single
        Dim scaleMMR1 As Single
        Dim UnderHeaderTitleCommentTop As Integer
        Dim ObjRowCount As Integer
        Dim scHeightTTL As Single
        Dim sLineSpace As Single
        Dim CommentSize As SizeF
        Dim lngAllPageStartNum As Integer
        Dim RowNum As Integer
        Dim sLeft1 As Single
        Dim YSplit As Integer
        Dim sTop1 As Single
        Dim strMsg1 As String
        Dim SStartTitleColN1 As Integer
        Dim SStartTitleColN As Integer
        Dim StartTitleColNum As Integer
        Dim SStartTitleRowN As Integer
        Dim StartTitleRowNum As Integer
        Dim SStartTitleRowN1 As Integer
        ' blnFlagTY is an Integer, not a Boolean, and every test compares it with 0. Zero means
        ' the two folded pages sit side by side; any other value means they are stacked.
        Dim blnFlagTY As Integer
        Dim tmpCommentRows As Integer
        Dim blnFlagComment As Boolean
        Dim blnFlagFooter As Boolean
        Dim blnFlagHeader As Boolean
        Dim blnFlagKeisen As Boolean
        Dim RealPageH As Integer
        Dim blnCoverSet As Boolean
        Dim blnGroupCoverSet As Boolean
        Dim blnFlagTitle As Boolean
        Dim tmpRows As Integer
        Dim LayoutStyle As Integer
        Dim lngTateNum As Integer
        Dim TotalPageNum As Integer
        Dim lngYokoNum As Integer
        Dim XStart As Integer
        Dim YStart As Integer
        Dim endCol As Integer
        Dim endRow As Integer

        Dim xlRange4 As Object
        Dim xlWindow As Object
        ' A new Excel instance is started here, and the workbook is opened before the Try. A
        ' failure while opening it is therefore not caught below and propagates to the caller.
        ' Once inside the Try, the instance is released either by ExcelFileSave or by the
        ' Catch cleanup.
        Dim xlApp As New Excel.Application
        Dim xlBook As Excel.Workbook
        Dim xlBooks As Excel.Workbooks
        ' The Workbooks collection is held in its own variable so it can be released on its own,
        ' both in the open failure path just below and in the final save or cleanup.
        xlBooks = xlApp.Workbooks
        Try
            ' Only the open is guarded here. Its Catch releases the collection and quits Excel,
            ' then rethrows, so the caller sees the original exception.
            xlBook = xlBooks.Open(tmpPath)
        Catch
            MRComObject(xlBooks, False)
            xlApp.Quit()
            MRComObject(xlApp, False)
            Throw
        End Try
        Dim xlCells As Excel.Range
        Dim xlhPageBreak As Object
        Dim xlhPageBreaks As Object
        Dim xlGroupPageSetup As Object
        Dim xlRange5 As Object
        Dim xlRange As Excel.Range
        Dim xlRange2 As Excel.Range
        Dim xlRange3 As Excel.Range
        Dim xlhpb As Object
        Dim tmpDailyExcelSheet As Object
        Dim xlView As Object
        Dim xlPageSetup As Object
        Dim CoverExcelSheet As Excel.Worksheet
        Dim xlSheets As Excel.Sheets
        ' xlSheets is indexed by 1-based worksheet position. Every xlSheets(RowNum) lookup below
        ' depends on the cover, group cover and page sheets already being in that order in the
        ' saved workbook.
        xlSheets = xlBook.Worksheets

        ' The sheet and range references start out as Nothing. The Catch below can run before any
        ' of them is assigned, and it passes them to MRComObject.
        CoverExcelSheet = Nothing
        ' Each array has indexes 0 and 1, one per half of a folded sheet, and SetColPicColTCFor袋とじ
        ' fills them for each sheet. Array1 holds the column offsets added to the title and object
        ' start columns, and Array2 those added to the comment and line start columns.
        Dim ColPicColTCArray2(1) As Integer
        Dim ColPicColTCArray1(1) As Integer
        tmpDailyExcelSheet = Nothing
        xlCells = Nothing
        xlRange = Nothing
        xlRange2 = Nothing
        xlRange3 = Nothing
        xlRange4 = Nothing
        xlRange5 = Nothing
        xlView = Nothing
        xlGroupPageSetup = Nothing

        ' Both arguments zero means every output tab computes its own full page range. The
        ' flag is captured here because startNum and endNum are overwritten inside each tab
        ' loop, so testing them later would give the wrong answer.
        FlagAutoTotalPageNum = ((startNum = 0) And (endNum = 0))
        xlhpb = Nothing
        xlPageSetup = Nothing

        ' This call is the only place in this method that can give scaleMMR1 a value. The
        ' Mamezu scale factors multiply by it later.
        SetExcelRowFactor(xlApp, scaleMMR1)

        Dim lngTotalPageNum As Integer
        ' blnMamezuArray stays Nothing until the first page sheet is visited in the first pass. If
        ' no tab is marked for output, it reaches MakeBitmapAndPasteAsJpeg still as Nothing.
        Dim blnMamezuArray() As Boolean
        Dim OutputRow As Integer
        ' intPicKosu counts placed picture objects across all tabs. It is reset once before the
        ' object pass and drives the overall object progress value.
        Dim intPicKosu As Integer
        ' intPagCount counts the sheets that had drawing work across all tabs in the drawing pass.
        ' Because it is passed before being incremented, the first such sheet reports 0.
        Dim intPagCount As Integer
        ' intRealGroupNum is computed once and passed to ShowGroupNum, so each group label can
        ' show its position among the valid groups.
        Dim intRealGroupNum As Integer
        Dim FirstVbreakCount As Integer
        Dim SheetNum As Integer

        Try

            frmAlbum.Cursor = Cursors.Default

            ' The flag is set as the first step inside the Try. Any exception from here on runs
            ' the full cleanup in the Catch, including closing the workbook and quitting Excel.
            FlagExcelWorking = True

            ' blnCoverSet and blnGroupCoverSet are passed here and read afterwards. They decide
            ' whether sheet 1 is a cover and whether each output tab begins with one group cover
            ' sheet. All three passes step RowNum by them.
            SetCoverAndGroupCover(cPrinterSetting.vbReportOutPut.MM_ExcelSave, blnCoverSet, blnGroupCoverSet)

            ' Val reads the leading number of the version string, for example 14 from a string
            ' beginning "14.0". The value gates the decorative frame here and is passed on to
            ' every drawing helper.
            dHV = Val(xlApp.Version)

            ' lngAllPageStartNum is 1 when sheet 1 is a cover, so the page sheets begin at
            ' index lngAllPageStartNum + 1.
            If blnCoverSet = False Then
                lngAllPageStartNum = 0
            Else
                If dHV >= 14.0 Then
                    ' The decorative frame is set only for versions 14 and later, and only when
                    ' there is a cover.
                    SetDecorativeFrameForExcel(xlApp, xlSheets)
                End If

                ' With a cover present it is always the first worksheet, so index 1 is used
                ' directly.
                CoverExcelSheet = xlSheets(1)
                CoverExcelSheet.Activate()

                xlWindow = xlApp.ActiveWindow
                ' The HPageBreaks collection is read and moved while the window is in page
                ' break preview, and the view goes back to normal right after.
                xlWindow.View = Excel.XlWindowView.xlPageBreakPreview
                xlhPageBreaks = CoverExcelSheet.HPageBreaks
                xlhPageBreak = Nothing
                ' The count is checked first, because asking for item 1 of an empty HPageBreaks
                ' collection would raise an error.
                If xlhPageBreaks.Count >= 1 Then
                    xlhPageBreak = xlhPageBreaks(CInt(1))
                    xlRange = xlhPageBreak.Location
                    ' If Excel's first automatic break falls inside the cover's rows, dragging
                    ' it off lets the cover print as one page.
                    If m_CoverTotalRow >= xlRange.Row Then
                        ' DragOff moves the break off the print area downward. Region index 1 is
                        ' the only region, because a single print area is in use.
                        xlhPageBreak.DragOff(Excel.XlDirection.xlDown, 1)
                    End If
                    MRComObject(xlRange, False)
                    MRComObject(xlhPageBreak, False)
                End If

                xlWindow.View = Excel.XlWindowView.xlNormalView

                ' The window, the break collection and the sheet are released in turn so no
                ' reference to them is left once the cover work is done.
                MRComObject(xlWindow, False)
                MRComObject(xlhPageBreaks, False)
                MRComObject(CoverExcelSheet, False)

                lngAllPageStartNum = 1
            End If

            ' Excel stays hidden with alerts off, so no dialog can block the export while it
            ' runs unattended.
            xlApp.Visible = False
            xlApp.DisplayAlerts = False

            ' The active window is set to 100 percent zoom once, before any sheet is visited.
            ' Every later activation of a sheet uses this same window.
            xlWindow = xlApp.ActiveWindow
            xlWindow.Zoom = 100
            MRComObject(xlWindow, False)

            If dHV < 12 Then
                OutputRow = 3
            Else
                OutputRow = 1
            End If

            ' Screen updating stays off through all drawing and is turned back on before the
            ' final sheet activation.
            xlApp.ScreenUpdating = False

            ' The valid group count only feeds the group labels on the progress form. It does not
            ' change which tabs are processed.
            intRealGroupNum = GetTotalValidGroupNum()
            ' ReDim Preserve on a Nothing array creates a new one. Because of that, the first page
            ' sheet visited sizes the array, and each later one grows it to its own index.
            blnMamezuArray = Nothing
            sScaleWithoutReport = 3.0!

            ' RowNum is a worksheet index, not a cell row. All three passes start it at the
            ' first sheet after the optional cover. Each pass advances it by one per group
            ' cover and one per page sheet, so every pass must step it the same way or later
            ' tabs land on the wrong sheets.
            RowNum = lngAllPageStartNum + 1
            ' lngTotalPageNum is overwritten for every output tab, so after this loop it holds the
            ' value from the last output tab only.
            lngTotalPageNum = 0

            For TabI As Integer = 0 To (m_AlbumTabNum - 1)
                ' The same output filter is applied at the top of all three passes. A tab skipped
                ' here has no sheets in the workbook, so RowNum must not move for it.
                If m_GroupTabOutPut(TabI) = False Then
                    Continue For
                End If

                ' Each pass switches the module's current album data to this tab before reading
                ' any page value for it. The page and layout helpers called later in the iteration
                ' all run after this switch.
                AlbumMultiShowSetData(TabI)

                ' A group cover takes one sheet ahead of each group's pages. Its print area is
                ' limited to the group title block, and RowNum moves past it.
                If blnGroupCoverSet = True Then
                    ' RowNum points at the group cover sheet here, because the cover sheet comes
                    ' before the tab's page sheets.
                    CoverExcelSheet = xlSheets(RowNum)
                    CoverExcelSheet.Activate()

                    xlWindow = xlApp.ActiveWindow
                    xlWindow.View = Excel.XlWindowView.xlPageBreakPreview
                    xlhPageBreaks = CoverExcelSheet.HPageBreaks
                    xlhPageBreak = Nothing
                    If xlhPageBreaks.Count >= 1 Then
                        xlhPageBreak = xlhPageBreaks(CInt(1))
                        xlRange = xlhPageBreak.Location
                        ' The first break is dragged off only when it falls inside the group title
                        ' block. A break below the block is left in place.
                        If m_GroupTitleTotalRow >= xlRange.Row Then
                            xlhPageBreak.DragOff(Excel.XlDirection.xlDown, 1)
                        End If
                        MRComObject(xlRange, False)
                        MRComObject(xlhPageBreak, False)
                    End If
                    MRComObject(xlhPageBreaks, False)

                    xlCells = CoverExcelSheet.Cells

                    xlRange = xlCells(1, 1)
                    xlRange2 = xlCells(m_GroupTitleTotalRow, m_GroupTitleTotalCol)
                    ' The range from A1 to the last title cell becomes the group cover's print
                    ' area.
                    xlRange3 = CoverExcelSheet.Range(xlRange, xlRange2)

                    xlGroupPageSetup = CoverExcelSheet.PageSetup
                    ' PrintArea takes an A1-style address such as "$A$1:$H$40", built from the
                    ' first and last cells of the page.
                    xlGroupPageSetup.PrintArea = xlRange3.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)

                    MRComObject(xlGroupPageSetup, False)

                    MRComObject(xlRange, False)
                    MRComObject(xlRange2, False)
                    MRComObject(xlRange3, False)
                    MRComObject(xlCells, False)
                    MRComObject(CoverExcelSheet, False)

                    RowNum = RowNum + 1

                    xlWindow.View = Excel.XlWindowView.xlNormalView

                    MRComObject(xlWindow, False)
                End If

                ' In auto mode the page range is rebuilt for each tab: endNum = startNum +
                ' TotalPageNum - 1, so an adjusted count of 6 gives pages 1 to 6.
                ' lngTotalPageNum ends up holding the value computed for the last output tab.
                ' That is the count passed to SetProgressBar2KeisenValue in the drawing pass.
                If FlagAutoTotalPageNum = True Then
                    startNum = 1
                    ' GetGroupPageNum gives the tab's raw page count. GetAdjustedTotalPageNum then
                    ' turns the 1 to that count range into the number of page sheets actually
                    ' produced.
                    endNum = GetGroupPageNum(TabI, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                    TotalPageNum = GetAdjustedTotalPageNum(startNum, endNum)
                    endNum = startNum + TotalPageNum - 1
                    lngTotalPageNum = endNum
                Else
                    ' With a fixed range, startNum and endNum are left as given, and the adjusted
                    ' count is used only for the overall progress.
                    lngTotalPageNum = GetAdjustedTotalPageNum(startNum, endNum)
                End If

                ' RealPageH is filled here in the first pass only, once for each output tab. The
                ' drawing pass passes it to GetAlbumCommentSize without refreshing it, so it holds
                ' the value from the last output tab.
                GetRealFolderPageSize(RealPageH)

                ' FolderNum indexes layout pages, while lngPageNum indexes sheets. When two
                ' consecutive layout pages share a layout they are folded onto one sheet and
                ' FolderNum moves by 2; otherwise it moves by 1. The same IsLayoutDifferent
                ' test is repeated in all three passes, and the passes stay aligned only if
                ' they agree.
                FolderNum = startNum

                ' Each lngPageNum is one page sheet. RowNum moves with it, while FolderNum moves
                ' by layout pages.
                For lngPageNum = startNum To endNum

                    ' emTotalRow and emTotalCol are indexed by tab, then by page. Each holds
                    ' the last used row or column of that page's sheet.
                    endRow = cPrintPreviewEx.emTotalRow(TabI)(lngPageNum)
                    endCol = cPrintPreviewEx.emTotalCol(TabI)(lngPageNum)

                    ' The sheet is activated because the page break views and moves below act on
                    ' the active window.
                    CoverExcelSheet = xlSheets(RowNum)
                    CoverExcelSheet.Activate()

                    xlWindow = xlApp.ActiveWindow
                    xlWindow.View = Excel.XlWindowView.xlPageBreakPreview
                    ' The breaks are read while the window is in page break preview, the same as
                    ' for the cover sheets.
                    xlhPageBreaks = CoverExcelSheet.HPageBreaks
                    xlhPageBreak = Nothing

                    ' Despite its name, FirstVbreakCount counts horizontal page breaks on this
                    ' sheet.
                    FirstVbreakCount = xlhPageBreaks.Count

                    ' Roll mode and folder mode each treat the first horizontal break differently.
                    ' Without either flag, Excel's breaks are left as they are.
                    If m_FlagPageRollExcelSave = True Then

                        ' In roll mode with side-by-side pages, the first break is dragged off
                        ' only when there are at least two breaks and the first one cuts into
                        ' the page's rows.
                        blnFlagTY = GetFlagTY(FolderNum)
                        If blnFlagTY = 0 Then
                            ' Side-by-side pages fill the whole height of the sheet, so a single
                            ' break may be expected. Only a second break leads to the first one
                            ' being tested.
                            If FirstVbreakCount >= 2 Then
                                xlhPageBreak = xlhPageBreaks(CInt(1))
                                xlRange = xlhPageBreak.Location
                                If endRow >= xlRange.Row Then
                                    xlhPageBreak.DragOff(Excel.XlDirection.xlDown, 1)
                                End If
                                MRComObject(xlRange, False)
                                MRComObject(xlhPageBreak, False)
                            End If
                        Else
                            ' In stacked mode even one break is enough to reposition, because the
                            ' sheet must split into exactly two pages at the middle.
                            If FirstVbreakCount >= 1 Then
                                xlCells = CoverExcelSheet.Cells
                                ' In roll mode with stacked pages, the first horizontal break
                                ' is moved to the row just past the top half, so each printed
                                ' page holds one half. Example: endRow 41 gives row (41 - 1) /
                                ' 2 + 2 = 22, so the top page is rows 1 to 21 and the bottom
                                ' page starts at row 22.
                                xlRange = xlCells((endRow - 1) / 2 + 2, 1)
                                xlhPageBreak = xlhPageBreaks(CInt(1))
                                ' Setting Location moves the existing break rather than adding
                                ' one, so the break count does not change.
                                xlhPageBreak.Location = xlRange
                                MRComObject(xlhPageBreak, False)
                                MRComObject(xlRange, False)
                                MRComObject(xlCells, False)
                            End If

                        End If

                    Else 'If m_FlagPageRollExcelSave = True Then
                        ' In folder mode without roll, a single break inside the page's rows
                        ' is removed so the sheet prints as one page.
                        If m_FlagPageFolderExcelSave = True Then
                            ' In folder mode, any break that falls within endRow would cut the
                            ' folded sheet. The first one is dragged off in that case.
                            If FirstVbreakCount >= 1 Then
                                xlhPageBreak = xlhPageBreaks(CInt(1))

                                xlRange = xlhPageBreak.Location
                                If endRow >= xlRange.Row Then
                                    xlhPageBreak.DragOff(Excel.XlDirection.xlDown, 1)
                                End If
                                MRComObject(xlRange, False)
                                MRComObject(xlhPageBreak, False)
                            End If
                        End If
                    End If

                    ' The view goes back to normal before the window and break references are
                    ' released.
                    xlWindow.View = Excel.XlWindowView.xlNormalView
                    MRComObject(xlWindow, False)
                    MRComObject(xlhPageBreaks, False)

                    ' blnMamezuArray is indexed by the sheet's workbook Index and grows with
                    ' ReDim Preserve as sheets are visited. Entries for the cover and group
                    ' cover sheets are never set and stay False. The array goes to
                    ' MakeBitmapAndPasteAsJpeg, so it must be complete before that call.
                    ReDim Preserve blnMamezuArray(CoverExcelSheet.Index)
                    ' The Mamezu flag is taken from GetPicStyle1 of the page index, not of
                    ' FolderNum. A nonzero style marks the sheet.
                    If GetPicStyle1(lngPageNum) <> 0 Then
                        blnMamezuArray(CoverExcelSheet.Index) = True
                    Else
                        blnMamezuArray(CoverExcelSheet.Index) = False
                    End If

                    ' The print area runs from A1 to endRow and endCol of this page, so anything
                    ' drawn beyond that corner does not print.
                    xlCells = CoverExcelSheet.Cells

                    xlRange = xlCells(1, 1)
                    xlRange2 = xlCells(endRow, endCol)
                    xlRange3 = CoverExcelSheet.Range(xlRange, xlRange2)

                    xlGroupPageSetup = CoverExcelSheet.PageSetup
                    xlGroupPageSetup.PrintArea = xlRange3.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)

                    ' RowNum moves before the release calls. Nothing after this point in the
                    ' iteration reads it, so the order has no effect.
                    RowNum = RowNum + 1

                    MRComObject(xlGroupPageSetup, False)

                    MRComObject(xlRange, False)
                    MRComObject(xlRange2, False)
                    MRComObject(xlRange3, False)
                    MRComObject(xlCells, False)
                    MRComObject(CoverExcelSheet, False)

                    ' Must match the FolderNum step in the drawing and object passes.
                    If IsLayoutDifferent(FolderNum, FolderNum + 1) = False Then
                        FolderNum = FolderNum + 2
                    Else
                        FolderNum = FolderNum + 1
                    End If

                Next

            Next

            ' If pasting the images fails, the workbook is saved as it stands and the method
            ' returns without drawing anything.
            If MakeBitmapAndPasteAsJpeg(xlApp, xlBook, PicTotalKosu, blnMamezuArray) = False Then
                ' On a paste failure, m_FlagPrePrint is cleared and the progress form is hidden
                ' before the save, the same as the cancel paths below.
                Beep()
                m_FlagPrePrint = False
                frmProgressBar.Hide()
                ' ExcelFileSave receives every held reference, so the workbook is saved to tmpPath
                ' and Excel is released before the early return.
                ExcelFileSave(tmpPath, CoverExcelSheet, xlSheets, xlBook, xlBooks, xlApp)
                Exit Sub
            End If

            ' The stage text is cleared first. It is set again, with the list of active drawing
            ' kinds, once a tab needs drawing.
            SetExcelSaveText(EnumExcelSaveStageKind.MM_Keisen_Mamezu_AutoShape, "")

            ' RowNum restarts at the first sheet after the cover, exactly as in the first pass.
            ' The same tab filter and group cover step then keep it on the same sheets.
            RowNum = lngAllPageStartNum + 1
            ' intPagCount is reset once for the whole pass, not for each tab, so the overall bar
            ' keeps counting across groups.
            intPagCount = 0

            For TabI As Integer = 0 To (m_AlbumTabNum - 1)

                If m_GroupTabOutPut(TabI) = False Then
                    Continue For
                End If

                AlbumMultiShowSetData(TabI)

                ' The group cover has nothing to draw in this pass. Its sheet is stepped over.
                If blnGroupCoverSet = True Then
                    RowNum = RowNum + 1
                End If

                ' This recomputes the page range the same way as the first pass, so both passes
                ' visit the same number of sheets for this tab.
                If FlagAutoTotalPageNum = True Then
                    startNum = 1
                    endNum = GetGroupPageNum(TabI, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                    TotalPageNum = GetAdjustedTotalPageNum(startNum, endNum)
                    endNum = startNum + TotalPageNum - 1
                End If

                ' FolderNum restarts at startNum for each tab, matching the first pass.
                FolderNum = startNum

                ' When none of the three kinds of drawing applies to this tab, its sheets are
                ' skipped as a block.
                blnTitleHide = IsExcel罫線描画()
                blnPictureHide = IsRTFExists()
                blnMamezuHide = Is豆図Exists()

                ' Or is used instead of OrElse, but all three values are already computed
                ' Booleans, so nothing extra is evaluated.
                If (blnTitleHide = True) Or (blnPictureHide = True) Or (blnMamezuHide = True) Then
                    ' TotalKosu is the number of pictures before this group's first page.
                    ' PicNum is the cell position on the page plus this offset, so it must be
                    ' reset for each tab before the page loop.
                    TotalKosu = GetTotalKosu(startNum - 1)

                    With frmProgressBar
                        .ProgressBar1.Value = 0
                        .ProgressBar1.Refresh()
                        strMsg1 = String.Empty
                        If blnTitleHide = True Then
                            strMsg1 = strMsg1 & "罫線描画 & "
                        End If
                        If blnPictureHide = True Then
                            strMsg1 = strMsg1 & "文字列書式 & "
                        End If
                        If blnMamezuHide = True Then
                            strMsg1 = strMsg1 & "豆図図形描画"
                        End If
                        ' Removes the separator left when the last flag was off. Example: "A &
                        ' B & " becomes "A & B".
                        If Right(strMsg1, 3) = " & " Then
                            strMsg1 = Left(strMsg1, Len(strMsg1) - 3)
                        End If
                        strMsg1 = strMsg1 & "中"
                        SetExcelSaveText(EnumExcelSaveStageKind.MM_Keisen_Mamezu_AutoShape, strMsg1)
                        ' The unit label shows the page word with the group position from
                        ' ShowGroupNum.
                        .lblUnit.Text = "ページ" & ShowGroupNum(TabI, intRealGroupNum)
                        ' The label starts as 1 over the last page number. It is updated to the
                        ' current page only on sheets that have drawing work.
                        .Label1.Text = "1/" & endNum
                        .Label1.Refresh()
                        .Refresh()
                    End With

                    ' The per-page values below come from two sources. Layout settings are read by
                    ' FolderNum, and the measured sheet geometry held in cPrintPreviewEx is read
                    ' by tab and lngPageNum.
                    For lngPageNum = startNum To endNum

                        ' lngTateNum is the number of picture rows and lngYokoNum the number of
                        ' picture columns in one layout page. The cell loops and the PicNum
                        ' formulas depend on both.
                        lngTateNum = GetTateNum(FolderNum)
                        lngYokoNum = GetYokoNum(FolderNum)
                        blnFlagHeader = GetFlagHeader(FolderNum)
                        blnFlagTitle = GetFlagTitle(FolderNum)
                        blnFlagComment = GetFlagComment(FolderNum)
                        blnFlagFooter = GetFlagFooter(FolderNum)
                        blnFlagTY = GetFlagTY(FolderNum)
                        ' tmLayoutStyle is zero-based. Adding 1 gives the values 1 to 4 used
                        ' by every Select Case below.
                        LayoutStyle = tmPageInfo(FolderNum).tmLayoutStyle + 1
                        blnFlagKeisen = GetKeisenShow(FolderNum)
                        ' tmpRows is the picture height in rows and tmpCommentRows the comment
                        ' height in rows for this page sheet. Both feed the end-row and stride
                        ' formulas below.
                        tmpRows = cPrintPreviewEx.emtmpRows(TabI)(lngPageNum)
                        endRow = cPrintPreviewEx.emTotalRow(TabI)(lngPageNum)
                        endCol = cPrintPreviewEx.emTotalCol(TabI)(lngPageNum)
                        ' sTop1 and sLeft1 are the page margins. Zero means no margin row or
                        ' column, and any other value reserves one.
                        sTop1 = cPrintPreviewEx.emsTop1(TabI)(lngPageNum)
                        sLeft1 = cPrintPreviewEx.emsLeft1(TabI)(lngPageNum)
                        tmpCommentRows = cPrintPreviewEx.emtmpCommentRows(TabI)(lngPageNum)

                        ' The same sheet reference and its Cells collection are held for the whole
                        ' page and are released only after the last half is drawn.
                        CoverExcelSheet = xlSheets(RowNum)
                        xlCells = CoverExcelSheet.Cells

                        ' Each sheet is activated with A1 selected and cut/copy mode cleared
                        ' before drawing, so no copy marquee remains from the paste pass.
                        CoverExcelSheet.Activate()
                        xlRange = CoverExcelSheet.Range("A1")
                        xlRange.Select()
                        MRComObject(xlRange, False)
                        ' Clearing CutCopyMode ends any copy marquee left from pasting the page
                        ' images.
                        xlApp.CutCopyMode = False

                        FlagPageRoll = False

                        ' YSplit is 2 only in roll mode with stacked pages. It is passed to
                        ' the start-row helpers and added to the object top row in the object
                        ' pass.
                        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True) Then
                            If blnFlagTY = 0 Then
                                YSplit = 1
                            Else
                                YSplit = 2
                            End If
                        Else
                            YSplit = 1
                        End If

                        ' SetStartRowCol fills StartRowS and StartColS, the first comment row and
                        ' column for this layout. YSplit and the margins are taken into account.
                        SetStartRowCol(LayoutStyle, blnFlagHeader, tmpRows, blnFlagTitle, _
                            StartRowS, StartColS, _
                            YSplit, sTop1, sLeft1)

                        ' In roll mode with side-by-side pages, content starts one column
                        ' further right. The title start column, colYStart1 and ObjStartCol
                        ' get the same shift, and they must stay in step.
                        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True) Then
                            If blnFlagTY = 0 Then
                                StartColS = StartColS + 1
                            End If
                        End If

                        ' The two step values begin at the sheet origin and are changed only when
                        ' a half moves down or right.
                        XStep1 = StartRowS
                        XStep2 = StartColS

                        SStartRowN = XStep1
                        SStartColN = XStep2

                        ' SetStartTitleRowCol fills the first title row and column. They get the
                        ' same roll-mode column shift as the comment start.
                        SetStartTitleRowCol(LayoutStyle, blnFlagHeader, _
                                            tmpRows, StartTitleRowNum, StartTitleColNum, YSplit, sTop1, sLeft1)

                        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True) Then
                            If blnFlagTY = 0 Then
                                StartTitleColNum = StartTitleColNum + 1
                            End If
                        End If

                        ' SStartTitleRowN and SStartTitleColN are the title origin of the current
                        ' half. The values ending in 1 are the moving title cursor reset from
                        ' them.
                        SStartTitleRowN = StartTitleRowNum
                        SStartTitleColN = StartTitleColNum

                        SStartTitleRowN1 = SStartTitleRowN
                        SStartTitleColN1 = SStartTitleColN

                        CommentFontSize = GetCommentFontSize(lngPageNum)

                        ' The comment line height depends on the page's font name and size and is
                        ' passed to 罫線描画 as the spacing between ruled lines.
                        sLineSpace = GetCommentLineHeightByFontNameAndFontSize(lngPageNum, cPrinterSetting.vbReportOutPut.MM_ExcelSave)

                        ' Step-by-step input doubles the comment line height passed to the
                        ' line drawing.
                        If m_FlagStepByStepInput = True Then
                            sLineSpace = 2.0! * sLineSpace
                        End If

                        ' TY 0 places the two folded pages side by side: YStart = 1 loops over
                        ' left and right halves, and YEND is the full height. Otherwise the
                        ' pages are stacked: XStart = 1 loops over top and bottom halves, and
                        ' YEND is half the rows. CInt rounds halves to even, so endRow 41
                        ' gives YEND 20 outside roll mode and (41 - 1) / 2 = 20 in roll mode.
                        If blnFlagTY = 0 Then

                            XStart = 0
                            YStart = 1
                            YEND = endRow

                        Else
                            XStart = 1
                            YStart = 0

                            If ((CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True)) = False Then
                                YEND = CInt(endRow / 2)
                            Else
                                YEND = CInt((endRow - 1) / 2)
                            End If

                        End If

                        ' SetColPicColTCFor袋とじ fills both offset arrays from FolderNum, with one
                        ' entry per half of the folded sheet.
                        SetColPicColTCFor袋とじ(FolderNum, ColPicColTCArray1, ColPicColTCArray2)

                        ' Layout 1 places titles in the same columns as comments.
                        If LayoutStyle = 1 Then
                            ColPicColTCArray1(0) = ColPicColTCArray2(0)
                            ColPicColTCArray1(1) = ColPicColTCArray2(1)
                        End If

                        ' colYStart1 is the header and footer column of the first half: column 2
                        ' when there is a left margin and column 1 otherwise.
                        If sLeft1 = 0 Then
                            colYStart1 = 1
                        Else
                            colYStart1 = 2
                        End If

                        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True) Then
                            If blnFlagTY = 0 Then
                                colYStart1 = colYStart1 + 1
                            End If
                        End If

                        ' rowYEnd1 is the header row and rowXEnd1 the footer row of the first
                        ' half. The _2 copies move with each half and are reset afterwards.
                        rowYEnd1 = YSplit + 1
                        rowXEnd1 = YEND - 1
                        rowYEnd1_2 = rowYEnd1
                        rowXEnd1_2 = rowXEnd1
                        ' colYEnd1 starts at the first half's column and is moved to the right
                        ' half only for side-by-side pages.
                        colYEnd1 = colYStart1

                        CommentStyleColor = GetAlbumRGBColor(GetCommentStyleColor(lngPageNum))

                        ' When this page and the next share a layout, both are drawn on this
                        ' one sheet as halves. Otherwise only this page is drawn and FolderNum
                        ' advances by one.
                        If IsLayoutDifferent(FolderNum, FolderNum + 1) = False Then

                            ' A folded sheet is drawn when it has formatted text or comments are
                            ' on. Otherwise both halves are skipped, and TotalKosu still moves
                            ' past both pages' cells.
                            If (DoesPageHasRTF(FolderNum) = True) Or (blnFlagComment = True) Then

                                ' The overall bar is set from the number of drawn sheets so far
                                ' against lngTotalPageNum.
                                SetProgressBar2KeisenValue(intPagCount, lngTotalPageNum)
                                intPagCount = intPagCount + 1

                                With frmProgressBar
                                    .Label1.Text = lngPageNum & "/" & endNum
                                    .Label1.Refresh()
                                    .ProgressBar1.Value = 0
                                    ' The maximum is doubled because both halves step the same
                                    ' bar.
                                    .ProgressBar1.Maximum = 2 * lngTateNum * lngYokoNum
                                    .ProgressBar1.Refresh()
                                End With

                                ' Exactly one of YStart and XStart is 1, so this pair of loops
                                ' runs twice: once per half of the folded sheet. For that
                                ' reason FolderNum + lngYokoNumTY + lngTateNumTY is FolderNum
                                ' for the first half and FolderNum + 1 for the second.
                                For lngYokoNumTY = 0 To YStart
                                    For lngTateNumTY = 0 To XStart
                                        If (blnFlagHeader = True) Then
                                            ' The header of each half is looked up by that half's
                                            ' layout page, so the first half uses FolderNum and
                                            ' the second FolderNum + 1.
                                            If RTFHeaderArray(FolderNum + lngYokoNumTY + lngTateNumTY) <> vbNullString Then
                                                ExcelRTFHeaderSetting(rowYEnd1_2, colYEnd1, FolderNum + lngYokoNumTY + lngTateNumTY, CoverExcelSheet)
                                            End If
                                        End If
                                        ' The outer loop walks picture columns left to right and
                                        ' the inner loop walks rows top to bottom. The row cursor
                                        ' moves down inside the inner loop, and the column cursor
                                        ' moves right after it.
                                        For lngOuter = 0 To (lngYokoNum - 1)
                                            For lngInner = 0 To (lngTateNum - 1)

                                                With frmProgressBar
                                                    ProgressBarInc(.ProgressBar1)
                                                End With

                                                ' DoEvents lets the progress form's cancel set
                                                ' m_FlagBreak. On cancel, what has been drawn so far
                                                ' is saved to tmpPath and the method returns.
                                                System.Windows.Forms.Application.DoEvents()
                                                If m_FlagBreak = True Then
                                                    Beep()
                                                    m_FlagPrePrint = False
                                                    frmProgressBar.Hide()
                                                    ExcelFileSave(tmpPath, _
                                                        CoverExcelSheet, _
                                                        xlSheets, _
                                                        xlBook, _
                                                        xlBooks, _
                                                        xlApp)
                                                    ' The shown tab's data is restored before the early
                                                    ' return. Without it, the album would keep the data
                                                    ' of the tab being saved.
                                                    AlbumMultiShowSetData(m_AlbumTabIndex)
                                                    Exit Sub
                                                End If

                                                ' tmpEndRow is the last row of the current cell's
                                                ' block: picture rows for layouts 1 and 2, comment
                                                ' rows for layouts 3 and 4.
                                                Select Case LayoutStyle
                                                    Case 1, 2
                                                        tmpEndRow = SStartRowN + tmpRows
                                                    Case 3, 4
                                                        tmpEndRow = SStartRowN + tmpCommentRows
                                                End Select

                                                ' Both formulas visit the same cells but number them
                                                ' differently. With lngTateNum 3 and lngYokoNum 2,
                                                ' the cell at lngOuter 1 and lngInner 0 is picture 4
                                                ' when FlagTYArray is True and picture 2 otherwise,
                                                ' each plus TotalKosu.
                                                If FlagTYArray = True Then
                                                    PicNum = lngOuter * lngTateNum + lngInner + 1 + TotalKosu
                                                Else
                                                    PicNum = lngInner * lngYokoNum + lngOuter + 1 + TotalKosu
                                                End If

                                                ' AndAlso keeps RTFTitleArray from being read when
                                                ' titles are off. A title is written when its text
                                                ' is non-empty or when IsTitleRoundNumber is True
                                                ' for the picture.
                                                If (blnFlagTitle = True) AndAlso _
                                                    ((Not (RTFTitleArray(PicNum) = vbNullString)) Or (IsTitleRoundNumber(PicNum) = True)) Then

                                                    ' The title goes at the moving title cursor plus
                                                    ' this half's title offset from Array1.
                                                    ExcelRTFTitleSetting(SStartTitleRowN1, SStartTitleColN1 + ColPicColTCArray1(lngYokoNumTY), PicNum, _
                                                        CoverExcelSheet, xlBook, dHV)
                                                End If

                                                If (blnFlagComment = True) Then

                                                    ' Comment text is written only when there is some.
                                                    ' The ruled lines and Mamezu checks below still run
                                                    ' when the comment is empty.
                                                    If (Not (RTFCommentArray(PicNum) = vbNullString)) Then

                                                        ExcelRTFCommentSetting(SStartRowN, _
                                                            SStartColN + ColPicColTCArray2(lngYokoNumTY), _
                                                            PicNum, _
                                                            CoverExcelSheet)

                                                    End If

                                                    ' Both Mamezu flags are reset for every cell. A
                                                    ' placement decided for one picture is then never
                                                    ' carried to the next.
                                                    FlagMamezu = False
                                                    FlagKeisenAutoShape = False

                                                    ' The Mamezu is shown according to the page that
                                                    ' holds the picture, found with GetPicPageNum, and
                                                    ' only when that picture has a Mamezu entry.
                                                    If (GetMamezuShow(GetPicPageNum(PicNum)) = True) And (Not (MamezuPicArray(PicNum) = vbNullString)) Then

                                                        ' GetAlbumCommentSize fills CommentSize for this
                                                        ' layout page, using the RealPageH captured in the
                                                        ' first pass.
                                                        GetAlbumCommentSize(FolderNum, _
                                                                            CommentSize, _
                                                                            RealPageH, _
                                                                            False)

                                                        ' Mamezu is placed only when the comment area is at
                                                        ' least 30 by 30 in GetAlbumCommentSize's units.
                                                        ' Otherwise FlagMamezu stays False and nothing is
                                                        ' drawn for it.
                                                        If (CommentSize.Width >= 30) And (CommentSize.Height >= 30) Then

                                                            ' Start and end column are the same, so the area
                                                            ' passed is one comment column running from
                                                            ' SStartRowN down to tmpEndRow.
                                                            asPic = GetIntersectedMamezuSize(SStartRowN, _
                                                                                      SStartColN + ColPicColTCArray2(lngYokoNumTY), _
                                                                                      tmpEndRow, _
                                                                                      SStartColN + ColPicColTCArray2(lngYokoNumTY), _
                                                                                      PicNum, _
                                                                                      FolderNum, _
                                                                                      dHV, _
                                                                                      CoverExcelSheet, xlBook, xlApp, asMamezu)

                                                            FlagMamezu = True

                                                            ' The left offset is the total width of the columns
                                                            ' before the comment column. Column 1 gives 0, and
                                                            ' Excel is not asked for a range that ends at column
                                                            ' 0.
                                                            If SStartColN + ColPicColTCArray2(lngYokoNumTY) = 1 Then
                                                                scWidthBefore = 0
                                                            Else

                                                                xlRange = xlCells(1, 1)
                                                                ' Only Width is read from this range, so using
                                                                ' tmpEndRow as the corner row gives the same value
                                                                ' as row 1 does in the single-page branch.
                                                                xlRange2 = xlCells(tmpEndRow, (SStartColN - 1 + ColPicColTCArray2(lngYokoNumTY)))
                                                                xlRange3 = CoverExcelSheet.Range(xlRange, xlRange2)

                                                                scWidthBefore = xlRange3.Width

                                                                MRComObject(xlRange, False)
                                                                MRComObject(xlRange2, False)
                                                                MRComObject(xlRange3, False)

                                                            End If

                                                            xlRange = xlCells(1, SStartColN + ColPicColTCArray2(lngYokoNumTY))
                                                            ' scWidthTTL is the width of the comment column
                                                            ' itself. Together with scWidthBefore it gives the
                                                            ' horizontal span the Mamezu must fit within.
                                                            scWidthTTL = xlRange.Width

                                                            MRComObject(xlRange, False)

                                                            ' FlagKeisenAutoShape is True when the lines under
                                                            ' the Mamezu are not visible, and it tells 罫線描画 how
                                                            ' to treat that cell.
                                                            FlagKeisenAutoShape = Not (IsKeisenUnderMamezuVisibleForExcelSave(PicNum, scWidthBefore, scWidthTTL, asPic))
                                                        End If
                                                    End If
                                                End If

                                                ' 罫線描画 runs for every cell, whether or not there is
                                                ' a comment or a Mamezu. The comment and line flags
                                                ' it receives decide what it draws.
                                                cPrintPreviewEx.罫線描画(xlApp, _
                                                                         CoverExcelSheet, _
                                                                         xlCells, _
                                                                         SStartColN, _
                                                                         SStartRowN, _
                                                                         tmpEndRow, _
                                                                         sLineSpace, _
                                                                         ColPicColTCArray2(lngYokoNumTY), _
                                                                         PicNum, _
                                                                         blnFlagComment, _
                                                                         blnFlagKeisen, _
                                                                         FlagKeisenAutoShape, _
                                                                         asPic, _
                                                                         dHV)

                                                ' This repeats the Mamezu condition with the comment
                                                ' flag. FlagMamezu then limits drawing to cells
                                                ' whose comment area passed the 30 by 30 size test.
                                                If (blnFlagComment = True) AndAlso _
                                                    ((GetMamezuShow(GetPicPageNum(PicNum)) = True) And (Not (MamezuPicArray(PicNum) = vbNullString))) Then

                                                    If FlagMamezu = True Then

                                                        ' GetMamezuMeasureSize fills mMeasureSize from the
                                                        ' comment size found above, so the scale is relative
                                                        ' to this page's comment area.
                                                        GetMamezuMeasureSize(FolderNum, _
                                                                             CommentSize.Width, _
                                                                             CommentSize.Height, _
                                                                             mMeasureSize)

                                                        ' Each scale factor is the placed size times
                                                        ' scaleMMR1 over the measured size. Example: placed
                                                        ' width 120, scaleMMR1 1 and measured width 60 give
                                                        ' 2. A measured size of 0 yields Infinity for Single
                                                        ' rather than an exception.
                                                        MamezuAdjustScaleX = (asMamezu.sWidth * scaleMMR1 / mMeasureSize.sWidth)
                                                        MamezuAdjustScaleY = (asMamezu.sheight * scaleMMR1 / mMeasureSize.sheight)
                                                        ' The two module-level scale factors are set on
                                                        ' every Mamezu draw just before this call, so each
                                                        ' Mamezu is drawn with its own factors.
                                                        Excelオブジェクト描画(1, PicNum, asMamezu.sLeft, asMamezu.sTop_Renamed, asMamezu.sWidth, asMamezu.sheight, dHV, xlBook)

                                                    End If
                                                End If

                                                ' Row stride per picture. Example: tmpRows 10 gives
                                                ' 14 with titles and 12 without for layouts 1 and 2.
                                                ' For layouts 3 and 4 with tmpCommentRows 5, it
                                                ' gives 21 or 19.
                                                Select Case LayoutStyle
                                                    Case 1, 2
                                                        If blnFlagTitle = True Then
                                                            SStartRowN = SStartRowN + tmpRows + 4
                                                        Else
                                                            SStartRowN = SStartRowN + tmpRows + 2
                                                        End If
                                                    Case 3, 4
                                                        If blnFlagTitle = True Then
                                                            SStartRowN = SStartRowN + tmpCommentRows + tmpRows + 6
                                                        Else
                                                            SStartRowN = SStartRowN + tmpCommentRows + tmpRows + 4
                                                        End If
                                                End Select

                                                ' For layouts 1 and 2 the title row always advances
                                                ' by tmpRows + 4. For layouts 3 and 4 it depends on
                                                ' the comment flag, not the title flag.
                                                Select Case LayoutStyle
                                                    Case 1, 2
                                                        SStartTitleRowN1 = SStartTitleRowN1 + tmpRows + 4
                                                    Case 3
                                                        If blnFlagComment = True Then
                                                            SStartTitleRowN1 = SStartTitleRowN1 + tmpCommentRows + tmpRows + 6
                                                        Else
                                                            SStartTitleRowN1 = SStartTitleRowN1 + tmpCommentRows + tmpRows + 4
                                                        End If
                                                    Case 4
                                                        If blnFlagComment = True Then
                                                            SStartTitleRowN1 = SStartTitleRowN1 + tmpCommentRows + tmpRows + 6
                                                        Else
                                                            SStartTitleRowN1 = SStartTitleRowN1 + tmpCommentRows + tmpRows + 4
                                                        End If
                                                End Select
                                            Next

                                            ' Column stride between picture columns is 4 for
                                            ' layouts 1 and 2 and 2 for layouts 3 and 4. Rows go
                                            ' back to the half's top for the next column.
                                            Select Case LayoutStyle
                                                Case 1, 2
                                                    SStartColN = SStartColN + 4
                                                    SStartTitleColN1 = SStartTitleColN1 + 4
                                                Case 3, 4
                                                    SStartColN = SStartColN + 2
                                                    SStartTitleColN1 = SStartTitleColN1 + 2
                                            End Select

                                            ' After a full column of pictures, both cursors go
                                            ' back to this half's top rows. SStartColN and
                                            ' SStartTitleColN1 have already moved right.
                                            SStartRowN = XStep1
                                            SStartTitleRowN1 = SStartTitleRowN
                                        Next

                                        ' The footer for each half is written after all its cells,
                                        ' at the footer row and column of that half.
                                        If (blnFlagFooter = True) Then
                                            If RTFFooterArray(FolderNum + lngYokoNumTY + lngTateNumTY) <> vbNullString Then
                                                ExcelRTFFooterSetting(rowXEnd1_2, colYEnd1, FolderNum + lngYokoNumTY + lngTateNumTY, CoverExcelSheet)
                                            End If
                                        End If

                                        ' TotalKosu advances by one page's cell count after
                                        ' each half, so the second half's PicNum continues
                                        ' from where the first half ended.
                                        TotalKosu = TotalKosu + (lngTateNum * lngYokoNum)

                                        ' For stacked pages the second half starts YEND + 1
                                        ' rows lower outside roll mode and YEND rows lower in
                                        ' roll mode. Example: XStep1 5 and YEND 20 give row 26
                                        ' or row 25. The header and footer rows move by the
                                        ' same amount.
                                        If XStart = 1 Then
                                            SStartColN = XStep2
                                            If ((CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True)) = False Then

                                                SStartRowN = XStep1 + YEND + 1
                                                SStartTitleRowN1 = SStartTitleRowN + YEND + 1

                                                rowYEnd1_2 = rowYEnd1_2 + YEND + 1
                                                rowXEnd1_2 = rowXEnd1_2 + YEND + 1

                                            Else

                                                SStartRowN = XStep1 + YEND
                                                SStartTitleRowN1 = SStartTitleRowN + YEND

                                                rowYEnd1_2 = rowYEnd1_2 + YEND
                                                rowXEnd1_2 = rowXEnd1_2 + YEND

                                            End If

                                            ' The lower half's top becomes the new step origin.
                                            ' Because of that, the column resets in the loops
                                            ' above return to the lower half's first row rather
                                            ' than the sheet's.
                                            XStep1 = SStartRowN
                                            SStartTitleRowN = SStartTitleRowN1
                                        Else
                                            ' For side-by-side pages, the rows go back to the
                                            ' sheet top and the header and footer rows to the
                                            ' first half's values, so the right half starts level
                                            ' with the left.
                                            SStartRowN = XStep1
                                            SStartTitleRowN1 = SStartTitleRowN

                                            rowYEnd1_2 = rowYEnd1
                                            rowXEnd1_2 = rowXEnd1
                                        End If
                                    Next

                                    ' For side-by-side pages the columns jump to the right
                                    ' half. Example: endCol 30 and XStep2 2 give 30 / 2 + 1 +
                                    ' 2 = 18 outside roll mode. In roll mode CInt((30 - 1) /
                                    ' 2) rounds 14.5 to even, giving 14 + 2 = 16.
                                    If YStart = 1 Then
                                        If ((CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True)) = False Then
                                            SStartColN = CInt(endCol / 2 + 1)
                                            SStartTitleColN1 = CInt(endCol / 2 + 1)
                                            ' colYEnd1 is the header and footer column, and it
                                            ' is shifted by the same half width so the second
                                            ' page's header and footer sit over the right half.
                                            colYEnd1 = CInt(colYEnd1 + endCol / 2 + 1)
                                        Else
                                            ' In roll mode the right half begins one column
                                            ' earlier than the plain formula, matching the extra
                                            ' column already added to the start columns.
                                            SStartColN = CInt((endCol - 1) / 2)
                                            SStartTitleColN1 = CInt((endCol - 1) / 2)
                                            colYEnd1 = CInt(colYEnd1 + (endCol - 1) / 2)
                                        End If

                                        ' The header and footer rows are reset so the right half
                                        ' uses the same rows as the left.
                                        rowYEnd1_2 = rowYEnd1
                                        rowXEnd1_2 = rowXEnd1

                                        ' The half's step start column is added to the computed
                                        ' half width. Example: endCol 30, XStep2 2 and
                                        ' SStartTitleColN 3 give comment column 18 and title
                                        ' column 19.
                                        SStartColN = SStartColN + XStep2
                                        SStartTitleColN1 = SStartTitleColN1 + SStartTitleColN
                                    End If
                                Next
                            Else
                                ' An undrawn folded sheet still uses up the cells of both its
                                ' pages, so the next sheet's picture numbers stay correct.
                                TotalKosu = TotalKosu + 2 * (lngTateNum * lngYokoNum)
                            End If

                            ' FolderNum moves by 2 even when the page had nothing to draw, so
                            ' the layout index stays in step with the sheet index.
                            FolderNum = FolderNum + 2

                        Else

                            ' A single-layout sheet is drawn under the same condition, with one
                            ' page of cells instead of two.
                            If (DoesPageHasRTF(FolderNum) = True) Or (blnFlagComment = True) Then

                                SetProgressBar2KeisenValue(intPagCount, lngTotalPageNum)
                                intPagCount = intPagCount + 1

                                With frmProgressBar
                                    .Label1.Text = lngPageNum & "/" & endNum
                                    .Label1.Refresh()
                                    .ProgressBar1.Value = 0
                                    ' The bar maximum is one page's cell count, because only one
                                    ' half is drawn on this sheet.
                                    .ProgressBar1.Maximum = lngTateNum * lngYokoNum
                                    .ProgressBar1.Refresh()
                                End With

                                ' rowYEnd1_2 and colYEnd1 still hold the first half's values here,
                                ' since nothing has moved them on this sheet.
                                If (blnFlagHeader = True) Then
                                    If RTFHeaderArray(FolderNum) <> vbNullString Then
                                        ExcelRTFHeaderSetting(rowYEnd1_2, colYEnd1, FolderNum, CoverExcelSheet)
                                    End If
                                End If
                                For lngOuter = 0 To (lngYokoNum - 1)
                                    For lngInner = 0 To (lngTateNum - 1)

                                        With frmProgressBar
                                            ProgressBarInc(.ProgressBar1)
                                        End With

                                        System.Windows.Forms.Application.DoEvents()
                                        If m_FlagBreak = True Then
                                            Beep()
                                            m_FlagPrePrint = False
                                            frmProgressBar.Hide()
                                            ExcelFileSave(tmpPath, _
                                                CoverExcelSheet, _
                                                xlSheets, _
                                                xlBook, _
                                                xlBooks, _
                                                xlApp)
                                            AlbumMultiShowSetData(m_AlbumTabIndex)
                                            Exit Sub
                                        End If

                                        Select Case LayoutStyle
                                            Case 1, 2
                                                tmpEndRow = SStartRowN + tmpRows
                                            Case 3, 4
                                                tmpEndRow = SStartRowN + tmpCommentRows
                                        End Select

                                        If FlagTYArray = True Then
                                            PicNum = lngOuter * lngTateNum + lngInner + 1 + TotalKosu
                                        Else
                                            PicNum = lngInner * lngYokoNum + lngOuter + 1 + TotalKosu
                                        End If

                                        If (blnFlagTitle = True) AndAlso _
                                            ((Not (RTFTitleArray(PicNum) = vbNullString)) Or (IsTitleRoundNumber(PicNum) = True)) Then
                                            ' A sheet with one layout page always uses offset
                                            ' index 0, the first half's columns.
                                            ExcelRTFTitleSetting(SStartTitleRowN1, SStartTitleColN1 + ColPicColTCArray1(0), PicNum, _
                                                CoverExcelSheet, xlBook, dHV)
                                        End If

                                        If (blnFlagComment = True) Then

                                            If (Not (RTFCommentArray(PicNum) = vbNullString)) Then

                                                ExcelRTFCommentSetting(SStartRowN, _
                                                    SStartColN + ColPicColTCArray2(0), _
                                                    PicNum, _
                                                    CoverExcelSheet)

                                            End If

                                            FlagMamezu = False
                                            FlagKeisenAutoShape = False

                                            If (GetMamezuShow(GetPicPageNum(PicNum)) = True) And (Not (MamezuPicArray(PicNum) = vbNullString)) Then

                                                GetAlbumCommentSize(FolderNum, _
                                                                    CommentSize, _
                                                                    RealPageH, _
                                                                    False)

                                                If (CommentSize.Width >= 30) And (CommentSize.Height >= 30) Then

                                                    asPic = GetIntersectedMamezuSize(SStartRowN, _
                                                                              SStartColN + ColPicColTCArray2(0), _
                                                                              tmpEndRow, _
                                                                              SStartColN + ColPicColTCArray2(0), _
                                                                              PicNum, _
                                                                              FolderNum, _
                                                                              dHV, _
                                                                              CoverExcelSheet, xlBook, xlApp, asMamezu)

                                                    FlagMamezu = True

                                                    If SStartColN + ColPicColTCArray2(0) = 1 Then
                                                        scWidthBefore = 0
                                                    Else

                                                        xlRange = xlCells(1, 1)
                                                        ' Row 1 is used as the corner because only the width
                                                        ' of the columns before the comment column is
                                                        ' needed.
                                                        xlRange2 = xlCells(1, (SStartColN - 1 + ColPicColTCArray2(0)))
                                                        xlRange3 = CoverExcelSheet.Range(xlRange, xlRange2)

                                                        scWidthBefore = xlRange3.Width

                                                        MRComObject(xlRange, False)
                                                        MRComObject(xlRange2, False)
                                                        MRComObject(xlRange3, False)

                                                    End If

                                                    xlRange = xlCells(1, SStartColN + ColPicColTCArray2(0))
                                                    scWidthTTL = xlRange.Width

                                                    MRComObject(xlRange, False)

                                                    FlagKeisenAutoShape = Not (IsKeisenUnderMamezuVisibleForExcelSave(PicNum, scWidthBefore, scWidthTTL, asPic))
                                                End If
                                            End If
                                        End If

                                        cPrintPreviewEx.罫線描画(xlApp, _
                                                                 CoverExcelSheet, _
                                                                 xlCells, _
                                                                 SStartColN, _
                                                                 SStartRowN, _
                                                                 tmpEndRow, _
                                                                 sLineSpace, _
                                                                 ColPicColTCArray2(0), _
                                                                 PicNum, _
                                                                 blnFlagComment, _
                                                                 blnFlagKeisen, _
                                                                 FlagKeisenAutoShape, _
                                                                 asPic, _
                                                                 dHV)

                                        If (blnFlagComment = True) AndAlso _
                                            ((GetMamezuShow(GetPicPageNum(PicNum)) = True) And (Not (MamezuPicArray(PicNum) = vbNullString))) Then

                                            If FlagMamezu = True Then

                                                GetMamezuMeasureSize(FolderNum, _
                                                                     CommentSize.Width, _
                                                                     CommentSize.Height, _
                                                                     mMeasureSize)

                                                MamezuAdjustScaleX = (asMamezu.sWidth * scaleMMR1 / mMeasureSize.sWidth)
                                                MamezuAdjustScaleY = (asMamezu.sheight * scaleMMR1 / mMeasureSize.sheight)
                                                Excelオブジェクト描画(1, PicNum, asMamezu.sLeft, asMamezu.sTop_Renamed, asMamezu.sWidth, asMamezu.sheight, dHV, xlBook)

                                            End If
                                        End If

                                        Select Case LayoutStyle
                                            Case 1, 2
                                                If blnFlagTitle = True Then
                                                    SStartRowN = SStartRowN + tmpRows + 4
                                                Else
                                                    SStartRowN = SStartRowN + tmpRows + 2
                                                End If
                                            Case 3, 4
                                                If blnFlagTitle = True Then
                                                    SStartRowN = SStartRowN + tmpCommentRows + tmpRows + 6
                                                Else
                                                    SStartRowN = SStartRowN + tmpCommentRows + tmpRows + 4
                                                End If
                                        End Select

                                        Select Case LayoutStyle
                                            Case 1, 2
                                                SStartTitleRowN1 = SStartTitleRowN1 + tmpRows + 4
                                            Case 3
                                                If blnFlagComment = True Then
                                                    SStartTitleRowN1 = SStartTitleRowN1 + tmpCommentRows + tmpRows + 6
                                                Else
                                                    SStartTitleRowN1 = SStartTitleRowN1 + tmpCommentRows + tmpRows + 4
                                                End If
                                            Case 4
                                                If blnFlagComment = True Then
                                                    SStartTitleRowN1 = SStartTitleRowN1 + tmpCommentRows + tmpRows + 6
                                                Else
                                                    SStartTitleRowN1 = SStartTitleRowN1 + tmpCommentRows + tmpRows + 4
                                                End If
                                        End Select
                                    Next

                                    Select Case LayoutStyle
                                        Case 1, 2
                                            SStartColN = SStartColN + 4
                                            SStartTitleColN1 = SStartTitleColN1 + 4
                                        Case 3, 4
                                            SStartColN = SStartColN + 2
                                            SStartTitleColN1 = SStartTitleColN1 + 2
                                    End Select

                                    SStartRowN = XStep1
                                    SStartTitleRowN1 = SStartTitleRowN
                                Next

                                If (blnFlagFooter = True) Then
                                    If RTFFooterArray(FolderNum) <> vbNullString Then
                                        ExcelRTFFooterSetting(rowXEnd1_2, colYEnd1, FolderNum, CoverExcelSheet)
                                    End If
                                End If

                                ' TotalKosu moves by one page's cells, so the next sheet's picture
                                ' numbers follow on.
                                TotalKosu = TotalKosu + (lngTateNum * lngYokoNum)

                                If XStart = 1 Then
                                    SStartColN = XStep2
                                    If ((CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True)) = False Then

                                        SStartRowN = XStep1 + YEND + 1
                                        SStartTitleRowN1 = SStartTitleRowN + YEND + 1

                                        rowYEnd1_2 = rowYEnd1_2 + YEND + 1
                                        rowXEnd1_2 = rowXEnd1_2 + YEND + 1

                                    Else

                                        SStartRowN = XStep1 + YEND
                                        SStartTitleRowN1 = SStartTitleRowN + YEND

                                        rowYEnd1_2 = rowYEnd1_2 + YEND
                                        rowXEnd1_2 = rowXEnd1_2 + YEND

                                    End If

                                    XStep1 = SStartRowN
                                    SStartTitleRowN = SStartTitleRowN1
                                Else
                                    SStartRowN = XStep1
                                    SStartTitleRowN1 = SStartTitleRowN

                                    rowYEnd1_2 = rowYEnd1
                                    rowXEnd1_2 = rowXEnd1
                                End If

                            Else
                                ' A single page with nothing to draw still uses up its cells in
                                ' TotalKosu.
                                TotalKosu = TotalKosu + (lngTateNum * lngYokoNum)
                            End If

                            ' FolderNum moves by one because this sheet held only one layout page.
                            FolderNum = FolderNum + 1

                        End If

                        ' Every start position is reset from the per-sheet values before the
                        ' next sheet, because the loops above leave them pointing at the last
                        ' half.
                        SStartColN = StartColS
                        SStartRowN = StartRowS
                        XStep2 = StartColS
                        XStep1 = StartRowS

                        SStartTitleColN1 = StartTitleColNum
                        SStartTitleRowN1 = StartTitleRowNum

                        SStartTitleColN = StartTitleColNum
                        SStartTitleRowN = StartTitleRowNum

                        ' RowNum advances once per page sheet whether or not anything was
                        ' drawn on it.
                        RowNum = RowNum + 1

                        ' A1 is selected again before the sheet is released, so the selection is
                        ' not left on a drawn cell.
                        xlRange = CoverExcelSheet.Range("A1")
                        xlRange.Select()
                        MRComObject(xlRange, False)
                        ' The Cells collection held since the start of the page is released along
                        ' with the sheet.
                        MRComObject(xlCells, False)
                        MRComObject(CoverExcelSheet, False)

                    Next
                Else
                    ' When there is nothing to draw for this tab, RowNum still skips its page
                    ' sheets so the next tab starts on its own sheets.
                    RowNum = RowNum + (endNum - startNum + 1)
                End If

            Next

            ' The stage text switches to picture objects before the progress form is prepared for
            ' them.
            SetExcelSaveText(EnumExcelSaveStageKind.MM_MainPicAutoShape, "")
            ' With no picture objects the bar is blanked, and each tab below only advances
            ' RowNum.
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
                    ' With no objects, the bar is given a neutral maximum of 100 and a value of 0,
                    ' and the labels are blanked.
                    .ProgressBar1.Maximum = 100
                    .ProgressBar1.Value = 0
                    .ProgressBar1.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                End With
            End If

            ' intPicKosu counts placed objects across every tab and is compared with
            ' TotalObjectDrawPicNum for the overall bar.
            intPicKosu = 0
            ' RowNum restarts at the first page-area sheet for the third visit, exactly as in the
            ' two earlier passes.
            RowNum = lngAllPageStartNum + 1

            For TabI As Integer = 0 To (m_AlbumTabNum - 1)

                If m_GroupTabOutPut(TabI) = False Then
                    Continue For
                End If

                AlbumMultiShowSetData(TabI)

                ' The group cover is stepped over because no objects go on it.
                If blnGroupCoverSet = True Then
                    RowNum = RowNum + 1
                End If

                ' The page range is rebuilt the same way as in the earlier passes, so this pass
                ' visits the same sheets.
                If FlagAutoTotalPageNum = True Then
                    startNum = 1
                    endNum = GetGroupPageNum(TabI, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                    TotalPageNum = GetAdjustedTotalPageNum(startNum, endNum)
                    endNum = startNum + TotalPageNum - 1
                End If

                ' The object pass runs for a tab only when there are objects overall. The check is
                ' on the total, not on this tab's own objects.
                If TotalObjectDrawPicNum <> 0 Then

                    SetExcelSaveText(EnumExcelSaveStageKind.MM_MainPicAutoShape, "")

                    With frmProgressBar
                        ' The unit label changes to the count word with the group's position for
                        ' each tab.
                        .lblUnit.Text = "枚数" & ShowGroupNum(TabI, intRealGroupNum)
                        .lblUnit.Refresh()
                    End With
                    System.Windows.Forms.Application.DoEvents()

                    FolderNum = startNum
                    ' TotalKosu restarts from this group's first page so PicNum matches the
                    ' numbering used in the drawing pass.
                    TotalKosu = GetTotalKosu(startNum - 1)
                    For lngPageNum = startNum To endNum

                        ' The same per-layout and per-sheet values as in the drawing pass are read
                        ' again, because the drawing pass's copies are overwritten for each sheet.
                        lngTateNum = GetTateNum(FolderNum)
                        lngYokoNum = GetYokoNum(FolderNum)
                        blnFlagHeader = GetFlagHeader(FolderNum)
                        blnFlagTitle = GetFlagTitle(FolderNum)
                        blnFlagComment = GetFlagComment(FolderNum)
                        blnFlagFooter = GetFlagFooter(FolderNum)
                        blnFlagTY = GetFlagTY(FolderNum)
                        LayoutStyle = tmPageInfo(FolderNum).tmLayoutStyle + 1
                        blnFlagKeisen = GetKeisenShow(FolderNum)
                        tmpRows = cPrintPreviewEx.emtmpRows(TabI)(lngPageNum)
                        endRow = cPrintPreviewEx.emTotalRow(TabI)(lngPageNum)
                        endCol = cPrintPreviewEx.emTotalCol(TabI)(lngPageNum)
                        sTop1 = cPrintPreviewEx.emsTop1(TabI)(lngPageNum)
                        sLeft1 = cPrintPreviewEx.emsLeft1(TabI)(lngPageNum)
                        tmpCommentRows = cPrintPreviewEx.emtmpCommentRows(TabI)(lngPageNum)

                        ' The previous sheet reference is released before the variable is
                        ' reassigned.
                        If Not (CoverExcelSheet Is Nothing) Then
                            MRComObject(CoverExcelSheet, False)
                        End If

                        ' RowNum selects the sheet. The cover and group cover offsets are already
                        ' included, as in the drawing pass.
                        CoverExcelSheet = xlSheets(RowNum)
                        xlCells = CoverExcelSheet.Cells

                        CoverExcelSheet.Activate()
                        xlRange = CoverExcelSheet.Range("A1")
                        xlRange.Select()
                        MRComObject(xlRange, False)

                        ' YEND and the half loops use the same rules as the drawing pass, so the
                        ' objects land on the halves the lines were drawn for.
                        If blnFlagTY = 0 Then

                            XStart = 0
                            YStart = 1
                            YEND = endRow

                        Else
                            XStart = 1
                            YStart = 0

                            If ((CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True)) = False Then
                                YEND = CInt(endRow / 2)
                            Else
                                YEND = CInt((endRow - 1) / 2)
                            End If

                        End If

                        ' The offsets are refilled for this sheet because the previous sheet's
                        ' values may come from another layout.
                        SetColPicColTCFor袋とじ(FolderNum, ColPicColTCArray1, ColPicColTCArray2)

                        ' YSplit here only enters the UnderHeaderTitleCommentTop sums below, and
                        ' layout 4 ignores it.
                        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True) Then
                            If blnFlagTY = 0 Then
                                YSplit = 1
                            Else
                                YSplit = 2
                            End If
                        Else
                            YSplit = 1
                        End If

                        ' UnderHeaderTitleCommentTop is the first row of the picture area. A
                        ' header takes rows, a title takes two more, and a nonzero sTop1 adds
                        ' one margin row. Example: layout 2 with header and title and YSplit 1
                        ' gives 6. Layout 4 does not add YSplit.
                        Select Case LayoutStyle
                            Case 1
                                If blnFlagHeader = True Then
                                    UnderHeaderTitleCommentTop = 3 + YSplit
                                Else
                                    If sTop1 = 0 Then
                                        UnderHeaderTitleCommentTop = 1 + YSplit
                                    Else
                                        UnderHeaderTitleCommentTop = 2 + YSplit
                                    End If
                                End If
                            Case 2
                                If blnFlagHeader = True Then
                                    If blnFlagTitle = True Then
                                        UnderHeaderTitleCommentTop = 5 + YSplit
                                    Else
                                        UnderHeaderTitleCommentTop = 3 + YSplit
                                    End If
                                Else

                                    If sTop1 = 0 Then
                                        If blnFlagTitle = True Then
                                            UnderHeaderTitleCommentTop = 3 + YSplit
                                        Else
                                            UnderHeaderTitleCommentTop = 1 + YSplit
                                        End If
                                    Else
                                        If blnFlagTitle = True Then
                                            UnderHeaderTitleCommentTop = 4 + YSplit
                                        Else
                                            UnderHeaderTitleCommentTop = 2 + YSplit
                                        End If
                                    End If
                                End If
                            Case 3
                                If blnFlagHeader = True Then
                                    If blnFlagTitle = True Then
                                        UnderHeaderTitleCommentTop = 5 + YSplit
                                    Else
                                        UnderHeaderTitleCommentTop = 3 + YSplit
                                    End If
                                Else

                                    If sTop1 = 0 Then
                                        If blnFlagTitle = True Then
                                            UnderHeaderTitleCommentTop = 3 + YSplit
                                        Else
                                            UnderHeaderTitleCommentTop = 1 + YSplit
                                        End If
                                    Else
                                        If blnFlagTitle = True Then
                                            UnderHeaderTitleCommentTop = 4 + YSplit
                                        Else
                                            UnderHeaderTitleCommentTop = 2 + YSplit
                                        End If
                                    End If
                                End If
                            Case 4
                                If blnFlagHeader = True Then
                                    UnderHeaderTitleCommentTop = 3
                                Else
                                    If sTop1 = 0 Then
                                        UnderHeaderTitleCommentTop = 1
                                    Else
                                        UnderHeaderTitleCommentTop = 2
                                    End If
                                End If
                        End Select

                        ' The object start column follows the same rule as colYStart1 in the
                        ' drawing pass, including the roll-mode shift.
                        If sLeft1 = 0 Then
                            ObjStartCol = 1
                        Else
                            ObjStartCol = 2
                        End If

                        If (CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True) Then
                            If blnFlagTY = 0 Then
                                ObjStartCol = ObjStartCol + 1
                            End If
                        End If

                        ' Each object spans one column, so the width formula below reduces to the
                        ' width of a single picture column.
                        ObjColCount = 1

                        ' ObjRowCount is the picture height in rows. For layout 1 with titles
                        ' it includes title rows: tmpRows 10 gives 13, otherwise 11.
                        Select Case LayoutStyle
                            Case 1
                                If blnFlagTitle = True Then
                                    ObjRowCount = tmpRows + 3
                                Else
                                    ObjRowCount = tmpRows + 1
                                End If
                            Case 2, 3, 4
                                ObjRowCount = tmpRows + 1
                        End Select

                        ' The object cursors start at the picture area's top row and the object
                        ' start column.
                        XStep1 = UnderHeaderTitleCommentTop
                        XStep2 = ObjStartCol
                        SStartRowN = XStep1
                        SStartColN = XStep2

                        ' The fold test is the same as in the other passes, so FolderNum moves by
                        ' 2 or 1 in step with them.
                        If IsLayoutDifferent(FolderNum, FolderNum + 1) = False Then

                            ' The half loops run twice, once for each half, exactly as in the
                            ' drawing pass.
                            For lngYokoNumTY = 0 To YStart
                                For lngTateNumTY = 0 To XStart
                                    ' When FlagTYArray is True, pictures fill down each column
                                    ' before moving right. When it is False they fill across
                                    ' each row before moving down. Each branch's PicNum
                                    ' formula matches its own loop order.
                                    If FlagTYArray = True Then
                                        ' With FlagTYArray True, the outer loop moves across
                                        ' picture columns and the inner loop down the rows, so
                                        ' consecutive PicNum values go down a column.
                                        For lngOuter = 0 To (lngYokoNum - 1)
                                            For lngInner = 0 To (lngTateNum - 1)
                                                PicNum = lngOuter * lngTateNum + lngInner + 1 + TotalKosu

                                                ' Only cells that hold an object step the progress
                                                ' counters, but cancel is checked on every cell.
                                                If IsObjectExists(0, PicNum) = True Then
                                                    With frmProgressBar
                                                        ProgressBarInc(.ProgressBar1)
                                                        .Label1.Text = .ProgressBar1.Value & "/" & TotalObjectDrawPicNum
                                                        .Label1.Refresh()
                                                        intPicKosu = intPicKosu + 1
                                                        SetProgressBar2PicObjectValue(intPicKosu, TotalObjectDrawPicNum)
                                                    End With
                                                End If
                                                ' DoEvents runs for every cell, including empty
                                                ' ones, so cancel still responds on pages with few
                                                ' objects.
                                                System.Windows.Forms.Application.DoEvents()
                                                If m_FlagBreak = True Then
                                                    Beep()
                                                    m_FlagPrePrint = False
                                                    frmProgressBar.Hide()
                                                    ExcelFileSave(tmpPath, CoverExcelSheet, xlSheets, xlBook, xlBooks, xlApp)
                                                    AlbumMultiShowSetData(m_AlbumTabIndex)
                                                    Exit Sub
                                                End If

                                                ' Offsets and sizes are in points taken from the
                                                ' sheet itself. The left offset is the width of the
                                                ' columns before the cell, and the top offset is the
                                                ' height of the rows above it, with 0 when starting
                                                ' at column or row 1.
                                                With CoverExcelSheet
                                                    ' The object's left offset uses this half's Array1
                                                    ' offset, so pictures on the right half are measured
                                                    ' from their own columns.
                                                    If (SStartColN + ColPicColTCArray1(lngYokoNumTY)) = 1 Then
                                                        scObjWidthBefore = 0
                                                    Else

                                                        xlRange = xlCells(1, 1)
                                                        xlRange2 = xlCells(1, (SStartColN - 1 + ColPicColTCArray1(lngYokoNumTY)))
                                                        xlRange3 = .Range(xlRange, xlRange2)
                                                        scObjWidthBefore = xlRange3.Width

                                                        MRComObject(xlRange, False)
                                                        MRComObject(xlRange2, False)
                                                        MRComObject(xlRange3, False)

                                                    End If

                                                    If SStartRowN = 1 Then
                                                        scHeightBefore = 0
                                                    Else
                                                        ' GetTotalRowHeight gives the total height of the
                                                        ' rows above SStartRowN, which becomes the object's
                                                        ' top offset.
                                                        scHeightBefore = GetTotalRowHeight(SStartRowN, CoverExcelSheet)
                                                    End If

                                                    ' Width and height are measured once from the first
                                                    ' picture column and the fixed top block. Every
                                                    ' picture on the page is therefore given the same
                                                    ' size.
                                                    xlRange = xlCells(1, (ObjStartCol + ColPicColTCArray1(0) + ObjColCount - 1))
                                                    scObjWidthTTL = xlRange.Width

                                                    MRComObject(xlRange, False)

                                                    ' The height spans ObjRowCount rows from the picture
                                                    ' area top. Example: top 6 and ObjRowCount 11
                                                    ' measure rows 6 to 16.
                                                    xlRange = xlCells(UnderHeaderTitleCommentTop, 1)
                                                    xlRange2 = xlCells((UnderHeaderTitleCommentTop + ObjRowCount - 1), 1)
                                                    xlRange3 = .Range(xlRange, xlRange2)
                                                    scHeightTTL = xlRange3.Height

                                                    MRComObject(xlRange, False)
                                                    MRComObject(xlRange2, False)
                                                    MRComObject(xlRange3, False)

                                                End With
                                                ' Kind 0 is used for picture objects here, and kind
                                                ' 1 for the Mamezu calls in the drawing pass.
                                                Excelオブジェクト描画(0, PicNum, scObjWidthBefore, scHeightBefore, scObjWidthTTL, scHeightTTL, dHV, xlBook)

                                                ' In this pass the stride for layouts 3 and 4
                                                ' depends on both flags. With tmpRows 10 and
                                                ' tmpCommentRows 5 it is 21 with both flags, 14 with
                                                ' titles only, 19 with comments only and 12 with
                                                ' neither.
                                                Select Case LayoutStyle
                                                    Case 1, 2
                                                        If blnFlagTitle = True Then
                                                            SStartRowN = SStartRowN + tmpRows + 4
                                                        Else
                                                            SStartRowN = SStartRowN + tmpRows + 2
                                                        End If
                                                    Case 3, 4
                                                        If blnFlagTitle = True Then
                                                            If blnFlagComment = True Then
                                                                SStartRowN = SStartRowN + tmpCommentRows + tmpRows + 6
                                                            Else
                                                                SStartRowN = SStartRowN + tmpRows + 4
                                                            End If
                                                        Else
                                                            If blnFlagComment = True Then
                                                                SStartRowN = SStartRowN + tmpRows + tmpCommentRows + 4
                                                            Else
                                                                SStartRowN = SStartRowN + tmpRows + 2
                                                            End If
                                                        End If
                                                End Select

                                            Next

                                            ' After each picture column, the cursor moves 4 or 2
                                            ' columns right and returns to the half's top row.
                                            Select Case LayoutStyle
                                                Case 1, 2
                                                    SStartColN = SStartColN + 4
                                                Case 3, 4
                                                    SStartColN = SStartColN + 2
                                            End Select
                                            SStartRowN = XStep1

                                        Next
                                    Else
                                        ' With FlagTYArray False, the outer loop moves down
                                        ' picture rows and the inner loop across columns, so
                                        ' consecutive PicNum values run along a row.
                                        For lngOuter = 0 To (lngTateNum - 1)
                                            For lngInner = 0 To (lngYokoNum - 1)
                                                ' The formula numbers cells row by row. Example:
                                                ' lngYokoNum 2 and lngTateNum 3 give the cell at row
                                                ' 1, column 0 the number 3 plus TotalKosu.
                                                PicNum = lngOuter * lngYokoNum + lngInner + 1 + TotalKosu

                                                If IsObjectExists(0, PicNum) = True Then
                                                    With frmProgressBar
                                                        ProgressBarInc(.ProgressBar1)
                                                        .Label1.Text = .ProgressBar1.Value & "/" & TotalObjectDrawPicNum
                                                        .Label1.Refresh()
                                                        intPicKosu = intPicKosu + 1
                                                        SetProgressBar2PicObjectValue(intPicKosu, TotalObjectDrawPicNum)
                                                    End With
                                                End If
                                                System.Windows.Forms.Application.DoEvents()
                                                If m_FlagBreak = True Then
                                                    Beep()
                                                    m_FlagPrePrint = False
                                                    frmProgressBar.Hide()
                                                    ExcelFileSave(tmpPath, CoverExcelSheet, xlSheets, xlBook, xlBooks, xlApp)
                                                    AlbumMultiShowSetData(m_AlbumTabIndex)
                                                    Exit Sub
                                                End If

                                                With CoverExcelSheet
                                                    If (SStartColN + ColPicColTCArray1(lngYokoNumTY)) = 1 Then
                                                        scObjWidthBefore = 0
                                                    Else

                                                        xlRange = xlCells(1, 1)
                                                        xlRange2 = xlCells(1, (SStartColN - 1 + ColPicColTCArray1(lngYokoNumTY)))
                                                        xlRange3 = .Range(xlRange, xlRange2)
                                                        scObjWidthBefore = xlRange3.Width

                                                        MRComObject(xlRange, False)
                                                        MRComObject(xlRange2, False)
                                                        MRComObject(xlRange3, False)

                                                    End If

                                                    If SStartRowN = 1 Then
                                                        scHeightBefore = 0
                                                    Else
                                                        scHeightBefore = GetTotalRowHeight(SStartRowN, CoverExcelSheet)
                                                    End If

                                                    xlRange = xlCells(1, (ObjStartCol + ColPicColTCArray1(0) + ObjColCount - 1))
                                                    scObjWidthTTL = xlRange.Width

                                                    MRComObject(xlRange, False)

                                                    xlRange = xlCells(UnderHeaderTitleCommentTop, 1)
                                                    xlRange2 = xlCells((UnderHeaderTitleCommentTop + ObjRowCount - 1), 1)
                                                    xlRange3 = .Range(xlRange, xlRange2)
                                                    scHeightTTL = xlRange3.Height

                                                    MRComObject(xlRange, False)
                                                    MRComObject(xlRange2, False)
                                                    MRComObject(xlRange3, False)

                                                End With
                                                Excelオブジェクト描画(0, PicNum, scObjWidthBefore, scHeightBefore, scObjWidthTTL, scHeightTTL, dHV, xlBook)

                                                ' In row-first order the column cursor moves inside
                                                ' the inner loop, by the same 4 or 2 columns as the
                                                ' column-first branch.
                                                Select Case LayoutStyle
                                                    Case 1, 2
                                                        SStartColN = SStartColN + 4
                                                    Case 3, 4
                                                        SStartColN = SStartColN + 2
                                                End Select

                                            Next

                                            ' At the end of each picture row, the column goes back
                                            ' to the half's left edge before the row cursor moves
                                            ' down.
                                            SStartColN = XStep2

                                            Select Case LayoutStyle
                                                Case 1, 2
                                                    If blnFlagTitle = True Then
                                                        SStartRowN = SStartRowN + tmpRows + 4
                                                    Else
                                                        SStartRowN = SStartRowN + tmpRows + 2
                                                    End If
                                                Case 3, 4
                                                    If blnFlagTitle = True Then
                                                        If blnFlagComment = True Then
                                                            SStartRowN = SStartRowN + tmpCommentRows + tmpRows + 6
                                                        Else
                                                            SStartRowN = SStartRowN + tmpRows + 4
                                                        End If
                                                    Else
                                                        If blnFlagComment = True Then
                                                            SStartRowN = SStartRowN + tmpRows + tmpCommentRows + 4
                                                        Else
                                                            SStartRowN = SStartRowN + tmpRows + 2
                                                        End If
                                                    End If
                                            End Select

                                        Next

                                    End If

                                    ' TotalKosu advances after each half, so the second half's
                                    ' PicNum continues from the first half's last cell.
                                    TotalKosu = TotalKosu + (lngTateNum * lngYokoNum)

                                    If XStart = 1 Then
                                        SStartColN = XStep2
                                        If ((CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True)) = False Then
                                            ' XStep1 - 1 + YEND + 1 equals XStep1 + YEND, so in
                                            ' this pass both branches place the lower half YEND
                                            ' rows down. Example: XStep1 5 and YEND 20 give 25.
                                            SStartRowN = XStep1 - 1 + YEND + 1
                                        Else
                                            SStartRowN = XStep1 + YEND
                                        End If
                                        ' The lower half's top row becomes the new step origin, so
                                        ' the row resets in the loops above stay inside that half.
                                        XStep1 = SStartRowN
                                    Else
                                        ' Side-by-side halves share the same top row, so the row
                                        ' cursor returns to XStep1.
                                        SStartRowN = XStep1
                                    End If
                                Next

                                If YStart = 1 Then
                                    If ((CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True)) = False Then
                                        SStartColN = CInt(endCol / 2 + 1)
                                    Else
                                        SStartColN = CInt((endCol - 1) / 2)
                                    End If
                                    ' Unlike the drawing pass, XStep2 is updated to the right
                                    ' half's start column, so the SStartColN = XStep2 resets
                                    ' in the inner loops keep the picture on that side.
                                    SStartColN = SStartColN + XStep2
                                    XStep2 = SStartColN
                                End If
                            Next
                            ' FolderNum moves by 2 for a folded sheet, matching the first and
                            ' drawing passes.
                            FolderNum = FolderNum + 2
                        Else
                            ' A single-layout sheet uses the same two cell orders, with offset
                            ' index 0 and no half loop.
                            If FlagTYArray = True Then
                                For lngOuter = 0 To (lngYokoNum - 1)
                                    For lngInner = 0 To (lngTateNum - 1)
                                        PicNum = lngOuter * lngTateNum + lngInner + 1 + TotalKosu

                                        If IsObjectExists(0, PicNum) = True Then
                                            With frmProgressBar
                                                ProgressBarInc(.ProgressBar1)
                                                .Label1.Text = .ProgressBar1.Value & "/" & TotalObjectDrawPicNum
                                                .Label1.Refresh()
                                                intPicKosu = intPicKosu + 1
                                                SetProgressBar2PicObjectValue(intPicKosu, TotalObjectDrawPicNum)
                                            End With
                                        End If
                                        System.Windows.Forms.Application.DoEvents()
                                        If m_FlagBreak = True Then
                                            Beep()
                                            m_FlagPrePrint = False
                                            frmProgressBar.Hide()
                                            ExcelFileSave(tmpPath, CoverExcelSheet, xlSheets, xlBook, xlBooks, xlApp)
                                            AlbumMultiShowSetData(m_AlbumTabIndex)
                                            Exit Sub
                                        End If

                                        With CoverExcelSheet
                                            ' Only the first half's Array1 offset applies, because
                                            ' this sheet carries one layout page.
                                            If (SStartColN + ColPicColTCArray1(0)) = 1 Then
                                                scObjWidthBefore = 0
                                            Else

                                                xlRange = xlCells(1, 1)
                                                xlRange2 = xlCells(1, (SStartColN - 1 + ColPicColTCArray1(0)))
                                                xlRange3 = .Range(xlRange, xlRange2)
                                                scObjWidthBefore = xlRange3.Width

                                                MRComObject(xlRange, False)
                                                MRComObject(xlRange2, False)
                                                MRComObject(xlRange3, False)

                                            End If

                                            If SStartRowN = 1 Then
                                                scHeightBefore = 0
                                            Else
                                                scHeightBefore = GetTotalRowHeight(SStartRowN, CoverExcelSheet)
                                            End If

                                            xlRange = xlCells(1, (ObjStartCol + ColPicColTCArray1(0) + ObjColCount - 1))
                                            scObjWidthTTL = xlRange.Width

                                            MRComObject(xlRange, False)

                                            xlRange = xlCells(UnderHeaderTitleCommentTop, 1)
                                            xlRange2 = xlCells((UnderHeaderTitleCommentTop + ObjRowCount - 1), 1)
                                            xlRange3 = .Range(xlRange, xlRange2)
                                            scHeightTTL = xlRange3.Height

                                            MRComObject(xlRange, False)
                                            MRComObject(xlRange2, False)
                                            MRComObject(xlRange3, False)

                                        End With
                                        Excelオブジェクト描画(0, PicNum, scObjWidthBefore, scHeightBefore, scObjWidthTTL, scHeightTTL, dHV, xlBook)

                                        Select Case LayoutStyle
                                            Case 1, 2
                                                If blnFlagTitle = True Then
                                                    SStartRowN = SStartRowN + tmpRows + 4
                                                Else
                                                    SStartRowN = SStartRowN + tmpRows + 2
                                                End If
                                            Case 3, 4
                                                If blnFlagTitle = True Then
                                                    If blnFlagComment = True Then
                                                        SStartRowN = SStartRowN + tmpCommentRows + tmpRows + 6
                                                    Else
                                                        SStartRowN = SStartRowN + tmpRows + 4
                                                    End If
                                                Else
                                                    If blnFlagComment = True Then
                                                        SStartRowN = SStartRowN + tmpRows + tmpCommentRows + 4
                                                    Else
                                                        SStartRowN = SStartRowN + tmpRows + 2
                                                    End If
                                                End If
                                        End Select

                                    Next

                                    Select Case LayoutStyle
                                        Case 1, 2
                                            SStartColN = SStartColN + 4
                                        Case 3, 4
                                            SStartColN = SStartColN + 2
                                    End Select
                                    SStartRowN = XStep1
                                Next
                            Else
                                For lngOuter = 0 To (lngTateNum - 1)
                                    For lngInner = 0 To (lngYokoNum - 1)
                                        PicNum = lngOuter * lngYokoNum + lngInner + 1 + TotalKosu

                                        If IsObjectExists(0, PicNum) = True Then
                                            With frmProgressBar
                                                ProgressBarInc(.ProgressBar1)
                                                .Label1.Text = .ProgressBar1.Value & "/" & TotalObjectDrawPicNum
                                                .Label1.Refresh()
                                                intPicKosu = intPicKosu + 1
                                                SetProgressBar2PicObjectValue(intPicKosu, TotalObjectDrawPicNum)
                                            End With
                                        End If
                                        System.Windows.Forms.Application.DoEvents()
                                        If m_FlagBreak = True Then
                                            Beep()
                                            m_FlagPrePrint = False
                                            frmProgressBar.Hide()
                                            ExcelFileSave(tmpPath, CoverExcelSheet, xlSheets, xlBook, xlBooks, xlApp)
                                            AlbumMultiShowSetData(m_AlbumTabIndex)
                                            Exit Sub
                                        End If

                                        With CoverExcelSheet
                                            If (SStartColN + ColPicColTCArray1(0)) = 1 Then
                                                scObjWidthBefore = 0
                                            Else

                                                xlRange = xlCells(1, 1)
                                                xlRange2 = xlCells(1, (SStartColN - 1 + ColPicColTCArray1(0)))
                                                xlRange3 = .Range(xlRange, xlRange2)
                                                scObjWidthBefore = xlRange3.Width

                                                MRComObject(xlRange, False)
                                                MRComObject(xlRange2, False)
                                                MRComObject(xlRange3, False)

                                            End If

                                            If SStartRowN = 1 Then
                                                scHeightBefore = 0
                                            Else
                                                scHeightBefore = GetTotalRowHeight(SStartRowN, CoverExcelSheet)
                                            End If

                                            xlRange = xlCells(1, (ObjStartCol + ColPicColTCArray1(0) + ObjColCount - 1))
                                            scObjWidthTTL = xlRange.Width

                                            MRComObject(xlRange, False)

                                            xlRange = xlCells(UnderHeaderTitleCommentTop, 1)
                                            xlRange2 = xlCells((UnderHeaderTitleCommentTop + ObjRowCount - 1), 1)
                                            xlRange3 = .Range(xlRange, xlRange2)
                                            scHeightTTL = xlRange3.Height

                                            MRComObject(xlRange, False)
                                            MRComObject(xlRange2, False)
                                            MRComObject(xlRange3, False)

                                        End With
                                        Excelオブジェクト描画(0, PicNum, scObjWidthBefore, scHeightBefore, scObjWidthTTL, scHeightTTL, dHV, xlBook)

                                        Select Case LayoutStyle
                                            Case 1, 2
                                                SStartColN = SStartColN + 4
                                            Case 3, 4
                                                SStartColN = SStartColN + 2
                                        End Select

                                    Next

                                    SStartColN = XStep2

                                    Select Case LayoutStyle
                                        Case 1, 2
                                            If blnFlagTitle = True Then
                                                SStartRowN = SStartRowN + tmpRows + 4
                                            Else
                                                SStartRowN = SStartRowN + tmpRows + 2
                                            End If
                                        Case 3, 4
                                            If blnFlagTitle = True Then
                                                If blnFlagComment = True Then
                                                    SStartRowN = SStartRowN + tmpCommentRows + tmpRows + 6
                                                Else
                                                    SStartRowN = SStartRowN + tmpRows + 4
                                                End If
                                            Else
                                                If blnFlagComment = True Then
                                                    SStartRowN = SStartRowN + tmpRows + tmpCommentRows + 4
                                                Else
                                                    SStartRowN = SStartRowN + tmpRows + 2
                                                End If
                                            End If
                                    End Select
                                Next
                            End If

                            ' TotalKosu moves past this page's cells so the next sheet continues
                            ' the numbering.
                            TotalKosu = TotalKosu + (lngTateNum * lngYokoNum)

                            ' These cursor updates are overwritten when the next sheet starts,
                            ' since every cursor is set again from that sheet's values.
                            If XStart = 1 Then
                                SStartColN = XStep2
                                If ((CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave) And (m_FlagPageRollExcelSave = True)) = False Then
                                    SStartRowN = XStep1 - 1 + YEND + 1
                                Else
                                    SStartRowN = XStep1 + YEND
                                End If
                                XStep1 = SStartRowN
                            Else
                                SStartRowN = XStep1
                            End If

                            ' A single-layout page moves FolderNum by one, matching the other
                            ' two passes.
                            FolderNum = FolderNum + 1
                        End If

                        ' RowNum moves once per page sheet, including sheets where no cell held an
                        ' object.
                        RowNum = RowNum + 1
                        ' A1 is selected before the sheet and its Cells collection are released,
                        ' the same as at the end of the drawing pass.
                        xlRange = CoverExcelSheet.Range("A1")
                        xlRange.Select()
                        MRComObject(xlRange, False)
                        MRComObject(xlCells, False)
                        MRComObject(CoverExcelSheet, False)

                    Next
                Else
                    ' Same skip as the drawing pass: with no picture objects the tab's sheets
                    ' are stepped over, not revisited.
                    RowNum = RowNum + (endNum - startNum + 1)
                End If

            Next

            ' Restores the data of the tab shown in the album, since each pass switched the
            ' data to every output tab in turn.
            AlbumMultiShowSetData(m_AlbumTabIndex)
            ' Screen updating is turned back on before the final activations, so Excel refreshes
            ' each sheet as it is selected.
            xlApp.ScreenUpdating = True

            ' The last sheet reference from the object pass is released before the variable is
            ' reused in the loop below.
            MRComObject(CoverExcelSheet, False)

            ' Leaves every sheet with A1 selected and finishes on sheet 1, so the saved
            ' workbook opens at the first sheet.
            For SheetNum = 1 To xlSheets.Count
                CoverExcelSheet = xlSheets(SheetNum)
                CoverExcelSheet.Activate()
                xlRange = CoverExcelSheet.Range("A1")
                xlRange.Select()
                MRComObject(xlRange, False)
                MRComObject(CoverExcelSheet, False)
            Next

            ' Sheet 1 is activated last, so it is the active sheet when the workbook is saved.
            CoverExcelSheet = xlSheets(1)
            CoverExcelSheet.Activate()
            xlRange = CoverExcelSheet.Range("A1")
            xlRange.Select()
            MRComObject(xlRange, False)
            MRComObject(CoverExcelSheet, False)

            ' The Mamezu object list is released before saving, and the Catch releases it as well
            ' when work fails part way.
            ReleaseMamezuObjectArrayList()

            ' Cleared before saving, so an exception raised by ExcelFileSave is still reported
            ' but skips the cleanup in the Catch.
            FlagExcelWorking = False

            ' ExcelFileSave receives every held Excel reference, so it both saves the result to
            ' tmpPath and ends the Excel instance.
            ExcelFileSave(tmpPath, _
                          CoverExcelSheet, _
                          xlSheets, _
                          xlBook, _
                          xlBooks, _
                          xlApp)

        Catch ex As Exception
            ' Cleanup runs only once the Try body has started work. The workbook is closed
            ' without saving, and Excel is quit and released.
            If FlagExcelWorking = True Then
                ' The Mamezu list is released and the progress form closed before the Excel
                ' references, so no form stays open after a failure.
                ReleaseMamezuObjectArrayList()
                frmProgressBar.Close()

                ' The range, cells and sheet references are released in the state the exception
                ' left them, which may be Nothing if the failure came first.
                MRComObject(xlRange, False)
                MRComObject(xlRange2, False)
                MRComObject(xlCells, False)
                MRComObject(CoverExcelSheet, False)

                MRComObject(xlSheets, False)

                ' Close with False discards any unsaved changes, so a failed run never overwrites
                ' tmpPath with a partly drawn workbook.
                xlBook.Close(False)
                MRComObject(xlBook, False)
                MRComObject(xlBooks, False)
                xlApp.Quit()
                MRComObject(xlApp, False)
            End If

            ' The shown tab's data is restored whether or not the Excel cleanup ran, because any
            ' pass may have switched it to another tab.
            AlbumMultiShowSetData(m_AlbumTabIndex)

            ' The message joins a fixed failure text with the exception's own message, and the
            ' method then returns normally to the caller.
            MessageBox.Show("Excel保存に失敗しました。" & vbNewLine & ex.Message, "Excel出力", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Module
