' Lays out the right-hand page of an album spread. It reads that page's attributes: grid size,
' header/title/comment/footer flags, and margins and gaps in millimetres. When a layout change is
' flagged, it recreates the page's controls. It then has the width- or height-priority helpers
' size the page panel, derives a photo cell size, and positions the header, photos, titles,
' comments and footer inside PagePanel(1). Page attributes are read for page m_PageNumL + 1, while
' item controls are indexed from StartKosu through StartKosu + kosu - 1. Fonts and visibility are
' applied after positioning, and the panel's layout stays suspended until the final resume, with
' m_FlagDraw held true meanwhile.
Option Strict Off
Option Explicit On
Imports System.Math
Imports CustomTabControl
Imports System.Security.Permissions
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices

Partial Module cAlbumLayout

	'Layput変更（右ページ）毎に色々変更（サブ）
	Public Sub LayoutChangeR()
		Dim mesline As Integer 'msg用
		Dim PageTitleHL As Single 'タイトル行の位置
		Dim PageCommentHL As Single 'コメント行の位置
		Dim PageFooterHL As Single 'フッタ行の位置

		Dim i As Integer 'カウンタ
		Dim j As Integer 'カウンタ

		Dim GT As System.Drawing.Graphics '描画するグラフィックス
		Dim txtHB As Single 'ヘッダーの高さ
		Dim txtFB As Single 'フッタの高さ

		Dim WL1 As Single '１クラスあたりの幅（現状、ページ幅/JE数）
		Dim WL1_2 As Single
		Dim WL2 As Single '描画エリアの幅
		Dim WL3 As Single '描画エリアの幅（写真以外の領域も含む）
		' In styles 1 and 2 this is the width of the title/comment column beside each photo. In
		' styles 3 and 4 it is instead the vertical gap between a photo and the text block below
		' it.
		Dim HL1_2 As Single 'コメント行の高さ１（上が大きい場合）
		Dim HL1_1 As Single '１クラスあたりの高さ（写真）
		' Photo height times GetnRatio, that is, the width a photo would have if its height were
		' the limit. It is compared with WL1 to decide which dimension limits the cell.
		Dim HL1_1_Inc_HB_FB As Single '１クラスあたりの高さ（ヘッダー，タイトル，写真，フッタを含む）

		Dim HL2 As Single '描画エリアの高さ
		Dim HL3 As Single '描画エリアの高さ（拡大率込み）
		Dim ScrollBR As Single 'スクロールバーの幅（縦方向）
		Dim DrawAreaWR As Single '描画エリアの幅
		Dim DrawAreaHR As Single '描画エリアの高さ
		Dim TitleH2 As Single 'タイトルの文字高さ
		Dim Limit1 As Single '写真枚数を１枚、２枚、３枚（それ以降はコマ幅）の境目
		Dim PageRatio As Single 'ページの半分の縦横比
		Dim DrawAreaWL As Single '描画エリアの幅（左ページ）
		Dim DrawAreaHL As Single '描画エリアの高さ（左ページ）
		Dim MinimumW As Single '１文字分の幅
		Dim CommentMinW As Single 'コメントの最小幅
		Dim TitleH As Single 'タイトルの高さ
		Dim BP1任意ThPX As Single
		Dim BP1任意ThPY As Single
		Dim BP2任意ThPX As Single
		Dim BP2任意ThPY As Single
		Dim BP3任意ThPX As Single
		Dim BP3任意ThPY As Single
		Dim BP4任意ThPX As Single
		Dim BP4任意ThPY As Single
		Dim DrawAreaW As Single '描画エリアの幅
		Dim DrawAreaH As Single '描画エリアの高さ
		Dim TitleW As Single 'タイトルの幅
		Dim CommentW As Single 'コメントの幅
		Dim DeltaL_Column As Single 'クラス間の幅（最後は除く）
		Dim DeltaL_Line As Single '行間の高さ（最後は除く）
		Dim DeltamarginL As Single
		Dim DeltamarginR As Single
		Dim DeltamarginU As Single
		Dim DeltamarginD As Single
		' Horizontal and vertical offsets that centre the whole grid when there is a single column
		' or row, or when a two-row or two-column gap is halved.
		Dim DeltamarginH As Single
		Dim DeltamarginV As Single
		' DeltaHL2 is the vertical gap between rows and DeltaW1 the horizontal gap between
		' columns. Both are recomputed from leftover space rather than taken directly from
		' PPV/PPH.
		Dim DeltaHL2 As Single
		Dim DeltaW1 As Single
		Dim DeltaPTHV As Single '写真とタイトルの間隔
		Dim DeltaTCHV As Single 'コメントとタイトルの間隔
		Dim pageHabaR As Single
		Dim Sa1 As Single 'クラス名の（写真とコメントの幅の差）
		Dim Sa2 As Single '
		Dim PicW As Single 'コマの中の写真サイズ　幅
		Dim PicH As Single 'コマの中の写真サイズ　高さ
		Dim PrintW As Single '印刷可能領域幅
		Dim PrintH As Single '印刷可能領域高さ
		' Panel pixels per printable-area pixel. Every millimetre attribute below is converted
		' with CMillToPixel and then multiplied by this factor.
		Dim PicWw As Single '印刷可能領域と描画エリアとの比率
		Dim PicHh As Single
		Dim CommentH As Single
		Dim ZZis As Single '写真の描画領域の比率
		Dim mL As Single
		Dim mT As Single
		Dim FlagPageMode1R, FlagPageMode2R, FlagPageMode3R, FlagPageMode4R As Boolean
		Dim FlagTitleR As Boolean
		Dim FlagHeaderR As Boolean
		Dim FlagCommentR As Boolean
		Dim FlagFooterR As Boolean
		Dim k As Integer
		Dim Headerヘッダーヘッダー高さプラス As Single
		Dim Footer As Single
		Dim PageCheckFlag As Boolean
		Dim TempMarginH As Single
		Dim FlagPosition, FlagPosition2 As Integer
		Dim FontSize2 As Single
		Dim ドラッグスクロールバー横幅 As Integer '本ソフトではドラッグ式スクロールバーを採用している。幅を入れる。
		Dim s_ex_matsu As Single
		Dim s_ex_take As Single
		Dim s_ex_ume As Single
		Dim s_ex_rirekisho As Single
		Dim PPH As Single
		Dim PPV As Single
		Dim LMr As Single
		Dim RMr As Single
		Dim UMr As Single
		Dim DMr As Single
		' Final photo size for every cell on the page, chosen from either the height-limited or
		' the width-limited candidate.
		Dim clsH As Single
		Dim clsW As Single
		Dim FlagBetubeLeft1 As Single
		Dim FlagBetubeLeft2 As Single
		Dim FlagBetubeTop1 As Single
		Dim FlagBetubeTop2 As Single
		Dim FlagBetubeLeftAfter As Single
		Dim DeltaFlagBetubeLeft As Single
		Dim FontName_Former As Font
		Dim f1 As Font
		Dim FlagSelectedPaper As Integer
		Dim MapLeft, MapTop As Single
		Dim mAngle As Integer
		Dim YokoAngle As Integer
		Dim TatesujimeX As Integer
		Dim TatesujimeY As Integer
		Dim TatesujimeZ As Integer
		Dim TatesujimeW As Integer
		Dim YokosujimeX As Integer
		Dim YokosujimeY As Integer
		Dim YokosujimeZ As Integer
		Dim YokosujimeW As Integer
		Dim ノド幅 As Single
		Dim ネームWithinNodo As Single
		Dim DeltamarginNodoD As Single
		Dim Aligning As Single
		Dim FlagAligning As Boolean
		Dim FontSize As Single
		ドラッグスクロールバー横幅 = 17


		Dim TempKind As Integer
		Dim fX As Single
		Dim tateynum As Integer
		Dim yokoxnum As Integer
		Dim kosu As Integer
		Dim StartKosu As Integer
		Dim TF1 As Integer
		Dim TF2 As Integer
		Dim TF0 As Integer
		Dim ft1_kind As Integer
		Dim MargeF1_kind As Integer
		Dim FlagH As Boolean
		Dim FlagT As Boolean
		Dim FlagC As Boolean
		Dim FlagF As Boolean

		Dim HeaderW As Single
		Dim newWidth As Single
		Dim newHeight As Single
		Dim newPicLeft As Single
		Dim newTitleLeft As Single
		Dim NewPicTop As Single
		Dim newTitleTop As Single
		Dim TitlePosLeft As Single
		Dim PicPosLeft As Single
		Dim PicPosTop As Single
		Dim newLineLeft As Single
		Dim LinePosTop As Single

		Dim hbb1 As Integer
		Dim hbb2 As Integer
		' Counts each SuspendLayout call on PagePanel(1), so that the end of the method issues the
		' same number of ResumeLayout calls.
		Dim suspendCountR As Integer

		' Any runtime error from here on skips to the next statement. A failing control call
		' therefore does not stop the remaining controls from being positioned, and the closing
		' resume/flag-reset code is still reached.
		On Error Resume Next

		'Display specified bar in vertical scrollbar
		Dim backPanel As Panel
		Dim target As VScrollBar
		Dim Ihsb As HScrollBar
		' Both branches take the same three controls. The background panel supplies the viewport
		' size, and the two scroll bars are raised above the page controls at the end.
		If frmAlbum Is frmAlbum Then
			backPanel = frmAlbum.PageBackPanel
			Ihsb = frmAlbum.HScroll2
			target = frmAlbum.VScroll2
		Else
			backPanel = frmAlbum.PageBackPanel
			Ihsb = frmAlbum.HScroll2
			target = frmAlbum.VScroll2
		End If

		'---------------------------------------------------------

		Dim PageNumL As Integer
		PageNumL = m_PageNumL
		' PageNumL is the left page index; every attribute of this page is read at PageNumL + 1.
		SetAlbumAngleInfo(PageNumL + 1, 1)


		' The picture size is only fetched while the left index does not exceed m_TotalpageNum.
		If PageNumL <= m_TotalpageNum Then
			GetAlbumPictureSize(PageNumL + 1, m_sPictureSize(1), m_FlagPaperSize, True)
		End If

		'------------------------------
		With frmAlbum


			m_FlagDraw = True
			tateynum = cPageAttribute.GetTateNum(PageNumL + 1)
			yokoxnum = cPageAttribute.GetYokoNum(PageNumL + 1)
			' Items on this page are numbered from StartKosu. For example, 3 rows by 2 columns
			' with StartKosu 12 cover items 12 through 17.
			kosu = tateynum * yokoxnum
			StartKosu = cPageAttribute.GetKosu(PageNumL)
			ScrollBT = Ihsb.Height
			' TF1 comes from the left page and TF2 from this page. Both go to the panel-sizing
			' helpers, and TF2 alone decides where the page-number label goes.
			TF1 = cPageAttribute.GetFlagTY(PageNumL)
			TF2 = cPageAttribute.GetFlagTY(PageNumL + 1)
			FlagHeaderR = cPageAttribute.GetFlagHeader(PageNumL + 1)
			FlagTitleR = cPageAttribute.GetFlagTitle(PageNumL + 1)
			FlagCommentR = cPageAttribute.GetFlagComment(PageNumL + 1)
			FlagFooterR = cPageAttribute.GetFlagFooter(PageNumL + 1)

			' The suspension is counted only when the panel already exists, so the resume loop
			' matches it.
			If frmAlbum.PagePanel(1) IsNot Nothing Then frmAlbum.PagePanel(1).SuspendLayout() : suspendCountR += 1

			' When the layout changed, the panel and all per-item controls are rebuilt. The
			' freshly created panel is suspended again and counted, so every item loop over the
			' same index range runs against the new panel.
			If .FlagLayoutChange = True Then

				.CreatePagePanel(1)
				.CreatePageStripe(1)
				frmAlbum.PagePanel(1).SuspendLayout()
				suspendCountR += 1
				.CreateLabelPageNum()
				.CreateHeader(1)
				.CreateFooter(1)

				For i = StartKosu To StartKosu + kosu - 1
					frmAlbum.CreatePicTag(i, 1)
				Next

				For i = StartKosu To StartKosu + kosu - 1
					frmAlbum.CreateExPic(i, 1)
				Next

				' Mamezu controls are created when this page shows them, or, past the first
				' spread, when the left page shows them.
				If cPageAttribute.GetMamezuShow(PageNumL + 1) Then
					For i = StartKosu To StartKosu + kosu - 1
						frmAlbum.CreateExMamezu(i, 1)
					Next
				Else
					If m_PageNumL <> 0 Then
						If cPageAttribute.GetMamezuShow(PageNumL) Then
							For i = StartKosu To StartKosu + kosu - 1
								frmAlbum.CreateExMamezu(i, 1)
							Next
						End If
					End If
				End If

				For i = StartKosu To StartKosu + kosu - 1
					frmAlbum.CreateTitle(i, 1)
				Next

				For i = StartKosu To StartKosu + kosu - 1
					frmAlbum.CreateComment(i, 1)
				Next


			End If

		End With

		'-----------------------------------------------

		With backPanel
			' The viewport's client area, before zoom, in pixels.
			WL2 = .ClientRectangle.Width
			HL2 = .ClientRectangle.Height
		End With

		With frmAlbum
			' Each ChangeIndex step enlarges by 1.3. For example, index 2 gives 1.69, so a
			' 1000-pixel viewport becomes WL3 = 1690.
			WL3 = WL2 * 1.3F ^ .ChangeIndex
			HL3 = HL2 * 1.3F ^ .ChangeIndex
		End With

		' Viewport height over width. At zoom level 0, a ratio of 1.5 or more sends single/double
		' page mode to the special-case sizing.
		PageRatio = HL2 / WL2

		ft1_kind = cPageAttribute.GetLayoutStyle(PageNumL + 1)

		'１枚の写真領域に対する幅。パーセンテージ―SinW（推奨値）
		If ft1_kind = 1 Or ft1_kind = 4 Then
			' Both branches yield 0.4 mm in pixels. This value is the floor used below for edit
			' rows, gaps and side-column widths.
			MinimumW = 0.4F * CMillToPixelX
		Else
			MinimumW = 0.4F * CMillToPixelX
		End If


		If LayoutType = cPublicVar.LayoutPage.DoublePage Or LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
			'ページインデントの処理
			MapTop = PageMarginV
		End If

		'印刷可能領域幅、高さ
		GetAlbumPaperSizeEx(m_FlagPaperSize, TF2, PrintW, PrintH, True)

		' The printable size arrives in millimetres and is converted to screen pixels here, so
		' PicWw below is a pure ratio.
		PrintW = PrintW * CMillToPixelX
		PrintH = PrintH * CMillToPixelY

		With frmAlbum.PagePanel(1)

			' Clears the panel surface with its own back colour through a short-lived Graphics
			' object, which is disposed at once.
			GT = .CreateGraphics()
			GT.Clear(.BackColor)
			GT.Dispose()
		End With

		If LayoutType = LayoutPage.Single_DoublePage Then
			' m_FlagOpt is true only for the duration of the sizing calls in single/double page
			' mode.
			m_FlagOpt = True
			If frmAlbum.ChangeIndex = 0 Then
				' At zoom level 0, a viewport no taller than 1.5 times its width uses OptWH to
				' choose between fitting by width and fitting by height. Taller viewports use the
				' special case.
				If PageRatio < 1.5 Then
					If OptWH = True Then
						PageHabaKijunForTateDoublePage(TF1, TF2, 1, WL3, PrintH, PrintW, WL2, HL2)
					Else
						PageTakasaKijunForTateDoublePage(TF1, TF2, 1, HL3, PrintH, PrintW, WL2, HL2)
					End If
				Else
					PageSpecialCaseForDoublePage(TF1, TF2, 1, WL3, HL3, PrintH, PrintW, WL2, HL2)
				End If
			Else
				If OptWH = True Then
					'幅優先
					PageHabaKijunForTateDoublePage(TF1, TF2, 1, WL3, PrintH, PrintW, WL2, HL2)
				Else
					'高さ優先
					PageTakasaKijunForTateDoublePage(TF1, TF2, 1, HL3, PrintH, PrintW, WL2, HL2)
				End If
			End If
			m_FlagOpt = False
		Else
			If OptWH = True Then
				'幅優先
				PageHabaKijunForTateDoublePage(TF1, TF2, 1, WL3, PrintH, PrintW, WL2, HL2)
			Else
				'高さ優先
				PageTakasaKijunForTateDoublePage(TF1, TF2, 1, HL3, PrintH, PrintW, WL2, HL2)
			End If
		End If


		'ズームレベルを求める。
		PicWw = frmAlbum.PagePanel(1).Width / PrintW
		' A 1 mm spacing between the page panel and its page-number label.
		pageHabaR = 1 * CMillToPixelX

		' For example, a 600-pixel-wide panel over a 1200-pixel printable width gives PicWw 0.5,
		' which is shared through PageScale for later line spacing.
		frmAlbum.PageScale = PicWw


		'コントロール位置の設定	
		If TF2 = 0 Then
			'元サイズに対して２倍サイズ。高さ大
			With frmAlbum.LabelPageNum(1)
				' When TF2 is 0, the label sits 1 mm above the panel. Otherwise it sits below the
				' panel and its stripe. In both cases it is centred on the panel: Left =
				' panel.Left + (panel.Width - label.Width) / 2.
				.Width = frmAlbum.txtRightPageNum.Width * 2 + PageViewScaleBT
				.Left = frmAlbum.PagePanel(1).Left + (frmAlbum.PagePanel(1).Width - .Width) / CDbl(2)
				.Top = CSng(frmAlbum.PagePanel(1).Top - .Height) - pageHabaR
			End With
		Else
			'幅大または標準
			With frmAlbum.LabelPageNum(1)
				.Width = frmAlbum.txtRightPageNum.Width * 2 + PageViewScaleBT
				.Left = frmAlbum.PagePanel(1).Left + (frmAlbum.PagePanel(1).Width - .Width) / CDbl(2)
				.Top = frmAlbum.PagePanel(1).Top + frmAlbum.PagePanel(1).Height + pageHabaR + PageStripeWidth
			End With
		End If

		'txtRightPageNumの配置（左右下）
		With frmAlbum.txtRightPageNum
			' The page-number box sits 8 pixels in from the label's left edge and is centred
			' vertically in it.
			.Left = frmAlbum.LabelPageNum(1).Left + 8
			.Top = frmAlbum.LabelPageNum(1).Top + (frmAlbum.LabelPageNum(1).Height - .Height) / 2
			.BringToFront()
		End With


		'***************************************************
		'LabelAlbumDataとLabelGroupNameの位置の設定
		'***************************************************
		SetLabelAlbumData_LabelGroupNamePos(backPanel, frmAlbum.LabelAlbumData, frmAlbum.LabelGroupName)

		' Header and footer edit-row heights in unscaled pixels, rounded by CInt.
		hbb1 = CInt(cPageAttribute.GetHPV(PageNumL + 1) * CMillToPixelY)   'ヘッダーエディット行の高さ

		hbb2 = CInt(cPageAttribute.GetFPV(PageNumL + 1) * CMillToPixelY)  'フッターエディット行の高さ

		'ヘッダー／フッターの高さの最低値
		If hbb1 * PicWw < MinimumW Then hbb1 = MinimumW
		If hbb2 * PicWw < MinimumW Then hbb2 = MinimumW

		'헤드들이 있는 경우에 출력 영역 높이
		If FlagHeaderR = True Then
			' Header band height is the header height plus the edit row. It stays zero when the
			' header is off, so no space is reserved. It is scaled by PicWw further down.
			txtHB = cPageAttribute.GetHeadH(PageNumL + 1) * CMillToPixelY + hbb1
		Else
			txtHB = 0
		End If

		If FlagFooterR = True Then
			txtFB = cPageAttribute.GetFootH(PageNumL + 1) * CMillToPixelY + hbb2
		Else
			txtFB = 0
		End If

		' Selects which entry of the shared margin tables applies to this page.
		FlagSelectedPaper = cPageAttribute.GetFlagSelectedPaper(PageNumL + 1)

		' All positions below are in the page panel's client coordinates.
		DrawAreaWL = frmAlbum.PagePanel(1).ClientRectangle.Width
		DrawAreaHL = frmAlbum.PagePanel(1).ClientRectangle.Height

		' PPH and PPV are the minimum horizontal and vertical gaps between cells, in panel pixels.
		PPH = cPageAttribute.GetPPH(PageNumL + 1) * CMillToPixelX * PicWw
		PPV = cPageAttribute.GetPPV(PageNumL + 1) * CMillToPixelY * PicWw

		LMr = cPublicVar.Lmargin(FlagSelectedPaper) * CMillToPixelX * PicWw
		RMr = cPublicVar.Rmargin(FlagSelectedPaper) * CMillToPixelX * PicWw
		UMr = cPublicVar.Umargin(FlagSelectedPaper) * CMillToPixelY * PicWw
		DMr = cPublicVar.Dmargin(FlagSelectedPaper) * CMillToPixelY * PicWw

		DeltaPTHV = cPageAttribute.GetPTV(PageNumL + 1) * CMillToPixelX * PicWw
		DeltaTCHV = cPageAttribute.GetTCV(PageNumL + 1) * CMillToPixelX * PicWw

		' The page stripe is added only after the panel has its final size.
		AddPageStripe(1)

		' Gaps below 0.4 mm, including zero, are raised to MinimumW, so neighbouring cells never
		' touch.
		If PPH < MinimumW Then PPH = MinimumW
		If PPV < MinimumW Then PPV = MinimumW
		If DeltaPTHV < MinimumW Then DeltaPTHV = MinimumW
		If DeltaTCHV < MinimumW Then DeltaTCHV = MinimumW

		' The maximum comment width caps the side column when a style 1 or 2 page has a single
		' column.
		CommentW = cPageAttribute.GetCommentMaxW(PageNumL + 1) * CMillToPixelX * PicWw

		' With comments off, CommentH is 0, so styles 3 and 4 reserve no comment height.
		If FlagCommentR = True Then
			CommentH = cPageAttribute.GetCommentH(PageNumL + 1) * CMillToPixelY * PicWw
		Else
			CommentH = 0
		End If

		' Scaling is done after the edit rows were floored, so txtHB and txtFB are now in panel
		' pixels like the margins.
		txtHB = txtHB * PicWw
		txtFB = txtFB * PicWw


		' Style 1 puts a title-over-comment column beside each photo. Style 2 puts the title above
		' the photo and the comment beside it. Style 3 stacks title, photo, gap and comment. Style
		' 4 stacks photo, gap, title and comment.
		Select Case cPageAttribute.GetLayoutStyle(PageNumL + 1)

			'写真の上にタイトルあり　コメントあり
			Case 1
				' The title band includes the title-to-comment spacing. Title boxes are later
				' sized TitleH2 - DeltaTCHV, so that spacing stays empty above the comment.
				If FlagTitleR = True Then
					TitleH2 = cPageAttribute.GetTitleH(PageNumL + 1) * CMillToPixelY * PicWw + DeltaTCHV
				Else
					TitleH2 = 0
				End If

				If FlagTitleR = False And FlagCommentR = False Then
					TitleW = 0
					CommentMinW = 0
				Else
					' In this style TitleW is the horizontal gap between a photo and its side
					' column, not the width of a title.
					TitleW = cPageAttribute.GetPCH(PageNumL + 1) * CMillToPixelY * PicWw
					CommentMinW = cPageAttribute.GetCommentMinW(PageNumL + 1) * CMillToPixelX * PicWw
					If TitleW < MinimumW Then TitleW = MinimumW
				End If
				'2014/12/05 ネームを各クラス（を含むセット）に一つだけつける【DeltaLLineの計算に含める】
				'１クラスあたりの高さ（写真）　クラス数－１枚分の隙間

				HL1_1 = (DrawAreaHL - (tateynum - 1) * PPV - UMr - DMr - txtHB - txtFB) / tateynum
				' HL1_1 is the free height shared by the rows. For example, panel height 1000, two
				' rows, PPV 20, top and bottom margins 40 each, and no header or footer give (1000
				' - 20 - 80) / 2 = 450. With GetnRatio 1.5, the width candidate is 675.
				HL1_1_Inc_HB_FB = HL1_1 * cPageAttribute.GetnRatio(PageNumL + 1)

				HL1_2 = CommentMinW



				' Free width per column after margins, the minimum side column and its gap. For
				' example, 800 - 40 - 40 - 200 with one column gives 520.
				WL1 = (DrawAreaWL - LMr - RMr - yokoxnum * (HL1_2 + TitleW) - (yokoxnum - 1) * PPH) / yokoxnum
				WL1_2 = WL1 / cPageAttribute.GetnRatio(PageNumL + 1)

				' The smaller candidate wins. Continuing the example, 675 exceeds 520, so the
				' photo is 520 wide and 520 / 1.5 ≈ 346.7 high.
				If HL1_1_Inc_HB_FB <= WL1 Then
					clsW = HL1_1_Inc_HB_FB
					clsH = HL1_1
				Else
					clsW = WL1
					clsH = WL1_2
				End If

				' The side column is widened to all width left after photos, photo-to-column gaps
				' and PPH gaps. It stays 0 when no minimum comment width applies.
				If CommentMinW = 0 Then
					HL1_2 = 0
				Else
					HL1_2 = (DrawAreaWL - LMr - RMr - yokoxnum * (clsW + TitleW) - (yokoxnum - 1) * PPH) / yokoxnum
				End If

				'横に並ぶ場合の空き幅
				If tateynum > 1 Then DeltaHL2 = (DrawAreaHL - (tateynum * clsH) - txtHB - txtFB - UMr - DMr) / (tateynum - 1)
				'クラス並ぶ場合の空き幅
				If yokoxnum > 1 Then DeltaW1 = (DrawAreaWL - LMr - RMr - (yokoxnum * (clsW + TitleW + HL1_2))) / (yokoxnum - 1)
				'クラス数1の場合、コメントあり
				If yokoxnum = 1 Then

					' A lone photo with no title or comment is centred. When the leftover column
					' would exceed CommentW, it is cut to CommentW and photo, gap and column are
					' centred together. Otherwise the grid starts at the left margin.
					If FlagTitleR = False And FlagCommentR = False Then
						'コメント幅の設定がないときにはクラス幅を中央を設定する
						DeltamarginH = (DrawAreaWL - LMr - RMr - (clsW)) / 2
					Else
						If HL1_2 > CommentW Then
							'クラス幅の中央部に設定する
							DeltamarginH = (DrawAreaWL - LMr - RMr - (clsW) - (CommentW) - TitleW) / 2

							HL1_2 = CommentW
						Else
							DeltamarginH = 0
						End If
					End If
					'左右の隙間は0とする
				Else
					DeltamarginH = 0
				End If

				' A single row is centred vertically, and is pinned to the top margin when the
				' photo overflows.
				If tateynum = 1 Then
					'クラスサイズ（クラス写真以外も含めて分ける）
					DeltamarginV = (DrawAreaHL - UMr - DMr - txtHB - txtFB - clsH) / 2
					If DeltamarginV < 0 Then DeltamarginV = 0
				Else
					DeltamarginV = 0
				End If

				If tateynum = 1 Then
					DeltaHL2 = 0
				Else
					' With two rows whose gap exceeds twice PPV at one decimal place, half the gap
					' goes to equal top and bottom offsets. For example, a gap of 100 with PPV 20
					' becomes 50, with 25 above and 25 below.
					If tateynum = 2 And Round(DeltaHL2, 1) > Round(PPV * 2, 1) Then
						DeltaHL2 = CSng(DeltaHL2 / 2#)
						DeltamarginV = (DrawAreaHL - (tateynum * clsH) - (DeltaHL2 * (tateynum - 1)) - UMr - DMr - txtHB - txtFB) / 2
					Else
						DeltaHL2 = DeltaHL2
					End If
					' A negative gap means the cells overflow, so rows are packed without spacing.
					If DeltaHL2 < 0 Then DeltaHL2 = 0
				End If

				If yokoxnum = 1 Then
					DeltaW1 = 0
				Else
					' Two columns are tightened the same way, but only when no side column is
					' reserved.
					If yokoxnum = 2 And CommentMinW = 0 And DeltaW1 > PPH * 2 Then
						DeltaW1 = CSng(DeltaW1 / 2#)
						DeltamarginH = (DrawAreaWL - LMr - RMr - (yokoxnum * (clsW + TitleW + HL1_2)) - (DeltaW1 * (yokoxnum - 1))) / 2
					Else
						DeltaW1 = DeltaW1
					End If
					If DeltaW1 < 0 Then DeltaW1 = 0
				End If

				'1枚の写真の基本幅を作る
				cPublicVar.AlbumPicWidthR = clsW / PicWw * CMillToPixelX

				' HeaderW spans all columns without a trailing gap. For example, two 300-pixel
				' columns with a gap of 20 give 2 × 320 - 20 = 620.
				HeaderW = yokoxnum * (clsW + TitleW + HL1_2 + DeltaW1) - DeltaW1

				If FlagHeaderR = True Then
					' The header starts at the top margin, aligned with the grid's left edge. Its
					' height excludes the scaled edit row.
					frmAlbum.TextHeader(1).SetBounds(LMr + DeltamarginH, UMr, HeaderW, txtHB - hbb1 * PicWw)
				End If

				' Pitch from one column or row to the next, so a cell's position is its zero-based
				' index times the pitch plus the start offset.
				newWidth = clsW + TitleW + HL1_2 + DeltaW1
				newHeight = DeltaHL2 + clsH
				' m_FlagCommentAlign decides whether the photo or the text column comes first in
				' each cell.
				If Not cPublicVar.m_FlagCommentAlign Then
					'2014/11/19写真とタイトルと寄せ考え方違い
					newPicLeft = LMr + DeltamarginH
					newTitleLeft = newPicLeft + clsW + TitleW
				Else
					'2014/11/19写真とタイトルと寄せ考え方違い
					newTitleLeft = LMr + DeltamarginH
					newPicLeft = newTitleLeft + HL1_2 + TitleW
				End If
				' FlagTYArray numbers items down each column first: index (column - 1) × rows +
				' row - 1. The other branch numbers across each row first. For example, with 2
				' rows and 3 columns, column 2 row 1 is item 2 in the first order and item 1 in
				' the second, counted from StartKosu.
				If cPublicVar.FlagTYArray Then
					For i = 1 To yokoxnum
						For j = 1 To tateynum

							'写真の位置
							PicPosLeft = (i - 1) * newWidth + newPicLeft
							NewPicTop = (j - 1) * newHeight + UMr + txtHB + DeltamarginV
							frmAlbum.ExPic(((i - 1) * tateynum) + j - 1 + StartKosu).SetBounds(PicPosLeft, NewPicTop, clsW, clsH)
							'タイトルの位置
							If FlagTitleR = True Then
								TitlePosLeft = (i - 1) * newWidth + newTitleLeft
								newTitleTop = NewPicTop
								frmAlbum.ExTitle(((i - 1) * tateynum) + j - 1 + StartKosu).SetBounds(TitlePosLeft, newTitleTop, HL1_2, TitleH2 - DeltaTCHV)
							End If

							'コメントの位置
							'コメントはクラス写真の下部に設定する
							If FlagCommentR = True Then
								newLineLeft = (i - 1) * newWidth + newTitleLeft
								' The comment starts one title band below the photo's top and
								' takes the rest of the photo's height, clsH - TitleH2.
								NewPicTop = NewPicTop + TitleH2
								frmAlbum.ExComment(((i - 1) * tateynum) + j - 1 + StartKosu).SetBounds(newLineLeft, NewPicTop, HL1_2, clsH - TitleH2)
							End If

						Next j
					Next
				Else

					For j = 1 To tateynum
						For i = 1 To yokoxnum
							'写真の位置
							PicPosLeft = (i - 1) * newWidth + newPicLeft
							NewPicTop = (j - 1) * newHeight + UMr + txtHB + DeltamarginV
							frmAlbum.ExPic(((j - 1) * yokoxnum) + i - 1 + StartKosu).SetBounds(PicPosLeft, NewPicTop, clsW, clsH)
							'タイトルの位置
							If FlagTitleR = True Then
								TitlePosLeft = (i - 1) * newWidth + newTitleLeft
								newTitleTop = NewPicTop
								frmAlbum.ExTitle(((j - 1) * yokoxnum) + i - 1 + StartKosu).SetBounds(TitlePosLeft, newTitleTop, HL1_2, TitleH2 - DeltaTCHV)
							End If
							'コメントの位置
							If FlagCommentR = True Then
								NewPicTop = NewPicTop + TitleH2
								newLineLeft = (i - 1) * newWidth + newTitleLeft
								frmAlbum.ExComment(((j - 1) * yokoxnum) + i - 1 + StartKosu).SetBounds(newLineLeft, NewPicTop, HL1_2, clsH - TitleH2)
							End If
						Next i
					Next j

				End If
				'フッターの作成
				If FlagFooterR = True Then
					' The footer is bottom-aligned. Its top is DrawAreaHL - DMr - txtFB plus the
					' scaled edit row, which is also left out of its height.
					frmAlbum.TextFooter(1).SetBounds(LMr + DeltamarginH, DrawAreaHL - DMr - txtFB + hbb2 * PicWw, HeaderW, txtFB - hbb2 * PicWw)
				End If

			Case 2

				' Here the title band includes the photo-to-title spacing, and title boxes are
				' sized without it.
				If FlagTitleR = True Then
					TitleH2 = cPageAttribute.GetTitleH(PageNumL + 1) * CMillToPixelY * PicWw + DeltaPTHV
				Else
					TitleH2 = 0
				End If

				' The side column exists only for comments. Titles sit above the photo and need no
				' horizontal space.
				If FlagCommentR = False Then
					TitleW = 0
					CommentMinW = 0
				Else '= True
					TitleW = cPageAttribute.GetPCH(PageNumL + 1) * CMillToPixelY * PicWw
					CommentMinW = cPageAttribute.GetCommentMinW(PageNumL + 1) * CMillToPixelX * PicWw
					If TitleW < MinimumW Then TitleW = MinimumW
				End If

				'１クラスあたりの高さ（写真）　クラス数－１枚分の隙間

				HL1_1 = (DrawAreaHL - (tateynum - 1) * PPV - tateynum * TitleH2 - UMr - DMr - txtHB - txtFB) / tateynum
				' Each row also gives up one title band before the remaining height is split among
				' the rows.
				HL1_1_Inc_HB_FB = HL1_1 * cPageAttribute.GetnRatio(PageNumL + 1)

				HL1_2 = CommentMinW

				WL1 = (DrawAreaWL - LMr - RMr - yokoxnum * (HL1_2 + TitleW) - (yokoxnum - 1) * PPH) / yokoxnum
				WL1_2 = WL1 / cPageAttribute.GetnRatio(PageNumL + 1)

				If HL1_1_Inc_HB_FB <= WL1 Then
					clsW = HL1_1_Inc_HB_FB
					clsH = HL1_1
				Else
					clsW = WL1
					clsH = WL1_2
				End If

				If CommentMinW = 0 Then
					HL1_2 = 0
				Else
					HL1_2 = (DrawAreaWL - LMr - RMr - yokoxnum * (clsW + TitleW) - (yokoxnum - 1) * PPH) / yokoxnum
				End If

				'横に並ぶ場合の空き幅
				If tateynum > 1 Then DeltaHL2 = (DrawAreaHL - (tateynum * (clsH + TitleH2)) - txtHB - txtFB - UMr - DMr) / (tateynum - 1)
				'クラス並ぶ場合の空き幅
				If yokoxnum > 1 Then DeltaW1 = (DrawAreaWL - LMr - RMr - (yokoxnum * (clsW + TitleW + HL1_2))) / (yokoxnum - 1)
				'クラス数1の場合、コメントあり
				If yokoxnum = 1 Then

					If FlagCommentR = False Then
						'コメント幅の設定がないときにはクラス幅を中央を設定する
						DeltamarginH = (DrawAreaWL - LMr - RMr - (clsW)) / 2
					Else
						If HL1_2 > CommentW Then
							'クラス幅の中央部に設定する
							DeltamarginH = (DrawAreaWL - LMr - RMr - (clsW) - (CommentW) - TitleW) / 2
							HL1_2 = CommentW
						Else
							DeltamarginH = 0
						End If
					End If
					'左右の隙間は0とする
				Else
					DeltamarginH = 0
				End If

				' Single-row centring counts the title band together with the photo.
				If tateynum = 1 Then
					DeltamarginV = (DrawAreaHL - TitleH2 - UMr - DMr - txtHB - txtFB - clsH) / 2
				Else
					DeltamarginV = 0
				End If

				If tateynum = 1 Then
					DeltaHL2 = 0
				Else
					If tateynum = 2 And Round(DeltaHL2, 1) > Round(PPV * 2, 1) Then
						DeltaHL2 = CSng(DeltaHL2 / 2#)
						DeltamarginV = (DrawAreaHL - tateynum * (clsH + TitleH2) - DeltaHL2 * (tateynum - 1) - txtHB - txtFB - UMr - DMr) / 2
					Else
						DeltaHL2 = DeltaHL2
					End If
					If DeltaHL2 < 0 Then DeltaHL2 = 0
				End If

				If yokoxnum = 1 Then
					DeltaW1 = 0
				Else
					If yokoxnum = 2 And CommentMinW = 0 And DeltaW1 > PPH * 2 Then
						DeltaW1 = CSng(DeltaW1 / 2#)
						DeltamarginH = (DrawAreaWL - LMr - RMr - (yokoxnum * (clsW + TitleW + HL1_2)) - (DeltaW1 * (yokoxnum - 1))) / 2
					Else
						DeltaW1 = DeltaW1
					End If
					If DeltaW1 < 0 Then DeltaW1 = 0
				End If

				'1枚の写真の基本幅を作る
				cPublicVar.AlbumPicWidthR = clsW / PicWw * CMillToPixelX


				HeaderW = yokoxnum * (clsW + TitleW + HL1_2 + DeltaW1) - DeltaW1

				If FlagHeaderR = True Then
					frmAlbum.TextHeader(1).SetBounds(LMr + DeltamarginH, UMr, HeaderW, txtHB - hbb1 * PicWw)
				End If

				newWidth = clsW + TitleW + HL1_2 + DeltaW1
				' The row pitch includes the title band above each photo.
				newHeight = DeltaHL2 + clsH + TitleH2
				If Not cPublicVar.m_FlagCommentAlign Then
					'2014/11/19写真とタイトルと寄せ考え方違い
					newPicLeft = LMr + DeltamarginH
					newTitleLeft = newPicLeft + clsW + TitleW
				Else
					'2014/11/19写真とタイトルと寄せ考え方違い
					newTitleLeft = LMr + DeltamarginH
					newPicLeft = newTitleLeft + HL1_2 + TitleW
				End If
				If cPublicVar.FlagTYArray Then

					For i = 1 To yokoxnum
						For j = 1 To tateynum
							'写真の位置
							TitlePosLeft = (i - 1) * newWidth + newPicLeft
							NewPicTop = (j - 1) * newHeight + UMr + txtHB + DeltamarginV
							'タイトルの位置
							If FlagTitleR = True Then
								frmAlbum.ExTitle(((i - 1) * tateynum) + j - 1 + StartKosu).SetBounds(TitlePosLeft, NewPicTop, clsW, TitleH2 - DeltaPTHV)
							End If
							PicPosLeft = TitlePosLeft
							PicPosTop = NewPicTop + TitleH2
							'クラス写真の配置
							frmAlbum.ExPic(((i - 1) * tateynum) + j - 1 + StartKosu).SetBounds(PicPosLeft, PicPosTop, clsW, clsH)

							'Commentの位置
							If FlagCommentR = True Then
								newLineLeft = (i - 1) * newWidth + newTitleLeft
								LinePosTop = PicPosTop
								frmAlbum.ExComment(((i - 1) * tateynum) + j - 1 + StartKosu).SetBounds(newLineLeft, LinePosTop, HL1_2, clsH)
							End If

						Next j
					Next
				Else
					For j = 1 To tateynum
						For i = 1 To yokoxnum
							'写真の位置
							TitlePosLeft = (i - 1) * newWidth + newPicLeft
							NewPicTop = (j - 1) * newHeight + UMr + txtHB + DeltamarginV
							'タイトルの位置
							If FlagTitleR = True Then
								frmAlbum.ExTitle(((j - 1) * yokoxnum) + i - 1 + StartKosu).SetBounds(TitlePosLeft, NewPicTop, clsW, TitleH2 - DeltaPTHV)
							End If
							PicPosLeft = TitlePosLeft
							PicPosTop = NewPicTop + TitleH2
							'クラス写真の配置
							frmAlbum.ExPic(((j - 1) * yokoxnum) + i - 1 + StartKosu).SetBounds(PicPosLeft, PicPosTop, clsW, clsH)
							'コメントの位置
							If FlagCommentR = True Then
								newLineLeft = (i - 1) * newWidth + newTitleLeft
								LinePosTop = PicPosTop
								frmAlbum.ExComment(((j - 1) * yokoxnum) + i - 1 + StartKosu).SetBounds(newLineLeft, LinePosTop, HL1_2, clsH)
							End If
						Next i
					Next j

				End If

				'フッターの作成
				If FlagFooterR = True Then
					frmAlbum.TextFooter(1).SetBounds(LMr + DeltamarginH, DrawAreaHL - DMr - txtFB + hbb2 * PicWw, HeaderW, txtFB - hbb2 * PicWw)
				End If

			Case 3

				If FlagTitleR = True Then
					TitleH2 = cPageAttribute.GetTitleH(PageNumL + 1) * CMillToPixelY * PicWw + DeltaPTHV
				Else
					TitleH2 = 0
				End If


				' HL1_2 is the vertical gap between photo and comment, floored to MinimumW when
				' comments are shown.
				If FlagCommentR = False Then
					HL1_2 = 0
				Else '= True
					HL1_2 = cPageAttribute.GetPCV(PageNumL + 1) * CMillToPixelY * PicWw
					If HL1_2 < MinimumW Then HL1_2 = MinimumW
				End If


				' Each row reserves title band, comment height and photo-to-comment gap before the
				' free height is split.
				HL1_1 = (DrawAreaHL - (tateynum - 1) * PPV - tateynum * (TitleH2 + CommentH + HL1_2) - UMr - DMr - txtHB - txtFB) / tateynum
				HL1_1_Inc_HB_FB = HL1_1 * cPageAttribute.GetnRatio(PageNumL + 1)
				' Nothing sits beside the photos, so each column gets an equal share of the width
				' after margins and PPH gaps.
				WL1 = (DrawAreaWL - LMr - RMr - (yokoxnum - 1) * PPH) / yokoxnum
				WL1_2 = WL1 / cPageAttribute.GetnRatio(PageNumL + 1)

				If HL1_1_Inc_HB_FB <= WL1 Then
					clsW = HL1_1_Inc_HB_FB
					clsH = HL1_1
				Else
					clsW = WL1
					clsH = WL1_2
				End If


				'横に並ぶとき、クラス数が複数の場合、PPVをいれる
				If tateynum > 1 Then DeltaHL2 = (DrawAreaHL - (tateynum * (clsH + TitleH2 + CommentH + HL1_2)) - txtHB - txtFB - UMr - DMr) / (tateynum - 1)
				If yokoxnum > 1 Then DeltaW1 = (DrawAreaWL - LMr - RMr - (yokoxnum * clsW)) / (yokoxnum - 1)

				'  左右の隙間は0とする
				If yokoxnum = 1 Then
					' A single column is centred horizontally.
					DeltamarginH = (DrawAreaWL - LMr - RMr - (clsW)) / 2
				Else
					DeltamarginH = 0
				End If


				If tateynum = 1 Then
					DeltamarginV = (DrawAreaHL - TitleH2 - CommentH - HL1_2 - UMr - DMr - txtHB - txtFB - clsH) / 2
				Else
					DeltamarginV = 0
				End If

				If tateynum = 1 Then
					DeltaHL2 = 0
				Else
					If tateynum = 2 And Round(DeltaHL2, 1) > Round(PPV * 2, 1) Then
						DeltaHL2 = CSng(DeltaHL2 / 2#)
						DeltamarginV = (DrawAreaHL - ((TitleH2 + CommentH + HL1_2 + clsH) * tateynum + DeltaHL2 * (tateynum - 1) + UMr + DMr + txtHB + txtFB)) / 2
					Else
						DeltaHL2 = DeltaHL2
					End If
					If DeltaHL2 < 0 Then DeltaHL2 = 0
				End If

				If yokoxnum = 1 Then
					DeltaW1 = 0
				Else
					' Unlike styles 1 and 2, two columns are always tightened when their gap
					' exceeds twice PPH.
					If yokoxnum = 2 And DeltaW1 > PPH * 2 Then
						DeltaW1 = CSng(DeltaW1 / 2#)
						DeltamarginH = (DrawAreaWL - LMr - RMr - (clsW * yokoxnum) - DeltaW1 * (yokoxnum - 1)) / 2
					Else
						DeltaW1 = DeltaW1
					End If
					If DeltaW1 < 0 Then DeltaW1 = 0
				End If

				'1枚の写真の基本幅を作る
				cPublicVar.AlbumPicWidthR = clsW / PicWw * CMillToPixelX

				HeaderW = yokoxnum * (clsW + DeltaW1) - DeltaW1

				If FlagHeaderR = True Then
					frmAlbum.TextHeader(1).SetBounds(LMr + DeltamarginH, UMr, HeaderW, txtHB - hbb1 * PicWw)
				End If

				newWidth = clsW + DeltaW1
				' A cell stacks title band, photo, gap and comment, followed by the row gap.
				newHeight = TitleH2 + clsH + CommentH + HL1_2 + DeltaHL2
				If cPublicVar.FlagTYArray Then
					For i = 1 To yokoxnum
						For j = 1 To tateynum
							newPicLeft = (i - 1) * newWidth + LMr + DeltamarginH
							' The title is placed at the cell top, the photo one title band lower,
							' and the comment HL1_2 below the photo's bottom edge.
							newPicTop = (j - 1) * newHeight + UMr + txtHB + DeltamarginV       'where the startting position to draw a image
							If FlagTitleR = True Then frmAlbum.ExTitle(((i - 1) * tateynum) + j - 1 + StartKosu).SetBounds(newPicLeft, newPicTop, clsW, TitleH2 - DeltaPTHV)
							newPicTop = newPicTop + TitleH2
							frmAlbum.ExPic(((i - 1) * tateynum) + j - 1 + StartKosu).SetBounds(newPicLeft, newPicTop, clsW, clsH)

							'Commentの位置
							If FlagCommentR = True Then
								newLineLeft = newPicLeft
								LinePosTop = newPicTop + clsH + HL1_2
								frmAlbum.ExComment(((i - 1) * tateynum) + j - 1 + StartKosu).SetBounds(newLineLeft, LinePosTop, clsW, CommentH)
							End If
						Next j
					Next
				Else
					For j = 1 To tateynum
						For i = 1 To yokoxnum
							newPicLeft = (i - 1) * newWidth + LMr + DeltamarginH
							newPicTop = (j - 1) * newHeight + UMr + txtHB + DeltamarginV
							If FlagTitleR = True Then frmAlbum.ExTitle(((j - 1) * yokoxnum) + i - 1 + StartKosu).SetBounds(newPicLeft, newPicTop, clsW, TitleH2 - DeltaPTHV)
							newPicTop = newPicTop + TitleH2
							frmAlbum.ExPic(((j - 1) * yokoxnum) + i - 1 + StartKosu).SetBounds(newPicLeft, newPicTop, clsW, clsH)

							'Commentの位置
							If FlagCommentR = True Then
								newLineLeft = newPicLeft
								LinePosTop = newPicTop + clsH + HL1_2
								frmAlbum.ExComment(((j - 1) * yokoxnum) + i - 1 + StartKosu).SetBounds(newLineLeft, LinePosTop, clsW, CommentH)
							End If
						Next i
					Next j

				End If

				'フッターの作成
				If FlagFooterR = True Then
					frmAlbum.TextFooter(1).SetBounds(LMr + DeltamarginH, DrawAreaHL - DMr - txtFB + hbb2 * PicWw, HeaderW, txtFB - hbb2 * PicWw)
				End If

			Case 4
				If FlagTitleR = True Then
					TitleH2 = cPageAttribute.GetTitleH(PageNumL + 1) * CMillToPixelY * PicWw + DeltaTCHV
				Else
					TitleH2 = 0
				End If


				'タイトルがあり、コメントがない場合
				If FlagCommentR = False And FlagTitleR = True Then
					TitleH2 = cPageAttribute.GetTitleH(PageNumL + 1) * CMillToPixelY * PicWw - DeltaTCHV
					DeltaTCHV = 0
				End If

				' HL1_2 is the gap between photo and the text below it. It is reserved when either
				' title or comment is shown.
				If FlagTitleR = False And FlagCommentR = False Then
					HL1_2 = 0
				Else '= True
					HL1_2 = cPageAttribute.GetPCV(PageNumL + 1) * CMillToPixelY * PicWw
					If HL1_2 < MinimumW Then HL1_2 = MinimumW
				End If


				HL1_1 = (DrawAreaHL - (tateynum - 1) * PPV - tateynum * (TitleH2 + CommentH + HL1_2) - UMr - DMr - txtHB - txtFB) / tateynum
				HL1_1_Inc_HB_FB = HL1_1 * cPageAttribute.GetnRatio(PageNumL + 1)
				WL1 = (DrawAreaWL - LMr - RMr - (yokoxnum - 1) * PPH) / yokoxnum
				WL1_2 = WL1 / cPageAttribute.GetnRatio(PageNumL + 1)

				If HL1_1_Inc_HB_FB <= WL1 Then
					clsW = HL1_1_Inc_HB_FB
					clsH = HL1_1
				Else
					clsW = WL1
					clsH = WL1_2
				End If


				'横に並ぶとき、クラス数が複数の場合、PPVをいれる
				If tateynum > 1 Then DeltaHL2 = (DrawAreaHL - (tateynum * (clsH + TitleH2 + CommentH + HL1_2)) - txtHB - txtFB - UMr - DMr) / (tateynum - 1)
				If yokoxnum > 1 Then DeltaW1 = (DrawAreaWL - LMr - RMr - (yokoxnum * clsW)) / (yokoxnum - 1)

				'  左右の隙間は0とする
				If yokoxnum = 1 Then
					DeltamarginH = (DrawAreaWL - LMr - RMr - (clsW)) / 2
				Else
					DeltamarginH = 0
				End If


				If tateynum = 1 Then
					DeltamarginV = (DrawAreaHL - TitleH2 - CommentH - HL1_2 - UMr - DMr - txtHB - txtFB - clsH) / 2
				Else
					DeltamarginV = 0
				End If

				If tateynum = 1 Then
					DeltaHL2 = 0
				Else
					If tateynum = 2 And Round(DeltaHL2, 1) > Round(PPV * 2, 1) Then
						DeltaHL2 = CSng(DeltaHL2 / 2#)
						DeltamarginV = (DrawAreaHL - tateynum * (clsH + TitleH2 + CommentH + HL1_2) - DeltaHL2 * (tateynum - 1) - txtHB - txtFB - UMr - DMr) / 2
					Else
						DeltaHL2 = DeltaHL2
					End If
					If DeltaHL2 < 0 Then DeltaHL2 = 0
				End If

				If yokoxnum = 1 Then
					DeltaW1 = 0
				Else
					If yokoxnum = 2 And DeltaW1 > PPH * 2 Then
						DeltaW1 = CSng(DeltaW1 / 2#)
						DeltamarginH = (DrawAreaWL - LMr - RMr - yokoxnum * clsW - DeltaW1 * (yokoxnum - 1)) / 2
					Else
						DeltaW1 = DeltaW1
					End If
					If DeltaW1 < 0 Then DeltaW1 = 0
				End If

				'1枚の写真の基本幅を作る
				cPublicVar.AlbumPicWidthR = clsW / PicWw * CMillToPixelX

				HeaderW = yokoxnum * (clsW + DeltaW1) - DeltaW1

				If FlagHeaderR = True Then
					frmAlbum.TextHeader(1).SetBounds(LMr + DeltamarginH, UMr, HeaderW, txtHB - hbb1 * PicWw)
				End If

				newWidth = (clsW + DeltaW1)
				newHeight = TitleH2 + clsH + CommentH + HL1_2 + DeltaHL2
				If cPublicVar.FlagTYArray Then
					For i = 1 To yokoxnum
						For j = 1 To tateynum
							newPicLeft = (i - 1) * newWidth + LMr + DeltamarginH
							newPicTop = (j - 1) * newHeight + UMr + txtHB + DeltamarginV       'where the startting position to draw a image
							' Here the photo comes first at the cell top, the title follows after
							' the photo plus HL1_2, and the comment follows one title band lower.
							frmAlbum.ExPic(((i - 1) * tateynum) + j - 1 + StartKosu).SetBounds(newPicLeft, newPicTop, clsW, clsH)
							newPicTop = newPicTop + clsH + HL1_2
							If FlagTitleR = True Then frmAlbum.ExTitle(((i - 1) * tateynum) + j - 1 + StartKosu).SetBounds(newPicLeft, newPicTop, clsW, TitleH2 - DeltaTCHV)

							'Commentの位置
							If FlagCommentR = True Then
								newLineLeft = newPicLeft
								LinePosTop = newPicTop + TitleH2
								frmAlbum.ExComment(((i - 1) * tateynum) + j - 1 + StartKosu).SetBounds(newLineLeft, LinePosTop, clsW, CommentH)
							End If
						Next j
					Next
				Else
					For j = 1 To tateynum
						For i = 1 To yokoxnum
							newPicLeft = (i - 1) * newWidth + LMr + DeltamarginH
							newPicTop = (j - 1) * newHeight + UMr + txtHB + DeltamarginV       'where the startting position to draw a image
							frmAlbum.ExPic(((j - 1) * yokoxnum) + i - 1 + StartKosu).SetBounds(newPicLeft, newPicTop, clsW, clsH)
							newPicTop = newPicTop + clsH + HL1_2
							If FlagTitleR = True Then frmAlbum.ExTitle(((j - 1) * yokoxnum) + i - 1 + StartKosu).SetBounds(newPicLeft, newPicTop, clsW, TitleH2 - DeltaTCHV)

							'Commentの位置
							If FlagCommentR = True Then
								newLineLeft = newPicLeft
								LinePosTop = newPicTop + TitleH2
								frmAlbum.ExComment(((j - 1) * yokoxnum) + i - 1 + StartKosu).SetBounds(newLineLeft, LinePosTop, clsW, CommentH)
							End If
						Next i
					Next j

				End If

				'フッターの作成
				If FlagFooterR = True Then
					frmAlbum.TextFooter(1).SetBounds(LMr + DeltamarginH, DrawAreaHL - DMr - txtFB + hbb2 * PicWw, HeaderW, txtFB - hbb2 * PicWw)
				End If

		End Select

		'コマ内のTextboxサイズ変更
		If FlagHeaderR = True Then
			'2013/04/21 続紙の処理
			'ヘッダー
			mesline = cPageAttribute.GetHeaderFontSize(PageNumL + 1)
			' The stored header font setting is turned into a size for the current PicWw and
			' passed through CheckFontSize before the new font is built.
			FontSize2 = GetFontSize(mesline, PicWw)

			''2012/07/13
			CheckFontSize(frmAlbum.TextHeader(1), FontSize2)

			FontName_Former = frmAlbum.TextHeader(1).Font

			' The current font name and style are kept and only the size changes. Setting
			' SelectionFont as well applies the size to the existing text.
			frmAlbum.TextHeader(1).Font = New Font(FontName_Former.Name, FontSize2, FontName_Former.Style)
			frmAlbum.TextHeader(1).SelectionFont = New Font(FontName_Former.Name, FontSize2, FontName_Former.Style)


		End If

		'フッターサイズ
		If FlagFooterR = True Then
			mesline = cPageAttribute.GetFooterFontSize(PageNumL + 1)
			FontSize2 = GetFontSize(mesline, PicWw)

			CheckFontSize(frmAlbum.TextFooter(1), FontSize2)

			FontName_Former = frmAlbum.TextFooter(1).Font
			frmAlbum.TextFooter(1).Font = New Font(FontName_Former.Name, FontSize2, FontName_Former.Style)
			frmAlbum.TextFooter(1).SelectionFont = New Font(FontName_Former.Name, FontSize2, FontName_Former.Style)
		End If

		If FlagTitleR = True Then

			mesline = cPageAttribute.GetTitleFontSize(PageNumL + 1)
			FontSize = GetFontSize(mesline, PicWw)

			' The size is checked against title 0, while the style is taken from this page's first
			' title and the name from the title font setting.
			CheckFontSize(frmAlbum.ExTitle(0), FontSize)
			FontName_Former = frmAlbum.ExTitle(StartKosu).Font
			' Every title on the page gets its own copy of one Font instance.
			f1 = New Font(GetFontNameArray(cPageAttribute.GetTitleFontName(PageNumL + 1)), FontSize, FontName_Former.Style)
			For i = StartKosu To kosu + StartKosu - 1
				With frmAlbum.ExTitle(i)
					.Font = New Font(f1, f1.Style)
					.SelectionFont = f1
					' Line spacing is recomputed for each title with the new font and the page
					' scale.
					SetLineSpace(frmAlbum.ExTitle(i), frmAlbum.PageScale, cPublicVar.TextBoxType.TitleType)
				End With
			Next
			f1.Dispose()
		End If

		If FlagCommentR = True Then

			'１行目からm_frmAlbum.ExComment(i).Lines(0) MaxLengthを取得する。
			GetCommentLineStrMaxLength(PageNumL + 1)

			mesline = cPageAttribute.GetCommentFontSize(PageNumL + 1)
			' The comment size comes from GetAlbumCommentFontSize with the first item index, not
			' from GetFontSize.
			FontSize = GetAlbumCommentFontSize(StartKosu, mesline)
			CheckFontSize(frmAlbum.ExComment(0), FontSize)
			FontName_Former = frmAlbum.ExComment(StartKosu).Font
			f1 = New Font(GetFontNameArray(cPageAttribute.GetCommentFontName(PageNumL + 1)), FontSize, FontName_Former.Style)
			For I = StartKosu To kosu + StartKosu - 1
				With frmAlbum.ExComment(I)
					.Font = New Font(f1, f1.Style)
					.SelectionFont = f1
				End With
				SetLineSpace(frmAlbum.ExComment(I), frmAlbum.PageScale, cPublicVar.TextBoxType.CommentType)
			Next
			f1.Dispose()
		End If
		' Stores the number of cells laid out on this page.
		frmAlbum.OldKosuR = tateynum * yokoxnum
		If FlagHeaderR = True Then
			With frmAlbum.TextHeader(1)
				.Visible = True
				' Character pitch is applied through each text box's window handle, passed as a
				' 32-bit value.
				SetTextCharacterPitch(.Handle.ToInt32())
				.Refresh()
			End With
		End If

		' Photos are raised first. Comments are raised afterwards, so they end up above the photos
		' in z-order.
		For i = StartKosu To StartKosu + kosu - 1
			With frmAlbum.ExPic(i)
				.Visible = True
				.BringToFront()
				.Refresh()
			End With
		Next
		If FlagTitleR = True Then
			For i = StartKosu To StartKosu + kosu - 1
				With frmAlbum.ExTitle(i)
					.Visible = True
					SetTextCharacterPitch(.Handle.ToInt32())
					.AllowDrop = True
				End With
			Next i
		End If

		If FlagCommentR = True Then
			For i = StartKosu To StartKosu + kosu - 1
				With frmAlbum.ExComment(i)
					.BringToFront()
					.Visible = True
					SetTextCharacterPitch(.Handle.ToInt32())
					.Refresh()
				End With
			Next

			' Mamezu are repositioned only when comments are shown and this page enables them.
			If cPageAttribute.GetMamezuShow(PageNumL + 1) Then
				SetMamezuPos(StartKosu, StartKosu + kosu - 1, PageNumL + 1, PicWw, 1, True)
			End If
		End If


		If FlagFooterR = True Then
			With frmAlbum.TextFooter(1)
				.Visible = True
				SetTextCharacterPitch(.Handle.ToInt32())
				.Refresh()
			End With
		End If

		With frmAlbum

			' The final positions of the panel, page-number label, stripe and page-number box are
			' saved into shared variables.
			currPagePanelTop2 = .PagePanel(1).Top
			currPagePanelLeft2 = .PagePanel(1).Left
			currLabelPageNumLeft2 = .LabelPageNum(1).Left
			currLabelPageNumTop2 = .LabelPageNum(1).Top
			currPageStripeLeft2 = .PageStripe(1).Left
			currPageStripeTop2 = .PageStripe(1).Top
		End With
		currtxtRightPageNumLeft1 = frmAlbum.txtRightPageNum.Left
		currtxtRightPageNumTop1 = frmAlbum.txtRightPageNum.Top


		' The scroll bars are raised last, so no page control covers them.
		If Ihsb.Visible = True Then
			Ihsb.BringToFront()
		End If

		If target.Visible = True Then
			target.BringToFront()
		End If

		' One ResumeLayout(False) for each counted suspension, then a single PerformLayout, so the
		' layout pass runs once with all bounds already set.
		For k = 1 To suspendCountR
			frmAlbum.PagePanel(1).ResumeLayout(False)
		Next
		frmAlbum.PagePanel(1).PerformLayout()
		' Because errors are skipped, this reset is reached even when a statement above failed.
		m_FlagDraw = False

	End Sub

End Module
