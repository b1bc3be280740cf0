' Builds the page-number text for the report preview's current page and writes it into a header or
' footer section. It splits the global page-number format at "#" into a prefix and a suffix and
' passes both through ChangeNToTotalPageNum. It then joins them around an "&P" page code with a
' plus or minus offset, which comes from the start page, the configured start number, the page
' count of earlier sheets, the cover setting and the duplex layout. Global flags choose header or
' footer and the section, which can be mirrored per page, and m_LRSpace controls the padding. The
' text is prefixed with a font name and size code. Apart from its parameters, every input comes
' from cPublicVar and cPrinterSetting, so those must be set before the call.
Imports System.Runtime.InteropServices
Partial Module cPrintAttr

    ''' <summary>
    ''' ページ番号を印字する
    ''' </summary>
    Sub VBReportPageNumShow(ByVal CP As cPrinterSetting.vbReportOutPut, _
                            ByVal StartPage As Integer, _
                            ByVal PageNum As Integer, _
                            ByVal tmpTotalPageNum As Integer, _
                            ByVal PreSheetTotalPageNum As Integer, _
                            Optional ByVal FlagReverse As Boolean = False)

        Dim tmpStr As String
        Dim PageNumFLPos As Integer
        Dim tmpPageY As Integer
        Dim TmpPageNumFirst As String
        Dim TmpPageNumLast As String

        Dim tmpSpaceStr As String

        Dim flagPositionTmp As Integer
        Dim flagTBSelectTmp As Boolean


        Dim SpaceHalfCount As Integer
        Dim SpaceAdjustment As Integer
        Dim NumHalfflg As Integer

        Dim pageOrg As XlsxReport.IXlsPageAttr

        tmpStr = Nothing

        TmpPageNumFirst = String.Empty  ' 先頭文字列
        TmpPageNumLast = String.Empty   ' 終末文字列

        ' IndexOf returns -1 when the format has no "#". The prefix and suffix then stay empty,
        ' and the result is only the "&P" code with its offset.
        PageNumFLPos = cPublicVar.m_PageNumFormat.IndexOf("#")

        If PageNumFLPos >= 0 Then  ' "#" が見つかった場合

            ' "#" の前までを取り出し
            TmpPageNumFirst = cPublicVar.m_PageNumFormat.Substring(0, PageNumFLPos)
            ' The suffix is read only when "#" is not the last character. A trailing "#" leaves
            ' the suffix empty, which also keeps Substring(0, 1) below from running on an empty
            ' string.
            If PageNumFLPos < cPublicVar.m_PageNumFormat.Length - 1 Then
                ' "#" の後ろを取り出し
                TmpPageNumLast = cPublicVar.m_PageNumFormat.Substring(PageNumFLPos + 1)

                ' A suffix that begins with one of the digits 0 to 9 is preceded by a space so it
                ' does not run into the offset number; for example, "&P+2" followed by "1" would
                ' become "&P+21".
                tmpPageY = Val(TmpPageNumLast.Substring(0, 1))

                If TmpPageNumLast.Substring(0, 1) Like "[0-9]" Then
                    TmpPageNumLast = Space(1) & TmpPageNumLast
                End If

            End If

            ' Both parts go through ChangeNToTotalPageNum with the total page count after the
            ' suffix's digit check, so the check sees the suffix as it is written in the format.
            TmpPageNumFirst = ChangeNToTotalPageNum(TmpPageNumFirst, tmpTotalPageNum)
            TmpPageNumLast = ChangeNToTotalPageNum(TmpPageNumLast, tmpTotalPageNum)

        End If


        ' Without a cover, print and preview add StartPage - 1 + m_PageStartNum - 1 to &P; for
        ' example, StartPage 3 and m_PageStartNum 1 give "&P+2". A negative sum puts the sign into
        ' the code followed by the absolute value, so StartPage 1 with m_PageStartNum 0 gives
        ' "&P-1" rather than "&P+-1".
        If cPrinterSetting.m_FlagShowCover = False Then
            If CP = cPrinterSetting.vbReportOutPut.MM_Print Or CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                If StartPage - 1 + cPublicVar.m_PageStartNum - 1 < 0 Then
                    tmpStr = TmpPageNumFirst & "&P-" & _
                                Math.Abs(StartPage - 1 + cPublicVar.m_PageStartNum - 1) & TmpPageNumLast
                Else
                    tmpStr = TmpPageNumFirst & "&P+" & _
                             (StartPage - 1 + cPublicVar.m_PageStartNum - 1) & TmpPageNumLast
                End If
            Else
                ' Other outputs base the offset on PreSheetTotalPageNum instead of StartPage:
                ' m_PageStartNum 1 with 5 pages on earlier sheets gives "&P+5". When there is no
                ' suffix, one half-width space is appended in its place.
                If TmpPageNumLast = String.Empty Then
                    If cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum < 0 Then
                        tmpStr = TmpPageNumFirst & "&P-" & _
                                    Math.Abs(cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum) & Space(1)
                    Else
                        tmpStr = TmpPageNumFirst & "&P+" & _
                                 (cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum) & Space(1)
                    End If
                Else
                    If cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum < 0 Then
                        tmpStr = TmpPageNumFirst & "&P-" & _
                                    Math.Abs(cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum) & TmpPageNumLast
                    Else
                        tmpStr = TmpPageNumFirst & "&P+" & _
                                 (cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum) & TmpPageNumLast
                    End If
                End If
            End If

        Else
            ' With a cover shown, the print/preview offset drops one more page for the
            ' single-sided layout and two for any other layout. For example, StartPage 1 and
            ' m_PageStartNum 1 give "&P-1" single-sided and "&P-2" otherwise.
            If CP = cPrinterSetting.vbReportOutPut.MM_Print Or CP = cPrinterSetting.vbReportOutPut.MM_Preview Then
                If cPrinterSetting.m_PrintLayoutType = cPrinterSetting.PrintType.SinglePrint Then
                    '片面印刷の場合
                    If StartPage - 1 + cPublicVar.m_PageStartNum - 1 - 1 < 0 Then
                        tmpStr = TmpPageNumFirst & "&P-" & _
                                    Math.Abs(StartPage - 1 + cPublicVar.m_PageStartNum - 1 - 1) & TmpPageNumLast
                    Else
                        tmpStr = TmpPageNumFirst & "&P+" & _
                                 (StartPage - 1 + cPublicVar.m_PageStartNum - 1 - 1) & TmpPageNumLast
                    End If
                Else
                    '両面印刷の場合は１ページ足す
                    If StartPage - 1 + cPublicVar.m_PageStartNum - 1 - 2 < 0 Then
                        tmpStr = TmpPageNumFirst & "&P-" & _
                                    Math.Abs(StartPage - 1 + cPublicVar.m_PageStartNum - 1 - 2) & TmpPageNumLast
                    Else
                        tmpStr = TmpPageNumFirst & "&P+" & _
                                 (StartPage - 1 + cPublicVar.m_PageStartNum - 1 - 2) & TmpPageNumLast
                    End If
                End If
            Else
                ' Same offset as the coverless branch for other outputs, but an empty suffix is
                ' replaced by a line feed (vbLf) instead of a space.
                If TmpPageNumLast = String.Empty Then
                    If cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum < 0 Then
                        tmpStr = TmpPageNumFirst & "&P-" & _
                                    Math.Abs(cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum) & vbLf
                    Else
                        tmpStr = TmpPageNumFirst & "&P+" & _
                                 (cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum) & vbLf
                    End If
                Else
                    If cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum < 0 Then
                        tmpStr = TmpPageNumFirst & "&P-" & _
                                    Math.Abs(cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum) & TmpPageNumLast
                    Else
                        tmpStr = TmpPageNumFirst & "&P+" & _
                                 (cPublicVar.m_PageStartNum - 1 + PreSheetTotalPageNum) & TmpPageNumLast
                    End If
                End If
            End If
        End If


        ' These are working copies, so the mirroring below affects only this call and leaves the
        ' cPublicVar settings unchanged.
        flagPositionTmp = cPublicVar.m_FlagPosition
        flagTBSelectTmp = cPublicVar.m_FlagTBSelect

        If FlagReverse = True Then
            ' When GetFlagTY returns 0 for this page, positions 1 and 3 are swapped and position 2
            ' stays where it is. For any other result the number moves between header and footer
            ' instead; only one of the two changes is applied per page.
            If GetFlagTY(PageNum) = 0 Then
                If flagPositionTmp = 1 Then
                    flagPositionTmp = 3
                ElseIf flagPositionTmp = 3 Then
                    flagPositionTmp = 1
                End If
            Else
                If flagTBSelectTmp = True Then flagTBSelectTmp = False Else flagTBSelectTmp = True
            End If
        End If

        ' VB's / gives a Double, which is rounded to Integer with banker's rounding: m_LRSpace 4
        ' gives 2, 3 gives 2 (1.5 rounds to even), and 5 gives 2 (2.5 rounds to even).
        SpaceAdjustment = cPublicVar.m_LRSpace / 2

        If SpaceAdjustment > 0 Then
            ' These are full-width spaces, so SpaceAdjustment of them serve in the third section
            ' as the counterpart of the m_LRSpace half-width spaces used in the first and second
            ' sections.
            tmpSpaceStr = New String("　"c, SpaceAdjustment)
        Else
            tmpSpaceStr = String.Empty
        End If


        ' NumHalfflg and SpaceHalfCount insert one half-width space between the font size code and
        ' a page string that starts with a digit. Without it the digit would be read as part of
        ' the size number: "&10" followed by "5" would read as size 105.
        If cPublicVar.m_LRSpace = 0 Then NumHalfflg = 1 Else NumHalfflg = 0


        If tmpStr <> String.Empty Then

            Select Case tmpStr.Substring(0, 1)

                ' The first and second sections already have m_LRSpace spaces after the size, so
                ' they need the extra space only when m_LRSpace is 0. The third section puts its
                ' padding after the number, so it always needs the extra space.
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"

                    SpaceHalfCount = 1
                    If cPublicVar.m_LRSpace = 0 Then NumHalfflg = 1 Else NumHalfflg = 0

                ' A string that starts with anything else needs no separator, including the "&" of
                ' the page code when the prefix is empty.
                Case Else

                    SpaceHalfCount = 0
                    NumHalfflg = 0

            End Select

        End If


        ' Attribute object of the current page of the preview form's report; the form and its
        ' report must exist before this call.
        pageOrg = cPrinterSetting.PrintPreviewForm.XlsxReport1.Page.Attr

        ' flagTBSelectTmp True writes the header and False writes the footer. flagPositionTmp 1, 2
        ' and 3 pass the text as the first, second or third section argument, and any other
        ' position writes nothing.
        If flagTBSelectTmp = True Then

            Select Case flagPositionTmp

                Case 1

                    ' Each text is a quoted font name code, the m_NumFontSize size code, the
                    ' padding and then the page string. m_NumFontName selects one of five fonts,
                    ' and any other value writes nothing.
                    Select Case cPublicVar.m_NumFontName

                        Case 0
                            'ＭＳ 明朝
                            pageOrg.Header("&""ＭＳ 明朝""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr)

                        Case 1
                            'ＭＳ Ｐ明朝
                            pageOrg.Header("&""ＭＳ Ｐ明朝""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr)

                        Case 2
                            'ＭＳ ゴシック
                            pageOrg.Header("&""ＭＳ ゴシック""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr)

                        Case 3
                            'ＭＳ Ｐゴシック
                            pageOrg.Header("&""ＭＳ Ｐゴシック""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr)

                        Case 4
                            'HG丸ｺﾞｼｯｸM-PRO
                            pageOrg.Header("&""HG丸ｺﾞｼｯｸM-PRO""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr)

                    End Select

                Case 2

                    Select Case cPublicVar.m_NumFontName

                        Case 0
                            'ＭＳ 明朝
                            pageOrg.Header(, "&""ＭＳ 明朝""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr, )

                        Case 1
                            'ＭＳ Ｐ明朝
                            pageOrg.Header(, "&""ＭＳ Ｐ明朝""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr, )

                        Case 2
                            'ＭＳ ゴシック
                            pageOrg.Header(, "&""ＭＳ ゴシック""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr, )

                        Case 3
                            'ＭＳ Ｐゴシック
                            pageOrg.Header(, "&""ＭＳ Ｐゴシック""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr, )

                        Case 4
                            'HG丸ｺﾞｼｯｸM-PRO
                            pageOrg.Header(, "&""HG丸ｺﾞｼｯｸM-PRO""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr, )

                    End Select

                ' The third section puts SpaceHalfCount spaces before the number and the
                ' full-width padding after it, so the gap sits to the right of the number.
                Case 3

                    Select Case cPublicVar.m_NumFontName

                        Case 0
                            'ＭＳ 明朝
                            pageOrg.Header(, , "&""ＭＳ 明朝""&" & cPublicVar.m_NumFontSize & Space(SpaceHalfCount) & _
                                                tmpStr & tmpSpaceStr)

                        Case 1
                            'ＭＳ Ｐ明朝
                            pageOrg.Header(, , "&""ＭＳ Ｐ明朝""&" & cPublicVar.m_NumFontSize & Space(SpaceHalfCount) & _
                                                tmpStr & tmpSpaceStr)

                        Case 2
                            'ＭＳ ゴシック
                            pageOrg.Header(, , "&""ＭＳ ゴシック""&" & cPublicVar.m_NumFontSize & Space(SpaceHalfCount) & _
                                                tmpStr & tmpSpaceStr)

                        Case 3
                            'ＭＳ Ｐゴシック
                            pageOrg.Header(, , "&""ＭＳ Ｐゴシック""&" & cPublicVar.m_NumFontSize & Space(SpaceHalfCount) & _
                                                tmpStr & tmpSpaceStr)

                        Case 4
                            'HG丸ｺﾞｼｯｸM-PRO
                            pageOrg.Header(, , "&""HG丸ｺﾞｼｯｸM-PRO""&" & cPublicVar.m_NumFontSize & Space(SpaceHalfCount) & _
                                                tmpStr & tmpSpaceStr)

                    End Select

            End Select

        Else

            ' The footer branch builds its text exactly like the header branch above, with the
            ' same positions, fonts and padding.
            Select Case flagPositionTmp

                Case 1

                    Select Case cPublicVar.m_NumFontName

                        Case 0
                            'ＭＳ 明朝
                            pageOrg.Footer("&""ＭＳ 明朝""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr)

                        Case 1
                            'ＭＳ Ｐ明朝
                            pageOrg.Footer("&""ＭＳ Ｐ明朝""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr)

                        Case 2
                            'ＭＳ ゴシック
                            pageOrg.Footer("&""ＭＳ ゴシック""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr)

                        Case 3
                            'ＭＳ Ｐゴシック
                            pageOrg.Footer("&""ＭＳ Ｐゴシック""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr)

                        Case 4
                            'HG丸ｺﾞｼｯｸM-PRO
                            pageOrg.Footer("&""HG丸ｺﾞｼｯｸM-PRO""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr)

                    End Select

                Case 2

                    Select Case cPublicVar.m_NumFontName

                        Case 0
                            'ＭＳ 明朝
                            pageOrg.Footer(, "&""ＭＳ 明朝""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr, )

                        Case 1
                            'ＭＳ Ｐ明朝
                            pageOrg.Footer(, "&""ＭＳ Ｐ明朝""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr, )

                        Case 2
                            'ＭＳ ゴシック
                            pageOrg.Footer(, "&""ＭＳ ゴシック""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr, )

                        Case 3
                            'ＭＳ Ｐゴシック
                            pageOrg.Footer(, "&""ＭＳ Ｐゴシック""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr, )

                        Case 4
                            'HG丸ｺﾞｼｯｸM-PRO
                            pageOrg.Footer(, "&""HG丸ｺﾞｼｯｸM-PRO""&" & cPublicVar.m_NumFontSize & Space(cPublicVar.m_LRSpace) & _
                                            Space(NumHalfflg) & tmpStr, )

                    End Select

                Case 3

                    Select Case cPublicVar.m_NumFontName

                        Case 0
                            'ＭＳ 明朝
                            pageOrg.Footer(, , "&""ＭＳ 明朝""&" & cPublicVar.m_NumFontSize & Space(SpaceHalfCount) & _
                                                tmpStr & tmpSpaceStr)

                        Case 1
                            'ＭＳ Ｐ明朝
                            pageOrg.Footer(, , "&""ＭＳ Ｐ明朝""&" & cPublicVar.m_NumFontSize & Space(SpaceHalfCount) & _
                                                tmpStr & tmpSpaceStr)

                        Case 2
                            'ＭＳ ゴシック
                            pageOrg.Footer(, , "&""ＭＳ ゴシック""&" & cPublicVar.m_NumFontSize & Space(SpaceHalfCount) & _
                                                tmpStr & tmpSpaceStr)

                        Case 3
                            'ＭＳ Ｐゴシック
                            pageOrg.Footer(, , "&""ＭＳ Ｐゴシック""&" & cPublicVar.m_NumFontSize & Space(SpaceHalfCount) & _
                                                tmpStr & tmpSpaceStr)

                        Case 4
                            'HG丸ｺﾞｼｯｸM-PRO
                            pageOrg.Footer(, , "&""HG丸ｺﾞｼｯｸM-PRO""&" & cPublicVar.m_NumFontSize & Space(SpaceHalfCount) & _
                                                tmpStr & tmpSpaceStr)

                    End Select

            End Select

        End If

        ' Releases the local reference to the page attributes once the text has been written.
        pageOrg = Nothing

    End Sub

End Module
