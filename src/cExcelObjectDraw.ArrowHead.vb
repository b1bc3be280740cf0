Option Strict Off
Option Explicit On

Partial Module cExcelObjectDraw

    ''' <summary>
    ''' Copies the begin and end arrowhead style and size of cObject onto an Excel line format. Both
    ''' arguments are late bound under Option Strict Off, so a misspelled property name fails only
    ''' at run time, when this line is exported.
    ''' </summary>
    Private Sub SetExcelArrowHead(ByVal cObject As Object, ByVal xlLineFormat As Object)

        ' Declared as Object so every property assignment below is resolved at run time against
        ' the COM line format.
        Dim objlinefmt As Object

        'UPGRADE_TODO: Couldn't resolve default property of object xlLineFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        objlinefmt = xlLineFormat


        ' There is no Case Else, so a style value outside these four leaves the line's begin style
        ' as it was.
        Select Case cObject.BeginArrowHeadStyle

            Case mArrowObject.EnumArrowHeadStyle.mm_OpenLine

                'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                objlinefmt.BeginArrowheadStyle = Office.MsoArrowheadStyle.msoArrowheadOpen

            Case mArrowObject.EnumArrowHeadStyle.mm_Triangle

                'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                objlinefmt.BeginArrowheadStyle = Office.MsoArrowheadStyle.msoArrowheadTriangle

            ' The viewer's circle head has no exact Office match and is exported as the oval
            ' arrowhead.
            Case mArrowObject.EnumArrowHeadStyle.mm_Circle

                'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                objlinefmt.BeginArrowheadStyle = Office.MsoArrowheadStyle.msoArrowheadOval

            Case mArrowObject.EnumArrowHeadStyle.mm_None

                'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                objlinefmt.BeginArrowheadStyle = Office.MsoArrowheadStyle.msoArrowheadNone

        End Select

        ' Length and width are set only when the begin end has a head, so a None style leaves
        ' whatever length and width the line format already had.
        If cObject.BeginArrowHeadStyle <> mArrowObject.EnumArrowHeadStyle.mm_None Then

            ' Each size sets length and width as a pair so the head keeps its proportions: Small
            ' gives short and narrow, Medium gives medium and medium, Big gives long and wide. An
            ' unlisted size changes neither.
            Select Case cObject.BeginArrowHeadSize

                Case mArrowObject.EnumArrowHeadSize.mm_Small

                    'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    objlinefmt.BeginArrowheadLength = Office.MsoArrowheadLength.msoArrowheadShort
                    'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    objlinefmt.BeginArrowheadWidth = Office.MsoArrowheadWidth.msoArrowheadNarrow

                Case mArrowObject.EnumArrowHeadSize.mm_Medium

                    'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    objlinefmt.BeginArrowheadLength = Office.MsoArrowheadLength.msoArrowheadLengthMedium
                    'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    objlinefmt.BeginArrowheadWidth = Office.MsoArrowheadWidth.msoArrowheadWidthMedium

                Case mArrowObject.EnumArrowHeadSize.mm_Big

                    'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    objlinefmt.BeginArrowheadLength = Office.MsoArrowheadLength.msoArrowheadLong
                    'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    objlinefmt.BeginArrowheadWidth = Office.MsoArrowheadWidth.msoArrowheadWide

            End Select

        End If

        ' This block mirrors the begin block above; a style or size added to one must be added to
        ' the other, or the two ends of the same arrow will be exported differently.
        Select Case cObject.EndArrowHeadStyle

            Case mArrowObject.EnumArrowHeadStyle.mm_OpenLine

                'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                objlinefmt.EndArrowheadStyle = Office.MsoArrowheadStyle.msoArrowheadOpen

            Case mArrowObject.EnumArrowHeadStyle.mm_Triangle

                'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                objlinefmt.EndArrowheadStyle = Office.MsoArrowheadStyle.msoArrowheadTriangle

            Case mArrowObject.EnumArrowHeadStyle.mm_Circle

                'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                objlinefmt.EndArrowheadStyle = Office.MsoArrowheadStyle.msoArrowheadOval

            Case mArrowObject.EnumArrowHeadStyle.mm_None

                'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                objlinefmt.EndArrowheadStyle = Office.MsoArrowheadStyle.msoArrowheadNone

        End Select

        ' This test reads EndArrowHeadStyle, not the begin style, so each end decides on its own
        ' whether its size is applied.
        If cObject.EndArrowHeadStyle <> mArrowObject.EnumArrowHeadStyle.mm_None Then

            Select Case cObject.EndArrowHeadSize

                Case mArrowObject.EnumArrowHeadSize.mm_Small

                    'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    objlinefmt.EndArrowheadLength = Office.MsoArrowheadLength.msoArrowheadShort
                    'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    objlinefmt.EndArrowheadWidth = Office.MsoArrowheadWidth.msoArrowheadNarrow

                Case mArrowObject.EnumArrowHeadSize.mm_Medium

                    'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    objlinefmt.EndArrowheadLength = Office.MsoArrowheadLength.msoArrowheadLengthMedium
                    'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    objlinefmt.EndArrowheadWidth = Office.MsoArrowheadWidth.msoArrowheadWidthMedium

                Case mArrowObject.EnumArrowHeadSize.mm_Big

                    'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    objlinefmt.EndArrowheadLength = Office.MsoArrowheadLength.msoArrowheadLong
                    'UPGRADE_TODO: Couldn't resolve default property of object objlinefmt. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    objlinefmt.EndArrowheadWidth = Office.MsoArrowheadWidth.msoArrowheadWide

            End Select

        End If


        'UPGRADE_NOTE: Object objlinefmt may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        objlinefmt = Nothing

    End Sub

End Module
