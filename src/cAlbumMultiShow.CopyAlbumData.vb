' Copies one album slot's stored layout, content and print settings into another slot of the
' parallel temp arrays shared across the cAlbumMultiShow module. Both slot numbers are first
' remapped through GetAlbumIndex. The source's page count, and the picture count derived from it,
' then set the bounds for resizing the destination's per-page and per-picture arrays. Many of
' those arrays are resized, cleared to empty strings and filled from the source, while a few are
' sized to the source array's own bound or to a shared global array instead. Multi-dimensional
' settings are copied along their album-slot dimension, thumbnail handles go through CopyBitmap,
' and the routine ends by handing off to CopyAlbumGroupObject.
Option Strict Off
Option Explicit On

Partial Module cAlbumMultiShow
    '■Single版の　cDrawPicture.VB     からコピー！！
    '■Single版の　cDrawPicture.VBから　コピー！

#Region "アルバムレイアウト情報"

    '表示スタイル（アルバムの場合は、単発や、見開きやタイチではなく、まとめあげの内容をチェック）　2009/08/22

    '3) スタイル変更が必要なのに、インデックスがない場合


    ' コマ内スタイル（カラムスタイルの決定）

    '■「カラムスタイル」 2段の場合の表示方法    【コマ内スタイル】


    '【コマ内スタイル】


    '【プロパティウィンドウについて】

    '【用紙サイズ設定】

