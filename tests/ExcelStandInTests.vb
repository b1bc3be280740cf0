Imports IxvoRia
Imports Microsoft.Win32
Imports NPOI.XSSF.UserModel
Imports Excel = Microsoft.Office.Interop.Excel

' Excel 保存の作図（Excel の代役を通す）と、出力形式を決める Excel のバージョン判定。
Public Class ExcelStandInTests

    ' 罫線描画 は行の高さ RR ごとに罫線を引き、グループにして最背面へ送る。保存したブックに線として残り、
    ' 2 回目（11 行目から）は GetTotalRowHeight で測った 1～10 行の高さの下から引く。
    <Fact>
    Public Sub RuledLinesEndUpInTheSavedWorkbook()
        ' NPOI writes a workbook with one empty sheet named "1" so that Excel has a file to open;
        ' SaveAs later overwrites the same path.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "ruled-lines.xlsx")
        Using fs = IO.File.Create(path)
            Dim wb As New XSSFWorkbook()
            wb.CreateSheet("1")
            wb.Write(fs)
        End Using
        cPublicVar.CPixelToPointY = 0.75
        ' ReDim with bound 1 gives indices 0 and 1, so page 1 exists in tmPageInfo.
        ReDim cPublicVar.tmPageInfo(1)
        cAlbumMamezuArray.MamezuPicArray = {String.Empty}

        Dim app As New Excel.Application
        Dim book As Excel.Workbook = app.Workbooks.Open(path)
        Dim sheet As Excel.Worksheet = book.Worksheets(1)
        sheet.Activate()
        cPrintPreviewEx.罫線描画(app, sheet, sheet.Cells, 1, 1, 10, 15, 0, 0, True, True, False, Nothing, 12)
        ' This call must come after the first on the same sheet, because its lines start below
        ' rows 1 to 10.
        cPrintPreviewEx.罫線描画(app, sheet, sheet.Cells, 1, 11, 20, 15, 0, 0, True, True, False, Nothing, 12)
        book.SaveAs(path)
        book.Close(False)
        app.Quit()

        ' Reading the bytes into a MemoryStream keeps NPOI from holding the saved file open.
        Dim saved As New XSSFWorkbook(New IO.MemoryStream(IO.File.ReadAllBytes(path)))
        Dim lines = CType(saved.GetSheetAt(0).DrawingPatriarch, XSSFDrawing).GetShapes().OfType(Of XSSFConnector)()
        ' Sorting the anchor rows makes the check ignore shape order; any missing or repeated row
        ' among 1 to 20 fails it.
        Assert.Equal(Enumerable.Range(1, 20), lines.Select(Function(l) CType(l.GetAnchor(), XSSFClientAnchor).Row1).OrderBy(Function(r) r))
    End Sub

    ' App Paths\excel.exe が版 12 以上のファイルを指すときだけ .xlsx（Excel 2007）の出力になる。
    <Fact>
    Public Sub ExcelVersionFollowsTheAppPathsKey()
        Const key As String = "Software\Microsoft\Windows\CurrentVersion\App Paths\excel.exe"
        ' With False, DeleteSubKeyTree does not throw when the key is absent, so the first
        ' assertion runs with no current-user entry.
        Registry.CurrentUser.DeleteSubKeyTree(key, False)
        Assert.Equal(cPublicVar.EnumExcelVersion.mm_Excel97, cAlbum1.GetExcelVersion())
        Try
            Using k = Registry.CurrentUser.CreateSubKey(key)
                ' The empty value name sets the key's default value to the interop assembly's file
                ' path.
                k.SetValue(String.Empty, GetType(Excel.Application).Assembly.Location)
            End Using
            Assert.Equal(cPublicVar.EnumExcelVersion.mm_Excel2007, cAlbum1.GetExcelVersion())
        Finally
            ' Finally removes the key even when an assertion fails, so later runs start without
            ' it.
            Registry.CurrentUser.DeleteSubKeyTree(key, False)
        End Try
    End Sub

End Class
