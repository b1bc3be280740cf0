' 写真の描画情報：帳票の図形の線種（cVB_ReportObject.GetVBReportPenStyle の結果。2 は角点線）
Module mPictureInfo

    ''' <summary>
    ''' These numbers differ from cPenStyle: dash is 3 here but 1 there.
    ''' </summary>
    Public Enum EnumDrawPenStyle
        MM_Solid = 0
        MM_Dot = 1
        MM_FlatDot = 2
        MM_Dash = 3
        MM_DashDot = 4
    End Enum

End Module
