' Keeps per-picture drawing data for album pages and target-diagram pages in step when a range of
' pictures is deleted, or when later pictures shift to open a gap. Each picture slot i owns string
' keys in seventeen object collections of cAlbumObjectDraw, chosen by Index. The keys run from
' (i-1)*ObjectNumPerPic+1 up to the slot's count, and two-dimensional count arrays such as
' YokoTextBoxArray(Index, i) record each count. SubDeleteAlbumObject removes a range's objects and
' resets its picture or diagram data. SubPseudAddMoveAlbumObjectByPic re-keys objects from slot
' i-NKosu to slot i, then blanks the opened slots. Each collection and its count array are changed
' together, since the counts are the only record of which keys a slot holds.
Option Strict Off
Option Explicit On

Partial Module cAlbumObjectArray



    ''' <summary>
    ''' Clears slots startNum through endNum in the set chosen by Index. For a target-diagram set,
    ''' the diagram files are first deleted in one call for the whole range. Then each slot has its
    ''' picture or diagram data reset. Every drawing object it owns is removed from its collection,
    ''' and each count is set to zero so later moves and redraws treat the slot as empty. If endNum
    ''' is below startNum, the loop does nothing, but DeleteMamezuFile is still called.
    ''' </summary>
    Public Sub SubDeleteAlbumObject(ByVal Index As Integer, ByVal startNum As Integer, ByVal endNum As Integer)

        ' i walks the picture slots, j is the 1-based object number within a slot, and wNum holds
        ' that slot's count for one object kind while its keys are removed.
        Dim i, j As Integer, wNum As Integer
        Dim wHandleLong As Integer


        '画面上の写真、目標図を削除
        If Index = cAlbumObject.MamezuIndex Then  '目標図だったら
            ' Runs only for the target-diagram set; the in-memory diagram fields of each slot are
            ' cleared inside the loop below.
            Call cAlbumMamezuDraw.DeleteMamezuFile(startNum, endNum)
        End If

        For i = startNum To endNum
            ' Any Index other than AlbumIndex reaches the Else branch, so the diagram arrays are
            ' reset for such an Index as well, not only for MamezuIndex.
            If Index = cAlbumObject.AlbumIndex Then  '目標図以外だったら
                With m_AlbumThumbBitmap(i)

                    '写真のサムネールの領域を開放
                    wHandleLong = .hBitmap
                    ' A nonzero handle means a GDI bitmap is still held. DeleteObject releases it,
                    ' and the field is zeroed so no later path releases the same handle again. A
                    ' zero handle is skipped.
                    If CBool(wHandleLong) Then
                        DeleteObject(wHandleLong)
                        .hBitmap = 0
                    End If
                    ' Clearing the file name with the handle leaves the thumbnail entry fully
                    ' empty rather than naming a file with no bitmap.
                    .strFileName = String.Empty

                    ''写真の変倍率、アライメントをセット
                    m_PicSizeRates(i) = EnumPicSizeRate.mm_Rate1
                    m_PicAlignH(i) = nAlignH.mm_Center
                    m_PicAlignV(i) = nAlignV.mm_vCenter

                    ' Together with the size-rate and alignment defaults above, this leaves slot i
                    ' in the same state SubPseudAddMoveAlbumObjectByPic gives an opened slot.
                    ResetAlbumPicInfo(i)
                End With


            Else
                '目標図データを削除
                MamezuShowArray(i) = False
                ' These diagram defaults match the ones SubPseudAddMoveAlbumObjectByPic writes
                ' into opened slots.
                MamezuPicArray(i) = String.Empty
                MamezuSizeArray(i) = EnumMamezuSize.MM_Large

            End If

            ' Objects of slot i are keyed by the string of (i-1)*ObjectNumPerPic + j, for j = 1 to
            ' the slot's count. With ObjectNumPerPic = N, a slot 3 holding two horizontal text
            ' boxes uses keys 2N+1 and 2N+2. Keys of different slots stay apart only while no
            ' count exceeds N. A count of zero skips the loop.
            wNum = YokoTextBoxArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colYokoTextBox(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            ' Zeroing the count after removal keeps the count array in step with the collection.
            ' The same remove-then-zero pattern repeats for each object kind below.
            YokoTextBoxArray(Index, i) = 0

            wNum = LineBalloonArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colLineBalloon(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            LineBalloonArray(Index, i) = 0

            wNum = TateTextBoxArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colTateTextBox(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            TateTextBoxArray(Index, i) = 0

            wNum = ArrowArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colArrow(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            ArrowArray(Index, i) = 0

            wNum = EllipseArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colEllipse(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            EllipseArray(Index, i) = 0

            wNum = RectArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colRect(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            RectArray(Index, i) = 0

            wNum = LineArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colLine(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            LineArray(Index, i) = 0

            wNum = BracketsArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colBrackets(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            BracketsArray(Index, i) = 0

            wNum = CurlyBraceArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colCurlyBrace(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            CurlyBraceArray(Index, i) = 0

            wNum = LeftBracketArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colLeftBracket(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            LeftBracketArray(Index, i) = 0

            wNum = ClipPicArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colClipPic(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            ClipPicArray(Index, i) = 0

            wNum = PolygonArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colPolygon(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            PolygonArray(Index, i) = 0

            wNum = PoleArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colPole(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            PoleArray(Index, i) = 0

            wNum = GroupArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colGroup(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            GroupArray(Index, i) = 0

            wNum = MeasureArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colMeasure(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            MeasureArray(Index, i) = 0

            wNum = LeadArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colLead(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            LeadArray(Index, i) = 0

            ' AddLine is the last of the seventeen kinds. Once it is cleared, slot i holds no keys
            ' in any collection for this Index.
            wNum = AddLineArray(Index, i)
            For j = 1 To wNum
                cAlbumObjectDraw.m_colAddLine(Index).Remove((((i - 1) * ObjectNumPerPic) + j) _
                                            .ToString)  'Staticオブジェクトを削除
            Next
            AddLineArray(Index, i) = 0

        Next

    End Sub

    ''' <summary>
    ''' Opens NKosu empty slots after NStart. It moves slots NStart+1 through NEnd-NKosu up by
    ''' NKosu, then blanks NStart+1 through NStart+NKosu. Example: NStart=2, NKosu=3, NEnd=10. i
    ''' runs from 10 down to 6 and reads slots 7 down to 3, so old slots 3..7 land in 6..10 and
    ''' slots 3..5 are blanked afterwards. Data that sat in slots NEnd-NKosu+1 to NEnd is replaced
    ''' by the moved data.
    ''' </summary>
    Public Sub SubPseudAddMoveAlbumObjectByPic(ByVal Index As Integer, ByVal NStart As Integer, ByVal NEnd As Integer, ByVal NKosu As Integer)
        '  NStartより後のオブジェクトをNKosu分後に移動

        Dim i, j As Integer, wNum As Integer
        ' Holds one drawing object while it passes from its old key to its new one. Being Object,
        ' the same variable serves all seventeen collections.
        Dim wChildItem As Object
        ' Any statement that throws, such as an Item lookup or an Add, falls through to the next
        ' statement instead of ending the shift.
        On Error Resume Next
        ' Descending order matters. Each destination at or below NEnd-NKosu was itself a source
        ' earlier in the loop, so its objects were already moved out and its keys removed before
        ' new ones arrive. Ascending order would overwrite slots before they were read.
        For i = NEnd To NStart + NKosu + 1 Step -1
            If Index = cAlbumObject.AlbumIndex Then
                '画像データを移動
                m_AlbumThumbBitmap(i) = m_AlbumThumbBitmap(i - NKosu)
                ' These three arrays change only when i is within the bound GetUbound reports for
                ' m_PicSizeRates and the source index is not negative. Otherwise slot i keeps its
                ' old rate and alignment.
                If i <= GetUbound(m_PicSizeRates, 0) And (i - NKosu) >= 0 Then
                    m_PicSizeRates(i) = m_PicSizeRates(i - NKosu)
                    m_PicAlignH(i) = m_PicAlignH(i - NKosu)
                    m_PicAlignV(i) = m_PicAlignV(i - NKosu)
                End If

                ' m_AlbumPicInfo is checked against its own bound, separately from the size-rate
                ' and alignment arrays.
                If i <= GetUbound(m_AlbumPicInfo, 0) And (i - NKosu) >= 0 Then
                    m_AlbumPicInfo(i) = m_AlbumPicInfo(i - NKosu)
                End If
            End If

            'Static オブジェクトを移動 
            wNum = YokoTextBoxArray(Index, i - NKosu)
            ' Each object of the source slot is fetched by its old key, removed, and added again
            ' under slot i's key with the same j, so object j keeps its number. Example with
            ' ObjectNumPerPic = N and NKosu = 3, moving slot 7 to slot 10: key 6N+j becomes 9N+j.
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colYokoTextBox(Index) _
                .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '横書きテキストボックス
                ' Nothing here means the lookup gave no object, either because Item returned
                ' Nothing or because it threw and the assignment was skipped. That object number
                ' is then not moved, though the count below still copies wNum.
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colYokoTextBox(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colYokoTextBox(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    ' Resetting the variable matters under On Error Resume Next. If the next Item
                    ' lookup throws, the assignment is skipped, and a leftover reference would
                    ' pass the check above and be added a second time.
                    wChildItem = Nothing
                End If
            Next
            ' The destination takes the source count. The source count is not cleared here:
            ' sources up to NStart+NKosu are zeroed by the second loop, and higher sources are
            ' overwritten when they become destinations.
            YokoTextBoxArray(Index, i) = wNum

            wNum = LineBalloonArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colLineBalloon(Index) _
                .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '吹き出し
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colLineBalloon(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colLineBalloon(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            LineBalloonArray(Index, i) = wNum

            wNum = TateTextBoxArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colTateTextBox(Index) _
                .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '縦書きテキストボックス
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colTateTextBox(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colTateTextBox(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            TateTextBoxArray(Index, i) = wNum

            wNum = ArrowArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colArrow(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '矢印
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colArrow(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colArrow(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            ArrowArray(Index, i) = wNum

            wNum = EllipseArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colEllipse(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '楕円
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colEllipse(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colEllipse(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            EllipseArray(Index, i) = wNum

            wNum = RectArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colRect(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '四角
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colRect(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colRect(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            RectArray(Index, i) = wNum

            wNum = LineArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colLine(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '線
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colLine(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colLine(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            LineArray(Index, i) = wNum

            wNum = BracketsArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colBrackets(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '括弧類
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colBrackets(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colBrackets(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            BracketsArray(Index, i) = wNum

            wNum = CurlyBraceArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colCurlyBrace(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '波括弧類
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colCurlyBrace(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colCurlyBrace(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            CurlyBraceArray(Index, i) = wNum

            wNum = LeftBracketArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colLeftBracket(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  'コーナー括弧
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colLeftBracket(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colLeftBracket(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            LeftBracketArray(Index, i) = wNum

            wNum = ClipPicArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colClipPic(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '写真類
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colClipPic(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colClipPic(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            ClipPicArray(Index, i) = wNum

            ' Diagram fields move in the same step as the objects. Their place between the ClipPic
            ' and Polygon blocks does not affect the result, since each block touches separate
            ' data.
            If Index = cAlbumObject.MamezuIndex Then
                '目標図
                MamezuShowArray(i) = MamezuShowArray(i - NKosu)
                MamezuPicArray(i) = MamezuPicArray(i - NKosu)
                MamezuSizeArray(i) = MamezuSizeArray(i - NKosu)
            End If

            wNum = PolygonArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colPolygon(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '格子
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colPolygon(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colPolygon(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            PolygonArray(Index, i) = wNum

            wNum = PoleArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colPole(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  'ハッパ二次元
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colPole(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colPole(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            PoleArray(Index, i) = wNum

            wNum = GroupArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colGroup(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  'グループ化オブジェクト
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colGroup(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colGroup(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            GroupArray(Index, i) = wNum

            wNum = MeasureArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colMeasure(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '寸法
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colMeasure(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colMeasure(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            MeasureArray(Index, i) = wNum

            wNum = LeadArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colLead(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '導線
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colLead(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colLead(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            LeadArray(Index, i) = wNum

            wNum = AddLineArray(Index, i - NKosu)
            For j = 1 To wNum
                wChildItem = cAlbumObjectDraw.m_colAddLine(Index) _
                    .Item((((i - NKosu - 1) * ObjectNumPerPic) + j).ToString)  '増し線と削除線
                If wChildItem IsNot Nothing Then
                    cAlbumObjectDraw.m_colAddLine(Index).Remove((((i - NKosu - 1) * ObjectNumPerPic) + j) _
                                                .ToString)  'Staticオブジェクトを削除
                    cAlbumObjectDraw.m_colAddLine(Index) _
                    .Add((((i - 1) * ObjectNumPerPic) + j).ToString, wChildItem)    ''Staticオブジェクトに追加
                    wChildItem = Nothing
                End If
            Next
            ' After this last kind, slot i holds every kind's objects and counts that slot i-NKosu
            ' held.
            AddLineArray(Index, i) = wNum

        Next

        ' Blanks the opened slots. For any of them in the source range, the move above already
        ' removed their keys, so only the counts and picture data are reset here and the
        ' collections are not touched.
        For i = NStart + 1 To NStart + NKosu
            If Index = cAlbumObject.AlbumIndex Then
                ' The handle is zeroed rather than passed to DeleteObject. When this slot was a
                ' source, the same handle value was given to a later slot, and releasing it would
                ' remove that slot's thumbnail.
                m_AlbumThumbBitmap(i).hBitmap = 0
                m_AlbumThumbBitmap(i).strFileName = String.Empty
                m_PicSizeRates(i) = EnumPicSizeRate.mm_Rate1
                m_PicAlignH(i) = nAlignH.mm_Center
                m_PicAlignV(i) = nAlignV.mm_vCenter

                ' These defaults match the ones SubDeleteAlbumObject writes, so an opened slot and
                ' a deleted slot end up in the same state.
                ResetAlbumPicInfo(i)
            End If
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

            ' The diagram defaults match SubDeleteAlbumObject's: show flag False, empty picture
            ' name and MM_Large size.
            If Index = cAlbumObject.MamezuIndex Then
                '目標図
                MamezuShowArray(i) = False
                MamezuPicArray(i) = String.Empty
                MamezuSizeArray(i) = EnumMamezuSize.MM_Large
            End If
        Next
    End Sub


End Module
