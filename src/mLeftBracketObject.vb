' 左大括弧オブジェクト：角の半径、骨格の描画、文字枠からの大きさ
Module mLeftBracketObject

    ' 角の半径は高さの 7%（文字は上下を半径ぶん内側に描く）
    Public Function GetLeftR(ByVal Y1 As Single, ByVal Y2 As Single) As Single
        ' Example: Y1 = 10 and Y2 = 110 give r = 7, as do Y1 = 110 and Y2 = 10.
        Return Math.Abs(Y2 - Y1) * 0.07!
    End Function

    ' 「[」の形を現在のペンで描く：上の横線、左上の角、縦線、左下の角、下の横線
    ' FlagBackGround は背景の塗りつぶし用に背景色のペンで描くとき True（形は同じ）
    Public Sub DrawLeftBracketSkelton(ByVal pHDC As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal FlagBackGround As Boolean)
        Dim r As Single = GetLeftR(Y1, Y2)
        Dim pt As Point
        cAPIFunctions.MoveToEx(pHDC, CInt(X2), CInt(Y1), pt)
        cAPIFunctions.LineTo(pHDC, CInt(X1 + r), CInt(Y1))
        ' With GDI's default counterclockwise arc direction, this runs from the top point to the
        ' left point of the 2r box, which gives the top-left quarter circle.
        cAPIFunctions.Arc(pHDC, CInt(X1), CInt(Y1), CInt(X1 + 2 * r), CInt(Y1 + 2 * r), CInt(X1 + r), CInt(Y1), CInt(X1), CInt(Y1 + r))
        ' Arc leaves the current position unchanged, so each line after an arc starts with its own
        ' MoveToEx.
        cAPIFunctions.MoveToEx(pHDC, CInt(X1), CInt(Y1 + r), pt)
        cAPIFunctions.LineTo(pHDC, CInt(X1), CInt(Y2 - r))
        cAPIFunctions.Arc(pHDC, CInt(X1), CInt(Y2 - 2 * r), CInt(X1 + 2 * r), CInt(Y2), CInt(X1), CInt(Y2 - r), CInt(X1 + r), CInt(Y2))
        cAPIFunctions.MoveToEx(pHDC, CInt(X1 + r), CInt(Y2), pt)
        cAPIFunctions.LineTo(pHDC, CInt(X2), CInt(Y2))
    End Sub

    ' 幅 pW、高さ pH の文字枠が収まるように文字枠の右端 TX2 と PY2 を決める（PX1、PY1 はそのまま）
    Public Sub GetLeftBracketFromTextBoxRect(ByVal pW As Single, ByVal pH As Single, ByVal mObj As cRect)
        Dim dw As Single = mObjectDraw.retLineWeight(mObj.LineWeightIndex) * cPublicVar.CPointToPixelY / 2
        If dw < 1 Then dw = 1
        mObj.TX2 = mObj.PX1 + pW + 2 * dw
        ' 0.86 is 1 − 2 × 0.07, because the corner radius takes 7% at the top and 7% at the
        ' bottom; pH = 86 gives a bracket 100 high.
        mObj.PY2 = mObj.PY1 + pH / 0.86!
    End Sub

End Module
