' Declares the designer-side part of an album form. It holds the page panels, header and footer
' text boxes, picture and caption control arrays, slide-bar and page-view controls, and a set of
' Boolean flags and saved sizes shared across the form's other partial code. The constructor
' builds the designer controls, and Dispose frees the component container before the base form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmAlbum
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuPicTag As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuAllTagStandard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAllTagSmall As System.Windows.Forms.ToolStripMenuItem

    Public rtb As RichTextBoxEx

    Public OldKosuL, OldKosuR As Integer

    ''' <summary>
    ''' VB array bounds are inclusive upper bounds, so PagePanel(2) holds three panels (indices 0 to
    ''' 2) while LabelPageNum(1), TextHeader(1) and TextFooter(1) hold two each.
    ''' </summary>
    Public PagePanel(2) As PanelEx
    Public LabelPageNum(1) As Label
    ''' <summary>
    ''' Declared without bounds, so this array and the next ones up to LabelIndex are Nothing until
    ''' a ReDim sizes them. Indexing one before then throws.
    ''' </summary>
    Public ExPic() As PictureBoxEx
    Public ExTitle() As RichTextBoxEx
    Public ExComment() As RichTextBoxEx
    Public TextHeader(1) As RichTextBoxEx
    Public TextFooter(1) As RichTextBoxEx
    Public ExMamezu() As PictureBox
    Public ExPicNum() As PictureBox
    Public PicTag() As PictureBox
    Public LabelIndex() As Label
    Dim PanelSplitterBar As Panel
    Dim FlagPanelSplitterBarMove As Boolean
    ''' <summary>
    ''' These slide-bar and page-view controls start as Nothing, so code that reads them must check
    ''' for Nothing first.
    ''' </summary>
    Public PanelSlideBar As Panel = Nothing
    Public PanelFirstPageButton As Button = Nothing
    Public PanelLastPageButton As Button = Nothing
    Public PanelSlideButton As Button = Nothing
    Public txtLeftPageNum As TextBox = Nothing
    Public txtRightPageNum As TextBox = Nothing
    Public PicSlideView As PictureBox = Nothing
    Public PicSlideBar As PictureBox = Nothing
    Public PanelPageView As Panel = Nothing
    Public btnPageView As Button = Nothing
    ''' <summary>
    ''' Holds five picture boxes, indices 0 to 4.
    ''' </summary>
    Public PicPageView(4) As PictureBox
    Public ComboPicPageViewRow As ComboBox = Nothing
    Public LabelPicPageViewRow As Label = Nothing
    Public PageStripe(1) As PictureBox
    Public PageScale As Single
    Dim emSmallIconWidth As Integer
    Dim emSmallIconHeight As Integer
    Dim SlideButtonMouseDownY As Single
    Dim FlagPanelSlideBarSetted As Boolean = False
    Dim OldPanelSlideButtonY As Single
    Dim OldSlidePageNum As Integer

    Dim FlagPanelSlideButtonMouseDown As Boolean
    Public FlagPaint As Boolean
    Public FlagPageBackPanelPaint As Boolean = False
    Dim FlagCombo As Boolean = False
    Public FlagLayoutChange As Boolean
    Public FlagFirstLayoutChanged As Boolean
    Dim FlagYohakuClick As Boolean
    Public FlagTab As Boolean = False
    Dim emOldAlbumTabIndex As Integer
    Dim FlagVBReportDLLExist As Boolean = True
    Public m_Exception As ExeptionMessage
    Public ChangeIndex As Integer
    Public FlagFormActivated As Boolean = False
    Public FlagScroll As Boolean = False
    Dim FlagResizing As Boolean
    Dim FlagCaptionTitleMouseDown As Boolean
    Dim OldScaleWidth, OldScaleHeight As Integer
    Dim OldWindowState As FormWindowState
    Dim FlagFormShown As Boolean
    Dim FlagOldWindowStateMinimized As Boolean = False
    Dim FlagResize As Boolean = False
    Public FlagPageBackPanelResize As Boolean = False
    Public FlagAlbumDataOnceShow As Boolean = False

    ''' <summary>
    ''' Starts as Nothing. The two flags below start False, so no update file counts as downloaded
    ''' or checked at startup.
    ''' </summary>
    Private downloadClient As System.Net.WebClient = Nothing
    Private FlagUpDateInfoFileDownLoaded As Boolean = False
    Private FlagDownLoadFileChecked As Boolean = False
    Private FlagTabControl2Changed As Boolean = True

    Public Const m_PageVScrollValue As Single = 50 '１行のスクロール量

    ''' <summary>
    ''' InitializeComponent must run first, because the WithEvents fields are only wired to live
    ''' controls after it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block runs MyBase.Dispose even if releasing the container throws.
        Try
            ' When disposing is False, the managed container is left alone and only the base
            ' cleanup runs.
            If disposing Then
                ' The container can be Nothing when the designer added no components to it.
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

End Class
