' Renders one 袋とじ sheet into XlsxReport1 on the print preview form. For each page slot it draws
' the header and footer bands, and for each picture cell the picture, its tag overlay, any extra
' objects, and the title and comment cells beside it. Layout settings are read per page through
' the Get* accessors. The row cursor n and column cursor q move by fixed counts that depend on the
' header, title and comment flags. In Excel save mode, pictures are not drawn; their cell
' positions go to SetExcelSavePicInfo. When only one page slot is drawn,
' Layout1CellAttributeResetFor袋とじ walks the cells again and clears the ranges of the other page
' positions.
Imports System.Management
Imports System.Drawing.Drawing2D
Imports System.Security.Permissions
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Partial Module cPrintFolderEx

    ''' <summary>
    ''' Lays out one 袋とじ sheet as a grid of up to (tmYoko+1) × (tmTate+1) pages. Each page gets a
    ''' header band, a block of TateNum × YokoNum pictures with optional title and comment cells, and
    ''' a footer band. n is the row cursor and q the column cursor; every step below moves them by
    ''' fixed cell counts, and Layout1CellAttributeResetFor袋とじ repeats the same steps.
    ''' </summary>
    Private Sub Layout1DrawingFor袋とじ(ByVal Index As Integer, _
          ByVal CP As vbReportOutPut, _
          ByVal tmTate As Integer, _
          ByVal tmYoko As Integer, _
          ByVal SheetNo As Integer, _
          ByVal PageNum As Integer, _
          ByVal TCW As Single, ByVal CmH As Single, ByVal TmH As Single, ByVal HFW As Single, _
          ByVal PreTotalPageNum As Integer, ByVal tmpTotalPageNum As Integer, _
          ByVal tmpTotalSheetNum As Integer, ByVal PreTotalRow As Integer)


        ' ColMS and ColTC hold one offset per page column (index 0 or 1, chosen by m), filled by
        ' SetColPicColTCFor袋とじ. ColMS is added to q for picture cells and ColTC for title and
        ' comment cells.
        Dim ColMS(1) As Integer
        Dim ColTC(1) As Integer
        Dim j As Integer, k As Integer, m As Integer, n As Integer, p As Integer, q As Integer
        Dim tmpMsg As String
        Dim Tmp_PicLeft As Single, Tmp_PicTop As Single, Tmp_PicW As Single, Tmp_PicH As Single
        Dim KeisenShow As Boolean
        Dim emMarginSize As Integer
        Dim TotalKosu As Integer, TotalTateYoko As Integer
        Dim FlagTY As Integer
        Dim StartCellCol As Integer
        Dim StartCellRow As Integer
        Dim TateNum, YokoNum As Integer

        Dim fCmH As Integer
        Dim emCmH As Integer
        Dim emTmH As Integer
        Dim HeadH As Single
        Dim FootH As Single
        Dim FlagHeader As Boolean
        Dim FlagTitle As Boolean
        Dim FlagComment As Boolean
        Dim FlagFooter As Boolean

        ' GetExcelVar supplies fCmH, emCmH, emTmH, HeadH and FootH for this index and sheet. fCmH
        ' sets how many extra rows each picture row takes; HeadH and FootH are only tested for
        ' zero below.
        GetExcelVar(Index, SheetNo, fCmH, emCmH, emTmH, HeadH, FootH)

        ' ExCopyPicScaling sets emPicW and emPicH, which every picture cell, outer line and Excel
        ' save record below uses.
        ExCopyPicScaling(emPicW, emPicH, CP)

        ' With a non-zero picture style, PicMarginSetting derives the margin from the output mode
        ' and picture width; otherwise both output modes get 100.
        If GetPicStyle1(PageNum) <> 0 Then
            emMarginSize = PicMarginSetting(CP, emPicW)
        Else
            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                emMarginSize = 100
            Else
                emMarginSize = 100
            End If
        End If
        FlagHeader = GetFlagHeader(PageNum)
        FlagTitle = GetFlagTitle(PageNum)
        FlagComment = GetFlagComment(PageNum)
        FlagFooter = GetFlagFooter(PageNum)
        TateNum = GetTateNum(PageNum)
        YokoNum = GetYokoNum(PageNum)
        KeisenShow = GetKeisenShow(PageNum)
        FlagTY = GetFlagTY(PageNum)

        ' TotalKosu is added to every picture index j, so numbering continues from the value
        ' stored for PageNum - 1.
        TotalKosu = GetTotalKosu(PageNum - 1)

        ' Pictures per page slot; each further page slot (m + p) shifts j by this count, e.g. 3 ×
        ' 2 gives 6.
        TotalTateYoko = TateNum * YokoNum

        SetColPicColTCFor袋とじ(PageNum, ColMS, ColTC)
        ' Only Excel save with page roll moves the start cell: FlagTY = 0 starts at column 1, row
        ' 1, otherwise column 0, row 2. Every other case starts at column 0, row 1.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave And m_FlagPageRollExcelSave Then
            If FlagTY = 0 Then
                'mTate, mYoko共通基本算定
                StartCellCol = 1
                StartCellRow = 1
            Else
                StartCellCol = 0
                StartCellRow = 2
            End If
        Else
            StartCellCol = 0
            StartCellRow = 1
        End If

        With cPrinterSetting.PrintPreviewForm.XlsxReport1

            ' The page number is drawn once per call, for the overall page PageNum +
            ' PreTotalPageNum.
            VBReportPageNumShowFor袋とじ(cPrinterSetting.PrintPreviewForm.XlsxReport1, CP, _
             PageNum + PreTotalPageNum, GetFlagTY(PageNum), tmpTotalPageNum, emCmH, emTmH)
            n = StartCellRow
            q = StartCellCol
            ' m walks page columns and p walks page rows. Header and footer bands are placed by
            ' ColS(m), RowH(p) and rowF(p), not by the cursors, and their text index is PageNum +
            ' m + p.
            For m = 0 To tmYoko
                For p = 0 To tmTate
                    If FlagHeader Then
                        'タイトル帯線
                        If HeaderArray(PageNum + m + p) <> String.Empty Then
                            ' Header text is drawn only when non-empty, but the outer line below
                            ' is drawn either way.
                            DrawHeaderRTFText(ColS(m), RowH(p), PageNum + m + p, HFW, CP)
                        End If
                        DrawHeaderOuterLine(CP, PageNum, ColS(m), RowH(p), HFW, GetHeadH(PageNum), Index, tmpTotalSheetNum, PreTotalRow)
                        'タイトル帯線・挿入行数計算
                        n = n + 2
                        ' A non-zero FootH shifts the column cursor one cell right, with or
                        ' without a header.
                        If FootH <> 0 Then
                            q = q + 1
                        End If

                    Else
                        'ラインコメントON、印刷プレビュー
                        If HeadH <> 0 Then
                            ' Without a header band, a non-zero HeadH still reserves one row above
                            ' the pictures.
                            n = n + 1
                        End If
                        If FootH <> 0 Then
                            q = q + 1
                        End If
                    End If

                    ' g1 and q1 keep the block's top-left cell. The vertical order returns n to g1
                    ' after each picture column, and the horizontal order returns q to q1 after
                    ' each picture row.
                    Dim g1 As Integer = n
                    Dim q1 As Integer = q

                    Dim ja As Integer

                    '画像配列の第何番目に表示すべき画像があるのか
                    If FlagTYArray Then
                        '縦降順
                        For ja = 0 To YokoNum - 1
                            ' Vertical order: ja walks picture columns and k walks pictures down
                            ' each column.
                            For k = 0 To TateNum - 1

                                ' Each picture in a column starts from the column's left cell,
                                ' because the title and comment steps below move q right by 2.
                                q = q1

                                ' Picture indexes are 1-based, and columns are filled top to
                                ' bottom. Example: TateNum=3, YokoNum=2, TotalTateYoko=6,
                                ' TotalKosu=0, m=0, p=1, ja=1, k=2 gives j = 3+2+1+6 = 12.
                                j = ja * TateNum + k + 1 + (m + p) * TotalTateYoko + TotalKosu
                                ' If this entry is empty and PicIncludeAlphaBlendObject reports
                                ' nothing for j, the cell gets DrawYohaku instead of a picture.
                                tmpMsg = PicArray(j)

                                '記事データがあれば処理続行
                                If tmpMsg <> String.Empty OrElse PicIncludeAlphaBlendObject(0, j, CP) Then
                                    ' The Excel save row is absolute: PreTotalRow + n counts the
                                    ' rows already used before this sheet.
                                    If CP = vbReportOutPut.MM_ExcelSave Then
                                        'ExcelSaveモードは画像をシート上に描かない
                                        SetExcelSavePicInfo(Index, j, tmpTotalSheetNum, PreTotalRow + n, q + ColMS(m), emPicW, emPicH)
                                    Else
                                        ' ExCopyPicDraw fills Tmp_Pic* and ExCopyPicture, and
                                        ' PreviewPicPositioning adjusts them. They are then scaled
                                        ' by CMillToTwipX/Y for Canvas.Draw.
                                        ExCopyPicDraw(Tmp_PicLeft, Tmp_PicTop, Tmp_PicW, Tmp_PicH, emPicW, emPicH, emMarginSize, j, CP)
                                        'PictureBoxを結合して作成後、比率に応じた位置、大きさにする
                                        PreviewPicPositioning(Tmp_PicLeft, Tmp_PicTop, Tmp_PicW, Tmp_PicH, emPicW, emPicH, j)

                                        ' The picture is drawn into the single cell (q + ColMS(m),
                                        ' n); when ExCopyPicture is Nothing, only the outer line
                                        ' and tag below appear.
                                        If Not ExCopyPicture Is Nothing Then
                                            .Pos(q + ColMS(m), n, q + ColMS(m), n).Canvas.Draw(ExCopyPicture, _
                                            CInt(CSng(Tmp_PicLeft * CMillToTwipX)), CInt(CSng(Tmp_PicTop * CMillToTwipY)), _
                                            CInt(CSng(Tmp_PicW * CMillToTwipX)), CInt(CSng(Tmp_PicH * CMillToTwipY)), _
                                             True, , )
                                        End If
                                    End If
                                Else
                                    DrawYohaku(q + ColMS(m), n, PageNum, j)
                                End If

                                ' The outer line is drawn for every cell, whether it holds a
                                ' picture or a blank.
                                DrawPicBoxOuterLine(CP, PageNum, q + ColMS(m), n, emPicW, emPicH)

                                '後記文章
                                ExCopyPicTagDraw(Tmp_PicLeft, Tmp_PicTop, Tmp_PicW, Tmp_PicH, emPicW, emPicH, j, CP)
                                ' ExCopyPicTagDraw has just refreshed Tmp_Pic* and ExCopyPicTag.
                                ' Unlike the picture, the tag is drawn in Excel save mode too.
                                If Not ExCopyPicTag Is Nothing Then
                                    .Pos(q + ColMS(m), n, q + ColMS(m), n).Canvas.Draw(ExCopyPicTag, CInt(CSng(Tmp_PicLeft * CMillToTwipX)), CInt(CSng(Tmp_PicTop * CMillToTwipY)), _
                                                CInt(CSng(Tmp_PicW * CMillToTwipX)), CInt(CSng(Tmp_PicH * CMillToTwipY)), True, , )
                                End If


                                '================VBReportへのオブジェクト描画=============================
                                '追加オブジェクトの描画(長方形、楕円等）において
                                Dim ObjOffsetTop As Integer = q + ColMS(m)
                                ' Captured before the title and comment steps move q and n, so
                                ' VBReportDrawObject gets the picture cell. ObjOffsetTop holds its
                                ' column and ObjOffsetLeft its row.
                                Dim ObjOffsetLeft As Integer = n

                                ' Rows used per picture in this order: title and comment take 2 +
                                ' fCmH + 2, title alone fCmH + 3, comment alone or neither fCmH +
                                ' 2. For example, fCmH = 5 gives 9, 8 or 7 rows. Title and comment
                                ' cells sit two columns right of the picture's base column, plus
                                ' ColTC(m).
                                If FlagTitle Then
                                    '=========================タイトル
                                    q = q + 2
                                    If TitleArray(j) <> String.Empty Then
                                        DrawTitleRTFText(q + ColTC(m), n, j, PageNum, TCW, TmH, CP)
                                    End If
                                    DrawTitleOuterLine(CP, PageNum, q + ColTC(m), n, TCW, TmH)

                                    If FlagComment Then
                                        '===============================コメント
                                        n = n + 2
                                        ' Here the comment sits two rows below the title, in the
                                        ' same column.
                                        If Not IsCommentEmpty(j) Then
                                            DrawCommentRTFText(q + ColTC(m), n, emtmpRows(Index)(SheetNo), j, PageNum, KeisenShow, TCW, CmH, CP)
                                        Else
                                            ' An empty comment gets only ruled lines, and only
                                            ' when KeisenShow is on and the output is not Excel
                                            ' save.
                                            If KeisenShow And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                                DrawLine(PageNum, j, q + ColTC(m), n, CmH, TCW)
                                            End If
                                        End If
                                        ' The comment outer line is drawn even when the comment is
                                        ' empty.
                                        DrawCommentOuterLine(CP, PageNum, j, q + ColTC(m), n, TCW, CmH, emtmpRows(Index)(SheetNo))
                                        '行数挿入考慮

                                        n = n + fCmH + 2
                                    Else
                                        n = n + fCmH + 3
                                    End If
                                ElseIf FlagComment Then
                                    '===============================コメント
                                    q = q + 2
                                    If Not IsCommentEmpty(j) Then
                                        DrawCommentRTFText(q + ColTC(m), n, emtmpRows(Index)(SheetNo), j, PageNum, KeisenShow, TCW, CmH, CP)
                                    Else
                                        If KeisenShow And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                            DrawLine(PageNum, j, q + ColTC(m), n, CmH, TCW)
                                        End If
                                    End If

                                    DrawCommentOuterLine(CP, PageNum, j, q + ColTC(m), n, TCW, CmH, emtmpRows(Index)(SheetNo))
                                    '行数挿入考慮

                                    n = n + fCmH + 2
                                Else
                                    n = n + fCmH + 2
                                End If

                                ' Extra objects are drawn only outside Excel save mode.
                                If CP <> vbReportOutPut.MM_ExcelSave Then
                                    VBReportDrawObject(0, ObjOffsetTop, ObjOffsetLeft, j, 0, 0)
                                End If

                            Next
                            ' With a title or comment, q is q1 + 2 here, so the next picture
                            ' column starts 4 cells right of this one; with neither, it starts 2
                            ' cells right.
                            q1 = q + 2
                            ' The next picture column starts again at the block's top row.
                            n = g1
                        Next
                    Else
                        For ja = 0 To TateNum - 1
                            ' Horizontal order: ja walks picture rows and k walks pictures across
                            ' each row, so n stays fixed within a row.
                            For k = 0 To YokoNum - 1

                                ' Rows are filled left to right. Example: YokoNum=2,
                                ' TotalTateYoko=6, TotalKosu=0, m=p=0, ja=2, k=1 gives j = 4+1+1 =
                                ' 6.
                                j = ja * YokoNum + k + 1 + (m + p) * TotalTateYoko + TotalKosu
                                tmpMsg = PicArray(j)

                                '記事データがあれば処理続行
                                If tmpMsg <> String.Empty OrElse PicIncludeAlphaBlendObject(0, j, CP) Then
                                    If CP = vbReportOutPut.MM_ExcelSave Then
                                        'ExcelSaveモードは画像をシート上に描かない
                                        SetExcelSavePicInfo(Index, j, tmpTotalSheetNum, PreTotalRow + n, q + ColMS(m), emPicW, emPicH)
                                    Else
                                        ExCopyPicDraw(Tmp_PicLeft, Tmp_PicTop, Tmp_PicW, Tmp_PicH, emPicW, emPicH, emMarginSize, j, CP)
                                        'PictureBoxを結合して作成後、比率に応じた位置、大きさにする
                                        PreviewPicPositioning(Tmp_PicLeft, Tmp_PicTop, Tmp_PicW, Tmp_PicH, emPicW, emPicH, j)

                                        If Not ExCopyPicture Is Nothing Then
                                            .Pos(q + ColMS(m), n, q + ColMS(m), n).Canvas.Draw(ExCopyPicture, _
                                            CInt(CSng(Tmp_PicLeft * CMillToTwipX)), CInt(CSng(Tmp_PicTop * CMillToTwipY)), _
                                            CInt(CSng(Tmp_PicW * CMillToTwipX)), CInt(CSng(Tmp_PicH * CMillToTwipY)), _
                                             True, , )
                                        End If
                                    End If
                                Else
                                    DrawYohaku(q + ColMS(m), n, PageNum, j)
                                End If

                                DrawPicBoxOuterLine(CP, PageNum, q + ColMS(m), n, emPicW, emPicH)

                                '後記文章
                                ExCopyPicTagDraw(Tmp_PicLeft, Tmp_PicTop, Tmp_PicW, Tmp_PicH, emPicW, emPicH, j, CP)
                                If Not ExCopyPicTag Is Nothing Then
                                    .Pos(q + ColMS(m), n, q + ColMS(m), n).Canvas.Draw(ExCopyPicTag, CInt(CSng(Tmp_PicLeft * CMillToTwipX)), CInt(CSng(Tmp_PicTop * CMillToTwipY)), _
                                                CInt(CSng(Tmp_PicW * CMillToTwipX)), CInt(CSng(Tmp_PicH * CMillToTwipY)), True, , )
                                End If


                                '================VBReportへのオブジェクト描画=============================
                                '追加オブジェクトの描画(長方形、楕円等）において
                                Dim ObjOffsetTop As Integer = q + ColMS(m)
                                Dim ObjOffsetLeft As Integer = n


                                ' In this order, q moves 4 cells per picture when a title or
                                ' comment is shown and 2 when neither is shown. A title and
                                ' comment are stacked: the comment is drawn at n + 2, then n is
                                ' restored.
                                If FlagTitle Then
                                    '=========================タイトル
                                    q = q + 2
                                    If TitleArray(j) <> String.Empty Then
                                        DrawTitleRTFText(q + ColTC(m), n, j, PageNum, TCW, TmH, CP)
                                    End If
                                    DrawTitleOuterLine(CP, PageNum, q + ColTC(m), n, TCW, TmH)

                                    If FlagComment Then
                                        '===============================コメント
                                        n = n + 2
                                        If Not IsCommentEmpty(j) Then
                                            DrawCommentRTFText(q + ColTC(m), n, emtmpRows(Index)(SheetNo), j, PageNum, KeisenShow, TCW, CmH, CP)
                                        Else
                                            If KeisenShow And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                                DrawLine(PageNum, j, q + ColTC(m), n, CmH, TCW)
                                            End If
                                        End If
                                        '行数挿入考慮
                                        DrawCommentOuterLine(CP, PageNum, j, q + ColTC(m), n, TCW, CmH, emtmpRows(Index)(SheetNo))

                                        '行頭に下げる

                                        n = n - 2

                                        q = q + 2
                                        '//////////////////////////////////////////////////////////////////////////////////////////////////////
                                    Else
                                        q = q + 2
                                    End If
                                Else
                                    '========コメントが有るとき========
                                    If FlagComment Then
                                        q = q + 2
                                        '===============================コメント
                                        If Not IsCommentEmpty(j) Then
                                            DrawCommentRTFText(q + ColTC(m), n, emtmpRows(Index)(SheetNo), j, PageNum, KeisenShow, TCW, CmH, CP)
                                        Else
                                            If KeisenShow And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                                DrawLine(PageNum, j, q + ColTC(m), n, CmH, TCW)
                                            End If
                                        End If

                                        DrawCommentOuterLine(CP, PageNum, j, q + ColTC(m), n, TCW, CmH, emtmpRows(Index)(SheetNo))

                                    End If
                                    ' This step runs whether or not a comment exists, so a comment
                                    ' without a title also moves q by 4.
                                    q = q + 2
                                    '//////////////////////////////////////////////////////////////////////////////////////////////////////
                                End If

                                If CP <> vbReportOutPut.MM_ExcelSave Then
                                    VBReportDrawObject(0, ObjOffsetTop, ObjOffsetLeft, j, 0, 0)
                                End If



                            Next
                            ' q1 is not updated in this order, so each picture row starts at the
                            ' block's left column.
                            q = q1
                            ' Rows added after each picture row are fCmH + 4, fCmH + 3 or fCmH +
                            ' 2, the same counts the vertical order adds per picture.
                            If FlagTitle Then
                                'VBreportの再印字対策で行を上げる
                                If FlagComment Then
                                    n = n + fCmH + 4
                                Else
                                    n = n + fCmH + 3
                                End If
                            Else
                                n = n + fCmH + 2
                            End If
                        Next
                    End If
                    ' Footer text is drawn only when non-empty; the outer line is drawn whenever
                    ' the footer flag is on.
                    If FlagFooter Then
                        If FooterArray(PageNum + m + p) <> String.Empty Then
                            DrawFooterRTFText(ColS(m), rowF(p), PageNum + m + p, HFW, CP)
                        End If
                        DrawFooterOuterLine(CP, PageNum, ColS(m), rowF(p), HFW, GetFootH(PageNum), Index, tmpTotalSheetNum, PreTotalRow)
                    End If
                    ' With two stacked pages (tmTate = 1), the lower page starts below the upper
                    ' page's footer row: rowF(0) + 5 normally, or + 3 for Excel save with page
                    ' roll. For example, rowF(0) = 40 gives 45 or 43.
                    If p = 0 And tmTate = 1 Then
                        q = StartCellCol
                        n = rowF(p)
                        If CP <> vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                            n = n + 5
                        Else
                            n = n + 3
                        End If
                    Else
                        ' Otherwise, only the row returns to StartCellRow; q keeps its value.
                        n = StartCellRow
                    End If

                Next
                ' With two page columns, the second starts right of ColE(0), one cell further when
                ' FootH is non-zero, then + 3 or + 1 as for rows. For example, ColE(0) = 20 with
                ' FootH set in preview gives 24.
                If m = 0 And tmYoko = 1 Then
                    If FootH <> 0 Then
                        q = ColE(m) + 1
                    Else
                        q = ColE(m)
                    End If
                    If CP <> vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                        q = q + 3
                    Else
                        q = q + 1
                    End If
                End If
            Next
        End With
        ' The cell reset runs only when a single page slot was drawn.
        If tmTate = 0 And tmYoko = 0 Then
            Layout1CellAttributeResetFor袋とじ(Index, CP, SheetNo, PageNum, StartCellRow, StartCellCol)
        End If
    End Sub

    ''' <summary>
    ''' Clears cell ranges for the page positions in row or column 1 of the mTate × mYoko grid,
    ''' leaving page (0, 0) untouched. It replays the cursor walk with m as the row and p as the
    ''' column, and uses emCmH for the rows below each picture. It always walks k over YokoNum and q
    ''' over TateNum, whatever the picture order. ColTC and ColMS are indexed by the page column i.
    ''' </summary>
    Private Sub Layout1CellAttributeResetFor袋とじ(ByVal Index As Integer, ByVal CP As vbReportOutPut, _
                                         ByVal SheetNo As Integer, ByVal PageNum As Integer, _
                                         ByVal StartCellRow As Integer, _
                                         ByVal StartCellCol As Integer)
        Dim ColMS(1) As Integer, ColTC(1) As Integer
        Dim i As Integer, j As Integer, k As Integer, m As Integer, n As Integer, p As Integer, q As Integer
        Dim fCmH As Single
        Dim emCmH As Integer = 0
        Dim FlagHeader As Boolean = GetFlagHeader(PageNum)
        Dim FlagTitle As Boolean = GetFlagTitle(PageNum)
        Dim FlagComment As Boolean = GetFlagComment(PageNum)
        Dim FlagFooter As Boolean = GetFlagFooter(PageNum)

        Dim HeadH As Single = 0
        Dim TateNum As Integer = GetTateNum(PageNum)
        Dim YokoNum As Integer = GetYokoNum(PageNum)

        ' This GetExcelVar call supplies emCmH, HeadH and fCmH. fCmH is only tested for zero here,
        ' to choose a 2 or 3 column step.
        GetExcelVar(Index, SheetNo, emCmH, HeadH, fCmH)
        SetColPicColTCFor袋とじ(PageNum, ColMS, ColTC)

        With cPrinterSetting.PrintPreviewForm.XlsxReport1
            'DrawObjectに合わせてここでセルアトリビュートをもどしましょう
            For i = 0 To mTate
                For j = 0 To mYoko
                    ' Header and footer bands are cleared across their whole ColS to ColE width,
                    ' but only for page positions with i or j equal to 1.
                    If i = 1 Or j = 1 Then
                        If FlagHeader Then
                            .Pos(ColS(j), RowH(i), ColE(j), RowH(i)).Clear()
                        End If
                        If FlagFooter Then
                            .Pos(ColS(j), rowF(i), ColE(j), rowF(i)).Clear()
                        End If
                    End If
                Next
            Next
            'テキストボックスはSetColPicColTCで設定のためクリア必要なし
            'だが基本的にセル横幅の除去が必要
            m = StartCellRow
            ' In this routine, m and p are cell cursors, not page indexes as in the drawing
            ' routine.
            p = StartCellCol
            For i = 0 To mYoko
                For j = 0 To mTate
                    'タイトル帯線・挿入行数計算
                    If FlagHeader Then
                        m = m + 2
                        ' The column step is 2 when fCmH is zero and 3 otherwise, with or without
                        ' a header.
                        If fCmH = 0 Then
                            p = p + 2
                        Else
                            p = p + 3
                        End If
                    Else
                        If HeadH <> 0 Then
                            m = m + 1
                        End If
                        If fCmH = 0 Then
                            p = p + 2
                        Else
                            p = p + 3
                        End If
                    End If

                    ' n keeps the block's top row so that each picture column restarts there.
                    n = m

                    For k = 0 To YokoNum - 1
                        For q = 0 To TateNum - 1
                            If FlagTitle Then
                                If i = 1 Or j = 1 Then
                                    .Pos(p + ColTC(i), m, p + ColTC(i), m).Clear()
                                End If
                                If FlagComment Then
                                    'ラインコメントON、印刷プレビュー
                                    m = m + 2
                                    If i = 1 Or j = 1 Then
                                        ' Clears the column two left of p + ColMS(i), from the
                                        ' title row (m - 2) down to m + emCmH, and the comment
                                        ' column from m down.
                                        .Pos(p + ColMS(i) - 2, m - 2, p + ColMS(i) - 2, m + emCmH).Clear()
                                        .Pos(p + ColTC(i), m, p + ColTC(i), m + emCmH).Clear()
                                    End If
                                    ' Rows per picture: title and comment take 2 + emCmH + 2,
                                    ' title alone emCmH + 3, and other cases emCmH + 2.
                                    m = m + emCmH + 2
                                Else
                                    If i = 1 Or j = 1 Then
                                        .Pos(p + ColMS(i) - 2, m, p + ColMS(i) - 2, m + emCmH + 1).Clear()
                                    End If
                                    m = m + emCmH + 3
                                End If
                            ElseIf FlagComment Then
                                'ラインコメントON、印刷プレビュー
                                If i = 1 Or j = 1 Then
                                    .Pos(p + ColMS(i) - 2, m, p + ColMS(i) - 2, m + emCmH).Clear()
                                    .Pos(p + ColTC(i), m, p + ColTC(i), m + emCmH).Clear()
                                End If
                                m = m + emCmH + 2
                            Else
                                If i = 1 Or j = 1 Then
                                    .Pos(p + ColMS(i) - 2, m, p + ColMS(i) - 2, m + emCmH).Clear()
                                End If
                                m = m + emCmH + 2
                            End If
                        Next
                        ' Each picture column moves p right by 4 when a title or comment exists
                        ' and by 2 otherwise.
                        If FlagTitle Or FlagComment Then
                            p = p + 4
                        Else
                            p = p + 2
                        End If
                        m = n
                    Next
                    ' This is the same jump below the footer row as in drawing: rowF(0) + 5, or +
                    ' 3 for Excel save with page roll.
                    If j = 0 And mTate = 1 Then
                        p = StartCellCol
                        m = rowF(j)
                        If CP <> vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                            m = m + 5
                        Else
                            m = m + 3
                        End If
                    Else
                        m = StartCellRow
                    End If
                Next
                ' This is the same jump to the right of ColE(0) as in drawing, one cell further
                ' when fCmH is non-zero, then + 3 or + 1.
                If i = 0 And mYoko = 1 Then
                    If fCmH <> 0 Then
                        p = ColE(i) + 1
                    Else
                        p = ColE(i)
                    End If
                    If CP <> vbReportOutPut.MM_ExcelSave Or m_FlagPageRollExcelSave = False Then
                        p = p + 3
                    Else
                        p = p + 1
                    End If
                End If
            Next

        End With
    End Sub
End Module
