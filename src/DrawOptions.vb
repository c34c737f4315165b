' Declares drawing constants and shared drawing state as module members reachable anywhere in the
' assembly. Nothing here runs except field initialization.
Imports System.Drawing.Drawing2D

Module DrawOptions
    Friend Const DrawWidth As Integer = 14
    Friend Const DrawHeight As Integer = 3
    Friend Const DrawSpeed As Integer = 85
    Friend Const DrawMode As Integer = 2
    Friend Const DrawDashStyle As DashStyle = DashStyle.Dot
    Friend Const DrawColumns As Integer = 7
    ''' <summary>
    ''' Created once when the module initializes, so every caller shares this single instance.
    ''' </summary>
    Friend Messages As New StatusMessages
    Friend Const DrawRows As Integer = 7
    Friend Const DrawLimit As Integer = 600
    Friend Const DrawStart As Integer = 0
    Friend Const DibExtension As String = ".dib"
    Friend Const DrawMargin As Integer = 20
    Friend DrawCodes() As Short
    Friend DrawIndex As Integer
    Friend Const DrawLevels As Integer = 4
    Friend DrawVisible As Boolean
    Friend Const DrawCode As String = "i02"
    Friend Const DrawLayers As Integer = 3
    Friend Const DrawSpacing As Integer = 8
    Friend DrawName As String
    Friend Const DrawScale As Single = 0.125F
    Friend DrawOffsets() As Integer
    ''' <summary>
    ''' Holds 51 slots, indices 0 through 50, while DrawCodes and DrawOffsets stay Nothing until
    ''' assigned.
    ''' </summary>
    Friend DrawPositions(50) As Integer
End Module
