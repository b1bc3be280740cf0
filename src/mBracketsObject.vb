' 大括弧オブジェクト：角の半径、文字枠からの大きさ
Module mBracketsObject

    ' 角の半径は短い辺の 7%（文字は上下を半径ぶん内側に描く）
    Public Function GetR(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) As Single
        Return Math.Min(Math.Abs(X2 - X1), Math.Abs(Y2 - Y1)) * 0.07!
    End Function

    ' 幅 pW、高さ pH の文字枠が収まるように PX2、PY2 を決める（PX1、PY1 はそのまま）
    Public Sub GetBracketsFromTextBoxRect(ByVal pW As Single, ByVal pH As Single, ByVal mObj As cRect)
        ' dw is half the line weight in pixels. It is kept at 1 or more and is added as padding on
        ' each side of the text.
        Dim dw As Single = mObjectDraw.retLineWeight(mObj.LineWeightIndex) * cPublicVar.CPointToPixelY / 2
        If dw < 1 Then dw = 1

        Dim w As Single = pW + 2 * dw
        ' The first guess adds the corner radius, 7% of the width, above and below the text. For
        ' example, w = 100 and pH = 50 give h = 64.
        Dim h As Single = pH + 2 * w * 0.07!
        ' 幅の方が長いときは高さが半径を決める：文字が高さの 86%
        If w >= h Then h = pH / 0.86!
        mObj.PX2 = mObj.PX1 + w
        mObj.PY2 = mObj.PY1 + h
    End Sub

End Module
