Partial Class MainForm4
    Inherits System.Windows.Forms.Form

#Region " Codice generato da Progettazione Windows Form "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    Friend WithEvents LogoPicture As System.Windows.Forms.PictureBox
    Friend WithEvents ExitButton As System.Windows.Forms.Button
    Friend WithEvents MainTabControl As System.Windows.Forms.TabControl
    Friend WithEvents ReferenceTab As System.Windows.Forms.TabPage
    Friend WithEvents ReferenceText As System.Windows.Forms.RichTextBox
    Friend WithEvents FeatureTab As System.Windows.Forms.TabPage
    Friend WithEvents FeatureText As System.Windows.Forms.RichTextBox
    Friend WithEvents LicenseTab As System.Windows.Forms.TabPage
    Friend WithEvents LicenseText As System.Windows.Forms.RichTextBox
    Friend WithEvents IntroTab As System.Windows.Forms.TabPage
    Friend WithEvents IntroText As System.Windows.Forms.RichTextBox
    Friend WithEvents CreditTab As System.Windows.Forms.TabPage
    Friend WithEvents CreditText As System.Windows.Forms.RichTextBox
    Friend WithEvents IntroPanel As System.Windows.Forms.Panel
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm4))
        Me.LogoPicture = New System.Windows.Forms.PictureBox
        Me.ExitButton = New System.Windows.Forms.Button
        Me.MainTabControl = New System.Windows.Forms.TabControl
        Me.IntroTab = New System.Windows.Forms.TabPage
        Me.IntroPanel = New System.Windows.Forms.Panel
        Me.IntroText = New System.Windows.Forms.RichTextBox
        Me.ReferenceTab = New System.Windows.Forms.TabPage
        Me.ReferenceText = New System.Windows.Forms.RichTextBox
        Me.FeatureTab = New System.Windows.Forms.TabPage
        Me.FeatureText = New System.Windows.Forms.RichTextBox
        Me.LicenseTab = New System.Windows.Forms.TabPage
        Me.LicenseText = New System.Windows.Forms.RichTextBox
        Me.CreditTab = New System.Windows.Forms.TabPage
        Me.CreditText = New System.Windows.Forms.RichTextBox
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainTabControl.SuspendLayout()
        Me.IntroTab.SuspendLayout()
        Me.ReferenceTab.SuspendLayout()
        Me.FeatureTab.SuspendLayout()
        Me.LicenseTab.SuspendLayout()
        Me.CreditTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'LogoPicture
        '
        Me.LogoPicture.Image = CType(resources.GetObject("LogoPicture.Image"), System.Drawing.Image)
        Me.LogoPicture.Location = New System.Drawing.Point(264, 288)
        Me.LogoPicture.Name = "LogoPicture"
        Me.LogoPicture.Size = New System.Drawing.Size(349, 229)
        Me.LogoPicture.TabIndex = 13
        Me.LogoPicture.TabStop = False
        Me.LogoPicture.Visible = False
        '
        'ExitButton
        '
        Me.ExitButton.Location = New System.Drawing.Point(276, 576)
        Me.ExitButton.Name = "ExitButton"
        Me.ExitButton.Size = New System.Drawing.Size(90, 30)
        Me.ExitButton.TabIndex = 126
        Me.ExitButton.Text = ""
        '
        'MainTabControl
        '
        Me.MainTabControl.Controls.Add(Me.IntroTab)
        Me.MainTabControl.Controls.Add(Me.ReferenceTab)
        Me.MainTabControl.Controls.Add(Me.FeatureTab)
        Me.MainTabControl.Controls.Add(Me.LicenseTab)
        Me.MainTabControl.Controls.Add(Me.CreditTab)
        Me.MainTabControl.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainTabControl.ItemSize = New System.Drawing.Size(180, 24)
        Me.MainTabControl.Location = New System.Drawing.Point(12, 12)
        Me.MainTabControl.Name = "MainTabControl"
        Me.MainTabControl.SelectedIndex = 0
        Me.MainTabControl.Size = New System.Drawing.Size(624, 552)
        Me.MainTabControl.TabIndex = 127
        '
        'IntroTab
        '
        Me.IntroTab.Controls.Add(Me.LogoPicture)
        Me.IntroTab.Controls.Add(Me.IntroPanel)
        Me.IntroTab.Controls.Add(Me.IntroText)
        Me.IntroTab.Location = New System.Drawing.Point(4, 28)
        Me.IntroTab.Name = "IntroTab"
        Me.IntroTab.Size = New System.Drawing.Size(616, 520)
        Me.IntroTab.TabIndex = 0
        Me.IntroTab.Text = ""
        '
        'IntroPanel
        '
        Me.IntroPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.IntroPanel.Location = New System.Drawing.Point(12, 12)
        Me.IntroPanel.Name = "IntroPanel"
        Me.IntroPanel.Size = New System.Drawing.Size(232, 153)
        Me.IntroPanel.TabIndex = 15
        '
        'IntroText
        '
        Me.IntroText.Location = New System.Drawing.Point(6, 180)
        Me.IntroText.Name = "IntroText"
        Me.IntroText.ReadOnly = True
        Me.IntroText.Size = New System.Drawing.Size(270, 180)
        Me.IntroText.TabIndex = 14
        Me.IntroText.Text = ""
        '
        'ReferenceTab
        '
        Me.ReferenceTab.Controls.Add(Me.ReferenceText)
        Me.ReferenceTab.Location = New System.Drawing.Point(4, 28)
        Me.ReferenceTab.Name = "ReferenceTab"
        Me.ReferenceTab.Size = New System.Drawing.Size(616, 520)
        Me.ReferenceTab.TabIndex = 3
        Me.ReferenceTab.Text = ""
        Me.ReferenceTab.Visible = False
        '
        'ReferenceText
        '
        Me.ReferenceText.Location = New System.Drawing.Point(6, 6)
        Me.ReferenceText.Name = "ReferenceText"
        Me.ReferenceText.ReadOnly = True
        Me.ReferenceText.Size = New System.Drawing.Size(270, 180)
        Me.ReferenceText.TabIndex = 15
        Me.ReferenceText.Text = ""
        '
        'FeatureTab
        '
        Me.FeatureTab.Controls.Add(Me.FeatureText)
        Me.FeatureTab.Location = New System.Drawing.Point(4, 28)
        Me.FeatureTab.Name = "FeatureTab"
        Me.FeatureTab.Size = New System.Drawing.Size(616, 520)
        Me.FeatureTab.TabIndex = 1
        Me.FeatureTab.Text = ""
        Me.FeatureTab.Visible = False
        '
        'FeatureText
        '
        Me.FeatureText.Location = New System.Drawing.Point(6, 6)
        Me.FeatureText.Name = "FeatureText"
        Me.FeatureText.ReadOnly = True
        Me.FeatureText.Size = New System.Drawing.Size(270, 180)
        Me.FeatureText.TabIndex = 15
        Me.FeatureText.Text = ""
        '
        'LicenseTab
        '
        Me.LicenseTab.Controls.Add(Me.LicenseText)
        Me.LicenseTab.Location = New System.Drawing.Point(4, 28)
        Me.LicenseTab.Name = "LicenseTab"
        Me.LicenseTab.Size = New System.Drawing.Size(616, 520)
        Me.LicenseTab.TabIndex = 2
        Me.LicenseTab.Text = ""
        Me.LicenseTab.Visible = False
        '
        'LicenseText
        '
        Me.LicenseText.Location = New System.Drawing.Point(6, 6)
        Me.LicenseText.Name = "LicenseText"
        Me.LicenseText.ReadOnly = True
        Me.LicenseText.Size = New System.Drawing.Size(270, 180)
        Me.LicenseText.TabIndex = 16
        Me.LicenseText.Text = ""
        '
        'CreditTab
        '
        Me.CreditTab.Controls.Add(Me.CreditText)
        Me.CreditTab.Location = New System.Drawing.Point(4, 28)
        Me.CreditTab.Name = "CreditTab"
        Me.CreditTab.Size = New System.Drawing.Size(616, 520)
        Me.CreditTab.TabIndex = 4
        Me.CreditTab.Text = ""
        '
        'CreditText
        '
        Me.CreditText.Location = New System.Drawing.Point(6, 6)
        Me.CreditText.Name = "CreditText"
        Me.CreditText.ReadOnly = True
        Me.CreditText.Size = New System.Drawing.Size(270, 180)
        Me.CreditText.TabIndex = 16
        Me.CreditText.Text = ""
        '
        'MainForm4
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(648, 623)
        Me.Controls.Add(Me.MainTabControl)
        Me.Controls.Add(Me.ExitButton)
        Me.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MainForm4"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = ""
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainTabControl.ResumeLayout(False)
        Me.IntroTab.ResumeLayout(False)
        Me.ReferenceTab.ResumeLayout(False)
        Me.FeatureTab.ResumeLayout(False)
        Me.LicenseTab.ResumeLayout(False)
        Me.CreditTab.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
