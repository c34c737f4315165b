Friend Class ActionButton
    Inherits System.Windows.Forms.Button
End Class

Friend Class ListCell
    Inherits System.Windows.Forms.Control
End Class

''' <summary>
''' A media slot's panel: a caption and an optional picture file.
''' </summary>
Friend Class ItemSlot
    Inherits System.Windows.Forms.Panel

    Friend ShowImage As Boolean
    Friend Index As Integer
    Friend Caption As String
    Friend ImagePath As String

    Friend Sub New(ByVal showImage As Boolean, ByVal index As Integer, ByVal caption As String, ByVal imagePath As String)
        Me.ShowImage = showImage
        Me.Index = index
        Me.Caption = caption
        Me.ImagePath = imagePath
        Text = caption
        If showImage AndAlso imagePath.Length > 0 AndAlso IO.File.Exists(imagePath) Then
            BackgroundImage = Image.FromFile(imagePath)
            BackgroundImageLayout = ImageLayout.Zoom
        End If
    End Sub
End Class

''' <summary>
''' The picture shown for a player slot while its video or animation plays.
''' </summary>
Friend Class SlotViewer
    Inherits System.Windows.Forms.Panel

    Friend IsActive As Boolean
    Friend IsDone As Boolean

    Friend Sub SetActive(ByVal active As Boolean)
        IsActive = active
    End Sub

    Friend Sub StopAnimation()
        IsActive = False
    End Sub

    Friend Sub SetDone(ByVal done As Boolean)
        IsDone = done
    End Sub

    Friend Sub Rewind()
        IsDone = False
    End Sub

    Friend Sub Restart()
        IsDone = False
        IsActive = True
    End Sub

    Friend Function HasMore(ByVal entry As Integer) As Boolean
        Return IsActive AndAlso Not IsDone
    End Function
End Class

''' <summary>
''' The one overlay window (RefreshOverlay.Instance), faded in over a form.
''' </summary>
Friend Class OverlayForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents Surface As System.Windows.Forms.PictureBox
    Friend WithEvents ActionButton As ActionButton
    Friend FlipSound As String = ""

    Friend Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        ContentPanel = New System.Windows.Forms.Panel With {.Dock = DockStyle.Fill, .AutoScroll = True}
        Surface = New System.Windows.Forms.PictureBox With {.SizeMode = PictureBoxSizeMode.AutoSize}
        ActionButton = New ActionButton With {.Visible = False}
        ContentPanel.Controls.Add(Surface)
        Controls.AddRange(New Control() {ContentPanel, ActionButton})
        FormBorderStyle = FormBorderStyle.None
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Name = "OverlayForm"
    End Sub

    Friend Sub PrepareFade()
        Opacity = 0
    End Sub

    ''' <summary>
    ''' Covers the client area of target at the given opacity (0 to 1).
    ''' </summary>
    Friend Sub SetFade(ByVal target As Form, ByVal alpha As Single)
        Bounds = target.RectangleToScreen(target.ClientRectangle)
        Opacity = alpha
    End Sub

    Friend Sub NeedsRedraw(ByVal target As Form, ByRef needsRedraw As Boolean)
        needsRedraw = Visible AndAlso target IsNot Nothing AndAlso Bounds.IntersectsWith(target.Bounds)
    End Sub
End Class

''' <summary>
''' The popup tip shown beside a page item.
''' </summary>
Friend Class ItemTipForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents TipLabel As System.Windows.Forms.Label
    Friend ItemId As Integer
    Friend AudioFile As String
    Friend ImageFile As String

    Friend Sub New()
        TipLabel = New System.Windows.Forms.Label With {.AutoSize = True}
        Controls.Add(TipLabel)
        FormBorderStyle = FormBorderStyle.None
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        AutoSize = True
    End Sub

    Friend Sub ShowItem(ByVal itemId As Integer, ByVal audioFile As String, ByVal imageFile As String, ByVal noteText As String, ByVal title As String, ByVal flags As Integer, ByVal mode As Integer, ByVal x As Integer, ByVal y As Integer)
        Me.ItemId = itemId
        Me.AudioFile = audioFile
        Me.ImageFile = imageFile
        TipLabel.Text = String.Join(vbCrLf, Array.FindAll(New String() {title, noteText}, Function(s) Not String.IsNullOrEmpty(s)))
        Location = Cursor.Position + New Size(12, 12)
        If TipLabel.Text.Length > 0 Then Show()
    End Sub
End Class

''' <summary>
''' The language selection window (Unused.LanguageWindow).
''' </summary>
Friend Class LanguageChooserForm
    Inherits System.Windows.Forms.Form

    Friend FileMenu As System.Windows.Forms.MenuItem
    Friend HelpMenu As System.Windows.Forms.MenuItem
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend LanguageNames(2) As String
    Friend SelectedLanguage As Integer = 9

    Friend Sub New()
        FileMenu = New System.Windows.Forms.MenuItem
        HelpMenu = New System.Windows.Forms.MenuItem
        TitleLabel = New System.Windows.Forms.Label
        StartButton = New System.Windows.Forms.Button
        OkButton = New System.Windows.Forms.Button
        CancelButton = New System.Windows.Forms.Button
        Menu = New System.Windows.Forms.MainMenu(New System.Windows.Forms.MenuItem() {FileMenu, HelpMenu})
        Controls.AddRange(New Control() {TitleLabel, StartButton, OkButton, CancelButton})
    End Sub
End Class

''' <summary>
''' A page shown in a scrolling panel, with a marker for where reading starts.
''' </summary>
Friend Class PageView
    Inherits System.Windows.Forms.Form

    Friend WithEvents ScrollPanel As System.Windows.Forms.Panel
    Friend WithEvents StartMarker As System.Windows.Forms.Label

    Friend Sub New()
        ScrollPanel = New System.Windows.Forms.Panel With {.Dock = DockStyle.Fill, .AutoScroll = True}
        StartMarker = New System.Windows.Forms.Label With {.Size = New Size(1, 1)}
        ScrollPanel.Controls.Add(StartMarker)
        Controls.Add(ScrollPanel)
    End Sub
End Class
