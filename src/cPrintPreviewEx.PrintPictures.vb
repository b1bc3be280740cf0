' Builds bitmaps of album pictures scaled to a target size, optionally with a text box drawn over
' the picture. MakeExcelSaveBitmap is the entry point. When
' GetSATUEIBIFontBorderedYokoTextBoxObject returns an object, it hands everything to
' MakePrintPictureWithFontBorderedSATUEIBI. Otherwise it stretches the loaded picture straight
' into a white 24-bit DIB section. The text path fits the picture into a GDI+ buffer, places the
' text box against the rectangle from GetPicAlignedRect, draws the text, and then copies the
' buffer into a new DIB section. Both builders return a GDI bitmap handle that the caller must
' delete, or 0 on failure. GetPicRectSingle is a floating-point fit-and-center helper, and
' LinkPicture tests a size against an existing shape.
Option Strict Off
Option Explicit On

Imports IxvoRia.myFlexCell.Grid
Imports IxvoRia.myFlexCell
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic

Partial Module cPrintPreviewEx

    ''' <summary>
    ''' Returns a 24-bit DIB handle holding the picture plus the text box, or 0. W and H receive the
    ''' buffer size. Any exception, including a zero buffer size rejected by the Bitmap constructor,
    ''' goes to the Catch block, which frees what was acquired and returns 0.
    ''' </summary>
    Private Function MakePrintPictureWithFontBorderedSATUEIBI(ByVal strFilePath As String, ByVal objClass As cTextBox, ByVal GroupIndex As Integer, ByVal sPicture As SizeF, ByVal ScaleSizeF As SizeF, ByVal PicNum As Integer, ByRef W As Integer, ByRef H As Integer, ByVal CorrectRatio As Single, ByVal CellWidth As Single, ByVal CellHeight As Single) As Integer
        'No Test
        Dim OrgPic As BitmapEx
        Dim nTransColor As Integer

        Dim DesktopDC, ScreenDC, TmpDC As Integer
        Dim Prect As RECTEx
        Dim BrushHandle1 As Integer
        Dim hBrush As Integer
        Dim TmpPic, CopyPic, DestDC As Integer
        Dim DrawtoolReturn As Integer

        Dim picT, PicL, picW2, PicH2 As Integer
        Dim BmpW, BmpH As Integer
        Dim FitW, FitH As Integer
        Dim DrawPicW, DrawPicH As Integer
        Dim FixedPicW, FixedPicH As Single
        Dim PrevMode As Integer
        Dim PrevBitmap As Integer
        Dim PrevStretchMode As Integer
        Dim BMI As BITMAPINFO
        Dim hBMP As Integer
        Dim PointerJunk As Integer
        Dim gr1 As System.Drawing.Graphics
        Dim gBufferBMP As Bitmap

        Dim Left As Single, WP As Single, Top As Single, HP As Single
        Dim ScaleX As Single, ScaleY As Single
        Dim OffsetX As Single, OffsetY As Single
        Dim PicLeft, PicTop As Single

        Dim sI As Integer, sI2 As Integer
        Dim objSizeX As Single
        Dim tObjectSize As Size
        Dim tempRectF As RectangleF

        MakePrintPictureWithFontBorderedSATUEIBI = 0
        gr1 = Nothing
        BMI = New BITMAPINFO
        gBufferBMP = Nothing

        Try
            FixedPicW = ScaleSizeF.Width
            FixedPicW *= CorrectRatio
            FixedPicH = ScaleSizeF.Height
            ' Only the width is corrected by CorrectRatio before loading. CopyPic receives the
            ' loaded GDI bitmap handle, which this function deletes once it has been stretched.
            DrawtoolReturn = DrawPic(strFilePath, CopyPic, FixedPicW, FixedPicH, False, DrawPicW, DrawPicH, nTransColor)

            If CopyPic Then
                DrawtoolReturn = GetBitmapObject(CopyPic, Marshal.SizeOf(GetType(BitmapEx)), OrgPic)
                BmpW = OrgPic.bmWidth
                BmpH = OrgPic.bmHeight
                sI = BmpW
                sI2 = BmpH
                ' A bitmap smaller than the target in both directions is not enlarged. The buffer
                ' instead takes the target's aspect ratio around the bitmap's longer side, falling
                ' back to the shorter side if it overflows the cell. Example: a 200×100 bitmap
                ' with a 400×300 target gives FitH = 200*300/400 = 150. With a 120-high cell, picT
                ' = -15, so FitH = 100 and FitW = 100*400/300 = 133.
                If BmpW < FixedPicW And BmpH < FixedPicH Then
                    If BmpW >= BmpH Then
                        FitW = BmpW
                        FitH = BmpW * FixedPicH / FixedPicW
                        picT = (CellHeight - FitH) / 2
                        If picT < 0 Then
                            FitH = BmpH
                            FitW = BmpH * FixedPicW / FixedPicH
                        End If
                    Else
                        FitH = BmpH
                        FitW = BmpH * FixedPicW / FixedPicH
                        PicL = (CellWidth - FitW) / 2
                        If PicL < 0 Then
                            FitW = BmpW
                            FitH = BmpW * FixedPicH / FixedPicW
                        End If
                    End If
                    PicL = (CellWidth - FitW) / 2
                    picT = (CellHeight - FitH) / 2
                    picW2 = FitW
                    PicH2 = FitH
                    ' The picture is drawn at its own size here, so text needs no scaling.
                    ScaleX = 1
                    ScaleY = 1
                Else
                    GetPicRect(PicL, picW2, picT, PicH2, BmpW * CorrectRatio, BmpH, FixedPicH, FixedPicW)
                    ' Larger pictures are drawn at target size, and ScaleX and ScaleY map cell
                    ' units to buffer pixels for the font size and the text position.
                    ScaleX = FixedPicW / CellWidth
                    ScaleY = FixedPicH / CellHeight
                End If
                Left = PicL
                Top = picT
                WP = picW2
                HP = PicH2

                ' The per-picture size rate and alignment settings adjust the fitted rectangle
                ' before it sets the buffer size.
                GetPicSizeRateLocation(Left, Top, WP, HP, FixedPicW, FixedPicH, GetAlbumPicSizeRates(GroupIndex, PicNum), GetAlbumPicAlignH(GroupIndex, PicNum), GetAlbumPicAlignV(GroupIndex, PicNum))

                PicH2 = HP
                picW2 = WP
                picT = Top
                PicL = Left

                With GetAlbumPicInfo(GroupIndex, PicNum)
                    ' In stretch mode the alignment result is discarded and the buffer covers the
                    ' whole target.
                    If .FlagPicStretch Then
                        PicL = 0
                        picT = 0
                        picW2 = FixedPicW
                        PicH2 = FixedPicH
                    End If
                End With

                W = picW2
                H = PicH2

                gBufferBMP = New Bitmap(picW2, PicH2)
                gr1 = Graphics.FromImage(gBufferBMP)
                gr1.Clear(Color.Black)

                TmpDC = gr1.GetHdc
                If TmpDC = Nothing Then
                    If gr1 IsNot Nothing Then
                        gr1.Dispose()
                        gr1 = Nothing
                    End If
                    If gBufferBMP IsNot Nothing Then
                        gBufferBMP.Dispose()
                        gBufferBMP = Nothing
                    End If
                    MakePrintPictureWithFontBorderedSATUEIBI = 0
                    Exit Function
                End If
                ' Fills the buffer with the WHITENESS raster operation. If PatBlt reports failure,
                ' it falls back to a white solid brush.
                DrawtoolReturn = PatBlt(TmpDC, 0, 0, picW2, PicH2, &HFF0062)

                If DrawtoolReturn = False Then
                    hBrush = CreateSolidBrush(RGB(255, 255, 255))
                    BrushHandle1 = SelectObject(TmpDC, hBrush)
                    FillRect(TmpDC, Prect, hBrush)
                    SelectObject(TmpDC, BrushHandle1)
                    DeleteObject(hBrush)
                End If
                SetRect(Prect, 0, 0, picW2, PicH2)
                If CopyPic <> 0 Then
                    TmpPic = CreateCompatibleDC(TmpDC)
                    PrevMode = SelectObject(TmpPic, CopyPic)
                    ' Mode 4 is HALFTONE. After selecting it, GDI needs the brush origin reset,
                    ' which SetBrushOrgEx does. The previous mode is restored after the blit.
                    PrevStretchMode = SetStretchBltMode(TmpDC, 4)
                    SetBrushOrgEx(TmpDC, 0, 0, 0)

                    ' The whole source bitmap (sI×sI2) is stretched over the whole buffer. PicL
                    ' and picT are not used for drawing here; they only offset the text.
                    DrawtoolReturn = StretchBlt(TmpDC, 0, 0, picW2, PicH2, TmpPic, 0, 0, sI, sI2, SRCCOPY)

                    SetStretchBltMode(TmpDC, PrevStretchMode)
                    SelectObject(TmpPic, PrevMode)
                    DeleteDC(TmpPic)
                    DeleteObject(CopyPic) : CopyPic = 0
                End If
            End If

            '文字のサイズ計算
            objSizeX = objClass.RectFontSize * ScaleX

            ' Keeps the scaled font from shrinking below 2 when ScaleX is small.
            If objSizeX < 2 Then
                objSizeX = 2
            End If

            With objClass
                ' The rectangle is computed in unscaled sPicture units, matching the text box's
                ' own coordinates, so SetSATUEIBIPos can anchor the box to the visible picture.
                tempRectF = GetPicAlignedRect(strFilePath, GroupIndex, PicNum, sPicture.Width, sPicture.Height)
                If objClass.AutoSize = True Then
                    GetTextBoxSize(objClass, objSizeX, tObjectSize, mObjectCommon.EnumObjectSelect.mm_YokoTextBox)
                    ' GetTextBoxSize measured at the scaled font size, so dividing by the scales
                    ' stores the size back in unscaled units.
                    .pW = tObjectSize.Width / ScaleX
                    .pH = tObjectSize.Height / ScaleY
                End If

                SetSATUEIBIPos(objClass, tempRectF, objClass.SATUEIBIArrangeIndex)

            End With

            ' Negating the picture offset moves text coordinates from the full area into buffer
            ' coordinates.
            OffsetX = PicL * -1
            OffsetY = picT * -1

            With objClass
                If objClass.AutoSize = True Then
                    GetTextBoxSize(objClass, objSizeX, tObjectSize, mObjectCommon.EnumObjectSelect.mm_YokoTextBox)
                    ' PicLeft and PicTop are the text box's bottom-right corner in buffer pixels.
                    ' Example: PL = 50, pW = 30, ScaleX = 2 and PicL = 20 give -20 + 80*2 = 140.
                    PicLeft = OffsetX + .PL * ScaleX + tObjectSize.Width
                    PicTop = OffsetY + .pt * ScaleY + tObjectSize.Height
                Else
                    PicLeft = OffsetX + (.PL + .pW) * ScaleX
                    PicTop = OffsetY + (.pt + .pH) * ScaleY
                End If
            End With

            ' The HDC must be released before GDI+ draws on gr1, because a Graphics cannot be used
            ' while its HDC is held.
            gr1.ReleaseHdc(TmpDC)
            TmpDC = 0
            GDIPlusDrawYokoText(gr1, PicLeft, PicTop, ScaleX, ScaleY, objClass, mObjectCommon.EnumObjectSelect.mm_YokoTextBox, OffsetX, OffsetY)
            ' Clearing the parameter only drops this function's reference.
            objClass = Nothing
            BMI.Initialize()
            ' A positive biHeight makes the DIB bottom-up. With BI_RGB, the 24 bits per pixel are
            ' stored uncompressed.
            BMI.bmiHeader.biSize = Marshal.SizeOf(BMI.bmiHeader)
            BMI.bmiHeader.biBitCount = 24

            BMI.bmiHeader.biHeight = PicH2
            BMI.bmiHeader.biWidth = picW2
            BMI.bmiHeader.biPlanes = 1
            BMI.bmiHeader.biCompression = BI_RGB
            DesktopDC = GetDesktopWindow
            ScreenDC = GetDC(DesktopDC)
            ' TmpDC is 0 at this point. With DIB_RGB_COLORS, CreateDIBSection does not use the DC.
            ' The new handle becomes the return value and is owned by the caller on success.
            MakePrintPictureWithFontBorderedSATUEIBI = CreateDIBSection(TmpDC, BMI, DIB_RGB_COLORS, PointerJunk, 0, 0)

            If MakePrintPictureWithFontBorderedSATUEIBI Then
                ' Both memory DCs are compatible with the screen, because TmpDC is 0.
                TmpPic = CreateCompatibleDC(TmpDC)
                DestDC = CreateCompatibleDC(TmpDC)
                ReleaseDC(DesktopDC, ScreenDC) : ScreenDC = 0
                ' GetHbitmap yields a separate GDI copy of the buffer, so the managed bitmap can
                ' be disposed at once and the copy is deleted after blitting.
                hBMP = gBufferBMP.GetHbitmap
                gBufferBMP.Dispose() : gBufferBMP = Nothing

                If hBMP = Nothing Then
                    If gr1 IsNot Nothing Then
                        gr1.Dispose()
                        gr1 = Nothing
                    End If
                    If gBufferBMP IsNot Nothing Then
                        gBufferBMP.Dispose()
                        gBufferBMP = Nothing
                    End If
                    ' On failure the half-built DIB is deleted, so the caller never receives an
                    ' unfilled handle.
                    DeleteObject(MakePrintPictureWithFontBorderedSATUEIBI) : MakePrintPictureWithFontBorderedSATUEIBI = 0
                    DeleteDC(TmpPic)
                    DeleteDC(DestDC)
                    Exit Function
                End If

                PrevMode = SelectObject(TmpPic, hBMP)
                PrevBitmap = SelectObject(DestDC, MakePrintPictureWithFontBorderedSATUEIBI)

                ' The DIB is whitened first, in the same way as the buffer, then overwritten by
                ' the BitBlt of the composed buffer.
                DrawtoolReturn = PatBlt(DestDC, 0, 0, picW2, PicH2, &HFF0062)
                If DrawtoolReturn = False Then
                    SetRect(Prect, 0, 0, picW2, PicH2)
                    hBrush = CreateSolidBrush(RGB(255, 255, 255))
                    BrushHandle1 = SelectObject(DestDC, hBrush)
                    FillRect(DestDC, Prect, hBrush)
                    SelectObject(DestDC, BrushHandle1)
                    DeleteObject(hBrush)
                End If

                DrawtoolReturn = BitBlt(DestDC, 0, 0, picW2, PicH2, TmpPic, 0, 0, SRCCOPY)

                ' The original bitmaps are restored into the DCs before the DCs are deleted,
                ' leaving the DIB free for the caller.
                SelectObject(DestDC, PrevBitmap)
                DeleteDC(DestDC)
                SelectObject(TmpPic, PrevMode)
                DeleteDC(TmpPic)
                DeleteObject(hBMP) : hBMP = 0
                If gr1 IsNot Nothing Then
                    gr1.Dispose()
                    gr1 = Nothing
                End If
                Exit Function
            End If
            ' This point is reached only when CreateDIBSection failed, so the return value is
            ' already 0.
            ReleaseDC(DesktopDC, ScreenDC)
            ScreenDC = 0

            If TmpDC <> 0 Then
                gr1.ReleaseHdc(TmpDC)
                TmpDC = 0
            End If

            If gr1 IsNot Nothing Then
                gr1.Dispose()
                gr1 = Nothing
            End If
            gBufferBMP.Dispose()
            gBufferBMP = Nothing
        Catch ex As Exception
            ' Each resource is released only if it was acquired before the failure.
            If ScreenDC Then
                ReleaseDC(DesktopDC, ScreenDC)
            End If
            If MakePrintPictureWithFontBorderedSATUEIBI Then
                DeleteObject(MakePrintPictureWithFontBorderedSATUEIBI)
            End If
            MakePrintPictureWithFontBorderedSATUEIBI = 0
            If TmpDC <> 0 Then
                gr1.ReleaseHdc(TmpDC)
            End If
            If gr1 IsNot Nothing Then
                gr1.Dispose()
            End If
            If gBufferBMP IsNot Nothing Then
                gBufferBMP.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns where the picture lies inside a PictW×PictH area after fitting and applying the
    ''' per-picture size rate and alignment. A missing file or an unreadable size yields the full
    ''' area.
    ''' </summary>
    Private Function GetPicAlignedRect(ByVal strFilePath As String, ByVal GroupIndex As Integer, ByVal PicNum As Integer, ByVal PictW As Integer, ByVal PictH As Integer) As RectangleF
        If Not My.Computer.FileSystem.FileExists(strFilePath) Then
            GetPicAlignedRect = New RectangleF(0, 0, PictW, PictH)
            Exit Function
        End If

        Dim DrawtoolReturn As Integer
        Dim picT, picW, PicH, picL As Integer
        Dim PictureWidth As Integer
        Dim PictureHeigth As Integer
        Dim KakutyousiName As String


        GetPicSizeEx(strFilePath, PictureWidth, PictureHeigth)

        ' With auto-rotation on, a .JPG or .JPEG file's EXIF orientation is passed to
        ' SetOrientation along with the raw size, and the result is used when GetJPEGOrientation
        ' returns 0.
        If GetAlbumFlagPicAutoRotation(GroupIndex) = True Then
            KakutyousiName = GetKAKUTYOSI(strFilePath)
            If KakutyousiName = ".JPG" Or KakutyousiName = ".JPEG" Then
                Dim ExifValue As Integer
                DrawtoolReturn = GetJPEGOrientation(strFilePath, ExifValue)
                If DrawtoolReturn = 0 Then
                    SetOrientation(ExifValue, PictureWidth, PictureHeigth)
                End If
            End If
        End If

        If PictureWidth = 0 Or PictureHeigth = 0 Then
            GetPicAlignedRect = New RectangleF(0, 0, PictW, PictH)
            Exit Function
        End If

        ' The size rate and horizontal alignment are read from the tempAlbumPic arrays directly,
        ' while the vertical alignment uses the accessor, as in the first function.
        PicRectPictureShow(picL, picW, picT, PicH, PictureWidth, PictureHeigth, PictH, PictW, 1)
        GetPicSizeRateLocation(picL, picT, picW, PicH, PictW, PictH, tempAlbumPicSizeRates(GroupIndex)(PicNum), tempAlbumPicAlignH(GroupIndex)(PicNum), GetAlbumPicAlignV(GroupIndex, PicNum))

        GetPicAlignedRect = New RectangleF(picL, picT, picW, PicH)
    End Function

    ''' <summary>
    ''' Produces the bitmap for one saved picture. When the save info yields a text box object, the
    ''' whole job is delegated to MakePrintPictureWithFontBorderedSATUEIBI. Otherwise it returns a
    ''' plain white-backed 24-bit DIB handle, or 0.
    ''' </summary>
    Private Function MakeExcelSaveBitmap(ByVal strFilePath As String, ByRef W As Integer, ByRef H As Integer, ByVal tmpExcelSavePicInfo As ExcelSavePicInfo, ByVal CorrectRatio As Single, ByVal CellWidth As Single, ByVal CellHeight As Single) As Integer
        Dim TmpBMP As BitmapEx
        Dim BMI As BITMAPINFO
        Dim DIBHandle As Integer
        Dim LowHandle As Integer
        Dim TmpPjunk As Integer

        Dim bW As Integer
        Dim bH As Integer
        Dim SrcW As Integer
        Dim SrcH As Integer
        Dim PicL As Integer
        Dim picT As Integer
        Dim nPicW As Integer
        Dim PicH As Integer
        Dim oPrect As RECTEx

        Dim oBrush As Integer
        Dim oPrevBrush As Integer
        Dim TmpCompDC As Integer
        Dim OrigCompDC As Integer
        Dim TmpPrevMode As Integer
        Dim OrigPrevMode As Integer
        Dim TmpDC As Integer
        Dim wFlag As Integer
        Dim nCopyPic As Integer

        Dim tempPNum As Integer
        Dim objClass As cTextBox


        Dim gPicW As Single
        Dim gPicH As Single
        Dim tmpStretchBltMode As Integer

        Dim dblPicW As Single
        Dim dblPicH As Single
        Dim scaleGroup As Integer
        Dim nScaleHeight As Integer

        MakeExcelSaveBitmap = 0
        BMI = New BITMAPINFO

        scaleGroup = tmpExcelSavePicInfo.tmpCopyScaleW
        nScaleHeight = tmpExcelSavePicInfo.tmpCopyScaleH

        tempPNum = tmpExcelSavePicInfo.PicNum
        ' The millimetre sizes become pixels. They give the area that the text function places the
        ' text box in.
        gPicW = tmpExcelSavePicInfo.PicW * CMillToPixelX
        gPicH = tmpExcelSavePicInfo.PicH * CMillToPixelY

        objClass = GetSATUEIBIFontBorderedYokoTextBoxObject(tmpExcelSavePicInfo)
        If objClass IsNot Nothing Then
            Return MakePrintPictureWithFontBorderedSATUEIBI(strFilePath, objClass, tmpExcelSavePicInfo.GroupIndex, New SizeF(gPicW, gPicH), New SizeF(scaleGroup, nScaleHeight), tempPNum, W, H, CorrectRatio, CellWidth, CellHeight)
        End If


        ' DrawPic's own return value is checked only for non-zero, which ends the function
        ' returning 0. TmpDC receives the loaded bitmap handle.
        DIBHandle = DrawPic(strFilePath, TmpDC, scaleGroup, nScaleHeight, False, dblPicW, dblPicH, 0)

        If DIBHandle Then
            Exit Function
        End If

        If TmpDC Then
            LowHandle = GetDesktopWindow
            wFlag = GetDC(LowHandle)
            nCopyPic = GetBitmapObject(TmpDC, Marshal.SizeOf(GetType(BitmapEx)), TmpBMP)
            bW = TmpBMP.bmWidth
            bH = TmpBMP.bmHeight
            SrcW = bW
            SrcH = bH

            ' The target width is corrected here, after loading, and the bitmap width is corrected
            ' in the same way before fitting.
            scaleGroup = CInt(scaleGroup * CorrectRatio)

            GetPicRect(PicL, nPicW, picT, PicH, bW * CorrectRatio, bH, nScaleHeight, scaleGroup)
            W = nPicW
            H = PicH

            BMI.Initialize()
            BMI.bmiHeader.biSize = Marshal.SizeOf(BMI.bmiHeader)
            BMI.bmiHeader.biBitCount = 24

            BMI.bmiHeader.biHeight = PicH
            BMI.bmiHeader.biWidth = nPicW
            BMI.bmiHeader.biPlanes = 1
            BMI.bmiHeader.biCompression = BI_RGB
            ' The source bitmap is selected into its own memory DC. It is deleted together with
            ' that DC at the end, whether or not the DIB was created.
            TmpCompDC = CreateCompatibleDC(wFlag)
            TmpPrevMode = SelectObject(TmpCompDC, TmpDC)

            MakeExcelSaveBitmap = CreateDIBSection(wFlag, BMI, DIB_RGB_COLORS, TmpPjunk, 0, 0)
            If MakeExcelSaveBitmap Then
                OrigCompDC = CreateCompatibleDC(wFlag)
                OrigPrevMode = SelectObject(OrigCompDC, MakeExcelSaveBitmap)

                SetRect(oPrect, 0, 0, nPicW, PicH)
                oBrush = CreateSolidBrush(RGB(255, 255, 255))
                oPrevBrush = SelectObject(OrigCompDC, oBrush)
                ' The DIB is filled white first, so any area the stretch does not cover stays
                ' white.
                FillRect(OrigCompDC, oPrect, oBrush)
                SelectObject(OrigCompDC, oPrevBrush)
                DeleteObject(oBrush)

                ' HALFTONE stretching is set with the brush-origin reset it needs, and the
                ' previous mode is restored afterwards.
                tmpStretchBltMode = SetStretchBltMode(OrigCompDC, 4)
                SetBrushOrgEx(OrigCompDC, 0, 0, 0)

                nCopyPic = StretchBlt(OrigCompDC, 0, 0, nPicW, PicH, TmpCompDC, 0, 0, SrcW, SrcH,
                                     SRCCOPY)

                SetStretchBltMode(OrigCompDC, tmpStretchBltMode)
                SelectObject(OrigCompDC, OrigPrevMode)
                DeleteDC(OrigCompDC)
            End If

            DeleteDC(TmpCompDC)
            DeleteObject(TmpDC)
            ReleaseDC(LowHandle, wFlag)

        End If
    End Function

    ''' <summary>
    ''' Fits a bW×bH picture into a PicW×PicH box and centers it. Pictures at least as tall as the
    ''' box are scaled to its height. Shorter ones keep their size. Either way, a left offset below
    ''' 0.1 switches to fitting the width.
    ''' </summary>
    Private Sub GetPicRectSingle(ByRef pL As Single, ByRef pw As Single, ByRef pT As Single, ByRef ph As Single, ByVal bW As Single, ByVal bH As Single, ByVal PicH As Single, ByVal PicW As Single)
        If bH >= PicH Then
            ph = PicH
            pw = (bW * ph / bH)
            pL = (PicW - pw) / 2
            pT = 0
            ' Example: a 300×100 picture in a 100×50 box gives ph = 50 and pw = 150. That makes pL
            ' = -25, so pw = 100, ph = 33.3 and pT = 8.3.
            If pL < 0.1 Then
                pw = PicW
                ph = (bH * pw / bW)
                pL = 0
                pT = (PicH - ph) / 2
            End If
        Else
            ' Example: a 40×20 picture in a 100×50 box stays 40×20, with pL = 30 and pT = 15.
            ph = bH
            pw = bW
            pL = (PicW - pw) / 2
            pT = (PicH - ph) / 2
            If pL < 0.1 Then
                pw = PicW
                ph = (bH * pw / bW)
                pL = 0
                pT = (PicH - ph) / 2
            End If
        End If
    End Sub

    ''' <summary>
    ''' xlShape is accessed late-bound. The result is True when pW or pH is more than 150 percent of
    ''' the shape's width or height. Example: a width of 160 against a shape 100 wide gives 160
    ''' percent, so True.
    ''' </summary>
    Private Function LinkPicture(ByVal xlShape As Object, ByVal pW As Single, ByVal pH As Single) As Boolean
        Dim ObjectWidth, ObjectHeight, tempPW As Single, tempPH As Single

        With xlShape
            ObjectWidth = .Width
            ObjectHeight = .Height
        End With

        ' The Single division does not throw. A positive pW against a zero width gives infinity,
        ' which is above 150, so the result is True.
        tempPW = (pW / ObjectWidth) * 100
        tempPH = (pH / ObjectHeight) * 100
        If tempPW > 150 Or tempPH > 150 Then
            Return True
        End If
        Return False
    End Function

End Module
