Partial Friend Class AudioPlayerForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents PlayTimer As System.Windows.Forms.Timer
    Friend WithEvents PaintTimer As System.Windows.Forms.Timer
    Friend WithEvents HostPanel As System.Windows.Forms.Panel
    Friend WithEvents SplitBar As CanvasPanel
    Friend WithEvents TitleStrip As System.Windows.Forms.Panel
    Friend WithEvents SidePanel As System.Windows.Forms.Panel
    Friend WithEvents SideScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents OverlayPanel As System.Windows.Forms.Panel
    Friend WithEvents DetailPanel As System.Windows.Forms.Panel
    Friend WithEvents PopupPanel As System.Windows.Forms.Panel
    Friend WithEvents ToolPanel As System.Windows.Forms.Panel
    Friend WithEvents ButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents MenuPanel As System.Windows.Forms.Panel
    Friend WithEvents NamePanel As System.Windows.Forms.Panel
    Friend WithEvents DisplayPanel As System.Windows.Forms.Panel
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents NavigationPanel As System.Windows.Forms.Panel
    Friend WithEvents ToolButtonLeft As System.Windows.Forms.Button
    Friend WithEvents ToolButtonRight As System.Windows.Forms.Button
    Friend WithEvents SingleButton As System.Windows.Forms.Button
    Friend WithEvents PairButtonLeft As System.Windows.Forms.Button
    Friend WithEvents PairButtonRight As System.Windows.Forms.Button
    Friend WithEvents ExtraButton As System.Windows.Forms.Button
    Friend WithEvents TrimButton As System.Windows.Forms.Button
    Friend WithEvents FlipButton As System.Windows.Forms.Button
    Friend WithEvents LayoutButton As System.Windows.Forms.Button
    Friend WithEvents BackButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents PlayButton As System.Windows.Forms.Button
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents MenuButton As System.Windows.Forms.Button
    Friend Shadows WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents ExitButton As System.Windows.Forms.Button
    Friend WithEvents CloseControl As System.Windows.Forms.Button
    Friend WithEvents MenuButton1 As System.Windows.Forms.Button
    Friend WithEvents MenuButton2 As System.Windows.Forms.Button
    Friend WithEvents ModeButton1 As System.Windows.Forms.Button
    Friend WithEvents ModeButton2 As System.Windows.Forms.Button
    Friend WithEvents ModeButton3 As System.Windows.Forms.Button
    Friend WithEvents ActionButton1 As ActionButton
    Friend WithEvents ActionButton2 As ActionButton
    Friend WithEvents ActionButton3 As ActionButton
    Friend WithEvents ActionButton4 As ActionButton
    Friend WithEvents OptionControl1 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionControl2 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionControl3 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionControl4 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionControl5 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionControl6 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionControl7 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionControl8 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionControl9 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionControl10 As System.Windows.Forms.RadioButton
    Friend WithEvents ModeSwitch As System.Windows.Forms.CheckBox
    Friend WithEvents SpeedSwitch As System.Windows.Forms.CheckBox
    Friend WithEvents LoopSwitch As System.Windows.Forms.CheckBox
    Friend WithEvents ListControl As System.Windows.Forms.ListBox
    Friend WithEvents NameInput As System.Windows.Forms.TextBox
    Friend WithEvents InputBox As System.Windows.Forms.TextBox
    Friend WithEvents EntryBox As System.Windows.Forms.TextBox
    Friend WithEvents ZoomBar As System.Windows.Forms.TrackBar
    Friend WithEvents MediaPlayer As AxWMPLib.AxWindowsMediaPlayer
    Friend PageButtons() As System.Windows.Forms.Button
    Friend PageLabels() As System.Windows.Forms.Label
    Friend Frames() As System.Windows.Forms.Panel
    Friend Viewers() As SlotViewer

    Friend Sub New()
        InitializeComponent()
        ShowMessagePanel()
        ViewHost.Controls.AddRange(New Control() {HeaderCanvas, BoardCanvas})
        HeaderCanvas.Controls.AddRange(New Control() {BackButton, NextButton, PlayButton, StopButton, MenuButton, HelpButton, ExitButton})
        BuildSplitter()
        NameControls()
        JoinHandlers()
    End Sub

    ''' <summary>
    ''' Each control is named after its field, as the designer names them; the usage log reads
    ''' the names (Button_GotFocus).
    ''' </summary>
    Private Sub NameControls()
        For Each field As Reflection.PropertyInfo In GetType(AudioPlayerForm).GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
            If GetType(Control).IsAssignableFrom(field.PropertyType) AndAlso field.GetIndexParameters().Length = 0 Then
                Dim ctl As Control = CType(field.GetValue(Me, Nothing), Control)
                If ctl IsNot Nothing AndAlso ctl.Name = "" Then ctl.Name = field.Name
            End If
        Next
    End Sub

    ''' <summary>
    ''' Joins the handlers that have no Handles clause to the players, timers and page controls
    ''' created above.
    ''' </summary>
    Private Sub JoinHandlers()
        Dim i As Integer
        For i = 1 To 4
            AddHandler Players(i).PlayStateChange, AddressOf Player_PlayStateChange
        Next
        AddHandler MediaPlayer.MediaError, AddressOf MediaPlayer_MediaError
        AddHandler ScrollTimer.Tick, AddressOf OnRefreshTick
        AddHandler PageTimer.Tick, AddressOf OnAutoSelect
        For i = 1 To PlayerGlobals.ItemLimit
            AddHandler PageBoxes(i).Click, AddressOf OnItemSelected
            AddHandler PageButtons(i).Click, AddressOf OnItemSelected
            AddHandler PageLabels(i).Click, AddressOf RequestFlip
            AddHandler PageBoxes(i).KeyPress, AddressOf HandleKeyPress
            AddHandler PageBoxes(i).KeyDown, AddressOf OnKeyDownCheck
        Next
    End Sub

    ''' <summary>
    ''' The timers and the tip go with the window, as the designer's components would.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            For Each t As System.Windows.Forms.Timer In New System.Windows.Forms.Timer() {PlayTimer, PaintTimer, PageTimer, ScrollTimer, HideTimer, AnimationTimer}
                If t IsNot Nothing Then t.Dispose()
            Next
            HoverTip.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Dim i As Integer
        PlayTimer = New System.Windows.Forms.Timer With {.Interval = 100}
        PaintTimer = New System.Windows.Forms.Timer With {.Interval = 100}
        PageTimer = New System.Windows.Forms.Timer With {.Interval = 100}
        ScrollTimer = New System.Windows.Forms.Timer With {.Interval = 100}
        HostPanel = New System.Windows.Forms.Panel
        BoardCanvas = New CanvasPanel(1, False, False)
        HeaderCanvas = New CanvasPanel(4, False, False)
        InfoBox = New System.Windows.Forms.RichTextBox
        InfoCell = New ListCell
        TrackList = New ListCell
        TitleStrip = New System.Windows.Forms.Panel
        SidePanel = New System.Windows.Forms.Panel
        SideScrollBar = New System.Windows.Forms.VScrollBar
        OverlayPanel = New System.Windows.Forms.Panel
        DetailPanel = New System.Windows.Forms.Panel
        PopupPanel = New System.Windows.Forms.Panel
        ToolPanel = New System.Windows.Forms.Panel
        ButtonPanel = New System.Windows.Forms.Panel
        MenuPanel = New System.Windows.Forms.Panel
        NamePanel = New System.Windows.Forms.Panel
        DisplayPanel = New System.Windows.Forms.Panel
        HeaderPanel = New System.Windows.Forms.Panel
        NavigationPanel = New System.Windows.Forms.Panel
        PagePanel = New System.Windows.Forms.Panel
        PaintPanel = New System.Windows.Forms.Panel
        SlidePanel = New System.Windows.Forms.Panel
        InternetPanel = New System.Windows.Forms.Panel
        MediaPanel = New System.Windows.Forms.Panel
        PageScrollBar = New System.Windows.Forms.VScrollBar
        ToolButtonLeft = New System.Windows.Forms.Button
        ToolButtonRight = New System.Windows.Forms.Button
        SingleButton = New System.Windows.Forms.Button
        PairButtonLeft = New System.Windows.Forms.Button
        PairButtonRight = New System.Windows.Forms.Button
        PrimaryButton = New System.Windows.Forms.Button
        SecondButton = New System.Windows.Forms.Button
        ExtraButton = New System.Windows.Forms.Button
        TrimButton = New System.Windows.Forms.Button
        FlipButton = New System.Windows.Forms.Button
        LayoutButton = New System.Windows.Forms.Button
        BackButton = New System.Windows.Forms.Button
        NextButton = New System.Windows.Forms.Button
        PlayButton = New System.Windows.Forms.Button
        StopButton = New System.Windows.Forms.Button
        MenuButton = New System.Windows.Forms.Button
        HelpButton = New System.Windows.Forms.Button
        ExitButton = New System.Windows.Forms.Button
        CloseControl = New System.Windows.Forms.Button
        MenuButton1 = New System.Windows.Forms.Button
        MenuButton2 = New System.Windows.Forms.Button
        ModeButton1 = New System.Windows.Forms.Button
        ModeButton2 = New System.Windows.Forms.Button
        ModeButton3 = New System.Windows.Forms.Button
        ActionButton1 = New ActionButton
        ActionButton2 = New ActionButton
        ActionButton3 = New ActionButton
        ActionButton4 = New ActionButton
        FocusButton1 = New ActionButton
        FocusButton2 = New ActionButton
        FocusButton3 = New ActionButton
        PageButton1 = New ActionButton
        PageButton2 = New ActionButton
        PageButton3 = New ActionButton
        PageButton4 = New ActionButton
        PageButton5 = New ActionButton
        PageButton6 = New ActionButton
        PageButton7 = New ActionButton
        PageButton8 = New ActionButton
        PageButton9 = New ActionButton
        OptionControl1 = New System.Windows.Forms.RadioButton
        OptionControl2 = New System.Windows.Forms.RadioButton
        OptionControl3 = New System.Windows.Forms.RadioButton
        OptionControl4 = New System.Windows.Forms.RadioButton
        OptionControl5 = New System.Windows.Forms.RadioButton
        OptionControl6 = New System.Windows.Forms.RadioButton
        OptionControl7 = New System.Windows.Forms.RadioButton
        OptionControl8 = New System.Windows.Forms.RadioButton
        OptionControl9 = New System.Windows.Forms.RadioButton
        OptionControl10 = New System.Windows.Forms.RadioButton
        ModeSwitch = New System.Windows.Forms.CheckBox
        SpeedSwitch = New System.Windows.Forms.CheckBox
        LoopSwitch = New System.Windows.Forms.CheckBox
        ListControl = New System.Windows.Forms.ListBox
        NameInput = New System.Windows.Forms.TextBox
        InputBox = New System.Windows.Forms.TextBox
        EntryBox = New System.Windows.Forms.TextBox
        ZoomBar = New System.Windows.Forms.TrackBar
        MediaPlayer = New AxWMPLib.AxWindowsMediaPlayer
        CreatePageControl(Slot1, "Slot1", 1, "", "")
        CreatePageControl(Slot2, "Slot2", 2, "", "")
        CreatePageControl(Slot3, "Slot3", 3, "", "")
        CreatePageControl(Slot4, "Slot4", 4, "", "")
        SuspendLayout()

        ToolPanel.Controls.AddRange(New Control() {ToolButtonLeft, ToolButtonRight})
        ButtonPanel.Controls.AddRange(New Control() {SingleButton, PairButtonLeft, PairButtonRight})
        MenuPanel.Controls.AddRange(New Control() {MenuButton1, MenuButton2})
        NamePanel.Controls.Add(NameInput)
        MediaPanel.Controls.Add(TrackList)

        ' The numbered controls are 1-based; element 0 stays empty.
        PageBoxes = New System.Windows.Forms.TextBox(PlayerGlobals.ItemLimit) {}
        PageLabels = New System.Windows.Forms.Label(PlayerGlobals.ItemLimit) {}
        PageButtons = New System.Windows.Forms.Button(PlayerGlobals.ItemLimit) {}
        For i = 1 To PlayerGlobals.ItemLimit
            PageBoxes(i) = New System.Windows.Forms.TextBox With {.Name = "PageBox" & i, .Visible = False}
            PageLabels(i) = New System.Windows.Forms.Label With {.Name = "PageLabel" & i}
            PageButtons(i) = New System.Windows.Forms.Button With {.Name = "PageButton" & i, .Visible = False}
            Controls.AddRange(New Control() {PageBoxes(i), PageLabels(i), PageButtons(i)})
        Next
        PageStates = New Integer(4) {}
        HasStartedPlaying = New Boolean(4) {}
        HasStoppedPlaying = New Boolean(4) {}
        ToolButtons = New System.Windows.Forms.Button() {Nothing, ExtraButton, FlipButton, LayoutButton, TrimButton}
        SlotItems = New ItemSlot() {Nothing, Slot1, Slot2, Slot3, Slot4}
        SlotPanels = New System.Windows.Forms.Panel(4) {}
        Players = New AxWMPLib.AxWindowsMediaPlayer(4) {}
        Frames = New System.Windows.Forms.Panel(4) {}
        Viewers = New SlotViewer(4) {}
        For i = 1 To 4
            SlotPanels(i) = New System.Windows.Forms.Panel With {.Name = "SlotPanel" & i}
            Players(i) = New AxWMPLib.AxWindowsMediaPlayer With {.Name = "Player" & i, .Visible = False}
            Frames(i) = New System.Windows.Forms.Panel With {.Name = "Frame" & i, .Visible = False}
            Viewers(i) = New SlotViewer With {.Name = "Viewer" & i, .Visible = False}
            SlotPanels(i).Controls.Add(SlotItems(i))
            Controls.AddRange(New Control() {SlotPanels(i), Players(i), Frames(i), Viewers(i)})
        Next

        Controls.AddRange(New Control() {HostPanel, BoardCanvas, HeaderCanvas, InfoBox, InfoCell, TitleStrip, SidePanel, SideScrollBar, OverlayPanel, DetailPanel, PopupPanel, ToolPanel, ButtonPanel, MenuPanel, NamePanel, DisplayPanel, HeaderPanel, NavigationPanel, PagePanel, PaintPanel, SlidePanel, InternetPanel, MediaPanel, PageScrollBar, PrimaryButton, SecondButton, ExtraButton, TrimButton, FlipButton, LayoutButton, BackButton, NextButton, PlayButton, StopButton, MenuButton, HelpButton, ExitButton, CloseControl, ModeButton1, ModeButton2, ModeButton3, ActionButton1, ActionButton2, ActionButton3, ActionButton4, FocusButton1, FocusButton2, FocusButton3, PageButton1, PageButton2, PageButton3, PageButton4, PageButton5, PageButton6, PageButton7, PageButton8, PageButton9})
        Controls.AddRange(New Control() {OptionControl1, OptionControl2, OptionControl3, OptionControl4, OptionControl5, OptionControl6, OptionControl7, OptionControl8, OptionControl9, OptionControl10, ModeSwitch, SpeedSwitch, LoopSwitch, ListControl, InputBox, EntryBox, ZoomBar, MediaPlayer})
        HostPanel.Location = New System.Drawing.Point(4, 4)
        HostPanel.Size = New System.Drawing.Size(640, 480)
        MediaPlayer.Visible = False
        ' PositionButtonPanel shows the step buttons' panel when the controls are on.
        ButtonPanel.Visible = False
        ClientSize = New System.Drawing.Size(648, 488)
        Name = "AudioPlayerForm"
        ResumeLayout(False)
    End Sub

End Class
