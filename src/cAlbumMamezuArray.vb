' Keeps the per-picture Mamezu state (show flag, file name and size mode) and a single copy
' buffer, and moves drawing objects between album picture slots and that buffer.
' AlbumMamezuObjectCopyWithFile first empties the buffer through DeleteMamezuCopyObject. It then
' loads the slot's image into a handle in tmMamezuCopyInfo and clones fifteen object kinds into
' the MamezuXxxObject arrays. AlbumMamezuPasteObjectWithFile later clears a target slot, saves the
' buffered image under a new name and clones the arrays back into the album collections.
' PasteFormerMamezuObject copies the objects of the previous slot straight into the given one,
' without the buffer. Throughout, the objects of slot k are keyed (k - 1) * ObjectNumPerPic + 1
' onward, and their count sits in the matching cAlbumObjectArray count table.
Option Explicit On

Module cAlbumMamezuArray

    Enum MamezuAlignH
        MM_MamezuLeft = 0
        MM_MamezuRight = 1
        MM_MamezuCenter = 2
    End Enum

    Enum MamezuType
        MM_Type1 = 1
        MM_Type2 = 2
        MM_Type3 = 3
        MM_Type4 = 4
        MM_TypeNone = 5
    End Enum

#Region "豆図のメンバー変数"


    '******************************************
    ' 豆図モード
    '******************************************
    '豆図のモードリスト
    Public Enum EnumMamezuSize
        ''' <summary>
        ''' SetMamezuSizeView maps these modes to a centred view of 100%, 90%, 80% and 70% of the
        ''' picture box size, in that order.
        ''' </summary>
        MM_Large
        MM_Medium
        MM_Small
        MM_Minimum
    End Enum

    '豆図　変数

    Public MamezuShowArray As Boolean()


    ''' <summary>
    ''' MamezuShowArray, MamezuPicArray and MamezuSizeArray are parallel arrays indexed by the
    ''' picture number PicNum. The paste sets all three for the target slot, while the copy reads
    ''' only the file name and the size.
    ''' </summary>
    Public MamezuPicArray() As String           '豆図データファイル

    Public MamezuSizeArray As EnumMamezuSize()  '豆図サイズ


    Public MamezuBT As Single = 0           '豆図境界線幅
    Public Const LimitSize As Integer = 30  '豆図表示の最小値
    Public Const MamezuRatio As Single = 2.5!
    Public Const MR As Single = 0.1!        '豆図境界線幅

    Public CallCommentInfoFrom As CallCommentInfo  '豆図コメント起動元インフォ

    Public Enum CallCommentInfo
        MM_FromPic     '画像から起動
        MM_FromMamezu  '豆図から起動
    End Enum

    ''' <summary>
    ''' Within this module only MakeMamezuFileName changes this counter, and it increments it before
    ''' each name it builds, so the names made here carry rising numbers.
    ''' </summary>
    Public m_MaxMamezuNum As Integer        '最後に使っている豆図ID（一意なファイル名生成用) 

    '豆図コピー情報

    Public tmMamezuCopyInfo As MamezuCopyInfo

    ''' <summary>
    ''' AlbumMamezuObjectCopyWithFile concatenates m_AlbumDataFolderPath, this value and the file
    ''' name with no separator added, so any path separators must already be part of these strings.
    ''' </summary>
    Public MamezuFolder As String       '親フォルダからの相対パス+豆図ファイル名（サブフォルダ？）
    Public MamezuWorkFolder As String       '親フォルダからの相対パス+豆図ファイル名（サブフォルダ？）

    ''' <summary>
    ''' Holds one copied Mamezu image plus its original name and size. The copy sets only the handle
    ''' that matches IsMamezuFileType, and the paste reads only that handle. The handles stay owned
    ''' by this buffer until DeleteMamezuCopyObject releases them.
    ''' </summary>
    Public Structure MamezuCopyInfo
        Public HasInfo As Boolean           'コピー情報があるかないか（空？)
        Public IsMamezuFileType As MamezuFileType  '豆図画像のタイプ　EMFかBMPか？？
        Public hMamezuBitmap As Integer       'a 豆図画像ビットマップデータ（一時） 'a追加（ペーストのときにセーブ)
        Public hMamezuEMF As Integer          'a 豆図画像メタファイルデータ（一時）  'a追加（ペーストのときにセーブ))
        Public emMamezuPicArray As String    'a コピー元の豆図ファイル名(オリジナルファイル名）
        Public emMamezuSizeArray As EnumMamezuSize  'a 豆図サイズ
        Public emMaxZorder As Integer         'a コピー中ののMaxZorder（オリジナルファイルのMaxZorderを＋１から番号を当てる）??

    End Structure
    '********************************
    ' 豆図編集
    '********************************

    Public Enum MamezuFileType
        MM_MamezuBitmap = 0   '豆図タイプ（EMF,BMP(JPEG,TIF,PNGとか)
        MM_MamezuEMF = 1
    End Enum

    'コピーバッファーの豆図オブジェクト配列
    Public MamezuYokoTextBoxObject() As Object
    Public MamezuTateTextBoxObject() As Object
    Public MamezuArrowObject() As Object
    Public MamezuEllipseObject() As Object
    Public MamezuRectObject() As Object
    Public MamezuLineObject() As Object
    Public MamezuBracketsObject() As Object
    Public MamezuCurlyBraceObject() As Object
    Public MamezuLeftBracketObject() As Object
    Public MamezuLineBalloonObject() As Object
    Public MamezuPolygonObject() As Object
    Public MamezuPoleObject() As Object
    Public MamezuGroupObject() As Object
    Public MamezuMeasureObject() As Object
    Public MamezuLeadObject() As Object
    Public MamezuAddLineObject() As Object

