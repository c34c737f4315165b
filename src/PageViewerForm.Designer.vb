Partial Friend Class PageViewerForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ContentBox As System.Windows.Forms.RichTextBox
    Friend WithEvents PreviousButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents PageNumberLabel As System.Windows.Forms.Label
    Friend WithEvents HighlightPanel As System.Windows.Forms.Panel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.CancelButton = New System.Windows.Forms.Button
        Me.ContentBox = New System.Windows.Forms.RichTextBox
        Me.PreviousButton = New System.Windows.Forms.Button
        Me.NextButton = New System.Windows.Forms.Button
        Me.HighlightPanel = New System.Windows.Forms.Panel
        Me.PageNumberLabel = New System.Windows.Forms.Label
        Me.HighlightPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(198, 6)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(90, 42)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = ""
        '
        'ContentBox
        '
        Me.ContentBox.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContentBox.Location = New System.Drawing.Point(150, 126)
        Me.ContentBox.Name = "ContentBox"
        Me.ContentBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.ContentBox.Size = New System.Drawing.Size(246, 132)
        Me.ContentBox.TabIndex = 11
        Me.ContentBox.Text = ""
        '
        'PreviousButton
        '
        Me.PreviousButton.Location = New System.Drawing.Point(6, 6)
        Me.PreviousButton.Name = "PreviousButton"
        Me.PreviousButton.Size = New System.Drawing.Size(90, 42)
        Me.PreviousButton.TabIndex = 0
        Me.PreviousButton.Text = ""
        '
        'NextButton
        '
        Me.NextButton.Location = New System.Drawing.Point(102, 6)
        Me.NextButton.Name = "NextButton"
        Me.NextButton.Size = New System.Drawing.Size(90, 42)
        Me.NextButton.TabIndex = 1
        Me.NextButton.Text = ""
        '
        'HighlightPanel
        '
        Me.HighlightPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.HighlightPanel.Controls.Add(Me.PreviousButton)
        Me.HighlightPanel.Controls.Add(Me.NextButton)
        Me.HighlightPanel.Controls.Add(Me.CancelButton)
        Me.HighlightPanel.Location = New System.Drawing.Point(114, 6)
        Me.HighlightPanel.Name = "HighlightPanel"
        Me.HighlightPanel.Size = New System.Drawing.Size(300, 60)
        Me.HighlightPanel.TabIndex = 12
        '
        'PageNumberLabel
        '
        Me.PageNumberLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PageNumberLabel.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PageNumberLabel.Location = New System.Drawing.Point(330, 312)
        Me.PageNumberLabel.Name = "PageNumberLabel"
        Me.PageNumberLabel.Size = New System.Drawing.Size(60, 24)
        Me.PageNumberLabel.TabIndex = 13
        Me.PageNumberLabel.Text = ""
        Me.PageNumberLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PageViewerForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(532, 399)
        Me.Controls.Add(Me.PageNumberLabel)
        Me.Controls.Add(Me.HighlightPanel)
        Me.Controls.Add(Me.ContentBox)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Location = New System.Drawing.Point(0, -10000)
        Me.Name = "PageViewerForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.HighlightPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
