' Renders album pictures for printing when their drawn objects use alpha blending.
' PicIncludeAlphaBlendObject reports whether a picture's text boxes, balloon lines, ellipses,
' rectangles or polygons include a blended object. MakePrintPictureWithAutoShape renders the photo
' and its objects at print scale into a 24-bit DIB section, which it returns through hBitmapDest.
' For the length of its object drawing loop it changes the module-level blend fields (target, page
' scale, adjust percentage, which objects to paint), and its Finally block resets them to their
' album defaults. SetObjectDrawOrderOnCaseHaveFlagTextBox places objects into Z-order slot arrays,
' which decide what is drawn and in what order.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Partial Module cVB_ReportObject
	
	''' <summary>
	''' Starts as MM_Album; it is switched to MM_Print only while MakePrintPictureWithAutoShape
	''' draws objects, then reset in its Finally block.
	''' </summary>
	Public m_AlphaBlendObjectTarget As EnumAlphaBlendObjectTarget = EnumAlphaBlendObjectTarget.MM_Album
	''' <summary>
	''' Set to MM_PrintAlphaBlendObject during the print drawing loop and reset to MM_NormalObject
	''' afterwards, even if drawing throws.
	''' </summary>
	Public m_PrintAlphaBlendObjectOrNot As EnumPrintAlphaBlendObjectOrNot = EnumPrintAlphaBlendObjectOrNot.MM_NormalObject
	''' <summary>
	''' Receives xRate during printing, e.g. 3 when a 400-wide canvas is rendered 1200 wide; it is
	''' not reset afterwards, so it keeps the last print scale.
	''' </summary>
	Public m_PrintAlphaBlendObjectPageScale As Single = 1 '写真サイズレートに対する印刷原稿サイズのレート（プリンタに送る時の原稿スケール)
	''' <summary>
	''' Reset to 100 after each print render; in between it holds either the paper or the PDF
	''' printer value.
	''' </summary>
	Public m_AlphaBlendAdjust As Single = 100 '背景と透過の色を%で表す
	''' <summary>
	''' These three per-output adjust values have no initializer, so each is 0 until assigned; the
	''' paper and PDF ones are copied into m_AlphaBlendAdjust by printer type.
	''' </summary>
	Public m_PaperPrinterAlphaBlendAdjust As Single
	Public m_PDFPrinterAlphaBlendAdjust As Single
    Public m_ExcelSaveAlphaBlendAdjust As Single
	
	'オブジェクト中に透過オブジェクトがあるときTrueを返す
	Public Function PicIncludeAlphaBlendObject(ByVal Index As Integer, ByVal PicNum As Integer, ByVal CP As cPrinterSetting.vbReportOutPut) As Boolean
		Dim objNum As Integer
		Dim i As Integer
		Dim objClass As Object
		
		' The checks below stop at the first blended object found, so later object kinds are not
		' examined once one matches.
		PicIncludeAlphaBlendObject = False
		' Excel save output and Index 1 are answered False at once, without looking at any object.
		If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then Exit Function
		If Index = 1 Then Exit Function
		
		'周辺テキストボックス
        objNum = cAlbumObjectArray.YokoTextBoxArray(Index, PicNum)
		For i = 1 To objNum
            ' Object keys are (PicNum - 1) * 1000 + i, so picture 3's second object has key
            ' "2002". The count array gives how many keys exist for this picture.
            objClass = cAlbumObjectDraw.m_colYokoTextBox(Index).Item(CStr((PicNum - 1) * 1000 + i))
			If objClass.FlagAlphaBlend Then
				objClass = Nothing
				PicIncludeAlphaBlendObject = True
				Exit Function
			End If
			objClass = Nothing
		Next 
		
		'補助線（ふきだし）
        objNum = cAlbumObjectArray.LineBalloonArray(Index, PicNum)
		For i = 1 To objNum
            objClass = cAlbumObjectDraw.m_colLineBalloon(Index).Item(CStr((PicNum - 1) * 1000 + i))
			If objClass.FlagAlphaBlend Then
				objClass = Nothing
				PicIncludeAlphaBlendObject = True
				Exit Function
			End If
			objClass = Nothing
		Next 
		
		'縦テキストボックス
        objNum = cAlbumObjectArray.TateTextBoxArray(Index, PicNum)
		For i = 1 To objNum
            objClass = cAlbumObjectDraw.m_colTateTextBox(Index).Item(CStr((PicNum - 1) * 1000 + i))
			If objClass.FlagAlphaBlend Then
				objClass = Nothing
				PicIncludeAlphaBlendObject = True
				Exit Function
			End If
			objClass = Nothing
		Next 
		
		'楕円
        objNum = cAlbumObjectArray.EllipseArray(Index, PicNum)
		For i = 1 To objNum
            objClass = cAlbumObjectDraw.m_colEllipse(Index).Item(CStr((PicNum - 1) * 1000 + i))
			If objClass.FlagAlphaBlend Then
				objClass = Nothing
				PicIncludeAlphaBlendObject = True
				Exit Function
			End If
			objClass = Nothing
		Next 
		
		'四角
        objNum = cAlbumObjectArray.RectArray(Index, PicNum)
		For i = 1 To objNum
            objClass = cAlbumObjectDraw.m_colRect(Index).Item(CStr((PicNum - 1) * 1000 + i))
			If objClass.FlagAlphaBlend Then
				objClass = Nothing
				PicIncludeAlphaBlendObject = True
				Exit Function
			End If
			objClass = Nothing
		Next 
		
		'多角形
        objNum = cAlbumObjectArray.PolygonArray(Index, PicNum)
		For i = 1 To objNum
            objClass = cAlbumObjectDraw.m_colPolygon(Index).Item(CStr((PicNum - 1) * 1000 + i))
			If objClass.FlagAlphaBlend Then
				objClass = Nothing
				PicIncludeAlphaBlendObject = True
				Exit Function
			End If
			objClass = Nothing
		Next 
	End Function
	
	'オートシェイプを含む写真を印刷する
	'strFilePath:イメージファイルのパス
	'sPicture:描画キャンバスの写真の大きさ
	'hBitmapDest    :    イメージハンドル
    Public Function MakePrintPictureWithAutoShape(ByVal strFilePath As String, ByRef hBitmapDest As Integer, ByVal sPicture As System.Drawing.SizeF, _
                                                  ByVal ScaleSizeF As System.Drawing.SizeF, ByVal PicNum As Integer) As Boolean
        Dim bWidth As Integer
        Dim bHeight As Integer
        Dim hBitmap As Integer
        Dim bmpEx As BitmapEx
        Dim hDC2 As Integer
        Dim hBMP As Integer
        Dim rectP As RECTEX
        Dim FileNotExist As Integer
        Dim ShapeFillSize As Integer
        Dim px As Integer
        Dim py As Integer
        Dim pw As Integer
        Dim ph As Integer
        Dim lBmWidth As Integer
        Dim lBmHeight As Integer
        Dim oldmode As Integer
        Dim lPicWidth As Integer
        Dim lPicHeight As Integer
        Dim sBMI As BITMAPINFO
        Dim lpBits As Integer
        Dim hBitmapMemDC As Integer
        Dim oGr As System.Drawing.Graphics = Nothing
        Dim newBitmap As System.Drawing.Bitmap = Nothing
        sBMI = New BITMAPINFO
        Try
            Dim tmpScaleX As Single
            Dim tmpScaleY As Single
            Dim itmpScaleY As Integer
            tmpScaleX = ScaleSizeF.Width
            tmpScaleY = ScaleSizeF.Height
            lPicWidth = CInt(sPicture.Width)
            lPicHeight = CInt(sPicture.Height)
            ' The working bitmap has the print-scale size from ScaleSizeF, not the canvas size
            ' sPicture; sPicture only sets the ratio xRate.
            newBitmap = New System.Drawing.Bitmap(CInt(tmpScaleX), CInt(tmpScaleY))
            oGr = System.Drawing.Graphics.FromImage(newBitmap)
            oGr.Clear(System.Drawing.Color.Black)
            ' While this HDC is held, the drawing goes through GDI; it must be released before the
            ' Bitmap is read again with GetHbitmap further down.
            hDC2 = CInt(oGr.GetHdc())
            If hDC2 = 0 Then
                If oGr IsNot Nothing Then
                    oGr.Dispose()
                    oGr = Nothing
                End If
                If newBitmap IsNot Nothing Then
                    newBitmap.Dispose()
                    newBitmap = Nothing
                End If
                Return False
            End If
            Dim i As Integer = PatBlt(hDC2, 0, 0, CInt(tmpScaleX), CInt(tmpScaleY), &HFF0062)
            ' If the PatBlt call reports failure (0), the whole canvas is painted with a white
            ' solid brush instead, so the background is white either way.
            If i = 0 Then
                ShapeFillSize = CreateSolidBrush(RGB(255, 255, 255))
                oldmode = SelectObject(hDC2, ShapeFillSize)
                SetRect(rectP, 0, 0, CInt(tmpScaleX), CInt(tmpScaleY))
                FillRect(CType(hDC2, IntPtr), rectP, ShapeFillSize)
                SelectObject(hDC2, oldmode)
                DeleteObject(ShapeFillSize)
            End If
            SetRect(rectP, 0, 0, CInt(tmpScaleX), CInt(tmpScaleY))
            Dim xRate As Single
            ' The width ratio is used for both axes below, so y positions and heights are also
            ' scaled by it. For example, canvas 400 wide and scale 1200 gives xRate 3, so px 10
            ' becomes 30.
            xRate = tmpScaleX / sPicture.Width
            ' DrawPic leaves hBitmap at 0 when nothing was loaded; in that case the photo step is
            ' skipped and only the background and objects are drawn.
            i = DrawPic(strFilePath, hBitmap, CInt(tmpScaleX), CInt(tmpScaleY), False, bHeight, bWidth, FileNotExist)
            If hBitmap Then
                i = GetBitmapObject(hBitmap, Marshal.SizeOf(GetType(BitmapEx)), bmpEx)

                lBmWidth = bmpEx.bmWidth
                lBmHeight = bmpEx.bmHeight
                '写真の表示エリアを求める
                GetPicRect(px, pw, py, ph, lBmWidth, lBmHeight, lPicHeight, lPicWidth)

                ' An offset below 1 on an axis makes the photo fill the whole canvas on that axis
                ' before size rate and alignment are applied.
                If px < 1 Then
                    px = 0 '写真は拡大
                    pw = lPicWidth
                End If
                If py < 1 Then
                    py = 0 '写真は拡大
                    ph = lPicHeight
                End If
                GetPicSizeRateLocation(px, py, pw, ph, lPicWidth, lPicHeight, m_PicSizeRates(PicNum), m_PicAlignH(PicNum), m_PicAlignV(PicNum))
                ' AndAlso keeps m_AlbumPicInfo from being indexed when PicNum is past its upper
                ' bound. A stretched picture ignores the computed rectangle and covers the full
                ' canvas.
                If GetUbound(m_AlbumPicInfo, 0) >= PicNum AndAlso m_AlbumPicInfo(PicNum).FlagPicStretch Then
                    px = 0
                    py = 0
                    pw = lPicWidth
                    ph = lPicHeight
                End If

                ' Rectangle values are in canvas units until here; multiplying by xRate moves them
                ' into the print-scale bitmap.
                px = CInt(px * xRate)
                py = CInt(py * xRate)
                pw = CInt(pw * xRate)
                ph = CInt(ph * xRate)
                If hBitmap Then
                    hBitmapMemDC = CreateCompatibleDC(hDC2)
                    hBMP = SelectObject(hBitmapMemDC, hBitmap)
                    ' itmpScaleY holds the previous stretch mode, which is restored right after
                    ' the StretchBlt.
                    itmpScaleY = SetStretchBltMode(hDC2, 4)
                    'ブラシの原点を設定
                    SetBrushOrgEx(hDC2, 0, 0, 0)
                    i = StretchBlt(hDC2, px, py, pw, ph, hBitmapMemDC, 0, 0, lBmWidth, lBmHeight, &HCC0020)
                    SetStretchBltMode(hDC2, itmpScaleY)
                    ' The original bitmap is selected back before the memory DC is deleted. The
                    ' loaded picture handle is then freed, because its pixels are now on the
                    ' canvas.
                    SelectObject(hBitmapMemDC, hBMP)
                    DeleteDC(hBitmapMemDC)
                    DeleteObject(hBitmap)
                    hBitmap = 0
                End If
            End If

            Dim objectnumber As Integer
            ' The highest Z order for this picture sizes the slot arrays: one slot per Z position,
            ' filled in order by MakeVBReportObjectDrawOrder.
            objectnumber = cAlbumObjectDraw.GetMaxZorder(0, PicNum)
            If objectnumber >= 1 Then
                Dim ObjectDrawOrderNum(objectnumber - 1) As Integer
                Dim ObjectDrawKind(objectnumber - 1) As mObjectCommon.EnumObjectSelect
                MakeVBReportObjectDrawOrder(PicNum, ObjectDrawOrderNum, ObjectDrawKind, cVB_ReportObject.EnumVBReportAlphaBlendTarget.MM_AlphaBlendPicture)
                mObjectCommon.m_OldImageKind = mObjectCommon.EnumImageKind.MM_API
                m_PrintAlphaBlendObjectOrNot = EnumPrintAlphaBlendObjectOrNot.MM_PrintAlphaBlendObject 'Picが透過オブジェクトを塗るとき透過対象であるオブジェクトは塗らない処理
                m_PrintAlphaBlendObjectPageScale = xRate '写真表示スケールに対する印刷原稿スケールのレート（描画対象に直接透過するので先にスケールをあててから描画）
                ' The adjust percentage depends on the printer: paper printers use the paper
                ' value, and every other device, such as a PDF printer, uses the PDF value.
                If IsPaperPrinter(frmAlbum.Handle.ToInt32, cPrinterSetting.PrinterDeviceName) = True Then
                    m_AlphaBlendAdjust = m_PaperPrinterAlphaBlendAdjust
                Else
                    m_AlphaBlendAdjust = m_PDFPrinterAlphaBlendAdjust
                End If

                m_AlphaBlendObjectTarget = EnumAlphaBlendObjectTarget.MM_Print

                Dim nn As Integer
                Try
                    ' Objects are drawn from slot 0 upward, so lower Z orders are painted first
                    ' and higher ones on top.
                    For nn = 0 To objectnumber - 1
                        cAlbumObjectDraw.GDIPlusDrawAlbumObjectByZorder(0, PicNum, oGr, hDC2, xRate, PicNum - 1, _
                                                                ObjectDrawOrderNum(nn), ObjectDrawKind(nn), rectP, 0, 0, True)
                    Next nn
                Finally
                    m_PrintAlphaBlendObjectOrNot = EnumPrintAlphaBlendObjectOrNot.MM_NormalObject   '全てのオブジェクトを描画する
                    m_AlphaBlendAdjust = 100
                    m_AlphaBlendObjectTarget = EnumAlphaBlendObjectTarget.MM_Album
                End Try
            End If

            sBMI.Initialize()
            ' The header is 24 bits with one plane and a positive height. A positive height makes
            ' the DIB bottom-up; its width and height match the print-scale canvas.
            sBMI.bmiHeader.biSize = Marshal.SizeOf(CObj(sBMI.bmiHeader))
            sBMI.bmiHeader.biBitCount = 24
            sBMI.bmiHeader.biHeight = CInt(tmpScaleY)
            sBMI.bmiHeader.biWidth = CInt(tmpScaleX)
            sBMI.bmiHeader.biPlanes = 1
            sBMI.bmiHeader.biCompression = 0
            ' On success this DIB section is handed to the caller through hBitmapDest and is not
            ' deleted here, so the caller owns it.
            hBitmapDest = CreateDIBSection(CType(hDC2, IntPtr), sBMI, 0, lpBits, 0, 0)
            If hBitmapDest = 0 Then
                oGr.ReleaseHdc(CType(hDC2, IntPtr))
                hDC2 = 0

                oGr.Dispose()
                oGr = Nothing
                newBitmap.Dispose()
                newBitmap = Nothing
                Return False
            End If
            Dim hImageMemDC As Integer
            Dim hBitmapDestMemDC As Integer
            hImageMemDC = CreateCompatibleDC(hDC2)
            hBitmapDestMemDC = CreateCompatibleDC(hDC2)
            ' The HDC is released and the Graphics disposed before GetHbitmap, so the copied
            ' bitmap includes everything drawn through hDC2.
            oGr.ReleaseHdc(CType(hDC2, IntPtr))
            hDC2 = 0

            oGr.Dispose()
            oGr = Nothing
            ' GetHbitmap makes a separate GDI bitmap. After that the managed Bitmap is no longer
            ' needed, and the copy is deleted once it has been blitted.
            hBitmap = CInt(newBitmap.GetHbitmap())
            newBitmap.Dispose()
            newBitmap = Nothing
            If hBitmap = 0 Then
                If oGr IsNot Nothing AndAlso hDC2 <> 0 Then oGr.ReleaseHdc(CType(hDC2, IntPtr))
                If newBitmap IsNot Nothing Then newBitmap.Dispose()
                newBitmap = Nothing
                DeleteObject(hBitmapDest)
                hBitmapDest = 0
                DeleteDC(hImageMemDC)
                DeleteDC(hBitmapDestMemDC)

                Return False
            End If
            Dim hOldHandle As Integer
            Dim hOldHandle2 As Integer
            hOldHandle = SelectObject(hImageMemDC, hBitmap)
            hOldHandle2 = SelectObject(hBitmapDestMemDC, hBitmapDest)
            i = PatBlt(hBitmapDestMemDC, 0, 0, CInt(tmpScaleX), CInt(tmpScaleY), &HFF0062)
            If i = 0 Then
                'バックグラウンドカラー
                SetRect(rectP, 0, 0, CInt(tmpScaleX), CInt(tmpScaleY))
                ShapeFillSize = CreateSolidBrush(RGB(255, 255, 255))
                oldmode = SelectObject(hBitmapDestMemDC, ShapeFillSize)
                FillRect(CType(hBitmapDestMemDC, IntPtr), rectP, ShapeFillSize)
                SelectObject(hBitmapDestMemDC, oldmode)
                DeleteObject(ShapeFillSize)
            End If
            ' The whole rendered canvas is copied one-to-one into the DIB section. Both DCs then
            ' get their original objects back before they are deleted.
            i = BitBlt(hBitmapDestMemDC, 0, 0, CInt(tmpScaleX), CInt(tmpScaleY), hImageMemDC, 0, 0, &HCC0020)
            SelectObject(hBitmapDestMemDC, hOldHandle2)
            DeleteDC(hBitmapDestMemDC)
            SelectObject(hImageMemDC, hOldHandle)
            DeleteDC(hImageMemDC)
            DeleteObject(hBitmap)
            hBitmap = 0
            Return True
        Catch ex As Exception
            ' On any exception, a DIB already created is deleted, the HDC is released if still
            ' held, and the GDI+ objects are disposed before returning False.
            If hBitmapDest Then
                DeleteObject(hBitmapDest)
            End If
            If hDC2 Then
                oGr.ReleaseHdc(CType(hDC2, IntPtr))
            End If
            If oGr IsNot Nothing Then
                oGr.Dispose()
            End If
            If newBitmap IsNot Nothing Then
                newBitmap.Dispose()
            End If
            Return False
        End Try
    End Function
	
	Private Sub SetObjectDrawOrderOnCaseHaveFlagTextBox(ByVal objClass As Object, ByVal objNum As Integer, ByRef ObjectDrawOrderNum() As Integer, ByRef ObjectDrawKind() As mObjectCommon.EnumObjectSelect, ByVal ObjType As mObjectCommon.EnumObjectSelect, ByVal VBReportAlphaBlendTarget As cVB_ReportObject.EnumVBReportAlphaBlendTarget, ByVal FlagAlphaBlend As Boolean)
		'FlagAlphaBlendの条件と異なるFlagAlphaBlendのオブジェクトは描画しない
		'FlagTextBoxShowを持たないクラスはオブジェクト常に描画
		'FlagTextBoxShowを持つクラスでFlagTextBoxShow=Trueならオブジェクト描画
		Dim objectnumber As Integer
		
		If FlagAlphaBlend = True Then 'First draw Alphablend ObjectArray
			If VBReportAlphaBlendTarget = EnumVBReportAlphaBlendTarget.MM_AlphaBlendPicture Then
                ' And binds tighter than Or, so the test means: blended, or not blended with
                ' FlagTextBoxShow False. Or and And do not short-circuit, so both properties are
                ' read on every object.
                If objClass.FlagAlphaBlend Or objClass.FlagAlphaBlend = False And objClass.FlagTextBoxShow = False Then
                    objectnumber = objClass.Zorder
                    ' Zorder is a 1-based slot: Zorder 3 writes slot 2. A slot past the array's
                    ' upper bound is skipped, and a later object with the same Zorder overwrites
                    ' an earlier one.
                    If objectnumber - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                        ObjectDrawOrderNum(objectnumber - 1) = objNum
                        ObjectDrawKind(objectnumber - 1) = ObjType
                    End If
                End If
			ElseIf VBReportAlphaBlendTarget = EnumVBReportAlphaBlendTarget.MM_AlphaBlendVBReportCanvas Then 
				' For the VBReport canvas, only objects with FlagTextBoxShow True get a slot, and
				' this is the same whether FlagAlphaBlend is True or False.
				If (objClass.FlagTextBoxShow) Then
					objectnumber = objClass.Zorder
					If objectnumber - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
						ObjectDrawOrderNum(objectnumber - 1) = objNum
						ObjectDrawKind(objectnumber - 1) = ObjType
					End If
				End If
			End If
		Else 'Next draw other ObjectArray
			If VBReportAlphaBlendTarget = EnumVBReportAlphaBlendTarget.MM_AlphaBlendPicture Then 
                'Beforeに続きのTextboxも描画するよう処理を追加
                If (objClass.FlagTextBoxShow = False) Then
                    objectnumber = objClass.Zorder
                    If objectnumber - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
                        ObjectDrawOrderNum(objectnumber - 1) = objNum
                        ObjectDrawKind(objectnumber - 1) = ObjType
                    End If
                End If
			ElseIf VBReportAlphaBlendTarget = EnumVBReportAlphaBlendTarget.MM_AlphaBlendVBReportCanvas Then 
				If (objClass.FlagTextBoxShow) Then
					objectnumber = objClass.Zorder
					If objectnumber - 1 <= GetUbound(ObjectDrawOrderNum, 0) Then
						ObjectDrawOrderNum(objectnumber - 1) = objNum
						ObjectDrawKind(objectnumber - 1) = ObjType
					End If
				End If
			End If
		End If
	End Sub
End Module
