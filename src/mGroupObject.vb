' グループオブジェクト：グループ数、選択状態、選択ハンドル位置
Module mGroupObject

    ''' <summary>
    ''' Upper bound 1 gives two elements, indexes 0 and 1.
    ''' </summary>
    Public GroupNum(1) As Integer
    Public m_FlagGroupSelected() As Boolean
    Public GroupRectHandlePos As mRectObject.EnumRectHandlePos

End Module
