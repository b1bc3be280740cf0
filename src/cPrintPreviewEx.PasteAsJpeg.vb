' Pastes every picture queued in m_ExcelSavePicInfoArrayList into its target merged cell on the
' sheet each entry names, then adds header and footer logos to the workbook. For each entry it
' resolves the album and source file and calls SaveExcelSaveBitmap to write a JPEG into a
' temporary folder. It then inserts that file with Shapes.AddPicture, optionally swaps it for a
' clipboard JPEG paste, and sizes, positions, layers and crops the result. COM references are
' released through MRComObject after each picture and before each exit. Progress bars are updated
' per picture, and a set m_FlagBreak stops the loop with False.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Module cPrintPreviewEx

    ''' <summary>
    ''' tmpTotalKosu is ByVal and is overwritten from the list count before use, so the caller's
    ''' value is not read. FlagOuterLine is indexed by each entry's SheetNum.
    ''' </summary>
    Public Function MakeBitmapAndPasteAsJpeg(ByVal xlApp As Excel.Application, ByVal xlBook As Excel.Workbook, _
                                      ByVal tmpTotalKosu As Integer, _
                                      ByVal FlagOuterLine() As Boolean) As Boolean
        'エクセル保存時　外枠を出力するか否か
        'タブコントロールのタブ（アルバムタブ）が複数存在する場合
        'それぞれのEXCEL　SHEETにそれぞれのアルバムタブの写真が記録される

        Dim xlBitMap As Object = Nothing
        Dim xlSheets As Excel.Sheets = Nothing
        Dim xlShapes As Excel.Shapes = Nothing
        Dim xlSelection As Object = Nothing
        Dim xlSelectionCount As Object = Nothing

        ' These per-picture references are released together at NextPic, whether the picture was
        ' placed or its insert failed.
        Dim xlPictures As Object = Nothing
        Dim xlBufRange As Object = Nothing
        Dim xlShapeRange As Object = Nothing
        Dim xlBufShape As Object = Nothing
        Dim xlBufPictures As Object = Nothing
        Dim xlRange As Excel.Range = Nothing
        Dim xlObject As Object = Nothing
        Dim xlWorksheet As Excel.Worksheet = Nothing
        Dim xlBufPictureFormat As Object = Nothing
        Dim xlBufPicture As Object = Nothing
        Dim xlBufRange2 As Excel.Range = Nothing
        Dim xlMergeArea As Excel.Range = Nothing

        Dim tmpKosu, KosuLimit, tmpAlbumNo, tmpAlbumTempDataPicNo, tmpSheetNum As Integer
        Dim tmpRowIndex, tmpColIndex As Integer
        Dim tmpShapeX, tmpShapeY, tmpPicX, tmpPicY As Single
        Dim tmpShapeW, tmpShapeH As Single
        Dim tmpPicShapeW, tmpPicShapeH As Single '貼り付ける写真の幅、高さ
        Dim tmpHiritsu, tmpYokoHiritsu, tmpTateHiritsu, tmpPicHiritsu As Single
        Dim gMatrix As System.Drawing.Graphics
            '描画対象
        Dim CropLeft, CropTop, CropRight, CropBottom As Single
        Dim tmpSingle, tmpHoseiHiritsu As Single
        Dim tmpCount, tmpAlbumPageNum, tmpExcelSaveDpi As Integer

        Dim tmpExcelSaveTempFolderCreateErrorFlag As Boolean '一時ファイル作成フォルダを作成できたか
        Dim tmpExcelSaveFolder As String = String.Empty '一時ファイル作成フォルダ
        Dim tmpExcelSaveJpgFileName As String
        Dim tmpLine As Single '外枠ライン幅
        Dim tmpExcelButtonPasteLeft, tmpExcelButtonPasteTop, tmpExcelButtonPasteWidth, tmpExcelButtonPasteHeigth As Single
        Dim tmpExcelButtonPasteTopLeft, tmpExcelButtonPasteSize As System.Drawing.PointF
        Dim tmpExcelSaveMaxKosu As Integer
        Dim tmpFileName As String
        Dim tmpSingle2 As Single
        Dim tmpPicWidth, tmpPicHeight, tmpCalcKosu, tmpCalcKosu2 As Integer
        Dim tmpAlbumIndex As Integer
        Dim tmpExcelSavePicInfo As ExcelSavePicInfo
        Dim tmpAlbumTabPageNum As Integer 'タブコントロールで何番目のタブページか？
        Dim tmpXlPicture As Object
        Dim tmpPastRange As Excel.Range = Nothing
        Dim tmpPastArea As Excel.Range = Nothing
        Dim tmpFalgScaleSmall, tmpFlagScaleLeft, tmpFlagScaleTop, tmpFlagScaleTopAndLeft As Boolean
        Dim tmpOffsetY, tmpOffSetx, tmpPageNum As Integer
        Dim tmpApplication(), tmpCommand() As String
        Dim tmpAllowMarginHeight, tmpAllowMarginWidth As Single
        Dim tmpPictureCount As Integer
        Dim tmpErrorCount, tmpRateFactor As Single
        Dim xlSheetSelection As Object = Nothing
        Dim tmpPasteMinSize As Single '貼り付けた写真と判断する最小サイズ

        ' Four centimetres in points: a newly pasted selection counts as a real picture only if
        ' both its width and height exceed this.
        tmpPasteMinSize = 4 * xlApp.CentimetersToPoints(1)

        Try
            SetExcelSaveText(EnumExcelSaveStageKind.MM_PicPaste, "")        '9:写真貼り付け処理

            SetMamezuObjectArrayList(xlBook)

            ' tmpRateFactor is -1 on every Excel version; AddPicture reads -1 width and height as
            ' "keep the file's own size", and the real size is set later on the ShapeRange.
            tmpSingle = xlApp.Version
            If tmpSingle < 12 Then
                tmpRateFactor = -1
            Else
                tmpRateFactor = -1
            End If

            ' Screen DPI of the album form, passed to SaveExcelSaveBitmap; the Graphics is
            ' disposed as soon as the value is read.
            gMatrix = frmAlbum.CreateGraphics
            tmpExcelSaveDpi = gMatrix.DpiX
            gMatrix.Dispose()

            ' Counts pictures whose insert returned Nothing or threw; it is reset here for each
            ' run.
            emExcelSavePasteErrorPicNum = 0

            '貼り付け処理
            tmpTotalKosu = cDrawPicture.GetUboundArrayList(m_ExcelSavePicInfoArrayList) + 1
            xlSheets = xlBook.Sheets
            ' The first entry primes the sheet, its Shapes and the ratio, so the loop only
            ' switches sheets when SheetNum changes. On an empty list the loop body never runs.
            If cDrawPicture.GetUboundArrayList(m_ExcelSavePicInfoArrayList) >= 0 Then
                tmpExcelSavePicInfo = m_ExcelSavePicInfoArrayList(0)
                tmpSheetNum = tmpExcelSavePicInfo.SheetNum
                xlWorksheet = xlSheets(tmpSheetNum)
                xlWorksheet.Activate()

                xlSheetSelection = xlBook.ActiveSheet
                xlShapes = xlSheetSelection.Shapes
                tmpAlbumTabPageNum = cAlbumMultiShow.GetAlbumPicPageNum(tmpExcelSavePicInfo.GroupIndex, tmpExcelSavePicInfo.PicNum)
                tmpPicHiritsu = cAlbumMultiShow.GetAlbumnRatio(tmpExcelSavePicInfo.GroupIndex, tmpAlbumTabPageNum)
            End If
            For tmpKosu = 0 To cDrawPicture.GetUboundArrayList(m_ExcelSavePicInfoArrayList)
                tmpExcelSavePicInfo = m_ExcelSavePicInfoArrayList(tmpKosu)
                tmpAlbumTempDataPicNo = tmpExcelSavePicInfo.PicNum
                ' On a sheet change the old Shapes, sheet and worksheet references are released
                ' before the new ones are fetched. The sheet is activated because ActiveSheet
                ' supplies Shapes and is the PasteSpecial target. tmpPicHiritsu is recomputed only
                ' here, so later entries on the same sheet share the ratio found for the first
                ' entry's page.
                If tmpSheetNum <> tmpExcelSavePicInfo.SheetNum Then
                    MRComObject(xlShapes, False)
                    MRComObject(xlSheetSelection, False)
                    MRComObject(xlWorksheet, False)
                    xlWorksheet = xlSheets(tmpExcelSavePicInfo.SheetNum)
                    xlWorksheet.Activate()
                    xlSheetSelection = xlBook.ActiveSheet
                    xlShapes = xlSheetSelection.Shapes
                    tmpSheetNum = tmpExcelSavePicInfo.SheetNum
                    tmpAlbumTabPageNum = cAlbumMultiShow.GetAlbumPicPageNum(tmpExcelSavePicInfo.GroupIndex, tmpExcelSavePicInfo.PicNum)
                    tmpPicHiritsu = cAlbumMultiShow.GetAlbumnRatio(tmpExcelSavePicInfo.GroupIndex, tmpAlbumTabPageNum)
                End If

                xlRange = xlWorksheet.Cells
                tmpAlbumIndex = cAlbumMultiShow.GetAlbumIndex(tmpExcelSavePicInfo.GroupIndex)
                ' An album index outside tempAlbumTempDataFolderPath skips the entry entirely,
                ' including the progress update.
                If tmpAlbumIndex < 0 Or tmpAlbumIndex > cDrawPicture.GetUbound(cAlbumMultiShow.tempAlbumTempDataFolderPath, 0) Then
                    MRComObject(xlRange, False)
                    GoTo NextNext
                End If

                ' A picture number beyond the album's file array also skips the entry; the Else
                ' branch only releases the Cells range.
                If tmpAlbumTempDataPicNo <= cDrawPicture.GetUbound(cAlbumMultiShow.tempAlbumPicArray(tmpAlbumIndex), 0) Then
                    tmpFileName = cAlbumMultiShow.tempAlbumTempDataFolderPath(tmpAlbumIndex) & cAlbumMultiShow.tempAlbumPicArray(tmpAlbumIndex)(tmpAlbumTempDataPicNo)
                    ' RowIndex and ColIndex are zero-based while Cells is one-based, hence the +1.
                    ' MergeArea turns a merged block into a single frame in points.
                    tmpPastRange = xlRange(tmpExcelSavePicInfo.RowIndex + 1, tmpExcelSavePicInfo.ColIndex + 1)
                    tmpPastArea = tmpPastRange.MergeArea
                    tmpShapeX = tmpPastArea.Left
                    tmpShapeY = tmpPastArea.Top
                    tmpShapeW = tmpPastArea.Width
                    tmpShapeH = tmpPastArea.Height
                    ' The frame's width/height ratio divided by the album ratio. For example, a
                    ' 200 x 150 frame gives 1.333, and with tmpPicHiritsu 1.333 the result is 1.0.
                    tmpYokoHiritsu = tmpShapeW / tmpShapeH
                    tmpHiritsu = tmpYokoHiritsu / tmpPicHiritsu

                    tmpPastRange.Activate()
                    MRComObject(xlRange, False)

                    Try
                        Clipboard.Clear()
                        ' With no temporary folder, all held references are released and False is
                        ' returned. The list is not cleared and no logos are added.
                        tmpExcelSaveFolder = MakeExcelSaveTempFolder()
                        If tmpExcelSaveFolder = String.Empty Then
                            MRComObject(tmpPastRange, False)
                            MRComObject(tmpPastArea, False)
                            MRComObject(xlShapes, False)
                            MRComObject(xlSheetSelection, False)
                            MRComObject(xlWorksheet, False)
                            MRComObject(xlSheets, False)
                            MakeBitmapAndPasteAsJpeg = False
                            Exit Function
                        End If

                        ' The same file name is used for every entry.
                        tmpExcelSaveJpgFileName = tmpExcelSaveFolder & "tempzalrazo.jpg"
                        Dim tmpExcelRowFactorX, tmpExcelRowFactorY As Single
                        ' The frame size is divided by these factors to get the size asked of
                        ' SaveExcelSaveBitmap. The returned tmpPicWidth and tmpPicHeight are
                        ' multiplied by them to get back to points.
                        tmpExcelRowFactorX = CPixelToMillX / cExcelObjectDraw.ExcelRowFactor
                        tmpExcelRowFactorY = CPixelToMillY / cExcelObjectDraw.ExcelRowFactor

                        SaveExcelSaveBitmap(tmpFileName, tmpExcelSaveJpgFileName, tmpPicWidth, tmpPicHeight, tmpExcelSavePicInfo, tmpExcelSaveDpi, tmpHiritsu, tmpShapeW / tmpExcelRowFactorX, tmpShapeH / tmpExcelRowFactorY)
                        '写真のスタート位置を算出
                        GetPicRectSingle(tmpPicX, tmpPicShapeW, tmpPicY, tmpPicShapeH, tmpPicWidth * tmpExcelRowFactorX, tmpPicHeight * tmpExcelRowFactorY, tmpShapeH, tmpShapeW)
                        ' When both offsets are positive, the size is recomputed from the source
                        ' file against the album's group picture size and centred. For example, an
                        ' 800 x 600 source with tmpSize.Width 1000 gives 0.8. In a 200 x 150 frame
                        ' that is 160 x 120, with offsets 20 and 15.
                        If tmpPicX > 0 And tmpPicY > 0 Then
                            tmpAlbumTabPageNum = cAlbumMultiShow.GetAlbumPicPageNum(tmpExcelSavePicInfo.GroupIndex, tmpExcelSavePicInfo.PicNum)
                            Dim tmpAlbumPaperSize, tmpAlbumTY As Integer
                            tmpAlbumPaperSize = cAlbumMultiShow.GetAlbumFlagPaperSize(tmpExcelSavePicInfo.GroupIndex)
                            tmpAlbumTY = cAlbumMultiShow.GetAlbumFlagTY(tmpExcelSavePicInfo.GroupIndex, tmpAlbumTabPageNum)
                            ' With the page-folder or roll flag set, paper size 1 is looked up as
                            ' 0.
                            If cPrinterSetting.m_FlagPageFolder Or cPrinterSetting.m_FlagPageRoll Then
                                'ジャンボロール対応
                                If tmpAlbumPaperSize = 1 Then
                                    tmpAlbumPaperSize = 0
                                End If
                            End If
                            Dim tmpSize As SizeF
                            cAlbumObjectDraw.GetAlbumPictureSizeForEachGroup(tmpExcelSavePicInfo.GroupIndex, tmpAlbumTabPageNum, tmpSize, tmpAlbumPaperSize, tmpAlbumTY, True)

                            Dim tmpPictureWidth, tmpPictureHeight As Integer
                            cDrawPicture.GetPicSizeEx(tmpFileName, tmpPictureWidth, tmpPictureHeight)
                            tmpHoseiHiritsu = tmpPictureWidth / tmpSize.Width       '補正後サイズと描画後のサイズとの比率

                            tmpPicShapeW = tmpShapeW * tmpHoseiHiritsu
                            tmpPicShapeH = tmpPicShapeW * tmpPictureHeight / tmpPictureWidth
                            tmpPicX = (tmpShapeW - tmpPicShapeW) / 2
                            tmpPicY = (tmpShapeH - tmpPicShapeH) / 2

                        End If

                        ' A stretch flag overrides every size computed above so the picture fills
                        ' the whole frame. It is applied only when the picture number is within
                        ' tempAlbumPicInfo.
                        If cDrawPicture.GetUbound(cAlbumMultiShow.tempAlbumPicInfo(tmpAlbumIndex), 0) >= tmpAlbumTempDataPicNo Then
                            With cAlbumMultiShow.tempAlbumPicInfo(tmpAlbumIndex)(tmpAlbumTempDataPicNo)
                                If .FlagPicStretch = True Then
                                    tmpPicX = 0
                                    tmpPicY = 0
                                    tmpPicShapeW = tmpShapeW
                                    tmpPicShapeH = tmpShapeH
                                End If
                            End With
                        End If

                        ' Final adjustment by the picture's size rate and horizontal and vertical
                        ' alignment; the offsets and sizes are passed in and used afterwards.
                        cPicSizeRate.GetPicSizeRateLocation(tmpPicX, tmpPicY, tmpPicShapeW, tmpPicShapeH, tmpShapeW, tmpShapeH, cAlbumMultiShow.tempAlbumPicSizeRates(tmpAlbumIndex)(tmpAlbumTempDataPicNo), cAlbumMultiShow.tempAlbumPicAlignH(tmpAlbumIndex)(tmpAlbumTempDataPicNo), cAlbumMultiShow.tempAlbumPicAlignV(tmpAlbumIndex)(tmpAlbumTempDataPicNo))

                        ' The JPEG is embedded (not linked) at the frame's top-left.
                        xlBufPictures = xlShapes.AddPicture(tmpExcelSaveJpgFileName, Office.MsoTriState.msoFalse, Office.MsoTriState.msoTrue, tmpShapeX, tmpShapeY, tmpRateFactor, tmpRateFactor)
                        If xlBufPictures Is Nothing Then
                            emExcelSavePasteErrorPicNum = emExcelSavePasteErrorPicNum + 1
                            GoTo NextPic
                        End If

                        ' Selecting the shape and taking Selection.ShapeRange gives the range that
                        ' is resized below.
                        xlBufPictures.Select()
                        xlSelection = xlApp.Selection
                        xlShapeRange = xlSelection.ShapeRange
                    Catch
                        emExcelSavePasteErrorPicNum = emExcelSavePasteErrorPicNum + 1
                        GoTo NextPic
                    End Try


                    ' JPEG re-paste: the picture count is recorded, the inserted shape is copied,
                    ' and PasteSpecial is tried up to 10 times. If the count grew and the new
                    ' selection is larger than the minimum on both sides, the inserted shape is
                    ' deleted and the pasted one is laid out instead. Otherwise the pasted object
                    ' is deleted and the inserted shape is kept.
                    If m_FlagExcelSaveAsJPEG = True Then
                        Clipboard.Clear()
                        ' Clears Excel's copy mode before the new copy.
                        xlApp.CutCopyMode = False
                        xlBufPicture = xlSheetSelection.Pictures
                        KosuLimit = xlBufPicture.Count
                        MRComObject(xlBufPicture, False)
                        xlSelection.Copy()
                        tmpCount = 0
