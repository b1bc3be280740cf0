''' <summary>
''' Loads a multi-group album by reading each group's data file into a shared list of lines and
''' parsing it into program-wide settings, text arrays and auto-shape collections.
''' OpenVersionTwelfthFile loops over the groups, fills m_strXDataArrayList with one group file at a
''' time, and calls ReadBlock, which runs a fixed chain of block readers. Each block starts with a
''' line holding HeaderMarker's decimal text, followed by a line with the block name. The readers
''' share one ByRef start index that only moves forward, so the blocks must appear in the file in
''' the order ReadBlock reads them. Multi-line texts inside a block end at a terminator line and are
''' collected by GetstrTextNewFromArrayList.
''' </summary>
Module mFileOpenNewestByBlock
   ''' <summary>
   ''' Lines of the group file now being parsed, indexed from 0. Every reader in this module goes
   ''' through GetAlbumData into this list. It is cleared and replaced for each group, and cleared
   ''' again after the group loop.
   ''' </summary>
   Public m_strXDataArrayList As ArrayList

   '■■■2009.9.14 ヘッダー読み込みの起点となるディレクトリブロックの呼称
   Public Const HeaderMarker As Integer = &HFFFF&
   'オートシェイプ読み込みエラーメッセージ保持
   Private emAutoShapeErrorMessage As String

   ''' <summary>
   ''' Joins consecutive lines starting at k into one CRLF-separated text, stopping at the
   ''' terminator line or at the end of the list. k is passed ByRef and is moved past the
   ''' terminator, so repeated calls walk through a block one text at a time. Any exception returns
   ''' an empty string and leaves k unchanged.
   ''' </summary>
   Function GetstrTextNewFromArrayList(ByRef k As Integer) As String
      Dim fstr As String = String.Empty

      Try
         Dim i As Integer = 0
         Do
            If i >= 1 Then
               ' The line at k is always taken before any terminator test runs, so the terminator
               ' check starts at the second line.
               fstr &= Chr(13) & Chr(10) & GetAlbumData(k + i)
            Else
               fstr = GetAlbumData(k + i)
            End If
            i += 1
         Loop Until GetAlbumData(k + i) = "###############" OrElse k + i > cDrawPicture.GetUboundArrayList(m_strXDataArrayList)
         ' Skips the collected lines and the terminator. In the example, k becomes 10 + 2 + 1 =
         ' 13, the first line after the terminator.
         k += i + 1
         Return fstr
      Catch
         Return String.Empty
      End Try
   End Function
   ''' <summary>
   ''' Chooses between the list-based reader in this module and mFileOpenNewest.GetstrTextNew. Every
   ''' call in this module passes True, so the text always comes from m_strXDataArrayList.
   ''' </summary>
   Function GetstrTextFromTwoWay(ByRef k As Integer, ByVal FlagArrayList As Boolean) As String
      If FlagArrayList = True Then
         Return GetstrTextNewFromArrayList(k)
      Else
         Return mFileOpenNewest.GetstrTextNew(k)
      End If
   End Function

   ''' <summary>
   ''' Bounds-checked access to one line of the current group file.
   ''' </summary>
   Function GetAlbumData(ByVal k As Integer) As String
      ' Out-of-range indices, including the -1 that the header searches return when a block is
      ' missing, give an empty string. Val then turns that into 0, and a Boolean conversion of it
      ' throws, which sends the calling reader into its Catch.
      If k < 0 Or k > cDrawPicture.GetUboundArrayList(m_strXDataArrayList) Then Return String.Empty

      Return CStr(m_strXDataArrayList.Item(k))
   End Function
   ''' <summary>
   ''' Empties the current line list without discarding the object. A Nothing list is ignored.
   ''' </summary>
   Public Sub ClearArrayList()
      If Not m_strXDataArrayList Is Nothing Then
         m_strXDataArrayList.Clear()
      End If
   End Sub
   '■■■2009.9.14 StartIndexはここでは検索の起点とした後、（ベネフィット部分の始まり位置－２）に再設定される。ベネフィット部分とはディレクトリ方式の区切りを表すヘッダーに続く部分である。
   Private Function GetStartIndex(ByRef StartIndex As Integer, ByVal strIndex As String) As Integer
      ' Searches forward from StartIndex for a marker line directly followed by a line equal to
      ' strIndex, ignoring case. On a match, StartIndex and the return value are both set to the
      ' first data line after the name. On no match, -1 is returned and StartIndex is left
      ' unchanged, so the next block search starts from the same place.
      Dim TotalCount As Integer = m_strXDataArrayList.Count() - 1
      Dim j As Integer

      Try
         Dim i As Integer = StartIndex
         Do
            ' The marker is compared as text: HeaderMarker.ToString() gives its decimal digits,
            ' which must fill the whole line.
            If GetAlbumData(i) = HeaderMarker.ToString() AndAlso GetAlbumData(i + 1).ToLower() = strIndex.ToLower() Then
               StartIndex = i + 2
               '■■■2009.9.14 j = i + 1から、j = i + 2に変更　(iはヘッダー識別子、(i+1)はヘッダー(項目)の番号を表す。（i+2)はベネフィット（項目内容）の開始位置を表すので、最後に（i+2)に対応する値は(i+1)（ヘッダーの番号)である。
               j = i + 2
               Return j
            End If
            i += 1
         Loop Until i > TotalCount - 1
         ' i runs up to the next-to-last index, so the name line i + 1 can be the last line of the
         ' file. A block whose marker is the very last line is never matched.
         Return -1
      Catch
         Return -1
      End Try
   End Function

   ''' <summary>
   ''' Asks whether to reset the failed item and keep loading. Yes returns True and No returns
   ''' False. ReadBlock aborts the whole group on False.
   ''' </summary>
   Private Function ShowDialogMessage(ByVal strItem As String) As Boolean
      Dim ret As DialogResult = MessageBox.Show(strItem & "読み込みブロックでエラーが発生しました。" & strItem & "を初期化して読み込みを続行しますか？", _
         "アルバムデータ読み込み", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
      Application.DoEvents()
      If ret = Windows.Forms.DialogResult.No Then
         Return False
      End If

      Return True

   End Function

   ''' <summary>
   ''' Opens every group of an album. Returns 1 if at least one group file existed and was
   ''' processed, and 0 on any abort or if no group file was found. Group metadata comes first from
   ''' GetGroupAlbumDataInfo. Then each group's file is read into memory, parsed by ReadBlock, and
   ''' stored through AlbumMultiShowRestoreData. Afterwards tab 0 is made current and the logo and
   ''' frame files named by the last parsed data are checked for existence. CP = True additionally
   ''' runs frmAlbum.OpenSubProc.
   ''' </summary>
   Public Function OpenVersionTwelfthFile(ByVal VerName As String, ByVal tmpAlbumPath As String, ByVal tmpAlbumFolderPath As String, ByVal CP As Boolean) As Integer
      Dim tmpFolderPath As String = tmpAlbumFolderPath
      Dim strKAKUTYOSI As String


      Dim RetCode As Integer
      '■■■2006.7.25フォルダの読み込み時に飾り枠フォルダが読み込まれてしまう不具合に対応
      strKAKUTYOSI = cAlbum1.GetKAKUTYOSI(tmpAlbumPath)    '■■■2008.4.22, 2008.4.27修正
      Dim GroupKosu As Integer
      Dim strGroupName As String = String.Empty
      Dim SATUEIBIFLag As Boolean
      Dim ObjectFlag As Boolean
      SATUEIBIFLag = True
      ObjectFlag = True
      ' Ensures the folder path ends with the separator, so group names can be appended directly
      ' below.
      If tmpFolderPath.Substring(tmpFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
         tmpFolderPath &= m_strPathSeparatorChar
      End If

      Dim IndexShift As Integer
      ' The version names are compared as lowercase strings, character by character. For example,
      ' "prover2.10.00" sorts after "prover2.03.18" and selects 9. The result is passed to
      ' ReadBlock as tmpIndex, so the margin and page-number arrays are read with indices 0..9
      ' (ten values per field) for newer files and 0..3 for older ones.
      If VerName.ToLower() >= "ProVer2.03.18".ToLower() Then
         IndexShift = 9
      Else
         IndexShift = 3
      End If

      Dim AlbumGroupCopyFlag As Integer = 0
      Dim FlagAlbumGroupInfo() As Boolean = Nothing
      Dim AlbumGroupNameArray() As String = Nothing
      Dim mPArray() As Integer = Nothing
      Dim tmpCount As Integer = 0
      Dim FlagGroupLastPage As Boolean = False
      Dim Flag1stLoop As Boolean = False
      Dim tmpFlag As Boolean
      Dim j As Integer
      Dim AlbumPicNum As Integer
      Dim tmpAlbumTabNum As Integer
      Dim mDirectory As String

      Dim TopLmt As Integer         '現在の最上段タブのインデックス

      Dim Row As Integer
      Dim kaishi As Integer


      TopLmt = cAlbumMultiShow.m_AlbumTabNum
      kaishi = 0
      ' Failing to read the group list is fatal: no group is loaded, the error dialog is shown,
      ' and 0 is returned before any tab state changes.
      If mFileOpenNewest.GetGroupAlbumDataInfo(tmpAlbumPath, AlbumGroupCopyFlag, FlagAlbumGroupInfo, AlbumGroupNameArray, mPArray, tmpAlbumTabNum, True) = False Then
         cAlbumLayout.m_FlagDraw = False
         frmAlbum.Cursor = Cursors.Default
         m_intErrorNo = ErrorFaultNO.DataReadFault
         Call MessageBeep(MB_ICONEXCLAMATION)
         frmErrorDialog.ShowDialog()

         Application.DoEvents()
         Return 0
      End If
      '■■■2012.2.24　限界を超えるグループ（ページ）数の処理を追加
      cAlbumMultiShow.m_AlbumTabNum = tmpAlbumTabNum
      ' The tab count from the file replaces the previous count before the per-tab arrays are set
      ' up. Every loop below runs over this new count.
      Call cAlbumMultiShow.SetAlbumMultiArrays(0, cAlbumMultiShow.m_AlbumTabNum - 1)

      '■■■2014.8.17 自動的に残している余分なグループを消去する
      For Row = TopLmt To cAlbumMultiShow.m_AlbumTabNum - 1
         ' Tabs beyond the previously shown count are initialised from group 1's data. When the
         ' new count is not larger than TopLmt, this loop does nothing.
         cAlbumGroupNum.SetNewAlbumGroupDataByCopyGroup1Data(Row)
      Next

      For Row = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
         cAlbumMultiShow.mP(Row) = mPArray(Row)
      Next
      For Row = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
         ' The first two characters of each stored group name are dropped for display. The
         ' unstripped names in AlbumGroupNameArray are still used below to build folder and file
         ' names.
         cAlbumMultiShow.m_AlbumGroupName(cAlbumMultiShow.GetAlbumIndex(Row)) = AlbumGroupNameArray(Row).Substring(2)
      Next
      Call cAlbumGroupNum.SetCustomTabControlTabNum(frmAlbum.TabControl2, frmAlbum.PageBackPanel, frmAlbum) '■■■2016.9.19

      GroupKosu = cAlbumMultiShow.m_AlbumTabNum

      ' -1 means no tab is current while the groups are being loaded. It is set to 0 only after a
      ' successful loop.
      cAlbumMultiShow.m_AlbumTabIndex = -1
      tmpFlag = False
      m_FlagAlbumDataGroupReading = True

      For j = 0 To GroupKosu - 1
         '下記は読み込み中のフォルダ名の表示処理追加
         '■■■MultiALB
         If AlbumGroupCopyFlag > 1 Then
            '■■■2016.10.2
            cPublicVar.m_AlbumDataParentFolderPath = tmpFolderPath
            ' With more than one copied group, each group lives in its own subfolder named after
            ' the group, and the data file inside it also carries the group name. For example,
            ' parent\G1\ then parent\G1\G1 plus the album extension.
            tmpAlbumFolderPath = tmpFolderPath & AlbumGroupNameArray(j)
            tmpAlbumFolderPath &= m_strPathSeparatorChar
            cPublicVar.m_AlbumDataFolderPath = tmpAlbumFolderPath
            tmpAlbumPath = tmpAlbumFolderPath & AlbumGroupNameArray(j) & mFileOpenNew.GetAlbumDataExt()
            strGroupName = mFileOpenNewest.GetDATFilePath(tmpAlbumFolderPath)

         Else
            '■■■2016.10.2
            cPublicVar.m_AlbumDataParentFolderPath = tmpFolderPath
            cPublicVar.m_AlbumDataFolderPath = tmpFolderPath
            ' In the single-folder layout, every group's data file sits directly in the parent
            ' folder.
            tmpAlbumPath = tmpFolderPath & AlbumGroupNameArray(j) & mFileOpenNew.GetAlbumDataExt()
            strGroupName = mFileOpenNewest.GetDATFilePath(tmpFolderPath)

         End If
         mFileOpenNew.m_ErrorGroupName = AlbumGroupNameArray(j)
         ' A missing group file marks its tab through SetTabPageText (last argument False) and
         ' skips parsing and AlbumMultiShowRestoreData for that group. tmpFlag stays False unless
         ' some later group exists.
         If My.Computer.FileSystem.FileExists(tmpAlbumPath) = False Then
            If j >= 0 And j < cAlbumMultiShow.m_AlbumTabNum Then
               Call cAlbumMultiShow.SetTabPageText(frmAlbum.TabControl2, j, True, False)
            End If
            GoTo NextGroup
         End If

         tmpFlag = True
         Try
            ' Any previous group's data is dropped before the new file is loaded, because all
            ' block readers index into this one list.
            strXData = Nothing
            '■■■2009.9.14
            ClearArrayList()
            m_strXDataArrayList = New ArrayList()

            ' The whole group file is read into memory line by line before parsing, because blocks
            ' are located by searching forward through the lines.
            ' Shift-JIS（FileOpen は実行環境の文字コードで読むので使わない）
            m_strXDataArrayList.AddRange(IO.File.ReadAllLines(tmpAlbumPath, System.Text.Encoding.GetEncoding("shift_jis")))

         Catch
            ' A file that cannot be read ends the whole load, not just this group, and returns 0.
            cAlbumLayout.m_FlagDraw = False
            Call ClearArrayList()

            frmAlbum.Cursor = Cursors.Default
            mFileOpenNew.m_FlagAlbumDataGroupReading = False
            m_intErrorNo = ErrorFaultNO.DataReadFault
            Call MessageBeep(MB_ICONEXCLAMATION)
            frmErrorDialog.ShowDialog()

            Application.DoEvents()
            Return 0
         End Try
         Try
            ' A False from ReadBlock means a fatal block or a user "No". Control jumps out of the
            ' group loop to the cleanup at Jump, and the function returns 0 even if earlier groups
            ' loaded.
            If ReadBlock(AlbumPicNum, ObjectFlag, SATUEIBIFLag, VerName, IndexShift, True) = False Then GoTo Jump

            '■■■2006.7.27
            If SATUEIBIFLag = False Then
               ' ReadBlock cleared these flags when the page-number or initial-input block failed
               ' and the user chose to continue. The defaults are then taken from the stored
               ' per-paper or per-style entries.
               Call Defaultページ番号設定()
            End If
            If ObjectFlag = False Then
               Call Default初期入力設定()
            End If

            ' Called only for groups whose blocks all parsed without an exception.
            Call ReadPicOrgFilePathInfo(strGroupName, VerName, AlbumGroupNameArray(j))
            tmpCount += 1
            ' tmpCount counts successfully parsed groups. FlagGroupLastPage becomes True only when
            ' that count equals AlbumGroupCopyFlag.
            If AlbumGroupCopyFlag > 1 Then
               If tmpCount = AlbumGroupCopyFlag Then
                  FlagGroupLastPage = True
               Else
                  FlagGroupLastPage = False
               End If
            Else
               FlagGroupLastPage = False
            End If
            '■■■
            Call MakeAlbumPicThumbNail(tmpAlbumFolderPath, AlbumPicNum)

            ' Marks the tab as loaded. The missing-file path passes False as the last argument
            ' instead.
            If j >= 0 And j < cAlbumMultiShow.m_AlbumTabNum Then
               Call cAlbumMultiShow.SetTabPageText(frmAlbum.TabControl2, j, True, True)
            End If

            ' Single-page and single/double layouts start the left page number at 1. The
            ' double-page layout starts it at 0.
            If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
               cPublicVar.m_PageNumL = 1
            ElseIf cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
               cPublicVar.m_PageNumL = 1
            Else ' cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage Then
               cPublicVar.m_PageNumL = 0
            End If

            cPrinterSetting.cPrintSet.emCopies = 1
            cPrinterSetting.cPrintSet.emFlagCollate = True
            cPublicVar.m_FlagCommentKeisenDraw = cPublicVar.m_FlagKeisenShow

         Catch
            ' An exception anywhere in the parsing steps lands here. When m_Flag続行 is False, the
            ' user sees the error dialog, with m_FlagAnotherGroup telling it whether more groups
            ' follow. Cancel stops the load and returns 0.
            If m_Flag続行 = False Then
               frmAlbum.Cursor = Cursors.Default
               m_intErrorNo = ErrorFaultNO.AnyReason
               If j < GroupKosu - 1 Then
                  m_FlagAnotherGroup = True
               Else
                  m_FlagAnotherGroup = False
               End If
               If GroupKosu > 1 Then
                  m_ErrorGroupName = cAlbumMultiShow.GetAlbumGroupName(j)
               End If
               Call MessageBeep(MB_ICONEXCLAMATION)
               frmErrorDialog.ShowDialog()

               Application.DoEvents()
               ' Any result other than Cancel falls through to resetting this group and continuing
               ' with the next one.
               If m_ReturnDialog = Windows.Forms.DialogResult.Cancel Then
                  mFileOpenNew.m_FlagAlbumDataGroupReading = False
                  cAlbumLayout.m_FlagDraw = False
                  If cAlbum1.IsFormShown("frmPicStatus") Then
                     frmPicStatus.Close()
                  End If
                  frmAlbum.Cursor = Cursors.Default
                  Return 0
               End If
            End If
            ' The failed group is reinitialised, and drawing is re-enabled with a wait cursor so
            ' the remaining groups keep loading.
            cAlbumMultiShow.m_AlbumTabIndex = -1
            Call cAlbumMultiShow.InitializeIndicatedAlbumGroup(frmAlbum.TabControl2, j, False)
            cAlbumLayout.m_FlagDraw = True
            frmAlbum.Cursor = Cursors.WaitCursor

            '■■■MultiALB
         End Try

         ' Runs after both a successful parse and a handled exception, so every existing group
         ' file leaves its state in the multi-show store.
         Call cAlbumMultiShow.AlbumMultiShowRestoreData(j)
NextGroup:
      Next
      '■■■2009.9.14
      ClearArrayList()

      ' Shared cleanup after the loop: drawing, busy and reading flags are cleared and the cursor
      ' is restored.
      cAlbumLayout.m_FlagDraw = False
      mFileOpenNew.m_FlagAlbumSaveOrOpenBusy = False
      frmAlbum.Cursor = Cursors.Default
      mFileOpenNew.m_FlagAlbumDataGroupReading = False
      '■■■2016.8.9
      If tmpFlag = False Then
         ' No group file was found, so there is nothing to show and 0 is returned.
         Return 0
      Else
         '■■■2014.3.7
         cAlbumMultiShow.m_AlbumTabIndex = 0
         ' The first group is made current and its stored data is loaded back into the working
         ' variables.
         cAlbumMultiShow.AlbumMultiShowSetData(cAlbumMultiShow.m_AlbumTabIndex)
         RetCode = 1
         ' CP controls whether frmAlbum.OpenSubProc runs after a successful load.
         If CP = True Then
            frmAlbum.OpenSubProc()
         End If

         '■■■2015.8.26
         If cAlbum1.IsFormShown("frmPicStatus") Then
            frmPicStatus.Close()
         End If


         '■■■2011.1.11
         If HeaderLogoShow() = True Then
            '■■■2013.1.3 表紙画面で、ヘッダーロゴが表示されていないとき、ロゴファイルを読み込まないプログラムを追加
            tmpAlbumPath = m_AlbumDataParentFolderPath & HeaderLogoFolder & m_HeaderFooterLogoInfo.HeaderLogoInfo.strFileName
            ' The logo and frame checks use the file names read by ロゴ設定読み込み for the last group
            ' parsed. A missing file only produces a warning; the return value stays 1.
            If My.Computer.FileSystem.FileExists(tmpAlbumPath) = False Then
               MessageBox.Show("ヘッダロゴファイルがありません。", "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
         End If

         If FooterLogoShow() = True Then
            '■■■2013.1.3 表紙画面で、フッターロゴが表示されていないとき、ロゴファイルを読み込まないプログラムを追加
            tmpAlbumPath = m_AlbumDataParentFolderPath & FooterLogoFolder & m_HeaderFooterLogoInfo.FooterLogoInfo.strFileName
            If My.Computer.FileSystem.FileExists(tmpAlbumPath) = False Then
               MessageBox.Show("フッタロゴファイルがありません。", "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
         End If

         If CoverLogoShow() = True Then
            ' The cover logo file name comes from GetRegFileName on the cover logo folder, not
            ' from the parsed data.
            tmpFolderPath = m_AlbumDataParentFolderPath & CoverLogoFolder
            mDirectory = cAlbum1.GetRegFileName(tmpFolderPath)
            tmpAlbumPath = tmpFolderPath & mDirectory
            If My.Computer.FileSystem.FileExists(tmpAlbumPath) = False Then
               MessageBox.Show("表紙ロゴファイルがありません。", "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
         End If

         If DecorativeFrameShow() = True Then
            tmpFolderPath = m_AlbumDataParentFolderPath & DecorativeFrameFolder
            mDirectory = m_DecorativeFrameFileName
            tmpAlbumPath = tmpFolderPath & mDirectory
            If My.Computer.FileSystem.FileExists(tmpAlbumPath) = False Then
               MessageBox.Show("飾り枠ファイルがありません。", "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
         End If

         Return RetCode
      End If
' Reached only when ReadBlock returns False. m_strXDataArrayList is not cleared on this path, so
' it keeps the failed group's lines.
Jump:
      cAlbumLayout.m_FlagDraw = False
      frmAlbum.Cursor = Cursors.Default
      mFileOpenNew.m_FlagAlbumDataGroupReading = False

      If cAlbum1.IsFormShown("frmPicStatus") Then
         frmPicStatus.Close()
      End If
      Return 0
   End Function

   ''' <summary>
   ''' Parses one group file's blocks in a fixed order, using one shared start index that each
   ''' reader moves forward. Only the screen-setting block and the layout-information block are
   ''' always fatal. When FlagMessage is True, any other block failure asks the user whether to
   ''' reset that item and continue. When FlagMessage is False, any failure returns False. TotalKosu
   ''' receives the photo count. The two ByRef flags are cleared when their blocks fail so the
   ''' caller can apply defaults.
   ''' </summary>
   Public Function ReadBlock(ByRef TotalKosu As Integer, ByRef Flag初期入力設定 As Boolean, ByRef Flagページ番号設定 As Boolean, _
      ByVal VerName As String, ByVal tmpIndex As Integer, ByVal FlagMessage As Boolean) As Boolean

      ' Shared forward-only search position. 画面設定読み込み resets it to 0, and each later block search
      ' starts where the previous header was found.
      Dim tmpStartIndex As Integer = 0

      '画面設定
      If 画面設定読み込み(tmpStartIndex, TotalKosu) = False Then
         If FlagMessage = True Then
            MessageBox.Show("画面設定ブロック読み込みでエラーが発生しました。読み込みを中止します。", _
               "アルバムデータ読み込み", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
         End If
         Return False
      End If

      '各配列初期化
      ReDim PicArray(TotalKosu)
      ReDim TitleArray(TotalKosu)
      ReDim CommentArray(TotalKosu)
      ReDim HeaderArray(cPublicVar.m_TotalpageNum)
      ReDim FooterArray(cPublicVar.m_TotalpageNum)
      ReDim RTFCommentArray(TotalKosu)
      ReDim RTFTitleArray(TotalKosu)
      ReDim RTFHeaderArray(cPublicVar.m_TotalpageNum)
      ReDim RTFFooterArray(cPublicVar.m_TotalpageNum)

      ReDim cPicSizeRate.m_PicSizeRates(TotalKosu)
      ReDim cPicSizeRate.m_PicAlignH(TotalKosu)
      ReDim cPicSizeRate.m_PicAlignV(TotalKosu)

      '写真名
      If 写真名読み込み(tmpStartIndex, TotalKosu) = False Then
         ' The block readers set their own fallback values in their Catch where they have them, so
         ' answering Yes continues with those values.
         If FlagMessage = True Then
            If ShowDialogMessage("写真名") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If

      'タイトル
      If タイトル読み込み(tmpStartIndex, TotalKosu) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("タイトル") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'タイトル部分書式
      If タイトル部分書式読み込み(tmpStartIndex, TotalKosu) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("タイトル部分書式") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'コメント
      If コメント読み込み(tmpStartIndex, TotalKosu) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("コメント") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'コメント部分書式
      If コメント部分書式読み込み(tmpStartIndex, TotalKosu) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("コメント部分書式") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'ヘッダ
      If ヘッダ読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("ヘッダ") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'ヘッダ部分書式
      If ヘッダ部分書式読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("ヘッダ部分書式") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'フッタ
      If フッタ読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("フッタ") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'フッタ部分書式
      If フッタ部分書式読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("フッタ部分書式") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'ページ設定
      If ページ設定読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("ページ設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      '余白
      If 余白読み込み(tmpStartIndex, tmpIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("余白") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'ページ番号構造体設定
      If ページ番号構造体設定読み込み(tmpStartIndex, tmpIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("ページ番号構造体設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'ページ基準設定
      If ページ基準設定読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("ページ基準設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      '罫線余白設定
      If 罫線余白設定読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("罫線余白設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      '初期入力設定
      If 初期入力設定読み込み(tmpStartIndex, VerName) = False Then
         ' This flag tells OpenVersionTwelfthFile to call Default初期入力設定 after a successful
         ' ReadBlock.
         Flag初期入力設定 = False
         If FlagMessage = True Then
            If ShowDialogMessage("初期入力設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'ページ番号設定
      If ページ番号設定読み込み(tmpStartIndex) = False Then
         ' This flag tells OpenVersionTwelfthFile to call Defaultページ番号設定.
         Flagページ番号設定 = False
         If FlagMessage = True Then
            If ShowDialogMessage("ページ番号設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      '単語登録設定
      If 単語登録設定読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("単語登録設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If

      'グループ名印刷設定
      If グループ名印刷設定読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("グループ名印刷設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If

      '表紙設定
      If 表紙設定読み込み(VerName, tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("表紙設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'レイアウト設定
      If レイアウト設定読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("レイアウト設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'レイアウト情報設定
      If レイアウト情報設定読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            ' The per-page layout array sized here is needed for everything that follows, so this
            ' failure stops loading with no option to continue.
            MessageBox.Show("レイアウト情報設定ブロック読み込みでエラーが発生しました。読み込みを中止します。", _
               "アルバムデータ読み込み", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
         End If
         Return False
      End If
      'レイアウト構造体設定
      If レイアウト構造体設定読み込み(VerName, tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("レイアウト構造体設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      '================================= 2008.1.12
      '移動読込処理
      ReadObjectInfoByBlock(tmpStartIndex, 0, VerName)
      ' Main-image auto-shapes (Index 0) are read here, between the layout-structure and 豆図
      ' blocks. Unreadable shapes are reported in one message and loading continues; without
      ' FlagMessage, any shape error aborts.
      If emAutoShapeErrorMessage <> String.Empty Then
         If FlagMessage = True Then
            MessageBox.Show(emAutoShapeErrorMessage, "オートシェイプ読み込み", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
         Else
            Return False
         End If
      End If

      '豆図設定
      If 豆図設定読み込み(tmpStartIndex, TotalKosu) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("豆図設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      '撮影日設定
      If 撮影日設定読み込み(tmpStartIndex, VerName) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("撮影日設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      ' Runs after the photo-date block so it can adjust m_SATUEIBIArrangeIndex according to
      ' VerName.
      SetOldVersionSATUEIBIArrangeIndex(VerName)

      'ユーザー定義用紙設定
      '■■■2005.12.21
      If m_FlagPaperSize = 4 Then
         ' This block is present in the file only for user-defined paper (m_FlagPaperSize = 4).
         ' For other sizes, the search position is not moved.
         If ユーザー定義用紙設定読み込み(tmpStartIndex) = False Then
            If FlagMessage = True Then
               If ShowDialogMessage("ユーザー定義用紙設定") = False Then
                  Return False
               End If
            Else
               Return False
            End If
         End If
      End If
      'ページおよびページ番号設定
      If ページおよびページ番号設定読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("ページおよびページ番号設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If

      ' 豆図 auto-shapes (Index 1) are stored after the page and page-number block, so they are
      ' searched for only from this point onward.
      ReadObjectInfoByBlock(tmpStartIndex, 1, VerName)
      If emAutoShapeErrorMessage <> String.Empty Then
         If FlagMessage = True Then
            MessageBox.Show(emAutoShapeErrorMessage, "オートシェイプ読み込み", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
         Else
            Return False
         End If
      End If

      '写真縮小拡大設定【000】
      If 写真縮小拡大設定読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("写真縮小拡大設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      '初期入力情報順序設定【000】
      If 初期入力情報順序設定読み込み(tmpStartIndex, TotalKosu) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("初期入力情報順序設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'タイトルコメント位置設定【127】
      If タイトルコメント位置設定読み込み(tmpStartIndex) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("タイトルコメント位置設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      '写真番号除外設定【90B】
      If 写真番号除外設定読み込み(tmpStartIndex, TotalKosu) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("写真番号除外設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      '写真枠拡大設定【90B】
      If 写真枠伸縮設定読み込み(tmpStartIndex, TotalKosu) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("写真枠拡大設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      '付箋設定【90B】
      If 付箋設定読み込み(VerName, tmpStartIndex, TotalKosu) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("付箋設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If

      '写真自動回転設定
      If 写真自動回転設定読み込み(VerName, tmpStartIndex, TotalKosu) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("写真自動回転設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      'ロゴ設定
      '■■■2010.12.28
      If ロゴ設定読み込み(VerName, tmpStartIndex, TotalKosu) = False Then
         If FlagMessage = True Then
            If ShowDialogMessage("ロゴ設定") = False Then
               Return False
            End If
         Else
            Return False
         End If
      End If
      ' Every block either parsed or was accepted with its reset values.
      Return True

   End Function

   '■■■2009.9.14 StartIndexはここでは検索の起点とした後、（ベネフィット部分の始まり位置－２）に再設定される。ベネフィット部分とはディレクトリ方式の区切りを表すヘッダーに続く部分である。
   Private Function GetAutoShapeStartIndex(ByRef StartIndex As Integer, ByVal Index As Integer, ByVal strData As String) As Integer
      ' Same forward header search as GetStartIndex, with the block name built from a main-image
      ' or 豆図 prefix plus strData in parentheses. For example, Index 0 and "矩形" search for
      ' 主画像オートシェイプ(矩形). A match moves StartIndex to the first data line; no match returns -1 and
      ' leaves StartIndex unchanged.
      Dim TotalCount As Integer = m_strXDataArrayList.Count() - 1
      Dim j As Integer
      Dim strIndex As String

      If Index = 0 Then
         strIndex = "主画像オートシェイプ(" & strData & ")"
      Else
         strIndex = "豆図オートシェイプ(" & strData & ")"
      End If

      Try
         Dim i As Integer = StartIndex
         Do
            If GetAlbumData(i) = HeaderMarker.ToString() AndAlso GetAlbumData(i + 1).ToLower() = strIndex.ToLower() Then
               StartIndex = i + 2
               '■■■2009.9.14 j = i + 1から、j = i + 2に変更　(iはヘッダー識別子、(i+1)はヘッダー(項目)の番号を表す。（i+2)はベネフィット（項目内容）の開始位置を表すので、最後に（i+2)に対応する値は(i+1)（ヘッダーの番号)である。
               j = i + 2
               Return j
            End If
            i += 1
         Loop Until i > TotalCount - 1
         Return -1
      Catch
         Return -1
      End Try
   End Function


   ''' <summary>
   ''' Rebuilds the auto-shape collections for one picture kind (0 main image, 1 豆図). The total
   ''' photo-slot count comes first, then the per-slot count of each shape kind, then one header and
   ''' one data record per shape. Because each search moves StartIndex forward, shapes must be
   ''' stored grouped by slot in the kind order used below. Each shape that fails to parse is
   ''' skipped and recorded in emAutoShapeErrorMessage.
   ''' </summary>
   Private Sub ReadObjectInfoByBlock(ByRef StartIndex As Integer, ByVal Index As Integer, ByVal VerName As String)
      Dim Rowkosu As Integer
      Dim k As Integer
      Dim TotalKosu As Integer
      Dim strKosu As Integer
      Dim FlagPicInfoShow As Boolean = False

      ' Reset on every call, so after each of the two calls ReadBlock sees only that call's
      ' errors.
      emAutoShapeErrorMessage = String.Empty
      'エラーの場合、処理中止
      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "全写真欄個数")
      Try
         ' If the header is missing, GetAlbumData(-1) gives "" and Val gives 0, so no slots are
         ' read. For Index 0, ResetAlbumTotalObject still runs with 0.
         TotalKosu = Val(GetAlbumData(strKosu))
      Catch
         Exit Sub
      End Try
      ' Only the main-image pass resets the object arrays. The 豆図 pass adds to what the first pass
      ' set up.
      If Index = 0 Then
         Call cAlbumObjectArray.ResetAlbumTotalObject(TotalKosu)
      End If

      ' Loads the per-slot counts that drive the loops below. It runs before any shape record is
      ' searched for, so the count headers come earlier in the file than the shape records.
      Call SetEachAutoShapeKosu(StartIndex, Index)
      'エラーの場合、次の項目へ
      Dim i As Integer
      ' Slots are numbered from 1. For each slot, every kind is read in turn, each as many times
      ' as its count says.
      For i = 1 To TotalKosu
         Rowkosu = cAlbumObjectArray.RectArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object
            '■■■2008.1.18
            ro = New cRect()
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "矩形")
            Try
               ReadcRectObjectData(strKosu, ro, VerName, True)
               ' Key example: slot 3's second rectangle gives (3 - 1) * 1000 + 2 = "2002". Keys
               ' remain distinct per slot only while a kind has fewer than 1000 shapes in that
               ' slot.
               cAlbumObjectDraw.m_colRect(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "矩形")

            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.BracketsArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object
            '■■■2008.1.18
            ro = New cRect()
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "大括弧")
            Try
               ReadcRectObjectData(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colBrackets(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "大括弧")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.CurlyBraceArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object
            '■■■2008.1.18
            ro = New cRect()
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "中括弧")
            Try
               ReadcRectObjectData(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colCurlyBrace(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "中括弧")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.LeftBracketArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object
            '■■■2008.1.18
            ro = New cRect()
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "矩形")
            Try
               ReadcRectObjectData(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colLeftBracket(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "左大括弧")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.LineArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object
            '■■■2008.1.18
            ro = New cLine()

            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "直線")
            Try
               ReadcLineObjectData(strKosu, ro, VerName, True)

               ' For albums saved by a version that IsVersionNameOver does not place above
               ' ProVer2.11.11, both arrowheads of a plain line are cleared to mm_None.
               If IsVersionNameOver(VerName, "ProVer2.11.11", String.Empty) = False Then
                  '■■■2010.10.7 最新バージョンで作成したアルバムを、以前のバージョンのアルバムとして開くと、直線の矢印が、実線の矢印に変換される処理を組み込む
                  ro.BeginArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_None
                  ro.EndArrowHeadStyle = mArrowObject.EnumArrowHeadStyle.mm_None
               End If

               cAlbumObjectDraw.m_colLine(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "直線")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.ArrowArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object
            '■■■2008.1.18
            ro = New cLine()
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "矢印")
            Try
               ReadcLineObjectData(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colArrow(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "矢印")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.EllipseArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object

            '■■■2008.1.18
            ro = New cEllipse()
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "楕円")
            Try
               ReadcEllipseObjectData(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colEllipse(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "楕円")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.TateTextBoxArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object

            '■■■2008.1.18
            ro = New cTextBox()
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "縦テキストボックス")
            Try
               ReadcTextBoxObjectData(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colTateTextBox(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "縦テキストボックス")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.YokoTextBoxArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object

            '■■■2008.1.18
            ro = New cTextBox()
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "横テキストボックス")
            Try
               ReadcTextBoxObjectData(strKosu, ro, VerName, True)
               ' Only the first horizontal text box flagged PicInfo sets the photo-date style
               ' fields of cAlbumObjectDraw. FlagPicInfoShow keeps later ones from overwriting it,
               ' and the flag is local to this call.
               If ro.PicInfo = True Then
                  If FlagPicInfoShow = False Then
                     '■■■2013.1.7
                     With ro
                        cAlbumObjectDraw.m_SATUEIBIFontNameIndex = .RectFontName
                        cAlbumObjectDraw.m_SATUEIBIFlagFontBold = .RectFontBold
                        cAlbumObjectDraw.m_SATUEIBIFontSizeIndex = retFontListIndex(.RectFontSize)
                        cAlbumObjectDraw.m_SATUEIBIBackColorIndex = .BackColorIndex
                        cAlbumObjectDraw.m_SATUEIBIFontColorIndex = .RectFontColorIndex
                     End With
                     FlagPicInfoShow = True
                  End If
               End If
               cAlbumObjectDraw.m_colYokoTextBox(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "横テキストボックス")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.ClipPicArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object

            '■■■2008.1.18
            ro = New cClipPic()
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "画像")
            Try
               ReadcClipPicObjectData(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colClipPic(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "画像")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.LineBalloonArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object

            '■■■2008.1.18
            ro = New cLineBalloon()
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "線吹き出し")
            Try
               ReadcLineBalloonObjectData(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colLineBalloon(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "線吹き出し")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.PolygonArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object
            '■■■2008.1.18
            ro = New cPolygon
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "多角形")
            Try
               ReadPolygonObjectDataEx(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colPolygon(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "多角形")
            End Try
            ro = Nothing
         Next

         Rowkosu = cAlbumObjectArray.GroupArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object
            '■■■2008.1.18
            ro = New cGroup
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "グループ")
            Try
               ReadcGroupObjectData(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colGroup(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "グループ")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.MeasureArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object
            '■■■2008.1.18
            ro = New cMeasure
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "寸法")
            Try
               ReadcMeasureObjectData(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colMeasure(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "寸法")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.PoleArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object
            '■■■2008.1.18
            ro = New cPole
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "ポール")
            Try
               ReadcPoleObjectData(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colPole(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "ポール")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.LeadArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object
            '■■■2008.1.18
            ro = New cLead
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "傾斜文字")
            Try
               ReadcLeadObjectData(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colLead(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "傾斜文字")
            End Try
            ro = Nothing
         Next
         Rowkosu = cAlbumObjectArray.AddLineArray(Index, i)
         For k = 1 To Rowkosu
            Dim ro As Object
            '■■■2008.1.18

            ro = New cLine
            strKosu = GetAutoShapeStartIndex(StartIndex, Index, "補助線")
            Try
               ReadcAddLineObjectData(strKosu, ro, VerName, True)
               cAlbumObjectDraw.m_colAddLine(Index).Add(CStr((i - 1) * 1000 + k), ro)
            Catch
               Call MakeAutoShapeErrorMessage(i, Index, "補助線")
            End Try
            ro = Nothing
         Next

      Next

   End Sub


   ''' <summary>
   ''' Appends one line naming the page and slot position of a shape that failed to parse, both
   ''' computed from PicNum through cPageAttribute. The first failure also writes a heading that
   ''' differs by Index, so ReadBlock shows a single combined message.
   ''' </summary>
   Private Sub MakeAutoShapeErrorMessage(ByVal PicNum As Integer, ByVal Index As Integer, ByVal strAutoShapeKind As String)
      Dim Page As Integer = cPageAttribute.GetPicPageNum(PicNum)
      Dim PosNo As Integer = cPageAttribute.GetPicPos(PicNum)

      ' The heading is added only when the message is still empty. ReadObjectInfoByBlock empties
      ' it at the start of each pass.
      If emAutoShapeErrorMessage = String.Empty Then
         If Index = 0 Then
            emAutoShapeErrorMessage = "以下の写真欄のオートシェイプが読み込めませんでした。" & Chr(13) & Chr(10) & Chr(13) & Chr(10)
         Else
            emAutoShapeErrorMessage = "以下の豆図のオートシェイプが読み込めませんでした。" & Chr(13) & Chr(10)
         End If
      End If
      ' Example entry: slot 7 on page 2 at position 3 gives "2ページの3番目の写真欄の「矩形」…".
      emAutoShapeErrorMessage &= Page.ToString & "ページの" & PosNo.ToString() & "番目の写真欄の「" & _
         strAutoShapeKind & "」のオートシェイプが読み込めませんでした。" & Chr(13) & Chr(10)
   End Sub
   ''' <summary>
   ''' Reads, for each shape kind, a header named "&lt;kind&gt;個数" followed by Koiki consecutive
   ''' count lines, one per slot 1..Koiki. The kinds are searched in the order listed here, so the
   ''' file must store the count blocks in this order. An exception while reading a kind sets that
   ''' kind's counts to 0 and moves on to the next kind.
   ''' </summary>
   Private Sub SetEachAutoShapeKosu(ByRef StartIndex As Integer, ByVal Index As Integer)
      Dim j As Integer
      Dim strKosu As Integer
      ' Koiki is what GetUbound returns for YokoTextBoxArray with argument 1. The same value
      ' bounds every kind's loop, so all count arrays are assumed to share that dimension.
      Dim Koiki As Integer = cDrawPicture.GetUbound(cAlbumObjectArray.YokoTextBoxArray, 1)


      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "横テキストボックス個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.YokoTextBoxArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next
      Catch
         ' Zeroing the whole kind means no shapes of that kind are read for any slot.
         For j = 1 To Koiki
            cAlbumObjectArray.YokoTextBoxArray(Index, j) = 0
         Next
      End Try


      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "縦テキストボックス個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.TateTextBoxArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next
      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.TateTextBoxArray(Index, j) = 0
         Next
      End Try
      '矢印個数 
      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "矢印個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.ArrowArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next
      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.ArrowArray(Index, j) = 0
         Next
      End Try

      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "楕円個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.EllipseArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next
      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.EllipseArray(Index, j) = 0
         Next
      End Try

      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "矩形個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.RectArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next

      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.RectArray(Index, j) = 0
         Next
      End Try


      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "直線個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.LineArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next

      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.LineArray(Index, j) = 0
         Next
      End Try


      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "大括弧個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.BracketsArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next

      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.BracketsArray(Index, j) = 0
         Next
      End Try


      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "中括弧個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.CurlyBraceArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next

      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.CurlyBraceArray(Index, j) = 0
         Next
      End Try

      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "左大括弧個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.LeftBracketArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next

      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.LeftBracketArray(Index, j) = 0
         Next
      End Try

      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "画像個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.ClipPicArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next

      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.ClipPicArray(Index, j) = 0
         Next
      End Try
      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "線吹き出し個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.LineBalloonArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next

      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.LineBalloonArray(Index, j) = 0
         Next
      End Try

      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "多角形個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.PolygonArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next

      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.PolygonArray(Index, j) = 0
         Next
      End Try
      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "グループ個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.GroupArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next

      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.GroupArray(Index, j) = 0
         Next
      End Try

      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "寸法個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.MeasureArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next

      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.MeasureArray(Index, j) = 0
         Next
      End Try
      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "ポール個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.PoleArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next

      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.PoleArray(Index, j) = 0
         Next
      End Try

      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "傾斜文字個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.LeadArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next

      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.LeadArray(Index, j) = 0
         Next
      End Try

      strKosu = GetAutoShapeStartIndex(StartIndex, Index, "補助線個数")
      Try
         For j = 1 To Koiki
            cAlbumObjectArray.AddLineArray(Index, j) = Val(GetAlbumData(strKosu))
            strKosu += 1
         Next

      Catch
         For j = 1 To Koiki
            cAlbumObjectArray.AddLineArray(Index, j) = 0
         Next
      End Try

   End Sub

   Private Sub Defaultページ番号設定()
      Dim FlagSelected As Integer

      ' Copies the page-number settings for the currently selected paper from the per-paper table
      ' read by ページ番号構造体設定読み込み into the live page-number settings.
      FlagSelected = m_FlagSelectedPaper
      m_FlagShowNumber = tmNumberInfomation(FlagSelected).tmFlagShowNumber       'ﾄﾞﾗｲﾌﾞ
      m_FlagTBSelect = tmNumberInfomation(FlagSelected).tmFlagTBSelect           'ﾄﾞﾗｲﾌﾞ
      m_FlagPosition = tmNumberInfomation(FlagSelected).tmFlagPosition           'ﾄﾞﾗｲﾌﾞ
      m_TBSpace = tmNumberInfomation(FlagSelected).tmTBSpace                     'ﾄﾞﾗｲﾌﾞ
      m_NumFontName = tmNumberInfomation(FlagSelected).tmNumFontName             'ﾄﾞﾗｲﾌﾞ
      m_NumFontSize = tmNumberInfomation(FlagSelected).tmNumFontSize             'ﾄﾞﾗｲﾌﾞ
   End Sub
   Private Sub Default初期入力設定()
      Dim TopLmt As Integer   '現在の最上段タブのインデックス

      Dim Page As Integer     '現在の表示シートNo.
      Dim nFlag As Integer

      TopLmt = m_SelectedTabNum         '現在の最上段タブのインデックス
      Page = m_SelectedPicSheetNum            '現在の表示シートNo.
      nFlag = m_FlagSelectedPaper
      ' The style entry for the current tab, sheet and paper is set to 3 by 1 before the remaining
      ' fields are copied into the live initial-input settings.
      tmStyle(TopLmt, Page, nFlag).tmTatenum = 3         'ドライブ
      tmStyle(TopLmt, Page, nFlag).tmYokonum = 1         'ドライブ
      m_FlagKeisenShow = tmStyle(TopLmt, Page, nFlag).tmKeisenShow           'ドライブ
      m_FlagYohakuShow = tmStyle(TopLmt, Page, nFlag).tmYohakuShow           'ドライブ
      '7 タイトルの処理
      m_TitleShowOneSelect = tmStyle(TopLmt, Page, nFlag).tmTitleShowSelect  'ドライブ
      '8 コメントの処理
      m_CommentShowMultiSelect = tmStyle(TopLmt, Page, nFlag).tmCommentShowSelect   'ドライブ
      '9 ファイル名
      m_FileExtention = tmStyle(TopLmt, Page, nFlag).tmFileExtention         'ドライブ
      '10 撮影日
      m_PictureDateFormat = tmStyle(TopLmt, Page, nFlag).tmPictureDateFormat 'ドライブ
      m_FlagDatePrefix = tmStyle(TopLmt, Page, nFlag).tmFlagDatePrefix       'ドライブ
      m_strDatePrefix = tmStyle(TopLmt, Page, nFlag).tmstrDatePrefix         'ドライブ
      '11 写真番号
      m_strPicNumFormatLeft = tmStyle(TopLmt, Page, nFlag).tmstrPicNumFormatLeft     'ドライブ
      m_strPicNumFormatRight = tmStyle(TopLmt, Page, nFlag).tmstrPicNumFormatRight     'ドライブ
      m_PicStartNum = tmStyle(TopLmt, Page, nFlag).tmPicStartNum 'ドライブ
      m_PicNumFormat = tmStyle(TopLmt, Page, nFlag).tmPicNumFormat       'ドライブ
   End Sub

   '以前読み込んだ画面情報を初期化する
   Private Function 画面設定読み込み(ByRef StartIndex As Integer, ByRef TotalKosu As Integer) As Boolean
      StartIndex = 0
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "画面設定")
      Try
         ' Seven values in a fixed order, one per line. CBool on a missing or non-Boolean line
         ' throws, which fails the whole load.
         FlagTYArray = CBool(GetAlbumData(TmpIndex))
         TmpIndex += 1
         '■■■2007.7.4
         m_MaxPicNum = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         m_SelectedTabNum = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         LastPicNum = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         m_TotalpageNum = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         '■■■2005.12.21
         m_FlagPaperSize = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         ' Example: in a 500-line file, a photo count of 800 or a page count of 600 returns False,
         ' and ReadBlock stops before ReDim runs with that size.
         TotalKosu = Val(GetAlbumData(TmpIndex))          '■■■2014.4.11
         '写真・ページごとに少なくとも１行のデータがあるので、行数を超える個数は読み込まない
         If TotalKosu > m_strXDataArrayList.Count OrElse m_TotalpageNum > m_strXDataArrayList.Count Then
            Return False
         End If

         Return True
      Catch
         Return False
      End Try

   End Function
   '写真名
   Private Function 写真名読み込み(ByRef StartIndex As Integer, ByVal TotalKosu As Integer) As Boolean
      ' Each photo name is one terminator-ended text, read for photos 1..TotalKosu. Every call
      ' moves TmpIndex past that text's terminator.
      Dim tmp As Integer
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "写真名")
      Try
         For tmp = 1 To TotalKosu
            PicArray(tmp) = mFileOpenNew.ChangeRichTextFormat(GetstrTextFromTwoWay(TmpIndex, True))
         Next
         Return True
      Catch
         Return False
      End Try

   End Function
   'タイトル
   Private Function タイトル読み込み(ByRef StartIndex As Integer, ByVal TotalKosu As Integer) As Boolean
      Dim tmp As Integer
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "タイトル")
      Try
         For tmp = 1 To TotalKosu
            ' Plain title texts. タイトル部分書式読み込み may replace them with the plain text of their RTF
            ' versions.
            TitleArray(tmp) = GetstrTextFromTwoWay(TmpIndex, True)
         Next
         Return True
      Catch
         Return False
      End Try

   End Function
   'タイトル部分書式
   Private Function タイトル部分書式読み込み(ByRef StartIndex As Integer, ByVal TotalKosu As Integer) As Boolean
      ' Reads one RTF text per photo. A non-empty one is loaded into a RichTextBoxEx, and its
      ' plain text overwrites the title from the plain block, so this block must be read after
      ' タイトル読み込み. Empty RTF leaves the plain title untouched.
      Dim tmp As Integer
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "タイトル部分書式")
      Dim TMPre As New RichTextBoxEx
      Try
         For tmp = 1 To TotalKosu
            RTFTitleArray(tmp) = GetstrTextFromTwoWay(TmpIndex, True)
            ' The RichTextBoxEx is disposed on both the success and the failure path.
            If RTFTitleArray(tmp) <> String.Empty Then
               TMPre.Rtf = RTFTitleArray(tmp)
               TitleArray(tmp) = TMPre.Text
            End If
         Next
         TMPre.Dispose()
         TMPre = Nothing
         Return True
      Catch
         If TMPre IsNot Nothing Then
            TMPre.Dispose()
            TMPre = Nothing
         End If
         Return False
      End Try

   End Function
   'コメント
   Private Function コメント読み込み(ByRef StartIndex As Integer, ByVal TotalKosu As Integer) As Boolean
      Dim tmp As Integer
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "コメント")
      Try
         For tmp = 1 To TotalKosu
            CommentArray(tmp) = GetstrTextFromTwoWay(TmpIndex, True)
         Next
         Return True
      Catch
         Return False
      End Try

   End Function
   'コメント部分書式
   Private Function コメント部分書式読み込み(ByRef StartIndex As Integer, ByVal TotalKosu As Integer) As Boolean
      ' Same pattern as the title format block: a non-empty RTF comment replaces the plain comment
      ' read just before.
      Dim tmp As Integer
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "コメント部分書式")
      Dim TMPre As New RichTextBoxEx
      Try
         For tmp = 1 To TotalKosu
            RTFCommentArray(tmp) = GetstrTextFromTwoWay(TmpIndex, True)
            If RTFCommentArray(tmp) <> String.Empty Then
               TMPre.Rtf = RTFCommentArray(tmp)
               CommentArray(tmp) = TMPre.Text
            End If
         Next
         TMPre.Dispose()
         TMPre = Nothing
         Return True
      Catch
         If TMPre IsNot Nothing Then
            TMPre.Dispose()
            TMPre = Nothing
         End If
         Return False
      End Try

   End Function
   'ヘッダ
   Private Function ヘッダ読み込み(ByRef StartIndex As Integer) As Boolean
      Dim tmp As Integer
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "ヘッダ")
      Try
         ' Headers are per page, 1..m_TotalpageNum, using the page count from the screen-setting
         ' block rather than the photo count.
         For tmp = 1 To m_TotalpageNum
            HeaderArray(tmp) = GetstrTextFromTwoWay(TmpIndex, True)
         Next
         Return True
      Catch
         Return False
      End Try

   End Function
   'ヘッダ部分書式
   Private Function ヘッダ部分書式読み込み(ByRef StartIndex As Integer) As Boolean
      ' Same as the other format blocks, per page: non-empty header RTF overwrites the plain
      ' header text.
      Dim tmp As Integer
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "ヘッダ部分書式")
      Dim TMPre As New RichTextBoxEx
      Try
         For tmp = 1 To m_TotalpageNum
            RTFHeaderArray(tmp) = GetstrTextFromTwoWay(TmpIndex, True)
            If RTFHeaderArray(tmp) <> String.Empty Then
               TMPre.Rtf = RTFHeaderArray(tmp)
               HeaderArray(tmp) = TMPre.Text
            End If
         Next
         TMPre.Dispose()
         TMPre = Nothing
         Return True
      Catch
         If TMPre IsNot Nothing Then
            TMPre.Dispose()
            TMPre = Nothing
         End If
         Return False
      End Try

   End Function
   'フッタ
   Private Function フッタ読み込み(ByRef StartIndex As Integer) As Boolean
      Dim tmp As Integer
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "フッタ")
      Try
         For tmp = 1 To m_TotalpageNum
            FooterArray(tmp) = GetstrTextFromTwoWay(TmpIndex, True)
         Next
         Return True
      Catch
         Return False
      End Try

   End Function
   'フッタ部分書式
   Private Function フッタ部分書式読み込み(ByRef StartIndex As Integer) As Boolean
      ' Same pattern for footers: non-empty RTF overwrites the plain footer read by フッタ読み込み.
      Dim tmp As Integer
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "フッタ部分書式")
      Dim TMPre As New RichTextBoxEx
      Try
         For tmp = 1 To m_TotalpageNum
            RTFFooterArray(tmp) = GetstrTextFromTwoWay(TmpIndex, True)
            If RTFFooterArray(tmp) <> String.Empty Then
               TMPre.Rtf = RTFFooterArray(tmp)
               FooterArray(tmp) = TMPre.Text
            End If
         Next
         TMPre.Dispose()
         TMPre = Nothing
         Return True
      Catch
         If TMPre IsNot Nothing Then
            TMPre.Dispose()
            TMPre = Nothing
         End If
         Return False
      End Try

   End Function
   'ページ設定
   Private Function ページ設定読み込み(ByRef StartIndex As Integer) As Boolean
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "ページ設定")
      Try
         m_SelectedPicSheetNum = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         m_FlagSelectedPaper = Val(GetAlbumData(TmpIndex))
         Return True
      Catch
         ' Fallback is sheet 1 and paper 0, and the block still reports failure so ReadBlock can
         ' ask the user.
         m_SelectedPicSheetNum = 1
         m_FlagSelectedPaper = 0
         Return False
      End Try
   End Function
   '余白
   Private Function 余白読み込み(ByRef StartIndex As Integer, ByVal tmpIndex As Integer) As Boolean
      Dim tmp As Integer
      ' Four groups of tmpIndex + 1 values, stored back to back in the order left, right, top,
      ' bottom.
      Dim DataIndex As Integer = GetStartIndex(StartIndex, "余白")
      Try
         For tmp = 0 To tmpIndex
            Lmargin(tmp) = Val(GetAlbumData(DataIndex + tmp))
         Next
         ' Example with tmpIndex = 3: left margins are at DataIndex..+3 and right margins at
         ' +4..+7; top then starts at +8 and bottom at +12.
         DataIndex += (tmpIndex + 1)
         For tmp = 0 To tmpIndex
            Rmargin(tmp) = Val(GetAlbumData(DataIndex + tmp))
         Next
         DataIndex += (tmpIndex + 1)
         For tmp = 0 To tmpIndex
            Umargin(tmp) = Val(GetAlbumData(DataIndex + tmp))
         Next
         DataIndex += (tmpIndex + 1)
         For tmp = 0 To tmpIndex
            Dmargin(tmp) = Val(GetAlbumData(DataIndex + tmp))
         Next
         Return True
      Catch
         ' On failure, every entry gets the same fixed margins: 25 left, 12 right, 15 top and 12
         ' bottom.
         For tmp = 0 To tmpIndex
            Lmargin(tmp) = 25
         Next
         For tmp = 0 To tmpIndex
            Rmargin(tmp) = 12
         Next
         For tmp = 0 To tmpIndex
            Umargin(tmp) = 15
         Next
         For tmp = 0 To tmpIndex
            Dmargin(tmp) = 12
         Next
         Return False
      End Try

   End Function

   Private Function ページ番号構造体設定読み込み(ByRef StartIndex As Integer, ByVal tmpIndex As Integer) As Boolean
      Dim tmp As Integer
      ' Seven field groups of tmpIndex + 1 entries each, stored field by field rather than entry
      ' by entry. The offset advances by tmpIndex + 1 after each group.
      Dim DataIndex As Integer = GetStartIndex(StartIndex, "ページ番号構造体設定")
      Try
         For tmp = 0 To tmpIndex
            tmNumberInfomation(tmp).tmFlagShowNumber = CType(GetAlbumData(DataIndex + tmp), Boolean)
         Next
         DataIndex += (tmpIndex + 1)
         For tmp = 0 To tmpIndex
            tmNumberInfomation(tmp).tmFlagTBSelect = CType(GetAlbumData(DataIndex + tmp), Boolean)
         Next
         DataIndex += (tmpIndex + 1)
         For tmp = 0 To tmpIndex
            tmNumberInfomation(tmp).tmFlagPosition = Val(GetAlbumData(DataIndex + tmp))
         Next
         DataIndex += (tmpIndex + 1)
         For tmp = 0 To tmpIndex
            tmNumberInfomation(tmp).tmTBSpace = CType(Val(GetAlbumData(DataIndex + tmp)), Single)
         Next
         DataIndex += (tmpIndex + 1)
         For tmp = 0 To tmpIndex
            tmNumberInfomation(tmp).tmLRSpace = Val(GetAlbumData(DataIndex + tmp))
         Next
         DataIndex += (tmpIndex + 1)
         For tmp = 0 To tmpIndex
            tmNumberInfomation(tmp).tmNumFontName = Val(GetAlbumData(DataIndex + tmp))
         Next
         DataIndex += (tmpIndex + 1)
         For tmp = 0 To tmpIndex
            tmNumberInfomation(tmp).tmNumFontSize = Val(GetAlbumData(DataIndex + tmp))
         Next
         Return True
      Catch
         Dim n As Integer = 0
         tmNumberInfomation(n).tmFlagShowNumber = False                  'ドライブ
         tmNumberInfomation(n).tmFlagTBSelect = True                     'ドライブ
         tmNumberInfomation(n).tmFlagPosition = 3   'ドライブ
         tmNumberInfomation(n).tmTBSpace = 10         'ドライブ
         tmNumberInfomation(n).tmLRSpace = 0          'ドライブ
         tmNumberInfomation(n).tmNumFontName = 0      'ドライブ
         tmNumberInfomation(n).tmNumFontSize = 10     'ドライブ
         ' Only entry 0 receives the fallback values directly; entries 1..tmpIndex are then
         ' assigned from entry 0.
         For tmp = 1 To tmpIndex
            tmNumberInfomation(tmp) = tmNumberInfomation(0)
         Next
         Return False
      End Try

   End Function

   'ページ基準設定
   Private Function ページ基準設定読み込み(ByRef StartIndex As Integer) As Boolean
      ' A single Boolean line. Any unparsable value fails the block and leaves OptWH as it was.
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "ページ基準設定")
      Try
         OptWH = CType(GetAlbumData(TmpIndex), Boolean)
         Return True
      Catch
         Return False
      End Try

   End Function
   '罫線余白設定
   Private Function 罫線余白設定読み込み(ByRef StartIndex As Integer) As Boolean
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "罫線余白設定")
      Try
         ' Two consecutive Boolean lines. If the second fails, the first has already been
         ' assigned.
         m_FlagKeisenShow = CType(GetAlbumData(TmpIndex), Boolean)
         m_FlagYohakuShow = CType(GetAlbumData(TmpIndex + 1), Boolean)
         Return True
      Catch
         Return False
      End Try

   End Function
   '初期入力設定
   Private Function 初期入力設定読み込み(ByRef StartIndex As Integer, ByVal VerName As String) As Boolean
      ' Four fixed values, then two texts (left and right number formats), then three values, then
      ' the date-prefix text. After each text, TmpIndex is already past its terminator, which is
      ' why the values that follow are read from offset 0 again.
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "初期入力設定")
      Try
         '7 タイトルの処理
         m_TitleShowOneSelect = Val(GetAlbumData(TmpIndex))
         '8 コメントの処理
         m_CommentShowMultiSelect = Val(GetAlbumData(TmpIndex + 1))
         '9 ファイル名
         m_FileExtention = Val(GetAlbumData(TmpIndex + 2))
         m_PicNumFormat = Val(GetAlbumData(TmpIndex + 3))
         TmpIndex += 4
         '■■■2006.5.26
         m_strPicNumFormatLeft = mFileOpenNew.ChangeRichTextFormat(GetstrTextFromTwoWay(TmpIndex, True))
         m_strPicNumFormatRight = mFileOpenNew.ChangeRichTextFormat(GetstrTextFromTwoWay(TmpIndex, True))
         '10 撮影日
         m_PicStartNum = Val(GetAlbumData(TmpIndex))
         m_PictureDateFormat = Val(GetAlbumData(TmpIndex + 1))
         m_FlagDatePrefix = CType(GetAlbumData(TmpIndex + 2), Boolean)
         TmpIndex += 3
         '■■■2006.5.26
         m_strDatePrefix = mFileOpenNew.ChangeRichTextFormat(GetstrTextFromTwoWay(TmpIndex, True))
         '■■■2009.4.25 番号開始位置････を追加
         If VerName.ToLower() >= "ProVer3.01.15".ToLower() Then
            ' The version comparisons lowercase both sides and compare as strings. Only newer
            ' files have this extra line, so TmpIndex advances only when it is read.
            m_StartNumKind = Val(GetAlbumData(TmpIndex))
            TmpIndex += 1
         End If
         '■■■2010.4.22 
         '■■■ ﾁｪｯｸﾎﾞｯｸｽの追加時にバージョン名のチェックを追加するか否か
         '■■■ ●●データの場合で、すでにｶｽﾀﾑ定義されているﾀｲﾄﾙに端数処理のﾁｪｯｸを追加する方法
         '■■■  ・・全てのデータの版名をproVer3.00.24とし、新しいﾁｪｯｸﾎﾞｯｸｽ用のデータは無いことにする。
         '■■■  ・・一度保存すればその時に最新のバージョンに変換される
         If VerName.ToLower() >= "ProVer4.00.09".ToLower() Then
            ' Files before ProVer4.00.09 lack this flag and get False.
            m_FlagTitleShowRoundNumber = CType(GetAlbumData(TmpIndex), Boolean)
            TmpIndex += 1
         Else
            m_FlagTitleShowRoundNumber = False
         End If
         ' The alphabet fields have their own Try, so a bad value there sets the defaults below
         ' but still lets the block succeed.
         Try
            If VerName.ToLower() >= "ProVer4.00.11".ToLower() Then
               m_FlagAttatchAlphabet = CType(GetAlbumData(TmpIndex), Boolean)
               TmpIndex += 1
               m_strAttatchingAlpabet = GetAlbumData(TmpIndex)
               TmpIndex += 1
               m_FlagAttatchAlphabetLowerCase = CType(GetAlbumData(TmpIndex), Boolean)
               TmpIndex += 1
               m_FlagRoundNumberCircleOrEllipse = CType(GetAlbumData(TmpIndex), Boolean)
               TmpIndex += 1
            Else
               m_FlagAttatchAlphabet = False
               m_strAttatchingAlpabet = String.Empty
               m_FlagAttatchAlphabetLowerCase = False
               m_FlagRoundNumberCircleOrEllipse = True
            End If
         Catch
            m_FlagAttatchAlphabet = False
            m_strAttatchingAlpabet = String.Empty
            m_FlagAttatchAlphabetLowerCase = False
            m_FlagRoundNumberCircleOrEllipse = True
         End Try
         Return True
      Catch
         Return False
      End Try

   End Function
   'ページ番号設定
   Private Function ページ番号設定読み込み(ByRef StartIndex As Integer) As Boolean
      ' Seven consecutive values for the live page-number settings, read with no version gating.
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "ページ番号設定")
      Try
         '本登録
         m_FlagShowNumber = CType(GetAlbumData(TmpIndex), Boolean)      'ドライブ
         m_FlagTBSelect = CType(GetAlbumData(TmpIndex + 1), Boolean)    'ドライブ
         m_FlagPosition = Val(GetAlbumData(TmpIndex + 2))               'ドライブ
         m_TBSpace = CType(Val(GetAlbumData(TmpIndex + 3)), Single)     'ドライブ
         m_LRSpace = Val(GetAlbumData(TmpIndex + 4))                    'ドライブ
         m_NumFontName = Val(GetAlbumData(TmpIndex + 5))                'ドライブ
         m_NumFontSize = Val(GetAlbumData(TmpIndex + 6))                'ドライブ
         Return True
      Catch
         Return False
      End Try

   End Function
   '単語登録設定
   Private Function 単語登録設定読み込み(ByRef StartIndex As Integer) As Boolean
      Dim tmp As Integer
      Dim tmp2 As Integer
      Dim TmpIndex As Integer

      ' The current tab values and word table are saved before reading, so a failed read can
      ' restore them instead of leaving a half-read table.
      Dim fTab As Integer = m_RegWordTabTC
      Dim fTab2 As Integer = m_RegWordTabHF
      Dim m_RegWordEnd As Integer = GetUbound(RegWordArray, 0)

      ' The snapshot array has the same bounds as RegWordArray, and rows 1..m_RegWordEnd of
      ' columns 0..2 are copied into it.
      Dim strDataArray(,) As String = New String(GetUbound(RegWordArray, 0), GetUbound(RegWordArray, 1)) {}

      For tmp2 = 0 To 2
         For tmp = 0 To m_RegWordEnd - 1
            strDataArray(tmp + 1, tmp2) = RegWordArray(tmp + 1, tmp2)
         Next
      Next

      TmpIndex = GetStartIndex(StartIndex, "単語登録設定")
      Try
         m_RegWordTabTC = Val(GetAlbumData(TmpIndex))
         m_RegWordTabHF = Val(GetAlbumData(TmpIndex + 1))
         TmpIndex += 2
         ' The texts are stored column by column: every row of column 0, then column 1, then
         ' column 2. Each is one terminator-ended text.
         For tmp2 = 0 To 2
            For tmp = 0 To m_RegWordEnd - 1
               RegWordArray(tmp + 1, tmp2) = mFileOpenNew.ChangeRichTextFormat(GetstrTextFromTwoWay(TmpIndex, True))
            Next
         Next
         Return True
      Catch
         '■■■2005.11.1
         m_RegWordTabTC = fTab
         ' Restores the pre-read tab values and words, so a failed block leaves the table as it
         ' was before this group.
         m_RegWordTabHF = fTab2
         For tmp2 = 0 To 2
            For tmp = 0 To m_RegWordEnd - 1
               RegWordArray(tmp + 1, tmp2) = strDataArray(tmp + 1, tmp2)
            Next
         Next
         Return False
      End Try

   End Function

   'グループ名印刷設定
   '■■■2013.9.1 バージョンチェックの追加してミス修正 旧、印刷方法（アルバム、表紙、グループ表題）は省略不可で保存されている「ProVer2.08.07.dat」VS 印刷方法を省略できるように修正したが保存始まった「ProVer2.07.44.dat」この矛盾を解消するにはバージョンチェックを追加する必要がある
   Private Function グループ名印刷設定読み込み(ByRef StartIndex As Integer) As Boolean
      ' Four Boolean print flags followed by nine format values at fixed offsets. On failure,
      ' GroupTitleDataSetting resets the format record.
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "グループ名印刷設定")
      Try
         '印刷方法（アルバム）
         m_FlagPageFolder = CType(GetAlbumData(TmpIndex), Boolean)
         '印刷方法（単一穴）
         m_FlagPageRoll = CType(GetAlbumData(TmpIndex + 1), Boolean)
         '印刷方法（表紙）
         m_FlagShowCover = CType(GetAlbumData(TmpIndex + 2), Boolean)
         '印刷方法（グループタイトル）
         m_FlagShowGroupTitle = CType(GetAlbumData(TmpIndex + 3), Boolean)
         TmpIndex += 4
         '罫線の太さ 
         m_GroupTitleFormatSetting.GroupTitleOuterLineIndex = Val(GetAlbumData(TmpIndex))
         '罫線の太さの（太さ）
         m_GroupTitleFormatSetting.GroupTitleOuterLineBoldIndex = Val(GetAlbumData(TmpIndex + 1))
         'フォントの種類
         m_GroupTitleFormatSetting.GroupTitleFontNameIndex = Val(GetAlbumData(TmpIndex + 2))
         'フォントのサイズ
         m_GroupTitleFormatSetting.GroupTitleFontSizeIndex = Val(GetAlbumData(TmpIndex + 3))
         'フォント名(太さ)
         m_GroupTitleFormatSetting.GroupTitleFontBoldIndex = Val(GetAlbumData(TmpIndex + 4))
         'タイトルフォント(アンダーライン)
         m_GroupTitleFormatSetting.GroupTitleUnderLineIndex = Val(GetAlbumData(TmpIndex + 5))
         '表題位置
         m_GroupTitleFormatSetting.GroupTitleAlignHIndex = Val(GetAlbumData(TmpIndex + 6))
         '上下位置
         m_GroupTitleFormatSetting.GroupTitleAlignVIndex = Val(GetAlbumData(TmpIndex + 7))
         '印刷方向
         m_GroupTitleFormatSetting.FlagGroupTilePrintOrientation = Val(GetAlbumData(TmpIndex + 8))

         Return True
      Catch
         '■■■2016.2.24
         Call GroupTitleDataSetting(m_GroupTitleFormatSetting)
         Return False
      End Try
   End Function

   '表紙設定
   Private Function 表紙設定読み込み(ByVal VerName As String, ByRef StartIndex As Integer) As Boolean
      Dim tmp As Integer
      ' The layout is a title index, 10 Boolean show flags, a counted list of title candidates, a
      ' counted list of item candidates, 10 item indices, 10 contents and 19 format values. Counts
      ' larger than the line total throw into the Catch, where CoverDataSetting resets the cover
      ' settings.
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "表紙設定")
      Try
         CoverTitleIndex = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         For tmp = 0 To 9
            FlagCoverShowCheck(tmp) = CType(GetAlbumData(TmpIndex + tmp), Boolean)
         Next
         TmpIndex += 10
         Dim UB As Integer
         UB = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         ' Each list needs at least one line per entry, so a count above the line total cannot be
         ' valid.
         If UB > m_strXDataArrayList.Count Then
            Throw New ArgumentOutOfRangeException("UB")
         End If
         ' ReDim (UB - 1) gives UB entries. For example, UB = 3 gives indices 0..2, and UB = 0
         ' gives an empty array, so the loop below reads nothing.
         If UB >= 0 Then
            ReDim CoverTitleCandidates(UB - 1)
         End If
         For tmp = 0 To UBound(CoverTitleCandidates)
            CoverTitleCandidates(tmp) = mFileOpenNew.ChangeRichTextFormat(GetstrTextFromTwoWay(TmpIndex, True))
         Next
         UB = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         If UB > m_strXDataArrayList.Count Then
            Throw New ArgumentOutOfRangeException("UB")
         End If
         If UB >= 0 Then
            ReDim CoverItemCandidates(UB - 1)
         End If
         For tmp = 0 To UBound(CoverItemCandidates)
            CoverItemCandidates(tmp) = mFileOpenNew.ChangeRichTextFormat(GetstrTextFromTwoWay(TmpIndex, True))
         Next
         For tmp = 0 To 9
            CoverItemIndex(tmp) = Val(GetAlbumData(TmpIndex + tmp))
         Next
         TmpIndex += 10
         '■■■2009.3.11
         If VerName.ToLower() >= "ProVer2.05.14".ToLower() Then
            ' From ProVer2.05.14 onward, the 10 contents are terminator-ended texts, and TmpIndex
            ' moves with each text read.
            For tmp = 0 To 9
               CoverContents(tmp) = mFileOpenNew.ChangeRichTextFormat(GetstrTextFromTwoWay(TmpIndex, True))
            Next
         Else
            ' Older files store each content as a single line, so the offset is advanced by 10
            ' explicitly.
            For tmp = 0 To 9
               CoverContents(tmp) = GetAlbumData(TmpIndex + tmp)
            Next
            TmpIndex += 10
         End If
         '罫線の太さ
         CoverOuterLineIndex = Val(GetAlbumData(TmpIndex))
         '罫線の太さ（太さ）
         CoverOuterLineBoldIndex = Val(GetAlbumData(TmpIndex + 1))
         'フォントの種類
         CoverTitleFontNameIndex = Val(GetAlbumData(TmpIndex + 2))
         'フォントのサイズ
         CoverTitleFontSizeIndex = Val(GetAlbumData(TmpIndex + 3))
         'フォントのサイズ(太さ)
         CoverTitleFontBoldIndex = Val(GetAlbumData(TmpIndex + 4))
         'タイトルフォント(アンダーライン)
         CoverTitleUnderLineIndex = Val(GetAlbumData(TmpIndex + 5))
         'フォントの種類
         CoverItemFontNameIndex = Val(GetAlbumData(TmpIndex + 6))
         'フォントのサイズ
         CoverItemFontSizeIndex = Val(GetAlbumData(TmpIndex + 7))
         'フォントのサイズ(太さ)
         CoverItemFontBoldIndex = Val(GetAlbumData(TmpIndex + 8))
         '罫線と項目 (ラインと項目の関係)
         CoverItemAlignIndex = Val(GetAlbumData(TmpIndex + 9))
         '罫線と項目 (幅)
         CoverItemWidthIndex = Val(GetAlbumData(TmpIndex + 10))
         'フォントのサイズ(アンダーライン)
         CoverItemUnderLineIndex = Val(GetAlbumData(TmpIndex + 11))
         'フォントの種類
         CoverContentsFontNameIndex = Val(GetAlbumData(TmpIndex + 12))
         'フォントのサイズ
         CoverContentsFontSizeIndex = Val(GetAlbumData(TmpIndex + 13))
         'フォントのサイズ(太さ)
         CoverContentsFontBoldIndex = Val(GetAlbumData(TmpIndex + 14))
         '罫線と内容 (文字の整列)
         CoverContentsAlignIndex = Val(GetAlbumData(TmpIndex + 15))
         '罫線と内容 (幅)
         CoverContentsWidthIndex = Val(GetAlbumData(TmpIndex + 16))
         'フォントのサイズ(アンダーライン)
         CoverContentsUnderLineIndex = Val(GetAlbumData(TmpIndex + 17))
         '■■■2006.4.12
         FlagCoverPrintOrientation = Val(GetAlbumData(TmpIndex + 18))


         ' Runs only after all 19 format values are read; the Catch path uses CoverDataSetting
         ' instead.
         Call CheckCoverVar()

         Return True
      Catch
         Call CoverDataSetting()
         Return False
      End Try

   End Function
   'レイアウト設定
   Private Function レイアウト設定読み込み(ByRef StartIndex As Integer) As Boolean
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "レイアウト設定")
      Try
         ' The line holds the LayoutPage value as text, and Enum.Parse accepts either the member
         ' name or its number. Anything else falls back to Single_DoublePage.
         LayoutType = [Enum].Parse(GetType(cPublicVar.LayoutPage), GetAlbumData(TmpIndex))
         Return True
      Catch
         LayoutType = cPublicVar.LayoutPage.Single_DoublePage
         Return False
      End Try

   End Function
   'レイアウト情報設定
   Private Function レイアウト情報設定読み込み(ByRef StartIndex As Integer) As Boolean
      Dim tmp As Integer
      '■■■2008.1.11
      'ﾌﾟﾚｰﾝｽﾞ別ビューのページ数読込不可対応
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "レイアウト情報設定")
      Try
         ' Entries 0..m_TotalpageNum, which is one more than the page count, with three values
         ' each.
         ReDim tmPageInfo(m_TotalpageNum)
         For tmp = 0 To m_TotalpageNum
            With tmPageInfo(tmp)
               .tmLayoutStyle = Val(GetAlbumData(TmpIndex))
               .tmSelectedPicSheetNum = Val(GetAlbumData(TmpIndex + 1))
               .tmFlagSelectedPaper = Val(GetAlbumData(TmpIndex + 2))
            End With
            TmpIndex += 3
         Next

         '■■■2015.1.7
         Try
            ' An unreadable step-by-step flag defaults to True without failing the block.
            m_FlagStepByStepInput = CType(GetAlbumData(TmpIndex), Boolean)
         Catch ex As Exception
            m_FlagStepByStepInput = True
         End Try
         Return True
      Catch
         Return False
      End Try

   End Function
   '豆図設定
   Private Function 豆図設定読み込み(ByRef StartIndex As Integer, ByVal TotalKosu As Integer) As Boolean
      ' The max count, then TotalKosu texts, then TotalKosu Boolean show flags, then TotalKosu
      ' sizes. The two single-line groups are addressed by offset and then skipped over as a
      ' whole.
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "豆図設定")
      Dim tmp As Integer
      Try
         m_MaxMamezuNum = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1

         For tmp = 1 To TotalKosu
            MamezuPicArray(tmp) = mFileOpenNew.ChangeRichTextFormat(GetstrTextFromTwoWay(TmpIndex, True))
         Next

         For tmp = 1 To TotalKosu
            ' Photo tmp is at TmpIndex + tmp - 1. For example, with TmpIndex = 200, photo 1 is at
            ' 200 and photo 5 at 204.
            MamezuShowArray(tmp) = CType(GetAlbumData(TmpIndex + tmp - 1), Boolean)
         Next
         TmpIndex += TotalKosu

         For tmp = 1 To TotalKosu
            MamezuSizeArray(tmp) = Val(GetAlbumData(TmpIndex + tmp - 1))
         Next
         TmpIndex += TotalKosu

         Return True
      Catch
         Return False
      End Try

   End Function
   '撮影日設定
   '■■■2009.9.14
   Private Function 撮影日設定読み込み(ByRef StartIndex As Integer, ByVal VerName As String) As Boolean
      ' Eight consecutive values, then extra lines only for newer versions. These two comparisons
      ' use VerName as it stands, without lowercasing.
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "撮影日設定")
      Try
         '「撮影日」と「題名」の関係
         m_OptPicInfoIndex = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         '下記は上記により選択された挿入場所
         m_OptInsertTargetIndex = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         'パラメータ 
         m_SATUEIBIFormatIndex = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         'プレフィックスチェック
         m_CheckPrefixIndex = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         'プレフィックステキスト
         m_strPrefix = GetAlbumData(TmpIndex)
         TmpIndex += 1
         '整列
         m_SATUEIBIArrangeIndex = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         '例
         m_strFormat = GetAlbumData(TmpIndex)
         TmpIndex += 1
         '透過度
         m_AlphaBlend = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         '■■■2016.6.16
         If VerName >= "ProVer3.00.26" Then
            ' CheckAlphaBlendPercent runs right after the percentage is read, and only for files
            ' that contain it.
            m_AlphaBlendPercent = CType(GetAlbumData(TmpIndex), Single)
            TmpIndex += 1
            Call CheckAlphaBlendPercent()
         End If
         '接尾字チェック
         If VerName >= "ProVer4.00.07" Then
            m_CheckSuffixIndex = Val(GetAlbumData(TmpIndex))
            TmpIndex += 1
         End If
         Return True
      Catch
         ' Fallback values for all photo-date settings, including the prefix text 撮影日 and the
         ' left-down arrangement.
         m_OptPicInfoIndex = 0 'ドライブ
         '■■■2009.9.14
         m_OptInsertTargetIndex = 0
         m_SATUEIBIFormatIndex = 0
         m_CheckPrefixIndex = 1
         m_CheckSuffixIndex = 0
         m_strPrefix = "撮影日"
         m_SATUEIBIArrangeIndex = cAlbumObjectDraw.SATUEIBIArrange.MM_LeftDown
         m_strFormat = String.Empty  '■■■2009.9.14
         m_AlphaBlend = 0 'ドライブ
         Return False
      End Try

   End Function

   'ユーザー定義用紙設定
   '■■■2005.12.21
   Private Function ユーザー定義用紙設定読み込み(ByRef StartIndex As Integer) As Boolean
      Dim TmpIndex As Integer
      Dim sDeviceName1 As String
      Dim sDeviceName2 As String
      Try
         ' Five lines: paper name, two sizes and two printer names.
         If m_FlagPaperSize = 4 Then
            TmpIndex = GetStartIndex(StartIndex, "ユーザー定義用紙設定")
            m_UserPaperName = GetAlbumData(TmpIndex)
            TmpIndex += 1
            mUserTate = Val(GetAlbumData(TmpIndex))
            TmpIndex += 1
            mUserYoko = Val(GetAlbumData(TmpIndex))
            TmpIndex += 1
            sDeviceName1 = GetAlbumData(TmpIndex)
            TmpIndex += 1
            sDeviceName2 = GetAlbumData(TmpIndex)
            TmpIndex += 1

            ' A saved printer name is applied only if IsPrinterValid accepts it. An invalid first
            ' name keeps the current PrinterDeviceName, while an invalid second name clears the
            ' user-paper printer.
            If IsPrinterValid(sDeviceName1) = True Then
               PrinterDeviceName = sDeviceName1
            End If
            If IsPrinterValid(sDeviceName2) = True Then
               UserPaperPrinterDeviceName = sDeviceName2
            Else
               UserPaperPrinterDeviceName = String.Empty
            End If

            m_DefaultUserPaperName = m_UserPaperName
         Else
            UserPaperPrinterDeviceName = String.Empty
            m_UserPaperName = String.Empty
            m_DefaultUserPaperName = String.Empty
         End If


         Return True
      Catch
         Return False
      End Try

   End Function

   'ページおよびページ番号設定
   Private Function ページおよびページ番号設定読み込み(ByRef StartIndex As Integer) As Boolean
      ' Three consecutive values. On failure, the number format falls back to "#" and the start
      ' number to 1.
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "ページおよびページ番号設定")
      Try
         'ページ番号設定　コメント折り返し設定
         m_FlagCommentAlign = CType(GetAlbumData(TmpIndex), Boolean)
         'ページ番号基本設定 
         m_PageNumFormat = GetAlbumData(TmpIndex + 1)
         '開始番号 
         m_PageStartNum = Val(GetAlbumData(TmpIndex + 2))
         Return True
      Catch
         '■■■2007.5.31
         m_PageNumFormat = "#"
         m_PageStartNum = 1
         Return False
      End Try

   End Function

   Private Function レイアウト構造体設定読み込み(ByVal VerName As String, ByRef StartIndex As Integer) As Boolean
      ' The block body is parsed by SetLayoutSettingData from TmpIndex. If that throws, the layout
      ' settings are reloaded through ReadLayoutSettingInitialFile instead.
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "レイアウト構造体設定")
      Try
         Call SetLayoutSettingData(VerName, TmpIndex, True)

         Return True
      Catch
         Call ReadLayoutSettingInitialFile()
         Return False
      End Try
   End Function

   '写真縮小拡大設定【000】
   Private Function 写真縮小拡大設定読み込み(ByRef StartIndex As Integer) As Boolean
      ' A count followed by that many triples: size rate, horizontal alignment, vertical
      ' alignment.
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "写真縮小拡大設定")
      Dim tmp As Integer
      Try
         Dim UB As Integer
         UB = Val(GetAlbumData(TmpIndex))
         TmpIndex += 1
         For tmp = 1 To UB
            m_PicSizeRates(tmp) = Val(GetAlbumData(TmpIndex))
            m_PicAlignH(tmp) = Val(GetAlbumData(TmpIndex + 1))
            m_PicAlignV(tmp) = Val(GetAlbumData(TmpIndex + 2))
            TmpIndex += 3
         Next
         Return True
      Catch
         Return False
      End Try
   End Function
   '初期入力情報順序設定【000】
   Private Function 初期入力情報順序設定読み込み(ByRef StartIndex As Integer, ByVal TotalKosu As Integer) As Boolean
      '■■■2012.10.18 旧データに対応
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "初期入力情報順序設定")
      Try
         Dim i As Integer
         ' One value per order slot from 0 to the bound GetUbound gives, each cast to
         ' EnumShowSelectOrder and then checked by CheckShowSelectOrder. Failure restores the
         ' initial order.
         For i = 0 To GetUbound(m_ShowSelectOrder, 0)
            m_ShowSelectOrder(i) = CType(Val(GetAlbumData(TmpIndex)), EnumShowSelectOrder)
            TmpIndex += 1
         Next
         Call CheckShowSelectOrder()
         Return True
      Catch
         Call SetInitialShowSelectOrder()
         Return False
      End Try
   End Function
   'タイトルコメント位置設定【127】
   Private Function タイトルコメント位置設定読み込み(ByRef StartIndex As Integer) As Boolean
      ' A single Boolean line for whether titles and comments are alternated.
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "タイトルコメント位置設定")
      Try
         m_FlagTCAlternated = CType(GetAlbumData(TmpIndex), Boolean)
         Return True
      Catch
         Return False
      End Try
   End Function
   '写真番号除外設定【90B】
   Private Function 写真番号除外設定読み込み(ByRef StartIndex As Integer, ByVal TotalKosu As Integer) As Boolean
      ' One Boolean line per photo, 1..TotalKosu.
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "写真番号除外設定")
      Dim i As Integer
      Try
         For i = 1 To TotalKosu
            m_AlbumPicInfo(i).FlagExcludePicNum = CType(GetAlbumData(TmpIndex), Boolean)
            TmpIndex += 1
         Next
         Return True
      Catch
         Return False
      End Try
   End Function
   '写真枠伸縮設定【90B】
   Private Function 写真枠伸縮設定読み込み(ByRef StartIndex As Integer, ByVal TotalKosu As Integer) As Boolean
      ' Same one-line-per-photo layout as the exclusion block, setting FlagPicStretch.
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "写真枠伸縮設定")
      Dim i As Integer
      Try
         For i = 1 To TotalKosu
            m_AlbumPicInfo(i).FlagPicStretch = CType(GetAlbumData(TmpIndex), Boolean)
            TmpIndex += 1
         Next
         Return True
      Catch
         Return False
      End Try
   End Function

   '付箋設定
   '■■■2010.10.11
   Private Function 付箋設定読み込み(ByVal VerName As String, ByRef StartIndex As Integer, ByVal TotalKosu As Integer) As Boolean
      Dim TmpIndex As Integer = GetStartIndex(StartIndex, "付箋設定")
      Dim i As Integer
      Try
         ' ReadTagIndexInfo parses the block starting at TmpIndex. On failure, tag data is cleared
         ' for each photo within m_AlbumPicInfo's bound and the index style gets fixed defaults.
         Call ReadTagIndexInfo(VerName, TmpIndex, TotalKosu, True)

         Return True
      Catch
         '付箋および索引初期化
         For i = 1 To TotalKosu
            ' Photos beyond the array bound are skipped.
            If GetUbound(m_AlbumPicInfo, 0) >= i Then
               With m_AlbumPicInfo(i)
                  .tmpTagIndexInfo.tmpFlagIndexShow = False
                  .tmpTagIndexInfo.tmpFlagTagShow = False
                  .tmpTagIndexInfo.tmpTagMessage = String.Empty
                  .tmpTagIndexInfo.tmpIndexString = String.Empty
               End With
            End If
         Next
         m_IndexSize = EnumIndexSize.MM_Standard
         m_IndexContents = EnumIndexContents.MM_Page
         m_IndexFontName = 2
         m_IndexFontBold = False
         m_IndexFontSize = 12
         m_IndexFontColorIndex = 0
         Return False
      End Try
   End Function
   '写真自動回転設定設定【○○】
   Private Function 写真自動回転設定読み込み(ByVal VerName As String, ByRef StartIndex As Integer, ByVal TotalKosu As Integer) As Boolean
      ' Files whose version IsVersionNameOver does not place above ProVer2.11.50 have no such
      ' block. They succeed without any search, so StartIndex stays where it was.
      Dim TmpIndex As Integer
      '■■■2010.10.11
      If IsVersionNameOver(VerName, "ProVer2.11.50", String.Empty) = True Then
         TmpIndex = GetStartIndex(StartIndex, "写真自動回転設定")
         Try
            m_FlagPicAutoRotation = CType(GetAlbumData(TmpIndex), Boolean)
            TmpIndex += 1
            Return True
         Catch
            Return False
         End Try
      Else
         ' No block to read for this version, so the existing value is kept.
         Return True
      End If
   End Function

   'ロゴ設定
   '■■■2010.12.28
   Private Function ロゴ設定読み込み(ByVal VerName As String, ByRef StartIndex As Integer, ByVal TotalKosu As Integer) As Boolean
      Dim TmpIndex As Integer
      '■■■2010.10.11
      If IsVersionNameOver(VerName, "ProVer3.01.10", String.Empty) = True Then
         TmpIndex = GetStartIndex(StartIndex, "ロゴ設定")
         Try
            ' Header and footer logo file names come first. Files above ProVer4.00.18 also store
            ' the cover logo kind and width, the frame kind and the frame file name.
            ' OpenVersionTwelfthFile later checks these names against files in the logo and frame
            ' folders.
            With m_HeaderFooterLogoInfo
               .HeaderLogoInfo.strFileName = GetAlbumData(TmpIndex)
               TmpIndex += 1
               .FooterLogoInfo.strFileName = GetAlbumData(TmpIndex)
               TmpIndex += 1
            End With
            '■■■2011.1.8
            If IsVersionNameOver(VerName, "ProVer4.00.18", String.Empty) = True Then
               '表紙ロゴ種別
               m_CoverLogoKind = Val(GetAlbumData(TmpIndex))
               TmpIndex += 1
               '表紙ロゴ幅
               m_CoverLogoWidth = Val(GetAlbumData(TmpIndex))
               TmpIndex += 1
               '飾り枠種別
               m_CoverFrameKind = Val(GetAlbumData(TmpIndex))
               TmpIndex += 1
               '飾り枠ファイル名
               m_DecorativeFrameFileName = GetAlbumData(TmpIndex)
               TmpIndex += 1
            End If
            Return True
         Catch
            Return False
         End Try
      Else
         ' Older files have no logo block, so the current logo settings are kept.
         Return True
      End If
   End Function

End Module
