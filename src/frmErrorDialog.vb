' アルバム読み込みエラーの通知：m_intErrorNo の内容を表示し、残りのグループがあるとき
' (m_FlagAnotherGroup) は続行か中止かを m_ReturnDialog に返す
Public Class frmErrorDialog

    Private Sub frmErrorDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Mes As String

        ' The message is chosen from the error number that mFileOpenNew set before showing this
        ' dialog. Any number not listed here, including values added to ErrorFaultNO later, falls
        ' to the generic read-error text.
        Select Case mFileOpenNew.m_intErrorNo
            Case mFileOpenNew.ErrorFaultNO.FileOpenFault
                Mes = "アルバムファイルを開くことができませんでした。"
            Case mFileOpenNew.ErrorFaultNO.DataReadFault
                Mes = "アルバムデータの読み込みに失敗しました。"
            Case mFileOpenNew.ErrorFaultNO.VersionFault
                ' Only the version case adds extra data, so strErrorData matters only for
                ' VersionFault.
                Mes = "アルバムファイルのバージョン(" & mFileOpenNew.strErrorData & ")が違うため、読み込めません。"
            Case mFileOpenNew.ErrorFaultNO.PictureMissing
                Mes = "画像ファイルが見つかりません。"
            Case mFileOpenNew.ErrorFaultNO.MakeFolderFault
                Mes = "フォルダの作成に失敗しました。"
            Case mFileOpenNew.ErrorFaultNO.NotZalrazoFile
                Mes = "アルバムファイルではありません。"
            Case mFileOpenNew.ErrorFaultNO.PossibleOverWrite
                Mes = "アルバムファイルが他のアプリケーションで上書きされた可能性があるため、読み込めません。"
            Case mFileOpenNew.ErrorFaultNO.MamezuMissing
                Mes = "豆図ファイルが見つかりません。"
            Case mFileOpenNew.ErrorFaultNO.ClipPicMissing
                Mes = "切り抜き画像ファイルが見つかりません。"
            Case mFileOpenNew.ErrorFaultNO.CopyFailure
                Mes = "ファイルの複製に失敗しました。"
            Case Else
                Mes = "アルバムデータの読み込み中にエラーが発生しました。"
        End Select
        ' An empty group name adds no prefix. A group "A" gives "グループ「A」：", then a line break,
        ' then the message.
        If mFileOpenNew.m_ErrorGroupName <> String.Empty Then
            Mes = "グループ「" & mFileOpenNew.m_ErrorGroupName & "」：" & vbCrLf & Mes
        End If
        ' m_FlagAnotherGroup sets the button caption, whether Cancel and Check1 are shown, and the
        ' default result below, so these four stay in step.
        If mFileOpenNew.m_FlagAnotherGroup Then
            Mes = Mes & vbCrLf & vbCrLf & "残りのグループの読み込みを続けますか？"
            btnOK.Text = "続行"
        Else
            btnOK.Text = "OK"
        End If
        lblMessage.Text = Mes
        btnCancel.Visible = mFileOpenNew.m_FlagAnotherGroup
        Check1.Visible = mFileOpenNew.m_FlagAnotherGroup
        ' Check1 is cleared on every load so that a tick from an earlier display does not carry
        ' over.
        Check1.Checked = False

        ' 中止ボタンが無いときは、タイトルバーで閉じても OK と同じ
        If mFileOpenNew.m_FlagAnotherGroup Then
            ' Cancel is the default while Cancel is offered, so closing by the title bar stops
            ' loading the remaining groups.
            cDrawPicture.m_ReturnDialog = DialogResult.Cancel
        Else
            cDrawPicture.m_ReturnDialog = DialogResult.OK
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' チェックすると、この読み込みの間は以降のグループのエラーでこの画面を出さない
        If Check1.Checked Then mFileOpenNew.m_Flag続行 = True
        cDrawPicture.m_ReturnDialog = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        cDrawPicture.m_ReturnDialog = DialogResult.Cancel
    End Sub
End Class
