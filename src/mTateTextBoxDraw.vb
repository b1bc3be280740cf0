' 縦書き文字の描画（API）
Module mTateTextBoxDraw

    ' 縦書き（半角右回転）：縦書き用フォント「@」で行を上から下へ書き、改行ごとに左へ並ぶ
    Public Sub DrawTateCharacter(ByVal pHDC As Integer, ByVal strText As String, ByVal FontColor As Integer, ByVal FontFaceName As String, ByVal nWeight As Integer, ByVal fHeight As Single, ByVal AlignH As mObjectCommon.nAlignH, ByVal AlignV As mObjectCommon.nAlignV, ByVal lpRect As cAPIFunctions.RECTEx)
        ' This reuses the 270° path of downward text by passing False. With the "@" face,
        ' full-width glyphs then stand upright in each column.
        mYokoTextDrawUpwardDownwardCharacter.DrawTurnedText(pHDC, strText, FontColor, "@" & FontFaceName, nWeight, fHeight, AlignH, AlignV, lpRect, False)
    End Sub

End Module
