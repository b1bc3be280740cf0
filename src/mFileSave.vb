' アルバム・設定ファイルのバージョン名の比較。
Module mFileSave

    ''' <summary>
    ''' VerName が LowerVer 以上（UpperVer を指定すればその値以下）なら True。両端を含む。
    ''' "Ver…" の版はすべて "ProVer…" の版より前、同じ系統どうしは小文字にした文字列で比べる
    ''' （"ProVer2.11.69" &lt; "ProVer2.11.70"、"Ver1.20" &lt; "ProVer1.07"）。
    ''' </summary>
    Public Function IsVersionNameOver(ByVal VerName As String, ByVal LowerVer As String, Optional ByVal UpperVer As String = "") As Boolean
        If CompareVersionName(VerName, LowerVer) < 0 Then Return False
        Return UpperVer = String.Empty OrElse CompareVersionName(VerName, UpperVer) <= 0
    End Function

    Private Function CompareVersionName(ByVal Ver1 As String, ByVal Ver2 As String) As Integer
        Ver1 = (Ver1 & "").ToLower
        Ver2 = (Ver2 & "").ToLower
        'Pro版はそれ以前の版より新しい
        If Ver1.StartsWith("pro") <> Ver2.StartsWith("pro") Then
            Return If(Ver1.StartsWith("pro"), 1, -1)
        End If
        Return String.CompareOrdinal(Ver1, Ver2)
    End Function

End Module
