' Fits a font size to a text box, draws frame and underline borders around the album page's
' header, footer, photo, title and comment controls, and sizes and places the small 4:3 Mamezu
' picture controls inside comment boxes. DrawAlbumAngle reads one side's style record from
' m_AlbumAngleInfo and the control arrays on frmAlbum, and paints onto whatever Graphics the
' caller supplies. GetMamezuType sorts a page's comment-box aspect ratio into one of four layout
' types. GetMamezuRealSize and SetMamezuPos both call it and share the same size formulas;
' SetMamezuPos also scales the margin MamezuBT to the on-screen page. SetMamezuPos grows the three
' cAlbumMamezuArray arrays together, so every global slot it indexes exists in each. CheckFontSize
' stands apart: it shrinks a font size passed by reference until one line of text fits the box
' height.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D

Partial Module cAlbumLayout
	
	'=========================================================
	' 写真台帳レイアウトモジュール
	'

    Public Sub CheckFontSize(ByVal MyTextBox As RichTextBoxEx, ByRef tmpFontSize As Single)
        Dim g As Graphics
        Dim tmpTextSize As SizeF
        Dim tmpFont As Font
        Dim tmpMeasureFont As Font

        ' Measures the height of one full-width character in the box's font name at the candidate
        ' size. It lowers the ByRef size by 0.5 until that height fits within the box height or
        ' the size falls to 3 or below. Example: starting at 12 with a box that first fits a
        ' 10-point line, the sizes tried are 12, 11.5, 11, 10.5 and 10, and 10 is written back to
        ' the caller.
        g = MyTextBox.CreateGraphics() 
        tmpFont = MyTextBox.Font 'MyTextBoxのフォントを調べる

        ' Any exception from creating or measuring is swallowed, and the ByRef size keeps the last
        ' value it reached.
        Try
            Do
                ' A new Font is built on each pass because a Font's size cannot be changed after
                ' creation; each one is disposed before the next is made.
                tmpMeasureFont = New Font(tmpFont.Name, tmpFontSize)

                tmpTextSize = g.MeasureString("あ", tmpMeasureFont)

                ' Height is the only test; the width of the text is never measured here.
                If MyTextBox.Height >= tmpTextSize.Height Then
                    tmpMeasureFont.Dispose()
                    Exit Do
                End If

                tmpMeasureFont.Dispose()
                tmpFontSize = tmpFontSize - 0.5

                ' When the decrement reaches 3 or less, the loop ends without measuring that size,
                ' so the caller can get back 3 even if it does not fit. Example: from 4, sizes 4
                ' and 3.5 are measured and rejected, and 3 is returned.
                If tmpFontSize <= 3 Then
                    Exit Do
                End If
            Loop While MyTextBox.Height < tmpTextSize.Height
            g.Dispose()
        Catch ex As Exception
        End Try

    End Sub

	''' <summary>
	''' Paints the borders for one side of the spread onto g. Index 0 or 1 selects both the style
	''' record in m_AlbumAngleInfo and the range of photo, title and comment controls that belong to
	''' that side. Every section uses the same codes: Style1 picks none (0), an outer frame (1) or
	''' an underline (2). Style2 picks solid 1 px (0), solid 2 px (1), dotted (2) or dashed (3). The
	''' colour comes from the section's StyleColor through GetAlbumRGBColor and cAlbum2.ToColor.
	''' </summary>
	Public Sub DrawAlbumAngle(ByVal g As Graphics, ByVal Index As Integer)
        Dim showNum As Integer
        Dim StartNum As Integer
        Dim EndNum As Integer

        'タイトル、写真、コメントグループの罫線選択

        If Index = 0 Then
            ' Controls are numbered across both sides: side 0 owns 0 to tmpKosu(0)-1, and side 1
            ' follows straight after. Example: with tmpKosu(0)=3 and tmpKosu(1)=4, side 0 draws
            ' 0..2 and side 1 draws 3..6. A tmpKosu of zero makes the range empty, and the loops
            ' below do nothing.
            EndNum = m_AlbumAngleInfo(0).tmpKosu
            StartNum = 0
            showNum = EndNum - 1
        Else
            EndNum = m_AlbumAngleInfo(0).tmpKosu
            Dim tmpKosu2 As Integer = m_AlbumAngleInfo(1).tmpKosu
            StartNum = EndNum
            showNum = EndNum + tmpKosu2 - 1
        End If

        Dim tmpBlnHeader As Boolean
        Dim tmpBlnTitle As Boolean
        Dim tmpBlnComment As Boolean
        Dim tmpBlnFooter As Boolean
        ' These four flags switch whole sections off; photo frames have no such flag and are drawn
        ' whenever their style asks for one.
        tmpBlnHeader = m_AlbumAngleInfo(Index).tmpFlagHeader
        tmpBlnTitle = m_AlbumAngleInfo(Index).tmpFlagTitle
        tmpBlnComment = m_AlbumAngleInfo(Index).tmpFlagComment
        tmpBlnFooter = m_AlbumAngleInfo(Index).tmpFlagFooter

        Dim rtbMove As RichTextBoxEx
        Dim pbMove As PictureBoxEx
        Dim SelectStyle As Short
        Dim showPen As System.Drawing.Pen
        Dim tmpColor As System.Drawing.Color
        Dim tmpPenSize As Single
        Dim tmpRectSize As Single
        Dim tmpRectSize2 As Single
        Dim tmpLineSize As Single
        Dim tmpDashStyle As Drawing2D.DashStyle
        '帳票ヘッダー部分の罫線選択
        If tmpBlnHeader Then
            ' Header and footer have one control per side, so they are indexed by Index directly
            ' rather than by the photo range.
            If Not frmAlbum.TextHeader(Index) Is Nothing Then

                rtbMove = frmAlbum.TextHeader(Index)
                Select Case m_AlbumAngleInfo(Index).tmpHeaderStyle1

                    Case 0 '罫線なし
                        '処理なし

                    Case 1 '外枠
                        tmpColor = cAlbum2.ToColor(GetAlbumRGBColor(m_AlbumAngleInfo(Index).tmpHeaderStyleColor))
                        ' The frame is drawn one pixel outside the control so it does not cover
                        ' the control's own edge: for a control at Left 10 with Width 50, the
                        ' rectangle runs from x 9 to x 60.
                        tmpRectSize = 1
                        tmpRectSize2 = 1
                        Select Case m_AlbumAngleInfo(Index).tmpHeaderStyle2
                            Case 0
                                tmpPenSize = 1
                                tmpDashStyle = Drawing2D.DashStyle.Solid
                            Case 1
                                tmpPenSize = 2
                                tmpDashStyle = Drawing2D.DashStyle.Solid
                                ' For the 2 px pen, width and height grow by 2 instead of 1, which
                                ' moves the far edges out one more pixel so the thicker line still
                                ' clears the control.
                                tmpRectSize = 1
                                tmpRectSize2 = 2
                            Case 2
                                tmpPenSize = 1
                                tmpDashStyle = Drawing2D.DashStyle.Dot
                            Case 3
                                tmpPenSize = 1
                                tmpDashStyle = Drawing2D.DashStyle.Dash
                        End Select
                        showPen = New Pen(tmpColor, tmpPenSize)
                        showPen.DashStyle = tmpDashStyle
                        g.DrawRectangle(showPen, rtbMove.Left - tmpRectSize, rtbMove.Top - tmpRectSize, rtbMove.Width + tmpRectSize2, rtbMove.Height + tmpRectSize2)
                        ' Each pen is disposed straight after its single drawing call.
                        showPen.Dispose()

                    Case 2 '下線
                        tmpColor = cAlbum2.ToColor(GetAlbumRGBColor(m_AlbumAngleInfo(Index).tmpHeaderStyleColor))
                        ' The underline sits one pixel below the control's bottom edge, or two
                        ' pixels for the 2 px pen; for Top 100 and Height 20 it is drawn at y 121,
                        ' or 122.
                        tmpLineSize = 1
                        Select Case m_AlbumAngleInfo(Index).tmpHeaderStyle2
                            Case 0
                                tmpPenSize = 1
                                tmpDashStyle = Drawing2D.DashStyle.Solid
                            Case 1
                                tmpPenSize = 2
                                tmpDashStyle = Drawing2D.DashStyle.Solid
                                tmpLineSize = 2
                            Case 2
                                tmpPenSize = 1
                                tmpDashStyle = Drawing2D.DashStyle.Dot
                            Case 3
                                tmpPenSize = 1
                                tmpDashStyle = Drawing2D.DashStyle.Dash
                        End Select
                        showPen = New Pen(tmpColor, tmpPenSize)
                        showPen.DashStyle = tmpDashStyle
                        g.DrawLine(showPen, rtbMove.Left, rtbMove.Top + rtbMove.Height + tmpLineSize, rtbMove.Left + rtbMove.Width, rtbMove.Top + rtbMove.Height + tmpLineSize)
                        showPen.Dispose()

                End Select
                rtbMove = Nothing

            End If
        End If
        '画像部分の罫線選択

        SelectStyle = m_AlbumAngleInfo(Index).tmpPicStyle1
        For i As Integer = StartNum To showNum
            ' The loop range comes from tmpKosu, so each index is checked against the control
            ' array's actual upper bound and against Nothing before use; slots outside the array
            ' or not created are skipped.
            If i <= cDrawPicture.GetUbound(frmAlbum.ExPic, 0) Then
                If Not frmAlbum.ExPic(i) Is Nothing Then
                    pbMove = frmAlbum.ExPic(i)
                    ' Photos support only the outer frame; a style of 2 draws nothing for them.
                    Select Case SelectStyle

                        Case 0 '罫線なし
                            '処理なし

                        Case 1 '外枠
                            tmpColor = cAlbum2.ToColor(GetAlbumRGBColor(m_AlbumAngleInfo(Index).tmpPicStyleColor))
                            tmpRectSize = 1
                            tmpRectSize2 = 1
                            Select Case m_AlbumAngleInfo(Index).tmpPicStyle2
                                Case 0
                                    tmpPenSize = 1
                                    tmpDashStyle = Drawing2D.DashStyle.Solid
                                Case 1
                                    tmpPenSize = 2
                                    tmpDashStyle = Drawing2D.DashStyle.Solid
                                    tmpRectSize = 1
                                    tmpRectSize2 = 2
                                Case 2
                                    tmpPenSize = 1
                                    tmpDashStyle = Drawing2D.DashStyle.Dot
                                Case 3
                                    tmpPenSize = 1
                                    tmpDashStyle = Drawing2D.DashStyle.Dash
                            End Select
                            showPen = New Pen(tmpColor, tmpPenSize)
                            showPen.DashStyle = tmpDashStyle
                            g.DrawRectangle(showPen, pbMove.Left - tmpRectSize, pbMove.Top - tmpRectSize, pbMove.Width + tmpRectSize2, pbMove.Height + tmpRectSize2)
                            showPen.Dispose()
                    End Select
                    pbMove = Nothing
                End If
            End If
        Next
        'タイトル部分の罫線選択
        SelectStyle = m_AlbumAngleInfo(Index).tmpTitleStyle1

        ' Titles follow the same frame and underline rules as the header, applied to every title
        ' in this side's range.
        If tmpBlnTitle Then

            For i As Integer = StartNum To showNum
                If i <= cDrawPicture.GetUbound(frmAlbum.ExTitle, 0) Then
                    If Not frmAlbum.ExTitle(i) Is Nothing Then
                        rtbMove = frmAlbum.ExTitle(i)
                        Select Case SelectStyle

                            Case 0 '罫線なし
                                '処理なし

                            Case 1 '外枠
                                tmpColor = cAlbum2.ToColor(GetAlbumRGBColor(m_AlbumAngleInfo(Index).tmpTitleStyleColor))
                                tmpRectSize = 1
                                tmpRectSize2 = 1
                                Select Case m_AlbumAngleInfo(Index).tmpTitleStyle2
                                    Case 0
                                        tmpPenSize = 1
                                        tmpDashStyle = Drawing2D.DashStyle.Solid
                                    Case 1
                                        tmpPenSize = 2
                                        tmpDashStyle = Drawing2D.DashStyle.Solid
                                        tmpRectSize = 1
                                        tmpRectSize2 = 2
                                    Case 2
                                        tmpPenSize = 1
                                        tmpDashStyle = Drawing2D.DashStyle.Dot
                                    Case 3
                                        tmpPenSize = 1
                                        tmpDashStyle = Drawing2D.DashStyle.Dash
                                End Select
                                showPen = New Pen(tmpColor, tmpPenSize)
                                showPen.DashStyle = tmpDashStyle
                                g.DrawRectangle(showPen, rtbMove.Left - tmpRectSize, rtbMove.Top - tmpRectSize, rtbMove.Width + tmpRectSize2, rtbMove.Height + tmpRectSize2)
                                showPen.Dispose()
                            Case 2 '下線
                                tmpColor = cAlbum2.ToColor(GetAlbumRGBColor(m_AlbumAngleInfo(Index).tmpTitleStyleColor))
                                tmpLineSize = 1
                                Select Case m_AlbumAngleInfo(Index).tmpTitleStyle2
                                    Case 0
                                        tmpPenSize = 1
                                        tmpDashStyle = Drawing2D.DashStyle.Solid
                                    Case 1
                                        tmpPenSize = 2
                                        tmpDashStyle = Drawing2D.DashStyle.Solid
                                        tmpLineSize = 2
                                    Case 2
                                        tmpPenSize = 1
                                        tmpDashStyle = Drawing2D.DashStyle.Dot
                                    Case 3
                                        tmpPenSize = 1
                                        tmpDashStyle = Drawing2D.DashStyle.Dash
                                End Select
                                showPen = New Pen(tmpColor, tmpPenSize)
                                showPen.DashStyle = tmpDashStyle
                                g.DrawLine(showPen, rtbMove.Left, rtbMove.Top + rtbMove.Height + tmpLineSize, rtbMove.Left + rtbMove.Width, rtbMove.Top + rtbMove.Height + tmpLineSize)
                                showPen.Dispose()
                        End Select
                        rtbMove = Nothing
                    End If
                End If
            Next

        End If
        'コメント部分の罫線選択
        SelectStyle = m_AlbumAngleInfo(Index).tmpCommentStyle1

        ' Comments, like photos, support only the outer frame; a style of 2 draws nothing.
        If tmpBlnComment Then
            For i As Integer = StartNum To showNum
                If i <= cDrawPicture.GetUbound(frmAlbum.ExComment, 0) Then
                    If Not frmAlbum.ExComment(i) Is Nothing Then
                        rtbMove = frmAlbum.ExComment(i)

                        Select Case SelectStyle

                            Case 0 '罫線なし
                                '処理なし

                            Case 1 '外枠
                                tmpColor = cAlbum2.ToColor(GetAlbumRGBColor(m_AlbumAngleInfo(Index).tmpCommentStyleColor))
                                tmpRectSize = 1
                                tmpRectSize2 = 1
                                Select Case m_AlbumAngleInfo(Index).tmpCommentStyle2
                                    Case 0
                                        tmpPenSize = 1
                                        tmpDashStyle = Drawing2D.DashStyle.Solid
                                    Case 1
                                        tmpPenSize = 2
                                        tmpDashStyle = Drawing2D.DashStyle.Solid
                                        tmpRectSize = 1
                                        tmpRectSize2 = 2
                                    Case 2
                                        tmpPenSize = 1
                                        tmpDashStyle = Drawing2D.DashStyle.Dot
                                    Case 3
                                        tmpPenSize = 1
                                        tmpDashStyle = Drawing2D.DashStyle.Dash
                                End Select
                                showPen = New Pen(tmpColor, tmpPenSize)
                                showPen.DashStyle = tmpDashStyle
                                g.DrawRectangle(showPen, rtbMove.Left - tmpRectSize, rtbMove.Top - tmpRectSize, rtbMove.Width + tmpRectSize2, rtbMove.Height + tmpRectSize2)
                                showPen.Dispose()

                        End Select
                        rtbMove = Nothing
                    End If
                End If
            Next
        End If
        '帳票フッター部分の罫線選択
        If tmpBlnFooter Then

            ' Footer drawing mirrors the header, using the footer's own style fields.
            If Not frmAlbum.TextFooter(Index) Is Nothing Then

                rtbMove = frmAlbum.TextFooter(Index)
                Select Case m_AlbumAngleInfo(Index).tmpFooterStyle1

                    Case 0 '罫線なし
                        '処理なし

                    Case 1 '外枠
                        tmpColor = cAlbum2.ToColor(GetAlbumRGBColor(m_AlbumAngleInfo(Index).tmpFooterStyleColor))
                        tmpRectSize = 1
                        tmpRectSize2 = 1
                        Select Case m_AlbumAngleInfo(Index).tmpFooterStyle2
                            Case 0
                                tmpPenSize = 1
                                tmpDashStyle = Drawing2D.DashStyle.Solid
                            Case 1
                                tmpPenSize = 2
                                tmpDashStyle = Drawing2D.DashStyle.Solid
                                tmpRectSize = 1
                                tmpRectSize2 = 2
                            Case 2
                                tmpPenSize = 1
                                tmpDashStyle = Drawing2D.DashStyle.Dot
                            Case 3
                                tmpPenSize = 1
                                tmpDashStyle = Drawing2D.DashStyle.Dash
                        End Select
                        showPen = New Pen(tmpColor, tmpPenSize)
                        showPen.DashStyle = tmpDashStyle
                        g.DrawRectangle(showPen, rtbMove.Left - tmpRectSize, rtbMove.Top - tmpRectSize, rtbMove.Width + tmpRectSize2, rtbMove.Height + tmpRectSize2)
                        showPen.Dispose()

                    Case 2 '下線
                        tmpColor = cAlbum2.ToColor(GetAlbumRGBColor(m_AlbumAngleInfo(Index).tmpFooterStyleColor))
                        tmpLineSize = 1
                        Select Case m_AlbumAngleInfo(Index).tmpFooterStyle2
                            Case 0
                                tmpPenSize = 1
                                tmpDashStyle = Drawing2D.DashStyle.Solid
                            Case 1
                                tmpPenSize = 2
                                tmpDashStyle = Drawing2D.DashStyle.Solid
                                tmpLineSize = 2
                            Case 2
                                tmpPenSize = 1
                                tmpDashStyle = Drawing2D.DashStyle.Dot
                            Case 3
                                tmpPenSize = 1
                                tmpDashStyle = Drawing2D.DashStyle.Dash
                        End Select
                        showPen = New Pen(tmpColor, tmpPenSize)
                        showPen.DashStyle = tmpDashStyle
                        g.DrawLine(showPen, rtbMove.Left, rtbMove.Top + rtbMove.Height + tmpLineSize, rtbMove.Left + rtbMove.Width, rtbMove.Top + rtbMove.Height + tmpLineSize)
                        showPen.Dispose()

                End Select
                rtbMove = Nothing

            End If
        End If

    End Sub

	''' <summary>
	''' Returns in sMamezuSize the unscaled size of a page's Mamezu picture, using the comment size
	''' from GetAlbumCommentSize and the type from GetMamezuType; no control is touched. The
	''' formulas match those that SetMamezuPos applies to live controls, but here the margin
	''' MamezuBT is not scaled.
	''' </summary>
	Public Sub GetMamezuRealSize(ByVal tmpPageNum As Integer, ByRef sMamezuSize As SizeF, ByVal tmpFlagPaperSize As Integer)

        Dim dummySize As SizeF

        GetAlbumCommentSize(tmpPageNum, dummySize, tmpFlagPaperSize, True)

		Dim tmpRate, tmpMamezuWidth, tmpMamezuHeight As Single
        Dim tmpCommentWidth, tmpCommentHeight, tmpMamezuBT As Single

		tmpRate = 4 / 3
		tmpCommentWidth = dummySize.Width
		tmpCommentHeight = dummySize.Height
		tmpMamezuBT = cAlbumMamezuArray.MamezuBT

        ' Each type fixes one side of the 4:3 picture from the comment box, less a MamezuBT margin
        ' at both ends, and derives the other side. Example for Type1 with a comment 100 wide and
        ' MamezuBT 5: width is 100 - 10 = 90 and height is 90 * 3 / 4 = 67.5. Type2 and Type3
        ' start from half the comment height or width, and Type4 from the full height.
        Select Case GetMamezuType(tmpPageNum, tmpFlagPaperSize)
			Case cAlbumMamezuArray.MamezuType.MM_Type1
                tmpMamezuWidth = tmpCommentWidth - (2 * tmpMamezuBT)
                tmpMamezuHeight = tmpMamezuWidth * 3 / 4

			Case cAlbumMamezuArray.MamezuType.MM_Type2
                tmpMamezuHeight = (tmpCommentHeight / 2) - (2 * tmpMamezuBT)
                tmpMamezuWidth = tmpMamezuHeight * 4 / 3

			Case cAlbumMamezuArray.MamezuType.MM_Type3
                tmpMamezuWidth = (tmpCommentWidth / 2) - (2 * tmpMamezuBT)
                tmpMamezuHeight = tmpMamezuWidth * 3 / 4

			Case cAlbumMamezuArray.MamezuType.MM_Type4
                tmpMamezuHeight = tmpCommentHeight - (2 * tmpMamezuBT)
                tmpMamezuWidth = tmpMamezuHeight * 4 / 3
		End Select

		' If GetMamezuType returned MM_TypeNone, no case matches, and the size written back is 0
		' by 0 because the locals start at zero.
		sMamezuSize.Width = tmpMamezuWidth
		sMamezuSize.Height = tmpMamezuHeight

	End Sub

	''' <summary>
	''' Sizes and positions Mamezu controls NStart to NEnd inside the comment controls with the same
	''' indexes, and sets each one's visibility from MamezuShowArray. Control j maps to global slot
	''' StartNum + j, where StartNum is the running item total of earlier pages, taken from
	''' cPageAttribute.GetTotalKosu, plus one.
	''' </summary>
	Public Sub SetMamezuPos(ByVal NStart As Integer, ByVal NEnd As Integer, ByVal tmpPageNum As Integer, ByVal tmpPageScale As Single, ByVal PageWhere As Integer, ByVal blnFromLayoutChange As Boolean)
        ' With On Error Resume Next, any failing statement, such as one touching a missing control
        ' or array slot, is skipped and the remaining steps still run.
        On Error Resume Next

        ' Page 0 has nothing to place, so the method returns at once.
        If tmpPageNum = 0 Then
            Exit Sub

        End If

        Dim tmpRate, tmpMamezuWidth, tmpMamezuHeight As Single
        Dim tmpCommentWidth, tmpCommentHeight, tmpMamezuBT As Single
        Dim tmpMamezuAlign As cAlbumMamezuArray.MamezuAlignH
        Dim j, StartNum As Integer

        Dim tmpMamezuTop As Single
        Dim tmpMamezuLeft As Single
        Dim TotalKosu As Integer = cPageAttribute.GetTotalKosu(cPublicVar.m_TotalpageNum)

        ' PageWhere 0 counts items up to the page before tmpPageNum, and PageWhere 1 up to two
        ' pages before it. Example: if GetTotalKosu(tmpPageNum - 1) returns 12, StartNum is 13 and
        ' control 0 maps to slot 13. Any other PageWhere leaves StartNum at 0.
        If PageWhere = 0 Then
            StartNum = cPageAttribute.GetTotalKosu(tmpPageNum - 1) + 1
        ElseIf PageWhere = 1 Then
            StartNum = cPageAttribute.GetTotalKosu(tmpPageNum - 2) + 1
        End If

        tmpRate = 4 / 3
        ' Every control in the range takes its size from the comment box at NStart, so the range
        ' is expected to share one comment size.
        tmpCommentWidth = frmAlbum.ExComment(NStart).Width
        tmpCommentHeight = frmAlbum.ExComment(NStart).Height
        ' The margin is scaled by tmpPageScale because these controls are placed in on-screen
        ' coordinates, unlike the unscaled result of GetMamezuRealSize.
        tmpMamezuBT = cAlbumMamezuArray.MamezuBT * tmpPageScale

        tmpMamezuAlign = cPageAttribute.GetMamezuAlignH(tmpPageNum)

        ' The type here comes from the global paper-size flag m_FlagPaperSize rather than from a
        ' parameter.
        Select Case GetMamezuType(tmpPageNum, cPublicVar.m_FlagPaperSize)
            Case cAlbumMamezuArray.MamezuType.MM_Type1
                tmpMamezuWidth = tmpCommentWidth - (2 * tmpMamezuBT)
                tmpMamezuHeight = tmpMamezuWidth * 3 / 4

                For j = NStart To NEnd
                    ' The three arrays are grown together, keeping their contents, so that slot
                    ' StartNum + j exists in each before it is read or written.
                    If StartNum + j > GetUbound(cAlbumMamezuArray.MamezuShowArray, 0) Then
                        ReDim Preserve cAlbumMamezuArray.MamezuShowArray(StartNum + j)
                        ReDim Preserve cAlbumMamezuArray.MamezuPicArray(StartNum + j)
                        ReDim Preserve cAlbumMamezuArray.MamezuSizeArray(StartNum + j)
                    End If
                    With frmAlbum.ExMamezu(j)
                        ' Slots past the last item of the whole album are hidden, whatever
                        ' MamezuShowArray holds.
                        If StartNum + j <= TotalKosu Then
                            .Visible = cAlbumMamezuArray.MamezuShowArray(StartNum + j)
                        Else
                            .Visible = False
                        End If

                        ' Type1 centres the picture across the comment and sets its bottom
                        ' MamezuBT above the comment's bottom. Example: a comment at Top 200 with
                        ' Height 150, a 67.5-high picture and margin 5 give a top of 200 + 150 -
                        ' 67.5 - 5 = 277.5. SetBounds takes integers, so the Single values are
                        ' rounded to whole pixels on conversion.
                        .SetBounds(frmAlbum.ExComment(j).Left + (frmAlbum.ExComment(j).Width - tmpMamezuWidth) / 2, frmAlbum.ExComment(j).Top + (frmAlbum.ExComment(j).Height - tmpMamezuHeight - tmpMamezuBT), tmpMamezuWidth, tmpMamezuHeight)
                        .AllowDrop = True
                        ' BringToFront keeps the picture above the comment box it overlaps;
                        ' AllowDrop lets it accept drag-and-drop.
                        .BringToFront()
                        .Refresh()
                    End With
                Next j

            Case cAlbumMamezuArray.MamezuType.MM_Type2
                tmpMamezuHeight = (tmpCommentHeight / 2) - (2 * tmpMamezuBT)
                tmpMamezuWidth = tmpMamezuHeight * 4 / 3

                For j = NStart To NEnd
                    If StartNum + j > GetUbound(cAlbumMamezuArray.MamezuShowArray, 0) Then
                        ReDim Preserve cAlbumMamezuArray.MamezuShowArray(StartNum + j)
                        ReDim Preserve cAlbumMamezuArray.MamezuPicArray(StartNum + j)
                        ReDim Preserve cAlbumMamezuArray.MamezuSizeArray(StartNum + j)
                    End If
                    With frmAlbum.ExMamezu(j)
                        If StartNum + j <= TotalKosu Then
                            .Visible = cAlbumMamezuArray.MamezuShowArray(StartNum + j)
                        Else
                            .Visible = False
                        End If
                        ' Horizontal placement follows the page's MamezuAlignH setting from
                        ' cPageAttribute.
                        Select Case tmpMamezuAlign
                            Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuLeft
                                tmpMamezuLeft = frmAlbum.ExComment(j).Left + tmpMamezuBT
                            Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuRight
                                ' Right alignment keeps a MamezuBT margin only when more than one
                                ' pixel of width is spare; otherwise the picture is centred, so it
                                ' does not spill past the comment's left edge.
                                If frmAlbum.ExComment(j).Width - tmpMamezuWidth > 1 Then
                                    tmpMamezuLeft = frmAlbum.ExComment(j).Left + (frmAlbum.ExComment(j).Width - tmpMamezuWidth) - tmpMamezuBT
                                Else
                                    tmpMamezuLeft = frmAlbum.ExComment(j).Left + (frmAlbum.ExComment(j).Width - tmpMamezuWidth) / 2
                                End If
                            Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuCenter
                                tmpMamezuLeft = frmAlbum.ExComment(j).Left + (frmAlbum.ExComment(j).Width - tmpMamezuWidth) / 2
                        End Select
                        ' The top is placed MamezuBT above the comment's vertical middle. Because
                        ' the height is half the comment height less two margins, the bottom lands
                        ' three margins above the comment's bottom. For Height 150 and margin 5, a
                        ' 65-high picture starts at Top + 70 and ends at Top + 135.
                        tmpMamezuTop = frmAlbum.ExComment(j).Top + frmAlbum.ExComment(j).Height / 2 - tmpMamezuBT
                        .SetBounds(tmpMamezuLeft, tmpMamezuTop, tmpMamezuWidth, tmpMamezuHeight)
                        .AllowDrop = True
                        .BringToFront()
                        .Refresh()
                    End With
                Next

            Case cAlbumMamezuArray.MamezuType.MM_Type3
                tmpMamezuWidth = (tmpCommentWidth / 2) - (2 * tmpMamezuBT)
                tmpMamezuHeight = tmpMamezuWidth * 3 / 4

                For j = NStart To NEnd
                    If StartNum + j > GetUbound(cAlbumMamezuArray.MamezuShowArray, 0) Then
                        ReDim Preserve cAlbumMamezuArray.MamezuShowArray(StartNum + j)
                        ReDim Preserve cAlbumMamezuArray.MamezuPicArray(StartNum + j)
                        ReDim Preserve cAlbumMamezuArray.MamezuSizeArray(StartNum + j)
                    End If
                    With frmAlbum.ExMamezu(j)
                        If StartNum + j <= TotalKosu Then
                            .Visible = cAlbumMamezuArray.MamezuShowArray(StartNum + j)
                        Else
                            .Visible = False
                        End If
                        Select Case tmpMamezuAlign
                            Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuLeft
                                tmpMamezuLeft = frmAlbum.ExComment(j).Left + tmpMamezuBT
                            Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuRight
                                tmpMamezuLeft = frmAlbum.ExComment(j).Left + (frmAlbum.ExComment(j).Width - tmpMamezuWidth) - tmpMamezuBT
                            Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuCenter
                                tmpMamezuLeft = frmAlbum.ExComment(j).Left + (frmAlbum.ExComment(j).Width - tmpMamezuWidth) / 2
                        End Select
                        ' Type3 puts the picture at the bottom with a MamezuBT margin when more
                        ' than one pixel of height is spare, and centres it vertically otherwise.
                        If frmAlbum.ExComment(j).Height - tmpMamezuHeight > 1 Then
                            tmpMamezuTop = frmAlbum.ExComment(j).Top + (frmAlbum.ExComment(j).Height - tmpMamezuHeight) - tmpMamezuBT
                        Else
                            tmpMamezuTop = frmAlbum.ExComment(j).Top + (frmAlbum.ExComment(j).Height - tmpMamezuHeight) / 2
                        End If
                        .SetBounds(tmpMamezuLeft, tmpMamezuTop, tmpMamezuWidth, tmpMamezuHeight)
                        .AllowDrop = True
                        .BringToFront()
                        .Refresh()
                    End With
                Next

            Case cAlbumMamezuArray.MamezuType.MM_Type4
                tmpMamezuHeight = tmpCommentHeight - (2 * tmpMamezuBT)
                tmpMamezuWidth = tmpMamezuHeight * 4 / 3

                For j = NStart To NEnd
                    If StartNum + j > GetUbound(cAlbumMamezuArray.MamezuShowArray, 0) Then
                        ReDim Preserve cAlbumMamezuArray.MamezuShowArray(StartNum + j)
                        ReDim Preserve cAlbumMamezuArray.MamezuPicArray(StartNum + j)
                        ReDim Preserve cAlbumMamezuArray.MamezuSizeArray(StartNum + j)
                    End If
                    With frmAlbum.ExMamezu(j)
                        If StartNum + j <= TotalKosu Then
                            .Visible = cAlbumMamezuArray.MamezuShowArray(StartNum + j)
                        Else
                            .Visible = False
                        End If
                        Select Case tmpMamezuAlign
                            Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuLeft
                                tmpMamezuLeft = frmAlbum.ExComment(j).Left + tmpMamezuBT
                            Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuRight
                                tmpMamezuLeft = frmAlbum.ExComment(j).Left + (frmAlbum.ExComment(j).Width - tmpMamezuWidth) - tmpMamezuBT
                            Case cAlbumMamezuArray.MamezuAlignH.MM_MamezuCenter
                                tmpMamezuLeft = frmAlbum.ExComment(j).Left + (frmAlbum.ExComment(j).Width - tmpMamezuWidth) / 2
                        End Select
                        ' Type4 fills the comment height less a margin at each end, so centring
                        ' vertically leaves exactly MamezuBT above and below.
                        tmpMamezuTop = frmAlbum.ExComment(j).Top + (frmAlbum.ExComment(j).Height - tmpMamezuHeight) / 2
                        .SetBounds(tmpMamezuLeft, tmpMamezuTop, tmpMamezuWidth, tmpMamezuHeight)
                        .AllowDrop = True
                        .BringToFront()
                        .Refresh()
                    End With
                Next j
        End Select

	End Sub

	''' <summary>
	''' Chooses the Mamezu type from the width-to-height ratio r of the page's comment box. An r
	''' below 2/3 gives Type1, 2/3 up to 1 gives Type2, 1 up to 8/3 gives Type3, and 8/3 or more
	''' gives Type4. Example: a 120 by 60 comment has r = 2 and yields Type3. An exception,
	''' including one from GetAlbumCommentSize, yields MM_TypeNone.
	''' </summary>
	Public Function GetMamezuType(ByVal tmpPageNum As Integer, ByVal tmpFlagPaperSize As Integer) As cAlbumMamezuArray.MamezuType

        Try
            Dim tmpRate As Single
            Dim tmpCommentWidth, tmpCommentHeight As Single
            Dim tmpTempSizeF As SizeF

            GetAlbumCommentSize(tmpPageNum, tmpTempSizeF, tmpFlagPaperSize, True)

            tmpRate = 4 / 3
            tmpCommentWidth = tmpTempSizeF.Width
            tmpCommentHeight = tmpTempSizeF.Height

            ' The bands meet without gaps, so every finite ratio matches exactly one branch.
            ' Single division does not throw: a zero height with nonzero width gives infinity and
            ' so Type4. A 0 by 0 box gives NaN, which fails every test, so the function returns
            ' the enum's zero value.
            If (tmpCommentWidth / tmpCommentHeight) < (tmpRate / 2) Then
                GetMamezuType = cAlbumMamezuArray.MamezuType.MM_Type1
            ElseIf (tmpCommentWidth / tmpCommentHeight) >= (tmpRate / 2) And (tmpCommentWidth / tmpCommentHeight) < 1 Then
                GetMamezuType = cAlbumMamezuArray.MamezuType.MM_Type2
            ElseIf (tmpCommentWidth / tmpCommentHeight) >= 1 And (tmpCommentWidth / tmpCommentHeight) < (tmpRate * 2) Then
                GetMamezuType = cAlbumMamezuArray.MamezuType.MM_Type3
            ElseIf (tmpCommentWidth / tmpCommentHeight) >= (tmpRate * 2) Then
                GetMamezuType = cAlbumMamezuArray.MamezuType.MM_Type4
            End If
        Catch ex As Exception
            GetMamezuType = cAlbumMamezuArray.MamezuType.MM_TypeNone
        End Try

	End Function
End Module
