' Copies a drawing object's fill, outline, text, font, alignment and orientation onto the shape
' that is currently selected in the workbook's Excel application, using the pre-2007 object model.
' The main routine reads the selection's ShapeRange, sets fill colour and transparency, then the
' outline, then writes text and font through the selection's Characters and sets alignment on the
' selection itself. Which steps run depends on the object kind passed in, and text is also written
' for other kinds when the object's text-box display flag is set. Fill transparency comes from a
' helper that scales the object's alpha percentage by a shared adjustment and clamps the result.
' Every COM reference the routine obtains is handed to cPrintAttr.MRComObject at the end.
Option Strict Off
Option Explicit On

Partial Module cExcelObjectDraw

	'''------------------------------------------------------------------------------------
	''' <summary>
	'''     選択オブジェクトの属性処理（Excel97－2003)</summary>
	''' <param name="cObject">描画オブジェクト</param>
	''' <param name="xlBook">エクセルブック</param>
	''' <param name="cObjType">オブジェクト種別</param>
	Private Sub SetSelectedObjectAttributeBeforeExcel2007(ByVal cObject As Object, ByVal xlBook As Excel.Workbook, _
                         ByVal cObjType As EnumObjectSelect)

        Dim xlApp As Excel.Application
        ' The text and font references start as Nothing because they are passed to MRComObject at
        ' the end even when neither text branch assigns them.
        Dim xlRMainText As Excel.Characters = Nothing

        Dim xlRTextFont As Excel.Font = Nothing    ' フォント

        Dim oSelection As Object = Nothing
        Dim xlPicureRg As Excel.ShapeRange

        Dim xlFilFmt As Excel.FillFormat = Nothing '描画オブジェクト背景色
        Dim xlLinFmt As Excel.LineFormat = Nothing '描画オブジェクト枠色
        Dim xlColor As Excel.ColorFormat = Nothing
        Dim xlTextFrame As Excel.TextFrame = Nothing

        xlApp = xlBook.Application

        ' From here on, any statement that raises an error is skipped and execution continues with
        ' the next one. For example, if the selection is not a shape, ShapeRange fails, xlPicureRg
        ' stays Nothing, and every later formatting call fails and is skipped the same way.
        On Error Resume Next

        ' The routine formats whatever is selected, not cObject itself, so the caller must select
        ' the target shape before calling. Both cObject and oSelection are late-bound, which
        ' Option Strict Off allows.
        oSelection = xlApp.Selection
        xlPicureRg = oSelection.ShapeRange

        '背景色
        With xlPicureRg
            ' A transparent colour index hides the fill instead of painting a colour.
            If cObject.BackColorIndex <> PMColor.mm_TRANSPARENT Then
                'background color
                xlFilFmt = .Fill
                ' Solid() is called first so that the fill is a single colour before ForeColor is
                ' set.
                xlFilFmt.Solid()
                xlColor = xlFilFmt.ForeColor
                xlColor.RGB = retColor(cObject.BackColorIndex)

                ' 透過の属性が付与されていない場合
                If cObjType = EnumObjectSelect.mm_YokoTextBox Then
                    ' Alpha blending is applied only to horizontal text boxes here and, in the
                    ' next branch, to ellipses, line balloons, rectangles and vertical text boxes.
                    ' Every other kind gets an opaque fill.
                    If cObject.FlagAlphaBlend Then
                        '不透過度の設定
                        xlFilFmt.Transparency = GetExcelTransparency(cObject.AlphaBlendPercent)
                    Else
                        ' Transparency is set to 0 explicitly, so a transparency already on the
                        ' selected shape does not carry over.
                        xlFilFmt.Transparency = 0
                    End If
                ElseIf cObjType = EnumObjectSelect.mm_Ellipse Or _
                        cObjType = EnumObjectSelect.mm_LineBalloon Or _
                        cObjType = EnumObjectSelect.mm_Rect Or _
                        cObjType = EnumObjectSelect.mm_Ellipse Or _
                        cObjType = EnumObjectSelect.mm_TateTextBox Then
                    If cObject.FlagAlphaBlend Then
                        '不透過度の設定
                        xlFilFmt.Transparency = GetExcelTransparency(cObject.AlphaBlendPercent)
                    Else
                        xlFilFmt.Transparency = 0
                    End If
                Else
                    xlFilFmt.Transparency = 0
                End If

                ' The colour object is released before the fill format it was taken from.
                cPrintAttr.MRComObject(xlColor, False)
                cPrintAttr.MRComObject(xlFilFmt, False)
            Else
                '背景色
                xlFilFmt = .Fill
                xlFilFmt.Visible = Office.MsoTriState.msoFalse
                cPrintAttr.MRComObject(xlFilFmt, False)
            End If
        End With


        ' Lead objects get no visible outline. All other kinds get the full line style, weight,
        ' colour and dash settings.
        If cObjType <> EnumObjectSelect.mm_Lead Then
            With xlPicureRg

                '包囲線 初期設定 実線
                xlLinFmt = .Line
                ' The solid single style is set first. Weight, colour and dash are then applied on
                ' top of it.
                xlLinFmt.Style = Office.MsoLineStyle.msoLineSingle

                '太さ
                xlLinFmt.Weight = retLineWeight(cObject.LineWeightIndex)

                '包囲線色 
                xlColor = xlLinFmt.ForeColor
                xlColor.RGB = retColor(cObject.LineColorIndex)

                ' 点線を追加(PatternStyle 対応)
                Select Case cObject.PenStyle
                    ' Each visible pen style resets Transparency to 0, so a shape that was hidden
                    ' earlier becomes visible again. A PenStyle value not listed here leaves the
                    ' shape's existing dash style unchanged.
                    Case cPenStyle.mm_PS_SOLID
                        xlLinFmt.DashStyle = Office.MsoLineDashStyle.msoLineSolid
                        xlLinFmt.Transparency = 0
                    Case cPenStyle.mm_PS_DOT
                        xlLinFmt.DashStyle = Office.MsoLineDashStyle.msoLineRoundDot
                        xlLinFmt.Transparency = 0
                    Case cPenStyle.mm_PS_FLATDOT
                        xlLinFmt.DashStyle = Office.MsoLineDashStyle.msoLineSquareDot
                        xlLinFmt.Transparency = 0
                    Case cPenStyle.mm_PS_DASH
                        xlLinFmt.DashStyle = Office.MsoLineDashStyle.msoLineDash
                        xlLinFmt.Transparency = 0
                    Case cPenStyle.mm_PS_DASHDOT
                        xlLinFmt.DashStyle = Office.MsoLineDashStyle.msoLineDashDot
                        xlLinFmt.Transparency = 0
                    ' For the null pen, the line is hidden both by full transparency and by
                    ' Visible = False.
                    Case cPenStyle.mm_PS_NULL
                        xlLinFmt.Transparency = 1
                        xlLinFmt.Visible = Office.MsoTriState.msoFalse
                End Select

                cPrintAttr.MRComObject(xlColor, False)
                cPrintAttr.MRComObject(xlLinFmt, False)
            End With
        Else
            ' For leads, only the outline is hidden. The fill handling above still applies.
            xlLinFmt = xlPicureRg.Line
            xlLinFmt.Visible = Office.MsoTriState.msoFalse
            cPrintAttr.MRComObject(xlLinFmt, False)
        End If

        ' サイズは移動時/サイズ変更時に設定されているので、ここでは行わない

        ' テキストの設定
        If cObjType = EnumObjectSelect.mm_YokoTextBox Or _
            cObjType = EnumObjectSelect.mm_TateTextBox Or _
            cObjType = EnumObjectSelect.mm_LineBalloon Or _
            cObjType = EnumObjectSelect.mm_Lead Then

            ' The text and font go through the selection's Characters object. Alignment and
            ' orientation are set further down on the selection itself.
            xlRMainText = oSelection.Characters
            xlRMainText.Text = cObject.strText

            ' フォントの色やそのた属性を設定する
            '   (Fontオブジェクトのプロパティで設定しないと、なぜかおかしなことになる)
            xlRTextFont = xlRMainText.Font

            With xlRTextFont
                'フォント設定
                .Name = GetFontNameArray(cObject.RectFontName)		'フォントタイプ

                'フォントスタイル
                If cObject.RectFontBold = False Then
                    .FontStyle = "標準"
                Else
                    .FontStyle = "太字"
                End If

                .Size = cObject.RectFontSize    'フォントサイズ

                '下線
                If cObject.RectULine = False Then
                    .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                Else
                    .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleSingle
                End If

                'フォント色設定
                .Color = retColor(cObject.RectFontColorIndex)

            End With

            ' Alignment values that match no case leave the selection's current alignment as it
            ' is.
            With oSelection
                '横位置
                Select Case cObject.RectAlignH
                    Case nAlignH.mm_hLeft
                        .HorizontalAlignment = Excel.Constants.xlLeft
                    Case nAlignH.mm_hRight
                        .HorizontalAlignment = Excel.Constants.xlRight
                    Case nAlignH.mm_Center
                        .HorizontalAlignment = Excel.Constants.xlCenter
                End Select

                '縦位置
                Select Case cObject.RectAlignV
                    Case nAlignV.mm_vUp
                        .VerticalAlignment = Excel.Constants.xlTop
                    Case nAlignV.mm_vDown
                        .VerticalAlignment = Excel.Constants.xlBottom
                    Case nAlignV.mm_vCenter
                        .VerticalAlignment = Excel.Constants.xlCenter
                End Select

                ' YokoTextBox に合わせる
                If cObjType = EnumObjectSelect.mm_YokoTextBox Or _
                    cObjType = EnumObjectSelect.mm_LineBalloon Then
                    '文字列の方向
                    Select Case cObject.Orientation
                        ' Orientation follows the object's setting only for horizontal text boxes
                        ' and line balloons. Vertical text boxes are forced to vertical below, and
                        ' leads keep whatever orientation they had.
                        Case mYokoTextBoxObject.EnumOrientation.mm_Horizontal
                            .Orientation = Excel.XlOrientation.xlHorizontal
                        Case mYokoTextBoxObject.EnumOrientation.mm_Vertical
                            .Orientation = Excel.XlOrientation.xlVertical
                        Case mYokoTextBoxObject.EnumOrientation.mm_Upward
                            .Orientation = Excel.XlOrientation.xlUpward
                        Case mYokoTextBoxObject.EnumOrientation.mm_Downward
                            .Orientation = Excel.XlOrientation.xlDownward
                    End Select

                ElseIf cObjType = EnumObjectSelect.mm_TateTextBox Then
                    .Orientation = Excel.XlOrientation.xlVertical
                End If

                ' テキスト枠の表示位置をテキストの境界線と合わせる

                ' PicInfo の時 Excel の余白で計算から除外
                If cObjType = EnumObjectSelect.mm_YokoTextBox Then
                    ' Margins are zeroed only for a horizontal text box whose PicInfo is set, so
                    ' the text frame lines up with the text boundary.
                    If cObject.PicInfo Then
                        xlTextFrame = xlPicureRg.TextFrame
                        xlTextFrame.MarginLeft = 0
                        xlTextFrame.MarginRight = 0
                        xlTextFrame.MarginTop = 0
                        xlTextFrame.MarginBottom = 0
                        cPrintAttr.MRComObject(xlTextFrame, False)
                    End If
                End If

                ' AutoSize is only ever switched on, never off. Line balloons are excluded, so
                ' their size stays as set when the shape was moved or resized.
                If cObjType <> EnumObjectSelect.mm_LineBalloon Then
                    If cObject.AutoSize Then
                        .AutoSize = True
                    End If
                End If
                ' AddIndent is cleared for all four text-bearing kinds.
                .AddIndent = False
            End With

        Else
            ' Other kinds, such as rectangles and ellipses, get text only when FlagTextBoxShow is
            ' set. In that case orientation is applied from the object without checking the kind.
            If cObject.FlagTextBoxShow Then
                xlRMainText = oSelection.Characters
                xlRMainText.Text = cObject.strText

                ' フォントの色やそのた属性を設定する
                '   (Fontオブジェクトのプロパティで設定しないと、なぜかおかしなことになる)
                xlRTextFont = xlRMainText.Font

                With xlRTextFont
                    'フォント設定
                    .Name = GetFontNameArray(cObject.RectFontName)		'フォントタイプ

                    'フォントスタイル
                    If cObject.RectFontBold = False Then
                        .FontStyle = "標準"
                    Else
                        .FontStyle = "太字"
                    End If

                    .Size = cObject.RectFontSize    'フォントサイズ

                    '下線
                    If cObject.RectULine = False Then
                        .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                    Else
                        .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleSingle
                    End If

                    'フォント色設定
                    .Color = retColor(cObject.RectFontColorIndex)

                End With

                With oSelection
                    '横位置
                    Select Case cObject.RectAlignH
                        Case nAlignH.mm_hLeft
                            .HorizontalAlignment = Excel.Constants.xlLeft
                        Case nAlignH.mm_hRight
                            .HorizontalAlignment = Excel.Constants.xlRight
                        Case nAlignH.mm_Center
                            .HorizontalAlignment = Excel.Constants.xlCenter
                    End Select

                    '縦位置
                    Select Case cObject.RectAlignV
                        Case nAlignV.mm_vUp
                            .VerticalAlignment = Excel.Constants.xlTop
                        Case nAlignV.mm_vDown
                            .VerticalAlignment = Excel.Constants.xlBottom
                        Case nAlignV.mm_vCenter
                            .VerticalAlignment = Excel.Constants.xlCenter
                    End Select

                    '文字列の方向
                    Select Case cObject.Orientation
                        Case mYokoTextBoxObject.EnumOrientation.mm_Horizontal
                            .Orientation = Excel.XlOrientation.xlHorizontal
                        Case mYokoTextBoxObject.EnumOrientation.mm_Vertical
                            .Orientation = Excel.XlOrientation.xlVertical
                        Case mYokoTextBoxObject.EnumOrientation.mm_Upward
                            .Orientation = Excel.XlOrientation.xlUpward
                        Case mYokoTextBoxObject.EnumOrientation.mm_Downward
                            .Orientation = Excel.XlOrientation.xlDownward
                    End Select
                    '文字列の折り返し ※ 選択できるのは 横書きテキストボックスのみ
                    If cObject.AutoSize Then .AutoSize = True ' 自動で幅を設定
                    .AddIndent = False
                End With
            End If
        End If

        ' References are released roughly in reverse order of acquisition, ending with the
        ' selection and the application. Each text reference is still Nothing here if no text
        ' branch ran.
        cPrintAttr.MRComObject(xlRTextFont, False)
        cPrintAttr.MRComObject(xlRMainText, False)
        cPrintAttr.MRComObject(xlPicureRg, False)

        cPrintAttr.MRComObject(oSelection, False)
        cPrintAttr.MRComObject(xlApp, False)

    End Sub

    ''' <summary>Viewer AlphaBlendPercent から Excel側 (ExcelSaveの背景色調整具合)の色を返す</summary>
    ''' <param name="AlphaBlendPercent">ViewerのアルファブレンドPercent</param>
    ''' <returns>Excel側の不透明度</returns>
    ''' <remarks>Excel書く場合: XlsxReportはこれにあわせる＞TateTextbox, yokotextbox</remarks>
    Private Function GetExcelTransparency(ByVal AlphaBlendPercent As Single) As Single
        ' The percentage is scaled by the shared cVB_ReportObject.m_ExcelSaveAlphaBlendAdjust
        ' percentage and clamped to 0..1. For example, 50 with an adjustment of 80 gives 0.5 × 0.8
        ' = 0.4. A value of 150 with an adjustment of 100 gives 1.5, which is clamped to 1. Any
        ' negative result becomes 0.
        GetExcelTransparency = Math.Min(1.0F, Math.Max(0.0F, ((AlphaBlendPercent / 100.0F) * (cVB_ReportObject.m_ExcelSaveAlphaBlendAdjust / 100.0F))))
    End Function
End Module
