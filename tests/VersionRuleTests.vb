Imports IxvoRia

' The version rule behind every branch of opening an album (the ProVer2.11.69 gate and the
' loader ranges) and of reading the layout settings: both ends included, "Ver" before "ProVer".
Public Class VersionRuleTests

    ''' <summary>
    ''' The lower bound counts as reached when equal. With no third argument, or an empty one, there
    ''' is no upper limit.
    ''' </summary>
    <Fact>
    Public Sub LowerBound_IsIncluded_AndNoUpperBoundWhenOmittedOrEmpty()
        Assert.True(mFileSave.IsVersionNameOver("ProVer2.11.69", "ProVer2.11.69"))
        Assert.True(mFileSave.IsVersionNameOver("ProVer4.00.30", "ProVer2.11.69", String.Empty))
        Assert.False(mFileSave.IsVersionNameOver("ProVer2.11.68", "ProVer2.11.69"))
        Assert.False(mFileSave.IsVersionNameOver("ProVer2.11.03", "ProVer2.11.69", ""))
    End Sub

    <Fact>
    Public Sub UpperBound_IsIncluded()
        ' A name equal to both bounds is inside; a name one step past the upper bound is outside.
        Assert.True(mFileSave.IsVersionNameOver("ProVer2.10.10", "ProVer2.10.10", "ProVer2.10.10"))
        Assert.True(mFileSave.IsVersionNameOver("ProVer4.00.29", "ProVer4.00.01", "ProVer4.00.29"))
        Assert.False(mFileSave.IsVersionNameOver("ProVer4.00.30", "ProVer4.00.01", "ProVer4.00.29"))
        Assert.False(mFileSave.IsVersionNameOver("ProVer2.10.11", "ProVer2.10.10", "ProVer2.10.10"))
    End Sub

    <Fact>
    Public Sub VerVersions_ComeBeforeProVerVersions()
        Assert.False(mFileSave.IsVersionNameOver("Ver2.30", "ProVer2.11.69"))
        Assert.True(mFileSave.IsVersionNameOver("ProVer1.05", "Ver1.20", "ProVer1.07"))
        Assert.True(mFileSave.IsVersionNameOver("Ver1.50", "Ver1.20", "ProVer1.07"))
        Assert.True(mFileSave.IsVersionNameOver("ProVer2.11.70", "Ver1.10", ""))
        Assert.False(mFileSave.IsVersionNameOver("ProVer1.01", "Ver1.01", "Ver1.02"))
    End Sub

    <Fact>
    Public Sub EmptyOrMissingName_IsNotOverAnyVersion()
        ' An empty or Nothing name is never over, even against the lowest "Ver" bound.
        Assert.False(mFileSave.IsVersionNameOver("", "Ver1.01", "Ver1.02"))
        Assert.False(mFileSave.IsVersionNameOver(Nothing, "ProVer2.11.69"))
    End Sub

End Class
