' Geometry helpers for pole objects: the direction angle used when drawing, the mapping between
' interval values and list indices, a resize cursor chosen from the direction, a hit test, and the
' handle square at either end. The hit test and the handle code rebuild the pole as a rectangle
' around the midpoint of its end points with mArrowObject.RotateXY. Both first widen thin poles to
' 3 mm so they stay easy to hit.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms.Cursors
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Module mPoleObject

    Public Enum EnumTargetPoleClass
        MM_NewPoleClass
        MM_SelectedSinglePoleLinkClass
        MM_SelectedMultiplePoleLinkClass
        MM_SelectedMeasurePoleClass
    End Enum

    ' 終端の初期値
    Public colPole(1) As Hashtable
    Public PoleNum(1) As Integer
    Public m_FlagPole1 As Boolean = False
    Public m_FlagPole2 As Boolean = False

    ' ポール終端の半径
    Public Const m_Pole1Radius As Double = 4
    Public Const m_MinPoleWidth As Integer = 2

    '鉄塔のオブジェクト・エレメント
    Public m_PoleX1 As Single
    Public m_PoleY1 As Single
    Public m_PoleX2 As Single
    Public m_PoleY2 As Single

    Public TargetPoleClass As EnumTargetPoleClass

    ''' <summary>
    ''' Matches Math.Atan2(Y2 - Y1, X2 - X1) with Y growing downward, in radians; e.g. (0,0) to
    ''' (10,-10) gives -π/4 and (0,0) to (0,5) gives π/2, while a leftward horizontal line gives -π
    ''' and coincident points -π/2.
    ''' </summary>
    Public Function GetPoleAngle(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) As Single
        '逆方向だから注意
        '第一象限
        If X2 > X1 And Y2 <= Y1 Then
            GetPoleAngle = -1 * Math.Atan((Y1 - Y2) / (X2 - X1))
        ElseIf X2 < X1 And Y2 <= Y1 Then
            '第四象限
            GetPoleAngle = Math.Atan((Y1 - Y2) / (X1 - X2)) - Math.PI
        ElseIf X2 < X1 And Y1 <= Y2 Then
            '第三象限
            GetPoleAngle = Math.PI - Math.Atan((Y2 - Y1) / (X1 - X2))
        ElseIf X2 > X1 And Y1 <= Y2 Then
            '第二象限
            GetPoleAngle = Math.Atan((Y2 - Y1) / (X2 - X1))
        ElseIf X1 = X2 Then
            '垂直
            If Y1 < Y2 Then
                GetPoleAngle = 90 / 180 * Math.PI
            Else
                GetPoleAngle = -90 / 180 * Math.PI
            End If
        End If
    End Function

    ''' <summary>
    ''' Inverse of GetPoleInterval for its twelve values; the Select matches exact floating values,
    ''' and any other value returns the Integer default 0.
    ''' </summary>
    Public Function GetPoleIntervalIndex(ByVal PoleInterval As Single) As Integer

        Select Case PoleInterval
            Case 0.1F
                Return 0
            Case 0.2F
                Return 1
            Case 0.5
                Return 2
            Case 1.0
                Return 3
            Case 1.5
                Return 4
            Case 2.0
                Return 5
            Case 2.5
                Return 6
            Case 3.0
                Return 7
            Case 3.5
                Return 8
            Case 4.0
                Return 9
            Case 4.5
                Return 10
            Case 5.0
                Return 11
        End Select

    End Function

    ''' <summary>
    ''' Maps list indices 0 to 11 to intervals 0.1 to 5.0; any other index returns 0.
    ''' </summary>
    Public Function GetPoleInterval(ByVal Index As Integer) As Single
        Select Case Index
            Case 0
                Return 0.1
            Case 1
                Return 0.2
            Case 2
                Return 0.5
            Case 3
                Return 1.0
            Case 4
                Return 1.5
            Case 5
                Return 2.0
            Case 6
                Return 2.5
            Case 7
                Return 3.0
            Case 8
                Return 3.5
            Case 9
                Return 4.0
            Case 10
                Return 4.5
            Case 11
                Return 5.0
        End Select
    End Function

    ''' <summary>
    ''' Turns the direction into an angle from 0 to 2π, with straight down as 0 and right as 3π/2,
    ''' then picks a resize cursor by 22.5° sector; e.g. pointing right gives sector 12 and SizeWE.
    ''' </summary>
    Private Function GetPoleDirectionCursor(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) As Cursor
        Dim wD1 As Double
        Dim wI As Integer
        If X2 > X1 Then
            wD1 = 4.7123889798 + Math.Atan((Y2 - Y1) / (X2 - X1))
        ElseIf X2 < X1 Then
            wD1 = 1.5707963266 + Math.Atan((Y2 - Y1) / (X2 - X1))
        Else
            If Y2 > Y1 Then
                wD1 = 0
            Else
                wD1 = 3.1415926532
            End If
        End If

        Dim wD2 As Double = 22.5 / 180.0 * Math.PI
        ' Assigning a Double to an Integer rounds to nearest with halves to even, so each sector
        ' centres on a multiple of 22.5°; shared bounds such as 1, 3, 9 and 11 go to the first
        ' branch that lists them.
        wI = wD1 / wD2
        wD1 = wI * wD2
        If wI >= 15 Or wI <= 1 Or (wI >= 7 And wI <= 9) Then
            Return Cursors.SizeNS
        ElseIf wI >= 1 And wI <= 3 Or (wI >= 9 And wI <= 11) Then
            Return Cursors.SizeNESW
        ElseIf wI >= 3 And wI <= 5 Or (wI >= 11 And wI <= 13) Then
            Return Cursors.SizeWE
        Else
            Return Cursors.SizeNWSE
        End If
    End Function

    Private Function IsPtInPole(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal X As Single, ByVal Y As Single, ByVal PoleWidth As Single) As Boolean
        Dim pts(3) As Point
        Dim Hcenter As Single
        Dim Vcenter As Single
        Dim wRadian As Double
        Dim Vlen As Single
        Dim ptWork As Point
        Dim XOffSet1 As Single
        Dim XOffSet2 As Single
        Dim YOffSet1 As Single
        Dim YOffSet2 As Single

        ' A width below 3 mm in pixels is raised to 3 mm, giving thin poles a larger target.
        If PoleWidth < 3 * CMillToPixelX Then
            PoleWidth = 3 * CMillToPixelX
        End If
        Hcenter = (X1 + X2) / 2
        Vcenter = (Y1 + Y2) / 2

        ' ***ポールの長さを求める
        Vlen = Math.Sqrt((X1 - X2) * (X1 - X2) + (Y1 - Y2) * (Y1 - Y2))

        ' ***ポールの角度を求める。
        If (X2 <> X1) Then
            ' Atan gives the axis only up to direction, which is enough because the rectangle is
            ' symmetric about its centre, so swapping the end points yields the same shape.
            wRadian = Math.Atan((Y2 - Y1) / (X2 - X1))
        Else
            '垂直の場合はＰＩ／２となる。
            wRadian = Math.PI / 2
        End If

        ' ***ポール電柱1***************
        ' 電柱終点(1)
        mArrowObject.RotateXY(-Vlen / 2, PoleWidth / 2, wRadian, XOffSet1, YOffSet1)
        ' 電柱始点（1ーの始番）
        mArrowObject.RotateXY(-Vlen / 2, -PoleWidth / 2, wRadian, XOffSet2, YOffSet2)
        pts(0).X = CInt(Hcenter + XOffSet1)
        pts(0).Y = CInt(Vcenter + YOffSet1)
        pts(1).X = CInt(Hcenter + XOffSet2)
        pts(1).Y = CInt(Vcenter + YOffSet2)

        ' ***ポール電柱2***************
        ' 電柱終点(2)
        mArrowObject.RotateXY(Vlen / 2, PoleWidth / 2, wRadian, XOffSet1, YOffSet1)
        ' 電柱始点（2ーの始番）
        mArrowObject.RotateXY(Vlen / 2, -PoleWidth / 2, wRadian, XOffSet2, YOffSet2)
        ' Far-end corners are stored as 3 and 2 so the points run 0, 1, 2, 3 around the rectangle
        ' instead of across it.
        pts(3).X = CInt(Hcenter + XOffSet1)
        pts(3).Y = CInt(Vcenter + YOffSet1)
        pts(2).X = CInt(Hcenter + XOffSet2)
        pts(2).Y = CInt(Vcenter + YOffSet2)
        ptWork.X = X
        ptWork.Y = Y
        If cDrawPicture.IsPointInPolygon(ptWork, 4, pts(0)) Then
            Return True
        End If
        Return False
    End Function

    Public Sub DrawPoleBorderLine(ByVal Pict As PictureBox, ByVal KeyValues As Keys, ByVal X As Single, ByVal Y As Single)

    End Sub

    '******************************************************************************
    '* 機能　: ポール終端を選択された場合に表示する
    Private Function GetHandleRect(ByVal FlagLeftOrRight As Boolean, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal PoleWidth As Single) As cAPIFunctions.RECTEx
        ' Builds a square of side PoleWidth, at least 3 mm, centred half a width beyond one end on
        ' the axis so it just touches that end; True picks the end at -Vlen/2, False the one at
        ' +Vlen/2, by axis position rather than by argument order.
        Dim Hcenter As Single
        Dim Vcenter As Single
        Dim wRadian As Double
        Dim Vlen As Single
        Dim rc As cAPIFunctions.RECTEx
        Dim XOffSet As Single
        Dim YOffSet As Single
        Dim X1wk As Single
        Dim Y1wk As Single

        If PoleWidth < 3 * CMillToPixelX Then
            PoleWidth = 3 * CMillToPixelX
        End If
        Hcenter = (X1 + X2) / 2
        Vcenter = (Y1 + Y2) / 2

        ' ***ポールの長さを求める
        Vlen = Math.Sqrt((X1 - X2) * (X1 - X2) + (Y1 - Y2) * (Y1 - Y2))

        ' ***ポールの角度を求める。
        If (X2 <> X1) Then
            wRadian = Math.Atan((Y2 - Y1) / (X2 - X1))
        Else
            '垂直の場合はＰＩ／２となる。
            wRadian = Math.PI / 2
        End If

        If FlagLeftOrRight Then
            mArrowObject.RotateXY(-Vlen / 2 - PoleWidth * 0.5F, 0, wRadian, XOffSet, YOffSet)
        Else
            mArrowObject.RotateXY(Vlen / 2 + PoleWidth * 0.5F, 0, wRadian, XOffSet, YOffSet)
        End If
        X1wk = Hcenter + XOffSet
        Y1wk = Vcenter + YOffSet
        'クリック位置を中心にする四角
        cAPIFunctions.SetRect(rc, CInt(X1wk - PoleWidth * 0.5F), CInt(Y1wk - PoleWidth * 0.5F), CInt(X1wk + PoleWidth * 0.5F), CInt(Y1wk + PoleWidth * 0.5F))
        Return rc
    End Function
End Module
