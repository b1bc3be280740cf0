' Places header or footer logo images onto an Excel workbook through COM interop, and works out
' the start rows and columns for titles and comments in the sheet layout. MakeLogo reads placement
' records from the module's header or footer logo list and switches sheets when a record asks for
' a new one. It inserts the image file for the first logo on each sheet and pastes clipboard
' copies for the later ones, updating the shared progress form as it goes. SetStartRowCol and
' SetStartTitleRowCol are offset tables keyed by layout style, header and title flags, and the
' sheet's top and left margins. SetMamezuObjectArrayList fills a module-level array with each
' sheet's picture shapes, and ReleaseMamezuObjectArrayList must later release and clear them.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Diagnostics.Process
Imports System.Drawing.Printing
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop
Imports System.Data.OleDb

Partial Module cPrintPreviewEx

    ''' <summary>
    ''' Returns False only when m_FlagBreak is found set during the loop. A missing logo file
    ''' returns True at once, and an exception is shown in a message box and also returns True.
    ''' References taken for each logo are released at ReleaseObj, and the sheet-level references
    ''' are released on every exit path.
    ''' </summary>
    Private Function MakeLogo(ByVal xlApp As Excel.Application, _
                            ByVal xlBook As Excel.Workbook, _
                            ByVal tmpPHFTC As EnumPHFTC) As Boolean
        Dim xlSheets As Excel.Sheets = Nothing
        Dim xlSheet As Excel.Worksheet = Nothing
        Dim xlShapes As Excel.Shapes = Nothing
        Dim xlSelection As Object = Nothing
        Dim xlAppSelection As Object = Nothing
        Dim xlShapeRnage As Object = Nothing
        Dim Obj As Object = Nothing
        Dim xlRange As Excel.Range = Nothing
        Dim xlCell As Excel.Range = Nothing
        Dim xlCells As Excel.Range = Nothing
        Dim j As Integer
        Dim k As Integer = 0
        ' True while a logo from the current sheet is on the clipboard. It is reset whenever the
        ' sheet changes or a paste fails, so the next logo goes back through AddPicture.
        Dim tmpCutCopyMode As Boolean = False

        Try

            Dim tmpFilePath As String = cAlbum1.GetHeaderFooterLogoFilePath(tmpPHFTC)
            ' With no logo file there is nothing to place, and that counts as success.
            If Not My.Computer.FileSystem.FileExists(tmpFilePath) Then Return True

            Dim tmpLogoWidth As Integer    '元ロゴの幅(pixel)
            Dim tmpLogoHeight As Integer   '元ロゴの高さ(pixel)
            ' The pixel size is used only for the aspect ratio. The on-sheet height comes from the
            ' album settings.
            cDrawPicture.GetPicSizeEx(tmpFilePath, tmpLogoWidth, tmpLogoHeight)

            Dim MakeSuuAll As Integer
            If tmpPHFTC = EnumPHFTC.mm_TextHeader Then
                SetExcelSaveText(EnumExcelSaveStageKind.MM_HeaderLogoPaste, "")
                ' The count is the list's upper bound plus one. Each record carries a sheet
                ' number, a cell row and column, and the group and page used to look up height and
                ' alignment.
                MakeSuuAll = cDrawPicture.GetUboundArrayList(m_ExcelSaveHeaderLogoInfoArrayList) + 1
            Else
                SetExcelSaveText(EnumExcelSaveStageKind.MM_FooterLogoPaste, "")
                MakeSuuAll = cDrawPicture.GetUboundArrayList(m_ExcelSaveFooterLogoInfoArrayList) + 1
            End If

            With frmProgressBar
                .Label1.Text = "1/" & CStr(MakeSuuAll)
                .lblUnit.Text = "枚数"
                .ProgressBar1.Maximum = MakeSuuAll
                .ProgressBar1.Value = 0
                .ProgressBar1.Refresh()
                .Refresh()
            End With

            Dim emExcSaveLogoInfo As ExcelSaveLogoInfo

            ' The first record selects the starting sheet before the loop, so the check inside the
            ' loop fires only when a later record moves to another sheet.
            If tmpPHFTC = EnumPHFTC.mm_TextHeader Then
                emExcSaveLogoInfo = m_ExcelSaveHeaderLogoInfoArrayList.Item(0)
            Else
                emExcSaveLogoInfo = m_ExcelSaveFooterLogoInfoArrayList.Item(0)
            End If
            Dim nTmpSheetNum As Integer = emExcSaveLogoInfo.SheetNum
            xlSheets = xlBook.Sheets
            xlSheet = xlSheets(nTmpSheetNum)
            xlSheet.Activate()
            xlSelection = xlBook.ActiveSheet
            xlShapes = xlSelection.Shapes
            For j = 0 To MakeSuuAll - 1

                If tmpPHFTC = EnumPHFTC.mm_TextHeader Then
                    emExcSaveLogoInfo = m_ExcelSaveHeaderLogoInfoArrayList.Item(j)
                Else
                    emExcSaveLogoInfo = m_ExcelSaveFooterLogoInfoArrayList.Item(j)
                End If
                ' On a sheet change, the old sheet's references are released before being
                ' replaced. CutCopyMode is cleared because the clipboard still holds a picture
                ' copied on the previous sheet.
                If nTmpSheetNum <> emExcSaveLogoInfo.SheetNum Then
                    cPrintAttr.MRComObject(xlShapes)
                    cPrintAttr.MRComObject(xlSelection)
                    cPrintAttr.MRComObject(xlSheet)
                    xlSheet = xlSheets(emExcSaveLogoInfo.SheetNum)
                    xlSheet.Activate()
                    xlSelection = xlBook.ActiveSheet
                    xlShapes = xlSelection.Shapes
                    nTmpSheetNum = emExcSaveLogoInfo.SheetNum
                    xlApp.CutCopyMode = False
                    tmpCutCopyMode = False
                End If

                xlCells = xlSheet.Cells
                ' Record indices are zero-based and Excel Cells is one-based. MergeArea gives the
                ' bounds of the whole merged block, so alignment uses the merged size rather than
                ' the single cell's size.
                xlCell = xlCells(emExcSaveLogoInfo.RowIndex + 1, emExcSaveLogoInfo.ColIndex + 1)
                xlRange = xlCell.MergeArea
                Dim sLeft1 As Single = xlRange.Left
                Dim sTop1 As Single = xlRange.Top
                Dim sWidth1 As Single = xlRange.Width
                Dim sHeight1 As Single = xlRange.Height
                ' The cell is activated so that Paste on the paste path lands on this sheet
                ' position. xlCells is no longer needed after this, but xlCell and xlRange are
                ' kept until ReleaseObj.
                xlCell.Activate()
                cPrintAttr.MRComObject(xlCells)

                Dim AddTate1 As Single
                If tmpPHFTC = EnumPHFTC.mm_TextHeader Then
                    '1136 ヘッダーロゴのrcに未設定の場合に縦幅が0になる場合があるため、追加
                    AddTate1 = cAlbumMultiShow.GetAlbumHeaderLogoHeight(emExcSaveLogoInfo.GroupIndex, emExcSaveLogoInfo.PageNum)
                Else
                    'フッタロゴの時はAlbumFooterLogoHeightプロパティから取得するように修正
                    AddTate1 = cAlbumMultiShow.GetAlbumFooterLogoHeight(emExcSaveLogoInfo.GroupIndex, emExcSaveLogoInfo.PageNum)
                End If
                ' Converts the stored logo height into sheet units by dividing by ExcelRowFactor.
                AddTate1 /= cExcelObjectDraw.ExcelRowFactor
                '貼り付けサイズ固定に(数値変換)
                Dim dRate As Single = AddTate1 / tmpLogoHeight
                ' Width follows the image's aspect ratio. For example, a 200 by 100 pixel logo
                ' with AddTate1 of 30 gives dRate 0.3, dWidth 60 and dHeight 30.
                Dim dWidth As Single = tmpLogoWidth * dRate ' シート上の幅
                Dim dHeight As Single = AddTate1 ' シート上の高さ
                Dim TmpLeft As Single
                Dim TmpTop As Single

                Dim eAlignH As nAlignH
                If tmpPHFTC = EnumPHFTC.mm_TextHeader Then
                    eAlignH = cAlbumMultiShow.GetAlbumHeaderLogoAlignH(emExcSaveLogoInfo.GroupIndex, emExcSaveLogoInfo.PageNum)
                Else
                    eAlignH = cAlbumMultiShow.GetAlbumFooterLogoAlignH(emExcSaveLogoInfo.GroupIndex, emExcSaveLogoInfo.PageNum)
                End If

                Dim eAlignV As nAlignV
                If tmpPHFTC = EnumPHFTC.mm_TextHeader Then
                    eAlignV = cAlbumMultiShow.GetAlbumHeaderLogoAlignV(emExcSaveLogoInfo.GroupIndex, emExcSaveLogoInfo.PageNum)
                Else
                    eAlignV = cAlbumMultiShow.GetAlbumFooterLogoAlignV(emExcSaveLogoInfo.GroupIndex, emExcSaveLogoInfo.PageNum)
                End If

                ' Offsets are relative to the merge area's top-left corner. Left alignment uses 1
                ' while top alignment uses 0, and an alignment value not matched here leaves the
                ' offset at 0. Example: an area 100 wide with dWidth 60 gives 20 for center and 40
                ' for right.
                Select Case eAlignH
                    Case nAlignH.mm_hLeft
                        TmpLeft = 1
                    Case nAlignH.mm_Center
                        TmpLeft = (sWidth1 - dWidth) / 2
                    Case nAlignH.mm_hRight
                        TmpLeft = sWidth1 - dWidth
                End Select

                Select Case eAlignV
                    Case nAlignV.mm_vUp
                        TmpTop = 0
                    Case nAlignV.mm_vCenter
                        TmpTop = (sHeight1 - dHeight) / 2
                    Case nAlignV.mm_vDown
                        TmpTop = sHeight1 - dHeight
                End Select

                ' Once a logo has been copied, later logos on the same sheet are pasted from the
                ' clipboard instead of loading the file again. Pasted copies are resized to this
                ' logo's height, and then Left and Top are set on them.
                If tmpCutCopyMode Then GoTo ShapeRangePaste
