' Lays out a one-page album cover on the XlsxReport component and supplies helpers for cover
' pictures and Excel-save picture records. PrintCoverDraw sizes a five-column, fourteen-row grid
' from the paper size and margins. It then draws the frame, the title, ten item labels and their
' contents, either as cell values or, over a decorative frame image, as canvas text.
' MakeCoverPicture turns an image file into an OLE picture for Canvas.Draw, and DeleteCoverPicture
' frees it right after drawing. SetExcelSavePicInfo appends records to a list shared with
' cPrintPreviewEx.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports XlsxReport
Partial Module cPrintAttr
    Public Const m_GroupTitleRowH As Single = 13.5 'group title height
    ''' <summary>
    ''' Passed to Page.Start when the cover page begins; it matches the fourteen rows PrintCoverDraw
    ''' creates.
    ''' </summary>
    Public Const m_CoverRowConst As Integer = 14   'cover row height

    'Excel save picture infomation
    Public Sub SetExcelSavePicInfo(ByVal Index As Integer, ByVal PicNum As Integer, ByVal tmpTotalSheetNum As Integer, ByVal RowIndex As Integer, ByVal ColIndex As Integer, ByVal PicW As Single, ByVal PicH As Single)
        ' One record is added per call, with no check for duplicates. The copy scales are read
        ' from cPrintPreviewEx at call time, so they must already hold the values for this
        ' picture.
        Dim ExcelSavePicInfo As New cPrintPreviewEx.ExcelSavePicInfo
        ExcelSavePicInfo.GroupIndex = Index
        ExcelSavePicInfo.SheetNum = tmpTotalSheetNum
        ExcelSavePicInfo.PicNum = PicNum
        ExcelSavePicInfo.RowIndex = RowIndex
        ExcelSavePicInfo.ColIndex = ColIndex
        ExcelSavePicInfo.tmpCopyScaleW = cPrintPreviewEx.CopyScaleW
        ExcelSavePicInfo.tmpCopyScaleH = cPrintPreviewEx.CopyScaleH
        ExcelSavePicInfo.PicW = PicW
        ExcelSavePicInfo.PicH = PicH

        cPrintPreviewEx.m_ExcelSavePicInfoArrayList.Add(ExcelSavePicInfo)
    End Sub
    Public Sub SetExcelSavePaperH(ByRef PaperH As Single, ByVal CP As vbReportOutPut)

    End Sub
    Public Sub SetExcelColPointAndRowFactorAndColfactor()

        ' Fixed values, so repeated calls simply restore the same shared factors.
        cPrintPreviewEx.RowFactor = 0.351
        cPrintPreviewEx.ColPoint = 1.98
        cPrintPreviewEx.ColFactor = 2.13444


    End Sub

    ''' <summary>
    ''' The parameter is ByVal, so setting it to Nothing at the end clears only the local reference;
    ''' the caller must not use its own copy afterwards.
    ''' </summary>
    Public Sub DeleteCoverPicture(ByVal CoverPicture As stdole.IDispatch)
        If Not CoverPicture Is Nothing Then
            ' Late-bound under Option Strict Off; any nonzero handle counts as True, and the
            ' bitmap is deleted before the COM object is released.
            If CoverPicture.Handle Then DeleteObject(CoverPicture.Handle)
            MRComObject(CoverPicture, False)
        End If
        CoverPicture = Nothing
    End Sub
    ''' <summary>
    ''' Returns True when the bitmap's shape disagrees with the cover orientation. With orientation
    ''' 0, a bitmap that is not narrower than it is tall must rotate. With any other value, a
    ''' narrower bitmap must rotate. Example: 800x600 with orientation 0 gives True; a square bitmap
    ''' rotates only for orientation 0.
    ''' </summary>
    Public Function DecorativeFrameBitmapMustRotate(ByVal CoverOrientation As Integer, ByVal bW As Integer, ByVal bH As Integer) As Boolean
        If CoverOrientation = 0 Then
            If bW < bH Then
                Return False
            Else
                Return True
            End If
        Else
            If bW < bH Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when the file is absent, DrawPic yields no bitmap handle, or
    ''' OleCreatePictureIndirect reports failure. bW and bH come back ByRef with the size DrawPic
    ''' reports and are used by callers for aspect ratio.
    ''' </summary>
    Public Function MakeCoverPicture(ByVal strFilePath As String, ByRef bW As Integer, ByRef bH As Integer, Optional ByVal FlagDecorativeFrame As Boolean = False) As stdole.IPictureDisp
        Const IPictureGuid As String = "00020400-0000-0000-C000-000000000046"
        Dim hBMP3, pDIB, bFF As Integer
        Dim CoverPicture As stdole.IPictureDisp
        Dim PicDesc As tagPICTDESC
        Dim GuidPicture As Guid
        GuidPicture = New Guid(IPictureGuid)
        ' OleCreatePictureIndirect requires the structure size to be filled in before the call.
        PicDesc.cbSizeofStruct = Marshal.SizeOf(PicDesc)
        PicDesc.PicType = 1 'bitmap
        CoverPicture = Nothing
        If My.Computer.FileSystem.FileExists(strFilePath) Then
            ' DrawPic delivers the bitmap handle through hBMP3; its return value is not checked,
            ' and bFF is reused below for the OLE result.
            bFF = DrawPic(strFilePath, hBMP3, 0, 0, False, bW, bH, pDIB)

            If hBMP3 <> 0 Then
                If FlagDecorativeFrame AndAlso DecorativeFrameBitmapMustRotate(FlagCoverPrintOrientation, bW, bH) = True Then
                    ' The rotated copy replaces the original only when Rotate90 succeeds;
                    ' otherwise the unrotated bitmap is used as is.
                    Dim tmphBMP3 As Integer = Rotate90(hBMP3, bW, bH)
                    If tmphBMP3 <> 0 Then
                        DeleteObject(hBMP3)
                        hBMP3 = tmphBMP3
                    End If
                End If
                PicDesc.Handle = hBMP3
                ' Passing 1 as fOwn hands the bitmap to the picture object; a negative HRESULT
                ' falls through to the final Return.
                bFF = OleCreatePictureIndirect(PicDesc, GuidPicture, 1, CoverPicture)
                If bFF >= 0 Then
                    Return CoverPicture
                End If
            End If
        End If
        Return CoverPicture
    End Function

    ''' <summary>
    ''' Builds the whole cover page: paper and margins, centred column widths, equal row heights,
    ''' frame, title, rows 3 to 12 for items and contents, then the page end. Several shared
    ''' settings are read, and CoverContentsWidthIndex may be lowered as a lasting side effect.
    ''' </summary>
    Public Sub PrintCoverDraw(ByVal CP As vbReportOutPut)
        Dim i, j As Integer
        Dim clrIndex As Integer = RGB(0, 0, 0)
        Dim tmpLineStyle As XLSX_SHAPELINESTYLE = XLSX_SHAPELINESTYLE.XLSX_SHAPELINESTYLE_SINGLE
        Dim tmpLineArcH As Integer = 0
        Dim tmpLineClr As Integer = RGB(0, 0, 0)

        Dim tmpPosHorz As XLSX_POSHORZ
        Dim tmpPosVert As XLSX_POSVERT
        Dim overLine As Integer
        Dim bFlagWordDraw As Boolean = False 'sub-title, information, contents

        ' Text goes onto the canvas only when a decorative frame image is drawn, which happens
        ' only for non-Excel output.
        If CP <> vbReportOutPut.MM_ExcelSave And CoverOuterLineIndex = 0 And m_CoverFrameKind = EnumFrameKind.MM_DecorativeFrame Then
            bFlagWordDraw = True
        End If
        Dim PaperHeight As Single, PaperWidth As Single
        Dim m_paperLeftMargin As Integer, m_paperRightMargin As Integer
        Dim m_paperDownMargin As Integer, m_paperUpMargin As Integer
        Dim CoverPicWidth As Single = 0, CoverPicHeight As Single = 0, tmpFName As String
        Dim fontStype As XLSX_FONTSTYLE
        Dim fontSizes, itemRowHeight As Single, tmpCoverLogoWidth, tmpCoverLogoHeight As Single
        Dim oRow, oColumn As Integer
        Dim CoverItemWidth, CoverContentsWidth As Single

        Dim CoverOrientation As Integer = FlagCoverPrintOrientation
        ' Fills PaperWidth and PaperHeight ByRef for the current paper size and cover orientation.
        cAlbum1.GetAlbumPaperSizeEx(m_FlagPaperSize, CoverOrientation, PaperWidth, PaperHeight, True)
        ' The margin arrays hold two entries per paper size, one per orientation; paper size 3
        ' with orientation 1 reads entry 7.
        Dim marginIndex As Integer = 2 * m_FlagPaperSize + CoverOrientation
        m_paperLeftMargin = Lmargin(marginIndex)
        m_paperRightMargin = Rmargin(marginIndex)
        m_paperUpMargin = Umargin(marginIndex)
        m_paperDownMargin = Dmargin(marginIndex)

        ' Widths step in tens: contents index 3 gives 80 and item index 2 gives 30.
        CoverContentsWidth = (CoverContentsWidthIndex + 5) * 10
        CoverItemWidth = (CoverItemWidthIndex + 1) * 10
        ' Half of what remains after the item column, a 5-unit gap and the contents column, so the
        ' block is centred. Example: width 210, margins 10 and 10, item 30, contents 80 gives
        ' (210-10-30-5-80-10)/2 = 37.5.
        Dim m_CoverleftMargin As Single = (PaperWidth - m_paperLeftMargin - CoverItemWidth - 5 - CoverContentsWidth - m_paperRightMargin) / 2
        'if page can't draw enough a column, It have to smaller Contents Width Index
        If m_CoverleftMargin < 1 Then
            Dim tmpj As Integer
            ' Steps the contents index down toward 5 and stores the first one that leaves a side
            ' margin of at least 1. If none fits, the width ends at 100 and the index is
            ' unchanged. An index already below 5 skips the loop.
            For tmpj = CoverContentsWidthIndex To 5 Step -1
                CoverContentsWidth = (tmpj + 5) * 10
                If (PaperWidth - m_paperLeftMargin - CoverItemWidth - 5 - CoverContentsWidth - m_paperRightMargin) / 2 >= 1 Then
                    CoverContentsWidthIndex = tmpj
                    Exit For
                End If
            Next
        End If

        With PrintPreviewForm.XlsxReport1
            cPrintPreviewEx.SetVBReportPaperSize(m_FlagPaperSize, CoverOrientation)
            .Option.ScaleMode = XLSX_SCALEMODE.XLSX_SCALEMODE_FIT
            .Page.Attr.Margin(m_paperLeftMargin, m_paperRightMargin, m_paperUpMargin, m_paperDownMargin, CInt(m_TBSpace), CInt(m_TBSpace))

            ' Recomputed after any shrinking above, and can still be below 1 when no index fitted.
            m_CoverleftMargin = (PaperWidth - m_paperLeftMargin - CoverItemWidth - 5 - CoverContentsWidth - m_paperRightMargin) / 2
            ' The printable height is split into fourteen equal rows.
            itemRowHeight = (PaperHeight - (m_paperUpMargin + m_paperDownMargin)) / 14

            oColumn = 0
            ' Columns are left margin, item, gap, contents and a right margin equal to the left.
            ' Each width is divided by ColPoint and truncated with Int.
            .Pos(oColumn, 0, oColumn, 0).ColWidth = Int(m_CoverleftMargin / ColPoint)
            oColumn = oColumn + 1
            .Pos(oColumn, 0, oColumn, 0).ColWidth = Int(CoverItemWidth / ColPoint)
            oColumn = oColumn + 1
            .Pos(oColumn, 0, oColumn, 0).ColWidth = Int(5 / ColPoint)
            oColumn = oColumn + 1
            .Pos(oColumn, 0, oColumn, 0).ColWidth = Int(CoverContentsWidth / ColPoint)
            oColumn = oColumn + 1
            .Pos(oColumn, 0, oColumn, 0).ColWidth = Int(m_CoverleftMargin / ColPoint)
            ' Always 5 here, since oColumn ends at 4.
            m_CoverTotalCol = oColumn + 1

            oRow = 0
            For i = 0 To 13
                ' Example: a row height of 19.5 is set as 19.5 / 0.325 = 60.
                .Pos(0, oRow, 0, oRow).RowHeight = itemRowHeight / 0.325
                oRow = oRow + 1
            Next
            ' Always 14 after the loop.
            m_CoverTotalRow = oRow
            .Page.Start(1, m_CoverRowConst)

            'Decorative Frame attribute draw start
            If CoverOuterLineIndex = 0 Then
                ' The frame image spans the full printable area from cell (0,0) and is freed
                ' immediately after drawing. Excel output gets no frame image.
                If m_CoverFrameKind = EnumFrameKind.MM_DecorativeFrame Then
                    If CP <> vbReportOutPut.MM_ExcelSave Then
                        Dim picT As String = GetDecorativeFrameFilePath()
                        Dim CoverPicture As stdole.IDispatch = MakeCoverPicture(picT, CoverPicWidth, CoverPicHeight, True)
                        If Not CoverPicture Is Nothing Then
                            .Pos(0, 0, 0, 0).Canvas.Draw(CoverPicture, 0, 0, PaperWidth - m_paperLeftMargin - m_paperRightMargin, PaperHeight - m_paperUpMargin - m_paperDownMargin, True)
                            DeleteCoverPicture(CoverPicture)
                        End If
                    End If
                Else
                    If CoverOuterLineBoldIndex = 0 Then 'bold line
                        ' Box plus bottom line over the whole 5x14 grid gives the bold outline.
                        .Pos(0, 0, 4, 13).Attr.Box(XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_5 Or XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_T5, , XLSX_COLOR.XLSX_COLOR_BLACK)
                        .Pos(0, 0, 4, 13).Attr.LineBottom(XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_5 Or XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_T5)
                    Else 'drawed a line
                        .Pos(0, 0, 4, 13).Attr.Box(XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_1 Or XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_T5, , XLSX_COLOR.XLSX_COLOR_BLACK)
                    End If
                End If
            End If
            'Decorative Frame attribute draw end

            'Title. 
            .Pos(1, 1, 3, 1).Attr.Joint = True
            ' The title spans joined cells 1 to 3 on row 1, so it is centred over item, gap and
            ' contents.
            .Pos(1, 1, 3, 1).Attr.FontName = GetFontNameArray(CoverTitleFontNameIndex)
            .Pos(1, 1, 3, 1).Attr.FontPoint = retFontSize(CoverTitleFontSizeIndex)
            ' fontStype and overLine mirror the cell attributes so the canvas path can pass them
            ' to TextOut2.
            If CoverTitleFontBoldIndex = 0 Then
                .Pos(1, 1, 3, 1).Attr.FontStyle = XLSX_FONTSTYLE.XLSX_FONTSTYLE_NORMAL : fontStype = XLSX_FONTSTYLE.XLSX_FONTSTYLE_NORMAL
            Else
                .Pos(1, 1, 3, 1).Attr.FontStyle = XLSX_FONTSTYLE.XLSX_FONTSTYLE_BOLD : fontStype = XLSX_FONTSTYLE.XLSX_FONTSTYLE_BOLD
            End If

            If CoverTitleUnderLineIndex = 0 Then
                .Pos(1, 1, 3, 1).Attr.FontULine = XLSX_FONTULINE.XLSX_FONTULINE_SINGLE
                overLine = XLSX_FONTULINE.XLSX_FONTULINE_SINGLE
            Else
                .Pos(1, 1, 3, 1).Attr.FontULine = XLSX_FONTULINE.XLSX_FONTULINE_NONE
                overLine = XLSX_FONTULINE.XLSX_FONTULINE_NONE
            End If
            .Pos(1, 1, 3, 1).Attr.PosHorz = XLSX_POSHORZ.XLSX_POSHORZ_CENTER
            .Pos(1, 1, 3, 1).Attr.PosVert = XLSX_POSVERT.XLSX_POSVERT_MIDDLE

            If bFlagWordDraw = False Then
                .Pos(1, 1, 1, 1).Str = CoverTitleCandidates(CoverTitleIndex)
            Else
                ' The text rectangle covers the joined title width (item + gap + contents) and one
                ' row height before TextOut2 writes into it.
                .Pos(1, 1, 1, 1).Canvas.TextRect(0, 0, CoverItemWidth + 5 + CoverContentsWidth, itemRowHeight, XLSX_POSHORZ.XLSX_POSHORZ_CENTER, XLSX_POSVERT.XLSX_POSVERT_MIDDLE, XLSX_POSTURN.XLSX_POSTURN_100, True)
                .Pos(1, 1, 1, 1).Canvas.TextOut2(CoverTitleCandidates(CoverTitleIndex), GetFontNameArray(CoverTitleFontNameIndex), retFontSize(CoverTitleFontSizeIndex), fontStype, overLine, clrIndex)

            End If

            fontSizes = retFontSize(CoverItemFontSizeIndex)
            ' Rows 3 to 12 hold the ten cover items; column 1 is the label column.
            i = 3 'Information
            For j = 0 To 9
                .Pos(1, i, 1, i).Attr.FontName = GetFontNameArray(CoverItemFontNameIndex)
                .Pos(1, i, 1, i).Attr.FontPoint = fontSizes
                If CoverItemFontBoldIndex = 0 Then
                    .Pos(1, i, 1, i).Attr.FontStyle = XLSX_FONTSTYLE.XLSX_FONTSTYLE_NORMAL : fontStype = XLSX_FONTSTYLE.XLSX_FONTSTYLE_NORMAL
                Else
                    .Pos(1, i, 1, i).Attr.FontStyle = XLSX_FONTSTYLE.XLSX_FONTSTYLE_BOLD : fontStype = XLSX_FONTSTYLE.XLSX_FONTSTYLE_BOLD
                End If

                .Pos(1, i, 1, i).Attr.PosVert = XLSX_POSVERT.XLSX_POSVERT_MIDDLE : tmpPosVert = XLSX_POSVERT.XLSX_POSVERT_MIDDLE
                ' Index 0 to 2 gives left, centre and right. Index 3 centres a label when ChkMoji
                ' returns False and uses ALIGN otherwise. Any other value leaves tmpPosHorz as set
                ' by the previous row.
                If CoverItemAlignIndex = 0 Then .Pos(1, i, 1, i).Attr.PosHorz = XLSX_POSHORZ.XLSX_POSHORZ_LEFT : tmpPosHorz = XLSX_POSHORZ.XLSX_POSHORZ_LEFT
                If CoverItemAlignIndex = 1 Then .Pos(1, i, 1, i).Attr.PosHorz = XLSX_POSHORZ.XLSX_POSHORZ_CENTER : tmpPosHorz = XLSX_POSHORZ.XLSX_POSHORZ_CENTER
                If CoverItemAlignIndex = 2 Then .Pos(1, i, 1, i).Attr.PosHorz = XLSX_POSHORZ.XLSX_POSHORZ_RIGHT : tmpPosHorz = XLSX_POSHORZ.XLSX_POSHORZ_RIGHT
                If CoverItemAlignIndex = 3 Then
                    If ChkMoji(CoverItemCandidates(CoverItemIndex(j))) = False Then
                        .Pos(1, i, 1, i).Attr.PosHorz = XLSX_POSHORZ.XLSX_POSHORZ_CENTER : tmpPosHorz = XLSX_POSHORZ.XLSX_POSHORZ_CENTER
                    Else
                        .Pos(1, i, 1, i).Attr.PosHorz = XLSX_POSHORZ.XLSX_POSHORZ_ALIGN : tmpPosHorz = XLSX_POSHORZ.XLSX_POSHORZ_ALIGN
                    End If
                End If
                ' Item and contents text is never underlined through the font; underlines come
                ' from borders or canvas lines instead.
                overLine = XLSX_FONTULINE.XLSX_FONTULINE_NONE
                If FlagCoverShowCheck(j) = True Then
                    If bFlagWordDraw = False Then
                        ' Item kind 1 is the logo row, so it never gets an underline.
                        If CoverItemIndex(j) <> 1 And CoverItemUnderLineIndex = 0 Then
                            .Pos(1, i, 1, i).Attr.LineBottom(XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_5 Or XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_T5)
                        Else
                            .Pos(1, i, 1, i).Attr.LineBottom(XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_NONE)
                        End If
                    Else
                        If CoverItemIndex(j) <> 1 And CoverItemUnderLineIndex = 0 Then
                            tmpLineArcH = 0
                            ' On the canvas path, the underline is a line along the bottom edge of
                            ' the cell, at y equal to the row height.
                            .Pos(1, i, 1, i).Canvas.MoveTo(0, itemRowHeight, XLSX_ARROWTYPE.XLSX_ARROWTYPE_NONE)
                            .Pos(1, i, 1, i).Canvas.LineTo(CoverItemWidth, itemRowHeight, tmpLineStyle, tmpLineArcH, tmpLineClr, , XLSX_ARROWTYPE.XLSX_ARROWTYPE_NONE)
                        End If
                    End If
                    ' Item kind 0 leaves the row blank, kind 1 draws the logo, and any other kind
                    ' prints its candidate label.
                    If CoverItemIndex(j) = 0 Then
                        .Pos(1, i, 1, i).Str = ""
                    ElseIf CoverItemIndex(j) = 1 Then   'logo draw
                        tmpFName = GetCoverLogoFilePath()
                        Dim CoverPicture As stdole.IDispatch = MakeCoverPicture(tmpFName, CoverPicWidth, CoverPicHeight, False)
                        If Not CoverPicture Is Nothing Then
                            ' The logo width is the setting times 10, and its height keeps the
                            ' bitmap's aspect ratio. Example: setting 5 gives width 50, and a
                            ' 400x200 bitmap gives height 25.
                            tmpCoverLogoWidth = m_CoverLogoWidth * 10
                            tmpCoverLogoHeight = tmpCoverLogoWidth * CoverPicHeight / CoverPicWidth
                            ' Drawn from the column-0 cell so it can be centred across the whole
                            ' printable width. Its bottom sits on the row's bottom edge (y = row
                            ' height minus logo height).
                            .Pos(0, i, 0, i).Canvas.Draw(CoverPicture, (PaperWidth - m_paperLeftMargin - m_paperRightMargin - tmpCoverLogoWidth) / 2, itemRowHeight - tmpCoverLogoHeight, tmpCoverLogoWidth, tmpCoverLogoHeight, False)
                            DeleteCoverPicture(CoverPicture)
                        End If
                    Else
                        If bFlagWordDraw = False Then
                            .Pos(1, i, 1, i).Str = CoverItemCandidates(CoverItemIndex(j))
                        Else
                            .Pos(1, i, 1, i).Canvas.TextRect(0, 0, CoverItemWidth, itemRowHeight, tmpPosHorz, tmpPosVert, XLSX_POSTURN.XLSX_POSTURN_100, True)
                            .Pos(1, i, 1, i).Canvas.TextOut2(CoverItemCandidates(CoverItemIndex(j)), GetFontNameArray(CoverItemFontNameIndex), fontSizes, fontStype, overLine, clrIndex)
                        End If
                    End If
                Else
                    ' Unchecked rows clear any leftover border and text in the label column.
                    .Pos(1, i, 1, i).Attr.LineBottom(XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_NONE)
                    .Pos(1, i, 1, i).Str = ""
                End If
                i = i + 1
            Next
            fontSizes = retFontSize(CoverContentsFontSizeIndex)
            ' Column 3 holds the contents for the same ten rows, indexed by the same j.
            i = 3 'total number, size, room
            For j = 0 To 9
                .Pos(3, i, 3, i).Attr.OverReturn = True
                .Pos(3, i, 3, i).Attr.FontName = GetFontNameArray(CoverContentsFontNameIndex)
                .Pos(3, i, 3, i).Attr.FontPoint = fontSizes
                If CoverContentsFontBoldIndex = 0 Then
                    .Pos(3, i, 3, i).Attr.FontStyle = XLSX_FONTSTYLE.XLSX_FONTSTYLE_NORMAL : fontStype = XLSX_FONTSTYLE.XLSX_FONTSTYLE_NORMAL
                Else
                    .Pos(3, i, 3, i).Attr.FontStyle = XLSX_FONTSTYLE.XLSX_FONTSTYLE_BOLD : fontStype = XLSX_FONTSTYLE.XLSX_FONTSTYLE_BOLD
                End If
                .Pos(3, i, 3, i).Attr.PosVert = XLSX_POSVERT.XLSX_POSVERT_MIDDLE : tmpPosVert = XLSX_POSVERT.XLSX_POSVERT_MIDDLE
                If CoverContentsAlignIndex = 0 Then .Pos(3, i, 3, i).Attr.PosHorz = XLSX_POSHORZ.XLSX_POSHORZ_LEFT : tmpPosHorz = XLSX_POSHORZ.XLSX_POSHORZ_LEFT
                If CoverContentsAlignIndex = 1 Then .Pos(3, i, 3, i).Attr.PosHorz = XLSX_POSHORZ.XLSX_POSHORZ_CENTER : tmpPosHorz = XLSX_POSHORZ.XLSX_POSHORZ_CENTER

                If FlagCoverShowCheck(j) = True Then
                    If bFlagWordDraw = False Then
                        ' The underline test uses the item kind, so logo rows get no contents
                        ' underline either.
                        If CoverItemIndex(j) <> 1 And CoverContentsUnderLineIndex = 0 Then
                            .Pos(3, i, 3, i).Attr.LineBottom(XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_5 Or XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_T5)
                        Else
                            .Pos(3, i, 3, i).Attr.LineBottom(XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_NONE)
                        End If
                    Else
                        If CoverItemIndex(j) <> 1 And CoverContentsUnderLineIndex = 0 Then
                            tmpLineArcH = 0
                            .Pos(3, i, 3, i).Canvas.MoveTo(0, itemRowHeight, XLSX_ARROWTYPE.XLSX_ARROWTYPE_NONE)
                            .Pos(3, i, 3, i).Canvas.LineTo(CoverContentsWidth, itemRowHeight, tmpLineStyle, tmpLineArcH, tmpLineClr, , XLSX_ARROWTYPE.XLSX_ARROWTYPE_NONE)
                        End If
                    End If
                    If CoverItemIndex(j) = 0 Then
                        .Pos(3, i, 3, i).Str = ""
                    ElseIf CoverItemIndex(j) <> 1 Then '"Total Sheet Count", "Page Size", "Photo Room"
                        If bFlagWordDraw = False Then
                            .Pos(3, i, 3, i).Str = CoverContents(j)
                        Else
                            .Pos(3, i, 3, i).Canvas.TextRect(0, 0, CoverContentsWidth, itemRowHeight, tmpPosHorz, tmpPosVert, XLSX_POSTURN.XLSX_POSTURN_100, True)
                            .Pos(3, i, 3, i).Canvas.TextOut2(CoverContents(j), GetFontNameArray(CoverContentsFontNameIndex), fontSizes, fontStype, overLine, clrIndex)
                        End If
                    End If
                Else
                    ' Unchecked rows are cleared in the contents column only for Excel save
                    ' output.
                    If CP = vbReportOutPut.MM_ExcelSave Then
                        .Pos(3, i, 3, i).Attr.LineBottom(XLSX_BORDERSTYLE.XLSX_BORDERSTYLE_NONE)
                        .Pos(3, i, 3, i).Str = ""
                    End If
                End If
                i = i + 1
            Next

            ' Ends the cover page.
            .Page.Next(True)
            ' When page roll is on, an extra page holding a single space follows the cover.
            If m_FlagPageRoll = True Then
                .Page.Start(1, m_CoverRowConst)
                .Pos(0, 0, 0, 0).Str = Space(1)
                .Page.Next(True)
            End If
            .Option.OverFit = True
            .Page.Attr.Center = XLSX_PAGECENTER.XLSX_PAGECENTER_BOTH
            ' After the loops i is 13, so the break goes on cell (5,14), just past the 5x14 cover
            ' grid.
            .Pos(5, i + 1, 5, i + 1).Break = True
        End With
    End Sub
End Module
