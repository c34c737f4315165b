Partial Class NavigationForm
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents ToolbarIcons As System.Windows.Forms.ImageList
    Friend WithEvents PrerequisitesBar As System.Windows.Forms.ToolBar
    Friend WithEvents PrerequisitesButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents SuggestionsBar As System.Windows.Forms.ToolBar
    Friend WithEvents SuggestionsButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents PlainFacilitationBar As System.Windows.Forms.ToolBar
    Friend WithEvents PlainFacilitationButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents SolutionBar As System.Windows.Forms.ToolBar
    Friend WithEvents SolutionButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents ProcedureBar As System.Windows.Forms.ToolBar
    Friend WithEvents ExplainedFacilitationBar As System.Windows.Forms.ToolBar
    Friend WithEvents ExplainedFacilitationButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents ProcedureButton As System.Windows.Forms.ToolBarButton

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form.
    'Può essere modificata utilizzando Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NavigationForm))
        Me.ToolbarIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.PrerequisitesBar = New System.Windows.Forms.ToolBar()
        Me.PrerequisitesButton = New System.Windows.Forms.ToolBarButton()
        Me.SuggestionsBar = New System.Windows.Forms.ToolBar()
        Me.SuggestionsButton = New System.Windows.Forms.ToolBarButton()
        Me.PlainFacilitationBar = New System.Windows.Forms.ToolBar()
        Me.PlainFacilitationButton = New System.Windows.Forms.ToolBarButton()
        Me.SolutionBar = New System.Windows.Forms.ToolBar()
        Me.SolutionButton = New System.Windows.Forms.ToolBarButton()
        Me.ProcedureBar = New System.Windows.Forms.ToolBar()
        Me.ProcedureButton = New System.Windows.Forms.ToolBarButton()
        Me.ExplainedFacilitationBar = New System.Windows.Forms.ToolBar()
        Me.ExplainedFacilitationButton = New System.Windows.Forms.ToolBarButton()
        Me.SuspendLayout()
        '
        'ToolbarIcons
        '
        Me.ToolbarIcons.ImageStream = CType(resources.GetObject("ToolbarIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ToolbarIcons.TransparentColor = System.Drawing.Color.Silver
        Me.ToolbarIcons.Images.SetKeyName(0, "wvvwvvwvwwvvvw  01  Prerequisiti  Enabled.PNG")
        Me.ToolbarIcons.Images.SetKeyName(1, "wvvwvvwvwwvvvw  03  Prerequisiti  Disabled.PNG")
        Me.ToolbarIcons.Images.SetKeyName(2, "wvvwvvwvwwvvvw  04  Suggerimento  Enabled.PNG")
        Me.ToolbarIcons.Images.SetKeyName(3, "wvvwvvwvwwvvvw  06  Suggerimento  Disabled.PNG")
        Me.ToolbarIcons.Images.SetKeyName(4, "wvvwvvwvwwvvvw  07  Facilitamento senza spiegazione  Enabled.PNG")
        Me.ToolbarIcons.Images.SetKeyName(5, "wvvwvvwvwwvvvw  09  Facilitamento senza spiegazione  Disabled.PNG")
        Me.ToolbarIcons.Images.SetKeyName(6, "wvvwvvwvwwvvvw  10  Facilitamento con spiegazione  Enabled.PNG")
        Me.ToolbarIcons.Images.SetKeyName(7, "wvvwvvwvwwvvvw  12  Facilitamento con spiegazione  Disabled.PNG")
        Me.ToolbarIcons.Images.SetKeyName(8, "wvvwvvwvwwvvvw  13  Soluzione  Enabled.PNG")
        Me.ToolbarIcons.Images.SetKeyName(9, "wvvwvvwvwwvvvw  15  Soluzione  Disabled.PNG")
        Me.ToolbarIcons.Images.SetKeyName(10, "wvvwvvwvwwvvvw  16  Procedimento  Enabled.PNG")
        Me.ToolbarIcons.Images.SetKeyName(11, "wvvwvvwvwwvvvw  18  Procedimento  Disabled.PNG")
        '
        'PrerequisitesBar
        '
        Me.PrerequisitesBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.PrerequisitesBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PrerequisitesBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.PrerequisitesButton})
        Me.PrerequisitesBar.Divider = False
        Me.PrerequisitesBar.Dock = System.Windows.Forms.DockStyle.None
        Me.PrerequisitesBar.DropDownArrows = True
        Me.PrerequisitesBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrerequisitesBar.ImageList = Me.ToolbarIcons
        Me.PrerequisitesBar.Location = New System.Drawing.Point(6, 6)
        Me.PrerequisitesBar.Name = "PrerequisitesBar"
        Me.PrerequisitesBar.ShowToolTips = True
        Me.PrerequisitesBar.Size = New System.Drawing.Size(240, 41)
        Me.PrerequisitesBar.TabIndex = 0
        Me.PrerequisitesBar.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        '
        'PrerequisitesButton
        '
        Me.PrerequisitesButton.ImageIndex = 0
        Me.PrerequisitesButton.Name = "PrerequisitesButton"
        Me.PrerequisitesButton.Text = ""
        '
        'SuggestionsBar
        '
        Me.SuggestionsBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.SuggestionsBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SuggestionsBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.SuggestionsButton})
        Me.SuggestionsBar.Divider = False
        Me.SuggestionsBar.Dock = System.Windows.Forms.DockStyle.None
        Me.SuggestionsBar.DropDownArrows = True
        Me.SuggestionsBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SuggestionsBar.ImageList = Me.ToolbarIcons
        Me.SuggestionsBar.Location = New System.Drawing.Point(6, 54)
        Me.SuggestionsBar.Name = "SuggestionsBar"
        Me.SuggestionsBar.ShowToolTips = True
        Me.SuggestionsBar.Size = New System.Drawing.Size(240, 41)
        Me.SuggestionsBar.TabIndex = 1
        Me.SuggestionsBar.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        '
        'SuggestionsButton
        '
        Me.SuggestionsButton.ImageIndex = 2
        Me.SuggestionsButton.Name = "SuggestionsButton"
        Me.SuggestionsButton.Text = ""
        '
        'PlainFacilitationBar
        '
        Me.PlainFacilitationBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.PlainFacilitationBar.AutoSize = False
        Me.PlainFacilitationBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PlainFacilitationBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.PlainFacilitationButton})
        Me.PlainFacilitationBar.Divider = False
        Me.PlainFacilitationBar.Dock = System.Windows.Forms.DockStyle.None
        Me.PlainFacilitationBar.DropDownArrows = True
        Me.PlainFacilitationBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PlainFacilitationBar.ImageList = Me.ToolbarIcons
        Me.PlainFacilitationBar.Location = New System.Drawing.Point(6, 102)
        Me.PlainFacilitationBar.Name = "PlainFacilitationBar"
        Me.PlainFacilitationBar.ShowToolTips = True
        Me.PlainFacilitationBar.Size = New System.Drawing.Size(240, 41)
        Me.PlainFacilitationBar.TabIndex = 2
        Me.PlainFacilitationBar.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        '
        'PlainFacilitationButton
        '
        Me.PlainFacilitationButton.ImageIndex = 4
        Me.PlainFacilitationButton.Name = "PlainFacilitationButton"
        Me.PlainFacilitationButton.Text = ""
        '
        'SolutionBar
        '
        Me.SolutionBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.SolutionBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SolutionBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.SolutionButton})
        Me.SolutionBar.Divider = False
        Me.SolutionBar.Dock = System.Windows.Forms.DockStyle.None
        Me.SolutionBar.DropDownArrows = True
        Me.SolutionBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SolutionBar.ImageList = Me.ToolbarIcons
        Me.SolutionBar.Location = New System.Drawing.Point(6, 198)
        Me.SolutionBar.Name = "SolutionBar"
        Me.SolutionBar.ShowToolTips = True
        Me.SolutionBar.Size = New System.Drawing.Size(240, 41)
        Me.SolutionBar.TabIndex = 3
        Me.SolutionBar.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        '
        'SolutionButton
        '
        Me.SolutionButton.ImageIndex = 8
        Me.SolutionButton.Name = "SolutionButton"
        Me.SolutionButton.Text = ""
        '
        'ProcedureBar
        '
        Me.ProcedureBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ProcedureBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ProcedureBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.ProcedureButton})
        Me.ProcedureBar.Divider = False
        Me.ProcedureBar.Dock = System.Windows.Forms.DockStyle.None
        Me.ProcedureBar.DropDownArrows = True
        Me.ProcedureBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProcedureBar.ImageList = Me.ToolbarIcons
        Me.ProcedureBar.Location = New System.Drawing.Point(6, 246)
        Me.ProcedureBar.Name = "ProcedureBar"
        Me.ProcedureBar.ShowToolTips = True
        Me.ProcedureBar.Size = New System.Drawing.Size(240, 41)
        Me.ProcedureBar.TabIndex = 4
        Me.ProcedureBar.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        '
        'ProcedureButton
        '
        Me.ProcedureButton.ImageIndex = 10
        Me.ProcedureButton.Name = "ProcedureButton"
        Me.ProcedureButton.Text = ""
        '
        'ExplainedFacilitationBar
        '
        Me.ExplainedFacilitationBar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ExplainedFacilitationBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ExplainedFacilitationBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.ExplainedFacilitationButton})
        Me.ExplainedFacilitationBar.Divider = False
        Me.ExplainedFacilitationBar.Dock = System.Windows.Forms.DockStyle.None
        Me.ExplainedFacilitationBar.DropDownArrows = True
        Me.ExplainedFacilitationBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExplainedFacilitationBar.ImageList = Me.ToolbarIcons
        Me.ExplainedFacilitationBar.Location = New System.Drawing.Point(6, 150)
        Me.ExplainedFacilitationBar.Name = "ExplainedFacilitationBar"
        Me.ExplainedFacilitationBar.ShowToolTips = True
        Me.ExplainedFacilitationBar.Size = New System.Drawing.Size(240, 41)
        Me.ExplainedFacilitationBar.TabIndex = 5
        Me.ExplainedFacilitationBar.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        '
        'ExplainedFacilitationButton
        '
        Me.ExplainedFacilitationButton.ImageIndex = 6
        Me.ExplainedFacilitationButton.Name = "ExplainedFacilitationButton"
        Me.ExplainedFacilitationButton.Text = ""
        '
        'NavigationForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(252, 294)
        Me.ControlBox = False
        Me.Controls.Add(Me.ExplainedFacilitationBar)
        Me.Controls.Add(Me.PrerequisitesBar)
        Me.Controls.Add(Me.SuggestionsBar)
        Me.Controls.Add(Me.PlainFacilitationBar)
        Me.Controls.Add(Me.SolutionBar)
        Me.Controls.Add(Me.ProcedureBar)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, -10000)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NavigationForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = ""
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
