''' <summary>
''' Shared text and toggle with two fixed constants; SniperEnabled starts False.
''' </summary>
Module SniperGlobals
    Friend SniperText As String
    Friend SniperEnabled As Boolean
    Friend Const SniperOffset As Integer = 87
    Friend Const SniperSize As Integer = 44
End Module
