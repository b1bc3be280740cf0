' Holds module-wide album state and the routines for opening an album data file. GetstrXDataLen
' sizes a data buffer from a page count stored in the album file. AlbumOpenDialog lets the user
' pick a file, passes it to AlbumFileOpen, and on success registers the album and records its
' folder, path and name through SetAlbumPath. ResetTextBox_Mamezu blanks the album form's labels
' and text fields and clears its pictures, and DeleteAllBitmap releases cached bitmaps held by
' several layout classes.
Option Strict On
Option Explicit On 

Partial Module mFileOpenNew

    Public Const m_ProgressBarShowMinPicKosu As Integer = 1

    Public strXData() As String

    ''' <summary>
    ''' Size of the buffer for one page; GetstrXDataLen multiplies it by the page count and also
    ''' falls back to it alone when reading fails.
    ''' </summary>
    Public Const strXDataLen As Integer = 8500

    Public m_intErrorNo As ErrorFaultNO
    Public m_FlagAnotherGroup As Boolean
    Public m_SHFileOperationErrorNo As Integer
    Public PresentOpeningAlbumPath As String
    Private OrgPicArray() As String
    Public m_Flag続行 As Boolean
    Public strErrorData As String

    Public m_ErrorGroupName As String
    Public m_RetPicRecoveryOption As EnumPicRecoveryOption
    Public m_PicRecoveryFolderPath As String
    Public m_FlagIncludeSubFolder As Boolean
    Public m_PicRecoverySubFolderPath As String
    Public m_OrgPathInfoFilePath As String
    Private emstrSubFolderPath As String
    Private emFlagFound As Boolean
    Public m_ReadingResult As ReadingResult

    Public m_FlagPicMissing As Boolean

    Public m_FlagAlbumSaveOrOpenBusy As Boolean = False
    ''' <summary>
    ''' AlbumOpenDialog sets this to False after every AlbumFileOpen call, whether or not the open
    ''' succeeded.
    ''' </summary>
    Public m_FlagReadAlbumDataBusy As Boolean = False
    Public m_FlagAlbumDataGroupReading As Boolean = False

