' Sizes and places the two page panels of frmAlbum for a double-page spread and reports the scroll
' extents the layout needs. Each layout function is called once per panel. With FlagPage 0 it
' derives page 0's size from the space available and centres it or pins it to a margin. With any
' other FlagPage it copies or swaps page 0's dimensions and places the second panel beside or
' below it, so page 0 must be laid out first. Only a FlagPage 0 call fills the returned
' emScrollValue; other calls return both fields as zero.
Imports System.Runtime.InteropServices

Partial Module cAlbumLayout

    ''' <summary>
    ''' Mirrors the Win32 rich edit PARAFORMAT2 layout field for field, so members must keep this
    ''' order and these sizes for marshaling, and cbSize is expected to hold the marshaled size of
    ''' the whole structure.
    ''' </summary>
    Public Structure PARAFORMAT2
        Dim cbSize As Integer
        Dim dwMask As Integer  '32bit
        Dim wNumbering As Short
        Dim wReserved As Short
        Dim dxStartIndent As Integer
        Dim dxRightIndent As Integer
        Dim dxOffset As Integer
        Dim wAlignment As Short
        Dim cTabCount As Short
        <VBFixedArray(32)> <MarshalAs(UnmanagedType.ByValArray, sizeconst:=32)> Dim rgxTabs() As Integer  'sizeconst should be set at 32 to avoid stack error.  This is not related to the 32bit above.
        Dim dySpaceBefore As Integer
        Dim dySpaceAfter As Integer
        Dim dyLineSpacing As Integer

        Dim sStyle As Short
        Dim bLineSpacingRule As Byte
        Dim bOutlineLevel As Byte
        Dim wShadingWeight As Short
        Dim wShadingStyle As Short
        Dim wNumberingStart As Short
        Dim wNumberingStyle As Short
        Dim wNumberingTab As Short
        Dim wBorderSpace As Short
        Dim wBorderWidth As Short
        Dim wBorders As Short

        'Initialize
        Public Sub Initialize()
            ' ReDim with upper bound 31 gives 32 elements, matching SizeConst. A structure cannot
            ' size an array where it is declared, so rgxTabs stays Nothing until this runs and it
            ' must be called before the array is filled.
            ReDim rgxTabs(31)
        End Sub


    End Structure

    ''' <summary>
    ''' Holds the horizontal and vertical scroll extents of the whole two-page arrangement: its
    ''' right and bottom edges plus the stripe and ScrollBT allowances each case adds.
    ''' </summary>
    Private Structure emScrollValue
        Dim HScrollValue As Single
        Dim VScrollvalue As Single
    End Structure

    '縦横それぞれ１つの場合
    Private Function PageTakasaKijunForYokoDoublePage(ByVal FlagTYLeft As Integer, ByVal FlagTYRight As Integer, ByVal FlagPage As Integer, ByVal VirtualScaleH As Single, ByVal Tatehaba As Single, ByVal Yokohaba As Single, ByVal ScaleW As Single, ByVal ScaleH As Single) As emScrollValue

        ' Lays out the panel selected by FlagPage for one of four FlagTYLeft/FlagTYRight pairs,
        ' sizing page 0 from VirtualScaleH and keeping the Yokohaba:Tatehaba aspect for it.
        Dim Haba As Single
        Dim StripeWidth As Single
        Dim RetScrollValue As emScrollValue

        ' Gap between the panels; the 0,0 case keeps PageMarginV, and each other case overrides it
        ' with 2.5 times PageMarginV.
        Haba = PageMarginV

        StripeWidth = PageStripeWidth

        With frmAlbum.PagePanel(FlagPage)

            ' A flag pair outside the four handled here leaves the panel untouched and returns
            ' zero extents.
            If FlagTYLeft = 0 And FlagTYRight = 0 Then      '縦＋縦

                If FlagPage = 0 Then
                    .Top = CInt(PagePanelTopFactor * PageMarginV)
                    ' For example, a top offset of 40, ScrollBT 20 and VirtualScaleH 1000 give
                    ' Height 940. Tatehaba 297 and Yokohaba 210 then give Width CInt(664.65) =
                    ' 665.
                    .Height = CInt(VirtualScaleH - PagePanelTopFactor * PageMarginV - ScrollBT)
                    .Width = CInt(.Height * Yokohaba / Tatehaba)

                    ' Centres the side-by-side pair only when both widths, the gap, both side
                    ' margins and one stripe fit; otherwise it pins to the left margin and
                    ' scrolling covers the rest.
                    If ScaleW > .Width * 2 + PageMarginH * 2 + Haba + StripeWidth Then
                        .Left = CInt((ScaleW - .Width * 2 - Haba) / 2)
                    Else
                        .Left = CInt(PageMarginH)
                    End If

                    RetScrollValue.HScrollValue = .Left + Haba + .Width * 2 + StripeWidth * 2    '一応 変形した場合右端になるように最左辺位置から左ずれ量を残している
                    RetScrollValue.VScrollvalue = .Top + .Height + ScrollBT
                Else
                    ' Page 1 takes page 0's size and top and sits to its right after the gap.
                    .Width = frmAlbum.PagePanel(0).Width
                    .Height = frmAlbum.PagePanel(0).Height
                    .Top = CInt(PagePanelTopFactor * PageMarginV)
                    .Left = CInt(frmAlbum.PagePanel(0).Left + Haba + .Width)

                End If

            ElseIf FlagTYLeft = 0 And FlagTYRight = 1 Then  '縦＋横

                Haba = 2.5 * PageMarginV

                If FlagPage = 0 Then

                    .Top = CInt(PagePanelTopFactor * PageMarginV)
                    ' Splits the height in the ratio Tatehaba:(Tatehaba+Yokohaba) because page 1
                    ' is page 0 turned, with a height equal to page 0's width
                    ' (Height*Yokohaba/Tatehaba). The two heights then sum to the space left after
                    ' margins, Haba and ScrollBT.
                    .Height = CInt((VirtualScaleH - PagePanelTopFactor * PageMarginV * 2 - Haba - ScrollBT) * Tatehaba / (Tatehaba + Yokohaba))
                    .Width = CInt(.Height * Yokohaba / Tatehaba)
                    ' Page 0's Height equals page 1's width, so the fit test and HScrollValue use
                    ' it rather than page 0's own width.
                    If ScaleW > .Height + PageMarginH * 2 Then
                        .Left = CInt((ScaleW - .Width) / 2)
                        RetScrollValue.HScrollValue = (ScaleW + .Height) / 2
                    Else
                        .Left = CInt(PageMarginH + (.Height - .Width) / 2)
                        RetScrollValue.HScrollValue = PageMarginH + .Height
                    End If
                    RetScrollValue.VScrollvalue = .Top + Haba + .Width + .Height
                Else
                    ' Swaps page 0's sizes and places the panel below page 0 after the gap.
                    ' Offsetting Left by half the width difference gives both panels one
                    ' horizontal centre: page 0 Left 100, Width 400, Height 560 gives page 1 Left
                    ' 100 + (400-560)/2 = 20.
                    .Width = frmAlbum.PagePanel(0).Height
                    .Height = frmAlbum.PagePanel(0).Width
                    .Top = CInt(PagePanelTopFactor * PageMarginV + Haba + .Width)
                    .Left = CInt(frmAlbum.PagePanel(0).Left + (.Height - .Width) / 2)
                End If

            ElseIf FlagTYLeft = 1 And FlagTYRight = 0 Then  '横＋縦

                Haba = 2.5 * PageMarginV

                If FlagPage = 0 Then

                    .Top = CInt(PagePanelTopFactor * PageMarginV)
                    .Height = CInt((VirtualScaleH - PagePanelTopFactor * PageMarginV * 2 - Haba - ScrollBT) * Tatehaba / (Tatehaba + Yokohaba))

                    .Width = CInt(.Height * Yokohaba / Tatehaba)

                    ' Unlike the 0,1 case, centring and HScrollValue here use page 0's own Width.
                    If ScaleW > .Width + PageMarginH * 2 Then
                        .Left = CInt((ScaleW - .Width) / 2)
                    Else
                        .Left = CInt(PageMarginH)
                    End If
                    RetScrollValue.HScrollValue = .Left + .Width
                    RetScrollValue.VScrollvalue = .Top + Haba + .Width + .Height
                Else    '-＋横
                    .Width = frmAlbum.PagePanel(0).Height
                    .Height = frmAlbum.PagePanel(0).Width
                    .Top = CInt(PagePanelTopFactor * PageMarginV + Haba + .Width)
                    .Left = CInt(frmAlbum.PagePanel(0).Left + (.Height - .Width) / 2)
                End If

            ElseIf FlagTYLeft = 1 And FlagTYRight = 1 Then  '横＋横

                Haba = 2.5 * PageMarginV

                If FlagPage = 0 Then

                    .Top = CInt(PagePanelTopFactor * PageMarginV)
                    ' Both panels share one size and are stacked, so the height is half the space
                    ' left after both margin factors, ScrollBT, the gap and one stripe.
                    .Height = CInt((VirtualScaleH - (PagePanelTopFactor + PagePanelBottomFactor) * PageMarginV - ScrollBT - Haba - StripeWidth) / 2)

                    .Width = CInt(.Height * Yokohaba / Tatehaba)

                    If ScaleW > .Width + PageMarginH * 2 Then
                        .Left = CInt((ScaleW - .Width) / 2)
                    Else
                        .Left = CInt(PageMarginH)
                    End If
                    RetScrollValue.HScrollValue = .Left + .Width
                    RetScrollValue.VScrollvalue = .Top + Haba + .Height + ScrollBT + StripeWidth
                Else    'ー＋横
                    .Width = frmAlbum.PagePanel(0).Width
                    .Height = frmAlbum.PagePanel(0).Height
                    ' Directly below page 0 after the gap, with the same size and Left.
                    .Top = CInt(PagePanelTopFactor * PageMarginV + Haba + .Height)
                    .Left = frmAlbum.PagePanel(0).Left
                End If
            End If
        End With

        ' The fields stay zero unless this call laid out page 0 under one of the four flag pairs.
        Return RetScrollValue
    End Function

    ''' <summary>
    ''' Follows the same call order and return rules as the function above, with three differences.
    ''' The gap is always 2.5 times PageMarginV, flags 0,0 stack the pages vertically instead of
    ''' side by side, and flags 1,1 size from the available width instead of the height.
    ''' </summary>
    Private Function PageSpecialCaseForDoublePage(ByVal FlagTYLeft As Integer, ByVal FlagTYRight As Integer, ByVal FlagPage As Integer, ByVal VirtualScaleW As Single, ByVal VirtualScaleH As Single, ByVal Tatehaba As Single, ByVal Yokohaba As Single, ByVal ScaleW As Single, ByVal ScaleH As Single) As emScrollValue

        Dim RetScrollValue As emScrollValue
        Dim Haba As Single
        Dim StripeWidth As Single
        Dim TmpHeight As Single

        ' For m_FlagPaperSize 4 with mUserTate below mUserYoko, the caller's flags are overridden
        ' so the width-driven 1,1 branch is taken whatever was passed.
        If m_FlagPaperSize = 4 Then
            If mUserTate < mUserYoko Then '変形横画像用
                FlagTYLeft = 1
                FlagTYRight = 1
            End If
        End If

        Haba = PageMarginV * 2.5

        StripeWidth = PageStripeWidth

        With frmAlbum.PagePanel(FlagPage)

            If FlagTYLeft = 0 And FlagTYRight = 0 Then      '縦＋縦

                If FlagPage = 0 Then

                    .Top = CInt(PagePanelTopFactor * PageMarginV)
                    ' Half the vertical space left after both margin factors, the gap and
                    ' ScrollBT, since the two same-sized panels are stacked.
                    .Height = CInt((VirtualScaleH - (PagePanelTopFactor + PagePanelBottomFactor) * PageMarginV - Haba - ScrollBT) / 2)
                    .Width = CInt(.Height * Yokohaba / Tatehaba)

                    If ScaleW > .Width + PageMarginH * 2 Then
                        .Left = CInt((ScaleW - .Width) / 2)
                    Else
                        .Left = CInt(PageMarginH)
                    End If
                    RetScrollValue.HScrollValue = .Left + .Width
                    ' Covers both stacked panels, the gap and ScrollBT below them.
                    RetScrollValue.VScrollvalue = .Top + .Height * 2 + Haba + ScrollBT
                Else
                    .Width = frmAlbum.PagePanel(0).Width
                    .Height = frmAlbum.PagePanel(0).Height
                    ' Below page 0 after the gap, with the same size and Left.
                    .Top = CInt(PagePanelTopFactor * PageMarginV + Haba + .Height)
                    .Left = frmAlbum.PagePanel(0).Left
                End If
            ElseIf FlagTYLeft = 0 And FlagTYRight = 1 Then  '縦＋横

                If FlagPage = 0 Then
                    .Top = CInt(PagePanelTopFactor * PageMarginV)
                    ' Same proportional split as in the function above, so page 0 plus the turned
                    ' page 1 fill the height exactly.
                    .Height = CInt((VirtualScaleH - (PagePanelTopFactor + PagePanelBottomFactor) * PageMarginV - Haba - ScrollBT) * Tatehaba / (Tatehaba + Yokohaba))
                    .Width = CInt(.Height * Yokohaba / Tatehaba)

                    If ScaleW > .Height + PageMarginH * 2 Then
                        .Left = CInt((ScaleW - .Width) / 2)
                        RetScrollValue.HScrollValue = (ScaleW + .Height) / 2
                    Else
                        .Left = CInt(PageMarginH + (.Height - .Width) / 2)
                        RetScrollValue.HScrollValue = PageMarginH + .Height
                    End If

                    RetScrollValue.VScrollvalue = .Top + Haba + .Width + .Height
                Else
                    .Width = frmAlbum.PagePanel(0).Height
                    .Height = frmAlbum.PagePanel(0).Width
                    .Top = CInt(PagePanelTopFactor * PageMarginV + Haba + .Width)
                    .Left = CInt(frmAlbum.PagePanel(0).Left + (.Height - .Width) / 2)
                End If
            ElseIf FlagTYLeft = 1 And FlagTYRight = 0 Then  '横＋縦

                If FlagPage = 0 Then

                    ' Kept unrounded so Width derives from the exact value and not from the
                    ' CInt-rounded Height.
                    TmpHeight = (VirtualScaleH - (PagePanelTopFactor + PagePanelBottomFactor) * PageMarginV - Haba - ScrollBT) * Tatehaba / (Tatehaba + Yokohaba)
                    .Top = CInt(PageMarginV * PagePanelTopFactor)
                    .Height = CInt(TmpHeight)
                    .Width = CInt(TmpHeight * Yokohaba / Tatehaba)

                    If ScaleW > TmpHeight * Tatehaba / Yokohaba + PageMarginH * 2 Then
                        .Left = CInt((ScaleW - .Width) / 2)
                    Else
                        .Left = CInt(PageMarginH)
                    End If

                    RetScrollValue.HScrollValue = .Left + .Width
                    RetScrollValue.VScrollvalue = .Top + Haba + .Width + .Height
                Else

                    .Width = frmAlbum.PagePanel(0).Height
                    .Height = frmAlbum.PagePanel(0).Width
                    .Top = CInt(PagePanelTopFactor * PageMarginV + Haba + .Width)
                    ' Centres the turned page 1 on page 0's horizontal centre, as in the 0,1 case.
                    .Left = CInt(frmAlbum.PagePanel(0).Left + (.Height - .Width) / 2)
                End If

            ElseIf FlagTYLeft = 1 And FlagTYRight = 1 Then  '横＋横 

                If FlagPage = 0 Then
                    .Left = CInt(PageMarginH)
                    ' Width fills VirtualScaleW minus both side margins and Height follows
                    ' Tatehaba:Yokohaba. For example, VirtualScaleW 800, PageMarginH 20, Tatehaba
                    ' 210 and Yokohaba 297 give Width 760 and Height CInt(537.37) = 537.
                    .Width = CInt(VirtualScaleW - PageMarginH * 2)
                    .Height = CInt(.Width * Tatehaba / Yokohaba)

                    ' Centres the stacked pair and the gap vertically when ScaleH exceeds the
                    ' space they need; otherwise it starts at the top margin.
                    If ScaleH > (PagePanelTopFactor + PagePanelBottomFactor) * PageMarginV + .Height * 2 + Haba + ScrollBT - StripeWidth Then
                        .Top = CInt((ScaleH - .Height * 2 - Haba) / 2)
                    Else
                        .Top = CInt(PagePanelTopFactor * PageMarginV)
                    End If

                    RetScrollValue.HScrollValue = .Left + .Width
                    RetScrollValue.VScrollvalue = .Top + Haba + .Height * 2 + ScrollBT + StripeWidth

                Else

                    .Width = frmAlbum.PagePanel(0).Width
                    .Height = frmAlbum.PagePanel(0).Height
                    ' Aligned at the left margin like page 0 and placed below it after the gap.
                    .Left = CInt(PageMarginH)
                    .Top = CInt(frmAlbum.PagePanel(0).Top + Haba + .Height)

                End If
            End If


        End With


        Return RetScrollValue
    End Function

    ''' <summary>
    ''' Groups an Integer count, four Boolean flags, and, for each of six sections, two style
    ''' Integers plus a color Integer.
    ''' </summary>
    Public Structure AlbumAngleInfo
        Dim tmpKosu As Integer
        Dim tmpFlagHeader As Boolean
        Dim tmpFlagComment As Boolean
        Dim tmpFlagTitle As Boolean
        Dim tmpFlagFooter As Boolean
        Dim tmpHeaderStyle1 As Integer
        Dim tmpHeaderStyle2 As Integer
        Dim tmpHeaderStyleColor As Integer
        Dim tmpPicStyle1 As Integer
        Dim tmpPicStyle2 As Integer
        Dim tmpPicStyleColor As Integer
        Dim tmpTitleStyle1 As Integer
        Dim tmpTitleStyle2 As Integer
        Dim tmpTitleStyleColor As Integer
        Dim tmpCommentStyle1 As Integer
        Dim tmpCommentStyle2 As Integer
        Dim tmpCommentStyleColor As Integer
        Dim tmpFooterStyle1 As Integer
        Dim tmpFooterStyle2 As Integer
        Dim tmpFooterStyleColor As Integer
        Dim tmpMamezuStyle1 As Integer
        Dim tmpMamezuStyle2 As Integer
        Dim tmpMamezuStyleColor As Integer
    End Structure

End Module
