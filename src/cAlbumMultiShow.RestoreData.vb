' Saves the working state of the album currently on screen into per-album temporary stores. Each
' store is indexed by the slot that GetAlbumIndex returns for the given tab. Plain values are
' assigned directly. Each non-empty live array is copied into a newly allocated array, so the slot
' never holds the live array object itself. Multi-dimensional settings go into one column or slice
' per slot, and RestoreObject is called last with the same resolved slot.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module cAlbumMultiShow
    Public Sub AlbumMultiShowRestoreData(ByVal tmpTabIndex As Integer)
' i, j and k are loop counters for the margin, number-information, select-order and three-level
' layout copies.
Dim i, j, k As Integer


' A tab index of -1 leaves before GetAlbumIndex is called, so nothing is stored and no slot is
' resolved.
If tmpTabIndex = -1 Then Exit Sub
' While a thumbnail print is running the whole save is skipped, leaving the slot's previous
' contents as they were.
If m_ThumbNailPrintBusy Then Exit Sub
' From here tmpTabIndex holds the resolved slot, not the caller's tab number, and every store
' below plus RestoreObject uses it.
tmpTabIndex = GetAlbumIndex(tmpTabIndex)
tempAlbumFlagTYArray(tmpTabIndex) = FlagTYArray
tempAlbumSelectedTabNum(tmpTabIndex) = m_SelectedTabNum
tempAlbumLastPicNum(tmpTabIndex) = LastPicNum
tempAlbumTotalpageNum(tmpTabIndex) = m_TotalpageNum
tempAlbumFlagPaperSize(tmpTabIndex) = m_FlagPaperSize

' tmp is reused for every String array below.
Dim tmp() As String
' The copy runs only when the live array has at least one element; an empty live array leaves the
' slot's old copy in place rather than clearing it.
If GetUbound(PicArray, 0) >= 0 Then
    ' ReDim to the live upper bound gives the same length, e.g. upper bound 2 gives elements 0..2,
    ' Length 3, which matches the count passed to Array.Copy.
    ReDim tmp(GetUbound(PicArray, 0))
    ' The slot now refers to its own new array, so Array.Copy below fills the slot and not the
    ' live array.
    tempAlbumPicArray(tmpTabIndex) = tmp
    Array.Copy(PicArray, tempAlbumPicArray(tmpTabIndex), PicArray.Length)
End If

If GetUbound(TitleArray, 0) >= 0 Then
    ' ReDim without Preserve allocates a fresh array, so reusing tmp here does not disturb the
    ' picture copy already stored in the previous slot array.
    ReDim tmp(GetUbound(TitleArray, 0))
    tempAlbumTitleArray(tmpTabIndex) = tmp
    Array.Copy(TitleArray, tempAlbumTitleArray(tmpTabIndex), TitleArray.Length)
End If

If GetUbound(CommentArray, 0) >= 0 Then
    ReDim tmp(GetUbound(CommentArray, 0))
    tempAlbumCommentArray(tmpTabIndex) = tmp
    Array.Copy(CommentArray, tempAlbumCommentArray(tmpTabIndex), CommentArray.Length)
End If

If GetUbound(HeaderArray, 0) >= 0 Then
    ReDim tmp(GetUbound(HeaderArray, 0))
    tempAlbumHeaderArray(tmpTabIndex) = tmp
    Array.Copy(HeaderArray, tempAlbumHeaderArray(tmpTabIndex), HeaderArray.Length)
End If

If GetUbound(FooterArray, 0) >= 0 Then
    ReDim tmp(GetUbound(FooterArray, 0))
    tempAlbumFooterArray(tmpTabIndex) = tmp
    Array.Copy(FooterArray, tempAlbumFooterArray(tmpTabIndex), FooterArray.Length)
End If

If GetUbound(RTFCommentArray, 0) >= 0 Then
    ReDim tmp(GetUbound(RTFCommentArray, 0))
    tempAlbumRTFCommentArray(tmpTabIndex) = tmp
    Array.Copy(RTFCommentArray, tempAlbumRTFCommentArray(tmpTabIndex), RTFCommentArray.Length)
End If

If GetUbound(RTFTitleArray, 0) >= 0 Then
    ReDim tmp(GetUbound(RTFTitleArray, 0))
    tempAlbumRTFTitleArray(tmpTabIndex) = tmp
    Array.Copy(RTFTitleArray, tempAlbumRTFTitleArray(tmpTabIndex), RTFTitleArray.Length)
End If

If GetUbound(RTFHeaderArray, 0) >= 0 Then
    ReDim tmp(GetUbound(RTFHeaderArray, 0))
    tempAlbumRTFHeaderArray(tmpTabIndex) = tmp
    Array.Copy(RTFHeaderArray, tempAlbumRTFHeaderArray(tmpTabIndex), RTFHeaderArray.Length)