PicturePaste:

                Try
                    ' The picture is embedded rather than linked, and it is placed at absolute
                    ' sheet coordinates: the merge area's position plus the alignment offset.
                    Obj = xlShapes.AddPicture(tmpFilePath,  '元画像ファイルのフルパス
                                               Office.MsoTriState.msoFalse,
                                               Office.MsoTriState.msoTrue,
                                               sLeft1 + TmpLeft,  '貼り付ける座標
                                               sTop1 + TmpTop,
                                               dWidth,  '大きさ
                                               dHeight)
                    If Obj Is Nothing Then GoTo ReleaseObj

                    ' Selecting and copying the new picture puts it on the clipboard, so later
                    ' logos on this sheet can be pasted instead of reloading the file. Sending it
                    ' to the back keeps it behind the sheet's other shapes.
                    Obj.Select()
                    xlAppSelection = xlApp.Selection
                    xlShapeRnage = xlAppSelection.ShapeRange

                    xlAppSelection.Copy()
                    tmpCutCopyMode = True


                    'コピー個所の設定(アスペクト比を保持)
                    With xlShapeRnage
                        .LockAspectRatio = Office.MsoTriState.msoTrue
                        .Zorder(Office.MsoZOrderCmd.msoSendToBack)
                        .Visible = Office.MsoTriState.msoTrue
                    End With
                    GoTo ReleaseObj

                Catch ex As Exception
                    ' A failure on one logo is reported and the loop moves on to the next record.
                    MessageBox.Show(ex.Message, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    GoTo ReleaseObj
                End Try

' The picture count is taken before pasting so that a paste which silently adds nothing can be
' detected.
ShapeRangePaste:

                '既にコピーされているもの貼付
                Dim ActivePictureNum As Integer = xlSelection.Pictures.Count
                Try
                    xlSelection.Paste()

                Catch
                    ' If the paste throws, clipboard mode is dropped and this logo is inserted
                    ' from the file instead.
                    xlApp.CutCopyMode = False
                    tmpCutCopyMode = False
                    GoTo PicturePaste
                End Try

                xlAppSelection = xlApp.Selection
                xlShapeRnage = xlAppSelection.ShapeRange
                ' An unchanged picture count is treated the same as a failed paste.
                If xlSelection.Pictures.Count = ActivePictureNum Then
                    xlApp.CutCopyMode = False
                    tmpCutCopyMode = False
                    GoTo PicturePaste
                End If
                ' With the aspect ratio locked, setting Height also rescales the width. The pasted
                ' copy then gets this record's size, because it keeps the ratio of the logo it was
                ' copied from.
                With xlShapeRnage
                    .LockAspectRatio = Office.MsoTriState.msoTrue
                    .Height = dHeight
                    .Left = sLeft1 + TmpLeft
                    .Top = sTop1 + TmpTop
                    .Zorder(Office.MsoZOrderCmd.msoSendToBack)
                    .Visible = Office.MsoTriState.msoTrue
                End With

' Every path for a logo reaches here. Obj is still Nothing on the paste path, because only
' AddPicture sets it.
ReleaseObj:
                cPrintAttr.MRComObject(xlAppSelection)
                cPrintAttr.MRComObject(xlShapeRnage)
                cPrintAttr.MRComObject(xlCell)
                cPrintAttr.MRComObject(xlRange)
                cPrintAttr.MRComObject(Obj)

                With frmProgressBar
                    Call ProgressBarInc(.ProgressBar1)
                    k += 1
                    .Label1.Text = CStr(k) & "/" & CStr(MakeSuuAll)
                End With
                ' DoEvents lets pending UI messages run and the progress form repaint before
                ' m_FlagBreak is checked. A set flag ends the whole run with False.
                Application.DoEvents()
                If m_FlagBreak Then
                    cPrintAttr.MRComObject(xlShapes)
                    cPrintAttr.MRComObject(xlSelection)
                    cPrintAttr.MRComObject(xlSheet)
                    cPrintAttr.MRComObject(xlSheets)
                    Return False
                End If
            Next

            cPrintAttr.MRComObject(xlShapes)
            cPrintAttr.MRComObject(xlSelection)
            cPrintAttr.MRComObject(xlSheet)
            cPrintAttr.MRComObject(xlSheets)
            Return True

        Catch ex As Exception
            cPrintAttr.MRComObject(xlShapes)
            cPrintAttr.MRComObject(xlSelection)
            cPrintAttr.MRComObject(xlSheet)
            cPrintAttr.MRComObject(xlSheets)
            MessageBox.Show(ex.Message, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' The error path returns True, the same as success, after showing the message.
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Sets the comment start cell from the layout style. Only styles 1 to 4 are handled, and any
    ''' other style leaves both ByRef values unchanged. A title adds two rows, and with no header a
    ''' nonzero sTop1 adds one row. Example: style 3, tmpRows 4, header and title, StartCellRow 10
    ''' gives row 21 and column 1 when sLeft1 is 0.
    ''' </summary>
    Public Sub SetStartRowCol(ByVal tmpStyle As Integer, _
                            ByVal tmpFlagHeader As Boolean, _
                            ByVal tmpRows As Integer, _
                            ByVal tmpFlagTitle As Boolean, _
                            ByRef CommentRow As Integer, _
                            ByRef CommentCol As Integer, _
                            ByVal StartCellRow As Integer, ByVal sTop1 As Single, ByVal sLeft1 As Single)
        Select Case tmpStyle
            Case 1, 2 '座標設定
                If tmpFlagHeader Then
                    ' For styles 1 and 2 the comment row with a title is two rows below the title
                    ' row that SetStartTitleRowCol gives. For example, with a header and
                    ' StartCellRow 10 the title is at row 13 and the comment at row 15.
                    If tmpFlagTitle Then CommentRow = 5 + StartCellRow Else CommentRow = 3 + StartCellRow
                Else
                    If sTop1 = 0 Then
                        If tmpFlagTitle Then CommentRow = 3 + StartCellRow Else CommentRow = 1 + StartCellRow
                    Else
                        If tmpFlagTitle Then CommentRow = 4 + StartCellRow Else CommentRow = 2 + StartCellRow
                    End If
                End If

                If sLeft1 = 0 Then
                    CommentCol = 3
                Else
                    CommentCol = 4
                End If
            ' Styles 3 and 4 place the comment below tmpRows rows and use columns 1 and 2 instead
            ' of 3 and 4. For style 4 this stays two rows under the title row whenever a title is
            ' present.
            Case 3, 4
                If tmpFlagHeader Then
                    If tmpFlagTitle Then CommentRow = tmpRows + 7 + StartCellRow Else CommentRow = tmpRows + 5 + StartCellRow
                Else
                    If sTop1 = 0 Then
                        If tmpFlagTitle Then CommentRow = tmpRows + 5 + StartCellRow Else CommentRow = tmpRows + 3 + StartCellRow
                    Else
                        If tmpFlagTitle Then CommentRow = tmpRows + 6 + StartCellRow Else CommentRow = tmpRows + 4 + StartCellRow
                    End If
                End If
                If sLeft1 = 0 Then
                    CommentCol = 1
                Else
                    CommentCol = 2
                End If

        End Select

    End Sub


    ''' <summary>
    ''' Title start cell. Styles 1 to 3 share the same row rule, and style 3 differs only in using
    ''' columns 1 and 2. Style 4 adds tmpRows, and a nonzero sTop1 adds 1 row when there is no header.
    ''' Example: style 4, tmpRows 4, no header, sTop1 = 0, StartCellRow 10 gives row 17.
    ''' </summary>
    Public Sub SetStartTitleRowCol(ByVal tmpStyle As Integer, _
                            ByVal tmpFlagHeader As Boolean, _
                            ByVal tmpRows As Integer, _
                            ByRef TitleRow As Integer, _
                            ByRef TitleCol As Integer, _
                            ByVal StartCellRow As Integer, ByVal sTop1 As Single, ByVal sLeft1 As Single)
        ' Cases 1 and 2 are identical. A style outside 1 to 4 leaves TitleRow and TitleCol as the
        ' caller passed them.
        Select Case tmpStyle
            Case 1
                If tmpFlagHeader Then
                    TitleRow = 3 + StartCellRow
                Else
                    If sTop1 = 0 Then
                        TitleRow = 1 + StartCellRow
                    Else
                        TitleRow = 2 + StartCellRow
                    End If
                End If

                If sLeft1 = 0 Then
                    TitleCol = 3
                Else
                    TitleCol = 4
                End If
            Case 2
                If tmpFlagHeader Then
                    TitleRow = 3 + StartCellRow
                Else
                    If sTop1 = 0 Then
                        TitleRow = 1 + StartCellRow
                    Else
                        TitleRow = 2 + StartCellRow
                    End If
                End If

                If sLeft1 = 0 Then
                    TitleCol = 3
                Else
                    TitleCol = 4
                End If
            Case 3
                If tmpFlagHeader Then
                    TitleRow = 3 + StartCellRow
                Else
                    If sTop1 = 0 Then
                        TitleRow = 1 + StartCellRow
                    Else
                        TitleRow = 2 + StartCellRow
                    End If
                End If

                If sLeft1 = 0 Then
                    TitleCol = 1
                Else
                    TitleCol = 2
                End If
            Case 4
                If tmpFlagHeader Then
                    TitleRow = tmpRows + 5 + StartCellRow
                Else
                    If sTop1 = 0 Then
                        TitleRow = tmpRows + 3 + StartCellRow
                    Else
                        TitleRow = tmpRows + 4 + StartCellRow
                    End If
                End If

                If sLeft1 = 0 Then
                    TitleCol = 1
                Else
                    TitleCol = 2
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Collects every picture-type shape on each sheet into emMamezuObjectArrayList, with one
    ''' ArrayList per sheet. The stored shape references are held until ReleaseMamezuObjectArrayList
    ''' releases them.
    ''' </summary>
    Private Sub SetMamezuObjectArrayList(ByVal xlBook As Excel.Workbook)
        Dim xlShape As Excel.Shape
        Dim xlSheets As Excel.Sheets
        Dim xlSheet As Excel.Worksheet
        Dim xlSelection As Object = Nothing
        Dim xlShapes As Excel.Shapes
        xlSheets = xlBook.Sheets
        ' The array's upper bound equals the sheet count and sheet indices start at 1, so slot 0
        ' is never filled and stays Nothing.
        ReDim emMamezuObjectArrayList(xlSheets.Count)
        For Each xlSheet In xlSheets
            ' Each sheet is selected in turn, so on exit the last sheet is the active one.
            xlSheet.Select()
            xlSelection = xlBook.ActiveSheet
            xlShapes = xlSelection.Shapes
            ' The Nothing check keeps any list already in the slot. Because ReDim has just cleared
            ' the array, in practice it creates one list for each sheet.
            If emMamezuObjectArrayList(xlSheet.Index) Is Nothing Then
                emMamezuObjectArrayList(xlSheet.Index) = New ArrayList
            End If
            For Each xlShape In xlShapes
                If xlShape.Type = Office.MsoShapeType.msoPicture Then
                    emMamezuObjectArrayList(xlSheet.Index).Add(xlShape)
                End If
            Next
            ' The sheet-level references are released for every sheet. The picture shapes added to
            ' the list are not released here.
            cPrintAttr.MRComObject(xlShapes)
            cPrintAttr.MRComObject(xlSelection)
            cPrintAttr.MRComObject(xlSheet)
        Next
        cPrintAttr.MRComObject(xlSheets)
    End Sub
    ''' <summary>
    ''' Releases each shape stored by SetMamezuObjectArrayList, empties each per-sheet list, and
    ''' finally sets the whole array to Nothing, so it must be filled again before any further use.
    ''' </summary>
    Public Sub ReleaseMamezuObjectArrayList()
        Dim xlShape As Excel.Shape
        For i As Integer = 0 To cDrawPicture.GetUbound(emMamezuObjectArrayList, 0)
            For j As Integer = 0 To cDrawPicture.GetUboundArrayList(emMamezuObjectArrayList(i))
                xlShape = emMamezuObjectArrayList(i).Item(j)
                cPrintAttr.MRComObject(xlShape)
            Next
            ' The IsNot Nothing check covers slot 0 and any other slot that never received a list.
            If emMamezuObjectArrayList(i) IsNot Nothing Then
                emMamezuObjectArrayList(i).Clear()
                emMamezuObjectArrayList(i) = Nothing
            End If
        Next
        emMamezuObjectArrayList = Nothing
    End Sub


End Module
