' Exports the album's pages to Excel workbooks, as .xlsx through XlsxReport1 or .xls through
' XlsReport1 depending on m_ExcelVersion. DoExcelSave first picks an output type from two export
' flags and switches the album layout to match. It then works out a start and end page and hands
' them to one of three export modes: one sheet, one file per group tab, or every sheet. During the
' export it changes shared state in cPublicVar, cPrinterSetting and cAlbum1, and restores it at
' the ExcelSaveRestore label. GetExcelFileName names the per-group files, and GroupExcelFileOpen
' either opens the saved files or shows a confirmation.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic


Imports System.IO

Partial Public Class frmAlbum
	Inherits System.Windows.Forms.Form
    
    ''' <summary>
    ''' Entry point for an Excel save. Outside group mode tmpExcelPathName is a full file path; in
    ''' mm_GroupEveryFile mode it is treated as a folder, and a separator is appended before group
    ''' file names are joined to it.
    ''' </summary>
    Sub DoExcelSave(ByVal tmpExcelPathName As String)

        ' MM_PageEndNum is the page the range is built around. tmpStartNum and tmpEndNum are the
        ' inclusive page range passed to every export call.
        Dim MM_PageEndNum, tmpStartNum, tmpEndNum As Integer
        ' tmpFlagSelectedPaper and tmpFlagPaperSize receive the group paper sizes from
        ' GetGroupPaperSize before the folded-form sizes are set. They are handed back to
        ' ResetGroupFolerPaperSize so each tab gets its own size again.
        Dim tmpFlagSelectedPaper(cAlbumMultiShow.m_AlbumTabNum - 1) As Integer
        ' Both arrays hold one slot per album tab, matching tmpPageStartNum and tmpoutPutArray
        ' below.
        Dim tmpFlagPaperSize(cAlbumMultiShow.m_AlbumTabNum - 1) As Integer

        ' 保存したファイルパスを保存するための配列初期化
        If Not (cPrintPreviewEx.m_ExcelSavePicInfoArrayList Is Nothing) Then
            If cPrintPreviewEx.m_ExcelSavePicInfoArrayList.Count > 0 Then
                cPrintPreviewEx.m_ExcelSavePicInfoArrayList.Clear()
            End If
        Else
            ' Later export calls add entries to this list, so it must exist and be empty before
            ' any of them run.
            cPrintPreviewEx.m_ExcelSavePicInfoArrayList = New ArrayList
        End If

        ' リスト形式のグループで保存した時のファイルパスにアクセスしやすくするため
        If cPublicVar.m_CPSelection <> cPublicVar.EnumSheet.mm_GroupEveryFile Then
            'Excelへの保存時に使うフォルダパスとファイル名をセット
            cPublicVar.m_ExcelSaveFolderPath = cDrawPicture.GetParentFolderPath(tmpExcelPathName)
            ' Skipped in group-every-file mode, where there is no single file name and each group
            ' gets its own name from GetExcelFileName.
            cPublicVar.m_ExcelSaveFileName = System.IO.Path.GetFileName(tmpExcelPathName)
        End If

        ' Lets pending window messages be handled before the long layout and export work starts.
        Application.DoEvents()

        'プリュウーレポートのオプションプロパティ設定。
        'ファイル変換中はプログレスバーは表示しない。
        If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then
            cPrinterSetting.PrintPreviewForm.XlsxReport1.Option.ProgressDialog = False
        Else
            cPrinterSetting.PrintPreviewForm.XlsReport1.Option.ProgressDialog = False
        End If

        '印刷するフォルダーをセット
        cPrinterSetting.m_FlagPrintFolderSelect = True

        Dim tmpValue As cPublicVar.EnumOutPutType

        ' The roll flag is tested before the folder flag, so if both are True the output type is
        ' mm_Double and the folder flag has no effect here.
        If cPublicVar.m_FlagPageRollExcelSave = False And cPublicVar.m_FlagPageFolderExcelSave = False Then
            tmpValue = cPublicVar.EnumOutPutType.mm_Single
        ElseIf cPublicVar.m_FlagPageRollExcelSave = True Then
            tmpValue = cPublicVar.EnumOutPutType.mm_Double
        Else
            tmpValue = cPublicVar.EnumOutPutType.mm_Folder
        End If

        ' While m_FlagDraw is True, the print toolbar button handler below exits at once, so a
        ' print cannot start during the layout switch.
        cAlbumLayout.m_FlagDraw = True

        If cPublicVar.m_ExcelPageSelect = cPrinterSetting.PageSelect.MM_AllPage Then ' 全頁への適用が選択されているとき

            ' All-pages mode passes False as the second argument; the shown-page and
            ' indicated-page modes pass True.
            Call IfSingleLayoutChangeToDoubleOrViceVersa(tmpValue, False)

        ElseIf cPublicVar.m_ExcelPageSelect = cPrinterSetting.PageSelect.MM_ShownPage Then

            ' 印刷されるページを適用するとき
            Call IfSingleLayoutChangeToDoubleOrViceVersa(tmpValue, True)

        ElseIf cPublicVar.m_ExcelPageSelect = cPrinterSetting.PageSelect.MM_IndicatedPage Then

            ' ユーザ指定ページに適用が選択されているとき
            Call IfSingleLayoutChangeToDoubleOrViceVersa(tmpValue, True)

        End If

        cAlbumLayout.m_FlagDraw = False

        If cPublicVar.m_ExcelPageSelect = cPrinterSetting.PageSelect.MM_AllPage Then ' 全頁への適用が選択されているとき

            ' All pages: the range starts at 1 and ends at the adjusted count for the output type.
            ' For example, with 10 pages the end is GetAdjustedEndPageNum(1, 10, tmpValue).
            MM_PageEndNum = cPublicVar.m_TotalpageNum
            tmpStartNum = 1
            tmpEndNum = cPrintPreviewEx.GetAdjustedEndPageNum(tmpStartNum, MM_PageEndNum, tmpValue)

        ElseIf cPublicVar.m_ExcelPageSelect = cPrinterSetting.PageSelect.MM_ShownPage Then

            ' Single output type: exactly one page, the current left page, is exported. In a
            ' non-single layout a current page of 0 becomes 1; in SinglePage layout the value is
            ' used as it stands.
            If cPublicVar.m_FlagPageFolderExcelSave = False And cPublicVar.m_FlagPageRollExcelSave = False Then

                If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
                    MM_PageEndNum = cPublicVar.m_PageNumL
                ElseIf cPublicVar.m_PageNumL <> 0 Then
                    MM_PageEndNum = cPublicVar.m_PageNumL
                Else
                    MM_PageEndNum = 1
                End If

                tmpStartNum = MM_PageEndNum
                tmpEndNum = MM_PageEndNum

            Else

                If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
                    MM_PageEndNum = cPublicVar.m_PageNumL
                ElseIf cPublicVar.m_PageNumL <> 0 Then
                    MM_PageEndNum = cPublicVar.m_PageNumL
                Else
                    MM_PageEndNum = 1
                End If

                ' The start page is the adjusted end of all pages before the current one, plus 1.
                ' With the current page 5, it is GetAdjustedEndPageNum(1, 4, tmpValue) + 1, so it
                ' lines up with the output type's page grouping.
                tmpStartNum = cPrintPreviewEx.GetAdjustedEndPageNum(1, MM_PageEndNum - 1, tmpValue) + 1

                ' Folder output spans up to the adjusted end of the current page. Roll output
                ' exports only the start page.
                If cPublicVar.m_FlagPageFolderExcelSave = True Then
                    tmpEndNum = cPrintPreviewEx.GetAdjustedEndPageNum(1, MM_PageEndNum, tmpValue)
                Else
                    tmpEndNum = tmpStartNum
                End If

                ' Double layout with folder output widens the range to whole spreads: the start is
                ' rounded down to an odd page and the end up to an even one. A range of 4 to 7
                ' becomes 3 to 8.
                If cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage AndAlso cPublicVar.m_FlagPageFolderExcelSave = True Then
                    If tmpStartNum Mod 2 = 0 Then tmpStartNum = tmpStartNum - 1
                    If tmpEndNum Mod 2 = 1 Then tmpEndNum = tmpEndNum + 1
                End If

            End If

        ElseIf cPublicVar.m_ExcelPageSelect = cPrinterSetting.PageSelect.MM_IndicatedPage Then

            Dim idx As Integer
            ' The user range is either "a-b" or one number. "3-7" gives start 3 and end 7; "5"
            ' gives 5 and 5. Val reads the leading digits and gives 0 for text that does not start
            ' with a number.
            idx = cPublicVar.m_strExcelPageRange.IndexOf("-")

            If idx > -1 Then
                tmpStartNum = Val(cPublicVar.m_strExcelPageRange.Substring(0, idx))
                tmpEndNum = Val(cPublicVar.m_strExcelPageRange.Substring(idx + 1))
            Else
                tmpStartNum = Val(cPublicVar.m_strExcelPageRange)
                tmpEndNum = Val(cPublicVar.m_strExcelPageRange)
            End If

            ' The user's page numbers are mapped onto the output type's page grouping, as in the
            ' shown-page case: the start follows the adjusted end of the preceding pages, and the
            ' end is the adjusted end of the requested last page.
            tmpStartNum = cPrintPreviewEx.GetAdjustedEndPageNum(1, tmpStartNum - 1, tmpValue) + 1

            tmpEndNum = cPrintPreviewEx.GetAdjustedEndPageNum(1, tmpEndNum, tmpValue)

            If cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage AndAlso cPublicVar.m_FlagPageFolderExcelSave = True Then
                If tmpStartNum Mod 2 = 0 Then tmpStartNum = tmpStartNum - 1
                If tmpEndNum Mod 2 = 1 Then tmpEndNum = tmpEndNum + 1
            End If

        End If

        ' Page start numbers are saved per tab here and put back by ResetPageStartNum at
        ' ExcelSaveRestore. This also happens when a group export jumps there after an error.
        Dim tmpPageStartNum(cAlbumMultiShow.m_AlbumTabNum - 1) As Integer

        Call ReservePageStartNum(tmpPageStartNum)

        ' The album toolbar stays disabled during export. It is re-enabled inside each branch and
        ' again at the end of the method.
        cAlbum1.AlbumToolStripEnabled(False)

        ' Export mode: mm_OneSheet, mm_GroupEveryFile (one workbook per selected group tab), or,
        ' in the final Else, the every-sheet export.
        If cPublicVar.m_CPSelection = cPublicVar.EnumSheet.mm_OneSheet Then

            If cPublicVar.m_FlagPageFolderExcelSave = False And cPublicVar.m_FlagPageRollExcelSave = False Then

                ' Both print flags are set explicitly in every branch, so values left by an
                ' earlier export are not carried over.
                cPrinterSetting.m_FlagPageFolder = False
                cPrinterSetting.m_FlagPageRoll = False

                If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then

                    cPrintPreviewEx.Print_Preview_ExcelSavePerOneSheet(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpExcelPathName, tmpStartNum, tmpEndNum, 0)
                Else

                    cPrintPreviewExExcel97.Print_Preview_ExcelSavePerOneSheetExcel97(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpExcelPathName, tmpStartNum, tmpEndNum, 0)

                End If

            ElseIf cPublicVar.m_FlagPageRollExcelSave = True Then

                cPrinterSetting.m_FlagPageFolder = False
                cPrinterSetting.m_FlagPageRoll = True

                ' The group paper sizes are captured before SetGroupFolderPaperSize overwrites
                ' them. This order is required so that ResetGroupFolerPaperSize can restore them
                ' after the export.
                Call cAlbum1.GetGroupPaperSize(tmpFlagPaperSize, tmpFlagSelectedPaper)

                '袋とじフォーム用に用紙サイズを設定
                Call cAlbum1.SetGroupFolderPaperSize()

                If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then

                    cPrintFolderEx.Print_Preview_ExcelSaveFor袋とじPerOneSheet(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpExcelPathName, tmpStartNum, tmpEndNum, 0)
                Else

                    cPrintFolderExExcel97.Print_Preview_ExcelSaveFor袋とじPerOneSheetExcel97(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpExcelPathName, tmpStartNum, tmpEndNum, 0)

                End If

                '袋とじフォーム用に保持していた用紙サイズをリセットする
                Call cAlbum1.ResetGroupFolerPaperSize(tmpFlagPaperSize, tmpFlagSelectedPaper)

            ElseIf cPublicVar.m_FlagPageFolderExcelSave = True Then

                cPrinterSetting.m_FlagPageFolder = True
                cPrinterSetting.m_FlagPageRoll = False

                Call cAlbum1.GetGroupPaperSize(tmpFlagPaperSize, tmpFlagSelectedPaper)

                '袋とじフォーム用に用紙サイズを設定
                Call cAlbum1.SetGroupFolderPaperSize()

                If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then

                    cPrintFolderEx.Print_Preview_ExcelSaveFor袋とじPerOneSheet(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpExcelPathName, tmpStartNum, tmpEndNum, 0)
                Else

                    cPrintFolderExExcel97.Print_Preview_ExcelSaveFor袋とじPerOneSheetExcel97(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpExcelPathName, tmpStartNum, tmpEndNum, 0)

                End If

                '袋とじフォーム用に保持していた用紙サイズをリセットする
                Call cAlbum1.ResetGroupFolerPaperSize(tmpFlagPaperSize, tmpFlagSelectedPaper)

            End If

            cAlbum1.AlbumToolStripEnabled(True)

        ElseIf cPublicVar.m_CPSelection = cPublicVar.EnumSheet.mm_GroupEveryFile Then

            Dim tmpoutPutArray(cAlbumMultiShow.m_AlbumTabNum - 1) As Integer
            Dim tmpFileName As String
            Dim tmpSavePathName As String
            Dim tmpPathName As String
            Dim tmpFileNameArray() As String = Nothing
            Dim tmpIndex As Integer
            Dim tmpLoop, tmpLoop2 As Integer

            ' In this mode the caller's path is the target folder for all group workbooks.
            tmpPathName = tmpExcelPathName

            tmpIndex = 0

            ' The last character is read, so the path must be non-empty. A separator is added only
            ' when one is not already there.
            If tmpPathName.Substring(tmpPathName.Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then
                tmpPathName = tmpPathName & cPublicVar.m_strPathSeparatorChar
            End If

            Dim tmpGroupFileName(cAlbumMultiShow.m_AlbumTabNum - 1) As String
            For tmpLoop = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                ' The selected tabs are copied as -1 or 0 before the loops, because each loop
                ' below overwrites m_GroupTabOutPut so that only one tab is marked at a time.
                tmpoutPutArray(tmpLoop) = IIf(cPublicVar.m_GroupTabOutPut(tmpLoop) = True, -1, 0)
                ' File names are built before m_GroupTabOutPut is changed, because
                ' GetExcelFileName reads those flags to number duplicate group names.
                tmpGroupFileName(tmpLoop) = GetExcelFileName(tmpLoop)
            Next

            If cPublicVar.m_FlagPageFolderExcelSave = False And cPublicVar.m_FlagPageRollExcelSave = False Then

                cPrinterSetting.m_FlagPageFolder = False
                cPrinterSetting.m_FlagPageRoll = False

                For tmpLoop2 = 0 To cAlbumMultiShow.m_AlbumTabNum - 1

                    ' Only tabs that were selected at the start (-1) are exported, one workbook
                    ' each.
                    If tmpoutPutArray(tmpLoop2) = -1 Then

                        ' All tabs are cleared and then only tabs(tmpLoop2) is set, so the export
                        ' call sees a single tab. After the loop, m_GroupTabOutPut holds True only
                        ' for the last exported tab.
                        For tmpLoop = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                            cPublicVar.m_GroupTabOutPut(tmpLoop) = False
                        Next

                        tmpStartNum = 1
                        ' Each group workbook covers that group's own pages, from 1 to the count
                        ' GetGroupPageNum returns for this tab.
                        tmpEndNum = cPrintPreviewEx.GetGroupPageNum(tmpLoop2, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                        cPublicVar.m_GroupTabOutPut(tmpLoop2) = True

                        If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then

                            tmpFileName = tmpGroupFileName(tmpLoop2) & ".xlsx"
                            tmpSavePathName = tmpPathName & tmpFileName
                            cPrintPreviewEx.Print_Preview_ExcelSavePerOneSheet(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpSavePathName, tmpStartNum, tmpEndNum, 0)
                        Else

                            tmpFileName = tmpGroupFileName(tmpLoop2) & ".xls"
                            tmpSavePathName = tmpPathName & tmpFileName
                            cPrintPreviewExExcel97.Print_Preview_ExcelSavePerOneSheetExcel97(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpSavePathName, tmpStartNum, tmpEndNum, 0)

                        End If

                        cAlbum1.AlbumToolStripEnabled(True)

                        If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then
                            ' A non-zero ErrorNo from the report component jumps straight to the
                            ' restore steps. The remaining groups are skipped, and
                            ' GroupExcelFileOpen is not called.
                            If cPrinterSetting.PrintPreviewForm.XlsxReport1.ErrorNo <> 0 Then GoTo ExcelSaveRestore
                        Else
                            If cPrinterSetting.PrintPreviewForm.XlsReport1.ErrorNo <> 0 Then GoTo ExcelSaveRestore
                        End If

                        ' The array grows by one entry per saved workbook. It stays Nothing if no
                        ' tab was selected.
                        ReDim Preserve tmpFileNameArray(tmpIndex)

                        tmpFileNameArray(tmpIndex) = tmpSavePathName

                        tmpIndex = tmpIndex + 1

                    End If

                Next

            ElseIf cPublicVar.m_FlagPageRollExcelSave = True Then

                cPrinterSetting.m_FlagPageFolder = False
                cPrinterSetting.m_FlagPageRoll = True

                For tmpLoop2 = 0 To cAlbumMultiShow.m_AlbumTabNum - 1

                    If tmpoutPutArray(tmpLoop2) = -1 Then

                        For tmpLoop = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                            cPublicVar.m_GroupTabOutPut(tmpLoop) = False
                        Next

                        tmpStartNum = 1
                        tmpEndNum = cPrintPreviewEx.GetGroupPageNum(tmpLoop2, cPrinterSetting.vbReportOutPut.MM_ExcelSave)

                        cPublicVar.m_GroupTabOutPut(tmpLoop2) = True

                        ' In roll and folder modes the paper sizes are captured, set for the
                        ' folded form and reset again for each group file, not once for the whole
                        ' loop.
                        Call cAlbum1.GetGroupPaperSize(tmpFlagPaperSize, tmpFlagSelectedPaper)

                        '袋とじフォーム用に用紙サイズを設定
                        Call cAlbum1.SetGroupFolderPaperSize()

                        If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then

                            tmpFileName = tmpGroupFileName(tmpLoop2) & ".xlsx"
                            tmpSavePathName = tmpPathName & tmpFileName
                            cPrintFolderEx.Print_Preview_ExcelSaveFor袋とじPerOneSheet(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpSavePathName, tmpStartNum, tmpEndNum, 0)
                        Else

                            tmpFileName = tmpGroupFileName(tmpLoop2) & ".xls"
                            tmpSavePathName = tmpPathName & tmpFileName
                            cPrintFolderExExcel97.Print_Preview_ExcelSaveFor袋とじPerOneSheetExcel97(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpSavePathName, tmpStartNum, tmpEndNum, 0)

                        End If

                        '袋とじフォーム用に保持していた用紙サイズをリセットする
                        Call cAlbum1.ResetGroupFolerPaperSize(tmpFlagPaperSize, tmpFlagSelectedPaper)
                        cAlbum1.AlbumToolStripEnabled(True)

                        If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then
                            If cPrinterSetting.PrintPreviewForm.XlsxReport1.ErrorNo <> 0 Then GoTo ExcelSaveRestore
                        Else
                            If cPrinterSetting.PrintPreviewForm.XlsReport1.ErrorNo <> 0 Then GoTo ExcelSaveRestore
                        End If

                        ReDim Preserve tmpFileNameArray(tmpIndex)

                        tmpFileNameArray(tmpIndex) = tmpSavePathName

                        tmpIndex = tmpIndex + 1

                    End If

                Next

            ElseIf cPublicVar.m_FlagPageFolderExcelSave = True Then

                cPrinterSetting.m_FlagPageFolder = True
                cPrinterSetting.m_FlagPageRoll = False

                For tmpLoop2 = 0 To cAlbumMultiShow.m_AlbumTabNum - 1

                    If tmpoutPutArray(tmpLoop2) = -1 Then

                        For tmpLoop = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                            cPublicVar.m_GroupTabOutPut(tmpLoop) = False
                        Next

                        tmpStartNum = 1
                        tmpEndNum = cPrintPreviewEx.GetGroupPageNum(tmpLoop2, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
                        cPublicVar.m_GroupTabOutPut(tmpLoop2) = True

                        Call cAlbum1.GetGroupPaperSize(tmpFlagPaperSize, tmpFlagSelectedPaper)

                        '袋とじフォーム用に用紙サイズを設定
                        Call cAlbum1.SetGroupFolderPaperSize()

                        If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then

                            tmpFileName = tmpGroupFileName(tmpLoop2) & ".xlsx"
                            tmpSavePathName = tmpPathName & tmpFileName
                            cPrintFolderEx.Print_Preview_ExcelSaveFor袋とじPerOneSheet(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpSavePathName, tmpStartNum, tmpEndNum, 0)
                        Else

                            tmpFileName = tmpGroupFileName(tmpLoop2) & ".xls"
                            tmpSavePathName = tmpPathName & tmpFileName
                            cPrintFolderExExcel97.Print_Preview_ExcelSaveFor袋とじPerOneSheetExcel97(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpSavePathName, tmpStartNum, tmpEndNum, 0)

                        End If

                        '袋とじフォーム用に保持していた用紙サイズをリセットする
                        Call cAlbum1.ResetGroupFolerPaperSize(tmpFlagPaperSize, tmpFlagSelectedPaper)
                        cAlbum1.AlbumToolStripEnabled(True)

                        If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then
                            If cPrinterSetting.PrintPreviewForm.XlsxReport1.ErrorNo <> 0 Then GoTo ExcelSaveRestore
                        Else
                            If cPrinterSetting.PrintPreviewForm.XlsReport1.ErrorNo <> 0 Then GoTo ExcelSaveRestore
                        End If

                        ReDim Preserve tmpFileNameArray(tmpIndex)

                        tmpFileNameArray(tmpIndex) = tmpSavePathName

                        tmpIndex = tmpIndex + 1

                    End If

                Next

            End If

            ' Reached only when every selected group saved without an error.
            GroupExcelFileOpen(tmpFileNameArray)

        Else

            If cPublicVar.m_FlagPageFolderExcelSave = False And cPublicVar.m_FlagPageRollExcelSave = False Then

                cPrinterSetting.m_FlagPageFolder = False
                cPrinterSetting.m_FlagPageRoll = False

                If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then
                    ' Every-sheet mode exports the tmpStartNum to tmpEndNum range computed above
                    ' into the single target file.
                    cPrintPreviewEx.Print_Preview_ExcelSaveEverySheet(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpExcelPathName, tmpStartNum, tmpEndNum, 0)

                Else
                    cPrintPreviewExExcel97.Print_Preview_ExcelSaveEverySheetExcel97(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpExcelPathName, tmpStartNum, tmpEndNum, 0)

                End If

            ElseIf cPublicVar.m_FlagPageRollExcelSave = True Then

                cPrinterSetting.m_FlagPageFolder = False
                cPrinterSetting.m_FlagPageRoll = True

                Call cAlbum1.GetGroupPaperSize(tmpFlagPaperSize, tmpFlagSelectedPaper)

                '袋とじフォーム用に用紙サイズを設定
                Call cAlbum1.SetGroupFolderPaperSize()

                If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then
                    cPrintFolderEx.Print_Preview_ExcelSaveFor袋とじEverySheet(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpExcelPathName, tmpStartNum, tmpEndNum, 0)
                Else
                    cPrintFolderExExcel97.Print_Preview_ExcelSaveFor袋とじEverySheetExcel97(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpExcelPathName, tmpStartNum, tmpEndNum, 0)
                End If

                '袋とじフォーム用に保持していた用紙サイズをリセットする
                Call cAlbum1.ResetGroupFolerPaperSize(tmpFlagPaperSize, tmpFlagSelectedPaper)

            ElseIf cPublicVar.m_FlagPageFolderExcelSave = True Then

                cPrinterSetting.m_FlagPageFolder = True
                cPrinterSetting.m_FlagPageRoll = False

                Call cAlbum1.GetGroupPaperSize(tmpFlagPaperSize, tmpFlagSelectedPaper)

                '袋とじフォーム用に用紙サイズを設定
                Call cAlbum1.SetGroupFolderPaperSize()

                If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then
                    cPrintFolderEx.Print_Preview_ExcelSaveFor袋とじEverySheet(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpExcelPathName, tmpStartNum, tmpEndNum, 0)
                Else
                    cPrintFolderExExcel97.Print_Preview_ExcelSaveFor袋とじEverySheetExcel97(cPrinterSetting.vbReportOutPut.MM_ExcelSave, tmpExcelPathName, tmpStartNum, tmpEndNum, 0)
                End If

                '袋とじフォーム用に保持していた用紙サイズをリセットする
                Call cAlbum1.ResetGroupFolerPaperSize(tmpFlagPaperSize, tmpFlagSelectedPaper)

            End If

            cAlbum1.AlbumToolStripEnabled(True)

        End If

' Reached both by normal fall-through and by the GoTo on a group export error, so the restore
' steps below run in either case.
ExcelSaveRestore:
        Call ResetPageStartNum(tmpPageStartNum)

        ' The progress dialog was turned off at the start. It is switched back on here for
        ' whichever report component matches the Excel version.
        If Not cPrinterSetting.PrintPreviewForm Is Nothing Then
            If cPublicVar.m_ExcelVersion = cPublicVar.EnumExcelVersion.mm_Excel2007 Then
                cPrinterSetting.PrintPreviewForm.XlsxReport1.Option.ProgressDialog = True
            Else
                cPrinterSetting.PrintPreviewForm.XlsReport1.Option.ProgressDialog = True
            End If
        End If

        ' The mode is reset to mm_OneSheet after every save, so a later save uses one-sheet mode
        ' unless the caller sets m_CPSelection again.
        cPublicVar.m_CPSelection = cPublicVar.EnumSheet.mm_OneSheet

        cAlbum1.AlbumToolStripEnabled(True)

    End Sub

    Private Sub GroupExcelFileOpen(ByVal tmpPath() As String)

        ' When opening is enabled, each saved file that exists on disk is opened; otherwise only a
        ' confirmation message is shown.
        If cPublicVar.m_FlagExcelOpen = True Then
            Dim tmpxlsWnd As Integer
            Dim tmpShellRetVal As Integer
            Dim offset As Integer

            ' Waits through TimeInterval(1000) before the files are launched.
            Call cPrintPreviewEx.TimeInterval(1000)

            For offset = 0 To cDrawPicture.GetUbound(tmpPath, 0)
                If My.Computer.FileSystem.FileExists(tmpPath(offset)) = True Then
                    ' ShellExecute opens the workbook with its associated program. The show
                    ' command is 1, which shows the window normally.
                    tmpShellRetVal = cAPIFunctions.ShellExecute(cAlbum1.GetAlbumHandle(), "open", tmpPath(offset), Nothing, Nothing, 1)
                    ' FindWindow looks up a top-level window of class XLMAIN, the Excel main
                    ' window. This may be any open Excel window, not only the one just launched.
                    tmpxlsWnd = cPrintPreviewEx.FindWindow("XLMAIN", vbNullString)
                    If tmpxlsWnd <> 0 Then
                        ' Insert-after handle 0 puts the window at the top of the Z order. Flags 3
                        ' keep its size and position unchanged.
                        tmpShellRetVal = cAPIFunctions.SetWindowPos(tmpxlsWnd, 0, 0, 0, 0, 0, 3)
                    End If
                End If
            Next

        Else
            MessageBox.Show("Excelへ保存しました", "〈Excelへの保存〉", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If

    End Sub

    ''' <summary>
    ''' Returns the group name of tab Index, followed by "(n)", where n is the number of earlier
    ''' selected tabs with the same name. If tabs 0 and 2 are both selected and named "Trip", tab 0
    ''' gives "Trip" and tab 2 gives "Trip(1)".
    ''' </summary>
    Private Function GetExcelFileName(ByVal Index As Integer) As String
        Dim tmpFileName As String
        Dim tmpCounter As Integer = 0
        Dim i As Integer

        tmpFileName = cAlbumMultiShow.GetAlbumGroupName(Index)

        For i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1

            ' Only tabs before Index that are marked for output are counted. An unselected earlier
            ' tab with the same name does not add to the counter.
            If cPublicVar.m_GroupTabOutPut(i) = True And i < Index Then
                If tmpFileName = cAlbumMultiShow.GetAlbumGroupName(i) Then
                    tmpCounter = tmpCounter + 1
                End If
            End If

        Next

        ' The first occurrence keeps the plain name, so names stay unique only among the tabs that
        ' are selected.
        If tmpCounter > 0 Then
            tmpFileName = tmpFileName & "(" & tmpCounter.ToString & ")"
        End If

        Return tmpFileName

    End Function

    ''' <summary>
    ''' Starts a print only when album data has been shown and no pre-print, layout switch or album
    ''' save or open is in progress. m_FlagDraw is the flag DoExcelSave sets during its layout
    ''' switch.
    ''' </summary>
    Private Sub 印刷ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 印刷ToolStripButton1.Click

        If FlagAlbumDataOnceShow = False Then Exit Sub

        If cAlbumLayout.m_FlagPrePrint = True Then Exit Sub
        If cAlbumLayout.m_FlagDraw = True Then Exit Sub
        If mFileOpenNew.m_FlagAlbumSaveOrOpenBusy = True Then Exit Sub

        Call DoPrint()

    End Sub

End Class
