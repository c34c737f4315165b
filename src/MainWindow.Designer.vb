Partial Friend Class MainWindow
    Inherits System.Windows.Forms.Form

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents FileMenu As System.Windows.Forms.MenuItem
    Friend WithEvents OpenMenu As System.Windows.Forms.MenuItem
    Friend WithEvents PrintMenu As System.Windows.Forms.MenuItem
    Friend WithEvents OptionsMenu As System.Windows.Forms.MenuItem
    Friend WithEvents SettingsMenu As System.Windows.Forms.MenuItem
    Friend WithEvents ExitMenu As System.Windows.Forms.MenuItem
    Friend WithEvents HelpMenu As System.Windows.Forms.MenuItem
    Friend WithEvents AboutMenu As System.Windows.Forms.MenuItem
    Friend WithEvents ZoomMenu As System.Windows.Forms.MenuItem
    Friend WithEvents PageMenu As System.Windows.Forms.MenuItem
    Friend WithEvents ContentArea As System.Windows.Forms.Panel
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents InfoBar As System.Windows.Forms.Panel
    Friend WithEvents ItemList As System.Windows.Forms.ListBox
    Friend WithEvents picVideo As System.Windows.Forms.PictureBox

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.FileMenu = New System.Windows.Forms.MenuItem
        Me.OpenMenu = New System.Windows.Forms.MenuItem
        Me.PrintMenu = New System.Windows.Forms.MenuItem
        Me.OptionsMenu = New System.Windows.Forms.MenuItem
        Me.SettingsMenu = New System.Windows.Forms.MenuItem
        Me.ExitMenu = New System.Windows.Forms.MenuItem
        Me.HelpMenu = New System.Windows.Forms.MenuItem
        Me.AboutMenu = New System.Windows.Forms.MenuItem
        Me.ZoomMenu = New System.Windows.Forms.MenuItem
        Me.PageMenu = New System.Windows.Forms.MenuItem
        Me.ContentArea = New System.Windows.Forms.Panel
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.InfoBar = New System.Windows.Forms.Panel
        Me.ItemList = New System.Windows.Forms.ListBox
        Me.picVideo = New System.Windows.Forms.PictureBox
        Me.ContentArea.SuspendLayout()
        CType(Me.picVideo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        ' The captions come from the language step (LocalizePageWindow): it skips the separators and
        ' leaves the number lists (Zoom at 13, Page at 15) to be numbered, as LocalizeMenuItem does.
        ' Items 2 to 9 are the recent files (UpdateMenus).
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.FileMenu, Me.HelpMenu})
        Me.FileMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.OpenMenu, New System.Windows.Forms.MenuItem("-")})
        For slot As Integer = 1 To 8
            Me.FileMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("", AddressOf RecentMenu_Click) With {.Visible = False})
        Next
        Me.FileMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {New System.Windows.Forms.MenuItem("-"), Me.PrintMenu, New System.Windows.Forms.MenuItem("-"), Me.ZoomMenu, New System.Windows.Forms.MenuItem("-"), Me.PageMenu, New System.Windows.Forms.MenuItem("-"), Me.OptionsMenu, Me.SettingsMenu, New System.Windows.Forms.MenuItem("-"), Me.ExitMenu})
        ' The board's 21 zoom levels.
        For level As Integer = 1 To 21
            Me.ZoomMenu.MenuItems.Add("", AddressOf ZoomMenu_Click)
        Next
        Me.HelpMenu.MenuItems.Add(Me.AboutMenu)
        '
        'ContentArea
        '
        Me.picVideo.Controls.AddRange(New System.Windows.Forms.Control() {Me.ConfirmButton, Me.BackButton})
        Me.ContentArea.Controls.Add(Me.picVideo)
        Me.ContentArea.Controls.Add(Me.ItemList)
        Me.ContentArea.Controls.Add(Me.InfoBar)
        Me.ContentArea.Controls.Add(Me.TitleLabel)
        Me.ContentArea.AutoScroll = True
        Me.ContentArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentArea.Name = "ContentArea"
        Me.ContentArea.TabIndex = 0
        '
        'TitleLabel
        '
        Me.TitleLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(792, 24)
        Me.TitleLabel.TabIndex = 2
        Me.TitleLabel.Text = ""
        Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'InfoBar
        '
        Me.InfoBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.InfoBar.Name = "InfoBar"
        Me.InfoBar.Size = New System.Drawing.Size(792, 40)
        Me.InfoBar.TabIndex = 3
        '
        'ItemList
        '
        Me.ItemList.Dock = System.Windows.Forms.DockStyle.Left
        Me.ItemList.IntegralHeight = False
        Me.ItemList.Name = "ItemList"
        Me.ItemList.Size = New System.Drawing.Size(200, 542)
        Me.ItemList.TabIndex = 0
        '
        'picVideo
        '
        Me.picVideo.BackColor = System.Drawing.Color.Black
        Me.picVideo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picVideo.Name = "picVideo"
        Me.picVideo.TabIndex = 1
        Me.picVideo.TabStop = False
        '
        'MainWindow
        '
        Me.ClientSize = New System.Drawing.Size(792, 566)
        Me.Controls.Add(Me.ContentArea)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' MainMenu1 is the template the windows wear copies of (MainWindowLauncher).
        Me.Menu = Me.MainMenu1.CloneMenu()
        Me.Name = "MainWindow"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = ""
        Me.ContentArea.ResumeLayout(False)
        CType(Me.picVideo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

End Class
