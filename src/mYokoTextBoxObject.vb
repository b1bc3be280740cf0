' 横テキストボックスオブジェクト：文字列の方向、選択ハンドル位置、オブジェクト保持配列
Module mYokoTextBoxObject

    ' 文字列の方向（アルバムファイルに数値で保存される）
    Public Enum EnumOrientation
        mm_Horizontal = 0   ' 横書き
        mm_Upward = 1       ' すべての文字を 90°回転（下から上）
        mm_Downward = 2     ' すべての文字を 270°回転（上から下）
        mm_Vertical = 3     ' 縦書き（半角右回転）
    End Enum

    ' 選択ハンドルの位置（mRectObject.EnumRectHandlePos と同じ値で相互に代入される）
    Public Enum TextBoxHandlePos
        ''' <summary>
        ''' Same numbers, 9 and 10, as the matching members of BalloonHandlePos.
        ''' </summary>
        mm_None = 0
        mm_InRect = 9
        mm_Trim = 10
    End Enum

    ''' <summary>
    ''' Two slots, indexes 0 and 1, each Nothing until assigned.
    ''' </summary>
    Public colYokoTextBox(1) As Hashtable
    Public YokoTextHandlePos As TextBoxHandlePos

End Module
