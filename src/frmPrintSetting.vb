' Runs a modal print-settings dialog: it reads the chosen printer's capabilities, lets the user
' pick a layout (single, duplex spread or folded sheet), page range, colour mode, print quality,
' copies and collation, and on OK writes them back to the shared print state. Load copies the
' shared settings into emPrintSet, fills lngResMode through GetPrinterDPI, restores the
' per-printer flags through CheckPrinterStatus, then runs DoValid or PrinterAttribute to enable
' options and fill the colour and quality combos. FlagCheck, FlagCombo and FlagFormShown hold off
' the change handlers while the form is setting its own controls. On OK, PrinterSetting turns the
' controls back into emPrintSet, which is stored per printer and pushed to the report component's
' printer object.
Option Strict Off
Option Explicit On
Imports XlsxReport
Friend Class frmPrintSetting
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Owner-drawn button face; the icon drawing itself is done by cAlbum1 on the button's own
	''' Graphics.
	''' </summary>
	Private Sub btnOK_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles btnOK.Paint
		cAlbum1.btnOKDrawIcon(CType(sender, Button), e.Graphics)
	End Sub

	Private Sub btnCancel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles btnCancel.Paint
		cAlbum1.btnCancelDrawIcon(CType(sender, Button), e.Graphics)
	End Sub
	
	''' <summary>
	''' Fills lngResMode with the resolutions the current printer reports. ComboPrintQualitySetting
	''' lists these values, and CheckPrintQuality snaps a requested quality onto them, so this must
	''' run again whenever emPrinterDeviceName changes. Load and btnSetPrinter_Click call it only
	''' when the default print quality is positive.
	''' </summary>
	Private Sub GetPrinterDPI()
		Dim lngGDISize As Integer
		Dim lngModes As Integer
		Dim lngCtr As Integer
		Dim tmpPortName As String
		
		tmpPortName = cPrinterSetting.GetPrinterPortName(emPrinterDeviceName)
		
		' Clearing first means a printer that reports no entries (count 0) leaves lngResMode empty
		' instead of keeping the previous printer's list.
		Erase lngResMode
		
		' The first call passes a zero buffer and only takes the returned count; -1 and positive
		' counts each get their own branch below.
		lngGDISize = cPrinterSetting.DeviceCapabilitiesIntbyVal((emPrinterDeviceName), tmpPortName, 13, 0, 0)
		If lngGDISize = -1 Then
			' When the count query gives -1, the list falls back to one entry holding the
			' printer's default print quality.
			lngModes = cPrinterSetting.GetDefaultPrintQuality(Me.Handle.ToInt32(), emPrinterDeviceName)
			ReDim lngResMode(0)
			lngResMode(0) = lngModes
		ElseIf lngGDISize > 0 Then 
			' The buffer holds two integers per entry, so a count of 3 needs indexes 0 to 5; the
			' second call fills it through the ByRef first element.
			Dim tmpResMode(lngGDISize * 2 - 1) As Integer
			lngModes = cPrinterSetting.DeviceCapabilitiesIntbyRef((emPrinterDeviceName), tmpPortName, 13, tmpResMode(0), 0)
			
			ReDim lngResMode(lngGDISize - 1)
			' Keeps only the first integer of each pair. Example: count 3 and buffer
			' {600,600,300,300,150,150} give lngResMode {600,300,150}, because lngCtr 0, 2, 4 maps
			' to slots 0, 1, 2.
			For lngCtr = 0 To lngGDISize * 2 - 1 Step 2
				lngResMode(CInt(lngCtr / 2)) = tmpResMode(lngCtr)
			Next 
			
			'降順に配列を並び替え
			Call cPrinterSetting.ArraySorting(lngResMode)
		End If
		
	End Sub
	
	''' <summary>
	''' Upper-cases the device name and returns True when it contains any of three fixed substrings,
	''' one being "PDF". This is a plain substring test, so any device whose name merely includes
	''' those letters matches. A match makes the quality combo a disabled placeholder and makes
	''' PrinterSetting take the quality straight from GetPrintQuality.
	''' </summary>
	Private Function IsAdobePDF_Or_Docuworks(ByVal tmpPrinterDeviceName As String) As Boolean
		Dim tmpName As String
		Dim intIndex As Integer
		
		tmpName = tmpPrinterDeviceName.ToUpper
		
		intIndex = 0
		intIndex = tmpName.IndexOf("ADOBE")
		If intIndex > -1 Then
			Return True
		End If
		intIndex = tmpName.IndexOf("DOCUWORKS")
		If intIndex > -1 Then
			Return True
		End If
		intIndex = tmpName.IndexOf("PDF")
		If intIndex > -1 Then
			Return True
		End If
		
		Return False
		
	End Function
	
	''' <summary>
	''' Snaps a requested quality onto the lngResMode list. It scans from the highest index down to
	''' 0 and returns the first entry that is not larger than the request, so the array's sort order
	''' decides which qualifying entry wins.
	''' </summary>
	Private Function CheckPrintQuality(ByVal dmPrintQuality As Integer) As Integer
		
		Dim intStep As Integer
		
		CheckPrintQuality = 0
		
		For intStep = cDrawPicture.GetUbound(lngResMode, 0) To 0 Step -1
			If lngResMode(intStep) <= dmPrintQuality Then
				CheckPrintQuality = lngResMode(intStep)
				Exit For
			End If
		Next 
		
		' If no entry qualifies, the result stays 0 and the entry at the highest index is used
		' instead. Example: entries {600, 300} with a request of 200 give 300. An entry that is
		' itself 0 also lands here.
		If CheckPrintQuality = 0 Then
			CheckPrintQuality = lngResMode(cDrawPicture.GetUbound(lngResMode, 0))
		End If
		
	End Function
	
	''' <summary>
	''' Gives the paper-size flag for one album tab. When a folder selection is being printed, each
	''' tab has its own size, looked up through cAlbumMultiShow. Otherwise every tab shares the
	''' form-wide m_FlagPaperSize.
	''' </summary>
	Private Function GettempAlbumFlagPaperSize(ByVal Index As Integer) As Integer
		
		If m_FlagPrintFolderSelect Then
			GettempAlbumFlagPaperSize = cAlbumMultiShow.tempAlbumFlagPaperSize(cAlbumMultiShow.GetAlbumIndex(Index))
		Else
			GettempAlbumFlagPaperSize = m_FlagPaperSize
		End If
		
	End Function
	
	''' <summary>
	''' Sets the capability labels and enables the layout options for the current printer, with
	''' strict rules: an unsupported feature disables its option and moves the selection back to
	''' single printing. It then rebuilds the colour combo, places the colour or mono icon, and
	''' finishes with ComboPrintQualitySetting. DoValid is the looser version used when all print
	''' methods are forced valid.
	''' </summary>
	Private Sub PrinterAttribute()
		Dim tmpPrinterDeviceName As String
		Dim tmpPortName As String
		Dim tmpPaperSizeNumber As Integer
		Dim fGap As Single
		Dim tmpPosition As System.Drawing.Point
		Dim IndexCount As Integer
		
		' With On Error Resume Next, a failing printer query skips just that statement, so the
		' label and option updates that follow still run.
		On Error Resume Next
		
		tmpPrinterDeviceName = emPrinterDeviceName
		tmpPortName = cPrinterSetting.GetPrinterPortName(tmpPrinterDeviceName)
		
        ' Walks only the tabs marked in m_GroupTabOutPut. A tab that passes lets the loop
        ' continue, and later tabs overwrite the same labels. The first tab that fails stops the
        ' loop, so its disabled state is what remains.
        For IndexCount = 0 To (cAlbumMultiShow.m_AlbumTabNum - 1)

            If m_GroupTabOutPut(IndexCount) = True Then
                tmpPaperSizeNumber = GettempAlbumFlagPaperSize(IndexCount)

                ' Flag 0 is the A4 album size. Folded printing places two A4 pages on an A3 sheet,
                ' so the printer must handle A3.
                If tmpPaperSizeNumber = 0 Then
                    If IsPrinterForA3(tmpPrinterDeviceName, tmpPortName) Then
                        lblForA3.Text = "A3対応　○"
                        OptPrint(2).Enabled = True
                        Label1.Enabled = True
                        Label1.Text = getstrFolderPaperSizeEx(tmpPaperSizeNumber)
                    Else
                        lblForA3.Text = "A3対応　×"
                        ' A checked option that is about to be disabled would otherwise stay
                        ' selected, so the selection falls back to option 0 (single printing)
                        ' first.
                        If OptPrint(2).Checked = True Then OptPrint(0).Checked = True

                        OptPrint(2).Enabled = False
                        Label1.Enabled = False
                        Label1.Text = getstrFolderPaperSizeEx(tmpPaperSizeNumber)
                        ' One tab that cannot be printed folded is enough to disable folded
                        ' printing for the whole job, so no later tab may re-enable it.
                        Exit For
                    End If
                ElseIf tmpPaperSizeNumber = 3 Then
                    If IsPrinterForB4(tmpPrinterDeviceName, tmpPortName) Then
                        lblForA3.Text = "B4対応　○"
                        OptPrint(2).Enabled = True
                        Label1.Enabled = True
                        Label1.Text = getstrFolderPaperSizeEx(tmpPaperSizeNumber)
                    Else
                        lblForA3.Text = "B4対応　×"
                        If OptPrint(2).Checked = True Then OptPrint(0).Checked = True
                        OptPrint(2).Enabled = False
                        Label1.Enabled = False
                        Label1.Text = getstrFolderPaperSizeEx(tmpPaperSizeNumber)
                        Exit For
                    End If
                Else
                    ' Album sizes other than A4 and B5 have no folded form (see CanPageFolder), so
                    ' the capability label is cleared and folded printing is turned off.
                    lblForA3.Text = String.Empty
                    If OptPrint(2).Checked = True Then OptPrint(0).Checked = True
                    OptPrint(2).Enabled = False
                    Exit For
                End If
            End If
        Next

		' Duplex support enables option 1 (spread printing) with a circle mark.
		If cPrinterSetting.IsPrinterForDuplex((tmpPrinterDeviceName), tmpPortName) Then
			lblForDuplex.Text = "両面印刷　○"
			OptPrint(1).Enabled = True
		Else
			' A PDF virtual printer keeps duplex selectable but shows a dash mark, because it
			' reports no duplex capability. Any other printer without duplex loses the option,
			' with a cross mark.
			If IsPDFVirtualPrinter((tmpPrinterDeviceName)) Then
				lblForDuplex.Text = "両面印刷　ー"
				OptPrint(1).Enabled = True
			Else
				lblForDuplex.Text = "両面印刷　×"
				If OptPrint(1).Checked = True Then OptPrint(0).Checked = True
				OptPrint(1).Enabled = False
			End If
		End If
		
		OptPrint(0).Refresh()
		OptPrint(1).Refresh()
		OptPrint(2).Refresh()
		
		'カラーモードの対応チェック

        If cPrinterSetting.IsPrinterForColor(tmpPrinterDeviceName, tmpPortName) Then
            ' A colour-capable printer offers both modes; otherwise only mono is listed and the
            ' mode is forced to mono.
            With ComboColorMode
                .Items.Clear()
                .Items.Add("カラー")
                .Items.Add("モノクロ")
            End With
            ' OldPrinterDeviceName is set when the form loads and before the printer dialog opens.
            ' The mode is reset to colour only when the printer actually changed, so a mono choice
            ' survives re-running this routine for the same printer.
            If OldPrinterDeviceName <> emPrinterDeviceName Then
                emPrintSet.emColorMode = XLSX_COLORMODE.XLSX_COLORMODE_COLOR '2  'color
            End If
        Else
            With ComboColorMode
                .Items.Clear()
                .Items.Add("モノクロ")
            End With
            emPrintSet.emColorMode = XLSX_COLORMODE.XLSX_COLORMODE_MONO ' 1 'mono
        End If

        'モノクロ・カラーのイメージの位置を補正

		fGap = GetDPIAdjustRatio
		
		If emPrintSet.emColorMode = XLSX_COLORMODE.XLSX_COLORMODE_COLOR Then 'color
			ComboColorMode.Text = "カラー"
			
			' Puts the icon just right of the combo, scaled by the DPI ratio. Example: Left 100,
			' Width 120 and fGap 1.25 give x = CInt(223.75) = 224 and y = CInt(88.75) = 89.
			tmpPosition = New System.Drawing.Point(CInt(ComboColorMode.Left + ComboColorMode.Width + 3 * fGap), CInt(71 * fGap))
			ImageColor.Location = tmpPosition
			ImageColor.Visible = True
			ImageMonocrome.Visible = False
			
			FlagImageColor = True
		Else
			ComboColorMode.Text = "モノクロ"
			tmpPosition = New System.Drawing.Point(CInt(ComboColorMode.Left + ComboColorMode.Width + 3 * fGap), CInt(71 * fGap))
			ImageMonocrome.Location = tmpPosition
			ImageMonocrome.Visible = True
			ImageColor.Visible = False
			
			FlagImageColor = False
		End If
		
		' In manual-setting mode the colour combo is hidden by ControlsVisibleChange, so its icon
		' is hidden too.
		If emFlagPrinterManualSetting Then
			ImageColor.Visible = False
			ImageMonocrome.Visible = False
		End If
		
		ComboColorMode.Refresh()
		ImageMonocrome.Refresh()
		ImageColor.Refresh()
		
		' Runs last because it reads lngResMode and OptPrint(2).Checked, which may have changed
		' above.
		ComboPrintQualitySetting()
		
	End Sub
	
	''' <summary>
	''' Notice text for Label4. The auto notice says paper selection and duplex are set by the
	''' software. The manual notice tells the user to change printer settings on the next screen.
	''' The PDF notice points to Help 2 when pages after the first print wrongly in PDF output.
	''' </summary>
	Private Const strAutoNotice As String = "【注意】" & vbCrLf & "プリンタの用紙選択および両面印刷設定は、ソフトウェア側で" & vbCrLf & "自動的に設定されます。"
	Private Const strManualNotice As String = "【注意】" & vbCrLf & "プリンタの設定(変更)は、この後表示される画面内の「プリンター設定」" & vbCrLf & "もしくは「詳細設定」にて行ってください。"
	Private Const strPDFNotice As String = "【注意】" & vbCrLf & "PDF印刷時、2ページ目以降が正常に印刷されないなどの" & vbCrLf & "症状が出た場合は、右の「ヘルプ2」の内容に従い、設定を" & vbCrLf & "調整して下さい。"
	
	''' <summary>
	''' Sets emPrintSet.emPaperSize from the album size and the fold option. Then, for a PDF printer
	''' with no m_PaperPrinterName, it compares the printer's default quality with the A4 or A3
	''' threshold and shows btnHelp2 and the PDF notice when the default is higher.
	''' </summary>
	Private Sub ShowAdobePDFNotice()
		
		' Unfolded, flags 0 to 4 map to A4, A3, B4, B5 and user-defined. Folded, only flags 0 and
		' 3 map, to A3 and B4 (the sheet, not the page). Any other flag leaves emPaperSize as it
		' was.
		If OptPrint(2).Checked = False Then
			'袋とじ印刷でない場合
			If m_FlagPaperSize = 0 Then
				emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4
			ElseIf m_FlagPaperSize = 1 Then 
				emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3
			ElseIf m_FlagPaperSize = 2 Then 
				emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4
			ElseIf m_FlagPaperSize = 3 Then 
				emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5
			ElseIf m_FlagPaperSize = 4 Then 
				emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_USER_DEFINED
			End If
		Else
			'袋とじ印刷の場合
			If m_FlagPaperSize = 0 Then
				emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3
			ElseIf m_FlagPaperSize = 3 Then 
				emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4
			End If
		End If
		
		' Sets the thresholds PrintQualityA4DPI and PrintQualityA3DPI that are compared below.
		Call cPrinterSetting.SetAdobePDFPrintQualityConst()
		
		If IsAdobePDFPrinter(emPrinterDeviceName) Then
			If m_PaperPrinterName = String.Empty Then
				Dim AdobeCurrentSetting As Integer = cPrinterSetting.GetDefaultPrintQuality(Me.Handle.ToInt32(), emPrinterDeviceName)
				If (emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or _
					emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5) Then
					' A4 and B5 share one threshold, and A3 and B4 another; a user-defined size is
					' never compared.
					If AdobeCurrentSetting > PrintQualityA4DPI Then
						btnHelp2.Visible = True
						btnHelp2.Refresh()
						Label4.Text = strPDFNotice
					End If
				Else
					If (emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3 Or _
						emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4) Then
						If AdobeCurrentSetting > PrintQualityA3DPI Then
							btnHelp2.Visible = True
							btnHelp2.Refresh()
							Label4.Text = strPDFNotice
						End If
					End If
				End If
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Fills ComboPrintQuality in one of three forms: named quality levels when the printer's
	''' default quality is negative, a disabled dashed placeholder for PDF-type devices or when no
	''' positive quality comes back, or a "&lt;n&gt;dpi" list built from lngResMode.
	''' emPrintSet.emPaperSize is set first because GetPrintQuality reads emPrintSet.
	''' </summary>
	Private Sub ComboPrintQualitySetting()
		Dim tmpPrintQuality As Integer
		Dim PrtQualitySelectIndex As Integer
		Dim lngCount As Integer
		
		' A negative default quality means the driver reports named levels instead of a DPI value
		' (the branch labelled XP Mode).
		If cPrinterSetting.GetDefaultPrintQuality(Me.Handle.ToInt32(), emPrinterDeviceName) < 0 Then
			'XP Mode
			If OptPrint(2).Checked = False Then
				'袋とじ印刷でない場合
				If m_FlagPaperSize = 0 Then
					emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4
				ElseIf m_FlagPaperSize = 1 Then 
					emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3
				ElseIf m_FlagPaperSize = 2 Then 
					emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4
				ElseIf m_FlagPaperSize = 3 Then 
					emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5
				ElseIf m_FlagPaperSize = 4 Then 
					emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_USER_DEFINED
				End If
			Else
				'袋とじ印刷の場合
				If m_FlagPaperSize = 0 Then
					emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3
				ElseIf m_FlagPaperSize = 3 Then 
					emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4
				End If
			End If
			
			' The quality returned for this paper size becomes the starting selection.
			tmpPrintQuality = cPrinterSetting.GetPrintQuality(Me.Handle.ToInt32(), emPrinterDeviceName, emPrintSet)
			
			'プリント品質選択コンボボックス初期化
			emPrintSet.emPrinterQuality = tmpPrintQuality
			With ComboPrintQuality
				.Items.Clear()
				.Items.Add("きれい")
				.Items.Add("標準")
				.Items.Add("低品位")
				.Items.Add("簡易印刷")
			End With
			
			'プリント品質コンボボックスに設定値を反映
			Label6.Enabled = True
			ComboPrintQuality.Enabled = True
			
			' Levels -4 to -1 map, in order, to the four combo entries, from finest down to draft.
			' PrinterSetting reverses this mapping by matching the combo text.
			Select Case emPrintSet.emPrinterQuality
				Case -4
					ComboPrintQuality.Text = "きれい"
				Case -3
					ComboPrintQuality.Text = "標準"
				Case -2
					ComboPrintQuality.Text = "低品位"
				Case -1
					ComboPrintQuality.Text = "簡易印刷"
				' An unknown value shows the first entry and is stored as -4, so emPrinterQuality
				' always holds one of the four levels.
				Case Else
					ComboPrintQuality.Text = "きれい"
                    emPrintSet.emPrinterQuality = -4
			End Select
			
			ComboPrintQuality.Refresh()
			
		Else
			
			' PDF-type devices get a disabled placeholder; PrinterSetting then ignores the combo
			' text for them.
			If IsAdobePDF_Or_Docuworks(emPrinterDeviceName) Then
				With ComboPrintQuality
					.Items.Clear()
					.Items.Add(Space(5) & "-----")
				End With
				Label6.Enabled = False
				ComboPrintQuality.Text = Space(5) & "-----"
				ComboPrintQuality.Enabled = False
				
			Else
				Label6.Enabled = True
				ComboPrintQuality.Enabled = True
				If OptPrint(2).Checked = False Then
					'袋とじ印刷でない場合
					If m_FlagPaperSize = 0 Then
						emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4
					ElseIf m_FlagPaperSize = 1 Then 
						emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3
					ElseIf m_FlagPaperSize = 2 Then 
						emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4
					ElseIf m_FlagPaperSize = 3 Then 
						emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5
					ElseIf m_FlagPaperSize = 4 Then 
						emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_USER_DEFINED
					End If
				Else
					'袋とじ印刷の場合
					If m_FlagPaperSize = 0 Then
						emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3
					ElseIf m_FlagPaperSize = 3 Then 
						emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4
					End If
				End If
				
				tmpPrintQuality = cPrinterSetting.GetPrintQuality(Me.Handle.ToInt32(), emPrinterDeviceName, emPrintSet)
				
				' Zero or a negative value here gives the disabled placeholder below instead of a
				' DPI list.
				If tmpPrintQuality > 0 Then
					
					' The driver's value may not appear in lngResMode, so it is snapped to a
					' listed value first. That guarantees the search below finds a match, and its
					' index is then selected.
					tmpPrintQuality = CheckPrintQuality(tmpPrintQuality)
					For lngCount = 0 To cDrawPicture.GetUbound(lngResMode, 0)
						If tmpPrintQuality = lngResMode(lngCount) Then
							PrtQualitySelectIndex = lngCount
							Exit For
						End If
					Next 
					With ComboPrintQuality
						.Items.Clear()
						' Each entry shows as the number followed by "dpi", for example "600dpi".
						' PrinterSetting reads the number back with Val.
						For lngCount = 0 To cDrawPicture.GetUbound(lngResMode, 0)
							.Items.Add(CStr(lngResMode(lngCount)) & "dpi")
						Next 
						
						.SelectedIndex = PrtQualitySelectIndex
						.Refresh()
					End With
					
				Else
					With ComboPrintQuality
						.Items.Clear()
						.Items.Add(Space(5) & "-----")
					End With
					Label6.Enabled = False
					ComboPrintQuality.Text = Space(5) & "-----"
					ComboPrintQuality.Enabled = False
					
				End If
			End If
		End If
	End Sub
	
	''' <summary>
	''' Same flow as PrinterAttribute for "all print methods valid" mode. An A3 or B4 gap shows a
	''' dash mark and disables folded printing without moving the current selection. Duplex (option
	''' 1) is enabled even when the printer reports no duplex support.
	''' </summary>
	Private Sub DoValid()
		Dim tmpPrinterDeviceName As String
		Dim tmpPortName As String
		Dim tmpPaperSizeNumber As Integer
		Dim fGap As Single
		Dim tmpPosition As System.Drawing.Point
		Dim IndexCount As Integer
		
		On Error Resume Next
		
        ' そしてアルバム送り方法（Ａ３印刷可能判定）

        tmpPrinterDeviceName = emPrinterDeviceName
        tmpPortName = cPrinterSetting.GetPrinterPortName(tmpPrinterDeviceName)
		
		'A3に印刷できるかどうか一旦判定
        For IndexCount = 0 To (cAlbumMultiShow.m_AlbumTabNum - 1)

            If m_GroupTabOutPut(IndexCount) = True Then
                tmpPaperSizeNumber = GettempAlbumFlagPaperSize(IndexCount)

                If tmpPaperSizeNumber = 0 Then
                    If IsPrinterForA3(tmpPrinterDeviceName, tmpPortName) Then
                        lblForA3.Text = "A3対応　○"
                        OptPrint(2).Enabled = True
                        Label1.Enabled = True
                        Label1.Text = getstrFolderPaperSizeEx(tmpPaperSizeNumber)
                    Else
                        ' Unlike PrinterAttribute, these branches leave OptPrint(2).Checked as it
                        ' is.
                        lblForA3.Text = "A3対応　ー"
                        OptPrint(2).Enabled = False
                        Label1.Enabled = False
                        Label1.Text = getstrFolderPaperSizeEx(tmpPaperSizeNumber)

                        Exit For
                    End If
                ElseIf tmpPaperSizeNumber = 3 Then
                    If IsPrinterForB4(tmpPrinterDeviceName, tmpPortName) Then
                        lblForA3.Text = "B4対応　○"
                        OptPrint(2).Enabled = True
                        Label1.Enabled = True
                        Label1.Text = getstrFolderPaperSizeEx(tmpPaperSizeNumber)
                    Else
                        lblForA3.Text = "B4対応　ー"
                        OptPrint(2).Enabled = False
                        Label1.Enabled = False
                        Label1.Text = getstrFolderPaperSizeEx(tmpPaperSizeNumber)
                        Exit For
                    End If
                Else
                    lblForA3.Text = String.Empty
                    If OptPrint(2).Checked = True Then OptPrint(0).Checked = True
                    OptPrint(2).Enabled = False
                    Exit For
                End If
            End If
        Next

        If cPrinterSetting.IsPrinterForDuplex((tmpPrinterDeviceName), tmpPortName) Then
            lblForDuplex.Text = "両面印刷　○"
            OptPrint(1).Enabled = True
        Else
            '両面印刷対応を論理的にナック
            lblForDuplex.Text = "両面印刷　ー"
            ' Without duplex support, the dash mark is shown and option 1 still stays enabled.
            OptPrint(1).Enabled = True
        End If

		OptPrint(0).Refresh()
		OptPrint(1).Refresh()
		OptPrint(2).Refresh()
		
		'カラーモードの対応チェック
        If cPrinterSetting.IsPrinterForColor((tmpPrinterDeviceName), tmpPortName) Then
            ' Colour handling, icon placement and the final ComboPrintQualitySetting call match
            ' PrinterAttribute line for line.
            With (ComboColorMode)
                .Items.Clear()
                .Items.Add("カラー")
                .Items.Add("モノクロ")
            End With
            If OldPrinterDeviceName <> emPrinterDeviceName Then
                emPrintSet.emColorMode = XLSX_COLORMODE.XLSX_COLORMODE_COLOR '2  'color
            End If
        Else
            With ComboColorMode
                .Items.Clear()
                .Items.Add("モノクロ")
            End With
            emPrintSet.emColorMode = XLSX_COLORMODE.XLSX_COLORMODE_MONO ' 1 'mono
        End If
		
		'モノクロ・カラーのイメージの位置を補正
		
		fGap = GetDPIAdjustRatio
		
		If emPrintSet.emColorMode = XLSX_COLORMODE.XLSX_COLORMODE_COLOR Then 'color
			ComboColorMode.Text = "カラー"
			
			tmpPosition = New System.Drawing.Point(CInt(ComboColorMode.Left + ComboColorMode.Width + 3 * fGap), CInt(71 * fGap))
			ImageColor.Location = tmpPosition
			ImageColor.Visible = True
			ImageMonocrome.Visible = False
			
			FlagImageColor = True
		Else
			ComboColorMode.Text = "モノクロ"
			tmpPosition = New System.Drawing.Point(CInt(ComboColorMode.Left + ComboColorMode.Width + 3 * fGap), CInt(71 * fGap))
			ImageMonocrome.Location = tmpPosition
			ImageMonocrome.Visible = True
			ImageColor.Visible = False
			
			FlagImageColor = False
		End If
		
		If emFlagPrinterManualSetting Then
			ImageColor.Visible = False
			ImageMonocrome.Visible = False
		End If
		
		ComboColorMode.Refresh()
		ImageMonocrome.Refresh()
		ImageColor.Refresh()
		
		ComboPrintQualitySetting()
		
	End Sub
	
	''' <summary>
	''' Switches between the two capability routines and records the choice in
	''' emFlagAllPrintMethodsValid. RefreshPrinterStatusArray stores it per printer on OK.
	''' </summary>
	Private Sub chkAllPrintMethodsValid_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAllPrintMethodsValid.CheckedChanged
        
        ' FlagCheck is True while Load or btnSetPrinter_Click set this checkbox from stored state,
        ' so programmatic changes do not re-run the capability checks.
        If FlagCheck Then Exit Sub
		
		If chkAllPrintMethodsValid.CheckState Then
			
			emFlagAllPrintMethodsValid = True
			DoValid()
		Else
			emFlagAllPrintMethodsValid = False
			PrinterAttribute()
		End If
		
		
	End Sub
	
	''' <summary>
	''' Manual mode hides the automatic capability and mode controls and swaps the notice. The flag
	''' is stored per printer on OK and used by PrinterSetting.
	''' </summary>
	Private Sub chkPrinterManualSetting_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkPrinterManualSetting.CheckedChanged
        If FlagCheck Then Exit Sub	
		
		If chkPrinterManualSetting.CheckState Then
			emFlagPrinterManualSetting = True

			Call ControlsVisibleChange(False)
		Else
			emFlagPrinterManualSetting = False

			Call ControlsVisibleChange(True)
		End If
		
	End Sub
	
	''' <summary>
	''' Shows or hides the capability labels and both combos together. When showing, it restores
	''' only the icon FlagImageColor names, so exactly one of colour or mono is visible. Label4 gets
	''' the matching notice.
	''' </summary>
	Private Sub ControlsVisibleChange(ByRef blnWk As Boolean)
        
		lblForA3.Visible = blnWk
		lblForDuplex.Visible = blnWk
		Label6.Visible = blnWk
		ComboPrintQuality.Visible = blnWk
		ComboPrintQuality.Refresh()
		
		Label7.Visible = blnWk
		ComboColorMode.Visible = blnWk
		ComboColorMode.Refresh()
		
		If blnWk Then
			If FlagImageColor Then
				ImageColor.Visible = True
			Else
				ImageMonocrome.Visible = True
			End If

			Label4.Text = strAutoNotice
		Else
			ImageColor.Visible = False
			ImageMonocrome.Visible = False

			Label4.Text = strManualNotice
		End If
	End Sub
	
	''' <summary>
	''' m_ReturnDialog is the result the caller reads; DoOpacity is called before closing, as in the
	''' OK path.
	''' </summary>
	Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
		
		m_ReturnDialog = DialogResult.Cancel
		cAlbum1.DoOpacity(Me)
		Me.Close()
		
	End Sub
	
	''' <summary>
	''' Builds emPrintSet from the form state: paper size, duplex, orientation, quality, colour,
	''' copies and collation. It reads m_PrintLayoutType, so btnOK_Click must set the layout before
	''' calling it. On Error Resume Next lets it carry on past a failing call.
	''' </summary>
	Private Sub PrinterSetting()

		On Error Resume Next

        ' The shared class is pointed at the chosen printer before any of its queries below run.
        cPrinterSetting.PrinterDeviceName = emPrinterDeviceName

        'A4・A3ワード用紙を選択　
        If m_PrintLayoutType <> PrintType.PageFolderPrint Then
            ' Unfolded layouts use the album size; folded printing uses the larger sheet (A4 to
            ' A3, B5 to B4). Other flags leave the previous size in place.
            If m_FlagPaperSize = 0 Then
                emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4
            ElseIf m_FlagPaperSize = 1 Then
                emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3
            ElseIf m_FlagPaperSize = 2 Then
                emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4
            ElseIf m_FlagPaperSize = 3 Then
                emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5
            ElseIf m_FlagPaperSize = 4 Then
                emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_USER_DEFINED
            End If
        Else
            If m_FlagPaperSize = 0 Then
                emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3
            ElseIf m_FlagPaperSize = 3 Then
                emPrintSet.emPaperSize = XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4
            End If
        End If

		'デュプレックス設定
		If m_PrintLayoutType = PrintType.DoublePrint Then
			' Only spread printing turns duplex on; single and folded printing are simplex.
			emPrintSet.emDuplex = XLSX_DUPLEX.XLSX_DUPLEX_VERTICAL '2            'duplex
		Else
			emPrintSet.emDuplex = XLSX_DUPLEX.XLSX_DUPLEX_OFF '1             'simplex
		End If
		
		'排紙方向(orientation)の設定は、25.1によって縦で出力する
		If cPageAttribute.GetDefaultFlagTY() = 0 Then
			' Landscape is chosen when GetDefaultFlagTY returns 0; any other value stores
			' orientation 0.
			emPrintSet.emOrientation = XLSX_ORIENTATION.XLSX_ORIENTATION_LANDSCAPE '2
		Else 
			emPrintSet.emOrientation = 0
		End If

        '印刷品質の設定・取得
        Dim tmpQuality As Integer = cPrinterSetting.GetPrintQuality(Me.Handle.ToInt32(), emPrinterDeviceName, emPrintSet)

		
		' tmpQuality comes from the driver for the settings built so far. Its sign decides whether
		' the combo holds named levels or DPI values, matching the split in
		' ComboPrintQualitySetting.
		If emFlagPrinterManualSetting = False Then
			'プリンター設定を手動でおこなう。チェックがない
			
			If tmpQuality < 0 Then
				' Named levels map back from the combo text to -4 to -1. Text matching none of
				' them leaves emPrinterQuality unchanged.
				If ComboPrintQuality.Text = "きれい" Then
					emPrintSet.emPrinterQuality = -4
				ElseIf ComboPrintQuality.Text = "標準" Then 
					emPrintSet.emPrinterQuality = -3
				ElseIf ComboPrintQuality.Text = "低品位" Then 
					emPrintSet.emPrinterQuality = -2
				ElseIf ComboPrintQuality.Text = "簡易印刷" Then 
					emPrintSet.emPrinterQuality = -1
				End If
			ElseIf IsAdobePDF_Or_Docuworks(emPrinterDeviceName) Then 
				emPrintSet.emPrinterQuality = tmpQuality
			Else
				' Val reads the leading number of the combo text, so "600dpi" becomes 600.
				emPrintSet.emPrinterQuality = CInt(Val(ComboPrintQuality.Text))
			End If
			
			' Any combo text other than the colour entry, including an empty text, gives mono.
			If ComboColorMode.Text = "カラー" Then
				emPrintSet.emColorMode = XLSX_COLORMODE.XLSX_COLORMODE_COLOR '2 'color
			Else
				emPrintSet.emColorMode = XLSX_COLORMODE.XLSX_COLORMODE_MONO '1 'mono
			End If

		Else
			' In manual mode the combos are hidden, so the stored quality is used: a value of 0 or
			' below becomes -4, and a positive value is replaced by the driver or combo value.
			' Colour is forced on below.
			If emPrintSet.emPrinterQuality <= 0 Then
				emPrintSet.emPrinterQuality = -4
			Else
				If IsAdobePDF_Or_Docuworks(emPrinterDeviceName) Then
					emPrintSet.emPrinterQuality = tmpQuality
				Else
					emPrintSet.emPrinterQuality = CInt(Val(ComboPrintQuality.Text))
				End If
			End If
			emPrintSet.emColorMode = XLSX_COLORMODE.XLSX_COLORMODE_COLOR '2 'color
		End If

		' Hands the finished settings to cPrinterSetting for this printer before copies and
		' collation are added.
		Call cPrinterSetting.SetPrintQualityToArray(emPrinterDeviceName, emPrintSet)
		
		emPrintSet.emCopies = Convert.ToInt32(NumericCopies.Value)
		
		' CheckCollate is disabled for one copy or a PDF virtual printer (see SetPicCollate); in
		' that case the stored collate flag is kept.
		If CheckCollate.Enabled Then
			emPrintSet.emFlagCollate = CheckCollate.Checked
		End If
		
	End Sub
	
	Private Sub btnHelp1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnHelp1.Click
        frmPrintHelp.ShowDialog()
	
    End Sub

	''' <summary>
	''' Validates the page range, then commits every dialog choice to the shared state and
	''' configures the report printer. The order matters: the layout and flags are set, then
	''' PrinterSetting builds emPrintSet, then the per-printer flags are saved, and only then is
	''' cPrintSet handed to the report component.
	''' </summary>
	Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
		
		Dim blnWk As Boolean
		Dim tmpPageFrom As Decimal
		Dim tmpPageTo As Decimal

        Dim strMsg As String = "ページ指定が適切ではありません。"
        Dim strApd As String = "1から" & m_TotalpageNum.ToString & "までの数値を指定して下さい。"

		' With error resumption on, a failure in the printer calls below does not stop the dialog
		' from closing with OK.
		On Error Resume Next
		
		If OptAllPage.Checked Then
			m_PrintPageSelect = PageSelect.MM_AllPage
			
		ElseIf OptShownPage.Checked Then 
			m_PrintPageSelect = PageSelect.MM_ShownPage
		Else
			m_PrintPageSelect = PageSelect.MM_IndicatedPage
			
			' Focus ends on the To box, since it is selected last. Each failed check shows a
			' warning and leaves the dialog open.
			If UpDownPageFrom.Value > UpDownPageTo.Value Then
				UpDownPageFrom.Select()
				UpDownPageTo.Select()

                MessageBox.Show(strMsg, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				
				Exit Sub
			End If
			
			' Zero is rejected even though the spinners' Minimum is set in Load; both boxes are
			' checked separately.
			If UpDownPageFrom.Value = 0 Then
				UpDownPageFrom.Select()

                MessageBox.Show(strApd, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				
				Exit Sub
				
			End If
			
			If UpDownPageTo.Value = 0 Then
				UpDownPageTo.Select()

                MessageBox.Show(strApd, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				
				Exit Sub
				
			End If
			
			' The upper bound is the last displayed page number, m_TotalpageNum + m_PageStartNum -
			' 1. Example: 10 pages numbered from 3 allow values up to 12.
			If CDec(UpDownPageFrom.Value) > CDec(m_TotalpageNum + (m_PageStartNum - 1)) Then
				UpDownPageFrom.Select()

                MessageBox.Show(strApd, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				
				Exit Sub
			End If
			
			If CDec(UpDownPageTo.Value) > CDec(m_TotalpageNum + (m_PageStartNum - 1)) Then
				UpDownPageTo.Select()

                MessageBox.Show(strApd, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
				
				Exit Sub
			End If
			
			' Converts displayed numbers to page positions starting at 1. Example: with
			' m_PageStartNum 3, a display range of 5 to 8 becomes "3-6" in m_strPageRange. Load
			' reverses this when the dialog reopens.
			tmpPageFrom = UpDownPageFrom.Value - (m_PageStartNum - 1)
			tmpPageTo = UpDownPageTo.Value - (m_PageStartNum - 1)
			m_strPageRange = tmpPageFrom.ToString & "-" & tmpPageTo.ToString
			
		End If
		
        Call cAlbum1.DoOpacity(Me)

        m_ReturnDialog = DialogResult.OK
		
		' Folded printing is taken only while its option is enabled. If no branch matches,
		' m_PrintLayoutType keeps its previous value.
		If OptPrint(0).Checked Then
			m_PrintLayoutType = PrintType.SinglePrint '1
		ElseIf OptPrint(1).Checked Then 
			m_PrintLayoutType = PrintType.DoublePrint '2
		ElseIf OptPrint(2).Enabled And OptPrint(2).Checked Then 
			m_PrintLayoutType = PrintType.PageFolderPrint '3
		End If
		
        m_FlagShowCover = CheckShowCover.Checked
		
        m_FlagShowGroupTitle = CheckShowGroupTitle.Checked
		
		m_FlagTCAlternated = CheckTCAlternated.Checked
		
		m_FlagPrintTag = CheckPrintTag.Checked
		
		' PrinterSetting reads m_PrintLayoutType, so it must run after the layout choice above.
		Call PrinterSetting()
		
		m_FlagPrinterManualSetting = emFlagPrinterManualSetting
		m_FlagAllPrintMethodsValid = emFlagAllPrintMethodsValid
		
		' Saves this printer's manual and all-methods flags so that CheckPrinterStatus restores
		' them next time.
		Call RefreshPrinterStatusArray()
		
		cPrinterSetting.cPrintSet = emPrintSet

        ' Points the report component at the chosen printer and then copies colour, duplex and
        ' quality from cPrintSet onto it.
        With cPrinterSetting.PrintPreviewForm.XlsxReport1
            blnWk = .Option.SetPrinter(False, cPrinterSetting.PrinterDeviceName)

            ' When the printer is not a paper printer and a paper printer name is known, the
            ' component is switched to that printer and back again before the settings are
            ' applied.
            If cPrinterSetting.IsPaperPrinter(Me.Handle.ToInt32(), cPrinterSetting.PrinterDeviceName) = False Then
                If cPrinterSetting.m_PaperPrinterName <> String.Empty Then
                    blnWk = .Option.SetPrinter(False, cPrinterSetting.m_PaperPrinterName)
                    blnWk = .Option.SetPrinter(False, cPrinterSetting.PrinterDeviceName)
                End If
            End If

            .Printer.ColorMode = cPrinterSetting.cPrintSet.emColorMode
            .Printer.Duplex = cPrinterSetting.cPrintSet.emDuplex
            .Printer.PrintQuality = CType(cPrinterSetting.cPrintSet.emPrinterQuality, XLSX_PRINTQUALITY)
        End With

		' The group-title number flag is saved only while its checkbox is enabled; otherwise the
		' stored value stays.
		If CheckGroupTitleShowNum.Enabled Then
			m_FlagGroupTitleShowNum = CheckGroupTitleShowNum.Checked
		End If
		
		m_ProgressBarFrom = ProgressBarFrom.MM_PrintPreview
		
		Me.Close()
		
	End Sub
	
	''' <summary>
	''' Looks up emPrinterDeviceName in the parallel arrays PrtDeviceName, PrtStatusMethods and
	''' PrtStatusManual, which share an index, and loads its two flags. Without a match both flags
	''' become False.
	''' </summary>
	Private Sub CheckPrinterStatus()
		Dim Index As Integer
		
		For Index = 0 To cDrawPicture.GetUbound(cPrinterSetting.PrtDeviceName, 0)
			If emPrinterDeviceName = cPrinterSetting.PrtDeviceName(Index) Then
				emFlagAllPrintMethodsValid = cPrinterSetting.PrtStatusMethods(Index)
				emFlagPrinterManualSetting = cPrinterSetting.PrtStatusManual(Index)
				
				Exit Sub
				
			End If
		Next 
		
		'1件も登録されていない場合
		
		emFlagAllPrintMethodsValid = False
		emFlagPrinterManualSetting = False
		
	End Sub
	
	''' <summary>
	''' Writes the two flags back at the printer's index, or appends a new entry to all three
	''' parallel arrays so they stay the same length.
	''' </summary>
	Private Sub RefreshPrinterStatusArray()
		
		Dim Index As Integer
		Dim Index2 As Integer
		
		For Index = 0 To cDrawPicture.GetUbound(cPrinterSetting.PrtDeviceName, 0)
			If emPrinterDeviceName = cPrinterSetting.PrtDeviceName(Index) Then
				cPrinterSetting.PrtStatusMethods(Index) = emFlagAllPrintMethodsValid
				cPrinterSetting.PrtStatusManual(Index) = emFlagPrinterManualSetting
				
				Exit Sub
				
			End If
		Next 
		
		'設定なし ==> 追加
		Index2 = cDrawPicture.GetUbound(cPrinterSetting.PrtDeviceName, 0) + 1
		' Example: with two printers stored (upper bound 1), Index2 is 2 and each array grows to
		' three elements, keeping existing values.
		ReDim Preserve cPrinterSetting.PrtDeviceName(Index2)
		ReDim Preserve cPrinterSetting.PrtStatusMethods(Index2)
		ReDim Preserve cPrinterSetting.PrtStatusManual(Index2)
		cPrinterSetting.PrtDeviceName(Index2) = emPrinterDeviceName
		cPrinterSetting.PrtStatusMethods(Index2) = emFlagAllPrintMethodsValid
		cPrinterSetting.PrtStatusManual(Index2) = emFlagPrinterManualSetting
		
	End Sub
	
	''' <summary>
	''' Opens the printer selection dialog and, unless it was cancelled, reloads everything that
	''' depends on the printer: DPI list, stored flags, capability checks, visibility and the
	''' collate picture.
	''' </summary>
	Private Sub btnSetPrinter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSetPrinter.Click
        ' Saved before the dialog so PrinterAttribute and DoValid can tell whether the printer
        ' really changed and reset the colour mode.
        Me.OldPrinterDeviceName = emPrinterDeviceName
        frmPrinterSetUP.ShowDialog(Me)	
	
        If m_ReturnDialog = DialogResult.Cancel Then Exit Sub
        ' The setup dialog writes its result into the same shared m_ReturnDialog, so it is reset
        ' to Cancel; otherwise closing this form without OK would report OK.
        m_ReturnDialog = DialogResult.Cancel
        Application.DoEvents()

        Label3.Text = emPrinterDeviceName

        ' The DPI list is refreshed only for printers reporting a positive default quality;
        ' otherwise the previous list stays.
        If cPrinterSetting.GetDefaultPrintQuality(Me.Handle.ToInt32(), emPrinterDeviceName) > 0 Then
            GetPrinterDPI()
        End If

        Call CheckPrinterStatus()
		
		' FlagCheck stops the two checkbox handlers from running DoValid or PrinterAttribute while
		' the boxes are synced; the matching routine is run once below.
		FlagCheck = True
		chkPrinterManualSetting.Checked = emFlagPrinterManualSetting
		
		chkAllPrintMethodsValid.Checked = emFlagAllPrintMethodsValid
		
		FlagCheck = False
		
		If emFlagAllPrintMethodsValid Then
			Call DoValid()
		Else
			Call PrinterAttribute()
		End If
		
		If emFlagPrinterManualSetting Then
            Call ControlsVisibleChange(False)
		Else
            Call ControlsVisibleChange(True)
		End If

        ' The new printer may be a PDF virtual printer, which changes whether collation is
        ' offered.
        SetPicCollate()
		
	End Sub
	
	''' <summary>
	''' Applies a user colour choice to emPrintSet and swaps the icon, using the same placement as
	''' PrinterAttribute. FlagCombo stays True during Load, so list rebuilds there do not trigger
	''' it.
	''' </summary>
	Private Sub ComboColorMode_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ComboColorMode.SelectedIndexChanged
		Dim tmpPosition As System.Drawing.Point
		Dim fGap As Single
		
		If FlagCombo = True Then Exit Sub
		
		fGap = GetDPIAdjustRatio
		
		If ComboColorMode.Text = "カラー" Then
			tmpPosition = New System.Drawing.Point(CInt(ComboColorMode.Left + ComboColorMode.Width + 3 * fGap), CInt(71 * fGap))
			ImageColor.Location = tmpPosition
			ImageColor.Visible = True
			ImageMonocrome.Visible = False
			emPrintSet.emColorMode = XLSX_COLORMODE.XLSX_COLORMODE_COLOR 'color
			
			FlagImageColor = True
		ElseIf ComboColorMode.Text = "モノクロ" Then 
			tmpPosition = New System.Drawing.Point(CInt(ComboColorMode.Left + ComboColorMode.Width + 3 * fGap), CInt(71 * fGap))
			ImageMonocrome.Location = tmpPosition
			ImageMonocrome.Visible = True
			ImageColor.Visible = False
			emPrintSet.emColorMode = XLSX_COLORMODE.XLSX_COLORMODE_MONO 'mono
			
			FlagImageColor = False
		End If
		
		'ボタンにフォーカスをセット
		
		btnOK.Focus()
		
	End Sub
	
	''' <summary>
	''' Takes focus away from the combo after a choice; the value itself is read only on OK.
	''' </summary>
	Private Sub ComboPrintQuality_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ComboPrintQuality.SelectedIndexChanged
		
		If FlagCombo = True Then Exit Sub
		
		'ボタンにフォーカスをセット
		btnOK.Focus()
		
	End Sub

    ''' <summary>
    ''' Undoes the AddHandler calls made in ControlSetting, skipping slots that were never filled.
    ''' </summary>
    Private Sub ControlHandlerDispose()
        Dim Index As Integer

        For Index = 0 To OptPrint.Length - 1
            If OptPrint(Index) Is Nothing = False Then
                RemoveHandler OptPrint(Index).CheckedChanged, AddressOf OptPrint_CheckedChanged
            End If
        Next
    End Sub

    ''' <summary>
    ''' Releases the handlers and the five layout preview images created in MakeImageTypes.
    ''' </summary>
    Private Sub frmPrintSetting_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ControlHandlerDispose()
        DisposeImageTypes()
    End Sub

    Private Sub frmPrintSetting_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Call cAlbum1.DoOpacity(Me)
    End Sub

	Private Sub frmPrintSetting_MouseCaptureChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseCaptureChanged
	End Sub
	
	''' <summary>
	''' False until the form is first shown; several CheckedChanged and ValueChanged handlers exit
	''' while it is False so that Load's own assignments do not trigger them.
	''' </summary>
	Private FlagFormShown As Boolean
	'*** Form Shown ***
	Private Sub frmPrintSetting_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
		
		' Copies and collation are loaded here, after FlagFormShown is set, so
		' NumericCopies_ValueChanged can correct a value of 0 or below to 1.
		Me.Refresh()
		btnOK.Focus()
		
		FlagFormShown = True

        NumericCopies.Value = CDec(emPrintSet.emCopies)
        CheckCollate.Checked = emPrintSet.emFlagCollate
		SetPicCollate()
		
	End Sub
	
	''' <summary>
	''' Puts the three designer radio buttons into OptPrint and stores each index in Tag.
	''' OptPrint_CheckedChanged reads that Tag, and PrinterAttribute and DoValid address the options
	''' by index: 0 single, 1 spread, 2 folded.
	''' </summary>
	Private Sub ControlSetting()
		
		OptPrint(0) = CType(OptPrint0, RadioButton)
		OptPrint(1) = CType(OptPrint1, RadioButton)
		OptPrint(2) = CType(OptPrint2, RadioButton)
		
		Dim Index As Integer
		
		For Index = 0 To OptPrint.Length - 1
			OptPrint(Index).Tag = Index
			AddHandler OptPrint(Index).CheckedChanged, AddressOf OptPrint_CheckedChanged
		Next 
		
	End Sub
	
	''' <summary>
	''' Printer name when the form loaded or before the last printer dialog; compared with
	''' emPrinterDeviceName to detect a change.
	''' </summary>
	Private OldPrinterDeviceName As String
	''' <summary>
	''' True while code sets the checkboxes or radio buttons, so their handlers skip reprocessing.
	''' </summary>
	Private FlagCheck As Boolean
	''' <summary>
	''' Records which colour icon should be visible, so ControlsVisibleChange can restore the right
	''' one.
	''' </summary>
	Private FlagImageColor As Boolean
	''' <summary>
	''' True during Load, so combo selection handlers do nothing.
	''' </summary>
	Private FlagCombo As Boolean
	''' <summary>
	''' The printer being configured in this dialog; it is copied to
	''' cPrinterSetting.PrinterDeviceName only in PrinterSetting.
	''' </summary>
	Public emPrinterDeviceName As String
	''' <summary>
	''' Working copies of the per-printer flags, loaded by CheckPrinterStatus and saved by
	''' RefreshPrinterStatusArray.
	''' </summary>
	Private emFlagAllPrintMethodsValid As Boolean
	Private emFlagPrinterManualSetting As Boolean
	''' <summary>
	''' Working settings taken from cPrinterSetting.cPrintSet in Load and assigned back on OK.
	''' </summary>
	Private emPrintSet As cPrinterSetting.PrinterSet
	''' <summary>
	''' Resolutions from GetPrinterDPI that feed the DPI quality list.
	''' </summary>
	Private lngResMode() As Integer
	''' <summary>
	''' Upper bound 2 gives three slots, one per layout option.
	''' </summary>
	Private OptPrint(2) As System.Windows.Forms.RadioButton
	
	''' <summary>
	''' Upper bound 4 gives five preview boxes, indexed by EnumImageType.
	''' </summary>
	Private ImageTypes(4) As System.Windows.Forms.PictureBox
	
	''' <summary>
	''' Index order into ImageTypes: single, spread with alternating or fixed comment side, and
	''' folded with alternating or fixed comment side.
	''' </summary>
	Private Enum EnumImageType
		MM_Single
		MM_DoubleAlternated
		MM_DoubleNonAlternated
		MM_FolderAlternated
		MM_FolderNonAlternated
	End Enum
	
	''' <summary>
	''' Paper-size caption for the album size; flag 4 shows the user paper name, and unknown flags
	''' give an empty string.
	''' </summary>
	Private Function GetstrPaperSize() As String
		Select Case m_FlagPaperSize
			Case 0
				GetstrPaperSize = "【用紙サイズ：A4】"
			Case 1
				GetstrPaperSize = "【用紙サイズ：A3】"
			Case 2
				GetstrPaperSize = "【用紙サイズ：B4】"
			Case 3
				GetstrPaperSize = "【用紙サイズ：B5】"
			Case 4
				GetstrPaperSize = "【用紙サイズ：" & m_UserPaperName & "】"
			Case Else
				GetstrPaperSize = String.Empty
		End Select
	End Function
	
	''' <summary>
	''' Same mapping as GetstrPaperSize, with an album-size caption used in the window title.
	''' </summary>
	Private Function GetstrAlbumSize() As String
		Select Case m_FlagPaperSize
			Case 0
				GetstrAlbumSize = "【アルバムサイズ：A4】"
			Case 1
				GetstrAlbumSize = "【アルバムサイズ：A3】"
			Case 2
				GetstrAlbumSize = "【アルバムサイズ：B4】"
			Case 3
				GetstrAlbumSize = "【アルバムサイズ：B5】"
			Case 4
				GetstrAlbumSize = "【アルバムサイズ：" & m_UserPaperName & "】"
			Case Else
				GetstrAlbumSize = String.Empty
		End Select
	End Function
	
	''' <summary>
	''' Fold description: A4 pages on A3 for flag 0 and B5 pages on B4 for flag 3; any other flag
	''' gives an empty string.
	''' </summary>
	Private Function getstrFolderPaperSizeEx(ByVal tmpFlagPaperSize As Integer) As String
		Select Case tmpFlagPaperSize
			Case 0
                getstrFolderPaperSizeEx = "(A4ページをA3用紙の左右/上下に配置して印刷"
			Case 3
                getstrFolderPaperSizeEx = "(B5ページをB4用紙の左右/上下に配置して印刷"
			Case Else
				getstrFolderPaperSizeEx = String.Empty
		End Select
	End Function
	
	''' <summary>
	''' Multi-group albums allow only whole-album printing, so the page options are disabled, "all"
	''' is forced and both spinners reset to their minimum. Otherwise the range controls follow the
	''' "selected pages" option.
	''' </summary>
	Private Sub SetOptPageByMultiGroup()

        '複数グループのアルバムではページ単位の印刷は不可にする
        If cPageAttribute.IsMultiGroup() Then
            OptAllPage.Enabled = False
            OptShownPage.Enabled = False
            OptSelectedPage.Enabled = False
            OptAllPage.Checked = True

            UpDownPageFrom.Enabled = False
            UpDownPageTo.Enabled = False
            Label5.Enabled = False
            Label8.Enabled = False
            UpDownPageFrom.Value = UpDownPageFrom.Minimum
            UpDownPageTo.Value = UpDownPageTo.Minimum

        Else
            OptAllPage.Enabled = True
            OptShownPage.Enabled = True
            OptSelectedPage.Enabled = True
            UpDownPageFrom.Enabled = OptSelectedPage.Checked
            UpDownPageTo.Enabled = OptSelectedPage.Checked
            Label5.Enabled = OptSelectedPage.Checked
            Label8.Enabled = OptSelectedPage.Checked
        End If
    End Sub
	
	''' <summary>
	''' Folded printing needs every tab marked for output to be A4 (0) or B5 (3). If no tab is
	''' marked, the loop finds nothing and the result is True.
	''' </summary>
	Private Function CanPageFolder() As Boolean
        
		'A4でもB5でもない場合は不可
		Dim Index As Integer
		Dim lngTempFlagPaperSize As Integer
		
        For Index = 0 To cAlbumMultiShow.m_AlbumTabNum - 1

            If m_GroupTabOutPut(Index) = True Then
                lngTempFlagPaperSize = GettempAlbumFlagPaperSize(Index)
                If lngTempFlagPaperSize <> 0 And lngTempFlagPaperSize <> 3 Then
                    Return False
                End If
            End If
        Next

        Return True
		
	End Function
	
	''' <summary>
	''' Creates the five preview boxes inside Frame2, disposing any earlier ones, and assigns each
	''' its resource image by EnumImageType index.
	''' </summary>
	Private Sub MakeImageTypes()
		Dim Index As Integer
		
		For Index = 0 To cDrawPicture.GetUbound(ImageTypes, 0)
			
			If ImageTypes(Index) Is Nothing = False Then
				ImageTypes(Index).Dispose()
				ImageTypes(Index) = Nothing
			End If
			
			ImageTypes(Index) = New System.Windows.Forms.PictureBox
			ImageTypes(Index).Parent = CType(Frame2, System.Windows.Forms.Control)
			
			' AutoSize makes each box take its image's size, which SetImageTypes uses to centre
			' it.
			ImageTypes(Index).SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Next 
		
        ImageTypes(EnumImageType.MM_Single).Image = My.Resources.通常印刷
        ImageTypes(EnumImageType.MM_DoubleAlternated).Image = My.Resources.見開き印刷_コメント欄左右交互表示
        ImageTypes(EnumImageType.MM_DoubleNonAlternated).Image = My.Resources.見開き印刷_コメント欄位置固定表示
        ImageTypes(EnumImageType.MM_FolderAlternated).Image = My.Resources.袋とじ印刷_コメント位置左右交互表示
        ImageTypes(EnumImageType.MM_FolderNonAlternated).Image = My.Resources.袋とじ印刷_コメント欄位置固定表示
		
	End Sub
	
	''' <summary>
	''' Disposes both the image and the box for each slot and clears the slot, so SetImageTypes
	''' exits early on a closed form.
	''' </summary>
	Private Sub DisposeImageTypes()
		
		Dim Index As Integer
		
		For Index = 0 To cDrawPicture.GetUbound(ImageTypes, 0)
			If ImageTypes(Index) Is Nothing = False Then
				If ImageTypes(Index).Image Is Nothing = False Then
					ImageTypes(Index).Image.Dispose()
					ImageTypes(Index).Image = CType(Nothing, System.Drawing.Image)
				End If
				ImageTypes(Index).Dispose()
				ImageTypes(Index) = Nothing
			End If
		Next 
		
	End Sub
	
	''' <summary>
	''' Shows the one preview matching the layout option and the alternating-comment checkbox and
	''' hides the other four. Alternating comments make sense only for two-page layouts, so the
	''' checkbox is disabled for single printing.
	''' </summary>
	Private Sub SetImageTypes()
		
		Dim Index As Integer
		Dim InstancePicture As System.Windows.Forms.PictureBox
		
		' CheckTCAlternated_CheckedChanged can fire in Load before ControlSetting fills OptPrint,
		' so the routine exits until then.
		If OptPrint(0) Is Nothing Then Exit Sub
		
		'アイコンボタンを非表示へ。
		For Index = 0 To cDrawPicture.GetUbound(ImageTypes, 0)
			' A slot that is Nothing means the previews are not built yet or have been disposed.
			If ImageTypes(Index) Is Nothing Then Exit Sub
			ImageTypes(Index).Visible = False
		Next 
		
		InstancePicture = Nothing
		
		If OptPrint(0).Checked Then
			InstancePicture = ImageTypes(0)
			
			CheckTCAlternated.Enabled = False
		ElseIf OptPrint(1).Checked Then 
			If CheckTCAlternated.Checked Then
				InstancePicture = ImageTypes(EnumImageType.MM_DoubleAlternated)
			Else
				InstancePicture = ImageTypes(EnumImageType.MM_DoubleNonAlternated)
			End If
			
			CheckTCAlternated.Enabled = True
		Else
			If CheckTCAlternated.Checked Then
				InstancePicture = ImageTypes(EnumImageType.MM_FolderAlternated)
			Else
				InstancePicture = ImageTypes(EnumImageType.MM_FolderNonAlternated)
			End If
			
			CheckTCAlternated.Enabled = True
		End If

        ' Centres the preview in Frame2, 4 pixels lower. Example: a 300×200 frame and a 120×80
        ' image give (90, 64).
        InstancePicture.Location = New System.Drawing.Point(CInt((Frame2.Width - InstancePicture.Width) / 2), CInt((Frame2.Height - InstancePicture.Height) / 2 + 4))
		InstancePicture.Visible = True
		InstancePicture.Refresh()
		
	End Sub
	
	''' <summary>
	''' Initialises the dialog from shared state in a fixed order. Controls and previews are built
	''' first; the flags are raised; the layout option, printer DPI and per-printer flags are
	''' loaded; the capability routine runs; FlagCombo and FlagCheck are cleared; and finally the
	''' page-range controls are set up.
	''' </summary>
	Private Sub frmPrintSetting_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Dim tmpstrPaperSize As String
		
        tmpstrPaperSize = String.Empty
		
		Me.Opacity = 100
		
        ' Setting this checkbox fires its handler here; SetImageTypes returns at once because
        ' OptPrint is not filled yet.
        CheckTCAlternated.Checked = cPublicVar.m_FlagTCAlternated
		
		Call MakeImageTypes()
		
		If cPrinterSetting.m_FlagPrintFolderSelect Then
            CheckShowGroupTitle.Enabled = True
        End If
		
		FlagFormShown = False
		
		'   ｺﾝﾄﾛｰﾙをセット
		
		ControlSetting()
		
		' Both guards stay up until the printer state is applied, so the radio buttons, checkboxes
		' and combos set below do not re-enter the capability logic.
		FlagCombo = True
		FlagCheck = True
		
		emPrintSet = cPrinterSetting.cPrintSet
		
        ImageColor.Image = My.Resources.color2
        ImageMonocrome.Image = My.Resources.mono2
		
		tmpstrPaperSize = GetstrPaperSize
		
		' Folded printing is restored only for A4 or B5 albums, and the caption then shows the
		' sheet size. Any other size falls back to single printing and updates the shared layout
		' type.
		Select Case cPrinterSetting.m_PrintLayoutType
            Case cPrinterSetting.PrintType.SinglePrint
				OptPrint(0).Checked = True

            Case cPrinterSetting.PrintType.DoublePrint
				OptPrint(1).Checked = True

            Case cPrinterSetting.PrintType.PageFolderPrint
                If m_FlagPaperSize = 0 Or m_FlagPaperSize = 3 Then
                    OptPrint(2).Checked = True
                    If m_FlagPaperSize = 0 Then
                        tmpstrPaperSize = "【用紙サイズ：A3】"
                    ElseIf m_FlagPaperSize = 3 Then
                        tmpstrPaperSize = "【用紙サイズ：B4】"
                    End If
                Else
                    m_PrintLayoutType = PrintType.SinglePrint
                    OptPrint(0).Checked = True
                End If
		End Select

		Call SetImageTypes()
		
		LabelPaper.Text = tmpstrPaperSize
		
        Me.Text = "印刷基本設定" & Space(2) & GetstrAlbumSize()
		
        ' If any output tab has a size that cannot be folded, folded printing is disabled, and a
        ' folded selection restored above is moved to single printing.
        If CanPageFolder() Then
			OptPrint(2).Enabled = True
			Label1.Enabled = True
			Label1.Text = getstrFolderPaperSizeEx(m_FlagPaperSize)
		Else
			OptPrint(2).Enabled = False
			Label1.Enabled = False
            If OptPrint(2).Checked Then
                OptPrint(2).Checked = False
                OptPrint(0).Checked = True
                m_PrintLayoutType = PrintType.SinglePrint
            End If

		End If
		
        CheckShowCover.Checked = cPrinterSetting.m_FlagShowCover
		
        CheckShowGroupTitle.Checked = cPrinterSetting.m_FlagShowGroupTitle
		
		emPrinterDeviceName = cPrinterSetting.PrinterDeviceName
		
        ' Same rule as in btnSetPrinter_Click: the DPI list is built only for a positive default
        ' quality.
        If cPrinterSetting.GetDefaultPrintQuality(Me.Handle.ToInt32(), emPrinterDeviceName) > 0 Then
            Call GetPrinterDPI()
        End If

		Call CheckPrinterStatus()
		
		' Remembering the printer here means the first capability run keeps the stored colour mode
		' instead of resetting it to colour.
		OldPrinterDeviceName = emPrinterDeviceName
		Label3.Text = emPrinterDeviceName
		
		chkPrinterManualSetting.Checked = emFlagPrinterManualSetting
		
		chkAllPrintMethodsValid.Checked = emFlagAllPrintMethodsValid
		
		FlagCheck = False
		
		If emFlagAllPrintMethodsValid Then
			Call DoValid()
		Else
			Call PrinterAttribute()
		End If
		
		If emFlagPrinterManualSetting Then
            Call ControlsVisibleChange(False)
		Else
            Call ControlsVisibleChange(True)
		End If
		
		' The result starts as Cancel, so closing by any means other than OK reports Cancel.
		m_ReturnDialog = DialogResult.Cancel
		
		FlagCombo = False
		
		'ページ印刷同期の時のみ、有効にする

        If m_FlagPrintFolderSelect Then
            ' Page selection is offered only when printing a folder selection; otherwise the else
            ' branch allows whole-document printing only.
            OptAllPage.Enabled = True
            OptShownPage.Enabled = True
            OptSelectedPage.Enabled = True
            ' The total can be one lower than m_TotalpageNum in spread layouts; see
            ' GetValidTotalPageNum.
            OptAllPage.Text = "すべて (全" & GetValidTotalPageNum().ToString & "ページ)"

            Select Case m_PrintPageSelect
                Case PageSelect.MM_AllPage
                    OptAllPage.Checked = True
                    Label5.Enabled = False
                    Label8.Enabled = False
                    UpDownPageFrom.Enabled = False
                    UpDownPageTo.Enabled = False
                Case PageSelect.MM_ShownPage
                    OptShownPage.Checked = True
                    Label5.Enabled = False
                    Label8.Enabled = False
                    UpDownPageFrom.Enabled = False
                    UpDownPageTo.Enabled = False
                Case PageSelect.MM_IndicatedPage
                    OptSelectedPage.Checked = True
                    Label5.Enabled = True
                    Label8.Enabled = True
                    UpDownPageFrom.Enabled = True
                    UpDownPageTo.Enabled = True
            End Select

            'ページ番号を適用する
            Dim intPageNum As Integer
            ' The displayed current page adds m_PageStartNum - 1 to m_PageNumL. In spread layouts
            ' a page number of 0 is shown as the first page.
            If cPublicVar.LayoutType = LayoutPage.SinglePage Then
                intPageNum = m_PageNumL + (m_PageStartNum - 1)
            Else
                If m_PageNumL <> 0 Then
                    intPageNum = m_PageNumL + (m_PageStartNum - 1)
                Else
                    intPageNum = 1 + (m_PageStartNum - 1)
                End If
            End If
            OptShownPage.Text = "現在選択中のページ (" & intPageNum.ToString & "ページ目)"

			Dim intPageFrom As Integer
			Dim intPageTo As Integer
			
            Try
                Try
                    ' Each pair is set inside its own Try, so a failing Maximum or Minimum
                    ' assignment does not stop the range parsing that follows.
                    UpDownPageFrom.Maximum = m_TotalpageNum + (m_PageStartNum - 1)
                    UpDownPageFrom.Minimum = 1 + (m_PageStartNum - 1)
                Catch
                End Try
                Try
                    UpDownPageTo.Maximum = m_TotalpageNum + (m_PageStartNum - 1)
                    UpDownPageTo.Minimum = 1 + (m_PageStartNum - 1)
                Catch
                End Try

                ' m_strPageRange holds the last range chosen on OK. A single "a-b" range or one
                ' number is shown again; text containing a comma, or an empty string, falls back
                ' to the current page.
                If m_strPageRange <> String.Empty Then
                    Dim PosHyphen As Integer
                    Dim PosComma As Integer

                    PosHyphen = m_strPageRange.IndexOf("-")
                    PosComma = m_strPageRange.IndexOf(",")


                    If PosComma = -1 Then
                        If PosHyphen > -1 Then
                            ' Example: "3-6" with m_PageStartNum 3 gives display values 5 and 8,
                            ' the reverse of btnOK_Click.
                            intPageFrom = CInt(Val(m_strPageRange.Substring(0, PosHyphen)) + (m_PageStartNum - 1))
                            intPageTo = CInt(Val(m_strPageRange.Substring(PosHyphen + 1)) + (m_PageStartNum - 1))
                        Else
                            intPageFrom = CInt(Val(m_strPageRange) + (m_PageStartNum - 1))
                            intPageTo = CInt(Val(m_strPageRange) + (m_PageStartNum - 1))
                        End If
                    Else
                        intPageFrom = intPageNum
                        intPageTo = intPageNum
                    End If
                Else
                    intPageFrom = intPageNum
                    intPageTo = intPageNum
                End If

                ' A part that Val cannot read (0) falls back to the current page.
                If intPageFrom = 0 Then
                    intPageFrom = intPageNum
                End If
                If intPageTo = 0 Then
                    intPageTo = intPageNum
                End If

                ' Values are clamped to the last displayed page, and From is lowered to To when
                ' they cross, so the spinners open with a valid range.
                If intPageFrom > m_TotalpageNum + (m_PageStartNum - 1) Then
                    intPageFrom = m_TotalpageNum + (m_PageStartNum - 1)
                End If
                If intPageTo > m_TotalpageNum + (m_PageStartNum - 1) Then
                    intPageTo = m_TotalpageNum + (m_PageStartNum - 1)
                End If
                If intPageFrom > intPageTo Then
                    intPageFrom = intPageTo
                End If

                ' If the values fall outside the spinner limits, both are set to 1 instead.
                Try
                    UpDownPageFrom.Value = intPageFrom
                    UpDownPageTo.Value = intPageTo
                Catch
                    UpDownPageFrom.Value = 1
                    UpDownPageTo.Value = 1
                End Try

            Catch
            End Try

            '複数グループのアルバムではページ単位の印刷は不可にする
			Call SetOptPageByMultiGroup()
        Else
            ' Without a folder selection only whole-document printing is offered, so the other
            ' page options and the spinners are disabled.
            OptAllPage.Text = "すべて (全" & m_TotalpageNum.ToString & "ページ)"
            OptAllPage.Enabled = True
            OptAllPage.Checked = True
            OptShownPage.Enabled = False
            OptShownPage.Checked = False
            OptSelectedPage.Enabled = False
            OptSelectedPage.Checked = False

            Label5.Enabled = False
            Label8.Enabled = False
            UpDownPageFrom.Enabled = False
            UpDownPageTo.Enabled = False
        End If
		
        ' The group title option applies only to folder-selection printing.
        If cPrinterSetting.m_FlagPrintFolderSelect = False Then
            CheckShowGroupTitle.Enabled = False
            CheckShowGroupTitle.Checked = False
        End If

        ' The tag option starts unchecked each time the dialog opens, and m_FlagPrintTag is
        ' cleared to match.
        CheckPrintTag.Checked = False
		
		CheckGroupTitleShowNum.Checked = m_FlagGroupTitleShowNum
		
		' The number option needs m_FlagShowNumber and a visible group title. Without numbering,
		' the stored flag is cleared as well.
		If m_FlagShowNumber Then
			CheckGroupTitleShowNum.Enabled = True
			If CheckShowGroupTitle.Checked Then
				CheckGroupTitleShowNum.Enabled = True
			Else
				CheckGroupTitleShowNum.Enabled = False
			End If
		Else
			CheckGroupTitleShowNum.Enabled = False
			CheckGroupTitleShowNum.Checked = False
			m_FlagGroupTitleShowNum = False
		End If
		
		m_FlagPrintTag = False
		
		Me.Refresh()
		
	End Sub

    ''' <summary>
    ''' Keeps the number option's enabled state tied to the group title checkbox once the form is
    ''' shown; without m_FlagShowNumber it stays disabled.
    ''' </summary>
    Private Sub CheckShowGroupTitle_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckShowGroupTitle.CheckedChanged
        If FlagFormShown = False Then Exit Sub
        If m_FlagShowNumber Then
            If CType(sender, CheckBox).Checked Then
                CheckGroupTitleShowNum.Enabled = True
            Else
                CheckGroupTitleShowNum.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' In the two spread layouts, a two-page document whose second page is blank counts as one
    ''' page; every other case returns m_TotalpageNum.
    ''' </summary>
    Private Function GetValidTotalPageNum() As Integer
        If cPublicVar.LayoutType = LayoutPage.Single_DoublePage Or cPublicVar.LayoutType = LayoutPage.DoublePage Then
            If m_TotalpageNum = 2 Then
                If cAlbum1.IsThisPageBlank(2) Then
                    Return 1
                Else
                    Return m_TotalpageNum
                End If
            Else
                Return m_TotalpageNum
            End If
        Else
            Return m_TotalpageNum
        End If
    End Function
    ''' <summary>
    ''' Shared handler for the three layout radio buttons, added in ControlSetting. Each change
    ''' fires once for the button losing its check and once for the one gaining it; only the newly
    ''' checked button is processed.
    ''' </summary>
    Private Sub OptPrint_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim Index As Integer = CType(CType(sender, System.Windows.Forms.RadioButton).Tag, Integer)
		
		Dim tmpstrPaperSize As String
		
		tmpstrPaperSize = GetstrPaperSize
		
		If (CType(sender, System.Windows.Forms.RadioButton)).Checked Then
			
			' FlagCheck is True during Load, when the options are set from saved state, so the
			' caption and preview work is skipped there; Load does it itself.
			If FlagCheck Then Exit Sub
			
			Select Case Index
				Case 0 'OptPrint(0)
				Case 1 'OptPrint(1)
				Case 2 'OptPrint(2)
                    ' Folded printing shows the sheet size in the caption (A3 for A4 albums, B5
                    ' albums on B4); the other layouts show the album size.
                    If m_FlagPaperSize = 0 Then
                        tmpstrPaperSize = "【用紙サイズ：A3】"
                    ElseIf m_FlagPaperSize = 3 Then
                        tmpstrPaperSize = "【用紙サイズ：B4】"
                    End If
			End Select
			
			Call SetImageTypes()
			
			LabelPaper.Text = tmpstrPaperSize
			
			Me.Text = "印刷基本設定" & Space(2) & GetstrAlbumSize()
			
			' Selecting a layout resets Label4 to the notice for the current mode, replacing the
			' PDF notice if it was shown.
			If emFlagPrinterManualSetting = False Then
				Label4.Text = strAutoNotice
			Else
				Label4.Text = strManualNotice
			End If
        End If

    End Sub

    Private Sub btnHelp2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp2.Click
        frmAdobePDFNotice.ShowDialog()
    End Sub

    Private Sub Frame1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Frame1.Paint
        GroupBoxDraw3DStyle(Frame1, e.Graphics)
        Using grayPen As New Pen(Color.Gray)
            ' Draws a grey divider halfway between the bottom of LabelPaper and the top of
            ' CheckTCAlternated, one pixel higher, running to Frame2's right edge. Example:
            ' LabelPaper top 20 and height 12 with the checkbox at 48 give y = 32 + 8 - 1 = 39.
            e.Graphics.DrawLine(grayPen, CheckTCAlternated.Left, CInt(LabelPaper.Top + LabelPaper.Height + (CheckTCAlternated.Top - (LabelPaper.Top + LabelPaper.Height)) / 2) - 1, Frame2.Left + Frame2.Width, CInt(LabelPaper.Top + LabelPaper.Height + (CheckTCAlternated.Top - (LabelPaper.Top + LabelPaper.Height)) / 2) - 1)
        End Using

    End Sub

    Private Sub Frame2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Frame2.Paint
        GroupBoxDraw3DStyle(Frame2, e.Graphics)
    End Sub

    Private Sub Frame3_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Frame3.Paint
        GroupBoxDraw3DStyle(Frame3, e.Graphics)
    End Sub

    Private Sub Frame4_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Frame4.Paint
        GroupBoxDraw3DStyle(Frame4, e.Graphics)
    End Sub

    Private Sub FramePrintPage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles FramePrintPage.Paint
        GroupBoxDraw3DStyle(FramePrintPage, e.Graphics)
    End Sub

    '現在選択中のページはグレーで表示
    Private Sub OptAllPage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptAllPage.CheckedChanged
        If FlagFormShown = False Then Exit Sub
        Label5.Enabled = False
        Label8.Enabled = False
        UpDownPageFrom.Enabled = False
        UpDownPageTo.Enabled = False
    End Sub
    Private Sub OptShownPage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptShownPage.CheckedChanged
        If FlagFormShown = False Then Exit Sub
        Label5.Enabled = False
        Label8.Enabled = False
        UpDownPageFrom.Enabled = False
        UpDownPageTo.Enabled = False
    End Sub
    Private Sub OptSelectedPage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptSelectedPage.CheckedChanged
        If FlagFormShown = False Then Exit Sub
        Label5.Enabled = True
        Label8.Enabled = True
        UpDownPageFrom.Enabled = True
        UpDownPageTo.Enabled = True
    End Sub
	''' <summary>
	''' Enter is swallowed, digits and backspace pass, and characters from backquote through
	''' lowercase i pass as well; anything else is discarded before the spinner sees it.
	''' </summary>
	Private Sub UpDownPageFrom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UpDownPageFrom.KeyPress
		
		Dim inputKey As Char = e.KeyChar
		
		Select Case inputKey
			Case ChrW(Keys.Enter)
				e.Handled = True
			Case "0" To "9", ChrW(Keys.Back)
			Case "`" To "i"
			Case Else
				e.Handled = True
		End Select
		
	End Sub
	
	Private Sub UpDownPageTo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UpDownPageTo.KeyPress
		
		Dim inputKey As Char = e.KeyChar
		
		Select Case inputKey
			Case ChrW(Keys.Enter)
				e.Handled = True
			Case "0" To "9", ChrW(Keys.Back)
			Case "`" To "i"
			Case Else
				e.Handled = True
		End Select
		
	End Sub
	
	''' <summary>
	''' Keeps From at or below To by pushing To up. Example: From moved to 7 while To is 5 makes To
	''' 7; lowering From leaves To alone.
	''' </summary>
	Private Sub UpDownPageFrom_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDownPageFrom.ValueChanged
        Dim decValue As Decimal = CType(sender, NumericUpDown).Value
		If decValue >= UpDownPageTo.Value Then
			UpDownPageTo.Value = decValue
		End If
	End Sub

	''' <summary>
	''' A copy count of 0 or less is corrected to 1 once the form is shown, and the collate picture
	''' is refreshed for the new count.
	''' </summary>
	Private Sub NumericCopies_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericCopies.ValueChanged
        If FlagFormShown = False Then Exit Sub
        Dim decValue As Decimal = CType(sender, NumericUpDown).Value
		If decValue <= 0 Then
            CType(sender, NumericUpDown).Value = 1
		End If
		SetPicCollate()
    End Sub

    ''' <summary>
    ''' Collation matters only with more than one copy on a real printer. A PDF virtual printer or a
    ''' single copy disables the checkbox and shows the plain picture; otherwise the picture follows
    ''' the checkbox. Any exception is swallowed, leaving the controls as they were.
    ''' </summary>
    Private Sub SetPicCollate()
        Try
            If cPrinterSetting.IsPDFVirtualPrinter(emPrinterDeviceName) Then
                CheckCollate.Enabled = False
                PicCollate.Image = My.Resources.通常印刷3
            Else
                CheckCollate.Enabled = True
                If NumericCopies.Value = 1 Then
                    CheckCollate.Enabled = False
                    PicCollate.Image = My.Resources.通常印刷3
                Else
                    CheckCollate.Enabled = True
                    If CheckCollate.Checked Then
                        PicCollate.Image = My.Resources.部単位印刷
                    Else
                        PicCollate.Image = My.Resources.ページ単位印刷
                    End If
                End If
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Redraws the collate picture once the form is shown; the checkbox value is read only on OK.
    ''' </summary>
    Private Sub CheckCollate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckCollate.CheckedChanged
        If FlagFormShown = False Then Exit Sub
        SetPicCollate()
    End Sub

    Private Sub GroupBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GroupBox1.Paint
        GroupBoxDraw3DStyle(GroupBox1, e.Graphics)
    End Sub

    ''' <summary>
    ''' Runs even during Load; SetImageTypes itself returns early until OptPrint and the previews
    ''' exist.
    ''' </summary>
    Private Sub CheckTCAlternated_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckTCAlternated.CheckedChanged
        SetImageTypes()
    End Sub
End Class