#End Region

    '引数からに該当セットした描画Viewを返す
    Public Sub SetMamezuSizeView(ByVal PictW As Integer, ByVal PictH As Integer, ByRef ViewW As Integer, ByRef ViewH As Integer, ByRef DefX As Integer, ByRef DefY As Integer, ByVal tmpMamezuSizeArray As EnumMamezuSize)

        ' There is no Case Else, so a value outside the four modes leaves all four ByRef outputs
        ' as the caller passed them. Example for MM_Small with a 200 x 150 picture: ViewW = 160,
        ' ViewH = 120, DefX = CInt(40 / 2) = 20, DefY = CInt(30 / 2) = 15.
        Select Case tmpMamezuSizeArray
            Case EnumMamezuSize.MM_Large
                ' Large uses the whole picture box, so no offset is needed.
                ViewW = PictW
                ViewH = PictH
                DefX = 0
                DefY = 0
            Case EnumMamezuSize.MM_Medium
                ' The Single product is converted to Integer on assignment, which rounds it to the
                ' nearest whole number.
                ViewW = PictW * 0.9!
                ViewH = PictH * 0.9!
                ' Half of the leftover width and height is used as the offset, so the shrunken
                ' view is centred in the picture box.
                DefX = CInt((PictW - ViewW) / 2)
                DefY = CInt((PictH - ViewH) / 2)
            Case EnumMamezuSize.MM_Small
                ViewW = PictW * 0.8!
                ViewH = PictH * 0.8!
                DefX = CInt((PictW - ViewW) / 2)
                DefY = CInt((PictH - ViewH) / 2)
            Case EnumMamezuSize.MM_Minimum
                ViewW = PictW * 0.7!
                ViewH = PictH * 0.7!
                DefX = CInt((PictW - ViewW) / 2)
                DefY = CInt((PictH - ViewH) / 2)

        End Select

    End Sub

    '豆図ファイル名の生成
    Public Function MakeMamezuFileName(ByVal strFileName As Object, Optional ByVal PicType As mClipBoard.EnumPicType = mClipBoard.EnumPicType.MM_Bitmap) As String
        ' The counter is raised before the name is built, so every call uses up a number even if
        ' the caller discards the result.
        m_MaxMamezuNum = m_MaxMamezuNum + 1
        Dim strFil As String
        ' strFileName is typed Object, so this comparison with String.Empty is resolved at run
        ' time. A non-empty value is kept as the tail of the name.
        If strFileName <> String.Empty Then
            strFil = CStr(strFileName)
        Else
            ' With no source name, the fallback extension follows PicType: MM_Bitmap gives
            ' clip.jpg and any other type gives clip.emf.
            If PicType = mClipBoard.EnumPicType.MM_Bitmap Then
                strFil = "clip.jpg"
            Else
                strFil = "clip.emf"
            End If
        End If
        ' The format "00000" pads the counter to at least five digits. Example: with the counter
        ' at 41 and strFileName "a.jpg", the call raises it to 42 and returns "d00042a.jpg"; with
        ' an empty name and a bitmap type it returns "d00042clip.jpg".
        Return "d" & m_MaxMamezuNum.ToString("00000") & strFil
    End Function

    ''コピー元の豆図オブジェクト配列を壊すプロシキージャ
    Public Sub DeleteMamezuCopyObject()
        Dim I As Integer
        Dim J As Integer
        ' Each buffer array is walked from 0 to the upper bound reported by GetUbound, and each
        ' element is set to Nothing before the array itself is dropped further down.
        J = cDrawPicture.GetUbound(MamezuYokoTextBoxObject, 0)
        For I = 0 To J
            MamezuYokoTextBoxObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuLineBalloonObject, 0)
        For I = 0 To J
            MamezuLineBalloonObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuTateTextBoxObject, 0)
        For I = 0 To J
            MamezuTateTextBoxObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuArrowObject, 0)
        For I = 0 To J
            MamezuArrowObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuEllipseObject, 0)
        For I = 0 To J
            MamezuEllipseObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuRectObject, 0)
        For I = 0 To J
            MamezuRectObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuLineObject, 0)
        For I = 0 To J
            MamezuLineObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuBracketsObject, 0)
        For I = 0 To J
            MamezuBracketsObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuCurlyBraceObject, 0)
        For I = 0 To J
            MamezuCurlyBraceObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuLeftBracketObject, 0)
        For I = 0 To J
            MamezuLeftBracketObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuPolygonObject, 0)
        For I = 0 To J
            MamezuPolygonObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuPoleObject, 0)
        For I = 0 To J
            MamezuPoleObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuGroupObject, 0)
        For I = 0 To J
            MamezuGroupObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuMeasureObject, 0)
        For I = 0 To J
            MamezuMeasureObject(I) = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuLeadObject, 0)
        For I = 0 To J
            MamezuLeadObject(I) = Nothing
        Next

        ' Leaving every buffer array as Nothing means a later copy only allocates arrays for kinds
        ' that actually have objects. The paste then reads the count of a kind with no objects
        ' from GetUbound of a Nothing array.
        MamezuYokoTextBoxObject = Nothing
        MamezuTateTextBoxObject = Nothing
        MamezuArrowObject = Nothing
        MamezuEllipseObject = Nothing
        MamezuRectObject = Nothing
        MamezuLineObject = Nothing
        MamezuBracketsObject = Nothing
        MamezuCurlyBraceObject = Nothing
        MamezuLeftBracketObject = Nothing
        MamezuLineBalloonObject = Nothing
        MamezuPolygonObject = Nothing
        MamezuPoleObject = Nothing
        MamezuGroupObject = Nothing
        MamezuMeasureObject = Nothing
        MamezuLeadObject = Nothing

        ' HasInfo is cleared first, so AlbumMamezuPasteObjectWithFile refuses to paste from this
        ' buffer from here on.
        tmMamezuCopyInfo.HasInfo = False
        ' Only the handle of the buffered file type is released. A zero handle is skipped, and a
        ' freed handle is set to 0 so that a second call does not release it again.
        If tmMamezuCopyInfo.IsMamezuFileType = MamezuFileType.MM_MamezuBitmap Then
            If tmMamezuCopyInfo.hMamezuBitmap <> 0 Then
                ' A bitmap handle goes through DeleteObject, while an enhanced metafile handle
                ' needs DeleteEnhMetaFile.
                cAPIFunctions.DeleteObject(tmMamezuCopyInfo.hMamezuBitmap)
                tmMamezuCopyInfo.hMamezuBitmap = 0
            End If

        Else
            If tmMamezuCopyInfo.hMamezuEMF <> 0 Then
                cAPIFunctions.DeleteEnhMetaFile(tmMamezuCopyInfo.hMamezuEMF)
                tmMamezuCopyInfo.hMamezuEMF = 0
            End If
        End If

        ' The name, size and z-order fields go back to their empty defaults, with MM_Large as the
        ' size.
        tmMamezuCopyInfo.emMamezuPicArray = String.Empty
        tmMamezuCopyInfo.emMamezuSizeArray = EnumMamezuSize.MM_Large
        tmMamezuCopyInfo.emMaxZorder = 0


    End Sub

    '写真から豆図をコピー
    Public Sub PasteFormerMamezuObject(ByVal IntWk As Integer)  '対象は豆図表示されたPictureBox(一番目がさしてされる

        ' The target slot IntWk is emptied first, so the keys added below for that slot are free
        ' and no objects from before are left behind.
        cAlbumObjectArray.SubDeleteAlbumObject(cAlbumObject.MamezuIndex, IntWk, IntWk) '念のため消しとく

        Dim DelI2 As Object
        Dim J As Integer
        ' The count of each kind is taken from the previous slot IntWk - 1 and written to slot
        ' IntWk, and each loop below then copies that many objects.
        J = cAlbumObjectArray.YokoTextBoxArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.YokoTextBoxArray(cAlbumObject.MamezuIndex, IntWk) = J
        Dim I As Integer
        Dim dpltxt As Object
        For I = 1 To J
            ' The source keys belong to slot IntWk - 1, that is (IntWk - 2) * ObjectNumPerPic + I.
            ' The new keys belong to slot IntWk, that is (IntWk - 1) * ObjectNumPerPic + I.
            ' Example with ObjectNumPerPic = 100 and IntWk = 3: keys 101, 102 and so on are cloned
            ' to 201, 202 and so on.
            dpltxt = cAlbumObjectDraw.m_colYokoTextBox(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            ' A fresh cTextBox is filled by cTextBoxCopy, so the new slot gets its own instance
            ' rather than a second reference to the source object.
            DelI2 = New cTextBox
            cAlbumObjectArray.cTextBoxCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colYokoTextBox(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cAlbumObjectArray.LineBalloonArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.LineBalloonArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colLineBalloon(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            ' Line balloons use their own class and their own copy routine.
            DelI2 = New cLineBalloon
            cAlbumObjectArray.cLineBalloonCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colLineBalloon(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cAlbumObjectArray.TateTextBoxArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.TateTextBoxArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colTateTextBox(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            ' Tate text boxes reuse cTextBox and cTextBoxCopy, just as Yoko text boxes do, but
            ' they live in their own collection and count table.
            DelI2 = New cTextBox
            cAlbumObjectArray.cTextBoxCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colTateTextBox(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cAlbumObjectArray.ArrowArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.ArrowArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colArrow(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            ' Arrows are stored as cLine and cloned with cLineCopy.
            DelI2 = New cLine
            cAlbumObjectArray.cLineCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colArrow(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cAlbumObjectArray.EllipseArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.EllipseArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colEllipse(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            DelI2 = New cEllipse
            cAlbumObjectArray.cEllipseCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colEllipse(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cAlbumObjectArray.RectArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.RectArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colRect(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            DelI2 = New cRect
            cAlbumObjectArray.cRectCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colRect(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cAlbumObjectArray.LineArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.LineArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colLine(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            DelI2 = New cLine
            cAlbumObjectArray.cLineCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colLine(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cAlbumObjectArray.BracketsArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.BracketsArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colBrackets(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            ' Brackets are stored as cRect and cloned with cRectCopy. Curly braces and left
            ' brackets further down do the same.
            DelI2 = New cRect
            cAlbumObjectArray.cRectCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colBrackets(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cAlbumObjectArray.CurlyBraceArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.CurlyBraceArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colCurlyBrace(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            DelI2 = New cRect
            cAlbumObjectArray.cRectCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colCurlyBrace(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cAlbumObjectArray.LeftBracketArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.LeftBracketArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colLeftBracket(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            DelI2 = New cRect
            cAlbumObjectArray.cRectCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colLeftBracket(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cAlbumObjectArray.PolygonArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.PolygonArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colPolygon(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            ' Polygons, poles, groups, measures and leads each have their own class and copy
            ' routine, and each follows the same pattern of count, then key, then clone.
            DelI2 = New cPolygon
            cAlbumObjectArray.cPolygonCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colPolygon(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cAlbumObjectArray.PoleArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.PoleArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colPole(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            DelI2 = New cPole
            cAlbumObjectArray.cPoleCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colPole(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cAlbumObjectArray.GroupArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.GroupArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colGroup(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            DelI2 = New cGroup
            cAlbumObjectArray.cGroupCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colGroup(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next


        J = cAlbumObjectArray.MeasureArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.MeasureArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colMeasure(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            DelI2 = New cMeasure
            cAlbumObjectArray.cMeasureCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colMeasure(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        ' Lead is the last of the fifteen kinds handled here.
        J = cAlbumObjectArray.LeadArray(cAlbumObject.MamezuIndex, IntWk - 1)
        cAlbumObjectArray.LeadArray(cAlbumObject.MamezuIndex, IntWk) = J
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colLead(cAlbumObject.MamezuIndex)(CStr((IntWk - 2) * cAlbumObjectArray.ObjectNumPerPic + I))   'IntWk-2
            DelI2 = New cLead
            cAlbumObjectArray.cLeadCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colLead(cAlbumObject.MamezuIndex).Add(CStr((IntWk - 1) * cAlbumObjectArray.ObjectNumPerPic + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next


    End Sub

    'Albumの豆図オブジェクトコピーをTempに上げる（ファイルはコピーしない）
    Public Sub AlbumMamezuObjectCopyWithFile(ByVal PicNum As Integer)

        '豆図バッファーの内容を消す
        DeleteMamezuCopyObject()

        Dim DelI As Object
        Dim strFilePath As String
        Dim strExtension As String
        Dim lPictureSource As Integer
        Dim lPicturePtr As Integer              '一時ポインタ
        Dim bPictureChanged As Boolean = False
        Dim MamType As MamezuFileType
        Dim J As Integer
        Dim dpltxt As Object
        Dim I As Integer
        ' The image file name comes from the slot's entry in MamezuPicArray, and the full path is
        ' the album data folder, then MamezuFolder, then that name.
        Dim strFileName As String = MamezuPicArray(PicNum)
        strFilePath = cPublicVar.m_AlbumDataFolderPath & MamezuFolder & strFileName

        'ClipArrayからファイル名を取って画像の種類を取得する
        strExtension = System.IO.Path.GetExtension(strFileName).ToUpper

        'ファイルを読み込む
        Select Case strExtension
            ' Raster files are read through DrawPic, which fills lPicturePtr by reference. An EMF
            ' file is opened as a metafile handle instead.
            Case ".JPEG", ".JPG", ".BMP", ".GIF", ".PNG", ".TIF", ".TIFF"
                lPictureSource = cDrawPicture.DrawPic(strFilePath, lPicturePtr, 0, 0, bPictureChanged)
                MamType = MamezuFileType.MM_MamezuBitmap
            Case ".EMF"
                lPictureSource = cAPIFunctions.GetEnhMetaFile(strFilePath)
                MamType = MamezuFileType.MM_MamezuEMF
        End Select

        ' Success is tested differently per type. For EMF the sub continues only with a nonzero
        ' handle. For bitmaps it continues only when DrawPic returns 0. On an early exit the
        ' buffer stays empty with HasInfo False, because DeleteMamezuCopyObject has already run.
        If MamType = MamezuFileType.MM_MamezuEMF Then
            If lPictureSource = 0 Then Exit Sub
        Else
            If lPictureSource <> 0 Then Exit Sub
        End If


        tmMamezuCopyInfo.IsMamezuFileType = MamType
        tmMamezuCopyInfo.emMamezuPicArray = strFileName
        tmMamezuCopyInfo.emMamezuSizeArray = MamezuSizeArray(PicNum)

        ' For bitmaps the handle kept is lPicturePtr, the value DrawPic filled in, not the value
        ' DrawPic returned.
        If MamType = MamezuFileType.MM_MamezuBitmap Then
            tmMamezuCopyInfo.hMamezuBitmap = lPicturePtr
        Else
            tmMamezuCopyInfo.hMamezuEMF = lPictureSource

        End If
        ' HasInfo is set only after the type, the name, the size and the handle are all stored, so
        ' the paste never sees a half-filled buffer marked as valid.
        tmMamezuCopyInfo.HasInfo = True

        '豆図オブジェクトをオリジナル番号から作成
        J = cAlbumObjectArray.YokoTextBoxArray(cAlbumObject.MamezuIndex, PicNum)
        ' The array is sized only when the slot has objects of this kind. Otherwise it stays
        ' Nothing from the clear, and the loop below does not run.
        If J > 0 Then
            ReDim MamezuYokoTextBoxObject(J - 1)
        End If

        For I = 1 To J
            ' Objects of slot PicNum are keyed (PicNum - 1) * ObjectNumPerPic + I. Example with
            ' ObjectNumPerPic = 100 and PicNum = 2: keys 101 to 100 + J are read into buffer
            ' positions 0 to J - 1.
            dpltxt = cAlbumObjectDraw.m_colYokoTextBox(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            DelI = New cTextBox
            cAlbumObjectArray.cTextBoxCopy(dpltxt, DelI)
            MamezuYokoTextBoxObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next

        J = cAlbumObjectArray.LineBalloonArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuLineBalloonObject(J - 1)
        End If

        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colLineBalloon(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            ' Each buffered object is a new instance filled by the kind's copy routine,
            ' independent of the instance stored in the album collection.
            DelI = New cLineBalloon
            cAlbumObjectArray.cLineBalloonCopy(dpltxt, DelI)
            MamezuLineBalloonObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next

        J = cAlbumObjectArray.TateTextBoxArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuTateTextBoxObject(J - 1)
        End If

        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colTateTextBox(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            DelI = New cTextBox
            cAlbumObjectArray.cTextBoxCopy(dpltxt, DelI)
            MamezuTateTextBoxObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next

        J = cAlbumObjectArray.ArrowArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuArrowObject(J - 1)
        End If

        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colArrow(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            ' Arrows are buffered as cLine, the same class that lines use.
            DelI = New cLine
            cAlbumObjectArray.cLineCopy(dpltxt, DelI)
            MamezuArrowObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next

        J = cAlbumObjectArray.EllipseArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuEllipseObject(J - 1)
        End If

        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colEllipse(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            DelI = New cEllipse
            cAlbumObjectArray.cEllipseCopy(dpltxt, DelI)
            MamezuEllipseObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next

        J = cAlbumObjectArray.RectArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuRectObject(J - 1)
        End If

        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colRect(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            DelI = New cRect
            cAlbumObjectArray.cRectCopy(dpltxt, DelI)
            MamezuRectObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next

        J = cAlbumObjectArray.LineArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuLineObject(J - 1)
        End If

        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colLine(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            DelI = New cLine
            cAlbumObjectArray.cLineCopy(dpltxt, DelI)
            MamezuLineObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next

        J = cAlbumObjectArray.BracketsArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuBracketsObject(J - 1)
        End If

        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colBrackets(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            ' Brackets, curly braces and left brackets are all buffered as cRect.
            DelI = New cRect
            cAlbumObjectArray.cRectCopy(dpltxt, DelI)
            MamezuBracketsObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next

        J = cAlbumObjectArray.CurlyBraceArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuCurlyBraceObject(J - 1)
        End If

        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colCurlyBrace(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            DelI = New cRect
            cAlbumObjectArray.cRectCopy(dpltxt, DelI)
            MamezuCurlyBraceObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next

        J = cAlbumObjectArray.LeftBracketArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuLeftBracketObject(J - 1)
        End If

        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colLeftBracket(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            DelI = New cRect
            cAlbumObjectArray.cRectCopy(dpltxt, DelI)
            MamezuLeftBracketObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next

        J = cAlbumObjectArray.PolygonArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuPolygonObject(J - 1)
        End If

        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colPolygon(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            ' Polygon, pole, group, measure and lead objects follow, each with its own class and
            ' copy routine.
            DelI = New cPolygon
            cAlbumObjectArray.cPolygonCopy(dpltxt, DelI)
            MamezuPolygonObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next

        J = cAlbumObjectArray.PoleArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuPoleObject(J - 1)
        End If

        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colPole(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            DelI = New cPole
            cAlbumObjectArray.cPoleCopy(dpltxt, DelI)
            MamezuPoleObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next

        J = cAlbumObjectArray.GroupArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuGroupObject(J - 1)
        End If

        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colGroup(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            DelI = New cGroup
            cAlbumObjectArray.cGroupCopy(dpltxt, DelI)
            MamezuGroupObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next


        J = cAlbumObjectArray.MeasureArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuMeasureObject(J - 1)
        End If

        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colMeasure(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            DelI = New cMeasure
            cAlbumObjectArray.cMeasureCopy(dpltxt, DelI)
            MamezuMeasureObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next

        J = cAlbumObjectArray.LeadArray(cAlbumObject.MamezuIndex, PicNum)
        If J > 0 Then
            ReDim MamezuLeadObject(J - 1)
        End If

        ' Leads are the last kind buffered, so after this loop the buffer mirrors all fifteen
        ' kinds of the source slot.
        For I = 1 To J
            dpltxt = cAlbumObjectDraw.m_colLead(cAlbumObject.MamezuIndex)(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + I))
            DelI = New cLead
            cAlbumObjectArray.cLeadCopy(dpltxt, DelI)
            MamezuLeadObject(I - 1) = DelI
            dpltxt = Nothing
            DelI = Nothing
        Next


    End Sub

    'Albumの豆図タグペーストObjectをマスターのオブジェクトに上げる
    Public Sub AlbumMamezuPasteObjectWithFile(ByVal Pict As System.Windows.Forms.PictureBox, ByVal PicNum As Integer)

        ' There is nothing to paste unless a copy succeeded and set HasInfo.
        If tmMamezuCopyInfo.HasInfo = False Then Exit Sub
        ' At least one image handle must be nonzero, since the image is saved from that handle
        ' below.
        If tmMamezuCopyInfo.hMamezuBitmap = 0 And tmMamezuCopyInfo.hMamezuEMF = 0 Then Exit Sub


        '既存の描画オブジェクトがあれば消す
        cAlbumObjectArray.SubDeleteAlbumObject(cAlbumObject.MamezuIndex, PicNum, PicNum)

        Dim DelI2 As Object
        Dim I As Integer
        Dim J As Integer
        Dim strFileName As String
        Dim lPictureSource As Integer
        strFileName = tmMamezuCopyInfo.emMamezuPicArray
        ' The handle passed on matches the buffered file type, just as DeleteMamezuCopyObject uses
        ' the type to choose which handle to release.
        If tmMamezuCopyInfo.IsMamezuFileType = MamezuFileType.MM_MamezuBitmap Then
            lPictureSource = tmMamezuCopyInfo.hMamezuBitmap
        Else
            lPictureSource = tmMamezuCopyInfo.hMamezuEMF
        End If

        '豆図データ配列をセット
        MamezuShowArray(PicNum) = True
        ' The target slot is marked as shown and takes the buffered size. Its file name then comes
        ' from SaveCopiedMamezu, which receives the buffered handle and the original name, so the
        ' pasted slot gets its own file rather than sharing the source entry.
        MamezuSizeArray(PicNum) = tmMamezuCopyInfo.emMamezuSizeArray

        '豆図ファイルの名前を新しく作る
        MamezuPicArray(PicNum) = cAlbumMamezuDraw.SaveCopiedMamezu(lPictureSource, strFileName, cAlbumObjectDraw.PictureFrom.MM_FromAlbum)

        '豆図テキストコメントを作る

        J = cDrawPicture.GetUbound(MamezuYokoTextBoxObject, 0) + 1
        ' Each count is GetUbound + 1 of a buffer array. Kinds with no objects were left Nothing
        ' by the copy, so GetUbound must report -1 for them for the stored count to be 0 and for
        ' the loop to be skipped.
        cAlbumObjectArray.YokoTextBoxArray(cAlbumObject.MamezuIndex, PicNum) = J

        Dim dpltxt As Object
        For I = 1 To J
            dpltxt = MamezuYokoTextBoxObject(I - 1)
            ' Each pasted object is a new instance cloned from the buffer, so the buffer stays
            ' unchanged and can be pasted again into another slot.
            DelI2 = New cTextBox
            cAlbumObjectArray.cTextBoxCopy(dpltxt, DelI2)
            ' The new keys start at (PicNum - 1) * ObjectNumPerPic + 1, the same layout the copy
            ' read from. Example with ObjectNumPerPic = 100 and PicNum = 4: keys 301, 302 and so
            ' on.
            cAlbumObjectDraw.m_colYokoTextBox(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuLineBalloonObject, 0) + 1
        cAlbumObjectArray.LineBalloonArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuLineBalloonObject(I - 1)
            DelI2 = New cLineBalloon
            cAlbumObjectArray.cLineBalloonCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colLineBalloon(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuTateTextBoxObject, 0) + 1
        cAlbumObjectArray.TateTextBoxArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuTateTextBoxObject(I - 1)
            DelI2 = New cTextBox
            cAlbumObjectArray.cTextBoxCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colTateTextBox(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuArrowObject, 0) + 1
        cAlbumObjectArray.ArrowArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuArrowObject(I - 1)
            ' Arrows go back into the album as cLine, matching how they were buffered.
            DelI2 = New cLine
            cAlbumObjectArray.cLineCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colArrow(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuEllipseObject, 0) + 1
        cAlbumObjectArray.EllipseArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuEllipseObject(I - 1)
            DelI2 = New cEllipse
            cAlbumObjectArray.cEllipseCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colEllipse(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuRectObject, 0) + 1
        cAlbumObjectArray.RectArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuRectObject(I - 1)
            DelI2 = New cRect
            cAlbumObjectArray.cRectCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colRect(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuLineObject, 0) + 1
        cAlbumObjectArray.LineArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuLineObject(I - 1)
            DelI2 = New cLine
            cAlbumObjectArray.cLineCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colLine(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuBracketsObject, 0) + 1
        cAlbumObjectArray.BracketsArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuBracketsObject(I - 1)
            ' Bracket kinds go back as cRect, matching the copy.
            DelI2 = New cRect
            cAlbumObjectArray.cRectCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colBrackets(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuCurlyBraceObject, 0) + 1
        cAlbumObjectArray.CurlyBraceArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuCurlyBraceObject(I - 1)
            DelI2 = New cRect
            cAlbumObjectArray.cRectCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colCurlyBrace(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuLeftBracketObject, 0) + 1
        cAlbumObjectArray.LeftBracketArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuLeftBracketObject(I - 1)
            DelI2 = New cRect
            cAlbumObjectArray.cRectCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colLeftBracket(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuPolygonObject, 0) + 1
        cAlbumObjectArray.PolygonArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuPolygonObject(I - 1)
            DelI2 = New cPolygon
            cAlbumObjectArray.cPolygonCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colPolygon(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuPoleObject, 0) + 1
        cAlbumObjectArray.PoleArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuPoleObject(I - 1)
            DelI2 = New cPole
            cAlbumObjectArray.cPoleCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colPole(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        J = cDrawPicture.GetUbound(MamezuGroupObject, 0) + 1
        cAlbumObjectArray.GroupArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuGroupObject(I - 1)
            DelI2 = New cGroup
            cAlbumObjectArray.cGroupCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colGroup(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next


        J = cDrawPicture.GetUbound(MamezuMeasureObject, 0) + 1
        cAlbumObjectArray.MeasureArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuMeasureObject(I - 1)
            DelI2 = New cMeasure
            cAlbumObjectArray.cMeasureCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colMeasure(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        ' Leads are the last kind restored, which completes the fifteen kinds handled by the copy.
        J = cDrawPicture.GetUbound(MamezuLeadObject, 0) + 1
        cAlbumObjectArray.LeadArray(cAlbumObject.MamezuIndex, PicNum) = J

        For I = 1 To J
            dpltxt = MamezuLeadObject(I - 1)
            DelI2 = New cLead
            cAlbumObjectArray.cLeadCopy(dpltxt, DelI2)
            cAlbumObjectDraw.m_colLead(cAlbumObject.MamezuIndex).Add(CStr(((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic) + I), DelI2)
            DelI2 = Nothing
            dpltxt = Nothing
        Next

        ' The slot is redrawn with its new file name once all objects are in place. The buffer is
        ' not cleared here, so the same copy can be pasted into further slots.
        cAlbumMamezuDraw.MamezuPictureShow(Pict, PicNum, MamezuPicArray(PicNum), cAlbumObjectDraw.PictureFrom.MM_FromAlbum)

    End Sub

End Module
