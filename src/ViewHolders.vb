Friend Module AppForms
    Friend BoardForm As MainWindow
    Friend InfoForm As InfoWindow
    Friend MessageSet As MessageTextSet
    Friend AppText As String
End Module

Friend Module MenuForms
    Friend MenuWindow2 As MenuWindow
End Module

Friend Module BoardWindows
    Friend BoardView As CanvasView
End Module

Friend Module BoardView
    Friend Current As MainWindow

    Friend Sub Redraw()
        If Current IsNot Nothing Then Current.Redraw()
    End Sub
End Module

Friend Module ViewerHost
    Friend Viewer As CanvasView
End Module

Friend Module CatalogView
    Friend Window As CatalogWindow
    Friend EntryTypes() As Short
End Module

Friend Module SheetViews
    Friend ActiveView As MainWindow
End Module

Friend Module ControlPanels
    Friend Window As ToolPanelWindow
End Module

Friend Module DisplayPanels
    Friend Window As ToolPanelWindow
End Module

Friend Module FormatPanels
    Friend Window As ToolPanelWindow
End Module


''' <summary>
''' The texts of the message boxes, filled by LanguageForm.LocalizeMessages.
''' </summary>
Friend Class MessageTextSet
    Friend Message1 As String
    Friend Message2 As String
    Friend Message3 As String
    Friend Message4 As String
    Friend Message5 As String
    Friend Message6 As String
End Class


Friend Class InfoWindow
    Inherits Form

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents ActionButton As Button

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Label1 = New Label()
        Label2 = New Label()
        Label3 = New Label()
        Label4 = New Label()
        ActionButton = New Button()
        Label1.SetBounds(12, 12, 360, 20)
        Label2.SetBounds(12, 36, 360, 20)
        Label3.SetBounds(12, 60, 360, 20)
        Label4.SetBounds(12, 84, 360, 20)
        ActionButton.SetBounds(297, 112, 75, 23)
        Controls.AddRange(New Control() {Label1, Label2, Label3, Label4, ActionButton})
        ClientSize = New Size(384, 147)
        FormBorderStyle = FormBorderStyle.FixedDialog
    End Sub
End Class


Friend Class MenuWindow
    Inherits Form

    Friend MainMenu1 As MainMenu

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        MainMenu1 = New MainMenu()
        Menu = MainMenu1
    End Sub
End Class


''' <summary>
''' A tool bar window with six buttons and their tool tips, two labels and six menu choices.
''' </summary>
Friend Class ToolBarWindow
    Inherits ButtonBarWindow

    Friend Button1 As ToolBarButton
    Friend Button2 As ToolBarButton
    Friend Button3 As ToolBarButton
    Friend Button4 As ToolBarButton
    Friend Button5 As ToolBarButton
    Friend Button6 As ToolBarButton
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend Choices As ContextMenu
    Friend WithEvents FirstChoice As MenuItem
    Friend WithEvents SecondChoice As MenuItem
    Friend WithEvents ThirdChoice As MenuItem
    Friend WithEvents FourthChoice As MenuItem
    Friend WithEvents FifthChoice As MenuItem
    Friend WithEvents SixthChoice As MenuItem

    Friend Tip1 As String
    Friend Tip2 As String
    Friend Tip3 As String
    Friend Tip4 As String
    Friend Tip5 As String
    Friend Tip6 As String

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
        AddButtons(Button1, Button2, Button3, Button4, Button5, Button6)
        Label1 = New Label()
        Label2 = New Label()
        FirstChoice = New MenuItem()
        SecondChoice = New MenuItem()
        ThirdChoice = New MenuItem()
        FourthChoice = New MenuItem()
        FifthChoice = New MenuItem()
        SixthChoice = New MenuItem()
        Choices = New ContextMenu(New MenuItem() {FirstChoice, SecondChoice, ThirdChoice, FourthChoice, FifthChoice, SixthChoice})
        Bar.ContextMenu = Choices
        Controls.AddRange(New Control() {Label1, Label2})
    End Sub

    ''' <summary>
    ''' Applies the tool tips last loaded by the language step.
    ''' </summary>
    Friend Sub RefreshToolBar()
        Button1.ToolTipText = Tip1
        Button2.ToolTipText = Tip2
        Button3.ToolTipText = Tip3
        Button4.ToolTipText = Tip4
        Button5.ToolTipText = Tip5
        Button6.ToolTipText = Tip6
    End Sub
End Class


Friend Class PreferencesWindow
    Inherits Form

    Friend WithEvents Tabs As TabControl
    Friend WithEvents Tab1 As TabPage
    Friend WithEvents Tab2 As TabPage
    Friend WithEvents Tab3 As TabPage
    Friend WithEvents Tab4 As TabPage
    Friend WithEvents Tab5 As TabPage
    Friend WithEvents Tab6 As TabPage
    Friend WithEvents Group1 As GroupBox
    Friend WithEvents Group2 As GroupBox
    Friend WithEvents Group3 As GroupBox
    Friend WithEvents Group4 As GroupBox
    Friend WithEvents Group5 As GroupBox
    Friend WithEvents Group6 As GroupBox
    Friend WithEvents Group7 As GroupBox
    Friend WithEvents Radio1 As RadioButton
    Friend WithEvents Radio2 As RadioButton
    Friend WithEvents Check1 As CheckBox
    Friend WithEvents Check2 As CheckBox
    Friend WithEvents Check3 As CheckBox
    Friend WithEvents Check4 As CheckBox
    Friend WithEvents Check5 As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents OkButton As Button
    Friend Shadows WithEvents CancelButton As Button
    Friend WithEvents Choices As ContextMenu
    Friend WithEvents FirstChoice As MenuItem
    Friend WithEvents SecondChoice As MenuItem
    Friend WithEvents ThirdChoice As MenuItem
    Friend WithEvents FourthChoice As MenuItem
    Friend WithEvents FifthChoice As MenuItem
    Friend WithEvents SixthChoice As MenuItem

    Friend Text1 As String
    Friend Text2 As String

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Tabs = New TabControl()
        Tab1 = New TabPage()
        Tab2 = New TabPage()
        Tab3 = New TabPage()
        Tab4 = New TabPage()
        Tab5 = New TabPage()
        Tab6 = New TabPage()
        Group1 = New GroupBox()
        Group2 = New GroupBox()
        Group3 = New GroupBox()
        Group4 = New GroupBox()
        Group5 = New GroupBox()
        Group6 = New GroupBox()
        Group7 = New GroupBox()
        Radio1 = New RadioButton()
        Radio2 = New RadioButton()
        Check1 = New CheckBox()
        Check2 = New CheckBox()
        Check3 = New CheckBox()
        Check4 = New CheckBox()
        Check5 = New CheckBox()
        Label1 = New Label()
        Label2 = New Label()
        Label3 = New Label()
        OkButton = New Button()
        CancelButton = New Button()
        FirstChoice = New MenuItem()
        SecondChoice = New MenuItem()
        ThirdChoice = New MenuItem()
        FourthChoice = New MenuItem()
        FifthChoice = New MenuItem()
        SixthChoice = New MenuItem()
        Choices = New ContextMenu(New MenuItem() {FirstChoice, SecondChoice, ThirdChoice, FourthChoice, FifthChoice, SixthChoice})
        Tabs.TabPages.AddRange(New TabPage() {Tab1, Tab2, Tab3, Tab4, Tab5, Tab6})
        Tab1.Controls.AddRange(New Control() {Radio1, Radio2})
        Tab2.Controls.Add(Group1)
        Group1.Controls.AddRange(New Control() {Label1, Label2})
        Tab3.Controls.Add(Group2)
        Tab4.Controls.Add(Group3)
        Tab5.Controls.AddRange(New Control() {Group4, Group5})
        Group5.Controls.AddRange(New Control() {Check1, Check2, Check3, Label3})
        Tab6.Controls.AddRange(New Control() {Group6, Group7})
        Group7.Controls.AddRange(New Control() {Check4, Check5})
        Tabs.SetBounds(8, 8, 400, 300)
        OkButton.SetBounds(252, 316, 75, 23)
        CancelButton.SetBounds(333, 316, 75, 23)
        OkButton.DialogResult = DialogResult.OK
        CancelButton.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {Tabs, OkButton, CancelButton})
        AcceptButton = OkButton
        MyBase.CancelButton = CancelButton
        ContextMenu = Choices
        ClientSize = New Size(416, 348)
        FormBorderStyle = FormBorderStyle.FixedDialog
    End Sub
End Class


''' <summary>
''' A board, preview or viewer window drawing on its Canvas.
''' </summary>
Friend Class CanvasView
    Inherits Form

    Friend WithEvents Canvas As PictureBox

    Friend Caption As String = ""

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Canvas = New PictureBox()
        Canvas.Dock = DockStyle.Fill
        Controls.Add(Canvas)
    End Sub

    Friend Sub Redraw()
        Canvas.Invalidate()
        Canvas.Update()
    End Sub

    Friend Sub RefreshLayout()
        PerformLayout()
        Redraw()
    End Sub

    Friend Sub ToggleDisplay()
        Visible = Not Visible
    End Sub
