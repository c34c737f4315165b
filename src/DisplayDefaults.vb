''' <summary>
''' Shared display values: five fixed constants and three mutable fields, each a single program-wide
''' copy visible across the assembly.
''' </summary>
Module DisplayDefaults
    Friend Const BorderSize As Integer = 2
    Friend ActiveIndex As Integer
    Friend ThemeName As String
    Friend Const ScaleFactor As Single = 4
    Friend Const DefaultMode As Integer = 0
    Friend Const MaxIndex As Integer = 7
    Friend Const MaxSize As Integer = 2048
    Friend DisplayBounds As Rectangle
End Module
