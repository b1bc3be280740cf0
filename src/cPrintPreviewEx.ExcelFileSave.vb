' Finishes an Excel export and cleans up after it. ExcelFileSave shows the last progress stages
' and saves the workbook to the given path. It then closes the progress form and releases the
' sheet, sheets, book, books and application COM references in that order. Finally it either opens
' the saved file or reports the result, and deletes image files from the work folder. TimeInterval
' is a timed wait that keeps the UI responsive. GetTotalRowHeight measures the height of the rows
' above a given row, splitting the range into chunks when one measurement would reach a size
' limit.
Option Strict Off
Option Explicit On

Imports Excel = Microsoft.Office.Interop.Excel
Imports xlRepAttr = IxvoRia.cPrintAttr

Partial Module cPrintPreviewEx

    'ユーザー定義型（構造体）------------------------------------------------------------
    Public Structure tagGUID
        ''' <summary>
        ''' Field sizes follow a Windows GUID: one 32-bit value, two 16-bit values and eight bytes.
        ''' </summary>
        Dim Data1 As Integer
        Dim Data2 As Short
        Dim Data3 As Short
        <VBFixedArray(7)> Dim Data4() As Byte

        ''' <summary>
        ''' VBFixedArray does not allocate Data4, so it stays Nothing until this ReDim gives it
        ''' eight elements (bounds 0 to 7).
        ''' </summary>
        Public Sub Initialize()
            ReDim Data4(7)
        End Sub
    End Structure

    ''' <summary>
    ''' Every field is a 32-bit Integer, so Handle can only carry a 32-bit value.
    ''' </summary>
    Public Structure tagPICTDESC
        Dim cbSizeofStruct As Integer
        Dim PicType As Integer
        Dim Handle As Integer
        Dim Param1 As Integer
        Dim Param2 As Integer
    End Structure

    'Excel保存の進行段階
    Public Enum EnumExcelSaveStageKind As Integer
        MM_SavePrepare = 0
        MM_FirstSave = 1
        MM_PicPaste = 2
        MM_Keisen_Mamezu_AutoShape = 3
        MM_MainPicAutoShape = 4
        MM_LastSave = 5
        MM_Finish = 6
        MM_HeaderLogoPaste = 7
        MM_FooterLogoPaste = 8
    End Enum

    ''' <summary>
    ''' Places a header or footer logo by group, sheet number, target cell (row and column) and
    ''' page.
    ''' </summary>
    Public Structure ExcelSaveLogoInfo
        Dim GroupIndex As Integer
        Dim SheetNum As Integer
        Dim RowIndex As Integer
        Dim ColIndex As Integer
        Dim PageNum As Integer
    End Structure

    ''' <summary>
    ''' Holds one picture's placement (group, sheet, picture number, target cell), its scale values
    ''' and its width and height as Single.
    ''' </summary>
    Public Structure ExcelSavePicInfo
        Dim GroupIndex As Integer
        Dim SheetNum As Integer
        Dim PicNum As Integer
        Dim RowIndex As Integer
        Dim ColIndex As Integer
        Dim tmpCopyScaleW As Integer
        Dim tmpCopyScaleH As Integer
        Dim PicW As Single
        Dim PicH As Single
    End Structure

    '07/06/04
    '-----------------------------------------------------------------------------------
    'Excelへの保存　（Excel>)
    '
    Public Sub ExcelFileSave(ByVal tmpPath As String, ByRef xlSheet As Excel.Worksheet, ByRef xlSheets As Excel.Sheets, ByRef xlBook As Excel.Workbook, ByRef xlBooks As Excel.Workbooks, ByRef xlApp As Excel.Application)

        ' All five Excel references are released in this method, so callers must not use them
        ' after it returns.
        Dim PathHandle As Integer
        Dim hWndResult As Integer
        Dim tmpStr As String

        frmAlbum.Refresh()

        xlApp.ScreenUpdating = True

        SetExcelSaveText(EnumExcelSaveStageKind.MM_LastSave, "")

        ' The abort button is disabled and the form repainted before SaveAs, which blocks the UI
        ' thread until the file is written.
        frmProgressBar.btnAbort.Enabled = False
        frmProgressBar.Refresh()

        'ファイル名を付けて保存
        xlBook.SaveAs(Filename:=tmpPath, AccessMode:=Excel.XlSaveAsAccessMode.xlNoChange)

        SetExcelSaveText(EnumExcelSaveStageKind.MM_Finish, "")
        System.Windows.Forms.Application.DoEvents()
        frmProgressBar.Close()
        frmAlbum.Refresh()

        '---- 後処理 ----
        'オブジェクトの解放
        xlRepAttr.MRComObject(xlSheet, True)      'シート
        xlRepAttr.MRComObject(xlSheets, True)     'シート
        ' The book was already written by SaveAs, so Close(False) discards any later changes
        ' instead of prompting. It is closed before its reference is released.
        xlBook.Close(False)
        xlRepAttr.MRComObject(xlBook, True)       'ブック
        xlRepAttr.MRComObject(xlBooks, True)      'ブック
        ' Quit runs while the application reference is still valid. GC.Collect afterwards lets
        ' leftover runtime wrappers be finalized so the Excel process can end.
        xlApp.Quit()
        xlRepAttr.MRComObject(xlApp, True)        'アプリケーション
        GC.Collect()

        ' In the group-every-file mode, neither the file is opened nor any message shown, but the
        ' work folder is still deleted below.
        If (m_CPSelection <> EnumSheet.mm_GroupEveryFile) Then
            If m_FlagExcelOpen = True Then
                'Excelへファイル保存した場合は保存したファイルを開く
                Dim LOpStatus As Integer

                ' This branch warns only for a count above zero; the branch below warns for any
                ' nonzero count.
                If emExcelSavePasteErrorPicNum > 0 Then
                    tmpStr = "Excel保存を完了しました。" _
                             & "但し、写真もしくはその他画像の貼付け失敗が" & emExcelSavePasteErrorPicNum.ToString & "回ありました。" _
                             & "メモリ不足が原因の場合がありますのでご確認下さい。" _
                             & "なお原因が不明の場合は、保存の再試行もしくは失敗画像のみ手動で貼り付けるなどして下さい。"
                    MessageBox.Show(tmpStr, "〈Excelへの保存〉", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

                ' Opens the saved workbook with the program associated with its file type; the
                ' returned status is not checked.
                LOpStatus = cAPIFunctions.ShellExecute(cAlbum1.GetAlbumHandle, "open", _
                            tmpPath, vbNullString, vbNullString, WindowStateDiv.SW_SHOWNORMAL)
                ' Waits one second while still pumping messages, giving the new window time to
                ' appear before it is searched for.
                TimeInterval(1000)      'windowが開ききるのを待つ

                ' XLMAIN is the Excel main window class. With several Excel windows open,
                ' FindWindow returns only one of them.
                PathHandle = FindWindow("XLMAIN", vbNullString)
                If PathHandle <> 0 Then
                    'MMをXLMAINの下にする
                    hWndResult = cAPIFunctions.SetWindowPos(PathHandle, WindowWaveKind.HWND_TOP, 0, 0, 0, 0, _
                        WindowsSetPositionKind.SWP_NOSIZE Or WindowsSetPositionKind.SWP_NOMOVE)
                End If
            Else
                If emExcelSavePasteErrorPicNum <> 0 Then
                    tmpStr = "Excel保存を完了しました。" _
                             & "但し、写真もしくはその他画像の貼付け失敗が" & emExcelSavePasteErrorPicNum.ToString & "回ありました。" _
                             & "メモリ不足が原因の場合がありますのでご確認下さい。" _
                             & "なお原因が不明の場合は、保存の再試行もしくは失敗画像のみ手動で貼り付けるなどして下さい。"
                    MessageBox.Show(tmpStr, "〈Excelへの保存〉", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    System.Windows.Forms.MessageBox.Show("Excelへ保存しました", "〈Excelへの保存〉", _
                                                         MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End If

        DeleteWorkFolder(m_AlbumDataFolderPath & MamezuWorkFolder)

    End Sub

    ''' <summary>
    ''' Waits about st milliseconds without freezing the UI. Each pass sleeps until input arrives or
    ''' the remaining time runs out, then pumps messages only when woken by input. Any exception
    ''' silently ends the wait.
    ''' </summary>
    Public Sub TimeInterval(ByVal st As Integer)

        Dim i As Integer
        Dim EndTime As DateTime
        Dim Idx As Integer
        Dim Idx2 As Integer
        Dim Idx3 As Integer
        Dim ret As Integer

        Try

            EndTime = System.DateTime.Now.AddMilliseconds(st)

            ' The clock is checked again on every pass, so an input wake-up does not shorten the
            ' total wait.
            While (EndTime >= System.DateTime.Now)
                Idx = 0 'システム待機中のEventの数
                Idx2 = 0 'システム待機中のEventのハンドル
                Idx3 = 0 '全オブジェクトの通知を待つか否か

                '終了時刻までの間に入力等のイベントがある場合　DoEventsを実行する
                ret = cAPIFunctions.MsgWaitForMultipleObjects(Idx, Idx2, Idx3, EndTime.Subtract(System.DateTime.Now).TotalMilliseconds, 255)
                'MsgWaitForMultipleObjectsはGetMessageと異なりシステムメッセージを引き出さない
                'MsgWaitForMultipleObjects( nCount,object(), bWaitAll, dwMilliseconds, dwWakeMask)
                '   nCount:配列objectの数
                'Ret=0の時使用イベントが存在したことになりあとはDoEvents
                If ret = 0 Then
                    ' With zero handles, a return of 0 means input is waiting in the queue.
                    System.Windows.Forms.Application.DoEvents()
                End If
            End While
        Catch
        End Try

    End Sub

    '   ワークフォルダ削除
    Public Sub DeleteWorkFolder(ByVal strFolderPath As String)

        Dim FileAttributes As IO.FileAttributes
        Dim ExtPart As String
        Dim FilePath() As String
        Dim Idx As Integer

        ' Any failing step, such as a locked file, is skipped and the loop moves on to the next
        ' file.
        On Error Resume Next

        If cAlbum1.DirectoryExists(strFolderPath) = True Then
            If cAlbum1.DirectoryExists(strFolderPath) = True Then
                ' Only files directly in the folder are examined; subfolders and the folder itself
                ' are left in place.
                FilePath = IO.Directory.GetFiles(strFolderPath, "*", IO.SearchOption.TopDirectoryOnly)
                If FilePath IsNot Nothing Then
                    For Idx = 0 To FilePath.Length - 1
                        ExtPart = cAlbum1.GetKAKUTYOSI(FilePath(Idx))
                        ' Only files whose extension string matches one of these exact values are
                        ' deleted; all others are kept.
                        Select Case ExtPart
                            Case ".JPG", ".JPEG", ".BMP", ".GIF", ".PNG", ".TIF", ".TIFF"
                                '07/08/09
                                FileAttributes = IO.File.GetAttributes(FilePath(Idx))
                                ' The read-only flag is cleared first because deleting a read-only
                                ' file throws.
                                If (FileAttributes And IO.FileAttributes.ReadOnly) <> 0 Then
                                    'リードオンリー解除
                                    IO.File.SetAttributes(FilePath(Idx), FileAttributes And (Not IO.FileAttributes.ReadOnly))
                                End If
                                My.Computer.FileSystem.DeleteFile(FilePath(Idx))
                            Case ".EMF"
                                FileAttributes = IO.File.GetAttributes(FilePath(Idx))
                                If (FileAttributes And IO.FileAttributes.ReadOnly) <> 0 Then
                                    'リードオンリー解除
                                    IO.File.SetAttributes(FilePath(Idx), FileAttributes And (Not IO.FileAttributes.ReadOnly))
                                End If
                                My.Computer.FileSystem.DeleteFile(FilePath(Idx))
                        End Select
                    Next Idx
                End If
            End If
        End If
    End Sub

    'Excelで指定行までの高さを取得
    '   高さが上限を超える場合は分割して高さを取得し合計する
    Public Function GetTotalRowHeight(ByVal R As Integer, ByVal xlSheet As Excel.Worksheet) As Single

        ' Sums the heights of rows 1 to R-1 in the sheet, so R must be at least 2.
        Dim MaxPicHeigth As Single
        Dim idx As Integer
        Dim C As Integer
        Dim maxC As Integer
        Dim minC As Integer
        Dim hig As Single
        Dim DivideNum As Integer
        Dim xlRCells As Excel.Range
        Dim ColS As Excel.Range = Nothing
        Dim ColE As Excel.Range = Nothing
        Dim xlRangePic As Excel.Range = Nothing
        Dim xlcells As Excel.Range

        xlRCells = Nothing

        '縦幅の上限
        MaxPicHeigth = 32767 * CPixelToPointY
        ' Each temporary range is released right after its Height is read.
        xlcells = xlSheet.Cells
        ColS = xlcells.Item(1, 1)
        ColE = xlcells.Item(R - 1, 1)
        xlRangePic = xlSheet.Range(ColS, ColE)
        hig = xlRangePic.Height
        xlRepAttr.MRComObject(ColS, False)
        xlRepAttr.MRComObject(ColE, False)
        xlRepAttr.MRComObject(xlRangePic, False)
        ' The limit is 32767 times CPixelToPointY.
        If hig < MaxPicHeigth Then
            xlRepAttr.MRComObject(xlcells, False)
            GetTotalRowHeight = hig
        Else
            ' DivideNum starts at 2 and grows until rows 1 to Int(R/DivideNum) measure under the
            ' limit. The loop increments once more after the last measurement, so the decrement
            ' below restores the count that passed.
            DivideNum = 2
            '指定行ごとの高さの合計が上限未満になるような分割数を取得
            While hig >= MaxPicHeigth
                maxC = Int(R / DivideNum)
                ColS = xlcells.Item(1, 1)
                ColE = xlcells.Item(maxC, 1)
                xlRangePic = xlSheet.Range(ColS, ColE)
                hig = xlRangePic.Height
                xlRepAttr.MRComObject(ColS, False)
                xlRepAttr.MRComObject(ColE, False)
                xlRepAttr.MRComObject(xlRangePic, False)
                DivideNum = DivideNum + 1
            End While
            DivideNum = DivideNum - 1
            '端数を考慮した行数の計算
            maxC = Int(R / DivideNum)
            ColS = xlcells.Item(1, 1)
            ColE = xlcells.Item(maxC, 1)
            xlRangePic = xlSheet.Range(ColS, ColE)
            hig = xlRangePic.Height
            xlRepAttr.MRComObject(ColS, False)
            xlRepAttr.MRComObject(ColE, False)
            xlRepAttr.MRComObject(xlRangePic, False)
            'Loop From 1 To Loop Times - 2
            For idx = 1 To DivideNum - 2
                ColS = xlcells.Item(maxC * idx + 1, 1)
                ColE = xlcells.Item(maxC * (idx + 1), 1)
                xlRangePic = xlSheet.Range(ColS, ColE)
                hig = hig + xlRangePic.Height
                xlRepAttr.MRComObject(ColS, False)
                xlRepAttr.MRComObject(ColE, False)
                xlRepAttr.MRComObject(xlRangePic, False)
            Next
            ' The last chunk runs to row R-1 and absorbs the remainder from rounding down. In the
            ' R=1001, DivideNum 2 example it covers rows 501 to 1000.
            ColS = xlcells.Item(maxC * (DivideNum - 1) + 1, 1)
            ColE = xlcells.Item(R - 1, 1)
            xlRangePic = xlSheet.Range(ColS, ColE)
            hig = hig + xlRangePic.Height
            xlRepAttr.MRComObject(ColS, False)
            xlRepAttr.MRComObject(ColE, False)
            xlRepAttr.MRComObject(xlRangePic, False)
            xlSheet = Nothing
            xlRepAttr.MRComObject(xlcells, False)
            GetTotalRowHeight = hig
        End If

    End Function

End Module
