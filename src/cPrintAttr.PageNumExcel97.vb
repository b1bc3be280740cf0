' Builds page-number text for an Excel 97 style report and writes it into one section of the page
' header or footer, and supplies two small conversions used when laying out such a report:
' trimming column widths and mapping colour numbers to Excel colour indexes. The page-number
' routine reads its format, starting number, font, size, spacing and placement from shared
' settings in cPublicVar and cPrinterSetting rather than from its arguments, so those settings
' must be filled in before it is called. Its output goes to the page attributes of XlsReport1 on
' cPrinterSetting.PrintPreviewForm. The two conversion functions depend only on their arguments.
Partial Module cPrintAttr

#Region "ページ番号表示"
    ''' <summary>
    ''' ページ番号をヘッダーまたはフッターに表示する
    ''' </summary>
    Public Sub VBReportPageNumShowExcel97(ByVal CP As cPrinterSetting.vbReportOutPut, ByVal StartPage As Integer, ByVal PageNum As Integer, ByVal tmpTotalPageNum As Integer, ByVal PreSheetTotalPageNum As Integer, Optional ByVal FlagReverse As Boolean = False)
        ' Builds an Excel header/footer code of the form prefix & "&P+n" (or "&P-n") & suffix,
        ' where n shifts Excel's own page counter so the printed number follows the report's
        ' numbering. The result is placed in the left, centre or right slot of the header or
        ' footer, preceded by a font-name code and a size code.
        Dim RightSpaceNum As Integer
        Dim strSuffix As String
        Dim intPos As Integer
        Dim strPrefix As String
        ' Every branch of the offset selection below assigns this a string that contains "&P".
        Dim strPageNum As String = Nothing
        Dim intPosition As Integer
        Dim FlagTop As Boolean
        Dim LeftSpaceNum As Integer
        Dim intFirstNum As Integer
        Dim strFirst As String
        Dim PageAttr As Report.IXlsPageAttr

        ' Both parts stay empty when the format has no "#", so the page string is then only the &P
        ' code with its offset.
        strPrefix = String.Empty
        strSuffix = String.Empty
        ' The first "#" marks where the number goes; text before it becomes the prefix and text
        ' after it the suffix. For example "- # -" gives prefix "- " and suffix " -".
        intPos = cPublicVar.m_PageNumFormat.IndexOf("#")

        If intPos >= 0 Then
            strPrefix = cPublicVar.m_PageNumFormat.Substring(0, intPos)
            ' When "#" is the last character the suffix stays empty, which the non-print branches
            ' below replace with a single space.
            If intPos < cPublicVar.m_PageNumFormat.Length - 1 Then
                strSuffix = cPublicVar.m_PageNumFormat.Substring(intPos + 1)
                ' Val returns 0 for a non-digit and for "0", so "0" is checked on its own and a
                ' suffix that starts with 0 to 9 gets a
                ' leading space. Without that space the digit would join the offset after "&P+".
                ' For example, offset 4 with suffix "2" would read as "&P+42".
                intFirstNum = CInt(Val(strSuffix.Substring(0, 1)))
                If intFirstNum <> 0 OrElse strSuffix.Substring(0, 1) = "0" Then
                    strSuffix = Space(1) & strSuffix
                End If
            End If
            ' The substitution runs after the digit check above, so that check sees the suffix as
            ' written in the format, not after ChangeNToTotalPageNum has changed it.
            strPrefix = ChangeNToTotalPageNum(strPrefix, tmpTotalPageNum)
            strSuffix = ChangeNToTotalPageNum(strSuffix, tmpTotalPageNum)
        End If

        ' The offset n depends on whether a cover page is shown and on the output type. With no
        ' cover, print and preview use StartPage - 1 + m_PageStartNum - 1; for example StartPage 3
        ' with m_PageStartNum 1 gives "&P+1", so Excel's page 1 prints as 2.
        If Not cPrinterSetting.m_FlagShowCover Then
            If CP = cPrinterSetting.vbReportOutPut.MM_Print Or CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                ' A negative offset is written as "&P-" with its absolute value, so the code never
                ' contains "&P+-"; an offset of exactly 0 takes the plus form, "&P+0".
                If StartPage - 1 + cPublicVar.m_PageStartNum - 1 < 0 Then
                    strPageNum = strPrefix & "&P-" & CStr(Math.Abs(StartPage - 1 + cPublicVar.m_PageStartNum - 1)) & strSuffix
                Else
                    strPageNum = strPrefix & "&P+" & CStr(StartPage - 1 + cPublicVar.m_PageStartNum - 1) & strSuffix
                End If
            Else
                ' Other output types ignore StartPage and shift by the pages of earlier sheets:
                ' m_PageStartNum - 1 + PreSheetTotalPageNum. With m_PageStartNum 1 and 5 earlier
                ' pages this gives "&P+5", so the sheet's first page shows 6.
                If strSuffix = String.Empty Then
                    If cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum < 0 Then
                        ' The trailing Space(1) stands where the empty suffix would go; print and
                        ' preview add no such space.
                        strPageNum = strPrefix & "&P-" & CStr(Math.Abs(cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum)) & Space(1)
                    Else
                        strPageNum = strPrefix & "&P+" & CStr(cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum) & Space(1)
                    End If
                Else
                    If cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum < 0 Then
                        strPageNum = strPrefix & "&P-" & CStr(Math.Abs(cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum)) & strSuffix
                    Else
                        strPageNum = strPrefix & "&P+" & CStr(cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum) & strSuffix
                    End If
                End If
            End If
        Else
            ' With a cover page, print and preview subtract one more page for single-page layout
            ' and two for any other layout type; other output types use exactly the same offset as
            ' without a cover.
            If CP = cPrinterSetting.vbReportOutPut.MM_Print Or CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                ' Example: StartPage 1 and m_PageStartNum 1 give 1 - 1 + 1 - 1 - 1 = -1, written
                ' "&P-1", so Excel's page 2 prints as 1.
                If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
                    If StartPage - 1 + cPublicVar.m_PageStartNum - 1 - 1 < 0 Then
                        strPageNum = strPrefix & "&P-" & CStr(Math.Abs(StartPage - 1 + cPublicVar.m_PageStartNum - 1 - 1)) & strSuffix
                    Else
                        strPageNum = strPrefix & "&P+" & CStr(StartPage - 1 + cPublicVar.m_PageStartNum - 1 - 1) & strSuffix
                    End If
                Else
                    ' Example: StartPage 1 and m_PageStartNum 1 give 1 - 1 + 1 - 1 - 2 = -2,
                    ' written "&P-2", so Excel's page 3 prints as 1.
                    If StartPage - 1 + cPublicVar.m_PageStartNum - 1 - 2 < 0 Then
                        strPageNum = strPrefix & "&P-" & CStr(Math.Abs(StartPage - 1 + cPublicVar.m_PageStartNum - 1 - 2)) & strSuffix
                    Else
                        strPageNum = strPrefix & "&P+" & CStr(StartPage - 1 + cPublicVar.m_PageStartNum - 1 - 2) & strSuffix
                    End If
                End If
            Else
                If strSuffix = String.Empty Then
                    If cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum < 0 Then
                        strPageNum = strPrefix & "&P-" & CStr(Math.Abs(cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum)) & Space(1)
                    Else
                        strPageNum = strPrefix & "&P+" & CStr(cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum) & Space(1)
                    End If
                Else
                    If cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum < 0 Then
                        strPageNum = strPrefix & "&P-" & CStr(Math.Abs(cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum)) & strSuffix
                    Else
                        strPageNum = strPrefix & "&P+" & CStr(cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum) & strSuffix
                    End If
                End If
            End If
        End If

        ' Position and top/bottom are copied into locals so the reversal below affects only this
        ' call, not the shared settings. Position 1, 2 and 3 select the left, centre and right
        ' argument of Header or Footer.
        intPosition = cPublicVar.m_FlagPosition
        FlagTop = cPublicVar.m_FlagTBSelect

        ' When FlagReverse is set, the result of cPageAttribute.GetFlagTY(PageNum) chooses the
        ' kind of reversal: 0 swaps left and right and leaves centre where it is; any other value
        ' moves the number between header and footer.
        If FlagReverse Then
            If cPageAttribute.GetFlagTY(PageNum) = 0 Then
                If intPosition = 1 Then
                    intPosition = 3
                ElseIf intPosition = 3 Then
                    intPosition = 1
                End If
            Else
                If FlagTop Then
                    FlagTop = False
                Else
                    FlagTop = True
                End If
            End If
        End If

        ' Default left padding, used only if the page string is empty; the same rule is applied
        ' again below for a string that starts with a digit.
        If cPublicVar.m_LRSpace = 0 Then
            LeftSpaceNum = 1
        Else
            LeftSpaceNum = 0
        End If

        ' A digit at the start of the page string would run into the size code written just before
        ' it: with size 10 and prefix "3-", "&10" followed by "3-" reads as size 103. A space is
        ' therefore put between them. In the left and centre slots the m_LRSpace spaces already
        ' sit in that gap, so the extra space is needed only when m_LRSpace is 0; in the right
        ' slot those spaces come after the text, so RightSpaceNum is 1 whenever the string starts
        ' with a digit.
        If strPageNum <> String.Empty Then
            strFirst = strPageNum.Substring(0, 1)
            Select Case strFirst
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                    RightSpaceNum = 1
                    If cPublicVar.m_LRSpace = 0 Then
                        LeftSpaceNum = 1
                    Else
                        LeftSpaceNum = 0
                    End If
                ' Any other first character, such as "&" or a letter, already ends the size code,
                ' so no padding is added.
                Case Else
                    RightSpaceNum = 0
                    LeftSpaceNum = 0
            End Select
        End If

        ' Every Header or Footer call below writes into this one page-attribute object of the
        ' preview form's report.
        PageAttr = cPrinterSetting.PrintPreviewForm.XlsReport1.Page.Attr

        ' Header when FlagTop is set, footer otherwise. Each section string is &"font"&size, then
        ' padding, then the page string, passed in the argument for intPosition with Missing.Value
        ' in the other two. A position outside 1 to 3 or a font number outside 0 to 4 matches no
        ' Case, so nothing is written.
        If FlagTop Then
            Select Case intPosition
                ' Left slot: the m_LRSpace spaces come before the number, keeping it that many
                ' spaces away from the left edge.
                Case 1
                    ' m_NumFontName picks one of five fixed font names, repeated identically in
                    ' all six position blocks, so any change to the list must be made in each
                    ' block.
                    Select Case cPublicVar.m_NumFontName
                        Case 0
                            With PageAttr
                                .Header("&""ＭＳ 明朝""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
                            End With
                        Case 1
                            With PageAttr
                                .Header("&""ＭＳ Ｐ明朝""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
                            End With
                        Case 2
                            With PageAttr
                                .Header("&""ＭＳ ゴシック""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
                            End With
                        Case 3
                            With PageAttr
                                .Header("&""ＭＳ Ｐゴシック""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
                            End With
                        Case 4
                            With PageAttr
                                .Header("&""HG丸ｺﾞｼｯｸM-PRO""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
                            End With
                    End Select
                ' Centre slot: built exactly like the left slot, including the leading m_LRSpace
                ' spaces.
                Case 2
                    Select Case cPublicVar.m_NumFontName
                        Case 0
                            With PageAttr
                                .Header(System.Reflection.Missing.Value, "&""ＭＳ 明朝""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value)
                            End With
                        Case 1
                            With PageAttr
                                .Header(System.Reflection.Missing.Value, "&""ＭＳ Ｐ明朝""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value)
                            End With
                        Case 2
                            With PageAttr
                                .Header(System.Reflection.Missing.Value, "&""ＭＳ ゴシック""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value)
                            End With
                        Case 3
                            With PageAttr
                                .Header(System.Reflection.Missing.Value, "&""ＭＳ Ｐゴシック""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value)
                            End With
                        Case 4
                            With PageAttr
                                .Header(System.Reflection.Missing.Value, "&""HG丸ｺﾞｼｯｸM-PRO""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value)
                            End With
                    End Select
                ' Right slot: RightSpaceNum separates the size code from the text, and the
                ' m_LRSpace spaces are appended after the number, keeping it away from the right
                ' edge.
                Case 3
                    Select Case cPublicVar.m_NumFontName
                        Case 0
                            With PageAttr
                                .Header(System.Reflection.Missing.Value, System.Reflection.Missing.Value, "&""ＭＳ 明朝""&" & CStr(cPublicVar.m_NumFontSize) & Space(RightSpaceNum) & strPageNum & Space(cPublicVar.m_LRSpace))
                            End With
                        Case 1
                            With PageAttr
                                .Header(System.Reflection.Missing.Value, System.Reflection.Missing.Value, "&""ＭＳ Ｐ明朝""&" & CStr(cPublicVar.m_NumFontSize) & Space(RightSpaceNum) & strPageNum & Space(cPublicVar.m_LRSpace))
                            End With
                        Case 2
                            With PageAttr
                                .Header(System.Reflection.Missing.Value, System.Reflection.Missing.Value, "&""ＭＳ ゴシック""&" & CStr(cPublicVar.m_NumFontSize) & Space(RightSpaceNum) & strPageNum & Space(cPublicVar.m_LRSpace))
                            End With
                        Case 3
                            With PageAttr
                                .Header(System.Reflection.Missing.Value, System.Reflection.Missing.Value, "&""ＭＳ Ｐゴシック""&" & CStr(cPublicVar.m_NumFontSize) & Space(RightSpaceNum) & strPageNum & Space(cPublicVar.m_LRSpace))
                            End With
                        Case 4
                            With PageAttr
                                .Header(System.Reflection.Missing.Value, System.Reflection.Missing.Value, "&""HG丸ｺﾞｼｯｸM-PRO""&" & CStr(cPublicVar.m_NumFontSize) & Space(RightSpaceNum) & strPageNum & Space(cPublicVar.m_LRSpace))
                            End With
                    End Select
            End Select
        Else
            ' Footer branch: the same position and font choices and the same string layout as the
            ' header branch, with Footer in place of Header.
            Select Case intPosition
                Case 1
                    Select Case cPublicVar.m_NumFontName
                        Case 0
                            With PageAttr
                                .Footer("&""ＭＳ 明朝""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
                            End With
                        Case 1
                            With PageAttr
                                .Footer("&""ＭＳ Ｐ明朝""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
                            End With
                        Case 2
                            With PageAttr
                                .Footer("&""ＭＳ ゴシック""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
                            End With
                        Case 3
                            With PageAttr
                                .Footer("&""ＭＳ Ｐゴシック""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
                            End With
                        Case 4
                            With PageAttr
                                .Footer("&""HG丸ｺﾞｼｯｸM-PRO""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
                            End With
                    End Select
                Case 2
                    Select Case cPublicVar.m_NumFontName
                        Case 0
                            With PageAttr
                                .Footer(System.Reflection.Missing.Value, "&""ＭＳ 明朝""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value)
                            End With
                        Case 1
                            With PageAttr
                                .Footer(System.Reflection.Missing.Value, "&""ＭＳ Ｐ明朝""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value)
                            End With
                        Case 2
                            With PageAttr
                                .Footer(System.Reflection.Missing.Value, "&""ＭＳ ゴシック""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value)
                            End With
                        Case 3
                            With PageAttr
                                .Footer(System.Reflection.Missing.Value, "&""ＭＳ Ｐゴシック""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value)
                            End With
                        Case 4
                            With PageAttr
                                .Footer(System.Reflection.Missing.Value, "&""HG丸ｺﾞｼｯｸM-PRO""&" & CStr(cPublicVar.m_NumFontSize) & Space(cPublicVar.m_LRSpace) & Space(LeftSpaceNum) & strPageNum, System.Reflection.Missing.Value)
                            End With
                    End Select
                Case 3
                    Select Case cPublicVar.m_NumFontName
                        Case 0
                            With PageAttr
                                .Footer(System.Reflection.Missing.Value, System.Reflection.Missing.Value, "&""ＭＳ 明朝""&" & CStr(cPublicVar.m_NumFontSize) & Space(RightSpaceNum) & strPageNum & Space(cPublicVar.m_LRSpace))
                            End With
                        Case 1
                            With PageAttr
                                .Footer(System.Reflection.Missing.Value, System.Reflection.Missing.Value, "&""ＭＳ Ｐ明朝""&" & CStr(cPublicVar.m_NumFontSize) & Space(RightSpaceNum) & strPageNum & Space(cPublicVar.m_LRSpace))
                            End With
                        Case 2
                            With PageAttr
                                .Footer(System.Reflection.Missing.Value, System.Reflection.Missing.Value, "&""ＭＳ ゴシック""&" & CStr(cPublicVar.m_NumFontSize) & Space(RightSpaceNum) & strPageNum & Space(cPublicVar.m_LRSpace))
                            End With
                        Case 3
                            With PageAttr
                                .Footer(System.Reflection.Missing.Value, System.Reflection.Missing.Value, "&""ＭＳ Ｐゴシック""&" & CStr(cPublicVar.m_NumFontSize) & Space(RightSpaceNum) & strPageNum & Space(cPublicVar.m_LRSpace))
                            End With
                        Case 4
                            With PageAttr
                                .Footer(System.Reflection.Missing.Value, System.Reflection.Missing.Value, "&""HG丸ｺﾞｼｯｸM-PRO""&" & CStr(cPublicVar.m_NumFontSize) & Space(RightSpaceNum) & strPageNum & Space(cPublicVar.m_LRSpace))
                            End With
                    End Select
            End Select
        End If

        ' Drops the local reference to the page-attribute object once the section has been set.
        PageAttr = Nothing
    End Sub
#End Region

#Region "列幅"
    ''' <summary>
    ''' 1以上の列幅は整数部分のみを返す
    ''' </summary>
    Public Function retColWidth(ByVal sngVal As Single, ByVal CP As cPrinterSetting.vbReportOutPut) As Single
        ' Widths of 1 or more lose their fraction through Int, which for these positive values
        ' truncates: 12.7 becomes 12. Widths below 1, including 0 and negatives, are returned
        ' unchanged, so 0.5 stays 0.5 instead of collapsing to 0.
        Dim sngWidth As Single

        If sngVal >= 1 Then
            sngWidth = Int(sngVal)
        Else
            sngWidth = sngVal
        End If

        Return sngWidth
    End Function
