' Lays out one group-title page for the 袋とじ folder print on the XlsReport1 control, for preview
' and printing or for Excel save. The main routine picks margins from the paper size and
' orientation, then sizes a grid holding two five-column panels with an odd number of rows: side
' by side in portrait, stacked in landscape. It marks an upper and a lower strip on each panel
' through the two helpers, can add page numbers, and writes the group name into a joined block in
' the first panel. In page-roll Excel save it switches to A3, puts page breaks between the panels
' and stores the break cell in cPrintFolderEx fields.
Imports Report

Partial Module cPrintFolderExExcel97
#Region "Excel印刷（タイトル）"
    ''' <summary>
    ''' タイトルを描画する（アルバムフォルダー）
    ''' </summary>
    Private Sub PrintGroupTitleDrawFor袋とじExcel97(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal tmpTotalPageNum As Integer)
        Dim MaxX As Single
        Dim MaxY As Single
        Dim tmpLm As Integer
        Dim tmpRm As Integer
        Dim tmpTm As Integer
        Dim tmpBm As Integer
        Dim i As Integer
        Dim VBReportStr As AxReport.AxXlsReport
        Dim tmpOrientation As Integer
        Dim tmpFn As String
        Dim tmpFp As Integer
        Dim tmpStyle As System.Drawing.FontStyle
        Dim tmpFont As System.Drawing.Font
        Dim gr As System.Drawing.Graphics
        Dim sz As System.Drawing.SizeF
        Dim tmpTotalRowNum As Integer
        Dim OrgTotalRowNum As Integer
        Dim tmpTotalColNum As Integer
        Dim tmpPointY As Single
        Dim BlankY As Single
        Dim tmpNoCol As Integer
        Dim tmpNoRow As Integer
        Dim tmpStartCol As Integer
        Dim tmpStartRow As Integer
        Dim tmpStartCol2 As Integer
        Dim tmpStartRow2 As Integer
        Dim tmpTitleRow As Integer
        Dim tmpPageBlankSpace As Integer   'ページ間スペース

        Dim tmpMarginLeft As Integer
        Dim tmpMarginRight As Integer
        Dim tmpMarginTop As Integer
        Dim tmpMarginBottom As Integer

        Dim tmpTopDraw As Single

        ' Height of the spacer rows. It is also taken off the top and bottom margins, so those
        ' spacer rows fill the space the margins give up.
        tmpPageBlankSpace = 5

        tmpOrientation = m_GroupTitleFormatSetting.FlagGroupTilePrintOrientation

        ' MaxX and MaxY are filled by this call and bound all the width and height arithmetic
        ' below.
        cPrintFolderEx.GetAlbumFolderPaperSizeEx(m_FlagPaperSize, tmpOrientation, MaxX, MaxY, True)

        Dim tmpPageRollPaperSize As Integer
        ' Turns paper size and orientation into an index for the margin tables (0, 1, 6 or 7; per
        ' the existing comments 1 and 7 are A4 and A3 landscape). Any other paper size value
        ' leaves the index at 0.
        Select Case m_FlagPaperSize
            Case 1
                If tmpOrientation = 0 Then
                    tmpPageRollPaperSize = 0
                Else
                    tmpPageRollPaperSize = 1 'A4横
                End If
            Case 2
                If tmpOrientation = 0 Then
                    tmpPageRollPaperSize = 6
                Else
                    tmpPageRollPaperSize = 7 'A3横
                End If
        End Select

        tmpLm = Lmargin(tmpPageRollPaperSize)
        tmpRm = Rmargin(tmpPageRollPaperSize)
        tmpTm = Umargin(tmpPageRollPaperSize)
        tmpBm = Dmargin(tmpPageRollPaperSize)

        VBReportStr = cPrinterSetting.PrintPreviewForm.XlsReport1

        Call SetVBReportExcel97FolderPaperSize(m_FlagPaperSize, tmpOrientation)

        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not m_FlagPageRollExcelSave Then

            If tmpOrientation = 0 Then
                VBReportStr.Page.Attr.Margin(tmpLm - 0, tmpLm - 0, tmpTm - tmpPageBlankSpace, tmpBm - tmpPageBlankSpace)
            Else
                VBReportStr.Page.Attr.Margin(tmpLm, tmpRm, tmpTm - tmpPageBlankSpace, tmpTm - tmpPageBlankSpace)
            End If

        Else

            If tmpOrientation = 0 Then
                If tmpLm >= tmpRm Then
                    tmpMarginLeft = tmpRm
                Else
                    tmpMarginLeft = tmpLm
                End If
                tmpMarginRight = 0
                tmpMarginTop = tmpTm
                tmpMarginBottom = tmpBm
                VBReportStr.Page.Attr.Margin(tmpMarginLeft, tmpMarginRight, tmpMarginTop - tmpPageBlankSpace, tmpMarginBottom - tmpPageBlankSpace)
            Else
                If tmpTm >= tmpBm Then
                    tmpMarginTop = tmpBm

                Else
                    tmpMarginTop = tmpTm

                End If
                tmpMarginBottom = tmpPageBlankSpace
                tmpMarginLeft = tmpLm
                tmpMarginRight = tmpRm
                VBReportStr.Page.Attr.Margin(tmpMarginLeft, tmpMarginRight, tmpMarginTop - tmpPageBlankSpace, tmpMarginBottom - tmpPageBlankSpace)
            End If
        End If

        VBReportStr.Option.ViewCaption = "印刷プレビュー "
        VBReportStr.Option.ViewSaveButtonHide = True
        VBReportStr.Option.DspMarginArea = True
        VBReportStr.Option.ViewZoom = -1

        ' The font exists only to measure the height of one full-width character. Its bold and
        ' underline rules match the attributes later set on the title cells.
        tmpFn = mFontName.GetFontNameArray(m_GroupTitleFormatSetting.GroupTitleFontNameIndex)
        tmpFp = cDrawPicture.retFontSize(m_GroupTitleFormatSetting.GroupTitleFontSizeIndex)
        tmpStyle = 0

        If m_GroupTitleFormatSetting.GroupTitleFontBoldIndex = 1 Then
            tmpStyle = tmpStyle Or FontStyle.Bold
        End If

        If m_GroupTitleFormatSetting.GroupTitleUnderLineIndex = 0 Then
            tmpStyle = tmpStyle Or FontStyle.Underline
        End If

        tmpFont = New Font(tmpFn, tmpFp, tmpStyle)
        gr = frmAlbum.CreateGraphics()
        sz = gr.MeasureString("あ", tmpFont)
        gr.Dispose()
        tmpFont.Dispose()

        ' Usable width split into five equal panel columns. Example: MaxX 210, Lm 20, Rm 15 gives
        ' (210-20-2-15)/5 = 34.6.
        BlankY = (MaxX - tmpLm - 2 - tmpRm) / 5
        tmpTopDraw = 0

        If tmpOrientation = 1 Then
            tmpTopDraw = Math.Abs(tmpTm - tmpBm)
        End If

        tmpPointY = 13.5F * CPointToMillY
        OrgTotalRowNum = Math.Floor((MaxY - tmpTm - tmpBm - tmpTopDraw) / tmpPointY)
        If OrgTotalRowNum Mod 2 = 0 Then
            OrgTotalRowNum += 1
            tmpPointY = (MaxY - tmpTm - tmpBm - tmpTopDraw) / OrgTotalRowNum
        End If


        ' Half the number of rows the title text spans, rounded up. The title block covers
        ' 2*tmpTitleRow+1 rows: text 30 px high on 20 px rows gives 1.5/2 = 0.75, so 1, and three
        ' rows.
        tmpTitleRow = Math.Ceiling(sz.Height / (tmpPointY * CMillToPixelY) / 2)

        tmpNoCol = 0
        tmpStartCol = 0

        ' In portrait roll save, column 0 becomes the margin-difference column and the first panel
        ' starts at column 1.
        If tmpOrientation = 0 Then
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageRollExcelSave Then
                VBReportStr.Pos(tmpNoCol, 0, tmpNoCol, 0).ColWidth = Math.Abs(tmpLm - tmpRm) / cPrintPreviewEx.ColPoint
                tmpNoCol = tmpNoCol + 1
                tmpStartCol = 1
            End If
        End If

        For i = 0 To 4
            ' Int truncates, so each column can come out slightly narrower than BlankY.
            VBReportStr.Pos(tmpNoCol, 0, tmpNoCol, 0).ColWidth = Int(BlankY / cPrintPreviewEx.ColPoint)
            tmpNoCol = tmpNoCol + 1
        Next i
        If tmpOrientation = 0 Then
            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not m_FlagPageRollExcelSave Then
                VBReportStr.Pos(tmpNoCol, 0, tmpNoCol, 0).ColWidth = cPrintAttr.retColWidth(tmpRm / cPrintPreviewEx.ColPoint, CP)
                VBReportStr.Pos(tmpNoCol + 1, 0, tmpNoCol + 1, 0).ColWidth = cPrintAttr.retColWidth(tmpRm / cPrintPreviewEx.ColPoint, CP)
                tmpNoCol = tmpNoCol + 2
            End If
            tmpStartCol2 = tmpNoCol

            For i = 0 To 4
                VBReportStr.Pos(tmpNoCol, 0, tmpNoCol, 0).ColWidth = Int(BlankY / cPrintPreviewEx.ColPoint)
                tmpNoCol = tmpNoCol + 1
            Next i
        End If

        tmpNoRow = 0
        tmpStartRow = 0
        ' In landscape roll save, row 0 holds the margin-difference height and the first panel
        ' starts at row 1.
        If tmpOrientation = 1 Then
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageRollExcelSave Then
                VBReportStr.Pos(0, tmpNoRow, 0, tmpNoRow).RowHeight = Math.Abs(tmpTm - tmpBm) / 0.325
                tmpNoRow = tmpNoRow + 1
                tmpStartRow = 1
            End If
        End If

        ' This spacer is row tmpStartRow, the upper strip. The body rows that follow run from
        ' tmpStartRow+1 to tmpStartRow+OrgTotalRowNum.
        VBReportStr.Pos(0, tmpNoRow, 0, tmpNoRow).RowHeight = tmpPageBlankSpace / 0.325
        tmpNoRow = tmpNoRow + 1

        For i = 0 To OrgTotalRowNum - 1
            VBReportStr.Pos(0, tmpNoRow, 0, tmpNoRow).RowHeight = tmpPointY / 0.325
            tmpNoRow = tmpNoRow + 1
        Next i

        ' Landscape stacks the second panel below the first. Outside roll save, two gap rows sized
        ' from the bottom margin replace the spacer height set on the first of them.
        If tmpOrientation = 1 Then
            VBReportStr.Pos(0, tmpNoRow, 0, tmpNoRow).RowHeight = tmpPageBlankSpace / 0.325
            If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Or Not m_FlagPageRollExcelSave Then
                VBReportStr.Pos(0, tmpNoRow, 0, tmpNoRow).RowHeight = (tmpBm - tmpPageBlankSpace) / 0.325
                VBReportStr.Pos(0, tmpNoRow + 1, 0, tmpNoRow + 1).RowHeight = (tmpBm - tmpPageBlankSpace) / 0.325
                tmpNoRow = tmpNoRow + 2
            End If
            ' In roll save tmpNoRow was not advanced, so the second panel's upper strip reuses the
            ' row just given spacer height.
            tmpStartRow2 = tmpNoRow
            VBReportStr.Pos(0, tmpNoRow, 0, tmpNoRow).RowHeight = tmpPageBlankSpace / 0.325
            tmpNoRow = tmpNoRow + 1
        End If

        ' Trailing spacer row; tmpNoRow is not advanced past it.
        VBReportStr.Pos(0, tmpNoRow, 0, tmpNoRow).RowHeight = tmpPageBlankSpace / 0.325

        ' Each panel gets an upper strip on its spacer row and a lower strip on its last body row.
        ' The second portrait panel passes k=1 so its left and right alignment is mirrored.
        If tmpOrientation = 0 Then
            VBReportStr.Pos(tmpStartCol, tmpStartRow, tmpStartCol + 4, tmpStartRow).Attr.Joint = True
            SetUpperMarginAttrExcel97(tmpStartCol, tmpStartRow, tmpStartCol + 4, tmpStartRow, 0)
            VBReportStr.Pos(tmpStartCol, tmpStartRow + OrgTotalRowNum, tmpStartCol + 4, tmpStartRow + OrgTotalRowNum).Attr.Joint = True
            SetLowerMarginAttrExcel97(tmpStartCol, tmpStartRow + OrgTotalRowNum, tmpStartCol + 4, tmpStartRow + OrgTotalRowNum, 0)
            VBReportStr.Pos(tmpStartCol2, tmpStartRow, tmpStartCol2 + 4, tmpStartRow).Attr.Joint = True
            SetUpperMarginAttrExcel97(tmpStartCol2, tmpStartRow, tmpStartCol2 + 4, tmpStartRow, 1)
            VBReportStr.Pos(tmpStartCol2, tmpStartRow + OrgTotalRowNum, tmpStartCol2 + 4, tmpStartRow + OrgTotalRowNum).Attr.Joint = True
            SetLowerMarginAttrExcel97(tmpStartCol2, tmpStartRow + OrgTotalRowNum, tmpStartCol2 + 4, tmpStartRow + OrgTotalRowNum, 1)

            ' The count includes every column and row up to the end of the second panel, plus one.
            tmpTotalColNum = tmpStartCol2 + 4 + 1
            tmpTotalRowNum = tmpStartRow + OrgTotalRowNum + 1
        Else
            ' tmpStartCol is only set above zero in portrait, so column 0 here and tmpStartCol in
            ' the helper calls name the same range.
            VBReportStr.Pos(0, tmpStartRow, 4, tmpStartRow).Attr.Joint = True
            SetUpperMarginAttrExcel97(tmpStartCol, tmpStartRow, tmpStartCol + 4, tmpStartRow, 0)
            VBReportStr.Pos(0, tmpStartRow + OrgTotalRowNum, 4, tmpStartRow + OrgTotalRowNum).Attr.Joint = True
            SetLowerMarginAttrExcel97(tmpStartCol, tmpStartRow + OrgTotalRowNum, tmpStartCol + 4, tmpStartRow + OrgTotalRowNum, 0)

            VBReportStr.Pos(0, tmpStartRow2, 4, tmpStartRow2).Attr.Joint = True
            SetUpperMarginAttrExcel97(tmpStartCol, tmpStartRow2, tmpStartCol + 4, tmpStartRow2, 0)
            VBReportStr.Pos(0, tmpStartRow2 + OrgTotalRowNum, 4, tmpStartRow2 + OrgTotalRowNum).Attr.Joint = True
            SetLowerMarginAttrExcel97(tmpStartCol, tmpStartRow2 + OrgTotalRowNum, tmpStartCol + 4, tmpStartRow2 + OrgTotalRowNum, 0)

            tmpTotalColNum = 5
            tmpTotalRowNum = tmpStartRow2 + OrgTotalRowNum + 1
        End If

        ' The page-number routine gets the grid totals so it can place its numbers inside the
        ' laid-out area.
        If m_FlagGroupTitleShowNum Then
            Call VBReportPageNumShowFor袋とじExcel97(cPrinterSetting.PrintPreviewForm.XlsReport1, CP, PageNum, tmpOrientation, tmpTotalPageNum, tmpTotalColNum, tmpTotalRowNum)
        End If
        ' Column and row sizes and the strips are set before the page starts. Title content and
        ' the box are written after it.
        VBReportStr.Page.Start(1, OrgTotalRowNum + tmpStartRow + 1)
        ' The box covers the first panel's body rows from tmpStartRow+1 through
        ' tmpStartRow+OrgTotalRowNum-1, between the two strips. The bold index picks one of two
        ' box values.
        If m_GroupTitleFormatSetting.GroupTitleOuterLineIndex = 0 Then
            If m_GroupTitleFormatSetting.GroupTitleOuterLineBoldIndex = 0 Then
                VBReportStr.Pos(tmpStartCol, tmpStartRow + 1, tmpStartCol + 4, tmpStartRow + 1 + OrgTotalRowNum - 2).Attr.Box = 117440520
            Else
                VBReportStr.Pos(tmpStartCol, tmpStartRow + 1, tmpStartCol + 4, tmpStartRow + 1 + OrgTotalRowNum - 2).Attr.Box = 33554440
            End If
        End If

        tmpNoCol = tmpStartCol
        tmpNoRow = tmpStartRow

        ' Centre row of the title block: a third of the way down when AlignV is 0, otherwise
        ' halfway. With 55 rows this gives 18 or 27. Assigning the Double to an Integer rounds, so
        ' 53 rows give 52/3 ≈ 17.3, which becomes 17. The row counts from 0 and is not offset by
        ' tmpStartRow.
        Dim tmpCenter As Integer
        If m_GroupTitleFormatSetting.GroupTitleAlignVIndex = 0 Then
            tmpCenter = ((OrgTotalRowNum - 1) / 3)
        Else
            tmpCenter = ((OrgTotalRowNum - 1) / 2)
        End If

        VBReportStr.Pos(tmpNoCol, tmpCenter - tmpTitleRow, tmpNoCol + 4, tmpCenter + tmpTitleRow).Attr.Joint = True
        VBReportStr.Pos(tmpNoCol, tmpCenter - tmpTitleRow, tmpNoCol + 4, tmpCenter + tmpTitleRow).Attr.FontName = tmpFn
        VBReportStr.Pos(tmpNoCol, tmpCenter - tmpTitleRow, tmpNoCol + 4, tmpCenter + tmpTitleRow).Attr.FontPoint = tmpFp
        ' Any bold index other than 0 gives style 1 here.
        If m_GroupTitleFormatSetting.GroupTitleFontBoldIndex = 0 Then
            VBReportStr.Pos(tmpNoCol, tmpCenter - tmpTitleRow, tmpNoCol + 4, tmpCenter + tmpTitleRow).Attr.FontStyle = 0
        Else
            VBReportStr.Pos(tmpNoCol, tmpCenter - tmpTitleRow, tmpNoCol + 4, tmpCenter + tmpTitleRow).Attr.FontStyle = 1
        End If
        If m_GroupTitleFormatSetting.GroupTitleUnderLineIndex = 0 Then
            VBReportStr.Pos(tmpNoCol, tmpCenter - tmpTitleRow, tmpNoCol + 4, tmpCenter + tmpTitleRow).Attr.FontULine = 1
        Else
            VBReportStr.Pos(tmpNoCol, tmpCenter - tmpTitleRow, tmpNoCol + 4, tmpCenter + tmpTitleRow).Attr.FontULine = 0
        End If
        ' An alignment value outside these three leaves the horizontal position unset.
        Select Case m_GroupTitleFormatSetting.GroupTitleAlignHIndex
            Case mObjectCommon.nAlignH.mm_hLeft
                VBReportStr.Pos(tmpNoCol, tmpCenter - tmpTitleRow, tmpNoCol + 4, tmpCenter + tmpTitleRow).Attr.PosHorz = ENUM_POSHORZ.PH_LEFT
            Case mObjectCommon.nAlignH.mm_Center
                VBReportStr.Pos(tmpNoCol, tmpCenter - tmpTitleRow, tmpNoCol + 4, tmpCenter + tmpTitleRow).Attr.PosHorz = ENUM_POSHORZ.PH_CENTER
            Case mObjectCommon.nAlignH.mm_hRight
                VBReportStr.Pos(tmpNoCol, tmpCenter - tmpTitleRow, tmpNoCol + 4, tmpCenter + tmpTitleRow).Attr.PosHorz = ENUM_POSHORZ.PH_RIGHT
        End Select

        VBReportStr.Pos(tmpNoCol, tmpCenter - tmpTitleRow, tmpNoCol + 4, tmpCenter + tmpTitleRow).Attr.PosVert = ENUM_POSVERT.PV_CENTER
        VBReportStr.Pos(tmpNoCol, tmpCenter - tmpTitleRow, tmpNoCol + 4, tmpCenter + tmpTitleRow).Str = cAlbumMultiShow.GetAlbumGroupName(Index)

        ' Comparison operators share precedence and evaluate left to right, so this reads (CP <>
        ' MM_ExcelSave) = True. In portrait page roll it puts a space in row 0 of the column just
        ' right of the first panel, so that cell is not empty.
        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave = True Then
            If cPrinterSetting.m_FlagPageRoll = True Then
                If tmpOrientation = 0 Then
                    VBReportStr.Pos(tmpStartCol + 5, 0, tmpStartCol + 5, 0).Str = Space(1)
                End If
            End If
        End If

        VBReportStr.Page.Next(True)

        ' Outside Excel save, landscape page roll emits an extra page whose only content is a
        ' single space in the first cell.
        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            If cPrinterSetting.m_FlagPageRoll = True Then
                If tmpOrientation = 1 Then
                    VBReportStr.Page.Start(1, OrgTotalRowNum)
                    VBReportStr.Pos(0, 0, 0, 0).Str = Space(1)
                    VBReportStr.Page.Next(True)
                End If
            End If
        End If

        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageRollExcelSave Then
            VBReportStr.Page.Attr.PageOrder = (ENUM_PAGEORDER.PR_LEFTUP)
            If tmpOrientation = 0 Then
                VBReportStr.Page.Attr.Size(ENUM_ORIENTATION.PA_HORIZONTAL, , (ENUM_PAPERSIZE.PS_A3))
                VBReportStr.Page.Attr.Margin(tmpMarginLeft, tmpMarginRight, tmpMarginTop - tmpPageBlankSpace, tmpMarginBottom - tmpPageBlankSpace)
            Else
                VBReportStr.Page.Attr.Size(ENUM_ORIENTATION.PA_VERTICAL, , (ENUM_PAPERSIZE.PS_A3))
                VBReportStr.Page.Attr.Margin(tmpMarginLeft, tmpMarginRight, tmpMarginTop - tmpPageBlankSpace, tmpMarginBottom - tmpPageBlankSpace)
            End If
        End If

        ' The first break falls at the start of the second panel. Portrait: panels at columns 1–5
        ' and 6–10 give a total of 11, and (11-1)/2+1 = 6. Landscape with 55 rows: total 2*55+3 =
        ' 113, and (113-1)/2+1 = 57 = tmpStartRow2. The same cell is stored in cPrintFolderEx.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageRollExcelSave Then

            If tmpOrientation = 0 Then
                VBReportStr.Pos(CInt((tmpTotalColNum - 1) / 2 + 1), tmpTotalRowNum, (tmpTotalColNum - 1) / 2 + 1, tmpTotalRowNum).Break = True
                VBReportStr.Pos(tmpTotalColNum, tmpTotalRowNum, tmpTotalColNum, tmpTotalRowNum).Break = True

                cPrintFolderEx.m_GroupTitleTotalCol = CInt((tmpTotalColNum - 1) / 2 + 1)
                cPrintFolderEx.m_GroupTitleTotalRow = tmpTotalRowNum
            Else
                VBReportStr.Pos(tmpTotalColNum, (tmpTotalRowNum - 1) / 2 + 1, tmpTotalColNum, (tmpTotalRowNum - 1) / 2 + 1).Break = True
                VBReportStr.Pos(tmpTotalColNum, tmpTotalRowNum, tmpTotalColNum, tmpTotalRowNum).Break = True

                cPrintFolderEx.m_GroupTitleTotalCol = tmpTotalColNum
                cPrintFolderEx.m_GroupTitleTotalRow = CInt((tmpTotalRowNum - 1) / 2 + 1)
            End If
        Else

            ' A plain folder Excel save adds one break after the whole grid and stores the grid
            ' totals.
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageFolderExcelSave = True Then
                VBReportStr.Pos(tmpTotalColNum, tmpTotalRowNum, tmpTotalColNum, tmpTotalRowNum).Break = True
                cPrintFolderEx.m_GroupTitleTotalCol = tmpTotalColNum
                cPrintFolderEx.m_GroupTitleTotalRow = tmpTotalRowNum
            End If

        End If

        ' The report reference is released once the page is finished; the control itself stays on
        ' the preview form.
        VBReportStr.Option.OverFit = True

        VBReportStr = Nothing

    End Sub

    ''' <summary>
    ''' Styles an upper strip with the page-number font and size and top alignment. m_FlagPosition
    ''' 1–3 maps to left, centre and right; k other than 0 swaps left and right so facing panels
    ''' mirror each other.
    ''' </summary>
    Private Sub SetUpperMarginAttrExcel97(ByVal m As Integer, ByVal N As Integer, ByVal p As Integer, ByVal Q As Integer, ByVal k As Integer)
        ' The range is cleared before styling, so the join is applied again below whenever the
        ' range spans more than one cell.
        cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(m, N, p, Q).Clear()
        Dim VBReportAtt As Report.IXlsAttr
        VBReportAtt = cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(m, N, p, Q).Attr
        If m <> p Or N <> Q Then
            VBReportAtt.Joint = True
        End If
        VBReportAtt.FontName = mFontName.GetFontNameArray(m_NumFontName)
        VBReportAtt.FontPoint = m_NumFontSize
        ' Any m_FlagPosition outside 1–3 leaves the horizontal position unset.
        If k = 0 Then
            Select Case m_FlagPosition
                Case 1
                    VBReportAtt.PosHorz = ENUM_POSHORZ.PH_LEFT
                Case 2
                    VBReportAtt.PosHorz = ENUM_POSHORZ.PH_CENTER
                Case 3
                    VBReportAtt.PosHorz = ENUM_POSHORZ.PH_RIGHT
            End Select
        Else
            Select Case m_FlagPosition
                Case 1
                    VBReportAtt.PosHorz = ENUM_POSHORZ.PH_RIGHT
                Case 2
                    VBReportAtt.PosHorz = ENUM_POSHORZ.PH_CENTER
                Case 3
                    VBReportAtt.PosHorz = ENUM_POSHORZ.PH_LEFT
            End Select
        End If

        VBReportAtt.PosVert = ENUM_POSVERT.PV_TOP
        VBReportAtt = Nothing
    End Sub

    ''' <summary>
    ''' Same as the upper-strip helper, including the clear, join and mirrored alignment for
    ''' non-zero k, but aligns to the bottom.
    ''' </summary>
    Private Sub SetLowerMarginAttrExcel97(ByVal m As Integer, ByVal N As Integer, ByVal p As Integer, ByVal Q As Integer, ByVal k As Integer)
        cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(m, N, p, Q).Clear()
        Dim VBReportAtt As Report.IXlsAttr
        VBReportAtt = cPrinterSetting.PrintPreviewForm.XlsReport1.Pos(m, N, p, Q).Attr
        If m <> p Or N <> Q Then
            VBReportAtt.Joint = True
        End If
        VBReportAtt.FontName = mFontName.GetFontNameArray(m_NumFontName)
        VBReportAtt.FontPoint = m_NumFontSize
        If k = 0 Then
            Select Case m_FlagPosition
                Case 1
                    VBReportAtt.PosHorz = ENUM_POSHORZ.PH_LEFT
                Case 2
                    VBReportAtt.PosHorz = ENUM_POSHORZ.PH_CENTER
                Case 3
                    VBReportAtt.PosHorz = ENUM_POSHORZ.PH_RIGHT
            End Select
        Else
            Select Case m_FlagPosition
                Case 1
                    VBReportAtt.PosHorz = ENUM_POSHORZ.PH_RIGHT
                Case 2
                    VBReportAtt.PosHorz = ENUM_POSHORZ.PH_CENTER
                Case 3
                    VBReportAtt.PosHorz = ENUM_POSHORZ.PH_LEFT
            End Select
        End If
        VBReportAtt.PosVert = ENUM_POSVERT.PV_BOTTOM
        VBReportAtt = Nothing
    End Sub
#End Region


End Module
