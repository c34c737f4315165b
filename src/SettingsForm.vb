''' <summary>
''' The modal settings window (FormHolder.SettingsDialog). The language step fills its texts: a
''' heading (Text1) over the options, a heading (Text2) over the first list, a heading (Text3) over
''' the second list, and two notes (Text4, Text5). An empty option is left out.
''' </summary>
Friend Class SettingsForm
    Inherits Form

    Friend Text1 As String
    Friend Text2 As String
    Friend Text3 As String
    Friend Text4 As String
    Friend Text5 As String
    Friend Options() As String
    Friend List1() As String
    Friend List2() As String

    Friend WithEvents CloseButton As Button
    Friend ContentPanel As FlowLayoutPanel

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        CloseButton = New Button
        ContentPanel = New FlowLayoutPanel
        SuspendLayout()
        ContentPanel.Name = "ContentPanel"
        ContentPanel.Dock = DockStyle.Fill
        ContentPanel.FlowDirection = FlowDirection.TopDown
        ContentPanel.WrapContents = False
        ContentPanel.AutoScroll = True
        ContentPanel.Padding = New Padding(8)
        CloseButton.Name = "CloseButton"
        CloseButton.Dock = DockStyle.Bottom
        CloseButton.Height = 32
        CloseButton.DialogResult = DialogResult.OK
        AcceptButton = CloseButton
        CancelButton = CloseButton
        ClientSize = New Size(360, 420)
        Controls.Add(ContentPanel)
        Controls.Add(CloseButton)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "SettingsForm"
        StartPosition = FormStartPosition.CenterParent
        ResumeLayout(False)
    End Sub

    Private Sub SettingsForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        LanguageHolder.Language.LocalizeWindow(Me)
        ShowTexts()
    End Sub

    ''' <summary>
    ''' Lays out the localized texts: each heading above its options or list.
    ''' </summary>
    Friend Sub ShowTexts()
        ContentPanel.Controls.Clear()
        AddHeading(Text1)
        AddItems(Options, New CheckedListBox)
        AddHeading(Text2)
        AddItems(List1, New ListBox)
        AddHeading(Text3)
        AddItems(List2, New ListBox)
        AddHeading(Text4)
        AddHeading(Text5)
    End Sub

    Private Sub AddHeading(ByVal text As String)
        If String.IsNullOrEmpty(text) Then Exit Sub
        ContentPanel.Controls.Add(New Label With {.Text = text, .AutoSize = True, .MaximumSize = New Size(ContentPanel.ClientSize.Width - 24, 0)})
    End Sub

    Private Sub AddItems(ByVal items() As String, ByVal list As ListBox)
        If items Is Nothing Then Exit Sub
        For Each item As String In items
            If Not String.IsNullOrEmpty(item) Then list.Items.Add(item)
        Next
        If list.Items.Count = 0 Then Exit Sub
        list.Width = ContentPanel.ClientSize.Width - 24
        list.Height = list.ItemHeight * (list.Items.Count + 1)
        ContentPanel.Controls.Add(list)
    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseButton.Click
        Close()
    End Sub
End Class
