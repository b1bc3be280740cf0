Imports IxvoRia
Imports Microsoft.Win32
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

' Saving the album as Excel through the toolbar button: frmExcelSave → the save dialog → the
' page layout written by VB-Report (stand-in) → pictures and ruled lines added through the Excel
' stand-in → "Excelへ保存しました". App Paths\excel.exe decides the engine (GetExcelVersion).
Public Class ExcelJobTests

    Private Const AppPaths As String = "Software\Microsoft\Windows\CurrentVersion\App Paths\excel.exe"
    Private okShown As Boolean

    ' Saves the open album under path with the Excel stand-in registered (2007 engine) or not
    ' (Excel 97 engine). The watchdog presses OK in frmExcelSave (without opening the file
    ' afterwards, 付箋を保存する as saveTag) and types path into the save dialog. Returns the workbook written.
    Private Function SaveAsExcel(ByVal excel2007 As Boolean, ByVal path As String, Optional ByVal saveTag As Boolean = False, Optional ByVal folded As Boolean = False, Optional ByVal cover As Boolean = False) As IWorkbook
        Registry.CurrentUser.DeleteSubKeyTree(AppPaths, False)
        If excel2007 Then
            Using k = Registry.CurrentUser.CreateSubKey(AppPaths)
                k.SetValue(String.Empty, GetType(Microsoft.Office.Interop.Excel.Application).Assembly.Location)
            End Using
        End If
        Answer = Function(d)
                     Dim options = TryCast(d, frmExcelSave)
                     If options IsNot Nothing Then
                         okShown = options.ClientRectangle.Contains(options.btnOK.Bounds)
                         options.chkExcelOpen.Checked = False
                         options.CheckSaveTag.Checked = saveTag
                         options.chkSaveStyleChange.Checked = folded   ' 袋とじ形式 is the style list's first entry
                         If folded Then options.ComboSaveStyle.SelectedIndex = 0
                         options.chkSaveCover.Checked = cover   ' 表紙・グループタイトルも保存する
                         options.btnOK.PerformClick()
                         Return True
                     End If
                     Return FillFileDialog(Of SaveFileDialog)(d, path)
                 End Function
        Try
            Main.Excel保存ToolStripButton1.PerformClick()
        Finally
            Answer = Nothing
            Registry.CurrentUser.DeleteSubKeyTree(AppPaths, False)
        End Try
        Return WorkbookFactory.Create(New IO.MemoryStream(IO.File.ReadAllBytes(path)))
    End Function

    ' The test album's page: both titles and comments in cells, both pictures, and the comment boxes'
    ' ruled lines (11 each) as line shapes.
    Private Shared Sub AssertAlbumPage(ByVal book As IWorkbook)
        Dim sheet = book.GetSheetAt(0)
        Assert.Equal("テスト", sheet.SheetName)
        Dim texts = sheet.Cast(Of IRow)().SelectMany(Function(r) r.Cells).Select(Function(c) c.ToString().Trim()).Where(Function(t) t <> "")
        Assert.Equal({"タイトル1", "コメント1", "タイトル2", "コメント2"}, texts)
        Assert.Equal(2, book.GetAllPictures().Count)
        Dim lines As Integer
        If TypeOf sheet.DrawingPatriarch Is XSSFDrawing Then
            lines = CType(sheet.DrawingPatriarch, XSSFDrawing).GetShapes().OfType(Of XSSFConnector)().Count()
        Else
            lines = CType(sheet.DrawingPatriarch, HSSFPatriarch).Children.OfType(Of HSSFSimpleShape)().Count(
                Function(s) s.ShapeType = HSSFSimpleShape.OBJECT_TYPE_LINE AndAlso s.LineStyle <> LineStyle.None)
        End If
        Assert.Equal(22, lines)
    End Sub

    <Fact>
    Public Sub ExcelSaveButton_WritesTheAlbumToAnXlsx()
        Dim alm = MakeTestAlbum()
        OpenAlbum(alm)
        Dialogs.Clear()

        Dim book = SaveAsExcel(True, IO.Path.Combine(IO.Path.GetDirectoryName(alm), "保存.xlsx"))

        Assert.True(okShown)    ' frmExcelSave is tall enough for its OK button
        Assert.Contains("Excelへ保存しました", Assert.Single(Dialogs))
        Assert.IsType(Of XSSFWorkbook)(book)
        AssertAlbumPage(book)
    End Sub

    ' Without Excel 2007 the Excel 97 engine writes the .xls; with it, a .xls name chosen in the
    ' dialog switches to the Excel 97 engine. Either way the file is a real Excel 97 workbook.
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub AnXlsFile_IsAnExcel97Workbook(ByVal excel2007 As Boolean)
        Dim alm = MakeTestAlbum()
        OpenAlbum(alm)
        Dialogs.Clear()

        Dim book = SaveAsExcel(excel2007, IO.Path.Combine(IO.Path.GetDirectoryName(alm), "保存.xls"))

        Assert.Contains("Excelへ保存しました", Assert.Single(Dialogs))
        Assert.IsType(Of HSSFWorkbook)(book)
        AssertAlbumPage(book)
    End Sub

    ' Two pages with a tag on picture 1, saved into one sheet (the default): page 2, below the first
    ' row break, has every merged cell of page 1 (the photo and comment cells the pictures fill),
    ' and the tag picture is saved only when 付箋を保存する is ticked.
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub PagesStackedOnOneSheetKeepTheMergesOfTheFirst_AndTheTagIsSavedOnlyWhenTicked(ByVal saveTag As Boolean)
        Dim alm = ViewJobTests.MakeBigAlbum(2, Tagged:=True)
        OpenAlbum(alm)
        Dialogs.Clear()

        Dim book = SaveAsExcel(True, IO.Path.Combine(IO.Path.GetDirectoryName(alm), "保存.xlsx"), saveTag)

        Assert.Contains("Excelへ保存しました", Assert.Single(Dialogs))
        Dim sheet = book.GetSheetAt(0)
        Dim rows = sheet.RowBreaks.Min() + 1
        Dim merges = Enumerable.Range(0, sheet.NumMergedRegions).Select(Function(i) sheet.GetMergedRegion(i))
        Dim page = Function(p As Integer) merges.Where(Function(m) m.FirstRow \ rows = p).Select(
            Function(m) (m.FirstRow - p * rows, m.LastRow - p * rows, m.FirstColumn, m.LastColumn)).OrderBy(Function(m) m).ToList()
        Assert.NotEmpty(page(0))
        Assert.Equal(page(0), page(1))
        Assert.Equal(If(saveTag, 5, 4), book.GetAllPictures().Count)
    End Sub

    ' Layout 2 (a comment column beside each picture) with the pictures numbered down the columns,
    ' saved in the folded (袋とじ) style: each comment is written right of its picture, in its frame.
    <Fact>
    Public Sub FoldedSaveOfLayout2_WritesEachCommentRightOfItsPicture()
        Dim alm = MakeTestAlbum()
        EditAlbumFile(IO.Path.Combine(IO.Path.GetDirectoryName(alm), "01テスト.alb"),
                      Sub(lines)
                          lines(Array.IndexOf(lines, "画面設定") + 1) = "True"      ' FlagTYArray: down the columns first
                          Dim info = Array.IndexOf(lines, "レイアウト情報設定")
                          lines(info + 1) = "1" : lines(info + 4) = "1"              ' both pages: layout style 2
                      End Sub)
        OpenAlbum(alm)
        Dialogs.Clear()

        Dim book = SaveAsExcel(True, IO.Path.Combine(IO.Path.GetDirectoryName(alm), "保存.xlsx"), folded:=True)

        Assert.Contains("Excelへ保存しました", Assert.Single(Dialogs))
        Dim sheet = book.GetSheetAt(0)
        Dim pictureCol = CType(sheet.DrawingPatriarch, XSSFDrawing).GetShapes().OfType(Of XSSFPicture)().Max(Function(p) p.ClientAnchor.Col2)
        Dim commentCols = sheet.Cast(Of IRow)().SelectMany(Function(r) r.Cells).Where(Function(cl) cl.ToString().StartsWith("コメント")).Select(Function(cl) cl.ColumnIndex).ToList()
        Assert.Equal(2, commentCols.Count)
        Assert.All(commentCols, Sub(col) Assert.True(col > pictureCol))
    End Sub

    ' The folded .xls save with the cover and group title pages: the group title, bold in the group
    ' title format (its default), is written in a bold font, as the .xlsx engine writes it.
    <Fact>
    Public Sub FoldedXlsGroupTitlePage_WritesTheTitleBold()
        Dim alm = MakeTestAlbum()
        OpenAlbum(alm)
        Dialogs.Clear()

        Dim book = SaveAsExcel(False, IO.Path.Combine(IO.Path.GetDirectoryName(alm), "保存.xls"), folded:=True, cover:=True)

        Assert.Contains("Excelへ保存しました", Assert.Single(Dialogs))
        Dim sheet = book.GetSheet("テスト(鑑)")
        Dim title = sheet.Cast(Of IRow)().SelectMany(Function(r) r.Cells).First(Function(cl) cl.ToString().Trim() = "テスト")
        Assert.True(title.CellStyle.GetFont(book).IsBold)
    End Sub

    ' Titles shown as the picture number in a ring, without text before the number: each ring reaches
    ' the title column (C, where the titles and comments are) instead of sitting at the sheet's left edge.
    <Fact>
    Public Sub RingedPictureNumbersAreDrawnAtTheirTitleCells()
        Dim alm = MakeTestAlbum()
        OpenAlbum(alm)
        Dialogs.Clear()
        Dim style = cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper)
        Dim book As IWorkbook
        Try
            SetRingedNumbers(mPicNum.EnumShowSelect.mm_OnlyPicNum, True)
            book = SaveAsExcel(True, IO.Path.Combine(IO.Path.GetDirectoryName(alm), "保存.xlsx"))
        Finally
            SetRingedNumbers(CType(style.tmTitleShowSelect, mPicNum.EnumShowSelect), style.tmFlagTitleShowRoundNumber)
        End Try

        Assert.Equal("", mPicNum.m_strPicNumFormatLeft)
        Dim rings = CType(book.GetSheetAt(0).DrawingPatriarch, XSSFDrawing).GetShapes().Where(Function(s) s.ShapeName.StartsWith("Oval")).ToList()
        Assert.Equal(2, rings.Count)
        Assert.All(rings, Sub(r) Assert.Equal(2, CType(r.GetAnchor(), XSSFClientAnchor).Col2))
    End Sub

    Private Shared Sub SetRingedNumbers(ByVal shown As mPicNum.EnumShowSelect, ByVal ring As Boolean)
        With cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper)
            .tmTitleShowSelect = shown
            .tmFlagTitleShowRoundNumber = ring
        End With
        mPicNum.m_TitleShowOneSelect = shown
        cPublicVar.m_FlagTitleShowRoundNumber = ring
    End Sub

    ' Two groups of one name saved as one file per group: the file names are made apart (テスト,
    ' テスト(1)), so the second group does not overwrite the first.
    <Fact>
    Public Sub OneFilePerGroup_GroupsOfOneNameGetFilesOfTheirOwn()
        Dim alm = ViewJobTests.MakeBigAlbum(1, Groups:=2)
        Dim dir = IO.Path.GetDirectoryName(alm)
        Dim sjis = Text.Encoding.GetEncoding("shift_jis")
        IO.File.WriteAllText(alm, IO.File.ReadAllText(alm, sjis).Replace("02グループ2", "02テスト"), sjis)
        IO.Directory.Move(IO.Path.Combine(dir, "02グループ2"), IO.Path.Combine(dir, "02テスト"))
        IO.File.Move(IO.Path.Combine(dir, "02テスト", "02グループ2.alb"), IO.Path.Combine(dir, "02テスト", "02テスト.alb"))
        OpenAlbum(alm)
        Dialogs.Clear()
        Dim target = IO.Path.Combine(dir, "out")
        IO.Directory.CreateDirectory(target)

        Registry.CurrentUser.DeleteSubKeyTree(AppPaths, False)
        Using k = Registry.CurrentUser.CreateSubKey(AppPaths)
            k.SetValue(String.Empty, GetType(Microsoft.Office.Interop.Excel.Application).Assembly.Location)
        End Using
        Answer = Function(d)
                     Dim groups = TryCast(d, frmGroupTarget)
                     If groups IsNot Nothing Then
                         groups.btnAllSelect.PerformClick()
                         groups.btnNext.PerformClick()
                         Return True
                     End If
                     Dim options = TryCast(d, frmExcelSave)
                     If options IsNot Nothing Then
                         options.chkExcelOpen.Checked = False
                         options.Option2.Checked = True
                         options.btnOK.PerformClick()
                         Return True
                     End If
                     Dim folder = TryCast(d.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(d), FolderBrowserDialog)
                     If folder Is Nothing Then Return False
                     GetType(FolderBrowserDialog).GetField("selectedPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(folder, target)
                     d.DialogResult = DialogResult.OK
                     Return True
                 End Function
        Try
            Main.Excel保存ToolStripButton1.PerformClick()
        Finally
            Answer = Nothing
            Registry.CurrentUser.DeleteSubKeyTree(AppPaths, False)
        End Try

        Assert.Contains("Excelへ保存しました", Assert.Single(Dialogs))
        Assert.Equal({"テスト(1).xlsx", "テスト.xlsx"}, IO.Directory.GetFiles(target).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
    End Sub

End Class
