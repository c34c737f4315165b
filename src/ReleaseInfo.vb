''' <summary>
''' Release constants and writable release state shared across the assembly. ImageBrush,
''' ReleaseName, ReleaseNumber and ReleaseState keep their defaults until assigned.
''' </summary>
Module ReleaseInfo
    Friend Const ReleaseCode As String = "a10"
    Friend Const ReleaseBuild As Integer = 2054
    Friend ImageBrush As ImageBrushSettings
    Friend Const ReleaseMajor As Integer = 2
    Friend Const ReleaseVersionPath As String = "/2019.4"
    Friend ReleaseName As String
    Friend ReleaseNumber As Integer
    Friend Const ReleaseMinor As Integer = 53
    Friend ReleaseState As Integer
    Friend Const ReleaseFlag As Integer = 1
    Friend Const ReleaseId As Integer = 33445
End Module
