' Places an album image over an Excel picture shape that overlaps a given cell block, and steps a
' progress bar forward. GetIntersectedMamezuSize walks the shapes registered for the sheet and
' takes the first picture whose cell span intersects the block from cell (p, Q) to (R, s). It
' deletes that picture, inserts the image file chosen by IntWk fitted into the measured slot, and
' draws its border from the page's frame settings. It reports the slot rectangle through the ByRef
' argument and returns the placed shape's geometry. It removes the matched entry from the sheet's
' list, so a later call for the same sheet sees one fewer candidate, and it returns an all-zero
' rectangle when nothing overlaps. ProgressBarInc moves a bar one step and snaps it to full near
' the end.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic
Imports System
Imports System.IO

Imports MessageBoxEx
Imports SLIB_Net_FTP_Tool

Imports Microsoft.Win32
Imports System.Drawing.Printing

Imports Microsoft.VisualBasic.ControlChars
Imports System.Runtime.InteropServices
Imports IxvoRia.cPrinterSetting

Imports XlsxReport
Imports Report

Imports mObject2Picture.mObject2Picture
Imports mObjectCommon.mObjectCommon
Imports mObjETC.mObjETC

Imports System.Math


Partial Module cPrintPreviewEx

#Region "各ブロックの配置オブジェクトイメージ配列"
    'オブジェクトイメージ配列
