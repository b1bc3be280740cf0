Partial Class frmAlbum
    Inherits System.Windows.Forms.Form

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNewAlbum1アルバムを開く As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNewAlbum5アルバムを印刷プレビュー As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNewAlbum6アルバムを印刷 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNewAlbum7アルバムをExcel保存 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator28 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ヘルプToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuZalrazoHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ホームページにＧＯToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents 終了ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents 開くToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents 印刷プレビューToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents 印刷ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Excel保存ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 単ページ表示ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents 複ページ表示ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents 見開き表示ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents 拡大ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Public WithEvents 縮小ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Public WithEvents 全体表示ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BackPanel3 As System.Windows.Forms.Panel
    Public WithEvents PageBackPanel As System.Windows.Forms.Panel

    Friend WithEvents HScroll2 As System.Windows.Forms.HScrollBar
    Public WithEvents LabelGroupName As System.Windows.Forms.Label
    Public WithEvents LabelAlbumData As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TimerPageSlideView As System.Windows.Forms.Timer
    Friend WithEvents TabControl2 As System.Windows.Forms.CustomTabControl
    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents VScroll2 As System.Windows.Forms.VScrollBar
    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PanelButton1 As System.Windows.Forms.Panel
    Friend WithEvents btnLastPage As System.Windows.Forms.Button
    Friend WithEvents btnForward As System.Windows.Forms.Button
    Friend WithEvents btnBackWard As System.Windows.Forms.Button
    Friend WithEvents btnFirstPage As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents バージョン情報ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
