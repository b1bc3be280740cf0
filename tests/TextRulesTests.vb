Imports IxvoRia

' Rules on album text that opening an album (job 2) rests on: a title or comment is kept as plain
' text only when it encodes in Shift-JIS without the rejected codes; otherwise it is kept as RTF.
Public Class TextRulesTests

    <Fact>
    Public Sub CheckShiftJIS_AcceptsPlainJapaneseAndRejectsMachineDependentCodes()
        Assert.True(cCheckShiftJIF.CheckShiftJIS("デジカメアルバム台帳 No.1"))
        Assert.True(cCheckShiftJIF.CheckShiftJIS(vbCrLf))
        Assert.False(cCheckShiftJIF.CheckShiftJIS("①"))       ' NEC special character (&H8740)
        Assert.False(cCheckShiftJIF.CheckShiftJIS("a<b"))
        Assert.False(cCheckShiftJIF.CheckShiftJIS("a" & vbTab & "b"))
    End Sub

End Class
