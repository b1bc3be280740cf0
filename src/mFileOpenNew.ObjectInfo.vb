' Rebuilds the album's thumbnail bitmaps from the picture list, checks whether the stored
' thumbnails still match that list, and parses a block of saved drawing-object data from the
' shared strXData token array. MakeAlbumThumbNailWhenOpenFile reads PicArray and fills
' m_AlbumThumbBitmap with GDI DIB handles, which it frees again at the start of its next run.
' IsAlbumThumbBitmapValid compares those same two arrays by file name. ReadObjectInfo moves a
' caller-held cursor k through strXData, so its reads must follow the exact order in which the
' data was written, and later blocks depend on the file's version name.
Option Strict Off
Option Explicit On

Imports IxvoRia.cAPIFunctions
Imports IxvoRia.cClipPic
Imports IxvoRia.cDrawPicture
Imports IxvoRia.cEFO
Imports IxvoRia.cLine
Imports IxvoRia.cMarkerMove
Imports IxvoRia.cMeasure
Imports IxvoRia.cPageAttribute
Imports IxvoRia.cPolygon
Imports IxvoRia.cPrintOut
Imports IxvoRia.cPrintOut2
Imports IxvoRia.cPublicVar
Imports IxvoRia.cSIMAGENT2
Imports IxvoRia.mArrowObject
Imports IxvoRia.cAlbum1
Imports System.Security.Cryptography
Imports IxvoRia.cRect
Imports IxvoRia.cTextBox
Imports System.Runtime.InteropServices
Imports IxvoRia.mPublicFunctions
Imports IxvoRia.cAlbumObjectDraw
Imports IxvoRia.cAlbumObjectArray
Imports IxvoRia.cFileFolderList
Imports IxvoRia.cMakeThumbNail
Imports IxvoRia.mFileSave


Partial Module mFileOpenNew


