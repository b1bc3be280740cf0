' A progress dialog that records its designer layout once, restores it on each Load, and then
' rearranges itself for the operation named in m_ProgressBarFrom. StoreControlPos takes the
' snapshot and SetOrgControlPos returns to it, resetting both bars to 0–100 and hiding the
' second-stage controls. After that, one branch of the Load handler sets the caption, icon, unit
' text and geometry. The abort button only raises a shared break flag, which Load clears, so the
' running work must poll that flag. Load centres the form on its Owner, so the form must be shown
' with an owner set.
Imports System.Windows.Forms
Imports System
Friend Class frmProgressBar
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set after the first snapshot. Later Load events on the same instance skip StoreControlPos,
    ''' so positions moved by an earlier Load are never recorded as the originals.
    ''' </summary>
    Dim FlagfrmProgressBarOnceLoad As Boolean = False

    ''' <summary>
    ''' Snapshot of the form size and control positions written by StoreControlPos and read back by
    ''' SetOrgControlPos.
    ''' </summary>
    Private MyHeight, MyWidth As Integer
    Private Label1Point, lblUnitPoint, btnAbortPoint, lblPercentPoint As System.Drawing.Point
    Private ProgressBar1Point, ProgressBar2Point As System.Drawing.Point
    Private lblFullStagePoint As System.Drawing.Point
    ''' <summary>
    ''' Copies the current form size and seven control locations into the snapshot fields. It must
    ''' run before any layout change in Load, which is why Load calls it ahead of SetOrgControlPos.
    ''' </summary>
    Private Sub StoreControlPos()
        '2017.5.26追加
        With Me
            MyHeight = .Height
            MyWidth = .Width
        End With
        Label1Point = Label1.Location
        lblUnitPoint = lblUnit.Location
        btnAbortPoint = btnAbort.Location
        lblPercentPoint = lblPercent.Location
        ProgressBar1Point = ProgressBar1.Location
        ProgressBar2Point = ProgressBar2.Location
        lblFullStagePoint = lblFullStage.Location
    End Sub
    ''' <summary>
    ''' Undoes every branch-specific change from a previous Load. lblFullStageValue's location is
    ''' not stored, because only the Excel branch shows it and that branch recomputes it.
    ''' </summary>
    Private Sub SetOrgControlPos()
        '2017.5.26追加
        With Me
            .Height = MyHeight
            .Width = MyWidth
        End With
        Label1.Location = Label1Point
        lblUnit.Location = lblUnitPoint
        btnAbort.Location = btnAbortPoint
        lblPercent.Location = lblPercentPoint
        ProgressBar1.Location = ProgressBar1Point
        ProgressBar2.Location = ProgressBar2Point
        '初期化
        ProgressBar1.Maximum = 100
        ProgressBar1.Minimum = 0
        ProgressBar2.Maximum = 100
        ProgressBar2.Minimum = 0
        ' Value is set after both limits so 0 is inside the 0–100 range when assigned.
        ProgressBar1.Value = 0
        ProgressBar2.Value = 0

        lblFullStage.Location = lblFullStagePoint
        ' Default state is single-bar. Only the Excel branch turns ProgressBar2 and the stage
        ' labels back on.
        ProgressBar1.Visible = True
        ProgressBar2.Visible = False
        lblFullStage.Visible = False
        lblFullStageValue.Visible = False
        lblCurrentStage.Visible = False
        lblCurrentStageName.Visible = False
    End Sub

    ''' <summary>
    ''' Does not close the form or stop anything directly. It only sets the shared break flag for
    ''' the running work to see.
    ''' </summary>
    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnAbort.Click
        cPublicVar.m_FlagBreak = True
    End Sub
    ''' <summary>
    ''' Hands the form to cAlbum1.DoOpacity just before it closes.
    ''' </summary>
    Private Sub frmProgressBar_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        cAlbum1.DoOpacity(Me)
    End Sub
    Private Sub frmProgressBar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Form.Opacity is a 0–1 fraction and larger values are clamped, so 100 makes the form
        ' fully opaque whatever it held before.
        Me.Opacity = 100

        If FlagfrmProgressBarOnceLoad = False Then
            StoreControlPos()
            FlagfrmProgressBarOnceLoad = True
        End If
        ' Centres on the owner with integer division. For example, owner X=100, owner width 800
        ' and form width 300 give X = 100 + 500 \ 2 = 350. A Nothing Owner throws here.
        Me.Location = New Point(Me.Owner.Location.X + (Me.Owner.Width - Me.Width) \ 2, Me.Owner.Location.Y + (Me.Owner.Height - Me.Height) \ 2)
        SetOrgControlPos()

        Me.Icon = Nothing
        Dim NewHeight, NewWidth As Single
        Dim myRatio As Single, ShiftY As Single
        Dim LeftShiftWidth As Integer
        ' Scale factor applied to MinimumSize and to the fixed pixel offsets below.
        myRatio = cDrawPicture.GetDPIAdjustRatio

        ' In the later branches ShiftY is added to the form width, not its height.
        ShiftY = 15 * myRatio
        NewWidth = MinimumSize.Width * myRatio
        NewHeight = MinimumSize.Height * myRatio
        '2017.8.13追加所
        LeftShiftWidth = CInt(((NewWidth - Me.Width) / 2) / myRatio)
        btnAbort.Left = btnAbort.Left + LeftShiftWidth
        lblPercent.Left = lblPercent.Left + LeftShiftWidth
        lblUnit.Left = lblUnit.Left + LeftShiftWidth
        Label1.Left = Label1.Left + LeftShiftWidth
        ' The Single sizes are converted to Integer here. Most branches set Size again with their
        ' own adjustments.
        Me.Size = New System.Drawing.Size(NewWidth, NewHeight)

        Me.BringToFront()
        ' Clears the break flag so an abort from an earlier run does not cancel this one.
        m_FlagBreak = False
        btnAbort.Visible = True
        ' Each branch sets the caption, optional icon, unit text and size for one operation. If
        ' m_ProgressBarFrom matches no branch, the restored layout is kept at NewWidth ×
        ' NewHeight.
        If m_ProgressBarFrom = ProgressBarFrom.MM_PrintPreview Then
            Me.Text = "印刷プレビュー準備中"
            Me.Icon = My.Resources.アルバム印刷
            lblUnit.Text = String.Empty
            lblPercent.Visible = False
            Me.Size = New System.Drawing.Size(NewWidth, NewHeight)
            With ProgressBar1
                ' Centres the bar in the client area, which excludes the border, after the form
                ' has been resized.
                .Left = CInt((Me.ClientRectangle.Width - .Width) / 2)
                .Style = ProgressBarStyle.Blocks
            End With
        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_ExcelSave Then
            '-----------------------------------------------------------------------------------------
            '2nd.
            '-----------------------------------------------------------------------------------------
            Me.Text = "Excel保存"
            Me.Icon = My.Resources.EXCEL2010
            With ProgressBar1
                .Left = CInt((Me.ClientRectangle.Width - .Width) / 2)
                .Style = ProgressBarStyle.Blocks
            End With

            '-----------------------------------------------------------------------------------------
            ProgressBar2.Style = ProgressBarStyle.Blocks
            ' Two-bar layout. lblFullStage and ProgressBar2 show overall progress;
            ' lblCurrentStage, lblCurrentStageName and ProgressBar1 show the current stage.
            ProgressBar2.Visible = True
            lblFullStage.Visible = True
            lblCurrentStage.Visible = True
            lblCurrentStageName.Visible = True
            lblUnit.Text = String.Empty
            lblPercent.Visible = False
            Dim verticalTopDist As Integer
            verticalTopDist = 3
            ' Puts the overall-stage value immediately right of its caption, on the same line.
            lblFullStageValue.Location = New Point(lblFullStage.Left + lblFullStage.Width, lblFullStage.Top)
            lblFullStageValue.Visible = True
            ' Stacks the controls downward from lblFullStage. ProgressBar2 sits 6 px below it,
            ' lblCurrentStage 12 px below ProgressBar2, and ProgressBar1 3 px below
            ' lblCurrentStage.
            ProgressBar2.Location = New Point(ProgressBar1.Left, lblFullStage.Top + lblFullStage.Height + verticalTopDist * 2)
            lblCurrentStage.Location = New Point(lblFullStage.Left, ProgressBar2.Top + ProgressBar2.Height + verticalTopDist * 4)
            lblCurrentStageName.Location = New Point(lblCurrentStage.Left + lblCurrentStage.Width, lblCurrentStage.Top)
            ProgressBar1.Location = New Point(ProgressBar1.Left, lblCurrentStage.Top + lblCurrentStage.Height + verticalTopDist)
            '2017.5.26再修正
            Dim shiftDist As Integer
            ' How far ProgressBar1 moved down from its stored position, scaled by 0.9. For
            ' example, stored Y 40 and new Top 140 give CInt(100 × 0.9) = 90. The controls below
            ' the bar and the form height all grow by this amount.
            shiftDist = CInt(((ProgressBar1.Top - ProgressBar1Point.Y) * 0.9))
            lblUnit.Top = lblUnit.Top + shiftDist
            Label1.Top = Label1.Top + shiftDist
            btnAbort.Top = btnAbort.Top + shiftDist
            Me.Size = New System.Drawing.Size(NewWidth, NewHeight + shiftDist)
            '-----------------------------------------------------------------------------------------

        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_GPSSearch Then
            Me.Text = "現在GPS情報を検索中です"
            Me.Icon = My.Resources.GPS写真選択
            lblUnit.Text = "%完了"
            lblPercent.Visible = False
            Me.Size = New System.Drawing.Size(NewWidth, NewHeight)
            With ProgressBar1
                .Left = CInt((Me.ClientRectangle.Width - .Width) / 2)
                .Style = ProgressBarStyle.Blocks
            End With
        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_ThumbNailResize Then
            Me.Text = "現在リサイズ中です"
            Me.Icon = My.Resources.リサイズ2
            lblUnit.Text = "枚数"
            lblPercent.Visible = False
            '--表示枚数が多い場合があるので
            Me.Size = New System.Drawing.Size(NewWidth + ShiftY, NewHeight)
            With ProgressBar1
                ' Left is computed from NewWidth, the outer width before ShiftY was added, rather
                ' than from the client width. The Single result is converted to Integer on
                ' assignment.
                .Left = (NewWidth - .Width) / 2
                .Style = ProgressBarStyle.Blocks
            End With

            ' Places lblPercent 5 px right of the bar, with its bottom edge aligned to the bar's
            ' bottom. This re-shows the label that was hidden a few lines earlier.
            With lblPercent
                .Left = ProgressBar1.Left + ProgressBar1.Width + 5
                .Top = ProgressBar1.Top + ProgressBar1.Height - .Height
                .Visible = True
            End With
        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_CompressResize Then
            Me.Text = "現在データ圧縮準備中(リサイズ/モザイク処理)"
            Me.Icon = My.Resources.mozaiku
            lblUnit.Text = "枚数"
            lblPercent.Visible = False
            '--表示枚数が多い場合があるので
            Me.Size = New System.Drawing.Size(NewWidth + ShiftY, NewHeight)
            With ProgressBar1
                .Left = (NewWidth - .Width) / 2
                .Style = ProgressBarStyle.Blocks
            End With

            With lblPercent
                .Left = ProgressBar1.Left + ProgressBar1.Width + 5
                .Top = ProgressBar1.Top + ProgressBar1.Height - .Height
                .Visible = True
            End With
            '----------------------------------------------------------------------------
            '2018.2.3追加
            '----------------------------------------------------------------------------

        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_ZipCompress Then
            Me.Text = "現在Zip圧縮中です"
            Me.Icon = My.Resources.圧縮
            lblUnit.Text = "枚数"
            lblPercent.Visible = False
            '--表示枚数が多い場合があるので
            Me.Size = New System.Drawing.Size(NewWidth + ShiftY, NewHeight)
            With ProgressBar1
                .Left = (NewWidth - .Width) / 2
                .Style = ProgressBarStyle.Blocks
            End With

            With lblPercent
                .Left = ProgressBar1.Left + ProgressBar1.Width + 5
                .Top = ProgressBar1.Top + ProgressBar1.Height - .Height
                .Visible = True
            End With
            '----------------------------------------------------------------------------
            '2017.7.6追加
            '----------------------------------------------------------------------------

        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_DownLoad Then
            Me.Text = "現在ダウンロード中です"
            Me.Icon = My.Resources.DownLoad
            lblUnit.Text = "%完了"
            lblPercent.Visible = False
            Me.Size = New System.Drawing.Size(NewWidth, NewHeight)
            With ProgressBar1
                .Left = CInt((Me.ClientRectangle.Width - .Width) / 2)
                .Style = ProgressBarStyle.Blocks
            End With
        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_PicToFit Then
            Me.Text = "現在画像を写真枠一杯に拡大中です"
            lblUnit.Text = "枚数"
            lblPercent.Visible = False
            '--表示枚数が多い場合があるので
            Me.Size = New System.Drawing.Size(NewWidth + ShiftY, NewHeight)
            With ProgressBar1
                .Left = (NewWidth - .Width) / 2
                .Style = ProgressBarStyle.Blocks
            End With
        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_MakeAlbumThumbnail Then
            ' If frmPicStatus is open, the dialog moves to two-thirds across that form and 20 px
            ' (scaled) below it, overriding the owner-centred position.
            If cAlbum1.IsFormShown("frmPicStatus") = True Then
                Me.Location = New System.Drawing.Point(CInt(frmPicStatus.Location.X + frmPicStatus.Width * 2 / 3), CInt(frmPicStatus.Location.Y + frmPicStatus.Height + 20 * myRatio))
            End If
            Me.Text = "現在アルバム写真のサムネイル画像を作成中です"
            Me.Icon = My.Resources.JPG1
            lblUnit.Text = "枚数"
            lblPercent.Visible = False
            '--表示枚数が多い場合があるので
            Me.Size = New System.Drawing.Size(NewWidth + ShiftY, NewHeight - 20 * myRatio)
            With ProgressBar1
                .Left = (NewWidth - .Width) / 2
                .Style = ProgressBarStyle.Blocks
            End With
        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_ThumbAdded Then
            Me.Text = "アルバム追加済み写真のチェック中です"
            lblUnit.Text = "%完了"
            lblPercent.Visible = False
            Me.Size = New System.Drawing.Size(NewWidth, NewHeight)
            With ProgressBar1
                .Left = CInt((Me.ClientRectangle.Width - .Width) / 2)
                .Style = ProgressBarStyle.Blocks
            End With
        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_MultiSelectedPicCopy Or m_ProgressBarFrom = ProgressBarFrom.MM_MultiSelectedPicCut _
            Or m_ProgressBarFrom = ProgressBarFrom.MM_MultiSelectedPicPaste Or m_ProgressBarFrom = ProgressBarFrom.MM_MultiSelectedPicDelete _
            Or m_ProgressBarFrom = ProgressBarFrom.MM_MultiSelectedPicProcess Then
            ' All five multi-select operations share one layout; this chain only chooses the
            ' caption.
            If m_ProgressBarFrom = ProgressBarFrom.MM_MultiSelectedPicCopy Then
                Me.Text = "現在選択された写真をコピー中です"
            ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_MultiSelectedPicCut Then
                Me.Text = "現在選択された写真を切り取り中です"
            ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_MultiSelectedPicPaste Then
                Me.Text = "現在選択された写真を貼り付け中です"
            ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_MultiSelectedPicDelete Then
                Me.Text = "現在選択された写真を削除中です"
            ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_MultiSelectedPicProcess Then
                Me.Text = "現在選択された写真を加工中です"
            End If
            lblUnit.Text = "枚数"
            lblPercent.Visible = False
            ' These operations cannot be cancelled from this dialog, so the button is hidden. The
            ' next line also removes its height from the form.
            btnAbort.Visible = False
            '--表示枚数が多い場合があるので
            Me.Size = New System.Drawing.Size(NewWidth + ShiftY, NewHeight - btnAbort.Height)
            With ProgressBar1
                .Left = (NewWidth - .Width) / 2
                .Style = ProgressBarStyle.Blocks
            End With
        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_GPSInfoDelete Then
            Me.Text = "現在GPS情報の削除中です"
            lblUnit.Text = "枚数"
            lblPercent.Visible = False
            '--表示枚数が多い場合があるので
            Me.Size = New System.Drawing.Size(NewWidth + ShiftY, NewHeight)
            With ProgressBar1
                .Left = (NewWidth - .Width) / 2
                .Style = ProgressBarStyle.Blocks
            End With
            ' Same percent-label placement as the resize branches: 5 px right of the bar,
            ' bottom-aligned.
            With lblPercent
                .Left = ProgressBar1.Left + ProgressBar1.Width + 5
                .Top = ProgressBar1.Top + ProgressBar1.Height - .Height
                .Visible = True
            End With
        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_AlbumAfterResize Then
            Me.Text = "現在リサイズ中です"
            Me.Icon = My.Resources.リサイズ2
            lblUnit.Text = "枚数"
            lblPercent.Visible = False
            Me.Size = New System.Drawing.Size(NewWidth + ShiftY, NewHeight)
            With ProgressBar1
                .Left = (NewWidth - .Width) / 2
                .Style = ProgressBarStyle.Blocks
            End With
        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_CopyFileForMakePanorama Then
            Me.Text = "現在写真をコピー中です"
            Me.Icon = My.Resources.パノラマ1
            lblUnit.Text = "枚数"
            lblPercent.Visible = False
            ' As with the multi-select operations, this copy hides the abort button and the form
            ' loses that height.
            btnAbort.Visible = False
            '--表示枚数が多い場合があるので
            Me.Size = New System.Drawing.Size(NewWidth + ShiftY, NewHeight - btnAbort.Height)
            With ProgressBar1
                .Left = (NewWidth - .Width) / 2
                .Style = ProgressBarStyle.Blocks
            End With
        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_AutoLevelAnalysis Then
            Me.Text = "写真解析中。しばらくお待ちください・・・"
            Me.Icon = My.Resources.自動レベル補正6
            lblUnit.Text = "枚数"
            lblPercent.Visible = False
            '--表示枚数が多い場合があるので
            Me.Size = New System.Drawing.Size(NewWidth + ShiftY, NewHeight)
            With ProgressBar1
                .Left = (NewWidth - .Width) / 2
                .Style = ProgressBarStyle.Blocks
            End With

            With lblPercent
                .Left = ProgressBar1.Left + ProgressBar1.Width + 5
                .Top = ProgressBar1.Top + ProgressBar1.Height - .Height
                .Visible = True
            End With

        ElseIf m_ProgressBarFrom = ProgressBarFrom.MM_AutoLevelCorrect Then
            Me.Text = "自動レベル補正中。しばらくお待ちください・・・"
            Me.Icon = My.Resources.自動レベル補正6
            lblUnit.Text = "枚数"
            lblPercent.Visible = False
            '--表示枚数が多い場合があるので
            Me.Size = New System.Drawing.Size(NewWidth + ShiftY, NewHeight)
            With ProgressBar1
                .Left = (NewWidth - .Width) / 2
                .Style = ProgressBarStyle.Blocks
            End With

            With lblPercent
                .Left = ProgressBar1.Left + ProgressBar1.Width + 5
                .Top = ProgressBar1.Top + ProgressBar1.Height - .Height
                .Visible = True
            End With
        End If
        ' Forces an immediate repaint so the new layout is drawn even if the caller starts work
        ' without returning to the message loop.
        Me.Refresh()
    End Sub
    Private Sub frmProgressBar_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Repaints once more after the form first becomes visible, so it is fully drawn before the
        ' work continues.
        Me.Refresh()
    End Sub
End Class
