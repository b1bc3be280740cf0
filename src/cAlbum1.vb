' Shared helpers in one module that read and write the global picture, title, comment, header and
' footer arrays kept in cPublicVar. They test whether a page holds any content, and they set,
' reset or swap per-picture info entries. The paper helpers work as a set: GetGroupPaperSize takes
' a snapshot of each tab's paper settings, SetGroupFolderPaperSize changes size codes 0 and 3, and
' ResetGroupFolerPaperSize puts the snapshot back. Other helpers detect the Excel major version
' from the registry, format page numbers and date strings, draw button icons, and wait while
' pumping messages. Index checks compare only against cDrawPicture.GetUbound, so indices past an
' array's end are ignored rather than raising.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Shell32

Partial Module cAlbum1

    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function GetParent Lib "user32" (ByVal hwnd As Integer) As Integer

    Public m_FlagText As Boolean
    Public FlagPageInfoAdd As PageInfoAddOption

    Private Const WM_SETREDRAW As Integer = &HB  '// 描画の可否を示す真偽値

    Private emOldsPicture As SizeF()
    Private emOldsMamezuSize As SizeF()
    Public m_PicRatio As Single
    Public TempCopyReNameFolderName As String
    Public m_LastSelectedNum As Integer
    Public Const ThumbNailDetailRowHeight As Integer = 51
    Public Const ThumbNailBT As Integer = 4
    Public Const LowQuality As Integer = 60
    Private TempPicArray As String()
    Private TempstrMyFile As String()
    Private TempmstrPath As String
    Public m_CustomColorsArray As Integer()
    Public LogFileFolder As String
    Public LogFilePath As String
    Public m_Flag写真追加MouseOn As Boolean = False
    Public FlagPagePanelPaint As Boolean = False
    Public ThumbNailHeight As Integer = 115
    ''' <summary>
    ''' This is computed once, when the module is initialized, from the starting ThumbNailHeight:
    ''' 115 * 4 / 3 is 153.33, which is stored as 153. Later changes to ThumbNailHeight do not
    ''' update it.
    ''' </summary>
    Public ThumbNailWidth As Integer = ThumbNailHeight * 4 / 3
    Public m_FlagRestoreBusy As Boolean = False

    ''' <summary>
    ''' Flips the two highest bits of the value and leaves the rest unchanged. 3 shifted left by 30
    ''' is &amp;HC0000000 as an Integer, so an input of &amp;HC0123456 gives &amp;H00123456, and an
    ''' input of &amp;H00123456 gives &amp;HC0123456.
    ''' </summary>
    Public Function IndexedRGBColorToRGBColor(ByVal tmpIndexedRGBColor As Integer) As Integer
        Dim d As Integer
        d = 3
        d = d << 30
        IndexedRGBColorToRGBColor = d Xor tmpIndexedRGBColor
    End Function
    ''' <summary>
    ''' Sets tmStyle1 to 0, tmStyle2 to 1 and tmStyleColor to 1, and turns tmMamezuShow on, for
    ''' every tmStyle cell with first index 0-3, second index 0-5 and third index 0-3.
    ''' InitialSetMamezuAlighH is called only after all of these values are in place.
    ''' </summary>
    Public Sub SetRegularMamezuData()
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        For k = 0 To 3
            For i = 0 To 3
                For j = 0 To 6 - 1
                    cPublicVar.tmStyle(i, j, k).tmMamezuFont.tmStyle1 = 0
                Next
            Next
            For i = 0 To 3
                For j = 0 To 6 - 1
                    cPublicVar.tmStyle(i, j, k).tmMamezuFont.tmStyle2 = 1
                Next
            Next
            For i = 0 To 3
                For j = 0 To 6 - 1
                    cPublicVar.tmStyle(i, j, k).tmMamezuFont.tmStyleColor = 1
                Next
            Next

            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, k).tmMamezuShow = True
                Next
            Next
        Next
        Call InitialSetMamezuAlighH()
    End Sub
    ''' <summary>
    ''' Reads the Excel executable path from the App Paths default value, first under HKCU and then
    ''' under HKLM only if HKCU gave nothing. It then maps that file's major version to one of two
    ''' enum values. A missing key, a missing default value (whose ToString throws into the empty
    ''' Catch) or a path that is not an existing file all leave the version at 0, which reports
    ''' mm_Excel97. Major version 12 or higher reports mm_Excel2007.
    ''' </summary>
    Public Function GetExcelVersion() As cPublicVar.EnumExcelVersion
        Dim mXlsName As String = String.Empty

        '// 実行権限のあるExcel実行ファイル名を取得する
        Dim exceCmd As String = "excel.exe"
        ' まずは、「HKCU」を探す
        Dim rKey As RegistryKey = Registry.CurrentUser
        Try
            ' Excel実行ファイルの「App Paths」を取得する
            rKey = rKey.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths\" & exceCmd, _
                                     False)
            If rKey IsNot Nothing Then
                mXlsName = rKey.GetValue(String.Empty).ToString()
                rKey.Close()
            End If
        Catch
        End Try
        ' 次に、「HKLM」を探す
        rKey = Registry.LocalMachine
        If String.IsNullOrEmpty(mXlsName) Then
            Try
                ' Excel実行ファイルの「App Paths」を取得する
                rKey = rKey.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths\" & exceCmd, _
                                         False)
                If rKey IsNot Nothing Then
                    mXlsName = rKey.GetValue(String.Empty).ToString()
                    rKey.Close()
                End If
            Catch
            End Try
        End If

        Dim dblMajor As Single
        dblMajor = GetMajorVersion(mXlsName)

        If dblMajor < 12.0 Then
            Return cPublicVar.EnumExcelVersion.mm_Excel97
        Else
            Return cPublicVar.EnumExcelVersion.mm_Excel2007
        End If
    End Function
    ''' <summary>
    ''' Returns 0 when the path is not an existing file or when reading its version information
    ''' fails, so an empty path from GetExcelVersion gives 0.
    ''' </summary>
    Private Function GetMajorVersion(ByVal _path As String) As Single
        Dim majorVersion As Single = 0
        If System.IO.File.Exists(_path) Then
            Try
                Dim fv As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(_path)
                majorVersion = fv.FileMajorPart
            Catch
            End Try
        End If
        GetMajorVersion = majorVersion
    End Function
    ''' <summary>
    ''' Clamps each dimension in place to the primary monitor size. Values already smaller,
    ''' including zero or negative ones, are left alone. For example, 2000 by 900 on a 1920 by 1080
    ''' monitor becomes 1920 by 900.
    ''' </summary>
    Public Sub CheckOldScaleWidthAndOldScaleHeight(ByRef OldScaleWidth As Integer, ByRef OldScaleHeight As Integer)
        Dim tmpScreenW As Integer = SystemInformation.PrimaryMonitorSize.Width
        Dim tmpScreenH As Integer = SystemInformation.PrimaryMonitorSize.Height
        If OldScaleWidth > tmpScreenW Then
            OldScaleWidth = tmpScreenW
        End If
        If OldScaleHeight > tmpScreenH Then
            OldScaleHeight = tmpScreenH
        End If
    End Sub

    ''' <summary>
    ''' A page counts as blank only when every check below finds nothing. Its slots are indices n+1
    ''' through n+l, where n comes from GetTotalKosu for the previous page and l from GetKosu for
    ''' this page; with n = 8 and l = 4 it checks 9 to 12. Each read is guarded by the array's upper
    ''' bound, so slots beyond the end count as empty. When l is 0 the slot loops do nothing, and
    ''' only the header and footer can make the page non-blank.
    ''' </summary>
    Public Function IsThisPageBlank(ByVal tmpPageNum As Integer) As Boolean
        Dim j As Integer
        Dim l As Integer
        Dim n As Integer

        n = cPageAttribute.GetTotalKosu(tmpPageNum - 1)
        l = cPageAttribute.GetKosu(tmpPageNum)

        For j = n + 1 To n + l
            If cDrawPicture.GetUbound(cPublicVar.PicArray, 0) >= j Then
                If cPublicVar.PicArray(j) <> String.Empty Then Return False
            End If
        Next

        ' Comment, Mamezu picture and RTF comment slots are checked only when the page's comment
        ' flag is set. Text left in them while the flag is off does not make the page non-blank.
        If cPageAttribute.GetFlagComment(tmpPageNum) Then
            For j = n + 1 To n + l
                If cDrawPicture.GetUbound(cPublicVar.CommentArray, 0) >= j Then
                    If cPublicVar.CommentArray(j) <> String.Empty Then Return False
                End If

                'JPEGコメント削除時、FlagMamezuShow(J) = Trueで復元することがあるので、画像が貼ってなければTrueにする
                If cDrawPicture.GetUbound(cAlbumMamezuArray.MamezuShowArray, 0) >= j Then
                    If cAlbumMamezuArray.MamezuShowArray(j) Then
                        If cAlbumMamezuArray.MamezuPicArray(j) <> String.Empty Then Return False
                    End If
                End If
            Next

            For j = n + 1 To n + l
                If cDrawPicture.GetUbound(cPublicVar.RTFCommentArray, 0) >= j Then
                    If cPublicVar.RTFCommentArray(j) <> String.Empty Then Return False
                End If
            Next

        End If

        ' Title and RTF title slots are checked only when the page's title flag is set.
        If cPageAttribute.GetFlagTitle(tmpPageNum) Then

            For j = n + 1 To n + l
                If cDrawPicture.GetUbound(cPublicVar.TitleArray, 0) >= j Then
                    If cPublicVar.TitleArray(j) <> String.Empty Then Return False
                End If
            Next

            For j = n + 1 To n + l
                If cDrawPicture.GetUbound(cPublicVar.RTFTitleArray, 0) >= j Then
                    If cPublicVar.RTFTitleArray(j) <> String.Empty Then Return False
                End If
            Next

        End If

        ' Header and footer arrays are indexed by page number rather than by slot, so they are
        ' tested once with tmpPageNum instead of in a loop.
        If cPageAttribute.GetFlagHeader(tmpPageNum) Then
            If cDrawPicture.GetUbound(cPublicVar.HeaderArray, 0) >= tmpPageNum Then
                If cPublicVar.HeaderArray(tmpPageNum) <> String.Empty Then Return False
            End If
            If cDrawPicture.GetUbound(cPublicVar.RTFHeaderArray, 0) >= tmpPageNum Then
                If cPublicVar.RTFHeaderArray(tmpPageNum) <> String.Empty Then Return False
            End If
        End If

        If cPageAttribute.GetFlagFooter(tmpPageNum) Then
            If cDrawPicture.GetUbound(cPublicVar.FooterArray, 0) >= tmpPageNum Then
                If cPublicVar.FooterArray(tmpPageNum) <> String.Empty Then Return False
            End If

            If cDrawPicture.GetUbound(cPublicVar.RTFFooterArray, 0) >= tmpPageNum Then
                If cPublicVar.RTFFooterArray(tmpPageNum) <> String.Empty Then Return False
            End If

        End If

        ' Objects are looked up through IsObjectExists with 0 and the slot index. Any hit makes
        ' the page non-blank, whatever the page flags are.
        For j = n + 1 To n + l
            If cAlbumObjectDraw.IsObjectExists(0, j) Then
                Return False
            End If
        Next


        Return True

    End Function

    ''' <summary>
    ''' Returns True as soon as any mP entry differs from its own index, that is, when mP is not in
    ''' the order 0, 1, 2 and so on. For example, {0, 2, 1} returns True at index 1, and {0, 1, 2}
    ''' returns False. If GetUbound reports a bound below 0, the loop does not run and the result is
    ''' False.
    ''' </summary>
    Public Function IsGroupNumShowOrderChanged() As Boolean
        Dim l As Integer
        For l = 0 To cDrawPicture.GetUbound(cAlbumMultiShow.mP, 0)
            If l <> cAlbumMultiShow.mP(l) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Draws the system exclamation icon at the top-left corner of g, at the icon's own size.
    ''' </summary>
    Public Sub DrawExclamationIcon(ByVal g As System.Drawing.Graphics)
        Dim myExclamationIcon As System.Drawing.Icon = System.Drawing.SystemIcons.Exclamation
        Dim iconRectangle As New Rectangle(0, 0, myExclamationIcon.Size.Width, myExclamationIcon.Size.Height)
        g.DrawIcon(myExclamationIcon, iconRectangle)
    End Sub


    ''' <summary>
    ''' This setter and the three below skip any index above the upper bound of m_AlbumPicInfo with
    ''' no message, so writes past the end are dropped silently.
    ''' </summary>
    Public Sub SetAlbumPicInfoFlagPicStretch(ByVal PicNum As Integer, ByVal blnWk As Boolean)
        If PicNum > cDrawPicture.GetUbound(cPublicVar.m_AlbumPicInfo, 0) Then Exit Sub
        cPublicVar.m_AlbumPicInfo(PicNum).FlagPicStretch = blnWk
    End Sub
    Public Sub SetAlbumPicInfoFlagPicNumEnabled(ByVal PicNum As Integer, ByVal blnWk As Boolean)
        If PicNum > cDrawPicture.GetUbound(cPublicVar.m_AlbumPicInfo, 0) Then Exit Sub
        cPublicVar.m_AlbumPicInfo(PicNum).FlagExcludePicNum = blnWk
    End Sub
    Public Sub SetAlbumPicInfo(ByVal PicNum As Integer, ByVal PicName As String, ByVal PicOrgFilePath As String, ByVal FlagExcludePicNum As Boolean)
        If PicNum > cDrawPicture.GetUbound(cPublicVar.m_AlbumPicInfo, 0) Then Exit Sub
        cPublicVar.m_AlbumPicInfo(PicNum).PicName = PicName
        cPublicVar.m_AlbumPicInfo(PicNum).PicOrgFilePath = PicOrgFilePath
        cPublicVar.m_AlbumPicInfo(PicNum).FlagExcludePicNum = FlagExcludePicNum
    End Sub
    ''' <summary>
    ''' Clears the name, source path and both flags of one entry, and also removes its tag through
    ''' cAlbumTag.DeleteTag, so the reset slot keeps nothing from its previous picture.
    ''' </summary>
    Public Sub ResetAlbumPicInfo(ByVal PicNum As Integer)
        If PicNum > cDrawPicture.GetUbound(cPublicVar.m_AlbumPicInfo, 0) Then Exit Sub
        cPublicVar.m_AlbumPicInfo(PicNum).PicName = String.Empty
        cPublicVar.m_AlbumPicInfo(PicNum).PicOrgFilePath = String.Empty
        cPublicVar.m_AlbumPicInfo(PicNum).FlagExcludePicNum = False
        cPublicVar.m_AlbumPicInfo(PicNum).FlagPicStretch = False
        cAlbumTag.DeleteTag(PicNum)
    End Sub
    ''' <summary>
    ''' Exchanges the name, source path and both flags of two entries through temporaries. Nothing
    ''' happens when either index is above the upper bound, and passing the same index twice leaves
    ''' the entry as it was.
    ''' </summary>
    Public Sub SwapAlbumPicInfo(ByVal NSrc As Integer, ByVal NDest As Integer)
        If NSrc > cDrawPicture.GetUbound(cPublicVar.m_AlbumPicInfo, 0) Or NDest > cDrawPicture.GetUbound(cPublicVar.m_AlbumPicInfo, 0) Then Exit Sub
        Dim wkS As String
        Dim wkSP As String
        Dim wkB As Boolean
        Dim wkSt As Boolean
        wkS = cPublicVar.m_AlbumPicInfo(NDest).PicName
        wkSP = cPublicVar.m_AlbumPicInfo(NDest).PicOrgFilePath
        wkB = cPublicVar.m_AlbumPicInfo(NDest).FlagExcludePicNum
        wkSt = cPublicVar.m_AlbumPicInfo(NDest).FlagPicStretch
        cPublicVar.m_AlbumPicInfo(NDest).PicName = cPublicVar.m_AlbumPicInfo(NSrc).PicName
        cPublicVar.m_AlbumPicInfo(NDest).PicOrgFilePath = cPublicVar.m_AlbumPicInfo(NSrc).PicOrgFilePath
        cPublicVar.m_AlbumPicInfo(NDest).FlagExcludePicNum = cPublicVar.m_AlbumPicInfo(NSrc).FlagExcludePicNum
        cPublicVar.m_AlbumPicInfo(NDest).FlagPicStretch = cPublicVar.m_AlbumPicInfo(NSrc).FlagPicStretch
        cPublicVar.m_AlbumPicInfo(NSrc).PicName = wkS
        cPublicVar.m_AlbumPicInfo(NSrc).PicOrgFilePath = wkSP
        cPublicVar.m_AlbumPicInfo(NSrc).FlagExcludePicNum = wkB
        cPublicVar.m_AlbumPicInfo(NSrc).FlagPicStretch = wkSt
    End Sub
    ''' <summary>
    ''' Centers the OK image vertically in the button: with a client height of 24 and an image
    ''' height of 16, it is drawn at y = 12 - 8 = 4. The x offset is 5 when the trimmed caption has
    ''' five or more characters, and 10 otherwise.
    ''' </summary>
    Public Sub btnOKDrawIcon(ByVal sender As Windows.Forms.Button, ByVal g As System.Drawing.Graphics)
        Dim tmpHeight As Single

        tmpHeight = (sender.ClientRectangle.Height / 2) - (My.Resources.OK.Height / 2)
        If Trim(sender.Text).Length >= 5 Then
            g.DrawImage(My.Resources.OK, 5.0F, tmpHeight)
        Else
            g.DrawImage(My.Resources.OK, 10.0F, tmpHeight)
        End If
    End Sub
    ''' <summary>
    ''' Uses the same vertical centering as btnOKDrawIcon, but always draws at x = 5 whatever the
    ''' caption length.
    ''' </summary>
    Public Sub btnCancelDrawIcon(ByVal sender As Windows.Forms.Button, ByVal g As System.Drawing.Graphics)
        Dim tmpHeight As Single

        tmpHeight = (sender.ClientRectangle.Height / 2) - (My.Resources.Cancel.Height / 2)

        g.DrawImage(My.Resources.Cancel, 5.0F, tmpHeight)

    End Sub
    ''' <summary>
    ''' Returns the extension with its dot, upper-cased; for example "a.jpg" gives ".JPG", and a
    ''' path without an extension gives an empty string.
    ''' </summary>
    Public Function GetKAKUTYOSI(ByVal strFilePath As String) As String
        Return IO.Path.GetExtension(strFilePath).ToUpper
    End Function
    ''' <summary>
    ''' Replaces Nothing entries with String.Empty so later comparisons and string calls see an
    ''' empty string. Slot arrays are walked up to PicArray's upper bound and page arrays up to
    ''' HeaderArray's, each also limited by its own bound; index 0 is never touched. On Error Resume
    ''' Next skips any failing statement and lets the loop go on.
    ''' </summary>
    Public Sub FillStringEmptyArray()
        On Error Resume Next
        Dim i As Integer
        For i = 1 To cDrawPicture.GetUbound(cPublicVar.PicArray, 0)
            If cDrawPicture.GetUbound(cPublicVar.PicArray, 0) >= i Then
                If cPublicVar.PicArray(i) Is Nothing Then cPublicVar.PicArray(i) = String.Empty
            End If
            If cDrawPicture.GetUbound(cPublicVar.TitleArray, 0) >= i Then
                If cPublicVar.TitleArray(i) Is Nothing Then cPublicVar.TitleArray(i) = String.Empty
            End If
            If cDrawPicture.GetUbound(cPublicVar.CommentArray, 0) >= i Then
                If cPublicVar.CommentArray(i) Is Nothing Then cPublicVar.CommentArray(i) = String.Empty
            End If
            If cDrawPicture.GetUbound(cPublicVar.RTFTitleArray, 0) >= i Then
                If cPublicVar.RTFTitleArray(i) Is Nothing Then cPublicVar.RTFTitleArray(i) = String.Empty
            End If
            If cDrawPicture.GetUbound(cPublicVar.RTFCommentArray, 0) >= i Then
                If cPublicVar.RTFCommentArray(i) Is Nothing Then cPublicVar.RTFCommentArray(i) = String.Empty
            End If
            If cDrawPicture.GetUbound(cAlbumMamezuArray.MamezuPicArray, 0) >= i Then
                If cAlbumMamezuArray.MamezuPicArray(i) Is Nothing Then cAlbumMamezuArray.MamezuPicArray(i) = String.Empty
            End If
        Next

        For i = 1 To cDrawPicture.GetUbound(cPublicVar.HeaderArray, 0)
            If cDrawPicture.GetUbound(cPublicVar.HeaderArray, 0) >= i Then
                If cPublicVar.HeaderArray(i) Is Nothing Then cPublicVar.HeaderArray(i) = String.Empty
            End If
            If cDrawPicture.GetUbound(cPublicVar.FooterArray, 0) >= i Then
                If cPublicVar.FooterArray(i) Is Nothing Then cPublicVar.FooterArray(i) = String.Empty
            End If
            If cDrawPicture.GetUbound(cPublicVar.RTFHeaderArray, 0) >= i Then
                If cPublicVar.RTFHeaderArray(i) Is Nothing Then cPublicVar.RTFHeaderArray(i) = String.Empty
            End If
            If cDrawPicture.GetUbound(cPublicVar.RTFFooterArray, 0) >= i Then
                If cPublicVar.RTFFooterArray(i) Is Nothing Then cPublicVar.RTFFooterArray(i) = String.Empty
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Drops the four reserve header and footer arrays by setting them to Nothing, so any code that
    ''' reads them afterwards has to handle Nothing.
    ''' </summary>
    Public Sub EraseReserveArray()
        cPublicVar.m_ReserveRTFHeaderArray = Nothing
        cPublicVar.m_ReserveHeaderArray = Nothing
        cPublicVar.m_ReserveRTFFooterArray = Nothing
        cPublicVar.m_ReserveFooterArray = Nothing
    End Sub
    ''' <summary>
    ''' Blocks for st milliseconds while still handling window messages. Each pass waits on zero
    ''' handles for the time remaining, with wake mask 255, and a result of 0 triggers
    ''' Application.DoEvents to process queued messages. The loop ends once the current time passes
    ''' timeLimit, so an st of 0 or less makes at most one pass. Any exception is shown in a message
    ''' box rather than rethrown.
    ''' </summary>
    Public Sub WaitTime(ByVal st As Integer)
        Dim timeLimit As DateTime
        Try
            timeLimit = DateTime.Now.AddMilliseconds(st)
            While DateTime.Compare(timeLimit, DateTime.Now) >= 0
                If cAPIFunctions.MsgWaitForMultipleObjects(0, 0, 0, _
                  timeLimit.Subtract(DateTime.Now).TotalMilliseconds, 255) = 0 Then
                    System.Windows.Forms.Application.DoEvents()
                End If
            End While
        Catch ae As System.Exception
            MessageBox.Show(ae.Message, "IxvoRia", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Dim intNo As Integer
    ''' <summary>
    ''' Splits a string at the first two slashes and the next space; for "a/b/c d" it sets year a,
    ''' month b, day c and time d, then rewrites the year through GetFormattedNengou using the
    ''' month. The outputs are ByRef and filled step by step. If a separator is missing, the parts
    ''' already found stay set, the rest keep their incoming values, and the year is left
    ''' unconverted.
    ''' </summary>
    Public Sub DateTimeDevide(ByVal strDate As String, ByRef strYear As String, ByRef strMonth As String, ByRef strDay As String, ByRef strTime As String)
        Dim PosNo As Integer = strDate.IndexOf("/")
        If PosNo >= 0 Then
            strYear = strDate.Substring(0, PosNo)
            strDate = strDate.Substring(PosNo + 1)
            PosNo = strDate.IndexOf("/")
            If PosNo >= 0 Then
                strMonth = strDate.Substring(0, PosNo)
                strDate = strDate.Substring(PosNo + 1)
                PosNo = strDate.IndexOf(Space(1))
                If PosNo >= 0 Then
                    strDay = strDate.Substring(0, PosNo)
                    strTime = strDate.Substring(PosNo + 1)

                    ' 年を nengou に変換する
                    strYear = GetFormattedNengou(strYear, strMonth)

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces each "#" in m_PageNumFormat with the page number shifted by m_PageStartNum, and
    ''' each "n" with the total page count shifted the same way. With format "# / n", page 3 of 10
    ''' and start 1 this gives "3 / 10"; with start 5 it gives "7 / 14". Only digits are inserted
    ''' for "#", so the "n" pass cannot alter them, but any other letter n in the format is replaced
    ''' as well.
    ''' </summary>
    Public Function GetFormattedPageNum(ByVal tmpPageNum As Object) As String
        Dim tmpNum As String = cPublicVar.m_PageNumFormat
        tmpNum = tmpNum.Replace("#", ((tmpPageNum + cPublicVar.m_PageStartNum) - 1).ToString)
        tmpNum = tmpNum.Replace("n", ((cPublicVar.m_TotalpageNum + cPublicVar.m_PageStartNum) - 1).ToString)
        Return tmpNum
    End Function
    ''' <summary>
    ''' Creates a Shell.Application object from its ProgID, calls its NameSpace method through late
    ''' binding with folder, and returns the resulting Folder. The shell application object is
    ''' released at once, while the returned Folder stays with the caller.
    ''' </summary>
    Public Function GetShell32NameSpace(ByVal folder As Object) As Folder
        ' Dimension variables.
        Dim shellAppType As Type = Type.GetTypeFromProgID("Shell.Application")
        Dim shellApp As Object = Activator.CreateInstance(shellAppType)
        Dim folderItem As Folder = shellAppType.InvokeMember("NameSpace", _
           System.Reflection.BindingFlags.InvokeMethod, Nothing, shellApp, _
           New Object() {folder})
        Marshal.ReleaseComObject(shellApp)

        Return folderItem
    End Function
    ''' <summary>
    ''' Shrinks the margins for paper smaller than the reference size. When tmpTate is below
    ''' CM_TATE, the top and bottom margins become 15 and 10 scaled by tmpTate / CM_TATE. When
    ''' tmpYoko is below CM_YOKO, the left and right margins become 25 and 10 scaled by tmpYoko /
    ''' CM_YOKO. Each result is raised to at least CM_Margin, and dimensions at or above the
    ''' reference leave the margins unchanged. For example, tmpTate at half of CM_TATE gives 7.5 and
    ''' 5, stored as 8 and 5 by rounding before the floor.
    ''' </summary>
    Public Sub AdjustMargin(ByVal tmpFlagSelectedPaper As Integer, ByVal tmpTate As Single, ByVal tmpYoko As Single)
        Dim tmpNo As Integer
        Dim j As Integer
        Dim k As Integer
        ' Even and odd indices differ only in which branch also sets tmTBSpace and the minimum
        ' comment width of 20: the height branch for even indices, the width branch for odd ones.
        ' In GetAlbumPaperSize, even indices 0-7 are taller than wide and odd ones are wider than
        ' tall.
        If tmpFlagSelectedPaper Mod 2 = 0 Then
            If tmpTate < CM_TATE Then
                tmpNo = 15 * tmpTate / CM_TATE
                If tmpNo < CM_Margin Then tmpNo = CM_Margin
                cPublicVar.Umargin(tmpFlagSelectedPaper) = tmpNo
                tmpNo = 10 * tmpTate / CM_TATE
                If tmpNo < CM_Margin Then tmpNo = CM_Margin
                cPublicVar.Dmargin(tmpFlagSelectedPaper) = tmpNo
                tmpNo = 10 * tmpTate / CM_TATE
                ' tmTBSpace is floored at 0 instead of CM_Margin, so it can end up smaller than
                ' the margins.
                If tmpNo < 0 Then tmpNo = 0
                cPublicVar.tmNumberInfomation(tmpFlagSelectedPaper).tmTBSpace = tmpNo
                'コメント入り幅最小
                For j = 0 To 3
                    For k = 0 To 5
                        cPublicVar.tmStyle(j, k, tmpFlagSelectedPaper).tmCommentMinW = 20
                    Next
                Next
            End If
            If tmpYoko < CM_YOKO Then
                tmpNo = 25 * tmpYoko / CM_YOKO
                If tmpNo < CM_Margin Then tmpNo = CM_Margin
                cPublicVar.Lmargin(tmpFlagSelectedPaper) = tmpNo
                tmpNo = 10 * tmpYoko / CM_YOKO
                If tmpNo < CM_Margin Then tmpNo = CM_Margin
                cPublicVar.Rmargin(tmpFlagSelectedPaper) = tmpNo
            End If
        Else
            If tmpTate < CM_TATE Then
                tmpNo = 15 * tmpTate / CM_TATE
                If tmpNo < CM_Margin Then tmpNo = CM_Margin
                cPublicVar.Umargin(tmpFlagSelectedPaper) = tmpNo
                tmpNo = 10 * tmpTate / CM_TATE
                If tmpNo < CM_Margin Then tmpNo = CM_Margin
                cPublicVar.Dmargin(tmpFlagSelectedPaper) = tmpNo
            End If
            If tmpYoko < CM_YOKO Then
                tmpNo = 25 * tmpYoko / CM_YOKO
                If tmpNo < CM_Margin Then tmpNo = CM_Margin
                cPublicVar.Lmargin(tmpFlagSelectedPaper) = tmpNo
                tmpNo = 10 * tmpYoko / CM_YOKO
                If tmpNo < CM_Margin Then tmpNo = CM_Margin
                cPublicVar.Rmargin(tmpFlagSelectedPaper) = tmpNo
                tmpNo = 10 * tmpYoko / CM_YOKO
                If tmpNo < 0 Then tmpNo = 0
                cPublicVar.tmNumberInfomation(tmpFlagSelectedPaper).tmTBSpace = tmpNo
                'コメント入り幅最小
                For j = 0 To 3
                    For k = 0 To 5
                        cPublicVar.tmStyle(j, k, tmpFlagSelectedPaper).tmCommentMinW = 20
                    Next
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Changes paper size code 0 to 1 and code 3 to 2, both for each album tab whose
    ''' m_GroupTabOutPut entry is set and for the current album; other codes are left alone. A
    ''' default TY of 0 picks the wider index 3 (A3) or 5 (B4) in GetAlbumPaperSize, and any other
    ''' value picks the taller index 2 or 4. ResetGroupFolerPaperSize can restore only what
    ''' GetGroupPaperSize saved before this call.
    ''' </summary>
    Public Sub SetGroupFolderPaperSize()
        Dim tmpAlbumTabNo As Integer
        Dim tmpAlbumNo As Integer

        For tmpAlbumTabNo = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
            If cPublicVar.m_GroupTabOutPut(tmpAlbumTabNo) Then
                Select Case cAlbumMultiShow.tempAlbumFlagPaperSize(cAlbumMultiShow.GetAlbumIndex(tmpAlbumTabNo))
                    Case 0
                        cAlbumMultiShow.tempAlbumFlagPaperSize(cAlbumMultiShow.GetAlbumIndex(tmpAlbumTabNo)) = 1
                        tmpAlbumNo = cAlbumMultiShow.tempAlbumGetDefaultFlagTY(cAlbumMultiShow.GetAlbumIndex(tmpAlbumTabNo))
                        If tmpAlbumNo = 0 Then
                            cAlbumMultiShow.tempAlbumFlagSelectedPaper(cAlbumMultiShow.GetAlbumIndex(tmpAlbumTabNo)) = 3
                        Else
                            cAlbumMultiShow.tempAlbumFlagSelectedPaper(cAlbumMultiShow.GetAlbumIndex(tmpAlbumTabNo)) = 2
                        End If
                    Case 3
                        cAlbumMultiShow.tempAlbumFlagPaperSize(cAlbumMultiShow.GetAlbumIndex(tmpAlbumTabNo)) = 2
                        tmpAlbumNo = cAlbumMultiShow.tempAlbumGetDefaultFlagTY(cAlbumMultiShow.GetAlbumIndex(tmpAlbumTabNo))
                        If tmpAlbumNo = 0 Then
                            cAlbumMultiShow.tempAlbumFlagSelectedPaper(cAlbumMultiShow.GetAlbumIndex(tmpAlbumTabNo)) = 5
                        Else
                            cAlbumMultiShow.tempAlbumFlagSelectedPaper(cAlbumMultiShow.GetAlbumIndex(tmpAlbumTabNo)) = 4
                        End If
                End Select
            End If
        Next tmpAlbumTabNo
        Select Case cPublicVar.m_FlagPaperSize
            Case 0
                ' The current album's old size code is kept in m_OrgFlagPaperSize only when it is
                ' changed; for other codes that field keeps its previous value.
                cPublicVar.m_OrgFlagPaperSize = cPublicVar.m_FlagPaperSize
                cPublicVar.m_FlagPaperSize = 1
                If cPageAttribute.GetDefaultFlagTY = 0 Then
                    cPublicVar.m_FlagSelectedPaper = 3
                Else
                    cPublicVar.m_FlagSelectedPaper = 2
                End If
            Case 3
                cPublicVar.m_OrgFlagPaperSize = cPublicVar.m_FlagPaperSize
                cPublicVar.m_FlagPaperSize = 2
                If cPageAttribute.GetDefaultFlagTY = 0 Then
                    cPublicVar.m_FlagSelectedPaper = 5
                Else
                    cPublicVar.m_FlagSelectedPaper = 4
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Writes the saved per-tab sizes and selected papers back, sets m_OrgFlagPaperSize to -1, and
    ''' reloads the current album's pair from the entry at GetAlbumIndex(m_AlbumTabIndex). Both
    ''' arrays need at least m_AlbumTabNum entries, such as those filled by GetGroupPaperSize.
    ''' </summary>
    Public Sub ResetGroupFolerPaperSize(ByVal tmpFlagPaperSize() As Integer, ByVal tmpFlagSelectedPaper() As Integer)
        Dim tmpAlbumTabNo As Integer
        For tmpAlbumTabNo = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
            cAlbumMultiShow.tempAlbumFlagPaperSize(tmpAlbumTabNo) = tmpFlagPaperSize(tmpAlbumTabNo)
            cAlbumMultiShow.tempAlbumFlagSelectedPaper(tmpAlbumTabNo) = tmpFlagSelectedPaper(tmpAlbumTabNo)
        Next
        cPublicVar.m_OrgFlagPaperSize = -1
        cPublicVar.m_FlagPaperSize = tmpFlagPaperSize(cAlbumMultiShow.GetAlbumIndex(cAlbumMultiShow.m_AlbumTabIndex))
        cPublicVar.m_FlagSelectedPaper = tmpFlagSelectedPaper(cAlbumMultiShow.GetAlbumIndex(cAlbumMultiShow.m_AlbumTabIndex))
    End Sub

    ''' <summary>
    ''' Copies each tab's paper size and selected paper into arrays supplied by the caller. The
    ''' arrays are not resized here, so they must already hold m_AlbumTabNum entries.
    ''' </summary>
    Public Sub GetGroupPaperSize(ByRef tmpFlagPaperSize() As Integer, ByRef tmpFlagSelectedPaper() As Integer)
        Dim tmpAlbumTabNo As Integer
        For tmpAlbumTabNo = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
            tmpFlagPaperSize(tmpAlbumTabNo) = cAlbumMultiShow.tempAlbumFlagPaperSize(tmpAlbumTabNo)
            tmpFlagSelectedPaper(tmpAlbumTabNo) = cAlbumMultiShow.tempAlbumFlagSelectedPaper(tmpAlbumTabNo)
        Next
    End Sub

    ''' <summary>
    ''' Returns the printable width and height for a paper index by subtracting one margin m from
    ''' each side length. m is CM for indices 0-5 and CM / 2 for 6-7. For the user sizes 8-9, m is
    ''' CM when the user height exceeds 257 * MM or the user width exceeds 182 * MM, and CM / 2
    ''' otherwise. FlagMargin False makes m 0. For example, index 1 with margins gives 297 * MM - CM
    ''' by 210 * MM - CM. An index outside 0-9 leaves PaperW and PaperH unchanged.
    ''' </summary>
    Public Sub GetAlbumPaperSize(ByVal tmpFlagSelectedPaper As Integer, ByRef PaperW As Single, ByRef PaperH As Single, Optional ByVal FlagMargin As Boolean = True)
        Dim m As Single
        If FlagMargin Then
            Select Case tmpFlagSelectedPaper
                Case 0, 1
                    m = CM
                Case 2, 3
                    m = CM
                Case 4, 5
                    m = CM
                Case 6, 7
                    m = CM / 2
                Case 8, 9
                    If (cPublicVar.mUserTate > 257 * MM) Or (cPublicVar.mUserYoko > 182 * MM) Then
                        m = CM
                    Else
                        m = CM / 2
                    End If
                Case Else
            End Select
        Else
            m = 0
        End If
        Select Case tmpFlagSelectedPaper
            Case 0
                '           A4/Page
                PaperW = (210 * MM - m)
                PaperH = (297 * MM - m)
            Case 1
                '           A4/Page 横
                PaperW = (297 * MM - m)
                PaperH = (210 * MM - m)
            Case 2
                '           A3/Page
                PaperW = (297 * MM - m)
                PaperH = (420 * MM - m)
            Case 3
                '           A3/Page 横
                PaperW = (420 * MM - m)
                PaperH = (297 * MM - m)
            Case 4
                '           B4/Page
                PaperW = (257 * MM - m)
                PaperH = (364 * MM - m)
            Case 5
                '           B4/Page 横
                PaperW = (364 * MM - m)
                PaperH = (257 * MM - m)
            Case 6
                '           B5/Page
                PaperW = (182 * MM - m)
                PaperH = (257 * MM - m)
            Case 7
                '           B5/Page 横
                PaperW = (257 * MM - m)
                PaperH = (182 * MM - m)
            Case 8
                '           Userｻｲｽﾞ
                PaperW = cPublicVar.mUserYoko - m
                PaperH = cPublicVar.mUserTate - m
            Case 9
                '           Userｻｲｽﾞ横
                PaperW = cPublicVar.mUserTate - m
                PaperH = cPublicVar.mUserYoko - m
        End Select

    End Sub

End Module
