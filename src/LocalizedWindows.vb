' Windows whose texts come from the language file (LanguageForm.Localize*). Texts a window shows
' only when it builds its content are kept in String fields beside the controls.

''' <summary>
''' A dialog with OK and Cancel buttons at its bottom right, the base of the small dialogs below.
''' </summary>
Friend Class OkCancelWindow
    Inherits Form

    Friend WithEvents OkButton As Button
    Friend Shadows WithEvents CancelButton As Button

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        OkButton = New Button()
        CancelButton = New Button()
        SuspendLayout()
        OkButton.Bounds = New Rectangle(164, 116, 88, 26)
        OkButton.DialogResult = DialogResult.OK
        CancelButton.Bounds = New Rectangle(260, 116, 88, 26)
        CancelButton.DialogResult = DialogResult.Cancel
        ClientSize = New Size(360, 154)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        AcceptButton = OkButton
        MyBase.CancelButton = CancelButton
        Controls.AddRange(New Control() {OkButton, CancelButton})
        ResumeLayout(False)
    End Sub
End Class

Friend Class ColorWindow
    Inherits OkCancelWindow
End Class

Friend Class LinkWindow
    Inherits OkCancelWindow

    Friend Text1 As String
End Class

Friend Class ListWindow
    Inherits OkCancelWindow

    ''' <summary>
    ''' 1 or 2; chooses which of the two titles of section 30 the window shows.
    ''' </summary>
    Friend Mode As Integer
    Friend Text1 As String
End Class

Friend Class LineWindow
    Inherits OkCancelWindow

    Friend Options() As String
    Friend Text1 As String
    Friend Text2 As String
    Friend Text3 As String
    Friend Text4 As String
    Friend Text5 As String
    Friend Text6 As String
    Friend Text7 As String
    Friend Text8 As String
    Friend Info As String
End Class

Friend Class NoteWindow
    Inherits Form

    Friend Text1 As String
    Friend Text2 As String
End Class

''' <summary>
''' A window closed by one button at its bottom right.
''' </summary>
Friend Class CloseButtonWindow
    Inherits Form

    Friend WithEvents CloseButton As Button

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        CloseButton = New Button()
        SuspendLayout()
        CloseButton.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        CloseButton.Bounds = New Rectangle(260, 116, 88, 26)
        CloseButton.DialogResult = DialogResult.Cancel
        ClientSize = New Size(360, 154)
        StartPosition = FormStartPosition.CenterParent
        MyBase.CancelButton = CloseButton
        Controls.Add(CloseButton)
        ResumeLayout(False)
    End Sub
End Class

Friend Class RichTextViewer
    Inherits CloseButtonWindow

    Friend Tip1 As String
End Class

Friend Class RulerWindow
    Inherits CloseButtonWindow

    ''' <summary>
    ''' True when the window is shown as a dialog; its button then reads Close.
    ''' </summary>
    Friend IsDialog As Boolean
    Friend Text1 As String
    Friend Text2 As String
    Friend Text3 As String
    Friend Text4 As String
    Friend Text5 As String
    Friend Text6 As String
    Friend Text7 As String
    Friend Text8 As String
    Friend Text9 As String
    Friend Text10 As String
    Friend Text11 As String
    Friend Text12 As String
    Friend Text13 As String
End Class

Friend Class PrintWindow
    Inherits CloseButtonWindow

    Friend WithEvents OptionsGroup As GroupBox
    Friend WithEvents RadioButton1 As RadioButton
    Friend WithEvents RadioButton2 As RadioButton
    Friend WithEvents RadioButton3 As RadioButton
    Friend WithEvents RadioButton4 As RadioButton
    Friend Text1 As String
    Friend Text2 As String
    Friend Text3 As String
    Friend Text4 As String

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        OptionsGroup = New GroupBox()
        RadioButton1 = New RadioButton()
        RadioButton2 = New RadioButton()
        RadioButton3 = New RadioButton()
        RadioButton4 = New RadioButton()
        SuspendLayout()
        RadioButton1.Bounds = New Rectangle(12, 20, 310, 20)
        RadioButton2.Bounds = New Rectangle(12, 42, 310, 20)
        RadioButton3.Bounds = New Rectangle(12, 64, 310, 20)
        RadioButton4.Bounds = New Rectangle(12, 86, 310, 20)
        RadioButton1.Checked = True
        OptionsGroup.Bounds = New Rectangle(12, 0, 336, 110)
        OptionsGroup.Controls.AddRange(New Control() {RadioButton1, RadioButton2, RadioButton3, RadioButton4})
        Controls.Add(OptionsGroup)
        ResumeLayout(False)
    End Sub
End Class

Friend Class ToolWindow
    Inherits CloseButtonWindow

    Friend WithEvents ApplyButton As Button
    Friend WithEvents ResetButton As Button
    Friend WithEvents DefaultButton As Button
    Friend Caption As String
    Friend Options() As String
    Friend List1() As String
    Friend List2() As String
    Friend List3() As String
    Friend List4() As String
    Friend List5() As String
    Friend List6() As String
    Friend List7() As String
    Friend Text1 As String
    Friend Text2 As String
    Friend Text3 As String
    Friend Text4 As String
    Friend Text5 As String
    Friend Text6 As String
    Friend Text7 As String
    Friend Text8 As String
    Friend Text9 As String
    Friend Text10 As String
    Friend Text11 As String
    Friend Text12 As String
    Friend Text13 As String

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        ApplyButton = New Button()
        ResetButton = New Button()
        DefaultButton = New Button()
        SuspendLayout()
        ApplyButton.Bounds = New Rectangle(12, 116, 76, 26)
        ResetButton.Bounds = New Rectangle(94, 116, 76, 26)
        DefaultButton.Bounds = New Rectangle(176, 116, 76, 26)
        Controls.AddRange(New Control() {ApplyButton, ResetButton, DefaultButton})
        ResumeLayout(False)
    End Sub
End Class
