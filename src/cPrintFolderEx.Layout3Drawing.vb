Option Strict Off
Option Explicit On

Imports System.Drawing.Color
Imports System.Drawing.Text
Imports System.Drawing.FontStyle
Imports System.Windows.Forms.DialogResult
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.ControlChars
Imports IxvoRia.cPageAttribute
Imports IxvoRia.cAlbum1
Imports IxvoRia.cPrintPreviewEx

Partial Module cPrintFolderEx

    ''' <summary>
    ''' Draws one sheet of the 袋とじ layout into PrintPreviewForm.XlsxReport1. It loops over
    ''' (tmYoko+1) by (tmTate+1) blocks, and each block holds a header, a Tate by Yoko grid of items
    ''' and a footer. Two cursors walk the cells: emRows1 fills the first and third arguments of
    ''' .Pos, and emRows2 fills the second and fourth. For MM_ExcelSave the pictures are only
    ''' recorded through SetExcelSavePicInfo. For other outputs they are drawn onto the cell canvas.
    ''' When both block counts are zero, the method finishes with Layout3CellAttributeResetFor袋とじ.
    ''' </summary>
    Private Sub Layout3DrawingFor袋とじ(ByVal Index As Integer, ByVal CP As vbReportOutPut, _
                                       ByVal tmTate As Integer, ByVal tmYoko As Integer, ByVal SheetNo As Integer, _
                                       ByVal PageNum As Integer, ByVal TCW As Single, _
                                       ByVal CmH As Single, ByVal TmH As Single, ByVal HFW As Single, _
                                       ByVal PreTotalPageNum As Integer, ByVal tmpTotalPageNum As Integer, _
                                       ByVal tmpTotalSheetNum As Integer, ByVal PreTotalRow As Integer)
        Dim RowAdd, ColAdd As Integer
        Dim tmpCol, tmpRow As Integer
        Dim CRow(1), CCol(1) As Integer
        Dim RT, TT, i, j, k, l, h, Num As Integer
        Dim PicPath As String
        Dim PicScaling As Integer
        Dim TX, TY, TW, TH As Single
        Dim emPicH1 As Single

        Dim emCmH2, emTmH2, emTmRows, emCmRows As Integer
        Dim emRows1, emRows2 As Integer
        Dim emtmpTCW As Single
        ' emCmRows, emCmH2, emPicH1 and emtmpTCW as read here set every cursor step below.
        ' emCmRows plus 2 is the height of a picture, emCmH2 plus 2 is the height of a comment,
        ' and a non-zero emtmpTCW shifts emRows1 by one per block.
        Call GetExcelVar(Index, SheetNo, emCmRows, emTmH2, emTmRows, emPicH1, emtmpTCW, emCmH2) '●新しく作る
        ExCopyPicScaling(emPicW, emPicH, CP)

        ' A non-zero picture style takes its scaling from PicMarginSetting, based on emPicW.
        ' Otherwise both output kinds use 100.
        If GetPicStyle1(PageNum) <> 0 Then
            PicScaling = PicMarginSetting(CP, emPicW)
        Else
            If CP = vbReportOutPut.MM_ExcelSave Then
                PicScaling = 100
            Else
                PicScaling = 100
            End If
        End If


        Dim FlagFooter, FlagHeader, FlagTitle, FlagComment, FlagShowKeisen As Boolean
        Dim FlagTY As Integer
        FlagHeader = GetFlagHeader(PageNum)
        FlagTitle = GetFlagTitle(PageNum)
        FlagComment = GetFlagComment(PageNum)
        FlagFooter = GetFlagFooter(PageNum)
        Dim Tate As Integer = GetTateNum(PageNum)
        Dim Yoko As Integer = GetYokoNum(PageNum)

        FlagShowKeisen = GetKeisenShow(PageNum)

        ' The item count up to the previous page is added to every item index l, so this page's
        ' items continue the numbering instead of restarting at 1.
        Dim TotalKosu As Integer = GetTotalKosu(PageNum - 1)
        FlagTY = GetFlagTY(PageNum)

        ' Num is the number of items in one block. For example, Tate 3 and Yoko 2 give 6, and each
        ' later block's indices start 6 higher.
        Num = Tate * Yoko

        Call SetColPicColTCFor袋とじ(PageNum, CRow, CCol)

        ' Sets the starting cursor offsets. Only an Excel save with m_FlagPageRollExcelSave shifts
        ' them: FlagTY 0 gives RowAdd 1 and ColAdd 1, any other FlagTY gives 0 and 2, and every
        ' other case gives 0 and 1. emRows1 starts from RowAdd and emRows2 from ColAdd.
        If CP = vbReportOutPut.MM_ExcelSave And m_FlagPageRollExcelSave = True Then
            If FlagTY = 0 Then
                RowAdd = 1
                ColAdd = 1
            Else
                RowAdd = 0
                ColAdd = 2
            End If
        Else
            RowAdd = 0
            ColAdd = 1
        End If
        With PrintPreviewForm.XlsxReport1
            ' Adding PreTotalPageNum makes the page number shown continue from the pages already
            ' output.
            Call VBReportPageNumShowFor袋とじ(PrintPreviewForm.XlsxReport1, CP, PageNum + PreTotalPageNum, cPageAttribute.GetFlagTY(PageNum), tmpTotalPageNum, emTmH2, emTmRows)

            emRows2 = ColAdd
            emRows1 = RowAdd
            ' Both loops include their upper bound, so tmYoko = 1 gives two blocks side by side
            ' and tmTate = 1 gives two stacked blocks.
            For h = 0 To tmYoko  '3
                For k = 0 To tmTate  '3
                    ' A header takes two steps of emRows2. Without a header, emRows2 moves only
                    ' when emPicH1 is non-zero. In both cases emRows1 moves one step when emtmpTCW
                    ' is non-zero.
                    If FlagHeader = True Then
                        If HeaderArray(PageNum + h + k) <> String.Empty Then
                            Call DrawHeaderRTFText(ColS(h), RowH(k), PageNum + h + k, HFW, CP)
                        End If
                        Call DrawHeaderOuterLine(CP, PageNum, ColS(h), RowH(k), HFW, GetHeadH(PageNum), Index, tmpTotalSheetNum, PreTotalRow)
                        emRows2 = emRows2 + 2
                        If emtmpTCW <> 0 Then emRows1 = emRows1 + 1
                    Else
                        If emPicH1 <> 0 Then emRows2 = emRows2 + 1
                        If emtmpTCW <> 0 Then emRows1 = emRows1 + 1
                    End If
                    ' Saves the block's starting cursor so each new column or row of items can
                    ' return to it.
                    tmpCol = emRows1
                    tmpRow = emRows2
                    ' When FlagTYArray is True, items run down the columns first. j steps through
                    ' Tate items inside column i, then emRows1 moves on by 2 and emRows2 goes back
                    ' to tmpRow.
                    If FlagTYArray = True Then  '2012.8.15縦配置用追加
                        For i = 0 To Yoko - 1
                            For j = 0 To Tate - 1
                                ' Example: Tate 3, Num 6, TotalKosu 10, h+k = 1, i = 1 and j = 2
                                ' give l = 3+2+1+6+10 = 22.
                                l = i * Tate + j + 1 + (h + k) * Num + TotalKosu
                                If FlagTitle = True Then
                                    If TitleArray(l) <> String.Empty Then
                                        DrawTitleRTFText(emRows1, emRows2, l, PageNum, TCW, TmH, CP)
                                    End If
                                    DrawTitleOuterLine(CP, PageNum, emRows1, emRows2, TCW, TmH)
                                    emRows2 = emRows2 + 2
                                End If
                                PicPath = PicArray(l)
                                ' A cell gets picture handling when it has a path or an
                                ' alpha-blend object. Otherwise DrawYohaku fills it.
                                If PicPath <> String.Empty Or PicIncludeAlphaBlendObject(0, l, CP) = True Then
                                    If CP = vbReportOutPut.MM_ExcelSave Then
                                        ' The row passed is offset by PreTotalRow, so recorded
                                        ' positions continue after the rows written for earlier
                                        ' sheets.
                                        SetExcelSavePicInfo(Index, l, tmpTotalSheetNum, PreTotalRow + emRows2, emRows1, emPicW, emPicH)
                                    Else
                                        ' ExCopyPicDraw and PreviewPicPositioning fill TX, TY, TW
                                        ' and TH. These are scaled by CMillToTwipX and
                                        ' CMillToTwipY into the cell canvas's units. The Nothing
                                        ' check skips the draw when no image was produced.
                                        Call ExCopyPicDraw(TX, TY, TW, TH, emPicW, emPicH, PicScaling, l, CP)
                                        Call PreviewPicPositioning(TX, TY, TW, TH, emPicW, emPicH, l)
                                        If ExCopyPicture IsNot Nothing Then
                                            .Pos(emRows1, emRows2, emRows1, emRows2).Canvas.Draw(ExCopyPicture,
                                                CInt(TX * CMillToTwipX), CInt(TY * CMillToTwipY),
                                                CInt(TW * CMillToTwipX), CInt(TH * CMillToTwipY), True)
                                        End If
                                    End If
                                Else
                                    Call DrawYohaku(emRows1, emRows2, PageNum, l)
                                End If
                                Call DrawPicBoxOuterLine(CP, PageNum, emRows1, emRows2, emPicW, emPicH)
                                'V9
                                Call ExCopyPicTagDraw(TX, TY, TW, TH, emPicW, emPicH, l, CP)
                                ' The tag image is drawn after the picture and its frame in the
                                ' same cell, so it lies on top. This happens for every output kind
                                ' whenever ExCopyPicTag exists.
                                If ExCopyPicTag IsNot Nothing Then
                                    .Pos(emRows1, emRows2, emRows1, emRows2).Canvas.Draw(ExCopyPicTag,
                                        CInt(TX * CMillToTwipX), CInt(TY * CMillToTwipY),
                                        CInt(TW * CMillToTwipX), CInt(TH * CMillToTwipY), True)
                                End If

                                ' RT and TT keep the picture cell for VBReportDrawObject, because
                                ' emRows2 moves past the picture and comment before that call.
                                RT = emRows1
                                TT = emRows2
                                emRows2 = emRows2 + emCmRows + 2
                                If FlagComment = True Then
                                    If IsCommentEmpty(l) = False Then
                                        ' Non-empty comment text is drawn. An empty comment gets
                                        ' only the ruled line, and only outside Excel save when
                                        ' FlagShowKeisen is set. The outer line is drawn in either
                                        ' case.
                                        Call DrawCommentRTFText(emRows1, emRows2, emtmpRows(Index)(SheetNo), l, PageNum, FlagShowKeisen, TCW, CmH, CP)
                                    ElseIf FlagShowKeisen = True And CP <> vbReportOutPut.MM_ExcelSave Then
                                        Call DrawLine(PageNum, l, emRows1, emRows2, CmH, TCW) '横罫線描画
                                    End If
                                    Call DrawCommentOuterLine(CP, PageNum, l, emRows1, emRows2, TCW, CmH, emtmpRows(Index)(SheetNo))
                                    emRows2 = emRows2 + emCmH2 + 2
                                End If

                                If CP <> vbReportOutPut.MM_ExcelSave Then
                                    VBReportDrawObject(0, RT, TT, l, 0, 0)
                                End If
                            Next j
                            emRows1 = emRows1 + 2
                            emRows2 = tmpRow
                        Next i
                    Else
                        ' Otherwise items run across the rows first. Each item moves emRows1 by 2,
                        ' and emRows2 is rewound to the item's top so the next item sits beside
                        ' it. For example, Yoko 3 with i = 1 and j = 0 gives a base index of 4.
                        For i = 0 To Tate - 1
                            For j = 0 To Yoko - 1
                                l = i * Yoko + j + 1 + (h + k) * Num + TotalKosu
                                If FlagTitle = True Then
                                    If TitleArray(l) <> String.Empty Then
                                        DrawTitleRTFText(emRows1, emRows2, l, PageNum, TCW, TmH, CP)
                                    End If
                                    DrawTitleOuterLine(CP, PageNum, emRows1, emRows2, TCW, TmH)
                                    emRows2 = emRows2 + 2
                                End If
                                PicPath = PicArray(l)
                                If PicPath <> String.Empty Or PicIncludeAlphaBlendObject(0, l, CP) = True Then
                                    If CP = vbReportOutPut.MM_ExcelSave Then
                                        SetExcelSavePicInfo(Index, l, tmpTotalSheetNum, PreTotalRow + emRows2, emRows1, emPicW, emPicH)
                                    Else
                                        Call ExCopyPicDraw(TX, TY, TW, TH, emPicW, emPicH, PicScaling, l, CP)
                                        Call PreviewPicPositioning(TX, TY, TW, TH, emPicW, emPicH, l)
                                        If ExCopyPicture IsNot Nothing Then
                                            .Pos(emRows1, emRows2, emRows1, emRows2).Canvas.Draw(ExCopyPicture,
                                                CInt(TX * CMillToTwipX), CInt(TY * CMillToTwipY),
                                                CInt(TW * CMillToTwipX), CInt(TH * CMillToTwipY), True)
                                        End If
                                    End If
                                Else
                                    Call DrawYohaku(emRows1, emRows2, PageNum, l)
                                End If
                                Call DrawPicBoxOuterLine(CP, PageNum, emRows1, emRows2, emPicW, emPicH)
                                'V9
                                Call ExCopyPicTagDraw(TX, TY, TW, TH, emPicW, emPicH, l, CP)
                                If ExCopyPicTag IsNot Nothing Then
                                    .Pos(emRows1, emRows2, emRows1, emRows2).Canvas.Draw(ExCopyPicTag,
                                        CInt(TX * CMillToTwipX), CInt(TY * CMillToTwipY),
                                        CInt(TW * CMillToTwipX), CInt(TH * CMillToTwipY), True)
                                End If

                                RT = emRows1
                                TT = emRows2
                                ' In this branch the comment does not move emRows2, so the rewind
                                ' at the end of the item subtracts only the title and picture
                                ' rows.
                                emRows2 = emRows2 + emCmRows + 2
                                If FlagComment = True Then
                                    If IsCommentEmpty(l) = False Then
                                        Call DrawCommentRTFText(emRows1, emRows2, emtmpRows(Index)(SheetNo), l, PageNum, FlagShowKeisen, TCW, CmH, CP)
                                    ElseIf FlagShowKeisen = True And CP <> vbReportOutPut.MM_ExcelSave Then
                                        Call DrawLine(PageNum, l, emRows1, emRows2, CmH, TCW) '横罫線描画
                                    End If
                                    Call DrawCommentOuterLine(CP, PageNum, l, emRows1, emRows2, TCW, CmH, emtmpRows(Index)(SheetNo))
                                End If
                                emRows1 = emRows1 + 2

                                If FlagTitle = True Then
                                    ' Trace with a title: the cursor starts at r, the title makes
                                    ' it r+2, and the picture makes it r+emCmRows+4. Subtracting
                                    ' emCmRows+4 returns it to r.
                                    emRows2 = emRows2 - (emCmRows + 4)
                                Else
                                    emRows2 = emRows2 - (emCmRows + 2)
                                End If
                                If CP <> vbReportOutPut.MM_ExcelSave Then
                                    VBReportDrawObject(0, RT, TT, l, 0, 0)
                                End If
                            Next j
                            ' After a full row of items, emRows1 returns to the block start.
                            ' emRows2 moves past the title (2), the picture (emCmRows+2) and the
                            ' comment (emCmH2+2) where present. For example, with a title and a
                            ' comment it moves emCmH2+emCmRows+6.
                            emRows1 = tmpCol
                            If FlagTitle = True Then
                                If FlagComment = True Then
                                    emRows2 = emRows2 + emCmH2 + (emCmRows + 6)
                                Else
                                    emRows2 = emRows2 + (emCmRows + 4)
                                End If
                            Else
                                If FlagComment = True Then
                                    emRows2 = emRows2 + emCmH2 + (emCmRows + 4)
                                Else
                                    emRows2 = emRows2 + (emCmRows + 2)
                                End If
                            End If
                        Next i
                    End If
                    ' Header and footer text is indexed by PageNum+h+k, and the footer is placed
                    ' from ColS(h) and rowF(k).
                    If FlagFooter = True Then
                        If FooterArray(PageNum + h + k) <> String.Empty Then
                            Call DrawFooterRTFText(ColS(h), rowF(k), PageNum + h + k, HFW, CP)
                        End If
                        Call DrawFooterOuterLine(CP, PageNum, ColS(h), rowF(k), HFW, GetFootH(PageNum), Index, tmpTotalSheetNum, PreTotalRow)
                    End If
                    ' When two blocks are stacked, emRows2 jumps below rowF(0) for the second
                    ' block after the first. It moves by 5 for preview or non-roll output and by 3
                    ' for an Excel save with page roll, and emRows1 goes back to RowAdd. In all
                    ' other cases emRows2 returns to ColAdd.
                    If k = 0 And tmTate = 1 Then
                        emRows1 = RowAdd
                        emRows2 = rowF(k)
                        If CP <> vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                            emRows2 = emRows2 + 5
                        Else
                            emRows2 = emRows2 + 3
                        End If
                    Else
                        emRows2 = ColAdd
                    End If
                Next k
                ' When two blocks sit side by side, emRows1 jumps past ColE(0) for the right-hand
                ' block. It adds one when emtmpTCW is non-zero, then 3 or 1 by the same output
                ' rule as the vertical jump.
                If h = 0 And tmYoko = 1 Then
                    If emtmpTCW <> 0 Then
                        emRows1 = ColE(h) + 1
                    Else
                        emRows1 = ColE(h)
                    End If
                    If CP <> vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                        emRows1 = emRows1 + 3
                    Else
                        emRows1 = emRows1 + 1
                    End If
                End If
            Next h
        End With
        ' ColAdd is passed as StartCellRow and RowAdd as StartCellCol. This matches the starting
        ' values given to emRows2 and emRows1 above.
        If tmTate = 0 And tmYoko = 0 Then
            Call Layout3CellAttributeResetFor袋とじ(Index, CP, SheetNo, PageNum, ColAdd, RowAdd)
        End If

    End Sub
    ''' <summary>
    ''' Walks the same cell cursor as the drawing method, driven by the module-level mTate and
    ''' mYoko. It clears the header, footer, title, picture and comment ranges of every block where
    ''' h or k is 1, so only the first block keeps its cell content. Items are always walked down
    ''' the columns: i over Yoko, j over Tate.
    ''' </summary>
    Private Sub Layout3CellAttributeResetFor袋とじ(ByVal Index As Integer, ByVal CP As vbReportOutPut,
                                                   ByVal SheetNo As Integer, ByVal PageNum As Integer,
                                                   ByVal StartCellRow As Integer, ByVal StartCellCol As Integer)
        Dim CRow(1), CCol(1) As Integer
        Dim FlagFooter, FlagHeader, FlagTitle, FlagComment As Boolean
        Dim Tate As Integer = GetTateNum(PageNum)
        Dim Yoko As Integer = GetYokoNum(PageNum)
        FlagHeader = GetFlagHeader(PageNum)
        FlagTitle = GetFlagTitle(PageNum)
        FlagComment = GetFlagComment(PageNum)
        FlagFooter = GetFlagFooter(PageNum)

        Dim h, k, i, j, RT As Integer
        Dim emPicH1, emtmpTCW As Single
        Dim emCmRows, emRows1, emRows2, emCmH2 As Integer
        Call GetExcelVar(Index, SheetNo, emCmRows, emPicH1, emtmpTCW, emCmH2)   '2012.1.13

        Call SetColPicColTCFor袋とじ(PageNum, CRow, CCol)
        With PrintPreviewForm.XlsxReport1
            ' Header and footer ranges span ColS(k) to ColE(k) on rows RowH(h) and rowF(h). Block
            ' (0,0) is left untouched.
            For h = 0 To mTate
                For k = 0 To mYoko
                    If h = 1 Or k = 1 Then
                        If FlagHeader = True Then .Pos(ColS(k), RowH(h), ColE(k), RowH(h)).Clear()

                        If FlagFooter = True Then .Pos(ColS(k), rowF(h), ColE(k), rowF(h)).Clear()
                    End If
                Next
            Next
            emRows2 = StartCellRow
            emRows1 = StartCellCol
            For k = 0 To mYoko
                For h = 0 To mTate
                    ' Repeats the header and no-header cursor steps of the drawing method, so the
                    ' ranges cleared line up with the cells that were drawn.
                    If FlagHeader = True Then
                        If emtmpTCW = 0 Then    'タイトルがない時
                            emRows2 = emRows2 + 2
                            emRows1 = emRows1
                        Else
                            emRows2 = emRows2 + 2
                            emRows1 = emRows1 + 1
                        End If
                    Else
                        If emPicH1 = 0 Then    'ヘッダー写真がない時
                            emRows2 = emRows2
                        Else
                            emRows2 = emRows2 + 1
                        End If
                        If emtmpTCW = 0 Then    'Contentsがない時
                            emRows1 = emRows1
                        Else
                            emRows1 = emRows1 + 1
                        End If
                    End If

                    ' RT keeps the block's top row so each column of items starts from it again.
                    RT = emRows2
                    For i = 0 To Yoko - 1
                        For j = 0 To Tate - 1
                            If FlagTitle = True Then
                                If h = 1 Or k = 1 Then
                                    ' With a title, the picture range starts two rows below the
                                    ' title cell and runs emCmRows rows further. The title cell
                                    ' itself is cleared separately.
                                    .Pos(emRows1, emRows2 + 2, emRows1, emRows2 + emCmRows + 2).Clear()
                                    .Pos(emRows1, emRows2, emRows1, emRows2).Clear()
                                End If
                                If FlagComment = True Then
                                    ' The cursor moves the same totals as in drawing: title and
                                    ' picture take emCmRows+4, then the comment takes emCmH2+2.
                                    emRows2 = emRows2 + emCmRows + 4
                                    If h = 1 Or k = 1 Then
                                        .Pos(emRows1, emRows2, emRows1, emRows2 + emCmH2).Clear()
                                    End If
                                    emRows2 = emRows2 + emCmH2 + 2
                                Else
                                    emRows2 = emRows2 + emCmRows + 4
                                End If
                            Else
                                ' Without a title, the picture range starts at the cursor, and the
                                ' step past it is emCmRows+2.
                                If h = 1 Or k = 1 Then
                                    .Pos(emRows1, emRows2, emRows1, emRows2 + emCmRows).Clear()
                                End If
                                If FlagComment = True Then
                                    emRows2 = emRows2 + emCmRows + 2
                                    If h = 1 Or k = 1 Then
                                        .Pos(emRows1, emRows2, emRows1, emRows2 + emCmH2).Clear()
                                    End If
                                    emRows2 = emRows2 + emCmH2 + 2
                                Else
                                    emRows2 = emRows2 + emCmRows + 2
                                End If
                            End If
                        Next
                        emRows1 = emRows1 + 2
                        emRows2 = RT
                    Next
                    ' Uses the same jump below rowF(0), with the 5 and 3 offsets, as the drawing
                    ' method so that the second stacked block lines up.
                    If h = 0 And mTate = 1 Then
                        emRows1 = StartCellCol
                        emRows2 = rowF(h)
                        If CP <> vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                            emRows2 = emRows2 + 5
                        Else
                            emRows2 = emRows2 + 3
                        End If
                    Else
                        emRows2 = StartCellRow
                    End If
                Next
                ' Uses the same jump past ColE(0) as the drawing method so that the right-hand
                ' block lines up.
                If k = 0 And mYoko = 1 Then
                    If emtmpTCW <> 0 Then
                        emRows1 = ColE(k) + 1
                    Else
                        emRows1 = ColE(k)
                    End If
                    If CP <> vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                        emRows1 = emRows1 + 3
                    Else
                        emRows1 = emRows1 + 1
                    End If
                End If
            Next
        End With
    End Sub

End Module
