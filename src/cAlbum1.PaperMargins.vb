Partial Module cAlbum1

    ' 用紙寸法の単位（mm）と余白。余白は GetAlbumPaperSizeEx と同じく 1mm（B5 以下の用紙は CM / 2）
    Private Const MM As Single = 1
    Private Const CM As Single = 1
    ' AdjustMargin：この寸法（B5 の縦・横）より小さい用紙では余白を比例して縮める。余白の最小は CM_Margin
    Private Const CM_TATE As Single = 257 * MM
    Private Const CM_YOKO As Single = 182 * MM
    Private Const CM_Margin As Integer = 7

End Module
