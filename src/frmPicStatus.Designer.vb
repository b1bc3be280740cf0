<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPicStatus
    Inherits System.Windows.Forms.Form
#Region "Windows フォーム デザイナで生成されたコード "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub
    'Form はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdAbort As System.Windows.Forms.Button
    Public WithEvents PicStatus As System.Windows.Forms.PictureBox
    Public WithEvents Label1 As System.Windows.Forms.Label
    '注意: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdAbort = New System.Windows.Forms.Button()
        Me.PicStatus = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblGroupNum = New System.Windows.Forms.Label()
        CType(Me.PicStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdAbort
        '
        Me.cmdAbort.BackColor = System.Drawing.Color.White
        Me.cmdAbort.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAbort.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAbort.Location = New System.Drawing.Point(128, 72)
        Me.cmdAbort.Name = "cmdAbort"
        Me.cmdAbort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAbort.Size = New System.Drawing.Size(57, 25)
        Me.cmdAbort.TabIndex = 2
        Me.cmdAbort.Text = "中止"
        Me.cmdAbort.UseVisualStyleBackColor = False
        '
        'PicStatus
        '
        Me.PicStatus.BackColor = System.Drawing.Color.White
        Me.PicStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PicStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.PicStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PicStatus.Location = New System.Drawing.Point(32, 40)
        Me.PicStatus.Name = "PicStatus"
        Me.PicStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PicStatus.Size = New System.Drawing.Size(257, 25)
        Me.PicStatus.TabIndex = 0
        Me.PicStatus.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(32, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(170, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "現在、一時フォルダにコピー中です..."
        '
        'lblGroupNum
        '
        Me.lblGroupNum.AutoSize = True
        Me.lblGroupNum.Location = New System.Drawing.Point(205, 16)
        Me.lblGroupNum.Name = "lblGroupNum"
        Me.lblGroupNum.Size = New System.Drawing.Size(67, 12)
        Me.lblGroupNum.TabIndex = 3
        Me.lblGroupNum.Text = "2/10グループ"
        Me.lblGroupNum.Visible = False
        '
        'frmPicStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(311, 104)
        Me.Controls.Add(Me.lblGroupNum)
        Me.Controls.Add(Me.cmdAbort)
        Me.Controls.Add(Me.PicStatus)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 29)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPicStatus"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ファイルコピー中"
        CType(Me.PicStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblGroupNum As System.Windows.Forms.Label
#End Region
End Class
