''' <summary>
''' Names a horizontal alignment with exactly two choices, Left or Right.
''' </summary>
Public Enum Alignment
    Left
    Right
End Enum
