' アルバムオブジェクト描画モジュール：写真ごとのオブジェクトのコレクション（添字 0 = アルバム、1 = 豆図）、
' 撮影日（撮影情報文字）の出力設定、写真枠の大きさ、描画順（Zオーダー）と描画
Imports System.Drawing.Imaging

''' <summary>
''' Drawing starts at DrawAlbumObject and passes to DrawObjectsByZorder. That routine sizes two slot
''' arrays from GetMaxZorder, fills them with MakeObjectDrawOrder and hands each slot to
''' GDIPlusDrawAlbumObjectByZorder. All of these find objects in the shared Hashtables below through
''' GetCollection, and find per-picture counts through GetCount. A new object kind therefore has to
''' appear in ZorderKinds, GetCollection and GetCount before this module draws it.
''' </summary>
Module cAlbumObjectDraw

    ' 撮影日文字の配置（写真の四隅）
    Public Enum SATUEIBIArrange
        MM_LeftDown = 0
        MM_LeftUp = 1
        MM_RightDown = 2
        MM_RightUp = 3
    End Enum

    ' 画像の取得元
    Public Enum PictureFrom
        MM_FromAlbum = 0
    End Enum

    ' 写真ごとのオブジェクト。キーは (写真番号 - 1) * 1000 + オブジェクト番号、個数は cAlbumObjectArray の個数表
    Public m_colYokoTextBox(1) As Hashtable
    Public m_colTateTextBox(1) As Hashtable
    Public m_colArrow(1) As Hashtable
    Public m_colEllipse(1) As Hashtable
    Public m_colRect(1) As Hashtable
    Public m_colLine(1) As Hashtable
    Public m_colBrackets(1) As Hashtable
    Public m_colCurlyBrace(1) As Hashtable
    Public m_colLeftBracket(1) As Hashtable
    Public m_colClipPic(1) As Hashtable
    Public m_colLineBalloon(1) As Hashtable
    Public m_colPolygon(1) As Hashtable
    Public m_colPole(1) As Hashtable
    Public m_colGroup(1) As Hashtable
    Public m_colMeasure(1) As Hashtable
    Public m_colLead(1) As Hashtable
    ''' <summary>
    ''' GetCollection has no case for m_colAddLine, m_colGroup or m_colMeasure, so the Z-order
    ''' drawing in this module never reads them.
    ''' </summary>
    Public m_colAddLine(1) As Hashtable

    ' クリップボード画像のフォルダ（データフォルダからの相対パス、区切り文字付き）
    Public ClipFolder As String

    ' 撮影日の出力設定（アルバムの「撮影日設定」ブロック。グループごとに cAlbumMultiShow.tempAlbum… へ退避）
    Public m_OptPicInfoIndex As Integer             '「撮影日」と「題名」の関係
    Public m_OptInsertTargetIndex As Integer        '挿入場所
    Public m_SATUEIBIFormatIndex As Integer         '書式
    Public m_CheckPrefixIndex As Integer            '接頭字を付ける
    Public m_CheckSuffixIndex As Integer            '接尾字を付ける
    Public m_strPrefix As String                    '接頭字
    Public m_SATUEIBIArrangeIndex As SATUEIBIArrange
    Public m_strFormat As String                    '書式の例
    Public m_AlphaBlend As Single                   '透過
    ' 透過率（%）。範囲外は CheckAlphaBlendPercent が 50 に戻す
    Public m_AlphaBlendPercent As Single = 50
    Public m_SATUEIBIFontNameIndex As Integer
    Public m_SATUEIBIFlagFontBold As Boolean
    Public m_SATUEIBIFontSizeIndex As Integer
    Public m_SATUEIBIBackColorIndex As Integer
    Public m_SATUEIBIFontColorIndex As Integer
    Public m_FlagSATUEIBIFontBordered As Boolean    '縁取り文字
    Public m_SATUEIBIFontBorderColorIndex As Integer
    Public m_SATUEIBIFontBorderWeight As Single

    ' Zオーダーを持つ種類（同じ Zオーダーなら後の種類が描画順の枠を取る。印刷の描画順と同じ並び）
    Private ReadOnly ZorderKinds() As EnumObjectSelect = {EnumObjectSelect.mm_Rect, EnumObjectSelect.mm_Brackets, _
        EnumObjectSelect.mm_CurlyBrace, EnumObjectSelect.mm_LeftBracket, EnumObjectSelect.mm_Line, EnumObjectSelect.mm_Arrow, _
        EnumObjectSelect.mm_Ellipse, EnumObjectSelect.mm_TateTextBox, EnumObjectSelect.mm_YokoTextBox, EnumObjectSelect.mm_LineBalloon, _
        EnumObjectSelect.mm_ClipPic, EnumObjectSelect.mm_Polygon, EnumObjectSelect.mm_Pole, EnumObjectSelect.mm_Lead}

    ' 写真 PicNum のオブジェクト数（補助線を除く）。個数表の範囲外の写真は 0
    Public Function GetObjectNum(ByVal Index As Integer, ByVal PicNum As Integer) As Integer
        ' Only the upper bound of YokoTextBoxArray's second dimension is checked, and the other
        ' count tables are indexed with the same PicNum. Index is not checked. The sum includes
        ' groups and measures, which ZorderKinds leaves out, so IsObjectExists can be True for a
        ' picture whose draw pass paints nothing.
        If PicNum < 0 OrElse PicNum > cDrawPicture.GetUbound(YokoTextBoxArray, 1) Then Return 0
        Return YokoTextBoxArray(Index, PicNum) + TateTextBoxArray(Index, PicNum) + ArrowArray(Index, PicNum) + _
            EllipseArray(Index, PicNum) + RectArray(Index, PicNum) + LineArray(Index, PicNum) + _
            BracketsArray(Index, PicNum) + CurlyBraceArray(Index, PicNum) + LeftBracketArray(Index, PicNum) + _
            ClipPicArray(Index, PicNum) + LineBalloonArray(Index, PicNum) + PolygonArray(Index, PicNum) + _
            PoleArray(Index, PicNum) + GroupArray(Index, PicNum) + MeasureArray(Index, PicNum) + LeadArray(Index, PicNum)
    End Function

    ''' <summary>
    ''' GetMaxZorder uses this as its early exit, before it touches any collection.
    ''' </summary>
    Public Function IsObjectExists(ByVal Index As Integer, ByVal PicNum As Integer) As Boolean
        Return GetObjectNum(Index, PicNum) > 0
    End Function

    ''' <summary>
    ''' Every kind in ZorderKinds has a case here, so the loops over ZorderKinds always reach one. A
    ''' kind without a case, such as a group or a measure, gets Nothing, and
    ''' GDIPlusDrawAlbumObjectByZorder checks for that.
    ''' </summary>
    Private Function GetCollection(ByVal Index As Integer, ByVal Kind As EnumObjectSelect) As Hashtable
        Select Case Kind
            Case EnumObjectSelect.mm_YokoTextBox : Return m_colYokoTextBox(Index)
            Case EnumObjectSelect.mm_TateTextBox : Return m_colTateTextBox(Index)
            Case EnumObjectSelect.mm_Arrow : Return m_colArrow(Index)
            Case EnumObjectSelect.mm_Ellipse : Return m_colEllipse(Index)
            Case EnumObjectSelect.mm_Rect : Return m_colRect(Index)
            Case EnumObjectSelect.mm_Line : Return m_colLine(Index)
            Case EnumObjectSelect.mm_Brackets : Return m_colBrackets(Index)
            Case EnumObjectSelect.mm_CurlyBrace : Return m_colCurlyBrace(Index)
            Case EnumObjectSelect.mm_LeftBracket : Return m_colLeftBracket(Index)
            Case EnumObjectSelect.mm_ClipPic : Return m_colClipPic(Index)
            Case EnumObjectSelect.mm_LineBalloon : Return m_colLineBalloon(Index)
            Case EnumObjectSelect.mm_Polygon : Return m_colPolygon(Index)
            Case EnumObjectSelect.mm_Pole : Return m_colPole(Index)
            Case EnumObjectSelect.mm_Lead : Return m_colLead(Index)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Mirrors GetCollection kind for kind. An unlisted kind returns 0, so a loop from 1 to its
    ''' count runs no times.
    ''' </summary>
    Private Function GetCount(ByVal Index As Integer, ByVal PicNum As Integer, ByVal Kind As EnumObjectSelect) As Integer
        Select Case Kind
            Case EnumObjectSelect.mm_YokoTextBox : Return YokoTextBoxArray(Index, PicNum)
            Case EnumObjectSelect.mm_TateTextBox : Return TateTextBoxArray(Index, PicNum)
            Case EnumObjectSelect.mm_Arrow : Return ArrowArray(Index, PicNum)
            Case EnumObjectSelect.mm_Ellipse : Return EllipseArray(Index, PicNum)
            Case EnumObjectSelect.mm_Rect : Return RectArray(Index, PicNum)
            Case EnumObjectSelect.mm_Line : Return LineArray(Index, PicNum)
            Case EnumObjectSelect.mm_Brackets : Return BracketsArray(Index, PicNum)
            Case EnumObjectSelect.mm_CurlyBrace : Return CurlyBraceArray(Index, PicNum)
            Case EnumObjectSelect.mm_LeftBracket : Return LeftBracketArray(Index, PicNum)
            Case EnumObjectSelect.mm_ClipPic : Return ClipPicArray(Index, PicNum)
            Case EnumObjectSelect.mm_LineBalloon : Return LineBalloonArray(Index, PicNum)
            Case EnumObjectSelect.mm_Polygon : Return PolygonArray(Index, PicNum)
            Case EnumObjectSelect.mm_Pole : Return PoleArray(Index, PicNum)
            Case EnumObjectSelect.mm_Lead : Return LeadArray(Index, PicNum)
        End Select
        Return 0
    End Function

    ' 写真 PicNum のオブジェクトの最大 Zオーダー（オブジェクトが無ければ 0）
    Public Function GetMaxZorder(ByVal Index As Integer, ByVal PicNum As Integer) As Integer
        Dim MaxZorder As Integer = 0
        If Not IsObjectExists(Index, PicNum) Then Return 0
        ' This walk visits the same kinds and keys as MakeObjectDrawOrder, so the arrays sized
        ' from its result fit the Zorders that routine places. A key missing from the table yields
        ' Nothing and is passed over. An object with Zorder 0 or below never raises the maximum.
        ' Zorder is read late-bound from each object.
        For Each Kind As EnumObjectSelect In ZorderKinds
            Dim col As Hashtable = GetCollection(Index, Kind)
            For i As Integer = 1 To GetCount(Index, PicNum, Kind)
                ' Each kind has its own table, so keys restart at (PicNum - 1) * ObjectNumPerPic +
                ' 1 for every kind. PicNum 3 with i = 2 gives 2 * ObjectNumPerPic + 2.
                Dim obj As Object = col(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + i))
                If obj IsNot Nothing AndAlso obj.Zorder > MaxZorder Then MaxZorder = obj.Zorder
            Next
        Next
        Return MaxZorder
    End Function

    ' 描画順の表を作る：枠 Zorder - 1 に種類ごとのオブジェクト番号と種類。配列を超える Zオーダーは入れない
    Public Sub MakeObjectDrawOrder(ByVal Index As Integer, ByVal PicNum As Integer, ByVal ObjectDrawOrderNum() As Integer, ByVal ObjectDrawKind() As EnumObjectSelect)
        ' The two arrays are passed ByVal, but arrays are references, so the writes here land in
        ' the caller's arrays. A slot that no object claims keeps its starting 0 and the enum's
        ' zero value. The draw step then tries that number and kind, and its Nothing checks end
        ' the call when no object matches.
        For Each Kind As EnumObjectSelect In ZorderKinds
            Dim col As Hashtable = GetCollection(Index, Kind)
            For i As Integer = 1 To GetCount(Index, PicNum, Kind)
                Dim obj As Object = col(CStr((PicNum - 1) * cAlbumObjectArray.ObjectNumPerPic + i))
                If obj Is Nothing Then Continue For
                Dim Zorder As Integer = obj.Zorder
                ' Zorder counts from 1 and slots count from 0. With MaxZorder 4 the arrays run 0
                ' to 3, so Zorder 4 fills slot 3. Zorder 0, a negative Zorder or one above 4 is
                ' left out.
                If Zorder >= 1 AndAlso Zorder - 1 <= cDrawPicture.GetUbound(ObjectDrawOrderNum, 0) Then
                    ObjectDrawOrderNum(Zorder - 1) = i
                    ObjectDrawKind(Zorder - 1) = Kind
                End If
            Next
        Next
    End Sub

    ' 写真枠 Index（frmAlbum.ExPic の添字）に写真のオブジェクトを描く。hDC は g から取得済みのもの（描画後も取得済み）
    Public Sub DrawAlbumObject(ByVal g As Graphics, ByRef hDC As Integer, ByVal Index As Integer, ByVal rect As cAPIFunctions.RECTEx)
        ' The frame's picture number comes from the page attributes, but the objects are always
        ' read from table slot 0.
        Dim PicNum As Integer = cPageAttribute.GetPicNum(Index)
        ' 見開きでは右ページ（左ページ番号が 0 のときは全部）の枠が cAlbumLayout.m_sPictureSize(1)
        Dim Side As Integer = 0
        ' Example: in a two-page layout whose left page holds 4 frames, Index 4 gives Side 1 and
        ' Index 2 gives Side 0. With m_PageNumL = 0, every frame uses Side 1.
        If cPublicVar.LayoutType <> cPublicVar.LayoutPage.SinglePage AndAlso _
           (cPublicVar.m_PageNumL = 0 OrElse Index >= cPageAttribute.GetKosu(cPublicVar.m_PageNumL)) Then Side = 1
        Dim OrgWidth As Single = cAlbumLayout.m_sPictureSize(Side).Width
        ' Stopping when the stored width is zero or less keeps the scale below from dividing by
        ' zero. Scale example: a 300-pixel-wide target with OrgWidth 600 draws at 0.5.
        If OrgWidth <= 0 Then Exit Sub
        DrawObjectsByZorder(0, PicNum, g, hDC, (rect.intRight - rect.intLeft) / OrgWidth, rect, False)
    End Sub

    ' 写真 PicNum の全オブジェクトを Zオーダー順に描く（Scale = 描画先の大きさ / 写真枠の元の大きさ）
    Friend Sub DrawObjectsByZorder(ByVal Index As Integer, ByVal PicNum As Integer, ByVal g As Graphics, ByRef hDC As Integer, ByVal Scale As Single, ByVal rect As cAPIFunctions.RECTEx, ByVal FlagPrint As Boolean)
        Dim MaxZorder As Integer = GetMaxZorder(Index, PicNum)
        ' With no positive Zorder the arrays would need an upper bound below 0, so the routine
        ' stops here.
        If MaxZorder < 1 Then Exit Sub
        Dim ObjectDrawOrderNum(MaxZorder - 1) As Integer
        Dim ObjectDrawKind(MaxZorder - 1) As EnumObjectSelect
        MakeObjectDrawOrder(Index, PicNum, ObjectDrawOrderNum, ObjectDrawKind)
        ' Slots are drawn from 0 upward, so a lower Zorder is painted first and a higher one lands
        ' on top of it. PicNum - 1 is passed as PicIndex, and the target rectangle's left and top
        ' serve as the drawing origin.
        For i As Integer = 0 To MaxZorder - 1
            GDIPlusDrawAlbumObjectByZorder(Index, PicNum, g, hDC, Scale, PicNum - 1, ObjectDrawOrderNum(i), ObjectDrawKind(i), rect, rect.intLeft, rect.intTop, FlagPrint)
        Next
    End Sub

    ' 描画順の 1 枠を描く：種類 ObjectType の DrawOrderNum 番目のオブジェクト（キー PicIndex * 1000 + DrawOrderNum）。
    ' GDI+ で描く間は hDC を解放し、描き終えたら取り直す。FlagPrint のときクリップ画像の元データ（Index = 1）は描かない
    Public Sub GDIPlusDrawAlbumObjectByZorder(ByVal Index As Integer, ByVal PicNum As Integer, ByVal g As Graphics, ByRef hDC As Integer, _
            ByVal tmpPageScale As Single, ByVal PicIndex As Integer, ByVal DrawOrderNum As Integer, ByVal ObjectType As EnumObjectSelect, _
            ByVal PicRect As cAPIFunctions.RECTEx, ByVal Xorg As Single, ByVal Yorg As Single, ByVal FlagPrint As Boolean)
        Dim col As Hashtable = GetCollection(Index, ObjectType)
        If col Is Nothing Then Exit Sub
        ' The key uses PicIndex as given. It matches the (PicNum - 1) keys built elsewhere because
        ' the caller has already subtracted 1.
        Dim obj As Object = col(CStr(PicIndex * cAlbumObjectArray.ObjectNumPerPic + DrawOrderNum))
        If obj Is Nothing Then Exit Sub

        ' API で描く種類
        If ObjectType = EnumObjectSelect.mm_LeftBracket Then
            mLeftBracketDraw.DrawLeftBracket(hDC, tmpPageScale, obj, PicRect, Xorg, Yorg)
            Exit Sub
        End If
        ' A curly brace's outline goes through the device context first, and its text is drawn
        ' later through GDI+. The old pen is selected back before DeleteObject, so the pen is not
        ' deleted while it is still selected into the DC.
        If ObjectType = EnumObjectSelect.mm_CurlyBrace AndAlso obj.PenStyle <> cPenStyle.mm_PS_NULL Then
            Dim hPen As Integer = mObjectCommon.SetPenStyle(obj.PenStyle, mObjectDraw.retLineWeight(obj.LineWeightIndex), mObjectDraw.retColor(obj.LineColorIndex))
            Dim hOldPen As Integer = cAPIFunctions.SelectObject(hDC, hPen)
            mCurlyBraceObject.DrawCurlyBraceSkelton(hDC, Xorg + obj.PX1 * tmpPageScale, Yorg + obj.PY1 * tmpPageScale, Xorg + obj.PX2 * tmpPageScale, Yorg + obj.PY2 * tmpPageScale)
            cAPIFunctions.SelectObject(hDC, hOldPen)
            cAPIFunctions.DeleteObject(hPen)
        End If

        ' GDI+ calls on a Graphics fail while it holds its HDC, so the handle is released first.
        ' The Finally block gets a fresh handle even when a draw throws. Because hDC is ByRef, the
        ' caller's value is replaced with the new handle.
        g.ReleaseHdc(New IntPtr(hDC))
        Try
            Select Case ObjectType
                Case EnumObjectSelect.mm_YokoTextBox
                    Dim X2, Y2 As Single
                    ' With AutoSize, the far corner comes from the measured text size. That size
                    ' is added without multiplying by the scale, since the measuring call already
                    ' received the scale. Otherwise pW and pH are scaled. Example: Xorg 100, PL
                    ' 10, pW 50 and scale 2 give X2 = 100 + 60 * 2 = 220.
                    If obj.AutoSize Then
                        Dim TextSize As Size = mYokoTextBoxDraw.GetAutoSizeTextBox(obj, tmpPageScale, EnumObjectSelect.mm_YokoTextBox)
                        X2 = Xorg + obj.PL * tmpPageScale + TextSize.Width
                        Y2 = Yorg + obj.pT * tmpPageScale + TextSize.Height
                    Else
                        X2 = Xorg + (obj.PL + obj.pW) * tmpPageScale
                        Y2 = Yorg + (obj.pT + obj.pH) * tmpPageScale
                    End If
                    GDIPlusmYokoTextBoxDraw.GDIPlusDrawYokoText(g, X2, Y2, tmpPageScale, tmpPageScale, obj, EnumObjectSelect.mm_YokoTextBox, Xorg, Yorg)
                Case EnumObjectSelect.mm_TateTextBox
                    GDIPLusmTateTextBoxDraw.GDIPlusDrawTateText(g, tmpPageScale, obj, Xorg, Yorg)
                Case EnumObjectSelect.mm_Arrow
                    GDIPlusmArrowDraw.GDIPLusDrawArrow(g, tmpPageScale, obj, Index, DrawOrderNum, PicNum, mArrowDraw.EnumDrawMeasureTarget.MM_Album, Xorg, Yorg)
                Case EnumObjectSelect.mm_Line
                    GDIPlusmDrawLine.GDIPlusDrawLineEx(g, tmpPageScale, obj, Xorg, Yorg)
                Case EnumObjectSelect.mm_Ellipse
                    GDIPlusmEllipseDraw.GDIPlusDrawEllipse(g, tmpPageScale, obj, Xorg, Yorg)
                Case EnumObjectSelect.mm_Rect
                    GDIPlusmRectDraw.GDIPlusDrawRect(g, tmpPageScale, obj, Xorg, Yorg)
                Case EnumObjectSelect.mm_Brackets
                    DrawBrackets(g, tmpPageScale, obj, Xorg, Yorg)
                Case EnumObjectSelect.mm_CurlyBrace
                    ' Only the text is drawn here. The brace lines were drawn before the HDC was
                    ' released, and only when the pen style is not null.
                    If obj.FlagTextBoxShow Then
                        GDIPlusmYokoTextBoxDraw.GDIPlusDrawYokoText(g, Xorg + obj.PX2 * tmpPageScale, Yorg + obj.PY2 * tmpPageScale, tmpPageScale, tmpPageScale, obj, EnumObjectSelect.mm_CurlyBrace, Xorg, Yorg)
                    End If
                Case EnumObjectSelect.mm_ClipPic
                    If Not (FlagPrint AndAlso obj.Index = 1) Then DrawClipPic(g, tmpPageScale, obj, PicNum, Xorg, Yorg)
                Case EnumObjectSelect.mm_LineBalloon
                    GDIPlusmLineBalloonDraw.GDIPlusDrawLineBalloon(g, tmpPageScale, obj, Xorg, Yorg)
                Case EnumObjectSelect.mm_Polygon
                    mPolygonDraw.DrawPolygon(g, tmpPageScale, obj, Xorg, Yorg)
                Case EnumObjectSelect.mm_Pole
                    mPoleDraw.DrawPole(g, tmpPageScale, obj, Xorg, Yorg)
                Case EnumObjectSelect.mm_Lead
                    GDIPlusmLeadDraw.GDIPlusDrawLead(g, tmpPageScale, obj, Xorg, Yorg)
            End Select
        Finally
            hDC = g.GetHdc().ToInt32()
        End Try
    End Sub

    ' 大括弧：左右の縦線と角の円弧（半径 GetR）、背景色、文字
    Private Sub DrawBrackets(ByVal g As Graphics, ByVal tmpPageScale As Single, ByVal obj As Object, ByVal Xorg As Single, ByVal Yorg As Single)
        Dim X1 As Single = Xorg + obj.PX1 * tmpPageScale
        Dim Y1 As Single = Yorg + obj.PY1 * tmpPageScale
        Dim X2 As Single = Xorg + obj.PX2 * tmpPageScale
        Dim Y2 As Single = Yorg + obj.PY2 * tmpPageScale
        ' All four corners are scaled into drawing coordinates before GetR, so the radius is in
        ' the same units as the path below.
        Dim r As Single = mBracketsObject.GetR(X1, Y1, X2, Y2)
        If obj.BackColorIndex <> mObjectCommon.PMColor.mm_TRANSPARENT Then
            Using br As SolidBrush = mObjectCommon.GetAlphaBlendSolidBrush(obj.FlagAlphaBlend, mObjectDraw.retColor(obj.BackColorIndex), obj.AlphaBlendPercent)
                g.FillRectangle(br, X1, Y1, X2 - X1, Y2 - Y1)
            End Using
        End If
        ' The outline is drawn only with a visible pen style and a positive radius. Each side is
        ' one figure: an arc starting at the top of its corner circle, a straight line, then an
        ' arc ending at the bottom. StartFigure keeps the left and right brackets from being
        ' joined. With X1 = 0 and r = 5, the left top hook runs from x = 5 to x = 0.
        If obj.PenStyle <> cPenStyle.mm_PS_NULL AndAlso r > 0 Then
            Using pen As Pen = NewObjectPen(obj)
                Using path As New Drawing2D.GraphicsPath
                    ' GDI+ angles run clockwise from the positive x axis, so 270 is the top of the
                    ' circle. A sweep of -90 ends at its left point (X1, Y1 + r), where the
                    ' vertical line starts.
                    path.AddArc(X1, Y1, 2 * r, 2 * r, 270, -90)
                    path.AddLine(X1, Y1 + r, X1, Y2 - r)
                    path.AddArc(X1, Y2 - 2 * r, 2 * r, 2 * r, 180, -90)
                    path.StartFigure()
                    path.AddArc(X2 - 2 * r, Y1, 2 * r, 2 * r, 270, 90)
                    path.AddLine(X2, Y1 + r, X2, Y2 - r)
                    path.AddArc(X2 - 2 * r, Y2 - 2 * r, 2 * r, 2 * r, 0, 90)
                    g.DrawPath(pen, path)
                End Using
            End Using
        End If
        If obj.FlagTextBoxShow Then
            ' The text is laid out against the scaled far corner (X2, Y2).
            GDIPlusmYokoTextBoxDraw.GDIPlusDrawYokoText(g, X2, Y2, tmpPageScale, tmpPageScale, obj, EnumObjectSelect.mm_Brackets, Xorg, Yorg)
        End If
    End Sub

    ' オブジェクトの線（色・太さ・線種）のペン
    Private Function NewObjectPen(ByVal obj As Object) As Pen
        ' The caller owns the returned pen and disposes it through Using.
        Dim pen As New Pen(cAlbum2.ToColor(mObjectDraw.retColor(obj.LineColorIndex)), mObjectDraw.retLineWeight(obj.LineWeightIndex))
        mObjectCommon.SetGDIPlusPenStyle(pen, obj.PenStyle)
        Return pen
    End Function

    ' クリップ画像（データフォルダの ClipFolder のファイル）。素材板は写真の決まった位置に置く
    Private Sub DrawClipPic(ByVal g As Graphics, ByVal tmpPageScale As Single, ByVal obj As Object, ByVal PicNum As Integer, ByVal Xorg As Single, ByVal Yorg As Single)
        Dim strFilePath As String = cPublicVar.m_AlbumDataFolderPath & ClipFolder & obj.FileName
        ' A missing file ends the call before anything is drawn, border included.
        If Not IO.File.Exists(strFilePath) Then Exit Sub
        Dim X1 As Single = Xorg + obj.PX1 * tmpPageScale
        Dim Y1 As Single = Yorg + obj.PY1 * tmpPageScale
        Dim X2 As Single = Xorg + obj.pX2 * tmpPageScale
        Dim Y2 As Single = Yorg + obj.pY2 * tmpPageScale
        ' The scaled corners, origin, scale and paper size go to GetAlbumBKBoardLocation before
        ' Dest is built, so Dest uses whatever corner values hold after that call.
        mBKBoard.GetAlbumBKBoardLocation(PicNum, obj, X1, Y1, X2, Y2, Xorg, Yorg, tmpPageScale, cPublicVar.m_FlagPaperSize)
        Dim Dest As New RectangleF(X1, Y1, X2 - X1, Y2 - Y1)
        ' Image.FromFile keeps the file open until the image is disposed. The Using block disposes
        ' it right after drawing, so the file is not left locked.
        Using img As Image = Image.FromFile(strFilePath), Attr As New ImageAttributes
            If obj.FlagAlphaBlend Then
                Dim cm As New ColorMatrix()
                ' A new ColorMatrix is the identity, so only alpha is scaled. AlphaBlendPercent 30
                ' gives alpha 0.7, and 100 gives 0, which draws nothing visible.
                cm.Matrix33 = (100 - obj.AlphaBlendPercent) / 100
                Attr.SetColorMatrix(cm)
            End If
            ' The target is rounded to whole pixels while the whole source image is used, so the
            ' picture is scaled to fit. The border below uses the unrounded Dest values.
            g.DrawImage(img, Rectangle.Round(Dest), 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, Attr)
        End Using
        If obj.PenStyle <> cPenStyle.mm_PS_NULL Then
            Using pen As Pen = NewObjectPen(obj)
                g.DrawRectangle(pen, Dest.X, Dest.Y, Dest.Width, Dest.Height)
            End Using
        End If
    End Sub

    ' ページ PageNum の写真枠の大きさ（CP = True でピクセル、False で mm）。用紙は tmpFlagPaperSize
    Public Sub GetAlbumPictureSize(ByVal PageNum As Integer, ByRef sPictureSize As SizeF, ByVal tmpFlagPaperSize As Integer, ByVal CP As Boolean)
        ' Both size routines gather the same fields into PageLayoutValues and share
        ' CalcAlbumPictureSize. This one reads the live page attributes and takes margins from the
        ' tables for the page's selected paper.
        Dim v As PageLayoutValues
        v.Style = cPageAttribute.GetLayoutStyle(PageNum)
        v.FlagTY = cPageAttribute.GetFlagTY(PageNum)
        v.FlagHeader = cPageAttribute.GetFlagHeader(PageNum)
        v.FlagTitle = cPageAttribute.GetFlagTitle(PageNum)
        v.FlagComment = cPageAttribute.GetFlagComment(PageNum)
        v.FlagFooter = cPageAttribute.GetFlagFooter(PageNum)
        v.TateNum = cPageAttribute.GetTateNum(PageNum)
        v.YokoNum = cPageAttribute.GetYokoNum(PageNum)
        ' HeadH and FootH include the header and footer position offsets, so FreeH later subtracts
        ' the full band.
        v.HeadH = cPageAttribute.GetHeadH(PageNum) + cPageAttribute.GetHPV(PageNum)
        v.FootH = cPageAttribute.GetFootH(PageNum) + cPageAttribute.GetFPV(PageNum)
        v.TitleH = cPageAttribute.GetTitleH(PageNum)
        v.CommentH = cPageAttribute.GetCommentH(PageNum)
        v.PPH = cPageAttribute.GetPPH(PageNum)
        v.PPV = cPageAttribute.GetPPV(PageNum)
        v.PCH = cPageAttribute.GetPCH(PageNum)
        v.PCV = cPageAttribute.GetPCV(PageNum)
        v.CommentMinW = cPageAttribute.GetCommentMinW(PageNum)
        v.nRatio = cPageAttribute.GetnRatio(PageNum)
        Dim SelectedPaper As Integer = cPageAttribute.GetFlagSelectedPaper(PageNum)
        v.LMargin = cPublicVar.Lmargin(SelectedPaper)
        v.RMargin = cPublicVar.Rmargin(SelectedPaper)
        v.UMargin = cPublicVar.Umargin(SelectedPaper)
        v.DMargin = cPublicVar.Dmargin(SelectedPaper)
        CalcAlbumPictureSize(v, sPictureSize, tmpFlagPaperSize, CP)
    End Sub

    ' GetAlbumPictureSize のグループ Index 版（ページの値は cAlbumMultiShow に退避したもの、向きは tmpFlagTY）
    Public Sub GetAlbumPictureSizeForEachGroup(ByVal Index As Integer, ByVal PageNum As Integer, ByRef sPictureSize As SizeF, ByVal tmpFlagPaperSize As Integer, ByVal tmpFlagTY As Integer, ByVal CP As Boolean)
        ' The gathering matches GetAlbumPictureSize, but the values come from those saved for
        ' group Index. The orientation comes from the argument instead of the page.
        Dim v As PageLayoutValues
        v.Style = cAlbumMultiShow.GetAlbumLayoutStyle(Index, PageNum)
        v.FlagTY = tmpFlagTY
        v.FlagHeader = cAlbumMultiShow.GetAlbumFlagHeader(Index, PageNum)
        v.FlagTitle = cAlbumMultiShow.GetAlbumFlagTitle(Index, PageNum)
        v.FlagComment = cAlbumMultiShow.GetAlbumFlagComment(Index, PageNum)
        v.FlagFooter = cAlbumMultiShow.GetAlbumFlagFooter(Index, PageNum)
        v.TateNum = cAlbumMultiShow.GetAlbumTateNum(Index, PageNum)
        v.YokoNum = cAlbumMultiShow.GetAlbumYokoNum(Index, PageNum)
        v.HeadH = cAlbumMultiShow.GetAlbumHeadH(Index, PageNum) + cAlbumMultiShow.GetAlbumHPV(Index, PageNum)
        v.FootH = cAlbumMultiShow.GetAlbumFootH(Index, PageNum) + cAlbumMultiShow.GetAlbumFPV(Index, PageNum)
        v.TitleH = cAlbumMultiShow.GetAlbumTitleH(Index, PageNum)
        v.CommentH = cAlbumMultiShow.GetAlbumCommentH(Index, PageNum)
        v.PPH = cAlbumMultiShow.GetAlbumPPH(Index, PageNum)
        v.PPV = cAlbumMultiShow.GetAlbumPPV(Index, PageNum)
        v.PCH = cAlbumMultiShow.GetAlbumPCH(Index, PageNum)
        v.PCV = cAlbumMultiShow.GetAlbumPCV(Index, PageNum)
        v.CommentMinW = cAlbumMultiShow.GetAlbumCommentMinW(Index, PageNum)
        v.nRatio = cAlbumMultiShow.GetAlbumnRatio(Index, PageNum)
        cAlbumMultiShow.GetAlbumMargin(Index, PageNum, v.LMargin, v.RMargin, v.UMargin, v.DMargin)
        CalcAlbumPictureSize(v, sPictureSize, tmpFlagPaperSize, CP)
    End Sub

    ' 写真枠の大きさの計算に使うページの値（長さは mm、HeadH / FootH は位置の余白込み）
    Private Structure PageLayoutValues
        Dim Style As Integer
        Dim FlagTY As Integer
        Dim FlagHeader As Boolean, FlagTitle As Boolean, FlagComment As Boolean, FlagFooter As Boolean
        Dim TateNum As Integer, YokoNum As Integer
        Dim HeadH As Single, FootH As Single, TitleH As Single, CommentH As Single
        Dim PPH As Single, PPV As Single, PCH As Single, PCV As Single, CommentMinW As Single
        Dim nRatio As Single
        Dim LMargin As Single, RMargin As Single, UMargin As Single, DMargin As Single
    End Structure

    ' レイアウト 1～4 の写真枠（GetAlbumCommentSize と同じ割り付け）：1 行の高さと 1 列の幅から
    ' 縦横比 nRatio（幅 / 高さ）で収まる小さい方。その他のレイアウトは sPictureSize を変えない
    Private Sub CalcAlbumPictureSize(ByVal v As PageLayoutValues, ByRef sPictureSize As SizeF, ByVal tmpFlagPaperSize As Integer, ByVal CP As Boolean)
        Dim PageWidth, PageHeight As Single
        Dim RowH, ColW As Single
        Dim SideW As Single = 0
        Dim BelowH As Single = 0
        ' Page width and height come from the paper kind and orientation. The mm lengths below are
        ' subtracted from them.
        cAlbum1.GetAlbumPaperSizeEx(tmpFlagPaperSize, v.FlagTY, PageWidth, PageHeight, True)

        ' A shown title reserves its height plus 1. Style 4 takes that 1 back when a title is
        ' shown without a comment.
        Dim TitleH As Single = If(v.FlagTitle, v.TitleH + 1, 0)
        Dim CommentH As Single = If(v.FlagComment, v.CommentH, 0)
        ' フッタが無いときも下に 1 残す
        Dim FreeH As Single = PageHeight - v.UMargin - v.DMargin - If(v.FlagHeader, v.HeadH, 0) - If(v.FlagFooter, v.FootH, 1)
        Select Case v.Style
            Case 1      '題名・コメントとも写真の横
                ' In style 1, a side column of PCH plus CommentMinW is reserved beside every photo
                ' when either the title or the comment is shown.
                If v.FlagTitle OrElse v.FlagComment Then SideW = v.PCH + v.CommentMinW
            Case 2      '題名は写真の上、コメントは横
                If v.FlagComment Then SideW = v.PCH + v.CommentMinW
                BelowH = TitleH
            Case 3      '題名・コメントとも写真の下
                ' Example: title height 8 (9 with the extra 1), comment height 20 and PCV 2 give
                ' BelowH = 31 under every row.
                BelowH = TitleH + CommentH + If(v.FlagComment, v.PCV, 0)
            Case 4
                If v.FlagTitle AndAlso Not v.FlagComment Then TitleH -= 1
                BelowH = TitleH + CommentH + If(v.FlagTitle OrElse v.FlagComment, v.PCV, 0)
            Case Else
                Exit Sub
        End Select
        ' Every row gives up BelowH, and TateNum - 1 gaps separate the rows. With FreeH 256,
        ' TateNum 2, PPV 5 and BelowH 31: (256 - 5 - 62) / 2 = 94.5.
        RowH = (FreeH - (v.TateNum - 1) * v.PPV - v.TateNum * BelowH) / v.TateNum
        ' With page width 210, side margins of 10 each, YokoNum 2, SideW 0 and PPH 5: (210 - 20 -
        ' 0 - 5) / 2 = 92.5.
        ColW = (PageWidth - v.LMargin - v.RMargin - v.YokoNum * SideW - (v.YokoNum - 1) * v.PPH) / v.YokoNum

        ' The photo first takes the full row height, and if that makes it too wide it takes the
        ' column width instead. Continuing the example with nRatio 1.5: 94.5 * 1.5 = 141.75
        ' exceeds 92.5, so W = 92.5 and H = 92.5 / 1.5, about 61.67.
        Dim W As Single = RowH * v.nRatio
        Dim H As Single = RowH
        If W > ColW Then
            W = ColW
            H = ColW / v.nRatio
        End If
        ' Pixel output scales width and height by separate X and Y factors.
        If CP Then
            sPictureSize = New SizeF(W * cPublicVar.CMillToPixelX, H * cPublicVar.CMillToPixelY)
        Else
            sPictureSize = New SizeF(W, H)
        End If
    End Sub

End Module
