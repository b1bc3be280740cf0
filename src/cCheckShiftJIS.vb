' Checks whether text is acceptable Shift_JIS input. Empty text, a lone LF and CRLF pass at once.
' Otherwise the text fails if code page 932 cannot encode it, if any character's Asc value falls
' in the listed ranges or equals '<', '>' or tab, or if anything throws.
Imports System.Text

Module cCheckShiftJIS

    Public Function CheckShiftJIS(ByVal strText As String) As Boolean
        If strText = String.Empty Or strText = vbLf Or strText = vbCrLf Then
            Return True
        End If
        Try
            ' The exception fallback makes GetByteCount throw on an unencodable character instead
            ' of substituting one.
            Dim ec As New EncoderExceptionFallback()
            Dim dc As New DecoderReplacementFallback()
            Dim sjisEnc As Encoding = Encoding.GetEncoding(932, ec, dc)
            Try
                sjisEnc.GetByteCount(strText)
            Catch ex As EncoderFallbackException
                Return False
            End Try
            Dim i As Integer
            For i = 0 To strText.Length - 1
                Dim onebyte As String = strText.Substring(i, 1)
                Dim b As Int16 = Asc(onebyte)
                Dim code As Integer = b And &HFFFF
                If (code >= &H8740 And code <= &H8799) Or (code >= &HF040 And code <= &HF9FC) Or (code >= &HFA40 And code <= &HFC4B) _
                    Or (code = &H81BE) Or (code = &H81BF) Or (code = &H81E6) Or (code = Asc("<")) Or (code = Asc(">")) Then
                    Return False
                End If
                If b = Asc(vbTab) Then
                    Return False
                End If
            Next
            Return True
        Catch
            Return False
        End Try
    End Function

End Module
