''' <summary>
''' Holds points on a function's graph: a plain X/Y pair, plus extreme and inflection points that
''' wrap a pair with a PointType or CurveChange tag and build their text from its ToString.
''' </summary>
Public Class FunctionPoint
    Public Property X As Double
    Public Property Y As Double

    Sub New(x As Double, y As Double)
        Me.X = x
        Me.Y = y
    End Sub

    Public Overrides Function ToString() As String
        ' Double.ToString uses the current culture, so X=1.5, Y=2 gives "(1.5|2)" or "(1,5|2)".
        Return "(" & X.ToString & "|" & Y.ToString & ")"
    End Function

End Class

''' <summary>
''' Provides information about minimum and maximum points of a function.
''' </summary>
Public Class ExtremePoint
    Private _type As PointType

    Public Property Type As PointType
        Get
            Return _type
        End Get
        Set(value As PointType)
            _type = value
        End Set
    End Property

    Public Property Point As FunctionPoint

    Public Overrides Function ToString() As String
        ' Point must be set first, because its ToString is called on it.
        Return String.Join(" ", Type.ToString, Point.ToString)
    End Function

End Class

Public Class InflectionPoint
    Public Property Point As FunctionPoint
    Public Property CurveChange As CurveChange

    Public Overrides Function ToString() As String
        Return Point.ToString & " " & CurveChange.ToString
    End Function

End Class