End If

If GetUbound(RTFFooterArray, 0) >= 0 Then
    ReDim tmp(GetUbound(RTFFooterArray, 0))
    tempAlbumRTFFooterArray(tmpTabIndex) = tmp
    Array.Copy(RTFFooterArray, tempAlbumRTFFooterArray(tmpTabIndex), RTFFooterArray.Length)
End If

' PageInfo elements are copied element by element with Array.Copy, which is a shallow copy for
' reference-type elements.
Dim tmpPageInfo() As PageInfo
If GetUbound(tmPageInfo, 0) >= 0 Then
    ReDim tmpPageInfo(GetUbound(tmPageInfo, 0))
    tempAlbumPageInfo(tmpTabIndex) = tmpPageInfo
    Array.Copy(tmPageInfo, tempAlbumPageInfo(tmpTabIndex), tmPageInfo.Length)
End If

If GetUbound(MamezuPicArray, 0) >= 0 Then
    ReDim tmp(GetUbound(MamezuPicArray, 0))
    tempAlbumMamezuPicArray(tmpTabIndex) = tmp
    Array.Copy(MamezuPicArray, tempAlbumMamezuPicArray(tmpTabIndex), MamezuPicArray.Length)
End If

' A Boolean buffer is needed because the slot array's element type must match MamezuShowArray for
' Array.Copy.
Dim tmpBool() As Boolean
If GetUbound(MamezuShowArray, 0) >= 0 Then
    ReDim tmpBool(GetUbound(MamezuShowArray, 0))
    tempAlbumMamezuShowArray(tmpTabIndex) = tmpBool
    Array.Copy(MamezuShowArray, tempAlbumMamezuShowArray(tmpTabIndex), MamezuShowArray.Length)
End If

Dim tmpMamezuSize() As cAlbumMamezuArray.EnumMamezuSize
If GetUbound(MamezuSizeArray, 0) >= 0 Then
    ReDim tmpMamezuSize(GetUbound(MamezuSizeArray, 0))
    tempAlbumMamezuSizeArray(tmpTabIndex) = tmpMamezuSize
    Array.Copy(MamezuSizeArray, tempAlbumMamezuSizeArray(tmpTabIndex), MamezuSizeArray.Length)
End If


tempAlbumSelectedPicSheetNum(tmpTabIndex) = m_SelectedPicSheetNum
tempAlbumFlagSelectedPaper(tmpTabIndex) = m_FlagSelectedPaper
' Margins are stored as column tmpTabIndex of a two-dimensional array. The loop bound comes from
' the live array, so the temp array's first dimension must be at least as large.
For i = 0 To GetUbound(Lmargin, 0)
    tempAlbumLmargins(i, tmpTabIndex) = Lmargin(i)
Next i
For i = 0 To GetUbound(Rmargin, 0)
    tempAlbumRmargins(i, tmpTabIndex) = Rmargin(i)
Next i
For i = 0 To GetUbound(Umargin, 0)
    tempAlbumUmargins(i, tmpTabIndex) = Umargin(i)
Next i
For i = 0 To GetUbound(Dmargin, 0)
    tempAlbumDmargins(i, tmpTabIndex) = Dmargin(i)
Next i
For i = 0 To GetUbound(tmNumberInfomation, 0)
    tempAlbumNumberInfomations(i, tmpTabIndex) = tmNumberInfomation(i)
Next i
tempAlbumPageNumFormat(tmpTabIndex) = m_PageNumFormat
tempAlbumPageStartNum(tmpTabIndex) = m_PageStartNum
tempAlbumOptWH(tmpTabIndex) = OptWH
tempAlbumFlagKeisenShow(tmpTabIndex) = m_FlagKeisenShow
tempAlbumFlagTitleShowRoundNumber(tmpTabIndex) = m_FlagTitleShowRoundNumber
tempAlbumFlagAttatchAlphabet(tmpTabIndex) = m_FlagAttatchAlphabet
tempAlbumstrAttatchingAlpabet(tmpTabIndex) = m_strAttatchingAlpabet
tempAlbumFlagAttatchAlphabetLowerCase(tmpTabIndex) = m_FlagAttatchAlphabetLowerCase
tempAlbumFlagRoundNumberCircleOrEllipse(tmpTabIndex) = m_FlagRoundNumberCircleOrEllipse
tempAlbumFlagYohakuShow(tmpTabIndex) = m_FlagYohakuShow
tempAlbumTitleShowOneSelect(tmpTabIndex) = m_TitleShowOneSelect
tempAlbumCommentShowMultiSelect(tmpTabIndex) = m_CommentShowMultiSelect
' This bound comes from the temp array's first dimension rather than m_ShowSelectOrder, so
' m_ShowSelectOrder must have at least that many elements or the loop runs past its end.
For i = 0 To GetUbound(tempAlbumShowSelectOrders, 0)
    tempAlbumShowSelectOrders(i, tmpTabIndex) = m_ShowSelectOrder(i)
