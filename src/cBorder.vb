' 罫線・枠線の線種（GetKeisenStyle2 / GetCommentStyle2 / GetMamezuStyle2 の値）。
Public Enum cBorder
    LineWidth_0_1 = 0
    LineWidth_0_5 = 1
    LineWidth_0_08 = 2
    LineWidth_0_4 = 3
End Enum
