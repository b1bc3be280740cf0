' Shows the Excel export settings, copying shared settings (page selection, page range, sheet
' mode, save style, cover, comment type, file size) into the controls on Load and writing them
' back only when OK passes its checks. Pages appear to the user numbered from m_PageStartNum, but
' m_strExcelPageRange and the page numbers passed to the comment check are counted from 1, so
' values are shifted by m_PageStartNum - 1 in both directions. Load sets m_ReturnDialog to Cancel,
' and only btnOK_Click sets it to OK. FlagFormShown stays False until Shown, so the option
' handlers ignore the control changes Load makes. FlagCombo does the same for the save-style combo
' while Load fills it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class frmExcelSave
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True only while Load fills ComboSaveStyle. It makes ComboSaveStyle_SelectedIndexChanged
    ''' return at once, so filling the list neither moves focus to btnOK nor rewrites
    ''' LabelSaveStyle2.
    ''' </summary>
    Dim FlagCombo As Boolean
    ''' <summary>
    ''' False from the start of Load until Shown. The radio and cover CheckedChanged handlers return
    ''' at once while it is False, so Load can set checked states without their side effects.
    ''' </summary>
    Dim FlagFormShown As Boolean
    ''' <summary>
    ''' Shown in LabelSaveStyle2 when ComboSaveStyle index 0 is chosen. The next constant is shown
    ''' for index 1.
    ''' </summary>
    Const strPageFolderMessage As String = "(ExcelではA3片面印刷形式となります)"
    Const strPageRollMessage As String = "(ExcelではA4両面印刷形式となります)"


    ''' <summary>
    ''' Icon drawing for both buttons is done by cAlbum1 on the button's own Graphics.
    ''' </summary>
    Private Sub btnOK_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles btnOK.Paint
        cAlbum1.btnOKDrawIcon(sender, e.Graphics)
    End Sub

    Private Sub btnCancel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles btnCancel.Paint
        cAlbum1.btnCancelDrawIcon(sender, e.Graphics)
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        frmExcelHelp.ShowDialog()

    End Sub

    ''' <summary>
    ''' Stores the dialog's choices in the shared settings and closes the form. Any failed page
    ''' check or a Retry from the comment dialog exits early, and the shared settings are left as
    ''' they were.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        '頁指定されたかチェック
        Dim LeftStartPage As Integer
        Dim RightEndPage As Integer
        Dim FlagPrintSet As Boolean

        '頁指定時の定型メッセージ
        Const PageErrorMessage1 As String = "ページ指定が適切ではありません。"
        ' Upper limit in displayed numbering: 10 pages starting at 5 gives 14. The same expression
        ' bounds the spinners in Load.
        Dim PageErrorMessage2 As String = "1から" & (m_TotalpageNum + m_PageStartNum - 1).ToString & "までの数値を指定して下さい。"

        'Excel用の頁選択内容を設定
        If OptAllPage.Checked Then

            m_ExcelPageSelect = PageSelect.MM_AllPage
        ElseIf OptShownPage.Checked Then
            m_ExcelPageSelect = PageSelect.MM_ShownPage

            '左右頁の数値を設定
            If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
                ' Both branches use m_PageNumL. Only a non-single layout with m_PageNumL of 0
                ' falls back to page 1. Start and end are the same page, counted from 1 with no
                ' m_PageStartNum shift.
                RightEndPage = m_PageNumL
            ElseIf m_PageNumL <> 0 Then
                RightEndPage = m_PageNumL
            Else
                RightEndPage = 1
            End If
            LeftStartPage = RightEndPage

        Else
            m_ExcelPageSelect = PageSelect.MM_IndicatedPage
            '頁指定が適切かチェック
            If UpDownPageFrom.Value > UpDownPageTo.Value Then
                UpDownPageFrom.Select()
                UpDownPageTo.Select()
                MessageBox.Show(PageErrorMessage1, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If UpDownPageFrom.Value = 0 Then
                UpDownPageFrom.Select()
                MessageBox.Show(PageErrorMessage2, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If UpDownPageTo.Value = 0 Then
                UpDownPageTo.Select()
                MessageBox.Show(PageErrorMessage2, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If UpDownPageFrom.Value > m_TotalpageNum + m_PageStartNum - 1 Then
                UpDownPageFrom.Select()
                MessageBox.Show(PageErrorMessage2, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If UpDownPageTo.Value > m_TotalpageNum + m_PageStartNum - 1 Then
                UpDownPageTo.Select()
                MessageBox.Show(PageErrorMessage2, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            '頁指定がされている場合、頁数に変換して数値を設定
            Dim strFrom As String = (UpDownPageFrom.Value - (m_PageStartNum - 1)).ToString
            Dim strJoin As String = "-"
            Dim strTo As Decimal = (UpDownPageTo.Value - (m_PageStartNum - 1))
            m_strExcelPageRange = strFrom & strJoin & strTo.ToString

            '左右頁の数値を設定
            LeftStartPage = CInt(UpDownPageFrom.Value - (m_PageStartNum - 1))
            RightEndPage = CInt(UpDownPageTo.Value - (m_PageStartNum - 1))

        End If

        ' The comment-text check runs only when comments are written separately with a margin. The
        ' cursor shows a wait cursor while it runs.
        If OptSeparate.Checked And CheckMargin.Checked Then

            Me.Cursor = Cursors.WaitCursor

            ' When the check returns False, a dialog asks how to go on. Retry keeps this form open
            ' for changes, and Cancel closes it. Any other result carries on with the save
            ' settings below.
            If cPrintExcelSaveCommentSeparate.IsCommentTextOverFlow(m_ExcelPageSelect, LeftStartPage, RightEndPage) = False Then
                Me.Cursor = Cursors.Default
                frmExcelSaveCommentTypeCheck.ShowDialog()
                If cDrawPicture.m_ReturnDialog = Windows.Forms.DialogResult.Retry Then
                    Exit Sub
                ElseIf cDrawPicture.m_ReturnDialog = Windows.Forms.DialogResult.Cancel Then
                    Me.Close()
                    Exit Sub
                End If
            End If
            Me.Cursor = Cursors.Default


        End If


        DoOpacity(Me)

        ' The printer is set only for m_FlagPaperSize 4. The report object is chosen by the Excel
        ' version: Xlsx for Excel 2007, Xls otherwise.
        If m_FlagPaperSize = 4 Then
            If m_ExcelVersion = EnumExcelVersion.mm_Excel2007 Then
                FlagPrintSet = PrintPreviewForm.XlsxReport1.Option.SetPrinter(False, PrinterDeviceName)
            Else
                FlagPrintSet = PrintPreviewForm.XlsReport1.Option.SetPrinter(False, PrinterDeviceName)
            End If
        End If

        ' Option2 means separate sheets with one group, and separate files per group when there
        ' are several groups. This matches the texts Load gives the options.
        If Option1.Checked Then
            m_CPSelection = EnumSheet.mm_OneSheet
        Else
            If Not IsMultiGroup() Then
                m_CPSelection = EnumSheet.mm_EverySheet
            Else
                m_CPSelection = EnumSheet.mm_GroupEveryFile
            End If
        End If

        ' The slider holds the file-size value. TextValue_TextChanged keeps it within 0 to 100.
        m_FileSizeValue = Slider1.Value

        ' Exactly one save-style flag is set only when the checkbox is both enabled and checked.
        ' Index 0 sets the folder style and any other index sets the roll style. Otherwise both
        ' flags are cleared.
        If chkSaveStyleChange.Enabled = False Or chkSaveStyleChange.Checked = False Then

            m_FlagPageFolderExcelSave = False
            m_FlagPageRollExcelSave = False


        Else
            If ComboSaveStyle.SelectedIndex = 0 Then
                m_FlagPageFolderExcelSave = True
                m_FlagPageRollExcelSave = False
            Else
                m_FlagPageRollExcelSave = True
                m_FlagPageFolderExcelSave = False
            End If
        End If


        If chkExcelOpen.Checked Then
            m_FlagExcelOpen = True
        Else
            m_FlagExcelOpen = False
        End If

        ' Saving the cover also turns m_FlagShowCover on. Unchecking the cover leaves
        ' m_FlagShowCover as it was.
        If chkSaveCover.Checked Then
            m_FlagSaveCover = True
            If m_FlagShowCover = False Then
                m_FlagShowCover = True
            End If
        Else
            m_FlagSaveCover = False
        End If

        m_FlagPrintTag = CheckSaveTag.Checked


        ' When the checkbox is disabled, the stored value is kept. Load has already cleared it if
        ' m_FlagShowNumber is False.
        If CheckGroupTitleShowNum.Enabled Then m_FlagGroupTitleShowNum = CheckGroupTitleShowNum.Checked


        m_FlagExcelSaveAsJPEG = CheckSaveAsJPEG.Checked
        m_FlagSATUEIBIExcelSaveAsPic = CheckSATUEIBI.Checked

        m_ExcelManualCorrect = ExcelManualCorrect.Value

        m_ProgressBarFrom = ProgressBarFrom.MM_PrintPreview
        m_ExcelManualCorrect = ExcelManualCorrect.Value
        If OptUnite.Checked Then
            m_ExcelSaveCommentType = EnumExcelSaveCommentType.MM_Unite
        Else
            m_ExcelSaveCommentType = EnumExcelSaveCommentType.MM_Separate
        End If
        m_FlagExcelSaveCommentMargine = CheckMargin.Checked
        ' This is the only place the result becomes OK, and it happens after every value has been
        ' stored.
        m_ReturnDialog = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' Only the result changes. The shared settings keep their previous values.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DoOpacity(Me)
        m_ReturnDialog = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmExcelSave_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Redraws the main album form after this dialog has covered it.
        frmAlbum.Refresh()
    End Sub

    Private Sub frmExcelSave_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        DoOpacity(Me)
    End Sub
    ''' <summary>
    ''' With several groups, page choice is locked to all pages and both spinners go to their
    ''' minimum. Both save-style flags are cleared as well. Load calls this after setting the
    ''' spinners and before building the save-style controls, so those controls then start unchecked
    ''' at index 0.
    ''' </summary>
    Private Sub SetOptPageByMultiGroup()

        '複数グループがある時は強制的に全選択
        If IsMultiGroup() Then
            OptAllPage.Enabled = False
            OptShownPage.Enabled = False
            OptSelectedPage.Enabled = False
            OptAllPage.Checked = True
            UpDownPageFrom.Enabled = False
            UpDownPageTo.Enabled = False
            Label5.Enabled = False
            UpDownPageFrom.Value = UpDownPageFrom.Minimum
            UpDownPageTo.Value = UpDownPageTo.Minimum
            m_FlagPageRollExcelSave = False
            m_FlagPageFolderExcelSave = False
        Else
            OptAllPage.Enabled = True
            OptShownPage.Enabled = True
            OptSelectedPage.Enabled = True
            ' With one group, the spinners and their label follow the "selected pages" option.
            UpDownPageFrom.Enabled = OptSelectedPage.Checked
            UpDownPageTo.Enabled = OptSelectedPage.Checked
            Label5.Enabled = OptSelectedPage.Checked

        End If

    End Sub

    ''' <summary>
    ''' Returns False as soon as any tab marked for output has a paper-size flag other than 0 or 3.
    ''' It returns True when every output tab has 0 or 3, and also when no tab is marked or there
    ''' are no tabs.
    ''' </summary>
    Private Function CanPageFolder() As Boolean
        Dim FlagPageSize As Integer
        For i As Integer = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
            If m_GroupTabOutPut(i) Then
                FlagPageSize = cAlbumMultiShow.tempAlbumFlagPaperSize(cAlbumMultiShow.GetAlbumIndex(i))
                If FlagPageSize <> 0 And FlagPageSize <> 3 Then
                    Return False

                End If

            End If

        Next
        Return True

    End Function

    ''' <summary>
    ''' Copies the shared settings into the controls and sizes the form. m_ReturnDialog is reset to
    ''' Cancel here.
    ''' </summary>
    Private Sub frmExcelSave_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim height As Single
        Dim strWinVersion As String
        Me.Opacity = 100

        FlagFormShown = False


        '複数グループがある時は強制的にEverySheetOneFileに選択(モードがEveryFileで複数Groupの時)
        If IsMultiGroup() = False Then
            If m_CPSelection = EnumSheet.mm_GroupEveryFile Then
                m_CPSelection = EnumSheet.mm_OneSheet
            End If
            Option1.Text = "すべてのページを一つのシートに展開する(但し、レイアウト毎に展開)"
            Option2.Text = "すべてのページを別々のシートに展開する"
        Else
            Option1.Text = "グループ毎に異なるシートに展開する。(シート名はグループ名とします)"
            Option2.Text = "グループ毎に個別のExcelファイルに保存。(ファイル名はグループ名とします)"
        End If

        '展開方法のオプションボタンをセット
        If m_CPSelection = EnumSheet.mm_OneSheet Then
            Option1.Checked = True
        Else
            Option2.Checked = True
        End If


        '左右頁の数値を設定
        Dim RightEndPage As Integer
        ' This page number is in displayed numbering, unlike in btnOK_Click. With m_PageNumL 3 and
        ' m_PageStartNum 5 it is 7.
        If LayoutType = cPublicVar.LayoutPage.SinglePage Then
            RightEndPage = m_PageNumL + m_PageStartNum - 1
        ElseIf m_PageNumL <> 0 Then
            RightEndPage = m_PageNumL + m_PageStartNum - 1
        Else
            RightEndPage = 1 + m_PageStartNum - 1
        End If
        '頁選択項目が指定頁だった場合にテキストボックスをセット
        OptAllPage.Enabled = True
        OptShownPage.Enabled = True
        OptSelectedPage.Enabled = True
        OptAllPage.Text = "すべて (全" & m_TotalpageNum.ToString & "ページ)"
        UpDownPageFrom.Enabled = True
        UpDownPageTo.Enabled = True
        Label5.Enabled = True
        Select Case m_ExcelPageSelect
            Case PageSelect.MM_AllPage
                '頁選択項目にオプションボタンをセット
                OptAllPage.Checked = True
                Label5.Enabled = False
                UpDownPageFrom.Enabled = False
                UpDownPageTo.Enabled = False
            Case PageSelect.MM_ShownPage
                '頁選択項目にオプションボタンをセット
                OptShownPage.Checked = True
                Label5.Enabled = False
                UpDownPageFrom.Enabled = False
                UpDownPageTo.Enabled = False
            Case PageSelect.MM_IndicatedPage
                '頁選択項目にオプションボタンをセット
                OptSelectedPage.Checked = True
                Label5.Enabled = True
                UpDownPageFrom.Enabled = True
                UpDownPageTo.Enabled = True
        End Select
        'OptShownPage
        OptShownPage.Text = "現在選択中のページ (" & RightEndPage.ToString & "ページ目)"
        'OptSelectedPage
        Try
            ' Spinner bounds are m_PageStartNum to m_PageStartNum + m_TotalpageNum - 1. An
            ' exception while setting them is ignored, and the earlier bounds stay.
            UpDownPageFrom.Maximum = m_TotalpageNum + m_PageStartNum - 1
            UpDownPageFrom.Minimum = 1 + m_PageStartNum - 1
        Catch

        End Try
        Try
            UpDownPageTo.Maximum = m_TotalpageNum + m_PageStartNum - 1
            UpDownPageTo.Minimum = 1 + m_PageStartNum - 1
        Catch
        End Try

        '最近選択された値があれば再表示する
        Dim PageStart As Integer        'From
        Dim PageTo As Integer           'To

        ' Restores the last range. With "3-5" and m_PageStartNum 5, From is 7 and To is 9. A
        ' single number fills both boxes. A range containing a comma falls back to the current
        ' page.
        If m_strExcelPageRange <> String.Empty Then
            Dim Ind1 As Integer = m_strExcelPageRange.IndexOf("-")
            Dim Ind2 As Integer = m_strExcelPageRange.IndexOf(",")
            If Ind2 = -1 Then
                If Ind1 > -1 Then
                    PageStart = Val(m_strExcelPageRange.Substring(0, Ind1)) + m_PageStartNum - 1
                    PageTo = Val(m_strExcelPageRange.Substring(Ind1 + 1)) + m_PageStartNum - 1
                Else
                    PageStart = Val(m_strExcelPageRange) + m_PageStartNum - 1
                    PageTo = Val(m_strExcelPageRange) + m_PageStartNum - 1

                End If

            Else
                PageStart = RightEndPage
                PageTo = RightEndPage
            End If
        Else
            PageStart = RightEndPage
            PageTo = RightEndPage
        End If

        ' Val yields 0 for text it cannot read. A result of 0 falls back to the current page.
        If PageStart = 0 Then
            PageStart = RightEndPage
        End If
        If PageTo = 0 Then
            PageTo = RightEndPage
        End If

        ' Clamps both values to the last page and keeps From no greater than To. The assignments
        ' below then stay within range when the data is consistent.
        If PageStart > m_TotalpageNum + m_PageStartNum - 1 Then PageStart = m_TotalpageNum + m_PageStartNum - 1
        If PageTo > m_TotalpageNum + m_PageStartNum - 1 Then PageTo = m_TotalpageNum + m_PageStartNum - 1
        If PageStart > PageTo Then PageStart = PageTo

        ' From is set first; UpDownPageFrom_ValueChanged may raise To, and To is then overwritten
        ' with PageTo, which is not below PageStart. A value outside the allowed range throws, and
        ' the catch puts both boxes at their minimum.
        Try
            UpDownPageFrom.Value = PageStart
            UpDownPageTo.Value = PageTo
        Catch
            UpDownPageFrom.Value = UpDownPageFrom.Minimum
            UpDownPageTo.Value = UpDownPageTo.Minimum

        End Try

        SetOptPageByMultiGroup()

        ' Writing TextValue raises TextValue_TextChanged, which sets the slider again from the
        ' clamped text.
        Slider1.Value = m_FileSizeValue
        TextValue.Text = m_FileSizeValue.ToString
        FlagCombo = True

        With ComboSaveStyle
            '初期化
            .Items.Clear()
            .Items.Add("袋とじ形式")
            .Items.Add("見開き形式")
            ' When neither style flag is set, the combo still shows index 0. The checkbox below is
            ' then left unchecked, so the combo stays disabled.
            If m_FlagPageFolderExcelSave = False And m_FlagPageRollExcelSave = False Then
                .SelectedIndex = 0
                LabelSaveStyle2.Text = strPageFolderMessage

            ElseIf m_FlagPageFolderExcelSave = True Then
                .SelectedIndex = 0
                LabelSaveStyle2.Text = strPageFolderMessage

            ElseIf m_FlagPageRollExcelSave = True Then
                .SelectedIndex = 1
                LabelSaveStyle2.Text = strPageRollMessage
            End If

        End With

        ' These are enabled explicitly because setting Checked to its current value raises no
        ' CheckedChanged. The handler would otherwise not refresh the enabled state.
        chkSaveStyleChange.Enabled = True
        LabelSaveStyle1.Enabled = True
        ComboSaveStyle.Enabled = True
        LabelSaveStyle2.Enabled = True

        FlagCombo = False

        If m_FlagPageFolderExcelSave = False And m_FlagPageRollExcelSave = False Then
            chkSaveStyleChange.Checked = False
            LabelSaveStyle1.Enabled = False
            ComboSaveStyle.Enabled = False
            LabelSaveStyle2.Enabled = False

        ElseIf m_FlagPageFolderExcelSave = True Then
            chkSaveStyleChange.Checked = True
            LabelSaveStyle1.Enabled = True
            ComboSaveStyle.Enabled = True
            LabelSaveStyle2.Enabled = True


        ElseIf m_FlagPageRollExcelSave = True Then
            chkSaveStyleChange.Checked = True
            LabelSaveStyle1.Enabled = True
            ComboSaveStyle.Enabled = True
            LabelSaveStyle2.Enabled = True

        End If

        ' If any output tab's paper size rules out the styles, the checkbox is disabled and both
        ' shared style flags are cleared. btnOK_Click then stores both as False.
        If CanPageFolder() = False Then
            chkSaveStyleChange.Enabled = False
            chkSaveStyleChange.Checked = False
            LabelSaveStyle1.Enabled = False
            ComboSaveStyle.Enabled = False
            LabelSaveStyle2.Enabled = False
            m_FlagPageFolderExcelSave = False
            m_FlagPageRollExcelSave = False

        End If

        chkExcelOpen.Checked = m_FlagExcelOpen
        chkSaveCover.Checked = m_FlagSaveCover
        CheckGroupTitleShowNum.Checked = m_FlagGroupTitleShowNum

        ' The group-title number option is usable only when numbers are shown and the cover is
        ' saved. chkSaveCover_CheckedChanged applies the same rule later. Without numbers, the
        ' option is also unchecked and its shared flag cleared.
        If m_FlagShowNumber = True Then
            If chkSaveCover.Checked Then
                CheckGroupTitleShowNum.Enabled = True
            Else
                CheckGroupTitleShowNum.Enabled = False
            End If

        Else
            CheckGroupTitleShowNum.Enabled = False
            CheckGroupTitleShowNum.Checked = False
            m_FlagGroupTitleShowNum = False
        End If

        If m_ExcelSaveCommentType = EnumExcelSaveCommentType.MM_Unite Then
            OptUnite.Checked = True
        Else
            OptSeparate.Checked = True

        End If
        CheckMargin.Checked = m_FlagExcelSaveCommentMargine

        ' Called directly because the OptUnite and OptSeparate handlers do nothing before Shown.
        CheckMarginEnabledChange()


        ' The tag option is not restored. It starts unchecked and False each time the dialog
        ' opens.
        m_ReturnDialog = DialogResult.Cancel
        m_FlagPrintTag = False
        CheckSaveTag.Checked = False


        CheckSaveAsJPEG.Checked = m_FlagExcelSaveAsJPEG

        Dim DPIAdjustRatio As Single
        DPIAdjustRatio = GetDPIAdjustRatio()
        strWinVersion = GetOSProductName().ToUpper
        ' Windows 10 adds Label9 and the link. The base height is 512 instead of 480, before DPI
        ' scaling.
        If strWinVersion.IndexOf("WINDOWS 10") >= 0 Then
            Label9.Visible = True
            LinkLabel1.Visible = True
            height = 512 * DPIAdjustRatio
        Else
            Label9.Visible = False
            LinkLabel1.Visible = False
            height = 480 * DPIAdjustRatio
        End If

        ' A bordered font forces the picture-saving flag on in the shared state before the
        ' checkbox shows it.
        If m_FlagSATUEIBIFontBordered = True Then m_FlagSATUEIBIExcelSaveAsPic = True

        CheckSATUEIBI.Checked = m_FlagSATUEIBIExcelSaveAsPic
        ' The checkbox is enabled only when SATUEIBIOutPutExist returns True. Its checked state is
        ' set either way.
        CheckSATUEIBI.Enabled = SATUEIBIOutPutExist()


        ExcelManualCorrect.Value = CDec(m_ExcelManualCorrect)
        ' The controls were scaled by the default font (designed at 6x12), which need not follow the
        ' DPI ratio (Mono's font gives 7x14 at 96 dpi); the height follows the same scale.
        Me.Height = height * Me.CurrentAutoScaleDimensions.Height / (12 * DPIAdjustRatio)

    End Sub


    ''' <summary>
    ''' Lets only BackSpace and the digits 0 to 9 reach the spinner. Enter and every other character
    ''' are marked handled and dropped.
    ''' </summary>
    Private Sub UpDownPageFrom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UpDownPageFrom.KeyPress
        ' テンキーの Enter は、e.KeyChar = \n なので取れない
        Select Case e.KeyChar
            Case ControlChars.Cr
                e.Handled = True
            Case ControlChars.Back
                ' BackSpase
            Case "0"c To "9"c
                ' BackSpace と 0 から 9 までの数以外の文字を破棄する
            Case "`"c To "i"c
                ' テンキーの 0 から 9 も e.KeyChar では "0" から "9" なので、この文字は破棄する
                e.Handled = True
            Case Else
                e.Handled = True
        End Select

    End Sub

    ''' <summary>
    ''' Same key filter as UpDownPageFrom_KeyPress.
    ''' </summary>
    Private Sub UpDownPageTo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UpDownPageTo.KeyPress
        ' テンキーの Enter は、e.KeyChar = \n なので取れない
        Select Case e.KeyChar
            Case ControlChars.Cr
                e.Handled = True
            Case ControlChars.Back
                ' BackSpase
            Case "0"c To "9"c
                ' BackSpace と 0 から 9 までの数以外の文字を破棄する
            Case "`"c To "i"c
                ' テンキーの 0 から 9 も e.KeyChar では "0" から "9" なので、この文字は破棄する
                e.Handled = True
            Case Else
                e.Handled = True
        End Select

    End Sub

    ''' <summary>
    ''' Raising From drags To up with it. From 5 to 8 with To at 6 makes To 8. To has no such
    ''' handler, so a To below From is caught only by btnOK_Click.
    ''' </summary>
    Private Sub UpDownPageFrom_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDownPageFrom.ValueChanged
        If CType(sender, NumericUpDown).Value >= UpDownPageTo.Value Then
            UpDownPageTo.Value = CType(sender, NumericUpDown).Value
        End If


    End Sub

    ''' <summary>
    ''' Skipped while Load fills the list. After a user choice, focus moves to OK and the label
    ''' shows the print form for the chosen index.
    ''' </summary>
    Private Sub ComboSaveStyle_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboSaveStyle.SelectedIndexChanged
        If FlagCombo = True Then Exit Sub
        btnOK.Select()

        If ComboSaveStyle.SelectedIndex = 0 Then
            LabelSaveStyle2.Text = strPageFolderMessage

        ElseIf ComboSaveStyle.SelectedIndex = 1 Then
            LabelSaveStyle2.Text = strPageRollMessage

        End If
    End Sub

    ''' <summary>
    ''' Enables the style label, combo and note only while the checkbox is checked. Load's Checked
    ''' assignments also pass through here.
    ''' </summary>
    Private Sub chkSaveStyleChange_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSaveStyleChange.CheckedChanged
        If chkSaveStyleChange.Checked = False Then
            LabelSaveStyle1.Enabled = False
            ComboSaveStyle.Enabled = False
            LabelSaveStyle2.Enabled = False

        ElseIf chkSaveStyleChange.Checked = True Then
            LabelSaveStyle1.Enabled = True
            ComboSaveStyle.Enabled = True
            LabelSaveStyle2.Enabled = True


        End If

    End Sub

    ''' <summary>
    ''' The text box mirrors the slider while dragging and on release.
    ''' </summary>
    Private Sub Slider1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Slider1.MouseMove
        TextValue.Text = Slider1.Value.ToString
    End Sub

    Private Sub Slider1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Slider1.MouseUp
        TextValue.Text = Slider1.Value.ToString
    End Sub

    ''' <summary>
    ''' Same digit-and-BackSpace filter as the page spinners. A minus sign cannot be typed here.
    ''' </summary>
    Private Sub TextValue_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextValue.KeyPress
        '  e.Keyhandled 自体を書き換えないと、文字として入力される

        ' テンキーの Enter は、e.KeyChar = \n なので取れない
        Select Case e.KeyChar
            Case ControlChars.Cr
                e.Handled = True
            Case ControlChars.Back
                ' BackSpase
            Case "0"c To "9"c
                ' BackSpace と 0 から 9 までの数以外の文字を破棄する
            Case "`"c To "i"c
                ' テンキーの 0 から 9 も e.KeyChar では "0" から "9" なので、この文字は破棄する
                e.Handled = True
            Case Else
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Clamps the typed value to 0 to 100 for the slider only. Typing 250 leaves "250" in the box
    ''' but sets the slider to 100. Empty text gives 0.
    ''' </summary>
    Private Sub TextValue_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextValue.TextChanged
        Dim Arr As String


        Arr = TextValue.Text
        If Val(Arr) > 100 Then
            Arr = "100"
        End If
        If Val(Arr) < 0 Then
            Arr = "0"
        End If
        Slider1.Value = Val(Arr)


    End Sub

    ''' <summary>
    ''' The three frames share the 3D group-box drawing.
    ''' </summary>
    Private Sub Frame1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Frame1.Paint
        GroupBoxDraw3DStyle(Frame1, e.Graphics)

    End Sub

    Private Sub Frame2_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Frame2.Paint
        GroupBoxDraw3DStyle(Frame2, e.Graphics)


    End Sub

    Private Sub FrameExcelsavePage_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles FrameExcelsavePage.Paint
        GroupBoxDraw3DStyle(FrameExcelsavePage, e.Graphics)

    End Sub

    ''' <summary>
    ''' Each page radio enables the range spinners only for "selected pages". The handlers do
    ''' nothing until Shown, because Load sets the same states itself.
    ''' </summary>
    Private Sub OptAllPage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptAllPage.CheckedChanged
        If FlagFormShown = False Then Exit Sub
        Label5.Enabled = False
        UpDownPageFrom.Enabled = False
        UpDownPageTo.Enabled = False
    End Sub

    Private Sub OptSelectedPage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptSelectedPage.CheckedChanged
        If FlagFormShown = False Then Exit Sub
        Label5.Enabled = True
        UpDownPageFrom.Enabled = True
        UpDownPageTo.Enabled = True
    End Sub

    Private Sub OptShownPage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptShownPage.CheckedChanged
        If FlagFormShown = False Then Exit Sub
        Label5.Enabled = False
        UpDownPageFrom.Enabled = False
        UpDownPageTo.Enabled = False
    End Sub

    ''' <summary>
    ''' Draws connector lines tying sub-options to their parents. Each line runs down 10 px left of
    ''' the child control from just below the parent checkbox, then across to 2 px before the
    ''' child's vertical middle. A separator is drawn above Label9 when it is shown.
    ''' </summary>
    Private Sub frmExcelSave_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim Pen1 As Pen = New Pen(Color.DarkGray, 1.0!)
        e.Graphics.DrawLine(Pen1, LabelSaveStyle1.Left - 10, chkSaveStyleChange.Top + chkSaveStyleChange.Height + 1, LabelSaveStyle1.Left - 10, LabelSaveStyle1.Top + (LabelSaveStyle1.Height \ 2))
        e.Graphics.DrawLine(Pen1, LabelSaveStyle1.Left - 10, LabelSaveStyle1.Top + (LabelSaveStyle1.Height \ 2), LabelSaveStyle1.Left - 2, LabelSaveStyle1.Top + (LabelSaveStyle1.Height \ 2))

        e.Graphics.DrawLine(Pen1, CheckGroupTitleShowNum.Left - 10, chkSaveCover.Top + chkSaveCover.Height + 1, CheckGroupTitleShowNum.Left - 10, CheckGroupTitleShowNum.Top + (CheckGroupTitleShowNum.Height \ 2))
        e.Graphics.DrawLine(Pen1, CheckGroupTitleShowNum.Left - 10, CheckGroupTitleShowNum.Top + (CheckGroupTitleShowNum.Height \ 2), CheckGroupTitleShowNum.Left - 2, CheckGroupTitleShowNum.Top + (CheckGroupTitleShowNum.Height \ 2))

        If Label9.Visible Then
            e.Graphics.DrawLine(Pen1, 5, Label9.Top - 8, Me.ClientRectangle.Width - 5, Label9.Top - 8)


        End If
        Pen1.Dispose()

    End Sub

    ''' <summary>
    ''' From here on the option handlers react to user changes. Focus starts on OK.
    ''' </summary>
    Private Sub frmExcelSave_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        FlagFormShown = True
        btnOK.Select()
    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        frmExcelSaveFail.ShowDialog()

    End Sub

    ''' <summary>
    ''' The group-title number option is enabled only with the cover checked and m_FlagShowNumber
    ''' True, the same rule Load uses.
    ''' </summary>
    Private Sub chkSaveCover_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSaveCover.CheckedChanged
        If FlagFormShown = False Then Exit Sub

        If CType(sender, CheckBox).Checked Then
            If m_FlagShowNumber = True Then
                CheckGroupTitleShowNum.Enabled = True
            Else
                CheckGroupTitleShowNum.Enabled = False
            End If
        Else
            CheckGroupTitleShowNum.Enabled = False
        End If

    End Sub


    ''' <summary>
    ''' Draws the connector from OptSeparate down to CheckMargin. The line is black when separate
    ''' comments are chosen and light gray otherwise. It runs vertically 15 px left of CheckMargin,
    ''' then across to 5 px before it.
    ''' </summary>
    Private Sub GroupBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GroupBox1.Paint
        Dim Pen1 As Pen
        Dim YEnd As Single
        Dim yline As Single
        Dim Xline As Single
        Dim xEnd As Single
        Dim XHissen As Single
        Dim Font1 As Font

        GroupBoxDraw3DStyle(sender, e.Graphics)
        Font1 = New Font("MS UI Gothic", 9)
        If OptSeparate.Checked Then
            Pen1 = New Pen(Color.Black, 1.0!)
        Else
            Pen1 = New Pen(Color.LightGray, 1.0!)

        End If

        XHissen = 15
        yline = OptSeparate.Top + OptSeparate.Height + 2
        xEnd = CheckMargin.Left - XHissen
        YEnd = CheckMargin.Top + (CheckMargin.Height / 2)
        e.Graphics.DrawLine(Pen1, xEnd, yline, xEnd, YEnd)

        yline = CheckMargin.Top + (CheckMargin.Height / 2)
        Xline = CheckMargin.Left - 5
        YEnd = CheckMargin.Top + (CheckMargin.Height / 2)
        e.Graphics.DrawLine(Pen1, xEnd, yline, Xline, YEnd)
        Pen1.Dispose()
        Font1.Dispose()


    End Sub

    Private Sub btnHelpExcelSaveCommentType_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelpExcelSaveCommentType.Click
        frmExcelSaveCommentTypeHelp.ShowDialog()
    End Sub

    ''' <summary>
    ''' Both comment-type radios only update the margin checkbox after Shown. Load calls
    ''' CheckMarginEnabledChange itself.
    ''' </summary>
    Private Sub OptUnite_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptUnite.CheckedChanged
        If FlagFormShown = False Then Exit Sub

        CheckMarginEnabledChange()
    End Sub

    Private Sub OptSeparate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptSeparate.CheckedChanged
        If FlagFormShown = False Then Exit Sub
        CheckMarginEnabledChange()


    End Sub


    ''' <summary>
    ''' The margin applies only to separate comments. GroupBox1 is refreshed so its connector is
    ''' redrawn in the colour that matches the new choice.
    ''' </summary>
    Private Sub CheckMarginEnabledChange()

        If OptUnite.Checked Then
            CheckMargin.Enabled = False
        Else
            CheckMargin.Enabled = True
        End If
        GroupBox1.Refresh()

    End Sub


End Class
