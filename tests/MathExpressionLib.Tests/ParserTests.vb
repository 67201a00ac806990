''' <summary>
''' Checks Parser.Evaluate on constants, functions, operator order, signs, exponent notation,
''' implicit multiplication and angle modes, with expected values worked by hand.
''' </summary>
Public Class ParserTests
    Private ReadOnly radian As New Parser(Mode.Radian)

    <Fact>
    Public Sub EvaluatesAFormulaWithFunctionsAndConstants()
        Assert.Equal(7, radian.Evaluate("1+2*3"))
        Assert.Equal(4, radian.Evaluate("sqrt(16)"))
        Assert.Equal(5, radian.Evaluate("abs(-5)"))
        Assert.Equal(2, radian.Evaluate("log(100)"), 9)
        Assert.Equal(1, radian.Evaluate("ln(e)"), 9)
        Assert.Equal(Math.PI, radian.Evaluate("pi"), 9)
    End Sub

    <Fact>
    Public Sub EmptyTextThrowsArgumentException()
        ' Empty input must raise ArgumentException itself, not just any error.
        Assert.Throws(Of ArgumentException)(Function() radian.Evaluate(""))
    End Sub

    <Fact>
    Public Sub AnEThatBelongsToNoNumberEndsInAnError()
        ' An uppercase E with no exponent digits after it must fail, while "2e" in the theory
        ' below reads as 2 times the constant e.
        Assert.ThrowsAny(Of Exception)(Function() radian.Evaluate("2E"))
    End Sub

    ''' <summary>
    ''' 2^3^2 must be 2^9=512, so ^ groups to the right, while 8-3-2=(8-3)-2=3 and 16/4/2=(16/4)/2=2
    ''' show that - and / group to the left.
    ''' </summary>
    <Theory>
    <InlineData("2^3^2", 512)>
    <InlineData("8-3-2", 3)>
    <InlineData("16/4/2", 2)>
    <InlineData("2*3^2-4/2", 16)>
    <InlineData("-3+2", -1)>
    <InlineData("2*-3", -6)>
    <InlineData("(-3+1)*2", -4)>
    <InlineData("-(2+3)", -5)>
    <InlineData("2*(-sqrt(4))", -4)>
    <InlineData("2E-3", 0.002)>
    <InlineData("2E3+1", 2001)>
    <InlineData("2(3+1)", 8)>
    <InlineData("2(-3)", -6)>
    <InlineData("2e", 2 * Math.E)>
    <InlineData("2pi", 2 * Math.PI)>
    <InlineData("(1+1)(2+1)", 6)>
    <InlineData("3sqrt(4)", 6)>
    Public Sub FollowsPrecedenceAssociativitySignsENotationAndImplicitMultiplication(formula As String, expected As Double)
        Assert.Equal(expected, radian.Evaluate(formula))
    End Sub

    ''' <summary>
    ''' In Degree mode both the arguments of sin, cos and tan and the results of asin, acos and atan
    ''' are in degrees, so asin(0.5) gives 30. Radian mode uses radians throughout.
    ''' </summary>
    <Theory>
    <InlineData(Mode.Degree, "sin(30)", 0.5)>
    <InlineData(Mode.Degree, "cos(60)", 0.5)>
    <InlineData(Mode.Degree, "tan(45)", 1)>
    <InlineData(Mode.Radian, "sin(pi/6)", 0.5)>
    <InlineData(Mode.Radian, "cos(pi/3)", 0.5)>
    <InlineData(Mode.Radian, "tan(pi/4)", 1)>
    <InlineData(Mode.Degree, "asin(0.5)", 30)>
    <InlineData(Mode.Degree, "acos(0.5)", 60)>
    <InlineData(Mode.Degree, "atan(1)", 45)>
    <InlineData(Mode.Radian, "asin(1)", Math.PI / 2)>
    <InlineData(Mode.Radian, "2atan(1)", Math.PI / 2)>
    Public Sub TrigonometryFollowsTheMode(mode As Mode, formula As String, expected As Double)
        Assert.Equal(expected, New Parser(mode).Evaluate(formula), 9)
    End Sub
End Class
