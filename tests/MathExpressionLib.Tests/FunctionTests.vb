''' <summary>
''' Checks [Function] against answers worked by hand: values, derivatives, searches from a guess,
''' tangent, intersection, integral measures and symmetry. Each test builds a fresh function through
''' Term, so tests share no state.
''' </summary>
Public Class FunctionTests
    Private Shared Function Term(text As String) As [Function]
        Return New [Function](text, "x", Mode.Radian)
    End Function

    <Fact>
    Public Sub FunctionValueSubstitutesTheVariable()
        Assert.Equal(4, Term("x^2").FunctionValue(-2))
        Assert.Equal(6, Term("2x").FunctionValue(3))
    End Sub

    <Fact>
    Public Sub DerivativesAtAPoint()
        Assert.Equal(6, Term("x^2").FirstDerivationValue(3), 4)
        Assert.Equal(6, Term("x^3").SecondDerivationValue(1), 4)
        Assert.Equal(6, Term("x^3").ThirdDerivationValue(1), 4)
    End Sub

    <Fact>
    Public Sub ExtremePointNearAGuess()
        Dim f = Term("x^3-3*x")
        ' For x^3-3*x the slope 3x^2-3 is zero at 1 and -1, where f(1)=-2 and f(-1)=2; the guess
        ' decides which one is found.
        Assert.Equal("Low (1|-2)", f.ExtremePoint(2, 20, 3).ToString)
        Assert.Equal("High (-1|2)", f.ExtremePoint(-2, 20, 3).ToString)
        Assert.Equal(PointType.Saddle, Term("x^3").ExtremePoint(1, 20, 3).Type)
        Assert.Null(Term("2*x+1").ExtremePoint(1, 20, 3))
    End Sub

    <Fact>
    Public Sub PointOfInflectionNearAGuess()
        ' The second derivative 6x-6 is zero at 1, where f(1)=1-3=-2.
        Assert.Equal("(1|-2) RightToLeft", Term("x^3-3*x^2").PointOfInflection(3, 20, 3).ToString)
        Assert.Equal(CurveChange.LeftToRight, Term("3*x^2-x^3").PointOfInflection(3, 20, 3).CurveChange)
        Assert.Null(Term("x^2").PointOfInflection(1, 20, 3))
    End Sub

    <Fact>
    Public Sub ZeroNearAGuess()
        Assert.Equal(2, Term("x^2-4").Zero(1, 20), 9)
        Assert.True(Double.IsNaN(Term("5+0*x").Zero(1, 20)))
    End Sub

    <Fact>
    Public Sub TangentAtAPoint()
        Dim tangent = Term("x^2").Tangent(3)
        ' At x=3 the slope is 6 and f(3)=9, which gives 6x-9; at x=4 that line gives 24-9=15.
        Assert.Matches("^6\.0\d*\*x-9\.0\d*$", tangent.FunctionTerm)
        Assert.Equal(15, tangent.FunctionValue(4), 4)
    End Sub

    <Fact>
    Public Sub IntersectionNearAGuess()
        Assert.Equal(2, Term("x^2").IntersectsWith(Term("x+2"), 3, 20), 6)
    End Sub

    <Fact>
    Public Sub IntegralByTheMidpointRuleEndsAtB()
        Assert.Equal(0.5, Term("x").Integral(0, 1, 0.1), 9)
        Assert.Equal(1, Term("1+0*x").Integral(0, 1, 0.5), 9)
        ' The expected 2/3 is the area from 0 to 1 alone, so the part below 0, where sqrt has no
        ' real value, must add nothing.
        Assert.Equal(2 / 3, Term("sqrt(x)").Integral(-1, 1, 0.001), 4)
    End Sub

    <Fact>
    Public Sub VolumeOfTheSolidOfRevolution()
        ' A cone: pi times the integral of x^2 from 0 to 1 is pi/3, and the loose tolerance
        ' absorbs the step error.
        Assert.Equal(Math.PI / 3, Term("x").RotationBody(0, 1, 0.1), 0.005)
    End Sub

    <Fact>
    Public Sub MeanValueOnAnInterval()
        ' The integral of x^2 from 0 to 3 is 9, and 9 divided by the width 3 is 3.
        Assert.Equal(3, Term("x^2").ValueAverage(0, 3, 0.001), 5)
    End Sub

    <Theory>
    <InlineData("x^2", Symmetry.Axis)>
    <InlineData("x^4-x^2", Symmetry.Axis)>
    <InlineData("cos(x)", Symmetry.Axis)>
    <InlineData("x^3", Symmetry.Origin)>
    <InlineData("x^3-x", Symmetry.Origin)>
    <InlineData("sin(x)", Symmetry.Origin)>
    <InlineData("-sin(x)", Symmetry.Origin)>
    <InlineData("x^2+x", Symmetry.None)>
    Public Sub SymmetryToTheAxisOrTheOrigin(text As String, expected As Symmetry)
        Assert.Equal(expected, Term(text).Symmetry(12))
    End Sub
End Class
