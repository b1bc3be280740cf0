' Keeps the album's page table tmPageInfo and the picture-indexed arrays (PicArray, TitleArray,
' CommentArray and the RTF title and comment arrays) in step while pages and pictures are
' inserted, moved or removed, and answers per-page style queries. A page's slot count is tmTatenum
' times tmYokonum of the tmStyle entry keyed by its layout style, sheet number and paper flag.
' GetTotalKosu sums these counts, so page p owns indexes GetTotalKosu(p - 1) + 1 to
' GetTotalKosu(p). The AddArraySize routines grow the arrays with ReDim Preserve, and the move
' routines then shift entries with ReverseMoveArray and blank gaps with FillNullString. Most
' getters clamp the page number and read one tmStyle field.
Option Strict Off
Option Explicit On

Module cPageAttribute
    ''' <summary>
    ''' Layout copied into the pages that AddArraySizeWithDifferentPageInfo (off a complex layout)
    ''' and ExchangeSelectedPageInfo insert. It must hold the wanted layout before either routine is
    ''' called, because both read it instead of taking a parameter.
    ''' </summary>
    Public tmAddPageInfo As cPublicVar.PageInfo       'ＲＴＦのページ追加・削除用の行
    ''' <summary>
    ''' Shifts picture, title and comment entries to open room for tmpSelectedTotalNum pictures
    ''' placed after picture tmpSelectedPicNum. On a complex layout it may first push entries back
    ''' by the slots of AddPageNum new pages, then opens the gap only up to the end of the inserted
    ''' pages and blanks their AddSpaceNum unused slots. Otherwise it opens the gap across the whole
    ''' album. The arrays must already be sized for the new total, because nothing here resizes
    ''' them.
    ''' </summary>
    Public Sub MoveArrayElement(ByVal FlagOnComplexLayout As Boolean, _
                                ByVal AddPageNum As Integer, _
                                ByVal AddSpaceNum As Integer, _
                                ByVal AlbumPageNum As Integer, _
                                ByVal tmpSelectedPicNum As Integer, _
                                ByVal tmpSelectedTotalNum As Integer)

        Dim TotalPageKosu As Integer
        Dim KindPageKosu As Integer

        ' The first pass runs only when pages are actually inserted on a complex layout; with
        ' AddPageNum 0 the shift would be 0 anyway.
        If FlagOnComplexLayout And AddPageNum <> 0 Then
            TotalPageKosu = GetTotalKosu(m_TotalpageNum)                      '総ページ総数を算出
            KindPageKosu = GetTotalKosu(AlbumPageNum - 1)                                             '挿入ページまでの総数を算出

            ' Each index from the first slot of page AlbumPageNum to the album's last slot takes
            ' the entry AddPageNum * GetKosu(AlbumPageNum - 1) places earlier. Example: AddPageNum
            ' 2 and 6 slots on the page before the insertion point give a shift of 12.
            ReverseMoveArray(TotalPageKosu, KindPageKosu + 1, AddPageNum * GetKosu((AlbumPageNum - 1)))   '配列（挿入ページ以降）を移動する
        End If

        If FlagOnComplexLayout Then
            ' The second pass is bounded by the last slot of the inserted pages rather than the
            ' album end.
            TotalPageKosu = GetTotalKosu(AlbumPageNum + AddPageNum - 1)                                   '挿入ページまでの総数を算出
            KindPageKosu = tmpSelectedPicNum + tmpSelectedTotalNum         '追加ページ選択された最初の写真番号

            ' Indexes from tmpSelectedPicNum + tmpSelectedTotalNum up to TotalPageKosu take the
            ' entry tmpSelectedTotalNum places earlier. Indexes tmpSelectedPicNum to
            ' tmpSelectedPicNum + tmpSelectedTotalNum - 1 keep stale copies until the caller
            ' writes them. Example: selected 5, count 3, TotalPageKosu 20 moves 5..17 to 8..20.
            ReverseMoveArray(TotalPageKosu, KindPageKosu, tmpSelectedTotalNum)                            '配列（挿入ページ以降）を移動する
            ' Blanks the last AddSpaceNum slots ending at TotalPageKosu. With AddSpaceNum 0 the
            ' start is above the end and nothing changes.
            FillNullString(TotalPageKosu - AddSpaceNum + 1, TotalPageKosu)                                '不足している写真を埋める
        Else
            '２．２　移動元配列を空にする
            TotalPageKosu = GetTotalKosu(m_TotalpageNum)                                                  '総ページ総数を算出
            KindPageKosu = tmpSelectedPicNum + tmpSelectedTotalNum         '追加ページ選択された最初の写真番号
            ' This is the same shift but it runs up to the album's last slot. The entries that
            ' were in the final tmpSelectedTotalNum slots before the call are overwritten, so
            ' those slots must already be empty.
            ReverseMoveArray(TotalPageKosu, KindPageKosu, tmpSelectedTotalNum)     '配列（移動した写真以降）を移動し、空くを埋める （移動元）
        End If
    End Sub
    ''' <summary>
    ''' Variant of MoveArrayElement in which the inserted pages have their own slot count tmpKosu,
    ''' which may differ from page PL's. ExtraPageNum counts filler pages sized by page PL, and
    ''' IntWk1 is a further entry count that widens both the shift and the padding offset. After the
    ''' shifts it blanks the unfilled rest of the last page the selection occupies and the IntWk1
    ''' slots just after tmpSelectedPicNum.
    ''' </summary>
    Public Sub MoveArrayElementWithAddDifferentLayout(ByVal FlagOnComplexLayout As Boolean, _
                                                   ByVal tmpKosu As Integer, _
                                                   ByVal AddPageNum As Integer, _
                                                   ByVal ExtraPageNum As Integer, _
                                                   ByVal PL As Integer, _
                                                   ByVal AlbumPageNum As Integer, _
                                                   ByVal tmpSelectedPicNum As Integer, _
                                                   ByVal tmpSelectedTotalNum As Integer, _
                                                   ByVal IntWk1 As Integer)

        Dim picNumTotal As Integer
        Dim PageTotal As Integer

        '５．追加により、移動する配列を算出・実行
        If FlagOnComplexLayout Then
            PageTotal = GetTotalKosu(m_TotalpageNum)                                               '選択された総ページ数を算出
            picNumTotal = GetTotalKosu(PL)                                                          '追加ページ前の総ページ数を算出
            '差し込むページがある場合
            If AddPageNum <> 0 Then
                ' Every index from the first slot after page PL to the album end takes the entry
                ' tmpKosu * AddPageNum places earlier, which opens room for AddPageNum pages of
                ' tmpKosu slots.
                ReverseMoveArray(PageTotal, picNumTotal + 1, tmpKosu * AddPageNum)
            End If

            If ExtraPageNum <> 0 Then
                '余白分だけ後方に移動する
                PageTotal = GetTotalKosu(m_TotalpageNum)
                picNumTotal = GetTotalKosu(AlbumPageNum + AddPageNum - 1)
                ReverseMoveArray(PageTotal, picNumTotal + 1, GetKosu(PL) * ExtraPageNum)
                '余白部分を取り敢えず空欄で埋める
                picNumTotal = GetTotalKosu(AlbumPageNum + AddPageNum - 1)
                PageTotal = GetKosu(PL)
                ' Example: page PL has 4 slots and ExtraPageNum is 2. The 8 slots right after the
                ' inserted pages are blanked, so the copies the shift left there do not show as
                ' pictures.
                FillNullString(picNumTotal + 1, picNumTotal + PageTotal * ExtraPageNum)
            End If

            If IntWk1 <> 0 Then
                PageTotal = GetTotalKosu(AlbumPageNum + AddPageNum + ExtraPageNum - 1)
                picNumTotal = tmpSelectedPicNum
                ' Each index from tmpSelectedPicNum + 1 to the end of the filler pages takes the
                ' entry IntWk1 places earlier; with IntWk1 0 this branch is skipped.
                ReverseMoveArray(PageTotal, picNumTotal + 1, IntWk1)
            End If
        Else

            ' Off a complex layout the whole insertion is one shift to the album end. Example:
            ' tmpKosu 6, AddPageNum 1, IntWk1 2 give tmpPicNum 8, so indexes from
            ' tmpSelectedPicNum + 9 onward take the entry 8 places earlier.
            Dim tmpPicNum = tmpKosu * AddPageNum + IntWk1
            PageTotal = GetTotalKosu(m_TotalpageNum)                                               '選択された総ページ数を算出
            ReverseMoveArray(PageTotal, tmpSelectedPicNum + tmpPicNum + 1, tmpPicNum)
        End If

        '６．　移動した最後のページの最後まで空欄を埋める

        If tmpSelectedTotalNum Mod tmpKosu = 0 Then
            ' An exact multiple means the last page of the selection is full and needs no padding.
            ' A tmpKosu of 0 makes the Mod test above raise a division error.
            PageTotal = 0
        Else
            ' PageTotal is reused here as the count of slots left empty on the last page the
            ' selection fills. Example: tmpKosu 6 with 8 selected pictures leaves 8 Mod 6 = 2 on
            ' that page, so 4 slots are padded.
            PageTotal = tmpKosu - tmpSelectedTotalNum Mod tmpKosu
        End If
        ' Padding starts after the moved selection and the IntWk1 entries, at tmpSelectedPicNum +
        ' tmpSelectedTotalNum + IntWk1 + 1, and runs for PageTotal slots. With PageTotal 0 the
        ' range is empty.
        FillNullString(tmpSelectedPicNum + tmpSelectedTotalNum + 1 + IntWk1, _
                       tmpSelectedPicNum + tmpSelectedTotalNum + IntWk1 + PageTotal)                               '不足している写真を埋める

        ' Blanks the IntWk1 slots directly after tmpSelectedPicNum; with IntWk1 0 the range is
        ' empty and nothing changes.
        FillNullString(tmpSelectedPicNum + 1, tmpSelectedPicNum + IntWk1) '移動した写真の部分を埋める

    End Sub

    ''' <summary>
    ''' Copies each entry of PicArray, TitleArray and CommentArray NKosu places later, walking
    ''' destinations downward from NStart to NEnd. The downward walk reads each lower source before
    ''' anything overwrites it. Sources below the destination range keep their old values, and
    ''' callers blank them with FillNullString. If NStart is below NEnd, nothing moves. Example:
    ''' NStart 10, NEnd 5, NKosu 2 copies 8..3 into 10..5 and leaves 3 and 4 unchanged.
    ''' </summary>
    Public Sub ReverseMoveArray(ByVal NStart As Integer, ByVal NEnd As Integer, ByVal NKosu As Integer)

        Dim i As Integer
        For i = NStart To NEnd Step -1
            ' The guard only skips negative sources, so index 0 can still be copied. Destinations
            ' above the arrays' upper bound raise an error, so NStart must lie within the arrays.
            If i - NKosu >= 0 Then PicArray(i) = PicArray(i - NKosu)
        Next i
        For i = NStart To NEnd Step -1
            If i - NKosu >= 0 Then TitleArray(i) = TitleArray(i - NKosu)
        Next i
        For i = NStart To NEnd Step -1
            If i - NKosu >= 0 Then CommentArray(i) = CommentArray(i - NKosu)
        Next i
    End Sub
    ''' <summary>
    ''' Sets all three picture arrays to empty from NStart to NEnd inclusive. NStart above NEnd does
    ''' nothing, which is what callers get when they pass a count of 0. Both ends must be inside the
    ''' arrays' bounds.
    ''' </summary>
    Public Sub FillNullString(ByVal NStart As Integer, ByVal NEnd As Integer)

        Dim i As Integer
        For i = NStart To NEnd

            PicArray(i) = String.Empty
            TitleArray(i) = String.Empty
            CommentArray(i) = String.Empty

        Next i
    End Sub
    ''' <summary>
    ''' Makes room for NKosu RTF comments and titles after index NStart. Each array grows by NKosu,
    ''' the new tail is blanked, entries from NStart + 1 onward move up by NKosu, and NStart + 1 to
    ''' NStart + NKosu are blanked. When the matching IncludePicNum check returns True, the array is
    ''' instead cleared from NStart + 1 to its end. Example: upper bound 10, NStart 4, NKosu 2 grows
    ''' the array to 12, moves 5..10 to 7..12, then blanks 5 and 6.
    ''' </summary>
    Public Sub PseudAddRTFArrayByPic(ByVal NStart As Integer, ByVal NKosu As Integer)

        ' Any runtime error, such as an index beyond an array, is skipped and the next statement
        ' runs, so a failing step leaves the arrays partly updated instead of stopping the
        ' routine.
        On Error Resume Next

        Dim tempUbound As Integer
        Dim i As Integer
        '１．コメント

        tempUbound = GetUbound(RTFCommentArray, 0)
        ' tempUbound is read before the resize so it marks the old end, which the blanking loop
        ' below starts after.
        ReDim Preserve RTFCommentArray(tempUbound + NKosu)

        If CommentShowSelectIncludePicNum() = False Then

            For i = tempUbound + 1 To tempUbound + NKosu
                RTFCommentArray(i) = String.Empty
            Next i

            ' Runs from the new top down so each source is read before it is overwritten; the i -
            ' NKosu guard skips negative sources.
            For i = GetUbound(RTFCommentArray, 0) To NStart + NKosu + 1 Step -1
                If i - NKosu >= 0 Then RTFCommentArray(i) = RTFCommentArray(i - NKosu)
            Next i

            For i = NStart + 1 To NStart + NKosu
                RTFCommentArray(i) = String.Empty
            Next i
        Else
            ' In this mode nothing is kept past the insertion point: every entry after NStart, new
            ' tail included, is emptied.
            For i = NStart + 1 To GetUbound(RTFCommentArray, 0)
                RTFCommentArray(i) = String.Empty
            Next i
        End If

        ' Titles go through the same grow, shift and blank sequence, driven by
        ' TitleShowSelectIncludePicNum instead.
        tempUbound = GetUbound(RTFTitleArray, 0)
        ReDim Preserve RTFTitleArray(tempUbound + NKosu)

        If TitleShowSelectIncludePicNum() = False Then
            For i = tempUbound + 1 To tempUbound + NKosu
                RTFTitleArray(i) = String.Empty
            Next i

            For i = GetUbound(RTFTitleArray, 0) To NStart + NKosu + 1 Step -1
                If i - NKosu >= 0 Then RTFTitleArray(i) = RTFTitleArray(i - NKosu)
            Next i

            For i = NStart + 1 To NStart + NKosu
                RTFTitleArray(i) = String.Empty
            Next i
        Else
            For i = NStart + 1 To GetUbound(RTFTitleArray, 0)
                RTFTitleArray(i) = String.Empty
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Shifts RTF comments and titles in NStart + 1 to NEnd - NKosu up by NKosu without resizing,
    ''' then blanks NStart + 1 to NStart + NKosu. The entries that were in the last NKosu positions
    ''' up to NEnd are overwritten, and entries after NEnd are untouched. Example: NStart 2, NEnd 9,
    ''' NKosu 3 copies 3..6 to 6..9 and blanks 3..5. When the IncludePicNum check is True, the array
    ''' is cleared from NStart + 1 to its end.
    ''' </summary>
    Public Sub PseudAddMoveRTFArrayByPic(ByVal NStart As Integer, ByVal NEnd As Integer, ByVal NKosu As Integer)

        On Error Resume Next
        Dim i As Integer
        '１．コメント

        If CommentShowSelectIncludePicNum() = False Then

            ' There is no negative-index guard here. Under On Error Resume Next, an out-of-range
            ' index makes that assignment fail and leaves the destination unchanged.
            For i = NEnd To NStart + NKosu + 1 Step -1
                RTFCommentArray(i) = RTFCommentArray(i - NKosu)
            Next i

            For i = NStart + 1 To NStart + NKosu
                RTFCommentArray(i) = String.Empty
            Next i
        Else
            For i = NStart + 1 To GetUbound(RTFCommentArray, 0)
                RTFCommentArray(i) = String.Empty
            Next i
        End If

        '２．タイトル
        If TitleShowSelectIncludePicNum() = False Then

            ' Titles use the same descending copy so sources are read before being overwritten.
            For i = NEnd To NStart + NKosu + 1 Step -1
                RTFTitleArray(i) = RTFTitleArray(i - NKosu)
            Next i

            For i = NStart + 1 To NStart + NKosu
                RTFTitleArray(i) = String.Empty
            Next i
        Else
            For i = NStart + 1 To GetUbound(RTFTitleArray, 0)
                RTFTitleArray(i) = String.Empty
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Removes NKosu RTF entries starting at NStart inclusive, unlike the add routines, which work
    ''' after NStart. Entries after the removed block up to NEnd move down by NKosu, and the last
    ''' NKosu positions up to NEnd are blanked. Example: NStart 3, NKosu 2, NEnd 8 moves 5..8 to
    ''' 3..6 and blanks 7 and 8. The argument order here is NKosu before NEnd.
    ''' </summary>
    Public Sub PseudDeleteRTFArrayByPic(ByVal NStart As Integer, ByVal NKosu As Integer, ByVal NEnd As Integer)
        On Error Resume Next
        Dim i As Integer
        '１．コメント

        If CommentShowSelectIncludePicNum() = False Then

            ' Blanking the removed block first means it ends empty even when NStart > NEnd - NKosu
            ' and the copy loop does not run.
            For i = NStart To NStart + NKosu - 1
                RTFCommentArray(i) = String.Empty
            Next i

            ' A move toward lower indexes must ascend: each source i + NKosu is read before the
            ' loop reaches and overwrites it.
            For i = NStart To NEnd - NKosu
                RTFCommentArray(i) = RTFCommentArray(i + NKosu)
            Next i

            ' Clears the tail whose entries were copied down, so each entry appears once.
            For i = NEnd - NKosu + 1 To NEnd
                RTFCommentArray(i) = String.Empty
            Next i
        Else
            ' When the IncludePicNum check is True, everything from NStart to the array end is
            ' cleared instead of moved.
            For i = NStart To GetUbound(RTFCommentArray, 0)
                RTFCommentArray(i) = String.Empty
            Next i
        End If

        '２．タイトル
        If TitleShowSelectIncludePicNum() = False Then

            For i = NStart To NStart + NKosu - 1
                RTFTitleArray(i) = String.Empty
            Next i

            For i = NStart To NEnd - NKosu
                RTFTitleArray(i) = RTFTitleArray(i + NKosu)
            Next i

            For i = NEnd - NKosu + 1 To NEnd
                RTFTitleArray(i) = String.Empty
            Next i
        Else
            For i = NStart To GetUbound(RTFTitleArray, 0)
                RTFTitleArray(i) = String.Empty
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Moves one RTF comment and title from NSrc to NDest, overwriting what NDest held. When the
    ''' IncludePicNum check is True, both positions are only blanked.
    ''' </summary>
    Public Sub PseudMoveRTFArrayByPic(ByVal NDest As Integer, ByVal NSrc As Integer)
        '/// NDestへNSrcをコピーした後,NSrc側をFillで塗りつぶし
        On Error Resume Next
        ' Needed because copy-then-clear on one index would erase the entry it meant to move.
        If NDest = NSrc Then Exit Sub

        '１．コメント
        If CommentShowSelectIncludePicNum() = False Then
            RTFCommentArray(NDest) = RTFCommentArray(NSrc)
            RTFCommentArray(NSrc) = String.Empty
        Else
            RTFCommentArray(NSrc) = String.Empty
            RTFCommentArray(NDest) = String.Empty
        End If
        '２．タイトル
        If TitleShowSelectIncludePicNum() = False Then
            RTFTitleArray(NDest) = RTFTitleArray(NSrc)
            RTFTitleArray(NSrc) = String.Empty
        Else
            RTFTitleArray(NSrc) = String.Empty
            RTFTitleArray(NDest) = String.Empty
        End If
    End Sub
    ''' <summary>
    ''' Exchanges the RTF comment and title at NDest and NSrc. Each kind follows its own
    ''' IncludePicNum check, so titles may be swapped while comments are blanked, or the other way
    ''' round.
    ''' </summary>
    Public Sub PseudSwapRTFArrayByPic(ByVal NDest As Integer, ByVal NSrc As Integer)
        On Error Resume Next

        Dim TempStr As String

        '１．コメント
        If CommentShowSelectIncludePicNum() = False Then
            TempStr = RTFCommentArray(NDest)
            RTFCommentArray(NDest) = RTFCommentArray(NSrc)
            RTFCommentArray(NSrc) = TempStr
        Else
            RTFCommentArray(NDest) = String.Empty
            RTFCommentArray(NSrc) = String.Empty
        End If
        '２．タイトル
        If TitleShowSelectIncludePicNum() = False Then
            TempStr = RTFTitleArray(NDest)
            RTFTitleArray(NDest) = RTFTitleArray(NSrc)
            RTFTitleArray(NSrc) = TempStr
        Else
            RTFTitleArray(NDest) = String.Empty
            RTFTitleArray(NSrc) = String.Empty

        End If
    End Sub
    ''' <summary>
    ''' Sizes RTFCommentArray and RTFTitleArray to the album's total slot count, and RTFHeaderArray
    ''' and RTFFooterArray to the page count. Only the entries added by the resize are blanked, so
    ''' existing text survives; shrinking keeps the leading entries. Call it once m_TotalpageNum and
    ''' tmPageInfo are final, since both sizes come from them.
    ''' </summary>
    Public Sub SetRTFArray()

        Dim i As Integer
        Dim maxPage As Integer

        maxPage = GetTotalKosu(m_TotalpageNum)

        Dim tmUbound As Integer
        ' The bound is read before ReDim so the loop starts at the first new index; when the array
        ' shrinks, the loop runs zero times.
        tmUbound = GetUbound(RTFCommentArray, 0)
        ReDim Preserve RTFCommentArray(maxPage)

        For i = tmUbound + 1 To maxPage
            If i >= 0 Then RTFCommentArray(i) = String.Empty
        Next i

        tmUbound = GetUbound(RTFTitleArray, 0)
        ReDim Preserve RTFTitleArray(maxPage)

        For i = tmUbound + 1 To maxPage
            If i >= 0 Then RTFTitleArray(i) = String.Empty
        Next i

        tmUbound = GetUbound(RTFHeaderArray, 0)
        ' Only RTFHeaderArray's old bound is taken, so RTFFooterArray's new entries are blanked
        ' from that same index. This assumes both arrays had the same length.
        ReDim Preserve RTFHeaderArray(m_TotalpageNum)
        ReDim Preserve RTFFooterArray(m_TotalpageNum)

        For i = tmUbound + 1 To m_TotalpageNum
            If i >= 0 Then
                RTFHeaderArray(i) = String.Empty
                RTFFooterArray(i) = String.Empty
            End If
        Next i

        FillStringEmptyArray()

    End Sub
    ''' <summary>
    ''' Empties every RTF comment and title from index 1 up while keeping the array sizes. Index 0
    ''' and the header and footer arrays are left as they are.
    ''' </summary>
    Public Sub ReSetRTFArray()

        Dim i As Integer

        For i = 1 To GetUbound(RTFCommentArray, 0)
            RTFCommentArray(i) = String.Empty
        Next i

        For i = 1 To GetUbound(RTFTitleArray, 0)
            RTFTitleArray(i) = String.Empty
        Next i

    End Sub
    ''' <summary>
    ''' True when any two neighbouring pages from startPageNum to endPageNum differ in GetFlagTY,
    ''' that is, one has an even paper code (named with 縦 by GetPaperSize) and the other an odd one.
    ''' A one-page or empty range gives False.
    ''' </summary>
    Public Function IsDifferentOrientationExists(ByVal startPageNum As Integer, ByVal endPageNum As Integer) As Boolean
        Dim i As Integer
        For i = startPageNum To endPageNum - 1
            If GetFlagTY(i) <> GetFlagTY(i + 1) Then
                IsDifferentOrientationExists = True
                Exit Function
            End If
        Next i
        IsDifferentOrientationExists = False
    End Function
    ''' <summary>
    ''' Returns the first page after PageNum, up to endPageNum, whose GetFlagTY differs from
    ''' PageNum's; each page is compared with PageNum, not with its predecessor. Page numbers start
    ''' at 1, so 0 serves as the not-found result.
    ''' </summary>
    Public Function NextDifferentOrientationPageNum(ByVal PageNum As Integer, ByVal endPageNum As Integer) As Integer
        Dim i As Integer
        For i = PageNum + 1 To endPageNum
            If GetFlagTY(PageNum) <> GetFlagTY(i) Then
                NextDifferentOrientationPageNum = i
                Exit Function
            End If
        Next i
        NextDifferentOrientationPageNum = 0 'If not exists.
    End Function
    ''' <summary>
    ''' Walks pages from PageNum in units. A page whose layout differs from the next is a unit on
    ''' its own, and two pages of equal layout form one unit. tmSp starts at sP and grows by 2 per
    ''' unit. On the first GetFlagTY change from the starting page, it sets PageNum (ByRef) and
    ''' returns tmSp, or tmSp + 2 when the change is on the page after a single unit. If no change
    ''' occurs up to endPageNum, it returns 0 and PageNum is unchanged.
    ''' </summary>
    Public Function NextDifferentOrientationPageNumFor見開き(ByRef PageNum As Integer, ByVal sP As Integer, ByVal endPageNum As Integer) As Integer
        '・　引数の例
        'PageNum = 1 , 見開き


        Dim i As Integer
        Dim tmSp As Integer

        tmSp = sP

        i = PageNum

        ' Example: PageNum 1, sP 1, pages 1 and 2 share a 縦 paper layout, and page 3 stands alone
        ' on a 横 paper code. The first pass sees a pair with no change and moves i to 3 and tmSp
        ' to 3. The second pass finds page 3 differs, sets PageNum to 3 and returns 3.
        Do
            ' IsLayoutDifferent also returns True past the last page, so the final page is always
            ' a unit on its own.
            If IsLayoutDifferent(i, i + 1) = True Then

                If GetFlagTY(PageNum) <> GetFlagTY(i) Then
                    PageNum = i
                    NextDifferentOrientationPageNumFor見開き = tmSp
                    Exit Function
                ElseIf GetFlagTY(PageNum) <> GetFlagTY(i + 1) Then
                    ' The change is on the page after this single unit, which starts the next
                    ' unit, so that unit's counter tmSp + 2 is returned.
                    PageNum = i + 1
                    NextDifferentOrientationPageNumFor見開き = tmSp + 2
                    Exit Function
                Else
                    ' Neither page changes: advance one page, since this unit holds only page i.
                    i = i + 1

                End If
            Else
                ' For a pair only page i needs checking. Equal layouts share tmFlagSelectedPaper,
                ' and GetFlagTY depends on nothing else, so page i + 1 has the same value.
                If GetFlagTY(PageNum) <> GetFlagTY(i) Then
                    PageNum = i + 1
                    NextDifferentOrientationPageNumFor見開き = tmSp
                    Exit Function
                End If
                i = i + 2
            End If


            ' Runs after either advance, so every unit, single or paired, adds 2 to the counter.
            tmSp = tmSp + 2

        Loop Until i > endPageNum


        NextDifferentOrientationPageNumFor見開き = 0 'If not exists.
    End Function
    ''' <summary>
    ''' Same walk as NextDifferentOrientationPageNumFor見開き, except the counter grows by 1 per unit
    ''' and a change on the page after a single unit returns tmSp + 1.
    ''' </summary>
    Public Function NextDifferentOrientationPageNumFor袋とじ(ByRef PageNum As Integer, ByVal sP As Integer, ByVal endPageNum As Integer) As Integer
        '・　引数の例
        'PageNum = 1 , 見開き


        Dim i As Integer
        Dim tmSp As Integer

        tmSp = sP

        i = PageNum

        Do
            If IsLayoutDifferent(i, i + 1) = True Then

                If GetFlagTY(PageNum) <> GetFlagTY(i) Then
                    PageNum = i
                    NextDifferentOrientationPageNumFor袋とじ = tmSp
                    Exit Function
                ElseIf GetFlagTY(PageNum) <> GetFlagTY(i + 1) Then
                    PageNum = i + 1
                    NextDifferentOrientationPageNumFor袋とじ = tmSp + 1
                    Exit Function
                Else
                    i = i + 1

                End If
            Else
                If GetFlagTY(PageNum) <> GetFlagTY(i) Then
                    PageNum = i + 1
                    NextDifferentOrientationPageNumFor袋とじ = tmSp
                    Exit Function
                End If
                i = i + 2
            End If


            tmSp = tmSp + 1

        Loop Until i > endPageNum


        NextDifferentOrientationPageNumFor袋とじ = 0 'If not exists.
    End Function
    ''' <summary>
    ''' Maps a unit number PageNum to a page number. A page whose layout differs from the next is
    ''' one unit, and two pages of equal layout are one unit that maps to the pair's second page.
    ''' Example: pages 1 and 2 share a layout and page 3 is last, so PageNum 1 gives 2 and PageNum 2
    ''' gives 3. PageNum must be at least 1, because the loop ends only when the counter equals it.
    ''' </summary>
    Public Function RealPageNumFor袋とじ(ByVal PageNum As Integer) As Integer
        On Error Resume Next
        Dim realPage As Integer
        Dim VirtualPage As Integer
        VirtualPage = 1
        realPage = 0
        Do
            ' Past the last page IsLayoutDifferent returns True, so the walk then advances one
            ' page per unit and any positive PageNum is reached.
            If IsLayoutDifferent(VirtualPage, VirtualPage + 1) = True Then
                realPage = realPage + 1
                If realPage = PageNum Then
                    RealPageNumFor袋とじ = VirtualPage
                    Exit Function
                End If
                VirtualPage = VirtualPage + 1
            Else
                realPage = realPage + 1
                If realPage = PageNum Then
                    RealPageNumFor袋とじ = VirtualPage + 1
                    Exit Function
                End If
                VirtualPage = VirtualPage + 2

            End If

        Loop

    End Function
    ''' <summary>
    ''' Maps PageNum to a page when every unit covers two consecutive PageNum values. A single-page
    ''' unit maps both values to its page; in a pair the odd value maps to the first page and the
    ''' even value to the second. Example: page 1 alone and pages 2 and 3 paired give 1 for PageNum
    ''' 1 and 2, then 2 for 3 and 3 for 4. PageNum must be at least 1, because the loop ends only on
    ''' a match.
    ''' </summary>
    Public Function RealPageNumFor見開き(ByVal PageNum As Integer) As Integer
        Dim VirtualPage As Integer
        Dim realPage As Integer
        VirtualPage = 1
        realPage = 0
        Do
            If IsLayoutDifferent(VirtualPage, VirtualPage + 1) = True Then
                realPage = realPage + 2
                If PageNum = realPage - 1 Then
                    RealPageNumFor見開き = VirtualPage
                    Exit Function
                ElseIf PageNum = realPage Then
                    RealPageNumFor見開き = VirtualPage
                    Exit Function
                End If

                VirtualPage = VirtualPage + 1
            Else
                realPage = realPage + 2
                If PageNum = realPage - 1 Then
                    RealPageNumFor見開き = VirtualPage
                    Exit Function
                ElseIf PageNum = realPage Then
                    RealPageNumFor見開き = VirtualPage + 1
                    Exit Function
                End If
                VirtualPage = VirtualPage + 2

            End If

        Loop

    End Function

    ''' <summary>
    ''' Compares only the three fields that key tmStyle and tmLayoutName, so page infos judged equal
    ''' read the same style entry; other PageInfo fields are ignored.
    ''' </summary>
    Public Function IsPageInfoEqual(ByVal tmPageInfo1 As cPublicVar.PageInfo, ByVal tmPageInfo2 As cPublicVar.PageInfo) As Boolean

        Dim FlagSame As Boolean

        FlagSame = False
        If tmPageInfo1.tmLayoutStyle = tmPageInfo2.tmLayoutStyle And tmPageInfo1.tmSelectedPicSheetNum = tmPageInfo2.tmSelectedPicSheetNum And tmPageInfo1.tmFlagSelectedPaper = tmPageInfo2.tmFlagSelectedPaper Then
            FlagSame = True
        End If
        IsPageInfoEqual = FlagSame
    End Function
    ''' <summary>
    ''' Clamps a page number into tmPageInfo's index range: negatives become 0, the entry
    ''' GetDefaultKosu and GetDefaultFlagTY read, and numbers past the end become the last index.
    ''' Example with upper bound 5: -1 gives 0, 7 gives 5, 3 stays 3.
    ''' </summary>
    Private Function GetOnCaseOfInvalidPageNum(ByVal PageNum As Integer) As Integer
        If PageNum < 0 Then
            GetOnCaseOfInvalidPageNum = 0
        ElseIf PageNum > GetUbound(tmPageInfo, 0) Then
            GetOnCaseOfInvalidPageNum = GetUbound(tmPageInfo, 0)
        Else
            GetOnCaseOfInvalidPageNum = PageNum
        End If
    End Function
    ''' <summary>
    ''' Slot count of a page after clamping, so a page past the end of tmPageInfo counts with the
    ''' last page's layout. GetTotalKosu and GetPicPageNum use this to size pages that have no entry
    ''' yet.
    ''' </summary>
    Public Function GetAddKosu(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        If UBound(tmPageInfo) >= PageNum Then
            With tmPageInfo(PageNum)
                GetAddKosu = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTatenum * tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmYokonum
            End With
        Else
            With tmPageInfo(GetOnCaseOfInvalidPageNum(PageNum))
                GetAddKosu = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTatenum * tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmYokonum
            End With
        End If
    End Function
    ''' <summary>
    ''' Returns the display name for paper codes 0 to 9; any other code keeps the A4縦 default. Even
    ''' codes carry 縦 and odd codes 横, the same split GetFlagTY and GetPagePortrait use.
    ''' </summary>
    Public Function GetPaperSize(ByVal PageNum As Integer) As String
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetPaperSize = "A4縦"
        With tmPageInfo(PageNum)
            Select Case .tmFlagSelectedPaper
                Case 0 : GetPaperSize = "A4縦"
                Case 1 : GetPaperSize = "A4横"
                Case 2 : GetPaperSize = "A3縦"
                Case 3 : GetPaperSize = "A3横"
                Case 4 : GetPaperSize = "B4縦"
                Case 5 : GetPaperSize = "B4横"
                Case 6 : GetPaperSize = "B5縦"
                Case 7 : GetPaperSize = "B5横"
                ' Codes 8 and 9 build the name from m_UserPaperName.
                Case 8 : GetPaperSize = m_UserPaperName & "縦"
                Case 9 : GetPaperSize = m_UserPaperName & "横"
            End Select
        End With
    End Function
    ''' <summary>
    ''' Like most getters below, it clamps the page and reads one field of the tmStyle entry keyed
    ''' by the page's layout style, sheet number and paper flag. Pages sharing that key share the
    ''' value, so the setting belongs to the layout, not the single page.
    ''' </summary>
    Public Function GetTitleShowSelect(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTitleShowSelect = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleShowSelect
        End With
    End Function
    ''' <summary>
    ''' Footer font getters each read one field of tmFooterFont. The header, comment, title, picture
    ''' and Mamezu groups below follow the same pattern with their own font record.
    ''' </summary>
    Public Function GetFooterFontName(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterFontName = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterFont.tmFontName
        End With
    End Function
    Public Function GetFooterFontBold(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterFontBold = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterFont.tmFontBold
        End With
    End Function
    Public Function GetFooterFontSize(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterFontSize = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterFont.tmFontSize
            ' A stored size of 0 is replaced by 11 and written back into tmStyle. This changes the
            ' shared style entry for every page using that layout, not only this read.
            If GetFooterFontSize = 0 Then
                GetFooterFontSize = 11
                tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterFont.tmFontSize = 11
            End If
        End With
    End Function
    Public Function GetFooterFontColor(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterFontColor = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterFont.tmFontColor
        End With
    End Function
    ''' <summary>
    ''' CType converts the stored number to mObjectCommon.nAlignH; .NET does not check enum
    ''' membership, so an unlisted number passes through as is.
    ''' </summary>
    Public Function GetFooterAlignH(ByVal PageNum As Integer) As mObjectCommon.nAlignH
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterAlignH = CType(tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterFont.tmAlignH, mObjectCommon.nAlignH)
        End With
    End Function
    Public Function GetFooterAlignV(ByVal PageNum As Integer) As mObjectCommon.nAlignV
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterAlignV = CType(tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterFont.tmAlignV, mObjectCommon.nAlignV)

        End With
    End Function
    Public Function GetFooterULine(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterULine = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterFont.tmULine
        End With
    End Function
    Public Function GetFooterStyle1(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterStyle1 = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterFont.tmStyle1
        End With
    End Function
    Public Function GetFooterStyle2(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterStyle2 = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterFont.tmStyle2
        End With
    End Function
    Public Function GetFooterStyleColor(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterStyleColor = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterFont.tmStyleColor
        End With
    End Function
    ''' <summary>
    ''' Header font getters mirror the footer ones but read tmHeaderFont.
    ''' </summary>
    Public Function GetHeaderFontName(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderFontName = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderFont.tmFontName
        End With
    End Function
    Public Function GetHeaderFontBold(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderFontBold = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderFont.tmFontBold
        End With
    End Function
    Public Function GetHeaderFontSize(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderFontSize = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderFont.tmFontSize
            If GetHeaderFontSize = 0 Then
                GetHeaderFontSize = 11
                tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderFont.tmFontSize = 11
            End If
        End With
    End Function
    Public Function GetHeaderFontColor(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderFontColor = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderFont.tmFontColor
        End With
    End Function
    Public Function GetHeaderAlignH(ByVal PageNum As Integer) As mObjectCommon.nAlignH
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderAlignH = CType(tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderFont.tmAlignH, mObjectCommon.nAlignH)
        End With
    End Function
    Public Function GetHeaderAlignV(ByVal PageNum As Integer) As mObjectCommon.nAlignV
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderAlignV = CType(tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderFont.tmAlignV, mObjectCommon.nAlignV)

        End With
    End Function
    Public Function GetHeaderULine(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderULine = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderFont.tmULine
        End With
    End Function
    ''' <summary>
    ''' Header logo getters read tmHeaderLogoinfo of the page's style entry; the footer logo group
    ''' further down reads tmFooterLogoinfo.
    ''' </summary>
    Public Function GetHeaderLogoHeight(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderLogoHeight = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderLogoinfo.LogoHeight
        End With
    End Function
    Public Function GetHeaderLogoFlagShow(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderLogoFlagShow = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderLogoinfo.FlagShow
        End With
    End Function
    Public Function GetHeaderLogoAlignH(ByVal PageNum As Integer) As mObjectCommon.nAlignH
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderLogoAlignH = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderLogoinfo.AlignH
        End With
    End Function
    Public Function GetHeaderLogoAlignV(ByVal PageNum As Integer) As mObjectCommon.nAlignV
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderLogoAlignV = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderLogoinfo.AlignV
        End With
    End Function
    Public Function GetFooterLogoHeight(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterLogoHeight = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterLogoinfo.LogoHeight
        End With
    End Function
    Public Function GetFooterLogoFlagShow(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterLogoFlagShow = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterLogoinfo.FlagShow
        End With
    End Function
    Public Function GetFooterLogoAlignH(ByVal PageNum As Integer) As mObjectCommon.nAlignH
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterLogoAlignH = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterLogoinfo.AlignH
        End With
    End Function
    Public Function GetFooterLogoAlignV(ByVal PageNum As Integer) As mObjectCommon.nAlignV
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFooterLogoAlignV = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFooterLogoinfo.AlignV
        End With
    End Function
    Public Function GetHeaderStyle1(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderStyle1 = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderFont.tmStyle1
        End With
    End Function
    Public Function GetHeaderStyle2(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderStyle2 = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderFont.tmStyle2
        End With
    End Function
    Public Function GetHeaderStyleColor(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeaderStyleColor = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeaderFont.tmStyleColor
        End With
    End Function
    ''' <summary>
    ''' Comment font getters read tmCommentFont, with the same default-of-11 write-back for size.
    ''' </summary>
    Public Function GetCommentFontName(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentFontName = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentFont.tmFontName
        End With
    End Function
    Public Function GetCommentFontBold(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentFontBold = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentFont.tmFontBold
        End With

    End Function
    Public Function GetCommentFontSize(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentFontSize = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentFont.tmFontSize
            If GetCommentFontSize = 0 Then
                GetCommentFontSize = 11
                tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentFont.tmFontSize = 11
            End If
        End With
    End Function
    Public Function GetCommentFontColor(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentFontColor = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentFont.tmFontColor
        End With
    End Function
    Public Function GetCommentAlignH(ByVal PageNum As Integer) As mObjectCommon.nAlignH
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentAlignH = CType(tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentFont.tmAlignH, mObjectCommon.nAlignH)
        End With
    End Function
    Public Function GetCommentAlignV(ByVal PageNum As Integer) As mObjectCommon.nAlignV
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentAlignV = CType(tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentFont.tmAlignV, mObjectCommon.nAlignV)

        End With
    End Function
    Public Function GetCommentULine(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentULine = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentFont.tmULine
        End With
    End Function
    Public Function GetCommentStyle1(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentStyle1 = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentFont.tmStyle1
        End With
    End Function
    Public Function GetCommentStyle2(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentStyle2 = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentFont.tmStyle2
        End With
    End Function
    Public Function GetCommentStyleColor(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentStyleColor = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentFont.tmStyleColor
        End With
    End Function
    ''' <summary>
    ''' Title font getters read tmTitleFont, again defaulting size 0 to 11.
    ''' </summary>
    Public Function GetTitleFontName(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTitleFontName = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleFont.tmFontName
        End With
    End Function
    Public Function GetTitleFontBold(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTitleFontBold = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleFont.tmFontBold
        End With
    End Function
    Public Function GetTitleFontSize(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTitleFontSize = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleFont.tmFontSize
            If GetTitleFontSize = 0 Then
                GetTitleFontSize = 11
                tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleFont.tmFontSize = 11
            End If
        End With
    End Function
    Public Function GetTitleFontColor(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTitleFontColor = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleFont.tmFontColor
        End With
    End Function
    Public Function GetTitleAlignH(ByVal PageNum As Integer) As mObjectCommon.nAlignH
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTitleAlignH = CType(tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleFont.tmAlignH, mObjectCommon.nAlignH)
        End With
    End Function
    Public Function GetTitleAlignV(ByVal PageNum As Integer) As mObjectCommon.nAlignV
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTitleAlignV = CType(tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleFont.tmAlignV, mObjectCommon.nAlignV)

        End With
    End Function
    Public Function GetTitleULine(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTitleULine = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleFont.tmULine
        End With
    End Function
    Public Function GetTitleStyle1(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTitleStyle1 = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleFont.tmStyle1
        End With
    End Function
    Public Function GetTitleStyle2(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTitleStyle2 = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleFont.tmStyle2
        End With
    End Function
    Public Function GetTitleStyleColor(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTitleStyleColor = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleFont.tmStyleColor
        End With
    End Function
    ''' <summary>
    ''' Picture font getters read tmPicFont.
    ''' </summary>
    Public Function GetPicFontName(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPicFontName = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPicFont.tmFontName
        End With
    End Function
    Public Function GetPicFontBold(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPicFontBold = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPicFont.tmFontBold
        End With
    End Function
    Public Function GetPicFontSize(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPicFontSize = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPicFont.tmFontSize
            ' The picture font size defaults to 20, unlike 11 for the other fonts, and is also
            ' written back into tmStyle.
            If GetPicFontSize = 0 Then
                GetPicFontSize = 20
                tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPicFont.tmFontSize = 20
            End If
        End With
    End Function
    Public Function GetPicFontColor(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPicFontColor = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPicFont.tmFontColor
        End With
    End Function
    Public Function GetPicAlignH(ByVal PageNum As Integer) As mObjectCommon.nAlignH
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPicAlignH = CType(tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPicFont.tmAlignH, mObjectCommon.nAlignH)
        End With
    End Function
    Public Function GetPicAlignV(ByVal PageNum As Integer) As mObjectCommon.nAlignV
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPicAlignV = CType(tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPicFont.tmAlignV, mObjectCommon.nAlignV)

        End With
    End Function
    Public Function GetPicULine(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPicULine = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPicFont.tmULine
        End With
    End Function
    Public Function GetPicStyle1(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPicStyle1 = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPicFont.tmStyle1
        End With
    End Function
    Public Function GetPicStyle2(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPicStyle2 = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPicFont.tmStyle2
        End With
    End Function
    Public Function GetPicStyleColor(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPicStyleColor = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPicFont.tmStyleColor
        End With
    End Function
    ''' <summary>
    ''' GetMamezuShow reads a style flag; the Mamezu getters after it read tmMamezuFont.
    ''' </summary>
    Public Function GetMamezuShow(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetMamezuShow = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmMamezuShow
        End With
    End Function
    Public Function GetMamezuStyle1(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetMamezuStyle1 = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmMamezuFont.tmStyle1
        End With
    End Function
    Public Function GetMamezuStyle2(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetMamezuStyle2 = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmMamezuFont.tmStyle2
        End With
    End Function
    Public Function GetMamezuStyleColor(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetMamezuStyleColor = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmMamezuFont.tmStyleColor
        End With
    End Function
    Public Function GetMamezuAlignH(ByVal PageNum As Integer) As mObjectCommon.nAlignH
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetMamezuAlignH = CType(tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmMamezuFont.tmAlignH, mObjectCommon.nAlignH)
        End With
    End Function
    ''' <summary>
    ''' Picture number formatting (start number, left and right format strings, format code) comes
    ''' from the page's style entry like the font settings.
    ''' </summary>
    Public Function GetPicStartNum(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPicStartNum = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPicStartNum
        End With
    End Function
    Public Function GetstrPicNumFormatRight(ByVal PageNum As Integer) As String
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetstrPicNumFormatRight = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmstrPicNumFormatRight
        End With
    End Function
    Public Function GetPicNumFormatLeft(ByVal PageNum As Integer) As String
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPicNumFormatLeft = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmstrPicNumFormatLeft
        End With
    End Function
    Public Function GetPicNumFormat(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPicNumFormat = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPicNumFormat
        End With
    End Function
    ''' <summary>
    ''' Ignores the page and returns the module-wide m_FlagKeisenShow, so every page gives the same
    ''' answer. IsExcel罫線描画 reads the per-style tmKeisenShow instead.
    ''' </summary>
    Public Function GetKeisenShow(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetKeisenShow = m_FlagKeisenShow
    End Function
    Public Function GetKeisenStyle2(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetKeisenStyle2 = tmStyle(tmPageInfo(PageNum).tmLayoutStyle, tmPageInfo(PageNum).tmSelectedPicSheetNum, tmPageInfo(PageNum).tmFlagSelectedPaper).tmKeisenStyle2
    End Function
    Public Function GetTitleAutoSize(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTitleAutoSize = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleAutoSize
        End With
    End Function
    Public Function GetYohakuShow(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetYohakuShow = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmYohakuShow
        End With
    End Function
    Public Function GetstrDatePrefix(ByVal PageNum As Integer) As String
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetstrDatePrefix = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmstrDatePrefix
        End With

    End Function
    Public Function GetFlagDatePrefix(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFlagDatePrefix = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFlagDatePrefix
        End With
    End Function
    Public Function GetPictureDateFormat(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPictureDateFormat = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPictureDateFormat
        End With
    End Function
    Public Function GetFileExtention(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFileExtention = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFileExtention
        End With
    End Function
    Public Function GetCommentShowSelect(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentShowSelect = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentShowSelect
        End With
    End Function
    Public Function GetCommentMaxW(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentMaxW = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentMaxW
        End With

    End Function
    Public Function GetCommentMinW(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentMinW = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentMinW
        End With
    End Function
    Public Function GetPhotoMin(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPhotoMin = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPhotoMin
        End With
    End Function
    Public Function GetnRatio(ByVal PageNum As Integer) As Single
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetnRatio = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmnRatio
        End With
    End Function
    Public Function GetPCH(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPCH = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPCH
        End With
    End Function
    Public Function GetPCV(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPCV = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPCV
        End With
    End Function
    Public Function GetPTV(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPTV = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPTV
        End With
    End Function
    Public Function GetTCV(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTCV = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTCV
        End With
    End Function
    Public Function GetPPH(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPPH = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPPH
        End With
    End Function
    Public Function GetPPV(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetPPV = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmPPV
        End With
    End Function
    Public Function GetFPV(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFPV = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFPV
        End With
    End Function
    Public Function GetHPV(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHPV = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHPV
        End With
    End Function
    Public Function GetCommentH(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetCommentH = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmCommentH
        End With
    End Function
    Public Function GetTitleH(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTitleH = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTitleH
        End With
    End Function
    Public Function GetFootH(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFootH = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFootH
        End With
    End Function
    Public Function GetHeadH(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetHeadH = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmHeadH
        End With
    End Function
    ''' <summary>
    ''' Returns 0 for even paper codes 0 to 8 (named with 縦 by GetPaperSize) and 1 for every other
    ''' code, including codes outside 0 to 9. GetFlagTY and GetDefaultFlagTY use the same split.
    ''' </summary>
    Public Function GetPagePortrait(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            Select Case .tmFlagSelectedPaper
                Case 0, 2, 4, 6, 8
                    GetPagePortrait = 0
                Case Else
                    GetPagePortrait = 1
            End Select
        End With
    End Function
    ''' <summary>
    ''' The Try makes any exception, such as an index outside tmStyle, end the function with False,
    ''' the default of an unset Boolean result.
    ''' </summary>
    Public Function GetFlagHeader(ByVal PageNum As Integer) As Boolean
        Try
            PageNum = GetOnCaseOfInvalidPageNum(PageNum)
            With tmPageInfo(PageNum)
                GetFlagHeader = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFlagHeader
            End With
        Catch
        End Try
    End Function
    Public Function GetFlagTitle(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFlagTitle = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFlagTitle
        End With
    End Function
    Public Function GetFlagComment(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFlagComment = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFlagComment
        End With
    End Function
    Public Function GetFlagFooter(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetFlagFooter = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFlagFooter
        End With
    End Function
    ''' <summary>
    ''' Tatenum and Yokonum are the two factors of a page's slot count, and GetKosu returns their
    ''' product.
    ''' </summary>
    Public Function GetTateNum(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetTateNum = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTatenum
        End With
    End Function
    Public Function GetYokoNum(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetYokoNum = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmYokonum
        End With
    End Function
    ''' <summary>
    ''' Same split as GetPagePortrait. It depends only on tmFlagSelectedPaper, so pages with equal
    ''' layout always give the same value, which the orientation walks rely on.
    ''' </summary>
    Public Function GetFlagTY(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            Select Case .tmFlagSelectedPaper
                Case 0, 2, 4, 6, 8
                    GetFlagTY = 0
                Case Else
                    GetFlagTY = 1
            End Select
        End With
    End Function
    ''' <summary>
    ''' Converts an album-wide picture number to its 1-based position on its own page by subtracting
    ''' page slot counts until the remainder fits. Example: pages of 6, 4 and 4 slots and picture 9:
    ''' 9 &gt; 6 leaves 3, and 3 &lt;= 4 stops, giving slot 3 of page 2. A number past the last page
    ''' returns what is left after subtracting every page.
    ''' </summary>
    Public Function GetPicPos(ByVal tmpPicNum As Integer) As Integer
        Dim tmpKosu As Integer
        Dim TotalKosu As Integer
        Dim i As Integer

        TotalKosu = 0
        tmpKosu = tmpPicNum
        For i = 1 To m_TotalpageNum
            ' Pages beyond tmPageInfo's upper bound are skipped here, whereas GetTotalKosu sizes
            ' them from the last page.
            If GetUbound(tmPageInfo, 0) >= i Then
                With tmPageInfo(i)
                    TotalKosu = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTatenum * tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmYokonum
                End With
                If tmpKosu <= TotalKosu Then
                    Exit For
                End If
                tmpKosu = tmpKosu - TotalKosu
            End If
        Next i
        GetPicPos = tmpKosu
    End Function
    ''' <summary>
    ''' Turns a 0-based slot Index on the page at m_PageNumL into an album picture number: the slots
    ''' of all earlier pages plus Index + 1. Example: earlier pages hold 10 slots, so Index 2 gives
    ''' 13.
    ''' </summary>
    Public Function GetPicNum(ByVal Index As Integer) As Integer
        Dim MenKosu As Integer
        Dim Kosu As Integer

        ' Kosu feeds only the m_PageNumL = 0 case below.
        Kosu = GetKosu(m_PageNumL)
        If LayoutType = LayoutPage.SinglePage Then
            MenKosu = GetTotalKosu(m_PageNumL - 1)
            Return (MenKosu + Index + 1)
        ElseIf LayoutType = LayoutPage.Single_DoublePage Then
            MenKosu = GetTotalKosu(m_PageNumL - 1)
            Return (MenKosu + Index + 1)
        Else
            MenKosu = GetTotalKosu(m_PageNumL - 1)

            ' When m_PageNumL is 0 in the other layout types, Index is offset by GetKosu(0), the
            ' slot count of entry 0. Example: Kosu 6 and Index 7 give 2, while indexes 0 to 5 give
            ' 0 or less.
            If m_PageNumL = 0 Then
                Return (Index + 1 - Kosu)
            Else
                Return (MenKosu + Index + 1)
            End If
        End If

    End Function
    ''' <summary>
    ''' Finds the page holding an album picture number by adding page slot counts until the running
    ''' total reaches it. Example: pages of 6, 4 and 4 slots and picture 7: after page 1 the total
    ''' is 6 &lt; 7, and after page 2 it is 10, so the result is page 2. Picture 0 returns page 1,
    ''' and an exception inside the Try returns 0.
    ''' </summary>
    Public Function GetPicPageNum(ByVal tmpPicNum As Integer) As Integer
        Dim tmpKosu As Integer
        Dim TotalKosu As Integer
        Dim i As Integer
        Dim tmp As Integer
        Dim tmpPageNum As Integer

        '横総数を、枚数分加算していき、ＰｉｃＮｕｂを上回った時点で該当ページＮｏとする
        If tmpPicNum = 0 Then
            GetPicPageNum = 1
            Exit Function
        End If
        Try
            TotalKosu = 0
            tmpPageNum = 1
            For i = 1 To m_TotalpageNum
                If GetUbound(tmPageInfo, 0) >= i Then
                    With tmPageInfo(i)
                        tmpKosu = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTatenum * tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmYokonum
                    End With
                    TotalKosu = TotalKosu + tmpKosu
                    If TotalKosu >= tmpPicNum Then
                        Exit For
                    End If
                    tmpPageNum = tmpPageNum + 1
                End If

            Next i
            ' The For loop ended without reaching the picture, so it lies past the last page.
            ' Counting continues with GetAddKosu, which clamps and so uses the last page's slot
            ' count. Example: the pages above total 14; picture 20 reaches 18 on page 4 and 22 on
            ' page 5, so the result is 5.
            If i > m_TotalpageNum Then      '見開きなので最後に重なり防止
                tmp = GetAddKosu(tmpPageNum)
                Do
                    TotalKosu = TotalKosu + tmp
                    If TotalKosu >= tmpPicNum Then
                        Exit Do
                    End If
                    tmpPageNum = tmpPageNum + 1
                Loop
            End If
            GetPicPageNum = tmpPageNum

        Catch
        End Try
    End Function
    ''' <summary>
    ''' Slot count of one page after clamping. GetTotalKosu and the move routines use it to size a
    ''' page's block of picture indexes.
    ''' </summary>
    Public Function GetKosu(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        With tmPageInfo(PageNum)
            GetKosu = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTatenum * tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmYokonum
        End With
    End Function
    ''' <summary>
    ''' Like GetKosu but without clamping: page 0 and pages past m_TotalpageNum count as 0 slots, so
    ''' only pages inside the album contribute.
    ''' </summary>
    Public Function GetVisibleKosu(ByVal PageNum As Integer) As Integer
        If PageNum = 0 Then
            Return 0
        ElseIf PageNum > m_TotalpageNum Then
            Return 0
        Else
            With tmPageInfo(PageNum)
                Return tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTatenum * tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmYokonum
            End With

        End If
    End Function

    ''' <summary>
    ''' Number of slots on pages 1 to PageNum, which is also the last picture index of page PageNum.
    ''' Pages past tmPageInfo's upper bound are sized through GetAddKosu, that is, with the last
    ''' page's layout. Example: pages of 6, 4 and 4 slots with entries up to index 3 give 14 for
    ''' PageNum 3 and 18 for PageNum 4.
    ''' </summary>
    Public Function GetTotalKosu(ByVal PageNum As Integer) As Integer
        Dim tmpKosu As Integer
        Dim TotalKosu As Integer
        Dim UboundIndex As Integer
        Dim i As Integer

        ' Zero and negative counts give 0, so GetTotalKosu(p - 1) for page 1 is 0 and page 1
        ' starts at index 1.
        If PageNum <= 0 Then
            Return 0
        End If
        UboundIndex = UBound(tmPageInfo)
        TotalKosu = 0
        For i = 1 To PageNum
            If i <= UboundIndex Then
                With tmPageInfo(i)
                    tmpKosu = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTatenum * tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmYokonum
                End With
                TotalKosu = TotalKosu + tmpKosu
            Else
                TotalKosu = TotalKosu + GetAddKosu(i)
            End If
        Next i

        Return (TotalKosu)

    End Function
    ''' <summary>
    ''' True when some page's style has both tmFlagComment and tmKeisenShow set; pages past
    ''' tmPageInfo's bound are skipped.
    ''' </summary>
    Public Function IsExcel罫線描画() As Boolean
        Dim i As Integer
        Dim FlagContens As Boolean
        Dim FlagKeisen As Boolean
        For i = 1 To m_TotalpageNum
            If GetUbound(tmPageInfo, 0) >= i Then
                With tmPageInfo(i)
                    FlagContens = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmFlagComment
                    FlagKeisen = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmKeisenShow
                End With
                If FlagContens And FlagKeisen Then
                    Return True
                End If

            End If
        Next i
        IsExcel罫線描画 = False

    End Function
    ''' <summary>
    ''' True when any slot of any page has an object for Index according to IsObjectExists. Picture
    ''' numbers are the running slot total plus the position on the page, matching PicArray's
    ''' album-wide numbering; TotalPicKosu starts at 0 as VB locals do.
    ''' </summary>
    Public Function IsExcelオブジェクト描画(ByVal Index As Integer) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim Kosu As Integer
        Dim TotalPicKosu As Integer
        For i = 1 To m_TotalpageNum
            Kosu = GetKosu(i)

            For j = 1 To Kosu
                If IsObjectExists(Index, TotalPicKosu + j) Then
                    Return True
                End If
            Next j
            TotalPicKosu = TotalPicKosu + Kosu
        Next i
        IsExcelオブジェクト描画 = False
    End Function

    ''' <summary>
    ''' True when any RTF comment or title in the album's slot range, or any RTF header or footer up
    ''' to the page count, is non-empty. Each index is checked against its own array's bound, so a
    ''' shorter array is read only as far as it goes. Index 0 is not inspected.
    ''' </summary>
    Public Function IsRTFExists() As Boolean
        Dim i As Integer
        Dim maxPage As Integer

        maxPage = GetTotalKosu(m_TotalpageNum)

        For i = 1 To maxPage
            If i <= GetUbound(RTFCommentArray, 0) Then
                If RTFCommentArray(i) <> String.Empty Then Return True
            End If
            If i <= GetUbound(RTFTitleArray, 0) Then
                If RTFTitleArray(i) <> String.Empty Then Return True
            End If
        Next i

        ' Header and footer entries are indexed by page, not by picture slot.
        For i = 1 To m_TotalpageNum
            If i <= GetUbound(RTFHeaderArray, 0) Then
                If RTFHeaderArray(i) <> String.Empty Then Return True
            End If
            If i <= GetUbound(RTFFooterArray, 0) Then
                If RTFFooterArray(i) <> String.Empty Then Return True
            End If
        Next i

        Return False

    End Function
    ''' <summary>
    ''' The same test limited to one page: its slot range GetTotalKosu(PageNum - 1) + 1 through that
    ''' plus GetKosu(PageNum), and its own header and footer entry.
    ''' </summary>
    Public Function DoesPageHasRTF(ByVal PageNum As Integer) As Boolean
        Dim i As Integer
        Dim pTotal As Integer
        Dim kosu As Integer
        pTotal = GetTotalKosu(PageNum - 1)
        kosu = GetKosu(PageNum)

        For i = pTotal + 1 To pTotal + kosu
            If i <= GetUbound(RTFCommentArray, 0) Then
                If RTFCommentArray(i) <> String.Empty Then Return True
            End If
            If i <= GetUbound(RTFTitleArray, 0) Then
                If RTFTitleArray(i) <> String.Empty Then Return True
            End If
        Next i

        If PageNum <= GetUbound(RTFHeaderArray, 0) Then
            If RTFHeaderArray(PageNum) <> String.Empty Then Return True
        End If
        If PageNum <= GetUbound(RTFFooterArray, 0) Then
            If RTFFooterArray(PageNum) <> String.Empty Then Return True
        End If


        Return False

    End Function
    ''' <summary>
    ''' True when some picture has both a non-empty MamezuPicArray entry and an object reported by
    ''' IsObjectExists(1, ...).
    ''' </summary>
    Public Function IsMamezuObjectExists() As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim Kosu As Integer
        Dim TotalPicKosu As Integer
        For i = 1 To m_TotalpageNum
            Kosu = GetKosu(i)

            For j = 1 To Kosu
                ' AndAlso keeps the array read from running when the index is past
                ' MamezuPicArray's bound.
                If (TotalPicKosu + j) <= GetUbound(MamezuPicArray, 0) AndAlso MamezuPicArray(TotalPicKosu + j) <> String.Empty Then
                    If IsObjectExists(1, TotalPicKosu + j) Then
                        Return True
                    End If
                End If
            Next j
            TotalPicKosu = TotalPicKosu + Kosu
        Next i
        IsMamezuObjectExists = False

    End Function

    ''' <summary>
    ''' True when any MamezuPicArray entry from index 1 up is non-empty, without regard to pages or
    ''' objects.
    ''' </summary>
    Public Function Is豆図Exists() As Boolean
        Dim i As Long

        For i = 1 To GetUbound(MamezuPicArray, 0)
            If MamezuPicArray(i) <> String.Empty Then Return True
        Next i

        Return False
    End Function


    ''' <summary>
    ''' m_CPSelection equal to mm_GroupEveryFile counts as multi-group whatever the tab count;
    ''' otherwise more than one tab must be flagged for output.
    ''' </summary>
    Public Function IsMultiGroup() As Boolean
        If m_CPSelection = cPublicVar.EnumSheet.mm_GroupEveryFile Then
            Return True
        End If
        If GetGroupNum() <= 1 Then
            IsMultiGroup = False
        Else
            IsMultiGroup = True
        End If
    End Function
    ''' <summary>
    ''' Counts tabs 0 to m_AlbumTabNum - 1 whose m_GroupTabOutPut flag is set; m_GroupTabOutPut
    ''' needs at least m_AlbumTabNum entries.
    ''' </summary>
    Public Function GetGroupNum() As Integer
        Dim Kosu As Integer
        Dim i As Integer
        For i = 0 To m_AlbumTabNum - 1
            If m_GroupTabOutPut(i) = True Then
                Kosu = Kosu + 1
            End If
        Next i
        GetGroupNum = Kosu
    End Function
    ''' <summary>
    ''' Sums the fourteen per-kind object counts stored for one picture in a tab's saved album data;
    ''' Index is a tab number and is mapped through GetAlbumIndex first.
    ''' </summary>
    Private Function GettempAlbumObjectNum(ByVal Index As Integer, ByVal ObjectIndex As Integer, ByVal PicNum As Integer) As Integer
        Dim Kosu As Integer
        Kosu = 0
        Index = GetAlbumIndex(Index)
        ' PicNum outside 1 to the upper bound of the yoko text box array gives 0. The other kind
        ' arrays are read at the same PicNum, so they must be at least as long.
        If PicNum < 1 Or PicNum > GetUbound(tempAlbumYokoTextBoxArray(Index)(ObjectIndex), 0) Then
            Return Kosu
        End If
        Kosu = tempAlbumYokoTextBoxArray(Index)(ObjectIndex)(PicNum) + tempAlbumArrowArray(Index)(ObjectIndex)(PicNum) + tempAlbumEllipseArray(Index)(ObjectIndex)(PicNum) + tempAlbumTateTextBoxArray(Index)(ObjectIndex)(PicNum) + tempAlbumRectArray(Index)(ObjectIndex)(PicNum) + tempAlbumLineArray(Index)(ObjectIndex)(PicNum) + tempAlbumBracketsArray(Index)(ObjectIndex)(PicNum) + tempAlbumCurlyBraceArray(Index)(ObjectIndex)(PicNum) + tempAlbumLeftBracketArray(Index)(ObjectIndex)(PicNum) + tempAlbumClipPicArray(Index)(ObjectIndex)(PicNum) + tempAlbumLineBalloonArray(Index)(ObjectIndex)(PicNum) + tempAlbumPolygonArray(Index)(ObjectIndex)(PicNum) + tempAlbumPoleArray(Index)(ObjectIndex)(PicNum) + tempAlbumLeadArray(Index)(ObjectIndex)(PicNum)
        Return Kosu
    End Function
    ''' <summary>
    ''' True when GettempAlbumObjectNum is not 0, so any kind of object on the picture counts.
    ''' </summary>
    Public Function IstempAlbumObjectExists(ByVal Index As Integer, ByVal ObjectIndex As Integer, ByVal PicNum As Integer) As Boolean
        Dim Kosu As Integer
        Kosu = GettempAlbumObjectNum(Index, ObjectIndex, PicNum)
        If Kosu = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Counts pictures carrying at least one object, each picture once however many objects it has.
    ''' With exactly one output group it scans pages startNum to endNum of the current album with
    ''' IsObjectExists(0, ...). Otherwise it ignores both arguments and scans every page of every
    ''' tab's saved album data; that branch also runs when no tab is flagged.
    ''' </summary>
    Public Function GetTotalObjectDrawPicNum(ByVal startNum As Integer, ByVal endNum As Integer) As Integer
        Dim TotalPicKosu As Integer
        Dim Kosu As Integer
        Dim i As Integer
        Dim ii As Integer
        Dim j As Integer
        Dim GCount As Integer
        ' Numbering starts after the pages before startNum so it matches the album-wide picture
        ' indexes.
        TotalPicKosu = GetTotalKosu(startNum - 1)
        GCount = GetGroupNum()
        Dim OCount As Integer
        If GCount = 1 Then
            OCount = 0
            For i = startNum To endNum
                Kosu = GetKosu(i)

                For j = 1 To Kosu
                    If IsObjectExists(0, TotalPicKosu + j) Then
                        OCount = OCount + 1
                    End If
                Next j
                TotalPicKosu = TotalPicKosu + Kosu
            Next i
            Return OCount

        Else
            OCount = 0
            For i = 0 To m_AlbumTabNum - 1
                ' Numbering restarts for each tab, because each tab's saved album is indexed on
                ' its own.
                TotalPicKosu = 0
                startNum = 1
                endNum = GetAlbumTotalpageNum(i)
                For ii = startNum To endNum
                    ' tempAlbumGetKosu receives the mapped album index, while
                    ' IstempAlbumObjectExists below takes the tab number i and maps it itself.
                    Kosu = tempAlbumGetKosu(GetAlbumIndex(i), ii)

                    For j = 1 To Kosu
                        If IstempAlbumObjectExists(i, 0, TotalPicKosu + j) Then
                            OCount = OCount + 1
                        End If
                    Next j
                    TotalPicKosu = TotalPicKosu + Kosu
                Next ii
            Next i

            Return OCount
        End If
    End Function
    ''' <summary>
    ''' True when some page from the picture's page onward is followed by a page of different
    ''' layout. tmpPageNum (ByRef) receives the first page after that boundary and is left unchanged
    ''' when the result is False.
    ''' </summary>
    Public Function IsOnComplexLayout(ByVal PicNum As Integer, ByRef tmpPageNum As Integer) As Boolean
        Dim i As Integer
        Dim tmpPage As Integer
        tmpPage = GetPicPageNum(PicNum)
        ' The loop stops one page short of the end, so the last page is never compared with a page
        ' beyond it.
        For i = tmpPage To m_TotalpageNum - 1
            If IsLayoutDifferent(i, i + 1) Then
                IsOnComplexLayout = True
                tmpPageNum = i + 1
                Exit Function
            End If
        Next i
        IsOnComplexLayout = False
    End Function
    '２－(3)　最終ページの写真が最後に到達するまでＬｏｏｐし、その総数を求め、不足する部分を得る

    Public Sub AddArraySizeWithPageInfoForComplexLayout( _
        ByVal PicNum As Integer, _
        ByVal AlbumPageNum As Integer, _
        ByRef AddPageNum As Integer, _
        ByRef AddSpaceNum As Integer, _
        ByVal tmpSelectedTotalNum As Integer, _
        ByRef PseudAddKosu As Integer)

        ' Works out how many pages inserting tmpSelectedTotalNum pictures needs and grows the
        ' arrays to match. It first counts LeaveSpace, the empty slots before page AlbumPageNum,
        ' because pictures that fit there need no new page. The rest is divided by the slot count
        ' of the picture's page, rounded up, and made even in the DoublePage layout. AddSpaceNum
        ' returns the unused part of the added pages and PseudAddKosu the pictures that overflow.
        ' It inserts AddPageNum copies of that page's layout but leaves m_TotalpageNum unchanged.
        Dim tmpAddKosu As Integer
        Dim tmpChack As Boolean
        Dim i As Integer
        Dim PageNum As Integer
        '迂回用ページ数算出　現在の選択写真番号の属するページを算出　

        PageNum = GetPicPageNum(PicNum)

        Dim Kosu As Integer

        ' Kosu is the slot count of the page holding PicNum; the added pages copy that page's
        ' layout, so this is also their size.
        Kosu = GetKosu(PageNum)
        Dim tmpFlag As Boolean

        ' A title or comment makes a slot occupied only if the page shows titles or comments.
        tmpFlag = GetFlagTitle(GetPicPageNum(PicNum))
        tmpChack = GetFlagComment(GetPicPageNum(PicNum))
        Dim LeaveSpace As Integer

        Dim TotalPageKosu As Integer
        Dim KindPageKosu As Integer


        TotalPageKosu = GetTotalKosu(m_TotalpageNum)                      '総ページ総数を算出
        ' KindPageKosu is the last slot before page AlbumPageNum, where the backward search for
        ' free space begins.
        KindPageKosu = GetTotalKosu(AlbumPageNum - 1)                     '（挿入ページの前のページ）までの総数を算出

        '最初の空白ページを算出する（Titleのある行を算出）
        i = KindPageKosu
        ' Counts empty slots backward from KindPageKosu, stopping at the first occupied slot or
        ' below PicNum. The body runs at least once, so slot KindPageKosu is checked even when it
        ' lies below PicNum. Example: slots 10 and 9 empty, slot 8 used and PicNum 5 give
        ' LeaveSpace 2.
        Do
            If (PicArray(i) <> String.Empty) Or _
               (tmpFlag And TitleArray(i) <> String.Empty) Or _
               (tmpChack And CommentArray(i) <> String.Empty) Then

                Exit Do
            End If
            LeaveSpace = LeaveSpace + 1
            i = i - 1
        Loop While i >= PicNum

        '２－(3)　追加枚数と前ページの空き状況を比較し、頁追加が必要か判断する
        If tmpSelectedTotalNum > LeaveSpace Then
            '２－(3)　頁追加　必要な頁数を算出する（追加枚数を１頁に入る数で除する）
            If (tmpSelectedTotalNum - LeaveSpace) Mod Kosu = 0 Then
                AddPageNum = (tmpSelectedTotalNum - LeaveSpace) \ Kosu
            Else
                ' The overflow is not an exact multiple, so one more page holds the remainder.
                ' Example: 10 pictures, LeaveSpace 3 and Kosu 4 leave 7 to place; 7 Mod 4 is 3,
                ' and integer division gives 1, plus 1 makes 2 pages.
                AddPageNum = (tmpSelectedTotalNum - LeaveSpace) \ Kosu + 1
            End If
            '２－(3)　頁追加　前にできた余白を出す

            If LayoutType = LayoutPage.DoublePage Then
                ' tmpAddKosu is not assigned in this routine and stays 0, so an odd AddPageNum is
                ' raised by one and the added page count is even in this layout.
                If (tmpAddKosu + AddPageNum) Mod 2 = 1 Then
                    AddPageNum = AddPageNum + 1
                End If

            End If

            ' The slots on the added pages that the overflow leaves unfilled. Continuing the
            ' example, 2 pages of 4 hold 8 and 7 are used, so AddSpaceNum is 1.
            AddSpaceNum = AddPageNum * Kosu - (tmpSelectedTotalNum - LeaveSpace)

        Else                            '追加による頁追加は無し
            AddPageNum = 0
            AddSpaceNum = 0
        End If

        If tmpSelectedTotalNum > LeaveSpace Then
            ' The overflow itself, 7 in the example above.
            PseudAddKosu = tmpSelectedTotalNum - LeaveSpace
        Else
            PseudAddKosu = 0
        End If


        '４．配列数の宣言
        ReDim Preserve tmPageInfo(m_TotalpageNum + AddPageNum)
        ' The picture arrays grow by whole added pages of Kosu slots each, measured from the
        ' current album total.
        ReDim Preserve PicArray(TotalPageKosu + AddPageNum * Kosu)
        ReDim Preserve TitleArray(TotalPageKosu + AddPageNum * Kosu)
        ReDim Preserve CommentArray(TotalPageKosu + AddPageNum * Kosu)

        ' The header and footer arrays, plain and RTF, grow by the page count; their new entries
        ' are not blanked here.
        ReDim Preserve HeaderArray(m_TotalpageNum + AddPageNum)
        ReDim Preserve FooterArray(m_TotalpageNum + AddPageNum)
        ReDim Preserve RTFHeaderArray(m_TotalpageNum + AddPageNum)
        ReDim Preserve RTFFooterArray(m_TotalpageNum + AddPageNum)

        ' Moves page infos after PageNum up by AddPageNum, top down so no source is overwritten
        ' before it is read. Example: 6 pages, PageNum 2 and AddPageNum 2 send entries 3..6 to
        ' 5..8.
        For i = m_TotalpageNum + AddPageNum To PageNum + AddPageNum + 1 Step -1

            tmPageInfo(i) = tmPageInfo(i - AddPageNum)
        Next i
        ' The freed entries, 3 and 4 in the example, take the layout of page PageNum.
        For i = PageNum + 1 To PageNum + AddPageNum
            tmPageInfo(i) = tmPageInfo(PageNum)

        Next i

    End Sub
    ''' <summary>
    ''' Appends pages when the new page count is larger: each new page copies the old last page's
    ''' layout, and new header, footer and picture entries are blanked. OldTotalKosu must be the
    ''' slot total before growth, since blanking starts after it. A new count not above the old one
    ''' leaves everything unchanged.
    ''' </summary>
    Public Sub AddArraySizeWithPageInfo(ByVal tmpNewTotalPageNum As Integer, ByVal tmpOldTotalPageNum As Integer, ByVal OldTotalKosu As Integer)
        Dim NewTotalKosu As Integer
        Dim xTmpPageInfo As cPublicVar.PageInfo
        Dim i As Integer

        If tmpNewTotalPageNum <= tmpOldTotalPageNum Then
            Exit Sub
        End If

        'ページ情報新総数の算出

        '４．配列数の宣言
        ReDim Preserve tmPageInfo(tmpNewTotalPageNum)

        ' The new entries are filled before GetTotalKosu runs, because it reads each page's own
        ' entry and a fresh ReDim Preserve entry holds default field values instead of a real
        ' layout.
        xTmpPageInfo = tmPageInfo(tmpOldTotalPageNum)

        For i = tmpOldTotalPageNum + 1 To tmpNewTotalPageNum
            tmPageInfo(i) = xTmpPageInfo
        Next i

        NewTotalKosu = GetTotalKosu(tmpNewTotalPageNum)

        ReDim Preserve HeaderArray(tmpNewTotalPageNum)
        ReDim Preserve FooterArray(tmpNewTotalPageNum)

        ReDim Preserve RTFHeaderArray(tmpNewTotalPageNum)
        ReDim Preserve RTFFooterArray(tmpNewTotalPageNum)


        ReDim Preserve PicArray(NewTotalKosu)        '選択された写真を前にずらし、できた写真数と、後ろに挿入する写真数の合計分、枠を広げる
        ReDim Preserve TitleArray(NewTotalKosu)
        ReDim Preserve CommentArray(NewTotalKosu)

        For i = tmpOldTotalPageNum + 1 To tmpNewTotalPageNum
            HeaderArray(i) = String.Empty
            FooterArray(i) = String.Empty
            RTFHeaderArray(i) = String.Empty
            RTFFooterArray(i) = String.Empty
        Next i

        ' Only slots past the old total are blanked, so existing pictures are kept.
        For i = OldTotalKosu + 1 To NewTotalKosu
            PicArray(i) = String.Empty
            TitleArray(i) = String.Empty
            CommentArray(i) = String.Empty
        Next i

    End Sub
    ''' <summary>
    ''' Returns the last page worth keeping: it scans down from m_TotalpageNum to the page holding
    ''' LastPicNum and returns the first page cAlbum1.IsThisPageBlank reports as not blank. If every
    ''' page is blank, or LastPicNum's page lies beyond m_TotalpageNum, it returns the page of
    ''' LastPicNum, which can exceed m_TotalpageNum.
    ''' </summary>
    Public Function GetSubstantialTotalPageNum() As Integer
        Dim tmPageNum As Integer
        Dim i As Integer
        tmPageNum = GetPicPageNum(LastPicNum)
        For i = m_TotalpageNum To tmPageNum Step -1
            If cAlbum1.IsThisPageBlank(i) = False Then
                Return i
            End If
        Next i
        GetSubstantialTotalPageNum = tmPageNum
    End Function
    ''' <summary>
    ''' Brings m_TotalpageNum and the per-page and per-slot arrays in line with the last used page.
    ''' The page count only grows here, is at least 1 (2 in Single_DoublePage) and is made even in
    ''' the DoublePage layout. The arrays are then resized, new slots blanked, trailing pages given
    ''' the last used page's layout, m_PageNumL pulled back into range, and the object and RTF
    ''' arrays handled last.
    ''' </summary>
    Public Sub SetPageByLastPicNum()
        ' Errors are skipped and execution continues with the next statement, so one failing step
        ' does not stop the later resizes.
        On Error Resume Next

        Dim i As Integer
        Dim tmpPage As Integer
        Dim tmpKosu As Integer
        Dim nowTotalPageNum As Integer

        nowTotalPageNum = m_TotalpageNum
        tmpPage = GetSubstantialTotalPageNum()

        If tmpPage > nowTotalPageNum Then
            m_TotalpageNum = tmpPage
        End If

        If LayoutType = LayoutPage.SinglePage Then
            If m_TotalpageNum < 1 Then
                m_TotalpageNum = 1
            End If
        ElseIf LayoutType = LayoutPage.Single_DoublePage Then
            If m_TotalpageNum < 1 Then
                m_TotalpageNum = 2
            End If
        Else
            If m_TotalpageNum < 1 Then
                m_TotalpageNum = 1
            End If
            ' Example: 5 pages in the DoublePage layout become 6.
            If m_TotalpageNum Mod 2 = 1 Then
                m_TotalpageNum = m_TotalpageNum + 1
            End If
        End If
        tmpKosu = GetTotalKosu(m_TotalpageNum)


        ' PicArray's upper bound before resizing marks where blanking of new slots starts.
        i = UBound(PicArray)

        ReDim Preserve tmPageInfo(m_TotalpageNum)

        ReDim Preserve PicArray(tmpKosu)        '選択された写真を前にずらし、できた写真数と、後ろに挿入する写真数の合計分、枠を広げる
        ReDim Preserve TitleArray(tmpKosu)
        ReDim Preserve CommentArray(tmpKosu)

        ReDim Preserve HeaderArray(m_TotalpageNum)
        ReDim Preserve FooterArray(m_TotalpageNum)


        ReDim Preserve RTFHeaderArray(m_TotalpageNum)
        ReDim Preserve RTFFooterArray(m_TotalpageNum)

        ' If the arrays shrank, this range is empty and nothing is blanked.
        For tmpPage = i + 1 To GetUbound(PicArray, 0)
            PicArray(tmpPage) = String.Empty
            TitleArray(tmpPage) = String.Empty
            CommentArray(tmpPage) = String.Empty

        Next tmpPage

        ' Header and footer text is cleared for every page after the last used one, including
        ' pages that already existed.
        For tmpPage = GetSubstantialTotalPageNum + 1 To m_TotalpageNum

            HeaderArray(tmpPage) = String.Empty
            FooterArray(tmpPage) = String.Empty

            RTFHeaderArray(tmpPage) = String.Empty
            RTFFooterArray(tmpPage) = String.Empty
        Next

        ' Pages after the last used one take its layout.
        If m_TotalpageNum > GetSubstantialTotalPageNum Then
            For i = GetSubstantialTotalPageNum + 1 To m_TotalpageNum
                tmPageInfo(i) = tmPageInfo(GetSubstantialTotalPageNum)
            Next i
        End If

        ' An m_PageNumL past the end moves to the last page that can start a view: the last page
        ' in SinglePage, the last odd page in Single_DoublePage, and the last even page otherwise.
        ' Example: 6 pages give 5 in Single_DoublePage and 6 in DoublePage.
        If m_PageNumL > m_TotalpageNum Then
            If LayoutType = LayoutPage.SinglePage Then
                m_PageNumL = m_TotalpageNum
            ElseIf LayoutType = LayoutPage.Single_DoublePage Then
                If m_TotalpageNum Mod 2 = 1 Then
                    m_PageNumL = m_TotalpageNum
                Else
                    m_PageNumL = m_TotalpageNum - 1
                End If

            Else
                If m_TotalpageNum Mod 2 = 0 Then
                    m_PageNumL = m_TotalpageNum
                Else
                    m_PageNumL = m_TotalpageNum - 1
                End If
            End If
        End If

        SetAlbumObjectArray()

        ' SetRTFArray sizes the RTF arrays from m_TotalpageNum and GetTotalKosu, so it has to
        ' follow the page count and tmPageInfo updates above.
        SetRTFArray()


    End Sub
    ''' <summary>
    ''' Inserts AddPageNum pages after startPageNum, plus ExtraPageNum more when ExtraKosu pictures
    ''' do not fit the empty slots already present. All arrays grow, new entries are blanked, and
    ''' tmpTotalpageNum returns the final page count. Off a complex layout the inserted pages take
    ''' tmAddPageInfo, free space is measured at the album end, and extra pages are appended with
    ''' entry 0's layout. On a complex layout all new pages take page AlbumPageNum - 1's layout and
    ''' extra pages follow the inserted ones. m_TotalpageNum is not changed here.
    ''' </summary>
    Public Sub AddArraySizeWithDifferentPageInfo(ByVal FlagOnComplexLayout As Boolean, _
                                   ByVal AlbumPageNum As Integer, _
                                   ByRef ExtraPageNum As Integer, _
                                   ByVal startPageNum As Integer, _
                                   ByRef AddPageNum As Integer, _
                                   ByRef tmpTotalpageNum As Integer, _
                                   ByVal tmpOldTotalPageNum As Integer, _
                                   ByVal OldTotalKosu As Integer, _
                                   ByVal ExtraKosu As Integer)
        Dim NewTotalKosu As Integer
        Dim tmpKosu As Integer
        Dim tmKosu As Integer
        Dim PageKosu As Integer
        Dim i As Integer
        Dim RealPage As Integer
        Dim tmpAddPageInfo As cPublicVar.PageInfo


        ' ExtraPageNum is an output and stays 0 when ExtraKosu is 0 or the free slots suffice.
        ExtraPageNum = 0

        If FlagOnComplexLayout = False Then
            If ExtraKosu > 0 Then
                Dim timingPicNum As Integer
                tmpKosu = -1        '   +ExtraKosuになってしまうため
                timingPicNum = GetTotalKosu(m_TotalpageNum)
                ' Walks back from the last slot, counting empty PicArray entries; only the picture
                ' counts, not titles or comments, and slot 1 is never counted. Example: 12 slots
                ' with pictures in 1 to 9 leave slots 12, 11 and 10 empty, so tmpKosu ends at 3.
                RealPage = timingPicNum + 1

                Do

                    RealPage = RealPage - 1
                    tmpKosu = tmpKosu + 1

                Loop While RealPage <> 1 AndAlso PicArray(RealPage) = String.Empty
                ' Extra pages are sized by the old last page's layout.
                With tmPageInfo(tmpOldTotalPageNum)
                    PageKosu = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTatenum * tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmYokonum
                End With
                ' Pictures beyond the free slots fill whole pages, rounded up. Example: ExtraKosu
                ' 8, 3 free slots and PageKosu 4 leave 5 to place; 5 Mod 4 is 1, so 2 pages.
                If tmpKosu < ExtraKosu Then
                    If (ExtraKosu - tmpKosu) Mod PageKosu <> 0 Then
                        ExtraPageNum = ((ExtraKosu - tmpKosu) \ PageKosu) + 1
                    Else
                        ExtraPageNum = (ExtraKosu - tmpKosu) \ PageKosu
                    End If
                End If
            End If

            ' NewTotalKosu holds a page count here, not a slot total.
            NewTotalKosu = tmpOldTotalPageNum + AddPageNum
            'ページ情報新総数の算出

            '４．配列数の宣言
            ReDim Preserve tmPageInfo(NewTotalKosu)

            ' Page infos after startPageNum move up by AddPageNum, top down; the LBound guard
            ' keeps sources inside the array.
            For i = NewTotalKosu To startPageNum + AddPageNum + 1 Step -1
                If i - AddPageNum >= LBound(tmPageInfo) Then
                    tmPageInfo(i) = tmPageInfo(i - AddPageNum)
                End If
            Next i
            For i = startPageNum + 1 To startPageNum + AddPageNum
                tmPageInfo(i) = tmAddPageInfo
            Next i

            If ExtraPageNum <> 0 Then
                NewTotalKosu = NewTotalKosu + ExtraPageNum

                ReDim Preserve tmPageInfo(NewTotalKosu)

                ' Extra pages are appended at the very end with entry 0's layout.
                For i = NewTotalKosu - ExtraPageNum + 1 To NewTotalKosu
                    tmPageInfo(i) = tmPageInfo(0)
                Next i

            End If


            ' The slot total is taken only after every page info is in place, because it reads
            ' each page's layout.
            tmKosu = GetTotalKosu(NewTotalKosu)

            ReDim Preserve HeaderArray(NewTotalKosu)
            ReDim Preserve FooterArray(NewTotalKosu)

            ReDim Preserve RTFHeaderArray(NewTotalKosu)
            ReDim Preserve RTFFooterArray(NewTotalKosu)

            ReDim Preserve PicArray(tmKosu)        '選択された写真を前にずらし、できた写真数と、後ろに挿入する写真数の合計分、枠を広げる
            ReDim Preserve TitleArray(tmKosu)
            ReDim Preserve CommentArray(tmKosu)

            ' Only entries beyond the old page count and old slot total are blanked. Picture
            ' entries are not moved here; that is done by the move routines.
            For i = tmpOldTotalPageNum + 1 To NewTotalKosu
                HeaderArray(i) = String.Empty
                FooterArray(i) = String.Empty

                RTFHeaderArray(i) = String.Empty
                RTFFooterArray(i) = String.Empty
            Next i

            For i = OldTotalKosu + 1 To tmKosu
                PicArray(i) = String.Empty
                TitleArray(i) = String.Empty
                CommentArray(i) = String.Empty
            Next i

        Else

            ' In this branch, every inserted and extra page takes the layout of the page before
            ' the insertion point.
            tmpAddPageInfo = tmPageInfo(AlbumPageNum - 1)

            If ExtraKosu > 0 Then
                Dim timingPicNum As Integer
                tmpKosu = -1        '   +ExtraKosuになってしまうため
                ' Free space is counted backward from the last slot of page AlbumPageNum - 1, not
                ' from the album end.
                timingPicNum = GetTotalKosu(AlbumPageNum - 1)
                RealPage = timingPicNum + 1

                Do

                    RealPage = RealPage - 1
                    tmpKosu = tmpKosu + 1

                Loop While RealPage <> 1 AndAlso PicArray(RealPage) = String.Empty
                With tmPageInfo(AlbumPageNum - 1)
                    PageKosu = tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmTatenum * tmStyle(.tmLayoutStyle, .tmSelectedPicSheetNum, .tmFlagSelectedPaper).tmYokonum
                End With
                If tmpKosu < ExtraKosu Then
                    If (ExtraKosu - tmpKosu) Mod PageKosu <> 0 Then
                        ExtraPageNum = ((ExtraKosu - tmpKosu) \ PageKosu) + 1
                    Else
                        ExtraPageNum = (ExtraKosu - tmpKosu) \ PageKosu
                    End If
                End If
            End If

            NewTotalKosu = tmpOldTotalPageNum + AddPageNum
            'ページ情報新総数の算出

            '４．配列数の宣言
            ReDim Preserve tmPageInfo(NewTotalKosu)

            ' Same top-down shift of page infos as the other branch.
            For i = NewTotalKosu To startPageNum + AddPageNum + 1 Step -1
                If i - AddPageNum >= LBound(tmPageInfo) Then
                    tmPageInfo(i) = tmPageInfo(i - AddPageNum)
                End If
            Next i
            For i = startPageNum + 1 To startPageNum + AddPageNum
                tmPageInfo(i) = tmpAddPageInfo
            Next i


            tmKosu = GetTotalKosu(NewTotalKosu)

            ReDim Preserve HeaderArray(NewTotalKosu)
            ReDim Preserve FooterArray(NewTotalKosu)

            ReDim Preserve RTFHeaderArray(NewTotalKosu)
            ReDim Preserve RTFFooterArray(NewTotalKosu)

            ReDim Preserve PicArray(tmKosu)        '選択された写真を前にずらし、できた写真数と、後ろに挿入する写真数の合計分、枠を広げる
            ReDim Preserve TitleArray(tmKosu)
            ReDim Preserve CommentArray(tmKosu)

            For i = tmpOldTotalPageNum + 1 To NewTotalKosu
                HeaderArray(i) = String.Empty
                FooterArray(i) = String.Empty

                RTFHeaderArray(i) = String.Empty
                RTFFooterArray(i) = String.Empty
            Next i

            For i = OldTotalKosu + 1 To tmKosu
                PicArray(i) = String.Empty
                TitleArray(i) = String.Empty
                CommentArray(i) = String.Empty
            Next i

            ' The old counts advance to the state after the first growth, so the second blanking
            ' pass touches only what the extra pages add. Both are ByVal, so the caller's values
            ' are unaffected.
            tmpOldTotalPageNum = NewTotalKosu
            OldTotalKosu = GetTotalKosu(tmpOldTotalPageNum)


            'ページ情報新総数の算出
            If ExtraPageNum <> 0 Then
                NewTotalKosu = NewTotalKosu + ExtraPageNum

                ReDim Preserve tmPageInfo(NewTotalKosu)

                ' Extra pages are inserted directly after the AddPageNum pages, and later page
                ' infos shift up by ExtraPageNum.
                For i = NewTotalKosu To startPageNum + AddPageNum + ExtraPageNum + 1 Step -1
                    If i - ExtraPageNum >= LBound(tmPageInfo) Then
                        tmPageInfo(i) = tmPageInfo(i - ExtraPageNum)
                    End If
                Next i
                For i = startPageNum + AddPageNum + 1 To startPageNum + AddPageNum + ExtraPageNum
                    tmPageInfo(i) = tmpAddPageInfo
                Next i

                tmKosu = GetTotalKosu(NewTotalKosu)

                ReDim Preserve HeaderArray(NewTotalKosu)
                ReDim Preserve FooterArray(NewTotalKosu)

                ReDim Preserve RTFHeaderArray(NewTotalKosu)
                ReDim Preserve RTFFooterArray(NewTotalKosu)

                ReDim Preserve PicArray(tmKosu)        '選択された写真を前にずらし、できた写真数と、後ろに挿入する写真数の合計分、枠を広げる
                ReDim Preserve TitleArray(tmKosu)
                ReDim Preserve CommentArray(tmKosu)

                For i = tmpOldTotalPageNum + 1 To NewTotalKosu
                    HeaderArray(i) = String.Empty
                    FooterArray(i) = String.Empty

                    RTFHeaderArray(i) = String.Empty
                    RTFFooterArray(i) = String.Empty
                Next i

                For i = OldTotalKosu + 1 To tmKosu
                    PicArray(i) = String.Empty
                    TitleArray(i) = String.Empty
                    CommentArray(i) = String.Empty
                Next i


            End If

        End If

        ' In the complex branch the returned count includes ExtraPageNum.
        tmpTotalpageNum = NewTotalKosu

    End Sub
    ''' <summary>
    ''' Replaces page StartPage + 1 with AddPageNum pages of layout tmAddPageInfo, so the page count
    ''' grows by AddPageNum - 1. Example: 5 pages, StartPage 2 and AddPageNum 3 move pages 4 and 5
    ''' to 6 and 7 and give pages 3 to 5 tmAddPageInfo; the old page 3's layout is gone. The arrays
    ''' are then resized, new entries blanked, and tmpTotalpageNum returns the new page count.
    ''' </summary>
    Public Sub ExchangeSelectedPageInfo(ByVal StartPage As Integer, ByVal AddPageNum As Integer, ByRef tmpTotalpageNum As Integer, ByVal OldTotalPageNum As Integer, ByVal OldTotalKosu As Integer)

        Dim NewTotalKosu As Integer
        Dim tmpKosu As Integer
        Dim i As Integer
        NewTotalKosu = OldTotalPageNum + AddPageNum - 1

        ReDim Preserve tmPageInfo(NewTotalKosu)

        ' With AddPageNum 1 the count is unchanged, no shift is done, and only page StartPage + 1
        ' is overwritten.
        If NewTotalKosu <> OldTotalPageNum Then
            For i = NewTotalKosu To StartPage + AddPageNum + 1 Step -1
                tmPageInfo(i) = tmPageInfo(i - (AddPageNum - 1))
            Next i
        End If

        For i = StartPage + 1 To StartPage + AddPageNum
            tmPageInfo(i) = tmAddPageInfo
        Next i

        tmpTotalpageNum = NewTotalKosu
        ' The slot total is read after the new page infos are written, since it depends on them.
        tmpKosu = GetTotalKosu(NewTotalKosu)

        ReDim Preserve HeaderArray(NewTotalKosu)
        ReDim Preserve FooterArray(NewTotalKosu)

        ReDim Preserve RTFHeaderArray(NewTotalKosu)
        ReDim Preserve RTFFooterArray(NewTotalKosu)

        ReDim Preserve PicArray(tmpKosu)        '選択された写真を前にずらし、できた写真数と、後ろに挿入する写真数の合計分、枠を広げる
        ReDim Preserve TitleArray(tmpKosu)
        ReDim Preserve CommentArray(tmpKosu)

        ' Blanking covers only pages and slots beyond the old totals.
        For i = OldTotalPageNum + 1 To NewTotalKosu
            HeaderArray(i) = String.Empty
            FooterArray(i) = String.Empty

            RTFHeaderArray(i) = String.Empty
            RTFFooterArray(i) = String.Empty

        Next i

        For i = OldTotalKosu + 1 To tmpKosu
            PicArray(i) = String.Empty
            TitleArray(i) = String.Empty
            CommentArray(i) = String.Empty
        Next i

    End Sub
    ''' <summary>
    ''' True when the two pages differ in layout style, sheet number or paper flag, or when either
    ''' number lies outside 1 to m_TotalpageNum. Counting out-of-range pages as different makes the
    ''' last page end a unit in the pairing walks and stops scans at the album edges.
    ''' </summary>
    Public Function IsLayoutDifferent(ByVal PageNum1 As Integer, ByVal PageNum2 As Integer) As Boolean
        If PageNum1 <= 0 Or PageNum1 > m_TotalpageNum Or PageNum2 <= 0 Or PageNum2 > m_TotalpageNum Then
            IsLayoutDifferent = True
        ElseIf tmPageInfo(PageNum1).tmLayoutStyle <> tmPageInfo(PageNum2).tmLayoutStyle Or tmPageInfo(PageNum1).tmSelectedPicSheetNum <> tmPageInfo(PageNum2).tmSelectedPicSheetNum Or tmPageInfo(PageNum1).tmFlagSelectedPaper <> tmPageInfo(PageNum2).tmFlagSelectedPaper Then
            IsLayoutDifferent = True
        Else
            IsLayoutDifferent = False
        End If

    End Function
    ''' <summary>
    ''' True when any neighbouring pair in the current album differs in layout; an album of 0 or 1
    ''' pages gives False.
    ''' </summary>
    Public Function IsDifferentLayoutExists() As Boolean
        Dim i As Integer
        For i = 1 To m_TotalpageNum - 1
            If IsLayoutDifferent(i, i + 1) = True Then
                IsDifferentLayoutExists = True
                Exit Function
            End If
        Next i
        IsDifferentLayoutExists = False
    End Function
    ''' <summary>
    ''' IsLayoutDifferent for a tab's saved album: tmpIndex is a tab number mapped through
    ''' GetAlbumIndex, and page numbers are checked against that album's own page count.
    ''' </summary>
    Public Function IsOtherGroupLayoutDifferent(ByVal tmpIndex As Integer, ByVal PageNum1 As Integer, ByVal PageNum2 As Integer) As Boolean
        tmpIndex = GetAlbumIndex(tmpIndex)
        If PageNum1 <= 0 Or PageNum1 > tempAlbumTotalpageNum(tmpIndex) Or PageNum2 <= 0 Or PageNum2 > tempAlbumTotalpageNum(tmpIndex) Then
            Return True
        ElseIf tempAlbumPageInfo(tmpIndex)(PageNum1).tmLayoutStyle <> tempAlbumPageInfo(tmpIndex)(PageNum2).tmLayoutStyle Or _
               tempAlbumPageInfo(tmpIndex)(PageNum1).tmSelectedPicSheetNum <> tempAlbumPageInfo(tmpIndex)(PageNum2).tmSelectedPicSheetNum Or _
               tempAlbumPageInfo(tmpIndex)(PageNum1).tmFlagSelectedPaper <> tempAlbumPageInfo(tmpIndex)(PageNum2).tmFlagSelectedPaper Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' True when any tab other than m_AlbumTabIndex has neighbouring pages of different layout in
    ''' its saved album data.
    ''' </summary>
    Public Function IsOtherGroupHasDifferentLayout() As Boolean
        On Error Resume Next
        Dim i As Integer
        Dim ii As Integer
        For ii = 0 To m_AlbumTabNum - 1
            If ii <> m_AlbumTabIndex Then
                For i = 1 To tempAlbumTotalpageNum(GetAlbumIndex(ii)) - 1
                    If IsOtherGroupLayoutDifferent(ii, i, i + 1) = True Then
                        IsOtherGroupHasDifferentLayout = True
                        Exit Function
                    End If
                Next i
            End If
        Next ii
        IsOtherGroupHasDifferentLayout = False
    End Function
    ''' <summary>
    ''' True when the header font's tmStyle1 equals 2. The Kasen getters test 2 and the Angle
    ''' getters test 1 on the same field, so for one font at most one of each pair is True.
    ''' </summary>
    Public Function GetHKasen(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetHKasen = False

        If tmStyle(tmPageInfo(PageNum).tmLayoutStyle, tmPageInfo(PageNum).tmSelectedPicSheetNum, tmPageInfo(PageNum).tmFlagSelectedPaper).tmHeaderFont.tmStyle1 = 2 Then
            GetHKasen = True
        End If

    End Function
    Public Function GetFKasen(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetFKasen = False

        If tmStyle(tmPageInfo(PageNum).tmLayoutStyle, tmPageInfo(PageNum).tmSelectedPicSheetNum, tmPageInfo(PageNum).tmFlagSelectedPaper).tmFooterFont.tmStyle1 = 2 Then
            GetFKasen = True
        End If

    End Function
    Public Function GetTKasen(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetTKasen = False
        If tmStyle(tmPageInfo(PageNum).tmLayoutStyle, tmPageInfo(PageNum).tmSelectedPicSheetNum, tmPageInfo(PageNum).tmFlagSelectedPaper).tmTitleFont.tmStyle1 = 2 Then
            GetTKasen = True
        End If

    End Function
    ''' <summary>
    ''' Same field as GetHKasen, tested for 1.
    ''' </summary>
    Public Function GetHAngle(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetHAngle = False
        If tmStyle(tmPageInfo(PageNum).tmLayoutStyle, tmPageInfo(PageNum).tmSelectedPicSheetNum, tmPageInfo(PageNum).tmFlagSelectedPaper).tmHeaderFont.tmStyle1 = 1 Then
            GetHAngle = True
        End If

    End Function
    Public Function GetFAngle(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetFAngle = False
        If tmStyle(tmPageInfo(PageNum).tmLayoutStyle, tmPageInfo(PageNum).tmSelectedPicSheetNum, tmPageInfo(PageNum).tmFlagSelectedPaper).tmFooterFont.tmStyle1 = 1 Then
            GetFAngle = True
        End If


    End Function
    Public Function GetTAngle(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetTAngle = False
        If tmStyle(tmPageInfo(PageNum).tmLayoutStyle, tmPageInfo(PageNum).tmSelectedPicSheetNum, tmPageInfo(PageNum).tmFlagSelectedPaper).tmTitleFont.tmStyle1 = 1 Then
            GetTAngle = True
        End If

    End Function
    Public Function GetCAngle(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetCAngle = False

        If tmStyle(tmPageInfo(PageNum).tmLayoutStyle, tmPageInfo(PageNum).tmSelectedPicSheetNum, tmPageInfo(PageNum).tmFlagSelectedPaper).tmCommentFont.tmStyle1 = 1 Then
            GetCAngle = True
        End If

    End Function
    Public Function GetPicAngle(ByVal PageNum As Integer) As Boolean
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetPicAngle = False

        If tmStyle(tmPageInfo(PageNum).tmLayoutStyle, tmPageInfo(PageNum).tmSelectedPicSheetNum, tmPageInfo(PageNum).tmFlagSelectedPaper).tmPicFont.tmStyle1 = 1 Then
            GetPicAngle = True
        End If

    End Function

    ''' <summary>
    ''' tmLayoutName is keyed by the same three page-info fields as tmStyle.
    ''' </summary>
    Public Function GetLayoutName(ByVal PageNum As Integer) As String
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetLayoutName = tmLayoutName(tmPageInfo(PageNum).tmLayoutStyle, tmPageInfo(PageNum).tmSelectedPicSheetNum, tmPageInfo(PageNum).tmFlagSelectedPaper)
    End Function
    ''' <summary>
    ''' Returns tmLayoutStyle plus 1, one above the index used into tmStyle; the other page-info
    ''' getters return the raw value.
    ''' </summary>
    Public Function GetLayoutStyle(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetLayoutStyle = tmPageInfo(PageNum).tmLayoutStyle + 1
    End Function
    Public Function GetFlagSelectedPaper(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetFlagSelectedPaper = tmPageInfo(PageNum).tmFlagSelectedPaper
    End Function

    Public Function GetSelectedPicSheetNum(ByVal PageNum As Integer) As Integer
        PageNum = GetOnCaseOfInvalidPageNum(PageNum)
        GetSelectedPicSheetNum = tmPageInfo(PageNum).tmSelectedPicSheetNum
    End Function



    ''' <summary>
    ''' Slot count of tmPageInfo(0), the entry that clamped negative page numbers also read; Kosu
    ''' here is just the index 0.
    ''' </summary>
    Public Function GetDefaultKosu() As Integer
        Dim Kosu As Integer
        Kosu = 0

        GetDefaultKosu = tmStyle(tmPageInfo(Kosu).tmLayoutStyle, tmPageInfo(Kosu).tmSelectedPicSheetNum, tmPageInfo(Kosu).tmFlagSelectedPaper).tmTatenum * tmStyle(tmPageInfo(Kosu).tmLayoutStyle, tmPageInfo(Kosu).tmSelectedPicSheetNum, tmPageInfo(Kosu).tmFlagSelectedPaper).tmYokonum

    End Function
    ''' <summary>
    ''' GetFlagTY's paper-code split applied to entry 0.
    ''' </summary>
    Public Function GetDefaultFlagTY() As Integer

        Select Case tmPageInfo(0).tmFlagSelectedPaper
            Case 0, 2, 4, 6, 8
                GetDefaultFlagTY = 0
            Case Else
                GetDefaultFlagTY = 1
        End Select

    End Function


End Module
