' オブジェクト共通モジュール：オブジェクト種別・線種・文字配置の列挙、ペン／ブラシの生成、選択状態
Module mObjectCommon

    ' オブジェクトの種類（グループのメンバー種別としてアルバムファイルに数値で保存される）
    ' 値はアルバムの「オートシェイプ(…個数)」ブロックの並び順。13 は寸法
    Public Enum EnumObjectSelect
        mm_YokoTextBox = 0
        mm_TateTextBox = 1
        mm_Arrow = 2
        mm_Ellipse = 3
        mm_Rect = 4
        mm_Line = 5
        mm_Brackets = 6
        mm_CurlyBrace = 7
        mm_LeftBracket = 8
        mm_ClipPic = 9
        mm_LineBalloon = 10
        mm_Polygon = 11
        mm_Group = 12
        mm_Pole = 14
        mm_Lead = 15
        mm_AddLine = 16
    End Enum

    ' 線種（アルバムファイルに数値で保存される。Win32 の PS_* と同じ値、角点線のみ独自）
    Public Enum cPenStyle
        mm_PS_SOLID = 0
        mm_PS_DASH = 1
        mm_PS_DOT = 2
        mm_PS_DASHDOT = 3
        mm_PS_DASHDOTDOT = 4
        mm_PS_NULL = 5
        mm_PS_FLATDOT = 6
    End Enum

    ' 水平配置（豆図の配置 cAlbumMamezuArray.MamezuAlignH と同じ値：左 0、右 1、中央 2）
    Public Enum nAlignH
        mm_hLeft = 0
        mm_hRight = 1
        mm_Center = 2
    End Enum

    ' 垂直配置（上 0、下 1、中央 2）
    Public Enum nAlignV
        mm_vUp = 0
        mm_vDown = 1
        mm_vCenter = 2
    End Enum

    ' 色インデックス（retColor の -1 = 無色）
    Public Enum PMColor
        mm_TRANSPARENT = -1
    End Enum

    Public Enum EnumImageKind
        MM_API
    End Enum

    Public Structure LOGBRUSH
        Dim lbStyle As Integer
        Dim lbColor As Integer
        Dim lbHatch As Integer
    End Structure

    ' 新規オブジェクトの線種
    Public Const InitPenStyle As cPenStyle = cPenStyle.mm_PS_SOLID

    ' 選択中のオブジェクト：(0, n) = 種類 EnumObjectSelect、(1, n) = オブジェクト番号
    Public SelectedObjectClass(,) As Integer

    Public m_OldImageKind As EnumImageKind

    Public Function SelectedObjectClassIncludeClass(ByVal tmpObjectSelect As EnumObjectSelect) As Boolean
        For i As Integer = 0 To cDrawPicture.GetUbound(SelectedObjectClass, 1)
            If SelectedObjectClass(0, i) = tmpObjectSelect Then Return True
        Next
        Return False
    End Function

    ' API 描画用のペンを作る。太さはポイント、1 ピクセル未満は 1 ピクセル
    Public Function SetPenStyle(ByVal PenStyle As cPenStyle, ByVal LineWeight As Single, ByVal LineColor As Integer) As Integer
        ' CInt rounds half to even. With a factor of 2, a weight of 0.25 pt gives CInt(0.5) = 0,
        ' which is then raised to 1.
        Dim nWidth As Integer = CInt(LineWeight * cPublicVar.CPointToPixelX)
        If nWidth < 1 Then nWidth = 1
        ' Win32 has no flat-dot pen and reads 6 as PS_INSIDEFRAME, a solid pen, so the API path
        ' draws this style as an ordinary dot; only SetGDIPlusPenStyle gives the flat look.
        If PenStyle = cPenStyle.mm_PS_FLATDOT Then PenStyle = cPenStyle.mm_PS_DOT
        Return cAPIFunctions.CreatePen(PenStyle, nWidth, LineColor)
    End Function

    ' GDI+ のペンに線種を設定する。点・破線の長さは線幅の倍数（回転楕円の点線描画と同じ比率）
    Public Sub SetGDIPlusPenStyle(ByVal pen As Pen, ByVal PenStyle As cPenStyle)
        ' Flat is set first so that only the dot case leaves round caps, even when the same pen
        ' was styled before.
        pen.DashCap = Drawing2D.DashCap.Flat
        Select Case PenStyle
            Case cPenStyle.mm_PS_SOLID
                pen.DashStyle = Drawing2D.DashStyle.Solid
            Case cPenStyle.mm_PS_DOT
                ' Pattern lengths are multiples of the pen width: at width 3, {2, 2} gives 6-pixel
                ' dashes and 6-pixel gaps. The round caps are all that separate this style from
                ' mm_PS_FLATDOT.
                pen.DashPattern = New Single() {2, 2}
                pen.DashCap = Drawing2D.DashCap.Round
            Case cPenStyle.mm_PS_FLATDOT
                pen.DashPattern = New Single() {2, 2}
            Case cPenStyle.mm_PS_DASH
                pen.DashPattern = New Single() {4, 4}
            Case cPenStyle.mm_PS_DASHDOT
                pen.DashPattern = New Single() {6, 4, 2, 4}
            Case cPenStyle.mm_PS_DASHDOTDOT
                ' This is the only dashed style left to the GDI+ built-in pattern.
                pen.DashStyle = Drawing2D.DashStyle.DashDotDot
            Case cPenStyle.mm_PS_NULL
                ' The dash settings stay as they were, and the pen's colour is overwritten, so the
                ' caller's pen stays transparent afterwards.
                pen.Color = Color.Transparent
        End Select
    End Sub

    ' GDI+ の標準の破線種を設定する（罫線用）
    Public Sub SetGDIPlusDashStyle(ByVal pen As Pen, ByVal PenStyle As cPenStyle)
        ' Unlike SetGDIPlusPenStyle, this leaves DashCap alone and maps both dot styles to the
        ' built-in Dot.
        Select Case PenStyle
            Case cPenStyle.mm_PS_SOLID
                pen.DashStyle = Drawing2D.DashStyle.Solid
            Case cPenStyle.mm_PS_DOT, cPenStyle.mm_PS_FLATDOT
                pen.DashStyle = Drawing2D.DashStyle.Dot
            Case cPenStyle.mm_PS_DASH
                pen.DashStyle = Drawing2D.DashStyle.Dash
            Case cPenStyle.mm_PS_DASHDOT
                pen.DashStyle = Drawing2D.DashStyle.DashDot
            Case cPenStyle.mm_PS_DASHDOTDOT
                pen.DashStyle = Drawing2D.DashStyle.DashDotDot
            Case cPenStyle.mm_PS_NULL
                pen.Color = Color.Transparent
        End Select
    End Sub

    ' 背景のブラシ。透過ありなら AlphaBlendPercent（透過率 %）だけ透ける
    Public Function GetAlphaBlendSolidBrush(ByVal FlagAlphaBlend As Boolean, ByVal BackColor As Integer, ByVal AlphaBlendPercent As Single) As SolidBrush
        Dim col As Color = cAlbum2.ToColor(BackColor)
        If FlagAlphaBlend Then
            ' Alpha is 255 × (100 − percent) / 100. 30% gives CInt(178.5) = 178, 0% gives 255 and
            ' 100% gives 0. A percent outside 0 to 100 gives an alpha that FromArgb rejects.
            Return New SolidBrush(Color.FromArgb(CInt(255 * (100 - AlphaBlendPercent) / 100), col))
        End If
        Return New SolidBrush(col)
    End Function

    ' lbStyle 0 = 塗りつぶし、1 = 空ブラシ
    Public Function CreateBrushIndirect(ByVal lpLogBrush As LOGBRUSH) As Integer
        ' lbStyle 1 matches Win32 BS_NULL. Every other value gives a solid brush of lbColor. The
        ' stock brush is shared, while CreateSolidBrush makes a new one.
        If lpLogBrush.lbStyle = 1 Then Return cAPIFunctions.GetStockObject(NULL_BRUSH)
        Return cAPIFunctions.CreateSolidBrush(lpLogBrush.lbColor)
    End Function
    ''' <summary>
    ''' Win32 stock-object index of the hollow brush.
    ''' </summary>
    Private Const NULL_BRUSH As Integer = 5

    ' 矩形を背景色でアルファブレンド描画する（透過率は m_AlphaBlendPercent）
    Public Sub DrawGDIAlphaBlend(ByVal pHDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal BackColor As Integer)
        ' The Graphics only wraps the caller's DC, so disposing it does not release that DC.
        Using g As Graphics = Graphics.FromHdc(New IntPtr(pHDC)), br As SolidBrush = GetAlphaBlendSolidBrush(True, BackColor, m_AlphaBlendPercent)
            g.FillRectangle(br, X, Y, nWidth, nHeight)
        End Using
    End Sub

    ' ExtFloodFill の開始点：オブジェクトの内側（左括弧は括弧の幅 Offset を除く）と写真の表示範囲の重なりの中心
    Public Sub GetExtFloodFillPoint(ByVal PicRect As cAPIFunctions.RECTEx, ByVal ObjRect As cAPIFunctions.RECTEx, ByVal Offset As Single, ByVal tmpObjectSelect As EnumObjectSelect, ByRef X As Single, ByRef Y As Single)
        ' Example with left, top, right, bottom: PicRect (0, 0, 100, 100) and ObjRect (50, −20,
        ' 150, 60) give L 50, R 100, T 0, B 60, so the point is (75, 30). A left bracket with
        ' Offset 10 moves X to 80. If the rectangles do not overlap, the point falls between them.
        Dim L As Single = ObjRect.intLeft
        If tmpObjectSelect = EnumObjectSelect.mm_LeftBracket Then L += Offset
        L = Math.Max(L, PicRect.intLeft)
        Dim R As Single = Math.Min(ObjRect.intRight, PicRect.intRight)
        Dim T As Single = Math.Max(ObjRect.intTop, PicRect.intTop)
        Dim B As Single = Math.Min(ObjRect.intBottom, PicRect.intBottom)
        X = (L + R) / 2
        Y = (T + B) / 2
    End Sub

    ' hBitmap の複製を作る（呼び出し側が DeleteObject する）
    Public Function CopyBitmap(ByVal hBitmap As Integer) As Integer
        ' FromHbitmap copies the image and GetHbitmap makes a new GDI bitmap. Disposing bmp when
        ' Using ends, even after Return, therefore leaves both handles alive.
        Using bmp As Bitmap = Image.FromHbitmap(New IntPtr(hBitmap))
            Return bmp.GetHbitmap().ToInt32()
        End Using
    End Function

End Module
