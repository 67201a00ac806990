''' <summary>
''' Enumerations for the expression library; RationalFunction passes Mode on to its functions, and
''' VerticalAsymptote stores one ApproximationBehavior per side.
''' </summary>
Public Enum Associvity
    Left
    Right
    None
End Enum
Public Enum TokenType
    [Operator]
    [Function]
    Number
End Enum
Public Enum Mode
    Radian
    Degree
End Enum
Public Enum Symmetry
    Origin
    Axis
    None
End Enum
''' <summary>
''' RationalFunction picks one per side from the function's sign 0.01 away from the asymptote:
''' negative gives TowardsMinusInfinty, zero or positive gives TowardsPlusInfinty.
''' </summary>
Public Enum ApproximationBehavior
    TowardsMinusInfinty
    TowardsPlusInfinty
End Enum
Public Enum PointType
    High
    Low
    Saddle
End Enum
Public Enum CurveChange
    RightToLeft
    LeftToRight
    None
End Enum
