Partial Friend Class PagedListForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf Form_Load
        AddHandler Me.Activated, AddressOf OnFormActivated
        AddHandler Me.Activated, AddressOf RefreshAll
        AddHandler Me.Closing, AddressOf Form_Closing
        AddHandler Me.Closed, AddressOf OnFormClosed
        AddHandler Me.Resize, AddressOf Form_Resized
        AddHandler Me.KeyDown, AddressOf Form_KeyDown
        For Each bar As System.Windows.Forms.ToolBar In New System.Windows.Forms.ToolBar() {ToolBar1, ToolBar2, ToolBar3, ToolBar4}
            AddHandler bar.KeyDown, AddressOf OnToolBarKeyDown
            AddHandler bar.ButtonClick, AddressOf OnToolBarButtonClick
        Next
        AddHandler ItemScrollBar.Scroll, AddressOf OnScrollValueChanged
        AddHandler Board.KeyDown, AddressOf OnBoardKeyDown
        AddHandler Board.Paint, AddressOf OnBoardPaint
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents BlinkTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Layout sources for the run-time buttons: each is disposed and set to Nothing once its
    ''' ActionButton has copied it.
    ''' </summary>
    Friend ExplainPlaceholder As System.Windows.Forms.Button
    Friend RestartPlaceholder As System.Windows.Forms.Button
    Friend MarkerPlaceholder As System.Windows.Forms.Button

    ''' <summary>
    ''' HideTimer and DelayTimer are not created here: StartHideTimer and StartResizeTimer create
    ''' them and do nothing while they exist.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolBar1 = New System.Windows.Forms.ToolBar()
        Me._selectPageButton = New System.Windows.Forms.ToolBarButton()
        Me.ToolBar2 = New System.Windows.Forms.ToolBar()
        Me.ToolBarButton2 = New System.Windows.Forms.ToolBarButton()
        Me.ToolBar3 = New System.Windows.Forms.ToolBar()
        Me.ToolBarButton3 = New System.Windows.Forms.ToolBarButton()
        Me.ToolBar4 = New System.Windows.Forms.ToolBar()
        Me.ToolBarButton4 = New System.Windows.Forms.ToolBarButton()
        Me._unusedLabel = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Board = New CanvasPanel(11, False, False)
        Me.ItemScrollBar = New System.Windows.Forms.VScrollBar()
        Me.BottomScrollBar = New System.Windows.Forms.VScrollBar()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.BodyLabel = New System.Windows.Forms.Label()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.FooterLabel = New System.Windows.Forms.Label()
        Me.MarkerPlaceholder = New System.Windows.Forms.Button()
        Me.ExplainPlaceholder = New System.Windows.Forms.Button()
        Me.RestartPlaceholder = New System.Windows.Forms.Button()
        Me.NextButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.PlaceholderButton = New System.Windows.Forms.Button()
        Me.HintTimer = New System.Windows.Forms.Timer(Me.components)
        Me.BlinkTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'MarkerPlaceholder
        '
        Me.MarkerPlaceholder.Location = New System.Drawing.Point(0, 0)
        Me.MarkerPlaceholder.Name = "MarkerPlaceholder"
        Me.MarkerPlaceholder.Size = New System.Drawing.Size(1, 1)
        Me.MarkerPlaceholder.TabIndex = 0
        '
        'ToolBar1..4, one mode button each
        '
        Me.ToolBar1.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ToolBar1.AutoSize = False
        Me.ToolBar1.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me._selectPageButton})
        Me.ToolBar1.Divider = False
        Me.ToolBar1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBar1.Location = New System.Drawing.Point(6, 6)
        Me.ToolBar1.Name = "ToolBar1"
        Me.ToolBar1.Size = New System.Drawing.Size(130, 41)
        Me.ToolBar1.TabIndex = 1
        Me.ToolBar1.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        Me._selectPageButton.Name = "_selectPageButton"
        Me._selectPageButton.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ToolBar2.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ToolBar2.AutoSize = False
        Me.ToolBar2.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.ToolBarButton2})
        Me.ToolBar2.Divider = False
        Me.ToolBar2.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBar2.Location = New System.Drawing.Point(142, 6)
        Me.ToolBar2.Name = "ToolBar2"
        Me.ToolBar2.Size = New System.Drawing.Size(130, 41)
        Me.ToolBar2.TabIndex = 2
        Me.ToolBar2.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        Me.ToolBarButton2.Name = "ToolBarButton2"
        Me.ToolBarButton2.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ToolBar3.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ToolBar3.AutoSize = False
        Me.ToolBar3.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.ToolBarButton3})
        Me.ToolBar3.Divider = False
        Me.ToolBar3.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBar3.Location = New System.Drawing.Point(278, 6)
        Me.ToolBar3.Name = "ToolBar3"
        Me.ToolBar3.Size = New System.Drawing.Size(130, 41)
        Me.ToolBar3.TabIndex = 3
        Me.ToolBar3.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        Me.ToolBarButton3.Name = "ToolBarButton3"
        Me.ToolBarButton3.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ToolBar4.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ToolBar4.AutoSize = False
        Me.ToolBar4.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.ToolBarButton4})
        Me.ToolBar4.Divider = False
        Me.ToolBar4.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBar4.Location = New System.Drawing.Point(414, 6)
        Me.ToolBar4.Name = "ToolBar4"
        Me.ToolBar4.Size = New System.Drawing.Size(130, 41)
        Me.ToolBar4.TabIndex = 4
        Me.ToolBar4.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        Me.ToolBarButton4.Name = "ToolBarButton4"
        Me.ToolBarButton4.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        '
        'Mode labels under the toolbars
        '
        Me._unusedLabel.Location = New System.Drawing.Point(6, 50)
        Me._unusedLabel.Name = "_unusedLabel"
        Me._unusedLabel.Size = New System.Drawing.Size(130, 16)
        Me.Label2.Location = New System.Drawing.Point(142, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(130, 16)
        Me.Label3.Location = New System.Drawing.Point(278, 50)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(130, 16)
        Me.Label4.Location = New System.Drawing.Point(414, 50)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(130, 16)
        '
        'Board, with the scroll bars and title that LayoutScrollBars places inside it
        '
        Me.Board.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Board.Controls.Add(Me.ItemScrollBar)
        Me.Board.Controls.Add(Me.BottomScrollBar)
        Me.Board.Controls.Add(Me.TitleLabel)
        Me.Board.Location = New System.Drawing.Point(6, 72)
        Me.Board.Name = "Board"
        Me.Board.Size = New System.Drawing.Size(538, 250)
        Me.Board.TabIndex = 5
        Me.ItemScrollBar.Name = "ItemScrollBar"
        Me.ItemScrollBar.Size = New System.Drawing.Size(17, 160)
        Me.BottomScrollBar.Name = "BottomScrollBar"
        Me.BottomScrollBar.Size = New System.Drawing.Size(17, 60)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(17, 15)
        Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Status and banner labels
        '
        Me.BodyLabel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.BodyLabel.Location = New System.Drawing.Point(6, 328)
        Me.BodyLabel.Name = "BodyLabel"
        Me.BodyLabel.Size = New System.Drawing.Size(396, 20)
        Me.FooterLabel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.FooterLabel.Location = New System.Drawing.Point(6, 350)
        Me.FooterLabel.Name = "FooterLabel"
        Me.FooterLabel.Size = New System.Drawing.Size(396, 20)
        Me.NoteLabel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.NoteLabel.Location = New System.Drawing.Point(6, 372)
        Me.NoteLabel.Name = "NoteLabel"
        Me.NoteLabel.Size = New System.Drawing.Size(396, 20)
        Me.WarningLabel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.WarningLabel.Location = New System.Drawing.Point(6, 394)
        Me.WarningLabel.Name = "WarningLabel"
        Me.WarningLabel.Size = New System.Drawing.Size(396, 20)
        '
        'Buttons
        '
        Me.ExplainPlaceholder.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ExplainPlaceholder.Location = New System.Drawing.Point(410, 328)
        Me.ExplainPlaceholder.Name = "ExplainPlaceholder"
        Me.ExplainPlaceholder.Size = New System.Drawing.Size(134, 26)
        Me.ExplainPlaceholder.TabIndex = 6
        Me.RestartPlaceholder.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.RestartPlaceholder.Location = New System.Drawing.Point(410, 358)
        Me.RestartPlaceholder.Name = "RestartPlaceholder"
        Me.RestartPlaceholder.Size = New System.Drawing.Size(134, 26)
        Me.RestartPlaceholder.TabIndex = 7
        Me.NextButton.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.NextButton.Location = New System.Drawing.Point(410, 388)
        Me.NextButton.Name = "NextButton"
        Me.NextButton.Size = New System.Drawing.Size(64, 26)
        Me.NextButton.TabIndex = 8
        Me.CloseButton.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.CloseButton.Location = New System.Drawing.Point(480, 388)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(64, 26)
        Me.CloseButton.TabIndex = 9
        Me.PlaceholderButton.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.PlaceholderButton.Location = New System.Drawing.Point(0, 0)
        Me.PlaceholderButton.Name = "PlaceholderButton"
        Me.PlaceholderButton.Size = New System.Drawing.Size(1, 1)
        Me.PlaceholderButton.TabIndex = 10
        '
        'Timers
        '
        Me.HintTimer.Interval = 300
        Me.BlinkTimer.Interval = 500
        '
        'PagedListForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(550, 420)
        Me.Controls.Add(Me.MarkerPlaceholder)
        Me.Controls.Add(Me.ToolBar1)
        Me.Controls.Add(Me.ToolBar2)
        Me.Controls.Add(Me.ToolBar3)
        Me.Controls.Add(Me.ToolBar4)
        Me.Controls.Add(Me._unusedLabel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Board)
        Me.Controls.Add(Me.BodyLabel)
        Me.Controls.Add(Me.FooterLabel)
        Me.Controls.Add(Me.NoteLabel)
        Me.Controls.Add(Me.WarningLabel)
        Me.Controls.Add(Me.ExplainPlaceholder)
        Me.Controls.Add(Me.RestartPlaceholder)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.PlaceholderButton)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.Name = "PagedListForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = ""
        Me.ResumeLayout(False)

    End Sub
End Class