' tmpCount counts failed attempts; retries stop after the tenth failure, and the count check below
' still runs.
RetryPaste:
                        Try
                            xlSheetSelection.PasteSpecial(Format:="図 (JPEG)", Link:=False, DisplayAsIcon:=False)
                        Catch
                            tmpCount = tmpCount + 1
                            If tmpCount < 10 Then
                                GoTo RetryPaste
                            End If
                        End Try
                        xlBufPicture = xlSheetSelection.Pictures
                        If xlBufPicture.Count > KosuLimit Then
                            xlObject = xlApp.Selection
                            ' Only a COM object selection is measured; anything else is deleted
                            ' directly.
                            If VarType(xlObject) = VariantType.Object Then
                                If xlObject.Width > tmpPasteMinSize And xlObject.Height > tmpPasteMinSize Then
                                    Try
                                        xlSelection.Delete()
                                    Catch
                                    End Try
                                    MRComObject(xlSelection, False)
                                    xlSelection = xlApp.Selection
                                    xlShapeRange = xlSelection.ShapeRange
                                    MRComObject(xlObject, False)
                                    MRComObject(xlBufPicture, False)
                                    ' Skips the reselection below, because xlShapeRange already
                                    ' points at the pasted picture.
                                    GoTo NextPic0
                                End If
                                xlObject.Delete()
                            Else
                                xlObject.Delete()
                            End If
                            MRComObject(xlObject, False)
                        End If
                        MRComObject(xlBufPicture, False)
                    End If

                    ' Reselects the AddPicture shape, because the paste attempt changed the
                    ' selection.
                    xlBufPictures.Select()
                    xlSelection = xlApp.Selection
                    xlShapeRange = xlSelection.ShapeRange
