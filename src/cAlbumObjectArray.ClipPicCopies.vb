' Helpers for clipboard picture objects stored in the album's clip folder. The two cClipPic copy
' routines differ only in handle treatment: one makes a new bitmap or metafile handle for the
' destination, the other gives the destination the source's handle value; both pass the optional
' background board to cBKBoardCopy. GetClipBmp and GetClipEmf load a clip file into a handle and
' return 0 on any failure. GetClipPicEntryNum and GetMaxClipPicNum scan the same folder for .JPG,
' .JPEG and .EMF files and turn their names into numbers, to pick the number for the next clip
' file. Every path is built by joining m_AlbumDataFolderPath, ClipFolder and the file name
' directly.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Management
Partial Module cAlbumObjectArray
    '変数宣言=======================================================================================＊＊＊GLOBAL

    '========================================================================
    '関数名：cClipPicCopyWithHandle
    '処理　：指定されたcClipPicクラスをコピーする
    '       ：ただしメタファイルはCopyEmhMetaFileでコピーする
    '引数　：srcClipPic     ：コピー元
    '       ：dstClipPic     ：コピー先
    '戻り値：なし
    '========================================================================
    Public Sub cClipPicCopyWithHandle(ByVal srcClipPic As cClipPic, ByVal dstClipPic As cClipPic)
        ' The handler only rethrows, so an exception reaches the caller unchanged and leaves
        ' dstClipPic partly filled with whatever was assigned before the failure.
        Try
            Dim copyhnd As Integer
            Dim i As Integer
            'ハンドルのコピー
            With dstClipPic
                .FileName = srcClipPic.FileName
                .PicType = srcClipPic.PicType

                ' Bitmaps go through CopyBitmap and every other PicType is treated as an enhanced
                ' metafile; passing vbNullString as the file name to CopyEnhMetaFile makes the
                ' copy a memory metafile.
                If srcClipPic.PicType = EnumPicType.MM_Bitmap Then
                    copyhnd = CopyBitmap(srcClipPic.Handle)
                Else
                    copyhnd = CopyEnhMetaFile(srcClipPic.Handle, vbNullString)
                End If

                ' When the copy fails (result 0), the destination keeps the Handle it already had
                ' instead of being set to 0.
                If copyhnd <> 0 Then
                    .Handle = copyhnd
                End If

                .PX1 = srcClipPic.PX1
                .PY1 = srcClipPic.PY1
                .pX2 = srcClipPic.pX2
                .pY2 = srcClipPic.pY2
                .LineColorIndex = srcClipPic.LineColorIndex
                .LineWeightIndex = srcClipPic.LineWeightIndex
                .PenStyle = srcClipPic.PenStyle
                .FlagTextBoxShow = srcClipPic.FlagTextBoxShow
                .FlagGrouped = srcClipPic.FlagGrouped
                .Zorder = srcClipPic.Zorder
                ' Runs MaxIndex + 1 times, handing each group member number to the GroupObjNum
                ' setter in index order; dst is not cleared first, so the result depends on how
                ' that setter stores values.
                For i = 0 To srcClipPic.MaxIndex
                    .GroupObjNum = srcClipPic.GetGroupObjNum(i)
                Next
                .FlagBKBoard = srcClipPic.FlagBKBoard
                ' A fresh cBKBoard is made only when the source has one; if the source has none,
                ' the destination keeps any board it already held.
                If srcClipPic.m_cBKBoard IsNot Nothing Then
                    .m_cBKBoard = New cBKBoard
                    cBKBoardCopy(srcClipPic.m_cBKBoard, dstClipPic.m_cBKBoard)
                End If
                .FlagAlphaBlend = srcClipPic.FlagAlphaBlend
                .AlphaBlendPercent = srcClipPic.AlphaBlendPercent
                .Index = srcClipPic.Index
            End With
        Catch ex As Exception
            Throw
        End Try
    End Sub
    '========================================================================
    '関数名：cClipPicCopy
    '処理　：指定されたcClipPicクラスをコピーする
    '       ：ハンドルもコピー
    '引数　：srcClipPic     ：コピー元
    '       ：dstClipPic     ：コピー先
    '戻り値：なし
    '========================================================================
    Public Sub cClipPicCopy(ByVal srcClipPic As cClipPic, ByVal dstClipPic As cClipPic)

        Dim i As Integer
        'ハンドルのコピー
        With dstClipPic
            .FileName = srcClipPic.FileName
            ' The handle value itself is assigned, so both objects refer to the same GDI object,
            ' and deleting it through either one invalidates it for the other.
            .Handle = srcClipPic.Handle
            .PX1 = srcClipPic.PX1
            .PY1 = srcClipPic.PY1
            .pX2 = srcClipPic.pX2
            .pY2 = srcClipPic.pY2
            .LineColorIndex = srcClipPic.LineColorIndex
            .LineWeightIndex = srcClipPic.LineWeightIndex
            .PenStyle = srcClipPic.PenStyle
            .FlagTextBoxShow = srcClipPic.FlagTextBoxShow
            .PicType = srcClipPic.PicType
            .FlagGrouped = srcClipPic.FlagGrouped
            .Zorder = srcClipPic.Zorder
            For i = 0 To srcClipPic.MaxIndex
                .GroupObjNum = srcClipPic.GetGroupObjNum(i)
            Next
            .FlagBKBoard = srcClipPic.FlagBKBoard
            ' As in cClipPicCopyWithHandle, a null source board leaves the destination's board
            ' untouched.
            If srcClipPic.m_cBKBoard IsNot Nothing Then
                .m_cBKBoard = New cBKBoard
                cBKBoardCopy(srcClipPic.m_cBKBoard, dstClipPic.m_cBKBoard)
            End If
            .FlagAlphaBlend = srcClipPic.FlagAlphaBlend
            .AlphaBlendPercent = srcClipPic.AlphaBlendPercent
            .Index = srcClipPic.Index
        End With

    End Sub
    '========================================================================
    '関数名：cBKBoardCopy
    '処理　：指定されたcBKBoardクラスをコピーする
    '引数　：srcBKBoard     ：コピー元
    '       ：dstBKBoard     ：コピー先
    '戻り値：なし
    '========================================================================
    Public Sub cBKBoardCopy(ByVal srcBKBoard As cBKBoard, ByVal dstBKBoard As cBKBoard)
        Dim i As Integer
        Dim DestNum As Integer

        With dstBKBoard

            .StyleName = srcBKBoard.StyleName

            ' The row arrays are copied for the fixed indexes 0 to 6, seven rows, whatever the
            ' source holds beyond that.
            For i = 0 To 6
                .RowDesign(i) = srcBKBoard.RowDesign(i)
            Next

            .RatioIndex = srcBKBoard.RatioIndex
            .WidthIndex = srcBKBoard.WidthIndex
            .BackColorIndex = srcBKBoard.BackColorIndex
            .LineColorIndex = srcBKBoard.LineColorIndex
            .OuterLineWeightIndex = srcBKBoard.OuterLineWeightIndex
            .InnerLineWeightIndex = srcBKBoard.InnerLineWeightIndex
            .AddShade = srcBKBoard.AddShade
            .ShadeLocationIndex = srcBKBoard.ShadeLocationIndex

            .ItemFontName = srcBKBoard.ItemFontName
            .ItemFontBold = srcBKBoard.ItemFontBold
            .ItemFontSizeIndex = srcBKBoard.ItemFontSizeIndex
            .ItemFontColorIndex = srcBKBoard.ItemFontColorIndex
            .BKItemAlignH = srcBKBoard.BKItemAlignH

            .Item1Adjust = srcBKBoard.Item1Adjust
            .Item2Adjust = srcBKBoard.Item2Adjust

            .ContentFontName = srcBKBoard.ContentFontName
            .ContentFontBold = srcBKBoard.ContentFontBold
            .ContentFontSizeIndex = srcBKBoard.ContentFontSizeIndex
            .ContentFontColorIndex = srcBKBoard.ContentFontColorIndex
            .BKContentAlignH = srcBKBoard.BKContentAlignH

            For i = 0 To 6
                .RowItem1ListString(i) = srcBKBoard.RowItem1ListString(i)
                .RowItem2ListString(i) = srcBKBoard.RowItem2ListString(i)
                .RowContents1(i) = srcBKBoard.RowContents1(i)
                .RowContents2(i) = srcBKBoard.RowContents2(i)
            Next

            .FreeSectionFontName = srcBKBoard.FreeSectionFontName
            .FreeSectionFontBold = srcBKBoard.FreeSectionFontBold
            .FreeSectionFontSizeIndex = srcBKBoard.FreeSectionFontSizeIndex
            .FreeSectionFontColorIndex = srcBKBoard.FreeSectionFontColorIndex
            .FreeSectionAlignH = srcBKBoard.FreeSectionAlignH
            .FreeSectionAlignV = srcBKBoard.FreeSectionAlignV
            .FreeSectionULine = srcBKBoard.FreeSectionULine

            .FreeSectionText = srcBKBoard.FreeSectionText
            .LocationIndex = srcBKBoard.LocationIndex
            .LocationOffset = srcBKBoard.LocationOffset
            .FreeSectionIndent = srcBKBoard.FreeSectionIndent

            ' Copies MemberNum entries of the two member arrays; with MemberNum 0 the bound is -1
            ' and nothing is copied. MemberNum itself is not assigned to the destination here.
            DestNum = srcBKBoard.MemberNum - 1
            For i = 0 To DestNum
                .MemberClass(i) = srcBKBoard.MemberClass(i)
                .MemberObjNum(i) = srcBKBoard.MemberObjNum(i)
            Next
        End With
    End Sub
    '========================================================================
    '関数名：GetClipBmp
    '処理　：指定されたクリップボード写真を描く
    '　　　：ビットマップハンドルを返す
    '引数　：FileName       ：描くファイル名
    '戻り値：ビットマップハンドル
    '========================================================================
    Public Function GetClipBmp(ByVal FileName As String) As Integer

        Dim hBmp As Integer
        Dim PicWidth As Integer
        Dim PicHeight As Integer
        Dim result As Integer
        Dim FullPath As String

        ' The full path is the album data folder, then ClipFolder, then FileName, joined with no
        ' separator added.
        FullPath = cPublicVar.m_AlbumDataFolderPath & cAlbumObjectDraw.ClipFolder & FileName
        'ファイルの存在確認
        If File.Exists(FullPath) = False Then
            GetClipBmp = Nothing
            Exit Function
        End If

        ' hBmp starts at 0 and is read after DrawPic, so a handle is returned only when DrawPic
        ' reports 0 and leaves a nonzero value there. Nothing, assigned to an Integer result,
        ' makes the function return 0.
        result = cDrawPicture.DrawPic(FullPath, hBmp, 0, 0, False, False, PicWidth, PicHeight)

        'リターン条件
        If result <> 0 Then
            GetClipBmp = Nothing
            Exit Function
        End If

        If hBmp <> 0 Then
            GetClipBmp = hBmp
        Else
            GetClipBmp = Nothing
        End If

    End Function
    '========================================================================
    '関数名：GetClipEmf
    '処理　：指定されたクリップボードメタファイルのハンドルを返す
    '引数　：FileName       ：描くファイル名
    '戻り値：メタファイルハンドル
    '========================================================================
    Public Function GetClipEmf(ByVal FileName As String) As Integer
        Dim fullpath As String
        Dim hEmf As Integer
        Dim hEmfCopy As Integer

        fullpath = cPublicVar.m_AlbumDataFolderPath & cAlbumObjectDraw.ClipFolder & FileName
        'ファイルの存在確認
        If File.Exists(fullpath) = False Then
            GetClipEmf = Nothing
            Exit Function
        End If
        ' GetEnhMetaFile gives a handle tied to the file on disk.
        hEmf = GetEnhMetaFile(fullpath)

        If hEmf <> 0 Then
            ' The loaded metafile is copied into memory and the file-based handle is deleted
            ' straight away, so the caller gets only the memory copy and the file is no longer
            ' held open. Either step failing gives 0.
            hEmfCopy = CopyEnhMetaFile(hEmf, vbNullString)
            DeleteEnhMetaFile(hEmf)
            If hEmfCopy <> 0 Then
                GetClipEmf = hEmfCopy
            Else
                GetClipEmf = Nothing
            End If
        Else
            GetClipEmf = Nothing
        End If

    End Function
    '========================================================================
    '関数名：GetClipPicEntryNum
    '処理　：登録番号を返す
    '引数　：なし
    '戻り値：登録番号
    '========================================================================
    Public Function GetClipPicEntryNum() As Integer
        Dim FileNum As Integer
        Dim FileData As String
        Dim TotalFileNum As Integer
        Dim i As Integer
        Dim S As Integer
        Dim K As Integer
        Dim tmpStr As String
        Dim tmpNum As Integer
        Dim Temp() As Integer
        Dim FolderName As String
        Dim FileList() As String

        ' Any runtime error, for example Substring on a name that is empty without its extension,
        ' jumps to ErrorHandler and returns 0.
        On Error GoTo ErrorHandler


        TotalFileNum = 0

        FolderName = cPublicVar.m_AlbumDataFolderPath & cAlbumObjectDraw.ClipFolder

        ' Results: 0 if the folder is missing, 1 if it holds no matching files, otherwise the
        ' smallest free number.
        If cAlbum1.DirectoryExists(FolderName) Then
            FileList = Directory.GetFiles(FolderName, "*", SearchOption.TopDirectoryOnly)
            If FileList IsNot Nothing Then
                For S = 0 To FileList.Length - 1

                    ' The extension from GetKAKUTYOSI is matched against upper-case forms only.
                    FileData = cAlbum1.GetKAKUTYOSI(FileList(S))
                    Select Case FileData
                        Case ".JPG", ".JPEG", ".EMF"
                        Case Else
                            Continue For 'JPEGとEMF以外のファイル時は次の検索へ
                    End Select

                    tmpStr = Path.GetFileNameWithoutExtension(FileList(S))

                    ' The first character of the name is dropped and Val parses the leading number
                    ' of the rest, so "P0012" gives 12; a rest with no leading digits gives 0.
                    tmpStr = tmpStr.Substring(1)
                    FileNum = Val(tmpStr)

                    ' Temp grows by one element per matching file, so it holds exactly
                    ' TotalFileNum numbers.
                    ReDim Preserve Temp(TotalFileNum)
                    Temp(TotalFileNum) = FileNum

                    TotalFileNum = TotalFileNum + 1
                Next S
            End If
        Else
            GetClipPicEntryNum = 0
            Exit Function
        End If


        If TotalFileNum = 0 Then
            GetClipPicEntryNum = 1
            Exit Function
        End If

        ' Shell sort with gaps 1, 4, 13, 40, ...; the first gap is the smallest one at least
        ' TotalFileNum / 3. For 10 files: 1 < 3.33 gives 4, which stops the loop, so the passes
        ' use 4 and then 1.
        K = 1
        Do Until K >= TotalFileNum / 3
            K = 3 * K + 1
        Loop

        ' Each pass is an insertion sort over elements K apart, stopping a backward walk at the
        ' first pair already in order; Int(K / 3) steps 4 to 1 to 0, so the last pass always has
        ' gap 1 and leaves Temp ascending.
        Do Until K <= 0
            For S = K To TotalFileNum - 1
                For i = S - K To 0 Step -K
                    If Temp(i) > Temp(i + K) Then
                        tmpNum = Temp(i)
                        Temp(i) = Temp(i + K)
                        Temp(i + K) = tmpNum
                    Else
                        Exit For
                    End If
                Next i
            Next S
            K = Int(K / 3)
        Loop


        ' If number 1 is free, it is returned first.
        If Temp(0) > 1 Then
            GetClipPicEntryNum = 1
            Exit Function
        End If


        ' Returns the first gap in the sorted numbers: for 1, 2, 4 it gives 3. Duplicates such as
        ' 3 from both a .JPG and a .EMF never count as a gap.
        For i = 0 To TotalFileNum - 2
            If Temp(i) + 1 < Temp(i + 1) Then
                GetClipPicEntryNum = Temp(i) + 1
                Exit Function
            End If
        Next i
        ' With no gap, one more than the largest number; 1, 2, 3 gives 4.
        GetClipPicEntryNum = Temp(TotalFileNum - 1) + 1

        Exit Function

