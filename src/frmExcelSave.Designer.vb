<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExcelSave
#Region "Windows フォーム デザイナで生成されたコード "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub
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
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'Windows フォーム デザイナを使用して変更できます。
	'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExcelSave))
        Me.btnHelp = New System.Windows.Forms.Button
        Me.ComboSaveStyle = New System.Windows.Forms.ComboBox
        Me.chkSaveStyleChange = New System.Windows.Forms.CheckBox
        Me.chkSaveCover = New System.Windows.Forms.CheckBox
        Me.chkExcelOpen = New System.Windows.Forms.CheckBox
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.Slider1 = New System.Windows.Forms.TrackBar
        Me.TextValue = New System.Windows.Forms.TextBox
        Me.Image2 = New System.Windows.Forms.PictureBox
        Me.Image1 = New System.Windows.Forms.PictureBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.Option1 = New System.Windows.Forms.RadioButton
        Me.Option2 = New System.Windows.Forms.RadioButton
        Me.btnOK = New System.Windows.Forms.Button
        Me.LabelSaveStyle2 = New System.Windows.Forms.Label
        Me.LabelSaveStyle1 = New System.Windows.Forms.Label
        Me.FrameExcelsavePage = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.UpDownPageTo = New System.Windows.Forms.NumericUpDown
        Me.UpDownPageFrom = New System.Windows.Forms.NumericUpDown
        Me.OptSelectedPage = New System.Windows.Forms.RadioButton
        Me.OptShownPage = New System.Windows.Forms.RadioButton
        Me.OptAllPage = New System.Windows.Forms.RadioButton
        Me.CheckSaveTag = New System.Windows.Forms.CheckBox
        Me.CheckGroupTitleShowNum = New System.Windows.Forms.CheckBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.CheckSaveAsJPEG = New System.Windows.Forms.CheckBox
        Me.CheckSATUEIBI = New System.Windows.Forms.CheckBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ExcelManualCorrect = New System.Windows.Forms.NumericUpDown
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnHelpExcelSaveCommentType = New System.Windows.Forms.Button
        Me.CheckMargin = New System.Windows.Forms.CheckBox
        Me.OptSeparate = New System.Windows.Forms.RadioButton
        Me.OptUnite = New System.Windows.Forms.RadioButton
        Me.Frame2.SuspendLayout()
        CType(Me.Slider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame1.SuspendLayout()
        Me.FrameExcelsavePage.SuspendLayout()
        CType(Me.UpDownPageTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UpDownPageFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExcelManualCorrect, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnHelp
        '
        Me.btnHelp.BackColor = System.Drawing.Color.White
        Me.btnHelp.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnHelp.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnHelp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnHelp.Image = CType(resources.GetObject("btnHelp.Image"), System.Drawing.Image)
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(257, 286)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnHelp.Size = New System.Drawing.Size(55, 20)
        Me.btnHelp.TabIndex = 36
        Me.btnHelp.Text = "   Help"
        Me.btnHelp.UseVisualStyleBackColor = False
        '
        'ComboSaveStyle
        '
        Me.ComboSaveStyle.BackColor = System.Drawing.SystemColors.Window
        Me.ComboSaveStyle.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboSaveStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSaveStyle.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ComboSaveStyle.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboSaveStyle.Location = New System.Drawing.Point(145, 307)
        Me.ComboSaveStyle.Name = "ComboSaveStyle"
        Me.ComboSaveStyle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboSaveStyle.Size = New System.Drawing.Size(97, 20)
        Me.ComboSaveStyle.TabIndex = 33
        '
        'chkSaveStyleChange
        '
        Me.chkSaveStyleChange.AutoSize = True
        Me.chkSaveStyleChange.BackColor = System.Drawing.SystemColors.Control
        Me.chkSaveStyleChange.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSaveStyleChange.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkSaveStyleChange.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSaveStyleChange.Location = New System.Drawing.Point(33, 290)
        Me.chkSaveStyleChange.Name = "chkSaveStyleChange"
        Me.chkSaveStyleChange.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSaveStyleChange.Size = New System.Drawing.Size(202, 16)
        Me.chkSaveStyleChange.TabIndex = 32
        Me.chkSaveStyleChange.Text = "保存形式を変更する(袋とじ、見開き)"
        Me.chkSaveStyleChange.UseVisualStyleBackColor = False
        '
        'chkSaveCover
        '
        Me.chkSaveCover.AutoSize = True
        Me.chkSaveCover.BackColor = System.Drawing.SystemColors.Control
        Me.chkSaveCover.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSaveCover.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkSaveCover.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSaveCover.Location = New System.Drawing.Point(33, 335)
        Me.chkSaveCover.Name = "chkSaveCover"
        Me.chkSaveCover.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSaveCover.Size = New System.Drawing.Size(179, 16)
        Me.chkSaveCover.TabIndex = 31
        Me.chkSaveCover.Text = "表紙・グループタイトルも保存する"
        Me.chkSaveCover.UseVisualStyleBackColor = False
        '
        'chkExcelOpen
        '
        Me.chkExcelOpen.AutoSize = True
        Me.chkExcelOpen.BackColor = System.Drawing.SystemColors.Control
        Me.chkExcelOpen.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkExcelOpen.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkExcelOpen.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkExcelOpen.Location = New System.Drawing.Point(33, 393)
        Me.chkExcelOpen.Name = "chkExcelOpen"
        Me.chkExcelOpen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkExcelOpen.Size = New System.Drawing.Size(158, 16)
        Me.chkExcelOpen.TabIndex = 30
        Me.chkExcelOpen.Text = "Excel保存後にファイルを開く"
        Me.chkExcelOpen.UseVisualStyleBackColor = False
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.Slider1)
        Me.Frame2.Controls.Add(Me.TextValue)
        Me.Frame2.Controls.Add(Me.Image2)
        Me.Frame2.Controls.Add(Me.Image1)
        Me.Frame2.Controls.Add(Me.Label20)
        Me.Frame2.Controls.Add(Me.Label7)
        Me.Frame2.Controls.Add(Me.Label2)
        Me.Frame2.Controls.Add(Me.Label6)
        Me.Frame2.Controls.Add(Me.Label21)
        Me.Frame2.Controls.Add(Me.Label4)
        Me.Frame2.Controls.Add(Me.Label3)
        Me.Frame2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Frame2.ForeColor = System.Drawing.Color.Blue
        Me.Frame2.Location = New System.Drawing.Point(33, 92)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(414, 92)
        Me.Frame2.TabIndex = 29
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "■ 写真の画質"
        '
        'Slider1
        '
        Me.Slider1.Location = New System.Drawing.Point(54, 27)
        Me.Slider1.Maximum = 100
        Me.Slider1.Name = "Slider1"
        Me.Slider1.Size = New System.Drawing.Size(220, 45)
        Me.Slider1.TabIndex = 18
        Me.Slider1.TickFrequency = 10
        Me.Slider1.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        '
        'TextValue
        '
        Me.TextValue.AcceptsReturn = True
        Me.TextValue.BackColor = System.Drawing.SystemColors.Window
        Me.TextValue.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextValue.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextValue.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextValue.Location = New System.Drawing.Point(328, 39)
        Me.TextValue.MaxLength = 0
        Me.TextValue.Name = "TextValue"
        Me.TextValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextValue.ShortcutsEnabled = False
        Me.TextValue.Size = New System.Drawing.Size(41, 19)
        Me.TextValue.TabIndex = 14
        Me.TextValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Image2
        '
        Me.Image2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image2.Image = CType(resources.GetObject("Image2.Image"), System.Drawing.Image)
        Me.Image2.Location = New System.Drawing.Point(290, 17)
        Me.Image2.Name = "Image2"
        Me.Image2.Size = New System.Drawing.Size(33, 36)
        Me.Image2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Image2.TabIndex = 15
        Me.Image2.TabStop = False
        '
        'Image1
        '
        Me.Image1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.Image = CType(resources.GetObject("Image1.Image"), System.Drawing.Image)
        Me.Image1.Location = New System.Drawing.Point(14, 17)
        Me.Image1.Name = "Image1"
        Me.Image1.Size = New System.Drawing.Size(34, 36)
        Me.Image1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Image1.TabIndex = 16
        Me.Image1.TabStop = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.BackColor = System.Drawing.SystemColors.Control
        Me.Label20.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label20.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label20.Location = New System.Drawing.Point(154, 14)
        Me.Label20.Name = "Label20"
        Me.Label20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label20.Size = New System.Drawing.Size(23, 13)
        Me.Label20.TabIndex = 17
        Me.Label20.Text = "50"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(373, 42)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(11, 12)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "%"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(315, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(11, 12)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "%"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(243, 14)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(31, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "100"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.BackColor = System.Drawing.SystemColors.Control
        Me.Label21.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label21.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label21.Location = New System.Drawing.Point(62, 14)
        Me.Label21.Name = "Label21"
        Me.Label21.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label21.Size = New System.Drawing.Size(15, 13)
        Me.Label21.TabIndex = 12
        Me.Label21.Text = "0"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(280, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(51, 26)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "サイズ大" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "画質高"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(4, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(51, 26)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "サイズ小" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "画質低"
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.White
        Me.btnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancel.Location = New System.Drawing.Point(304, 413)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnCancel.Size = New System.Drawing.Size(70, 30)
        Me.btnCancel.TabIndex = 28
        Me.btnCancel.Text = "   Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.Option1)
        Me.Frame1.Controls.Add(Me.Option2)
        Me.Frame1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Frame1.ForeColor = System.Drawing.Color.Blue
        Me.Frame1.Location = New System.Drawing.Point(33, 12)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(414, 73)
        Me.Frame1.TabIndex = 27
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "■ アルバムの展開方法"
        '
        'Option1
        '
        Me.Option1.AutoSize = True
        Me.Option1.BackColor = System.Drawing.SystemColors.Control
        Me.Option1.Checked = True
        Me.Option1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Option1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Option1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Option1.Location = New System.Drawing.Point(10, 18)
        Me.Option1.Name = "Option1"
        Me.Option1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Option1.Size = New System.Drawing.Size(338, 16)
        Me.Option1.TabIndex = 9
        Me.Option1.TabStop = True
        Me.Option1.Text = "すべてのページを一つのシートに展開する(但し、レイアウト毎に展開)"
        Me.Option1.UseVisualStyleBackColor = False
        '
        'Option2
        '
        Me.Option2.AutoSize = True
        Me.Option2.BackColor = System.Drawing.SystemColors.Control
        Me.Option2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Option2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Option2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Option2.Location = New System.Drawing.Point(10, 42)
        Me.Option2.Name = "Option2"
        Me.Option2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Option2.Size = New System.Drawing.Size(215, 16)
        Me.Option2.TabIndex = 8
        Me.Option2.TabStop = True
        Me.Option2.Text = "すべてのページを別々のシートに展開する"
        Me.Option2.UseVisualStyleBackColor = False
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.Color.White
        Me.btnOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnOK.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOK.Location = New System.Drawing.Point(377, 413)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnOK.Size = New System.Drawing.Size(70, 30)
        Me.btnOK.TabIndex = 26
        Me.btnOK.Text = "   OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'LabelSaveStyle2
        '
        Me.LabelSaveStyle2.AutoSize = True
        Me.LabelSaveStyle2.BackColor = System.Drawing.SystemColors.Control
        Me.LabelSaveStyle2.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelSaveStyle2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelSaveStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelSaveStyle2.Location = New System.Drawing.Point(249, 311)
        Me.LabelSaveStyle2.Name = "LabelSaveStyle2"
        Me.LabelSaveStyle2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelSaveStyle2.Size = New System.Drawing.Size(192, 12)
        Me.LabelSaveStyle2.TabIndex = 35
        Me.LabelSaveStyle2.Text = "(ExcelではA3片面印刷形式となります)"
        '
        'LabelSaveStyle1
        '
        Me.LabelSaveStyle1.AutoSize = True
        Me.LabelSaveStyle1.BackColor = System.Drawing.SystemColors.Control
        Me.LabelSaveStyle1.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelSaveStyle1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelSaveStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelSaveStyle1.Location = New System.Drawing.Point(73, 311)
        Me.LabelSaveStyle1.Name = "LabelSaveStyle1"
        Me.LabelSaveStyle1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelSaveStyle1.Size = New System.Drawing.Size(71, 12)
        Me.LabelSaveStyle1.TabIndex = 34
        Me.LabelSaveStyle1.Text = "保存形式・・・"
        '
        'FrameExcelsavePage
        '
        Me.FrameExcelsavePage.BackColor = System.Drawing.SystemColors.Control
        Me.FrameExcelsavePage.Controls.Add(Me.Label5)
        Me.FrameExcelsavePage.Controls.Add(Me.UpDownPageTo)
        Me.FrameExcelsavePage.Controls.Add(Me.UpDownPageFrom)
        Me.FrameExcelsavePage.Controls.Add(Me.OptSelectedPage)
        Me.FrameExcelsavePage.Controls.Add(Me.OptShownPage)
        Me.FrameExcelsavePage.Controls.Add(Me.OptAllPage)
        Me.FrameExcelsavePage.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FrameExcelsavePage.ForeColor = System.Drawing.Color.Blue
        Me.FrameExcelsavePage.Location = New System.Drawing.Point(33, 191)
        Me.FrameExcelsavePage.Name = "FrameExcelsavePage"
        Me.FrameExcelsavePage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FrameExcelsavePage.Size = New System.Drawing.Size(215, 85)
        Me.FrameExcelsavePage.TabIndex = 38
        Me.FrameExcelsavePage.TabStop = False
        Me.FrameExcelsavePage.Text = "■ 保存ページ"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(150, 62)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(17, 12)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "～"
        '
        'UpDownPageTo
        '
        Me.UpDownPageTo.BackColor = System.Drawing.Color.White
        Me.UpDownPageTo.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.UpDownPageTo.Location = New System.Drawing.Point(168, 60)
        Me.UpDownPageTo.Name = "UpDownPageTo"
        Me.UpDownPageTo.Size = New System.Drawing.Size(39, 19)
        Me.UpDownPageTo.TabIndex = 11
        Me.UpDownPageTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'UpDownPageFrom
        '
        Me.UpDownPageFrom.BackColor = System.Drawing.Color.White
        Me.UpDownPageFrom.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.UpDownPageFrom.Location = New System.Drawing.Point(105, 60)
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
        Me.OptSelectedPage.Location = New System.Drawing.Point(8, 60)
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
        Me.OptShownPage.Location = New System.Drawing.Point(8, 38)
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
        Me.OptAllPage.Location = New System.Drawing.Point(8, 16)
        Me.OptAllPage.Name = "OptAllPage"
        Me.OptAllPage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptAllPage.Size = New System.Drawing.Size(134, 16)
        Me.OptAllPage.TabIndex = 7
        Me.OptAllPage.TabStop = True
        Me.OptAllPage.Text = "すべて (全126ページ)"
        Me.OptAllPage.UseVisualStyleBackColor = False
        '
        'CheckSaveTag
        '
        Me.CheckSaveTag.AutoSize = True
        Me.CheckSaveTag.BackColor = System.Drawing.SystemColors.Control
        Me.CheckSaveTag.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckSaveTag.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckSaveTag.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckSaveTag.Location = New System.Drawing.Point(33, 373)
        Me.CheckSaveTag.Name = "CheckSaveTag"
        Me.CheckSaveTag.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckSaveTag.Size = New System.Drawing.Size(104, 16)
        Me.CheckSaveTag.TabIndex = 125
        Me.CheckSaveTag.Text = "付箋を保存する"
        Me.CheckSaveTag.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckSaveTag.UseVisualStyleBackColor = False
        '
        'CheckGroupTitleShowNum
        '
        Me.CheckGroupTitleShowNum.AutoSize = True
        Me.CheckGroupTitleShowNum.Checked = True
        Me.CheckGroupTitleShowNum.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckGroupTitleShowNum.Location = New System.Drawing.Point(73, 352)
        Me.CheckGroupTitleShowNum.Name = "CheckGroupTitleShowNum"
        Me.CheckGroupTitleShowNum.Size = New System.Drawing.Size(230, 16)
        Me.CheckGroupTitleShowNum.TabIndex = 126
        Me.CheckGroupTitleShowNum.Text = "グループタイトルページにページ番号を付ける"
        Me.CheckGroupTitleShowNum.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(31, 458)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(344, 12)
        Me.Label9.TabIndex = 127
        Me.Label9.Text = "注)Excel保存がうまくできなかった場合は、　　　　を対処してみて下さい。"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(230, 457)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(33, 12)
        Me.LinkLabel1.TabIndex = 128
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "こちら"
        '
        'CheckSaveAsJPEG
        '
        Me.CheckSaveAsJPEG.AutoSize = True
        Me.CheckSaveAsJPEG.BackColor = System.Drawing.SystemColors.Control
        Me.CheckSaveAsJPEG.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckSaveAsJPEG.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckSaveAsJPEG.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckSaveAsJPEG.Location = New System.Drawing.Point(33, 433)
        Me.CheckSaveAsJPEG.Name = "CheckSaveAsJPEG"
        Me.CheckSaveAsJPEG.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckSaveAsJPEG.Size = New System.Drawing.Size(128, 16)
        Me.CheckSaveAsJPEG.TabIndex = 129
        Me.CheckSaveAsJPEG.Text = "JPEGに変換して保存"
        Me.CheckSaveAsJPEG.UseVisualStyleBackColor = False
        '
        'CheckSATUEIBI
        '
        Me.CheckSATUEIBI.AutoSize = True
        Me.CheckSATUEIBI.BackColor = System.Drawing.SystemColors.Control
        Me.CheckSATUEIBI.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckSATUEIBI.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckSATUEIBI.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckSATUEIBI.Location = New System.Drawing.Point(33, 413)
        Me.CheckSATUEIBI.Name = "CheckSATUEIBI"
        Me.CheckSATUEIBI.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckSATUEIBI.Size = New System.Drawing.Size(149, 16)
        Me.CheckSATUEIBI.TabIndex = 130
        Me.CheckSATUEIBI.Text = "撮影日を写真と合成する"
        Me.CheckSATUEIBI.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckSATUEIBI.UseVisualStyleBackColor = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(425, 372)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(19, 12)
        Me.Label10.TabIndex = 134
        Me.Label10.Text = "(%)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(337, 353)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 12)
        Me.Label1.TabIndex = 133
        Me.Label1.Text = "罫線間隔の微調整"
        '
        'ExcelManualCorrect
        '
        Me.ExcelManualCorrect.Location = New System.Drawing.Point(381, 368)
        Me.ExcelManualCorrect.Maximum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.ExcelManualCorrect.Minimum = New Decimal(New Integer() {3, 0, 0, -2147483648})
        Me.ExcelManualCorrect.Name = "ExcelManualCorrect"
        Me.ExcelManualCorrect.ReadOnly = True
        Me.ExcelManualCorrect.Size = New System.Drawing.Size(40, 19)
        Me.ExcelManualCorrect.TabIndex = 132
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Controls.Add(Me.btnHelpExcelSaveCommentType)
        Me.GroupBox1.Controls.Add(Me.CheckMargin)
        Me.GroupBox1.Controls.Add(Me.OptSeparate)
        Me.GroupBox1.Controls.Add(Me.OptUnite)
        Me.GroupBox1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.Blue
        Me.GroupBox1.Location = New System.Drawing.Point(257, 191)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox1.Size = New System.Drawing.Size(190, 85)
        Me.GroupBox1.TabIndex = 135
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "■ コメント欄の構造"
        '
        'btnHelpExcelSaveCommentType
        '
        Me.btnHelpExcelSaveCommentType.BackColor = System.Drawing.Color.White
        Me.btnHelpExcelSaveCommentType.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnHelpExcelSaveCommentType.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnHelpExcelSaveCommentType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnHelpExcelSaveCommentType.Image = CType(resources.GetObject("btnHelpExcelSaveCommentType.Image"), System.Drawing.Image)
        Me.btnHelpExcelSaveCommentType.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelpExcelSaveCommentType.Location = New System.Drawing.Point(129, 12)
        Me.btnHelpExcelSaveCommentType.Name = "btnHelpExcelSaveCommentType"
        Me.btnHelpExcelSaveCommentType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnHelpExcelSaveCommentType.Size = New System.Drawing.Size(55, 20)
        Me.btnHelpExcelSaveCommentType.TabIndex = 128
        Me.btnHelpExcelSaveCommentType.Text = "   Help"
        Me.btnHelpExcelSaveCommentType.UseVisualStyleBackColor = False
        '
        'CheckMargin
        '
        Me.CheckMargin.AutoSize = True
        Me.CheckMargin.BackColor = System.Drawing.SystemColors.Control
        Me.CheckMargin.Cursor = System.Windows.Forms.Cursors.Default
        Me.CheckMargin.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckMargin.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckMargin.Location = New System.Drawing.Point(43, 60)
        Me.CheckMargin.Name = "CheckMargin"
        Me.CheckMargin.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckMargin.Size = New System.Drawing.Size(138, 16)
        Me.CheckMargin.TabIndex = 127
        Me.CheckMargin.Text = "行高に余裕を持たせる"
        Me.CheckMargin.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckMargin.UseVisualStyleBackColor = False
        '
        'OptSeparate
        '
        Me.OptSeparate.AutoSize = True
        Me.OptSeparate.BackColor = System.Drawing.SystemColors.Control
        Me.OptSeparate.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptSeparate.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OptSeparate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptSeparate.Location = New System.Drawing.Point(8, 38)
        Me.OptSeparate.Name = "OptSeparate"
        Me.OptSeparate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptSeparate.Size = New System.Drawing.Size(171, 16)
        Me.OptSeparate.TabIndex = 8
        Me.OptSeparate.TabStop = True
        Me.OptSeparate.Text = "分割構造(1行を1セルに配置)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.OptSeparate.UseVisualStyleBackColor = False
        '
        'OptUnite
        '
        Me.OptUnite.AutoSize = True
        Me.OptUnite.BackColor = System.Drawing.SystemColors.Control
        Me.OptUnite.Checked = True
        Me.OptUnite.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptUnite.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.OptUnite.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptUnite.Location = New System.Drawing.Point(8, 16)
        Me.OptUnite.Name = "OptUnite"
        Me.OptUnite.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptUnite.Size = New System.Drawing.Size(109, 16)
        Me.OptUnite.TabIndex = 7
        Me.OptUnite.TabStop = True
        Me.OptUnite.Text = "結合タイプ(標準)"
        Me.OptUnite.UseVisualStyleBackColor = False
        '
        'frmExcelSave
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(469, 480)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ExcelManualCorrect)
        Me.Controls.Add(Me.CheckSATUEIBI)
        Me.Controls.Add(Me.CheckSaveAsJPEG)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.CheckGroupTitleShowNum)
        Me.Controls.Add(Me.CheckSaveTag)
        Me.Controls.Add(Me.FrameExcelsavePage)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.ComboSaveStyle)
        Me.Controls.Add(Me.chkSaveStyleChange)
        Me.Controls.Add(Me.chkSaveCover)
        Me.Controls.Add(Me.chkExcelOpen)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.LabelSaveStyle2)
        Me.Controls.Add(Me.LabelSaveStyle1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExcelSave"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Excelへの保存方法"
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        CType(Me.Slider1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.FrameExcelsavePage.ResumeLayout(False)
        Me.FrameExcelsavePage.PerformLayout()
        CType(Me.UpDownPageTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UpDownPageFrom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExcelManualCorrect, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents btnHelp As System.Windows.Forms.Button
    Public WithEvents ComboSaveStyle As System.Windows.Forms.ComboBox
    Public WithEvents chkSaveStyleChange As System.Windows.Forms.CheckBox
    Public WithEvents chkSaveCover As System.Windows.Forms.CheckBox
    Public WithEvents chkExcelOpen As System.Windows.Forms.CheckBox
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents TextValue As System.Windows.Forms.TextBox
    Public WithEvents Image2 As System.Windows.Forms.PictureBox
    Public WithEvents Image1 As System.Windows.Forms.PictureBox
    Public WithEvents Label20 As System.Windows.Forms.Label
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents Label21 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents btnCancel As System.Windows.Forms.Button
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents btnOK As System.Windows.Forms.Button
    Public WithEvents LabelSaveStyle2 As System.Windows.Forms.Label
    Public WithEvents LabelSaveStyle1 As System.Windows.Forms.Label
    Friend WithEvents Slider1 As System.Windows.Forms.TrackBar
    Public WithEvents Option1 As System.Windows.Forms.RadioButton
    Public WithEvents Option2 As System.Windows.Forms.RadioButton
    Public WithEvents FrameExcelsavePage As System.Windows.Forms.GroupBox
    Public WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents UpDownPageTo As System.Windows.Forms.NumericUpDown
    Friend WithEvents UpDownPageFrom As System.Windows.Forms.NumericUpDown
    Public WithEvents OptSelectedPage As System.Windows.Forms.RadioButton
    Public WithEvents OptShownPage As System.Windows.Forms.RadioButton
    Public WithEvents OptAllPage As System.Windows.Forms.RadioButton
    Public WithEvents CheckSaveTag As System.Windows.Forms.CheckBox
    Friend WithEvents CheckGroupTitleShowNum As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Public WithEvents CheckSaveAsJPEG As System.Windows.Forms.CheckBox
    Public WithEvents CheckSATUEIBI As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ExcelManualCorrect As System.Windows.Forms.NumericUpDown
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents OptSeparate As System.Windows.Forms.RadioButton
    Public WithEvents OptUnite As System.Windows.Forms.RadioButton
    Public WithEvents btnHelpExcelSaveCommentType As System.Windows.Forms.Button
    Public WithEvents CheckMargin As System.Windows.Forms.CheckBox
#End Region
End Class
