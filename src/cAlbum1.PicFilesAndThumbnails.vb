' Holds shared helpers for the album screen: paper dimensions, title and comment line heights
' converted from pixels, parsing of typed page ranges, dotted frame drawing, picture-extension
' checks, counting and freeing the pictures and GDI bitmap handles kept in module-level arrays,
' drive and form lookups, and moving the view to a page. The routines share module state rather
' than passing it in: PicArray, the per-tab tempAlbum arrays, ExPichBitmap, the header/footer logo
' info and m_PageNumL. Bitmap handles are always zeroed after DeleteObject so later cleanup passes
' skip them. SetExPichBitmapArray depends on freeing the old handles before it re-dimensions the
' array.
Option Strict Off
Option Explicit On
Partial Module cAlbum1
	
    '区切られたすべてのTempDataファイルを格納する配列
	
	'---------------------------------------------------------------------------------
	'　定義されている用紙サイズを取得する
	'---------------------------------------------------------------------------------
	Public Sub GetAlbumPaperSizeEx(ByVal tmpFlagPaperSize As Integer, ByVal tmFlagTY As Integer, ByRef paperW As Single, ByRef paperH As Single, Optional ByVal FlagMargin As Boolean = True)
		
		' The margin is subtracted once from each dimension, not once per side. Paper codes
		' outside 0–4 match no case, so paperW and paperH keep whatever the caller passed in.
		Dim tmpMargin As Single
		
		If FlagMargin = True Then
			Select Case tmpFlagPaperSize
				Case 0
					tmpMargin = 1
				Case 1
					tmpMargin = 1
				Case 2
					tmpMargin = 1
				Case 3
					tmpMargin = 0.5
				Case 4
					' For the user-defined size, the margin depends on the entered size, e.g. 300
					' tall gives a margin of 1, while 200 tall and 150 wide gives 0.5.
					If cPublicVar.mUserTate > 257 Or cPublicVar.mUserYoko > 182 Then
						tmpMargin = 1
					Else
						tmpMargin = 0.5
					End If
			End Select
		Else
			tmpMargin = 0
		End If
		
		' A tmFlagTY of 0 keeps the narrower side as the width, and any other value swaps the two
		' sides. For example, code 0 with tmFlagTY 1 and a margin of 1 gives a width of 296 and a
		' height of 209.
		Select Case tmpFlagPaperSize
			Case 0
				If tmFlagTY = 0 Then
					paperW = 210 - tmpMargin '幅
					paperH = 297 - tmpMargin '高さ
				Else
					paperW = 297 - tmpMargin '幅
					paperH = 210 - tmpMargin '高さ
				End If
			Case 1
				If tmFlagTY = 0 Then
					paperW = 297 - tmpMargin '幅
					paperH = 420 - tmpMargin '高さ
				Else
					paperW = 420 - tmpMargin '幅
					paperH = 297 - tmpMargin '高さ
				End If
			Case 2
				If tmFlagTY = 0 Then
					paperW = 257 - tmpMargin '幅
					paperH = 364 - tmpMargin '高さ
				Else
					paperW = 364 - tmpMargin '幅
					paperH = 257 - tmpMargin '高さ
				End If
				
			Case 3
				If tmFlagTY = 0 Then
					paperW = 182 - tmpMargin '幅
					paperH = 257 - tmpMargin '高さ
				Else
					paperW = 257 - tmpMargin '幅
					paperH = 182 - tmpMargin '高さ
				End If
			Case 4
				If tmFlagTY = 0 Then
					'ユ－ザー
					paperW = cPublicVar.mUserYoko - tmpMargin '幅
					paperH = cPublicVar.mUserTate - tmpMargin '高さ
				Else
					'ユ－ザー横
					paperW = cPublicVar.mUserTate - tmpMargin '幅
					paperH = cPublicVar.mUserYoko - tmpMargin '高さ
				End If
		End Select
	End Sub
	
	''' <summary>
	''' Builds a throwaway RichTextBoxEx only to get a Graphics, then measures one full-width
	''' character in the page's title font and size with TextRenderer. It adds 2 pixels of leading
	''' and converts with CPixelToMillY. For example, a 16-pixel glyph gives 18 × CPixelToMillY.
	''' </summary>
	Public Function GetTitleCharHeight(ByVal tmpPageNum As Integer) As Single
		
		Dim tmpFont As System.Drawing.Font = Nothing
		Dim tmpGraphics As System.Drawing.Graphics = Nothing
		Dim rtf As RichTextBoxEx
		Dim tmpHeight As Single
		
		Dim tmpLineHeight As Integer
		Dim tmpSize As System.Drawing.SizeF
		Dim extraLH As Integer
		Dim tmpFontName As String = String.Empty
		
		rtf = New RichTextBoxEx
		
		Dim titleSize As Single = cPageAttribute.GetTitleFontSize(tmpPageNum)
		Dim titleFont As Integer = cPageAttribute.GetTitleFontName(tmpPageNum)
		tmpFontName = mFontName.GetFontNameArray(titleFont)
		tmpFont = New System.Drawing.Font(tmpFontName, titleSize)
		
		tmpGraphics = rtf.CreateGraphics()
		tmpSize = System.Windows.Forms.TextRenderer.MeasureText(tmpGraphics, "あ", tmpFont)
		' Assigning to an Integer rounds the measured height to whole pixels before the padding is
		' added.
		tmpLineHeight = tmpSize.Height
		extraLH = 2
		tmpHeight = (tmpLineHeight + extraLH) * cPublicVar.CPixelToMillY
		'pixcel -> mm
		
		tmpFont.Dispose()
		' The Graphics comes from the control, so it is disposed before the control itself.
		tmpGraphics.Dispose()
		rtf.Dispose()
		
		GetTitleCharHeight = tmpHeight
		
	End Function
	
	''' <summary>
	''' Mirrors GetTitleCharHeight but reads the comment font and size, so changes to the measuring
	''' method should be made in both.
	''' </summary>
	Public Function GetCommentCharHeight(ByVal tmpPageNum As Integer) As Single
		
		Dim tmpFont As System.Drawing.Font = Nothing
		Dim tmpGraphics As System.Drawing.Graphics = Nothing
		Dim rtf As RichTextBoxEx
		Dim tmpHeight As Single
		
		Dim tmpLineHeight As Integer
		Dim tmpSize As System.Drawing.SizeF
		Dim extraLH As Integer
		Dim tmpFontName As String = String.Empty
		
		rtf = New RichTextBoxEx
		
		Dim commentSize As Single = cPageAttribute.GetCommentFontSize(tmpPageNum)
		Dim commentFont As Integer = cPageAttribute.GetCommentFontName(tmpPageNum)
		tmpFontName = mFontName.GetFontNameArray(commentFont)
		tmpFont = New System.Drawing.Font(tmpFontName, commentSize)
		
		tmpGraphics = rtf.CreateGraphics()
		tmpSize = System.Windows.Forms.TextRenderer.MeasureText(tmpGraphics, "あ", tmpFont)
		tmpLineHeight = tmpSize.Height
		extraLH = 2
		tmpHeight = (tmpLineHeight + extraLH) * cPublicVar.CPixelToMillY
		'pixcel -> mm
		
		tmpFont.Dispose()
		tmpGraphics.Dispose()
		rtf.Dispose()
		
		GetCommentCharHeight = tmpHeight
		
	End Function
	
	'入力されたページ範囲を解釈する
	Public Function DividePageRange(ByVal strPageRange As String, ByRef StartPageArray() As Integer, ByRef EndPageArray() As Integer) As Boolean
		
		Dim tmpstrPageRange As String
		Dim i As Integer
		
		Dim commaPosition As Integer
		Dim barPosition As Integer
		
		Dim strStartPageNum As String
        Dim strEndPageNum As String
		
		' Accepts comma-separated items, each either a number or "start-end", and writes one entry
		' per item into the parallel arrays. For example, "1-3,5" gives StartPageArray {1,5} and
		' EndPageArray {3,5}. Val turns non-numeric text into 0, and a range such as "7-3" is
		' stored without reordering. When the result is False, the arrays may already hold some
		' filled entries.
		tmpstrPageRange = strPageRange
		
		i = 0
		
		'文字数が０字ならFalseを返す
		If tmpstrPageRange.Length = 0 Then
			DividePageRange = False
			Exit Function
		End If
		'入力された文字列が,または－で終了した場合
		If tmpstrPageRange.Substring(tmpstrPageRange.Length - 1, 1) = "-" Or tmpstrPageRange.Substring(tmpstrPageRange.Length - 1, 1) = "," Then
			' Only one trailing separator is removed, so "1-" is treated as "1" and "4," as "4".
			tmpstrPageRange = tmpstrPageRange.Substring(0, tmpstrPageRange.Length - 1)
		End If
		'末尾を除いた後に文字が無ければFalseを返す
		If tmpstrPageRange.Length = 0 Then
			DividePageRange = False
			Exit Function
		End If
		'入力された文字列が,または－で開始した場合Falseを返す
		If tmpstrPageRange.Substring(0, 1) = "-" Or tmpstrPageRange.Substring(0, 1) = "," Then
			DividePageRange = False
			Exit Function
		End If
		'カンマと－の位置取得
		commaPosition = tmpstrPageRange.IndexOf(",")
		barPosition = tmpstrPageRange.IndexOf("-")
		
        '他の文字が無く、数字のみの場合
        If commaPosition = -1 And barPosition = -1 Then
            ' Case with a single page, e.g. "5": ReDim Preserve to index 0 leaves one element in
            ' each array, with Start and End both 5.
            ReDim Preserve StartPageArray(i)    ' 配列の領域を増やす
            ReDim Preserve EndPageArray(i)      ' 配列の領域を増やす
            StartPageArray(i) = Val(tmpstrPageRange)
            EndPageArray(i) = Val(tmpstrPageRange)
            DividePageRange = True
            Exit Function
        End If

		'"3-7"のパターン
		If commaPosition = - 1 And barPosition >= 0 Then
            ' A single range with no comma, e.g. "3-7", gives Start 3 and End 7. Anything with a
            ' second dash, e.g. "3-7-9", returns False.
            ReDim Preserve StartPageArray(i)    ' 配列の領域を増やす
            ReDim Preserve EndPageArray(i)      ' 配列の領域を増やす

			'－の前の文字列を取得し上記変数へ
			strStartPageNum = tmpstrPageRange.Substring(0, barPosition)
			StartPageArray(i) = Val(strStartPageNum)
			
			'－の後の文字列を取得し上記変数へ
			tmpstrPageRange = tmpstrPageRange.Substring(barPosition + 1)
			'さらに－があればFalseを返す
			barPosition = tmpstrPageRange.IndexOf("-")
			If barPosition <> - 1 Then
				DividePageRange = False
				Exit Function
			End If
			
			EndPageArray(i) = Val(tmpstrPageRange)
			DividePageRange = True
			Exit Function
		End If

        ' Each pass takes one item off the front of the remaining text. i is the index of that
        ' item, and the arrays grow with ReDim Preserve so earlier items survive.
        Do
            ' Whichever separator comes first decides the item type. In "1,3-5" the comma is at 1
            ' and the dash at 3, so "1" is taken as a single page and "3-5" remains.
            If commaPosition >= 0 And (barPosition = -1 Or commaPosition < barPosition) Then
                '"1,"のパターン
                ReDim Preserve StartPageArray(i)    ' 配列の領域を増やす
                ReDim Preserve EndPageArray(i)      ' 配列の領域を増やす
                '","の前の文字列を取得し上記変数へ
                strStartPageNum = tmpstrPageRange.Substring(0, commaPosition)
                StartPageArray(i) = Val(strStartPageNum)
                EndPageArray(i) = Val(strStartPageNum)
                '","の後の文字列を取得
                tmpstrPageRange = tmpstrPageRange.Substring(commaPosition + 1)
            Else
                '"1-"のパターン
                ReDim Preserve StartPageArray(i)    ' 配列の領域を増やす
                ReDim Preserve EndPageArray(i)      ' 配列の領域を増やす
                '"-"の前の文字列を取得し上記変数へ
                strStartPageNum = tmpstrPageRange.Substring(0, barPosition)
                StartPageArray(i) = Val(strStartPageNum)

                '"-"の後の文字列を取得しさらに","or"-"の位置を取得
                tmpstrPageRange = tmpstrPageRange.Substring(barPosition + 1)
                commaPosition = tmpstrPageRange.IndexOf(",")
                barPosition = tmpstrPageRange.IndexOf("-")
                '"1-3-"または"1,2-3-"のパターンはFalseを返す
                If commaPosition <> -1 And barPosition <> -1 And barPosition < commaPosition Then
                    DividePageRange = False
                    Exit Function
                    '"1-3-4"のパターンはFalseを返す
                ElseIf commaPosition = -1 And barPosition <> -1 Then
                    DividePageRange = False
                    Exit Function
                    '"1-3"のパターン
                ElseIf commaPosition = -1 Then
                    EndPageArray(i) = Val(tmpstrPageRange)
                    DividePageRange = True
                    Exit Function
                End If
                '"1-3,"のパターン
                strEndPageNum = tmpstrPageRange.Substring(0, commaPosition)
                EndPageArray(i) = Val(strEndPageNum)
                tmpstrPageRange = tmpstrPageRange.Substring(commaPosition + 1)
            End If

            '","取得後文字数が０ならTrueを返す
            If tmpstrPageRange = String.Empty Then
                DividePageRange = True
                Exit Function
            End If

            ' These positions are recomputed for the shortened text and decide the branch on the
            ' next pass.
            commaPosition = tmpstrPageRange.IndexOf(",")
            barPosition = tmpstrPageRange.IndexOf("-")

            'カンマ、－がない場合"1,3,5"のパターン（最終値）
            If commaPosition = -1 And barPosition = -1 Then
                ' A final bare number, as in the "5" of "1,3,5", is stored at the next index and
                ' ends the parse.
                i = i + 1
                ReDim Preserve StartPageArray(i)    ' 配列の領域を増やす
                ReDim Preserve EndPageArray(i)      ' 配列の領域を増やす
                StartPageArray(i) = Val(tmpstrPageRange)
                EndPageArray(i) = Val(tmpstrPageRange)
                DividePageRange = True
                Exit Function
            Else
                i = i + 1
            End If
        Loop
			
	End Function
	
	'指定領域に斜め線を描く
	Public Sub TrimDrawAlternateLine(ByVal pHDC As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
		
		'点線を描くためのペンを作成する(色は黒)
		
        Static CrossCount As Integer
		' CrossCount is Static, so it persists across calls. It moves the start of the top and
		' bottom edges one unit right on each call and wraps to 0 once X1 + CrossCount reaches X2.
		Dim nPen As Integer, oPen As Integer
		Dim lColor As Integer
		
		CrossCount = CrossCount + 1
		If X1 + CrossCount >= X2 Then
			CrossCount = 0
		End If
		
		lColor = cAlbum2.FromColor(System.Drawing.Color.Black)
        ' In GDI, pen style 2 is a dotted pen; here it is one unit wide and black.
        nPen = cAPIFunctions.CreatePen(2, 1, lColor) '1本の点線を作成する
        oPen = cAPIFunctions.SelectObject(pHDC, nPen)
		
		'----------------------------------------------
		'   指定領域に斜め線を描く
		'----------------------------------------------
		'細い線を設定する
		Dim tmpPaint As New Point
		
		' The top edge is drawn from the shifted start to the right and down the right side. A
		' clip region covering the whole rectangle plus 5 is then excluded, so the diagonal LineTo
		' back to (X1,Y1) paints nothing and only moves the current position. After the clip is
		' cleared, the remaining piece of the top edge is drawn.
		cAPIFunctions.MoveToEx(pHDC, X1 + CrossCount, Y1, tmpPaint)
		cAPIFunctions.LineTo(pHDC, X2, Y1)
		cAPIFunctions.LineTo(pHDC, X2, Y2)
        ' ExcludeClipRect takes integer coordinates, so the Single bounds are converted when they
        ' are passed.
        cAPIFunctions.ExcludeClipRect(pHDC, X1 - 5, Y1 - 5, X2 + 5, Y2 + 5)
		cAPIFunctions.LineTo(pHDC, X1, Y1)
		' Passing 0 to SelectClipRgn removes the whole clip region of the DC, including any clip
		' the caller had set, and the earlier clip is not restored.
		cAPIFunctions.SelectClipRgn(pHDC, 0)
		cAPIFunctions.LineTo(pHDC, X1 + CrossCount, Y1)
		
		' The bottom edge follows the same pattern. After the hidden move to (X1,Y1), the left
		' side is drawn down to Y2, and then the bottom piece up to the shifted start is drawn.
		cAPIFunctions.MoveToEx(pHDC, X1 + CrossCount, Y2, tmpPaint)
		cAPIFunctions.LineTo(pHDC, X2, Y2)
        cAPIFunctions.ExcludeClipRect(pHDC, X1 - 5, Y1 - 5, X2 + 5, Y2 + 5)
		cAPIFunctions.LineTo(pHDC, X1, Y1)
		cAPIFunctions.SelectClipRgn(pHDC, 0)
		cAPIFunctions.LineTo(pHDC, X1, Y2)
		cAPIFunctions.LineTo(pHDC, X1 + CrossCount, Y2)
		
		'生成したペンを削除
		cAPIFunctions.SelectObject(pHDC, oPen)
		' The previous pen is selected back first, because a pen must not be deleted while it is
		' still selected into the DC.
		cAPIFunctions.DeleteObject(nPen)
		
	End Sub
	
	'指定されたPicture Fileの拡張子が対象ファイルかどうか判別する
	Private Function IsValidPicFile(ByVal PicFileName As String) As Boolean
		
		Dim KAKUTYOSI As String
		
		' The Select below compares against upper-case extensions with a leading dot, so a match
		' needs the extension in that exact form.
		KAKUTYOSI = GetKAKUTYOSI(PicFileName)
		
		Select Case KAKUTYOSI
			Case ".JPG", ".JPEG"
				IsValidPicFile = True
			Case ".BMP"
				IsValidPicFile = True
			Case ".GIF"
				IsValidPicFile = True
			Case ".PNG"
				IsValidPicFile = True
			Case ".TIF", ".TIFF"
				IsValidPicFile = True
			Case Else
				IsValidPicFile = False
		End Select
		
	End Function

    ''' <summary>
    ''' Releases the whole array reference rather than clearing its elements.
    ''' </summary>
    Public Sub DeleteTempstrMyFileArray()
        '区切られたすべてのTempDataファイルを格納する配列を消去する
        TempstrMyFile = Nothing

    End Sub

    Private Function IsPicFileInTempPicArray(ByVal strFileName As String) As Boolean
        '指定されたピクチャーファイルが取り込みリストに存在するか確認する

        Dim i As Integer

        ' The scan starts at index 1, so slot 0 is never compared. The match ignores case, and the
        ' result stays False when no entry matches.
        For i = 1 To cDrawPicture.GetUbound(PicArray, 0)
            If Not strFileName Is Nothing And Not PicArray(i) Is Nothing Then
                If strFileName.ToLower = PicArray(i).ToLower Then
                    IsPicFileInTempPicArray = True
                    Exit Function
                End If
            End If
        Next

    End Function

    Public Function GetAlbumPicNum() As Integer
        '写真の取り込まれた数を返却する
        Dim i As Integer
        Dim TotalPicKosu As Integer

        TotalPicKosu = 0

        ' Counts from index 1. In VB, Nothing compares equal to String.Empty, so both empty and
        ' Nothing slots are skipped.
        For i = 1 To cDrawPicture.GetUbound(PicArray, 0)
            If PicArray(i) <> String.Empty Then
                TotalPicKosu = TotalPicKosu + 1
            End If
        Next

        GetAlbumPicNum = TotalPicKosu

    End Function

    Public Function DirectoryExists(ByVal sPath As String) As Boolean
        'ディレクトリの存在チェック
        Try
            ' In VB, Nothing = String.Empty is True, so a Nothing path also returns False here.
            If sPath = String.Empty Then
                DirectoryExists = False
                Exit Function
            End If

            If sPath.Length = 0 Then
                DirectoryExists = False
                Exit Function
            End If

            ' One trailing separator is removed before the check. Any exception is swallowed,
            ' which leaves the default return value of False.
            If sPath.Substring(sPath.Length - 1, 1) = cPublicVar.m_strPathSeparatorChar Then
                sPath = sPath.Substring(0, sPath.Length - 1)
            End If

            DirectoryExists = System.IO.Directory.Exists(sPath)

        Catch ex As System.Exception
            '当関数内では無視
        End Try

    End Function

    Public Function IsDriveReady(ByVal TargetDirPath As String) As Boolean
        'Driveのチェックして戻り値を返す関数
        Dim diina As System.IO.DriveInfo

        ' The path must be non-empty, because Substring on an empty or Nothing string throws and
        ' nothing here catches it.
        If TargetDirPath.Substring(TargetDirPath.Length - 1, 1) <> cPublicVar.m_strPathSeparatorChar Then
            TargetDirPath = TargetDirPath & cPublicVar.m_strPathSeparatorChar
        End If

        ' Paths that GetDriveType reports as Network, such as those starting with two separators,
        ' are returned as ready without being probed.
        If GetDriveType(TargetDirPath) <> System.IO.DriveType.Network Then
            'ドライブオブジェクトを生成
            diina = New System.IO.DriveInfo(TargetDirPath)
            'ドライブの準備状態の確認
            If diina.IsReady = True Then
                IsDriveReady = True
            Else
                IsDriveReady = False
            End If
        Else
            IsDriveReady = True
        End If

    End Function

    Public Function GetDriveType(ByVal sPath As String) As System.IO.DriveType
        '共有フォルダであればDriveType.Networkを返す

        Try
            If sPath <> String.Empty Then
                If sPath.Length >= 2 Then
                    ' A path that starts with two separator characters is treated as a network
                    ' share without any disk access.
                    If sPath.Substring(0, 2) = cPublicVar.m_strPathSeparatorChar & cPublicVar.m_strPathSeparatorChar Then
                        GetDriveType = System.IO.DriveType.Network
                        Exit Function
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        Dim diina As System.IO.DriveInfo

        ' If DriveInfo rejects the path for any reason, the result is NoRootDirectory instead of
        ' an exception.
        Try
            'ドライブオブジェクトを生成
            diina = New System.IO.DriveInfo(sPath)
            'DriveInfo.DriveTypeプロパティでドライブの種類を取得する
            GetDriveType = diina.DriveType
        Catch
            'ドライブがありません
            GetDriveType = System.IO.DriveType.NoRootDirectory
        End Try

    End Function

    Public Function GetTopLevelParent(ByVal hwnd As Integer) As Integer
        Dim currHwnd As Integer
        Dim hwndParent As Integer

        currHwnd = hwnd

        ' Walks up GetParent until it returns 0; with Option Strict Off, the Integer handle is
        ' tested as a Boolean. A window with no parent returns itself.
        Do
            hwndParent = GetParent(currHwnd)
            If hwndParent Then
                currHwnd = hwndParent
            End If
        Loop While hwndParent

        GetTopLevelParent = currHwnd

    End Function


    Public Sub RenewalPicPageViewSelectedNum()

        Dim i As Integer

        ' Only visible page-view boxes are repainted, and nothing is repainted unless the page
        ' view is shown.
        If m_FlagPageViewShow Then
            With My.Forms.frmAlbum
                For i = 0 To cDrawPicture.GetUbound(.PicPageView, 0)
                    If Not (.PicPageView(i) Is Nothing) Then
                        '表示されているページNoのピクチャーボックスを描画
                        If .PicPageView(i).Visible Then
                            .PicPageView(i).Refresh()
                        End If
                    End If
                Next
            End With
        End If
    End Sub

    Public Function IsFormShown(ByVal FormName As String) As Boolean
        'FormNameで指定されたフォームが起動中かどうか調べる
        Dim i As Integer

        Try
            'Formの数だけループ
            For i = System.Windows.Forms.Application.OpenForms.Count - 1 To 0 Step -1
                '指定されたフォーム名と一致すれば終了
                Dim strFormName As String = System.Windows.Forms.Application.OpenForms.Item(i).Name
                If (FormName.ToLower.Equals(strFormName.ToLower)) Then
                    IsFormShown = True
                    Exit Function
                End If
            Next
            '見つからなかった
            IsFormShown = False

        Catch
            IsFormShown = False
        End Try

    End Function

    Public Sub ShowIndicatedPage(ByVal tmpPageNum As Integer, Optional ByVal blnReset As Boolean = True, Optional ByVal blnShow As Boolean = True)
        'ページナビゲーターコントロール内を操作して、指定されたページに移動

        If LayoutType = cPublicVar.LayoutPage.SinglePage Then
            '1ページ表示の場合
            m_PageNumL = tmpPageNum
        ElseIf LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
            'So　ページの左右表示の場合
            If tmpPageNum Mod 2 = 1 Then
                m_PageNumL = tmpPageNum
            Else
                m_PageNumL = tmpPageNum - 1
            End If
        Else
            '見開き表示の場合

            Select Case tmpPageNum
                ' In spread display, page 1 maps to 0 and the last page maps to itself. Case 1 is
                ' checked first, so if the album has a single page the result is 0.
                Case 1
                    m_PageNumL = 0
                Case m_TotalpageNum
                    m_PageNumL = m_TotalpageNum
                Case Else
                    ' Otherwise even pages start a spread, so page 5 maps to 4 and page 6 stays 6.
                    If tmpPageNum Mod 2 = 0 Then
                        m_PageNumL = tmpPageNum
                    Else
                        m_PageNumL = tmpPageNum - 1
                    End If
            End Select
        End If

        If blnShow Then
            With My.Forms.frmAlbum
                ' Applies the layout first, then redraws the pictures, then updates the page label
                ' and refreshes the panel, all using the new m_PageNumL.
                .LayoutChange(True)
                PictureRenewal()
                .LabelPageNumShow(m_PageNumL, m_TotalpageNum)
                PagePanelRefresh()
            End With
        End If

    End Sub

    Public Sub GroupBoxDraw3DStyle(ByVal GroupBox1 As System.Windows.Forms.GroupBox, ByVal g As System.Drawing.Graphics)
        '指定されたGroupBoxを3D表示

        Dim group_box_label_size As System.Drawing.SizeF
        Dim create_offset_size As Integer

        ' The border's top is set at half the label height so the etched line passes through the
        ' middle of the text. For example, a 14-pixel label puts the top at 7 and makes the border
        ' the GroupBox height minus 7.
        group_box_label_size = g.MeasureString(GroupBox1.Text, GroupBox1.Font)
        If GroupBox1.Text <> String.Empty Then
            create_offset_size = group_box_label_size.Height / 2
        Else
            create_offset_size = 5
        End If
        ' The label area starting at x 5 is removed from the clip so the line does not cross the
        ' text. This exclusion stays on g after the method returns.
        g.ExcludeClip(New System.Drawing.Rectangle(5, 0, group_box_label_size.Width, group_box_label_size.Height))

        System.Windows.Forms.ControlPaint.DrawBorder3D(g, 0, create_offset_size, GroupBox1.Width, GroupBox1.Height - create_offset_size, System.Windows.Forms.Border3DStyle.Etched)

    End Sub

    Public Function GetAlbumHandle() As IntPtr
        'アルバムのウィンドウハンドルを返却

        Return New IntPtr(My.Forms.frmAlbum.Handle.ToInt32)

    End Function

    Private Sub InitialSetMamezuAlighH()

        Dim SLayOut As Short
        Dim SPicSheet As Short
        Dim SPaper As Short
        Dim Index As Integer  '2009/2/8追加

        With tmPageInfo(1)
            ' Loops over every combination of 10 papers, 4 layouts and 6 sheet counts (240 in
            ' total). It writes each combination into page 1 just before asking
            ' GetAlbumCommentSize about page 1, so page 1 is left holding the last combination.
            For SPaper = 0S To 9S
                For SLayOut = 0S To 3S
                    For SPicSheet = 0S To 5S
                        With tmPageInfo(1)
                            .tmLayoutStyle = SLayOut
                            .tmSelectedPicSheetNum = SPicSheet
                            .tmFlagSelectedPaper = SPaper
                            ' Pairs of paper codes share one size index, so 0,1→0 up to 8,9→4,
                            ' which is the same as SPaper \ 2.
                            Select Case SPaper
                                Case 0, 1

                                    Index = 0
                                Case 2, 3

                                    Index = 1
                                Case 4, 5

                                    Index = 2
                                Case 6, 7

                                    Index = 3
                                Case 8, 9

                                    Index = 4
                            End Select

                            Dim MamezuCommentSize As SizeF

                            Call CAlbumLayout.GetAlbumCommentSize(1, MamezuCommentSize, Index, True)
                            ' A zero width leaves the stored alignment unchanged. Otherwise a
                            ' height/width ratio of at least 0.75 sets 2, e.g. 60×80 gives 1.33,
                            ' and a ratio below that sets 1, e.g. 100×50 gives 0.5.
                            If MamezuCommentSize.Width > 0 Then
                                If MamezuCommentSize.Height / MamezuCommentSize.Width >= 0.75 Then
                                    cPublicVar.tmStyle(SLayOut, SPicSheet, SPaper).tmMamezuFont.tmAlignH = 2
                                Else
                                    cPublicVar.tmStyle(SLayOut, SPicSheet, SPaper).tmMamezuFont.tmAlignH = 1
                                End If
                            End If
                        End With
                    Next SPicSheet
                Next SLayOut
            Next SPaper
        End With

    End Sub

    Private Function GetTotalPicNum(ByVal Index As Integer) As Integer

        Dim i As Integer
        Dim TotalPicKosu As Integer

        TotalPicKosu = 0
        ' Counts only the listed pictures whose file exists on disk. The folder path is joined by
        ' plain concatenation, so it must already end with a separator.
        For i = 1 To cAlbumMultiShow.tempAlbumGetTotalKosu(Index, tempAlbumTotalpageNum(Index))
            If System.IO.File.Exists(tempAlbumTempDataFolderPath(Index) & tempAlbumPicArray(Index)(i)) Then
                TotalPicKosu = TotalPicKosu + 1
            End If
        Next

        GetTotalPicNum = TotalPicKosu

    End Function

    Private Function IsAlbumThumbBitmapEmpty(ByVal Index As Integer) As Boolean
        '全てのサムネイル画像が削除されているかどうか調べる
        Dim i As Integer

        ' An upper bound of -1 means the array has no elements, which counts as empty. Otherwise
        ' any nonzero handle from index 1 upward makes the result False.
        If cDrawPicture.GetUbound(tempAlbumThumbBitmap(Index), 0) = -1 Then
            IsAlbumThumbBitmapEmpty = True
        Else
            For i = 1 To cDrawPicture.GetUbound(tempAlbumThumbBitmap(Index), 0)
                If tempAlbumThumbBitmap(Index)(i).hBitmap <> 0 Then
                    IsAlbumThumbBitmapEmpty = False
                    Exit Function
                End If
            Next
            IsAlbumThumbBitmapEmpty = True
        End If

    End Function

    Public Sub DeleteAllAlbumThumbBitmap()
        Dim i As Integer

        '開かれているアルバムファイルの各画像配列をMultiShowDataから復元
        cAlbumMultiShow.AlbumMultiShowRestoreData(m_AlbumTabIndex)

        For i = 0 To cAlbumMultiShow.m_AlbumTabNum - 1
            DeleteAlbumThumbBitmap(i)
        Next

    End Sub

    Public Sub DeleteAlbumThumbBitmap(ByVal Index As Integer)
        Dim i As Integer

        'アルバムのサムネイル画像を格納したメモリを開放

        Try
            ' Each handle is zeroed after DeleteObject so a repeated call does not delete it
            ' twice. Any exception, such as a tab index with no array, is swallowed and ends the
            ' loop early.
            For i = 0 To cDrawPicture.GetUbound(tempAlbumThumbBitmap(Index), 0)
                If tempAlbumThumbBitmap(Index)(i).hBitmap <> 0 Then
                    cAPIFunctions.DeleteObject(tempAlbumThumbBitmap(Index)(i).hBitmap)
                    tempAlbumThumbBitmap(Index)(i).hBitmap = 0
                End If
                tempAlbumThumbBitmap(Index)(i).strFileName = String.Empty
            Next
        Catch ex As Exception
            '何もしない
        End Try

    End Sub

    Public Sub ResetHeaderFooterLogo()
        'ヘッダーとフッターのロゴ情報を初期化

        'ヘッダー
        m_HeaderFooterLogoInfo.HeaderLogoInfo.strFileName = String.Empty

        ' Each logo's handle is freed only when it is nonzero and is then zeroed.
        ' HeaderFooterRefresh runs last so the cleared logos are redrawn.
        If m_HeaderFooterLogoInfo.HeaderLogoInfo.hBitmap <> 0 Then
            cAPIFunctions.DeleteObject(m_HeaderFooterLogoInfo.HeaderLogoInfo.hBitmap)
            m_HeaderFooterLogoInfo.HeaderLogoInfo.hBitmap = 0
        End If

        'フッター
        m_HeaderFooterLogoInfo.FooterLogoInfo.strFileName = String.Empty

        If m_HeaderFooterLogoInfo.FooterLogoInfo.hBitmap <> 0 Then
            cAPIFunctions.DeleteObject(m_HeaderFooterLogoInfo.FooterLogoInfo.hBitmap)
            m_HeaderFooterLogoInfo.FooterLogoInfo.hBitmap = 0
        End If

        Call HeaderFooterRefresh()

    End Sub

    Public Sub DeleteExPichBitmap()
        Dim i As Integer

        For i = 0 To cDrawPicture.GetUbound(ExPichBitmap, 0)
            ' Only handles that IsExPichBitmapValid accepts are deleted, but every slot is zeroed
            ' either way.
            If IsExPichBitmapValid(ExPichBitmap(i).Handle) Then
                cAPIFunctions.DeleteObject(ExPichBitmap(i).Handle)
                ExPichBitmap(i).Handle = 0
            Else
                ExPichBitmap(i).Handle = 0
            End If
        Next
    End Sub

    Public Sub SetExPichBitmapArray()

        Dim tmpPageNum As Integer
        Dim tmpKosu As Integer

        '任意サイズの画像のハンドルを保存しておく配列に代入
        DeleteExPichBitmap()

        ' tmpPageNum holds the picture count of the left page. In two-page layouts the next page's
        ' count is added, so 4 and 3 give ReDim(6), which is 7 slots. In single-page layout a
        ' count of 0 gives an empty array.
        tmpPageNum = cPageAttribute.GetKosu(m_PageNumL)
        If LayoutType = cPublicVar.LayoutPage.SinglePage Then
            ReDim ExPichBitmap(tmpPageNum - 1)
        Else
            tmpKosu = cPageAttribute.GetKosu(m_PageNumL + 1)
            ReDim ExPichBitmap(tmpPageNum + tmpKosu - 1)
        End If

        'ハンドルを確実に削除
        DeleteExPichBitmap()

    End Sub

End Module
