Imports IxvoRia

' Rules on album text that opening an album rests on: a title or comment is kept as plain
' text only when it encodes in Shift-JIS without the rejected codes; otherwise it is kept as RTF.
Public Class TextRulesTests

    <Fact>
    Public Sub CheckShiftJIS_AcceptsPlainJapaneseAndRejectsMachineDependentCodes()
        Assert.True(cCheckShiftJIS.CheckShiftJIS("デジカメアルバム台帳 No.1"))
        Assert.True(cCheckShiftJIS.CheckShiftJIS(vbCrLf))
        Assert.False(cCheckShiftJIS.CheckShiftJIS("①"))       ' NEC special character (&H8740)
        Assert.False(cCheckShiftJIS.CheckShiftJIS("a<b"))
        Assert.False(cCheckShiftJIS.CheckShiftJIS("a" & vbTab & "b"))
    End Sub

End Class
