' Computes the geometry of a lead's text box: the corners of its rotated background polygon and
' the box corner where the connector line ends, alongside module-level state for lead editing.
' Each calculation takes a rectangle's corner as an offset from the lead's end point (PX2, PY2),
' passes it through RotateXY with the angle from VerifyLeadAngle, and adds the end point back. The
' plain versions use one page scale and cLead's own rectangles. The Virtual versions build the
' rectangle from a hypothetical end point and a measured character cell. The OutPut versions take
' separate X and Y scales and narrow the rectangle to 85 percent of its width.
Option Strict Off
Option Explicit On

Module mLeadObject

    ''' <summary>
    ''' LeadHandlePos below has this type; mm_None is the last member.
    ''' </summary>
    Public Enum EnumLeadHandlePos
        mm_InRegion
        mm_JointStart
        mm_JointMiddle
        mm_JointEnd
        mm_PolyLine
        mm_None
    End Enum

    'Phase
    Public Enum EnumPhase
        ''' <summary>
        ''' mm_Phase1 is pinned to 0, so the phases run from 0 to 3.
        ''' </summary>
        mm_Phase1 = 0
        mm_Phase2
        mm_Phase3
        mm_Phase4
    End Enum

    'LeadClass
    Public Enum EnumTargetLeadClass
        ''' <summary>
        ''' The two targets are 0 and 1, the same index range as colLead and LeadNum below.
        ''' </summary>
        MM_NewLeadClass = 0
        MM_SelectedLeadClass
    End Enum
    Public TargetLeadClass As EnumTargetLeadClass

    'Current Enum
    Public LeadHandlePos As EnumLeadHandlePos

    ''' <summary>
    ''' Three stored points, each paired with a flag that starts as False.
    ''' </summary>
    Public m_LeadX1, m_LeadY1 As Single
    Public m_LeadX2, m_LeadY2 As Single
    Public m_LeadX3, m_LeadY3 As Single
    Public m_FlagLead1 As Boolean = False
    Public m_FlagLead2 As Boolean = False
    Public m_FlagLead3 As Boolean = False

    'add 2006.11.23
    Public colLead(1) As System.Collections.Hashtable
    ''' <summary>
    ''' colLead and LeadNum each have slots 0 and 1. Declaring colLead creates no Hashtable
    ''' instances.
    ''' </summary>
    Public LeadNum(1) As Integer

    'add 2013.2.21
    Private Const VBReportOutPutWidthRatio As Single = 0.85
    'add 2008.7.16 Zalrazo Ver.3.24.03 
    '問題1-1-02　テキストボックスで幅が１文字入らない問題の対応
    '引出線テキストボックスに余白を設定
    'add 2008.7.23
    Private Const TextMargine As Single = 1

    ''' <summary>
    ''' Returns the text-box corner the connector meets, turned about the end point (pX2, pY2). A
    ''' Nothing object exits early and yields the default PointF (0, 0), and empty text yields the
    ''' end point itself.
    ''' </summary>
    Public Function GetEndPointF(ByVal objClass As cLead, ByVal Xorg As Single, ByVal Yorg As Single, ByVal tmpPageScale As Single) As System.Drawing.PointF

        '引き出し線終点の座標取得
        '引き出し線の情報がなければ抜ける
        If objClass Is Nothing Then
            Exit Function
        End If

        Dim lpAngle As Double
        Dim lpRectF As System.Drawing.RectangleF

        Dim pX1, pY1, pX2, pY2 As Single
        Dim pX3, pY3 As Single
        Dim RET As Single

        lpAngle = objClass.Angle

        lpRectF = objClass.GetBoundingRectF(tmpPageScale)

        '引き出し線の実座標
        pX2 = Xorg + (objClass.PX2 * tmpPageScale)
        pY2 = Yorg + (objClass.PY2 * tmpPageScale)

        If Not (objClass.strText = System.String.Empty) Then
            ' The corner is bottom-right when Angle ≤ π/2. Above that it is bottom-left if the
            ' lead line is shown, otherwise bottom-right. This test uses the raw angle, before
            ' VerifyLeadAngle.
            If lpAngle <= (Math.PI / 2) Then
                pX1 = Xorg + lpRectF.Right
                pY1 = Yorg + lpRectF.Bottom
            Else
                If objClass.FlagLineShow Then
                    pX1 = Xorg + lpRectF.Left
                    pY1 = Yorg + lpRectF.Bottom
                Else
                    pX1 = Xorg + lpRectF.Right
                    pY1 = Yorg + lpRectF.Bottom
                End If
            End If
            ' With the line shown and Angle 3π/4, the corner is turned by -π/4 instead.
            lpAngle = VerifyLeadAngle(lpAngle, objClass.FlagLineShow)
            pX3 = pX1 - pX2
            pY3 = pY1 - pY2
            ' RET receives the new X, while pY3 is both the input and the output Y.
            Call mArrowObject.RotateXY(pX3, pY3, lpAngle, RET, pY3)
            '引き出し線矩形始点
            GetEndPointF.X = RET + pX2
            GetEndPointF.Y = pY3 + pY2
        Else
            '引き出し線矩形始点
            GetEndPointF.X = pX2
            GetEndPointF.Y = pY2
        End If
    End Function

    ''' <summary>
    ''' Fills lpPointF(0) to (3) with the text rectangle's corners in the order top-left, top-right,
    ''' bottom-right, bottom-left, each turned about the end point (pX3, pY3). The caller's array
    ''' needs at least four elements.
    ''' </summary>
    Public Sub GetLeadTextBackPolygon(ByVal objClass As cLead, ByVal Xorg As Single, ByVal Yorg As Single, ByVal tmpPageScale As Single, ByRef lpPointF() As System.Drawing.PointF)

        If objClass Is Nothing Then Exit Sub

        Dim lpTextRectF As System.Drawing.RectangleF
        Dim pX1, pY1, pX2, pY2 As Single
        Dim LeadAngle As Double
        Dim pX3, pY3 As Single
        Dim RET As Single
        Dim RETY As Single

        'ビュー上の回転した座標を求める
        LeadAngle = VerifyLeadAngle(objClass.Angle, objClass.FlagLineShow)

        lpTextRectF = objClass.GetTextRectF(tmpPageScale)
        ' Inflate(0, 1) pads the box by one unit above and below only, so a 40-high box becomes 42
        ' with its top moved up by 1.
        lpTextRectF.Inflate(0, 1)
        ' The corners share the end point's shifted space, so subtracting (pX3, pY3) below leaves
        ' pure offsets for RotateXY.
        pX1 = Xorg + lpTextRectF.Left
        pY1 = Yorg + lpTextRectF.Top
        pX2 = Xorg + lpTextRectF.Right
        pY2 = Yorg + lpTextRectF.Bottom

        '記憶域に登録
        pX3 = Xorg + (objClass.PX2 * tmpPageScale)
        pY3 = Yorg + (objClass.PY2 * tmpPageScale)

        '１点目を求める
        Call mArrowObject.RotateXY(pX1 - pX3, pY1 - pY3, LeadAngle, RET, RETY)
        lpPointF(0).X = RET + pX3
        lpPointF(0).Y = RETY + pY3

        Call mArrowObject.RotateXY(pX2 - pX3, pY1 - pY3, LeadAngle, RET, RETY)
        lpPointF(1).X = RET + pX3
        lpPointF(1).Y = RETY + pY3

        Call mArrowObject.RotateXY(pX2 - pX3, pY2 - pY3, LeadAngle, RET, RETY)
        lpPointF(2).X = RET + pX3
        lpPointF(2).Y = RETY + pY3

        Call mArrowObject.RotateXY(pX1 - pX3, pY2 - pY3, LeadAngle, RET, RETY)
        lpPointF(3).X = RET + pX3
        lpPointF(3).Y = RETY + pY3

    End Sub

    '----------------------------------------------------------------------------------------------------
    '引出し線のテキストポリゴンを仮想的に求める関数
    '----------------------------------------------------------------------------------------------------
    Private Function GetVirtualTextRectF(ByVal objClass As cLead, ByVal tmpPageScale As Single, ByVal X2 As Single, ByVal Y2 As Single) As System.Drawing.RectangleF

        '文字列を取得
        Dim maxCol, maxRow As Integer
        ' Builds the box that text would occupy for an end point (X2, Y2): maxCol half-width
        ' columns wide and maxRow rows high. Text made only of LFs has rows but 0 columns and also
        ' returns RectangleF.Empty.
        Call GetLeadMaxRowCol(objClass.strText, maxRow, maxCol)
        '文字列がない場合
        If maxRow = 0 Or maxCol = 0 Then Return System.Drawing.RectangleF.Empty

        Dim emFontWeight As Integer = DRGDefine.FW_NORMAL
        If objClass.RectFontBold Then emFontWeight = DRGDefine.FW_BOLD

        '1文字の大きさを求める
        Dim M2 As System.Drawing.Size
        ' The cell is measured on an HDC borrowed from frmAlbum's Graphics. Finally returns the
        ' HDC even if measuring throws, and Using then disposes the Graphics.
        Using graphics As System.Drawing.Graphics = frmAlbum.CreateGraphics
            Dim hDC As Integer = CType(graphics.GetHdc(), Integer)
            Try
                ' This uses the same scaling and the same floor of 2 as DrawLeadText, so virtual
                ' and drawn boxes share a cell size.
                Dim fSize As Single = objClass.RectFontSize * tmpPageScale
                '２以下に行かないよう制限する 2007.03
                If fSize < 2 Then fSize = 2
                M2 = mLeadDraw.GetCharacterSize(hDC, CInt(fSize), mFontName.GetFontNameArray(objClass.RectFontName), objClass.RectFontBold)
            Finally
                graphics.ReleaseHdc(CType(hDC, IntPtr))
            End Try
        End Using

        Dim tmpTextPointF As System.Drawing.RectangleF
        ' W1, W2 and T are page-scaled here and converted with CMillToPixelX/Y below. W1 is the
        ' gap right of the end point, W2 the gap left of it, and T the gap between the box bottom
        ' and the end point.
        Dim pX3 As Single = objClass.W1 * tmpPageScale
        Dim pX4 As Single = objClass.W2 * tmpPageScale
        Dim pT As Single = objClass.T * tmpPageScale

        ' Example: maxCol 4, maxRow 2 and a 20×22 cell give a 40×44 box. With X2 100 and Y2 200,
        ' and W1 and T converting to 5 and 3, the box spans 105 to 145 across and 153 to 197 down.
        If objClass.FlagLineShow = True Then
            '引き出しあり
            If objClass.Angle <= Math.PI / 2 Then
                tmpTextPointF = New System.Drawing.RectangleF(CSng(X2 + pX3 * cPublicVar.CMillToPixelX), CSng(Y2 - (maxRow * M2.Height + pT * cPublicVar.CMillToPixelY)), CSng(maxCol * M2.Width / 2), CSng(maxRow * M2.Height))
            Else
                ' For angles above π/2 with the line shown, the box sits to the left, its right
                ' edge W2 short of X2.
                tmpTextPointF = New System.Drawing.RectangleF(CSng(X2 - (maxCol * M2.Width / 2 + pX4 * cPublicVar.CMillToPixelX)), CSng(Y2 - (maxRow * M2.Height + pT * cPublicVar.CMillToPixelY)), CSng(maxCol * M2.Width / 2), CSng(maxRow * M2.Height))
            End If
        Else
            '引き出しなし
            tmpTextPointF = New System.Drawing.RectangleF(CSng(X2 + pX3 * cPublicVar.CMillToPixelX), CSng(Y2 - (maxRow * M2.Height + pT * cPublicVar.CMillToPixelY)), CSng(maxCol * M2.Width / 2), CSng(maxRow * M2.Height))
        End If

        Return tmpTextPointF
    End Function

    '----------------------------------------------------------------------------------------------------
    '引出し線のテキストポリゴンを仮想的に求めるサブルーチン
    '----------------------------------------------------------------------------------------------------
    Public Sub GetVirtualLeadTextBackPolygon(ByVal objClass As cLead, ByVal tmpPageScale As Single, ByRef lpPointF() As System.Drawing.PointF, ByVal pX As Single, ByVal pY As Single)

        ' Performs the same corner walk as GetLeadTextBackPolygon, but about (pX, pY) and over the
        ' virtual box, with a fifth point repeating the first. lpPointF therefore needs at least
        ' five elements.
        If objClass Is Nothing Then Exit Sub

        Dim lpTextRectF As System.Drawing.RectangleF
        Dim LeadAngle As Double
        Dim pX1, pY1, pX2, pY2 As Single
        Dim pX4, pY4 As Single
        Dim RET As Single
        Dim RETY As Single

        'ビュー上の回転した座標を求める
        LeadAngle = VerifyLeadAngle(objClass.Angle, objClass.FlagLineShow)

        ' For empty text the box is RectangleF.Empty at (0, 0), so after Inflate its corners are
        ' taken from (0, -1) and (0, 1) rather than near (pX, pY).
        lpTextRectF = GetVirtualTextRectF(objClass, tmpPageScale, pX, pY)
        lpTextRectF.Inflate(0, 1)

        '１点目を求める
        pX1 = lpTextRectF.Left
        pY1 = lpTextRectF.Top
        pX2 = lpTextRectF.Right
        pY2 = lpTextRectF.Bottom

        '記憶域に登録
        pX4 = pX
        pY4 = pY
        Call mArrowObject.RotateXY(pX1 - pX4, pY1 - pY4, LeadAngle, RET, RETY)
        lpPointF(0).X = RET + pX
        lpPointF(0).Y = RETY + pY

        Call mArrowObject.RotateXY(pX2 - pX4, pY1 - pY4, LeadAngle, RET, RETY)
        lpPointF(1).X = RET + pX
        lpPointF(1).Y = RETY + pY

        Call mArrowObject.RotateXY(pX2 - pX4, pY2 - pY4, LeadAngle, RET, RETY)
        lpPointF(2).X = RET + pX
        lpPointF(2).Y = RETY + pY

        Call mArrowObject.RotateXY(pX1 - pX4, pY2 - pY4, LeadAngle, RET, RETY)
        lpPointF(3).X = RET + pX
        lpPointF(3).Y = RETY + pY

        '５点目はループのため１点目と同様のデータ
        lpPointF(4) = lpPointF(0)

    End Sub

    ''' <summary>
    ''' Mirrors GetEndPointF with separate X and Y scales. The bounding rectangle is fetched at
    ''' scale 1, narrowed to 85 percent width from its left edge, and each coordinate is then scaled
    ''' on its own axis.
    ''' </summary>
    Public Function GetOutPutEndPointF(ByVal objClass As cLead, ByVal Xorg As Single, ByVal Yorg As Single, ByVal tmpPageScaleX As Single, ByVal tmpPageScaleY As Single) As System.Drawing.PointF

        '引き出し線終点の座標取得
        '引き出し線の情報がなければ抜ける
        If objClass Is Nothing Then Exit Function

        Dim lpAngle As Double
        Dim lpRectF1, lpRectF2 As System.Drawing.RectangleF

        Dim pX1, pY1, pX2, pY2 As Single
        Dim pX3, pY3 As Single
        Dim RET As Single

        lpAngle = objClass.Angle

        lpRectF1 = objClass.GetBoundingRectF(1)
        ' Example: a rectangle at left 10 and width 100 keeps its left edge at 10, but its right
        ' edge moves from 110 to 95.
        lpRectF2 = New System.Drawing.RectangleF(lpRectF1.Left, lpRectF1.Top, lpRectF1.Width * VBReportOutPutWidthRatio, lpRectF1.Height)
        '引き出し線の実座標
        pX2 = Xorg + (objClass.PX2 * tmpPageScaleX)
        pY2 = Yorg + (objClass.PY2 * tmpPageScaleY)

        If Not (objClass.strText = System.String.Empty) Then
            ' The corner rule differs from GetEndPointF. For Angle > π/2 both branches use the
            ' left edge: bottom-left with the line shown, top-left without it.
            If lpAngle <= (Math.PI / 2) Then
                pX1 = Xorg + (lpRectF2.Right * tmpPageScaleX)
                pY1 = Yorg + (lpRectF2.Bottom * tmpPageScaleY)
            Else
                If objClass.FlagLineShow Then
                    pX1 = Xorg + (lpRectF2.Left * tmpPageScaleX)
                    pY1 = Yorg + (lpRectF2.Bottom * tmpPageScaleY)
                Else
                    pX1 = Xorg + (lpRectF2.Left * tmpPageScaleX)
                    pY1 = Yorg + (lpRectF2.Top * tmpPageScaleY)
                End If
            End If
            lpAngle = VerifyLeadAngle(lpAngle, objClass.FlagLineShow)
            pX3 = pX1 - pX2
            pY3 = pY1 - pY2
            Call mArrowObject.RotateXY(pX3, pY3, lpAngle, RET, pY3)
            '引き出し線矩形始点
            GetOutPutEndPointF.X = RET + pX2
            GetOutPutEndPointF.Y = pY3 + pY2
        Else
            '引き出し線矩形始点
            GetOutPutEndPointF.X = pX2
            GetOutPutEndPointF.Y = pY2
        End If

    End Function

    ''' <summary>
    ''' Builds the four-corner output polygon. The unscaled text rectangle is padded by 1 on every
    ''' side, narrowed to 85 percent width, scaled per axis, then turned about the end point.
    ''' lpPointF needs four elements.
    ''' </summary>
    Public Sub GetOutPutLeadTextBackPolygon(ByVal objClass As cLead, ByVal Xorg As Single, ByVal Yorg As Single, ByVal tmpPageScaleX As Single, ByVal tmpPageScaleY As Single, ByRef lpPointF() As System.Drawing.PointF)

        If objClass Is Nothing Then Exit Sub

        Dim lpTextRectF, lpTextRectF2 As System.Drawing.RectangleF
        Dim pX1, pY1, pX2, pY2 As Single
        Dim LeadAngle As Double
        Dim pX3, pY3 As Single
        Dim RET As Single
        Dim RETY As Single

        'ビュー上の回転した座標を求める
        LeadAngle = VerifyLeadAngle(objClass.Angle, objClass.FlagLineShow)

        lpTextRectF = objClass.GetTextRectF(1)
        lpTextRectF.Inflate(1, 1)

        ' Padding happens before narrowing, so a width of 100 becomes 102 and then 86.7, with the
        ' left edge at the original left minus 1.
        lpTextRectF2 = New System.Drawing.RectangleF(lpTextRectF.Left, lpTextRectF.Top, lpTextRectF.Width * VBReportOutPutWidthRatio, lpTextRectF.Height)

        pX1 = Xorg + (lpTextRectF2.Left * tmpPageScaleX)
        pY1 = Yorg + (lpTextRectF2.Top * tmpPageScaleY)
        pX2 = Xorg + (lpTextRectF2.Right * tmpPageScaleX)
        pY2 = Yorg + (lpTextRectF2.Bottom * tmpPageScaleY)

        '記憶域に登録
        pX3 = Xorg + (objClass.PX2 * tmpPageScaleX)
        pY3 = Yorg + (objClass.PY2 * tmpPageScaleY)

        '１点目を求める
        Call mArrowObject.RotateXY(pX1 - pX3, pY1 - pY3, LeadAngle, RET, RETY)
        lpPointF(0).X = RET + pX3
        lpPointF(0).Y = RETY + pY3

        Call mArrowObject.RotateXY(pX2 - pX3, pY1 - pY3, LeadAngle, RET, RETY)
        lpPointF(1).X = RET + pX3
        lpPointF(1).Y = RETY + pY3

        Call mArrowObject.RotateXY(pX2 - pX3, pY2 - pY3, LeadAngle, RET, RETY)
        lpPointF(2).X = RET + pX3
        lpPointF(2).Y = RETY + pY3

        Call mArrowObject.RotateXY(pX1 - pX3, pY2 - pY3, LeadAngle, RET, RETY)
        lpPointF(3).X = RET + pX3
        lpPointF(3).Y = RETY + pY3

    End Sub

    'add 2013.2.13
    Public Function VerifyLeadAngle(Angle As Double, FlagLineShow As Boolean) As Double
        '引き出し線あり、３点目がめり込む場合は角度補正
        If FlagLineShow Then
            ' With the lead line shown, angles above π/2 are reduced by π, so 3π/4 becomes -π/4.
            ' At π/2 or below, or without the line, the angle passes through unchanged. Text
            ' placement, the mask polygons and the connector corner all take their angle from
            ' here.
            If Angle > (Math.PI / 2) Then
                VerifyLeadAngle = Angle - Math.PI
            Else
                VerifyLeadAngle = Angle
            End If
        Else
            VerifyLeadAngle = Angle
        End If
    End Function

End Module