NextPic0:
                    ' The aspect lock is turned off so width and height can be set independently,
                    ' then restored. The shape is sent to the back so other shapes on the sheet
                    ' stay above it.
                    With xlShapeRange
                        .LockAspectRatio = Office.MsoTriState.msoFalse
                        .Width = tmpPicShapeW
                        .Height = tmpPicShapeH
                        .Left = tmpShapeX + tmpPicX
                        .Top = tmpShapeY + tmpPicY
                        .LockAspectRatio = Office.MsoTriState.msoTrue
                        .Zorder(Office.MsoZOrderCmd.msoSendToBack)
                        .Visible = Office.MsoTriState.msoTrue
                    End With
                    ' The crop values scale inversely with the picture's share of the frame width.
                    ' At 0.8 the right, top and bottom crops are 1.136 / 0.8 = 1.42, and the left
                    ' crop is 0.8 / 0.8 * 2.84 = 2.84.
                    If FlagOuterLine(tmpExcelSavePicInfo.SheetNum) = True Then
                        '余白線を追加する
                        Dim tmpLineOriginalRate As Single = 1.136
                        Dim tmpPicNowRate As Single = tmpPicShapeW / tmpShapeW
                        '枠のサイズ補正
                        tmpLineOriginalRate = tmpLineOriginalRate / tmpPicNowRate
                        xlBufPictureFormat = xlShapeRange.PictureFormat
                        With xlBufPictureFormat
                            .CropLeft = 0.8 / tmpPicNowRate * 2.84
                            .CropRight = tmpLineOriginalRate
                            .CropTop = tmpLineOriginalRate
                            .CropBottom = tmpLineOriginalRate
                        End With
                        MRComObject(xlBufPictureFormat, False)
                    End If
