Option Strict Off
Option Explicit On
Partial Class MainForm3
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents ConfirmButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents SymbolPanel As System.Windows.Forms.Panel
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents PageScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ConfirmButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.SymbolPanel = New System.Windows.Forms.Panel
        Me.ContentPanel = New System.Windows.Forms.Panel
        Me.PageScrollBar = New System.Windows.Forms.VScrollBar
        Me.InfoLabel = New System.Windows.Forms.Label
        Me.ContentPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ConfirmButton
        '
        Me.ConfirmButton.Location = New System.Drawing.Point(198, 348)
        Me.ConfirmButton.Name = "vvwwwwvvwvvwwvw"
        Me.ConfirmButton.Size = New System.Drawing.Size(144, 30)
        Me.ConfirmButton.TabIndex = 3
        Me.ConfirmButton.Text = ""
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(198, 306)
        Me.CancelButton.Name = "vvvwvvvvwvwvv"
        Me.CancelButton.Size = New System.Drawing.Size(144, 30)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = ""
        '
        'StatusLabel
        '
        Me.StatusLabel.Location = New System.Drawing.Point(6, 282)
        Me.StatusLabel.Name = "wwvwvwvvwvwvvwv"
        Me.StatusLabel.Size = New System.Drawing.Size(180, 18)
        Me.StatusLabel.TabIndex = 99
        Me.StatusLabel.Text = ""
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'SymbolPanel
        '
        Me.SymbolPanel.Location = New System.Drawing.Point(6, 300)
        Me.SymbolPanel.Name = "wvwwwvvwvvwvvvw"
        Me.SymbolPanel.Size = New System.Drawing.Size(180, 84)
        Me.SymbolPanel.TabIndex = 1
        '
        'ContentPanel
        '
        Me.ContentPanel.Controls.Add(Me.PageScrollBar)
        Me.ContentPanel.Controls.Add(Me.InfoLabel)
        Me.ContentPanel.Location = New System.Drawing.Point(6, 6)
        Me.ContentPanel.Name = "wvvvvwvwvvwwwvw"
        Me.ContentPanel.Size = New System.Drawing.Size(354, 270)
        Me.ContentPanel.TabIndex = 0
        '
        'PageScrollBar
        '
        Me.PageScrollBar.Location = New System.Drawing.Point(330, 6)
        Me.PageScrollBar.Name = "vvvvwvwvwvwwvw"
        Me.PageScrollBar.Size = New System.Drawing.Size(18, 258)
        Me.PageScrollBar.TabIndex = 0
        '
        'InfoLabel
        '
        Me.InfoLabel.BackColor = System.Drawing.Color.OldLace
        Me.InfoLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.InfoLabel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InfoLabel.ForeColor = System.Drawing.Color.Maroon
        Me.InfoLabel.Location = New System.Drawing.Point(6, 90)
        Me.InfoLabel.Name = "vwvwwwwvvwvwwwv"
        Me.InfoLabel.Size = New System.Drawing.Size(330, 84)
        Me.InfoLabel.TabIndex = 99
        Me.InfoLabel.Text = ""
        Me.InfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.InfoLabel.UseMnemonic = False
        '
        'MainForm3
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(360, 389)
        Me.ControlBox = False
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.SymbolPanel)
        Me.Controls.Add(Me.ContentPanel)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.ConfirmButton)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, -10000)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "wvvvvwwwvvvwwvv"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = ""
        Me.ContentPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
