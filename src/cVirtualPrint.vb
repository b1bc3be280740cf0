Imports AxXlsxReport

Module cVirtualPrint

    ''' <summary>
    ''' Holds the last kind detected by IsVirtualPrinter; it is left unchanged when no pattern
    ''' matches, so it keeps whatever value it had before.
    ''' </summary>
    Public emVirtualPrinterType As VirtualPrinterType

    ''' <summary>
    ''' Printer kinds recognised by IsVirtualPrinter; in this module only mm_AdobePDF changes
    ''' behaviour, by making VirtualPrint call frmPDFNoticeShow.
    ''' </summary>
    Public Enum VirtualPrinterType
        mm_AdobePDF
        mm_Docuworks
        mm_Else
    End Enum

    ''' <summary>
    ''' Returns False only when the notice is enabled and the dialog has left DialogResult.Cancel in
    ''' cDrawPicture.m_ReturnDialog. The ShowDialog return value itself is ignored, so the dialog
    ''' must set that field before closing. With the notice disabled it returns True without showing
    ''' anything.
    ''' </summary>
    Public Function frmPDFNoticeShow() As Boolean

        If m_FlagAdobeNoticeShow = True Then
            frmPDFnotice.ShowDialog()
            If cDrawPicture.m_ReturnDialog = DialogResult.Cancel Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Uppercases the name before each Like test, so matching ignores case under any Option Compare
    ''' setting. The two specific patterns are tested before the generic "*PDF*" one, so a name
    ''' matching both gets the specific kind. Example: a name ending in " pdf" becomes "... PDF",
    ''' misses the first two patterns, and returns True with mm_Else. A name matching no pattern
    ''' returns False.
    ''' </summary>
    Public Function IsVirtualPrinter(emXlsReport1 As AxXlsxReport.AxXlsxReport) As Boolean

        Dim strPrinter As String = Nothing

        strPrinter = emXlsReport1.Printer.PrinterName
        IsVirtualPrinter = False
        If strPrinter.ToUpper Like "*ADOBE PDF*" Then
            IsVirtualPrinter = True
            emVirtualPrinterType = VirtualPrinterType.mm_AdobePDF

        ElseIf strPrinter.ToUpper Like "*DOCUWORKS*" Then
            IsVirtualPrinter = True
            emVirtualPrinterType = VirtualPrinterType.mm_Docuworks

        ElseIf strPrinter.ToUpper Like "*PDF*" Then
            IsVirtualPrinter = True
            emVirtualPrinterType = VirtualPrinterType.mm_Else

        End If

    End Function

    ''' <summary>
    ''' Converts preview page numbers, which count the cover and group-title pages at the front,
    ''' into album page numbers by subtracting i, the number of those leading pages. Example for
    ''' SinglePrint with cover and title shown: i = 2, so 5-10 becomes 3-8, and a start of 2 (inside
    ''' the leading pages) is clamped to 1, giving 1-8. Under any other layout value, startNum and
    ''' endNum keep the values the caller passed in.
    ''' </summary>
    Private Sub SetPageNum(ByRef startNum As Integer, ByRef endNum As Integer, startPageNum As Integer, endPageNum As Integer, ByRef tmpFlagShowCover As Boolean, tmpFlagShowGroupTitle As Boolean)

        Dim i As Integer

        i = 0

        ' This count always equals what GetCoverAndGroupTitlePageNum returns for the same flags.
        If m_PrintLayoutType = PrintType.SinglePrint Then

            If tmpFlagShowCover = True Then
                i = i + 1
            End If

            If tmpFlagShowGroupTitle = True Then
                i = i + 1
            End If

        ElseIf m_PrintLayoutType = PrintType.PageFolderPrint Then

            If tmpFlagShowCover = True Then
                i = i + 1
            End If

            If tmpFlagShowGroupTitle = True Then
                i = i + 1
            End If

        ElseIf m_PrintLayoutType = PrintType.DoublePrint Then

            If tmpFlagShowCover = True Then
                i = i + 2
            End If

            If tmpFlagShowGroupTitle = True Then
                i = i + 2
            End If

        End If


        ' A start at or below i means the request begins on a cover or title page, so the album
        ' range starts at its first page.
        If m_PrintLayoutType = PrintType.SinglePrint Then

            If startPageNum <= i Then
                startNum = 1
                endNum = endPageNum - i
            Else
                startNum = startPageNum - i
                endNum = endPageNum - i
            End If

        ElseIf m_PrintLayoutType = PrintType.PageFolderPrint Then

            If startPageNum <= i Then
                ' For PageFolderPrint and DoublePrint, the shifted numbers go through
                ' RealPageNumFor袋とじ and RealPageNumFor見開き before being returned.
                startNum = RealPageNumFor袋とじ(1)
                endNum = RealPageNumFor袋とじ(endPageNum - i)
            Else
                startNum = RealPageNumFor袋とじ(startPageNum - i)
                endNum = RealPageNumFor袋とじ(endPageNum - i)
            End If

        ElseIf m_PrintLayoutType = PrintType.DoublePrint Then

            If startPageNum <= i Then
                startNum = RealPageNumFor見開き(1)
                endNum = RealPageNumFor見開き(endPageNum - i)

            Else
                startNum = RealPageNumFor見開き(startPageNum - i)
                endNum = RealPageNumFor見開き(endPageNum - i)

            End If


        End If

    End Sub

    ''' <summary>
    ''' Returns True when any shown leading page (cover, title or both) has an orientation flag
    ''' different from GetFlagTY(1). With both hidden, no branch runs and the Boolean default False
    ''' is returned. VirtualPrint uses this only for the first output tab, the only one that can
    ''' carry a cover.
    ''' </summary>
    Private Function GetFlagCoverGroupTitleOrientationDifferent() As Boolean

        If m_FlagShowCover = True And m_FlagShowGroupTitle = True Then

            If GetFlagTY(1) = FlagCoverPrintOrientation And GetFlagTY(1) = m_GroupTitleFormatSetting.FlagGroupTilePrintOrientation Then
                Return False
            Else
                Return True
            End If

        ElseIf m_FlagShowCover = True Then
            If GetFlagTY(1) = FlagCoverPrintOrientation Then
                Return False
            Else
                Return True
            End If
        ElseIf m_FlagShowGroupTitle = True Then

            If GetFlagTY(1) = m_GroupTitleFormatSetting.FlagGroupTilePrintOrientation _
                Then
                Return False
            Else
                Return True
            End If

        End If

    End Function

    ''' <summary>
    ''' Checks the title alone for later tabs: it compares the title orientation with the first-page
    ''' flag of the album that GetAlbumIndex maps Index to. Returns False whenever titles are
    ''' hidden, so no separate title job is made.
    ''' </summary>
    Public Function GetFlagGroupTitleOrientationDifferent(Index As Integer) As Boolean

        If m_FlagShowGroupTitle = True Then

            If tempAlbumGetFlagTY(GetAlbumIndex(Index), 1) = m_GroupTitleFormatSetting.FlagGroupTilePrintOrientation _
                Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Emits the cover as its own job only when its orientation differs. Otherwise nothing is
    ''' printed and p stays where it was, leaving the cover to the following range. The range is
    ''' always at the very start, "1-1", or "1-2" for DoublePrint, and p advances by the pages used.
    ''' GroupName is passed ByVal, so the suffix added here does not reach the caller.
    ''' </summary>
    Private Sub VirtualPrintCover(nCopies As Integer, FlagOrientationDifferent As Boolean, ByRef p As Integer, GroupName As String)

        If FlagOrientationDifferent = True Then
            GroupName = GroupName & "(カバー)"
            If m_PrintLayoutType <> PrintType.DoublePrint Then
                PrintPreviewForm.XlsxReport1.Out.DoPrint(GroupName, "1-1", nCopies)
                p = p + 1
            Else
                PrintPreviewForm.XlsxReport1.Out.DoPrint(GroupName, "1-2", nCopies)
                p = p + 2
            End If
        End If

    End Sub

    ''' <summary>
    ''' Works like VirtualPrintCover but places the range after earlier output, starting at p +
    ''' PrintedTotalPageNum. Example: DoublePrint with the cover already taken (p = 3) and
    ''' PrintedTotalPageNum 0 gives "3-4", and p becomes 5. For a later album with p = 1 and
    ''' PrintedTotalPageNum 20 it gives "21-22".
    ''' </summary>
    Private Sub VirtualPrintGroupTitle(nCopies As Integer, FlagOrientationDifferent As Boolean, ByRef p As Integer, GroupName As String, PrintedTotalPageNum As Integer)

        If FlagOrientationDifferent = True Then

            If m_PrintLayoutType <> PrintType.DoublePrint Then
                PrintPreviewForm.XlsxReport1.Out.DoPrint(GroupName & "(鑑)", (p + PrintedTotalPageNum).ToString + "-" + (p + PrintedTotalPageNum).ToString, nCopies)
                p = p + 1
            Else
                PrintPreviewForm.XlsxReport1.Out.DoPrint(GroupName & "(鑑)", (p + PrintedTotalPageNum).ToString + "-" + (p + 1 + PrintedTotalPageNum).ToString, nCopies)
                p = p + 2
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when no output tab needs separate jobs. Each tab with m_GroupTabOutPut set
    ''' must match the reference paper size and default orientation, have no orientation change
    ''' across its pages, and not need a separate title. Tabs that are not output are skipped, and
    ''' with none output the result is True. The first mismatch returns False at once.
    ''' </summary>
    Public Function IsAllPaperSizeAndOrientationSame() As Boolean

        Dim tmpFlagPaperSize As Integer
        Dim DefaultFlagTy As Integer
        Dim TmpIndex As Integer

        Dim startNum As Integer
        Dim endNum As Integer

        ' The reference values are read from index 0 directly, while the loop maps each tab
        ' through GetAlbumIndex.
        tmpFlagPaperSize = tempAlbumFlagPaperSize(0)
        DefaultFlagTy = tempAlbumGetDefaultFlagTY(0)

        For i = 0 To m_AlbumTabNum - 1

            If m_GroupTabOutPut(i) = False Then
                Continue For
            End If

            TmpIndex = GetAlbumIndex(i)

            ' A title needing its own orientation forces the per-album path even when paper size
            ' and pages agree.
            If GetFlagGroupTitleOrientationDifferent(i) = True Then
                Return False
            End If

            If tempAlbumFlagPaperSize(TmpIndex) <> tmpFlagPaperSize Then
                Return False
            End If

            ' Checks the whole album, from page 1 to tempAlbumTotalpageNum, whatever range was
            ' requested.
            startNum = 1
            endNum = tempAlbumTotalpageNum(TmpIndex)

            If IstempAlbumDifferentOrientationExists(TmpIndex, startNum, endNum) = True Then

                Return False

            End If

            If tempAlbumGetDefaultFlagTY(TmpIndex) <> DefaultFlagTy Then
                Return False
            End If

        Next
        Return True

    End Function
    ''' <summary>
    ''' Compares each page with the next one across startPageNum..endPageNum and returns True at the
    ''' first change. With one page or none, the loop never runs and the implicit default False is
    ''' returned. Example: flags 0,0,1,1 over pages 1-4 return True when page 2 is compared with
    ''' page 3.
    ''' </summary>
    Private Function IstempAlbumDifferentOrientationExists(Index As Integer, startPageNum As Integer, endPageNum As Integer) As Boolean

        Dim i As Integer

        For i = startPageNum To endPageNum - 1
            If tempAlbumGetFlagTY(Index, i) <> tempAlbumGetFlagTY(Index, i + 1) Then
                Return True
            End If
        Next

    End Function

    ''' <summary>
    ''' Reduces tmFlagSelectedPaper to a two-value flag: 0, 2, 4, 6 and 8 give 0, and any other
    ''' value, including 10 or a negative, gives 1. If reading the page info throws, for instance on
    ''' an out-of-range index, the empty Catch swallows the error and the function returns the
    ''' Integer default 0.
    ''' </summary>
    Public Function tempAlbumGetFlagTY(Index As Integer, PageNum As Integer) As Integer
        Try
            Select Case tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper
                Case 0, 2, 4, 6, 8
                    Return 0
                Case Else
                    Return 1
            End Select
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Builds the "first-last" range string for one album's body job, counted from the first
    ''' requested page and offset by PrintedTotalPageNum. Cover pages count only when
    ''' PrintedTotalPageNum is 0; title pages always count. Passing False for FlagIncludeCover or
    ''' FlagIncludeGroupTitle moves the start past pages already printed separately. Example:
    ''' SinglePrint, pages 1-10, cover and title, PrintedTotalPageNum 0 gives "1-12" with both flags
    ''' True and "3-12" with both False. No return type is declared, so the string comes back as
    ''' Object.
    ''' </summary>
    Private Function GetSingleFileGroupPrintstrPageRange(Index As Integer, FlagGroup As Boolean, startPageNum As Integer, endPageNum As Integer, _
                                                         tmpFlagShowCover As Boolean, tmpFlagShowGroupTitle As Boolean, FlagIncludeCover As Boolean, _
                                                         FlagIncludeGroupTitle As Boolean, _
                                                         PrintedTotalPageNum As Integer)

        'FlagIncludeCover,FlagIncludeGroupTitleが　trueの場合、単一アルバムの見開き印刷、袋とじ印刷では、それぞれ１枚目に表紙、鑑が来るようにする。

        Dim CoverPageNum As Integer
        Dim GroupTitlePageNum As Integer
        Dim GroupTitleAndCoverPageNum As Integer
        Dim strPrint As String = String.Empty
        Dim HigherBoundPageNum As Integer
        Dim LowerBoundPageNum As Integer
        Dim printTotalpageNum As Integer
        Dim TmpPageJoinNum As Integer

        CoverPageNum = 0
        GroupTitlePageNum = 0

        ' With FlagGroup set, the passed range is replaced by the whole group; VirtualPrint passes
        ' FlagMultiFiles here.
        If FlagGroup = True Then
            startPageNum = 1
            endPageNum = GetGroupPageNum(Index, vbReportOutPut.MM_Print)
        End If


        ' For PageFolderPrint, the upper bound is recomputed from GetAdjustedTotalPageNum, so the
        ' range length follows that count rather than the raw end page. DoublePrint does the same
        ' with GetPageRollAdjustedTotalPageNum.
        If m_PrintLayoutType = PrintType.PageFolderPrint Then
            LowerBoundPageNum = startPageNum
            HigherBoundPageNum = endPageNum
            printTotalpageNum = GetAdjustedTotalPageNum(LowerBoundPageNum, HigherBoundPageNum)
            HigherBoundPageNum = LowerBoundPageNum + printTotalpageNum - 1

            ' PrintedTotalPageNum 0 marks the first album of the run, the only one preceded by a
            ' cover.
            If PrintedTotalPageNum = 0 Then ''2-ページ目
                If tmpFlagShowCover = True Then
                    CoverPageNum = 1
                End If
            End If

            If tmpFlagShowGroupTitle = True Then
                GroupTitlePageNum = 1
            End If
        ElseIf m_PrintLayoutType = PrintType.DoublePrint Then
            LowerBoundPageNum = startPageNum
            HigherBoundPageNum = endPageNum
            printTotalpageNum = GetPageRollAdjustedTotalPageNum(LowerBoundPageNum, HigherBoundPageNum)
            HigherBoundPageNum = LowerBoundPageNum + printTotalpageNum - 1

            If PrintedTotalPageNum = 0 Then ''2-ページ目
                If tmpFlagShowCover = True Then
                    CoverPageNum = 2
                End If
            End If
            If tmpFlagShowGroupTitle = True Then
                GroupTitlePageNum = 2
            End If
        Else
            LowerBoundPageNum = startPageNum
            HigherBoundPageNum = endPageNum
            If PrintedTotalPageNum = 0 Then ''2-ページ目
                If tmpFlagShowCover = True Then
                    CoverPageNum = 1
                End If
            End If

            If tmpFlagShowGroupTitle = True Then
                GroupTitlePageNum = 1
            End If
        End If


        ' TmpPageJoinNum counts leading pages to skip at the start of the range. They are still
        ' added to the upper bound below, so the end page is the same either way.
        TmpPageJoinNum = 0
        If FlagIncludeCover = False Then
            TmpPageJoinNum = TmpPageJoinNum + CoverPageNum
        End If

        If FlagIncludeGroupTitle = False Then
            TmpPageJoinNum = TmpPageJoinNum + GroupTitlePageNum
        End If

        ' Example for a later album: title only, pages 1-8, PrintedTotalPageNum 12, both include
        ' flags False. TmpPageJoinNum is 1 and the upper bound is 8 + 1 = 9, giving "14-21".
        HigherBoundPageNum = HigherBoundPageNum + (CoverPageNum + GroupTitlePageNum)

        ' The span depends only on HigherBoundPageNum - LowerBoundPageNum, so a request for pages
        ' 3-10 yields the same length as 1-8, numbered from 1.
        strPrint = (1 + TmpPageJoinNum + PrintedTotalPageNum).ToString & "-" & (HigherBoundPageNum - LowerBoundPageNum + 1 + PrintedTotalPageNum)

        Return strPrint

    End Function

    ''' <summary>
    ''' Returns one album's last output page, counting its own leading pages but not earlier albums.
    ''' That is the (adjusted) end page plus one per shown cover or title, or two each under
    ''' DoublePrint. Unlike the range builder, it counts the cover whatever the album's position in
    ''' the run. Example: SinglePrint, pages 1-10, cover and title shown gives 12.
    ''' </summary>
    Private Function GetSingleGroupEndNum(Index As Integer, FlagGroup As Boolean, startPageNum As Integer, endPageNum As Integer, _
                                                         tmpFlagShowCover As Boolean, tmpFlagShowGroupTitle As Boolean) As Integer


        Dim CoverPageNum As Integer
        Dim GroupTitlePageNum As Integer
        Dim GroupTitleAndCoverPageNum As Integer
        Dim strPrint As String = String.Empty
        Dim HigherBoundPageNum As Integer
        Dim LowerBoundPageNum As Integer
        Dim TotalpageNum As Integer


        If FlagGroup = True Then
            startPageNum = 1
            endPageNum = GetGroupPageNum(Index, vbReportOutPut.MM_Print)
        End If

        If m_PrintLayoutType = PrintType.PageFolderPrint Then
            LowerBoundPageNum = startPageNum
            HigherBoundPageNum = endPageNum
            TotalpageNum = GetAdjustedTotalPageNum(LowerBoundPageNum, HigherBoundPageNum)
            HigherBoundPageNum = LowerBoundPageNum + TotalpageNum - 1

            If tmpFlagShowCover = True Then
                HigherBoundPageNum = HigherBoundPageNum + 1
            End If

            If tmpFlagShowGroupTitle = True Then
                HigherBoundPageNum = HigherBoundPageNum + 1
            End If

        ElseIf m_PrintLayoutType = PrintType.DoublePrint Then
            LowerBoundPageNum = startPageNum
            HigherBoundPageNum = endPageNum
            TotalpageNum = GetPageRollAdjustedTotalPageNum(LowerBoundPageNum, HigherBoundPageNum)

            HigherBoundPageNum = LowerBoundPageNum + TotalpageNum - 1

            If tmpFlagShowCover = True Then
                HigherBoundPageNum = HigherBoundPageNum + 2
            End If

            If tmpFlagShowGroupTitle = True Then
                HigherBoundPageNum = HigherBoundPageNum + 2
            End If

        Else
            LowerBoundPageNum = startPageNum
            HigherBoundPageNum = endPageNum

            If tmpFlagShowCover = True Then
                HigherBoundPageNum = HigherBoundPageNum + 1
            End If

            If tmpFlagShowGroupTitle = True Then
                HigherBoundPageNum = HigherBoundPageNum + 1
            End If

        End If


        Return HigherBoundPageNum

    End Function

    ''' <summary>
    ''' Counts the leading pages before an album's body: one per shown cover or title for
    ''' SinglePrint and PageFolderPrint, two each for DoublePrint. Any other layout gives 0, since
    ''' the function variable starts at 0. Example: DoublePrint with both shown gives 4.
    ''' </summary>
    Private Function GetCoverAndGroupTitlePageNum(tmpFlagShowCover As Boolean, tmpFlagShowGroupTitle As Boolean) As Integer

        If m_PrintLayoutType = PrintType.SinglePrint Then

            If tmpFlagShowCover = True Then
                GetCoverAndGroupTitlePageNum = GetCoverAndGroupTitlePageNum + 1
            End If

            If tmpFlagShowGroupTitle = True Then
                GetCoverAndGroupTitlePageNum = GetCoverAndGroupTitlePageNum + 1
            End If

        ElseIf m_PrintLayoutType = PrintType.PageFolderPrint Then

            If tmpFlagShowCover = True Then
                GetCoverAndGroupTitlePageNum = GetCoverAndGroupTitlePageNum + 1
            End If

            If tmpFlagShowGroupTitle = True Then
                GetCoverAndGroupTitlePageNum = GetCoverAndGroupTitlePageNum + 1
            End If

        ElseIf m_PrintLayoutType = PrintType.DoublePrint Then

            If tmpFlagShowCover = True Then
                GetCoverAndGroupTitlePageNum = GetCoverAndGroupTitlePageNum + 2
            End If

            If tmpFlagShowGroupTitle = True Then
                GetCoverAndGroupTitlePageNum = GetCoverAndGroupTitlePageNum + 2
            End If

        End If

    End Function

    ''' <summary>
    ''' In preview the range can start anywhere, and the cover, always page 1, belongs to it only
    ''' when the range starts at 1.
    ''' </summary>
    Private Function PreviewPrintIncludeCover(startPageNum As Integer, tmpFlagShowCover As Boolean) As Boolean

        If tmpFlagShowCover = True Then

            If startPageNum = 1 Then
                Return True
            Else
                Return False
            End If

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' The title is page 2 when a cover precedes it and page 1 otherwise, so it falls inside the
    ''' range when the start is at or before that page. The test is the same under every layout,
    ''' DoublePrint included.
    ''' </summary>
    Private Function PreviewPrintIncludeGroupTitle(startPageNum As Integer, tmpFlagShowCover As Boolean, tmpFlagShowGroupTitle As Boolean) As Boolean

        If tmpFlagShowCover = True Then
            If tmpFlagShowGroupTitle = True Then

                If startPageNum <= 2 Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If

        Else

            If tmpFlagShowGroupTitle = True Then

                If startPageNum = 1 Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If

        End If

    End Function

    ''' <summary>
    ''' Sends the requested pages as DoPrint jobs. With blnPreview True, startPageNum and endPageNum
    ''' are preview numbers that include leading pages; with False, each album is handled from its
    ''' own page numbers. Job names are the group name plus cnt2, which restarts at 1 for each
    ''' album. In the split loops, nCopies 0 is passed on as Missing.Value, so the component applies
    ''' its own default copy count.
    ''' </summary>
    Public Sub VirtualPrint(startPageNum As Integer, endPageNum As Integer, nCopies As Integer, ByRef blnPreview As Boolean)

        Dim FlagMultiFiles As Boolean
        Dim p As Integer
        Dim j As Integer
        Dim tmpPrintStr As String
        Dim endpagenum2 As Integer
        Dim cnt2 As Integer
        Dim cnt3 As Integer
        Dim PrintStartPageNum As Integer
        Dim PrintEndPageNum As Integer
        Dim tmpGroupTabOutPutNumber As Integer
        Dim tmpFlagGroupTitleOrientationDifferent As Boolean
        Dim tmpGroupName As String
        Dim tmpFlagShowCover As Boolean
        Dim tmpFlagShowGroupTitle As Boolean
        Dim PrintStartPageNumSinglePrint As Integer
        Dim PrintEndPageNumSinglePrint As Integer
        Dim PrintedTotalPageNum As Integer
        Dim tmpPrintEndPageNum As Integer
        Dim tmpCoverAndGroupTitlePageNum As Integer

        FlagMultiFiles = IsMultiGroup()
        ' From here on, a run-time error skips to the next statement, so a failing DoPrint or
        ' lookup does not stop later jobs or the closing AlbumMultiShowSetData call.
        On Error Resume Next

        ' These are local copies because the loop turns the cover off after the first album; the
        ' module flags themselves are never changed.
        tmpFlagShowCover = m_FlagShowCover
        tmpFlagShowGroupTitle = m_FlagShowGroupTitle

        ' This shortcut applies when nothing needs splitting: at most one cover job and one body
        ' job go out under a fixed job name, and the per-album loop is skipped.
        If IsAllPaperSizeAndOrientationSame() = True Then


            If GetFlagTY(1) = FlagCoverPrintOrientation Then 'アルバムカバー有りの時、印刷方向とカバー印刷方向が同じような時は最初から最後まで印刷出来る。
                'タブ毎の設定 はグレー
                'タブ毎の印刷方向のチェックがはずされていても または　PDF印刷など　bln自動見開き判別が入っている時、で印刷する時は鑑印刷が正しく出来ない。
                'この辺　まだ　多少怪しい

                If blnPreview = True Then
                    ' Preview numbers already include the leading pages, so the range is passed on
                    ' unchanged.
                    tmpPrintStr = startPageNum & "-" & endPageNum
                    PrintPreviewForm.XlsxReport1.Out.DoPrint("zalrazo", tmpPrintStr, nCopies)
                Else

                    If FlagMultiFiles = True Then
                        ' With several groups, the whole output goes out as one job, from 1 to the
                        ' grand total given by GetGroupTotalPageNum.
                        tmpPrintEndPageNum = GetGroupTotalPageNum(vbReportOutPut.MM_Print, True)
                        tmpPrintStr = "1-" & tmpPrintEndPageNum
                    Else
                        ' The Index argument is read only when FlagGroup is True, so j, still 0
                        ' here, has no effect.
                        tmpPrintStr = GetSingleFileGroupPrintstrPageRange(j, FlagMultiFiles, startPageNum, endPageNum,
                                             m_FlagShowCover, m_FlagShowGroupTitle, True, True, 0) '見開き時でも下で計算してるので切り詰めないから大丈夫
                    End If
                    PrintPreviewForm.XlsxReport1.Out.DoPrint("zalrazo", tmpPrintStr, nCopies)

                End If


            Else
                'タブ毎の設定　グレー　へいきんじわりを選択すると青
                If blnPreview = True Then

                    ' The cover's orientation differs from the first page, so the cover goes out
                    ' alone and the body starts after it. Example: preview 1-12 under DoublePrint
                    ' gives "1-2", then "3-12".
                    PrintStartPageNum = startPageNum
                    If PreviewPrintIncludeCover(startPageNum, tmpFlagShowCover) = True Then '最初から印刷開始の時
                        If m_PrintLayoutType <> PrintType.DoublePrint Then
                            PrintPreviewForm.XlsxReport1.Out.DoPrint("zalrazo(表紙)", "1-1", nCopies)
                            PrintStartPageNum = PrintStartPageNum + 1
                        Else
                            PrintPreviewForm.XlsxReport1.Out.DoPrint("zalrazo(表紙)", "1-2", nCopies)
                            PrintStartPageNum = PrintStartPageNum + 2
                        End If
                    End If
                    tmpPrintStr = PrintStartPageNum.ToString & "-" & endPageNum
                    PrintPreviewForm.XlsxReport1.Out.DoPrint("zalrazo", tmpPrintStr, nCopies)

                Else
                    ' In print mode the cover job is sent whenever a cover is shown, whatever
                    ' startPageNum is.
                    PrintStartPageNum = startPageNum
                    If tmpFlagShowCover = True Then
                        If m_PrintLayoutType <> PrintType.DoublePrint Then
                            PrintPreviewForm.XlsxReport1.Out.DoPrint("zalrazo(表紙)", "1-1", nCopies)
                            PrintStartPageNum = PrintStartPageNum + 1
                        Else
                            PrintPreviewForm.XlsxReport1.Out.DoPrint("zalrazo(表紙)", "1-2", nCopies)
                            PrintStartPageNum = PrintStartPageNum + 2
                        End If
                    End If

                    If FlagMultiFiles = True Then
                        tmpPrintEndPageNum = GetGroupTotalPageNum(vbReportOutPut.MM_Print, True)
                        tmpPrintStr = PrintStartPageNum.ToString & "-" & tmpPrintEndPageNum
                    Else
                        tmpPrintStr = GetSingleFileGroupPrintstrPageRange(j, FlagMultiFiles, startPageNum, endPageNum,
                                                 tmpFlagShowCover, tmpFlagShowGroupTitle, True, True, 0)
                    End If

                    PrintPreviewForm.XlsxReport1.Out.DoPrint("zalrazo", tmpPrintStr, nCopies)
                End If
            End If

            ' Every exit from this method ends with this call on m_AlbumTabIndex, after the loop
            ' may have called it for other tabs.
            AlbumMultiShowSetData(m_AlbumTabIndex)
            Exit Sub

        End If

        ' Counts the cover and title pages of the first album. It is counted again for each album
        ' in the loop, and the offsets in the split loops rely on that count.
        tmpCoverAndGroupTitlePageNum = GetCoverAndGroupTitlePageNum(tmpFlagShowCover, tmpFlagShowGroupTitle)

        PrintedTotalPageNum = 0

        ' Each output tab gets its own cover, title and body jobs, and PrintedTotalPageNum pushes
        ' each album's ranges past the pages already emitted.
        For i = 0 To m_AlbumTabNum - 1

            If m_GroupTabOutPut(i) = False Then
                Continue For
            End If

            ' The notice is shown once, before the first output tab, only in preview mode and only
            ' for mm_AdobePDF; choosing Cancel abandons the whole print.
            If i = GetMinGroupTabOutPutIndex() Then
                If blnPreview = True Then
                    If emVirtualPrinterType = VirtualPrinterType.mm_AdobePDF Then
                        If Not frmPDFNoticeShow() Then
                            AlbumMultiShowSetData(m_AlbumTabIndex)
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' This call on i comes before any per-album lookup for this tab.
            AlbumMultiShowSetData(i)
            'タブ毎の設定が青のアルバム単位でもOKの迷路
            tmpGroupName = GetAlbumGroupName(i)

            cnt2 = 1

            If FlagMultiFiles = True Then

                ' With several groups, each album is printed whole, from 1 to its group page
                ' count, and the requested range is ignored.
                startPageNum = 1
                endPageNum = GetGroupPageNum(i, vbReportOutPut.MM_Print)

                If m_PrintLayoutType = PrintType.PageFolderPrint Then
                    ' CInt rounds halves to even, so 10 pages give 5, 7 give 4 and 5 give 2.
                    endPageNum = CInt(endPageNum / 2)
                End If

                ' In preview the end is extended to match preview numbering: the first album gains
                ' its cover and title pages, later albums only a title.
                If PrintedTotalPageNum = 0 Then
                    If blnPreview = True Then
                        endPageNum = endPageNum + GetCoverAndGroupTitlePageNum(tmpFlagShowCover, tmpFlagShowGroupTitle)
                    End If
                Else

                    ' The cover flag is cleared for this album and every later one, since nothing
                    ' resets it, so only the first album gets a cover.
                    tmpFlagShowCover = False
                    If blnPreview = True Then
                        If tmpFlagShowGroupTitle = True Then
                            If m_FlagPageRoll = False Then
                                ' The title-page count here follows m_FlagPageRoll (1 or 2), not
                                ' m_PrintLayoutType.
                                endPageNum = endPageNum + 1
                            Else
                                endPageNum = endPageNum + 2
                            End If
                        End If
                    End If
                End If

            End If

            ' Counted again because tmpFlagShowCover may just have been cleared.
            tmpCoverAndGroupTitlePageNum = GetCoverAndGroupTitlePageNum(tmpFlagShowCover, tmpFlagShowGroupTitle)

            ' Preview numbers include leading pages, so SetPageNum converts them to album pages
            ' for the orientation test; print-mode numbers are already album pages.
            If blnPreview = True Then
                SetPageNum(PrintStartPageNumSinglePrint, PrintEndPageNumSinglePrint, startPageNum, endPageNum, tmpFlagShowCover, tmpFlagShowGroupTitle)
            Else
                PrintStartPageNumSinglePrint = startPageNum
                PrintEndPageNumSinglePrint = endPageNum
            End If

            ' With no orientation change inside the range, at most a cover job, a title job and
            ' one body job are sent.
            If IsDifferentOrientationExists(PrintStartPageNumSinglePrint, PrintEndPageNumSinglePrint) = False Then
                If blnPreview = True Then
                    ' p is the next unprinted page of this album's output; the cover and title
                    ' calls advance it only when they print.
                    p = 1

                    ' The cover is considered only for the first output tab, where cover and title
                    ' orientation are checked together; later tabs check the title alone.
                    If i = GetMinGroupTabOutPutIndex() Then
                        tmpFlagGroupTitleOrientationDifferent = GetFlagCoverGroupTitleOrientationDifferent()
                        If PreviewPrintIncludeCover(startPageNum, tmpFlagShowCover) = True Then
                            VirtualPrintCover(nCopies, tmpFlagGroupTitleOrientationDifferent, p, tmpGroupName)
                        End If
                    Else
                        tmpFlagGroupTitleOrientationDifferent = GetFlagGroupTitleOrientationDifferent(i)
                    End If

                    If PreviewPrintIncludeGroupTitle(startPageNum, tmpFlagShowCover, tmpFlagShowGroupTitle) = True Then
                        VirtualPrintGroupTitle(nCopies, tmpFlagGroupTitleOrientationDifferent, p, tmpGroupName, PrintedTotalPageNum)
                    End If

                    If tmpFlagGroupTitleOrientationDifferent = False Then
                        ' The leading pages share the body's orientation, so the body range starts
                        ' at startPageNum and carries them along. Example: the first album in
                        ' SinglePrint preview 1-12 gives "1-12".
                        tmpPrintStr = (startPageNum + PrintedTotalPageNum).ToString() & "-" & (endPageNum + PrintedTotalPageNum).ToString
                        PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2.ToString, tmpPrintStr, nCopies)
                    Else
                        ' The leading pages were printed separately, so the body starts at p.
                        ' Example: cover and title printed as pages 1 and 2 leave p = 3, giving
                        ' "3-12" with PrintedTotalPageNum 0.
                        tmpPrintStr = (p + PrintedTotalPageNum).ToString & "-" & (endPageNum + PrintedTotalPageNum).ToString
                        PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2.ToString, tmpPrintStr, nCopies)
                    End If

                    cnt2 = cnt2 + 1
                Else
                    p = 1

                    If i = GetMinGroupTabOutPutIndex() Then
                        tmpFlagGroupTitleOrientationDifferent = GetFlagCoverGroupTitleOrientationDifferent()
                        If tmpFlagShowCover = True Then
                            VirtualPrintCover(nCopies, tmpFlagGroupTitleOrientationDifferent, p, tmpGroupName)
                        End If
                    Else
                        tmpFlagGroupTitleOrientationDifferent = GetFlagGroupTitleOrientationDifferent(i)
                    End If

                    If tmpFlagShowGroupTitle = True Then
                        VirtualPrintGroupTitle(nCopies, tmpFlagGroupTitleOrientationDifferent, p, tmpGroupName, PrintedTotalPageNum)
                    End If

                    ' With both include flags True, the helper's range starts at the first leading
                    ' page; with False, it skips the pages VirtualPrintCover and
                    ' VirtualPrintGroupTitle already sent.
                    If tmpFlagGroupTitleOrientationDifferent = False Then
                        tmpPrintStr = GetSingleFileGroupPrintstrPageRange(i, FlagMultiFiles, startPageNum, endPageNum, tmpFlagShowCover, tmpFlagShowGroupTitle, _
                                                                           True, True, PrintedTotalPageNum)
                        PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2.ToString, tmpPrintStr, nCopies)
                    Else
                        tmpPrintStr = GetSingleFileGroupPrintstrPageRange(i, FlagMultiFiles, startPageNum, endPageNum, tmpFlagShowCover, tmpFlagShowGroupTitle, _
                                                                           False, False, PrintedTotalPageNum)
                        PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2.ToString, tmpPrintStr, nCopies)
                    End If

                    cnt2 = cnt2 + 1
                End If

            Else
                'PreViewPrint時にすでに見開き判別でふたつになっている時
                If blnPreview = True Then
                    ' Orientation changes inside the range, so after the cover and title, the body
                    ' is cut into one job per run of equal orientation.
                    p = 1

                    If i = GetMinGroupTabOutPutIndex() Then

                        tmpFlagGroupTitleOrientationDifferent = GetFlagCoverGroupTitleOrientationDifferent()

                        If PreviewPrintIncludeCover(startPageNum, tmpFlagShowCover) = True Then
                            VirtualPrintCover(nCopies, tmpFlagGroupTitleOrientationDifferent, p, tmpGroupName)
                        End If
                    Else
                        tmpFlagGroupTitleOrientationDifferent = GetFlagGroupTitleOrientationDifferent(i)
                    End If

                    If PreviewPrintIncludeGroupTitle(startPageNum, tmpFlagShowCover, tmpFlagShowGroupTitle) = True Then
                        VirtualPrintGroupTitle(nCopies, tmpFlagGroupTitleOrientationDifferent, p, tmpGroupName, PrintedTotalPageNum)
                    End If

                    ' Yields PrintStartPageNum and PrintEndPageNum as album page numbers for the
                    ' orientation searches below.
                    SetPageNum(PrintStartPageNum, PrintEndPageNum, startPageNum, endPageNum, tmpFlagShowCover, tmpFlagShowGroupTitle)

                    'アルバム単体での表紙　番号 で計算　　'アルバムタブから　計算
                    j = p - 1
                    ' endpagenum2 is seeded with the start in album pages, clamped to 1 when the
                    ' range starts on a leading page; the DoublePrint and PageFolderPrint searches
                    ' receive it as their second argument.
                    If startPageNum > tmpCoverAndGroupTitlePageNum Then
                        '２ページ目
                        endpagenum2 = startPageNum - tmpCoverAndGroupTitlePageNum
                    Else
                        '１ページ目から開始なのか
                        endpagenum2 = 1
                    End If

                    ' j = p - 1 is the number of leading pages already printed separately, so
                    ' cnt3, the first page of the next job, starts after them.
                    cnt3 = startPageNum + j



                    ' Each turn asks for the next page whose orientation differs. A nonzero result
                    ' closes the current job just before that page, converted back to preview
                    ' numbers by adding the leading pages. A result of 0 sends the rest up to
                    ' endPageNum and leaves the loop. Example: SinglePrint preview 1-12, cover and
                    ' title sent separately (p = 3, two leading pages), change at album page 5:
                    ' "3-6", then "7-12".
                    If m_PrintLayoutType = PrintType.SinglePrint Then
                        Do
                            endpagenum2 = NextDifferentOrientationPageNum(PrintStartPageNum, PrintEndPageNum)
                            If endpagenum2 <> 0 Then
                                tmpPrintStr = (cnt3 + PrintedTotalPageNum) & "-" & (endpagenum2 - 1 + tmpCoverAndGroupTitlePageNum + PrintedTotalPageNum)
                                cnt3 = endpagenum2 + tmpCoverAndGroupTitlePageNum
                                ' nCopies is an Integer, so comparing it with Nothing tests for 0.
                                If nCopies <> Nothing Then
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, nCopies)
                                Else
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, System.Reflection.Missing.Value)
                                End If
                            Else
                                tmpPrintStr = (cnt3 + PrintedTotalPageNum) & "-" & (endPageNum + PrintedTotalPageNum)
                                If nCopies <> Nothing Then
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, nCopies)
                                    Exit Do
                                Else
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, System.Reflection.Missing.Value)
                                    Exit Do
                                End If
                            End If
                            cnt2 = cnt2 + 1
                            ' Only this loop advances PrintStartPageNum; the DoublePrint and
                            ' PageFolderPrint loops instead pass the previous endpagenum2 back in
                            ' as the second argument.
                            PrintStartPageNum = endpagenum2
                        Loop While cnt3 <= endPageNum

                    ElseIf m_PrintLayoutType = PrintType.DoublePrint Then
                        ' Cuts jobs the same way as the SinglePrint loop, using
                        ' NextDifferentOrientationPageNumFor見開き for the search.
                        Do
                            endpagenum2 = NextDifferentOrientationPageNumFor見開き(PrintStartPageNum, endpagenum2, PrintEndPageNum)
                            If endpagenum2 <> 0 Then
                                tmpPrintStr = (cnt3 + PrintedTotalPageNum) & "-" & (endpagenum2 - 1 + tmpCoverAndGroupTitlePageNum + PrintedTotalPageNum)
                                cnt3 = endpagenum2 + tmpCoverAndGroupTitlePageNum
                                If nCopies <> Nothing Then
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, nCopies)
                                Else
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, System.Reflection.Missing.Value)
                                End If
                            Else
                                tmpPrintStr = (cnt3 + PrintedTotalPageNum) & "-" & (endPageNum + PrintedTotalPageNum)
                                If nCopies <> Nothing Then
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, nCopies)
                                    Exit Do
                                Else
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, System.Reflection.Missing.Value)
                                    Exit Do
                                End If
                            End If
                            cnt2 = cnt2 + 1
                        Loop While cnt3 <= endPageNum
                    Else
                        ' Cuts jobs the same way for the remaining layouts, using
                        ' NextDifferentOrientationPageNumFor袋とじ.
                        Do
                            endpagenum2 = NextDifferentOrientationPageNumFor袋とじ(PrintStartPageNum, endpagenum2, PrintEndPageNum)
                            If endpagenum2 <> 0 Then
                                tmpPrintStr = (cnt3 + PrintedTotalPageNum) & "-" & (endpagenum2 - 1 + tmpCoverAndGroupTitlePageNum + PrintedTotalPageNum)
                                cnt3 = endpagenum2 + tmpCoverAndGroupTitlePageNum
                                If nCopies <> Nothing Then
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, nCopies)
                                Else
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, System.Reflection.Missing.Value)
                                End If
                            Else
                                tmpPrintStr = (cnt3 + PrintedTotalPageNum) & "-" & (endPageNum + PrintedTotalPageNum)
                                If nCopies <> Nothing Then
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, nCopies)
                                    Exit Do
                                Else
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, System.Reflection.Missing.Value)
                                    Exit Do
                                End If
                            End If
                            cnt2 = cnt2 + 1
                        Loop While cnt3 <= endPageNum

                    End If

                Else
                    'アルバム単体での表紙　番号 で計算
                    'アルバムタブから　計算
                    p = 1

                    ' In print mode the cover is printed only when the requested range starts at
                    ' album page 1; the title is handled for every album.
                    If i = GetMinGroupTabOutPutIndex() Then
                        tmpFlagGroupTitleOrientationDifferent = GetFlagCoverGroupTitleOrientationDifferent()
                        If tmpFlagShowCover = True Then
                            If startPageNum = 1 Then
                                VirtualPrintCover(nCopies, tmpFlagGroupTitleOrientationDifferent, p, tmpGroupName)
                            End If
                        End If
                    Else
                        tmpFlagGroupTitleOrientationDifferent = GetFlagGroupTitleOrientationDifferent(i)
                    End If

                    If tmpFlagShowGroupTitle = True Then
                        VirtualPrintGroupTitle(nCopies, tmpFlagGroupTitleOrientationDifferent, p, tmpGroupName, PrintedTotalPageNum)
                    End If

                    ' PrintEndPageNum includes the leading pages, from GetSingleGroupEndNum. The
                    ' ranges below are renumbered so that the first requested page becomes 1.
                    PrintStartPageNum = startPageNum
                    PrintEndPageNum = GetSingleGroupEndNum(i, FlagMultiFiles, startPageNum, endPageNum, tmpFlagShowCover, tmpFlagShowGroupTitle)

                    j = p - 1
                    ' cnt3 starts after any leading pages printed separately, or at 1 when they go
                    ' out with the first body job.
                    cnt3 = 1 + j
                    endpagenum2 = 1

                    ' Example: SinglePrint, pages 1-10, cover and title sent separately (p = 3,
                    ' two leading pages), change at page 5. The first job is "3-6" (5 - 1 + 2),
                    ' cnt3 becomes 7, and the rest goes out as "7-12" with PrintEndPageNum 12. If
                    ' the title matched the body, p would be 1 and the first job "1-6".
                    If m_PrintLayoutType = PrintType.SinglePrint Then
                        Do
                            ' This search takes endPageNum, the album end without leading pages,
                            ' while the loop test uses PrintEndPageNum.
                            endpagenum2 = NextDifferentOrientationPageNum(PrintStartPageNum, endPageNum)
                            If endpagenum2 <> 0 Then
                                'virtual printを設定のNumAndPageRangeA3D9Aの場合、ここの計算式は　ファイルの途中での向こうが異なるところに
                                tmpPrintStr = (cnt3 + PrintedTotalPageNum) & "-" & (endpagenum2 - startPageNum + tmpCoverAndGroupTitlePageNum + PrintedTotalPageNum)
                                cnt3 = endpagenum2 - startPageNum + 1 + tmpCoverAndGroupTitlePageNum
                                If nCopies <> Nothing Then
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, nCopies)
                                Else
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, System.Reflection.Missing.Value)
                                End If
                            Else
                                tmpPrintStr = (cnt3 + PrintedTotalPageNum) & "-" & (PrintEndPageNum - startPageNum + 1 + PrintedTotalPageNum)
                                If nCopies <> Nothing Then
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, nCopies)
                                    Exit Do
                                Else
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, System.Reflection.Missing.Value)
                                    Exit Do
                                End If
                            End If
                            cnt2 = cnt2 + 1
                            PrintStartPageNum = endpagenum2
                        Loop While cnt3 <= PrintEndPageNum
                    ElseIf m_PrintLayoutType = PrintType.DoublePrint Then
                        ' Here a break ends the job at endpagenum2 - 1 plus the leading pages, and
                        ' the loop stops once cnt3 passes the album's own length, PrintEndPageNum
                        ' - startPageNum + 1.
                        Do
                            endpagenum2 = NextDifferentOrientationPageNumFor見開き(PrintStartPageNum, endpagenum2, endPageNum)
                            If endpagenum2 <> 0 Then
                                'virtual printを設定のNumAndPageRangeA3D9Aの場合、ここの計算式は　ファイルの途中での向こうが異なるところに
                                tmpPrintStr = (cnt3 + PrintedTotalPageNum) & "-" & (endpagenum2 - 1 + tmpCoverAndGroupTitlePageNum + PrintedTotalPageNum)
                                cnt3 = endpagenum2 + tmpCoverAndGroupTitlePageNum
                                If nCopies <> Nothing Then
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, nCopies)
                                Else
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, System.Reflection.Missing.Value)
                                End If
                            Else
                                tmpPrintStr = (cnt3 + PrintedTotalPageNum) & "-" & (PrintEndPageNum - startPageNum + 1 + PrintedTotalPageNum)
                                If nCopies <> Nothing Then
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, nCopies)
                                    Exit Do
                                Else
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, System.Reflection.Missing.Value)
                                    Exit Do
                                End If
                            End If
                            cnt2 = cnt2 + 1
                        Loop While cnt3 <= PrintEndPageNum - startPageNum + 1

                    Else
                        Do
                            endpagenum2 = NextDifferentOrientationPageNumFor袋とじ(PrintStartPageNum, endpagenum2, endPageNum)
                            If endpagenum2 <> 0 Then
                                'virtual printを設定のNumAndPageRangeA3D9Aの場合、ここの計算式は　ファイルの途中での向こうが異なるところに
                                tmpPrintStr = (cnt3 + PrintedTotalPageNum) & "-" & (endpagenum2 - 1 + tmpCoverAndGroupTitlePageNum + PrintedTotalPageNum)
                                cnt3 = endpagenum2 + tmpCoverAndGroupTitlePageNum
                                If nCopies <> Nothing Then
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, nCopies)
                                Else
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, System.Reflection.Missing.Value)
                                End If
                            Else
                                tmpPrintStr = (cnt3 + PrintedTotalPageNum) & "-" & (PrintEndPageNum - startPageNum + 1 + PrintedTotalPageNum)
                                If nCopies <> Nothing Then
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, nCopies)
                                    Exit Do
                                Else
                                    PrintPreviewForm.XlsxReport1.Out.DoPrint(tmpGroupName & cnt2, tmpPrintStr, System.Reflection.Missing.Value)
                                    Exit Do
                                End If
                            End If
                            cnt2 = cnt2 + 1
                        Loop While cnt3 <= PrintEndPageNum - startPageNum + 1
                    End If

                End If
            End If

            ' PrintedTotalPageNum grows by this album's full output so that the next album's
            ' ranges follow it. In print mode endPageNum excludes leading pages, so they are added
            ' here, with the cover counted only for the first album. In preview, endPageNum
            ' already includes them. Example: SinglePrint with cover and title, albums of 10 and 8
            ' pages give 12 after the first album and 21 after the second, in either mode.
            If FlagMultiFiles = True Then
                If blnPreview = False Then

                    If PrintedTotalPageNum = 0 Then
                        PrintedTotalPageNum = PrintedTotalPageNum + GetCoverAndGroupTitlePageNum(tmpFlagShowCover, tmpFlagShowGroupTitle)
                    Else
                        PrintedTotalPageNum = PrintedTotalPageNum + GetCoverAndGroupTitlePageNum(False, tmpFlagShowGroupTitle)
                    End If

                End If
                PrintedTotalPageNum = PrintedTotalPageNum + endPageNum
            End If

        Next

        AlbumMultiShowSetData(m_AlbumTabIndex)

    End Sub


End Module