NextPic:
                    MRComObject(xlSelection, False)
                    MRComObject(xlShapeRange, False)
                    MRComObject(xlSelectionCount, False)
                    MRComObject(xlBitMap, False)
                    MRComObject(xlBufRange, False)
                    MRComObject(xlBufShape, False)
                    MRComObject(tmpPastRange, False)
                    MRComObject(tmpPastArea, False)
                    MRComObject(xlBufPictures, False)
                    MRComObject(xlPictures, False)

                    ' ProgressBar2 moves through half its range, starting at the
                    ' emPicPasteStartRate fraction. For example, with Maximum 1000, rate 0.4 and 5
                    ' of 10 pictures done, the value is 400 + 250 = 650.
                    With frmProgressBar
                        Dim tmpMax As Integer = .ProgressBar1.Maximum
                        ProgressBarInc(.ProgressBar1)
                        tmpPictureCount = tmpPictureCount + 1

                        .Label1.Text = tmpPictureCount & "/" & tmpTotalKosu

                        Dim tmpPaste As Integer = .ProgressBar2.Maximum * emPicPasteStartRate + (.ProgressBar2.Maximum * 0.5F * tmpPictureCount / tmpTotalKosu)
                        SetProgressBar2Value(tmpPaste)
                    End With
                    ' UI messages are pumped before m_FlagBreak is checked. When it is set,
                    ' sheet-level references are released and False is returned before the list is
                    ' cleared or logos are added.
                    Application.DoEvents()
                    If m_FlagBreak = True Then
                        MRComObject(xlShapes, False)
                        MRComObject(xlSheetSelection, False)
                        MRComObject(xlWorksheet, False)
                        MRComObject(xlSheets, False)
                        MakeBitmapAndPasteAsJpeg = False
                        Exit Function
                    End If
                Else
                    MRComObject(xlRange, False)
                End If
