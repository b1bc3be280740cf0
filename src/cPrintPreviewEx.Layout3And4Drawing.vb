' Lays out one report page as a grid of picture cells on the XlsxReport1 sheet of the print
' preview form, or, for Excel save output, records where each picture goes instead of painting it.
' The remaining routines make and delete a work folder, write a cell picture as a JPEG, and pick a
' text box for a picture. Both layout routines read the page's frame flags and grid counts, place
' an optional header at row 0, walk the cells either column by column or row by row depending on
' FlagTYArray, and finish with an optional footer at TotalRow - 1. Layout3Drawing stacks title,
' picture and comment from top to bottom, while Layout4Drawing stacks picture, title and comment.
' Positions are sheet cell coordinates held in x and y2, moved in steps of 2 plus the row counts
' handed to GetExcelVar, which is called before any of them is read.
Option Strict Off
Option Explicit On

Partial Module cPrintPreviewEx

    '最大行数を代入する変数

    Private Sub Layout3Drawing(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal nNo As Integer, _
                        ByVal IntWk0 As Integer, ByVal TCW As Single, ByVal CmH As Single, ByVal TmH As Single, _
                        ByVal HFW As Single, ByVal tmpTotalSheetNum As Integer, ByVal PreTotalRow As Integer)

        ' Layout3Drawing puts each cell's title bar above its picture and the comment below it. x
        ' is the current sheet column and y2 the current row. x1 and y1 keep the column and row
        ' where the grid starts, so the loops can return to them after each column or row of
        ' cells. x2 and y3 record where the picture went, so the drawing objects can be redrawn
        ' there once the comment is placed.
        Dim x1 As Integer
        Dim y1 As Integer
        Dim y2 As Integer
        Dim x As Integer
        Dim x2 As Integer
        Dim y3 As Integer
        Dim ArrayNum As Integer
        Dim Pic_Info As String
        Dim CW As Single 'picbox幅
        Dim CH As Single 'picbox高さ
        Dim PT As Single 'picboxのツイップ
        Dim PL As Single 'picboxのツイップ
        Dim LPCW As Single '印刷可能なページ幅
        Dim Pic_Margin As Integer
        Dim wFlagHeader As Boolean
        Dim wFlagTitle As Boolean
        Dim wFlagComment As Boolean
        Dim wFlagFooter As Boolean
        Dim tmpTateNum As Integer
        Dim tmpYokoNum As Integer
        Dim wFlagKeisenShow As Boolean
        Dim tmpTotalKosu As Integer
        Dim TatePrint As Integer
        Dim YokoPrint As Integer
        Dim sTop1 As Single
        Dim tmpRows As Integer
        Dim tmpCommentRows As Integer
        Dim TotalCol As Integer
        Dim TotalRow As Integer

        ' Excel貼付け用　情報取得
        GetExcelVar(Index, nNo, tmpRows, TotalCol, TotalRow, sTop1, LPCW, tmpCommentRows)

        ' Excelコピー画像の倍率
        Call ExCopyPicScaling(emPicW, emPicH, CP)

        ' Excel貼付け画像マージン
        If GetPicStyle1(PageNum) <> 0 Then
            ' PicMarginSetting reads emPicW after ExCopyPicScaling has been called with it, so the
            ' scaling call has to stay ahead of this one.
            Pic_Margin = PicMarginSetting(CP, emPicW)
        ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            ' Both this branch and the default one give 100, since (100 / 100) * 100 is 100; only
            ' a nonzero GetPicStyle1 for the page takes a computed margin.
            Pic_Margin = (100 / 100) * 100
        Else
            Pic_Margin = (100 / 100) * 100
        End If

        ' 枠情報をグローバル変数から取得
        wFlagHeader = GetFlagHeader(PageNum)
        wFlagTitle = GetFlagTitle(PageNum)
        wFlagComment = GetFlagComment(PageNum)
        wFlagFooter = GetFlagFooter(PageNum)

        ' ページ毎版組情報をグローバル変数から取得
        tmpTateNum = GetTateNum(PageNum)
        tmpYokoNum = GetYokoNum(PageNum)
        ' wFlagKeisenShow decides whether an empty comment still gets a ruled line, and it is also
        ' passed on to DrawCommentRTFText.
        wFlagKeisenShow = GetKeisenShow(PageNum)

        ' トータル行数格納
        tmpTotalKosu = cPageAttribute.GetTotalKosu(PageNum - 1)

        ' All drawing below goes to XlsxReport1 on the print preview form. .Pos(x, y, x, y)
        ' selects the single cell at column x, row y, and its Canvas receives the picture and tag
        ' images.
        With cPrinterSetting.PrintPreviewForm.XlsxReport1
            ' y2 starts at row 0 and x1 at column 0. The header flag, sTop1 and LPCW checks below
            ' can move them to row 2 or 1 and column 1 before any cell is placed.
            y2 = 0
            x1 = 0
            ' ヘッダー表示
            If wFlagHeader = True Then
                ' The header text is drawn only when the page has some, but the outer line is
                ' drawn whenever the header flag is on, at column IntWk0, row 0, with height
                ' GetHeadH.
                If HeaderArray(PageNum) <> String.Empty Then
                    Call DrawHeaderRTFText(IntWk0, 0, PageNum, HFW, CP)
                End If

                Call DrawHeaderOuterLine(CP, PageNum, IntWk0, 0, HFW, GetHeadH(PageNum), Index, tmpTotalSheetNum, PreTotalRow)

                'VB6.0だとRectangleで再描画されるから？とにかくバッチリ良いのでY座標を１つ増やす
                y2 = 2 '１はヘッダーに合わせてしまうと境界線が２本に見える為
                'ヘッダー幅に合わせる為、開始位置をずらして描画している為です。（見栄えの問題を適当にごまかした）
                'エクセルに貼付け時、左端に貼付けを行うための処理
                If LPCW <> 0 Then
                    x1 = 1
                End If
            Else
                If sTop1 <> 0 Then
                    ' Without a header, cells start on row 1 only when sTop1 is non-zero,
                    ' and on row 0 otherwise.
                    y2 = 1
                End If
                'エクセルに貼付け時、左端に貼付けを行うための処理
                If LPCW <> 0 Then x1 = 1
            End If
            'プレビュー画面に見栄えのため、タイトル幅とヘッダー幅をあわせる。
            'しかし、見栄えのためだけに幅が変わって少し見にくい。
            y1 = y2
            ' y1 and x1 keep the grid origin: the column-first branch resets y2 to y1 after each
            ' column, and the row-first branch resets x to x1 after each row.
            x = x1

            ' FlagTYArray picks the fill order. True fills column by column, with the inner loop
            ' walking down the rows of one column. False fills row by row.
            If FlagTYArray = True Then
                ' 版組縦
                For YokoPrint = 0 To (tmpYokoNum - 1)
                    ' ArrayNum numbers the cells from 1 down each column, offset by what
                    ' GetTotalKosu returned for PageNum - 1. With tmpTateNum = 3 and tmpTotalKosu
                    ' = 6, the cell at YokoPrint 1, TatePrint 2 is 1 * 3 + 2 + 1 + 6 = 12.
                    For TatePrint = 0 To (tmpTateNum - 1)

                        ' タイトルバーの描画
                        ArrayNum = YokoPrint * tmpTateNum + TatePrint + 1 + tmpTotalKosu

                        ' The title bar takes 2 rows. Its frame is drawn at y2 even when
                        ' TitleArray has no text, and then y2 moves down 2 to the picture row.
                        If wFlagTitle = True Then

                            If TitleArray(ArrayNum) <> String.Empty Then
                                Call DrawTitleRTFText(x, y2, ArrayNum, PageNum, TCW, TmH, CP)
                            End If

                            Call DrawTitleOuterLine(CP, PageNum, x, y2, TCW, TmH)
                            y2 = y2 + 2
                        End If


                        ' ピクチャボックスの表示

                        Pic_Info = PicArray(ArrayNum)
                        ' A cell counts as filled when its PicArray entry is non-empty or
                        ' PicIncludeAlphaBlendObject reports an object for it; otherwise only
                        ' DrawYohaku runs for the picture area.
                        If Pic_Info <> String.Empty OrElse PicIncludeAlphaBlendObject(0, ArrayNum, CP) Then

                            ' For Excel save output nothing is painted here. SetExcelSavePicInfo
                            ' gets row PreTotalRow + y2, the page row offset by PreTotalRow, and
                            ' column x, along with the scaled emPicW and emPicH.
                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                Call SetExcelSavePicInfo(Index, ArrayNum, tmpTotalSheetNum, PreTotalRow + y2, x, emPicW, emPicH)
                            Else
                                ' picboxの大きさと座標を決める
                                Call ExCopyPicDraw(CW, CH, PT, PL, emPicW, emPicH, Pic_Margin, ArrayNum, CP)
                                ' CW, CH, PT and PL are handed to ExCopyPicDraw and then
                                ' PreviewPicPositioning before the draw call reads them. CW and PT
                                ' are scaled by CMillToTwipX, CH and PL by CMillToTwipY, and each
                                ' result is rounded with CInt.
                                Call PreviewPicPositioning(CW, CH, PT, PL, emPicW, emPicH, ArrayNum)

                                ' When ExCopyPicture is Nothing after these calls, the cell keeps
                                ' only the frame drawn below and gets no image.
                                If ExCopyPicture IsNot Nothing Then
                                    .Pos(x, y2, x, y2).Canvas.Draw( _
                                        ExCopyPicture, CInt(CW * CMillToTwipX), _
                                        CInt(CH * CMillToTwipY), CInt(PT * CMillToTwipX), _
                                        CInt(PL * CMillToTwipY), True)
                                End If
                            End If

                        Else
                            ' 余白(POIの端)部分に枠を描画する"用にデータのみだが..."
                            Call DrawYohaku(x, y2, PageNum, ArrayNum)
                        End If

                        ' The picture frame and ExCopyPicTagDraw are called for every cell, filled
                        ' or empty, in every output mode. The tag image uses CW, CH, PT and PL as
                        ' they stand after ExCopyPicTagDraw.
                        Call DrawPicBoxOuterLine(CP, PageNum, x, y2, emPicW, emPicH)

                        Call ExCopyPicTagDraw(CW, CH, PT, PL, emPicW, emPicH, ArrayNum, CP)

                        If ExCopyPicTag IsNot Nothing Then
                            .Pos(x, y2, x, y2).Canvas.Draw( _
                                ExCopyPicTag, CInt(CW * CMillToTwipX), _
                                CInt(CH * CMillToTwipY), CInt(PT * CMillToTwipX), _
                                CInt(PL * CMillToTwipY), True)
                        End If

                        ' 再描画用ポジションのセット
                        x2 = x
                        ' y3 and x2 keep the picture's cell for the redraw at the end of this
                        ' cell, because y2 is about to move past the picture and the comment.
                        y3 = y2
                        ' The picture block takes tmpRows + 2 rows, so y2 now points at the
                        ' comment row.
                        y2 = y2 + tmpRows + 2

                        ' コメント描画
                        If wFlagComment = True Then
                            ' A non-empty comment is drawn as text. An empty one gets only
                            ' DrawLine, and only when ruled lines are on and the output is not
                            ' Excel save. The comment frame is drawn in both cases.
                            If Not IsCommentEmpty(ArrayNum) Then
                                Call DrawCommentRTFText(x, y2, emtmpRows(Index)(PageNum), ArrayNum, PageNum, wFlagKeisenShow, TCW, CmH, CP)
                            ElseIf wFlagKeisenShow = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                Call DrawLine(PageNum, ArrayNum, x, y2, CmH, TCW)
                            End If

                            Call DrawCommentOuterLine(CP, PageNum, ArrayNum, x, y2, TCW, CmH, emtmpRows(Index)(PageNum))
                            ' In column order y2 also moves past the comment, by tmpCommentRows +
                            ' 2, so the next cell in the column starts below it.
                            y2 = y2 + tmpCommentRows + 2
                        End If
                        '描画オブジェクトの再描画
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                            ' Drawing objects are redrawn at the saved picture cell only for
                            ' non-Excel-save output, and only after title, picture and comment
                            ' have been handled.
                            VBReportDrawObject(0, x2, y3, ArrayNum, 0, 0)
                        End If
                    Next

                    If YokoPrint = tmpYokoNum Then Exit For

                    ' After each column, x steps 2 columns right and y2 returns to y1, the top row
                    ' of the grid.
                    x = x + 2
                    y2 = y1
                Next

            Else


                ' 版組縦
                For TatePrint = 0 To (tmpTateNum - 1)
                    ' Here ArrayNum numbers the cells from 1 along each row. With tmpYokoNum = 4
                    ' and tmpTotalKosu = 0, the cell at TatePrint 1, YokoPrint 2 is 1 * 4 + 2 + 1
                    ' + 0 = 7.
                    For YokoPrint = 0 To (tmpYokoNum - 1)

                        ' タイトルバーの描画
                        ArrayNum = TatePrint * tmpYokoNum + YokoPrint + 1 + tmpTotalKosu

                        If wFlagTitle = True Then

                            If TitleArray(ArrayNum) <> String.Empty Then
                                Call DrawTitleRTFText(x, y2, ArrayNum, PageNum, TCW, TmH, CP)
                            End If

                            Call DrawTitleOuterLine(CP, PageNum, x, y2, TCW, TmH)
                            y2 = y2 + 2
                        End If

                        ' ピクチャボックスの表示

                        Pic_Info = PicArray(ArrayNum)
                        If Pic_Info <> String.Empty OrElse PicIncludeAlphaBlendObject(0, ArrayNum, CP) Then
                            ' Excel　Save　As　picを選択した場合
                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                Call SetExcelSavePicInfo(Index, ArrayNum, tmpTotalSheetNum, PreTotalRow + y2, x, emPicW, emPicH)
                            Else
                                ' picboxの大きさと座標を決める
                                Call ExCopyPicDraw(CW, CH, PT, PL, emPicW, emPicH, Pic_Margin, ArrayNum, CP)
                                Call PreviewPicPositioning(CW, CH, PT, PL, emPicW, emPicH, ArrayNum)

                                If ExCopyPicture IsNot Nothing Then
                                    .Pos(x, y2, x, y2).Canvas.Draw( _
                                        ExCopyPicture, CInt(CW * CMillToTwipX), _
                                        CInt(CH * CMillToTwipY), CInt(PT * CMillToTwipX), _
                                        CInt(PL * CMillToTwipY), True)
                                End If
                            End If

                        Else
                            ' 余白(POIの端)部分に枠を描画する"用にデータのみだが..."
                            Call DrawYohaku(x, y2, PageNum, ArrayNum)
                        End If

                        Call DrawPicBoxOuterLine(CP, PageNum, x, y2, emPicW, emPicH)

                        Call ExCopyPicTagDraw(CW, CH, PT, PL, emPicW, emPicH, ArrayNum, CP)
                        If ExCopyPicTag IsNot Nothing Then
                            .Pos(x, y2, x, y2).Canvas.Draw( _
                                ExCopyPicTag, CInt(CW * CMillToTwipX), _
                                CInt(CH * CMillToTwipY), CInt(PT * CMillToTwipX), _
                                CInt(PL * CMillToTwipY), True)
                        End If
                        '再描画用ポジションのセット
                        x2 = x
                        y3 = y2
                        'ピクチャーの下に高さ指定のカラ行を入れてある場合、
                        ' ２行目以降にタイトル、コメントが表示できない
                        y2 = y2 + tmpRows + 2

                        ' コメント描画
                        If wFlagComment = True Then
                            If Not IsCommentEmpty(ArrayNum) Then
                                Call DrawCommentRTFText(x, y2, emtmpRows(Index)(PageNum), ArrayNum, PageNum, wFlagKeisenShow, TCW, CmH, CP)
                            ElseIf wFlagKeisenShow = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                Call DrawLine(PageNum, ArrayNum, x, y2, CmH, TCW)
                            End If

                            ' Unlike the column order, y2 is not moved past the comment here. The
                            ' row step after the inner loop adds tmpCommentRows + 2 once for the
                            ' whole row.
                            Call DrawCommentOuterLine(CP, PageNum, ArrayNum, x, y2, TCW, CmH, emtmpRows(Index)(PageNum))
                        End If

                        ' The next cell in the row starts 2 columns to the right.
                        x = x + 2

                        If wFlagTitle = True Then
                            ' Rolls y2 back to the top of the row so the next cell in the row
                            ' starts level with this one. This cell added 2 for the title and
                            ' tmpRows + 2 for the picture. The comment block added nothing
                            ' to y2 in this ordering.
                            y2 = y2 - (tmpRows + 2 + 2)
                        Else
                            y2 = y2 - (tmpRows + 2)
                        End If

                        '描画オブジェクトの再描画
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                            VBReportDrawObject(0, x2, y3, ArrayNum, 0, 0)
                        End If
                    Next
                    ' プレビュー時複数行描画'
                    If TatePrint = tmpTateNum Then Exit For

                    ' After each row, x returns to the start column x1, and y2 moves down one full
                    ' cell height, which depends on which of title and comment are shown.
                    x = x1
                    If wFlagTitle = True Then
                        If wFlagComment = True Then
                            ' Moves down one full cell row: 2 for the title, tmpRows + 2 for
                            ' the picture and tmpCommentRows + 2 for the comment. With
                            ' tmpRows = 10 and tmpCommentRows = 3 that is 3 + 10 + 2 + 4 =
                            ' 19 rows.
                            y2 = y2 + tmpCommentRows + (tmpRows + 2 + 4)
                        Else
                            y2 = y2 + (tmpRows + 2 + 2)
                        End If
                    Else
                        If wFlagComment = True Then
                            y2 = y2 + tmpCommentRows + (tmpRows + 2 + 2)
                        Else
                            ' With neither title nor comment a row is only the picture block: with
                            ' tmpRows = 10, y2 moves 12 rows.
                            y2 = y2 + (tmpRows + 2)
                        End If
                    End If

                Next
            End If
            ' フッター表示
            If wFlagFooter = True Then
                If FooterArray(PageNum) <> String.Empty Then
                    ' The footer goes on the last row, TotalRow - 1, in column IntWk0. The
                    ' header uses row 0 of the same column.
                    Call DrawFooterRTFText(IntWk0, TotalRow - 1, PageNum, HFW, CP)
                End If

                ' The footer frame is drawn whenever the footer flag is on, even when FooterArray
                ' has no text for the page.
                Call DrawFooterOuterLine(CP, PageNum, IntWk0, TotalRow - 1, HFW, GetFootH(PageNum), Index, tmpTotalSheetNum, PreTotalRow)
            End If
        End With
    End Sub

    ' 版組：横3
    Private Sub Layout4Drawing(ByVal Index As Integer, ByVal CP As cPrinterSetting.vbReportOutPut, ByVal PageNum As Integer, ByVal nNo As Integer, _
                        ByVal IntWk0 As Integer, ByVal TCW As Single, ByVal CmH As Single, ByVal TmH As Single, _
                        ByVal HFW As Single, ByVal tmpTotalSheetNum As Integer, ByVal PreTotalRow As Integer)

        ' Layout4Drawing places each cell's picture first, the title bar below the picture, and
        ' the comment below the title. Setup, header, footer, fill order and ArrayNum numbering
        ' are the same as in Layout3Drawing; only the vertical order inside a cell and the y2
        ' steps that follow from it differ.
        Dim x1 As Integer
        Dim y1 As Integer
        Dim y2 As Integer
        Dim x As Integer
        Dim x2 As Integer
        Dim y3 As Integer
        Dim ArrayNum As Integer
        Dim Pic_Info As String
        Dim CW As Single 'picbox幅
        Dim CH As Single 'picbox高さ
        Dim PT As Single 'picboxのツイップ
        Dim PL As Single 'picboxのツイップ
        Dim LPCW As Single '印刷可能なページ幅
        Dim Pic_Margin As Integer
        Dim wFlagHeader As Boolean
        Dim wFlagTitle As Boolean
        Dim wFlagComment As Boolean
        Dim wFlagFooter As Boolean
        Dim tmpTateNum As Integer
        Dim tmpYokoNum As Integer
        Dim wFlagKeisenShow As Boolean
        Dim tmpTotalKosu As Integer
        Dim TatePrint As Integer
        Dim YokoPrint As Integer
        Dim sTop1 As Single
        Dim tmpRows As Integer
        Dim tmpCommentRows As Integer
        Dim TotalCol As Integer
        Dim TotalRow As Integer

        ' Excel貼付け用　情報取得
        GetExcelVar(Index, nNo, tmpRows, TotalCol, TotalRow, sTop1, LPCW, tmpCommentRows)

        ' Excelコピー画像の倍率
        Call ExCopyPicScaling(emPicW, emPicH, CP)

        ' Excel貼付け画像マージン
        If GetPicStyle1(PageNum) <> 0 Then
            ' Same margin choice as in Layout3Drawing: 100 unless GetPicStyle1 is nonzero for the
            ' page.
            Pic_Margin = PicMarginSetting(CP, emPicW)
        ElseIf CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            Pic_Margin = (100 / 100) * 100
        Else
            Pic_Margin = (100 / 100) * 100
        End If

        ' 枠情報をグローバル変数から取得
        wFlagHeader = GetFlagHeader(PageNum)
        wFlagTitle = GetFlagTitle(PageNum)
        wFlagComment = GetFlagComment(PageNum)
        wFlagFooter = GetFlagFooter(PageNum)

        ' ページ毎版組情報をグローバル変数から取得
        tmpTateNum = GetTateNum(PageNum)
        tmpYokoNum = GetYokoNum(PageNum)
        wFlagKeisenShow = GetKeisenShow(PageNum)

        ' トータル行数格納
        tmpTotalKosu = cPageAttribute.GetTotalKosu(PageNum - 1)

        With cPrinterSetting.PrintPreviewForm.XlsxReport1
            y2 = 0
            x1 = 0
            ' ヘッダー表示
            If wFlagHeader = True Then
                If HeaderArray(PageNum) <> String.Empty Then
                    Call DrawHeaderRTFText(IntWk0, 0, PageNum, HFW, CP)
                End If

                Call DrawHeaderOuterLine(CP, PageNum, IntWk0, 0, HFW, GetHeadH(PageNum), Index, tmpTotalSheetNum, PreTotalRow)

                'VB6.0だとRectangleで再描画されるから？とにかくバッチリ良いのでY座標を１つ増やす
                y2 = 2 '１はヘッダーに合わせてしまうと境界線が２本に見える為
                'ヘッダー幅に合わせる為、開始位置をずらして描画している為です。（見栄えの問題を適当にごまかした）
                'エクセルに貼付け時、左端に貼付けを行うための処理
                If LPCW <> 0 Then
                    x1 = 1
                End If
            Else
                If sTop1 <> 0 Then
                    y2 = 1
                End If
                'エクセルに貼付け時、左端に貼付けを行うための処理
                If LPCW <> 0 Then x1 = 1
            End If
            'プレビュー画面に見栄えのため、タイトル幅とヘッダー幅をあわせる。
            'しかし、見栄えのためだけに幅が変わって少し見にくい。
            y1 = y2
            x = x1

            If FlagTYArray = True Then
                ' 版組縦
                For YokoPrint = 0 To (tmpYokoNum - 1)
                    For TatePrint = 0 To (tmpTateNum - 1)

                        ' The PicArray entry is read right after ArrayNum because in this layout
                        ' the picture is the first block of the cell, drawn at the cell's top row
                        ' y2.
                        ArrayNum = YokoPrint * tmpTateNum + TatePrint + 1 + tmpTotalKosu
                        Pic_Info = PicArray(ArrayNum)

                        ' ピクチャボックスの表示
                        If Pic_Info <> String.Empty OrElse PicIncludeAlphaBlendObject(0, ArrayNum, CP) Then


                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                Call SetExcelSavePicInfo(Index, ArrayNum, tmpTotalSheetNum, PreTotalRow + y2, x, emPicW, emPicH)
                            Else
                                ' picboxの大きさと座標を決める
                                Call ExCopyPicDraw(CW, CH, PT, PL, emPicW, emPicH, Pic_Margin, ArrayNum, CP)
                                Call PreviewPicPositioning(CW, CH, PT, PL, emPicW, emPicH, ArrayNum)

                                If ExCopyPicture IsNot Nothing Then
                                    .Pos(x, y2, x, y2).Canvas.Draw( _
                                        ExCopyPicture, CInt(CW * CMillToTwipX), _
                                        CInt(CH * CMillToTwipY), CInt(PT * CMillToTwipX), _
                                        CInt(PL * CMillToTwipY), True)
                                End If
                            End If

                        Else
                            ' 余白(POIの端)部分に枠を描画する"用にデータのみだが..."
                            Call DrawYohaku(x, y2, PageNum, ArrayNum)
                        End If

                        Call DrawPicBoxOuterLine(CP, PageNum, x, y2, emPicW, emPicH)

                        Call ExCopyPicTagDraw(CW, CH, PT, PL, emPicW, emPicH, ArrayNum, CP)
                        If ExCopyPicTag IsNot Nothing Then
                            .Pos(x, y2, x, y2).Canvas.Draw( _
                                ExCopyPicTag, CInt(CW * CMillToTwipX), _
                                CInt(CH * CMillToTwipY), CInt(PT * CMillToTwipX), _
                                CInt(PL * CMillToTwipY), True)
                        End If

                        '再描画用ポジションのセット
                        x2 = x
                        y3 = y2
                        ' y2 moves past the picture's tmpRows + 2 rows to the row where the title
                        ' bar goes.
                        y2 = y2 + tmpRows + 2

                        ' タイトルバーの描画
                        If wFlagTitle = True Then
                            If TitleArray(ArrayNum) <> String.Empty Then
                                Call DrawTitleRTFText(x, y2, ArrayNum, PageNum, TCW, TmH, CP)
                            End If

                            Call DrawTitleOuterLine(CP, PageNum, x, y2, TCW, TmH)

                            ' コメント描画
                            If wFlagComment = True Then
                                ' With title and comment, y2 steps 2 past the title, the comment
                                ' is drawn, and y2 steps tmpCommentRows + 2 past it. With a title
                                ' only, it steps just the 2 title rows. With tmpRows = 10 and
                                ' tmpCommentRows = 3, one cell with both takes 12 + 2 + 5 = 19
                                ' rows.
                                y2 = y2 + 2

                                If Not IsCommentEmpty(ArrayNum) Then
                                    Call DrawCommentRTFText(x, y2, emtmpRows(Index)(PageNum), ArrayNum, PageNum, wFlagKeisenShow, TCW, CmH, CP)
                                ElseIf wFlagKeisenShow = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    Call DrawLine(PageNum, ArrayNum, x, y2, CmH, TCW)
                                End If

                                Call DrawCommentOuterLine(CP, PageNum, ArrayNum, x, y2, TCW, CmH, emtmpRows(Index)(PageNum))

                                y2 = y2 + tmpCommentRows + 2
                            Else
                                y2 = y2 + 2
                            End If
                        Else
                            ' コメント描画
                            If wFlagComment = True Then
                                ' Without a title, the comment sits directly under the picture,
                                ' and y2 moves past its tmpCommentRows + 2 rows so the next cell
                                ' in the column starts below it.
                                If Not IsCommentEmpty(ArrayNum) Then
                                    Call DrawCommentRTFText(x, y2, emtmpRows(Index)(PageNum), ArrayNum, PageNum, wFlagKeisenShow, TCW, CmH, CP)
                                ElseIf wFlagKeisenShow = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    Call DrawLine(PageNum, ArrayNum, x, y2, CmH, TCW)
                                End If

                                Call DrawCommentOuterLine(CP, PageNum, ArrayNum, x, y2, TCW, CmH, emtmpRows(Index)(PageNum))

                                y2 = y2 + tmpCommentRows + 2
                            End If
                        End If

                        '描画オブジェクトの再描画
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                            VBReportDrawObject(0, x2, y3, ArrayNum, 0, 0)
                        End If
                    Next

                    If YokoPrint = tmpYokoNum Then Exit For

                    ' After each column, x steps 2 columns right and y2 returns to the grid's top
                    ' row y1.
                    x = x + 2
                    y2 = y1
                Next

            Else


                ' 版組縦
                For TatePrint = 0 To (tmpTateNum - 1)
                    For YokoPrint = 0 To (tmpYokoNum - 1)

                        ArrayNum = TatePrint * tmpYokoNum + YokoPrint + 1 + tmpTotalKosu
                        Pic_Info = PicArray(ArrayNum)

                        ' ピクチャボックスの表示
                        If Pic_Info <> String.Empty OrElse PicIncludeAlphaBlendObject(0, ArrayNum, CP) Then

                            If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                Call SetExcelSavePicInfo(Index, ArrayNum, tmpTotalSheetNum, PreTotalRow + y2, x, emPicW, emPicH)
                            Else
                                ' picboxの大きさと座標を決める
                                Call ExCopyPicDraw(CW, CH, PT, PL, emPicW, emPicH, Pic_Margin, ArrayNum, CP)
                                Call PreviewPicPositioning(CW, CH, PT, PL, emPicW, emPicH, ArrayNum)

                                If ExCopyPicture IsNot Nothing Then
                                    .Pos(x, y2, x, y2).Canvas.Draw( _
                                        ExCopyPicture, CInt(CW * CMillToTwipX), _
                                        CInt(CH * CMillToTwipY), CInt(PT * CMillToTwipX), _
                                        CInt(PL * CMillToTwipY), True)
                                End If
                            End If
                        Else
                            ' 余白(POIの端)部分に枠を描画する"用にデータのみだが..."
                            Call DrawYohaku(x, y2, PageNum, ArrayNum)
                        End If
                        Call DrawPicBoxOuterLine(CP, PageNum, x, y2, emPicW, emPicH)

                        Call ExCopyPicTagDraw(CW, CH, PT, PL, emPicW, emPicH, ArrayNum, CP)
                        If ExCopyPicTag IsNot Nothing Then
                            .Pos(x, y2, x, y2).Canvas.Draw( _
                                ExCopyPicTag, CInt(CW * CMillToTwipX), _
                                CInt(CH * CMillToTwipY), CInt(PT * CMillToTwipX), _
                                CInt(PL * CMillToTwipY), True)
                        End If

                        '再描画用ポジションのセット
                        x2 = x
                        y3 = y2
                        'ピクチャーの下に高さ指定のカラ行を入れてある場合、
                        ' ２行目以降にタイトル、コメントが表示できない
                        y2 = y2 + tmpRows + 2
                        ' タイトルバーの描画
                        If wFlagTitle = True Then
                            If TitleArray(ArrayNum) <> String.Empty Then
                                Call DrawTitleRTFText(x, y2, ArrayNum, PageNum, TCW, TmH, CP)
                            End If

                            Call DrawTitleOuterLine(CP, PageNum, x, y2, TCW, TmH)

                            ' コメント描画
                            If wFlagComment = True Then
                                ' In row order the comment is drawn 2 rows below the title row,
                                ' but y2 is not moved past the comment; the row step after the
                                ' inner loop covers it.
                                y2 = y2 + 2

                                If Not IsCommentEmpty(ArrayNum) Then
                                    Call DrawCommentRTFText(x, y2, emtmpRows(Index)(PageNum), ArrayNum, PageNum, wFlagKeisenShow, TCW, CmH, CP)
                                ElseIf wFlagKeisenShow = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    Call DrawLine(PageNum, ArrayNum, x, y2, CmH, TCW)
                                End If

                                Call DrawCommentOuterLine(CP, PageNum, ArrayNum, x, y2, TCW, CmH, emtmpRows(Index)(PageNum))
                            End If
                        Else
                            ' コメント描画
                            If wFlagComment = True Then
                                If Not IsCommentEmpty(ArrayNum) Then
                                    Call DrawCommentRTFText(x, y2, emtmpRows(Index)(PageNum), ArrayNum, PageNum, wFlagKeisenShow, TCW, CmH, CP)
                                ElseIf wFlagKeisenShow = True And CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                                    Call DrawLine(PageNum, ArrayNum, x, y2, CmH, TCW)
                                End If

                                Call DrawCommentOuterLine(CP, PageNum, ArrayNum, x, y2, TCW, CmH, emtmpRows(Index)(PageNum))
                            End If
                        End If

                        x = x + 2

                        If wFlagTitle = True Then
                            If wFlagComment = True Then
                                ' Undoes only what this cell added: tmpRows + 2 for the
                                ' picture plus the 2 added before the comment. The comment height
                                ' itself was never added in this ordering.
                                y2 = y2 - (tmpRows + 2 + 2)
                            Else
                                ' With a title and no comment, only the picture's tmpRows + 2 was
                                ' added to y2, so only that is undone. The title's 2 rows were
                                ' never added.
                                y2 = y2 - (tmpRows + 2)
                            End If
                        Else
                            ' Without a title, only the picture's tmpRows + 2 was added, whether
                            ' or not a comment was drawn, so that brings y2 back to the cell's top
                            ' row.
                            y2 = y2 - (tmpRows + 2)
                        End If

                        '描画オブジェクトの再描画
                        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
                            VBReportDrawObject(0, x2, y3, ArrayNum, 0, 0)
                        End If
                    Next
                    ' プレビュー時複数行描画'
                    If TatePrint = tmpTateNum Then Exit For
                    ' After each row, x returns to x1 and y2 drops one full cell height.
                    x = x1
                    If wFlagTitle = True Then
                        If wFlagComment = True Then
                            ' Same full-row height as the title-above layout: picture
                            ' tmpRows + 2, title 2, comment tmpCommentRows + 2.
                            y2 = y2 + tmpCommentRows + (tmpRows + 2 + 4)
                        Else
                            y2 = y2 + (tmpRows + 2 + 2)
                        End If
                    Else
                        If wFlagComment = True Then
                            y2 = y2 + tmpCommentRows + (tmpRows + 2 + 2)
                        Else
                            ' With neither title nor comment, a row is just the picture block:
                            ' with tmpRows = 10, y2 moves 12 rows.
                            y2 = y2 + (tmpRows + 2)
                        End If
                    End If

                Next
            End If
            ' フッター表示
            If wFlagFooter = True Then
                If FooterArray(PageNum) <> String.Empty Then
                    Call DrawFooterRTFText(IntWk0, TotalRow - 1, PageNum, HFW, CP)
                End If

                Call DrawFooterOuterLine(CP, PageNum, IntWk0, TotalRow - 1, HFW, GetFootH(PageNum), Index, tmpTotalSheetNum, PreTotalRow)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds the work folder path from m_AlbumDataParentFolderPath, a separator if the path has no
    ''' trailing one, and "work". It creates the folder if missing and returns the path with a
    ''' trailing m_strPathSeparatorChar. The parent path must be non-empty, since Substring(Length -
    ''' 1, 1) on an empty string throws ArgumentOutOfRangeException.
    ''' </summary>
    Private Function MakeExcelSaveTempFolder() As String
        Dim strFolder As String = m_AlbumDataParentFolderPath

        ' パス末尾にセパレータがなければ追加する'
        If strFolder.Substring(strFolder.Length - 1, 1) <> m_strPathSeparatorChar Then
            strFolder = strFolder & m_strPathSeparatorChar
        End If

        strFolder = strFolder & "work"

        ' 作業用フォルダがなければ作成する'
        If My.Computer.FileSystem.DirectoryExists(strFolder) = False Then
            ' My.Computer.FileSystem.CreateDirectory also creates any missing parent folders on
            ' the way.
            My.Computer.FileSystem.CreateDirectory(strFolder)
        End If

        ' パス末尾にセパレータを追加する'
        strFolder = strFolder & m_strPathSeparatorChar

        Return strFolder
    End Function

    ''' <summary>
    ''' Deletes the folder and everything inside it. Any exception is caught and discarded, so a
    ''' folder that cannot be removed stays in place and the caller is not told.
    ''' </summary>
    Private Sub DeleteExcelSaveTempFolder(ByVal strFolderPath As String)
        Try
            If My.Computer.FileSystem.DirectoryExists(strFolderPath) Then

                My.Computer.FileSystem.DeleteDirectory(strFolderPath, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Renders the picture at strSrcFilePath into a bitmap handle with MakeExcelSaveBitmap, writes
    ''' it as a JPEG at strSaveFilePath with resolution Res, and then frees the handle. W and H are
    ''' ByRef here and handed straight to MakeExcelSaveBitmap.
    ''' </summary>
    Private Sub SaveExcelSaveBitmap(ByVal strSrcFilePath As String, ByVal strSaveFilePath As String, ByRef W As Integer, _
                                        ByRef H As Integer, ByVal tmpExcelSavePicInfo As ExcelSavePicInfo, _
                                        ByVal Res As Integer, ByVal CorrectRatio As Single, _
                                        ByVal CellWidth As Single, ByVal CellHeight As Single)

        Dim hDib As Integer = MakeExcelSaveBitmap(strSrcFilePath, W, H, tmpExcelSavePicInfo, CorrectRatio, CellWidth, CellHeight)

        ' 既存のファイルを削除する
        Try
            ' An existing file at the target path is deleted first. A failed delete is ignored,
            ' and SaveJpeg still runs against the same path.
            If My.Computer.FileSystem.FileExists(strSaveFilePath) Then
                My.Computer.FileSystem.DeleteFile(strSaveFilePath)
            End If
        Catch ex As Exception

        End Try

        '----------- JPEG形式で保存 -------------------------
        cDrawPicture.SaveJpeg(strSaveFilePath, hDib, Res, 95, cDrawPicture.EnumSubSampling.MM_422)

        ' hDib is released right after the save, so it must not be used past this point.
        cAPIFunctions.DeleteObject(hDib)
    End Sub

    ''' <summary>
    ''' Returns the first yoko text box of one picture that qualifies, or Nothing. Keys in
    ''' tempAlbumcolYokoTextBox are (PicNum - 1) * 1000 + n + 1 as a string, so picture 3 is
    ''' searched as "2001", "2002" and so on for n = 0, 1 and up.
    ''' </summary>
    Private Function GetSATUEIBIFontBorderedYokoTextBoxObject(ByVal tmpExcelSavePicInfo As ExcelSavePicInfo) As cTextBox
        Dim TextBox As cTextBox
        Dim n As Integer
        Dim AlbumIndex As Integer
        Dim YokoTextBoxCount As Integer

        ' The group index is mapped to an album index. YokoTextBoxCount, read from slot 0 of that
        ' album for this picture, bounds the search, and a count of 0 returns Nothing.
        AlbumIndex = cAlbumMultiShow.GetAlbumIndex(tmpExcelSavePicInfo.GroupIndex)

        'yoko_textbox
        YokoTextBoxCount = cAlbumMultiShow.tempAlbumYokoTextBoxArray(AlbumIndex)(0)(tmpExcelSavePicInfo.PicNum)

        TextBox = Nothing

        '最上位のテキストオブジェクトのみ調査するためデータ数１０００とは関係なし
        If m_FlagSATUEIBIExcelSaveAsPic Then
            For n = 0 To YokoTextBoxCount - 1
                TextBox = DirectCast(cAlbumMultiShow.tempAlbumcolYokoTextBox(AlbumIndex)(0)(CStr((tmpExcelSavePicInfo.PicNum - 1) * 1000 + n + 1)), cTextBox)
                If TextBox Is Nothing = False Then
                    If TextBox.PicInfo = True Then
                        Return TextBox
                    Else
                        TextBox = Nothing
                    End If
                End If
            Next n
        Else
            For n = 0 To YokoTextBoxCount - 1
                TextBox = DirectCast(cAlbumMultiShow.tempAlbumcolYokoTextBox(AlbumIndex)(0)(CStr((tmpExcelSavePicInfo.PicNum - 1) * 1000 + n + 1)), cTextBox)
                If TextBox Is Nothing = False Then
                    '############## Add SATUEI-B ##############
                    '写真縁付きのテキストを優先してスタンプ処理を行う
                    If TextBox.PicInfo And TextBox.FlagBordered Then
                        m_FlagSATUEIBIExcelSaveAsPic = True
                        Return TextBox
                    Else
                        TextBox = Nothing
                    End If
                End If
            Next n
        End If

        ' Reached only when no box matched. TextBox is Nothing here, since every non-matching box
        ' was cleared and a lookup that returned Nothing left it so.
        Return TextBox
    End Function

End Module
