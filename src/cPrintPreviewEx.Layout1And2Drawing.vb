' Lays out one page of a picture report on the preview form's XlsxReport1 grid: an optional
' header, a tate by yoko grid of cells with picture, tag, title and comment, then an optional
' footer. Layout1Drawing puts the title and comment beside the picture; Layout2Drawing puts the
' title above the picture and the comment beside it. Both read the page settings, pick a start
' cell from the header flag, sTop1 and sLeft1, then walk the cells column by column when
' FlagTYArray is True, else row by row. The module-level ExCopyPicture and ExCopyPicTag are
' refilled for each cell just before drawing. For MM_ExcelSave, pictures are only recorded through
' SetExcelSavePicInfo.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32

Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices

Partial Module cPrintPreviewEx

    'コメント行数

#Region "Layout1の描画関数群"
    '0-----------------------------------------------------------------------------------------------------------------------------------------
    '
    ' レイアウト1での図の描画関数
    '
    '   戻り値：なし
    '
    ' 備考　：2008/07/30　省略化
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub Layout1Drawing(ByVal index As Integer, _
                               ByVal CP As cPrinterSetting.vbReportOutPut, _
                               ByVal PageNum As Integer, _
                               ByVal nNo As Integer, _
                               ByVal IntWk0 As Integer, _
                               ByVal TCW As Single, _
                               ByVal CmH As Single, _
                               ByVal TmH As Single, _
                               ByVal HFW As Single, _
                               ByVal tmpTotalSheetNum As Integer, _
                               ByVal PreTotalRow As Integer)

        ' Draws one page in layout 1. Each cell puts its picture at column + ColPic. When a title
        ' or comment is shown, it sits two grid columns further right, at column + 2 + ColTC, and
        ' the comment goes two rows below the title when both are on. TCW, TmH and CmH size the
        ' title and comment boxes, HFW sizes the header and footer, and IntWk0 is passed as the
        ' grid column to the header and footer calls.
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim sLeft1 As Single
        Dim wkTotalKosu As Integer
        Dim tmpPicL As Single
        Dim tmpPicT As Single
        Dim tmpPicW As Single
        Dim tmpPicH As Single
        Dim wkPicMargin As Integer
        Dim sTop1 As Single
        Dim str As String
        '見出し行がある場合
        Dim flagHead As Boolean
        'タイトル
        Dim flagTitle As Boolean
        'コメント
        Dim flagComment As Boolean
        'フッダー
        Dim flagFooter As Boolean
        '縦の数
        Dim tate As Integer
        '横の数
        Dim yoko As Integer
        '罫線出力
        Dim keisenshow As Boolean
        '行位置(+2)
        Dim row As Integer
        '列位置(+2)
        Dim column As Integer
        '写真の列位置
        Dim ColPic As Integer
        'タイトル・コメントの列位置
        Dim ColTC As Integer
        ' tmpTitleL and tmpTitleT keep the picture cell of the current item, captured before
        ' column and row are advanced, so VBReportDrawObject anchors to the picture rather than to
        ' the title or comment cell.
        Dim tmpTitleL As Integer
        Dim tmpTitleT As Integer
        Dim TotalRow As Integer
        ' te and yo keep the start row and column of the current grid line. The column-first walk
        ' resets row to te for each new column and moves yo right; the row-first walk resets
        ' column to yo for each new row.
        Dim te, yo As Integer
        ' RC is filled by GetExcelVar and is added to every vertical step between cells, so it
        ' sets how many extra grid rows each cell takes beyond its fixed rows.
        Dim RC As Integer

        '管理台帳情報の取得(一覧の空白行)
        GetExcelVar(index, nNo, RC, TotalRow, sTop1, sLeft1)

        '写真倍率
        ExCopyPicScaling(emPicW, emPicH, CP)

        '余白設定
        If GetPicStyle1(PageNum) <> 0 Then
            ' Only a nonzero GetPicStyle1 value for the page makes the margin depend on CP and
            ' emPicW; both remaining branches give 100.
            wkPicMargin = PicMarginSetting(CP, emPicW)    '個別設定または余白0を取得
        ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            wkPicMargin = 100                        ''個別設定なし A4Excl出力 余白0
        Else
            wkPicMargin = 100                        ''個別設定なし プレビュー ※Excel像倍率
        End If

        '見出し行の有無
        flagHead = GetFlagHeader(PageNum)
        'タイトルの有無
        flagTitle = GetFlagTitle(PageNum)
        'コメントの有無
        flagComment = GetFlagComment(PageNum)
        'キャプションの有無
        flagFooter = GetFlagFooter(PageNum)
        'タテの数
        tate = GetTateNum(PageNum)
        '横の数
        yoko = GetYokoNum(PageNum)
        '罫線を表示するかどうか
        keisenshow = GetKeisenShow(PageNum)


        'キャプションの数
        wkTotalKosu = cPageAttribute.GetTotalKosu(PageNum - 1)

        ' SetColPicColTC fills ColPic and ColTC, the column offsets added to every picture
        ' position and to every title or comment position on this page.
        SetColPicColTC(PageNum, nNo, ColPic, ColTC)

        '変数のセット
        With cPrinterSetting.PrintPreviewForm
            ' Every .Pos call below addresses a cell of the preview form's XlsxReport1.
            With .XlsxReport1

                row = 0
                column = 0
                '見出し行があれば
                If flagHead = True Then
                    '文字列は設定されているかどうか
                    If HeaderArray(PageNum) <> String.Empty Then
                        DrawHeaderRTFText(IntWk0, 0, PageNum, HFW, CP)
                    End If
                    ' The header frame is drawn even when the header text is empty; only the text
                    ' depends on HeaderArray being set.
                    DrawHeaderOuterLine(CP, PageNum, IntWk0, 0, HFW, cPageAttribute.GetHeadH(PageNum), index, tmpTotalSheetNum, PreTotalRow)
                    ' The header uses rows 0-1, so the grid starts at row 2. Column starts at 1
                    ' only when sLeft1 is nonzero.
                    row = 2
                    If sLeft1 <> 0 Then
                        column = 1
                    End If
                Else
                    ' Without a header, the first row is left free only when sTop1 is nonzero.
                    ' Otherwise the grid starts at row 0.
                    If sTop1 <> 0 Then
                        row = 1
                    End If
                    If sLeft1 <> 0 Then
                        column = 1
                    End If
                End If

                te = row
                yo = column

                ' FlagTYArray True walks the grid column by column, with the outer loop over the
                ' yoko columns and the inner loop over the tate rows; False walks it row by row.
                ' Item numbering follows the walk order.
                If FlagTYArray = True Then
                    For i = 0 To yoko - 1
                        For k = 0 To tate - 1
                            ' Each cell of a column starts from the column's left edge yo, because
                            ' the title and comment steps below move column right within the cell.
                            column = yo

                            ' j is the 1-based item index, counted in walk order and offset by
                            ' wkTotalKosu from cPageAttribute.GetTotalKosu(PageNum - 1). Example:
                            ' tate 3, wkTotalKosu 6, second column (i = 1), third row (k = 2)
                            ' gives j = 3 + 2 + 1 + 6 = 12.
                            j = (i * tate) + k + 1 + wkTotalKosu

                            str = PicArray(j)
                            ' A cell counts as filled when it has a picture string or when
                            ' PicIncludeAlphaBlendObject returns True for it; otherwise DrawYohaku
                            ' paints the blank cell instead.
                            If str <> String.Empty OrElse PicIncludeAlphaBlendObject(0, j, CP) Then
                                ' For Excel output the picture is not drawn here. Its item, sheet,
                                ' absolute row (PreTotalRow + row), column and scaled size are
                                ' handed to SetExcelSavePicInfo.
                                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    'excel像倍率出力
                                    SetExcelSavePicInfo(index, j, tmpTotalSheetNum, PreTotalRow + row, column + ColPic, emPicW, emPicH)
                                Else
                                    '写真関連の描画
                                    ExCopyPicDraw(tmpPicL, tmpPicT, tmpPicW, tmpPicH, emPicW, emPicH, _
                                      wkPicMargin, j, CP)
                                    ' ExCopyPicDraw is called before PreviewPicPositioning, and
                                    ' both receive the tmpPic rectangle; whatever the rectangle
                                    ' holds after the second call is what gets drawn.
                                    PreviewPicPositioning(tmpPicL, tmpPicT, tmpPicW, tmpPicH, emPicW, emPicH, j)

                                    ' Nothing is drawn when ExCopyPicture is Nothing at this
                                    ' point; the frame and tag steps below still run.
                                    If Not ExCopyPicture Is Nothing Then
                                        ' The rectangle values are multiplied by CMillToTwipX and
                                        ' CMillToTwipY and rounded with CInt, then drawn inside
                                        ' the picture's grid cell.
                                        .Pos(column + ColPic, row, column + ColPic, row).Canvas.Draw(ExCopyPicture, _
                                                                                                     CInt(tmpPicL * CMillToTwipX), _
                                                                                                     CInt(tmpPicT * CMillToTwipY), _
                                                                                                     CInt(tmpPicW * CMillToTwipX), _
                                                                                                     CInt(tmpPicH * CMillToTwipY), True)
                                    End If
                                End If
                            Else
                                DrawYohaku(column + ColPic, row, PageNum, j)
                            End If
                            ' The picture frame is drawn for every cell, filled or blank, and in
                            ' both output modes.
                            DrawPicBoxOuterLine(CP, PageNum, column + ColPic, row, emPicW, emPicH)

                            'タグを描画する   2011/05/27
                            ExCopyPicTagDraw(tmpPicL, tmpPicT, tmpPicW, tmpPicH, emPicW, emPicH, j, CP)
                            ' The tag step runs for every cell, filled or blank, and reuses the
                            ' tmpPic rectangle variables; it draws only when ExCopyPicTag is set
                            ' after ExCopyPicTagDraw.
                            If Not ExCopyPicTag Is Nothing Then
                                .Pos(column + ColPic, row, column + ColPic, row).Canvas.Draw(ExCopyPicTag, _
                                                                                             CInt(tmpPicL * CMillToTwipX), _
                                                                                             CInt(tmpPicT * CMillToTwipY), _
                                                                                             CInt(tmpPicW * CMillToTwipX), _
                                                                                             CInt(tmpPicH * CMillToTwipY), True)
                            End If

                            'タイトルの描画
                            tmpTitleL = column + ColPic
                            tmpTitleT = row
                            If flagTitle = True Then
                                ' The title sits two grid columns right of the picture. This shift
                                ' also carries over to the comment and to the next column's start
                                ' yo.
                                column = column + 2

                                If TitleArray(j) <> String.Empty Then
                                    DrawTitleRTFText(column + ColTC, row, j, PageNum, TCW, TmH, CP)
                                End If
                                ' As with the header, the title frame is drawn even when
                                ' TitleArray(j) is empty.
                                DrawTitleOuterLine(CP, PageNum, column + ColTC, row, TCW, TmH)

                                If flagComment = True Then
                                    ' With both title and comment, the comment sits two rows under
                                    ' the title, so this cell's vertical step becomes 2 + RC + 2.
                                    ' Example: RC = 3 gives 7 rows, against 6 with a title only
                                    ' and 5 otherwise.
                                    row = row + 2
                                    If Not IsCommentEmpty(j) Then
                                        DrawCommentRTFText(column + ColTC, row, emtmpRows(index)(PageNum), j, PageNum, keisenshow, TCW, CmH, CP)
                                    Else
                                        ' An empty comment still gets ruled lines when keisenshow
                                        ' is on, except in Excel output.
                                        If keisenshow = True And Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                            DrawLine(PageNum, j, column + ColTC, row, CmH, TCW)
                                        End If
                                    End If
                                    ' The comment frame is drawn whether or not the comment has
                                    ' text.
                                    DrawCommentOuterLine(CP, PageNum, j, column + ColTC, row, TCW, CmH, emtmpRows(index)(PageNum))
                                    row = row + RC + 2
                                Else
                                    ' A title without a comment steps RC + 3 rows.
                                    row = row + RC + 3
                                End If
                            Else
                                '表示
                                If flagComment = True Then
                                    ' Without a title, the comment takes the title's place: two
                                    ' columns right of the picture, on the picture's row.
                                    column = column + 2
                                    If Not IsCommentEmpty(j) Then
                                        DrawCommentRTFText(column + ColTC, row, emtmpRows(index)(PageNum), j, PageNum, keisenshow, TCW, CmH, CP)
                                    Else
                                        If keisenshow = True And Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                            DrawLine(PageNum, j, column + ColTC, row, CmH, TCW)
                                        End If
                                    End If
                                    DrawCommentOuterLine(CP, PageNum, j, column + ColTC, row, TCW, CmH, emtmpRows(index)(PageNum))
                                    row = row + RC + 2
                                Else
                                    ' With neither title nor comment the step is RC + 2 rows, the
                                    ' same as with a comment alone.
                                    row = row + RC + 2
                                End If
                            End If

                            '図面の描画を行う
                            If Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                ' Drawing objects are placed for preview only, not for Excel
                                ' output, and are anchored to the picture cell saved in tmpTitleL
                                ' and tmpTitleT.
                                VBReportDrawObject(0, tmpTitleL, tmpTitleT, j, 0.0, 0.0)
                            End If
                        Next

                        If i = yoko Then
                            Exit For
                        End If
                        ' The next column starts two grid columns past where this column's last
                        ' cell left column. That is 4 past the old yo with a title or comment, and
                        ' 2 past it with neither.
                        yo = column + 2
                        ' Each new column restarts at the grid's top row te.
                        row = te
                    Next
                Else
                    ' Row-first walk: the outer loop goes down the tate rows and the inner loop
                    ' goes across the yoko cells.
                    For i = 0 To tate - 1
                        For k = 0 To yoko - 1
                            ' Here j counts across a row first. Example: yoko 2, wkTotalKosu 6,
                            ' second row (i = 1), second cell (k = 1) gives j = 2 + 1 + 1 + 6 =
                            ' 10.
                            j = (i * yoko) + k + 1 + wkTotalKosu

                            str = PicArray(j)
                            If str <> String.Empty OrElse PicIncludeAlphaBlendObject(0, j, CP) Then
                                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    'excel像倍率出力
                                    SetExcelSavePicInfo(index, j, tmpTotalSheetNum, PreTotalRow + row, column + ColPic, emPicW, emPicH)
                                Else
                                    '写真関連の描画
                                    ExCopyPicDraw(tmpPicL, tmpPicT, tmpPicW, tmpPicH, emPicW, emPicH, _
                                                  wkPicMargin, j, CP)
                                    PreviewPicPositioning(tmpPicL, tmpPicT, tmpPicW, tmpPicH, emPicW, emPicH, j)

                                    If Not ExCopyPicture Is Nothing Then
                                        .Pos(column + ColPic, row, column + ColPic, row).Canvas.Draw(ExCopyPicture, _
                                          CInt(tmpPicL * CMillToTwipX), CInt(tmpPicT * CMillToTwipY), _
                                          CInt(tmpPicW * CMillToTwipX), CInt(tmpPicH * CMillToTwipY), True)
                                    End If
                                End If
                            Else
                                DrawYohaku(column + ColPic, row, PageNum, j)
                            End If
                            DrawPicBoxOuterLine(CP, PageNum, column + ColPic, row, emPicW, emPicH)

                            'タグを描画する   2011/05/27
                            ExCopyPicTagDraw(tmpPicL, tmpPicT, tmpPicW, tmpPicH, emPicW, emPicH, j, CP)
                            If Not ExCopyPicTag Is Nothing Then
                                .Pos(column + ColPic, row, column + ColPic, row).Canvas.Draw(ExCopyPicTag, _
                                                                                             CInt(tmpPicL * CMillToTwipX), _
                                                                                             CInt(tmpPicT * CMillToTwipY), _
                                                                                             CInt(tmpPicW * CMillToTwipX), _
                                                                                             CInt(tmpPicH * CMillToTwipY), True)
                            End If

                            'タイトルの描画
                            tmpTitleL = column + ColPic
                            tmpTitleT = row
                            If flagTitle = True Then
                                ' Within a row, column advances past the picture and then past the
                                ' title and comment column, so each cell takes four grid columns
                                ' when a title or comment is shown and two otherwise.
                                column = column + 2

                                If TitleArray(j) <> String.Empty Then
                                    DrawTitleRTFText(column + ColTC, row, j, PageNum, TCW, TmH, CP)
                                End If
                                DrawTitleOuterLine(CP, PageNum, column + ColTC, row, TCW, TmH)

                                If flagComment = True Then
                                    ' The comment goes two rows below the title; row is restored
                                    ' right after, so the next cell in this grid row starts on the
                                    ' same row.
                                    row = row + 2
                                    If Not IsCommentEmpty(j) Then
                                        'コメントの描画
                                        DrawCommentRTFText(column + ColTC, row, emtmpRows(index)(PageNum), j, PageNum, keisenshow, TCW, CmH, CP)
                                    Else
                                        If keisenshow = True And Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                            DrawLine(PageNum, j, column + ColTC, row, CmH, TCW)
                                        End If
                                    End If
                                    DrawCommentOuterLine(CP, PageNum, j, column + ColTC, row, TCW, CmH, emtmpRows(index)(PageNum))
                                    ' Restoring row keeps all cells of a grid row level, because
                                    ' the vertical step is applied only once per grid row, after
                                    ' the inner loop.
                                    row = row - 2
                                    column = column + 2
                                Else
                                    column = column + 2
                                End If
                            Else
                                '表示
                                If flagComment = True Then
                                    column = column + 2
                                    If Not IsCommentEmpty(j) Then
                                        DrawCommentRTFText(column + ColTC, row, emtmpRows(index)(PageNum), j, PageNum, keisenshow, TCW, CmH, CP)
                                    Else
                                        If keisenshow = True And Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                            DrawLine(PageNum, j, column + ColTC, row, CmH, TCW)
                                        End If
                                    End If
                                    DrawCommentOuterLine(CP, PageNum, j, column + ColTC, row, TCW, CmH, emtmpRows(index)(PageNum))
                                End If
                                ' This single step covers both the no-comment case and the second
                                ' step after a comment, which gives 4 columns per cell with a
                                ' comment and 2 without.
                                column = column + 2
                            End If


                            '図面の描画を行う
                            If Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                VBReportDrawObject(0, tmpTitleL, tmpTitleT, j, 0.0, 0.0)
                            End If

                        Next

                        If i = tate Then
                            Exit For
                        End If
                        ' Each new grid row starts again at the left edge yo.
                        column = yo

                        ' The step per grid row matches the per-cell step of the column-first
                        ' walk: RC + 4 with title and comment, RC + 3 with a title only, RC + 2
                        ' otherwise.
                        If flagTitle = True Then
                            If flagComment = True Then
                                ' 2012/05/18 修正（二行目以降も「+2」の余白が必要なため。）
                                row = row + RC + 4
                            Else
                                row = row + RC + 3
                            End If
                        Else
                            row = row + RC + 2
                        End If
                    Next
                End If

                If flagFooter = True Then
                    If FooterArray(PageNum) <> String.Empty Then
                        ' The footer row comes from TotalRow, set by GetExcelVar, not from row.
                        ' It stays at the same place however many rows the grid used.
                        DrawFooterRTFText(IntWk0, TotalRow - 1, PageNum, HFW, CP)
                    End If
                    ' The footer frame is drawn even when FooterArray(PageNum) is empty, at the
                    ' same row as the footer text.
                    DrawFooterOuterLine(CP, PageNum, IntWk0, TotalRow - 1, HFW, GetFootH(PageNum), index, tmpTotalSheetNum, PreTotalRow) 'キャプション外枠
                End If

            End With
        End With
    End Sub

    '0-----------------------------------------------------------------------------------------------------------------------------------------
    '
    ' レイアウト2での図の描画関数
    ' タテ長順以外
    '
    '   戻り値：なし
    '
    ' 備考　：2008/07/30　省略化
    '------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub Layout2Drawing(ByVal index As Integer, _
                               ByVal CP As cPrinterSetting.vbReportOutPut, _
                               ByVal PageNum As Integer, _
                               ByVal nNo As Integer, _
                               ByVal IntWk0 As Integer, _
                               ByVal TCW As Single, _
                               ByVal CmH As Single, _
                               ByVal TmH As Single, _
                               ByVal HFW As Single, _
                               ByVal tmpTotalSheetNum As Integer, _
                               ByVal PreTotalRow As Integer)

        ' Draws one page in layout 2. When shown, a cell's title sits in the picture column, sized
        ' by emPicW and TmH, with the picture two rows below it. The comment, when shown, goes on
        ' the picture's row two grid columns right of column + ColTC. Arguments have the same
        ' roles as in Layout1Drawing.
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim sLeft1 As Single
        Dim wkTotalKosu As Integer
        Dim tmpPicL As Single
        Dim tmpPicT As Single
        Dim tmpPicW As Single
        Dim tmpPicH As Single
        Dim wkPicMargin As Integer
        Dim sTop1 As Single
        Dim str As String
        '見出し行がある場合
        Dim flagHead As Boolean
        'タイトル
        Dim flagTitle As Boolean
        'コメント
        Dim flagComment As Boolean
        'フッダー
        Dim flagFooter As Boolean
        '縦の数
        Dim tate As Integer
        '横の数
        Dim yoko As Integer
        '罫線出力
        Dim keisenshow As Boolean
        '行位置(+2)
        Dim row As Integer
        '列位置(+2)
        Dim column As Integer
        '写真の列位置
        Dim ColPic As Integer
        'タイトル・コメントの列位置
        Dim ColTC As Integer
        Dim tmpTitleL As Integer
        Dim tmpTitleT As Integer
        Dim TotalRow As Integer
        ' te and yo hold the grid's start row and column. Here yo never changes: the column-first
        ' walk moves column itself, and the row-first walk resets column to yo for each row.
        Dim te, yo As Integer
        Dim RC As Integer

        '管理台帳情報の取得(一覧の空白行)
        GetExcelVar(index, nNo, RC, TotalRow, sTop1, sLeft1)

        '写真倍率
        ExCopyPicScaling(emPicW, emPicH, CP)

        '余白設定
        If GetPicStyle1(PageNum) <> 0 Then
            ' Margin selection is the same as in Layout1Drawing.
            wkPicMargin = PicMarginSetting(CP, emPicW)    '個別設定または余白0を取得
        ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            wkPicMargin = 100                        ''個別設定なし A4Excl出力 余白0
        Else
            wkPicMargin = 100                        ''個別設定なし プレビュー ※Excel像倍率
        End If

        '見出し行の有無
        flagHead = GetFlagHeader(PageNum)
        'タイトルの有無
        flagTitle = GetFlagTitle(PageNum)
        'コメントの有無
        flagComment = GetFlagComment(PageNum)
        'キャプションの有無
        flagFooter = GetFlagFooter(PageNum)
        'タテの数
        tate = GetTateNum(PageNum)
        '横の数
        yoko = GetYokoNum(PageNum)
        '罫線を表示するかどうか
        keisenshow = GetKeisenShow(PageNum)


        'キャプションの数
        wkTotalKosu = cPageAttribute.GetTotalKosu(PageNum - 1)

        SetColPicColTC(PageNum, nNo, ColPic, ColTC)

        '変数のセット
        With cPrinterSetting.PrintPreviewForm
            With .XlsxReport1

                row = 0
                column = 0
                '見出し行があれば
                If flagHead = True Then
                    '文字列は設定されているかどうか
                    If HeaderArray(PageNum) <> String.Empty Then
                        DrawHeaderRTFText(IntWk0, 0, PageNum, HFW, CP)
                    End If
                    DrawHeaderOuterLine(CP, PageNum, IntWk0, 0, HFW, cPageAttribute.GetHeadH(PageNum), index, tmpTotalSheetNum, PreTotalRow)
                    ' The start cell rules match Layout1Drawing: row 2 after a header, otherwise
                    ' row 1 only when sTop1 is nonzero, and column 1 only when sLeft1 is nonzero.
                    row = 2
                    If sLeft1 <> 0 Then
                        column = 1
                    End If
                Else
                    If sTop1 <> 0 Then
                        row = 1
                    End If
                    If sLeft1 <> 0 Then
                        column = 1
                    End If
                End If


                te = row
                yo = column
                ' Column-first walk. For either walk order, j is numbered the same way as in
                ' Layout1Drawing.
                If FlagTYArray = True Then
                    For i = 0 To yoko - 1
                        For k = 0 To tate - 1
                            j = (i * tate) + k + 1 + wkTotalKosu
                            '写真関連の描画

                            If flagTitle = True Then
                                'タイトル
                                If TitleArray(j) <> String.Empty Then
                                    ' The title spans the picture width emPicW rather than TCW,
                                    ' because it lies over the picture's own column.
                                    DrawTitleRTFText(column + ColPic, row, j, PageNum, emPicW, TmH, CP)
                                End If
                                DrawTitleOuterLine(CP, PageNum, column + ColPic, row, emPicW, TmH) 'タイトル外枠
                                ' The picture moves two rows down under the title. With titles,
                                ' every row reference below, tmpTitleT included, is therefore the
                                ' picture's row.
                                row = row + 2
                            End If

                            str = PicArray(j)
                            If str <> String.Empty OrElse PicIncludeAlphaBlendObject(0, j, CP) Then
                                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    'excel像倍率出力
                                    SetExcelSavePicInfo(index, j, tmpTotalSheetNum, PreTotalRow + row, column + ColPic, emPicW, emPicH)
                                Else
                                    '写真関連の描画
                                    ExCopyPicDraw(tmpPicL, tmpPicT, tmpPicW, tmpPicH, emPicW, emPicH, _
                                         wkPicMargin, j, CP)
                                    PreviewPicPositioning(tmpPicL, tmpPicT, tmpPicW, tmpPicH, emPicW, emPicH, j)

                                    If Not ExCopyPicture Is Nothing Then
                                        .Pos(column + ColPic, row, column + ColPic, row).Canvas.Draw(ExCopyPicture, _
                                                                                                     CInt(tmpPicL * CMillToTwipX), _
                                                                                                     CInt(tmpPicT * CMillToTwipY), _
                                                                                                     CInt(tmpPicW * CMillToTwipX), _
                                                                                                     CInt(tmpPicH * CMillToTwipY), True)
                                    End If
                                End If
                            Else
                                DrawYohaku(column + ColPic, row, PageNum, j)
                            End If
                            DrawPicBoxOuterLine(CP, PageNum, column + ColPic, row, emPicW, emPicH)

                            'タグを描画する   2011/05/27
                            ExCopyPicTagDraw(tmpPicL, tmpPicT, tmpPicW, tmpPicH, emPicW, emPicH, j, CP)
                            If Not ExCopyPicTag Is Nothing Then
                                .Pos(column + ColPic, row, column + ColPic, row).Canvas.Draw(ExCopyPicTag, _
                                                                                             CInt(tmpPicL * CMillToTwipX), _
                                                                                             CInt(tmpPicT * CMillToTwipY), _
                                                                                             CInt(tmpPicW * CMillToTwipX), _
                                                                                             CInt(tmpPicH * CMillToTwipY), True)
                            End If

                            'タイトルの描画
                            tmpTitleL = column + ColPic
                            tmpTitleT = row
                            ' The comment is offset by two grid columns at the call site rather
                            ' than by moving column, because this walk keeps column fixed for the
                            ' whole grid column.
                            If flagComment = True Then
                                If Not IsCommentEmpty(j) Then
                                    'コメントの描画
                                    DrawCommentRTFText(column + ColTC + 2, row, emtmpRows(index)(PageNum), j, PageNum, keisenshow, TCW, CmH, CP)
                                Else
                                    If keisenshow = True And Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                        DrawLine(PageNum, j, column + ColTC + 2, row, CmH, TCW)
                                    End If
                                End If
                                DrawCommentOuterLine(CP, PageNum, j, column + ColTC + 2, row, TCW, CmH, emtmpRows(index)(PageNum))
                            End If

                            '図面の描画を行う
                            If Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                ' The drawing object anchors to the picture cell, which is below
                                ' the title when one is shown.
                                VBReportDrawObject(0, tmpTitleL, tmpTitleT, j, 0.0, 0.0)
                            End If

                            ' The vertical step per cell is RC + 2 after the picture row, so with
                            ' a title the cell spans RC + 4 rows from its title row. Example: RC =
                            ' 3 gives 7 rows with a title and 5 without.
                            row = row + RC + 2

                        Next

                        If i = yoko Then
                            Exit For
                        End If
                        If flagComment = True Then
                            ' A comment beside each picture makes every grid column four grid
                            ' columns wide instead of two.
                            column = column + 4
                        Else
                            column = column + 2
                        End If
                        ' Each new column restarts at the top row te.
                        row = te
                    Next
                Else
                    For i = 0 To tate - 1
                        For k = 0 To yoko - 1
                            j = (i * yoko) + k + 1 + wkTotalKosu

                            If flagTitle = True Then
                                'タイトル
                                If TitleArray(j) <> String.Empty Then
                                    DrawTitleRTFText(column + ColPic, row, j, PageNum, emPicW, TmH, CP)
                                End If
                                DrawTitleOuterLine(CP, PageNum, column + ColPic, row, emPicW, TmH) 'タイトル外枠
                                row = row + 2
                            End If

                            str = PicArray(j)
                            If str <> String.Empty OrElse PicIncludeAlphaBlendObject(0, j, CP) Then
                                If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    'excel像倍率出力
                                    SetExcelSavePicInfo(index, j, tmpTotalSheetNum, PreTotalRow + row, column + ColPic, emPicW, emPicH)
                                Else
                                    '写真関連の描画
                                    ExCopyPicDraw(tmpPicL, tmpPicT, tmpPicW, tmpPicH, emPicW, emPicH, _
                                                  wkPicMargin, j, CP)
                                    PreviewPicPositioning(tmpPicL, tmpPicT, tmpPicW, tmpPicH, emPicW, emPicH, j)

                                    If Not ExCopyPicture Is Nothing Then
                                        .Pos(column + ColPic, row, column + ColPic, row).Canvas.Draw(ExCopyPicture, _
                                                                                                     CInt(tmpPicL * CMillToTwipX), _
                                                                                                     CInt(tmpPicT * CMillToTwipY), _
                                                                                                     CInt(tmpPicW * CMillToTwipX), _
                                                                                                     CInt(tmpPicH * CMillToTwipY), True)
                                    End If
                                End If
                            Else
                                DrawYohaku(column + ColPic, row, PageNum, j)
                            End If
                            DrawPicBoxOuterLine(CP, PageNum, column + ColPic, row, emPicW, emPicH)

                            'タグを描画する   2011/05/27
                            ExCopyPicTagDraw(tmpPicL, tmpPicT, tmpPicW, tmpPicH, emPicW, emPicH, j, CP)
                            If Not ExCopyPicTag Is Nothing Then
                                .Pos(column + ColPic, row, column + ColPic, row).Canvas.Draw(ExCopyPicTag, _
                                                                                             CInt(tmpPicL * CMillToTwipX), _
                                                                                             CInt(tmpPicT * CMillToTwipY), _
                                                                                             CInt(tmpPicW * CMillToTwipX), _
                                                                                             CInt(tmpPicH * CMillToTwipY), True)
                            End If

                            'タイトルの描画
                            tmpTitleL = column + ColPic
                            tmpTitleT = row
                            If flagComment = True Then
                                ' In the row-first walk the comment offset is applied by moving
                                ' column, so it also counts toward the cell's width.
                                column = column + 2
                                If Not IsCommentEmpty(j) Then
                                    'コメントの描画
                                    DrawCommentRTFText(column + ColTC, row, emtmpRows(index)(PageNum), j, PageNum, keisenshow, TCW, CmH, CP)
                                Else
                                    If keisenshow = True And Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                        DrawLine(PageNum, j, column + ColTC, row, CmH, TCW)
                                    End If
                                End If
                                DrawCommentOuterLine(CP, PageNum, j, column + ColTC, row, TCW, CmH, emtmpRows(index)(PageNum))
                            End If

                            If flagTitle = True Then
                                ' Undoing the title's two-row shift keeps the next cell of this
                                ' grid row on the same title row.
                                row = row - 2
                            End If

                            '図面の描画を行う
                            If Not CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                VBReportDrawObject(0, tmpTitleL, tmpTitleT, j, 0.0, 0.0)
                            End If

                            ' Each cell takes two grid columns for the picture, plus two more when
                            ' a comment was placed.
                            column = column + 2
                        Next

                        If i = tate Then
                            Exit For
                        End If
                        ' Each new grid row starts again at the left edge yo.
                        column = yo

                        If flagTitle = True Then
                            ' A title row above the pictures adds two rows, giving RC + 4 with
                            ' titles and RC + 2 without, which matches the column-first walk.
                            row = row + RC + 4
                        Else
                            row = row + RC + 2
                        End If
                    Next
                End If

                If flagFooter = True Then
                    If FooterArray(PageNum) <> String.Empty Then
                        ' The footer is placed from TotalRow, independent of how many rows the
                        ' grid used.
                        DrawFooterRTFText(IntWk0, TotalRow - 1, PageNum, HFW, CP)
                    End If
                    ' As in Layout1Drawing, the footer frame is drawn even when there is no footer
                    ' text.
                    DrawFooterOuterLine(CP, PageNum, IntWk0, TotalRow - 1, HFW, GetFootH(PageNum), index, tmpTotalSheetNum, PreTotalRow) 'キャプション外枠
                End If

            End With
        End With
    End Sub
#End Region

End Module