#End Region

    'xlSheetに書き込む写真だけを特別に印刷する場合、orgポジションから使用出来ない箇所を探し
    '取得したポジションMamezuRectFを返す
    Function GetIntersectedMamezuSize(ByVal p As Integer, ByVal Q As Integer, _
                                        ByVal R As Integer, ByVal s As Integer, _
                                            ByVal IntWk As Integer, _
                                                ByVal tmpPageNum As Integer, _
                                                    ByVal ExcelVersion As Single, _
                                                        ByVal xlSheet As Excel.Worksheet, _
                                                            ByVal xlBook As Excel.Workbook, _
                                                                ByVal xlApp As Excel.Application, _
                                                                        ByRef MamezuRectF As cPrinterSetting.RectFEx) As cPrinterSetting.RectFEx

        Dim LocalImageName As String
        Dim ImageWidth As Integer
        Dim ImageHeight As Integer
        Dim mFileExt As String

        ' Starts as the slot measured for the page. Once the picture is placed, it is overwritten
        ' with the shape's actual position and size, and on a match it is the value returned.
        Dim MamezuRectFEx As New cPrinterSetting.RectFEx

        Dim PicWk2 As Single
        Dim PicLeftEx As Single
        Dim PicTopEx As Single
        Dim PicWidthEx As Single
        Dim PicHeightEx As Single
        Dim PicWidthOrg As Single
        Dim PicHeightOrg As Single

        Dim MSO_Pic_filename As String = String.Empty

        Dim xlShpWk As Excel.Shape

        Dim iPenWidth As Single
        Dim ColorWk As Integer
        Dim PenStyle As mObjectCommon.cPenStyle

        Dim xlRangeWk As Excel.Range = Nothing
        Dim xlRangeWk2 As Excel.Range = Nothing
        Dim xlRangeWk3 As Excel.Range = Nothing
        Dim xlMamezuRange As Excel.Range = Nothing

        Dim xlShapesWk As Excel.Shapes = Nothing

        Dim mGdp As Excel.Range = Nothing
        Dim PicWk3 As Object = Nothing
        Dim xlSel As Object = Nothing
        Dim xlshprng As Object = Nothing
        Dim xlshpfill As Object = Nothing
        Dim xlshpforecolor As Object = Nothing
        Dim xlshpline As Object = Nothing

        Dim AdjustValue As Single

        Dim Shape_Left As Single
        Dim Shape_Top As Single
        Dim Shape_Width As Single
        Dim Shape_Height As Single

        ' With this in effect, a failing COM call or a Nothing reference does not stop the
        ' function; execution continues with the next statement, so later variables may keep their
        ' earlier contents.
        On Error Resume Next

        AdjustValue = cExcelObjectDraw.ExcelRowFactor

        ' Style1 of 1 means the page draws a frame, and the Style2 code picks pen and width. For
        ' example, code 1 gives a solid 1-point line, while codes 0, 2 and 3 give 0.25-point
        ' lines. Any other code leaves the pen and width unset.
        If cPageAttribute.GetMamezuStyle1(tmpPageNum) = 1 Then     '枠有り
            ColorWk = cAlbum1.GetAlbumRGBColor(cPageAttribute.GetMamezuStyleColor(tmpPageNum))

            Select Case cPageAttribute.GetMamezuStyle2(tmpPageNum)
                '実線
                Case 0
                    PenStyle = mObjectCommon.cPenStyle.mm_PS_SOLID
                    iPenWidth = 0.25
                    '実線 
                Case 1
                    PenStyle = mObjectCommon.cPenStyle.mm_PS_SOLID
                    iPenWidth = 1
                    '破線
                Case 2
                    PenStyle = mObjectCommon.cPenStyle.mm_PS_DOT
                    iPenWidth = 0.25
                    '破線
                Case 3
                    PenStyle = mObjectCommon.cPenStyle.mm_PS_DASH
                    iPenWidth = 0.25
            End Select
        Else

            ' Without a frame the pen is null, which later makes the border fully transparent, and
            ' ColorWk stays 0.
            PenStyle = mObjectCommon.cPenStyle.mm_PS_NULL
            iPenWidth = 1
        End If

        ' Cancels any pending cut or copy mode in Excel before shapes are deleted and added.
        xlApp.CutCopyMode = False

        xlShapesWk = xlSheet.Shapes


        Dim RangeCellsWk As Excel.Range
        RangeCellsWk = xlSheet.Cells

        Dim RectWk As Excel.Range
        RectWk = RangeCellsWk(1, 1)

        ' Scans the shapes registered under this sheet's index. Only the first overlapping picture
        ' is handled, because a match leaves the function.
        For ArrayIndex As Integer = 0 To cDrawPicture.GetUboundArrayList(emMamezuObjectArrayList(xlSheet.Index))

            xlShpWk = emMamezuObjectArrayList(xlSheet.Index).Item(ArrayIndex)

            ' Entries set to Nothing are skipped.
            If xlShpWk Is Nothing Then Continue For

            If xlShpWk.Type = Office.MsoShapeType.msoPicture Then

                ' The cells the picture covers, from the cell under its top-left corner to the
                ' cell under its bottom-right corner.
                xlRangeWk2 = xlSheet.Range(xlShpWk.TopLeftCell, xlShpWk.BottomRightCell)

                ' Target block from row p, column Q to row R, column s; its point position and
                ' size become the offset and the space for the new picture.
                xlRangeWk = RangeCellsWk(p, Q)
                xlRangeWk3 = RangeCellsWk(R, s)
                xlMamezuRange = xlSheet.Range(xlRangeWk, xlRangeWk3)

                Shape_Left = CSng(xlMamezuRange.Left)
                Shape_Top = CSng(xlMamezuRange.Top)
                Shape_Width = CSng(xlMamezuRange.Width)
                Shape_Height = CSng(xlMamezuRange.Height)

                ' Intersect gives Nothing when the two blocks share no cell, and that result
                ' decides whether this picture sits in the target block.
                mGdp = xlApp.Intersect(xlRangeWk2, xlMamezuRange)

                ' The picture's span and the corner cells are released once the intersection is
                ' taken, in both branches.
                cPrintAttr.MRComObject(xlRangeWk2, False)
                cPrintAttr.MRComObject(xlRangeWk, False)
                cPrintAttr.MRComObject(xlRangeWk3, False)

                If Not mGdp Is Nothing Then

                    LocalImageName = cAlbumMamezuArray.MamezuPicArray(IntWk)

                    mFileExt = Path.GetExtension(LocalImageName).ToUpper

                    ' Fills MamezuRectFEx with the slot for the page of IntWk, measured against
                    ' the block's width and height; its left and top are made sheet-absolute
                    ' further down.
                    Call cPrintAttr.GetMamezuMeasureSize(cPageAttribute.GetPicPageNum(IntWk), _
                                                    Shape_Width, Shape_Height, MamezuRectFEx)

                    ' The old picture is deleted before the file check, so it is gone even when no
                    ' replacement is inserted.
                    xlShpWk.Delete()
                    xlShpWk = Nothing

                    MSO_Pic_filename = cPublicVar.m_AlbumDataFolderPath & cAlbumMamezuArray.MamezuFolder & LocalImageName

                    ' If the file is missing, nothing is inserted, yet the list entry is still
                    ' removed and the measured slot is returned without the block offset.
                    If My.Computer.FileSystem.FileExists(MSO_Pic_filename) Then

                        If mFileExt = ".EMF" Then

                            ' For EMF files a size of -1 makes AddPicture use the picture's own
                            ' size, which is then read back from the shape.
                            PicWk2 = -1
                            PicWk3 = xlShapesWk.AddPicture(MSO_Pic_filename, Office.MsoTriState.msoFalse, _
                                                                        Office.MsoTriState.msoTrue, MamezuRectFEx.sLeft, MamezuRectFEx.sTop_Renamed, PicWk2, PicWk2)

                            PicWk3.Select()

                            PicWidthOrg = CSng(PicWk3.Width)
                            PicHeightOrg = CSng(PicWk3.Height)

                            ' Fits the picture's own size into the slot; the slot is passed height
                            ' first, then width.
                            GetPicRectSingle(PicLeftEx, PicWidthEx, PicTopEx, PicHeightEx, PicWidthOrg, PicHeightOrg, MamezuRectFEx.sheight, MamezuRectFEx.sWidth)

                        Else
                            ' Other formats are measured from the file first, so the fitted size
                            ' can be passed straight to AddPicture.
                            Call cDrawPicture.GetPicSizeEx(MSO_Pic_filename, ImageWidth, ImageHeight)

                            PicWidthOrg = CSng(ImageWidth)
                            PicHeightOrg = CSng(ImageHeight)

                            '2016.09.15 ここを修正すると枇杷揃え（等間隔）での貼付けが異常な大きさになります！！
                            GetPicRectSingle(PicLeftEx, PicWidthEx, PicTopEx, PicHeightEx, PicWidthOrg, PicHeightOrg, MamezuRectFEx.sheight, MamezuRectFEx.sWidth)

                            PicWk3 = xlShapesWk.AddPicture(MSO_Pic_filename, Office.MsoTriState.msoFalse, _
                                                                        Office.MsoTriState.msoTrue, MamezuRectFEx.sLeft, MamezuRectFEx.sTop_Renamed, PicWidthEx, PicHeightEx)

                            PicWk3.Select()

                        End If

                        ' Turns the slot position into sheet coordinates; for example, a slot left
                        ' of 5 in a block starting at 120 points gives 125. The ByRef argument
                        ' receives this slot rectangle.
                        MamezuRectFEx.sLeft += Shape_Left
                        MamezuRectFEx.sTop_Renamed += Shape_Top
                        MamezuRectF.sLeft = MamezuRectFEx.sLeft
                        MamezuRectF.sTop_Renamed = MamezuRectFEx.sTop_Renamed
                        MamezuRectF.sWidth = MamezuRectFEx.sWidth
                        MamezuRectF.sheight = MamezuRectFEx.sheight

                        ' The new picture was selected just above, so the Selection's ShapeRange
                        ' refers to it.
                        xlSel = xlApp.Selection

                        xlshprng = xlSel.ShapeRange

                        With xlshprng
                            ' The aspect lock is off while width and height are set separately, so
                            ' the fitted sizes apply exactly, and it is turned back on afterwards.
                            ' PicLeftEx and PicTopEx place the fitted picture inside the slot.
                            .LockAspectRatio = Office.MsoTriState.msoFalse
                            .Left = MamezuRectFEx.sLeft + PicLeftEx
                            .Top = MamezuRectFEx.sTop_Renamed + PicTopEx

                            .Width = PicWidthEx
                            .Height = PicHeightEx

                            xlshpfill = .Fill

                            xlshpforecolor = xlshpfill.ForeColor
                            xlshpforecolor.RGB = RGB(255, 255, 255) '（RGB :＊赤の輝度＊緑の輝度＊青の輝度）またはしろ背景

                            .LockAspectRatio = Office.MsoTriState.msoTrue

                        End With

                        cPrintAttr.MRComObject(xlshpfill, False)
                        cPrintAttr.MRComObject(xlshpforecolor, False)

                        ' Reads back where Excel actually put the shape, so the return value
                        ' carries the placed picture's geometry rather than the slot's.
                        With xlshprng
                            MamezuRectFEx.sLeft = CSng(.Left)
                            MamezuRectFEx.sTop_Renamed = CSng(.Top)
                            MamezuRectFEx.sWidth = CSng(.Width)
                            MamezuRectFEx.sheight = CSng(.Height)

                            xlshpline = .Line
                        End With

                        ' The border always takes the frame weight, while its dash style depends
                        ' on the Excel version number passed in.
                        With xlshpline

                            .Style = Office.MsoLineStyle.msoLineSingle

                            .Weight = iPenWidth

                            ' Below version 12 only named dash styles are used; the other branch
                            ' sets the dot style by a numeric value. In both branches the two-dot
                            ' chain style sets nothing, and the null pen hides the line through
                            ' transparency 1 rather than removing it.
                            If ExcelVersion < 12 Then

                                Select Case PenStyle
                                    '実線
                                    Case mObjectCommon.cPenStyle.mm_PS_SOLID
                                        .DashStyle = Office.MsoLineDashStyle.msoLineSolid
                                        .Transparency = 0
                                        '破線
                                    Case mObjectCommon.cPenStyle.mm_PS_DOT
                                        .DashStyle = Office.MsoLineDashStyle.msoLineRoundDot
                                        .Transparency = 0
                                        '破線
                                    Case mObjectCommon.cPenStyle.mm_PS_DASH
                                        .DashStyle = Office.MsoLineDashStyle.msoLineDash
                                        .Transparency = 0
                                        '一点鎖線
                                    Case mObjectCommon.cPenStyle.mm_PS_DASHDOT
                                        .DashStyle = Office.MsoLineDashStyle.msoLineDashDot
                                        .Transparency = 0
                                        '二点鎖線
                                    Case mObjectCommon.cPenStyle.mm_PS_DASHDOTDOT
                                        '無し
                                    Case mObjectCommon.cPenStyle.mm_PS_NULL
                                        .Transparency = 1
                                End Select
                            Else
                                Select Case PenStyle
                                    '実線
                                    Case mObjectCommon.cPenStyle.mm_PS_SOLID
                                        .DashStyle = Office.MsoLineDashStyle.msoLineSolid
                                        .Transparency = 0
                                        '破線
                                    Case mObjectCommon.cPenStyle.mm_PS_DOT
                                        '2009.11.24
                                        .DashStyle = 11S
                                        .Transparency = 0
                                        '破線
                                    Case mObjectCommon.cPenStyle.mm_PS_DASH
                                        .DashStyle = Office.MsoLineDashStyle.msoLineDash
                                        .Transparency = 0
                                        '一点鎖線
                                    Case mObjectCommon.cPenStyle.mm_PS_DASHDOT
                                        .DashStyle = Office.MsoLineDashStyle.msoLineDashDot
                                        .Transparency = 0
                                        '二点鎖線
                                    Case mObjectCommon.cPenStyle.mm_PS_DASHDOTDOT
                                    Case mObjectCommon.cPenStyle.mm_PS_NULL
                                        .Transparency = 1
                                End Select
                            End If

                            ' The line colour is applied last, for every pen style, including a
                            ' hidden border.
                            xlshpforecolor = xlshpline.ForeColor
                            xlshpforecolor.RGB = ColorWk

                        End With

                        cPrintAttr.MRComObject(xlshpline, False)
                        cPrintAttr.MRComObject(xlshpforecolor, False)

                        cPrintAttr.MRComObject(PicWk3, False)

                        cPrintAttr.MRComObject(xlSel, False)
                        cPrintAttr.MRComObject(xlshprng, False)
                    End If
                    ' Releases for the match path happen here because Exit Function skips the
                    ' releases after the loop.
                    cPrintAttr.MRComObject(mGdp, False)
                    cPrintAttr.MRComObject(xlMamezuRange, False)
                    cPrintAttr.MRComObject(RectWk, False)
                    cPrintAttr.MRComObject(RangeCellsWk, False)

                    cPrintAttr.MRComObject(xlShapesWk, False)

                    ' The result is set before RemoveAt. Removing at ArrayIndex does not disturb
                    ' the scan because the function exits right after.
                    GetIntersectedMamezuSize = MamezuRectFEx
                    emMamezuObjectArrayList(xlSheet.Index).RemoveAt(ArrayIndex)
                    Exit Function

                Else
                    ' With no overlap, only the target block and the empty intersection are
                    ' released, and the scan continues.
                    cPrintAttr.MRComObject(xlMamezuRange, False)
                    cPrintAttr.MRComObject(mGdp, False)
                End If
            End If

        Next ArrayIndex

        cPrintAttr.MRComObject(RectWk, False)
        cPrintAttr.MRComObject(RangeCellsWk, False)
        cPrintAttr.MRComObject(xlShapesWk, False)


        ' No registered picture overlapped the block, so an all-zero rectangle is returned and the
        ' ByRef argument keeps the caller's value.
        MamezuRectFEx.sLeft = 0
        MamezuRectFEx.sTop_Renamed = 0
        MamezuRectFEx.sWidth = 0
        MamezuRectFEx.sheight = 0

        GetIntersectedMamezuSize = MamezuRectFEx

    End Function

    ''' <summary>
    ''' プログレスバーインクリメント処理
    ''' </summary>
    ''' <param name="ProgressBar1">対象のプログレスバー</param>
    ''' <remarks>プログレスバーを１目盛り動かします</remarks>
    Sub ProgressBarInc(ByVal ProgressBar1 As System.Windows.Forms.ProgressBar)

        With ProgressBar1
            ' Increments normally while at least two steps remain; with Maximum 10, Value 7
            ' becomes 8. At 8 or above the other branch runs: Maximum becomes 11, Value becomes 11
            ' then 10, and Maximum returns to 10, so the bar is full and 9 is skipped.
            If .Value + 2 < .Maximum Then
                .Value += 1
            Else
                'キリ番設定
                .Maximum = .Maximum + 1
                'MAX設定
                .Value = .Maximum
                '目盛変更
                .Value -= 1
                ' A backward move of Value is painted at once under Windows visual styles, whereas
                ' a forward move is animated, which is why Value was lowered from a temporary
                ' higher Maximum. Restoring Maximum keeps the caller's range, and Value already
                ' equals it.
                .Maximum = .Maximum - 1
            End If
            ' Repaints immediately, so the new position shows even while the caller keeps the UI
            ' thread busy.
            .Refresh()
        End With


    End Sub


End Module