#End Region


    ''' <summary>
    ''' Both indices are passed by value, so the remapping below changes only local copies and the
    ''' caller's numbers stay as given.
    ''' </summary>
    Private Sub CopyAlbumData(SrcIndex As Integer, DestIndex As Integer)

        '>>E.Ari.iインデックスを変換（17以降の場合に変換する）
        DestIndex = GetAlbumIndex(DestIndex)
        ' Every access after this point uses the mapped values, so the raw numbers passed in never
        ' index the arrays directly.
        SrcIndex = GetAlbumIndex(SrcIndex)

        Dim i, j As Integer
        Dim k, totalpicnumber As Integer
        Dim totalpagenum As Integer

        ' Only the source's page count drives the resizing below; whatever page count the
        ' destination held before is replaced further down.
        totalpagenum = tempAlbumTotalpageNum(SrcIndex)
        ' GetTotalKosu turns the page count into the upper bound used for every per-picture array.
        ' For example, if it returns 11, those arrays end up with 12 elements, indices 0 to 11.
        totalpicnumber = cPageAttribute.GetTotalKosu(totalpagenum)


        'まず、その部分の配列を、初期化
        tempAlbumFlagTYArray(DestIndex) = tempAlbumFlagTYArray(SrcIndex)
        tempAlbumSelectedTabNum(DestIndex) = tempAlbumSelectedTabNum(SrcIndex)
        tempAlbumLastPicNum(DestIndex) = tempAlbumLastPicNum(SrcIndex)
        ' Copying the page count keeps the destination's stored count consistent with the
        ' page-sized arrays resized below.
        tempAlbumTotalpageNum(DestIndex) = tempAlbumTotalpageNum(SrcIndex)

        tempAlbumFlagPaperSize(DestIndex) = tempAlbumFlagPaperSize(SrcIndex)

        ' ReDim Preserve grows or truncates the destination's picture list to totalpicnumber as
        ' its upper bound, so any pictures past that bound in the old destination are dropped.
        ReDim Preserve tempAlbumPicArray(DestIndex)(totalpicnumber)

        For i = 0 To cDrawPicture.GetUbound(tempAlbumPicArray(DestIndex), 0)
            'まず、以前のデータを初期化する
            tempAlbumPicArray(DestIndex)(i) = String.Empty
        Next i

        ' This reads source indices 0 through totalpicnumber, so the source's picture list must
        ' reach at least that upper bound.
        For i = 0 To totalpicnumber
            tempAlbumPicArray(DestIndex)(i) = tempAlbumPicArray(SrcIndex)(i)
        Next

        ' Titles and comments follow the same resize, clear and copy pattern as the picture list,
        ' bounded by the picture count.
        ReDim Preserve tempAlbumTitleArray(DestIndex)(totalpicnumber)

        For i = 0 To cDrawPicture.GetUbound(tempAlbumTitleArray(DestIndex), 0)
            'まず、以前のデータを初期化する
            tempAlbumTitleArray(DestIndex)(i) = String.Empty
        Next i

        For i = 0 To totalpicnumber
            tempAlbumTitleArray(DestIndex)(i) = tempAlbumTitleArray(SrcIndex)(i)
        Next

        ReDim Preserve tempAlbumCommentArray(DestIndex)(totalpicnumber)

        For i = 0 To cDrawPicture.GetUbound(tempAlbumCommentArray(DestIndex), 0)
            'まず、以前のデータを初期化する
            tempAlbumCommentArray(DestIndex)(i) = String.Empty
        Next i

        For i = 0 To totalpicnumber
            tempAlbumCommentArray(DestIndex)(i) = tempAlbumCommentArray(SrcIndex)(i)
        Next

        ' Headers and footers are kept per page, so these arrays use totalpagenum rather than the
        ' picture count as their upper bound.
        ReDim Preserve tempAlbumHeaderArray(DestIndex)(totalpagenum)

        For i = 0 To cDrawPicture.GetUbound(tempAlbumHeaderArray(DestIndex), 0)
            'まず、以前のデータを初期化する
            tempAlbumHeaderArray(DestIndex)(i) = String.Empty
        Next i

        For i = 0 To totalpagenum
            tempAlbumHeaderArray(DestIndex)(i) = tempAlbumHeaderArray(SrcIndex)(i)
        Next

        ReDim Preserve tempAlbumFooterArray(DestIndex)(totalpagenum)

        For i = 0 To cDrawPicture.GetUbound(tempAlbumFooterArray(DestIndex), 0)
            'まず、以前のデータを初期化する
            tempAlbumFooterArray(DestIndex)(i) = String.Empty
        Next i

        For i = 0 To totalpagenum
            tempAlbumFooterArray(DestIndex)(i) = tempAlbumFooterArray(SrcIndex)(i)
        Next

        ' Unlike the plain comment array, this one is sized to the upper bound of the shared
        ' cPublicVar.RTFCommentArray, while only indices up to totalpicnumber are copied. With a
        ' shared bound of 50 and totalpicnumber of 11, indices 12 to 50 stay as the empty strings
        ' set by the clearing loop. The shared bound must be at least totalpicnumber for the copy
        ' to stay in range.
        ReDim Preserve tempAlbumRTFCommentArray(DestIndex)(cDrawPicture.GetUbound(cPublicVar.RTFCommentArray, 0))

        For i = 0 To cDrawPicture.GetUbound(tempAlbumRTFCommentArray(DestIndex), 0)
            tempAlbumRTFCommentArray(DestIndex)(i) = String.Empty
        Next i
        For i = 0 To totalpicnumber
            tempAlbumRTFCommentArray(DestIndex)(i) = tempAlbumRTFCommentArray(SrcIndex)(i)
        Next

        ' RTF titles, unlike RTF comments, are bounded by the picture count, so the clearing loop
        ' and the copy cover the same range.
        ReDim Preserve tempAlbumRTFTitleArray(DestIndex)(totalpicnumber)

        For i = 0 To cDrawPicture.GetUbound(tempAlbumRTFTitleArray(DestIndex), 0)
            tempAlbumRTFTitleArray(DestIndex)(i) = String.Empty
        Next i
        For i = 0 To totalpicnumber
            tempAlbumRTFTitleArray(DestIndex)(i) = tempAlbumRTFTitleArray(SrcIndex)(i)
        Next

        ' RTF headers and footers are per page, like their plain counterparts.
        ReDim Preserve tempAlbumRTFHeaderArray(DestIndex)(totalpagenum)

        For i = 0 To cDrawPicture.GetUbound(tempAlbumRTFHeaderArray(DestIndex), 0)
            'まず、以前のデータを初期化する
            tempAlbumRTFHeaderArray(DestIndex)(i) = String.Empty
        Next i

        For i = 0 To totalpagenum
            tempAlbumRTFHeaderArray(DestIndex)(i) = tempAlbumRTFHeaderArray(SrcIndex)(i)
        Next

        ReDim Preserve tempAlbumRTFFooterArray(DestIndex)(totalpagenum)

        For i = 0 To cDrawPicture.GetUbound(tempAlbumRTFFooterArray(DestIndex), 0)
            'まず、以前のデータを初期化する
            tempAlbumRTFFooterArray(DestIndex)(i) = String.Empty
        Next i

        For i = 0 To totalpagenum
            tempAlbumRTFFooterArray(DestIndex)(i) = tempAlbumRTFFooterArray(SrcIndex)(i)
        Next

        ' Page info has no clearing pass; the copy spans the whole resized range, so each element
        ' is overwritten with the source's value.
        ReDim Preserve tempAlbumPageInfo(DestIndex)(totalpagenum)

        For i = 0 To totalpagenum
            tempAlbumPageInfo(DestIndex)(i) = tempAlbumPageInfo(SrcIndex)(i)
        Next

        ' Mamezu pictures use the clear-then-copy pattern. The show and size arrays below skip the
        ' clearing pass and are overwritten directly across the same picture range.
        ReDim Preserve tempAlbumMamezuPicArray(DestIndex)(totalpicnumber)

        For i = 0 To cDrawPicture.GetUbound(tempAlbumMamezuPicArray(DestIndex), 0)
            'まず、以前のデータを初期化する
            tempAlbumMamezuPicArray(DestIndex)(i) = String.Empty
        Next i

        For i = 0 To totalpicnumber
            tempAlbumMamezuPicArray(DestIndex)(i) = tempAlbumMamezuPicArray(SrcIndex)(i)
        Next

        ReDim Preserve tempAlbumMamezuShowArray(DestIndex)(totalpicnumber)

        For i = 0 To totalpicnumber
            tempAlbumMamezuShowArray(DestIndex)(i) = tempAlbumMamezuShowArray(SrcIndex)(i)
        Next

        ReDim Preserve tempAlbumMamezuSizeArray(DestIndex)(totalpicnumber)

        For i = 0 To totalpicnumber
            tempAlbumMamezuSizeArray(DestIndex)(i) = tempAlbumMamezuSizeArray(SrcIndex)(i)
        Next

        ' The single-valued settings from here on are copied slot to slot by plain assignment of
        ' each stored value.
        tempAlbumSelectedPicSheetNum(DestIndex) = tempAlbumSelectedPicSheetNum(SrcIndex)

        tempAlbumFlagSelectedPaper(DestIndex) = tempAlbumFlagSelectedPaper(SrcIndex)

        ' The margin arrays are two-dimensional with the album slot in the second dimension, so
        ' each loop walks the first dimension and copies one column from source to destination.
        For i = 0 To cDrawPicture.GetUbound(tempAlbumLmargins, 0)
            tempAlbumLmargins(i, DestIndex) = tempAlbumLmargins(i, SrcIndex)
        Next i

        For i = 0 To cDrawPicture.GetUbound(tempAlbumRmargins, 0)
            tempAlbumRmargins(i, DestIndex) = tempAlbumRmargins(i, SrcIndex)
        Next i

        For i = 0 To cDrawPicture.GetUbound(tempAlbumUmargins, 0)
            tempAlbumUmargins(i, DestIndex) = tempAlbumUmargins(i, SrcIndex)
        Next i

        For i = 0 To cDrawPicture.GetUbound(tempAlbumDmargins, 0)
            tempAlbumDmargins(i, DestIndex) = tempAlbumDmargins(i, SrcIndex)
        Next i

        ' The number settings use the same column layout as the margins.
        For i = 0 To cDrawPicture.GetUbound(tempAlbumNumberInfomations, 0)
            tempAlbumNumberInfomations(i, DestIndex) = tempAlbumNumberInfomations(i, SrcIndex)
        Next i

        tempAlbumOptWH(DestIndex) = tempAlbumOptWH(SrcIndex)

        tempAlbumFlagKeisenShow(DestIndex) = tempAlbumFlagKeisenShow(SrcIndex)

        tempAlbumFlagTitleShowRoundNumber(DestIndex) = tempAlbumFlagTitleShowRoundNumber(SrcIndex)

        tempAlbumFlagAttatchAlphabet(DestIndex) = tempAlbumFlagAttatchAlphabet(SrcIndex)
        tempAlbumstrAttatchingAlpabet(DestIndex) = tempAlbumstrAttatchingAlpabet(SrcIndex)
        tempAlbumFlagAttatchAlphabetLowerCase(DestIndex) = tempAlbumFlagAttatchAlphabetLowerCase(SrcIndex)
        tempAlbumFlagRoundNumberCircleOrEllipse(DestIndex) = tempAlbumFlagRoundNumberCircleOrEllipse(SrcIndex)
        'タイトルが丸数字の時の楕円と円の選択　2012/07/02 Ver5.0.3

        tempAlbumFlagYohakuShow(DestIndex) = tempAlbumFlagYohakuShow(SrcIndex)

        tempAlbumTitleShowOneSelect(DestIndex) = tempAlbumTitleShowOneSelect(SrcIndex)

        tempAlbumCommentShowMultiSelect(DestIndex) = tempAlbumCommentShowMultiSelect(SrcIndex)

        ' Display-order settings are copied column by column in the same way.
        For i = 0 To cDrawPicture.GetUbound(tempAlbumShowSelectOrders, 0)
            tempAlbumShowSelectOrders(i, DestIndex) = tempAlbumShowSelectOrders(i, SrcIndex)
        Next i



        tempAlbumFileExtention(DestIndex) = tempAlbumFileExtention(SrcIndex)

        ' Numbering format, the text placed left and right of it, and the start number are copied
        ' together so the destination numbers pictures the same way as the source.
        tempAlbumPicNumFormat(DestIndex) = tempAlbumPicNumFormat(SrcIndex)    '番号表示形式
        tempAlbumstrPicNumFormatLeft(DestIndex) = tempAlbumstrPicNumFormatLeft(SrcIndex)
        tempAlbumstrPicNumFormatRight(DestIndex) = tempAlbumstrPicNumFormatRight(SrcIndex)
        tempAlbumPicStartNum(DestIndex) = tempAlbumPicStartNum(SrcIndex)

        tempAlbumPictureDateFormat(DestIndex) = tempAlbumPictureDateFormat(SrcIndex)
        tempAlbumFlagDatePrefix(DestIndex) = tempAlbumFlagDatePrefix(SrcIndex)
        tempAlbumstrDatePrefix(DestIndex) = tempAlbumstrDatePrefix(SrcIndex)   '【5.4.3】頭につける文字列

        tempAlbumFlagTBSelect(DestIndex) = tempAlbumFlagTBSelect(SrcIndex)
        tempAlbumFlagPosition(DestIndex) = tempAlbumFlagPosition(SrcIndex)
        tempAlbumTBSpace(DestIndex) = tempAlbumTBSpace(SrcIndex)
        tempAlbumLRSpace(DestIndex) = tempAlbumLRSpace(SrcIndex)
        tempAlbumNumFontName(DestIndex) = tempAlbumNumFontName(SrcIndex)
        tempAlbumNumFontSize(DestIndex) = tempAlbumNumFontSize(SrcIndex)

        '5.4.1追加
        tempAlbumLayoutType(DestIndex) = tempAlbumLayoutType(SrcIndex)
        tempAlbumFlagStepByStepInput(DestIndex) = tempAlbumFlagStepByStepInput(SrcIndex)
        tempAlbumOptPicInfoIndex(DestIndex) = tempAlbumOptPicInfoIndex(SrcIndex)
        tempAlbumOptInsertTargetIndex(DestIndex) = tempAlbumOptInsertTargetIndex(SrcIndex)
        tempAlbumSATUEIBIFormatIndex(DestIndex) = tempAlbumSATUEIBIFormatIndex(SrcIndex)
        tempAlbumCheckPrefixIndex(DestIndex) = tempAlbumCheckPrefixIndex(SrcIndex)
        tempAlbumCheckSuffixIndex(DestIndex) = tempAlbumCheckSuffixIndex(SrcIndex)

        tempAlbumstrPrefix(DestIndex) = (tempAlbumstrPrefix(SrcIndex))

        '4.3.0 G 変数定義追加
        tempAlbumSATUEIBIArrangeIndex(DestIndex) = (tempAlbumSATUEIBIArrangeIndex(SrcIndex))
        tempAlbumstrFormat(DestIndex) = (tempAlbumstrFormat(SrcIndex))
        tempAlbumAlphaBlend(DestIndex) = tempAlbumAlphaBlend(SrcIndex)
        tempAlbumSATUEIBIFontNameIndex(DestIndex) = tempAlbumSATUEIBIFontNameIndex(SrcIndex)
        tempAlbumSATUEIBIFlagFontBold(DestIndex) = tempAlbumSATUEIBIFlagFontBold(SrcIndex)
        tempAlbumSATUEIBIFontSizeIndex(DestIndex) = tempAlbumSATUEIBIFontSizeIndex(SrcIndex)
        tempAlbumSATUEIBIBackColorIndex(DestIndex) = tempAlbumSATUEIBIBackColorIndex(SrcIndex)

        tempAlbumSATUEIBIFontColorIndex(DestIndex) = tempAlbumSATUEIBIFontColorIndex(SrcIndex)

        tempAlbumSATUEIBIFlagFontBordered(DestIndex) = tempAlbumSATUEIBIFlagFontBordered(SrcIndex)
        tempAlbumSATUEIBIFontBorderColorIndex(DestIndex) = tempAlbumSATUEIBIFontBorderColorIndex(SrcIndex)
        tempAlbumSATUEIBIFontBorderWeight(DestIndex) = tempAlbumSATUEIBIFontBorderWeight(SrcIndex)

        tempAlbumFlagCommentAlign(DestIndex) = tempAlbumFlagCommentAlign(SrcIndex)
        tempAlbumFlagTCAlternated(DestIndex) = tempAlbumFlagTCAlternated(SrcIndex)

        ' The maximum counts are copied as stored, not recomputed from totalpicnumber.
        tempAlbumMaxPicNum(DestIndex) = tempAlbumMaxPicNum(SrcIndex)
        tempAlbumMaxMamezuNum(DestIndex) = tempAlbumMaxMamezuNum(SrcIndex)

        ' The thumbnail array takes the source array's own upper bound rather than totalpicnumber,
        ' so its length can differ from the picture list's.
        ReDim Preserve tempAlbumThumbBitmap(DestIndex)(cDrawPicture.GetUbound(tempAlbumThumbBitmap(SrcIndex), 0))

        For i = 0 To cDrawPicture.GetUbound(tempAlbumThumbBitmap(SrcIndex), 0)

            ' A zero handle means the source has no bitmap at that index. For such entries the
            ' destination hBitmap is set to zero as well.
            If tempAlbumThumbBitmap(SrcIndex)(i).hBitmap <> 0 Then
                ' The destination receives the handle returned by mObjectCommon.CopyBitmap, not
                ' the source's handle value itself.
                tempAlbumThumbBitmap(DestIndex)(i).hBitmap = mObjectCommon.CopyBitmap(tempAlbumThumbBitmap(SrcIndex)(i).hBitmap)
            Else
                tempAlbumThumbBitmap(DestIndex)(i).hBitmap = 0
            End If
        Next i

        ' File names come from the destination picture list filled above, which by now equals the
        ' source's list for indices 0 to totalpicnumber.
        For i = 0 To cDrawPicture.GetUbound(tempAlbumThumbBitmap(DestIndex), 0)
            ' This check covers a thumbnail array longer than the picture list. With a thumbnail
            ' bound of 20 and a picture bound of 11, entries 12 to 20 keep the file name already
            ' in the destination entry, or the default value for an entry newly added by ReDim
            ' Preserve.
            If i <= cDrawPicture.GetUbound(tempAlbumPicArray(DestIndex), 0) Then
                tempAlbumThumbBitmap(DestIndex)(i).strFileName = tempAlbumPicArray(DestIndex)(i)
            End If
        Next i

        ' Size rates, horizontal and vertical alignment, and picture info are each resized to the
        ' source array's own bound and copied in full, independent of the page-derived picture
        ' count.
        ReDim Preserve tempAlbumPicSizeRates(DestIndex)(cDrawPicture.GetUbound(tempAlbumPicSizeRates(SrcIndex), 0))

        For i = 0 To cDrawPicture.GetUbound(tempAlbumPicSizeRates(SrcIndex), 0)
            tempAlbumPicSizeRates(DestIndex)(i) = tempAlbumPicSizeRates(SrcIndex)(i)
        Next i

        ReDim Preserve tempAlbumPicAlignH(DestIndex)(cDrawPicture.GetUbound(tempAlbumPicAlignH(SrcIndex), 0))

        For i = 0 To cDrawPicture.GetUbound(tempAlbumPicAlignH(SrcIndex), 0)
            tempAlbumPicAlignH(DestIndex)(i) = tempAlbumPicAlignH(SrcIndex)(i)
        Next i

        ReDim Preserve tempAlbumPicAlignV(DestIndex)(cDrawPicture.GetUbound(tempAlbumPicAlignV(SrcIndex), 0))

        For i = 0 To cDrawPicture.GetUbound(tempAlbumPicAlignV(SrcIndex), 0)
            tempAlbumPicAlignV(DestIndex)(i) = tempAlbumPicAlignV(SrcIndex)(i)
        Next i

        ReDim Preserve tempAlbumPicInfo(DestIndex)(cDrawPicture.GetUbound(tempAlbumPicInfo(SrcIndex), 0))

        For i = 0 To cDrawPicture.GetUbound(tempAlbumPicInfo(SrcIndex), 0)
            tempAlbumPicInfo(DestIndex)(i) = tempAlbumPicInfo(SrcIndex)(i)
        Next i

        ' The index settings (size, contents, font name, weight, size and colour) are copied as a
        ' group.
        tempAlbumIndexSize(DestIndex) = tempAlbumIndexSize(SrcIndex)
        tempAlbumIndexContents(DestIndex) = tempAlbumIndexContents(SrcIndex)
        tempAlbumIndexFontName(DestIndex) = tempAlbumIndexFontName(SrcIndex)
        tempAlbumIndexFontBold(DestIndex) = tempAlbumIndexFontBold(SrcIndex)
        tempAlbumIndexFontSize(DestIndex) = tempAlbumIndexFontSize(SrcIndex)
        tempAlbumIndexFontColorIndex(DestIndex) = tempAlbumIndexFontColorIndex(SrcIndex)

        ' The fixed bounds 3, 5 and 9 must match the first three dimensions of the layout name and
        ' style arrays, whose last dimension is the album slot. Each call copies 4 × 6 × 10 = 240
        ' names and 240 styles.
        For i = 0 To 3
            For j = 0 To 5
                For k = 0 To 9
                    tempAlbumLayoutNames(i, j, k, DestIndex) = tempAlbumLayoutNames(i, j, k, SrcIndex)
                    tempAlbumStyles(i, j, k, DestIndex) = tempAlbumStyles(i, j, k, SrcIndex)
                Next k
            Next j
        Next i

        ' This value comes from the shared cPublicVar.m_PageNumL rather than the source slot, so
        ' the destination records the current global value whatever the source held.
        tempAlbumPageNumL(DestIndex) = cPublicVar.m_PageNumL

        tempAlbumChabgeIndex(DestIndex) = tempAlbumChabgeIndex(SrcIndex)
        tempFlagColStyle(DestIndex) = tempFlagColStyle(SrcIndex)
        tempAlbumThumbNailSize(DestIndex) = tempAlbumThumbNailSize(SrcIndex)

        ' Title and comment widths are copied for each of the three column variants, along with
        ' the page layout name width.
        tempCol1TitleWidth(DestIndex) = tempCol1TitleWidth(SrcIndex)
        tempCol1CommentWidth(DestIndex) = tempCol1CommentWidth(SrcIndex)

        tempCol3TitleWidth(DestIndex) = tempCol3TitleWidth(SrcIndex)
        tempCol3CommentWidth(DestIndex) = tempCol3CommentWidth(SrcIndex)

        tempCol5TitleWidth(DestIndex) = tempCol5TitleWidth(SrcIndex)
        tempCol5CommentWidth(DestIndex) = tempCol5CommentWidth(SrcIndex)

        tempColPageLayoutNameWidth(DestIndex) = tempColPageLayoutNameWidth(SrcIndex)
        tempFlagDisplayStyle(DestIndex) = tempFlagDisplayStyle(SrcIndex)

        ' Printer and paper names are copied too, so the destination slot points at the same
        ' printer and user paper as the source.
        tempPrinterDeviceName(DestIndex) = tempPrinterDeviceName(SrcIndex)
        tempUserPaperPrinterDeviceName(DestIndex) = tempUserPaperPrinterDeviceName(SrcIndex)
        tempUserPaperName(DestIndex) = tempUserPaperName(SrcIndex)

        '【4.3.6追加】
        tempDefaultUserPaperName(DestIndex) = tempDefaultUserPaperName(SrcIndex)
        tempUserTate(DestIndex) = tempUserTate(SrcIndex)
        tempUserYoko(DestIndex) = tempUserYoko(SrcIndex)


        ' Group objects are copied last and receive the same totalpicnumber computed from the
        ' source at the start, so their sizing agrees with the per-picture arrays above.
        CopyAlbumGroupObject(SrcIndex, DestIndex, totalpicnumber)


    End Sub

End Module
