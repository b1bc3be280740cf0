' Stores per-album text arrays for pictures, titles, comments, headers and footers, and decides
' whether one album page holds no content at all. The blank-page check maps the caller's index,
' then reads one of two stores: these module-level temp arrays for an album other than the current
' tab, or the live arrays for the tab's own album. The second module sends each object-array
' operation (free, delete, swap, add, move) to its Sub* worker twice, first with AlbumIndex and
' then with MamezuIndex. This keeps both sets in step.
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic.FileIO.FileSystem

Partial Module cAlbumMultiShow
    ''' <summary>
    ''' Jagged arrays indexed first by the mapped album index and then by slot position. The next
    ''' five arrays follow the same shape.
    ''' </summary>
    Public tempAlbumPicArray()() As String
    Public tempAlbumTitleArray()() As String
    Public tempAlbumCommentArray()() As String
    ''' <summary>
    ''' Unlike the slot-indexed arrays above, header and footer arrays are indexed by page number,
    ''' both plain and RTF.
    ''' </summary>
    Public tempAlbumHeaderArray()() As String
    Public tempAlbumFooterArray()() As String
    Public tempAlbumRTFCommentArray()() As String
    Public tempAlbumRTFTitleArray()() As String
    Public tempAlbumRTFHeaderArray()() As String
    Public tempAlbumRTFFooterArray()() As String
    Public tempAlbumMamezuPicArray()() As String

    ''' <summary>
    ''' Returns True only when every check below finds nothing on the page. Any single non-empty
    ''' string or positive count ends the search at once with False.
    ''' </summary>
    Public Function IsAlbumPageBlank(ByVal Index As Integer, ByVal tmpPageNum As Integer) As Boolean
        ' A failing lookup, such as a missing album or an out-of-range slot, does not raise an
        ' exception to the caller.
        On Error Resume Next

        Dim ii As Integer
        Dim tmpIndex As Integer
        Dim tmpObjIndex As Integer
        Dim tmpTatePageNum As Integer
        Dim tmpAlbumTabIndex As Integer
        Dim tmpKosu As Integer

        '回転処理時の画像枚数取得に使うので残す
        tmpIndex = Index
        Index = GetAlbumIndex(Index)

        ' The tab index goes through the same mapping, so the comparison happens in one index
        ' space.
        tmpAlbumTabIndex = GetAlbumIndex(m_AlbumTabIndex)

        ' tmpKosu is the number of slots on this page, which is how many entries the loops visit.
        tmpKosu = tempAlbumGetKosu(Index, tmpPageNum)

        If Index <> tmpAlbumTabIndex Then
            ' This is the count of all slots on earlier pages, so this page's slots run from
            ' tmpTatePageNum + 1 to tmpTatePageNum + tmpKosu. For example, if earlier pages hold 6
            ' slots and this page holds 4, slots 7 through 10 are checked.
            tmpTatePageNum = tempAlbumGetTotalKosu(Index, (tmpPageNum - 1))

            For i = 1 To tmpKosu
                If tempAlbumPicArray(Index)(tmpTatePageNum + i) <> vbNullString Then Return False
                If tempAlbumCommentArray(Index)(tmpTatePageNum + i) <> vbNullString Then Return False
                If tempAlbumRTFCommentArray(Index)(tmpTatePageNum + i) <> vbNullString Then Return False
                If tempAlbumTitleArray(Index)(tmpTatePageNum + i) <> vbNullString Then Return False
                If tempAlbumRTFTitleArray(Index)(tmpTatePageNum + i) <> vbNullString Then Return False
                If tempAlbumMamezuPicArray(Index)(tmpTatePageNum + i) <> vbNullString Then Return False

                ' Each shape array has two rows, 0 and 1, per slot, and a value above zero in
                ' either row counts as content.
                For ii = 0 To 1
                    If tempAlbumYokoTextBoxArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumTateTextBoxArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumArrowArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumEllipseArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumRectArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumLineArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False

                    If tempAlbumBracketsArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumCurlyBraceArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumLeftBracketArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumClipPicArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumLineBalloonArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumPolygonArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumPoleArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumGroupArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumMeasureArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumLeadArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                    If tempAlbumAddLineArray(Index)(ii)(tmpTatePageNum + i) > 0 Then Return False
                Next ii
            Next i

            ' Header and footer text is checked by page number, not by slot.
            If tempAlbumHeaderArray(Index)(tmpPageNum) <> vbNullString Or tempAlbumFooterArray(Index)(tmpPageNum) <> vbNullString Then Return False
            If tempAlbumRTFHeaderArray(Index)(tmpPageNum) <> vbNullString Or tempAlbumRTFFooterArray(Index)(tmpPageNum) <> vbNullString Then Return False
            ' A header logo makes the page non-blank only when the header flag, the logo-show flag
            ' and the logo file check are all true. VB's And does not short-circuit, so all three
            ' calls run. The flag lookups take the unmapped tmpIndex.
            If GetAlbumFlagHeader(tmpIndex, tmpPageNum) And GetAlbumHeaderLogoFlagShow(tmpIndex, tmpPageNum) And HeaderFooterLogoFileExists(EnumPHFTC.mm_TextHeader) Then Return False
            If GetAlbumFlagFooter(tmpIndex, tmpPageNum) And GetAlbumFooterLogoFlagShow(tmpIndex, tmpPageNum) And HeaderFooterLogoFileExists(EnumPHFTC.mm_TextFooter) Then Return False

        Else
            ' The current tab's album uses the live arrays directly. The same slot offset comes
            ' from GetTotalKosu instead of the per-album total.
            tmpObjIndex = GetTotalKosu(tmpPageNum - 1)

            For i = 1 To tmpKosu
                If PicArray(tmpObjIndex + i) <> vbNullString Then Return False
                If CommentArray(tmpObjIndex + i) <> vbNullString Then Return False
                If RTFCommentArray(tmpObjIndex + i) <> vbNullString Then Return False
                If TitleArray(tmpObjIndex + i) <> vbNullString Then Return False
                If RTFTitleArray(tmpObjIndex + i) <> vbNullString Then Return False
                If MamezuPicArray(tmpObjIndex + i) <> vbNullString Then Return False

                For ii = 0 To 1
                    ' The live shape arrays are two-dimensional (row, slot) rather than jagged,
                    ' but the rule is the same: any positive value means the page has content.
                    If 0 < YokoTextBoxArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < TateTextBoxArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < ArrowArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < EllipseArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < RectArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < LineArray(ii, tmpObjIndex + i) Then Return False

                    If 0 < BracketsArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < CurlyBraceArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < LeftBracketArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < ClipPicArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < LineBalloonArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < PolygonArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < PoleArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < GroupArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < MeasureArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < LeadArray(ii, tmpObjIndex + i) Then Return False
                    If 0 < AddLineArray(ii, tmpObjIndex + i) Then Return False
                Next ii
            Next i

            If HeaderArray(tmpPageNum) <> vbNullString Or FooterArray(tmpPageNum) <> vbNullString Then Return False
            If RTFHeaderArray(tmpPageNum) <> vbNullString Or RTFFooterArray(tmpPageNum) <> vbNullString Then Return False
            If GetFlagHeader(tmpPageNum) And GetHeaderLogoFlagShow(tmpPageNum) And HeaderFooterLogoFileExists(EnumPHFTC.mm_TextHeader) Then Return False
            If GetFlagFooter(tmpPageNum) And GetFooterLogoFlagShow(tmpPageNum) And HeaderFooterLogoFileExists(EnumPHFTC.mm_TextFooter) Then Return False
        End If

        ' Reached only after every slot, shape row, header, footer and logo check found nothing.
        Return True

    End Function

