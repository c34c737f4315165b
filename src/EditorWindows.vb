''' <summary>
''' The animation editor window (AnimatorHost.Animator): a video player and the panel the
''' animation is drawn on.
''' </summary>
Friend Class AnimatorForm
    Inherits Form

    Friend WithEvents MediaPlayer As AxWMPLib.AxWindowsMediaPlayer
    Friend WithEvents AnimationPanel As Panel

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        MediaPlayer = New AxWMPLib.AxWindowsMediaPlayer
        AnimationPanel = New Panel
        SuspendLayout()
        MediaPlayer.Name = "MediaPlayer"
        MediaPlayer.Visible = False
        AnimationPanel.Name = "AnimationPanel"
        AnimationPanel.Dock = DockStyle.Fill
        Controls.Add(AnimationPanel)
        Controls.Add(MediaPlayer)
        Name = "AnimatorForm"
        ResumeLayout(False)
    End Sub

    Friend Sub SetMaskState(ByVal state As Integer, Optional ByVal mode As Integer = 0)
    End Sub

    Friend Sub SetAlphaMode(ByVal enabled As Boolean)
    End Sub

    Friend Sub ResetTools()
    End Sub

    Friend Sub SelectTab(ByVal index As Integer)
    End Sub

    Friend Sub ShowAnimator()
        Show()
    End Sub
End Class

Friend Module AnimatorHost
    Friend Animator As AnimatorForm
End Module

''' <summary>
''' A panel whose child controls are items that can be shown and hidden by number, 1 being the
''' first child.
''' </summary>
Friend Class ItemPanel
    Inherits Panel

    Friend Sub ShowItem(ByVal index As Integer)
        If index >= 1 AndAlso index <= Controls.Count Then Controls(index - 1).Visible = True
    End Sub

    Friend Sub HideItem(ByVal index As Integer)
        If index >= 1 AndAlso index <= Controls.Count Then Controls(index - 1).Visible = False
    End Sub
End Class

''' <summary>
''' The editor window: item panels on the four sides and in the centre, inside a scrolling panel
''' that starts at TopMarker.
''' </summary>
Friend Class EditorMainForm
    Inherits Form

    Friend ScrollPanel As Panel
    Friend TopMarker As Control
    Friend TopPanel As ItemPanel
    Friend LeftPanel As ItemPanel
    Friend RightPanel As ItemPanel
    Friend BottomPanel As ItemPanel
    Friend CenterPanel As ItemPanel

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        ScrollPanel = New Panel With {.Name = "ScrollPanel", .Dock = DockStyle.Fill, .AutoScroll = True}
        TopMarker = New Label With {.Name = "TopMarker", .Dock = DockStyle.Top, .Height = 1}
        CenterPanel = New ItemPanel With {.Name = "CenterPanel", .Dock = DockStyle.Fill}
        BottomPanel = New ItemPanel With {.Name = "BottomPanel", .Dock = DockStyle.Bottom}
        RightPanel = New ItemPanel With {.Name = "RightPanel", .Dock = DockStyle.Right}
        LeftPanel = New ItemPanel With {.Name = "LeftPanel", .Dock = DockStyle.Left}
        TopPanel = New ItemPanel With {.Name = "TopPanel", .Dock = DockStyle.Top}
        SuspendLayout()
        ScrollPanel.Controls.AddRange(New Control() {CenterPanel, BottomPanel, RightPanel, LeftPanel, TopPanel, TopMarker})
        Controls.Add(ScrollPanel)
        Name = "EditorMainForm"
        ResumeLayout(False)
    End Sub
End Class

Friend Module EditorForms
    Friend EditorWindow As Form
    Friend Main As EditorMainForm
End Module

''' <summary>
''' An editor control whose Name encodes a panel code and an item number (see
''' RecordLoader.NamedControlClick).
''' </summary>
Friend Class NamedControl
    Inherits Control
End Class

''' <summary>
''' The animation preview window.
''' </summary>
Friend Class PreviewWindow
    Inherits Form

    Friend ReadOnly Property IsOpen() As Boolean
        Get
            Return Not IsDisposed AndAlso Visible
        End Get
    End Property

    Friend Sub ClosePreview()
        Close()
    End Sub
End Class

Friend Module Workspace
    Friend Preview As PreviewWindow
    Friend CellKinds() As Integer

    ''' <summary>
    ''' Lets the window messages waiting in the queue run.
    ''' </summary>
    Friend Sub Pump()
        Application.DoEvents()
    End Sub

    Friend Sub ApplyRange(ByVal rangeStart As Integer, ByVal rangeEnd As Integer, ByVal source As Integer, ByVal value As Integer)
    End Sub
End Module

''' <summary>
''' Zoom of the editor and animator canvases.
''' </summary>
Friend Class ZoomController
    Friend Zoom As Single = 1.0F

    Friend Sub SetZoom(ByVal target As Form, ByVal factor As Single)
        Zoom = factor
    End Sub

    Friend Sub FitTo(ByVal bounds As Rectangle)
    End Sub
End Class

Friend Module ZoomTools
    Friend Zoomer As New ZoomController
End Module

Friend Module DockLayout
    ''' <summary>
    ''' Splits the host's canvas area into the docked canvas, hot-spot and tool panel bounds.
    ''' </summary>
    Friend Sub SplitBounds(ByVal host As Form, ByVal area As Rectangle, ByRef panelBounds As Rectangle, ByRef hotSpotBounds As Rectangle, ByRef overlayBounds As Rectangle)
    End Sub
End Module

Friend Module DockPanels
    Friend MainPanel As Panel
End Module

Friend Module EditModes
    Friend Sub ApplyMode(ByVal mode As Integer)
    End Sub
End Module
