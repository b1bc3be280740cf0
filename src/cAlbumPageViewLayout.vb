' Builds and paints the page-view thumbnails of an album. RenewalPageView frees the old GDI
' bitmaps in m_hPageViewBitmap and renders a fresh one for each visible page through
' GethPageViewBitmap, SetPageViewRect and DrawTemplate. DrawPicPageView later blits those bitmaps,
' centered, into each PictureBox, then adds a page-number label and an optional hatch overlay.
' Thumbnail PicIndex maps to a page through GetPageNumLFromPageViewIndex; in the double layouts it
' shows two consecutive pages, stored in slots PicIndex*2 and PicIndex*2+1. GetPageViewPicRect
' calls one of four GetTemplateDraw*PicRect routines to compute each picture cell's rectangle in
' bitmap pixels. DrawPicPageViewSelectedRectangle and GetPicPageViewDropTargetPicNum shift those
' rectangles by the painter's centering offsets, the first to outline a picture and the second to
' turn a point into a picture number.
Imports System.Runtime.InteropServices

Module cAlbumPageViewLayout
    Public Enum EnumSelectArea As Integer
        MM_PicOnly = 0
        MM_Whole = 1
    End Enum
    ''' <summary>
    ''' Holds ten GDI bitmap handles (indices 0 to 9), one per thumbnail page, with zero marking an
    ''' empty slot. In SinglePage, slot k belongs to thumbnail k. In the double layouts, slots 2k
    ''' and 2k+1 hold the left and right page of thumbnail k. GethPageViewBitmap fills the slots and
    ''' DeletehPageViewBitmap releases them.
    ''' </summary>
    Public m_hPageViewBitmap(9) As Integer
    ''' <summary>
    ''' When True, DrawPicPageView covers the whole thumbnail with a 20 percent hatch after painting
    ''' it; RenewalPageView sets it back to False.
    ''' </summary>
    Public m_FlagHatchBrush As Boolean = False

    ''' <summary>
    ''' Outlines picture TargetPicNum with a 3-pixel pen in SelectedColor, but only when that
    ''' picture's page is shown in thumbnail PicIndex (as the single page, or as the left or right
    ''' page of a spread); otherwise nothing is drawn. The rectangle comes from GetPageViewPicRect
    ''' in page-bitmap pixels. It is shifted by the same centering offset DrawPicPageView gives the
    ''' page bitmap.
    ''' </summary>
    Public Sub DrawPicPageViewSelectedRectangle(ByVal Pict As PictureBox, ByVal TargetPicNum As Integer, ByVal g As Graphics, ByVal PicIndex As Integer, ByVal SelectedColor As Color)
        Dim tmppageNum As Integer, i As Integer
        Dim tmpH As Integer, tmpW As Integer
        Dim tmpPen As Pen, jCenter As Integer, PPCenter As Integer, Rect As cAPIFunctions.RECTEx
        Dim tmpRect As Rectangle, LayoutStyle As Integer
        ' Whole starts unallocated; GetPageViewPicRect allocates and fills it.
        Dim Whole As cAPIFunctions.RECTEx()
        ' Rejects picture numbers outside 1 to the count GetTotalKosu reports for the last page,
        ' so zero and negative numbers draw nothing.
        If (TargetPicNum <= 0) Or (TargetPicNum > cPageAttribute.GetTotalKosu(cPublicVar.m_TotalpageNum)) Then Exit Sub
        ' Page shown in this thumbnail; in the double layouts this is the left page and the right
        ' page is one more.
        tmppageNum = GetPageNumLFromPageViewIndex(PicIndex)

        ' LayoutStyle receives the value of GetPicPageNum and is used as a page number from here
        ' on: it is compared with the thumbnail's page and passed to GetPageViewPicRect and
        ' SetPageViewRect.
        LayoutStyle = cPageAttribute.GetPicPageNum(TargetPicNum)

        ' Zero-based position of the picture within its page, used to index the rectangle array; a
        ' position of 0 or less gives i below 0, which the bounds checks below filter out.
        i = cPageAttribute.GetPicPos(TargetPicNum) - 1
        ' No branch leaves the method after this point, so the Dispose at the end is reached on
        ' every path.
        tmpPen = New Pen(SelectedColor, 3)

        ' Round joins soften the corners of the thick outline.
        tmpPen.LineJoin = Drawing2D.LineJoin.Round
        Select Case cPublicVar.LayoutType
            Case cPublicVar.LayoutPage.SinglePage
                ' Only a picture on this thumbnail's own page can be outlined.
                If LayoutStyle = tmppageNum Then
                    ' Whole receives one rectangle per grid cell of the page, in bitmap pixels,
                    ' with the origin at the page's top-left corner.
                    GetPageViewPicRect(LayoutStyle, Whole)
                    ' Guards against positions beyond the page's cell count, e.g. a position of 7
                    ' on a page whose grid has only 6 cells.
                    If (i >= 0) And (i <= cDrawPicture.GetUbound(Whole, 0)) Then
                        tmpRect = New Rectangle(Whole(i).intLeft, Whole(i).intTop, Whole(i).intRight - Whole(i).intLeft, Whole(i).intBottom - Whole(i).intTop)
                        Rect = SetPageViewRect(LayoutStyle)
                        tmpW = Rect.intRight - Rect.intLeft
                        tmpH = Rect.intBottom - Rect.intTop
                        ' Same offset DrawPicPageView uses to center the page bitmap. The Double
                        ' quotient is rounded when assigned to Integer: Pict.Width 301 and page
                        ' width 200 give 50.5, which rounds to even, 50.
                        jCenter = (Pict.Width - tmpW) / 2
                        PPCenter = (Pict.Height - tmpH) / 2
                        tmpRect.Offset(jCenter, PPCenter)
                        ' Moves the outline 2 pixels outward on every side; e.g. a 100x80 cell at
                        ' (40,30) becomes 104x84 at (38,28).
                        tmpRect = New Rectangle(tmpRect.Left - 2, tmpRect.Top - 2, tmpRect.Width + 4, tmpRect.Height + 4)
                        g.DrawRectangle(tmpPen, tmpRect)
                    End If
                End If
            ' Both double layouts share one geometry: the control is split into two halves with a
            ' 3-pixel gap between them.
            Case cPublicVar.LayoutPage.DoublePage, cPublicVar.LayoutPage.Single_DoublePage
                If LayoutStyle = tmppageNum Then
                    GetPageViewPicRect(LayoutStyle, Whole)
                    If (i >= 0) And (i <= cDrawPicture.GetUbound(Whole, 0)) Then
                        tmpRect = New Rectangle(Whole(i).intLeft, Whole(i).intTop, Whole(i).intRight - Whole(i).intLeft, Whole(i).intBottom - Whole(i).intTop)
                        Rect = SetPageViewRect(LayoutStyle)
                        tmpW = Rect.intRight - Rect.intLeft
                        tmpH = Rect.intBottom - Rect.intTop
                        ' Left-page offset. With Pict.Width 603 and page width 250, (603 - 3 -
                        ' 500) / 2 = 50, so the left page ends exactly at x = 300, the middle of
                        ' the 600 usable pixels.
                        jCenter = (Pict.Width - 3 - tmpW * 2) / 2
                        PPCenter = (Pict.Height - tmpH) / 2
                        tmpRect.Offset(jCenter, PPCenter)
                        tmpRect = New Rectangle(tmpRect.Left - 2, tmpRect.Top - 2, tmpRect.Width + 4, tmpRect.Height + 4)
                        g.DrawRectangle(tmpPen, tmpRect)
                    End If
                ElseIf LayoutStyle = tmppageNum + 1 Then
                    GetPageViewPicRect(LayoutStyle, Whole)
                    If (i >= 0) And (i <= cDrawPicture.GetUbound(Whole, 0)) Then
                        tmpRect = New Rectangle(Whole(i).intLeft, Whole(i).intTop, Whole(i).intRight - Whole(i).intLeft, Whole(i).intBottom - Whole(i).intTop)
                        Rect = SetPageViewRect(LayoutStyle)
                        tmpW = Rect.intRight - Rect.intLeft
                        tmpH = Rect.intBottom - Rect.intTop
                        ' Right-page offset starts past the left half and the 3-pixel gap; with
                        ' the same numbers it is 300 + 3 + 50 = 353.
                        jCenter = (Pict.Width - 3) / 2 + 3 + (Pict.Width - 3 - tmpW * 2) / 2
                        PPCenter = (Pict.Height - tmpH) / 2
                        tmpRect.Offset(jCenter, PPCenter)
                        tmpRect = New Rectangle(tmpRect.Left - 2, tmpRect.Top - 2, tmpRect.Width + 4, tmpRect.Height + 4)
                        g.DrawRectangle(tmpPen, tmpRect)
                    End If
                End If
        End Select
        tmpPen.Dispose()
    End Sub

    ''' <summary>
    ''' Maps a point in thumbnail PicIndex's control coordinates to a picture number, or returns -1
    ''' when the point lies on no picture cell. It first picks the page under the point (by half of
    ''' the control in the double layouts). It then moves that page's cell rectangles into control
    ''' coordinates and tests them in index order, so the lowest-indexed cell containing the point
    ''' wins.
    ''' </summary>
    Public Function GetPicPageViewDropTargetPicNum(ByVal Pict As PictureBox, ByVal PicIndex As Integer, ByVal pos As Point) As Integer
        Dim jCenter As Integer, PPCenter As Integer, tmpW As Integer, tmpH As Integer
        Dim Whole() As cAPIFunctions.RECTEx, i As Integer, ShiftKosu As Integer, Rect As cAPIFunctions.RECTEx
        Dim LayoutStyle As Integer
        Dim tmppageNum As Integer = GetPageNumLFromPageViewIndex(PicIndex)
        ' -1 is the result for misses and for layout types the Select does not handle.
        GetPicPageViewDropTargetPicNum = -1

        Select Case cPublicVar.LayoutType
            Case cPublicVar.LayoutPage.SinglePage
                LayoutStyle = tmppageNum
                GetPageViewPicRect(LayoutStyle, Whole)
                ' The page's pixel size gives the same centering the bitmap received when it was
                ' painted.
                Rect = SetPageViewRect(LayoutStyle)
                tmpW = Rect.intRight - Rect.intLeft
                tmpH = Rect.intBottom - Rect.intTop
                jCenter = (Pict.Width - tmpW) / 2
                PPCenter = (Pict.Height - tmpH) / 2
                ' Picture numbers run across pages: the count GetTotalKosu reports for the
                ' previous page is added to the cell index. E.g. a count of 8 and a hit on cell
                ' index 2 return 8 + 2 + 1 = 11.
                ShiftKosu = cPageAttribute.GetTotalKosu(LayoutStyle - 1)
                For i = 0 To cDrawPicture.GetUbound(Whole, 0)
                    ' Shifts each cell by the centering offset so it lines up with the bitmap as
                    ' DrawPicPageView placed it.
                    cAPIFunctions.OffsetRect(Whole(i), jCenter, PPCenter)
                    ' PtInRect reports non-zero when the point is inside the rectangle.
                    If cAPIFunctions.PtInRect(Whole(i), pos.X, pos.Y) <> 0 Then Return ShiftKosu + i + 1
                Next
            Case cPublicVar.LayoutPage.DoublePage, cPublicVar.LayoutPage.Single_DoublePage
                ' Points left of the midpoint go to the left page and the rest to the right page;
                ' with Width 603 the split falls at 301.5, so x = 301 is left and 302 is right.
                If pos.X < Pict.Width / 2 Then
                    LayoutStyle = tmppageNum
                Else
                    LayoutStyle = tmppageNum + 1
                End If
                ' In DoublePage the left page number can be 0, for which RenewalPageView never
                ' renders a bitmap, so a point there yields -1.
                If (cPublicVar.LayoutType = cPublicVar.LayoutPage.DoublePage) AndAlso (LayoutStyle = 0) Then Return -1
                If LayoutStyle = tmppageNum Then
                    GetPageViewPicRect(LayoutStyle, Whole)
                    Rect = SetPageViewRect(LayoutStyle)
                    tmpW = Rect.intRight - Rect.intLeft
                    tmpH = Rect.intBottom - Rect.intTop
                    ' Same left-page offset as DrawPicPageView and
                    ' DrawPicPageViewSelectedRectangle; the three must stay in step or hits drift
                    ' away from what is drawn.
                    jCenter = (Pict.Width - 3 - tmpW * 2) / 2
                    PPCenter = (Pict.Height - tmpH) / 2
                    ShiftKosu = cPageAttribute.GetTotalKosu(LayoutStyle - 1)
                    For i = 0 To cDrawPicture.GetUbound(Whole, 0)
                        cAPIFunctions.OffsetRect(Whole(i), jCenter, PPCenter)
                        If cAPIFunctions.PtInRect(Whole(i), pos.X, pos.Y) <> 0 Then Return ShiftKosu + i + 1
                    Next
                ElseIf LayoutStyle = tmppageNum + 1 Then
                    GetPageViewPicRect(LayoutStyle, Whole)
                    Rect = SetPageViewRect(LayoutStyle)
                    tmpW = Rect.intRight - Rect.intLeft
                    tmpH = Rect.intBottom - Rect.intTop
                    ' Right-page offset, matching the right-hand blit in DrawPicPageView.
                    jCenter = (Pict.Width - 3) / 2 + 3 + (Pict.Width - 3 - tmpW * 2) / 2
                    PPCenter = (Pict.Height - tmpH) / 2
                    ' The right page's picture numbers continue after all pictures up to the left
                    ' page.
                    ShiftKosu = cPageAttribute.GetTotalKosu(LayoutStyle - 1)
                    For i = 0 To cDrawPicture.GetUbound(Whole, 0)
                        cAPIFunctions.OffsetRect(Whole(i), jCenter, PPCenter)
                        If cAPIFunctions.PtInRect(Whole(i), pos.X, pos.Y) <> 0 Then Return ShiftKosu + i + 1
                    Next
                End If
        End Select
    End Function

    ''' <summary>
    ''' Fills WholeRect with the cell rectangles of page tmpPageNum, choosing the routine by the
    ''' page's layout style. Style values other than 1 to 4 leave WholeRect as it was passed in.
    ''' Each routine allocates the array itself, so callers may pass an unallocated array.
    ''' </summary>
    Friend Sub GetPageViewPicRect(ByVal tmpPageNum As Integer, ByRef WholeRect() As cAPIFunctions.RECTEx)
        Select Case cPageAttribute.GetLayoutStyle(tmpPageNum)
            Case 1
                GetTemplateDraw1PicRect(tmpPageNum, WholeRect)
            Case 2
                GetTemplateDraw2PicRect(tmpPageNum, WholeRect)
            Case 3
                GetTemplateDraw3PicRect(tmpPageNum, WholeRect)
            Case 4
                GetTemplateDraw4PicRect(tmpPageNum, WholeRect)
        End Select
    End Sub

    ''' <summary>
    ''' Paints thumbnail PicIndex from the bitmaps prepared by RenewalPageView. SinglePage shows one
    ''' centered page; the other layouts show a left and a right page side by side, each drawn only
    ''' when its slot holds a non-zero handle. The GDI blits go through an HDC borrowed from g.
    ''' Labels and hatch are drawn with GDI+ only after ReleaseHdc, because the Graphics cannot draw
    ''' while its HDC is checked out.
    ''' </summary>
    Public Sub DrawPicPageView(ByVal Pict As PictureBox, ByVal g As Graphics, ByVal PicIndex As Integer)
        Dim PicData As cPublicVar.BitmapEx, BmpHeight As Integer, BmpWidth As Integer, Retu As Integer, myDC As Integer, myDC2 As Integer
        ' The label font and format are disposed near the end; the number is right-aligned and
        ' vertically centered in its 25x15 box.
        Dim tmpFont As New Font("MS UI Gothic", 9, FontStyle.Bold), myDC_1 As Integer, myRectan As Rectangle, tmppageNum As Integer
        Dim tmpString As New StringFormat
        tmpString.Alignment = StringAlignment.Far
        tmpString.LineAlignment = StringAlignment.Center
        ' Page of this thumbnail, or its left page in the double layouts; -1 when the current page
        ' is out of range.
        tmppageNum = GetPageNumLFromPageViewIndex(PicIndex)

        Dim brushHatch As Drawing2D.HatchBrush
        Dim currentHatchStyle As System.Drawing.Drawing2D.HatchStyle
        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
            If m_hPageViewBitmap(PicIndex) <> 0 Then
                ' Reads the bitmap header for its pixel size, which decides where the bitmap is
                ' centered.
                Retu = cAPIFunctions.GetBitmapObject(m_hPageViewBitmap(PicIndex), Marshal.SizeOf(PicData), PicData)
                BmpWidth = PicData.bmWidth
                BmpHeight = PicData.bmHeight
                myDC = g.GetHdc()
                ' A memory DC holds the bitmap as the BitBlt source.
                myDC2 = cAPIFunctions.CreateCompatibleDC(myDC)
                ' The DC's previous object is kept and selected back before DeleteDC. The page
                ' bitmap is then no longer held by the DC when the DC is destroyed, and it can be
                ' blitted again on the next paint.
                myDC_1 = cAPIFunctions.SelectObject(myDC2, m_hPageViewBitmap(PicIndex))
                Retu = cAPIFunctions.SetStretchBltMode(myDC, 3)
                ' Centers the bitmap; e.g. Pict.Width 300 and BmpWidth 212 put it at x = 44.
                Retu = cAPIFunctions.BitBlt(myDC, (Pict.Width - BmpWidth) / 2, (Pict.Height - BmpHeight) / 2, Pict.Width, BmpHeight, _
                            myDC2, 0, 0, cAPIFunctions.SRCCOPY)
                cAPIFunctions.SelectObject(myDC2, myDC_1)
                cAPIFunctions.DeleteDC(myDC2)
                ' The HDC must be released before FillRectangle and DrawString, since GDI+ calls
                ' on g fail while it is checked out.
                g.ReleaseHdc(myDC)
                ' Only real pages get a label; slots at page 0 or below stay unlabeled.
                If tmppageNum > 0 Then
                    myRectan = New Rectangle(0, 0, 25, 15)
                    g.FillRectangle(Brushes.LightGray, myRectan)
                    Dim tmpStr As String
                    tmpStr = tmppageNum.ToString
                    g.DrawString(tmpStr, tmpFont, Brushes.Black, myRectan, tmpString)
                End If
            End If
        Else
            ' One HDC serves both pages and is released once, after both blits.
            myDC = g.GetHdc()
            ' The left page of the spread lives in slot PicIndex*2.
            If m_hPageViewBitmap(PicIndex * 2) <> 0 Then
                Retu = cAPIFunctions.GetBitmapObject(m_hPageViewBitmap(PicIndex * 2), Marshal.SizeOf(PicData), PicData)
                BmpWidth = PicData.bmWidth
                BmpHeight = PicData.bmHeight
                myDC2 = cAPIFunctions.CreateCompatibleDC(myDC)
                myDC_1 = cAPIFunctions.SelectObject(myDC2, m_hPageViewBitmap(PicIndex * 2))
                Retu = cAPIFunctions.SetStretchBltMode(myDC, 3)
                ' Left page at x = (Width - 3 - 2*BmpWidth) / 2, so it ends at the middle of the
                ' usable width; e.g. 603 and 250 give x = 50.
                Retu = cAPIFunctions.BitBlt(myDC, (Pict.Width - 3 - BmpWidth * 2) / 2, (Pict.Height - BmpHeight) / 2, (Pict.Width - 3) / 2, BmpHeight, _
                    myDC2, 0, 0, cAPIFunctions.SRCCOPY)
                cAPIFunctions.SelectObject(myDC2, myDC_1)
                cAPIFunctions.DeleteDC(myDC2)
            End If
            ' The right page of the spread lives in slot PicIndex*2+1.
            If m_hPageViewBitmap(PicIndex * 2 + 1) <> 0 Then
                Retu = cAPIFunctions.GetBitmapObject(m_hPageViewBitmap(PicIndex * 2 + 1), Marshal.SizeOf(PicData), PicData)
                BmpWidth = PicData.bmWidth
                BmpHeight = PicData.bmHeight
                myDC2 = cAPIFunctions.CreateCompatibleDC(myDC)
                myDC_1 = cAPIFunctions.SelectObject(myDC2, m_hPageViewBitmap(PicIndex * 2 + 1))
                Retu = cAPIFunctions.SetStretchBltMode(myDC, 3)
                ' The right page starts past the left half and the 3-pixel gap: 300 + 3 + 50 = 353
                ' for the same numbers.
                Retu = cAPIFunctions.BitBlt(myDC, (Pict.Width - 3) / 2 + 3 + (Pict.Width - 3 - BmpWidth * 2) / 2, (Pict.Height - BmpHeight) / 2, (Pict.Width - 3) / 2, BmpHeight, _
                    myDC2, 0, 0, cAPIFunctions.SRCCOPY)
                cAPIFunctions.SelectObject(myDC2, myDC_1)
                cAPIFunctions.DeleteDC(myDC2)
            End If
            g.ReleaseHdc(myDC)
            ' The left label needs a rendered left bitmap and a positive page number; page 0 in
            ' DoublePage has neither bitmap nor label.
            If (m_hPageViewBitmap(PicIndex * 2) <> 0) AndAlso (tmppageNum >= 0) Then
                If tmppageNum > 0 Then
                    myRectan = New Rectangle(0, 0, 25, 15)
                    g.FillRectangle(Brushes.LightGray, myRectan)
                    Dim tmpStr As String
                    tmpStr = tmppageNum.ToString
                    g.DrawString(tmpStr, tmpFont, Brushes.Black, myRectan, tmpString)
                End If
            End If
            ' The right label sits in the top-right 25x15 box and shows tmppageNum + 1; it is
            ' skipped when that page would exceed m_TotalpageNum.
            If (m_hPageViewBitmap(PicIndex * 2 + 1) <> 0) AndAlso (tmppageNum >= 0) AndAlso (tmppageNum + 1 <= cPublicVar.m_TotalpageNum) Then
                myRectan = New Rectangle(Pict.ClientRectangle.Width - 25, 0, 25, 15)
                g.FillRectangle(Brushes.LightGray, myRectan)
                Dim tmpStr As String
                tmpStr = (tmppageNum + 1).ToString
                g.DrawString(tmpStr, tmpFont, Brushes.Black, myRectan, tmpString)
            End If
        End If
        tmpFont.Dispose()
        tmpString.Dispose()
        ' The hatch is painted last, so it covers bitmaps and labels alike; its white is half
        ' transparent (alpha 128), leaving the page visible under the black pattern.
        If m_FlagHatchBrush Then
            ' Enum.Parse turns the name into HatchStyle.Percent20.
            currentHatchStyle = CType([Enum].Parse(GetType(System.Drawing.Drawing2D.HatchStyle), "Percent20"), Drawing2D.HatchStyle)
            brushHatch = New System.Drawing.Drawing2D.HatchBrush(currentHatchStyle, Color.Black, Color.FromArgb(128, Color.White))
            g.FillRectangle(brushHatch, New Rectangle(0, 0, Pict.Width, Pict.Height))
            brushHatch.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Returns the page shown by thumbnail PicIndex, centered on m_PageNumL, so the middle
    ''' thumbnail (index m_PicPageViewRow \ 2) shows m_PageNumL. In SinglePage, 5 rows and
    ''' m_PageNumL 7 give pages 5 to 9 for indices 0 to 4. The double layouts step two pages per
    ''' thumbnail: m_PageNumL 6 gives left pages 2, 4, 6, 8, 10. Edge thumbnails can get 0, negative
    ''' or too-large pages; -1 is returned when m_PageNumL is out of range.
    ''' </summary>
    Public Function GetPageNumLFromPageViewIndex(ByVal PicIndex As Integer) As Integer
        Dim iCenter As Integer
        ' Integer division: 5 rows give 2, and 4 rows also give 2.
        iCenter = cAlbumLayout.m_PicPageViewRow \ 2
        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
            If (cPublicVar.m_PageNumL >= 1) And (cPublicVar.m_PageNumL <= cPublicVar.m_TotalpageNum) Then Return cPublicVar.m_PageNumL - iCenter + PicIndex
        ElseIf cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
            If (cPublicVar.m_PageNumL >= 1) And (cPublicVar.m_PageNumL <= cPublicVar.m_TotalpageNum) Then Return cPublicVar.m_PageNumL - iCenter * 2 + PicIndex * 2
        Else
            ' Only DoublePage accepts an m_PageNumL of 0, so its spreads can begin at page 0.
            If (cPublicVar.m_PageNumL >= 0) And (cPublicVar.m_PageNumL <= cPublicVar.m_TotalpageNum) Then Return cPublicVar.m_PageNumL - iCenter * 2 + PicIndex * 2
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Deletes every non-zero handle in m_hPageViewBitmap and zeroes its slot, so a second call
    ''' does nothing and DrawPicPageView skips the cleared slots.
    ''' </summary>
    Public Sub DeletehPageViewBitmap()
        Dim i As Integer
        For i = 0 To cDrawPicture.GetUbound(m_hPageViewBitmap, 0)
            If m_hPageViewBitmap(i) <> 0 Then
                cAPIFunctions.DeleteObject(m_hPageViewBitmap(i))
                m_hPageViewBitmap(i) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds all thumbnail bitmaps around m_PageNumL. It frees the old handles, then renders
    ''' each page of the visible window into the slot that GetPageNumLFromPageViewIndex maps to it.
    ''' It then clears the hatch flag and notifies the form.
    ''' </summary>
    Public Sub RenewalPageView()
        Dim i As Integer
        Dim Index As Integer, iCenter As Integer
        Index = 0
        iCenter = cAlbumLayout.m_PicPageViewRow \ 2
        ' Freeing first also zeroes every slot, which is what keeps skipped pages empty.
        DeletehPageViewBitmap()

        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
            ' Index advances with i, and pages at or below 0 still advance Index without
            ' rendering. So page m_PageNumL - iCenter maps to slot 0 and the middle slot gets
            ' m_PageNumL.
            For i = cPublicVar.m_PageNumL - iCenter To cPublicVar.m_PageNumL + iCenter
                If i <= 0 Then
                    Index += 1
                Else
                    If i > cPublicVar.m_TotalpageNum Then
                        ' Pages past the end stop the loop, and the remaining slots stay zero.
                        Exit For
                    Else
                        GethPageViewBitmap(Index, i)
                        Index += 1
                    End If
                End If
            Next i
        ElseIf cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
            ' The double layouts cover 4*iCenter + 2 pages, two per thumbnail. With iCenter 2 that
            ' is pages m_PageNumL - 4 to m_PageNumL + 5 in slots 0 to 9, the full size of
            ' m_hPageViewBitmap.
            For i = cPublicVar.m_PageNumL - iCenter * 2 To cPublicVar.m_PageNumL + iCenter * 2 + 1
                If i <= 0 Then
                    Index += 1
                Else
                    If i > cPublicVar.m_TotalpageNum Then
                        Exit For
                    Else
                        GethPageViewBitmap(Index, i)
                        Index += 1
                    End If
                End If
            Next i
        Else
            ' DoublePage walks the same page window as Single_DoublePage.
            For i = cPublicVar.m_PageNumL - iCenter * 2 To cPublicVar.m_PageNumL + iCenter * 2 + 1
                If i <= 0 Then
                    Index += 1
                Else
                    If i > cPublicVar.m_TotalpageNum Then
                        Exit For
                    Else
                        GethPageViewBitmap(Index, i)
                        Index += 1
                    End If
                End If
            Next i
        End If
        ' Freshly built thumbnails show without the hatch overlay.
        m_FlagHatchBrush = False
        frmAlbum.PicPageViewVisibleChange()
    End Sub

    ''' <summary>
    ''' Creates the bitmap for page tmpPageNum in slot Index, sized by SetPageViewRect, and draws
    ''' the page's template into it. An empty rectangle (e.g. when frmAlbum.PicPageView(0) is
    ''' Nothing) or a zero handle from GethBitmap leaves the slot untouched.
    ''' </summary>
    Public Sub GethPageViewBitmap(ByVal Index As Integer, ByVal tmpPageNum As Integer)
        Dim Rect As cAPIFunctions.RECTEx
        Rect = SetPageViewRect(tmpPageNum)
        If cAPIFunctions.IsRectEmpty(Rect) <> 0 Then Exit Sub

        m_hPageViewBitmap(Index) = cAlbumPageSlideLayout.GethBitmap(Rect)
        ' Zero means no bitmap was created, so there is nothing to draw into.
        If m_hPageViewBitmap(Index) = 0 Then Exit Sub
        DrawTemplate(m_hPageViewBitmap(Index), tmpPageNum)
    End Sub

    ''' <summary>
    ''' Computes the page's thumbnail size in pixels as a rectangle at (0,0), fitted into the first
    ''' PicPageView control with the paper's aspect ratio. Only PicPageView(0) is measured, and the
    ''' result is used for every thumbnail and for every rectangle computed in this module.
    ''' </summary>
    Friend Function SetPageViewRect(ByVal tmpPageNum As Integer) As cAPIFunctions.RECTEx
        Dim ScaleH As Single, h As Integer, w As Integer
        Dim tmpRect As cAPIFunctions.RECTEx
        ' Returns an empty rectangle when the control does not exist; GethPageViewBitmap then
        ' creates no bitmap.
        If Not frmAlbum.PicPageView(0) Is Nothing Then
            w = frmAlbum.PicPageView(0).Width
            h = frmAlbum.PicPageView(0).Height
        Else
            cAPIFunctions.SetRectEmpty(tmpRect)
            SetPageViewRect = tmpRect
            Exit Function
        End If
        Dim Flag As Integer, tmpW As Single
        Dim tate As Single, yoko As Single
        ' Paper codes 8 and 9 take the user-defined dimensions, and all others use 297 by 210.
        Select Case cPageAttribute.GetFlagSelectedPaper(tmpPageNum)
            Case 8, 9
                tate = cPublicVar.mUserTate
                yoko = cPublicVar.mUserYoko
            Case Else
                tate = 297
                yoko = 210
        End Select
        ' A GetFlagTY of 0 fits the page to the control height, any other value fits it to the
        ' width.
        Flag = cPageAttribute.GetFlagTY(tmpPageNum)

        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Then
            ' Height fit: with h 300 the width is 300 * 210 / 297, about 212.
            If Flag = 0 Then
                ScaleH = h
                tmpW = ScaleH * yoko / tate
            Else
                ' Width fit makes the height width * yoko / tate; e.g. 400 wide gives about 283
                ' high.
                tmpW = w
                ScaleH = tmpW * yoko / tate
            End If
        Else
            If Flag = 0 Then
                ScaleH = h
                tmpW = ScaleH * yoko / tate
            Else
                ' In the double layouts each page gets half the width left after the 3-pixel gap,
                ' e.g. (603 - 3) / 2 = 300.
                tmpW = (w - 3) / 2
                ScaleH = tmpW * yoko / tate
            End If
        End If
        cAPIFunctions.SetRect(tmpRect, 0, 0, tmpW, ScaleH)
        SetPageViewRect = tmpRect
    End Function

    ''' <summary>
    ''' Renders page tmpPageNum into hBitmap with the template routine for its layout style; other
    ''' style values draw nothing. It uses the same style numbering as GetPageViewPicRect, and the
    ''' two must stay in step for hit-testing and outlines to match the drawing.
    ''' </summary>
    Private Sub DrawTemplate(ByVal hBitmap As Integer, ByVal tmpPageNum As Integer)
        Select Case cPageAttribute.GetLayoutStyle(tmpPageNum)
            Case 1
                cAlbumPageSlideLayout.TemplateDraw1(hBitmap, tmpPageNum, False, False)
            Case 2
                cAlbumPageSlideLayout.TemplateDraw2(hBitmap, tmpPageNum, False, False)
            Case 3
                cAlbumPageSlideLayout.TemplateDraw3(hBitmap, tmpPageNum, False, False)
            Case 4
                cAlbumPageSlideLayout.TemplateDraw4(hBitmap, tmpPageNum, False, False)
        End Select
    End Sub

    ''' <summary>
    ''' Style 1 computes, for each grid cell, the rectangle covering the photo plus a side column
    ''' for title and comment, in bitmap pixels. Sizes are worked out in millimetres of the preview
    ''' and converted with CMillToPixelX/Y at the end.
    ''' </summary>
    Private Sub GetTemplateDraw1PicRect(ByVal tmpPageNum As Integer, ByRef WholeRect() As cAPIFunctions.RECTEx)
        Dim MaxCommentWidth As Single
        Dim FlagTitle As Boolean, FlagComment As Boolean, FlagHead As Boolean, FlagFoot As Boolean
        Dim SumW As Single, BC_H As Single, PBC_W As Single, PBC_H As Single, jp As Single, tp As Single
        Dim BC_W As Single, PPRatio As Single, PPWide As Single, PPHigh As Single
        Dim FooterKakudai As Single, HeaderKakudai As Single
        Dim TotalHigh As Single, TotalWide As Single, CommentMinWidth As Single
        Dim PhotoHMargin As Single, PhotoVMargin As Single, PPmmP As Single, TateNum As Integer, yokoNum As Integer, MyPageSize As Drawing.Size
        Dim HeadD As Integer, FootD As Integer
        Dim LY As Single, LX As Single, tmpRect As cAPIFunctions.RECTEx, StartPaper As Integer
        Dim VMargin As Single, HMargin As Single, TitleSpace As Single
        Dim SWidth As Single, SpaceLeft As Single, SpaceTop As Single, OffsetX As Single, OffsetY As Single, ColumnW As Single
        Dim tmpW As Single, tmpMinP As Single
        Dim ttlS As Single, TateKosu As Integer, YokoKosu As Integer, RunX As Single, RunY As Single, jIndex As Integer
        Dim myLeft As Single, myTop As Single, myRight As Single, myBottom As Single
        Dim PicX As Single, TitleX As Single, TitleY As Single, CommentX As Single, CommentY As Single
        Dim NewS As Integer, PX As Single, WholeSize As Integer, ReportOrientation As XlsxReport.XLSX_ORIENTATION, LayoutSize As Single

        ' Any exception is caught and ignored, leaving WholeRect with whatever was assigned before
        ' the failure, possibly still unallocated.
        Try
            ' The same page size the bitmap was created with, so rectangles match the rendered
            ' page.
            tmpRect = SetPageViewRect(tmpPageNum)
            MyPageSize = New Drawing.Size(tmpRect.intRight - tmpRect.intLeft, tmpRect.intBottom - tmpRect.intTop)
            NewS = cPageAttribute.GetSelectedPicSheetNum(tmpPageNum)
            StartPaper = cPageAttribute.GetFlagSelectedPaper(tmpPageNum)
            ' Paper codes 0, 2, 4 and 6 scale by width, all others by height.
            Select Case StartPaper
                Case 0, 2, 4, 6
                    ReportOrientation = XlsxReport.XLSX_ORIENTATION.XLSX_LANDSCAPE
                Case Else
                    ReportOrientation = XlsxReport.XLSX_ORIENTATION.XLSX_PORTRAIT
            End Select
            Dim PW As Single, PH As Single
            cAlbum1.GetAlbumPaperSize(StartPaper, PW, PH, False)
            ' LayoutSize is the ratio of preview millimetres to paper millimetres along the chosen
            ' axis, and style sizes below are multiplied by it; e.g. a preview 70 mm wide on paper
            ' 280 mm wide gives 0.25.
            If ReportOrientation = XlsxReport.XLSX_ORIENTATION.XLSX_LANDSCAPE Then
                LayoutSize = MyPageSize.Width * cPublicVar.CPixelToMillX / PW
            Else
                LayoutSize = MyPageSize.Height * cPublicVar.CPixelToMillY / PH
            End If
            TateNum = cPublicVar.tmStyle(0, NewS, StartPaper).tmTatenum
            yokoNum = cPublicVar.tmStyle(0, NewS, StartPaper).tmYokonum
            ' One rectangle per cell, indices 0 to TateNum*yokoNum - 1; a product of 0 yields an
            ' empty array.
            ReDim WholeRect(TateNum * yokoNum - 1)

            FlagTitle = cPublicVar.tmStyle(0, NewS, StartPaper).tmFlagTitle
            FlagComment = cPublicVar.tmStyle(0, NewS, StartPaper).tmFlagComment
            FlagHead = cPublicVar.tmStyle(0, NewS, StartPaper).tmFlagHeader
            FlagFoot = cPublicVar.tmStyle(0, NewS, StartPaper).tmFlagFooter

            WholeSize = TateNum * yokoNum
            HeadD = cPublicVar.tmStyle(0, NewS, StartPaper).tmHPV
            FootD = cPublicVar.tmStyle(0, NewS, StartPaper).tmFPV
            TitleSpace = cPublicVar.tmStyle(0, NewS, StartPaper).tmTCV
            If FlagHead Then
                FooterKakudai = cPublicVar.tmStyle(0, NewS, StartPaper).tmHeadH + HeadD
            Else
                FooterKakudai = 0
            End If
            If FlagFoot Then
                HeaderKakudai = cPublicVar.tmStyle(0, NewS, StartPaper).tmFootH + FootD
            Else
                HeaderKakudai = 0
            End If
            ' The preview extent is already at preview scale, unlike the style and margin values,
            ' which are scaled by LayoutSize.
            TotalWide = MyPageSize.Width * cPublicVar.CPixelToMillX
            TotalHigh = MyPageSize.Height * cPublicVar.CPixelToMillY
            PhotoHMargin = cPublicVar.tmStyle(0, NewS, StartPaper).tmPPH * LayoutSize
            PhotoVMargin = cPublicVar.tmStyle(0, NewS, StartPaper).tmPPV * LayoutSize
            HMargin = cPublicVar.Lmargin(StartPaper) * LayoutSize
            VMargin = cPublicVar.Rmargin(StartPaper) * LayoutSize
            SpaceTop = cPublicVar.Umargin(StartPaper) * LayoutSize
            SpaceLeft = cPublicVar.Dmargin(StartPaper) * LayoutSize
            If FlagTitle Then
                ttlS = (cPublicVar.tmStyle(0, NewS, StartPaper).tmTitleH + TitleSpace) * LayoutSize
            Else
                ttlS = 0
            End If
            MaxCommentWidth = cPublicVar.tmStyle(0, NewS, StartPaper).tmCommentMaxW * LayoutSize
            FooterKakudai *= LayoutSize
            HeaderKakudai *= LayoutSize
            PPRatio = cPublicVar.tmStyle(0, NewS, StartPaper).tmnRatio
            PBC_W = cPublicVar.tmStyle(0, NewS, StartPaper).tmPhotoMin * LayoutSize
            ' Without title or comment no side column is reserved, so the photo can take the full
            ' column width.
            If (FlagTitle = False) And (FlagComment = False) Then
                PBC_H = 0
                CommentMinWidth = 0
            Else
                PBC_H = cPublicVar.tmStyle(0, NewS, StartPaper).tmPCH * LayoutSize
                CommentMinWidth = cPublicVar.tmStyle(0, NewS, StartPaper).tmCommentMinW * LayoutSize
            End If

            ' BC_H is the height each of the TateNum stacked cells can take after margins, header
            ' and footer space, and TateNum - 1 photo gaps.
            BC_H = (TotalHigh - (TateNum - 1) * PhotoVMargin - SpaceTop - SpaceLeft - FooterKakudai - HeaderKakudai) / TateNum

            ' PPWide is the photo width that height needs at PPRatio, and PPmmP is the width each
            ' of the yokoNum columns really has. E.g. TotalHigh 200, TateNum 2, PhotoVMargin 10
            ' give BC_H 95 and PPWide 142.5 at ratio 1.5. TotalWide 280, margins 10 each, yokoNum
            ' 2, gap 10 and no side column give PPmmP 125.
            PPWide = BC_H * PPRatio
            tmpW = CommentMinWidth
            PPmmP = (TotalWide - HMargin - VMargin - yokoNum * (tmpW + PBC_H) - (yokoNum - 1) * PhotoHMargin) / yokoNum
            tmpMinP = PPmmP / PPRatio
            ' The smaller fit wins. Here 142.5 > 125, so the photo is 125 wide and 125 / 1.5,
            ' about 83.3, high; otherwise the height fills BC_H.
            If PPWide <= PPmmP Then
                BC_W = PPWide
                PPHigh = BC_H
            Else
                BC_W = PPmmP
                PPHigh = tmpMinP
            End If
            ' With a side column, tmpW becomes the width left in each column after the photo is
            ' sized, so the side column absorbs any spare width.
            If CommentMinWidth = 0 Then
                tmpW = 0
            Else
                tmpW = (TotalWide - HMargin - VMargin - yokoNum * (BC_W + PBC_H) - (yokoNum - 1) * PhotoHMargin) / yokoNum
            End If
            ' RunY is the vertical slack per gap; continuing the example, (200 - 2 * 83.3) / 1 is
            ' about 33.3.
            If TateNum > 1 Then
                RunY = (TotalHigh - TateNum * PPHigh - FooterKakudai - HeaderKakudai - SpaceTop - SpaceLeft) / (TateNum - 1)
            End If
            ' RunX is the horizontal slack per gap: (280 - 20 - 2 * 125) / 1 = 10.
            If yokoNum > 1 Then
                RunX = (TotalWide - HMargin - VMargin - yokoNum * (BC_W + PBC_H + tmpW)) / (yokoNum - 1)
            End If
            If TateNum = 1 Then
                jp = 0
            Else
                ' With exactly two stacked cells and slack above the minimum gap, only half the
                ' slack becomes the gap (33.3 becomes 16.7 here). Negative slack is clamped to 0.
                If (TateNum = 2) And (RunY > PhotoVMargin) Then
                    jp = RunY / 2
                Else
                    jp = RunY
                End If
                If jp < 0 Then jp = 0
            End If
            If yokoNum = 1 Then
                PX = 0
            Else
                ' Two columns without a side column halve the slack too, but only when it exceeds
                ' twice the photo gap; 10 is not above 20, so PX stays 10.
                If (yokoNum = 2) And (CommentMinWidth = 0) And (RunX > PhotoHMargin * 2) Then
                    PX = RunX / 2
                Else
                    PX = RunX
                End If
                If PX < 0 Then PX = 0
            End If
            ' A single column is centered horizontally. A side column wider than MaxCommentWidth
            ' is capped, and the photo plus capped column are centered; otherwise the block starts
            ' at the left margin.
            If yokoNum = 1 Then
                If (FlagTitle = False) And (FlagComment = False) Then
                    OffsetX = (TotalWide - HMargin - VMargin - BC_W) / 2
                ElseIf tmpW > MaxCommentWidth Then
                    OffsetX = (TotalWide - HMargin - VMargin - BC_W - MaxCommentWidth - PBC_H) / 2
                    tmpW = MaxCommentWidth
                Else
                    OffsetX = 0
                End If
            End If
            ' A single stacked cell is centered vertically in the space between the margins and
            ' the header and footer space.
            If TateNum = 1 Then
                OffsetY = (TotalHigh - SpaceTop - SpaceLeft - FooterKakudai - HeaderKakudai - PPHigh) / 2
            Else
                OffsetY = 0
            End If
            ' ColumnW is the horizontal pitch from one column to the next, and SWidth the vertical
            ' pitch from one stacked cell to the next.
            SumW = yokoNum * (BC_W + PBC_H + tmpW + PX) - PX
            ColumnW = BC_W + PBC_H + tmpW + PX
            SWidth = jp + PPHigh

            ' LX is where the photo starts within a column and LY where the side column starts;
            ' m_FlagCommentAlign chooses which comes first.
            If (cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage) Or (cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage) Then
                If Not cPublicVar.m_FlagCommentAlign Then
                    LX = HMargin + OffsetX
                    LY = LX + BC_W + PBC_H
                Else
                    LY = HMargin + OffsetX
                    LX = LY + tmpW + PBC_H
                End If
            Else
                ' In DoublePage, even pages with a GetFlagTY of 0 reverse the meaning of
                ' m_FlagCommentAlign, so facing pages mirror each other; all other pages follow it
                ' as in the single layouts.
                If tmpPageNum Mod 2 = 0 Then
                    If cPageAttribute.GetFlagTY(tmpPageNum) = 0 Then
                        If Not cPublicVar.m_FlagCommentAlign Then
                            LY = HMargin + OffsetX
                            LX = LY + tmpW + PBC_H
                        Else
                            LX = HMargin + OffsetX
                            LY = LX + BC_W + PBC_H
                        End If
                    Else
                        If Not cPublicVar.m_FlagCommentAlign Then
                            LX = HMargin + OffsetX
                            LY = LX + BC_W + PBC_H
                        Else
                            LY = HMargin + OffsetX
                            LX = LY + tmpW + PBC_H
                        End If
                    End If
                Else
                    If Not cPublicVar.m_FlagCommentAlign Then
                        LX = HMargin + OffsetX
                        LY = LX + BC_W + PBC_H
                    Else
                        LY = HMargin + OffsetX
                        LX = LY + tmpW + PBC_H
                    End If
                End If
            End If
            ' The outer loop walks the horizontally placed columns, the inner loop the stacked
            ' cells in each.
            For YokoKosu = 1 To yokoNum
                For TateKosu = 1 To TateNum
                    ' FlagTYArray numbers cells down each column first, otherwise across each row
                    ' first; with TateNum 2 and yokoNum 3, column 2 row 1 is index 2 in the first
                    ' order and 1 in the second.
                    If cPublicVar.FlagTYArray Then
                        jIndex = (YokoKosu - 1) * TateNum + TateKosu - 1
                    Else
                        jIndex = (TateKosu - 1) * yokoNum + YokoKosu - 1
                    End If

                    ' Cells beyond the last entry of PicArray are skipped. Exit For leaves only
                    ' the inner loop, so later columns are still visited and, in row-first order,
                    ' can hold lower indices.
                    If jIndex > cDrawPicture.GetUbound(cPublicVar.PicArray, 0) Then Exit For
                    PicX = (YokoKosu - 1) * ColumnW + LX
                    ' Cell top is the preceding cells' pitch plus the top margin, the
                    ' header-flagged space and any centering offset.
                    tp = (TateKosu - 1) * SWidth + SpaceTop + FooterKakudai + OffsetY

                    ' Each edge is converted from millimetres to bitmap pixels separately.
                    myLeft = PicX * cPublicVar.CMillToPixelX
                    myTop = tp * cPublicVar.CMillToPixelY
                    myRight = (PicX + BC_W) * cPublicVar.CMillToPixelX
                    myBottom = (tp + PPHigh) * cPublicVar.CMillToPixelY

                    If FlagTitle Then 'タイトルセットされていれば、つっこんで処理
                        TitleX = (YokoKosu - 1) * ColumnW + LY
                        TitleY = tp
                        If PicX > TitleX Then myLeft = TitleX * cPublicVar.CMillToPixelX Else myRight = (TitleX + tmpW) * cPublicVar.CMillToPixelX
                    End If

                    If FlagComment Then 'コメントがセットされてれば、つっこんで処理
                        CommentX = (YokoKosu - 1) * ColumnW + LY
                        CommentY = tp + ttlS
                    End If
                    ' The index check keeps writes inside the array allocated above.
                    If jIndex >= 0 And jIndex <= cDrawPicture.GetUbound(WholeRect, 0) Then cAPIFunctions.SetRect(WholeRect(jIndex), myLeft, myTop, myRight, myBottom)
                Next TateKosu
            Next YokoKosu
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Style 2 uses the same sizing scheme as style 1, but each cell has its title above the photo
    ''' and, when comments are on, a comment column beside it; the rectangle spans title, photo and
    ''' comment column.
    ''' </summary>
    Private Sub GetTemplateDraw2PicRect(ByVal tmpPageNum As Integer, ByRef WholeRect() As cAPIFunctions.RECTEx)
        Dim MaxCommentWidth As Single
        Dim FlagTitle As Boolean, FlagComment As Boolean, FlagHead As Boolean, FlagFoot As Boolean
        Dim SumW As Single, BC_H As Single, PBC_W As Single, PBC_H As Single, jp As Single, tp As Single
        Dim BC_W As Single, PPRatio As Single, PPWide As Single, PPHigh As Single
        Dim FooterKakudai As Single, HeaderKakudai As Single
        Dim TotalHigh As Single, TotalWide As Single, CommentMinWidth As Single
        Dim PhotoHMargin As Single, PhotoVMargin As Single, PPmmP As Single, TateNum As Integer, yokoNum As Integer, MyPageSize As Drawing.Size
        Dim HeadD As Integer, FootD As Integer
        Dim LY As Single, LX As Single, tmpRect As cAPIFunctions.RECTEx, StartPaper As Integer
        Dim VMargin As Single, HMargin As Single, TitleSpace As Single
        Dim SWidth As Single, SpaceLeft As Single, SpaceTop As Single, OffsetX As Single, OffsetY As Single, ColumnW As Single
        Dim tmpW As Single, tmpMinP As Single
        Dim ttlS As Single, TateKosu As Integer, YokoKosu As Integer, RunX As Single, RunY As Single, jIndex As Integer
        Dim myLeft As Single, myTop As Single, myRight As Single, myBottom As Single
        Dim BlockX As Single, PicX As Single, PicY As Single, CommentX As Single, CommentY As Single
        Dim NewS As Integer, PX As Single, WholeSize As Integer, ReportOrientation As XlsxReport.XLSX_ORIENTATION, LayoutSize As Single

        Try
            tmpRect = SetPageViewRect(tmpPageNum)
            MyPageSize = New Drawing.Size(tmpRect.intRight - tmpRect.intLeft, tmpRect.intBottom - tmpRect.intTop)
            NewS = cPageAttribute.GetSelectedPicSheetNum(tmpPageNum)
            StartPaper = cPageAttribute.GetFlagSelectedPaper(tmpPageNum)
            ' Unlike style 1, paper code 8 also scales by width here.
            Select Case StartPaper
                Case 0, 2, 4, 6, 8
                    ReportOrientation = XlsxReport.XLSX_ORIENTATION.XLSX_LANDSCAPE
                Case Else
                    ReportOrientation = XlsxReport.XLSX_ORIENTATION.XLSX_PORTRAIT
            End Select
            Dim PW As Single, PH As Single
            cAlbum1.GetAlbumPaperSize(StartPaper, PW, PH, False)
            If ReportOrientation = XlsxReport.XLSX_ORIENTATION.XLSX_LANDSCAPE Then
                LayoutSize = MyPageSize.Width * cPublicVar.CPixelToMillX / PW
            Else
                LayoutSize = MyPageSize.Height * cPublicVar.CPixelToMillY / PH
            End If
            TateNum = cPublicVar.tmStyle(1, NewS, StartPaper).tmTatenum
            yokoNum = cPublicVar.tmStyle(1, NewS, StartPaper).tmYokonum
            ReDim WholeRect(TateNum * yokoNum - 1)
            FlagTitle = cPublicVar.tmStyle(1, NewS, StartPaper).tmFlagTitle
            FlagComment = cPublicVar.tmStyle(1, NewS, StartPaper).tmFlagComment
            FlagHead = cPublicVar.tmStyle(1, NewS, StartPaper).tmFlagHeader
            FlagFoot = cPublicVar.tmStyle(1, NewS, StartPaper).tmFlagFooter
            WholeSize = TateNum * yokoNum
            HeadD = cPublicVar.tmStyle(1, NewS, StartPaper).tmHPV
            FootD = cPublicVar.tmStyle(1, NewS, StartPaper).tmFPV
            ' Title spacing here comes from tmPTV rather than tmTCV.
            TitleSpace = cPublicVar.tmStyle(1, NewS, StartPaper).tmPTV
            If FlagHead Then
                FooterKakudai = cPublicVar.tmStyle(1, NewS, StartPaper).tmHeadH + HeadD
            Else
                FooterKakudai = 0
            End If
            If FlagFoot Then
                HeaderKakudai = cPublicVar.tmStyle(1, NewS, StartPaper).tmFootH + FootD
            Else
                HeaderKakudai = 0
            End If
            TotalWide = MyPageSize.Width * cPublicVar.CPixelToMillX
            TotalHigh = MyPageSize.Height * cPublicVar.CPixelToMillY
            PhotoHMargin = cPublicVar.tmStyle(1, NewS, StartPaper).tmPPH * LayoutSize
            PhotoVMargin = cPublicVar.tmStyle(1, NewS, StartPaper).tmPPV * LayoutSize
            HMargin = cPublicVar.Lmargin(StartPaper) * LayoutSize
            VMargin = cPublicVar.Rmargin(StartPaper) * LayoutSize
            SpaceTop = cPublicVar.Umargin(StartPaper) * LayoutSize
            SpaceLeft = cPublicVar.Dmargin(StartPaper) * LayoutSize

            If FlagTitle Then
                ttlS = (cPublicVar.tmStyle(1, NewS, StartPaper).tmTitleH + TitleSpace) * LayoutSize
            Else
                ttlS = 0
            End If
            MaxCommentWidth = cPublicVar.tmStyle(1, NewS, StartPaper).tmCommentMaxW * LayoutSize
            FooterKakudai *= LayoutSize
            HeaderKakudai *= LayoutSize
            PPRatio = cPublicVar.tmStyle(1, NewS, StartPaper).tmnRatio
            PBC_W = cPublicVar.tmStyle(1, NewS, StartPaper).tmPhotoMin * LayoutSize
            ' Only the comment flag reserves a side column in this style; titles take vertical
            ' space instead.
            If (FlagComment = False) Then
                PBC_H = 0
                CommentMinWidth = 0
            Else
                PBC_H = cPublicVar.tmStyle(1, NewS, StartPaper).tmPCH * LayoutSize
                CommentMinWidth = cPublicVar.tmStyle(1, NewS, StartPaper).tmCommentMinW * LayoutSize
            End If

            ' Each stacked cell also gives up ttlS of height to its title, so TateNum * ttlS is
            ' subtracted before dividing.
            BC_H = (TotalHigh - (TateNum - 1) * PhotoVMargin - TateNum * ttlS - SpaceTop - SpaceLeft - FooterKakudai - HeaderKakudai) / TateNum
            PPWide = BC_H * PPRatio
            tmpW = CommentMinWidth
            PPmmP = (TotalWide - HMargin - VMargin - yokoNum * (tmpW + PBC_H) - (yokoNum - 1) * PhotoHMargin) / yokoNum
            tmpMinP = PPmmP / PPRatio
            If PPWide <= PPmmP Then
                BC_W = PPWide
                PPHigh = BC_H
            Else
                BC_W = PPmmP
                PPHigh = tmpMinP
            End If
            If CommentMinWidth = 0 Then
                tmpW = 0
            Else
                tmpW = (TotalWide - HMargin - VMargin - yokoNum * (BC_W + PBC_H) - (yokoNum - 1) * PhotoHMargin) / yokoNum
            End If
            If TateNum > 1 Then
                ' The vertical slack also counts each cell's title height.
                RunY = (TotalHigh - TateNum * (PPHigh + ttlS) - FooterKakudai - HeaderKakudai - SpaceTop - SpaceLeft) / (TateNum - 1)
            End If
            If yokoNum > 1 Then
                RunX = (TotalWide - HMargin - VMargin - yokoNum * (BC_W + PBC_H + tmpW)) / (yokoNum - 1)
            End If
            If TateNum = 1 Then
                jp = 0
            Else
                If (TateNum = 2) And (RunY > PhotoVMargin) Then
                    jp = RunY / 2
                Else
                    jp = RunY
                End If
                If jp < 0 Then jp = 0
            End If
            If yokoNum = 1 Then
                PX = 0
            Else
                If (yokoNum = 2) And (CommentMinWidth = 0) And (RunX > PhotoHMargin * 2) Then
                    PX = RunX / 2
                Else
                    PX = RunX
                End If
                If PX < 0 Then PX = 0
            End If
            If yokoNum = 1 Then
                If FlagComment = False Then
                    OffsetX = (TotalWide - HMargin - VMargin - BC_W) / 2
                ElseIf tmpW > MaxCommentWidth Then
                    OffsetX = (TotalWide - HMargin - VMargin - BC_W - MaxCommentWidth - PBC_H) / 2
                    tmpW = MaxCommentWidth
                Else
                    OffsetX = 0
                End If
            End If
            If TateNum = 1 Then
                ' Vertical centering also accounts for the title.
                OffsetY = (TotalHigh - ttlS - SpaceTop - SpaceLeft - FooterKakudai - HeaderKakudai - PPHigh) / 2
            Else
                OffsetY = 0
            End If
            SumW = yokoNum * (BC_W + PBC_H + tmpW + PX) - PX
            ColumnW = BC_W + PBC_H + tmpW + PX
            ' The row pitch covers gap, photo and title.
            SWidth = jp + PPHigh + ttlS
            If (cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage) Or (cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage) Then
                If Not cPublicVar.m_FlagCommentAlign Then
                    LX = HMargin + OffsetX
                    LY = LX + BC_W + PBC_H
                Else
                    LY = HMargin + OffsetX
                    LX = LY + tmpW + PBC_H
                End If
            Else
                If tmpPageNum Mod 2 = 0 Then
                    If cPageAttribute.GetFlagTY(tmpPageNum) = 0 Then
                        If Not cPublicVar.m_FlagCommentAlign Then
                            LY = HMargin + OffsetX
                            LX = LY + tmpW + PBC_H
                        Else
                            LX = HMargin + OffsetX
                            LY = LX + BC_W + PBC_H
                        End If
                    Else
                        If Not cPublicVar.m_FlagCommentAlign Then
                            LX = HMargin + OffsetX
                            LY = LX + BC_W + PBC_H
                        Else
                            LY = HMargin + OffsetX
                            LX = LY + tmpW + PBC_H
                        End If
                    End If
                Else
                    If Not cPublicVar.m_FlagCommentAlign Then
                        LX = HMargin + OffsetX
                        LY = LX + BC_W + PBC_H
                    Else
                        LY = HMargin + OffsetX
                        LX = LY + tmpW + PBC_H
                    End If
                End If
            End If
            For YokoKosu = 1 To yokoNum
                For TateKosu = 1 To TateNum
                    If cPublicVar.FlagTYArray Then
                        jIndex = (YokoKosu - 1) * TateNum + TateKosu - 1
                    Else
                        jIndex = (TateKosu - 1) * yokoNum + YokoKosu - 1
                    End If
                    If jIndex > cDrawPicture.GetUbound(cPublicVar.PicArray, 0) Then Exit For
                    BlockX = (YokoKosu - 1) * ColumnW + LX
                    tp = (TateKosu - 1) * SWidth + SpaceTop + FooterKakudai + OffsetY
                    PicX = BlockX
                    ' The photo sits below its title.
                    PicY = tp + ttlS
                    ' With a title the rectangle starts at the title's top; without one ttlS is 0,
                    ' so both branches give the photo's top.
                    If FlagTitle Then
                        myTop = tp * cPublicVar.CMillToPixelY
                    Else
                        myTop = PicY * cPublicVar.CMillToPixelY
                    End If
                    myLeft = PicX * cPublicVar.CMillToPixelX
                    myRight = (PicX + BC_W) * cPublicVar.CMillToPixelX
                    myBottom = (PicY + PPHigh) * cPublicVar.CMillToPixelY

                    If FlagComment Then 'コメントがセットされてれば、つっこんで処理
                        CommentX = (YokoKosu - 1) * ColumnW + LY
                        CommentY = PicY
                        ' The rectangle widens to cover the comment column on whichever side of
                        ' the photo it sits.
                        If PicX > CommentX Then myLeft = CommentX * cPublicVar.CMillToPixelX Else myRight = (CommentX + tmpW) * cPublicVar.CMillToPixelX
                    End If
                    If jIndex >= 0 And jIndex <= cDrawPicture.GetUbound(WholeRect, 0) Then cAPIFunctions.SetRect(WholeRect(jIndex), myLeft, myTop, myRight, myBottom)
                Next TateKosu
            Next YokoKosu
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Style 3 stacks a title above and a comment below each photo, with no side column. The
    ''' rectangle runs from the title's top to the comment's bottom, or to the photo's bottom when
    ''' comments are off.
    ''' </summary>
    Private Sub GetTemplateDraw3PicRect(ByVal tmpPageNum As Integer, ByRef WholeRect() As cAPIFunctions.RECTEx)
        Dim MaxCommentWidth As Single
        Dim FlagTitle As Boolean, FlagComment As Boolean, FlagHead As Boolean, FlagFoot As Boolean
        Dim PhotoNum As Integer
        Dim BC_H As Single, PBC_W As Single, jp As Single, tp As Single
        Dim BC_W As Single, PPRatio As Single, PPWide As Single, PPHigh As Single
        Dim FooterKakudai As Single, HeaderKakudai As Single
        Dim TotalHigh As Single, TotalWide As Single
        Dim PhotoHMargin As Single, PhotoVMargin As Single, PPmmP As Single, TateNum As Integer, yokoNum As Integer, MyPageSize As Drawing.Size
        Dim HeadD As Integer, FootD As Integer
        Dim tmpRect As cAPIFunctions.RECTEx, StartPaper As Integer, PCommentMinWidth As Single
        Dim VMargin As Single, HMargin As Single, TitleSpace As Single
        Dim SWidth As Single, SpaceLeft As Single, SpaceTop As Single, OffsetX As Single, OffsetY As Single, ColumnW As Single
        Dim tmpW As Single, tmpMinP As Single
        Dim ttlS As Single, TateKosu As Integer, YokoKosu As Integer, RunX As Single, RunY As Single, jIndex As Integer
        Dim myLeft As Single, myTop As Single, myRight As Single, myBottom As Single
        Dim BlockX As Single, PicX As Single, PicY As Single, CommentX As Single, CommentY As Single
        Dim PComment As Single, RatioCH As Single
        Dim NewS As Integer, PX As Single, WholeSize As Integer, ReportOrientation As XlsxReport.XLSX_ORIENTATION
        Dim LayoutSize As Single

        PhotoNum = cPageAttribute.GetTotalKosu(tmpPageNum - 1)
        Try
            tmpRect = SetPageViewRect(tmpPageNum)
            MyPageSize = New Drawing.Size(tmpRect.intRight - tmpRect.intLeft, tmpRect.intBottom - tmpRect.intTop)
            NewS = cPageAttribute.GetSelectedPicSheetNum(tmpPageNum)
            StartPaper = cPageAttribute.GetFlagSelectedPaper(tmpPageNum)
            Select Case StartPaper
                Case 0, 2, 4, 6, 8
                    ReportOrientation = XlsxReport.XLSX_ORIENTATION.XLSX_LANDSCAPE
                Case Else
                    ReportOrientation = XlsxReport.XLSX_ORIENTATION.XLSX_PORTRAIT
            End Select
            Dim PW As Single, PH As Single
            cAlbum1.GetAlbumPaperSize(StartPaper, PW, PH, False)
            If ReportOrientation = XlsxReport.XLSX_ORIENTATION.XLSX_LANDSCAPE Then
                LayoutSize = MyPageSize.Width * cPublicVar.CPixelToMillX / PW
            Else
                LayoutSize = MyPageSize.Height * cPublicVar.CPixelToMillY / PH
            End If

            TateNum = cPublicVar.tmStyle(2, NewS, StartPaper).tmTatenum
            yokoNum = cPublicVar.tmStyle(2, NewS, StartPaper).tmYokonum
            ReDim WholeRect(TateNum * yokoNum - 1)
            FlagTitle = cPublicVar.tmStyle(2, NewS, StartPaper).tmFlagTitle
            FlagComment = cPublicVar.tmStyle(2, NewS, StartPaper).tmFlagComment
            FlagHead = cPublicVar.tmStyle(2, NewS, StartPaper).tmFlagHeader
            FlagFoot = cPublicVar.tmStyle(2, NewS, StartPaper).tmFlagFooter
            WholeSize = TateNum * yokoNum
            HeadD = cPublicVar.tmStyle(2, NewS, StartPaper).tmHPV
            FootD = cPublicVar.tmStyle(2, NewS, StartPaper).tmFPV
            TitleSpace = cPublicVar.tmStyle(2, NewS, StartPaper).tmPTV
            If FlagHead Then
                FooterKakudai = cPublicVar.tmStyle(2, NewS, StartPaper).tmHeadH + HeadD
            Else
                FooterKakudai = 0
            End If
            If FlagFoot Then
                HeaderKakudai = cPublicVar.tmStyle(2, NewS, StartPaper).tmFootH + FootD
            Else
                HeaderKakudai = 0
            End If
            TotalWide = MyPageSize.Width * cPublicVar.CPixelToMillX
            TotalHigh = MyPageSize.Height * cPublicVar.CPixelToMillY
            PhotoHMargin = cPublicVar.tmStyle(2, NewS, StartPaper).tmPPH * LayoutSize
            PhotoVMargin = cPublicVar.tmStyle(2, NewS, StartPaper).tmPPV * LayoutSize
            HMargin = cPublicVar.Lmargin(StartPaper) * LayoutSize
            VMargin = cPublicVar.Rmargin(StartPaper) * LayoutSize
            SpaceTop = cPublicVar.Umargin(StartPaper) * LayoutSize
            SpaceLeft = cPublicVar.Dmargin(StartPaper) * LayoutSize

            If FlagTitle Then
                ttlS = (cPublicVar.tmStyle(2, NewS, StartPaper).tmTitleH + TitleSpace) * LayoutSize
            Else
                ttlS = 0
            End If
            MaxCommentWidth = cPublicVar.tmStyle(2, NewS, StartPaper).tmCommentMaxW * LayoutSize
            ' PCommentMinWidth only affects the gap-halving test for two columns in this style.
            PCommentMinWidth = cPublicVar.tmStyle(2, NewS, StartPaper).tmCommentMinW * LayoutSize
            If FlagComment = True Then
                PComment = cPublicVar.tmStyle(2, NewS, StartPaper).tmCommentH * LayoutSize
            Else
                PComment = 0
            End If
            FooterKakudai *= LayoutSize
            HeaderKakudai *= LayoutSize
            PPRatio = cPublicVar.tmStyle(2, NewS, StartPaper).tmnRatio
            PBC_W = cPublicVar.tmStyle(2, NewS, StartPaper).tmPhotoMin * LayoutSize
            ' RatioCH is the gap between photo and comment, and it exists only when comments are
            ' on.
            If FlagComment = False Then
                RatioCH = 0
            Else
                RatioCH = cPublicVar.tmStyle(2, NewS, StartPaper).tmPCV * LayoutSize
            End If

            ' Each stacked cell gives up title, comment and the photo-to-comment gap from its
            ' share of the height.
            BC_H = (TotalHigh - (TateNum - 1) * PhotoVMargin - TateNum * (ttlS + PComment + RatioCH) - SpaceTop - SpaceLeft - FooterKakudai - HeaderKakudai) / TateNum
            PPWide = BC_H * PPRatio
            tmpW = PCommentMinWidth
            ' With no side column, each column's width loses only the margins and photo gaps.
            PPmmP = (TotalWide - HMargin - VMargin - (yokoNum - 1) * PhotoHMargin) / yokoNum
            tmpMinP = PPmmP / PPRatio
            If PPWide <= PPmmP Then
                BC_W = PPWide
                PPHigh = BC_H
            Else
                BC_W = PPmmP
                PPHigh = tmpMinP
            End If

            If TateNum > 1 Then
                RunY = (TotalHigh - TateNum * (PPHigh + ttlS + PComment + RatioCH) - FooterKakudai - HeaderKakudai - SpaceTop - SpaceLeft) / (TateNum - 1)
            End If
            If yokoNum > 1 Then
                RunX = (TotalWide - HMargin - VMargin - yokoNum * BC_W) / (yokoNum - 1)
            End If
            If TateNum = 1 Then
                jp = 0
            Else
                If (TateNum = 2) And (RunY > PhotoVMargin) Then
                    jp = RunY / 2
                Else
                    jp = RunY
                End If
                If jp < 0 Then jp = 0
            End If
            If yokoNum = 1 Then
                PX = 0
            Else
                If (yokoNum = 2) And (PCommentMinWidth = 0) And (RunX > PhotoHMargin * 2) Then
                    PX = RunX / 2
                Else
                    PX = RunX
                End If
                If PX < 0 Then PX = 0
            End If
            ' A single column centers the photo; there is no comment width to cap in this style.
            If yokoNum = 1 Then
                OffsetX = (TotalWide - HMargin - VMargin - BC_W) / 2
            Else
                OffsetX = 0
            End If
            If TateNum = 1 Then
                OffsetY = (TotalHigh - ttlS - PComment - RatioCH - SpaceTop - SpaceLeft - FooterKakudai - HeaderKakudai - PPHigh) / 2
            Else
                OffsetY = 0
            End If

            ' The column pitch is photo plus gap; the row pitch stacks title, photo, gap, comment
            ' and spacing.
            ColumnW = BC_W + PX
            SWidth = ttlS + PPHigh + PComment + RatioCH + jp

            For YokoKosu = 1 To yokoNum
                For TateKosu = 1 To TateNum
                    If cPublicVar.FlagTYArray Then
                        jIndex = (YokoKosu - 1) * TateNum + TateKosu - 1
                    Else
                        jIndex = (TateKosu - 1) * yokoNum + YokoKosu - 1
                    End If
                    If jIndex > cDrawPicture.GetUbound(cPublicVar.PicArray, 0) Then Exit For
                    BlockX = (YokoKosu - 1) * ColumnW + HMargin + OffsetX
                    tp = (TateKosu - 1) * SWidth + SpaceTop + FooterKakudai + OffsetY
                    PicX = BlockX
                    PicY = tp + ttlS
                    If FlagTitle Then
                        myTop = tp * cPublicVar.CMillToPixelY
                    Else
                        myTop = (tp + ttlS) * cPublicVar.CMillToPixelY
                    End If
                    myLeft = PicX * cPublicVar.CMillToPixelX
                    myRight = (PicX + BC_W) * cPublicVar.CMillToPixelX
                    myBottom = (PicY + PPHigh) * cPublicVar.CMillToPixelY
                    If FlagComment Then
                        CommentX = PicX
                        ' The comment starts after the photo and the RatioCH gap, and its bottom
                        ' becomes the rectangle's bottom.
                        CommentY = PicY + PPHigh + RatioCH
                        myBottom = (CommentY + PComment) * cPublicVar.CMillToPixelY
                    End If
                    If jIndex >= 0 And jIndex <= cDrawPicture.GetUbound(WholeRect, 0) Then cAPIFunctions.SetRect(WholeRect(jIndex), myLeft, myTop, myRight, myBottom)
                Next TateKosu
            Next YokoKosu
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Style 4 puts the photo on top with the title and comment stacked beneath it. The rectangle
    ''' runs from the photo's top to the comment's bottom, to the title's bottom without a comment,
    ''' or to the photo's bottom with neither.
    ''' </summary>
    Private Sub GetTemplateDraw4PicRect(ByVal tmpPageNum As Integer, ByRef WholeRect() As cAPIFunctions.RECTEx)
        Dim MaxCommentWidth As Single
        Dim FlagTitle As Boolean, FlagComment As Boolean, FlagHead As Boolean, FlagFoot As Boolean
        Dim BC_H As Single, PBC_W As Single, jp As Single, tp As Single
        Dim BC_W As Single, PPRatio As Single, PPWide As Single, PPHigh As Single
        Dim FooterKakudai As Single, HeaderKakudai As Single
        Dim TotalHigh As Single, TotalWide As Single
        Dim PhotoHMargin As Single, PhotoVMargin As Single, PPmmP As Single, TateNum As Integer, yokoNum As Integer, MyPageSize As Drawing.Size
        Dim HeadD As Integer, FootD As Integer
        Dim tmpRect As cAPIFunctions.RECTEx, PCommentMinWidth As Single
        Dim VMargin As Single, HMargin As Single, TitleSpace As Single
        Dim SWidth As Single, SpaceLeft As Single, SpaceTop As Single, OffsetX As Single, OffsetY As Single, ColumnW As Single
        Dim tmpW As Single, tmpMinP As Single
        Dim ttlS As Single, TateKosu As Integer, YokoKosu As Integer, RunX As Single, RunY As Single, jIndex As Integer, StartPaper As Integer
        Dim myLeft As Single, myTop As Single, myRight As Single, myBottom As Single
        Dim BlockX As Single, TextX As Single, TextY As Single, CommentX As Single, CommentY As Single
        Dim PComment As Single, RatioCH As Single
        Dim NewS As Integer, PX As Single, WholeSize As Integer, ReportOrientation As XlsxReport.XLSX_ORIENTATION
        Dim LayoutSize As Single

        Try
            tmpRect = SetPageViewRect(tmpPageNum)
            MyPageSize = New Drawing.Size(tmpRect.intRight - tmpRect.intLeft, tmpRect.intBottom - tmpRect.intTop)
            NewS = cPageAttribute.GetSelectedPicSheetNum(tmpPageNum)
            StartPaper = cPageAttribute.GetFlagSelectedPaper(tmpPageNum)
            Select Case StartPaper
                Case 0, 2, 4, 6, 8
                    ReportOrientation = XlsxReport.XLSX_ORIENTATION.XLSX_LANDSCAPE
                Case Else
                    ReportOrientation = XlsxReport.XLSX_ORIENTATION.XLSX_PORTRAIT
            End Select
            Dim PW As Single, PH As Single
            cAlbum1.GetAlbumPaperSize(StartPaper, PW, PH, False)
            If ReportOrientation = XlsxReport.XLSX_ORIENTATION.XLSX_LANDSCAPE Then
                LayoutSize = MyPageSize.Width * cPublicVar.CPixelToMillX / PW
            Else
                LayoutSize = MyPageSize.Height * cPublicVar.CPixelToMillY / PH
            End If
            TateNum = cPublicVar.tmStyle(3, NewS, StartPaper).tmTatenum
            yokoNum = cPublicVar.tmStyle(3, NewS, StartPaper).tmYokonum
            ReDim WholeRect(TateNum * yokoNum - 1)
            FlagTitle = cPublicVar.tmStyle(3, NewS, StartPaper).tmFlagTitle
            FlagComment = cPublicVar.tmStyle(3, NewS, StartPaper).tmFlagComment
            FlagHead = cPublicVar.tmStyle(3, NewS, StartPaper).tmFlagHeader
            FlagFoot = cPublicVar.tmStyle(3, NewS, StartPaper).tmFlagFooter
            WholeSize = TateNum * yokoNum
            HeadD = cPublicVar.tmStyle(3, NewS, StartPaper).tmHPV
            FootD = cPublicVar.tmStyle(3, NewS, StartPaper).tmFPV
            TitleSpace = cPublicVar.tmStyle(3, NewS, StartPaper).tmTCV
            If FlagHead Then
                FooterKakudai = cPublicVar.tmStyle(3, NewS, StartPaper).tmHeadH + HeadD
            Else
                FooterKakudai = 0
            End If
            If FlagFoot Then
                HeaderKakudai = cPublicVar.tmStyle(3, NewS, StartPaper).tmFootH + FootD
            Else
                HeaderKakudai = 0
            End If
            TotalWide = MyPageSize.Width * cPublicVar.CPixelToMillX
            TotalHigh = MyPageSize.Height * cPublicVar.CPixelToMillY
            PhotoHMargin = cPublicVar.tmStyle(3, NewS, StartPaper).tmPPH * LayoutSize
            PhotoVMargin = cPublicVar.tmStyle(3, NewS, StartPaper).tmPPV * LayoutSize
            HMargin = cPublicVar.Lmargin(StartPaper) * LayoutSize
            VMargin = cPublicVar.Rmargin(StartPaper) * LayoutSize
            SpaceTop = cPublicVar.Umargin(StartPaper) * LayoutSize
            SpaceLeft = cPublicVar.Dmargin(StartPaper) * LayoutSize

            ' Spacing between title and comment counts only when both are shown; a title alone
            ' takes just its height, and TitleSpace is zeroed for the bottom-edge calculation.
            If FlagTitle Then
                If FlagComment Then
                    ttlS = (cPublicVar.tmStyle(3, NewS, StartPaper).tmTitleH + TitleSpace) * LayoutSize
                Else
                    ttlS = cPublicVar.tmStyle(3, NewS, StartPaper).tmTitleH * LayoutSize
                    TitleSpace = 0
                End If
            Else
                ttlS = 0
            End If
            MaxCommentWidth = cPublicVar.tmStyle(3, NewS, StartPaper).tmCommentMaxW * LayoutSize
            If FlagComment = True Then
                PComment = cPublicVar.tmStyle(3, NewS, StartPaper).tmCommentH * LayoutSize
            Else
                PComment = 0
            End If
            FooterKakudai *= LayoutSize
            HeaderKakudai *= LayoutSize
            PPRatio = cPublicVar.tmStyle(3, NewS, StartPaper).tmnRatio
            PBC_W = cPublicVar.tmStyle(3, NewS, StartPaper).tmPhotoMin * LayoutSize
            ' The photo-to-text gap RatioCH applies when either a title or a comment follows the
            ' photo.
            If (FlagTitle = False) And (FlagComment = False) Then
                RatioCH = 0
            Else
                RatioCH = cPublicVar.tmStyle(3, NewS, StartPaper).tmPCV * LayoutSize
            End If

            ' Each stacked cell gives up its title, comment and gap from its share of the height,
            ' as in style 3.
            BC_H = (TotalHigh - (TateNum - 1) * PhotoVMargin - TateNum * (ttlS + PComment + RatioCH) - SpaceTop - SpaceLeft - FooterKakudai - HeaderKakudai) / TateNum
            PPWide = BC_H * PPRatio
            tmpW = PCommentMinWidth
            PPmmP = (TotalWide - HMargin - VMargin - (yokoNum - 1) * PhotoHMargin) / yokoNum
            tmpMinP = PPmmP / PPRatio
            If PPWide <= PPmmP Then
                BC_W = PPWide
                PPHigh = BC_H
            Else
                BC_W = PPmmP
                PPHigh = tmpMinP
            End If

            If TateNum > 1 Then
                ' The vertical slack counts the text block under each photo.
                RunY = (TotalHigh - TateNum * (PPHigh + ttlS + PComment + RatioCH) - FooterKakudai - HeaderKakudai - SpaceTop - SpaceLeft) / (TateNum - 1)
            End If
            If yokoNum > 1 Then
                RunX = (TotalWide - HMargin - VMargin - yokoNum * BC_W) / (yokoNum - 1)
            End If
            If TateNum = 1 Then
                jp = 0
            Else
                If (TateNum = 2) And (RunY > PhotoVMargin) Then
                    jp = RunY / 2
                Else
                    jp = RunY
                End If
                If jp < 0 Then jp = 0
            End If
            If yokoNum = 1 Then
                PX = 0
            Else
                If (yokoNum = 2) And (PCommentMinWidth = 0) And (RunX > PhotoHMargin * 2) Then
                    PX = RunX / 2
                Else
                    PX = RunX
                End If
                If PX < 0 Then PX = 0
            End If
            If yokoNum = 1 Then
                OffsetX = (TotalWide - HMargin - VMargin - BC_W) / 2
            Else
                OffsetX = 0
            End If
            ' A single stacked cell is centered together with its text block.
            If TateNum = 1 Then
                OffsetY = (TotalHigh - ttlS - PComment - RatioCH - SpaceTop - SpaceLeft - FooterKakudai - HeaderKakudai - PPHigh) / 2
            Else
                OffsetY = 0
            End If

            ColumnW = BC_W + PX
            ' The row pitch stacks photo, gap, title, comment and spacing.
            SWidth = ttlS + PPHigh + PComment + RatioCH + jp

            For YokoKosu = 1 To yokoNum
                For TateKosu = 1 To TateNum
                    If cPublicVar.FlagTYArray Then
                        jIndex = (YokoKosu - 1) * TateNum + TateKosu - 1
                    Else
                        jIndex = (TateKosu - 1) * yokoNum + YokoKosu - 1
                    End If
                    If jIndex > cDrawPicture.GetUbound(cPublicVar.PicArray, 0) Then Exit For
                    BlockX = (YokoKosu - 1) * ColumnW + HMargin + OffsetX
                    tp = (TateKosu - 1) * SWidth + SpaceTop + FooterKakudai + OffsetY
                    ' The rectangle starts at the photo's top-left, since the photo comes first in
                    ' this style.
                    myLeft = BlockX * cPublicVar.CMillToPixelX
                    myTop = tp * cPublicVar.CMillToPixelY
                    myRight = (BlockX + BC_W) * cPublicVar.CMillToPixelX
                    myBottom = (tp + PPHigh) * cPublicVar.CMillToPixelY
                    TextX = BlockX
                    ' Text begins below the photo after the RatioCH gap.
                    TextY = tp + PPHigh + RatioCH
                    If FlagTitle Then
                        ' With a title, the bottom is the title's bottom: ttlS minus the spacing
                        ' reserved before a comment, which is 0 when no comment follows.
                        myBottom = (TextY + ttlS - TitleSpace * LayoutSize) * cPublicVar.CMillToPixelY
                    End If
                    If FlagComment Then
                        CommentX = TextX
                        CommentY = TextY + ttlS
                        ' A comment pushes the bottom further down, below the title's full block.
                        myBottom = (CommentY + PComment) * cPublicVar.CMillToPixelY
                    End If
                    ' The index check keeps writes inside the array allocated above.
                    If jIndex >= 0 And jIndex <= cDrawPicture.GetUbound(WholeRect, 0) Then cAPIFunctions.SetRect(WholeRect(jIndex), myLeft, myTop, myRight, myBottom)
                Next TateKosu
            Next YokoKosu
        Catch

        End Try
    End Sub

End Module
