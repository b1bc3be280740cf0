''' <summary>
''' Keeps the album group tabs and the per-group data arrays in cAlbumMultiShow in step.
''' </summary>
Module cAlbumGroupNum

    ''' <summary>
    ''' Prepares the drawing-object collections and arrays of tab tmpTabIndex for tmpTotalKosu + 1
    ''' slots. Collections are emptied and arrays resized.
    ''' </summary>
    Private Sub SecureObject(ByVal tmpTabIndex As Integer, ByVal tmpTotalKosu As Integer)
        ' Any failing statement is skipped and the next one runs, so no error reaches the caller
        ' from this routine.
        On Error Resume Next
        Dim i As Integer
        Dim j As Integer
        'カラムオブジェクトの領域をそれぞれnew
        For j = 0 To 1
            ' Each tab keeps two Hashtables for each drawing-object kind, at j = 0 and j = 1, and
            ' all seventeen kinds below follow the same pattern. A missing table is created. An
            ' existing one is emptied in place, so any other reference to that same Hashtable
            ' object also sees it empty. Both levels must exist: tmpTabIndex must be a valid slot
            ' of each outer array, and its inner array must reach index 1.
            If tempAlbumcolYokoTextBox(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolYokoTextBox(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolYokoTextBox(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolTateTextBox(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolTateTextBox(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolTateTextBox(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolArrow(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolArrow(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolArrow(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolEllipse(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolEllipse(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolEllipse(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolRect(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolRect(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolRect(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolLine(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolLine(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolLine(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolBrackets(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolBrackets(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolBrackets(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolCurlyBrace(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolCurlyBrace(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolCurlyBrace(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolLeftBracket(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolLeftBracket(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolLeftBracket(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolClipPic(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolClipPic(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolClipPic(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolLineBalloon(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolLineBalloon(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolLineBalloon(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolPolygon(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolPolygon(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolPolygon(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolPole(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolPole(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolPole(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolGroup(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolGroup(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolGroup(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolMeasure(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolMeasure(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolMeasure(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolLead(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolLead(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolLead(tmpTabIndex)(j).Clear()
            End If
            If tempAlbumcolAddLine(tmpTabIndex)(j) Is Nothing Then
                tempAlbumcolAddLine(tmpTabIndex)(j) = New Hashtable
            Else
                tempAlbumcolAddLine(tmpTabIndex)(j).Clear()
            End If
        Next j
        ' Only the Hashtables above are emptied. This loop keeps every array element below the new
        ' length, so old drawing objects in slots 0 to tmpTotalKosu stay, and slots past the new
        ' length are dropped when an array shrinks. Example: an array of length 13 resized for a
        ' single page of 6 gets length 7 and loses slots 7 to 12.
        For j = 0 To 1
            ' Length tmpTotalKosu + 1 makes indices 0 to tmpTotalKosu valid, the same upper bound
            ' the caller gives the ReDim arrays. Array.Resize keeps existing elements and creates
            ' the array when it is Nothing. Example: 2 pages of 3 x 2 give 12, so length 13.
            System.Array.Resize(tempAlbumYokoTextBoxArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            ' Each array kind in this loop matches a Hashtable kind in the first loop, so the two
            ' loops cover the same seventeen object kinds for both values of j.
            System.Array.Resize(tempAlbumTateTextBoxArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumArrowArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumEllipseArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumRectArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumLineArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumBracketsArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumCurlyBraceArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumLeftBracketArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumClipPicArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumLineBalloonArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumPolygonArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumPoleArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumGroupArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumMeasureArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumLeadArray(tmpTabIndex)(j), tmpTotalKosu + 1)
            System.Array.Resize(tempAlbumAddLineArray(tmpTabIndex)(j), tmpTotalKosu + 1)
        Next
    End Sub

    ''' <summary>
    ''' Adds or removes tab pages until their count equals m_AlbumTabNum. New pages go at the end,
    ''' and the pages beyond the requested count are removed.
    ''' </summary>
    Public Sub SetCustomTabControlTabNum(ByVal TabControl1 As CustomTabControl, ByVal CanvasControl As Object, ByVal frm As Object)
        ' The same counter adds pages counting up and removes pages counting down.
        Dim ii As Integer
        Dim intTabCnt As Integer
        ' When the counts already match, nothing is touched, including FlagTab and the selection.
        If m_AlbumTabNum = TabControl1.TabPages.Count Then
            Exit Sub
        End If
        ' FlagTab is True only while pages are being added or removed, and it is set back to False
        ' after the branches. If an exception is raised in between, that reset is skipped and the
        ' flag is still True after the message is shown.
        Try
            ' Late-bound: frm must expose a writable FlagTab. If it does not, the exception goes
            ' to the message box below.
            frm.FlagTab = True
            ' The count is read once before any change, so both branches and the removal loop work
            ' from the starting count rather than from the live count, which changes as pages are
            ' removed.
            intTabCnt = TabControl1.TabPages.Count
            '指定数が現在の数より大きい場合は=====================
            If intTabCnt < m_AlbumTabNum Then
                'タブページオブジェクトを登録数より1つ分多く定義
                Dim btbGroupData(0 To m_AlbumTabNum - intTabCnt - 1) As TabPage
                '新規追加するタブページの数の分繰り返し
                For ii = 0 To cDrawPicture.GetUbound(btbGroupData, 0)
                    ' The local array has m_AlbumTabNum - intTabCnt elements, one for each page to
                    ' add. Example: with 2 pages and m_AlbumTabNum = 5 its bounds are 0 To 2, so
                    ' three gray pages are appended as indices 2, 3 and 4.
                    btbGroupData(ii) = New TabPage
                    'タブコントロールに各タブページを追加
                    TabControl1.TabPages.Add(btbGroupData(ii))
                    ' The last page is the one just added.
                    TabControl1.TabPages.Item(TabControl1.TabPages.Count - 1).BackColor = Color.Gray
                Next ii
            ElseIf intTabCnt > m_AlbumTabNum Then 'タブページ数が指定数より多い場合は====================
                'アクティブなタブページが削除される範囲にある場合
                '先頭のタブページをアクティブにする
                If m_AlbumTabIndex >= m_AlbumTabNum And m_AlbumTabIndex <= intTabCnt - 1 Then
                    ' The selection moves to the first page only when the active index lies in the
                    ' range about to be removed. Example: 5 pages cut to 3 with m_AlbumTabIndex =
                    ' 3 or 4 sets both the control's selection and m_AlbumTabIndex to 0, while
                    ' index 1 is left as it is. This happens before any page is removed.
                    TabControl1.SelectedIndex = 0
                    m_AlbumTabIndex = 0
                End If
                '指定数より多いタブページを削除する
                For ii = intTabCnt - 1 To m_AlbumTabNum Step -1
                    ' Pages are removed from the last index downward, so each index still refers
                    ' to a page that exists. Example: 5 pages cut to 3 removes index 4 and then
                    ' index 3, which leaves 0 to 2.
                    TabControl1.TabPages.Remove(TabControl1.TabPages(ii))
                Next ii
            End If
            ' Reached only when every step above completed without an exception.
            frm.FlagTab = False
        Catch ex As Exception
            ' Errors are shown as a warning and not rethrown.
            MessageBox.Show(ex.Message, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    '各タブのグループデータの初期タブテキストを設定する
    Public Sub InitializeTabPageText(ByVal TabControl1 As CustomTabControl)
        Dim ii As Integer
        ' For each index, the group name is set before the tab text of the same index is
        ' refreshed.
        For ii = 0 To m_AlbumTabNum - 1
            ' With m_AlbumTabNum zero or less the loop body never runs. The name comes from
            ' GetDefaultGroupFolderName with the same index, which is also the value used to build
            ' each group's data folder path at the end of SetNewAlbumGroupDataByCopyGroup1Data.
            SetAlbumGroupName(ii, GetDefaultGroupFolderName(ii))
            SetTabPageText(TabControl1, ii, True, False)
        Next
    End Sub

    ''' <summary>
    ''' Builds group Index as a copy of group 0's settings, with empty pictures, titles, comments,
    ''' headers and footers. With Index = 0 the group's own contents are blanked. Index must already
    ''' be a valid slot in every per-group array written here.
    ''' </summary>
    Public Sub SetNewAlbumGroupDataByCopyGroup1Data(ByVal Index As Integer)
        ' ii indexes the slot, page and first-dimension loops. jj and kk are used only for the
        ' four-dimensional layout arrays.
        Dim ii As Integer
        Dim jj As Integer
        Dim kk As Integer
        ' Group 0 is the source for every copied setting.
        Dim SrcIndex As Integer = 0
        ' Group 0's layout type decides whether the new group gets one page or two. It is also
        ' copied to the new group further down, so the stored layout agrees with the sizes chosen
        ' here.
        Dim wLayout As cPublicVar.LayoutPage
        Dim wonTotalPageNum As Integer
        Dim wTotalPageNum As Integer
        Dim wTotalKosu As Integer
        Dim wMaxPicInPage As Integer

        Dim tateNum As Integer
        Dim yokoNum As Integer

        wLayout = cAlbumMultiShow.tempAlbumLayoutType(SrcIndex)

        'ページ１枚あたりの最大写真枚数を取得する
        tateNum = cPublicVar.tmStyle(cAlbumMultiShow.tempAlbumPageInfo(SrcIndex)(0).tmLayoutStyle, cAlbumMultiShow.tempAlbumPageInfo(SrcIndex)(0).tmSelectedPicSheetNum, cAlbumMultiShow.tempAlbumPageInfo(SrcIndex)(0).tmFlagSelectedPaper).tmTatenum
        ' Rows and columns come from the cPublicVar.tmStyle entry selected by group 0's first page
        ' info: its layout style, its sheet count and its paper flag.
        yokoNum = cPublicVar.tmStyle(cAlbumMultiShow.tempAlbumPageInfo(SrcIndex)(0).tmLayoutStyle, cAlbumMultiShow.tempAlbumPageInfo(SrcIndex)(0).tmSelectedPicSheetNum, cAlbumMultiShow.tempAlbumPageInfo(SrcIndex)(0).tmFlagSelectedPaper).tmYokonum
        ' Number of picture slots on one page. Example: 3 rows by 2 columns give 6.
        wMaxPicInPage = tateNum * yokoNum


        ' wTotalKosu later serves as the upper bound of every slot array, and wTotalPageNum as the
        ' upper bound of every page array. Example: with 6 slots a page, a single page gives slot
        ' arrays 0 To 6 and page arrays 0 To 1. A double page gives 0 To 12 and 0 To 2.
        If wLayout = cPublicVar.LayoutPage.SinglePage Then
            wonTotalPageNum = 1
            wTotalPageNum = 1
            wTotalKosu = wMaxPicInPage
        Else
            ' This branch tests the global cPublicVar.LayoutType, not group 0's wLayout. Both
            ' double-page cases give 2 pages and 2 * wMaxPicInPage slots, and differ only in
            ' wonTotalPageNum (1 or 0), which is stored in tempAlbumPageNumL.
            If cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
                wonTotalPageNum = 1
                wTotalPageNum = 2
                wTotalKosu = 2 * wMaxPicInPage
            Else
                wonTotalPageNum = 0
                wTotalPageNum = 2
                wTotalKosu = 2 * wMaxPicInPage
            End If
        End If

        '初期設定ファイルでデフォルト設定の場合、米印チェックを設定
        cAlbumMultiShow.tempAlbumFlagTYArray(Index) = cAlbumMultiShow.tempAlbumFlagTYArray(SrcIndex)

        ''グループごとの領域を設定
        '入力枚数
        cAlbumMultiShow.tempAlbumSelectedTabNum(Index) = cAlbumMultiShow.tempAlbumSelectedTabNum(SrcIndex)
        ' The new group starts with no pictures entered.
        cAlbumMultiShow.tempAlbumLastPicNum(Index) = 0
        '入力ページ数
        cAlbumMultiShow.tempAlbumTotalpageNum(Index) = wTotalPageNum
        ' The total page count stored just above is the same wTotalPageNum that bounds the header,
        ' footer and page-info arrays below.
        cAlbumMultiShow.tempAlbumFlagPaperSize(Index) = cAlbumMultiShow.tempAlbumFlagPaperSize(SrcIndex)

        '配列を設定
        ReDim Preserve cAlbumMultiShow.tempAlbumPicArray(Index)(wTotalKosu)
        ' ReDim Preserve sizes the array to 0 To wTotalKosu, and the loop then blanks every slot,
        ' so no value kept by Preserve survives. The title, comment, RTF and mamezu arrays below
        ' use the same pattern with their own bounds.
        For ii = 0 To wTotalKosu
            cAlbumMultiShow.tempAlbumPicArray(Index)(ii) = String.Empty
        Next

        'タイトル入力欄
        ReDim Preserve cAlbumMultiShow.tempAlbumTitleArray(Index)(wTotalKosu)
        For ii = 0 To wTotalKosu
            cAlbumMultiShow.tempAlbumTitleArray(Index)(ii) = String.Empty
        Next

        'コメント入力欄
        ReDim Preserve cAlbumMultiShow.tempAlbumCommentArray(Index)(wTotalKosu)
        For ii = 0 To wTotalKosu
            cAlbumMultiShow.tempAlbumCommentArray(Index)(ii) = String.Empty
        Next

        'ページヘッダー入力欄
        ReDim Preserve cAlbumMultiShow.tempAlbumHeaderArray(Index)(wTotalPageNum)
        ' The plain and RTF header and footer arrays are bounded by the page count instead of the
        ' slot count. A single page gives them two entries and a double page three.
        For ii = 0 To wTotalPageNum
            cAlbumMultiShow.tempAlbumHeaderArray(Index)(ii) = String.Empty
        Next

        'ページフッター入力欄
        ReDim Preserve cAlbumMultiShow.tempAlbumFooterArray(Index)(wTotalPageNum)
        For ii = 0 To wTotalPageNum
            cAlbumMultiShow.tempAlbumFooterArray(Index)(ii) = String.Empty
        Next

        'RTFコメント
        ReDim Preserve cAlbumMultiShow.tempAlbumRTFCommentArray(Index)(wTotalKosu)
        For ii = 0 To wTotalKosu
            cAlbumMultiShow.tempAlbumRTFCommentArray(Index)(ii) = String.Empty
        Next

        'RTFタイトル
        ReDim Preserve cAlbumMultiShow.tempAlbumRTFTitleArray(Index)(wTotalKosu)
        For ii = 0 To wTotalKosu
            cAlbumMultiShow.tempAlbumRTFTitleArray(Index)(ii) = String.Empty
        Next

        'RTFページヘッダー
        ReDim Preserve cAlbumMultiShow.tempAlbumRTFHeaderArray(Index)(wTotalPageNum)
        For ii = 0 To wTotalPageNum
            cAlbumMultiShow.tempAlbumRTFHeaderArray(Index)(ii) = String.Empty
        Next

        'RTFページフッター
        ReDim Preserve cAlbumMultiShow.tempAlbumRTFFooterArray(Index)(wTotalPageNum)
        For ii = 0 To wTotalPageNum
            cAlbumMultiShow.tempAlbumRTFFooterArray(Index)(ii) = String.Empty
        Next

        'ページインフォメーション
        ReDim Preserve cAlbumMultiShow.tempAlbumPageInfo(Index)(wTotalPageNum)
        ' Page info is copied for indices 0 to wTotalPageNum, so group 0 must hold at least
        ' wTotalPageNum + 1 entries. Nothing here catches a shorter array.
        For ii = 0 To wTotalPageNum
            ' Each entry is assigned as it stands. Entries of group 0 past wTotalPageNum are not
            ' read, and the new group's array has no room for them.
            cAlbumMultiShow.tempAlbumPageInfo(Index)(ii) = cAlbumMultiShow.tempAlbumPageInfo(SrcIndex)(ii)
        Next

        '豆図一覧
        ReDim Preserve cAlbumMultiShow.tempAlbumMamezuPicArray(Index)(wTotalKosu)
        ' All three mamezu arrays share the slot bound wTotalKosu. Each slot starts as an empty
        ' string, False and MM_Medium.
        For ii = 0 To wTotalKosu
            cAlbumMultiShow.tempAlbumMamezuPicArray(Index)(ii) = String.Empty
        Next
        ReDim Preserve cAlbumMultiShow.tempAlbumMamezuShowArray(Index)(wTotalKosu)
        For ii = 0 To wTotalKosu
            cAlbumMultiShow.tempAlbumMamezuShowArray(Index)(ii) = False
        Next
        ReDim Preserve cAlbumMultiShow.tempAlbumMamezuSizeArray(Index)(wTotalKosu)
        For ii = 0 To wTotalKosu
            cAlbumMultiShow.tempAlbumMamezuSizeArray(Index)(ii) = cAlbumMamezuArray.EnumMamezuSize.MM_Medium
        Next

        '選択された1枚の印刷用紙に必要なシート数
        cAlbumMultiShow.tempAlbumSelectedPicSheetNum(Index) = cAlbumMultiShow.tempAlbumSelectedPicSheetNum(SrcIndex)
        '選択された印刷用紙１枚が
        cAlbumMultiShow.tempAlbumFlagSelectedPaper(Index) = cAlbumMultiShow.tempAlbumFlagSelectedPaper(SrcIndex)


        ' Column SrcIndex is copied into column Index for each index of the first dimension. Index must
        ' lie within the second dimension.
        For ii = 0 To cDrawPicture.GetUbound(cAlbumMultiShow.tempAlbumLmargins, 0)
            cAlbumMultiShow.tempAlbumLmargins(ii, Index) = cAlbumMultiShow.tempAlbumLmargins(ii, SrcIndex)
        Next
        For ii = 0 To cDrawPicture.GetUbound(cAlbumMultiShow.tempAlbumRmargins, 0)
            cAlbumMultiShow.tempAlbumRmargins(ii, Index) = cAlbumMultiShow.tempAlbumRmargins(ii, SrcIndex)
        Next
        For ii = 0 To cDrawPicture.GetUbound(cAlbumMultiShow.tempAlbumUmargins, 0)
            cAlbumMultiShow.tempAlbumUmargins(ii, Index) = cAlbumMultiShow.tempAlbumUmargins(ii, SrcIndex)
        Next
        For ii = 0 To cDrawPicture.GetUbound(cAlbumMultiShow.tempAlbumDmargins, 0)
            cAlbumMultiShow.tempAlbumDmargins(ii, Index) = cAlbumMultiShow.tempAlbumDmargins(ii, SrcIndex)
        Next

        'ページ番号情報
        For ii = 0 To cDrawPicture.GetUbound(cPublicVar.tmNumberInfomation, 0)
            ' The bound of this loop comes from the first dimension of
            ' cPublicVar.tmNumberInfomation, but the loop writes tempAlbumNumberInfomations. The
            ' first dimension of tempAlbumNumberInfomations must therefore reach at least that
            ' bound.
            cAlbumMultiShow.tempAlbumNumberInfomations(ii, Index) = cAlbumMultiShow.tempAlbumNumberInfomations(ii, SrcIndex)
        Next

        cAlbumMultiShow.tempAlbumPageNumFormat(Index) = cAlbumMultiShow.tempAlbumPageNumFormat(SrcIndex)
        ' The page-number format and start number come from group 0, so the new group starts with
        ' the same page numbering settings.
        cAlbumMultiShow.tempAlbumPageStartNum(Index) = cAlbumMultiShow.tempAlbumPageStartNum(SrcIndex)

        cAlbumMultiShow.tempAlbumOptWH(Index) = cAlbumMultiShow.tempAlbumOptWH(SrcIndex)

        '罫線表示チェックボックス値を代入
        cAlbumMultiShow.tempAlbumFlagKeisenShow(Index) = cAlbumMultiShow.tempAlbumFlagKeisenShow(SrcIndex)

        '余白表示チェックボックス値を代入
        cAlbumMultiShow.tempAlbumFlagYohakuShow(Index) = cAlbumMultiShow.tempAlbumFlagYohakuShow(SrcIndex)

        '１枚のみ選択時のタイトル表示
        cAlbumMultiShow.tempAlbumTitleShowOneSelect(Index) = cAlbumMultiShow.tempAlbumTitleShowOneSelect(SrcIndex)
        '複数選択時のコメント表示
        cAlbumMultiShow.tempAlbumCommentShowMultiSelect(Index) = cAlbumMultiShow.tempAlbumCommentShowMultiSelect(SrcIndex)

        ' This is the same column copy as for the margins: column SrcIndex goes into column Index
        ' across the first dimension of tempAlbumShowSelectOrders.
        For ii = 0 To cDrawPicture.GetUbound(cAlbumMultiShow.tempAlbumShowSelectOrders, 0)
            cAlbumMultiShow.tempAlbumShowSelectOrders(ii, Index) = cAlbumMultiShow.tempAlbumShowSelectOrders(ii, SrcIndex)
        Next

        ' From here to tempAlbumFlagTCAlternated each setting is one value per group and is
        ' assigned from group 0. tempAlbumstrPrefix is the one exception.
        cAlbumMultiShow.tempAlbumFileExtention(Index) = cAlbumMultiShow.tempAlbumFileExtention(SrcIndex)
        cAlbumMultiShow.tempAlbumPicNumFormat(Index) = cAlbumMultiShow.tempAlbumPicNumFormat(SrcIndex)

        cAlbumMultiShow.tempAlbumstrPicNumFormatLeft(Index) = cAlbumMultiShow.tempAlbumstrPicNumFormatLeft(SrcIndex)


        cAlbumMultiShow.tempAlbumstrPicNumFormatRight(Index) = cAlbumMultiShow.tempAlbumstrPicNumFormatRight(SrcIndex)

        cAlbumMultiShow.tempAlbumPicStartNum(Index) = cAlbumMultiShow.tempAlbumPicStartNum(SrcIndex)
        cAlbumMultiShow.tempAlbumPictureDateFormat(Index) = cAlbumMultiShow.tempAlbumPictureDateFormat(SrcIndex)
        cAlbumMultiShow.tempAlbumFlagDatePrefix(Index) = cAlbumMultiShow.tempAlbumFlagDatePrefix(SrcIndex)
        cAlbumMultiShow.tempAlbumstrDatePrefix(Index) = cAlbumMultiShow.tempAlbumstrDatePrefix(SrcIndex)
        cAlbumMultiShow.tempAlbumFlagTBSelect(Index) = cAlbumMultiShow.tempAlbumFlagTBSelect(SrcIndex)
        cAlbumMultiShow.tempAlbumFlagPosition(Index) = cAlbumMultiShow.tempAlbumFlagPosition(SrcIndex)
        cAlbumMultiShow.tempAlbumTBSpace(Index) = cAlbumMultiShow.tempAlbumTBSpace(SrcIndex)
        cAlbumMultiShow.tempAlbumLRSpace(Index) = cAlbumMultiShow.tempAlbumLRSpace(SrcIndex)

        cAlbumMultiShow.tempAlbumNumFontName(Index) = cAlbumMultiShow.tempAlbumNumFontName(SrcIndex)
        cAlbumMultiShow.tempAlbumNumFontSize(Index) = cAlbumMultiShow.tempAlbumNumFontSize(SrcIndex)

        ' Copying the layout type keeps tempAlbumLayoutType(Index) in line with the page and slot
        ' counts derived from wLayout above.
        cAlbumMultiShow.tempAlbumLayoutType(Index) = cAlbumMultiShow.tempAlbumLayoutType(SrcIndex)

        cAlbumMultiShow.tempAlbumFlagStepByStepInput(Index) = cAlbumMultiShow.tempAlbumFlagStepByStepInput(SrcIndex)
        cAlbumMultiShow.tempAlbumOptPicInfoIndex(Index) = cAlbumMultiShow.tempAlbumOptPicInfoIndex(SrcIndex)
        cAlbumMultiShow.tempAlbumOptInsertTargetIndex(Index) = cAlbumMultiShow.tempAlbumOptInsertTargetIndex(SrcIndex)
        cAlbumMultiShow.tempAlbumSATUEIBIFormatIndex(Index) = cAlbumMultiShow.tempAlbumSATUEIBIFormatIndex(SrcIndex)
        cAlbumMultiShow.tempAlbumCheckPrefixIndex(Index) = cAlbumMultiShow.tempAlbumCheckPrefixIndex(SrcIndex)
        ' The prefix comes from cAlbumObjectDraw.m_strPrefix, not from group 0 like the settings
        ' around it.
        cAlbumMultiShow.tempAlbumstrPrefix(Index) = cAlbumObjectDraw.m_strPrefix
        cAlbumMultiShow.tempAlbumSATUEIBIArrangeIndex(Index) = cAlbumMultiShow.tempAlbumSATUEIBIArrangeIndex(SrcIndex)
        cAlbumMultiShow.tempAlbumstrFormat(Index) = cAlbumMultiShow.tempAlbumstrFormat(SrcIndex)
        cAlbumMultiShow.tempAlbumAlphaBlend(Index) = cAlbumMultiShow.tempAlbumAlphaBlend(SrcIndex)
        cAlbumMultiShow.tempAlbumFlagCommentAlign(Index) = cAlbumMultiShow.tempAlbumFlagCommentAlign(SrcIndex)
        cAlbumMultiShow.tempAlbumFlagTCAlternated(Index) = cAlbumMultiShow.tempAlbumFlagTCAlternated(SrcIndex)

        ' The counts start at zero, unlike the settings copied from group 0.
        cAlbumMultiShow.tempAlbumMaxPicNum(Index) = 0
        cAlbumMultiShow.tempAlbumMaxMamezuNum(Index) = 0

        ' The thumbnails here and tempAlbumPicInfo below are resized without reset, so entries up
        ' to wTotalKosu that were already present are kept.
        ReDim Preserve cAlbumMultiShow.tempAlbumThumbBitmap(Index)(wTotalKosu)
        ' Size rates are reset to mm_Rate1 for every slot from 0 to wTotalKosu, whereas the
        ' thumbnail array just above keeps its old entries.
        ReDim Preserve cAlbumMultiShow.tempAlbumPicSizeRates(Index)(wTotalKosu)
        For ii = 0 To wTotalKosu
            cAlbumMultiShow.tempAlbumPicSizeRates(Index)(ii) = cPicSizeRate.EnumPicSizeRate.mm_Rate1
        Next

        '写真欄用の横位置情報
        ReDim Preserve cAlbumMultiShow.tempAlbumPicAlignH(Index)(wTotalKosu)
        ' Every slot is centered horizontally here and vertically in the next loop. Each loop
        ' covers the whole new range, so no earlier alignment value remains.
        For ii = 0 To wTotalKosu
            cAlbumMultiShow.tempAlbumPicAlignH(Index)(ii) = mObjectCommon.nAlignH.mm_Center
        Next
        '写真欄用の縦位置情報
        ReDim Preserve cAlbumMultiShow.tempAlbumPicAlignV(Index)(wTotalKosu)
        For ii = 0 To wTotalKosu
            cAlbumMultiShow.tempAlbumPicAlignV(Index)(ii) = mObjectCommon.nAlignV.mm_vCenter
        Next
        '写真欄用の写真の配置情報
        ReDim Preserve cAlbumMultiShow.tempAlbumPicInfo(Index)(wTotalKosu)

        'エディタ用番号
        cAlbumMultiShow.tempAlbumIndexSize(Index) = cAlbumMultiShow.tempAlbumIndexSize(SrcIndex)
        ' All of the editor index settings (contents, font name, bold, size and color index)
        ' follow group 0, together with the index size set just above.
        cAlbumMultiShow.tempAlbumIndexContents(Index) = cAlbumMultiShow.tempAlbumIndexContents(SrcIndex)
        cAlbumMultiShow.tempAlbumIndexFontName(Index) = cAlbumMultiShow.tempAlbumIndexFontName(SrcIndex)
        cAlbumMultiShow.tempAlbumIndexFontBold(Index) = cAlbumMultiShow.tempAlbumIndexFontBold(SrcIndex)
        cAlbumMultiShow.tempAlbumIndexFontSize(Index) = cAlbumMultiShow.tempAlbumIndexFontSize(SrcIndex)
        cAlbumMultiShow.tempAlbumIndexFontColorIndex(Index) = cAlbumMultiShow.tempAlbumIndexFontColorIndex(SrcIndex)

        ' The bounds 3, 5 and 9 are fixed here and must match the first three dimensions of
        ' tempAlbumLayoutNames and tempAlbumStyles.
        For ii = 0 To 3
            For jj = 0 To 5
                For kk = 0 To 9
                    ' Each of the 4 x 6 x 10 = 240 combinations is copied, for both arrays, into
                    ' the last dimension at Index.
                    cAlbumMultiShow.tempAlbumLayoutNames(ii, jj, kk, Index) = cAlbumMultiShow.tempAlbumLayoutNames(ii, jj, kk, SrcIndex)
                    cAlbumMultiShow.tempAlbumStyles(ii, jj, kk, Index) = cAlbumMultiShow.tempAlbumStyles(ii, jj, kk, SrcIndex)
                Next
            Next
        Next

        ' Example: a single-page layout stores 1, a double page stores 1 when
        ' cPublicVar.LayoutType is Single_DoublePage, and any other double page stores 0.
        cAlbumMultiShow.tempAlbumPageNumL(Index) = wonTotalPageNum

        '各グループの写真欄の写真が入れ替 わったか（ユーザー操作で）初期値はFalse
        cAlbumMultiShow.tempAlbumChabgeIndex(Index) = cAlbumMultiShow.tempAlbumChabgeIndex(SrcIndex)

        '各グループスタイルの印刷時の１行当たりの列数
        cAlbumMultiShow.tempFlagColStyle(Index) = cAlbumMultiShow.tempFlagColStyle(SrcIndex)

        cAlbumMultiShow.tempAlbumThumbNailSize(Index) = cAlbumMultiShow.tempAlbumThumbNailSize(SrcIndex)

        '各グループのカラム幅
        cAlbumMultiShow.tempCol1TitleWidth(Index) = cAlbumMultiShow.tempCol1TitleWidth(SrcIndex)
        ' The title and comment widths for each column style, and the page layout name width, are
        ' copied unchanged, so the new group's columns start with the same widths as group 0.
        cAlbumMultiShow.tempCol1CommentWidth(Index) = cAlbumMultiShow.tempCol1CommentWidth(SrcIndex)
        cAlbumMultiShow.tempCol3TitleWidth(Index) = cAlbumMultiShow.tempCol3TitleWidth(SrcIndex)
        cAlbumMultiShow.tempCol3CommentWidth(Index) = cAlbumMultiShow.tempCol3CommentWidth(SrcIndex)
        cAlbumMultiShow.tempCol5TitleWidth(Index) = cAlbumMultiShow.tempCol5TitleWidth(SrcIndex)
        cAlbumMultiShow.tempCol5CommentWidth(Index) = cAlbumMultiShow.tempCol5CommentWidth(SrcIndex)
        ' The display pattern, printer names and user-paper name and sizes that follow are also
        ' copied from group 0, so the new group starts with group 0's printer and paper choices.
        cAlbumMultiShow.tempColPageLayoutNameWidth(Index) = cAlbumMultiShow.tempColPageLayoutNameWidth(SrcIndex)

        '表示パターンフラグ
        cAlbumMultiShow.tempFlagDisplayStyle(Index) = cAlbumMultiShow.tempFlagDisplayStyle(SrcIndex)
        '論理プリンタ名選択
        cAlbumMultiShow.tempPrinterDeviceName(Index) = cAlbumMultiShow.tempPrinterDeviceName(SrcIndex)
        '独自ユーザー用紙選択
        cAlbumMultiShow.tempUserPaperPrinterDeviceName(Index) = cAlbumMultiShow.tempUserPaperPrinterDeviceName(SrcIndex)
        '独自ユーザー用紙名
        cAlbumMultiShow.tempUserPaperName(Index) = cAlbumMultiShow.tempUserPaperName(SrcIndex)
        '初期独自ユーザー用紙名
        cAlbumMultiShow.tempDefaultUserPaperName(Index) = cAlbumMultiShow.tempDefaultUserPaperName(SrcIndex)
        '独自ユーザー用紙タテ寸法
        cAlbumMultiShow.tempUserTate(Index) = cAlbumMultiShow.tempUserTate(SrcIndex)
        '独自ユーザー用紙ヨコ寸法
        cAlbumMultiShow.tempUserYoko(Index) = cAlbumMultiShow.tempUserYoko(SrcIndex)

        ' This runs after the per-group arrays are sized, with the same wTotalKosu, so the
        ' drawing-object arrays get the same wTotalKosu + 1 length.
        SecureObject(Index, wTotalKosu)

        '分割インデックス保管用フォルダの生成
        cAlbumMultiShow.tempAlbumTempDataFolderPath(Index) = cPublicVar.m_AlbumDataFolderPath & cAlbumMultiShow.GetDefaultGroupFolderName(Index) & cPublicVar.m_strPathSeparatorChar
    End Sub

End Module
