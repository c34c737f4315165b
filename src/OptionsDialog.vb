''' <summary>
''' The modal options dialog the player session shows when the menu asks for it
''' (MenuFlags.DialogRequested). Choice holds the button the user picked, 1 to 3, or the check
''' box, 4 or 5; -1 when the dialog was closed without a choice. Texts come from the language
''' file (LocalizeOptionsWindow).
''' </summary>
Friend Class OptionsDialog
    Inherits System.Windows.Forms.Form

    Friend StartPage As Integer
    Friend Heading As String = ""
    Friend Choice As Integer = -1
    Friend Text1 As String
    Friend Text2 As String

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Label1 = New System.Windows.Forms.Label With {.Name = "Label1", .Bounds = New Rectangle(12, 12, 336, 20)}
        Label2 = New System.Windows.Forms.Label With {.Name = "Label2", .Bounds = New Rectangle(12, 38, 336, 20)}
        CheckBox1 = New System.Windows.Forms.CheckBox With {.Name = "CheckBox1", .Bounds = New Rectangle(12, 64, 336, 20), .TabIndex = 0}
        CheckBox2 = New System.Windows.Forms.CheckBox With {.Name = "CheckBox2", .Bounds = New Rectangle(12, 90, 336, 20), .TabIndex = 1}
        Button1 = New System.Windows.Forms.Button With {.Name = "Button1", .Bounds = New Rectangle(12, 116, 160, 28), .TabIndex = 2}
        Label3 = New System.Windows.Forms.Label With {.Name = "Label3", .Bounds = New Rectangle(12, 152, 336, 20)}
        Label4 = New System.Windows.Forms.Label With {.Name = "Label4", .Bounds = New Rectangle(12, 178, 336, 20)}
        Button2 = New System.Windows.Forms.Button With {.Name = "Button2", .Bounds = New Rectangle(12, 204, 160, 28), .TabIndex = 3}
        Button3 = New System.Windows.Forms.Button With {.Name = "Button3", .Bounds = New Rectangle(188, 204, 160, 28), .TabIndex = 4}
        CloseButton = New System.Windows.Forms.Button With {.Name = "CloseButton", .Bounds = New Rectangle(188, 244, 160, 28), .TabIndex = 5, .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {Label1, Label2, CheckBox1, CheckBox2, Button1, Label3, Label4, Button2, Button3, CloseButton})
        CancelButton = CloseButton
        ClientSize = New Size(360, 284)
        ControlBox = False
        Font = New Font("Arial", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        FormBorderStyle = FormBorderStyle.FixedDialog
        Name = "OptionsDialog"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = ""
    End Sub

    Friend Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        LanguageHolder.Language.LocalizeWindow(Me)
        ShowStartPage()
    End Sub

    ''' <summary>
    ''' The heading the session gives above the choices, and the focus on the choice button of
    ''' StartPage (1 to 3).
    ''' </summary>
    Friend Sub ShowStartPage()
        Dim buttons() As Button = {Button1, Button2, Button3}
        If Heading.Length > 0 Then Label1.Text = Heading
        If StartPage >= 1 AndAlso StartPage <= 3 Then ActiveControl = buttons(StartPage - 1)
    End Sub

    Friend Sub OnChoiceClick(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click, Button2.Click, Button3.Click, CheckBox1.Click, CheckBox2.Click
        If sender Is Button1 Then Choice = 1
        If sender Is Button2 Then Choice = 2
        If sender Is Button3 Then Choice = 3
        If sender Is CheckBox1 Then Choice = 4
        If sender Is CheckBox2 Then Choice = 5
        DialogResult = DialogResult.OK
    End Sub
End Class
