Option Strict On

Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.FileSystem
''' <summary>
''' Readers for every saved album file layout. Each reader loads a whole file into the shared
''' strXData buffer, one line per element, with line n at index n. It then walks a cursor k through
''' fields in a fixed order, so every optional field must be skipped or consumed exactly as the file
''' holds it, or all later fields shift.
''' </summary>
Module mFileOpenNewest
    ''' <summary>
    '''     各パラメータの値を取得する
    ''' </summary>
    ''' <param name="k">文字列要素番号</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetstrTextNew(ByRef k As Integer) As String

        Dim i As Integer
        Dim strTotaltext As String = String.Empty

        Try
            i = 0
            ' The separator test runs only after a line has been taken, so line k itself is never
            ' checked. An empty value therefore comes from an empty line followed by the
            ' separator, and that block moves k by 2.
            Do
                If i >= 1 Then
                    ' Lines after the first are joined with vbCrLf, so a multi-line value comes
                    ' back with CRLF between its lines.
                    strTotaltext += vbCrLf & strXData(k + i)
                Else
                    strTotaltext = strXData(k + i)
                End If
                i += 1
            Loop Until strXData(k + i) = "###############"
            ' i is the number of lines joined; the extra 1 steps over the separator line itself.
            k += (i + 1)
            Return strTotaltext
        Catch
            ' k is written only on success. If no separator is found before the end of strXData,
            ' the index error lands here, the result is empty and k keeps the value it came in
            ' with.
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' アルバムファイルの総グループ数を取得する
    ''' </summary>
    ''' <param name="tmpAlbumPath">アルバムファイルパス</param>
    ''' <returns>総有効グループ数</returns>
    ''' <remarks></remarks>
    Public Function GetTotalGroupNum(ByVal tmpAlbumPath As String) As Integer

        Dim FileNo As Integer
        Dim strLine As String, strVerName As String
        Dim VerNum As Integer
        ' 1 is the result both on a read failure and when the version check below fails, so
        ' callers cannot tell these two cases apart from the value.
        Dim TotalValidGroupNum As Integer = 1

        Try
            ' FreeFile supplies an unused number for the FileOpen and LineInput calls. The same
            ' number is closed on both the normal path and the Catch path.
            FileNo = FreeFile()
            FileOpen(FileNo, tmpAlbumPath, OpenMode.Input)
            '1行目：識別文（デジカメアルバム台帳)
            strLine = LineInput(FileNo)
            '2行目：作成者：（アプリケーション名）Ver.0.0
            strVerName = LineInput(FileNo)
            '3行目；作成日
            strLine = LineInput(FileNo)
            ' Val takes the leading number of the line and gives 0 when the line does not start
            ' with one. A non-numeric fourth line therefore yields 0 rather than an error.
            VerNum = CInt(Val(LineInput(FileNo)))
            FileClose(FileNo)
        Catch
            FileClose(FileNo)
            Return TotalValidGroupNum
        End Try
        If mFileSave.IsVersionNameOver(strVerName, "ProVer2.08.23", String.Empty) = True Then
            TotalValidGroupNum = VerNum
        Else
            TotalValidGroupNum = 1
        End If
        Return TotalValidGroupNum

    End Function

    ''' <summary>
    ''' アルバムファイルのバージョンを取得する
    ''' </summary>
    ''' <param name="tmpAlbumPath">アルバムファイルパス</param>
    ''' <returns>バージョン名</returns>
    ''' <remarks></remarks>
    Public Function GetVerName(ByVal tmpAlbumPath As String) As String

        ' Both values start empty, so every failure path returns an empty string.
        ' GetGroupAlbumDataInfo and the other callers treat that empty string as an unreadable
        ' file. One such path is a file with fewer than two lines, where HeadLines(1) throws.
        Dim strIdent As String = String.Empty, strVerName As String = String.Empty
        Try
            'Shift-JIS で読む（FileOpen は実行環境の文字コードで読むので使わない）
            Dim HeadLines() As String = File.ReadAllLines(tmpAlbumPath, Encoding.GetEncoding("shift_jis"))
            '1行目：識別文（デジカメアルバム台帳)
            strIdent = HeadLines(0)
            '2行目：作成者：（アプリケーション名）Ver.0.0
            strVerName = HeadLines(1)
            ' The identification line must match exactly, with no trimming. A file that fails this
            ' check gives an empty version name even when its second line holds one.
            If strIdent <> "デジカメアルバム台帳" Then
                Return String.Empty
            End If
        Catch
            Return String.Empty
        End Try
        Return strVerName

    End Function

    ''' <summary>
    ''' ユーザー選択用配列番号と各オプションの配列番号を確認する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CheckUserSettingColorIndex()

        ' An index outside the first dimension of m_UserSettingColor falls back to entry 0.
        If m_UserSettingColorIndex < 0 Or m_UserSettingColorIndex > cDrawPicture.GetUbound(m_UserSettingColor, 0) Then
            m_UserSettingColorIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' アルバムファイル情報から総グループ数、各グループ名、各見開きの値を取得する
    ''' </summary>
    ''' <param name="tmpAlbumPath">アルバムファイル名</param>
    ''' <param name="TotalValidGroupNum">総グループ数</param>
    ''' <param name="FlagGroupBlank">各グループブランク指定</param>
    ''' <param name="GroupFolderName">グループ名</param>
    ''' <param name="tmpmP">各見開き</param>
    ''' <returns>読込に成功したかどうか</returns>
    ''' <remarks></remarks>
    Public Function GetGroupAlbumDataInfo(ByVal tmpAlbumPath As String, ByRef TotalValidGroupNum As Integer, _
        ByRef FlagGroupBlank() As Boolean, ByRef GroupFolderName() As String, ByRef tmpmP() As Integer, _
        ByRef tmpAlbumTabNum As Integer, ByVal FlagReadResizeCondition As Boolean) As Boolean

        ' Fills the group names, their display order (tmpmP) and the tab count from the album
        ' header file. Returns False only when the version name cannot be read or the file cannot
        ' be loaded.
        Dim i As Integer, k As Integer, GroupTotalstrXNo As Integer
        ' The version name decides which optional fields are present below. It is read once
        ' through GetVerName, and the same value is used for each version test.
        Dim strVerName As String
        Dim sr As StreamReader = Nothing

        ' An empty name means the file could not be read or its first line is not the
        ' identification text. The method returns before any ByRef argument is changed.
        strVerName = GetVerName(tmpAlbumPath)
        If strVerName = String.Empty Then
            Return False
        End If

        ' Only files at or above ProVer2.08.23 carry group information. Older files get ten
        ' default groups in tab order, and the file is not read.
        If mFileSave.IsVersionNameOver(strVerName, "ProVer2.08.23", String.Empty) = True Then
            GroupTotalstrXNo = 30
            ReDim strXData(GroupTotalstrXNo)
            Try
                sr = New StreamReader(tmpAlbumPath, System.Text.Encoding.GetEncoding("shift_jis"))
                ' Starting at 1 leaves index 0 unused. The fixed offsets below, such as
                ' strXData(4) for the group count, depend on this numbering.
                i = 1
                ' １行ずつ読み込む
                Do While sr.Peek() > -1

                    If i > 30 Then
                        GroupTotalstrXNo = GroupTotalstrXNo + 1
                        ReDim Preserve strXData(GroupTotalstrXNo)
                    End If
                    strXData(i) = sr.ReadLine()
                    ' 順次表示する
                    i = i + 1
                Loop
                sr.Close()
                sr = Nothing
            Catch
                ' The reader is closed on failure so the file is released before False goes back
                ' to the caller.
                If sr IsNot Nothing Then
                    sr.Close()
                End If
                Return False
            End Try

            k = 4
            TotalValidGroupNum = CInt(Val(strXData(k))) : k = k + 2
            If mFileSave.IsVersionNameOver(strVerName, "ProVer2.10.22", String.Empty) = True Then
                tmpAlbumTabNum = CInt(Val(strXData(k)))
                ' The tab count read from the file goes through CheckAlbumTabNum before
                ' GroupFolderName and tmpmP are sized from it.
                CheckAlbumTabNum(tmpAlbumTabNum)
                k = k + 2
            Else
                tmpAlbumTabNum = 10
            End If
            ' Both arrays are rebuilt with one entry per tab, indexes 0 to tmpAlbumTabNum − 1,
            ' replacing whatever arrays the caller passed in.
            ReDim GroupFolderName(tmpAlbumTabNum - 1)
            ReDim tmpmP(tmpAlbumTabNum - 1)
            For i = 0 To tmpAlbumTabNum - 1
                ' Each group name is a separator-ended block. GetstrTextNew moves k past each one,
                ' so the names are read back to back in tab order, and the resize block starts
                ' right after the last name.
                GroupFolderName(i) = ChangeRichTextFormat(GetstrTextNew(k))
                ' Every group name starts with a two-digit number, and the name must be at least
                ' two characters long. This loop is outside any Try, so a shorter name throws out
                ' of this function. Example: "03Trip" gives Val("03") − 1 = 2.
                tmpmP(i) = CInt(Val(GroupFolderName(i).Substring(0, 2)) - 1)
            Next i

            ' When resize settings are not wanted, the block is still passed through with
            ' FlagEscape set. This keeps k on the auto-rotation and DPI lines that follow.
            If FlagReadResizeCondition = True Then
                '2.10.24追加
                If mFileSave.IsVersionNameOver(strVerName, "ProVer2.10.24", String.Empty) = True Then
                    ' ReadResizeCondition reads the shared strXData, which at this point holds
                    ' this header file. For ProVer2.10.24 and later, the resize settings therefore
                    ' come from the header and not from any group file.
                    ReadResizeCondition(strVerName, k, False)
                End If
            Else
                If mFileSave.IsVersionNameOver(strVerName, "ProVer2.10.24", String.Empty) = True Then
                    ' ReadResizeCondition's own comments give the size of the block this call
                    ' steps over: 41 lines, or 50 for files at ProVer3.01.28 or later.
                    ReadResizeCondition(strVerName, k, True)
                End If
            End If


            If FlagReadResizeCondition = True Then
                '2.11.37追加
                If mFileSave.IsVersionNameOver(strVerName, "ProVer2.11.37", String.Empty) = True Then

                    Try
                        ' When CBool cannot convert the line, the error is ignored.
                        ' m_FlagPicAutoRotation then keeps its earlier value, and k is not
                        ' advanced past this line.
                        m_FlagPicAutoRotation = CBool(strXData(k)) : k = k + 1
                    Catch
                    End Try

                End If
            Else
                ' Skips the one auto-rotation line so the DPI line is read from the right place.
                If mFileSave.IsVersionNameOver(strVerName, "ProVer2.11.37", String.Empty) = True Then
                    k = k + 1
                End If
            End If


            ' The DPI line exists from ProVer2.11.39. It is read whether or not resize settings
            ' were requested, because nothing after it needs k.
            If mFileSave.IsVersionNameOver(strVerName, "ProVer2.11.39", String.Empty) = True Then

                Try
                    Dim tmpDPI As Single
                    ' Val does not fail on text, so the Catch here is reached when k lies past the
                    ' end of strXData. CheckSavedDPI is then skipped, and m_SavedDPI keeps its
                    ' earlier value.
                    tmpDPI = CSng(Val(strXData(k))) : k = k + 1
                    CheckSavedDPI(tmpDPI)

                Catch
                End Try

            End If

            ' The shared buffer is released here. Each later reader allocates it again before use.
            strXData = Nothing          '初期化

        Else
            tmpAlbumTabNum = 10
            ReDim GroupFolderName(tmpAlbumTabNum - 1)
            ReDim tmpmP(tmpAlbumTabNum - 1)
            ' A group count of 1 here matches what GetTotalGroupNum returns for the same older
            ' files.
            TotalValidGroupNum = 1
            For i = 0 To tmpAlbumTabNum - 1
                ' Names come from GetDefaultGroupFolderName by tab index. tmpmP below keeps plain
                ' tab order, so entry i holds i.
                GroupFolderName(i) = GetDefaultGroupFolderName(i)
            Next i
            For i = 0 To tmpAlbumTabNum - 1
                tmpmP(i) = i
            Next i

        End If

        ' True is returned for both branches. The caller then rebuilds its tab count, order and
        ' group names from the ByRef results.
        Return True

    End Function

    ''' <summary>
    ''' 保存DPI情報を変数に取り込む
    ''' </summary>
    ''' <param name="DPI">保存DPI情報</param>
    ''' <remarks></remarks>
    Private Sub CheckSavedDPI(ByVal DPI As Single)

        ' A DPI of zero or less, including a non-numeric line read through Val, is stored as 0.
        If DPI > 0.0 Then
            m_SavedDPI = DPI
        Else
            m_SavedDPI = 0.0
        End If

    End Sub

    ''' <summary>
    ''' 指定フォルダ内の「Path.dat」ファイルのパスを返す
    ''' </summary>
    ''' <param name="strFolderPath">フォルダパス</param>
    ''' <returns>DATファイルパス</returns>
    ''' <remarks></remarks>
    Public Function GetDATFilePath(ByVal strFolderPath As String) As String

        ' Returns the first top-level .dat file whose name without its extension ends in "path",
        ' ignoring case, such as "AlbumPath.dat" or "PATH.DAT". Returns an empty string when the
        ' folder is missing or nothing matches.
        Dim strFiles() As String, i As Integer
        Dim strFilePath As String, strFileExt As String
        Dim strFileName As String, strNewFileName As String

        ' DirectoryExists rejects an empty path here, so the Substring below never sees a
        ' zero-length string.
        If My.Computer.FileSystem.DirectoryExists(strFolderPath) = False Then
            Return String.Empty
        End If
        ' The separator is added so the folder path ends with it before the listing below. The
        ' entries GetFiles returns are paths under that folder.
        If strFolderPath.Substring(strFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
            strFolderPath += m_strPathSeparatorChar
        End If

        strFiles = Directory.GetFiles(strFolderPath, "*", SearchOption.TopDirectoryOnly)
        For i = 0 To cDrawPicture.GetUbound(strFiles, 0)
            strFilePath = strFiles(i)
            strFileExt = Path.GetExtension(strFilePath)
            If strFileExt.ToUpper = ".DAT" Then
                strFileName = Path.GetFileNameWithoutExtension(strFilePath)
                ' Names shorter than four characters are skipped so the Substring below always has
                ' four characters to take. Example: "AlbumPath" has 9 characters, and Substring(5)
                ' gives "Path", which matches. A name of exactly "path" also matches, through
                ' Substring(0).
                If strFileName.Length >= 4 Then
                    strNewFileName = strFileName.Substring(strFileName.Length - 4)
                    If strNewFileName.ToUpper = "PATH" Then
                        ' The result is the first match in the order Directory.GetFiles lists the
                        ' files. With several matching files, that listing order decides which one
                        ' is returned.
                        Return strFiles(i)
                    End If
                End If
            End If
        Next i

        Return String.Empty

    End Function

    ''' <summary>
    ''' アルバムファイルオープンVer.1.1用のFile情報を読み込む
    ''' </summary>
    ''' <param name="tmpAlbumPath">File全パス</param>
    ''' <param name="tmpAlbumFolderPath">フォルダ名を含まないFolderパス</param>
    ''' <param name="CP">plan1から呼ばれているかどうか</param>
    ''' <remarks></remarks>
    Public Function OpenVersionEleventhFile(ByVal VerName As String, ByVal tmpAlbumPath As String, _
                            ByVal tmpAlbumFolderPath As String, ByVal CP As Boolean) As Integer

        ' Opens a multi-group album: reads the header file, then one data file per tab. Returns 1
        ' when at least one group file was found. Returns 0 on a read error, a cancel, or when no
        ' group file exists.
        Dim i As Integer, j As Integer, MaxPicNum As Integer, k As Integer, iPage As Integer, FileNo As Integer
        Dim tmPrintDriveName As String
        Dim strGroupFolder As String, strExt As String
        Dim strSubpath As String
        Dim CandidateNum As Integer, RegWordNum As Integer, PicSizeRateNum As Integer
        Dim tmAlbumFlagLoad As Integer

        strGroupFolder = tmpAlbumFolderPath
        strExt = GetKAKUTYOSI(tmpAlbumPath)

        Dim VEI As Integer, VEII As Integer, BV As Boolean, SetFlag As Boolean
        Dim SetFlag1 As Boolean, tmpAlbumTabNum As Integer
        Dim strDATPath As String = String.Empty
        Dim FlagGroupBlank() As Boolean, GroupFolderName() As String, tmpmP() As Integer

        ' strGroupFolder is the album folder. The trailing separator lets a group folder name, or
        ' a data file name, be appended straight onto it below.
        If strGroupFolder.Substring(strGroupFolder.Length - 1, 1) <> m_strPathSeparatorChar Then
            strGroupFolder += m_strPathSeparatorChar
        End If

        ' Version names compare as text after ToLower, so the order holds only while each dotted
        ' part keeps its digit count. Example: "prover2.10.24" >= "prover2.10.22" is True. Files
        ' from ProVer2.03.18 on store 10 values (VEI = 9) per margin and page-number field; older
        ' files store 4.
        If VerName.ToLower >= "ProVer2.03.18".ToLower Then
            VEI = 9
        Else
            VEI = 3
        End If

        Dim ValidGroupNum As Integer = 0
        FlagGroupBlank = Nothing
        GroupFolderName = Nothing
        tmpmP = Nothing
        tmAlbumFlagLoad = 0
        SetFlag = False : SetFlag1 = False
        ' The tab count from before this open is kept. Only tabs added beyond it are filled from
        ' group 1's data after the arrays are resized.
        Dim beforetabnum As Integer = m_AlbumTabNum
        ' A header that cannot be read ends the open here, before m_AlbumTabNum or any per-group
        ' array is changed, so the album already shown keeps its tab count.
        If GetGroupAlbumDataInfo(tmpAlbumPath, ValidGroupNum, FlagGroupBlank, GroupFolderName, tmpmP, tmpAlbumTabNum, True) = False Then
            m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            m_intErrorNo = ErrorFaultNO.DataReadFault
            MessageBeep(48)
            frmErrorDialog.ShowDialog()
            Application.DoEvents()
            Return 0
        End If
        m_AlbumTabNum = tmpAlbumTabNum


        ' SetAlbumMultiArrays is given the whole new tab range, 0 to m_AlbumTabNum − 1, before any
        ' tab is copied into or read into below.
        Call SetAlbumMultiArrays(0, m_AlbumTabNum - 1)

        '選択が終わった配列の場所を初期化する
        For i = beforetabnum To m_AlbumTabNum - 1
            Call SetNewAlbumGroupDataByCopyGroup1Data(i)
        Next i

        For i = 0 To m_AlbumTabNum - 1
            ' mP receives the order values that GetGroupAlbumDataInfo derived from each name's
            ' two-digit prefix, one value per tab.
            mP(i) = tmpmP(i)
        Next i

        'アルバムグループ名を変数に格納する
        For i = 0 To m_AlbumTabNum - 1
            ' Drops the two-digit ordering prefix, leaving the group's display name.
            m_AlbumGroupName(GetAlbumIndex(i)) = GroupFolderName(i).Substring(2)
        Next i
        ' This runs after the names and order are stored, with the final tab count already in
        ' m_AlbumTabNum.
        SetCustomTabControlTabNum(frmAlbum.TabControl2, frmAlbum.PageBackPanel, frmAlbum)
        '2.10.22追加↑

        MaxPicNum = m_AlbumTabNum
        ' m_AlbumTabIndex stays −1 while the groups are read. It is set to 0 only after the loop,
        ' and only when at least one group file existed.
        m_AlbumTabIndex = -1
        ' BV becomes True as soon as any group's data file exists. It alone decides whether the
        ' open succeeds once the loop has finished.
        BV = False
        ' This flag stays set for the whole group loop. Each return after this point clears it
        ' first, whether it comes from a read fault, a cancel or the normal end.
        m_FlagAlbumDataGroupReading = True
        For j = 0 To (MaxPicNum - 1)
            ' With more than one valid group, each group has its own subfolder named after its
            ' full entry, including the prefix, and its data file has the same name. Example:
            ' entry "01Trip" reads "01Trip\01Trip" plus the data extension under the album folder.
            ' With one group, every data file sits directly in the album folder.
            If ValidGroupNum > 1 Then
                ' tmpAlbumFolderPath is reassigned for each group and later passed to
                ' MakeAlbumPicThumbNail, so that call receives the group's own subfolder.
                tmpAlbumFolderPath = strGroupFolder & GroupFolderName(j)
                tmpAlbumFolderPath += m_strPathSeparatorChar
                m_AlbumDataFolderPath = tmpAlbumFolderPath
                tmpAlbumPath = tmpAlbumFolderPath & GroupFolderName(j) & GetAlbumDataExt()
                '2.11.13追加 Wordのパスを読み込む
                strDATPath = GetDATFilePath(tmpAlbumFolderPath)
            Else
                ' With a single group, tmpAlbumFolderPath keeps the value the caller passed, and
                ' that value is what MakeAlbumPicThumbNail receives. All data files are named from
                ' GroupFolderName(j) directly under the album folder.
                m_AlbumDataFolderPath = strGroupFolder
                tmpAlbumPath = strGroupFolder & GroupFolderName(j) & GetAlbumDataExt()
                '2.11.13追加 Wordのパスを読み込む
                strDATPath = GetDATFilePath(strGroupFolder)
            End If

            ' The group name is recorded before the file is opened. After a parse error with more
            ' than one tab, it is replaced by GetAlbumGroupName(j).
            m_ErrorGroupName = GroupFolderName(j)

            ' A group whose data file is missing is marked on its tab and skipped. If no group
            ' file exists at all, BV stays False and the open returns 0.
            If My.Computer.FileSystem.FileExists(tmpAlbumPath) = False Then
                If j >= 0 And j < m_AlbumTabNum Then
                    Call SetTabPageText(frmAlbum.TabControl2, j, True, False)
                End If
            Else
                BV = True

                Try
                    ' The group file is loaded the same way as in the single-file readers: 8500
                    ' slots first, then one more slot for each line past 8500.
                    iPage = 8500
                    ReDim strXData(iPage)
                    FileNo = FreeFile()
                    FileOpen(FileNo, tmpAlbumPath, OpenMode.Input)
                    i = 1
                    ' Lines past 8500 grow the buffer by one element each.
                    Do While EOF(FileNo) = False
                        If i > 8500 Then
                            iPage = iPage + 1
                            ReDim Preserve strXData(iPage)
                        End If
                        strXData(i) = LineInput(FileNo)
                        i = i + 1
                    Loop
                    FileClose(FileNo)
                Catch
                    FileClose(FileNo)
                    m_FlagDraw = False
                    frmAlbum.Cursor = Cursors.Default
                    m_FlagAlbumDataGroupReading = False
                    m_intErrorNo = ErrorFaultNO.DataReadFault
                    MessageBeep(48)
                    frmErrorDialog.ShowDialog()
                    Application.DoEvents()
                    Return 0
                End Try

                ' The text box is declared outside the Try so the Catch can dispose of it when
                ' parsing fails after it was created.
                Dim tmpRichTextBox As RichTextBoxEx = Nothing
                Try
                    i = 2

                    FlagTYArray = CBool(strXData(i + 1))
                    m_MaxPicNum = CInt(Val(strXData(i + 2)))
                    m_SelectedTabNum = CInt(Val(strXData(i + 3)))
                    LastPicNum = CInt(Val(strXData(i + 4)))
                    m_TotalpageNum = CInt(Val(strXData(i + 5)))
                    m_FlagPaperSize = CInt(Val(strXData(i + 6)))
                    ' iPage sizes every per-picture array below and sets how many blocks each
                    ' per-picture loop consumes. A wrong count shifts every field after the text
                    ' blocks.
                    iPage = CInt(Val(strXData(i + 7)))

                    ' Picture arrays run from 1 to iPage and page arrays from 1 to m_TotalpageNum.
                    ' Index 0 of each is not filled here.
                    ReDim PicArray(iPage)
                    ReDim TitleArray(iPage)
                    ReDim CommentArray(iPage)
                    ReDim HeaderArray(m_TotalpageNum)
                    ReDim FooterArray(m_TotalpageNum)
                    '2.08追加
                    ReDim RTFCommentArray(iPage)
                    ReDim RTFTitleArray(iPage)
                    ReDim RTFHeaderArray(m_TotalpageNum)
                    ReDim RTFFooterArray(m_TotalpageNum)

                    ReDim m_PicSizeRates(iPage)
                    ReDim m_PicAlignH(iPage)
                    ReDim m_PicAlignV(iPage)

                    k = i + 8
                    ' A single RichTextBoxEx is reused for every RTF-to-text conversion in this
                    ' group.
                    tmpRichTextBox = New RichTextBoxEx

                    'RTF文字列を通常文字列として変数に読み込む
                    For i = 1 To iPage
                        ' Blocks follow in a fixed order: pictures, plain titles, RTF titles,
                        ' plain comments, RTF comments, then plain and RTF headers, then plain and
                        ' RTF footers. Each is a separator-ended block read by GetstrTextNew.
                        PicArray(i) = ChangeRichTextFormat(GetstrTextNew(k))
                    Next i
                    For i = 1 To iPage
                        TitleArray(i) = GetstrTextNew(k)
                    Next i

                    ' A non-empty RTF block replaces the plain title read before it with the RTF's
                    ' text. An empty one leaves the plain block in place. The comment, header and
                    ' footer loops below follow the same rule. Example: title 3 with an empty RTF
                    ' block keeps TitleArray(3) from its plain block.
                    For i = 1 To iPage
                        RTFTitleArray(i) = GetstrTextNew(k)
                        If RTFTitleArray(i) <> String.Empty Then
                            tmpRichTextBox.Rtf = RTFTitleArray(i)
                            TitleArray(i) = tmpRichTextBox.Text
                        End If
                    Next i

                    For i = 1 To iPage
                        CommentArray(i) = GetstrTextNew(k)
                    Next i
                    For i = 1 To iPage
                        RTFCommentArray(i) = GetstrTextNew(k)
                        If RTFCommentArray(i) <> String.Empty Then
                            tmpRichTextBox.Rtf = RTFCommentArray(i)
                            CommentArray(i) = tmpRichTextBox.Text
                        End If
                    Next i

                    For i = 1 To m_TotalpageNum
                        HeaderArray(i) = GetstrTextNew(k)
                    Next i
                    For i = 1 To m_TotalpageNum
                        RTFHeaderArray(i) = GetstrTextNew(k)
                        If RTFHeaderArray(i) <> String.Empty Then
                            tmpRichTextBox.Rtf = RTFHeaderArray(i)
                            HeaderArray(i) = tmpRichTextBox.Text
                        End If
                    Next i

                    For i = 1 To m_TotalpageNum
                        FooterArray(i) = GetstrTextNew(k)
                    Next i
                    For i = 1 To m_TotalpageNum
                        RTFFooterArray(i) = GetstrTextNew(k)
                        If RTFFooterArray(i) <> String.Empty Then
                            tmpRichTextBox.Rtf = RTFFooterArray(i)
                            FooterArray(i) = tmpRichTextBox.Text
                        End If
                    Next i

                    tmpRichTextBox.Dispose()

                    ' These two lines come directly after the last footer block. A miscounted
                    ' block above shifts them and every fixed field after them.
                    m_SelectedPicSheetNum = CInt(Val(strXData(k)))
                    m_FlagSelectedPaper = CInt(Val(strXData(k + 1))) : k = k + 2

                    '余白
                    For i = 0 To VEI
                        Lmargin(i) = CInt(Val(strXData(k + i)))
                    Next i
                    k = k + (VEI + 1)
                    For i = 0 To VEI
                        Rmargin(i) = CInt(Val(strXData(k + i)))
                    Next i
                    k = k + (VEI + 1)
                    For i = 0 To VEI
                        Umargin(i) = CInt(Val(strXData(k + i)))
                    Next i
                    k = k + (VEI + 1)
                    For i = 0 To VEI
                        Dmargin(i) = CInt(Val(strXData(k + i)))
                    Next i

                    'ページ番号
                    k = k + (VEI + 1)
                    For i = 0 To VEI
                        ' CBool on a text line accepts "True", "False" or numeric text. Any other
                        ' text throws and sends the whole group to the Catch.
                        tmNumberInfomation(i).tmFlagShowNumber = CBool(strXData(k + i))
                    Next i
                    k = k + (VEI + 1)
                    For i = 0 To VEI
                        tmNumberInfomation(i).tmFlagTBSelect = CBool(strXData(k + i))
                    Next i
                    k = k + (VEI + 1)
                    For i = 0 To VEI
                        tmNumberInfomation(i).tmFlagPosition = CInt(Val(strXData(k + i)))
                    Next i
                    k = k + (VEI + 1)
                    For i = 0 To VEI
                        tmNumberInfomation(i).tmTBSpace = CSng(Val(strXData(k + i)))
                    Next i
                    k = k + (VEI + 1)
                    For i = 0 To VEI
                        tmNumberInfomation(i).tmLRSpace = CInt(Val(strXData(k + i)))
                    Next i
                    k = k + (VEI + 1)
                    For i = 0 To VEI
                        tmNumberInfomation(i).tmNumFontName = CInt(Val(strXData(k + i)))
                    Next i
                    k = k + (VEI + 1)
                    For i = 0 To VEI
                        tmNumberInfomation(i).tmNumFontSize = CInt(Val(strXData(k + i)))
                    Next i

                    k = k + (VEI + 1)


                    OptWH = CBool(strXData(k))
                    m_FlagKeisenShow = CBool(strXData(k + 1))
                    m_FlagYohakuShow = CBool(strXData(k + 2)) : k = k + 3

                    '2.11.35以降追加
                    m_TitleShowOneSelect = CType(CInt(Val(strXData(k))), EnumShowSelect)
                    m_CommentShowMultiSelect = CInt(Val(strXData(k + 1)))
                    m_FileExtention = CInt(Val(strXData(k + 2)))
                    m_PicNumFormat = CInt(Val(strXData(k + 3)))
                    k = k + 4
                    m_strPicNumFormatLeft = ChangeRichTextFormat(GetstrTextNew(k))
                    m_strPicNumFormatRight = ChangeRichTextFormat(GetstrTextNew(k))
                    m_PicStartNum = CInt(Val(strXData(k)))
                    m_PictureDateFormat = CInt(Val(strXData(k + 1)))
                    m_FlagDatePrefix = CBool(strXData(k + 2)) : k = k + 3
                    m_strDatePrefix = ChangeRichTextFormat(GetstrTextNew(k))

                    'VerEleventhFileで追加↓ 
                    m_FlagShowNumber = CBool(strXData(k))
                    m_FlagTBSelect = CBool(strXData(k + 1))
                    m_FlagPosition = CInt(Val(strXData(k + 2)))
                    m_TBSpace = CSng(Val(strXData(k + 3)))
                    m_LRSpace = CInt(Val(strXData(k + 4)))
                    m_NumFontName = CInt(Val(strXData(k + 5)))
                    m_NumFontSize = CInt(Val(strXData(k + 6)))
                    k = k + 7
                    m_RegWordTabTC = CInt(Val(strXData(k)))
                    m_RegWordTabHF = CInt(Val(strXData(k + 1)))
                    ' The row count comes from the RegWordArray already in memory, not from the
                    ' file, so the file must hold exactly that many blocks in each of the three
                    ' columns.
                    RegWordNum = cDrawPicture.GetUbound(cPublicVar.RegWordArray, 0)
                    k = k + 2
                    ' Three columns of registered words, each with one block per row from 1 to the
                    ' upper bound of RegWordArray's first dimension.
                    For VEII = 0 To 2
                        For i = 0 To RegWordNum - 1
                            RegWordArray(i + 1, VEII) = ChangeRichTextFormat(GetstrTextNew(k))
                        Next i
                    Next VEII
                    m_FlagPageFolder = CBool(strXData(k))
                    m_FlagPageRoll = CBool(strXData(k + 1))
                    m_FlagShowCover = CBool(strXData(k + 2))
                    ' The group-title flag exists only from ProVer2.08.24. Older files have three
                    ' flags here instead of four.
                    If VerName.ToLower >= "ProVer2.08.24".ToLower Then
                        m_FlagShowGroupTitle = CBool(strXData(k + 3)) : k = k + 4
                    Else
                        k = k + 3
                    End If

                    ' From ProVer2.08.25, nine group-title format lines come before the layout
                    ' name. Earlier files go straight to the layout name, so both branches end by
                    ' reading it.
                    If VerName.ToLower >= "ProVer2.08.25".ToLower Then
                        m_GroupTitleFormatSetting.GroupTitleOuterLineIndex = CInt(Val(strXData(k)))
                        m_GroupTitleFormatSetting.GroupTitleOuterLineBoldIndex = CInt(Val(strXData(k + 1)))
                        m_GroupTitleFormatSetting.GroupTitleFontNameIndex = CInt(Val(strXData(k + 2)))
                        m_GroupTitleFormatSetting.GroupTitleFontSizeIndex = CInt(Val(strXData(k + 3)))
                        m_GroupTitleFormatSetting.GroupTitleFontBoldIndex = CInt(Val(strXData(k + 4)))
                        m_GroupTitleFormatSetting.GroupTitleUnderLineIndex = CInt(Val(strXData(k + 5)))
                        m_GroupTitleFormatSetting.GroupTitleAlignHIndex = CType((CInt(Val(strXData(k + 6)))), mObjectCommon.nAlignH)
                        m_GroupTitleFormatSetting.GroupTitleAlignVIndex = CInt(Val(strXData(k + 7)))

                        m_GroupTitleFormatSetting.FlagGroupTilePrintOrientation = CInt(Val(strXData(k + 8)))
                        k = k + 9

                        '2.08.19以前の文字列を読み込む
                        LayoutType = CType(System.Enum.Parse(GetType(LayoutPage), strXData(k)), LayoutPage) : k = k + 1

                    Else
                        '2.08.19以前の文字列を読み込む
                        LayoutType = CType(System.Enum.Parse(GetType(LayoutPage), strXData(k)), LayoutPage) : k = k + 1

                    End If


                    CoverTitleIndex = CInt(Val(strXData(k))) : k = k + 1

                    ' Ten cover show flags follow, one per line.
                    For i = 0 To 9
                        FlagCoverShowCheck(i) = CBool(strXData(k + i))
                    Next i
                    k = k + 10
                    ' The count line sets how many title-candidate blocks follow. A count of 0 or
                    ' less gives an empty array, and no blocks are read. Example: a count of 3
                    ' gives indexes 0 to 2 and three blocks.
                    CandidateNum = CInt(Val(strXData(k)))
                    k = k + 1
                    If CandidateNum > 0 Then
                        ReDim CoverTitleCandidates(CandidateNum - 1)
                    Else
                        ReDim CoverTitleCandidates(-1)
                    End If
                    For i = 0 To UBound(CoverTitleCandidates)
                        CoverTitleCandidates(i) = ChangeRichTextFormat(GetstrTextNew(k))
                    Next i
                    ' The item-candidate count sits on the line right after the last
                    ' title-candidate block, and it follows the same sizing rule.
                    CandidateNum = CInt(Val(strXData(k)))
                    k = k + 1
                    If CandidateNum > 0 Then
                        ReDim CoverItemCandidates(CandidateNum - 1)
                    Else
                        ReDim CoverItemCandidates(-1)
                    End If
                    For i = 0 To UBound(CoverItemCandidates)
                        CoverItemCandidates(i) = ChangeRichTextFormat(GetstrTextNew(k))
                    Next i

                    ' Ten item index lines follow the item candidates.
                    For i = 0 To 9
                        CoverItemIndex(i) = CInt(Val(strXData(k + i)))
                    Next i
                    k = k + 10

                    ' From ProVer2.05.14, each cover content is a separator-ended block. Older
                    ' files hold ten single lines.
                    If VerName.ToLower >= "ProVer2.05.14".ToLower Then
                        For i = 0 To 9
                            CoverContents(i) = ChangeRichTextFormat(GetstrTextNew(k))
                        Next i
                    Else
                        For i = 0 To 9
                            CoverContents(i) = strXData(k + i)
                        Next i
                        k = k + 10
                    End If
                    ' Nineteen cover style lines follow: two outline values, four title font
                    ' values, six item values, six contents values and the print orientation.
                    ' CheckCoverVar then pulls any value above its limit back to a default.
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
                    FlagCoverPrintOrientation = CInt(Val(strXData(k + 18)))

                    k = k + 19

                    CheckCoverVar()

                    ' Records run from 0 to m_TotalpageNum inclusive, three lines each. Example: 4
                    ' pages take 5 × 3 = 15 lines.
                    ReDim tmPageInfo(m_TotalpageNum)

                    For i = 0 To m_TotalpageNum
                        With tmPageInfo(i)
                            .tmLayoutStyle = CInt(Val(strXData(k)))
                            .tmSelectedPicSheetNum = CInt(Val(strXData(k + 1)))
                            .tmFlagSelectedPaper = CInt(Val(strXData(k + 2))) : k = k + 3
                        End With
                    Next i

                    '追加　2.07↓
                    m_FlagStepByStepInput = CBool(strXData(k)) : k = k + 1
                    '2.07↑


                    ReadObjectInfo(0, k, VerName)
                    m_MaxMamezuNum = CInt(Val(strXData(k))) : k = k + 1
                    ' Mamezu data is one block per picture, then iPage show flags, then iPage size
                    ' lines. The k + i − 1 offset puts picture 1 on line k.
                    For i = 1 To iPage
                        MamezuPicArray(i) = ChangeRichTextFormat(GetstrTextNew(k))
                    Next i
                    For i = 1 To iPage
                        MamezuShowArray(i) = CBool(strXData(k + i - 1))
                    Next
                    k = k + iPage
                    For i = 1 To iPage
                        MamezuSizeArray(i) = CType(CInt(Val(strXData(k + i - 1))), cAlbumMamezuArray.EnumMamezuSize)
                    Next
                    k = k + iPage
                    ' Four index lines and the prefix text follow, then the arrange index, the
                    ' format text and the alpha value, one line each.
                    m_OptPicInfoIndex = CInt(Val(strXData(k))) : k = k + 1
                    m_OptInsertTargetIndex = CInt(Val(strXData(k))) : k = k + 1
                    m_SATUEIBIFormatIndex = CInt(Val(strXData(k))) : k = k + 1
                    m_CheckPrefixIndex = CInt(Val(strXData(k))) : k = k + 1
                    m_strPrefix = strXData(k) : k = k + 1

                    m_SATUEIBIArrangeIndex = CType(CInt(Val(strXData(k))), cAlbumObjectDraw.SATUEIBIArrange) : k = k + 1
                    m_strFormat = strXData(k) : k = k + 1

                    m_AlphaBlend = CSng(Val(strXData(k))) : k = k + 1

                    SetOldVersionSATUEIBIArrangeIndex(VerName)

                    '追加2.14
                    If VerName.ToLower >= "ProVer2.03.18".ToLower Then
                        ' Paper size 4 carries five extra lines: paper name, two sizes and two
                        ' printer names. A printer name is applied only when IsPrinterValid
                        ' accepts it.
                        If m_FlagPaperSize = 4 Then
                            m_UserPaperName = strXData(k) : k = k + 1
                            mUserTate = CSng(Val(strXData(k))) : k = k + 1
                            mUserYoko = CSng(Val(strXData(k))) : k = k + 1
                            tmPrintDriveName = strXData(k) : k = k + 1
                            strSubpath = strXData(k) : k = k + 1

                            If IsPrinterValid(tmPrintDriveName) = True Then
                                cPrinterSetting.PrinterDeviceName = tmPrintDriveName
                            End If
                            If IsPrinterValid(strSubpath) = True Then
                                '2.08.05追加
                                UserPaperPrinterDeviceName = strSubpath
                            Else
                                UserPaperPrinterDeviceName = String.Empty
                            End If
                            m_DefaultUserPaperName = m_UserPaperName

                        Else
                            ' For any other paper size no lines are consumed here, and the user
                            ' paper name, its default and the user paper printer are cleared.
                            UserPaperPrinterDeviceName = String.Empty
                            m_UserPaperName = String.Empty
                            m_DefaultUserPaperName = String.Empty
                        End If
                    Else
                        ' Files before ProVer2.03.18 never carry the user paper lines, whatever
                        ' their paper size.
                        UserPaperPrinterDeviceName = String.Empty
                        m_UserPaperName = String.Empty
                        m_DefaultUserPaperName = String.Empty
                    End If


                    ' The comment-alignment flag, page-number format and start number, three lines
                    ' in all, exist from ProVer2.05.20. Older files leave those globals as they
                    ' were.
                    If VerName.ToLower >= "ProVer2.05.20".ToLower Then
                        m_FlagCommentAlign = CBool(strXData(k))
                        m_PageNumFormat = strXData(k + 1)
                        m_PageStartNum = CInt(Val(strXData(k + 2))) : k = k + 3
                    End If

                    ' The call with 1 reads at k after the page-number lines. The size-rate
                    ' records follow wherever it leaves k.
                    ReadObjectInfo(1, k, VerName)


                    If VerName.ToLower >= "ProVer2.05.30".ToLower Then
                        ' From ProVer2.05.31 the record count is stored. ProVer2.05.30 files hold
                        ' exactly one record per picture. Each record is three lines: size rate,
                        ' horizontal alignment and vertical alignment.
                        If VerName.ToLower >= "ProVer2.05.31".ToLower Then
                            PicSizeRateNum = CInt(Val(strXData(k))) : k = k + 1
                        Else
                            PicSizeRateNum = iPage
                        End If

                        ' Records fill entries 1 to PicSizeRateNum. A stored count above iPage
                        ' indexes past the arrays sized to iPage and ends in the Catch.
                        For i = 1 To PicSizeRateNum
                            m_PicSizeRates(i) = CType((CInt(Val(strXData(k)))), cPicSizeRate.EnumPicSizeRate)

                            m_PicAlignH(i) = CType(CInt(Val(strXData(k + 1))), mObjectCommon.nAlignH)
                            m_PicAlignV(i) = CType(CInt(Val(strXData(k + 2))), mObjectCommon.nAlignV)
                            k = k + 3
                        Next i
                    End If


                    '写真の原本のパス情報
                    ReadPicOrgFilePathInfo(strDATPath, VerName, GroupFolderName(j))


                    'tmAlbumFlagLoad: 読み込んだファイルのインデックス
                    tmAlbumFlagLoad = tmAlbumFlagLoad + 1
                    ' tmAlbumFlagLoad counts the groups read so far, so SetFlag is True only on
                    ' the last valid group of a multi-group album.
                    If ValidGroupNum > 1 Then
                        If tmAlbumFlagLoad = ValidGroupNum Then   '最後のタブとする
                            SetFlag = True
                        Else
                            SetFlag = False                         '最後のタブではない
                        End If
                    Else
                        SetFlag = False
                    End If

                    ' MakeAlbumPicThumbNail receives this group's folder and its picture count.
                    Call MakeAlbumPicThumbNail(tmpAlbumFolderPath, iPage)

                    ' True is passed as the last argument here, where the missing-file branch
                    ' passes False in the same position.
                    If j >= 0 And j < m_AlbumTabNum Then
                        Call SetTabPageText(frmAlbum.TabControl2, j, True, True)
                    End If

                    '2.10.03追加
                    Call SetLayoutSettingData(VerName, k, False)

                    ' The order entries must be distinct and in range. Otherwise
                    ' CheckShowSelectOrder resets them all.
                    If VerName.ToLower >= "ProVer2.10.03".ToLower Then
                        '順番設定
                        For i = 0 To cDrawPicture.GetUbound(m_ShowSelectOrder, 0)
                            m_ShowSelectOrder(i) = CType(CInt(Val(strXData(k))), EnumShowSelectOrder) : k = k + 1
                        Next i
                        CheckShowSelectOrder()
                    End If

                    '2.10.15追加******************
                    If VerName.ToLower >= "ProVer2.10.16".ToLower Then
                        ' Files before ProVer2.10.16 have no such line and get True.
                        m_FlagTCAlternated = CBool(strXData(k))
                        k = k + 1
                    Else
                        m_FlagTCAlternated = True
                    End If

                    ' From ProVer2.10.18 there is one line per picture, in picture order. Older
                    ' files clear the flag for every picture.
                    If VerName.ToLower >= "ProVer2.10.18".ToLower Then
                        '2.10.18から追加
                        For i = 1 To iPage
                            m_AlbumPicInfo(i).FlagExcludePicNum = CBool(strXData(k))
                            k = k + 1
                        Next i
                    Else
                        '2.10.17以前の場合
                        For i = 1 To iPage
                            m_AlbumPicInfo(i).FlagExcludePicNum = False
                        Next i
                    End If

                    ' The stretch flag follows the same pattern from ProVer2.10.19, one line per
                    ' picture after the exclude flags.
                    If VerName.ToLower >= "ProVer2.10.19".ToLower Then
                        '2.10.19から追加
                        For i = 1 To iPage
                            m_AlbumPicInfo(i).FlagPicStretch = CBool(strXData(k))
                            k = k + 1
                        Next i
                    Else
                        '2.10.18以前の場合
                        For i = 1 To iPage
                            m_AlbumPicInfo(i).FlagPicStretch = False
                        Next i
                    End If

                    '2.10.24追加
                    If VerName.ToLower >= "ProVer2.10.24".ToLower Then
                        ReadTagIndexInfo(VerName, k, iPage, False)
                    End If
                    Try
                        ' For ProVer2.10.20 to ProVer2.10.23, resize settings are taken only from
                        ' the first group that reaches this point. SetFlag1 stays True for the
                        ' rest of the call. Any error is ignored.
                        If SetFlag1 = False And VerName.ToLower >= "ProVer2.10.20".ToLower And VerName.ToLower <= "ProVer2.10.23".ToLower Then
                            ReadResizeCondition(VerName, k, False)
                            SetFlag1 = True
                        End If
                    Catch
                    End Try


                    ' Files from ProVer2.10.21 to ProVer2.10.23 are not taken by the branch above.
                    ' Their tag and index data is read here, after the resize block.
                    If VerName.ToLower >= "ProVer2.10.21".ToLower And VerName.ToLower <= "ProVer2.10.23".ToLower Then
                        ReadTagIndexInfo(VerName, k, iPage, False)

                    End If

                    '2.07まで
                    If LayoutType = LayoutPage.SinglePage Then
                        m_PageNumL = 1
                    ElseIf LayoutType = LayoutPage.Single_DoublePage Then
                        m_PageNumL = 1
                    Else
                        m_PageNumL = 0
                    End If

                    ' Print copies and collation are reset for each group read, whatever the file
                    ' held.
                    cPrintSet.emCopies = 1
                    cPrintSet.emFlagCollate = True

                    m_FlagCommentKeisenDraw = m_FlagKeisenShow

                Catch
                    If tmpRichTextBox IsNot Nothing Then
                        tmpRichTextBox.Dispose()
                    End If

                    ' When m_Flag続行 is True, a group that fails to parse is reset without showing
                    ' a dialog.
                    If m_Flag続行 = False Then
                        frmAlbum.Cursor = Cursors.Default
                        m_intErrorNo = ErrorFaultNO.AnyReason

                        ' m_FlagAnotherGroup tells the dialog whether groups remain after this
                        ' one. Cancel ends the whole open with 0. Any other answer resets this
                        ' group and goes on to the next one.
                        If j < MaxPicNum - 1 Then
                            m_FlagAnotherGroup = True
                        Else
                            m_FlagAnotherGroup = False
                        End If
                        If MaxPicNum > 1 Then
                            ' With several tabs, the dialog's group name comes from
                            ' GetAlbumGroupName(j) rather than from the name recorded before the
                            ' file was read.
                            m_ErrorGroupName = GetAlbumGroupName(j)
                        End If
                        MessageBeep(48)
                        frmErrorDialog.ShowDialog()
                        Application.DoEvents()
                        If m_ReturnDialog = DialogResult.Cancel Then
                            m_FlagAlbumDataGroupReading = False
                            m_FlagDraw = False
                            If IsFormShown("frmPicStatus") = True Then
                                frmPicStatus.Close()
                            End If
                            frmAlbum.Cursor = Cursors.Default
                            Return 0
                        End If
                    End If

                    ' The failed group is reset through InitializeIndicatedAlbumGroup. m_FlagDraw
                    ' and the wait cursor are then set, so the loop goes on to the next tab with
                    ' drawing enabled.
                    m_AlbumTabIndex = -1
                    Call InitializeIndicatedAlbumGroup(frmAlbum.TabControl2, j, False)
                    m_FlagDraw = True
                    frmAlbum.Cursor = Cursors.WaitCursor
                End Try

                ' Runs for every group whose file exists, including a group reset after a read
                ' error.
                Call AlbumMultiShowRestoreData(j)

            End If

        Next j

        m_FlagDraw = False
        m_FlagAlbumSaveOrOpenBusy = False
        frmAlbum.Cursor = Cursors.Default

        m_FlagAlbumDataGroupReading = False

        ' Busy and drawing flags are cleared before this return, so an album with no group files
        ' leaves no state marking it as still loading.
        If BV = False Then
            Return 0
        End If

        ' Shows the first tab after all groups are read.
        m_AlbumTabIndex = 0
        ' AlbumMultiShowSetData(0) runs only when at least one group file existed.
        Call AlbumMultiShowSetData(m_AlbumTabIndex)

        ' frmAlbum.OpenSubProc runs only when CP is True and the open succeeded.
        If CP = True Then
            frmAlbum.OpenSubProc()
        End If

        If IsFormShown("frmPicStatus") = True Then
            frmPicStatus.Close()
        End If

        ' The result is set through the function name, so a successful open returns 1.
        OpenVersionEleventhFile = 1

    End Function

    ''' <summary>
    ''' 写真ごとのタグ・インデックス情報を読み込む
    ''' </summary>
    ''' <param name="VerName">バージョン名</param>
    ''' <param name="k">文字列要素番号</param>
    ''' <param name="TotalKosu">写真の総数</param>
    ''' <param name="FlagArrayList">ArrayListから読み込むかどうか</param>
    ''' <remarks></remarks>
    Public Sub ReadTagIndexInfo(ByVal VerName As String, ByRef k As Integer, ByVal TotalKosu As Integer, ByVal FlagArrayList As Boolean)

        ' Reads per-picture tag and index settings at k, and advances k past them.
        Dim i As Integer, PicIndex As Integer
        Dim FlagTagIndex As Boolean
        Dim strData() As String

        ' Both sources are indexed with the same k. The text blocks are read through
        ' GetstrTextFromTwoWay with the same flag, so strData and those blocks must come from the
        ' same source.
        If FlagArrayList = False Then
            ' Arrays are reference types, so strData here is the shared buffer itself, not a copy.
            strData = strXData
        Else
            ' ToArray builds a new String array from the list, so this method reads a snapshot of
            ' the list as it stands at this call.
            strData = CType(mFileOpenNewestByBlock.m_strXDataArrayList.ToArray(GetType(String)), String())
        End If

        ' One record is read per picture, in file order. Each record starts with a picture-index
        ' line and a flag line. The stored index, not the loop counter, chooses which
        ' m_AlbumPicInfo entry is filled.
        For i = 1 To TotalKosu
            PicIndex = CInt(Val(strData(k)))
            FlagTagIndex = CBool(strData(k + 1))
            k = k + 2
            ' An unflagged record is only those two lines. Example: 3 pictures with no tag data
            ' take 6 lines, and the six index-setting lines then end the block at k + 12.
            If FlagTagIndex = True Then
                ' A flagged record adds six setting lines, a tag message block, a colour line, a
                ' size line and an index-string block.
                With m_AlbumPicInfo(PicIndex)
                    .tmpTagIndexInfo.tmpFlagIndexShow = CBool(strData(k))
                    .tmpTagIndexInfo.tmpFlagTagShow = CBool(strData(k + 1))
                    .tmpTagIndexInfo.tmpTagFontName = CInt(Val(strData(k + 2)))
                    .tmpTagIndexInfo.tmpTagFontBold = CBool(strData(k + 3))
                    .tmpTagIndexInfo.tmpTagFontSize = CInt(Val(strData(k + 4)))
                    .tmpTagIndexInfo.tmpTagFontColorIndex = CInt(Val(strData(k + 5)))
                    k = k + 6
                    .tmpTagIndexInfo.tmpTagMessage = ChangeRichTextFormat(mFileOpenNewestByBlock.GetstrTextFromTwoWay(k, FlagArrayList))
                    .tmpTagIndexInfo.tmpTagColor = CType(CInt(Val(strData(k))), cPublicVar.EnumTagColor)
                    .tmpTagIndexInfo.tmpTagSize = CType(CInt(Val(strData(k + 1))), cPublicVar.EnumTagSize)
                    k = k + 2
                    .tmpTagIndexInfo.tmpIndexString = ChangeRichTextFormat(mFileOpenNewestByBlock.GetstrTextFromTwoWay(k, FlagArrayList))
                End With
            End If
        Next i

        ' After all records come six album-wide index settings. They are read whatever flags the
        ' pictures had.
        m_IndexSize = CType(CInt(Val(strData(k))), cPublicVar.EnumIndexSize)
        m_IndexContents = CType(CInt(Val(strData(k + 1))), cPublicVar.EnumIndexContents)
        m_IndexFontName = CInt(Val(strData(k + 2)))
        m_IndexFontBold = CBool(strData(k + 3))
        m_IndexFontSize = CInt(Val(strData(k + 4)))
        m_IndexFontColorIndex = CInt(Val(strData(k + 5)))
        k = k + 6

    End Sub

    ''' <summary>
    ''' 写真のリサイズ条件を読み込む
    ''' </summary>
    ''' <param name="VerName">バージョン名</param>
    ''' <param name="k">文字列要素番号</param>
    ''' <param name="FlagEscape">読み飛ばすだけかどうか</param>
    ''' <remarks></remarks>
    Public Sub ReadResizeCondition(ByVal VerName As String, ByRef k As Integer, ByVal FlagEscape As Boolean)

        ' Reads resize settings at k and advances k past them. With FlagEscape set, only the
        ' cursor moves and the resize flag is updated.
        Dim tmpResizeMethod As cPublicVar.EnumAlbumResizeMethod
        Dim tmpAutoSetting As cPublicVar.ResizeSetting
        Dim tmpUnitedSetting As cPublicVar.UnitedResizeSetting
        Dim tmpStandardSetting As cPublicVar.ResizeSetting, tmpUserSetting As cPublicVar.ResizeSetting
        Dim tmpQualityIndex As Integer

        ' m_FlagPicResize is assigned even when FlagEscape is True. Only the settings applied at
        ' the end are guarded by FlagEscape.
        m_FlagPicResize = CBool(strXData(k)) : k = k + 1

        ' The united setting takes 20 lines: the panorama flag, nine picture resize lines, nine
        ' panorama resize lines and the display-picture value.
        tmpUnitedSetting.FlagPanoramaSetting = CBool(strXData(k)) : k = k + 1
        ' Each resize setting in this block uses the same nine-line order: OptionIndex, bW, bH,
        ' IntRatioIndex, FlagLockAspectRatio, SelectFileSizeType, SaveQuality, SaveFileSize and
        ' FlagResizeOverDisable.
        tmpUnitedSetting.PicResizeSetting.OptionIndex = CInt(Val(strXData(k)))
        tmpUnitedSetting.PicResizeSetting.bW = CInt(Val(strXData(k + 1)))
        tmpUnitedSetting.PicResizeSetting.bH = CInt(Val(strXData(k + 2)))
        tmpUnitedSetting.PicResizeSetting.IntRatioIndex = CInt(Val(strXData(k + 3)))
        tmpUnitedSetting.PicResizeSetting.FlagLockAspectRatio = CBool(strXData(k + 4))
        tmpUnitedSetting.PicResizeSetting.SelectFileSizeType = CType(CInt(Val(strXData(k + 5))), cPublicVar.EnumResizedFileSizeType)
        tmpUnitedSetting.PicResizeSetting.SaveQuality = CInt(Val(strXData(k + 6)))
        tmpUnitedSetting.PicResizeSetting.SaveFileSize = CSng(Val(strXData(k + 7)))
        tmpUnitedSetting.PicResizeSetting.FlagResizeOverDisable = CBool(strXData(k + 8))
        k = k + 9
        tmpUnitedSetting.PanoramaResizeSetting.OptionIndex = CInt(Val(strXData(k)))
        tmpUnitedSetting.PanoramaResizeSetting.bW = CInt(Val(strXData(k + 1)))
        tmpUnitedSetting.PanoramaResizeSetting.bH = CInt(Val(strXData(k + 2)))
        tmpUnitedSetting.PanoramaResizeSetting.IntRatioIndex = CInt(Val(strXData(k + 3)))
        tmpUnitedSetting.PanoramaResizeSetting.FlagLockAspectRatio = CBool(strXData(k + 4))
        tmpUnitedSetting.PanoramaResizeSetting.SelectFileSizeType = CType(CInt(Val(strXData(k + 5))), cPublicVar.EnumResizedFileSizeType)
        tmpUnitedSetting.PanoramaResizeSetting.SaveQuality = CInt(Val(strXData(k + 6)))
        tmpUnitedSetting.PanoramaResizeSetting.SaveFileSize = CSng(Val(strXData(k + 7)))
        tmpUnitedSetting.PanoramaResizeSetting.FlagResizeOverDisable = CBool(strXData(k + 8))
        k = k + 9
        tmpUnitedSetting.FlagDisplayPic = CType(CInt(Val(strXData(k))), cPublicVar.DisplayPic) : k = k + 1

        ' One method line follows the united setting, then the auto and user settings of nine
        ' lines each.
        tmpResizeMethod = CType(CInt(Val(strXData(k))), cPublicVar.EnumAlbumResizeMethod) : k = k + 1

        tmpAutoSetting.OptionIndex = CInt(Val(strXData(k)))
        tmpAutoSetting.bW = CInt(Val(strXData(k + 1)))
        tmpAutoSetting.bH = CInt(Val(strXData(k + 2)))
        tmpAutoSetting.IntRatioIndex = CInt(Val(strXData(k + 3)))
        tmpAutoSetting.FlagLockAspectRatio = CBool(strXData(k + 4))
        tmpAutoSetting.SelectFileSizeType = CType(CInt(Val(strXData(k + 5))), cPublicVar.EnumResizedFileSizeType)
        tmpAutoSetting.SaveQuality = CInt(Val(strXData(k + 6)))
        tmpAutoSetting.SaveFileSize = CSng(Val(strXData(k + 7)))
        tmpAutoSetting.FlagResizeOverDisable = CBool(strXData(k + 8))
        k = k + 9

        tmpUserSetting.OptionIndex = CInt(Val(strXData(k)))
        tmpUserSetting.bW = CInt(Val(strXData(k + 1)))
        tmpUserSetting.bH = CInt(Val(strXData(k + 2)))
        tmpUserSetting.IntRatioIndex = CInt(Val(strXData(k + 3)))
        tmpUserSetting.FlagLockAspectRatio = CBool(strXData(k + 4))
        tmpUserSetting.SelectFileSizeType = CType(CInt(Val(strXData(k + 5))), cPublicVar.EnumResizedFileSizeType)
        tmpUserSetting.SaveQuality = CInt(Val(strXData(k + 6)))
        tmpUserSetting.SaveFileSize = CSng(Val(strXData(k + 7)))
        tmpUserSetting.FlagResizeOverDisable = CBool(strXData(k + 8))
        k = k + 9

        ' This block is 41 lines, or 50 for files at ProVer3.01.28 or later, which add the
        ' standard setting. A caller that only skips the block still has to step over the same
        ' count.
        If mFileSave.IsVersionNameOver(VerName, "ProVer3.01.28", String.Empty) = True Then
            tmpStandardSetting.OptionIndex = CInt(Val(strXData(k)))
            tmpStandardSetting.bW = CInt(Val(strXData(k + 1)))
            tmpStandardSetting.bH = CInt(Val(strXData(k + 2)))
            tmpStandardSetting.IntRatioIndex = CInt(Val(strXData(k + 3)))
            tmpStandardSetting.FlagLockAspectRatio = CBool(strXData(k + 4))
            tmpStandardSetting.SelectFileSizeType = CType(CInt(Val(strXData(k + 5))), cPublicVar.EnumResizedFileSizeType)
            tmpStandardSetting.SaveQuality = CInt(Val(strXData(k + 6)))
            tmpStandardSetting.SaveFileSize = CSng(Val(strXData(k + 7)))
            tmpStandardSetting.FlagResizeOverDisable = CBool(strXData(k + 8))
            k = k + 9
        End If

        ' The quality index is the last line of the block for every version.
        tmpQualityIndex = CInt(Val(strXData(k))) : k = k + 1

        ' Settings are applied only when the call is not a skip and the file's resize flag is
        ' True. Otherwise the current resize settings stay as they are.
        If FlagEscape = False AndAlso m_FlagPicResize = True Then
            m_AlbumResizeSetting = tmpUnitedSetting
            m_AlbumResizeAuto_UserSetting = tmpResizeMethod
            m_AlbumResizeAutoSetting = tmpAutoSetting
            m_AlbumResizeUserSetting = tmpUserSetting
            ' For files before ProVer3.01.28, tmpStandardSetting is never filled, so the standard
            ' setting is replaced by the local's default contents.
            m_AlbumResizeStandardSetting = tmpStandardSetting
            m_PicQualityIndex = tmpQualityIndex
        End If

    End Sub

    ''' <summary>
    ''' 順番設定をチェックする
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CheckShowSelectOrder()

        ' The order must hold distinct values between 0 and the largest EnumShowSelectOrder
        ' member. Any value out of range or repeated resets the whole order. Example: {0, 2, 2} is
        ' reset.
        Dim i As Integer, X As Integer, Y As Integer

        ' GetMaxEnumShowSelectOrder gives the top allowed value, so each slot is checked against 0
        ' and that value.
        For i = 0 To cDrawPicture.GetUbound(m_ShowSelectOrder, 0)
            If m_ShowSelectOrder(i) < 0 Or m_ShowSelectOrder(i) > GetMaxEnumShowSelectOrder(GetType(EnumShowSelectOrder)) Then
                GoTo SetInitialShowSelectOrder
            End If
        Next i
        ' Every ordered pair of distinct slots is compared, so a repeat is found wherever it sits.
        ' Example: {2, 0, 1} passes both checks and is kept as read.
        For X = 0 To cDrawPicture.GetUbound(m_ShowSelectOrder, 0)
            For Y = 0 To cDrawPicture.GetUbound(m_ShowSelectOrder, 0)
                If X <> Y Then
                    If m_ShowSelectOrder(X) = m_ShowSelectOrder(Y) Then
                        GoTo SetInitialShowSelectOrder
                    End If
                End If
            Next Y
        Next X
        ' This is reached only when both checks pass, so a valid order is left untouched.
        Exit Sub

' The label and the reset routine share a name. Both GoTo statements jump here, and the call
' resets every slot at once.
SetInitialShowSelectOrder:
        '初期値をセットする
        SetInitialShowSelectOrder()

    End Sub


    ''' <summary>
    ''' アルバムファイルオープンVer.1.0用のFile情報を読み込む
    ''' </summary>
    ''' <param name="tmpAlbumPath">File全パス</param>
    ''' <param name="tmpAlbumFolderPath">フォルダ名を含まないFolderパス</param>
    ''' <param name="CP">plan1から呼ばれているかどうか</param>
    ''' <remarks></remarks>
    Public Function OpenVersionTenthFile(ByVal VerName As String, ByVal tmpAlbumPath As String, _
            ByVal tmpAlbumFolderPath As String, ByVal CP As Boolean) As Integer

        ' Reads the single-group layout. This layout has no group titles, and picture and mamezu
        ' blocks are stored without rich-text conversion. Returns 1 on success. Returns 0 after
        ' showing the error dialog.
        Dim i As Integer, MaxPicNum As Integer, k As Integer, iPage As Integer, FileNo As Integer
        Dim tmPrintDriveName As String
        Dim RegWordNum As Integer, VEI As Integer, VEII As Integer
        Dim strSubpath As String
        Dim CandidateNum As Integer

        ' m_AlbumDataFolderPath is set before anything is read, so it already points to this
        ' folder if the read fails.
        m_AlbumDataFolderPath = tmpAlbumFolderPath

        ' The margin count follows the same rule as the multi-group reader: VEI is 9 from
        ' ProVer2.03.18 and 3 before it.
        If VerName.ToLower >= "ProVer2.03.18".ToLower Then
            VEI = 9
        Else
            VEI = 3
        End If

        ' MaxPicNum here is the buffer's upper bound, not a picture count. It starts at 8500 and
        ' grows by one for each line past 8500.
        MaxPicNum = 8500
        ReDim strXData(MaxPicNum)
        Try
            FileNo = FreeFile()
            FileOpen(FileNo, tmpAlbumPath, OpenMode.Input)
            i = 1
            Do While EOF(FileNo) = False
                If i > 8500 Then
                    MaxPicNum = MaxPicNum + 1
                    ReDim Preserve strXData(MaxPicNum)
                End If
                strXData(i) = LineInput(FileNo)
                i = i + 1
            Loop
            FileClose(FileNo)

        Catch
            ' A file that cannot be opened or read ends here with DataReadFault. Parse errors
            ' later in this method report AnyReason instead.
            FileClose(FileNo)
            m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            m_intErrorNo = ErrorFaultNO.DataReadFault
            MessageBeep(48)
            frmErrorDialog.ShowDialog()
            Application.DoEvents()
            Return 0
        End Try

        Try
            i = 2

            FlagTYArray = CBool(strXData(i + 1))
            m_MaxPicNum = CInt(Val(strXData(i + 2)))
            m_SelectedTabNum = CInt(Val(strXData(i + 3)))
            LastPicNum = CInt(Val(strXData(i + 4)))
            m_TotalpageNum = CInt(Val(strXData(i + 5)))
            m_FlagPaperSize = CInt(Val(strXData(i + 6)))
            iPage = CInt(Val(strXData(i + 7)))

            ReDim PicArray(iPage)
            ReDim TitleArray(iPage)
            ReDim CommentArray(iPage)
            ReDim HeaderArray(m_TotalpageNum)
            ReDim FooterArray(m_TotalpageNum)
            '2.08追加
            ReDim RTFCommentArray(iPage)
            ReDim RTFTitleArray(iPage)
            ReDim RTFHeaderArray(m_TotalpageNum)
            ReDim RTFFooterArray(m_TotalpageNum)

            ReDim m_PicSizeRates(iPage)
            ReDim m_PicAlignH(iPage)
            ReDim m_PicAlignV(iPage)

            k = i + 8
            Dim tmpRichTextBox As New RichTextBoxEx

            'RTF文字列を通常文字列として変数に読み込む
            For i = 1 To iPage
                PicArray(i) = GetstrTextNew(k)
            Next i
            For i = 1 To iPage
                TitleArray(i) = GetstrTextNew(k)
            Next i

            For i = 1 To iPage
                RTFTitleArray(i) = GetstrTextNew(k)
                If RTFTitleArray(i) <> String.Empty Then
                    tmpRichTextBox.Rtf = RTFTitleArray(i)
                    TitleArray(i) = tmpRichTextBox.Text
                End If
            Next i

            For i = 1 To iPage
                CommentArray(i) = GetstrTextNew(k)
            Next i
            For i = 1 To iPage
                RTFCommentArray(i) = GetstrTextNew(k)
                If RTFCommentArray(i) <> String.Empty Then
                    tmpRichTextBox.Rtf = RTFCommentArray(i)
                    CommentArray(i) = tmpRichTextBox.Text
                End If
            Next i

            For i = 1 To m_TotalpageNum
                HeaderArray(i) = GetstrTextNew(k)
            Next i
            For i = 1 To m_TotalpageNum
                RTFHeaderArray(i) = GetstrTextNew(k)
                If RTFHeaderArray(i) <> String.Empty Then
                    tmpRichTextBox.Rtf = RTFHeaderArray(i)
                    HeaderArray(i) = tmpRichTextBox.Text
                End If
            Next i

            For i = 1 To m_TotalpageNum
                FooterArray(i) = GetstrTextNew(k)
            Next i
            For i = 1 To m_TotalpageNum
                RTFFooterArray(i) = GetstrTextNew(k)
                If RTFFooterArray(i) <> String.Empty Then
                    tmpRichTextBox.Rtf = RTFFooterArray(i)
                    FooterArray(i) = tmpRichTextBox.Text
                End If
            Next i

            tmpRichTextBox.Dispose()

            m_SelectedPicSheetNum = CInt(Val(strXData(k)))
            m_FlagSelectedPaper = CInt(Val(strXData(k + 1))) : k = k + 2

            '余白
            For i = 0 To VEI
                Lmargin(i) = CInt(Val(strXData(k + i)))
            Next i
            k = k + (VEI + 1)
            For i = 0 To VEI
                Rmargin(i) = CInt(Val(strXData(k + i)))
            Next i
            k = k + (VEI + 1)
            For i = 0 To VEI
                Umargin(i) = CInt(Val(strXData(k + i)))
            Next i
            k = k + (VEI + 1)
            For i = 0 To VEI
                Dmargin(i) = CInt(Val(strXData(k + i)))
            Next i

            'ページ番号
            k = k + (VEI + 1)
            For i = 0 To VEI
                tmNumberInfomation(i).tmFlagShowNumber = CBool(strXData(k + i))
            Next i
            k = k + (VEI + 1)
            For i = 0 To VEI
                tmNumberInfomation(i).tmFlagTBSelect = CBool(strXData(k + i))
            Next i
            k = k + (VEI + 1)
            For i = 0 To VEI
                tmNumberInfomation(i).tmFlagPosition = CInt(Val(strXData(k + i)))
            Next i
            k = k + (VEI + 1)
            For i = 0 To VEI
                tmNumberInfomation(i).tmTBSpace = CSng(Val(strXData(k + i)))
            Next i
            k = k + (VEI + 1)
            For i = 0 To VEI
                tmNumberInfomation(i).tmLRSpace = CInt(Val(strXData(k + i)))
            Next i
            k = k + (VEI + 1)
            For i = 0 To VEI
                tmNumberInfomation(i).tmNumFontName = CInt(Val(strXData(k + i)))
            Next i
            k = k + (VEI + 1)
            For i = 0 To VEI
                tmNumberInfomation(i).tmNumFontSize = CInt(Val(strXData(k + i)))
            Next i

            k = k + (VEI + 1)


            OptWH = CBool(strXData(k))
            m_FlagKeisenShow = CBool(strXData(k + 1))
            m_FlagYohakuShow = CBool(strXData(k + 2)) : k = k + 3

            '2.11.35以降追加
            m_TitleShowOneSelect = CType(CInt(Val(strXData(k))), EnumShowSelect)
            m_CommentShowMultiSelect = CInt(Val(strXData(k + 1)))
            m_FileExtention = CInt(Val(strXData(k + 2)))
            m_PicNumFormat = CInt(Val(strXData(k + 3)))
            k = k + 4
            m_strPicNumFormatLeft = ChangeRichTextFormat(GetstrTextNew(k))
            m_strPicNumFormatRight = ChangeRichTextFormat(GetstrTextNew(k))
            m_PicStartNum = CInt(Val(strXData(k)))
            m_PictureDateFormat = CInt(Val(strXData(k + 1)))
            m_FlagDatePrefix = CBool(strXData(k + 2)) : k = k + 3
            m_strDatePrefix = ChangeRichTextFormat(GetstrTextNew(k))

            'VerEleventhFileで追加↓ 
            m_FlagShowNumber = CBool(strXData(k))
            m_FlagTBSelect = CBool(strXData(k + 1))
            m_FlagPosition = CInt(Val(strXData(k + 2)))
            m_TBSpace = CSng(Val(strXData(k + 3)))
            m_LRSpace = CInt(Val(strXData(k + 4)))
            m_NumFontName = CInt(Val(strXData(k + 5)))
            m_NumFontSize = CInt(Val(strXData(k + 6)))
            k = k + 7
            m_RegWordTabTC = CInt(Val(strXData(k)))
            m_RegWordTabHF = CInt(Val(strXData(k + 1)))
            ' The row count comes from the RegWordArray in memory, so the file must hold that many
            ' blocks in each of the three columns.
            RegWordNum = cDrawPicture.GetUbound(cPublicVar.RegWordArray, 0)
            k = k + 2
            ' VEI is reused as a loop counter from here on. The margin and page-number counts have
            ' already been read, so its earlier value is no longer needed.
            For VEI = 0 To 2
                For VEII = 0 To RegWordNum - 1
                    RegWordArray(VEII + 1, VEI) = ChangeRichTextFormat(GetstrTextNew(k))
                Next VEII
            Next VEI
            m_FlagPageFolder = CBool(strXData(k))
            m_FlagPageRoll = CBool(strXData(k + 1))
            m_FlagShowCover = CBool(strXData(k + 2))

            ' The three flags and the layout name share one four-line group, so k moves by 4 after
            ' the layout.
            LayoutType = CType(System.Enum.Parse(GetType(LayoutPage), strXData(k + 3)), LayoutPage) : k = k + 4

            CoverTitleIndex = CInt(Val(strXData(k))) : k = k + 1
            For i = 0 To 9
                FlagCoverShowCheck(i) = CBool(strXData(k + i))
            Next i
            k = k + 10
            CandidateNum = CInt(Val(strXData(k)))
            k = k + 1
            If CandidateNum > 0 Then
                ReDim CoverTitleCandidates(CandidateNum - 1)
            End If
            For i = 0 To UBound(CoverTitleCandidates)
                CoverTitleCandidates(i) = ChangeRichTextFormat(GetstrTextNew(k))
            Next i
            CandidateNum = CInt(Val(strXData(k)))
            k = k + 1
            If CandidateNum > 0 Then
                ReDim CoverItemCandidates(CandidateNum - 1)
            End If
            For i = 0 To UBound(CoverItemCandidates)
                CoverItemCandidates(i) = ChangeRichTextFormat(GetstrTextNew(k))
            Next i
            For i = 0 To 9
                CoverItemIndex(i) = CInt(Val(strXData(k + i)))
            Next i
            k = k + 10

            If VerName.ToLower >= "ProVer2.05.14".ToLower Then
                For i = 0 To 9
                    CoverContents(i) = ChangeRichTextFormat(GetstrTextNew(k))
                Next i
            Else
                For i = 0 To 9
                    CoverContents(i) = strXData(k + i)
                Next i
                k = k + 10
            End If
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
            FlagCoverPrintOrientation = CInt(Val(strXData(k + 18)))

            k = k + 19

            CheckCoverVar()

            ReDim tmPageInfo(m_TotalpageNum)

            For i = 0 To m_TotalpageNum
                With tmPageInfo(i)
                    .tmLayoutStyle = CInt(Val(strXData(k)))
                    .tmSelectedPicSheetNum = CInt(Val(strXData(k + 1)))
                    .tmFlagSelectedPaper = CInt(Val(strXData(k + 2))) : k = k + 3
                End With
            Next i

            '追加　2.07↓
            m_FlagStepByStepInput = CBool(strXData(k)) : k = k + 1
            '2.07↑


            ReadObjectInfo(0, k, VerName)
            m_MaxMamezuNum = CInt(Val(strXData(k))) : k = k + 1
            For i = 1 To iPage
                MamezuPicArray(i) = GetstrTextNew(k)
            Next i
            For i = 1 To iPage
                MamezuShowArray(i) = CBool(strXData(k + i - 1))
            Next
            k = k + iPage
            For i = 1 To iPage
                MamezuSizeArray(i) = CType(CInt(Val(strXData(k + i - 1))), cAlbumMamezuArray.EnumMamezuSize)
            Next
            k = k + iPage
            m_OptPicInfoIndex = CInt(Val(strXData(k))) : k = k + 1
            m_OptInsertTargetIndex = CInt(Val(strXData(k))) : k = k + 1
            m_SATUEIBIFormatIndex = CInt(Val(strXData(k))) : k = k + 1
            m_CheckPrefixIndex = CInt(Val(strXData(k))) : k = k + 1
            m_strPrefix = strXData(k) : k = k + 1

            m_SATUEIBIArrangeIndex = CType(CInt(Val(strXData(k))), cAlbumObjectDraw.SATUEIBIArrange) : k = k + 1
            m_strFormat = strXData(k) : k = k + 1

            m_AlphaBlend = CSng(Val(strXData(k))) : k = k + 1

            SetOldVersionSATUEIBIArrangeIndex(VerName)

            '追加2.14
            If VerName.ToLower >= "ProVer2.03.18".ToLower Then
                ' The five user-paper lines are read only for paper size 4 in files from
                ' ProVer2.03.18. Otherwise no lines are consumed and the names are cleared.
                If m_FlagPaperSize = 4 Then
                    m_UserPaperName = strXData(k) : k = k + 1
                    mUserTate = CSng(Val(strXData(k))) : k = k + 1
                    mUserYoko = CSng(Val(strXData(k))) : k = k + 1
                    tmPrintDriveName = strXData(k) : k = k + 1
                    strSubpath = strXData(k) : k = k + 1

                    If IsPrinterValid(tmPrintDriveName) = True Then
                        cPrinterSetting.PrinterDeviceName = tmPrintDriveName
                    End If
                    If IsPrinterValid(strSubpath) = True Then
                        '2.08.05追加
                        UserPaperPrinterDeviceName = strSubpath
                    Else
                        UserPaperPrinterDeviceName = String.Empty
                    End If
                    m_DefaultUserPaperName = m_UserPaperName
                Else
                    UserPaperPrinterDeviceName = String.Empty
                    m_UserPaperName = String.Empty
                    m_DefaultUserPaperName = String.Empty
                End If
            Else
                UserPaperPrinterDeviceName = String.Empty
                m_UserPaperName = String.Empty
                m_DefaultUserPaperName = String.Empty
            End If


            If VerName.ToLower >= "ProVer2.05.20".ToLower Then
                m_FlagCommentAlign = CBool(strXData(k))
                m_PageNumFormat = strXData(k + 1)
                m_PageStartNum = CInt(Val(strXData(k + 2))) : k = k + 3
            End If

            ReadObjectInfo(1, k, VerName)


            If VerName.ToLower >= "ProVer2.05.30".ToLower Then
                If VerName.ToLower >= "ProVer2.05.31".ToLower Then
                    ' VEI now holds the size-rate record count, not a margin count.
                    VEI = CInt(Val(strXData(k))) : k = k + 1
                Else
                    VEI = iPage
                End If

                For VEII = 1 To VEI
                    m_PicSizeRates(VEII) = CType((CInt(Val(strXData(k)))), cPicSizeRate.EnumPicSizeRate)

                    m_PicAlignH(VEII) = CType(CInt(Val(strXData(k + 1))), mObjectCommon.nAlignH)
                    m_PicAlignV(VEII) = CType(CInt(Val(strXData(k + 2))), mObjectCommon.nAlignV)
                    k = k + 3
                Next VEII
            End If


            Call MakeAlbumPicThumbNail(tmpAlbumFolderPath, iPage)

            ' SetLayoutSettingData reads from k after the size-rate records, and
            ' SetForOlderVersion runs once it returns.
            Call SetLayoutSettingData(VerName, k, False)
            Call SetForOlderVersion()

            ' The folder path is set again with a trailing separator. The thumbnail step above
            ' received the path exactly as passed in.
            m_AlbumDataFolderPath = tmpAlbumFolderPath
            If m_AlbumDataFolderPath.Substring(m_AlbumDataFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
                m_AlbumDataFolderPath += m_strPathSeparatorChar
            End If

            ' OpenSubProc runs only after every field above has been read without error.
            If CP = True Then
                'ヘッダー、フッターを分離するFF2
                frmAlbum.OpenSubProc()

            End If

            Return 1


        Catch

            ' Any failure after the file has loaded ends here. Globals assigned before the failing
            ' line keep their new values.
            m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            m_intErrorNo = ErrorFaultNO.AnyReason
            MessageBeep(48)
            frmErrorDialog.ShowDialog()
            Application.DoEvents()
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' 表紙の各設定値が範囲内かどうかをチェックし、範囲外なら既定値に戻す
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CheckCoverVar()

        ' Only the upper bound is checked; negative indexes are left as read. Each out-of-range
        ' value falls back to its own default.
        If CoverOuterLineIndex > 1 Then
            ' An outline index of 2 or more becomes 0, while the outline bold index falls back to
            ' 1.
            CoverOuterLineIndex = 0
        End If

        If CoverOuterLineBoldIndex > 1 Then
            CoverOuterLineBoldIndex = 1
        End If

        ' The font-name limit follows the current FontNameArray, so an index beyond its upper
        ' bound falls back to entry 2.
        If CoverTitleFontNameIndex > cDrawPicture.GetUbound(FontNameArray, 0) Then
            CoverTitleFontNameIndex = 2
        End If
        ' Example: a stored title font size index of 30 becomes 17. Item and contents sizes above
        ' 24 become 6 instead.
        If CoverTitleFontSizeIndex > 24 Then
            CoverTitleFontSizeIndex = 17
        End If
        If CoverTitleFontBoldIndex > 1 Then
            CoverTitleFontBoldIndex = 1
        End If
        If CoverTitleUnderLineIndex > 1 Then
            CoverTitleUnderLineIndex = 1
        End If

        If CoverItemFontNameIndex > cDrawPicture.GetUbound(FontNameArray, 0) Then
            CoverItemFontNameIndex = 2
        End If
        If CoverItemFontSizeIndex > 24 Then
            CoverItemFontSizeIndex = 6
        End If
        If CoverItemFontBoldIndex > 1 Then
            CoverItemFontBoldIndex = 1
        End If
        ' An item alignment above 3 is clamped to 3, while a contents alignment above 2 is reset
        ' to 0.
        If CoverItemAlignIndex > 3 Then
            CoverItemAlignIndex = 3
        End If
        ' An item width index above 4 becomes 2, and a contents width above 7 becomes 5.
        If CoverItemWidthIndex > 4 Then
            CoverItemWidthIndex = 2
        End If
        If CoverItemUnderLineIndex > 1 Then
            CoverItemUnderLineIndex = 1
        End If

        If CoverContentsFontNameIndex > cDrawPicture.GetUbound(FontNameArray, 0) Then
            CoverContentsFontNameIndex = 2
        End If
        If CoverContentsFontSizeIndex > 24 Then
            CoverContentsFontSizeIndex = 6
        End If
        If CoverContentsFontBoldIndex > 1 Then
            CoverContentsFontBoldIndex = 1
        End If
        If CoverContentsAlignIndex > 2 Then
            CoverContentsAlignIndex = 0
        End If
        If CoverContentsUnderLineIndex > 1 Then
            CoverContentsUnderLineIndex = 0
        End If
        If CoverContentsWidthIndex > 7 Then
            CoverContentsWidthIndex = 5
        End If

        If FlagCoverPrintOrientation > 1 Then
            FlagCoverPrintOrientation = 0
        End If

    End Sub


    ''' <summary>
    ''' アルバムファイルオープンVer.0.5用のFile情報を読み込む
    ''' ヘッダー・フッターを分離する前のデータを整合性を保ちながら、そのときの仕様に合わせる
    ''' </summary>
    ''' <param name="tmpAlbumPath">File全パス</param>
    ''' <param name="tmpAlbumFolderPath">フォルダ名を含まないFolderパス</param>
    ''' <param name="CP">plan1から呼ばれているかどうか</param>
    ''' <remarks></remarks>
    Public Function OpenVersionFifthFileSeparatorChange(ByVal VerName As String, ByVal tmpAlbumPath As String, _
            ByVal tmpAlbumFolderPath As String, ByVal CP As Boolean) As Integer

        ' Reads the oldest layout, whose versions are named "VerX.YY". These files have no
        ' separate rich-text conversion, fixed counts of four margins and four page-number values,
        ' and one word column. Returns 1 on success and 0 after the error dialog.
        Dim i As Integer, MaxPicNum As Integer, k As Integer, FileNo As Integer
        Dim iPages As Integer, VEI As Integer, VEII As Integer
        Dim CandidateNum As Integer

        m_AlbumDataFolderPath = tmpAlbumFolderPath

        ' The buffer grows the same way as in the other readers: 8500 slots first, then one more
        ' for each line past 8500.
        MaxPicNum = 8500
        ReDim strXData(MaxPicNum)
        Try
            FileNo = FreeFile()
            FileOpen(FileNo, tmpAlbumPath, OpenMode.Input)
            i = 1
            Do While EOF(FileNo) = False
                If i > 8500 Then
                    MaxPicNum = MaxPicNum + 1
                    ReDim Preserve strXData(MaxPicNum)
                End If
                strXData(i) = LineInput(FileNo)
                i = i + 1
            Loop
            '2.9  1,000→8,500
            FileClose(FileNo)

        Catch
            FileClose(FileNo)
            m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            m_intErrorNo = ErrorFaultNO.DataReadFault
            MessageBeep(48)
            frmErrorDialog.ShowDialog()
            Application.DoEvents()
            Return 0
        End Try

        Try
            i = 2

            FlagTYArray = CBool(strXData(i + 1))
            m_MaxPicNum = CInt(Val(strXData(i + 2)))
            LastPicNum = CInt(Val(strXData(i + 3)))
            m_TotalpageNum = CInt(Val(strXData(i + 4)))
            m_FlagPaperSize = CInt(Val(strXData(i + 5)))
            iPages = CInt(Val(strXData(i + 6)))
            If VerName.ToLower >= "Ver2.37".ToLower Then
                LayoutStyle = CInt(Val(strXData(i + 7)))
                m_SelectedTabNum = LayoutStyle - 1
                k = i + 8
            Else
                k = i + 7
            End If

            ReDim PicArray(iPages)
            ReDim TitleArray(iPages)
            ReDim RTFTitleArray(iPages)
            ReDim CommentArray(iPages)

            ReDim HeaderArray(m_TotalpageNum)
            ReDim FooterArray(m_TotalpageNum)
            ReDim RTFHeaderArray(m_TotalpageNum)
            ReDim RTFFooterArray(m_TotalpageNum)
            '2.08追加
            ReDim RTFCommentArray(iPages)
            ' The RTF arrays are set to empty first so that every element holds a string before
            ' the blocks are read.
            For i = 1 To iPages
                '2.08追加
                RTFTitleArray(i) = String.Empty
                RTFCommentArray(i) = String.Empty
            Next i
            For i = 1 To m_TotalpageNum
                '2.08追加
                RTFHeaderArray(i) = String.Empty
                RTFFooterArray(i) = String.Empty
            Next i

            'RTF文字列を通常文字列として変数に読み込む
            For i = 1 To iPages
                ' The same nine block groups as in the later layouts are read. Here the RTF blocks
                ' are stored as they are and are not turned into plain text.
                PicArray(i) = GetstrTextNew(k)
            Next i
            For i = 1 To iPages
                TitleArray(i) = GetstrTextNew(k)
            Next i
            For i = 1 To iPages
                RTFTitleArray(i) = GetstrTextNew(k)
            Next i
            For i = 1 To iPages
                CommentArray(i) = GetstrTextNew(k)
            Next i
            For i = 1 To iPages
                RTFCommentArray(i) = GetstrTextNew(k)
            Next i
            For i = 1 To m_TotalpageNum
                HeaderArray(i) = GetstrTextNew(k)
            Next i
            For i = 1 To m_TotalpageNum
                RTFHeaderArray(i) = GetstrTextNew(k)
            Next i
            For i = 1 To m_TotalpageNum
                FooterArray(i) = GetstrTextNew(k)
            Next i
            For i = 1 To m_TotalpageNum
                RTFFooterArray(i) = GetstrTextNew(k)
            Next i


            m_SelectedPicSheetNum = CInt(Val(strXData(k)))
            m_FlagSelectedPaper = CInt(Val(strXData(k + 1))) : k = k + 2

            ' Margins and page-number values take four lines each in this layout, whatever the
            ' version name.
            For i = 0 To 3
                Lmargin(i) = CInt(Val(strXData(k + i)))
            Next i
            k = k + 4
            For i = 0 To 3
                Rmargin(i) = CInt(Val(strXData(k + i)))
            Next i
            k = k + 4
            For i = 0 To 3
                Umargin(i) = CInt(Val(strXData(k + i)))
            Next i
            k = k + 4
            For i = 0 To 3
                Dmargin(i) = CInt(Val(strXData(k + i)))
            Next i

            'ページ番号
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagShowNumber = CBool(strXData(k + i))
            Next i
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagTBSelect = CBool(strXData(k + i))
            Next i
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmFlagPosition = CInt(Val(strXData(k + i)))
            Next i
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmTBSpace = CSng(Val(strXData(k + i)))
            Next i
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmLRSpace = CInt(Val(strXData(k + i)))
            Next i
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmNumFontName = CInt(Val(strXData(k + i)))
            Next i
            k = k + 4
            For i = 0 To 3
                tmNumberInfomation(i).tmNumFontSize = CInt(Val(strXData(k + i)))
            Next i

            k = k + 4


            OptWH = CBool(strXData(k))
            m_FlagKeisenShow = CBool(strXData(k + 1))
            m_FlagYohakuShow = CBool(strXData(k + 2)) : k = k + 3

            '2.11.35
            m_TitleShowOneSelect = CType(CInt(Val(strXData(k))), EnumShowSelect)
            m_CommentShowMultiSelect = CInt(Val(strXData(k + 1)))
            m_FileExtention = CInt(Val(strXData(k + 2)))
            m_PicNumFormat = CInt(Val(strXData(k + 3)))
            k = k + 4
            ' The number-format and date-prefix blocks are kept without ChangeRichTextFormat in
            ' this layout.
            m_strPicNumFormatLeft = GetstrTextNew(k)
            m_strPicNumFormatRight = GetstrTextNew(k)
            m_PicStartNum = CInt(Val(strXData(k)))
            m_PictureDateFormat = CInt(Val(strXData(k + 1)))
            m_FlagDatePrefix = CBool(strXData(k + 2)) : k = k + 3
            m_strDatePrefix = GetstrTextNew(k)
            'VerEleventhFileで追加↓ 
            m_FlagShowNumber = CBool(strXData(k))
            m_FlagTBSelect = CBool(strXData(k + 1))
            m_FlagPosition = CInt(Val(strXData(k + 2)))
            m_TBSpace = CSng(Val(strXData(k + 3)))
            m_LRSpace = CInt(Val(strXData(k + 4)))
            m_NumFontName = CInt(Val(strXData(k + 5)))
            m_NumFontSize = CInt(Val(strXData(k + 6)))
            k = k + 7
            ' Only column 0 of RegWordArray is stored here, with 10 entries.
            VEII = 10
            For VEI = 0 To VEII - 1
                RegWordArray(VEI + 1, 0) = GetstrTextNew(k)
            Next VEI
            m_FlagPageFolder = CBool(strXData(k))
            m_FlagPageRoll = CBool(strXData(k + 1))
            m_FlagShowCover = CBool(strXData(k + 2))
            ' The layout is stored as a number here, not as a member name.
            LayoutType = CType((CInt(Val(strXData(k + 3)))), LayoutPage) : k = k + 4

            CoverTitleIndex = CInt(Val(strXData(k))) : k = k + 1
            For i = 0 To 9
                FlagCoverShowCheck(i) = CBool(strXData(k + i))
            Next i
            k = k + 10
            CandidateNum = CInt(Val(strXData(k)))
            k = k + 1
            ' A count of 0 gives an empty array with upper bound −1, so no blocks are read.
            ReDim CoverTitleCandidates(CandidateNum - 1)
            For i = 0 To UBound(CoverTitleCandidates)
                CoverTitleCandidates(i) = GetstrTextNew(k)
            Next i
            CandidateNum = CInt(Val(strXData(k)))
            k = k + 1
            ReDim CoverItemCandidates(CandidateNum - 1)
            For i = 0 To UBound(CoverItemCandidates)
                CoverItemCandidates(i) = GetstrTextNew(k)
            Next i
            For i = 0 To 9
                CoverItemIndex(i) = CInt(Val(strXData(k + i)))
            Next i
            k = k + 10

            ' From Ver2.31 the cover contents are separator-ended blocks. Earlier files hold ten
            ' single lines.
            If VerName.ToLower >= "Ver2.31".ToLower Then
                For i = 0 To 9
                    CoverContents(i) = GetstrTextNew(k)
                Next i
            Else
                For i = 0 To 9
                    CoverContents(i) = strXData(k + i)
                Next i
                k = k + 10
            End If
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
            FlagCoverPrintOrientation = CInt(Val(strXData(k + 18)))

            k = k + 19

            ' The comment-alignment flag exists only from Ver2.34.
            If VerName.ToLower >= "Ver2.34".ToLower Then
                m_FlagCommentAlign = CBool(strXData(k))
                k = k + 1
            End If

            ReDim tmPageInfo(m_TotalpageNum)

            ' These files have no per-page records, so every page copies the layout built from the
            ' global selection in element 0.
            With tmPageInfo(0)
                .tmLayoutStyle = m_SelectedTabNum
                .tmSelectedPicSheetNum = m_SelectedPicSheetNum
                .tmFlagSelectedPaper = m_FlagSelectedPaper
            End With
            For i = 1 To m_TotalpageNum
                tmPageInfo(i) = tmPageInfo(0)
            Next i

            '2.08.07追加
            FlagCoverPrintOrientation = GetDefaultFlagTY()

            ' Album objects are reset to the picture count before thumbnails and layout settings
            ' are built.
            ResetAlbumTotalObject(iPages)
            Call MakeAlbumPicThumbNail(tmpAlbumFolderPath, iPages)

            ' This layout has its own layout-settings reader, which continues from k after the
            ' comment-alignment flag when that flag is present.
            SetLayoutSettingDataOldest(VerName, k)

            Call SetForOlderVersion()

            m_AlbumDataFolderPath = tmpAlbumFolderPath
            If m_AlbumDataFolderPath.Substring(m_AlbumDataFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
                m_AlbumDataFolderPath += m_strPathSeparatorChar
            End If

            If CP = True Then
                'ヘッダー、フッターを分離するFF2
                frmAlbum.OpenSubProc()
            End If

            Return 1

        Catch

            ' This is reached when the file loaded but a field failed to convert, so the dialog
            ' reports AnyReason rather than a read fault.
            m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            m_intErrorNo = ErrorFaultNO.AnyReason
            MessageBeep(48)
            frmErrorDialog.ShowDialog()
            Application.DoEvents()
            Return 0
        End Try

    End Function

End Module
