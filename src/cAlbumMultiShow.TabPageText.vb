' Builds the text shown on each album tab: a group name shortened to fit the tab width, followed
' by the group's photo count in brackets. GetPicFileNum supplies that count, reading either the
' current album's folder and PicArray or, for other tabs, a temporary folder and picture list
' found through GetAlbumIndex. SetTabPageText measures the label with the tab control's graphics
' and font, and for the current tab it also updates the album and group-name labels on frmAlbum.
' GetDefaultGroupFolderName gives the default folder name for a group from its zero-based index.
Option Explicit On

Imports System.IO
Imports System.Drawing.Printing
Imports System.Drawing

Partial Module cAlbumMultiShow

    'グループの写真数をカウントする
    Public Function GetPicFileNum(ByVal Index As Integer, ByVal blnFlagDefault As Boolean) As Integer
        ' The count includes only list entries whose file is still in the folder, and it is
        ' returned as-is if an exception occurs partway through.
        Dim FileCounter As Integer = 0
        Dim filePath() As String = Nothing
        Dim i As Integer

        Try

            ' The current tab, or a call with blnFlagDefault set, reads the live album data. Every
            ' other tab reads its temporary copy.
            If Index = m_AlbumTabIndex Or blnFlagDefault = True Then

                ' A missing folder gives 0, not an error.
                If My.Computer.FileSystem.DirectoryExists(m_AlbumDataFolderPath) = False Then
                    Return FileCounter
                End If

                filePath = System.IO.Directory.GetFiles(m_AlbumDataFolderPath, "*", System.IO.SearchOption.TopDirectoryOnly)

                If filePath Is Nothing Then Exit Try

                ' Slot 0 of the picture list is skipped. Empty slots are never counted.
                For i = 1 To GetUbound(PicArray, 0)

                    If PicArray(i) <> String.Empty Then
                        ' The folder path is joined to the stored name and compared as an exact,
                        ' case-sensitive string against the GetFiles results, so the name must
                        ' match the listed path exactly.
                        If filePath.Contains(m_AlbumDataFolderPath & PicArray(i)) Then
                            FileCounter += 1
                        End If
                    End If

                Next

            Else

                ' Index is converted from a tab position to the index used for the temporary
                ' arrays.
                Index = GetAlbumIndex(Index)
                If My.Computer.FileSystem.DirectoryExists(tempAlbumTempDataFolderPath(Index)) = False Then
                    Return FileCounter
                End If

                filePath = System.IO.Directory.GetFiles(tempAlbumTempDataFolderPath(Index), "*", System.IO.SearchOption.TopDirectoryOnly)

                If filePath Is Nothing Then Exit Try

                For i = 1 To GetUbound(tempAlbumPicArray(Index), 0)

                    If tempAlbumPicArray(Index)(i) <> String.Empty Then
                        If filePath.Contains(tempAlbumTempDataFolderPath(Index) & tempAlbumPicArray(Index)(i)) Then
                            FileCounter += 1
                        End If
                    End If

                Next

            End If

        Catch ex As Exception
        End Try

        Return FileCounter

    End Function

    'タブページタイトル設定
    Public Sub SetTabPageText(ByVal tabcontrol As Windows.Forms.CustomTabControl, ByVal Index As Integer _
                              , Optional ByVal blnFlagRefresh As Boolean = True, Optional ByVal blnFlagDefault As Boolean = False)
        Dim intCutNum As Integer 'テキスト切り取り数
        Dim g As Graphics = Nothing 'タブコントロールのグラフィックス
        Dim CurrentFont As Font = Nothing 'タブコントロールのフォント
        Dim textPhotoNum As String
        Dim textGroupName As String
        If tabcontrol Is Nothing Then Exit Sub
        'where in collection
        If Index < 0 Or Index > m_AlbumTabNum - 1 Then Exit Sub
        Try
            Dim intPhotoNum As Integer = GetPicFileNum(Index, blnFlagDefault) 'グループの写真数を取得する
            ' A count of 0 shows no suffix. A count of 7 gives " (7)".
            If intPhotoNum > 0 Then textPhotoNum = Space(1) & "(" & intPhotoNum.ToString & ")" Else textPhotoNum = String.Empty
            textGroupName = GetAlbumGroupName(Index)
            intCutNum = GetCutNum()
            g = tabcontrol.CreateGraphics
            CurrentFont = New Font(tabcontrol.Font.Name, tabcontrol.Font.Size, tabcontrol.Font.Style)
            Dim count As Integer = 0
            Dim strName As String = textGroupName
            Dim textSize As SizeF
            Do
                textSize = g.MeasureString(strName & textPhotoNum, CurrentFont)
                ' The 12-pixel allowance is taken from the tab width before the text is compared
                ' with it.
                If textSize.Width < tabcontrol.ItemSize.Width - 12 Then
                    Exit Do
                Else
                    count = count + 1
                    ' There are at most 2*intCutNum-1 shortened tries. With intCutNum=5, fStrCut
                    ' gets 9, 8, … 1, and on the tenth failure the last result is kept even if it
                    ' still does not fit.
                    If intCutNum * 2 = count Then
                        Exit Do
                    Else
                        strName = fStrCut(textGroupName, (intCutNum * 2) - count)
                    End If
                End If
            Loop
            tabcontrol.TabPages(Index).Text = strName & textPhotoNum
            If blnFlagRefresh = True Then
                tabcontrol.Refresh()
            End If

            ' The frmAlbum labels change only when this is the current tab.
            Dim LabelGroupName As Label = frmAlbum.LabelGroupName
            If Index = m_AlbumTabIndex Then
                Dim LabelAlbumData As Label = frmAlbum.LabelAlbumData
                Call cAlbumLayout.SetLabelAlbumDataText(LabelAlbumData, m_AlbumName)
                LabelGroupName.Text = "【グループ名】" & Space(1) & textGroupName
            End If
        Catch
            ' タブコントロールにタブページが追加されていないときに 
            ' Dispose 済みのアクセスに対する例外が発生する場合がある (.NET Framework 4 以前)
            ' タブコントロールにタブページが追加されていないときに 
            ' TabPages に対するアクセスで範囲外の例外が発生する場合がある (.NET Framework 4 以降)
            Exit Sub
        Finally
            ' Only the copied font is disposed, not the control's own Font.
            If CurrentFont IsNot Nothing Then CurrentFont.Dispose()
            If g IsNot Nothing Then g.Dispose()
        End Try
    End Sub
    'デフォルトグループフォルダ名を取得
    Public Function GetDefaultGroupFolderName(ByVal Index As Integer) As String

        ' The folder number is one-based, so Index 0 gives "グループ1".
        GetDefaultGroupFolderName = "グループ" & (Index + 1).ToString

    End Function

End Module
