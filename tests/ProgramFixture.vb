Imports System.Reflection
Imports IxvoRia

' Starts the program's main form once per test run, as the application framework does (default
' instance frmAlbum, Show → Load and Shown), and opens the test album. A timer closes any modal
' dialog (MessageBox or one of the program's forms) and records it, so that a dialog fails a test
' instead of blocking the run.
Public Module ProgramFixture

    Public ReadOnly Dialogs As New List(Of String)
    ' A test can answer a modal dialog itself: Answer gets it first and returns True when it did.
    Public Answer As Func(Of Form, Boolean)
    Private WithEvents Watch As Timer

    Public ReadOnly Property Main As frmAlbum
        Get
            If Watch Is Nothing Then
                Watch = New Timer With {.Interval = 300}
                Watch.Start()
                IxvoRia.My.MyProject.Forms.frmAlbum.Show()
                Pump(1500)
            End If
            Return IxvoRia.My.MyProject.Forms.frmAlbum
        End Get
    End Property

    ' Runs the message loop for a while (paints, timers, Shown).
    Public Sub Pump(ByVal ms As Integer)
        Dim sw = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ' Copies the test album to a new folder with its two pictures (a.jpg 400x300 red,
    ' b.jpg 300x400 blue) and returns the .alm path.
    Public Function MakeTestAlbum() As String
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "album-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Dim src = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ProgramFixture).Assembly.Location), "data", "album")
        For Each f In IO.Directory.GetFiles(src)
            IO.File.Copy(f, IO.Path.Combine(dir, IO.Path.GetFileName(f)))
        Next
        SavePicture(IO.Path.Combine(dir, "a.jpg"), 400, 300, Color.Red)
        SavePicture(IO.Path.Combine(dir, "b.jpg"), 300, 400, Color.Blue)
        Return IO.Path.Combine(dir, "Test.alm")
    End Function

    Public Sub SavePicture(ByVal path As String, ByVal w As Integer, ByVal h As Integer, ByVal c As Color)
        Using bmp As New Bitmap(w, h)
            Using g = Graphics.FromImage(bmp)
                g.Clear(c)
            End Using
            bmp.Save(path, Imaging.ImageFormat.Jpeg)
        End Using
    End Sub

    ' Rewrites an album file (.alm or .alb: Shift_JIS lines, CRLF) after edit has changed its lines.
    Public Sub EditAlbumFile(ByVal path As String, ByVal edit As Action(Of String()))
        Dim sjis = Text.Encoding.GetEncoding("shift_jis")
        Dim lines = IO.File.ReadAllLines(path, sjis)
        edit(lines)
        IO.File.WriteAllText(path, String.Join(vbCrLf, lines) & vbCrLf, sjis)
    End Sub

    ' Answers Mono's file dialog of type T: types the path into it and presses its open/save button.
    ' False when d is not such a dialog.
    Public Function FillFileDialog(Of T As FileDialog)(ByVal d As Form, ByVal path As String) As Boolean
        Dim dlg = TryCast(d.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(d), T)
        If dlg Is Nothing Then Return False
        Dim field = Function(n As String) GetType(FileDialog).GetField(n, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg)
        CType(field("fileNameComboBox"), ComboBox).Text = path
        CType(field("openSaveButton"), Button).PerformClick()
        Return True
    End Function

    ' Opens an album through the main form as the command line and drag & drop do.
    Public Sub OpenAlbum(ByVal almPath As String)
        Main.ReadAlbumFile(almPath)
        Pump(1000)
    End Sub

    Private Sub Watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watch.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.Modal AndAlso Answer IsNot Nothing AndAlso Answer(f) Then Continue For
            If f.Modal Then
                Dim text = TryCast(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f), String)
                Dialogs.Add(f.Name & ": " & f.Text & " " & text)
                f.DialogResult = DialogResult.Cancel
                f.Close()
            End If
        Next
    End Sub

End Module