End Module

''' <summary>
''' Each public routine here forwards to a Sub* worker twice, so the AlbumIndex set and the
''' MamezuIndex set always receive the same operation with the same arguments.
''' </summary>
Module cAlbumObject

    ''' <summary>
    ''' These values are passed as the first argument to every Sub* worker to select which object
    ''' set it works on.
    ''' </summary>
    Public Const AlbumIndex As Integer = 0
    Public Const MamezuIndex As Integer = 1

    Public Sub FreeCollection()
        SubFreeCollection(AlbumIndex)
        SubFreeCollection(MamezuIndex)
    End Sub

    Public Sub DeleteTotalObject()
        SubDeleteTotalObject(AlbumIndex)
        SubDeleteTotalObject(MamezuIndex)
    End Sub


    Public Sub PseudSwapAlbumObjectByPic(ByVal NDest As Integer, ByVal NSrc As Integer)
        SubPseudSwapAlbumObjectByPic(AlbumIndex, NDest, NSrc)
        SubPseudSwapAlbumObjectByPic(MamezuIndex, NDest, NSrc)
    End Sub

    Public Sub PseudAddAlbumObjectByPic(ByVal NStart As Integer, ByVal NKosu As Integer)
        ' ExtendArray runs once with the added count before either set's insertion, so the growth
        ' is not repeated per set.
        ExtendArray(NKosu)
        SubPseudAddAlbumObjectByPic(AlbumIndex, NStart, NKosu)
        SubPseudAddAlbumObjectByPic(MamezuIndex, NStart, NKosu)
    End Sub

    Private Sub DeleteAlbumObject(ByVal startPageNum As Integer, ByVal endPageNum As Integer)
        SubDeleteAlbumObject(AlbumIndex, startPageNum, endPageNum)
        SubDeleteAlbumObject(MamezuIndex, startPageNum, endPageNum)
    End Sub

    Public Sub PseudAddMoveAlbumObjectByPic(ByVal NStart As Integer, ByVal NEnd As Integer, ByVal NKosu As Integer)
        SubPseudAddMoveAlbumObjectByPic(AlbumIndex, NStart, NEnd, NKosu)
        SubPseudAddMoveAlbumObjectByPic(MamezuIndex, NStart, NEnd, NKosu)
    End Sub


    Public Sub PseudMoveAlbumObjectByPic(ByVal NDest As Integer, ByVal NSrc As Integer)
        SubPseudMoveAlbumObjectByPic(AlbumIndex, NDest, NSrc)
        SubPseudMoveAlbumObjectByPic(MamezuIndex, NDest, NSrc)
    End Sub

    ''' <summary>
    ''' Arguments are passed unchanged and in the same order (NStart, NKosu, NEnd) to both sets.
    ''' </summary>
    Public Sub PseudDeleteAlbumObjectByPic(ByVal NStart As Integer, ByVal NKosu As Integer, ByVal NEnd As Integer)
        SubPseudDeleteAlbumObjectByPic(AlbumIndex, NStart, NKosu, NEnd)
        SubPseudDeleteAlbumObjectByPic(MamezuIndex, NStart, NKosu, NEnd)
    End Sub


End Module
