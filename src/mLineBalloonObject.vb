' 線吹き出しオブジェクト：選択ハンドル位置
Module mLineBalloonObject

    ' 1～10 は mRectObject.EnumRectHandlePos と同じハンドルを表す
    Public Enum BalloonHandlePos
        mm_None = 0
        mm_InRect = 9
        mm_Trim = 10
        ''' <summary>
        ''' This is the only value outside the range shared with EnumRectHandlePos.
        ''' </summary>
        mm_PolyLine = 11
    End Enum

    Public LineBalloonHandlePos As BalloonHandlePos

End Module
