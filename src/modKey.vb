' Declares shared order, key and cryptography state for the assembly. The RSA provider fields stay
' Nothing until instances are assigned, and the cryptography import exists to type them.
Imports System.Security.Cryptography

Module OrderColumns
    Friend Const NoOrder As Integer = -1
    Friend OrderName As String
    Friend OrderProvider As RSACryptoServiceProvider
    Friend Const OrderTimeout As Integer = 15500
    Friend Const MaxAttempts As Integer = 100
    Friend ErrorCode As Integer
    Friend OrderKey As String
    ''' <summary>
    ''' WithEvents lets methods in this module handle the timer's events through Handles clauses.
    ''' Handlers attach when an instance is assigned to the field and detach from the one it
    ''' replaces.
    ''' </summary>
    Friend WithEvents StatusTimer As System.Windows.Forms.Timer
    Friend Const OrderMode As Integer = 2
    Friend Const OrderStart As Integer = 0
    Friend Const OrderColumnCount As Integer = 11
    Friend Const OrderStep As Integer = 1
    Friend OrderIds() As Integer
    Friend Const OrderAngle As Integer = 90
    Friend OrderCodes() As Short
    Friend Const OrderSpacing As Integer = 32
    Friend OrderIndex As Integer
    Friend OrderWidths(50) As Integer
    Friend OrderFlags(8) As Integer
    ''' <summary>
    ''' Read from ThemeColors.PanelColor once at module initialization. As a Color structure, it
    ''' does not follow later changes there.
    ''' </summary>
    Friend DefaultBorderColor As Color = ThemeColors.PanelColor
    Friend AlertColor As Color = Color.FromArgb(255, 128, 0, 0)
    Friend OrderCode As String = "76438be2bad6e"
End Module

Module CryptoSettings2
    Friend CryptoIndex As Integer
    Friend CryptoEnabled As Boolean
    Friend Const CryptoBlock As Integer = 52
    Friend CryptoProvider As RSACryptoServiceProvider
    Friend CryptoLength As Integer
    Friend CryptoKey As String
    Friend Const CryptoKeySize As Integer = 16
    Friend Const CryptoMode As Integer = 3
End Module
