''' <summary>
''' RationalFunction keeps its numerator and denominator in Shared properties, so every test that
''' builds one stays in this class, which xunit runs on one thread.
''' </summary>
Public Class RationalFunctionTests
    <Fact>
    Public Sub ReadsAFractionFromText()
        Assert.Equal(4, RationalFunction.Parse("(x+1)/(x-2)", "x", Mode.Radian).FunctionValue(3))
        Dim parsed As RationalFunction = Nothing
        Assert.True(RationalFunction.TryParse("(x+1)/(x-2)", "x", Mode.Radian, parsed))
        Assert.Equal(4, parsed.FunctionValue(3))
        Assert.Equal(4, New RationalFunction("x+1", "x-2", "x", Mode.Radian).FunctionValue(3))
        Assert.Equal({"(a/b)", "(c/d)"}, RationalFunction.SplitBrokenRational("(a/b)/(c/d)"))
    End Sub

    <Fact>
    Public Sub TextWithoutATopLevelSlashIsNoFraction()
        Dim parsed As RationalFunction = Nothing
        Assert.False(RationalFunction.TryParse("(x+1)*2", "x", Mode.Radian, parsed))
        Assert.Null(RationalFunction.Parse("(1/x)", "x", Mode.Radian))
    End Sub
End Class
