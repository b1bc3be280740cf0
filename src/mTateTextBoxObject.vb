' 縦テキストボックスオブジェクト：選択ハンドル位置
Module mTateTextBoxObject

    ''' <summary>
    ''' Reuses the horizontal text box's handle enum, with values 0, 9 and 10.
    ''' </summary>
    Public TateTextHandlePos As mYokoTextBoxObject.TextBoxHandlePos

End Module
