Option Strict Off
Option Explicit On

Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports XlsxReport

Partial Module mFileOpenNew

    ''' <summary>
    ''' Reads one polygon record from the XData string list, starting at k, where k must index the
    ''' point count. Every field is read at a fixed offset from k, and k is advanced past the
    ''' record, so the caller can read the next record from the updated k. FreeFormType is not part
    ''' of this layout, so the caller must set it before the call for the pre-2.04.04 branch below.
    ''' Coordinates go through AdjustByDPI, while colour, style and index values are stored as read.
    ''' </summary>
    Sub ReadPolygonObjectData(ByRef k As Integer, ByVal cObject As cPolygon, ByVal VerName As String, ByVal FlagArrayList As Boolean)
        Dim l_cPolygon As cPolygon
        Dim j As Integer
        Dim tmp_Vector2f As Vector2f
        Dim TempstrXData() As String
        Dim tempCount As Integer

        'XDataをstring配列にまずセット
        If FlagArrayList = False Then
            TempstrXData = strXData
        Else
            ' ToArray builds a new String array from the list on every call. Assigning strXData in
            ' the other branch only shares the existing array reference.
            TempstrXData = CType(m_strXDataArrayList.ToArray(GetType(String)), String())
        End If

        l_cPolygon = cObject

        ' Val of a non-numeric string gives 0. With NumPoint 0 the loop below does not run and k
        ' is not moved.
        l_cPolygon.NumPoint = Val(TempstrXData(k))
        For j = 0 To l_cPolygon.NumPoint - 1
            ' Each point takes two slots after the count. Point j's x is at k+2j+1 and its y at
            ' k+2j+2. For example, with k=10 and three points, the values sit at 11 to 16.
            tmp_Vector2f.x = AdjustByDPI(CSng(Val(TempstrXData(k + 2 * j + 1))))
            tmp_Vector2f.y = AdjustByDPI(CSng(Val(TempstrXData(k + 2 * j + 2))))
            l_cPolygon.Point(j) = tmp_Vector2f
        Next j

        ' k now indexes the last y value, or still the count when NumPoint is 0. That is why the
        ' following fields start at k+1 rather than k. In the example, k becomes 16 and Rect_tlX
        ' is read from 17.
        k = k + l_cPolygon.NumPoint * 2

        l_cPolygon.Rect_tlX = AdjustByDPI(CSng(Val(TempstrXData(k + 1))))
        l_cPolygon.Rect_tlY = AdjustByDPI(CSng(Val(TempstrXData(k + 2))))
        l_cPolygon.Rect_brX = AdjustByDPI(CSng(Val(TempstrXData(k + 3))))
        l_cPolygon.Rect_brY = AdjustByDPI(CSng(Val(TempstrXData(k + 4))))
        l_cPolygon.CenterX = AdjustByDPI(CSng(Val(TempstrXData(k + 5))))
        l_cPolygon.CenterY = AdjustByDPI(CSng(Val(TempstrXData(k + 6))))
        l_cPolygon.BackColorIndex = Val(TempstrXData(k + 7))
        ' Versions are compared as plain strings, which orders correctly only while every part has
        ' the same number of digits. For example, "ProVer2.10.01" is greater than "ProVer2.05.23"
        ' because '1' beats '0' after "ProVer2.".
        If VerName < "ProVer3.00.21" Then

            ' The stored index is still read and consumed, so the slot count stays the same for
            ' old files. The value is then replaced with -1.
            l_cPolygon.BackColorIndex = -1    'ProVer3.00.21 以前の場合はBackColorIndex = -1

        End If

        l_cPolygon.LineColorIndex = Val(TempstrXData(k + 8))
        l_cPolygon.LineWeightIndex = Val(TempstrXData(k + 9))
        l_cPolygon.PenStyle = Val(TempstrXData(k + 10))
        l_cPolygon.FlagAlphaBlend = TempstrXData(k + 11)
        l_cPolygon.Zorder = Val(TempstrXData(k + 12))

        'ProVer2.03.xx 以前には存在しないデータ (maybe、互換性確保のため)
        If VerName >= "ProVer2.04.04" Then
            l_cPolygon.BeginArrowHeadStyle = Val(TempstrXData(k + 13))
            l_cPolygon.BeginArrowHeadSize = Val(TempstrXData(k + 14))
            l_cPolygon.EndArrowHeadStyle = Val(TempstrXData(k + 15))
            l_cPolygon.EndArrowHeadSize = Val(TempstrXData(k + 16))
            l_cPolygon.PolyLineType = Val(TempstrXData(k + 17))

            ' The new k is one past PolyLineType at k+17. In the example, 16+18 gives 34, ready
            ' for the optional tail fields.
            k = k + 18

        Else


            ' Old files carry no arrow or line-type data, so a PolyLine freeform is given the
            ' polyline line type by default. This relies on FreeFormType already being set on
            ' cObject.
            If l_cPolygon.FreeFormType = mPolygonObject.EnumFreeFormType.mm_PolyLine Then
                l_cPolygon.PolyLineType = mPolygonObject.EnumPolyLineType.mm_LineTypePolyLine
            End If

            ' Only the fields up to Zorder at k+12 exist here. In the example, 16+13 gives 29.
            k = k + 13
        End If

        ' Both sides are lower-cased here. The later comparisons are case-sensitive, so a VerName
        ' in a different case can pass some version checks and fail others.
        If VerName.ToLower >= "ProVer2.05.23".ToLower Then
            l_cPolygon.FlagGrouped = TempstrXData(k)
            k = k + 1

            If VerName.ToLower >= "ProVer2.05.29".ToLower Then

                tempCount = Val(TempstrXData(k))
                k = k + 1

                ' The loop runs tempCount + 1 times, reading one value per pass. Each pass
                ' overwrites GroupObjNum, so only the last value read is kept. A count of 0 still
                ' consumes one value.
                For j = 0 To tempCount
                    l_cPolygon.GroupObjNum = Val(TempstrXData(k))
                    k = k + 1

                Next j
            Else
                l_cPolygon.GroupObjNum = Val(TempstrXData(k))
                k = k + 1
            End If

        End If

        If VerName.ToLower >= "ProVer2.07.14".ToLower Then
            l_cPolygon.FlagBKBoard = TempstrXData(k)
            k = k + 1


        Else
            ' Fields missing from older files get fixed defaults and consume no slots, so k stays
            ' aligned for the next record.
            l_cPolygon.FlagBKBoard = False

        End If

        If VerName >= "ProVer3.00.21" Then
            l_cPolygon.AlphaBlendPercent = Val(TempstrXData(k))
            k = k + 1


        Else
            l_cPolygon.AlphaBlendPercent = 60
        End If

        If VerName >= "ProVer3.00.25" Then
            l_cPolygon.FlagClosedCurve = TempstrXData(k)
            k = k + 1

        Else
            l_cPolygon.FlagClosedCurve = False
        End If
        If VerName >= "ProVer3.01.19" Then
            l_cPolygon.rotation = Val(TempstrXData(k))
            k = k + 1
        End If
        ' This clears only the local alias. cObject still refers to the same object, which the two
        ' calls below finish.
        l_cPolygon = Nothing
        ' These run after all fields are loaded, so they work from the points and rectangle just
        ' read.
        Call CalcBoundingBox(cObject)
        Call CalcCenter(cObject)

    End Sub
    ''' <summary>
    ''' Reads the same polygon record as ReadPolygonObjectData, except that this layout stores
    ''' FreeFormType as its own slot right after FlagAlphaBlend. Every later fixed offset is
    ''' therefore one higher, and k advances by one more in both version branches. Everything else,
    ''' including version gating, defaults and the closing calculations, matches the other reader.
    ''' </summary>
    Sub ReadPolygonObjectDataEx(ByRef k As Integer, ByVal cObject As cPolygon, ByVal VerName As String, ByVal FlagArrayList As Boolean)
        Dim l_cPolygon As cPolygon
        Dim j As Integer
        Dim tmp_Vector2f As Vector2f
        Dim TempstrXData() As String
        Dim tempCount As Integer
        'XDataをstring配列にまずセット
        If FlagArrayList = False Then
            TempstrXData = strXData
        Else
            TempstrXData = CType(m_strXDataArrayList.ToArray(GetType(String)), String())
        End If

        l_cPolygon = cObject

        l_cPolygon.NumPoint = CType(Val(TempstrXData(k)), Integer)
        For j = 0 To l_cPolygon.NumPoint - 1
            tmp_Vector2f.x = AdjustByDPI(CSng(Val(TempstrXData(k + 2 * j + 1))))
            tmp_Vector2f.y = AdjustByDPI(CSng(Val(TempstrXData(k + 2 * j + 2))))
            l_cPolygon.Point(j) = tmp_Vector2f
        Next j

        k = k + l_cPolygon.NumPoint * 2

        l_cPolygon.Rect_tlX = AdjustByDPI(CSng(Val(TempstrXData(k + 1))))
        l_cPolygon.Rect_tlY = AdjustByDPI(CSng(Val(TempstrXData(k + 2))))
        l_cPolygon.Rect_brX = AdjustByDPI(CSng(Val(TempstrXData(k + 3))))
        l_cPolygon.Rect_brY = AdjustByDPI(CSng(Val(TempstrXData(k + 4))))
        l_cPolygon.CenterX = AdjustByDPI(CSng(Val(TempstrXData(k + 5))))
        l_cPolygon.CenterY = AdjustByDPI(CSng(Val(TempstrXData(k + 6))))
        l_cPolygon.BackColorIndex = Val(TempstrXData(k + 7))
        If VerName < "ProVer3.00.21" Then

            l_cPolygon.BackColorIndex = -1    'ProVer3.00.21 以前の場合はBackColorIndex = -1

        End If

        l_cPolygon.LineColorIndex = Val(TempstrXData(k + 8))
        l_cPolygon.LineWeightIndex = Val(TempstrXData(k + 9))
        l_cPolygon.PenStyle = Val(TempstrXData(k + 10))
        l_cPolygon.FlagAlphaBlend = TempstrXData(k + 11)
        ' This is the extra slot. The pre-2.04.04 branch below tests the value just read here, not
        ' one set by the caller.
        l_cPolygon.FreeFormType = CType(Val(TempstrXData(k + 12)), mPolygonObject.EnumFreeFormType)
        l_cPolygon.Zorder = Val(TempstrXData(k + 13))

        'ProVer2.03.xx 以前には存在しないデータ (maybe、互換性確保のため)
        If VerName >= "ProVer2.04.04" Then
            l_cPolygon.BeginArrowHeadStyle = Val(TempstrXData(k + 14))
            l_cPolygon.BeginArrowHeadSize = Val(TempstrXData(k + 15))
            l_cPolygon.EndArrowHeadStyle = Val(TempstrXData(k + 16))
            l_cPolygon.EndArrowHeadSize = Val(TempstrXData(k + 17))
            l_cPolygon.PolyLineType = Val(TempstrXData(k + 18))

            ' With the extra FreeFormType slot, the last fixed field, PolyLineType, sits at k+18.
            ' This gives 19 instead of 18.
            k = k + 19

        Else


            If l_cPolygon.FreeFormType = mPolygonObject.EnumFreeFormType.mm_PolyLine Then
                l_cPolygon.PolyLineType = mPolygonObject.EnumPolyLineType.mm_LineTypePolyLine
            End If

            ' Here Zorder sits at k+13, so k moves 14 slots instead of 13.
            k = k + 14
        End If

        If VerName.ToLower >= "ProVer2.05.23".ToLower Then
            l_cPolygon.FlagGrouped = TempstrXData(k)
            k = k + 1

            If VerName.ToLower >= "ProVer2.05.29".ToLower Then

                tempCount = Val(TempstrXData(k))
                k = k + 1

                ' As in the other reader, tempCount + 1 values are consumed and only the last one
                ' stays in GroupObjNum.
                For j = 0 To tempCount
                    l_cPolygon.GroupObjNum = Val(TempstrXData(k))
                    k = k + 1

                Next j
            Else
                l_cPolygon.GroupObjNum = Val(TempstrXData(k))
                k = k + 1
            End If


        End If


        If VerName.ToLower >= "ProVer2.07.14".ToLower Then
            l_cPolygon.FlagBKBoard = TempstrXData(k)
            k = k + 1


        Else
            l_cPolygon.FlagBKBoard = False


        End If

        If VerName >= "ProVer3.00.21" Then
            l_cPolygon.AlphaBlendPercent = Val(TempstrXData(k))
            k = k + 1


        Else
            l_cPolygon.AlphaBlendPercent = 60
        End If

        If VerName >= "ProVer3.00.25" Then
            l_cPolygon.FlagClosedCurve = TempstrXData(k)
            k = k + 1

        Else
            l_cPolygon.FlagClosedCurve = False
        End If
        If VerName >= "ProVer3.01.19" Then
            l_cPolygon.rotation = Val(TempstrXData(k))
            k = k + 1


        End If
        ' The two calls below still use cObject, which keeps the loaded data.
        l_cPolygon = Nothing
        Call CalcBoundingBox(cObject)
        Call CalcCenter(cObject)

    End Sub
    ''' <summary>
    ''' Returns True only for names starting with "Pro" that compare, as strings, at or above
    ''' "ProVer1.10". For example, "ProVer1.09" gives False and "ProVer2.00" gives True. VerName
    ''' needs at least three characters, otherwise Substring throws.
    ''' </summary>
    Function IsVerNameOverVersion109(ByVal VerName As String) As Boolean
        If VerName.Substring(0, 3) <> "Pro" Then
            IsVerNameOverVersion109 = False
            Exit Function
        End If

        If VerName >= "ProVer1.10" Then
            IsVerNameOverVersion109 = True

        Else
            IsVerNameOverVersion109 = False
        End If
    End Function
    ''' <summary>
    ''' Reads a line-balloon record at k and advances k past it. The layout is 16 fixed geometry and
    ''' style slots, then a text value, then nine font and layout slots, then optional version-gated
    ''' fields. Coordinates and sizes are scaled with AdjustByDPI. Arrow sizes, colours and the
    ''' other index values are not scaled.
    ''' </summary>
    Sub ReadcLineBalloonObjectData(ByRef k As Integer, ByVal cObject As cLineBalloon, ByVal VerName As String, ByVal FlagArrayList As Boolean)
        Dim l_cLineBalloon As cLineBalloon
        Dim tempCount As Integer
        Dim j As Integer
        Dim TempstrXData() As String
        'XDataをstring配列にまずセット
        If FlagArrayList = False Then
            TempstrXData = strXData
        Else

            TempstrXData = CType(m_strXDataArrayList.ToArray(GetType(String)), String())
        End If

        l_cLineBalloon = cObject

        l_cLineBalloon.PL = AdjustByDPI(CSng(Val(TempstrXData(k))))
        l_cLineBalloon.pT = AdjustByDPI(CSng(Val(TempstrXData(k + 1))))
        l_cLineBalloon.PW = AdjustByDPI(CSng(Val(TempstrXData(k + 2))))
        l_cLineBalloon.PH = AdjustByDPI(CSng(Val(TempstrXData(k + 3))))
        l_cLineBalloon.BackColorIndex = Val(TempstrXData(k + 4))
        l_cLineBalloon.LineColorIndex = Val(TempstrXData(k + 5))
        l_cLineBalloon.LineWeightIndex = Val(TempstrXData(k + 6))
        l_cLineBalloon.PenStyle = Val(TempstrXData(k + 7))
        l_cLineBalloon.BeginArrowHeadSize = Val(TempstrXData(k + 8))
        l_cLineBalloon.BeginArrowHeadStyle = Val((TempstrXData(k + 9)))
        l_cLineBalloon.EndArrowHeadSize = Val((TempstrXData(k + 10)))
        l_cLineBalloon.EndArrowHeadStyle = Val(TempstrXData(k + 11))
        ' The joint points are read as absolute coordinates and scaled the same way as PL, pT, PW
        ' and PH.
        l_cLineBalloon.JointMiddleX = AdjustByDPI(CSng(Val(TempstrXData(k + 12))))
        l_cLineBalloon.JointMiddleY = AdjustByDPI(CSng(Val(TempstrXData(k + 13))))
        l_cLineBalloon.JointStartX = AdjustByDPI(CSng(Val(TempstrXData(k + 14))))
        l_cLineBalloon.JointStartY = AdjustByDPI(CSng(Val(TempstrXData(k + 15))))
        ' k now indexes the text, whose slot count can vary, so the fixed offsets restart from the
        ' new k after the text is read.
        k = k + 16
        'テキストセット
        If VerName >= "ProVer2.04.02" Then
            ' The text reader is passed k, and the font fields below are read starting at k. The
            ' reader is therefore relied on to leave k just past the text. Newer files get their
            ' text converted through ChangeRichTextFormat.
            l_cLineBalloon.strText = ChangeRichTextFormat(GetstrTextFromTwoWay(k, FlagArrayList))
        Else
            ' Older files use a reader that receives only k, without FlagArrayList.
            l_cLineBalloon.strText = GetstrText(k)

        End If

        ' The font name slot is read through Val, so it is stored as a number.
        l_cLineBalloon.RectFontName = Val(TempstrXData(k))
        ' CType of a string to Boolean accepts "True" or "False" or a numeric string. Any other
        ' text throws an InvalidCastException.
        l_cLineBalloon.RectFontBold = CType(TempstrXData(k + 1), Boolean)
        l_cLineBalloon.RectFontSize = Val(TempstrXData(k + 2))
        l_cLineBalloon.RectFontColorIndex = Val(TempstrXData(k + 3))
        l_cLineBalloon.RectAlignH = CInt(Val(TempstrXData(k + 4)))
        l_cLineBalloon.RectAlignV = CInt(Val(TempstrXData(k + 5)))
        l_cLineBalloon.RectULine = CType(TempstrXData(k + 6), Boolean)
        l_cLineBalloon.AutoSize = CType(TempstrXData(k + 7), Boolean)
        l_cLineBalloon.Zorder = Val(TempstrXData(k + 8))
        ' This moves k past the nine slots at k to k+8.
        k = k + 9
        If VerName >= "ProVer2.05.20" Then
            l_cLineBalloon.Orientation = Val(TempstrXData(k))
            k = k + 1
        End If

        If VerName.ToLower >= "ProVer2.05.23".ToLower Then
            l_cLineBalloon.FlagGrouped = CType(TempstrXData(k), Boolean)
            k = k + 1
            If VerName.ToLower >= "ProVer2.05.29".ToLower Then
                tempCount = CType(Val(TempstrXData(k)), Integer)
                k = k + 1

                ' tempCount + 1 slots are consumed, and GroupObjNum keeps the last one.
                For j = 0 To tempCount
                    l_cLineBalloon.GroupObjNum = CType(Val(TempstrXData(k)), Integer)
                    k = k + 1

                Next j
            Else


                l_cLineBalloon.GroupObjNum = CType(Val(TempstrXData(k)), Integer)
                k = k + 1
            End If

        End If

        If VerName.ToLower >= "ProVer2.07.14".ToLower Then
            l_cLineBalloon.FlagBKBoard = TempstrXData(k)
            k = k + 1


        Else
            l_cLineBalloon.FlagBKBoard = False


        End If
        ' Balloons before this version have no alpha-blend flag slot, so the flag defaults to
        ' False.
        If VerName.ToLower >= "ProVer2.11.29".ToLower Then
            l_cLineBalloon.FlagAlphaBlend = TempstrXData(k)
            k = k + 1


        Else
            l_cLineBalloon.FlagAlphaBlend = False


        End If

        If VerName >= "ProVer3.00.21" Then
            l_cLineBalloon.AlphaBlendPercent = Val(TempstrXData(k))
            k = k + 1


        Else
            ' Files without a stored percent get 60, the same default the polygon readers use.
            l_cLineBalloon.AlphaBlendPercent = 60
        End If

        l_cLineBalloon = Nothing

    End Sub
    ''' <summary>
    ''' Reads a clip-picture record at k: corner points, handle, file name, picture type, frame
    ''' style and z-order. Optional version-gated fields follow, and a nested background-board
    ''' record is read in place when flagged. k ends just past everything consumed, including the
    ''' nested record.
    ''' </summary>
    Sub ReadcClipPicObjectData(ByRef k As Integer, ByVal cObject As cClipPic, ByVal VerName As String, ByVal FlagArrayList As Boolean)
        Dim l_cClipPic As cClipPic
        Dim strFileType As String
        Dim tempCount As Integer
        Dim j As Integer
        Dim TempstrXData() As String
        Dim bool_tmp2 As Boolean
        Dim l_cBKBoard As cBKBoard
        'XDataをstring配列にまずセット
        If FlagArrayList = False Then
            TempstrXData = strXData
        Else
            TempstrXData = CType(m_strXDataArrayList.ToArray(GetType(String)), String())
        End If
        l_cClipPic = cObject
        l_cClipPic.PX1 = AdjustByDPI(CSng(Val(TempstrXData(k))))
        l_cClipPic.PY1 = AdjustByDPI(CSng(Val(TempstrXData(k + 1))))
        l_cClipPic.pX2 = AdjustByDPI(CSng(Val(TempstrXData(k + 2))))
        l_cClipPic.pY2 = AdjustByDPI(CSng(Val(TempstrXData(k + 3))))

        l_cClipPic.Handle = Val(TempstrXData(k + 4))
        ' The file name is taken as raw text, with no numeric conversion.
        l_cClipPic.FileName = TempstrXData(k + 5)
        l_cClipPic.PicType = Val(TempstrXData(k + 6))


        l_cClipPic.FlagTextBoxShow = CType(TempstrXData(k + 7), Boolean)
        l_cClipPic.LineColorIndex = Val(TempstrXData(k + 8))
        l_cClipPic.LineWeightIndex = Val(TempstrXData(k + 9))
        l_cClipPic.PenStyle = Val(TempstrXData(k + 10))
        l_cClipPic.Zorder = Val(TempstrXData(k + 11))
        k = k + 12
        ' The stored picture type is replaced based on the file extension. Only an exact ".EMF"
        ' result gives the enhanced-metafile type, and every other result, including an empty one,
        ' gives the bitmap type.
        strFileType = cAlbum1.GetKAKUTYOSI(l_cClipPic.FileName)
        If strFileType = ".EMF" Then
            l_cClipPic.PicType = mClipBoard.EnumPicType.MM_EnhMetaFile
        Else
            l_cClipPic.PicType = mClipBoard.EnumPicType.MM_Bitmap
        End If

        If VerName.ToLower >= "ProVer2.05.23".ToLower Then
            l_cClipPic.FlagGrouped = CType(TempstrXData(k), Boolean)
            k = k + 1


            If VerName.ToLower >= "ProVer2.05.29".ToLower Then

                tempCount = CType(Val(TempstrXData(k)), Integer)

                k = k + 1

                ' The loop consumes tempCount + 1 slots, and only the last value stays in
                ' GroupObjNum.
                For j = 0 To tempCount
                    l_cClipPic.GroupObjNum = CType(Val(TempstrXData(k)), Integer)
                    k = k + 1
                Next j
            Else
                l_cClipPic.GroupObjNum = CType(Val(TempstrXData(k)), Integer)
                k = k + 1
            End If


        End If
        If VerName.ToLower >= "ProVer2.07.14".ToLower Then
            l_cClipPic.FlagBKBoard = TempstrXData(k)
            ' From this version on, two flags are stored. The first is the board flag kept on the
            ' picture. The second decides whether a full board record follows.
            bool_tmp2 = TempstrXData(k + 1)
            k = k + 2
            If bool_tmp2 = True Then
                l_cBKBoard = New cBKBoard
                ' The nested reader advances the same k, so the index fields after it are read
                ' from past the whole board record.
                Call ReadcBKBoardObjectData(k, l_cBKBoard, FlagArrayList)
                l_cClipPic.m_cBKBoard = l_cBKBoard
            Else
                l_cClipPic.m_cBKBoard = Nothing
            End If

        Else
            l_cClipPic.FlagBKBoard = False
            l_cClipPic.m_cBKBoard = Nothing

        End If
        If VerName.ToLower >= "ProVer3.01.21".ToLower Then

            ' Only files from this version on store an index slot. Older files leave Index
            ' untouched.
            l_cClipPic.Index = Val(TempstrXData(k))

            k = k + 1
        End If

        l_cClipPic = Nothing
    End Sub

    ''' <summary>
    ''' Reads a background-board record at k and advances k past it. The layout has no version
    ''' parameter, so it is fixed: a style name, seven row designs, 19 style slots, four text values
    ''' for each of the seven rows, free-section style and text, location and width, then a counted
    ''' member list.
    ''' </summary>
    Sub ReadcBKBoardObjectData(ByRef k As Integer, ByVal cObject As cBKBoard, ByVal FlagArrayList As Boolean)
        Dim j As Integer
        Dim TempstrXData() As String
        Dim l_cBKBoard As cBKBoard
        Dim tempCount As Integer

        'XDataをstring配列にまずセット
        If FlagArrayList = False Then
            TempstrXData = strXData
        Else


            TempstrXData = CType(m_strXDataArrayList.ToArray(GetType(String)), String())
        End If


        l_cBKBoard = cObject
        l_cBKBoard.StyleName = TempstrXData(k)
        k = k + 1
        ' Rows are numbered 0 to 6, so exactly seven design strings are consumed.
        For j = 0 To 6
            l_cBKBoard.RowDesign(j) = TempstrXData(k)
            k = k + 1
        Next j
        l_cBKBoard.RatioIndex = Val(TempstrXData(k))
        l_cBKBoard.BackColorIndex = Val(TempstrXData(k + 1))
        l_cBKBoard.LineColorIndex = Val(TempstrXData(k + 2))
        l_cBKBoard.OuterLineWeightIndex = Val(TempstrXData(k + 3))
        l_cBKBoard.InnerLineWeightIndex = Val(TempstrXData(k + 4))
        l_cBKBoard.AddShade = TempstrXData(k + 5)
        l_cBKBoard.ShadeLocationIndex = Val(TempstrXData(k + 6))
        l_cBKBoard.ItemFontName = Val(TempstrXData(k + 7))
        l_cBKBoard.ItemFontBold = TempstrXData(k + 8)
        l_cBKBoard.ItemFontSizeIndex = Val(TempstrXData(k + 9))
        l_cBKBoard.ItemFontColorIndex = Val(TempstrXData(k + 10))
        l_cBKBoard.BkItemAlignH = Val(TempstrXData(k + 11))
        l_cBKBoard.Item1Adjust = Val(TempstrXData(k + 12))
        l_cBKBoard.item2Adjust = Val(TempstrXData(k + 13))
        l_cBKBoard.ContentFontName = Val(TempstrXData(k + 14))
        l_cBKBoard.ContentFontBold = TempstrXData(k + 15)
        l_cBKBoard.ContentFontSizeIndex = Val(TempstrXData(k + 16))
        l_cBKBoard.ContentFontColorIndex = Val(TempstrXData(k + 17))
        l_cBKBoard.BkContentAlignH = Val(TempstrXData(k + 18))
        ' This moves k past the 19 slots read at k to k+18. The row texts that follow have
        ' variable length, so they are read one after another from the advancing k.
        k = k + 19

        For j = 0 To 6
            ' Each row reads four text values in this fixed order: item 1, item 2, content 1 and
            ' content 2. The text reader moves k along after each one, so 28 text values are
            ' consumed in all.
            l_cBKBoard.RowItem1ListString(j) = ChangeRichTextFormat(GetstrTextFromTwoWay(k, FlagArrayList))
            l_cBKBoard.RowItem2ListString(j) = ChangeRichTextFormat(GetstrTextFromTwoWay(k, FlagArrayList))
            l_cBKBoard.RowContents1(j) = ChangeRichTextFormat(GetstrTextFromTwoWay(k, FlagArrayList))
            l_cBKBoard.RowContents2(j) = ChangeRichTextFormat(GetstrTextFromTwoWay(k, FlagArrayList))
        Next
        l_cBKBoard.FreeSectionFontName = Val(TempstrXData(k))
        l_cBKBoard.FreeSectionFontBold = TempstrXData(k + 1)
        l_cBKBoard.FreeSectionFontSizeIndex = Val(TempstrXData(k + 2))
        l_cBKBoard.FreeSectionFontColorIndex = Val(TempstrXData(k + 3))
        l_cBKBoard.FreeSectionAlignH = Val(TempstrXData(k + 4))
        l_cBKBoard.FreeSectionAlignV = Val(TempstrXData(k + 5))
        l_cBKBoard.FreeSectionULine = TempstrXData(k + 6)
        k = k + 7
        ' This text also has variable length, so the four fields after it use the k left by the
        ' reader.
        l_cBKBoard.FreeSectionText = ChangeRichTextFormat(GetstrTextFromTwoWay(k, FlagArrayList))
        l_cBKBoard.LocationIndex = Val(TempstrXData(k))
        l_cBKBoard.LocationOffset = Val(TempstrXData(k + 1))
        l_cBKBoard.FreeSectionIndent = Val(TempstrXData(k + 2))
        l_cBKBoard.WidthIndex = Val(TempstrXData(k + 3))
        ' This is the member pair count. A count of 0 skips the loop and leaves k just past the
        ' width slot.
        tempCount = Val(TempstrXData(k + 4))
        k = k + 5
        For j = 0 To tempCount - 1
            ' Each member takes two slots, its class followed by its object number. For example, a
            ' count of 3 consumes six slots and leaves k six higher.
            l_cBKBoard.MemberClass(j) = Val(TempstrXData(k))
            l_cBKBoard.MemberObjNum(j) = Val(TempstrXData(k + 1))
            k = k + 2
        Next j

        l_cBKBoard = Nothing

    End Sub


End Module
