' Checks that MainForm.ExtractKey strips only a name's trailing number, that ExtractFallbackKey
' returns just that number, and that NaturalStringComparer orders names.
Imports App.Activation

Public Class RuleTests

    <Fact>
    Public Sub ExtractKeyDropsTheTrailingNumberAndKeepsOtherNamesWhole()
        Assert.Equal("Sheet", MainForm.ExtractKey("Sheet10"))
        Assert.Equal("Sheet", MainForm.ExtractKey("Sheet"))
        ' Only the trailing digits are cut, so the space before them stays in the key.
        Assert.Equal("Data ", MainForm.ExtractKey("Data 2"))
        Assert.Equal("Q1 Report", MainForm.ExtractKey("Q1 Report"))
        ' A name made only of digits leaves an empty key.
        Assert.Equal("", MainForm.ExtractKey("2024"))
    End Sub

    <Fact>
    Public Sub ExtractFallbackKeyTakesOnlyTheTrailingNumber()
        Assert.Equal("10", MainForm.ExtractFallbackKey("Sheet10"))
        Assert.Equal("2", MainForm.ExtractFallbackKey("Q1 Report 2"))
        Assert.Equal("", MainForm.ExtractFallbackKey("Summary"))
    End Sub

    <Fact>
    Public Sub NaturalComparerOrdersNumbersWithinAKeyAndTextAcrossKeys()
        Dim comparer As New NaturalStringComparer
        Assert.True(comparer.Compare("Sheet2", "Sheet10") < 0)
        Assert.True(comparer.Compare("Sheet10", "Sheet2") > 0)
        ' Leading zeros don't change the numeric value, so these compare equal.
        Assert.Equal(0, comparer.Compare("Sheet02", "Sheet2"))
        ' Text decides first: "Data" sorts before "Sheet" even though 9 exceeds 1.
        Assert.True(comparer.Compare("Data9", "Sheet1") < 0)
        Assert.True(comparer.Compare("Summary", "Notes") > 0)
    End Sub

End Class
