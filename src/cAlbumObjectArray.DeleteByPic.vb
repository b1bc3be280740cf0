' Removes a run of pictures from the per-picture drawing objects of one layer, chosen by Index,
' and closes the gap. SubPseudDeleteAlbumObjectByPic runs three ordered passes. First it releases
' and removes everything in pictures NStart to NStart+NKosu-1. Then it moves each later picture,
' up to NEnd, down by NKosu slots by re-keying its objects and copying its per-type counts, and
' finally it empties the freed tail slots. Collections are keyed by picture number and position,
' and count arrays say how many keys each picture uses, so both must move together. Layer 0 also
' shifts thumbnails and layout settings, while layer 1 shifts the Mamezu arrays.
Partial Module cAlbumObjectArray

    ''' <summary>
    ''' Only read here, as New_pic_num - 1 for the DeleteMamezuFile call made when Index is 1, so
    ''' its value must already be set when the method runs.
    ''' </summary>
    Public New_pic_num As Integer     '新しい写真番号（このソースでは設定されない）

    '***************************************
    'アルバムを１ページ分ずらした時
    'NStart-NKosuでオブジェクトを削除
    '***************************************
    Public Sub SubPseudDeleteAlbumObjectByPic(ByVal Index As Integer, ByVal NStart As Integer, ByVal NKosu As Integer, ByVal NEnd As Integer)
        ' Any runtime error is skipped and execution resumes at the next statement. A Remove of an
        ' absent key, a failed lookup or an out-of-range array index therefore leaves just that
        ' step undone instead of stopping a pass midway, and the caller receives no error.
        On Error Resume Next
        Dim i, j As Integer, strBuf As String
        Dim ObjName As String
        Dim Kosu As Integer
        Dim hBitmap As Integer
        ' Holds one object while it moves to its new key. It is reset to Nothing after each move
        ' so that a lookup which fails, and is skipped by the error handler, leaves it Nothing;
        ' the Is Nothing test then skips the move instead of re-adding the previous object under a
        ' second key.
        Dim objBuf As Object
        Dim TempObj As Object


        'マメズ番号チェック
        If Index = 1 Then
            ' For layer 1 this runs before anything is removed or shifted, with New_pic_num - 1
            ' passed as both arguments.
            DeleteMamezuFile(New_pic_num - 1, New_pic_num - 1)
        End If

        'まず消す部分を消す
        For i = NStart To NStart + NKosu - 1
            ' Deletion pass over pictures NStart to NStart+NKosu-1; with NKosu = 0 it does
            ' nothing. On layer 0 each slot's bitmap handle is freed with DeleteObject and then
            ' zeroed, and the slot's size rate, alignment and picture info return to their
            ' defaults. The per-type counts of these slots are not cleared here; provided the
            ' range lies within NStart to NEnd, the shift pass or the tail pass overwrites them.
            If Index = 0 Then
                hBitmap = m_AlbumThumbBitmap(i).hBitmap
                If hBitmap <> 0 Then
                    DeleteObject(hBitmap)
                    m_AlbumThumbBitmap(i).hBitmap = 0
                End If
                m_AlbumThumbBitmap(i).strFileName = String.Empty
                m_PicSizeRates(i) = EnumPicSizeRate.mm_Rate1
                m_PicAlignH(i) = nAlignH.mm_Center
                m_PicAlignV(i) = nAlignV.mm_vCenter
                ResetAlbumPicInfo(i)
            End If

            'YokoTextBox
            Kosu = YokoTextBoxArray(Index, i)
            For j = 1 To Kosu
                ' Each object of picture i is stored under the key (i - 1) * ObjectNumPerPic + j,
                ' with j running from 1 to that picture's count. For example, if ObjectNumPerPic
                ' were 100, the second text box of picture 3 would use key "202". Every object
                ' type below uses the same scheme in its own collection for the layer.
                m_colYokoTextBox(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j

            'LineBalloon
            Kosu = LineBalloonArray(Index, i)
            For j = 1 To Kosu
                m_colLineBalloon(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'TateTextBox
            Kosu = TateTextBoxArray(Index, i)
            For j = 1 To Kosu
                m_colTateTextBox(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'Arrow
            Kosu = ArrowArray(Index, i)
            For j = 1 To Kosu
                m_colArrow(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'Ellipse
            Kosu = EllipseArray(Index, i)
            For j = 1 To Kosu
                m_colEllipse(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'Rect
            Kosu = RectArray(Index, i)
            For j = 1 To Kosu
                m_colRect(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'Line
            Kosu = LineArray(Index, i)
            For j = 1 To Kosu
                m_colLine(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'Brackets
            Kosu = BracketsArray(Index, i)
            For j = 1 To Kosu
                m_colBrackets(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'CurlyBrace
            Kosu = CurlyBraceArray(Index, i)
            For j = 1 To Kosu
                m_colCurlyBrace(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'LeftBracket
            Kosu = LeftBracketArray(Index, i)
            For j = 1 To Kosu
                m_colLeftBracket(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'ClipPic
            DeleteClipPicFile(Index, i)
            Kosu = ClipPicArray(Index, i)
            For j = 1 To Kosu
                m_colClipPic(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'Polygon
            Kosu = PolygonArray(Index, i)
            For j = 1 To Kosu
                m_colPolygon(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'Pole
            Kosu = PoleArray(Index, i)
            For j = 1 To Kosu
                m_colPole(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'Group
            Kosu = GroupArray(Index, i)
            For j = 1 To Kosu
                m_colGroup(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'Measure
            Kosu = MeasureArray(Index, i)
            For j = 1 To Kosu
                m_colMeasure(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'Lead
            Kosu = LeadArray(Index, i)
            For j = 1 To Kosu
                m_colLead(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j
            'LineInfo
            Kosu = AddLineArray(Index, i)
            For j = 1 To Kosu
                m_colAddLine(Index).Remove(CStr((i - 1) * ObjectNumPerPic + j))
            Next j


        Next i


        'オブジェクトを前につめる
        For i = NStart To NEnd - NKosu
            ' Shift pass: for i from NStart to NEnd - NKosu, slot i receives the contents of slot
            ' i + NKosu. With NStart = 2, NKosu = 1 and NEnd = 5, pictures 3, 4 and 5 move to
            ' slots 2, 3 and 4. The ascending order matters because each target slot has already
            ' been emptied, either by the deletion pass or by an earlier iteration that moved its
            ' objects to a lower slot.
            If Index = 0 Then
                '画像インデックス０の時後ろの画像をコピー
                m_AlbumThumbBitmap(i) = m_AlbumThumbBitmap(i + NKosu)
                ' The layout arrays are copied only when the source index i + NKosu lies within
                ' the upper bound of dimension 0 of m_PicSizeRates; otherwise slot i keeps its
                ' current values. The check just below does the same for m_AlbumPicInfo.
                If i >= 0 And i + NKosu <= GetUbound(m_PicSizeRates, 0) Then
                    m_PicSizeRates(i) = m_PicSizeRates(i + NKosu)
                    m_PicAlignH(i) = m_PicAlignH(i + NKosu)
                    m_PicAlignV(i) = m_PicAlignV(i + NKosu)
                End If
                If i >= 0 And i + NKosu <= GetUbound(m_AlbumPicInfo, 0) Then
                    m_AlbumPicInfo(i) = m_AlbumPicInfo(i + NKosu)
                End If
            Else
                ' On layer 1 the three Mamezu arrays shift in step with the objects, taking the
                ' place of the thumbnail and layout data used on layer 0.
                MamezuShowArray(i) = MamezuShowArray(i + NKosu)
                MamezuPicArray(i) = MamezuPicArray(i + NKosu)
                MamezuSizeArray(i) = MamezuSizeArray(i + NKosu)
            End If

            'YokoTextBox
            Kosu = YokoTextBoxArray(Index, i + NKosu)
            For j = 1 To Kosu
                ' Reads the object stored under the source key, meaning position j of picture i +
                ' NKosu.
                objBuf = m_colYokoTextBox(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colYokoTextBox(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    ' Removing and then adding under (i - 1) * ObjectNumPerPic + j keeps the
                    ' object at position j within its picture. With ObjectNumPerPic at 100 and
                    ' NKosu = 1, key "302" of picture 3 becomes "202" in slot 2. When NKosu is 0
                    ' the object is removed and stored back under the same key.
                    m_colYokoTextBox(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            ' The count is copied after the moves so that slot i again describes keys 1 to Kosu.
            ' The source slot's count is left as it is; it is later overwritten by the shift pass,
            ' or zeroed by the tail pass if the source lies in the tail.
            YokoTextBoxArray(Index, i) = Kosu

            'LineBalloon
            Kosu = LineBalloonArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colLineBalloon(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colLineBalloon(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colLineBalloon(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            LineBalloonArray(Index, i) = Kosu
            'TateTextBox
            Kosu = TateTextBoxArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colTateTextBox(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colTateTextBox(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colTateTextBox(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            TateTextBoxArray(Index, i) = Kosu
            'Arrow
            Kosu = ArrowArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colArrow(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colArrow(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colArrow(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            ArrowArray(Index, i) = Kosu
            'Ellipse
            Kosu = EllipseArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colEllipse(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colEllipse(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colEllipse(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            EllipseArray(Index, i) = Kosu
            'Rect
            Kosu = RectArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colRect(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colRect(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colRect(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            RectArray(Index, i) = Kosu
            'Line
            Kosu = LineArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colLine(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colLine(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colLine(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            LineArray(Index, i) = Kosu
            'Brackets
            Kosu = BracketsArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colBrackets(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colBrackets(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colBrackets(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            BracketsArray(Index, i) = Kosu
            'CurlyBrace
            Kosu = CurlyBraceArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colCurlyBrace(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colCurlyBrace(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colCurlyBrace(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            CurlyBraceArray(Index, i) = Kosu
            'LeftBracket
            Kosu = LeftBracketArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colLeftBracket(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colLeftBracket(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colLeftBracket(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            LeftBracketArray(Index, i) = Kosu
            'ClipPic
            Kosu = ClipPicArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colClipPic(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colClipPic(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colClipPic(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            ClipPicArray(Index, i) = Kosu
            'Polygon
            Kosu = PolygonArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colPolygon(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colPolygon(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colPolygon(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            PolygonArray(Index, i) = Kosu
            'Pole
            Kosu = PoleArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colPole(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colPole(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colPole(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            PoleArray(Index, i) = Kosu
            'Group
            Kosu = GroupArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colGroup(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colGroup(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colGroup(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            GroupArray(Index, i) = Kosu
            'Measure
            Kosu = MeasureArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colMeasure(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colMeasure(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colMeasure(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            MeasureArray(Index, i) = Kosu
            'Lead
            Kosu = LeadArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colLead(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colLead(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colLead(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            LeadArray(Index, i) = Kosu

            'LineInfo
            Kosu = AddLineArray(Index, i + NKosu)
            For j = 1 To Kosu
                objBuf = m_colAddLine(Index)(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                If objBuf Is Nothing Then
                Else
                    m_colAddLine(Index).Remove(CStr((i + NKosu - 1) * ObjectNumPerPic + j))
                    m_colAddLine(Index).Add(CStr((i - 1) * ObjectNumPerPic + j), objBuf)
                    objBuf = Nothing
                End If
            Next j
            ' Every type from YokoTextBox to AddLine follows the same read, remove, add and
            ' count-copy steps. A new object type therefore needs its own block in the deletion,
            ' shift and tail passes, or its objects would stay under stale keys.
            AddLineArray(Index, i) = Kosu

        Next i


        'Kosuを０に
        For i = NEnd - NKosu + 1 To NEnd
            ' Tail pass: the last NKosu slots, NEnd - NKosu + 1 to NEnd, were either emptied by
            ' the deletion pass or moved to lower slots, so they are reset here. With NStart = 2,
            ' NKosu = 1 and NEnd = 5, only slot 5 is cleared.
            If Index = 0 Then

                ' The handle is zeroed without DeleteObject. This slot's thumbnail entry was
                ' either copied to slot i - NKosu by the shift pass or already released in the
                ' deletion pass, so freeing it here is not needed.
                m_AlbumThumbBitmap(i).hBitmap = 0
                m_AlbumThumbBitmap(i).strFileName = String.Empty
                ' The layout defaults are written only when i lies within the upper bound of
                ' m_PicSizeRates, the same bound the shift pass checks.
                If i >= 0 And i <= GetUbound(m_PicSizeRates, 0) Then
                    m_PicSizeRates(i) = EnumPicSizeRate.mm_Rate1
                    m_PicAlignH(i) = nAlignH.mm_Center
                    m_PicAlignV(i) = nAlignV.mm_vCenter
                    ResetAlbumPicInfo(i)
                End If
            End If

            ' Zeroing every per-type count marks the slot as holding no objects, so any later loop
            ' over keys 1 to the count finds nothing for it.
            YokoTextBoxArray(Index, i) = 0
            TateTextBoxArray(Index, i) = 0
            ArrowArray(Index, i) = 0
            EllipseArray(Index, i) = 0
            RectArray(Index, i) = 0
            LineArray(Index, i) = 0
            BracketsArray(Index, i) = 0
            CurlyBraceArray(Index, i) = 0
            LeftBracketArray(Index, i) = 0
            ClipPicArray(Index, i) = 0
            LineBalloonArray(Index, i) = 0
            PolygonArray(Index, i) = 0
            PoleArray(Index, i) = 0
            GroupArray(Index, i) = 0
            MeasureArray(Index, i) = 0
            LeadArray(Index, i) = 0
            AddLineArray(Index, i) = 0

            ' On layer 1 the freed slots get the Mamezu defaults: hidden, picture name cleared,
            ' and size MM_Large.
            If Index = 1 Then
                MamezuShowArray(i) = False
                MamezuPicArray(i) = String.Empty
                MamezuSizeArray(i) = EnumMamezuSize.MM_Large
            End If
        Next i

    End Sub

End Module
