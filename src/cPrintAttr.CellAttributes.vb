Partial Module cPrintAttr

#Region "タイトル・コメント・ヘッダー・フッターのセル属性"

    '-------------------------------------------------------------------------------
    '   機能：タイトル、コメント、ヘッダー、フッターのセル（m,N)-(p,Q) にページの文字設定
    '         （フォント名・大きさ・太字・下線・色・横位置・縦位置）をセットする
    '   備考：複数セルなら結合する。コメントは折り返す。TCW・CmH はコメント枠の幅と高さ
    '-------------------------------------------------------------------------------
    Public Sub SetTitleAttrEx(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal m As Integer, ByVal N As Integer)
        ' The title range is the single cell (m,N), passed as both corners, so SetTextAttrEx never
        ' merges it, and wrapping is turned off because the last argument is False.
        SetTextAttrEx(m, N, m, N, GetTitleFontName(PageNum), GetTitleFontSize(PageNum), GetTitleFontBold(PageNum), GetTitleULine(PageNum), _
                      GetTitleFontColor(PageNum), GetTitleAlignH(PageNum), GetTitleAlignV(PageNum), False)
    End Sub

    Public Sub SetCommentAttr1Ex(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal m As Integer, ByVal N As Integer, _
                                 ByVal p As Integer, ByVal Q As Integer, ByVal TCW As Single, ByVal CmH As Single)
        ' Comments are the only text passed with wrapping True, so long comment text breaks onto
        ' new lines inside the range (m,N)-(p,Q), which is merged when it spans more than one
        ' cell.
        SetTextAttrEx(m, N, p, Q, GetCommentFontName(PageNum), GetCommentFontSize(PageNum), GetCommentFontBold(PageNum), GetCommentULine(PageNum), _
                      GetCommentFontColor(PageNum), GetCommentAlignH(PageNum), GetCommentAlignV(PageNum), True)
    End Sub

    Public Sub SetHeaderAttrEx(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal m As Integer, ByVal N As Integer, ByVal p As Integer, ByVal Q As Integer)
        ' Header text may span the range (m,N)-(p,Q), which is merged when its corners differ,
        ' with wrapping off.
        SetTextAttrEx(m, N, p, Q, GetHeaderFontName(PageNum), GetHeaderFontSize(PageNum), GetHeaderFontBold(PageNum), GetHeaderULine(PageNum), _
                      GetHeaderFontColor(PageNum), GetHeaderAlignH(PageNum), GetHeaderAlignV(PageNum), False)
    End Sub

    Public Sub SetFooterAttrEx(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal m As Integer, ByVal N As Integer, ByVal p As Integer, ByVal Q As Integer)
        ' Footer styling follows the same path as the header but reads the footer getters for the
        ' same page.
        SetTextAttrEx(m, N, p, Q, GetFooterFontName(PageNum), GetFooterFontSize(PageNum), GetFooterFontBold(PageNum), GetFooterULine(PageNum), _
                      GetFooterFontColor(PageNum), GetFooterAlignH(PageNum), GetFooterAlignV(PageNum), False)
    End Sub

    Public Sub SetTitleAttrExExcel97(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal m As Integer, ByVal N As Integer)
        ' This is the same single-cell title styling as SetTitleAttrEx, but it targets XlsReport1
        ' through the Excel97 helper, which uses the Report enums and a different colour
        ' converter.
        SetTextAttrExExcel97(m, N, m, N, GetTitleFontName(PageNum), GetTitleFontSize(PageNum), GetTitleFontBold(PageNum), GetTitleULine(PageNum), _
                             GetTitleFontColor(PageNum), GetTitleAlignH(PageNum), GetTitleAlignV(PageNum), False)
    End Sub

    Public Sub SetCommentAttr1ExExcel97(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal m As Integer, ByVal N As Integer, _
                                        ByVal p As Integer, ByVal Q As Integer, ByVal TCW As Single, ByVal CmH As Single)
        ' The older-format comment also passes True, so it is the only wrapping text on XlsReport1
        ' too.
        SetTextAttrExExcel97(m, N, p, Q, GetCommentFontName(PageNum), GetCommentFontSize(PageNum), GetCommentFontBold(PageNum), GetCommentULine(PageNum), _
                             GetCommentFontColor(PageNum), GetCommentAlignH(PageNum), GetCommentAlignV(PageNum), True)
    End Sub

    Public Sub SetHeaderAttrExExcel97(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal m As Integer, ByVal N As Integer, ByVal p As Integer, ByVal Q As Integer)
        SetTextAttrExExcel97(m, N, p, Q, GetHeaderFontName(PageNum), GetHeaderFontSize(PageNum), GetHeaderFontBold(PageNum), GetHeaderULine(PageNum), _
                             GetHeaderFontColor(PageNum), GetHeaderAlignH(PageNum), GetHeaderAlignV(PageNum), False)
    End Sub

    Public Sub SetFooterAttrExExcel97(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal m As Integer, ByVal N As Integer, ByVal p As Integer, ByVal Q As Integer)
        SetTextAttrExExcel97(m, N, p, Q, GetFooterFontName(PageNum), GetFooterFontSize(PageNum), GetFooterFontBold(PageNum), GetFooterULine(PageNum), _
                             GetFooterFontColor(PageNum), GetFooterAlignH(PageNum), GetFooterAlignV(PageNum), False)
    End Sub

    ''' <summary>
    ''' Each attribute is written once through Pos(m,N,p,Q).Attr and applies to the whole range.
    ''' Callers choose the format by calling this or SetTextAttrExExcel97; both helpers set the same
    ''' properties in the same order.
    ''' </summary>
    Private Sub SetTextAttrEx(ByVal m As Integer, ByVal N As Integer, ByVal p As Integer, ByVal Q As Integer, _
                              ByVal FontIndex As Integer, ByVal FontSize As Single, ByVal FontBold As Boolean, ByVal FontULine As Boolean, _
                              ByVal ColorIndex As Integer, ByVal AlignH As mObjectCommon.nAlignH, ByVal AlignV As mObjectCommon.nAlignV, ByVal FlagReturn As Boolean)
        With cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(m, N, p, Q).Attr
            ' Joint is only ever set to True here and never cleared. For example, (1,2)-(3,2)
            ' merges because m differs from p, while (4,5)-(4,5) leaves Joint as the cell already
            ' had it.
            If (m <> p) Or (N <> Q) Then .Joint = True
            ' FontIndex is a position in the font name table, resolved here to the actual name.
            .FontName = mFontName.GetFontNameArray(FontIndex)
            .FontPoint = FontSize
            ' The bold flag picks one of exactly two styles, so any earlier style on the range is
            ' overwritten.
            If FontBold Then .FontStyle = XlsxReport.XLSX_FONTSTYLE.XLSX_FONTSTYLE_BOLD Else .FontStyle = XlsxReport.XLSX_FONTSTYLE.XLSX_FONTSTYLE_NORMAL
            If FontULine Then .FontULine = XlsxReport.XLSX_FONTULINE.XLSX_FONTULINE_SINGLE Else .FontULine = XlsxReport.XLSX_FONTULINE.XLSX_FONTULINE_NONE
            .FontColor = GetAlbumRGBColor(ColorIndex)
            ' An AlignH value outside these three cases matches no branch and leaves the range's
            ' horizontal position unchanged. The vertical Select below behaves the same way.
            Select Case AlignH
                Case mObjectCommon.nAlignH.mm_hLeft : .PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POSHORZ_LEFT
                Case mObjectCommon.nAlignH.mm_Center : .PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POSHORZ_CENTER
                Case mObjectCommon.nAlignH.mm_hRight : .PosHorz = XlsxReport.XLSX_POSHORZ.XLSX_POSHORZ_RIGHT
            End Select
            Select Case AlignV
                Case mObjectCommon.nAlignV.mm_vUp : .PosVert = XlsxReport.XLSX_POSVERT.XLSX_POS_VTOP
                Case mObjectCommon.nAlignV.mm_vCenter : .PosVert = XlsxReport.XLSX_POSVERT.XLSX_POSVERT_MIDDLE
                Case mObjectCommon.nAlignV.mm_vDown : .PosVert = XlsxReport.XLSX_POSVERT.XLSX_POS_VBOTTOM
            End Select
            ' OverReturn is assigned on every call, so title, header and footer explicitly turn
            ' off any wrapping left from earlier.
            .OverReturn = FlagReturn
        End With
    End Sub

    Private Sub SetTextAttrExExcel97(ByVal m As Integer, ByVal N As Integer, ByVal p As Integer, ByVal Q As Integer, _
                                     ByVal FontIndex As Integer, ByVal FontSize As Single, ByVal FontBold As Boolean, ByVal FontULine As Boolean, _
                                     ByVal ColorIndex As Integer, ByVal AlignH As mObjectCommon.nAlignH, ByVal AlignV As mObjectCommon.nAlignV, ByVal FlagReturn As Boolean)
        ' Same steps as SetTextAttrEx, mapped to the Report enums of XlsReport1.
        With cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(m, N, p, Q).Attr
            If (m <> p) Or (N <> Q) Then .Joint = True
            .FontName = mFontName.GetFontNameArray(FontIndex)
            .FontPoint = FontSize
            If FontBold Then .FontStyle = Report.ENUM_FONTSTYLE.FONTSTYLE_BOLD Else .FontStyle = Report.ENUM_FONTSTYLE.FONTSTYLE_REGULAR
            If FontULine Then .FontULine = Report.ENUM_FONTULINE.FONTULINE_SINGLE Else .FontULine = Report.ENUM_FONTULINE.FONTULINE_NONE
            .FontColor = GetVBReportExcel97RGBColorIndex(ColorIndex)
            Select Case AlignH
                Case mObjectCommon.nAlignH.mm_hLeft : .PosHorz = Report.ENUM_POSHORZ.PH_LEFT
                Case mObjectCommon.nAlignH.mm_Center : .PosHorz = Report.ENUM_POSHORZ.PH_CENTER
                Case mObjectCommon.nAlignH.mm_hRight : .PosHorz = Report.ENUM_POSHORZ.PH_RIGHT
            End Select
            Select Case AlignV
                Case mObjectCommon.nAlignV.mm_vUp : .PosVert = Report.ENUM_POSVERT.PV_TOP
                Case mObjectCommon.nAlignV.mm_vCenter : .PosVert = Report.ENUM_POSVERT.PV_CENTER
                Case mObjectCommon.nAlignV.mm_vDown : .PosVert = Report.ENUM_POSVERT.PV_BOTTOM
            End Select
            .OverReturn = FlagReturn
        End With
    End Sub

#End Region

    '-------------------------------------------------------------------------------
    '   機能：ページ番号書式の前後の文字列の "n" を最終ページ番号にする
    '   備考：画面の GetFormattedPageNum と同じ（最終ページ番号 = 総ページ数 + 開始番号 - 1）
    '-------------------------------------------------------------------------------
    Public Function ChangeNToTotalPageNum(ByVal strText As String, ByVal tmpTotalPageNum As Integer) As String
        ' Replace is case-sensitive and swaps every lowercase "n", even inside words, while "N" is
        ' kept. Example: "/n" with 10 total pages and start number 5 gives "/14".
        Return strText.Replace("n", ((tmpTotalPageNum + cPublicVar.m_PageStartNum) - 1).ToString)
    End Function

#Region "ヘッダー・フッターの外枠"

    '-------------------------------------------------------------------------------
    '   機能：ヘッダー（フッター）ブロックを外枠でくくる
    '   備考：線の種類はタイトルの外枠（DrawTitleOuterLine）と同じ。印刷時のみ
    '-------------------------------------------------------------------------------
    Public Sub DrawHeaderOuterLine(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal CellCol As Integer, ByVal CellRow As Integer, _
                                   ByVal HFW As Single, ByVal HeadH As Integer, ByVal Index As Integer, ByVal tmpTotalSheetNum As Integer, ByVal PreTotalRow As Integer)
        ' For Excel save the outline is skipped entirely; every other output mode draws it.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then Exit Sub
        ' The header style, weight and colour of the given page feed the shared drawer, with HeadH
        ' as the block height.
        DrawBlockOuterLine(CellCol, CellRow, HFW, HeadH, GetHeaderStyle1(PageNum), GetHeaderStyle2(PageNum), GetHeaderStyleColor(PageNum))
    End Sub

    Public Sub DrawFooterOuterLine(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal CellCol As Integer, ByVal CellRow As Integer, _
                                   ByVal HFW As Single, ByVal FootH As Integer, ByVal Index As Integer, ByVal tmpTotalSheetNum As Integer, ByVal PreTotalRow As Integer)
        ' The footer follows the same rule: nothing is drawn when saving to Excel.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then Exit Sub
        DrawBlockOuterLine(CellCol, CellRow, HFW, FootH, GetFooterStyle1(PageNum), GetFooterStyle2(PageNum), GetFooterStyleColor(PageNum))
    End Sub

    ' Style1 が Off なら描かない、On なら四方、ほかはブロックの下辺だけ
    Private Sub DrawBlockOuterLine(ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal BlockW As Single, ByVal BlockH As Single, _
                                   ByVal Style1 As Integer, ByVal Style2 As Integer, ByVal ColorIndex As Integer)
        ' The width converts millimetres to twips. The whole column count, truncated by Int (12.7
        ' columns counts as 12), times ColFactor plus the linear correction Adash*BlockW+Bdash, is
        ' scaled by CMillToTwipX and rounded by CInt.
        Dim Ｗ As Integer = CInt((Int(BlockW / cPrintPreviewEx.ColPoint) * cPrintPreviewEx.ColFactor + (cPrintPreviewEx.Adash * BlockW + cPrintPreviewEx.Bdash)) * CMillToTwipX)
        ' Unlike the width, the row count is not truncated before scaling.
        Dim Ｈ As Integer = CInt(BlockH / cPrintPreviewEx.RowPoint * cPrintPreviewEx.RowFactor * CMillToTwipX)
        Dim RGBColor As Integer = GetAlbumRGBColor(ColorIndex)
        Dim LineStyle As Integer
        Dim Weight As Integer

        ' Off returns before anything is drawn, even though size and colour were already computed.
        If Style1 = OnOffMode.mOff Then Exit Sub
        ' A Style2 value outside these four cases leaves LineStyle and Weight at 0.
        Select Case Style2
            Case cBorder.LineWidth_0_1 : LineStyle = 1 : Weight = 1
            ' Only the 0.5 width uses weight 20. The 0.08 and 0.4 widths keep weight 1 and differ
            ' by line styles 3 and 4.
            Case cBorder.LineWidth_0_5 : LineStyle = 1 : Weight = 20
            Case cBorder.LineWidth_0_08 : LineStyle = 3 : Weight = 1
            Case cBorder.LineWidth_0_4 : LineStyle = 4 : Weight = 1
        End Select

        ' Lines go on the canvas of the single anchor cell, with coordinates measured from its
        ' top-left corner, so the frame can extend past that cell over the whole block.
        With cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow).Canvas
            ' On draws a closed path: top, right, bottom, then left back to the origin.
            If Style1 = OnOffMode.mOn Then
                .MoveTo(0, 0, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                .LineTo(Ｗ, 0, LineStyle, Weight, RGBColor, , XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                .LineTo(Ｗ, Ｈ, LineStyle, Weight, RGBColor, , XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                .LineTo(0, Ｈ, LineStyle, Weight, RGBColor, , XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                .LineTo(0, 0, LineStyle, Weight, RGBColor, , XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
            Else
                ' Any other Style1 value draws only the bottom edge at height Ｈ.
                .MoveTo(0, Ｈ)
                .LineTo(Ｗ, Ｈ, LineStyle, Weight, RGBColor)
            End If
        End With
    End Sub

#End Region

#Region "フッターロゴ"

    '-------------------------------------------------------------------------------
    '   機能：フッターロゴ（ヘッダーロゴ DrawHeaderLogo のフッター版）
    '   備考：Excel 保存時は位置とページだけ m_ExcelSaveFooterLogoInfoArrayList に記録する
    '-------------------------------------------------------------------------------
    Public Sub DrawFooterLogo(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal CellCol As Integer, ByVal CellRow As Integer, _
                              ByVal FooterW As Single, ByVal FooterH As Single, ByVal FlagExcel2007 As Boolean, _
                              ByVal Index As Integer, ByVal tmpTotalSheetNum As Integer, ByVal PreTotalRow As Integer)
        Dim bm As cPublicVar.BitmapEx
        Dim Ｗ As Single
        Dim Ｈ As Single
        Dim ImageW As Single
        Dim ImageH As Single
        Dim ImageX As Single
        Dim ImageY As Single

        ' If the show flag is off or no logo picture is loaded, nothing is drawn and, for Excel,
        ' nothing is recorded.
        If (cPageAttribute.GetFooterLogoFlagShow(PageNum) = False) Then Exit Sub
        If (cPrintPreviewEx.FooterLogoPicture Is Nothing) Then Exit Sub

        ' When saving to Excel, only the logo's placement is recorded. The list is created on
        ' first use, and each call adds one entry.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            If cPrintPreviewEx.m_ExcelSaveFooterLogoInfoArrayList Is Nothing Then
                cPrintPreviewEx.m_ExcelSaveFooterLogoInfoArrayList = New ArrayList
            End If
            Dim mExcelSaveFooterLogoInfo As cPrintPreviewEx.ExcelSaveLogoInfo
            mExcelSaveFooterLogoInfo.GroupIndex = Index
            mExcelSaveFooterLogoInfo.SheetNum = tmpTotalSheetNum
            mExcelSaveFooterLogoInfo.ColIndex = CellCol
            ' The stored row is absolute on the sheet: for example, PreTotalRow 40 plus CellRow 3
            ' gives 43.
            mExcelSaveFooterLogoInfo.RowIndex = PreTotalRow + CellRow
            mExcelSaveFooterLogoInfo.PageNum = PageNum
            cPrintPreviewEx.m_ExcelSaveFooterLogoInfoArrayList.Add(mExcelSaveFooterLogoInfo)
            ' Returning here means the Excel path never reads the bitmap or computes a size.
            Exit Sub
        End If
        Ｗ = Int(FooterW / cPrintPreviewEx.ColPoint) * cPrintPreviewEx.ColFactor + (cPrintPreviewEx.Adash * FooterW + cPrintPreviewEx.Bdash)
        Ｈ = (FooterH / cPrintPreviewEx.RowPoint * cPrintPreviewEx.RowFactor)

        'オリジナル画像のサイズ（ミリ）から、ロゴの高さに合わせた幅を求める
        Call GetBitmapObject(cPrintPreviewEx.FooterLogoPicture.Handle, System.Runtime.InteropServices.Marshal.SizeOf(GetType(cPublicVar.BitmapEx)), bm)
        ImageH = cPageAttribute.GetFooterLogoHeight(PageNum)
        ' Width follows the bitmap's aspect ratio in millimetres, with separate pixel factors per
        ' axis. For example, a 300 x 100 pixel image at height 10 with equal factors comes out 30
        ' wide.
        ImageW = bm.bmWidth * CPixelToMillX * ImageH / (bm.bmHeight * CPixelToMillY)

        ' Left and right alignment keep a 1 mm inset from the block edge, and center uses none. An
        ' unmatched value leaves ImageX at 0.
        Select Case cPageAttribute.GetFooterLogoAlignH(PageNum)
            Case mObjectCommon.nAlignH.mm_hLeft : ImageX = 1
            Case mObjectCommon.nAlignH.mm_Center : ImageX = (Ｗ - ImageW) / 2
            Case mObjectCommon.nAlignH.mm_hRight : ImageX = Ｗ - ImageW - 1
        End Select
        ' ImageY starts at ImageH, which stays only when the vertical alignment matches no case.
        ' Top alignment uses 0, with no inset.
        ImageY = ImageH
        Select Case cPageAttribute.GetFooterLogoAlignV(PageNum)
            Case mObjectCommon.nAlignV.mm_vUp : ImageY = 0
            Case mObjectCommon.nAlignV.mm_vCenter : ImageY = (Ｈ - ImageH) / 2
            Case mObjectCommon.nAlignV.mm_vDown : ImageY = Ｈ - ImageH
        End Select

        ' FlagExcel2007 selects XlsxReport1 or XlsReport1. Both receive the same twip position and
        ' size, drawn on the anchor cell's canvas.
        If FlagExcel2007 = True Then
            cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow).Canvas.Draw(cPrintPreviewEx.FooterLogoPicture, _
                CInt(ImageX * CMillToTwipX), CInt(ImageY * CMillToTwipY), CInt(ImageW * CMillToTwipX), CInt(ImageH * CMillToTwipY), False)
        Else
            cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(CellCol, CellRow, CellCol, CellRow).Canvas.Draw(cPrintPreviewEx.FooterLogoPicture, _
                CInt(ImageX * CMillToTwipX), CInt(ImageY * CMillToTwipY), CInt(ImageW * CMillToTwipX), CInt(ImageH * CMillToTwipY), False)
        End If
    End Sub

#End Region

End Module
