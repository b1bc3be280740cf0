Partial Class frmAlbum
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更を行うことができます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAlbum))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNewAlbum1アルバムを開く = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuNewAlbum5アルバムを印刷プレビュー = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNewAlbum6アルバムを印刷 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNewAlbum7アルバムをExcel保存 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator28 = New System.Windows.Forms.ToolStripSeparator()
        Me.ヘルプToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuZalrazoHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.バージョン情報ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ホームページにＧＯToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.終了ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.開くToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.印刷プレビューToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.印刷ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.Excel保存ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.単ページ表示ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.複ページ表示ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.見開き表示ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.拡大ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.縮小ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.全体表示ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.BackPanel3 = New System.Windows.Forms.Panel()
        Me.PanelRight = New System.Windows.Forms.Panel()
        Me.VScroll2 = New System.Windows.Forms.VScrollBar()
        Me.PanelLeft = New System.Windows.Forms.Panel()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.PanelButton1 = New System.Windows.Forms.Panel()
        Me.btnLastPage = New System.Windows.Forms.Button()
        Me.btnForward = New System.Windows.Forms.Button()
        Me.btnBackWard = New System.Windows.Forms.Button()
        Me.btnFirstPage = New System.Windows.Forms.Button()
        Me.LabelGroupName = New System.Windows.Forms.Label()
        Me.LabelAlbumData = New System.Windows.Forms.Label()
        Me.HScroll2 = New System.Windows.Forms.HScrollBar()
        Me.PageBackPanel = New System.Windows.Forms.Panel()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TimerPageSlideView = New System.Windows.Forms.Timer(Me.components)
        Me.mnuPicTag = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuAllTagStandard = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAllTagSmall = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.BackPanel3.SuspendLayout()
        Me.PanelRight.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.PanelButton1.SuspendLayout()
        Me.PageBackPanel.SuspendLayout()
        Me.mnuPicTag.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.ヘルプToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.MenuStrip1.Size = New System.Drawing.Size(1247, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNewAlbum1アルバムを開く, Me.ToolStripMenuItem1, Me.mnuNewAlbum5アルバムを印刷プレビュー, Me.mnuNewAlbum6アルバムを印刷, Me.mnuNewAlbum7アルバムをExcel保存, Me.ToolStripSeparator28})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(66, 20)
        Me.mnuFile.Text = "ファイル(&F)"
        '
        'mnuNewAlbum1アルバムを開く
        '
        Me.mnuNewAlbum1アルバムを開く.Image = CType(resources.GetObject("mnuNewAlbum1アルバムを開く.Image"), System.Drawing.Image)
        Me.mnuNewAlbum1アルバムを開く.Name = "mnuNewAlbum1アルバムを開く"
        Me.mnuNewAlbum1アルバムを開く.Size = New System.Drawing.Size(202, 22)
        Me.mnuNewAlbum1アルバムを開く.Text = "アルバムを開く(&O)"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(199, 6)
        '
        'mnuNewAlbum5アルバムを印刷プレビュー
        '
        Me.mnuNewAlbum5アルバムを印刷プレビュー.Image = CType(resources.GetObject("mnuNewAlbum5アルバムを印刷プレビュー.Image"), System.Drawing.Image)
        Me.mnuNewAlbum5アルバムを印刷プレビュー.Name = "mnuNewAlbum5アルバムを印刷プレビュー"
        Me.mnuNewAlbum5アルバムを印刷プレビュー.Size = New System.Drawing.Size(202, 22)
        Me.mnuNewAlbum5アルバムを印刷プレビュー.Text = "アルバムを印刷プレビュー(&V)"
        '
        'mnuNewAlbum6アルバムを印刷
        '
        Me.mnuNewAlbum6アルバムを印刷.Image = CType(resources.GetObject("mnuNewAlbum6アルバムを印刷.Image"), System.Drawing.Image)
        Me.mnuNewAlbum6アルバムを印刷.Name = "mnuNewAlbum6アルバムを印刷"
        Me.mnuNewAlbum6アルバムを印刷.Size = New System.Drawing.Size(202, 22)
        Me.mnuNewAlbum6アルバムを印刷.Text = "アルバムを印刷(&P)"
        '
        'mnuNewAlbum7アルバムをExcel保存
        '
        Me.mnuNewAlbum7アルバムをExcel保存.Image = CType(resources.GetObject("mnuNewAlbum7アルバムをExcel保存.Image"), System.Drawing.Image)
        Me.mnuNewAlbum7アルバムをExcel保存.Name = "mnuNewAlbum7アルバムをExcel保存"
        Me.mnuNewAlbum7アルバムをExcel保存.Size = New System.Drawing.Size(202, 22)
        Me.mnuNewAlbum7アルバムをExcel保存.Text = "アルバムをExcel保存(&E)"
        '
        'ToolStripSeparator28
        '
        Me.ToolStripSeparator28.Name = "ToolStripSeparator28"
        Me.ToolStripSeparator28.Size = New System.Drawing.Size(199, 6)
        '
        'ヘルプToolStripMenuItem
        '
        Me.ヘルプToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuZalrazoHelp, Me.バージョン情報ToolStripMenuItem, Me.ホームページにＧＯToolStripMenuItem})
        Me.ヘルプToolStripMenuItem.Name = "ヘルプToolStripMenuItem"
        Me.ヘルプToolStripMenuItem.Size = New System.Drawing.Size(62, 20)
        Me.ヘルプToolStripMenuItem.Text = "ヘルプ(&H)"
        '
        'mnuZalrazoHelp
        '
        Me.mnuZalrazoHelp.Image = CType(resources.GetObject("mnuZalrazoHelp.Image"), System.Drawing.Image)
        Me.mnuZalrazoHelp.Name = "mnuZalrazoHelp"
        Me.mnuZalrazoHelp.Size = New System.Drawing.Size(219, 22)
        Me.mnuZalrazoHelp.Text = "フォトマスタービューアのヘルプ(&P)"
        '
        'バージョン情報ToolStripMenuItem
        '
        Me.バージョン情報ToolStripMenuItem.Image = CType(resources.GetObject("バージョン情報ToolStripMenuItem.Image"), System.Drawing.Image)
        Me.バージョン情報ToolStripMenuItem.Name = "バージョン情報ToolStripMenuItem"
        Me.バージョン情報ToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.バージョン情報ToolStripMenuItem.Text = "バージョン情報(&V)"
        '
        'ホームページにＧＯToolStripMenuItem
        '
        Me.ホームページにＧＯToolStripMenuItem.Image = CType(resources.GetObject("ホームページにＧＯToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ホームページにＧＯToolStripMenuItem.Name = "ホームページにＧＯToolStripMenuItem"
        Me.ホームページにＧＯToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.ホームページにＧＯToolStripMenuItem.Text = "ホームページにＧＯ！(&G)"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.終了ToolStripButton1, Me.開くToolStripButton1, Me.印刷プレビューToolStripButton1, Me.印刷ToolStripButton1, Me.Excel保存ToolStripButton1, Me.ToolStripSeparator1, Me.単ページ表示ToolStripButton1, Me.複ページ表示ToolStripButton1, Me.見開き表示ToolStripButton1, Me.ToolStripSeparator2, Me.拡大ToolStripButton1, Me.縮小ToolStripButton1, Me.全体表示ToolStripButton1})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1247, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        '終了ToolStripButton1
        '
        Me.終了ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.終了ToolStripButton1.Image = CType(resources.GetObject("終了ToolStripButton1.Image"), System.Drawing.Image)
        Me.終了ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.終了ToolStripButton1.Name = "終了ToolStripButton1"
        Me.終了ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.終了ToolStripButton1.Text = "終了"
        '
        '開くToolStripButton1
        '
        Me.開くToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.開くToolStripButton1.Image = CType(resources.GetObject("開くToolStripButton1.Image"), System.Drawing.Image)
        Me.開くToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.開くToolStripButton1.Name = "開くToolStripButton1"
        Me.開くToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.開くToolStripButton1.Text = "開く"
        '
        '印刷プレビューToolStripButton1
        '
        Me.印刷プレビューToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.印刷プレビューToolStripButton1.Image = CType(resources.GetObject("印刷プレビューToolStripButton1.Image"), System.Drawing.Image)
        Me.印刷プレビューToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.印刷プレビューToolStripButton1.Name = "印刷プレビューToolStripButton1"
        Me.印刷プレビューToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.印刷プレビューToolStripButton1.Text = "印刷プレビュー"
        '
        '印刷ToolStripButton1
        '
        Me.印刷ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.印刷ToolStripButton1.Image = CType(resources.GetObject("印刷ToolStripButton1.Image"), System.Drawing.Image)
        Me.印刷ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.印刷ToolStripButton1.Name = "印刷ToolStripButton1"
        Me.印刷ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.印刷ToolStripButton1.Text = "アルバム印刷"
        '
        'Excel保存ToolStripButton1
        '
        Me.Excel保存ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Excel保存ToolStripButton1.Image = CType(resources.GetObject("Excel保存ToolStripButton1.Image"), System.Drawing.Image)
        Me.Excel保存ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Excel保存ToolStripButton1.Name = "Excel保存ToolStripButton1"
        Me.Excel保存ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.Excel保存ToolStripButton1.Text = "Excel保存"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        '単ページ表示ToolStripButton1
        '
        Me.単ページ表示ToolStripButton1.Image = CType(resources.GetObject("単ページ表示ToolStripButton1.Image"), System.Drawing.Image)
        Me.単ページ表示ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.単ページ表示ToolStripButton1.Name = "単ページ表示ToolStripButton1"
        Me.単ページ表示ToolStripButton1.Size = New System.Drawing.Size(43, 22)
        Me.単ページ表示ToolStripButton1.Text = "1頁"
        Me.単ページ表示ToolStripButton1.ToolTipText = "1ページ表示"
        '
        '複ページ表示ToolStripButton1
        '
        Me.複ページ表示ToolStripButton1.Image = CType(resources.GetObject("複ページ表示ToolStripButton1.Image"), System.Drawing.Image)
        Me.複ページ表示ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.複ページ表示ToolStripButton1.Name = "複ページ表示ToolStripButton1"
        Me.複ページ表示ToolStripButton1.Size = New System.Drawing.Size(43, 22)
        Me.複ページ表示ToolStripButton1.Text = "2頁"
        Me.複ページ表示ToolStripButton1.ToolTipText = "2ページ表示"
        '
        '見開き表示ToolStripButton1
        '
        Me.見開き表示ToolStripButton1.Image = CType(resources.GetObject("見開き表示ToolStripButton1.Image"), System.Drawing.Image)
        Me.見開き表示ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.見開き表示ToolStripButton1.Name = "見開き表示ToolStripButton1"
        Me.見開き表示ToolStripButton1.Size = New System.Drawing.Size(58, 22)
        Me.見開き表示ToolStripButton1.Text = "見開き"
        Me.見開き表示ToolStripButton1.ToolTipText = "見開き表示"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        '拡大ToolStripButton1
        '
        Me.拡大ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.拡大ToolStripButton1.Image = CType(resources.GetObject("拡大ToolStripButton1.Image"), System.Drawing.Image)
        Me.拡大ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.拡大ToolStripButton1.Name = "拡大ToolStripButton1"
        Me.拡大ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.拡大ToolStripButton1.Text = "拡大"
        '
        '縮小ToolStripButton1
        '
        Me.縮小ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.縮小ToolStripButton1.Image = CType(resources.GetObject("縮小ToolStripButton1.Image"), System.Drawing.Image)
        Me.縮小ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.縮小ToolStripButton1.Name = "縮小ToolStripButton1"
        Me.縮小ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.縮小ToolStripButton1.Text = "縮小"
        '
        '全体表示ToolStripButton1
        '
        Me.全体表示ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.全体表示ToolStripButton1.Image = CType(resources.GetObject("全体表示ToolStripButton1.Image"), System.Drawing.Image)
        Me.全体表示ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.全体表示ToolStripButton1.Name = "全体表示ToolStripButton1"
        Me.全体表示ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.全体表示ToolStripButton1.Text = "全体表示"
        '
        'BackPanel3
        '
        Me.BackPanel3.BackColor = System.Drawing.Color.Gray
        Me.BackPanel3.Controls.Add(Me.PanelRight)
        Me.BackPanel3.Controls.Add(Me.PanelLeft)
        Me.BackPanel3.Controls.Add(Me.PanelTop)
        Me.BackPanel3.Controls.Add(Me.LabelGroupName)
        Me.BackPanel3.Controls.Add(Me.LabelAlbumData)
        Me.BackPanel3.Controls.Add(Me.HScroll2)
        Me.BackPanel3.Controls.Add(Me.PageBackPanel)
        Me.BackPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BackPanel3.Location = New System.Drawing.Point(0, 49)
        Me.BackPanel3.Name = "BackPanel3"
        Me.BackPanel3.Size = New System.Drawing.Size(1247, 627)
        Me.BackPanel3.TabIndex = 33
        '
        'PanelRight
        '
        Me.PanelRight.BackColor = System.Drawing.SystemColors.Control
        Me.PanelRight.Controls.Add(Me.VScroll2)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelRight.Location = New System.Drawing.Point(1227, 28)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(20, 599)
        Me.PanelRight.TabIndex = 39
        '
        'VScroll2
        '
        Me.VScroll2.LargeChange = 500
        Me.VScroll2.Location = New System.Drawing.Point(0, 60)
        Me.VScroll2.Maximum = 1000
        Me.VScroll2.Name = "VScroll2"
        Me.VScroll2.Size = New System.Drawing.Size(19, 620)
        Me.VScroll2.SmallChange = 20
        Me.VScroll2.TabIndex = 29
        Me.VScroll2.Visible = False
        '
        'PanelLeft
        '
        Me.PanelLeft.BackColor = System.Drawing.SystemColors.Control
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 28)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(20, 599)
        Me.PanelLeft.TabIndex = 38
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.SystemColors.Control
        Me.PanelTop.Controls.Add(Me.PanelButton1)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(1247, 28)
        Me.PanelTop.TabIndex = 37
        '
        'PanelButton1
        '
        Me.PanelButton1.Controls.Add(Me.btnLastPage)
        Me.PanelButton1.Controls.Add(Me.btnForward)
        Me.PanelButton1.Controls.Add(Me.btnBackWard)
        Me.PanelButton1.Controls.Add(Me.btnFirstPage)
        Me.PanelButton1.Location = New System.Drawing.Point(513, 3)
        Me.PanelButton1.Name = "PanelButton1"
        Me.PanelButton1.Size = New System.Drawing.Size(163, 23)
        Me.PanelButton1.TabIndex = 21
        '
        'btnLastPage
        '
        Me.btnLastPage.BackColor = System.Drawing.Color.White
        Me.btnLastPage.Image = CType(resources.GetObject("btnLastPage.Image"), System.Drawing.Image)
        Me.btnLastPage.Location = New System.Drawing.Point(126, 0)
        Me.btnLastPage.Name = "btnLastPage"
        Me.btnLastPage.Size = New System.Drawing.Size(38, 23)
        Me.btnLastPage.TabIndex = 18
        Me.btnLastPage.UseVisualStyleBackColor = False
        '
        'btnForward
        '
        Me.btnForward.BackColor = System.Drawing.Color.White
        Me.btnForward.Image = CType(resources.GetObject("btnForward.Image"), System.Drawing.Image)
        Me.btnForward.Location = New System.Drawing.Point(84, 0)
        Me.btnForward.Name = "btnForward"
        Me.btnForward.Size = New System.Drawing.Size(38, 23)
        Me.btnForward.TabIndex = 17
        Me.btnForward.UseVisualStyleBackColor = False
        '
        'btnBackWard
        '
        Me.btnBackWard.BackColor = System.Drawing.Color.White
        Me.btnBackWard.Image = CType(resources.GetObject("btnBackWard.Image"), System.Drawing.Image)
        Me.btnBackWard.Location = New System.Drawing.Point(42, 0)
        Me.btnBackWard.Name = "btnBackWard"
        Me.btnBackWard.Size = New System.Drawing.Size(38, 23)
        Me.btnBackWard.TabIndex = 16
        Me.btnBackWard.UseVisualStyleBackColor = False
        '
        'btnFirstPage
        '
        Me.btnFirstPage.BackColor = System.Drawing.Color.White
        Me.btnFirstPage.Image = CType(resources.GetObject("btnFirstPage.Image"), System.Drawing.Image)
        Me.btnFirstPage.Location = New System.Drawing.Point(0, 0)
        Me.btnFirstPage.Name = "btnFirstPage"
        Me.btnFirstPage.Size = New System.Drawing.Size(38, 23)
        Me.btnFirstPage.TabIndex = 15
        Me.btnFirstPage.UseVisualStyleBackColor = False
        '
        'LabelGroupName
        '
        Me.LabelGroupName.AutoSize = True
        Me.LabelGroupName.ForeColor = System.Drawing.Color.White
        Me.LabelGroupName.Location = New System.Drawing.Point(364, 51)
        Me.LabelGroupName.Name = "LabelGroupName"
        Me.LabelGroupName.Size = New System.Drawing.Size(91, 12)
        Me.LabelGroupName.TabIndex = 36
        Me.LabelGroupName.Text = "LabelGroupName"
        Me.LabelGroupName.Visible = False
        '
        'LabelAlbumData
        '
        Me.LabelAlbumData.AutoSize = True
        Me.LabelAlbumData.ForeColor = System.Drawing.Color.White
        Me.LabelAlbumData.Location = New System.Drawing.Point(158, 51)
        Me.LabelAlbumData.Name = "LabelAlbumData"
        Me.LabelAlbumData.Size = New System.Drawing.Size(88, 12)
        Me.LabelAlbumData.TabIndex = 33
        Me.LabelAlbumData.Text = "LabelAlbumData"
        Me.LabelAlbumData.Visible = False
        '
        'HScroll2
        '
        Me.HScroll2.LargeChange = 500
        Me.HScroll2.Location = New System.Drawing.Point(9, 608)
        Me.HScroll2.Maximum = 1000
        Me.HScroll2.Name = "HScroll2"
        Me.HScroll2.Size = New System.Drawing.Size(1215, 19)
        Me.HScroll2.SmallChange = 20
        Me.HScroll2.TabIndex = 29
        Me.HScroll2.Visible = False
        '
        'PageBackPanel
        '
        Me.PageBackPanel.BackColor = System.Drawing.Color.Gray
        Me.PageBackPanel.Controls.Add(Me.lblMessage)
        Me.PageBackPanel.Location = New System.Drawing.Point(251, 85)
        Me.PageBackPanel.Name = "PageBackPanel"
        Me.PageBackPanel.Size = New System.Drawing.Size(300, 300)
        Me.PageBackPanel.TabIndex = 0
        Me.PageBackPanel.Visible = False
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblMessage.ForeColor = System.Drawing.Color.White
        Me.lblMessage.Location = New System.Drawing.Point(-5, 108)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(310, 84)
        Me.lblMessage.TabIndex = 33
        Me.lblMessage.Text = "本ソフトは、ZalrazoII Proで作成された アルバムデー" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "タ(*.alm)を閲覧/印刷" &
    "するためのビューアソフトです(フリー)。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "「ファイル」-「ア" &
    "ルバムを開く」もしくは、almファイルをここに" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ドラッグ&ド" &
    "ロップしてアルバムデータを読み込んで下さい。"
        '
        'TimerPageSlideView
        '
        Me.TimerPageSlideView.Interval = 500
        '
        'mnuPicTag
        '
        Me.mnuPicTag.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAllTagStandard, Me.mnuAllTagSmall})
        Me.mnuPicTag.Name = "mnuPicTag"
        Me.mnuPicTag.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.mnuPicTag.Size = New System.Drawing.Size(180, 48)
        '
        'mnuAllTagStandard
        '
        Me.mnuAllTagStandard.Name = "mnuAllTagStandard"
        Me.mnuAllTagStandard.Size = New System.Drawing.Size(179, 22)
        Me.mnuAllTagStandard.Text = "全付箋を「標準」にする"
        '
        'mnuAllTagSmall
        '
        Me.mnuAllTagSmall.Name = "mnuAllTagSmall"
        Me.mnuAllTagSmall.Size = New System.Drawing.Size(179, 22)
        Me.mnuAllTagSmall.Text = "全付箋を「小」にする"
        '
        'frmAlbum
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gray
        Me.ClientSize = New System.Drawing.Size(1247, 676)
        Me.Controls.Add(Me.BackPanel3)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(800, 500)
        Me.Name = "frmAlbum"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "IxvoRia"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.BackPanel3.ResumeLayout(False)
        Me.BackPanel3.PerformLayout()
        Me.PanelRight.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelButton1.ResumeLayout(False)
        Me.PageBackPanel.ResumeLayout(False)
        Me.PageBackPanel.PerformLayout()
        Me.mnuPicTag.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
