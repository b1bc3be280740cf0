Imports IxvoRia.cPublicVar

''' <summary>
''' Loads the photo-sheet layout settings from a settings file into shared layout variables such as
''' the margin arrays, tmNumberInfomation and the tmStyle(page, style, sheet) table, then calls
''' cDrawPicture.PublicVarInput once loading succeeds. Current files go through
''' StreamReadLayoutSettingFile, which opens a Shift_JIS text file, takes its first line as the
''' version name and passes the open reader to ReadLayout for positional, one-value-per-line
''' parsing. Older files arrive as a VB file number already positioned after the version name, and
''' the numbered InitialFile wrappers send them to ReadOldLayoutSettingFile, which reads delimited
''' fields with Input and skips the groups that the version checks say are absent. In both paths the
''' version name must be read before anything else, because it decides how many values follow and
''' which sections exist. CoverItemInsertLogo is separate: it edits a cover item candidate list and
''' its index list in place.
''' </summary>
Module mSettingFileReadAndWrite

    ''' <summary>
    ''' Inserts the company-logo label at slot 1 of the candidate list and renumbers the index list
    ''' to match. Both arrays are changed in place through ByRef, and nothing happens when
    ''' IsVersionNameOver returns True for ProVer4.00.18.
    ''' </summary>
    Public Sub CoverItemInsertLogo(ByVal VerName As String, ByRef tmpCoverItemCandidates() As String, ByRef tmpCoverItemIndex() As Integer)
        '1Pro4.00.18のバージョンのデータだったら処理終了
        If IsVersionNameOver(VerName, "ProVer4.00.18", String.Empty) = True Then Exit Sub

        ' Slot 1 already holding the logo label means the insert has been done, so repeating the
        ' call never adds a second copy.
        If tmpCoverItemCandidates(1) = "社名ロゴマーク" Then Exit Sub

        '要素を１つ増やす
        If (cDrawPicture.GetUbound(tmpCoverItemCandidates, 0) + 1) < 50 Then
            '配列の再定義
            ReDim Preserve tmpCoverItemCandidates(cDrawPicture.GetUbound(tmpCoverItemCandidates, 0) + 1)
            ' Copies run from the top down so each entry moves before its slot is overwritten.
            ' With an upper bound of 9 grown to 10, entry 9 goes to 10 first and entry 1 goes to 2
            ' last, which leaves slot 1 free.
            For n As Integer = cDrawPicture.GetUbound(tmpCoverItemCandidates, 0) - 1 To 1 Step -1
                ' Because the array has already grown, the loop starts one below the new upper
                ' bound, and its first copy fills the newly created slot.
                tmpCoverItemCandidates(n + 1) = tmpCoverItemCandidates(n)
            Next
        Else
            '要素は増やせないから最後の要素を２番目に移動する
            For n As Integer = cDrawPicture.GetUbound(tmpCoverItemCandidates, 0) - 1 To 1 Step -1
                ' The array is not grown here, so the same top-down shift overwrites the last
                ' entry with the one before it. With an upper bound of 49, entry 48 is copied over
                ' entry 49, and the old value in slot 49 is lost.
                tmpCoverItemCandidates(n + 1) = tmpCoverItemCandidates(n)
            Next
        End If
        ' After either shift, slot 1 still holds a copy of the old entry 1, which now also sits at
        ' slot 2. Writing the label here completes the insert without losing that entry.
        tmpCoverItemCandidates(1) = "社名ロゴマーク"

        '配列要素をひとつずらした分、上で [社名ロゴマーク] としたので順序を合わせるために番号を調整
        For n As Integer = 0 To cDrawPicture.GetUbound(tmpCoverItemIndex, 0)
            '1以上の場合だけ処理
            If tmpCoverItemIndex(n) >= 1 Then
                '再定義後の要素数よりも大きかったら変更しない
                If (tmpCoverItemIndex(n) + 1) <= cDrawPicture.GetUbound(tmpCoverItemCandidates, 0) Then
                    ' Each index still pointing at an entry that moved is raised by one to follow
                    ' it. With an upper bound of 10, an index of 3 becomes 4, an index of 0 stays
                    ' because slot 0 never moves, and an index of 10 stays because 11 is past the
                    ' bound. No index ends up pointing at the new logo slot, because any index of
                    ' 1 becomes 2.
                    tmpCoverItemIndex(n) += 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns False on any exception while opening or reading. Globals assigned before the failure
    ''' keep their new values, and PublicVarInput is not called then.
    ''' </summary>
    Public Function StreamReadLayoutSettingFile(ByVal strPath As String) As Boolean
        ' Starting as Nothing lets the Catch block tell whether the reader was opened before the
        ' failure.
        Dim f As IO.StreamReader = Nothing

        Try
            ' The file is decoded as Shift_JIS. Its first line is the version name that decides
            ' which trailing sections ReadLayout reads.
            f = New IO.StreamReader(strPath, System.Text.Encoding.GetEncoding("shift_jis"))

            Dim tmpVersionName As String

            ' The reader now sits on the second line, which is where ReadLayout expects to begin.
            tmpVersionName = f.ReadLine

            ' ReadLayout reads from the reader's current position, so it must run after the
            ' version line has been consumed and before the reader is closed.
            Call ReadLayout(tmpVersionName, f)

            '基本設定を取得
            Call cDrawPicture.PublicVarInput()

            ' The reader is closed only after PublicVarInput has run, so an exception there also
            ' reaches the Catch block, which closes the reader and returns False.
            f.Close()
            f = Nothing

            Return True

        Catch

            ' The check covers a failure inside the StreamReader constructor, such as a missing
            ' file, where there is nothing to close.
            If Not f Is Nothing Then
                f.Close()
                f = Nothing
            End If

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Reads every field in the exact order the file was written, one value per line with no keys.
    ''' Adding, removing or reordering a ReadLine shifts all later fields. Trailing sections depend
    ''' on the version check on VerName; logo, tmPTV and tmTCV get defaults when it fails.
    ''' </summary>
    Public Sub ReadLayout(ByVal VerName As String, ByVal sr As IO.StreamReader)

        'スタイル設定
        Dim i As Integer
        ' The loop counters follow the array indexes: i is the page (0 to 3), k is the sheet (0 to
        ' 9) and j is the style (0 to 5).
        Dim j As Integer
        Dim k As Integer

        With sr

            ' The value is kept only in this local variable and never used.
            Dim strLayoutName As String

            ' The old layout name is read only to advance past its line; it is not stored.
            strLayoutName = .ReadLine()                                     'レイアウト名（旧）

            FlagTYArray = .ReadLine()                                       '同型チェック配列
            ' Val returns 0 for text that does not start with a number, so a malformed numeric
            ' line becomes 0 instead of raising an error.
            m_FlagPaperSize = Val(.ReadLine)                                'A3チェック
            TYFlag = Val(.ReadLine)                                         'タテヨコチェック
            m_FlagSelectedPaper = Val(.ReadLine)                            '選択されたチェックボタン
            m_SelectedPicSheetNum = Val(.ReadLine)                          '選択されているコンボ
            m_SelectedTabNum = Val(.ReadLine)                               '選択されているタブ

            ' Each margin side is stored as ten consecutive lines, with all left margins before
            ' any right margin.
            For i = 0 To 9                                                  '余白
                Lmargin(i) = Val(.ReadLine)
            Next
            For i = 0 To 9
                Rmargin(i) = Val(.ReadLine)
            Next
            For i = 0 To 9
                Umargin(i) = Val(.ReadLine)
            Next
            For i = 0 To 9
                Dmargin(i) = Val(.ReadLine)
            Next

            '通し番号
            For i = 0 To 9
                tmNumberInfomation(i).tmFlagShowNumber = .ReadLine
            Next
            For i = 0 To 9
                tmNumberInfomation(i).tmFlagTBSelect = .ReadLine
            Next
            For i = 0 To 9
                tmNumberInfomation(i).tmFlagPosition = Val(.ReadLine)
            Next
            For i = 0 To 9
                tmNumberInfomation(i).tmTBSpace = Val(.ReadLine)
            Next
            For i = 0 To 9
                tmNumberInfomation(i).tmLRSpace = Val(.ReadLine)
            Next
            For i = 0 To 9
                ' Font names pass through Val like the numeric fields, so what is stored is the
                ' number at the start of the line.
                tmNumberInfomation(i).tmNumFontName = Val(.ReadLine)
            Next
            For i = 0 To 9
                tmNumberInfomation(i).tmNumFontSize = Val(.ReadLine)
            Next

            'スタイル内容
            For i = 0 To 3                                                  'ページ数=4
                ' File order differs from array order. For each page i and sheet k, one field
                ' block is written for all six styles j before the next field block. Per (i, k)
                ' this is 498 lines (6 names, 6×22 style values, 6×5, 6×4, 6, then five blocks of
                ' 6×10), or 19,920 lines for all 40 pairs.
                For k = 0 To 9                                              '写真台紙数=10
                    ' The array is indexed (page, style, sheet), while the loops nest page, then
                    ' sheet, then style. Keep that nesting so the line order matches the file.
                    For j = 0 To 5                                          'スタイル数=6
                        'レイアウト名
                        tmLayoutName(i, j, k) = .ReadLine
                    Next
                    For j = 0 To 5                                          'スタイル数=6
                        'スタイル設定
                        tmStyle(i, j, k).tmTatenum = Val(.ReadLine)
                        tmStyle(i, j, k).tmYokonum = Val(.ReadLine)
                        tmStyle(i, j, k).tmHeadH = Val(.ReadLine)
                        tmStyle(i, j, k).tmFootH = Val(.ReadLine)
                        tmStyle(i, j, k).tmTitleH = Val(.ReadLine)
                        tmStyle(i, j, k).tmCommentH = Val(.ReadLine)
                        tmStyle(i, j, k).tmHPV = Val(.ReadLine)
                        tmStyle(i, j, k).tmFPV = Val(.ReadLine)
                        tmStyle(i, j, k).tmPPV = Val(.ReadLine)
                        tmStyle(i, j, k).tmPPH = Val(.ReadLine)
                        tmStyle(i, j, k).tmPCV = Val(.ReadLine)
                        tmStyle(i, j, k).tmPCH = Val(.ReadLine)
                        tmStyle(i, j, k).tmnRatio = Val(.ReadLine)
                        tmStyle(i, j, k).tmPhotoMin = Val(.ReadLine)
                        tmStyle(i, j, k).tmCommentMinW = Val(.ReadLine)
                        tmStyle(i, j, k).tmCommentMaxW = Val(.ReadLine)

                        ' These six flags take the line text directly, without Val, so their
                        ' conversion depends on the type of each field.
                        tmStyle(i, j, k).tmFlagTitle = .ReadLine
                        tmStyle(i, j, k).tmFlagComment = .ReadLine
                        tmStyle(i, j, k).tmFlagHeader = .ReadLine
                        tmStyle(i, j, k).tmFlagFooter = .ReadLine
                        tmStyle(i, j, k).tmYohakuShow = .ReadLine
                        tmStyle(i, j, k).tmKeisenShow = .ReadLine
                    Next
                    For j = 0 To 5
                        tmStyle(i, j, k).tmPicFont.tmFontName = Val(.ReadLine)
                        tmStyle(i, j, k).tmPicFont.tmFontSize = Val(.ReadLine)
                        tmStyle(i, j, k).tmPicFont.tmStyle1 = Val(.ReadLine)
                        tmStyle(i, j, k).tmPicFont.tmStyle2 = Val(.ReadLine)
                        tmStyle(i, j, k).tmPicFont.tmStyleColor = Val(.ReadLine)
                    Next
                    For j = 0 To 5
                        tmStyle(i, j, k).tmMamezuFont.tmStyle1 = Val(.ReadLine)
                        tmStyle(i, j, k).tmMamezuFont.tmStyle2 = Val(.ReadLine)
                        tmStyle(i, j, k).tmMamezuFont.tmStyleColor = Val(.ReadLine)
                        tmStyle(i, j, k).tmMamezuFont.tmAlignH = Val(.ReadLine)
                    Next
                    For j = 0 To 5
                        tmStyle(i, j, k).tmMamezuShow = .ReadLine
                    Next
                    For j = 0 To 5
                        tmStyle(i, j, k).tmTitleFont.tmFontName = Val(.ReadLine)
                        tmStyle(i, j, k).tmTitleFont.tmFontBold = .ReadLine
                        tmStyle(i, j, k).tmTitleFont.tmFontSize = Val(.ReadLine)
                        tmStyle(i, j, k).tmTitleFont.tmFontColor = Val(.ReadLine)
                        tmStyle(i, j, k).tmTitleFont.tmAlignH = Val(.ReadLine)
                        tmStyle(i, j, k).tmTitleFont.tmAlignV = Val(.ReadLine)
                        tmStyle(i, j, k).tmTitleFont.tmULine = .ReadLine
                        tmStyle(i, j, k).tmTitleFont.tmStyle1 = Val(.ReadLine)
                        tmStyle(i, j, k).tmTitleFont.tmStyle2 = Val(.ReadLine)
                        tmStyle(i, j, k).tmTitleFont.tmStyleColor = Val(.ReadLine)
                    Next
                    For j = 0 To 5
                        tmStyle(i, j, k).tmCommentFont.tmFontName = Val(.ReadLine)
                        tmStyle(i, j, k).tmCommentFont.tmFontBold = .ReadLine
                        tmStyle(i, j, k).tmCommentFont.tmFontSize = Val(.ReadLine)
                        tmStyle(i, j, k).tmCommentFont.tmFontColor = Val(.ReadLine)
                        tmStyle(i, j, k).tmCommentFont.tmAlignH = Val(.ReadLine)
                        tmStyle(i, j, k).tmCommentFont.tmAlignV = Val(.ReadLine)
                        tmStyle(i, j, k).tmCommentFont.tmULine = .ReadLine
                        tmStyle(i, j, k).tmCommentFont.tmStyle1 = Val(.ReadLine)
                        tmStyle(i, j, k).tmCommentFont.tmStyle2 = Val(.ReadLine)
                        tmStyle(i, j, k).tmCommentFont.tmStyleColor = Val(.ReadLine)
                    Next
                    For j = 0 To 5
                        tmStyle(i, j, k).tmHeaderFont.tmFontName = Val(.ReadLine)
                        tmStyle(i, j, k).tmHeaderFont.tmFontBold = .ReadLine
                        tmStyle(i, j, k).tmHeaderFont.tmFontSize = Val(.ReadLine)
                        tmStyle(i, j, k).tmHeaderFont.tmFontColor = Val(.ReadLine)
                        tmStyle(i, j, k).tmHeaderFont.tmAlignH = Val(.ReadLine)
                        tmStyle(i, j, k).tmHeaderFont.tmAlignV = Val(.ReadLine)
                        tmStyle(i, j, k).tmHeaderFont.tmULine = .ReadLine
                        tmStyle(i, j, k).tmHeaderFont.tmStyle1 = Val(.ReadLine)
                        tmStyle(i, j, k).tmHeaderFont.tmStyle2 = Val(.ReadLine)
                        tmStyle(i, j, k).tmHeaderFont.tmStyleColor = Val(.ReadLine)
                    Next
                    For j = 0 To 5
                        tmStyle(i, j, k).tmFooterFont.tmFontName = Val(.ReadLine)
                        tmStyle(i, j, k).tmFooterFont.tmFontBold = .ReadLine
                        tmStyle(i, j, k).tmFooterFont.tmFontSize = Val(.ReadLine)
                        tmStyle(i, j, k).tmFooterFont.tmFontColor = Val(.ReadLine)
                        tmStyle(i, j, k).tmFooterFont.tmAlignH = Val(.ReadLine)
                        tmStyle(i, j, k).tmFooterFont.tmAlignV = Val(.ReadLine)
                        tmStyle(i, j, k).tmFooterFont.tmULine = .ReadLine
                        tmStyle(i, j, k).tmFooterFont.tmStyle1 = Val(.ReadLine)
                        tmStyle(i, j, k).tmFooterFont.tmStyle2 = Val(.ReadLine)
                        tmStyle(i, j, k).tmFooterFont.tmStyleColor = Val(.ReadLine)
                    Next
                    For j = 0 To 5
                        tmStyle(i, j, k).tmTitleShowSelect = Val(.ReadLine)
                        tmStyle(i, j, k).tmCommentShowSelect = Val(.ReadLine)
                        tmStyle(i, j, k).tmFileExtention = Val(.ReadLine)
                        tmStyle(i, j, k).tmPictureDateFormat = Val(.ReadLine)
                        ' CBool raises on text that is not a boolean. This block has no local Try,
                        ' so the exception ends ReadLayout and StreamReadLayoutSettingFile returns
                        ' False.
                        tmStyle(i, j, k).tmFlagDatePrefix = CBool(.ReadLine())
                        ' ReadLine returns Nothing once the stream is exhausted. CStr passes that
                        ' through, so a short file can leave these strings as Nothing.
                        tmStyle(i, j, k).tmstrDatePrefix = CStr(.ReadLine())
                        tmStyle(i, j, k).tmstrPicNumFormatLeft = CStr(.ReadLine())
                        tmStyle(i, j, k).tmstrPicNumFormatRight = CStr(.ReadLine())
                        tmStyle(i, j, k).tmPicStartNum = Val(.ReadLine)
                        tmStyle(i, j, k).tmPicNumFormat = Val(.ReadLine)
                    Next
                Next
            Next

            'ユーザー定義の用紙のパラメータ
            m_UserPaperName = .ReadLine
            ' The user paper name and two dimensions follow directly after the full style block.
            mUserTate = Val(.ReadLine)
            ' Nothing guards these three reads, so a failure here ends ReadLayout and the caller
            ' returns False.
            mUserYoko = Val(.ReadLine)

            'ノードスタイル（罫線端）
            Try
                ' Each trailing section sits in its own Try with an empty Catch. A failure keeps
                ' the values read so far, leaves the rest unchanged, and the next section is still
                ' attempted.
                For i = 0 To 3
                    For k = 0 To 9
                        For j = 0 To 5
                            ' This section, like each later full-table section, is 240 lines (4
                            ' pages × 10 sheets × 6 styles), in the same page, sheet, style order
                            ' as the main block.
                            tmStyle(i, j, k).tmKeisenStyle2 = Val(.ReadLine)
                        Next
                    Next
                Next
            Catch ex As Exception
            End Try

            Try
                For i = 0 To 3
                    For k = 0 To 9
                        For j = 0 To 5
                            ' The line is assigned without CBool or Val, so its conversion follows
                            ' the type of tmTitleAutoSize.
                            tmStyle(i, j, k).tmTitleAutoSize = .ReadLine
                        Next
                    Next
                Next
            Catch ex As Exception
            End Try

            'ロゴ情報の追加
            Try
                ' Files where this check fails have no logo lines, so defaults are built instead.
                ' Logo heights copy the header and footer heights, both logos are hidden, the
                ' header logo is left-aligned and the footer logo right-aligned, and both are
                ' vertically centered.
                If IsVersionNameOver(VerName, "ProVer3.01.12", String.Empty) = True Then '1Pro3.01.12のバージョンのデータだったら処理
                    ' Each style takes eight lines, four for the header logo and then four for the
                    ' footer logo, which is 1,920 lines for the whole table.
                    For i = 0 To 3
                        For k = 0 To 9
                            For j = 0 To 5
                                tmStyle(i, j, k).tmHeaderLogoinfo.LogoHeight = Val(.ReadLine)
                                tmStyle(i, j, k).tmHeaderLogoinfo.FlagShow = .ReadLine
                                tmStyle(i, j, k).tmHeaderLogoinfo.AlignH = Val(.ReadLine)
                                tmStyle(i, j, k).tmHeaderLogoinfo.AlignV = Val(.ReadLine)
                                tmStyle(i, j, k).tmFooterLogoinfo.LogoHeight = Val(.ReadLine)
                                tmStyle(i, j, k).tmFooterLogoinfo.FlagShow = .ReadLine
                                tmStyle(i, j, k).tmFooterLogoinfo.AlignH = Val(.ReadLine)
                                tmStyle(i, j, k).tmFooterLogoinfo.AlignV = Val(.ReadLine)
                            Next
                        Next
                    Next
                Else
                    For i = 0 To 3
                        For k = 0 To 9
                            For j = 0 To 5
                                ' The defaults copy values read in the main block, so that block
                                ' must come first. A style with tmHeadH of 12 and tmFootH of 8
                                ' gets logo heights of 12 and 8.
                                tmStyle(i, j, k).tmHeaderLogoinfo.LogoHeight = tmStyle(i, j, k).tmHeadH
                                tmStyle(i, j, k).tmHeaderLogoinfo.FlagShow = False
                                tmStyle(i, j, k).tmHeaderLogoinfo.AlignH = nAlignH.mm_hLeft
                                tmStyle(i, j, k).tmHeaderLogoinfo.AlignV = nAlignV.mm_vCenter
                                tmStyle(i, j, k).tmFooterLogoinfo.LogoHeight = tmStyle(i, j, k).tmFootH
                                tmStyle(i, j, k).tmFooterLogoinfo.FlagShow = False
                                tmStyle(i, j, k).tmFooterLogoinfo.AlignH = nAlignH.mm_hRight
                                tmStyle(i, j, k).tmFooterLogoinfo.AlignV = nAlignV.mm_vCenter
                            Next
                        Next
                    Next
                End If
            Catch ex As Exception
            End Try

            ' On files where the check fails, or when a read in either block throws, every tmPTV
            ' or tmTCV is set to 1 instead, replacing any values already read.
            If IsVersionNameOver(VerName, "ProVer3.04.23", String.Empty) = True Then
                ' When the check passes, tmPTV takes 240 lines and then tmTCV takes the next 240.
                ' The two are guarded separately, so a failure in tmPTV does not stop the tmTCV
                ' read.
                Try
                    '縦配置基準情報の追加
                    For i = 0 To 3
                        For k = 0 To 9
                            For j = 0 To 5
                                tmStyle(i, j, k).tmPTV = Val(.ReadLine)
                            Next
                        Next
                    Next
                Catch ex As Exception
                    '縦配置基準情報の追加
                    For i = 0 To 3
                        For k = 0 To 9
                            For j = 0 To 5
                                ' Because this runs for the whole table, entries read successfully
                                ' before the failure are overwritten with 1 as well.
                                tmStyle(i, j, k).tmPTV = 1
                            Next
                        Next
                    Next
                End Try

                Try
                    '縦位置補正情報の追加
                    For i = 0 To 3
                        For k = 0 To 9
                            For j = 0 To 5
                                tmStyle(i, j, k).tmTCV = Val(.ReadLine)
                            Next
                        Next
                    Next
                Catch ex As Exception
                    '縦位置補正情報の追加
                    For i = 0 To 3
                        For k = 0 To 9
                            For j = 0 To 5
                                ' If the tmPTV read stopped partway, this section starts from the
                                ' stream position where it stopped, not at a section boundary.
                                tmStyle(i, j, k).tmTCV = 1              'デフォルトだと真
                            Next
                        Next
                    Next
                End Try
            Else
                '縦配置基準情報の追加
                For i = 0 To 3
                    For k = 0 To 9
                        For j = 0 To 5
                            ' Older files have no lines for these fields, so no read happens and
                            ' the stream position is unchanged.
                            tmStyle(i, j, k).tmPTV = 1
                        Next
                    Next
                Next
                '縦位置補正情報の追加
                For i = 0 To 3
                    For k = 0 To 9
                        For j = 0 To 5
                            tmStyle(i, j, k).tmTCV = 1              'デフォルトだと真
                        Next
                    Next
                Next
            End If

            ' The outer Try also swallows an exception thrown by IsVersionNameOver itself, not
            ' only by the reads.
            Try
                ' When the check fails, these flags are not assigned here and keep whatever values
                ' they already held.
                If IsVersionNameOver(VerName, "ProVer4.00.10", String.Empty) = True Then
                    Try
                        '各種設定の初期値の追加（１Pro4.00.10）
                        For i = 0 To 3
                            For k = 0 To 9
                                For j = 0 To 5
                                    ' CBool raises on any line that is not a boolean. The inner
                                    ' Catch then keeps the entries already set and leaves the rest
                                    ' unchanged.
                                    tmStyle(i, j, k).tmFlagTitleShowRoundNumber = CBool(.ReadLine)
                                Next
                            Next
                        Next
                    Catch ex As Exception

                    End Try
                End If
            Catch ex As Exception

            End Try

            Try
                ' This section follows the previous one without a gap. If that one stopped early,
                ' these reads start at whatever line it left.
                If IsVersionNameOver(VerName, "ProVer4.00.11", String.Empty) = True Then
                    Try
                        '各種設定の初期値の追加（１Pro4.00.11）
                        For i = 0 To 3
                            For k = 0 To 9
                                For j = 0 To 5
                                    ' Four lines per style are read together per (i, k, j), unlike
                                    ' the field-grouped main block.
                                    tmStyle(i, j, k).tmFlagAttatchAlphabet = CBool(.ReadLine)
                                    ' In each group of four lines, the second is taken as text and
                                    ' the other three must convert to Boolean.
                                    tmStyle(i, j, k).tmstrAttatchingAlpabet = CStr(.ReadLine)
                                    tmStyle(i, j, k).tmFlagAttatchAlphabetLowerCase = CBool(.ReadLine)
                                    tmStyle(i, j, k).tmFlagRoundNumberCircleOrEllipse = CBool(.ReadLine)
                                Next
                            Next
                        Next
                    Catch ex As Exception

                    End Try
                End If
            Catch ex As Exception

            End Try


        End With
    End Sub

    ''' <summary>
    ''' 旧版（ProVer3.01.04 より前）の RayoutSettings.ini の読み込み（cDrawPicture.ReadLayoutSettingInitialFile
    ''' がバージョンで選ぶ）。FileOpen でバージョン名まで読んだ intFileNo の続きを読み、成否にかかわらず閉じる。
    ''' </summary>
    Public Function FirstReadLayoutSettingInitialFile(ByVal intFileNo As Integer, ByVal VerName As String) As Boolean
        ' The caller has opened the file with FileOpen and read the version name. Each wrapper
        ' hands over the same file number, and the file is closed before control returns.
        Return ReadOldLayoutSettingFile(intFileNo, VerName)
    End Function
    ''' <summary>
    ''' This wrapper forwards the same way as the one above, so which name a caller uses does not
    ''' change how the file is read.
    ''' </summary>
    Public Function SecondReadLayoutSettingInitialFile(ByVal intFileNo As Integer, ByVal VerName As String) As Boolean
        Return ReadOldLayoutSettingFile(intFileNo, VerName)
    End Function
    Public Function ThirdReadLayoutSettingInitialFile(ByVal intFileNo As Integer, ByVal VerName As String) As Boolean
        Return ReadOldLayoutSettingFile(intFileNo, VerName)
    End Function
    Public Function FifthReadLayoutSettingInitialFile(ByVal intFileNo As Integer, ByVal VerName As String) As Boolean
        Return ReadOldLayoutSettingFile(intFileNo, VerName)
    End Function
    Public Function SixthReadLayoutSettingInitialFile(ByVal intFileNo As Integer, ByVal VerName As String) As Boolean
        Return ReadOldLayoutSettingFile(intFileNo, VerName)
    End Function

    ''' <summary>
    ''' 並びは ReadLayout と同じで、古い版にない項目を除く：用紙は4種（ProVer2.03.17 から10種とユーザー定義用紙）、
    ''' 日付の6項目は Ver1.10 から、写真番号の4項目は Ver1.20 から、豆図の項目は ProVer1.10 から。
    ''' 罫線の形態とタイトル自動サイズは ReadLayout と同じく、あれば読む。
    ''' </summary>
    Private Function ReadOldLayoutSettingFile(ByVal f As Integer, ByVal VerName As String) As Boolean
        Dim i, j, k As Integer
        ' Files newer than ProVer2.03.17 give PaperMax = 9, so each sheet loop covers 10 entries
        ' (0 to 9). Older files give 3, so only entries 0 to 3 are read and entries 4 to 9 keep
        ' their previous values.
        Dim PaperMax As Integer = If(IsVersionNameOver(VerName, "ProVer2.03.17"), 9, 3)
        Try
            ' Input reads the next delimited field, in the comma-separated form written by VB's
            ' Write. The result is thrown away here only to move past the old layout name.
            InputText(f)                                                    'レイアウト名（旧）
            ' Unlike ReadLayout, which assigns the raw line, this value is parsed as a Boolean by
            ' Input.
            FlagTYArray = InputBool(f)                                      '同型チェック配列
            m_FlagPaperSize = Val(InputText(f))                             'A3チェック
            TYFlag = Val(InputText(f))                                      'タテヨコチェック
            m_FlagSelectedPaper = Val(InputText(f))                         '選択されたチェックボタン
            m_SelectedPicSheetNum = Val(InputText(f))                       '選択されているコンボ
            m_SelectedTabNum = Val(InputText(f))                            '選択されているタブ
            For i = 0 To PaperMax                                           '余白
                Lmargin(i) = Val(InputText(f))
            Next
            For i = 0 To PaperMax
                Rmargin(i) = Val(InputText(f))
            Next
            For i = 0 To PaperMax
                Umargin(i) = Val(InputText(f))
            Next
            For i = 0 To PaperMax
                Dmargin(i) = Val(InputText(f))
            Next
            For i = 0 To PaperMax                                           '通し番号
                tmNumberInfomation(i).tmFlagShowNumber = InputBool(f)
            Next
            For i = 0 To PaperMax
                tmNumberInfomation(i).tmFlagTBSelect = InputBool(f)
            Next
            For i = 0 To PaperMax
                tmNumberInfomation(i).tmFlagPosition = Val(InputText(f))
            Next
            For i = 0 To PaperMax
                tmNumberInfomation(i).tmTBSpace = Val(InputText(f))
            Next
            For i = 0 To PaperMax
                tmNumberInfomation(i).tmLRSpace = Val(InputText(f))
            Next
            For i = 0 To PaperMax
                tmNumberInfomation(i).tmNumFontName = Val(InputText(f))
            Next
            For i = 0 To PaperMax
                tmNumberInfomation(i).tmNumFontSize = Val(InputText(f))
            Next

            'スタイル内容
            For i = 0 To 3
                ' Sheets above PaperMax are skipped for every page, so their names and styles are
                ' never assigned by this routine.
                For k = 0 To PaperMax
                    For j = 0 To 5
                        tmLayoutName(i, j, k) = InputText(f)
                    Next
                    For j = 0 To 5
                        With tmStyle(i, j, k)
                            .tmTatenum = Val(InputText(f))
                            .tmYokonum = Val(InputText(f))
                            .tmHeadH = Val(InputText(f))
                            .tmFootH = Val(InputText(f))
                            .tmTitleH = Val(InputText(f))
                            .tmCommentH = Val(InputText(f))
                            .tmHPV = Val(InputText(f))
                            .tmFPV = Val(InputText(f))
                            .tmPPV = Val(InputText(f))
                            .tmPPH = Val(InputText(f))
                            .tmPCV = Val(InputText(f))
                            .tmPCH = Val(InputText(f))
                            .tmnRatio = Val(InputText(f))
                            .tmPhotoMin = Val(InputText(f))
                            .tmCommentMinW = Val(InputText(f))
                            .tmCommentMaxW = Val(InputText(f))
                            .tmFlagTitle = InputBool(f)
                            .tmFlagComment = InputBool(f)
                            .tmFlagHeader = InputBool(f)
                            .tmFlagFooter = InputBool(f)
                            .tmYohakuShow = InputBool(f)
                            .tmKeisenShow = InputBool(f)
                        End With
                    Next
                    For j = 0 To 5
                        With tmStyle(i, j, k).tmPicFont
                            .tmFontName = Val(InputText(f))
                            .tmFontSize = Val(InputText(f))
                            .tmStyle1 = Val(InputText(f))
                            .tmStyle2 = Val(InputText(f))
                            .tmStyleColor = Val(InputText(f))
                        End With
                    Next
                    ' When this check fails, no mamezu fields are read, and the next field in the
                    ' file belongs to the title font.
                    If IsVerNameOverVersion109(VerName) Then
                        For j = 0 To 5
                            With tmStyle(i, j, k).tmMamezuFont
                                .tmStyle1 = Val(InputText(f))
                                .tmStyle2 = Val(InputText(f))
                                .tmStyleColor = Val(InputText(f))
                                .tmAlignH = Val(InputText(f))
                            End With
                        Next
                        For j = 0 To 5
                            tmStyle(i, j, k).tmMamezuShow = InputBool(f)
                        Next
                    End If
                    For j = 0 To 5
                        ' InputLayoutFont reads the same ten fields, in the same order, as the
                        ' title font block in ReadLayout.
                        InputLayoutFont(f, tmStyle(i, j, k).tmTitleFont)
                    Next
                    For j = 0 To 5
                        InputLayoutFont(f, tmStyle(i, j, k).tmCommentFont)
                    Next
                    For j = 0 To 5
                        InputLayoutFont(f, tmStyle(i, j, k).tmHeaderFont)
                    Next
                    For j = 0 To 5
                        InputLayoutFont(f, tmStyle(i, j, k).tmFooterFont)
                    Next
                    For j = 0 To 5
                        With tmStyle(i, j, k)
                            ' Both version checks run for every style, so the number of fields per
                            ' style is 0, 6, 4 or 10, depending on which checks pass.
                            If IsVersionNameOver(VerName, "Ver1.10") Then
                                .tmTitleShowSelect = Val(InputText(f))
                                .tmCommentShowSelect = Val(InputText(f))
                                .tmFileExtention = Val(InputText(f))
                                .tmPictureDateFormat = Val(InputText(f))
                                .tmFlagDatePrefix = InputBool(f)
                                .tmstrDatePrefix = InputText(f)
                            End If
                            If IsVersionNameOver(VerName, "Ver1.20") Then
                                .tmstrPicNumFormatLeft = InputText(f)
                                .tmstrPicNumFormatRight = InputText(f)
                                .tmPicStartNum = Val(InputText(f))
                                .tmPicNumFormat = Val(InputText(f))
                            End If
                        End With
                    Next
                Next
            Next

            ' Only files with ten sheet entries have the user paper values. Older files leave
            ' m_UserPaperName, mUserTate and mUserYoko unchanged.
            If PaperMax = 9 Then
                'ユーザー定義の用紙のパラメータ
                m_UserPaperName = InputText(f)
                mUserTate = Val(InputText(f))
                mUserYoko = Val(InputText(f))
            End If

            'ノードスタイル（罫線端）とタイトル自動サイズ。ない版では呼び出し元の初期値のまま
            Try
                ' One Try covers both sections, so a failure in the tmKeisenStyle2 read also skips
                ' every tmTitleAutoSize read.
                For i = 0 To 3
                    For k = 0 To PaperMax
                        For j = 0 To 5
                            tmStyle(i, j, k).tmKeisenStyle2 = Val(InputText(f))
                        Next
                    Next
                Next
                For i = 0 To 3
                    For k = 0 To PaperMax
                        For j = 0 To 5
                            tmStyle(i, j, k).tmTitleAutoSize = InputBool(f)
                        Next
                    Next
                Next
            Catch
            End Try

            ' On success the file number is released before PublicVarInput runs.
            FileClose(f)
            '基本設定を取得
            Call cDrawPicture.PublicVarInput()
            Return True
        Catch
            ' The caller's file number is closed here as well, so the caller must not use it after
            ' the call. Globals assigned before the failure keep their new values.
            FileClose(f)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Input fills the ByRef String from the next field. If reading fails, the exception passes to
    ''' the caller's Try.
    ''' </summary>
    Private Function InputText(ByVal f As Integer) As String
        Dim Value As String = Nothing
        Input(f, Value)
        Return Value
    End Function

    ''' <summary>
    ''' Input parses the field as a Boolean. Text that does not convert raises an exception, which
    ''' ends the read in the caller's Catch.
    ''' </summary>
    Private Function InputBool(ByVal f As Integer) As Boolean
        Dim Value As Boolean
        Input(f, Value)
        Return Value
    End Function

    ''' <summary>
    ''' The font is passed ByRef so the assignments reach the tmStyle element named by the caller.
    ''' </summary>
    Private Sub InputLayoutFont(ByVal f As Integer, ByRef Font As LayoutFont)
        With Font
            ' The ten reads must keep this order, because every call consumes exactly ten fields
            ' and the following font block starts right after them.
            .tmFontName = Val(InputText(f))
            .tmFontBold = InputBool(f)
            .tmFontSize = Val(InputText(f))
            .tmFontColor = Val(InputText(f))
            .tmAlignH = Val(InputText(f))
            .tmAlignV = Val(InputText(f))
            .tmULine = InputBool(f)
            .tmStyle1 = Val(InputText(f))
            .tmStyle2 = Val(InputText(f))
            .tmStyleColor = Val(InputText(f))
        End With
    End Sub

End Module
