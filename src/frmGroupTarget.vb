''' <summary>
''' Lets the user choose which non-blank album groups to print or save to Excel, and records that
''' choice in shared cPublicVar state for the caller. On load it fills a checked ListView with one
''' row per non-blank album tab, showing the group name, photo count and paper. Q remembers which
''' tab each row came from. Rows are pre-checked from the previous selection, from the current tab
''' on a first print, or all at once. Next requires at least one checked row, clears every tab's
''' output flag and name, then writes the checked rows back through Q. cDrawPicture.m_ReturnDialog
''' stays Cancel unless Next succeeds.
''' </summary>
Public Class frmGroupTarget

    ''一時フォルダパスのインデックス保存
    Private Q() As Integer

    ''''キャンセル・クリック
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Call cAlbum1.DoOpacity(Me)
        ' Load already set Cancel; setting it here keeps the result Cancel even if something
        ' changed it since.
        cDrawPicture.m_ReturnDialog = DialogResult.Cancel
        Me.Close()
    End Sub

    ''''次へ・クリック
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Dim m_i As Integer
        Dim flag_check As Boolean

        ' Validation runs before any shared state is touched, so a refused Next leaves the dialog
        ' open and cPublicVar unchanged.
        flag_check = False
        For m_i = 0 To ListView1.Items.Count - 1
            If ListView1.Items(m_i).Checked Then
                flag_check = True
                Exit For
            End If
        Next m_i
        If flag_check = False Then
            MessageBox.Show("グループが選択されていません。グループは1つ以上選択して下さい。", "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Call cAlbum1.DoOpacity(Me)
        cDrawPicture.m_ReturnDialog = DialogResult.OK

        ' Every tab is reset first, so unchecked tabs and blank tabs without a row end up False
        ' and empty rather than keeping an earlier run's values.
        For m_i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
            cPublicVar.m_GroupTabOutPut(m_i) = False
            cPublicVar.m_SelectedGroupName(m_i) = String.Empty
        Next m_i

        For m_i = 0 To ListView1.Items.Count - 1
            If ListView1.Items(m_i).Checked Then
                ' Q maps the row to its tab. With tabs 0 to 3 and tab 1 blank, Q is {0,2,3}, so
                ' checking row 1 marks tab 2.
                cPublicVar.m_GroupTabOutPut(Q(m_i)) = True
                cPublicVar.m_SelectedGroupName(Q(m_i)) = ListView1.Items(m_i).Text
            End If
        Next m_i

        cPublicVar.m_FlagPageNumSequence = CheckPageNumSequence.Checked
        ' Clearing the first-time flag makes later print openings restore the remembered names
        ' instead of checking only the current tab.
        cPublicVar.m_FlagFirstTimePrint = False

        Me.Close()
    End Sub

    ''全選択クリック
    Private Sub btnAllSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAllSelect.Click
        Dim m_i As Integer

        For m_i = 0 To ListView1.Items.Count - 1
            ListView1.Items(m_i).Checked = True
        Next m_i

    End Sub


    Private Sub btnAllReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAllReset.Click
        Dim m_i As Integer

        For m_i = 0 To ListView1.Items.Count - 1
            ListView1.Items(m_i).Checked = False
        Next m_i

    End Sub

    ''' <summary>
    ''' Runs for every close, including after both buttons call Close, so those paths reach
    ''' DoOpacity twice.
    ''' </summary>
    Private Sub frmGroupTarget_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Call cAlbum1.DoOpacity(Me)
        Q = Nothing
    End Sub

    ''' <summary>
    ''' Inverse of Q by linear search: returns the row showing tab Index, or -1 when that tab is
    ''' blank and has no row. With Q = {0,2,3}, ArcQ(3) gives 2 and ArcQ(1) gives -1.
    ''' </summary>
    Private Function ArcQ(ByVal Index As Integer) As Integer
        Dim m_i As Integer

        For m_i = 0 To cDrawPicture.GetUbound(Q, 0)
            If Index = Q(m_i) Then
                Return m_i
            End If
        Next m_i

        Return -1
    End Function

    Private Sub frmGroupTarget_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim SuffixColumn1 As Integer
        Dim SuffixColumn2 As Integer
        Dim SuffixColumn3 As Integer

        Dim m_FileCount As Integer
        Dim paperSize As String
        Dim folderPath As String
        Dim m_i As Integer
        Dim m_j As Integer
        Dim j As Integer
        Dim SendingWidth As Integer
        Dim arrTemp() As Integer
        Dim FirstTimeGroupNum As Integer

        Opacity = 100
        ' Defaulting to Cancel means any close other than a successful Next reports Cancel.
        cDrawPicture.m_ReturnDialog = DialogResult.Cancel

        If cPublicVar.m_OutPutTarget = cPublicVar.EnumOutPut.MM_Print Then
            Me.Icon = My.Resources.アルバム印刷
            Label1.Text = "印刷するグループを下記から選択し、「次へ」ボタンを押してください。"
            Me.Text = "印刷の対象グループ"
            CheckPageNumSequence.Text = "複数グループを印刷する際、ページ番号は累計番号とする。"
        Else
            Me.Icon = My.Resources.EXCEL2010
            Label1.Text = "Excel保存するグループを下記から選択し、「次へ」ボタンを押してください。"
            Me.Text = "Excel保存の対象グループ"
            CheckPageNumSequence.Text = "複数グループを保存する際、ページ番号は累計番号とする。"
        End If
        CheckPageNumSequence.Checked = cPublicVar.m_FlagPageNumSequence
        ' The sequence checkbox keeps its saved value but can only be changed while
        ' m_FlagShowNumber is set.
        If cPublicVar.m_FlagShowNumber Then
            CheckPageNumSequence.Enabled = True
            Label2.Enabled = True
        Else
            CheckPageNumSequence.Enabled = False
            Label2.Enabled = False
        End If

        With ListView1
            .Items.Clear()
            .BeginUpdate()
            .CheckBoxes = True
            .Visible = False

            .BorderStyle = BorderStyle.Fixed3D
            .MultiSelect = True
            .FullRowSelect = False
            .View = View.Details
            .HideSelection = True

            SendingWidth = .Width()

            Call .Columns.Clear()
            ' The first column gets half the width, the second a quarter, and the third the rest
            ' of the client width less 2. For a width of 400 and a client width of 396 this gives
            ' 200, 100 and 94.
            SuffixColumn1 = SendingWidth * 0.5
            Call .Columns.Add("グループ名", SuffixColumn1, HorizontalAlignment.Left)
            SuffixColumn2 = SendingWidth * 0.25
            Call .Columns.Add("写真枚数", SuffixColumn2, HorizontalAlignment.Center)
            SuffixColumn3 = ListView1.ClientRectangle.Width - SuffixColumn1 - SuffixColumn2 - 2
            Call .Columns.Add("用紙", SuffixColumn3, HorizontalAlignment.Center)

            m_j = 0
            ' Blank groups are skipped, so the row counter m_j can fall behind the tab counter
            ' m_i, and Q records that gap. The photo count stays 0 when the group's temp folder
            ' does not exist.
            For m_i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
                If Not cAlbumMultiShow.IsAlbumGroupBlank(m_i) Then
                    folderPath = cAlbumMultiShow.GetAlbumTempDataFolderPath(m_i)
                    m_FileCount = 0
                    If cAlbum1.DirectoryExists(folderPath) Then
                        m_FileCount = frmAlbum.FileCount(folderPath)
                    End If

                    Call .Items.Add(cAlbumMultiShow.GetAlbumGroupName(m_i))
                    Call .Items(m_j).SubItems.Add(m_FileCount.ToString)
                    paperSize = cAlbumAddPreview.GetPaperSizeAndOrientationFromFlagSelectedPaper(cAlbumMultiShow.GetAlbumFlagSelectedPaper(m_i))
                    Call .Items(m_j).SubItems.Add(paperSize)

                    ' Q grows by one per row, so its upper bound always equals the last row index.
                    ReDim Preserve Q(m_j)
                    Q(m_j) = m_i
                    m_j += 1

                End If
            Next m_i

            'ListView選択済のインデックス取得する
            arrTemp = Nothing
            ' arrTemp collects the rows whose name equals the name saved for that row's tab in a
            ' previous run; a group renamed since then is not matched.
            j = 0
            For m_i = 0 To ListView1.Items.Count - 1
                If ListView1.Items(m_i).Text = cPublicVar.m_SelectedGroupName(Q(m_i)) Then
                    ReDim Preserve arrTemp(j)
                    arrTemp(j) = m_i
                    j += 1
                End If
            Next m_i

            'ListView選択済のインデックス判別する
            If cPublicVar.m_OutPutTarget = cPublicVar.EnumOutPut.MM_Print Then
                ' On the first print only the current tab's row is checked, or every row when that
                ' tab is blank and ArcQ returns -1.
                If cPublicVar.m_FlagFirstTimePrint Then
                    FirstTimeGroupNum = ArcQ(cAlbumMultiShow.m_AlbumTabIndex)
                    If FirstTimeGroupNum <> -1 Then
                        .Items(FirstTimeGroupNum).Checked = True
                    Else
                        For j = 0 To ListView1.Items.Count - 1
                            .Items(j).Checked = True
                        Next j
                    End If
                Else
                    ' Later prints restore the matched rows and fall back to checking every row
                    ' when none matched.
                    If cDrawPicture.GetUbound(arrTemp, 0) >= 0 Then
                        For j = 0 To cDrawPicture.GetUbound(arrTemp, 0)
                            .Items(arrTemp(j)).Checked = True
                        Next j
                    Else
                        For j = 0 To ListView1.Items.Count - 1
                            .Items(j).Checked = True
                        Next j
                    End If
                End If
            Else
                ' Excel saves never use the first-time rule; they restore saved rows or check all.
                If cDrawPicture.GetUbound(arrTemp, 0) >= 0 Then
                    For j = 0 To cDrawPicture.GetUbound(arrTemp, 0)
                        .Items(arrTemp(j)).Checked = True
                    Next j
                Else
                    For j = 0 To ListView1.Items.Count - 1
                        .Items(j).Checked = True
                    Next j
                End If
            End If

            .EndUpdate()
            .Visible = True
            .Refresh()

            ' The list is tall enough for m_AlbumTabNum rows plus three, counting blank tabs too,
            ' measured from the first item's top. The buttons, checkbox and Label2 are then
            ' stacked below it, and the form height follows Label2.
            ListView1.Height = ListView1.Items(0).Bounds.Top + ListView1.Items(0).Bounds.Height * (cAlbumMultiShow.m_AlbumTabNum + 3)

            btnNext.Top = ListView1.Top + ListView1.Height
            ' Cancel sits directly above Next with a 6-pixel gap.
            btnCancel.Top = btnNext.Top - btnCancel.Height - 6
            CheckPageNumSequence.Top = ListView1.Top + ListView1.Height + 6 + 2
            CheckPageNumSequence.Left = ListView1.Left
            Label2.Top = CheckPageNumSequence.Top + CheckPageNumSequence.Height + 3
            Me.Height = Label2.Top + Label2.Height + SystemInformation.CaptionHeight + 18
            Me.Refresh()
        End With

    End Sub

    Private Sub ListView1_DrawColumnHeader(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawListViewColumnHeaderEventArgs) Handles ListView1.DrawColumnHeader
        CustomDrawColumnHeader(sender, e)
    End Sub

    ''' <summary>
    ''' Header text is drawn left-aligned and vertically centred, offset 20 pixels right and 1 pixel
    ''' up from the header bounds.
    ''' </summary>
    Private Sub CustomDrawColumnHeader(ByVal lvw As ListView, ByVal e As DrawListViewColumnHeaderEventArgs)
        Dim G As StringFormat = New StringFormat
        G.Alignment = StringAlignment.Near
        G.LineAlignment = StringAlignment.Center

        e.DrawBackground()
        Dim FontNew As Font = e.Font
        Dim bound As Rectangle = e.Bounds
        bound.Offset(20, -1)
        e.Graphics.DrawString(e.Header.Text, FontNew, Brushes.Black, bound, G)
        G.Dispose()
    End Sub

    Private Sub ListView1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView1.ItemCheck

    End Sub

    ''' <summary>
    ''' Row under the latest mouse press, or -1 when the press hit empty space; SelectedIndexChanged
    ''' reads it.
    ''' </summary>
    Private ListViewMouseDownIndex As Integer

    Private Sub ListView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseDown
        Dim eachItem As ListViewItem = ListView1.GetItemAt(e.X, e.Y)

        If Not eachItem Is Nothing Then
            ListViewMouseDownIndex = eachItem.Index
        Else
            ListViewMouseDownIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Selected rows are checked only when the last press landed on an item; selection changes
    ''' never uncheck a row.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        Dim m_i As Integer
        If ListViewMouseDownIndex <> -1 Then
            For m_i = 0 To ListView1.SelectedIndices.Count - 1
                ListView1.Items(ListView1.SelectedIndices(m_i)).Checked = True
            Next m_i
        End If
    End Sub

    Private Sub btnNext_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles btnNext.Paint
        cAlbum1.btnOKDrawIcon(sender, e.Graphics)
    End Sub

    Private Sub btnCancel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles btnCancel.Paint
        cAlbum1.btnCancelDrawIcon(sender, e.Graphics)
    End Sub
End Class
