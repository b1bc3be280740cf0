''' <summary>
''' Module-wide public state for measurement objects: flags and two points each for sub-line angle
''' and diagonal input, per-table hashtables of measure objects with their counts, and enums for row
''' kind, direction and input kind.
''' </summary>
Module mMeasureObject

    Public m_SubLineAngleMeasureType As EnumMeasureType
    Public m_FlagSubLineAngle1 As Boolean
    Public m_FlagSubLineAngle2 As Boolean
    Public m_SubLineAnglePoint1 As PointF
    Public m_SubLineAnglePoint2 As PointF

    Public m_FlagDiagonalAngle1 As Boolean
    Public m_FlagDiagonalAngle2 As Boolean
    Public m_DiagonalPoint1 As PointF
    Public m_DiagonalPoint2 As PointF


    ' 計測オブジェクト保持配列（表何枚分か？）
    Public colMeasure(1) As Hashtable
    ''' <summary>
    ''' Declared with upper bound 1, so it has two entries, matching colMeasure index for index.
    ''' </summary>
    Public MeasureNum(1) As Integer
    ''' <summary>
    ''' Declared without bounds, so it stays Nothing until a ReDim sizes it.
    ''' </summary>
    Public m_FlagMeasureSelected() As Boolean

    ' 計測オブジェクトタイプ
    Public Enum EnumMeasureRow As Integer
        MM_Single = 0
        MM_Double = 1
    End Enum

    Public Enum EnumMeasureType As Integer
        MM_Horz = 0
        MM_Vert = 1
        MM_Diagonal = 2
    End Enum

    Public Enum EnumMeasureInputInfoType As Integer
        MM_Kyori = 0
        MM_String = 1
    End Enum


End Module
