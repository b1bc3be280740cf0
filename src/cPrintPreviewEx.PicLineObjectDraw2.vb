' Builds the final Excel album from a workbook already written at tmpPath. It opens that workbook
' in a hidden Excel instance and makes three passes over every output tab and its pages. The first
' pass fixes page breaks and print areas and records which sheets need RTF handling. Between the
' first and second passes, MakeBitmapAndPasteAsJpeg pastes the page images. The second pass draws
' ruled lines, RTF headers, titles, comments, footers and mamezu figures. The third pass places
' the main picture objects. All passes share the same sheet-numbering rule: an optional cover
' sheet, then for each tab an optional group-cover sheet followed by one sheet per page.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices.Marshal
Partial Module cPrintPreviewEx

#Region "Excel保存"
    '画像罫線描画
    Public Sub 画像罫線オブジェクト描画2(ByVal tmpPath As String, ByVal startNum As Integer, ByVal endNum As Integer, ByVal PicTotalKosu As Integer, ByVal TotalObjectDrawPicNum As Integer)
        ' A new Excel process is started for this save. objExcel, wbs, wb and wss are handed to
        ' ExcelFileSave on every normal or cancelled exit, and the Catch block quits and releases
        ' them while FlagExcelSave is True.
        Dim objExcel As Excel.Application = New Excel.ApplicationClass
        Dim wb As Excel.Workbook
        Dim wbs As Excel.Workbooks = objExcel.Workbooks
        wb = wbs.Open(tmpPath)
        Dim ws As Excel.Worksheet
        Dim wss As Excel.Sheets = wb.Worksheets
        ws = Nothing
        Dim rng As Excel.Range = Nothing
        Dim c1 As Excel.Range = Nothing
        Dim c2 As Excel.Range = Nothing
        Dim rng1 As Excel.Range = Nothing
        Dim pagsetup As Object = Nothing
        ' When this is True, each tab later overrides startNum and endNum with its own page range
        ' 1..GetGroupPageNum. Otherwise every tab uses the caller's range.
        Dim FlagMultiGroup As Boolean = IsMultiGroup()
        Dim TotalEndPage As Integer = 0
        Dim ExcelRowFactor As Single
        ' ExcelRowFactor is read only when computing MamezuAdjustScaleX and MamezuAdjustScaleY
        ' before a mamezu is drawn.
        Call SetExcelRowFactor(objExcel, ExcelRowFactor)
        Dim FlagExcelSave As Boolean
        ' RealRectangle is filled by GetRealFolderPageSize below and only passed on to
        ' GetAlbumCommentSize when sizing mamezu comment areas.
        Dim RealRectangle As Integer

        Try
            'ダブルチェックだが
            frmAlbum.Cursor = Cursors.Default
            Call GetRealFolderPageSize(RealRectangle)
            ' While this flag is True, the Catch block closes the workbook unsaved and quits
            ' Excel. It is cleared just before the final ExcelFileSave, so an exception raised
            ' inside that call only restores the tab data and shows the message.
            FlagExcelSave = True
            objExcel.Visible = False    'エクセルの画面を見せないでを処理する。
            objExcel.DisplayAlerts = False

            Dim argObj As Object
            ' ActiveWindow is held as Object so its Zoom and View are set late-bound, which Option
            ' Strict Off allows. The reference is released as soon as the zoom is set.
            argObj = objExcel.ActiveWindow
            argObj.Zoom = 100
            Call MRComObject(argObj)

            'エクセルの種類判定
            Dim s As Single = Val(objExcel.Version)
            Dim VersionFlag As Integer

            If s < 12 Then
                VersionFlag = 3
            Else
                VersionFlag = 1
            End If

            ' Screen updates stay off through all three passes and are turned back on only after
            ' the object pass.
            objExcel.ScreenUpdating = False

            ' ValidGroupNum is used only to build the group part of the progress labels through
            ' ShowGroupNum.
            Dim ValidGroupNum As Integer = GetTotalValidGroupNum()
            Dim CoverGroup As Boolean           '表紙のあり／なし
            Dim FlagAlbumGroupOutPut As Boolean '集合の表紙のあり／なし
            Dim StartRow As Integer
            Dim Col As Integer
            Dim HPageBreaks As Object
            Dim HPageBreak As Object

            ' CoverGroup says whether sheet 1 is a cover. FlagAlbumGroupOutPut says whether each
            ' output tab starts with its own group-cover sheet. Both values drive the WkNum sheet
            ' offsets in all three passes.
            Call SetCoverAndGroupCover(vbReportOutPut.MM_ExcelSave, CoverGroup, FlagAlbumGroupOutPut)
            Dim WkNum As Integer
            ' WkNum counts the sheets already used before the current tab's pages. It is 0 without
            ' a cover and 1 with one.
            If Not CoverGroup Then  '表紙がない場合
                WkNum = 0
            Else
                If s >= 14 Then
                    Call SetDecorativeFrameForExcel(objExcel, wss)
                End If
                ws = wss.Item(1)
                ws.Activate()

                argObj = objExcel.ActiveWindow
                argObj.View = Excel.XlWindowView.xlPageBreakPreview

                ' In page break preview, only the first horizontal break is checked. If the
                ' cover's last row m_CoverTotalRow is at or below that break, the break is dragged
                ' off so the cover is not split. For example, a cover of 60 rows with a break at
                ' row 50 gives 60 >= 50, so the break is removed.
                HPageBreaks = ws.HPageBreaks
                HPageBreak = Nothing
                If HPageBreaks.Count >= 1 Then
                    HPageBreak = HPageBreaks(1)
                    c1 = HPageBreak.Location
                    If m_CoverTotalRow >= c1.Row Then
                        HPageBreak.DragOff(Excel.XlDirection.xlDown, 1)
                    End If
                    Call MRComObject(c1)
                    Call MRComObject(HPageBreak)
                End If

                ' The view is switched back to normal before the window reference is released. The
                ' same sequence of preview, adjust and normal is repeated for group covers and
                ' page sheets.
                argObj.View = Excel.XlWindowView.xlNormalView
                Call MRComObject(argObj)
                Call MRComObject(HPageBreaks)
                Call MRComObject(ws)
                WkNum = 1
            End If
            ' FlagRTF is indexed by sheet index (ws.Index) and grows with ReDim Preserve as page
            ' sheets are met. Cover and group-cover slots are never assigned and keep the default
            ' False. The finished array is handed to MakeBitmapAndPasteAsJpeg.
            Dim FlagRTF() As Boolean = Nothing
            Dim PageNumCnt As Integer = 0
            Dim TotalAlbumTabPageNum As Integer
            ' With sequential page numbering, PageNumCnt totals m_ExcelPageNum over the tabs
            ' marked for output. For example, output tabs with 3 and 5 pages give 8.
            If m_FlagPageNumSequence Then
                For I As Integer = 0 To m_AlbumTabNum - 1
                    If m_GroupTabOutPut(I) Then  '集合シートに出力する印刷タブのチェック
                        PageNumCnt = PageNumCnt + m_ExcelPageNum(I)
                    End If
                Next
            End If
            TotalAlbumTabPageNum = 0
            ' First pass: for each output tab, it fixes the break on the group cover, then on
            ' every page sheet, and sets each sheet's print area.
            For M As Integer = 0 To m_AlbumTabNum - 1

                If Not m_GroupTabOutPut(M) Then '集合シートに出力する印刷タブのチェック
                    Continue For
                End If
                ' Tab M's data is selected before any per-page getter for that tab is read. Each
                ' pass does the same, and m_AlbumTabIndex is restored after each pass.
                Call AlbumMultiShowSetData(M)

                '------------------------------------------
                If FlagAlbumGroupOutPut Then
                    WkNum = WkNum + 1
                    ws = wss.Item(WkNum)
                    ws.Activate()
                    argObj = objExcel.ActiveWindow
                    argObj.View = Excel.XlWindowView.xlPageBreakPreview
                    HPageBreaks = ws.HPageBreaks
                    HPageBreak = Nothing
                    If HPageBreaks.Count >= 1 Then
                        HPageBreak = HPageBreaks(1)
                        c1 = HPageBreak.Location
                        If m_GroupTitleTotalRow >= c1.Row Then
                            HPageBreak.DragOff(Excel.XlDirection.xlDown, 1)
                        End If
                        Call MRComObject(c1)
                        Call MRComObject(HPageBreak)
                    End If
                    Call MRComObject(HPageBreaks)

                    ' The print area runs from A1 to the cell at (m_GroupTitleTotalRow,
                    ' m_GroupTitleTotalCol). For example, 40 rows and 8 columns give the absolute
                    ' A1 address "$A$1:$H$40".
                    rng = ws.Cells
                    c1 = rng.Item(1, 1)
                    c2 = rng.Item(m_GroupTitleTotalRow, m_GroupTitleTotalCol)
                    rng1 = ws.Range(c1, c2)
                    pagsetup = ws.PageSetup
                    pagsetup.PrintArea = rng1.Address(, , Excel.XlReferenceStyle.xlA1)
                    Call MRComObject(pagsetup)
                    Call MRComObject(c1)
                    Call MRComObject(c2)
                    Call MRComObject(rng1)
                    Call MRComObject(rng)
                    Call MRComObject(ws)

                    argObj.View = Excel.XlWindowView.xlNormalView
                    Call MRComObject(argObj)
                End If
                '-----------------------
                If FlagMultiGroup Then
                    startNum = 1
                    endNum = GetGroupPageNum(M, vbReportOutPut.MM_ExcelSave)
                    TotalAlbumTabPageNum = endNum
                Else
                    TotalAlbumTabPageNum = endNum - startNum + 1
                End If
                For J As Integer = startNum To endNum
                    'Row数
                    StartRow = emTotalRow(M)(J)
                    Col = emTotalCol(M)(J)
                    '--------------------------------------------------------------------------

                    'ページ単位で出力する。
                    Dim PrintStartPageNum As Integer

                    ' The page sheet index is J - startNum + 1 + WkNum. With a cover and a group
                    ' cover (WkNum 2) and startNum 1, page 1 is sheet 3 and page 2 is sheet 4. The
                    ' second and third passes rebuild WkNum the same way so they reach the same
                    ' sheets.
                    ws = wss.Item(J - startNum + 1 + WkNum)
                    rng = ws.Cells
                    ws.Activate()
                    argObj = objExcel.ActiveWindow
                    argObj.View = Excel.XlWindowView.xlPageBreakPreview
                    HPageBreaks = ws.HPageBreaks
                    HPageBreak = Nothing
                    Dim HPageBreakCount As Integer = HPageBreaks.Count
                    If HPageBreakCount >= 1 Then
                        HPageBreak = HPageBreaks(1)
                        c1 = HPageBreak.Location
                        If StartRow >= c1.Row Then
                            HPageBreak.DragOff(Excel.XlDirection.xlDown, 1)
                        End If
                        Call MRComObject(c1)
                        Call MRComObject(HPageBreak)
                    End If
                    ' ReDim Preserve to ws.Index keeps the earlier flags and makes the current
                    ' sheet's slot valid. Because sheet indexes rise through the loops, the array
                    ' only ever grows.
                    ReDim Preserve FlagRTF(ws.Index)
                    ' A page whose GetPicStyle1 value is nonzero marks its sheet True in FlagRTF.
                    If GetPicStyle1(J) <> 0 Then
                        FlagRTF(ws.Index) = True
                    Else
                        FlagRTF(ws.Index) = False
                    End If
                    ' The print area for a page sheet is A1 through row StartRow and column Col.
                    ' For example, StartRow 50 and Col 12 give "$A$1:$L$50".
                    c1 = rng.Item(1, 1)
                    c2 = rng.Item(StartRow, Col)
                    rng1 = ws.Range(c1, c2)
                    pagsetup = ws.PageSetup
                    pagsetup.PrintArea = rng1.Address(, , Excel.XlReferenceStyle.xlA1)
                    If Not m_FlagPageNumSequence Then
                        PrintStartPageNum = m_ExcelPageNum(M)
                    Else
                        PrintStartPageNum = PageNumCnt
                    End If
                    Call MRComObject(pagsetup)
                    Call MRComObject(c1)
                    Call MRComObject(c2)
                    Call MRComObject(rng1)
                    Call MRComObject(rng)
                    Call MRComObject(ws)
                Next J
                If m_FlagPageNumSequence Then
                    If FlagMultiGroup Then
                        TotalEndPage = TotalEndPage + endNum
                    End If
                End If

                ' WkNum moves past this tab's page sheets. Pages 1..4 add 4, so the next tab's
                ' first sheet follows directly.
                WkNum = WkNum + (endNum - startNum + 1)

            Next M

            ' The tab that was current before the pass is selected again, so that
            ' MakeBitmapAndPasteAsJpeg and later code start from that state.
            Call AlbumMultiShowSetData(m_AlbumTabIndex)

            'ビットマップをエクセルシートに張り付け
            If MakeBitmapAndPasteAsJpeg(objExcel, wb, PicTotalKosu, FlagRTF) = False Then
                Call Beep()
                m_FlagPrePrint = False
                frmProgressBar.Hide()
                Call ExcelFileSave(tmpPath, ws, wss, wb, wbs, objExcel)
                Exit Sub
            End If
            Call SetExcelSaveText(EnumExcelSaveStageKind.MM_Keisen_Mamezu_AutoShape)

            ' Second pass: WkNum is reset to the value the first pass started from, so the sheet
            ' index formula lands on the same sheets again.
            If CoverGroup Then     '表紙がある場合
                WkNum = 1
            Else
                WkNum = 0
            End If
            Dim Ls_pixel As Single = 3  '余裕分 row.height 初期値 12.75->3
            ' CurrentPageNum counts pages over all tabs in this pass. It is reported before being
            ' incremented, so the first page reports 0.
            Dim CurrentPageNum As Integer = 0

            For M As Integer = 0 To m_AlbumTabNum - 1
                If Not m_GroupTabOutPut(M) Then '集合シートに出力する印刷タブのチェック
                    Continue For
                End If
                Call AlbumMultiShowSetData(M)
                If FlagAlbumGroupOutPut Then
                    WkNum = WkNum + 1 '表紙ページがある場合、1を足す
                End If

                '出力範囲セット
                If FlagMultiGroup Then
                    startNum = 1
                    endNum = GetGroupPageNum(M, vbReportOutPut.MM_ExcelSave)
                End If

                Dim FlagKeisen As Boolean
                Dim FlagTextRangeRTF As Boolean
                Dim FlagMamezu As Boolean

                ' These three checks decide whether the tab gets any work in this pass. If all are
                ' False, the tab's pages are skipped, but WkNum is still advanced at the end of
                ' the tab.
                FlagKeisen = IsExcel罫線描画()
                FlagTextRangeRTF = IsRTFExists()
                FlagMamezu = Is豆図Exists()

                If FlagKeisen Or FlagTextRangeRTF Or FlagMamezu Then ', 枚数単位プログレスバー描画
                    ' CurrentKosu is the global picture offset of the first page in the range.
                    ' PrintPageNumFlag adds it to each local position. If it returns 0 and page 1
                    ' has Tate 3 by Yoko 2, that page's pictures are 1..6 and page 2 starts at 7.
                    Dim CurrentKosu As Integer = GetTotalKosu(startNum - 1) '最初の画像位置（startNum - 1)番目の画像位置を取得
                    '//// プログレスバー 枚数単位 //////////////////////////////////////////////////////////////////
                    With frmProgressBar
                        .ProgressBar1.Value = 0
                        .ProgressBar1.Refresh()

                        Dim WkStr As String
                        WkStr = String.Empty
                        ' Each present kind appends its label plus " & ". A trailing separator is
                        ' cut before "中" is added, so keisen plus RTF alone gives "罫線描画 & 文字列書式中".
                        If FlagKeisen Then
                            WkStr = WkStr & "罫線描画 & "
                        End If
                        If FlagTextRangeRTF Then
                            WkStr = WkStr & "文字列書式 & "
                        End If
                        If FlagMamezu Then
                            WkStr = WkStr & "豆図図形描画"
                        End If
                        If Right(WkStr, 3) = " & " Then
                            WkStr = Left(WkStr, Len(WkStr) - 3)
                        End If
                        WkStr = WkStr & "中"
                        Call SetExcelSaveText(EnumExcelSaveStageKind.MM_Keisen_Mamezu_AutoShape, WkStr)

                        ' The unit label shows the page word plus this tab's group label, and
                        ' Label1 shows the page range such as "1/4" before the page loop starts.
                        .lblUnit.Text = "ページ" & ShowGroupNum(M, ValidGroupNum)
                        .Label1.Text = startNum.ToString & "/" & endNum.ToString
                        .Label1.Refresh()
                        .Refresh()
                    End With

                    '最初のページへ
                    For J As Integer = startNum To endNum
                        '横数、縦数
                        '１、ヘッダー／フッターありなし
                        '２、コメントありか
                        '３、タイトル、Ｒｏｗ数
                        Dim TateNum As Integer
                        Dim YokoNum As Integer
                        Dim tmpRow As Integer
                        Dim TotalRow As Integer
                        Dim TotalCommentRow As Integer
                        Dim FlagHeader As Boolean
                        Dim FlagTitle As Boolean
                        Dim FlagComment As Boolean
                        Dim FlagFooter As Boolean
                        Dim LayoutStyle As Integer
                        Dim FlagTY As Integer
                        Dim FlagShowKeisen As Boolean
                        Dim Top_Renamed As Single
                        Dim Left_Renamed As Single

                        ' These per-page values come from getters keyed by page J and from the em*
                        ' tables keyed by tab M and then page J. They are filled after
                        ' AlbumMultiShowSetData(M) has selected the tab.
                        TateNum = GetTateNum(J)                  '縦のページ数
                        YokoNum = GetYokoNum(J)                  '横のページ数
                        FlagHeader = GetFlagHeader(J)            '１が（ヘッダーあり）
                        FlagTitle = GetFlagTitle(J)              '１が（タイトルあり）
                        FlagComment = GetFlagComment(J)          '１が（コメントあり）
                        FlagFooter = GetFlagFooter(J)            '１が（フッターあり）
                        tmpRow = emtmpRows(M)(J)                 '写真のRow数(emtmpRow)
                        TotalRow = emTotalRow(M)(J)              '写真オブジェクト＋ページ余白
                        LayoutStyle = tmPageInfo(J).tmLayoutStyle + 1   '写真のレイアウトの種類
                        Top_Renamed = emsTop1(M)(J)
                        Left_Renamed = emsLeft1(M)(J)
                        TotalCommentRow = emtmpCommentRows(M)(J)  '写真のRow数(emtmpCommentRow)
                        FlagTY = GetFlagTY(J)                    'フラグ：タテが優先か（タテ数がゼロの場合があり)
                        FlagShowKeisen = GetKeisenShow(J)

                        Dim intCommentStyleColor As Integer
                        Dim RectF As cPrinterSetting.RectFEx
                        Dim MeasureRectF As cPrinterSetting.RectFEx
                        Dim FlagKeisenUnderMamezu As Boolean
                        Dim MamezuFlag As Boolean

                        'コメント罫線カラー設定
                        Dim MamezuRectF As cPrinterSetting.RectFEx
                        Dim PageSize As SizeF
                        Dim tmpCommentRow As Integer
                        Dim CommentRowFlag As Integer
                        Dim CommentRow As Integer
                        Dim WorkStartRow As Integer
                        Dim WorkStartCol As Integer
                        Dim WorkTitleRow As Integer
                        Dim WorkTitleCol As Integer
                        Dim commentFontSize As Single
                        Dim CommentLineHeight As Single
                        Dim PicColTC As Integer
                        Dim TempTC As Integer
                        Dim PrintPageNumFlag As Integer
                        'カラム項目
                        'タイトル用Col
                        'コメント用Col 1行あきCol  タテカンマCol
                        Dim TitleStartCol As Integer
                        Dim TitleStartRow As Integer
                        intCommentStyleColor = cAlbum1.GetAlbumRGBColor(GetCommentStyleColor(J))

                        ' The second progress bar is driven by pages across tabs, while
                        ' ProgressBar1 below counts the pictures of the current page.
                        Call SetProgressBar2KeisenValue(CurrentPageNum, TotalAlbumTabPageNum)
                        CurrentPageNum = CurrentPageNum + 1

                        With frmProgressBar
                            .Label1.Text = J & "/" & endNum
                            .Label1.Refresh()

                            .ProgressBar1.Value = 0
                            ' ProgressBar1 is sized to the page's picture count, because it is
                            ' incremented once per picture cell in the K/L loops.
                            .ProgressBar1.Maximum = TateNum * YokoNum
                            .ProgressBar1.Refresh()
                        End With

                        'Rowセット
                        ws = wss.Item(J - startNum + 1 + WkNum)
                        rng = ws.Cells
                        ws.Activate()
                        c1 = ws.Range("A1")
                        c1.Select()
                        Call MRComObject(c1)
                        objExcel.CutCopyMode = False

                        'ページ開始位置をセット
                        Dim FlagPic As Boolean
                        FlagPic = False

                        'ページの開始Rowをセット
                        Dim tmpRow1 As Integer         'ページの開始Rowをセット
                        Dim PicStartCol As Integer 'ページの開始Colをセット
                        ' SetStartRowCol fills tmpRow1 and PicStartCol with the first picture
                        ' cell's row and column. The work positions start there and are reset to
                        ' them after each column and after the page.
                        SetStartRowCol(LayoutStyle, FlagHeader, tmpRow, FlagTitle, tmpRow1, PicStartCol, 0, Top_Renamed, Left_Renamed)
                        '各ページのＲｏｗ位置をセット
                        WorkStartRow = tmpRow1
                        '各ページのＣｏｌ位置をセット
                        WorkStartCol = PicStartCol

                        'タイトルの開始Row,Col
                        'パターン　１、４初期値セット
                        'パターン　２、３初期値セット
                        SetStartTitleRowCol(LayoutStyle, FlagHeader, tmpRow, TitleStartRow, TitleStartCol, 0, Top_Renamed, Left_Renamed)

                        WorkTitleRow = TitleStartRow
                        WorkTitleCol = TitleStartCol

                        'コメントセット
                        commentFontSize = GetCommentFontSize(J)
                        ' When m_FlagStepByStepInput is set, the comment line height is doubled.
                        ' For example, a height of 12 becomes 24 before 罫線描画 uses it.
                        CommentLineHeight = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(J, vbReportOutPut.MM_ExcelSave)
                        If m_FlagStepByStepInput Then
                            CommentLineHeight = CommentLineHeight * 2
                        End If

                        ' PicColTC offsets title columns, and TempTC offsets comment, ruled-line
                        ' and mamezu columns. Layout 1 makes titles use the comment offset as
                        ' well.
                        Call SetColPicColTC(J, J, PicColTC, TempTC)
                        If LayoutStyle = 1 Then
                            PicColTC = TempTC
                        End If
                        ' tmpCommentRow is 1 without a left margin and 2 with one. Only the header
                        ' and footer setters use it.
                        If Left_Renamed = 0 Then
                            tmpCommentRow = 1
                        Else
                            tmpCommentRow = 2
                        End If
                        ' CommentRowFlag starts at row 1 for the header. Inside the block it
                        ' becomes TotalRow for the footer, so TotalRow 40 gives 1 + 40 - 1 = 40.
                        ' When the page has neither RTF nor comments, the block is skipped and the
                        ' footer call gets 1.
                        CommentRowFlag = 1

                        If DoesPageHasRTF(J) Or FlagComment Then
                            'RTFヘッダー出力
                            If FlagHeader Then
                                If RTFHeaderArray(J) <> String.Empty Then
                                    Call ExcelRTFHeaderSetting(CommentRowFlag, tmpCommentRow, J, ws)
                                End If
                            End If

                            'RTFコメント出力
                            CommentRowFlag = CommentRowFlag + TotalRow - 1
                            ' The outer K loop walks picture columns and the inner L loop walks
                            ' pictures down a column. WorkStartRow and WorkTitleRow advance per
                            ' picture and reset after each column, when the columns step right.
                            For K As Integer = 0 To YokoNum - 1
                                For L As Integer = 0 To TateNum - 1
                                    'プログレスバー
                                    With frmProgressBar
                                        Call ProgressBarInc(.ProgressBar1)
                                    End With
                                    ' DoEvents lets the progress form's cancel set m_FlagBreak. On
                                    ' cancel, the partial workbook is saved and the method returns
                                    ' at once.
                                    Application.DoEvents()
                                    If m_FlagBreak Then
                                        Call Beep()
                                        m_FlagPrePrint = False
                                        frmProgressBar.Hide()
                                        Call ExcelFileSave(tmpPath, ws, wss, wb, wbs, objExcel)
                                        Exit Sub
                                    End If
                                    ' CommentRow is the row after the picture block: WorkStartRow
                                    ' + tmpRow for layouts 1 and 2, or WorkStartRow +
                                    ' TotalCommentRow for layouts 3 and 4. For example, start row
                                    ' 5 with tmpRow 10 gives 15 in layout 1. Any other layout
                                    ' value leaves the previous CommentRow.
                                    Select Case LayoutStyle
                                        Case 1, 2
                                            CommentRow = WorkStartRow + tmpRow
                                        Case 3, 4
                                            CommentRow = WorkStartRow + TotalCommentRow
                                    End Select

                                    ' The loop order is the same either way. Only the numbering
                                    ' changes: column-major with FlagTYArray, row-major without
                                    ' it. With Tate 3, Yoko 2 and offset 0, the cell K=1, L=0 is
                                    ' picture 4 column-major but picture 2 row-major.
                                    If FlagTYArray Then
                                        PrintPageNumFlag = K * TateNum + L + 1 + CurrentKosu
                                    Else
                                        PrintPageNumFlag = L * YokoNum + K + 1 + CurrentKosu
                                    End If
                                    'タイトル出力
                                    If FlagTitle Then
                                        ' A title is written when it has text or when the title is
                                        ' a round-number title.
                                        If RTFTitleArray(PrintPageNumFlag) <> String.Empty Or cAlbum1.IsTitleRoundNumber(PrintPageNumFlag) = True Then
                                            Call ExcelRTFTitleSetting(WorkTitleRow, WorkTitleCol + PicColTC, PrintPageNumFlag, ws, wb, s)
                                        End If
                                    End If

                                    If FlagComment Then
                                        'コメント出力
                                        If RTFCommentArray(PrintPageNumFlag) <> String.Empty Then
                                            Call ExcelRTFCommentSetting(WorkStartRow, WorkStartCol + TempTC, PrintPageNumFlag, ws)
                                        End If

                                        'まめ図がありかどうか
                                        MamezuFlag = False
                                        FlagKeisenUnderMamezu = False
                                        ' A mamezu is prepared only when it is shown for the
                                        ' picture's page, has picture data, and the comment area
                                        ' from GetAlbumCommentSize is at least 30 by 30.
                                        If GetMamezuShow(GetPicPageNum(PrintPageNumFlag)) = True And MamezuPicArray(PrintPageNumFlag) <> String.Empty Then
                                            Call GetAlbumCommentSize(J, PageSize, RealRectangle, False)
                                            If PageSize.Width >= 30 And PageSize.Height >= 30 Then
                                                ' This returns MamezuRectF for the line-visibility
                                                ' test. RectF is passed in here and later supplies
                                                ' the position and size used to draw the mamezu.
                                                MamezuRectF = GetIntersectedMamezuSize(WorkStartRow, WorkStartCol + TempTC, _
                                                                                        CommentRow, WorkStartCol + TempTC, _
                                                                                        PrintPageNumFlag, J, s, ws, wb, objExcel, RectF)
                                                MamezuFlag = True
                                                Dim KeisenWidth As Single
                                                Dim MamezuWidth As Single
                                                ' KeisenWidth is the combined width of all columns
                                                ' left of the comment column, which is that column's
                                                ' left edge. For WorkStartCol 3 and TempTC 0, it is
                                                ' the width of columns A and B. It is 0 when the
                                                ' comment column is A.
                                                If WorkStartCol + TempTC = 1 Then
                                                    KeisenWidth = 0
                                                Else
                                                    c1 = rng.Item(1, 1)
                                                    c2 = rng.Item(1, WorkStartCol - 1 + TempTC)
                                                    rng1 = ws.Range(c1, c2)
                                                    KeisenWidth = rng1.Width
                                                    Call MRComObject(c1)
                                                    Call MRComObject(c2)
                                                    Call MRComObject(rng1)
                                                End If
                                                c1 = rng.Item(1, WorkStartCol + TempTC)
                                                MamezuWidth = c1.Width
                                                Call MRComObject(c1)
                                                ' FlagKeisenUnderMamezu is True when the ruled lines
                                                ' under the mamezu would not be visible, and it is
                                                ' passed to 罫線描画 for this picture.
                                                FlagKeisenUnderMamezu = Not IsKeisenUnderMamezuVisibleForExcelSave(PrintPageNumFlag, KeisenWidth, MamezuWidth, MamezuRectF)
                                            End If
                                        End If

                                    End If

                                    '罫線とめいめい図
                                    Call 罫線描画(objExcel, ws, rng, WorkStartCol, WorkStartRow, CommentRow, _
                                                            CommentLineHeight, TempTC, _
                                                            PrintPageNumFlag, FlagComment, FlagShowKeisen, FlagKeisenUnderMamezu, MamezuRectF, s)

                                    '豆図を描画する
                                    If FlagComment Then
                                        ' The module-level scale factors must be set before
                                        ' Excelオブジェクト描画 draws the mamezu (kind 1). For example, a
                                        ' RectF width of 100, factor 0.75 and measured width 150
                                        ' give a scale of 0.5.
                                        If GetMamezuShow(GetPicPageNum(PrintPageNumFlag)) = True And MamezuPicArray(PrintPageNumFlag) <> String.Empty Then
                                            If MamezuFlag Then
                                                Call cPrintAttr.GetMamezuMeasureSize(J, PageSize.Width, PageSize.Height, MeasureRectF)
                                                MamezuAdjustScaleX = RectF.sWidth * ExcelRowFactor / MeasureRectF.sWidth
                                                MamezuAdjustScaleY = RectF.sheight * ExcelRowFactor / MeasureRectF.sheight
                                                Call Excelオブジェクト描画(1, PrintPageNumFlag, RectF.sLeft, RectF.sTop_Renamed, RectF.sWidth, RectF.sheight, s, wb)

                                            End If
                                        End If
                                    End If
                                    ' The next picture's row skips the picture rows plus spacing.
                                    ' In layouts 1 and 2 that is tmpRow + 4 with a title or + 2
                                    ' without. Layouts 3 and 4 also add TotalCommentRow and use +
                                    ' 6 or + 4. For example, tmpRow 10 with a title moves row 3 to
                                    ' 17.
                                    Select Case LayoutStyle
                                        Case 1, 2
                                            'タイトルがある場合
                                            If FlagTitle Then
                                                WorkStartRow = WorkStartRow + tmpRow + 4
                                            Else
                                                WorkStartRow = WorkStartRow + tmpRow + 2
                                            End If
                                        Case 3, 4
                                            If FlagTitle Then
                                                WorkStartRow = WorkStartRow + TotalCommentRow + tmpRow + 6
                                            Else
                                                WorkStartRow = WorkStartRow + TotalCommentRow + tmpRow + 4
                                            End If
                                    End Select

                                    ' Title rows advance by tmpRow + 4 in layouts 1 and 2. In
                                    ' layouts 3 and 4 they add TotalCommentRow and choose + 6 or +
                                    ' 4 by FlagComment, whereas the picture row above chooses by
                                    ' FlagTitle.
                                    Select Case LayoutStyle
                                        Case 1, 2
                                            WorkTitleRow = WorkTitleRow + tmpRow + 4
                                        Case 3, 4
                                            If FlagComment Then
                                                WorkTitleRow = WorkTitleRow + TotalCommentRow + tmpRow + 6
                                            Else
                                                WorkTitleRow = WorkTitleRow + TotalCommentRow + tmpRow + 4
                                            End If
                                    End Select
                                Next L

                                ' After a column of pictures, both work columns step 4 columns in
                                ' layouts 1 and 2 or 2 columns in layouts 3 and 4. The rows go
                                ' back to the page's first picture and title rows.
                                Select Case LayoutStyle
                                    Case 1, 2
                                        WorkStartCol = WorkStartCol + 4
                                        WorkTitleCol = WorkTitleCol + 4
                                    Case 3, 4
                                        WorkStartCol = WorkStartCol + 2
                                        WorkTitleCol = WorkTitleCol + 2
                                End Select

                                WorkStartRow = tmpRow1
                                WorkTitleRow = TitleStartRow
                            Next K
                        End If

                        ' The footer uses CommentRowFlag as set above, so its row depends on
                        ' whether the comment block ran.
                        If FlagFooter Then
                            'RTFフッター出力
                            If RTFFooterArray(J) <> String.Empty Then
                                Call ExcelRTFFooterSetting(CommentRowFlag, tmpCommentRow, J, ws)
                            End If
                        End If

                        ' The picture offset moves past this page's Tate × Yoko cells, so the next
                        ' page's numbering continues. The work positions return to the page start.
                        CurrentKosu = CurrentKosu + TateNum * YokoNum
                        WorkStartCol = PicStartCol
                        WorkStartRow = tmpRow1
                        WorkTitleCol = TitleStartCol
                        WorkTitleRow = TitleStartRow

                        c1 = ws.Range("A1")
                        c1.Select()
                        Call MRComObject(c1)
                        Call MRComObject(rng)
                        Call MRComObject(ws)
                    Next J
                End If
                ' WkNum advances by the tab's page count even when the tab was skipped, which
                ' keeps the next tab's sheet indexes right.
                WkNum = WkNum + (endNum - startNum + 1) '写真シート名加算
            Next M

            ' Third pass: WkNum is reset once more to the cover offset, matching the two earlier
            ' passes.
            If Not CoverGroup Then
                WkNum = 0
            Else     '表紙がある場合
                WkNum = 1
            End If

            Call SetExcelSaveText(EnumExcelSaveStageKind.MM_MainPicAutoShape)
            ' With objects to draw, ProgressBar1 counts them over all tabs. With none, the labels
            ' are cleared and the bar is parked at 0 of 100.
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
                    Application.DoEvents()
                End With
            End If
            ' CurrentPicPageNum counts drawn objects over every tab and feeds the second progress
            ' bar.
            Dim CurrentPicPageNum As Integer = 0
            'オブジェクトがある場合、オブジェクト描画
            Ls_pixel = 3   'row.height 10->3
            For M As Integer = 0 To m_AlbumTabNum - 1
                If Not m_GroupTabOutPut(M) Then '集合シートに出力する印刷タブのチェック
                    Continue For
                End If
                Call AlbumMultiShowSetData(M)
                If FlagAlbumGroupOutPut Then
                    WkNum = WkNum + 1
                End If
                '出力範囲セット
                If FlagMultiGroup Then
                    startNum = 1
                    endNum = GetGroupPageNum(M, vbReportOutPut.MM_ExcelSave)
                End If

                ' With no objects at all, every tab is skipped here, though WkNum still advances
                ' after the tab.
                If TotalObjectDrawPicNum = 0 Then
                Else
                    'オブジェクト描画開始
                    Call SetExcelSaveText(EnumExcelSaveStageKind.MM_MainPicAutoShape)
                    frmProgressBar.lblUnit.Text = "枚数" & ShowGroupNum(M, ValidGroupNum)
                    frmProgressBar.lblUnit.Refresh()
                    Application.DoEvents()
                    ' The picture offset is computed as in the second pass, so PrintPageNumFlag
                    ' numbers the same pictures.
                    Dim CurrentKosu As Integer = GetTotalKosu(startNum - 1) '最初の画像位置（startNum - 1)番目の画像位置を取得
                    For J As Integer = startNum To endNum
                        '横数、縦数
                        '１、ヘッダー／フッターありなし
                        '２、コメントありか
                        '３、タイトル、Ｒｏｗ数
                        Dim TateNum As Integer
                        Dim YokoNum As Integer
                        Dim tmpRow As Integer
                        Dim TotalCommentRow As Integer
                        Dim FlagHeader As Boolean
                        Dim FlagTitle As Boolean
                        Dim FlagComment As Boolean
                        Dim FlagFooter As Boolean
                        Dim LayoutStyle As Integer
                        Dim Top_Renamed As Single
                        Dim Left_Renamed As Single

                        TateNum = GetTateNum(J)                  '縦のページ数
                        YokoNum = GetYokoNum(J)                  '横のページ数
                        FlagHeader = GetFlagHeader(J)            '１が（ヘッダーあり）
                        FlagTitle = GetFlagTitle(J)              '１が（タイトルあり）
                        FlagComment = GetFlagComment(J)          '１が（コメントあり）
                        FlagFooter = GetFlagFooter(J)            '１が（フッターあり）
                        tmpRow = emtmpRows(M)(J)                 '写真Row数(empicRow)
                        LayoutStyle = tmPageInfo(J).tmLayoutStyle + 1   '写真のレイアウトの種類
                        Top_Renamed = emsTop1(M)(J)
                        Left_Renamed = emsLeft1(M)(J)
                        'タテカンマ Row数（値取得）
                        TotalCommentRow = emtmpCommentRows(M)(J)

                        'カラム位置をセット
                        Dim PicStartCol As Integer
                        Dim PicStartRow As Integer
                        Dim PicRowCount As Integer
                        Dim PicColWidth As Integer
                        Dim WorkStartRow As Integer
                        Dim WorkStartCol As Integer
                        Dim PicColTC As Integer
                        Dim TempTC As Integer
                        Dim PrintPageNumFlag As Integer
                        Dim Height As Single
                        Dim Width As Single
                        Dim PicLeft As Single
                        Dim PicTop As Single

                        '１：少写真
                        '２：写真（少）
                        '   フリーレイアウト
                        '３：写真（行き先）
                        '４：家族写真
                        '   スレッドレイアウト
                        '  Row設定（写真とタイトル）
                        'ワークシート名セット
                        'PrintAreaセット（各ページ毎に印刷範囲をセット）
                        'ページの開始Rowをセット
                        If ws IsNot Nothing Then
                            Call MRComObject(ws)
                        End If
                        ws = wss.Item(J - startNum + 1 + WkNum)
                        rng = ws.Cells
                        ws.Activate()
                        c1 = ws.Range("A1")
                        c1.Select()
                        Call MRComObject(c1)

                        ' The first picture cell is set here by layout rather than through
                        ' SetStartRowCol. With a header, it is row 3, or row 5 for layouts 2 and 3
                        ' with a title. Without a header, it is row 1 or 2 by top margin, plus 2
                        ' in layouts 2 and 3 with a title. The column is 1 or 2 by left margin.
                        Select Case LayoutStyle
                            Case 1  '少写真
                                If FlagHeader Then
                                    PicStartRow = 3
                                Else
                                    If Top_Renamed = 0 Then
                                        PicStartRow = 1
                                    Else
                                        PicStartRow = 2
                                    End If
                                End If
                                '開始Rowをセット
                                If Left_Renamed = 0 Then
                                    PicStartCol = 1
                                Else
                                    PicStartCol = 2
                                End If
                            Case 2, 3  'フリーレイアウト，スレッドレイアウト
                                If FlagHeader Then
                                    If FlagTitle Then
                                        PicStartRow = 5
                                    Else
                                        PicStartRow = 3
                                    End If

                                Else
                                    If Top_Renamed = 0 Then
                                        If FlagTitle Then
                                            PicStartRow = 3
                                        Else
                                            PicStartRow = 1
                                        End If
                                    Else
                                        If FlagTitle Then
                                            PicStartRow = 4
                                        Else
                                            PicStartRow = 2
                                        End If

                                    End If
                                End If

                                If Left_Renamed = 0 Then
                                    PicStartCol = 1
                                Else
                                    PicStartCol = 2
                                End If
                            Case 4  '家族写真
                                If FlagHeader Then
                                    PicStartRow = 3
                                Else
                                    If Top_Renamed = 0 Then
                                        PicStartRow = 1
                                    Else
                                        PicStartRow = 2
                                    End If
                                End If
                                If Left_Renamed = 0 Then
                                    PicStartCol = 1
                                Else
                                    PicStartCol = 2
                                End If
                        End Select

                        'オブジェクト開始Rowをセット
                        PicColWidth = 1

                        '枚数Rowをセットする
                        Select Case LayoutStyle
                            '１：少写真（タイトルがなし）
                            '   少写真（タイトルがあり）
                            '２：写真（少）
                            '   フリーレイアウト
                            '３：写真（行き先）
                            '   スレッドレイアウト 
                            '４：家族写真
                            Case 1
                                If FlagTitle Then
                                    PicRowCount = tmpRow + 3
                                Else
                                    PicRowCount = tmpRow + 1
                                End If
                            Case 2, 3, 4
                                PicRowCount = tmpRow + 1
                        End Select

                        'オブジェクト開始Row位置をセット
                        WorkStartRow = PicStartRow
                        'オブジェクト開始Col
                        WorkStartCol = PicStartCol

                        'オブジェクト描画
                        Call SetColPicColTC(J, J, PicColTC, TempTC)
                        ' Unlike the second pass, the loop order follows the numbering. With
                        ' FlagTYArray, the outer loop walks columns and pictures run down each
                        ' column. Otherwise the outer loop walks rows and pictures run across, so
                        ' PrintPageNumFlag rises by 1 each step.
                        If FlagTYArray Then
                            For K As Integer = 0 To YokoNum - 1
                                For L As Integer = 0 To TateNum - 1
                                    PrintPageNumFlag = K * TateNum + L + 1 + CurrentKosu

                                    ' Progress moves only for cells that actually have an object.
                                    ' The cancel check still runs for every cell.
                                    If IsObjectExists(0, PrintPageNumFlag) Then
                                        With frmProgressBar
                                            Call ProgressBarInc(.ProgressBar1)    '１はめいめい図、２は中図、３は大図
                                            .Label1.Text = .ProgressBar1.Value & "/" & TotalObjectDrawPicNum
                                            .Label1.Refresh()
                                            CurrentPicPageNum = CurrentPicPageNum + 1
                                            Call SetProgressBar2PicObjectValue(CurrentPicPageNum, TotalObjectDrawPicNum)
                                        End With
                                    End If
                                    Application.DoEvents()
                                    If m_FlagBreak Then
                                        Call Beep()
                                        m_FlagPrePrint = False
                                        frmProgressBar.Hide()
                                        Call ExcelFileSave(tmpPath, ws, wss, wb, wbs, objExcel)
                                        Exit Sub
                                    End If

                                    ' PicLeft is the width of columns A through the one before
                                    ' WorkStartCol + PicColTC, and it is 0 when the picture starts
                                    ' in column A. PicTop comes from GetTotalRowHeight unless the
                                    ' picture starts at row 1.
                                    With ws
                                        '開始位置Col位置
                                        If WorkStartCol + PicColTC = 1 Then
                                            PicLeft = 0
                                        Else
                                            c1 = rng.Item(1, 1)
                                            c2 = rng.Item(1, WorkStartCol - 1 + PicColTC)
                                            rng1 = .Range(c1, c2)
                                            PicLeft = rng1.Width
                                            Call MRComObject(c1)
                                            Call MRComObject(c2)
                                            Call MRComObject(rng1)
                                        End If
                                        '写真の開始位置
                                        If WorkStartRow = 1 Then
                                            PicTop = 0
                                        Else
                                            PicTop = GetTotalRowHeight(WorkStartRow, ws)
                                        End If
                                        '幅を取得セット
                                        c1 = rng.Item(1, PicStartCol + PicColTC + PicColWidth - 1)
                                        Width = c1.Width
                                        Call MRComObject(c1)
                                        '写真の高さをゲットする
                                        c1 = rng.Item(PicStartRow, 1)
                                        c2 = rng.Item(PicStartRow + PicRowCount - 1, 1)
                                        rng1 = .Range(c1, c2)
                                        Height = rng1.Height
                                        Call MRComObject(c1)
                                        Call MRComObject(c2)
                                        Call MRComObject(rng1)
                                    End With
                                    '写真の高さ取得

                                    Excelオブジェクト描画(0, PrintPageNumFlag, PicLeft, PicTop, Width, Height, s, wb)

                                    'オブジェクト開始Row位置をセット
                                    Select Case LayoutStyle
                                        Case 1, 2
                                            If FlagTitle Then
                                                WorkStartRow = WorkStartRow + tmpRow + 4
                                            Else
                                                WorkStartRow = WorkStartRow + tmpRow + 2
                                            End If
                                        Case 3, 4
                                            If FlagTitle Then
                                                If FlagComment Then
                                                    WorkStartRow = WorkStartRow + TotalCommentRow + tmpRow + 6
                                                Else
                                                    WorkStartRow = WorkStartRow + tmpRow + 4
                                                End If
                                            Else
                                                If FlagComment Then
                                                    WorkStartRow = WorkStartRow + tmpRow + TotalCommentRow + 4
                                                Else
                                                    WorkStartRow = WorkStartRow + tmpRow + 2
                                                End If
                                            End If

                                    End Select
                                Next
                                '--------------
                                Select Case LayoutStyle
                                    Case 1, 2
                                        WorkStartCol = WorkStartCol + 4
                                    Case 3, 4
                                        WorkStartCol = WorkStartCol + 2
                                End Select
                                WorkStartRow = PicStartRow
                            Next
                            WorkStartCol = PicStartCol
                            WorkStartRow = PicStartRow
                        Else
                            ' Row-major branch: the inner loop steps columns, and after each row
                            ' the column resets and the row advances with the same spacing rules
                            ' as the column-major branch.
                            For K As Integer = 0 To TateNum - 1
                                For L As Integer = 0 To YokoNum - 1
                                    PrintPageNumFlag = K * YokoNum + L + 1 + CurrentKosu
                                    If IsObjectExists(0, PrintPageNumFlag) Then
                                        With frmProgressBar
                                            Call ProgressBarInc(.ProgressBar1)    '１はめいめい図、２は中図、３は大図
                                            .Label1.Text = .ProgressBar1.Value & "/" & TotalObjectDrawPicNum
                                            .Label1.Refresh()
                                            CurrentPicPageNum = CurrentPicPageNum + 1
                                            Call SetProgressBar2PicObjectValue(CurrentPicPageNum, TotalObjectDrawPicNum)
                                        End With
                                    End If
                                    Application.DoEvents()
                                    If m_FlagBreak Then
                                        Call Beep()
                                        m_FlagPrePrint = False
                                        frmProgressBar.Hide()
                                        Call ExcelFileSave(tmpPath, ws, wss, wb, wbs, objExcel)
                                        Exit Sub
                                    End If

                                    With ws
                                        '開始位置Col位置
                                        If WorkStartCol + PicColTC = 1 Then
                                            PicLeft = 0
                                        Else
                                            c1 = rng.Item(1, 1)
                                            c2 = rng.Item(1, WorkStartCol - 1 + PicColTC)
                                            rng1 = .Range(c1, c2)
                                            PicLeft = rng1.Width
                                            Call MRComObject(c1)
                                            Call MRComObject(c2)
                                            Call MRComObject(rng1)
                                        End If
                                        '写真の開始位置
                                        If WorkStartRow = 1 Then
                                            PicTop = 0
                                        Else
                                            PicTop = GetTotalRowHeight(WorkStartRow, ws)
                                        End If
                                        '幅を取得セット
                                        c1 = rng.Item(1, PicStartCol + PicColTC + PicColWidth - 1)
                                        Width = c1.Width
                                        Call MRComObject(c1)
                                        '写真の高さをゲットする
                                        c1 = rng.Item(PicStartRow, 1)
                                        c2 = rng.Item(PicStartRow + PicRowCount - 1, 1)
                                        rng1 = .Range(c1, c2)
                                        Height = rng1.Height
                                        Call MRComObject(c1)
                                        Call MRComObject(c2)
                                        Call MRComObject(rng1)
                                    End With
                                    '写真の高さ取得

                                    Excelオブジェクト描画(0, PrintPageNumFlag, PicLeft, PicTop, Width, Height, s, wb)

                                    'オブジェクト開始Col位置をセット
                                    Select Case LayoutStyle
                                        Case 1, 2
                                            WorkStartCol = WorkStartCol + 4
                                        Case 3, 4
                                            WorkStartCol = WorkStartCol + 2
                                    End Select
                                Next

                                WorkStartCol = PicStartCol
                                '--------------
                                Select Case LayoutStyle
                                    Case 1, 2
                                        If FlagTitle Then
                                            WorkStartRow = WorkStartRow + tmpRow + 4
                                        Else
                                            WorkStartRow = WorkStartRow + tmpRow + 2
                                        End If
                                    Case 3, 4
                                        If FlagTitle Then
                                            If FlagComment Then
                                                WorkStartRow = WorkStartRow + TotalCommentRow + tmpRow + 6
                                            Else
                                                WorkStartRow = WorkStartRow + tmpRow + 4
                                            End If
                                        Else
                                            If FlagComment Then
                                                WorkStartRow = WorkStartRow + tmpRow + TotalCommentRow + 4
                                            Else
                                                WorkStartRow = WorkStartRow + tmpRow + 2
                                            End If
                                        End If
                                End Select
                            Next
                        End If
                        ' The picture offset moves past the whole page grid, whether or not any
                        ' object was drawn.
                        CurrentKosu = CurrentKosu + TateNum * YokoNum
                        c1 = ws.Range("A1")
                        c1.Select()
                        Call MRComObject(c1)
                        Call MRComObject(ws)
                        Call MRComObject(rng)
                    Next J
                End If
                WkNum = WkNum + (endNum - startNum + 1)
            Next M
            ' The tab that was current before saving is restored once all passes are done.
            Call AlbumMultiShowSetData(m_AlbumTabIndex)
            objExcel.ScreenUpdating = True
            ' The last page sheet is released before ws is reused to walk every sheet.
            Call MRComObject(ws)
            ' Every sheet is activated with A1 selected, and then sheet 1 is activated again, so
            ' the saved workbook opens on the first sheet at A1.
            For I As Integer = 1 To wss.Count
                ws = wss.Item(I)
                ws.Activate()
                c1 = ws.Range("A1")
                c1.Select()
                Call MRComObject(c1)
                Call MRComObject(ws)
            Next
            ws = wss.Item(1)
            ws.Activate()
            c1 = ws.Range("A1")
            c1.Select()
            Call MRComObject(c1)
            Call MRComObject(ws)
            ' The mamezu object list is released on both the success path and the Catch path.
            Call ReleaseMamezuObjectArrayList()
            FlagExcelSave = False
            Call ExcelFileSave(tmpPath, ws, wss, wb, wbs, objExcel)
        Catch ex As Exception
            ' Cleanup runs only while the save is in progress: the progress form is closed, the
            ' workbook is closed without saving, and Excel is quit and released.
            If FlagExcelSave Then
                Call ReleaseMamezuObjectArrayList()
                frmProgressBar.Close()
                Call MRComObject(c1)
                Call MRComObject(c2)
                Call MRComObject(rng)
                Call MRComObject(ws)
                Call MRComObject(wss)
                wb.Close(SaveChanges:=False)
                Call MRComObject(wb)
                Call MRComObject(wbs)
                objExcel.Quit()
                Call MRComObject(objExcel)
            End If
            ' The tab that was current before saving is restored whether or not the cleanup ran,
            ' and the failure is reported with the exception text.
            Call AlbumMultiShowSetData(m_AlbumTabIndex)
            MessageBox.Show("Excel保存に失敗しました。" & vbCrLf & ex.Message, "Excel出力", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
#End Region

End Module
