' Holds the shared per-album tables of drawn objects and resets, resizes and clears them. Each
' object kind has a public two-dimensional Integer array shaped (1, TotalKosu), paired with
' Hashtable collections in cAlbumObjectDraw that are indexed by the same 0 or 1 slot.
' ResetAlbumTotalObject rebuilds everything empty, and SetAlbumObjectArray resizes the tables to
' the current page count while keeping existing entries. SubDeleteTotalObject and
' SubFreeCollection empty one slot. SubFreeCollection does not check for Nothing, so
' ResetAlbumTotalObject must have created the collections first. DeletePastedObject releases the
' pasted-object arrays and their GDI handles.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module cAlbumObjectArray
	
	''' <summary>
	''' Each of these arrays is allocated as (1, TotalKosu). The first subscript is the same 0 or 1
	''' slot used to index the cAlbumObjectDraw collections, and the second runs from 0 to
	''' TotalKosu. Only the last dimension can grow under ReDim Preserve, so the changing size is
	''' kept in the second subscript.
	''' </summary>
	Public YokoTextBoxArray(,) As Integer
	Public TateTextBoxArray(,) As Integer
	Public ArrowArray(,) As Integer
	Public EllipseArray(,) As Integer
	Public RectArray(,) As Integer
	Public LineArray(,) As Integer
	Public BracketsArray(,) As Integer
	Public CurlyBraceArray(,) As Integer
	Public LeftBracketArray(,) As Integer
	
	Public ClipPicArray(,) As Integer
	Public LineBalloonArray(,) As Integer
	Public PolygonArray(,) As Integer
	Public PoleArray(,) As Integer
	Public GroupArray(,) As Integer
	Public MeasureArray(,) As Integer
    Public LeadArray(,) As Integer
	Public AddLineArray(,) As Integer
    ''' <summary>
    ''' Read in parallel with PastedObjectType by index. Under Option Strict Off, the PicType and
    ''' Handle members are reached through late binding.
    ''' </summary>
    Public PastedObject() As Object ''ClipBoardクラス
	Public PastedObjectType() As EnumObjectSelect
    Public PastedMeasureObject() As cMeasure
	Public Const ObjectNumPerPic As Integer = 1000


    ''' <summary>
    ''' Frees the native picture handle of each clipboard-picture entry, then drops every pasted
    ''' object and the three arrays themselves. Any later paste has to allocate the arrays again.
    ''' </summary>
    Sub DeletePastedObject()
		
		Dim i As Integer
		' The bound comes from PastedObject alone, so PastedObjectType must have at least as many
		' elements.
		For i = 0 To cDrawPicture.GetUbound(PastedObject, 0)
            If PastedObjectType(i) = EnumObjectSelect.mm_ClipPic Then
                ' Bitmap handles and enhanced-metafile handles need different Win32 release calls,
                ' so PicType decides which one is used. Any PicType other than MM_Bitmap is
                ' treated as a metafile.
                If PastedObject(i).PicType = mClipBoard.EnumPicType.MM_Bitmap Then
                    Call cAPIFunctions.DeleteObject(PastedObject(i).Handle)
                    ' Handle is zeroed after release so that anything still holding this object
                    ' does not see a handle that has already been freed.
                    PastedObject(i).Handle = 0
                Else
                    Call cAPIFunctions.DeleteEnhMetaFile(PastedObject(i).Handle)
                    PastedObject(i).Handle = 0
                End If
            End If
			PastedObject(i) = Nothing    'クラスの削除
		Next 
		' PastedMeasureObject is walked with its own bound because its length is independent of
		' PastedObject.
		For i = 0 To cDrawPicture.GetUbound(PastedMeasureObject, 0)
			PastedMeasureObject(i) = Nothing    'クラスの削除
		Next 
		PastedObject = Nothing
		PastedObjectType = Nothing
		PastedMeasureObject = Nothing
		
	End Sub
	
	''' <summary>
	''' Empties every object collection in slot Index but leaves the integer arrays alone, unlike
	''' SubDeleteTotalObject. A collection that is still Nothing raises NullReferenceException here,
	''' because no check is made.
	''' </summary>
	Sub SubFreeCollection(ByVal Index As Integer)
		
		'文字列
        cAlbumObjectDraw.m_colYokoTextBox(Index).Clear()
        cAlbumObjectDraw.m_colTateTextBox(Index).Clear()        'はずみテキスト追加

        '図形
        cAlbumObjectDraw.m_colArrow(Index).Clear()
        cAlbumObjectDraw.m_colEllipse(Index).Clear()
        cAlbumObjectDraw.m_colRect(Index).Clear()
        cAlbumObjectDraw.m_colLine(Index).Clear() ''直線
        cAlbumObjectDraw.m_colBrackets(Index).Clear() '四角カッコ
        cAlbumObjectDraw.m_colCurlyBrace(Index).Clear() '中カッコ
        cAlbumObjectDraw.m_colLeftBracket(Index).Clear() '左カッコ
        cAlbumObjectDraw.m_colClipPic(Index).Clear() 'クリップボードPIC
        cAlbumObjectDraw.m_colLineBalloon(Index).Clear()        '吹き出し
        cAlbumObjectDraw.m_colPolygon(Index).Clear()
        cAlbumObjectDraw.m_colPole(Index).Clear()
        cAlbumObjectDraw.m_colGroup(Index).Clear()
        cAlbumObjectDraw.m_colMeasure(Index).Clear()
        cAlbumObjectDraw.m_colLead(Index).Clear()
        cAlbumObjectDraw.m_colAddLine(Index).Clear()

    End Sub

    ''' <summary>
    ''' Rebuilds all object storage for an album with TotalKosu as the highest position. First it
    ''' ensures both slots 0 and 1 hold an empty Hashtable for each object kind. Then it reallocates
    ''' every index array, the thumbnail array and the arrays whose names begin with Mamezu, all
    ''' without Preserve, so nothing earlier survives.
    ''' </summary>
    Sub ResetAlbumTotalObject(ByVal TotalKosu As Integer)

        Dim i As Integer
        ' Slots 0 and 1 are the only ones set up here, which matches the first dimension of the
        ' index arrays.
        For i = 0 To 1
            If cAlbumObjectDraw.m_colYokoTextBox(i) IsNot Nothing Then cAlbumObjectDraw.m_colYokoTextBox(i).Clear()
            If cAlbumObjectDraw.m_colTateTextBox(i) IsNot Nothing Then cAlbumObjectDraw.m_colTateTextBox(i).Clear()        'はずみテキスト追加

            '図形
            If cAlbumObjectDraw.m_colArrow(i) IsNot Nothing Then cAlbumObjectDraw.m_colArrow(i).Clear()
            If cAlbumObjectDraw.m_colEllipse(i) IsNot Nothing Then cAlbumObjectDraw.m_colEllipse(i).Clear()
            If cAlbumObjectDraw.m_colRect(i) IsNot Nothing Then cAlbumObjectDraw.m_colRect(i).Clear()
            If cAlbumObjectDraw.m_colLine(i) IsNot Nothing Then cAlbumObjectDraw.m_colLine(i).Clear() ''直線
            If cAlbumObjectDraw.m_colBrackets(i) IsNot Nothing Then cAlbumObjectDraw.m_colBrackets(i).Clear() '四角カッコ
            If cAlbumObjectDraw.m_colCurlyBrace(i) IsNot Nothing Then cAlbumObjectDraw.m_colCurlyBrace(i).Clear() '中カッコ
            If cAlbumObjectDraw.m_colLeftBracket(i) IsNot Nothing Then cAlbumObjectDraw.m_colLeftBracket(i).Clear() '左カッコ
            If cAlbumObjectDraw.m_colClipPic(i) IsNot Nothing Then cAlbumObjectDraw.m_colClipPic(i).Clear() 'クリップボードPIC
            If cAlbumObjectDraw.m_colLineBalloon(i) IsNot Nothing Then cAlbumObjectDraw.m_colLineBalloon(i).Clear()        '吹き出し
            If cAlbumObjectDraw.m_colPolygon(i) IsNot Nothing Then cAlbumObjectDraw.m_colPolygon(i).Clear()
            If cAlbumObjectDraw.m_colPole(i) IsNot Nothing Then cAlbumObjectDraw.m_colPole(i).Clear()
            If cAlbumObjectDraw.m_colGroup(i) IsNot Nothing Then cAlbumObjectDraw.m_colGroup(i).Clear()
            If cAlbumObjectDraw.m_colMeasure(i) IsNot Nothing Then cAlbumObjectDraw.m_colMeasure(i).Clear()
            If cAlbumObjectDraw.m_colLead(i) IsNot Nothing Then cAlbumObjectDraw.m_colLead(i).Clear()
            If cAlbumObjectDraw.m_colAddLine(i) IsNot Nothing Then cAlbumObjectDraw.m_colAddLine(i).Clear()

            ' Clearing comes before creating, so an existing Hashtable instance is reused rather
            ' than replaced. Only a slot that was Nothing receives a new table.
            If cAlbumObjectDraw.m_colYokoTextBox(i) Is Nothing Then cAlbumObjectDraw.m_colYokoTextBox(i) = New Hashtable
            If cAlbumObjectDraw.m_colTateTextBox(i) Is Nothing Then cAlbumObjectDraw.m_colTateTextBox(i) = New Hashtable        'はずみテキスト追加

            '図形
            If cAlbumObjectDraw.m_colArrow(i) Is Nothing Then cAlbumObjectDraw.m_colArrow(i) = New Hashtable
            If cAlbumObjectDraw.m_colEllipse(i) Is Nothing Then cAlbumObjectDraw.m_colEllipse(i) = New Hashtable
            If cAlbumObjectDraw.m_colRect(i) Is Nothing Then cAlbumObjectDraw.m_colRect(i) = New Hashtable
            If cAlbumObjectDraw.m_colLine(i) Is Nothing Then cAlbumObjectDraw.m_colLine(i) = New Hashtable ''直線
            If cAlbumObjectDraw.m_colBrackets(i) Is Nothing Then cAlbumObjectDraw.m_colBrackets(i) = New Hashtable '四角カッコ
            If cAlbumObjectDraw.m_colCurlyBrace(i) Is Nothing Then cAlbumObjectDraw.m_colCurlyBrace(i) = New Hashtable '中カッコ
            If cAlbumObjectDraw.m_colLeftBracket(i) Is Nothing Then cAlbumObjectDraw.m_colLeftBracket(i) = New Hashtable '左カッコ
            If cAlbumObjectDraw.m_colClipPic(i) Is Nothing Then cAlbumObjectDraw.m_colClipPic(i) = New Hashtable 'クリップボードPIC
            If cAlbumObjectDraw.m_colLineBalloon(i) Is Nothing Then cAlbumObjectDraw.m_colLineBalloon(i) = New Hashtable        '吹き出し
            If cAlbumObjectDraw.m_colPolygon(i) Is Nothing Then cAlbumObjectDraw.m_colPolygon(i) = New Hashtable
            If cAlbumObjectDraw.m_colPole(i) Is Nothing Then cAlbumObjectDraw.m_colPole(i) = New Hashtable
            If cAlbumObjectDraw.m_colGroup(i) Is Nothing Then cAlbumObjectDraw.m_colGroup(i) = New Hashtable
            If cAlbumObjectDraw.m_colMeasure(i) Is Nothing Then cAlbumObjectDraw.m_colMeasure(i) = New Hashtable
            If cAlbumObjectDraw.m_colLead(i) Is Nothing Then cAlbumObjectDraw.m_colLead(i) = New Hashtable
            If cAlbumObjectDraw.m_colAddLine(i) Is Nothing Then cAlbumObjectDraw.m_colAddLine(i) = New Hashtable
        Next

        ' A plain ReDim discards the old contents. For example, with TotalKosu = 5 each array
        ' becomes 2 by 6 (subscripts 0..1 and 0..5) and is filled with zeros.
        ReDim YokoTextBoxArray(1, TotalKosu)
        ReDim TateTextBoxArray(1, TotalKosu)        'はずみテキスト追加
        ReDim ArrowArray(1, TotalKosu)
        ReDim EllipseArray(1, TotalKosu)
        ReDim RectArray(1, TotalKosu)
        ReDim LineArray(1, TotalKosu)
        ReDim BracketsArray(1, TotalKosu) '四角カッコ
        ReDim CurlyBraceArray(1, TotalKosu) '中カッコ
        ReDim LeftBracketArray(1, TotalKosu) '左カッコ
        ReDim ClipPicArray(1, TotalKosu)
        ReDim LineBalloonArray(1, TotalKosu)       '吹き出し
        ReDim PolygonArray(1, TotalKosu)
        ReDim PoleArray(1, TotalKosu)
        ReDim GroupArray(1, TotalKosu)
        ReDim MeasureArray(1, TotalKosu)
        ReDim LeadArray(1, TotalKosu)
        ReDim AddLineArray(1, TotalKosu)
        ReDim m_AlbumThumbBitmap(TotalKosu)

        ' Receives the same TotalKosu, so its per-position data covers the same range as the
        ' arrays above.
        SetPicSizeRateArray(TotalKosu)  '描画倍率初期化

        Dim i2 As Integer
        ' Each thumbnail entry gets an explicit zero handle and an empty file name, so strFileName
        ' is String.Empty rather than Nothing.
        For i2 = 0 To cDrawPicture.GetUbound(m_AlbumThumbBitmap, 0)
            m_AlbumThumbBitmap(i2).hBitmap = 0
            m_AlbumThumbBitmap(i2).strFileName = String.Empty
        Next

        ' Every entry in MamezuShowArray starts as False, and every entry in MamezuSizeArray
        ' starts as MM_Large. The counter m_MaxMamezuNum goes back to zero.
        ReDim MamezuShowArray(TotalKosu) 'アルバム一覧用豆図存在変数
        ReDim MamezuPicArray(TotalKosu)

        For i2 = 0 To cDrawPicture.GetUbound(MamezuShowArray, 0)
            MamezuShowArray(i2) = False
        Next

        ReDim MamezuSizeArray(TotalKosu)
        For i2 = 0 To cDrawPicture.GetUbound(MamezuSizeArray, 0)
            MamezuSizeArray(i2) = EnumMamezuSize.MM_Large
        Next
        m_MaxMamezuNum = 0

    End Sub
    ''' <summary>
    ''' Resizes every table to the position count derived from m_TotalpageNum. ReDim Preserve keeps
    ''' the entries at positions up to the smaller of the old and new bounds, and anything beyond
    ''' the new bound is dropped. Only newly added entries of MamezuShowArray and MamezuSizeArray
    ''' are initialised explicitly.
    ''' </summary>
    Sub SetAlbumObjectArray()

        Dim i As Integer
        '総頁数からそのアルバムの総枚数を求める
        Dim TotalKosu As Integer
        ' The page count is turned into the highest position index by cPageAttribute.GetTotalKosu.
        ' All of the arrays below are resized to this value.
        TotalKosu = cPageAttribute.GetTotalKosu(m_TotalpageNum)

        '----- ver1.0.0.3 サイズ調節のバグ修正のため、以下のコメントアウトは復活 -----

        ReDim Preserve YokoTextBoxArray(1, TotalKosu)
        ReDim Preserve TateTextBoxArray(1, TotalKosu)        'はずみテキスト追加

        ReDim Preserve ArrowArray(1, TotalKosu)

        ReDim Preserve EllipseArray(1, TotalKosu)
        ReDim Preserve RectArray(1, TotalKosu)
        ReDim Preserve LineArray(1, TotalKosu)
        ReDim Preserve BracketsArray(1, TotalKosu) '四角カッコ
        ReDim Preserve CurlyBraceArray(1, TotalKosu) '中カッコ

        ReDim Preserve LeftBracketArray(1, TotalKosu) '左カッコ

        ReDim Preserve ClipPicArray(1, TotalKosu)
        ReDim Preserve LineBalloonArray(1, TotalKosu)       '吹き出し
        ReDim Preserve PolygonArray(1, TotalKosu)
        ReDim Preserve PoleArray(1, TotalKosu)
        ReDim Preserve GroupArray(1, TotalKosu)
        ReDim Preserve MeasureArray(1, TotalKosu)
        ReDim Preserve LeadArray(1, TotalKosu)
        ReDim Preserve AddLineArray(1, TotalKosu)
        ReDim Preserve m_AlbumThumbBitmap(TotalKosu)

        ' This is the Preserve counterpart of SetPicSizeRateArray, so the rate data follows the
        ' same resize as the arrays above.
        SetPreservePicSizeRateArray(TotalKosu) ''描画倍率コントロールの描画倍率再初期化

        ''以前の数があればそれを残し、新しい領域を配列に確保
        Dim PrevTotalKosu As Integer

        ' The old upper bound is read before the resize so that the loop starts at the first new
        ' index. For example, growing from 5 to 8 sets indices 6 to 8 to False. When the array
        ' shrinks, the loop does not run at all. New MamezuPicArray entries keep their default
        ' value.
        PrevTotalKosu = cDrawPicture.GetUbound(MamezuShowArray, 0)
        ReDim Preserve MamezuShowArray(TotalKosu)
        ReDim Preserve MamezuPicArray(TotalKosu)
        For i = PrevTotalKosu + 1 To cDrawPicture.GetUbound(MamezuShowArray, 0)
            MamezuShowArray(i) = False
        Next
        ' MamezuSizeArray's previous bound is measured separately because its length can differ
        ' from MamezuShowArray's.
        PrevTotalKosu = cDrawPicture.GetUbound(MamezuSizeArray, 0)
        ReDim Preserve MamezuSizeArray(TotalKosu)
        For i = PrevTotalKosu + 1 To cDrawPicture.GetUbound(MamezuSizeArray, 0)
            MamezuSizeArray(i) = EnumMamezuSize.MM_Large
        Next

    End Sub
    ''' <summary>
    ''' Empties slot Index of every collection, skipping any that are Nothing, and zeroes row Index
    ''' of each index array across the whole second subscript. Index must be 0 or 1, because that is
    ''' the range of the arrays' first dimension.
    ''' </summary>
    Sub SubDeleteTotalObject(ByVal Index As Integer)
        If cAlbumObjectDraw.m_colYokoTextBox(Index) IsNot Nothing Then cAlbumObjectDraw.m_colYokoTextBox(Index).Clear()
        If cAlbumObjectDraw.m_colTateTextBox(Index) IsNot Nothing Then cAlbumObjectDraw.m_colTateTextBox(Index).Clear()        'はずみテキスト追加

        '図形
        If cAlbumObjectDraw.m_colArrow(Index) IsNot Nothing Then cAlbumObjectDraw.m_colArrow(Index).Clear()
        If cAlbumObjectDraw.m_colEllipse(Index) IsNot Nothing Then cAlbumObjectDraw.m_colEllipse(Index).Clear()
        If cAlbumObjectDraw.m_colRect(Index) IsNot Nothing Then cAlbumObjectDraw.m_colRect(Index).Clear()
        If cAlbumObjectDraw.m_colLine(Index) IsNot Nothing Then cAlbumObjectDraw.m_colLine(Index).Clear() ''直線
        If cAlbumObjectDraw.m_colBrackets(Index) IsNot Nothing Then cAlbumObjectDraw.m_colBrackets(Index).Clear() '四角カッコ
        If cAlbumObjectDraw.m_colCurlyBrace(Index) IsNot Nothing Then cAlbumObjectDraw.m_colCurlyBrace(Index).Clear() '中カッコ
        If cAlbumObjectDraw.m_colLeftBracket(Index) IsNot Nothing Then cAlbumObjectDraw.m_colLeftBracket(Index).Clear() '左カッコ
        If cAlbumObjectDraw.m_colClipPic(Index) IsNot Nothing Then cAlbumObjectDraw.m_colClipPic(Index).Clear() 'クリップボードPIC
        If cAlbumObjectDraw.m_colLineBalloon(Index) IsNot Nothing Then cAlbumObjectDraw.m_colLineBalloon(Index).Clear()        '吹き出し
        If cAlbumObjectDraw.m_colPolygon(Index) IsNot Nothing Then cAlbumObjectDraw.m_colPolygon(Index).Clear()
        If cAlbumObjectDraw.m_colPole(Index) IsNot Nothing Then cAlbumObjectDraw.m_colPole(Index).Clear()
        If cAlbumObjectDraw.m_colGroup(Index) IsNot Nothing Then cAlbumObjectDraw.m_colGroup(Index).Clear()
        If cAlbumObjectDraw.m_colMeasure(Index) IsNot Nothing Then cAlbumObjectDraw.m_colMeasure(Index).Clear()
        If cAlbumObjectDraw.m_colLead(Index) IsNot Nothing Then cAlbumObjectDraw.m_colLead(Index).Clear()
        If cAlbumObjectDraw.m_colAddLine(Index) IsNot Nothing Then cAlbumObjectDraw.m_colAddLine(Index).Clear()

        Dim i As Integer
        ' The loops walk the second subscript while the first stays fixed at Index, so the other
        ' slot's row is left unchanged.
        For i = 0 To cDrawPicture.GetUbound(YokoTextBoxArray, 1)
            YokoTextBoxArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(TateTextBoxArray, 1)
            TateTextBoxArray(Index, i) = 0
        Next        'はずみテキスト追加
        For i = 0 To cDrawPicture.GetUbound(ArrowArray, 1)
            ArrowArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(EllipseArray, 1)
            EllipseArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(RectArray, 1)
            RectArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(LineArray, 1)
            LineArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(BracketsArray, 1)
            BracketsArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(CurlyBraceArray, 1)
            CurlyBraceArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(LeftBracketArray, 1)
            LeftBracketArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(ClipPicArray, 1)
            ClipPicArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(LineBalloonArray, 1)
            LineBalloonArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(PolygonArray, 1)
            PolygonArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(PoleArray, 1)
            PoleArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(GroupArray, 1)
            GroupArray(Index, i) = 0
        Next

        For i = 0 To cDrawPicture.GetUbound(MeasureArray, 1)
            MeasureArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(LeadArray, 1)
            LeadArray(Index, i) = 0
        Next
        For i = 0 To cDrawPicture.GetUbound(LeadArray, 1)
            AddLineArray(Index, i) = 0
        Next

    End Sub

End Module