#Region "Album Reading"
   
    ''' <summary>
    ''' Returns strXDataLen times the page count read from the album file, with at least six pages
    ''' counted. Any failure, such as a missing file or a file with fewer than eleven lines, lands
    ''' in the Catch and returns a single strXDataLen.
    ''' </summary>
    Public Function GetstrXDataLen(ByVal tmpAlbumPath As String) As Integer
        Dim tmpstrXDataLen As Integer = 0

        Dim i As Integer
        Dim FileNum As Integer
        Dim buf As String
        Dim lMaxPageKosu As Integer

        Try

            FileNum = FreeFile()
            FileOpen(FileNum, tmpAlbumPath, OpenMode.Input)

            ' The first ten lines are skipped, so the page count must be on line eleven.
            For i = 1 To 10
                buf = LineInput(FileNum)
            Next

            ' Val yields 0 for non-numeric text, which the next line raises to 6. A count too
            ' large for Integer makes CInt throw and takes the Catch path.
            lMaxPageKosu = CInt(Val(LineInput(FileNum)))

            If lMaxPageKosu < 6 Then lMaxPageKosu = 6

            FileClose(New Integer() {FileNum})
            ' For example, 12 pages give 8500 * 12 = 102000, while 3 pages are raised to 6 and
            ' give 51000.
            tmpstrXDataLen = strXDataLen * lMaxPageKosu

        Catch ex As Exception
            ' 例外が発生した時の処理
            FileClose(New Integer() {FileNum})
            tmpstrXDataLen = strXDataLen

        End Try

        Return tmpstrXDataLen

    End Function


    Public Function GetAlbumExt() As String
        ' Album データファイル ext
        Return ".alm"
    End Function

    Public Function GetAlbumDataExt() As String
        ' Album データファイル ext
        Return ".alb"
    End Function

    ''' <summary>
    ''' Returns 2 when the dialog is cancelled, the extension is wrong or the album is already
    ''' shown. Otherwise it returns the result of AlbumFileOpen, where 1 means success.
    ''' </summary>
    Public Function AlbumOpenDialog() As Integer
        Dim dgOpen As New OpenFileDialog
        Dim tmpAlbumFolderPath As String = cPublicVar.m_AlbumFolderPath
        Dim tmpAlbumPath As String = cPublicVar.m_AlbumPath
        Dim tmpAlbumName As String = cPublicVar.m_AlbumName

        With dgOpen
            If My.Computer.FileSystem.DirectoryExists(tmpAlbumFolderPath) Then
                .InitialDirectory = tmpAlbumFolderPath
            Else
                ' Falls back to the My Documents folder when the last album folder no longer
                ' exists.
                .InitialDirectory = cPublicVar.m_strMyDocumentsPath + cPublicVar.m_strPathSeparatorChar
            End If
            .FileName = System.IO.Path.GetFileName(tmpAlbumPath)
            .Filter = "アルバムデータファイル(*.alm)|*.alm|すべてのファイル(*.*)|*.*"
            .Title = "アルバムデータファイルを開く"
            .DefaultExt = GetAlbumExt()
            Dim AlbumExt As String = GetAlbumExt().ToUpper
            .FilterIndex = 1
            .CheckFileExists = True
            .CheckPathExists = True

            .RestoreDirectory = True 'カレントディレクトリに関する設定
        End With

        Dim tmpAlbumPathName As String, tmpParentFolderPath As String
        Dim tmpGroupName As String
        Dim tmpFileName As String
        Dim tmpExt As String

        If dgOpen.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Processes pending window messages so the form can repaint where the closed dialog
            ' was before the open work starts.
            System.Windows.Forms.Application.DoEvents()
            tmpAlbumPathName = dgOpen.FileName

            ' The chosen file name is read into tmpAlbumPathName before the dialog is disposed.
            dgOpen.Dispose()
            dgOpen = Nothing

            tmpExt = cAlbum1.GetKAKUTYOSI(tmpAlbumPathName)

            ' The extension is compared with ".ALM", so the match depends on GetKAKUTYOSI
            ' returning upper case.
            If tmpExt = ".alm".ToUpper Then
                If cRegisterAlbum.IsAlbumDataAlreadyShown(tmpAlbumPathName, True) Then
                    cRegisterAlbum.ShowAlertMessage(tmpAlbumPathName, cPublicVar.AlertMessageType.MM_NotOpen)
                    Return 2
                End If
                frmAlbum.SetFirstAlbumData()
                tmpFileName = System.IO.Path.GetFileName(tmpAlbumPathName)
                tmpParentFolderPath = cDrawPicture.GetParentFolderPath(tmpAlbumPathName)
                ' Makes the parent folder end with the path separator, so the folder and a file
                ' name can be joined directly at the registration step.
                If tmpParentFolderPath.Substring(tmpParentFolderPath.Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then tmpParentFolderPath = tmpParentFolderPath & cPublicVar.m_strPathSeparatorChar
                tmpGroupName = System.IO.Path.GetFileNameWithoutExtension(tmpAlbumPathName)
                Dim RetValue As Integer

                ' Both the folder path and the full file path are passed.
                RetValue = AlbumFileOpen(tmpAlbumPathName, tmpParentFolderPath, True)

                m_FlagReadAlbumDataBusy = False
                AlbumOpenDialog = RetValue

                If RetValue = 1 Then


                    Dim lbl As Label = frmAlbum.LabelAlbumData
                    cAlbumLayout.SetLabelAlbumDataText(lbl, tmpGroupName)
                    If Microsoft.VisualBasic.Right(tmpParentFolderPath, 1) <> cPublicVar.m_strPathSeparatorChar Then
                        tmpParentFolderPath = tmpParentFolderPath & cPublicVar.m_strPathSeparatorChar
                    End If


                    ' m_AlbumPath still holds the previously opened album here because
                    ' SetAlbumPath runs afterwards. The old registration is deleted only when an
                    ' album was open before.
                    If cPublicVar.m_AlbumPath <> String.Empty Then
                        cRegisterAlbum.DeleteRegAlbumDataName()
                    End If
                    cRegisterAlbum.RegAlbumDataName(tmpParentFolderPath + System.IO.Path.GetFileName(tmpAlbumPathName))
                    ' Stores the full file path as the album path and the file name without its
                    ' extension as the album name.
                    SetAlbumPath(tmpParentFolderPath, tmpAlbumPathName, tmpGroupName)
                Else
                    ' On any failed open, the album folder, path and name are all cleared. The
                    ' function then exits, returning the value from AlbumFileOpen.
                    SetAlbumPath(String.Empty, String.Empty, String.Empty)
                    Exit Function
                End If
            Else
                MessageBox.Show("ファイルタイプが違います。" & vbCrLf & "正しいファイル名を指定して下さい。", "ファイル読込", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return 2
            End If
        Else

            dgOpen.Dispose()
            dgOpen = Nothing
            AlbumOpenDialog = 2
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Only writes the three cPublicVar fields. Passing String.Empty for all three marks that no
    ''' album is open.
    ''' </summary>
    Public Sub SetAlbumPath(ByVal tmpAlbumFolderPath As String, ByVal tmpAlbumPath As String, ByVal tmpAlbumName As String)
        cPublicVar.m_AlbumFolderPath = tmpAlbumFolderPath
        cPublicVar.m_AlbumPath = tmpAlbumPath
        cPublicVar.m_AlbumName = tmpAlbumName
    End Sub


    ''' <summary>
    ''' Blanks the album form's data and group labels, its page-number controls, and each element of
    ''' the title, comment, header and footer arrays, then clears each picture in ExMamezu. Elements
    ''' that are Nothing are skipped.
    ''' </summary>
    Private Sub ResetTextBox_Mamezu()

        Try


            Dim lblAlbumData As Label
            Dim lblGroupName As Label

            If frmAlbum Is frmAlbum Then
                lblAlbumData = frmAlbum.LabelAlbumData
                lblGroupName = frmAlbum.LabelGroupName
            Else
                lblAlbumData = frmAlbum.LabelAlbumData
                lblGroupName = frmAlbum.LabelGroupName
            End If

            lblAlbumData.Text = String.Empty
            lblAlbumData.Refresh()
            lblGroupName.Text = String.Empty
            lblGroupName.Refresh()

            Dim i As Integer, MaxPage As Integer, MaxTitle As Integer, MaxComment As Integer
            Dim MaxHeader As Integer, MaxFooter As Integer

            With frmAlbum
                ' m_FlagText is True while the fields are being cleared. It is reset in both the
                ' normal path and the Catch, so an exception partway through never leaves it set.
                cAlbum1.m_FlagText = True
                If .LabelPageNum(0) IsNot Nothing Then
                    .LabelPageNum(0).Text = String.Empty
                    .LabelPageNum(0).Refresh()
                End If
                If .LabelPageNum(1) IsNot Nothing Then
                    .LabelPageNum(1).Text = String.Empty
                    .LabelPageNum(1).Refresh()
                End If
                If .txtLeftPageNum IsNot Nothing Then
                    .txtLeftPageNum.Text = String.Empty
                    .txtLeftPageNum.Refresh()
                End If
                If .txtRightPageNum IsNot Nothing Then
                    .txtRightPageNum.Text = String.Empty
                    .txtRightPageNum.Refresh()
                End If

                ' The loops run from index 0 to the upper bound returned by GetUbound for
                ' dimension 0.
                MaxTitle = cDrawPicture.GetUbound(.ExTitle, 0)
                For i = 0 To MaxTitle
                    If .ExTitle(i) IsNot Nothing Then
                        .ExTitle(i).Text = String.Empty
                        .ExTitle(i).Refresh()
                    End If
                Next
                MaxComment = cDrawPicture.GetUbound(.ExComment, 0)
                For i = 0 To MaxComment
                    If .ExComment(i) IsNot Nothing Then
                        .ExComment(i).Text = String.Empty
                        .ExComment(i).Refresh()
                    End If
                Next
                MaxHeader = cDrawPicture.GetUbound(.TextHeader, 0)
                For i = 0 To MaxHeader
                    If .TextHeader(i) IsNot Nothing Then
                        .TextHeader(i).Text = String.Empty
                        .TextHeader(i).Refresh()
                    End If
                Next
                MaxFooter = cDrawPicture.GetUbound(.TextFooter, 0)
                For i = 0 To MaxFooter
                    If .TextFooter(i) IsNot Nothing Then
                        .TextFooter(i).Text = String.Empty
                        .TextFooter(i).Refresh()
                    End If
                Next
                Dim iPage As Integer
                MaxPage = cDrawPicture.GetUbound(.ExMamezu, 0)
                For iPage = 0 To MaxPage
                    If .ExMamezu(iPage) IsNot Nothing Then
                        Call cPictureShow.PictClear(.ExMamezu(iPage))
                    End If
                Next
                cAlbum1.m_FlagText = False
            End With
        Catch
            cAlbum1.m_FlagText = False
        End Try
    End Sub

    ''' <summary>
    ''' Frees the bitmaps cached by cAlbum1, the slide layout and the page-view layout, including
    ''' all album thumbnails.
    ''' </summary>
    Public Sub DeleteAllBitmap()

        cAlbum1.DeleteExPichBitmap()

        cAlbumPageSlideLayout.DeletehViewBitmap()
        cAlbumPageViewLayout.DeletehPageViewBitmap()
        cAlbum1.DeleteAllAlbumThumbBitmap()

    End Sub

 
#End Region


End Module
