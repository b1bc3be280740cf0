' Copies drawing objects property by property from a source to a destination of the same class,
' deletes the clip-picture files recorded for one picture, and resizes auto-sized objects to fit
' their text. Each copy routine assigns over an existing destination that the caller supplies.
' None of them creates or returns an object. Most of them replay the source's group numbers into
' the destination one at a time through the GroupObjNum setter. AdjustTextBoxAutoSize takes
' objClass as a late-bound Object, which Option Strict Off permits, so it reaches its members by
' name at run time. It measures the text through mYokoTextBoxDraw.GetTextBoxSize and writes the
' result back as a width and height, as a far corner, or through a shape module's converter.
' DeleteClipPicFile works from the module-level ClipPicArray and m_colClipPic.
Option Strict Off
Option Explicit On

Partial Module cAlbumObjectArray

    ''' <summary>
    ''' Resizes only when objClass.AutoSize is true, and chooses the branch from
    ''' tmpSelectedObjectClass, not from objClass itself, so the two must agree. Every branch passes
    ''' the object's RectFontSize (held in Z) and the selection value to GetTextBoxSize, which fills
    ''' TextBoxSize. Any selection value outside the seven handled here leaves the object unchanged.
    ''' </summary>
    Private Sub AdjustTextBoxAutoSize(ByVal objClass As Object, ByVal Index As Integer, ByVal tmpSelectedObjectClass As mObjectCommon.EnumObjectSelect)
        Dim TextBoxSize As System.Drawing.Size
        Dim Z As Single

        ' Horizontal and vertical text boxes always carry text, so unlike the shape branches below
        ' they do not check FlagTextBoxShow. Only pW and pH change, and the box's left and top
        ' stay where they were.
        If tmpSelectedObjectClass = mObjectCommon.EnumObjectSelect.mm_YokoTextBox Then
            Z = objClass.RectFontSize
            If objClass.AutoSize Then
                mYokoTextBoxDraw.GetTextBoxSize(objClass, Z, TextBoxSize, tmpSelectedObjectClass)
                With objClass
                    .pW = TextBoxSize.Width
                    .pH = TextBoxSize.Height
                End With
            End If

        ElseIf tmpSelectedObjectClass = mObjectCommon.EnumObjectSelect.mm_TateTextBox Then
            ' Same measuring call and the same write-back as the horizontal case; only the
            ' selection value passed through differs.
            Z = objClass.RectFontSize
            If objClass.AutoSize Then

                mYokoTextBoxDraw.GetTextBoxSize(objClass, Z, TextBoxSize, tmpSelectedObjectClass)
                With objClass
                    .pW = TextBoxSize.Width
                    .pH = TextBoxSize.Height
                End With
            End If
        ElseIf tmpSelectedObjectClass = mObjectCommon.EnumObjectSelect.mm_Rect Then

            ' A rectangle has text to fit only when FlagTextBoxShow is set. Without it, AutoSize
            ' is ignored and the rectangle keeps its size.
            If objClass.FlagTextBoxShow Then
                Z = objClass.RectFontSize
                If objClass.AutoSize Then
                    mYokoTextBoxDraw.GetTextBoxSize(objClass, Z, TextBoxSize, tmpSelectedObjectClass)
                    With objClass
                        ' The first corner stays fixed and the second corner moves to fit the
                        ' text. For example, PX1 = 100, PY1 = 50 and a measured size of 80 by 20
                        ' give PX2 = 180 and PY2 = 70.
                        .PX2 = .PX1 + TextBoxSize.Width
                        .PY2 = .PY1 + TextBoxSize.Height
                    End With
                End If
            End If
        ElseIf tmpSelectedObjectClass = mObjectCommon.EnumObjectSelect.mm_Ellipse Then
            If objClass.FlagTextBoxShow Then
                Z = objClass.RectFontSize
                If objClass.AutoSize Then
                    mYokoTextBoxDraw.GetTextBoxSize(objClass, Z, TextBoxSize, tmpSelectedObjectClass)
                    ' The measured text width and height are handed to mEllipseObject, which sets
                    ' the ellipse's geometry on objClass from them.
                    mEllipseObject.GetEllipseFromTextBoxRect(TextBoxSize.Width, TextBoxSize.Height, objClass)
                End If
            End If
        ElseIf tmpSelectedObjectClass = mObjectCommon.EnumObjectSelect.mm_Brackets Then
            If objClass.FlagTextBoxShow Then
                Z = objClass.RectFontSize
                If objClass.AutoSize Then
                    mYokoTextBoxDraw.GetTextBoxSize(objClass, Z, TextBoxSize, tmpSelectedObjectClass)
                    ' Same pattern as the ellipse, with the text size turned into bracket geometry
                    ' by mBracketsObject.
                    mBracketsObject.GetBracketsFromTextBoxRect(TextBoxSize.Width, TextBoxSize.Height, objClass)
                End If
            End If
        ElseIf tmpSelectedObjectClass = mObjectCommon.EnumObjectSelect.mm_CurlyBrace Then
            If objClass.FlagTextBoxShow Then
                Z = objClass.RectFontSize
                If objClass.AutoSize Then
                    mYokoTextBoxDraw.GetTextBoxSize(objClass, Z, TextBoxSize, tmpSelectedObjectClass)
                    ' Same pattern, with the curly-brace geometry set by mCurlyBraceObject from
                    ' the measured size.
                    mCurlyBraceObject.GetCurlyBraceFromTextBoxRect(TextBoxSize.Width, TextBoxSize.Height, objClass)
                End If
            End If
        ElseIf tmpSelectedObjectClass = mObjectCommon.EnumObjectSelect.mm_LeftBracket Then
            If objClass.FlagTextBoxShow Then
                Z = objClass.RectFontSize
                If objClass.AutoSize Then
                    mYokoTextBoxDraw.GetTextBoxSize(objClass, Z, TextBoxSize, tmpSelectedObjectClass)
                    ' Same pattern, with the left-bracket geometry set by mLeftBracketObject from
                    ' the measured size.
                    mLeftBracketObject.GetLeftBracketFromTextBoxRect(TextBoxSize.Width, TextBoxSize.Height, objClass)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes from disk the files of every clip picture recorded for picture PicNum of album entry
    ''' Index. It leaves the entries in m_colClipPic and the count in ClipPicArray as they were.
    ''' </summary>
    Public Sub DeleteClipPicFile(ByVal Index As Integer, ByVal PicNum As Integer)
        ' With errors suppressed, any failing statement is skipped and the loop goes on with the
        ' next statement. A failed lookup or a failed delete therefore raises nothing to the
        ' caller.
        On Error Resume Next
        Dim tk As Integer
        Dim Index1 As Integer
        Dim objClipPic As cClipPic
        Dim strFileName As String
        Dim strClipPicPath As String

        ' The number of clips stored for this picture. If it is zero or less, the loop does not
        ' run and nothing is deleted.
        Index1 = ClipPicArray(Index, PicNum)
        strClipPicPath = m_AlbumDataFolderPath & ClipFolder

        For tk = 1 To Index1
            ' Each picture owns a block of ObjectNumPerPic numbers, and the key is the clip's
            ' position inside that block, turned into a string for the lookup. For example, PicNum
            ' = 3 and tk = 2 give the key for 2 * ObjectNumPerPic + 2.
            objClipPic = m_colClipPic(Index)(CStr((PicNum - 1) * ObjectNumPerPic + tk))
            strFileName = objClipPic.FileName
            ' Checking first means a file that is already gone is skipped quietly. The folder path
            ' and file name are joined with no separator added, so the folder string itself has to
            ' end with one.
            If System.IO.File.Exists(strClipPicPath & strFileName) Then
                My.Computer.FileSystem.DeleteFile(strClipPicPath & strFileName)
            End If
            ' Only this local reference is released; the clip object stays in the collection.
            objClipPic = Nothing
        Next tk

    End Sub


    ''' <summary>
    ''' Overwrites every property listed below on dstTextBox with the value from srcTextBox. This
    ''' includes position and size (PL, pt, pW, pH), text and font, colours, grouping, z-order,
    ''' border and alpha settings. Both arguments must be existing objects, because every line
    ''' dereferences them.
    ''' </summary>
    Public Sub cTextBoxCopy(ByVal srcTextBox As cTextBox, ByVal dstTextBox As cTextBox)


        Dim tmpPicinfo As Integer
        Dim RectFontColorIndex As Integer
        Dim RectFontBold As Short
        Dim RectFontSize As Single
        Dim Z, i, tk As Integer
        Dim k, j As Integer


        With dstTextBox

            .PicInfo = srcTextBox.PicInfo
            .BackColorIndex = srcTextBox.BackColorIndex

            .LineColorIndex = srcTextBox.LineColorIndex
            .LineWeightIndex = srcTextBox.LineWeightIndex
            .PenStyle = srcTextBox.PenStyle
            .pH = srcTextBox.pH
            .PL = srcTextBox.PL
            .pt = srcTextBox.pt
            .pW = srcTextBox.pW
            .RectAlignH = srcTextBox.RectAlignH
            .RectAlignV = srcTextBox.RectAlignV
            .RectFontBold = srcTextBox.RectFontBold
            .RectFontColorIndex = srcTextBox.RectFontColorIndex
            .RectFontName = srcTextBox.RectFontName
            .RectFontSize = srcTextBox.RectFontSize
            .RectULine = srcTextBox.RectULine
            .strText = srcTextBox.strText
            .AutoSize = srcTextBox.AutoSize
            .Orientation = srcTextBox.Orientation
            .FlagGrouped = srcTextBox.FlagGrouped
            .Zorder = srcTextBox.Zorder

            ' MaxIndex is an inclusive upper bound, so a source with MaxIndex = 2 makes three
            ' assignments, for indices 0, 1 and 2, in that order. Nothing here clears the
            ' destination's group numbers first, so the result depends on how the GroupObjNum
            ' setter treats numbers the destination already holds.
            j = srcTextBox.MaxIndex
            For Z = 0 To j
                .GroupObjNum = srcTextBox.GetGroupObjNum(Z)
            Next

            .FlagBKBoard = srcTextBox.FlagBKBoard

            .FlagAlphaBlend = srcTextBox.FlagAlphaBlend
            .AlphaBlendPercent = srcTextBox.AlphaBlendPercent
            .FlagBordered = srcTextBox.FlagBordered
            .RectFontBorderColorIndex = srcTextBox.RectFontBorderColorIndex
            .BorderWeight = srcTextBox.BorderWeight

            ' SATUEIBIArrangeIndex is copied as a value like the rest; among the copy routines
            ' shown, only the text-box copy sets it.
            .SATUEIBIArrangeIndex = srcTextBox.SATUEIBIArrangeIndex

        End With

    End Sub

    ''' <summary>
    ''' Copies a line balloon's text box (pL, pt, pW, pH, font and alignment), its arrowheads, and
    ''' the joint coordinates of its pointer line. Both objects must already exist.
    ''' </summary>
    Public Sub cLineBalloonCopy(ByVal srcLineBalloon As cLineBalloon, ByVal dstLineBalloon As cLineBalloon)

        Dim Z, i, tk As Integer
        Dim k, j As Integer

        With dstLineBalloon

            .BackColorIndex = srcLineBalloon.BackColorIndex

            .LineColorIndex = srcLineBalloon.LineColorIndex
            .LineWeightIndex = srcLineBalloon.LineWeightIndex
            .PenStyle = srcLineBalloon.PenStyle
            .pH = srcLineBalloon.pH
            .PL = srcLineBalloon.PL
            .pt = srcLineBalloon.pt
            .pW = srcLineBalloon.pW

            .RectAlignH = srcLineBalloon.RectAlignH
            .RectAlignV = srcLineBalloon.RectAlignV
            .RectFontBold = srcLineBalloon.RectFontBold
            .RectFontColorIndex = srcLineBalloon.RectFontColorIndex
            .RectFontName = srcLineBalloon.RectFontName
            .RectFontSize = srcLineBalloon.RectFontSize
            .RectULine = srcLineBalloon.RectULine
            .BeginArrowHeadSize = srcLineBalloon.BeginArrowHeadSize
            .BeginArrowHeadStyle = srcLineBalloon.BeginArrowHeadStyle
            .EndArrowHeadSize = srcLineBalloon.EndArrowHeadSize
            .EndArrowHeadStyle = srcLineBalloon.EndArrowHeadStyle

            ' The joint points are copied as stored, so the copy's pointer lands on the same
            ' coordinates as the source's unless the caller moves it afterwards.
            .JointMiddleX = srcLineBalloon.JointMiddleX
            .JointMiddleY = srcLineBalloon.JointMiddleY
            .JointStartX = srcLineBalloon.JointStartX
            .JointStartY = srcLineBalloon.JointStartY

            .strText = srcLineBalloon.strText

            .AutoSize = srcLineBalloon.AutoSize
            .Orientation = srcLineBalloon.Orientation
            .FlagGrouped = srcLineBalloon.FlagGrouped
            .Zorder = srcLineBalloon.Zorder

            ' Group numbers are replayed in index order 0 to MaxIndex inclusive, the same way as
            ' in cTextBoxCopy.
            j = srcLineBalloon.MaxIndex
            For Z = 0 To j
                .GroupObjNum = srcLineBalloon.GetGroupObjNum(Z)
            Next


            .FlagBKBoard = srcLineBalloon.FlagBKBoard

            .FlagAlphaBlend = srcLineBalloon.FlagAlphaBlend
            .AlphaBlendPercent = srcLineBalloon.AlphaBlendPercent


        End With

    End Sub

    ''' <summary>
    ''' A rectangle's geometry is copied as two corners (PX1, PY1) and (PX2, PY2), plus TX2 and
    ''' rotation. Together with AdjustTextBoxAutoSize, this means auto-sizing a copy moves only its
    ''' second corner.
    ''' </summary>
    Public Sub cRectCopy(ByVal srcRect As cRect, ByVal dstRect As cRect)

        Dim Z, ii, tk As Integer
        Dim k, j As Integer
        Dim jj As Integer

        With dstRect

            .BackColorIndex = srcRect.BackColorIndex

            .FlagTextBoxShow = srcRect.FlagTextBoxShow

            .LineColorIndex = srcRect.LineColorIndex
            .LineWeightIndex = srcRect.LineWeightIndex
            .PenStyle = srcRect.PenStyle
            .PX1 = srcRect.PX1
            .PX2 = srcRect.PX2
            .PY1 = srcRect.PY1
            .PY2 = srcRect.PY2

            .TX2 = srcRect.TX2
            .RectAlignH = srcRect.RectAlignH
            .RectAlignV = srcRect.RectAlignV
            .RectFontBold = srcRect.RectFontBold
            .RectFontColorIndex = srcRect.RectFontColorIndex
            .RectFontName = srcRect.RectFontName
            .RectFontSize = srcRect.RectFontSize
            .RectULine = srcRect.RectULine
            .strText = srcRect.strText
            .AutoSize = srcRect.AutoSize
            .Orientation = srcRect.Orientation
            .FlagGrouped = srcRect.FlagGrouped
            .Zorder = srcRect.Zorder

            j = srcRect.MaxIndex
            For Z = 0 To j
                .GroupObjNum = srcRect.GetGroupObjNum(Z)
            Next

            .FlagBKBoard = srcRect.FlagBKBoard

            .FlagAlphaBlend = srcRect.FlagAlphaBlend
            ' FlagSameWidthAndheight is copied but not applied here; the corners are taken exactly
            ' as the source has them, even if they do not match the flag.
            .FlagSameWidthAndheight = srcRect.FlagSameWidthAndheight
            .AlphaBlendPercent = srcRect.AlphaBlendPercent
            .rotation = srcRect.rotation

        End With

    End Sub

    ''' <summary>
    ''' An ellipse carries both forms of geometry, the corner pair PX1 to PY2 and the box pL, pt,
    ''' pW, pH. Both are copied, so the copy keeps whatever relation between them the source had.
    ''' </summary>
    Public Sub cEllipseCopy(ByVal srcEllipse As cEllipse, ByVal dstEllipse As cEllipse)
        Dim Z, ii, tk As Integer
        Dim k, j As Integer

        With dstEllipse

            .BackColorIndex = srcEllipse.BackColorIndex

            .FlagTextBoxShow = srcEllipse.FlagTextBoxShow

            .LineColorIndex = srcEllipse.LineColorIndex
            .LineWeightIndex = srcEllipse.LineWeightIndex
            .PenStyle = srcEllipse.PenStyle
            .PX1 = srcEllipse.PX1
            .PX2 = srcEllipse.PX2
            .PY1 = srcEllipse.PY1
            .PY2 = srcEllipse.PY2

            .TX2 = srcEllipse.TX2
            .pH = srcEllipse.pH
            .PL = srcEllipse.PL
            .pt = srcEllipse.pt
            .pW = srcEllipse.pW

            .RectAlignH = srcEllipse.RectAlignH
            .RectAlignV = srcEllipse.RectAlignV
            .RectFontBold = srcEllipse.RectFontBold
            .RectFontColorIndex = srcEllipse.RectFontColorIndex
            .RectFontName = srcEllipse.RectFontName
            .RectFontSize = srcEllipse.RectFontSize
            .RectULine = srcEllipse.RectULine

            .strText = srcEllipse.strText
            .AutoSize = srcEllipse.AutoSize
            .Orientation = srcEllipse.Orientation
            .FlagGrouped = srcEllipse.FlagGrouped
            .Zorder = srcEllipse.Zorder


            ' Group numbers are replayed in index order 0 to MaxIndex inclusive, as in the other
            ' copies.
            j = srcEllipse.MaxIndex
            For Z = 0 To j
                .GroupObjNum = srcEllipse.GetGroupObjNum(Z)
            Next


            .FlagBKBoard = srcEllipse.FlagBKBoard
            .rotation = srcEllipse.rotation
            .FlagAlphaBlend = srcEllipse.FlagAlphaBlend

            .FlagSameWidthAndheight = srcEllipse.FlagSameWidthAndheight
            .AlphaBlendPercent = srcEllipse.AlphaBlendPercent

        End With
    End Sub
    ''' <summary>
    ''' Besides geometry and arrowheads, a line carries a measure link (FlagMeasured,
    ''' MeasureObjNum). That link is copied as a number, so the copy names the same measure object
    ''' as the source.
    ''' </summary>
    Public Sub cLineCopy(ByVal srcLine As cLine, ByVal dstLine As cLine)
        Dim j, Z As Integer
        With dstLine
            .LineColorIndex = srcLine.LineColorIndex
            .LineWeightIndex = srcLine.LineWeightIndex
            .PenStyle = srcLine.PenStyle
            .PX1 = srcLine.PX1
            .PX2 = srcLine.PX2
            .PY1 = srcLine.PY1
            .PY2 = srcLine.PY2
            .BeginArrowHeadSize = srcLine.BeginArrowHeadSize
            .BeginArrowHeadStyle = srcLine.BeginArrowHeadStyle
            .EndArrowHeadSize = srcLine.EndArrowHeadSize
            .EndArrowHeadStyle = srcLine.EndArrowHeadStyle
            .FlagGrouped = srcLine.FlagGrouped
            .FlagMeasured = srcLine.FlagMeasured
            .MeasureObjNum = srcLine.MeasureObjNum
            .Zorder = srcLine.Zorder

            j = srcLine.MaxIndex

            For Z = 0 To j
                .GroupObjNum = srcLine.GetGroupObjNum(Z)
            Next

            .BackColorIndex = srcLine.BackColorIndex

            .RectFontName = srcLine.RectFontName
            .RectFontBold = srcLine.RectFontBold
            .RectFontSize = srcLine.RectFontSize
            .RectFontColorIndex = srcLine.RectFontColorIndex
            .FlagBKBoard = srcLine.FlagBKBoard


        End With

    End Sub
    ''' <summary>
    ''' Copies a polygon's vertex list, its bounding values Center, Rect_tl and Rect_br, its line
    ''' and arrow style, and its curve flags. The points are written before NumPoint, so PX and PY
    ''' on the destination must accept indices up to the source's count before the destination's own
    ''' count changes.
    ''' </summary>
    Public Sub cPolygonCopy(ByVal srcPolygon As cPolygon, ByVal dstPolygon As cPolygon)
        Dim Lptk, Z, i, tk As Integer
        Dim k, j As Integer

        With dstPolygon
            ' Vertices 0 to NumPoint - 1 are copied. A source with zero points copies none and
            ' then sets the count to zero.
            For Z = 0 To srcPolygon.NumPoint - 1
                .PX(Z) = srcPolygon.PX(Z)
                .PY(Z) = srcPolygon.PY(Z)
            Next


            .NumPoint = srcPolygon.NumPoint

            .Center = srcPolygon.Center
            .Rect_tl = srcPolygon.Rect_tl
            .Rect_br = srcPolygon.Rect_br
            .BackColorIndex = srcPolygon.BackColorIndex

            .LineColorIndex = srcPolygon.LineColorIndex
            .LineWeightIndex = srcPolygon.LineWeightIndex
            .PenStyle = srcPolygon.PenStyle

            .FlagAlphaBlend = srcPolygon.FlagAlphaBlend

            .FreeFormType = srcPolygon.FreeFormType
            .BeginArrowHeadStyle = srcPolygon.BeginArrowHeadStyle
            .BeginArrowHeadSize = srcPolygon.BeginArrowHeadSize
            .EndArrowHeadStyle = srcPolygon.EndArrowHeadStyle
            .EndArrowHeadSize = srcPolygon.EndArrowHeadSize

            .PolyLineType = srcPolygon.PolyLineType


            .FlagGrouped = srcPolygon.FlagGrouped
            .Zorder = srcPolygon.Zorder

            ' Group numbers are replayed in index order 0 to MaxIndex inclusive.
            j = srcPolygon.MaxIndex
            For Z = 0 To j
                .GroupObjNum = srcPolygon.GetGroupObjNum(Z)
            Next


            .FlagBKBoard = srcPolygon.FlagBKBoard

            .AlphaBlendPercent = srcPolygon.AlphaBlendPercent
            .FlagClosedCurve = srcPolygon.FlagClosedCurve
            .rotation = srcPolygon.rotation

        End With

    End Sub

    ''' <summary>
    ''' Copies a pole's end points, its band colours, interval and width, and its distance, start
    ''' and measuring settings, along with grouping, z-order and alpha values.
    ''' </summary>
    Public Sub cPoleCopy(ByVal srcPole As cPole, ByVal dstPole As cPole)
        Dim Z, ii, tk As Integer
        Dim k, j As Integer
        With dstPole

            .LineColorIndex = srcPole.LineColorIndex
            .LineWeightIndex = srcPole.LineWeightIndex
            .PX1 = srcPole.PX1
            .PX2 = srcPole.PX2
            .PY1 = srcPole.PY1
            .PY2 = srcPole.PY2
            .PoleBackColorIndex = srcPole.PoleBackColorIndex
            .PoleForeColorIndex = srcPole.PoleForeColorIndex
            .PoleInterval = srcPole.PoleInterval
            .PoleWidth = srcPole.PoleWidth
            .PenStyle = srcPole.PenStyle
            .Distance = srcPole.Distance
            .ExcludedDistance = srcPole.ExcludedDistance
            .StartColorIndex = srcPole.StartColorIndex
            .FlagGrouped = srcPole.FlagGrouped
            .StartID = srcPole.StartID
            .FlagEndRightAngle = srcPole.FlagEndRightAngle
            .Zorder = srcPole.Zorder


            ' Group numbers are replayed in index order 0 to MaxIndex inclusive.
            j = srcPole.MaxIndex
            For Z = 0 To j
                .GroupObjNum = srcPole.GetGroupObjNum(Z)
            Next

            .FlagMeasurePole = srcPole.FlagMeasurePole

            .FlagBKBoard = srcPole.FlagBKBoard
            .FlagAlphaBlend = srcPole.FlagAlphaBlend
            .AlphaBlendPercent = srcPole.AlphaBlendPercent

        End With
    End Sub

    ''' <summary>
    ''' Copies a group's bounding corners and its member list. Each member is a pair of an object
    ''' number and a class, read at the same index, so the pairs stay matched.
    ''' </summary>
    Public Sub cGroupCopy(ByVal srcGroup As cGroup, ByVal dstGroup As cGroup)
        Dim j, Z As Integer
        With dstGroup
            .PX1 = srcGroup.PX1
            .PX2 = srcGroup.PX2
            .PY1 = srcGroup.PY1
            .PY2 = srcGroup.PY2
            ' MemberNum is an exclusive count, unlike MaxIndex in the other copies, so the loop
            ' runs 0 to MemberNum - 1. A group with no members copies no pairs.
            j = srcGroup.MemberNum
            For Z = 0 To j - 1
                .MemberObjNum(Z) = srcGroup.MemberObjNum(Z)
                .MemberClass(Z) = srcGroup.MemberClass(Z)
            Next
            .FlagBKBoard = srcGroup.FlagBKBoard
        End With
    End Sub
    ''' <summary>
    ''' Copies a dimension measure: its type, row and angles, per-column measure texts, line and
    ''' arrow style, font, and the text attached before and after each line. It also copies the
    ''' object numbers of the lines and arrows it is drawn with.
    ''' </summary>
    Public Sub cMeasureCopy(ByVal srcMeasure As cMeasure, ByVal dstMeasure As cMeasure)
        Dim Z, i As Integer
        Dim j As Integer
        With dstMeasure
            .Type = srcMeasure.Type
            .Row = srcMeasure.Row
            .Angle = srcMeasure.Angle
            .SubLineAngle = srcMeasure.SubLineAngle
            .OldSubLineAngle = srcMeasure.OldSubLineAngle

            ' Measure texts and their stagger flags are read for the source's Col entries, using
            ' slots 0 to Col - 1.
            For Z = 0 To srcMeasure.Col - 1
                .Measure(Z) = srcMeasure.Measure(Z)
                .FlagStaggered(Z) = srcMeasure.FlagStaggered(Z)
            Next

            .LineColorIndex = srcMeasure.LineColorIndex
            .LineWeightIndex = srcMeasure.LineWeightIndex
            .PenStyle = srcMeasure.PenStyle
            .BeginArrowHeadStyle = srcMeasure.BeginArrowHeadStyle
            .EndArrowHeadStyle = srcMeasure.EndArrowHeadStyle

            .ArrowHeadSize = srcMeasure.ArrowHeadSize
            .RectFontName = srcMeasure.RectFontName
            .RectFontBold = srcMeasure.RectFontBold
            .RectFontSize = srcMeasure.RectFontSize
            .RectFontColorIndex = srcMeasure.RectFontColorIndex
            .BackColorIndex = srcMeasure.BackColorIndex
            .RowLength = srcMeasure.RowLength
            .ExtendLength = srcMeasure.ExtendLength
            .FlagDrawMeasure = srcMeasure.FlagDrawMeasure
            .FlagAttachPreFirstLineText = srcMeasure.FlagAttachPreFirstLineText
            .FlagAttachPostFirstLineText = srcMeasure.FlagAttachPostFirstLineText
            .FlagAttachPreSecondLineText = srcMeasure.FlagAttachPreSecondLineText
            .FlagAttachPostSecondLineText = srcMeasure.FlagAttachPostSecondLineText
            .PreFirstLineText = srcMeasure.PreFirstLineText
            .PostFirstLineText = srcMeasure.PostFirstLineText
            .PreSecondLineText = srcMeasure.PreSecondLineText
            .PostSecondLineText = srcMeasure.PostSecondLineText
            .MeasureDecimal = srcMeasure.MeasureDecimal

            ' LineNum and ArrowNum are exclusive counts, so each loop runs from 0 to count - 1.
            ' The copied values are object numbers, so the copy refers to the same line and arrow
            ' objects as the source.
            j = srcMeasure.LineNum
            For Z = 0 To j - 1
                .LineObjNum(Z) = srcMeasure.LineObjNum(Z)
            Next
            j = srcMeasure.ArrowNum
            For Z = 0 To j - 1
                .ArrowObjNum(Z) = srcMeasure.ArrowObjNum(Z)
            Next
            .strUpperMeasure = srcMeasure.strUpperMeasure
            .FlagMeasureInputInfoType = srcMeasure.FlagMeasureInputInfoType

        End With
    End Sub
    ''' <summary>
    ''' Copies a leader: both end points, the angle, the W1, W2 and T values, text and font,
    ''' arrowheads, whether its line is shown, grouping and alpha settings.
    ''' </summary>
    Public Sub cLeadCopy(ByVal srcLead As cLead, ByVal dstLead As cLead)
        Dim Z, i, tk As Integer
        Dim k, j As Integer

        With dstLead

            .PX1 = srcLead.PX1
            .PY1 = srcLead.PY1
            .PX2 = srcLead.PX2
            .PY2 = srcLead.PY2

            .Angle = srcLead.Angle
            .W1 = srcLead.W1
            .W2 = srcLead.W2
            .T = srcLead.T

            .BackColorIndex = srcLead.BackColorIndex

            .strText = srcLead.strText
            .RectFontName = srcLead.RectFontName
            .RectFontBold = srcLead.RectFontBold
            .RectFontSize = srcLead.RectFontSize

            .RectAlignH = srcLead.RectAlignH
            .RectAlignV = srcLead.RectAlignV
            .RectULine = srcLead.RectULine
            .AutoSize = srcLead.AutoSize

            .Orientation = srcLead.Orientation
            .RectFontColorIndex = srcLead.RectFontColorIndex
            .LineColorIndex = srcLead.LineColorIndex
            .LineWeightIndex = srcLead.LineWeightIndex
            .PenStyle = srcLead.PenStyle
            .BeginArrowHeadStyle = srcLead.BeginArrowHeadStyle
            .BeginArrowHeadSize = srcLead.BeginArrowHeadSize
            .EndArrowHeadStyle = srcLead.EndArrowHeadStyle
            .EndArrowHeadSize = srcLead.EndArrowHeadSize

            .FlagGrouped = srcLead.FlagGrouped
            .Zorder = srcLead.Zorder


            ' Group numbers are replayed in index order 0 to MaxIndex inclusive, as in the other
            ' copies.
            j = srcLead.MaxIndex
            For Z = 0 To j
                .GroupObjNum = srcLead.GetGroupObjNum(Z)
            Next


            .FlagLineShow = srcLead.FlagLineShow
            .FlagBKBoard = srcLead.FlagBKBoard

            .FlagAlphaBlend = srcLead.FlagAlphaBlend
            .AlphaBlendPercent = srcLead.AlphaBlendPercent


        End With

    End Sub

End Module
