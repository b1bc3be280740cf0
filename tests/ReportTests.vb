Imports IxvoRia
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

' 表紙のページ（cPrintAttr の表紙描画）を VB-Report の代役で作って Out.File で書き出す：セルの文字・結合・罫線と絵が
' 本物の .xlsx / .xls に入ること。飾り枠は印刷とプレビューだけに描かれ、Excel 保存にはセルの文字だけが入る。
Public Class ReportTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own folder under the temp path from a new GUID, and Dispose removes it,
    ''' so the pictures written here never mix between tests.
    ''' </summary>
    Private ReadOnly dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ReportTests" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' cPublicVar and cPrinterSetting are shared, so every test starts by resetting the cover
    ''' settings it relies on. Without this, a value set by one test, such as the second item row
    ''' turned on in the .xls test, would carry into the next.
    ''' </summary>
    Public Sub New()
        Dim sep As String = IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(IO.Path.Combine(dir, "frame"))
        IO.Directory.CreateDirectory(IO.Path.Combine(dir, "logo"))
        SavePicture(IO.Path.Combine(dir, "frame", "枠.png"), 30, 40)    ' 縦長なので縦置きの表紙では回さない
        SavePicture(IO.Path.Combine(dir, "logo", "ロゴ.png"), 40, 20)
        ' The preview form is made only once; it holds the XlsxReport1 and XlsReport1 objects that
        ' both writers below draw into.
        If cPrinterSetting.PrintPreviewForm Is Nothing Then cPrinterSetting.PrintPreviewForm = New frmPreview
        mFontName.SetFontNameArray()
        cPrintAttr.SetExcelColPointAndRowFactorAndColfactor()
        cPublicVar.m_FlagPaperSize = cPublicVar.PaperSize.PaperA4
        cPublicVar.FlagCoverPrintOrientation = 0
        cPrinterSetting.m_FlagPageRoll = False
        ' Slots 0 to 9 are reset, so every item row starts hidden with candidate 0 and the same
        ' margins.
        For i As Integer = 0 To 9
            cPublicVar.Lmargin(i) = 15 : cPublicVar.Rmargin(i) = 15 : cPublicVar.Umargin(i) = 20 : cPublicVar.Dmargin(i) = 20
            cPublicVar.FlagCoverShowCheck(i) = False : cPublicVar.CoverItemIndex(i) = 0
        Next
        cPublicVar.CoverTitleCandidates = {"写真帳"}
        cPublicVar.CoverTitleIndex = 0
        ' CoverItemIndex(0) = 2 picks "工事名" from these candidates for the first item row, which
        ' the tests then expect as the label in B4, with the content "市道1号線" in D4.
        cPublicVar.CoverItemCandidates = {"", "ロゴ", "工事名"}
        cPublicVar.FlagCoverShowCheck(0) = True
        cPublicVar.CoverItemIndex(0) = 2
        cPublicVar.CoverContents(0) = "市道1号線"
        cPublicVar.CoverOuterLineIndex = 0
        ' The parent folder, the frame or logo folder and the file name together give the paths
        ' created above, for example dir/frame/枠.png.
        cPublicVar.m_AlbumDataParentFolderPath = dir & sep
        cPublicVar.DecorativeFrameFolder = "frame" & sep
        cPublicVar.m_DecorativeFrameFileName = "枠.png"
        cPublicVar.CoverLogoFolder = "logo" & sep
        cPublicVar.m_CoverLogoWidth = 5
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' Writes a solid green PNG of w by h pixels, so the cover has a real image file to place.
    ''' </summary>
    Private Shared Sub SavePicture(path As String, w As Integer, h As Integer)
        Using bmp As New Bitmap(w, h), g = Graphics.FromImage(bmp)
            g.Clear(Color.Green)
            bmp.Save(path, Imaging.ImageFormat.Png)
        End Using
    End Sub

    ''' <summary>
    ''' The calls run in this order: create the book, begin the page, draw the cover, name the sheet
    ''' "表紙" (the tests look it up by that name), end the page, write the file. ErrorNo is checked
    ''' right after writing, so a report error fails here before NPOI tries to read the file.
    ''' </summary>
    Private Function WriteCover(cp As cPrinterSetting.vbReportOutPut) As String
        Dim path As String = IO.Path.Combine(dir, "表紙.xlsx")
        With cPrinterSetting.PrintPreviewForm.XlsxReport1
            .Start.Create(XlsxReport.XLSX_VERSION.XLSX_VERSION_2007)
            .Page.Begin("sheet1", "1")
            cPrintAttr.PrintCoverDraw(cp)
            .Page.Name = "表紙"
            .Page.End()
            .Out.File(path)
            Assert.Equal(0, .ErrorNo)
        End With
        Return path
    End Function

    <Fact>
    Public Sub CoverSavedToExcelHasTheTextInCellsAndNoFrame()
        ' A decorative frame is asked for, yet the Excel save is expected to hold no picture, only
        ' cell text and the merge.
        cPublicVar.m_CoverFrameKind = cPublicVar.EnumFrameKind.MM_DecorativeFrame
        Using wb As IWorkbook = WorkbookFactory.Create(WriteCover(cPrinterSetting.vbReportOutPut.MM_ExcelSave))
            Dim ws As ISheet = wb.GetSheet("表紙")
            ' NPOI rows and cells count from zero, so GetRow(1).GetCell(1) is B2, the top-left of
            ' the B2:D2 title merge.
            Assert.Equal("写真帳", ws.GetRow(1).GetCell(1).StringCellValue)
            Assert.Contains(ws.MergedRegions, Function(r) r.FormatAsString() = "B2:D2")
            Assert.Equal("工事名", ws.GetRow(3).GetCell(1).StringCellValue)
            Assert.Equal("市道1号線", ws.GetRow(3).GetCell(3).StringCellValue)
            Assert.Empty(wb.GetAllPictures())
        End Using
    End Sub

    <Fact>
    Public Sub CoverForPrintDrawsTheFrameAndTheTitleOnTheCanvas()
        cPublicVar.m_CoverFrameKind = cPublicVar.EnumFrameKind.MM_DecorativeFrame
        ' For print, the test expects the one picture in the book to be the frame, the title to be
        ' a shape's text on the drawing, and B2 to stay blank.
        Using wb As IWorkbook = WorkbookFactory.Create(WriteCover(cPrinterSetting.vbReportOutPut.MM_Print))
            Dim ws As XSSFSheet = DirectCast(wb.GetSheet("表紙"), XSSFSheet)
            Assert.Single(wb.GetAllPictures())
            Assert.Equal(CellType.Blank, ws.GetRow(1).GetCell(1).CellType)
            Assert.Contains(ws.GetDrawingPatriarch().GetShapes().OfType(Of XSSFSimpleShape)(), Function(s) s.Text = "写真帳")
        End Using
    End Sub

    <Fact>
    Public Sub Excel97CoverWritesCellsFrameAndLogoToXls()
        ' A ruled-line frame puts borders on cells, so the single picture expected in the .xls is
        ' the logo. That logo comes from item row 1, where candidate 1 is "ロゴ".
        cPublicVar.m_CoverFrameKind = cPublicVar.EnumFrameKind.MM_RuledLine
        cPublicVar.CoverOuterLineBoldIndex = 0
        cPublicVar.FlagCoverShowCheck(1) = True
        cPublicVar.CoverItemIndex(1) = 1
        Dim path As String = IO.Path.Combine(dir, "表紙.xls")
        With cPrinterSetting.PrintPreviewForm.XlsReport1
            .Start.Create(Report.ENUM_VERSION.VERSION_2000)
            .Page.Begin("sheet1", "1")
            cPrintAttr.PrintCoverDrawExcel97()
            .Page.End()
            .Out.File(path)
            Assert.Equal(0, .ErrorNo)
        End With
        Using wb As IWorkbook = WorkbookFactory.Create(path)
            Assert.IsType(Of NPOI.HSSF.UserModel.HSSFWorkbook)(wb)
            Dim ws As ISheet = wb.GetSheetAt(0)
            Assert.Equal("写真帳", ws.GetRow(1).GetCell(1).StringCellValue)
            Assert.Equal("市道1号線", ws.GetRow(3).GetCell(3).StringCellValue)
            ' A top border on A1 shows the outer ruled line reaches the sheet's top-left cell.
            Assert.NotEqual(BorderStyle.None, ws.GetRow(0).GetCell(0).CellStyle.BorderTop)
            Assert.Single(wb.GetAllPictures())
        End Using
    End Sub

End Class
