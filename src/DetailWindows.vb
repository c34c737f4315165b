''' <summary>
''' A dialog with an OK and a Cancel button, which Enter and Escape press; its texts come from
''' the language file.
''' </summary>
Friend Class OkCancelDialog
    Inherits Form

    Friend WithEvents OkButton As Button
    Friend Shadows WithEvents CancelButton As Button

    Friend Sub New()
        MyBase.New()
        OkButton = New Button With {.Name = "OkButton", .DialogResult = DialogResult.OK}
        CancelButton = New Button With {.Name = "CancelButton", .DialogResult = DialogResult.Cancel}
        Controls.Add(OkButton)
        Controls.Add(CancelButton)
        AcceptButton = OkButton
        MyBase.CancelButton = CancelButton
    End Sub
End Class

''' <summary>
''' The grid settings dialog; its caption and the three prompts come from the language file.
''' </summary>
Friend Class GridDialog
    Inherits OkCancelDialog

    Friend Text1 As String
    Friend Text2 As String
    Friend Text3 As String
End Class

''' <summary>
''' The detail view of the items (view mode 2): one list of entries.
''' </summary>
Friend Class DetailForm
    Inherits Form

    Friend WithEvents EntryList As ListBox

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        EntryList = New ListBox With {.Name = "EntryList", .Dock = DockStyle.Fill}
        Controls.Add(EntryList)
    End Sub
End Class
