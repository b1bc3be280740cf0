' Restores photo-layout style settings from a flat array of saved text entries. It starts reading
' at position k and leaves k just past the last entry it consumed, so the caller can go on reading
' the following sections. VerName decides how many layout sets are read (four or ten), which
' optional grids each set contains and which trailing sections are present. Sections absent for a
' version get default values instead of being read. Results go into the shared arrays
' cPublicVar.tmLayoutName, cPublicVar.tmStyle and mBKBoard.m_BKBoardStyleInfo. The read order
' below is the data format itself: one entry skipped or added shifts every later field.
Option Strict Off
Option Explicit On

Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core
Partial Module mFileOpenNew
    '最低限必要なファイルを読み込みます。

    Public Sub SetLayoutSettingData(ByVal VerName As String, ByRef k As Integer, ByVal FlagArrayList As Boolean)
        'レイアウト設定情報を初期化
        Dim FlagR As Boolean
        ' k is ByRef and acts as the read cursor shared with the caller: on entry it indexes the
        ' first layout entry, on return it points at the first entry after this routine's data. R
        ' selects a layout set, i a grid row (0 to 3) and j a grid column (0 to 5).
        Dim i As Integer, j As Integer, R As Integer, C As Integer, v As Integer
        ' Every read below indexes this array. An index past its end raises
        ' IndexOutOfRangeException, and outside the Try blocks near the end that exception escapes
        ' to the caller.
        Dim tmpStrXData() As String

        ' When FlagArrayList is False the module-level strXData array is used directly (the array
        ' reference is shared, not copied). Otherwise the block-reader's ArrayList is turned into
        ' an array.
        If Not FlagArrayList Then
            tmpStrXData = strXData
        Else
            ' ArrayList.ToArray(Type) builds a new String array and throws InvalidCastException if
            ' any element is not a String.
            tmpStrXData = CType(mFileOpenNewestByBlock.m_strXDataArrayList.ToArray(GetType(String)), String())
        End If
        '----------2.03.18で変更
        If IsVersionNameOver(VerName, "ProVer2.03.18", String.Empty) = True Then
            ' v is the highest layout-set index read in the main loop: 9 gives ten sets, 3 gives
            ' four. The ProVer2.09.20 and ProVer2.10.19 sections below also use v, while later
            ' sections always run to 9.
            v = 9
        Else
            v = 3
        End If
        ' Clears tmLayoutName only over the sets 0 to v that the main loop is about to fill. Sets
        ' above v keep whatever they held before.
        For R = 0 To v
            '初期化
            For i = 0 To 3
                For j = 0 To 5
                    '----------2.03.18で改ページ用のレイアウト数を3から9に増やした
                    cPublicVar.tmLayoutName(i, j, R) = String.Empty
                Next
            Next
        Next
        ' Each layout set is a run of 4x6 grids of 24 entries in fixed order. There are 36
        ' unconditional grids (864 entries) up to the version checks and 30 more (720 entries) for
        ' the comment, header and footer fonts, plus the version-gated grids.
        For R = 0 To v
            For i = 0 To 3
                For j = 0 To 5
                    ' Offset k + j + 6 * i stores a grid row by row, six entries per i. For
                    ' example, i = 2 and j = 3 reads k + 15, and the last cell (i = 3, j = 5)
                    ' reads k + 23, which is why every grid is followed by k = k + 24.
                    cPublicVar.tmLayoutName(i, j, R) = tmpStrXData(k + j + 6 * i)
                Next
            Next
            ' Each k = k + 24 must stay paired with its grid. If a step is dropped, the next field
            ' rereads this grid; if one is added, a grid is skipped.
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    ' Val returns 0 for text that does not start with a number, so zero, negative
                    ' and non-numeric counts all fall back to 1. For example, "3" gives 3, while
                    ' "0" and "abc" both give 1. This keeps the row count of every cell at least
                    ' 1.
                    If Val(tmpStrXData(k + j + 6 * i)) > 0 Then
                        cPublicVar.tmStyle(i, j, R).tmTatenum = Val(tmpStrXData(k + j + 6 * i))
                    Else
                        cPublicVar.tmStyle(i, j, R).tmTatenum = 1
                    End If
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    ' Same floor of 1 for the column count, with the same fallback for zero,
                    ' negative or non-numeric text.
                    If Val(tmpStrXData(k + j + 6 * i)) > 0 Then
                        cPublicVar.tmStyle(i, j, R).tmYokonum = Val(tmpStrXData(k + j + 6 * i))
                    Else
                        cPublicVar.tmStyle(i, j, R).tmYokonum = 1
                    End If
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    ' From here numeric fields go through Val with no floor, so a missing or
                    ' non-numeric entry is stored as 0.
                    cPublicVar.tmStyle(i, j, R).tmHeadH = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFootH = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmTitleH = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmCommentH = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmHPV = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFPV = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmPPV = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmPPH = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmPCV = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmPCH = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmnRatio = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmPhotoMin = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmCommentMinW = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmCommentMaxW = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    ' The flag fields take the raw text without Val. Under Option Strict Off the
                    ' string is converted implicitly to the field's type on assignment, so text
                    ' that cannot convert throws here.
                    cPublicVar.tmStyle(i, j, R).tmFlagTitle = tmpStrXData(k + j + 6 * i)
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFlagComment = tmpStrXData(k + j + 6 * i)
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFlagHeader = tmpStrXData(k + j + 6 * i)
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFlagFooter = tmpStrXData(k + j + 6 * i)
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    ' Font name is read through Val, so this entry holds a number rather than a
                    ' typeface name. The same holds for every font group below.
                    cPublicVar.tmStyle(i, j, R).tmPicFont.tmFontName = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmPicFont.tmFontSize = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmPicFont.tmStyle1 = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmPicFont.tmStyle2 = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmPicFont.tmStyleColor = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmTitleFont.tmFontName = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    ' Bold is taken as raw text, like the other flag fields, and converted
                    ' implicitly.
                    cPublicVar.tmStyle(i, j, R).tmTitleFont.tmFontBold = tmpStrXData(k + j + 6 * i)
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmTitleFont.tmFontSize = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmTitleFont.tmFontColor = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmTitleFont.tmAlignH = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmTitleFont.tmAlignV = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmTitleFont.tmULine = tmpStrXData(k + j + 6 * i)
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmTitleFont.tmStyle1 = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmTitleFont.tmStyle2 = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmTitleFont.tmStyleColor = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            ' After the 36th fixed grid, k points at the first version-gated grid.
            k = k + 24
            '-----------2.01で削除

            If IsVersionNameOver(VerName, "Ver1.01", "Ver1.02") = True Then
                ' When IsVersionNameOver places VerName in the Ver1.01 to Ver1.02 range, four
                ' grids are present here. The first is skipped unread, and the other three are
                ' read into the locals FlagR and C and not kept, so the block's effect is to
                ' advance k by 96.
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        FlagR = tmpStrXData(k + j + 6 * i)
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        C = Val(tmpStrXData(k + j + 6 * i))
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        C = Val(tmpStrXData(k + j + 6 * i))
                    Next
                Next
                k = k + 24
            End If
            '----------Ver1.10で追加
            If IsVersionNameOver(VerName, "Ver1.10", "") Then
                ' Ver1.10 and later carry six extra grids (144 entries). When this check fails,
                ' these six fields are not touched and keep their earlier values.
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmTitleShowSelect = Val(tmpStrXData(k + j + 6 * i))
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmCommentShowSelect = Val(tmpStrXData(k + j + 6 * i))
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmFileExtention = Val(tmpStrXData(k + j + 6 * i))
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmPictureDateFormat = Val(tmpStrXData(k + j + 6 * i))
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmFlagDatePrefix = tmpStrXData(k + j + 6 * i)
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmstrDatePrefix = tmpStrXData(k + j + 6 * i)
                    Next
                Next
                k = k + 24
            End If
            '---------Ver1.20
            If IsVersionNameOver(VerName, "Ver1.20", "") Then
                ' Ver1.20 and later carry four more grids (96 entries): two picture-number format
                ' texts, the start number and the format code.
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmstrPicNumFormatLeft = tmpStrXData(k + j + 6 * i)
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmstrPicNumFormatRight = tmpStrXData(k + j + 6 * i)
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmPicStartNum = Val(tmpStrXData(k + j + 6 * i))
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmPicNumFormat = Val(tmpStrXData(k + j + 6 * i))
                    Next
                Next
                k = k + 24

            End If
            ' The comment, header and footer font groups are read for every version, ten grids
            ' each. They use the same field order as the title font group: name, bold, size,
            ' colour, horizontal and vertical align, underline and three style values.
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmCommentFont.tmFontName = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmCommentFont.tmFontBold = tmpStrXData(k + j + 6 * i)
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmCommentFont.tmFontSize = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmCommentFont.tmFontColor = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmCommentFont.tmAlignH = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmCommentFont.tmAlignV = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmCommentFont.tmULine = tmpStrXData(k + j + 6 * i)
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmCommentFont.tmStyle1 = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmCommentFont.tmStyle2 = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmCommentFont.tmStyleColor = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmHeaderFont.tmFontName = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmHeaderFont.tmFontBold = tmpStrXData(k + j + 6 * i)
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmHeaderFont.tmFontSize = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmHeaderFont.tmFontColor = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmHeaderFont.tmAlignH = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmHeaderFont.tmAlignV = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmHeaderFont.tmULine = tmpStrXData(k + j + 6 * i)
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmHeaderFont.tmStyle1 = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmHeaderFont.tmStyle2 = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmHeaderFont.tmStyleColor = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFooterFont.tmFontName = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFooterFont.tmFontBold = tmpStrXData(k + j + 6 * i)
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFooterFont.tmFontSize = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFooterFont.tmFontColor = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFooterFont.tmAlignH = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFooterFont.tmAlignV = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFooterFont.tmULine = tmpStrXData(k + j + 6 * i)
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFooterFont.tmStyle1 = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFooterFont.tmStyle2 = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            For i = 0 To 3
                For j = 0 To 5
                    cPublicVar.tmStyle(i, j, R).tmFooterFont.tmStyleColor = Val(tmpStrXData(k + j + 6 * i))
                Next
            Next
            k = k + 24
            '-----ver1.09
            If IsVerNameOverVersion109(VerName) Then
                ' Five grids (120 entries) are present when IsVerNameOverVersion109 is True.
                ' Worked size: if the Ver1.10, Ver1.20 and 1.09 checks pass and the Ver1.01–1.02
                ' check fails, one set spans 864 + 144 + 96 + 720 + 120 = 1944 entries, and with v
                ' = 9 the loop consumes 19440.
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmMamezuFont.tmStyle1 = Val(tmpStrXData(k + j + 6 * i))
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmMamezuFont.tmStyle2 = Val(tmpStrXData(k + j + 6 * i))
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmMamezuFont.tmStyleColor = Val(tmpStrXData(k + j + 6 * i))
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmMamezuFont.tmAlignH = Val(tmpStrXData(k + j + 6 * i))
                    Next
                Next
                k = k + 24
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmMamezuShow = tmpStrXData(k + j + 6 * i)
                    Next
                Next
                k = k + 24
            End If
        Next
        ' When the 1.09 grids were not in the data, cAlbum1.SetRegularMamezuData is called once,
        ' after every set has been read, instead of any per-cell values.
        If IsVerNameOverVersion109(VerName) = False Then
            cAlbum1.SetRegularMamezuData()
        End If

        ' The board-style section is not grid-shaped: entries are read one at a time for each
        ' element of m_BKBoardStyleInfo in index order. How many entries it consumes depends on
        ' the current bounds of these arrays, so they must already be sized to match the saved
        ' data before this runs.
        If IsVersionNameOver(VerName, "ProVer2.07.17", String.Empty) = True Then '----------2.07.17で背景図版追加
                For i = 0 To cDrawPicture.GetUbound(mBKBoard.m_BKBoardStyleInfo, 0)
                    mBKBoard.m_BKBoardStyleInfo(i).tmStyleName = tmpStrXData(k)
                    k = k + 1
                    ' One entry per row design, up to the current upper bound of tmRowDesign.
                    For j = 0 To cDrawPicture.GetUbound(mBKBoard.m_BKBoardStyleInfo(i).tmRowDesign, 0)
                        mBKBoard.m_BKBoardStyleInfo(i).tmRowDesign(j) = tmpStrXData(k)
                        k = k + 1
                    Next
                    '---Ver2.11.42で設定用の変数追加
                    If IsVersionNameOver(VerName, "ProVer2.11.42", String.Empty) = True Then
                        ' ProVer2.11.42 and later add two string lists per style. Their lengths
                        ' also come from the arrays' current bounds.
                        For j = 0 To cDrawPicture.GetUbound(mBKBoard.m_BKBoardStyleInfo(i).tmRowItem1ListString, 0)
                            mBKBoard.m_BKBoardStyleInfo(i).tmRowItem1ListString(j) = tmpStrXData(k)
                            k = k + 1
                        Next
                        For j = 0 To cDrawPicture.GetUbound(mBKBoard.m_BKBoardStyleInfo(i).tmRowItem2ListString, 0)
                            mBKBoard.m_BKBoardStyleInfo(i).tmRowItem2ListString(j) = tmpStrXData(k)
                            k = k + 1
                        Next
                    End If
                    ' The 21 fixed fields are read at offsets k to k + 20 without moving k, and k
                    ' advances once by 21 afterwards. Adding a field means changing both the
                    ' offsets and that step. For example, a style with five row designs and no
                    ' item lists consumes 1 + 5 + 21 = 27 entries.
                    mBKBoard.m_BKBoardStyleInfo(i).tmBKBoardStyle.tmRatioIndex = Val(tmpStrXData(k))
                    mBKBoard.m_BKBoardStyleInfo(i).tmBKBoardStyle.tmBackColorIndex = Val(tmpStrXData(k + 1))
                    mBKBoard.m_BKBoardStyleInfo(i).tmBKBoardStyle.tmLineColorIndex = Val(tmpStrXData(k + 2))
                    mBKBoard.m_BKBoardStyleInfo(i).tmBKBoardStyle.tmOuterLineWeightIndex = Val(tmpStrXData(k + 3))
                    mBKBoard.m_BKBoardStyleInfo(i).tmBKBoardStyle.tmInnerLineWeightIndex = Val(tmpStrXData(k + 4))
                    mBKBoard.m_BKBoardStyleInfo(i).tmBKBoardStyle.tmAddShade = tmpStrXData(k + 5)
                    mBKBoard.m_BKBoardStyleInfo(i).tmBKBoardStyle.tmWidthIndex = Val(tmpStrXData(k + 6))
                    mBKBoard.m_BKBoardStyleInfo(i).tmBKBoardStyle.tmLocationIndex = Val(tmpStrXData(k + 7))
                    mBKBoard.m_BKBoardStyleInfo(i).tmBKBoardStyle.tmLocationOffset = Val(tmpStrXData(k + 8))
                    mBKBoard.m_BKBoardStyleInfo(i).tmRowItemFont.tmFontName = Val(tmpStrXData(k + 9))
                    mBKBoard.m_BKBoardStyleInfo(i).tmRowItemFont.tmFontBold = tmpStrXData(k + 10)
                    mBKBoard.m_BKBoardStyleInfo(i).tmRowItemFont.tmFontSizeIndex = Val(tmpStrXData(k + 11))
                    mBKBoard.m_BKBoardStyleInfo(i).tmRowItemFont.tmFontColorIndex = Val(tmpStrXData(k + 12))
                    mBKBoard.m_BKBoardStyleInfo(i).tmRowItemFont.tmBKItemAlignH = Val(tmpStrXData(k + 13))
                    mBKBoard.m_BKBoardStyleInfo(i).tmRowItemFont.tmItem1Adjust = Val(tmpStrXData(k + 14))
                    mBKBoard.m_BKBoardStyleInfo(i).tmRowItemFont.tmItem2Adjust = Val(tmpStrXData(k + 15))
                    mBKBoard.m_BKBoardStyleInfo(i).tmRowContentFont.tmFontName = Val(tmpStrXData(k + 16))
                    mBKBoard.m_BKBoardStyleInfo(i).tmRowContentFont.tmFontBold = tmpStrXData(k + 17)
                    mBKBoard.m_BKBoardStyleInfo(i).tmRowContentFont.tmFontSizeIndex = Val(tmpStrXData(k + 18))
                    mBKBoard.m_BKBoardStyleInfo(i).tmRowContentFont.tmFontColorIndex = Val(tmpStrXData(k + 19))
                    mBKBoard.m_BKBoardStyleInfo(i).tmRowContentFont.tmBKContentAlignH = Val(tmpStrXData(k + 20))
                    k = k + 21
                Next
        End If


        '----------2.09.20追加
        If IsVersionNameOver(VerName, "ProVer2.09.20", String.Empty) = True Then
            'LINEXで線種を２つにわけたため
            '----------訂正 2014/2/19 ↓
            Try
                ' From here each cell takes a single entry read sequentially with k + 1, in
                ' i-then-j order, covering (v + 1) * 24 entries (240 when v = 9). The empty Catch
                ' swallows any failure, such as reading past the array end or a failed conversion.
                ' The remaining cells keep their earlier values, and k stays where it stopped, so
                ' later sections read from there.
                For R = 0 To v
                    For i = 0 To 3
                        For j = 0 To 5
                            '----------Ver3.04.23で追加
                            cPublicVar.tmStyle(i, j, R).tmKeisenStyle2 = Val(tmpStrXData(k))
                            k = k + 1
                        Next
                    Next
                Next
            Catch ex As Exception
            End Try
            '----------訂正 2014/2/19 ↑
        End If

        '----------2.10.19追加
        If IsVersionNameOver(VerName, "ProVer2.10.19", String.Empty) = True Then
            '----------訂正 2014/2/19 ↓
            Try
                ' Same one-entry-per-cell layout for tmTitleAutoSize over sets 0 to v, with the
                ' same swallowed failures.
                For R = 0 To v
                    For i = 0 To 3
                        For j = 0 To 5
                            cPublicVar.tmStyle(i, j, R).tmTitleAutoSize = tmpStrXData(k)
                            k = k + 1
                        Next
                    Next
                Next
            Catch ex As Exception
            End Try
            '----------訂正 2014/2/19 ↑
        Else
            '-----2.10.19でタイトル文字自動縮小を追加したが、他、新規追加時に初期化しないものは
            'ここで変数を初期化してやらないといけない
            For R = 0 To v
                ' Data without this section gets False for every cell in sets 0 to v, so earlier
                ' values do not carry over.
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmTitleAutoSize = False
                    Next
                Next
            Next
        End If

        '----------Ver3.01.12追加
        If IsVersionNameOver(VerName, "ProVer3.01.12", String.Empty) = True Then
            '----------訂正 2014/2/19 ↓
            Try
                ' Logo settings always run over sets 0 to 9 regardless of v, eight entries per
                ' cell (1920 in all). The order is header height, show flag, horizontal align,
                ' vertical align, then the same four for the footer.
                For R = 0 To 9
                    For i = 0 To 3
                        For j = 0 To 5
                            cPublicVar.tmStyle(i, j, R).tmHeaderLogoinfo.LogoHeight = Val(tmpStrXData(k))
                            k = k + 1
                            cPublicVar.tmStyle(i, j, R).tmHeaderLogoinfo.FlagShow = tmpStrXData(k)
                            k = k + 1
                            cPublicVar.tmStyle(i, j, R).tmHeaderLogoinfo.AlignH = Val(tmpStrXData(k))
                            k = k + 1
                            cPublicVar.tmStyle(i, j, R).tmHeaderLogoinfo.AlignV = Val(tmpStrXData(k))
                            k = k + 1
                            cPublicVar.tmStyle(i, j, R).tmFooterLogoinfo.LogoHeight = Val(tmpStrXData(k))
                            k = k + 1
                            cPublicVar.tmStyle(i, j, R).tmFooterLogoinfo.FlagShow = tmpStrXData(k)
                            k = k + 1
                            cPublicVar.tmStyle(i, j, R).tmFooterLogoinfo.AlignH = Val(tmpStrXData(k))
                            k = k + 1
                            cPublicVar.tmStyle(i, j, R).tmFooterLogoinfo.AlignV = Val(tmpStrXData(k))
                            k = k + 1
                        Next
                    Next
                Next
            Catch ex As Exception
            End Try
            '----------訂正 2014/2/19 ↑
        Else
            '-----------3.01.12でロゴ設定を追加したため。まだ追加していないときに
            '印をロゴの高さとする
            For R = 0 To 9
                ' Without logo data, each logo height is copied from the header or footer height.
                ' For sets 0 to v those heights were loaded earlier in this call, so this branch
                ' must stay after the main loop; for sets above v they are whatever was held
                ' before. The other logo fields are not touched.
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmHeaderLogoinfo.LogoHeight = cPublicVar.tmStyle(i, j, R).tmHeadH
                        cPublicVar.tmStyle(i, j, R).tmFooterLogoinfo.LogoHeight = cPublicVar.tmStyle(i, j, R).tmFootH
                    Next
                Next
            Next
        End If
        '------------Ver3.04.23で追加
        If IsVersionNameOver(VerName, "ProVer3.04.23", String.Empty) = True Then
            '行政レイアウトを設定した場合現在の旧レイアウトと配置を区別する
            '変数をここでつくる。

            If IsVersionNameOver(VerName, "ProVer4.00.01", "ProVer4.00.29") = True Then
                '------------ProVer4.00.30で旧行政レイアウトを削除したためこちらで設定
                For R = 0 To 9
                    ' For VerName in the ProVer4.00.01 to ProVer4.00.29 range, tmPTV is forced to
                    ' 1 for all 240 cells. Nothing is read, so k does not move.
                    For i = 0 To 3
                        For j = 0 To 5
                            cPublicVar.tmStyle(i, j, R).tmPTV = 1
                        Next
                    Next
                Next

            Else
                '------------訂正 2014/2/19 ↓
                Try
                    ' Reads 240 tmPTV entries. On any failure the Catch sets every cell back to 1,
                    ' discarding values already read, while k stays at the point of failure.
                    For R = 0 To 9
                        For i = 0 To 3
                            For j = 0 To 5
                                cPublicVar.tmStyle(i, j, R).tmPTV = Val(tmpStrXData(k))
                                k = k + 1
                            Next
                        Next
                    Next
                Catch ex As Exception
                    For R = 0 To 9
                        For i = 0 To 3
                            For j = 0 To 5
                                cPublicVar.tmStyle(i, j, R).tmPTV = 1
                            Next
                        Next
                    Next
                End Try
                '------------訂正 2014/2/19 ↑
            End If


        Else
            ' Data older than this section gets tmPTV = 1 for all 240 cells.
            For R = 0 To 9
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmPTV = 1
                    Next
                Next
            Next
        End If
        '--------Ver4・00.10で追加
        If IsVersionNameOver(VerName, "ProVer4.00.10", String.Empty) = True Then
            '----------訂正 2014/2/19 ↓
            Try
                ' One round-number flag per cell over sets 0 to 9 (240 entries). Failures are
                ' swallowed as in the sections above.
                For R = 0 To 9
                    For i = 0 To 3
                        For j = 0 To 5
                            cPublicVar.tmStyle(i, j, R).tmFlagTitleShowRoundNumber = tmpStrXData(k)
                            k = k + 1
                        Next
                    Next
                Next
            Catch ex As Exception
            End Try
            '----------訂正 2014/2/19 ↑
        Else
            ' Without this section the round-number flag is False for every cell.
            For R = 0 To 9
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmFlagTitleShowRoundNumber = False
                    Next
                Next
            Next
        End If

        'Ver4・00.11で追加
        If IsVersionNameOver(VerName, "ProVer4.00.11", String.Empty) = True Then
            '----------------------Ver5.00.34で追加 通常はTrueだがタイトル番号及び写真番号を付与してある場合Falseとなる。
            '例　1-1-1などとなった場合。このデータも保存するため
            Try
                ' Four entries per cell (960 in all), in this order: attach-alphabet flag, the
                ' alphabet text, lowercase flag, and circle-or-ellipse flag. Failures are
                ' swallowed as in the sections above.
                For R = 0 To 9
                    For i = 0 To 3
                        For j = 0 To 5
                            cPublicVar.tmStyle(i, j, R).tmFlagAttatchAlphabet = tmpStrXData(k)
                            k = k + 1
                            cPublicVar.tmStyle(i, j, R).tmstrAttatchingAlpabet = tmpStrXData(k)
                            k = k + 1
                            cPublicVar.tmStyle(i, j, R).tmFlagAttatchAlphabetLowerCase = tmpStrXData(k)
                            k = k + 1
                            cPublicVar.tmStyle(i, j, R).tmFlagRoundNumberCircleOrEllipse = tmpStrXData(k)
                            k = k + 1
                        Next
                    Next
                Next
            Catch ex As Exception
            End Try
        Else
            ' Defaults for older data: no attached alphabet, empty alphabet text, uppercase, and
            ' the circle-or-ellipse flag True.
            For R = 0 To 9
                For i = 0 To 3
                    For j = 0 To 5
                        cPublicVar.tmStyle(i, j, R).tmFlagAttatchAlphabet = False
                        cPublicVar.tmStyle(i, j, R).tmstrAttatchingAlpabet = String.Empty
                        cPublicVar.tmStyle(i, j, R).tmFlagAttatchAlphabetLowerCase = False
                        cPublicVar.tmStyle(i, j, R).tmFlagRoundNumberCircleOrEllipse = True
                    Next
                Next
            Next
        End If

    End Sub


End Module
