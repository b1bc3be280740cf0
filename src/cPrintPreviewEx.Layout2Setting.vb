' Lays out one report page as a spreadsheet grid in the preview form's XlsxReport control. It
' reads the page's attributes (rows and columns of pictures, title, comment, header and footer
' flags, pitches and gaps) and the paper's margins, then sizes the pictures as large as both paper
' height and width allow while keeping the page's width/height ratio. From that size it derives
' the gaps and the side and centre padding, then writes margins, column widths and row heights,
' and places header, footer, title, picture frame and comment cells. Results go back through ByRef
' arguments, shared variables such as emPicW, emPicH, ColFactor and the Preview* values, and
' SetExcelVar; the final placement loop depends on the exact column and row sequence built before
' it.
Option Strict Off
Option Explicit On
Imports CustomTabControl

Partial Module cPrintPreviewEx

    '第０項　PreviewHeader関連
    '１．共通設定
    '２．Start・Move、Open時イベント設定
    '　　ZoomPageIndex初期化

    '第１項　VBReport関係の設定
    '　　１－１　サイズ設定関連
    '　　１－１－１　サイド設定関連
    '　　１－１－２　ヘッダー設定関連
    '　　１－１－３　フッター設定関連
    '　　１－２　ファイルセーブ設定関連
    '　　１－３　印刷関連

    '第２項　CustomPreviewの関連項目
    '１．Layout2によるプレビューの配置関連
    '　（１）プレビューの配置に関連するエクセルシートの幅サイズ（縦軸方向）補正


    'Layout2予備
    '　刷り枚数を優先させ、エクセルシート（ワークシート１、ワークシート２）の高さ位置を揃えて保存するように配置する
    '　この方式では、計画枚数と刷り枚数は一致する（但し、排紙動作の都合上、刷り上がり状態での順に並びは逆になる）
    '　（文字幅は、Factor=1.963, 行幅は、Factor=0.326）

    Const emPicPasteStartRate As Single = 0.1

    ''' <summary>
    ''' CP selects the output kind, and MM_ExcelSave skips the ColFactor/RowFactor choice. nNo
    ''' parity picks mirrored margins when page roll is on. On return, IntWk0 is 1 when a left side
    ''' column exists and 0 otherwise, TCW is the comment width, CmH the picture height, TmH the
    ''' title height without its gap, and HFW the total content width.
    ''' </summary>
    Private Sub Layout2Setting(Index As Integer, CP As cPrinterSetting.vbReportOutPut, startNum As Integer, PageNum As Integer, nNo As Integer, ByRef IntWk0 As Integer, ByRef TCW As Single, ByRef CmH As Single, ByRef TmH As Single, ByRef HFW As Single, tmpTotalPageNum As Integer, PreSheetTotalPageNum As Integer)
        Dim FootV, HeadV, ColNo, RowNo, PicColOffset, TCColOffset As Integer
        Dim FootH, HeadH, PicHByPaperH, PicHByPaperW As Single
        Dim nx, EndCol, EndRow, RestRowH, ry, sx As Integer
        Dim CommentH, CommentMaxW, CommentMinW As Single
        Dim MarginD, MarginL As Integer
        Dim SideW, FootSpace, FootRowH, PCGapColW, ColGapColW, PicCommentGap, PicPitchH, PicPitchV, TitleGap As Single
        Dim MarginR As Integer
        Dim TitleH, CenterH As Single
        Dim MarginU, FlagTY, StartRow As Integer
        Dim FlagComment, FlagFooter As Boolean
        Dim FlagHeader As Boolean = cPageAttribute.GetFlagHeader(PageNum)
        Dim PaperIdx As Integer
        Dim FlagTitle As Boolean = cPageAttribute.GetFlagTitle(PageNum)
        FlagComment = cPageAttribute.GetFlagComment(PageNum)
        FlagFooter = cPageAttribute.GetFlagFooter(PageNum)
        Dim PCGapW, ColGap, RowGap As Single
        Dim LineNum As Integer
        Dim TateNum As Integer = cPageAttribute.GetTateNum(PageNum)
        Dim YokoNum As Integer = cPageAttribute.GetYokoNum(PageNum)
        HeadV = cPageAttribute.GetHPV(PageNum)
        FootV = cPageAttribute.GetFPV(PageNum)
        FlagTY = cPageAttribute.GetFlagTY(PageNum)
        TitleGap = cPageAttribute.GetPTV(PageNum)
        cAlbum1.GetAlbumPaperSizeEx(cPublicVar.m_FlagPaperSize, FlagTY, paperW, paperH, True)
        cPrintAttr.SetExcelSavePaperH(paperH, CP)
        mSetPicTCPos.SetColPicColTC(PageNum, nNo, PicColOffset, TCColOffset)
        ' HeadH includes the header gap HeadV, so subtracting HeadV later gives the header row by
        ' itself.
        If FlagHeader Then
            HeadH = cPageAttribute.GetHeadH(PageNum) + HeadV
        Else
            HeadH = 0
        End If
        Dim ColCount, RowCount, FootAdj As Integer
        ' With no footer, one unit is still reserved (FootAdj = 1), and it becomes the single
        ' closing row below the pictures.
        If FlagFooter Then
            FootH = cPageAttribute.GetFootH(PageNum) + FootV
            FootAdj = 0
        Else
            FootH = 0
            FootAdj = 1
        End If
        PicPitchH = cPageAttribute.GetPPH(PageNum)
        PicPitchV = cPageAttribute.GetPPV(PageNum)
        PaperIdx = cPublicVar.tmPageInfo(PageNum).tmFlagSelectedPaper
        MarginL = cPublicVar.Lmargin(PaperIdx)
        MarginR = cPublicVar.Rmargin(PaperIdx)
        MarginU = cPublicVar.Umargin(PaperIdx)
        MarginD = cPublicVar.Dmargin(PaperIdx)
        If FlagTitle Then
            TitleH = cPageAttribute.GetTitleH(PageNum) + TitleGap
            TmH = TitleH - TitleGap
        Else
            TitleH = 0
            TmH = 0
        End If
        CommentMaxW = cPageAttribute.GetCommentMaxW(PageNum)
        If FlagComment Then
            CommentH = cPageAttribute.GetCommentH(PageNum)
        Else
            CommentH = 0
        End If
        If Not FlagComment Then
            PicCommentGap = 0
            CommentMinW = 0
        Else
            PicCommentGap = cPageAttribute.GetPCH(PageNum)
            CommentMinW = cPageAttribute.GetCommentMinW(PageNum)
        End If
        ' Height-limited picture size: the paper height left after margins, header, footer,
        ' TateNum titles and TateNum-1 vertical pitches, shared by TateNum rows. Example: paperH
        ' 297, margins 10 and 10, no header, footer or title, TateNum 2, PicPitchV 5 gives (297 -
        ' 5 - 10 - 10 - 1) / 2 = 135.5.
        PicHByPaperH = (paperH - (TateNum - 1) * PicPitchV - TateNum * TitleH - MarginU - MarginD - HeadH - FootH - FootAdj) / TateNum
        Dim PicWByPaperH As Single = PicHByPaperH * cPageAttribute.GetnRatio(PageNum)
        TCW = CommentMinW
        ' The width-limited size reserves CommentMinW per column, so sizing by width never
        ' squeezes a comment below its minimum.
        Dim PicWByPaperW As Single = (paperW - MarginL - MarginR - YokoNum * (TCW + PicCommentGap) - (YokoNum - 1) * PicPitchH) / YokoNum
        PicHByPaperW = PicWByPaperW / cPageAttribute.GetnRatio(PageNum)
        ' The narrower candidate wins, so the picture fits both ways at the GetnRatio ratio.
        ' Example: ratio 1.5 turns height 135.5 into width 203.25; if the width-limited width is
        ' 180, that case wins and the height becomes 120.
        If PicWByPaperH <= PicWByPaperW Then
            emPicW = PicWByPaperH
            emPicH = PicHByPaperH
        Else
            emPicW = PicWByPaperW
            emPicH = PicHByPaperW
        End If
        ' Once the picture size is fixed, the comment column takes all the width still left over,
        ' so it grows beyond CommentMinW when pictures are height-limited.
        If CommentMinW = 0 Then
            TCW = 0
        Else
            TCW = (paperW - MarginL - MarginR - YokoNum * (emPicW + PicCommentGap) - (YokoNum - 1) * PicPitchH) / YokoNum
        End If
        Dim ColSpace, RowSpace As Single
        ' Leftover space between rows or columns is computed only when there are at least two;
        ' otherwise it stays 0, which avoids dividing by zero.
        If TateNum > 1 Then
            RowSpace = (paperH - TateNum * (emPicH + TitleH) - HeadH - FootH - FootAdj - MarginU - MarginD) / (TateNum - 1)
        End If
        If YokoNum > 1 Then
            ColSpace = (paperW - MarginL - MarginR - YokoNum * (emPicW + PicCommentGap + TCW)) / (YokoNum - 1)
        End If
        ' With one column and no comment, the picture is centred by equal side padding. If a
        ' comment would be wider than CommentMaxW, it is capped and the surplus is split to both
        ' sides. In every other case there is no side padding.
        If YokoNum = 1 Then
            If Not FlagComment Then
                SideW = (paperW - MarginL - MarginR - emPicW) / 2.0F
            ElseIf TCW > CommentMaxW Then
                SideW = (paperW - MarginL - MarginR - emPicW - CommentMaxW - PicCommentGap) / 2.0F
                TCW = CommentMaxW
            Else
                SideW = 0
            End If
        Else
            SideW = 0
        End If
        If TateNum = 1 Then
            CenterH = (paperH - TitleH - MarginU - MarginD - HeadH - FootH - FootAdj - emPicH) / 2.0F
        Else
            CenterH = 0
        End If
        If TateNum = 1 Then
            RowGap = 0
        Else
            ' With exactly two rows and a leftover gap more than twice the pitch, only half of it
            ' goes between the rows. The rest becomes CenterH above and below, so the pair stays
            ' centred instead of being pushed to the edges. A negative gap is clamped to 0.
            If TateNum = 2 And RowSpace > PicPitchV * 2.0F Then
                RowGap = RowSpace / 2.0F
                CenterH = (paperH - TateNum * (emPicH + TitleH) - RowGap * (TateNum - 1) - HeadH - FootH - FootAdj - MarginU - MarginD) / 2.0F
            Else
                RowGap = RowSpace
            End If
            If RowGap < 0 Then
                RowGap = 0
            End If
        End If
        If YokoNum = 1 Then
            ColGap = 0
        Else
            ' The same centring applies to two columns without comments, but here the side padding
            ' is recomputed from GetAlbumPaperWidth rather than paperW.
            If YokoNum = 2 And CommentMinW = 0 And ColSpace > PicPitchH * 2.0F Then
                ColGap = ColSpace / 2.0F
                SideW = (cPrintAttr.GetAlbumPaperWidth(cPublicVar.m_FlagPaperSize, FlagTY) - MarginL - MarginR - YokoNum * (emPicW + PicCommentGap + TCW) - ColGap * (YokoNum - 1)) / 2.0F
            Else
                ColGap = ColSpace
            End If
            If ColGap < 0 Then
                ColGap = 0
            End If
        End If
        ' The factors are chosen only for non-Excel-save output, from the comment gap, column
        ' count and gap size. For Excel save they keep their existing values.
        If CP <> cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            If FlagComment Then
                If PicCommentGap > 1 Then
                    ColFactor = 1.974F
                ElseIf YokoNum > 1 Then
                    If ColGap > 1 Then
                        ColFactor = 1.972F
                    Else
                        ColFactor = 1.965F
                    End If
                Else
                    ColFactor = 1.972F
                End If
            ElseIf YokoNum > 1 Then
                If ColGap > 1 Then
                    ColFactor = 1.974F
                Else
                    ColFactor = 1.972F
                End If
            Else
                ColFactor = 1.974F
            End If
            If RowGap > 1 Then
                RowFactor = 0.325F
            Else
                RowFactor = 0.324F
            End If
        End If
        Dim LineH As Single
        Dim VBR As AxXlsxReport.AxXlsxReport = cPrinterSetting.PrintPreviewForm.XlsxReport1
        SetVBReportPaperSize(cPublicVar.m_FlagPaperSize, FlagTY)
        ' With page roll, even nNo mirrors the margins: left and right swap when FlagTY is 0, and
        ' top and bottom swap otherwise. Odd pages, and every page without page roll, use the
        ' margins as configured.
        If cPrinterSetting.m_FlagPageRoll Then
            If FlagTY = 0 Then
                If nNo Mod 2 = 1 Then
                    tmL = MarginL
                    tmR = MarginR
                    tmU = MarginU
                    tmD = MarginD
                Else
                    tmL = MarginR
                    tmR = MarginL
                    tmU = MarginU
                    tmD = MarginD
                End If
            ElseIf nNo Mod 2 = 1 Then
                tmL = MarginL
                tmR = MarginR
                tmU = MarginU
                tmD = MarginD
            Else
                tmL = MarginL
                tmR = MarginR
                tmU = MarginD
                tmD = MarginU
            End If
        Else
            tmL = MarginL
            tmR = MarginR
            tmU = MarginU
            tmD = MarginD
        End If
        VBR.Page.Attr.Margin(tmL, tmR, tmU, tmD, CInt(cPublicVar.m_TBSpace), CInt(cPublicVar.m_TBSpace))
        VBR.Option.ScaleMode = XlsxReport.XLSX_SCALEMODE.xsmMillimeter
        ' The last argument is True only for even PageNum while page roll is on.
        If cPublicVar.m_FlagShowNumber Then
            If cPrinterSetting.m_FlagPageRoll Then
                If PageNum Mod 2 = 0 Then
                    cPrintAttr.VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, True)
                Else
                    cPrintAttr.VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
                End If
            Else
                cPrintAttr.VBReportPageNumShow(CP, startNum, PageNum, tmpTotalPageNum, PreSheetTotalPageNum, False)
            End If
        End If
        ' Column sequence: an optional side column, then for each picture column the picture, the
        ' gap and comment columns when comments are on, and a spacer before the next picture
        ' column. After the last picture come its gap and comment columns and the right side
        ' column. Picture and comment columns are shifted by PicColOffset and TCColOffset, while
        ' ColNo advances as if they were not.
        ColNo = 0
        ColCount = 0
        If SideW <> 0 Then
            VBR.Pos(ColNo, 0, ColNo, 0).ColWidth = cPrintAttr.retColWidth(SideW / ColPoint, CP)
            ColNo = ColNo + 1
            ColCount = ColCount + 1
        End If
        ' A comment gap under 3 gets no real width: its column is a nominal spacer (0.1 up to 1,
        ' else 0.2) and PCGapW stays 0 so HFW ignores it. From 3 upward the column takes the real
        ' gap converted by ColPoint.
        If PicCommentGap < 3 Then
            If PicCommentGap = 0 Then
                PCGapColW = 0
            ElseIf PicCommentGap <= 1 Then
                PCGapColW = emPicPasteStartRate
            Else
                PCGapColW = 0.2F
            End If
            PCGapW = 0
        Else
            PCGapColW = PicCommentGap / ColPoint
            PCGapW = PicCommentGap
        End If
        ' Column gaps under 3 likewise become a 0.2 spacer, and ColGap is zeroed so HFW treats
        ' them as absent.
        If ColGap < 3 Then
            ColGapColW = 0.2F
            ColGap = 0
        Else
            ColGapColW = ColGap / ColPoint
        End If
        ' Example: two columns, emPicW 120, TCW 40, PCGapW 0 and ColGap 10 give (120 + 40 + 0) * 2
        ' + 10 = 330.
        HFW = (emPicW + TCW + PCGapW) * YokoNum + ColGap * (YokoNum - 1)
        PreviewPicWidth = emPicW
        PreviewPicHeight = emPicH
        PreviewPicWidthPoint = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
        PreviewMamezuWidth = TCW
        PreviewMamezuWidthPoint = cPrintAttr.retColWidth(TCW / ColPoint, CP)
        For nx = 0 To YokoNum - 2
            VBR.Pos(ColNo + PicColOffset, 0, ColNo + PicColOffset, 0).ColWidth = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
            ColNo = ColNo + 1
            ColCount = ColCount + 1
            If FlagComment Then
                VBR.Pos(ColNo, 0, ColNo, 0).ColWidth = cPrintAttr.retColWidth(PCGapColW, CP)
                VBR.Pos(ColNo + TCColOffset + 1, 0, ColNo + TCColOffset + 1, 0).ColWidth = cPrintAttr.retColWidth(TCW / ColPoint, CP)
                ColNo = ColNo + 2
                ColCount = ColCount + 2
            End If
            VBR.Pos(ColNo, 0, ColNo, 0).ColWidth = cPrintAttr.retColWidth(ColGapColW, CP)
            ColNo = ColNo + 1
            ColCount = ColCount + 1
        Next
        VBR.Pos(ColNo + PicColOffset, 0, ColNo + PicColOffset, 0).ColWidth = cPrintAttr.retColWidth(emPicW / ColPoint, CP)
        ColCount = ColCount + 1
        EndCol = ColNo
        If FlagComment Then
            VBR.Pos(ColNo + 1, 0, ColNo + 1, 0).ColWidth = cPrintAttr.retColWidth(PCGapColW, CP)
            VBR.Pos(ColNo + TCColOffset + 2, 0, ColNo + TCColOffset + 2, 0).ColWidth = cPrintAttr.retColWidth(TCW / ColPoint, CP)
            ColCount = ColCount + 2
            EndCol = ColNo + 2
            If SideW <> 0 Then
                VBR.Pos(ColNo + 3, 0, ColNo + 3, 0).ColWidth = cPrintAttr.retColWidth(SideW / ColPoint, CP)
                ColCount = ColCount + 1
                EndCol = ColNo + 3
            End If
        ElseIf SideW <> 0 Then
            VBR.Pos(ColNo + 1, 0, ColNo + 1, 0).ColWidth = cPrintAttr.retColWidth(SideW / ColPoint, CP)
            ColCount = ColCount + 1
            EndCol = ColNo + 1
        End If
        ' IntWk0 is the first content column. EndCol steps back one when a right side column
        ' exists, so header and footer span only the content.
        If SideW = 0 Then
            IntWk0 = 0
        Else
            IntWk0 = 1
            EndCol = EndCol - 1
        End If
        RowNo = 0
        RowCount = 0
        ' The header uses rows 0 and 1: row 0 is the header, and row 1 is its gap, enlarged by
        ' CenterH when the page is centred vertically. Heights above 10 are truncated to whole
        ' units with Int.
        If FlagHeader Then
            If CenterH = 0 Then
                VBR.Pos(0, 0, 0, 0).RowHeight = (HeadH - HeadV) / RowPoint
                VBR.Pos(0, 1, 0, 1).RowHeight = HeadV / RowPoint
            Else
                VBR.Pos(0, 0, 0, 0).RowHeight = (HeadH - HeadV) / RowPoint
                If CenterH > 10 Then
                    VBR.Pos(0, 1, 0, 1).RowHeight = Int((CenterH + HeadV) / RowPoint)
                Else
                    VBR.Pos(0, 1, 0, 1).RowHeight = (CenterH + HeadV) / RowPoint
                End If
            End If
            cPrintAttr.SetHeaderAttrEx(CP, PageNum, IntWk0, 0, EndCol, 0)
            RowNo = 2
            RowCount = 2
        ElseIf Not (CenterH = 0) Then
            If CenterH > 10 Then
                VBR.Pos(0, 0, 0, 0).RowHeight = Int(CenterH / RowPoint)
            Else
                VBR.Pos(0, 0, 0, 0).RowHeight = CenterH / RowPoint
            End If
            RowNo = 1
            RowCount = 1
        Else
            RowNo = 0
            RowCount = 0
        End If
        ' LineH is the row height each picture is sliced into. It is 15 except for Excel save with
        ' separate comments, where it follows the comment font.
        If CP = cPrinterSetting.vbReportOutPut.MM_ExcelSave Then
            If cPrintExcelSaveCommentSeparate.GetExcelSaveCommentType() = cPublicVar.EnumExcelSaveCommentType.MM_Unite Then
                LineH = 15
            Else
                LineH = cPrintAttr.GetCommentLineHeightByFontNameAndFontSize(PageNum, cPrinterSetting.vbReportOutPut.MM_ExcelSave)
            End If
        Else
            LineH = 15
        End If
        ' Each picture row except the last gets an optional title row and title-gap row, LineNum
        ' rows of LineH, a remainder row when RestRowH > 0, then the RowGap row. Example, if
        ' RowPoint were 0.35: emPicH 120 gives Int(120 / 5.25) = 22 lines and a remainder of
        ' Int(342.86 - 330) = 12.
        For nx = 0 To TateNum - 2
            If FlagTitle Then
                VBR.Pos(0, RowNo, 0, RowNo).RowHeight = (TitleH - TitleGap) / RowPoint
                VBR.Pos(0, RowNo + 1, 0, RowNo + 1).RowHeight = TitleGap / RowPoint
                LineNum = CInt(Int(emPicH / (LineH * RowPoint)))
                For sx = 1 To LineNum
                    VBR.Pos(0, RowNo + sx + 1, 0, RowNo + sx + 1).RowHeight = LineH
                Next
                RestRowH = CInt(Int(emPicH / RowPoint - LineH * LineNum))
                If RestRowH > 0 Then
                    VBR.Pos(0, RowNo + LineNum + 2, 0, RowNo + LineNum + 2).RowHeight = RestRowH
                    VBR.Pos(0, RowNo + LineNum + 3, 0, RowNo + LineNum + 3).RowHeight = RowGap / RowPoint
                    RowNo = RowNo + LineNum + 4
                    RowCount = RowCount + LineNum + 4
                Else
                    VBR.Pos(0, RowNo + LineNum + 2, 0, RowNo + LineNum + 2).RowHeight = RowGap / RowPoint
                    RowNo = RowNo + LineNum + 3
                    RowCount = RowCount + LineNum + 3
                    ' Without a remainder row the picture ends one line earlier, so LineNum is
                    ' lowered and RowNo + LineNum stays the last picture row for the placement
                    ' loop below.
                    LineNum = LineNum - 1
                End If
            Else
                LineNum = CInt(Int(emPicH / (LineH * RowPoint)))
                For sx = 1 To LineNum
                    VBR.Pos(0, RowNo + sx - 1, 0, RowNo + sx - 1).RowHeight = LineH
                Next
                RestRowH = CInt(Int(emPicH / RowPoint - LineH * LineNum))
                If RestRowH > 0 Then
                    VBR.Pos(0, RowNo + LineNum, 0, RowNo + LineNum).RowHeight = RestRowH
                    VBR.Pos(0, RowNo + LineNum + 1, 0, RowNo + LineNum + 1).RowHeight = RowGap / RowPoint
                    RowNo = RowNo + LineNum + 2
                    RowCount = RowCount + LineNum + 2
                Else
                    VBR.Pos(0, RowNo + LineNum, 0, RowNo + LineNum).RowHeight = RowGap / RowPoint
                    RowNo = RowNo + LineNum + 1
                    RowCount = RowCount + LineNum + 1
                    LineNum = LineNum - 1
                End If
            End If
        Next
        ' The last picture row has no trailing gap. EndRow records its final picture line, and a
        ' single space is written into the first picture line.
        If FlagTitle Then
            VBR.Pos(0, RowNo, 0, RowNo).RowHeight = (TitleH - TitleGap) / RowPoint
            VBR.Pos(0, RowNo + 1, 0, RowNo + 1).RowHeight = TitleGap / RowPoint
            LineNum = CInt(Int(emPicH / (LineH * RowPoint)))
            For sx = 1 To LineNum
                VBR.Pos(0, RowNo + sx + 1, 0, RowNo + sx + 1).RowHeight = LineH
            Next
            RestRowH = CInt(Int(emPicH / RowPoint - LineH * LineNum))
            VBR.Pos(0, RowNo + 2, 0, RowNo + 2).Value = Space(1)
            If RestRowH > 0 Then
                VBR.Pos(0, RowNo + LineNum + 2, 0, RowNo + LineNum + 2).RowHeight = RestRowH
                EndRow = RowNo + LineNum + 2
                RowNo = RowNo + LineNum + 3
                RowCount = RowCount + LineNum + 3
            Else
                EndRow = RowNo + LineNum + 1
                RowNo = RowNo + LineNum + 2
                RowCount = RowCount + LineNum + 2
                LineNum = LineNum - 1
            End If
        Else
            LineNum = CInt(Int(emPicH / (LineH * RowPoint)))
            For sx = 1 To LineNum
                VBR.Pos(0, RowNo + sx - 1, 0, RowNo + sx - 1).RowHeight = LineH
            Next
            RestRowH = CInt(Int(emPicH / RowPoint - LineH * LineNum))
            VBR.Pos(0, RowNo, 0, RowNo).Value = Space(1)
            If RestRowH > 0 Then
                VBR.Pos(0, RowNo + LineNum, 0, RowNo + LineNum).RowHeight = RestRowH
                EndRow = RowNo + LineNum
                RowNo = RowNo + LineNum + 1
                RowCount = RowCount + LineNum + 1
            Else
                EndRow = RowNo + LineNum - 1
                RowNo = RowNo + LineNum
                RowCount = RowCount + LineNum
                LineNum = LineNum - 1
            End If
        End If
        ' CmH returns the picture height, which is also passed to each comment cell below.
        CmH = emPicH
        If FlagFooter Then
            If CenterH = 0 Then
                ' Without vertical centring, the row above the footer takes whatever height is
                ' left on the page (FootSpace) when that exceeds FootV, which pushes the footer to
                ' the bottom edge.
                FootSpace = paperH - MarginU - MarginD - HeadH - (FootH - FootAdj - FootV) - TateNum * (emPicH + TitleH + RowGap) + RowGap
                FootRowH = FootV
                If FootV <= FootSpace Then
                    FootRowH = FootSpace
                End If
                VBR.Pos(0, EndRow + 1, 0, EndRow + 1).RowHeight = FootRowH / RowPoint
                VBR.Pos(0, EndRow + 2, 0, EndRow + 2).RowHeight = (FootH - FootAdj - FootV) / RowPoint
            Else
                If CenterH > 10 Then
                    VBR.Pos(0, EndRow + 1, 0, EndRow + 1).RowHeight = Int((CenterH + FootV) / RowPoint)
                Else
                    VBR.Pos(0, EndRow + 1, 0, EndRow + 1).RowHeight = (CenterH + FootV) / RowPoint
                End If
                VBR.Pos(0, EndRow + 2, 0, EndRow + 2).RowHeight = (FootH - FootAdj - FootV) / RowPoint
            End If
            ' The footer occupies row EndRow + 2, from IntWk0 to EndCol, matching the header's
            ' span.
            cPrintAttr.SetFooterAttrEx(CP, PageNum, IntWk0, EndRow + 2, EndCol, EndRow + 2)
            VBR.Pos(IntWk0, EndRow + 2, IntWk0, EndRow + 2).Value = Space(1)
            RowCount = RowCount + 2
        ElseIf Not (CenterH = 0) Then
            If CenterH > 10 Then
                VBR.Pos(0, EndRow + 1, 0, EndRow + 1).RowHeight = Int((CenterH + FootAdj) / RowPoint)
            Else
                VBR.Pos(0, EndRow + 1, 0, EndRow + 1).RowHeight = (CenterH + FootAdj) / RowPoint
            End If
            VBR.Pos(0, EndRow + 1, 0, EndRow + 1).Value = Space(1)
            RowCount = RowCount + 1
        Else
            VBR.Pos(0, EndRow + 1, 0, EndRow + 1).RowHeight = FootAdj / RowPoint
            VBR.Pos(0, EndRow + 1, 0, EndRow + 1).Value = Space(1)
            RowCount = RowCount + 1
        End If
        ' The first picture cell is found again by the same header, centring and side-column rules
        ' used while building the rows and columns.
        If FlagHeader Then
            If SideW = 0 Then
                RowNo = 2
                ColNo = 0
            Else
                RowNo = 2
                ColNo = 1
            End If
        Else
            If CenterH = 0 Then
                RowNo = 0
            Else
                RowNo = 1
            End If
            If SideW = 0 Then
                ColNo = 0
            Else
                ColNo = 1
            End If
        End If
        StartRow = RowNo
        ' Columns are placed outer and rows inner. Each step advances RowNo by LineNum + 2, plus 2
        ' more for titles, which matches the rows built per picture for either value of LineNum.
        ' ColNo advances by 4 with comments (picture, gap, comment, spacer) or 2 without (picture,
        ' spacer).
        For nx = 0 To YokoNum - 1
            For ry = 0 To TateNum - 1
                If FlagTitle Then
                    cPrintAttr.SetPicBoxLine(CP, PageNum, ColNo + PicColOffset, RowNo + 2, ColNo + PicColOffset, RowNo + LineNum + 2)
                    cPrintAttr.SetTitleAttrEx(CP, PageNum, ColNo + PicColOffset, RowNo)
                    RowNo = RowNo + 2
                Else
                    cPrintAttr.SetPicBoxLine(CP, PageNum, ColNo + PicColOffset, RowNo, ColNo + PicColOffset, RowNo + LineNum)
                End If
                If FlagComment Then
                    cPrintAttr.SetCommentAttr1Ex(CP, PageNum, ColNo + TCColOffset + 2, RowNo, ColNo + TCColOffset + 2, RowNo + LineNum, TCW, CmH)
                End If
                RowNo = RowNo + LineNum + 2
            Next
            If FlagComment Then
                ColNo = ColNo + 4
            Else
                ColNo = ColNo + 2
            End If
            RowNo = StartRow
        Next
        ' SetExcelVar receives the final row and column counts, LineNum, and the centring and side
        ' padding for this Index and nNo.
        SetExcelVar(Index, nNo, LineNum, ColCount, RowCount, CenterH, SideW)
        VBR = Nothing
    End Sub


    '第３項　ExcelSave関連

End Module
