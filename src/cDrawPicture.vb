' Turns picture files into GDI bitmap handles, reads picture sizes, lays out text in the album's
' rich text boxes, measures screen resolution and DPI, and loads the option and layout settings
' files. DrawPic picks a decoder by extension. It tries the native JPEG or TIFF readers first;
' otherwise GethBitmapFromVBNET decodes with System.Drawing and passes the Bitmap to
' GetDrawPichBitmap, which builds a DIB section for its bit depth. Handles travel as 32-bit
' Integer values, and the rotation and 24-bit conversion steps delete the handle they replace.
' InitialSetting loads the layout file before the option file, and PublicVarInput copies from the
' tmStyle table that this load fills.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Drawing.Imaging


Module cDrawPicture

    ''' <summary>
    ''' These DLL entry points take file names as ANSI strings and return bitmap handles and
    ''' pointers through 32-bit Integer parameters. DrawPic treats a result of 0 from this call as
    ''' success. It passes its Boolean flags argument, which Visual Basic widens to 0 or -1.
    ''' Orientation comes back as the value that CheckJPEGOrientation then acts on.
    ''' </summary>
    Declare Function JPGPictureDraw Lib "albumjpegNET1.dll" Alias "JPEGGetPicture" (<MarshalAs(UnmanagedType.LPStr)> ByVal FileSTR As String, ByRef hBitmap As Integer, ByVal PicW As Integer, ByVal PicH As Integer, ByVal flags As Integer, ByRef bW As Integer, ByRef bH As Integer, ByRef bitCount As Integer, ByRef Orientation As Integer) As Integer
    Declare Function PointerOfInteger Lib "albumjpegNET1.dll" (ByRef intVal As Integer) As Integer
    Declare Function PointerOfByte Lib "albumjpegNET1.dll" (ByRef intVal As Byte) As Integer
    Declare Function JPGInfo Lib "albumjpegNET1.dll" Alias "GetPicInfo" (ByVal FileSTR As String, ByVal OffSet As Integer, ByVal Mode As Integer, ByRef Info As PictureInfo) As Integer
    Private strExifInfo As String
    Declare Function GetExifInfo Lib "albumjpegNET1.dll" Alias "GetExifInfomation" (ByVal FileSTR As String, ByRef strExif As String) As Integer
    Declare Function GetJPEGFileInfo Lib "albumjpegNET1.dll" Alias "GetJPEGFileInfomation" (ByVal FileSTR As String, ByRef strJPEGFile As String) As Integer
    Declare Function GetAnsiPtr Lib "albumjpegNET1.dll" Alias "GetAnsiPtr" (ByVal sString As String) As Integer

    ''' <summary>
    ''' DrawPic passes page -1 and TiffDrawPicByPage passes the caller's page number. Both callers
    ''' take a return of 0 as success, and DrawPic falls back to System.Drawing on any other result.
    ''' </summary>
    Declare Function MakeTiffhBitmap Lib "albumtif.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal FileName As String, ByRef hBitmap As Integer, ByVal page As Integer, ByRef Width As Integer, ByRef Height As Integer, ByRef bitCount As Integer, ByVal flags As Integer) As Integer '2010.01.13
    Declare Function GetTiffPageNum Lib "albumtif.dll" (ByVal FileName As String) As Integer
    Declare Function GetTiffPicInfo Lib "albumtif.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal FileName As String, ByRef Info As PictureInfo, ByVal page As Integer) As Integer
    Declare Function TiffOpen Lib "albumtif.dll" (ByVal FileName As String) As Integer
    Declare Function SaveAsTiffByPage Lib "albumtif.dll" (ByVal hBitmap As Integer, ByVal page As Integer, ByVal Res As Integer, ByVal flags As Integer) As Integer
    Declare Function TiffClose Lib "albumtif.dll" () As Integer

    Declare Function PNGInfo Lib "albumpng.dll" Alias "GetPNGInfo" (<MarshalAs(UnmanagedType.LPStr)> ByVal FileSTR As String, ByVal OffSet As Integer, ByVal Mode As Integer, ByRef Info As PictureInfo) As Integer

    Declare Function GetGIFSize Lib "albumpng.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal FileSTR As String, ByRef nWidth As Integer, ByRef nHeight As Integer) As Integer '2010.01.13
    ''' <summary>
    ''' GetPicSizeEx uses this for JPEG files whose path passes cCheckShiftJIS.CheckShiftJIS, and
    ''' uses the sizes it returns without checking them.
    ''' </summary>
    Declare Function GetJPGSize Lib "albumjpegNET1.dll" Alias "GetPicSizeInfo" (<MarshalAs(UnmanagedType.LPStr)> ByVal FileSTR As String, ByRef nWidth As Integer, ByRef nHeight As Integer) As Integer
    Declare Function GetJPEGOrientation Lib "albumjpegNET1.dll" (ByVal FileSTR As String) As Integer

    ' 規定の回転、反転関数
    Declare Function IsPointInPolygon Lib "albumtif.dll" (ByRef pointTarget As System.Drawing.Point, ByVal PtCount As Integer, ByRef aPoint As Point) As Integer

    ''' <summary>
    ''' As CheckJPEGOrientation uses them, the flips change the bitmap behind the handle they are
    ''' given. The rotations return a handle that takes the place of the input, and 0 is read as
    ''' failure. Width and height are passed in as zero there, and their outputs are not read.
    ''' </summary>
    Declare Function FlipHorizontal Lib "albumtif.dll" (ByVal hBitmap As Integer, ByRef iWidth As Integer, ByRef iHight As Integer) As Integer
    Declare Function FlipVertical Lib "albumtif.dll" (ByVal hBitmap As Integer, ByRef iWidth As Integer, ByRef iHight As Integer) As Integer
    Declare Function RotateAnyAngleEx Lib "albumtif.dll" Alias "RotateAnyAngle" (ByVal hBitmap As Integer, ByVal dAngle As Single, ByRef iWidth As Integer, ByRef iHight As Integer) As Integer
    Declare Function Rotate90 Lib "albumtif.dll" (ByVal hBitmap As Integer, ByRef iWidth As Integer, ByRef iHeight As Integer) As Integer
    Declare Function Rotate180 Lib "albumtif.dll" (ByVal hBitmap As Integer, ByRef iWidth As Integer, ByRef iHeight As Integer) As Integer
    Declare Function Rotate270 Lib "albumtif.dll" (ByVal hBitmap As Integer, ByRef iWidth As Integer, ByRef iHeight As Integer) As Integer
    ''' <summary>
    ''' Used where a positive-height DIB section, whose rows GDI stores bottom row first, is filled
    ''' from LockBits data that starts at the top row. lengthDest is the DWORD-aligned DIB row size,
    ''' lengthSrc is the GDI+ stride, and height is the row count.
    ''' </summary>
    Declare Function CopyMemoryUpSideDown Lib "albumtif.dll" (ByVal lpDest As Integer, ByVal lpSrc As IntPtr, ByVal lengthDest As Integer, ByVal lengthSrc As Integer, ByVal height As Integer) As Integer
    ''' <summary>
    ''' GetBitmapImage reads the palette pointer from this call and always hands it to FreePallet
    ''' afterwards, even when it is 0.
    ''' </summary>
    Declare Function GetBppPallet Lib "albumtif.dll" (ByVal hBitmap As Integer, ByRef bitCount As Integer, ByRef FlagColor As Boolean, ByRef lpPallet As Integer) As Integer
    Declare Function GetBitmapSize Lib "albumjpegNET1.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal FileSTR As String, ByRef nWidth As Integer, ByRef nHeight As Integer) As Integer
    Declare Function FreePallet Lib "albumtif.dll" (ByVal lpPallet As Integer) As Integer
    Declare Function GetCatalogThumbInfo Lib "albumjpegNET1.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal CatalogFilePath As String, ByRef ThumbNum As Integer, ByRef bW As Integer, ByRef bH As Integer) As Integer
    Declare Function CatalogFileUnMap Lib "albumjpegNET1.dll" () As Integer
    Declare Function GetAlbumCatalogThumbNail Lib "albumjpegNET1.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String, ByRef hBitmap As Integer, ByRef bW As Integer, ByRef bH As Integer) As Integer
    Declare Function ReadOpenAlbumCatalogFile Lib "albumjpegNET1.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFolderPath As String) As Integer

    ''' <summary>
    ''' Overloads the one-argument GetJPEGOrientation above with a different signature. Visual Basic
    ''' picks between the two by the argument list, so a call with a path and a ByRef Integer binds
    ''' to this declaration and its aliased export.
    ''' </summary>
    Declare Function GetJPEGOrientation Lib "albumjpegNET1.dll" Alias "GetOrientation" (<MarshalAs(UnmanagedType.LPStr)> ByVal FileSTR As String, ByRef Orientation As Integer) As Integer
    ''' <summary>
    ''' SubSampling reaches the DLL as the integer value of an EnumSubSampling member.
    ''' </summary>
    Declare Function SaveJpeg Lib "albumjpegNET1.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal pszFileName As String, ByVal hBitmap As Integer, ByVal ResX As Integer, ByVal Quality As Integer, ByVal SubSampling As EnumSubSampling) As Integer

    Public Const strDummyFileName As String = "zalrazozalrazo"

    ''' <summary>
    ''' Members take the default values 0, 1 and 2 in order, and that integer is what SaveJpeg
    ''' receives, so reordering them changes what the DLL is asked for.
    ''' </summary>
    Enum EnumSubSampling
        MM_411
        MM_422
        MM_444
    End Enum

    ''' <summary>
    ''' Members are numbered from 0 in declaration order and m_ProgressBarFrom stores one of them,
    ''' so inserting a member shifts the value of every member after it.
    ''' </summary>
    Enum ProgressBarFrom
        MM_PrintPreview
        MM_GPSSearch
        MM_ThumbNailResize
        MM_DownLoad
        MM_PicToFit
        MM_MakeAlbumThumbnail
        MM_ThumbAdded
        MM_MultiSelectedPicCopy
        MM_MultiSelectedPicCut
        MM_MultiSelectedPicPaste
        MM_MultiSelectedPicDelete
        MM_MultiSelectedPicProcess
        MM_GPSInfoDelete
        MM_AlbumAfterResize
        MM_ZipCompress
        MM_CompressResize
        MM_CopyFileForMakePanorama
        MM_AutoLevelAnalysis
        MM_AutoLevelCorrect
        MM_ExcelSave
    End Enum
    Public m_ReturnDialog As DialogResult
    Public m_ProgressBarFrom As ProgressBarFrom
    ''' <summary>
    ''' Fills one title, comment, header or footer box for the current page, then moves the
    ''' control's formatting rectangle to centre, raise or lower its text. Text comes from the
    ''' stored RTF array when an entry exists and strText is not empty; otherwise strText is written
    ''' plainly with the page's font settings. A tmpSize below 6, including the default -1, keeps
    ''' the box's current selection size or falls back to the page setting. CP = False skips the
    ''' final Refresh so callers can repaint once. Other TextBoxType values return without changing
    ''' the box.
    ''' </summary>
    Public Sub VerticalAlignment(ByVal strText As String, ByVal myText As RichTextBoxEx, ByVal Index As Integer, ByVal emType As TextBoxType, Optional ByVal tmpSize As Integer = -1, Optional ByVal CP As Boolean = True)
        ' The Nothing check has to run before the error trap below, because with the trap on, a
        ' missing box would not stop the method.
        If myText Is Nothing Then Exit Sub
        ' From here any runtime error resumes at the next statement, so a failing lookup or font
        ' call leaves the box partly formatted instead of raising to the caller.
        On Error Resume Next

        Dim i As Integer
        Dim align As nAlignV
        Dim nLinkFlag As Integer
        Dim nLinkThS As Integer
        Dim nTopPos As Integer
        Dim vCenterNormal As Integer
        Dim spacenormal As Integer
        Dim hWnd As Integer
        Dim FontHeightNormal As Integer
        Dim xPixelPitch As Integer
        Dim DMret As Integer
        Dim nZoomSw As Integer
        Dim Ret As Integer
        Dim nL As Integer
        Dim nT As Integer
        Dim nR As Integer
        Dim nB As Integer
        Dim lp2 As Integer
        Dim lpg As Graphics
        Dim amo As SizeF
        Dim RCW As Integer
        Dim MaxLine As Integer
        Dim nKosu As Integer
        Dim myRCW As Integer
        Dim start As Integer
        Dim rcL As Integer
        Dim rcR As Integer
        Dim rcT As Integer
        Dim rcB As Integer
        Dim ScrRCW As Integer
        Dim mFontSizeDD As Single
        Dim Sx As Integer
        Dim lpZoom As Integer
        Dim lpRC As RECTEx
        Dim lp2RC As RECTEx
        Dim myFontStyle As FontStyle
        Dim tmFSizeSingle As SizeF
        Dim tmFSizeSingleAWord As SizeF
        Dim strRTF As String
        Dim BoldFlg As Boolean

        ' Picks Sx, the page whose settings are used, plus MaxLine and start, which feed the array
        ' index worked out below. In double-page layout, page 0 uses page 1 and subtracts
        ' GetKosu(1) through start, and the last page uses m_TotalpageNum. Any other page sends
        ' indices below nKosu to m_PageNumL and the rest to m_PageNumL + 1. For example, with
        ' m_PageNumL 4, nKosu 3 and Index 5, Sx becomes 5 while MaxLine stays 4.
        If emType = TextBoxType.TitleType Or emType = TextBoxType.CommentType Then
            nKosu = GetKosu(m_PageNumL)
            Select Case LayoutType
                Case LayoutPage.SinglePage
                    Sx = m_PageNumL
                    MaxLine = Sx
                    start = 0
                Case Else
                    ' Select Case tests its cases in order, so if m_TotalpageNum were 0 the page-0
                    ' case would still win.
                    Select Case m_PageNumL
                        Case 0
                            Sx = 1
                            MaxLine = 1
                            start = GetKosu(1)
                        Case m_TotalpageNum
                            Sx = m_TotalpageNum
                            MaxLine = Sx
                            start = 0
                        Case Else
                            If Index < nKosu Then ' 部のタイトル
                                Sx = m_PageNumL
                            Else ' 章のタイトル
                                Sx = m_PageNumL + 1
                            End If
                            MaxLine = m_PageNumL
                            start = 0
                    End Select
            End Select
        Else
            ' Header and footer boxes come in pairs on a double page: Index 0 takes the settings
            ' of m_PageNumL and any other Index those of m_PageNumL + 1.
            If LayoutType = LayoutPage.SinglePage Then
                Sx = m_PageNumL
            Else
                If Index = 0 Then
                    Sx = m_PageNumL
                Else
                    Sx = m_PageNumL + 1
                End If
            End If
        End If
        ' The edge metrics serve as the left and right inset and the minimum top inset of the
        ' formatting rectangle; FontHeightNormal holds a border size, not a font height.
        xPixelPitch = GetSystemMetrics(SM_CXEDGE) ' SM_CXEDGE
        FontHeightNormal = GetSystemMetrics(SM_CYEDGE) ' SM_CYEDGE

        Select Case emType
            Case TextBoxType.CommentType
                ' Recomputes Sx for comments whatever LayoutType is. Page 0 maps to 1; otherwise
                ' Index against nKosu picks m_PageNumL or m_PageNumL + 1.
                If m_PageNumL = 0 Then
                    Sx = 1
                Else
                    If Index < nKosu Then ' 部のタイトル
                        Sx = m_PageNumL
                    Else ' 章のタイトル
                        Sx = m_PageNumL + 1
                    End If
                End If

                ' One-based index into RTFCommentArray: GetTotalKosu for MaxLine - 1, plus Index,
                ' minus start, plus 1. For example, a total of 12, Index 5 and start 0 give 18. On
                ' page 0, start = GetKosu(1) is subtracted.
                nLinkFlag = GetTotalKosu(MaxLine - 1) + Index - start + 1
                ' Sizes below 6 mean no size was requested. A box with a uniform selection font
                ' keeps that size. One whose SelectionFont is Nothing, as RichTextBox reports for
                ' a mixed-font selection, reverts to the page's comment size.
                If tmpSize < 6 Then
                    If Not myText.SelectionFont Is Nothing Then
                        mFontSizeDD = myText.SelectionFont.Size
                    Else
                        tmpSize = GetCommentFontSize(Sx)
                        ' GetCommentLineStrMaxLength is called for its effect, before
                        ' GetAlbumCommentFontSize, in both branches that compute a size; keep that
                        ' order if either call moves.
                        Call GetCommentLineStrMaxLength(Sx)
                        mFontSizeDD = GetAlbumCommentFontSize(Index, tmpSize)
                    End If
                Else
                    Call GetCommentLineStrMaxLength(Sx)
                    mFontSizeDD = GetAlbumCommentFontSize(Index, tmpSize)
                End If
                ' m_FlagText is raised for the whole rewrite and cleared again before this case
                ' exits. Any new exit path inside must clear it too.
                cAlbum1.m_FlagText = True

                ' GetUbound gives -1 for a missing array, so an absent RTFCommentArray or an index
                ' past its end sends the box down the plain-text path. An empty strText does the
                ' same even when RTF is stored.
                If nLinkFlag <= GetUbound(cPublicVar.RTFCommentArray) Then
                    If Not strText = String.Empty Then
                        strRTF = cPublicVar.RTFCommentArray(nLinkFlag)
                    Else
                        strRTF = String.Empty
                    End If
                Else
                    strRTF = String.Empty
                End If
                If Not strRTF = String.Empty Then
                    With myText
                        cAlbum1.SetRichTextSelFontAttri(myText, mFontName.GetFontNameArray(GetCommentFontName(Sx)), mFontSizeDD, GetCommentAlignH(Sx), GetFlagComment(Sx))
                        cAlbumLayout.SetLineSpace(myText, frmAlbum.PageScale, TextBoxType.CommentType)
                        cAlbum1.OutPutRTFCommentArray(myText, nLinkFlag, frmAlbum.PageScale)
                    End With
                Else

                    With myText
                        ' The caret position is saved before Text is replaced and put back
                        ' afterwards, so an edit in progress keeps its place; the old contents are
                        ' cleared before the new text goes in.
                        lp2 = .SelectionStart
                        .Text = String.Empty
                        .Text = strText
                        .Font = New Font(mFontName.GetFontNameArray(GetCommentFontName(Sx)), mFontSizeDD, FontStyle.Regular)
                        cAlbum1.SetRichTextSelFontInitialAttri(myText, mFontName.GetFontNameArray(GetCommentFontName(Sx)), mFontSizeDD, GetCommentAlignH(Sx), GetCommentFontBold(Sx), GetCommentULine(Sx), GetCommentFontColor(Sx), GetFlagComment(Sx)) '2010.02.22
                        cAlbumLayout.SetLineSpace(myText, frmAlbum.PageScale, TextBoxType.CommentType)


                        .SelectionStart = lp2
                    End With
                End If
                If CP = True Then myText.Refresh()
                cAlbum1.m_FlagText = False
                ' Comments leave here, so they never reach the formatting-rectangle steps at the
                ' end of the method.
                Exit Sub
            Case TextBoxType.TitleType

                If m_PageNumL = 0 Then
                    Sx = 1
                Else
                    If Index < nKosu Then ' 部のタイトル
                        Sx = m_PageNumL
                    Else ' 章のタイトル
                        Sx = m_PageNumL + 1
                    End If
                End If

                nLinkFlag = GetTotalKosu(MaxLine - 1) + Index - start + 1



                ' An explicit tmpSize, or the page's title size, goes through GetFontSize with
                ' frmAlbum.PageScale. A size read from SelectionFont is used unchanged.
                If tmpSize < 6 Then ' 通常のDrag&Dropアウト

                    If Not myText.SelectionFont Is Nothing Then
                        mFontSizeDD = myText.SelectionFont.Size
                    Else ' 基本設定に戻す時（ページの最適化も含む）

                        tmpSize = GetTitleFontSize(Sx)
                        mFontSizeDD = GetFontSize(tmpSize, frmAlbum.PageScale)
                    End If
                Else

                    mFontSizeDD = GetFontSize(tmpSize, frmAlbum.PageScale)
                End If
                cAlbum1.m_FlagText = True
                ' m_FlagWordWrap stays True only while the title size is fitted and is cleared
                ' just after.
                cPublicVar.m_FlagWordWrap = True

                ' Auto-size titles ignore the size chosen above and restart from the page's title
                ' size, then shrink it until the whole text fits on one line. An empty strText
                ' skips the fitting.
                If GetTitleAutoSize(Sx) Then
                    If Not strText = String.Empty Then
                        mFontSizeDD = GetTitleFontSize(Sx)
                        mFontSizeDD = GetFontSize(mFontSizeDD, frmAlbum.PageScale)
                        Select Case cPublicVar.LayoutStyle
                            Case 1, 2, 3
                                CheckFontSize(frmAlbum.ExTitle(0), mFontSizeDD)
                            Case 4, 5, 6
                                CheckFontSize(frmAlbum.ExTitle(0), mFontSizeDD)
                        End Select

                        With myText
                            lpg = .CreateGraphics
                            BoldFlg = GetTitleFontBold(Sx)
                            myFontStyle = FontStyle.Regular
                            ' WordWrap is turned off for fitted titles and stays off afterwards,
                            ' keeping the fitted text on a single line.
                            .WordWrap = False
                            If BoldFlg = True Then myFontStyle = myFontStyle Or FontStyle.Bold
                            Dim tmFRamFont As New Font(.Font.FontFamily, mFontSizeDD, myFontStyle)
                            ' Each pass measures the text and one "あ" in the trial font. The text
                            ' fits when its width is below the client width, minus both edge
                            ' insets, minus one such character. For example, a 300-pixel box with
                            ' 2-pixel edges and a 16-pixel character allows 280, so a 290-pixel
                            ' title at 12 pt is retried at 11.75 pt. The size drops by 0.25 pt per
                            ' pass, and the loop stops once it falls below 1.
                            Do
                                tmFSizeSingle = lpg.MeasureString(strText, tmFRamFont)
                                tmFSizeSingleAWord = lpg.MeasureString("あ", tmFRamFont)
                                If tmFSizeSingle.Width < (.ClientRectangle.Width - xPixelPitch * 2) - tmFSizeSingleAWord.Width Then
                                    Exit Do
                                End If
                                tmFRamFont.Dispose()
                                mFontSizeDD = mFontSizeDD - 0.25
                                If mFontSizeDD < 1 Then Exit Do
                                tmFRamFont = New Font(.Font.FontFamily, mFontSizeDD, myFontStyle)
                            Loop While tmFSizeSingle.Width >= (.ClientRectangle.Width - xPixelPitch * 2) - tmFSizeSingleAWord.Width
                            lpg.Dispose()

                            ' The fitted font becomes both the box font and the selection font, so
                            ' later reads of SelectionFont, including the height measurement at
                            ' the end of the method, see the fitted size.
                            .Font = tmFRamFont
                            .SelectionFont = tmFRamFont


                            cAlbumLayout.SetLineSpace(myText, frmAlbum.PageScale, TextBoxType.TitleType)
                            .Select()
                        End With
                    End If
                Else
                    ' Titles without auto-size keep word wrap on and may run over several lines,
                    ' which the vertical placement below accounts for through the line count.
                    myText.WordWrap = True
                    myText.Select()
                End If
                cPublicVar.m_FlagWordWrap = False
                ' A title for which cAlbum1.IsTitleRoundNumber reports True has both Text and Rtf
                ' cleared and the method returns, so it is neither filled nor vertically placed.
                If cAlbum1.IsTitleRoundNumber(nLinkFlag) = True Then
                    cAlbum1.m_FlagText = True
                    myText.Text = String.Empty
                    myText.Rtf = String.Empty
                    cAlbum1.m_FlagText = False
                    myText.Refresh()
                    Exit Sub
                End If
                cAlbum1.m_FlagText = True
                If nLinkFlag <= GetUbound(cPublicVar.RTFTitleArray) Then
                    If Not strText = String.Empty Then
                        strRTF = cPublicVar.RTFTitleArray(nLinkFlag)
                    Else
                        strRTF = String.Empty
                    End If
                Else
                    strRTF = String.Empty
                End If
                cAlbum1.m_FlagText = True
                If Not strRTF = String.Empty Then
                    With myText
                        cAlbum1.SetRichTextSelFontAttri(myText, mFontName.GetFontNameArray(GetTitleFontName(Sx)), mFontSizeDD, GetTitleAlignH(Sx), GetFlagTitle(Sx))
                        cAlbumLayout.SetLineSpace(myText, frmAlbum.PageScale, TextBoxType.TitleType)
                        cAlbum1.OutPutRTFTitleArray(myText, nLinkFlag, frmAlbum.PageScale)
                    End With
                Else
                    With myText
                        lp2 = .SelectionStart
                        .Text = String.Empty
                        .Text = strText
                        .Font = New Font(mFontName.GetFontNameArray(GetTitleFontName(Sx)), mFontSizeDD, FontStyle.Regular)
                        cAlbum1.SetRichTextSelFontInitialAttri(myText, mFontName.GetFontNameArray(GetTitleFontName(Sx)), mFontSizeDD, GetTitleAlignH(Sx), _
                                                               GetTitleFontBold(Sx), GetTitleULine(Sx), GetTitleFontColor(Sx), GetFlagTitle(Sx)) '2010.02.22
                        cAlbumLayout.SetLineSpace(myText, frmAlbum.PageScale, TextBoxType.TitleType)
                        .SelectionStart = lp2
                    End With
                End If
                cAlbum1.m_FlagText = False


                ' nLinkThS is the pixel gap counted between lines when the height of the text
                ' block is estimated below.
                nLinkThS = 2
                ' Alignment values above 2 make the method stop once the formatting rectangle has
                ' been reset to the top inset.
                align = GetTitleAlignV(Sx)

            Case TextBoxType.HeaderType

                If tmpSize < 6 Then ' 通常のDrag&Dropアウト

                    If Not myText.SelectionFont Is Nothing Then
                        mFontSizeDD = myText.SelectionFont.Size
                    Else ' 基本設定に戻す時（ページの最適化も含む）

                        tmpSize = GetHeaderFontSize(Sx)
                        mFontSizeDD = GetFontSize(tmpSize, frmAlbum.PageScale)
                    End If
                Else

                    mFontSizeDD = GetFontSize(tmpSize, frmAlbum.PageScale)
                End If

                cAlbum1.m_FlagText = True
                ' Header and footer RTF arrays are indexed directly by the page number Sx rather
                ' than by a combined box index.
                If Sx <= GetUbound(cPublicVar.RTFHeaderArray) Then
                    If Not strText = String.Empty Then
                        strRTF = cPublicVar.RTFHeaderArray(Sx)
                    Else
                        strRTF = String.Empty
                    End If
                Else
                    strRTF = String.Empty
                End If

                If Not strRTF = String.Empty Then
                    With myText
                        cAlbum1.SetRichTextSelFontAttri(myText, mFontName.GetFontNameArray(GetHeaderFontName(Sx)), mFontSizeDD, GetHeaderAlignH(Sx), GetFlagHeader(Sx))
                        cAlbumLayout.SetLineSpace(myText, frmAlbum.PageScale, TextBoxType.HeaderType)
                        cAlbum1.OutPutRTFHeaderArray(myText, Sx, frmAlbum.PageScale)
                    End With

                Else

                    With myText
                        lp2 = .SelectionStart
                        .Text = String.Empty
                        .Text = strText
                        .Font = New Font(mFontName.GetFontNameArray(GetHeaderFontName(Sx)), mFontSizeDD, FontStyle.Regular)
                        cAlbum1.SetRichTextSelFontInitialAttri(myText, mFontName.GetFontNameArray(GetHeaderFontName(Sx)), mFontSizeDD, GetHeaderAlignH(Sx), _
                                                               GetHeaderFontBold(Sx), GetHeaderULine(Sx), GetHeaderFontColor(Sx), GetFlagHeader(Sx)) '2010.02.22
                        cAlbumLayout.SetLineSpace(myText, frmAlbum.PageScale, TextBoxType.HeaderType)

                        .SelectionStart = lp2
                    End With
                End If
                cAlbum1.m_FlagText = False
                nLinkThS = 2
                align = GetHeaderAlignV(Sx)

            Case TextBoxType.FooterType


                If tmpSize < 6 Then ' 通常のDrag&Dropアウト
                    If Not myText.SelectionFont Is Nothing Then
                        mFontSizeDD = myText.SelectionFont.Size
                    Else ' 基本設定に戻す時（ページの最適化も含む）
                        tmpSize = GetFooterFontSize(Sx)
                        mFontSizeDD = GetFontSize(tmpSize, frmAlbum.PageScale)
                    End If
                Else

                    mFontSizeDD = GetFontSize(tmpSize, frmAlbum.PageScale)
                End If

                cAlbum1.m_FlagText = True
                If Sx <= GetUbound(cPublicVar.RTFFooterArray) Then
                    If Not strText = String.Empty Then
                        strRTF = cPublicVar.RTFFooterArray(Sx)
                    Else
                        strRTF = String.Empty
                    End If
                Else
                    strRTF = String.Empty
                End If

                If Not strRTF = String.Empty Then
                    With myText
                        cAlbum1.SetRichTextSelFontAttri(myText, mFontName.GetFontNameArray(GetFooterFontName(Sx)), mFontSizeDD, GetFooterAlignH(Sx), GetFlagFooter(Sx))
                        cAlbumLayout.SetLineSpace(myText, frmAlbum.PageScale, TextBoxType.FooterType)
                        cAlbum1.OutPutRTFFooterArray(myText, Sx, frmAlbum.PageScale)
                    End With
                Else
                    With myText
                        lp2 = .SelectionStart
                        .Text = String.Empty
                        .Text = strText
                        .Font = New Font(mFontName.GetFontNameArray(GetFooterFontName(Sx)), mFontSizeDD, FontStyle.Regular)
                        cAlbum1.SetRichTextSelFontInitialAttri(myText, mFontName.GetFontNameArray(GetFooterFontName(Sx)), mFontSizeDD, GetFooterAlignH(Sx), _
                                                               GetFooterFontBold(Sx), GetFooterULine(Sx), GetFooterFontColor(Sx), GetFlagFooter(Sx)) '2010.02.22
                        cAlbumLayout.SetLineSpace(myText, frmAlbum.PageScale, TextBoxType.FooterType)
                        .SelectionStart = lp2
                    End With
                End If
                cAlbum1.m_FlagText = False
                nLinkThS = 2
                align = GetFooterAlignV(Sx)
            Case Else
                Exit Sub
        End Select


        ' Only the right and bottom of the client rectangle are used below, since a client
        ' rectangle starts at 0,0.
        hWnd = myText.Handle.ToInt32
        lpZoom = GetClientRect(hWnd, lpRC)
        rcT = lpRC.intTop
        rcL = lpRC.intLeft
        rcR = lpRC.intRight
        rcB = lpRC.intBottom

        ' The rectangle is set once at the top inset before counting lines, so the control rewraps
        ' at its final width and the count matches the text as it will be shown.
        lp2RC.intTop = FontHeightNormal
        lp2RC.intLeft = xPixelPitch
        lp2RC.intRight = rcR - xPixelPitch
        lp2RC.intBottom = rcB + 1
        Ret = SendMessageRectangle(hWnd, EM_SETRECT, 0, lp2RC)

        ' EM_GETLINECOUNT reports one line for empty text; the floor of 1 keeps the height
        ' estimate positive if the call returns 0.
        RCW = SendMessageByRefInt(hWnd, EM_GETLINECOUNT, 0, 0) ' EM_GETLINECOUNT
        If RCW < 1 Then RCW = 1

        If align > 2 Then
            Exit Sub
        End If

        ' The estimated block height is the height of "A" in the selection font times the line
        ' count, plus nLinkThS for each gap. For example, a 20-pixel line and 3 lines give 60 + 4
        ' = 64. In a 100-pixel box nTopPos is then 36, so a centred block starts at 18, a bottom
        ' one at 36 minus the edge size, and a top one at the edge size.
        lpg = myText.CreateGraphics
        ' Only the selection font's name and size are carried over; bold and other styles are not
        ' part of the measurement.
        Dim amoFont As New Font(myText.SelectionFont.Name, myText.SelectionFont.Size)
        amo = TextRenderer.MeasureText(lpg, "A", amoFont)
        amoFont.Dispose()
        lpg.Dispose()
        vCenterNormal = amo.Height
        spacenormal = 2
        vCenterNormal = vCenterNormal * RCW
        vCenterNormal = vCenterNormal + nLinkThS * (RCW - 1)
        nTopPos = rcB - vCenterNormal


        ' When the text is taller than the box, nTopPos is 0 or less and every alignment falls
        ' back to the top inset.
        If nTopPos > 0 Then
            If align = nAlignV.mm_vCenter Then
                ' The Double from / is rounded on assignment to Integer with banker's rounding, so
                ' 35 / 2 gives 18 and 33 / 2 gives 16.
                lp2RC.intTop = nTopPos / 2
            ElseIf align = nAlignV.mm_vUp Then
                lp2RC.intTop = FontHeightNormal
            Else
                ' Bottom alignment keeps one edge size clear below the text, but never places the
                ' text above the top inset.
                If nTopPos - FontHeightNormal > 0 Then
                    lp2RC.intTop = nTopPos - FontHeightNormal
                Else
                    lp2RC.intTop = FontHeightNormal
                End If
            End If
        Else
            lp2RC.intTop = FontHeightNormal
        End If
        lp2RC.intLeft = xPixelPitch
        lp2RC.intRight = rcR - xPixelPitch
        lp2RC.intBottom = rcB + 1
        ' The second EM_SETRECT keeps the same insets and only moves the top edge; the bottom
        ' stays one pixel past the client area, as in the first call.
        Ret = SendMessageRectangle(hWnd, EM_SETRECT, 0, lp2RC)


        If CP = True Then myText.Refresh()
    End Sub

    ''' <summary>
    ''' Mode -1 asks for the current display mode, which GetDPI and IsDPINormal compare with
    ''' PrimaryMonitorSize. If EnumDisplaySettings fails, PrimaryMonitorSize itself is returned,
    ''' making that ratio 1.
    ''' </summary>
    Public Sub GetResolution(ByRef ScreenWidth As Integer, ByRef ScreenHeight As Integer)
        Dim intMode As Integer
        Dim lpDevMode As DEVMODE
        lpDevMode = New DEVMODE

        intMode = -1 ' ENUM_CURRENT_SETTINGS
        ' dmSize must hold the structure size before EnumDisplaySettings fills the structure.
        lpDevMode.dmSize = CShort(Marshal.SizeOf(lpDevMode))

        Dim i As Integer = EnumDisplaySettings(Nothing, intMode, lpDevMode)
        If i = 0 Then
            ScreenWidth = SystemInformation.PrimaryMonitorSize.Width
            ScreenHeight = SystemInformation.PrimaryMonitorSize.Height
            Exit Sub
        End If

        ScreenWidth = lpDevMode.dmPelsWidth
        ScreenHeight = lpDevMode.dmPelsHeight

    End Sub

    ''' <summary>
    ''' Enumerates display modes from index 0 until EnumDisplaySettings returns 0, and reports the
    ''' largest width and largest height seen. Values are appended before the result is tested, so
    ''' the structure's contents after the final call are included too. Widths and heights are
    ''' sorted separately, so the two maxima may come from different modes, for example 1920 from
    ''' one mode and 1200 from another.
    ''' </summary>
    Public Sub GetMaxScreenSize(ByRef MaxScreenWidth As Integer, ByRef MaxScreenHeight As Integer)
        Dim intMode As Integer
        Dim intCount As Integer
        Dim lpDevMode As DEVMODE
        lpDevMode = New DEVMODE
        intMode = 0

        Dim i As Integer
        Dim intArrayHeight() As Integer
        Dim intArrayWidth() As Integer = Nothing
        intArrayHeight = Nothing

        intCount = 0
        lpDevMode.dmSize = CShort(Marshal.SizeOf(lpDevMode))
        Do
            i = EnumDisplaySettings(Nothing, intMode, lpDevMode)
            ReDim Preserve intArrayWidth(intCount)
            ReDim Preserve intArrayHeight(intCount)
            intArrayWidth(intCount) = lpDevMode.dmPelsWidth
            intArrayHeight(intCount) = lpDevMode.dmPelsHeight
            intCount = intCount + 1
            intMode = intMode + 1

        Loop While Not i = 0

        If cDrawPicture.GetUbound(intArrayWidth) = -1 Then Exit Sub


        Array.Sort(intArrayWidth)
        Array.Sort(intArrayHeight)
        MaxScreenWidth = intArrayWidth(cDrawPicture.GetUbound(intArrayWidth))
        MaxScreenHeight = intArrayHeight(cDrawPicture.GetUbound(intArrayHeight))

    End Sub

    ''' <summary>
    ''' Divides the panel's DpiX by the DPI that GetDPI derives. Both ratios use DpiX, so with DpiX
    ''' 120 and derived values of 96 both come out at 1.25. The Single arguments are converted to
    ''' and from GetDPI's Integer parameters by Visual Basic's ByRef copy-back.
    ''' </summary>
    Public Sub GetDPIRatio(ByRef ratioX As Single, ByRef ratioY As Single)
        Dim imageDeviceX As Integer
        Dim monitorDPIY As Single
        Dim monitorDPIX As Single
        GetDPI(monitorDPIX, monitorDPIY)
        Dim lpg = frmAlbum.PageBackPanel.CreateGraphics
        imageDeviceX = lpg.DpiX
        lpg.Dispose()

        ratioX = imageDeviceX / monitorDPIX
        ratioY = imageDeviceX / monitorDPIY
    End Sub

    ''' <summary>
    ''' Scales the panel's DpiX by the ratio of the current display mode to PrimaryMonitorSize,
    ''' truncating with Int. For example, DpiX 96 with a 1920-pixel mode and a reported primary
    ''' width of 1536 gives 120. Both results start from DpiX; the vertical one uses the height
    ''' ratio.
    ''' </summary>
    Public Sub GetDPI(ByRef DPIX As Integer, ByRef DPIY As Integer)
        Dim DIP96DeviceX As Integer
        Dim lpg = frmAlbum.PageBackPanel.CreateGraphics
        DIP96DeviceX = lpg.DpiX
        lpg.Dispose()


        Dim ADIPY As Integer
        Dim ScreenWidth As Integer
        Dim ScreenHeight As Integer

        GetResolution(ScreenWidth, ScreenHeight)

        Dim ADIPX As Integer

        ADIPX = SystemInformation.PrimaryMonitorSize.Width
        ADIPY = SystemInformation.PrimaryMonitorSize.Height

        DPIX = Int(CSng(DIP96DeviceX) * CSng(ScreenWidth) / ADIPX)
        DPIY = Int(CSng(DIP96DeviceX) * CSng(ScreenHeight) / ADIPY)

    End Sub

    ''' <summary>
    ''' Returns True only when the panel's DpiX is 96 or less and PrimaryMonitorSize is at least as
    ''' wide as the current mode; both ratios are then 100. Above 96 DPI, the ratio is DpiX over 96
    ''' scaled by current over maximum mode size, times 100, so DpiX 144 at full resolution gives
    ''' 150. At 96 DPI or less with a smaller reported size, the ratio is mode size over reported
    ''' size, for example 1920 over 1536 gives 125.
    ''' </summary>
    Public Function IsDPINormal(ByRef ratioX As Single, ByRef ratioY As Single) As Boolean
        Dim DPIDeviceX As Integer
        Dim DPIDeviceY As Integer

        Dim ADIPY As Integer
        Dim ADIPX As Integer
        Dim ScreenWidth As Integer
        Dim ScreenHeight As Integer

        Dim PerfectScreenWidth As Single
        Dim PerfectScreenHeight As Single


        Dim lpg = frmAlbum.PageBackPanel.CreateGraphics
        DPIDeviceX = lpg.DpiX
        DPIDeviceY = lpg.DpiY
        lpg.Dispose()

        GetResolution(ScreenWidth, ScreenHeight)

        If DPIDeviceX > 96 Then
            Dim MaxScreenWidth As Integer
            Dim MaxScreenHeight As Integer

            GetMaxScreenSize(MaxScreenWidth, MaxScreenHeight)

            ' Below the largest mode the reference shrinks: at 1280 of a 1920 maximum it is 64, so
            ' DpiX 120 gives a ratio of 187.5.
            PerfectScreenWidth = 96 * ScreenWidth / MaxScreenWidth
            PerfectScreenHeight = 96 * ScreenHeight / MaxScreenHeight

            ratioX = DPIDeviceX / PerfectScreenWidth * 100
            ratioY = DPIDeviceY / PerfectScreenHeight * 100

            Return False
        Else
            ADIPX = SystemInformation.PrimaryMonitorSize.Width
            ADIPY = SystemInformation.PrimaryMonitorSize.Height
            If ADIPX >= ScreenWidth Then
                ratioX = 100
                ratioY = ratioX
                Return True
            Else
                ratioX = ScreenWidth / ADIPX * 100
                ratioY = ScreenHeight / ADIPY * 100

                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' True when the panel reports 96 DPI or less horizontally.
    ''' </summary>
    Private Function IsNormalMonitor() As Boolean
        Dim DPIDeviceX As Integer

        Dim lpg = frmAlbum.PageBackPanel.CreateGraphics
        DPIDeviceX = lpg.DpiX
        lpg.Dispose()

        If DPIDeviceX > 96 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns IsDPINormal's ratioX as a factor, but resets it to 1 whenever IsDPINormal returns
    ''' False on a panel of 96 DPI or less. Only a DpiX above 96 can therefore give a factor other
    ''' than 1; for example, DpiX 144 at full resolution gives 1.5.
    ''' </summary>
    Function GetDPIAdjustRatio() As Single
        Dim DPIAdjustRatio As Single
        Dim ratioX As Single = 100
        Dim ratioY As Single = 100
        Dim DPICehckFlag As Boolean

        DPICehckFlag = IsDPINormal(ratioX, ratioY)
        If DPICehckFlag = False AndAlso IsNormalMonitor() = True Then
            ratioX = 100
        End If
        DPIAdjustRatio = ratioX / 100
        Return DPIAdjustRatio
    End Function

    ''' <summary>
    ''' Finds the smallest size with the aspect ratio RbW:RbH that covers a PictW by PictH area. It
    ''' tries full height first and switches to full width when that is too narrow. For example, 4:3
    ''' over 400 by 200 gives 267 wide at full height, which is under 400, so the result is 400 by
    ''' 300. RbW and RbH must be non-zero, and quotients are rounded on assignment to Integer.
    ''' </summary>
    Public Sub picRectSize(ByVal RbW As Integer, ByVal RbH As Integer, ByVal PictW As Integer, ByVal PictH As Integer, ByRef bW As Integer, ByRef bH As Integer)
        bH = PictH
        bW = PictH * RbW / RbH
        If bW < PictW Then
            bW = PictW
            bH = PictW * RbH / RbW
        End If
    End Sub

    ''' <summary>
    ''' Win32 allows one locked window at a time, and passing 0 unlocks it.
    ''' </summary>
    Public Sub LockWindow(ByVal hwnd As Integer)
        LockWindowUpdate(hwnd)
    End Sub

    ''' <summary>
    ''' Resets every album tab group and reloads defaults in a fixed order. m_AlbumTabIndex is -1
    ''' while groups are reinitialised and 0 afterwards. Layout settings are read before
    ''' PublicVarInput copies from them, and LayoutType is restored from OrgLayoutType before the
    ''' form is reset. Group names return to their defaults, DeleteRegAlbumDataName runs only when
    ''' an album path was set, and the path is cleared last.
    ''' </summary>
    Public Sub ResetAlbumDataSection()
        Dim i As Integer
        Dim tmplayoutKind As Integer
        m_AlbumTabIndex = -1
        For i = 0 To m_AlbumTabNum - 1
            InitializeIndicatedAlbumGroup(frmAlbum.TabControl2, i, True)
        Next

        m_AlbumTabIndex = 0
        ReadLayoutSettingInitialFile()
        PublicVarInput()
        LayoutType = OrgLayoutType
        CoverDataSetting()
        GroupTitleDataSetting(m_GroupTitleFormatSetting)
        If LayoutType = LayoutPage.DoublePage Then
            tmplayoutKind = 0
        Else
            tmplayoutKind = 1
        End If

        With frmAlbum
            .NewlyReset(False)
            .SetTabIndex(m_AlbumTabIndex, -1, False)

        End With

        ResetmP()
        AlbumMultiShowSetData(m_AlbumTabIndex)
        For i = 0 To m_AlbumTabNum - 1
            SetAlbumGroupName(i, GetDefaultGroupFolderName(i))
            SetTabPageText(frmAlbum.TabControl2, i, True, False)
        Next
        ResetCommentShowMultiSelect()
        If m_AlbumPath <> String.Empty Then
            DeleteRegAlbumDataName()
        End If

        SetAlbumPath(String.Empty, String.Empty, String.Empty)
    End Sub

    ''' <summary>
    ''' Copies the numbering settings for the selected paper, and the style for the selected tab,
    ''' picture sheet and paper, into the working m_ fields. m_SelectedTabNum, m_SelectedPicSheetNum
    ''' and m_FlagSelectedPaper must therefore be set, and tmStyle loaded, before this runs.
    ''' LayoutStyle is m_SelectedTabNum plus one.
    ''' </summary>
    Public Sub PublicVarInput()

        LayoutStyle = m_SelectedTabNum + 1

        For i As Integer = 1 To 4
            PicSheetNum(i) = 6
        Next

        LayoutFileName = "規定レイアウト"
        With tmNumberInfomation(m_FlagSelectedPaper)

            m_FlagShowNumber = .tmFlagShowNumber '通番表示
            m_FlagTBSelect = .tmFlagTBSelect '通番表記 
            m_FlagPosition = .tmFlagPosition '通番位置
            m_TBSpace = .tmTBSpace '通番右寄せスペース数

            m_NumFontName = .tmNumFontName
            m_NumFontSize = .tmNumFontSize
        End With
        ' tmStyle is indexed as tab, picture sheet, paper; the loops in
        ' ReadLayoutSettingInitialFile cover 0 to 3, 0 to 5 and 0 to 9 in that order.
        With tmStyle(m_SelectedTabNum, m_SelectedPicSheetNum, m_FlagSelectedPaper)

            m_FlagKeisenShow = .tmKeisenShow
            m_FlagYohakuShow = .tmYohakuShow

            m_TitleShowOneSelect = CType(.tmTitleShowSelect, mPicNum.EnumShowSelect)
            m_CommentShowMultiSelect = .tmCommentShowSelect
            m_FileExtention = .tmFileExtention
            m_PictureDateFormat = .tmPictureDateFormat
            m_FlagDatePrefix = .tmFlagDatePrefix
            m_strDatePrefix = .tmstrDatePrefix

            m_strPicNumFormatLeft = .tmstrPicNumFormatLeft
            m_strPicNumFormatRight = .tmstrPicNumFormatRight
            m_PicStartNum = .tmPicStartNum
            m_PicNumFormat = .tmPicNumFormat

            m_FlagTitleShowRoundNumber = .tmFlagTitleShowRoundNumber
            m_FlagAttatchAlphabet = .tmFlagAttatchAlphabet
            m_strAttatchingAlpabet = .tmstrAttatchingAlpabet

        End With

        ' After this copy, m_FlagCommentKeisenDraw always matches m_FlagKeisenShow.
        m_FlagCommentKeisenDraw = m_FlagKeisenShow

    End Sub

    ''' <summary>
    ''' Reads the first field of the file, or skips one field and reads the second, with the Visual
    ''' Basic Input statement. Any other line value, an unreadable file or an input error leaves the
    ''' result Nothing. Callers compare it with String.Empty, which Visual Basic treats as equal to
    ''' Nothing.
    ''' </summary>
    Public Function GetSettingFileVersion(ByVal strPath As String, ByVal line As Integer) As String
        Dim intFileNo As Integer
        Dim strVersion As String
        Dim strTemp As String
        strVersion = Nothing
        strTemp = Nothing
        Try
            intFileNo = FreeFile()
            FileOpen(intFileNo, strPath, OpenMode.Input)
            If line = 1 Then
                Input(intFileNo, strVersion)
            ElseIf line = 2 Then
                Input(intFileNo, strTemp)
                Input(intFileNo, strVersion)
            End If
            FileClose(intFileNo)
        Catch

            FileClose(intFileNo)

        End Try
        Return strVersion
    End Function


    ''' <summary>
    ''' Exchanges the two values; CheckJPEGOrientation uses it after quarter turns.
    ''' </summary>
    Public Sub Swap(ByRef bW As Integer, ByRef bH As Integer)
        Dim key As Integer
        key = bW
        bW = bH
        bH = key
    End Sub

    ''' <summary>
    ''' Applies the EXIF orientation value reported by the JPEG reader. 0 and 1 keep the bitmap, 2
    ''' and 4 flip it in place, 3 turns it 180 degrees, 6 turns it 90 and 8 turns it 270; 5 and 7
    ''' flip horizontally before turning 270 or 90. After a successful turn the input handle is
    ''' deleted and the new one returned, and quarter turns swap bW and bH to describe the new
    ''' shape. When a turn returns 0, the input handle is returned. A 0 input handle comes back
    ''' unchanged.
    ''' </summary>
    Private Function CheckJPEGOrientation(ByVal PicFile As String, ByVal hBitmap As Integer, ByVal Orientation As Integer, ByRef bW As Integer, ByRef bH As Integer) As Integer
        Dim hBitmapTB As Integer
        Dim Ret As Integer

        If hBitmap = 0 Then Return hBitmap
        Dim iHeight As Integer
        Dim iWidth As Integer
        Select Case Orientation
            Case 0, 1
                hBitmapTB = hBitmap
            Case 2 ' 水平
                Ret = FlipHorizontal(hBitmap, iWidth, iHeight)
                hBitmapTB = hBitmap
            Case 3 ' 180度回転
                hBitmapTB = Rotate180(hBitmap, iWidth, iHeight)
                If hBitmapTB Then
                    DeleteObject(hBitmap)
                Else
                    hBitmapTB = hBitmap
                End If
            Case 4 '垂直
                Ret = FlipVertical(hBitmap, iWidth, iHeight)
                hBitmapTB = hBitmap
            Case 5 ' FlipH.Rotate -90
                Ret = FlipHorizontal(hBitmap, iWidth, iHeight)
                hBitmapTB = RotateAnyAngleEx(hBitmap, 270, iWidth, iHeight)
                If hBitmapTB Then
                    DeleteObject(hBitmap)
                    Swap(bW, bH)
                Else
                    hBitmapTB = hBitmap
                End If
            Case 6 ' 右90
                hBitmapTB = Rotate90(hBitmap, iWidth, iHeight)
                If hBitmapTB Then
                    DeleteObject(hBitmap)
                    Swap(bW, bH)
                Else
                    hBitmapTB = hBitmap
                End If
            Case 7 'FlipH.R90
                Ret = FlipHorizontal(hBitmap, iWidth, iHeight)
                hBitmapTB = Rotate90(hBitmap, iWidth, iHeight)
                If hBitmapTB Then
                    DeleteObject(hBitmap)
                    Swap(bW, bH)
                Else
                    hBitmapTB = hBitmap
                End If
            Case 8 '左90
                hBitmapTB = RotateAnyAngleEx(hBitmap, 270, iWidth, iHeight)
                If hBitmapTB Then
                    DeleteObject(hBitmap)
                    Swap(bW, bH)
                Else
                    hBitmapTB = hBitmap
                End If

        End Select

        Return hBitmapTB
    End Function

    ''' <summary>
    ''' Returns 0 with hBitmap set on success and -1 on failure, choosing a decoder by the
    ''' upper-cased extension. JPEG uses the native reader first; only a successful native read is
    ''' orientation-corrected, and only when m_FlagPicAutoRotation is on. Any other native result
    ''' falls back to GethBitmapFromVBNET without correction. BMP, GIF and PNG always decode through
    ''' System.Drawing, and TIFF reads page -1 natively, falling back on failure. An unknown
    ''' extension returns -1 and leaves hBitmap untouched; an exception sets it to 0.
    ''' </summary>
    Public Function DrawPic(ByVal PicFile As String, ByRef hBitmap As Integer, ByVal PicW As Integer, ByVal PicH As Integer, Optional ByVal flags As Boolean = False, Optional ByRef bW As Integer = 0, Optional ByRef bH As Integer = 0, Optional ByRef bitCount As Integer = 0) As Integer

        Dim Ret As Integer
        Dim Orientation As Integer
        Dim bmp As System.Drawing.Bitmap = Nothing
        Try
            Ret = -1

            Dim strExtention As String = IO.Path.GetExtension(PicFile).ToUpper
            Select Case strExtention
                Case ".JPEG", ".JPG"
                    Ret = JPGPictureDraw(PicFile, hBitmap, PicW, PicH, flags, bW, bH, bitCount, Orientation)
                    If Ret = 0 Then
                        If cPublicVar.m_FlagPicAutoRotation = True AndAlso Ret = 0 Then
                            hBitmap = CheckJPEGOrientation(PicFile, hBitmap, Orientation, bW, bH)
                            Return Ret
                        End If
                        Return Ret
                    End If
                    hBitmap = GethBitmapFromVBNET(PicFile, bW, bH, bitCount)
                    If hBitmap = 0 Then
                        Ret = -1
                    Else
                        Ret = 0
                    End If
                    Return Ret
                Case ".BMP", ".GIF"
                    hBitmap = GethBitmapFromVBNET(PicFile, bW, bH, bitCount)
                    If hBitmap = 0 Then
                        Return -1
                    End If
                    Return 0
                Case ".PNG"
                    hBitmap = GethBitmapFromVBNET(PicFile, bW, bH, bitCount)
                    If hBitmap = 0 Then
                        Return -1
                    End If
                    Return 0
                Case ".TIF", ".TIFF"
                    Ret = MakeTiffhBitmap(PicFile, hBitmap, -1, bW, bH, bitCount, 0)
                    If Not Ret = 0 Then
                        hBitmap = GethBitmapFromVBNET(PicFile, bW, bH, bitCount)
                        If hBitmap = 0 Then
                            Return -1
                        End If
                        Return 0
                    End If
                    Return Ret
                Case Else
                    Return Ret
            End Select
        Catch
            hBitmap = 0
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Decodes with System.Drawing and returns a GDI handle, or 0 when the file is missing or
    ''' cannot be decoded; bW, bH and bitCount describe the image. The stream stays open until
    ''' conversion ends, because a Bitmap built from a stream needs it for its lifetime. An error
    ''' opening the stream is not caught here; in DrawPic it becomes -1 through that method's
    ''' handler.
    ''' </summary>
    Public Function GethBitmapFromVBNET(ByVal PicFile As String, ByRef bW As Integer, ByRef bH As Integer, ByRef bitCount As Integer) As Integer
        Dim mBitmap As System.Drawing.Bitmap = Nothing
        Dim hBitmap As Integer
        If Not My.Computer.FileSystem.FileExists(PicFile) Then
            Return 0
        End If

        Dim imgStream As New IO.FileStream(PicFile, IO.FileMode.Open, IO.FileAccess.Read)

        Try

            mBitmap = New Bitmap(imgStream)

        Catch

        End Try

        If Not mBitmap Is Nothing Then
            bW = mBitmap.Width
            bH = mBitmap.Height
            ' Pixel formats not listed leave bitCount at the value passed in, and
            ' GetDrawPichBitmap then dispatches on that value.
            Select Case mBitmap.PixelFormat
                Case PixelFormat.Format1bppIndexed
                    bitCount = 1
                Case PixelFormat.Format24bppRgb
                    bitCount = 24
                Case PixelFormat.Format8bppIndexed
                    bitCount = 8
                Case PixelFormat.Format16bppArgb1555, PixelFormat.Format16bppGrayScale, PixelFormat.Format16bppRgb555, PixelFormat.Format16bppRgb565
                    bitCount = 16
                Case PixelFormat.Format32bppRgb, PixelFormat.Format32bppArgb
                    bitCount = 32
                Case PixelFormat.Format4bppIndexed
                    bitCount = 4
                ' 48 and 64 bits per pixel skip the DIB helpers and are converted by GetHbitmap;
                ' bitCount still reports the source depth.
                Case PixelFormat.Format48bppRgb
                    hBitmap = mBitmap.GetHbitmap
                    mBitmap.Dispose()
                    mBitmap = Nothing
                    bitCount = 48
                    imgStream.Close()
                    Return hBitmap
                Case PixelFormat.Format64bppArgb
                    hBitmap = mBitmap.GetHbitmap
                    mBitmap.Dispose()
                    mBitmap = Nothing
                    bitCount = 64
                    imgStream.Close()
                    Return hBitmap
            End Select
            ' GetDrawPichBitmap disposes mBitmap, so it must not be used after this call.
            hBitmap = GetDrawPichBitmap(mBitmap, bitCount)
            imgStream.Close()
            Return hBitmap
        End If
        imgStream.Close()
        Return 0
    End Function

    ''' <summary>
    ''' Passes page straight to the native TIFF reader and returns its result; an exception gives
    ''' hBitmap 0 and -1.
    ''' </summary>
    Public Function TiffDrawPicByPage(ByVal PicFile As String, ByRef hBitmap As Integer, ByVal page As Integer, ByRef bW As Integer, ByRef bH As Integer, ByRef bitCount As Integer) As Integer '2010.03.01
        Dim Ret As Integer
        Try
            Ret = -1
            Ret = MakeTiffhBitmap(PicFile, hBitmap, page, bW, bH, bitCount, 0)
            Return Ret
        Catch
            hBitmap = 0
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns 1 for an animated image, with AnimationImage set and hBitmap 0. Returns 0 for a
    ''' still image, with hBitmap holding a DIB section, and -1 on any failure, with both cleared.
    ''' An animated image is reopened with Image.FromFile, which keeps the file open for the image's
    ''' lifetime. The caller therefore owns AnimationImage and must dispose it to free the file.
    ''' </summary>
    Public Function GifDrawPic(ByVal PicFile As String, ByRef AnimationImage As Image, ByRef hBitmap As Integer, ByRef bW As Integer, ByRef bH As Integer, ByRef bitCount As Integer) As Integer '2010.01.13
        Dim mBitmap As System.Drawing.Bitmap = Nothing
        Dim bitPixelFormat As PixelFormat
        Try
            Dim imgStream As New IO.FileStream(PicFile, IO.FileMode.Open, IO.FileAccess.Read)

            Try
                mBitmap = New Bitmap(imgStream)
            Finally
                imgStream.Close()
            End Try
            If mBitmap Is Nothing Then
                hBitmap = 0
                AnimationImage = Nothing
                Return -1
            End If

            bW = mBitmap.Width
            bH = mBitmap.Height
            bitPixelFormat = mBitmap.PixelFormat

            Select Case bitPixelFormat
                Case PixelFormat.Format1bppIndexed
                    bitCount = 1

                Case PixelFormat.Format24bppRgb
                    bitCount = 24

                Case PixelFormat.Format8bppIndexed
                    bitCount = 8

                Case PixelFormat.Format16bppArgb1555, PixelFormat.Format16bppGrayScale, PixelFormat.Format16bppRgb555, PixelFormat.Format16bppRgb565
                    bitCount = 16

                Case PixelFormat.Format32bppRgb, PixelFormat.Format32bppArgb
                    bitCount = 32

                Case PixelFormat.Format4bppIndexed
                    bitCount = 4

            End Select

            ' ImageAnimator.CanAnimate is True only for images with more than one time-based
            ' frame, such as multi-frame GIFs.
            If ImageAnimator.CanAnimate(mBitmap) = True Then
                mBitmap.Dispose()
                mBitmap = Nothing
                mBitmap = System.Drawing.Image.FromFile(PicFile)
                If mBitmap Is Nothing Then
                    hBitmap = 0
                    AnimationImage = Nothing
                    Return -1
                End If

                AnimationImage = mBitmap
                hBitmap = 0
                Return 1
            End If

            hBitmap = GetDrawPichBitmap(mBitmap, bitCount)
            If hBitmap = 0 Then
                AnimationImage = Nothing
                Return -1
            End If
            Return 0
        Catch
            hBitmap = 0
            AnimationImage = Nothing
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Copies hBitmap into a new 24-bit DIB section of the same size. Both bitmaps are selected
    ''' into memory DCs built on the form's screen DC and copied with BitBlt. On success the input
    ''' handle is deleted, the ByRef hBitmap is set to 0 and the new handle is returned. If the DIB
    ''' section cannot be made, 0 is returned and the input handle is left as it was. bmp only
    ''' supplies the resolution fields and may be Nothing.
    ''' </summary>
    Private Function Convert24bitshBitmap(ByRef hBitmap As Integer, ByVal bmp As Bitmap) As Integer
        Dim width As Integer
        Dim height As Integer

        Dim bmpEx As BitmapEx
        Dim bmpInf As BITMAPINFO
        Dim hdcScreen As Integer
        Dim lpg As Graphics
        Dim hDCMem1 As Integer
        Dim hDCMem2 As Integer
        Dim selectamo2 As Integer
        Dim selectamo1 As Integer
        Dim Ret As Integer
        Dim hNewDIBSection As Integer
        Dim lpBits As Integer

        lpg = frmAlbum.CreateGraphics
        bmpInf = New BITMAPINFO
        hdcScreen = lpg.GetHdc
        hNewDIBSection = 0

        ' Width and height come from the GDI object itself, so the copy matches the handle even
        ' when bmp is Nothing.
        GetBitmapObject(hBitmap, Marshal.SizeOf(GetType(BitmapEx)), bmpEx)
        width = bmpEx.bmWidth
        height = bmpEx.bmHeight

        bmpInf.bmiHeader.biSize = Marshal.SizeOf(bmpInf.bmiHeader)
        bmpInf.bmiHeader.biWidth = width
        bmpInf.bmiHeader.biHeight = height
        bmpInf.bmiHeader.biBitCount = 24
        bmpInf.bmiHeader.biPlanes = 1
        bmpInf.bmiHeader.biCompression = BI_RGB

        If Not bmp Is Nothing Then
            bmpInf.bmiHeader.biXPelsPerMeter = bmp.HorizontalResolution
            bmpInf.bmiHeader.biYPelsPerMeter = bmp.VerticalResolution
        End If

        hNewDIBSection = CreateDIBSection(hdcScreen, bmpInf, DIB_RGB_COLORS, lpBits, 0, 0)

        If hNewDIBSection = 0 Then
            lpg.ReleaseHdc(hdcScreen)
            hdcScreen = 0
            lpg.Dispose()
            Return hNewDIBSection
        End If

        hDCMem1 = CreateCompatibleDC(hdcScreen)
        selectamo2 = SelectObject(hDCMem1, hBitmap)
        hDCMem2 = CreateCompatibleDC(hdcScreen)
        selectamo1 = SelectObject(hDCMem2, hNewDIBSection)
        Ret = BitBlt(hDCMem2, 0, 0, width, height, hDCMem1, 0, 0, SRCCOPY)
        ' The previously selected objects are put back before each DC is deleted, as GDI requires,
        ' and before the source handle is deleted.
        SelectObject(hDCMem1, selectamo2)
        DeleteDC(hDCMem1)
        SelectObject(hDCMem2, selectamo1)
        DeleteDC(hDCMem2)
        lpg.ReleaseHdc(hdcScreen)
        lpg.Dispose()

        DeleteObject(hBitmap)
        hBitmap = 0
        Return hNewDIBSection

    End Function

    ''' <summary>
    ''' bmp is disposed before returning on each path that reaches the end, so callers must not
    ''' touch it again. Images below 8 bits are flipped vertically first, because
    ''' GetWithPalletBitmap copies the buffer straight across and a positive-height DIB stores its
    ''' bottom row first.
    ''' </summary>
    Public Function GetDrawPichBitmap(ByRef bmp As Bitmap, ByVal bitCount As Integer) As Integer

        '*********************************************************
        ' 機    能: 対象のbitmapの属性に応じて、描画用のhBitmapを取得する
        '           16bit以上 : Get24bpphBitmap (32bitはConvert24bitshBitmapで24bitに変換)
        '           8bit      : Get8bpphBitmap
        '           それ以外   : GetWithPalletBitmap
        '*********************************************************
        Dim hBitmap As Integer

        If bitCount >= 16 Then
            hBitmap = Get24bpphBitmap(bmp, bitCount)
        ElseIf bitCount = 8 Then
            hBitmap = Get8bpphBitmap(bmp)
        Else
            bmp.RotateFlip(RotateFlipType.RotateNoneFlipY)
            If bmp Is Nothing Then Return 0
            hBitmap = GetWithPalletBitmap(bmp, bitCount)
        End If

        bmp.Dispose()

        Return hBitmap
    End Function

    ''' <summary>
    ''' Builds a DIB section with the source's bit depth and copies the pixels in with
    ''' CopyMemoryUpSideDown. A 32-bit result is then passed to Convert24bitshBitmap, which replaces
    ''' it with a 24-bit copy. Any failure returns 0, deleting a partly built handle and releasing
    ''' the form's DC.
    ''' </summary>
    Private Function Get24bpphBitmap(ByVal bmp As Bitmap, ByVal bitCount As Integer) As Integer
        Dim hBitmap As Integer
        Dim lpBits As Integer
        Dim dhdc As Integer
        Dim BytesPerLine As Integer
        Dim bmpInf As BITMAPINFO
        Dim ncp As ColorPalette
        Dim bmpData As BitmapData

        bmpInf = New BITMAPINFO
        ncp = bmp.Palette

        Dim lpg = frmAlbum.CreateGraphics
        Try

            dhdc = lpg.GetHdc

            bmpInf.bmiHeader.biSize = Marshal.SizeOf(bmpInf.bmiHeader)
            bmpInf.bmiHeader.biWidth = bmp.Width
            bmpInf.bmiHeader.biHeight = bmp.Height
            bmpInf.bmiHeader.biBitCount = bitCount
            bmpInf.bmiHeader.biPlanes = 1
            bmpInf.bmiHeader.biCompression = BI_RGB
            bmpInf.bmiHeader.biXPelsPerMeter = bmp.HorizontalResolution
            bmpInf.bmiHeader.biYPelsPerMeter = bmp.VerticalResolution
            bmpInf.bmiHeader.biClrUsed = ncp.Entries.Length
            bmpInf.bmiHeader.biClrImportant = 0

            hBitmap = CreateDIBSection(dhdc, bmpInf, DIB_RGB_COLORS, lpBits, 0, 0)
            If hBitmap = 0 Then
                lpg.ReleaseHdc(dhdc)
                dhdc = 0
                lpg.Dispose()
                Return 0
            End If

            ' DIB rows are padded to a multiple of 4 bytes. For 101 pixels at 24 bits, 2424 + 31 =
            ' 2455, divided by 32 and truncated gives 76, and times 4 gives 304 bytes against 303
            ' bytes of pixel data.
            BytesPerLine = Int(Int(bmp.Width * bitCount + 31) / 32) * 4
            bmpData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat)
            CopyMemoryUpSideDown(lpBits, bmpData.Scan0, BytesPerLine, bmpData.Stride, bmp.Height)
            bmp.UnlockBits(bmpData)

            ' The DC is released before the 32-bit conversion, which takes its own DC from the
            ' form.
            lpg.ReleaseHdc(dhdc)
            dhdc = 0
            lpg.Dispose()
            If bitCount = 32 Then
                hBitmap = Convert24bitshBitmap(hBitmap, bmp)
            End If
            Return hBitmap
        Catch ex As Exception
            If hBitmap Then DeleteObject(hBitmap)
            If dhdc Then lpg.ReleaseHdc(dhdc)
            lpg.Dispose()
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Works like Get24bpphBitmap for 8-bit images, but the DIB section is created with
    ''' DIB_PAL_COLORS and its colour table is then filled from the Bitmap's palette. An image with
    ''' no palette entries is handed to GetHbitmap instead. Returns 0 on failure.
    ''' </summary>
    Public Function Get8bpphBitmap(ByVal bmp As Bitmap) As Integer
        Dim bitCount As Integer
        Dim dhdc As Integer
        Dim hBitmap As Integer
        Dim lpBits As Integer
        Dim ncp As ColorPalette
        Dim bmpInf As BITMAPINFO
        bmpInf = New BITMAPINFO

        bitCount = 8

        ncp = bmp.Palette

        Dim lpg = frmAlbum.CreateGraphics
        Dim BytesPerLine As Integer

        Dim bmpData As BitmapData
        Try
            ' A palette-less image goes through GetHbitmap's own conversion and skips the
            ' colour-table handling below.
            If GetUbound(ncp.Entries) < 0 Then
                Return bmp.GetHbitmap
            End If

            dhdc = lpg.GetHdc

            bmpInf.bmiHeader.biSize = Marshal.SizeOf(bmpInf.bmiHeader)
            bmpInf.bmiHeader.biWidth = bmp.Width
            bmpInf.bmiHeader.biHeight = bmp.Height
            bmpInf.bmiHeader.biBitCount = bitCount
            bmpInf.bmiHeader.biPlanes = 1
            bmpInf.bmiHeader.biCompression = BI_RGB
            bmpInf.bmiHeader.biXPelsPerMeter = bmp.HorizontalResolution
            bmpInf.bmiHeader.biYPelsPerMeter = bmp.VerticalResolution
            bmpInf.bmiHeader.biClrUsed = ncp.Entries.Length
            bmpInf.bmiHeader.biClrImportant = 0

            hBitmap = CreateDIBSection(dhdc, bmpInf, DIB_PAL_COLORS, lpBits, 0, 0)

            If hBitmap = 0 Then
                lpg.ReleaseHdc(dhdc)
                dhdc = 0
                lpg.Dispose()
                Return 0
            End If

            BytesPerLine = Int(Int(bmp.Width * bitCount + 31) / 32) * 4
            bmpData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat)
            CopyMemoryUpSideDown(lpBits, bmpData.Scan0, BytesPerLine, bmpData.Stride, bmp.Height)
            bmp.UnlockBits(bmpData)

            ' Each RGBQUAD takes red, green and blue from the matching palette entry; the reserved
            ' byte stays 0 and the alpha value is dropped.
            Dim i As Integer
            Dim RGBQ() As RGBQUAD
            ReDim RGBQ(ncp.Entries.Length - 1)
            For i = 0 To ncp.Entries.Length - 1
                RGBQ(i).rgbRed = ncp.Entries(i).R
                RGBQ(i).rgbGreen = ncp.Entries(i).G
                RGBQ(i).rgbBlue = ncp.Entries(i).B
            Next


            ' SetDIBColorTable acts on the DIB section selected into a DC. The bitmap is therefore
            ' selected into a memory DC for the call, and the old selection is restored before the
            ' DC is deleted.
            Dim ndc As Integer = CreateCompatibleDC(dhdc)
            Dim nbmp As Integer = SelectObject(ndc, hBitmap)
            SetDIBColorTable(ndc, 0, ncp.Entries.Length, RGBQ(0))
            SelectObject(ndc, nbmp)
            DeleteDC(ndc)

            lpg.ReleaseHdc(dhdc)
            dhdc = 0
            lpg.Dispose()
            Return hBitmap

        Catch ex As Exception
            If hBitmap Then DeleteObject(hBitmap)
            If dhdc Then lpg.ReleaseHdc(dhdc)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Handles images below 8 bits per pixel, which GetDrawPichBitmap has already flipped
    ''' vertically. It copies the whole pixel buffer in one CopyMemory and then applies the palette
    ''' as the colour table; bpp sets the DIB depth. An image with no palette entries goes through
    ''' GetHbitmap instead, and failures return 0.
    ''' </summary>
    Public Function GetWithPalletBitmap(ByVal bmp As Bitmap, ByVal bpp As Integer) As Integer
        Dim bitCount As Integer
        Dim dhdc As Integer
        Dim hBitmap As Integer
        Dim lpBits As Integer
        Dim ncp As ColorPalette
        Dim bmpInf As BITMAPINFO
        bmpInf = New BITMAPINFO

        ncp = bmp.Palette

        Dim lpg = frmAlbum.CreateGraphics
        Dim BytesPerLine As Integer

        Dim bmpData As BitmapData
        Try
            If GetUbound(ncp.Entries) < 0 Then
                Return bmp.GetHbitmap
            End If

            dhdc = lpg.GetHdc

            bmpInf.bmiHeader.biSize = Marshal.SizeOf(bmpInf.bmiHeader)
            bmpInf.bmiHeader.biWidth = bmp.Width
            bmpInf.bmiHeader.biHeight = bmp.Height
            bmpInf.bmiHeader.biBitCount = bpp
            bmpInf.bmiHeader.biPlanes = 1
            bmpInf.bmiHeader.biCompression = BI_RGB
            bmpInf.bmiHeader.biXPelsPerMeter = bmp.HorizontalResolution
            bmpInf.bmiHeader.biYPelsPerMeter = bmp.VerticalResolution
            bmpInf.bmiHeader.biClrUsed = ncp.Entries.Length
            bmpInf.bmiHeader.biClrImportant = 0

            hBitmap = CreateDIBSection(dhdc, bmpInf, DIB_PAL_COLORS, lpBits, 0, 0)
            If hBitmap = 0 Then
                lpg.ReleaseHdc(dhdc)
                dhdc = 0
                lpg.Dispose()
                Return 0
            End If

            bmpData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat)
            ' GDI+ strides and DIB rows are both padded to 4 bytes, so one block copy of
            ' BytesPerLine times height fits. For example, 10 pixels take 4 bytes per row at 1 bit
            ' and 8 bytes at 4 bits.
            BytesPerLine = Math.Floor((bmp.Width * bpp + 31) / 32) * 4
            CopyMemory(lpBits, bmpData.Scan0, BytesPerLine * bmp.Height)
            bmp.UnlockBits(bmpData)

            Dim i As Integer
            Dim RGBQ() As RGBQUAD
            ReDim RGBQ(ncp.Entries.Length - 1)
            For i = 0 To ncp.Entries.Length - 1
                RGBQ(i).rgbRed = ncp.Entries(i).R
                RGBQ(i).rgbGreen = ncp.Entries(i).G
                RGBQ(i).rgbBlue = ncp.Entries(i).B
            Next

            Dim ndc As Integer = CreateCompatibleDC(dhdc)
            Dim nbmp As Integer = SelectObject(ndc, hBitmap)
            SetDIBColorTable(ndc, 0, ncp.Entries.Length, RGBQ(0))
            SelectObject(ndc, nbmp)
            DeleteDC(ndc)

            lpg.ReleaseHdc(dhdc)
            dhdc = 0
            lpg.Dispose()
            Return hBitmap

        Catch ex As Exception
            If hBitmap Then DeleteObject(hBitmap)
            If dhdc Then lpg.ReleaseHdc(dhdc)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the application-data folder with a fixed subfolder and "Setting" appended, without a
    ''' trailing separator; callers add m_strPathSeparatorChar before a file name. A separator is
    ''' added after the base folder only when it is missing.
    ''' </summary>
    Public Function GetSettingFileFolderPath() As String
        Dim strSettingFolderPath As String
        strSettingFolderPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
        If Not strSettingFolderPath.Substring(strSettingFolderPath.Length - 1, 1) = m_strPathSeparatorChar Then
            strSettingFolderPath = strSettingFolderPath + m_strPathSeparatorChar
        End If

        strSettingFolderPath = strSettingFolderPath + "IxvoRia" + m_strPathSeparatorChar + "Setting"

        Return strSettingFolderPath
    End Function

    ''' <summary>
    ''' Sets a maximised window whose restore bounds sit 10 pixels in from each edge of the working
    ''' area. For example, a 1920 by 1040 area gives 1900 by 1020 at 10, 10.
    ''' </summary>
    Public Sub SetAlbumWindowPos()
        m_AlbumWindowState = System.Windows.Forms.FormWindowState.Maximized
        m_AlbumLeft = 10
        m_AlbumTop = 10


        Dim albumWidth As Integer
        Dim albumHeight As Integer

        albumWidth = My.Computer.Screen.WorkingArea.Width
        albumHeight = My.Computer.Screen.WorkingArea.Height
        m_AlbumWidth = albumWidth - 20
        m_AlbumHeight = albumHeight - 20

    End Sub

    Public Function GetShiftJISWordText(ByRef k As Integer, ByVal lines() As String) As String

        Dim i As Integer
        Dim path As String = String.Empty
        i = 0
        Do
            If i >= 1 Then
                path = path + vbNewLine + lines(k + i)
            Else
                path = lines(k + i)
            End If
            i = i + 1
        Loop While Not lines(k + i) = "###############"

        k = k + i + 1

        Return mFileOpenNew.ChangeRichTextFormat(path)
    End Function

    Public Sub InitialSetting()
        Dim inputFile As String
        Dim settingFileFolder As String
        Dim lines() As String
        Dim loadFinished As Boolean

        Dim Encode As Encoding = Encoding.GetEncoding("shift_jis")

        Dim k As Integer

        ReadLayoutSettingInitialFile()

        settingFileFolder = GetSettingFileFolderPath() + m_strPathSeparatorChar
        If System.IO.File.Exists(settingFileFolder + "IxvoRiaOption.ini") Then
            Try
                loadFinished = False
                lines = System.IO.File.ReadAllLines(settingFileFolder + "IxvoRiaOption.ini", Encode)
                inputFile = lines(0)
                ' Val returns 0 for text that is not a number instead of throwing. The Boolean
                ' conversions below throw on anything but a Boolean string, which sends loading to
                ' the catch block.
                m_AlbumWindowState = CType(Val(lines(1)), FormWindowState)
                m_AlbumLeft = CType(Val(lines(2)), Integer)
                m_AlbumTop = CType(Val(lines(3)), Integer)
                m_AlbumWidth = CType(Val(lines(4)), Integer)
                m_AlbumHeight = CType(Val(lines(5)), Integer)


                k = 6
                m_ExcelSaveFolderPath = GetShiftJISWordText(k, lines)
                m_AlbumFolderPath = GetShiftJISWordText(k, lines)
                m_FlagExcelOpen = CType(lines(k), Boolean)
                k = k + 1
                m_FlagNetworkAvailableNoticeShow = CType(lines(k), Boolean)
                k = k + 1
                ' Versions are compared as lower-cased strings, character by character, not
                ' numerically. "ver1.03" is below "ver1.04", so such a file gets the default
                ' printer blend values and k does not advance.
                If inputFile.ToLower < "Ver1.01".ToLower Then
                    SetPrinterAlphaBlendAdjust()
                Else
                    m_PaperPrinterAlphaBlendAdjust = CType(Val(lines(k)), Single)
                    m_PDFPrinterAlphaBlendAdjust = CType(Val(lines(k + 1)), Single)
                    m_ExcelSaveAlphaBlendAdjust = CType(Val(lines(k + 2)), Single)
                    k = k + 3
                    ' Values read from the file outside 50 to 150 are replaced: paper printing
                    ' gets 120 and the other two get 100.
                    CheckPrinerAlphaBlendAdjust()
                End If
                If inputFile.ToLower < "Ver1.04".ToLower Then
                    m_FlagExcelSaveAsJPEG = True
                Else
                    m_FlagExcelSaveAsJPEG = CType(lines(k), Boolean)
                    k = k + 1
                End If
                If inputFile.ToLower < "Ver1.04".ToLower Then
                    m_FileSizeValue = 85
                Else
                    m_FileSizeValue = CType(Val(lines(k)), Integer)
                    k = k + 1
                End If
                If inputFile.ToLower < "Ver1.07".ToLower Then
                    m_ExcelSaveCommentType = EnumExcelSaveCommentType.MM_Unite
                    m_FlagExcelSaveCommentMargine = False
                Else
                    m_ExcelSaveCommentType = CType(Val(lines(k)), EnumExcelSaveCommentType)
                    k = k + 1
                    m_FlagExcelSaveCommentMargine = CType(lines(k), Boolean)
                    k = k + 1
                End If


                ' The folder checks run after loadFinished is set, so a failure there keeps the
                ' loaded values instead of resetting them.
                loadFinished = True
                If Not cAlbum1.DirectoryExists(m_ExcelSaveFolderPath) Then m_ExcelSaveFolderPath = m_strMyDocumentsPath & m_strPathSeparatorChar
                If Not cAlbum1.DirectoryExists(m_AlbumFolderPath) Then m_AlbumFolderPath = m_strMyDocumentsPath & m_strPathSeparatorChar

            Catch
                If Not loadFinished Then
                    RegularOptionalData()
                End If

            End Try
        Else
            RegularOptionalData()
        End If

        DeleteAllRegAlbumDataName()
    End Sub

    ''' <summary>
    ''' Any value outside 0 to 100 becomes 50.
    ''' </summary>
    Public Sub CheckAlphaBlendPercent()
        If m_AlphaBlendPercent < 0 Or m_AlphaBlendPercent > 100 Then m_AlphaBlendPercent = 50
    End Sub

    ''' <summary>
    ''' These defaults serve files older than the printer blend fields and RegularOptionalData. They
    ''' differ from the replacement values that CheckPrinerAlphaBlendAdjust uses for out-of-range
    ''' input.
    ''' </summary>
    Public Sub SetPrinterAlphaBlendAdjust()
        m_PaperPrinterAlphaBlendAdjust = 110
        m_PDFPrinterAlphaBlendAdjust = 115
        m_ExcelSaveAlphaBlendAdjust = 100
    End Sub

    Private Sub CheckPrinerAlphaBlendAdjust()
        If m_PaperPrinterAlphaBlendAdjust < 50 Or m_PaperPrinterAlphaBlendAdjust > 150 Then m_PaperPrinterAlphaBlendAdjust = 120
        If m_PDFPrinterAlphaBlendAdjust < 50 Or m_PDFPrinterAlphaBlendAdjust > 150 Then m_PDFPrinterAlphaBlendAdjust = 100
        If m_ExcelSaveAlphaBlendAdjust < 50 Or m_ExcelSaveAlphaBlendAdjust > 150 Then m_ExcelSaveAlphaBlendAdjust = 100
    End Sub


    ''' <summary>
    ''' Puts every field InitialSetting reads back to its default, matching the defaults it applies
    ''' to older files, and resets the window through SetAlbumWindowPos.
    ''' </summary>
    Private Sub RegularOptionalData()
        SetAlbumWindowPos()
        m_ExcelSaveFolderPath = m_strMyDocumentsPath & m_strPathSeparatorChar
        m_AlbumFolderPath = m_strMyDocumentsPath & m_strPathSeparatorChar
        m_FlagExcelOpen = True
        m_FlagNetworkAvailableNoticeShow = True
        SetPrinterAlphaBlendAdjust()
        m_FlagExcelSaveAsJPEG = True
        m_FileSizeValue = 85
        m_ExcelSaveCommentType = EnumExcelSaveCommentType.MM_Unite
        m_FlagExcelSaveCommentMargine = False
    End Sub

    ''' <summary>
    ''' Fills a 260-character buffer through SHGetSpecialFolderPath with CSIDL_PERSONAL, the user's
    ''' Documents folder, and trims it at the first NUL. The result code is not read, so a buffer
    ''' left untouched yields an empty string.
    ''' </summary>
    Public Function GetMyDocumentsFolderPath() As String
        Dim strMyDirectory As String = New String(Chr(0), 260)

        Dim CSIDL_PERSONAL As Integer = 5 'CSIDL_PERSONAL
        Dim Ret As Integer
        Ret = SHGetSpecialFolderPath(frmAlbum.Handle.ToInt32(), strMyDirectory, CSIDL_PERSONAL, 0)
        Return GetStrFromBufferA(strMyDirectory)

    End Function

    ''' <summary>
    ''' A trailing separator is removed first, so a folder path ending in one still yields its real
    ''' parent: C:\a\b\ gives C:\a rather than C:\a\b. Empty input and any exception give an empty
    ''' string.
    ''' </summary>
    Public Function GetParentFolderPath(ByVal strPath As String) As String
        Try
            If strPath = String.Empty Then Return String.Empty

            If strPath.Substring(strPath.Length - 1, 1) = m_strPathSeparatorChar Then strPath = strPath.Substring(0, strPath.Length - 1)
            Return Path.GetDirectoryName(strPath)

        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Returns the text before the first NUL, or the whole string when there is none.
    ''' </summary>
    Public Function GetStrFromBufferA(ByVal sz As String) As String
        Dim intPos As Integer
        intPos = sz.IndexOf(Chr(0))
        If (intPos <> -1) Then
            Return sz.Substring(0, intPos)
        Else
            Return sz
        End If
    End Function

    ''' <summary>
    ''' Returns the highest index of the given dimension: -1 for Nothing or an empty dimension, so
    ''' loops written with it over a missing array run zero times.
    ''' </summary>
    Public Function GetUbound(ByVal tmpArray As Array, Optional ByVal Dimension As Integer = 0) As Integer
        Try
            If tmpArray Is Nothing Then Return -1
            Return tmpArray.GetLength(Dimension) - 1

        Catch

        End Try
    End Function

    ''' <summary>
    ''' -1 for Nothing or an empty list.
    ''' </summary>
    Public Function GetUboundArrayList(ByVal tmpArrayList As ArrayList) As Integer

        If tmpArrayList Is Nothing Then Return -1
        Return tmpArrayList.Count - 1

    End Function

    ''' <summary>
    ''' Works like GetStrFromBufferA, except that an empty string returns String.Empty, and so does
    ''' Nothing, since Visual Basic compares it equal to String.Empty.
    ''' </summary>
    Public Function gGetStrFromBuffer(ByVal sString As String) As String
        If sString = String.Empty Then
            gGetStrFromBuffer = String.Empty
        Else
            Dim i As Integer
            i = sString.IndexOf(Chr(0))
            If i >= 0 Then
                gGetStrFromBuffer = sString.Substring(0, i)
            Else
                gGetStrFromBuffer = sString
            End If
        End If
    End Function

    ''' <summary>
    ''' Maps a font list index to a point size. Indices 0 to 14 give 6 to 20 in steps of 1, and
    ''' higher indices step by 2, so 15 gives 22 and 16 gives 24.
    ''' </summary>
    Public Function retFontSize(ByVal tmpListIndex As Integer) As Integer
        If tmpListIndex <= 14 Then
            Return tmpListIndex + 6
        Else
            Return 2 * tmpListIndex - 8
        End If
    End Function

    ''' <summary>
    ''' Inverse of retFontSize. Sizes below 6 count as 6, sizes up to 20 give their offset from 6,
    ''' and larger sizes give half plus 4. An odd size such as 23 gives 15.5, which CInt rounds to
    ''' the even 16, the index of 24.
    ''' </summary>
    Public Function retFontListIndex(ByVal tmpFontSize As Integer) As Integer
        If tmpFontSize < 6 Then tmpFontSize = 6

        If tmpFontSize <= 20 Then
            Return tmpFontSize - 6
        Else
            Return CInt(tmpFontSize / 2 + 4)
        End If

    End Function

    ''' <summary>
    ''' Restores cover page defaults: show flags 0 to 3 and 7 to 9 on and 4 to 6 off, four title
    ''' candidates, sixteen item candidates, and the item slots. CoverTitleCandidates and
    ''' CoverItemCandidates are resized here. FlagCoverShowCheck, CoverItemIndex and CoverContents
    ''' must already hold ten entries.
    ''' </summary>
    Public Sub CoverDataSetting()
        Dim i As Integer
        CoverTitleIndex = 1
        For i = 0 To 3
            FlagCoverShowCheck(i) = True
        Next
        For i = 4 To 6
            FlagCoverShowCheck(i) = False
        Next
        For i = 7 To 9
            FlagCoverShowCheck(i) = True
        Next

        ReDim CoverTitleCandidates(3)
        CoverTitleCandidates(0) = "工 事 写 真"
        CoverTitleCandidates(1) = "工事写真帳"
        CoverTitleCandidates(2) = "工事写真綴"
        CoverTitleCandidates(3) = "現場写真帳"

        ReDim CoverItemCandidates(15)
        CoverItemCandidates(0) = "(空白)"
        CoverItemCandidates(1) = "工事番号"
        CoverItemCandidates(2) = "工事名称"
        CoverItemCandidates(3) = "工事箇所"
        CoverItemCandidates(4) = "路線名"
        CoverItemCandidates(5) = "タイトル"
        CoverItemCandidates(6) = "工事期間"
        CoverItemCandidates(7) = "工事開始日"
        CoverItemCandidates(8) = "工事終了日"
        CoverItemCandidates(9) = "撮影場所"
        CoverItemCandidates(10) = "撮影日時"
        CoverItemCandidates(11) = "撮影者"
        CoverItemCandidates(12) = "作成者"
        CoverItemCandidates(13) = "発注者"
        CoverItemCandidates(14) = "受注者"
        CoverItemCandidates(15) = "請負者"
        ' CoverItemIndex values are positions in CoverItemCandidates: slot 0 shows entry 2, and
        ' slots 4 to 6 point at entry 0, the "(空白)" placeholder.
        CoverItemIndex(0) = 2
        CoverItemIndex(1) = 3
        CoverItemIndex(2) = 5
        CoverItemIndex(3) = 6
        CoverItemIndex(4) = 0
        CoverItemIndex(5) = 0
        CoverItemIndex(6) = 0
        CoverItemIndex(7) = 9
        CoverItemIndex(8) = 10
        CoverItemIndex(9) = 11
        For i = 0 To 9
            CoverContents(i) = String.Empty
        Next

        CoverOuterLineIndex = 0
        CoverOuterLineBoldIndex = 1

        CoverTitleFontNameIndex = 2
        CoverTitleFontSizeIndex = 17
        CoverTitleFontBoldIndex = 1
        CoverTitleUnderLineIndex = 1


        CoverItemFontNameIndex = 2
        CoverItemFontSizeIndex = 6
        CoverItemFontBoldIndex = 1
        CoverItemAlignIndex = 3
        CoverItemWidthIndex = 2
        CoverItemUnderLineIndex = 1


        CoverContentsFontNameIndex = 2
        CoverContentsFontSizeIndex = 6
        CoverContentsFontBoldIndex = 1
        CoverContentsAlignIndex = 0
        CoverContentsWidthIndex = 5
        CoverContentsUnderLineIndex = 0


    End Sub

    Public Sub GroupTitleDataSetting(ByRef tmpGroupTitleFormatSetting As GroupTitle)
        tmpGroupTitleFormatSetting.GroupTitleOuterLineIndex = 0
        tmpGroupTitleFormatSetting.GroupTitleOuterLineBoldIndex = 1

        tmpGroupTitleFormatSetting.GroupTitleFontNameIndex = 2
        tmpGroupTitleFormatSetting.GroupTitleFontSizeIndex = 17
        tmpGroupTitleFormatSetting.GroupTitleFontBoldIndex = 1
        tmpGroupTitleFormatSetting.GroupTitleUnderLineIndex = 1

        tmpGroupTitleFormatSetting.GroupTitleAlignHIndex = nAlignH.mm_Center
        tmpGroupTitleFormatSetting.GroupTitleAlignVIndex = 0

        tmpGroupTitleFormatSetting.FlagGroupTilePrintOrientation = 0

    End Sub

    ''' <summary>
    ''' Reads width and height with a native reader chosen by extension, falling back to a full
    ''' System.Drawing decode. JPEG and TIFF use the native reader only when
    ''' cCheckShiftJIS.CheckShiftJIS accepts the path. BMP and GIF fall back when a reported side is
    ''' not positive, while JPEG, TIFF and PNG results are used as returned. Other extensions decode
    ''' directly, and a failed decode gives 0 by 0.
    ''' </summary>
    Public Sub GetPicSizeEx(ByVal strFilePath As String, ByRef nWidth As Integer, ByRef nHeight As Integer)

        Dim pic As PictureInfo
        Dim bmp As System.Drawing.Bitmap = Nothing

        Dim strExtention As String = IO.Path.GetExtension(strFilePath).ToUpper
        Dim imgStream As FileStream
        Dim Ret As Integer

        If strExtention = ".JPEG" Or strExtention = ".JPG" Then

            If cCheckShiftJIS.CheckShiftJIS(strFilePath) = False Then GoTo DirectChk
            Ret = cDrawPicture.GetJPGSize(strFilePath, nWidth, nHeight)
            Exit Sub
        ElseIf strExtention = ".TIF" Or strExtention = ".TIFF" Then
            If cCheckShiftJIS.CheckShiftJIS(strFilePath) = False Then GoTo DirectChk
            Ret = GetTiffPicInfo(strFilePath, pic, -1)
            nWidth = pic.width
            nHeight = pic.height
            Exit Sub
        ElseIf strExtention = ".BMP" Then

            Ret = GetBitmapSize(strFilePath, nWidth, nHeight)
            If nWidth > 0 And nHeight > 0 Then Exit Sub
            GoTo DirectChk
        ElseIf strExtention = ".PNG" Then
            Ret = PNGInfo(strFilePath, 0, 0, pic)
            nWidth = pic.width
            nHeight = pic.height
            Exit Sub
        ElseIf strExtention = ".GIF" Then
            Ret = GetGIFSize(strFilePath, nWidth, nHeight)
            If nWidth > 0 And nHeight > 0 Then Exit Sub
            GoTo DirectChk
        End If

