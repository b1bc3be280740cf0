' Loads album files in four older text layouts into the program's shared settings, with one public
' opener per layout. Each opener works in two passes. The first pass copies every value of the
' file, in order, into the shared strXData buffer. It uses Input for plain fields, and LineInput
' plus StringProcess for quoted text that may hold commas, doubled quotes or line breaks. The
' second pass walks strXData with a running index k and assigns each value to its setting, so its
' index steps must match the first pass's read order value for value. SetLayoutSettingDataOldest
' then reads the per-style layout grids from wherever k stops.
Option Strict On
Option Explicit On
Module mFileOpenOldest
	''' <summary>
	''' True while a quoted value that began on an earlier line is still open. StringProcess sets it
	''' on an opening line and clears it when a value completes. It sits at module level, so it
	''' keeps its state between calls and between opens, and only StringProcess changes it.
	''' </summary>
	Private flagSingleChr As Boolean
	''' <summary>
	''' Holds the text of an open multi-line value: the opening line without its quote, then each
	''' later line joined by vbCrLf. When the closing line arrives it is stored as one value and
	''' emptied.
	''' </summary>
	Private Singlestr As String

	''' <summary>
	''' Interprets one physical line as part of a quoted or bare value and, when a value is
	''' complete, writes it to strXData(intDat) and advances intDat. It decides by the parity of the
	''' quote runs at the two ends of the line. An odd run holds a real delimiting quote plus
	''' escaped pairs; an even run holds only escaped pairs. intDat and NN are the caller's index
	''' and buffer bound, updated in place, so a caller's loop advances by completed values, not by
	''' lines read.
	''' </summary>
	Private Sub StringProcess(ByVal strTemp As String, ByRef intDat As Integer, ByRef NN As Integer)
		Dim i As Integer
		Dim intQuote1 As Integer = 0
		Dim intQuote2 As Integer = 0

        ' A line of exactly two quote characters is taken as a complete empty value, whatever
        ' state is open, bypassing the run scan below.
        If strTemp <> """""" Then '“"”ではないとき
            ' Counts the run of quote characters at the start of the line; the scan stops at the
            ' first other character.
            For i = 1 To strTemp.Length
                If (strTemp.Substring(i - 1, 1) <> """") Then Exit For
                intQuote1 = intQuote1 + 1
            Next i
            ' The trailing run is counted only when the line has some non-quote character,
            ' scanning back from the end. For the line "He said ""hi""" the leading run is 1 and
            ' the trailing run is 3, both odd, so it is a complete one-line value.
            If intQuote1 < strTemp.Length Then
                For i = strTemp.Length To 1 Step -1
                    If (strTemp.Substring(i - 1, 1) <> """") Then Exit For
                    intQuote2 = intQuote2 + 1
                Next i
            Else
                ' The line is quotes only, so both runs would be the same characters; the total
                ' count and the open-value flag decide instead. Outside an open value, an even
                ' count is a complete value and an odd count opens a multi-line value. Inside one,
                ' an even count is a middle line and an odd count closes it.
                If Not (flagSingleChr) Then
                    ' Example: four quotes outside an open value give counts 1 and 1; stripping
                    ' the outer pair leaves two quotes, which unescape to a value of one quote
                    ' character. Three quotes give 1 and 0, an opening line whose text so far is
                    ' one quote.
                    If (intQuote1 Mod 2 = 0) Then
                        intQuote1 = 1
                        intQuote2 = 1
                    Else
                        intQuote1 = 1
                        intQuote2 = 0
                    End If
                Else
                    ' Inside an open value, four quotes give 0 and 0 and append two quote
                    ' characters after unescaping, while three give 0 and 1, a closing line. An
                    ' empty line also reaches here with a count of 0, so inside an open value it
                    ' adds a blank line.
                    If (intQuote1 Mod 2 = 0) Then
                        intQuote1 = 0
                        intQuote2 = 0
                    Else
                        intQuote1 = 0
                        intQuote2 = 1
                    End If
                End If
            End If
        Else
            intQuote1 = 1
            intQuote2 = 1
        End If

        ' Both runs odd: the value starts and ends on this line.
        If (intQuote1 Mod 2 = 1) And (intQuote2 Mod 2 = 1) Then '' “"”ならば
            ' Every write site in this module grows the buffer when the index is past 8500, so NN
            ' keeps pace with the index. Index 8501 raises the bound to 8501, 8502 to 8502, and
            ' Preserve keeps the values already read.
            If intDat > 8500 Then
                NN = NN + 1
                ReDim Preserve strXData(NN)
            End If
            If (strTemp = """""") Then
                strXData(intDat) = ""
            Else
                ' Drops the first and last characters, the delimiting quotes, then turns each
                ' doubled quote back into one: "He said ""hi""" becomes He said "hi".
                strTemp = strTemp.Substring(1, strTemp.Length - 2)
                strTemp = Replace(strTemp, """""", """")
                strXData(intDat) = strTemp
            End If
            intDat = intDat + 1
            ' A completed one-line value also clears any multi-line state, so the next line starts
            ' fresh.
            Singlestr = ""
            flagSingleChr = False
        ElseIf (intQuote1 Mod 2 = 1) And (intQuote2 Mod 2 = 0) Then '“"ABC”の場合
            strTemp = strTemp.Substring(1)
            strTemp = Replace(strTemp, """""", """")
            Singlestr = strTemp
            flagSingleChr = True
        ElseIf (intQuote1 Mod 2 = 0) And (intQuote2 Mod 2 = 0) Then '“ABC”の場合
            strTemp = Replace(strTemp, """""", """")
            If (flagSingleChr) Then
                Singlestr = Singlestr & vbCrLf & strTemp
            Else
                If intDat > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                strXData(intDat) = strTemp
                intDat = intDat + 1
            End If
        ElseIf ((intQuote1 Mod 2 = 0) And (intQuote2 Mod 2 = 1)) Then '“ABC"”の場合
            strTemp = strTemp.Substring(0, strTemp.Length - 1)
            strTemp = Replace(strTemp, """""", """")
            Singlestr = Singlestr & vbCrLf & strTemp
            If intDat > 8500 Then
                NN = NN + 1
                ReDim Preserve strXData(NN)
            End If
            strXData(intDat) = Singlestr
            flagSingleChr = False
            intDat = intDat + 1
            Singlestr = ""
        ElseIf (strTemp = "#TRUE#") Or (strTemp = "#FALSE#") Then
            If intDat > 8500 Then
                NN = NN + 1
                ReDim Preserve strXData(NN)
            End If
            strXData(intDat) = (strTemp.Substring(1, strTemp.Length - 2))
            intDat = intDat + 1
        End If

    End Sub
    ''' <summary>
    ''' Strips every '#' and converts through CBool, so a flag written as #TRUE# or #FALSE# converts
    ''' the same as True, False or a number. Text that CBool cannot convert, including an empty
    ''' string, throws, and the callers' Catch blocks turn that into a failed open.
    ''' </summary>
    Private Function RetBool(ByVal strData As String) As Boolean
		RetBool = CBool(strData.Replace("#", ""))
	End Function
	''' <summary>
	''' Opens the layout with the most fixed sections, the only one here that carries cover data.
	''' tmpAlbumPath is the file read and tmpAlbumFolderPath the album's data folder. CP chooses
	''' whether frmAlbum.OpenSubProc runs after a successful load. Returns 1 on success. On an
	''' exception it clears the drawing flag, restores the cursor, sets an error number, beeps,
	''' shows frmErrorDialog and returns 0. Settings assigned before the failure stay as assigned.
	''' </summary>
	Public Function OpenVersionFifthFile(ByVal VerName As String, ByRef tmpAlbumPath As String, ByVal tmpAlbumFolderPath As String, ByVal CP As Boolean) As Integer
		Dim FN As Integer
		Dim i As Integer, j As Integer
		Dim k As Integer, tmpstr As String
        Dim strTemp As String
        Dim flagTitleArray As Boolean
        Dim flagCommentArray As Boolean
        Dim flagHeaderFooterArray As Boolean
        Dim flagHeaderFooter As Boolean
        Dim flagRegWord As Boolean
        Dim tmpTabNum As Integer
        Dim tmpPaperNum As Integer

        Dim intComment As Short
        Dim intCandidate As Short
        Dim NN As Integer
        ' strXData starts with room for indices 0 to 8500; ReDim without Preserve also discards
        ' whatever a previous open left in it. Index 0 is never written because reading starts at
        ' 1.
        NN = 8500 '読み込み数
        ReDim strXData(NN)
        ' Assigned before anything is read, so it already holds the new folder even if the open
        ' then fails; on success it is reassigned with a trailing separator.
        m_AlbumDataFolderPath = tmpAlbumFolderPath

        ' First pass: every value in the file is copied in order into strXData from index 1, with
        ' j as the next free index. Only the header counts and flags that fix section lengths are
        ' interpreted here.
        Try
            FN = FreeFile()
            FileOpen(FN, tmpAlbumPath, OpenMode.Input)

            j = 1
            i = 1
            ' The 16 header fields are read with Input. Field 7 gives the page count, and fields
            ' 10 and 11 give the two factors of the picture-slot count. Fields 13 to 16 say
            ' whether the header, footer, title and comment text sections exist. Since j starts at
            ' 1 and runs alongside i, field n lands in strXData(n).
            Do Until i > 16
                Input(FN, strXData(j))
                If i = 7 Then
                    m_TotalpageNum = CInt(Val(strXData(j))) '総頁数
                End If

                If i = 10 Then
                    tmpTabNum = CInt(Val(strXData(j))) '' レイアウトスタイル
                End If

                If i = 11 Then
                    tmpPaperNum = CInt(Val(strXData(j))) '' レイアウトスタイルのNumber
                End If

                If i = 13 Then
                    flagHeaderFooterArray = RetBool(strXData(j))
                End If
                If i = 14 Then
                    flagHeaderFooter = RetBool(strXData(j))
                End If
                If i = 15 Then
                    flagTitleArray = RetBool(strXData(j))
                End If
                If i = 16 Then
                    flagCommentArray = RetBool(strXData(j))
                End If
                j = j + 1
                i = i + 1
            Loop
            ' Picture-slot count: the two layout factors times the page count. Example: factors 2
            ' and 3 with 4 pages give 24, so 24 picture names follow, plus 24 titles and 24
            ' comments when those sections exist. intComment is a Short, so a product above 32767
            ' makes CShort throw and the open ends as a read fault.
            intComment = CShort(tmpTabNum * tmpPaperNum * m_TotalpageNum)
            k = j
            ' Picture names are read line by line so StringProcess can join a quoted value spread
            ' over several lines. The loop stops once j has advanced by intComment completed
            ' values, not lines. Because the test is at the bottom, at least one line is read even
            ' when the count is 0.
            Do '写真ファイル名
                strTemp = LineInput(FN)
                StringProcess(strTemp, j, NN)
            Loop While j < intComment + k
            ' Title and comment sections exist only when their header flags are set. Each holds
            ' one value per picture slot, and k is reset to the current j so the count starts from
            ' this section.
            If flagTitleArray Then
                k = j
                Do 'タイトル文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < intComment + k
            End If
            If flagCommentArray Then
                k = j
                Do 'コメント文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < intComment + k
            End If
            ' Header and footer text sections hold one value per page rather than per slot.
            If flagHeaderFooterArray Then
                k = j
                Do 'ヘッダー文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < m_TotalpageNum + k
            End If
            If flagHeaderFooter Then
                k = j
                Do 'フッター文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < m_TotalpageNum + k
            End If
            ' 112 plain fields read with Input, which splits on commas. Call the index of the
            ' first one B; the second pass reaches it as k + 1 after the text sections, and later
            ' offsets are counted from B. The index is checked before each write so the buffer
            ' grows one slot at a time.
            i = 1
            Do Until i > 100 + 10 + 2 '112
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
                i = i + 1
            Loop


            ' Two text values at B+112 and B+113, which the second pass assigns to the
            ' picture-number format's left and right texts. Reading them by line keeps any comma
            ' or doubled quote inside them.
            strTemp = LineInput(FN)
            StringProcess(strTemp, j, NN)
            strTemp = LineInput(FN)
            StringProcess(strTemp, j, NN)

            i = 1
            ' Three plain fields at B+114 to B+116; the bound 4 - 1 makes i run 1 to 3.
            Do Until i > 4 - 1
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
                i = i + 1
            Loop

            ' One text value at B+117, later the date prefix, followed by seven plain fields at
            ' B+118 to B+124.
            strTemp = LineInput(FN)
            StringProcess(strTemp, j, NN)
            i = 1
            Do Until i > 8 - 1
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
                i = i + 1
            Loop
            ' Ten text values at B+125 to B+134, later taken as the registered words. k records
            ' the start index so the loop ends after exactly ten completed values.
            Dim n As Integer
            n = 10
            k = j
            Do
                strTemp = LineInput(FN)
                StringProcess(strTemp, j, NN)
            Loop While j < n + k
            i = 1
            ' Fifteen plain fields at B+135 to B+149. The second pass reads them as three cover
            ' flags, the layout type, the cover title index and ten cover show checks.
            Do Until i > 16 - 1
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
                i = i + 1
            Loop

            ' Two count-prefixed lists, read by the second pass as cover title candidates and
            ' cover item candidates. For each, a count is read with Input, then that many text
            ' values by line. Here k only counts the two passes, and i marks where the list's
            ' values begin.
            k = 0
            Do Until k > 1 '2
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
                ' n is the count just stored at j - 1. Example: a stored 3 means the next three
                ' completed values belong to this list, and the loop stops once j reaches i + 3.
                n = CInt(Val(strXData(j - 1)))
                i = j
                Do
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < n + i
                k = k + 1
            Loop
            i = 1
            ' Ten plain fields, later the cover item indices, followed by ten text values, later
            ' the cover contents.
            Do Until i > 10 '10
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
                i = i + 1
            Loop

            n = 10
            k = j
            Do
                strTemp = LineInput(FN)
                StringProcess(strTemp, j, NN)
            Loop While j < n + k

            ' Everything left up to end of file is read with Input: the 18 cover style indices,
            ' then all the layout grids that SetLayoutSettingDataOldest consumes. How many grids
            ' follow depends on the version checks there, so this part has no fixed length.
            Do Until EOF(FN)
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
            Loop

            ' The file is closed before any interpretation; the second pass works only on
            ' strXData.
            FileClose(FN)

        Catch
            ' Any failure while reading, such as reading past the end of the file, a malformed
            ' field or the Short overflow, lands here. The file is closed, the error number is set
            ' to DataReadFault before the dialog is shown, and 0 is returned, so the second pass
            ' never runs on a partial buffer.
            FileClose(FN)
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default

            m_intErrorNo = mFileOpenNew.ErrorFaultNO.DataReadFault
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            Return 0
        End Try
        ' Second pass: k walks strXData in the order the first pass filled it. Every step of k
        ' must equal the number of values read above for that section; otherwise every later
        ' setting is taken from the wrong index.
        Try
            ' With k = 2, k + 1 through k + 6 address header fields 3 to 8, and k + 10 addresses
            ' field 12. Header field 7 thus sets m_TotalpageNum again, to the same number the
            ' first pass used for section lengths.
            k = 2 '４行飛ばしでスタート
            tmpstr = strXData(k + 1)
            FlagTYArray = RetBool(strXData(k + 2))
            m_MaxPicNum = CInt(Val(strXData(k + 3)))
            LastPicNum = CInt(Val(strXData(k + 4)))
            m_TotalpageNum = CInt(Val(strXData(k + 5)))
            m_FlagPaperSize = CInt(Val(strXData(k + 6)))
            LayoutStyle = CInt(Val(strXData(k + 10)))
            ' m_SelectedTabNum is the stored style minus one: a stored 1 gives 0.
            m_SelectedTabNum = LayoutStyle - 1
            ' Per-slot arrays get upper bound intComment and per-page arrays upper bound
            ' m_TotalpageNum. Every loop below starts at 1, so element 0 stays unused. The RTF
            ' arrays are set to empty strings for every slot and page because nothing below fills
            ' them.
            ReDim PicArray(intComment)
            ReDim TitleArray(intComment)
            ReDim RTFTitleArray(intComment)
            ReDim CommentArray(intComment)
            ReDim HeaderArray(m_TotalpageNum)
            ReDim FooterArray(m_TotalpageNum)
            ReDim RTFHeaderArray(m_TotalpageNum)
            ReDim RTFFooterArray(m_TotalpageNum)
            ReDim RTFCommentArray(intComment)
            For i = 1 To intComment
                RTFTitleArray(i) = String.Empty
                RTFCommentArray(i) = String.Empty
            Next i
            For i = 1 To m_TotalpageNum
                RTFHeaderArray(i) = String.Empty
                RTFFooterArray(i) = String.Empty
            Next i
            ' k becomes 16, the last header index, so PicArray(i) reads strXData(16 + i); the
            ' first picture name is at 17, where the first pass put it.
            k = k + 14
            For i = 1 To intComment
                PicArray(i) = strXData(k + i)
            Next
            ' After each section k moves past it, and optional sections move it only when their
            ' flag is set, mirroring the reads. Example: 24 slots with titles but no comments, and
            ' 4 pages with headers only, leave k at 16 + 24 + 24 + 4 = 68.
            k = k + intComment
            If flagTitleArray Then
                For i = 1 To intComment
                    TitleArray(i) = strXData(k + i)
                Next
                k = k + intComment
            End If
            If flagCommentArray Then
                For i = 1 To intComment
                    CommentArray(i) = strXData(k + i)
                Next
                k = k + intComment
            End If
            If flagHeaderFooterArray Then
                For i = 1 To m_TotalpageNum
                    HeaderArray(i) = strXData(k + i)
                Next
                k = k + m_TotalpageNum
            End If
            If flagHeaderFooter Then
                For i = 1 To m_TotalpageNum
                    FooterArray(i) = strXData(k + i)
                Next
                k = k + m_TotalpageNum
            End If
            ' k + 1 is B, the first of the 112 plain fields; the selected sheet and paper come
            ' first, then k steps by 2.
            k = k + 1
            m_SelectedPicSheetNum = CInt(Val(strXData(k)))

            m_FlagSelectedPaper = CInt(Val(strXData(k + 1)))
            k = k + 2
            ' Four groups of four margins occupy B+2 to B+17; each group fills indices 0 to 3 and
            ' then moves k by 4.
            For i = 0 To 3
                Lmargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                Rmargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                Umargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                Dmargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            ' Seven tmNumberInfomation fields, each four values wide for indices 0 to 3, occupy
            ' B+18 to B+45.
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagShowNumber = RetBool(strXData(k + i))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagTBSelect = RetBool(strXData(k + i))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagPosition = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmTBSpace = CSng(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmLRSpace = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmNumFontName = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmNumFontSize = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            ' OptWH is at B+46. The two steps that follow move k over B+47 to B+70 without reading
            ' them, leaving it at B+71.
            OptWH = RetBool(strXData(k))
            k = k + 15

            k = k + 10 '画像設定の全てのタブの白く補正する

            ' m_FlagKeisenShow is at B+81 and the ten values before it are not read. k then moves
            ' to B+82, and two steps of 10 bring it to B+102.
            m_FlagKeisenShow = RetBool(strXData(k + 10))
            k = k + 11 '罫線なし:7
            k = k + 10
            k = k + 10
            ' m_FlagYohakuShow is at B+107, and k moves on to B+108.
            m_FlagYohakuShow = RetBool(strXData(k + 5))
            k = k + 6 '余白
            ' From B+108, seventeen picture-number, date and number-display values follow, ending
            ' at B+124. The three texts among them, at k + 4, k + 5 and k + 9, fall on B+112,
            ' B+113 and B+117, the values the first pass read by line. The rest fall on Input
            ' fields.
            mPicNum.m_TitleShowOneSelect = CType(CInt(Val(strXData(k))), mPicNum.EnumShowSelect)
            mPicNum.m_CommentShowMultiSelect = CInt(Val(strXData(k + 1)))
            mPicNum.m_FileExtention = CInt(Val(strXData(k + 2))) '添え字
            mPicNum.m_PicNumFormat = CInt(Val(strXData(k + 3))) '添え字
            mPicNum.m_strPicNumFormatLeft = strXData(k + 4) '"写真番号("があればよい
            mPicNum.m_strPicNumFormatRight = strXData(k + 5) '")"があればよい
            mPicNum.m_PicStartNum = CInt(Val(strXData(k + 6)))
            mPicNum.m_PictureDateFormat = CInt(Val(strXData(k + 7)))
            mPicNum.m_FlagDatePrefix = RetBool(strXData(k + 8)) '前置詞フラグ
            mPicNum.m_strDatePrefix = strXData(k + 9) '접두사あればよい
            m_FlagShowNumber = RetBool(strXData(k + 10))
            m_FlagTBSelect = RetBool(strXData(k + 11))
            m_FlagPosition = CInt(Val(strXData(k + 12)))
            m_TBSpace = CSng(Val(strXData(k + 13)))
            m_LRSpace = CInt(Val(strXData(k + 14)))
            m_NumFontName = CInt(Val(strXData(k + 15)))
            m_NumFontSize = CInt(Val(strXData(k + 16)))

            ' k is now B+125, the first of the ten registered words read by line.
            k = k + 17
            flagRegWord = False
            ' RegWordArray's first column is replaced only when at least one of the ten words is
            ' non-empty; if all ten are empty, the words already in memory are kept. When
            ' replaced, entries 1 to 10 are cleared, then entry i + 1 is filled from strXData(k +
            ' i).
            For i = 0 To 9
                If (strXData(k + i) <> String.Empty) Then
                    flagRegWord = True
                    Exit For
                End If
            Next i
            If (flagRegWord) Then
                For i = 1 To 10
                    RegWordArray(i, 0) = String.Empty
                Next i
                For i = 0 To 9
                    RegWordArray(i + 1, 0) = strXData(k + i)
                Next i
            End If
            ' These three are reset on every open rather than read from the file.
            m_RegWordTabTC = 0
            m_RegWordTabHF = 0
            m_FlagStepByStepInput = False

            ' k = B+135, the start of the cover section. Three cover flags and the layout type
            ' come first, then the title index at B+139 and the ten show checks at B+140 to B+149.
            k = k + 10
            'カバー用の読み込み()
            m_FlagPageFolder = RetBool(strXData(k))
            m_FlagPageRoll = RetBool(strXData(k + 1))
            m_FlagShowCover = RetBool(strXData(k + 2))
            LayoutType = CType(CInt(Val(strXData(k + 3))), LayoutPage)
            k = k + 4
            CoverTitleIndex = CInt(Val(strXData(k)))
            k = k + 1
            For i = 0 To 9
                FlagCoverShowCheck(i) = RetBool(strXData(k + i))
            Next i
            k = k + 10
            ' B+150 holds the count of cover title candidates, followed by the candidates. ReDim
            ' to count - 1 gives exactly count elements, and a count of 0 gives an empty array
            ' whose copy loop does not run. k then steps by the count, so a count of 3 puts the
            ' item-candidate count at B+154.
            intCandidate = CShort(Val(strXData(k)))
            k = k + 1
            ReDim CoverTitleCandidates(intCandidate - 1)
            For i = 0 To UBound(CoverTitleCandidates)
                CoverTitleCandidates(i) = strXData(k + i)
            Next i
            k = k + intCandidate
            intCandidate = CShort(Val(strXData(k)))
            k = k + 1
            ' The item candidates follow the same pattern: a count, then that many values, with
            ' the array sized count - 1.
            ReDim CoverItemCandidates(intCandidate - 1)
            For i = 0 To UBound(CoverItemCandidates)
                CoverItemCandidates(i) = strXData(k + i)
            Next i
            k = k + intCandidate
            ' Ten item indices, then ten content texts, matching the ten plain fields and the ten
            ' line-read values at the end of the first pass's fixed sections.
            For i = 0 To 9
                CoverItemIndex(i) = CInt(Val(strXData(k + i)))
            Next i
            k = k + 10
            For i = 0 To 9
                CoverContents(i) = strXData(k + i)
            Next i
            k = k + 10
            ' The 18 cover style indices are the first values of the end-of-file block; moving k
            ' past them leaves it on the first layout grid.
            CoverOuterLineIndex = CInt(Val(strXData(k)))
            CoverOuterLineBoldIndex = CInt(Val(strXData(k + 1)))
            CoverTitleFontNameIndex = CInt(Val(strXData(k + 2)))
            CoverTitleFontSizeIndex = CInt(Val(strXData(k + 3)))
            CoverTitleFontBoldIndex = CInt(Val(strXData(k + 4)))
            CoverTitleUnderLineIndex = CInt(Val(strXData(k + 5)))
            CoverItemFontNameIndex = CInt(Val(strXData(k + 6)))
            CoverItemFontSizeIndex = CInt(Val(strXData(k + 7)))
            CoverItemFontBoldIndex = CInt(Val(strXData(k + 8)))
            CoverItemAlignIndex = CInt(Val(strXData(k + 9)))
            CoverItemWidthIndex = CInt(Val(strXData(k + 10)))
            CoverItemUnderLineIndex = CInt(Val(strXData(k + 11)))
            CoverContentsFontNameIndex = CInt(Val(strXData(k + 12)))
            CoverContentsFontSizeIndex = CInt(Val(strXData(k + 13)))
            CoverContentsFontBoldIndex = CInt(Val(strXData(k + 14)))
            CoverContentsAlignIndex = CInt(Val(strXData(k + 15)))
            CoverContentsWidthIndex = CInt(Val(strXData(k + 16)))
            CoverContentsUnderLineIndex = CInt(Val(strXData(k + 17)))
            k = k + 18
            ' Called only after every cover value has been assigned, so it sees the complete cover
            ' settings.
            mFileOpenNewest.CheckCoverVar()
            ' One page-info entry per page, plus entry 0. Entry 0 takes the selected style, sheet
            ' and paper, and is then assigned to pages 1 to m_TotalpageNum, so every page starts
            ' with the same settings.
            ReDim tmPageInfo(m_TotalpageNum)

            tmPageInfo(0).tmLayoutStyle = m_SelectedTabNum
            tmPageInfo(0).tmSelectedPicSheetNum = m_SelectedPicSheetNum
            tmPageInfo(0).tmFlagSelectedPaper = m_FlagSelectedPaper
            For i = 1 To m_TotalpageNum
                tmPageInfo(i) = tmPageInfo(0)
            Next i

            'カバー用の読み込み(11・・・20)
            FlagCoverPrintOrientation = cPageAttribute.GetDefaultFlagTY()
            ' The print orientation comes from cPageAttribute's default, not from the file. The
            ' album objects are reset for intComment slots, then thumbnails are built for the same
            ' slot count from the data folder.
            ResetAlbumTotalObject(intComment)
            mFileOpenNew.MakeAlbumPicThumbNail(tmpAlbumFolderPath, intComment)
            ' k points at the first layout grid value after the cover section;
            ' SetLayoutSettingDataOldest reads from there and advances k itself.
            SetLayoutSettingDataOldest(VerName, k)
            SetForOlderVersion()
            m_AlbumDataFolderPath = tmpAlbumFolderPath
            ' Ensures a trailing separator. Example: a path ending in a folder name gets
            ' m_strPathSeparatorChar appended; one already ending with it is left as is. An empty
            ' path makes Substring throw, which ends in the Catch below.
            If m_AlbumDataFolderPath.Substring(m_AlbumDataFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
                m_AlbumDataFolderPath = m_AlbumDataFolderPath & m_strPathSeparatorChar
            End If
            ' With CP set, frmAlbum.OpenSubProc runs as the last step, after every setting and the
            ' folder path are in place.
            If CP Then
                frmAlbum.OpenSubProc()
            End If
            Return 1
        Catch
            ' A failure in the second pass. The file is already closed, so only the drawing flag,
            ' cursor, AnyReason error number and dialog are handled before 0 is returned.
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default

            m_intErrorNo = mFileOpenNew.ErrorFaultNO.AnyReason
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Opens a layout that matches OpenVersionFifthFile's up to the registered words but has no
    ''' cover section. The first pass stops its fixed sections after the fifteen plain fields and
    ''' reads the rest to end of file. The second pass goes straight from the registered words to
    ''' the layout grids, and the cover settings get defaults instead. Return value and error
    ''' handling are as in OpenVersionFifthFile.
    ''' </summary>
    Public Function OpenVersionThirdFile(ByVal VerName As String, ByRef tmpAlbumPath As String, ByVal tmpAlbumFolderPath As String, ByVal CP As Boolean) As Integer
        Dim FN As Integer
        Dim i As Integer, j As Integer
        Dim k As Integer, tmpstr As String
        Dim strTemp As String
        Dim flagTitleArray As Boolean
        Dim flagCommentArray As Boolean
        Dim flagHeaderFooterArray As Boolean
        Dim flagHeaderFooter As Boolean
        Dim flagRegWord As Boolean
        Dim tmpTabNum As Integer
        Dim tmpPaperNum As Integer

        Dim intComment As Short
        Dim NN As Integer
        NN = 8500 '読み込み数
        ReDim strXData(NN)
        m_AlbumDataFolderPath = tmpAlbumFolderPath

        Try
            FN = FreeFile()
            FileOpen(FN, tmpAlbumPath, OpenMode.Input)

            j = 1
            i = 1
            Do Until i > 16
                Input(FN, strXData(j))
                If i = 7 Then
                    m_TotalpageNum = CInt(Val(strXData(j))) '総頁数
                End If

                If i = 10 Then
                    tmpTabNum = CInt(Val(strXData(j))) '' レイアウトスタイル
                End If

                If i = 11 Then
                    tmpPaperNum = CInt(Val(strXData(j))) '' レイアウトスタイルのNumber
                End If

                If i = 13 Then
                    flagHeaderFooterArray = RetBool(strXData(j))
                End If
                If i = 14 Then
                    flagHeaderFooter = RetBool(strXData(j))
                End If
                If i = 15 Then
                    flagTitleArray = RetBool(strXData(j))
                End If
                If i = 16 Then
                    flagCommentArray = RetBool(strXData(j))
                End If
                j = j + 1
                i = i + 1
            Loop
            ' Same slot count as OpenVersionFifthFile; a product above 32767 again overflows the
            ' Short and ends as a read fault.
            intComment = CShort(tmpTabNum * tmpPaperNum * m_TotalpageNum)
            k = j
            Do '写真ファイル名
                strTemp = LineInput(FN)
                StringProcess(strTemp, j, NN)
            Loop While j < intComment + k
            If flagTitleArray Then
                k = j
                Do 'タイトル文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < intComment + k
            End If
            If flagCommentArray Then
                k = j
                Do 'コメント文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < intComment + k
            End If
            If flagHeaderFooterArray Then
                k = j
                Do 'ヘッダー文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < m_TotalpageNum + k
            End If
            If flagHeaderFooter Then
                k = j
                Do 'フッター文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < m_TotalpageNum + k
            End If
            ' As in OpenVersionFifthFile, call the first of these 112 plain fields B; the text
            ' values and small groups that follow sit at the same offsets from B.
            i = 1
            Do Until i > 100 + 10 + 2 '112
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
                i = i + 1
            Loop


            strTemp = LineInput(FN)
            StringProcess(strTemp, j, NN)
            strTemp = LineInput(FN)
            StringProcess(strTemp, j, NN)

            i = 1
            Do Until i > 4 - 1
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
                i = i + 1
            Loop

            strTemp = LineInput(FN)
            StringProcess(strTemp, j, NN)
            i = 1
            Do Until i > 8 - 1
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
                i = i + 1
            Loop
            Dim n As Integer
            n = 10
            k = j
            Do
                strTemp = LineInput(FN)
                StringProcess(strTemp, j, NN)
            Loop While j < n + k
            i = 1
            Do Until i > 16 - 1
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
                i = i + 1
            Loop


            ' Without the cover lists, everything after the fifteen plain fields goes into
            ' strXData in order. The second pass starts the layout grids at B+135, so in this
            ' layout those fifteen fields are already grid values.
            Do Until EOF(FN)
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
            Loop

            FileClose(FN)

        Catch
            FileClose(FN)
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default

            m_intErrorNo = mFileOpenNew.ErrorFaultNO.DataReadFault
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            Return 0
        End Try
        Try
            ' The walk through header, text sections, margins, number settings, picture-number
            ' settings and registered words is the same as in OpenVersionFifthFile; only what
            ' follows the registered words differs.
            k = 2 '４行飛ばしでスタート
            tmpstr = strXData(k + 1)
            FlagTYArray = RetBool(strXData(k + 2))
            m_MaxPicNum = CInt(Val(strXData(k + 3)))
            LastPicNum = CInt(Val(strXData(k + 4)))
            m_TotalpageNum = CInt(Val(strXData(k + 5)))
            m_FlagPaperSize = CInt(Val(strXData(k + 6)))
            LayoutStyle = CInt(Val(strXData(k + 10)))
            m_SelectedTabNum = LayoutStyle - 1
            ReDim PicArray(intComment)
            ReDim TitleArray(intComment)
            ReDim RTFTitleArray(intComment)
            ReDim CommentArray(intComment)
            ReDim HeaderArray(m_TotalpageNum)
            ReDim FooterArray(m_TotalpageNum)
            ReDim RTFHeaderArray(m_TotalpageNum)
            ReDim RTFFooterArray(m_TotalpageNum)
            ReDim RTFCommentArray(intComment)
            For i = 1 To intComment
                RTFTitleArray(i) = String.Empty
                RTFCommentArray(i) = String.Empty
            Next i
            For i = 1 To m_TotalpageNum
                RTFHeaderArray(i) = String.Empty
                RTFFooterArray(i) = String.Empty
            Next i
            k = k + 14
            For i = 1 To intComment
                PicArray(i) = strXData(k + i)
            Next
            k = k + intComment
            If flagTitleArray Then
                For i = 1 To intComment
                    TitleArray(i) = strXData(k + i)
                Next
                k = k + intComment
            End If
            If flagCommentArray Then
                For i = 1 To intComment
                    CommentArray(i) = strXData(k + i)
                Next
                k = k + intComment
            End If
            If flagHeaderFooterArray Then
                For i = 1 To m_TotalpageNum
                    HeaderArray(i) = strXData(k + i)
                Next
                k = k + m_TotalpageNum
            End If
            If flagHeaderFooter Then
                For i = 1 To m_TotalpageNum
                    FooterArray(i) = strXData(k + i)
                Next
                k = k + m_TotalpageNum
            End If
            k = k + 1
            m_SelectedPicSheetNum = CInt(Val(strXData(k)))

            m_FlagSelectedPaper = CInt(Val(strXData(k + 1)))
            k = k + 2
            For i = 0 To 3
                Lmargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                Rmargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                Umargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                Dmargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagShowNumber = RetBool(strXData(k + i))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagTBSelect = RetBool(strXData(k + i))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagPosition = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmTBSpace = CSng(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmLRSpace = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmNumFontName = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmNumFontSize = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            OptWH = RetBool(strXData(k))
            k = k + 15

            k = k + 10 '画像設定の全てのタブの白く補正する

            m_FlagKeisenShow = RetBool(strXData(k + 10))
            k = k + 11 '罫線なし:7
            k = k + 10
            k = k + 10
            m_FlagYohakuShow = RetBool(strXData(k + 5))
            k = k + 6 '余白
            mPicNum.m_TitleShowOneSelect = CType(CInt(Val(strXData(k))), mPicNum.EnumShowSelect)
            mPicNum.m_CommentShowMultiSelect = CInt(Val(strXData(k + 1)))
            mPicNum.m_FileExtention = CInt(Val(strXData(k + 2))) '添え字
            mPicNum.m_PicNumFormat = CInt(Val(strXData(k + 3))) '添え字
            mPicNum.m_strPicNumFormatLeft = strXData(k + 4) '"写真番号("があればよい
            mPicNum.m_strPicNumFormatRight = strXData(k + 5) '")"があればよい
            mPicNum.m_PicStartNum = CInt(Val(strXData(k + 6)))
            mPicNum.m_PictureDateFormat = CInt(Val(strXData(k + 7)))
            mPicNum.m_FlagDatePrefix = RetBool(strXData(k + 8)) '前置詞フラグ
            mPicNum.m_strDatePrefix = strXData(k + 9) '접두사あればよい
            m_FlagShowNumber = RetBool(strXData(k + 10))
            m_FlagTBSelect = RetBool(strXData(k + 11))
            m_FlagPosition = CInt(Val(strXData(k + 12)))
            m_TBSpace = CSng(Val(strXData(k + 13)))
            m_LRSpace = CInt(Val(strXData(k + 14)))
            m_NumFontName = CInt(Val(strXData(k + 15)))
            m_NumFontSize = CInt(Val(strXData(k + 16)))

            k = k + 17
            flagRegWord = False
            For i = 0 To 9
                If (strXData(k + i) <> String.Empty) Then
                    flagRegWord = True
                    Exit For
                End If
            Next i
            If (flagRegWord) Then
                For i = 1 To 10
                    RegWordArray(i, 0) = String.Empty
                Next i
                For i = 0 To 9
                    RegWordArray(i + 1, 0) = strXData(k + i)
                Next i
            End If
            m_RegWordTabTC = 0
            m_RegWordTabHF = 0
            m_FlagStepByStepInput = False

            ' k = B+135: in this layout the layout grids follow the registered words directly.
            k = k + 10
            ReDim tmPageInfo(m_TotalpageNum)

            tmPageInfo(0).tmLayoutStyle = m_SelectedTabNum
            tmPageInfo(0).tmSelectedPicSheetNum = m_SelectedPicSheetNum
            tmPageInfo(0).tmFlagSelectedPaper = m_FlagSelectedPaper
            For i = 1 To m_TotalpageNum
                tmPageInfo(i) = tmPageInfo(0)
            Next i

            'カバー用の読み込み(11・・・20)
            FlagCoverPrintOrientation = cPageAttribute.GetDefaultFlagTY()
            ResetAlbumTotalObject(intComment)
            ' This layout stores no cover data, so the cover is switched off, page folding and
            ' rolling are disabled and single-page layout is chosen before the grids are read.
            m_FlagShowCover = False
            m_FlagPageFolder = False
            m_FlagPageRoll = False
            LayoutType = LayoutPage.SinglePage

            mFileOpenNew.MakeAlbumPicThumbNail(tmpAlbumFolderPath, intComment)
            SetLayoutSettingDataOldest(VerName, k)
            SetForOlderVersion()
            m_AlbumDataFolderPath = tmpAlbumFolderPath
            If m_AlbumDataFolderPath.Substring(m_AlbumDataFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
                m_AlbumDataFolderPath = m_AlbumDataFolderPath & m_strPathSeparatorChar
            End If
            If CP Then
                frmAlbum.OpenSubProc()
            End If
            Return 1
        Catch
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default

            m_intErrorNo = mFileOpenNew.ErrorFaultNO.AnyReason
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Opens a layout with fewer fixed sections: after the 112 plain fields come two text values,
    ''' three plain fields, one text value and then the rest to end of file. It has no registered
    ''' words, cover or picture-number format. The picture-number settings are given fixed defaults
    ''' after the grids are read. Return value and error handling follow OpenVersionFifthFile.
    ''' </summary>
    Public Function OpenVersionSecondFile(ByVal VerName As String, ByVal tmpAlbumPath As String, ByVal tmpAlbumFolderPath As String, ByVal CP As Boolean) As Integer
		Dim FN As Integer
		Dim i As Integer, j As Integer
		Dim k As Integer, tmpstr As String
        Dim strTemp As String
        Dim flagTitleArray As Boolean
        Dim flagCommentArray As Boolean
        Dim flagHeaderFooterArray As Boolean
        Dim flagHeaderFooter As Boolean
        Dim tmpTabNum As Integer
        Dim tmpPaperNum As Integer

        ' intComment is an Integer here, so no Short conversion limits the slot count.
        Dim intComment As Integer
        Dim NN As Integer
        NN = 8500 '読み込み数
        ReDim strXData(NN)
        m_AlbumDataFolderPath = tmpAlbumFolderPath
        Try
            FN = FreeFile()
            FileOpen(FN, tmpAlbumPath, OpenMode.Input)

            j = 1
            i = 1
            Do Until i > 16
                Input(FN, strXData(j))
                If i = 7 Then
                    m_TotalpageNum = CInt(Val(strXData(j))) '総頁数
                End If

                If i = 10 Then
                    tmpTabNum = CInt(Val(strXData(j))) '' レイアウトスタイル
                End If

                If i = 11 Then
                    tmpPaperNum = CInt(Val(strXData(j))) '' レイアウトスタイルのNumber
                End If

                If i = 13 Then
                    flagHeaderFooterArray = RetBool(strXData(j))
                End If
                If i = 14 Then
                    flagHeaderFooter = RetBool(strXData(j))
                End If
                If i = 15 Then
                    flagTitleArray = RetBool(strXData(j))
                End If
                If i = 16 Then
                    flagCommentArray = RetBool(strXData(j))
                End If
                j = j + 1
                i = i + 1
            Loop
            intComment = tmpTabNum * tmpPaperNum * m_TotalpageNum
            k = j
            Do '写真ファイル名
                strTemp = LineInput(FN)
                StringProcess(strTemp, j, NN)
            Loop While j < intComment + k
            If flagTitleArray Then
                k = j
                Do 'タイトル文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < intComment + k
            End If
            If flagCommentArray Then
                k = j
                Do 'コメント文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < intComment + k
            End If
            If flagHeaderFooterArray Then
                k = j
                Do 'ヘッダー文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < m_TotalpageNum + k
            End If
            If flagHeaderFooter Then
                k = j
                Do 'フッター文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < m_TotalpageNum + k
            End If
            ' Call the first of these 112 plain fields B, as in the other openers; the second pass
            ' reaches it as k + 1 after the text sections.
            i = 1
            Do Until i > 100 + 10 + 2 '112
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
                i = i + 1
            Loop


            strTemp = LineInput(FN)
            StringProcess(strTemp, j, NN)
            strTemp = LineInput(FN)
            StringProcess(strTemp, j, NN)

            i = 1
            Do Until i > 4 - 1
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
                i = i + 1
            Loop
            ' One more text value at B+117, after which the rest of the file is read with Input.
            strTemp = LineInput(FN)
            StringProcess(strTemp, j, NN)

            Do Until EOF(FN)
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
            Loop

            FileClose(FN)

        Catch
            FileClose(FN)
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default

            m_intErrorNo = mFileOpenNew.ErrorFaultNO.DataReadFault
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            Return 0
        End Try
        Try
            ' Header, text sections, margins and number settings are walked as in
            ' OpenVersionFifthFile, up to m_FlagYohakuShow at B+107.
            k = 2 '４行飛ばしでスタート
            tmpstr = strXData(k + 1)
            FlagTYArray = RetBool(strXData(k + 2))
            m_MaxPicNum = CInt(Val(strXData(k + 3)))
            LastPicNum = CInt(Val(strXData(k + 4)))
            m_TotalpageNum = CInt(Val(strXData(k + 5)))
            m_FlagPaperSize = CInt(Val(strXData(k + 6)))
            LayoutStyle = CInt(Val(strXData(k + 10)))
            m_SelectedTabNum = LayoutStyle - 1
            ReDim PicArray(intComment)
            ReDim TitleArray(intComment)
            ReDim RTFTitleArray(intComment)
            ReDim CommentArray(intComment)
            ReDim HeaderArray(m_TotalpageNum)
            ReDim FooterArray(m_TotalpageNum)
            ReDim RTFHeaderArray(m_TotalpageNum)
            ReDim RTFFooterArray(m_TotalpageNum)
            ReDim RTFCommentArray(intComment)
            For i = 1 To intComment
                RTFTitleArray(i) = String.Empty
                RTFCommentArray(i) = String.Empty
            Next i
            For i = 1 To m_TotalpageNum
                RTFHeaderArray(i) = String.Empty
                RTFFooterArray(i) = String.Empty
            Next i
            k = k + 14
            For i = 1 To intComment
                PicArray(i) = strXData(k + i)
            Next
            k = k + intComment
            If flagTitleArray Then
                For i = 1 To intComment
                    TitleArray(i) = strXData(k + i)
                Next
                k = k + intComment
            End If
            If flagCommentArray Then
                For i = 1 To intComment
                    CommentArray(i) = strXData(k + i)
                Next
                k = k + intComment
            End If
            If flagHeaderFooterArray Then
                For i = 1 To m_TotalpageNum
                    HeaderArray(i) = strXData(k + i)
                Next
                k = k + m_TotalpageNum
            End If
            If flagHeaderFooter Then
                For i = 1 To m_TotalpageNum
                    FooterArray(i) = strXData(k + i)
                Next
                k = k + m_TotalpageNum
            End If
            k = k + 1
            m_SelectedPicSheetNum = CInt(Val(strXData(k)))

            m_FlagSelectedPaper = CInt(Val(strXData(k + 1)))
            k = k + 2
            For i = 0 To 3
                Lmargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                Rmargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                Umargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                Dmargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagShowNumber = RetBool(strXData(k + i))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagTBSelect = RetBool(strXData(k + i))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagPosition = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmTBSpace = CSng(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmLRSpace = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmNumFontName = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmNumFontSize = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            OptWH = RetBool(strXData(k))
            k = k + 15

            k = k + 10 '画像設定の全てのタブの白く補正する

            m_FlagKeisenShow = RetBool(strXData(k + 10))
            k = k + 11 '罫線なし:7
            k = k + 10
            k = k + 10
            m_FlagYohakuShow = RetBool(strXData(k + 5))
            k = k + 6 '余白
            ' From B+108 this layout has 13 values. The show selections and date format come
            ' first, then the date-prefix flag and text at B+112 and B+113 (the two line-read
            ' values), then the number settings at B+114 to B+120. k ends at B+121, where the
            ' layout grids begin.
            mPicNum.m_TitleShowOneSelect = CType(CInt(Val(strXData(k))), mPicNum.EnumShowSelect)
            mPicNum.m_CommentShowMultiSelect = CInt(Val(strXData(k + 1)))
            mPicNum.m_FileExtention = CInt(Val(strXData(k + 2))) '添え字
            mPicNum.m_PictureDateFormat = CInt(Val(strXData(k + 3)))
            mPicNum.m_FlagDatePrefix = RetBool(strXData(k + 4)) '前置詞フラグ
            mPicNum.m_strDatePrefix = strXData(k + 5) '접두사あればよい
            m_FlagShowNumber = RetBool(strXData(k + 6))
            m_FlagTBSelect = RetBool(strXData(k + 7))
            m_FlagPosition = CInt(Val(strXData(k + 8)))
            m_TBSpace = CSng(Val(strXData(k + 9)))
            m_LRSpace = CInt(Val(strXData(k + 10)))
            m_NumFontName = CInt(Val(strXData(k + 11)))
            m_NumFontSize = CInt(Val(strXData(k + 12)))
            k = k + 13
            m_FlagStepByStepInput = False
            ReDim tmPageInfo(m_TotalpageNum)

            tmPageInfo(0).tmLayoutStyle = m_SelectedTabNum
            tmPageInfo(0).tmSelectedPicSheetNum = m_SelectedPicSheetNum
            tmPageInfo(0).tmFlagSelectedPaper = m_FlagSelectedPaper
            For i = 1 To m_TotalpageNum
                tmPageInfo(i) = tmPageInfo(0)
            Next i

            'カバー用の読み込み(11・・・20)
            FlagCoverPrintOrientation = cPageAttribute.GetDefaultFlagTY()
            ResetAlbumTotalObject(intComment)
            m_FlagShowCover = False
            m_FlagPageFolder = False
            m_FlagPageRoll = False
            LayoutType = LayoutPage.SinglePage

			mFileOpenNew.MakeAlbumPicThumbNail(tmpAlbumFolderPath, intComment)
            SetLayoutSettingDataOldest(VerName, k)

            ' This layout stores no picture-number format, so fixed defaults are used.
            mPicNum.m_PicNumFormat = 0
            mPicNum.m_strPicNumFormatLeft = "写真番号("
            mPicNum.m_strPicNumFormatRight = ")"
            mPicNum.m_PicStartNum = 1

            ' Every style entry, 4 by 6 by 4, gets the same picture-number defaults. This runs
            ' after SetLayoutSettingDataOldest, so it overrides any values that call read for
            ' these four fields. j and k are reused as loop indices because neither is needed for
            ' reading any more.
            For i = 0 To 3
                For j = 0 To 5

                    For k = 0 To 3
                        tmStyle(i, j, k).tmPicNumFormat = 0
                        tmStyle(i, j, k).tmstrPicNumFormatLeft = "写真番号("
                        tmStyle(i, j, k).tmstrPicNumFormatRight = ")"
                        tmStyle(i, j, k).tmPicStartNum = 1
                    Next k
                Next j
            Next i

            SetForOlderVersion()
            If CP Then frmAlbum.OpenSubProc()
            m_AlbumDataFolderPath = tmpAlbumFolderPath
            If m_AlbumDataFolderPath.Substring(m_AlbumDataFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
                m_AlbumDataFolderPath = m_AlbumDataFolderPath & m_strPathSeparatorChar
            End If
            Return 1
        Catch
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default

            m_intErrorNo = mFileOpenNew.ErrorFaultNO.AnyReason
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Opens the layout with the fewest fixed sections: after the text sections come the 112 plain
    ''' fields and then everything to end of file, with no further line-read values. Picture-number,
    ''' date and show settings are not stored, so they get fixed defaults both globally and in every
    ''' style entry. Return value and error handling follow OpenVersionFifthFile.
    ''' </summary>
    Public Function OpenVersionFirstFile(ByVal VerName As String, ByRef tmpAlbumPath As String, ByVal tmpAlbumFolderPath As String, ByVal CP As Boolean) As Integer
        Dim FN As Integer
        Dim i As Integer, j As Integer
        Dim k As Integer, tmpstr As String
        Dim strTemp As String
        Dim flagTitleArray As Boolean
        Dim flagCommentArray As Boolean
        Dim flagHeaderFooterArray As Boolean
        Dim flagHeaderFooter As Boolean
        Dim tmpTabNum As Integer
        Dim tmpPaperNum As Integer

        Dim intComment As Short
        Dim NN As Integer
        NN = 8500 '読み込み数
        ReDim strXData(NN)
        m_AlbumDataFolderPath = tmpAlbumFolderPath
        Try
            FN = FreeFile()
            FileOpen(FN, tmpAlbumPath, OpenMode.Input)

            j = 1
            i = 1
            Do Until i > 16
                Input(FN, strXData(j))
                If i = 7 Then
                    m_TotalpageNum = CInt(Val(strXData(j))) '総頁数
                End If

                If i = 10 Then
                    tmpTabNum = CInt(Val(strXData(j))) '' レイアウトスタイル
                End If

                If i = 11 Then
                    tmpPaperNum = CInt(Val(strXData(j))) '' レイアウトスタイルのNumber
                End If

                If i = 13 Then
                    flagHeaderFooterArray = RetBool(strXData(j))
                End If
                If i = 14 Then
                    flagHeaderFooter = RetBool(strXData(j))
                End If
                If i = 15 Then
                    flagTitleArray = RetBool(strXData(j))
                End If
                If i = 16 Then
                    flagCommentArray = RetBool(strXData(j))
                End If
                j = j + 1
                i = i + 1
            Loop
            ' Same slot count as the other openers, with the same Short overflow rule.
            intComment = CShort(tmpTabNum * tmpPaperNum * m_TotalpageNum)
            k = j
            Do '写真ファイル名
                strTemp = LineInput(FN)
                StringProcess(strTemp, j, NN)
            Loop While j < intComment + k
            If flagTitleArray Then
                k = j
                Do 'タイトル文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < intComment + k
            End If
            If flagCommentArray Then
                k = j
                Do 'コメント文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < intComment + k
            End If
            If flagHeaderFooterArray Then
                k = j
                Do 'ヘッダー文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < m_TotalpageNum + k
            End If
            If flagHeaderFooter Then
                k = j
                Do 'フッター文字
                    strTemp = LineInput(FN)
                    StringProcess(strTemp, j, NN)
                Loop While j < m_TotalpageNum + k
            End If
            i = 1
            Do Until i > 100 + 10 + 2 '112
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
                i = i + 1
            Loop

            ' The rest of the file follows the 112 fields directly and is read with Input; no
            ' line-read values come after them.
            Do Until EOF(FN)
                If j > 8500 Then
                    NN = NN + 1
                    ReDim Preserve strXData(NN)
                End If
                Input(FN, strXData(j))
                j = j + 1
            Loop

            FileClose(FN)

        Catch
            FileClose(FN)
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            m_intErrorNo = mFileOpenNew.ErrorFaultNO.DataReadFault
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            Return 0
        End Try
        Try
            ' The walk up to m_FlagYohakuShow at B+107 is the same as in OpenVersionFifthFile,
            ' with B the first of the 112 plain fields.
            k = 2 '４行飛ばしでスタート
            tmpstr = strXData(k + 1)
            FlagTYArray = RetBool(strXData(k + 2))
            m_MaxPicNum = CInt(Val(strXData(k + 3)))
            LastPicNum = CInt(Val(strXData(k + 4)))
            m_TotalpageNum = CInt(Val(strXData(k + 5)))
            m_FlagPaperSize = CInt(Val(strXData(k + 6)))
            LayoutStyle = CInt(Val(strXData(k + 10)))
            m_SelectedTabNum = LayoutStyle - 1
            ReDim PicArray(intComment)
            ReDim TitleArray(intComment)
            ReDim RTFTitleArray(intComment)
            ReDim CommentArray(intComment)
            ReDim HeaderArray(m_TotalpageNum)
            ReDim FooterArray(m_TotalpageNum)
            ReDim RTFHeaderArray(m_TotalpageNum)
            ReDim RTFFooterArray(m_TotalpageNum)
            ReDim RTFCommentArray(intComment)
            For i = 1 To intComment
                RTFTitleArray(i) = String.Empty
                RTFCommentArray(i) = String.Empty
            Next i
            For i = 1 To m_TotalpageNum
                RTFHeaderArray(i) = String.Empty
                RTFFooterArray(i) = String.Empty
            Next i
            k = k + 14
            For i = 1 To intComment
                PicArray(i) = strXData(k + i)
            Next
            k = k + intComment
            If flagTitleArray Then
                For i = 1 To intComment
                    TitleArray(i) = strXData(k + i)
                Next
                k = k + intComment
            End If
            If flagCommentArray Then
                For i = 1 To intComment
                    CommentArray(i) = strXData(k + i)
                Next
                k = k + intComment
            End If
            If flagHeaderFooterArray Then
                For i = 1 To m_TotalpageNum
                    HeaderArray(i) = strXData(k + i)
                Next
                k = k + m_TotalpageNum
            End If
            If flagHeaderFooter Then
                For i = 1 To m_TotalpageNum
                    FooterArray(i) = strXData(k + i)
                Next
                k = k + m_TotalpageNum
            End If
            k = k + 1
            m_SelectedPicSheetNum = CInt(Val(strXData(k)))

            m_FlagSelectedPaper = CInt(Val(strXData(k + 1)))
            k = k + 2
            For i = 0 To 3
                Lmargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                Rmargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                Umargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                Dmargin(i) = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagShowNumber = RetBool(strXData(k + i))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagTBSelect = RetBool(strXData(k + i))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagPosition = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmTBSpace = CSng(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmLRSpace = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmNumFontName = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmNumFontSize = CInt(Val(strXData(k + i)))
            Next
            k = k + 4
            OptWH = RetBool(strXData(k))
            k = k + 15

            k = k + 10 '画像設定の全てのタブの白く補正する

            m_FlagKeisenShow = RetBool(strXData(k + 10))
            k = k + 11 '罫線なし:7
            k = k + 10
            k = k + 10
            m_FlagYohakuShow = RetBool(strXData(k + 5))
            k = k + 6 '余白
            ' No picture-number, date or show settings are stored in this layout, so the global
            ' ones get fixed defaults.
            mPicNum.m_TitleShowOneSelect = mPicNum.EnumShowSelect.mm_UserInput
            mPicNum.m_CommentShowMultiSelect = 0
            mPicNum.m_FileExtention = 0 '添え字
            mPicNum.m_PictureDateFormat = 0
            mPicNum.m_FlagDatePrefix = True '前置詞フラグ
            mPicNum.m_strDatePrefix = "撮影日:" '접두사あればよい
            mPicNum.m_PicNumFormat = 0 '添え字
            mPicNum.m_strPicNumFormatLeft = "写真番号(" '"写真番号("があればよい
            mPicNum.m_strPicNumFormatRight = ")" '")"があればよい
            mPicNum.m_PicStartNum = 1
            ' The number settings sit at B+111 to B+117 here, and B+108 to B+110 are not read. k
            ' then moves by 10 to B+118, where the layout grids begin.
            m_FlagShowNumber = RetBool(strXData(k + 3))
            m_FlagTBSelect = RetBool(strXData(k + 4))
            m_FlagPosition = CInt(Val(strXData(k + 5)))
            m_TBSpace = CSng(Val(strXData(k + 6)))
            m_LRSpace = CInt(Val(strXData(k + 7)))
            m_NumFontName = CInt(Val(strXData(k + 8)))
            m_NumFontSize = CInt(Val(strXData(k + 9)))
            k = k + 10
            m_FlagStepByStepInput = False
            ReDim tmPageInfo(m_TotalpageNum)

            tmPageInfo(0).tmLayoutStyle = m_SelectedTabNum
            tmPageInfo(0).tmSelectedPicSheetNum = m_SelectedPicSheetNum
            tmPageInfo(0).tmFlagSelectedPaper = m_FlagSelectedPaper
            For i = 1 To m_TotalpageNum
                tmPageInfo(i) = tmPageInfo(0)
            Next i

            'カバー用の読み込み(11・・・20)
            FlagCoverPrintOrientation = cPageAttribute.GetDefaultFlagTY()
            ResetAlbumTotalObject(intComment)
            ' No cover data in this layout: the cover is switched off and single-page layout is
            ' chosen.
            m_FlagShowCover = False
            m_FlagPageFolder = False
            m_FlagPageRoll = False
            LayoutType = LayoutPage.SinglePage

			mFileOpenNew.MakeAlbumPicThumbNail(tmpAlbumFolderPath, intComment)
            SetLayoutSettingDataOldest(VerName, k)
            ' Every style entry receives the same defaults for these ten display and numbering
            ' fields, overriding whatever SetLayoutSettingDataOldest read for them. j and k are
            ' free for reuse as loop indices at this point.
            For i = 0 To 3
                For j = 0 To 5

                    For k = 0 To 3
                        tmStyle(i, j, k).tmTitleShowSelect = 0 '添え字
                        tmStyle(i, j, k).tmCommentShowSelect = 0 '添え字
                        tmStyle(i, j, k).tmFileExtention = 0 '添え字
                        tmStyle(i, j, k).tmPictureDateFormat = 0
                        tmStyle(i, j, k).tmFlagDatePrefix = True '前置詞フラグ
                        tmStyle(i, j, k).tmstrDatePrefix = "撮影日:" '접두사あればよい
                        tmStyle(i, j, k).tmPicNumFormat = 0 '添え字
                        tmStyle(i, j, k).tmstrPicNumFormatLeft = "写真番号(" '"写真番号("があればよい
                        tmStyle(i, j, k).tmstrPicNumFormatRight = ")" '")"があればよい
                        tmStyle(i, j, k).tmPicStartNum = 1
                    Next k
                Next j
            Next i

            SetForOlderVersion()
            m_AlbumDataFolderPath = tmpAlbumFolderPath
            If m_AlbumDataFolderPath.Substring(m_AlbumDataFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
                m_AlbumDataFolderPath = m_AlbumDataFolderPath & m_strPathSeparatorChar
            End If
            If CP Then
                frmAlbum.OpenSubProc()
            End If
            Return 1
        Catch
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default

            m_intErrorNo = mFileOpenNew.ErrorFaultNO.AnyReason
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Reads the per-style layout grids from strXData starting at index k, leaving k one past the
    ''' last value read. For each of four outer indices q it reads a fixed sequence of 24-value
    ''' grids, some only when a version check on VerName passes. Grid cell (j, i) goes to tmStyle(j,
    ''' i, q) or tmLayoutName(j, i, q). The grid order is the file order, so adding or removing a
    ''' block here shifts every later setting.
    ''' </summary>
    Public Sub SetLayoutSettingDataOldest(ByVal VerName As String, ByRef k As Integer)
        Dim flagCode As Boolean
        Dim tmpInt As Integer
        Dim i As Integer
        Dim j As Integer
        Dim q As Integer
        ' Without any optional block, each q consumes 66 grids, 1,584 values. The version checks
        ' add 3, 6, 4 and 5 grids when they pass. The checks are repeated for each q with the same
        ' arguments.
        For q = 0 To 3
            Dim stem As String
            '-------------------------------------------------------
            For j = 0 To 3
                ' Within a grid the six i values of a row are consecutive, so cell (j, i) is at k
                ' + i + 6 * j. Example: j = 2, i = 3 reads strXData(k + 15); the last cell, j = 3,
                ' i = 5, is k + 23, and the next grid starts at k + 24.
                For i = 0 To 5
                    stem = strXData(k + i + 6 * j)
                    tmLayoutName(j, i, q) = strXData(k + i + 6 * j)
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    stem = strXData(k + i + 6 * j)
                    Dim cem As Single
                    cem = CSng(Val(strXData(k + i + 6 * j)))
                    ' Val yields 0 for text without a leading number, so an empty, non-numeric,
                    ' zero or negative cell becomes 1; tmTatenum and tmYokonum are never stored
                    ' below 1.
                    If Val(strXData(k + i + 6 * j)) > 0 Then
                        tmStyle(j, i, q).tmTatenum = CInt(Val(strXData(k + i + 6 * j)))
                    Else
                        tmStyle(j, i, q).tmTatenum = 1
                    End If
                Next i
            Next j
            '------------------------------------------------------------

            '------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    If Val(strXData(k + i + 6 * j)) > 0 Then
                        tmStyle(j, i, q).tmYokonum = CInt(Val(strXData(k + i + 6 * j)))
                    Else
                        tmStyle(j, i, q).tmYokonum = 1
                    End If
                Next i
            Next j
            '------------------------------------------------------------

            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    ' The remaining numeric grids are stored as read: Val gives 0 for text without
                    ' a number, and CInt rounds any fraction to a whole number.
                    tmStyle(j, i, q).tmHeadH = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFootH = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmTitleH = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmCommentH = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmHPV = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFPV = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmPPV = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmPPH = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmPCV = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmPCH = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    ' Converted with CSng, so tmnRatio keeps its fractional part.
                    tmStyle(j, i, q).tmnRatio = CSng(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmPhotoMin = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmCommentMinW = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmCommentMaxW = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------

            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    ' Flag grids go through RetBool, so a cell that is neither a Boolean word nor
                    ' a number throws and the opener's Catch ends the load.
                    tmStyle(j, i, q).tmFlagTitle = RetBool(strXData(k + i + 6 * j))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFlagComment = RetBool(strXData(k + i + 6 * j))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFlagHeader = RetBool(strXData(k + i + 6 * j))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFlagFooter = RetBool(strXData(k + i + 6 * j))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmPicFont.tmFontName = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmPicFont.tmFontSize = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmPicFont.tmStyle1 = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmPicFont.tmStyle2 = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmPicFont.tmStyleColor = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------

            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    ' Title font grids, ten in a row, followed later by the comment, header and
                    ' footer fonts in the same ten-field order.
                    tmStyle(j, i, q).tmTitleFont.tmFontName = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmTitleFont.tmFontBold = RetBool(strXData(k + i + 6 * j))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmTitleFont.tmFontSize = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmTitleFont.tmFontColor = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmTitleFont.tmAlignH = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmTitleFont.tmAlignV = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmTitleFont.tmULine = RetBool(strXData(k + i + 6 * j))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmTitleFont.tmStyle1 = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmTitleFont.tmStyle2 = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmTitleFont.tmStyleColor = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------

            k = k + 24

            ' When this check passes, three grids are stepped over. Each cell is still converted,
            ' so a bad flag can throw, but nothing is kept; the only lasting effect is that k
            ' moves on by 72.
            If IsVersionNameOver(VerName, "Ver1.01", "Ver1.02") Then
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        flagCode = RetBool(strXData(k + i + 6 * j))
                    Next i
                Next j
                k = k + 24
                '------------------------------------------------------
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmpInt = CInt(Val(strXData(k + i + 6 * j)))
                    Next i
                Next j
                k = k + 24
                '------------------------------------------------------
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmpInt = CInt(Val(strXData(k + i + 6 * j)))
                    Next i
                Next j
                k = k + 24
                '------------------------------------------------------
            End If

            ' Six grids of show-selection and date settings exist only when the check against
            ' "Ver1.10" passes. Otherwise those tmStyle fields keep their previous values and k
            ' does not move.
            If IsVersionNameOver(VerName, "Ver1.10", String.Empty) Then
                '-------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmTitleShowSelect = CInt(Val(strXData(k + i + 6 * j))) '添え字
                    Next i
                Next j
                k = k + 24
                '------------------------------------------------------
                '-------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmCommentShowSelect = CInt(Val(strXData(k + i + 6 * j))) '添え字
                    Next i
                Next j
                k = k + 24
                '------------------------------------------------------
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmFileExtention = CInt(Val(strXData(k + i + 6 * j))) '添え字
                    Next i
                Next j
                k = k + 24
                '------------------------------------------------------
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmPictureDateFormat = CInt(Val(strXData(k + i + 6 * j)))
                    Next i
                Next j
                k = k + 24
                '------------------------------------------------------
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmFlagDatePrefix = RetBool(strXData(k + i + 6 * j)) '前置詞フラグ
                    Next i
                Next j
                k = k + 24
                '------------------------------------------------------
                '-------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmstrDatePrefix = strXData(k + i + 6 * j) '접두사あればよい
                    Next i
                Next j
                k = k + 24
            End If

            ' Four grids of picture-number settings when the check against "Ver1.20" passes. The
            ' two text grids are stored as read, with no conversion.
            If IsVersionNameOver(VerName, "Ver1.20", String.Empty) Then
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmstrPicNumFormatLeft = strXData(k + i + 6 * j) '"写真番号("があればよい
                    Next i
                Next j
                k = k + 24
                '------------------------------------------------------
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmstrPicNumFormatRight = strXData(k + i + 6 * j) '")"があればよい
                    Next i
                Next j
                k = k + 24
                '------------------------------------------------------
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmPicStartNum = CInt(Val(strXData(k + i + 6 * j)))
                    Next i
                Next j
                k = k + 24

                '------------------------------------------------------
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmPicNumFormat = CInt(Val(strXData(k + i + 6 * j)))
                    Next i
                Next j
                k = k + 24
                '------------------------------------------------------
            End If
            '-------------------------------------------------------
            For j = 0 To 3
                ' The comment font grids start at the current k, which already depends on which
                ' optional blocks above were read.
                For i = 0 To 5
                    tmStyle(j, i, q).tmCommentFont.tmFontName = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmCommentFont.tmFontBold = RetBool(strXData(k + i + 6 * j))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmCommentFont.tmFontSize = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmCommentFont.tmFontColor = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmCommentFont.tmAlignH = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmCommentFont.tmAlignV = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmCommentFont.tmULine = RetBool(strXData(k + i + 6 * j))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmCommentFont.tmStyle1 = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmCommentFont.tmStyle2 = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmCommentFont.tmStyleColor = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    ' Header font grids, in the same ten-field order as the title and comment
                    ' fonts.
                    tmStyle(j, i, q).tmHeaderFont.tmFontName = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmHeaderFont.tmFontBold = RetBool(strXData(k + i + 6 * j))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmHeaderFont.tmFontSize = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmHeaderFont.tmFontColor = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmHeaderFont.tmAlignH = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmHeaderFont.tmAlignV = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmHeaderFont.tmULine = RetBool(strXData(k + i + 6 * j))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmHeaderFont.tmStyle1 = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmHeaderFont.tmStyle2 = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmHeaderFont.tmStyleColor = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------

            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    ' Footer font grids; after the last of them k is left past all footer values.
                    tmStyle(j, i, q).tmFooterFont.tmFontName = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFooterFont.tmFontBold = RetBool(strXData(k + i + 6 * j))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFooterFont.tmFontSize = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFooterFont.tmFontColor = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFooterFont.tmAlignH = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFooterFont.tmAlignV = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFooterFont.tmULine = RetBool(strXData(k + i + 6 * j))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFooterFont.tmStyle1 = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFooterFont.tmStyle2 = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24
            '------------------------------------------------------
            For j = 0 To 3
                For i = 0 To 5
                    tmStyle(j, i, q).tmFooterFont.tmStyleColor = CInt(Val(strXData(k + i + 6 * j)))
                Next i
            Next j
            '------------------------------------------------------------
            '-------------------------------------------------------
            k = k + 24

            ' Five grids of tmMamezuFont and tmMamezuShow settings when IsVerNameOverVersion109
            ' passes. They are the last section of each q, so k ends past them before the next q
            ' begins.
            If IsVerNameOverVersion109(VerName) Then
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmMamezuFont.tmStyle1 = CInt(Val(strXData(k + i + 6 * j)))
                    Next i
                Next j
                '------------------------------------------------------------
                '-------------------------------------------------------
                k = k + 24
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmMamezuFont.tmStyle2 = CInt(Val(strXData(k + i + 6 * j)))
                    Next i
                Next j
                '------------------------------------------------------------
                '-------------------------------------------------------
                k = k + 24
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmMamezuFont.tmStyleColor = CInt(Val(strXData(k + i + 6 * j)))
                    Next i
                Next j
                '------------------------------------------------------------

                '-------------------------------------------------------
                k = k + 24
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmMamezuFont.tmAlignH = CInt(Val(strXData(k + i + 6 * j)))
                    Next i
                Next j
                '------------------------------------------------------------
                '-------------------------------------------------------
                k = k + 24
                '------------------------------------------------------
                For j = 0 To 3
                    For i = 0 To 5
                        tmStyle(j, i, q).tmMamezuShow = RetBool(strXData(k + i + 6 * j))
                    Next i
                Next j
                '------------------------------------------------------
                k = k + 24
            End If
        Next q

        ' When those grids were not read, SetRegularMamezuData is called once, after all four q
        ' passes, to supply those settings instead.
        If Not IsVerNameOverVersion109(VerName) Then
            SetRegularMamezuData()
        End If

    End Sub

End Module
