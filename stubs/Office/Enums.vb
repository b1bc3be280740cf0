' Excel の代役（stand-in）: Microsoft.Office.Core と Excel の列挙・定数。値は実物の型ライブラリと同じ。
' プログラムが使う名前と、代役が Shape.Type で返す名前だけを置く。
Namespace Microsoft.Office.Core
    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum
    Public Enum MsoEditingType
        msoEditingAuto = 0
    End Enum
    ''' <summary>
    ''' The library's enumerations have more members than these; for example, msoLineDashDotDot (6)
    ''' has no name here.
    ''' </summary>
    Public Enum MsoLineDashStyle
        msoLineSolid = 1
        msoLineSquareDot = 2
        msoLineRoundDot = 3
        msoLineDash = 4
        msoLineDashDot = 5
        msoLineLongDash = 7
    End Enum
    Public Enum MsoLineStyle
        msoLineSingle = 1
    End Enum
    Public Enum MsoArrowheadStyle
        msoArrowheadNone = 1
        msoArrowheadTriangle = 2
        msoArrowheadOpen = 3
        msoArrowheadOval = 6
    End Enum
    Public Enum MsoArrowheadLength
        msoArrowheadShort = 1
        msoArrowheadLengthMedium = 2
        msoArrowheadLong = 3
    End Enum
    Public Enum MsoArrowheadWidth
        msoArrowheadNarrow = 1
        msoArrowheadWidthMedium = 2
        msoArrowheadWide = 3
    End Enum
    Public Enum MsoScaleFrom
        msoScaleFromTopLeft = 0
    End Enum
    Public Enum MsoTextOrientation
        msoTextOrientationHorizontal = 1
        msoTextOrientationVerticalFarEast = 4
    End Enum
    Public Enum MsoAutoShapeType
        msoShapeRectangle = 1
        msoShapeOval = 9
        msoShapeDoubleBracket = 26
        msoShapeDoubleBrace = 27
        msoShapeLeftBracket = 29
        msoShapeLineCallout3 = 111
    End Enum
    Public Enum MsoSegmentType
        msoSegmentLine = 0
        msoSegmentCurve = 1
    End Enum
    Public Enum MsoZOrderCmd
        msoSendToBack = 1
        msoSendBackward = 3
    End Enum
    Public Enum MsoFlipCmd
        msoFlipHorizontal = 0
    End Enum
    Public Enum MsoShapeType
        msoAutoShape = 1
        msoFreeform = 5
        msoGroup = 6
        msoLine = 9
        msoPicture = 13
        msoTextBox = 17
    End Enum
End Namespace

Namespace Microsoft.Office.Interop.Excel
    Public Enum Constants
        xlBottom = -4107
        xlCenter = -4108
        xlLeft = -4131
        xlRight = -4152
        xlTop = -4160
    End Enum
    Public Enum XlOrientation
        xlDownward = -4170
        xlHorizontal = -4128
        xlUpward = -4171
        xlVertical = -4166
    End Enum
    Public Enum XlWindowView
        xlNormalView = 1
        xlPageBreakPreview = 2
    End Enum
    Public Enum XlDirection
        xlDown = -4121
    End Enum
    Public Enum XlUnderlineStyle
        xlUnderlineStyleNone = -4142
        xlUnderlineStyleSingle = 2
    End Enum
    Public Enum XlPlacement
        xlMoveAndSize = 1
        xlMove = 2
        xlFreeFloating = 3
    End Enum
    Public Enum XlReferenceStyle
        xlA1 = 1
    End Enum
    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
    End Enum
End Namespace
