' Keeps per-picture scale steps and horizontal and vertical alignments in three parallel arrays,
' indexed by picture number and kept in step with cPublicVar.m_AlbumPicInfo. SetPicSizeRateArray
' allocates all of them fresh, SetPreservePicSizeRateArray grows them keeping existing entries,
' and the reset and swap routines edit individual slots. GetPicSizeRateLocation turns a scale step
' and alignment into a scaled rectangle inside a picture area. The menu routines enable or disable
' the alignment menu items based on that position.
Option Explicit On

Module cPicSizeRate
    ''' <summary>
    ''' Chooses which axis SetPicAlign writes; the other axis's value passed in is ignored.
    ''' </summary>
    Public Enum EnumAlign
        MM_AlignH = 0
        MM_AlignV = 1
    End Enum
    ''' <summary>
    ''' Each step above 1 shrinks a picture by a further 5 percent (see the private GetPicSizeRate).
    ''' </summary>
    Public Enum EnumPicSizeRate
        mm_Rate1 = 1
        mm_Rate2 = 2
        mm_Rate3 = 3
        mm_Rate4 = 4
        mm_Rate5 = 5
        mm_Rate6 = 6
        mm_Rate7 = 7
        mm_Rate8 = 8
    End Enum
    ''' <summary>
    ''' All three arrays share the same index range, so any resize or swap must touch every one of
    ''' them together.
    ''' </summary>
    Public m_PicSizeRates() As EnumPicSizeRate
    Public m_PicAlignH() As nAlignH
    Public m_PicAlignV() As nAlignV
    ''' <summary>
    ''' At full size (rate 1), the item stays enabled only if the picture is offset from the left
    ''' edge or is already left-aligned. Any smaller rate leaves room to move, so the item is always
    ''' enabled.
    ''' </summary>
    Public Sub SetmnuAlignHEnabledChange(ByVal mnuAlignH As System.Windows.Forms.ToolStripMenuItem, _
                                         ByVal pL As Single, ByVal PicAlignH As nAlignH, ByVal tmpPicSizeRate As EnumPicSizeRate)
        If tmpPicSizeRate = EnumPicSizeRate.mm_Rate1 Then
            If pL > 0 Then
                mnuAlignH.Enabled = True
            Else
                If PicAlignH = nAlignH.mm_hLeft Then
                    mnuAlignH.Enabled = True
                Else
                    mnuAlignH.Enabled = False
                End If
            End If
        Else
            mnuAlignH.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Same rule as the horizontal version, using the top offset and up alignment.
    ''' </summary>
    Public Sub SetmnuAlignVEnabledChange(ByVal mnuAlignV As System.Windows.Forms.ToolStripMenuItem, _
                                         ByVal pT As Single, ByVal PicAlignV As nAlignV, ByVal tmpPicSizeRate As EnumPicSizeRate)
        If tmpPicSizeRate = EnumPicSizeRate.mm_Rate1 Then
            If pT > 0 Then
                mnuAlignV.Enabled = True
            Else
                If PicAlignV = nAlignV.mm_vUp Then
                    mnuAlignV.Enabled = True
                Else
                    mnuAlignV.Enabled = False
                End If
            End If
        Else
            mnuAlignV.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Always updates the caller's current alignment for the chosen axis. When FlagAllPic is set,
    ''' it also writes that alignment into every slot from 1 up whose PicArray entry is non-empty,
    ''' so slot 0 and empty slots keep their values.
    ''' </summary>
    Public Sub SetPicAlign(ByVal FlagAllPic As Boolean, ByVal tmpAlign As EnumAlign, _
                           ByVal tmpAlignH As nAlignH, ByVal tmpAlignV As nAlignV, _
                           ByRef PicAlignH As nAlignH, ByRef PicAlignV As nAlignV, _
                           FlagReDoUnDo As Boolean)
        If FlagAllPic = False Then
            If tmpAlign = EnumAlign.MM_AlignH Then
                PicAlignH = tmpAlignH
            Else
                PicAlignV = tmpAlignV
            End If
        Else
            If tmpAlign = EnumAlign.MM_AlignH Then
                PicAlignH = tmpAlignH
            Else
                PicAlignV = tmpAlignV
            End If
            For pic_num As Integer = 1 To cDrawPicture.GetUbound(cPublicVar.PicArray, 0)
                If cPublicVar.PicArray(pic_num) <> String.Empty Then
                    If tmpAlign = EnumAlign.MM_AlignH Then
                        If cDrawPicture.GetUbound(m_PicAlignH, 0) >= pic_num Then
                            m_PicAlignH(pic_num) = tmpAlignH
                        End If
                    Else
                        If cDrawPicture.GetUbound(m_PicAlignH, 0) >= pic_num Then
                            m_PicAlignV(pic_num) = tmpAlignV
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns the largest underlying value of any enum type passed in, which is 8 for
    ''' EnumPicSizeRate. An enum with no members returns Integer.MinValue.
    ''' </summary>
    Public Function GetMaxEnumPicSizeRate(ByVal _Enum As System.Type) As Integer
        Dim Value As Integer

        GetMaxEnumPicSizeRate = Integer.MinValue
        For Each ValueRef As Object In [Enum].GetValues(_Enum)
            Value = CType(ValueRef, Integer)
            If Value > GetMaxEnumPicSizeRate Then GetMaxEnumPicSizeRate = Value
        Next ValueRef
    End Function
    Public Function GetPicSizeRate() As Single

    End Function
    ''' <summary>
    ''' Both bounds are inclusive and must already lie within the arrays.
    ''' </summary>
    Public Sub ResetPicSizeRateArray(ByVal StartPicNum As Integer, ByVal EndPicNum As Integer)
        Dim i As Integer

        For i = StartPicNum To EndPicNum
            m_PicSizeRates(i) = EnumPicSizeRate.mm_Rate1
            m_PicAlignH(i) = nAlignH.mm_Center
            m_PicAlignV(i) = nAlignV.mm_vCenter
        Next i
    End Sub
    ''' <summary>
    ''' ReDim to TotalKosu gives indices 0 to TotalKosu, which is TotalKosu + 1 slots. All earlier
    ''' contents are discarded, and every slot, including album info, is reset to its default.
    ''' </summary>
    Public Sub SetPicSizeRateArray(ByVal TotalKosu As Integer)
        ReDim m_PicSizeRates(TotalKosu)
        ReDim m_PicAlignH(TotalKosu)
        ReDim m_PicAlignV(TotalKosu)
        Dim i As Integer
        For i = 0 To cDrawPicture.GetUbound(m_PicSizeRates, 0)
            m_PicSizeRates(i) = EnumPicSizeRate.mm_Rate1
            m_PicAlignH(i) = nAlignH.mm_Center
            m_PicAlignV(i) = nAlignV.mm_vCenter
        Next i

        ReDim cPublicVar.m_AlbumPicInfo(TotalKosu)
        For i = 0 To cDrawPicture.GetUbound(cPublicVar.m_AlbumPicInfo, 0)
            cAlbum1.ResetAlbumPicInfo(i)
        Next i
    End Sub
    Public Sub SetPreservePicSizeRateArray(ByVal TotalKosu As Integer)
        Dim i As Integer
        ' The old upper bound is read before resizing so that only the newly added slots get
        ' defaults. If TotalKosu is smaller, the loop does not run and trailing entries are
        ' dropped.
        i = cDrawPicture.GetUbound(m_PicSizeRates, 0)
        ReDim Preserve m_PicSizeRates(TotalKosu)
        ReDim Preserve m_PicAlignH(TotalKosu)
        ReDim Preserve m_PicAlignV(TotalKosu)
        For i = i + 1 To cDrawPicture.GetUbound(m_PicSizeRates, 0)
            m_PicSizeRates(i) = EnumPicSizeRate.mm_Rate1
            m_PicAlignH(i) = nAlignH.mm_Center
            m_PicAlignV(i) = nAlignV.mm_vCenter
        Next i

        i = cDrawPicture.GetUbound(cPublicVar.m_AlbumPicInfo, 0)
        ReDim Preserve cPublicVar.m_AlbumPicInfo(TotalKosu)
        For i = i + 1 To cDrawPicture.GetUbound(cPublicVar.m_AlbumPicInfo, 0)
            cAlbum1.ResetAlbumPicInfo(i)
        Next i
    End Sub
    ''' <summary>
    ''' Exchanges both slots in all three arrays so a moved picture keeps its own scale and
    ''' alignment.
    ''' </summary>
    Public Sub SwapPicSizeRateArray(ByVal NSrc As Integer, ByVal NDest As Integer)
        Dim tmp1 As EnumPicSizeRate
        tmp1 = m_PicSizeRates(NDest)
        m_PicSizeRates(NDest) = m_PicSizeRates(NSrc)
        m_PicSizeRates(NSrc) = tmp1
        Dim tmp2 As nAlignH
        tmp2 = m_PicAlignH(NDest)
        m_PicAlignH(NDest) = m_PicAlignH(NSrc)
        m_PicAlignH(NSrc) = tmp2
        Dim tmp3 As nAlignV
        tmp3 = m_PicAlignV(NDest)
        m_PicAlignV(NDest) = m_PicAlignV(NSrc)
        m_PicAlignV(NSrc) = tmp3
        ' Album info is swapped too, keeping it parallel with the arrays above.
        cAlbum1.SwapAlbumPicInfo(NSrc, NDest)
    End Sub
    ''' <summary>
    ''' Rate 1 gives 1.0, rate 3 gives 1 - (2*5)/100 = 0.9, and rate 8 gives 0.65.
    ''' </summary>
    Private Function GetPicSizeRate(ByVal PicSizeRate As EnumPicSizeRate) As Single
        Return CSng(1 - ((CInt(PicSizeRate) - 1) * 5) / 100)
    End Function
    ''' <summary>
    ''' pW and pH come in as the picture's full size and go out scaled. pL and pT are set from the
    ''' alignment within the PicW by PicH area. For example, with PicW 200, pW 100 and rate 3, pW
    ''' becomes 90, center gives pL 55 and right gives pL 110.
    ''' </summary>
    Public Sub GetPicSizeRateLocation(ByRef pL As Single, ByRef pT As Single, _
                                      ByRef pW As Single, ByRef pH As Single, _
                                      ByVal PicW As Single, ByVal PicH As Single, _
                                      ByVal PicSizeRate As EnumPicSizeRate, _
                                      ByVal AlignH As nAlignH, ByVal AlignV As nAlignV)
        Dim SizeRate As Single
        Dim tmpW As Single, tmpH As Single
        SizeRate = GetPicSizeRate(PicSizeRate)
        If CInt(PicSizeRate) > 1 Then
            tmpW = pW * SizeRate
            tmpH = pH * SizeRate
            pW = tmpW
            pH = tmpH
        Else
            tmpW = pW
            tmpH = pH
        End If
        Select Case AlignH
            Case nAlignH.mm_hLeft
                pL = 0
            Case nAlignH.mm_Center
                ' At rate 1 a centered picture keeps the caller's pL unchanged, unlike vertical
                ' centering, which is always recomputed.
                If CInt(PicSizeRate) > 1 Then
                    pL = (PicW - tmpW) / 2
                End If
            Case nAlignH.mm_hRight
                pL = PicW - tmpW
        End Select
        Select Case AlignV
            Case nAlignV.mm_vUp
                pT = 0
            Case nAlignV.mm_vCenter
                pT = (PicH - tmpH) / 2
            Case nAlignV.mm_vDown
                pT = PicH - tmpH
        End Select
    End Sub
End Module