ErrorHandler:
        GetClipPicEntryNum = 0

    End Function
    '========================================================================
    '関数名：GetMaxClipPicNum
    '処理　：登録できる最大ファイル番号を返す
    '戻り値：最大ファイル番号
    '========================================================================
    Public Function GetMaxClipPicNum() As Integer
        '''変数宣言
        Dim k As String
        Dim MaxFileNum, FileNum As Integer
        Dim FileData As String
        Dim FolderName As String
        Dim FileList() As String
        Dim i As Integer

        ' With Resume Next, a failing statement is skipped and the scan goes on, so a bad file
        ' name does not stop the search or change the return path.
        On Error Resume Next
        MaxFileNum = 0
        FolderName = cPublicVar.m_AlbumDataFolderPath & cAlbumObjectDraw.ClipFolder
        If Not cAlbum1.DirectoryExists(FolderName) Then
            GetMaxClipPicNum = 0
            Exit Function
        End If

        If cAlbum1.DirectoryExists(FolderName) Then
            FileList = Directory.GetFiles(FolderName, "*", SearchOption.TopDirectoryOnly)
            If FileList IsNot Nothing Then
                For i = 0 To FileList.Length - 1

                    FileData = cAlbum1.GetKAKUTYOSI(FileList(i))
                    Select Case FileData
                        Case ".JPG", ".JPEG", ".EMF"
                        Case Else
                            Continue For 'JPEGとEMF以外のファイル時は次の検索へ
                    End Select

                    k = Path.GetFileNameWithoutExtension(FileList(i))

                    ' Numbers are parsed as in GetClipPicEntryNum: first character dropped,
                    ' leading number read by Val.
                    k = k.Substring(1)
                    FileNum = Val(k)

                    If MaxFileNum < FileNum Then
                        MaxFileNum = FileNum
                    End If
                Next i
            End If
        End If
        ' Returns the largest number plus one, ignoring gaps: 1, 2, 4 gives 5, where
        ' GetClipPicEntryNum gives 3. An existing folder with no matching files gives 1.
        GetMaxClipPicNum = MaxFileNum + 1
    End Function
    '========================================================================
    '関数名：IsAllObjectExists
    '処理　：描かれるオブジェクトが全てあるかどうか？
    '引数　：PicNum    ：写真枚数
    '       ：Index    ：描く位置
    '戻り値：全てある時True
    '========================================================================
    Private Function IsAllObjectExists(ByVal Index As Integer, ByVal PicNum As Integer) As Boolean

        ' True when the object count plus the AddLineArray value for this Index and PicNum is
        ' nonzero, so 0 objects with 2 lines still counts as True.
        If cAlbumObjectDraw.GetObjectNum(Index, PicNum) + AddLineArray(Index, PicNum) = 0 Then
            IsAllObjectExists = False
        Else
            IsAllObjectExists = True
        End If

    End Function


    '========================================================================
    '関数名：retNearFontsize
    '処理　：文字サイズを最も近い大きさに返す
    '引数　：tmpFontSize    ：文字サイズ
    '戻り値：最も近い文字サイズ
    '========================================================================
    Private Function retNearFontsize(ByVal tmpFontSize As Integer) As Integer
        ' Sizes 6 to 20 pass through unchanged, and anything below 6 becomes 6.
        If tmpFontSize >= 6 And tmpFontSize <= 20 Then
            retNearFontsize = tmpFontSize
        ElseIf tmpFontSize < 6 Then
            retNearFontsize = 6
        ElseIf tmpFontSize > 20 Then

            ' Above 20 the size is rounded down to an even step and capped: 21 gives 20, 23 gives
            ' 22, 27 gives 26, and 28 or more gives 28.
            Select Case tmpFontSize
                Case Is < 22
                    retNearFontsize = 20
                Case Is < 24
                    retNearFontsize = 22
                Case Is < 26
                    retNearFontsize = 24
                Case Is < 28
                    retNearFontsize = 26
                Case Else
                    retNearFontsize = 28
            End Select
        End If
    End Function

End Module
