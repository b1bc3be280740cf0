' Draws a text box whose text runs in vertical columns, using GDI+. It scales the object's stored
' position, size and font by the page scale and shifts them by the given origin. It then fills and
' outlines a frame slightly larger than the text area, and lays out the text with an "@"-prefixed
' font. Colors, line weight and pen style come from index lookups on the object. Because of On
' Error Resume Next, a failing statement is skipped and drawing continues with the next one.
Option Explicit On

Imports System.Math
Imports System.Drawing.Drawing2D

Module GDIPLusmTateTextBoxDraw

    'GDI+バージョン
    'ID = 977
    Public Sub GDIPlusDrawTateText(ByVal g As System.Drawing.Graphics, ByVal tmpPageScale As Single, ByVal mObj As cTextBox, Optional ByVal Xorg As Single = 0, Optional ByVal Yorg As Single = 0)

        Dim m_sngLineWeight As Single
        Dim mObjectColor As Color
        Dim m_ObjectPenStyle As cPenStyle
        Dim ICBackColor As Integer

        Dim txtString As String

        Dim fName As String
        Dim fSize As Integer
        Dim fColor As Color
        Dim fStyle As FontStyle = FontStyle.Regular

        Dim bshTextColor As SolidBrush
        Dim tmpFont As Font
        Dim dblFontSize As Single

        Dim X1 As Single
        Dim Y1 As Single
        Dim dW As Single, dH As Single

        Dim bshBrush As SolidBrush
        Dim Pen As Pen
        Dim tmpRect As RectangleF

        Dim DX As Single
        Dim DY As Single

        Dim strFormat As StringFormat
        strFormat = New StringFormat

        On Error Resume Next
        Dim tmpSize As Size

        With mObj
            ' Position is scaled, then shifted by Xorg/Yorg; the size is only scaled.
            X1 = Xorg + .PL * tmpPageScale
            Y1 = Yorg + .pt * tmpPageScale
            dW = .pW * tmpPageScale
            dH = .pH * tmpPageScale
            txtString = .strText

            fName = GetFontNameArray(.RectFontName)
            fSize = .RectFontSize
            '色の取得
            fColor = retColor(.RectFontColorIndex).ToColor
            '線幅の取得
            m_sngLineWeight = retLineWeight(.LineWeightIndex)
            '線色の取得
            mObjectColor = retColor(.LineColorIndex).ToColor
            m_ObjectPenStyle = .PenStyle
            '背景色の取得
            ICBackColor = retColor(.BackColorIndex)
            ' Bold and underline are OR-ed onto Regular, so both can apply at once.
            If .RectFontBold Then fStyle = fStyle Or FontStyle.Bold
            If .RectULine Then fStyle = fStyle Or FontStyle.Underline
        End With

        '-----------------------------------------------------------
        Pen = New Pen(mObjectColor, m_sngLineWeight)
        SetGDIPlusPenStyle(Pen, m_ObjectPenStyle)

        If mObj.AutoSize Then
            ' Auto-size measures at the scaled font size, floored at 2: size 10 at scale 0.15
            ' gives 1.5, which is raised to 2. The measured size then replaces dW/dH without a
            ' further scale step.
            dblFontSize = mObj.RectFontSize * tmpPageScale
            If dblFontSize < 2 Then dblFontSize = 2
            GetTextBoxSize(mObj, dblFontSize, tmpSize, EnumObjectSelect.mm_TateTextBox)
            dW = tmpSize.Width
            dH = tmpSize.Height
        End If

        tmpRect = New RectangleF(X1, Y1, dW, dH)

        Dim rectG As RectangleF

        rectG = New RectangleF(tmpRect.Left, tmpRect.Top, tmpRect.Width, tmpRect.Height)

        '枠の描画はオリジナルのまま
        DX = m_sngLineWeight * CPointToPixelX / 2
        DY = m_sngLineWeight * CPointToPixelY / 2

        If DX < 1 Then DX = 1
        If DY < 1 Then DY = 1

        rectG.Inflate(DX, DY)

        ' A background lookup of -1 means no fill.
        If ICBackColor <> -1 Then
            bshBrush = GetAlphaBlendSolidBrush(mObj.FlagAlphaBlend, ICBackColor, mObj.AlphaBlendPercent)
            g.FillRectangle(bshBrush, rectG)
            bshBrush.Dispose()
        End If
        If m_ObjectPenStyle <> cPenStyle.mm_PS_NULL Then
            ' CInt rounds each edge to a whole pixel for the outline.
            g.DrawRectangle(Pen, New Rectangle(CInt(rectG.Left), CInt(rectG.Top), CInt(rectG.Width), CInt(rectG.Height)))
        End If

        dblFontSize = fSize * tmpPageScale
        If dblFontSize < 2 Then dblFontSize = 2

        tmpFont = Nothing

        bshTextColor = New SolidBrush(fColor)

        'Tate表示に置き換え
        Select Case mObj.RectAlignH
            Case nAlignH.mm_hLeft
                strFormat.LineAlignment = StringAlignment.Near
            Case nAlignH.mm_hRight
                strFormat.LineAlignment = StringAlignment.Far
            Case nAlignH.mm_Center
                strFormat.LineAlignment = StringAlignment.Center
        End Select

        Select Case mObj.RectAlignV
            Case nAlignV.mm_vUp
                strFormat.Alignment = StringAlignment.Near
            Case nAlignV.mm_vDown
                strFormat.Alignment = StringAlignment.Far
            Case nAlignV.mm_vCenter
                strFormat.Alignment = StringAlignment.Center
        End Select

        strFormat.FormatFlags = StringFormatFlags.DirectionRightToLeft Or StringFormatFlags.DirectionVertical

        ' The "@" prefix selects the Windows vertical form of the font, so full-width glyphs turn
        ' to suit vertical text.
        tmpFont = New Font("@" & fName, dblFontSize, fStyle)

        'yokoのままの表示原点でよい
        If cVB_ReportObject.m_AlphaBlendObjectTarget = cVB_ReportObject.EnumAlphaBlendObjectTarget.MM_Album Then
            ' Text goes into the uninflated rectangle and is drawn only when the alpha-blend
            ' target is MM_Album; otherwise only the frame appears.
            g.DrawString(txtString, tmpFont, bshTextColor, tmpRect, strFormat)
        End If

        strFormat.Dispose()
        tmpFont.Dispose()
        bshTextColor.Dispose()
        Pen.Dispose()

    End Sub

End Module