#Region "ÉAÉãÉoÉÄÇï\é¶Ç∑ÇÈçÒÇÃçÏê¨"
    ''' <summary>
    ''' Loads each album picture through DrawPic, letterboxes it onto a light-grey 24-bit DIB of
    ''' ThumbNailWidth by ThumbNailHeight with a halftone StretchBlt, and stores the DIB handle in
    ''' m_AlbumThumbBitmap at the picture's PicArray index. Slot 0 is never filled by the loop.
    ''' </summary>
    Public Sub MakeAlbumThumbNailWhenOpenFile()
        Dim retGetDC As Integer
        Dim destBitmapInfoSrc As cPublicVar.BITMAPINFO
        Dim dibHdr As Integer
        Dim cHeight As Integer
        Dim bmBit As cPublicVar.BitmapEx
        Dim cWidth As Integer
        Dim h As Integer
        Dim j As Integer
        Dim k As Integer
        Dim FitPicFlag As Boolean
        Dim FitFlag As Boolean
        Dim i As Integer
        destBitmapInfoSrc = New cPublicVar.BITMAPINFO

        Dim tmpBmp As Integer
        Dim Brush As Integer
        Dim TempBmp As Integer
        Dim PrevBrush As Integer
        Dim TempDC As Integer
        Dim PrevBmp As Integer
        Dim BackDC As Integer
        Dim BackBmp As Integer
        Dim myRect As cAPIFunctions.RECTEx
        Dim PicWidth As Integer, PicHeight As Integer
        Dim DrawWidth As Integer, DrawHeight As Integer

        Dim tmpHDC As Integer
        Dim xPos As Integer, yPos As Integer

        Dim UseModeStretchBlt As Integer
        Dim ShowCnt As Integer
        Dim FileName As String
        Dim Ret As Integer
        Dim rtn As Integer 'î≤Ç∞ÇΩÇÁï‘ÇÈíl

        Dim g As System.Drawing.Graphics
        ' One Graphics object, and the single HDC taken from it below, serve as the compatible-DC
        ' source for every thumbnail; every exit path releases that HDC before disposing g.
        g = frmAlbum.CreateGraphics() 'F_MainãÂä‘÷é´ñΩÇ∂Ç·Ç»Ç¢(Main).CreateGraphics

        Dim Total_Kosu As Integer
        ' Total_Kosu is the number of slots to build; when it is zero or less, the routine only
        ' frees the old bitmaps and exits.
        Total_Kosu = GetTotalKosu(m_TotalpageNum)

        UseModeStretchBlt = HALFTONE

        Try

            ' ÉvÉçÉOÉåÉXÉoÅ[Ç…Ç∑ÇÈÉtÉâÉOÇSetÇ∑ÇÈ
            If Total_Kosu >= 1 Then
                FitPicFlag = True
            Else
                FitPicFlag = False
            End If

            ' Cleared before the loop so that an abort flag left over from an earlier operation
            ' cannot stop this run at its first picture.
            m_FlagBreak = False

            Dim mForm As frmProgressBar

            ' ÉvÉçÉOÉåÉXÉoÅ[èâä˙âª
            If FitPicFlag = True Then
                m_ProgressBarFrom = cDrawPicture.ProgressBarFrom.MM_MakeAlbumThumbnail
                mForm = frmProgressBar
                frmProgressBar.Show(frmAlbum)
                mForm.Refresh()
                mForm.ProgressBar1.Maximum = Total_Kosu
                mForm.ProgressBar1.Value = 0
                ' The label starts at "1/N" before any picture is drawn, while the bar and percent
                ' start at zero.
                mForm.Label1.Text = CStr(1) & "/" & Total_Kosu.ToString
                mForm.lblPercent.Text = "(0%)"
                mForm.btnAbort.Visible = False 'ÉVÉXÉeÉÄÉÅÉjÉÖÅ[ÇÃï¬Ç∂Ç»Ç¢
                mForm = Nothing
            End If

            Dim jjj As Integer
            jjj = 0
            Dim iii As Integer
            ' Frees every existing handle, including slot 0 and any slots beyond the new count,
            ' before the array is resized; ReDim without Preserve would otherwise drop the handles
            ' while their GDI objects stayed allocated.
            iii = GetUbound(m_AlbumThumbBitmap, 0)
            For h = jjj To iii
                If m_AlbumThumbBitmap(h).hBitmap <> Nothing Then
                    ' àÍìxÇ∑Ç◊ÇƒÇÃhBitmapÇÍÇäJï˙èàóùÇçsÇ§
                    DeleteObject(m_AlbumThumbBitmap(h).hBitmap)
                    m_AlbumThumbBitmap(h).hBitmap = Nothing
                    m_AlbumThumbBitmap(h).strFileName = String.Empty
                End If
            Next h

            If Total_Kosu > 0 Then
                ' Gives indices 0..Total_Kosu so the loop can use the same 1-based picture numbers
                ' as PicArray.
                ReDim m_AlbumThumbBitmap(Total_Kosu) '###972
            Else
                ' FitPicFlag is always False when this branch runs, so no progress form was opened
                ' and only the Graphics needs disposing.
                g.Dispose()
                Exit Sub
            End If

            ' One header describes every thumbnail DIB: 24 bits per pixel, uncompressed; a
            ' positive biHeight makes it a bottom-up bitmap.
            With destBitmapInfoSrc
                .Initialize()
                .bmiHeader.biSize = Marshal.SizeOf(.bmiHeader)
                .bmiHeader.biBitCount = 24
                .bmiHeader.biHeight = ThumbNailHeight
                .bmiHeader.biWidth = ThumbNailWidth
                .bmiHeader.biPlanes = 1
                .bmiHeader.biCompression = BI_RGB
            End With

            ' The text settings go on the screen HDC; all drawing below happens on memory DCs
            ' created from it.
            tmpHDC = g.GetHdc
            SetTextColor(tmpHDC, cAlbum2.FromColor(Color.Black))
            SetBkMode(tmpHDC, TRANSPARENT)
            SetMapMode(tmpHDC, MM_TEXT)

            FitFlag = False
            ' ###260
            Dim jjjj As Integer
            For jjjj = 1 To Total_Kosu
                ' The name is recorded even when empty, so IsAlbumThumbBitmapValid can later
                ' compare every slot's name against PicArray.
                FileName = PicArray(jjjj)
                m_AlbumThumbBitmap(jjjj).strFileName = FileName
                If FileName <> String.Empty Then
                    ' The code goes on only when DrawPic returns 0 with a non-zero bitmap handle
                    ' in tmpBmp; FitFlag is False on every call.
                    i = DrawPic(m_AlbumDataFolderPath & FileName, tmpBmp, ThumbNailWidth, ThumbNailHeight, FitFlag, PicWidth, PicHeight, rtn)
                    If i = 0 Then
                        If tmpBmp Then
                            TempDC = CreateCompatibleDC(tmpHDC)
                            TempBmp = SelectObject(TempDC, tmpBmp)
                            ' Reads the loaded bitmap's real pixel size.
                            GetBitmapObject(tmpBmp, Marshal.SizeOf(GetType(cPublicVar.BitmapEx)), bmBit)
                            cWidth = bmBit.bmWidth
                            cHeight = bmBit.bmHeight
                            ' PicRect takes that size and the thumbnail size and returns the
                            ' destination position and size that StretchBlt uses below.
                            frmAlbum.PicRect(xPos, DrawWidth, yPos, DrawHeight, cWidth, cHeight, ThumbNailHeight, ThumbNailWidth)
                            ' A new DIB is made for each picture; its handle becomes the stored
                            ' thumbnail, so it is not deleted in this method.
                            dibHdr = CreateDIBSection(tmpHDC, destBitmapInfoSrc, DIB_RGB_COLORS, k, 0, 0)
                            If dibHdr Then
                                BackDC = CreateCompatibleDC(tmpHDC)
                                BackBmp = SelectObject(BackDC, dibHdr)

                                ' îwåiìhÇËÇ¬Ç‘ÇµÇΩÇ≠
                                SetRect(myRect, 0, 0, ThumbNailWidth, ThumbNailHeight)
                                ' Fills the whole thumbnail with RGB(224,224,224) first, so any
                                ' area outside the StretchBlt target rectangle shows as grey.
                                Brush = CreateSolidBrush(RGB(224, 224, 224))
                                PrevBrush = SelectObject(BackDC, Brush)
                                FillRect(BackDC, myRect, Brush)
                                SelectObject(BackDC, PrevBrush)
                                DeleteObject(Brush)

                                '·@
                                SetStretchBltMode(BackDC, UseModeStretchBlt)
                                SetBrushOrgEx(BackDC, 0, 0, 0)
                                Ret = StretchBlt(BackDC, xPos, yPos, DrawWidth, DrawHeight, TempDC, 0, 0, cWidth, cHeight, SRCCOPY)
                                ' Deselecting the DIB before DeleteDC keeps the bitmap alive; from
                                ' here on, m_AlbumThumbBitmap holds the handle until the cleanup
                                ' loop of the next run frees it.
                                SelectObject(BackDC, BackBmp)
                                DeleteDC(BackDC)
                                m_AlbumThumbBitmap(jjjj).hBitmap = dibHdr
                            End If
                            ' The loaded source bitmap is needed only for this one copy, so it is
                            ' deselected and deleted on each pass.
                            SelectObject(TempDC, TempBmp)
                            DeleteDC(TempDC)
                            DeleteObject(tmpBmp)
                        Else
                            'image Çä§ÇÊÇåòÇøÇ¡Ç‰ÇÔÇÕóLÇËÇ‹ÇπÇÒÅI
                            m_AlbumThumbBitmap(jjjj).hBitmap = Nothing
                        End If
                    Else
                        m_AlbumThumbBitmap(jjjj).hBitmap = Nothing
                    End If
                End If
                ' Lets pending UI events run between pictures, so a change to m_FlagBreak can be
                ' seen by the check below.
                System.Windows.Forms.Application.DoEvents()

                If FitPicFlag = True Then
                    With frmProgressBar
                        .ProgressBar1.Value = .ProgressBar1.Value + 1
                        .Label1.Text = jjjj.ToString & "/" & Total_Kosu.ToString
                        ' CInt rounds the percentage: picture 3 of 8 gives 37.5, which becomes 38.
                        .lblPercent.Text = "(" & CInt(jjjj / Total_Kosu * 100).ToString & "%)"
                        ' On abort, the slots already built keep their handles and the later slots
                        ' stay empty; the HDC is released before g is disposed.
                        If cPublicVar.m_FlagBreak = True Then
                            'Äûg—p
                            g.ReleaseHdc(tmpHDC)
                            g.Dispose()
                            .btnAbort.Visible = True
                            .Hide()
                            .Close()
                            Exit Sub
                        End If
                    End With
                Else
                End If
            Next jjjj


            If tmpHDC <> Nothing Then
                ' ÉÅÉÇÉäÉhÉåÉXÉRÉìÉeÉLÉXÉg
                g.ReleaseHdc(tmpHDC)
                tmpHDC = Nothing
            End If
            g.Dispose()
            If FitPicFlag = True Then
                frmProgressBar.btnAbort.Visible = True
                frmProgressBar.Hide()
                frmProgressBar.Close()
            Else
            End If

            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            ' The exception path releases the same resources; thumbnails built before the failure
            ' stay in the array.
            If tmpHDC <> Nothing Then
                ' ÉÅÉÇÉäÉhÉåÉXÉRÉìÉeÉLÉXÉg
                g.ReleaseHdc(tmpHDC)
            End If
            g.Dispose()
            If IsFormShown("frmProgressBar") = True Then
                frmProgressBar.Hide()
                frmProgressBar.Close()
            Else
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the highest index from 1 upward whose PicArray entry is non-empty, or 0 when there
    ''' is none. Gaps are skipped, so names at 1 and 3 with 2 empty give 3. In VB, Nothing compares
    ''' equal to String.Empty, so a Nothing entry counts as empty.
    ''' </summary>
    Public Function GetLastPicNum() As Integer
        Dim i As Integer
        GetLastPicNum = 0
        For i = 1 To GetUbound(PicArray, 0)
            '###194
            If PicArray(i) <> String.Empty Then
                GetLastPicNum = i
            End If
        Next
    End Function

    ''' <summary>
    ''' ÉAÉãÉoÉÄÇîjä¸Ç∑ÇÈÇ◊Ç´Ç©ÅAîªíf
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsAlbumThumbBitmapValid() As Boolean
        ' Returns False as soon as a slot that has a picture name in PicArray has no thumbnail
        ' name, or a different one ignoring case; otherwise returns True. Slots where PicArray is
        ' Nothing or empty never cause False. Thumbnail slots past PicArray's bound are skipped,
        ' and pictures past the thumbnail array's bound are not checked.
        Dim h As Integer
        Dim jjjj As Integer
        jjjj = 0
        Dim iii As Integer
        iii = GetUbound(m_AlbumThumbBitmap, 0)
        For h = jjjj To iii
            If h <= GetUbound(PicArray, 0) Then
                ' Both the Nothing and empty-name branches reach no verdict and simply move on to
                ' the next slot.
                If PicArray(h) Is Nothing Then
                    If m_AlbumThumbBitmap(h).strFileName Is Nothing Or m_AlbumThumbBitmap(h).strFileName = String.Empty Then
                        '1Ç¬ÇÃÉtÉ@ÉCÉãñºÇ∆Ç›Ç»Ç∑
                    Else
                        '1Ç¬ÇÃÉtÉ@ÉCÉãñºÇ∆Ç›Ç»Ç∑
                    End If
                Else
                    If PicArray(h) = String.Empty Then
                        If m_AlbumThumbBitmap(h).strFileName Is Nothing Or m_AlbumThumbBitmap(h).strFileName = String.Empty Then
                            '2Ç¬ÇÃÉtÉ@ÉCÉãñº
                        Else
                            '2Ç¬ÇÃÉtÉ@ÉCÉãñº
                        End If
                    Else
                        'ǼÈ░ÃﬂÇÃÉtÉ@ÉCÉãñºÇÕóÀ∞ÿ¥∞Ç≈ãLâØÇ≥ÇÍÇƒǪÅBÇªÇÃÉtÉ@ÉCÉãñºÇ™ÉÅÉÇÉäó·äQÇ≈Ç†ÇÈÇ©
                        If m_AlbumThumbBitmap(h).strFileName Is Nothing Or m_AlbumThumbBitmap(h).strFileName = String.Empty Then
                            '√ﬁ◊Ç∆ÇµÇƒóLå¯
                            Return False
                        Else
                            ' The comparison ignores case, so "A.JPG" matches "a.jpg".
                            If PicArray(h).ToLower = m_AlbumThumbBitmap(h).strFileName.ToLower Then
                                '√ﬁ◊Ç∆ÇµÇƒóLå¯
                            Else
                                '√ﬁ◊Ç™à·Ç§
                                ' Ç»ÇÒÇ©
                                Return False
                            End If
                        End If
                    End If
                End If
            Else
                'Ç›èàóù sICè¡ÇµÇΩÇ∆Ç´Ç»Ç«ÇÕÅA
            End If
        Next h
        Return True
    End Function

    ''' <summary>
    ''' Parses one row, Index, of object data from strXData starting at k, and leaves k just past
    ''' the last token used, so the caller can read the next block. The layout is one count token,
    ''' then per-type counts for columns 1..uBound1, then the object records themselves.
    ''' </summary>
    Public Sub ReadObjectInfo(ByVal Index As Integer, ByRef k As Integer, ByVal VerName As String)

        Dim i As Integer
        Dim uBound1 As Integer
        Dim j As Integer
        Dim tmpHScroll As Integer
        Dim tmpVScroll As Integer
        Dim m As Integer
        Dim n As Integer
        Dim LineCnt As Integer
        Dim TextBoxCnt As Integer
        Dim FlagYokoTextBoxExist As Boolean
        FlagYokoTextBoxExist = False
        TextBoxCnt = CInt(Val(strXData(k)))
        ' ResetAlbumTotalObject runs only when Index is 0, and it receives the first token as its
        ' count.
        If Index = 0 Then ResetAlbumTotalObject(TextBoxCnt) '###600
        ' Every per-type array is filled and walked with this one bound, taken from
        ' YokoTextBoxArray's second dimension, so all of them must be at least that wide in
        ' dimension 1.
        uBound1 = GetUbound(YokoTextBoxArray, 1)

        ' Steps past the count token before the per-type counts begin.
        k = k + 1 '***0616
        For i = 1 To uBound1
            ' Val reads the leading number in a token and gives 0 when there is none, so a blank
            ' token means zero objects of that type; CInt then rounds the value.
            YokoTextBoxArray(Index, i) = CInt(Val(strXData(k)))
            k = k + 1
        Next i
        For i = 1 To uBound1
            TateTextBoxArray(Index, i) = CInt(Val(strXData(k)))
            k = k + 1
        Next i
        For i = 1 To uBound1
            ArrowArray(Index, i) = CInt(Val(strXData(k)))
            k = k + 1
        Next i
        For i = 1 To uBound1
            EllipseArray(Index, i) = CInt(Val(strXData(k)))
            k = k + 1
        Next i
        For i = 1 To uBound1
            RectArray(Index, i) = CInt(Val(strXData(k)))
            k = k + 1
        Next i
        For i = 1 To uBound1
            LineArray(Index, i) = CInt(Val(strXData(k)))
            k = k + 1
        Next i
        For i = 1 To uBound1
            BracketsArray(Index, i) = CInt(Val(strXData(k)))
            k = k + 1
        Next i
        For i = 1 To uBound1
            CurlyBraceArray(Index, i) = CInt(Val(strXData(k)))
            k = k + 1
        Next i
        For i = 1 To uBound1
            LeftBracketArray(Index, i) = CInt(Val(strXData(k)))
            k = k + 1
        Next i
        For i = 1 To uBound1
            ClipPicArray(Index, i) = CInt(Val(strXData(k)))
            k = k + 1
        Next i
        For i = 1 To uBound1
            LineBalloonArray(Index, i) = CInt(Val(strXData(k)))
            k = k + 1
        Next i

        ' Counts for later object kinds are present only when IsVersionNameOver accepts the file's
        ' version name; otherwise the block is skipped, k does not move, and these arrays are left
        ' unchanged by this call.
        If IsVersionNameOver(VerName, "ProVer2.01.01", String.Empty) Then
            For i = 1 To uBound1
                PolygonArray(Index, i) = CInt(Val(strXData(k)))
                k = k + 1
            Next i
        End If
        If IsVersionNameOver(VerName, "ProVer2.05.23", String.Empty) Then
            For i = 1 To uBound1
                GroupArray(Index, i) = CInt(Val(strXData(k)))
                k = k + 1
            Next i
        End If
        If IsVersionNameOver(VerName, "ProVer2.05.25", String.Empty) Then
            For i = 1 To uBound1
                MeasureArray(Index, i) = CInt(Val(strXData(k)))
                k = k + 1
            Next i
        End If
        If IsVersionNameOver(VerName, "ProVer2.05.26", String.Empty) Then
            For i = 1 To uBound1
                PoleArray(Index, i) = CInt(Val(strXData(k)))
                k = k + 1
            Next i
        End If
        If IsVersionNameOver(VerName, "ProVer2.05.27", String.Empty) Then
            For i = 1 To uBound1
                LeadArray(Index, i) = CInt(Val(strXData(k)))
                k = k + 1
            Next i
        End If
        If IsVersionNameOver(VerName, "ProVer2.05.30", String.Empty) Then
            For i = 1 To uBound1
                AddLineArray(Index, i) = CInt(Val(strXData(k)))
                k = k + 1
            Next i
        End If

        ' Records are grouped by column n, and within each column they follow this fixed type
        ' order, which differs from the order of the counts above; each reader advances k itself.
        For n = 1 To uBound1
            m = RectArray(Index, n)
            For j = 1 To m
                Dim tmpRect As cRect = New cRect
                ReadcRectObjectData(k, tmpRect, VerName, False)
                ' The key is (n-1)*1000+j, so the fifth rectangle in column 2 gets "1005". Keys
                ' stay distinct only while a column holds at most 1000 objects of one type,
                ' because Collection.Add rejects a duplicate key.
                m_colRect(Index).Add(CStr((n - 1) * 1000 + j), tmpRect)
                tmpRect = Nothing
            Next j
            m = BracketsArray(Index, n)
            For j = 1 To m
                Dim tmpRect As cRect
                tmpRect = New cRect
                ReadcRectObjectData(k, tmpRect, VerName, False)
                m_colBrackets(Index).Add(CStr((n - 1) * 1000 + j), tmpRect)
                tmpRect = Nothing
            Next j
            m = CurlyBraceArray(Index, n)
            For j = 1 To m
                Dim tmp_cRect As cRect
                tmp_cRect = New cRect
                ReadcRectObjectData(k, tmp_cRect, VerName, False)
                m_colCurlyBrace(Index).Add(CStr((n - 1) * 1000 + j), tmp_cRect)
                tmp_cRect = Nothing
            Next j
            m = LeftBracketArray(Index, n)
            For j = 1 To m
                Dim tmpRect As cRect
                tmpRect = New cRect
                ReadcRectObjectData(k, tmpRect, VerName, False)
                m_colLeftBracket(Index).Add(CStr((n - 1) * 1000 + j), tmpRect)
                tmpRect = Nothing
            Next j
            m = LineArray(Index, n)
            For j = 1 To m
                Dim tmpLine As cLine
                tmpLine = New cLine
                ReadcLineObjectData(k, tmpLine, VerName, False)
                ' Lines from files that IsVersionNameOver does not rate at ProVer2.11.11 get no
                ' arrowheads at either end, whatever the reader set.
                If IsVersionNameOver(VerName, "ProVer2.11.11", String.Empty) Then
                Else
                    tmpLine.BeginArrowHeadStyle = EnumArrowHeadStyle.mm_None
                    tmpLine.EndArrowHeadStyle = EnumArrowHeadStyle.mm_None
                End If
                m_colLine(Index).Add(CStr((n - 1) * 1000 + j), tmpLine)
                tmpLine = Nothing
            Next j
            m = ArrowArray(Index, n)
            For j = 1 To m
                Dim tmpLine As cLine
                tmpLine = New cLine
                ReadcLineObjectData(k, tmpLine, VerName, False)
                m_colArrow(Index).Add(CStr((n - 1) * 1000 + j), tmpLine)
                tmpLine = Nothing
            Next j
            m = EllipseArray(Index, n)
            For j = 1 To m
                Dim tmpEllipse As cEllipse
                tmpEllipse = New cEllipse
                ReadcEllipseObjectData(k, tmpEllipse, VerName, False)
                m_colEllipse(Index).Add(CStr((n - 1) * 1000 + j), tmpEllipse)
                tmpEllipse = Nothing
            Next j
            m = TateTextBoxArray(Index, n)
            For j = 1 To m
                Dim tmpTextBox As cTextBox
                tmpTextBox = New cTextBox
                ReadcTextBoxObjectData(k, tmpTextBox, VerName, False)
                m_colTateTextBox(Index).Add(CStr((n - 1) * 1000 + j), tmpTextBox)
                tmpTextBox = Nothing
            Next j
            m = YokoTextBoxArray(Index, n)
            For j = 1 To m
                Dim tmpTextBox As cTextBox
                tmpTextBox = New cTextBox
                ReadcTextBoxObjectData(k, tmpTextBox, VerName, False)
                ' The first Yoko text box in this call with PicInfo set supplies the SATUEIBI
                ' font, size and colour settings, and FlagYokoTextBoxExist stops later ones from
                ' overwriting them. retFontListIndex maps the stored font size to a list index.
                If tmpTextBox.PicInfo AndAlso Not FlagYokoTextBoxExist Then
                    With tmpTextBox
                        m_SATUEIBIFontNameIndex = .RectFontName
                        m_SATUEIBIFlagFontBold = .RectFontBold
                        m_SATUEIBIFontSizeIndex = retFontListIndex(.RectFontSize)
                        m_SATUEIBIBackColorIndex = .BackColorIndex
                        m_SATUEIBIFontColorIndex = .RectFontColorIndex
                    End With
                    FlagYokoTextBoxExist = True
                End If

                m_colYokoTextBox(Index).Add(CStr((n - 1) * 1000 + j), tmpTextBox)

                tmpTextBox = Nothing
            Next j
            m = ClipPicArray(Index, n)
            For j = 1 To m
                Dim tmpClipPic As cClipPic
                tmpClipPic = New cClipPic
                ReadcClipPicObjectData(k, tmpClipPic, VerName, False)
                m_colClipPic(Index).Add(CStr((n - 1) * 1000 + j), tmpClipPic)
                tmpClipPic = Nothing
            Next j
            m = LineBalloonArray(Index, n)
            For j = 1 To m
                Dim tmpLineBalloon As cLineBalloon
                tmpLineBalloon = New cLineBalloon
                ReadcLineBalloonObjectData(k, tmpLineBalloon, VerName, False)
                m_colLineBalloon(Index).Add(CStr((n - 1) * 1000 + j), tmpLineBalloon)
                tmpLineBalloon = Nothing
            Next j
            ' Which polygon reader is used depends on the version: ProVer2.03.10 and later use
            ' ReadPolygonObjectDataEx, earlier files use ReadPolygonObjectData, and the two
            ' consume different record layouts from strXData.
            If IsVersionNameOver(VerName, "ProVer2.01.01", String.Empty) Then
                m = PolygonArray(Index, n)
                If IsVersionNameOver(VerName, "ProVer2.03.10", String.Empty) Then
                    For j = 1 To m
                        Dim tmpPolygon As cPolygon = New cPolygon
                        ReadPolygonObjectDataEx(k, tmpPolygon, VerName, False)
                        m_colPolygon(Index).Add(CStr((n - 1) * 1000 + j), tmpPolygon)
                        tmpPolygon = Nothing
                    Next j
                Else
                    For j = 1 To m
                        Dim tmpPolygon As cPolygon
                        tmpPolygon = New cPolygon
                        ReadPolygonObjectData(k, tmpPolygon, VerName, False)
                        m_colPolygon(Index).Add(CStr((n - 1) * 1000 + j), tmpPolygon)
                        tmpPolygon = Nothing
                    Next j
                End If
            End If
            If IsVersionNameOver(VerName, "ProVer2.05.23", String.Empty) Then
                m = GroupArray(Index, n)
                For j = 1 To m
                    Dim tmpGroup As cGroup
                    tmpGroup = New cGroup
                    ReadcGroupObjectData(k, tmpGroup, VerName, False)
                    m_colGroup(Index).Add(CStr((n - 1) * 1000 + j), tmpGroup)
                    tmpGroup = Nothing
                Next j
            End If
            If IsVersionNameOver(VerName, "ProVer2.05.25", String.Empty) Then
                m = MeasureArray(Index, n)
                For j = 1 To m
                    Dim tmpMeasure As cMeasure
                    tmpMeasure = New cMeasure
                    ReadcMeasureObjectData(k, tmpMeasure, VerName, False)
                    m_colMeasure(Index).Add(CStr((n - 1) * 1000 + j), tmpMeasure)
                    tmpMeasure = Nothing
                Next j
            End If
            If IsVersionNameOver(VerName, "ProVer2.05.26", String.Empty) Then
                m = PoleArray(Index, n)
                For j = 1 To m
                    Dim tmpPole As cPole
                    tmpPole = New cPole
                    ReadcPoleObjectData(k, tmpPole, VerName, False)
                    m_colPole(Index).Add(CStr((n - 1) * 1000 + j), tmpPole)
                    tmpPole = Nothing
                Next j
            End If
            If IsVersionNameOver(VerName, "ProVer2.05.27", String.Empty) Then
                m = LeadArray(Index, n)
                For j = 1 To m
                    Dim tmpLead As cLead
                    tmpLead = New cLead
                    ReadcLeadObjectData(k, tmpLead, VerName, False)
                    m_colLead(Index).Add(CStr((n - 1) * 1000 + j), tmpLead)
                    tmpLead = Nothing
                Next j
            End If

            If IsVersionNameOver(VerName, "ProVer2.05.30", String.Empty) Then
                m = AddLineArray(Index, n)
                For j = 1 To m
                    Dim tmpAddLine As cLine
                    tmpAddLine = New cLine
                    ReadcAddLineObjectData(k, tmpAddLine, VerName, False)
                    m_colAddLine(Index).Add(CStr((n - 1) * 1000 + j), tmpAddLine)
                    tmpAddLine = Nothing
                Next j
            End If

        Next n
        ' For row 0 of files whose version name IsVersionNameOver accepts against both
        ' ProVer2.05.25 and ProVer2.06.16, each measure object's font attributes are copied with
        ' CopyFontAttriFromMeasureObject, using its ArrowNum as the index. This runs after all
        ' records are read, so every measure is already in m_colMeasure.
        If (Index = 0) Then
            If IsVersionNameOver(VerName, "ProVer2.05.25", "ProVer2.06.16") Then
                '2.05.25ÅF åvë™ÉIÉuÉWÉFÉNÉgâºé¿ëï?
                ' ŒvÇÍóÚÇøÇçÏÇ¡ÇƒÇµÇ‹Ç¡ÇΩÇæÇﬂÅA2.06.16ÇÃÉoÅ[ÉWÉáÉìÇ©ÇÁÇÕÉvÉçÉpÉeÉBÉRÉsÅ[ÇÕçsÇÌÇ»Ç¢ÅB
                For n = 1 To uBound1
                    m = MeasureArray(Index, n)
                    For j = 1 To m
                        Dim mM As cMeasure
                        Dim idx As Integer

                        ' Looks the measure up with the same key scheme used when it was added, so
                        ' n and j address the object stored for that column and position.
                        mM = m_colMeasure(Index)(CStr((n - 1) * 1000 + j))
                        If mM Is Nothing Then
                        Else
                            idx = mM.ArrowNum
                            CopyFontAttriFromMeasureObject(n, Index, idx, mM)
                            mM = Nothing
                        End If
                    Next j
                Next n
            End If
        End If
    End Sub

#End Region
End Module
