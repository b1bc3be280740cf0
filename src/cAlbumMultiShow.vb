' Keeps each album group's settings, page records, picture lists and drawing objects in public
' per-group arrays, and reads them back for output and layout. A tab number becomes an array index
' through GetAlbumIndex. The page-based getters then pass the page number through
' GetOnCaseOfInvalidPageNum and read tempAlbumStyles using the page's layout style, picture sheet
' number, selected paper and that index. SetGroupOutPut fills m_GroupTabOutPut and stores the
' picture count in m_OutPutTotalPicNum. SATUEIBIOutPutExist and GetOutPutTotalPicNum read whatever
' group selection was last left in m_GroupTabOutPut.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports CustomTabControl
Imports System.Net.Sockets
Imports Excel = Microsoft.Office.Interop.Excel
Imports IxvoRia.cDrawPicture

Partial Module cAlbumMultiShow

	'設定情報一時保存用アルバム用変数

	'最後に開いていたタブ
	'新しくDOCを開く時にはDefaultの値を設定し
	'DocOpen時には開いたDOCを示す値を設定する。

	'タブの最大番号
	'新しくDOCを開く時にはDefaultの値を設定し
	'DocOpen時には開いたDOC以降のタブの数を設定する。
	Public m_AlbumTabNum As Integer

	'タブコントロールのタブ移動判定フラグ
	'新しくDOCを開く時またはDocOpen時にFalseを設定し
	'DocOpen時に設定された情報は広範囲で参照･変更される。
	'(Trueになる場所 frmAlbum.SetTabIndexをValChange=Trueをセットして呼んでいる箇所)
	'VB6でCDOで渡し値をByValにしていた為、タブ移動をするのはTrueがセットされる時である事を確認
	Public tempAlbumFlagTYArray() As Boolean

	'アルバムの現在選択されているタブ番号
	Public tempAlbumSelectedTabNum() As Integer

	'アルバムのＤＯＣ１の最終画像番号
	'アルバムのＤＯＣ１の最終画像ページに切り替えた時点（cValChage(=True)で
	'tmLayoutName1_Click、cIndexSearch、cPageSearchをcDisplay～をCallしている時
	'またはRtfTextChangeイベント内で）cPageIncInput、cPageDecInputで参照される
	Public tempAlbumLastPicNum() As Integer

	'Docの最終ページ番号

	'画面表示用紙サイズ選択フラグ
	'縦(cFlagTY=0)、横(cFlagTY=1)
	Public tempAlbumFlagPaperSize() As Integer

	'アルバムのメモ情報アルバムのＤＯＣ１の１ページタイトル文字列
	'  タイトル文字列(１ページ内一括タイトル,文字列)

	'ヘッダ、フッタアルバムのＤＯＣ１の１ページヘッダ文字列、フッタ文字列

	'縦４横３レイアウト
	'アルバムのＤＯＣ１の１ページRTFコメント文字列

	'アルバムのＤＯＣ１の１ページRTFタイトル文字列   タイトル文字列(１ページ内一括タイトル,文字列)

	'ヘッダ、フッタアルバムのＤＯＣ１の１ページRTFヘッダ文字列、RTFフッタ文字列

	'ページ情報（アルバム）

	Public tempAlbumPicInfo()() As cPublicVar.AlbumPicInfo

	'インデックスの出力サイズ
	Public tempAlbumIndexSize() As cPublicVar.EnumIndexSize

	Public tempAlbumIndexContents() As cPublicVar.EnumIndexContents

	'インデックスの文字種
	Public tempAlbumIndexFontName() As Integer

	'インデックスの太字選択フラグ
	Public tempAlbumIndexFontBold() As Boolean

	'インデックスの文字サイズ
	Public tempAlbumIndexFontSize() As Integer

	'インデックスの文字色
	Public tempAlbumIndexFontColorIndex() As Integer

	'写真添付画面用フィルダエリア画像配列（アルバム）

	'写真添付画面用見ひらきプレビュー画像のShowFlagフラグ配列（アルバム）
	Public tempAlbumMamezuShowArray()() As Boolean

	'写真添付画面用見ひらきプレビュー画像の大きさを表すフラグ配列（アルバム）
	Public tempAlbumMamezuSizeArray()() As cAlbumMamezuArray.EnumMamezuSize

	'アルバムの１ページの出力される見開き画像数（最大数）（アルバム）
	Public tempAlbumMaxMamezuNum() As Integer

	'選択されているメモシート番号
	Public tempAlbumSelectedPicSheetNum() As Integer

	'選択されている１枚製紙の番号
	Public tempAlbumFlagSelectedPaper() As Integer

	'上下左右のマージン（アルバム）
	Public tempAlbumLmargins(,) As Integer
	''' <summary>
	''' The right, top and bottom margins are separate two-dimensional arrays, so one margin set is
	''' spread across four arrays that are read at the same index pair.
	''' </summary>
	Public tempAlbumRmargins(,) As Integer
	Public tempAlbumUmargins(,) As Integer
	Public tempAlbumDmargins(,) As Integer

	'ページの情報を表す番号と番号を表示する位置を表す構造体
	Public tempAlbumNumberInfomations(,) As cPublicVar.NumberInformation

	'アルバムのページ番号の書式
	Public tempAlbumPageNumFormat() As String

	'アルバムのページ番号開始番号
	Public tempAlbumPageStartNum() As Integer

	'一覧表出力時に寸法枠を表示するフラグ
	Public tempAlbumOptWH() As Boolean

	'一覧表出力時に升目を表示するフラグ
	Public tempAlbumFlagKeisenShow() As Boolean

	'タイトルの表示状態が下記の時にタイトルを○で囲む（○で囲めない時は□で囲む）フラグ
	'１連番のみ、連番イコール図面標題、連番イコール図面標題＋図面番号
	Public tempAlbumFlagTitleShowRoundNumber() As Boolean

	''' <summary>
	''' Settings for appending a letter to picture numbers, kept per group: whether to attach it,
	''' the letter string, and whether it is lower case.
	''' </summary>
	Public tempAlbumFlagAttatchAlphabet() As Boolean
	Public tempAlbumstrAttatchingAlpabet() As String
	Public tempAlbumFlagAttatchAlphabetLowerCase() As Boolean

	'□番号と○番号のどちらを選択しているか示すフラグ
	'  ８－５改良 02/06/06
	Public tempAlbumFlagRoundNumberCircleOrEllipse() As Boolean

	'余白を設定する時に陰影を付ける場合フラグ
	Public tempAlbumFlagYohakuShow() As Boolean

	'タイトル＋連番／連番の場合 1:タイトルのみ、2:連番のみ
	Public tempAlbumTitleShowOneSelect() As mPicNum.EnumShowSelect

	'コメント＋連番の場合
	'  1:コメント、16:連番（これを複数選択可とする。今回は1,16のみだが、今後に
	'  対応して配列の添字として使えるよう２のベキ乗とする）
	Public tempAlbumCommentShowMultiSelect() As Integer

	Public tempAlbumShowSelectOrders(,) As mPicNum.EnumShowSelectOrder

	'ファイル出力拡張子
	Public tempAlbumFileExtention() As Integer

	''' <summary>
	''' Picture number format code, together with the strings placed on its left and right.
	''' </summary>
	Public tempAlbumPicNumFormat() As Integer
	Public tempAlbumstrPicNumFormatLeft() As String
	Public tempAlbumstrPicNumFormatRight() As String

	Public tempAlbumPicStartNum() As Integer  '画像用ページ番号開始番号

	Public tempAlbumPictureDateFormat() As Integer
	Public tempAlbumFlagDatePrefix() As Boolean
	Public tempAlbumstrDatePrefix() As String

	Public tempAlbumFlagTBSelect() As Boolean
	Public tempAlbumFlagPosition() As Integer

	Public tempAlbumTBSpace() As Integer
	Public tempAlbumLRSpace() As Integer

	Public tempAlbumNumFontName() As Integer
	Public tempAlbumNumFontSize() As Integer

	Public tempAlbumLayoutType() As cPublicVar.LayoutPage

	Public tempAlbumFlagStepByStepInput() As Boolean

	Public tempAlbumOptPicInfoIndex() As Integer
	Public tempAlbumOptInsertTargetIndex() As Integer

	Public tempAlbumSATUEIBIFormatIndex() As Integer
	Public tempAlbumCheckPrefixIndex() As Integer
	Public tempAlbumCheckSuffixIndex() As Integer

	Public tempAlbumstrPrefix() As String

	Public tempAlbumSATUEIBIArrangeIndex() As Integer
	Public tempAlbumstrFormat() As String

	Public tempAlbumAlphaBlend() As Single

	Public tempAlbumSATUEIBIFontNameIndex() As Integer
	Public tempAlbumSATUEIBIFlagFontBold() As Boolean
	Public tempAlbumSATUEIBIFontSizeIndex() As Integer
	Public tempAlbumSATUEIBIBackColorIndex() As Integer
	Public tempAlbumSATUEIBIFontColorIndex() As Integer
	'  ■8-46改良
	' 撮影年月日の書体、書体太さ、サイズの指定を可能にする
	Public tempAlbumSATUEIBIFlagFontBordered() As Boolean
	Public tempAlbumSATUEIBIFontBorderColorIndex() As Integer
	Public tempAlbumSATUEIBIFontBorderWeight() As Single

	'コメントの書き出し位置(True=左寄せ、False=センタリング)
	Public tempAlbumFlagCommentAlign() As Boolean

	'タイトル位置交番のフラグ(True=左寄せ、False=センタリング)
	Public tempAlbumFlagTCAlternated() As Boolean

	'アルバムの１ページに出力される画像数（最大数）
	Public tempAlbumMaxPicNum() As Integer

	'アルバムのサムネイル用軽量メモリー上の画像
	Public tempAlbumThumbBitmap()() As cPublicVar.AlbumThumbBitmap

	'片添付写真用
	Public tempAlbumPicSizeRates()() As cPicSizeRate.EnumPicSizeRate

	Public tempAlbumPicAlignH()() As mObjectCommon.nAlignH
	Public tempAlbumPicAlignV()() As mObjectCommon.nAlignV

	'アルバムのオブジェクト 20060719追加

	Public tempAlbumcolYokoTextBox()() As Hashtable = New Hashtable()() {}
	''' <summary>
	''' Each drawing-object kind is a jagged array of Hashtables, started as a zero-length array so
	''' the field is not Nothing before it is resized. SATUEIBIOutPutExist reads
	''' tempAlbumcolYokoTextBox(k)(0) by string tag, with k taken from GetAlbumIndex.
	''' </summary>
	Public tempAlbumcolTateTextBox()() As Hashtable = New Hashtable()() {}
	Public tempAlbumcolArrow()() As Hashtable = New Hashtable()() {}
	Public tempAlbumcolEllipse()() As Hashtable = New Hashtable()() {}
	Public tempAlbumcolRect()() As Hashtable = New Hashtable()() {}
	Public tempAlbumcolLine()() As Hashtable = New Hashtable()() {}
	Public tempAlbumcolBrackets()() As Hashtable = New Hashtable()() {}
	Public tempAlbumcolCurlyBrace()() As Hashtable = New Hashtable()() {} '20070726 ビルド100を検討 
	Public tempAlbumcolLeftBracket()() As Hashtable = New Hashtable()() {} '片括弧 追加 20070828
	Public tempAlbumcolClipPic()() As Hashtable = New Hashtable()() {}    '20070807Add
	Public tempAlbumcolLineBalloon()() As Hashtable = New Hashtable()() {}
	Public tempAlbumcolPolygon()() As Hashtable = New Hashtable()() {}
	Public tempAlbumcolPole()() As Hashtable = New Hashtable()() {}       '20071107Add
	Public tempAlbumcolGroup()() As Hashtable = New Hashtable()() {}      '20090721 add グループ化
	Public tempAlbumcolMeasure()() As Hashtable = New Hashtable()() {}
	Public tempAlbumcolLead()() As Hashtable = New Hashtable()() {}
	Public tempAlbumcolAddLine()() As Hashtable = New Hashtable()() {}

	'前回のタブコントロールのタブ番号
	Public m_OldTabIndex As Integer

	Public tempAlbumLayoutNames(,,,) As String

	Public tempAlbumPageNumL() As Integer

	Public tempAlbumChabgeIndex() As Integer

	Public tempFlagColStyle() As cPublicVar.EnumColStyle 'フラグ
	Public tempAlbumThumbNailSize() As cPublicVar.EnumAlbumThumbNailSize

	Public tempCol1TitleWidth() As Integer
	Public tempCol1CommentWidth() As Integer
	Public tempCol3TitleWidth() As Integer
	Public tempCol3CommentWidth() As Integer
	Public tempCol5TitleWidth() As Integer
	Public tempCol5CommentWidth() As Integer

	Public tempColPageLayoutNameWidth() As Integer 'ラベル

	'印字プレビュー表示方法(IMAGEを縮小するかOLEを縮小するか)フラグ
	'新しくDOCを開く時にはDefaultの値を設定し
	'DocOpen時には開いたDoc以降を示す値を設定する。
	Public tempFlagDisplayStyle() As cPublicVar.EnumDisplayStyle

	'グループ表題項目　****改良*****
	Public m_AlbumGroupName() As String
	Public tempAlbumTempDataFolderPath() As String

	'印刷したプリンタDevice名を取得
	Public tempPrinterDeviceName() As String
	'印刷したユーザー設定用紙のプリンタDevice名を取得
	Public tempUserPaperPrinterDeviceName() As String
	Public tempUserPaperName() As String 'ユーザー設定用紙名称
	Public tempDefaultUserPaperName() As String '初期表示設定用紙名称  8-44 指定可能最大紙サイズの縦横入替を行う

	Public tempUserTate() As Single
	Public tempUserYoko() As Single

	Public tempAlbumFlagPicAutoRotation() As Boolean '画像方向を自動調整するかどうか

	Public mP() As Integer ' ★＃１７Ｍ

	'１枚に出力される画像数
	Public m_OutPutTotalPicNum As Integer

	Private Const m_ItemHeight As Integer = 20

	'マウスが乗っているタブ番号(タブ選択を促す為のもの)
	Public m_MouseOnTabIndex As Integer = -1

	'** グループ時フォームの表示状態を記憶（フォーム間移動し、再表示防止するため） *****
	Public m_FlagfrmGroupTargetShown As Boolean = False

	''' <summary>
	''' Returns True as soon as any horizontal text box in any group marked for output has PicInfo
	''' set, and False otherwise. The result comes back as a boxed Boolean, because the return type
	''' is Object.
	''' </summary>
	Function SATUEIBIOutPutExist() As Object
		Dim lPicInfoFlagArray As Integer
		Dim YokoTextBox As cTextBox
		Dim i, ii, iii, j, jj, k As Integer
		Dim myTag As String

		' Only tabs flagged in m_GroupTabOutPut are scanned, so the result depends on the
		' selection SetGroupOutPut last made.
		For j = 0 To m_AlbumTabNum - 1
			If m_GroupTabOutPut(j) Then
				If j = m_AlbumTabIndex Then
					'押されたタブ番号と現在のタブ番号が等しい場合
					lPicInfoFlagArray = GetUbound(YokoTextBoxArray, 1)
					For ii = 1 To lPicInfoFlagArray
						i = YokoTextBoxArray(0, ii)
						For jj = 0 To i - 1
							' Tags are numbered in blocks of ObjectNumPerPic per column. With N
							' standing for that constant, column 1 box 1 is "1", column 1 box 2 is
							' "2", and column 2 box 1 is N+1.
							myTag = CStr((ii - 1) * cAlbumObjectArray.ObjectNumPerPic + jj + 1)
							YokoTextBox = CType(m_colYokoTextBox(0)(myTag), cTextBox)
							' A Hashtable returns Nothing for a missing key, so a tag with no
							' stored box is simply skipped.
							If YokoTextBox Is Nothing Then
							Else
								' The first box found with PicInfo ends the whole scan across all
								' groups.
								If YokoTextBox.PicInfo = True Then
									Return True
								End If
								YokoTextBox = Nothing
							End If
						Next jj
					Next ii
				Else
					' This is the saved copy of the same count row.
					' tempAlbumYokoTextBoxArray(k)(0)(ii) is the box count for column ii of the
					' group on tab j, whose album index is k.
					k = GetAlbumIndex(j)
					' Other tabs use the saved copy. Here the count row is its own array, so its
					' bound is read on dimension 0 rather than dimension 1.
					lPicInfoFlagArray = GetUbound(tempAlbumYokoTextBoxArray(k)(0), 0)
					For ii = 1 To lPicInfoFlagArray
						i = tempAlbumYokoTextBoxArray(k)(0)(ii)
						For jj = 0 To i - 1
							' Under Option Strict Off, the Integer result is converted implicitly
							' to the same decimal text that CStr gives on the live branch, so the
							' keys match.
							myTag = (ii - 1) * cAlbumObjectArray.ObjectNumPerPic + jj + 1
							YokoTextBox = CType(tempAlbumcolYokoTextBox(k)(0)(myTag), cTextBox)
							If YokoTextBox Is Nothing Then
							Else
								If YokoTextBox.PicInfo = True Then
									Return True
								End If
								YokoTextBox = Nothing
							End If
						Next jj
					Next ii
				End If
			End If
		Next j
		' Also reached when m_AlbumTabNum is 0 or no tab is flagged for output.
		Return False
	End Function

	'タイトルに連番を含めるかどうか
	Function TitleIncludePicNum(ByVal tmpTitleShowSelect As mPicNum.EnumShowSelect) As Boolean
		' True only for mm_OnlyPicNum; every other show-select value gives False.
		If tmpTitleShowSelect = mPicNum.EnumShowSelect.mm_OnlyPicNum Then
			TitleIncludePicNum = True
		Else
			TitleIncludePicNum = False
		End If
	End Function

	'コメントに連番を含めるかどうか
	Function CommentIncludePicNum(ByVal tmpCommentShowSelect As Integer) As Boolean
		' And binds tighter than Or, so this is (value = 3) Or (value And 16), and any nonzero
		' result counts as True. For example, 3 gives True, 17 gives True because 17 And 16 is 16,
		' and 1 gives False.
		If tmpCommentShowSelect = 3 Or tmpCommentShowSelect And 16 Then
			CommentIncludePicNum = True
		Else
			CommentIncludePicNum = False
		End If
	End Function

	'**
	'g_nTabNumが２以上で、自分でないグループが中身をもっている場合ダイアログ表示
	Function SetGroupOutPut(ByVal tmpOutPutTarget As cPublicVar.EnumOutPut) As Boolean
		' Stays True only if every tab other than the current one is blank according to
		' IsAlbumGroupBlank.
		Dim lFlagAllBlank As Boolean = True
		Dim lTargetGrp As Integer
		Dim lIndex As Integer

		m_FlagfrmGroupTargetShown = False

		For lIndex = 0 To m_AlbumTabNum - 1
			' The search stops at the first non-blank other group; one such group is enough to ask
			' the user.
			If lIndex <> m_AlbumTabIndex AndAlso IsAlbumGroupBlank(lIndex) = False Then lFlagAllBlank = False : Exit For
		Next

		If lFlagAllBlank = False Then
			' frmGroupTarget reads m_OutPutTarget while it is shown, so it is set before the
			' dialog opens.
			m_OutPutTarget = tmpOutPutTarget
			frmGroupTarget.ShowDialog()
			' Lets pending window messages run after the modal dialog closes, before the tab
			' switch below.
			System.Windows.Forms.Application.DoEvents()
			' On Cancel, m_FlagfrmGroupTargetShown stays False and m_OutPutTotalPicNum is not
			' recomputed.
			If m_ReturnDialog = Windows.Forms.DialogResult.Cancel Then Return False

			' Records that the dialog was shown, so later steps can avoid showing it again.
			m_FlagfrmGroupTargetShown = True

			' When only one group is chosen, the album moves to that group's tab so the output
			' matches the visible tab.
			If IsMultiGroup() = False Then
				'マルチグループでない場合は、現在のグループのタブへ移動
				For lIndex = 0 To m_AlbumTabNum - 1
					' Takes the first flagged tab. If none is flagged, lTargetGrp keeps its
					' initial value 0.
					If m_GroupTabOutPut(lIndex) = True Then lTargetGrp = lIndex : Exit For
				Next
				If m_AlbumTabIndex <> lTargetGrp Then
					' True is the ValChange argument; the field notes say a tab move happens only
					' when True is passed.
					frmAlbum.SetTabIndex(lTargetGrp, m_AlbumTabIndex, True)
				End If
			End If

		Else
			' With no other group holding content, the selection is reset so that only the current
			' tab is output, and no dialog appears.
			For lIndex = 0 To m_AlbumTabNum - 1
				m_GroupTabOutPut(lIndex) = False
			Next
			m_GroupTabOutPut(m_AlbumTabIndex) = True
		End If

		' Recomputed after the selection is final, so the count matches the groups flagged just
		' above.
		m_OutPutTotalPicNum = GetOutPutTotalPicNum()

		' True means output may go ahead; False is returned only on Cancel.
		SetGroupOutPut = True
	End Function

	''' <summary>
	''' Counts the non-empty picture entries of every flagged group. For example, a group holding
	''' "a", "" and "b" adds 2.
	''' </summary>
	Private Function GetOutPutTotalPicNum() As Integer
		Dim TotalPicNum As Integer = 0
		Dim lIndex As Integer
		Dim ii As Integer
		Dim lArrayIndex As Integer

		For lIndex = 0 To m_AlbumTabNum - 1
			If m_GroupTabOutPut(lIndex) = True Then
				lArrayIndex = GetAlbumIndex(lIndex)
				' Even the current tab is read from the saved tempAlbumPicArray, not from any live
				' list, so the count reflects what was last stored there.
				For ii = 0 To GetUbound(tempAlbumPicArray(lArrayIndex), 0)
					If tempAlbumPicArray(lArrayIndex)(ii) <> String.Empty Then
						TotalPicNum = TotalPicNum + 1
					End If
				Next
			End If
		Next

		GetOutPutTotalPicNum = TotalPicNum
	End Function

	'**** グループ表題のポップアップ表示 *****
	Function GetAlbumGroupName(ByVal Index As Integer) As String
		Try
			' A tab outside 0 to m_AlbumTabNum-1 gives an empty name without touching the array.
			If Index >= 0 And Index <= m_AlbumTabNum - 1 Then
				GetAlbumGroupName = m_AlbumGroupName(GetAlbumIndex(Index))
			Else
				GetAlbumGroupName = String.Empty
			End If
		Catch
			' Any failure in the lookup, including an index out of range after GetAlbumIndex, also
			' gives an empty name.
			GetAlbumGroupName = String.Empty
		End Try
	End Function

	''' <summary>
	''' Clamps a page number to page 0 when it is past the bound GetUbound reports for that group's
	''' page list. For example, with bound 4, page 7 becomes 0 and page 4 stays 4; a negative page
	''' is passed through unchanged.
	''' </summary>
	Private Function GetOnCaseOfInvalidPageNum(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
		If GetUbound(tempAlbumPageInfo(Index), 0) < PageNum Then
			Return 0  '例外用デフォルト
		Else
			Return PageNum
		End If
	End Function

	''' <summary>
	''' The style getters share one pattern: map the tab to its group index, clamp the page, then
	''' read tempAlbumStyles at the page's layout style, picture sheet number, selected paper and
	''' group index. Any exception is swallowed, so the caller gets the default value of the return
	''' type (False, 0 or the zero enum member).
	''' </summary>
	Public Function GetAlbumFlagHeader(ByVal Index As Integer, ByVal PageNum As Integer) As Boolean
		Try
			' Index is reassigned here, so GetOnCaseOfInvalidPageNum and every array below are
			' given the converted index, not the tab number.
			Index = GetAlbumIndex(Index)
			'１ページの選択されているタイプの版下				
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			'ヘッダ文字列出力フラグを取得する
			GetAlbumFlagHeader = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmFlagHeader
		Catch
		End Try
	End Function

	''' <summary>
	''' Same lookup as GetAlbumFlagHeader, reading FlagShow from the header logo information;
	''' returns False on any error.
	''' </summary>
	Public Function GetAlbumHeaderLogoFlagShow(ByVal Index As Integer, ByVal PageNum As Integer) As Boolean
		Try
			Index = GetAlbumIndex(Index)
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			'ヘッダロゴ画像表示フラグを取得する
			GetAlbumHeaderLogoFlagShow = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmHeaderLogoinfo.FlagShow
		Catch
		End Try
	End Function

	''' <summary>
	''' Same lookup, reading FlagShow from the footer logo information; returns False on any error.
	''' </summary>
	Public Function GetAlbumFooterLogoFlagShow(ByVal Index As Integer, ByVal PageNum As Integer) As Boolean
		Try
			Index = GetAlbumIndex(Index)
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			'フッタロゴ画像表示フラグを取得する
			GetAlbumFooterLogoFlagShow = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmFooterLogoinfo.FlagShow
		Catch
		End Try
	End Function

	''' <summary>
	''' Same lookup, reading the header logo height; returns 0 on any error.
	''' </summary>
	Public Function GetAlbumHeaderLogoHeight(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
		Try
			Index = GetAlbumIndex(Index)
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			'ヘッダロゴ画像高さを取得する
			GetAlbumHeaderLogoHeight = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmHeaderLogoinfo.LogoHeight
		Catch
		End Try
	End Function

	''' <summary>
	''' Same lookup, reading the header logo's horizontal alignment; returns the zero member of
	''' nAlignH on any error.
	''' </summary>
	Public Function GetAlbumHeaderLogoAlignH(ByVal Index As Integer, ByVal PageNum As Integer) As mObjectCommon.nAlignH
		Try
			Index = GetAlbumIndex(Index)
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			'ヘッダロゴ画像表示位置(水平)を取得する
			GetAlbumHeaderLogoAlignH = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmHeaderLogoinfo.AlignH
		Catch
		End Try
	End Function

	''' <summary>
	''' Same lookup, reading the header logo's vertical alignment; returns the zero member of
	''' nAlignV on any error.
	''' </summary>
	Public Function GetAlbumHeaderLogoAlignV(ByVal Index As Integer, ByVal PageNum As Integer) As mObjectCommon.nAlignV
		Try
			Index = GetAlbumIndex(Index)
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			'ヘッダロゴ画像表示位置(垂直)を取得する
			GetAlbumHeaderLogoAlignV = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmHeaderLogoinfo.AlignV
		Catch
		End Try
	End Function

	''' <summary>
	''' Same lookup, reading the footer logo height; returns 0 on any error.
	''' </summary>
	Public Function GetAlbumFooterLogoHeight(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
		Try
			Index = GetAlbumIndex(Index)
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			'フッタロゴ画像高さを取得する
			GetAlbumFooterLogoHeight = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmFooterLogoinfo.LogoHeight
		Catch
		End Try
	End Function

	Public Function GetAlbumFooterLogoAlignH(ByVal Index As Integer, ByVal PageNum As Integer) As mObjectCommon.nAlignH
		Try
			Index = GetAlbumIndex(Index)
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			'フッタロゴ画像表示位置(水平)を取得する
			GetAlbumFooterLogoAlignH = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmFooterLogoinfo.AlignH
		Catch
		End Try
	End Function

	Public Function GetAlbumFooterLogoAlignV(ByVal Index As Integer, ByVal PageNum As Integer) As mObjectCommon.nAlignV
		Try
			Index = GetAlbumIndex(Index)
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			'フッタロゴ画像表示位置(垂直)を取得する
			GetAlbumFooterLogoAlignV = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmFooterLogoinfo.AlignV
		Catch
		End Try
	End Function

	''' <summary>
	''' Takes no page number, because the paper-size flag is stored once per group; returns 0 if the
	''' lookup fails.
	''' </summary>
	Public Function GetAlbumFlagPaperSize(ByVal Index As Integer) As Integer
		Try
			Index = GetAlbumIndex(Index)
			'表示用の縦透視フラグを取得する
			GetAlbumFlagPaperSize = tempAlbumFlagPaperSize(Index)
		Catch
		End Try
	End Function

	''' <summary>
	''' Title output flag from the page's style entry; returns False on any error.
	''' </summary>
	Public Function GetAlbumFlagTitle(ByVal Index As Integer, ByVal PageNum As Integer) As Boolean
		Try
			Index = GetAlbumIndex(Index)
			'１ページの選択されているタイプの版下
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			'タイトル文字列出力フラグを取得する
			GetAlbumFlagTitle = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmFlagTitle
		Catch
		End Try
	End Function

	''' <summary>
	''' Comment output flag from the page's style entry; returns False on any error.
	''' </summary>
	Public Function GetAlbumFlagComment(ByVal Index As Integer, ByVal PageNum As Integer) As Boolean
		Try
			Index = GetAlbumIndex(Index)
			'１ページの選択されているタイプの版下				
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			'コメント文字列出力フラグを取得する
			GetAlbumFlagComment = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmFlagComment
		Catch
		End Try
	End Function

	Public Function GetAlbumFlagFooter(ByVal Index As Integer, ByVal PageNum As Integer) As Boolean
		Try
			Index = GetAlbumIndex(Index)
			'１ページの選択されているタイプの版下
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			'フッタ文字列出力フラグを取得する
			GetAlbumFlagFooter = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmFlagFooter
		Catch
		End Try
	End Function

	''' <summary>
	''' Vertical column count from the page's style entry; returns 0 on any error.
	''' </summary>
	Public Function GetAlbumTateNum(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
		Try
			Index = GetAlbumIndex(Index)
			'印刷された版下の写真の段組み数を取得する（縦方向）
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			GetAlbumTateNum = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmTatenum
		Catch
		End Try
	End Function

	''' <summary>
	''' Horizontal column count from the page's style entry; returns 0 on any error.
	''' </summary>
	Public Function GetAlbumYokoNum(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
		Try
			Index = GetAlbumIndex(Index)
			'印刷された版下の写真の段組み数を取得する（横方向）
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			GetAlbumYokoNum = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmYokonum
		Catch
		End Try
	End Function

	''' <summary>
	''' Decided only by the page's selected paper number, without reading tempAlbumStyles.
	''' </summary>
	Public Function GetAlbumFlagTY(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
		Try
			Index = GetAlbumIndex(Index)
			'１ページの選択されているタイプの版下
			PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

			Select Case tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper
				' Even paper numbers 0 to 8 are portrait and give 0; any other value, for example
				' 3 or 10, gives 1.
				Case 0, 2, 4, 6, 8
					GetAlbumFlagTY = 0      '縦の版下が選択されている場合
				Case Else
					GetAlbumFlagTY = 1      '横の版下が選択されている場合
			End Select
		Catch
		End Try
	End Function

	''' <summary>
	''' From here on the getters have no Try block, so a bad tab or page index raises an exception
	''' to the caller instead of returning a default.
	''' </summary>
	Function GetAlbumPhotoMin(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
		Index = GetAlbumIndex(Index)
		'縦の版下が選択されている場合
		'１ページの選択されているタイプの版下
		PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)
		GetAlbumPhotoMin = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmPhotoMin
	End Function

	Function GetAlbumnRatio(ByVal Index As Integer, ByVal PageNum As Integer) As Single
		'１ページのタイプの版下の写真とタイトルの幅の比率を取得する
		Index = GetAlbumIndex(Index)
		PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)
		GetAlbumnRatio = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmnRatio
	End Function

	Function GetAlbumPCH(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
		Index = GetAlbumIndex(Index)
		'コメントの幅の情報を取得する
		'１ページの選択されているタイプの版下
		PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)
		GetAlbumPCH = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmPCH
	End Function

	Function GetAlbumPicStyle1(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
		Index = GetAlbumIndex(Index)
		'写真と写真の下または横についているものも含めたテキストのフォント座標を取得する
		'１ページの選択されているタイプの版下
		PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

		GetAlbumPicStyle1 = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmPicFont.tmStyle1
	End Function

	''' <summary>
	''' The picture number indexes tempAlbumPicInfo directly, with no clamping like the page getters
	''' use, so it must be within that group's picture range.
	''' </summary>
	Function GetAlbumPicInfo(ByVal Index As Integer, ByVal tmpPicNum As Integer) As cPublicVar.AlbumPicInfo
		'指定されたタブインデックス、画像番号の画像情報を取得する
		Index = GetAlbumIndex(Index)
		GetAlbumPicInfo = tempAlbumPicInfo(Index)(tmpPicNum)
	End Function

	Function GetAlbumPCV(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
		'写真の上にテキストがついているオブジェクトの上からの距離を取得する
		Index = GetAlbumIndex(Index)
		PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

		GetAlbumPCV = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmPCV
	End Function

	''' <summary>
	''' Like GetAlbumPicInfo, this uses the picture number unclamped on the group's size-rate array.
	''' </summary>
	Function GetAlbumPicSizeRates(ByVal Index As Integer, ByVal tmpPicNum As Integer) As cPicSizeRate.EnumPicSizeRate
		Index = GetAlbumIndex(Index)
		GetAlbumPicSizeRates = tempAlbumPicSizeRates(Index)(tmpPicNum)
	End Function

	Function GetAlbumPicAlignH(ByVal Index As Integer, ByVal tmpPicNum As Integer) As mObjectCommon.nAlignH
		Index = GetAlbumIndex(Index)
		GetAlbumPicAlignH = tempAlbumPicAlignH(Index)(tmpPicNum)
	End Function

	Function GetAlbumPicAlignV(ByVal Index As Integer, ByVal tmpPicNum As Integer) As mObjectCommon.nAlignV
		Index = GetAlbumIndex(Index)
		GetAlbumPicAlignV = tempAlbumPicAlignV(Index)(tmpPicNum)
	End Function

	''' <summary>
	''' Stored once per group, so no page or picture number is needed.
	''' </summary>
	Function GetAlbumFlagPicAutoRotation(ByVal Index As Integer) As Boolean
		Index = GetAlbumIndex(Index)
		GetAlbumFlagPicAutoRotation = tempAlbumFlagPicAutoRotation(Index)
	End Function

	''' <summary>
	''' Picture output height from the page's style entry, using the same clamped-page lookup as the
	''' getters above.
	''' </summary>
	Function GetAlbumPPH(ByVal Index As Integer, ByVal PageNum As Integer) As Integer
		Index = GetAlbumIndex(Index)
		'写真の出力される高さを取得する
		'１ページの選択されているタイプの版下
		PageNum = GetOnCaseOfInvalidPageNum(Index, PageNum)

		GetAlbumPPH = tempAlbumStyles(tempAlbumPageInfo(Index)(PageNum).tmLayoutStyle, tempAlbumPageInfo(Index)(PageNum).tmSelectedPicSheetNum, tempAlbumPageInfo(Index)(PageNum).tmFlagSelectedPaper, Index).tmPPH
	End Function

End Module
