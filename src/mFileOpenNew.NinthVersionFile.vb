' Restores a saved album from a text file that holds one value per line. OpenVersionNinethFile
' first reads the whole file into strXData, then walks it with a single cursor, LineCount, in a
' fixed field order. It fills module, form and class state: pictures and their texts, page headers
' and footers, margins, numbering, registered words, cover settings, per-page layout, object
' settings and user paper. Where each field sits depends on counts read earlier (picture count,
' page count, MaxPaperSize), so the read order here must match the write order exactly. Either
' stage of the read returns 0 after showing the error dialog; success returns 1. The other helpers
' check installed printers, refresh the album tabs, or search sibling folders for a file.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Excel = Microsoft.Office.Interop.Excel '   Excel を参照
Imports System.Runtime.InteropServices

Imports System.IO

Imports XlsxReportLib

Partial Module mFileOpenNew

    '書庫データファイルを開く時に使用する変数群（X:xClip・P:AlbumLayout_Photo・S:AlbumLayout・U:AlbumLayout_UserDef）

    Public Function OpenVersionNinethFile(ByVal VerName As String, ByVal tmpAlbumPath As String, ByVal tmpAlbumFolderPath As String, ByVal CP As Boolean) As Integer
        Dim FileNumber As Integer
        ' The folder is set before parsing so that calls made during the read can use it. It is
        ' set again near the end of the function, with a trailing separator added.
        cPublicVar.m_AlbumDataFolderPath = tmpAlbumFolderPath

        Dim i As Integer
        Dim J As Integer
        Dim k As Integer
        Dim MaxPaperSize As Integer '物理上は存在しないが、予約用として１つ空きを作る ver.1.62 2004/02/23
        ' Version names are compared as plain lowercase strings, character by character. For
        ' example, "prover2.10.00" sorts after "prover2.03.18" because '1' > '0', so it gets ten
        ' paper slots (0..9) per block instead of four (0..3).
        If VerName.ToLower >= "ProVer2.03.18".ToLower Then
            MaxPaperSize = 9
        Else
            MaxPaperSize = 3
        End If

        i = strXDataLen
        ReDim strXData(i)
        Dim LineCount As Integer
        Try
            FileNumber = FreeFile()
            FileOpen(FileNumber, tmpAlbumPath, OpenMode.Input)  '読み込みモードで開く
            LineCount = 1   '通常のテキスト形式の場合、初めの１行は false で始まる
            Do While Not (EOF(FileNumber)) '最終行になるまで繰り返す
                If LineCount > strXDataLen Then
                    i += 1
                    ReDim Preserve strXData(i)
                End If
                strXData(LineCount) = LineInput(FileNumber)    '１行読み込む
                LineCount += 1
            Loop
            FileClose(FileNumber)
        Catch
            FileClose(FileNumber)
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            m_intErrorNo = ErrorFaultNO.DataReadFault
            Call cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            frmErrorDialog.ShowDialog()
            Application.DoEvents()

            OpenVersionNinethFile = 0
            Exit Function
        End Try

        Try
            LineCount = 2
            FlagTYArray = CBool(strXData(LineCount + 1))
            m_MaxPicNum = Val(strXData(LineCount + 2))
            m_SelectedTabNum = Val(strXData(LineCount + 3))
            LastPicNum = Val(strXData(LineCount + 4))
            m_TotalpageNum = Val(strXData(LineCount + 5))
            m_FlagPaperSize = Val(strXData(LineCount + 6))
            Dim PicNum As Integer
            PicNum = Val(strXData(LineCount + 7))
            ' The picture arrays are sized to PicNum and the page arrays to m_TotalpageNum. Both
            ' are filled from index 1, so index 0 stays empty.
            ReDim PicArray(PicNum)
            ReDim TitleArray(PicNum)
            ReDim CommentArray(PicNum)
            ReDim HeaderArray(m_TotalpageNum)
            ReDim FooterArray(m_TotalpageNum)
            ReDim RTFCommentArray(PicNum)
            ReDim RTFTitleArray(PicNum)
            ReDim RTFHeaderArray(m_TotalpageNum)
            ReDim RTFFooterArray(m_TotalpageNum)
            ' After the header, LineCount = 10, which is the first picture path. Each text array
            ' is then stored as a whole block: all paths, then all titles, then the RTF titles,
            ' and so on.
            LineCount = LineCount + 8
            For i = 1 To PicNum
                ' No explicit increment follows these loops, because each GetstrText call reads
                ' from LineCount and the cursor ends up past the text it took.
                PicArray(i) = GetstrText(LineCount)
            Next i
            For i = 1 To PicNum
                TitleArray(i) = GetstrText(LineCount)
            Next i
            For i = 1 To PicNum
                RTFTitleArray(i) = GetstrText(LineCount)
            Next i

            For i = 1 To PicNum
                CommentArray(i) = GetstrText(LineCount)
            Next i
            For i = 1 To PicNum
                RTFCommentArray(i) = GetstrText(LineCount)
            Next i

            For i = 1 To m_TotalpageNum
                HeaderArray(i) = GetstrText(LineCount)
            Next i
            For i = 1 To m_TotalpageNum
                RTFHeaderArray(i) = GetstrText(LineCount)
            Next i
            For i = 1 To m_TotalpageNum
                FooterArray(i) = GetstrText(LineCount)
            Next i
            For i = 1 To m_TotalpageNum
                RTFFooterArray(i) = GetstrText(LineCount)
            Next i

            ' From here, fixed-size groups are read at offsets from LineCount, and the cursor is
            ' then advanced by the group size.
            m_SelectedPicSheetNum = Val(strXData(LineCount))
            m_FlagSelectedPaper = Val(strXData(LineCount + 1))
            LineCount = LineCount + 2

            ' Each margin block holds MaxPaperSize + 1 lines. The four margin blocks therefore use
            ' 40 lines in newer files and 16 in older ones.
            For k = 0 To MaxPaperSize
                Lmargin(k) = Val(strXData(LineCount + k))
            Next k
            LineCount = LineCount + (MaxPaperSize + 1)
            For k = 0 To MaxPaperSize
                Rmargin(k) = Val(strXData(LineCount + k))
            Next k
            LineCount = LineCount + (MaxPaperSize + 1)
            For k = 0 To MaxPaperSize
                Umargin(k) = Val(strXData(LineCount + k))
            Next k
            LineCount = LineCount + (MaxPaperSize + 1)
            For k = 0 To MaxPaperSize
                Dmargin(k) = Val(strXData(LineCount + k))
            Next k
            LineCount = LineCount + (MaxPaperSize + 1)

            ' Seven numbering blocks follow, each one value per paper slot. The font name is read
            ' with Val, so it is stored as a number, not as text.
            For k = 0 To MaxPaperSize
                tmNumberInfomation(k).tmFlagShowNumber = CBool(strXData(LineCount + k))
            Next k
            LineCount = LineCount + (MaxPaperSize + 1)
            For k = 0 To MaxPaperSize
                tmNumberInfomation(k).tmFlagTBSelect = CBool(strXData(LineCount + k))
            Next k
            LineCount = LineCount + (MaxPaperSize + 1)
            For k = 0 To MaxPaperSize
                tmNumberInfomation(k).tmFlagPosition = Val(strXData(LineCount + k))
            Next k
            LineCount = LineCount + (MaxPaperSize + 1)
            For k = 0 To MaxPaperSize
                tmNumberInfomation(k).tmTBSpace = Val(strXData(LineCount + k))
            Next k
            LineCount = LineCount + (MaxPaperSize + 1)
            For k = 0 To MaxPaperSize
                tmNumberInfomation(k).tmLRSpace = Val(strXData(LineCount + k))
            Next k
            LineCount = LineCount + (MaxPaperSize + 1)
            For k = 0 To MaxPaperSize
                tmNumberInfomation(k).tmNumFontName = Val(strXData(LineCount + k))
            Next k
            LineCount = LineCount + (MaxPaperSize + 1)
            For k = 0 To MaxPaperSize
                tmNumberInfomation(k).tmNumFontSize = Val(strXData(LineCount + k))
            Next k
            LineCount = LineCount + (MaxPaperSize + 1)

            ' CBool converts stored "True"/"False" text. Any other text throws, and the outer
            ' Catch then returns 0.
            OptWH = CBool(strXData(LineCount))
            m_FlagKeisenShow = CBool(strXData(LineCount + 1))
            m_FlagYohakuShow = CBool(strXData(LineCount + 2))
            LineCount = LineCount + 3

            mPicNum.m_TitleShowOneSelect = CInt(Val(strXData(LineCount)))
            mPicNum.m_CommentShowMultiSelect = Val(strXData(LineCount + 1))

            mPicNum.m_FileExtention = Val(strXData(LineCount + 2))
            mPicNum.m_PicNumFormat = Val(strXData(LineCount + 3))
            LineCount = LineCount + 4

            ' The two format strings are read with GetstrText. The three Val/CBool values after
            ' them start wherever those calls left the cursor.
            mPicNum.m_strPicNumFormatLeft = GetstrText(LineCount)
            mPicNum.m_strPicNumFormatRight = GetstrText(LineCount)
            mPicNum.m_PicStartNum = Val(strXData(LineCount))
            mPicNum.m_PictureDateFormat = Val(strXData(LineCount + 1))
            mPicNum.m_FlagDatePrefix = CBool(strXData(LineCount + 2))
            LineCount = LineCount + 3
            mPicNum.m_strDatePrefix = GetstrText(LineCount)

            m_FlagShowNumber = CBool(strXData(LineCount))
            m_FlagTBSelect = CBool(strXData(LineCount + 1))
            m_FlagPosition = Val(strXData(LineCount + 2))
            m_TBSpace = Val(strXData(LineCount + 3))
            m_LRSpace = Val(strXData(LineCount + 4))
            m_NumFontName = Val(strXData(LineCount + 5))
            m_NumFontSize = Val(strXData(LineCount + 6))
            LineCount = LineCount + 7


            m_RegWordTabTC = Val(strXData(LineCount))
            m_RegWordTabHF = Val(strXData(LineCount + 1))

            ' The number of registered words per column comes from RegWordArray as it currently
            ' stands, not from the file. Three columns (J = 0..2) are read, each filling rows
            ' 1..WordRegsNum.
            Dim WordRegsNum As Integer = GetUbound(RegWordArray, 0)
            LineCount = LineCount + 2
            For J = 0 To 2
                For i = 0 To WordRegsNum - 1
                    RegWordArray(i + 1, J) = GetstrText(LineCount)
                Next i
            Next J

            cPrinterSetting.m_FlagPageFolder = CBool(strXData(LineCount))
            cPrinterSetting.m_FlagPageRoll = CBool(strXData(LineCount + 1))
            cPrinterSetting.m_FlagShowCover = CBool(strXData(LineCount + 2))
            ' Enum.Parse accepts either a member name or numeric text. An unknown value throws and
            ' ends in the outer Catch.
            LayoutType = [Enum].Parse(GetType(LayoutPage), strXData(LineCount + 3))
            LineCount = LineCount + 4

            '表紙に関するデータはversion2.06 xlsxReportから読み込む

            CoverTitleIndex = Val(strXData(LineCount))
            LineCount += 1
            ' There are exactly ten cover display flags, one line each.
            For i = 0 To 9
                FlagCoverShowCheck(i) = CBool(strXData(LineCount + i))
            Next
            LineCount += 10

            Dim CoverTitleCandidateNum As Integer = Val(strXData(LineCount))
            LineCount += 1
            ' The array is resized only for a positive count; the loop below then reads exactly
            ' the stored count of entries.
            If CoverTitleCandidateNum > 0 Then
                ReDim CoverTitleCandidates(CoverTitleCandidateNum - 1)
            End If

            For i = 0 To CoverTitleCandidateNum - 1
                CoverTitleCandidates(i) = GetstrText(LineCount)
            Next

            ' The count variable is reused for the item candidates. Their count line comes right
            ' after the last title candidate read by GetstrText.
            CoverTitleCandidateNum = Val(strXData(LineCount))
            LineCount += 1
            If CoverTitleCandidateNum > 0 Then
                ReDim CoverItemCandidates(CoverTitleCandidateNum - 1)
            End If

            For i = 0 To CoverTitleCandidateNum - 1
                CoverItemCandidates(i) = GetstrText(LineCount)
            Next

            For i = 0 To 9
                CoverItemIndex(i) = Val(strXData(LineCount + i))
            Next
            LineCount += 10
            For i = 0 To 9
                ' Cover contents are taken as raw lines, without conversion, so each entry
                ' occupies exactly one line.
                CoverContents(i) = strXData(LineCount + i)
            Next
            LineCount += 10

            ' Nineteen cover style values sit at offsets 0..18, which is why the cursor then moves
            ' by 19.
            CoverOuterLineIndex = Val(strXData(LineCount))
            CoverOuterLineBoldIndex = Val(strXData(LineCount + 1))

            CoverTitleFontNameIndex = Val(strXData(LineCount + 2))
            CoverTitleFontSizeIndex = Val(strXData(LineCount + 3))
            CoverTitleFontBoldIndex = Val(strXData(LineCount + 4))
            CoverTitleUnderLineIndex = Val(strXData(LineCount + 5))


            CoverItemFontNameIndex = Val(strXData(LineCount + 6))
            CoverItemFontSizeIndex = Val(strXData(LineCount + 7))
            CoverItemFontBoldIndex = Val(strXData(LineCount + 8))
            CoverItemAlignIndex = Val(strXData(LineCount + 9))
            CoverItemWidthIndex = Val(strXData(LineCount + 10))
            CoverItemUnderLineIndex = Val(strXData(LineCount + 11))

            CoverContentsFontNameIndex = Val(strXData(LineCount + 12))
            CoverContentsFontSizeIndex = Val(strXData(LineCount + 13))
            CoverContentsFontBoldIndex = Val(strXData(LineCount + 14))
            CoverContentsAlignIndex = Val(strXData(LineCount + 15))
            CoverContentsWidthIndex = Val(strXData(LineCount + 16))
            CoverContentsUnderLineIndex = Val(strXData(LineCount + 17))

            FlagCoverPrintOrientation = Val(strXData(LineCount + 18))
            LineCount = LineCount + 19
            Call CheckCoverVar()

            ' The page-info loop runs from 0 to m_TotalpageNum, so it reads one more record than
            ' there are pages, each record being 3 lines. For example, 5 pages give 6 records, or
            ' 18 lines.
            ReDim tmPageInfo(m_TotalpageNum)
            For i = 0 To m_TotalpageNum
                With tmPageInfo(i)
                    .tmLayoutStyle = Val(strXData(LineCount))
                    .tmSelectedPicSheetNum = Val(strXData(LineCount + 1))
                    .tmFlagSelectedPaper = Val(strXData(LineCount + 2))
                    LineCount = LineCount + 3
                End With
            Next i

            m_FlagStepByStepInput = CBool(strXData(LineCount))
            LineCount = LineCount + 1

            ' The first object-info pass (0). The reads after it continue from LineCount as that
            ' call leaves it.
            Call ReadObjectInfo(0, LineCount, VerName)

            ' The picture paths use variable-length text. The show flags and sizes are fixed
            ' blocks of PicNum lines, read at offset i − 1 and then skipped. For example, with
            ' PicNum = 3 the flags are at LineCount..LineCount+2.
            cAlbumMamezuArray.m_MaxMamezuNum = Val(strXData(LineCount))
            LineCount = LineCount + 1
            For i = 1 To PicNum
                cAlbumMamezuArray.MamezuPicArray(i) = GetstrText(LineCount)
            Next i
            For i = 1 To PicNum
                cAlbumMamezuArray.MamezuShowArray(i) = CBool(strXData(LineCount + i - 1))
            Next i
            LineCount = LineCount + PicNum
            For i = 1 To PicNum
                cAlbumMamezuArray.MamezuSizeArray(i) = Val(strXData(LineCount + i - 1))
            Next i
            LineCount = LineCount + PicNum

            ' Eight object-drawing settings, one line each. The prefix and the format are kept as
            ' raw strings.
            cAlbumObjectDraw.m_OptPicInfoIndex = Val(strXData(LineCount))
            LineCount = LineCount + 1
            cAlbumObjectDraw.m_OptInsertTargetIndex = Val(strXData(LineCount))
            LineCount = LineCount + 1
            cAlbumObjectDraw.m_SATUEIBIFormatIndex = Val(strXData(LineCount))
            LineCount = LineCount + 1
            cAlbumObjectDraw.m_CheckPrefixIndex = Val(strXData(LineCount))
            LineCount = LineCount + 1
            cAlbumObjectDraw.m_strPrefix = strXData(LineCount)
            LineCount = LineCount + 1
            cAlbumObjectDraw.m_SATUEIBIArrangeIndex = Val(strXData(LineCount))
            LineCount = LineCount + 1
            cAlbumObjectDraw.m_strFormat = strXData(LineCount)
            LineCount = LineCount + 1
            cAlbumObjectDraw.m_AlphaBlend = Val(strXData(LineCount))
            LineCount = LineCount + 1

            ' This runs after all object settings are loaded, because it is given the file's
            ' version name.
            Call SetOldVersionSATUEIBIArrangeIndex(VerName)

            '写真台紙ver.2.03.18以降のバージョンではユーザー用紙の指定が入っている
            If VerName.ToLower >= "ProVer2.03.18".ToLower Then
                ' The user-paper block exists only in files at or after this version and only when
                ' the paper size is 4. It takes five lines: name, height, width and two printer
                ' names.
                If m_FlagPaperSize = 4 Then    'ユーザー設定用紙以外は設定情報を書き込まない
                    m_UserPaperName = strXData(LineCount)
                    LineCount = LineCount + 1
                    mUserTate = Val(strXData(LineCount))
                    LineCount = LineCount + 1
                    mUserYoko = Val(strXData(LineCount))
                    LineCount = LineCount + 1

                    Dim PrinterDeviceName As String = strXData(LineCount)
                    LineCount = LineCount + 1
                    Dim UserPaperPrinterDeviceName As String = strXData(LineCount)
                    LineCount = LineCount + 1

                    ' A stored printer name is applied only if that printer is installed now;
                    ' otherwise the current printer is left unchanged. The user-paper printer is
                    ' cleared instead when it is missing.
                    If IsPrinterValid(PrinterDeviceName) = True Then
                        cPrinterSetting.PrinterDeviceName = PrinterDeviceName
                    End If
                    If IsPrinterValid(UserPaperPrinterDeviceName) = True Then
                        cPublicVar.UserPaperPrinterDeviceName = UserPaperPrinterDeviceName
                    Else
                        cPublicVar.UserPaperPrinterDeviceName = String.Empty
                    End If
                    'OpenVersionFileClassでも使用があるのであえてコメントアウトはなし
                    m_DefaultUserPaperName = m_UserPaperName
                Else
                    ' Without a user-paper block, the user-paper names and the printer are
                    ' cleared, so values from a previously opened album do not carry over.
                    cPublicVar.UserPaperPrinterDeviceName = String.Empty
                    m_UserPaperName = String.Empty
                    m_DefaultUserPaperName = String.Empty
                End If
            Else
                cPublicVar.UserPaperPrinterDeviceName = String.Empty
                m_UserPaperName = String.Empty
                m_DefaultUserPaperName = String.Empty
            End If

            ' The second object-info pass (1) reads the data that follows the user-paper block.
            ' The calls below then use the fully loaded state.
            Call ReadObjectInfo(1, LineCount, VerName)
            Call MakeAlbumPicThumbNail(tmpAlbumFolderPath, PicNum)
            Call SetLayoutSettingData(VerName, LineCount, False)
            Call SetForOlderVersion()

            cPublicVar.m_AlbumDataFolderPath = tmpAlbumFolderPath
            ' A trailing separator is added so that file names can be appended directly to the
            ' stored folder path.
            If cPublicVar.m_AlbumDataFolderPath.Substring(cPublicVar.m_AlbumDataFolderPath.Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then
                cPublicVar.m_AlbumDataFolderPath &= cPublicVar.m_strPathSeparatorChar
            End If
            ' OpenSubProc runs only when the caller passes CP = True.
            If CP = True Then
                Call frmAlbum.OpenSubProc()
            End If
            OpenVersionNinethFile = 1
        Catch
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            m_intErrorNo = ErrorFaultNO.AnyReason
            Call cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            frmErrorDialog.ShowDialog()
            Application.DoEvents()

            OpenVersionNinethFile = 0
        End Try
    End Function

    ''' <summary>
    ''' Resets every album tab's group name to its default, refreshes each tab's text, and then
    ''' restores the multi-show data at index 0.
    ''' </summary>
    Public Sub SetForOlderVersion()
        For i As Integer = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
            cAlbumMultiShow.SetAlbumGroupName(i, cAlbumMultiShow.GetDefaultGroupFolderName(i))
            cAlbumMultiShow.SetTabPageText(frmAlbum.TabControl2, i, True, False)
        Next
        cAlbumMultiShow.AlbumMultiShowRestoreData(0)
    End Sub

    ''' <summary>
    ''' Returns True only when an installed printer name exactly equals PrinterName. The comparison
    ''' is case-sensitive under the default binary comparison.
    ''' </summary>
    Public Function IsPrinterValid(PrinterName As String) As Boolean
        For Each foundPrinterName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            If foundPrinterName = PrinterName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Looks through each immediate subfolder of the album folder's parent for strFileName. Returns
    ''' the first full path found, or an empty string if no subfolder holds the file.
    ''' </summary>
    Private Function GetPseudAlbumPicFolderPath(ByVal tmpAlbumFolderPath As String, ByVal strFileName As String) As String
        Dim i As Integer
        Dim ParentFolderPath As String
        ParentFolderPath = cDrawPicture.GetParentFolderPath(tmpAlbumFolderPath)
        Dim Folders() As String = System.IO.Directory.GetDirectories(ParentFolderPath, "*", System.IO.SearchOption.TopDirectoryOnly)
        For i = 0 To cDrawPicture.GetUbound(Folders, 0)
            ' GetDirectories returns folder paths without a trailing separator, so one is appended
            ' before the file name is joined.
            If Folders(i).Substring(Folders(i).Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then
                Folders(i) = Folders(i) & cPublicVar.m_strPathSeparatorChar
            End If
            If My.Computer.FileSystem.DirectoryExists(Folders(i)) Then
                If My.Computer.FileSystem.FileExists(Folders(i) & strFileName) Then
                    Return Folders(i) & strFileName
                End If
            End If
        Next

        Return String.Empty
    End Function

    ''' <summary>
    ''' Like the previous helper, but it looks inside the clip subfolder of each sibling folder.
    ''' Returns the first match, or an empty string.
    ''' </summary>
    Private Function GetPseudAlbumClipPicFolderPath(ByVal tmpAlbumFolderPath As String, ByVal strFileName As String) As String
        Dim i As Integer
        Dim ParentFolderPath As String
        ParentFolderPath = cDrawPicture.GetParentFolderPath(tmpAlbumFolderPath)
        Dim Folders() As String = System.IO.Directory.GetDirectories(ParentFolderPath, "*", System.IO.SearchOption.TopDirectoryOnly)
        For i = 0 To cDrawPicture.GetUbound(Folders, 0)
            If Folders(i).Substring(Folders(i).Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then
                Folders(i) = Folders(i) & cPublicVar.m_strPathSeparatorChar
            End If
            ' The clip folder path is rebuilt from each sibling in turn, overwriting the
            ' parameter. Only folders that actually exist are searched.
            tmpAlbumFolderPath = Folders(i) & cPublicVar.m_strPathSeparatorChar & cAlbumObjectDraw.ClipFolder
            If My.Computer.FileSystem.DirectoryExists(tmpAlbumFolderPath) Then
                ' A trailing separator is added before the file name is appended.
                If tmpAlbumFolderPath.Substring(tmpAlbumFolderPath.Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then
                    tmpAlbumFolderPath = tmpAlbumFolderPath & cPublicVar.m_strPathSeparatorChar
                End If
                If My.Computer.FileSystem.FileExists(tmpAlbumFolderPath & strFileName) Then
                    Return tmpAlbumFolderPath & strFileName
                End If
            End If
        Next

        Return String.Empty
    End Function

End Module
