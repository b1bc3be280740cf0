Partial Module cPublicVar

    ' プログラムのバージョン（IxvoRiaOption.ini の先頭行、タイトルバー、更新情報との比較）
    Public Const NewVersion As String = "Ver1.07"

    ' ページの向き（GetFlagTY の値）
    Public Enum emFlagPage
        ''' <summary>
        ''' SetVBReportPaperSizeExcel97 compares tmFlagTY against this value; any other value counts
        ''' as not Tate.
        ''' </summary>
        Tate = 0
        Yoko = 1
    End Enum

End Module
