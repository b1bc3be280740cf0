' Excel97（.xls）保存用：cPrintPreviewEx の入口の Excel97 版。文字は XlsReport1 のセルに書く。
Module cPrintPreviewExExcel97

    ''' <summary>
    ''' 袋とじでない配置の Excel 保存。ページの配置・画像・オブジェクトは XlsxReport 版と同じ処理で作る
    ''' （XlsxReport の Out.File は .xls の名前には Excel 97 の形式で書く）。
    ''' </summary>
    Public Sub Print_Preview_ExcelSavePerOneSheetExcel97(ByVal CP As cPrinterSetting.vbReportOutPut, Optional ByVal tmpPath As String = "", Optional ByVal startPageNum As Integer = 0, Optional ByVal endPageNum As Integer = 0, Optional ByVal nCopies As Integer = 0)
        ' Every argument is passed through unchanged, so the page range and copy count behave
        ' exactly as in cPrintPreviewEx.
        cPrintPreviewEx.Print_Preview_ExcelSavePerOneSheet(CP, tmpPath, startPageNum, endPageNum, nCopies)
    End Sub

    Public Sub Print_Preview_ExcelSaveEverySheetExcel97(ByVal CP As cPrinterSetting.vbReportOutPut, Optional ByVal tmpPath As String = "", Optional ByVal startPageNum As Integer = 0, Optional ByVal endPageNum As Integer = 0, Optional ByVal nCopies As Integer = 0)
        ' The same pass-through is used for the EverySheet variant.
        cPrintPreviewEx.Print_Preview_ExcelSaveEverySheet(CP, tmpPath, startPageNum, endPageNum, nCopies)
    End Sub

    ''' <summary>
    ''' 用紙サイズと向き（tmFlagTY = 0 が縦）。向きの値は SetVBReportPaperSize と同じく縦の頁に 2。A4・A3・B4・B5 以外は変えない。
    ''' </summary>
    Public Sub SetVBReportPaperSizeExcel97(ByVal tmpFlagPaperSize As Integer, ByVal tmFlagTY As Integer)
        ' Only tmFlagTY equal to Tate (0) selects LANDSCAPE. Every other value, Yoko included,
        ' keeps PORTRAIT.
        Dim Orientation As Report.ENUM_ORIENTATION = Report.ENUM_ORIENTATION.PORTRAIT
        If tmFlagTY = cPublicVar.emFlagPage.Tate Then Orientation = Report.ENUM_ORIENTATION.LANDSCAPE
        With cPrinterSetting.PrintPreviewForm.XlsReport1
            ' Other paper sizes call nothing, so neither the size nor the orientation of
            ' XlsReport1 changes.
            Select Case tmpFlagPaperSize
                Case cPublicVar.PaperSize.PaperA4
                    .Page.Attr.Size(Orientation, , Report.ENUM_PAPERSIZE.A4)
                Case cPublicVar.PaperSize.paperA3
                    .Page.Attr.Size(Orientation, , Report.ENUM_PAPERSIZE.A3)
                Case cPublicVar.PaperSize.PaperB4
                    .Page.Attr.Size(Orientation, , Report.ENUM_PAPERSIZE.B4)
                Case cPublicVar.PaperSize.PaperB5
                    .Page.Attr.Size(Orientation, , Report.ENUM_PAPERSIZE.B5)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' タイトル：丸付き番号の書式なら番号の幅を空けた文字列、ほかは書式（RTF）を除いた文字列。
    ''' </summary>
    Public Sub DrawTitleRTFTextExcel97(ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal IntWk As Integer, ByVal PageNum As Integer, _
                                       ByVal TCW As Single, ByVal TcH As Single, ByVal CP As cPrinterSetting.vbReportOutPut)
        ' Round-number titles skip GetPlainText, so TitleArray is left as it was.
        If cAlbum1.IsTitleRoundNumber(IntWk) Then
            SetCellStr(CellCol, CellRow, cPrintPreviewEx.GetExcelPicNumFormatString(IntWk))
            Exit Sub
        End If
        ' The plain text is written back into TitleArray. With no RTF, the existing entry is kept
        ' and written to the cell.
        cPublicVar.TitleArray(IntWk) = GetPlainText(cPublicVar.RTFTitleArray(IntWk), cPublicVar.TitleArray(IntWk))
        SetCellStr(CellCol, CellRow, cPublicVar.TitleArray(IntWk))
    End Sub

    ''' <summary>
    ''' コメント：1つのセルに書くか、コメント種別が分割なら1行ずつ下のセルに書く。
    ''' </summary>
    Public Sub DrawCommentRTFTextExcel97(ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal tmpRows As Integer, ByVal IntWk As Integer, ByVal PageNum As Integer, _
                                         ByVal tmpFlagKeisenShow As Boolean, ByVal TCW As Single, ByVal TcH As Single, ByVal CP As cPrinterSetting.vbReportOutPut)
        ' As with titles, CommentArray is overwritten with the RTF's plain text before either
        ' branch uses it.
        cPublicVar.CommentArray(IntWk) = GetPlainText(cPublicVar.RTFCommentArray(IntWk), cPublicVar.CommentArray(IntWk))
        ' In the Unite mode the whole comment goes into one cell. Every other type is handed to
        ' the separate writer together with tmpRows.
        If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType() = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then
            SetCellStr(CellCol, CellRow, cPublicVar.CommentArray(IntWk))
        Else
            cPrintExcelSaveCommentSeparate.SetExcelSaveCommentSeparateStringExcel97(CellCol, CellRow, tmpRows, IntWk, PageNum)
        End If
    End Sub

    Public Sub DrawHeaderRTFTextExcel97(ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal PageNum As Integer, ByVal HFW As Single, ByVal CP As cPrinterSetting.vbReportOutPut)
        ' Headers and footers are indexed by PageNum rather than IntWk.
        cPublicVar.HeaderArray(PageNum) = GetPlainText(cPublicVar.RTFHeaderArray(PageNum), cPublicVar.HeaderArray(PageNum))
        SetCellStr(CellCol, CellRow, cPublicVar.HeaderArray(PageNum))
    End Sub

    Public Sub DrawFooterRTFTextExcel97(ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal PageNum As Integer, ByVal HFW As Single, ByVal CP As cPrinterSetting.vbReportOutPut)
        cPublicVar.FooterArray(PageNum) = GetPlainText(cPublicVar.RTFFooterArray(PageNum), cPublicVar.FooterArray(PageNum))
        SetCellStr(CellCol, CellRow, cPublicVar.FooterArray(PageNum))
    End Sub

    'RTF があればその文字列、なければ strText のまま
    Private Function GetPlainText(ByVal strRTF As String, ByVal strText As String) As String
        ' In VB, a Nothing string also equals String.Empty, so Nothing falls back to strText as
        ' well.
        If strRTF = String.Empty Then Return strText
        ' Using disposes the control even if setting Rtf throws.
        Using rtf As New RichTextBoxEx
            rtf.Rtf = strRTF
            Return rtf.Text
        End Using
    End Function

    Private Sub SetCellStr(ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal strText As String)
        ' The range is a single cell, so only that cell's text is set.
        cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(CellCol, CellRow, CellCol, CellRow).Str = strText
    End Sub

End Module
