' Opens an album file: it resets album-wide state and the form, reads the first two lines of the
' file, checks the header title and version text, and hands the file to the loader for that
' version. Shared state runs through globals: each loader fills strXData and the picture and group
' variables, and this code erases strXData and clears the block lists on most exit paths. After a
' successful load, the old comment-display codes are converted for every group, the cover logo is
' inserted, and a reading-result dialog appears if pictures went missing. The helpers below
' convert or reset the comment-display codes, copy the show order into a group slot and join text
' lines from strXData.
Imports IxvoRia.cPublicVar
Imports System.Math
Partial Module mFileOpenNew
    '
    '   ファイル オープン(ProVer.2.0.0以降 & Ver.1〜2.0.0)
    '
    Public Function AlbumFileOpen(ByVal tmpAlbumPath As String, ByVal tmpAlbumFolderPath As String, Optional ByVal CP As Boolean = True) As Integer
        ' Returns 1 on success. Returns 0 when the file cannot be read, when the loader returns 0
        ' or when an exception occurs. Returns 2 when the extension, the header title or the
        ' version is rejected. CP is passed unchanged to whichever loader is chosen.
        Dim Title As String = String.Empty
        Dim ScreenGraphics As System.Drawing.Graphics
        Dim strKAKUTYOSI As String
        Dim strAlbumExt As String, strAlbumDataExt As String
        Dim CurrentIndex As Integer
        Dim i As Integer
        Dim intAlbumVersion As String = String.Empty

        ' The extension is taken before any reset. It decides at the end whether the file is
        ' opened at all, but the resets below run either way.
        strKAKUTYOSI = GetKAKUTYOSI(tmpAlbumPath)
        ' Title numbering and alphabet-suffix options go back to their defaults, so nothing from
        ' the previous album carries into one whose loader does not set them.
        m_FlagTitleShowRoundNumber = False
        m_FlagAttatchAlphabet = False
        m_strAttatchingAlpabet = String.Empty
        m_FlagAttatchAlphabetLowerCase = False
        m_FlagRoundNumberCircleOrEllipse = True

        ' ChangeIndex is zeroed here and again after the DPI read, so group adds or deletes from
        ' the previous album leave no tab index behind.
        m_CheckSuffixIndex = 0
        'グループの追加、削除に対するための処理(tabIndexを強制的に初期化する)
        frmAlbum.ChangeIndex = 0

        ' Bitmaps are released before the picture boxes below drop their images, so the previous
        ' album's images are gone before loading starts.
        DeleteAllBitmap()       '全ての画像を削除する

        m_FlagAnotherGroup = False
        m_ErrorGroupName = String.Empty

        m_FlagFirstTimePrint = True

        ' All reading counters start at zero and m_FlagPicMissing starts False, so only the loader
        ' can raise it. That flag decides whether the reading-result dialog is shown at the end.
        m_ReadingResult.TotalPicNum = 0
        m_ReadingResult.ReadPicNum = 0
        m_ReadingResult.RecoveryPicNum = 0
        m_ReadingResult.MissingPicNum = 0
        m_FlagPicMissing = False

        ' The saved DPI is zeroed for the loader to fill in. The present DPI is read from a
        ' Graphics object of the form, which is disposed at once because only DpiX is needed.
        m_SavedDPI = 0
        ScreenGraphics = frmAlbum.CreateGraphics
        m_PresentDPI = ScreenGraphics.DpiX
        ScreenGraphics.Dispose()
        frmAlbum.ChangeIndex = 0

        ' Per-tab state is cleared for every tab from 0 to m_AlbumTabNum - 1. This assumes both
        ' arrays hold at least m_AlbumTabNum entries.
        For i = 0 To m_AlbumTabNum - 1
            m_SelectedGroupName(i) = String.Empty
            tempAlbumChabgeIndex(i) = 0
        Next i

        'リカバリー用変数の初期化
        m_RetPicRecoveryOption = EnumPicRecoveryOption.mm_NoRecovery
        ' Together with the option set just above, picture recovery defaults to none, subfolders
        ' included and no recovery folder, until the user chooses otherwise during the load.
        m_FlagIncludeSubFolder = True
        m_PicRecoveryFolderPath = String.Empty

        m_Flag続行 = False

        ' This busy flag stays True for the whole open. Every Return below clears it first,
        ' including the wrong-extension path, so any new exit path must do the same.
        m_FlagReadAlbumDataBusy = True
        '
        ReSetHeaderFooterLogo()

        m_CoverFrameKind = EnumFrameKind.MM_RuledLine

        'イメージデータの消去
        For Index As Integer = 0 To GetUbound(frmAlbum.PicTag, 0)
            ' Entries of PicTag may be Nothing, so each is checked. The image is disposed before
            ' the reference is dropped so the bitmap is released now rather than left for the
            ' garbage collector.
            If Not (frmAlbum.PicTag(Index) Is Nothing) Then
                With frmAlbum.PicTag(Index)
                    If Not (.Image Is Nothing) Then
                        .Image.Dispose()
                        .Image = Nothing
                    End If
                    .Visible = False
                End With
            End If
        Next
        'コメントラベルの消去
        For Index As Integer = 0 To GetUbound(frmAlbum.LabelIndex, 0)
            If Not (frmAlbum.LabelIndex(Index) Is Nothing) Then
                frmAlbum.LabelIndex(Index).Visible = False
            End If
        Next
        'タイトルラベルの消去
        ResetTextBox_Mamezu()
        '
        'アルバム選択中ならアルバムタブインデックスを保留し、インデックスを未選択状態に更新する。
        CurrentIndex = m_AlbumTabIndex
        ' The tab index is held at -1 while every group's album list is initialized, so no group
        ' counts as selected during the loop. The saved index is restored afterwards and used to
        ' set up the groups.
        m_AlbumTabIndex = -1
        For i = 0 To m_AlbumTabNum - 1
            '全てのグループにおいてアルバムリストを初期化する。
            InitializeIndicatedAlbumGroup(frmAlbum.TabControl2, i, True)
        Next i
        'タブページに再描画指示をする。
        frmAlbum.TabControl2.Invalidate()
        'アルバムタブインデックスを戻す。
        m_AlbumTabIndex = CurrentIndex

        'グループの初期化
        AlbumMultiShowSetData(m_AlbumTabIndex)
        '
        'ＰＨＭファイルから呼んだ時の処理===========================================
        m_FlagCopyTagIndexInfo = False
        ' Pasted objects and the tag-copy flag are cleared, so nothing pasted into the previous
        ' album survives into the new one.
        DeletePastedObject()


        ' The path is recorded before the extension test, so it keeps the new path even when the
        ' file is then rejected.
        PresentOpeningAlbumPath = tmpAlbumPath

        strAlbumExt = GetAlbumExt.ToUpper
        strAlbumDataExt = GetAlbumDataExt.ToUpper
        ' String.Equals is case-sensitive, so the extension from GetKAKUTYOSI must already be
        ' upper case to match either upper-cased album extension. Both comparisons are evaluated
        ' because Or does not short-circuit.
        If strKAKUTYOSI.Equals(strAlbumExt) Or strKAKUTYOSI.Equals(strAlbumDataExt) Then
            ' Pending window messages are processed before the wait cursor is set and the file is
            ' read.
            System.Windows.Forms.Application.DoEvents()
            '============== ファイルOPEN ==============

            m_FlagDraw = True
            frmAlbum.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Try
                'Openしてファイルの先頭行を読む（アルバムは Shift-JIS。FileOpen は実行環境の文字コードで読むので使わない）
                ' Only the first two lines are used, the title and the version string. The version
                ' loader is given the path and reads the file itself.
                Dim HeadLines() As String = System.IO.File.ReadAllLines(tmpAlbumPath, System.Text.Encoding.GetEncoding("shift_jis"))
                ' A file with fewer than two lines makes one of these two indexes throw, and the
                ' Catch below treats that as an open failure.
                Title = HeadLines(0)
                intAlbumVersion = HeadLines(1)
            Catch
                ' A read failure shows the file-open error dialog and returns 0, not 2, so callers
                ' can tell an unreadable file from a rejected one.
                m_FlagDraw = False
                '
                frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                m_intErrorNo = ErrorFaultNO.FileOpenFault
                MessageBeep(48)
                frmErrorDialog.ShowDialog()
                System.Windows.Forms.Application.DoEvents()

                m_FlagReadAlbumDataBusy = False
                Return 0
            End Try

            Try
                ' Any first line other than this exact header text is rejected with the
                ' PossibleOverWrite error and return value 2. The page panel is refreshed so the
                ' cleared state is shown.
                If Title <> "デジカメアルバム台帳" Then
                    m_FlagDraw = False
                    PagePanelRefresh()
                    frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                    m_intErrorNo = ErrorFaultNO.PossibleOverWrite
                    MessageBeep(48)
                    frmErrorDialog.ShowDialog()
                    System.Windows.Forms.Application.DoEvents()

                    m_FlagReadAlbumDataBusy = False
                    Return 2
                End If

                'Ver200i 以降のファイルチェックと読み込みを記述する
                If (mFileSave.IsVersionNameOver(intAlbumVersion, "ProVer2.11.69")) = False Then
                    ' Reached when the version text fails the ProVer2.11.69 test. A message is
                    ' shown, strXData is erased and 2 is returned, before any loader runs.
                    m_FlagDraw = False

                    PagePanelRefresh()
                    frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                    System.Windows.Forms.MessageBox.Show("このデータは読み込めません。本ソフトは、フォトマスターII Pro ver3.00以降のデータにのみ対応しています。ご確認下さい。", "IxvoRia", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                    System.Windows.Forms.Application.DoEvents()
                    '==========================================================================================

                    Erase strXData
                    m_FlagReadAlbumDataBusy = False
                    Return 2
                End If

                ' When the version passes the ProVer2.10.10 test, a Catalog.phm file in the album
                ' folder is deleted. tmpAlbumFolderPath is joined without a separator, so it must
                ' end with one. A failed delete is ignored so the open can continue.
                If (IsVersionNameOver(intAlbumVersion, "ProVer2.10.10", "ProVer2.10.10") = True) Then
                    Dim strPhmFilePathName As String = tmpAlbumFolderPath & "Catalog.phm"
                    If My.Computer.FileSystem.FileExists(strPhmFilePathName) = True Then
                        Try
                            My.Computer.FileSystem.DeleteFile(strPhmFilePathName)
                        Catch
                        End Try
                    End If
                End If

                'ver208xより前のアルバムが存在した場合、単一表示インデックスにする。
                If (IsVersionNameOver(intAlbumVersion, "ProVer2.08.23") = False) Then
                    'インデックスを保留する。
                    m_AlbumTabIndex = 0
                    ' For versions that fail the ProVer2.08.23 test, the album is shown with a
                    ' single index: tab 0 is forced. The tab control is switched only when it is
                    ' not already on tab 0.
                    If m_AlbumTabIndex <> frmAlbum.TabControl2.SelectedIndex Then
                        '現在のタブが選択中でなければ、指定タブページを選択させる。
                        'タブコントロールの更新イベントをロックする
                        frmAlbum.SetTabIndex(m_AlbumTabIndex, -1, False)
                    End If
                End If


                '====================================================================================
                If mFileSave.IsVersionNameOver(intAlbumVersion, "ProVer2.11.69") Then
                    '============== 第12版ファイル解析部(ProVer.2.11.69 - ) =====================
                    SetExPichBitmapArray()
                    ' m_FlagAlbumSaveOrOpenBusy is True only while the loader runs. It is cleared
                    ' on the cancel path and after a normal return, and the outer Catch also
                    ' clears it if the loader throws.
                    m_FlagAlbumSaveOrOpenBusy = True
                    ' A return value of 0 from the loader means the user cancelled or the load
                    ' stopped. The page is redrawn, the cursor restored, strXData erased and 0
                    ' returned.
                    If mFileOpenNewestByBlock.OpenVersionTwelfthFile(intAlbumVersion, tmpAlbumPath, tmpAlbumFolderPath, CP) = 0 Then
                        'キャンセルして戻ってきた場合の処理
                        m_FlagDraw = False
                        m_FlagAlbumSaveOrOpenBusy = False

                        '========= PagePanel表示 ==============
                        PagePanelRefresh()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                        '=====================================
                        Erase strXData

                        ' Only the block loader's cancel path clears its lists here. The shared
                        ' cleanup after the branch chain does the same for a completed load.
                        mFileOpenNewestByBlock.ClearArrayList()
                        m_FlagReadAlbumDataBusy = False
                        Return (0)
                    End If
                    m_FlagAlbumSaveOrOpenBusy = False
                    '=================================================================================
                ElseIf mFileSave.IsVersionNameOver(intAlbumVersion, "ProVer2.08.23", "ProVer2.11.03") Then
                    '============== 第11版ファイル解析部(ProVer.2.8.17 〜 2.11.03) =====================
                    SetExPichBitmapArray()
                    m_FlagAlbumSaveOrOpenBusy = True
                    If mFileOpenNewest.OpenVersionEleventhFile(intAlbumVersion, tmpAlbumPath, tmpAlbumFolderPath, CP) = 0 Then
                        'キャンセルして戻ってきた場合の処理
                        m_FlagDraw = False
                        m_FlagAlbumSaveOrOpenBusy = False

                        '========= PagePanel表示 ==============
                        PagePanelRefresh()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                        '=====================================
                        Erase strXData

                        m_FlagReadAlbumDataBusy = False
                        Return (0)
                    End If
                    m_FlagAlbumSaveOrOpenBusy = False
                    '=================================================================================
                ElseIf IsVersionNameOver(intAlbumVersion, "ProVer2.04.02", "ProVer2.08.22") = True Then
                    '============== タスクファイル解析部<<作成中>>(ProVer.2.4.2) =====================
                    SetExPichBitmapArray()
                    ' From this branch down, each loader call follows the same pattern: a 0 result
                    ' redraws, erases strXData and returns 0. These branches do not touch
                    ' m_FlagAlbumSaveOrOpenBusy.
                    If mFileOpenNewest.OpenVersionTenthFile(intAlbumVersion, tmpAlbumPath, tmpAlbumFolderPath, CP) = 0 Then
                        m_FlagDraw = False
                        '========= PagePanel表示 ==============
                        PagePanelRefresh()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                        '=====================================
                        Erase strXData

                        m_FlagReadAlbumDataBusy = False
                        Return (0)
                    End If
                    '===================================================================================
                ElseIf mFileSave.IsVersionNameOver(intAlbumVersion, "ProVer2.01.01", "ProVer2.03.18") Then
                    '============== タスクファイル解析部(ProVer.2.1.1 〜 2.3.18) =====================
                    SetExPichBitmapArray()
                    If OpenVersionNinethFile(intAlbumVersion, tmpAlbumPath, tmpAlbumFolderPath, CP) = 0 Then
                        m_FlagDraw = False
                        '========= PagePanel表示 ==============
                        PagePanelRefresh()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                        '=====================================
                        Erase strXData

                        m_FlagReadAlbumDataBusy = False
                        Return (0)
                    End If
                    '===================================================================================
                ElseIf mFileSave.IsVersionNameOver(intAlbumVersion, "ProVer1.10", "ProVer1.121") Then
                    '============== タスクファイル解析部(ProVer.1.8) =====================
                    SetExPichBitmapArray()
                    If mFileOpenOlder.OpenVersionEighthFile(intAlbumVersion, tmpAlbumPath, tmpAlbumFolderPath, CP) = 0 Then
                        m_FlagDraw = False
                        '========= PagePanel表示 ==============
                        PagePanelRefresh()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                        '=====================================
                        Erase strXData

                        m_FlagReadAlbumDataBusy = False
                        Return (0)
                    End If
                    '===================================================================================
                ElseIf mFileSave.IsVersionNameOver(intAlbumVersion, "ProVer1.05", "ProVer1.07") Then
                    '============== タスクファイル解析部(ProVer.1.7) =====================
                    SetExPichBitmapArray()
                    If mFileOpenOlder.OpenVersionSeventhFile(intAlbumVersion, tmpAlbumPath, tmpAlbumFolderPath, CP) = 0 Then
                        m_FlagDraw = False
                        '========= PagePanel表示 ==============
                        PagePanelRefresh()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                        '=====================================
                        Erase strXData

                        m_FlagReadAlbumDataBusy = False
                        Return (0)
                    End If
                    '===================================================================================
                ElseIf mFileSave.IsVersionNameOver(intAlbumVersion, "ProVer1.01", "ProVer1.04") Then
                    '============== タスクファイル解析部(ProVer.1.6) =====================
                    SetExPichBitmapArray()
                    If mFileOpenOlder.OpenVersionSixthFile(intAlbumVersion, tmpAlbumPath, tmpAlbumFolderPath, CP) = 0 Then
                        m_FlagDraw = False
                        '========= PagePanel表示 ==============
                        PagePanelRefresh()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                        '=====================================
                        Erase strXData

                        m_FlagReadAlbumDataBusy = False
                        Return (0)
                    End If

                    '===================================================================================
                ElseIf mFileSave.IsVersionNameOver(intAlbumVersion, "Ver2.30") Then
                    '============== タスクファイル解析部(Ver2.30-) =====================
                    SetExPichBitmapArray()
                    If mFileOpenNewest.OpenVersionFifthFileSeparatorChange(intAlbumVersion, tmpAlbumPath, tmpAlbumFolderPath, CP) = 0 Then
                        m_FlagDraw = False
                        '========= PagePanel表示 ==============
                        PagePanelRefresh()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                        '=====================================
                        Erase strXData

                        m_FlagReadAlbumDataBusy = False
                        Return (0)
                    End If
                    '===================================================================================
                ElseIf mFileSave.IsVersionNameOver(intAlbumVersion, "Ver2.17", "Ver2.29") Then
                    '============== タスクファイル解析部(Ver2.17 - Ver2.29) =====================
                    SetExPichBitmapArray()
                    If mFileOpenOlder.OpenVersionFifthFileEx(intAlbumVersion, tmpAlbumPath, tmpAlbumFolderPath, CP) = 0 Then
                        m_FlagDraw = False
                        '========= PagePanel表示 ==============
                        PagePanelRefresh()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                        '=====================================
                        Erase strXData

                        m_FlagReadAlbumDataBusy = False
                        Return (0)
                    End If
                    '===================================================================================
                ElseIf mFileSave.IsVersionNameOver(intAlbumVersion, "Ver2.00", "Ver2.16") Then
                    '============== タスクファイル解析部(Ver2.0 - Ver2.16) =====================
                    SetExPichBitmapArray()
                    If mFileOpenOldest.OpenVersionFifthFile(intAlbumVersion, tmpAlbumPath, tmpAlbumFolderPath, CP) = 0 Then
                        m_FlagDraw = False
                        '========= PagePanel表示 ==============
                        PagePanelRefresh()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                        '=====================================
                        Erase strXData

                        m_FlagReadAlbumDataBusy = False
                        Return (0)
                    End If
                    '===================================================================================
                ElseIf mFileSave.IsVersionNameOver(intAlbumVersion, "Ver1.20", "Ver1.50") Then
                    '============== タスクファイル解析部(Ver1.2 - 1.50) =====================
                    SetExPichBitmapArray()
                    If mFileOpenOldest.OpenVersionThirdFile(intAlbumVersion, tmpAlbumPath, tmpAlbumFolderPath, CP) = 0 Then
                        m_FlagDraw = False
                        '========= PagePanel表示 ==============
                        PagePanelRefresh()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                        '=====================================
                        Erase strXData

                        m_FlagReadAlbumDataBusy = False
                        Return (0)
                    End If
                    ' For this branch and the two after it, the cover is switched off after a
                    ' successful load.
                    m_FlagShowCover = False
                    '===================================================================================
                ElseIf mFileSave.IsVersionNameOver(intAlbumVersion, "Ver1.10", "Ver1.10") Then
                    '============== タスクファイル解析部(Ver1.1まで) =====================
                    SetExPichBitmapArray()
                    If mFileOpenOldest.OpenVersionSecondFile(intAlbumVersion, tmpAlbumPath, tmpAlbumFolderPath, CP) = 0 Then
                        m_FlagDraw = False
                        '========= PagePanel表示 ==============
                        PagePanelRefresh()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                        '=====================================
                        Erase strXData

                        m_FlagReadAlbumDataBusy = False
                        Return (0)
                    End If
                    m_FlagShowCover = False
                    '===================================================================================
                ElseIf mFileSave.IsVersionNameOver(intAlbumVersion, "Ver1.01", "Ver1.02") Then
                    SetExPichBitmapArray()
                    If mFileOpenOldest.OpenVersionFirstFile(intAlbumVersion, tmpAlbumPath, tmpAlbumFolderPath, CP) = 0 Then
                        m_FlagDraw = False
                        '========= PagePanel表示 ==============
                        PagePanelRefresh()
                        frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                        '=====================================
                        Erase strXData

                        m_FlagReadAlbumDataBusy = False
                        Return (0)
                    End If
                    m_FlagShowCover = False
                    '===================================================================================
                Else
                    m_FlagDraw = False
                    '========= PagePanel表示 ==============
                    PagePanelRefresh()
                    frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                    '=====================================
                    m_intErrorNo = ErrorFaultNO.VersionFault
                    ' The unmatched version text is passed to the error dialog in lower case, and
                    ' the open returns 2 as an unsupported file.
                    strErrorData = LCase(intAlbumVersion)
                    MessageBeep(48)
                    frmErrorDialog.ShowDialog()
                    System.Windows.Forms.Application.DoEvents()
                    Erase strXData
                    mFileOpenNewestByBlock.ClearArrayList()
                    m_FlagReadAlbumDataBusy = False
                    Return (2)
                End If
                '
                Erase strXData
                ' After a successful load, the parsed lines and the block lists are no longer
                ' needed and are released before the page is redrawn.
                mFileOpenNewestByBlock.ClearArrayList()

                '========= PagePanel表示 ==============
                m_FlagDraw = False
                '=====================================
                PagePanelRefresh()
                ' The layout file name is set to the placeholder value after every successful
                ' open.
                LayoutFileName = "-----"
                '
                'マルチ画面のコメントを表示させるための処理
                CheckCommentShowMultiSelect()

                'フォトフレーム
                Call CoverItemInsertLogo(intAlbumVersion, CoverItemCandidates, CoverItemIndex)
                '=====================================

                If m_FlagPicMissing Then
                    ' Shown only when the loader flagged missing pictures, using the counters that
                    ' were zeroed at the start.
                    MessageBeep(48)
                    frmReadingResult.ShowDialog()
                End If
                frmAlbum.Cursor = System.Windows.Forms.Cursors.Default

                ' Both busy flags are cleared before success is reported with 1.
                m_FlagReadAlbumDataBusy = False
                m_FlagAlbumSaveOrOpenBusy = False
                Return (1)
            Catch
                '
                '========= PagePanel表示 ==============
                m_FlagDraw = False
                '=====================================
                m_FlagAlbumSaveOrOpenBusy = False
                ' Any exception from the title check, the version checks, a loader or the
                ' post-processing ends here. The screen is redrawn, a generic error is shown, and
                ' 0 is returned. strXData is not erased on this path.
                PagePanelRefresh()
                frmAlbum.Cursor = System.Windows.Forms.Cursors.Default
                m_intErrorNo = ErrorFaultNO.AnyReason
                MessageBeep(48)
                frmErrorDialog.ShowDialog()
                System.Windows.Forms.Application.DoEvents()
                '
                m_FlagReadAlbumDataBusy = False
                Return (0)
            End Try
            '===============================================================
        Else
            '
            MessageBox.Show("ファイルタイプが違います。" & vbCrLf & _
                            "正しいファイル名を指定して下さい。", _
                            "ファイル読込", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)

            ' By this point the previous album's pictures, labels and group lists have already
            ' been cleared and the new path recorded, even though this file is refused with 2.
            m_FlagReadAlbumDataBusy = False
            Return (2)      'ファイル形式の誤り
        End If

    End Function
    'グループが複数の時の処理によってコメント変数が操作されているため、
    '読込完了時に現在のグループから、コメント変数を抽出し、代入する。
    Private Sub CheckCommentShowMultiSelect()
        'まずはカレントを操作する。
        ConvertOldCommentShowMultiSelect(m_CommentShowMultiSelect)

        'カレント以外の全てのグループにおいて変換を実行する。
        For i As Integer = 0 To GetUbound(tempAlbumCommentShowMultiSelect, 0)
            ' Old codes are converted first in the current group's value, then in the value stored
            ' for each other group, from index 0 to GetUbound of the stored array.
            ConvertOldCommentShowMultiSelect(tempAlbumCommentShowMultiSelect(i))
        Next
    End Sub
    '
    '　過去のコメントマルチ表示変数から現在のコメントマルチ表示変数に置き換える。
    '
    Public Sub ConvertOldCommentShowMultiSelect(ByRef tmCommentShowMultiSelect As Integer)

        ' Old codes 1, 2 and 3 become 4, 8 and 16; for example, 2 becomes 8. Any other value,
        ' including 0 and the new codes, is left as it is, so running the conversion twice changes
        ' nothing.
        If tmCommentShowMultiSelect = 1 Then
            tmCommentShowMultiSelect = 4
        ElseIf tmCommentShowMultiSelect = 2 Then
            tmCommentShowMultiSelect = 8
        ElseIf tmCommentShowMultiSelect = 3 Then
            tmCommentShowMultiSelect = 16
        End If

    End Sub
    '
    '　カレントのコメントマルチ表示変数をリセットする。
    '
    Public Sub ResetCommentShowMultiSelect()

        ' Resets the current group's value and every stored group value to 0, which the conversion
        ' above leaves unchanged.
        m_CommentShowMultiSelect = 0
        'カレント以外の全てのグループにおいてリセットを実行する。
        For i As Integer = 0 To GetUbound(tempAlbumCommentShowMultiSelect, 0)
            tempAlbumCommentShowMultiSelect(i) = 0
        Next i

    End Sub
    '
    '　過去のショー順位を現在のグループに書き込む。
    '
    Public Sub SettempAlbumShowSelectOrder(ByVal Index As Integer)

        ' The group index is first mapped through GetAlbumIndex. Each element of m_ShowSelectOrder
        ' from 0 to its upper bound is then copied into that group's column of
        ' tempAlbumShowSelectOrders.
        Index = GetAlbumIndex(Index)

        For i As Integer = 0 To GetUbound(m_ShowSelectOrder, 0)
            tempAlbumShowSelectOrders(i, Index) = m_ShowSelectOrder(i)
        Next i

    End Sub
    '
    '終わりの記号を見つけるまで、次のインデックスの要素をテキスト表示する。
    '
    Public Function GetstrText(ByRef k As Integer) As String
        ' Joins strXData entries from index k with CRLF until the "#####" marker and moves k past
        ' the marker. Because k is ByRef, callers can read consecutive text blocks one after
        ' another.
        Dim i As Integer
        Dim strText As String = String.Empty

        i = 0
        Do
            ' The element at k is always taken, even if it is the marker itself. The marker test
            ' starts at k + 1 and runs after each element is added.
            If i >= 1 Then
                strText = strText & vbCrLf & strXData(k + i)
            Else
                strText = strXData(k + i)
            End If
            i += 1
        Loop While strXData(k + i) <> "#####"
        ' Trace: k = 10, with entries "a" and "b" at 10 and 11 and the marker at 12. The loop
        ' exits with i = 2, the text is "a" CRLF "b", and k becomes 13, the entry after the
        ' marker.
        k += i + 1
        GetstrText = strText
    End Function
End Module