DirectChk:
        Try
            imgStream = New IO.FileStream(strFilePath, IO.FileMode.Open, IO.FileAccess.Read)
            bmp = New Bitmap(imgStream)
            imgStream.Close()
            nWidth = bmp.Width
            nHeight = bmp.Height
            bmp.Dispose()
        Catch
            nWidth = 0
            nHeight = 0
            If imgStream IsNot Nothing Then imgStream.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Loads the layout table tmStyle from the settings folder, seeding the file from the embedded
    ''' resource when it is missing. The file's version text selects the reader. Before reading,
    ''' several tmStyle fields are reset, so readers that do not set them leave these defaults. An
    ''' empty version or a failed reader sends control to VerSet, which rewrites the file from the
    ''' resource, loads it and deletes it. Errors inside the Try are swallowed, and a folder that
    ''' cannot be created leaves tmStyle as it was.
    ''' </summary>
    Public Sub ReadLayoutSettingInitialFile() ' 2009.09.18 Add
        Dim strTemp As String
        Dim settingFileFolder As String
        Dim settingFileWithPath As String
        Dim inputFile As String
        Dim intFileNo As Integer

        Dim imageStream As String
        strTemp = Nothing
        Dim Encode As Encoding = Encoding.GetEncoding("shift_jis")
        Try
            settingFileFolder = GetSettingFileFolderPath()
            If Not My.Computer.FileSystem.DirectoryExists(settingFileFolder) Then
                Try
                    My.Computer.FileSystem.CreateDirectory(settingFileFolder)
                Catch
                    Exit Sub
                End Try
            End If
            settingFileFolder = settingFileFolder + m_strPathSeparatorChar
            settingFileWithPath = settingFileFolder + "RayoutSettings.ini"

            ' A missing file is written from the resource text in Shift-JIS, so once that write
            ' succeeds the version read that follows has a file to open.
            If Not My.Computer.FileSystem.FileExists(settingFileWithPath) Then ' 2009.12.19
                imageStream = My.Resources.RayoutSettings
                System.IO.File.WriteAllText(settingFileWithPath, imageStream, Encode)

            End If
            strTemp = GetSettingFileVersion(settingFileWithPath, 1)
            If strTemp = String.Empty Then GoTo VerSet


            For i As Integer = 0 To 3
                For j As Integer = 0 To 9
                    For k As Integer = 0 To 5
                        tmStyle(i, k, j).tmKeisenStyle2 = 0
                    Next
                Next
            Next

            For i As Integer = 0 To 3
                For j As Integer = 0 To 9
                    For k As Integer = 0 To 5
                        tmStyle(i, k, j).tmTitleAutoSize = True
                    Next
                Next
            Next

            For i As Integer = 0 To 3
                For j As Integer = 0 To 9
                    For k As Integer = 0 To 5
                        tmStyle(i, k, j).tmFlagTitleShowRoundNumber = False
                    Next
                Next
            Next

            For i As Integer = 0 To 3
                For j As Integer = 0 To 9
                    For k As Integer = 0 To 5
                        tmStyle(i, k, j).tmFlagAttatchAlphabet = False
                        tmStyle(i, k, j).tmstrAttatchingAlpabet = String.Empty
                        tmStyle(i, k, j).tmFlagAttatchAlphabetLowerCase = False
                        tmStyle(i, k, j).tmFlagRoundNumberCircleOrEllipse = True
                    Next
                Next
            Next
            ' Files passing this check are read whole by StreamReadLayoutSettingFile and jump to
            ' LineSkip. They keep their own logo, tmPTV and tmTCV values instead of the defaults
            ' set under LogoSet.
            If IsVersionNameOver(strTemp, "ProVer3.01.04", String.Empty) Then
                If StreamReadLayoutSettingFile(settingFileWithPath) = True Then
                    GoTo LineSkip
                Else
                    GoTo VerSet
                End If
            End If

            ' Other files are opened with the Visual Basic file-number API and their first field
            ' is re-read as the version; each reader below is handed the open file number.
            intFileNo = FreeFile()
            FileOpen(intFileNo, settingFileWithPath, OpenMode.Input)

            Input(intFileNo, strTemp)

            If IsVersionNameOver(strTemp, "Ver1.01", "Ver1.02") Then
                If FirstReadLayoutSettingInitialFile(intFileNo, strTemp) = True Then
                    GoTo LogoSet
                Else
                    GoTo VerSet
                End If

            ElseIf IsVersionNameOver(strTemp, "Ver1.10", "Ver1.10") Then ' 2009.11.18()
                If SecondReadLayoutSettingInitialFile(intFileNo, strTemp) = True Then
                    GoTo LogoSet
                Else
                    GoTo VerSet
                End If

            ElseIf IsVersionNameOver(strTemp, "Ver1.20", "ProVer1.07") Then ' 2009.12.19()
                If ThirdReadLayoutSettingInitialFile(intFileNo, strTemp) = True Then
                    GoTo LogoSet
                Else
                    GoTo VerSet
                End If

            ElseIf IsVersionNameOver(strTemp, "ProVer1.10", "ProVer2.03.16") Then ' 2010.01.13() 
                If FifthReadLayoutSettingInitialFile(intFileNo, strTemp) = True Then
                    GoTo LogoSet
                Else
                    GoTo VerSet
                End If
            ElseIf IsVersionNameOver(strTemp, "ProVer2.03.17", String.Empty) Then
                If SixthReadLayoutSettingInitialFile(intFileNo, strTemp) = True Then
                    GoTo LogoSet
                Else
                    GoTo VerSet
                End If

            Else


                ' A version matching none of the ranges is replaced by the resource copy and
                ' loaded from it, keeping the new file on disk.
                FileClose(intFileNo)
                imageStream = My.Resources.RayoutSettings
                System.IO.File.WriteAllText(settingFileWithPath, imageStream, Encode)

                ReadResorceLayoutSettingData(settingFileWithPath, False)

            End If

