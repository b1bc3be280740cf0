' A progress dialog for long file operations. On load it centres itself over its owner and uses
' the shared empicStatusFrom value to choose its title, message, abort-button visibility and
' DPI-scaled height. The abort button only raises a shared break flag, which the running operation
' has to check. The form must be shown with an Owner set, because Load reads Me.Owner.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Class frmPicStatus

    Private Sub cmdAbort_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAbort.Click
        ' Sets the flag rather than closing the form, so the operation stops at its next check of
        ' the flag.
        cPublicVar.m_FlagBreak = True
    End Sub


    Private Sub frmPicStatus_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Call cAlbum1.DoOpacity(Me)

    End Sub
    Private Sub frmPicStatus_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim ratio As Single

        Me.Opacity = 100
        ' Uses integer division to centre over the owner; for example, an owner 800 wide and a
        ' form 300 wide gives an X offset of 250.
        Me.Location = New System.Drawing.Point(Me.Owner.Location.X + (Me.Owner.Width - Me.Width) \ 2, Me.Owner.Location.Y + (Me.Owner.Height - Me.Height) \ 2)

        ratio = GetDPIAdjustRatio()

        ' With Option Strict Off, the Single result is rounded to an Integer with banker's
        ' rounding, so a half-pixel remainder such as 50.5 becomes 50.
        PicStatus.Left = (Me.ClientRectangle.Width - PicStatus.Width) / 2
        PicStatus.ForeColor = ToColor(RGB(0, 0, 0))
        PicStatus.BackColor = ToColor(RGB(255, 255, 255))

        Me.lblGroupNum.Visible = False
        ' Clears any stale break request from an earlier run before the new operation starts.
        m_FlagBreak = False

        Me.Icon = Nothing
        ' The GPS search branch keeps the designer's title and message text, and only adjusts the
        ' button and height.
        If empicStatusFrom = picStatusFrom.MM_GPSSearch Then
            Me.cmdAbort.Left = (Me.ClientRectangle.Width - Me.cmdAbort.Width) / 2
            Me.cmdAbort.Visible = True
            ' For example, a ratio of 1.25 gives a height of 170.
            Me.Height = 136 * ratio

        ElseIf empicStatusFrom = picStatusFrom.MM_FileSave Then
            Me.Text = "アルバムフォルダに保存中"
            Me.Label1.Text = "現在、アルバムフォルダにコピー中です..."
            Me.cmdAbort.Left = (Me.ClientRectangle.Width - Me.cmdAbort.Width) / 2
            Me.cmdAbort.Visible = True
            Me.Height = 136 * ratio

        ElseIf empicStatusFrom = picStatusFrom.MM_AlbumPicCopy Then
            Me.Text = "アルバムデータ読み込み中"
            Me.Label1.Text = "現在、一時フォルダにコピー中です..."
            Me.cmdAbort.Left = (Me.ClientRectangle.Width - Me.cmdAbort.Width) / 2
            Me.cmdAbort.Visible = True
            Me.Height = 136 * ratio

        ElseIf empicStatusFrom = picStatusFrom.MM_ThumbnailPicCopy Then
            Me.Text = "ファイルコピー中"
            Me.Label1.Text = "現在、画像ファイルコピー中です..."
            Me.cmdAbort.Visible = False
            Me.Height = 113 * ratio

        ElseIf empicStatusFrom = picStatusFrom.MM_ThumbnailPicMove Then
            Me.Text = "ファイル移動中"
            Me.Label1.Text = "現在、画像ファイル移動中です..."
            Me.cmdAbort.Visible = False
            Me.Height = 113 * ratio

        ElseIf empicStatusFrom = picStatusFrom.MM_AlbumExtractSave Then
            Me.Text = "抜き出し保存中"
            ' The doubled quotes put literal quotation marks around the folder name.
            Me.Label1.Text = "現在、""" & m_ExtractingGroupFolderName & """の一時フォルダから抜き出し保存中です..."
            Me.cmdAbort.Visible = True
            Me.Height = 136 * ratio
        ElseIf empicStatusFrom = picStatusFrom.MM_GetSATUEIBI Then
            Me.Text = "撮影日取得中"
            Me.Label1.Text = "現在、撮影日の取得中です..."
            Me.cmdAbort.Visible = False
            Me.Height = 113 * ratio
        End If

        ' MM_FullBackUp is not handled in the chain above, so its title and text are left
        ' unchanged, and lblGroupNum is placed below Label1 instead of beside it.
        If empicStatusFrom = picStatusFrom.MM_FullBackUp Then
            Me.Label1.Left = Me.PicStatus.Left
            Me.Label1.Top = 7
            Me.lblGroupNum.Left = 135
            Me.lblGroupNum.Top = 23

        Else
            Me.Label1.Left = Me.PicStatus.Left
            Me.Label1.Top = 16
            Me.lblGroupNum.Top = Me.Label1.Top
            Me.lblGroupNum.Left = Me.Label1.Left + Me.Label1.Width
        End If

        ' Forces an immediate repaint, so the new text and layout show without waiting for the
        ' next paint cycle.
        Me.Refresh()

    End Sub

End Class