End Class


''' <summary>
''' The editor window: its canvas panel and the graphics drawn into it.
''' </summary>
Friend Class CanvasEditorForm
    Inherits Form

    Friend WithEvents CanvasPanel As Panel

    Friend CanvasGraphics As Graphics

    Friend MaskState As Integer

    Friend AlphaMode As Boolean

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        CanvasPanel = New Panel()
        CanvasPanel.Dock = DockStyle.Fill
        Controls.Add(CanvasPanel)
    End Sub

    Friend Sub SetMaskState(ByVal state As Integer)
        MaskState = state
    End Sub

    Friend Sub SetAlphaMode(ByVal enabled As Boolean)
        AlphaMode = enabled
    End Sub

    Friend Sub ResetTools()
    End Sub

    Friend Sub RefreshMenus()
    End Sub

    Friend Sub RebuildGrid()
        CanvasPanel.Invalidate()
    End Sub

    Friend Sub ShowEditor()
        Show()
        Activate()
    End Sub
End Class


''' <summary>
''' The window that hosts the docked panels and owns the overlay while docked.
''' </summary>
Friend Class DockHostForm
    Inherits Form

    Friend Sub MoveTo(ByVal x As Integer, ByVal y As Integer)
        Location = New Point(x, y)
    End Sub

    Friend Sub Reattach()
    End Sub
End Class


Friend Class CatalogWindow
    Inherits Form

    Friend WithEvents LockCheck As CheckBox

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        LockCheck = New CheckBox()
        LockCheck.SetBounds(8, 8, 160, 20)
        Controls.Add(LockCheck)
    End Sub
End Class


Friend Class ToolPanelWindow
    Inherits Form

    Friend Sub Reposition()
        If Owner IsNot Nothing Then
            Location = New Point(Owner.Right - Width, Owner.Top)
        End If
    End Sub
End Class


Friend Class MediaPlayerForm
    Inherits Form

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        ClientSize = New Size(320, 240)
        ShowInTaskbar = False
    End Sub
End Class
