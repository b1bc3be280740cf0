<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNewVersionNotice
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnHomePage = New System.Windows.Forms.Button()
        Me.btnLater = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PicIcon = New System.Windows.Forms.PictureBox()
        CType(Me.PicIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnHomePage
        '
        Me.btnHomePage.BackColor = System.Drawing.Color.White
        Me.btnHomePage.Location = New System.Drawing.Point(120, 113)
        Me.btnHomePage.Name = "btnHomePage"
        Me.btnHomePage.Size = New System.Drawing.Size(135, 32)
        Me.btnHomePage.TabIndex = 0
        Me.btnHomePage.Text = "ホームページを開く"
        Me.btnHomePage.UseVisualStyleBackColor = False
        '
        'btnLater
        '
        Me.btnLater.BackColor = System.Drawing.Color.White
        Me.btnLater.Location = New System.Drawing.Point(295, 113)
        Me.btnLater.Name = "btnLater"
        Me.btnLater.Size = New System.Drawing.Size(94, 32)
        Me.btnLater.TabIndex = 1
        Me.btnLater.Text = "後でする"
        Me.btnLater.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(79, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(365, 48)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "お使いのフォトマスタービューアより、新しいバージョンが公開されています。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "古いバージョンのままではアルバムが正しく表示されな" & _
            "い可能性があります。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "下記ホームページにアクセスし、最新版をダウンロードしたうえでバージョンアップ" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "されることを強くお勧めします。"
        '
        'PicIcon
        '
        Me.PicIcon.BackColor = System.Drawing.SystemColors.Control
        Me.PicIcon.Cursor = System.Windows.Forms.Cursors.Default
        Me.PicIcon.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.PicIcon.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PicIcon.Location = New System.Drawing.Point(24, 17)
        Me.PicIcon.Name = "PicIcon"
        Me.PicIcon.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PicIcon.Size = New System.Drawing.Size(32, 32)
        Me.PicIcon.TabIndex = 13
        Me.PicIcon.TabStop = False
        '
        'frmNewVersionNotice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(486, 165)
        Me.Controls.Add(Me.PicIcon)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnLater)
        Me.Controls.Add(Me.btnHomePage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNewVersionNotice"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "新しいバージョンが公開されています"
        CType(Me.PicIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnHomePage As System.Windows.Forms.Button
    Friend WithEvents btnLater As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents PicIcon As System.Windows.Forms.PictureBox
End Class
