''' <summary>
''' Holds a term in one variable and evaluates it numerically through its own Parser, whose
''' trigonometric mode is set by the constructor. FunctionValue substitutes the number into the term
''' text and parses it again, so every other method costs one full parse per sample. Derivatives are
''' finite differences built on FunctionValue. Zeros, extrema, inflection points and intersections
''' are Newton iterations on those differences, and the integrals are midpoint sums.
''' </summary>
Public Class [Function]
    Private Property Variable As String
    Private parser As New Parser(Mode.Radian)
    ''' <summary>
    ''' Step for the second and third differences and for the neighbour probes in ExtremePoint.
    ''' </summary>
    Private Const H As Double = 0.1000000000000001
    Public Property FunctionTerm As String
    Public Sub New(ByVal term As String, ByVal var As String, ByVal mode As Mode)
        FunctionTerm = term.Trim()
        parser.TrigonometricMode = mode
        Variable = var

    End Sub
    Public Function FunctionValue(ByVal x As Double) As Double
        ' Every occurrence of the variable text is replaced by the number's text, fenced with the
        ' parser's empty character "|" so "2x" stays 2 times x, and the whole term is parsed
        ' again, so each sample costs one full parse.
        Return parser.Evaluate(Me.FunctionTerm.Replace(Variable, "|" & x.ToString & "|"))
    End Function
    Public Function FirstDerivationValue(ByVal x As Double) As Double
        ' Forward difference. For x^2 at 3 it gives (9.0000006 - 9) / 1e-7 ≈ 6.0000001.
        Dim deltax As Double = 10 ^ -7
        Return (FunctionValue(x + deltax) - FunctionValue(x)) / deltax
    End Function
    Public Function SecondDerivationValue(ByVal x As Double) As Double
        ' Central second difference. For x^2 the numerator is (x-H)^2 + (x+H)^2 - 2x^2 = 2H^2, so
        ' the result is 2 for any x.
        Return (FunctionValue(x - H) + FunctionValue(x + H) - 2 * FunctionValue(x)) / (H * H)

    End Function
    Public Function ThirdDerivationValue(ByVal x As Double) As Double
        ' Forward difference of the second difference, so each call costs six FunctionValue
        ' samples.
        Return (SecondDerivationValue(x + H) - SecondDerivationValue(x)) / H

    End Function
    ''' <summary>
    ''' Gibt die Extremstelle einer Funktion zurück
    ''' </summary>
    ''' <param name="guess">Nullstellenvermutung</param>
    ''' <param name="iterations">Anzahl an Iterationschritten, mindestens 1</param>
    ''' <param name="accurancy">Genauigkeit in Stellen nach dem Komma, Wert größer 0</param>
    ''' <returns>Gibt bei Erfolg den Extrempunkt zurück, sonst Nothing</returns>
    ''' <remarks>Keine Garantie, dass auch alle potentiellen Extremstellen bestimmt werden. Dafür sehr schnelle Berechnung</remarks>
    Public Function ExtremePoint(ByVal guess As Double, ByVal iterations As Integer, ByVal accurancy As Integer) As ExtremePoint
        ' Newton's method on f' for a fixed number of steps, with no check for convergence. For
        ' x^2 from guess 3, f' ≈ 6 and f'' ≈ 2, so one step lands near 0.
        For i As Integer = 0 To iterations - 1
            guess -= Me.FirstDerivationValue(guess) / Me.SecondDerivationValue(guess)
        Next
        ' The point is accepted only if f' rounds to 0 at the given number of decimals. The signs
        ' of f' at guess-H and guess+H then choose the type.
        If Math.Round(Me.FirstDerivationValue(guess), accurancy) = 0 Then
            If Me.FirstDerivationValue(guess - H) > 0 AndAlso Me.FirstDerivationValue(guess + H) < 0 Then
                Dim temp As New ExtremePoint()
                temp.Type = PointType.High
                ' x is rounded first, and y is the value at that rounded x.
                temp.Point = New FunctionPoint(Math.Round(guess, accurancy), Me.FunctionValue(Math.Round(guess, accurancy)))

                Return temp
            ElseIf Me.FirstDerivationValue(guess - H) < 0 AndAlso Me.FirstDerivationValue(guess + H) > 0 Then
                Dim temp As New ExtremePoint()
                temp.Type = PointType.Low
                temp.Point = New FunctionPoint(Math.Round(guess, accurancy), Me.FunctionValue(Math.Round(guess, accurancy)))

                Return temp
            ElseIf Me.FirstDerivationValue(guess - H) > 0 AndAlso Me.FirstDerivationValue(guess + H) > 0 OrElse Me.FirstDerivationValue(guess - H) < 0 AndAlso Me.FirstDerivationValue(guess + H) < 0 Then
                Dim temp As New ExtremePoint()
                temp.Type = PointType.Saddle
                temp.Point = New FunctionPoint(Math.Round(guess, accurancy), Me.FunctionValue(Math.Round(guess, accurancy)))

                Return temp
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Gibt die Wendestelle der Funktion zurück
    ''' </summary>
    ''' <param name="guess">Vermutung der Wendestelle</param>
    ''' <param name="iterations">Anzahl an Iterationen</param>
    ''' <param name="accurancy">Genauigkeit, Wert größer als 0</param>
    ''' <returns>Wendepunkt wenn vorhanden. Sonst Nothing</returns>
    Public Function PointOfInflection(ByVal guess As Double, ByVal iterations As Integer, ByVal accurancy As Integer) As InflectionPoint
        Dim leftdist, rightdist As Double
        For i As Integer = 0 To iterations - 1
            ' Newton's method on f'', using the third difference as its slope.
            guess -= Me.SecondDerivationValue(guess) / Me.ThirdDerivationValue(guess)
        Next
        ' f'' just left and just right of guess. Values that round to zero match neither branch.
        leftdist = Math.Round(Me.SecondDerivationValue(guess - 0.0001), accurancy)
        rightdist = Math.Round(Me.SecondDerivationValue(guess + 0.0001), accurancy)
        ' Left negative and right positive maps to RightToLeft. The opposite signs map to
        ' LeftToRight.
        If leftdist < 0 AndAlso rightdist > 0 Then
            Dim temp As New InflectionPoint
            ' Here y is taken at the unrounded guess and then rounded, unlike in ExtremePoint.
            temp.Point = New FunctionPoint(Math.Round(guess, accurancy), Math.Round(Me.FunctionValue(guess), accurancy))
            temp.CurveChange = CurveChange.RightToLeft
            Return temp
        ElseIf leftdist > 0 AndAlso rightdist < 0 Then
            Dim temp As New InflectionPoint
            temp.Point = New FunctionPoint(Math.Round(guess, accurancy), Math.Round(Me.FunctionValue(guess), accurancy))
            temp.CurveChange = CurveChange.LeftToRight
            Return temp
        End If
        Return Nothing
    End Function
    Public Function Zero(ByVal guess As Double, ByVal iterations As Integer) As Double
        For i As Integer = 0 To iterations - 1
            ' An exact zero slope returns NaN at once. Otherwise the guess after the last step is
            ' returned, whether or not it is a root.
            If Me.FirstDerivationValue(guess) <> 0 Then
                guess -= Me.FunctionValue(guess) / Me.FirstDerivationValue(guess)
            Else : Return Double.NaN
            End If

        Next
        Return guess
    End Function
    Public Function Tangent(ByVal x As Double) As [Function]
        ' Intercept b = f(x) - x·f'(x). For x^2 at 3 this is 9 - 3·6.0000001 ≈ -9.0000003.
        Dim intercept = Me.FunctionValue(x) - x * Me.FirstDerivationValue(x)

        ' Builds "m*var+b" text. "+-" becomes "-", so a negative intercept reads
        ' "6.0000001*x-9.0000003". The new Function keeps this parser's mode.
        Return New [Function](String.Concat(New String() {Me.FirstDerivationValue(x).ToString, "*", Me.Variable, "+", intercept.ToString}).Replace("+-", "-"), Me.Variable, parser.TrigonometricMode)
    End Function
    Public Function IntersectsWith(ByVal function2 As [Function], ByVal guess As Double, ByVal iterations As Integer) As Double
        For i As Integer = 0 To iterations - 1
            ' Newton's method on f - g, whose slope is the difference of the two forward
            ' differences.
            guess -= (Me.FunctionValue(guess) - function2.FunctionValue(guess)) / (Me.FirstDerivationValue(guess) - function2.FirstDerivationValue(guess))
        Next
        Return guess
    End Function

    Public Function Integral(ByVal a As Double, ByVal b As Double, ByVal deltax As Double) As Double
        Dim result As Double = 0
        Dim temp As Double
        ' Midpoint rule. The bound b - deltax/2 stops the loop before a strip that would start at
        ' b through floating drift. For a=0, b=1, deltax=0.5 the midpoints are 0.25 and 0.75, so
        ' f=x gives 0.5. NaN samples add nothing.
        For x As Double = a To b - deltax / 2 Step deltax
            temp = Me.FunctionValue(0.5 * (x + deltax + x))
            If Double.IsNaN(temp) = False Then
                result += temp * deltax
            End If
        Next
        Return result
    End Function
    Public Function RotationBody(ByVal a As Double, ByVal b As Double, ByVal deltax As Double) As Double
        Dim result As Double = 0
        Dim temp As Double
        ' The same midpoint sweep, summing f² strips for the volume of revolution.
        For x As Double = a To b - deltax / 2 Step deltax
            temp = Me.FunctionValue(0.5 * (x + deltax + x))
            If Double.IsNaN(temp) = False Then
                result += (temp ^ 2) * deltax
            End If
        Next
        Return Math.PI * result
    End Function

    Public Function ValueAverage(ByVal a As Double, ByVal b As Double, ByVal deltax As Double) As Double
        ' For a equal to b, the empty sum 0 times 1/0 = Infinity gives NaN.
        Return 1 / (b - a) * Integral(a, b, deltax)
    End Function
    Public Function Symmetry(ByVal iterations As Integer) As Symmetry
        Try
            ' Builds f(x)-(f(-x)). The variable text is used as a regex pattern, and the term is
            ' always built in Radian mode. Any exception here is swallowed, so the origin test
            ' still runs.
            Dim symX As New [Function](Me.FunctionTerm + "-(" + Text.RegularExpressions.Regex.Replace(Me.FunctionTerm, Me.Variable, "-" + Me.Variable) + ")", Me.Variable, Mode.Radian)

            ' f(x) - f(-x) is zero at the probe point for an even term.
            If symX.FunctionValue(2.0342) = 0 Then
                Return MathExpressionLib.Symmetry.Axis
            End If
        Catch ex As Exception

        End Try

        Try
            ' f(x)+(f(-x)) is exactly zero at the probe for an odd term.
            Dim symOrigin As New [Function](Me.FunctionTerm + "+(" + Text.RegularExpressions.Regex.Replace(Me.FunctionTerm, Me.Variable, "-" + Me.Variable) + ")", Me.Variable, Mode.Radian)


            If symOrigin.FunctionValue(2.0342) = 0 Then
                Return MathExpressionLib.Symmetry.Origin
            End If
        Catch ex As Exception

        End Try
        ' Reached when neither probe gives exactly 0, or when both terms fail to build or
        ' evaluate.
        Return MathExpressionLib.Symmetry.None
    End Function

End Class
