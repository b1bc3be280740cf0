' Excel の代役（stand-in）に同梱する stdole: OLE Automation の IDispatch / IPictureDisp を COM でない普通のインターフェースで置く。
' StdPicture は OleCreatePictureIndirect（olepro32）の代わりに作る絵の入れ物で、ビットマップ等のハンドルを持つだけ。
Namespace stdole
    Public Interface IDispatch
        ReadOnly Property Handle As Integer
    End Interface

    Public Interface IPictureDisp
        Inherits IDispatch
    End Interface

    Public Class StdPicture
        Implements IPictureDisp
        Private ReadOnly m_Handle As Integer
        ''' <summary>PICTDESC の Handle（ビットマップまたは拡張メタファイル）をそのまま持つ。</summary>
        Public Sub New(ByVal hPic As Integer)
            m_Handle = hPic
        End Sub
        Public ReadOnly Property Handle As Integer Implements IDispatch.Handle
            Get
                Return m_Handle
            End Get
        End Property
    End Class
End Namespace
