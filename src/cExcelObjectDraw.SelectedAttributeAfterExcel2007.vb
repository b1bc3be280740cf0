' Applies a drawing object's stored attributes to the shape currently selected in Excel: fill
' colour and transparency, outline style, weight and colour, and, for objects that carry text, the
' text itself, font, alignment, orientation, margins and autosize. The procedure reads the
' selection once; it then works on the selection's ShapeRange for fill, line and text frames, and
' on the selection itself for characters, alignment and placement. Every COM object it obtains is
' handed to cPrintAttr.MRComObject, child objects before the objects they came from. The caller
' must select the target shape first, because the shape is never passed in.
Option Strict Off
Option Explicit On
Imports Office = Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
Partial Module cExcelObjectDraw


    ''' <summary>
    ''' cObject is late-bound and must expose the properties read below (BackColorIndex,
    ''' FlagAlphaBlend, PenStyle, strText, Rect* font and alignment values, Orientation, AutoSize,
    ''' FlagTextBoxShow). cObjType decides which fill, line and text branches run. xlBook is used
    ''' only to reach its Application.
    ''' </summary>
    Private Sub SetSelectedObjectAttributeAfterExcel2007(ByVal cObject As Object, ByVal xlBook As Excel.Workbook, ByVal cObjType As mObjectCommon.EnumObjectSelect)
        ' Worksheetの設定確認
        Dim xlApp As Excel.Application = xlBook.Application
        Dim obj As Object = Nothing
        Dim xlTextFont As Object = Nothing
        Dim ObjectShapeRange As Object = Nothing
        Dim XlsObject As Object = Nothing
        Dim xlFill As Object = Nothing
        Dim xlLine As Object = Nothing
        Dim xlColor As Object = Nothing
        Dim xlTextFrame As Object = Nothing
        Dim xlTextFrame2 As Object = Nothing

        ' From here on, any statement that raises an error is skipped and the next one runs. For
        ' example, if the selection has no ShapeRange, ObjectShapeRange stays Nothing and every
        ' later property assignment on it silently does nothing.
        On Error Resume Next
        ' The selection is read at call time, so the result depends entirely on what the caller
        ' selected beforehand.
        obj = xlApp.Selection
        ObjectShapeRange = obj.ShapeRange
        With ObjectShapeRange
            '---- 背景色　と 背景色を透過前を設定
            If cObject.BackColorIndex <> mObjectCommon.PMColor.mm_TRANSPARENT Then
                xlFill = .Fill
                xlFill.Solid()
                xlColor = xlFill.ForeColor
                xlColor.RGB = mObjectDraw.retColor(cObject.BackColorIndex)
                ' Only the horizontal text box and the shapes listed in the ElseIf honour the
                ' alpha-blend setting. Every other type gets a fully opaque fill even when
                ' FlagAlphaBlend is set.
                If cObjType = mObjectCommon.EnumObjectSelect.mm_YokoTextBox Then
                    If cObject.FlagAlphaBlend Then
                        xlFill.Transparency = GetExcelTransparency(cObject.AlphaBlendPercent)
                    Else
                        xlFill.Transparency = 0
                    End If
                ElseIf cObjType = mObjectCommon.EnumObjectSelect.mm_Ellipse Or cObjType = mObjectCommon.EnumObjectSelect.mm_LineBalloon _
                    Or cObjType = mObjectCommon.EnumObjectSelect.mm_Rect Or cObjType = mObjectCommon.EnumObjectSelect.mm_Ellipse Or cObjType = mObjectCommon.EnumObjectSelect.mm_TateTextBox _
                    Then
                    If cObject.FlagAlphaBlend Then
                        xlFill.Transparency = GetExcelTransparency(cObject.AlphaBlendPercent)
                    Else
                        xlFill.Transparency = 0
                    End If
                Else
                    xlFill.Transparency = 0
                End If
                ' The colour object came from the fill, so it is released before the fill.
                cPrintAttr.MRComObject(xlColor)
                cPrintAttr.MRComObject(xlFill)
            Else
                xlFill = .Fill
                xlFill.Visible = Office.MsoTriState.msoFalse
                cPrintAttr.MRComObject(xlFill)
            End If

            '---- 線の状態
            xlLine = .Line
            ' A lead gets no visible outline at all. Every other type gets a single line whose
            ' weight and colour come from the stored indexes.
            If cObjType <> mObjectCommon.EnumObjectSelect.mm_Lead Then
                '---- 幅を二重わく含めて変更する（管理名「楕円、数式、その他の矩形」）
                xlLine.Style = Office.MsoLineStyle.msoLineSingle
                xlLine.Weight = mObjectDraw.retLineWeight(cObject.LineWeightIndex)
                xlColor = xlLine.ForeColor
                xlColor.RGB = mObjectDraw.retColor(cObject.LineColorIndex)
                ' Each pen style sets a dash style and makes the line opaque, except the null
                ' style. That one makes the line fully transparent (1 on Office's 0 to 1 scale)
                ' and hides it. A pen style not listed leaves the line's existing dash style and
                ' transparency unchanged.
                Select Case cObject.PenStyle
                    Case mObjectCommon.cPenStyle.mm_PS_SOLID
                        xlLine.DashStyle = Office.MsoLineDashStyle.msoLineSolid
                        xlLine.Transparency = 0
                    Case mObjectCommon.cPenStyle.mm_PS_DOT
                        xlLine.DashStyle = 11S
                        xlLine.Transparency = 0
                    Case mObjectCommon.cPenStyle.mm_PS_FLATDOT
                        xlLine.DashStyle = 10S
                        xlLine.Transparency = 0
                    Case mObjectCommon.cPenStyle.mm_PS_DASH
                        xlLine.DashStyle = Office.MsoLineDashStyle.msoLineDash
                        xlLine.Transparency = 0
                    Case mObjectCommon.cPenStyle.mm_PS_DASHDOT
                        xlLine.DashStyle = Office.MsoLineDashStyle.msoLineDashDot
                        xlLine.Transparency = 0
                    Case mObjectCommon.cPenStyle.mm_PS_NULL
                        xlLine.Transparency = 1
                        xlLine.Visible = Office.MsoTriState.msoFalse
                End Select
                ' xlColor is reused here for the line colour, which is why the fill colour object
                ' was released earlier.
                cPrintAttr.MRComObject(xlColor)
                cPrintAttr.MRComObject(xlLine)
            Else
                xlLine.Visible = Office.MsoTriState.msoFalse
                cPrintAttr.MRComObject(xlLine)
            End If
        End With
        '---- フォントの変更
        '---- テキストボックスのフォント
        If cObjType = mObjectCommon.EnumObjectSelect.mm_YokoTextBox _
        Or cObjType = mObjectCommon.EnumObjectSelect.mm_TateTextBox _
        Or cObjType = mObjectCommon.EnumObjectSelect.mm_LineBalloon _
        Or cObjType = mObjectCommon.EnumObjectSelect.mm_Lead Then
            ' These types always receive text. The text is written before the font is formatted,
            ' so the font settings cover the new text.
            XlsObject = obj.Characters     'Workbook内容
            XlsObject.Text = cObject.strText                      'オブジェクトテキスト書き込み。
            xlTextFont = XlsObject.Font
            With xlTextFont
                ' The stored font name goes through GetFontNameArray, and its result becomes the
                ' font name.
                .Name = mFontName.GetFontNameArray(cObject.RectFontName)
                If cObject.RectFontBold = False Then
                    .Bold = Office.MsoTriState.msoFalse
                Else
                    .Bold = Office.MsoTriState.msoTrue
                End If
                .Size = cObject.RectFontSize
                If cObject.RectULine = False Then
                    .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                Else
                    .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleSingle
                End If
                .Color = mObjectDraw.retColor(cObject.RectFontColorIndex)
            End With
            '---- 文字の配置
            With obj
                ' An alignment value that matches no case leaves Excel's current alignment as it
                ' is; the same holds for the vertical alignment below.
                Select Case cObject.RectAlignH
                    Case mObjectCommon.nAlignH.mm_hLeft
                        .HorizontalAlignment = Excel.Constants.xlLeft
                    Case mObjectCommon.nAlignH.mm_hRight
                        .HorizontalAlignment = Excel.Constants.xlRight
                    Case mObjectCommon.nAlignH.mm_Center
                        .HorizontalAlignment = Excel.Constants.xlCenter
                End Select
                Select Case cObject.RectAlignV
                    Case mObjectCommon.nAlignV.mm_vUp
                        .VerticalAlignment = Excel.Constants.xlTop
                    Case mObjectCommon.nAlignV.mm_vDown
                        .VerticalAlignment = Excel.Constants.xlBottom
                    Case mObjectCommon.nAlignV.mm_vCenter
                        .VerticalAlignment = Excel.Constants.xlCenter
                End Select
                '---- 文字列方向
                If cObjType = mObjectCommon.EnumObjectSelect.mm_YokoTextBox _
                Or cObjType = mObjectCommon.EnumObjectSelect.mm_LineBalloon Then
                    ' The horizontal text box and the line balloon follow the stored orientation,
                    ' and the vertical text box is always vertical. A lead keeps whatever
                    ' orientation the shape already has.
                    Select Case cObject.Orientation
                        Case mYokoTextBoxObject.EnumOrientation.mm_Horizontal ' 横
                            .Orientation = Excel.XlOrientation.xlHorizontal
                        Case mYokoTextBoxObject.EnumOrientation.mm_Vertical ' 縦（半角右回転)
                            .Orientation = Excel.XlOrientation.xlVertical
                        Case mYokoTextBoxObject.EnumOrientation.mm_Upward ' すべての文字を90°回転
                            .Orientation = Excel.XlOrientation.xlUpward
                        Case mYokoTextBoxObject.EnumOrientation.mm_Downward ' すべての文字を反時計回りに 9
                            .Orientation = Excel.XlOrientation.xlDownward
                    End Select
                ElseIf cObjType = mObjectCommon.EnumObjectSelect.mm_TateTextBox Then
                    .Orientation = Excel.XlOrientation.xlVertical
                End If
                ' The left and right margins are 1 mm, converted to points with CMillToPointX. The
                ' top and bottom margins are zero.
                xlTextFrame = ObjectShapeRange.TextFrame
                '---- パディング調整
                xlTextFrame.MarginLeft = 1 * cPublicVar.CMillToPointX
                xlTextFrame.MarginRight = 1 * cPublicVar.CMillToPointX
                xlTextFrame.MarginTop = 0.0
                xlTextFrame.MarginBottom = 0.0
                '---- Excel2003 以降でマージンの負数は設定できないので文字列がはみ出した部分を表示に切り替える
                If m_FlagOverExcel2010 = True Then
                    xlTextFrame.HorizontalOverflow = 0 ' Off
                    xlTextFrame.VerticalOverflow = 0   ' Off
                End If
                ' TextFrame is released before TextFrame2 is requested from the same ShapeRange.
                cPrintAttr.MRComObject(xlTextFrame)
                If cObject.AutoSize Then
                    '---- Excel2007以降ではオートサイズを解除するとテキストボックス内の文字が折り返すため
                    '---- WordWrapを無効にする
                    xlTextFrame2 = ObjectShapeRange.TextFrame2
                    xlTextFrame2.AutoSize = 1S
                    xlTextFrame2.WordWrap = Office.MsoTriState.msoFalse
                    cPrintAttr.MRComObject(xlTextFrame2)
                    '----- 制限文字数改定の為
                    .Placement = Excel.XlPlacement.xlMove
                End If
                ' Extra indentation is cleared after all other text settings, whatever the
                ' autosize choice.
                .AddIndent = False
            End With
        ElseIf cObject.FlagTextBoxShow Then

            ' Other object types show text only when FlagTextBoxShow is set. Otherwise their text,
            ' font and alignment are left untouched. This branch repeats the steps above, except
            ' that orientation always follows the stored value, whatever the type.
            XlsObject = obj.Characters         'Workbook内容
            XlsObject.Text = cObject.strText                       'オブジェクトテキスト書き込み。
            xlTextFont = XlsObject.Font
            With xlTextFont
                .Name = mFontName.GetFontNameArray(cObject.RectFontName)
                If cObject.RectFontBold = False Then
                    .Bold = Office.MsoTriState.msoFalse
                Else
                    .Bold = Office.MsoTriState.msoTrue
                End If
                .Size = cObject.RectFontSize
                If cObject.RectULine = False Then
                    .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                Else
                    .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleSingle
                End If
                .Color = mObjectDraw.retColor(cObject.RectFontColorIndex)
            End With
            '---- 文字の配置
            With obj
                Select Case cObject.RectAlignH
                    Case mObjectCommon.nAlignH.mm_hLeft
                        .HorizontalAlignment = Excel.Constants.xlLeft
                    Case mObjectCommon.nAlignH.mm_hRight
                        .HorizontalAlignment = Excel.Constants.xlRight
                    Case mObjectCommon.nAlignH.mm_Center
                        .HorizontalAlignment = Excel.Constants.xlCenter
                End Select
                Select Case cObject.RectAlignV
                    Case mObjectCommon.nAlignV.mm_vUp
                        .VerticalAlignment = Excel.Constants.xlTop
                    Case mObjectCommon.nAlignV.mm_vDown
                        .VerticalAlignment = Excel.Constants.xlBottom
                    Case mObjectCommon.nAlignV.mm_vCenter
                        .VerticalAlignment = Excel.Constants.xlCenter
                End Select
                xlTextFrame = ObjectShapeRange.TextFrame
                '---- パディング調整
                xlTextFrame.MarginLeft = 1 * cPublicVar.CMillToPointX
                xlTextFrame.MarginRight = 1 * cPublicVar.CMillToPointX
                xlTextFrame.MarginTop = 0.0
                xlTextFrame.MarginBottom = 0.0
                '---- Excel2003 以降でマージンの負数は設定できないので文字列がはみ出した部分を表示に切り替える
                If m_FlagOverExcel2010 = True Then
                    xlTextFrame.HorizontalOverflow = 0 ' Off
                    xlTextFrame.VerticalOverflow = 0   ' Off
                End If
                cPrintAttr.MRComObject(xlTextFrame)
                '---- 文字列方向
                Select Case cObject.Orientation
                    Case mYokoTextBoxObject.EnumOrientation.mm_Horizontal ' 横
                        .Orientation = Excel.XlOrientation.xlHorizontal
                    Case mYokoTextBoxObject.EnumOrientation.mm_Vertical ' 縦（半角右回転)
                        .Orientation = Excel.XlOrientation.xlVertical
                    Case mYokoTextBoxObject.EnumOrientation.mm_Upward ' すべての文字を90°回転
                        .Orientation = Excel.XlOrientation.xlUpward
                    Case mYokoTextBoxObject.EnumOrientation.mm_Downward ' すべての文字を反時計回りに 9
                        .Orientation = Excel.XlOrientation.xlDownward
                End Select

                If cObject.AutoSize Then
                    '---- Excel2007以降ではオートサイズを解除するとテキストボックス内の文字が折り返すため
                    '---- WordWrapを無効にする
                    xlTextFrame2 = ObjectShapeRange.TextFrame2
                    xlTextFrame2.AutoSize = 1S
                    xlTextFrame2.WordWrap = Office.MsoTriState.msoFalse
                    cPrintAttr.MRComObject(xlTextFrame2)
                    '----- 制限文字数改定の為
                    .Placement = Excel.XlPlacement.xlMove
                End If
                .AddIndent = False
            End With
        End If
        ' The text objects stay Nothing when neither text branch ran. The shape range and
        ' selection are released after the objects taken from them, and the application reference
        ' is released last.
        cPrintAttr.MRComObject(xlTextFont)
        cPrintAttr.MRComObject(XlsObject)
        cPrintAttr.MRComObject(ObjectShapeRange)
        cPrintAttr.MRComObject(obj)
        cPrintAttr.MRComObject(xlApp)
    End Sub
End Module
