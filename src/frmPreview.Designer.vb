<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPreview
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPreview))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.btn印刷 = New System.Windows.Forms.ToolStripButton
        Me.ComboPrinter = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.btnプリンタ設定 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.btn最初のページ = New System.Windows.Forms.ToolStripButton
        Me.btn前ページ = New System.Windows.Forms.ToolStripButton
        Me.btn次ページ = New System.Windows.Forms.ToolStripButton
        Me.btn最後のページ = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.txtPageNum = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.btn拡大 = New System.Windows.Forms.ToolStripButton
        Me.btn縮小 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.cbxZoom = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.btn閉じる = New System.Windows.Forms.ToolStripButton
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.XlsReport1 = New AxReport.AxXlsReport
        Me.XlsxReport1 = New AxXlsxReport.AxXlsxReport
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.XlsReport1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XlsxReport1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.CanOverflow = False
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btn印刷, Me.ComboPrinter, Me.ToolStripSeparator1, Me.btnプリンタ設定, Me.ToolStripSeparator6, Me.ToolStripLabel1, Me.ToolStripSeparator7, Me.btn最初のページ, Me.btn前ページ, Me.btn次ページ, Me.btn最後のページ, Me.ToolStripSeparator2, Me.txtPageNum, Me.ToolStripSeparator3, Me.btn拡大, Me.btn縮小, Me.ToolStripSeparator4, Me.cbxZoom, Me.ToolStripSeparator5, Me.btn閉じる})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(922, 25)
        Me.ToolStrip1.TabIndex = 34
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btn印刷
        '
        Me.btn印刷.Image = CType(resources.GetObject("btn印刷.Image"), System.Drawing.Image)
        Me.btn印刷.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn印刷.Name = "btn印刷"
        Me.btn印刷.Size = New System.Drawing.Size(49, 22)
        Me.btn印刷.Text = "印刷"
        Me.btn印刷.ToolTipText = "印刷"
        '
        'ComboPrinter
        '
        Me.ComboPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPrinter.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.ComboPrinter.Name = "ComboPrinter"
        Me.ComboPrinter.Size = New System.Drawing.Size(121, 25)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'btnプリンタ設定
        '
        Me.btnプリンタ設定.Image = CType(resources.GetObject("btnプリンタ設定.Image"), System.Drawing.Image)
        Me.btnプリンタ設定.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnプリンタ設定.Name = "btnプリンタ設定"
        Me.btnプリンタ設定.Size = New System.Drawing.Size(82, 22)
        Me.btnプリンタ設定.Text = "プリンタ設定"
        Me.btnプリンタ設定.ToolTipText = "プリンタ設定"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Enabled = False
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(25, 22)
        Me.ToolStripLabel1.Text = "     "
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'btn最初のページ
        '
        Me.btn最初のページ.Image = CType(resources.GetObject("btn最初のページ.Image"), System.Drawing.Image)
        Me.btn最初のページ.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn最初のページ.Name = "btn最初のページ"
        Me.btn最初のページ.Size = New System.Drawing.Size(59, 22)
        Me.btn最初のページ.Text = "最初へ"
        '
        'btn前ページ
        '
        Me.btn前ページ.Image = CType(resources.GetObject("btn前ページ.Image"), System.Drawing.Image)
        Me.btn前ページ.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn前ページ.Name = "btn前ページ"
        Me.btn前ページ.Size = New System.Drawing.Size(51, 22)
        Me.btn前ページ.Text = " 前へ"
        Me.btn前ページ.ToolTipText = "前ページ"
        '
        'btn次ページ
        '
        Me.btn次ページ.Image = CType(resources.GetObject("btn次ページ.Image"), System.Drawing.Image)
        Me.btn次ページ.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn次ページ.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn次ページ.Name = "btn次ページ"
        Me.btn次ページ.Size = New System.Drawing.Size(47, 22)
        Me.btn次ページ.Text = "次へ"
        Me.btn次ページ.ToolTipText = "次ページ"
        '
        'btn最後のページ
        '
        Me.btn最後のページ.Image = CType(resources.GetObject("btn最後のページ.Image"), System.Drawing.Image)
        Me.btn最後のページ.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn最後のページ.Name = "btn最後のページ"
        Me.btn最後のページ.Size = New System.Drawing.Size(59, 22)
        Me.btn最後のページ.Text = "最後へ"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'txtPageNum
        '
        Me.txtPageNum.Name = "txtPageNum"
        Me.txtPageNum.Size = New System.Drawing.Size(50, 25)
        Me.txtPageNum.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'btn拡大
        '
        Me.btn拡大.Image = CType(resources.GetObject("btn拡大.Image"), System.Drawing.Image)
        Me.btn拡大.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn拡大.Name = "btn拡大"
        Me.btn拡大.Size = New System.Drawing.Size(49, 22)
        Me.btn拡大.Text = "拡大"
        Me.btn拡大.ToolTipText = "拡大"
        '
        'btn縮小
        '
        Me.btn縮小.Image = CType(resources.GetObject("btn縮小.Image"), System.Drawing.Image)
        Me.btn縮小.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn縮小.Name = "btn縮小"
        Me.btn縮小.Size = New System.Drawing.Size(53, 22)
        Me.btn縮小.Text = " 縮小"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'cbxZoom
        '
        Me.cbxZoom.AutoSize = False
        Me.cbxZoom.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cbxZoom.Name = "cbxZoom"
        Me.cbxZoom.Size = New System.Drawing.Size(121, 20)
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'btn閉じる
        '
        Me.btn閉じる.Image = CType(resources.GetObject("btn閉じる.Image"), System.Drawing.Image)
        Me.btn閉じる.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn閉じる.Name = "btn閉じる"
        Me.btn閉じる.Size = New System.Drawing.Size(63, 22)
        Me.btn閉じる.Text = " 閉じる "
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel3})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 578)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(922, 22)
        Me.StatusStrip1.TabIndex = 35
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.AutoSize = False
        Me.ToolStripStatusLabel1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripStatusLabel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(150, 17)
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripStatusLabel2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(263, 17)
        Me.ToolStripStatusLabel2.Text = "  マウスホイール、または矢印キー押下でページ移動可"
        Me.ToolStripStatusLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'XlsReport1
        '
        Me.XlsReport1.Enabled = True
        Me.XlsReport1.Location = New System.Drawing.Point(0, 28)
        Me.XlsReport1.Name = "XlsReport1"
        Me.XlsReport1.OcxState = CType(resources.GetObject("XlsReport1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.XlsReport1.Size = New System.Drawing.Size(28, 28)
        Me.XlsReport1.TabIndex = 37
        '
        'XlsxReport1
        '
        Me.XlsxReport1.Enabled = True
        Me.XlsxReport1.Location = New System.Drawing.Point(0, 25)
        Me.XlsxReport1.Name = "XlsxReport1"
        Me.XlsxReport1.OcxState = CType(resources.GetObject("XlsxReport1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.XlsxReport1.Size = New System.Drawing.Size(922, 553)
        Me.XlsxReport1.TabIndex = 36
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.AutoSize = False
        Me.ToolStripStatusLabel3.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripStatusLabel3.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel3.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(463, 17)
        Me.ToolStripStatusLabel3.Spring = True
        Me.ToolStripStatusLabel3.Text = "  プレビュー画面上では、コメント欄の罫線間隔が文字間隔と合っていない場合がありま" & _
            "す(印刷すると解消されます)。"
        '
        'frmPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gray
        Me.ClientSize = New System.Drawing.Size(922, 600)
        Me.Controls.Add(Me.XlsReport1)
        Me.Controls.Add(Me.XlsxReport1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPreview"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "印刷プレビュー"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.XlsReport1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XlsxReport1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btn印刷 As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn前ページ As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn次ページ As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtPageNum As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents btn拡大 As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn縮小 As System.Windows.Forms.ToolStripButton
    Friend WithEvents cbxZoom As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btn閉じる As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ComboPrinter As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btnプリンタ設定 As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn最後のページ As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn最初のページ As System.Windows.Forms.ToolStripButton
    Friend WithEvents XlsxReport1 As AxXlsxReport.AxXlsxReport
    Friend WithEvents XlsReport1 As AxReport.AxXlsReport
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
End Class
