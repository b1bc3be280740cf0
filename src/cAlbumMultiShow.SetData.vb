' Loads one album's saved settings and data from the per-album tempAlbum* stores into the
' module-level working variables, and into fields of cAlbumMultiShow's companion modules and
' frmAlbum, so that the selected tab's album becomes the one being shown and edited.
' AlbumMultiShowSetData first converts the tab index with GetAlbumIndex. It then copies scalar
' values, gives each non-empty stored array a fresh working array of the same length, and fills
' the fixed multi-dimensional tables slot by slot. Finally it calls SetObject, falls back to the
' default printer when the stored one fails IsPrinterValid, and recomputes the automatic resize
' size through CalcAutoResizedPicSize. m_FlagDraw is True while the copy runs and is cleared again
' whether the copy finishes or throws.
Partial Module cAlbumMultiShow
    '全てのフォーム用変数




    '表示タブを設定　frmAlbumMultiShowに適切なデータをコピー
    Public Sub AlbumMultiShowSetData(ByVal tmpTabIndex As Integer)
        ' A tab index of -1 returns at once, so every working variable keeps the previous album's
        ' values.
        If tmpTabIndex = -1 Then Exit Sub
        ' While m_ThumbNailPrintBusy is True the call returns without changing anything, leaving
        ' the current album's data in place.
        If m_ThumbNailPrintBusy = True Then Exit Sub

        ' Any exception thrown below is swallowed and the Catch only clears m_FlagDraw. A failure
        ' partway through therefore leaves the working variables mixed: those already assigned
        ' come from the new album, the rest still from the previous one.
        Try
            ' m_FlagDraw stays True for the whole copy and is reset on both exit paths at the end
            ' of the Try block.
            m_FlagDraw = True

            ' From here on tmpTabIndex holds the converted album index. Every tempAlbum* lookup,
            ' SetObject and CalcAutoResizedPicSize all receive this converted value, not the raw
            ' tab index.
            tmpTabIndex = GetAlbumIndex(tmpTabIndex)

            'ページただし書きを設定  FlagTYArrayを設定してBandを定義するほう向き
            FlagTYArray = tempAlbumFlagTYArray(tmpTabIndex)

            'タブインデックス、選択されているタブnum、について
            m_SelectedTabNum = tempAlbumSelectedTabNum(tmpTabIndex)
            'ページ総数
            LastPicNum = tempAlbumLastPicNum(tmpTabIndex)
            'トータルページ
            m_TotalpageNum = tempAlbumTotalpageNum(tmpTabIndex)

            'データを設定
            m_FlagPaperSize = tempAlbumFlagPaperSize(tmpTabIndex)

            ' Each array block follows the same pattern. When the stored array has an upper bound
            ' of 0 or more, a new array is created and the stored elements are copied into it. For
            ' example, an upper bound of 11 gives New String(11), which has 12 elements, and all
            ' 12 are copied. When GetUbound is below 0, the block is skipped and the working array
            ' keeps whatever it held before.
            If GetUbound(tempAlbumPicArray(tmpTabIndex), 0) >= 0 Then
                PicArray = New String(GetUbound(tempAlbumPicArray(tmpTabIndex), 0)) {}
                ' PicArray is replaced before GetLastPicNum is called just below. That call's
                ' result overwrites the LastPicNum value read from tempAlbumLastPicNum earlier.
                Array.Copy(tempAlbumPicArray(tmpTabIndex), PicArray, tempAlbumPicArray(tmpTabIndex).Length)
            End If

            'ページ総数
            LastPicNum = GetLastPicNum()


            If GetUbound(tempAlbumTitleArray(tmpTabIndex), 0) >= 0 Then
                TitleArray = New String(GetUbound(tempAlbumTitleArray(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumTitleArray(tmpTabIndex), TitleArray, tempAlbumTitleArray(tmpTabIndex).Length)
            End If

            If GetUbound(tempAlbumCommentArray(tmpTabIndex), 0) >= 0 Then
                CommentArray = New String(GetUbound(tempAlbumCommentArray(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumCommentArray(tmpTabIndex), CommentArray, tempAlbumCommentArray(tmpTabIndex).Length)
            End If

            If GetUbound(tempAlbumHeaderArray(tmpTabIndex), 0) >= 0 Then
                HeaderArray = New String(GetUbound(tempAlbumHeaderArray(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumHeaderArray(tmpTabIndex), HeaderArray, tempAlbumHeaderArray(tmpTabIndex).Length)
            End If

            If GetUbound(tempAlbumFooterArray(tmpTabIndex), 0) >= 0 Then
                FooterArray = New String(GetUbound(tempAlbumFooterArray(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumFooterArray(tmpTabIndex), FooterArray, tempAlbumFooterArray(tmpTabIndex).Length)
            End If

            If GetUbound(tempAlbumRTFCommentArray(tmpTabIndex), 0) >= 0 Then
                RTFCommentArray = New String(GetUbound(tempAlbumRTFCommentArray(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumRTFCommentArray(tmpTabIndex), RTFCommentArray, tempAlbumRTFCommentArray(tmpTabIndex).Length)
            End If

            If GetUbound(tempAlbumRTFTitleArray(tmpTabIndex), 0) >= 0 Then
                RTFTitleArray = New String(GetUbound(tempAlbumRTFTitleArray(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumRTFTitleArray(tmpTabIndex), RTFTitleArray, tempAlbumRTFTitleArray(tmpTabIndex).Length)
            End If

            If GetUbound(tempAlbumRTFHeaderArray(tmpTabIndex), 0) >= 0 Then
                RTFHeaderArray = New String(GetUbound(tempAlbumRTFHeaderArray(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumRTFHeaderArray(tmpTabIndex), RTFHeaderArray, tempAlbumRTFHeaderArray(tmpTabIndex).Length)
            End If

            If GetUbound(tempAlbumRTFFooterArray(tmpTabIndex), 0) >= 0 Then
                RTFFooterArray = New String(GetUbound(tempAlbumRTFFooterArray(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumRTFFooterArray(tmpTabIndex), RTFFooterArray, tempAlbumRTFFooterArray(tmpTabIndex).Length)
            End If

            'ページデータ。ただし書き関連のデータをコピー
            If GetUbound(tempAlbumPageInfo(tmpTabIndex), 0) >= 0 Then
                ' Page information is copied element by element into a new PageInfo array of the
                ' stored length, like the string arrays above.
                tmPageInfo = New PageInfo(GetUbound(tempAlbumPageInfo(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumPageInfo(tmpTabIndex), tmPageInfo, tempAlbumPageInfo(tmpTabIndex).Length)
            End If

            'mamezu用画像02 current
            If GetUbound(tempAlbumMamezuPicArray(tmpTabIndex), 0) >= 0 Then
                ' The three mamezu arrays that follow each take their length from their own stored
                ' array.
                MamezuPicArray = New String(GetUbound(tempAlbumMamezuPicArray(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumMamezuPicArray(tmpTabIndex), MamezuPicArray, tempAlbumMamezuPicArray(tmpTabIndex).Length)
            End If
            'mamezu表示 current
            If GetUbound(tempAlbumMamezuShowArray(tmpTabIndex), 0) >= 0 Then
                MamezuShowArray = New Boolean(GetUbound(tempAlbumMamezuShowArray(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumMamezuShowArray(tmpTabIndex), MamezuShowArray, tempAlbumMamezuShowArray(tmpTabIndex).Length)
            End If
            'mamezuサイズ current
            If GetUbound(tempAlbumMamezuSizeArray(tmpTabIndex), 0) >= 0 Then
                MamezuSizeArray = New cAlbumMamezuArray.EnumMamezuSize(GetUbound(tempAlbumMamezuSizeArray(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumMamezuSizeArray(tmpTabIndex), MamezuSizeArray, tempAlbumMamezuSizeArray(tmpTabIndex).Length)
            End If

            m_SelectedPicSheetNum = tempAlbumSelectedPicSheetNum(tmpTabIndex)
            m_FlagSelectedPaper = tempAlbumFlagSelectedPaper(tmpTabIndex)


            'ページマージン関連
            For i As Integer = 0 To GetUbound(Lmargin, 0)
                ' The margin stores are two-dimensional, indexed by slot and then album. The loop
                ' bound comes from the working array, so each store needs at least as many slots
                ' in its first dimension as the working array has.
                Lmargin(i) = tempAlbumLmargins(i, tmpTabIndex)
            Next
            For i As Integer = 0 To GetUbound(Rmargin, 0)
                Rmargin(i) = tempAlbumRmargins(i, tmpTabIndex)
            Next
            For i As Integer = 0 To GetUbound(Umargin, 0)
                Umargin(i) = tempAlbumUmargins(i, tmpTabIndex)
            Next
            For i As Integer = 0 To GetUbound(Dmargin, 0)
                Dmargin(i) = tempAlbumDmargins(i, tmpTabIndex)
            Next

            ' Same pattern as the margins: the slot count is taken from tmNumberInfomation, and
            ' the album index is the second subscript of the store.
            For i As Integer = 0 To GetUbound(tmNumberInfomation, 0)
                tmNumberInfomation(i) = tempAlbumNumberInfomations(i, tmpTabIndex)
            Next

            m_PageNumFormat = tempAlbumPageNumFormat(tmpTabIndex)
            m_PageStartNum = tempAlbumPageStartNum(tmpTabIndex)

            OptWH = tempAlbumOptWH(tmpTabIndex)

            m_FlagKeisenShow = tempAlbumFlagKeisenShow(tmpTabIndex)
            m_FlagTitleShowRoundNumber = tempAlbumFlagTitleShowRoundNumber(tmpTabIndex)
            ' m_FlagCommentKeisenDraw has no per-album store here. It is always set to the
            ' just-restored m_FlagKeisenShow value.
            m_FlagCommentKeisenDraw = m_FlagKeisenShow
            m_FlagYohakuShow = tempAlbumFlagYohakuShow(tmpTabIndex)

            mPicNum.m_TitleShowOneSelect = tempAlbumTitleShowOneSelect(tmpTabIndex)
            mPicNum.m_CommentShowMultiSelect = tempAlbumCommentShowMultiSelect(tmpTabIndex)

            ' Unlike the margin loops, this bound comes from the stored table's first dimension,
            ' so mPicNum.m_ShowSelectOrder must have at least that many elements.
            For i As Integer = 0 To GetUbound(tempAlbumShowSelectOrders, 0)
                mPicNum.m_ShowSelectOrder(i) = tempAlbumShowSelectOrders(i, tmpTabIndex)
            Next

            ' These picture-number and date settings are written into fields of mPicNum, not this
            ' module.
            mPicNum.m_FileExtention = tempAlbumFileExtention(tmpTabIndex)

            mPicNum.m_PicNumFormat = tempAlbumPicNumFormat(tmpTabIndex)
            mPicNum.m_strPicNumFormatLeft = tempAlbumstrPicNumFormatLeft(tmpTabIndex)
            mPicNum.m_strPicNumFormatRight = tempAlbumstrPicNumFormatRight(tmpTabIndex)
            mPicNum.m_PicStartNum = tempAlbumPicStartNum(tmpTabIndex)
            mPicNum.m_PictureDateFormat = tempAlbumPictureDateFormat(tmpTabIndex)
            mPicNum.m_FlagDatePrefix = tempAlbumFlagDatePrefix(tmpTabIndex)
            mPicNum.m_strDatePrefix = tempAlbumstrDatePrefix(tmpTabIndex)

            m_FlagTBSelect = tempAlbumFlagTBSelect(tmpTabIndex)

            'Cell Space関連
            m_FlagPosition = tempAlbumFlagPosition(tmpTabIndex)
            m_TBSpace = tempAlbumTBSpace(tmpTabIndex)
            m_LRSpace = tempAlbumLRSpace(tmpTabIndex)

            m_NumFontName = tempAlbumNumFontName(tmpTabIndex)
            m_NumFontSize = tempAlbumNumFontSize(tmpTabIndex)

            'レイアウト関連
            LayoutType = tempAlbumLayoutType(tmpTabIndex)
            m_FlagStepByStepInput = tempAlbumFlagStepByStepInput(tmpTabIndex)

            ' These values are written directly into shared fields of cAlbumObjectDraw, so that
            ' module sees the new album's settings without any further call.
            cAlbumObjectDraw.m_OptPicInfoIndex = tempAlbumOptPicInfoIndex(tmpTabIndex)
            cAlbumObjectDraw.m_OptInsertTargetIndex = tempAlbumOptInsertTargetIndex(tmpTabIndex)

            cAlbumObjectDraw.m_SATUEIBIFormatIndex = tempAlbumSATUEIBIFormatIndex(tmpTabIndex)
            cAlbumObjectDraw.m_CheckPrefixIndex = tempAlbumCheckPrefixIndex(tmpTabIndex)
            cAlbumObjectDraw.m_CheckSuffixIndex = tempAlbumCheckSuffixIndex(tmpTabIndex)
            cAlbumObjectDraw.m_strPrefix = tempAlbumstrPrefix(tmpTabIndex)

            cAlbumObjectDraw.m_SATUEIBIArrangeIndex = tempAlbumSATUEIBIArrangeIndex(tmpTabIndex)
            cAlbumObjectDraw.m_strFormat = tempAlbumstrFormat(tmpTabIndex)
            cAlbumObjectDraw.m_AlphaBlend = tempAlbumAlphaBlend(tmpTabIndex)

            cAlbumObjectDraw.m_SATUEIBIFontNameIndex = tempAlbumSATUEIBIFontNameIndex(tmpTabIndex)
            cAlbumObjectDraw.m_SATUEIBIFlagFontBold = tempAlbumSATUEIBIFlagFontBold(tmpTabIndex)
            cAlbumObjectDraw.m_SATUEIBIFontSizeIndex = tempAlbumSATUEIBIFontSizeIndex(tmpTabIndex)
            cAlbumObjectDraw.m_SATUEIBIBackColorIndex = tempAlbumSATUEIBIBackColorIndex(tmpTabIndex)
            cAlbumObjectDraw.m_SATUEIBIFontColorIndex = tempAlbumSATUEIBIFontColorIndex(tmpTabIndex)

            cAlbumObjectDraw.m_FlagSATUEIBIFontBordered = tempAlbumSATUEIBIFlagFontBordered(tmpTabIndex)
            cAlbumObjectDraw.m_SATUEIBIFontBorderColorIndex = tempAlbumSATUEIBIFontBorderColorIndex(tmpTabIndex)
            cAlbumObjectDraw.m_SATUEIBIFontBorderWeight = tempAlbumSATUEIBIFontBorderWeight(tmpTabIndex)

            m_FlagCommentAlign = tempAlbumFlagCommentAlign(tmpTabIndex)
            m_FlagTCAlternated = tempAlbumFlagTCAlternated(tmpTabIndex)

            m_MaxPicNum = tempAlbumMaxPicNum(tmpTabIndex)
            cAlbumMamezuArray.m_MaxMamezuNum = tempAlbumMaxMamezuNum(tmpTabIndex)

            'cAlbumLayout用AlbumThumbBitmap
            If GetUbound(tempAlbumThumbBitmap(tmpTabIndex), 0) >= 0 Then
                ' Thumbnail bitmaps and the per-picture size rate, alignment and info arrays below
                ' are copied with the same non-empty check and same-length copy used for the
                ' string arrays.
                m_AlbumThumbBitmap = New AlbumThumbBitmap(GetUbound(tempAlbumThumbBitmap(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumThumbBitmap(tmpTabIndex), m_AlbumThumbBitmap, tempAlbumThumbBitmap(tmpTabIndex).Length)
            End If

            If GetUbound(tempAlbumPicSizeRates(tmpTabIndex), 0) >= 0 Then
                m_PicSizeRates = New cPicSizeRate.EnumPicSizeRate(GetUbound(tempAlbumPicSizeRates(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumPicSizeRates(tmpTabIndex), m_PicSizeRates, tempAlbumPicSizeRates(tmpTabIndex).Length)
            End If

            If GetUbound(tempAlbumPicAlignH(tmpTabIndex), 0) >= 0 Then
                m_PicAlignH = New mObjectCommon.nAlignH(GetUbound(tempAlbumPicAlignH(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumPicAlignH(tmpTabIndex), m_PicAlignH, tempAlbumPicAlignH(tmpTabIndex).Length)
            End If
            If GetUbound(tempAlbumPicAlignV(tmpTabIndex), 0) >= 0 Then
                m_PicAlignV = New mObjectCommon.nAlignV(GetUbound(tempAlbumPicAlignV(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumPicAlignV(tmpTabIndex), m_PicAlignV, tempAlbumPicAlignV(tmpTabIndex).Length)
            End If

            If GetUbound(tempAlbumPicInfo(tmpTabIndex), 0) >= 0 Then
                m_AlbumPicInfo = New AlbumPicInfo(GetUbound(tempAlbumPicInfo(tmpTabIndex), 0)) {}
                Array.Copy(tempAlbumPicInfo(tmpTabIndex), m_AlbumPicInfo, tempAlbumPicInfo(tmpTabIndex).Length)
            End If

            ' The index-related size, contents and font settings are plain scalar copies from the
            ' album's entry.
            m_IndexSize = tempAlbumIndexSize(tmpTabIndex)
            m_IndexContents = tempAlbumIndexContents(tmpTabIndex)
            m_IndexFontName = tempAlbumIndexFontName(tmpTabIndex)
            m_IndexFontBold = tempAlbumIndexFontBold(tmpTabIndex)
            m_IndexFontSize = tempAlbumIndexFontSize(tmpTabIndex)
            m_IndexFontColorIndex = tempAlbumIndexFontColorIndex(tmpTabIndex)


            'レイアウトスタイルデータのコピー
            For i As Integer = 0 To 3
                ' The layout name and style tables have fixed bounds of 4 by 6 by 10, so each copy
                ' fills 240 entries. The album index is the fourth subscript of each store. These
                ' hard-coded bounds have to match the declared sizes of tmLayoutName, tmStyle and
                ' their stores.
                For j As Integer = 0 To 5
                    For k As Integer = 0 To 9
                        tmLayoutName(i, j, k) = tempAlbumLayoutNames(i, j, k, tmpTabIndex)
                        tmStyle(i, j, k) = tempAlbumStyles(i, j, k, tmpTabIndex)
                    Next
                Next
            Next

            'タブの3属性、　つまりどのタブをクリックすると編集場所が変わるか、をコントロールする変数
            m_PageNumL = tempAlbumPageNumL(tmpTabIndex)
            ' ChangeIndex is assigned on frmAlbum itself rather than on a module variable.
            frmAlbum.ChangeIndex = tempAlbumChabgeIndex(tmpTabIndex)

            ' Column style, thumbnail size and the title, comment and layout-name column widths
            ' are restored per album, so each tab keeps its own list appearance.
            m_FlagColStyle = tempFlagColStyle(tmpTabIndex)
            m_AlbumThumbNailSize = tempAlbumThumbNailSize(tmpTabIndex)
            m_Col1TitleWidth = tempCol1TitleWidth(tmpTabIndex)
            m_Col1CommentWidth = tempCol1CommentWidth(tmpTabIndex)
            m_Col3TitleWidth = tempCol3TitleWidth(tmpTabIndex)
            m_Col3CommentWidth = tempCol3CommentWidth(tmpTabIndex)
            m_Col5TitleWidth = tempCol5TitleWidth(tmpTabIndex)
            m_Col5CommentWidth = tempCol5CommentWidth(tmpTabIndex)
            m_ColPageLayoutNameWidth = tempColPageLayoutNameWidth(tmpTabIndex)
            m_FlagDisplayStyle = tempFlagDisplayStyle(tmpTabIndex)

            m_FlagPicAutoRotation = tempAlbumFlagPicAutoRotation(tmpTabIndex)

            'オブジェクトの設定
            SetObject(tmpTabIndex)

            ' SetObject has already run at this point. Inside that call, the data folder path and
            ' the printer and paper values restored below still hold the previous album's
            ' settings.
            m_AlbumDataFolderPath = tempAlbumTempDataFolderPath(tmpTabIndex)

            PrinterDeviceName = tempPrinterDeviceName(tmpTabIndex)
            ' When the stored printer name fails IsPrinterValid, a temporary PrintDocument
            ' supplies the system's default printer name. It is disposed as soon as the name has
            ' been read.
            If IsPrinterValid(PrinterDeviceName) = False Then
                Dim pd As New System.Drawing.Printing.PrintDocument
                PrinterDeviceName = pd.PrinterSettings.PrinterName
                pd.Dispose()
            End If
            ' The user-paper printer name and paper sizes are copied as stored, with no validity
            ' check.
            UserPaperPrinterDeviceName = tempUserPaperPrinterDeviceName(tmpTabIndex)
            m_UserPaperName = tempUserPaperName(tmpTabIndex)
            m_DefaultUserPaperName = tempDefaultUserPaperName(tmpTabIndex)
            mUserTate = tempUserTate(tmpTabIndex)
            mUserYoko = tempUserYoko(tmpTabIndex)

            ' The automatic size is always computed for picture 0 and uses m_PicQualityIndex,
            ' which this method does not restore. The resulting width and height are written back
            ' into m_AlbumResizeAutoSetting through the ByRef arguments.
            CalcAutoResizedPicSize(tmpTabIndex, 0, m_PicQualityIndex, m_AlbumResizeAutoSetting.bW, m_AlbumResizeAutoSetting.bH)

            ' The computed auto setting becomes the active PicResizeSetting only when the panorama
            ' setting is off and the user's resize method is MM_Auto. In every other case the
            ' active setting is left unchanged.
            If m_AlbumResizeSetting.FlagPanoramaSetting = False Then
                If m_AlbumResizeAuto_UserSetting = EnumAlbumResizeMethod.MM_Auto Then
                    m_AlbumResizeSetting.PicResizeSetting = m_AlbumResizeAutoSetting
                End If
            End If

            ' This is cleared here on success and again in the Catch on failure, so the flag never
            ' stays True after the method returns.
            m_FlagDraw = False
        Catch
            m_FlagDraw = False
        End Try

    End Sub

    ''' <summary>
    ''' 自動リサイズの幅 bW・高さ bH：品質レベル QualityIndex（m_PicQualityIndex）の画素数
    ''' （0=0.1 1=0.5 2=1.0 3=2.0 4=3.0 百万画素）になる 4:3 の大きさ。
    ''' </summary>
    Public Sub CalcAutoResizedPicSize(ByVal AlbumIndex As Integer, ByVal PicNum As Integer, ByVal QualityIndex As Integer, ByRef bW As Integer, ByRef bH As Integer)
        ' QualityIndex selects the target megapixel count. Any value outside 0 to 4 throws
        ' IndexOutOfRangeException; when called from AlbumMultiShowSetData, that exception is
        ' absorbed by its Catch.
        Dim MegaPixels() As Single = {0.1, 0.5, 1.0, 2.0, 3.0}
        ' The width solves w × h = pixel count with h = 3w/4, which gives w = √(pixels × 4/3). For
        ' index 2 this is √(1,000,000 × 4/3) ≈ 1154.7, which CInt rounds to 1155.
        bW = CInt(Math.Sqrt(MegaPixels(QualityIndex) * 1000000 * 4 / 3))
        ' The height is derived from the already-rounded width. Continuing the example, 1155 × 3/4
        ' = 866.25 rounds to 866, and 1155 × 866 is about 1.0 million pixels.
        bH = CInt(bW * 3 / 4)
    End Sub

End Module
