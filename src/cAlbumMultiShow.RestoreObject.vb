' Copies the album drawing objects held in cAlbumObjectDraw, and their per-picture counts held in
' cAlbumObjectArray, into work storage for the tab given by tmpTabIndex. RestoreObject runs in
' three passes over sets j = 0 and j = 1. The first empties or creates the seventeen per-kind
' Hashtables, the second reallocates the matching per-kind count arrays, and the third refills
' both from the source. Every kind is sized by the bound taken from YokoTextBoxArray. Keys use the
' same string scheme in source and copy, so the tab's stored objects line up with their counts.
' Runtime errors after setup are suppressed by On Error Resume Next.
Partial Module cAlbumMultiShow

    '----------------------------------------
    '退避・復旧処理
    '----------------------------------------
#Region "退避・復旧処理"

    '----------------------------------------
    '描画エレメントのデータ退避用変数
    '----------------------------------------

    '描画物の配列のデータ


    '----------------------------------------
    'アルバム用描画物オブジェクト（オブジェクトのワークコレクション）復旧処理
    '----------------------------------------
    Public Sub RestoreObject(ByVal tmpTabIndex As Integer)
        ' In the clearing pass j and in the ReDim pass i only select set 0 or 1. In the restore
        ' pass j is the set and i is the picture number.
        Dim i, j As Integer '[Add 2008/09/26]
        ' Number of objects of one kind recorded for picture i in set j; it decides how many keys
        ' are copied for that picture.
        Dim wkCount As Integer
        ' Holds one object between its lookup in cAlbumObjectDraw and its Add into the tab's
        ' Hashtable.
        Dim wkobj As Object
        ' Position of an object inside its picture's key block, running from 0 to wkCount − 1.
        Dim counter As Integer

        'ワークコレクションの初期化
        'コレクションの中のコレクションのカウントは初期化時０
        'しかし、内部バッファは前表示分を保持しているため
        '新規に初期化しないと余分な描画物を再表示してしまう
        '２点目の注意点
        Dim m_YokoTextBoxArrayUbound As Integer      '[Add 2008/09/26]
        ' The bound is read from YokoTextBoxArray only. Both later passes apply it to every kind:
        ' the ReDim pass sizes each count array with it, and the restore pass reads each source
        ' count array up to it. All source arrays are therefore expected to share this bound. It
        ' is taken before On Error Resume Next, so an error raised by GetUbound still reaches the
        ' caller.
        m_YokoTextBoxArrayUbound = cDrawPicture.GetUbound(cAlbumObjectArray.YokoTextBoxArray, 1)     '[Add 2008/09/26]
        'エラー時にバイパスする(Ubound = -1が発生するため）
        On Error Resume Next
        ' From On Error Resume Next to the end of the Sub, a failing statement is skipped and
        ' execution continues with the next one. A bound of −1 passes without error: ReDim x(−1)
        ' makes a zero-length array and For i = 1 To −1 runs zero times. The tab then ends up with
        ' empty Hashtables and empty count arrays.
        For j = 0 To 1                                      '[Add 2008/09/26]
            ' Each Hashtable is created on first use and cleared on later calls. Clearing is
            ' needed because the restore pass only adds keys, so entries from an earlier fill
            ' would otherwise be drawn again. Adding a key that already exists makes Hashtable.Add
            ' throw; under Resume Next that Add would be skipped and the stale object kept.
            If tempAlbumcolYokoTextBox(tmpTabIndex)(j) Is Nothing Then
                ' If the outer tempAlbumcolYokoTextBox(tmpTabIndex) entry is itself Nothing, this
                ' statement fails and is skipped, and that kind gets nothing restored for this
                ' tab.
                tempAlbumcolYokoTextBox(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                ' Clear empties the existing instance rather than replacing it, so the Hashtable
                ' at this position stays the same object across calls.
                tempAlbumcolYokoTextBox(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolTateTextBox(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolTateTextBox(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolTateTextBox(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolArrow(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolArrow(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolArrow(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolEllipse(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolEllipse(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolEllipse(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolRect(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolRect(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolRect(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolLine(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolLine(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolLine(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolBrackets(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolBrackets(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolBrackets(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolCurlyBrace(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolCurlyBrace(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolCurlyBrace(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolLeftBracket(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolLeftBracket(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolLeftBracket(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolClipPic(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolClipPic(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolClipPic(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolLineBalloon(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolLineBalloon(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolLineBalloon(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolPolygon(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolPolygon(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolPolygon(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolPole(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolPole(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolPole(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolGroup(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolGroup(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolGroup(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolMeasure(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolMeasure(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolMeasure(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolLead(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolLead(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolLead(tmpTabIndex)(j).Clear()
            End If
            ' AddLine is the last kind. A new kind needs a block here, a ReDim line and a copy
            ' block below; without all three its Hashtable and its counts fall out of step.
            If tempAlbumcolAddLine(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolAddLine(tmpTabIndex)(j) = New System.Collections.Hashtable()
            Else
                tempAlbumcolAddLine(tmpTabIndex)(j).Clear()
            End If

            '2008/09/26 Upd Start
            Next j

            ' ReDim without Preserve discards the previous counts and gives
            ' m_YokoTextBoxArrayUbound + 1 elements at their default value. Element 0 is never
            ' written by the restore pass, because pictures are numbered from 1.
            For i = 0 To 1
                '描画物の配列のリドゥー

                'YokoTextBoxArray()
                ReDim tempAlbumYokoTextBoxArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound
                'TateTextBoxArray()
                ReDim tempAlbumTateTextBoxArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound
                'ArrowArray()
                ReDim tempAlbumArrowArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound
                'EllipseArray()
                ReDim tempAlbumEllipseArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound
                'RectArray()
                ReDim tempAlbumRectArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound
                'LineArray()
                ReDim tempAlbumLineArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound
                'BracketsArray()
                ReDim tempAlbumBracketsArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound
                'CurlyBraceArray()
                ReDim tempAlbumCurlyBraceArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound
                'LeftBracketArray()
                ReDim tempAlbumLeftBracketArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound

                ' ClipPic and the kinds after it have no label comment but follow the same rule:
                ' one count slot per picture, with the bound shared with YokoTextBoxArray.
                ReDim tempAlbumClipPicArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound

                ReDim tempAlbumLineBalloonArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound

                ReDim tempAlbumPolygonArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound

                ReDim tempAlbumPoleArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound

                ReDim tempAlbumGroupArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound

                ReDim tempAlbumMeasureArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound

                ReDim tempAlbumLeadArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)      '2008/09/26 Upd Add m_YokoTextBoxArrayUbound

                ' After this ReDim, all seventeen count arrays for both sets of the tab have the
                ' same length.
                ReDim tempAlbumAddLineArray(tmpTabIndex)(i)(m_YokoTextBoxArrayUbound)           '2008/09/26 Upd Add m_YokoTextBoxArrayUbound
            Next i

            'データ復元処理
            For j = 0 To 1                                     '[Add 2008/09/26]
                ' Pictures start at 1. Index i is both the second index of the cAlbumObjectArray
                ' count arrays and the slot written in the tab's count arrays, so the two stay
                ' aligned.
                For i = 1 To m_YokoTextBoxArrayUbound          '2008/09/26 Upd Add m_YokoTextBoxArrayUbound
                    ' The count for picture i decides how many consecutive keys are fetched from
                    ' that picture's block.
                    wkCount = cAlbumObjectArray.YokoTextBoxArray(j, i)                         '[Add 2008/09/26]
                    ' The count is stored before any object is copied. It is therefore kept even
                    ' when a lookup or Add below is skipped by an error.
                    tempAlbumYokoTextBoxArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    ' A count of 0 or less makes this loop run zero times, so only the count is
                    ' recorded for that picture.
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        ' Keys are strings built as (i − 1) × ObjectNumPerPic + counter + 1, which
                        ' gives each picture its own block. For example, if ObjectNumPerPic were
                        ' 10, picture i = 3 with wkCount = 2 reads keys "21" and "22". Blocks stay
                        ' distinct only while each count is at most ObjectNumPerPic.
                        wkobj = cAlbumObjectDraw.m_colYokoTextBox(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        ' The same key string is used in the tab's Hashtable, so the copy is keyed
                        ' exactly like the source collection.
                        tempAlbumcolYokoTextBox(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        ' Resetting wkobj matters under On Error Resume Next. If the next lookup
                        ' fails, its assignment is skipped and wkobj stays Nothing, so Add stores
                        ' Nothing under that key instead of the previous object under a new key.
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    ' LineBalloon comes second here, out of the order used by the clearing and
                    ' ReDim passes. Each block reads and writes only its own kind's count array
                    ' and Hashtable, so the order of the blocks does not change the result.
                    wkCount = cAlbumObjectArray.LineBalloonArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumLineBalloonArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colLineBalloon(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolLineBalloon(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    ' Each following block repeats the same three steps for its kind: read the
                    ' count, store it for the tab, then copy that many keyed objects.
                    wkCount = cAlbumObjectArray.TateTextBoxArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumTateTextBoxArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colTateTextBox(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolTateTextBox(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    ' Arrow keys can equal keys used by YokoTextBox or TateTextBox. Keys only have
                    ' to be unique within one kind's Hashtable for one set, because each kind has
                    ' its own table.
                    wkCount = cAlbumObjectArray.ArrowArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumArrowArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colArrow(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))       '[Add 2008/09/26]
                        tempAlbumcolArrow(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    wkCount = cAlbumObjectArray.EllipseArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumEllipseArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colEllipse(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolEllipse(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    wkCount = cAlbumObjectArray.RectArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumRectArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colRect(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolRect(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    wkCount = cAlbumObjectArray.LineArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumLineArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colLine(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolLine(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    wkCount = cAlbumObjectArray.BracketsArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumBracketsArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colBrackets(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolBrackets(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    wkCount = cAlbumObjectArray.CurlyBraceArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumCurlyBraceArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colCurlyBrace(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolCurlyBrace(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    wkCount = cAlbumObjectArray.LeftBracketArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumLeftBracketArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colLeftBracket(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolLeftBracket(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    ' Each ClipPic entry is copied as the object stored in m_colClipPic under that
                    ' key; nothing here changes the item itself.
                    wkCount = cAlbumObjectArray.ClipPicArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumClipPicArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colClipPic(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolClipPic(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    wkCount = cAlbumObjectArray.PolygonArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumPolygonArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colPolygon(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolPolygon(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    wkCount = cAlbumObjectArray.PoleArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumPoleArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colPole(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolPole(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    ' Group entries get no special handling. They are copied one key at a time
                    ' like every other kind, using the count in GroupArray.
                    wkCount = cAlbumObjectArray.GroupArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumGroupArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colGroup(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolGroup(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    wkCount = cAlbumObjectArray.MeasureArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumMeasureArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colMeasure(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolMeasure(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    ' Lead uses the same picture block scheme, so its keys for picture i also
                    ' start at (i − 1) × ObjectNumPerPic + 1.
                    wkCount = cAlbumObjectArray.LeadArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumLeadArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colLead(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        tempAlbumcolLead(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]

                    ' AddLine ends the pass. Once both sets and all pictures are done, the tab's
                    ' count arrays and Hashtables reflect cAlbumObjectArray and cAlbumObjectDraw
                    ' for pictures 1 to m_YokoTextBoxArrayUbound.
                    wkCount = cAlbumObjectArray.AddLineArray(j, i)                         '[Add 2008/09/26]
                    tempAlbumAddLineArray(tmpTabIndex)(j)(i) = wkCount          '[Add 2008/09/26]
                    For counter = 0 To wkCount - 1                   '[Add 2008/09/26]
                        wkobj = cAlbumObjectDraw.m_colAddLine(j)(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1))        '[Add 2008/09/26]
                        ' As in every block, a failed Add here is skipped silently, and the loop
                        ' moves on to the next key.
                        tempAlbumcolAddLine(tmpTabIndex)(j).Add(CStr((i - 1) * cAlbumObjectArray.ObjectNumPerPic + counter + 1), wkobj)
                        wkobj = Nothing                           '[Add 2008/09/26]
                    Next counter                                     '[Add 2008/09/26]
                Next i
            Next j
            '2008/09/26 Upd End
        End Sub
#End Region

End Module