' After an older-format read, every style gets its logos hidden and sized to its header or footer
' height. The header logo sits left and the footer logo right, both vertically centred.
LogoSet:
            For i As Integer = 0 To 3
                For j As Integer = 0 To 9
                    For k As Integer = 0 To 5
                        With tmStyle(i, k, j)
                            .tmHeaderLogoinfo.LogoHeight = .tmHeadH
                            .tmHeaderLogoinfo.FlagShow = False
                            .tmHeaderLogoinfo.AlignH = nAlignH.mm_hLeft
                            .tmHeaderLogoinfo.AlignV = nAlignV.mm_vCenter

                            .tmFooterLogoinfo.LogoHeight = .tmFootH
                            .tmFooterLogoinfo.FlagShow = False
                            .tmFooterLogoinfo.AlignH = nAlignH.mm_hRight
                            .tmFooterLogoinfo.AlignV = nAlignV.mm_vCenter

                        End With
                    Next
                Next
            Next

            For i As Integer = 0 To 3
                For j As Integer = 0 To 9
                    For k As Integer = 0 To 5
                        tmStyle(i, k, j).tmPTV = 1
                    Next
                Next
            Next

            For i As Integer = 0 To 3
                For j As Integer = 0 To 9
                    For k As Integer = 0 To 5
                        tmStyle(i, k, j).tmTCV = 1
                    Next
                Next
            Next


