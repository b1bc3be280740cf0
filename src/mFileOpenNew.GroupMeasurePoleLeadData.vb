' Reads the extended data of group, measure, pole, lead and line drawing objects from a flat run
' of string tokens while a file is opened. Each reader takes its tokens either straight from
' strXData or from a fresh array copied out of m_strXDataArrayList, chosen by FlagArrayList, and
' reads fields at fixed offsets from the cursor k. Because k is passed by reference and each
' reader moves it past the tokens it consumes, a caller can run readers one after another over the
' same stream. Fields added in later file formats are read only when VerName compares at or above
' the version that introduced them; otherwise a default is set or the field keeps its current
' value.
Option Strict Off
Option Explicit On

Imports IxvoRia.mMeasureObject
Imports IxvoRia.mObjectCommon
Imports IxvoRia.mArrowObject
Imports System.Windows.Forms

Partial Module mFileOpenNew

    ''' <summary>
    ''' Groupオブジェクトの拡張データを読み込む
    ''' </summary>
    ''' <param name="k"></param>
    ''' <param name="cObject"></param>
    ''' <param name="VerName"></param>
    ''' <param name="FlagArrayList"></param>
    ''' <remarks></remarks>
    Sub ReadcGroupObjectData(ByRef k As Integer, ByVal cObject As cGroup, ByVal VerName As String, ByVal FlagArrayList As Boolean)
        Dim i As Integer
        Dim kakunin As Integer
        Dim TempData() As String

        If FlagArrayList = False Then
            TempData = strXData
        Else
            TempData = m_strXDataArrayList.ToArray(GetType(String))
        End If

        With cObject
            ' Corner coordinates come first, in X1, Y1, X2, Y2 order, each passed through
            ' AdjustByDPI; Val yields 0 for a token that does not start with a number.
            .PX1 = AdjustByDPI(Val(TempData(k)))
            .PY1 = AdjustByDPI(Val(TempData(k + 1)))
            .PX2 = AdjustByDPI(Val(TempData(k + 2)))
            .PY2 = AdjustByDPI(Val(TempData(k + 3)))
            ' If the member count does not parse, TryParse leaves kakunin at 0 and the member loop
            ' reads nothing.
            Integer.TryParse(TempData(k + 4), kakunin)
            k = k + 5

            ' Each member uses two tokens, class then object number. Example: k = 10 with a count
            ' of 3 leaves k at 15 after the header and at 21 after the members.
            For i = 0 To kakunin - 1
                .MemberClass(i) = Val(TempData(k))
                .MemberObjNum(i) = Val(TempData(k + 1))
                k = k + 2
            Next

            ' Versions are compared as lowercased strings, character by character, which orders
            ' them correctly while each number part keeps its digit count; "prover2.10.01" sorts
            ' above "prover2.07.14" because '1' beats '0' at the first difference. In the example
            ' above, a 2.07.14 file holds FlagBKBoard at 21 and k moves to 22.
            If VerName.ToLower >= "ProVer2.07.14".ToLower Then
                .FlagBKBoard = CBool(TempData(k))
                k = k + 1
            Else
                .FlagBKBoard = False
            End If

            ' Rotation follows FlagBKBoard in the stream, so this check must stay after the
            ' previous one; older files get 0.
            If VerName.ToLower >= "ProVer4.00.16".ToLower Then
                .rotation = Val(TempData(k))
                k = k + 1
            Else
                .rotation = 0
            End If
        End With
    End Sub

    ''' <summary>
    ''' Measureオブジェクトの拡張データを読み込む
    ''' </summary>
    ''' <param name="k"></param>
    ''' <param name="cObject"></param>
    ''' <param name="VerName"></param>
    ''' <param name="FlagArrayList"></param>
    ''' <remarks></remarks>
    Sub ReadcMeasureObjectData(ByRef k As Integer, ByVal cObject As cMeasure, ByVal VerName As String, ByVal FlagArrayList As Boolean)
        Dim i, j As Integer
        Dim ArrowObjCount, LineObjCount As Integer
        Dim kakunin As Integer
        Dim TempData() As String

        If FlagArrayList = False Then
            TempData = strXData
        Else
            TempData = m_strXDataArrayList.ToArray(GetType(String))
        End If

        With cObject
            .Type = Val(TempData(k))
            .Row = Val(TempData(k + 1))
            ' kakunin is the number of measure entries and sizes both the text run and the
            ' staggered-flag run below.
            Integer.TryParse(TempData(k + 2), kakunin)
            k = k + 3

            ' From 2.06.16 each text is read through GetstrTextFromTwoWay with the cursor and then
            ' ChangeRichTextFormat; this loop never moves k itself, so any advance comes from that
            ' call. Older files hold one plain token per text.
            If VerName.ToLower >= "ProVer2.06.16".ToLower Then
                For j = 0 To kakunin - 1
                    .Measure(j) = ChangeRichTextFormat(GetstrTextFromTwoWay(k, FlagArrayList))
                Next j
            Else
                For j = 0 To kakunin - 1
                    .Measure(j) = TempData(k)
                    k = k + 1
                Next j
            End If

            ' Example for an older file with k = 0 and a count of 2: the header ends at 3, texts
            ' use 3 and 4, flags use 5 and 6, and the 24-token block below starts at 7 and leaves
            ' k at 31.
            For j = 0 To kakunin - 1
                ' CBool accepts True/False or numeric text and throws InvalidCastException on
                ' anything else, which stops the read.
                .FlagStaggered(j) = CBool(TempData(k))
                k = k + 1
            Next j
            .LineColorIndex = Val(TempData(k))
            .LineWeightIndex = Val(TempData(k + 1))
            .PenStyle = Val(TempData(k + 2))
            .BeginArrowHeadStyle = Val(TempData(k + 3))
            .EndArrowHeadStyle = Val(TempData(k + 4))
            .ArrowHeadSize = Val(TempData(k + 5))
            .RectFontName = Val(TempData(k + 6))
            .RectFontBold = CBool(TempData(k + 7))
            .RectFontSize = Val(TempData(k + 8))
            .RectFontColorIndex = Val(TempData(k + 9))
            .BackColorIndex = Val(TempData(k + 10))
            .RowLength = Val(TempData(k + 11))
            .ExtendLength = Val(TempData(k + 12))
            .FlagDrawMeasure = CBool(TempData(k + 13))
            .FlagAttachPreFirstLineText = CBool(TempData(k + 14))
            .FlagAttachPostFirstLineText = CBool(TempData(k + 15))
            .FlagAttachPreSecondLineText = CBool(TempData(k + 16))
            .FlagAttachPostSecondLineText = CBool(TempData(k + 17))
            .PreFirstLineText = TempData(k + 18)
            .PostFirstLineText = TempData(k + 19)
            .PreSecondLineText = TempData(k + 20)
            .PostSecondLineText = TempData(k + 21)
            ' The line and arrow counts close the fixed block and size the two number lists that
            ' follow, lines first; a count that does not parse reads as 0.
            Integer.TryParse(TempData(k + 22), LineObjCount)
            Integer.TryParse(TempData(k + 23), ArrowObjCount)
            k = k + 24

            For j = 0 To LineObjCount - 1
                .LineObjNum(j) = Val(TempData(k))
                k = k + 1
            Next j

            For j = 0 To ArrowObjCount - 1
                .ArrowObjNum(j) = Val(TempData(k))
                k = k + 1
            Next j

            .Angle = Val(TempData(k))
            k = k + 1

            If VerName.ToLower >= "ProVer2.06.05".ToLower Then
                .MeasureDecimal = Val(TempData(k))
                k = k + 1
            Else
                ' Files before 2.06.05 get two decimal places.
                .MeasureDecimal = 2
            End If

            If VerName.ToLower >= "ProVer2.06.16".ToLower Then
                ' The upper text is read like the measure texts above, and
                ' FlagMeasureInputInfoType comes from the token at k after that call; older files
                ' get an empty text and MM_Kyori.
                .strUpperMeasure = ChangeRichTextFormat(GetstrTextFromTwoWay(k, FlagArrayList))
                .FlagMeasureInputInfoType = Val(TempData(k))
                k = k + 1
            Else
                .strUpperMeasure = String.Empty
                .FlagMeasureInputInfoType = EnumMeasureInputInfoType.MM_Kyori
            End If

            ' No Else branch: files before 2.11.07 leave both sub line angles at whatever cObject
            ' already held.
            If VerName.ToLower >= "ProVer2.11.07".ToLower Then
                .SubLineAngle = Val(TempData(k))
                .OldSubLineAngle = Val(TempData(k + 1))
                k = k + 2
            End If
        End With
    End Sub

    ''' <summary>
    ''' Poleオブジェクトの拡張データを読み込む
    ''' </summary>
    ''' <param name="k"></param>
    ''' <param name="cObject"></param>
    ''' <param name="VerName"></param>
    ''' <param name="FlagArrayList"></param>
    ''' <remarks></remarks>
    Sub ReadcPoleObjectData(ByRef k As Integer, ByVal cObject As cPole, ByVal VerName As String, ByVal FlagArrayList As Boolean)
        Dim lLoop As Integer
        Dim LineCount As Integer
        Dim TempData() As String

        If FlagArrayList = False Then
            TempData = strXData
        Else
            TempData = m_strXDataArrayList.ToArray(GetType(String))
        End If

        With cObject
            .LineColorIndex = Val(TempData(k))
            .LineWeightIndex = Val(TempData(k + 1))
            ' Unlike the group and line readers, pole coordinates are stored X1, X2, Y1, Y2.
            .PX1 = AdjustByDPI(Val(TempData(k + 2)))
            .PX2 = AdjustByDPI(Val(TempData(k + 3)))
            .PY1 = AdjustByDPI(Val(TempData(k + 4)))
            .PY2 = AdjustByDPI(Val(TempData(k + 5)))

            .PoleBackColorIndex = Val(TempData(k + 6))
            .PoleForeColorIndex = Val(TempData(k + 7))
            .PoleInterval = Val(TempData(k + 8))
            .PoleWidth = Val(TempData(k + 9))
            .PenStyle = Val(TempData(k + 10))
            .Distance = Val(TempData(k + 11))
            .ExcludedDistance = Val(TempData(k + 12))
            .StartColorIndex = Val(TempData(k + 13))
            .FlagGrouped = CBool(TempData(k + 14))
            k = k + 15

            ' From 2.05.29 a count precedes the group numbers and the loop runs 0 To LineCount,
            ' consuming LineCount + 1 tokens after the count; a count of 2 moves k by 4 in all.
            ' Older files store a single number.
            If VerName.ToLower >= "ProVer2.05.29".ToLower Then
                LineCount = Val(TempData(k))
                k = k + 1

                For lLoop = 0 To LineCount
                    .GroupObjNum = Val(TempData(k))
                    k = k + 1
                Next lLoop
            Else
                .GroupObjNum = Val(TempData(k))
                k = k + 1
            End If

            ' Zorder sits between the group numbers and the optional fields, and the version
            ' checks below follow stream order, so reordering them would misalign every later
            ' field.
            .Zorder = Val(TempData(k))
            k = k + 1

            ' StartID, FlagEndRightAngle and FlagMeasurePole have no Else, so older files leave
            ' them unchanged; only FlagBKBoard gets an explicit default.
            If VerName.ToLower >= "ProVer2.05.27".ToLower Then
                .StartID = Val(TempData(k))
                k = k + 1
            End If

            If VerName.ToLower >= "ProVer2.05.28".ToLower Then
                .FlagEndRightAngle = CBool(TempData(k))
                k = k + 1
            End If

            If VerName.ToLower >= "ProVer2.05.32".ToLower Then
                .FlagMeasurePole = CBool(TempData(k))
                k = k + 1
            End If

            If VerName.ToLower >= "ProVer2.07.14".ToLower Then
                .FlagBKBoard = CBool(TempData(k))
                k = k + 1
            Else
                .FlagBKBoard = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Leadオブジェクトの拡張データを読み込む
    ''' </summary>
    ''' <param name="k"></param>
    ''' <param name="cObject"></param>
    ''' <param name="VerName"></param>
    ''' <param name="FlagArrayList"></param>
    ''' <remarks></remarks>
    Sub ReadcLeadObjectData(ByRef k As Integer, ByVal cObject As cLead, ByVal VerName As String, ByVal FlagArrayList As Boolean)
        Dim lLoop As Integer
        Dim LineCount As Integer
        Dim TempData() As String

        If FlagArrayList = False Then
            TempData = strXData
        Else
            TempData = m_strXDataArrayList.ToArray(GetType(String))
        End If

        With cObject
            ' Coordinates use the X1, X2, Y1, Y2 order of the pole reader; W1, W2 and T follow as
            ' raw values without AdjustByDPI.
            .PX1 = AdjustByDPI(Val(TempData(k)))
            .PX2 = AdjustByDPI(Val(TempData(k + 1)))
            .PY1 = AdjustByDPI(Val(TempData(k + 2)))
            .PY2 = AdjustByDPI(Val(TempData(k + 3)))
            .Angle = Val(TempData(k + 4))
            .W1 = Val(TempData(k + 5))
            .W2 = Val(TempData(k + 6))
            .T = Val(TempData(k + 7))
            .BackColorIndex = Val(TempData(k + 8))
            k = k + 9

            ' The text starts at the token nine past the record start, and the font fields are
            ' then taken from wherever k stands after that call returns.
            .strText = ChangeRichTextFormat(GetstrTextFromTwoWay(k, FlagArrayList))
            .RectFontName = Val(TempData(k))
            .RectFontBold = CBool(TempData(k + 1))
            .RectFontSize = Val(TempData(k + 2))
            .RectFontColorIndex = Val(TempData(k + 3))
            .LineColorIndex = Val(TempData(k + 4))
            .LineWeightIndex = Val(TempData(k + 5))
            .BeginArrowHeadStyle = Val(TempData(k + 6))
            .BeginArrowHeadSize = Val(TempData(k + 7))
            .FlagGrouped = CBool(TempData(k + 8))
            k = k + 9

            ' The same counted group-number run as the pole reader, consuming LineCount + 1
            ' tokens, followed here by FlagLineShow.
            If VerName.ToLower >= "ProVer2.05.29".ToLower Then
                LineCount = Val(TempData(k))
                k = k + 1

                For lLoop = 0 To LineCount
                    .GroupObjNum = Val(TempData(k))
                    k = k + 1
                Next lLoop

                .FlagLineShow = CBool(TempData(k))
                If (VerName.ToLower() <= "ProVer2.06.14".ToLower()) Then
                    ' ProVer2.06.15ではPenStyleを保存しないので判定タイミングがずれるタイミングで判定する
                    If Not .FlagLineShow Then
                        .PenStyle = cPenStyle.mm_PS_NULL
                    End If
                End If
                k = k + 1
            Else
                .GroupObjNum = Val(TempData(k))
                k = k + 1
            End If

            .Zorder = Val(TempData(k))
            k = k + 1

            If VerName.ToLower >= "ProVer2.07.14".ToLower Then
                .FlagBKBoard = CBool(TempData(k))
                k = k + 1
            Else
                .FlagBKBoard = False
            End If

            ' Files from 2.09.11 store PenStyle explicitly and that value replaces any earlier
            ' setting; for older files a hidden line forces mm_PS_NULL, using whatever
            ' FlagLineShow holds at this point.
            If (VerName.ToLower >= "ProVer2.09.11".ToLower) Then
                .PenStyle = Val(TempData(k))
                k = k + 1
            ElseIf (Not .FlagLineShow) Then
                .PenStyle = cPenStyle.mm_PS_NULL
            End If
        End With
    End Sub

    ''' <summary>
    ''' Lineオブジェクトの拡張データを読み込む
    ''' </summary>
    ''' <param name="k"></param>
    ''' <param name="cObject"></param>
    ''' <param name="VerName"></param>
    ''' <param name="FlagArrayList"></param>
    ''' <remarks></remarks>
    Sub ReadcAddLineObjectData(ByRef k As Integer, ByVal cObject As cLine, ByVal VerName As String, ByVal FlagArrayList As Boolean)
        Dim TempData() As String

        If FlagArrayList = False Then
            TempData = strXData
        Else
            TempData = m_strXDataArrayList.ToArray(GetType(String))
        End If

        With cObject
            ' Seven tokens in all: coordinates in X1, Y1, X2, Y2 order through AdjustByDPI, then
            ' color index, weight index and pen style; no field here depends on VerName.
            .PX1 = AdjustByDPI(Val(TempData(k)))
            .PY1 = AdjustByDPI(Val(TempData(k + 1)))
            .PX2 = AdjustByDPI(Val(TempData(k + 2)))
            .PY2 = AdjustByDPI(Val(TempData(k + 3)))
            .LineColorIndex = Val(TempData(k + 4))
            .LineWeightIndex = Val(TempData(k + 5))
            .PenStyle = Val(TempData(k + 6))
            k = k + 7
        End With
    End Sub
End Module