Next i
tempAlbumFileExtention(tmpTabIndex) = m_FileExtention
tempAlbumPicNumFormat(tmpTabIndex) = m_PicNumFormat
tempAlbumstrPicNumFormatLeft(tmpTabIndex) = m_strPicNumFormatLeft
tempAlbumstrPicNumFormatRight(tmpTabIndex) = m_strPicNumFormatRight
tempAlbumPicStartNum(tmpTabIndex) = m_PicStartNum
tempAlbumPictureDateFormat(tmpTabIndex) = m_PictureDateFormat
tempAlbumFlagDatePrefix(tmpTabIndex) = m_FlagDatePrefix
tempAlbumstrDatePrefix(tmpTabIndex) = m_strDatePrefix
tempAlbumFlagTBSelect(tmpTabIndex) = m_FlagTBSelect
tempAlbumFlagPosition(tmpTabIndex) = m_FlagPosition
tempAlbumTBSpace(tmpTabIndex) = CInt(m_TBSpace)
tempAlbumLRSpace(tmpTabIndex) = m_LRSpace
tempAlbumNumFontName(tmpTabIndex) = m_NumFontName
tempAlbumNumFontSize(tmpTabIndex) = m_NumFontSize
tempAlbumLayoutType(tmpTabIndex) = LayoutType
tempAlbumFlagStepByStepInput(tmpTabIndex) = m_FlagStepByStepInput
tempAlbumOptPicInfoIndex(tmpTabIndex) = m_OptPicInfoIndex
tempAlbumOptInsertTargetIndex(tmpTabIndex) = m_OptInsertTargetIndex
tempAlbumSATUEIBIFormatIndex(tmpTabIndex) = m_SATUEIBIFormatIndex
tempAlbumCheckPrefixIndex(tmpTabIndex) = m_CheckPrefixIndex
tempAlbumCheckSuffixIndex(tmpTabIndex) = m_CheckSuffixIndex
tempAlbumstrPrefix(tmpTabIndex) = m_strPrefix
tempAlbumSATUEIBIArrangeIndex(tmpTabIndex) = m_SATUEIBIArrangeIndex
tempAlbumstrFormat(tmpTabIndex) = m_strFormat
tempAlbumAlphaBlend(tmpTabIndex) = m_AlphaBlend
tempAlbumSATUEIBIFontNameIndex(tmpTabIndex) = m_SATUEIBIFontNameIndex
tempAlbumSATUEIBIFlagFontBold(tmpTabIndex) = m_SATUEIBIFlagFontBold
tempAlbumSATUEIBIFontSizeIndex(tmpTabIndex) = m_SATUEIBIFontSizeIndex
tempAlbumSATUEIBIBackColorIndex(tmpTabIndex) = m_SATUEIBIBackColorIndex
tempAlbumSATUEIBIFontColorIndex(tmpTabIndex) = m_SATUEIBIFontColorIndex
tempAlbumSATUEIBIFlagFontBordered(tmpTabIndex) = m_FlagSATUEIBIFontBordered
tempAlbumSATUEIBIFontBorderColorIndex(tmpTabIndex) = m_SATUEIBIFontBorderColorIndex
tempAlbumSATUEIBIFontBorderWeight(tmpTabIndex) = m_SATUEIBIFontBorderWeight
tempAlbumFlagCommentAlign(tmpTabIndex) = m_FlagCommentAlign
tempAlbumFlagTCAlternated(tmpTabIndex) = m_FlagTCAlternated
tempAlbumMaxPicNum(tmpTabIndex) = m_MaxPicNum
tempAlbumMaxMamezuNum(tmpTabIndex) = m_MaxMamezuNum

' Thumbnail bitmaps, size rates, alignments and picture info follow the same pattern as above: a
' new array of the live length is created, then copied into.
If GetUbound(m_AlbumThumbBitmap, 0) >= 0 Then
    Dim tmpThumbBmp() As AlbumThumbBitmap
    ReDim tmpThumbBmp(GetUbound(m_AlbumThumbBitmap, 0))
    tempAlbumThumbBitmap(tmpTabIndex) = tmpThumbBmp
    Array.Copy(m_AlbumThumbBitmap, tempAlbumThumbBitmap(tmpTabIndex), m_AlbumThumbBitmap.Length)
End If

If GetUbound(m_PicSizeRates, 0) >= 0 Then
    Dim tmpPicSizeRates() As cPicSizeRate.EnumPicSizeRate
    ReDim tmpPicSizeRates(GetUbound(m_PicSizeRates, 0))
    tempAlbumPicSizeRates(tmpTabIndex) = tmpPicSizeRates
    Array.Copy(m_PicSizeRates, tempAlbumPicSizeRates(tmpTabIndex), m_PicSizeRates.Length)
