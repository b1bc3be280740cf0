' Redraws the album page or two-page spread that m_PageNumL selects, either in full with pictures
' or with text only, and holds small helpers for focus, blank-page checks, picture lookup, report
' DLL checks and color translation. Both redraw routines first work out from the page attributes
' which run of the flat title, comment and picture arrays belongs on screen and which control
' index it starts at. They then blank the boxes that run will use and refill them through
' VerticalAlignment. m_FlagDraw stays raised for the whole redraw, and m_FlagText is raised only
' while boxes are being blanked. The three color functions translate between the color indices
' stored in album files, palette indices and RGB values, so colors saved earlier keep their
' meaning.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Module cAlbum1

    ''' <summary>
    ''' Full redraw of the current page or spread: it clears text and pictures, grows the storage
    ''' arrays when needed, and then fills headers, footers, titles, comments and pictures from
    ''' them. It also refreshes the page view, the tab text and the focus. It does nothing while an
    ''' album save or open is in progress.
    ''' </summary>
    Public Sub PictureRenewal()
        Dim FlagTgt As Boolean
        Dim LoopCd As Integer
        Dim FirstPictureNum As Integer
        Dim ThisPageTitleCommentNum As Integer
        Dim ThisPagePictureNum As Integer
        Dim FileName As String
        Dim FirstPageNum As Integer
        Dim SecondPageNum As Integer
        Dim LastPageNum As Integer
        Dim ThisPageNum As Integer
        '二重読み込み防止用のフラグ（アルバム読込中かを参照）

        If m_FlagAlbumSaveOrOpenBusy = True Then Return

        ' Once this is in effect, a failing statement is skipped and the next one runs. Past the
        ' early exits, the routine therefore always reaches the closing m_FlagDraw = False, and a
        ' failed call just leaves that box as it was after blanking.
        On Error Resume Next

        'ページ数が０なら戻る
        If LayoutType = LayoutPage.SinglePage Then
            ' The empty-album check differs by layout. Single-page layout exits at page 0, and
            ' spread layout exits at -2, before any flag or control is touched.
            If m_PageNumL = 0 Then
                Exit Sub
            End If
        Else
            If m_PageNumL = -2 Then
                Exit Sub
            End If
        End If

        m_FlagDraw = True
        m_FlagText = True

        FlagTgt = False
        ThisPagePictureNum = 0

        ' ThisPagePictureNum is this page's item count. It sizes the loops and, in the first
        ' spread, also sets the control offset.
        ThisPagePictureNum = cPageAttribute.GetKosu(m_PageNumL)
        If LayoutType = LayoutPage.SinglePage Then
            '従来のシングルページレイアウト
            ThisPageTitleCommentNum = cPageAttribute.GetTotalKosu(m_PageNumL - 1)
            ' GetTotalKosu(m_PageNumL - 1) is used as an offset into the 1-based flat arrays. Item
            ' LoopCd of this page is read at offset + LoopCd, and the controls start at index 0.
            ThisPageNum = m_PageNumL
            FirstPictureNum = 0
            LastPageNum = ThisPagePictureNum
            FirstPageNum = 0
        Else
            '新しい見開き用レイアウト
            SecondPageNum = cPageAttribute.GetKosu(m_PageNumL + 1)

            Select Case m_PageNumL
                ' In the opening spread only page 1 is filled. Its boxes start after the first
                ' ThisPagePictureNum controls, and its header and footer go to control index 1.
                ' For example, GetKosu(0)=2 and GetKosu(1)=3 fill ExTitle(2) to ExTitle(4) from
                ' TitleArray(1) to TitleArray(3).
                Case 0
                    '最初のページ
                    ThisPageTitleCommentNum = 0
                    ThisPageNum = 1
                    FlagTgt = False
                    FirstPictureNum = ThisPagePictureNum
                    LastPageNum = SecondPageNum
                    FirstPageNum = 1

                ' On the last page of a spread only this page is filled, from control 0. FlagTgt
                ' stays False, so no second header or footer is handled.
                Case m_TotalpageNum
                    '最後のページ
                    ThisPageTitleCommentNum = cPageAttribute.GetTotalKosu(m_PageNumL - 1)
                    ThisPageNum = m_TotalpageNum
                    FlagTgt = False
                    FirstPictureNum = 0
                    LastPageNum = ThisPagePictureNum
                    FirstPageNum = 0
                ' A middle spread fills both pages in one pass, because their items lie next to
                ' each other in the flat arrays. For example, with m_PageNumL=3,
                ' GetTotalKosu(2)=10, GetKosu(3)=2 and GetKosu(4)=4, LastPageNum is 6 and
                ' TitleArray(11) to TitleArray(16) go to ExTitle(0) to ExTitle(5).
                Case Else
                    ThisPageTitleCommentNum = cPageAttribute.GetTotalKosu(m_PageNumL - 1)
                    ThisPageNum = m_PageNumL
                    FlagTgt = True
                    FirstPictureNum = 0
                    LastPageNum = ThisPagePictureNum + SecondPageNum
                    FirstPageNum = 0
            End Select
        End If

        With frmAlbum

            ' The blanking pass starts here. Header and footer boxes are emptied only when the
            ' page attribute has them switched on.
            If cPageAttribute.GetFlagHeader(ThisPageNum) = True Then
                '読み込んだページのヘッダーがオンだった
                If Not (((frmAlbum.TextHeader(0))) Is Nothing) Then
                    CType(frmAlbum.TextHeader(0), RichTextBox).Text = String.Empty
                End If
            End If

            ' The second page's header box is emptied only when both pages are shown together.
            If LayoutType <> LayoutPage.SinglePage And FlagTgt = True Then
                '見開きレイアウト　両ページを同時読み込み

                If cPageAttribute.GetFlagHeader(ThisPageNum + 1) = True Then
                    '２ページ目のヘッダーがオンだった
                    If Not (((frmAlbum.TextHeader(1))) Is Nothing) Then
                        CType(frmAlbum.TextHeader(1), RichTextBox).Text = String.Empty
                    End If
                End If

            End If

            ' Title and comment boxes are blanked over exactly the control range that is refilled
            ' below, LastPageNum boxes starting at FirstPictureNum, with -1 passed as the size
            ' argument.
            For LoopCd = 0 To LastPageNum - 1
                VerticalAlignment(String.Empty, .ExTitle(LoopCd + FirstPictureNum), LoopCd + FirstPictureNum, TextBoxType.TitleType, -1, True)
            Next LoopCd

            For LoopCd = 0 To LastPageNum - 1
                VerticalAlignment(String.Empty, .ExComment(LoopCd + FirstPictureNum), LoopCd + FirstPictureNum, TextBoxType.CommentType, -1, True)
            Next LoopCd


            If cPageAttribute.GetFlagFooter(ThisPageNum) = True Then
                '読み込んだページのフッターがオンだった
                If Not (((frmAlbum.TextFooter(0))) Is Nothing) Then
                    CType(frmAlbum.TextFooter(0), RichTextBox).Text = String.Empty
                End If
            End If

            If LayoutType <> LayoutPage.SinglePage And FlagTgt = True Then
                '見開きレイアウト　両ページを同時読み込み

                If cPageAttribute.GetFlagHeader(ThisPageNum + 1) = True Then
                    '２ページ目のヘッダーがオンだった
                    If Not (((frmAlbum.TextFooter(1))) Is Nothing) Then
                        CType(frmAlbum.TextFooter(1), RichTextBox).Text = String.Empty
                    End If
                End If

            End If


        End With

        ' m_FlagText is lowered before pictures are cleared and text is refilled, so the refill
        ' runs with it off.
        m_FlagText = False
        ExPictureClear()

        With frmAlbum
            'ヘッダー/フッターの場所を更新

            If cPageAttribute.GetFlagHeader(ThisPageNum) = True Then
                '読み込んだページのヘッダーがオンだった
                If ThisPageNum > GetUbound(HeaderArray, 0) Then
                    ' The text and RTF header arrays are grown together so that
                    ' HeaderArray(ThisPageNum) can be read. ReDim Preserve keeps the existing
                    ' entries, and the new string slots start as Nothing.
                    ReDim Preserve HeaderArray(ThisPageNum)
                    ReDim Preserve RTFHeaderArray(ThisPageNum)
                End If
                ' The control index is FirstPageNum, so in the opening spread page 1's header
                ' lands in TextHeader(1).
                VerticalAlignment(HeaderArray(ThisPageNum), .TextHeader(FirstPageNum), FirstPageNum, TextBoxType.HeaderType, -1, True)
            End If

            If LayoutType <> LayoutPage.SinglePage And FlagTgt = True Then
                '見開きレイアウト　両ページを同時読み込み

                If cPageAttribute.GetFlagHeader(ThisPageNum + 1) = True Then
                    '２ページ目のヘッダーがオンだった
                    If ThisPageNum + 1 > GetUbound(HeaderArray, 0) Then
                        ReDim Preserve HeaderArray(ThisPageNum + 1)
                        ReDim Preserve RTFHeaderArray(ThisPageNum + 1)
                    End If
                    ' The second page's header always goes to control index 1.
                    VerticalAlignment(HeaderArray(ThisPageNum + 1), .TextHeader(1), 1, TextBoxType.HeaderType, -1, True)
                End If

            End If


            If cPageAttribute.GetFlagFooter(ThisPageNum) = True Then
                '読み込んだページのフッターがオンだった
                If ThisPageNum > GetUbound(FooterArray, 0) Then
                    ' The footer arrays are grown in the same way as the header arrays, so the
                    ' index read on the next statement exists.
                    ReDim Preserve FooterArray(ThisPageNum)
                    ReDim Preserve RTFFooterArray(ThisPageNum)
                End If
                VerticalAlignment(FooterArray(ThisPageNum), .TextFooter(FirstPageNum), FirstPageNum, TextBoxType.FooterType, -1, True)
            End If

            If LayoutType <> LayoutPage.SinglePage And FlagTgt = True Then
                '見開きレイアウト　両ページを同時読み込み

                If cPageAttribute.GetFlagFooter(ThisPageNum + 1) = True Then
                    '２ページ目のフッターがオンだった
                    If ThisPageNum + 1 > GetUbound(FooterArray, 0) Then
                        ReDim Preserve FooterArray(ThisPageNum + 1)
                        ReDim Preserve RTFFooterArray(ThisPageNum + 1)
                    End If
                    VerticalAlignment(FooterArray(ThisPageNum + 1), .TextFooter(1), 1, TextBoxType.FooterType, -1, True)
                End If

            End If


            ' LoopCd is 1-based because array index 0 is not used for items. The matching control
            ' index is LoopCd - 1 + FirstPictureNum.
            For LoopCd = 1 To LastPageNum
                '位置の配列にインデックスを指定したので、ページ数と画像の表示数は
                '一致している必要がある
                If (ThisPageTitleCommentNum + LoopCd) > GetUbound(TitleArray, 0) Then

                    ' TitleArray and RTFTitleArray are extended in step so that offset + LoopCd is
                    ' always in range.
                    ReDim Preserve TitleArray(ThisPageTitleCommentNum + LoopCd)
                    ReDim Preserve RTFTitleArray(ThisPageTitleCommentNum + LoopCd)
                End If
                ' Titles are refilled with the page's title font size, where blanking passed -1.
                VerticalAlignment(TitleArray(ThisPageTitleCommentNum + LoopCd), .ExTitle(LoopCd - 1 + FirstPictureNum), LoopCd - 1 + FirstPictureNum, TextBoxType.TitleType, cPageAttribute.GetTitleFontSize(ThisPageNum), True)

            Next LoopCd

            For LoopCd = 1 To LastPageNum
                '位置の配列にインデックスを指定したので、ページ数と画像の表示数は
                '一致している必要がある
                If (ThisPageTitleCommentNum + LoopCd) > GetUbound(CommentArray, 0) Then

                    ReDim Preserve CommentArray(ThisPageTitleCommentNum + LoopCd)
                    ReDim Preserve RTFCommentArray(ThisPageTitleCommentNum + LoopCd)
                End If
                ' Comments use the page's comment font size and pass False as the last argument,
                ' where titles pass True.
                VerticalAlignment(CommentArray(ThisPageTitleCommentNum + LoopCd), frmAlbum.ExComment(LoopCd - 1 + FirstPictureNum), LoopCd - 1 + FirstPictureNum, TextBoxType.CommentType, cPageAttribute.GetCommentFontSize(ThisPageNum), False)
            Next LoopCd


            For LoopCd = 1 To LastPageNum
                '位置の配列にインデックスを指定したので、ページ数と画像の表示数は
                '一致している必要がある
                If (ThisPageTitleCommentNum + LoopCd) > GetUbound(PicArray, 0) Then

                    ' Only PicArray is grown for pictures, since it has no RTF companion array.
                    ReDim Preserve PicArray(ThisPageTitleCommentNum + LoopCd)
                End If
                FileName = PicArray(ThisPageTitleCommentNum + LoopCd)
                ' Each picture is shown in the same control slot as its title and comment, with
                ' MM_FromAlbum as its source.
                PictureShow(.ExPic(LoopCd - 1 + FirstPictureNum), FileName, PictureFrom.MM_FromAlbum, 0, True)
            Next LoopCd

        End With

        ' These follow-up calls run while m_FlagDraw is still raised, and it is lowered only after
        ' focus has been set.
        PictureChange()

        'ページビューを再描画
        RenewalPageView()
        SetTabPageText(frmAlbum.TabControl2, m_AlbumTabIndex, True, False)
        PagePanelSetFocus()
        m_FlagDraw = False
    End Sub

    ''' <summary>
    ''' Selects the first page panel when it is visible, then calls Select on PageBackPanel last.
    ''' </summary>
    Public Sub PagePanelSetFocus()
        Dim TmpPageNum2 As Single
        With frmAlbum
            TmpPageNum2 = m_PageNumL
            If TmpPageNum2 = m_PageNumL Then
                If .PagePanel(0).Visible Then .PagePanel(0).Select()
            Else
                If .PagePanel(1).Visible Then .PagePanel(1).Select()
            End If
            .PageBackPanel.Select()
        End With
    End Sub

    ''' <summary>
    ''' Text-only redraw, with the same page slicing and blanking as PictureRenewal. It leaves
    ''' pictures alone and does not grow any array, and unlike PictureRenewal it has no check for an
    ''' album save or open in progress.
    ''' </summary>
    Public Sub OnlyTextRenewal()
        '==============================================================================================
        ' 処理　　　画像を読み込まずテキストのみを再描画するプロシージャ
        '
        ' 戻り値　　なし
        '
        ' 引き数　　なし
        '
        ' 備考　　　なし
        '
        ' 作成　　　2004 .6/29
        ' 修正　　　なし
        '
        '==============================================================================================
        Dim FlagTgt As Boolean
        Dim LoopCd As Integer
        Dim FirstPictureNum As Integer
        Dim ThisPageTitleCommentNum As Integer
        Dim ThisPagePictureNum As Integer
        Dim FirstPageNum As Integer
        Dim SecondPageNum As Integer
        Dim LastPageNum As Integer
        Dim ThisPageNum As Integer

        ' If an array index is past its end here, that statement raises an error and is skipped,
        ' so the box stays blank from the clearing pass.
        On Error Resume Next

        'ページ数が０なら戻る
        If LayoutType = LayoutPage.SinglePage Then
            If m_PageNumL = 0 Then
                Exit Sub
            End If
        Else
            If m_PageNumL = -2 Then
                Exit Sub
            End If
        End If

        ' Both flags are raised as in the full redraw. Only m_FlagText is lowered before the
        ' refill.
        m_FlagDraw = True
        m_FlagText = True

        FlagTgt = False
        ThisPagePictureNum = 0

        'グローバルの「m_PageNumL」に対して一部の関数や属性だけは
        '１のように値を引いた数字が来なければいけない

        ThisPagePictureNum = cPageAttribute.GetKosu(m_PageNumL)
        If LayoutType = LayoutPage.SinglePage Then
            ThisPageTitleCommentNum = cPageAttribute.GetTotalKosu(m_PageNumL - 1)
            ThisPageNum = m_PageNumL
            FirstPictureNum = 0
            LastPageNum = ThisPagePictureNum
            FirstPageNum = 0
        Else
            SecondPageNum = cPageAttribute.GetKosu(m_PageNumL + 1)

            Select Case m_PageNumL
                Case 0
                    ThisPageTitleCommentNum = 0
                    ThisPageNum = 1
                    FlagTgt = False
                    FirstPictureNum = ThisPagePictureNum
                    LastPageNum = SecondPageNum
                    FirstPageNum = 1
                Case m_TotalpageNum
                    ThisPageTitleCommentNum = cPageAttribute.GetTotalKosu(m_PageNumL - 1)
                    ThisPageNum = m_TotalpageNum
                    FlagTgt = False
                    FirstPictureNum = 0
                    LastPageNum = ThisPagePictureNum
                    FirstPageNum = 0
                Case Else
                    ThisPageTitleCommentNum = cPageAttribute.GetTotalKosu(m_PageNumL - 1)
                    ThisPageNum = m_PageNumL
                    FlagTgt = True
                    FirstPictureNum = 0
                    LastPageNum = ThisPagePictureNum + SecondPageNum
                    FirstPageNum = 0
            End Select
        End If

        With frmAlbum

            If cPageAttribute.GetFlagHeader(ThisPageNum) = True Then
                If Not (.TextHeader(0) Is Nothing) Then
                    CType(.TextHeader(0), RichTextBox).Text = String.Empty
                End If
            End If

            If LayoutType <> LayoutPage.SinglePage And FlagTgt = True Then
                If cPageAttribute.GetFlagHeader(ThisPageNum + 1) = True Then
                    If Not (.TextHeader(1) Is Nothing) Then
                        CType(.TextHeader(1), RichTextBox).Text = String.Empty
                    End If
                End If
            End If

            For LoopCd = 0 To LastPageNum - 1
                VerticalAlignment(String.Empty, .ExTitle(LoopCd + FirstPictureNum), LoopCd + FirstPictureNum, TextBoxType.TitleType, -1, True)
            Next LoopCd

            For LoopCd = 0 To LastPageNum - 1
                VerticalAlignment(String.Empty, .ExComment(LoopCd + FirstPictureNum), LoopCd + FirstPictureNum, TextBoxType.CommentType, -1, True)
            Next LoopCd


            If cPageAttribute.GetFlagFooter(ThisPageNum) = True Then
                '読み込んだページのフッターがオンだった
                If Not (.TextFooter(0) Is Nothing) Then
                    CType(.TextFooter(0), RichTextBox).Text = String.Empty
                End If
            End If

            If LayoutType <> LayoutPage.SinglePage And FlagTgt = True Then
                '見開きレイアウト　両ページを同時読み込み
                If cPageAttribute.GetFlagHeader(ThisPageNum + 1) = True Then
                    '２ページ目のヘッダーがオンだった
                    If Not (.TextFooter(1) Is Nothing) Then
                        CType(.TextFooter(1), RichTextBox).Text = String.Empty
                    End If
                End If
            End If


        End With

        ' No ExPictureClear runs here, so the pictures already on screen stay.
        m_FlagText = False

        With frmAlbum
            'ヘッダー/フッターの場所を更新

            If cPageAttribute.GetFlagHeader(ThisPageNum) = True Then
                '読み込んだページのヘッダーがオンだった
                If .TextHeader(0) Is Nothing = False Then
                    ' The header is refilled only when its control exists, using the stored header
                    ' text for this page.
                    VerticalAlignment(HeaderArray(ThisPageNum), .TextHeader(0), FirstPageNum, TextBoxType.HeaderType, -1, True)
                End If
            End If

            If LayoutType <> LayoutPage.SinglePage And FlagTgt = True Then
                '見開きレイアウト　両ページを同時読み込み
                If cPageAttribute.GetFlagHeader(ThisPageNum + 1) = True Then
                    '２ページ目のヘッダーがオンだった
                    If .TextHeader(1) Is Nothing = False Then
                        VerticalAlignment(HeaderArray(ThisPageNum + 1), .TextHeader(1), 1, TextBoxType.HeaderType, -1, True)
                    End If
                End If
            End If


            If cPageAttribute.GetFlagFooter(ThisPageNum) = True Then
                '読み込んだページのフッターがオンだった
                If .TextFooter(0) Is Nothing = False Then
                    VerticalAlignment(FooterArray(ThisPageNum), .TextFooter(0), FirstPageNum, TextBoxType.FooterType, -1, True)
                End If
            End If

            If LayoutType <> LayoutPage.SinglePage And FlagTgt = True Then
                '見開きレイアウト　両ページを同時読み込み

                If cPageAttribute.GetFlagFooter(ThisPageNum + 1) = True Then
                    '２ページ目のフッターがオンだった
                    If .TextFooter(1) Is Nothing = False Then
                        VerticalAlignment(FooterArray(ThisPageNum + 1), .TextFooter(1), 1, TextBoxType.FooterType, -1, True)
                    End If
                End If

            End If


            ' Titles here get -1 for font size instead of the page attribute size, and the arrays
            ' are read as they stand.
            For LoopCd = 1 To LastPageNum
                '位置の配列にインデックスを指定したので、ページ数と画像の表示数は
                '一致している必要がある
                VerticalAlignment(TitleArray(ThisPageTitleCommentNum + LoopCd), .ExTitle(LoopCd - 1 + FirstPictureNum), LoopCd - 1 + FirstPictureNum, TextBoxType.TitleType, -1, True)

            Next LoopCd

            ' Comments pass False as the last argument, matching PictureRenewal.
            For LoopCd = 1 To LastPageNum
                '位置の配列にインデックスを指定したので、ページ数と画像の表示数は
                '一致している必要がある
                VerticalAlignment(CommentArray(ThisPageTitleCommentNum + LoopCd), frmAlbum.ExComment(LoopCd - 1 + FirstPictureNum), LoopCd - 1 + FirstPictureNum, TextBoxType.CommentType, -1, False)
            Next LoopCd

        End With

        'ページビューを再描画
        RenewalPageView()
        ' m_FlagDraw is lowered after the page view has been redrawn.
        m_FlagDraw = False
    End Sub

    ''' <summary>
    ''' Returns whatever IsThisPageBlank reports for the given page number.
    ''' </summary>
    Public Function IsPageBlank(ByVal tmpPageNum As Integer) As Boolean
        IsPageBlank = IsThisPageBlank(tmpPageNum)
    End Function

    ''' <summary>
    ''' Linear search of PicArray for an exact match on the full path, returning the first matching
    ''' index. Index 0 is never examined, so the default return of 0 means not found.
    ''' </summary>
    Private Function GetPicNum(ByVal strPicFileName As String) As Integer
        '画像のファイルフルパスを渡すとAlbumの管理配列上の
        '元写真配置場所を表す数字を返す
        Dim LoopCd As Integer
        For LoopCd = 1 To GetUbound(PicArray, 0)
            If PicArray(LoopCd) = strPicFileName Then
                GetPicNum = LoopCd
                Exit Function
            End If
        Next LoopCd

    End Function
    ''' <summary>
    ''' Checks that the report DLLs for the configured Excel version are present in the application
    ''' folder. It shows one warning and returns False at the first missing file, and returns True
    ''' only when all three are found.
    ''' </summary>
    Public Function IsVBReportDllExists() As Boolean
        Dim MePath As String
        Dim msg As String
        Dim msgB As String
        Dim msgC As String
        MePath = My.Application.Info.DirectoryPath
        ' A separator is appended when missing so the file names below can be concatenated
        ' directly.
        If MePath.Substring(MePath.Length - 1, 1) <> m_strPathSeparatorChar Then
            MePath = MePath & m_strPathSeparatorChar
        End If

        ' The Excel 2007 setting checks the three xlsx DLLs, and every other setting checks the
        ' three older report DLLs.
        If m_ExcelVersion = EnumExcelVersion.mm_Excel2007 Then
            '2007ならxlsx用のdllがそろっているか確認する
            msg = "" & _
            "アプリケーションフォルダ内に""XlsxReport.dll""が存在しない可能性がありますので" & vbCrLf & _
            "起動できません。"
            If File.Exists(MePath & "XlsxReport.dll") = False Then

                MessageBox.Show(msg, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            msgB = "" & _
                    "アプリケーションフォルダ内に""Interop.XlsxReport.dll""が存在しない可能性がありますので" & vbCrLf & _
                    "起動できません。"
            If File.Exists(MePath & "Interop.XlsxReport.dll") = False Then

                MessageBox.Show(msgB, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If


            msgC = "" & _
                    "アプリケーションフォルダ内に""AxInterop.XlsxReport.dll""が存在しない可能性がありますので" & vbCrLf & _
                    "起動できません。"
            If File.Exists(MePath & "AxInterop.XlsxReport.dll") = False Then

                MessageBox.Show(msgC, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            Return True

        Else

            msg = "" & _
            "アプリケーションフォルダ内に""XlsReport.dll""が存在しない可能性がありますので" & vbCrLf & _
            "起動できません。"
            If File.Exists(MePath & "XlsReport.dll") = False Then

                MessageBox.Show(msg, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            msgB = "" & _
                    "アプリケーションフォルダ内に""AxInterop.Report.dll""が存在しない可能性がありますので" & vbCrLf & _
                    "起動できません。"
            If File.Exists(MePath & "AxInterop.Report.dll") = False Then

                MessageBox.Show(msgB, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If


            msgC = "" & _
                    "アプリケーションフォルダ内に""Interop.Report.dll""が存在しない可能性がありますので" & vbCrLf & _
                    "起動できません。"
            If File.Exists(MePath & "Interop.Report.dll") = False Then

                MessageBox.Show(msgC, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            Return True
        End If

    End Function

    ''' <summary>
    ''' Maps album file color indices 1 to 40 to palette indices 0 to 39, for example 4 to 13 and 2
    ''' to 16. Any value not listed returns 0, the same result as album index 1.
    ''' </summary>
    Public Function GetColorIndexFromAlbumIndex(ByVal AlbumIndex As Integer) As Integer
        '改変作業時に、パレットの内容が変化してRGB色の定数とインデックス番号の対応が変更になっても
        '互換性が保てるように、対応を調停するルーチン。
        '一度作成されてしまったAlbumファイル内の記述はインデックス番号なので、従来のAlbumでの色を保つには
        'このような対応が必要になります。
        Select Case AlbumIndex
            Case 1
                GetColorIndexFromAlbumIndex = 0
            Case 8
                GetColorIndexFromAlbumIndex = 1
            Case 9
                GetColorIndexFromAlbumIndex = 2
            Case 10
                GetColorIndexFromAlbumIndex = 3
            Case 11
                GetColorIndexFromAlbumIndex = 4
            Case 12
                GetColorIndexFromAlbumIndex = 5
            Case 13
                GetColorIndexFromAlbumIndex = 6
            Case 14
                GetColorIndexFromAlbumIndex = 7
            Case 15
                GetColorIndexFromAlbumIndex = 8
            Case 16
                GetColorIndexFromAlbumIndex = 9
            Case 17
                GetColorIndexFromAlbumIndex = 10
            Case 18
                GetColorIndexFromAlbumIndex = 11
            Case 19
                GetColorIndexFromAlbumIndex = 12
            Case 4
                GetColorIndexFromAlbumIndex = 13
            Case 20
                GetColorIndexFromAlbumIndex = 14
            Case 7
                GetColorIndexFromAlbumIndex = 15
            Case 2
                GetColorIndexFromAlbumIndex = 16
            Case 21
                GetColorIndexFromAlbumIndex = 17
            Case 22
                GetColorIndexFromAlbumIndex = 18
            Case 23
                GetColorIndexFromAlbumIndex = 19
            Case 24
                GetColorIndexFromAlbumIndex = 20
            Case 25
                GetColorIndexFromAlbumIndex = 21
            Case 26
                GetColorIndexFromAlbumIndex = 22
            Case 27
                GetColorIndexFromAlbumIndex = 23
            Case 5
                GetColorIndexFromAlbumIndex = 24
            Case 28
                GetColorIndexFromAlbumIndex = 25
            Case 29
                GetColorIndexFromAlbumIndex = 26
            Case 3
                GetColorIndexFromAlbumIndex = 27
            Case 6
                GetColorIndexFromAlbumIndex = 28
            Case 30
                GetColorIndexFromAlbumIndex = 29
            Case 31
                GetColorIndexFromAlbumIndex = 30
            Case 32
                GetColorIndexFromAlbumIndex = 31
            Case 33
                GetColorIndexFromAlbumIndex = 32
            Case 34
                GetColorIndexFromAlbumIndex = 33
            Case 35
                GetColorIndexFromAlbumIndex = 34
            Case 36
                GetColorIndexFromAlbumIndex = 35
            Case 37
                GetColorIndexFromAlbumIndex = 36
            Case 38
                GetColorIndexFromAlbumIndex = 37
            Case 39
                GetColorIndexFromAlbumIndex = 38
            Case 40
                GetColorIndexFromAlbumIndex = 39
        End Select
    End Function

    ''' <summary>
    ''' Exact inverse of GetColorIndexFromAlbumIndex for 0 to 39, so a round trip returns the
    ''' original value, for example 13 to 4 to 13. Unlisted values return 0, which is not a listed
    ''' album index.
    ''' </summary>
    Public Function GetAlbumIndexFromColorIndex(ByVal ColorIndex As Integer) As Integer
        '改変作業時に、パレットの内容が変化してRGB色の定数とインデックス番号の対応が変更になっても
        '互換性が保てるように、対応を調停するルーチン。
        '一度作成されてしまったAlbumファイル内の記述はインデックス番号なので、従来のAlbumでの色を保つには
        'このような対応が必要になります。
        Select Case ColorIndex
            Case 0
                GetAlbumIndexFromColorIndex = 1
            Case 1
                GetAlbumIndexFromColorIndex = 8
            Case 2
                GetAlbumIndexFromColorIndex = 9
            Case 3
                GetAlbumIndexFromColorIndex = 10
            Case 4
                GetAlbumIndexFromColorIndex = 11
            Case 5
                GetAlbumIndexFromColorIndex = 12
            Case 6
                GetAlbumIndexFromColorIndex = 13
            Case 7
                GetAlbumIndexFromColorIndex = 14
            Case 8
                GetAlbumIndexFromColorIndex = 15
            Case 9
                GetAlbumIndexFromColorIndex = 16
            Case 10
                GetAlbumIndexFromColorIndex = 17
            Case 11
                GetAlbumIndexFromColorIndex = 18
            Case 12
                GetAlbumIndexFromColorIndex = 19
            Case 13
                GetAlbumIndexFromColorIndex = 4
            Case 14
                GetAlbumIndexFromColorIndex = 20
            Case 15
                GetAlbumIndexFromColorIndex = 7
            Case 16
                GetAlbumIndexFromColorIndex = 2
            Case 17
                GetAlbumIndexFromColorIndex = 21
            Case 18
                GetAlbumIndexFromColorIndex = 22
            Case 19
                GetAlbumIndexFromColorIndex = 23
            Case 20
                GetAlbumIndexFromColorIndex = 24
            Case 21
                GetAlbumIndexFromColorIndex = 25
            Case 22
                GetAlbumIndexFromColorIndex = 26
            Case 23
                GetAlbumIndexFromColorIndex = 27
            Case 24
                GetAlbumIndexFromColorIndex = 5
            Case 25
                GetAlbumIndexFromColorIndex = 28
            Case 26
                GetAlbumIndexFromColorIndex = 29
            Case 27
                GetAlbumIndexFromColorIndex = 3
            Case 28
                GetAlbumIndexFromColorIndex = 6
            Case 29
                GetAlbumIndexFromColorIndex = 30
            Case 30
                GetAlbumIndexFromColorIndex = 31
            Case 31
                GetAlbumIndexFromColorIndex = 32
            Case 32
                GetAlbumIndexFromColorIndex = 33
            Case 33
                GetAlbumIndexFromColorIndex = 34
            Case 34
                GetAlbumIndexFromColorIndex = 35
            Case 35
                GetAlbumIndexFromColorIndex = 36
            Case 36
                GetAlbumIndexFromColorIndex = 37
            Case 37
                GetAlbumIndexFromColorIndex = 38
            Case 38
                GetAlbumIndexFromColorIndex = 39
            Case 39
                GetAlbumIndexFromColorIndex = 40
        End Select
    End Function

    ''' <summary>
    ''' Turns an album color index into an RGB integer built by RGB as red + green*256 + blue*65536.
    ''' For example, index 16 gives RGB(255,102,0) = 255 + 26112 = 26367.
    ''' </summary>
    Public Function GetAlbumRGBColor(ByVal AlbumColorIndex As Integer) As Integer
        'AlbumConfig.PiFファイル中に記述されている色インデックス定数から実際のRGB色を返す
        'で、従来作成されていたAlbumファイル内の色が効き続けるように、
        '従来のデフォルトインデックス（ColorTbl.INIでなったときの並び順）で通常番号を定義する。

        Select Case AlbumColorIndex
            ' -1 is matched before the negative branch, so it returns 0 and is never passed to
            ' IndexedRGBColorToRGBColor.
            Case -1
            Case Is < 0
                ' Every other negative value is handed to IndexedRGBColorToRGBColor.
                GetAlbumRGBColor = IndexedRGBColorToRGBColor(AlbumColorIndex)
            Case 1
                ' Index 1 gives RGB(0,0,0) = 0, the same value returned for -1, 0 and any index
                ' above 40.
                GetAlbumRGBColor = RGB(0, 0, 0)
            Case 2
                GetAlbumRGBColor = RGB(255, 0, 0)
            Case 3
                GetAlbumRGBColor = RGB(0, 255, 0)
            Case 4
                GetAlbumRGBColor = RGB(0, 0, 255)
            Case 5
                GetAlbumRGBColor = RGB(255, 0, 255)
            Case 6
                GetAlbumRGBColor = RGB(0, 255, 255)
            Case 7
                GetAlbumRGBColor = RGB(128, 128, 128)
            Case 8
                GetAlbumRGBColor = RGB(153, 51, 0)
            Case 9
                GetAlbumRGBColor = RGB(51, 51, 0)
            Case 10
                GetAlbumRGBColor = RGB(0, 51, 0)
            Case 11
                GetAlbumRGBColor = RGB(0, 51, 102)
            Case 12
                GetAlbumRGBColor = RGB(0, 0, 128)
            Case 13
                GetAlbumRGBColor = RGB(51, 51, 153)
            Case 14
                GetAlbumRGBColor = RGB(51, 51, 51)
            Case 15
                GetAlbumRGBColor = RGB(128, 0, 0)
            Case 16
                GetAlbumRGBColor = RGB(255, 102, 0)
            Case 17
                GetAlbumRGBColor = RGB(128, 128, 0)
            Case 18
                GetAlbumRGBColor = RGB(0, 128, 0)
            Case 19
                GetAlbumRGBColor = RGB(0, 128, 128)
            Case 20
                GetAlbumRGBColor = RGB(102, 102, 153)
            Case 21
                GetAlbumRGBColor = RGB(255, 153, 0)
            Case 22
                GetAlbumRGBColor = RGB(153, 204, 0)
            Case 23
                GetAlbumRGBColor = RGB(51, 153, 102)
            Case 24
                GetAlbumRGBColor = RGB(51, 204, 204)
            Case 25
                GetAlbumRGBColor = RGB(51, 102, 255)
            Case 26
                GetAlbumRGBColor = RGB(128, 0, 128)
            Case 27
                GetAlbumRGBColor = RGB(150, 150, 150)
            Case 28
                GetAlbumRGBColor = RGB(255, 204, 0)
            Case 29
                GetAlbumRGBColor = RGB(255, 255, 0)
            Case 30
                GetAlbumRGBColor = RGB(0, 204, 255)
            Case 31
                GetAlbumRGBColor = RGB(153, 51, 102)
            Case 32
                GetAlbumRGBColor = RGB(192, 192, 192)
            Case 33
                GetAlbumRGBColor = RGB(255, 153, 204)
            Case 34
                GetAlbumRGBColor = RGB(255, 204, 153)
            Case 35
                GetAlbumRGBColor = RGB(255, 255, 153)
            Case 36
                GetAlbumRGBColor = RGB(204, 255, 204)
            Case 37
                GetAlbumRGBColor = RGB(204, 255, 255)
            Case 38
                GetAlbumRGBColor = RGB(153, 204, 255)
            Case 39
                GetAlbumRGBColor = RGB(204, 153, 255)
            Case 40
                GetAlbumRGBColor = RGB(255, 255, 255)
            ' Values of 0 or above 40 fall through here and return the Integer default of 0.
            Case Else
        End Select


    End Function
End Module
