' 直線オブジェクト：オブジェクト保持配列
Module mLineObject

    ''' <summary>
    ''' Two slots, indexes 0 and 1, each Nothing until assigned.
    ''' </summary>
    Public colLine(1) As Hashtable

End Module
