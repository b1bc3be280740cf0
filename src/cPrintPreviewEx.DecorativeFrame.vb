' Builds Excel export decorations for an album: horizontal ruled lines drawn as grouped line
' shapes beside a picture's columns, and a decorative frame image set as the first sheet's center
' header picture. The ruled-line routine keeps a Static flag across calls. Once one call copies
' its line group to the clipboard, later calls for pages meeting the same condition paste and move
' that group instead of drawing it again, and they fall back to drawing when the paste fails. The
' frame routine calls GetDecorativeFrameJpegFile to re-encode the frame file as a temporary JPEG
' before giving its path to Excel. COM objects are released with MRComObject after use.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing

Partial Module cPrintPreviewEx

    Public Const A As Double = -0.014158165 '原本画像の縁から、白紙の縁までを１としたときの、原本画像の縁の値(負)
    ''' <summary>
    ''' Inside 罫線描画 the parameter C hides this constant, so C there is always the column-count
    ''' argument.
    ''' </summary>
    Public Const C As Double = -0.008069336 'アルバム全体の縁から、原本の縁までを１としたときの、原本の縁の値(負)


    ''' <summary>
    ''' 罫線部分を描画するルーチン（Excel保存用)
    ''' </summary>
    ''' <param name="xlApp" >ExcelのApplication</param>
    ''' <param name="xlSheet">エクセルシート</param>
    ''' <param name="xlCells">Excelリスト</param>
    ''' <param name="C">用紙に配置されている列数</param>
    ''' <param name="R">開始行</param>
    ''' <param name="r3">最終行</param>
    ''' <param name="RR">行の高さ <see cref="GetPicFPos"/>で取得できる △Fv の値</param>
    ''' <param name="ColTC">列数追加分</param>
    ''' <param name="PicNum">対象用紙となる行（絶対行ではなく、1ページ目の行は0,2ページ目は 1,…) </param>
    ''' <param name="tmpFlagComment">コメントの有無</param>
    ''' <param name="tmpFlagKeisenShow">罫線の有無</param>
    ''' <param name="FlagMamezuDrawBreak"></param>
    ''' <param name="myRectF">原本の位置を表す構造体</param>
    Public Sub 罫線描画(ByVal xlApp As Excel.Application, _
                            ByVal xlSheet As Excel.Worksheet, _
                            ByVal xlCells As Excel.Range, _
                            ByVal C As Integer, _
                            ByVal R As Integer, _
                            ByVal r3 As Integer, _
                            ByVal RR As Single, _
                            ByVal ColTC As Integer, _
                            ByVal PicNum As Integer, _
                            ByVal tmpFlagComment As Boolean, _
                            ByVal tmpFlagKeisenShow As Boolean, _
                            ByVal FlagMamezuDrawBreak As Boolean, ByVal myRectF As cPrinterSetting.RectFEx, _
                            ByVal ExcelVersion As Single)

        ' Returns before any Excel object is touched, so the Static paste flag keeps its previous
        ' value.
        If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType = cPublicVar.EnumExcelSaveCommentType.MM_Separate Then
            Return
        End If

        ' Static, so it keeps its value between calls. True means a line group from an earlier
        ' call is on the clipboard; it is set when a group is copied and cleared when a paste
        ' fails.
        Static xlMamezuPasteFlag As Boolean

        '   作図を行う場合
        Dim _xlAf As Single '2009.12.10
        Dim _xlDiv As Single

        Dim IL As Integer

        ' _xlHeight holds the width of the start column (Range.Width), used with _xlLeft to find
        ' that column's right edge.
        Dim _xlTF, _xlLeft, _xlHeight, xlBottom As Single
        Dim xlAf, xlMR, xlMC As Single

        Dim Ae As Single

        Dim xlDr As Single
        Dim Count As Integer
        Dim ShapeLine As Object = Nothing
        Dim shLine As Object
        Dim xlRRange As Excel.Range = Nothing
        Dim xlCRange As Excel.Range = Nothing
        Dim xlARange As Excel.Range = Nothing
        Dim xlShapes As Excel.Shapes
        Dim xlSelection As Object = Nothing
        Dim shColor1, shColor2 As Object

        Dim strHairSouKey() As Object = Nothing '複数罫線をグループ化する場合の、キーの集合
        Dim shShapeR As Object
        Dim shGroupRange As Object = Nothing
        Dim shGroup As Object = Nothing

        Dim KeisenWeight As Single

        ' Nothing is drawn or pasted unless both flags are set.
        If tmpFlagComment And tmpFlagKeisenShow Then
            _xlDiv = 3

            With xlSheet
                '罫線の開始Ｒの列の幅(縁を含む）：１列名分
                xlRRange = xlCells(1, C + ColTC)
                _xlTF = xlRRange.ColumnWidth '罫線の開始Ｒの列の幅(縁を含む）：１列名分
                _xlLeft = xlRRange.Left
                _xlHeight = xlRRange.Width
                MRComObject(xlRRange)

                If C + ColTC = 1 Then
                    Ae = 0
                Else
                    '罫線の開始Ｒの C列目までの幅
                    xlRRange = xlCells(1, 1)                        '最初のセル
                    xlCRange = xlCells(1, C - 1 + ColTC)            '罫線の開始Ｒの C列目
                    xlARange = .Range(xlRRange, xlCRange) '罫線位置のセルから全体の
                    ' Range.Column gives the first column of a range that starts at column 1, so
                    ' Ae is 1 here and the 0.65 * (Ae - 1) term below adds nothing.
                    Ae = xlARange.Column
                    MRComObject(xlRRange)
                    MRComObject(xlCRange)
                    MRComObject(xlARange)
                End If

                If R = 1 Then
                    xlBottom = 0
                Else
                    ' Vertical offset of row R, used as the base y for the lines; it is 0 for the
                    ' first row.
                    xlBottom = GetTotalRowHeight(R, xlSheet)
                End If

                xlRRange = xlCells(R, 1)
                xlCRange = xlCells(r3, 1)
                xlARange = .Range(xlRRange, xlCRange)
                ' Height of rows R through r3; drawing stops once y passes xlBottom + xlDr.
                xlDr = xlARange.Height
                MRComObject(xlRRange)
                MRComObject(xlCRange)
                MRComObject(xlARange)

                If C + ColTC = 1 Then
                    xlAf = 0
                Else
                    xlRRange = xlCells(1, 1)
                    xlCRange = xlCells(1, C - 1 + ColTC)
                    xlARange = .Range(xlRRange, xlCRange)
                    xlAf = xlARange.Width / 6.05 + 0.65 * (Ae - 1)
                    MRComObject(xlRRange)
                    MRComObject(xlCRange)
                    MRComObject(xlARange)
                End If
                ' With Ae = 1 this is the width of the columns before the start column plus the
                ' 3-point inset; e.g. a preceding width of 120 gives xlAf ≈ 19.83 and xlMR = 123.
                xlMR = 6.05 * xlAf + _xlDiv

                If xlMR < 0 Then xlMR = 0

                ' The first line sits one row step RR below the top of row R, and later lines are
                ' RR apart.
                _xlAf = xlBottom + RR

                ' Right end of every line: the start column's right edge minus 4 points (_xlDiv +
                ' 1).
                xlMC = _xlLeft + _xlHeight - (_xlDiv + 1)

                IL = 0

            End With

            ' ★★★ ワークシートオブジェクト変数生成
            Dim SheetObj As Object

            ' Shapes are added to and pasted on the active sheet, not on xlSheet, so both must be
            ' the same sheet for the lines to land where they were measured.
            SheetObj = xlApp.ActiveSheet

            With SheetObj
                ' Pastes only when a group was copied earlier and this page meets the same
                ' condition under which a group is copied below (Mamezu not shown, or no
                ' MamezuPicArray entry).
                If xlMamezuPasteFlag And (Not cPageAttribute.GetMamezuShow(cPageAttribute.GetPicPageNum(PicNum)) Or cAlbumMamezuArray.MamezuPicArray(PicNum) = String.Empty) Then
                    GoTo action_mamezu_paste
                End If

action_mamezu_draw:
                xlShapes = .Shapes

                ' The body runs at least once, so one line is drawn even if the first y is already
                ' past the bottom. For example, xlBottom 0, RR 18 and xlDr 100 give lines at 18,
                ' 36, 54, 72 and 90; then y = 108 ends the loop with IL = 5.
                Do While True
                    ' ★★★ 罫線を描画
                    ShapeLine = xlShapes.AddLine(xlMR, _xlAf, xlMC, _xlAf)
                    shLine = ShapeLine.Line

                    With shLine
                        shColor1 = .ForeColor
                        shColor2 = .BackColor

                        shShapeR = .Parent

                        '線のスタイル
                        .DashStyle = GetExcelKeisenStyle2(cPageAttribute.GetPicPageNum(PicNum), KeisenWeight, ExcelVersion)      '罫線のスタイル

                        .Weight = KeisenWeight
                        .Style = Office.MsoLineStyle.msoLineSingle              '線の形式
                        .Transparency = 0.0     '透過性

                        shColor1.RGB = RGB(0, 0, 0)
                        shColor2.RGB = RGB(255, 255, 255)
                        .Visible = Office.MsoTriState.msoTrue

                        '罫線に名前をつける
                        ReDim Preserve strHairSouKey(IL)
                        strHairSouKey(IL) = shShapeR.name

                    End With

                    MRComObject(shColor1)
                    MRComObject(shColor2)
                    MRComObject(shLine)
                    MRComObject(shShapeR)
                    MRComObject(ShapeLine)

                    '２番目の罫線位置計算
                    _xlAf = _xlAf + RR

                    '罫線数インクリメント
                    IL += 1

                    ' When enabled, stops once the next y passes the top of the original image
                    ' rectangle myRectF.
                    If FlagMamezuDrawBreak Then
                        If _xlAf > myRectF.sTop_Renamed Then
                            Exit Do
                        End If
                    End If

                    ' Ends after passing the block bottom or after 201 lines (IL > 200), which
                    ' bounds the loop when RR is tiny or zero.
                    If Not (_xlAf > xlDr + xlBottom Or IL > 200) Then
                    Else
                        Exit Do
                    End If

                Loop

                MRComObject(xlShapes)

                ' Two or more lines are grouped so they can be copied, moved and layered as one
                ' shape; a single line is handled through its one-item ShapeRange.
                If IL >= 2 Then
                    '罫線をすべて選択する
                    xlShapes = SheetObj.Shapes
                    shGroupRange = xlShapes.Range(strHairSouKey)

                    '選択した罫線をグループ化
                    shGroup = shGroupRange.Group
                    MRComObject(shGroupRange)
                    'グループ化した罫線を一番背面に配置
                    shGroup.ZOrder(Office.MsoZOrderCmd.msoSendToBack)
                Else
                    xlShapes = SheetObj.Shapes
                    shGroup = xlShapes.Range(strHairSouKey)
                    shGroup.ZOrder(Office.MsoZOrderCmd.msoSendToBack)
                End If

                ' Same condition as the paste check: the group is copied and the flag set, so the
                ' next qualifying call pastes instead of redrawing. CutCopyMode = 0 clears any
                ' earlier clipboard mode before the copy.
                If Not cPageAttribute.GetMamezuShow(cPageAttribute.GetPicPageNum(PicNum)) Or cAlbumMamezuArray.MamezuPicArray(PicNum) = String.Empty Then
                    '   罫線をコピー
                    xlMamezuPasteFlag = True
                    shGroup.Select()
                    xlSelection = xlApp.Selection
                    ' xlMove makes the lines move with the cells without resizing.
                    xlSelection.Placement = Excel.XlPlacement.xlMove
                    xlApp.CutCopyMode = 0
                    xlSelection.Copy()
                Else
                    shGroup.Select()
                    xlSelection = xlApp.Selection
                    xlSelection.Placement = Excel.XlPlacement.xlMove
                End If

                MRComObject(ShapeLine)
                MRComObject(xlShapes)
                MRComObject(shGroup)
                MRComObject(xlSelection)
                GoTo action_mamezu_end

action_mamezu_paste:
                'シェイプの数を記録しておく
                xlShapes = SheetObj.Shapes
                ' Shape count before the paste; an unchanged count afterward means nothing was
                ' pasted.
                Count = xlShapes.Count
                MRComObject(xlShapes)

                'ペーストを試みる
                Try
                    SheetObj.Paste()
                Catch ex As Exception
                    '失敗した
                    '作図する
                    GoTo action_mamezu_none
                End Try

                xlSelection = xlApp.Selection
                xlShapes = SheetObj.Shapes
                If xlShapes.Count <> Count Then
                    GoTo action_mamezu_pasted
                End If

' Reached on a thrown paste or an unchanged shape count. Clears the flag and clipboard mode, then
' draws normally, which may copy a fresh group.
action_mamezu_none:
                '失敗
                '作図する
                xlApp.CutCopyMode = 0
                xlMamezuPasteFlag = False
                MRComObject(xlShapes)
                MRComObject(xlSelection)
                GoTo action_mamezu_draw

action_mamezu_pasted:
                MRComObject(xlShapes)
                ' The pasted group goes to the start point the drawing path would use (xlMR,
                ' xlBottom + RR) and is sent behind other shapes.
                ShapeLine = xlSelection
                xlSelection.Placement = Excel.XlPlacement.xlMove
                ShapeLine.Left = xlMR
                ShapeLine.top = _xlAf
                shGroupRange = xlSelection.ShapeRange
                shGroupRange.ZOrder(Office.MsoZOrderCmd.msoSendToBack)

                MRComObject(ShapeLine)
                MRComObject(xlSelection)
                MRComObject(shGroupRange)

action_mamezu_end:
                MRComObject(SheetObj)
            End With

        End If

    End Sub


    ''' <summary>
    ''' 2014/02/18追加（仮）。標準装飾枠の画像ファイルをExcelSave時に作成して、そのパスを返す
    ''' </summary>
    ''' <param name="strFilePath">標準枠の相対パス</param>
    ''' <param name="strFolderPath">相対パスは『相対パスが存在するフォルダ/標準枠のファイル名』</param>
    ''' <returns>標準装飾枠の絶対パス</returns>
    ''' <remarks></remarks>
    Private Function GetDecorativeFrameJpegFile(ByVal strFilePath As String, ByRef strFolderPath As String) As String
        Dim iWidth As Integer
        Dim iHeight As Integer
        Dim iRotate As Integer
        Dim hBmp As Integer
        Dim g As System.Drawing.Graphics
        ' DPI of frmAlbum's screen graphics, written into the JPEG.
        g = frmAlbum.CreateGraphics
        Dim iDpi As Integer = g.DpiX

        g.Dispose()

        'jpg形式で保存します。
        Dim strTempFilePath As String

        Dim strTempFolderPath As String
        '   Get保存用テンポラリフォルダを作成してフルパスを返す
        strTempFolderPath = MakeExcelSaveTempFolder()
        '   Get保存用テンポラリファイル名
        strTempFilePath = strTempFolderPath & "tempzalrazo.jpg"

        Dim iRtn As Integer

        If My.Computer.FileSystem.FileExists(strFilePath) Then
            ' hBmp is checked next; 0 means no bitmap was produced and the JPEG step is skipped.
            iRtn = cDrawPicture.DrawPic(strFilePath, hBmp, 0, 0, False, iHeight, iWidth, iRotate)

            If hBmp <> 0 Then
                If cPrintAttr.DecorativeFrameBitmapMustRotate(cPublicVar.FlagCoverPrintOrientation, iHeight, iWidth) Then
                    Dim hBmpNew As Integer

                    ' The rotated copy replaces the original handle only when Rotate90 returns
                    ' nonzero; otherwise the unrotated bitmap is saved.
                    hBmpNew = cDrawPicture.Rotate90(hBmp, iHeight, iWidth)
                    If hBmpNew Then
                        cAPIFunctions.DeleteObject(hBmp)
                        hBmp = hBmpNew
                    End If
                End If

                'ファイルが存在している場合、消去する
                Try
                    If My.Computer.FileSystem.FileExists(strTempFilePath) Then
                        My.Computer.FileSystem.DeleteFile(strTempFilePath)
                    End If
                Catch
                End Try
                ' Quality 95 with 4:2:2 chroma subsampling; the bitmap handle is freed right after
                ' saving.
                cDrawPicture.SaveJpeg(strTempFilePath, hBmp, iDpi, 95, cDrawPicture.EnumSubSampling.MM_422)
                cAPIFunctions.DeleteObject(hBmp)

            End If
        End If

        ' Folder and path are returned even when the source is missing or no bitmap was made, so
        ' the file at the returned path may not come from this call.
        strFolderPath = strTempFolderPath
        GetDecorativeFrameJpegFile = strTempFilePath
    End Function


    ''' <summary>
    ''' SaveExcelで表装用の装飾枠を画像として貼付
    ''' </summary>
    ''' <param name="xlApp"></param>
    ''' <param name="xlSheets"></param>
    ''' <remarks></remarks>
    Public Sub SetDecorativeFrameForExcel(ByVal xlApp As Excel.Application, ByVal xlSheets As Excel.Sheets)
        '2014/01/20追加
        If cPublicVar.CoverOuterLineIndex = 1 Or cPublicVar.CoverOuterLineIndex = 0 And cPublicVar.m_CoverFrameKind = cPublicVar.EnumFrameKind.MM_RuledLine Then

            ' And binds tighter than Or, so this exits when CoverOuterLineIndex is 1, or when it
            ' is 0 and the frame kind is ruled line.
            Exit Sub

        End If

        Dim strFrameFilePath As String


        '2014/02/18追記
        Dim iHeight As Single
        Dim iRowNum As Integer
        Dim strFolderPath As String
        '2014/02/18追加
        strFrameFilePath = GetDecorativeFrameFilePath()
        ' Leaves the workbook untouched when the frame file is missing.
        If My.Computer.FileSystem.FileExists(strFrameFilePath) = False Then
            Exit Sub
        End If

        iRowNum = 1
        Dim rngView As Excel.Range = Nothing
        Dim rng As Excel.Range = Nothing
        ' Only the first sheet receives the header frame.
        Dim xlSheet As Excel.Worksheet = CType(xlSheets(iRowNum), Excel.Worksheet)

        xlSheet.Activate()
        Dim pageSetup As Object = Nothing
        Dim rngH As Object = Nothing
        pageSetup = xlSheet.PageSetup
        ' CenterHeaderPicture is the graphic printed by the &G code set in CenterHeader below.
        rngH = pageSetup.CenterHeaderPicture

        strFolderPath = String.Empty
        ' strFolderPath receives the temporary folder so it can be deleted later.
        strFrameFilePath = GetDecorativeFrameJpegFile(strFrameFilePath, strFolderPath)

        rngH.FileName = strFrameFilePath

        ' Unlocked so Width and Height below can stretch the picture to the A1:E14 block
        ' independently.
        rngH.LockAspectRatio = False


        ' The temporary folder is removed right after the picture path is assigned, but only when
        ' FlagCoverPrintOrientation is 1.
        If cPublicVar.FlagCoverPrintOrientation = 1 Then
            If My.Computer.FileSystem.DirectoryExists(strFolderPath) Then
                DeleteExcelSaveTempFolder(strFolderPath)
            End If
        End If

        '位置の調整2014/02/20
        rng = xlSheet.Range("A:E")
        rngView = xlSheet.Range("1:1")

        Dim iWidth As Single
        iWidth = rng.Width
        iHeight = rngView.RowHeight
        ' Row 1's height times 14, e.g. 15-point rows give 210 points, which covers rows 1 to 14
        ' when they share that height.
        iHeight *= 14

        MRComObject(rng)
        MRComObject(rngView)

        rngH.Width = iWidth
        rngH.Height = iHeight

        ' Setting the header margin equal to the top margin puts the picture's top at the top
        ' margin.
        pageSetup.HeaderMargin = pageSetup.Topmargin
        pageSetup.CenterHeader = "&G"
        ' The print area matches the block the picture was sized to.
        pageSetup.PrintArea = "$A$1:$E$14"

        MRComObject(rngH)
        MRComObject(pageSetup)
        MRComObject(xlSheet)

    End Sub

End Module
