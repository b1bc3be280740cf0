' Holds shared state and helpers for cumulative lines the user can drag: two hashtables with their
' element counts, a marker value, and routines for hit-testing, choosing the split cursor and
' sizing the drag handle. A line counts as horizontal exactly when its PX1 equals m_AddLineVal.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Module mAddLineObject
    '累積の線を表すオブジェクト
    Public Const m_AddLineVal As Integer = 10000
    ''' <summary>
    ''' Both arrays have two slots, indexes 0 and 1, and AddLineNum holds the count for the
    ''' hashtable at the same index.
    ''' </summary>
    Public colAddLine(1) As Hashtable 'コレクションクラスの宣言   (データベースができるまでの仮のデータ集合)
    Public AddLineNum(1) As Integer 'コレクションの中の要素数

    Enum EnumAddLineDirection
        MM_Horz = 0
        MM_Vertical
    End Enum

    Private Function IsPtInAddLine(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, _
                                         ByVal X As Single, ByVal Y As Single, _
                                         ByVal FlagAddLineDirection As EnumAddLineDirection) As Boolean

        ' P becomes a four-corner band reaching 9 units around the segment; for a horizontal line
        ' from (100, 50) to (300, 50) it spans x 91 to 309 and y 41 to 59. Point has integer
        ' coordinates, so the Single inputs are rounded.
        Dim P(3) As Point

        '累積の線の場所を求める。
        If FlagAddLineDirection = EnumAddLineDirection.MM_Horz Then

            'マウスの操作範囲をP1とP2を中心に両側に９ピクセルとする
            P(0).X = X1 - 9 : P(0).Y = Y1 - 9
            P(1).X = X2 + 9 : P(1).Y = Y2 - 9
            P(2).X = X2 + 9 : P(2).Y = Y2 + 9
            P(3).X = X1 - 9 : P(3).Y = Y1 + 9

        Else

            'マウスの操作範囲をP1とP2を中心に両側に９ピクセルとする
            P(0).X = X1 + 9 : P(0).Y = Y1 - 9
            P(1).X = X2 + 9 : P(1).Y = Y2 + 9
            P(2).X = X2 - 9 : P(2).Y = Y2 + 9
            P(3).X = X1 - 9 : P(3).Y = Y1 - 9

        End If

        Dim P1 As Point
        P1.X = X
        P1.Y = Y

        '領域の中に入っているか
        If cDrawPicture.IsPointInPolygon(P1, UBound(P) + 1, P(0)) <> 0 Then Return True
        Return False

    End Function

    Private Sub SetAddLineCursor(ByVal Pict As System.Windows.Forms.PictureBox, ByVal FlagAddLineDirection As EnumAddLineDirection)

        ' HSplit is shown over horizontal lines and VSplit over vertical ones.
        If FlagAddLineDirection = EnumAddLineDirection.MM_Horz Then
            Pict.Cursor = Cursors.HSplit
        Else
            Pict.Cursor = Cursors.VSplit
        End If

    End Sub

    Private Function GetAddLineDirection(ByVal objClass As cLine) As EnumAddLineDirection

        If objClass.PX1 = m_AddLineVal Then
            Return EnumAddLineDirection.MM_Horz
        Else
            Return EnumAddLineDirection.MM_Vertical
        End If

    End Function

    ''' <summary>
    ''' The handle size is 5 times the page scale and never below 5: scale 2 gives 10, while scale
    ''' 0.5 gives 2.5, which is raised to 5.
    ''' </summary>
    Private Function GetAddLineHandleBT(ByVal tmpPageScale As Single) As Single

        Dim AddLineHandleBt As Single

        AddLineHandleBt = 5

        AddLineHandleBt = AddLineHandleBt * tmpPageScale

        If AddLineHandleBt < 5 Then AddLineHandleBt = 5

        Return AddLineHandleBt

    End Function

End Module
