''' <summary>
''' Evaluates an infix formula. It splits the text into tokens, folds signs and E notation into
''' numbers, inserts implicit multiplication, converts to postfix with the shunting-yard algorithm,
''' then reduces.
''' </summary>
Public NotInheritable Class Parser

    ''' <summary>
    ''' These tables are shared and filled by the constructor. The Token.Content setter reads them,
    ''' so a Parser must exist before any Token is created.
    ''' </summary>
    Private Shared Functions() As String
    Private Shared Operators() As String

    Public Sub New(ByVal trigonometric_mode As Mode)
        TrigonometricMode = trigonometric_mode
        Functions = New String() {"sin(", "abs(", "cos(", "tan(", "asin(", "acos(", "atan(", "sqrt(", "log(", "ln("}
        Operators = New String() {"+", "-", "*", "/", "%", "^"}
        ValidTokens = New String() {"sin(", "E", "abs(", "cos(", "tan(", "asin(", _
                                    "acos(", "atan(", "sqrt(", "log(", "ln(", _
                                    "+", "-", "*", "/", "%", "^", "(", ")"}
    End Sub
    Public Property TrigonometricMode As Mode

    Private Shared ValidTokens() As String
    ''' <summary>
    ''' Fügt einen neuen String mithilfe der splitter-Variable in Tokens auf.
    ''' </summary>
    ''' <param name="expression">Der aufzuspaltende String</param>
    ''' <param name="splitter">Die "Fügeelemente" mit denen ein Ausdruck (String) zerlegt werden soll</param>
    ''' <returns>Eine Liste aus Token (Ein Ausdruck in seine Bestandteile zerlegt: Operatoren, Variable, Funktionen, Konstanten)</returns>
    ''' <remarks>Leerzeichen werden übersprungen. Leeres Zeichen: "|"</remarks>
    Private Function NewSplit(ByVal expression As String, ByVal splitter() As String) As List(Of Token)
        Dim result As New List(Of Token)
        ' Lowercase e and pi become fenced number text before splitting, so "2e" gives 2 and e.
        ' Uppercase E stays as the exponent marker.
        expression = expression.Replace("e", "|" & Math.E.ToString & "|").Replace("pi", "|" & Math.PI.ToString & "|")

        For Each word As String In splitter
            ' Each known token is fenced with "|" so the later Split separates it. Numbers stay as
            ' the text between fences.
            expression = expression.Replace(word, "|" & word & "|")

        Next
        ' "sin(" is fenced first, and its bracket is fenced again by the later "(" pass, giving
        ' "|sin|(||". This rejoins it to "|sin(|". Only a letter before the bracket marks a
        ' function, so "2(-3)" keeps its "(" apart.
        expression = System.Text.RegularExpressions.Regex.Replace(expression, "([a-z])\|\(\|\|", "$1(|")
        ' "asin(", "acos(" and "atan(" hold "sin(", "cos(" and "tan(", which are fenced first and
        ' leave "a|sin(|". This rejoins them to "|asin(|".
        expression = expression.Replace("a|sin(", "|asin(").Replace("a|cos(", "|acos(").Replace("a|tan(", "|atan(")
        For Each str As String In expression.Split("|"c)
            result.Add(New Token(str))
        Next
        ' Adjacent fences leave empty pieces, which are dropped.
        result.RemoveAll(Function(item) item.Content = "")
        Return result

    End Function
    ''' <summary>
    ''' Die Zahl -1 im Ausdruck, aufgelöst als Subtraktion, wird nun in das korrigiert, was es mathematisch bedeutet
    ''' </summary>
    ''' <param name="tokens">Tokenliste, in der negative Zahlen korrigiert werden sollen</param>
    ''' <returns>Token-Liste</returns>
    Private Function CorrectNegation(ByVal tokens As List(Of Token)) As List(Of Token)
        ' A leading minus is folded into the first number: "-3+2" becomes -3, +, 2. Before a
        ' bracket or function it is read as 0 minus: "-(2+3)" becomes 0, -, (2+3).
        If tokens(0).Content = "-" AndAlso tokens(1).Type = TokenType.Number Then
            tokens(1).Content = "-" + tokens(1).Content
            tokens.RemoveAt(0)
        ElseIf tokens(0).Content = "-" Then
            tokens.Insert(0, New Token("0"))
        End If
        ' The upper bound is fixed when the loop starts, while RemoveAt shortens the list. The
        ' inner check stops the loop once i runs past the end.
        For i As Integer = 1 To tokens.Count - 2
            If i <= tokens.Count - 1 Then
                ' A minus after an operator or function opener is a sign: "2*-3" becomes 2, *, -3.
                If tokens(i).Content = "-" AndAlso tokens(i + 1).Type = TokenType.Number AndAlso ( _
                    Operators.Contains(tokens(i - 1).Content) OrElse Functions.Contains(tokens(i - 1).Content)) Then
                    tokens(i + 1).Content = "-" & tokens(i + 1).Content
                    tokens.RemoveAt(i)
                End If


                ' "(" is in neither Operators nor Functions, so "(-3" needs its own case. Like a
                ' leading minus, "(-sin(" becomes (, 0, -, sin(.
                If tokens(i - 1).Content = "(" AndAlso tokens(i).Content = "-" AndAlso tokens(i + 1).Type = TokenType.Number Then
                    tokens(i + 1).Content = "-" & tokens(i + 1).Content
                    tokens.RemoveAt(i)
                ElseIf tokens(i - 1).Content = "(" AndAlso tokens(i).Content = "-" Then
                    tokens.Insert(i, New Token("0"))
                End If
            Else : Exit For
            End If

        Next
        Return tokens
    End Function
    Private Function WriteInFull(ByVal list As List(Of Token)) As List(Of Token)
        ' Runs backwards, so an insertion only shifts pairs that were already checked.
        For i As Integer = list.Count - 2 To 0 Step -1
            ' Implicit multiplication: "2sin(" becomes 2*sin(, "2(" becomes 2*(, ")(" becomes )*(,
            ' and "2e" (two numbers) becomes 2*e.
            If list(i).Type = TokenType.Number AndAlso (list(i + 1).Type = TokenType.Function OrElse list(i + 1).Content = "(" OrElse list(i + 1).Type = TokenType.Number) Then
                list.Insert(i + 1, New Token("*"))

            ElseIf list(i).Content = ")" AndAlso list(i + 1).Content = "(" Then
                list.Insert(i + 1, New Token("*"))
            End If
        Next
        Return list
    End Function
    ''' <summary>
    ''' Behandelt die E-Schreibweise richtig. Also 2E-3 = 0.002 und so weiter
    ''' </summary>
    ''' <param name="list">Die List aus der das Exponentialproblem entfernt werden soll</param>
    ''' <returns>Token-Liste</returns>
    Private Function SolveExponentialProblem(ByVal list As List(Of Token)) As List(Of Token)
        ' Rejoins E notation such as 2, E, -, 3 into "2E-3", which parses as 0.002.
        ' Double.ToString writes small substituted values this way, for example 1E-05. The sign
        ' after E survives CorrectNegation because E is not an operator.
        Do Until list.Any(Function(item) item.Content = "E") = False
            For i As Integer = 1 To list.Count - 2
                If list(i).Content = "E" AndAlso list(i - 1).Type = TokenType.Number AndAlso _
                (list(i + 1).Content = "+" OrElse list(i + 1).Content = "-") AndAlso list(i + 2).Type = TokenType.Number Then
                    list(i - 1).Content &= list(i).Content & list(i + 1).Content & list(i + 2).Content
                    list.RemoveRange(i, 3)
                    ' Each merge shifts the indices, so the scan restarts from the beginning.
                    Continue Do

                ElseIf list(i).Content = "E" AndAlso list(i - 1).Type = TokenType.Number AndAlso list(i + 1).Type = TokenType.Number Then
                    list(i - 1).Content &= list(i).Content & list(i + 1).Content
                    list.RemoveRange(i, 2)
                    Continue Do
                End If
            Next
            ' A scan without a merge leaves an E that belongs to no number, and stops.
            Exit Do
        Loop
        Return list

    End Function
    ''' <summary>
    ''' Parst einen Ausdruck
    ''' </summary>
    ''' <param name="Expression">Der Ausdruck</param>
    ''' <returns>Ergebnis des Ausdrucks</returns>
    Public Function Evaluate(ByVal Expression As String) As Double
        If String.IsNullOrEmpty(Expression) Then
            Throw New ArgumentException("Kein gültiger Ausdruck")


        End If


        'Ausdruck aufteilen
        Dim temp As List(Of Token) = NewSplit(Expression, ValidTokens)
        'Zahlen korrigieren, die das Programm als Funktin auffasst
        temp = CorrectNegation(temp)
        temp = SolveExponentialProblem(temp)
        ' A lone number needs no conversion.
        If temp.Count = 1 Then
            Return temp(0).Value
        End If

        'Es wird eine neue Liste erstellt, in der für brauchbare Operatoren Multiplikationszeichen eingefügt wurden
        temp = WriteInFull(temp)
        'Shunting Yard
        temp = ShuntingYard(temp)
        ' Reduces the postfix list in place. The first operator found takes the two values before
        ' it, and a function takes the one value before it. "2 3 4 * +" becomes "2 12 +", then 14.
        Do Until temp.Any(Function(item) item.Type = TokenType.Operator OrElse item.Type = TokenType.Function) = False
            For i As Integer = 0 To temp.Count - 1
                If temp(i).Type = TokenType.Operator Then
                    ' temp(i - 2) is the left operand, which matters for -, /, % and ^: "8 2 /"
                    ' gives 4. The result is written back as text and reparsed, so intermediates
                    ' keep only the digits ToString writes.
                    temp(i).Content = Calculate(temp(i).Content, temp(i - 2).Value, temp(i - 1).Value).ToString
                    temp.RemoveRange(i - 2, 2)
                    Exit For

                ElseIf temp(i).Type = TokenType.Function Then
                    ' The 0 passed as the right operand is not read by any function case in
                    ' Calculate.
                    temp(i).Content = Calculate(temp(i).Content, temp(i - 1).Value, 0).ToString
                    temp.RemoveRange(i - 1, 1)
                    Exit For
                End If

            Next
        Loop
        Return temp(0).Value


    End Function

    ''' <summary>
    ''' Ein Programm zur Auswertung von Ausdrücken
    ''' </summary>
    Private Function ShuntingYard(ByVal tokens As List(Of Token)) As List(Of Token)

        Dim in_order As New List(Of Token)
        Dim stack As New Stack(Of Token)
        For Each token As Token In tokens
            If token.Type = TokenType.Number Then
                in_order.Add(token)
            ElseIf token.Type = TokenType.Function OrElse token.Content = "(" Then
                ' Function tokens include their "(", so they act as the bracket that the matching
                ' ")" closes.
                stack.Push(token)
            ElseIf token.Content = ")" Then

                ' On ")", operators are output until a function or "(" is on top. A function is
                ' then output itself; a plain "(" is dropped.
                While stack.Peek().Type <> TokenType.Function AndAlso stack.Peek().Content <> "(" AndAlso stack.Count <> 0
                    in_order.Add(stack.Pop())
                End While
                If stack.Peek().Content <> "(" Then
                    in_order.Add(stack.Pop())

                Else
                    stack.Pop()
                End If

            ElseIf token.Type = TokenType.Operator AndAlso stack.Count = 0 Then
                stack.Push(token)
            ElseIf stack.Count > 0 AndAlso token.Type = TokenType.Operator Then

                ' Pops while the stacked operator binds tighter, or binds equally and the incoming
                ' one is left-associative. So 8-3-2 gives (8-3)-2 = 3, while 2^3^2 gives 2^(3^2) =
                ' 512.
                While stack.Count > 0 AndAlso token.EvaluatesBefore(stack.Peek()) AndAlso stack.Peek().Content <> "(" AndAlso stack.Peek().Type <> TokenType.Function
                    in_order.Add(stack.Pop())

                End While
                stack.Push(token)
            End If
        Next

        While stack.Count > 0
            in_order.Add(stack.Pop())
        End While
        Return in_order
    End Function


    ''' <summary>
    ''' In degree mode the argument of sin, cos and tan is converted to radians, and the result of
    ''' asin, acos and atan back to degrees. sin(30) gives about 0.5 and asin(0.5) about 30.
    ''' </summary>
    Private Function Calculate(ByVal op As String, ByVal left As Double, ByVal right As Double) As Double
        Select Case op
            Case "^"
                Return left ^ right
            Case "*"
                Return left * right
            Case "/"
                Return left / right
            Case "%"
                ' Mod on Doubles keeps the sign of the left operand: -7 % 3 gives -1.
                Return left Mod right
            Case "+"
                Return left + right
            Case "-"
                Return left - right
            Case "sin("
                If Me.TrigonometricMode = Mode.Radian Then
                    Return Math.Sin(left)
                Else
                    Return Math.Sin(left * Math.PI / 180)
                End If
            Case "cos("
                If Me.TrigonometricMode = Mode.Radian Then
                    Return Math.Cos(left)
                Else
                    Return Math.Cos(left * Math.PI / 180)
                End If
            Case "tan("
                If Me.TrigonometricMode = Mode.Radian Then
                    Return Math.Tan(left)
                Else
                    Return Math.Tan(left * Math.PI / 180)
                End If
            Case "asin("
                If Me.TrigonometricMode = Mode.Radian Then
                    Return Math.Asin(left)
                Else
                    Return Math.Asin(left) * 180 / Math.PI
                End If
            Case "acos("
                If Me.TrigonometricMode = Mode.Radian Then
                    Return Math.Acos(left)
                Else
                    Return Math.Acos(left) * 180 / Math.PI
                End If
            Case "atan("
                If Me.TrigonometricMode = Mode.Radian Then
                    Return Math.Atan(left)
                Else
                    Return Math.Atan(left) * 180 / Math.PI
                End If
            Case "abs("
                Return Math.Abs(left)
            Case "log("
                ' log is base 10, ln is natural.
                Return Math.Log10(left)
            Case "ln("
                Return Math.Log(left)
            Case "sqrt("
                Return Math.Sqrt(left)
        End Select
    End Function
    ''' <summary>
    ''' Die kleinste Informationseinheit des Parsers
    ''' </summary>
    Friend Class Token
        ''' <summary>
        ''' Legt die Priorität der Operatoren fest. Wert steht für die Priorität.
        ''' </summary>
        Private Priority As New Dictionary(Of String, Integer)
        ''' <summary>
        ''' Both tables are rebuilt for every Token. Priorities are 0 for + and -, 1 for *, / and %,
        ''' 2 for ^ and functions, and -1 for brackets.
        ''' </summary>
        Private Associativity As New Dictionary(Of String, Associvity)
        Private _content As String

        Sub New(ByVal Tokencontent As String)

            Content = Tokencontent

            Priority.Add("+", 0)
            Priority.Add("-", 0)
            Priority.Add("*", 1)
            Priority.Add("/", 1)
            Priority.Add("%", 1)
            Priority.Add("^", 2)
            Priority.Add("(", -1)
            Priority.Add(")", -1)
            Priority.Add("sin(", 2)
            Priority.Add("cos(", 2)
            Priority.Add("tan(", 2)
            Priority.Add("asin(", 2)
            Priority.Add("acos(", 2)
            Priority.Add("atan(", 2)
            Priority.Add("sqrt(", 2)
            Priority.Add("log(", 2)
            Priority.Add("ln(", 2)
            Priority.Add("abs(", 2)


            Associativity.Add("+", Associvity.Left)
            Associativity.Add("-", Associvity.Left)
            Associativity.Add("*", Associvity.Left)
            Associativity.Add("/", Associvity.Left)
            Associativity.Add("%", Associvity.Left)
            Associativity.Add("^", Associvity.Right)
            Associativity.Add("(", Associvity.None)
            Associativity.Add(")", Associvity.None)
            Associativity.Add("sin(", Associvity.Right)
            Associativity.Add("cos(", Associvity.Right)
            Associativity.Add("tan(", Associvity.Right)
            Associativity.Add("asin(", Associvity.Right)
            Associativity.Add("acos(", Associvity.Right)
            Associativity.Add("atan(", Associvity.Right)
            Associativity.Add("sqrt(", Associvity.Right)
            Associativity.Add("log(", Associvity.Right)
            Associativity.Add("ln(", Associvity.Right)
            Associativity.Add("abs(", Associvity.Right)
        End Sub

        Public Property Value As Double
        Public Property Type As TokenType
        ''' <summary>
        ''' Wird aufgerufen, sobald der Inhalt des Tokens gesetzt wird
        ''' </summary>
        Public Property Content As String
            Set(ByVal value As String)
                _content = value
                ' TryParse sets Value as a side effect, and sets it to 0 when it fails. It and the
                ' ToString calls that produce number text both use the current culture. Text
                ' matching none of the tests, such as brackets or E, keeps its earlier Type.
                If Double.TryParse(_content, Me.Value) Then
                    Me.Type = TokenType.Number
                ElseIf Operators.Contains(_content) Then
                    Me.Type = TokenType.Operator
                ElseIf Functions.Contains(_content) Then
                    Me.Type = TokenType.Function
                End If
            End Set
            Get
                Return _content
            End Get
        End Property
        ''' <summary>
        ''' True when the older token on the stack must be output before this one is pushed. If
        ''' either token lacks an entry in both tables, the function returns False.
        ''' </summary>
        Public Function EvaluatesBefore(ByVal older As Token) As Boolean
            If Priority.Keys.Contains(older.Content) AndAlso Associativity.Keys.Contains(older.Content) AndAlso _
                Priority.Keys.Contains(Me.Content) AndAlso Associativity.Keys.Contains(Me.Content) Then
                Return (Priority(older.Content) > Priority(Me.Content) OrElse (Priority(older.Content) = Priority(Me.Content) AndAlso Associativity(Me.Content) = Associvity.Left))

            End If
        End Function

    End Class

End Class
