' Turns the page-number settings held in cPublicVar into Excel header or footer strings, scales
' widths for Excel, maps export progress onto two bands of the second progress bar, and works out
' a millimetre-per-point factor from the Excel application. The header routine reads the shared
' format text, start number, position, font and spacing fields, then writes one slot of the passed
' page-setup object through late binding. The two progress routines each interpolate inside their
' own band and only move the bar forward. The row-factor routine stores its result in
' cExcelObjectDraw.ExcelRowFactor and also returns it through its ByRef argument.
Option Strict Off
Option Explicit On

Partial Module cPrintPreviewEx

    ''' <summary>
    ''' Builds an Excel page-number header or footer from m_PageNumFormat. Text before the first "#" comes
    ''' before the page number and text after it comes after. The text goes in the left, centre or
    ''' right slot set by m_FlagPosition, in the header or footer as set by m_FlagTBSelect.
    ''' </summary>
    Private Sub aSetExcelPageNumSetting(ByVal xlPageSetUp As Object, ByVal PageNum As Integer, ByVal tmpTotalPageNum As Integer)

        Dim tmpLeftHead As String = Nothing    '左ヘッダー
        Dim tmpLeftHeadP1 As String = String.Empty
        Dim tmpLeftHeadP2 As String = String.Empty

        Dim PosN, ZenSpaceFlag As Integer
        Dim FirstCharFlag As Integer
        Dim SpaceNumSide As Integer

        ' IndexOf finds only the first "#", so any later "#" stays as literal text in the suffix.
        ' With no "#" at all, both parts stay empty and the result is just the page-number code
        ' plus a space.
        PosN = cPublicVar.m_PageNumFormat.IndexOf("#")
        If PosN >= 0 Then
            tmpLeftHeadP1 = cPublicVar.m_PageNumFormat.Substring(0, PosN)
            ' When "#" is the last character there is no suffix, so P2 stays empty and the
            ' trailing-space branch below is taken.
            If PosN < cPublicVar.m_PageNumFormat.Length - 1 Then
                tmpLeftHeadP2 = cPublicVar.m_PageNumFormat.Substring(PosN + 1)
                ' Val reads the first character of the suffix as a number. A nonzero digit gives a
                ' nonzero flag and puts a space before the suffix; letters, symbols and "0" give 0
                ' and leave the suffix as it is.
                ZenSpaceFlag = Val(tmpLeftHeadP2.Substring(0, 1))
                If ZenSpaceFlag Then
                    tmpLeftHeadP2 = Space(1) & tmpLeftHeadP2
                End If
            End If
            ' The prefix and the suffix are each passed through ChangeNToTotalPageNum with
            ' tmpTotalPageNum before the Excel page code is joined between them.
            tmpLeftHeadP1 = cPrintAttr.ChangeNToTotalPageNum(tmpLeftHeadP1, tmpTotalPageNum)
            tmpLeftHeadP2 = cPrintAttr.ChangeNToTotalPageNum(tmpLeftHeadP2, tmpTotalPageNum)
        End If

        If tmpLeftHeadP2 = String.Empty Then
            ' The & operator binds more loosely than + and -, so the offset m_PageStartNum - 1 +
            ' (PageNum - 1) is computed first and then appended after Excel's &P+ code. With
            ' m_PageStartNum 5 and PageNum 3 the code is "&P+6", so Excel adds 6 to its own page
            ' number.
            tmpLeftHead = tmpLeftHeadP1 & "&P+" & cPublicVar.m_PageStartNum - 1 + (PageNum - 1) & Space(1)
        Else
            tmpLeftHead = tmpLeftHeadP1 & "&P+" & cPublicVar.m_PageStartNum - 1 + (PageNum - 1) & tmpLeftHeadP2
        End If

        Dim PageNumPosition As Integer = cPublicVar.m_FlagPosition
        Dim TBSelect As Boolean = cPublicVar.m_FlagTBSelect
        Dim TmpChar As String

        ' tmpLeftHead always contains "&P+", so this test always passes. Its first character is a
        ' digit only when the prefix begins with one; an empty prefix leaves "&" first.
        If tmpLeftHead <> String.Empty Then
            TmpChar = tmpLeftHead.Substring(0, 1)
            Select Case TmpChar
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                    FirstCharFlag = 1
                    ' A digit placed right after the font-size code would be read by Excel as more
                    ' size digits; for example, size 10 followed by "3" reads as "&103". So one
                    ' space is forced in, unless m_LRSpace already supplies padding before the
                    ' text.
                    If cPublicVar.m_LRSpace = 0 Then
                        SpaceNumSide = 1
                    Else
                        SpaceNumSide = 0
                    End If
                Case Else
                    FirstCharFlag = 0
                    SpaceNumSide = 0
            End Select
        End If

        ' True writes a header slot and False writes a footer slot. Within each, the branches
        ' differ only in the slot and, for RIGHT, in where the padding goes.
        If TBSelect = True Then
            ' Only positions 1 to 3 combined with font indexes 0 to 4 set anything; any other
            ' value leaves the page setup unchanged for this call.
            Select Case PageNumPosition
                Case 1      'LEFT
                    Select Case cPublicVar.m_NumFontName
                        Case 0      'MS 明朝
                            ' Each string is built from Excel's &"font,style" code, then &size,
                            ' then padding, then the page text. For LEFT and CENTER, the m_LRSpace
                            ' padding comes before the text.
                            xlPageSetUp.LeftHeader = "&""ＭＳ 明朝,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 1      'MS P明朝
                            xlPageSetUp.LeftHeader = "&""ＭＳ Ｐ明朝,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 2      'MS ゴシック
                            xlPageSetUp.LeftHeader = "&""ＭＳ ゴシック,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 3      'MS Pゴシック
                            xlPageSetUp.LeftHeader = "&""ＭＳ Ｐゴシック,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 4      'HG丸
                            xlPageSetUp.LeftHeader = "&""HG丸ｺﾞｼｯｸM-PRO,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                    End Select
                Case 2      'CENTER
                    Select Case cPublicVar.m_NumFontName
                        Case 0      'MS 明朝
                            xlPageSetUp.CenterHeader = "&""ＭＳ 明朝,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 1      'MS P明朝
                            xlPageSetUp.CenterHeader = "&""ＭＳ Ｐ明朝,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 2      'MS ゴシック
                            xlPageSetUp.CenterHeader = "&""ＭＳ ゴシック,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 3      'MS Pゴシック
                            xlPageSetUp.CenterHeader = "&""ＭＳ Ｐゴシック,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 4      'HG丸
                            xlPageSetUp.CenterHeader = "&""HG丸ｺﾞｼｯｸM-PRO,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                    End Select
                Case 3      'RIGHT
                    Select Case cPublicVar.m_NumFontName
                        Case 0      'MS 明朝
                            ' For RIGHT, the m_LRSpace padding follows the text instead, so
                            ' FirstCharFlag alone puts one space before a leading digit to keep it
                            ' apart from the size digits.
                            xlPageSetUp.RightHeader = "&""ＭＳ 明朝,標準""&" & cPublicVar.m_NumFontSize & Space(FirstCharFlag) & tmpLeftHead & Space(cPublicVar.m_LRSpace)
                        Case 1      'MS P明朝
                            xlPageSetUp.RightHeader = "&""ＭＳ Ｐ明朝,標準""&" & cPublicVar.m_NumFontSize & Space(FirstCharFlag) & tmpLeftHead & Space(cPublicVar.m_LRSpace)
                        Case 2      'MS ゴシック
                            xlPageSetUp.RightHeader = "&""ＭＳ ゴシック,標準""&" & cPublicVar.m_NumFontSize & Space(FirstCharFlag) & tmpLeftHead & Space(cPublicVar.m_LRSpace)
                        Case 3      'MS Pゴシック
                            xlPageSetUp.RightHeader = "&""ＭＳ Ｐゴシック,標準""&" & cPublicVar.m_NumFontSize & Space(FirstCharFlag) & tmpLeftHead & Space(cPublicVar.m_LRSpace)
                        Case 4      'HG丸
                            xlPageSetUp.RightHeader = "&""HG丸ｺﾞｼｯｸM-PRO,標準""&" & cPublicVar.m_NumFontSize & Space(FirstCharFlag) & tmpLeftHead & Space(cPublicVar.m_LRSpace)
                    End Select
            End Select
        Else
            Select Case PageNumPosition
                Case 1      'LEFT
                    Select Case cPublicVar.m_NumFontName
                        Case 0      'MS 明朝
                            xlPageSetUp.LeftFooter = "&""ＭＳ 明朝,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 1      'MS P明朝
                            xlPageSetUp.LeftFooter = "&""ＭＳ Ｐ明朝,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 2      'MS ゴシック
                            xlPageSetUp.LeftFooter = "&""ＭＳ ゴシック,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 3      'MS Pゴシック
                            xlPageSetUp.LeftFooter = "&""ＭＳ Ｐゴシック,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 4      'HG丸
                            xlPageSetUp.LeftFooter = "&""HG丸ｺﾞｼｯｸM-PRO,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                    End Select
                Case 2      'CENTER
                    Select Case cPublicVar.m_NumFontName
                        Case 0      'MS 明朝
                            xlPageSetUp.CenterFooter = "&""ＭＳ 明朝,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 1      'MS P明朝
                            xlPageSetUp.CenterFooter = "&""ＭＳ Ｐ明朝,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 2      'MS ゴシック
                            xlPageSetUp.CenterFooter = "&""ＭＳ ゴシック,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 3      'MS Pゴシック
                            xlPageSetUp.CenterFooter = "&""ＭＳ Ｐゴシック,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                        Case 4      'HG丸
                            xlPageSetUp.CenterFooter = "&""HG丸ｺﾞｼｯｸM-PRO,標準""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & Space(SpaceNumSide) & tmpLeftHead
                    End Select
                Case 3      'RIGHT
                    Select Case cPublicVar.m_NumFontName
                        Case 0      'MS 明朝
                            xlPageSetUp.RightFooter = "&""ＭＳ 明朝,標準""&" & cPublicVar.m_NumFontSize & Space(FirstCharFlag) & tmpLeftHead & Space(cPublicVar.m_LRSpace)
                        Case 1      'MS P明朝
                            xlPageSetUp.RightFooter = "&""ＭＳ Ｐ明朝,標準""&" & cPublicVar.m_NumFontSize & Space(FirstCharFlag) & tmpLeftHead & Space(cPublicVar.m_LRSpace)
                        Case 2      'MS ゴシック
                            xlPageSetUp.RightFooter = "&""ＭＳ ゴシック,標準""&" & cPublicVar.m_NumFontSize & Space(FirstCharFlag) & tmpLeftHead & Space(cPublicVar.m_LRSpace)
                        Case 3      'MS Pゴシック
                            xlPageSetUp.RightFooter = "&""ＭＳ Ｐゴシック,標準""&" & cPublicVar.m_NumFontSize & Space(FirstCharFlag) & tmpLeftHead & Space(cPublicVar.m_LRSpace)
                        Case 4      'HG丸
                            xlPageSetUp.RightFooter = "&""HG丸ｺﾞｼｯｸM-PRO,標準""&" & cPublicVar.m_NumFontSize & Space(FirstCharFlag) & tmpLeftHead & Space(cPublicVar.m_LRSpace)
                    End Select
            End Select
        End If

    End Sub

    ''' <summary>
    ''' No return type is declared, so under Option Strict Off the function returns Object. The
    ''' width is scaled by m_ExcelWidthCorrectRatioX with no other change.
    ''' </summary>
    Function GetExcelWidthAdjust(ByVal W As Single)

        GetExcelWidthAdjust = W * cPublicVar.m_ExcelWidthCorrectRatioX

    End Function
    ''' <summary>
    ''' Maps the pages done so far onto the bar segment from max*emKeisenMamezuStartRate to
    ''' max*emAutoShapeStartRate.
    ''' </summary>
    Public Sub SetProgressBar2KeisenValue(ByVal PreTotalPageNum As Integer, ByVal emTotalPageNum As Integer)

        Dim PageRate As Single
        Dim Target, max As Integer

        ' Dividing two Integers with "/" gives a fractional result, so 5 of 10 gives 0.5. The
        ' caller must pass a nonzero total.
        PageRate = PreTotalPageNum / emTotalPageNum

        max = frmProgressBar.ProgressBar2.Maximum
        ' Linear interpolation inside the band. With max 100, rates 0.3 and 0.6, and 5 of 10 pages
        ' done, Target is 30 + 30*0.5 = 45. The fractional result is rounded to Integer on
        ' assignment.
        Target = (max * emKeisenMamezuStartRate) + ((max * emAutoShapeStartRate) - (max * emKeisenMamezuStartRate)) * PageRate

        ' The bar is updated only when the target is ahead of its current value and not past the
        ' end of the band, so it never moves back or spills into the next stage.
        If Target > frmProgressBar.ProgressBar2.Value AndAlso _
                    Target <= (frmProgressBar.ProgressBar2.Maximum * emAutoShapeStartRate) Then

            SetProgressBar2Value(Target)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same scheme as the page version, but for picture objects and over the band from
    ''' max*emAutoShapeStartRate to max*emLastSaveStartRate, so it carries on from where the page
    ''' band ends.
    ''' </summary>
    Public Sub SetProgressBar2PicObjectValue(ByVal PreTotalPicNum As Integer, ByVal emTotalPicNum As Integer)

        Dim PageRate As Single
        Dim Target, max As Integer

        PageRate = PreTotalPicNum / emTotalPicNum

        max = frmProgressBar.ProgressBar2.Maximum

        ' With max 100 and rates 0.6 and 0.9, 2 of 4 pictures give 60 + 30*0.5 = 75. A zero
        ' picture total gives no usable rate, so callers pass a nonzero count.
        Target = (max * emAutoShapeStartRate) + ((max * emLastSaveStartRate) - (max * emAutoShapeStartRate)) * PageRate

        If Target > frmProgressBar.ProgressBar2.Value AndAlso _
                    Target <= (frmProgressBar.ProgressBar2.Maximum * emLastSaveStartRate) Then

            SetProgressBar2Value(Target)
        End If

    End Sub

    ''' <summary>
    ''' Must be called with a live Excel application before code that reads
    ''' cExcelObjectDraw.ExcelRowFactor relies on it.
    ''' </summary>
    Public Sub SetExcelRowFactor(ByVal xlApp As Excel.Application, ByRef rowF As Single)
        ' CentimetersToPoints(1) returns the number of points in one centimetre, about 28.35, so
        ' dividing by 10 gives about 2.835 points per millimetre.
        Dim onec_mm As Single = xlApp.CentimetersToPoints(1) / 10

        ' The reciprocal gives millimetres per point, about 0.3528. It is stored in the shared
        ' field and copied to rowF, so the caller and cExcelObjectDraw hold the same value.
        cExcelObjectDraw.ExcelRowFactor = 1 / onec_mm
        rowF = cExcelObjectDraw.ExcelRowFactor

    End Sub

End Module
