' Gives per-album-group access to page layout values and the lifecycle of each group's data, for
' several album groups shown as tabs. Each getter maps a tab index through GetAlbumIndex to a
' storage slot, cleans the page number, then reads a per-page record in tempAlbumPageInfo whose
' layout style, picture sheet number and paper flag select an entry of tempAlbumStyles. The mP
' array holds the order of slots behind the tabs: ResetmP sets it to 0, 1, 2 and so on, and
' ExchangeGroup rotates it when a tab is dragged to a new position. InitializeIndicatedAlbumGroup
' and ResetInputInfo rebuild the shared cPublicVar and mPicNum state, and
' CopyGroupFolderToOtherGroupFolder duplicates one group's temporary data folder into another's.
Partial Module cAlbumMultiShow


    ''' <summary>
    ''' Every getter below follows the same two-step lookup: the page's record in
    ''' tempAlbumPageInfo(slot)(page) supplies three keys (layout style, picture sheet number, paper
    ''' flag), and those keys plus the slot index the four-dimensional tempAlbumStyles array. Index
    ''' is replaced by its slot before PageNum is cleaned, because GetOnCaseOfInvalidPageNum is
    ''' given the slot, not the tab position.
    ''' </summary>
    Public Function GetAlbumPPV(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        Index = GetAlbumIndex(Index)
        PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

        Return tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmPPV
    End Function

    ''' <summary>
    ''' Same lookup as GetAlbumPPV, returning the style's tmFPV field.
    ''' </summary>
    Public Function GetAlbumFPV(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        Index = GetAlbumIndex(Index)
        PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

        Return tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmFPV
    End Function

    Public Function GetAlbumHPV(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        Index = GetAlbumIndex(Index)
        PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

        Return tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmHPV
    End Function

    ''' <summary>
    ''' Reads the style entry's tmCommentH. Two pages with the same style, sheet number and paper
    ''' flag always give the same value, because nothing page-specific beyond those three keys
    ''' enters the lookup.
    ''' </summary>
    Public Function GetAlbumCommentH(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        Index = GetAlbumIndex(Index)
        PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

        Return tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmCommentH
    End Function

    Public Function GetAlbumTitleH(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        Index = GetAlbumIndex(Index)
        PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

        Return tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmTitleH
    End Function

    Public Function GetAlbumFootH(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        Index = GetAlbumIndex(Index)
        PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

        Return tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmFootH
    End Function

    Public Function GetAlbumHeadH(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        Index = GetAlbumIndex(Index)
        PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

        Return tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmHeadH
    End Function

    ''' <summary>
    ''' GetAlbumCommentMaxW and GetAlbumCommentMinW read separate fields of the same style entry;
    ''' nothing here checks that the minimum stays at or below the maximum.
    ''' </summary>
    Public Function GetAlbumCommentMaxW(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        Index = GetAlbumIndex(Index)
        PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

        Return tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmCommentMaxW
    End Function

    Public Function GetAlbumCommentMinW(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        Index = GetAlbumIndex(Index)
        PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

        Return tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmCommentMinW
    End Function

    ''' <summary>
    ''' Margins depend only on the page's paper flag and the slot, not on its layout style or sheet
    ''' number. The four arrays are indexed (paper flag, slot), so pages on the same paper in one
    ''' group share the same margins. Results come back through the four ByRef arguments.
    ''' </summary>
    Public Sub GetAlbumMargin(ByVal Index As Integer, ByVal PageNum As Integer, ByRef sL As Single, ByRef sR As Single, ByRef sU As Single, ByRef sD As Single)
        Dim FlagSelectedPaper As Integer

        Index = GetAlbumIndex(Index)
        PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

        FlagSelectedPaper = tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper

        sL = tempAlbumLmargins(FlagSelectedPaper, Index)
        sR = tempAlbumRmargins(FlagSelectedPaper, Index)
        sU = tempAlbumUmargins(FlagSelectedPaper, Index)
        sD = tempAlbumDmargins(FlagSelectedPaper, Index)
    End Sub

    Public Function GetAlbumLayoutStyle(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        Index = GetAlbumIndex(Index)
        PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)
        ' The stored layout style is zero-based (it indexes tempAlbumStyles directly), so one is
        ' added for callers: a stored 0 is returned as 1.
        Return tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle + 1
    End Function

    ''' <summary>
    ''' Returns the picture count of one page as tmTatenum times tmYokonum. For example, a style
    ''' with 2 and 3 gives 6. Both branches do the same lookup; the Else branch only runs PageNum
    ''' through GetOnCaseOfInvalidPageNum a second time.
    ''' </summary>
    Private Function GetAlbumAddKosu(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        Index = GetAlbumIndex(Index)
        PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

        If UBound(tempAlbumPageInfo(Index)) >= PageNum Then
            Return tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmTatenum * tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmYokonum
        Else
            PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)
            Return tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmTatenum * tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmYokonum
        End If

    End Function

    ''' <summary>
    ''' Public form of the per-page picture count: tmTatenum multiplied by tmYokonum of the page's
    ''' style entry. For example, 3 by 2 gives 6 pictures on that page.
    ''' </summary>
    Public Function GetAlbumKosu(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
        Index = GetAlbumIndex(Index)
        PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

        GetAlbumKosu = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmTatenum * tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmYokonum

    End Function

    ''' <summary>
    ''' Finds the 1-based page that holds picture number tmpPicNum by adding up per-page picture
    ''' counts until the running total reaches it. OrgIndex keeps the tab position because
    ''' GetAlbumTotalpageNum does its own slot mapping, while the array lookups need the mapped
    ''' Index.
    ''' </summary>
    Public Function GetAlbumPicPageNum(ByVal Index As Integer, ByVal tmpPicNum As Integer) As Integer
        Dim tmpPageNum, tmpTotalKosu As Integer, j, tmpAddKosu As Integer
        Dim OrgIndex As Integer = Index

        ' Picture 0 is treated as being on the first page.
        If tmpPicNum = 0 Then Return 1

        Try
            tmpTotalKosu = 0
            tmpPageNum = 1

            Index = GetAlbumIndex(Index)

            ' For example, with pages holding 4, 6 and 4 pictures and tmpPicNum = 7: after page 1
            ' the total is 4, which is less than 7, so tmpPageNum becomes 2. After page 2 the
            ' total is 10, which is at least 7, so the loop exits and page 2 is returned.
            For j = 1 To GetAlbumTotalpageNum(OrgIndex)
                ' Pages numbered beyond the upper bound of the stored page array are skipped, and
                ' they neither add to the total nor advance tmpPageNum.
                If cDrawPicture.GetUbound(tempAlbumPageInfo(Index), 0) >= j Then
                    tmpAddKosu = tempAlbumStyles(tempAlbumPageInfo(Index)(j).tmLayoutStyle, tempAlbumPageInfo(Index)(j).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(j).tmFlagSelectedPaper, Index).tmTatenum * tempAlbumStyles(tempAlbumPageInfo(Index)(j).tmLayoutStyle, tempAlbumPageInfo(Index)(j).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(j).tmFlagSelectedPaper, Index).tmYokonum
                    tmpTotalKosu += tmpAddKosu

                    If tmpTotalKosu >= tmpPicNum Then Exit For
                    tmpPageNum += 1
                End If
            Next

            ' When the loop runs to completion, j ends at total pages + 1, so this branch handles
            ' pictures beyond every counted page. Each further page is assumed to hold
            ' GetAlbumAddKosu's count for tmpPageNum. For example, a total of 14 after three
            ' pages, tmpPic 20 and a count of 4 gives 18 at page 4, then 22 at page 5, so 5 is
            ' returned.
            If j > GetAlbumTotalpageNum(OrgIndex) Then
                tmpAddKosu = GetAlbumAddKosu(Index, tmpPageNum)
                Do
                    tmpTotalKosu += tmpAddKosu
                    If tmpTotalKosu >= tmpPicNum Then Exit Do
                    tmpPageNum += 1
                Loop
            End If

            Return tmpPageNum
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Tab positions outside 0 to m_AlbumTabNum - 1 fall back to slot 0 directly, without passing
    ''' through GetAlbumIndex. GetAlbumTotalpageNum and GetAlbumFlagSelectedPaper below use the same
    ''' fallback.
    ''' </summary>
    Public Function GetAlbumTempDataFolderPath(ByVal Index As Integer) As String
        If Index >= 0 And Index <= m_AlbumTabNum - 1 Then
            Return tempAlbumTempDataFolderPath(GetAlbumIndex(Index))
        Else
            Return tempAlbumTempDataFolderPath(0)
        End If
    End Function

    ''' <summary>
    ''' GetAlbumPicPageNum calls this with the unmapped tab position, relying on the mapping done
    ''' here.
    ''' </summary>
    Public Function GetAlbumTotalpageNum(ByVal Index As Integer) As Integer

        If Index >= 0 And Index <= m_AlbumTabNum - 1 Then
            Return tempAlbumTotalpageNum(GetAlbumIndex(Index))
        Else
            Return tempAlbumTotalpageNum(0)
        End If
    End Function

    Public Function GetAlbumFlagSelectedPaper(ByVal Index As Integer) As Integer

        If Index >= 0 And Index <= m_AlbumTabNum - 1 Then
            Return tempAlbumFlagSelectedPaper(GetAlbumIndex(Index))
        Else
            Return tempAlbumFlagSelectedPaper(0)
        End If
    End Function

    ''' <summary>
    ''' Unlike the getters, an out-of-range Index is ignored instead of redirected to slot 0, so the
    ''' name is simply not stored.
    ''' </summary>
    Public Sub SetAlbumGroupName(ByVal Index As Integer, ByVal tmpAlbumGroupName As String)
        If Index >= 0 And Index <= m_AlbumTabNum - 1 Then m_AlbumGroupName(GetAlbumIndex(Index)) = tmpAlbumGroupName
    End Sub

    ''' <summary>
    ''' mP is reset to the identity order first, and only then is AlbumMultiShowRestoreData called
    ''' for every slot from 0 to m_AlbumTabNum - 1.
    ''' </summary>
    Public Sub SetInitializeEachGroupData()
        ResetmP()

        For i As Integer = 0 To m_AlbumTabNum - 1
            AlbumMultiShowRestoreData(i)
        Next
    End Sub
    ''' <summary>
    ''' After this, tab position i refers to slot i, until ExchangeGroup reorders the array.
    ''' </summary>
    Public Sub ResetmP()
        For i As Integer = 0 To m_AlbumTabNum - 1
            mP(i) = i
        Next
    End Sub

    ''' <summary>
    ''' X and Y are screen coordinates: they are converted to the tab control's client space before
    ''' being hit-tested against each tab header rectangle. tmpTabIndex is -1 unless a tab contains
    ''' the point, and then it is the first such tab. Any exception, for example from the control,
    ''' yields False.
    ''' </summary>
    Public Function IsCursorOnTab(ByVal tabcontrol As System.Windows.Forms.CustomTabControl, ByVal X As Single, ByVal Y As Single, ByRef tmpTabIndex As Integer) As Boolean
        Dim wPoint As System.Drawing.Point
        Dim aryRect() As System.Drawing.Rectangle
        Dim i As Integer
        Try

            wPoint = tabcontrol.PointToClient(New System.Drawing.Point(X, Y))
            tmpTabIndex = -1

            ReDim aryRect(tabcontrol.TabCount - 1)

            For i = 0 To tabcontrol.TabCount - 1
                aryRect(i) = tabcontrol.GetTabRect(i)
                If aryRect(i).Contains(wPoint.X, wPoint.Y) Then
                    tmpTabIndex = i
                    Return True
                End If
            Next
            Return False
        Catch
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Moves the group at OldTabIndex to NewTabIndex by rotating the slots in between, so the other
    ''' tabs keep their relative order. For example, with mP = {0,1,2,3}, moving 0 to 2 gives
    ''' {1,2,0,3}. Moving 2 to 0 from that result gives {0,1,2,3} again.
    ''' </summary>
    Public Sub ExchangeGroup(ByVal tabcontrol As System.Windows.Forms.CustomTabControl, ByVal OldTabIndex As Integer, ByVal NewTabIndex As Integer, ByVal tmpFlagMode As AlbumModeSelection)
        Dim i As Integer

        If OldTabIndex = NewTabIndex Then Return

        ' The active tab's data is handled through AlbumMultiShowRestoreData before mP changes,
        ' while m_AlbumTabIndex still refers to the old order.
        AlbumMultiShowRestoreData(m_AlbumTabIndex)

        Dim tmp As Integer

        tmp = mP(OldTabIndex)
        ' Moving right shifts the entries between the two positions one step left; moving left
        ' shifts them one step right. The saved tmp then fills the freed target position.
        If OldTabIndex < NewTabIndex Then
            For i = OldTabIndex To NewTabIndex - 1
                mP(i) = mP(i + 1)
            Next
        Else
            For i = OldTabIndex To NewTabIndex + 1 Step -1
                mP(i) = mP(i - 1)
            Next
        End If
        mP(NewTabIndex) = tmp

        ' The moved tab becomes the selected one, then every tab's caption is rewritten because
        ' each position may now show a different slot.
        frmAlbum.SetTabIndex(NewTabIndex, -1, False)

        For i = 0 To m_AlbumTabNum - 1
            SetTabPageText(tabcontrol, i, tmpFlagMode, False)
        Next
        tabcontrol.Refresh()
        cAlbum1.PictureChange()

    End Sub
    ''' <summary>
    ''' Reads eight values from the layout settings file in a fixed order with sequential Input.
    ''' Only the last three (paper flag, picture sheet number, tab number) are used. They choose
    ''' which tmNumberInfomation and tmStyle entries are copied into the shared number and style
    ''' settings. If the file is missing, nothing changes.
    ''' </summary>
    Public Sub ResetInputInfo()
        Dim FileNum As Integer
        Dim RetStr, OldFolderName, SettingFolderName, FileName As String
        Dim LayoutType, OldTabNum, OldPicSheetNum, OldFlagSelectedPaper As Integer
        Dim OldFlagSimple As Boolean
        Dim OldLayoutPage As Integer
        Dim osjisEncoding As System.Text.Encoding


        osjisEncoding = System.Text.Encoding.GetEncoding("shift_jis")
        SettingFolderName = cDrawPicture.GetSettingFileFolderPath() & cPublicVar.m_strPathSeparatorChar
        FileName = SettingFolderName & "RayoutSettings.ini"
        Try
            If System.IO.File.Exists(FileName) Then

                FileNum = FreeFile()

                FileOpen(FileNum, FileName, OpenMode.Input)
                ' The order of these Input calls must match the order in which the values were
                ' written. Reading one out of place shifts every later value.
                Input(FileNum, RetStr)
                Input(FileNum, OldFolderName)
                Input(FileNum, OldFlagSimple)
                Input(FileNum, LayoutType)
                Input(FileNum, OldLayoutPage)
                Input(FileNum, OldFlagSelectedPaper)
                Input(FileNum, OldPicSheetNum)
                Input(FileNum, OldTabNum)
                FileClose(FileNum)


                cPublicVar.m_FlagShowNumber = cPublicVar.tmNumberInfomation(OldFlagSelectedPaper).tmFlagShowNumber
                cPublicVar.m_FlagTBSelect = cPublicVar.tmNumberInfomation(OldFlagSelectedPaper).tmFlagTBSelect
                cPublicVar.m_FlagPosition = cPublicVar.tmNumberInfomation(OldFlagSelectedPaper).tmFlagPosition
                cPublicVar.m_TBSpace = cPublicVar.tmNumberInfomation(OldFlagSelectedPaper).tmTBSpace
                cPublicVar.m_NumFontName = cPublicVar.tmNumberInfomation(OldFlagSelectedPaper).tmNumFontName
                cPublicVar.m_NumFontSize = cPublicVar.tmNumberInfomation(OldFlagSelectedPaper).tmNumFontSize

                ' tmStyle is indexed by (tab number, picture sheet number, paper flag), the same
                ' three keys that tempAlbumStyles uses per page.
                cPublicVar.m_FlagKeisenShow = cPublicVar.tmStyle(OldTabNum, OldPicSheetNum, OldFlagSelectedPaper).tmKeisenShow
                cPublicVar.m_FlagYohakuShow = cPublicVar.tmStyle(OldTabNum, OldPicSheetNum, OldFlagSelectedPaper).tmYohakuShow
                mPicNum.m_TitleShowOneSelect = cPublicVar.tmStyle(OldTabNum, OldPicSheetNum, OldFlagSelectedPaper).tmTitleShowSelect
                mPicNum.m_CommentShowMultiSelect = cPublicVar.tmStyle(OldTabNum, OldPicSheetNum, OldFlagSelectedPaper).tmCommentShowSelect
                mPicNum.m_FileExtention = cPublicVar.tmStyle(OldTabNum, OldPicSheetNum, OldFlagSelectedPaper).tmFileExtention
                mPicNum.m_PictureDateFormat = cPublicVar.tmStyle(OldTabNum, OldPicSheetNum, OldFlagSelectedPaper).tmPictureDateFormat

                mPicNum.m_FlagDatePrefix = cPublicVar.tmStyle(OldTabNum, OldPicSheetNum, OldFlagSelectedPaper).tmFlagDatePrefix
                mPicNum.m_strDatePrefix = cPublicVar.tmStyle(OldTabNum, OldPicSheetNum, OldFlagSelectedPaper).tmstrDatePrefix
                mPicNum.m_strPicNumFormatLeft = cPublicVar.tmStyle(OldTabNum, OldPicSheetNum, OldFlagSelectedPaper).tmstrPicNumFormatLeft
                mPicNum.m_strPicNumFormatRight = cPublicVar.tmStyle(OldTabNum, OldPicSheetNum, OldFlagSelectedPaper).tmstrPicNumFormatRight
                mPicNum.m_PicStartNum = cPublicVar.tmStyle(OldTabNum, OldPicSheetNum, OldFlagSelectedPaper).tmPicStartNum
                mPicNum.m_PicNumFormat = cPublicVar.tmStyle(OldTabNum, OldPicSheetNum, OldFlagSelectedPaper).tmPicNumFormat

                cPublicVar.m_FlagCommentKeisenDraw = cPublicVar.m_FlagKeisenShow

            End If
        Catch
            ' FileNum stays 0 until FreeFile runs, so the close is attempted only after a number
            ' was obtained. A failure while closing is ignored as well.
            Try
                If FileNum <> 0 Then FileClose(FileNum)
            Catch
            End Try
        End Try

    End Sub
    ''' <summary>
    ''' Resets the group at tab Index to an empty album while keeping the active tab's state. The
    ''' data calls at the start run for m_AlbumTabIndex and then Index; the ones at the end run in
    ''' swapped order. Everything in between works on the shared cPublicVar state and the module's
    ''' tmPageInfo. cAlbumLayout.m_FlagDraw is True for the whole reset and set back to False only
    ''' at the end.
    ''' </summary>
    Public Sub InitializeIndicatedAlbumGroup(ByVal tabcontrol As System.Windows.Forms.CustomTabControl, ByVal Index As Integer, Optional ByVal FlagLayoutReset As Boolean = False)
        Dim i, TotalKosu As Integer

        cAlbumLayout.m_FlagDraw = True

        AlbumMultiShowRestoreData(m_AlbumTabIndex)
        AlbumMultiShowSetData(Index)
        cPublicVar.LayoutType = OrgLayoutType
        ' The layout settings file is reread only when the caller asks for it. By default the
        ' reset keeps whatever is currently loaded.
        If FlagLayoutReset = True Then cDrawPicture.ReadLayoutSettingInitialFile()

        cDrawPicture.CoverDataSetting()

        cPublicVar.m_MaxPicNum = 0
        cAlbumMamezuArray.m_MaxMamezuNum = 0

        cPublicVar.LastPicNum = 0

        cPrinterSetting.m_strPageRange = ""

        cPublicVar.m_PageStartNum = 1
        cPublicVar.m_FlagTCAlternated = True

        ' SinglePage gets one page starting at m_PageNumL 1. Single_DoublePage gets two pages
        ' starting at 1. Any other layout type gets two pages with m_PageNumL 0. In each case
        ' every page copies the currently selected tab, sheet and paper.
        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
            ReDim tmPageInfo(1)
            tmPageInfo(1).tmLayoutStyle = cPublicVar.m_SelectedTabNum
            tmPageInfo(1).tmSelectedPicSheetNum = cPublicVar.m_SelectedPicSheetNum
            tmPageInfo(1).tmFlagSelectedPaper = cPublicVar.m_FlagSelectedPaper
            cPublicVar.m_PageNumL = 1
            cPublicVar.m_TotalpageNum = 1
        ElseIf cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
            ReDim tmPageInfo(2)
            tmPageInfo(1).tmLayoutStyle = cPublicVar.m_SelectedTabNum
            tmPageInfo(1).tmSelectedPicSheetNum = cPublicVar.m_SelectedPicSheetNum
            tmPageInfo(1).tmFlagSelectedPaper = cPublicVar.m_FlagSelectedPaper
            tmPageInfo(2) = tmPageInfo(1)

            cPublicVar.m_PageNumL = 1
            cPublicVar.m_TotalpageNum = 2

        Else
            ReDim tmPageInfo(2)
            tmPageInfo(1).tmLayoutStyle = cPublicVar.m_SelectedTabNum
            tmPageInfo(1).tmSelectedPicSheetNum = cPublicVar.m_SelectedPicSheetNum
            tmPageInfo(1).tmFlagSelectedPaper = cPublicVar.m_FlagSelectedPaper
            tmPageInfo(2) = tmPageInfo(1)

            cPublicVar.m_PageNumL = 0
            cPublicVar.m_TotalpageNum = 2

        End If

        ' cPublicVar.m_TotalpageNum must already be set by the branch above, because it sizes the
        ' object array.
        cAlbumObjectArray.ResetAlbumTotalObject(cPageAttribute.GetTotalKosu(cPublicVar.m_TotalpageNum))

        cAlbum1.DeleteAlbumThumbBitmap(Index)
        cPublicVar.m_AlbumThumbBitmap = Nothing

        ' Slot 0 of tmPageInfo is filled with a copy of page 1, so it never stays as an empty
        ' record.
        tmPageInfo(0) = tmPageInfo(1)

        ' For example, two pages with GetKosu(1) = 6 give TotalKosu 12. The per-picture arrays are
        ' sized 0 to 12 and entries 1 to 12 are cleared, so index 0 is not set by the loop.
        TotalKosu = cPublicVar.m_TotalpageNum * cPageAttribute.GetKosu(1)

        ReDim cPublicVar.PicArray(TotalKosu)
        ReDim cPublicVar.TitleArray(TotalKosu)
        ReDim cPublicVar.RTFTitleArray(TotalKosu)
        ReDim cPublicVar.CommentArray(TotalKosu)
        ReDim cPublicVar.RTFCommentArray(TotalKosu)
        ReDim cPublicVar.HeaderArray(cPublicVar.m_TotalpageNum)
        ReDim cPublicVar.RTFHeaderArray(cPublicVar.m_TotalpageNum)
        ReDim cPublicVar.FooterArray(cPublicVar.m_TotalpageNum)
        ReDim cPublicVar.RTFFooterArray(cPublicVar.m_TotalpageNum)
        cAlbum1.EraseReserveArray()

        For i = 1 To TotalKosu
            cPublicVar.PicArray(i) = ""
            cPublicVar.TitleArray(i) = ""
            cPublicVar.CommentArray(i) = ""
            cPublicVar.RTFCommentArray(i) = ""
            cPublicVar.RTFTitleArray(i) = ""
        Next

        For i = 1 To cPublicVar.m_TotalpageNum
            cPublicVar.HeaderArray(i) = ""
            cPublicVar.FooterArray(i) = ""
            cPublicVar.RTFHeaderArray(i) = ""
            cPublicVar.RTFFooterArray(i) = ""
        Next

        ' After the reset, the number and style settings are copied from the currently selected
        ' tab, sheet and paper, using the same fields as ResetInputInfo.
        cPublicVar.m_FlagShowNumber = cPublicVar.tmNumberInfomation(cPublicVar.m_FlagSelectedPaper).tmFlagShowNumber
        cPublicVar.m_FlagTBSelect = cPublicVar.tmNumberInfomation(cPublicVar.m_FlagSelectedPaper).tmFlagTBSelect
        cPublicVar.m_FlagPosition = cPublicVar.tmNumberInfomation(cPublicVar.m_FlagSelectedPaper).tmFlagPosition
        cPublicVar.m_TBSpace = cPublicVar.tmNumberInfomation(cPublicVar.m_FlagSelectedPaper).tmTBSpace
        cPublicVar.m_NumFontName = cPublicVar.tmNumberInfomation(cPublicVar.m_FlagSelectedPaper).tmNumFontName
        cPublicVar.m_NumFontSize = cPublicVar.tmNumberInfomation(cPublicVar.m_FlagSelectedPaper).tmNumFontSize

        cPublicVar.m_FlagKeisenShow = cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper).tmKeisenShow
        cPublicVar.m_FlagYohakuShow = cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper).tmYohakuShow
        mPicNum.m_TitleShowOneSelect = cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper).tmTitleShowSelect
        mPicNum.m_CommentShowMultiSelect = cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper).tmCommentShowSelect
        mPicNum.m_FileExtention = cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper).tmFileExtention
        mPicNum.m_PictureDateFormat = cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper).tmPictureDateFormat

        mPicNum.m_FlagDatePrefix = cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper).tmFlagDatePrefix
        mPicNum.m_strDatePrefix = cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper).tmstrDatePrefix
        mPicNum.m_strPicNumFormatLeft = cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper).tmstrPicNumFormatLeft
        mPicNum.m_strPicNumFormatRight = cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper).tmstrPicNumFormatRight
        mPicNum.m_PicStartNum = cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper).tmPicStartNum
        mPicNum.m_PicNumFormat = cPublicVar.tmStyle(cPublicVar.m_SelectedTabNum, cPublicVar.m_SelectedPicSheetNum, cPublicVar.m_FlagSelectedPaper).tmPicNumFormat

        cPublicVar.m_FlagCommentKeisenDraw = cPublicVar.m_FlagKeisenShow


        ' If an album path is set, its registration is removed before the path is cleared, and the
        ' group name goes back to the default folder name of its slot.
        If cPublicVar.m_AlbumPath <> "" Then cRegisterAlbum.DeleteRegAlbumDataName()
        mFileOpenNew.SetAlbumPath("", "", "")
        SetAlbumGroupName(Index, GetDefaultGroupFolderName(GetAlbumIndex(Index)))

        SetTabPageText(tabcontrol, Index, True, False)


        cPublicVar.m_HeaderFooterLogoInfo.HeaderLogoInfo.strFileName = ""
        cPublicVar.m_HeaderFooterLogoInfo.FooterLogoInfo.strFileName = ""

        AlbumMultiShowRestoreData(Index)
        AlbumMultiShowSetData(m_AlbumTabIndex)
        cAlbumLayout.m_FlagDraw = False

    End Sub
    ''' <summary>
    ''' Copies every entry of the source group's temporary data folder into the destination group's
    ''' folder through the shell copy operation, creating the destination if needed. It returns
    ''' False when the source is missing, when creating the destination fails, or when the copy is
    ''' aborted, and True otherwise.
    ''' </summary>
    Private Function CopyGroupFolderToOtherGroupFolder(ByVal SrcIndex As Integer, ByVal DestIndex As Integer) As Boolean
        Dim retc1 As cAPIFunctions.SHFILEOPSTRUCT
        Dim szSrcPath, szDestPath, szReturnString As String
        Dim Flags As Integer
        Dim retFunc As Integer

        retc1 = New cAPIFunctions.SHFILEOPSTRUCT
        szSrcPath = GetAlbumTempDataFolderPath(SrcIndex)

        szDestPath = GetAlbumTempDataFolderPath(DestIndex)

        If cAlbum1.DirectoryExists(szSrcPath) = False Then Return False

        ' A trailing separator is removed from the destination before the existence check and
        ' before it is used as pTo. The source keeps its form, and the wildcard is appended
        ' directly to it.
        If szDestPath.Substring(szDestPath.Length - 1, 1) = cPublicVar.m_strPathSeparatorChar Then szDestPath = szDestPath.Substring(0, szDestPath.Length - 1)

        If My.Computer.FileSystem.DirectoryExists(szDestPath) = False Then
            Try
                My.Computer.FileSystem.CreateDirectory(szDestPath)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show(ex.Message, "IxvoRia", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Return False
            End Try
        End If

        Flags = &H110 ' FOF_NOCONFIRMATION + FOF_NOCONFIRMMKDIR
        Flags = Flags + &H400 ' FOF_NOERRORUI
        ' Shell file operation strings are lists ended by two null characters, so each path is
        ' given two terminators here.
        retc1.lpszProgressTitle = "グループフォルダ内のファイルコピー" & vbNullChar & vbNullChar
        retc1.hwnd = frmAlbum.Handle.ToInt32
        retc1.wFunc = 2 ' FO_COPY
        retc1.pFrom = szSrcPath & "*" & vbNullChar & vbNullChar
        retc1.fAnyOperationsAborted = 0
        retc1.pTo = szDestPath & vbNullChar & vbNullChar
        retc1.fFlags = Flags
        retFunc = cAPIFunctions.SHFileOperation(retc1)

        ' On abort, the partly copied destination is deleted permanently and then recreated empty.
        ' A failure while recreating it is ignored, and the function still returns False.
        If retc1.fAnyOperationsAborted <> 0 Then

            szReturnString = "グループフォルダ内のファイルコピーがキャンセルされました。"
            System.Windows.Forms.MessageBox.Show(szReturnString, "IxvoRia", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            My.Computer.FileSystem.DeleteDirectory(szDestPath, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)

            Try
                My.Computer.FileSystem.CreateDirectory(szDestPath)
            Catch
            End Try

            Return False
        Else
            Return True
        End If


    End Function

End Module