LineSkip:
            ' IsVerNameOverVersion109 decides whether SetRegularMamezuData runs; this point is
            ' reached from both the stream-read path and the older-format path.
            If Not IsVerNameOverVersion109(strTemp) Then SetRegularMamezuData()

        Catch

        End Try
        ' Exit Sub keeps the normal path out of VerSet, which runs only through GoTo; errors there
        ' are outside the Try and reach the caller.
        Exit Sub

VerSet:

        imageStream = My.Resources.RayoutSettings
        System.IO.File.WriteAllText(settingFileWithPath, imageStream, Encode)

        ' Passing True deletes the settings file after loading, so the next start seeds it again
        ' from the resource.
        ReadResorceLayoutSettingData(settingFileWithPath, True)

    End Sub

    ''' <summary>
    ''' Loads a layout file with StreamReadLayoutSettingFile and, when blnDelete is True, deletes it
    ''' afterwards. Every error, including one from the reader, is swallowed.
    ''' </summary>
    Public Sub ReadResorceLayoutSettingData(ByVal strPath As String, ByVal blnDelete As Boolean)
        Dim strTemp As String
        strTemp = Nothing
        Try
            If File.Exists(strPath) Then
                StreamReadLayoutSettingFile(strPath)
                If blnDelete Then
                    Try
                        If My.Computer.FileSystem.FileExists(strPath) Then File.Delete(strPath)
                    Catch

                    End Try

                End If
            End If
        Catch

        End Try
    End Sub


    ''' <summary>
    ''' Builds a managed Bitmap from a GDI handle, using the palette that GetBppPallet returns when
    ''' there is one. Image.FromHbitmap copies the bitmap, so hBitmap stays owned by the caller,
    ''' while the palette is freed here.
    ''' </summary>
    Public Function GetBitmapImage(ByVal hBitmap As Integer) As Bitmap
        Dim bitCount As Integer
        Dim mBitmap As Bitmap
        Dim blnFlagColor As Boolean
        Dim hPallet As Integer
        Call GetBppPallet(hBitmap, bitCount, blnFlagColor, hPallet)
        If hPallet Then
            mBitmap = Image.FromHbitmap(New IntPtr(hBitmap), New IntPtr(hPallet))
        Else
            mBitmap = Image.FromHbitmap(New IntPtr(hBitmap))
        End If
        FreePallet(hPallet)
        Return mBitmap

    End Function

    ''' <summary>
    ''' Tab counts other than 10 and 15 become 10.
    ''' </summary>
    Public Sub CheckAlbumTabNum(ByRef tmpAlbumTabNum As Integer)
        If Not tmpAlbumTabNum = 10 And Not tmpAlbumTabNum = 15 Then tmpAlbumTabNum = 10
    End Sub

    ''' <summary>
    ''' Sets each row of tempAlbumShowSelectOrders and each m_ShowSelectOrder entry to its own index
    ''' as an EnumShowSelectOrder, giving the identity order. m_ShowSelectOrder needs at least as
    ''' many entries as the first dimension of tempAlbumShowSelectOrders.
    ''' </summary>
    Public Sub SetInitialShowSelectOrder()
        Dim i As Integer
        For i = 0 To GetUbound(tempAlbumShowSelectOrders)
            tempAlbumShowSelectOrders(i, 0) = CType(i, EnumShowSelectOrder)
            m_ShowSelectOrder(i) = CType(i, EnumShowSelectOrder)
        Next

    End Sub

End Module
