' 代役: 外部のタブ部品 System.Windows.Forms.CustomTabControl（TabStyle と DisplayStyleProvider を含む）
' TabControl に表示スタイルと色・寸法の設定を持たせ、タブは地の色・斜めの枠・文字だけを自分で描く
' （閉じるボタン・フォーカス枠・ホットトラック・画像・不透明度は描かない）
Imports System.Drawing.Drawing2D

Namespace System.Windows.Forms

    Public Enum TabStyle
        Angled
    End Enum

    ' タブの見た目の設定
    Public Class TabStyleProvider
        Public Property BorderColor As Color
        Public Property BorderColorHot As Color
        Public Property BorderColorSelected As Color
        Public Property CloserColor As Color
        Public Property CloserColorActive As Color
        Public Property FocusColor As Color
        Public Property FocusTrack As Boolean
        Public Property HotTrack As Boolean
        Public Property ImageAlign As ContentAlignment
        Public Property Opacity As Single
        Public Property Overlap As Integer
        Public Property Padding As Size
        Public Property Radius As Integer
        Public Property TabBackColor As Color
        Public Property TabColorDark As Color
        Public Property TabColorLight As Color
        Public Property TextColor As Color
        Public Property TextColorDisabled As Color
        Public Property TextColorSelected As Color
    End Class

    Public Class CustomTabControl
        Inherits TabControl

        ''' <summary>
        ''' Here DisplayStyle only stores the value, and the provider's colours start as
        ''' Color.Empty, which fills transparent. The library instead builds a style provider with
        ''' its own default colours when DisplayStyle is set, and it offers more styles than Angled.
        ''' </summary>
        Public Property DisplayStyle As TabStyle
        Public ReadOnly Property DisplayStyleProvider As New TabStyleProvider

        Public Sub New()
            DrawMode = TabDrawMode.OwnerDrawFixed
        End Sub

        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            Dim st As TabStyleProvider = DisplayStyleProvider
            Dim rc As Rectangle = e.Bounds
            If e.Index < 0 Or rc.Width <= 1 Or rc.Height <= 1 Then Exit Sub
            Dim selected As Boolean = (e.Index = SelectedIndex)

            ' ページから遠い側の辺を Overlap だけ狭めた台形（Angled）
            Dim d As Integer = Math.Min(st.Overlap, rc.Width \ 4)
            Dim pts() As Point
            If Alignment = TabAlignment.Bottom Then
                pts = {New Point(rc.Left, rc.Top), New Point(rc.Right - 1, rc.Top),
                       New Point(rc.Right - 1 - d, rc.Bottom - 1), New Point(rc.Left + d, rc.Bottom - 1)}
            Else
                pts = {New Point(rc.Left + d, rc.Top), New Point(rc.Right - 1 - d, rc.Top),
                       New Point(rc.Right - 1, rc.Bottom - 1), New Point(rc.Left, rc.Bottom - 1)}
            End If

            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            If selected Then
                Using br As New SolidBrush(st.TabBackColor)
                    e.Graphics.FillPolygon(br, pts)
                End Using
            Else
                Using br As New LinearGradientBrush(rc, st.TabColorLight, st.TabColorDark, LinearGradientMode.Vertical)
                    e.Graphics.FillPolygon(br, pts)
                End Using
            End If
            Using pn As New Pen(If(selected, st.BorderColorSelected, st.BorderColor))
                e.Graphics.DrawPolygon(pn, pts)
            End Using

            Dim foreColor As Color
            If Not Enabled Then
                foreColor = st.TextColorDisabled
            ElseIf selected Then
                foreColor = st.TextColorSelected
            Else
                foreColor = st.TextColor
            End If
            TextRenderer.DrawText(e.Graphics, TabPages(e.Index).Text, Font, rc, foreColor,
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis)
        End Sub

    End Class

End Namespace
