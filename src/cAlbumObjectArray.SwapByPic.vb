' Exchanges everything attached to two picture positions, NDest and NSrc, within the object set
' chosen by Index. It first swaps the picture data itself. When Index is 0 that data is in the
' m_AlbumThumbBitmap array; otherwise it is in three parallel arrays on cAlbumMamezuArray. It then
' walks seventeen object kinds in a fixed order. For each kind, a count array indexed by (Index,
' position) says how many keyed entries a position owns, and each key is the decimal string of
' (position - 1) * ObjectNumPerPic + k, for k from 1 up to that count. Every kind is swapped in
' three passes: lift the destination's entries out, move the source's entries onto destination
' keys, then put the lifted entries back on the source keys, with each count updated as its pass
' ends.
Partial Module cAlbumObjectArray

    '#################################################################################################
    'ˆÊ’uŒðŠ·
    '#################################################################################################
    Public Sub SubPseudSwapAlbumObjectByPic(ByVal Index As Integer, ByVal NDest As Integer, ByVal NSrc As Integer)
        ' Under On Error Resume Next a statement that raises an error is skipped rather than
        ' stopping the method. The Is Nothing checks below depend on this, because a failed Item
        ' lookup leaves its target variable holding whatever it had before.
        On Error Resume Next
        Dim k As Integer
        Dim iWork1 As Integer
        Dim iWork2 As Integer
        Dim strWork1 As String
        Dim [cType] As Boolean
        ' Holds the destination position's objects of one kind while the source's objects take
        ' over the destination keys. It is re-dimensioned for each kind.
        Dim CopyColList() As Object
        ' Carries one source object at a time from its old key to its new key.
        Dim VarWork As Object

        ' The picture swap and the object swap below both follow Index, so one call only touches
        ' the set that Index selects.
        Select Case Index
            Case 0
                ' The handle and file name are held in locals first because the next lines
                ' overwrite NDest's fields. Both fields move together, so a handle always stays
                ' paired with its own file name.
                iWork1 = m_AlbumThumbBitmap(NDest).hBitmap
                strWork1 = m_AlbumThumbBitmap(NDest).strFileName

                m_AlbumThumbBitmap(NDest).hBitmap = m_AlbumThumbBitmap(NSrc).hBitmap
                m_AlbumThumbBitmap(NDest).strFileName = m_AlbumThumbBitmap(NSrc).strFileName

                m_AlbumThumbBitmap(NSrc).hBitmap = iWork1
                m_AlbumThumbBitmap(NSrc).strFileName = strWork1
                ' SwapPicSizeRateArray receives the positions in source-then-destination order,
                ' the reverse of this method's parameters. Only the Index 0 branch makes this
                ' call.
                SwapPicSizeRateArray(NSrc, NDest)
            Case Else
                ' The show flag, picture string and size are each swapped by the same hold,
                ' overwrite, restore steps, one array after another, so the three arrays stay
                ' aligned by position.
                [cType] = cAlbumMamezuArray.MamezuShowArray(NDest)
                cAlbumMamezuArray.MamezuShowArray(NDest) = cAlbumMamezuArray.MamezuShowArray(NSrc)
                cAlbumMamezuArray.MamezuShowArray(NSrc) = [cType]

                strWork1 = cAlbumMamezuArray.MamezuPicArray(NDest)
                cAlbumMamezuArray.MamezuPicArray(NDest) = cAlbumMamezuArray.MamezuPicArray(NSrc)
                cAlbumMamezuArray.MamezuPicArray(NSrc) = strWork1

                iWork1 = CInt(cAlbumMamezuArray.MamezuSizeArray(NDest))
                cAlbumMamezuArray.MamezuSizeArray(NDest) = cAlbumMamezuArray.MamezuSizeArray(NSrc)
                cAlbumMamezuArray.MamezuSizeArray(NSrc) = iWork1

        End Select
        '******************************************************
        ' ‰¡ƒeƒLƒXƒg
        '******************************************************
        iWork1 = YokoTextBoxArray(Index, NDest)
        ' Pass 1 begins here. The holding array is only allocated when the destination owns at
        ' least one entry; with a count of 0 all three loops for this kind run zero times. ReDim
        ' without Preserve gives a fresh array of Nothing, so objects left from a previous kind
        ' cannot carry over.
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            ' Worked key example: with ObjectNumPerPic at 50, NDest 3 and k 1, the key is CStr(2 *
            ' 50 + 1), which is "101".
            CopyColList(k - 1) = m_colYokoTextBox(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            ' A missing key leaves the slot Nothing, either because Item returned nothing or
            ' because Resume Next skipped the assignment. The Remove is then skipped, so a gap
            ' stays a gap.
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove
            m_colYokoTextBox(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove:
        Next

        ' Pass 2 reads the source count. Pass 1 has already emptied the destination keys, so the
        ' source's objects can be added under them without colliding with the old entries.
        iWork2 = YokoTextBoxArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colYokoTextBox(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove2
            ' The object is removed from its source key before it is added under the destination
            ' key, so it sits under only one key at a time. Pass 3 relies on the source keys being
            ' vacant.
            m_colYokoTextBox(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colYokoTextBox(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            ' Clearing VarWork matters. If the next Item call fails, its assignment is skipped,
            ' and without this line VarWork would still hold the object just moved, so that object
            ' would be added a second time.
            VarWork = Nothing
ColRemove2:
        Next
        ' The full count is copied even when some slots were skipped, so gaps keep their k
        ' numbering and entries are never renumbered. Example: a source count of 3 with k = 2
        ' missing gives the destination keys for k = 1 and k = 3 and a count of 3.
        YokoTextBoxArray(Index, NDest) = iWork2

        ' Pass 3 loops over iWork1, the destination's old count saved in pass 1, not the array
        ' value that was just overwritten.
        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet
            ' Each object returns under the same k it had, so the order within a position survives
            ' the swap.
            m_colYokoTextBox(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet:
            ' Clearing the slot leaves no object reference in the holding array once it has been
            ' re-added.
            CopyColList(k - 1) = Nothing
        Next
        ' After this line both counts again match the keys present in the collection.
        YokoTextBoxArray(Index, NSrc) = iWork1

        ' Line balloons repeat the same three passes with m_colLineBalloon and LineBalloonArray.
        ' Between kinds only the collection and count array change.
        iWork1 = LineBalloonArray(Index, NDest)
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colLineBalloon(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove3
            m_colLineBalloon(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove3:
        Next

        iWork2 = LineBalloonArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colLineBalloon(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove4
            m_colLineBalloon(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colLineBalloon(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove4:
        Next
        LineBalloonArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet2
            m_colLineBalloon(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet2:
            CopyColList(k - 1) = Nothing
        Next
        LineBalloonArray(Index, NSrc) = iWork1

        ' Each count array and each collection is indexed by the same Index, so a swap in one set
        ' never reads or writes another set's keys.
        iWork1 = TateTextBoxArray(Index, NDest)
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colTateTextBox(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove5
            m_colTateTextBox(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove5:
        Next

        iWork2 = TateTextBoxArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colTateTextBox(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove6
            m_colTateTextBox(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colTateTextBox(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove6:
        Next
        TateTextBoxArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet3
            m_colTateTextBox(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet3:
            CopyColList(k - 1) = Nothing
        Next
        TateTextBoxArray(Index, NSrc) = iWork1

        '******************************************************
        ' –îˆó
        '******************************************************
        iWork1 = ArrowArray(Index, NDest)
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colArrow(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove7
            m_colArrow(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove7:
        Next

        ' If NDest equals NSrc, pass 1 has already removed every entry, so this loop finds nothing
        ' to move. Pass 3 then re-adds the saved entries under the same keys, and the position
        ' ends as it began.
        iWork2 = ArrowArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colArrow(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove8
            m_colArrow(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colArrow(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove8:
        Next
        ArrowArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet4
            m_colArrow(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet4:
            CopyColList(k - 1) = Nothing
        Next
        ArrowArray(Index, NSrc) = iWork1

        '******************************************************
        ' ‘È‰~
        '******************************************************
        iWork1 = EllipseArray(Index, NDest)
        ' The two counts may differ. For example, a destination count of 2 and a source count of 5
        ' means pass 1 saves 2 objects and pass 2 moves 5; afterwards the destination count reads
        ' 5 and the source count reads 2.
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colEllipse(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove9
            m_colEllipse(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove9:
        Next

        iWork2 = EllipseArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colEllipse(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove10
            m_colEllipse(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colEllipse(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove10:
        Next
        EllipseArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet5
            m_colEllipse(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet5:
            CopyColList(k - 1) = Nothing
        Next
        EllipseArray(Index, NSrc) = iWork1

        iWork1 = RectArray(Index, NDest)
        ' The key formula is written out separately in every pass of every block. A change to it
        ' must be made everywhere, or a kind's objects would be written under keys that the other
        ' passes never read.
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colRect(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove11
            m_colRect(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove11:
        Next

        iWork2 = RectArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colRect(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove12
            m_colRect(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colRect(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove12:
        Next
        RectArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet6
            m_colRect(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet6:
            CopyColList(k - 1) = Nothing
        Next
        RectArray(Index, NSrc) = iWork1

        iWork1 = LineArray(Index, NDest)
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colLine(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove13
            m_colLine(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove13:
        Next

        iWork2 = LineArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colLine(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove14
            m_colLine(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colLine(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove14:
        Next
        LineArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet7
            m_colLine(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet7:
            CopyColList(k - 1) = Nothing
        Next
        LineArray(Index, NSrc) = iWork1

        '******************************************************
        ' Šp‚©‚Á‚±
        '******************************************************
        iWork1 = BracketsArray(Index, NDest)
        ' Keys for position N run from (N-1)*ObjectNumPerPic+1 to (N-1)*ObjectNumPerPic+count. Two
        ' positions therefore cannot share a key as long as each count stays at or below
        ' ObjectNumPerPic.
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colBrackets(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove15
            m_colBrackets(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove15:
        Next

        iWork2 = BracketsArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colBrackets(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove16
            m_colBrackets(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colBrackets(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove16:
        Next
        BracketsArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet8
            m_colBrackets(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet8:
            CopyColList(k - 1) = Nothing
        Next
        BracketsArray(Index, NSrc) = iWork1

        iWork1 = CurlyBraceArray(Index, NDest)
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colCurlyBrace(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove17
            m_colCurlyBrace(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove17:
        Next

        iWork2 = CurlyBraceArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colCurlyBrace(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove18
            m_colCurlyBrace(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colCurlyBrace(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove18:
        Next
        CurlyBraceArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet9
            m_colCurlyBrace(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet9:
            CopyColList(k - 1) = Nothing
        Next
        CurlyBraceArray(Index, NSrc) = iWork1

        iWork1 = LeftBracketArray(Index, NDest)
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colLeftBracket(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove19
            m_colLeftBracket(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove19:
        Next

        iWork2 = LeftBracketArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colLeftBracket(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove20
            m_colLeftBracket(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colLeftBracket(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove20:
        Next
        LeftBracketArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet10
            m_colLeftBracket(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet10:
            CopyColList(k - 1) = Nothing
        Next
        LeftBracketArray(Index, NSrc) = iWork1

        '******************************************************
        ' “\‚è‚Â
        '******************************************************
        iWork1 = ClipPicArray(Index, NDest)
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colClipPic(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove21
            m_colClipPic(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove21:
        Next

        iWork2 = ClipPicArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colClipPic(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove22
            m_colClipPic(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colClipPic(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove22:
        Next
        ClipPicArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet11
            m_colClipPic(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet11:
            CopyColList(k - 1) = Nothing
        Next
        ClipPicArray(Index, NSrc) = iWork1

        iWork1 = PolygonArray(Index, NDest)
        ' Positions are treated as 1-based: position 1 maps to keys from "1" upward, and position
        ' 2 to keys from ObjectNumPerPic + 1 upward.
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colPolygon(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove23
            m_colPolygon(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove23:
        Next

        iWork2 = PolygonArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colPolygon(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove24
            m_colPolygon(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colPolygon(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove24:
        Next
        PolygonArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet12
            m_colPolygon(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet12:
            CopyColList(k - 1) = Nothing
        Next
        PolygonArray(Index, NSrc) = iWork1

        iWork1 = PoleArray(Index, NDest)
        ' Each kind has its own collection and count array, so the blocks are independent of one
        ' another and their order does not change the result.
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colPole(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove25
            m_colPole(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove25:
        Next

        iWork2 = PoleArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colPole(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove26
            m_colPole(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colPole(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove26:
        Next
        PoleArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet13
            m_colPole(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet13:
            CopyColList(k - 1) = Nothing
        Next
        PoleArray(Index, NSrc) = iWork1

        iWork1 = GroupArray(Index, NDest)
        ' Between pass 2 and pass 3 the source keys are empty while the source count still holds
        ' its old value. Nothing should read these structures until the block has finished.
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colGroup(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove27
            m_colGroup(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove27:
        Next

        iWork2 = GroupArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colGroup(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove28
            m_colGroup(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colGroup(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove28:
        Next
        GroupArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet14
            m_colGroup(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet14:
            CopyColList(k - 1) = Nothing
        Next
        GroupArray(Index, NSrc) = iWork1

        iWork1 = MeasureArray(Index, NDest)
        ' CStr of an Integer gives a plain decimal string with no padding; for example, 7 becomes
        ' "7". Any code that looks these objects up must build its keys the same way.
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colMeasure(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove29
            m_colMeasure(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove29:
        Next

        iWork2 = MeasureArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colMeasure(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove30
            m_colMeasure(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colMeasure(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove30:
        Next
        MeasureArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet15
            m_colMeasure(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet15:
            CopyColList(k - 1) = Nothing
        Next
        MeasureArray(Index, NSrc) = iWork1

        iWork1 = LeadArray(Index, NDest)
        ' The count array, not the collection's size, bounds each loop. An entry whose k is beyond
        ' the recorded count is left under its old key.
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colLead(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove31
            m_colLead(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove31:
        Next

        iWork2 = LeadArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colLead(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove32
            m_colLead(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colLead(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove32:
        Next
        LeadArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet16
            m_colLead(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet16:
            CopyColList(k - 1) = Nothing
        Next
        LeadArray(Index, NSrc) = iWork1

        iWork1 = AddLineArray(Index, NDest)
        ' AddLine is the last kind. Once its source count is written, the two positions have
        ' exchanged their picture data and every object kind handled here.
        If iWork1 >= 1 Then ReDim CopyColList(iWork1 - 1)
        For k = 1 To iWork1
            CopyColList(k - 1) = m_colAddLine(Index).Item(CStr(((NDest - 1) * ObjectNumPerPic) + k))
            If CopyColList(k - 1) Is Nothing Then GoTo ColRemove33
            m_colAddLine(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + k))
ColRemove33:
        Next

        iWork2 = AddLineArray(Index, NSrc)
        For k = 1 To iWork2
            VarWork = m_colAddLine(Index).Item(CStr(((NSrc - 1) * ObjectNumPerPic) + k))
            If VarWork Is Nothing Then GoTo ColRemove34
            m_colAddLine(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + k))

            m_colAddLine(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + k), VarWork)
            VarWork = Nothing
ColRemove34:
        Next
        AddLineArray(Index, NDest) = iWork2

        For k = 1 To iWork1
            If CopyColList(k - 1) Is Nothing Then GoTo ColSet17
            m_colAddLine(Index).Add(CStr((NSrc - 1) * ObjectNumPerPic + k), CopyColList(k - 1))
ColSet17:
            CopyColList(k - 1) = Nothing
        Next
        AddLineArray(Index, NSrc) = iWork1
    End Sub

End Module
