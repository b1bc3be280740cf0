' Loads album files into the form and sets up the form's controls, shared state and error handling
' at startup. frmAlbum_Shown does its setup only once: it closes the splash form, builds the tab
' control and page view through MainFormControlInitialize, and checks network and update state. If
' the program was started from an album file, it then passes that file to ReadAlbumFile.
' ReadAlbumFile and SetFirstAlbumData share module-level flags with PublicVarSetting, which resets
' them to their defaults. MetricSetting derives the DPI-based unit conversion factors that later
' sizing, such as Panel2Width, depends on. Unhandled thread and domain exceptions both go to
' ErrorHandle, which always ends the application.
Option Strict Off
Option Explicit On

Imports IxvoRia.cVBFiles
Imports IxvoRia.mFileOpenNew
Imports IxvoRia.cAPIFunctions
Imports IxvoRia.mFontName
Imports IxvoRia.cAlbum1
Imports IxvoRia.cAlbumMultiShow

Imports System.Threading

Partial Public Class frmAlbum
    Inherits System.Windows.Forms.Form

#Region "Fields"

#End Region

    ''' <summary>
    ''' Always hides the message label. The page view is switched on and the slide bar built only
    ''' the first time, and only if the page view is not already shown; the flag set at the end
    ''' turns every later call into just hiding the label.
    ''' </summary>
    Public Sub SetFirstAlbumData()
        lblMessage.Visible = False
        If Not FlagAlbumDataOnceShow Then
            If Not m_FlagPageViewShow Then
                m_FlagPageViewShow = True
                SetPageSlideBar()
                ' Pumps pending window messages so the new slide bar is drawn before the caller
                ' goes on to load the album.
                System.Windows.Forms.Application.DoEvents()
            End If
        End If
        FlagAlbumDataOnceShow = True
    End Sub

    ' #####################################################################################################
    ' #          SUB  NAME : ReadAlbumFile
    ' #       DATE         : 2013.10.05
    ' #####################################################################################################
    Public Sub ReadAlbumFile(ByVal tmpAlbumPath As String)

        Dim tmpResult As Integer
        Dim tmpAlbumFolderPath As String
        Dim tmpFileName As String
        Dim tmpStr As String = String.Empty
        Dim tmpDirInfo As System.IO.DirectoryInfo

        ' Loading is refused while a draw or pre-print is in progress; the failure paths below
        ' clear m_FlagDraw so a failed load does not keep blocking later loads.
        If m_FlagDraw Then Exit Sub
        If m_FlagPrePrint Then Exit Sub

        Try

            ' Runs before the duplicate check, so the page view appears even when this album is
            ' then rejected.
            SetFirstAlbumData()

            ' An album that is already shown is reported and left alone; the current album, its
            ' path and its registration are not touched.
            If IsAlbumDataAlreadyShown(tmpAlbumPath, True) = True Then
                ShowAlertMessage(tmpAlbumPath, AlertMessageType.MM_NotOpen)
                Exit Sub
            End If

            ' Every exit after this point, including the Catch, puts the cursor back to Default.
            Me.Cursor = Cursors.WaitCursor

            '最後のディレクトリ名を取得し、フォルダ名とする
            tmpAlbumFolderPath = GetParentFolderPath(tmpAlbumPath)
            ' The display name is the last segment of the album's folder path, taken before the
            ' separator is appended below.
            tmpDirInfo = New System.IO.DirectoryInfo(tmpAlbumFolderPath)
            tmpFileName = tmpDirInfo.Name
            ' Makes sure the folder path ends in the separator, e.g. "C:\A\Trip" becomes
            ' "C:\A\Trip\" while "C:\A\Trip\" is unchanged. An empty folder path makes Substring
            ' throw, which lands in the Catch.
            If tmpAlbumFolderPath.Substring(tmpAlbumFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
                tmpAlbumFolderPath = tmpAlbumFolderPath & m_strPathSeparatorChar
            End If

            ' Result 0 clears the current album; result 2 abandons the load with the current state
            ' unchanged; any other value is treated as success. The busy flag is cleared whatever
            ' the result.
            tmpResult = AlbumFileOpen(tmpAlbumPath, tmpAlbumFolderPath, True)
            m_FlagReadAlbumDataBusy = False

            If tmpResult = 0 Then
                m_FlagDraw = False
                ' On result 0 the data section is reset, the previous album's registered name is
                ' removed if there was one, and all three album path values are blanked.
                ResetAlbumDataSection()
                If Not m_AlbumPath = "" Then
                    DeleteRegAlbumDataName()
                End If
                Call SetAlbumPath(String.Empty, String.Empty, String.Empty)
                Me.Cursor = Cursors.Default
                Exit Sub
            ElseIf tmpResult = 2 Then
                m_FlagDraw = False
                Me.Cursor = Cursors.Default
                Exit Sub
            End If
            ' The order matters: the previous name is unregistered while m_AlbumPath still holds
            ' the old album. SetAlbumPath then stores the new path, and RegAlbumDataName registers
            ' the updated m_AlbumPath.
            If Not m_AlbumPath = String.Empty Then
                Call DeleteRegAlbumDataName()
            End If
            Call SetLabelAlbumDataText(Me.LabelAlbumData, tmpFileName)
            Call SetAlbumPath(tmpAlbumFolderPath, tmpAlbumPath, tmpFileName)
            Call RegAlbumDataName(m_AlbumPath)

            ' Restores the per-tab display data for the tab that is current after loading.
            AlbumMultiShowRestoreData(m_AlbumTabIndex)
            ' 開くダイアログから読んだ時（OpenAlbumFile）と同じく、ページビュー欄の段表示を出す
            Call ComboPicPageViewRowVisible(m_FlagPageViewShow)

            Me.Cursor = Cursors.Default

        Catch exp As Exception
            ' Any exception during loading clears the draw flag and restores the cursor, then
            ' shows its message under an album-data read error title.
            m_FlagDraw = False
            Me.Cursor = Cursors.Default
            MessageBox.Show(exp.Message, "アルバムデータの読み込みエラー", MessageBoxButtons.OK, _
                            MessageBoxIcon.Warning)

        End Try

    End Sub

    ''' <summary>
    ''' Resets the form for a new album. It returns to tab 0 and sets the left page number from the
    ''' layout: 1 for single and single/double layouts, 0 otherwise. It also resets the print copies
    ''' and collation.
    ''' </summary>
    Public Sub OpenSubProc()

        m_FlagReadAlbumDataBusy = False
        m_AlbumTabIndex = 0
        ' The old tab index is set equal to the new one, so both start at 0.
        emOldAlbumTabIndex = m_AlbumTabIndex
        Select Case LayoutType
            Case LayoutPage.SinglePage
                m_PageNumL = 1
            Case LayoutPage.Single_DoublePage
                m_PageNumL = 1
            Case Else
                m_PageNumL = 0
        End Select

        cPrintSet.emCopies = 1
        cPrintSet.emFlagCollate = True
        m_FlagCommentKeisenDraw = m_FlagKeisenShow
        AlbumMultiShowRestoreData(m_AlbumTabIndex)

        SetTabIndex(m_AlbumTabIndex, -1, False)

        ' The reserve array is erased only after the tab and page state have been restored.
        cAlbum1.EraseReserveArray()
    End Sub

    ''' <summary>
    ''' Both label SizeChanged handlers make the same call, so a resize of either label repositions
    ''' the pair inside PageBackPanel.
    ''' </summary>
    Private Sub LabelAlbumData_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelAlbumData.SizeChanged

        Call SetLabelAlbumData_LabelGroupNamePos(PageBackPanel, LabelAlbumData, LabelGroupName)

    End Sub


    Private Sub LabelGroupName_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LabelGroupName.SizeChanged

        Call SetLabelAlbumData_LabelGroupNamePos(PageBackPanel, LabelAlbumData, LabelGroupName)

    End Sub


    ''' <summary>
    ''' The order matters: the tab control must exist before its page texts and page settings are
    ''' applied. It stays hidden until it is fully set up, and centering is computed only after the
    ''' slide bar and page-view rows are in place. Any exception is shown as a warning and the
    ''' remaining steps are skipped.
    ''' </summary>
    Private Sub MainFormControlInitialize()

        Try
            PanelLeft.Width = Panel2Width

            lblMessage.Parent = PageBackPanel

            CreateTabControl2()

            Call InitializeTabPageText(TabControl2)
            AlbumPageInitialSetting()
            ' タブの可視のタブの選択を切り替える
            InitialTabSetting(TabControl2)
            CreateTextPageNum()
            cAlbum1.SetAlbumAttribute()

            Me.TabControl2.Visible = True
            Me.TabControl2.Refresh()
            SetPageSlideBar()
            Call ComboPicPageViewRowVisible(m_FlagPageViewShow)

            Me.PanelButton1.Visible = True
            Me.PageBackPanel.Visible = True

            ' Centers the label horizontally and puts it two fifths of the way down. For a client
            ' area of 800×500 and a 200-wide label, the location is (300, 200). With Option Strict
            ' Off, the Double results are converted to Integer implicitly.
            Me.lblMessage.Location = New Point((PageBackPanel.ClientRectangle.Width - lblMessage.Width) / 2, PageBackPanel.ClientRectangle.Height * 2 / 5)
            ' The button panel is centered horizontally only; its vertical position is left as it
            ' was.
            PanelButton1.Left = (PageBackPanel.ClientRectangle.Width - PanelButton1.Width) / 2

            ' Gives the page panel the focus.
            PageBackPanel.Select()

        Catch exp As Exception
            MessageBox.Show(exp.Message, "IxvoRia", MessageBoxButtons.OK, _
                MessageBoxIcon.Warning)
        End Try

    End Sub

    Private Sub frmAlbum_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        ' The rich text box is sent behind the other controls. This and closing the splash form
        ' happen on every Shown event, before the one-time guard.
        rtb.SendToBack()

        If cAlbum1.IsFormShown("frmSplash") Then
            frmSplash.Close()
            m_FlagfrmSplashShow = False
        End If

        Me.Refresh()

        ' FlagFormActivated is cleared in PublicVarSetting and set just below, so the control
        ' setup runs once per reset.
        If FlagFormActivated Then
            Exit Sub
        End If

        Call MainFormControlInitialize()

        FlagFormActivated = True
        FlagFormShown = True

        ' Lets the newly built controls paint before the network check, which may open a modal
        ' notice.
        Application.DoEvents()

        ' 当該カンピュータがネットワークに接続されている
        If My.Computer.Network.IsAvailable = False Then
            ' ネットワークに接続されていないことが通知されていない
            If m_FlagNetworkAvailableNoticeShow Then
                ' 警告音を鳴らす
                MessageBeep(MB_OK + MB_ICONEXCLAMATION)
                ' 通知する
                frmNetworkAvailableNoticeShow.ShowDialog()
            End If
        Else
            ' アップデート情報ファイルのダウンロード処理が完了している場合
            ' すでにアップデート情報ファイルのダウンロード処理が完了していることを取得している場合
            If FlagUpDateInfoFileDownLoaded = True Then
                ' アップデート情報ファイルの解析とダウンロードファイルの準備を行う
                CheckDownLoadedUpDateInfoFile()
                ' アップデート情報ファイルの解析とダウンロードファイルの準備が完了している
                FlagDownLoadFileChecked = True
            End If
        End If

        ' An already-shown album is reported against the boot file path here.
        If cRegisterAlbum.FlagAlbumDataAlreadyShown Then
            Call ShowAlertMessage(m_BootFilePath, AlertMessageType.MM_NotOpen)
        End If

        ' Only a boot file of the album type is loaded. ReadAlbumFile repeats its own duplicate
        ' check.
        If m_FlagBootFromFile = BootFileType.MM_ALBUMTYPE Then
            Call ReadAlbumFile(m_BootFilePath)
        End If

    End Sub

    ''' <summary>
    ''' Both exception hooks funnel into ErrorHandle, so thread and domain failures get the same
    ''' shutdown path.
    ''' </summary>
    Public Sub Application_ThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        ErrorHandle(e.Exception)
    End Sub

    Public Sub CurrentDomain_UnhandledException( _
        ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        ' DirectCast throws InvalidCastException if the exception object is not an Exception.
        ErrorHandle(DirectCast(e.ExceptionObject, Exception))
    End Sub

    ''' <summary>
    ''' Closes all other forms, records the exception, shows either a reinstall message or the
    ''' exception dialog, and then always exits the application. A failure while doing this also
    ''' exits.
    ''' </summary>
    Private Sub ErrorHandle(ByVal e As Exception)
        Dim tmpStr As String
        Dim result As Integer
        Dim frm As Form

        tmpStr = "プログラムに問題が発生しました！プログラムを起動できないため、このまま閉じます。" + vbCrLf + vbCrLf
        tmpStr = tmpStr & "【解決方法】この問題は、以下の操作で解決します。" + vbCrLf
        tmpStr = tmpStr & "→ プログラムを再インストール(もしくは修復)する。"

        Try
            ' Walks OpenForms from the end, because closing a form removes it from the collection;
            ' counting down keeps the remaining indices valid. The main form is kept open so it
            ' can own the dialogs.
            For result = System.Windows.Forms.Application.OpenForms.Count - 1 To 0 Step -1
                frm = System.Windows.Forms.Application.OpenForms.Item(result)
                If Not frm.Name = "frmAlbum" Then
                    frm.Close()
                End If
            Next

            ' The exception details are stored in m_Exception before the dialog opens and are
            ' blanked once it closes.
            m_Exception.Message = e.Message
            m_Exception.StackTrace = e.StackTrace
            m_Exception.Source = e.Source
            ' The class-not-registered case is detected by matching this message text, which
            ' depends on the system's message language. In that case the reinstall advice is shown
            ' and the report DLL is marked as missing.
            If e.Message.IndexOf("クラスが登録されていません") >= 0 Then
                MessageBox.Show(tmpStr, "IxvoRia", MessageBoxButtons.OK, _
                    MessageBoxIcon.Warning)
                FlagVBReportDLLExist = False
            Else
                result = cAPIFunctions.MessageBeep(MB_ICONEXCLAMATION)
                frmExceptionDialog.ShowDialog()
                m_Exception.Message = ""
                m_Exception.StackTrace = ""
                m_Exception.Source = ""

                m_FlagDraw = False
                m_FlagPrePrint = False
            End If
            ' Both branches clear the busy flag and end the application.
            m_FlagErrorRaised = True
            m_FlagAlbumSaveOrOpenBusy = False
            Application.Exit()

        Catch exp As Exception
            m_FlagErrorRaised = True
            MessageBox.Show(exp.Message, "IxvoRia", MessageBoxButtons.OK, _
                MessageBoxIcon.Warning)
            Application.Exit()
        End Try

    End Sub

    ''' <summary>
    ''' Any existing tab control is deleted first, so event handlers are never attached twice. The
    ''' new control is styled and its tab count is set, and then four handlers are attached that
    ''' DeleteTabControl2 removes again.
    ''' </summary>
    Private Sub CreateTabControl2()
        ' タブコントロールの生成
        Dim tmpTabControl As CustomTabControl

        DeleteTabControl2()
        TabControl2 = New CustomTabControl
        tmpTabControl = Me.TabControl2
        Me.BackPanel3.Controls.Add(Me.TabControl2)
        With tmpTabControl
            ' Kept off-screen and hidden until MainFormControlInitialize makes it visible;
            ' AlbumPageInitialSetting later docks it to Fill.
            .Location = New System.Drawing.Point(-300, -300)
            .Visible = False
            .AllowDrop = True
            .BackColor = System.Drawing.Color.Gray
            .SizeMode = TabSizeMode.Fixed
            .Alignment = TabAlignment.Bottom
            .DisplayStyle = TabStyle.Angled
            ' With the Fixed size mode, every tab is drawn 70×20 regardless of its text.
            .ItemSize = New System.Drawing.Size(70, 20)
            .DisplayStyleProvider.BorderColor = SystemColors.ControlDark
            .DisplayStyleProvider.BorderColorHot = SystemColors.ControlDark
            .DisplayStyleProvider.BorderColorSelected = ToColor(RGB(127, 157, 185))
            .DisplayStyleProvider.CloserColor = Color.DarkGray
            .DisplayStyleProvider.CloserColorActive = Color.Black
            .DisplayStyleProvider.FocusColor = Color.Orange
            .DisplayStyleProvider.FocusTrack = False
            .DisplayStyleProvider.HotTrack = True
            .DisplayStyleProvider.ImageAlign = ContentAlignment.MiddleRight
            .DisplayStyleProvider.Opacity = 1
            .DisplayStyleProvider.Overlap = 7
            .DisplayStyleProvider.Padding = New System.Drawing.Size(10, 3)
            .DisplayStyleProvider.Radius = 10
            .DisplayStyleProvider.TabBackColor = SystemColors.Control
            .DisplayStyleProvider.TabColorDark = ToColor(RGB(185, 185, 185))
            .DisplayStyleProvider.TabColorLight = ToColor(RGB(246, 246, 246))
            .DisplayStyleProvider.TextColor = SystemColors.WindowText
            .DisplayStyleProvider.TextColorDisabled = ToColor(RGB(246, 246, 246))
            .DisplayStyleProvider.TextColorSelected = SystemColors.WindowText

            Call SetCustomTabControlTabNum(Me.TabControl2, Me.PageBackPanel, Me)

            '表示項目を一番前に
            .BringToFront()
            'フォームにTabControl2.Selectedイベントを追加  
            AddHandler TabControl2.SelectedIndexChanged, AddressOf TabControl2_SelectedIndexChanged
            AddHandler TabControl2.Selecting, AddressOf TabControl2_Selecting
            AddHandler TabControl2.Resize, AddressOf TabControl2_Resize
            AddHandler TabControl2.MouseMove, AddressOf TabControl2_MouseMove
        End With

    End Sub

    ''' <summary>
    ''' Returns at once when no tab control exists yet, as happens on the first creation. Otherwise
    ''' it detaches the same four handlers CreateTabControl2 attached before disposing the control.
    ''' </summary>
    Private Sub DeleteTabControl2()
        ' NOTHING?
        If TabControl2 Is Nothing Then
            Exit Sub
        End If

        RemoveHandler TabControl2.SelectedIndexChanged, AddressOf TabControl2_SelectedIndexChanged
        RemoveHandler TabControl2.Selecting, AddressOf TabControl2_Selecting
        RemoveHandler TabControl2.Resize, AddressOf TabControl2_Resize
        RemoveHandler TabControl2.MouseMove, AddressOf TabControl2_MouseMove
        TabControl2.Dispose()
        TabControl2 = Nothing
    End Sub


    Private Sub AlbumPageInitialSetting()

        ' Every error in this routine is skipped silently, so a failing step does not stop the
        ' steps after it.
        On Error Resume Next
        Dim LoopIndex As Integer

        ' FlagTab is held True only while the tab pages are styled and SelectedIndex is set.
        FlagTab = True

        With TabControl2
            For LoopIndex = 0 To .TabPages.Count - 1 Step 1
                .TabPages.Item(LoopIndex).BackColor = System.Drawing.Color.Gray
                .TabPages.Item(LoopIndex).BorderStyle = BorderStyle.Fixed3D
            Next LoopIndex
            .SelectedIndex = m_AlbumTabIndex
        End With


        FlagTab = False
        ' The tab control and both side panels are placed in BackPanel3. The side panels are then
        ' sent to the back and the tab control brought to the front.
        BackPanel3.Controls.Add(TabControl2)
        BackPanel3.Controls.Add(PanelRight)
        BackPanel3.Controls.Add(PanelLeft)
        Call SetAlbumPage(m_AlbumTabIndex, -1)
        PanelRight.SendToBack()
        PanelLeft.SendToBack()

        TabControl2.Dock = DockStyle.Fill
        PageBackPanel.Dock = DockStyle.Fill
        TabControl2.AllowDrop = True
        TabControl2.BringToFront()

    End Sub

    Private Sub ArrayInitialize()

        Dim LoopIndex As Integer
        Dim TotalPageNum As Integer
        Dim TotalKosu As Integer

        ' Page entry 1 is filled from the current selections and copied to entry 0.
        ReDim tmPageInfo(1)
        tmPageInfo(1).tmLayoutStyle = m_SelectedTabNum
        tmPageInfo(1).tmSelectedPicSheetNum = m_SelectedPicSheetNum
        tmPageInfo(1).tmFlagSelectedPaper = m_FlagSelectedPaper
        tmPageInfo(0) = tmPageInfo(1)

        ' LayoutType is forced to Single_DoublePage, so only the middle branch runs: left page 1,
        ' two pages, and entry 1 copied to entry 2.
        LayoutType = LayoutPage.Single_DoublePage
        If LayoutType = LayoutPage.SinglePage Then
            m_PageNumL = 1
            TotalPageNum = 1
        ElseIf LayoutType = LayoutPage.Single_DoublePage Then
            m_PageNumL = 1
            TotalPageNum = 2
            ReDim Preserve tmPageInfo(2)
            tmPageInfo(2) = tmPageInfo(1)
        Else
            m_PageNumL = 0
            TotalPageNum = 2
            ReDim Preserve tmPageInfo(2)
            tmPageInfo(2) = tmPageInfo(1)
        End If

        m_TotalpageNum = TotalPageNum
        ' Arrays are sized to TotalKosu but filled from index 1. If GetTotalKosu(2) returned 6,
        ' indices 1 to 6 would hold empty strings and index 0 would stay Nothing.
        TotalKosu = GetTotalKosu(2)
        ResetAlbumTotalObject(TotalKosu)

        ReDim PicArray(TotalKosu)
        For LoopIndex = 1 To TotalKosu
            PicArray(LoopIndex) = String.Empty
        Next LoopIndex

        ReDim TitleArray(TotalKosu)
        For LoopIndex = 1 To TotalKosu
            TitleArray(LoopIndex) = String.Empty
        Next LoopIndex

        ReDim RTFTitleArray(TotalKosu)
        For LoopIndex = 1 To TotalKosu
            RTFTitleArray(LoopIndex) = String.Empty
        Next LoopIndex

        ReDim CommentArray(TotalKosu)
        For LoopIndex = 1 To TotalKosu
            CommentArray(LoopIndex) = String.Empty
        Next LoopIndex

        ReDim RTFCommentArray(TotalKosu)
        For LoopIndex = 1 To TotalKosu
            RTFCommentArray(LoopIndex) = String.Empty
        Next LoopIndex

        ' Header and footer arrays are sized by page count and filled for pages 1 to TotalPageNum
        ' only.
        ReDim HeaderArray(TotalPageNum)
        ReDim FooterArray(TotalPageNum)
        ReDim RTFHeaderArray(TotalPageNum)
        ReDim RTFFooterArray(TotalPageNum)

        For LoopIndex = 1 To TotalPageNum
            HeaderArray(LoopIndex) = String.Empty
            FooterArray(LoopIndex) = String.Empty
            RTFHeaderArray(LoopIndex) = String.Empty
            RTFFooterArray(LoopIndex) = String.Empty
        Next LoopIndex

    End Sub

    Private Sub MetricSetting()

        Dim graphics As Drawing.Graphics
        Dim DpiX As Single
        Dim DpiY As Single
        Dim ScreenDpiX As Single
        Dim ScreenDpiY As Single

        ' The Excel correction ratios use the screen DPI from GetDPI. The unit factors use the DPI
        ' of PageBackPanel's Graphics.
        Call GetDPI(ScreenDpiX, ScreenDpiY)
        graphics = PageBackPanel.CreateGraphics
        DpiX = graphics.DpiX
        DpiY = graphics.DpiY
        graphics.Dispose()

        ' At 120 DPI this is 1 − (1 − 0.8)/2 = 0.9; at 96 DPI it is 1.
        m_ExcelLineHeightCorrectRatio = 1 - (1 - 96.0 / ScreenDpiX) / 2

        ' Each known DPI is compared with the next lower step. 120 gives 0.9; 144 uses 120 and
        ' gives about 0.917; 168 uses 144 and gives about 0.929. Every other DPI, 96 included,
        ' gives 1.
        If ScreenDpiX = 120 Then
            m_ExcelWidthCorrectRatioX = 1 - (1 - 96.0 / ScreenDpiX) / 2
        ElseIf ScreenDpiX = 144 Then
            m_ExcelWidthCorrectRatioX = 1 - (1 - 120.0 / ScreenDpiX) / 2
        ElseIf ScreenDpiX = 168 Then
            m_ExcelWidthCorrectRatioX = 1 - (1 - 144.0 / ScreenDpiX) / 2
        Else
            m_ExcelWidthCorrectRatioX = 1
        End If

        If ScreenDpiY = 120 Then
            m_ExcelWidthCorrectRatioY = 1 - (1 - 96.0 / ScreenDpiY) / 2
        ElseIf ScreenDpiY = 144 Then
            m_ExcelWidthCorrectRatioY = 1 - (1 - 120.0 / ScreenDpiY) / 2
        ElseIf ScreenDpiY = 168 Then
            m_ExcelWidthCorrectRatioY = 1 - (1 - 144.0 / ScreenDpiY) / 2
        Else
            m_ExcelWidthCorrectRatioY = 1
        End If

        ' Pixels per millimetre; at 96 DPI this is about 3.78, which makes the 4 mm and 6 mm page
        ' margins about 15.1 and 22.7 pixels.
        CMillToPixelX = DpiX / 25.4
        CMillToPixelY = DpiY / 25.4

        PageMarginV = 4 * CMillToPixelY
        PageMarginH = 6 * CMillToPixelX

        CPointToPixelX = DpiX / 72 '1pt=0.35277777777778[mm], 1[mm]=72/25.4[pt]
        CPointToPixelY = DpiY / 72

        CPixelToMillX = 25.4 / DpiX
        CPixelToMillY = 25.4 / DpiY

        ' One point is 25.4/72 millimetres.
        CPointToMillX = 0.35277777777778
        CPointToMillY = 0.35277777777778

        CPixelToPointX = 72 / DpiX
        CPixelToPointY = 72 / DpiY

        ' There are 1440 twips per inch, so at 96 DPI one pixel is 15 twips.
        CPixelToTwipX = 1440 / DpiX
        CPixelToTwipY = 1440 / DpiY

        CMillToTwipX = 1440 / 25.4
        CMillToTwipY = CMillToTwipX
        CPointToTwip = 1440 / 72
        ' The DPI cancels out, so this is always 72/25.4, about 2.835 points per millimetre.
        CMillToPointX = CMillToPixelX * CPixelToPointX
    End Sub

    ' #####################################################################################################
    ' #       FUNCTION NAME : PublicVarSetting
    ' # MODULE DIVISION    : Ａ０モジュール
    ' #####################################################################################################
    Private Sub PublicVarSetting()

        Dim tmpIndex As Integer

        ' Restores the shared variables to their defaults. Several of these flags gate other
        ' routines in this class: ReadAlbumFile checks m_FlagDraw and m_FlagPrePrint, and
        ' frmAlbum_Shown checks FlagFormActivated.
        ChangeIndex = 0

        cPrintSet.emCopies = 1
        cPrintSet.emFlagCollate = True

        ' Copies indices 0 to 3 of the four s-arrays into their ps-counterparts, plus index 4 of
        ' both tree arrays and both favorite entries.
        For tmpIndex = 0 To 3
            psBP0(tmpIndex) = sBP0(tmpIndex)
            psTree1(tmpIndex) = sTree1(tmpIndex)
            psTree2(tmpIndex) = sTree2(tmpIndex)
            psOptWH(tmpIndex) = sOptWH(tmpIndex)
        Next tmpIndex
        psTree1(4) = sTree1(4)
        psTree2(4) = sTree2(4)
        psFavorite(0) = sFavorite(0)
        psFavorite(1) = sFavorite(1)
        psAlbumFavorite = sAlbumFavorite
        LayoutType = OrgLayoutType

        ' 印刷先のデフォルトプリンタ名を設定する
        SetPaperPrinterName(Me.Handle.ToInt32)
        FlagLayoutChange = True
        ' Clearing this lets frmAlbum_Shown run the control setup again.
        FlagFormActivated = False
        OldKosuL = 0
        OldKosuR = 0
        m_FlagOpt = False
        m_FlagCommentAlign = False

        ' 直前レイアウト初期化
        m_FormerLayoutType = LayoutPage.SinglePage
        ' ＰＤＦ印刷フラグ初期化
        m_FlagPrePrint = False
        ' Both load-blocking flags are now clear, so ReadAlbumFile will run.
        m_FlagDraw = False

        LastPicNum = 0
        FlagFirstLayoutChanged = False

        m_FlagText = False

        FlagPageBackPanelPaint = False
        m_PHFTCSelect = EnumPHFTC.mm_None

        cAlbum2.m_emFontSetting = cAlbum2.FontSetting.MM_None

        m_FlagPageFolderExcelSave = False
        m_FlagPageRollExcelSave = False

        ' 印刷の色合いを定義する
        cPrintSet.emColorMode = XlsxReport.XLSX_COLORMODE.XlColorModeColor
        ' 印刷の品質を定義する
        cPrintSet.emPrinterQuality = -4

        m_FormerLayoutType = LayoutPage.SinglePage

        cAlbum1.FlagPageInfoAdd = cAlbum1.PageInfoAddOption.MM_Default

        FlagCoverPrintOrientation = 0

        cAlbum2.m_FontColorIndex = 1  'Default("価格帯")
        cAlbum2.m_FontBold = False
        cAlbum2.m_FontULine = False

        RTFAdobePDFForA4 = 0
        RTFAdobePDFForA3 = 0

        SetFontNameArray()

        cAlbumObjectDraw.m_OptPicInfoIndex = 0

        ' 出力先オプション（撮影情報文字）に関する変数を初期化する
        cAlbumObjectDraw.m_OptInsertTargetIndex = 0
        cAlbumObjectDraw.m_SATUEIBIFormatIndex = 0
        cAlbumObjectDraw.m_CheckPrefixIndex = 1
        cAlbumObjectDraw.m_strPrefix = "撮影日"

        ' 「出力先オプション（撮影情報文字）」の条件設定値を設定する
        cAlbumObjectDraw.m_SATUEIBIArrangeIndex = cAlbumObjectDraw.SATUEIBIArrange.MM_LeftDown
        cAlbumObjectDraw.m_strFormat = String.Empty
        cAlbumObjectDraw.m_AlphaBlend = 0
        cAlbumObjectDraw.m_SATUEIBIFontNameIndex = 2
        cAlbumObjectDraw.m_SATUEIBIFlagFontBold = False
        ' The date-text font size is looked up as a list index for size 8.
        cAlbumObjectDraw.m_SATUEIBIFontSizeIndex = cDrawPicture.retFontListIndex(8)
        cAlbumObjectDraw.m_SATUEIBIBackColorIndex = 31
        cAlbumObjectDraw.m_SATUEIBIFontColorIndex = 39

        m_FlagWow64bit = Is64BitOS()

        PageStripeWidth = 2

        Call ControlSetting()

        ' ***** 印刷用の変数を設定する *****
        ' 印刷ページ設定の初期化
        m_PrintPageSelect = PageSelect.MM_AllPage

        ' ページスライドバーの描画が指示されているときスライドバーのイメージを消す
        m_hViewBitmap(0) = 0
        ' Both slide bar bitmap handles are zeroed.
        m_hViewBitmap(1) = 0

        ' ページタイトルバーの高さ
        Panel2Width = 1 * CMillToPixelX

        ' Zeroes every page-view bitmap handle up to the array's upper bound.
        For tmpIndex = 0 To GetUbound(m_hPageViewBitmap, 0) Step 1
            m_hPageViewBitmap(tmpIndex) = 0
        Next tmpIndex

        m_FlagFirstTimePrint = True

        m_FlagStepByStepInput = True
    End Sub

    Private Function IsWow64() As Boolean

        Dim fnPtr As IntPtr
        Dim procHandle As IntPtr
        Dim retVal As Boolean

        ' IsWow64Process is looked up at run time; if kernel32 does not export it, the result is
        ' False.
        fnPtr = cAPIFunctions.GetProcAddress(GetModuleHandle("Kernel32.dll"), "IsWow64Process")
        If fnPtr = IntPtr.Zero Then
            Return False
        End If
        procHandle = Process.GetCurrentProcess.Handle

        ' The API's answer is returned only when the call succeeds; a failed call gives False.
        If cAPIFunctions.IsWow64Process(procHandle, retVal) Then
            Return retVal
        End If

        Return False

    End Function

    Public Function Is64BitOS() As Boolean

        ' A 4-byte pointer means a 32-bit process, which runs on a 64-bit OS only under WOW64. An
        ' 8-byte pointer is itself a 64-bit process. Any other size gives False.
        If IntPtr.Size = 4 Then ' 32bit 
            If IsWow64() Then
                Return (True)
            Else
                Return (False)
            End If

        ElseIf IntPtr.Size = 8 Then
            Return (True)

        End If

        Return (False)

    End Function


    Public Sub CheckDefaultPrinter(ByVal PrinterName As String)

        Dim strPrinter As String = String.Empty

        Try
            ' Names are compared case-insensitively. If none matches, strPrinter keeps the last
            ' installed name, so the same test is repeated after the loop.
            For Each strPrinter In System.Drawing.Printing. _
             PrinterSettings.InstalledPrinters
                If strPrinter.ToLower = PrinterName.ToLower Then
                    Exit For
                End If
            Next strPrinter
            If strPrinter.ToLower = PrinterName.ToLower Then
                ' Passes the installed printer's own spelling, not the caller's.
                SetDefaultPrinter(strPrinter)
            End If

        Catch exp As NotImplementedException
            ' WMI（System.Management）のない環境では既定のプリンタをそのままにする
        Catch exp As Exception
            MessageBox.Show(exp.Message, "IxvoRia", MessageBoxButtons.OK, _
            MessageBoxIcon.Warning)

        End Try

    End Sub

End Class
