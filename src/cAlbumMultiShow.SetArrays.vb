' Resizes the module-level per-tab arrays of the album state so that each has one entry per tab,
' taking the upper bound m_AlbumTabNum - 1 from the current tab count. ReDim Preserve keeps the
' entries that still fit. One-dimensional arrays are resized directly. Multidimensional arrays
' change only in their last, per-tab dimension. The jagged shape arrays have their outer level
' resized first, and then the inner arrays of a caller-chosen range of tabs are set to two slots.
' Because every bound is read from m_AlbumTabNum, it must already hold the new count when this
' runs.
Imports System.Drawing.Text
Imports System.Management

Partial Module cAlbumMultiShow

    ''' <summary>
    ''' JagStartIndex and JagEndIndex pick which tabs get their jagged inner arrays sized. Both must
    ''' lie within 0 to m_AlbumTabNum - 1, or indexing the outer arrays throws
    ''' IndexOutOfRangeException. A start above the end skips both loops and leaves every inner
    ''' array untouched. Example: with m_AlbumTabNum = 4 and both indices 3, all outer arrays end up
    ''' with four entries, and only entry 3 has its inner arrays set to two slots, so tabs 0 to 2
    ''' keep the inner arrays they had.
    ''' </summary>
    Public Sub SetAlbumMultiArrays(ByVal JagStartIndex As Integer, ByVal JagEndIndex As Integer)
        ' When the tab count drops, Preserve discards the entries past the new end. A count of
        ' zero gives upper bound -1, which yields zero-length arrays rather than Nothing. New
        ' slots gained by growing hold the element type's default value until other code fills
        ' them.
        ReDim Preserve tempAlbumFlagTYArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumSelectedTabNum(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumLastPicNum(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumTotalpageNum(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumFlagPaperSize(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumIndexSize(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumIndexContents(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumIndexFontName(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumIndexFontBold(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumIndexFontSize(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumIndexFontColorIndex(m_AlbumTabNum - 1)

        ReDim Preserve tempAlbumPicArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumTitleArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumCommentArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumHeaderArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumFooterArray(m_AlbumTabNum - 1)

        ReDim Preserve tempAlbumRTFCommentArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumRTFTitleArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumRTFHeaderArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumRTFFooterArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumPageInfo(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumMamezuPicArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumMamezuShowArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumMamezuSizeArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumThumbBitmap(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumPicSizeRates(m_AlbumTabNum - 1)

        ReDim Preserve tempAlbumPicAlignH(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumPicAlignV(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumPicInfo(m_AlbumTabNum - 1)
        ' These outer jagged arrays are resized here, before the loop below, because the loop
        ' indexes them by tab number and a new tab's entry would not yet exist at the old length.
        ReDim Preserve tempAlbumcolYokoTextBox(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolTateTextBox(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolArrow(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolEllipse(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolRect(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolLine(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolBrackets(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolCurlyBrace(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolLeftBracket(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolClipPic(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolLineBalloon(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolPolygon(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolPole(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolGroup(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolMeasure(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolLead(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumcolAddLine(m_AlbumTabNum - 1)

        ' Each inner array gets upper bound 1, so two slots. An inner array that was Nothing is
        ' newly allocated, and a longer one is cut to its first two elements. Tabs outside the
        ' index range keep whatever inner arrays they had, including Nothing for tabs just added.
        For i As Integer = JagStartIndex To JagEndIndex
            ReDim Preserve tempAlbumcolYokoTextBox(i)(1)
            ReDim Preserve tempAlbumcolTateTextBox(i)(1)
            ReDim Preserve tempAlbumcolArrow(i)(1)
            ReDim Preserve tempAlbumcolEllipse(i)(1)
            ReDim Preserve tempAlbumcolRect(i)(1)
            ReDim Preserve tempAlbumcolLine(i)(1)
            ReDim Preserve tempAlbumcolBrackets(i)(1)
            ReDim Preserve tempAlbumcolCurlyBrace(i)(1)
            ReDim Preserve tempAlbumcolLeftBracket(i)(1)
            ReDim Preserve tempAlbumcolClipPic(i)(1)
            ReDim Preserve tempAlbumcolLineBalloon(i)(1)
            ReDim Preserve tempAlbumcolPolygon(i)(1)
            ReDim Preserve tempAlbumcolPole(i)(1)
            ReDim Preserve tempAlbumcolGroup(i)(1)
            ReDim Preserve tempAlbumcolMeasure(i)(1)
            ReDim Preserve tempAlbumcolLead(i)(1)
            ReDim Preserve tempAlbumcolAddLine(i)(1)
        Next

        ' The second jagged family follows the same two steps, outer arrays first and then inner
        ' arrays over the same index range, so both families have the same shape for every tab
        ' touched.
        ReDim Preserve tempAlbumYokoTextBoxArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumTateTextBoxArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumArrowArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumEllipseArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumRectArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumLineArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumBracketsArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumCurlyBraceArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumLeftBracketArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumClipPicArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumLineBalloonArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumPolygonArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumPoleArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumGroupArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumMeasureArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumLeadArray(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumAddLineArray(m_AlbumTabNum - 1)
        For i As Integer = JagStartIndex To JagEndIndex
            ReDim Preserve tempAlbumYokoTextBoxArray(i)(1)
            ReDim Preserve tempAlbumTateTextBoxArray(i)(1)
            ReDim Preserve tempAlbumArrowArray(i)(1)
            ReDim Preserve tempAlbumEllipseArray(i)(1)
            ReDim Preserve tempAlbumRectArray(i)(1)
            ReDim Preserve tempAlbumLineArray(i)(1)
            ReDim Preserve tempAlbumBracketsArray(i)(1)
            ReDim Preserve tempAlbumCurlyBraceArray(i)(1)
            ReDim Preserve tempAlbumLeftBracketArray(i)(1)
            ReDim Preserve tempAlbumClipPicArray(i)(1)
            ReDim Preserve tempAlbumLineBalloonArray(i)(1)
            ReDim Preserve tempAlbumPolygonArray(i)(1)
            ReDim Preserve tempAlbumPoleArray(i)(1)
            ReDim Preserve tempAlbumGroupArray(i)(1)
            ReDim Preserve tempAlbumMeasureArray(i)(1)
            ReDim Preserve tempAlbumLeadArray(i)(1)
            ReDim Preserve tempAlbumAddLineArray(i)(1)
        Next
        ReDim Preserve tempAlbumSelectedPicSheetNum(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumFlagSelectedPaper(m_AlbumTabNum - 1)
        ' ReDim Preserve can change only the last dimension of a multidimensional array, so the
        ' tab index sits last and the first bound stays 9, giving ten entries per tab. If an
        ' already allocated array had a different first bound, this raises a runtime error.
        ReDim Preserve tempAlbumLmargins(9, m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumRmargins(9, m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumUmargins(9, m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumDmargins(9, m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumNumberInfomations(9, m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumPageNumFormat(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumPageStartNum(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumOptWH(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumFlagKeisenShow(m_AlbumTabNum - 1)

        ReDim Preserve tempAlbumFlagTitleShowRoundNumber(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumFlagAttatchAlphabet(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumstrAttatchingAlpabet(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumFlagAttatchAlphabetLowerCase(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumFlagRoundNumberCircleOrEllipse(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumFlagYohakuShow(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumTitleShowOneSelect(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumCommentShowMultiSelect(m_AlbumTabNum - 1)

        ' The first bound is whatever mPicNum.GetMaxEnumShowSelectOrder returns for that enum
        ' type. Under Preserve it has to match the bound this array was first given, since only
        ' the tab dimension may change.
        ReDim Preserve tempAlbumShowSelectOrders(mPicNum.GetMaxEnumShowSelectOrder(GetType(mPicNum.EnumShowSelectOrder)), m_AlbumTabNum - 1)

        ReDim Preserve tempAlbumFileExtention(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumPicNumFormat(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumstrPicNumFormatLeft(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumstrPicNumFormatRight(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumPicStartNum(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumPictureDateFormat(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumFlagDatePrefix(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumstrDatePrefix(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumFlagTBSelect(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumFlagPosition(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumTBSpace(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumLRSpace(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumNumFontName(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumNumFontSize(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumLayoutType(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumFlagStepByStepInput(m_AlbumTabNum - 1)

        ReDim Preserve tempAlbumOptPicInfoIndex(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumOptInsertTargetIndex(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumSATUEIBIFormatIndex(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumCheckPrefixIndex(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumCheckSuffixIndex(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumstrPrefix(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumSATUEIBIArrangeIndex(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumstrFormat(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumAlphaBlend(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumSATUEIBIFontNameIndex(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumSATUEIBIFlagFontBold(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumSATUEIBIFontSizeIndex(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumSATUEIBIBackColorIndex(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumSATUEIBIFontColorIndex(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumSATUEIBIFlagFontBordered(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumSATUEIBIFontBorderColorIndex(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumSATUEIBIFontBorderWeight(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumFlagCommentAlign(m_AlbumTabNum - 1)
        '最後に編集したタブ番号はグローバルなのでここでは関係なし

        ReDim Preserve tempAlbumFlagTCAlternated(m_AlbumTabNum - 1)

        ' These two hold a single value per tab, resized like the other one-dimensional arrays.
        ReDim Preserve tempAlbumMaxPicNum(m_AlbumTabNum - 1)
        ReDim Preserve tempAlbumMaxMamezuNum(m_AlbumTabNum - 1)
        ' Each tab owns a block of 4 by 6 by 10, that is 240 entries, addressed by the leading
        ' bounds 3, 5 and 9. Only the trailing tab dimension grows or shrinks, so existing blocks
        ' keep their contents.
        ReDim Preserve tempAlbumLayoutNames(3, 5, 9, m_AlbumTabNum - 1)

        ' The styles array uses the same leading bounds 3, 5 and 9 as the layout names, so both
        ' accept the same index triples for a tab.
        ReDim Preserve tempAlbumStyles(3, 5, 9, m_AlbumTabNum - 1)

        ReDim Preserve tempAlbumPageNumL(m_AlbumTabNum - 1)

        ReDim Preserve tempAlbumChabgeIndex(m_AlbumTabNum - 1)

        'コマ表示スタイル関連
        ReDim Preserve tempFlagColStyle(m_AlbumTabNum - 1)
        ' The column-width arrays are resized together with the column-style flag so that every
        ' tab index valid for one is valid for the others.
        ReDim Preserve tempAlbumThumbNailSize(m_AlbumTabNum - 1)
        ReDim Preserve tempCol1TitleWidth(m_AlbumTabNum - 1)
        ReDim Preserve tempCol1CommentWidth(m_AlbumTabNum - 1)
        ReDim Preserve tempCol3TitleWidth(m_AlbumTabNum - 1)
        ReDim Preserve tempCol3CommentWidth(m_AlbumTabNum - 1)
        ReDim Preserve tempCol5TitleWidth(m_AlbumTabNum - 1)
        ReDim Preserve tempCol5CommentWidth(m_AlbumTabNum - 1)
        ReDim Preserve tempColPageLayoutNameWidth(m_AlbumTabNum - 1)
        '表示スタイル
        ReDim Preserve tempFlagDisplayStyle(m_AlbumTabNum - 1)
        'グループへタブを挿入
        ReDim Preserve m_AlbumGroupName(m_AlbumTabNum - 1)
        ' Path, printer, paper and size values are also per tab. A tab cut off by a smaller count
        ' loses them here, while a surviving tab keeps its own.
        ReDim Preserve tempAlbumTempDataFolderPath(m_AlbumTabNum - 1)
        ReDim Preserve tempPrinterDeviceName(m_AlbumTabNum - 1)
        ReDim Preserve tempUserPaperPrinterDeviceName(m_AlbumTabNum - 1)
        ReDim Preserve tempUserPaperName(m_AlbumTabNum - 1)
        ReDim Preserve tempDefaultUserPaperName(m_AlbumTabNum - 1)

        ReDim Preserve tempUserTate(m_AlbumTabNum - 1)
        ReDim Preserve tempUserYoko(m_AlbumTabNum - 1)


        ' mP and the two arrays reached through cPublicVar are sized to the same tab count, so
        ' code that indexes them by tab number sees as many entries as in the temp arrays.
        ReDim Preserve mP(m_AlbumTabNum - 1)
        ReDim Preserve cPublicVar.m_SelectedGroupName(m_AlbumTabNum - 1)
        ReDim Preserve cPublicVar.m_GroupTabOutPut(m_AlbumTabNum - 1)

        ' This is the last per-tab array resized. Because it comes after everything else, all the
        ' arrays here already have m_AlbumTabNum entries when it runs.
        ReDim Preserve tempAlbumFlagPicAutoRotation(m_AlbumTabNum - 1)

    End Sub


End Module
