' Helpers the print layout dialog (PrintPreviewForm) calls.

Friend Module ItemTable
    ''' <summary>
    ''' The layer of each lesson item, from 1.
    ''' </summary>
    Friend LayerIndexes() As Integer
End Module

Friend Module ItemCleanup
    Friend Sub ClearItem(ByVal index As Integer)
    End Sub
End Module

Friend Module DisplayModes
    Friend Mode As Integer

    Friend Sub SetMode(ByVal newMode As Integer)
        Mode = newMode
    End Sub
End Module

Friend Module ErrorText
    ''' <summary>
    ''' The message shown for a failed printer or preview step: text, with the error's number and
    ''' description added when withError is set and an error is recorded.
    ''' </summary>
    Friend Function Describe(ByVal text As String, ByVal withError As Boolean) As String
        If withError AndAlso Err.Number <> 0 Then
            Return text & vbCrLf & vbCrLf & Err.Number.ToString() & ": " & Err.Description
        End If
        Return text
    End Function
End Module

Friend Module ImageEffects
    Friend ColorTransform As New System.Drawing.Imaging.ColorMatrix

    Friend Sub Apply(ByVal image As Bitmap, ByVal g As Graphics, ByVal effect As Integer)
    End Sub
End Module

Friend Module SessionTracker
    Friend Sub EndSession()
    End Sub
End Module

Friend Module ShutdownHelper
    Friend Sub ReleaseAll()
    End Sub
End Module

''' <summary>
''' The modeless window the print layout dialog shows beside itself (StateMap.SettingsWindow).
''' </summary>
Friend Class SettingsDialog
    Inherits System.Windows.Forms.Form

    Friend Sub New()
        MyBase.New()
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Name = "SettingsDialog"
        Text = ""
    End Sub

    ''' <summary>
    ''' Keeps this window above owner and against owner's right edge, also when owner moves.
    ''' </summary>
    Friend Sub AttachOwner(ByVal owner As Form)
        Me.Owner = owner
        AddHandler owner.LocationChanged, AddressOf FollowOwner
        FollowOwner(owner, EventArgs.Empty)
    End Sub

    Friend Sub FollowOwner(ByVal sender As Object, ByVal e As EventArgs)
        Dim owner As Form = CType(sender, Form)
        Location = New Point(owner.Right, owner.Top)
    End Sub
End Class
