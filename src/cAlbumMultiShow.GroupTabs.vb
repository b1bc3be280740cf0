' Copies one album tab slot's drawing objects and per-picture counts into another slot, maps
' between tab positions and album indexes through the mP array, and sizes and relabels the tab
' headers. The copy routine relies on a paired layout: each Hashtable keys its objects by picture
' and position, and the matching count array holds how many objects each picture has. The two
' index functions are inverses over the first m_AlbumTabNum entries of mP. The tab routines use
' m_AlbumTabNum as the number of live tabs and call SetTabPageText for each of them after the
' header width changes.
Imports System.Math
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Partial Module cAlbumMultiShow

    ''' <summary>
    ''' オブジェクトのコピー cAlbumTabGroup
    ''' </summary>
    ''' <param name="SrcIndex"></param>
    ''' <param name="DestIndex"></param>
    ''' <remarks></remarks>
    Private Sub CopyAlbumGroupObject(ByVal SrcIndex As Integer, ByVal DestIndex As Integer, ByVal TotalKosu As Integer)

        ' Rebuilds tab slot DestIndex as a copy of slot SrcIndex for both halves i = 0 and 1,
        ' covering pictures 1 through TotalKosu. It runs three passes that must stay in this
        ' order. First it empties or creates the seventeen destination Hashtables, then it sizes
        ' the seventeen destination count arrays, then it copies the counts and clones the
        ' objects. Each destination entry is a new instance filled by the matching copy routine,
        ' not the source reference itself.
        Dim i As Integer
        Dim j As Integer
        ' TmpObject and SrcObject are typed Object so that one pair of variables serves every
        ' shape class below.
        Dim TmpObject As Object = Nothing
        Dim SrcObject As Object = Nothing
        ' KoNum holds the number of objects one picture has for the current shape kind, and
        ' TotalPageNum walks the zero-based position of each object within that picture.
        Dim KoNum As Integer
        Dim TotalPageNum As Integer

        Try
            'オブジェクトの領域確保
            For i = 0 To 1
                ' An existing Hashtable is cleared in place rather than replaced. Clearing before
                ' any Add matters because Hashtable.Add throws on a key that is already present,
                ' which would happen whenever a slot that already holds objects is copied into
                ' again.
                If tempAlbumcolYokoTextBox(DestIndex)(i) Is Nothing Then
                    tempAlbumcolYokoTextBox(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolYokoTextBox(DestIndex)(i).Clear()
                End If
                If tempAlbumcolTateTextBox(DestIndex)(i) Is Nothing Then
                    tempAlbumcolTateTextBox(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolTateTextBox(DestIndex)(i).Clear()
                End If
                If tempAlbumcolArrow(DestIndex)(i) Is Nothing Then
                    tempAlbumcolArrow(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolArrow(DestIndex)(i).Clear()
                End If
                If tempAlbumcolEllipse(DestIndex)(i) Is Nothing Then
                    tempAlbumcolEllipse(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolEllipse(DestIndex)(i).Clear()
                End If
                If tempAlbumcolRect(DestIndex)(i) Is Nothing Then
                    tempAlbumcolRect(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolRect(DestIndex)(i).Clear()
                End If
                If tempAlbumcolLine(DestIndex)(i) Is Nothing Then
                    tempAlbumcolLine(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolLine(DestIndex)(i).Clear()
                End If
                If tempAlbumcolBrackets(DestIndex)(i) Is Nothing Then
                    tempAlbumcolBrackets(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolBrackets(DestIndex)(i).Clear()
                End If
                If tempAlbumcolCurlyBrace(DestIndex)(i) Is Nothing Then
                    tempAlbumcolCurlyBrace(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolCurlyBrace(DestIndex)(i).Clear()
                End If
                If tempAlbumcolLeftBracket(DestIndex)(i) Is Nothing Then
                    tempAlbumcolLeftBracket(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolLeftBracket(DestIndex)(i).Clear()
                End If
                If tempAlbumcolClipPic(DestIndex)(i) Is Nothing Then
                    tempAlbumcolClipPic(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolClipPic(DestIndex)(i).Clear()
                End If
                If tempAlbumcolLineBalloon(DestIndex)(i) Is Nothing Then
                    tempAlbumcolLineBalloon(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolLineBalloon(DestIndex)(i).Clear()
                End If
                If tempAlbumcolPolygon(DestIndex)(i) Is Nothing Then
                    tempAlbumcolPolygon(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolPolygon(DestIndex)(i).Clear()
                End If
                If tempAlbumcolPole(DestIndex)(i) Is Nothing Then
                    tempAlbumcolPole(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolPole(DestIndex)(i).Clear()
                End If
                If tempAlbumcolGroup(DestIndex)(i) Is Nothing Then
                    tempAlbumcolGroup(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolGroup(DestIndex)(i).Clear()
                End If
                If tempAlbumcolMeasure(DestIndex)(i) Is Nothing Then
                    tempAlbumcolMeasure(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolMeasure(DestIndex)(i).Clear()
                End If
                If tempAlbumcolLead(DestIndex)(i) Is Nothing Then
                    tempAlbumcolLead(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolLead(DestIndex)(i).Clear()
                End If
                If tempAlbumcolAddLine(DestIndex)(i) Is Nothing Then
                    tempAlbumcolAddLine(DestIndex)(i) = New Hashtable
                Else
                    tempAlbumcolAddLine(DestIndex)(i).Clear()
                End If
            Next i
            '個数配列の領域確保
            For i = 0 To 1
                ' ReDim Preserve with upper bound TotalKosu gives indexes 0 to TotalKosu, so
                ' TotalKosu = 5 yields six elements and pictures 1 to 5 sit at their own index.
                ' Indexes 1 to TotalKosu are overwritten below, so only element 0 keeps its
                ' preserved old value. Elements past the new bound are dropped when the array
                ' shrinks.
                ReDim Preserve tempAlbumYokoTextBoxArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumTateTextBoxArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumArrowArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumEllipseArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumRectArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumLineArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumBracketsArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumCurlyBraceArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumLeftBracketArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumClipPicArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumLineBalloonArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumPolygonArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumPoleArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumGroupArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumMeasureArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumLeadArray(DestIndex)(i)(TotalKosu)
                ReDim Preserve tempAlbumAddLineArray(DestIndex)(i)(TotalKosu)
            Next i
            'オブジェクトをコピー
            For i = 0 To 1
                ' Picture numbers start at 1, so every source count array must have at least
                ' TotalKosu + 1 elements. A shorter array raises an exception that lands in the
                ' Catch after part of the copy is already done.
                For j = 1 To TotalKosu
                    'テキストボックス（横）
                    KoNum = tempAlbumYokoTextBoxArray(SrcIndex)(i)(j)
                    ' Writing the count before the objects means the destination count agrees with
                    ' the entries added below unless a clone throws midway.
                    tempAlbumYokoTextBoxArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        ' Keys are the string form of (j - 1) * cAlbumObjectArray.ObjectNumPerPic
                        ' + TotalPageNum + 1, so each picture owns a block of ObjectNumPerPic
                        ' consecutive keys. If ObjectNumPerPic were 100, the second object of
                        ' picture 3 (j = 3, TotalPageNum = 1) would be read and stored under
                        ' "202". A missing source key makes the Hashtable indexer return Nothing,
                        ' which is then passed to the copy routine.
                        SrcObject = tempAlbumcolYokoTextBox(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cTextBox
                        cTextBoxCopy(SrcObject, TmpObject)
                        tempAlbumcolYokoTextBox(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        ' Both variables are reset so that no reference to the source or the new
                        ' object is held into the next iteration.
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    '吹き出し線
                    KoNum = tempAlbumLineBalloonArray(SrcIndex)(i)(j)
                    tempAlbumLineBalloonArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolLineBalloon(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cLineBalloon
                        cLineBalloonCopy(SrcObject, TmpObject)
                        tempAlbumcolLineBalloon(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    'テキストボックス（縦）
                    KoNum = tempAlbumTateTextBoxArray(SrcIndex)(i)(j)
                    tempAlbumTateTextBoxArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolTateTextBox(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cTextBox
                        cTextBoxCopy(SrcObject, TmpObject)
                        tempAlbumcolTateTextBox(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    '矢印線
                    KoNum = tempAlbumArrowArray(SrcIndex)(i)(j)
                    tempAlbumArrowArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolArrow(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        ' Arrows are cloned as cLine with cLineCopy, the same class and routine
                        ' used for straight lines and added lines.
                        TmpObject = New cLine
                        cLineCopy(SrcObject, TmpObject)
                        tempAlbumcolArrow(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    '楕円
                    KoNum = tempAlbumEllipseArray(SrcIndex)(i)(j)
                    tempAlbumEllipseArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolEllipse(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cEllipse
                        cEllipseCopy(SrcObject, TmpObject)
                        tempAlbumcolEllipse(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    '四角形
                    KoNum = tempAlbumRectArray(SrcIndex)(i)(j)
                    tempAlbumRectArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolRect(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cRect
                        cRectCopy(SrcObject, TmpObject)
                        tempAlbumcolRect(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    '直線
                    KoNum = tempAlbumLineArray(SrcIndex)(i)(j)
                    tempAlbumLineArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolLine(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cLine
                        cLineCopy(SrcObject, TmpObject)
                        tempAlbumcolLine(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing
                    Next
                    'コーナーブラケット
                    KoNum = tempAlbumBracketsArray(SrcIndex)(i)(j)
                    tempAlbumBracketsArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolBrackets(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        ' Corner brackets, curly braces and square brackets are all cloned as
                        ' cRect through cRectCopy, like plain rectangles.
                        TmpObject = New cRect
                        cRectCopy(SrcObject, TmpObject)
                        tempAlbumcolBrackets(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    'カーリーブレス
                    KoNum = tempAlbumCurlyBraceArray(SrcIndex)(i)(j)
                    tempAlbumCurlyBraceArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolCurlyBrace(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cRect
                        cRectCopy(SrcObject, TmpObject)
                        tempAlbumcolCurlyBrace(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    '角型ブラケット
                    KoNum = tempAlbumLeftBracketArray(SrcIndex)(i)(j)
                    tempAlbumLeftBracketArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolLeftBracket(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cRect
                        cRectCopy(SrcObject, TmpObject)
                        tempAlbumcolLeftBracket(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    'クリップアート
                    KoNum = tempAlbumClipPicArray(SrcIndex)(i)(j)
                    tempAlbumClipPicArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolClipPic(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cClipPic
                        cClipPicCopy(SrcObject, TmpObject)
                        tempAlbumcolClipPic(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    '多角形
                    KoNum = tempAlbumPolygonArray(SrcIndex)(i)(j)
                    tempAlbumPolygonArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolPolygon(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cPolygon
                        cPolygonCopy(SrcObject, TmpObject)
                        tempAlbumcolPolygon(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    '棒
                    KoNum = tempAlbumPoleArray(SrcIndex)(i)(j)
                    tempAlbumPoleArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolPole(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cPole
                        cPoleCopy(SrcObject, TmpObject)
                        tempAlbumcolPole(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    'グループ
                    KoNum = tempAlbumGroupArray(SrcIndex)(i)(j)
                    tempAlbumGroupArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolGroup(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cGroup
                        cGroupCopy(SrcObject, TmpObject)
                        tempAlbumcolGroup(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    '計測
                    KoNum = tempAlbumMeasureArray(SrcIndex)(i)(j)
                    tempAlbumMeasureArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolMeasure(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cMeasure
                        cMeasureCopy(SrcObject, TmpObject)
                        tempAlbumcolMeasure(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    '引出し線
                    KoNum = tempAlbumLeadArray(SrcIndex)(i)(j)
                    tempAlbumLeadArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolLead(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cLead
                        cLeadCopy(SrcObject, TmpObject)
                        tempAlbumcolLead(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                    '追加線
                    KoNum = tempAlbumAddLineArray(SrcIndex)(i)(j)
                    tempAlbumAddLineArray(DestIndex)(i)(j) = KoNum
                    For TotalPageNum = 0 To KoNum - 1
                        SrcObject = tempAlbumcolAddLine(SrcIndex)(i)(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString)
                        TmpObject = New cLine
                        cLineCopy(SrcObject, TmpObject)
                        tempAlbumcolAddLine(DestIndex)(i).Add(((j - 1) * cAlbumObjectArray.ObjectNumPerPic + TotalPageNum + 1).ToString, TmpObject)
                        TmpObject = Nothing : SrcObject = Nothing
                    Next
                Next j
            Next i
        Catch ex As Exception
            ' Any exception, such as a Nothing outer slot or a too-short count array, shows its
            ' message in a warning dialog. The destination is left partly rebuilt, and the caller
            ' gets no other signal.
            MessageBox.Show(ex.Message, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub


    ''' <summary>
    ''' アルバムタブインデックスからアルバムインデックスを返す
    ''' </summary>
    ''' <param name="Index">配列インデックス</param>
    ''' <returns>アルバムタブインデックス</returns>
    ''' <remarks></remarks>
    Public Function GetAlbumIndex(ByVal Index As Integer) As Integer
        ' Maps a tab position to its album index by reading mP. If Index falls outside mP, the
        ' exception is swallowed and the function ends without Return, so the caller receives
        ' Integer's default 0, the same value a real mapping to album 0 gives.
        Try
            Return mP(Index)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' アルバムインデックスからアルバムタブインデックスを返す
    ''' </summary>
    ''' <param name="Index">アルバムインデックス</param>
    ''' <returns>タブインデックス</returns>
    ''' <remarks></remarks>
    Public Function GetArcAlbumIndex(ByVal Index As Integer) As Integer

        ' Performs the inverse of GetAlbumIndex with a linear scan of the first m_AlbumTabNum
        ' entries of mP, returning the first tab position whose value equals Index. If several
        ' positions hold that value, the lowest wins. If none does, or m_AlbumTabNum is 0, the
        ' loop ends without Return and the function yields 0.
        Dim i As Integer

        For i = 0 To m_AlbumTabNum - 1
            If mP(i) = Index Then Return i
        Next

    End Function

    ''' <summary>
    ''' Brings all tab headers up to date. It sizes the headers without repainting, rewrites the
    ''' caption of each of the m_AlbumTabNum tabs, and repaints once at the end, so the control is
    ''' drawn a single time for the whole change.
    ''' </summary>
    Public Sub InitialTabSetting(ByVal tabcontrol As CustomTabControl)

        Dim i As Integer
        'タブ幅再設定
        SetTabWidth(tabcontrol, False)
        'タブ文字列再設定
        For i = 0 To m_AlbumTabNum - 1
            SetTabPageText(tabcontrol, i, False, False)
        Next i
        'タブコントロール再描画
        tabcontrol.Refresh()


    End Sub

    ''' <summary>
    ''' Sets how many characters the tab header width is sized for. SetTabWidth measures this many
    ''' full-width characters, so changing the value widens or narrows every tab at once.
    ''' </summary>
    Private Function GetCutNum() As Integer

        Return 8

    End Function

    ''' <summary>
    ''' Sets the width of every tab header to the rendered width of GetCutNum() copies of a
    ''' full-width character in the control's current font, keeps the height at m_ItemHeight, then
    ''' rewrites all captions. Passing False for blnFlagRefresh skips the repaint so that a caller
    ''' can make further changes first, as InitialTabSetting does.
    ''' </summary>
    Public Sub SetTabWidth(ByVal tabcontrol As CustomTabControl, Optional ByVal blnFlagRefresh As Boolean = True)

        Dim Num As Integer

        Num = GetCutNum()

        Dim grafics As Graphics = tabcontrol.CreateGraphics()
        ' Builds a separate Font from the control's name, size and style for the measurement and
        ' disposes it below, leaving tabcontrol.Font itself untouched.
        Dim font As New Font(tabcontrol.Font.Name, tabcontrol.Font.Size, tabcontrol.Font.Style)
        ' Uses the full-width character "あ" as a wide reference. With GetCutNum() returning 8 and
        ' a measured width of, say, 120.4 pixels, the header width becomes 120.
        Dim target As String = New String("あ"c, Num)
        Dim sizeF As SizeF = grafics.MeasureString(target, font)

        Dim i As Integer

        ' The flag is True only while ItemSize is assigned. Any code that reads
        ' frmAlbum.FlagPageBackPanelResize during that assignment sees True, and the flag is
        ' cleared immediately afterwards.
        frmAlbum.FlagPageBackPanelResize = True
        ' CType from Single to Integer rounds to the nearest integer, with halves going to the
        ' even value, so 120.5 becomes 120 and 121.5 becomes 122.
        tabcontrol.ItemSize = New Size(CType(sizeF.Width, Integer), m_ItemHeight)
        frmAlbum.FlagPageBackPanelResize = False
        grafics.Dispose()
        font.Dispose()
        ' Captions are set only after ItemSize has changed, once for each of the m_AlbumTabNum
        ' tabs, with both SetTabPageText flags False.
        For i = 0 To m_AlbumTabNum - 1
            SetTabPageText(tabcontrol, i, False, False)
        Next i
        If blnFlagRefresh Then tabcontrol.Refresh()


    End Sub

End Module
