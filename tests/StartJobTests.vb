Imports System.ComponentModel
Imports System.Reflection
Imports IxvoRia

' Opening an album (from the dialog, by drag & drop, from the command line), help, version, home
' page, exit, the start-up notices and the crash handler, through the main window.
Public Class StartJobTests

    ''' <summary>
    ''' Calls a control's protected On... method by name through reflection, as Windows would raise
    ''' the event. Nothing is pumped afterwards, so callers pump themselves when the handler's work
    ''' is posted.
    ''' </summary>
    Private Shared Sub Raise(ByVal c As Object, ByVal method As String, ByVal e As EventArgs)
        c.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ''' <summary>
    ''' The registry file under HOME lists the albums that are open. An empty string when the file
    ''' is absent lets Contains and DoesNotContain work before any album has been opened.
    ''' </summary>
    Private Shared ReadOnly Property Registry As String
        Get
            Dim file = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".winshim-registry")
            Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
        End Get
    End Property

    ' The colour on the X screen at the middle of a control.
    Private Shared Function ScreenColor(ByVal c As Control) As Color
        ' Copies one screen pixel at the control's centre, so the control must be shown and not
        ' covered when this runs.
        Using bmp As New Bitmap(1, 1)
            Using g = Graphics.FromImage(bmp)
                g.CopyFromScreen(c.PointToScreen(New Point(c.Width \ 2, c.Height \ 2)), Point.Empty, New Size(1, 1))
            End Using
            Return bmp.GetPixel(0, 0)
        End Using
    End Function

    <Fact>
    Public Sub OpenButton_OpensTheAlbumChosenInTheDialog_AndCancelKeepsIt()
        Dim f = ProgramFixture.Main
        Dim alm = MakeTestAlbum()
        Dialogs.Clear()
        ' the watchdog types the path into Mono's file dialog and presses its open button
        Answer = Function(d) FillFileDialog(Of OpenFileDialog)(d, alm)
        ' Answer is cleared in Finally, so the second click further down finds no watchdog answer
        ' and its dialog is cancelled.
        Try
            f.開くToolStripButton1.PerformClick()
        Finally
            Answer = Nothing
        End Try
        ' The wait lets the album load and the pages draw before the screen is sampled.
        Pump(500)
        Assert.Empty(Dialogs)
        Assert.Equal(alm, cPublicVar.m_AlbumPath)
        ' Index 0 is skipped, so the album's first two pictures are at indexes 1 and 2.
        Assert.Equal({"a.jpg", "b.jpg"}, cPublicVar.PicArray.Skip(1).Take(2).ToArray())
        Assert.Contains(alm, Registry)
        ' the first page shows a.jpg (red) and b.jpg (blue)
        Assert.True(ScreenColor(f.ExPic(0)).R > 200 AndAlso ScreenColor(f.ExPic(0)).B < 60)
        Assert.True(ScreenColor(f.ExPic(1)).B > 200 AndAlso ScreenColor(f.ExPic(1)).R < 60)

        ' Only the cancelled dialog should be recorded; its text carries the dialog title.
        f.開くToolStripButton1.PerformClick()   ' the watchdog cancels the dialog
        Assert.Contains("アルバムデータファイルを開く", Assert.Single(Dialogs))
        Assert.Equal(alm, cPublicVar.m_AlbumPath)
    End Sub

    <Fact>
    Public Sub AnAlbumDroppedOnTheDropMessage_Opens_OtherFilesAreRefused()
        Dim f = ProgramFixture.Main
        Dim alm = MakeTestAlbum()
        Dim txt = IO.Path.ChangeExtension(alm, ".txt")
        IO.File.WriteAllText(txt, "")
        ' The effect starts as Copy, so finding None afterwards proves the handler refused the
        ' .txt file.
        Dim refused As New DragEventArgs(New DataObject(DataFormats.FileDrop, {txt}), 0, 0, 0, DragDropEffects.All, DragDropEffects.Copy)
        Raise(f.lblMessage, "OnDragEnter", refused)
        Assert.Equal(DragDropEffects.None, refused.Effect)

        ' Here the effect starts as None, so Copy proves the album was accepted. The drag enters
        ' over PageBackPanel, but the drop lands on lblMessage.
        Dim drop As New DragEventArgs(New DataObject(DataFormats.FileDrop, {alm}), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
        Raise(f.PageBackPanel, "OnDragEnter", drop)
        Assert.Equal(DragDropEffects.Copy, drop.Effect)
        Dialogs.Clear()
        Raise(f.lblMessage, "OnDragDrop", drop)
        Pump(500)
        Assert.Empty(Dialogs)
        Assert.Equal(alm, cPublicVar.m_AlbumPath)
        Assert.Equal({"タイトル1", "タイトル2"}, cPublicVar.TitleArray.Skip(1).Take(2).ToArray())
    End Sub

    ' The program started as "IxvoRia.exe album.alm" (its own process, its own HOME) registers the
    ' album as open once it has read it.
    <Fact>
    Public Sub StartedWithAnAlbumOnTheCommandLine_OpensIt()
        Dim alm = MakeTestAlbum()
        Dim home = IO.Path.Combine(IO.Path.GetDirectoryName(alm), "home")
        IO.Directory.CreateDirectory(home)
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        ' Mono runs the program's exe with the mono.config from the test folder and the album path
        ' as its one argument.
        Dim psi As New ProcessStartInfo("mono", String.Format("--config ""{0}"" ""{1}"" ""{2}""",
            IO.Path.Combine(dir, "mono.config"), IO.Path.Combine(dir, "IxvoRia.exe"), alm)) With {.UseShellExecute = False}
        ' Giving the child its own HOME keeps its registry file apart from the one this process
        ' reads.
        psi.EnvironmentVariables("HOME") = home
        Dim reg = IO.Path.Combine(home, ".winshim-registry")
        Using p = Process.Start(psi)
            Try
                Dim sw = Stopwatch.StartNew()
                While sw.Elapsed.TotalSeconds < 60 AndAlso Not p.HasExited AndAlso
                      Not (IO.File.Exists(reg) AndAlso IO.File.ReadAllText(reg).Contains(alm))
                    Threading.Thread.Sleep(200)
                End While
                Assert.False(p.HasExited)
                Assert.Contains(alm, IO.File.ReadAllText(reg))
            Finally
                ' The child is killed in every case, so no second program instance outlives the
                ' test.
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub

    ' A cover with no title candidates (count 0) goes straight on to the cover item candidates.
    <Fact>
    Public Sub AnAlbumWithoutCoverTitles_OpensWithItsCoverItems()
        Dim alm = MakeTestAlbum()
        Dim alb = IO.Path.Combine(IO.Path.GetDirectoryName(alm), "01テスト.alb")
        Dim sjis = Text.Encoding.GetEncoding("shift_jis")
        ' In the Shift-JIS .alb, the block of count "1", the title "工事写真帳" and its
        ' "###############" terminator is replaced by the count "0", leaving no title candidates.
        IO.File.WriteAllText(alb, IO.File.ReadAllText(alb, sjis).Replace(vbCrLf & "1" & vbCrLf & "工事写真帳" & vbCrLf & "###############" & vbCrLf, vbCrLf & "0" & vbCrLf), sjis)
        Dialogs.Clear()
        OpenAlbum(alm)
        Assert.Empty(Dialogs)
        Assert.Empty(cPublicVar.CoverTitleCandidates)
        Assert.Equal({"(空白)", "社名ロゴマーク", "工事名称"}, cPublicVar.CoverItemCandidates)
    End Sub

    <Fact>
    Public Sub Help_WithoutItsFileSaysSo_WithItOpensTheViewer()
        Dim f = ProgramFixture.Main
        Dim chm = IO.Path.Combine(IxvoRia.My.MyProject.Application.Info.DirectoryPath, "IxvoRia.chm")
        Dialogs.Clear()
        f.mnuZalrazoHelp.PerformClick()
        Assert.Contains("ヘルプファイルが見つかりません。", Assert.Single(Dialogs))

        ' An empty file at the application's path is enough for the help to be found; it is
        ' deleted in Finally so the missing-file case holds for later runs.
        IO.File.WriteAllText(chm, "")
        Try
            Dialogs.Clear()
            f.mnuZalrazoHelp.PerformClick()
            Pump(300)
            Assert.Empty(Dialogs)
        Finally
            IO.File.Delete(chm)
        End Try
    End Sub

    <Fact>
    Public Sub VersionInfo_ShowsTheProgramVersion()
        Dim f = ProgramFixture.Main
        Dialogs.Clear()
        f.バージョン情報ToolStripMenuItem.PerformClick()
        Assert.StartsWith("frmVersion:", Assert.Single(Dialogs))
        Assert.Equal("ver1.07", IxvoRia.My.MyProject.Forms.frmVersion.lblVersion.Text)
    End Sub

    ' PATH holds the xdg-open stand-in (tests/run-tests.sh), so no browser starts.
    <Fact>
    Public Sub HomePage_IsHandedToTheDesktopWithoutAnError()
        Dim f = ProgramFixture.Main
        Dialogs.Clear()
        f.ホームページにＧＯToolStripMenuItem.PerformClick()
        Assert.Empty(Dialogs)
    End Sub

    <Fact>
    Public Sub Closing_WritesTheSettings_AndDropsTheAlbumFromTheRegistry()
        Dim f = ProgramFixture.Main
        Dim alm = MakeTestAlbum()
        OpenAlbum(alm)
        Assert.Contains(alm, Registry)
        ' The settings file is deleted first, so what is read back below can only have been
        ' written by the closing handler.
        Dim ini = IO.Path.Combine(cDrawPicture.GetSettingFileFolderPath(), "IxvoRiaOption.ini")
        IO.File.Delete(ini)

        ' the close box raises FormClosing; the main window itself stays for the other tests
        Raise(f, "OnFormClosing", New FormClosingEventArgs(CloseReason.UserClosing, False))

        Assert.DoesNotContain(alm, Registry)
        Dim lines = IO.File.ReadAllLines(ini, Text.Encoding.GetEncoding("shift_jis"))
        Assert.Equal("Ver1.07", lines(0))
        Assert.Equal(IO.Path.GetDirectoryName(alm), lines(8).TrimEnd("/"c, "\"c))
    End Sub

    <Fact>
    Public Sub StartUpNotices_NewerVersionIsAnnounced_NetworkNoticeCanBeTurnedOff()
        Dim f = ProgramFixture.Main
        Dim info = IO.Path.Combine(cDrawPicture.GetSettingFileFolderPath(), "UpdateInfoFile.txt")
        ' Writes the version file as a finished download would, then calls the completion handler
        ' directly with no error and not cancelled.
        Dim downloaded = Sub(version As String)
                             IO.File.WriteAllText(info, version & vbCrLf, Text.Encoding.GetEncoding("shift_jis"))
                             GetType(frmAlbum).GetMethod("downloadClient_DownloadFileCompleted", BindingFlags.NonPublic Or BindingFlags.Instance) _
                                 .Invoke(f, {Nothing, New AsyncCompletedEventArgs(Nothing, False, Nothing)})
                         End Sub
        Dialogs.Clear()
        ' A version equal to the program's own shows nothing; in both cases the file is expected
        ' to be gone afterwards.
        downloaded("1.07")
        Assert.Empty(Dialogs)
        Assert.False(IO.File.Exists(info))
        ' "1.1" is expected to count as newer than 1.07, since 1.10 is above 1.07, so the notice
        ' dialog appears.
        downloaded("1.1")
        Assert.StartsWith("frmNewVersionNotice:", Assert.Single(Dialogs))
        Assert.False(IO.File.Exists(info))

        Using notice As New frmNetworkAvailableNoticeShow
            notice.Show()
            notice.Check1.Checked = True
            notice.btnOK.PerformClick()
        End Using
        Assert.False(cPublicVar.m_FlagNetworkAvailableNoticeShow)
        ' The flag is shared, so it is turned back on for the tests that follow.
        cPublicVar.m_FlagNetworkAvailableNoticeShow = True
    End Sub

    ' ErrorHandle ends the program with Application.Exit; a new main window is shown afterwards.
    <Fact>
    Public Sub AnUnhandledError_ShowsTheExceptionDialog_AndEndsTheProgram()
        Dim f = ProgramFixture.Main
        Dim detail As String = Nothing
        Answer = Function(d)
                     If TypeOf d Is frmExceptionDialog Then detail = CType(d, frmExceptionDialog).txtDetail.Text
                     Return False
                 End Function
        Dialogs.Clear()
        Try
            ' OnThreadException raises Application.ThreadException, which the program's crash
            ' handler receives.
            Application.OnThreadException(New InvalidOperationException("テスト用の例外"))
            Pump(500)
            Assert.StartsWith("frmExceptionDialog:", Assert.Single(Dialogs))
            Assert.StartsWith("テスト用の例外", detail)
            Assert.True(f.IsDisposed)
        Finally
            Answer = Nothing
            ' My.Forms hands back a new frmAlbum once the old one is disposed. Showing it and
            ' pumping leaves a live main window for the other tests.
            IxvoRia.My.MyProject.Forms.frmAlbum.Show()
            Pump(1500)
        End Try
    End Sub

End Class
