Imports IxvoRia

' Rules that printing rests on: the total-page "n" in the page-number format and the full-width
' test that lays out the text of leaders.
Public Class PrintTextRulesTests

    <Fact>
    Public Sub PageNumberFormat_NBecomesTheLastPageNumberCountedFromTheStartNumber()
        Dim saved As Integer = cPublicVar.m_PageStartNum
        Try
            cPublicVar.m_PageStartNum = 1
            Assert.Equal(" / 10", cPrintAttr.ChangeNToTotalPageNum(" / n", 10))
            cPublicVar.m_PageStartNum = 5
            Assert.Equal("(14)", cPrintAttr.ChangeNToTotalPageNum("(n)", 10))
            Assert.Equal("p.", cPrintAttr.ChangeNToTotalPageNum("p.", 10))
        Finally
            cPublicVar.m_PageStartNum = saved
        End Try
    End Sub

    <Fact>
    Public Sub Zenkaku_IsTwoShiftJisBytes_SoHalfWidthKanaTakesOneColumn()
        Assert.True(cPrintPreviewEx.IsZenkaku("あ"))
        Assert.True(cPrintPreviewEx.IsZenkaku("Ａ"))
        Assert.False(cPrintPreviewEx.IsZenkaku("A"))
        Assert.False(cPrintPreviewEx.IsZenkaku("ｱ"))
    End Sub

End Class