NextNext:
            Next tmpKosu

            ' Sheet-level references are held across the whole loop and released only here.
            MRComObject(xlShapes, False)
            MRComObject(xlSheetSelection, False)
            MRComObject(xlWorksheet, False)
            MRComObject(xlSheets, False)

            Clipboard.Clear()
            ' Clearing the list keeps a later call from pasting the same entries again. The folder
            ' deleted is the last one created in the loop, or an empty path when no entry reached
            ' that step.
            m_ExcelSavePicInfoArrayList.Clear()
            DeleteExcelSaveTempFolder(tmpExcelSaveFolder)
        Catch ex As Exception
            MRComObject(xlShapes, False)
            MRComObject(xlSheetSelection, False)
            MRComObject(xlWorksheet, False)
            MRComObject(xlSheets, False)
            MessageBox.Show(ex.Message, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Dim tmpHeaderLogoCount, tmpFooterLogoCount As Integer

        ' GetUboundArrayList gives the upper bound, so >= 0 means the list has entries.
        tmpHeaderLogoCount = GetUboundArrayList(m_ExcelSaveHeaderLogoInfoArrayList)
        tmpFooterLogoCount = GetUboundArrayList(m_ExcelSaveFooterLogoInfoArrayList)

        ' Header logos run before footer logos. A header failure clears only the header list and
        ' returns False, leaving the footer list untouched.
        If tmpHeaderLogoCount >= 0 Then
            If MakeLogo(xlApp, xlBook, EnumPHFTC.mm_TextHeader) = False Then
                m_ExcelSaveHeaderLogoInfoArrayList.Clear()
                Return False
            End If

            m_ExcelSaveHeaderLogoInfoArrayList.Clear()
        End If

        If tmpFooterLogoCount >= 0 Then
            If MakeLogo(xlApp, xlBook, EnumPHFTC.mm_TextFooter) = False Then
                m_ExcelSaveFooterLogoInfoArrayList.Clear()
                Return False
            End If

            m_ExcelSaveFooterLogoInfoArrayList.Clear()
        End If

        ' Reached only after any queued header and footer logos were added without a False result.
        MakeBitmapAndPasteAsJpeg = True
        Exit Function
    End Function

End Module
