Imports IxvoRia

' Print preview, the preview window, printing and aborting from the progress bar,
' with the album open as the program opens it and the program's dialogs answered as a user would
' (Answers, by form name, through ProgramFixture.Answer). The printer stand-in keeps each job as
' $HOME/printer/<n>.ps and a line "<n>.ps TAB printer TAB title TAB options" in jobs.txt.
Public Class PrintJobTests
    Implements IDisposable

    Private ReadOnly Form As frmAlbum = ProgramFixture.Main
    Private ReadOnly Preview As frmPreview
    Private ReadOnly JobCount As Integer
    Private ReadOnly Answers As New Dictionary(Of String, Action(Of Form))
    Private ReadOnly Answered As New List(Of String)

    Public Sub New()
        OpenAlbum(MakeTestAlbum())
        Preview = cPrinterSetting.PrintPreviewForm
        JobCount = Jobs().Length
        Dialogs.Clear()
        Answer = Function(d)
                     If Not Answers.ContainsKey(d.Name) Then Return False
                     Answered.Add(d.Name)
                     Answers(d.Name)(d)
                     Return True
                 End Function
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Answer = Nothing
        If Preview.Visible Then Preview.btn閉じる.PerformClick()
        ' Mono's finalizer disposes the controls of the preview's ToolStripComboBox/TextBox at the end of
        ' the run, off the UI thread, and hangs there once they have been shown.
        For Each item As ToolStripItem In Preview.ToolStrip1.Items
            GC.SuppressFinalize(item)
        Next
    End Sub

    ' The jobs printed since the test began, as {file, printer, title, options}
    Private Function Jobs() As String()()
        Dim p = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "printer", "jobs.txt")
        Dim lines = If(IO.File.Exists(p), IO.File.ReadAllLines(p), New String() {})
        Return lines.Skip(JobCount).Select(Function(l) l.Split(ControlChars.Tab)).ToArray()
    End Function

    Private Function Pages(ByVal job() As String) As String
        Dim ps = IO.File.ReadAllText(IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "printer", job(0)))
        Return Text.RegularExpressions.Regex.Match(ps, "%%Pages: (\d+)").Groups(1).Value
    End Function

    Private Sub ShowPreview()
        Answers("frmPrintSetting") = Sub(d) DirectCast(d, frmPrintSetting).btnOK.PerformClick()
        Form.印刷プレビューToolStripButton1.PerformClick()
        Pump(300)
    End Sub

    <Fact>
    Public Sub PreviewShowsTheAlbumPageUprightAfterThePrintSettings()
        ShowPreview()

        Assert.Equal({"frmPrintSetting"}, Answered)
        Assert.Empty(Dialogs)
        Assert.True(Preview.Visible)
        Assert.Equal("1/1", Preview.txtPageNum.Text)
        Using bmp As New Bitmap(Preview.XlsxReport1.Width, Preview.XlsxReport1.Height)
            Preview.XlsxReport1.DrawToBitmap(bmp, New Rectangle(Point.Empty, bmp.Size))
            Dim px = From x In Enumerable.Range(0, bmp.Width \ 4) From y In Enumerable.Range(0, bmp.Height \ 4) Select p = bmp.GetPixel(x * 4, y * 4), x, y
            Dim white = px.Where(Function(q) q.p.ToArgb() = Color.White.ToArgb()).ToList()
            Assert.Contains(px, Function(q) q.p.R > 200 AndAlso q.p.G < 60 AndAlso q.p.B < 60)
            Assert.Contains(px, Function(q) q.p.B > 200 AndAlso q.p.R < 60 AndAlso q.p.G < 60)
            Assert.True(white.Max(Function(q) q.y) - white.Min(Function(q) q.y) > white.Max(Function(q) q.x) - white.Min(Function(q) q.x))
        End Using
    End Sub

    ' A photo large enough to fill its frame ends left of its title column: the program sizes both in
    ' characters of 8 pixels (its ColFactor), and the page is drawn in the same unit.
    <Fact>
    Public Sub PreviewedPhotoEndsLeftOfItsTitleColumn()
        Dim alm = MakeTestAlbum()
        SavePicture(IO.Path.Combine(IO.Path.GetDirectoryName(alm), "a.jpg"), 1600, 1200, Color.Red)
        OpenAlbum(alm)
        ShowPreview()

        Dim sh = Preview.XlsxReport1.Book.Pages()(0).Sheet
        Dim photo = sh.Drawings.First(Function(d) d.Png IsNot Nothing)
        Dim title = CInt(sh.Cells.First(Function(c) c.Value.Text = "タイトル1").Key Mod 65536)
        Assert.InRange(sh.Bounds(photo).Right, sh.ColLeft(0), sh.ColLeft(title))
    End Sub

    <Fact>
    Public Sub PreviewShownAgainAfterCloseHasItsToolbarAndPage()
        ShowPreview()
        Preview.btn閉じる.PerformClick()
        ShowPreview()

        Assert.Equal({"frmPrintSetting", "frmPrintSetting"}, Answered)
        Assert.Empty(Dialogs)
        Assert.True(Preview.ToolStrip1.Visible)
        Assert.True(Preview.XlsxReport1.Visible)
        Assert.Equal({"1/1", "1"}, {Preview.txtPageNum.Text, CStr(Preview.XlsxReport1.Page.TotalCount)})
    End Sub

    <Fact>
    Public Sub PreviewWindowPrintsEachCollatedCopyAsItsOwnJobAndCloses()
        ShowPreview()
        Answers("frmPrint") = Sub(d)
                                  DirectCast(d, frmPrint).NumericCopies.Value = 2
                                  DirectCast(d, frmPrint).btnPrint.PerformClick()
                              End Sub

        Preview.btn印刷.PerformClick()
        Preview.btn閉じる.PerformClick()

        Assert.Equal({"frmPrintSetting", "frmPrint"}, Answered)
        Assert.Empty(Dialogs)
        Assert.Equal(2, Jobs().Length)
        Assert.All(Jobs(), Sub(j) Assert.Equal({"A4-Printer", "1"}, {j(1), Pages(j)}))
        Assert.All(Jobs(), Sub(j) Assert.StartsWith("copies=1 ", j(3)))
        Assert.False(Preview.Visible)
    End Sub

    <Fact>
    Public Sub PrintFromTheToolbarSendsUncollatedCopiesInOneJob()
        Answers("frmPrintSetting") = Sub(d)
                                         Dim s = DirectCast(d, frmPrintSetting)
                                         s.NumericCopies.Value = 3
                                         s.CheckCollate.Checked = False
                                         s.btnOK.PerformClick()
                                     End Sub
        Answers("frmPrint") = Sub(d) DirectCast(d, frmPrint).btnPrint.PerformClick()

        Form.印刷ToolStripButton1.PerformClick()

        Assert.Equal({"frmPrintSetting", "frmPrint"}, Answered)
        Assert.Empty(Dialogs)
        Dim job = Assert.Single(Jobs())
        Assert.Equal({"A4-Printer", "1"}, {job(1), Pages(job)})
        Assert.StartsWith("copies=3 ", job(3))
    End Sub

    ' Pages 1-2 of three, numbered from 3, show as 3 to 4 in the print settings.
    <Fact>
    Public Sub PrintSettingsShowTheStoredPageRangeInTheAlbumsNumbering()
        OpenAlbum(ViewJobTests.MakeBigAlbum(3))
        cPublicVar.m_PageStartNum = 3
        cPrinterSetting.m_strPageRange = "1-2"
        Dim shown As Decimal() = Nothing
        Answers("frmPrintSetting") = Sub(d)
                                         Dim s = DirectCast(d, frmPrintSetting)
                                         shown = {s.UpDownPageFrom.Value, s.UpDownPageTo.Value}
                                         s.btnCancel.PerformClick()
                                     End Sub
        Try
            Form.印刷ToolStripButton1.PerformClick()
        Finally
            cPrinterSetting.m_strPageRange = ""
        End Try

        Assert.Equal({"frmPrintSetting"}, Answered)
        Assert.Equal({3D, 4D}, shown)
    End Sub

    ' A cover turned the other way from the pages makes printing to the PDF writer ask first.
    <Theory>
    <InlineData(True, 1)>
    <InlineData(False, 0)>
    Public Sub PrintToThePdfWriterAsksFirstWhenTheCoverIsTurned(ByVal start As Boolean, ByVal jobCount As Integer)
        Dim printer = cPrinterSetting.PrinterDeviceName
        Try
            cPrinterSetting.PrinterDeviceName = "Adobe PDF"
            cPublicVar.FlagCoverPrintOrientation = 1
            Answers("frmPrintSetting") = Sub(d) DirectCast(d, frmPrintSetting).btnOK.PerformClick()
            Answers("frmPrint") = Sub(d) DirectCast(d, frmPrint).btnPrint.PerformClick()
            Answers("frmPDFnotice") = Sub(d)
                                          Dim n = DirectCast(d, frmPDFnotice)
                                          Dim button = If(start, n.btnStart, n.btnAbort)
                                          button.PerformClick()
                                      End Sub

            Form.印刷ToolStripButton1.PerformClick()

            Assert.Equal({"frmPrintSetting", "frmPrint", "frmPDFnotice"}, Answered)
            Assert.Empty(Dialogs)
            Assert.Equal(jobCount, Jobs().Length)
            Assert.All(Jobs(), Sub(j) Assert.Equal("Adobe PDF", j(1)))
        Finally
            cPrinterSetting.PrinterDeviceName = printer
        End Try
    End Sub

    ' Single printing counts a blank second page out; aborting at the PDF notice gives the album its
    ' two pages back.
    <Fact>
    Public Sub AbortAtThePdfNoticeKeepsTheAlbumsPageCount()
        Dim alm = ViewJobTests.MakeBigAlbum(2)
        Dim blank = {"p3.jpg", "p4.jpg", "タイトル3", "タイトル4", "コメント3", "コメント4"}
        EditAlbumFile(IO.Path.Combine(IO.Path.GetDirectoryName(alm), "01テスト.alb"),
                      Sub(lines)
                          For i = 0 To lines.Length - 1
                              If blank.Contains(lines(i)) Then lines(i) = ""
                          Next
                      End Sub)
        OpenAlbum(alm)
        Assert.Equal(2, cPublicVar.m_TotalpageNum)
        Dim printer = cPrinterSetting.PrinterDeviceName
        Try
            cPrinterSetting.PrinterDeviceName = "Adobe PDF"
            cPublicVar.FlagCoverPrintOrientation = 1
            Answers("frmPrintSetting") = Sub(d) DirectCast(d, frmPrintSetting).btnOK.PerformClick()
            Answers("frmPrint") = Sub(d) DirectCast(d, frmPrint).btnPrint.PerformClick()
            Answers("frmPDFnotice") = Sub(d) DirectCast(d, frmPDFnotice).btnAbort.PerformClick()

            Form.印刷ToolStripButton1.PerformClick()

            Assert.Equal({"frmPrintSetting", "frmPrint", "frmPDFnotice"}, Answered)
            Assert.Equal(2, cPublicVar.m_TotalpageNum)
        Finally
            cPrinterSetting.PrinterDeviceName = printer
        End Try
    End Sub

    <Fact>
    Public Sub AbortOnTheProgressBarStopsThePreview()
        ' 中止 once the bar (the default instance that DoPreview shows) counts the pages
        Dim bar = IxvoRia.My.MyProject.Forms.frmProgressBar
        AddHandler bar.Label1.TextChanged, Sub() If bar.Visible Then bar.btnAbort.PerformClick()
        ShowPreview()

        Assert.Equal({"frmPrintSetting"}, Answered)
        Assert.Empty(Dialogs)
        Assert.True(cPublicVar.m_FlagBreak)
        Assert.False(Preview.Visible)
        Assert.Null(Application.OpenForms("frmProgressBar"))
    End Sub

    ' The width of the paper drawn in the preview as a zoom percent (A4's 210 mm at 100 % and 96 dpi: 793.7 pixels)
    Private Function PaperPercent() As Double
        Using bmp As New Bitmap(Preview.XlsxReport1.Width, Preview.XlsxReport1.Height)
            Preview.XlsxReport1.DrawToBitmap(bmp, New Rectangle(Point.Empty, bmp.Size))
            Dim white = Enumerable.Range(0, bmp.Width).Where(Function(x) bmp.GetPixel(x, bmp.Height \ 2).ToArgb() = Color.White.ToArgb()).ToList()
            Return (white.Max() - white.Min() + 1) / 7.937
        End Using
    End Function

    <Fact>
    Public Sub ZoomStepsTenPercentFromThePageAsDrawnInTheWholePageView()
        ShowPreview()
        Dim whole = PaperPercent()

        Preview.btn拡大.PerformClick()
        Dim up = CInt(Preview.cbxZoom.Text), larger = PaperPercent()
        ' back to 全体の表示 from the list (the box still holds it as its item, so another one first)
        Preview.cbxZoom.SelectedIndex = 1
        Preview.cbxZoom.SelectedIndex = 0
        Preview.btn縮小.PerformClick()

        Assert.InRange(whole, up - 11, up - 9)
        Assert.InRange(larger, up - 1, up + 1)
        Assert.Equal(CStr(up - 20), Preview.cbxZoom.Text)
    End Sub

    ' Prints from the toolbar with the layout and colour chosen in the print settings
    Private Sub PrintWith(ByVal spread As Boolean, ByVal colour As String, ByVal print As Boolean)
        Answers("frmPrintSetting") = Sub(d)
                                         Dim s = DirectCast(d, frmPrintSetting), layout = If(spread, s.OptPrint1, s.OptPrint0)
                                         layout.Checked = True
                                         s.ComboColorMode.Text = colour
                                         s.btnOK.PerformClick()
                                     End Sub
        Answers("frmPrint") = Sub(d)
                                  Dim p = DirectCast(d, frmPrint), button = If(print, p.btnPrint, p.btnCancel)
                                  button.PerformClick()
                              End Sub
        Form.印刷ToolStripButton1.PerformClick()
    End Sub

    <Fact>
    Public Sub PrintSendsTheColourModeAndDuplexOfThePrintSettings()
        Try
            PrintWith(True, "モノクロ", True)

            Assert.Equal({"frmPrintSetting", "frmPrint"}, Answered)
            Dim job = Assert.Single(Jobs())
            Assert.Contains(" ColorModel=Black ", job(3))
            Assert.EndsWith(" Duplex=DuplexNoTumble", job(3))
        Finally
            PrintWith(False, "カラー", False)
        End Try
    End Sub

    ' Two groups of two pages, the second group's page 2 turned landscape: printing the preview to the
    ' PDF writer splits the second group at the turn, and every previewed page still goes out.
    <Fact>
    Public Sub PreviewPrintToThePdfWriterSendsEveryPageOfALaterGroupThatTurns()
        Dim alm = ViewJobTests.MakeBigAlbum(2, Groups:=2)
        EditAlbumFile(IO.Path.Combine(IO.Path.GetDirectoryName(alm), "02グループ2", "02グループ2.alb"),
                      Sub(lines) lines(Array.IndexOf(lines, "レイアウト情報設定") + 9) = "1")   ' page 2's paper: landscape
        OpenAlbum(alm)
        Dim printer = cPrinterSetting.PrinterDeviceName
        Try
            cPrinterSetting.PrinterDeviceName = "Adobe PDF"
            Answers("frmGroupTarget") = Sub(d)
                                            Dim g = DirectCast(d, frmGroupTarget)
                                            g.btnAllSelect.PerformClick()
                                            g.btnNext.PerformClick()
                                        End Sub
            Answers("frmPrint") = Sub(d) DirectCast(d, frmPrint).btnPrint.PerformClick()
            Answers("frmPDFnotice") = Sub(d) DirectCast(d, frmPDFnotice).btnStart.PerformClick()
            ShowPreview()
            Preview.btn印刷.PerformClick()

            Assert.Empty(Dialogs)
            Assert.Equal("1/4", Preview.txtPageNum.Text)
            Assert.Equal(4, Jobs().Sum(Function(j) CInt(Pages(j))))
            Assert.Contains(" landscape=True", Jobs().Last()(3))
        Finally
            cPrinterSetting.PrinterDeviceName = printer
        End Try
    End Sub

End Class