#End Region

#Region "色変換"
    ''' <summary>
    ''' アルバムの色番号を Excel97 の色インデックスに変換する
    ''' </summary>
    Public Function GetVBReportExcel97RGBColorIndex(ByVal AlbumColorIndex As Long) As Integer
        ' Fixed lookup from album colour numbers 1 to 40 to Excel 97 colour indexes. Each of the
        ' 40 inputs maps to a different index, so no two album colours merge; for example 7 gives
        ' 23 and 40 gives 9.
        Dim ColorIndex As Integer

        Select Case AlbumColorIndex
            Case 1
                ColorIndex = 8
            Case 2
                ColorIndex = 10
            Case 3
                ColorIndex = 11
            Case 4
                ColorIndex = 12
            Case 5
                ColorIndex = 14
            Case 6
                ColorIndex = 15
            Case 7
                ColorIndex = 23
            Case 8
                ColorIndex = 60
            Case 9
                ColorIndex = 59
            Case 10
                ColorIndex = 58
            Case 11
                ColorIndex = 56
            Case 12
                ColorIndex = 18
            Case 13
                ColorIndex = 62
            Case 14
                ColorIndex = 63
            Case 15
                ColorIndex = 37
            Case 16
                ColorIndex = 53
            Case 17
                ColorIndex = 19
            Case 18
                ColorIndex = 17
            Case 19
                ColorIndex = 38
            Case 20
                ColorIndex = 54
            Case 21
                ColorIndex = 52
            Case 22
                ColorIndex = 50
            Case 23
                ColorIndex = 57
            Case 24
                ColorIndex = 49
            Case 25
                ColorIndex = 48
            Case 26
                ColorIndex = 20
            Case 27
                ColorIndex = 55
            Case 28
                ColorIndex = 51
            Case 29
                ColorIndex = 13
            Case 30
                ColorIndex = 40
            Case 31
                ColorIndex = 61
            Case 32
                ColorIndex = 22
            Case 33
                ColorIndex = 45
            Case 34
                ColorIndex = 47
            Case 35
                ColorIndex = 43
            Case 36
                ColorIndex = 42
            Case 37
                ColorIndex = 41
            Case 38
                ColorIndex = 44
            Case 39
                ColorIndex = 46
            Case 40
                ColorIndex = 9
        End Select

        ' A number outside 1 to 40 matches no Case, so ColorIndex keeps its default and 0 is
        ' returned, a value no listed case produces.
        Return ColorIndex
    End Function
#End Region

End Module
