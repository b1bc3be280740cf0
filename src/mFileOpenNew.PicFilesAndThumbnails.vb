' Restores album picture files from a recovery location and builds the per-picture thumbnail
' bitmaps for the album view. Recovery copies a picture into the album folder with a silent shell
' copy and then renames it. The source folder comes either from the manual recovery folder or from
' the folder of the original-path info file. For the manual case, Directory searches subfolders
' recursively and leaves its result in emFlagFound and emstrSubFolderPath, which SearchDirectory
' returns. A Shift-JIS ledger file fills m_AlbumPicInfo with name and original-path pairs for
' GetPicOrgFilePath to look up, and thumbnails come from Catalog.phm when it fits the album or are
' rebuilt when it does not.
Option Strict Off
Option Explicit On

Imports IxvoRia.cAPIFunctions
Imports System.IO
Imports System.Runtime.InteropServices

Partial Module mFileOpenNew

    ''' <summary>
    ''' Looks for strFileName inside the cAlbumMamezuArray.MamezuFolder subfolder of each directory
    ''' under the folder returned by GetParentFolderPath, in GetDirectories order. Returns the full
    ''' path of the first match, or an empty string when no such subfolder holds the file or the
    ''' search folder has no subdirectories.
    ''' </summary>
    Private Function GetPseudAlbumMamezuPicFolderPath( _
    ByVal tmpAlbumFolderPath As String, ByVal strFileName As String) As String

        Dim i As Integer
        Dim tmpFolderPath As String
        Dim arrTemp() As String

        tmpFolderPath = GetParentFolderPath(tmpAlbumFolderPath)

        arrTemp = System.IO.Directory.GetDirectories(tmpFolderPath, "*", SearchOption.TopDirectoryOnly)

        For i = 0 To GetUbound(arrTemp, 0)
            If arrTemp(i).Substring(arrTemp(i).Length - 1, 1) <> m_strPathSeparatorChar Then
                arrTemp(i) = arrTemp(i) & m_strPathSeparatorChar
            End If

            tmpAlbumFolderPath = arrTemp(i) & m_strPathSeparatorChar & cAlbumMamezuArray.MamezuFolder

            If My.Computer.FileSystem.DirectoryExists(tmpAlbumFolderPath) Then
                ' A trailing separator lets the file name be appended directly for the existence
                ' check and the returned path.
                If tmpAlbumFolderPath.Substring(tmpAlbumFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
                    tmpAlbumFolderPath = tmpAlbumFolderPath & m_strPathSeparatorChar
                End If
                If My.Computer.FileSystem.FileExists(tmpAlbumFolderPath & strFileName) Then
                    GetPseudAlbumMamezuPicFolderPath = tmpAlbumFolderPath & strFileName
                    Exit Function
                End If
            End If
        Next i

        GetPseudAlbumMamezuPicFolderPath = String.Empty

    End Function
    ''' <summary>
    ''' Copies strSrcFileName from the recovery source into strDestFolderPath with SHFileOperation,
    ''' then renames the copy to strDestFileName, replacing any file already there. Success at each
    ''' stage is judged by checking that the expected file exists afterwards, not by the shell's
    ''' return value. The result is mm_FileMissing when the subfolder search finds nothing,
    ''' mm_CopyFailure, mm_RenameFailure, mm_Success, or mm_Error on any exception.
    ''' </summary>
    Private Function RecoveryCopyAndRename( _
    ByVal strDestFolderPath As String, _
    ByVal strSrcFileName As String, _
    ByVal strDestFileName As String) As EnumRecoveryResult

        Dim SH As SHFILEOPSTRUCT
        Dim strSrcFolderPath As String
        Dim strSrcPath As String
        Dim strDestFandFPath As String
        Dim strDestPath As String
        Dim fVal As Integer
        Dim osv As Version
        Dim swCopyAndRename As Boolean

        osv = System.Environment.OSVersion.Version

        ' swCopyAndRename decides only whether the copied file is later looked up by its trimmed
        ' name; it is turned off when the OS major version is 5 or lower.
        swCopyAndRename = True
        Try

            'Windows Vista より前のOSの場合
            If osv.Major <= 5 Then
                swCopyAndRename = False
            End If

            ' With subfolder search on, the source stays m_PicRecoveryFolderPath unless the file
            ' is missing there, in which case another folder is looked for.
            If m_RetPicRecoveryOption = EnumPicRecoveryOption.mm_ManualRecovery Then ' 画像ファイル単位のリカバリの場合

                strSrcFolderPath = m_PicRecoveryFolderPath

                If m_FlagIncludeSubFolder Then  'サブフォルダを検索する場合

                    If Not My.Computer.FileSystem.FileExists(strSrcFolderPath & strSrcFileName) Then

                        strDestPath = m_PicRecoverySubFolderPath
                        m_PicRecoverySubFolderPath = String.Empty

                        ' m_PicRecoverySubFolderPath was cleared just above, so a remembered
                        ' subfolder serves as a hint for one call only. A non-empty hint gets a
                        ' trailing separator.
                        If (strDestPath <> vbNullString) And (strDestPath.Length >= 1) Then

                            If strDestPath.Substring(strDestPath.Length - 1, 1) <> m_strPathSeparatorChar Then
                                strDestPath = strDestPath & m_strPathSeparatorChar
                            End If

                        End If

                        ' The hinted folder is tried first. If the file is not there, or there is
                        ' no hint, SearchDirectory supplies the folder, and an empty result ends
                        ' the call with mm_FileMissing.
                        If strDestPath <> vbNullString Then

                            'その場所に該当するファイルが存在する場合
                            If My.Computer.FileSystem.FileExists(strDestPath & strSrcFileName) Then
                                strSrcFolderPath = strDestPath
                            Else
                                'サブフォルダ検索・・・その場所に存在しない場合
                                strDestPath = SearchDirectory(strSrcFolderPath, strSrcFileName)
                                If strDestPath <> vbNullString Then
                                    strSrcFolderPath = strDestPath
                                Else
                                    RecoveryCopyAndRename = EnumRecoveryResult.mm_FileMissing
                                    Exit Function
                                End If

                            End If
                        Else

                            'サブフォルダ検索・・・その場所に存在しない場合
                            strDestPath = SearchDirectory(strSrcFolderPath, strSrcFileName)
                            If strDestPath <> vbNullString Then
                                strSrcFolderPath = strDestPath
                            Else
                                RecoveryCopyAndRename = EnumRecoveryResult.mm_FileMissing
                                Exit Function
                            End If

                        End If

                    End If

                End If

            Else    'アルバム単位のリカバリの場合

                strSrcFolderPath = Path.GetDirectoryName(m_OrgPathInfoFilePath)

            End If

            ' 4 + 1024 = 1028 keeps the shell from showing progress or error dialogs, so the
            ' existence checks below are the only failure signal.
            fVal = 4                    'FOF_SILENT
            fVal = (fVal + 1024)        'FOF_NOERRORUI

            If strSrcFolderPath.Substring(strSrcFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
                strSrcFolderPath = strSrcFolderPath & m_strPathSeparatorChar
            End If

            ' pTo takes the destination folder without its trailing separator. Both path fields
            ' end with two null characters because SHFileOperation reads them as null-separated
            ' lists.
            If strDestFolderPath.Substring(strDestFolderPath.Length - 1) = m_strPathSeparatorChar Then
                strDestPath = strDestFolderPath.Substring(0, strDestFolderPath.Length - 1)
            Else
                strDestPath = strDestFolderPath
            End If

            ' The album window is the owner of any shell operation, and the same structure with
            ' these flags is reused for the rename.
            SH.hwnd = cAlbum1.GetAlbumHandle
            SH.wFunc = FO_COPY          'コピー 
            SH.pTo = strDestPath
            SH.fFlags = CType(fVal, Short)
            SH.wFunc = FO_COPY          'コピー 

            strSrcPath = strSrcFolderPath & strSrcFileName & vbNullChar & vbNullChar
            SH.pFrom = strSrcPath

            SH.pTo = strDestPath & vbNullChar & vbNullChar

            fVal = SHFileOperation(SH)

            ' The copy counts as done only if a file with the source name now exists in the
            ' destination folder.
            If My.Computer.FileSystem.FileExists(strDestPath & m_strPathSeparatorChar & strSrcFileName) Then


            Else

                RecoveryCopyAndRename = EnumRecoveryResult.mm_CopyFailure
                Exit Function

            End If

            'リネーム
            If strDestFolderPath.Substring(strDestFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
                strDestFolderPath = strDestFolderPath & m_strPathSeparatorChar
            End If

            ' On later OS versions the copied file is looked up under the trimmed name. For
            ' example, " a.jpg" is looked up as "a.jpg"; on major version 5 or lower it is looked
            ' up with the leading space.
            If swCopyAndRename = False Then
                strDestFandFPath = strDestFolderPath & strSrcFileName
            Else
                strDestFandFPath = strDestFolderPath & strSrcFileName.Trim
            End If

            Try
                '読みとり専用を解除
                Dim fileAttr As FileAttributes = File.GetAttributes(strDestFandFPath)
                ' The read-only bit is cleared so the rename can proceed. Any error here, such as
                ' the file not being found under the chosen name, is ignored and the rename is
                ' still attempted.
                If (fileAttr And FileAttributes.ReadOnly) <> 0 Then
                    File.SetAttributes(strDestFandFPath, fileAttr And (Not FileAttributes.ReadOnly))
                End If
            Catch
            End Try

            ' From here strSrcPath holds the final target path, which is the rename destination.
            SH.wFunc = FO_RENAME
            strSrcPath = strDestFolderPath & strDestFileName

            ' An existing file at the target is deleted first so the rename does not collide with
            ' it.
            If File.Exists(strSrcPath) Then
                My.Computer.FileSystem.DeleteFile(strSrcPath)
            End If

            SH.pFrom = strDestFandFPath & vbNullChar & vbNullChar

            SH.pTo = strSrcPath & vbNullChar & vbNullChar

            fVal = SHFileOperation(SH)

            ' Only the existence of the target decides between mm_Success and mm_RenameFailure.
            If My.Computer.FileSystem.FileExists(strSrcPath) Then

                RecoveryCopyAndRename = EnumRecoveryResult.mm_Success

            Else

                RecoveryCopyAndRename = EnumRecoveryResult.mm_RenameFailure

            End If

        Catch

            ' Any exception from path handling, attribute calls or deletion maps to mm_Error.
            RecoveryCopyAndRename = EnumRecoveryResult.mm_Error

        End Try


    End Function
    ''' <summary>
    ''' Returns the module field emstrSubFolderPath, which Directory sets when it finds the picture.
    ''' Callers treat an empty result as not found.
    ''' </summary>
    Public Function SearchDirectory(ByVal tmpFolderPath As String, ByVal PicFileName As String) As String
        SearchDirectory = emstrSubFolderPath
    End Function
    ''' <summary>
    ''' strSubFolderPath is ByRef, so the caller's variable gains a trailing separator. Directory
    ''' relies on this to store emstrSubFolderPath in a form ready for appending a file name.
    ''' </summary>
    Private Function FileExists( _
    ByRef strSubFolderPath As String, _
    ByVal PicFileName As String _
    ) As Boolean

        If strSubFolderPath.Substring(strSubFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
            strSubFolderPath = strSubFolderPath & m_strPathSeparatorChar
        End If
        FileExists = My.Computer.FileSystem.FileExists(strSubFolderPath & PicFileName)

    End Function
    ''' <summary>
    ''' Searches depth-first under strFolderPath, which must end with a separator because "*.*" is
    ''' appended directly, for a subfolder that directly holds PicFileName. On a hit it sets
    ''' emFlagFound and emstrSubFolderPath. emFlagFound is never cleared here, so a True value left
    ''' from an earlier search ends the walk after the first recursive call.
    ''' </summary>
    Private Sub Directory( _
    ByVal strFolderPath As String, _
    ByVal PicFileName As String _
    )

        Dim rc As Integer
        Dim hDir As Integer
        Dim WFD As tagWIN32_FIND_DATA
        Dim SubFolderName As String
        Dim strSubFolderPath As String

        WFD = New tagWIN32_FIND_DATA
        strSubFolderPath = String.Empty

        hDir = FindFirstFile(strFolderPath & "*.*", WFD)

        ' FindFirstFile returns -1 when nothing matches, which fails this test, so no handle is
        ' closed in that case.
        If hDir > 0 Then
            Do
                ' DoEvents lets the UI run during long walks. A cancel sets m_FlagBreak, and each
                ' level of the recursion checks it on its next pass and stops.
                Application.DoEvents()
                If m_FlagBreak Then
                    m_Flag続行 = False
                    Exit Do
                End If
                ' Only directory entries are examined, and "." and ".." are excluded. Each
                ' subfolder is first checked for the file directly, then searched recursively
                ' unless it is hidden or a system folder.
                If (WFD.dwFileAttributes And vbDirectory) = vbDirectory Then
                    SubFolderName = GetStrFromBufferA(WFD.cFileName)
                    If (SubFolderName <> ".") And (SubFolderName <> "..") Then

                        strSubFolderPath = strFolderPath & SubFolderName
                        '2009.06.17
                        'サブフォルダー（1階層目）に該当するファイルが有るか
                        If FileExists(strSubFolderPath, PicFileName) Then

                            emFlagFound = True
                            emstrSubFolderPath = strSubFolderPath

                            ' Each level closes its own find handle before returning early, so
                            ' handles are released all the way up the recursion.
                            rc = FindClose(hDir)
                            Exit Sub

                        End If

                    End If
                    If ((WFD.dwFileAttributes And FILE_ATTRIBUTE_HIDDEN) <> FILE_ATTRIBUTE_HIDDEN) AndAlso ((WFD.dwFileAttributes And FILE_ATTRIBUTE_SYSTEM) <> FILE_ATTRIBUTE_SYSTEM) AndAlso ((SubFolderName <> ".") And (SubFolderName <> "..")) Then
                        Directory(strFolderPath & SubFolderName & m_strPathSeparatorChar, PicFileName)
                        If emFlagFound Then
                            rc = FindClose(hDir)
                            Exit Sub
                        End If
                    End If
                End If
                rc = FindNextFile(hDir, WFD)
            Loop While rc <> 0
            rc = FindClose(hDir)
        End If

    End Sub
    ''' <summary>
    ''' Returns False at the first entry from index 1 upward whose name and original path are both
    ''' non-empty. Index 0 is never examined, so an array with no entries from index 1 upward counts
    ''' as empty.
    ''' </summary>
    Private Function IsAlbumPicInfoEmpty() As Boolean

        Dim i As Integer

        For i = 1 To GetUbound(m_AlbumPicInfo, 0)
            If (m_AlbumPicInfo(i).PicName <> vbNullString) And (m_AlbumPicInfo(i).PicOrgFilePath <> vbNullString) Then
                IsAlbumPicInfoEmpty = False
                Exit Function
            End If
        Next
        IsAlbumPicInfoEmpty = True

    End Function
    Private Function GetstrData(ByVal strData() As String, ByRef k As Integer) As String

        Dim tmpString As String
        Dim i As Integer

        tmpString = String.Empty

        Try
            i = 0
            Do
                If i >= 1 Then
                    tmpString = tmpString & vbCrLf & strData(k + i)
                Else
                    tmpString = strData(k + i)
                End If
                i = i + 1
            Loop Until strData(k + i) = "###############"
            k = k + i + 1
            GetstrData = tmpString
        Catch
            ' When no separator follows before the array ends, the index error lands here. Setting
            ' k to the length then ends the caller's loop.
            GetstrData = String.Empty
            k = strData.Length
        End Try

    End Function

    Public Function ReadPicOrgFilePathInfo( _
    ByVal tmpFilePath As String, _
    ByVal VerName As String, _
    ByVal GroupName As String _
    ) As Boolean

        Dim CR As StreamReader
        Dim i As Integer
        Dim j As Integer
        Dim rStr() As String
        Dim RetArrayAttributeInfo() As String
        Dim Max As Integer
        Dim Chunk As Integer
        Dim tmpStr As String
        Dim k As Integer
        Dim VerNameTmp As String
        Dim GroupNameTmp As String
        Dim PicName As String
        Dim ii As Integer

        i = 0

        If My.Computer.FileSystem.FileExists(tmpFilePath) = False Then
            ReadPicOrgFilePathInfo = False
            Exit Function
        End If

        Try
            ' rStr starts with indices 0 to 1000. Once i passes 1000 it grows by one slot per
            ' line, so the 1002nd line triggers the first ReDim.
            Chunk = 1000
            Max = Chunk
            '一旦配列の数を決める
            ReDim rStr(Max)

            'ファイルをストリームリーダーで開く
            CR = New StreamReader(tmpFilePath, System.Text.Encoding.GetEncoding("shift_jis"))
            While (CR.Peek() > -1)
                If i > Chunk Then
                    Max = Max + 1
                    ReDim Preserve rStr(Max)
                End If
                rStr(i) = CR.ReadLine()
                i = i + 1
            End While
            CR.Close()
            CR = Nothing
        Catch
            If Not CR Is Nothing Then
                CR.Close()
                CR = Nothing
            End If
            ReadPicOrgFilePathInfo = False
            Exit Function
        End Try

        Try

            '一旦jはサイズが分かっているので配列の数を再定義する
            ReDim Preserve rStr(i - 1)

            ' rStr has been trimmed to the lines actually read. An empty file makes rStr(0) throw,
            ' which falls into the fallback below.
            tmpStr = String.Empty

            k = 0
            tmpStr = rStr(k)

            'タイトル部分の取得
            If tmpStr <> "デジカメアルバム台帳" Then
                ReadPicOrgFilePathInfo = False
                Exit Function
            End If
            k = k + 2

            'Veｒ部分の取得
            VerNameTmp = rStr(k)
            k = k + 2
            If VerNameTmp.ToLower <> VerName.ToLower Then
                ReadPicOrgFilePathInfo = False
                Exit Function
            End If

            'Group部分の取得
            GroupNameTmp = rStr(k)
            k = k + 2
            If GroupNameTmp.ToLower <> GroupName.ToLower Then
                ReadPicOrgFilePathInfo = False
                Exit Function
            End If
            i = 0

            ' Each block passes through ChangeRichTextFormat and is appended to
            ' RetArrayAttributeInfo. The loop runs at least once and stops when GetstrData pushes
            ' k past the last line.
            Do
                PicName = ChangeRichTextFormat(GetstrData(rStr, k))

                ReDim Preserve RetArrayAttributeInfo(i)
                RetArrayAttributeInfo(i) = PicName

                i = i + 1
            Loop Until k > GetUbound(rStr, 0)


            '配列の初期化
            k = 0

            ' Entry ii takes blocks 2(ii-1) and 2(ii-1)+1; for example, entry 3 takes blocks 4 and
            ' 5. An entry without a complete pair keeps its previous values.
            For ii = 1 To GetUbound(m_AlbumPicInfo, 0)

                If GetUbound(RetArrayAttributeInfo, 0) >= (k + 1) Then
                    m_AlbumPicInfo(ii).PicName = RetArrayAttributeInfo(k)
                    m_AlbumPicInfo(ii).PicOrgFilePath = RetArrayAttributeInfo(k + 1)
                End If
                k = k + 2

            Next ii

            ReadPicOrgFilePathInfo = True


        Catch

            '配列の初期化
            For ii = 1 To GetUbound(m_AlbumPicInfo, 0)

                ' After a parse failure, entries take their names from PicArray at the same index
                ' and an empty original path, so GetPicOrgFilePath returns nothing for them.
                If GetUbound(PicArray, 0) >= ii Then
                    m_AlbumPicInfo(ii).PicName = PicArray(ii)
                    m_AlbumPicInfo(ii).PicOrgFilePath = String.Empty
                End If
            Next ii

            ReadPicOrgFilePathInfo = False
        End Try
    End Function
    ''' <summary>
    ''' Finds the first entry from index 1 whose name matches PicFileName, ignoring case. It returns
    ''' the stored original path only if that file still exists, and an empty string otherwise.
    ''' </summary>
    Private Function GetPicOrgFilePath(ByVal PicFileName As String) As String

        Dim strPath As String
        Dim i As Integer

        strPath = String.Empty
        For i = 1 To GetUbound(m_AlbumPicInfo, 0)
            If m_AlbumPicInfo(i).PicName.ToLower = PicFileName.ToLower Then
                strPath = m_AlbumPicInfo(i).PicOrgFilePath
                Exit For
            End If
        Next i
        If strPath = vbNullString Then
            GetPicOrgFilePath = String.Empty
            Exit Function
        End If
        If My.Computer.FileSystem.FileExists(strPath) Then
            GetPicOrgFilePath = strPath
            Exit Function
        End If
        GetPicOrgFilePath = String.Empty

    End Function

    ''' <summary>
    ''' The presence of Catalog.phm in tmpAlbumFolderPath picks between loading cached thumbnails
    ''' and a full rebuild. tmpAlbumFolderPath must end with a separator because the file name is
    ''' appended directly.
    ''' </summary>
    Public Sub MakeAlbumPicThumbNail(ByVal tmpAlbumFolderPath As String, ByVal TotalKosu As Integer)


        Dim filePath As String
        Dim strFileName As String

        strFileName = "Catalog.phm"
        filePath = tmpAlbumFolderPath & strFileName

        If File.Exists(filePath) = True Then
            Call ReadAlbumThumbBitmap(TotalKosu, tmpAlbumFolderPath)
        Else
            Call MakeAlbumThumbNailWhenOpenFile()
        End If

    End Sub
    ''' <summary>
    ''' Draws one picture into a new 24-bit DIB section of thumbnail size, grey background first,
    ''' with the picture stretched by HALFTONE into the rectangle from frmAlbum.PicRect. Returns the
    ''' DIB handle, which the caller keeps. It returns 0 when DrawPic fails, yields no bitmap, or
    ''' CreateDIBSection fails.
    ''' </summary>
    Public Function MakeAlbumThumbNail(ByVal strFileName As String) As Integer

        Dim retHandle As Integer
        Dim DestWidth As Integer
        Dim DestHeight As Integer
        Dim TmpHandle As Integer
        Dim bmpEx As cPublicVar.BitmapEx
        Dim SrcWidth As Integer
        Dim SrcHeight As Integer
        Dim HANDAlbumImage As Integer
        Dim Ctl1Handle As Integer
        Dim MemDC1 As Integer
        Dim MamezuAreaBrushHandle As Integer
        Dim strFilePath As String
        Dim ImgRect As RECTEx
        Dim Left As Integer
        Dim Top As Integer
        Dim BmpWidth As Integer
        Dim BmpHeight As Integer
        Dim TmpMemDC As Integer
        Dim At1 As cPublicVar.BITMAPINFO
        Dim HandArea1 As Integer
        Dim ArrayBuffer As Integer
        Dim PrevBuf As Integer
        Dim PrevBrush As Integer
        Dim retInteger As Integer
        Dim retBlt As Integer
        Dim CompressionMode As Integer
        Dim Height As Integer
        Dim Width As Integer
        Dim GraObj As Graphics = frmAlbum.CreateGraphics()

        Dim TotalKosu As Integer

        TotalKosu = cPageAttribute.GetTotalKosu(m_TotalpageNum)

        CompressionMode = HALFTONE
        At1 = New cPublicVar.BITMAPINFO
        Try
            At1.Initialize()

            ' biSize must hold the header's size, and the positive height makes the DIB bottom-up.
            ' BI_RGB means uncompressed pixels.
            At1.bmiHeader.biSize = Marshal.SizeOf(At1.bmiHeader)
            At1.bmiHeader.biBitCount = 24
            At1.bmiHeader.biHeight = cAlbum1.ThumbNailHeight
            At1.bmiHeader.biWidth = cAlbum1.ThumbNailWidth
            At1.bmiHeader.biPlanes = 1
            At1.bmiHeader.biCompression = BI_RGB


            ' The form's device context is the template for both memory DCs and for the DIB. It is
            ' released on both the normal and the exception path.
            Ctl1Handle = CType(GraObj.GetHdc, Integer)

            retInteger = DrawPic(m_AlbumDataFolderPath & strFileName, TmpHandle, _
            cAlbum1.ThumbNailWidth, cAlbum1.ThumbNailHeight, False, Height, Width)

            If retInteger = 0 Then
                If TmpHandle <> 0 Then
                    MemDC1 = CreateCompatibleDC(Ctl1Handle)
                    ' The previous selection is saved so each memory DC can be restored before it
                    ' is deleted, letting the bitmaps be deleted or returned.
                    PrevBuf = SelectObject(MemDC1, TmpHandle)

                    'ビットマップ
                    Call GetBitmapObject(TmpHandle, Marshal.SizeOf(GetType(cPublicVar.BitmapEx)), bmpEx)
                    SrcWidth = bmpEx.bmWidth
                    SrcHeight = bmpEx.bmHeight

                    ' Left, BmpWidth, Top and BmpHeight go to PicRect and are then used as the
                    ' StretchBlt destination rectangle inside the thumbnail.
                    frmAlbum.PicRect(Left, BmpWidth, Top, BmpHeight, SrcWidth, SrcHeight, cAlbum1.ThumbNailHeight, cAlbum1.ThumbNailWidth)

                    'Bmpを作成する
                    HANDAlbumImage = CreateDIBSection(Ctl1Handle, At1, DIB_RGB_COLORS, ArrayBuffer, 0, 0)
                    If HANDAlbumImage <> 0 Then

                        TmpMemDC = CreateCompatibleDC(Ctl1Handle)
                        HandArea1 = SelectObject(TmpMemDC, HANDAlbumImage)

                        Call SetRect(ImgRect, 0, 0, cAlbum1.ThumbNailWidth, cAlbum1.ThumbNailHeight)
                        ' The whole thumbnail is filled with RGB(224, 224, 224) first, so any area
                        ' StretchBlt does not cover stays light grey.
                        MamezuAreaBrushHandle = CreateSolidBrush(RGB(224, 224, 224))
                        PrevBrush = SelectObject(TmpMemDC, MamezuAreaBrushHandle)
                        Call FillRect(TmpMemDC, ImgRect, MamezuAreaBrushHandle)
                        Call SelectObject(TmpMemDC, PrevBrush)
                        Call DeleteObject(MamezuAreaBrushHandle)

                        ' GDI requires resetting the brush origin after choosing HALFTONE
                        ' stretching.
                        Call SetStretchBltMode(TmpMemDC, CompressionMode)
                        Call SetBrushOrgEx(TmpMemDC, 0, 0, 0)
                        retBlt = StretchBlt(TmpMemDC, Left, Top, BmpWidth, BmpHeight, _
                        MemDC1, 0, 0, SrcWidth, SrcHeight, SRCCOPY)

                        ' The DIB is deselected before its DC is deleted so it outlives the DC and
                        ' can be returned. The decoded source bitmap is deleted below because it
                        ' was only an intermediate.
                        Call SelectObject(TmpMemDC, HandArea1)
                        Call DeleteDC(TmpMemDC)
                    End If

                    Call SelectObject(MemDC1, PrevBuf)
                    Call DeleteDC(MemDC1)
                    Call DeleteObject(TmpHandle)

                Else
                    HANDAlbumImage = 0

                End If
            Else
                HANDAlbumImage = 0
            End If

            'デバイスコンテキストハンドルを開放する
            If Ctl1Handle <> 0 Then
                GraObj.ReleaseHdc(CType(Ctl1Handle, IntPtr))
                Ctl1Handle = 0
            End If
            GraObj.Dispose()
            MakeAlbumThumbNail = HANDAlbumImage

        Catch ex As Exception

            'デバイスコンテキストハンドルを開放する
            If Ctl1Handle <> 0 Then
                GraObj.ReleaseHdc(CType(Ctl1Handle, IntPtr))
            End If
            GraObj.Dispose()
            ' After an exception, the result is whatever HANDAlbumImage held at that point, either
            ' 0 or a DIB that was already created.
            MakeAlbumThumbNail = HANDAlbumImage

        End Try

    End Function
    ''' <summary>
    ''' Fills m_AlbumThumbBitmap from index 1 to TotalKosu using the catalog. The catalog is deleted
    ''' and every thumbnail rebuilt when the picture count is off by more than 10, the stored height
    ''' differs, the file is missing, or ReadOpenAlbumCatalogFile returns 0. A picture missing from
    ''' the catalog is drawn directly unless CheckShiftJIS rejects it.
    ''' </summary>
    Public Sub ReadAlbumThumbBitmap(ByVal TotalKosu As Integer, ByVal tmpAlbumFolderPath As String)

        Dim HANDAlbumImage As Integer
        Dim At1 As cPublicVar.BITMAPINFO
        Dim Ctl1Handle As Integer
        Dim i As Integer
        Dim retInteger As Integer
        Dim FileCount As Integer
        Dim m_brokenPicCount As Integer = 0
        Dim turnFlag As Boolean
        Dim hDest As Integer
        Dim Height As Integer
        Dim Width As Integer
        Dim tmpPicFileName As String
        Dim strFileName As String
        Dim GraObj As Graphics = frmAlbum.CreateGraphics()
        Dim strPath As String

        Dim err As Exception

        Dim SelectedAlbumPicNum As Integer
        Dim catalogTotalKosu As Integer

        SelectedAlbumPicNum = cAlbum1.GetAlbumPicNum

        Try
            If TotalKosu > 0 Then
                ' The array gets indices 0 to TotalKosu, and only 1 to TotalKosu are filled below.
                ReDim m_AlbumThumbBitmap(TotalKosu)
            End If

            strPath = cPublicVar.m_AlbumDataFolderPath
            strFileName = strPath & "Catalog.phm"
            'カタログファイルから読みとり
            GetCatalogThumbInfo(strFileName, catalogTotalKosu, Width, Height)

            ' With 50 pictures in the catalog, an album of 61 or 39 pictures triggers a rebuild,
            ' while 40 to 60 keeps the catalog.
            If (SelectedAlbumPicNum > catalogTotalKosu + 10) Or _
            (SelectedAlbumPicNum < catalogTotalKosu - 10) Then
                ' No DC has been taken yet, so each early exit only disposes GraObj.
                GraObj.Dispose()
                Try
                    File.Delete(strFileName)
                Catch
                End Try
                Call MakeAlbumThumbNailWhenOpenFile()
                Exit Sub
            End If

            If Height <> cAlbum1.ThumbNailHeight Then
                GraObj.Dispose()
                Try
                    File.Delete(strFileName)
                Catch
                End Try
                Call MakeAlbumThumbNailWhenOpenFile()
                Exit Sub
            End If

            If File.Exists(strFileName) Then
                retInteger = ReadOpenAlbumCatalogFile(strFileName, strPath)
                If retInteger = 0 Then
                    'カタログファイル読み取りエラー
                    GraObj.Dispose()
                    ' CatalogFileUnMap runs before the catalog is deleted after a failed read.
                    Call CatalogFileUnMap()
                    Try
                        File.Delete(strFileName)
                    Catch
                    End Try
                    Call MakeAlbumThumbNailWhenOpenFile()
                    Exit Sub
                Else
                    turnFlag = True
                End If
            Else
                'カタログファイルが存在しなかった
                GraObj.Dispose()
                Call MakeAlbumThumbNailWhenOpenFile()
                Exit Sub

            End If

            Ctl1Handle = CType(GraObj.GetHdc, Integer)

            For FileCount = 1 To TotalKosu
                tmpPicFileName = PicArray(FileCount)
                m_AlbumThumbBitmap(FileCount).strFileName = tmpPicFileName

                If tmpPicFileName <> String.Empty Then
                    ' A hit needs both a return value of 1 and a non-zero bitmap handle.
                    retInteger = GetAlbumCatalogThumbNail(tmpPicFileName, hDest, Width, Height)
                    If (retInteger = 1) And (hDest <> 0) Then
                        m_AlbumThumbBitmap(FileCount).hBitmap = hDest
                    Else
                        ' A picture for which CheckShiftJIS returns True is counted as broken and
                        ' its hBitmap is left unset. GoTo JUMP only skips to the next picture.
                        If cCheckShiftJIS.CheckShiftJIS(tmpPicFileName) = False Then
                            m_AlbumThumbBitmap(FileCount).hBitmap = MakeAlbumThumbNail(tmpPicFileName)
                        Else
                            m_brokenPicCount = m_brokenPicCount + 1
                            GoTo JUMP
                        End If
                    End If
                Else
                    m_brokenPicCount = m_brokenPicCount + 1
                End If
JUMP:
            Next FileCount

            Call CatalogFileUnMap()

            'デバイスコンテキストハンドルを開放する
            If Ctl1Handle <> 0 Then
                GraObj.ReleaseHdc(CType(Ctl1Handle, IntPtr))
                Ctl1Handle = 0

            End If
            GraObj.Dispose()

            '2008.11.13
            If m_brokenPicCount = TotalKosu Then
                Try
                    File.Delete(strFileName)
                Catch
                End Try
                Call MakeAlbumThumbNailWhenOpenFile()
            End If
        Catch err
            ' After an exception the catalog is released and the DC freed, but no rebuild happens,
            ' so m_AlbumThumbBitmap may be only partly filled.
            Call CatalogFileUnMap()

            'デバイスコンテキストハンドルを開放する
            If Ctl1Handle <> 0 Then
                GraObj.ReleaseHdc(CType(Ctl1Handle, IntPtr))
            End If
            GraObj.Dispose()

        End Try

    End Sub

End Module
