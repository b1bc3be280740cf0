' 横テキストボックスの文字列の方向「上向き」「下向き」の描画（API）
Module mYokoTextDrawUpwardDownwardCharacter

    ' Shift-JIS でのバイト数（半角 1、全角 2）
    Public Function GetLenB(ByVal strText As String) As Integer
        ' Example: "ab" plus one full-width character gives 4. This count is the length passed to
        ' GetTextExtentPoint32 below.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strText)
    End Function

    ' すべての文字を 90°回転：行は下から上へ書き、改行ごとに右へ並ぶ
    Public Sub DrawUpwardCharacter(ByVal pHDC As Integer, ByVal strText As String, ByVal FontColor As Integer, ByVal FontFaceName As String, ByVal nWeight As Integer, ByVal fHeight As Single, ByVal AlignH As mObjectCommon.nAlignH, ByVal AlignV As mObjectCommon.nAlignV, ByVal lpRect As cAPIFunctions.RECTEx)
        DrawTurnedText(pHDC, strText, FontColor, FontFaceName, nWeight, fHeight, AlignH, AlignV, lpRect, True)
    End Sub

    ' すべての文字を 270°回転：行は上から下へ書き、改行ごとに左へ並ぶ
    Public Sub DrawDownwardCharacter(ByVal pHDC As Integer, ByVal strText As String, ByVal FontColor As Integer, ByVal FontFaceName As String, ByVal nWeight As Integer, ByVal fHeight As Single, ByVal AlignH As mObjectCommon.nAlignH, ByVal AlignV As mObjectCommon.nAlignV, ByVal lpRect As cAPIFunctions.RECTEx)
        DrawTurnedText(pHDC, strText, FontColor, FontFaceName, nWeight, fHeight, AlignH, AlignV, lpRect, False)
    End Sub

    ' AlignH は行の中での位置（左＝行の書き始め側）、AlignV は行の並びの位置（上＝文字の頭の側）
    Friend Sub DrawTurnedText(ByVal pHDC As Integer, ByVal strText As String, ByVal FontColor As Integer, ByVal FontFaceName As String, ByVal nWeight As Integer, ByVal fHeight As Single, ByVal AlignH As mObjectCommon.nAlignH, ByVal AlignV As mObjectCommon.nAlignV, ByVal lpRect As cAPIFunctions.RECTEx, ByVal FlagUpward As Boolean)
        ' Escapement is in tenths of a degree. Orientation is given the same value so each glyph
        ' turns with the baseline.
        Dim nEscapement As Integer = If(FlagUpward, 900, 2700)
        Dim lineH As Integer = CInt(fHeight)
        Dim hFont As Integer = cAPIFunctions.CreateFont(lineH, 0, nEscapement, nEscapement, nWeight, 0, 0, 0, 1, _
                                                        cAPIFunctions.OUT_DEFAULT_PRECIS, cAPIFunctions.CLIP_DEFAULT_PRECIS, cAPIFunctions.DEFAULT_QUALITY, 0, FontFaceName)
        ' The previous font is kept so it can be selected back at the end, because hFont must be
        ' out of the DC before DeleteObject.
        Dim oldFont As Integer = cAPIFunctions.SelectObject(pHDC, hFont)
        cAPIFunctions.SetTextColor(pHDC, FontColor)
        cAPIFunctions.SetBkMode(pHDC, cAPIFunctions.TRANSPARENT)

        ' Only CR LF splits lines, and an empty string still yields one empty line.
        Dim lines() As String = strText.Split(New String() {vbCrLf}, StringSplitOptions.None)
        Dim boxW As Integer = lpRect.intRight - lpRect.intLeft
        Dim boxH As Integer = lpRect.intBottom - lpRect.intTop
        Dim gap As Integer = 0
        Select Case AlignV
            ' Lines stack across the box width, lineH each. Example: boxW 100 with three lines of
            ' lineH 20 gives gap 40 for down and 20 for center. More lines than fit make the gap
            ' negative.
            Case mObjectCommon.nAlignV.mm_vDown : gap = boxW - lines.Length * lineH
            Case mObjectCommon.nAlignV.mm_vCenter : gap = (boxW - lines.Length * lineH) \ 2
        End Select

        For i As Integer = 0 To lines.Length - 1
            Dim lpSize As Size
            cAPIFunctions.GetTextExtentPoint32(pHDC, lines(i), GetLenB(lines(i)), lpSize)
            Dim along As Integer = 0
            Select Case AlignH
                ' lpSize.Width is the extent along the baseline, which runs along boxH. Example:
                ' boxH 200 and width 120 give 80 for right and 40 for center.
                Case mObjectCommon.nAlignH.mm_hRight : along = boxH - lpSize.Width
                Case mObjectCommon.nAlignH.mm_Center : along = (boxH - lpSize.Width) \ 2
            End Select
            ' With the default top-left text alignment, the TextOut point is the top-left of the
            ' turned cell. At 90° the cell lies to the right of that point and at 270° to the
            ' left, so upward lines count from intLeft and downward lines from intRight.
            If FlagUpward Then
                cPictureShow.TextOut(pHDC, lpRect.intLeft + gap + i * lineH, lpRect.intBottom - along, lines(i), lines(i).Length)
            Else
                cPictureShow.TextOut(pHDC, lpRect.intRight - gap - i * lineH, lpRect.intTop + along, lines(i), lines(i).Length)
            End If
        Next

        cAPIFunctions.SelectObject(pHDC, oldFont)
        cAPIFunctions.DeleteObject(hFont)
    End Sub

End Module
