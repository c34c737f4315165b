Partial Friend Class PrintPreviewForm

    ''' <summary>
    ''' Controls whose MouseLeave clears the hint (HintControl_MouseLeave); the designer sets none of
    ''' them.
    ''' </summary>
    Friend WithEvents HintControl1 As System.Windows.Forms.Control
    Friend WithEvents HintControl2 As System.Windows.Forms.Control
    Friend WithEvents HintControl3 As System.Windows.Forms.Control
    Friend MainMenu1 As System.Windows.Forms.MainMenu

    ''' <summary>
    ''' The client size the controls are laid out in; PrepareDialog gives it back after the language
    ''' step's caption, which takes its height from the client area.
    ''' </summary>
    Friend Shared ReadOnly LayoutClientSize As New Size(640, 516)

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.IconList = New System.Windows.Forms.ImageList(Me.components)
        Me.LargeIconList = New System.Windows.Forms.ImageList(Me.components)
        Me.SmallIconList = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolbarImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.FooterPanel = New System.Windows.Forms.Panel With {.Name = "FooterPanel", .Bounds = New Rectangle(6, 6, 350, 466), .TabIndex = 0}
        Me.FirstPanel = New System.Windows.Forms.Panel With {.Name = "FirstPanel", .Bounds = New Rectangle(0, 24, 24, 300)}
        Me.MarginPanel = New System.Windows.Forms.Panel With {.Name = "MarginPanel", .Bounds = New Rectangle(24, 0, 300, 24)}
        Me.ContentPanel = New System.Windows.Forms.Panel With {.Name = "ContentPanel", .Bounds = New Rectangle(24, 24, 300, 300), .BackColor = System.Drawing.Color.White, .TabIndex = 0}
        Me.HintLabel = New System.Windows.Forms.Label With {.Name = "HintLabel", .Bounds = New Rectangle(6, 476, 350, 18), .TextAlign = ContentAlignment.MiddleCenter}
        Me.CaptionLabel = New System.Windows.Forms.Label With {.Name = "CaptionLabel", .Bounds = New Rectangle(364, 6, 270, 16)}
        Me.PrinterCombo = New System.Windows.Forms.ComboBox With {.Name = "PrinterCombo", .Bounds = New Rectangle(364, 22, 270, 21), .DropDownStyle = ComboBoxStyle.DropDownList, .TabIndex = 1}
        Me.TitleLabel = New System.Windows.Forms.Label With {.Name = "TitleLabel", .Bounds = New Rectangle(364, 48, 270, 16)}
        Me.PrimaryComboBox = New System.Windows.Forms.ComboBox With {.Name = "PrimaryComboBox", .Bounds = New Rectangle(364, 64, 270, 21), .DropDownStyle = ComboBoxStyle.DropDownList, .TabIndex = 2}
        Me.ValueLabel = New System.Windows.Forms.Label With {.Name = "ValueLabel", .Bounds = New Rectangle(364, 90, 270, 16)}
        Me.FourthComboBox = New System.Windows.Forms.ComboBox With {.Name = "FourthComboBox", .Bounds = New Rectangle(364, 106, 270, 21), .DropDownStyle = ComboBoxStyle.DropDownList, .TabIndex = 3}
        Me.DescriptionLabel = New System.Windows.Forms.Label With {.Name = "DescriptionLabel", .Bounds = New Rectangle(364, 132, 270, 16)}
        Me.SecondaryComboBox = New System.Windows.Forms.ComboBox With {.Name = "SecondaryComboBox", .Bounds = New Rectangle(364, 148, 270, 21), .DropDownStyle = ComboBoxStyle.DropDownList, .TabIndex = 4}
        Me.ModeComboBox = New System.Windows.Forms.ComboBox With {.Name = "ModeComboBox", .Bounds = New Rectangle(364, 174, 270, 21), .DropDownStyle = ComboBoxStyle.DropDownList, .TabIndex = 5}
        Me.PrimaryGroup = New System.Windows.Forms.GroupBox With {.Name = "PrimaryGroup", .Bounds = New Rectangle(364, 200, 132, 64), .TabIndex = 6}
        Me.ThirdRadioButton = New System.Windows.Forms.RadioButton With {.Name = "ThirdRadioButton", .Bounds = New Rectangle(8, 16, 116, 20), .TabIndex = 0}
        Me.FourthRadioButton = New System.Windows.Forms.RadioButton With {.Name = "FourthRadioButton", .Bounds = New Rectangle(8, 38, 116, 20), .TabIndex = 1}
        Me.SecondaryGroup = New System.Windows.Forms.GroupBox With {.Name = "SecondaryGroup", .Bounds = New Rectangle(502, 200, 132, 64), .TabIndex = 7}
        Me.FirstRadioButton = New System.Windows.Forms.RadioButton With {.Name = "FirstRadioButton", .Bounds = New Rectangle(8, 16, 116, 20), .TabIndex = 0}
        Me.SecondRadioButton = New System.Windows.Forms.RadioButton With {.Name = "SecondRadioButton", .Bounds = New Rectangle(8, 38, 116, 20), .TabIndex = 1}
        Me.DetailsGroupBox = New System.Windows.Forms.GroupBox With {.Name = "DetailsGroupBox", .Bounds = New Rectangle(364, 270, 132, 64), .TabIndex = 8}
        Me.WarningLabel = New System.Windows.Forms.Label With {.Name = "WarningLabel", .Bounds = New Rectangle(8, 16, 116, 18)}
        Me.InfoLabel = New System.Windows.Forms.Label With {.Name = "InfoLabel", .Bounds = New Rectangle(8, 38, 116, 18)}
        Me.HoverGroup = New System.Windows.Forms.GroupBox With {.Name = "HoverGroup", .Bounds = New Rectangle(502, 270, 132, 64), .TabIndex = 9}
        Me.NoteLabel = New System.Windows.Forms.Label With {.Name = "NoteLabel", .Bounds = New Rectangle(8, 16, 116, 18)}
        Me.ErrorLabel = New System.Windows.Forms.Label With {.Name = "ErrorLabel", .Bounds = New Rectangle(8, 38, 116, 18)}
        Me.ScanGroupBox = New System.Windows.Forms.GroupBox With {.Name = "ScanGroupBox", .Bounds = New Rectangle(364, 340, 270, 130), .TabIndex = 10}
        Me.BrowseButton = New System.Windows.Forms.Button With {.Name = "BrowseButton", .Bounds = New Rectangle(40, 52, 32, 32), .TabIndex = 0}
        Me.CancelButton = New System.Windows.Forms.Button With {.Name = "CancelButton", .Bounds = New Rectangle(80, 16, 32, 32), .TabIndex = 1}
        Me.OkButton = New System.Windows.Forms.Button With {.Name = "OkButton", .Bounds = New Rectangle(120, 52, 32, 32), .TabIndex = 2}
        Me.CloseButton = New System.Windows.Forms.Button With {.Name = "CloseButton", .Bounds = New Rectangle(80, 88, 32, 32), .TabIndex = 3}
        Me.CloseButton3 = New System.Windows.Forms.Button With {.Name = "CloseButton3", .Bounds = New Rectangle(80, 52, 32, 32), .TabIndex = 4}
        Me.HelpButton = New System.Windows.Forms.Button With {.Name = "HelpButton", .Bounds = New Rectangle(176, 52, 32, 32), .TabIndex = 5}
        Me.ApplyButton = New System.Windows.Forms.Button With {.Name = "ApplyButton", .Bounds = New Rectangle(216, 52, 32, 32), .TabIndex = 6}
        Me.ActionButton = New System.Windows.Forms.Button With {.Name = "ActionButton", .Bounds = New Rectangle(364, 480, 86, 28), .TabIndex = 11}
        Me.SecondaryButton = New System.Windows.Forms.Button With {.Name = "SecondaryButton", .Bounds = New Rectangle(456, 480, 86, 28), .TabIndex = 12}
        Me.ConfirmButton = New System.Windows.Forms.Button With {.Name = "ConfirmButton", .Bounds = New Rectangle(548, 480, 86, 28), .TabIndex = 13}
        Me.SuspendLayout()
        Me.FooterPanel.Controls.AddRange(New Control() {Me.FirstPanel, Me.MarginPanel, Me.ContentPanel})
        Me.PrimaryGroup.Controls.AddRange(New Control() {Me.ThirdRadioButton, Me.FourthRadioButton})
        Me.SecondaryGroup.Controls.AddRange(New Control() {Me.FirstRadioButton, Me.SecondRadioButton})
        Me.DetailsGroupBox.Controls.AddRange(New Control() {Me.WarningLabel, Me.InfoLabel})
        Me.HoverGroup.Controls.AddRange(New Control() {Me.NoteLabel, Me.ErrorLabel})
        Me.ScanGroupBox.Controls.AddRange(New Control() {Me.BrowseButton, Me.CancelButton, Me.OkButton, Me.CloseButton, Me.CloseButton3, Me.HelpButton, Me.ApplyButton})
        Me.Controls.AddRange(New Control() {Me.FooterPanel, Me.HintLabel, Me.CaptionLabel, Me.PrinterCombo, Me.TitleLabel, Me.PrimaryComboBox, Me.ValueLabel, Me.FourthComboBox, Me.DescriptionLabel, Me.SecondaryComboBox, Me.ModeComboBox, Me.PrimaryGroup, Me.SecondaryGroup, Me.DetailsGroupBox, Me.HoverGroup, Me.ScanGroupBox, Me.ActionButton, Me.SecondaryButton, Me.ConfirmButton})
        Me.ClientSize = LayoutClientSize
        Me.ControlBox = False
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, -10000)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "PrintPreviewForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = ""
        Me.ResumeLayout(False)
    End Sub

End Class
