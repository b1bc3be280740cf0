' Keeps the per-picture object tables in step when pictures are appended or inserted. Each 2-D
' count array holds, for row 0 or 1 and picture column j, how many objects of one kind that
' picture has. The matching m_col collection for that row holds the objects themselves under
' string keys built as (picture - 1) * ObjectNumPerPic + n. ExtendArray grows every array by NKosu
' columns at the end and blanks the new ones. SubPseudAddAlbumObjectByPic then opens a gap of
' NKosu pictures after picture NStart in one row, moving later counts, per-picture settings and
' collection keys up by NKosu, and blanks the gap. The shift writes into the last NKosu columns,
' so those need to be spare, such as columns ExtendArray has just added.
Partial Module cAlbumObjectArray

    '１PICあたりのオブジェクト番号の幅

    '指定数だけ配列を拡張してデータ初期化
    Public Sub ExtendArray(ByVal NKosu As Integer)

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        ' k is the column bound GetUbound reports for YokoTextBoxArray's second dimension, and
        ' every other array is resized from this same k, so all of them are taken to share that
        ' bound. For example, k = 5 and NKosu = 3 give a new bound of 8 and fresh columns 6, 7 and
        ' 8.
        k = GetUbound(YokoTextBoxArray, 1)

        ' ReDim Preserve may change only the last dimension, so the first dimension stays 0 to 1
        ' (the two rows) and only the picture columns grow; existing counts are kept.
        ReDim Preserve YokoTextBoxArray(1, k + NKosu)               ' 列：＋Nkosu（写真）
        ReDim Preserve TateTextBoxArray(1, k + NKosu)               ' 列：＋Nkosu（写真）
        ReDim Preserve ArrowArray(1, k + NKosu)                     ' 列：＋Nkosu（写真）
        ReDim Preserve EllipseArray(1, k + NKosu)                   ' 列：＋Nkosu（写真）
        ReDim Preserve RectArray(1, k + NKosu)                      ' 列：＋Nkosu（写真）
        ReDim Preserve LineArray(1, k + NKosu)                      ' 列：＋Nkosu（写真）
        ReDim Preserve BracketsArray(1, k + NKosu)                  ' 列：＋Nkosu（写真）
        ReDim Preserve CurlyBraceArray(1, k + NKosu)                ' 列：＋Nkosu（写真）
        ReDim Preserve LeftBracketArray(1, k + NKosu)               ' 列：＋Nkosu（写真）
        ReDim Preserve ClipPicArray(1, k + NKosu)                   ' 列：＋Nkosu（写真）
        ReDim Preserve LineBalloonArray(1, k + NKosu)               ' 列：＋Nkosu（写真）
        ReDim Preserve PolygonArray(1, k + NKosu)                   ' 列：＋Nkosu（写真）
        ReDim Preserve PoleArray(1, k + NKosu)                      ' 列：＋Nkosu（写真）
        ReDim Preserve GroupArray(1, k + NKosu)                     ' 列：＋Nkosu（写真）
        ReDim Preserve MeasureArray(1, k + NKosu)                   ' 列：＋Nkosu（写真）
        ReDim Preserve LeadArray(1, k + NKosu)                      ' 列：＋Nkosu（写真）
        ReDim Preserve AddLineArray(1, k + NKosu)                   ' 列：＋Nkosu（写真）
        ' These one-dimensional per-picture arrays are grown to the same bound, so an index that
        ' is valid for a count column is valid here too.
        ReDim Preserve MamezuShowArray(k + NKosu)
        ReDim Preserve MamezuPicArray(k + NKosu)
        ReDim Preserve MamezuSizeArray(k + NKosu)
        ReDim Preserve m_AlbumThumbBitmap(k + NKosu)
        ' Size-rate data is grown through SetPreservePicSizeRateArray rather than directly.
        ' m_AlbumPicInfo is not resized in this method, so its bound can trail the others, which
        ' is why SubPseudAddAlbumObjectByPic checks it before use.
        SetPreservePicSizeRateArray(k + NKosu)

        ' Both rows are blanked here, whereas SubPseudAddAlbumObjectByPic touches one row per
        ' call.
        For i = 0 To 1   'WF1.38用
            ' Only the new columns k + 1 to k + NKosu are set. With NKosu = 0 this loop and the
            ' one below run zero times and the arrays keep their size.
            For j = (k + 1) To (k + NKosu)
                YokoTextBoxArray(i, j) = 0
                TateTextBoxArray(i, j) = 0
                ArrowArray(i, j) = 0
                EllipseArray(i, j) = 0
                RectArray(i, j) = 0
                LineArray(i, j) = 0
                BracketsArray(i, j) = 0
                CurlyBraceArray(i, j) = 0
                LeftBracketArray(i, j) = 0
                ClipPicArray(i, j) = 0
                LineBalloonArray(i, j) = 0
                PolygonArray(i, j) = 0
                PoleArray(i, j) = 0
                GroupArray(i, j) = 0
                MeasureArray(i, j) = 0
                LeadArray(i, j) = 0
                AddLineArray(i, j) = 0
            Next j
        Next i

        ' Per-picture items without a row index are initialized once per new column. Strings get
        ' String.Empty rather than the Nothing that ReDim leaves, and the size is set explicitly
        ' to MM_Large instead of being left at the enum's default value.
        For j = (k + 1) To (k + NKosu)
            m_AlbumThumbBitmap(j).hBitmap = 0
            m_AlbumThumbBitmap(j).strFileName = String.Empty
            MamezuShowArray(j) = False
            MamezuPicArray(j) = String.Empty
            MamezuSizeArray(j) = EnumMamezuSize.MM_Large
        Next j

    End Sub

    'ページが追加されたら、後ろのページの配列をずらして追加ページを初期化
    '#### 080305 Viewer Permutation onSelectChangeに対応
    Sub SubPseudAddAlbumObjectByPic(ByVal Index As Integer, _
                                    ByVal NStart As Integer, _
                                    ByVal NKosu As Integer)
        ' With On Error Resume Next, a failing statement is skipped and the next one runs. If an
        ' Item lookup below fails, TmpAlbumObject keeps the Nothing it was reset to after the
        ' previous move, so the Is Nothing test skips the Remove and Add for that key.
        On Error Resume Next

        Dim MaxArray As Integer
        Dim nObject As Integer
        Dim i As Integer
        Dim CntPic As Integer
        Dim TmpAlbumObject As Object

        ' MaxArray is the last picture column, and the shift walks down from it. Walking down
        ' matters because each destination CntPic lies NKosu above its source: going from the top
        ' reads each source before it is overwritten and frees each old key before a lower
        ' picture's objects move into it. For example, with MaxArray = 10, NStart = 3 and NKosu =
        ' 2, columns 8 down to 4 are copied to 10 down to 6, and columns 4 and 5 become the gap.
        MaxArray = GetUbound(YokoTextBoxArray, 1)

        '#### 080305 Viewer Permutation onSelectChangeに対応
        '後ろのページへずらす
        For CntPic = MaxArray To NStart + NKosu + 1 Step -1

            ' Row 0 also carries each picture's thumbnail, size rate, alignment and picture info,
            ' while any other Index carries the mamezu settings instead. These per-picture values
            ' therefore move only with the row being shifted, and the other row and its
            ' collections are untouched by this call.
            If Index = 0 Then
                m_AlbumThumbBitmap(CntPic) = m_AlbumThumbBitmap(CntPic - NKosu)
                ' The bound check and the non-negative source check skip pictures beyond
                ' m_PicSizeRates. m_PicAlignH and m_PicAlignV are indexed under the same check, so
                ' they have to be at least as long as m_PicSizeRates.
                If CntPic <= GetUbound(m_PicSizeRates, 0) And CntPic - NKosu >= 0 Then
                    m_PicSizeRates(CntPic) = m_PicSizeRates(CntPic - NKosu)
                    m_PicAlignH(CntPic) = m_PicAlignH(CntPic - NKosu)
                    m_PicAlignV(CntPic) = m_PicAlignV(CntPic - NKosu)
                End If
                ' m_AlbumPicInfo has its own bound test because ExtendArray does not resize it.
                If CntPic <= GetUbound(m_AlbumPicInfo, 0) And CntPic - NKosu >= 0 Then
                    m_AlbumPicInfo(CntPic) = m_AlbumPicInfo(CntPic - NKosu)
                End If
            Else
                ' The mamezu flag, picture and size have no row dimension, so for a non-zero Index
                ' they follow this row's shift column by column.
                MamezuShowArray(CntPic) = MamezuShowArray(CntPic - NKosu)
                MamezuPicArray(CntPic) = MamezuPicArray(CntPic - NKosu)
                MamezuSizeArray(CntPic) = MamezuSizeArray(CntPic - NKosu)
            End If

            'YokoTextBoxArray
            nObject = YokoTextBoxArray(Index, CntPic - NKosu)
            ' nObject is the source picture's count of this kind. Objects 1 to nObject are looked
            ' up under key (source - 1) * ObjectNumPerPic + i and re-added under (destination - 1)
            ' * ObjectNumPerPic + i. Taking ObjectNumPerPic as 100 for illustration, object 2 of
            ' picture 4 moving to picture 6 goes from key 302 to key 502.
            For i = 1 To nObject
                TmpAlbumObject = m_colYokoTextBox(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                ' A missing object is skipped rather than re-added, but the count is still copied
                ' below, so a hole in the source numbering stays a hole at the destination.
                If TmpAlbumObject Is Nothing = False Then
                    m_colYokoTextBox(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    ' Remove runs before Add, and keys are freed from the top picture down, so the
                    ' destination key no longer holds an object that has yet to move.
                    m_colYokoTextBox(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            ' The destination count is overwritten while the source count is left as it is. A
            ' later iteration overwrites that source unless it lies in the gap, and the gap is
            ' cleared in the second loop.
            YokoTextBoxArray(Index, CntPic) = nObject

            'LineBalloonArray
            nObject = LineBalloonArray(Index, CntPic - NKosu)
            ' Each object kind has its own count array and collection per row, so the blocks below
            ' repeat the same move independently and their order does not matter.
            For i = 1 To nObject
                TmpAlbumObject = m_colLineBalloon(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colLineBalloon(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colLineBalloon(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            LineBalloonArray(Index, CntPic) = nObject

            'TateTextBoxArray
            nObject = TateTextBoxArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colTateTextBox(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colTateTextBox(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colTateTextBox(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            TateTextBoxArray(Index, CntPic) = nObject

            'ArrowArray
            nObject = ArrowArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colArrow(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colArrow(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colArrow(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            ArrowArray(Index, CntPic) = nObject

            'EllipseArray
            nObject = EllipseArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colEllipse(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colEllipse(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colEllipse(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            EllipseArray(Index, CntPic) = nObject

            'RectArray
            nObject = RectArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colRect(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colRect(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colRect(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            RectArray(Index, CntPic) = nObject

            'LineArray
            nObject = LineArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colLine(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colLine(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colLine(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            LineArray(Index, CntPic) = nObject

            'BracketsArray
            nObject = BracketsArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colBrackets(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colBrackets(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colBrackets(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            BracketsArray(Index, CntPic) = nObject

            'CurlyBraceArray
            nObject = CurlyBraceArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colCurlyBrace(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colCurlyBrace(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colCurlyBrace(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            CurlyBraceArray(Index, CntPic) = nObject

            'LeftBracketArray
            nObject = LeftBracketArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colLeftBracket(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colLeftBracket(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colLeftBracket(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            LeftBracketArray(Index, CntPic) = nObject

            'ClipPicArray
            nObject = ClipPicArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colClipPic(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colClipPic(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colClipPic(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            ClipPicArray(Index, CntPic) = nObject

            'PolygonArray
            nObject = PolygonArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colPolygon(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colPolygon(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colPolygon(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            PolygonArray(Index, CntPic) = nObject

            'PoleArray
            nObject = PoleArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colPole(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colPole(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colPole(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            PoleArray(Index, CntPic) = nObject

            'GroupArray
            nObject = GroupArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colGroup(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colGroup(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colGroup(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            GroupArray(Index, CntPic) = nObject

            'MeasureArray
            nObject = MeasureArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colMeasure(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colMeasure(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colMeasure(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            MeasureArray(Index, CntPic) = nObject

            'LeadArray
            nObject = LeadArray(Index, CntPic - NKosu)
            For i = 1 To nObject
                TmpAlbumObject = m_colLead(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colLead(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colLead(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If
            Next i
            LeadArray(Index, CntPic) = nObject

            'AddLineArray
            nObject = AddLineArray(Index, CntPic - NKosu)
            ' AddLineArray is the last kind moved. A new kind added to these tables needs its own
            ' block here, in the gap initialization below and in ExtendArray; otherwise its
            ' objects keep their old keys.
            For i = 1 To nObject
                TmpAlbumObject = m_colAddLine(Index).Item(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                If TmpAlbumObject Is Nothing = False Then
                    m_colAddLine(Index).Remove(CStr((CntPic - NKosu - 1) * ObjectNumPerPic + i))
                    m_colAddLine(Index).Add(CStr((CntPic - 1) * ObjectNumPerPic + i), TmpAlbumObject)
                    TmpAlbumObject = Nothing
                End If

            Next i
            ' After this final kind, destination picture CntPic is complete and the loop moves on
            ' to the next lower picture.
            AddLineArray(Index, CntPic) = nObject

        Next CntPic

        '#### 080305 Viewer Permutation onSelectChangeに対応
        '追加したページを初期化
        For CntPic = NStart + 1 To NStart + NKosu

            ' The gap is columns NStart + 1 to NStart + NKosu, which are exactly the sources the
            ' shift left holding old values, and they are reset for row Index only. Their
            ' collection keys were already freed by the moves above, so zero counts leave no
            ' objects attached to the new pictures.
            If Index = 0 Then
                m_AlbumThumbBitmap(CntPic).hBitmap = 0
                m_AlbumThumbBitmap(CntPic).strFileName = String.Empty
                ' New pictures start at size rate mm_Rate1 with centered horizontal and vertical
                ' alignment, provided the arrays reach that column.
                If CntPic >= 0 And CntPic <= GetUbound(m_PicSizeRates, 0) Then
                    m_PicSizeRates(CntPic) = cPicSizeRate.EnumPicSizeRate.mm_Rate1
                    m_PicAlignH(CntPic) = mObjectCommon.nAlignH.mm_Center
                    m_PicAlignV(CntPic) = mObjectCommon.nAlignV.mm_vCenter
                End If
                ' Picture info for the column is reset through cAlbum1.ResetAlbumPicInfo rather
                ' than being assigned here.
                If CntPic >= 0 And CntPic <= GetUbound(m_AlbumPicInfo, 0) Then
                    Call cAlbum1.ResetAlbumPicInfo(CntPic)
                End If
            End If

            'YokoTextBoxArray
            YokoTextBoxArray(Index, CntPic) = 0

            'TateTextBoxArray
            TateTextBoxArray(Index, CntPic) = 0

            'ArrowArray
            ArrowArray(Index, CntPic) = 0

            'EllipseArray
            EllipseArray(Index, CntPic) = 0

            'RectArray
            RectArray(Index, CntPic) = 0

            'LineArray
            LineArray(Index, CntPic) = 0

            'BracketsArray
            BracketsArray(Index, CntPic) = 0

            'CurlyBraceArray
            CurlyBraceArray(Index, CntPic) = 0

            'LeftBracketArray
            LeftBracketArray(Index, CntPic) = 0

            'ClipPicArray
            ClipPicArray(Index, CntPic) = 0

            'LineBalloonArray
            LineBalloonArray(Index, CntPic) = 0

            'PolygonArray
            PolygonArray(Index, CntPic) = 0

            'PoleArray
            PoleArray(Index, CntPic) = 0

            'GroupArray
            GroupArray(Index, CntPic) = 0

            'MeasureArray
            MeasureArray(Index, CntPic) = 0

            'LeadArray
            LeadArray(Index, CntPic) = 0

            'AddLineArray
            AddLineArray(Index, CntPic) = 0

            ' Row 1 gets the same mamezu defaults that ExtendArray gives new columns: hidden, no
            ' picture and size MM_Large.
            If Index = 1 Then
                MamezuShowArray(CntPic) = False
                MamezuPicArray(CntPic) = String.Empty
                MamezuSizeArray(CntPic) = EnumMamezuSize.MM_Large
            End If

        Next CntPic

    End Sub


End Module