End If

If GetUbound(m_PicAlignH, 0) >= 0 Then
    Dim tmpAlignH() As mObjectCommon.nAlignH
    ReDim tmpAlignH(GetUbound(m_PicAlignH, 0))
    tempAlbumPicAlignH(tmpTabIndex) = tmpAlignH
    Array.Copy(m_PicAlignH, tempAlbumPicAlignH(tmpTabIndex), m_PicAlignH.Length)
End If

If GetUbound(m_PicAlignV, 0) >= 0 Then
    Dim tmpAlignV() As mObjectCommon.nAlignV
    ReDim tmpAlignV(GetUbound(m_PicAlignV, 0))
    tempAlbumPicAlignV(tmpTabIndex) = tmpAlignV
    Array.Copy(m_PicAlignV, tempAlbumPicAlignV(tmpTabIndex), m_PicAlignV.Length)
End If

If GetUbound(m_AlbumPicInfo, 0) >= 0 Then
    Dim tmpAlbumPicInfo() As AlbumPicInfo
    ReDim tmpAlbumPicInfo(GetUbound(m_AlbumPicInfo, 0))
    tempAlbumPicInfo(tmpTabIndex) = tmpAlbumPicInfo
    Array.Copy(m_AlbumPicInfo, tempAlbumPicInfo(tmpTabIndex), m_AlbumPicInfo.Length)
End If
' Index-page appearance settings are stored as plain per-slot values.
tempAlbumIndexSize(tmpTabIndex) = m_IndexSize
tempAlbumIndexContents(tmpTabIndex) = m_IndexContents
tempAlbumIndexFontName(tmpTabIndex) = m_IndexFontName
tempAlbumIndexFontBold(tmpTabIndex) = m_IndexFontBold
tempAlbumIndexFontSize(tmpTabIndex) = m_IndexFontSize
tempAlbumIndexFontColorIndex(tmpTabIndex) = m_IndexFontColorIndex
' The layout tables use fixed bounds of 4 × 6 × 10, which is 240 entries each. Both tmLayoutName
' and tmStyle and their temp counterparts must have at least these dimensions.
For i = 0 To 3
    For j = 0 To 5
        For k = 0 To 9
            tempAlbumLayoutNames(i, j, k, tmpTabIndex) = tmLayoutName(i, j, k)
            tempAlbumStyles(i, j, k, tmpTabIndex) = tmStyle(i, j, k)
        Next k
    Next j
Next i
tempAlbumPageNumL(tmpTabIndex) = m_PageNumL

' The change index is read from the frmAlbum default form instance, so it reflects that form's
' current value at the time of the save.
tempAlbumChabgeIndex(tmpTabIndex) = My.Forms.frmAlbum.ChangeIndex
' The column widths and display style are saved per slot, so each album keeps its own list layout.
tempFlagColStyle(tmpTabIndex) = m_FlagColStyle
tempAlbumThumbNailSize(tmpTabIndex) = m_AlbumThumbNailSize
tempCol1TitleWidth(tmpTabIndex) = m_Col1TitleWidth
tempCol1CommentWidth(tmpTabIndex) = m_Col1CommentWidth
tempCol3TitleWidth(tmpTabIndex) = m_Col3TitleWidth
tempCol3CommentWidth(tmpTabIndex) = m_Col3CommentWidth
tempCol5TitleWidth(tmpTabIndex) = m_Col5TitleWidth
tempCol5CommentWidth(tmpTabIndex) = m_Col5CommentWidth
tempColPageLayoutNameWidth(tmpTabIndex) = m_ColPageLayoutNameWidth
tempFlagDisplayStyle(tmpTabIndex) = m_FlagDisplayStyle
' Printer device names and user paper size are saved per slot, so switching albums can restore
' each one's own printer and paper.
tempPrinterDeviceName(tmpTabIndex) = PrinterDeviceName
tempUserPaperPrinterDeviceName(tmpTabIndex) = UserPaperPrinterDeviceName
tempUserPaperName(tmpTabIndex) = m_UserPaperName
tempDefaultUserPaperName(tmpTabIndex) = m_DefaultUserPaperName
tempUserTate(tmpTabIndex) = mUserTate
tempUserYoko(tmpTabIndex) = mUserYoko
tempAlbumFlagPicAutoRotation(tmpTabIndex) = m_FlagPicAutoRotation

' The live data folder path is stored in the slot's temp data folder path field.
tempAlbumTempDataFolderPath(tmpTabIndex) = m_AlbumDataFolderPath
' RestoreObject runs only after every field above is stored, and it receives the resolved slot
' rather than the original tab index.
RestoreObject(tmpTabIndex)
End Sub
End Module
