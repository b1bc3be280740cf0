' Layout and output helpers for album printing, preview and Excel saving, working mostly through
' module-level state such as ColFactor, RowFactor, ColPoint, m_PicAlignH, MamezuShowArray,
' PicArray and frmProgressBar. The positioning routines turn layout values into preview grid
' units, using one linear correction of width together with a RowFactor conversion of height.
' GetMamezuMeasureSize places a Mamezu rectangle inside a picture cell. The two
' IsKeisenUnderMamezuVisible functions take a rectangle of that same RectFEx type and decide
' whether the frame line under it is drawn. Other routines set up the progress form, count
' non-empty picture slots, size and outline pasted pictures, release COM references and build a
' blank white bitmap picture.
Imports System.Runtime.InteropServices
Imports XlsxReport

Partial Module cPrintAttr

    ''' <summary>
    ''' Maps a paper-size code and an orientation flag to a fixed width. tmFlagTY 0 picks the first
    ''' value and any other flag picks the second. Code 4 returns the user-set mUserYoko or
    ''' mUserTate. Any code outside 0–4 falls out of the Select and returns the Integer default 0.
    ''' </summary>
    Public Function GetAlbumPaperWidth(ByVal tmpFlagPaperSize As Integer, _
                                       ByVal tmFlagTY As Integer) As Integer
        Select Case tmpFlagPaperSize
            Case 0
                If tmFlagTY = 0 Then Return 210 Else Return 297
            Case 1
                If tmFlagTY = 0 Then Return 297 Else Return 420
            Case 2
                If tmFlagTY = 0 Then Return 257 Else Return 364
            Case 3
                If tmFlagTY = 0 Then Return 182 Else Return 257
            Case 4
                If tmFlagTY = 0 Then Return mUserYoko Else Return mUserTate
        End Select
    End Function


    ''' <summary>
    ''' Folder variant that knows only codes 1 and 2. Every other code, including 0, returns 0.
    ''' </summary>
    Public Function GetAlbumFolderPaperWidth(ByVal tmpFlagPaperSize As Integer, _
                                             ByVal tmFlagTY As Integer) As Integer
        Select Case tmpFlagPaperSize
            Case 1
                If tmFlagTY = 0 Then Return 210 Else Return 297
            Case 2
                If tmFlagTY = 0 Then Return 182 Else Return 257
        End Select
    End Function

    ''' <summary>
    ''' Converts a picture's layout box into preview units in place through the ByRef arguments.
    ''' Horizontal values are scaled by the ratio of the converted preview width to the raw preview
    ''' width. Vertical values are divided by 0.325 and multiplied by RowFactor. The picture's
    ''' alignment in m_PicAlignH chooses which width the box receives.
    ''' </summary>
    Public Sub PreviewPicPositioning(ByRef PL As Single, ByRef pT As Single, ByRef pw As Single, ByRef ph As Single, ByVal PicW As Single, ByVal PicH As Single, ByVal PicNum As Integer)
        Dim tmpPreviewPicDataWidth As Single
        Dim tmpPreviewPicWidth As Single

        ' Offsets of 0.01 or less count as zero, so small rounding residue takes the no-offset
        ' path and PL is forced to 0.
        If PL > 0.01 Then
            'レイアウト上でオフセットが有る時に計算
            '計算用原基準データ印画紙サイズイメージ上での長さ
            If m_PicAlignH(PicNum) = nAlignH.mm_hRight Then
                tmpPreviewPicDataWidth = cPrintPreviewEx.PreviewPicWidth
                ' The converted preview width is PreviewPicWidthPoint times ColFactor plus a small
                ' linear term in the raw width. Dividing it by the raw width gives the scale
                ' factor. For example, if the converted width is half the raw width, PL 20 becomes
                ' 10.
                tmpPreviewPicWidth = CSng(PreviewPicWidthPoint * ColFactor + (-3.7851408984 / 1000 * tmpPreviewPicDataWidth + 7.0303366856 / 100))
                PL = PL * tmpPreviewPicWidth / tmpPreviewPicDataWidth

                ' For right alignment the picture width is converted by whole ColPoint steps. pw
                ' becomes what remains after the scaled left offset, so the box's right edge lands
                ' on the picture's converted right edge and the incoming pw is discarded.
                PicW = CSng((Int(PicW / ColPoint) * ColFactor + (-3.7851408984 / 1000 * PicW + 7.0303366856 / 100)))
                pw = PicW - PL
            Else
                tmpPreviewPicDataWidth = cPrintPreviewEx.PreviewPicWidth
                tmpPreviewPicWidth = CSng(PreviewPicWidthPoint * ColFactor + (-3.7851408984 / 1000 * tmpPreviewPicDataWidth + 7.0303366856 / 100))
                PL = PL * tmpPreviewPicWidth / tmpPreviewPicDataWidth
                ' Any non-right alignment with an offset scales both PL and the caller's pw by the
                ' same preview ratio.
                pw = pw * tmpPreviewPicWidth / tmpPreviewPicDataWidth
            End If
        Else
            'レイアウト上でオフセットが無い時に計算
            If m_PicAlignH(PicNum) = nAlignH.mm_Center Then
                PL = 0
                ' Centered with no offset: the width comes only from PicW through the step
                ' conversion, and the caller's pw is ignored.
                pw = CSng(Int(PicW / ColPoint) * ColFactor + (-3.7851408984 / 1000 * PicW + 7.0303366856 / 100))
            Else
                PL = 0
                tmpPreviewPicDataWidth = cPrintPreviewEx.PreviewPicWidth
                tmpPreviewPicWidth = CSng(PreviewPicWidthPoint * ColFactor + (-3.7851408984 / 1000 * tmpPreviewPicDataWidth + 7.0303366856 / 100))
                ' Other alignments with no offset keep the caller's pw, rescaled by the preview
                ' ratio.
                pw = pw * tmpPreviewPicWidth / tmpPreviewPicDataWidth
            End If
        End If
        ' Top uses the same 0.01 threshold as PL. Height is always converted, so a ph of 0 stays
        ' 0.
        If pT > 0.01 Then
            pT = CSng(pT / 0.325 * RowFactor)
        Else
            pT = 0
        End If
        ph = CSng(ph / 0.325 * RowFactor)
    End Sub

    ''' <summary>
    ''' Converts an object's box in place. Index 0 uses the same preview-width ratio and RowFactor
    ''' conversion as the picture path, and both values of FlagWidthOrPos run the same scaling. Any
    ''' other Index multiplies all four values by MamezuAdjustScaleX/Y.
    ''' </summary>
    Public Sub PreviewObjectPositioning(ByVal Index As Integer, ByRef PL As Single, ByRef pT As Single, ByRef pw As Single, ByRef ph As Single, ByVal FlagWidthOrPos As Boolean, ByVal PicNum As Integer)
        Dim tmpPreviewPicDataWidth As Single
        Dim tmpPreviewPicWidth As Single

        If Index = 0 Then
            '計算用原基準データ印画紙サイズイメージ上での長さ
            If FlagWidthOrPos Then
                tmpPreviewPicDataWidth = cPrintPreviewEx.PreviewPicWidth
                tmpPreviewPicWidth = CSng(PreviewPicWidthPoint * ColFactor + (-3.7851408984 / 1000 * tmpPreviewPicDataWidth + 7.0303366856 / 100))
                PL = PL * tmpPreviewPicWidth / tmpPreviewPicDataWidth
                pw = pw * tmpPreviewPicWidth / tmpPreviewPicDataWidth

            Else
                tmpPreviewPicDataWidth = cPrintPreviewEx.PreviewPicWidth
                tmpPreviewPicWidth = CSng(PreviewPicWidthPoint * ColFactor + (-3.7851408984 / 1000 * tmpPreviewPicDataWidth + 7.0303366856 / 100))
                PL = PL * tmpPreviewPicWidth / tmpPreviewPicDataWidth
                pw = pw * tmpPreviewPicWidth / tmpPreviewPicDataWidth
            End If
            If pT > 0.01 Then
                pT = CSng(pT / 0.325 * RowFactor)
            Else
                pT = 0
            End If
            ph = CSng(ph / 0.325 * RowFactor)
        Else
            ' This branch has no 0.01 threshold, so a small pT keeps its scaled value instead of
            ' snapping to 0.
            PL = PL * MamezuAdjustScaleX
            pT = pT * MamezuAdjustScaleY
            pw = pw * MamezuAdjustScaleX
            ph = ph * MamezuAdjustScaleY
        End If
    End Sub

    ''' <summary>
    ''' When the values are equal, c1 is returned, which is the same value.
    ''' </summary>
    Private Function GetMax(ByVal c1 As Single, ByVal c2 As Single) As Single
        '２値の比較して大きい方の値を返す
        If c1 >= c2 Then
            Return c1
        Else
            Return c2
        End If
    End Function

    ''' <summary>
    ''' For printing, MamezuRectF.sLeft is read as relative to the cell's left edge. The line under
    ''' the Mamezu is hidden only when the cell is at least 2.5 times wider than the larger side
    ''' gap.
    ''' </summary>
    Public Function IsKeisenUnderMamezuVisibleForPrint(ByVal IntWk As Integer, ByVal CellW As Single, ByVal MamezuRectF As cPrinterSetting.RectFEx) As Boolean
        '印刷時用：枠線下の豆図表示フラグを返す
        '顧客仕様に合わせた場合
        Dim wLeftKanki As Single
        Dim wRightKanki As Single
        Dim mBairitsu As Single
        '顧客仕様に合わせた場合
        Dim wIsKeisenUnderMamezuVisible As Boolean

        ' Both the page-level Mamezu setting and the per-picture MamezuShowArray flag must be on
        ' before the gap test runs. Otherwise the line stays visible.
        If cPageAttribute.GetMamezuShow(cPageAttribute.GetPicPageNum(IntWk)) Then
            If MamezuShowArray(IntWk) Then
                '顧客仕様に合わせた場合
                wLeftKanki = MamezuRectF.sLeft
                ' The right gap is the cell width minus the left gap minus the rectangle width.
                wRightKanki = CellW - MamezuRectF.sLeft - MamezuRectF.sWidth

                ' Worked example: CellW 100, sLeft 10, sWidth 60 gives gaps 10 and 30, and the
                ' ratio 100/30 = 3.33 hides the line. With sLeft 20 and sWidth 20 the gaps are 20
                ' and 60, giving 1.67, and the line stays. If both gaps are 0, Single division by
                ' 0 gives infinity and the line is hidden.
                mBairitsu = CellW / GetMax(wLeftKanki, wRightKanki)
                If mBairitsu >= 2.5F Then
                    wIsKeisenUnderMamezuVisible = False
                Else
                    wIsKeisenUnderMamezuVisible = True
                End If
                '顧客仕様に合わせた場合
            Else
                wIsKeisenUnderMamezuVisible = True
            End If
        Else
            wIsKeisenUnderMamezuVisible = True
        End If
        Return wIsKeisenUnderMamezuVisible
    End Function

    ''' <summary>
    ''' Excel-save variant of the same 2.5 ratio test. Here sLeft is in sheet coordinates, so
    ''' CellLeft is subtracted first. For example, sLeft 130 with CellLeft 100 gives a left gap of
    ''' 30.
    ''' </summary>
    Public Function IsKeisenUnderMamezuVisibleForExcelSave(ByVal IntWk As Integer, ByVal CellLeft As Single, ByVal CellW As Single, ByVal MamezuRectF As cPrinterSetting.RectFEx) As Boolean
        'Excel保存時用：枠線下の豆図表示フラグを返す
        'このメソッドは顧客仕様に合わせた場合のみ動作する

        Dim wLeftKanki As Single
        Dim wRightKanki As Single
        Dim mBairitsu As Single
        Dim wIsKeisenUnderMamezuVisible As Boolean

        If cPageAttribute.GetMamezuShow(cPageAttribute.GetPicPageNum(IntWk)) Then
            If MamezuShowArray(IntWk) Then
                wLeftKanki = MamezuRectF.sLeft - CellLeft
                wRightKanki = CellW - (MamezuRectF.sLeft - CellLeft) - MamezuRectF.sWidth

                mBairitsu = CellW / GetMax(wLeftKanki, wRightKanki)

                If mBairitsu >= 2.5F Then
                    wIsKeisenUnderMamezuVisible = False
                Else
                    wIsKeisenUnderMamezuVisible = True
                End If
            Else
                wIsKeisenUnderMamezuVisible = True
            End If
        Else
            wIsKeisenUnderMamezuVisible = True
        End If
        Return wIsKeisenUnderMamezuVisible
    End Function

    Public Sub SetExcelFileProgressBar(ByVal tmpTotalSheetNum As Integer)
        ' Prepares the shared progress form for a per-sheet count. The label shows the first sheet
        ' as "1/N" while the bar starts at 0. Refresh is called so the change shows before any
        ' long operation that follows.
        With frmProgressBar
            .Label1.Text = "1/" + tmpTotalSheetNum.ToString()
            .lblUnit.Text = "シート"
            .ProgressBar1.Maximum = tmpTotalSheetNum
            .ProgressBar1.Value = 0
            .ProgressBar1.Refresh()
            .Refresh()
        End With
    End Sub

    Public Sub SetInitProgressBar(ByVal PicTotalKosu As Integer)
        Dim tTotalKosu As Integer
        ' The save-stage text is updated before the form is reconfigured for the picture-paste
        ' stage.
        cPrintPreviewEx.SetExcelSaveText(cPrintPreviewEx.EnumExcelSaveStageKind.MM_PicPaste, "")
        With frmProgressBar
            .lblCurrentStageName.Text = "主画像貼付け中...しばらくお待ち下さい。"
            tTotalKosu = PicTotalKosu
            .Label1.Text = "1/" & tTotalKosu
            .lblUnit.Text = "枚数"
            .ProgressBar1.Maximum = tTotalKosu
            ' The bar starts at 2% of its range so the first stage already shows movement.
            Const mMultiple As Single = 0.02 'かかる時間に合わせて、プログレスバーの移動速度を調整できるようにするための倍率
            ' Example: Maximum 200, Minimum 0 starts at CInt(4) = 4. Maximum 10 gives CInt(0.2) =
            ' 0. A Maximum below 3 starts at Minimum.
            If .ProgressBar1.Maximum >= 3 And .ProgressBar1.Minimum <= 3 Then
                .ProgressBar1.Value = CInt((.ProgressBar1.Maximum - .ProgressBar1.Minimum) * mMultiple) + .ProgressBar1.Minimum
            Else
                .ProgressBar1.Value = .ProgressBar1.Minimum
            End If
            .ProgressBar1.Refresh()
            .Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Counts picture slots whose PicArray or album entry is not an empty string. Slots for
    ''' consecutive pages sit next to each other, one-based, and a running offset tracks where each
    ''' page starts. For example, pages with 4 and 2 slots and offset 0 check entries 1–4 and then
    ''' 5–6.
    ''' </summary>
    Public Function GetTotalPicKosu(ByVal startNum As Integer, ByVal endNum As Integer) As Integer
        Dim mLoopPage As Integer
        Dim mLoopKosu As Integer
        Dim mTotalKosu As Integer = 0
        Dim mTotalKosuLast As Integer
        Dim mTotalPageLast As Integer
        Dim mTempKosu As Integer
        Dim xAlbumLoop As Integer
        ' In multi-group mode, startNum and endNum are not used. Every tab flagged in
        ' m_GroupTabOutPut is counted over all of its pages.
        If cPageAttribute.IsMultiGroup = True Then
            For xAlbumLoop = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                If Not m_GroupTabOutPut(xAlbumLoop) Then Continue For
                ' GetAlbumIndex maps the tab position to the album index, and that index is used
                ' for the page total, the per-page count and the picture array.
                mTotalPageLast = cAlbumMultiShow.tempAlbumTotalpageNum(cAlbumMultiShow.GetAlbumIndex(xAlbumLoop))
                ' The offset restarts at 0 for each album because each album has its own picture
                ' array.
                mTotalKosuLast = 0
                For mLoopPage = 1 To mTotalPageLast
                    mTempKosu = cAlbumMultiShow.tempAlbumGetKosu(cAlbumMultiShow.GetAlbumIndex(xAlbumLoop), mLoopPage)
                    For mLoopKosu = 1 To mTempKosu
                        If cAlbumMultiShow.tempAlbumPicArray(cAlbumMultiShow.GetAlbumIndex(xAlbumLoop))(mTotalKosuLast + mLoopKosu) <> String.Empty Then
                            mTotalKosu = mTotalKosu + 1
                        End If
                    Next
                    ' The offset advances by the page's full slot count, empty slots included, so
                    ' the next page starts at the right entry.
                    mTotalKosuLast = mTotalKosuLast + mTempKosu
                Next
            Next
        Else
            ' The starting offset is GetTotalKosu(startNum - 1). That value must equal the number
            ' of slots on all pages before startNum, or the wrong entries are counted.
            mTotalKosuLast = cPageAttribute.GetTotalKosu(startNum - 1)
            For mLoopPage = startNum To endNum
                mTempKosu = cPageAttribute.GetKosu(mLoopPage)
                For mLoopKosu = 1 To mTempKosu
                    If PicArray(mTotalKosuLast + mLoopKosu) <> String.Empty Then
                        mTotalKosu = mTotalKosu + 1
                    End If
                Next
                mTotalKosuLast = mTotalKosuLast + mTempKosu
            Next
        End If
        Return mTotalKosu
    End Function

    ''' <summary>
    ''' Releases a COM reference and always clears the caller's variable, because the parameter is
    ''' ByRef. Nothing returns at once. A non-COM object is only set to Nothing.
    ''' </summary>
    Public Sub MRComObject(Of T As Class)(ByRef objCom As T, Optional ByVal force As Boolean = False)
        If objCom Is Nothing Then
            Return
        End If
        Try
            If System.Runtime.InteropServices.Marshal.IsComObject(objCom) Then
                ' force uses FinalReleaseComObject, which drops the runtime wrapper's count to
                ' zero. Otherwise one reference is released, and the remaining count is written to
                ' the console.
                If force Then
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(objCom)
                Else
                    Dim n As Integer = System.Runtime.InteropServices.Marshal.ReleaseComObject(objCom)
                    Console.WriteLine(n)
                End If
            End If
        Finally
            ' Runs in Finally, so the caller's reference is cleared even if the release throws.
            objCom = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills sMamezuRectF with the Mamezu rectangle inside a cell of width TCW and height CmH.
    ''' MamezuBT is the margin. The shape keeps a 4:3 width-to-height ratio, and the rectangle sits
    ''' at the bottom except in Type4. A type not matched below leaves the rectangle unchanged.
    ''' </summary>
    Public Sub GetMamezuMeasureSize(ByVal tmpPageNum As Integer, _
                                    ByVal TCW As Single, _
                                    ByVal CmH As Single, _
                                    ByRef sMamezuRectF As cPrinterSetting.RectFEx)
        Dim mPaperSize As Integer
        Dim mMamezuSideMargin As Single
        Dim mHirCs As Single = 4.0F / 3.0F '幅高比率(印画比）
        ' mPaperSize is passed here and then used, along with the page, to pick the Mamezu type.
        GetRealFolderPageSize(mPaperSize)
        'レイアウトの種別を取得
        Dim mMamezuAlignH As MamezuAlignH = cPageAttribute.GetMamezuAlignH(tmpPageNum)
        mMamezuSideMargin = MamezuBT
        'MamezuPageEdit.vb は呼び出さないこと。ここで呼ぶと初期表示時値観数が変更されてしまう
        Dim mType As MamezuType = GetMamezuType(tmpPageNum, mPaperSize)
        Select Case mType
            Case MamezuType.MM_Type1 '型１処理
                ' Type1 takes the full cell width less both margins and is always centered.
                ' Example: TCW 100, margin 5 gives width 90, height 67.5, left 5 and top CmH -
                ' 72.5.
                sMamezuRectF.sWidth = TCW - 2.0F * mMamezuSideMargin '豆図幅
                sMamezuRectF.sheight = sMamezuRectF.sWidth * 3 / 4 '豆図高さ
                sMamezuRectF.sLeft = (TCW - sMamezuRectF.sWidth) / 2  '豆図左座標
                sMamezuRectF.sTop_Renamed = CmH - (sMamezuRectF.sheight + mMamezuSideMargin) '豆図上座標

            Case MamezuType.MM_Type2
                ' Type2 takes half the cell height less two margins. Example: CmH 80, margin 5
                ' gives height 30 and width 40.
                sMamezuRectF.sheight = CmH / 2.0F - 2.0F * mMamezuSideMargin
                sMamezuRectF.sWidth = sMamezuRectF.sheight * 4 / 3  '豆図幅
                ' If the 4:3 width would not fit, width is clamped to TCW and height recomputed.
                ' For example, TCW 30 gives 30 by 22.5.
                If sMamezuRectF.sWidth >= TCW Then
                    sMamezuRectF.sWidth = TCW
                    sMamezuRectF.sheight = TCW * 3 / 4 '豆図高さ
                End If
                sMamezuRectF.sTop_Renamed = CmH - (sMamezuRectF.sheight + mMamezuSideMargin) '豆図上座標
                Select Case mMamezuAlignH
                    Case MamezuAlignH.MM_MamezuLeft
                        sMamezuRectF.sLeft = mMamezuSideMargin
                    Case MamezuAlignH.MM_MamezuRight
                        sMamezuRectF.sLeft = TCW - sMamezuRectF.sWidth - mMamezuSideMargin
                    Case MamezuAlignH.MM_MamezuCenter
                        sMamezuRectF.sLeft = (TCW - sMamezuRectF.sWidth) / 2 '豆図左座標
                End Select
            Case MamezuType.MM_Type3 '型3処理
                ' Type3 takes half the cell width less two margins, and the height follows at 4:3.
                sMamezuRectF.sWidth = TCW / 2.0F - 2.0F * mMamezuSideMargin '豆図幅
                sMamezuRectF.sheight = sMamezuRectF.sWidth * 3 / 4 '豆図高さ
                sMamezuRectF.sTop_Renamed = CmH - (sMamezuRectF.sheight + mMamezuSideMargin) '豆図上座標
                Select Case mMamezuAlignH
                    Case MamezuAlignH.MM_MamezuLeft
                        sMamezuRectF.sLeft = mMamezuSideMargin
                    Case MamezuAlignH.MM_MamezuRight
                        sMamezuRectF.sLeft = TCW - sMamezuRectF.sWidth - mMamezuSideMargin
                    Case MamezuAlignH.MM_MamezuCenter
                        sMamezuRectF.sLeft = (TCW - sMamezuRectF.sWidth) / 2 '豆図左座標
                End Select
            Case MamezuType.MM_Type4 '型4処理
                ' Type4 leaves a fixed 2 units of height and is centered vertically, so it is the
                ' only type not anchored to the bottom. Horizontal placement still uses the
                ' margin.
                sMamezuRectF.sheight = CmH - 2.0F
                sMamezuRectF.sWidth = sMamezuRectF.sheight * 4 / 3  '豆図幅
                sMamezuRectF.sTop_Renamed = (CmH - sMamezuRectF.sheight) / 2  '豆図上座標
                Select Case mMamezuAlignH
                    Case MamezuAlignH.MM_MamezuLeft
                        sMamezuRectF.sLeft = mMamezuSideMargin
                    Case MamezuAlignH.MM_MamezuRight
                        sMamezuRectF.sLeft = TCW - sMamezuRectF.sWidth - mMamezuSideMargin
                    Case MamezuAlignH.MM_MamezuCenter
                        sMamezuRectF.sLeft = (TCW - sMamezuRectF.sWidth) / 2 '豆図左座標
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Computes integer scale sizes for a picture from its size converted to pixels. The longer
    ''' side gets the target value and the other side follows the aspect ratio. Preview and print
    ''' use three times the pixel size, capped at 1000. Every other output mode blends toward that
    ''' by m_FileSizeValue percent.
    ''' </summary>
    Public Sub MamezuExCopyPicScaling(ByVal PicW As Single, ByVal PicH As Single, _
                                      ByRef ScaleW As Integer, ByRef ScaleH As Integer, _
                                      ByVal CP As vbReportOutPut)
        '印刷環境に依る隙間対応
        Dim mBaisu As Integer
        Dim mHoseiPicW As Integer
        Dim mHoseiPicH As Integer
        Dim mSizeFractionHosei As Integer
        Dim mTempPicW As Integer
        Dim mTempPicH As Integer
        ' Assigning Single to Integer rounds here, so the pixel sizes are whole numbers.
        mHoseiPicW = PicW * CMillToPixelX
        mHoseiPicH = PicH * CMillToPixelY
        mTempPicW = mHoseiPicW
        mTempPicH = mHoseiPicH
        If CP = vbReportOutPut.MM_Preview Or CP = vbReportOutPut.MM_Print Then
            If mHoseiPicW >= mHoseiPicH Then
                ' Example: 200 by 150 pixels gives 600 and 450. At 400 by 300, 1200 exceeds the
                ' cap, so the result is 1000 by 750.
                If mHoseiPicW * 3 <= 1000 Then mBaisu = mHoseiPicW * 3 Else mBaisu = 1000
                ScaleW = mBaisu
                ScaleH = CInt((ScaleW * mTempPicH) / mTempPicW)
            Else
                If mHoseiPicH * 3 <= 1000 Then mBaisu = mHoseiPicH * 3 Else mBaisu = 1000
                ScaleH = mBaisu
                ScaleW = CInt((ScaleH * mTempPicW) / mTempPicH)
            End If
        Else
            If mHoseiPicW >= mHoseiPicH Then
                If mHoseiPicW * 3 <= 1000 Then mBaisu = mHoseiPicW * 3 Else mBaisu = 1000
                ' Linear blend from 80 at m_FileSizeValue 0 to mBaisu at 100. Example: mBaisu 600
                ' at 50 gives 80 + 520 × 0.5 = 340.
                mSizeFractionHosei = CInt(80 + (mBaisu - 80) * m_FileSizeValue / 100)
                ' The result never falls below the picture's own pixel size. For example, at
                ' m_FileSizeValue 0 a 200-pixel side stays 200, not 80.
                If mSizeFractionHosei < mHoseiPicW Then mSizeFractionHosei = mHoseiPicW
                ScaleW = mSizeFractionHosei
                ScaleH = CInt((ScaleW * mTempPicH) / mTempPicW)
            Else
                If mHoseiPicH * 3 <= 1000 Then mBaisu = mHoseiPicH * 3 Else mBaisu = 1000
                mSizeFractionHosei = CInt(80 + (mBaisu - 80) * m_FileSizeValue / 100)
                If mSizeFractionHosei < mHoseiPicH Then mSizeFractionHosei = mHoseiPicH
                ScaleH = mSizeFractionHosei
                ScaleW = CInt((ScaleH * mTempPicW) / mTempPicH)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the picture frame in the Excel sheet only. Other output modes return immediately. The
    ''' frame runs from the cell's top-left corner over the converted picture size, in the page's
    ''' style and color.
    ''' </summary>
    Public Sub DrawPicBoxOuterLine(ByVal CP As vbReportOutPut, ByVal PageNum As Integer, ByVal CellCol As Integer, ByVal CellRow As Integer, ByVal PictW As Single, ByVal PictH As Single)
        If CP <> vbReportOutPut.MM_ExcelSave Then Exit Sub
        Dim t_W As Double, t_h As Double
        Dim mTempStyle1 As Integer
        Dim mTempStyle2 As Integer
        Dim mTempColorNo As Integer
        ' Width uses the same ColPoint step conversion as the positioning routines, and height
        ' uses the same 0.325 and RowFactor conversion.
        t_W = Int(PictW / ColPoint) * ColFactor + (-3.7851408984 / 1000 * PictW + 7.0303366856 / 100)
        t_h = PictH / 0.325 * RowFactor 'RowFactor:行移動定数

        mTempColorNo = GetAlbumRGBColor(GetPicStyleColor(PageNum))
        ' A first style of 0 leaves both style codes at 0. Any PicStyle2 value not listed also
        ' leaves both codes at 0.
        If GetPicStyle1(PageNum) = 0 Then
            mTempStyle1 = 0
        Else
            Select Case GetPicStyle2(PageNum)
                Case PicStyle2.MM_Kugire
                    mTempStyle1 = 1
                    mTempStyle2 = 1
                Case PicStyle2.MM_Gotsugo
                    mTempStyle1 = 1
                    mTempStyle2 = 20
                Case PicStyle2.MM_TenTen
                    mTempStyle1 = 3
                    mTempStyle2 = 1
                Case PicStyle2.MM_Kasane
                    mTempStyle1 = 4
                    mTempStyle2 = 1
            End Select
        End If
        With cPrinterSetting.PrintPreviewForm.XlsxReport1.Pos(CellCol, CellRow, CellCol, CellRow)
            'Rectangle関数だと枠線内部に一部四角い点線が表示されるため、LineTo関数で線分消去
            .Canvas.MoveTo(0, 0, xlsTOP)
            ' The four segments go clockwise from the origin and close back at (0, 0), and lengths
            ' are converted with CMillToTwipX.
            .Canvas.LineTo(t_W * CMillToTwipX, 0, mTempStyle1, mTempStyle2, mTempColorNo)
            .Canvas.LineTo(t_W * CMillToTwipX, t_h * CMillToTwipX, mTempStyle1, mTempStyle2, mTempColorNo)
            .Canvas.LineTo(0, t_h * CMillToTwipX, mTempStyle1, mTempStyle2, mTempColorNo)
            .Canvas.LineTo(0, 0, mTempStyle1, mTempStyle2, mTempColorNo)
        End With
    End Sub

    ''' <summary>
    ''' Builds a 400 by 300, 24-bit, white-filled bitmap and wraps it in an IPictureDisp. The result
    ''' is Nothing if the bitmap or picture cannot be created, or if anything throws.
    ''' </summary>
    Private Function MakeMamezuExCopyDummyPic() As stdOle.IPictureDisp
        Const FreeBitmapSizeW As Integer = 400
        Const FreeBitmapSizeH As Integer = 300

        Dim tmpBitmapInfo As BITMAPINFO

        Dim rc As RECTEx
        Dim hBr As Integer
        Dim hDc As Integer
        Dim hPoldBr As Integer
        Dim hWnd As Integer
        Dim hBitmap As Integer
        Dim pBits As Integer
        Dim hOldB As Integer

        Const IID_IPictureDisp = "{00020400-0000-0000-C000-000000000046}"
        Dim IPD As System.Guid = New System.Guid(IID_IPictureDisp)

        Dim Temp_tagPictDesc As tagPICTDESC
        Dim TempIPictureDisp As stdOle.IPictureDisp
        Dim HR As Integer
        TempIPictureDisp = Nothing

        Try
            'PICTDESC構造体を設定
            Temp_tagPictDesc.cbSizeofStruct = Marshal.SizeOf(Temp_tagPictDesc)
            Temp_tagPictDesc.PicType = 1
            Dim mFreeBitmapSizeW As Integer = FreeBitmapSizeW
            Dim mFreeBitmapSizeH As Integer = FreeBitmapSizeH
            'Picture オブジェクトを初期化
            TempIPictureDisp = Nothing
            'ビットマップ情報を初期化
            tmpBitmapInfo.Initialize()
            'ビットマップのヘッダのサイズを設定
            tmpBitmapInfo.bmiHeader.biSize = Marshal.SizeOf(tmpBitmapInfo.bmiHeader)
            'ビット数を24bitに再設定(GDI+用)
            tmpBitmapInfo.bmiHeader.biBitCount = 24
            '再倍率を設定
            tmpBitmapInfo.bmiHeader.biHeight = mFreeBitmapSizeH
            ' A positive biHeight makes the DIB bottom-up. For a solid fill this has no visible
            ' effect.
            tmpBitmapInfo.bmiHeader.biWidth = mFreeBitmapSizeW
            tmpBitmapInfo.bmiHeader.biPlanes = 1
            tmpBitmapInfo.bmiHeader.biCompression = BI_RGB
            'Window ハンドルの取得
            hWnd = GetDesktopWindow()
            Dim hWndDC As Integer = GetDC(hWnd)
            ' A desktop-compatible DC is used so the DIB matches the screen. A zero handle skips
            ' all drawing and leaves the result Nothing.
            hBitmap = CreateDIBSection(hWndDC, tmpBitmapInfo, DIB_RGB_COLORS, pBits, 0, 0)
            If hBitmap Then
                hDc = CreateCompatibleDC(hWndDC)
                'DCに選択
                hOldB = SelectObject(hDc, hBitmap)
                'バックカラーでビットマップを消去
                SetRect(rc, 0, 0, mFreeBitmapSizeW, mFreeBitmapSizeH)
                ' The white brush fills the full rectangle. The old brush and old bitmap are
                ' selected back before the brush and DC are deleted, leaving the bitmap free to
                ' hand to OLE.
                hBr = CreateSolidBrush(RGB(255, 255, 255))
                hPoldBr = SelectObject(hDc, hBr)
                FillRect(hDc, rc, hBr)
                '旧ブラシを選択し戻す
                SelectObject(hDc, hPoldBr)
                '新ブラシを削除
                DeleteObject(hBr)
                '旧ビットマップを選択し戻す
                SelectObject(hDc, hOldB)
                DeleteDC(hDc)
                Temp_tagPictDesc.Handle = hBitmap
                ' Passing 1 as fOwn makes the picture object own the bitmap handle, so the bitmap
                ' is freed with the picture.
                HR = OleCreatePictureIndirect(Temp_tagPictDesc, IPD, 1, TempIPictureDisp)
                ' A non-negative HRESULT means success. The local is cleared so the returned
                ' picture is the only reference this method holds.
                If HR >= 0 Then
                    MakeMamezuExCopyDummyPic = TempIPictureDisp
                    TempIPictureDisp = Nothing
                End If
            End If

            ' The screen DC is released on the normal path. An exception skips this line, and the
            ' empty Catch returns Nothing.
            ReleaseDC(hWnd, hWndDC)
        Catch
        End Try
    End Function
End Module
