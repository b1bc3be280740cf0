' Computes comment-line heights, draws ruled writing lines inside a single report cell, and sizes
' and positions pictures for preview, print and Excel saving. Both line routines turn the comment
' font size into a row pitch and count how many lines fit in the cell height. They then draw
' horizontal strokes, cutting each stroke around the picture when one is shown and the comment
' area is large enough. ExCopyPicScaling writes CopyScaleW and CopyScaleH from a picture's
' millimetre size, shrinking them as m_OutPutTotalPicNum grows. The two positioning routines
' rewrite their ByRef position and size arguments into cell-grid units.
Partial Friend Module cPrintAttr

    'コメント行の高さをポイントに合わせるために追加
    Public Function GetCommentLineHeightByFontNameAndFontSize(ByVal PageNum As Integer _
                                             , ByVal CP As cPrinterSetting.vbReportOutPut) As Single

        ' The font size comes from the page attributes, so every comment line on a page shares one
        ' height.
        Dim pFontSize As Single = cPageAttribute.GetCommentFontSize(PageNum)
        ' Extra padding in points. It stays 0 unless the output is an Excel save with separately
        ' placed comments and the comment-margin flag set, which adds 2.
        Dim pLH As Single = 0.0#

        ' Excel saving uses its own linear fit plus the global correction ratio and a manual
        ' percentage. For example, size 10 with ratio 1 and 0% gives 1.099*10+1.36 = 12.35. A 10%
        ' manual correction gives 13.585, and the margin flag adds 2 for 15.585.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType = cPublicVar.EnumExcelSaveCommentType.MM_Separate Then
                If cPrintExcelSaveCommentSeparate.GetFlagExcelSaveCommentMargine = True Then
                    pLH = 2.0#
                End If
            End If

            GetCommentLineHeightByFontNameAndFontSize = _
            (1.099 * pFontSize + 1.36 * m_ExcelLineHeightCorrectRatio) * (1 + m_ExcelManualCorrect / 100) + pLH

        Else
            ' Preview and print share this fit; a 10-point font gives 0.9735*10+1.174 = 10.909.
            GetCommentLineHeightByFontNameAndFontSize = 0.9735 * pFontSize + 1.174

        End If

    End Function

    ''' <summary>
    ''' Draws the comment ruling on the XlsxReport canvas of cell (m,N). CmH is the available height
    ''' and TCW the width; both go through the same row and column conversions used elsewhere in
    ''' this module.
    ''' </summary>
    Public Sub DrawLine(ByVal PageNum As Integer _
                        , ByVal IntWk As Integer, ByVal m As Integer, ByVal N As Integer, ByVal CmH As Single, ByVal TCW As Single)
        Dim pL As Single, pW As Single

        ' Left inset of 2 points, later converted to canvas units as pLeft. It is also subtracted
        ' from the right end so the lines are inset on both sides.
        Dim PLBase As Single = 2.0#

        Dim pAlignH As cAlbumMamezuArray.MamezuAlignH = cPageAttribute.GetMamezuAlignH(PageNum)

        ' Lines here are always black. DrawLineExcel97 takes its colour from the comment style
        ' instead.
        Dim pColor As Integer = RGB(0, 0, 0)

        Dim Style As XlsxReport.XLSX_SHAPELINESTYLE
        Dim pWidth As Single

        ' The style and the pWidth obtained here are used for every stroke drawn below.
        Style = cAlbum1.GetVBReportKeisenStyle2(PageNum, pWidth, True)

        Dim Fs As Integer = cPageAttribute.GetCommentFontSize(PageNum)

        pL = TCW * CMillToTwipX
        ' Converts TCW to column-grid width: whole ColPoint steps times ColFactor, plus a linear
        ' correction. For TCW = 100 the correction is -0.3785+0.0703 = -0.308.
        pL = Int(TCW / ColPoint) * ColFactor + (-0.003785141 * TCW + 0.070303366)

        Dim sPic As RectFEx
        Dim w As Single
        ' Row pitch in millimetres. It always uses the preview formula, so the Excel correction
        ' factors never affect the ruling.
        w = GetCommentLineHeightByFontNameAndFontSize(PageNum, cPrinterSetting.vbReportOutPut.MM_Preview) * CPointToMillY
        Dim pLeft As Single
        pLeft = PLBase * CPointToMillX * CMillToTwipX
        ' All coordinates below are relative to this one-cell range.
        Dim csCXL2 As XlsxReport.IXlsCanvas = PrintPreviewForm.XlsxReport1.Pos(m, N, m, N).Canvas

        ' With no picture shown for this entry, every line runs the full width.
        If GetMamezuShow(GetPicPageNum(IntWk)) = False Or MamezuShowArray(IntWk) = False Then
            Dim i As Integer, v As Single, h As Single, sX As Single
            Dim T As Integer, x As Integer
            ' Number of lines is the converted height divided by the pitch, truncated; a height of
            ' 50 with w = 4 gives Int(12.5) = 12.
            x = Int(CmH / 0.325 * RowFactor / w)
            ' In step-by-step input mode only even-numbered lines are drawn (i = 2, 4, …),
            ' doubling the spacing; x = 12 then gives 6 lines.
            If m_FlagStepByStepInput = False Then
                For i = 1 To x
                    sX = pLeft
                    ' The i-th line sits at i pitches down, scaled by 0.992. The X conversion
                    ' factor is applied to this vertical value as well.
                    v = w * i * CMillToTwipX * 0.992
                    ' Right end of the line is the column width minus the same inset used on the
                    ' left.
                    h = pL * CMillToTwipX - pLeft
                    csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                    csCXL2.LineTo(h, v, Style, pWidth, pColor)

                Next i
            Else
                For i = 2 To x Step 2
                    sX = pLeft
                    v = w * i * CMillToTwipX * 0.992
                    h = pL * CMillToTwipX - pLeft
                    csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                    csCXL2.LineTo(h, v, Style, pWidth, pColor)
                Next i
            End If
        Else
            Dim sMSize As SizeF
            Dim T As Integer, x As Integer, power As Integer, CH As Single
            Dim Mtype As cAlbumMamezuArray.MamezuType
            ' The T obtained here is passed on to GetAlbumCommentSize and GetMamezuType.
            GetRealFolderPageSize(T)
            GetAlbumCommentSize(PageNum, sMSize, T, False)
            ' The picture is avoided only when the comment area is at least 30 by 30. Smaller
            ' areas fall to the full-width branch below.
            If sMSize.Width >= 30.0# And sMSize.Height >= 30.0# Then
                pW = Int(TCW / ColPoint) * ColFactor + (-0.003785141 * TCW + 0.070303366)
                CH = (CmH / 0.325 * RowFactor)
                ' Measures the picture within the cell width pW and height CH into sPic, still in
                ' millimetre units.
                GetMamezuMeasureSize(GetPicPageNum(IntWk), pW, CH, sPic)
                GetRealFolderPageSize(T)
                ' When the ruling should not appear under the picture, the picture height is
                ' removed before counting. With height 50, sheight 10 and w 4 this gives 10 lines
                ' instead of 12.
                If IsKeisenUnderMamezuVisibleForPrint(IntWk, pW, sPic) = False Then
                    x = Int((CmH / 0.325 * RowFactor - sPic.sheight) / w)
                Else
                    x = Int(CmH / 0.325 * RowFactor / w)
                End If
                ' sPic is converted to canvas units only after x is computed, because x needs the
                ' unconverted height. After this it can be compared directly with v, sX and h.
                sPic.sLeft = sPic.sLeft * CMillToTwipX
                sPic.sTop_Renamed = sPic.sTop_Renamed * CMillToTwipY
                sPic.sWidth = sPic.sWidth * CMillToTwipX
                sPic.sheight = sPic.sheight * CMillToTwipY
                Dim i As Integer, v As Single, h As Single, sX As Single
                ' For MM_Type1 no stroke is drawn at or below the picture top.
                Mtype = cAlbumLayout.GetMamezuType(PageNum, T)
                If (m_FlagStepByStepInput = False) Then
                    For i = 1 To x
                        sX = pLeft
                        v = w * i * CMillToTwipX * 0.992
                        h = pL * CMillToTwipX - pLeft
                        ' Lines above the picture's top edge run full width; lines at or below it
                        ' are shortened according to the horizontal alignment.
                        If v >= sPic.sTop_Renamed Then
                            If Mtype <> cAlbumMamezuArray.MamezuType.MM_Type1 Then
                                Select Case pAlignH
                                    ' Left-aligned picture: the line starts one inset to the right
                                    ' of the picture's right edge.
                                    Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuLeft
                                        sX = sPic.sLeft + sPic.sWidth + pLeft
                                        csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                                        csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                    ' Right-aligned picture: the line stops one inset before the
                                    ' picture's left edge.
                                    Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuRight
                                        h = sPic.sLeft - pLeft
                                        csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                                        csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                    ' Centred picture: two segments, one left and one right of the
                                    ' picture, each drawn only when its end lies past its start.
                                    Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuCenter
                                        h = sPic.sLeft
                                        ' The left segment ends exactly at the picture's left
                                        ' edge, with no inset gap.
                                        If h > sX Then
                                            csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                                            csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                        End If
                                        sX = sPic.sLeft + sPic.sWidth + pLeft
                                        h = pL * CMillToTwipX - pLeft
                                        If h > sX Then
                                            csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                                            csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                        End If
                                End Select
                            End If
                        Else
                            csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                            csCXL2.LineTo(h, v, Style, pWidth, pColor)
                        End If
                    Next i

                Else
                    ' Same clipping as the loop above, but only for even-numbered lines.
                    For i = 2 To x Step 2
                        sX = pLeft
                        v = w * i * CMillToTwipX * 0.992
                        h = pL * CMillToTwipX - pLeft
                        If v >= sPic.sTop_Renamed Then
                            If Mtype <> cAlbumMamezuArray.MamezuType.MM_Type1 Then
                                Select Case pAlignH
                                    Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuLeft
                                        sX = sPic.sLeft + sPic.sWidth + pLeft
                                        csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                                        csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                    Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuRight
                                        h = sPic.sLeft - pLeft
                                        csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                                        csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                    Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuCenter
                                        h = sPic.sLeft
                                        If h > sX Then
                                            csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                                            csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                        End If
                                        sX = sPic.sLeft + sPic.sWidth + pLeft
                                        h = pL * CMillToTwipX - pLeft
                                        If h > sX Then
                                            csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                                            csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                        End If
                                End Select
                            End If
                        Else
                            csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                            csCXL2.LineTo(h, v, Style, pWidth, pColor)
                        End If
                    Next i
                End If
            Else
                ' The comment area is too small for the picture to matter, so the ruling ignores
                ' it and fills the whole height.
                Dim i As Integer, v As Single, h As Single, sX As Single
                x = Int(CmH / 0.325 * RowFactor / w)
                If m_FlagStepByStepInput = False Then
                    For i = 1 To x
                        sX = pLeft
                        v = w * i * CMillToTwipX * 0.992
                        h = pL * CMillToTwipX - pLeft

                        csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                        csCXL2.LineTo(h, v, Style, pWidth, pColor)
                    Next i

                Else
                    For i = 2 To x Step 2
                        sX = pLeft
                        v = w * i * CMillToTwipX * 0.992
                        h = pL * CMillToTwipX - pLeft

                        csCXL2.MoveTo(sX, v, XlsxReport.XLSX_ARROWTYPE.XLSX_ARROW_NONE)
                        csCXL2.LineTo(h, v, Style, pWidth, pColor)
                    Next i
                End If
            End If
        End If
        ' Drops the canvas reference once drawing is done.
        csCXL2 = Nothing

    End Sub

    ''' <summary>
    ''' Same ruling algorithm for the Report component used for Excel97 output. Here the colour
    ''' comes from the comment style, the inset is 3 points, and positions are computed in Double.
    ''' </summary>
    Public Sub DrawLineExcel97(ByVal PageNum As Integer _
                        , ByVal IntWk As Integer, ByVal m As Integer, ByVal N As Integer, ByVal CmH As Single, ByVal TCW As Single)
        Dim pL As Double, pW As Single

        Dim Style As Report.ENUM_LINESTYLE2
        Dim pWidth As Single

        ' The False flag selects the style for this component, where DrawLine passes True.
        Style = cAlbum1.GetVBReportKeisenStyle2(PageNum, pWidth, False)

        Dim pAlignH As cAlbumMamezuArray.MamezuAlignH = cPageAttribute.GetMamezuAlignH(PageNum)

        ' Line colour follows the page's comment style colour instead of fixed black.
        Dim pColor As Integer = cAlbum1.GetAlbumRGBColor(cPageAttribute.GetCommentStyleColor(PageNum))


        Dim Fs As Integer = cPageAttribute.GetCommentFontSize(PageNum)

        pL = TCW * CMillToTwipX
        pL = Int(TCW / ColPoint) * ColFactor + (-0.003785141 * TCW + 0.070303366)

        Dim sPic As RectFEx
        Dim w As Double
        Dim pLeft As Double
        ' Pitch is computed inline with the preview formula. Fs is an Integer, so a fractional
        ' font size is rounded first; a size of 10 gives 10.909 points.
        w = (0.9735 * Fs + 1.174) * CPointToMillY
        ' Inset is 3 points here, one more than DrawLine uses.
        pLeft = 3.0# * CPointToMillX * CMillToTwipX
        Dim csCXL2 As Report.IXlsCanvas = PrintPreviewForm.XlsReport1.Pos(m, N, m, N).Canvas

        ' Full-width ruling when the picture is not shown for this entry.
        If GetMamezuShow(GetPicPageNum(IntWk)) = False Or MamezuShowArray(IntWk) = False Then
            Dim i As Integer, v As Double, h As Double, sX As Double
            Dim T As Integer, x As Integer
            ' Line count: converted height divided by pitch, truncated toward zero.
            x = Int(CmH / 0.325 * RowFactor / w)
            If m_FlagStepByStepInput = False Then
                For i = 1 To x
                    sX = pLeft
                    v = w * i * CMillToTwipX * 0.992
                    h = pL * CMillToTwipX - pLeft
                    csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                    csCXL2.LineTo(h, v, Style, pWidth, pColor)
                Next i
            Else
                ' Step-by-step input mode keeps only even-numbered lines.
                For i = 2 To x Step 2
                    sX = pLeft
                    v = w * i * CMillToTwipX * 0.992
                    h = pL * CMillToTwipX - pLeft
                    csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                    csCXL2.LineTo(h, v, Style, pWidth, pColor)
                Next i
            End If
        Else
            Dim sMSize As SizeF
            Dim T As Integer, x As Integer, power As Integer, CH As Single
            Dim Mtype As cAlbumMamezuArray.MamezuType
            GetRealFolderPageSize(T)
            GetAlbumCommentSize(PageNum, sMSize, T, False)
            ' Picture avoidance applies only when the comment area is at least 30 by 30.
            If sMSize.Width >= 30.0# And sMSize.Height >= 30.0# Then
                pW = Int(TCW / ColPoint) * ColFactor + (-0.003785141 * TCW + 0.070303366)
                CH = (CmH / 0.325 * RowFactor)
                GetMamezuMeasureSize(GetPicPageNum(IntWk), pW, CH, sPic)
                GetRealFolderPageSize(T)
                ' Lines hidden under the picture are removed from the count by subtracting its
                ' height first.
                If IsKeisenUnderMamezuVisibleForPrint(IntWk, pW, sPic) = False Then
                    x = Int((CmH / 0.325 * RowFactor - sPic.sheight) / w)
                Else
                    x = Int(CmH / 0.325 * RowFactor / w)
                End If
                ' Converts the picture rectangle to canvas units after counting, so it matches v,
                ' sX and h.
                sPic.sLeft = sPic.sLeft * CMillToTwipX
                sPic.sTop_Renamed = sPic.sTop_Renamed * CMillToTwipY
                sPic.sWidth = sPic.sWidth * CMillToTwipX
                sPic.sheight = sPic.sheight * CMillToTwipY
                Dim i As Integer, v As Double, h As Double, sX As Double
                Mtype = cAlbumLayout.GetMamezuType(PageNum, T)
                If (m_FlagStepByStepInput = False) Then
                    For i = 1 To x
                        sX = pLeft
                        v = w * i * CMillToTwipX * 0.992
                        h = pL * CMillToTwipX - pLeft
                        ' Above the picture top the full line is drawn. At or below it, the line
                        ' is clipped by alignment, and nothing is drawn for MM_Type1.
                        If v >= sPic.sTop_Renamed Then
                            If Mtype <> cAlbumMamezuArray.MamezuType.MM_Type1 Then
                                Select Case pAlignH
                                    Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuLeft
                                        sX = sPic.sLeft + sPic.sWidth + pLeft
                                        csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                                        csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                    Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuRight
                                        h = sPic.sLeft - pLeft
                                        csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                                        csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                    ' Centred case: draws up to two segments flanking the picture,
                                    ' skipping any with no positive length.
                                    Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuCenter
                                        h = sPic.sLeft
                                        If h > sX Then
                                            csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                                            csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                        End If
                                        sX = sPic.sLeft + sPic.sWidth + pLeft
                                        h = pL * CMillToTwipX - pLeft
                                        If h > sX Then
                                            csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                                            csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                        End If
                                End Select
                            End If
                        Else
                            csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                            csCXL2.LineTo(h, v, Style, pWidth, pColor)
                        End If
                    Next i

                Else
                    ' Even-line variant of the clipping loop above.
                    For i = 2 To x Step 2
                        sX = pLeft
                        v = w * i * CMillToTwipX * 0.992
                        h = pL * CMillToTwipX - pLeft
                        If v >= sPic.sTop_Renamed Then
                            If Mtype <> cAlbumMamezuArray.MamezuType.MM_Type1 Then
                                Select Case pAlignH
                                    Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuLeft
                                        sX = sPic.sLeft + sPic.sWidth + pLeft
                                        csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                                        csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                    Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuRight
                                        h = sPic.sLeft - pLeft
                                        csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                                        csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                    Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuCenter
                                        h = sPic.sLeft
                                        If h > sX Then
                                            csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                                            csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                        End If
                                        sX = sPic.sLeft + sPic.sWidth + pLeft
                                        h = pL * CMillToTwipX - pLeft
                                        If h > sX Then
                                            csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                                            csCXL2.LineTo(h, v, Style, pWidth, pColor)
                                        End If
                                End Select
                            End If
                        Else
                            csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                            csCXL2.LineTo(h, v, Style, pWidth, pColor)
                        End If
                    Next i
                End If
            Else
                ' Comment area under 30 in either dimension: the picture is ignored and lines fill
                ' the height.
                Dim i As Integer, v As Double, h As Double, sX As Double
                x = Int(CmH / 0.325 * RowFactor / w)
                If m_FlagStepByStepInput = False Then
                    For i = 1 To x
                        sX = pLeft
                        v = w * i * CMillToTwipX * 0.992
                        h = pL * CMillToTwipX - pLeft

                        csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                        csCXL2.LineTo(h, v, Style, pWidth, pColor)
                    Next i

                Else
                    For i = 2 To x Step 2
                        sX = pLeft
                        v = w * i * CMillToTwipX * 0.992
                        h = pL * CMillToTwipX - pLeft

                        csCXL2.MoveTo(sX, v, Report.ENUM_ARROWTYPE.LINEARROW_NONE)
                        csCXL2.LineTo(h, v, Style, pWidth, pColor)
                    Next i
                End If
            End If
        End If
        csCXL2 = Nothing

    End Sub

    'Excel97形式保存時のクリップボードからのコピーをクリアするAPI
    Public Sub ExCopyPictureClear()
        ' Any exception during release is swallowed, so this call never throws.
        Try
            If Not ExCopyPicture Is Nothing Then
                ' Handle is tested as a number, so only a non-zero handle is passed to
                ' DeleteObject.
                If ExCopyPicture.Handle Then
                    DeleteObject(ExCopyPicture.Handle)
                End If
                ' Setting the field to Nothing makes a second call a no-op.
                ExCopyPicture = Nothing
            End If

            If Not ExCopyPicTag Is Nothing Then
                If ExCopyPicTag.Handle Then
                    DeleteObject(ExCopyPicTag.Handle)
                End If
                ExCopyPicTag = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Picks a shrink factor from a picture side in millimetres and the total picture count. For
    ''' example, side 150 with 1000 pictures gives 0.6, while a side of 200 already gets 0.7 at 250
    ''' pictures. The lower bounds 600 and 200 are strict, so exactly 600 or 200 pictures still
    ''' gives 1.
    ''' </summary>
    Private Function GetAdjustedPicSizeRatio(ByVal PicSize As Single) As Single
        GetAdjustedPicSizeRatio = 1
        If PicSize < 125 Then
            If m_OutPutTotalPicNum > 600 And m_OutPutTotalPicNum < 900 Then
                GetAdjustedPicSizeRatio = 0.8
            ElseIf m_OutPutTotalPicNum >= 900 And m_OutPutTotalPicNum < 1500 Then
                GetAdjustedPicSizeRatio = 0.7
            ElseIf m_OutPutTotalPicNum >= 1500 Then
                GetAdjustedPicSizeRatio = 0.6
            End If
        ElseIf PicSize < 175 Then
            If m_OutPutTotalPicNum > 600 And m_OutPutTotalPicNum < 900 Then
                GetAdjustedPicSizeRatio = 0.7
            ElseIf m_OutPutTotalPicNum >= 900 And m_OutPutTotalPicNum < 1500 Then
                GetAdjustedPicSizeRatio = 0.6
            ElseIf m_OutPutTotalPicNum >= 1500 Then
                GetAdjustedPicSizeRatio = 0.5
            End If
        Else
            If m_OutPutTotalPicNum > 200 And m_OutPutTotalPicNum < 300 Then
                GetAdjustedPicSizeRatio = 0.7
            ElseIf m_OutPutTotalPicNum >= 300 And m_OutPutTotalPicNum < 400 Then
                GetAdjustedPicSizeRatio = 0.6
            ElseIf m_OutPutTotalPicNum >= 400 Then
                GetAdjustedPicSizeRatio = 0.5
            End If
        End If
    End Function

    ''' <summary>
    ''' Sets CopyScaleW and CopyScaleH in pixels. The longer side is enlarged 2.5×, capped at 2000
    ''' and multiplied by the shrink ratio; the other side follows the original aspect ratio.
    ''' </summary>
    Public Sub ExCopyPicScaling(ByVal PicW As Single, ByVal PicH As Single, ByVal CP As cPrinterSetting.vbReportOutPut)
        Dim ScaleH As Single, ScaleW As Single, HH As Single, WW As Single
        Dim PixH As Single, PixW As Single, ScaleWh As Single, ScaleHh As Single
        Dim PicRatio As Single
        PixW = PicW * CMillToPixelX
        PixH = PicH * CMillToPixelY
        ScaleWh = PixW
        ScaleHh = PixH
        'サイズ調整

        If PicW > PicH Then
            PicRatio = GetAdjustedPicSizeRatio(PicW)
        Else
            PicRatio = GetAdjustedPicSizeRatio(PicH)
        End If

        ' Preview and print use the scaled size directly. For example, 400×300 pixels gives 1000
        ' wide, capped at 2000, times ratio 1, so the copy is 1000×750.
        If CP = cPrinterSetting.vbReportOutPut.MM_Preview Or CP = cPrinterSetting.vbReportOutPut.MM_Print Then
            If PixW >= PixH Then
                If PixW * 2.5 <= 2000 Then
                    ScaleW = 2.5 * PixW
                Else
                    ScaleW = 2000
                End If
                ScaleW = ScaleW * PicRatio
                CopyScaleW = ScaleW
                CopyScaleH = CopyScaleW * ScaleHh / ScaleWh
            Else
                If PixH * 2.5 <= 2000 Then
                    ScaleH = 2.5 * PixH
                Else
                    ScaleH = 2000
                End If
                ScaleH = ScaleH * PicRatio
                CopyScaleH = ScaleH
                CopyScaleW = CopyScaleH * ScaleWh / ScaleHh
            End If
        Else
            If PixW >= PixH Then
                If PixW * 2.5 <= 2000 Then
                    ScaleW = 2.5 * PixW
                Else
                    ScaleW = 2000
                End If
                ScaleW = ScaleW * PicRatio
                ' Excel saving blends between a 165-pixel floor and the scaled size by
                ' m_FileSizeValue percent. A scaled width of 1000 at 50% gives 165+835*0.5 =
                ' 582.5.
                WW = 165 + (ScaleW - 165) * m_FileSizeValue / 100
                ' The saved copy is never smaller than the picture's own pixel size.
                If WW < PixW Then WW = PixW
                CopyScaleW = WW
                CopyScaleH = CopyScaleW * ScaleHh / ScaleWh
            Else
                If PixH * 2.5 <= 2000 Then
                    ScaleH = 2.5 * PixH
                Else
                    ScaleH = 2000
                End If
                ScaleH = ScaleH * PicRatio
                HH = 165 + (ScaleH - 165) * m_FileSizeValue / 100
                If HH < PixH Then HH = PixH
                CopyScaleH = HH
                CopyScaleW = CopyScaleH * ScaleWh / ScaleHh
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both branches return 100, so the result is 100 for every CP, and PicW has no effect on it.
    ''' </summary>
    Public Function PicMarginSetting(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PicW As Single) As Integer
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            PicMarginSetting = 100
        Else
            PicMarginSetting = 100
        End If
    End Function

    ''' <summary>
    ''' Rewrites the ByRef left, top, width and height from millimetres into Excel column and row
    ''' units. cWidth is the column width of PicW, with a different correction than the line code;
    ''' PicW = 100 gives a correction of +0.438.
    ''' </summary>
    Public Sub ExcelSavePicPositioning(ByVal PageNum As Integer, ByRef PL As Single, ByRef pT As Single, ByRef pw As Single, ByRef ph As Single, ByVal PicW As Single, ByVal PicH As Single, ByVal PicNum As Integer)
        Dim cWidth As Single

        ' A left offset of 0.01 or less is treated as zero.
        If PL > 0.01 Then
            ' Right-aligned: the left offset is scaled proportionally, and the width becomes
            ' whatever remains of cWidth, so the picture reaches the right edge.
            If m_PicAlignH(PicNum) = mObjectCommon.nAlignH.mm_hRight Then
                cWidth = Int(PicW / ColPoint) * ColFactor + (-0.008069336 * PicW + 1.244709985)
                PL = PL * cWidth / PicW
                pw = cWidth - PL
            Else
                cWidth = Int(PicW / ColPoint) * ColFactor + (-0.008069336 * PicW + 1.244709985)
                PL = PL * cWidth / PicW
                pw = pw * cWidth / PicW
            End If
        Else
            ' Centred with no left offset: the picture takes the full converted column width.
            If m_PicAlignH(PicNum) = mObjectCommon.nAlignH.mm_Center Then
                PL = 0
                pw = Int(PicW / ColPoint) * ColFactor + (-0.008069336 * PicW + 1.244709985)
            Else
                PL = 0
                cWidth = Int(PicW / ColPoint) * ColFactor + (-0.008069336 * PicW + 1.244709985)
                pw = pw * cWidth / PicW
            End If
        End If
        ' Vertical values use the same /0.325*RowFactor row conversion as the line drawing; tops
        ' of 0.01 or less become 0.
        If pT > 0.01 Then
            pT = pT / 0.325 * RowFactor
        Else
            pT = 0
        End If
        ph = ph / 0.325 * RowFactor
    End Sub

    ''' <summary>
    ''' Index 0 scales the four values by the target cell size over sPicture's size. Any other index
    ''' scales them by the module-level MamezuAdjustScaleX and MamezuAdjustScaleY. FlagWidthOrPos
    ''' does not affect the result.
    ''' </summary>
    Public Sub ExcelSaveObjectPositioning(ByVal Index As Integer, ByRef sPicture As SizeF, ByRef PL As Single, ByRef pT As Single, ByRef pw As Single, ByRef ph As Single, ByVal ColObjectWidth As Single, ByVal RowObjectHeight As Single, ByVal FlagWidthOrPos As Boolean)
        'Excel97形式保存時の画像位置・サイズ設定（Excel保存時のため')
        If Index = 0 Then
            PL = PL * ColObjectWidth / sPicture.Width
            pw = pw * ColObjectWidth / sPicture.Width
            pT = pT * RowObjectHeight / sPicture.Height
            ph = ph * RowObjectHeight / sPicture.Height
        Else
            PL = PL * MamezuAdjustScaleX
            pT = pT * MamezuAdjustScaleY
            pw = pw * MamezuAdjustScaleX
            ph = ph * MamezuAdjustScaleY
        End If
    End Sub

End Module
