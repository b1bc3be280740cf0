' Builds the pictures, page counts and print calls used by print preview, printing and Excel
' output, and drives the second progress bar during Excel saving. Pictures (header and footer
' logos, and the copy picture) are GDI bitmaps wrapped as OLE pictures through
' OleCreatePictureIndirect. They are kept in module fields, and each one's bitmap is freed with
' DeleteObject before it is replaced. Group page counts depend on whether page roll or folder mode
' is set, for Excel saving or for printing. When an adjustment is needed, tmPageInfo and
' m_TotalpageNum are switched to one album's data by SettmPageInfo and must be put back by
' RestoretmPageInfo straight after. SetCollatePrint uses those counts to send the report to the
' printer, or to VirtualPrint, once per copy or as one multi-copy job.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Management

Partial Module cPrintPreviewEx

    ''' <summary>
    ''' Picture built by ExCopyPicDraw; its bitmap is deleted and the COM wrapper released at the
    ''' start of the next ExCopyPicDraw call for non-Excel output.
    ''' </summary>
    Public ExCopyPicture As stdole.IPictureDisp 'PhotoShop貼り付けの時に原画を消すとファイルが破損する為
    Public ExCopyPicTag As stdole.IPictureDisp
    Public HeaderLogoPicture As stdole.IPictureDisp
    Public FooterLogoPicture As stdole.IPictureDisp
    Private emExcelSavePasteErrorPicNum As Integer

    Public Const B As Double = 1.53285724
    ''' <summary>
    ''' Evaluates to 1.244709985, since 10 ^ 2 is 100.
    ''' </summary>
    Public Const D As Double = 124.4709985 / 10 ^ 2

    'EXCEL出力用パラメータ
    Public Const m_CommentRowHeight As Integer = 15 'コメント行の行高さ
    '↓パーフォレーション余白
    Public Const BTA4Margin As Single = 1 '25mm(1インチ)を使用しない設定にする為、スケール調整無しを容認
    Public Const BTA3Margin As Single = 1 '25mm(1インチ)を使用しない設定にする為、スケール調整無しを容認
    '↓パーフォ余白の当たらない所
    Public Const BTB4Margin As Single = 1 '25mm(1インチ)を使用しない設定にする為、スケール調整無しを容認
    Public Const BTB5Margin As Single = 0.5 '25mm(1インチ)を使用しない設定にする為、スケール調整無しを容認
    Public Const m_XOffset As Integer = 30

    ''' <summary>
    ''' Wraps the handle of lpPictDesc in a picture object and returns 0 (S_OK). The picture only
    ''' holds the handle; the callers free it themselves with DeleteObject(.Handle).
    ''' </summary>
    Public Function OleCreatePictureIndirect( _
        ByRef lpPictDesc As tagPICTDESC, _
        ByRef riid As System.Guid, _
        ByVal fPictureOwnsHandle As Integer, _
        ByRef iPic As stdole.IPictureDisp) As Integer
        ' Always returns 0, so every caller's retData >= 0 check succeeds; riid and
        ' fPictureOwnsHandle are not read.
        iPic = New stdole.StdPicture(lpPictDesc.Handle)
        Return 0
    End Function

    Public emtmpRows()() As Integer
    Public emTotalCol()() As Integer
    Public emTotalRow()() As Integer
    Public emsTop1()() As Single
    Public emsLeft1()() As Single
    Public emtmpCommentRows()() As Integer

    Public MamezuAdjustScaleX As Single
    Public MamezuAdjustScaleY As Single
    Public CopyScaleW As Integer
    Public CopyScaleH As Integer
    Public m_ExcelPageNum() As Integer
    Public m_ExcelSavePicInfoArrayList As System.Collections.ArrayList
    Public m_ExcelSaveHeaderLogoInfoArrayList As System.Collections.ArrayList
    Public m_ExcelSaveFooterLogoInfoArrayList As System.Collections.ArrayList
    Private emMamezuObjectArrayList() As System.Collections.ArrayList
    Public Const m_FirstSheetNum As Integer = 1
    Public Const m_ExcelSheetNameStringLength As Integer = 30 'エクセルシート名の桁数(30制限)

    'EXCEL一時保存進捗バー用文字列・進捗率
    Private Const emFirstSaveStartRate As Single = 0.05 'メジャーリロードから一時保存の終了までするのに掛かると思われる時間の、一時保存開始時までに掛かる時間の割合
    Private Const emKeisenMamezuStartRate As Single = 0.6 '一時保存の終了までするのに掛かると思われる時間の、測定図開始時までに掛かる時間の割合
    Private Const emAutoShapeStartRate As Single = 0.9 '一時保存の終了までするのに掛かると思われる時間の、主画像オートシェイプ貼り付け開始時までに掛かる時間の割合
    Private Const emLastSaveStartRate As Single = 0.98 '一時保存の終了までするのに掛かると思われる時間の、主画像オートシェイプ描画終了後～シート保護終了時までに掛かる時間の割合

    ''' <summary>
    ''' Moves ProgressBar2 forward to value and never backward, then mirrors the value in
    ''' lblFullStageValue.
    ''' </summary>
    Private Sub SetProgressBar2Value(value As Integer)

        '//////////////////////////////////////////////////////////////////////////
        '
        '  プログレスバー２の値を設定する
        '
        '//////////////////////////////////////////////////////////////////////////

        If value <= frmProgressBar.ProgressBar2.Value Then
            ' A target at or below the current position is ignored, so a stage reported again or
            ' out of order cannot pull the bar back.
            Exit Sub
        End If
        ' Setting one past the target and then stepping back makes the bar show the new position
        ' at once, because a decrease is drawn without the gradual fill animation of a Windows
        ' progress bar.
        If value + 1 <= frmProgressBar.ProgressBar2.Maximum Then
            frmProgressBar.ProgressBar2.Value = value + 1
            frmProgressBar.ProgressBar2.Value -= 1
        Else
            ' Value + 1 would pass Maximum here, so Maximum is raised by one for the same trick
            ' and then restored; for Maximum 100 and value 100 the steps are Maximum 101, Value
            ' 101, Value 100, Maximum 100.
            frmProgressBar.ProgressBar2.Maximum += 1
            frmProgressBar.ProgressBar2.Value = frmProgressBar.ProgressBar2.Maximum
            frmProgressBar.ProgressBar2.Value -= 1
            frmProgressBar.ProgressBar2.Maximum -= 1
        End If
        ' Shows the raw Value with a percent sign, so the label reads as a percentage only when
        ' Maximum is 100.
        frmProgressBar.lblFullStageValue.Text = frmProgressBar.ProgressBar2.Value.ToString + "%"

    End Sub

    ''' <summary>
    ''' Sets the stage label on frmProgressBar and advances ProgressBar2 to that stage's fixed share
    ''' of Maximum. The progress form is first shown with frmAlbum as owner if it is not open.
    ''' </summary>
    Public Sub SetExcelSaveText(tmpExcelSaveStageKind As EnumExcelSaveStageKind, Optional strStage As String = "")

        '//////////////////////////////////////////////////////////////////////////
        '
        '  一時保存、PicPaste、HeaderLogo・FooterLogoPaste、オートシェイプ貼り付けの表示ラベルの設定
        '
        '//////////////////////////////////////////////////////////////////////////

        Dim i As Integer

        If IsFormShown("frmProgressBar") = False Then
            frmProgressBar.Show(frmAlbum)
        End If
        Select Case tmpExcelSaveStageKind
            Case EnumExcelSaveStageKind.MM_SavePrepare
                frmProgressBar.lblCurrentStageName.Text = "<一時保存準備中>"
                SetProgressBar2Value(0)
            Case EnumExcelSaveStageKind.MM_FirstSave
                frmProgressBar.lblCurrentStageName.Text = "<ファイルの一時保存中>"
                SetProgressBar2Value(CInt(frmProgressBar.ProgressBar2.Maximum * emFirstSaveStartRate))
            ' The label depends on m_FlagExcelSaveAsJPEG, so that flag must be set before this
            ' stage is reported.
            Case EnumExcelSaveStageKind.MM_PicPaste
                If m_FlagExcelSaveAsJPEG = True Then
                    frmProgressBar.lblCurrentStageName.Text = "<主画像をJPEGとして貼り付け中>"
                Else
                    frmProgressBar.lblCurrentStageName.Text = "<主画像を無変換で貼り付け中>"
                End If
                SetProgressBar2Value(CInt(frmProgressBar.ProgressBar2.Maximum * emPicPasteStartRate))
            Case EnumExcelSaveStageKind.MM_Keisen_Mamezu_AutoShape
                ' strStage is used only by this stage, and is shown inside angle brackets.
                frmProgressBar.lblCurrentStageName.Text = "<" & strStage & ">"
                SetProgressBar2Value(CInt(frmProgressBar.ProgressBar2.Maximum * emKeisenMamezuStartRate))
            Case EnumExcelSaveStageKind.MM_MainPicAutoShape
                frmProgressBar.lblCurrentStageName.Text = "<オートシェイプ描画中>"
                SetProgressBar2Value(CInt(frmProgressBar.ProgressBar2.Maximum * emAutoShapeStartRate))
            Case EnumExcelSaveStageKind.MM_LastSave
                frmProgressBar.lblCurrentStageName.Text = "<Excelファイル保存中。しばらくお待ち下さい。>"
                SetProgressBar2Value(CInt(frmProgressBar.ProgressBar2.Maximum * emLastSaveStartRate))
            ' Logo stages change only the label and leave the bar where it is.
            Case EnumExcelSaveStageKind.MM_HeaderLogoPaste
                frmProgressBar.lblCurrentStageName.Text = "<ヘッダロゴ画像貼り付け中>"
            Case EnumExcelSaveStageKind.MM_FooterLogoPaste
                frmProgressBar.lblCurrentStageName.Text = "<フッタロゴ画像貼り付け中>"
            Case EnumExcelSaveStageKind.MM_Finish
                ' Finish drives the bar to Maximum through the same forward-only rule.
                SetProgressBar2Value(frmProgressBar.ProgressBar2.Maximum)
        End Select
        frmProgressBar.lblFullStageValue.Text = frmProgressBar.ProgressBar2.Value.ToString + "%"
        ' Refresh repaints the form at once, since the save runs on the same thread and the form
        ' would otherwise not redraw until it ends.
        frmProgressBar.Refresh()

    End Sub

    ''' <summary>
    ''' Frees both logo pictures and clears the fields, so CreateHeaderFooterLogoPicture can rebuild
    ''' them.
    ''' </summary>
    Public Sub DeleteHeaderFooterLogoPicture()

        '//////////////////////////////////////////////////////////////////////////
        '
        '  ヘッダーフッターロゴピクチャを削除
        '
        '//////////////////////////////////////////////////////////////////////////

        ' OLE描画画像を削除
        If Not (HeaderLogoPicture Is Nothing) Then
            ' The bitmap is deleted through the picture's Handle before the wrapper is released,
            ' because the handle can only be read while the wrapper is alive and the picture does
            ' not free it itself.
            If HeaderLogoPicture.Handle <> 0 Then DeleteObject(HeaderLogoPicture.Handle)
            MRComObject(HeaderLogoPicture)
        End If
        ' The field is set to Nothing even when it was already empty, so later Is Nothing checks
        ' are reliable.
        HeaderLogoPicture = Nothing
        If Not (FooterLogoPicture Is Nothing) Then
            If FooterLogoPicture.Handle <> 0 Then DeleteObject(FooterLogoPicture.Handle)
            MRComObject(FooterLogoPicture)
        End If
        FooterLogoPicture = Nothing
    End Sub

    ''' <summary>
    ''' Returns True at the first page, from 1 to m_TotalpageNum, whose header logo flag is set;
    ''' with zero pages the loop does not run and the result is False.
    ''' </summary>
    Public Function HeaderLogoShow() As Boolean

        '//////////////////////////////////////////////////////////////////////////
        '
        '  全てのページを対象にヘッダーロゴ画像を表示する内容があるかを判定する
        '
        '//////////////////////////////////////////////////////////////////////////

        Dim i As Integer

        For i = 1 To m_TotalpageNum
            If GetHeaderLogoFlagShow(i) = True Then Return True
        Next
        Return False

    End Function

    ''' <summary>
    ''' Works like HeaderLogoShow, but tests each page's footer logo flag.
    ''' </summary>
    Public Function FooterLogoShow() As Boolean

        '//////////////////////////////////////////////////////////////////////////
        '
        '  全てのページを対象にフッターロゴ画像を表示する内容があるかを判定する
        '
        '//////////////////////////////////////////////////////////////////////////

        Dim i As Integer

        For i = 1 To m_TotalpageNum
            If GetFooterLogoFlagShow(i) = True Then Return True
        Next
        Return False

    End Function

    ''' <summary>
    ''' Rebuilds HeaderLogoPicture and FooterLogoPicture from their logo files. A logo is loaded
    ''' only when at least one page shows it and its file exists; otherwise the field stays Nothing
    ''' after the release step.
    ''' </summary>
    Public Sub CreateHeaderFooterLogoPicture()

        '//////////////////////////////////////////////////////////////////////////
        '
        '  ヘッダーフッターロゴピクチャを作成
        '
        '//////////////////////////////////////////////////////////////////////////

        Dim OutWidth As Integer
        Dim OutHeight As Integer
        Dim AlphaMode As Integer
        Dim hBmp As Integer
        Dim retData As Integer
        Dim result As Integer
        Dim Guid As System.Guid
        Dim MyPic As tagPICTDESC
        Dim NewPic As stdole.IPictureDisp = Nothing
        Dim strFileName As String


        Guid = New Guid("{00020400-0000-0000-C000-000000000046}")
        With MyPic
            .cbSizeofStruct = Marshal.SizeOf(MyPic)
            ' PicType 1 is the OLE bitmap picture type, which matches the bitmap handle DrawPic
            ' returns.
            .PicType = 1
        End With
        NewPic = Nothing


        '前のロゴPictureを解放
        Call DeleteHeaderFooterLogoPicture()

        If HeaderLogoShow() = True Then
            '新規ロゴPicture作成
            strFileName = GetHeaderFooterLogoFilePath(EnumPHFTC.mm_TextHeader)
            If My.Computer.FileSystem.FileExists(strFileName) = True Then
                ' DrawPic loads the file into a GDI bitmap returned through hBmp, and its size
                ' through OutWidth and OutHeight.
                result = DrawPic(strFileName, hBmp, 0, 0, False, OutWidth, OutHeight, AlphaMode)
                If hBmp <> 0 Then
                    MyPic.Handle = hBmp
                    retData = OleCreatePictureIndirect(MyPic, Guid, 1, NewPic)
                    ' On success the picture moves to the field and NewPic is cleared, so the
                    ' footer step does not reuse the header's object.
                    If retData >= 0 Then HeaderLogoPicture = NewPic : NewPic = Nothing
                End If
            End If
        End If

        'フッタ
        If FooterLogoShow() = True Then
            '新規ロゴPicture作成
            strFileName = GetHeaderFooterLogoFilePath(EnumPHFTC.mm_TextFooter)
            If My.Computer.FileSystem.FileExists(strFileName) = True Then
                result = DrawPic(strFileName, hBmp, 0, 0, False, OutWidth, OutHeight, AlphaMode)
                If hBmp <> 0 Then
                    MyPic.Handle = hBmp
                    retData = OleCreatePictureIndirect(MyPic, Guid, 1, NewPic)
                    ' FooterLogoPicture takes the footer bitmap here; it is freed later by
                    ' DeleteHeaderFooterLogoPicture.
                    If retData >= 0 Then FooterLogoPicture = NewPic : NewPic = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prints the report for the selected range and copy count, either through XlsxReport or
    ''' through VirtualPrint.
    ''' </summary>
    Public Sub SetCollatePrint(
        ByVal XlsxReport As AxXlsxReport.AxXlsxReport,
        ByVal strPageRange As String,
        ByVal FlagVirtualPrint As Boolean,
        ByVal startPageNum As Integer,
        ByVal endPageNum As Integer,
         ByVal blnPreview As Boolean)

        '//////////////////////////////////////////////////////////////////////////
        '
        '  印刷枚数とページ範囲を設定する
        '
        '//////////////////////////////////////////////////////////////////////////

        Dim i As Integer
        Dim blnIsMulitGroup As Boolean
        Dim j As Integer

        blnIsMulitGroup = IsMultiGroup()
        ' With several groups, the caller's range is replaced by pages 1 to the total of all
        ' output groups, covers and group titles included, because GetGroupTotalPageNum is called
        ' with True.
        If blnIsMulitGroup = True Then
            Dim iVbGridRow As Integer
            iVbGridRow = 1
            j = GetGroupTotalPageNum(cPrinterSetting.vbReportOutPut.MM_Print, True)
            strPageRange = "1-" & j
            startPageNum = 1
            endPageNum = j
        End If

        If FlagVirtualPrint = False Then
            ' Collated printing sends emCopies separate one-copy jobs, so each set comes out
            ' complete. Otherwise a single job asks for emCopies copies and the printer repeats
            ' each page.
            If cPrinterSetting.cPrintSet.emFlagCollate = True Then
                For i = 1 To cPrinterSetting.cPrintSet.emCopies
                    XlsxReport.Out.DoPrint("zalrazo", strPageRange, 1)
                Next
            Else
                XlsxReport.Out.DoPrint("zalrazo", strPageRange, cPrinterSetting.cPrintSet.emCopies)
            End If
        Else
            ' Virtual printing always repeats a one-copy run per copy, whatever the collate
            ' setting.
            For i = 1 To cPrinterSetting.cPrintSet.emCopies
                VirtualPrint(startPageNum, endPageNum, 1, blnPreview)
            Next
        End If
        ' Printer.Copies is set only after the jobs have been sent, so the jobs above do not use
        ' it.
        XlsxReport.Printer.Copies = cPrinterSetting.cPrintSet.emCopies

    End Sub

    ''' <summary>
    ''' Counts output faces for page-roll mode from startPageNum to endPageNum. Each loop step adds
    ''' two faces and moves one page when the next page's layout differs from the current one, or
    ''' two pages when they can share a spread.
    ''' </summary>
    Public Function GetPageRollAdjustedTotalPageNum(startPageNum As Integer, endPageNum As Integer) As Integer

        '//////////////////////////////////////////////////////////////////////////
        '
        '  両面出力時の開始ページ番号から終了ページ番号までのページの総数を取得する
        '
        '//////////////////////////////////////////////////////////////////////////

        Dim i As Integer
        Dim j As Integer

        ' ページ数設定
        i = startPageNum
        j = 0
        ' The loop always runs at least once, so a one-page range counts as 2. With start 1 and
        ' end 5, where pages 1 and 2 differ and the rest match, i goes 2, 4, 6 and j goes 2, 4, 6,
        ' giving 6.
        Do
            If IsLayoutDifferent(i, i + 1) = True Then
                i += 1 ' 両面表示で見開きでない
            Else
                i += 2 ' 両面表示時は２ページ表示
            End If
            j += 2
        Loop While i <= endPageNum - 1

        ' 総ページ数分ループを行っていないときはページが残っている
        '１ページ残し
        If i = endPageNum Then
            j += 1
        End If
        Return j

    End Function

    ''' <summary>
    ''' Saves tmPageInfo into tmpPageInfoArray and m_TotalpageNum into tmpTotalPageNum, then loads
    ''' the album's page info and page total for group Index. Page-count helpers then work on that
    ''' album until RestoretmPageInfo is called.
    ''' </summary>
    Private Sub SettmPageInfo(ByVal Index As Integer,
                             ByRef tmpPageInfoArray() As PageInfo,
                             ByRef tmpTotalPageNum As Integer)

        Dim AlbumIndex As Integer

        ' If tmPageInfo is empty, no copy is made and tmpPageInfoArray is left as it was, so the
        ' restore will not overwrite tmPageInfo.
        If GetUbound(tmPageInfo, 0) >= 0 Then
            ReDim tmpPageInfoArray(GetUbound(tmPageInfo, 0))
            Array.Copy(tmPageInfo, tmpPageInfoArray, tmPageInfo.Length)
        End If

        AlbumIndex = GetAlbumIndex(Index)
        tmpTotalPageNum = m_TotalpageNum
        m_TotalpageNum = tempAlbumTotalpageNum(AlbumIndex)
        ' When the album has no page info, tmPageInfo keeps its previous contents, while
        ' m_TotalpageNum already holds the album's total.
        If GetUbound(tempAlbumPageInfo(AlbumIndex), 0) >= 0 Then
            ReDim tmPageInfo(GetUbound(tempAlbumPageInfo(AlbumIndex), 0))
            Array.Copy(tempAlbumPageInfo(AlbumIndex), tmPageInfo, tempAlbumPageInfo(AlbumIndex).Length)
        End If

    End Sub

    ''' <summary>
    ''' Puts back what SettmPageInfo saved. The page total is always restored; the array is restored
    ''' only when the saved copy holds elements.
    ''' </summary>
    Private Sub RestoretmPageInfo(ByVal tmpPageInfoArray() As PageInfo,
                                 ByVal tmpTotalPageNum As Integer)

        m_TotalpageNum = tmpTotalPageNum
        If GetUbound(tmpPageInfoArray, 0) >= 0 Then
            ReDim tmPageInfo(GetUbound(tmpPageInfoArray, 0))
            Array.Copy(tmpPageInfoArray, tmPageInfo, tmpPageInfoArray.Length)
        End If

    End Sub

    ''' <summary>
    ''' Adds up the pages of every group marked for output in m_GroupTabOutPut. Each group is
    ''' counted plainly, through page-roll faces, or through the folder adjustment. When
    ''' blnIncludeCover is True, the cover and group title pages are added.
    ''' </summary>
    Public Function GetGroupTotalPageNum(ByVal CP As cPrinterSetting.vbReportOutPut,
                                         ByVal blnIncludeCover As Boolean) As Integer

        '//////////////////////////////////////////////////////////////////////////
        '
        '  出力対象のグループのページの総数を調べる
        '  対象
        '　　Excel出力：現状を出力設定として
        '　　印刷プレビュー・印刷：印刷ダイアログで設定する.
        '
        '//////////////////////////////////////////////////////////////////////////


        Dim GroupTotalPageNum As Integer
        Dim FlagPageRollTmp As Boolean
        Dim FlagPageFolderEx As Boolean
        Dim FlagPageOutPut As Boolean
        Dim lngValue As Integer
        Dim GroupNum As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim GroupCoverPageTotalNum As Integer

        Dim tmpPageInfoArray() As PageInfo
        Dim tmpTotalPageNum As Integer

        '総ページ数を選択ページ分に設定

        GroupTotalPageNum = 0

        ' 両面対応
        FlagPageRollTmp = False
        FlagPageFolderEx = False
        ' Excel saving reads the Excel-specific flags and other outputs read the print flags. In
        ' both, page roll wins when roll and folder are both set.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            If m_FlagPageFolderExcelSave = False And m_FlagPageRollExcelSave = False Then

                FlagPageRollTmp = False
                FlagPageFolderEx = False
            Else
                ' 見開き判定（見開きモードであるかを判定する）

                ' 設定状況により調整する場所を変更する
                If m_FlagPageRollExcelSave = True Then
                    FlagPageRollTmp = True
                    FlagPageFolderEx = False
                Else
                    FlagPageRollTmp = False
                    FlagPageFolderEx = True
                End If
            End If
        Else
            If m_FlagPageRoll = False And m_FlagPageFolder = False Then

                FlagPageRollTmp = False
                FlagPageFolderEx = False
            Else
                ' 設定状況により調整する場所を変更する
                If m_FlagPageRoll = True Then

                    ' 見開き判定（見開きモードであるかを判定する）
                    FlagPageRollTmp = True
                    FlagPageFolderEx = False
                Else
                    FlagPageRollTmp = False
                    FlagPageFolderEx = True
                End If
            End If
        End If
        ' 両面対応　ここまで


        For GroupNum = 0 To m_AlbumTabNum - 1
            '出力対象グループ且つ出力設定がONの時
            If m_GroupTabOutPut(GroupNum) = True Then
                '調整しない場合

                If FlagPageRollTmp = False And FlagPageFolderEx = False Then

                    ' In plain mode, a two-page album whose second page is blank counts as one
                    ' page. Other sizes are added as they are.
                    If tempAlbumTotalpageNum(GetAlbumIndex(GroupNum)) = 2 Then
                        '2ページあってどちらかが無記入(空白)の時は１ページでのアルバム掲載とみなす。
                        If IsAlbumPageBlank(GroupNum, 2) Then
                            GroupTotalPageNum += 1
                        Else
                            GroupTotalPageNum += tempAlbumTotalpageNum(GetAlbumIndex(GroupNum))
                        End If
                    Else
                        GroupTotalPageNum += tempAlbumTotalpageNum(GetAlbumIndex(GroupNum))
                    End If
                    '見開き（単頁モードであるか）判定後に行う。
                Else
                    If FlagPageRollTmp = True Then
                        ' Each adjusted count is wrapped in Set and Restore, so tmPageInfo and
                        ' m_TotalpageNum are back to their previous state before the next group is
                        ' read.
                        SettmPageInfo(GroupNum, tmpPageInfoArray, tmpTotalPageNum)
                        GroupTotalPageNum += GetPageRollAdjustedTotalPageNum(1, tempAlbumTotalpageNum(GetAlbumIndex(GroupNum)))
                        RestoretmPageInfo(tmpPageInfoArray, tmpTotalPageNum)
                    Else
                        SettmPageInfo(GroupNum, tmpPageInfoArray, tmpTotalPageNum)
                        GroupTotalPageNum += GetAdjustedTotalPageNum(1, tempAlbumTotalpageNum(GetAlbumIndex(GroupNum)))
                        RestoretmPageInfo(tmpPageInfoArray, tmpTotalPageNum)
                    End If
                End If
            End If
        Next

        '表紙とグループタイトル（章）を総頁数に加える（印刷プレビューは除く）
        If blnIncludeCover = True Then
            GroupCoverPageTotalNum = GetGroupNum()
            If m_FlagShowGroupTitle = True Then
                j = GroupCoverPageTotalNum
            Else
                j = 0
            End If
            If m_FlagShowCover = True Then
                i = 1
            Else
                i = 0
            End If
            If FlagPageRollTmp = True Then
                ' In page-roll mode each cover or title page takes two faces. With a cover and
                ' titles for 3 groups this adds (1 + 3) * 2 = 8, against 4 in the other modes.
                GroupTotalPageNum += (i + j) * 2
            Else
                GroupTotalPageNum += i + j
            End If
        End If
        Return GroupTotalPageNum

    End Function

    ''' <summary>
    ''' Returns one group's page count, using the same choice of mode as GetGroupTotalPageNum but
    ''' without cover or title pages.
    ''' </summary>
    Public Function GetGroupPageNum(Index As Integer,
                                    ByVal CP As cPrinterSetting.vbReportOutPut
                                    ) As Integer

        '//////////////////////////////////////////////////////////////////////////
        '
        ' グループのページ数を取得する
        '
        '//////////////////////////////////////////////////////////////////////////

        ' 外部変数
        ' m_FlagPageRoll

        Dim GroupTotalPageNum As Integer
        Dim FlagPageRollTmp As Boolean
        Dim FlagPageFolderEx As Boolean

        Dim tmpPageInfoArray() As PageInfo
        Dim tmpTotalPageNum As Integer

        '総ページ数を選択ページ分に設定
        GroupTotalPageNum = 0

        ' 両面対応
        FlagPageRollTmp = False
        FlagPageFolderEx = False
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            If (m_FlagPageFolderExcelSave = False And m_FlagPageRollExcelSave = False) Then
                FlagPageRollTmp = False
                FlagPageFolderEx = False
            Else
                ' 見開き判定（見開きモードであるかを判定する）
                ' 設定状況により調整する場所を変更する
                If m_FlagPageRollExcelSave = True Then
                    FlagPageRollTmp = True
                    FlagPageFolderEx = False
                Else
                    FlagPageRollTmp = False
                    FlagPageFolderEx = True
                End If
            End If
        Else
            If (m_FlagPageRoll = False And m_FlagPageFolder = False) Then
                FlagPageRollTmp = False
                FlagPageFolderEx = False
            Else
                ' 設定状況により調整する場所を変更する
                If m_FlagPageRoll = True Then
                    ' 見開き判定（見開きモードであるかを判定する）
                    FlagPageRollTmp = True
                    FlagPageFolderEx = False
                Else
                    FlagPageRollTmp = False
                    FlagPageFolderEx = True
                End If
            End If
        End If
        ' 両面対応　ここまで


        '調整しない場合

        If FlagPageRollTmp = False And FlagPageFolderEx = False Then
            ' Plain mode takes the album's page total, reduced to 1 when a two-page album has a
            ' blank second page.
            GroupTotalPageNum = tempAlbumTotalpageNum(GetAlbumIndex(Index))

            '2ページあってどちらかが無記入(空白)の時は１ページでのアルバム掲載とみなす。

            If tempAlbumTotalpageNum(GetAlbumIndex(Index)) = 2 Then
                If IsAlbumPageBlank(Index, 2) Then
                    GroupTotalPageNum = 1
                End If
            End If
            '見開き（単頁モードであるか）判定後に行う。
        Else
            ' 片面ビュー時調整後
            If FlagPageRollTmp = True Then
                SettmPageInfo(Index, tmpPageInfoArray, tmpTotalPageNum)
                ' Adjusted modes use the end page that GetAdjustedEndPageNum gives for a range
                ' starting at 1, with the output type matching the mode, as the group's page
                ' count.
                GroupTotalPageNum = GetAdjustedEndPageNum(1, tempAlbumTotalpageNum(GetAlbumIndex(Index)), cPublicVar.EnumOutPutType.mm_Double)
                RestoretmPageInfo(tmpPageInfoArray, tmpTotalPageNum)
            Else
                SettmPageInfo(Index, tmpPageInfoArray, tmpTotalPageNum)
                GroupTotalPageNum = GetAdjustedEndPageNum(1, tempAlbumTotalpageNum(GetAlbumIndex(Index)), cPublicVar.EnumOutPutType.mm_Folder)
                RestoretmPageInfo(tmpPageInfoArray, tmpTotalPageNum)
            End If
        End If
        Return GroupTotalPageNum

    End Function

    ''' <summary>
    ''' Wraps an image handle of the given picture type in an OLE picture. A zero handle returns
    ''' Nothing without any call. The caller owns the result and must free its handle.
    ''' </summary>
    Public Function CreateOLEPictureFromHandle(ByVal hImage As Integer, ByVal PictureType As mClipBoard.EnumPicType) As stdole.IPictureDisp
        '/////////////////////////////////////////////////////////////////////////////
        '
        '  概要：
        '    ハンドルを元にpictureオブジェクトを作成する
        '  注意：
        '    ビットマップとして作成するので圧縮などは行っていない。
        '    貼付圧縮を行った直後等はこの関数とclipbordセーブ関数の間
        '    にcomboImage用の圧縮が入る必要が有る
        '
        '/////////////////////////////////////////////////////////////////////////////
        Dim retData As Integer
        Dim MyGuid As System.Guid
        Dim MyPic As tagPICTDESC
        Dim NewPic As stdole.IPictureDisp
        MyGuid = New Guid("{00020400-0000-0000-C000-000000000046}")

        NewPic = Nothing
        CreateOLEPictureFromHandle = Nothing
        ' Under Option Strict Off any nonzero handle counts as True here.
        If hImage Then
            With MyPic
                .cbSizeofStruct = Marshal.SizeOf(MyPic)
                .Handle = hImage
                .Param1 = 0
                .Param2 = 0
                .PicType = PictureType
            End With
            ' OLEPictureオブジェクト作成
            retData = OleCreatePictureIndirect(MyPic, MyGuid, 1, NewPic)
            ' NewPic is cleared after the hand-over so only the return value refers to the
            ' picture.
            If retData >= 0 Then CreateOLEPictureFromHandle = NewPic : NewPic = Nothing
        End If

    End Function

    ''' <summary>
    ''' For outputs other than Excel saving, rebuilds ExCopyPicture for picture PicNum and computes
    ''' its position and size (PL, pT, pw, ph) inside a frame of PictW by PictH. Plain images are
    ''' resampled into a white 24-bit bitmap and fitted to the frame. Pictures with alpha-blend
    ''' objects are rendered by MakePrintPictureWithAutoShape and fill the frame scaled by SPratio.
    ''' </summary>
    Public Sub ExCopyPicDraw(ByRef PL As Single,
                             ByRef pT As Single,
                             ByRef pw As Single,
                             ByRef ph As Single,
                             ByVal PictW As Single,
                             ByVal PictH As Single,
                             ByVal SPratio As Single,
                             ByVal PicNum As Integer,
                             ByVal CP As cPrinterSetting.vbReportOutPut)

        Dim BmpEx As BitmapEx
        Dim BI As BITMAPINFO

        Dim BmpHeight As Integer
        Dim BmpWidth As Integer
        Dim R As Integer
        Dim hDesktopWindow As Integer
        Dim hDesktopDC As Integer
        Dim hImage As Integer
        Dim lpBits As Integer
        Dim hTempDC As Integer
        Dim hRgn As Integer
        Dim OldhBrush As Integer
        Dim OldhBmp As Integer
        Dim OldhRgn As Integer
        Dim OldhTempDC As Integer
        Dim m_tmpMode As Integer
        Dim rc As RECTEx
        Dim MyGuid As System.Guid

        Dim MyPic As tagPICTDESC
        Dim retData As Integer
        Dim NewPic As stdole.IPictureDisp

        MyGuid = New Guid("{00020400-0000-0000-C000-000000000046}")

        Dim OutWidth As Single
        Dim OutHeight As Single
        Dim ret As Integer
        Dim strFileName As String
        Dim strPicFullPathName As String
        Dim drawWidth As Integer
        Dim drawHeight As Integer
        Dim drawX As Integer
        Dim drawY As Integer

        Try
            ' Excel saving returns at once, leaving ExCopyPicture and the ByRef placement values
            ' as they were.
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then Exit Sub
            ' The file name from PicArray is appended directly to m_AlbumDataFolderPath, so that
            ' path must already end with a separator.
            strFileName = PicArray(PicNum)
            strPicFullPathName = m_AlbumDataFolderPath & strFileName

            '前にコピーしたPictureを解放
            If Not (ExCopyPicture Is Nothing) Then
                If ExCopyPicture.Handle <> 0 Then DeleteObject(ExCopyPicture.Handle)
                MRComObject(ExCopyPicture)
            End If
            ExCopyPicture = Nothing
            '新規コピー用Picture作成
            With MyPic
                .cbSizeofStruct = Marshal.SizeOf(MyPic)
                .PicType = 1
            End With
            NewPic = Nothing


            If PicIncludeAlphaBlendObject(0, PicNum, CP) = False Then
                ret = DrawPic(strPicFullPathName, hImage, CopyScaleW, CopyScaleH, False, OutWidth, OutHeight, 0)
                ' When DrawPic fails, no picture is built and none of the ByRef placement values
                ' is changed.
                If ret = 0 Then

                    If hImage <> 0 Then

                        '原寸画像取得
                        hDesktopWindow = GetDesktopWindow()
                        hDesktopDC = GetDC(hDesktopWindow)
                        ' Reads the loaded bitmap's real width and height; StretchBlt uses them as
                        ' the source size.
                        R = GetBitmapObject(hImage, Marshal.SizeOf(GetType(BitmapEx)), BmpEx)
                        BmpWidth = BmpEx.bmWidth
                        BmpHeight = BmpEx.bmHeight

                        ' GetPicRect gives the destination size from the bitmap size and
                        ' CopyScaleW and CopyScaleH; only drawWidth and drawHeight are used below.
                        Call GetPicRect(drawX, drawWidth, drawY, drawHeight, BmpWidth, BmpHeight, CopyScaleH, CopyScaleW)

                        'ビットマップオブジェクトの作成
                        Call BI.Initialize

                        BI.bmiHeader.biSize = Marshal.SizeOf(BI.bmiHeader)
                        BI.bmiHeader.biBitCount = 24            'ビットは2^24色(フルカラー)
                        BI.bmiHeader.biHeight = -drawHeight     'マイナスで上下逆になる
                        BI.bmiHeader.biWidth = drawWidth
                        BI.bmiHeader.biPlanes = 1
                        BI.bmiHeader.biCompression = 0  '(BI_RGB)

                        'コピー元
                        OldhTempDC = CreateCompatibleDC(hDesktopDC)
                        ' The loaded bitmap is selected into a memory DC as the source for
                        ' StretchBlt.
                        R = SelectObject(OldhTempDC, hImage)
                        'サイズを保存した作業用画像を作成
                        hTempDC = CreateDIBSection(hDesktopDC, BI, DIB_RGB_COLORS, lpBits, 0, 0)
                        If hTempDC Then
                            'コピー先
                            OldhRgn = CreateCompatibleDC(hDesktopDC)
                            OldhBmp = SelectObject(OldhRgn, hTempDC)
                            Call SetRect(rc, 0, 0, drawWidth, drawHeight)
                            ' The target is first filled with white, so any part the stretch does
                            ' not cover is white rather than undefined, and the brush is put back
                            ' and deleted right after.
                            hRgn = CreateSolidBrush(RGB(255, 255, 255))
                            OldhBrush = SelectObject(OldhRgn, hRgn)
                            Call FillRect(OldhRgn, rc, hRgn) '四角の中を指定色で塗る
                            Call SelectObject(OldhRgn, OldhBrush)
                            Call DeleteObject(hRgn)
                            'サイズ変更手法 HALFTONE
                            m_tmpMode = SetStretchBltMode(OldhRgn, 4)
                            ' Windows requires the brush origin to be reset after switching to
                            ' HALFTONE mode, or stretched output can be misaligned.
                            Call SetBrushOrgEx(OldhRgn, 0, 0, 0)
                            R = StretchBlt(OldhRgn, 0, 0, drawWidth, drawHeight, OldhTempDC, 0, 0, BmpWidth, BmpHeight, SRCCOPY)
                            Call SetStretchBltMode(OldhRgn, m_tmpMode)

                            ' The DIB is deselected before its DC is deleted, so the bitmap is
                            ' free to be used by the OLE picture.
                            Call SelectObject(OldhRgn, OldhBmp)
                            Call DeleteDC(OldhRgn)

                            With MyPic
                                .Handle = hTempDC

                            End With
                            ' Create a new OLEPicture object

                            retData = OleCreatePictureIndirect(MyPic, MyGuid, 1, NewPic)
                            If retData >= 0 Then ExCopyPicture = NewPic : NewPic = Nothing
                        End If

                        ' The source DC is deleted before the loaded bitmap, so the bitmap is no
                        ' longer selected anywhere when it is freed.
                        Call DeleteDC(OldhTempDC)
                        Call DeleteObject(hImage)

                        ' Restore the device context for the desktop
                        Call ReleaseDC(hDesktopWindow, hDesktopDC)
                    End If

                    ' Fits the image into the frame. If it is larger in either direction, it is
                    ' scaled to SPratio percent of the frame height, or to its own size when only
                    ' the width overflows. If that leaves the left offset under 0.1, it is scaled
                    ' to SPratio percent of the frame width instead. A smaller image is centred at
                    ' its own size.
                    If OutWidth * CPixelToMillX > PictW Or OutHeight * CPixelToMillY > PictH Then
                        If OutHeight * CPixelToMillY >= PictH Then
                            ph = PictH * SPratio / 100
                            pw = OutWidth * ph / OutHeight
                            PL = (PictW - pw) / 2
                            pT = (PictH - ph) / 2
                            If PL < 0.1 Then
                                pw = PictW * SPratio / 100
                                ph = OutHeight * pw / OutWidth
                                PL = (PictW - pw) / 2
                                pT = (PictH - ph) / 2
                            End If
                        Else
                            ph = OutHeight * CPixelToMillY
                            pw = OutWidth * CPixelToMillX
                            PL = (PictW - pw) / 2
                            pT = (PictH - ph) / 2
                            ' Example with equal X and Y factors and SPratio 100: a 150 by 60
                            ' image in a 100 by 80 frame gives PL -25, so it is refit to pw 100,
                            ' ph 40, PL 0 and pT 20.
                            If PL < 0.1 Then
                                pw = PictW * SPratio / 100
                                ph = OutHeight * pw / OutWidth
                                PL = (PictW - pw) / 2
                                pT = (PictH - ph) / 2
                            End If
                        End If
                    Else
                        pw = OutWidth * CPixelToMillX
                        ph = OutHeight * CPixelToMillY
                        PL = (PictW - pw) / 2
                        pT = (PictH - ph) / 2
                    End If
                    ' The bounds check comes first, so a PicNum past the end of m_AlbumPicInfo
                    ' keeps the fitted size. A stretched picture fills the whole frame.
                    If GetUbound(m_AlbumPicInfo, 0) >= PicNum _
                    AndAlso m_AlbumPicInfo(PicNum).FlagPicStretch = True Then
                        PL = 0
                        pT = 0
                        pw = PictW
                        ph = PictH
                    End If

                    ' GetPicSizeRateLocation then adjusts the placement with the picture's size
                    ' rate and its horizontal and vertical alignment, which are indexed by PicNum.
                    Call GetPicSizeRateLocation(PL, pT, pw, ph, PictW, PictH, m_PicSizeRates(PicNum), m_PicAlignH(PicNum), m_PicAlignV(PicNum))

                    Select Case CP
                        Case cPrinterSetting.vbReportOutPut.MM_ExcelSave
                            If pT < 0.3 Then
                                pT = 0.3
                                ph = ph - 0.3
                            End If
                        Case Else
                            ' A negative top is clamped to 0 without changing the height.
                            If pT < 0 Then pT = 0
                    End Select

                    ' Return skips the placement code of the alpha-blend branch.
                    Return

                End If

            Else
                ' The frame size is converted to pixels as the target, together with the copy
                ' scale. ExCopyPicture is set only when the render and the wrap both succeed.
                If MakePrintPictureWithAutoShape(strPicFullPathName, hImage,
                                    New SizeF(PictW * CMillToPixelX, PictH * CMillToPixelY),
                                    New SizeF(CopyScaleW, CopyScaleH),
                                    PicNum) = True Then

                    With MyPic
                        .Handle = hImage
                    End With
                    ' Create a new OLEPicture object
                    retData = OleCreatePictureIndirect(MyPic, MyGuid, 1, NewPic)
                    If retData >= 0 Then
                        ExCopyPicture = NewPic
                    End If
                End If
                ' The placement is set even if the render failed: frame origin, frame size scaled
                ' by SPratio percent.
                PL = 0
                pT = 0
                pw = PictW * SPratio / 100
                ph = PictH * SPratio / 100

            End If

        Catch
        End Try


    End Sub
End Module
