' Shared helpers for the album form. They tear down its dynamically created control arrays and
' turn packed RGB values and years into album color indexes and Japanese era labels. They decide
' per page whether the Mamezu pictures fit the comment area, and map a page's KeisenStyle2 code to
' line settings for Excel, VBReport and screen drawing. They build header, footer, cover and frame
' image paths under m_AlbumDataParentFolderPath, and paint header or footer logos through GDI.
' Much state is shared through the frmAlbum default instance and module fields such as m_PageNumL
' and the bitmap handles in m_HeaderFooterLogoInfo, which DrawHeaderFooterLogo caches on first use
' and DeleteHeaderFooterLogohBitmap releases.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

Partial Module cAlbum1

	''' <summary>
	''' frm is late bound, so every array and Dispose method used here is resolved at run time and
	''' must exist on the form passed in. Each array is walked from 0 to the upper bound GetUbound
	''' reports, and the four single controls are disposed after all arrays.
	''' </summary>
	Public Sub AllAlbumControlDispose(ByVal frm As Object)
		Dim i As Integer
		With frm
			For i = 0 To cDrawPicture.GetUbound(frm.ExPic, 0) Step 1
				frm.DisposeExPic(i)
			Next
			For i = 0 To cDrawPicture.GetUbound(frm.ExMamezu, 0) Step 1
				frm.DisposeExMamezu(i)
			Next
			For i = 0 To cDrawPicture.GetUbound(frm.ExComment, 0) Step 1
				frm.DisposeComment(i)
			Next
			For i = 0 To cDrawPicture.GetUbound(frm.ExTitle, 0) Step 1
				frm.DisposeTitle(i)
			Next
			For i = 0 To cDrawPicture.GetUbound(frm.TextHeader, 0) Step 1
				frm.DisposeHeader(i)
			Next
			For i = 0 To cDrawPicture.GetUbound(frm.TextFooter, 0) Step 1
				frm.DisposeFooter(i)
			Next
			For i = 0 To cDrawPicture.GetUbound(frm.PagePanel, 0) Step 1
				frm.DisposePagePanel(i)
			Next
			For i = 0 To cDrawPicture.GetUbound(frm.PageStripe, 0) Step 1
				frm.DisposePageStripe(i)
			Next
			frm.DisposeSplitterBar()
			frm.DisposePageSlideBar()
			frm.DisposeTextPageNum()
			frm.DisposeLabelPageNum()
		End With
	End Sub

    ''' <summary>
    ''' The form is made fully transparent, then Refresh and DoEvents let the change paint before
    ''' the caller continues. DoEvents also runs any other pending messages, so other event handlers
    ''' may execute inside this call.
    ''' </summary>
    Public Sub DoOpacity(ByVal frm As System.Windows.Forms.Form)
        frm.Opacity = 0
        frm.Refresh()
        Application.DoEvents()
    End Sub

	''' <summary>
	''' tmpRGB holds red in the lowest byte, then green, then blue. For example, &amp;H0080FF
	''' (33023) gives 33023 Mod 256 = 255 red, and 33023 \ 256 = 128, which splits into green 128
	''' and blue 0. A negative value or one above &amp;HFFFFFF makes CByte throw an
	''' OverflowException.
	''' </summary>
	Public Function GetAlbumColorIndexFromRTFRGB(ByVal tmpRGB As Integer) As Integer
		Dim ColorIndex As Integer
		Dim Red As Byte
		Dim Green As Byte
		Dim Blue As Byte
		Dim wk As Integer
		wk = tmpRGB Mod 256
		Red = CByte(wk)
		wk = tmpRGB \ 256
		Green = CByte(wk Mod 256)
		Blue = CByte(wk \ 256)
		ColorIndex = cAlbum1.GetAlbumColorIndex(RGB(Red, Green, Blue))
		Return ColorIndex
	End Function

	''' <summary>
	''' The month is consulted only for 2019: months 1 to 4 give 平成31, and month 5 onward gives 令和1.
	''' 2020 gives 令和2, 1989 gives 平成1 and 1988 gives 昭和63. The "####0" format adds no padding. Val
	''' returns 0 for non-numeric text, which falls into the 昭和 branch with a negative year.
	''' </summary>
	Public Function GetFormattedNengou(ByVal strYear As String, ByVal strMonth As String) As String
		Dim strNengou As String
		Dim intWork As Integer
		If Val(strYear) > 2019 Then
			strNengou = "令和"
			intWork = CInt(Val(strYear) - 2018)
		ElseIf Val(strYear) = 2019 Then
			If Val(strMonth) < 5 Then
				strNengou = "平成"
				intWork = CInt(Val(strYear) - 1988)
			Else
				strNengou = "令和"
				intWork = CInt(Val(strYear) - 2018)
			End If
		ElseIf Val(strYear) >= 1989 Then
			strNengou = "平成"
			intWork = CInt(Val(strYear) - 1988)
		Else
			strNengou = "昭和"
			intWork = CInt(Val(strYear) - 1925)
		End If
		Return strNengou + intWork.ToString("####0")
	End Function

	Public Function GetFormattedNengouForReNameFile(ByVal year As Integer) As String
		Dim strNengou As String
		Dim intWork As Integer
		' Years before 1926 yield zero or a negative era year, and "00" keeps the sign, so 1920
		' gives "S-05".
		If year > 2019 Then
			strNengou = "R"
			intWork = year - 2018
		ElseIf year >= 1989 Then
			strNengou = "H"
			intWork = year - 1988
		Else
			strNengou = "S"
			intWork = year - 1925
		End If
		' The year is padded to two digits, so 2020 gives "R02", 1995 "H07" and 1988 "S63". Without
		' a month, 2019 stays "H31".
		Return strNengou + intWork.ToString("00")
	End Function

	''' <summary>
	''' The text box is placed in one corner of rectF with a 3-unit inset, and its own pW and pH are
	''' subtracted, so its size must be set before this call. For example, with rectF at (10, 20),
	''' size 100×50, and a 30×10 box, MM_RightDown gives PL = 10+100-30-3 = 77 and pt = 20+50-10-3 =
	''' 57. Any other enum value leaves the position unchanged.
	''' </summary>
	Public Sub SetSATUEIBIPos(ByVal objClass As cTextBox, ByVal rectF As RectangleF, ByVal SATUEIBIArrangeIndex As cAlbumObjectDraw.SATUEIBIArrange)
		With objClass
			Select Case SATUEIBIArrangeIndex
				Case cAlbumObjectDraw.SATUEIBIArrange.MM_LeftDown
					.PL = rectF.Left + 3
					.pt = rectF.Top + rectF.Height - .pH - 3
				Case cAlbumObjectDraw.SATUEIBIArrange.MM_LeftUp
					.PL = rectF.Left + 3
					.pt = rectF.Top + 3
				Case cAlbumObjectDraw.SATUEIBIArrange.MM_RightDown
					.PL = rectF.Left + rectF.Width - .pW - 3
					.pt = rectF.Top + rectF.Height - .pH - 3
				Case cAlbumObjectDraw.SATUEIBIArrange.MM_RightUp
					.PL = rectF.Left + rectF.Width - .pW - 3
					.pt = rectF.Top + 3
			End Select
		End With
	End Sub

    ''' <summary>
    ''' This is the same size test as IsMamezuSettable, but it also warns the user. A comment area
    ''' narrower or shorter than 30, as returned through CommentAreaSize, shows the message and
    ''' yields False.
    ''' </summary>
    Public Function IsMamezuValid(ByVal tmpPageNum As Integer) As Boolean
        Dim strWk As String
        strWk = "注意！現在のレイアウトでは、豆図が小さすぎる(3cm未満)ため非表示とします。" + vbCrLf + _
                "豆図を表示するには、コメント欄を大きくするか、レイアウトを変更して下さい。"
        Dim CommentAreaSize As New SizeF
        GetAlbumCommentSize(tmpPageNum, CommentAreaSize, m_FlagPaperSize, True)
        If CommentAreaSize.Width < 30 Or CommentAreaSize.Height < 30 Then
            MessageBox.Show(strWk, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' This is the silent form of IsMamezuValid, for callers that only need to know whether the
    ''' Mamezu pictures can be shown.
    ''' </summary>
    Public Function IsMamezuSettable(ByVal tmpPageNum As Integer) As Boolean
        Dim CommentAreaSize As New SizeF
        GetAlbumCommentSize(tmpPageNum, CommentAreaSize, m_FlagPaperSize, True)
        If CommentAreaSize.Width < 30 Or CommentAreaSize.Height < 30 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' NStart..NEnd are indexes into frm.ExMamezu, and intStart offsets them into MamezuShowArray
    ''' and MamezuPicArray. With intStart 8, controls 0–3 show entries 8–11. Every control in the
    ''' range is hidden when the page's Mamezu display is off or the comment area is under 30 in
    ''' either direction. Indexes past the control array's upper bound are skipped.
    ''' </summary>
    Public Sub SetMamezu(ByVal NStart As Integer, ByVal NEnd As Integer, ByVal intStart As Integer, ByVal tmpPageNum As Integer)
        Dim i As Integer
        Dim frm As frmAlbum
        Dim CommentAreaSize As New SizeF
        frm = frmAlbum
        If GetMamezuShow(tmpPageNum) Then
            GetAlbumCommentSize(tmpPageNum, CommentAreaSize, m_FlagPaperSize, True)
            If CommentAreaSize.Width < 30 Or CommentAreaSize.Height < 30 Then
                For i = NStart To NEnd
                    If i <= cDrawPicture.GetUbound(frm.ExMamezu, 0) Then
                        frm.ExMamezu(i).Visible = False
                    End If
                Next
            Else
                For i = NStart To NEnd
                    ' The show flag is read before the control bound is checked, so intStart +
                    ' NEnd must lie inside MamezuShowArray even when fewer controls exist.
                    If MamezuShowArray(intStart + i) Then
                        If i <= cDrawPicture.GetUbound(frm.ExMamezu, 0) Then
                            MamezuPictureShow(frm.ExMamezu(i), intStart + i, MamezuPicArray(intStart + i), cAlbumObjectDraw.PictureFrom.MM_FromAlbum)
                            frm.ExMamezu(i).Visible = True
                            frm.ExMamezu(i).Refresh()
                            ' BringToFront keeps the shown picture above any overlapping controls
                            ' on the form.
                            frm.ExMamezu(i).BringToFront()
                        End If
                    Else
                        If i <= cDrawPicture.GetUbound(frm.ExMamezu, 0) Then
                            frm.ExMamezu(i).Visible = False
                        End If
                    End If
                Next
            End If
        Else
            For i = NStart To NEnd
                If i <= cDrawPicture.GetUbound(frm.ExMamezu, 0) Then
                    frm.ExMamezu(i).Visible = False
                End If
            Next
        End If
        frm = Nothing
    End Sub

    ''' <summary>
    ''' This is the single-control counterpart of SetMamezu, with Index selecting the control and
    ''' IntWk the array entry. Unlike SetMamezu, it does nothing at all when the page's comment flag
    ''' is off, and it refreshes the control after hiding it.
    ''' </summary>
    Public Sub SetOneMamezu(ByVal Index As Integer, ByVal IntWk As Integer, ByVal tmpPageNum As Integer)
        Dim frm As frmAlbum
        Dim CommentAreaSize As New SizeF
        frm = frmAlbum
        If GetFlagComment(tmpPageNum) Then
            If GetMamezuShow(tmpPageNum) Then
                GetAlbumCommentSize(tmpPageNum, CommentAreaSize, m_FlagPaperSize, True)
                If CommentAreaSize.Width < 30 Or CommentAreaSize.Height < 30 Then
                    If Index <= cDrawPicture.GetUbound(frm.ExMamezu, 0) Then
                        frm.ExMamezu(Index).Visible = False
                        frm.ExMamezu(Index).Refresh()
                    End If
                Else
                    If MamezuShowArray(IntWk) Then
                        If Index <= cDrawPicture.GetUbound(frm.ExMamezu, 0) Then
                            MamezuPictureShow(frm.ExMamezu(Index), IntWk, MamezuPicArray(IntWk), cAlbumObjectDraw.PictureFrom.MM_FromAlbum)
                            frm.ExMamezu(Index).Visible = True
                            frm.ExMamezu(Index).Refresh()
                            frm.ExMamezu(Index).BringToFront()
                        End If
                    Else
                        If Index <= cDrawPicture.GetUbound(frm.ExMamezu, 0) Then
                            frm.ExMamezu(Index).Visible = False
                            frm.ExMamezu(Index).Refresh()
                        End If
                    End If
                End If
            Else
                If Index <= cDrawPicture.GetUbound(frm.ExMamezu, 0) Then
                    frm.ExMamezu(Index).Visible = False
                    frm.ExMamezu(Index).Refresh()
                End If
            End If
        End If
        frm = Nothing
    End Sub

    ''' <summary>
    ''' Picture numbers are 1-based and counted across all pages up to m_TotalpageNum. And evaluates
    ''' both comparisons, which is harmless here.
    ''' </summary>
    Public Function IsPicNumValid(ByVal IntWk As Integer) As Boolean
        If IntWk >= 1 And IntWk <= GetTotalKosu(m_TotalpageNum) Then
            IsPicNumValid = True
        Else
            IsPicNumValid = False
        End If
    End Function

	''' <summary>
	''' KeisenStyle2 codes 0–3 map to a line weight and an Office dash style. Any other code leaves
	''' LineWeight as the caller passed it and returns the enum's zero value.
	''' </summary>
	Public Function GetExcelKeisenStyle2(ByVal tmpPageNum As Integer, ByRef LineWeight As Single, ByVal ExcelVersion As Single) As Office.MsoLineDashStyle

		Select Case (cPageAttribute.GetKeisenStyle2(tmpPageNum))
			Case 0
				LineWeight = 0.1!
				Return Office.MsoLineDashStyle.msoLineSolid
			Case 1
				LineWeight = 0.5!
				Return Office.MsoLineDashStyle.msoLineSolid
			Case 2
				LineWeight = 0.1!
				Return Office.MsoLineDashStyle.msoLineDash
			Case 3
				LineWeight = 0.1!
				Return Office.MsoLineDashStyle.msoLineLongDash
		End Select
	End Function

	''' <summary>
	''' The return is an integer line-type code (1, 4 or 6) for VBReport, and code 1 gets weight 20
	''' where the others get 0.5. A style outside 0–3 returns 0 and leaves LineWeight unchanged.
	''' </summary>
	Public Function GetVBReportKeisenStyle2(ByVal tmpPageNum As Integer, ByRef LineWeight As Single, ByVal FlagOverExcel2007 As Boolean) As Integer
		If FlagOverExcel2007 Then
			Select Case (cPageAttribute.GetKeisenStyle2(tmpPageNum))
				Case 0
					LineWeight = 0.5!
					Return 1
				Case 1
					LineWeight = 20!
					Return 1
				Case 2
					LineWeight = 0.5!
					Return 4
				Case 3
					LineWeight = 0.5!
					Return 6
			End Select
		Else
			Select Case (cPageAttribute.GetKeisenStyle2(tmpPageNum))
				Case 0
					LineWeight = 0.5!
					Return 1
				Case 1
					LineWeight = 20!
					Return 1
				Case 2
					LineWeight = 0.5!
					Return 4
				Case 3
					LineWeight = 0.5!
					Return 6
			End Select
		End If
	End Function

	''' <summary>
	''' This is the on-screen pen for the same style codes: weight 2 for code 1 and weight 1 for the
	''' rest. An unknown code returns the enum's zero value and leaves LineWeight untouched.
	''' </summary>
	Public Function GetAlbumKeisenStyle2(ByVal tmpPageNum As Integer, ByRef LineWeight As Single) As mObjectCommon.cPenStyle

		Select Case (cPageAttribute.GetKeisenStyle2(tmpPageNum))
			Case 0
				LineWeight = 1
				Return mObjectCommon.cPenStyle.mm_PS_SOLID
			Case 1
				LineWeight = 2
				Return mObjectCommon.cPenStyle.mm_PS_SOLID
			Case 2
				LineWeight = 1
				Return mObjectCommon.cPenStyle.mm_PS_DOT
			Case 3
				LineWeight = 1
				Return mObjectCommon.cPenStyle.mm_PS_DASH
		End Select
	End Function

    ''' <summary>
    ''' The GDI bitmap is freed and the caller's handle is zeroed through ByRef, so the next
    ''' DrawHeaderFooterLogo reloads it from file. The refresh runs even when the handle was already
    ''' 0.
    ''' </summary>
    Public Sub DeleteHeaderFooterLogohBitmap(ByRef hBitmap As Integer)
        If hBitmap <> 0 Then
            DeleteObject(hBitmap)
            hBitmap = 0
        End If
        HeaderFooterRefresh()
    End Sub

    ''' <summary>
    ''' Only slots 0 and 1 of each array are refreshed, so both arrays need at least two elements;
    ''' Nothing entries are skipped.
    ''' </summary>
    Public Sub HeaderFooterRefresh()
        If frmAlbum.TextHeader(0) IsNot Nothing Then
            frmAlbum.TextHeader(0).Refresh()
        End If
        If frmAlbum.TextHeader(1) IsNot Nothing Then
            frmAlbum.TextHeader(1).Refresh()
        End If
        If frmAlbum.TextFooter(0) IsNot Nothing Then
            frmAlbum.TextFooter(0).Refresh()
        End If
        If frmAlbum.TextFooter(1) IsNot Nothing Then
            frmAlbum.TextFooter(1).Refresh()
        End If
    End Sub

	Public Function HeaderFooterLogoFileExists(ByVal tmpPHFTCSelect As EnumPHFTC) As Boolean
		Dim tmpLogoPath As String = GetHeaderFooterLogoFilePath(tmpPHFTCSelect)
		Return My.Computer.FileSystem.FileExists(tmpLogoPath)
	End Function

	''' <summary>
	''' The parts are joined with &amp; and no separator is added, so HeaderLogoFolder and
	''' FooterLogoFolder must supply their own separators. Any selector other than mm_TextHeader
	''' yields the footer path.
	''' </summary>
	Public Function GetHeaderFooterLogoFilePath(ByVal tmpPHFTCSelect As EnumPHFTC) As String
		Dim tmpLogoPath As String
		If tmpPHFTCSelect = EnumPHFTC.mm_TextHeader Then
			tmpLogoPath = m_AlbumDataParentFolderPath & HeaderLogoFolder & m_HeaderFooterLogoInfo.HeaderLogoInfo.strFileName
		Else
			tmpLogoPath = m_AlbumDataParentFolderPath & FooterLogoFolder & m_HeaderFooterLogoInfo.FooterLogoInfo.strFileName
		End If
		Return tmpLogoPath
	End Function

	''' <summary>
	''' The first file whose extension is in the list wins, in the order Directory.GetFiles returns
	''' them, and only its name is returned, not its path. As a side effect, that file loses its
	''' read-only attribute. An empty or missing folder, or one with no listed image, yields
	''' String.Empty.
	''' </summary>
	Public Function GetRegFileName(ByVal strFolderPath As String) As String
		Dim strKakuchosi As String
		Dim i As Integer
		Dim tmpFileAttributes As FileAttributes
		If strFolderPath = String.Empty Then Return String.Empty

		If Not My.Computer.FileSystem.DirectoryExists(strFolderPath) Then
			Return String.Empty
		End If
		' The empty string was rejected above, so Substring always has a last character to read
		' here.
		If strFolderPath.Substring(strFolderPath.Length - 1, 1) <> m_strPathSeparatorChar Then
			strFolderPath = strFolderPath & m_strPathSeparatorChar
		End If

		If DirectoryExists(strFolderPath) = True Then
			Dim files As String() = Directory.GetFiles(strFolderPath, "*.*", SearchOption.TopDirectoryOnly)
			If (Not files Is Nothing) Then
				For i = 0 To files.Length - 1
					strKakuchosi = GetKAKUTYOSI(files(i))
					Select Case strKakuchosi
						' Case matching is on these exact upper-case strings, so GetKAKUTYOSI's
						' result must include the dot in this form to match.
						Case ".JPG", ".JPEG", ".BMP", ".GIF", ".PNG", ".TIF", ".TIFF"
							tmpFileAttributes = System.IO.File.GetAttributes(files(i))
							If (tmpFileAttributes And System.IO.FileAttributes.ReadOnly) <> 0 Then
								System.IO.File.SetAttributes(files(i), tmpFileAttributes And (Not System.IO.FileAttributes.ReadOnly))
							End If
							Return Path.GetFileName(files(i))
					End Select
				Next i
			End If
		End If
		Return String.Empty
	End Function

	''' <summary>
	''' When the folder holds no listed image, GetRegFileName returns String.Empty and the result is
	''' just the folder path.
	''' </summary>
	Public Function GetCoverLogoFilePath() As String
		Dim tmpLogoPath As String
		Dim strLogoFileName As String

		tmpLogoPath = m_AlbumDataParentFolderPath & CoverLogoFolder
		strLogoFileName = GetRegFileName(tmpLogoPath)
		Return tmpLogoPath & strLogoFileName

	End Function

	''' <summary>
	''' No existence check is made; the path is returned even if the file is absent.
	''' </summary>
	Public Function GetDecorativeFrameFilePath() As String
		Dim strImagesFolderPath As String

		strImagesFolderPath = m_AlbumDataParentFolderPath & DecorativeFrameFolder
		Return strImagesFolderPath & m_DecorativeFrameFileName

	End Function

	''' <summary>
	''' The logo is painted straight onto the control's window DC. The page is the control's Tag
	''' plus m_PageNumL. The logo is scaled so that its height, relative to the control, matches the
	''' page's logo-height to header-height ratio, and its width keeps the bitmap's aspect. For
	''' example, with a 10 mm logo in a 20 mm header and a 60 px high control, the stretch height is
	''' 30 px; a 200×100 bitmap then gets a width of 60. A zero header or footer height makes Ratio
	''' infinite, and CInt then throws.
	''' </summary>
	Public Sub DrawHeaderFooterLogo(ByVal TextHF As RichTextBoxEx, ByVal HFSelect As EnumPHFTC)
		Dim WindowH As Single
		Dim iPageLog As Integer
		Dim strLogoPath As String = String.Empty
		Dim hWnd As Integer
		Dim hDC As Integer
		Dim hdcMem As Integer
		Dim hdcOld As Integer
		Dim BM_p As BitmapEx
		Dim hbmpLogo As Integer
		Dim BmpW As Integer
		Dim BmpH As Integer
		Dim BmpDrawOption As Integer
		Dim BmpWidth As Single
		Dim nStretchHeight As Integer
		Dim nHmm As Integer
		Dim nVmm As Single
		Dim nTMARGIN As Integer
		Dim nStretchWidth As Integer
		Dim nHeight As Single
		Dim tmpError As Integer
		Dim AlignH As mObjectCommon.nAlignH
		Dim AlignV As mObjectCommon.nAlignV
		Dim Ratio As Single
		iPageLog = CInt(TextHF.Tag) + m_PageNumL
		hWnd = CInt(TextHF.Handle.ToInt32)
		BmpWidth = CSng(TextHF.Width)
		WindowH = CSng(TextHF.Height)

		Select Case HFSelect
			Case EnumPHFTC.mm_TextHeader
				If Not cPageAttribute.GetHeaderLogoFlagShow(iPageLog) Then Exit Sub
				hbmpLogo = m_HeaderFooterLogoInfo.HeaderLogoInfo.hBitmap
				nHeight = cPageAttribute.GetHeadH(iPageLog) * CMillToPixelX
				nVmm = cPageAttribute.GetHeaderLogoHeight(iPageLog) * CMillToPixelX
				AlignH = cPageAttribute.GetHeaderLogoAlignH(iPageLog)
				AlignV = cPageAttribute.GetHeaderLogoAlignV(iPageLog)
				strLogoPath = GetHeaderFooterLogoFilePath(EnumPHFTC.mm_TextHeader)
				Ratio = WindowH / nHeight
			Case EnumPHFTC.mm_TextFooter
				If Not cPageAttribute.GetFooterLogoFlagShow(iPageLog) Then Exit Sub
				hbmpLogo = m_HeaderFooterLogoInfo.FooterLogoInfo.hBitmap
				nHeight = cPageAttribute.GetFootH(iPageLog) * CMillToPixelX
				nVmm = cPageAttribute.GetFooterLogoHeight(iPageLog) * CMillToPixelX
				AlignH = cPageAttribute.GetFooterLogoAlignH(iPageLog)
				AlignV = cPageAttribute.GetFooterLogoAlignV(iPageLog)
				strLogoPath = GetHeaderFooterLogoFilePath(EnumPHFTC.mm_TextFooter)
				Ratio = WindowH / nHeight
		End Select
		If hbmpLogo = 0 Then
			If Not My.Computer.FileSystem.FileExists(strLogoPath) Then
				Exit Sub
			End If
			' DrawPic loads the file into hbmpLogo. A handle still 0 afterwards means loading
			' failed, so nothing is drawn. A success is cached in m_HeaderFooterLogoInfo for later
			' calls.
			tmpError = cDrawPicture.DrawPic(strLogoPath, hbmpLogo, 0, 0, False, BmpW, BmpH, BmpDrawOption)
			If hbmpLogo = 0 Then
				Exit Sub
			End If
			Select Case HFSelect
				Case EnumPHFTC.mm_TextHeader
					m_HeaderFooterLogoInfo.HeaderLogoInfo.hBitmap = hbmpLogo
				Case EnumPHFTC.mm_TextFooter
					m_HeaderFooterLogoInfo.FooterLogoInfo.hBitmap = hbmpLogo
			End Select

		Else
			' For a cached handle, the bitmap's size is read back through GetBitmapObject instead
			' of reloading the file.
			GetBitmapObject(hbmpLogo, Marshal.SizeOf(BM_p), BM_p)
			BmpW = BM_p.bmWidth
			BmpH = BM_p.bmHeight

		End If
		hDC = cPictureShow.GetDC(New IntPtr(hWnd))
		hdcMem = CreateCompatibleDC(hDC)
		hdcOld = SelectObject(hdcMem, hbmpLogo)
		' SetBrushOrgEx follows the HALFTONE mode because GDI requires the brush origin to be
		' reset after selecting that mode.
		SetStretchBltMode(hDC, HALFTONE)
		SetBrushOrgEx(hDC, 0, 0, 0)
		nStretchHeight = CInt(nVmm * Ratio)
		nStretchWidth = CInt((BmpW * nStretchHeight) / BmpH)
		' Left and right alignment leave a margin of one CMillToPixelX; centring splits the spare
		' width. In the example above, a 300 px wide control gives (300 - 60) / 2 = 120. An
		' unknown alignment leaves the offset at 0.
		Select Case AlignH
			Case mObjectCommon.nAlignH.mm_hLeft
				nHmm = CInt(CMillToPixelX)
			Case mObjectCommon.nAlignH.mm_Center
				nHmm = CInt((BmpWidth - nStretchWidth) / 2)
			Case mObjectCommon.nAlignH.mm_hRight
				nHmm = CInt(BmpWidth - nStretchWidth - CMillToPixelX)
		End Select
		Select Case AlignV
			Case mObjectCommon.nAlignV.mm_vUp
				nTMARGIN = 0
			Case mObjectCommon.nAlignV.mm_vCenter
				nTMARGIN = CInt((WindowH - nStretchHeight) / 2)
			Case mObjectCommon.nAlignV.mm_vDown
				nTMARGIN = CInt(WindowH - nStretchHeight)
		End Select

		StretchBlt(hDC, nHmm, nTMARGIN, nStretchWidth, nStretchHeight, hdcMem, 0, 0, BmpW, BmpH, SRCCOPY)
		' The original object is put back before the memory DC is deleted, so the cached bitmap is
		' released from the DC and stays valid for later calls; only the DC and window DC are
		' freed here.
		SelectObject(hdcMem, hdcOld)
		DeleteDC(hdcMem)
		cPictureShow.ReleaseDC(hWnd, hDC)


	End Sub

    ''' <summary>
    ''' Index is the control position across the displayed page or pair, and the result is the
    ''' 1-based picture number. In a two-page layout showing page 0, the controls for page 0 come
    ''' first. Subtracting PageKosu therefore maps Index = PageKosu to GetTotalKosu(0) + 1, the
    ''' first picture of page 1.
    ''' </summary>
    Public Function GetPicNumFromIndex(ByVal Index As Integer) As Integer
        Dim PageKosu As Integer
        Dim Page As Integer
        Dim StartPicNum As Integer
        Dim PicNum As Integer

        PageKosu = GetKosu(m_PageNumL)
        If LayoutType = LayoutPage.SinglePage Then
            Page = m_PageNumL
            StartPicNum = 0
        Else
            If m_PageNumL = 0 Then
                Page = 1
                StartPicNum = PageKosu
            Else
                Page = m_PageNumL
                StartPicNum = 0
            End If
        End If
        PicNum = GetTotalKosu(Page - 1) + Index + 1 - StartPicNum
        Return PicNum
    End Function

    ''' <summary>
    ''' All four conditions must hold for True. IntWk above the m_AlbumPicInfo upper bound returns
    ''' False, but a negative IntWk is not checked and would fail on the array access.
    ''' </summary>
    Public Function IsTitleRoundNumber(ByVal IntWk As Integer) As Boolean
        If TitleShowSelectIncludePicNum() Then
            If m_FlagTitleShowRoundNumber Then
                If IntWk <= cDrawPicture.GetUbound(m_AlbumPicInfo, 0) Then
                    If m_AlbumPicInfo(IntWk).FlagExcludePicNum = False Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

End Module
