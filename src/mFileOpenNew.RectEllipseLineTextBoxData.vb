' Reads rectangle, ellipse, line and horizontal text-box shapes from a flat array of string
' tokens. Each reader starts at index k and moves the caller's k past every token it consumes, so
' the next record starts right after. The token layout depends on the file's version string: each
' threshold test that passes consumes more tokens, and older files get defaults instead, so the
' order of the tests must match the order the tokens were written. Coordinates pass through
' AdjustByDPI, which rescales them from the saved DPI to the present one. Two helpers adjust
' loaded objects: one copies font and back-color settings from a measure object onto its arrow
' lines, the other fills the arrange index of picture-info text boxes from older files.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module mFileOpenNew

    ''' <summary>
    ''' Arrow lines of every picture share the collection m_colArrow(Index), keyed by (PicNum - 1) *
    ''' 1000 + i, so picture 2's third arrow has key "1003"; the loop walks keys 1 through ArrowNum
    ''' for this picture and skips entries that come back as Nothing.
    ''' </summary>
    Public Sub CopyFontAttriFromMeasureObject(ByVal PicNum As Integer, ByVal Index As Integer, ByVal ArrowNum As Integer, ByVal MeasureObject As cMeasure)
        Dim LineObject As cLine

        For i As Integer = 1 To ArrowNum
            LineObject = CType(cAlbumObjectDraw.m_colArrow(Index).Item(CStr((PicNum - 1) * 1000 + i)), cLine)
            If LineObject Is Nothing Then
                Continue For
            End If
            With LineObject
                ' These are the same five fields ReadcLineObjectData loads from the file for
                ' ProVer2.06.17 and later.
                .BackColorIndex = MeasureObject.BackColorIndex
                .RectFontName = MeasureObject.RectFontName
                .RectFontBold = MeasureObject.RectFontBold
                .RectFontSize = MeasureObject.RectFontSize
                .RectFontColorIndex = MeasureObject.RectFontColorIndex
            End With
        Next
    End Sub

    ''' <summary>
    ''' 現在のディスプレイのDPIにあわせて、画像達の座標データをリサイズする
    ''' </summary>
    Private Function AdjustByDPI(ByVal val As Single) As Single
        ' A saved DPI of zero would divide by zero, so the value is returned unscaled.
        If cPublicVar.m_SavedDPI = 0 Then
            Return val
        End If
        ' Example: saved 96, present 144 and a value of 100 give 100 * 144 / 96 = 150.
        Return val * cPublicVar.m_PresentDPI / cPublicVar.m_SavedDPI
    End Function

    ''' <summary>
    ''' k is passed ByRef, and on return it points at the first token after this rectangle, which is
    ''' how the caller chains records.
    ''' </summary>
    Sub ReadcRectObjectData(ByRef k As Integer, ByVal cObject As cRect, ByVal VerName As String, ByVal FlagArrayList As Boolean)
        Dim strX() As String
        Dim pL As Integer
        Dim KK As Integer

        ' Tokens come either from strXData or from an array copied out of m_strXDataArrayList;
        ' ArrayList.ToArray builds a new array on every call.
        If FlagArrayList = False Then
            strX = strXData
        Else
            strX = CType(mFileOpenNewestByBlock.m_strXDataArrayList.ToArray(GetType(System.String)), String())
        End If

        With cObject
            ' The five coordinates are DPI-scaled, while the color, weight and style indices are
            ' stored as read. Val yields 0 for text that does not start with a number, but CType
            ' to Boolean throws on text that is neither a Boolean word nor a number, so a
            ' misaligned k usually fails at a flag.
            .PX1 = AdjustByDPI(Val(strX(k)))
            .PY1 = AdjustByDPI(Val(strX(k + 1)))
            .PX2 = AdjustByDPI(Val(strX(k + 2)))
            .PY2 = AdjustByDPI(Val(strX(k + 3)))
            .TX2 = AdjustByDPI(Val(strX(k + 4)))
            .BackColorIndex = Val(strX(k + 5))
            .LineColorIndex = Val(strX(k + 6))
            .LineWeightIndex = Val(strX(k + 7))
            .PenStyle = Val(strX(k + 8))
            .FlagTextBoxShow = CType(strX(k + 9), Boolean)
            k = k + 10

            ' From ProVer2.04.02 the text goes through the two-way reader and
            ' ChangeRichTextFormat, and older files use GetstrText; either way the font block
            ' below is read at whatever k holds once the text reader returns.
            If VerName >= "ProVer2.04.02" Then
                'テキスト
                '相互の変換が必要
                .strText = ChangeRichTextFormat(mFileOpenNewestByBlock.GetstrTextFromTwoWay(k, FlagArrayList))

            Else
                .strText = GetstrText(k)
            End If
            .RectFontName = Val(strX(k))
            .RectFontBold = CType(strX(k + 1), Boolean)
            .RectFontSize = Val(strX(k + 2))
            .RectFontColorIndex = Val(strX(k + 3))
            .RectAlignH = Val(strX(k + 4))
            .RectAlignV = Val(strX(k + 5))
            .RectULine = CType(strX(k + 6), Boolean)
            .AutoSize = CType(strX(k + 7), Boolean)
            .Zorder = Val(strX(k + 8))
            k = k + 9

            ' Version tests are plain string comparisons made character by character, some after
            ' lower-casing both sides. Without the ProVer2.05.20 token, Orientation keeps the
            ' value the object already had.
            If VerName.ToLower >= "ProVer2.05.20".ToLower Then
                .Orientation = Val(strX(k))
                k = k + 1
            End If

            If VerName.ToLower >= "ProVer2.05.23".ToLower Then
                .FlagGrouped = CType(strX(k), Boolean)
                k = k + 1
                If VerName.ToLower >= "ProVer2.05.29".ToLower Then
                    ' pL is the last loop index, so pL + 1 group numbers follow; with pL = 2, k
                    ' moves past 1 + 3 tokens. Each read overwrites GroupObjNum, leaving the last
                    ' one, and all of them must be read to keep k aligned.
                    pL = Val(strX((k)))
                    k = k + 1
                    For KK = 0 To pL
                        .GroupObjNum = Val(strX(k))
                        k = k + 1
                    Next
                Else
                    ' Before ProVer2.05.29, exactly one group number follows the grouped flag.
                    .GroupObjNum = Val(strX(k))
                    k = k + 1
                End If
            End If

            If VerName.ToLower >= "ProVer2.07.14".ToLower Then
                .FlagBKBoard = CType(strX(k), Boolean)
                k = k + 1
            Else
                ' Files before ProVer2.07.14 carry no board flag, so it is cleared rather than
                ' left at the object's previous value.
                .FlagBKBoard = False
            End If

            If VerName.ToLower >= "ProVer2.11.29".ToLower Then
                .FlagAlphaBlend = CType(strX(k), Boolean)
                k = k + 1
                .FlagSameWidthAndheight = CType(strX(k), Boolean)
                k = k + 1
            Else
                .FlagAlphaBlend = False
                .FlagSameWidthAndheight = False
            End If

            If VerName >= "ProVer3.00.21" Then
                .AlphaBlendPercent = Val(strX(k))
                k += 1

            Else
                ' Files before ProVer3.00.21 carry no percentage, so 60 is used.
                .AlphaBlendPercent = 60
            End If

            If VerName >= "ProVer3.01.16" Then
                .rotation = Val(strX(k))
                k += 1

            Else
                ' In rectangle records, rotation is the last token and exists only from
                ' ProVer3.00.21's successor threshold ProVer3.01.16; older rectangles get 0.
                .rotation = 0
            End If


        End With

    End Sub

    ''' <summary>
    ''' Same scheme as the rectangle reader, but four more scaled box values (PL, pt, pW, pH) come
    ''' before the colors, so the fixed head is 14 tokens.
    ''' </summary>
    Sub ReadcEllipseObjectData(ByRef k As Integer, ByVal cObject As cEllipse, ByVal VerName As String, ByVal FlagArrayList As Boolean)
        Dim strX() As String
        Dim pL As Integer
        Dim KK As Integer

        If FlagArrayList = False Then
            strX = strXData
        Else
            strX = CType(mFileOpenNewestByBlock.m_strXDataArrayList.ToArray(GetType(System.String)), String())
        End If
        With cObject
            .PX1 = AdjustByDPI(Val(strX(k)))
            .PY1 = AdjustByDPI(Val(strX(k + 1)))
            .PX2 = AdjustByDPI(Val(strX(k + 2)))
            .PY2 = AdjustByDPI(Val(strX(k + 3)))
            .TX2 = AdjustByDPI(Val(strX(k + 4)))
            .PL = AdjustByDPI(Val(strX(k + 5)))
            .pt = AdjustByDPI(Val(strX(k + 6)))
            .pW = AdjustByDPI(Val(strX(k + 7)))
            .pH = AdjustByDPI(Val(strX(k + 8)))
            .BackColorIndex = Val(strX(k + 9))
            .LineColorIndex = Val(strX(k + 10))
            .LineWeightIndex = Val(strX(k + 11))
            .PenStyle = Val(strX(k + 12))
            .FlagTextBoxShow = CType(strX(k + 13), Boolean)
            k = k + 14

            If VerName.ToLower >= "ProVer2.04.02".ToLower Then
                '相互の変換が必要
                .strText = ChangeRichTextFormat(mFileOpenNewestByBlock.GetstrTextFromTwoWay(k, FlagArrayList))

            Else
                .strText = GetstrText(k)
            End If
            .RectFontName = Val(strX(k))
            .RectFontBold = CType(strX(k + 1), Boolean)
            .RectFontSize = Val(strX(k + 2))
            .RectFontColorIndex = Val(strX(k + 3))
            .RectAlignH = Val(strX(k + 4))
            .RectAlignV = Val(strX(k + 5))
            .RectULine = CType(strX(k + 6), Boolean)
            .AutoSize = CType(strX(k + 7), Boolean)
            .Zorder = Val(strX(k + 8))
            k = k + 9

            If VerName.ToLower >= "ProVer2.05.20".ToLower Then
                .Orientation = Val(strX(k))
                k = k + 1
            End If

            If VerName.ToLower >= "ProVer2.05.23".ToLower Then
                .FlagGrouped = CType(strX(k), Boolean)
                k = k + 1
                If VerName.ToLower >= "ProVer2.05.29".ToLower Then
                    pL = Val(strX(k))
                    k = k + 1
                    For KK = 0 To pL
                        .GroupObjNum = Val(strX(k))
                        k = k + 1
                    Next KK
                Else
                    .GroupObjNum = Val(strX(k))
                    k = k + 1
                End If
            End If

            If VerName.ToLower >= "ProVer2.07.14".ToLower Then
                .FlagBKBoard = CType(strX(k), Boolean)
                k = k + 1
            Else
                .FlagBKBoard = False
            End If

            ' Here rotation comes right after FlagBKBoard from ProVer2.09.20, before the
            ' alpha-blend flags, unlike in the rectangle record. Older ellipses keep their
            ' existing rotation, since there is no Else.
            If VerName.ToLower >= "ProVer2.09.20".ToLower Then
                .rotation = Val(strX(k))
                k = k + 1
            End If

            If VerName.ToLower >= "ProVer2.11.29".ToLower Then
                .FlagAlphaBlend = CType(strX(k), Boolean)
                k = k + 1
                .FlagSameWidthAndheight = CType(strX(k), Boolean)
                k = k + 1
            Else
                .FlagAlphaBlend = False
                .FlagSameWidthAndheight = False
            End If


            If VerName >= "ProVer3.00.21" Then
                .AlphaBlendPercent = Val(strX(k))
                k += 1
            Else
                ' Same default of 60 as for rectangles when the file predates ProVer3.00.21.
                .AlphaBlendPercent = 60
            End If


        End With

    End Sub
    ''' <summary>
    ''' A line record has a 12-token head: four scaled end points, pen settings, both arrow heads
    ''' and Zorder. It carries no text block.
    ''' </summary>
    Sub ReadcLineObjectData(ByRef k As Integer, ByVal cObject As cLine, ByVal VerName As String, ByVal FlagArrayList As Boolean)
        Dim strX() As String
        Dim pL As Integer
        Dim KK As Integer

        If FlagArrayList = False Then
            strX = strXData
        Else
            strX = CType(mFileOpenNewestByBlock.m_strXDataArrayList.ToArray(GetType(System.String)), String())
        End If

        With cObject

            .PX1 = AdjustByDPI(Val(strX(k)))
            .PY1 = AdjustByDPI(Val(strX(k + 1)))
            .PX2 = AdjustByDPI(Val(strX(k + 2)))
            .PY2 = AdjustByDPI(Val(strX(k + 3)))
            .LineColorIndex = Val(strX(k + 4))
            .LineWeightIndex = Val(strX(k + 5))
            .PenStyle = Val(strX(k + 6))
            .BeginArrowHeadStyle = Val(strX(k + 7))
            .BeginArrowHeadSize = Val(strX(k + 8))
            .EndArrowHeadStyle = Val(strX(k + 9))
            .EndArrowHeadSize = Val(strX(k + 10))
            .Zorder = Val(strX(k + 11))
            k = k + 12

            If VerName.ToLower >= "ProVer2.05.23".ToLower Then
                .FlagGrouped = CType(strX(k), Boolean)
                k = k + 1
                If VerName.ToLower >= "ProVer2.05.29".ToLower Then
                    pL = Val(strX((k)))
                    k = k + 1
                    For KK = 0 To pL
                        .GroupObjNum = Val(strX(k))
                        k = k + 1
                    Next
                Else
                    .GroupObjNum = Val(strX(k))
                    k = k + 1
                End If
            End If

            If VerName.ToLower >= "ProVer2.05.25".ToLower Then
                ' From ProVer2.05.25, two tokens link the line to a measure object: a flag and the
                ' measure object's number.
                .FlagMeasured = CType(strX(k), Boolean)
                .MeasureObjNum = Val(strX(k + 1))
                k = k + 2

            End If

            If VerName.ToLower >= "ProVer2.06.17".ToLower Then
                ' From ProVer2.06.17 the line stores its own back color and font settings; older
                ' files leave these fields untouched.
                .BackColorIndex = Val(strX(k))
                .RectFontName = Val(strX(k + 1))
                .RectFontBold = CType(strX(k + 2), Boolean)
                .RectFontSize = Val(strX(k + 3))
                .RectFontColorIndex = Val(strX(k + 4))
                k = k + 5

            End If

            ' Board flag is the last token of a line record in every version handled here.
            If VerName.ToLower >= "ProVer2.07.14".ToLower Then
                .FlagBKBoard = CType(strX(k), Boolean)
                k = k + 1
            Else
                .FlagBKBoard = False
            End If

        End With


    End Sub

    ''' <summary>
    ''' Text boxes only store an arrange index from ProVer4.00.28 on. So when IsVersionNameOver
    ''' reports VerName is not over that version, every picture-info text box gets the current
    ''' m_SATUEIBIArrangeIndex.
    ''' </summary>
    Public Sub SetOldVersionSATUEIBIArrangeIndex(ByVal VerName As String)
        If mFileSave.IsVersionNameOver(VerName, "ProVer4.00.28", String.Empty) = False Then
            Dim j As Integer
            Dim cObject As cTextBox
            ' Row 0 of YokoTextBoxArray gives, for each picture j, the upper bound of its boxes.
            ' Boxes are keyed (j - 1) * 1000 + k in m_colYokoTextBox(0), so picture 1 uses keys 1
            ' to pL.
            For j = 1 To cDrawPicture.GetUbound(cAlbumObjectArray.YokoTextBoxArray, 1)
                Dim pL As Integer = cAlbumObjectArray.YokoTextBoxArray(0, j)
                Dim k As Integer
                For k = 1 To pL
                    cObject = CType(cAlbumObjectDraw.m_colYokoTextBox(0).Item(CStr((j - 1) * 1000 + k)), cTextBox)
                    If cObject Is Nothing Then
                        Continue For
                    End If
                    With cObject
                        ' Only boxes flagged PicInfo are changed; other text boxes keep whatever
                        ' index they have.
                        If .PicInfo Then
                            .SATUEIBIArrangeIndex = cAlbumObjectDraw.m_SATUEIBIArrangeIndex
                        End If

                    End With
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Txt形式の横TextBoxオブジェクトデータを読む
    ''' </summary>
    ''' <param name="k">データの番号（参照渡し）</param>
    ''' <param name="cObject">cTextBoxオブジェクト</param>
    ''' <param name="VerName">バージョン番号(string)</param>
    Sub ReadcTextBoxObjectData(ByRef k As Integer, ByVal cObject As cTextBox, ByVal VerName As String, ByVal FlagArrayList As Boolean)
        Dim strX() As String
        Dim pL As Integer
        Dim KK As Integer


        If FlagArrayList = False Then
            strX = strXData
        Else
            strX = CType(mFileOpenNewestByBlock.m_strXDataArrayList.ToArray(GetType(System.String)), String())
        End If



        With cObject
            ' Head of 8 tokens: the scaled left, top, width and height, then color, weight and
            ' style indices. There are no PX/PY points as in the rectangle and ellipse records.
            .PL = AdjustByDPI(Val(strX(k)))
            .pt = AdjustByDPI(Val(strX(k + 1)))
            .pW = AdjustByDPI(Val(strX(k + 2)))
            .pH = AdjustByDPI(Val(strX(k + 3)))
            .BackColorIndex = Val(strX(k + 4))
            .LineColorIndex = Val(strX(k + 5))
            .LineWeightIndex = Val(strX(k + 6))
            .PenStyle = Val(strX(k + 7))
            k = k + 8

            If VerName >= "ProVer2.04.02" Then
                'テキスト
                '相互の変換が必要
                .strText = ChangeRichTextFormat(mFileOpenNewestByBlock.GetstrTextFromTwoWay(k, FlagArrayList))
            Else
                .strText = GetstrText(k)
            End If
            .RectFontName = Val(strX(k))
            .RectFontBold = CType(strX(k + 1), Boolean)
            .RectFontSize = Val(strX(k + 2))
            .RectFontColorIndex = Val(strX(k + 3))
            .RectAlignH = Val(strX(k + 4))
            .RectAlignV = Val(strX(k + 5))
            .RectULine = CType(strX(k + 6), Boolean)
            .AutoSize = CType(strX(k + 7), Boolean)
            .Zorder = Val(strX(k + 8))
            ' When IsVerNameOverVersion109 passes, PicInfo is the tenth font-block token, so k
            ' advances by 10 instead of 9.
            If IsVerNameOverVersion109(VerName) Then
                .PicInfo = CType(strX(k + 9), Boolean)
                k = k + 10

            Else
                k = k + 9
            End If

            If VerName >= "ProVer2.05.20" Then
                .Orientation = Val(strX(k))
                k = k + 1
            End If

            If VerName.ToLower >= "ProVer2.05.23".ToLower Then
                .FlagGrouped = CType(strX(k), Boolean)
                k = k + 1
                If VerName.ToLower >= "ProVer2.05.29".ToLower Then
                    pL = Val(strX((k)))
                    k = k + 1
                    For KK = 0 To pL
                        .GroupObjNum = Val(strX(k))
                        k = k + 1
                    Next
                Else
                    .GroupObjNum = Val(strX(k))
                    k = k + 1
                End If
            End If

            If VerName.ToLower >= "ProVer2.07.14".ToLower Then
                .FlagBKBoard = CType(strX(k), Boolean)
                k = k + 1
            Else
                .FlagBKBoard = False
            End If

            ' Unlike the rectangle and ellipse records, ProVer2.11.29 adds only FlagAlphaBlend
            ' here, one token, with no same-width flag.
            If VerName.ToLower >= "ProVer2.11.29".ToLower Then
                .FlagAlphaBlend = CType(strX(k), Boolean)
                k = k + 1
            Else
                .FlagAlphaBlend = False
            End If

            If VerName >= "ProVer3.00.21" Then
                .AlphaBlendPercent = Val(strX(k))
                k += 1

            Else
                .AlphaBlendPercent = 60
            End If

            ' From ProVer4.00.05, three border tokens follow: flag, font border color index and
            ' weight. Older files leave these fields unchanged.
            If VerName >= "ProVer4.00.05" Then
                .FlagBordered = CType(strX(k), Boolean)
                k += 1
                .RectFontBorderColorIndex = Val(strX(k))
                k += 1
                .BorderWeight = Val(strX(k))
                k += 1
            End If

            If VerName >= "ProVer4.00.28" Then

                ' The number is cast straight to the SATUEIBIArrange enum. Older files get this
                ' value afterwards from SetOldVersionSATUEIBIArrangeIndex.
                .SATUEIBIArrangeIndex = CType(Val(strX(k)), cAlbumObjectDraw.SATUEIBIArrange)
                k += 1
            End If
        End With

    End Sub


End Module
