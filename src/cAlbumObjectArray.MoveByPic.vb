' Moves one album picture slot, with all the overlay objects placed on it, from slot NSrc to slot
' NDest and leaves the source slot empty. It first moves the picture data itself. Then, for each
' object kind, it removes whatever the destination slot already holds and re-keys the source
' slot's objects into the destination's key block. Objects live in per-kind collections chosen by
' Index and are keyed by the text of (slot - 1) * ObjectNumPerPic + position. The per-slot counts
' sit in the matching two-dimensional arrays, and keys and counts must stay in step for later
' lookups to find the objects.
Option Strict Off
Option Explicit On

Partial Module cAlbumObjectArray
    'Add-02
    'Add
    '2020/06/09 Add Start
    '2020/06/09 Add End


    Public Sub SubPseudMoveAlbumObjectByPic(ByVal Index As Integer, ByVal NDest As Integer, ByVal NSrc As Integer)
        ' Holds one object between its lookup under the source key and its re-add under the
        ' destination key. It is reset to Nothing after every move, so a reference from an earlier
        ' key is never added twice.
        Dim ObjectItem As Object
        Dim i, kNumObject As Integer
        Dim bytShow As Boolean
        Dim strPicFile As String
        Dim bytPicSize As Integer

        ' With errors resumed, a failing call does not end the move. Execution goes on with the
        ' next statement, so the count resets further down still run.
        On Error Resume Next

        ' Moving a slot onto itself must be skipped: the clearing phase would delete the slot's
        ' own bitmap handle and remove its own objects before the move phase could carry them
        ' over.
        If NDest = NSrc Then Exit Sub
        ' Index 0 carries the album thumbnail and its layout settings; any other Index carries the
        ' Mamezu picture data instead. Index also selects which collection and which count row
        ' every loop below works on.
        If Index = 0 Then
            If m_AlbumThumbBitmap(NDest).hBitmap <> 0 Then
                ' The destination's GDI bitmap is released before its handle is overwritten,
                ' because once the source handle is copied in nothing refers to the old one any
                ' more.
                Call DeleteObject(m_AlbumThumbBitmap(NDest).hBitmap)
            End If
            m_AlbumThumbBitmap(NDest).hBitmap = m_AlbumThumbBitmap(NSrc).hBitmap
            m_AlbumThumbBitmap(NDest).strFileName = m_AlbumThumbBitmap(NSrc).strFileName
            ' Handle ownership passes to the destination; zeroing the source means a later clear
            ' of the source slot will not delete the bitmap now shown at NDest.
            m_AlbumThumbBitmap(NSrc).hBitmap = 0
            m_AlbumThumbBitmap(NSrc).strFileName = String.Empty

            ' The size rate and both alignments follow the picture, and the source falls back to
            ' mm_Rate1 with centred horizontal and vertical alignment.
            m_PicSizeRates(NDest) = m_PicSizeRates(NSrc)
            m_PicSizeRates(NSrc) = EnumPicSizeRate.mm_Rate1
            m_PicAlignH(NDest) = m_PicAlignH(NSrc)
            m_PicAlignH(NSrc) = nAlignH.mm_Center
            m_PicAlignV(NDest) = m_PicAlignV(NSrc)
            m_PicAlignV(NSrc) = nAlignV.mm_vCenter

            m_AlbumPicInfo(NDest) = m_AlbumPicInfo(NSrc)
            ' The picture info moves to the destination and the emptied source slot is handed to
            ' ResetAlbumPicInfo.
            ResetAlbumPicInfo(NSrc)
        Else
            ' The Mamezu arrays are indexed by slot only, so every non-zero Index moves the same
            ' shared entries. The source is left hidden, with no file and at MM_Large size.
            bytShow = MamezuShowArray(NSrc)
            MamezuShowArray(NDest) = bytShow
            MamezuShowArray(NSrc) = False
            strPicFile = MamezuPicArray(NSrc)
            MamezuPicArray(NDest) = strPicFile
            MamezuPicArray(NSrc) = String.Empty
            bytPicSize = MamezuSizeArray(NSrc)
            MamezuSizeArray(NDest) = bytPicSize
            MamezuSizeArray(NSrc) = EnumMamezuSize.MM_Large
        End If

        '----------------------
        kNumObject = YokoTextBoxArray(Index, NDest)
        ' Clearing phase: the destination's objects occupy keys 1 to count within its block. With
        ' ObjectNumPerPic = 100 and NDest = 5, a count of 3 removes keys "401", "402" and "403"; a
        ' count of 0 skips the loop.
        For i = 1 To kNumObject
            Call m_colYokoTextBox(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        ' Zeroing the count right after the removals keeps the array matching the now-empty key
        ' range for this kind.
        YokoTextBoxArray(Index, NDest) = 0
        '----------------------
        kNumObject = LineBalloonArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colLineBalloon(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        LineBalloonArray(Index, NDest) = 0
        '----------------------
        kNumObject = TateTextBoxArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colTateTextBox(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        TateTextBoxArray(Index, NDest) = 0
        '----------------------
        kNumObject = ArrowArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colArrow(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        ArrowArray(Index, NDest) = 0
        '----------------------
        kNumObject = EllipseArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colEllipse(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        EllipseArray(Index, NDest) = 0
        '----------------------
        kNumObject = RectArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colRect(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        RectArray(Index, NDest) = 0
        '----------------------
        kNumObject = LineArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colLine(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        LineArray(Index, NDest) = 0
        '----------------------
        kNumObject = BracketsArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colBrackets(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        BracketsArray(Index, NDest) = 0
        '----------------------
        kNumObject = CurlyBraceArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colCurlyBrace(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        CurlyBraceArray(Index, NDest) = 0
        '----------------------
        kNumObject = LeftBracketArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colLeftBracket(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        LeftBracketArray(Index, NDest) = 0
        '----------------------
        Call DeleteClipPicFile(Index, NDest)
        kNumObject = ClipPicArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colClipPic(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        ClipPicArray(Index, NDest) = 0
        '----------------------
        kNumObject = PolygonArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colPolygon(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        PolygonArray(Index, NDest) = 0
        '----------------------
        kNumObject = PoleArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colPole(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        PoleArray(Index, NDest) = 0
        '----------------------
        'Add-02
        kNumObject = GroupArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colGroup(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        GroupArray(Index, NDest) = 0
        'Add
        kNumObject = MeasureArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colMeasure(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        MeasureArray(Index, NDest) = 0
        '----------------------
        '2020/06/09 Add Start
        kNumObject = LeadArray(Index, NDest)
        ' Lead and AddLine are the last kinds cleared; every kind cleared here is also moved in
        ' the second phase, in the same order.
        For i = 1 To kNumObject
            Call m_colLead(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        LeadArray(Index, NDest) = 0
        '----------------------
        kNumObject = AddLineArray(Index, NDest)
        For i = 1 To kNumObject
            Call m_colAddLine(Index).Remove(CStr((NDest - 1) * ObjectNumPerPic + i))
        Next i
        AddLineArray(Index, NDest) = 0
        '2020/06/09 Add End
        '----------------------
        kNumObject = YokoTextBoxArray(Index, NSrc)
        ' Move phase: position i keeps its place within the block and only the block changes. With
        ' ObjectNumPerPic = 100, NSrc = 2 and NDest = 5, key "101" becomes "401" and "102" becomes
        ' "402".
        For i = 1 To kNumObject
            ' If this lookup raises, the assignment is skipped under Resume Next and ObjectItem is
            ' still Nothing from the previous reset, so the test below skips the key without
            ' adding anything.
            ObjectItem = m_colYokoTextBox(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colYokoTextBox(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                ' The object is removed under its old key before it is added under the new one,
                ' and the destination block was emptied above, so the new key is free when Add
                ' runs.
                Call m_colYokoTextBox(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        ' The destination takes the source's full count and the source count drops to zero,
        ' matching the keys that now sit in the destination block.
        YokoTextBoxArray(Index, NDest) = kNumObject
        YokoTextBoxArray(Index, NSrc) = 0
        '----------------------
        kNumObject = LineBalloonArray(Index, NSrc)
        For i = 1 To kNumObject
            ObjectItem = m_colLineBalloon(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colLineBalloon(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colLineBalloon(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        LineBalloonArray(Index, NDest) = kNumObject
        LineBalloonArray(Index, NSrc) = 0
        '----------------------
        kNumObject = TateTextBoxArray(Index, NSrc)
        For i = 1 To kNumObject
            ObjectItem = m_colTateTextBox(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colTateTextBox(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colTateTextBox(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        TateTextBoxArray(Index, NDest) = kNumObject
        TateTextBoxArray(Index, NSrc) = 0
        '----------------------
        kNumObject = ArrowArray(Index, NSrc)
        ' Arrows follow the same remove, re-add and recount pattern as every other kind, with
        ' Index choosing both the collection and the count row.
        For i = 1 To kNumObject
            ObjectItem = m_colArrow(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colArrow(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colArrow(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        ArrowArray(Index, NDest) = kNumObject
        ArrowArray(Index, NSrc) = 0
        '----------------------
        kNumObject = EllipseArray(Index, NSrc)
        For i = 1 To kNumObject
            ObjectItem = m_colEllipse(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colEllipse(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colEllipse(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        EllipseArray(Index, NDest) = kNumObject
        EllipseArray(Index, NSrc) = 0
        '----------------------
        kNumObject = RectArray(Index, NSrc)
        For i = 1 To kNumObject
            ObjectItem = m_colRect(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colRect(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colRect(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        RectArray(Index, NDest) = kNumObject
        RectArray(Index, NSrc) = 0
        '----------------------
        kNumObject = LineArray(Index, NSrc)
        For i = 1 To kNumObject
            ObjectItem = m_colLine(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colLine(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colLine(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        LineArray(Index, NDest) = kNumObject
        LineArray(Index, NSrc) = 0
        '----------------------
        kNumObject = BracketsArray(Index, NSrc)
        For i = 1 To kNumObject
            ObjectItem = m_colBrackets(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colBrackets(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colBrackets(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        BracketsArray(Index, NDest) = kNumObject
        BracketsArray(Index, NSrc) = 0
        '----------------------
        kNumObject = CurlyBraceArray(Index, NSrc)
        For i = 1 To kNumObject
            ObjectItem = m_colCurlyBrace(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colCurlyBrace(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colCurlyBrace(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        CurlyBraceArray(Index, NDest) = kNumObject
        CurlyBraceArray(Index, NSrc) = 0
        '----------------------
        kNumObject = LeftBracketArray(Index, NSrc)
        For i = 1 To kNumObject
            ObjectItem = m_colLeftBracket(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colLeftBracket(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colLeftBracket(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        LeftBracketArray(Index, NDest) = kNumObject
        LeftBracketArray(Index, NSrc) = 0
        '----------------------
        '2022/05/19 Start
        kNumObject = ClipPicArray(Index, NSrc)
        ' Clip pictures move like the other kinds, except that DeleteClipPicFile is called for the
        ' destination slot once for every item moved, just before its Add.
        For i = 1 To kNumObject
            ObjectItem = m_colClipPic(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colClipPic(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                '2022/04/05 Start
                Call DeleteClipPicFile(Index, NDest)
                '2022/04/05 End
                Call m_colClipPic(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        ' After the loop the destination's clip-picture count equals the source's former count.
        ClipPicArray(Index, NDest) = kNumObject
        ClipPicArray(Index, NSrc) = 0
        '2022/05/19 End
        '----------------------
        kNumObject = PolygonArray(Index, NSrc)
        For i = 1 To kNumObject
            ObjectItem = m_colPolygon(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colPolygon(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colPolygon(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        PolygonArray(Index, NDest) = kNumObject
        PolygonArray(Index, NSrc) = 0
        '----------------------
        kNumObject = PoleArray(Index, NSrc)
        For i = 1 To kNumObject
            ObjectItem = m_colPole(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colPole(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colPole(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        PoleArray(Index, NDest) = kNumObject
        PoleArray(Index, NSrc) = 0
        '----------------------
        'Add-02
        kNumObject = GroupArray(Index, NSrc)
        ' Group objects are moved like drawing objects, keeping their position i within the new
        ' block.
        For i = 1 To kNumObject
            ObjectItem = m_colGroup(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colGroup(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colGroup(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        GroupArray(Index, NDest) = kNumObject
        GroupArray(Index, NSrc) = 0
        'Add
        kNumObject = MeasureArray(Index, NSrc)
        For i = 1 To kNumObject
            ' Measure objects move by the same key formula, so each keeps the position it had in
            ' the source block.
            ObjectItem = m_colMeasure(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colMeasure(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colMeasure(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        MeasureArray(Index, NDest) = kNumObject
        MeasureArray(Index, NSrc) = 0
        '----------------------
        '2020/06/09 Add Start
        kNumObject = LeadArray(Index, NSrc)
        ' Lead objects move like the kinds before them: removed under the NSrc key, then added
        ' under the NDest key.
        For i = 1 To kNumObject
            ObjectItem = m_colLead(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colLead(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colLead(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        LeadArray(Index, NDest) = kNumObject
        LeadArray(Index, NSrc) = 0
        '----------------------
        kNumObject = AddLineArray(Index, NSrc)
        ' AddLine is the final kind moved. When it finishes, NSrc has a zero count for every kind
        ' and holds no picture data.
        For i = 1 To kNumObject
            ObjectItem = m_colAddLine(Index).Item(CStr((NSrc - 1) * ObjectNumPerPic + i))
            If Not IsNothing(ObjectItem) Then
                Call m_colAddLine(Index).Remove(CStr((NSrc - 1) * ObjectNumPerPic + i))
                Call m_colAddLine(Index).Add(CStr((NDest - 1) * ObjectNumPerPic + i), ObjectItem)
                ObjectItem = Nothing
            End If
        Next i
        AddLineArray(Index, NDest) = kNumObject
        ' Zeroing the source count last leaves slot NSrc empty for every kind handled in this
        ' routine.
        AddLineArray(Index, NSrc) = 0
        '2020/06/09 Add End
    End Sub
End Module
