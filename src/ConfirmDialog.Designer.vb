Partial Friend Class ConfirmDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents YesButton As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    Friend WithEvents NoButton As System.Windows.Forms.Button
    Friend WithEvents MessageLabel As System.Windows.Forms.Label


    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ContentPanel = New System.Windows.Forms.Panel
        Me.YesButton = New System.Windows.Forms.Button
        Me.NoButton = New System.Windows.Forms.Button
        Me.MessageLabel = New System.Windows.Forms.Label
        Me.ContentPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContentPanel
        '
        Me.ContentPanel.Controls.Add(Me.YesButton)
        Me.ContentPanel.Controls.Add(Me.NoButton)
        Me.ContentPanel.Controls.Add(Me.MessageLabel)
        Me.ContentPanel.Font = New System.Drawing.Font("Trebuchet MS", 14.25!)
        Me.ContentPanel.Location = New System.Drawing.Point(6, 6)
        Me.ContentPanel.Name = "ContentPanel"
        Me.ContentPanel.Size = New System.Drawing.Size(384, 150)
        Me.ContentPanel.TabIndex = 104
        '
        'YesButton
        '
        Me.YesButton.Location = New System.Drawing.Point(210, 84)
        Me.YesButton.Name = "YesButton"
        Me.YesButton.Size = New System.Drawing.Size(108, 48)
        Me.YesButton.TabIndex = 102
        Me.YesButton.Text = ""
        Me.YesButton.UseVisualStyleBackColor = False
        '
        'NoButton
        '
        Me.NoButton.Location = New System.Drawing.Point(66, 84)
        Me.NoButton.Name = "NoButton"
        Me.NoButton.Size = New System.Drawing.Size(108, 48)
        Me.NoButton.TabIndex = 101
        Me.NoButton.Text = ""
        Me.NoButton.UseVisualStyleBackColor = False
        '
        'MessageLabel
        '
        Me.MessageLabel.Location = New System.Drawing.Point(6, 6)
        Me.MessageLabel.Name = "MessageLabel"
        Me.MessageLabel.Size = New System.Drawing.Size(372, 72)
        Me.MessageLabel.TabIndex = 100
        Me.MessageLabel.Text = ""
        Me.MessageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ConfirmDialog
        '
        Me.AcceptButton = Me.YesButton
        Me.CancelButton = Me.NoButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(398, 165)
        Me.ControlBox = False
        Me.Controls.Add(Me.ContentPanel)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Location = New System.Drawing.Point(0, -10000)
        Me.Name = "ConfirmDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ContentPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
