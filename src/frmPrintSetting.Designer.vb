<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintSetting
#Region "Windows フォーム デザイナで生成されたコード "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'この呼び出しは Windows フォーム デザイナで必要です。
		InitializeComponent()
	End Sub
	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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
    Public WithEvents ImageListButton As System.Windows.Forms.ImageList
    Public WithEvents chkPrinterManualSetting As System.Windows.Forms.CheckBox
    Public WithEvents chkAllPrintMethodsValid As System.Windows.Forms.CheckBox
    Public WithEvents btnHelp1 As System.Windows.Forms.Button
    Public WithEvents ComboColorMode As System.Windows.Forms.ComboBox
    Public WithEvents ComboPrintQuality As System.Windows.Forms.ComboBox
    Public WithEvents btnSetPrinter As System.Windows.Forms.Button
    Public WithEvents ImageMonocrome As System.Windows.Forms.PictureBox
    Public WithEvents ImageColor As System.Windows.Forms.PictureBox
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents lblForA3 As System.Windows.Forms.Label
    Public WithEvents lblForDuplex As System.Windows.Forms.Label
    Public WithEvents Frame4 As System.Windows.Forms.GroupBox
    Public WithEvents btnOK As System.Windows.Forms.Button
    Public WithEvents btnCancel As System.Windows.Forms.Button
    Public WithEvents Frame3 As System.Windows.Forms.GroupBox
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents OptPrint2 As System.Windows.Forms.RadioButton
    Public WithEvents OptPrint1 As System.Windows.Forms.RadioButton
    Public WithEvents OptPrint0 As System.Windows.Forms.RadioButton
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    '注: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrintSetting))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ImageListButton = New System.Windows.Forms.ImageList(Me.components)
        Me.chkPrinterManualSetting = New System.Windows.Forms.CheckBox
        Me.chkAllPrintMethodsValid = New System.Windows.Forms.CheckBox
        Me.btnHelp1 = New System.Windows.Forms.Button
        Me.Frame4 = New System.Windows.Forms.GroupBox
        Me.ComboColorMode = New System.Windows.Forms.ComboBox
        Me.ComboPrintQuality = New System.Windows.Forms.ComboBox
        Me.btnSetPrinter = New System.Windows.Forms.Button
        Me.ImageMonocrome = New System.Windows.Forms.PictureBox
        Me.ImageColor = New System.Windows.Forms.PictureBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblForA3 = New System.Windows.Forms.Label
        Me.lblForDuplex = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Frame3 = New System.Windows.Forms.GroupBox
        Me.CheckGroupTitleShowNum = New System.Windows.Forms.CheckBox
        Me.CheckShowGroupTitle = New System.Windows.Forms.CheckBox
        Me.CheckShowCover = New System.Windows.Forms.CheckBox
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.CheckTCAlternated = New System.Windows.Forms.CheckBox
        Me.LabelPaper = New System.Windows.Forms.Label
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.OptPrint2 = New System.Windows.Forms.RadioButton
        Me.OptPrint1 = New System.Windows.Forms.RadioButton
        Me.OptPrint0 = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.FramePrintPage = New System.Windows.Forms.GroupBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.UpDownPageTo = New System.Windows.Forms.NumericUpDown
        Me.UpDownPageFrom = New System.Windows.Forms.NumericUpDown
        Me.OptSelectedPage = New System.Windows.Forms.RadioButton
        Me.OptShownPage = New System.Windows.Forms.RadioButton
        Me.OptAllPage = New System.Windows.Forms.RadioButton
        Me.btnHelp2 = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.PicCollate = New System.Windows.Forms.PictureBox
        Me.CheckCollate = New System.Windows.Forms.CheckBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.NumericCopies = New System.Windows.Forms.NumericUpDown
        Me.CheckPrintTag = New System.Windows.Forms.CheckBox
        Me.Frame4.SuspendLayout()
        CType(Me.ImageMonocrome, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame3.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.FramePrintPage.SuspendLayout()
        CType(Me.UpDownPageTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UpDownPageFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PicCollate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericCopies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageListButton
        '
        Me.ImageListButton.ImageStream = CType(resources.GetObject("ImageListButton.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListButton.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ImageListButton.Images.SetKeyName(0, "")
        '
        'chkPrinterManualSetting
        '
        Me.chkPrinterManualSetting.AutoSize = True
        Me.chkPrinterManualSetting.BackColor = System.Drawing.SystemColors.Control
        Me.chkPrinterManualSetting.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkPrinterManualSetting.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkPrinterManualSetting.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPrinterManualSetting.Location = New System.Drawing.Point(32, 508)
        Me.chkPrinterManualSetting.Name = "chkPrinterManualSetting"
        Me.chkPrinterManualSetting.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkPrinterManualSetting.Size = New System.Drawing.Size(228, 16)
        Me.chkPrinterManualSetting.TabIndex = 25
        Me.chkPrinterManualSetting.Text = "プリンターの印刷設定を手動でおこなう。"
        Me.chkPrinterManualSetting.UseVisualStyleBackColor = False
        '
        'chkAllPrintMethodsValid
        '
        Me.chkAllPrintMethodsValid.AutoSize = True
        Me.chkAllPrintMethodsValid.BackColor = System.Drawing.SystemColors.Control
        Me.chkAllPrintMethodsValid.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAllPrintMethodsValid.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkAllPrintMethodsValid.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAllPrintMethodsValid.Location = New System.Drawing.Point(32, 484)
        Me.chkAllPrintMethodsValid.Name = "chkAllPrintMethodsValid"
        Me.chkAllPrintMethodsValid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAllPrintMethodsValid.Size = New System.Drawing.Size(314, 16)
        Me.chkAllPrintMethodsValid.TabIndex = 24
        Me.chkAllPrintMethodsValid.Text = "すべての印刷方法を有効にする(プリンタ情報とは非連動)"
        Me.chkAllPrintMethodsValid.UseVisualStyleBackColor = False
        '
        'btnHelp1
        '
        Me.btnHelp1.BackColor = System.Drawing.Color.White
        Me.btnHelp1.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnHelp1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnHelp1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnHelp1.Image = CType(resources.GetObject("btnHelp1.Image"), System.Drawing.Image)
        Me.btnHelp1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp1.Location = New System.Drawing.Point(419, 314)
        Me.btnHelp1.Name = "btnHelp1"
        Me.btnHelp1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnHelp1.Size = New System.Drawing.Size(57, 25)
        Me.btnHelp1.TabIndex = 23
        Me.btnHelp1.Text = "Help1"
        Me.btnHelp1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnHelp1.UseVisualStyleBackColor = False
        '
        'Frame4
        '
        Me.Frame4.BackColor = System.Drawing.SystemColors.Control
        Me.Frame4.Controls.Add(Me.ComboColorMode)
        Me.Frame4.Controls.Add(Me.ComboPrintQuality)
        Me.Frame4.Controls.Add(Me.btnSetPrinter)
        Me.Frame4.Controls.Add(Me.ImageMonocrome)
        Me.Frame4.Controls.Add(Me.ImageColor)
        Me.Frame4.Controls.Add(Me.Label4)
        Me.Frame4.Controls.Add(Me.Label7)
        Me.Frame4.Controls.Add(Me.Label6)
        Me.Frame4.Controls.Add(Me.Label2)
        Me.Frame4.Controls.Add(Me.Label3)
        Me.Frame4.Controls.Add(Me.lblForA3)
        Me.Frame4.Controls.Add(Me.lblForDuplex)
        Me.Frame4.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Frame4.ForeColor = System.Drawing.Color.Blue
        Me.Frame4.Location = New System.Drawing.Point(16, 308)
        Me.Frame4.Name = "Frame4"
        Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame4.Size = New System.Drawing.Size(393, 169)
        Me.Frame4.TabIndex = 12
        Me.Frame4.TabStop = False
        Me.Frame4.Text = "■ プリンター情報"
        '
        'ComboColorMode
        '
        Me.ComboColorMode.BackColor = System.Drawing.SystemColors.Window
        Me.ComboColorMode.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboColorMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboColorMode.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ComboColorMode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboColorMode.Location = New System.Drawing.Point(256, 72)
        Me.ComboColorMode.Name = "ComboColorMode"
        Me.ComboColorMode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboColorMode.Size = New System.Drawing.Size(97, 20)
        Me.ComboColorMode.TabIndex = 20
        '
        'ComboPrintQuality
        '
        Me.ComboPrintQuality.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPrintQuality.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPrintQuality.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPrintQuality.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ComboPrintQuality.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPrintQuality.Location = New System.Drawing.Point(64, 72)
        Me.ComboPrintQuality.Name = "ComboPrintQuality"
        Me.ComboPrintQuality.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPrintQuality.Size = New System.Drawing.Size(97, 20)
        Me.ComboPrintQuality.TabIndex = 19
        '
        'btnSetPrinter
        '
        Me.btnSetPrinter.BackColor = System.Drawing.Color.White
        Me.btnSetPrinter.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnSetPrinter.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnSetPrinter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSetPrinter.Location = New System.Drawing.Point(288, 24)
        Me.btnSetPrinter.Name = "btnSetPrinter"
        Me.btnSetPrinter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnSetPrinter.Size = New System.Drawing.Size(97, 25)
        Me.btnSetPrinter.TabIndex = 13
        Me.btnSetPrinter.Text = "機種変更(&R)"
        Me.btnSetPrinter.UseVisualStyleBackColor = False
        '
        'ImageMonocrome
        '
        Me.ImageMonocrome.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageMonocrome.Location = New System.Drawing.Point(360, 88)
        Me.ImageMonocrome.Name = "ImageMonocrome"
        Me.ImageMonocrome.Size = New System.Drawing.Size(20, 20)
        Me.ImageMonocrome.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ImageMonocrome.TabIndex = 27
        Me.ImageMonocrome.TabStop = False
        Me.ImageMonocrome.Visible = False
        '
        'ImageColor
        '
        Me.ImageColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageColor.Location = New System.Drawing.Point(357, 72)
        Me.ImageColor.Name = "ImageColor"
        Me.ImageColor.Size = New System.Drawing.Size(20, 20)
        Me.ImageColor.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ImageColor.TabIndex = 28
        Me.ImageColor.TabStop = False
        Me.ImageColor.Visible = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(8, 104)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(377, 57)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "注)プリンタの用紙選択および両面印刷設定は、ソフトウェア側で自動的に設定されます。"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(184, 75)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(73, 13)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "カラーモード"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(8, 75)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(57, 13)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "印刷品質"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(8, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(97, 17)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "現在のプリンタ　："
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(112, 19)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(170, 24)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Label3"
        '
        'lblForA3
        '
        Me.lblForA3.AutoSize = True
        Me.lblForA3.BackColor = System.Drawing.SystemColors.Control
        Me.lblForA3.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblForA3.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblForA3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblForA3.Location = New System.Drawing.Point(8, 48)
        Me.lblForA3.Name = "lblForA3"
        Me.lblForA3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblForA3.Size = New System.Drawing.Size(38, 12)
        Me.lblForA3.TabIndex = 15
        Me.lblForA3.Text = "Label4"
        '
        'lblForDuplex
        '
        Me.lblForDuplex.AutoSize = True
        Me.lblForDuplex.BackColor = System.Drawing.SystemColors.Control
        Me.lblForDuplex.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblForDuplex.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblForDuplex.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblForDuplex.Location = New System.Drawing.Point(112, 48)
        Me.lblForDuplex.Name = "lblForDuplex"
        Me.lblForDuplex.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblForDuplex.Size = New System.Drawing.Size(38, 12)
        Me.lblForDuplex.TabIndex = 14
        Me.lblForDuplex.Text = "Label4"
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.Color.White
        Me.btnOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnOK.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOK.Location = New System.Drawing.Point(413, 484)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnOK.Size = New System.Drawing.Size(70, 30)
        Me.btnOK.TabIndex = 11
        Me.btnOK.Text = "   次へ"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.White
        Me.btnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancel.Location = New System.Drawing.Point(413, 447)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnCancel.Size = New System.Drawing.Size(70, 30)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "   Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.CheckGroupTitleShowNum)
        Me.Frame3.Controls.Add(Me.CheckShowGroupTitle)
        Me.Frame3.Controls.Add(Me.CheckShowCover)
        Me.Frame3.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Frame3.ForeColor = System.Drawing.Color.Blue
        Me.Frame3.Location = New System.Drawing.Point(346, 14)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(130, 148)
        Me.Frame3.TabIndex = 6
        Me.Frame3.TabStop = False
        Me.Frame3.Text = "■ 表紙の印刷"
        '
        'CheckGroupTitleShowNum
        '
        Me.CheckGroupTitleShowNum.Checked = True
        Me.CheckGroupTitleShowNum.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckGroupTitleShowNum.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckGroupTitleShowNum.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CheckGroupTitleShowNum.Location = New System.Drawing.Point(8, 72)
        Me.CheckGroupTitleShowNum.Name = "CheckGroupTitleShowNum"
        Me.CheckGroupTitleShowNum.Size = New System.Drawing.Size(118, 40)
        Me.CheckGroupTitleShowNum.TabIndex = 127
        Me.CheckGroupTitleShowNum.Text = "グループタイトルページにページ番号を付ける"
        Me.CheckGroupTitleShowNum.UseVisualStyleBackColor = True
        '
        'CheckShowGroupTitle
        '
        Me.CheckShowGroupTitle.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckShowGroupTitle.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CheckShowGroupTitle.Location = New System.Drawing.Point(8, 37)
        Me.CheckShowGroupTitle.Name = "CheckShowGroupTitle"
        Me.CheckShowGroupTitle.Size = New System.Drawing.Size(110, 30)
        Me.CheckShowGroupTitle.TabIndex = 11
        Me.CheckShowGroupTitle.Text = "グループタイトルを印刷する"
        Me.CheckShowGroupTitle.UseVisualStyleBackColor = True
        '
        'CheckShowCover
        '
        Me.CheckShowCover.AutoSize = True
        Me.CheckShowCover.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckShowCover.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CheckShowCover.Location = New System.Drawing.Point(8, 18)
        Me.CheckShowCover.Name = "CheckShowCover"
        Me.CheckShowCover.Size = New System.Drawing.Size(104, 16)
        Me.CheckShowCover.TabIndex = 10
        Me.CheckShowCover.Text = "表紙を印刷する"
        Me.CheckShowCover.UseVisualStyleBackColor = True
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.CheckTCAlternated)
        Me.Frame1.Controls.Add(Me.LabelPaper)
        Me.Frame1.Controls.Add(Me.Frame2)
        Me.Frame1.Controls.Add(Me.OptPrint2)
        Me.Frame1.Controls.Add(Me.OptPrint1)
        Me.Frame1.Controls.Add(Me.OptPrint0)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Frame1.ForeColor = System.Drawing.Color.Blue
        Me.Frame1.Location = New System.Drawing.Point(16, 14)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(322, 159)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "■ 印刷方法を設定して下さい"
        '
        'CheckTCAlternated
        '
        Me.CheckTCAlternated.AutoSize = True
        Me.CheckTCAlternated.BackColor = System.Drawing.SystemColors.Control
        Me.CheckTCAlternated.Checked = True
        Me.CheckTCAlternated.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckTCAlternated.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckTCAlternated.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckTCAlternated.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckTCAlternated.Location = New System.Drawing.Point(8, 137)
        Me.CheckTCAlternated.Name = "CheckTCAlternated"
        Me.CheckTCAlternated.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckTCAlternated.Size = New System.Drawing.Size(234, 16)
        Me.CheckTCAlternated.TabIndex = 122
        Me.CheckTCAlternated.Text = "コメント欄をページ毎に左右交互表示する"
        Me.CheckTCAlternated.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckTCAlternated.UseVisualStyleBackColor = False
        '
        'LabelPaper
        '
        Me.LabelPaper.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelPaper.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LabelPaper.Location = New System.Drawing.Point(191, 108)
        Me.LabelPaper.Name = "LabelPaper"
        Me.LabelPaper.Size = New System.Drawing.Size(121, 16)
        Me.LabelPaper.TabIndex = 6
        Me.LabelPaper.Text = "【用紙サイズ：A4】"
        Me.LabelPaper.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(191, 15)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(121, 85)
        Me.Frame2.TabIndex = 5
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "イメージ"
        '
        'OptPrint2
        '
        Me.OptPrint2.AutoSize = True
        Me.OptPrint2.BackColor = System.Drawing.SystemColors.Control
        Me.OptPrint2.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptPrint2.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OptPrint2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptPrint2.Location = New System.Drawing.Point(8, 71)
        Me.OptPrint2.Name = "OptPrint2"
        Me.OptPrint2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptPrint2.Size = New System.Drawing.Size(133, 16)
        Me.OptPrint2.TabIndex = 3
        Me.OptPrint2.TabStop = True
        Me.OptPrint2.Text = "袋とじ印刷(片面印刷)"
        Me.OptPrint2.UseVisualStyleBackColor = False
        '
        'OptPrint1
        '
        Me.OptPrint1.AutoSize = True
        Me.OptPrint1.BackColor = System.Drawing.SystemColors.Control
        Me.OptPrint1.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptPrint1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OptPrint1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptPrint1.Location = New System.Drawing.Point(8, 47)
        Me.OptPrint1.Name = "OptPrint1"
        Me.OptPrint1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptPrint1.Size = New System.Drawing.Size(137, 16)
        Me.OptPrint1.TabIndex = 2
        Me.OptPrint1.TabStop = True
        Me.OptPrint1.Text = "見開き印刷(両面印刷)"
        Me.OptPrint1.UseVisualStyleBackColor = False
        '
        'OptPrint0
        '
        Me.OptPrint0.AutoSize = True
        Me.OptPrint0.BackColor = System.Drawing.SystemColors.Control
        Me.OptPrint0.Checked = True
        Me.OptPrint0.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptPrint0.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OptPrint0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptPrint0.Location = New System.Drawing.Point(8, 24)
        Me.OptPrint0.Name = "OptPrint0"
        Me.OptPrint0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptPrint0.Size = New System.Drawing.Size(127, 16)
        Me.OptPrint0.TabIndex = 1
        Me.OptPrint0.TabStop = True
        Me.OptPrint0.Text = "通常印刷(片面印刷)"
        Me.OptPrint0.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(24, 88)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(169, 25)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "(A4ページをA3用紙の左右/上下に配置して印刷"
        '
        'FramePrintPage
        '
        Me.FramePrintPage.BackColor = System.Drawing.SystemColors.Control
        Me.FramePrintPage.Controls.Add(Me.Label8)
        Me.FramePrintPage.Controls.Add(Me.Label5)
        Me.FramePrintPage.Controls.Add(Me.UpDownPageTo)
        Me.FramePrintPage.Controls.Add(Me.UpDownPageFrom)
        Me.FramePrintPage.Controls.Add(Me.OptSelectedPage)
        Me.FramePrintPage.Controls.Add(Me.OptShownPage)
        Me.FramePrintPage.Controls.Add(Me.OptAllPage)
        Me.FramePrintPage.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FramePrintPage.ForeColor = System.Drawing.Color.Blue
        Me.FramePrintPage.Location = New System.Drawing.Point(16, 184)
        Me.FramePrintPage.Name = "FramePrintPage"
        Me.FramePrintPage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FramePrintPage.Size = New System.Drawing.Size(223, 118)
        Me.FramePrintPage.TabIndex = 26
        Me.FramePrintPage.TabStop = False
        Me.FramePrintPage.Text = "■ 印刷ページ"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(150, 93)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(61, 12)
        Me.Label8.TabIndex = 20
        Me.Label8.Text = "ページまで"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(150, 68)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(61, 12)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "ページから"
        '
        'UpDownPageTo
        '
        Me.UpDownPageTo.BackColor = System.Drawing.Color.White
        Me.UpDownPageTo.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.UpDownPageTo.Location = New System.Drawing.Point(106, 91)
        Me.UpDownPageTo.Name = "UpDownPageTo"
        Me.UpDownPageTo.Size = New System.Drawing.Size(39, 19)
        Me.UpDownPageTo.TabIndex = 11
        Me.UpDownPageTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'UpDownPageFrom
        '
        Me.UpDownPageFrom.BackColor = System.Drawing.Color.White
        Me.UpDownPageFrom.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.UpDownPageFrom.Location = New System.Drawing.Point(106, 66)
        Me.UpDownPageFrom.Name = "UpDownPageFrom"
        Me.UpDownPageFrom.Size = New System.Drawing.Size(39, 19)
        Me.UpDownPageFrom.TabIndex = 10
        Me.UpDownPageFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'OptSelectedPage
        '
        Me.OptSelectedPage.AutoSize = True
        Me.OptSelectedPage.BackColor = System.Drawing.SystemColors.Control
        Me.OptSelectedPage.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptSelectedPage.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OptSelectedPage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptSelectedPage.Location = New System.Drawing.Point(8, 66)
        Me.OptSelectedPage.Name = "OptSelectedPage"
        Me.OptSelectedPage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptSelectedPage.Size = New System.Drawing.Size(81, 16)
        Me.OptSelectedPage.TabIndex = 9
        Me.OptSelectedPage.TabStop = True
        Me.OptSelectedPage.Text = "ページ指定"
        Me.OptSelectedPage.UseVisualStyleBackColor = False
        '
        'OptShownPage
        '
        Me.OptShownPage.AutoSize = True
        Me.OptShownPage.BackColor = System.Drawing.SystemColors.Control
        Me.OptShownPage.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptShownPage.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OptShownPage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptShownPage.Location = New System.Drawing.Point(8, 44)
        Me.OptShownPage.Name = "OptShownPage"
        Me.OptShownPage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptShownPage.Size = New System.Drawing.Size(177, 16)
        Me.OptShownPage.TabIndex = 8
        Me.OptShownPage.TabStop = True
        Me.OptShownPage.Text = "現在選択中のページ(2ページ)"
        Me.OptShownPage.UseVisualStyleBackColor = False
        '
        'OptAllPage
        '
        Me.OptAllPage.AutoSize = True
        Me.OptAllPage.BackColor = System.Drawing.SystemColors.Control
        Me.OptAllPage.Checked = True
        Me.OptAllPage.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptAllPage.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OptAllPage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptAllPage.Location = New System.Drawing.Point(8, 22)
        Me.OptAllPage.Name = "OptAllPage"
        Me.OptAllPage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptAllPage.Size = New System.Drawing.Size(134, 16)
        Me.OptAllPage.TabIndex = 7
        Me.OptAllPage.TabStop = True
        Me.OptAllPage.Text = "すべて (全126ページ)"
        Me.OptAllPage.UseVisualStyleBackColor = False
        '
        'btnHelp2
        '
        Me.btnHelp2.BackColor = System.Drawing.Color.White
        Me.btnHelp2.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnHelp2.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnHelp2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnHelp2.Image = CType(resources.GetObject("btnHelp2.Image"), System.Drawing.Image)
        Me.btnHelp2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp2.Location = New System.Drawing.Point(419, 343)
        Me.btnHelp2.Name = "btnHelp2"
        Me.btnHelp2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnHelp2.Size = New System.Drawing.Size(57, 25)
        Me.btnHelp2.TabIndex = 30
        Me.btnHelp2.Text = "Help2"
        Me.btnHelp2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnHelp2.UseVisualStyleBackColor = False
        Me.btnHelp2.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Controls.Add(Me.PicCollate)
        Me.GroupBox1.Controls.Add(Me.CheckCollate)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.NumericCopies)
        Me.GroupBox1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.Blue
        Me.GroupBox1.Location = New System.Drawing.Point(250, 184)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox1.Size = New System.Drawing.Size(226, 118)
        Me.GroupBox1.TabIndex = 31
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "■ 印刷部数"
        '
        'PicCollate
        '
        Me.PicCollate.Location = New System.Drawing.Point(82, 71)
        Me.PicCollate.Name = "PicCollate"
        Me.PicCollate.Size = New System.Drawing.Size(116, 40)
        Me.PicCollate.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PicCollate.TabIndex = 22
        Me.PicCollate.TabStop = False
        '
        'CheckCollate
        '
        Me.CheckCollate.AutoSize = True
        Me.CheckCollate.Checked = True
        Me.CheckCollate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckCollate.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckCollate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CheckCollate.Location = New System.Drawing.Point(24, 48)
        Me.CheckCollate.Name = "CheckCollate"
        Me.CheckCollate.Size = New System.Drawing.Size(95, 16)
        Me.CheckCollate.TabIndex = 21
        Me.CheckCollate.Text = "部単位で印刷"
        Me.CheckCollate.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.SystemColors.Control
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label9.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(22, 25)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(53, 12)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "印刷部数"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(155, 27)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(17, 12)
        Me.Label10.TabIndex = 19
        Me.Label10.Text = "部"
        '
        'NumericCopies
        '
        Me.NumericCopies.BackColor = System.Drawing.Color.White
        Me.NumericCopies.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.NumericCopies.Location = New System.Drawing.Point(78, 23)
        Me.NumericCopies.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericCopies.Name = "NumericCopies"
        Me.NumericCopies.Size = New System.Drawing.Size(71, 19)
        Me.NumericCopies.TabIndex = 10
        Me.NumericCopies.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.NumericCopies.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'CheckPrintTag
        '
        Me.CheckPrintTag.AutoSize = True
        Me.CheckPrintTag.BackColor = System.Drawing.SystemColors.Control
        Me.CheckPrintTag.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckPrintTag.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckPrintTag.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckPrintTag.Location = New System.Drawing.Point(355, 170)
        Me.CheckPrintTag.Name = "CheckPrintTag"
        Me.CheckPrintTag.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckPrintTag.Size = New System.Drawing.Size(104, 16)
        Me.CheckPrintTag.TabIndex = 125
        Me.CheckPrintTag.Text = "付箋を印刷する"
        Me.CheckPrintTag.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckPrintTag.UseVisualStyleBackColor = False
        '
        'frmPrintSetting
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(487, 533)
        Me.Controls.Add(Me.CheckPrintTag)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnHelp2)
        Me.Controls.Add(Me.FramePrintPage)
        Me.Controls.Add(Me.chkPrinterManualSetting)
        Me.Controls.Add(Me.chkAllPrintMethodsValid)
        Me.Controls.Add(Me.btnHelp1)
        Me.Controls.Add(Me.Frame4)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Frame3)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 29)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrintSetting"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "印刷基本設定"
        Me.Frame4.ResumeLayout(False)
        Me.Frame4.PerformLayout()
        CType(Me.ImageMonocrome, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.FramePrintPage.ResumeLayout(False)
        Me.FramePrintPage.PerformLayout()
        CType(Me.UpDownPageTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UpDownPageFrom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PicCollate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericCopies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents FramePrintPage As System.Windows.Forms.GroupBox
    Public WithEvents OptShownPage As System.Windows.Forms.RadioButton
    Public WithEvents OptAllPage As System.Windows.Forms.RadioButton
    Public WithEvents OptSelectedPage As System.Windows.Forms.RadioButton
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents UpDownPageTo As System.Windows.Forms.NumericUpDown
    Friend WithEvents UpDownPageFrom As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelPaper As System.Windows.Forms.Label
    Public WithEvents btnHelp2 As System.Windows.Forms.Button
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents NumericCopies As System.Windows.Forms.NumericUpDown
    Friend WithEvents PicCollate As System.Windows.Forms.PictureBox
    Friend WithEvents CheckCollate As System.Windows.Forms.CheckBox
    Friend WithEvents CheckShowGroupTitle As System.Windows.Forms.CheckBox
    Friend WithEvents CheckShowCover As System.Windows.Forms.CheckBox
    Public WithEvents CheckTCAlternated As System.Windows.Forms.CheckBox
    Public WithEvents CheckPrintTag As System.Windows.Forms.CheckBox
    Friend WithEvents CheckGroupTitleShowNum As System.Windows.Forms.CheckBox
#End Region
End Class
