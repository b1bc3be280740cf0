' Loads album files saved in four older layouts into the program's shared state, one function per
' layout: OpenVersionEighthFile, OpenVersionSeventhFile, OpenVersionSixthFile and
' OpenVersionFifthFileEx. Each function takes the same path. It reads every line of the file into
' the shared strXData buffer, then walks a cursor, intRecordCnt, through that buffer in a fixed
' order, copying counts, flags, texts and layout values into cPublicVar, cPrinterSetting and other
' shared holders. Fixed fields are read at offsets from the cursor and then skipped.
' Variable-length texts go through GetstrText, and object and layout records go to mFileOpenNew
' helpers, or to mFileOpenOldest for the fifth-Ex layout, at the cursor's current position. Each
' function returns 1 on success; on a read or parse failure it sets m_intErrorNo, beeps, shows the
' error dialog and returns 0.
Option Strict Off
Option Explicit On

Module mFileOpenOlder

    '----------------------------------------------------------------------------------------------------
    'アルバムファイルオープン（旧バージョン〔第８版〕）
    '----------------------------------------------------------------------------------------------------
    Public Function OpenVersionEighthFile(ByVal VerName As String, ByVal tmpAlbumPath As String, ByVal tmpAlbumFolderPath As String, ByVal CP As Boolean) As Integer

        ' The folder path is stored before any reading and stored again, with a trailing
        ' separator, once loading succeeds, so the helpers called in between see it as passed in.
        ' Returns 1 when every step completes and 0 after any failure; CP decides whether the
        ' album form's OpenSubProc runs at the end.
        cPublicVar.m_AlbumDataFolderPath = tmpAlbumFolderPath

        'アルバムファイルの内容を保持する領域を設定
        Dim intMaxStrXDataSize As Integer = 8500
        ' ReDim without Preserve replaces strXData with a fresh array whose 8501 slots (indices 0
        ' to 8500) hold Nothing, so no line from an earlier load survives. Slot 0 is never filled:
        ' the first file line lands in slot 1, so file line k is always strXData(k), and every
        ' fixed offset below counts on that.
        ReDim strXData(intMaxStrXDataSize)

        'アルバムファイル読込

        Dim intFileNum As Integer
        ' intNameList counts lines during the read and is then reused as the loop index in every
        ' block of the parse phase.
        Dim intNameList As Integer
        Dim intRecordCnt As Integer
        ' iRet is what Return hands back at the end. The Catch paths leave through Exit Function
        ' instead, so their result is the function's implicit return value, which nothing here
        ' assigns, and the caller gets 0.
        Dim iRet As Integer
        ' The picture count read from the header; it sizes the per-picture arrays and bounds every
        ' per-picture loop, including those in the cAlbumMamezuArray block.
        Dim intPicNum As Integer
        Dim intCnt As Integer
        ' Takes the upper bound of RegWordArray's first dimension from the array as it already
        ' exists, so the number of word texts read depends on that array's current size, not on
        ' anything stored in the file.
        Dim intRegWordNum As Integer

        '-------------------------------------------------------------------------------------------
        '   アルバムファイルの内容を配列に取り込む
        '-------------------------------------------------------------------------------------------
        Try                                                 '読込データ異常
            ' FreeFile supplies an unused file number, kept in intFileNum so the Catch can close
            ' the same file.
            intFileNum = FreeFile()

            ' OpenMode.Input opens the file for sequential text reading; a missing or locked file
            ' throws here and goes to the Catch with the DataReadFault code.
            FileOpen(intFileNum, tmpAlbumPath, OpenMode.Input)
            ' Starting at 1 instead of 0 makes buffer indices equal one-based line numbers.
            intNameList = 1

            'アルバムファイルの内容を一行づつ読み込む
            Do While Not EOF(intFileNum)
                'データ記録領域の不足を検出
                If intNameList > 8500 Then
                    ' Once the preset 8500 lines are used, the buffer grows one slot per extra
                    ' line, and Preserve keeps the lines already stored; a file of 8502 lines ends
                    ' with upper bound 8502.
                    intMaxStrXDataSize = intMaxStrXDataSize + 1
                    ReDim Preserve strXData(intMaxStrXDataSize)
                End If

                ' LineInput returns one line without its terminator, so each buffer slot holds
                ' exactly one stored value or text line.
                strXData(intNameList) = LineInput(intFileNum)
                intNameList = intNameList + 1
            Loop

            ' The file is closed before parsing starts, so the second Try never has an open file
            ' to clean up.
            FileClose(intFileNum)

        Catch
            ' Closes the file when the open or a line read failed; the steps after it reset the
            ' drawing flag and the cursor before the user is told.
            FileClose(intFileNum)
            ' Clears cAlbumLayout.m_FlagDraw, the same reset the parse-phase Catch makes.
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            ' DataReadFault marks a failure while reading the file itself, as opposed to
            ' AnyReason, which the second Catch uses for failures while interpreting the lines;
            ' the code is stored before the error dialog opens.
            m_intErrorNo = mFileOpenNew.ErrorFaultNO.DataReadFault
            'ビープ音を発する
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            'エラーダイアログを表示する
            frmErrorDialog.ShowDialog()
            ' DoEvents lets pending window messages run after the modal dialog closes and before
            ' control returns to the caller.
            System.Windows.Forms.Application.DoEvents()
            iRet = 0
            ' Leaves without parsing; strXData keeps whatever lines were read before the failure.
            Exit Function
        End Try
        '---------------------------------------------------------------------------------------------------------
        '配列に読み込んだデータをread_objectで書き込む
        '---------------------------------------------------------------------------------------------------------
        Try
            intRecordCnt = 2
            ' CBool accepts the words True and False or a number; any other text throws and lands
            ' in the Catch below with the AnyReason code, and every field set before that point
            ' keeps its new value.
            cPublicVar.FlagTYArray = CBool(strXData(intRecordCnt + 1))                                      'ポートレート（縦）指定
            ' Val reads the leading number of a line and gives 0 for text with none, so 12abc
            ' gives 12 and an empty line gives 0. With Option Strict Off its Double result is
            ' narrowed implicitly when the target is an integer type.
            cPublicVar.m_MaxPicNum = Val(strXData(intRecordCnt + 2))                                        '写真枚数
            cPublicVar.m_SelectedTabNum = Val(strXData(intRecordCnt + 3))                                   '選択されているタブ番号保持
            cPublicVar.LastPicNum = Val(strXData(intRecordCnt + 4))                                         '最後に登録された写真番号保持
            cPublicVar.m_TotalpageNum = Val(strXData(intRecordCnt + 5))                                     '合計ページ数記録
            cPublicVar.m_FlagPaperSize = Val(strXData(intRecordCnt + 6))                                    '用紙サイズフラグ

            ' A picture count of 3 gives per-picture arrays with slots 0 to 3; the loops below
            ' fill slots 1 to 3. Implicit narrowing rounds a tie to the nearest even integer, so a
            ' line of 2.5 gives 2.
            intPicNum = Val(strXData(intRecordCnt + 7))                                                     'サムネイル画像ファイル名数
            ' Each ReDim discards the previous contents and leaves Nothing in every slot, so any
            ' array that this layout does not fill from the file must be set explicitly below.
            ReDim cPublicVar.PicArray(intPicNum)                                                            '写真のデータファイル名称保持用
            ReDim cPublicVar.TitleArray(intPicNum)                                                          '写真のタイトル保持用
            ReDim cPublicVar.CommentArray(intPicNum)                                                        '写真のコメント保持用
            ' Header and footer arrays are sized by the page total, not the picture count, and are
            ' filled from slot 1 up to m_TotalpageNum.
            ReDim cPublicVar.HeaderArray(cPublicVar.m_TotalpageNum)                                         'ヘッダー用文字列
            ReDim cPublicVar.FooterArray(cPublicVar.m_TotalpageNum)                                         'フッター用文字列
            ReDim cPublicVar.RTFCommentArray(intPicNum)                                                     '写真リストのコメント(RTF)
            ReDim cPublicVar.RTFTitleArray(intPicNum)                                                       '写真リストのタイトル(RTF)
            ReDim cPublicVar.RTFHeaderArray(cPublicVar.m_TotalpageNum)                                      '写真リストのヘッダー(RTF)
            ReDim cPublicVar.RTFFooterArray(cPublicVar.m_TotalpageNum)                                      '写真リストのフッター(RTF)

            'RTFタイトル初期化
            For intNameList = 0 To cDrawPicture.GetUbound(cPublicVar.RTFTitleArray, 0)
                ' Every RTF title slot, slot 0 included, becomes an empty string instead of
                ' Nothing; this layout stores no RTF titles, so nothing later in the function
                ' fills them.
                cPublicVar.RTFTitleArray(intNameList) = String.Empty
            Next intNameList

            ' RTFHeaderArray's bound drives both arrays; the two were given the same bound just
            ' above, so the footer writes stay in range.
            For intNameList = 0 To cDrawPicture.GetUbound(cPublicVar.RTFHeaderArray, 0)
                cPublicVar.RTFHeaderArray(intNameList) = String.Empty
                cPublicVar.RTFFooterArray(intNameList) = String.Empty
            Next

            '   写真名称の一覧を設定
            intRecordCnt = intRecordCnt + 8
            For intNameList = 1 To intPicNum
                cPublicVar.PicArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            '写真タイトル設定
            '   写真のタイトルを設定
            For intNameList = 1 To intPicNum
                ' Titles follow all picture names in the same picture order, so title k belongs to
                ' name k.
                cPublicVar.TitleArray(intNameList) = GetstrText(intRecordCnt)
            Next

            '写真コメント設定
            '   写真のコメントを設定
            For intNameList = 1 To intPicNum
                ' Plain comments come after titles; a picture count of 0 skips all four
                ' per-picture blocks and the cursor goes straight on to the header texts.
                cPublicVar.CommentArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            'RTFコメント設定
            '写真のRTFコメントを設定
            For intNameList = 1 To intPicNum
                ' RTF comments are read from the file in this layout, unlike RTF titles, which
                ' stay empty.
                cPublicVar.RTFCommentArray(intNameList) = GetstrText(intRecordCnt)
            Next

            'ヘッダー文字列設定
            For intNameList = 1 To cPublicVar.m_TotalpageNum
                ' With m_TotalpageNum of 0 or below, both the header and the footer loops are
                ' skipped.
                cPublicVar.HeaderArray(intNameList) = GetstrText(intRecordCnt)
            Next

            'フッター文字列設定
            For intNameList = 1 To cPublicVar.m_TotalpageNum
                ' All footers follow all headers, one GetstrText call per page.
                cPublicVar.FooterArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            ' After the variable-length texts, fixed fields resume at offset 0 from the cursor,
            ' with no advance first.
            cPublicVar.m_SelectedPicSheetNum = Val(strXData(intRecordCnt))                                  '写真シート数選択用
            cPublicVar.m_FlagSelectedPaper = Val(strXData(intRecordCnt + 1))                                '用紙ｻｲｽﾞ選択フラグ
            intRecordCnt = intRecordCnt + 2

            '余白設定
            For intNameList = 0 To 3
                cPublicVar.Lmargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            For intNameList = 0 To 3
                cPublicVar.Rmargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            For intNameList = 0 To 3
                cPublicVar.Umargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            For intNameList = 0 To 3
                cPublicVar.Dmargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            'ページ番号情報
            For intNameList = 0 To 3
                ' Seven blocks of four lines fill tmNumberInfomation slots 0 to 3 one member at a
                ' time, so the file holds all four tmFlagShowNumber values, then all four
                ' tmFlagTBSelect values, and so on, 28 lines in all.
                cPublicVar.tmNumberInfomation(intNameList).tmFlagShowNumber = CBool(strXData(intRecordCnt + intNameList))
            Next intNameList

            '上下印刷チェック
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                ' The advance of 4 just before this loop skips the tmFlagShowNumber lines; each
                ' later block is preceded by the same advance.
                cPublicVar.tmNumberInfomation(intNameList).tmFlagTBSelect = CBool(strXData(intRecordCnt + intNameList))
            Next intNameList

            '位置選択フラグ
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmFlagPosition = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '上下余白
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmTBSpace = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '左右余白
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmLRSpace = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '文字ﾌｫﾝﾄ選択
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmNumFontName = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '文字サイズ選択
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmNumFontSize = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            ' Skips the four tmNumFontSize lines; the three display flags follow.
            intRecordCnt = intRecordCnt + 4
            cPublicVar.OptWH = CBool(strXData(intRecordCnt))
            cPublicVar.m_FlagKeisenShow = CBool(strXData(intRecordCnt + 1))                                 '罫線指定
            cPublicVar.m_FlagYohakuShow = CBool(strXData(intRecordCnt + 2))                                 '余白指定

            intRecordCnt = intRecordCnt + 3

            ' CType turns the number into mPicNum.EnumShowSelect without checking that it names a
            ' defined member, so an out-of-range number is stored as is.
            m_TitleShowOneSelect = CType(Val(strXData(intRecordCnt)), mPicNum.EnumShowSelect)               '写真のタイトル表示選択値
            m_CommentShowMultiSelect = Val(strXData(intRecordCnt + 1))                                      '写真のコメント表示選択値
            m_FileExtention = Val(strXData(intRecordCnt + 2))
            m_PicNumFormat = Val(strXData(intRecordCnt + 3))                                                'タイトルの接頭文字選択
            intRecordCnt = intRecordCnt + 4

            ' The left and right number-format texts come from two GetstrText calls in a row; the
            ' three fixed fields after them are read from the cursor position those calls leave.
            m_strPicNumFormatLeft = GetstrText(intRecordCnt)
            m_strPicNumFormatRight = GetstrText(intRecordCnt)
            m_PicStartNum = Val(strXData(intRecordCnt))                                                     '写真のタイトル開始番号
            m_PictureDateFormat = Val(strXData(intRecordCnt + 1))                                           'タイトルの日付接頭文字選択
            ' m_FlagDatePrefix sits two lines after m_PicStartNum, and the cursor then skips all
            ' three before the date prefix text.
            m_FlagDatePrefix = CBool(strXData(intRecordCnt + 2))
            intRecordCnt = intRecordCnt + 3
            ' The seven page-number fields after this text are read at offsets 0 to 6 from the
            ' cursor it leaves.
            m_strDatePrefix = GetstrText(intRecordCnt)

            cPublicVar.m_FlagShowNumber = CBool(strXData(intRecordCnt))                                     'ページ番号表示フラグ
            cPublicVar.m_FlagTBSelect = CBool(strXData(intRecordCnt + 1))                                   '上下印刷選択フラグ
            cPublicVar.m_FlagPosition = Val(strXData(intRecordCnt + 2))                                     '位置選択フラグ
            cPublicVar.m_TBSpace = Val(strXData(intRecordCnt + 3))                                          '上下余白量
            cPublicVar.m_LRSpace = Val(strXData(intRecordCnt + 4))                                          '左右余白量
            cPublicVar.m_NumFontName = Val(strXData(intRecordCnt + 5))                                      '文字ﾌｫﾝﾄ選択
            cPublicVar.m_NumFontSize = Val(strXData(intRecordCnt + 6))                                      '文字サイズ選択
            intRecordCnt = intRecordCnt + 7

            cPublicVar.m_RegWordTabTC = Val(strXData(intRecordCnt))                                         '定型フレーズタブ選択値
            cPublicVar.m_RegWordTabHF = Val(strXData(intRecordCnt + 1))                                     '定型フレーズタブ選択値(2)

            ' The file must carry as many word texts as this bound implies: with a bound of 10 the
            ' loops below read 30 texts.
            intRegWordNum = cDrawPicture.GetUbound(cPublicVar.RegWordArray, 0)

            intRecordCnt = intRecordCnt + 2
            ' Outer loop over three columns, inner over rows 1 to intRegWordNum, so the file holds
            ' all of column 0 first, then column 1, then column 2. RegWordArray is written, not
            ' resized, so its second dimension must reach 2.
            For intCnt = 0 To 2
                For intNameList = 0 To intRegWordNum - 1
                    cPublicVar.RegWordArray(intNameList + 1, intCnt) = GetstrText(intRecordCnt)
                Next intNameList
            Next intCnt

            ' The printer flags and the layout type start at the cursor left by the last word text
            ' and take four lines.
            cPrinterSetting.m_FlagPageFolder = CBool(strXData(intRecordCnt))                                '折り可能用紙指定
            cPrinterSetting.m_FlagPageRoll = CBool(strXData(intRecordCnt + 1))                              '連続印刷指定
            cPrinterSetting.m_FlagShowCover = CBool(strXData(intRecordCnt + 2))                             '表紙出力フラグ
            ' CType to cPublicVar.LayoutPage does not check the number against that enum's
            ' members.
            cPublicVar.LayoutType = CType(Val(strXData(intRecordCnt + 3)), cPublicVar.LayoutPage)           '用紙の大きさ、向き

            intRecordCnt = intRecordCnt + 4

            cPublicVar.CoverTitleIndex = Val(strXData(intRecordCnt))                                        '表題

            intRecordCnt = intRecordCnt + 1
            For intNameList = 0 To 9
                ' Ten cover check flags fill FlagCoverShowCheck slots 0 to 9, which must already
                ' exist.
                cPublicVar.FlagCoverShowCheck(intNameList) = CBool(strXData(intRecordCnt + intNameList))    '項目設定
            Next intNameList

            intRecordCnt = intRecordCnt + 10

            ' The count passes through Val and then CInt, so a fractional count rounds and a value
            ' beyond the Integer range throws into the Catch.
            Dim n As Integer = CInt(Val(strXData(intRecordCnt)))
            intRecordCnt = intRecordCnt + 1

            ' A positive count sizes the array to that count. With 0 or less, the array is emptied
            ' and the loop below reads no text. A count of 4 gives
            ' slots 0 to 3 and four texts read.
            If n > 0 Then
                ReDim cPublicVar.CoverTitleCandidates(n - 1)
            Else
                ReDim cPublicVar.CoverTitleCandidates(-1)
            End If

            For intNameList = 0 To UBound(cPublicVar.CoverTitleCandidates)
                cPublicVar.CoverTitleCandidates(intNameList) = GetstrText(intRecordCnt)                     '表題候補一覧
            Next intNameList

            ' The item-candidate count is read at the cursor left by the last title candidate and
            ' follows the same positive-or-empty rule.
            n = CInt(Val(strXData(intRecordCnt)))
            intRecordCnt = intRecordCnt + 1

            If n > 0 Then
                ReDim cPublicVar.CoverItemCandidates(n - 1)
            Else
                ReDim cPublicVar.CoverItemCandidates(-1)
            End If

            For intNameList = 0 To UBound(cPublicVar.CoverItemCandidates)
                cPublicVar.CoverItemCandidates(intNameList) = GetstrText(intRecordCnt)                      '項目候補一覧
            Next intNameList

            ' The ten item indices start right at the cursor after the item candidates, with no
            ' count line of their own, and the cursor then skips all ten.
            For intNameList = 0 To 9
                cPublicVar.CoverItemIndex(intNameList) = Val(strXData(intRecordCnt + intNameList))          '項目初期指定番号
            Next intNameList

            intRecordCnt = intRecordCnt + 10

            For intNameList = 0 To 9
                ' Cover contents are copied as raw lines, without GetstrText or Val, so each
                ' content is exactly one file line and keeps its text unchanged.
                cPublicVar.CoverContents(intNameList) = strXData(intRecordCnt + intNameList)                '項目内容
            Next intNameList

            intRecordCnt = intRecordCnt + 10

            ' Nineteen cover style values sit at offsets 0 to 18 in this fixed order; inserting a
            ' field here would shift every later read, including the page records and object data.
            cPublicVar.CoverOuterLineIndex = Val(strXData(intRecordCnt))                                    '枠
            cPublicVar.CoverOuterLineBoldIndex = Val(strXData(intRecordCnt + 1))                            '太線
            cPublicVar.CoverTitleFontNameIndex = Val(strXData(intRecordCnt + 2))                            '書体インデックス設定（表題）
            cPublicVar.CoverTitleFontSizeIndex = Val(strXData(intRecordCnt + 3))                            '文字ポイント数設定（表題）
            cPublicVar.CoverTitleFontBoldIndex = Val(strXData(intRecordCnt + 4))                            '太文字設定（表題）
            cPublicVar.CoverTitleUnderLineIndex = Val(strXData(intRecordCnt + 5))                           '下線設定（表題）
            cPublicVar.CoverItemFontNameIndex = Val(strXData(intRecordCnt + 6))                             '書体インデックス設定（項目）
            cPublicVar.CoverItemFontSizeIndex = Val(strXData(intRecordCnt + 7))                             '文字ポイント数設定（項目）
            cPublicVar.CoverItemFontBoldIndex = Val(strXData(intRecordCnt + 8))                             '太文字設定（項目）
            cPublicVar.CoverItemAlignIndex = Val(strXData(intRecordCnt + 9))                                '均等割り付け設定（項目）
            cPublicVar.CoverItemWidthIndex = Val(strXData(intRecordCnt + 10))                               '項目幅
            cPublicVar.CoverItemUnderLineIndex = Val(strXData(intRecordCnt + 11))                           '下線設定（項目）

            cPublicVar.CoverContentsFontNameIndex = Val(strXData(intRecordCnt + 12))                        '書体インデックス設定（内容）
            cPublicVar.CoverContentsFontSizeIndex = Val(strXData(intRecordCnt + 13))                        '文字ポイント数設定（内容）
            cPublicVar.CoverContentsFontBoldIndex = Val(strXData(intRecordCnt + 14))                        '太文字設定（内容）
            cPublicVar.CoverContentsAlignIndex = Val(strXData(intRecordCnt + 15))                           '均等割り付け設定（内容）
            cPublicVar.CoverContentsWidthIndex = Val(strXData(intRecordCnt + 16))                           '内容幅
            cPublicVar.CoverContentsUnderLineIndex = Val(strXData(intRecordCnt + 17))                       '下線設定（内容）
            cPublicVar.FlagCoverPrintOrientation = Val(strXData(intRecordCnt + 18))                         '横向き設定

            intRecordCnt = intRecordCnt + 19

            ' Runs only after every cover field from the file is assigned, so whatever it examines
            ' reflects this file rather than the previous album.
            mFileOpenNewest.CheckCoverVar()

            ' tmPageInfo gets slots 0 to m_TotalpageNum from the page total read in the header.
            ReDim cPublicVar.tmPageInfo(cPublicVar.m_TotalpageNum)                                          'ページ毎のレイアウト状態数設定
            ' Three lines per slot, slot 0 included: with m_TotalpageNum of 2 the loop reads 9
            ' lines and the cursor moves by 9.
            For intNameList = 0 To cPublicVar.m_TotalpageNum
                With cPublicVar.tmPageInfo(intNameList)
                    .tmLayoutStyle = Val(strXData(intRecordCnt))                                            'ページ情報
                    .tmSelectedPicSheetNum = Val(strXData(intRecordCnt + 1))
                    .tmFlagSelectedPaper = Val(strXData(intRecordCnt + 2))
                End With
                intRecordCnt = intRecordCnt + 3
            Next intNameList

            ' The step-by-step flag is the last fixed field before the object records, which go to
            ' mFileOpenNew.ReadObjectInfo with first argument 0 and the cursor just past this
            ' flag.
            cPublicVar.m_FlagStepByStepInput = CBool(strXData(intRecordCnt))                                '項目を順番に入力するチェックボックスのフラグ保持
            intRecordCnt = intRecordCnt + 1

            'レコードの書き込み（オブジェクト情報）
            mFileOpenNew.ReadObjectInfo(0, intRecordCnt, VerName)

            'マメズオブジェクト設定
            cAlbumMamezuArray.m_MaxMamezuNum = Val(strXData(intRecordCnt))
            ' m_MaxMamezuNum is read at the cursor as it stands after ReadObjectInfo returns, so
            ' this layout relies on the position that call leaves in intRecordCnt; the increment
            ' skips that single line.
            intRecordCnt = intRecordCnt + 1
            For intNameList = 1 To intPicNum
                ' The cAlbumMamezuArray arrays are not resized here, so they must already reach
                ' index intPicNum; one GetstrText text is read per picture.
                cAlbumMamezuArray.MamezuPicArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            For intNameList = 1 To intPicNum
                ' Flags for pictures 1 to intPicNum sit on consecutive lines starting at the
                ' cursor, hence the offset intNameList - 1; with 3 pictures they use cursor to
                ' cursor + 2, and the cursor then moves by 3.
                cAlbumMamezuArray.MamezuShowArray(intNameList) = CBool(strXData(intRecordCnt + intNameList - 1))
            Next intNameList
            intRecordCnt = intRecordCnt + intPicNum

            For intNameList = 1 To intPicNum
                ' Sizes use the same consecutive layout and are cast to EnumMamezuSize without a
                ' range check.
                cAlbumMamezuArray.MamezuSizeArray(intNameList) = CType(Val(strXData(intRecordCnt + intNameList - 1)), cAlbumMamezuArray.EnumMamezuSize)
            Next intNameList
            intRecordCnt = intRecordCnt + intPicNum

            'ラジオボタン設定
            cAlbumObjectDraw.m_OptPicInfoIndex = Val(strXData(intRecordCnt))
            ' Eight single-line settings follow, each read and then skipped one at a time;
            ' m_strPrefix and m_strFormat take the raw line, so those values cannot span lines.
            intRecordCnt = intRecordCnt + 1
            cAlbumObjectDraw.m_OptInsertTargetIndex = Val(strXData(intRecordCnt))
            intRecordCnt = intRecordCnt + 1
            cAlbumObjectDraw.m_SATUEIBIFormatIndex = Val(strXData(intRecordCnt))
            intRecordCnt = intRecordCnt + 1
            cAlbumObjectDraw.m_CheckPrefixIndex = Val(strXData(intRecordCnt))
            intRecordCnt = intRecordCnt + 1
            cAlbumObjectDraw.m_strPrefix = strXData(intRecordCnt)
            intRecordCnt = intRecordCnt + 1
            ' The arrange index is stored as read; SetOldVersionSATUEIBIArrangeIndex runs with the
            ' version name once the alpha-blend value is in place.
            cAlbumObjectDraw.m_SATUEIBIArrangeIndex = CType(Val(strXData(intRecordCnt)), cAlbumObjectDraw.SATUEIBIArrange)
            intRecordCnt = intRecordCnt + 1
            cAlbumObjectDraw.m_strFormat = strXData(intRecordCnt)
            intRecordCnt = intRecordCnt + 1

            ' AlphaBlend is the last of the eight settings; after the skip the cursor points at
            ' the second object block.
            cAlbumObjectDraw.m_AlphaBlend = Val(strXData(intRecordCnt))
            intRecordCnt = intRecordCnt + 1

            ' Runs after all eight settings are loaded and before the second ReadObjectInfo call,
            ' which takes first argument 1 and the cursor as it now stands.
            mFileOpenNew.SetOldVersionSATUEIBIArrangeIndex(VerName)

            'レコードの書き込み（オブジェクト情報）
            mFileOpenNew.ReadObjectInfo(1, intRecordCnt, VerName)

            'レイアウト設定の読み込み
            mFileOpenNew.MakeAlbumPicThumbNail(tmpAlbumFolderPath, intPicNum)
            ' Thumbnails for intPicNum pictures are made from the folder path as passed, then the
            ' layout settings are read from the cursor left by the second object block, and
            ' SetForOlderVersion runs last among the helpers.
            mFileOpenNew.SetLayoutSettingData(VerName, intRecordCnt, False)
            mFileOpenNew.SetForOlderVersion()

            ' The folder path is stored again and given a trailing separator only if its last
            ' character differs from m_strPathSeparatorChar, so a path that already ends in the
            ' separator is left alone.
            cPublicVar.m_AlbumDataFolderPath = tmpAlbumFolderPath
            ' Substring(Length - 1, 1) takes the last character; an empty folder path makes it
            ' throw, which ends in the Catch below.
            If cPublicVar.m_AlbumDataFolderPath.Substring(cPublicVar.m_AlbumDataFolderPath.Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then
                cPublicVar.m_AlbumDataFolderPath = cPublicVar.m_AlbumDataFolderPath & cPublicVar.m_strPathSeparatorChar
            End If

            ' With CP False the function returns after loading the data, without calling
            ' frmAlbum.OpenSubProc.
            If CP = True Then
                frmAlbum.OpenSubProc()
            End If

            ' Success is reported only when every step above, OpenSubProc included, finished
            ' without throwing.
            iRet = 1

        Catch
            ' Any exception while interpreting the lines lands here. Fields assigned before the
            ' failing statement keep their new values, since nothing restores the previous album's
            ' state; no FileClose is needed because the file was closed after reading.
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            ' AnyReason separates a failure while interpreting the data from the DataReadFault
            ' used when the file itself could not be read.
            m_intErrorNo = mFileOpenNew.ErrorFaultNO.AnyReason
            'ビープ音を発する
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            'エラーダイアログを表示する
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            iRet = 0
            Exit Function
        End Try

        ' Reached only on success, so this returns 1.
        Return iRet

    End Function

    '----------------------------------------------------------------------------------------------------
    'アルバムファイルオープン（旧バージョン〔第７版〕）
    '----------------------------------------------------------------------------------------------------
    Public Function OpenVersionSeventhFile(ByVal VerName As String, ByVal tmpAlbumPath As String, ByVal tmpAlbumFolderPath As String, ByVal CP As Boolean) As Integer

        ' Follows OpenVersionEighthFile's path for a layout that ends after the first object
        ' block: there is no cAlbumMamezuArray data, no block of eight settings and no second
        ' ReadObjectInfo call. The cover candidate counts go straight into ReDim, and RTF titles,
        ' headers and footers are set empty instead of read.
        cPublicVar.m_AlbumDataFolderPath = tmpAlbumFolderPath

        'アルバムファイルの内容を保持する領域を設定
        Dim intMaxStrXDataSize As Integer = 8500
        ' A fresh 8501-slot buffer per load, slot 0 unused, so file line k is strXData(k).
        ReDim strXData(intMaxStrXDataSize)

        'アルバムファイル読込

        Dim intFileNum As Integer
        Dim intNameList As Integer
        Dim intRecordCnt As Integer
        Dim iRet As Integer
        ' nnn holds the cover candidate counts as a Short, so a count above 32767 makes CShort
        ' throw into the parse Catch.
        Dim nnn As Short
        Dim intPicNum As Integer
        Dim intCnt As Integer
        Dim intRegWordNum As Integer

        '-------------------------------------------------------------------------------------------
        '   アルバムファイルの内容を配列に取り込む
        '-------------------------------------------------------------------------------------------
        Try                                                 '読込データ異常
            intFileNum = FreeFile()

            ' A missing or locked file throws here and is reported with DataReadFault.
            FileOpen(intFileNum, tmpAlbumPath, OpenMode.Input)
            intNameList = 1

            'アルバムファイルの内容を一行づつ読み込む
            Do While Not EOF(intFileNum)
                'データ記録領域の不足を検出
                If intNameList > 8500 Then
                    ' Grows the buffer by one slot for each line beyond 8500, keeping the lines
                    ' already stored.
                    intMaxStrXDataSize = intMaxStrXDataSize + 1
                    ReDim Preserve strXData(intMaxStrXDataSize)
                End If

                strXData(intNameList) = LineInput(intFileNum)
                intNameList = intNameList + 1
            Loop

            ' Closed before parsing, so the parse Catch has no file to close.
            FileClose(intFileNum)

        Catch
            FileClose(intFileNum)
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            ' Read failures are reported with DataReadFault, parse failures below with AnyReason.
            m_intErrorNo = mFileOpenNew.ErrorFaultNO.DataReadFault
            'ビープ音を発する
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            'エラーダイアログを表示する
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            iRet = 0
            ' Exit Function returns the never-assigned implicit result, so the caller gets 0.
            Exit Function
        End Try
        '------------------------------------------------------------------------------------------
        '配列に読み込んだデータをread_objectで書き込む
        '------------------------------------------------------------------------------------------
        Try
            intRecordCnt = 2
            cPublicVar.FlagTYArray = CBool(strXData(intRecordCnt + 1))                                      'ポートレート（縦）指定
            cPublicVar.m_MaxPicNum = Val(strXData(intRecordCnt + 2))                                        '写真枚数
            cPublicVar.m_SelectedTabNum = Val(strXData(intRecordCnt + 3))                                   '選択されているタブ番号保持
            cPublicVar.LastPicNum = Val(strXData(intRecordCnt + 4))                                         '最後に登録された写真番号保持
            cPublicVar.m_TotalpageNum = Val(strXData(intRecordCnt + 5))                                     '合計ページ数記録
            cPublicVar.m_FlagPaperSize = Val(strXData(intRecordCnt + 6))                                    '用紙サイズフラグ

            intPicNum = Val(strXData(intRecordCnt + 7))                                                     'サムネイル画像ファイル名数
            ReDim cPublicVar.PicArray(intPicNum)                                                            '写真のデータファイル名称保持用
            ReDim cPublicVar.TitleArray(intPicNum)                                                          '写真のタイトル保持用
            ' RTFTitleArray is sized here but gets no text from this layout; the title loop sets
            ' slots 1 to intPicNum to empty strings and slot 0 stays Nothing.
            ReDim cPublicVar.RTFTitleArray(intPicNum)                                                       '写真リストのタイトル(RTF)
            ReDim cPublicVar.CommentArray(intPicNum)                                                        '写真のコメント保持用
            ReDim cPublicVar.HeaderArray(cPublicVar.m_TotalpageNum)                                         'ヘッダー用文字列
            ReDim cPublicVar.FooterArray(cPublicVar.m_TotalpageNum)                                         'フッター用文字列
            ReDim cPublicVar.RTFHeaderArray(cPublicVar.m_TotalpageNum)                                      '写真リストのヘッダー(RTF)
            ReDim cPublicVar.RTFFooterArray(cPublicVar.m_TotalpageNum)                                      '写真リストのフッター(RTF)
            ReDim cPublicVar.RTFCommentArray(intPicNum)                                                     '写真リストのコメント(RTF)

            intRecordCnt = intRecordCnt + 8
            '   写真名称の一覧を設定
            For intNameList = 1 To intPicNum
                cPublicVar.PicArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            '   写真のタイトルを設定
            For intNameList = 1 To intPicNum
                cPublicVar.TitleArray(intNameList) = GetstrText(intRecordCnt)
                ' Set beside each title so the RTF title list holds empty strings, not Nothing,
                ' for every picture.
                cPublicVar.RTFTitleArray(intNameList) = String.Empty
            Next intNameList

            '   写真のコメントを設定
            For intNameList = 1 To intPicNum
                cPublicVar.CommentArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            ' RTF comments are present in this layout and follow all plain comments, one
            ' GetstrText read per picture.
            For intNameList = 1 To intPicNum
                'RTFコメント設定
                cPublicVar.RTFCommentArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            'ヘッダー文字列設定
            For intNameList = 1 To cPublicVar.m_TotalpageNum
                cPublicVar.HeaderArray(intNameList) = GetstrText(intRecordCnt)
                ' Header and footer RTF slots 1 to m_TotalpageNum become empty strings without
                ' consuming file lines; slot 0 of each stays Nothing.
                cPublicVar.RTFHeaderArray(intNameList) = String.Empty
            Next intNameList

            'フッター文字列設定
            For intNameList = 1 To cPublicVar.m_TotalpageNum
                cPublicVar.FooterArray(intNameList) = GetstrText(intRecordCnt)
                cPublicVar.RTFFooterArray(intNameList) = String.Empty
            Next intNameList

            ' Fixed fields resume at the cursor left by the last footer text.
            cPublicVar.m_SelectedPicSheetNum = Val(strXData(intRecordCnt))                                  '写真シート数選択用
            cPublicVar.m_FlagSelectedPaper = Val(strXData(intRecordCnt + 1))                                '用紙ｻｲｽﾞ選択フラグ
            intRecordCnt = intRecordCnt + 2

            '余白設定
            For intNameList = 0 To 3
                ' Four margin arrays of four lines each take 16 lines before the page-number
                ' blocks.
                cPublicVar.Lmargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            For intNameList = 0 To 3
                cPublicVar.Rmargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            For intNameList = 0 To 3
                cPublicVar.Umargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            For intNameList = 0 To 3
                cPublicVar.Dmargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            'ページ番号情報
            For intNameList = 0 To 3
                ' tmNumberInfomation is filled member by member across slots 0 to 3, seven blocks
                ' of four lines.
                cPublicVar.tmNumberInfomation(intNameList).tmFlagShowNumber = CBool(strXData(intRecordCnt + intNameList))
            Next intNameList

            '上下印刷チェック
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmFlagTBSelect = CBool(strXData(intRecordCnt + intNameList))
            Next intNameList

            '位置選択フラグ
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmFlagPosition = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '上下余白
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmTBSpace = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '左右余白
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmLRSpace = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '文字ﾌｫﾝﾄ選択
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmNumFontName = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '文字サイズ選択
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmNumFontSize = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            intRecordCnt = intRecordCnt + 4
            cPublicVar.OptWH = CBool(strXData(intRecordCnt))
            cPublicVar.m_FlagKeisenShow = CBool(strXData(intRecordCnt + 1))                                 '罫線指定
            cPublicVar.m_FlagYohakuShow = CBool(strXData(intRecordCnt + 2))                                 '余白指定

            intRecordCnt = intRecordCnt + 3

            ' The number is cast to mPicNum.EnumShowSelect without a range check.
            m_TitleShowOneSelect = CType(Val(strXData(intRecordCnt)), mPicNum.EnumShowSelect)               '写真のタイトル表示選択値
            m_CommentShowMultiSelect = Val(strXData(intRecordCnt + 1))                                      '写真のコメント表示選択値
            m_FileExtention = Val(strXData(intRecordCnt + 2))
            m_PicNumFormat = Val(strXData(intRecordCnt + 3))                                                'タイトルの接頭文字選択
            intRecordCnt = intRecordCnt + 4

            ' Two texts in a row, then three fixed fields read from the cursor they leave.
            m_strPicNumFormatLeft = GetstrText(intRecordCnt)
            m_strPicNumFormatRight = GetstrText(intRecordCnt)
            m_PicStartNum = Val(strXData(intRecordCnt))                                                     '写真のタイトル開始番号
            m_PictureDateFormat = Val(strXData(intRecordCnt + 1))                                           'タイトルの日付接頭文字選択
            m_FlagDatePrefix = CBool(strXData(intRecordCnt + 2))
            intRecordCnt = intRecordCnt + 3
            m_strDatePrefix = GetstrText(intRecordCnt)

            cPublicVar.m_FlagShowNumber = CBool(strXData(intRecordCnt))                                     'ページ番号表示フラグ
            cPublicVar.m_FlagTBSelect = CBool(strXData(intRecordCnt + 1))                                   '上下印刷選択フラグ
            cPublicVar.m_FlagPosition = Val(strXData(intRecordCnt + 2))                                     '位置選択フラグ
            cPublicVar.m_TBSpace = Val(strXData(intRecordCnt + 3))                                          '上下余白量
            cPublicVar.m_LRSpace = Val(strXData(intRecordCnt + 4))                                          '左右余白量
            cPublicVar.m_NumFontName = Val(strXData(intRecordCnt + 5))                                      '文字ﾌｫﾝﾄ選択
            cPublicVar.m_NumFontSize = Val(strXData(intRecordCnt + 6))                                      '文字サイズ選択
            intRecordCnt = intRecordCnt + 7

            cPublicVar.m_RegWordTabTC = Val(strXData(intRecordCnt))                                         '定型フレーズタブ選択値
            cPublicVar.m_RegWordTabHF = Val(strXData(intRecordCnt + 1))                                     '定型フレーズタブ選択値(2)

            ' As in the eighth-version loader, the word count comes from RegWordArray's current
            ' bound, not from the file.
            intRegWordNum = cDrawPicture.GetUbound(cPublicVar.RegWordArray, 0)

            intRecordCnt = intRecordCnt + 2
            For intCnt = 0 To 2
                For intNameList = 0 To intRegWordNum - 1
                    ' Column-major: all rows of column 0, then column 1, then column 2.
                    cPublicVar.RegWordArray(intNameList + 1, intCnt) = GetstrText(intRecordCnt)
                Next intNameList
            Next intCnt

            cPrinterSetting.m_FlagPageFolder = CBool(strXData(intRecordCnt))                                '折り可能用紙指定
            cPrinterSetting.m_FlagPageRoll = CBool(strXData(intRecordCnt + 1))                              '連続印刷指定
            cPrinterSetting.m_FlagShowCover = CBool(strXData(intRecordCnt + 2))                             '表紙出力フラグ
            cPublicVar.LayoutType = CType(Val(strXData(intRecordCnt + 3)), cPublicVar.LayoutPage)           '用紙の大きさ、向き

            intRecordCnt = intRecordCnt + 4

            cPublicVar.CoverTitleIndex = Val(strXData(intRecordCnt))                                        '表題

            intRecordCnt = intRecordCnt + 1
            For intNameList = 0 To 9
                cPublicVar.FlagCoverShowCheck(intNameList) = CBool(strXData(intRecordCnt + intNameList))    '項目設定
            Next intNameList

            intRecordCnt = intRecordCnt + 10

            ' The title-candidate count goes through Val and then CShort; a fractional value
            ' rounds.
            nnn = CShort(Val(strXData(intRecordCnt)))
            intRecordCnt = intRecordCnt + 1

            ' The upper bound is the count minus one: 4 gives slots 0 to 3; 0 gives an empty array
            ' whose UBound is -1, so the loop reads nothing; a negative count makes ReDim throw
            ' into the Catch.
            ReDim cPublicVar.CoverTitleCandidates(nnn - 1)

            For intNameList = 0 To UBound(cPublicVar.CoverTitleCandidates)
                cPublicVar.CoverTitleCandidates(intNameList) = GetstrText(intRecordCnt)                     '表題候補一覧
            Next intNameList

            ' The item-candidate count sits at the cursor left by the last title candidate.
            nnn = CShort(Val(strXData(intRecordCnt)))
            intRecordCnt = intRecordCnt + 1

            ReDim cPublicVar.CoverItemCandidates(nnn - 1)

            For intNameList = 0 To UBound(cPublicVar.CoverItemCandidates)
                cPublicVar.CoverItemCandidates(intNameList) = GetstrText(intRecordCnt)                      '項目候補一覧
            Next intNameList

            For intNameList = 0 To 9
                ' The ten item indices follow the item candidates directly, with no count line.
                cPublicVar.CoverItemIndex(intNameList) = Val(strXData(intRecordCnt + intNameList))          '項目初期指定番号
            Next intNameList

            intRecordCnt = intRecordCnt + 10

            For intNameList = 0 To 9
                ' Raw lines: each cover content is one file line, copied without conversion.
                cPublicVar.CoverContents(intNameList) = strXData(intRecordCnt + intNameList)                '項目内容
            Next intNameList

            intRecordCnt = intRecordCnt + 10

            ' Nineteen cover style values at offsets 0 to 18, the same order as the eighth-version
            ' layout.
            cPublicVar.CoverOuterLineIndex = Val(strXData(intRecordCnt))                                    '枠
            cPublicVar.CoverOuterLineBoldIndex = Val(strXData(intRecordCnt + 1))                            '太線
            cPublicVar.CoverTitleFontNameIndex = Val(strXData(intRecordCnt + 2))                            '書体インデックス設定（表題）
            cPublicVar.CoverTitleFontSizeIndex = Val(strXData(intRecordCnt + 3))                            '文字ポイント数設定（表題）
            cPublicVar.CoverTitleFontBoldIndex = Val(strXData(intRecordCnt + 4))                            '太文字設定（表題）
            cPublicVar.CoverTitleUnderLineIndex = Val(strXData(intRecordCnt + 5))                           '下線設定（表題）
            cPublicVar.CoverItemFontNameIndex = Val(strXData(intRecordCnt + 6))                             '書体インデックス設定（項目）
            cPublicVar.CoverItemFontSizeIndex = Val(strXData(intRecordCnt + 7))                             '文字ポイント数設定（項目）
            cPublicVar.CoverItemFontBoldIndex = Val(strXData(intRecordCnt + 8))                             '太文字設定（項目）
            cPublicVar.CoverItemAlignIndex = Val(strXData(intRecordCnt + 9))                                '均等割り付け設定（項目）
            cPublicVar.CoverItemWidthIndex = Val(strXData(intRecordCnt + 10))                               '項目幅
            cPublicVar.CoverItemUnderLineIndex = Val(strXData(intRecordCnt + 11))                           '下線設定（項目）

            cPublicVar.CoverContentsFontNameIndex = Val(strXData(intRecordCnt + 12))                        '書体インデックス設定（内容）
            cPublicVar.CoverContentsFontSizeIndex = Val(strXData(intRecordCnt + 13))                        '文字ポイント数設定（内容）
            cPublicVar.CoverContentsFontBoldIndex = Val(strXData(intRecordCnt + 14))                        '太文字設定（内容）
            cPublicVar.CoverContentsAlignIndex = Val(strXData(intRecordCnt + 15))                           '均等割り付け設定（内容）
            cPublicVar.CoverContentsWidthIndex = Val(strXData(intRecordCnt + 16))                           '内容幅
            cPublicVar.CoverContentsUnderLineIndex = Val(strXData(intRecordCnt + 17))                       '下線設定（内容）
            cPublicVar.FlagCoverPrintOrientation = Val(strXData(intRecordCnt + 18))                         '横向き設定

            intRecordCnt = intRecordCnt + 19

            ' Runs after all cover fields are loaded and before the page records.
            mFileOpenNewest.CheckCoverVar()

            ReDim cPublicVar.tmPageInfo(cPublicVar.m_TotalpageNum)                                          'ページ毎のレイアウト状態数設定
            ' Three lines per page slot, slot 0 included, so m_TotalpageNum of 2 consumes 9 lines.
            For intNameList = 0 To cPublicVar.m_TotalpageNum
                With cPublicVar.tmPageInfo(intNameList)
                    .tmLayoutStyle = Val(strXData(intRecordCnt))                                            'ページ情報
                    .tmSelectedPicSheetNum = Val(strXData(intRecordCnt + 1))
                    .tmFlagSelectedPaper = Val(strXData(intRecordCnt + 2))
                End With
                intRecordCnt = intRecordCnt + 3
            Next intNameList

            ' The last fixed field; after the skip the cursor points at the object data that
            ' ReadObjectInfo reads with first argument 0.
            cPublicVar.m_FlagStepByStepInput = CBool(strXData(intRecordCnt))                                '項目を順番に入力するチェックボックスのフラグ保持
            intRecordCnt = intRecordCnt + 1

            'レコードの書き込み（オブジェクト情報）
            mFileOpenNew.ReadObjectInfo(0, intRecordCnt, VerName)

            'レイアウト設定の読み込み
            mFileOpenNew.MakeAlbumPicThumbNail(tmpAlbumFolderPath, intPicNum)
            ' No further blocks follow the objects in this layout, so the layout settings are read
            ' from the position ReadObjectInfo leaves, after thumbnails are made for intPicNum
            ' pictures.
            mFileOpenNew.SetLayoutSettingData(VerName, intRecordCnt, False)
            mFileOpenNew.SetForOlderVersion()

            cPublicVar.m_AlbumDataFolderPath = tmpAlbumFolderPath
            ' Appends the separator only when the path does not already end with it; an empty path
            ' throws into the Catch.
            If cPublicVar.m_AlbumDataFolderPath.Substring(cPublicVar.m_AlbumDataFolderPath.Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then
                cPublicVar.m_AlbumDataFolderPath = cPublicVar.m_AlbumDataFolderPath & cPublicVar.m_strPathSeparatorChar
            End If

            If CP = True Then
                ' Runs only when CP is True, after all data is in place.
                frmAlbum.OpenSubProc()
            End If

            iRet = 1

        Catch
            ' Fields already assigned keep their new values; nothing restores the previous album.
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            m_intErrorNo = mFileOpenNew.ErrorFaultNO.AnyReason
            'ビープ音を発する
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            'エラーダイアログを表示する
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            iRet = 0
            Exit Function
        End Try

        ' Reached only on success, so this returns 1.
        Return iRet

    End Function

    '----------------------------------------------------------------------------------------------------
    'アルバムファイルオープン（旧バージョン〔旧第６版〕）
    '----------------------------------------------------------------------------------------------------
    Public Function OpenVersionSixthFile(ByVal VerName As String, ByVal tmpAlbumPath As String, ByVal tmpAlbumFolderPath As String, ByVal CP As Boolean) As Integer

        ' Follows OpenVersionSeventhFile's path for a layout without RTF comments: RTF titles,
        ' comments, headers and footers are all set empty instead of read, so the cursor never
        ' passes over RTF text.
        cPublicVar.m_AlbumDataFolderPath = tmpAlbumFolderPath

        'アルバムファイルの内容を保持する領域を設定
        Dim intMaxStrXDataSize As Integer = 8500
        ' A fresh buffer per load; line k of the file lands in strXData(k).
        ReDim strXData(intMaxStrXDataSize)

        'アルバムファイル読込

        Dim intFileNum As Integer
        Dim intNameList As Integer
        Dim intRecordCnt As Integer
        Dim iRet As Integer
        Dim intPicNum As Integer
        Dim intCnt As Integer
        Dim intRegWordNum As Integer

        '-------------------------------------------------------------------------------------------
        '   アルバムファイルの内容を配列に取り込む
        '-------------------------------------------------------------------------------------------
        Try                                                 '読込データ異常
            ' The file number is kept so the read-phase Catch can close it.
            intFileNum = FreeFile()

            FileOpen(intFileNum, tmpAlbumPath, OpenMode.Input)
            intNameList = 1

            'アルバムファイルの内容を一行づつ読み込む
            Do While Not EOF(intFileNum)
                'データ記録領域の不足を検出
                If intNameList > 8500 Then
                    ' One extra slot per line beyond 8500, with earlier lines preserved.
                    intMaxStrXDataSize = intMaxStrXDataSize + 1
                    ReDim Preserve strXData(intMaxStrXDataSize)
                End If

                strXData(intNameList) = LineInput(intFileNum)
                intNameList = intNameList + 1
            Loop

            FileClose(intFileNum)

        Catch
            FileClose(intFileNum)
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            m_intErrorNo = mFileOpenNew.ErrorFaultNO.DataReadFault
            'ビープ音を発する
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            'エラーダイアログを表示する
            frmErrorDialog.ShowDialog()
            ' Lets pending window messages run once the modal dialog closes.
            System.Windows.Forms.Application.DoEvents()
            iRet = 0
            Exit Function
        End Try

        '------------------------------------------------------------------------------------------
        '配列に読み込んだデータをread_objectで書き込む
        '------------------------------------------------------------------------------------------
        Try
            intRecordCnt = 2
            cPublicVar.FlagTYArray = CBool(strXData(intRecordCnt + 1))                                      'ポートレート（縦）指定
            cPublicVar.m_MaxPicNum = Val(strXData(intRecordCnt + 2))                                        '写真枚数
            cPublicVar.m_SelectedTabNum = Val(strXData(intRecordCnt + 3))                                   '選択されているタブ番号保持
            cPublicVar.LastPicNum = Val(strXData(intRecordCnt + 4))                                         '最後に登録された写真番号保持
            cPublicVar.m_TotalpageNum = Val(strXData(intRecordCnt + 5))                                     '合計ページ数記録
            cPublicVar.m_FlagPaperSize = Val(strXData(intRecordCnt + 6))                                    '用紙サイズフラグ

            intPicNum = Val(strXData(intRecordCnt + 7))                                                     'サムネイル画像ファイル名数
            ReDim cPublicVar.PicArray(intPicNum)                                                            '写真のデータファイル名称保持用
            ReDim cPublicVar.TitleArray(intPicNum)                                                          '写真のタイトル保持用
            ReDim cPublicVar.CommentArray(intPicNum)                                                        '写真のコメント保持用
            ReDim cPublicVar.HeaderArray(cPublicVar.m_TotalpageNum)                                         'ヘッダー用文字列
            ReDim cPublicVar.FooterArray(cPublicVar.m_TotalpageNum)                                         'フッター用文字列
            ReDim cPublicVar.RTFCommentArray(intPicNum)                                                     '写真リストのコメント(RTF)
            ReDim cPublicVar.RTFTitleArray(intPicNum)                                                       '写真リストのタイトル(RTF)
            ReDim cPublicVar.RTFHeaderArray(cPublicVar.m_TotalpageNum)                                      '写真リストのヘッダー(RTF)
            ReDim cPublicVar.RTFFooterArray(cPublicVar.m_TotalpageNum)                                      '写真リストのフッター(RTF)

            ' The cursor moves from 2 to 10, the first picture-name line.
            intRecordCnt = intRecordCnt + 8
            '   写真名称の一覧を設定
            For intNameList = 1 To intPicNum
                cPublicVar.PicArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            '   写真のタイトルを設定
            For intNameList = 1 To intPicNum
                ' Only the plain title is read; the RTF title beside it becomes an empty string
                ' without consuming file data.
                cPublicVar.TitleArray(intNameList) = GetstrText(intRecordCnt)
                'RTFタイトル設定
                cPublicVar.RTFTitleArray(intNameList) = String.Empty
            Next intNameList

            '   写真のコメントを設定
            For intNameList = 1 To intPicNum
                ' The same for comments: one GetstrText read per picture, with the RTF comment
                ' left empty.
                cPublicVar.CommentArray(intNameList) = GetstrText(intRecordCnt)
                'RTFコメント設定
                cPublicVar.RTFCommentArray(intNameList) = String.Empty
            Next intNameList

            'ヘッダー文字列設定
            For intNameList = 1 To cPublicVar.m_TotalpageNum
                cPublicVar.HeaderArray(intNameList) = GetstrText(intRecordCnt)
                ' RTF header slots 1 to m_TotalpageNum are emptied; slot 0 stays Nothing.
                cPublicVar.RTFHeaderArray(intNameList) = String.Empty
            Next intNameList

            'フッター文字列設定
            For intNameList = 1 To cPublicVar.m_TotalpageNum
                cPublicVar.FooterArray(intNameList) = GetstrText(intRecordCnt)
                cPublicVar.RTFFooterArray(intNameList) = String.Empty
            Next intNameList

            ' Fixed fields resume at the cursor left by the last footer text.
            cPublicVar.m_SelectedPicSheetNum = Val(strXData(intRecordCnt))                                  '写真シート数選択用
            cPublicVar.m_FlagSelectedPaper = Val(strXData(intRecordCnt + 1))                                '用紙ｻｲｽﾞ選択フラグ
            intRecordCnt = intRecordCnt + 2

            '余白設定
            For intNameList = 0 To 3
                ' Margins take four lines per array, 16 in all.
                cPublicVar.Lmargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            For intNameList = 0 To 3
                cPublicVar.Rmargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            For intNameList = 0 To 3
                cPublicVar.Umargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            For intNameList = 0 To 3
                cPublicVar.Dmargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            'ページ番号情報
            For intNameList = 0 To 3
                ' Seven member-by-member blocks over slots 0 to 3, 28 lines in all.
                cPublicVar.tmNumberInfomation(intNameList).tmFlagShowNumber = CBool(strXData(intRecordCnt + intNameList))
            Next intNameList

            '上下印刷チェック
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmFlagTBSelect = CBool(strXData(intRecordCnt + intNameList))
            Next intNameList

            '位置選択フラグ
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmFlagPosition = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '上下余白
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmTBSpace = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '左右余白
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmLRSpace = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '文字ﾌｫﾝﾄ選択
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmNumFontName = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '文字サイズ選択
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmNumFontSize = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            intRecordCnt = intRecordCnt + 4
            cPublicVar.OptWH = CBool(strXData(intRecordCnt))
            cPublicVar.m_FlagKeisenShow = CBool(strXData(intRecordCnt + 1))                                 '罫線指定
            cPublicVar.m_FlagYohakuShow = CBool(strXData(intRecordCnt + 2))                                 '余白指定

            intRecordCnt = intRecordCnt + 3

            ' Cast to mPicNum.EnumShowSelect without a range check.
            m_TitleShowOneSelect = CType(Val(strXData(intRecordCnt)), mPicNum.EnumShowSelect)               '写真のタイトル表示選択値
            m_CommentShowMultiSelect = Val(strXData(intRecordCnt + 1))                                      '写真のコメント表示選択値
            m_FileExtention = Val(strXData(intRecordCnt + 2))
            m_PicNumFormat = Val(strXData(intRecordCnt + 3))                                                'タイトルの接頭文字選択
            intRecordCnt = intRecordCnt + 4

            m_strPicNumFormatLeft = GetstrText(intRecordCnt)
            m_strPicNumFormatRight = GetstrText(intRecordCnt)
            m_PicStartNum = Val(strXData(intRecordCnt))                                                     '写真のタイトル開始番号
            m_PictureDateFormat = Val(strXData(intRecordCnt + 1))                                           'タイトルの日付接頭文字選択
            m_FlagDatePrefix = CBool(strXData(intRecordCnt + 2))
            intRecordCnt = intRecordCnt + 3
            m_strDatePrefix = GetstrText(intRecordCnt)

            cPublicVar.m_FlagShowNumber = CBool(strXData(intRecordCnt))                                     'ページ番号表示フラグ
            cPublicVar.m_FlagTBSelect = CBool(strXData(intRecordCnt + 1))                                   '上下印刷選択フラグ
            cPublicVar.m_FlagPosition = Val(strXData(intRecordCnt + 2))                                     '位置選択フラグ
            cPublicVar.m_TBSpace = Val(strXData(intRecordCnt + 3))                                          '上下余白量
            cPublicVar.m_LRSpace = Val(strXData(intRecordCnt + 4))                                          '左右余白量
            cPublicVar.m_NumFontName = Val(strXData(intRecordCnt + 5))                                      '文字ﾌｫﾝﾄ選択
            cPublicVar.m_NumFontSize = Val(strXData(intRecordCnt + 6))                                      '文字サイズ選択
            intRecordCnt = intRecordCnt + 7

            ' The two word-tab selections take the two lines after the page-number fields.
            cPublicVar.m_RegWordTabTC = Val(strXData(intRecordCnt))                                         '定型フレーズタブ選択値
            cPublicVar.m_RegWordTabHF = Val(strXData(intRecordCnt + 1))                                     '定型フレーズタブ選択値(2)

            ' The word count again comes from RegWordArray's current bound.
            intRegWordNum = cDrawPicture.GetUbound(cPublicVar.RegWordArray, 0)

            intRecordCnt = intRecordCnt + 2
            For intCnt = 0 To 2
                For intNameList = 0 To intRegWordNum - 1
                    cPublicVar.RegWordArray(intNameList + 1, intCnt) = GetstrText(intRecordCnt)
                Next intNameList
            Next intCnt

            cPrinterSetting.m_FlagPageFolder = CBool(strXData(intRecordCnt))                                '折り可能用紙指定
            cPrinterSetting.m_FlagPageRoll = CBool(strXData(intRecordCnt + 1))                              '連続印刷指定
            cPrinterSetting.m_FlagShowCover = CBool(strXData(intRecordCnt + 2))                             '表紙出力フラグ
            cPublicVar.LayoutType = CType(Val(strXData(intRecordCnt + 3)), cPublicVar.LayoutPage)           '用紙の大きさ、向き

            intRecordCnt = intRecordCnt + 4

            cPublicVar.CoverTitleIndex = Val(strXData(intRecordCnt))                                        '表題

            intRecordCnt = intRecordCnt + 1
            For intNameList = 0 To 9
                cPublicVar.FlagCoverShowCheck(intNameList) = CBool(strXData(intRecordCnt + intNameList))    '項目設定
            Next intNameList

            intRecordCnt = intRecordCnt + 10

            ' The candidate count is read as an Integer through CInt; ReDim below uses the count
            ' minus one as upper bound.
            Dim tmpNum As Integer = CInt(Val(strXData(intRecordCnt)))
            intRecordCnt = intRecordCnt + 1

            ' A count of 0 gives an empty array and no reads; a count below 0 makes ReDim throw
            ' into the Catch.
            ReDim cPublicVar.CoverTitleCandidates(tmpNum - 1)

            For intNameList = 0 To UBound(cPublicVar.CoverTitleCandidates)
                cPublicVar.CoverTitleCandidates(intNameList) = GetstrText(intRecordCnt)                     '表題候補一覧
            Next intNameList

            ' The item-candidate count sits at the cursor left by the last title candidate.
            tmpNum = CInt(Val(strXData(intRecordCnt)))
            intRecordCnt = intRecordCnt + 1

            ReDim cPublicVar.CoverItemCandidates(tmpNum - 1)

            For intNameList = 0 To UBound(cPublicVar.CoverItemCandidates)
                cPublicVar.CoverItemCandidates(intNameList) = GetstrText(intRecordCnt)                      '項目候補一覧
            Next intNameList

            For intNameList = 0 To 9
                cPublicVar.CoverItemIndex(intNameList) = Val(strXData(intRecordCnt + intNameList))          '項目初期指定番号
            Next intNameList

            intRecordCnt = intRecordCnt + 10

            For intNameList = 0 To 9
                ' Raw single lines, copied without conversion.
                cPublicVar.CoverContents(intNameList) = strXData(intRecordCnt + intNameList)                '項目内容
            Next intNameList

            intRecordCnt = intRecordCnt + 10

            ' Nineteen cover style values at offsets 0 to 18.
            cPublicVar.CoverOuterLineIndex = Val(strXData(intRecordCnt))                                    '枠
            cPublicVar.CoverOuterLineBoldIndex = Val(strXData(intRecordCnt + 1))                            '太線
            cPublicVar.CoverTitleFontNameIndex = Val(strXData(intRecordCnt + 2))                            '書体インデックス設定（表題）
            cPublicVar.CoverTitleFontSizeIndex = Val(strXData(intRecordCnt + 3))                            '文字ポイント数設定（表題）
            cPublicVar.CoverTitleFontBoldIndex = Val(strXData(intRecordCnt + 4))                            '太文字設定（表題）
            cPublicVar.CoverTitleUnderLineIndex = Val(strXData(intRecordCnt + 5))                           '下線設定（表題）
            cPublicVar.CoverItemFontNameIndex = Val(strXData(intRecordCnt + 6))                             '書体インデックス設定（項目）
            cPublicVar.CoverItemFontSizeIndex = Val(strXData(intRecordCnt + 7))                             '文字ポイント数設定（項目）
            cPublicVar.CoverItemFontBoldIndex = Val(strXData(intRecordCnt + 8))                             '太文字設定（項目）
            cPublicVar.CoverItemAlignIndex = Val(strXData(intRecordCnt + 9))                                '均等割り付け設定（項目）
            cPublicVar.CoverItemWidthIndex = Val(strXData(intRecordCnt + 10))                               '項目幅
            cPublicVar.CoverItemUnderLineIndex = Val(strXData(intRecordCnt + 11))                           '下線設定（項目）

            cPublicVar.CoverContentsFontNameIndex = Val(strXData(intRecordCnt + 12))                        '書体インデックス設定（内容）
            cPublicVar.CoverContentsFontSizeIndex = Val(strXData(intRecordCnt + 13))                        '文字ポイント数設定（内容）
            cPublicVar.CoverContentsFontBoldIndex = Val(strXData(intRecordCnt + 14))                        '太文字設定（内容）
            cPublicVar.CoverContentsAlignIndex = Val(strXData(intRecordCnt + 15))                           '均等割り付け設定（内容）
            cPublicVar.CoverContentsWidthIndex = Val(strXData(intRecordCnt + 16))                           '内容幅
            cPublicVar.CoverContentsUnderLineIndex = Val(strXData(intRecordCnt + 17))                       '下線設定（内容）
            cPublicVar.FlagCoverPrintOrientation = Val(strXData(intRecordCnt + 18))                         '横向き設定

            intRecordCnt = intRecordCnt + 19

            ' Runs after all cover fields are loaded, before the page records.
            mFileOpenNewest.CheckCoverVar()

            ReDim cPublicVar.tmPageInfo(cPublicVar.m_TotalpageNum)                                          'ページ毎のレイアウト状態数設定
            ' Three lines per page slot from 0 to m_TotalpageNum.
            For intNameList = 0 To cPublicVar.m_TotalpageNum
                With cPublicVar.tmPageInfo(intNameList)
                    .tmLayoutStyle = Val(strXData(intRecordCnt))                                            'ページ情報
                    .tmSelectedPicSheetNum = Val(strXData(intRecordCnt + 1))
                    .tmFlagSelectedPaper = Val(strXData(intRecordCnt + 2))
                End With
                intRecordCnt = intRecordCnt + 3
            Next intNameList

            ' The last fixed field before the object data read with first argument 0.
            cPublicVar.m_FlagStepByStepInput = CBool(strXData(intRecordCnt))                                '項目を順番に入力するチェックボックスのフラグ保持
            intRecordCnt = intRecordCnt + 1

            'レコードの書き込み（オブジェクト情報）
            mFileOpenNew.ReadObjectInfo(0, intRecordCnt, VerName)

            'レイアウト設定の読み込み
            mFileOpenNew.MakeAlbumPicThumbNail(tmpAlbumFolderPath, intPicNum)
            ' Layout settings are read from the position left by ReadObjectInfo, after the
            ' thumbnails are made.
            mFileOpenNew.SetLayoutSettingData(VerName, intRecordCnt, False)
            mFileOpenNew.SetForOlderVersion()

            cPublicVar.m_AlbumDataFolderPath = tmpAlbumFolderPath
            ' The separator is appended only when missing.
            If cPublicVar.m_AlbumDataFolderPath.Substring(cPublicVar.m_AlbumDataFolderPath.Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then
                cPublicVar.m_AlbumDataFolderPath = cPublicVar.m_AlbumDataFolderPath & cPublicVar.m_strPathSeparatorChar
            End If

            ' OpenSubProc runs only when CP is True.
            If CP = True Then
                frmAlbum.OpenSubProc()
            End If

            iRet = 1

        Catch
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            ' Parse-phase failures are reported with AnyReason.
            m_intErrorNo = mFileOpenNew.ErrorFaultNO.AnyReason
            'ビープ音を発する
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            'エラーダイアログを表示する
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            iRet = 0
            Exit Function
        End Try

        ' Reached only on success, so this returns 1.
        Return iRet

    End Function

    '----------------------------------------------------------------------------------------------------
    'アルバムファイルオープン（旧バージョン〔旧第５版〕Ex）
    '----------------------------------------------------------------------------------------------------
    Public Function OpenVersionFifthFileEx(ByVal VerName As String, ByVal tmpAlbumPath As String, ByVal tmpAlbumFolderPath As String, ByVal CP As Boolean) As Integer

        ' Loads a layout whose header lacks the selected-tab line and which stores RTF titles,
        ' headers and footers beside the plain texts. It reads ten word texts into column 0 only,
        ' builds every page record from one set of values instead of reading them, and uses
        ' ResetAlbumTotalObject and mFileOpenOldest.SetLayoutSettingDataOldest where the newer
        ' loaders call ReadObjectInfo and SetLayoutSettingData.
        cPublicVar.m_AlbumDataFolderPath = tmpAlbumFolderPath

        'アルバムファイルの内容を保持する領域を設定
        Dim intMaxStrXDataSize As Integer = 8500
        ' A fresh buffer per load; line k of the file lands in strXData(k).
        ReDim strXData(intMaxStrXDataSize)

        'アルバムファイル読込

        Dim intFileNum As Integer
        Dim intNameList As Integer
        Dim intRecordCnt As Integer
        Dim iRet As Integer
        Dim intPicNum As Integer

        '-------------------------------------------------------------------------------------------
        '   アルバムファイルの内容を配列に取り込む
        '-------------------------------------------------------------------------------------------
        Try                                                 '読込データ異常
            intFileNum = FreeFile()

            ' A missing or locked file throws here and is reported with DataReadFault.
            FileOpen(intFileNum, tmpAlbumPath, OpenMode.Input)
            intNameList = 1

            'アルバムファイルの内容を一行づつ読み込む
            Do While Not EOF(intFileNum)
                'データ記録領域の不足を検出
                If intNameList > 8500 Then
                    ' One extra slot per line beyond 8500, with earlier lines preserved.
                    intMaxStrXDataSize = intMaxStrXDataSize + 1
                    ReDim Preserve strXData(intMaxStrXDataSize)
                End If

                strXData(intNameList) = LineInput(intFileNum)
                intNameList = intNameList + 1
            Loop

            ' Closed before parsing, so the parse Catch has no file to close.
            FileClose(intFileNum)

        Catch
            FileClose(intFileNum)
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            m_intErrorNo = mFileOpenNew.ErrorFaultNO.DataReadFault
            'ビープ音を発する
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            'エラーダイアログを表示する
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            iRet = 0
            ' Exit Function returns the never-assigned implicit result, 0.
            Exit Function
        End Try

        '------------------------------------------------------------------------------------------
        '配列に読み込んだデータをread_objectで書き込む
        '------------------------------------------------------------------------------------------
        Try
            intRecordCnt = 2
            cPublicVar.FlagTYArray = CBool(strXData(intRecordCnt + 1))                                      'ポートレート（縦）指定
            cPublicVar.m_MaxPicNum = Val(strXData(intRecordCnt + 2))                                        '写真枚数
            ' m_SelectedTabNum is not read in this layout, so it keeps the value it held before
            ' this call; the page records built further down copy it into tmPageInfo(0).
            cPublicVar.LastPicNum = Val(strXData(intRecordCnt + 3))                                         '最後に登録された写真番号保持
            cPublicVar.m_TotalpageNum = Val(strXData(intRecordCnt + 4))                                     '合計ページ数記録
            cPublicVar.m_FlagPaperSize = Val(strXData(intRecordCnt + 5))                                    '用紙サイズフラグ

            intPicNum = Val(strXData(intRecordCnt + 6))                                                     'サムネイル画像ファイル名数
            ReDim cPublicVar.PicArray(intPicNum)                                                            '写真のデータファイル名称保持用
            ReDim cPublicVar.TitleArray(intPicNum)                                                          '写真のタイトル保持用
            ' Unlike the seventh and sixth layouts, RTF titles are stored in this file and read
            ' below.
            ReDim cPublicVar.RTFTitleArray(intPicNum)                                                       '写真のRTFタイトル保持用
            ReDim cPublicVar.CommentArray(intPicNum)                                                        '写真のコメント保持用
            ReDim cPublicVar.HeaderArray(cPublicVar.m_TotalpageNum)                                         'ヘッダー用文字列
            ReDim cPublicVar.FooterArray(cPublicVar.m_TotalpageNum)                                         'フッター用文字列
            ReDim cPublicVar.RTFHeaderArray(cPublicVar.m_TotalpageNum)                                      '写真リストのヘッダー(RTF)
            ReDim cPublicVar.RTFFooterArray(cPublicVar.m_TotalpageNum)                                      '写真リストのフッター(RTF)
            ReDim cPublicVar.RTFCommentArray(intPicNum)                                                     '写真リストのコメント(RTF)

            'RTFタイトル、コメント初期化
            For intNameList = 1 To intPicNum
                ' Slots 1 to intPicNum and 1 to m_TotalpageNum are set empty before the reads;
                ' each is then assigned again from the file below, and slot 0 of every array stays
                ' Nothing.
                cPublicVar.RTFTitleArray(intNameList) = String.Empty
                cPublicVar.RTFCommentArray(intNameList) = String.Empty
            Next intNameList

            For intNameList = 1 To cPublicVar.m_TotalpageNum
                cPublicVar.RTFHeaderArray(intNameList) = String.Empty
                cPublicVar.RTFFooterArray(intNameList) = String.Empty
            Next

            ' Seven header lines, so the cursor moves from 2 to 9, where picture names begin.
            intRecordCnt = intRecordCnt + 7
            '   写真名称の一覧を設定
            For intNameList = 1 To intPicNum
                cPublicVar.PicArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            '   写真のタイトルを設定
            For intNameList = 1 To intPicNum
                cPublicVar.TitleArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            '   写真のRTFタイトルを設定
            For intNameList = 1 To intPicNum
                ' RTF titles sit between plain titles and plain comments, one per picture.
                cPublicVar.RTFTitleArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            '   写真のコメントを設定
            For intNameList = 1 To intPicNum
                cPublicVar.CommentArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList
            'RTFコメント
            For intNameList = 1 To intPicNum
                ' RTF comments follow all plain comments.
                cPublicVar.RTFCommentArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            'ヘッダー文字列設定
            For intNameList = 1 To cPublicVar.m_TotalpageNum
                ' Order per page block: all headers, all RTF headers, all footers, all RTF
                ' footers, one text per page each.
                cPublicVar.HeaderArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            'RTFヘッダー文字列設定
            For intNameList = 1 To cPublicVar.m_TotalpageNum
                cPublicVar.RTFHeaderArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            'フッター文字列設定
            For intNameList = 1 To cPublicVar.m_TotalpageNum
                cPublicVar.FooterArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            'RTFフッター文字列設定
            For intNameList = 1 To cPublicVar.m_TotalpageNum
                cPublicVar.RTFFooterArray(intNameList) = GetstrText(intRecordCnt)
            Next intNameList

            ' Fixed fields resume at the cursor left by the last RTF footer; these two values also
            ' seed every page record below.
            cPublicVar.m_SelectedPicSheetNum = Val(strXData(intRecordCnt))                                  '写真シート数選択用
            cPublicVar.m_FlagSelectedPaper = Val(strXData(intRecordCnt + 1))                                '用紙ｻｲｽﾞ選択フラグ
            intRecordCnt = intRecordCnt + 2

            '余白設定
            For intNameList = 0 To 3
                ' Margins take four lines per array, 16 in all.
                cPublicVar.Lmargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            For intNameList = 0 To 3
                cPublicVar.Rmargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            For intNameList = 0 To 3
                cPublicVar.Umargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            For intNameList = 0 To 3
                cPublicVar.Dmargin(intNameList) = Val(strXData(intRecordCnt + intNameList))
            Next intNameList
            intRecordCnt = intRecordCnt + 4

            'ページ番号情報
            For intNameList = 0 To 3
                ' Seven member-by-member blocks over slots 0 to 3, 28 lines in all.
                cPublicVar.tmNumberInfomation(intNameList).tmFlagShowNumber = CBool(strXData(intRecordCnt + intNameList))
            Next intNameList

            '上下印刷チェック
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmFlagTBSelect = CBool(strXData(intRecordCnt + intNameList))
            Next intNameList

            '位置選択フラグ
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmFlagPosition = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '上下余白
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmTBSpace = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '左右余白
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmLRSpace = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '文字ﾌｫﾝﾄ選択
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmNumFontName = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            '文字サイズ選択
            intRecordCnt = intRecordCnt + 4
            For intNameList = 0 To 3
                cPublicVar.tmNumberInfomation(intNameList).tmNumFontSize = Val(strXData(intRecordCnt + intNameList))
            Next intNameList

            intRecordCnt = intRecordCnt + 4
            cPublicVar.OptWH = CBool(strXData(intRecordCnt))
            cPublicVar.m_FlagKeisenShow = CBool(strXData(intRecordCnt + 1))                                 '罫線指定
            cPublicVar.m_FlagYohakuShow = CBool(strXData(intRecordCnt + 2))                                 '余白指定

            intRecordCnt = intRecordCnt + 3

            ' Cast to mPicNum.EnumShowSelect without a range check.
            m_TitleShowOneSelect = CType(Val(strXData(intRecordCnt)), mPicNum.EnumShowSelect)               '写真のタイトル表示選択値
            m_CommentShowMultiSelect = Val(strXData(intRecordCnt + 1))                                      '写真のコメント表示選択値
            m_FileExtention = Val(strXData(intRecordCnt + 2))
            m_PicNumFormat = Val(strXData(intRecordCnt + 3))                                                'タイトルの接頭文字選択
            intRecordCnt = intRecordCnt + 4

            ' Two texts in a row, then three fixed fields read from the cursor they leave.
            m_strPicNumFormatLeft = GetstrText(intRecordCnt)
            m_strPicNumFormatRight = GetstrText(intRecordCnt)
            m_PicStartNum = Val(strXData(intRecordCnt))                                                     '写真のタイトル開始番号
            m_PictureDateFormat = Val(strXData(intRecordCnt + 1))                                           'タイトルの日付接頭文字選択
            m_FlagDatePrefix = CBool(strXData(intRecordCnt + 2))
            intRecordCnt = intRecordCnt + 3
            m_strDatePrefix = GetstrText(intRecordCnt)

            cPublicVar.m_FlagShowNumber = CBool(strXData(intRecordCnt))                                     'ページ番号表示フラグ
            cPublicVar.m_FlagTBSelect = CBool(strXData(intRecordCnt + 1))                                   '上下印刷選択フラグ
            cPublicVar.m_FlagPosition = Val(strXData(intRecordCnt + 2))                                     '位置選択フラグ
            cPublicVar.m_TBSpace = Val(strXData(intRecordCnt + 3))                                          '上下余白量
            cPublicVar.m_LRSpace = Val(strXData(intRecordCnt + 4))                                          '左右余白量
            cPublicVar.m_NumFontName = Val(strXData(intRecordCnt + 5))                                      '文字ﾌｫﾝﾄ選択
            cPublicVar.m_NumFontSize = Val(strXData(intRecordCnt + 6))                                      '文字サイズ選択
            intRecordCnt = intRecordCnt + 7

            ' This layout has no word-tab selection lines and stores exactly ten word texts, all
            ' for column 0 rows 1 to 10. Columns 1 and 2 are not touched and keep their earlier
            ' contents, so RegWordArray must already reach row 10.
            Dim intRegWordCount As Integer = 10
            For intNameList = 0 To intRegWordCount - 1
                cPublicVar.RegWordArray(intNameList + 1, 0) = GetstrText(intRecordCnt)
            Next

            ' The printer flags start at the cursor left by the tenth word text.
            cPrinterSetting.m_FlagPageFolder = CBool(strXData(intRecordCnt))                                '折り可能用紙指定
            cPrinterSetting.m_FlagPageRoll = CBool(strXData(intRecordCnt + 1))                              '連続印刷指定
            cPrinterSetting.m_FlagShowCover = CBool(strXData(intRecordCnt + 2))                             '表紙出力フラグ
            cPublicVar.LayoutType = CType(Val(strXData(intRecordCnt + 3)), cPublicVar.LayoutPage)           '用紙の大きさ、向き

            intRecordCnt = intRecordCnt + 4

            cPublicVar.CoverTitleIndex = Val(strXData(intRecordCnt))                                        '表題

            intRecordCnt = intRecordCnt + 1
            For intNameList = 0 To 9
                ' Ten cover check flags fill slots 0 to 9.
                cPublicVar.FlagCoverShowCheck(intNameList) = CBool(strXData(intRecordCnt + intNameList))    '項目設定
            Next intNameList

            intRecordCnt = intRecordCnt + 10

            Dim tmpNum As Integer = CInt(Val(strXData(intRecordCnt)))
            intRecordCnt = intRecordCnt + 1

            ' The count minus one is the upper bound; 0 gives an empty array, and a negative count
            ' throws into the Catch.
            ReDim cPublicVar.CoverTitleCandidates(tmpNum - 1)

            For intNameList = 0 To UBound(cPublicVar.CoverTitleCandidates)
                cPublicVar.CoverTitleCandidates(intNameList) = GetstrText(intRecordCnt)                     '表題候補一覧
            Next intNameList

            ' The item-candidate count sits at the cursor left by the last title candidate.
            tmpNum = CInt(Val(strXData(intRecordCnt)))
            intRecordCnt = intRecordCnt + 1

            ReDim cPublicVar.CoverItemCandidates(tmpNum - 1)

            For intNameList = 0 To UBound(cPublicVar.CoverItemCandidates)
                cPublicVar.CoverItemCandidates(intNameList) = GetstrText(intRecordCnt)                      '項目候補一覧
            Next intNameList

            For intNameList = 0 To 9
                ' The ten item indices follow the item candidates directly.
                cPublicVar.CoverItemIndex(intNameList) = Val(strXData(intRecordCnt + intNameList))          '項目初期指定番号
            Next intNameList

            intRecordCnt = intRecordCnt + 10

            For intNameList = 0 To 9
                ' Raw single lines, copied without conversion.
                cPublicVar.CoverContents(intNameList) = strXData(intRecordCnt + intNameList)                '項目内容
            Next intNameList

            intRecordCnt = intRecordCnt + 10

            ' Nineteen cover style values at offsets 0 to 18; the one at offset 18 is replaced
            ' further down.
            cPublicVar.CoverOuterLineIndex = Val(strXData(intRecordCnt))                                    '枠
            cPublicVar.CoverOuterLineBoldIndex = Val(strXData(intRecordCnt + 1))                            '太線
            cPublicVar.CoverTitleFontNameIndex = Val(strXData(intRecordCnt + 2))                            '書体インデックス設定（表題）
            cPublicVar.CoverTitleFontSizeIndex = Val(strXData(intRecordCnt + 3))                            '文字ポイント数設定（表題）
            cPublicVar.CoverTitleFontBoldIndex = Val(strXData(intRecordCnt + 4))                            '太文字設定（表題）
            cPublicVar.CoverTitleUnderLineIndex = Val(strXData(intRecordCnt + 5))                           '下線設定（表題）
            cPublicVar.CoverItemFontNameIndex = Val(strXData(intRecordCnt + 6))                             '書体インデックス設定（項目）
            cPublicVar.CoverItemFontSizeIndex = Val(strXData(intRecordCnt + 7))                             '文字ポイント数設定（項目）
            cPublicVar.CoverItemFontBoldIndex = Val(strXData(intRecordCnt + 8))                             '太文字設定（項目）
            cPublicVar.CoverItemAlignIndex = Val(strXData(intRecordCnt + 9))                                '均等割り付け設定（項目）
            cPublicVar.CoverItemWidthIndex = Val(strXData(intRecordCnt + 10))                               '項目幅
            cPublicVar.CoverItemUnderLineIndex = Val(strXData(intRecordCnt + 11))                           '下線設定（項目）

            cPublicVar.CoverContentsFontNameIndex = Val(strXData(intRecordCnt + 12))                        '書体インデックス設定（内容）
            cPublicVar.CoverContentsFontSizeIndex = Val(strXData(intRecordCnt + 13))                        '文字ポイント数設定（内容）
            cPublicVar.CoverContentsFontBoldIndex = Val(strXData(intRecordCnt + 14))                        '太文字設定（内容）
            cPublicVar.CoverContentsAlignIndex = Val(strXData(intRecordCnt + 15))                           '均等割り付け設定（内容）
            cPublicVar.CoverContentsWidthIndex = Val(strXData(intRecordCnt + 16))                           '内容幅
            cPublicVar.CoverContentsUnderLineIndex = Val(strXData(intRecordCnt + 17))                       '下線設定（内容）
            cPublicVar.FlagCoverPrintOrientation = Val(strXData(intRecordCnt + 18))                         '横向き設定

            intRecordCnt = intRecordCnt + 19

            ' Runs after all cover fields are loaded and before the page records are built.
            mFileOpenNewest.CheckCoverVar()

            ' tmPageInfo gets slots 0 to m_TotalpageNum, but this layout stores no page records.
            ReDim cPublicVar.tmPageInfo(cPublicVar.m_TotalpageNum)                                          'ページ毎のレイアウト状態数設定

            '初期設定
            cPublicVar.tmPageInfo(0).tmLayoutStyle = cPublicVar.m_SelectedTabNum                            'ページ情報
            ' Page 0 is built from the selected-tab value and the sheet and paper values read
            ' after the footer texts. The loop then assigns that record to every page from 1 to
            ' m_TotalpageNum, so all pages share one layout.
            cPublicVar.tmPageInfo(0).tmSelectedPicSheetNum = cPublicVar.m_SelectedPicSheetNum
            cPublicVar.tmPageInfo(0).tmFlagSelectedPaper = cPublicVar.m_FlagSelectedPaper
            For intNameList = 1 To cPublicVar.m_TotalpageNum
                cPublicVar.tmPageInfo(intNameList) = cPublicVar.tmPageInfo(0)
            Next intNameList

            ' Overwrites the orientation flag read at offset 18 of the cover styles with
            ' cPageAttribute.GetDefaultFlagTY(), so that file value has no effect after this
            ' point.
            cPublicVar.FlagCoverPrintOrientation = cPageAttribute.GetDefaultFlagTY()

            ' With no object records in this layout, ResetAlbumTotalObject receives the picture
            ' count, and the cursor goes straight from the cover styles to the layout settings.
            cAlbumObjectArray.ResetAlbumTotalObject(intPicNum)

            ' Thumbnails for intPicNum pictures are made from the folder path as passed.
            mFileOpenNew.MakeAlbumPicThumbNail(tmpAlbumFolderPath, intPicNum)

            'レイアウト設定の読み込み
            mFileOpenOldest.SetLayoutSettingDataOldest(VerName, intRecordCnt)
            ' Runs after SetLayoutSettingDataOldest has read the layout settings at the cursor
            ' left by the cover styles, as the last helper step.
            mFileOpenNew.SetForOlderVersion()

            cPublicVar.m_AlbumDataFolderPath = tmpAlbumFolderPath
            ' The separator is appended only when the path does not already end with it; an empty
            ' path throws into the Catch.
            If cPublicVar.m_AlbumDataFolderPath.Substring(cPublicVar.m_AlbumDataFolderPath.Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then
                cPublicVar.m_AlbumDataFolderPath = cPublicVar.m_AlbumDataFolderPath & cPublicVar.m_strPathSeparatorChar
            End If

            If CP = True Then
                ' Runs only when CP is True, after all data is in place.
                frmAlbum.OpenSubProc()
            End If

            iRet = 1

        Catch
            ' Fields already assigned keep their new values; nothing restores the previous album.
            cAlbumLayout.m_FlagDraw = False
            frmAlbum.Cursor = Cursors.Default
            m_intErrorNo = mFileOpenNew.ErrorFaultNO.AnyReason
            'ビープ音を発する
            cAPIFunctions.MessageBeep(cAPIFunctions.MB_ICONEXCLAMATION)
            'エラーダイアログを表示する
            frmErrorDialog.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            iRet = 0
            Exit Function
        End Try

        ' Reached only on success, so this returns 1.
        Return iRet

    End Function

End Module
