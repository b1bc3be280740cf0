' Renumbers the picture numbers embedded in per-picture titles or comments, and holds the display
' settings that decide where such numbers appear. PicNumArrayRefresh walks a range of indices and
' keeps a running counter. The counter advances for each slot that has a picture, is not flagged
' as excluded and has text present, and the first marker-wrapped number in that text is rewritten.
' PicNumCount applies the picture, bounds and exclusion tests to count a range. When a rewritten
' text fails the Shift-JIS check, SetNonStandardText stores an RTF copy so the RTF arrays stay in
' step with the plain text.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Module mPicNum
    ''' <summary>
    ''' Sized by GetMaxEnumShowSelectOrder, so with members 0 to 4 it has indices 0 to 4, one slot
    ''' per display item.
    ''' </summary>
    Public m_ShowSelectOrder(GetMaxEnumShowSelectOrder(GetType(EnumShowSelectOrder))) As EnumShowSelectOrder

    'タイトル（コメント）:表示コードチェックボックス
    Public m_CommentShowMultiSelect As Integer
    'タイトル（コメント）:ファイル拡張子　0=Ｎｏ表示　1=拡張子を除く　2=拡張子を表示
    Public m_FileExtention As Integer

    Public m_PictureDateFormat As Integer
    Public m_FlagDatePrefix As Boolean
    Public m_strDatePrefix As String

    ''' <summary>
    ''' Left and right markers that surround a picture number inside title or comment text;
    ''' PicNumArrayRefresh copies them at entry and finds the number by the first occurrence of the
    ''' left marker.
    ''' </summary>
    Public m_strPicNumFormatLeft As String
    Public m_strPicNumFormatRight As String

    ''' <summary>
    ''' Added as m_PicStartNum - 1 to the starting count in PicNumArrayRefresh, so 1 numbers from 1
    ''' and 10 numbers from 10.
    ''' </summary>
    Public m_PicStartNum As Integer
    Public m_StartNumKind As EnumStartNumKind = EnumStartNumKind.MM_StartNum
    Public m_PicNumFormat As Integer

    ''' <summary>
    ''' At most this many characters after the left marker are read as the old number.
    ''' </summary>
    Private Const emNum As Integer = 4

    ''' <summary>
    ''' Values 0 to 3 are single-choice modes, while 4 to 64 are separate bits that can be combined
    ''' in one Integer, as m_CommentShowMultiSelect is tested.
    ''' </summary>
    Public Enum EnumShowSelect
        mm_UserInput
        mm_OnlyFileName
        mm_OnlySATUEIBI
        mm_OnlyPicNum
        mm_FileName = 4
        mm_SATUEIBI = 8
        mm_PicNum = 16
        mm_IDOKEIDO = 32
        mm_Direction = 64
    End Enum

    Public Enum EnumShowSelectOrder
        mm_FileName
        mm_SATUEIBI
        mm_PicNum
        mm_IDOKEIDO
        mm_Direction
    End Enum
    'タイトル 単一選択
    Public m_TitleShowOneSelect As EnumShowSelect
    Enum EnumStartNumKind
        MM_StartNum
        MM_SeriesNum
    End Enum

    ''' <summary>
    ''' Scans every value of the given enum type and returns the largest as an Integer; starting
    ''' from Integer.MinValue lets negative values count too.
    ''' </summary>
    Public Function GetMaxEnumShowSelectOrder(ByVal _Enum As System.Type) As Integer
        Dim tmp As Integer
        Dim retVal As Integer = Integer.MinValue
        For Each val As Object In System.Enum.GetValues(_Enum)
            tmp = CType(val, Integer)
            If tmp > retVal Then retVal = tmp
        Next
        Return retVal
    End Function

    Public Function TitleShowSelectIncludePicNum() As Boolean
        If m_TitleShowOneSelect = EnumShowSelect.mm_OnlyPicNum Then
            Return True
        End If
        Return False
    End Function

    Public Function CommentShowSelectIncludePicNum() As Boolean
        ' And binds tighter than Or, so this reads (value = 3) Or (value And 16): true for
        ' single-choice mode 3 or for any combination holding the number bit, such as 20 = 4 + 16.
        If m_CommentShowMultiSelect = 3 Or m_CommentShowMultiSelect And EnumShowSelect.mm_PicNum Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Counts slots in NStart..NEnd that have a picture, lie within the album info bounds and are
    ''' not flagged to skip numbering.
    ''' </summary>
    Public Function PicNumCount(ByVal NStart As Integer, ByVal NEnd As Integer) As Integer
        Dim Count As Integer = 0
        Dim LoopCount As Integer
        For LoopCount = NStart To NEnd
            If PicArray(LoopCount) <> String.Empty Then
                If LoopCount <= cDrawPicture.GetUbound(m_AlbumPicInfo, 0) Then
                    If Not m_AlbumPicInfo(LoopCount).FlagExcludePicNum Then
                        Count += 1
                    End If
                End If
            End If
        Next
        Return Count
    End Function

    Public Sub PicNumArrayRefresh(ByVal NStart As Integer, ByVal NEnd As Integer, ByVal CP As Integer, ByVal tmpPicNum As Integer)
        ' Any runtime error, such as a Substring past the end of a short text, continues at the
        ' next statement instead of leaving the loop, so one malformed entry does not stop the
        ' rest.
        On Error Resume Next
        Dim i As Integer
        Dim P As Integer
        Dim I_Comma As Integer
        Dim WorkFrom As String
        Dim WorkTo As String
        Dim IntWk As Integer
        Dim WorkStr As String
        Dim FormerStr As String
        Dim FormerBlankStr As String
        Dim strPicNumFormatLeft As String = m_strPicNumFormatLeft
        Dim strPicNumFormatRight As String = m_strPicNumFormatRight

        ' tmpPicNum is the count of numbered pictures before NStart; e.g. 5 with m_PicStartNum 10
        ' leaves 14 here, and the first picture handled gets 15.
        tmpPicNum = tmpPicNum + (m_PicStartNum - 1)
        For i = NStart To NEnd
            If i <= cDrawPicture.GetUbound(m_AlbumPicInfo, 0) Then
                If Not m_AlbumPicInfo(i).FlagExcludePicNum Then
                    If CP = 0 Then
                        WorkStr = TitleArray(i)
                    Else
                        WorkStr = CommentArray(i)
                    End If
                    If WorkStr IsNot Nothing Then
                        If PicArray(i) <> String.Empty Then
                            ' The counter moves even when the text is empty or has no marker, so
                            ' later pictures keep their positions.
                            tmpPicNum += 1
                            If WorkStr <> String.Empty Then
                                I_Comma = WorkStr.IndexOf(strPicNumFormatLeft)
                                If I_Comma >= 0 Then
                                    FormerStr = WorkStr.Substring(I_Comma + strPicNumFormatLeft.Length)
                                    If FormerStr.Length > emNum Then
                                        WorkFrom = WorkStr.Substring(I_Comma + strPicNumFormatLeft.Length, emNum)
                                    Else
                                        WorkFrom = FormerStr
                                    End If
                                    ' The old number ends at the first half-width or full-width
                                    ' space, and Val then reads its leading digits; e.g. a marker
                                    ' followed by "12 a" gives 12.
                                    P = WorkFrom.IndexOf(Space$(1))
                                    If P >= 0 Then WorkFrom = WorkFrom.Substring(0, P)

                                    '追加処理全角スペース
                                    P = WorkFrom.IndexOf("　")
                                    If P >= 0 Then WorkFrom = WorkFrom.Substring(0, P)
                                    IntWk = Val(WorkFrom)
                                    WorkTo = strPicNumFormatLeft & IntWk.ToString & strPicNumFormatRight
                                    FormerBlankStr = String.Empty
                                    ' Checks the character right after the rebuilt old token; a
                                    ' following space of either width joins the search text and is
                                    ' written back, so the gap after the number survives the
                                    ' replace.
                                    WorkFrom = WorkStr.Substring(I_Comma + WorkTo.Length, 1)
                                    If WorkFrom = " " Then
                                        WorkTo = WorkTo + " "
                                        FormerBlankStr = " "
                                    ElseIf WorkFrom = "　" Then
                                        WorkTo = WorkTo + "　"
                                        FormerBlankStr = "　"
                                    End If
                                    If CP = 0 Then
                                        ' Replaces only the first match, with case-sensitive
                                        ' comparison.
                                        TitleArray(i) = Replace(WorkStr, WorkTo, strPicNumFormatLeft & tmpPicNum & strPicNumFormatRight & FormerBlankStr, 1, 1, CompareMethod.Binary)
                                        SetNonStandardText(TitleArray(i), i, True)
                                    Else
                                        CommentArray(i) = Replace(WorkStr, WorkTo, strPicNumFormatLeft & tmpPicNum & strPicNumFormatRight & FormerBlankStr, 1, 1, CompareMethod.Binary)
                                        SetNonStandardText(CommentArray(i), i, False)
                                    End If
                                End If
                            Else
                                If CP = 0 Then
                                    TitleArray(i) = WorkStr
                                Else
                                    CommentArray(i) = WorkStr
                                End If
                            End If
                        Else
                            ' With no picture in this slot, text that still carries a number
                            ' marker is cleared along with its RTF copy, while text without a
                            ' marker is kept.
                            I_Comma = WorkStr.IndexOf(strPicNumFormatLeft)
                            If I_Comma >= 0 Then
                                WorkStr = String.Empty
                            End If
                            If CP = 0 Then
                                TitleArray(i) = WorkStr
                                If WorkStr = String.Empty Then
                                    If cDrawPicture.GetUbound(RTFTitleArray, 0) >= i Then
                                        RTFTitleArray(i) = String.Empty
                                    End If
                                End If
                            Else
                                CommentArray(i) = WorkStr
                                If WorkStr = String.Empty Then
                                    If cDrawPicture.GetUbound(RTFCommentArray, 0) >= i Then
                                        RTFCommentArray(i) = String.Empty
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next i

    End Sub

    ''' <summary>
    ''' When the text fails the Shift-JIS check, a temporary RichTextBoxEx converts it to RTF and
    ''' stores it in the title or comment RTF array if the index is within bounds; otherwise the
    ''' stored RTF is left as it was.
    ''' </summary>
    Private Sub SetNonStandardText(ByVal strText As String, ByVal IntWk As Integer, ByVal blnTitleOrComment As Boolean)
        If Not cCheckShiftJIS.CheckShiftJIS(strText) Then
            Dim richTextBoxEx As New RichTextBoxEx()
            richTextBoxEx.Text = strText
            If blnTitleOrComment Then
                If cDrawPicture.GetUbound(RTFTitleArray, 0) >= IntWk Then
                    RTFTitleArray(IntWk) = richTextBoxEx.Rtf
                End If
            Else
                If cDrawPicture.GetUbound(RTFCommentArray, 0) >= IntWk Then
                    RTFCommentArray(IntWk) = richTextBoxEx.Rtf
                End If
            End If
            richTextBoxEx.Dispose()
        End If
    End Sub

End Module
