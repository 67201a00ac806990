''' <summary>
''' Checks RationalFunction: building it from text or from a numerator and a denominator, turning
''' down text with no top-level slash, and finding a vertical asymptote near a guess.
''' </summary>
Public Class RationalFunctionTests
    <Fact>
    Public Sub ReadsAFractionFromText()
        Assert.Equal(4, RationalFunction.Parse("(x+1)/(x-2)", "x", Mode.Radian).FunctionValue(3))
        Dim parsed As RationalFunction = Nothing
        Assert.True(RationalFunction.TryParse("(x+1)/(x-2)", "x", Mode.Radian, parsed))
        Assert.Equal(4, parsed.FunctionValue(3))
        Assert.Equal(4, New RationalFunction("x+1", "x-2", "x", Mode.Radian).FunctionValue(3))
        ' The split is made at the one slash outside parentheses, and each side keeps its own
        ' brackets.
        Assert.Equal({"(a/b)", "(c/d)"}, RationalFunction.SplitBrokenRational("(a/b)/(c/d)"))
    End Sub

    <Fact>
    Public Sub TextWithoutATopLevelSlashIsNoFraction()
        Dim parsed As RationalFunction = Nothing
        Assert.False(RationalFunction.TryParse("(x+1)*2", "x", Mode.Radian, parsed))
        ' The outer brackets enclose the slash, so it is not top level, and Parse gives Nothing
        ' instead of throwing.
        Assert.Null(RationalFunction.Parse("(1/x)", "x", Mode.Radian))
    End Sub

    <Fact>
    Public Sub VerticalAsymptoteNearAGuess()
        Dim first As New RationalFunction("x", "x-1", "x", Mode.Radian)
        Dim asymptote = RationalFunction.Parse("(x+1)/(x-2)", "x", Mode.Radian).VerticalAsymptote(1, 20, 3)
        Assert.Equal(2, asymptote.Digit)
        ' At x=2 the numerator is 3. Just left of 2 the denominator is negative, so f falls toward
        ' minus infinity; just right of 2 it rises toward plus infinity.
        Assert.Equal(ApproximationBehavior.TowardsMinusInfinty, asymptote.ApproximationBehaviorFromLeft)
        Assert.Equal(ApproximationBehavior.TowardsPlusInfinty, asymptote.ApproximationBehaviorFromRight)
        Assert.Equal("VerticalAsymptote at x=2" & Environment.NewLine & "x->2 ; x<2 ; f(x)->TowardsMinusInfinty" & _
                     Environment.NewLine & "x->2 ; x>2 ; f(x)->TowardsPlusInfinty", asymptote.ToString)
        Assert.Equal(1, first.VerticalAsymptote(0, 20, 3).Digit)
    End Sub

    <Fact>
    Public Sub NoZeroOfTheDenominatorIsNoAsymptote()
        Assert.Null(RationalFunction.Parse("1/(x^2+1)", "x", Mode.Radian).VerticalAsymptote(1, 20, 3))
        Assert.Null(New RationalFunction().VerticalAsymptote(0, 20, 3))
    End Sub

    <Fact>
    Public Sub AZeroOfTheNumeratorAtThePoleIsNoAsymptote()
        ' The numerator and the denominator are both zero at 1, so this pole must not be reported
        ' as an asymptote.
        Assert.Null(New RationalFunction("x-1", "x-1", "x", Mode.Radian).VerticalAsymptote(0.5, 20, 3))
    End Sub
End Class
