<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGroupTarget
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGroupTarget))
        Me.Label1 = New System.Windows.Forms.Label
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.btnAllSelect = New System.Windows.Forms.Button
        Me.btnAllReset = New System.Windows.Forms.Button
        Me.btnNext = New System.Windows.Forms.Button
        Me.CheckPageNumSequence = New System.Windows.Forms.CheckBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(347, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Excel保存するグループを下記から選択し、「次へ」ボタンを押してください。"
        '
        'ListView1
        '
        Me.ListView1.CheckBoxes = True
        Me.ListView1.Location = New System.Drawing.Point(14, 52)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(345, 330)
        Me.ListView1.TabIndex = 1
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'btnAllSelect
        '
        Me.btnAllSelect.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnAllSelect.Location = New System.Drawing.Point(375, 94)
        Me.btnAllSelect.Name = "btnAllSelect"
        Me.btnAllSelect.Size = New System.Drawing.Size(70, 30)
        Me.btnAllSelect.TabIndex = 2
        Me.btnAllSelect.Text = "全選択"
        Me.btnAllSelect.UseVisualStyleBackColor = False
        '
        'btnAllReset
        '
        Me.btnAllReset.BackColor = System.Drawing.Color.White
        Me.btnAllReset.Location = New System.Drawing.Point(375, 130)
        Me.btnAllReset.Name = "btnAllReset"
        Me.btnAllReset.Size = New System.Drawing.Size(70, 30)
        Me.btnAllReset.TabIndex = 3
        Me.btnAllReset.Text = "全解除"
        Me.btnAllReset.UseVisualStyleBackColor = False
        '
        'btnNext
        '
        Me.btnNext.BackColor = System.Drawing.Color.White
        Me.btnNext.Location = New System.Drawing.Point(375, 380)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(70, 30)
        Me.btnNext.TabIndex = 4
        Me.btnNext.Text = "   次へ"
        Me.btnNext.UseVisualStyleBackColor = False
        '
        'CheckPageNumSequence
        '
        Me.CheckPageNumSequence.AutoSize = True
        Me.CheckPageNumSequence.Checked = True
        Me.CheckPageNumSequence.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckPageNumSequence.Location = New System.Drawing.Point(14, 394)
        Me.CheckPageNumSequence.Name = "CheckPageNumSequence"
        Me.CheckPageNumSequence.Size = New System.Drawing.Size(305, 16)
        Me.CheckPageNumSequence.TabIndex = 5
        Me.CheckPageNumSequence.Text = "複数グループを印刷する際、ページ番号は累計番号とする。"
        Me.CheckPageNumSequence.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.White
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(375, 344)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(70, 30)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "   Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(29, 415)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(281, 12)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "(累計番号では、後方グループの開始番号は無視されます)"
        '
        'frmGroupTarget
        '
        Me.AcceptButton = Me.btnNext
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(459, 436)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.CheckPageNumSequence)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.btnAllReset)
        Me.Controls.Add(Me.btnAllSelect)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGroupTarget"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Excel保存の対象グループ"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents btnAllSelect As System.Windows.Forms.Button
    Friend WithEvents btnAllReset As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents CheckPageNumSequence As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
