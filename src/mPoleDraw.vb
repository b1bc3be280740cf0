' Draws a pole object as a long band split into alternating fore and back colour stripes at a
' fixed real-world interval, then outlines it. DrawPole scales and offsets the object's end points
' and converts interval and excluded distance from the object's real-world Distance to pixels. It
' builds every quad in local coordinates along the pole axis and turns it with
' mArrowObject.RotateXY around the midpoint. Consecutive quads share an edge, so the stripes tile
' the band without gaps.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Module mPoleDraw
	
	Public Const m_EndRightAngle As Single = 60 / 180 * Math.PI
    Public Sub DrawPole(ByVal g As Graphics, ByVal tmpPageScale As Single, ByVal cObject As cPole, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)
        Dim PXB As Single
        Dim PYB As Single
        Dim PX1 As Single
        Dim PY1 As Single
        Dim PX2 As Single
        Dim PY2 As Single
        Dim PcolorOut As Color
        Dim PWidthOut As Single
        Dim Pcolor As Color
        Dim PcolorBack As Color
        Dim PcolorBackExist As Boolean

        Dim SmoothingMode As System.Drawing.Drawing2D.SmoothingMode

        Dim zArrayX2(3) As PointF
        Dim zCurveArea(3) As PointF

        Dim Distance As Single
        Dim PoleWidth As Single
        Dim PoleInterval As Single
        Dim ExcludedDistance As Single
        Dim PenStyle As mObjectCommon.cPenStyle
        Dim BrushFore As System.Drawing.SolidBrush
        Dim BrushBack As System.Drawing.SolidBrush

        ' The caller's smoothing mode is saved and restored at the end so antialiasing does not
        ' carry over into later drawing on g.
        SmoothingMode = g.SmoothingMode
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        With cObject
            PX1 = Xorg + .PX1 * tmpPageScale
            PY1 = Yorg + .PY1 * tmpPageScale
            PX2 = Xorg + .PX2 * tmpPageScale
            PY2 = Yorg + .PY2 * tmpPageScale

            ' 線幅設定（PenStyleEnableのIF中からこの位置に移動）
            PWidthOut = mObjectDraw.retLineWeight(.LineWeightIndex) * tmpPageScale

            PcolorOut = cAlbum2.ToColor(mObjectDraw.retColor(.LineColorIndex))

            ' A back colour index of -1 means none, and the stripes that would use it are left
            ' unfilled.
            PcolorBackExist = (.PoleBackColorIndex <> -1)
            If PcolorBackExist Then PcolorBack = cAlbum2.ToColor(mObjectDraw.retColor(.PoleBackColorIndex))
            Pcolor = cAlbum2.ToColor(mObjectDraw.retColor(.PoleForeColorIndex))


            Distance = .Distance
            PoleWidth = .PoleWidth * cPublicVar.CMillToPixelX * tmpPageScale
            ' Width is stored in millimetres; it is converted to pixels at the page scale and held
            ' at no less than 2 px so it stays visible.
            If PoleWidth < 2 Then PoleWidth = 2

            PoleInterval = .PoleInterval

            ExcludedDistance = .ExcludedDistance

            PenStyle = .PenStyle
            '始まり色の設定（前景色白背景黒のとき、前が白で始まる）
            If .StartColorIndex = 0 Then
                ' Index 0 starts with the fore colour; otherwise the colours swap, so the first
                ' stripe uses the back colour and BrushFore is Nothing when there is none.
                BrushFore = New SolidBrush(Pcolor)
                If PcolorBackExist Then
                    BrushBack = New SolidBrush(PcolorBack)
                Else
                    BrushBack = Nothing
                End If
            Else
                If PcolorBackExist Then
                    BrushFore = New SolidBrush(PcolorBack)
                Else
                    BrushFore = Nothing
                End If

                BrushBack = New SolidBrush(Pcolor)
            End If

        End With

        ' The midpoint is the rotation centre, with local x running from -PLenA/2 to +PLenA/2.
        ' Interval and excluded distance are then scaled by PLenA/Distance, e.g. a 200 px pole of
        ' Distance 10 turns interval 2 into 40 px.
        PXB = (PX1 + PX2) / 2
        PYB = (PY1 + PY2) / 2

        Dim PLenA As Single     'ポールの全長
        Dim PDeg As Double      'ポールの傾き
        Dim PRightAngleShift As Single

        ' ***ポールの長さを求める
        PLenA = Math.Sqrt((PX1 - PX2) * (PX1 - PX2) + (PY1 - PY2) * (PY1 - PY2))

        'ポール間隔を実寸に合わせる
        PoleInterval *= PLenA / Distance

        '最初の鉄塔から除外距離
        ExcludedDistance *= PLenA / Distance

        ' ***ポールの角度を求める。
        PDeg = mPoleObject.GetPoleAngle(PX1, PY1, PX2, PY2)

        '直角の場合
        If cObject.FlagEndRightAngle Then
            PRightAngleShift = 0
        Else
            ' Shifts each end's two corners along the axis in opposite directions by half the
            ' width times the tangent of the angle, slanting the cuts; tan 60° ≈ 1.73 caps the
            ' shift near 0.87 of the width.
            If (PDeg >= -m_EndRightAngle And PDeg <= m_EndRightAngle) Then
                '下の方を表示
                PRightAngleShift = CSng(-PoleWidth / 2 * Math.Tan(PDeg))
            Else
                '右の方を表示
                PRightAngleShift = 0
            End If
        End If

        ' ExcludedLen is the length of the first band. It is chosen so band boundaries fall on
        ' whole intervals counted from a point ExcludedDistance before the first end. Example:
        ' interval 20 px and excluded 50 px give Ceiling(2.5) · 20 - 50 = 10 px. Excluded 0 gives a
        ' full 20 px first band.
        Dim ExcludedLen As Single   '除外距離（再計算）
        Dim StartPole As Single     '始まりのポール一本の位置
        ' Stripe boundaries after the first band: length 100, interval 20 and first band 10 give
        ' Floor(90 / 20) = 4, so stripes end at 10, 30, 50, 70 and 90, and a last one runs to 100.
        Dim PoleNum As Integer      'ポールの本数
        Dim ZX As Single
        Dim ZY As Single

        '除外距離（再計算）
        If (ExcludedDistance < PoleInterval) Then

            ' Within one interval the first band is its remainder, e.g. 20 - 5 = 15 px; in the
            ' other branch an exact multiple such as excluded 40 with interval 20 gives 0, an
            ' empty first band.
            ExcludedLen = PoleInterval - ExcludedDistance

        Else
            '間隔より長い場合
            ExcludedLen = -VB.Int(-ExcludedDistance / PoleInterval) * PoleInterval - ExcludedDistance
        End If

        'ポールの本数
        PoleNum = CInt(Math.Floor((PLenA - ExcludedLen) / PoleInterval))

        ' ***ポール電柱1***************
        StartPole = -PLenA / 2 - PRightAngleShift
        Dim ZXa As Single
        ZXa = PoleWidth / 2
        ' The +width corner takes -PRightAngleShift and the -width corner +PRightAngleShift at
        ' both ends and at every boundary, so all cuts are parallel.
        mArrowObject.RotateXY(StartPole, ZXa, PDeg, ZX, ZY)

        ' 電柱終点(1+)
        zArrayX2(0).X = ZX + PXB
        zArrayX2(0).Y = ZY + PYB

        StartPole = -PLenA / 2 + PRightAngleShift
        ZXa = -PoleWidth / 2
        mArrowObject.RotateXY(StartPole, ZXa, PDeg, ZX, ZY)

        ' 電柱始点（1-）
        zArrayX2(1).X = ZX + PXB
        zArrayX2(1).Y = ZY + PYB

        ' The first-end corners form half of the outline polygon drawn at the end.
        zCurveArea(0) = zArrayX2(0) 'セカンド・テーブルの終わり/ファースト・テーブルの始まり
        zCurveArea(1) = zArrayX2(1)

        StartPole = (-PLenA / 2) + ExcludedLen + PRightAngleShift
        ZXa = -PoleWidth / 2
        mArrowObject.RotateXY(StartPole, ZXa, PDeg, ZX, ZY)

        ' 電柱始点始番
        zArrayX2(2).X = ZX + PXB
        zArrayX2(2).Y = ZY + PYB

        StartPole = (-PLenA / 2) + ExcludedLen - PRightAngleShift
        ZXa = PoleWidth / 2
        mArrowObject.RotateXY(StartPole, ZXa, PDeg, ZX, ZY)

        ' 電柱終点始番
        zArrayX2(3).X = ZX + PXB
        zArrayX2(3).Y = ZY + PYB

        If Not BrushFore Is Nothing Then
            g.FillPolygon(BrushFore, zArrayX2)
        End If

        ' The new boundary becomes the old edge of the next quad; 3 goes to 0 and 2 to 1 so the
        ' corners stay in order around the quad and it does not cross itself.
        zArrayX2(0) = zArrayX2(3)
        zArrayX2(1) = zArrayX2(2)

        '*** ポール中間（1-3）*****************************
        Dim i1 As Integer
        For i1 = 1 To PoleNum

            StartPole = (-PLenA / 2) + ExcludedLen + i1 * PoleInterval + PRightAngleShift
            ZXa = -PoleWidth / 2
            mArrowObject.RotateXY(StartPole, ZXa, PDeg, ZX, ZY)

            ' 電柱始点（1ーの次）
            zArrayX2(2).X = ZX + PXB
            zArrayX2(2).Y = ZY + PYB

            StartPole = (-PLenA / 2) + ExcludedLen + i1 * PoleInterval - PRightAngleShift
            ZXa = PoleWidth / 2
            mArrowObject.RotateXY(StartPole, ZXa, PDeg, ZX, ZY)

            '電柱終点（1ーの次）
            zArrayX2(3).X = ZX + PXB
            zArrayX2(3).Y = ZY + PYB
            ' Odd stripes take the back brush and even ones the fore brush, continuing the
            ' alternation from the first band.
            If i1 Mod 2 = 0 Then
                If Not BrushFore Is Nothing Then
                    g.FillPolygon(BrushFore, zArrayX2)
                End If
            Else
                If Not BrushBack Is Nothing Then
                    g.FillPolygon(BrushBack, zArrayX2)
                End If
            End If

            'セカンド・テーブルの終わり/ファースト・テーブルの始まり
            zArrayX2(0) = zArrayX2(3)
            zArrayX2(1) = zArrayX2(2)
        Next i1
        '*** ポール中間（1-3）*****************************

        ' ***ポール電柱2***************
        ZXa = -PoleWidth / 2
        StartPole = PLenA / 2 + PRightAngleShift
        mArrowObject.RotateXY(StartPole, ZXa, PDeg, ZX, ZY)

        ' 電柱終点(2+)
        zArrayX2(2).X = ZX + PXB
        zArrayX2(2).Y = ZY + PYB

        ZXa = PoleWidth / 2
        StartPole = PLenA / 2 - PRightAngleShift
        mArrowObject.RotateXY(StartPole, ZXa, PDeg, ZX, ZY)

        ' 電柱始点（2-）
        zArrayX2(3).X = ZX + PXB
        zArrayX2(3).Y = ZY + PYB

        zCurveArea(2) = zArrayX2(2) 'セカンド・テーブルの終わり/ファースト・テーブルの始まり
        zCurveArea(3) = zArrayX2(3)

        ' The last band follows stripe PoleNum, so it takes the back brush after an even count and
        ' the fore brush after an odd one; in the example with 4 boundaries it is back.
        If PoleNum Mod 2 = 0 Then
            If Not BrushBack Is Nothing Then
                g.FillPolygon(BrushBack, zArrayX2)
            End If
        Else
            If Not BrushFore Is Nothing Then
                g.FillPolygon(BrushFore, zArrayX2)
            End If
        End If

        ' The outline uses the line colour and weight and is skipped for the null pen style; the
        ' brushes are disposed only after it.
        If PenStyle <> mObjectCommon.cPenStyle.mm_PS_NULL Then
            Using p As New Pen(PcolorOut, PWidthOut)
                g.DrawPolygon(p, zCurveArea)
            End Using
        End If
        If Not BrushFore Is Nothing Then BrushFore.Dispose()
        If Not BrushBack Is Nothing Then BrushBack.Dispose()
        g.SmoothingMode = SmoothingMode

    End Sub
End Module
