' 代役（stand-in）: VB-Report の Excel 97 版 ActiveX を包む Windows フォームのコントロール（AxInterop.Report.dll、名前空間 AxReport）。
' AxHost ではなく普通の Control（XlsxReportLib.RptView）。frmPreview に置かれ、.xls の帳票の操作を受け付ける。
Imports Report
Imports XlsxReportLib

Namespace AxReport

    ''' <summary>Progress イベントの中身。bStop を True にすると止まる。</summary>
    Public Class _XlsReportEvents_ProgressEvent
        Public pgType As ENUM_PROGRESS
        Public count As Integer
        Public total As Integer
        Public bStop As Boolean
    End Class

    ''' <summary>
    ''' Its properties and Pos work as soon as the object exists, while AxHost wrappers for an
    ''' ActiveX control throw AxHost.InvalidActiveXStateException when used before the control is
    ''' created.
    ''' </summary>
    Public Class AxXlsReport
        Inherits RptView

        Public Event Progress(ByVal sender As Object, ByVal e As _XlsReportEvents_ProgressEvent)

        Public Sub New()
            AddHandler Book.Progress, AddressOf BookProgress
        End Sub

        Private Sub BookProgress(ByVal count As Integer, ByVal total As Integer, ByRef stopIt As Boolean)
            Dim e As New _XlsReportEvents_ProgressEvent With {.pgType = ENUM_PROGRESS.PG_PAGE, .count = count, .total = total}
            RaiseEvent Progress(Me, e)
            stopIt = e.bStop
        End Sub

        Public Function Pos(ByVal col1 As Integer, ByVal row1 As Integer, ByVal col2 As Integer, ByVal row2 As Integer) As IXlsCell
            Return New IXlsCell(Book, col1, row1, col2, row2)
        End Function

        Public Function get_Pos(ByVal col1 As Integer, ByVal row1 As Integer, ByVal col2 As Integer, ByVal row2 As Integer) As IXlsCell
            Return Pos(col1, row1, col2, row2)
        End Function

        Public ReadOnly Property Page As XlsPage
            Get
                Return New XlsPage(Book)
            End Get
        End Property

        Public ReadOnly Property [Option] As XlsOption
            Get
                Return New XlsOption(Book)
            End Get
        End Property

        Public ReadOnly Property Out As RptOut
            Get
                Return New RptOut(Book)
            End Get
        End Property

        Public ReadOnly Property Start As RptStart
            Get
                Return New RptStart(Book)
            End Get
        End Property

        Public ReadOnly Property ErrorNo As Integer
            Get
                Return Book.ErrorNo
            End Get
        End Property

        Public ReadOnly Property ErrorMessage As String
            Get
                Return Book.ErrorMessage
            End Get
        End Property
    End Class

End Namespace
