''' <summary>
''' A small window holding one tool bar, the base of the tool bar windows the language step
''' localizes.
''' </summary>
Friend Class ButtonBarWindow
    Inherits Form

    Friend WithEvents Bar As System.Windows.Forms.ToolBar

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Bar = New System.Windows.Forms.ToolBar()
        SuspendLayout()
        Bar.Appearance = ToolBarAppearance.Flat
        Bar.Divider = False
        Bar.Dock = DockStyle.None
        Bar.ShowToolTips = True
        Bar.TextAlign = ToolBarTextAlign.Right
        Bar.Location = New Point(6, 6)
        ClientSize = New Size(360, 48)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ShowInTaskbar = False
        Controls.Add(Bar)
        ResumeLayout(False)
    End Sub

    Protected Sub AddButtons(ByVal ParamArray buttons() As ToolBarButton)
        Bar.Buttons.AddRange(buttons)
    End Sub

    ''' <summary>
    ''' Hides and shows every button again so the bar measures them with their new texts.
    ''' </summary>
    Friend Sub ResetButtonVisibility()
        For Each button As ToolBarButton In Bar.Buttons
            button.Visible = False
            button.Visible = True
        Next
    End Sub

    ''' <summary>
    ''' Centres the bar in the window.
    ''' </summary>
    Friend Sub ArrangeToolBars()
        Bar.Left = Math.Max(0, (ClientSize.Width - Bar.Width) \ 2)
    End Sub
End Class

Friend Class ZoomToolBar
    Inherits ButtonBarWindow

    Friend Button1 As ToolBarButton
    Friend Button2 As ToolBarButton
    Friend Button3 As ToolBarButton
    Friend Button4 As ToolBarButton
    Friend Button5 As ToolBarButton
    Friend Button6 As ToolBarButton
    Friend Button7 As ToolBarButton
    Friend Button8 As ToolBarButton
    Friend Button9 As ToolBarButton
    Friend Button10 As ToolBarButton
    Friend Button11 As ToolBarButton
    Friend Button12 As ToolBarButton
    Friend Button13 As ToolBarButton
    Friend Button14 As ToolBarButton
    Friend Button15 As ToolBarButton
    ''' <summary>
    ''' The drop-down menu of the last button.
    ''' </summary>
    Friend ButtonMenu As ContextMenu
    Friend Tip1 As String
    Friend Tip2 As String

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Button1 = New ToolBarButton()
        Button2 = New ToolBarButton()
        Button3 = New ToolBarButton()
        Button4 = New ToolBarButton()
        Button5 = New ToolBarButton()
        Button6 = New ToolBarButton()
        Button7 = New ToolBarButton()
        Button8 = New ToolBarButton()
        Button9 = New ToolBarButton()
        Button10 = New ToolBarButton()
        Button11 = New ToolBarButton()
        Button12 = New ToolBarButton()
        Button13 = New ToolBarButton()
        Button14 = New ToolBarButton()
        Button15 = New ToolBarButton()
        ButtonMenu = New ContextMenu()
        Button15.Style = ToolBarButtonStyle.DropDownButton
        Button15.DropDownMenu = ButtonMenu
        AddButtons(Button1, Button2, Button3, Button4, Button5, Button6, Button7, Button8, Button9, Button10, Button11, Button12, Button13, Button14, Button15)
    End Sub
End Class

Friend Class OptionsToolBar
    Inherits ButtonBarWindow

    Friend Button1 As ToolBarButton
    Friend Button2 As ToolBarButton
    Friend Button3 As ToolBarButton
    Friend Button4 As ToolBarButton
    Friend Button5 As ToolBarButton
    Friend PrerequisitesButton As ToolBarButton
    Friend SuggestionsButton As ToolBarButton
    Friend SolutionButton As ToolBarButton
    Friend ProcedureButton As ToolBarButton
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Button1 = New ToolBarButton()
        Button2 = New ToolBarButton()
        Button3 = New ToolBarButton()
        Button4 = New ToolBarButton()
        Button5 = New ToolBarButton()
        PrerequisitesButton = New ToolBarButton()
        SuggestionsButton = New ToolBarButton()
        SolutionButton = New ToolBarButton()
        ProcedureButton = New ToolBarButton()
        Label1 = New Label()
        Label2 = New Label()
        Label3 = New Label()
        Label4 = New Label()
        Label5 = New Label()
        Label6 = New Label()
        Label7 = New Label()
        Label8 = New Label()
        Dim labels() As Label = {Label1, Label2, Label3, Label4, Label5, Label6, Label7, Label8}
        AddButtons(Button1, Button2, Button3, Button4, Button5, PrerequisitesButton, SuggestionsButton, SolutionButton, ProcedureButton)
        For i As Integer = 0 To labels.Length - 1
            labels(i).Bounds = New Rectangle(6 + (i Mod 4) * 88, 52 + (i \ 4) * 22, 84, 20)
        Next
        ClientSize = New Size(360, 100)
        Controls.AddRange(labels)
    End Sub
End Class
