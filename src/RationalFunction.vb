Public Class VerticalAsymptote
    ''' <summary>
    ''' Returns or sets the Asymptote Point
    ''' </summary>
    Public Property Digit As Double
    ''' <summary>
    ''' Returns or sets the Approximation for Digit from the left side
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>for example there may be a vertical Asymptote at x=0 for the function
    ''' f(x)=1/x
    ''' than f(x)->+infinty for x->0 respectivly for x&lt;0 f(x)->-infinty
    ''' in this case for Digit = 0 the Property of ApprioximationBehaviorFromLeft
    ''' is -infinty and the Property ApprioximationBehaviorFromRight is +infinty</remarks>
    Public Property ApproximationBehaviorFromLeft As ApproximationBehavior
    ''' <summary>
    ''' Returns or sets the Approximation for Digit from the Right side
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>for example there may be a vertical Asymptote at x=0 for the function
    ''' f(x)=1/x
    ''' than f(x)->+infinty for x->0 respectivly for x&lt;0 f(x)->-infinty
    ''' in this case for Digit = 0 the Property of ApprioximationBehaviorFromLeft
    ''' is -infinty and the Property ApprioximationBehaviorFromRight is +infinty</remarks>
    Public Property ApproximationBehaviorFromRight As ApproximationBehavior

    Public Sub New(digit As Double, behaviorfromleft As ApproximationBehavior, behaviorfromright As ApproximationBehavior)
        _Digit = digit
        Me.ApproximationBehaviorFromLeft = behaviorfromleft
        Me.ApproximationBehaviorFromRight = behaviorfromright
    End Sub

    Public Overrides Function ToString() As String
        ' Digit is converted to text with the current culture's number format.
        Return "VerticalAsymptote at x=" & Me.Digit & Environment.NewLine & "x->" & Me.Digit & " ; x<" & Me.Digit & " ; f(x)->" & _
            Me.ApproximationBehaviorFromLeft.ToString & Environment.NewLine & _
            "x->" & Me.Digit & " ; x>" & Me.Digit & " ; f(x)->" & Me.ApproximationBehaviorFromRight.ToString
    End Function
End Class
''' <summary>
''' Represents a rational function
''' </summary>
''' <remarks>inherits the Function Class</remarks>
Public Class RationalFunction
    Inherits [Function]
    ''' <summary>
    ''' The Function of the Numerator
    ''' </summary>
    Public Property NumeratorFunction As [Function]
    ''' <summary>
    ''' The Function of the Denominator
    ''' </summary>
    Public Property DenominatorFunction As [Function]
    ''' <summary>
    ''' Returns or sets the Mode RadianDegree
    ''' </summary>
    ''' <remarks>Mode Radian = 0 -> Radian ; Mode Degree = 1 -> Degree</remarks>
    Public Shared Shadows Property Mode As Mode
    ''' <summary>
    ''' Returns or sets the Variable of the Functionterm
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Shadows Property Variable As String
    Public Sub New()
        ' The term 1 is read as 1/1.
        MyBase.New("1", "x", MathExpressionLib.Mode.Radian)
        NumeratorFunction = New [Function]("1", "x", MathExpressionLib.Mode.Radian)
        DenominatorFunction = New [Function]("1", "x", MathExpressionLib.Mode.Radian)
    End Sub
    Public Sub New(ByVal numeratorterm As String, ByVal denominatorterm As String, ByVal var As String, ByVal mode As Mode)
        ' Both parts are bracketed so the division stays the outermost operation. "x+1" and "x-2"
        ' become "(x+1)/(x-2)", not "x+1/x-2".
        MyBase.New("(" & numeratorterm & ")/(" & denominatorterm & ")", var, mode)
        ' Numerator and denominator belong to this instance. Variable and mode are Shared, so every
        ' new RationalFunction, Parse or TryParse call replaces them for all instances.
        NumeratorFunction = New [Function](numeratorterm, var, mode)
        DenominatorFunction = New [Function](denominatorterm, var, mode)
        RationalFunction.Variable = var
        _Mode = mode
    End Sub


    ''' <summary>
    ''' Splits string term source (as first parameter) to an Array of strings: numerator, denominator
    ''' according to the BracketError in pair to solve the BracketError
    ''' </summary>
    ''' <param name="term"></param>
    ''' <returns>Returns Array. Index(0) -> numerator; Array(1) -> denominator</returns>
    ''' <remarks>just call with SplitBrokenRational(SampleTerm)</remarks>
    Public Shared Function SplitBrokenRational(ByVal term As String) As String()
        ' Tracks bracket depth. A slash splits the term only at depth zero, so "(a/b)/(c/d)" gives
        ' "(a/b)" and "(c/d)".
        Dim BracketCount As Integer = 0
        For i = 0 To term.Length - 1
            Select Case term(i)
                Case "("
                    BracketCount += 1
                Case ")"
                    BracketCount -= 1
                Case "/"
                    ' The first top-level slash wins, so "1/x/2" gives "1" and "x/2".
                    If BracketCount = 0 Then
                        Dim arr(1) As String
                        arr(0) = term.Substring(0, i)
                        arr(1) = term.Substring(i + 1)
                        Return arr
                    End If
            End Select
        Next
        ' Nothing is returned when the term holds no top-level slash, e.g. "x+1" or "(1/x)".
        Return Nothing
    End Function
    ''' <summary>
    ''' Tries to parse the given string object to a rationalfunction of the given variable var
    ''' </summary>
    ''' <param name="object">the string representing the math expression</param>
    ''' <param name="var">the variable</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TryParse(ByVal [object] As String, ByVal var As String, ByVal mode As Mode, ByRef brokenrational As RationalFunction) As Boolean
        ' SplitBrokenRational yields either Nothing or exactly two parts.
        Dim tmp = SplitBrokenRational([object])
        If tmp Is Nothing OrElse tmp.Count > 2 Then
            Return False
        Else
            Variable = var
            _Mode = mode
            brokenrational = New RationalFunction(tmp(0), tmp(1), Variable, mode)
            Return True
        End If
    End Function
    ''' <summary>
    ''' Parses the given string object to a rationalfunction of the given variable var
    ''' </summary>
    ''' <param name="object">the string representing the math expression</param>
    ''' <param name="var">the variable</param>
    ''' <returns>the rational function</returns>
    ''' <remarks></remarks>
    Public Shared Shadows Function Parse(ByVal [object] As String, ByVal var As String, ByVal mode As Mode) As RationalFunction
        Dim tmp = SplitBrokenRational([object])
        If tmp IsNot Nothing AndAlso tmp.Count = 2 Then
            Variable = var
            _Mode = mode
            Return New RationalFunction(tmp(0), tmp(1), Variable, mode)
        Else : Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Approximates and computes a vertical asymptote of a rational Function
    ''' </summary>
    ''' <param name="guess">The approximated value for x</param>
    ''' <param name="iterations">Delta to next approximation</param>
    ''' <param name="accurancy">digits behind comma</param>
    ''' <returns>Returns a Digit whith a vertical FunctionMap f(9digit)=infinty</returns>
    ''' <remarks>iterations and accuracy are for both instances (Numerator and Function)</remarks>
    Public Overloads Function VerticalAsymptote(ByVal guess As Double, ByVal iterations As Integer, ByVal accurancy As Integer) As VerticalAsymptote
        Dim denominatorDigit As Double = Me.DenominatorFunction.Zero(guess, iterations)
        ' An asymptote needs the denominator to round to zero there and the numerator not to.
        ' Otherwise, as when Newton's method finds no zero, Nothing is returned. Math.Round
        ' requires accurancy between 0 and 15.
        If System.Math.Round(Me.DenominatorFunction.FunctionValue(denominatorDigit), accurancy) = 0 AndAlso _
            System.Math.Round(Me.NumeratorFunction.FunctionValue(denominatorDigit), accurancy) <> 0 Then
            denominatorDigit = System.Math.Round(denominatorDigit, accurancy)

            Dim left As ApproximationBehavior
            Dim right As ApproximationBehavior
            'Wert links annähern
            If Me.FunctionValue(denominatorDigit - 0.01) < 0 Then left = ApproximationBehavior.TowardsMinusInfinty Else left = ApproximationBehavior.TowardsPlusInfinty
            If Me.FunctionValue(denominatorDigit + 0.01) < 0 Then right = ApproximationBehavior.TowardsMinusInfinty Else right = ApproximationBehavior.TowardsPlusInfinty
            Return New VerticalAsymptote(denominatorDigit, left, right)
        End If
        Return Nothing
    End Function
End Class
