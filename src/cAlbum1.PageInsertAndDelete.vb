' Page insertion and deletion for an album whose per-picture arrays (PicArray, TitleArray,
' CommentArray) are indexed by picture slot and whose per-page arrays (HeaderArray, FooterArray,
' their RTF twins, tmPageInfo) are indexed by page number. Inserting or deleting a page first
' adjusts the album-object and RTF arrays, then resizes and shifts the picture and page arrays,
' updates m_TotalpageNum and LastPicNum, and finally rebuilds the object arrays and redraws.
' GetTotalKosu(p-1)+1 through GetTotalKosu(p-1)+GetVisibleKosu(p) are treated as the picture slots
' of page p throughout. The remaining routines repaint page panels, shift or blank slot ranges,
' and free the extra bitmaps.
Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices

Partial Module cAlbum1
    ''' <summary>
    ''' Grows every per-picture array by tmpKosu slots, keeping existing contents, so all of them
    ''' keep the same upper bound. A tmpKosu of zero leaves every size unchanged.
    ''' FillStringEmptyArray runs after every array has been resized.
    ''' </summary>
    Public Sub PseudAddAlbumArray(ByVal tmpKosu As Integer)
        '2006/01/24/////////////////////////////////////////////////////////////////////

        ReDim Preserve PicArray(GetUbound(PicArray, 0) + tmpKosu)
        '配列は減らされず、増やされる
        ReDim Preserve TitleArray(GetUbound(TitleArray, 0) + tmpKosu)
        '配列は減らされず、増やされる
        ReDim Preserve CommentArray(GetUbound(CommentArray, 0) + tmpKosu)
        '配列は減らされず、増やされる
        ReDim Preserve RTFCommentArray(GetUbound(RTFCommentArray, 0) + tmpKosu)
        '配列は減らされず、増やされる
        ReDim Preserve RTFTitleArray(GetUbound(RTFTitleArray, 0) + tmpKosu)


        ReDim Preserve MamezuShowArray(GetUbound(MamezuShowArray, 0) + tmpKosu)
        '配列は減らされず、増やされる
        ReDim Preserve MamezuPicArray(GetUbound(MamezuPicArray, 0) + tmpKosu)
        '配列は減らされず、増やされる
        ReDim Preserve MamezuSizeArray(GetUbound(MamezuSizeArray, 0) + tmpKosu)
        '配列は減らされず、増やされる

        ReDim Preserve m_AlbumThumbBitmap(GetUbound(m_AlbumThumbBitmap, 0) + tmpKosu)
        '配列は減らされず、増やされる
        ReDim Preserve m_PicSizeRates(GetUbound(m_PicSizeRates, 0) + tmpKosu)
        '配列は減らされず、増やされる'枚ズ集修正 Sep/2016
        ReDim Preserve m_PicAlignH(GetUbound(m_PicAlignH, 0) + tmpKosu) '2017/01/09
        ReDim Preserve m_PicAlignV(GetUbound(m_PicAlignV, 0) + tmpKosu) '2017/01/09
        ReDim Preserve m_AlbumPicInfo(GetUbound(m_AlbumPicInfo, 0) + tmpKosu)
        '配列は減らされず、増やされる
        FillStringEmptyArray()
    End Sub

    Private Sub SubPageInsertForward(ByVal InsertPosPageNum As Integer, ByVal TargetPageNum As Integer, Optional ByVal CP As Boolean = True, Optional ByVal blnFlagShow As Boolean = True)
        ' Any failing step is skipped and the next statement runs, so a partial insert can leave
        ' the arrays out of step with each other.
        On Error Resume Next
        Dim tmpPageInfo As PageInfo
        Dim MoveStartPos As Integer
        Dim MoveEndPos As Integer
        Dim PicNum As Integer
        Dim NewTotalKosu As Integer '増加後のtotal枚数
        Dim Kosu As Integer
        Dim VisibleKosu As Integer
        Dim BeforeTotalKosu As Integer

        ' The new page copies its layout info from a template page. In single-page view that is
        ' the page now shown (m_PageNumL); otherwise it is TargetPageNum.
        If LayoutType = LayoutPage.SinglePage Then '1ページ表示
            tmpPageInfo = tmPageInfo(m_PageNumL)
        Else
            tmpPageInfo = tmPageInfo(TargetPageNum)
        End If


        ' NewTotalKosu starts at the current page count. BeforeTotalKosu keeps that value so the
        ' shift below can tell whether one or two pages were added.
        NewTotalKosu = m_TotalpageNum

        BeforeTotalKosu = NewTotalKosu

        '管クスルー/////////////////////////////////////////////////////////////////////////////////////////////////////
        LastPicNum += GetKosu(TargetPageNum)

        VisibleKosu = GetVisibleKosu(TargetPageNum)

        '増加後の配列サイズを決定する/////////////////////////////////////////////////////////////////////////////////////////
        ' //移動する写真の枚数を取得する
        Kosu = GetTotalKosu(InsertPosPageNum - 1)

        '---------page attribute//////////////////////////////////////////////////////////////////////////////////////////
        cAlbumObject.PseudAddAlbumObjectByPic(Kosu, VisibleKosu)
        '---------page attribute//////////////////////////////////////////////////////////////////////////////////////////
        cPageAttribute.PseudAddRTFArrayByPic(Kosu, VisibleKosu)

        ' Every layout adds one page. In two-page view with CP set, an odd result is rounded up to
        ' an even count. Example: 4 pages become 5, then 6, so the pages grow by two; 5 pages
        ' become 6 and stay there.
        If LayoutType = LayoutPage.SinglePage Then '1ページ表示
            NewTotalKosu += 1
        ElseIf LayoutType = LayoutPage.Single_DoublePage Then '1-2ページ表示
            NewTotalKosu += 1
        ElseIf LayoutType = LayoutPage.DoublePage Then '2ページ表示
            NewTotalKosu += 1
            If CP = True Then
                If NewTotalKosu Mod 2 = 1 Then NewTotalKosu += 1
            End If
        End If
        '管クスルー/////////////////////////////////////////////////////////////////////////////////////////////////////


        ReDim Preserve tmPageInfo(NewTotalKosu)
        ' The entries are shifted from the top down, so each entry is read before it is
        ' overwritten. When two pages were added, the padding page at NewTotalKosu takes the entry
        ' at the old last index as it stands after the shift.
        If NewTotalKosu <= BeforeTotalKosu + 1 Then
            For PicNum = NewTotalKosu To InsertPosPageNum + 1 Step -1
                tmPageInfo(PicNum) = tmPageInfo(PicNum - 1)
            Next PicNum
        ElseIf NewTotalKosu = BeforeTotalKosu + 2 Then
            For PicNum = NewTotalKosu - 1 To InsertPosPageNum + 1 Step -1
                tmPageInfo(PicNum) = tmPageInfo(PicNum - 1)
            Next PicNum
            tmPageInfo(NewTotalKosu) = tmPageInfo(BeforeTotalKosu)
        End If
        ' The inserted page gets the template info captured at the start.
        tmPageInfo(InsertPosPageNum) = tmpPageInfo

        '移動元の指定
        MoveStartPos = GetTotalKosu(NewTotalKosu)
        ' The per-page arrays are sized to the new page count, and the picture arrays to
        ' GetTotalKosu(NewTotalKosu). This happens before m_TotalpageNum changes.
        ReDim Preserve HeaderArray(NewTotalKosu)
        ReDim Preserve FooterArray(NewTotalKosu)
        ReDim Preserve RTFHeaderArray(NewTotalKosu)
        ReDim Preserve RTFFooterArray(NewTotalKosu)

        ReDim Preserve PicArray(MoveStartPos)
        ReDim Preserve TitleArray(MoveStartPos)
        ReDim Preserve CommentArray(MoveStartPos)

        m_TotalpageNum = NewTotalKosu

        '移動する写真の枚数//////////////////////
        VisibleKosu = GetVisibleKosu(InsertPosPageNum)
        ' Kosu now marks the last slot of the inserted page. Pictures above it move up by the
        ' visible count of that page, which frees its slots.
        Kosu = GetTotalKosu(InsertPosPageNum)


        '移動先の指定
        MoveEndPos = GetTotalKosu(NewTotalKosu)

        ' This loop walks downward so that sources are copied before they are overwritten.
        ' Example: with 4 visible slots and Kosu = 8, slot 12 takes slot 8, and so on down to slot
        ' 9, which takes slot 5.
        For PicNum = MoveEndPos To Kosu + 1 Step -1
            PicArray(PicNum) = PicArray(PicNum - VisibleKosu)
            TitleArray(PicNum) = TitleArray(PicNum - VisibleKosu)
            CommentArray(PicNum) = CommentArray(PicNum - VisibleKosu)
        Next PicNum

        ' Both branches shift headers and footers up by one page from the end down to
        ' InsertPosPageNum + 1.
        If NewTotalKosu > BeforeTotalKosu Then
            For PicNum = NewTotalKosu To InsertPosPageNum + 1 Step -1
                HeaderArray(PicNum) = HeaderArray(PicNum - 1)
                FooterArray(PicNum) = FooterArray(PicNum - 1)
                RTFHeaderArray(PicNum) = RTFHeaderArray(PicNum - 1)
                RTFFooterArray(PicNum) = RTFFooterArray(PicNum - 1)

            Next PicNum
        Else
            For PicNum = NewTotalKosu To InsertPosPageNum + 1 Step -1
                HeaderArray(PicNum) = HeaderArray(PicNum - 1)
                FooterArray(PicNum) = FooterArray(PicNum - 1)
                RTFHeaderArray(PicNum) = RTFHeaderArray(PicNum - 1)
                RTFFooterArray(PicNum) = RTFFooterArray(PicNum - 1)
            Next PicNum
        End If

        '確定した移動先を開始点とする
        Kosu = GetTotalKosu(InsertPosPageNum - 1)
        ' The slots of the inserted page start right after the pages before it, and all of them
        ' are blanked.
        For PicNum = 1 To VisibleKosu
            PicArray(Kosu + PicNum) = ""
            TitleArray(Kosu + PicNum) = ""
            CommentArray(Kosu + PicNum) = ""
        Next PicNum

        HeaderArray(InsertPosPageNum) = ""
        FooterArray(InsertPosPageNum) = ""
        RTFHeaderArray(InsertPosPageNum) = ""
        RTFFooterArray(InsertPosPageNum) = ""

        ' The album-object and RTF arrays are rebuilt from the shifted data. The view is redrawn
        ' only when blnFlagShow is set, but the tab text is always updated.
        cAlbumObjectArray.SetAlbumObjectArray() 'cAlbumPageLayout/////////////
        cPageAttribute.SetRTFArray()

        If blnFlagShow = True Then
            PictureChange()
            RenewalPageView()
        End If
        SetTabPageText(frmAlbum.TabControl2, m_AlbumTabIndex, True, False)
    End Sub
    ''' <summary>
    ''' Any exception inside the Try is swallowed, so a failure partway through leaves whatever was
    ''' already shifted.
    ''' </summary>
    Private Sub SubPageDelete(ByVal TargetPageNum As Integer, Optional ByVal CP As Boolean = True)
        Dim PicNum As Integer
        Dim Ret As Integer
        Dim Kosu As Integer
        Dim VisibleKosu As Integer
        Dim MoveStartPos As Integer
        Dim MoveEndPos As Integer
        Dim iPageNum As Integer
        Dim OldPageNum As Integer
        Dim OldTotalPageNum As Integer
        Dim NewLastPicNum As Integer
        Dim iTotalKosu As Integer
        Dim iVisibleKosu As Integer

        Try

            '移動する写真の枚数//////////////////////
            VisibleKosu = GetVisibleKosu(TargetPageNum)
            OldPageNum = TargetPageNum
            OldTotalPageNum = m_TotalpageNum
            iPageNum = m_TotalpageNum
            '移動する写真の枚数//////////////////////
            MoveStartPos = GetTotalKosu(OldPageNum - 1)

            '---------page attribute//////////////////////////////////////////////////////////////////////////////////////////
            cAlbumObject.PseudDeleteAlbumObjectByPic(MoveStartPos + 1, VisibleKosu, GetTotalKosu(OldTotalPageNum))
            '---------page attribute//////////////////////////////////////////////////////////////////////////////////////////
            cPageAttribute.PseudDeleteRTFArrayByPic(MoveStartPos + 1, VisibleKosu, GetTotalKosu(OldTotalPageNum))

            NewLastPicNum = LastPicNum
            ' If the last used picture lies beyond the deleted page, everything after it moves
            ' down, so LastPicNum only drops by VisibleKosu.
            If GetTotalKosu(OldPageNum) < NewLastPicNum Then
                'TargetPageNumより後ろに写真がある場合は、最後の写真枚数を減らすだけ
                NewLastPicNum = LastPicNum - VisibleKosu
                LastPicNum = NewLastPicNum
            Else
                'TargetPageNumより前に写真がある場合
                For iTotalKosu = GetTotalKosu(OldPageNum - 1) To 1 Step -1
                    If PicArray(iTotalKosu) <> "" Then
                        Exit For
                    End If
                Next iTotalKosu
                NewLastPicNum = iTotalKosu
                If iTotalKosu = 0 Then
                    m_MaxPicNum = 0
                End If
            End If


            '管クスルー///////////////////
            If CP = True Then
                If LayoutType = LayoutPage.DoublePage Then
                    ' In two-page view with CP set, an odd page count is rounded up to even before
                    ' the decrement further down.
                    If iPageNum Mod 2 = 1 Then
                        iPageNum = iPageNum + 1
                    End If
                End If
            End If
            LastPicNum = NewLastPicNum
            '管クスルー///////////////////


            'タイトルコメント管クスルー12/12//////////////////////////////////////////////////////////////////////////////////////
            If TitleShowSelectIncludePicNum() = True Or CommentShowSelectIncludePicNum() = True Then
                ' When titles or comments show picture numbers, the count up to the deletion point
                ' is kept in Ret for the renumbering done after the shift.
                Ret = PicNumCount(1, MoveStartPos)
            End If

            ' Deleting the last page moves the current page back to the first page: 1 in single
            ' and single-double views, 0 in two-page view.
            If OldPageNum = OldTotalPageNum Then
                If LayoutType = LayoutPage.SinglePage Then
                    m_PageNumL = 1
                ElseIf LayoutType = LayoutPage.Single_DoublePage Then
                    m_PageNumL = 1
                Else
                    m_PageNumL = 0
                End If
            End If

            MoveStartPos = GetTotalKosu(OldPageNum - 1)
            Kosu = GetTotalKosu(OldTotalPageNum)

            ' Pictures after the deleted page move down by VisibleKosu. Ascending order reads each
            ' source before it is overwritten.
            For PicNum = MoveStartPos + VisibleKosu + 1 To Kosu
                PicArray(PicNum - VisibleKosu) = PicArray(PicNum)
            Next PicNum

            For PicNum = MoveStartPos + VisibleKosu + 1 To Kosu
                TitleArray(PicNum - VisibleKosu) = TitleArray(PicNum)
            Next PicNum

            For PicNum = MoveStartPos + VisibleKosu + 1 To Kosu
                CommentArray(PicNum - VisibleKosu) = CommentArray(PicNum)
            Next PicNum

            '移動先の指定
            iTotalKosu = OldPageNum

            ' Headers and footers, with their RTF forms, move down one page to close the gap left
            ' by the deleted page.
            For PicNum = iTotalKosu + 1 To OldTotalPageNum
                HeaderArray(PicNum - 1) = HeaderArray(PicNum)
                RTFHeaderArray(PicNum - 1) = RTFHeaderArray(PicNum)
            Next PicNum

            '移動先の指定
            For PicNum = iTotalKosu + 1 To OldTotalPageNum
                FooterArray(PicNum - 1) = FooterArray(PicNum)
                RTFFooterArray(PicNum - 1) = RTFFooterArray(PicNum)
            Next PicNum

            iVisibleKosu = GetKosu(OldTotalPageNum)

            ' In two-page view with CP set, the slots and header/footer of the old last page are
            ' blanked, because their contents have already moved down.
            If CP = True Then
                If LayoutType = LayoutPage.DoublePage Then
                    For PicNum = 1 To iVisibleKosu
                        PicArray(Kosu - iVisibleKosu + PicNum) = ""
                    Next PicNum

                    For PicNum = 1 To iVisibleKosu
                        TitleArray(Kosu - iVisibleKosu + PicNum) = ""
                    Next PicNum


                    For PicNum = 1 To iVisibleKosu
                        CommentArray(Kosu - iVisibleKosu + PicNum) = ""
                    Next PicNum

                    iTotalKosu = OldPageNum
                    HeaderArray(OldTotalPageNum) = ""
                    FooterArray(OldTotalPageNum) = ""
                    RTFHeaderArray(OldTotalPageNum) = ""
                    RTFFooterArray(OldTotalPageNum) = ""
                End If
            End If

            If TitleShowSelectIncludePicNum() = True Then
                ' Picture numbers are refreshed from the deletion point to the new last slot, with
                ' mode 0 for titles and 1 for comments.
                PicNumArrayRefresh(MoveStartPos + 1, Kosu - iVisibleKosu, 0, Ret)
            End If
            If CommentShowSelectIncludePicNum() = True Then
                PicNumArrayRefresh(MoveStartPos + 1, Kosu - iVisibleKosu, 1, Ret)
            End If

            'ページ用
            For PicNum = iTotalKosu + 1 To OldTotalPageNum
                tmPageInfo(PicNum - 1) = tmPageInfo(PicNum)
            Next PicNum

            'ページが一杯の状態
            If LayoutType = LayoutPage.SinglePage Then
                iPageNum = iPageNum - 1
            ElseIf LayoutType = LayoutPage.Single_DoublePage Then
                If iPageNum - 1 < 2 Then
                    iPageNum = 2
                Else
                    iPageNum = iPageNum - 1
                End If
            Else
                If iPageNum - 1 < 2 Then
                    iPageNum = 2
                Else
                    iPageNum = iPageNum - 1
                End If
            End If
            m_TotalpageNum = iPageNum

            Kosu = GetTotalKosu(m_TotalpageNum) '2ページ表示に対応
            iPageNum = m_TotalpageNum

            ' The picture, header, footer and page-info arrays are trimmed to the new counts.
            ' RTFHeaderArray and RTFFooterArray are not resized here.
            ReDim Preserve PicArray(Kosu)
            ReDim Preserve TitleArray(Kosu)
            ReDim Preserve CommentArray(Kosu)

            ReDim Preserve HeaderArray(iPageNum)
            ReDim Preserve FooterArray(iPageNum)
            ReDim Preserve tmPageInfo(iPageNum)

            If LayoutType = LayoutPage.Single_DoublePage Or LayoutType = LayoutPage.DoublePage Then
                ' With two pages before the delete, the count stays at 2. The second page's slots,
                ' which start after GetKosu(1), and its header and footer are therefore blanked so
                ' that the page comes back empty.
                If OldTotalPageNum = 2 Then
                    MoveEndPos = GetKosu(1)
                    MoveStartPos = GetKosu(OldTotalPageNum) '2ページ表示に対応
                    For PicNum = 1 To MoveStartPos
                        PicArray(MoveEndPos + PicNum) = ""
                    Next PicNum

                    For PicNum = 1 To MoveStartPos
                        TitleArray(MoveEndPos + PicNum) = ""
                    Next PicNum

                    For PicNum = 1 To MoveStartPos
                        CommentArray(MoveEndPos + PicNum) = ""
                    Next PicNum

                    HeaderArray(OldTotalPageNum) = ""
                    FooterArray(OldTotalPageNum) = ""

                    RTFHeaderArray(OldTotalPageNum) = ""
                    RTFFooterArray(OldTotalPageNum) = ""
                End If
            End If

            ' The object and RTF arrays are rebuilt, then the view and tab text are updated
            ' unconditionally.
            cAlbumObjectArray.SetAlbumObjectArray() 'cAlbumPageLayout
            cPageAttribute.SetRTFArray()

            PictureChange()

            RenewalPageView()
            SetTabPageText(frmAlbum.TabControl2, m_AlbumTabIndex, True, False) 'cTab
        Catch
        End Try

    End Sub
    Public Sub PagePanelRefresh(ByVal Index As Integer)
        ' FlagPagePanelPaint stays set while Refresh repaints the panel synchronously, so paint
        ' code can tell it was called from here. Any other index is skipped when its panel is
        ' Nothing.
        FlagPagePanelPaint = True
        If frmAlbum.PagePanel(Index) Is Nothing = False Then
            frmAlbum.PagePanel(Index).Refresh()
        End If
        FlagPagePanelPaint = False
    End Sub
    Public Sub PagePanelRefresh()
        Dim objPageBack As Panel = Nothing
        objPageBack = frmAlbum.PageBackPanel

        FlagPagePanelPaint = True
        ' Single-page view repaints only panel 0; the other views repaint both panels. The back
        ' panel is repainted in every case.
        If LayoutType = LayoutPage.SinglePage Then '1ページ表示
            If frmAlbum.PagePanel(0) Is Nothing = False Then frmAlbum.PagePanel(0).Refresh()
        Else
            If frmAlbum.PagePanel(0) Is Nothing = False Then frmAlbum.PagePanel(0).Refresh()
            If frmAlbum.PagePanel(1) Is Nothing = False Then frmAlbum.PagePanel(1).Refresh()
        End If
        objPageBack.Refresh()
        FlagPagePanelPaint = False
    End Sub
    '指定範囲分逆方向にコピー。2004/4/16
    Public Sub ReverseMoveArray(ByVal NStart As Integer, ByVal NEnd As Integer, ByVal NKosu As Integer)
        Dim PicNum As Integer
        ' Copies run from NStart down to NEnd, with each slot taking the value NKosu below it, so
        ' data can move upward without overwriting unread sources. Slots whose source index would
        ' be negative are left unchanged. Example: NStart = 10, NEnd = 5 and NKosu = 2 copy 8→10
        ' down to 3→5. Nothing happens when NStart < NEnd.
        For PicNum = NStart To NEnd Step -1
            If PicNum - NKosu >= 0 Then
                PicArray(PicNum) = PicArray(PicNum - NKosu)
            End If
        Next PicNum

        For PicNum = NStart To NEnd Step -1
            If PicNum - NKosu >= 0 Then
                TitleArray(PicNum) = TitleArray(PicNum - NKosu)
            End If
        Next PicNum

        For PicNum = NStart To NEnd Step -1
            If PicNum - NKosu >= 0 Then
                CommentArray(PicNum) = CommentArray(PicNum - NKosu)
            End If
        Next PicNum
    End Sub
    '指定範囲分null
    'Stringに""をセット。
    Public Sub FillNullString(ByVal NStart As Integer, ByVal NEnd As Integer)
        Dim PicNum As Integer
        ' The range is inclusive, and no slot is blanked when NEnd < NStart.
        For PicNum = NStart To NEnd
            PicArray(PicNum) = ""
            TitleArray(PicNum) = ""
            CommentArray(PicNum) = ""
        Next PicNum
    End Sub

    Private Sub ExPictureClear()
        Dim Index As Integer

        ' Each extra bitmap with a valid handle is freed with GDI DeleteObject. Its fields are
        ' reset whether or not it was freed, and its picture control, when present, is repainted.
        For Index = 0 To GetUbound(ExPichBitmap, 0)
            If IsExPichBitmapValid(ExPichBitmap(Index).Handle) = True Then
                DeleteObject(ExPichBitmap(Index).Handle)
            End If
            ExPichBitmap(Index).Handle = Nothing
            ExPichBitmap(Index).RbW = Nothing
            ExPichBitmap(Index).RbH = Nothing
            If frmAlbum.ExPic(Index) Is Nothing = False Then frmAlbum.ExPic(Index).Refresh()

        Next Index
    End Sub
    Public Sub PictureChange()
        ' Changing the picture shown only recomputes label indexes through SetLabelIndex.
        SetLabelIndex()
    End Sub

End Module
