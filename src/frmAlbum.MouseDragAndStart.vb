' Handles the album form's mouse input, page painting, startup and shutdown. Wheel events on the
' page background go through AlbumMouseWheel, which uses the Ctrl, Shift or plain binding to
' scale, turn pages or scroll. The page stripes and page panels switch between Hand and Default
' cursors according to layout, page position and whether the pointer is over a page margin. Load
' runs a long, ordered setup: it checks libraries, starts an asynchronous update-info download,
' restores the window bounds and detects an album file given on the command line. FormClosing
' saves geometry and options to a Shift_JIS settings file, and FormClosed releases resources and
' closes the other forms.
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Net


Partial Public Class frmAlbum
    Inherits System.Windows.Forms.Form

    '##2010/03/04追加-修正 =====ここから=====

    '##2010/03/04追加-修正 =====ここまで=====
    '##2011/03/02追加-修正 =====ここから=====
    '起動のタイミングの都合上必要のため追加
    '##2011/03/02追加-修正 =====ここまで=====

    '##2011/03/02追加-修正 =====ここから=====
    '-------------------------------------------------------------------------------
    '   Album フォームのマウスムーブ
    '
    '   引数    sender: オブジェクト
    '           e:      イベント変数
    '-------------------------------------------------------------------------------
    Private Sub PageBackPanel_MouseMove(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles PageBackPanel.MouseMove
        ' Mouse moves that arrive before the form has been shown are ignored, so page panels that
        ' are not built yet are never touched.
        If Me.FlagFormShown = False Then Exit Sub
        ' In the two double-page layouts, moving onto the background resets both page panels to
        ' the Default cursor, so a Hand cursor set by PagePanel_MouseMove is not kept for the next
        ' time the pointer enters a page. In other layouts the cursors are left unchanged.
        If (LayoutType = LayoutPage.Single_DoublePage Or LayoutType = LayoutPage.DoublePage) _
            AndAlso PagePanel(0) IsNot Nothing Then
            PagePanel(0).Cursor = Cursors.Default
            If PagePanel(1) IsNot Nothing Then
                PagePanel(1).Cursor = Cursors.Default
            End If
        End If
    End Sub
    '##2011/03/02追加-修正 =====ここまで=====

    '-------------------------------------------------------------------------------
    '   カーソルカーソル移動させてマウスホイールイベントを引き起こす
    '
    '   引数    sender: オブジェクト
    '           e:      イベント変数
    '-------------------------------------------------------------------------------
    Private Sub PageBackPanel_MouseWheel(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles PageBackPanel.MouseWheel
        ' Only the wheel amount is passed on; AlbumMouseWheel reads the modifier keys itself when
        ' it runs.
        AlbumMouseWheel(e.Delta)
    End Sub

    '-------------------------------------------------------------------------------
    '   マウスホイールでの縮小・拡大処理あるいはページめくり処理
    '-------------------------------------------------------------------------------
    Private Sub PagePanel_MouseWheel(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    '-------------------------------------------------------------------------------
    '   マウスホイールでの縮小・拡大処理あるいはページめくり処理(save)
    '
    '   引数    Delta:  ホイールの動量
    '-------------------------------------------------------------------------------
    Public Sub AlbumMouseWheel(ByVal Delta As Single)
        ' The modifier keys are sampled at the moment of the call, so a key pressed or released
        ' during the wheel gesture takes effect on the next notch.
        Dim keyD As Keys

        ' Ctrl is tested first and every branch of its Select either exits or jumps to a handler,
        ' so with Ctrl+Shift held only the Ctrl binding is used. The Shift binding applies only
        ' without Ctrl, and the plain binding only when neither key is down.
        keyD = Control.ModifierKeys

        'ctrlキー優先
        If (keyD And Keys.Control) Then
            Select Case cPublicVar.m_AlbumCtrlWheel
                Case EnumWheelKind.MM_None
                    Exit Sub
                Case EnumWheelKind.MM_PicPageMove
                    GoTo WheelPageMove
                Case EnumWheelKind.MM_PicScale
                    GoTo WheelScale
                Case EnumWheelKind.MM_TateScroll
                    GoTo WheelScroll
                Case Else
                    Exit Sub
            End Select
        End If
        If (keyD And Keys.Shift) Then
            Select Case cPublicVar.m_AlbumShiftWheel
                Case EnumWheelKind.MM_None
                    Exit Sub
                Case EnumWheelKind.MM_PicPageMove
                    GoTo WheelPageMove
                Case EnumWheelKind.MM_PicScale
                    GoTo WheelScale
                Case EnumWheelKind.MM_TateScroll
                    GoTo WheelScroll
                Case Else
                    Exit Sub
            End Select
        Else
            Select Case cPublicVar.m_AlbumWheel
                Case EnumWheelKind.MM_None
                    Exit Sub
                Case EnumWheelKind.MM_PicPageMove
                    GoTo WheelPageMove
                Case EnumWheelKind.MM_PicScale
                    GoTo WheelScale
                Case EnumWheelKind.MM_TateScroll
                    GoTo WheelScroll
                Case Else
                    Exit Sub
            End Select

        End If

        Exit Sub

WheelScale:
        ' With the direction flag False the sign is flipped before the test; for example a Delta
        ' of -120 becomes 120 and clicks 縮小ToolStripButton1. A button that is not visible is never
        ' clicked, so that wheel notch does nothing.
        If cPublicVar.m_FlagPicScaleWheelDirection = False Then Delta *= -1
        If Delta > 0 Then
            If 縮小ToolStripButton1.Visible = True Then
                縮小ToolStripButton1.PerformClick()
            Else
                If 縮小ToolStripButton1.Visible = True Then
                    縮小ToolStripButton1.PerformClick()
                End If
            End If
        Else
            If 拡大ToolStripButton1.Visible = True Then
                拡大ToolStripButton1.PerformClick()
            Else
                If 拡大ToolStripButton1.Visible = True Then
                    拡大ToolStripButton1.PerformClick()
                End If
            End If
        End If
        Exit Sub

WheelPageMove:
        ' Here the flag must be True to keep the raw sign: with True, a Delta of 120 stays
        ' positive and calls PageBackward, and -120 calls PageForward; with False the two are
        ' swapped.
        If cPublicVar.m_FlagPageMoveWheelDirection = False Then Delta *= -1
        If Delta > 0 Then   'back
            PageBackward()
        Else                'forward
            PageForward()
        End If
        Exit Sub

WheelScroll:
        ' Scrolling ignores both direction flags. A positive Delta moves up by m_PageVScrollValue
        ' and a negative Delta moves down. Nothing happens while VScroll2 is hidden.
        With VScroll2
            If VScroll2.Visible Then
                If Delta > 0 Then
                    ' When the value would drop below Minimum, it is clamped to Minimum instead.
                    If .Value - m_PageVScrollValue >= .Minimum Then
                        .Value -= m_PageVScrollValue
                    Else
                        .Value = .Minimum
                    End If
                Else
                    ' Maximum - LargeChange + 1 is the highest value a user can reach by dragging
                    ' the thumb, so it is used as the limit. Example: with Minimum 0, Maximum 109,
                    ' LargeChange 10, a step of 20 and Value 85, 105 is not below 100, so Value
                    ' becomes 100.
                    If .Value + m_PageVScrollValue < .Maximum - .LargeChange + 1 Then
                        .Value += m_PageVScrollValue
                    Else
                        .Value = .Maximum - .LargeChange + 1
                    End If
                End If
            End If
        End With
    End Sub

    '-------------------------------------------------------------------------------
    '   クリックされたページストライプがどちら側かを見分けてページをめくる
    '-------------------------------------------------------------------------------
    Private Sub PageStripe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The stripe's Tag chooses the direction: 0 turns back and 1 turns forward. Any other Tag
        ' value does nothing.
        Dim flg As Integer = CInt(CType(sender, PictureBox).Tag)
        Select Case flg
            Case 0
                PageBackward()
            Case 1
                PageForward()
        End Select
    End Sub

    '-------------------------------------------------------------------------------
    '   ページストライプ上のカーソルを設定する
    '-------------------------------------------------------------------------------
    Private Sub PageStripe_MouseMove(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The Tag also indexes PageStripe, so each stripe sets only its own cursor.
        Dim flg As Integer = CInt(CType(sender, PictureBox).Tag)

        If (LayoutType = LayoutPage.Single_DoublePage Or LayoutType = LayoutPage.DoublePage) Then
            ' When the left page number is one below the total, the spread shows the last pages.
            ' The forward stripe (Tag 1) then gets the Default cursor and the back stripe keeps
            ' Hand. In all other positions both stripes show Hand.
            If m_PageNumL = m_TotalpageNum - 1 Then
                If flg = 1 Then
                    PageStripe(flg).Cursor = Cursors.Default
                Else
                    PageStripe(flg).Cursor = Cursors.Hand
                End If
            Else
                PageStripe(flg).Cursor = Cursors.Hand
            End If
        Else
            PageStripe(flg).Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Sets a page panel's cursor to Hand when the pointer is in the page's margin band and to
    ''' Default when it is over the inner content area. The decision uses the same margins, paper
    ''' index and PageScale as the page drawing. Single-page layouts are not handled here and their
    ''' cursors are left as they are.
    ''' </summary>
    Private Sub PagePanel_MouseMove(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim pfrmto As PanelEx
        Dim ff As Integer
        Dim pdcp_l, pdcp_t, pdcp_b, pdcp_r As Single
        Dim pdc_w, pdc_h As Single
        Dim k As Integer
        Dim ss As Single
        Dim Xa, Ya As Single
        Dim Mouse As MouseButtons
        Dim flgs As Boolean

        pfrmto = CType(sender, PanelEx)
        ff = CInt(pfrmto.Tag)
        Xa = e.X
        Ya = e.Y
        Mouse = e.Button

        ' flgs records whether this panel may show Hand at all. DoublePage always allows it. In
        ' Single_DoublePage, the left panel of the first spread never does, and neither does the
        ' right panel when the album has exactly 2 pages. On the spread where the left page is the
        ' total minus one, only the left panel does, and on every other spread both panels do.
        If (LayoutType = LayoutPage.Single_DoublePage Or LayoutType = LayoutPage.DoublePage) Then
            flgs = False

            If LayoutType = LayoutPage.Single_DoublePage Then
                If m_PageNumL = 1 Then
                    If ff = 0 Then
                        flgs = False
                    Else
                        If m_TotalpageNum = 2 Then
                            flgs = False
                        Else
                            flgs = True
                        End If
                    End If
                Else
                    If m_PageNumL = m_TotalpageNum Then
                        flgs = True
                    Else
                        If m_PageNumL = m_TotalpageNum - 1 Then
                            If ff = 0 Then
                                flgs = True
                            Else
                                flgs = False
                            End If
                        Else
                            flgs = True
                        End If
                    End If

                End If
            Else
                flgs = True
            End If

            If flgs Then
                ' The margins are stored in millimetres for each paper type and converted to
                ' pixels at the current scale. Example: Lmargin(k) = 10, CMillToPixelX = 4 and
                ' PageScale = 0.5 give a 20-pixel inset.
                k = cPublicVar.m_FlagSelectedPaper
                ss = PageScale
                If ff = 0 Then
                    ' For the left page, the page attribute from GetFlagTY selects the
                    ' orientation. A value of 0 swaps the left and right margins; any other value
                    ' keeps left and right and swaps top and bottom. The right page always uses
                    ' the margins unswapped.
                    If cPageAttribute.GetFlagTY(m_PageNumL + ff) = 0 Then

                        pdcp_l = Rmargin(k) * cPublicVar.CMillToPixelX * ss
                        pdcp_r = Lmargin(k) * cPublicVar.CMillToPixelX * ss
                        pdcp_t = Umargin(k) * cPublicVar.CMillToPixelY * ss
                        pdcp_b = Dmargin(k) * cPublicVar.CMillToPixelY * ss
                    Else
                        pdcp_l = Lmargin(k) * cPublicVar.CMillToPixelX * ss
                        pdcp_r = Rmargin(k) * cPublicVar.CMillToPixelX * ss
                        pdcp_t = Dmargin(k) * cPublicVar.CMillToPixelY * ss
                        pdcp_b = Umargin(k) * cPublicVar.CMillToPixelY * ss
                    End If
                Else
                    pdcp_l = Lmargin(k) * cPublicVar.CMillToPixelX * ss
                    pdcp_r = Rmargin(k) * cPublicVar.CMillToPixelX * ss
                    pdcp_t = Umargin(k) * cPublicVar.CMillToPixelY * ss
                    pdcp_b = Dmargin(k) * cPublicVar.CMillToPixelY * ss
                End If

                ' The client size is already scaled, so the inner rectangle is the client area
                ' minus the four pixel insets, rounded to whole pixels by CInt.
                pdc_w = CSng(PagePanel(ff).ClientRectangle.Width)
                pdc_h = CSng(PagePanel(ff).ClientRectangle.Height)

                'テンポラリ矩形の大きさを作って保持
                Dim bounds As New Rectangle( _
                    CInt(pdcp_l), _
                    CInt(pdcp_t), _
                    CInt(pdc_w - pdcp_l - pdcp_r), _
                    CInt(pdc_h - pdcp_t - pdcp_b))

                '指定した点がRectangleの矩形の範囲内にあるかどうかを調べる
                If bounds.Contains(CInt(Xa), CInt(Ya)) Then
                    PagePanel(ff).Cursor = Cursors.Default
                    Exit Sub
                Else
                    PagePanel(ff).Cursor = Cursors.Hand
                End If
            Else
                PagePanel(ff).Cursor = Cursors.Default
            End If
        End If

    End Sub

    Private Sub PagePanel_MouseUp(ByVal sender As Object, _
         ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    ''' <summary>
    ''' The Tag identifies the panel: 0 is the left page and 1 is the right page. The drawing order
    ''' matters because each step paints over the previous one: background first, then angle, page
    ''' numbers and binding holes.
    ''' </summary>
    Private Sub PagePanel_Paint(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim pfrmto As PanelEx
        Dim ff As Integer

        pfrmto = CType(sender, PanelEx)
        ff = CInt(pfrmto.Tag)

        DrawPagePanelBackImage(e.Graphics, ff)      'パネルに背景を設定
        DrawAlbumAngle(e.Graphics, ff)
        If m_FlagShowNumber Then        'ページ番号を表示
            If ff = 0 Then
                ' The left panel shows m_PageNumL and the right panel shows m_PageNumL + 1, so one
                ' number drives both sides of the spread.
                PageNumDrawL(ff, e.Graphics, m_PageNumL, PageScale)
            Else
                PageNumDrawR(ff, e.Graphics, m_PageNumL + 1, PageScale)
            End If
        End If

        ' The round binding holes are drawn only in the DoublePage layout, on the matching side of
        ' each page.
        If LayoutType = LayoutPage.DoublePage Then
            If ff = 0 Then
                RoundHoleDrawL(e.Graphics, PageScale)
            Else
                RoundHoleDrawR(e.Graphics, PageScale)
            End If
        End If

    End Sub

    Private Sub PagePanel_DragDrop(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.DragEventArgs)
    End Sub

    ''' <summary>
    ''' Cleanup after the album closes: dispose the print preview, free the bitmaps and the GDI
    ''' bitmap handle, reset the header and footer logos, then close the remaining forms. Any
    ''' exception is swallowed, and it also skips every cleanup step after the one that failed.
    ''' </summary>
    Private Sub frmAlbum_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) _
        Handles Me.FormClosed
        Dim i As Integer
        Dim frmto As Form

        Try
            'アルバムを閉じる時　一応、印刷プレビューも閉じる
            If Not cPrinterSetting.PrintPreviewForm Is Nothing Then
                cPrinterSetting.PrintPreviewForm.Dispose()
            End If
            ' The reference is cleared even when no preview existed, so later code sees Nothing
            ' rather than a disposed form.
            cPrinterSetting.PrintPreviewForm = Nothing

            '2010/02/16　変更 ========== Start =========================================
            mFileOpenNew.DeleteAllBitmap()
            '2010/02/16　変更 ========== End =========================================

            If hPagePictBitmap Then
                ' DeleteObject is called only when the handle is non-zero.
                DeleteObject(hPagePictBitmap)
            End If
            ResetHeaderFooterLogo()

            ' The loop runs from the last index down to 0 because closing a form removes it from
            ' Application.OpenForms. Counting down keeps the indices still to be visited valid.
            For i = Application.OpenForms.Count - 1 To 0 Step -1
                frmto = Application.OpenForms.Item(i)
                ' Only the form whose Name is "Thumbnail" is left open.
                If frmto.Name <> "Thumbnail" Then
                    frmto.Close()
                End If
            Next

        Catch
        End Try

    End Sub

    Private Sub PagePanel_DragOver(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.DragEventArgs)
    End Sub

    Private Sub PagePanel_DragEnter(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.DragEventArgs)
    End Sub

    Private Sub PagePanel_DragLeave(ByVal sender As Object, _
        ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Saves the window geometry and the options to a settings file before the form closes. The
    ''' order of the writes below is the file's only layout, because each value is identified solely
    ''' by its line position.
    ''' </summary>
    Private Sub frmAlbum_FormClosing(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim obj As StreamWriter = Nothing
        Dim PicTempString As String
        Dim SetFolder As String

        '##2010/09/07追加-修正 =====ここから=====
        If Not Me.WindowState = FormWindowState.Minimized Then
            ' A minimized state is never stored, so the next start restores Normal or Maximized
            ' rather than minimized.
            cPublicVar.m_AlbumWindowState = Me.WindowState
        End If
        '##2010/09/07追加-修正 =====ここまで=====
        ' X11 の Mono は ResizeEnd を出さない（Album_ResizeEnd が位置と大きさを取らない）ので、通常表示の時はここで取る
        If Me.WindowState = FormWindowState.Normal Then
            ' The bounds are captured only in the Normal state, so a maximized window keeps its
            ' last normal-size bounds for restoring.
            cPublicVar.m_AlbumLeft = Me.Left
            cPublicVar.m_AlbumTop = Me.Top
            cPublicVar.m_AlbumWidth = Me.Width
            cPublicVar.m_AlbumHeight = Me.Height
        End If

        ' The registry entry is removed here only when an album path is set; the unconditional
        ' call at the end of the method also removes it.
        If cPublicVar.m_AlbumPath <> String.Empty Then
            cRegisterAlbum.DeleteRegAlbumDataName()     'アプリケーションが正常終了していることにする
        End If

        '##2010/07/21追加 =====ここから(1行)=====
        SetFolder = GetSettingFileFolderPath()

        ' If the settings folder cannot be created, the method returns at once. This skips the
        ' file write and the final registry call, but the form still closes.
        If Not My.Computer.FileSystem.DirectoryExists(SetFolder) Then
            Try
                My.Computer.FileSystem.CreateDirectory(SetFolder)
            Catch
                Exit Sub
            End Try
        End If
        SetFolder = SetFolder & cPublicVar.m_strPathSeparatorChar
        ' SetFolder now ends with the separator, so the file name is appended directly.
        PicTempString = SetFolder & "IxvoRiaOption.ini"

        Try
            ' False overwrites the previous file completely. Shift_JIS is used, so any path text
            ' written here must be representable in that encoding.
            obj = New StreamWriter(PicTempString, False, System.Text.Encoding.GetEncoding("shift_jis"))
            With obj
                .WriteLine(NewVersion)
                .WriteLine(CInt(cPublicVar.m_AlbumWindowState).ToString)
                .WriteLine(cPublicVar.m_AlbumLeft.ToString)
                .WriteLine(cPublicVar.m_AlbumTop.ToString)
                .WriteLine(cPublicVar.m_AlbumWidth.ToString)
                .WriteLine(cPublicVar.m_AlbumHeight.ToString)

                .WriteLine(CheckstrText(cPublicVar.m_ExcelSaveFolderPath))
                ' The separator lines around each folder path mark where free-text values sit
                ' between the fixed lines.
                .WriteLine("###############")
                '下記のように文字列の間に空白行を入れることで将来追加された場合にも入れ替えれる
                .WriteLine(CheckstrText(cPublicVar.m_AlbumFolderPath))
                .WriteLine("###############")

                .WriteLine(cPublicVar.m_FlagExcelOpen.ToString)
                .WriteLine(cPublicVar.m_FlagNetworkAvailableNoticeShow.ToString)
                .WriteLine(cVB_ReportObject.m_PaperPrinterAlphaBlendAdjust.ToString)  '再印刷用　アルファブレンド調整項目の初期値
                .WriteLine(cVB_ReportObject.m_PDFPrinterAlphaBlendAdjust.ToString)  'ＰＤＦ出力用　アルファブレンド調整項目の初期値
                .WriteLine(cVB_ReportObject.m_ExcelSaveAlphaBlendAdjust.ToString) 'エクセル保存用　アルファブレンド調整項目の初期値
                .WriteLine(cPublicVar.m_FlagExcelSaveAsJPEG.ToString)
                .WriteLine(cPrinterSetting.m_FileSizeValue.ToString)
                .WriteLine(CInt(cPublicVar.m_ExcelSaveCommentType).ToString)
                .WriteLine(cPublicVar.m_FlagExcelSaveCommentMargine.ToString)

                .Close()
                ' Clearing obj after a successful Close stops the Catch block from closing it a
                ' second time.
                obj = Nothing
            End With
        Catch
            ' On a write failure the partly written file is closed and kept. Values after the
            ' failing line are missing from it.
            If Not obj Is Nothing Then
                obj.Close()
            End If
        End Try
        '##2010/07/21追加 ==== ここまで =====

        cRegisterAlbum.DeleteRegAlbumDataName()     'アプリケーションが正常終了していることにする

    End Sub

    ''' <summary>
    ''' Derives horizontal and vertical scale factors from the primary screen's pixel size only;
    ''' other monitors are not considered.
    ''' </summary>
    Private Sub SetScreenResolution()
        Dim ScWidth, ScHeight As Integer

        ScWidth = Screen.PrimaryScreen.Bounds.Width
        ScHeight = Screen.PrimaryScreen.Bounds.Height

        ' Both factors start at 1, so a width that matches no Case keeps 1. For example, a
        ' 1200-pixel-wide screen gives m_SCX 1, while 1152 gives 0.9 and 1024 gives 0.8.
        m_SCX = 1
        m_SCY = 1
        Select Case ScWidth
            Case Is >= 1280
                m_SCX = 1.0!
            Case 1152
                m_SCX = 0.9!
            Case 800, 1024
                m_SCX = 0.8!
        End Select

        ' Heights are scaled against 1024. For example, a 1600×900 screen gives m_SCX 1.0 and
        ' m_SCY 0.87890625, and a 768-pixel height falls to the Else value 0.75.
        Select Case ScHeight
            Case Is >= 1024
                m_SCY = 1.0!
                'WSXGA+
            Case 1050
                m_SCY = 1.02539062! '1050/1024
                'WXGA+
            Case 960
                m_SCY = 0.9375! '960/1024
                'WXGA+
            Case 900
                m_SCY = 0.87890625! '900/1024
            Case 864
                m_SCY = 0.84375! '864/1024
                'XGA
            Case 800
                m_SCY = 0.78125! '800/1024
            Case Else
                m_SCY = 0.75!
        End Select
    End Sub

    ''' <summary>
    ''' Startup setup. The order is needed because later steps use earlier results: the tab count
    ''' before ReDim mP, the folder names and album path before the settings routines, and the saved
    ''' bounds before SetBounds.
    ''' </summary>
    Private Sub frmAlbum_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim BMSG As String
        Dim MSGLib1 As String
        Dim MSGLib2 As String
        Dim MSGLib3 As String

        ' The main panels stay hidden during setup so a half-built layout is never drawn.
        LabelAlbumData.Visible = False
        LabelGroupName.Visible = False
        PageBackPanel.Visible = False
        PanelButton1.Visible = False

        m_FlagPageSlideBarShow = True

        'スクロールバーを次のColumn、Pageに
        VScroll2.Parent = PanelRight
        HScroll2.Parent = PageBackPanel

        ' The hidden RichTextBoxEx is added to the form's Controls so it has a parent window, even
        ' though it is never shown.
        rtb = New RichTextBoxEx
        Me.Controls.Add(rtb)
        rtb.Visible = False

        '##2009/10/06追加　======ここから=====
        '##dllが存在するかの確認メッセージ
        '##　ユーザーアカウント制御によりメッセージが出ないみたいです(2009/10/06)
        MSGLib1 = "アプリケーションフォルダ内に""""albumjpegNET1.dll""""が存在しない可能性がありますので" & vbCrLf & _
            "JPEG画像を表示できません。"
        MSGLib2 = "アプリケーションフォルダ内に""""albumtif.dll""""が存在しない可能性があります。"
        MSGLib3 = "アプリケーションフォルダ内に""""albumpng.dll""""が存在しない可能性があります。"
        BMSG = "エラー!。必要なライブラリが一部みつからないためプログラムを起動できません。問題の解決のため、setup.exeを起動してプログラムを「修復」することを強くお勧めします。"
        '##2009/10/06追加　======ここまで======

        Opacity = 100
        ' The global exception handlers are attached early, so failures in the rest of Load reach
        ' them.
        AddHandler Application.ThreadException, AddressOf Application_ThreadException
        AddHandler System.AppDomain.CurrentDomain.UnhandledException, AddressOf CurrentDomain_UnhandledException

        LabelAlbumData.Parent = PageBackPanel
        LabelGroupName.Parent = PageBackPanel

        SetLabelAlbumDataText(LabelAlbumData, String.Empty)

        m_AlbumTabIndex = 0
        emOldAlbumTabIndex = m_AlbumTabIndex
        ' mP is resized with Preserve to m_AlbumTabNum - 1, which is its upper bound, giving one
        ' entry for each of the 10 tabs.
        m_AlbumTabNum = 10      'タブの数は10

        SetScreenResolution()   '画面解像度による設定
        ReDim Preserve mP(m_AlbumTabNum - 1)
        ResetmP()

        mnuFile.Visible = True
        ' These folder names are relative and each ends with the separator, so callers can append
        ' a file name or join them to a base path directly.
        MamezuFolder = "illust" & m_strPathSeparatorChar '見本図フォルダパス設定
        MamezuWorkFolder = "work" & m_strPathSeparatorChar  '見本図ワークフォルダパス設定
        TempCopyReNameFolderName = "TempCopyReName" & m_strPathSeparatorChar 'テンポラリコピーフォルダパス設定
        ClipFolder = "clipboard" & m_strPathSeparatorChar   'クリップボードイメージフォルダパス設定
        HeaderLogoFolder = "logo" & m_strPathSeparatorChar & "headerlogo" & m_strPathSeparatorChar
        FooterLogoFolder = "logo" & m_strPathSeparatorChar & "footerlogo" & m_strPathSeparatorChar
        RegDecorativeFrameFolder = "regframe" & m_strPathSeparatorChar
        DecorativeFrameFolder = "frame" & m_strPathSeparatorChar
        RegCoverLogoFolder = "logo" & m_strPathSeparatorChar & "regcoverlogo" & m_strPathSeparatorChar
        CoverLogoFolder = "logo" & m_strPathSeparatorChar & "coverlogo" & m_strPathSeparatorChar

        m_ExcelVersion = GetExcelVersion()      'Excelのバージョンを取得

        '##2010/03/04追加-修正 =====ここから=====
        'Reportテスト用DLLが存在するかどうかを判定
        FlagVBReportDLLExist = True
        ' A missing report DLL is fatal: the splash screen is closed first so the warning is not
        ' hidden behind it.
        If IsVBReportDllExists() = False Then
            FlagVBReportDLLExist = False
            If m_FlagfrmSplashShow Then
                frmSplash.Close()
                m_FlagfrmSplashShow = False

            End If
            MessageBox.Show(BMSG, "IxvoRia", _
            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Application.Exit returns to this method, so Load stops here.
            Application.Exit()
            Exit Sub
        End If
        '##2010/03/04追加-修正 =====ここまで=====

        KeyPreview = True

        Dim strPath As String
        strPath = My.Application.Info.DirectoryPath
        '▼2010/01/27追加 =====ここから=====
        'パスの最後に「\」がない時の対応処理
        If strPath.Substring(strPath.Length - 1, 1) <> m_strPathSeparatorChar Then
            strPath = strPath & m_strPathSeparatorChar
        End If
        '▲2010/01/27追加 =====ここまで=====

        '▼2010/01/27追加 =====ここから=====
        '"albumjpegNET1.dll"が存在しなければエラーメッセージの表示
        If Not System.IO.File.Exists(strPath & "albumjpegNET1.dll") Then
            ' Each missing image library only gives a warning and startup continues. Up to three
            ' separate messages can appear.
            MessageBox.Show(MSGLib1, "IxvoRia", _
            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        '"albumtif.dll"が存在しなければエラーメッセージの表示
        If Not System.IO.File.Exists(strPath & "albumtif.dll") Then
            MessageBox.Show(MSGLib2, "IxvoRia", _
            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        '"albumpng.dll"が存在しなければエラーメッセージの表示
        If Not System.IO.File.Exists(strPath & "albumpng.dll") Then
            MessageBox.Show(MSGLib3, "IxvoRia", _
            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        '▲2010/01/27追加 =====ここまで==========

        m_FlagBootFromZalrazo = False

        'ダブルバッファとして動作するように設定
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or _
            ControlStyles.DoubleBuffer, True)
        'DoubleBufferedプロパティをTrueにする
        Me.DoubleBuffered = True

        '##2011/05/30追加 =====ここから(1行)=====
        CheckUpDate()
        ' CheckUpDate only starts an asynchronous download, so Load does not wait for the network.
        m_strMyDocumentsPath = cDrawPicture.GetMyDocumentsFolderPath  'マイドキュメントの場所を記録 
        '##2011/05/30追加 =====ここまで=====

        '##2010/07/12追加 =====ここから(1行)=====
        SetAlbumPath(m_strMyDocumentsPath & m_strPathSeparatorChar, String.Empty, String.Empty)  '新規作成 変更なしで初期化で止める
        '##2010/07/12追加 =====ここまで=====
        ResetmP()
        ' SetAlbumPath is called both before and after ResetmP and MetricSetting, so the album
        ' path is set again after those two steps.
        MetricSetting()         'メトリックの取得

        '##2010/07/12追加 =====ここから(行)=====
        SetAlbumPath(m_strMyDocumentsPath & m_strPathSeparatorChar, String.Empty, String.Empty)  '新規作成 変更なしで初期化で止める
        '##2010/07/12追加 =====ここまで=====
        InitialSetting()        '初期 変数をセット
        PublicVarSetting()      'グローバル変数の初期化を行う

        ArrayInitialize()
        SetAlbumMultiArrays(0, m_AlbumTabNum - 1)
        SetInitializeEachGroupData()
        GetPagePictBitmap()
        SetSmallIconSize()      '縮小アイコンの大きさをセットする

        CreateBKBoardStyleInfo()        '素材板パラメーターをセットする

        ' Default wheel bindings: Ctrl+wheel scales the pictures, Shift+wheel scrolls vertically
        ' and the plain wheel turns pages.
        m_AlbumCtrlWheel = EnumWheelKind.MM_PicScale
        m_AlbumShiftWheel = EnumWheelKind.MM_TateScroll
        m_AlbumWheel = EnumWheelKind.MM_PicPageMove

        OrgLayoutType = LayoutPage.Single_DoublePage

        m_FlagPicScaleWheelDirection = False        '画像縮小拡大のホイールの方向　False=Wheelダウンで拡大

        m_FlagPageMoveWheelDirection = True         '画像のページめくりのホイールの方向 False=Wheelダウンでページあとくり

        Me.Refresh()
        Me.Text = "IxvoRia" & Space(1) & NewVersion.ToLower

        lblMessage.AllowDrop = True
        Me.BackPanel3.AllowDrop = True
        Me.PageBackPanel.AllowDrop = True
        ' The same three drag handlers are attached to the message label and both back panels, so
        ' a drop on any of them is handled the same way.
        AddHandler lblMessage.DragDrop, AddressOf ExComment_DragDrop
        AddHandler lblMessage.DragEnter, AddressOf ExComment_DragEnter
        AddHandler lblMessage.GiveFeedback, AddressOf ExComment_GiveFeedback
        AddHandler BackPanel3.DragDrop, AddressOf ExComment_DragDrop
        AddHandler BackPanel3.DragEnter, AddressOf ExComment_DragEnter
        AddHandler BackPanel3.GiveFeedback, AddressOf ExComment_GiveFeedback
        AddHandler PageBackPanel.DragDrop, AddressOf ExComment_DragDrop
        AddHandler PageBackPanel.DragEnter, AddressOf ExComment_DragEnter
        AddHandler PageBackPanel.GiveFeedback, AddressOf ExComment_GiveFeedback

        '##2010/11/04追加-修正 =====ここから=====
        If IsLocationValid(cPublicVar.m_AlbumLeft, _
            cPublicVar.m_AlbumTop, cPublicVar.m_AlbumWidth, cPublicVar.m_AlbumHeight, _
            cPublicVar.m_AlbumWindowState) = False Then
            ' When the saved bounds fail IsLocationValid, the window opens maximized and
            ' SetAlbumWindowPos supplies new bounds.
            cPublicVar.m_AlbumWindowState = FormWindowState.Maximized
            SetAlbumWindowPos()
        End If

        ' SetBounds runs before WindowState is applied, so the normal-size bounds are already set
        ' when a maximized window is later restored.
        Me.SetBounds(cPublicVar.m_AlbumLeft, cPublicVar.m_AlbumTop, _
            cPublicVar.m_AlbumWidth, cPublicVar.m_AlbumHeight)
        Me.WindowState = cPublicVar.m_AlbumWindowState

        cPublicVar.m_FlagBootFromFile = cPublicVar.BootFileType.MM_NONETYPE
        Dim BIFF As BootFileType
        BIFF = IsBootFromFile()     'ファイルからアプリケーションが起動しているかどうか

        '2010/02/23 追加 ここから========================
        '同一のアルバムデータがすでに読み込まれていなかったら
        If BIFF = BootFileType.MM_ALBUMTYPE Then
            ' If the album given on the command line is already open, the boot type is reset to
            ' none and FlagAlbumDataAlreadyShown is set, so it is not loaded a second time.
            If IsAlbumDataAlreadyShown(m_BootFilePath, True) Then
                BIFF = BootFileType.MM_NONETYPE
                cPublicVar.m_FlagBootFromFile = cPublicVar.BootFileType.MM_NONETYPE
                FlagAlbumDataAlreadyShown = True
            End If
        End If
        '2010/02/23 追加 ここまで==========================
    End Sub

    '-------------------------------------------------------------------------------
    '   ファイルからアプリケーションが起動しているかを調べる
    '
    '   戻り値  None=0 / AlbumLayoutType=1 / AttributeType=2
    '   参考
    '   　Environment.GetCommandLineArgs
    '       http://www.atmarkit.co.jp/bbs/phpBB/viewtopic.php?topic=37893&forum=3
    '-------------------------------------------------------------------------------
    Private Function IsBootFromFile() As BootFileType
        ' Only the first command-line argument is examined. args(0) is the program path, so when
        ' GetUbound reports no index above 0 there is no file to check.
        Dim LPath, FPath, m_strExtension As String
        Dim args() As String     'コマンドライン引数を作成

        FPath = String.Empty

        args = Environment.GetCommandLineArgs()
        If GetUbound(args, 0) <= 0 Then
            Return BootFileType.MM_NONETYPE
        End If

        FPath = args(1)

        If FPath = String.Empty Then Return BootFileType.MM_NONETYPE

        If IO.File.Exists(FPath) Then
            ' The extension is upper-cased before it is compared, so "trip.alm" and "trip.ALM"
            ' both count as album files. m_BootFilePath is set only in that case.
            m_strExtension = IO.Path.GetExtension(FPath).ToUpper
            Select Case m_strExtension
                Case ".alm".ToUpper
                    cPublicVar.m_FlagBootFromFile = cPublicVar.BootFileType.MM_ALBUMTYPE
                    m_BootFilePath = FPath
                    Return BootFileType.MM_ALBUMTYPE
                Case Else
                    cPublicVar.m_FlagBootFromFile = cPublicVar.BootFileType.MM_NONETYPE
                    Return BootFileType.MM_NONETYPE
            End Select
        Else
            Return BootFileType.MM_NONETYPE
        End If
    End Function

    '##2011/06/01追加 =====ここから(1行)
    '-------------------------------------------------------------------------------
    '   アップデートがあった場合報告
    '-------------------------------------------------------------------------------
    Private Sub CheckUpDate()
        ' The update check runs only when a network is available; otherwise startup continues
        ' without a message.
        If My.Computer.Network.IsAvailable Then
            UpDateInfoTextDownLoad()

        End If
    End Sub
    '##2011/06/01追加 =====ここまで(1行)

    '##2011/05/30追加 =====ここから(1行)
    '-------------------------------------------------------------------------------
    '   アップデート情報ファイルのダウンロード
    '-------------------------------------------------------------------------------
    Private Sub UpDateInfoTextDownLoad()
        ' Any exception while starting the download, for example a new request while the shared
        ' WebClient is still busy, is shown in a warning box and startup continues.
        Try
            'ダウンロードするURI
            Dim u As New Uri("http://updates.example/software/zalrazo2/downloadfiles/photoViewer.txt")
            'ダウンロード先のファイルパス
            Dim FilePath As String
            Dim SaveFolder As String
            SaveFolder = GetSettingFileFolderPath() '取得するフォルダの場所
            ' If the settings folder cannot be created, no download is started.
            If My.Computer.FileSystem.DirectoryExists(SaveFolder) = False Then
                Try
                    My.Computer.FileSystem.CreateDirectory(SaveFolder)
                Catch
                    Exit Sub
                End Try
            End If
            FilePath = SaveFolder & m_strPathSeparatorChar & "UpdateInfoFile.txt"
            'ファイルをダウンロードする
            If downloadClient Is Nothing Then
                downloadClient = New WebClient()
                AddHandler downloadClient.DownloadFileCompleted, _
                    AddressOf downloadClient_DownloadFileCompleted

            End If

            downloadClient.DownloadFileAsync(u, FilePath)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "IxvoRia", _
                MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Sub

    ''' <summary>
    ''' Records whether the download succeeded. The file is checked right away only when the form is
    ''' already shown and the check has not yet run; otherwise only the flag records the result.
    ''' </summary>
    Private Sub downloadClient_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

        If Not e.Error Is Nothing Then
            FlagUpDateInfoFileDownLoaded = False
        Else
            FlagUpDateInfoFileDownLoaded = True

            If FlagFormShown And Not FlagDownLoadFileChecked Then
                CheckDownLoadedUpDateInfoFile()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Compares the first line of the downloaded file with the running version and shows the
    ''' new-version notice when the download is newer.
    ''' </summary>
    Private Sub CheckDownLoadedUpDateInfoFile()
        Dim Enc As System.Text.Encoding = _
            System.Text.Encoding.GetEncoding("shift_jis")
        Dim textFilePath As String
        Dim textLines() As String
        Dim UDVersion As String
        Dim SaveFolder As String
        ' The version to compare drops the first three characters of NewVersion. For example, a
        ' value of the form "ver1.25" gives "1.25".
        Dim Pversion As String = NewVersion.Substring(3).ToLower

        Try
            If FlagUpDateInfoFileDownLoaded Then
                SaveFolder = GetSettingFileFolderPath()
                textFilePath = SaveFolder & m_strPathSeparatorChar & "UpdateInfoFile.txt"
                If File.Exists(textFilePath) Then
                    textLines = System.IO.File.ReadAllLines(textFilePath, Enc)

                    '文字列の上と下の改行文字を削除する
                    UDVersion = textLines(0)
                    UDVersion = UDVersion.Trim
                    ' Both strings are converted to Single, so the comparison is numeric. For
                    ' example, a file line of "1.30" against "1.25" shows the notice.
                    If CSng(UDVersion) > CSng(Pversion) Then
                        MessageBeep(MB_ICONASTERISK)
                        frmNewVersionNotice.ShowDialog()
                    End If
                End If
                ' The downloaded file is deleted after each check, so a later check never reads an
                ' old file. A parse failure leaves the method through the Catch before this point,
                ' so in that case the file remains.
                If File.Exists(textFilePath) Then
                    My.Computer.FileSystem.DeleteFile(textFilePath)
                End If

            End If
        Catch
            Exit Sub
        End Try
    End Sub
    '##2011/05/30追加 =====ここまで=====

    Private Sub OpenDragDropAlbumFile(ByVal e As System.Windows.Forms.DragEventArgs)
        Dim CPath As String
        CPath = GetDragDropAlbumFilePath(e)
        ' The cursor is reset before the file check, so it also returns to Default when nothing
        ' valid was dropped.
        Cursor.Current = Cursors.Default

        '存在しないパスの場合は終了する
        If My.Computer.FileSystem.FileExists(CPath) = False Then
            ' An empty path from GetDragDropAlbumFilePath also fails this check, so a drop with no
            ' album file does nothing.
            Exit Sub
        End If

        ReadAlbumFile(CPath)
    End Sub

    ''' <summary>
    ''' Returns the first dropped file whose extension equals ".ALM" exactly and which exists. Drops
    ''' that are not files, or that contain no such file, return an empty string.
    ''' </summary>
    Private Function GetDragDropAlbumFilePath(ByVal e As System.Windows.Forms.DragEventArgs) _
            As String
        Dim EXT As String
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
            Dim i As Integer
            For i = 0 To GetUbound(files, 0)
                EXT = GetKAKUTYOSI(files(i))
                Select Case EXT
                Case ".ALM"
                    If My.Computer.FileSystem.FileExists(files(i)) Then
                        Return files(i)
                    End If
                Case Else
                    '何もしない
                End Select
            Next
            Return String.Empty
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Gives the Copy effect only when the drag carries an album file that GetDragDropAlbumFilePath
    ''' accepts. Every other drag gets None, so it cannot be dropped.
    ''' </summary>
    Private Sub SetDragDropEffect(ByVal e As System.Windows.Forms.DragEventArgs)
        Dim Path As String
        Path = GetDragDropAlbumFilePath(e)
        If Path <> String.Empty Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
End Class
