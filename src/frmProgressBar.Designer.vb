<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgressBar
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents btnAbort As System.Windows.Forms.Button
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents lblUnit As System.Windows.Forms.Label
    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnAbort = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblUnit = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lblPercent = New System.Windows.Forms.Label
        Me.lblFullStage = New System.Windows.Forms.Label
        Me.lblCurrentStage = New System.Windows.Forms.Label
        Me.lblCurrentStageName = New System.Windows.Forms.Label
        Me.lblFullStageValue = New System.Windows.Forms.Label
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'btnAbort
        '
        Me.btnAbort.BackColor = System.Drawing.Color.White
        Me.btnAbort.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnAbort.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnAbort.Location = New System.Drawing.Point(150, 72)
        Me.btnAbort.Name = "btnAbort"
        Me.btnAbort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnAbort.Size = New System.Drawing.Size(73, 25)
        Me.btnAbort.TabIndex = 3
        Me.btnAbort.Text = "中止"
        Me.btnAbort.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(84, 52)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(105, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblUnit
        '
        Me.lblUnit.AutoSize = True
        Me.lblUnit.BackColor = System.Drawing.SystemColors.Control
        Me.lblUnit.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUnit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUnit.Location = New System.Drawing.Point(190, 52)
        Me.lblUnit.Name = "lblUnit"
        Me.lblUnit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUnit.Size = New System.Drawing.Size(35, 12)
        Me.lblUnit.TabIndex = 1
        Me.lblUnit.Text = "ページ"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(36, 20)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(272, 19)
        Me.ProgressBar1.TabIndex = 6
        '
        'lblPercent
        '
        Me.lblPercent.BackColor = System.Drawing.SystemColors.Control
        Me.lblPercent.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPercent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPercent.Location = New System.Drawing.Point(259, 52)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPercent.Size = New System.Drawing.Size(41, 17)
        Me.lblPercent.TabIndex = 7
        Me.lblPercent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFullStage
        '
        Me.lblFullStage.AutoSize = True
        Me.lblFullStage.Location = New System.Drawing.Point(25, 8)
        Me.lblFullStage.Name = "lblFullStage"
        Me.lblFullStage.Size = New System.Drawing.Size(117, 12)
        Me.lblFullStage.TabIndex = 9
        Me.lblFullStage.Text = "【全体の進捗状況】・・・"
        Me.lblFullStage.Visible = False
        '
        'lblCurrentStage
        '
        Me.lblCurrentStage.AutoSize = True
        Me.lblCurrentStage.Location = New System.Drawing.Point(25, 54)
        Me.lblCurrentStage.Name = "lblCurrentStage"
        Me.lblCurrentStage.Size = New System.Drawing.Size(117, 12)
        Me.lblCurrentStage.TabIndex = 10
        Me.lblCurrentStage.Text = "【現在の進捗状況】・・・"
        Me.lblCurrentStage.Visible = False
        '
        'lblCurrentStageName
        '
        Me.lblCurrentStageName.AutoSize = True
        Me.lblCurrentStageName.Location = New System.Drawing.Point(183, 64)
        Me.lblCurrentStageName.Name = "lblCurrentStageName"
        Me.lblCurrentStageName.Size = New System.Drawing.Size(92, 12)
        Me.lblCurrentStageName.TabIndex = 11
        Me.lblCurrentStageName.Text = "オブジェクト描画中"
        Me.lblCurrentStageName.Visible = False
        '
        'lblFullStageValue
        '
        Me.lblFullStageValue.AutoSize = True
        Me.lblFullStageValue.Location = New System.Drawing.Point(130, 8)
        Me.lblFullStageValue.Name = "lblFullStageValue"
        Me.lblFullStageValue.Size = New System.Drawing.Size(23, 12)
        Me.lblFullStageValue.TabIndex = 12
        Me.lblFullStageValue.Text = "30%"
        Me.lblFullStageValue.Visible = False
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Location = New System.Drawing.Point(48, 103)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(272, 19)
        Me.ProgressBar2.TabIndex = 13
        '
        'frmProgressBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(369, 134)
        Me.Controls.Add(Me.ProgressBar2)
        Me.Controls.Add(Me.lblFullStageValue)
        Me.Controls.Add(Me.lblCurrentStageName)
        Me.Controls.Add(Me.lblCurrentStage)
        Me.Controls.Add(Me.lblFullStage)
        Me.Controls.Add(Me.lblPercent)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.btnAbort)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblUnit)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 29)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(375, 140)
        Me.Name = "frmProgressBar"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "印刷プレビュー準備中"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Public WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents lblFullStage As System.Windows.Forms.Label
    Friend WithEvents lblCurrentStage As System.Windows.Forms.Label
    Friend WithEvents lblCurrentStageName As System.Windows.Forms.Label
    Friend WithEvents lblFullStageValue As System.Windows.Forms.Label
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
End Class
