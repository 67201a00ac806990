''' <summary>
''' Example: with one argument, prints the value of a formula; with a term in x and a guess,
''' prints what [Function] finds near that guess.
''' </summary>
Module Program
    Sub Main(args As String())
        If args.Length = 1 Then
            Console.WriteLine(New Parser(Mode.Radian).Evaluate(args(0)))
            Return
        End If
        Dim guess As Double = Double.Parse(args(1))
        Dim f As New [Function](args(0), "x", Mode.Radian)
        Console.WriteLine("f(" & guess & ") = " & f.FunctionValue(guess))
        Console.WriteLine("f'(" & guess & ") = " & f.FirstDerivationValue(guess))
        Console.WriteLine("zero: " & f.Zero(guess, 20))
        Console.WriteLine("extreme point: " & If(f.ExtremePoint(guess, 20, 3)?.ToString, "none"))
        Console.WriteLine("point of inflection: " & If(f.PointOfInflection(guess, 20, 3)?.ToString, "none"))
        Console.WriteLine("tangent: " & f.Tangent(guess).FunctionTerm)
        Console.WriteLine("symmetry: " & f.Symmetry(12).ToString)
        Console.WriteLine("integral from 0 to 2: " & f.Integral(0, 2, 0.001))
        Dim rational As RationalFunction = Nothing
        If RationalFunction.TryParse(args(0), "x", Mode.Radian, rational) Then
            Console.WriteLine(If(rational.VerticalAsymptote(guess, 20, 3)?.ToString, "no vertical asymptote"))
        End If
    End Sub
End Module
