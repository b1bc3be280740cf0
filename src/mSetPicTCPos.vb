' Decides the horizontal placement and column offsets for a pair of areas on a layout page, sized
' by PicW and TCW, using global layout flags from cPublicVar, cPageAttribute and cPrinterSetting.
' SetPicAndTCPos returns two start positions in PX1 and PX2, choosing which one starts at the left
' edge from the layout type, the alignment flag and, for alternating layouts, the page number.
' SetColPicColTC and its 袋とじ variant return column pairs, and every pair they assign is either (0,
' 0) or (2, -2). The procedures read shared state and write only their ByRef arguments.
Option Explicit On
Module mSetPicTCPos
    ''解説写真の配置位置を求める
    Public Sub SetPicAndTCPos(ByVal tmpPageNum As Integer, ByVal sL As Single, ByVal sLeft1 As Single, _
                                ByVal sPCH As Single, ByVal PicW As Single, ByVal TCW As Single, _
                                ByRef PX1 As Single, ByRef PX2 As Single)

        ' Two placements are possible. In the first, PX1 starts at sL + sLeft1 and PX2 follows
        ' after PicW plus the gap sPCH; in the second, PX2 starts there and PX1 follows after TCW
        ' plus sPCH. With sL 10, sLeft1 5, PicW 100, TCW 60 and sPCH 4, the first gives PX1 15 and
        ' PX2 119, the second PX2 15 and PX1 79.
        If cPublicVar.LayoutType = cPublicVar.LayoutPage.SinglePage Or cPublicVar.LayoutType = cPublicVar.LayoutPage.Single_DoublePage Then
            ' Single-page layouts use the first placement unless m_FlagCommentAlign is set.
            If cPublicVar.m_FlagCommentAlign = False Then
                PX1 = sL + sLeft1
                PX2 = PX1 + PicW + sPCH
            Else
                PX2 = sL + sLeft1
                PX1 = PX2 + TCW + sPCH
            End If
        Else
            If cPublicVar.m_FlagTCAlternated = True Then
                ' On alternating layouts, an even page whose GetFlagTY is 0 inverts the choice and
                ' takes the second placement when the alignment flag is off; even pages with a
                ' nonzero flag and all odd pages behave like single pages.
                If tmpPageNum Mod 2 = 0 Then
                    If cPageAttribute.GetFlagTY(tmpPageNum) = 0 Then
                        If cPublicVar.m_FlagCommentAlign = False Then
                            PX2 = sL + sLeft1
                            PX1 = PX2 + TCW + sPCH
                        Else
                            PX1 = sL + sLeft1
                            PX2 = PX1 + PicW + sPCH
                        End If
                    Else
                        If cPublicVar.m_FlagCommentAlign = False Then
                            PX1 = sL + sLeft1
                            PX2 = PX1 + PicW + sPCH
                        Else
                            PX2 = sL + sLeft1
                            PX1 = PX2 + TCW + sPCH
                        End If
                    End If
                Else
                    If cPublicVar.m_FlagCommentAlign = False Then
                        PX1 = sL + sLeft1
                        PX2 = PX1 + PicW + sPCH
                    Else
                        PX2 = sL + sLeft1
                        PX1 = PX2 + TCW + sPCH
                    End If
                End If
            Else
                ' Without alternation, every page follows the same rule as the single-page case.
                If cPublicVar.m_FlagCommentAlign = False Then
                    PX1 = sL + sLeft1
                    PX2 = PX1 + PicW + sPCH
                Else
                    PX2 = sL + sLeft1
                    PX1 = PX2 + TCW + sPCH
                End If
            End If
        End If
    End Sub
    ''フレームの解説写真と解説文カラムを返す
    Public Sub SetColPicColTC(ByVal PageNum As Integer, ByVal nNo As Integer, ByRef ColPic As Integer, ByRef ColTC As Integer)
        Dim bFlagTC As Boolean
        ' LayStyle is one-based; only styles 1 and 2 set bFlagTC, with style 1 counting a title or
        ' a comment and style 2 only a comment.
        Dim LayStyle As Integer = cPublicVar.tmPageInfo(PageNum).tmLayoutStyle + 1
        Dim tmpFlagTitle As Boolean = cPageAttribute.GetFlagTitle(PageNum)
        Dim tmpFlagComment As Boolean = cPageAttribute.GetFlagComment(PageNum)
        Dim PagePortrait As Integer = cPageAttribute.GetPagePortrait(PageNum)
        If LayStyle = 1 Then
            If tmpFlagTitle = True Or tmpFlagComment = True Then bFlagTC = True Else bFlagTC = False
        ElseIf LayStyle = 2 Then
            If tmpFlagComment = True Then bFlagTC = True Else bFlagTC = False
        End If
        ' For other styles this block assigns nothing, so ColPic and ColTC keep whatever the
        ' caller passed unless the page-roll block below sets them.
        If LayStyle = 1 Or LayStyle = 2 Then
            If cPublicVar.m_FlagCommentAlign = False Then
                ColPic = 0
                ColTC = 0
            Else
                If bFlagTC = True Then
                    ColPic = 2
                    ColTC = -2
                Else
                    ColPic = 0
                    ColTC = 0
                End If
            End If
        End If

        ' With page roll on, the result above is overwritten, except when alternation is on and
        ' PagePortrait is nonzero, where it is kept.
        If cPrinterSetting.m_FlagPageRoll = True Then
            If cPublicVar.m_FlagTCAlternated = True Then
                If PagePortrait = 0 Then
                    ' Odd frame numbers get (2, -2) only when alignment is on, and even ones only
                    ' when it is off; both also need a title or comment, tested directly rather
                    ' than through bFlagTC, so LayStyle does not matter here.
                    If nNo Mod 2 = 1 Then
                        If cPublicVar.m_FlagCommentAlign = False Then
                            ColPic = 0
                            ColTC = 0
                        Else
                            If tmpFlagTitle = True Or tmpFlagComment = True Then
                                ColPic = 2
                                ColTC = -2
                            Else
                                ColPic = 0
                                ColTC = 0
                            End If
                        End If
                    Else
                        If cPublicVar.m_FlagCommentAlign = False Then
                            If tmpFlagTitle = True Or tmpFlagComment = True Then
                                ColPic = 2
                                ColTC = -2
                            Else
                                ColPic = 0
                                ColTC = 0
                            End If
                        Else
                            ColPic = 0
                            ColTC = 0
                        End If
                    End If
                End If
            Else
                ' Without alternation, the same rule as the first block is applied again.
                If cPublicVar.m_FlagCommentAlign = False Then
                    ColPic = 0
                    ColTC = 0
                Else
                    If bFlagTC = True Then
                        ColPic = 2
                        ColTC = -2
                    Else
                        ColPic = 0
                        ColTC = 0
                    End If
                End If
            End If
        End If
    End Sub
    ''袋とじの場合の解説写真と解説文カラムを返す
    Public Sub SetColPicColTCFor袋とじ(ByVal PageNum As Integer, ByRef ColPic() As Integer, ByRef ColTC() As Integer)
        ' ColPic and ColTC must have indexes 0 and 1; every path assigns both slots of both
        ' arrays.
        Dim bFlagTC As Boolean
        Dim LayStyle As Integer = cPublicVar.tmPageInfo(PageNum).tmLayoutStyle + 1
        Dim tmpFlagTitle As Boolean = cPageAttribute.GetFlagTitle(PageNum)
        Dim tmpFlagComment As Boolean = cPageAttribute.GetFlagComment(PageNum)
        Dim PagePortrait As Integer = cPageAttribute.GetPagePortrait(PageNum)
        If LayStyle = 1 Then
            If tmpFlagTitle = True Or tmpFlagComment = True Then bFlagTC = True Else bFlagTC = False
        ElseIf LayStyle = 2 Then
            If tmpFlagComment = True Then bFlagTC = True Else bFlagTC = False
        End If
        If LayStyle = 1 Or LayStyle = 2 Then
            ' With alternation and alignment off, only slot 1 on a page with PagePortrait 0 can
            ' get (2, -2). With alignment on, slot 0 gets it on such a page and both slots get it
            ' on other pages. In every case (2, -2) requires bFlagTC.
            If cPublicVar.m_FlagTCAlternated = True Then
                If cPublicVar.m_FlagCommentAlign = False Then
                    If PagePortrait = 0 Then
                        If bFlagTC = True Then
                            ColPic(1) = 2
                            ColTC(1) = -2
                        Else
                            ColPic(1) = 0
                            ColTC(1) = 0
                        End If
                        ColPic(0) = 0
                        ColTC(0) = 0
                    Else
                        ColPic(1) = 0
                        ColTC(1) = 0
                        ColPic(0) = 0
                        ColTC(0) = 0
                    End If
                Else
                    If PagePortrait = 0 Then
                        ColPic(1) = 0
                        ColTC(1) = 0
                        If bFlagTC = True Then
                            ColPic(0) = 2
                            ColTC(0) = -2
                        Else
                            ColPic(0) = 0
                            ColTC(0) = 0
                        End If
                    Else
                        If bFlagTC = True Then
                            ColPic(1) = 2
                            ColTC(1) = -2
                            ColPic(0) = 2
                            ColTC(0) = -2
                        Else
                            ColPic(1) = 0
                            ColTC(1) = 0
                            ColPic(0) = 0
                            ColTC(0) = 0
                        End If
                    End If
                End If
            Else
                ' Without alternation, both slots always match: all zero when alignment is off,
                ' and (2, -2) in both when alignment is on and bFlagTC holds, whatever
                ' PagePortrait is.
                If cPublicVar.m_FlagCommentAlign = False Then
                    If PagePortrait = 0 Then
                        ColPic(0) = 0
                        ColTC(0) = 0
                        ColPic(1) = ColPic(0)
                        ColTC(1) = ColTC(0)
                    Else
                        ColPic(1) = 0
                        ColTC(1) = 0
                        ColPic(0) = 0
                        ColTC(0) = 0
                    End If
                Else
                    If PagePortrait = 0 Then
                        If bFlagTC = True Then
                            ColPic(0) = 2
                            ColTC(0) = -2
                        Else
                            ColPic(0) = 0
                            ColTC(0) = 0
                        End If
                        ColPic(1) = ColPic(0)
                        ColTC(1) = ColTC(0)
                    Else
                        If bFlagTC = True Then
                            ColPic(1) = 2
                            ColTC(1) = -2
                            ColPic(0) = 2
                            ColTC(0) = -2
                        Else
                            ColPic(1) = 0
                            ColTC(1) = 0
                            ColPic(0) = 0
                            ColTC(0) = 0
                        End If
                    End If
                End If
            End If
        Else
            ' Layout styles other than 1 and 2 clear both slots.
            ColPic(1) = 0
            ColTC(1) = 0
            ColPic(0) = 0
            ColTC(0) = 0
        End If
    End Sub

End Module
