' Helpers of the player window: hit lookups, refresh, sizing, focus, logs and actions.

Friend Module LineBuffer
    Friend LastError As String = ""

    ''' <summary>
    ''' Records the error being handled; called from error handlers before Resume.
    ''' </summary>
    Friend Sub Report()
        LastError = Err.Number & " " & Err.Description
        Trace.WriteLine(LastError)
    End Sub

    ''' <summary>
    ''' The item index named by the last hit (kind, target); -1 when nothing was hit.
    ''' </summary>
    Friend Sub FindIndex(ByVal kind As Integer, ByVal target As Integer, ByRef index As Integer)
        index = If(kind = 0, -1, target)
    End Sub

    ''' <summary>
    ''' Set by the step buttons of the player's button panel (ShowStepButtons).
    ''' </summary>
    Friend StepPressed As Boolean

    ''' <summary>
    ''' Step mode: 2 (end the page) once a step button was clicked, else 0.
    ''' </summary>
    Friend Sub StepInput(ByRef result As Integer)
        Application.DoEvents()
        result = If(StepPressed, 2, 0)
        StepPressed = False
    End Sub

    Friend Sub OpenSuggestion()
    End Sub

    Friend Sub PrepareRegion(ByVal area As Region)
    End Sub
End Module

Friend Module RefreshView
    ''' <summary>
    ''' Brings the main window's menus, the tool bar and the player's view up to date.
    ''' </summary>
    Friend Sub Apply(ByVal menus As Boolean, ByVal toolbar As Boolean, ByVal view As Boolean)
        If menus Then MainHost.Main.UpdateMenus()
        If toolbar Then ToolbarState.Refresh()
        If view Then FormRegistry.PlayerForm.ViewHost.Invalidate()
    End Sub

    Friend Sub GetFramePoints(ByVal host As Control, ByRef first As Point, ByRef second As Point, ByRef corner As Point)
        first = host.Location
        second = New Point(host.Right, host.Top)
        corner = New Point(host.Right, host.Bottom)
    End Sub

    Friend Sub GetZoneRegion(ByVal zone As Integer, ByVal item As Integer, ByRef clipRegion As Region)
        clipRegion = New Region()
        clipRegion.MakeEmpty()
    End Sub

    Friend Sub Advance(ByVal steps As Integer, ByVal stepSize As Integer, ByVal scale As Single, ByRef advanced As Integer)
        advanced = CInt(steps * stepSize * scale)
    End Sub

    Friend Sub MeasureItem(ByVal index As Integer, ByVal spacing As Integer, ByVal scale As Single, ByRef offset As Integer)
        offset = 0
    End Sub
End Module

Friend Module RefreshOverlay
    Friend Instance As OverlayForm
    ''' <summary>
    ''' The layer/scale slider being edited (types 24 to 26).
    ''' </summary>
    Friend Current As New SliderTarget
    Friend Page As PageView
    Friend Rulers As New RulerSet
    Friend Preview As Size
    Friend TextColor As Color
    Friend DefaultText As String = ""
    Friend BottomOffset As Single
    Friend HeaderBlocks(50) As Integer
    Friend Marks() As Integer
    Friend CurrentImage As Image
    Friend Reviews() As Integer
    Friend Ticks As Single
    Friend ResetTicks As Integer
    Friend EventCount As Integer
    Friend Progress As Single
    Friend Opacity As Single
    Friend Level As Single
End Module

Friend Class RulerSet
    Friend Zoom As Single = 1.0F

    Friend Sub SetZoom(ByVal target As Control, ByVal zoom As Single)
        Me.Zoom = zoom
        target.Invalidate()
    End Sub
End Class

''' <summary>
''' The player's skin painting is the skin images' (SkinManager.Current).
''' </summary>
Friend Class SkinPainter
    Friend Sub PaintControl(ByVal target As Control, ByVal mode As Integer, ByVal pressed As Boolean, ByVal imageSet As Integer, ByVal imageIndex As Integer)
        SkinManager.Current.ApplyImage(target, mode, pressed, imageSet, imageIndex)
    End Sub
End Class

''' <summary>
''' A pointer drag in progress; StartX is -10000 when none is.
''' </summary>
Friend Class PointerDrag
    Friend StartX As Integer = -10000
    Friend StartY As Integer
    Friend LastX As Integer
    Friend LastY As Integer

    Friend Sub Update(ByVal mode As Integer, ByVal x As Integer, ByVal y As Integer)
        LastX = x
        LastY = y
    End Sub
End Class

Friend Module DragTracker
    Friend Current As New PointerDrag
End Module

Friend Module DragSession
    Friend Active As PointerDrag
End Module

Friend Module SessionState
    Friend IsReset As Boolean
End Module

''' <summary>
''' Plays the commands of the learn and acquire modes; created by the player window's set-up.
''' </summary>
Friend Class CommandPlayer
    ''' <summary>
    ''' Skips the command playing: the page loop ends the page, stops its media and goes on.
    ''' </summary>
    Friend Sub Skip()
        PageControl.EndRequested = True
    End Sub
End Class

Friend Module PlayerHost
    Friend Current As CommandPlayer
End Module

Friend Class BoardOverlay
    ''' <summary>
    ''' The overlay window over the board is hidden and cleared to transparent, and its hide
    ''' timer stopped.
    ''' </summary>
    Friend Sub Reset()
        FormRegistry.PlayerForm.StopScrollTimer()
        If RefreshOverlay.Instance Is Nothing Then Exit Sub
        RefreshOverlay.Instance.Visible = False
        RefreshOverlay.Instance.PrepareFade()
    End Sub
End Class

Friend Module Overlays
    Friend Current As New BoardOverlay
End Module

Friend Class LayerMapper
    ''' <summary>
    ''' The colours (and images) come in groups of five, one entry a layer: the offset of the
    ''' current layer's entry in its group; 0 without a layer.
    ''' </summary>
    Friend Function GetOffset() As Integer
        If GameBoard.CurrentLayer < 1 Then Return 0
        Return (GameBoard.CurrentLayer - 1) Mod 5
    End Function
End Class

Friend Module LayerMap
    Friend Instance As New LayerMapper
End Module

Friend Module PopupHost
    Friend ItemTip As New ItemTipForm
End Module

''' <summary>
''' The remote end of the pointer link (RemoteLink.Client). Commands wait in Sent until the link
''' takes them; CursorShown is the last cursor state sent.
''' </summary>
Friend Class RemoteClient
    Friend Structure Command
        Friend Code As Integer
        Friend Texts() As String
        Friend Channel As RemoteCommands.Channel
        Friend Mode As Integer
        Friend X As Integer
        Friend Y As Integer
    End Structure

    Friend Sent As New Queue(Of Command)
    Friend CursorShown As Boolean

    Friend Sub SendCommand(ByVal command As Integer, ByVal text1 As String, ByVal text2 As String, ByVal text3 As String, ByVal text4 As String, ByVal channel As RemoteCommands.Channel, ByVal mode As Integer, ByVal x As Integer, ByVal y As Integer)
        Sent.Enqueue(New Command With {.Code = command, .Texts = New String() {text1, text2, text3, text4}, .Channel = channel, .Mode = mode, .X = x, .Y = y})
    End Sub

    Friend Sub NotifyCursor(ByVal visible As Boolean)
        CursorShown = visible
    End Sub
End Class

Friend Module RemoteLink
    Friend Client As RemoteClient
End Module

Friend Module RemoteCommands
    Friend Enum Channel
        Primary = 1
    End Enum
End Module

Friend Module PlayerStatus
    Friend Sub GetState(ByRef state As WMPLib.WMPPlayState)
        state = FormRegistry.PlayerForm.MediaPlayer.playState
    End Sub
End Module

''' <summary>
''' Sound handles of the five channels; Integer.MinValue means none.
''' </summary>
Friend Module ChannelTable
    Friend ChannelIds() As Integer = {Integer.MinValue, Integer.MinValue, Integer.MinValue, Integer.MinValue, Integer.MinValue, Integer.MinValue}
End Module

Friend Module ChannelStatus
    ''' <summary>
    ''' The MCI mode of a sound handle; 526 while it plays.
    ''' </summary>
    Friend Sub GetStatus(ByVal handle As Integer, ByRef status As Integer)
        status = 0
        If Not AudioLoader.IsValid(handle) Then Return
        ' MCI_STATUS (&H814) with MCI_WAIT Or MCI_STATUS_ITEM (&H102), item MCI_STATUS_MODE (4).
        MciData.StatusParams.Item = 4
        If MciStatusGlobals.mciSendCommandStatus(handle, &H814, &H102, MciData.StatusParams) = 0 Then
            status = MciData.StatusParams.ReturnValue
        End If
    End Sub

    ''' <summary>
    ''' The play position of a sound handle in milliseconds (MCI_STATUS_POSITION); 0 when none.
    ''' </summary>
    Friend Sub GetPosition(ByVal handle As Integer, ByRef position As Integer)
        position = 0
        If Not AudioLoader.IsValid(handle) Then Return
        MciData.StatusParams.Item = 2
        If MciStatusGlobals.mciSendCommandStatus(handle, &H814, &H102, MciData.StatusParams) = 0 Then
            position = MciData.StatusParams.ReturnValue
        End If
    End Sub
End Module

Friend Module SoundModule
    Friend Sub Play(ByVal fileName As String)
        If fileName.Length = 0 OrElse Not IO.File.Exists(fileName) Then Return
        Using sound As New System.Media.SoundPlayer(fileName)
            sound.Play()
        End Using
    End Sub
End Module

Friend Module TempFiles
    Friend CurrentPath As String = ""
    Friend MusicFile As String = ""
    Friend Paths(5) As String
End Module

Friend Module SoundAssets
    Friend FileName As String = ""
    Friend FileNames() As String
    Friend Library As String = ""
    Friend MessageText As String = ""
    Friend CurrentClip As System.Media.SoundPlayer
    Friend DecodedStream As IO.MemoryStream
    Friend Origin As Point
    Friend SavedLocation As Point
End Module

Friend Module Unused
    Friend LanguageWindow As LanguageChooserForm
    ''' <summary>
    ''' Handle of the sound the player plays for the page (MediaStarter.BeginPage,
    ''' AudioPlayerForm.PlaySound); Integer.MinValue means none.
    ''' </summary>
    Friend Handle As Integer = Integer.MinValue
    Friend Offset As Integer
    Friend TotalAdvance As Integer
End Module

Friend Module IdentityHelper
    Friend Function GetName() As String
        Return ""
    End Function
End Module

Friend Module TimeMath
    Friend Sub ComputeOffset(ByVal stepSize As Double, ByVal steps As Integer, ByRef offset As Double)
        offset = stepSize * steps
    End Sub
End Module

Friend Module FormHelpers
    Friend Sub GetPreferredSize(ByVal bounds As Rectangle, ByRef width As Integer, ByRef height As Integer)
        width = bounds.Width
        height = bounds.Height
    End Sub

    Friend Sub NotifyReady(ByVal percent As Integer)
    End Sub
End Module

Friend Module SizeHelper
    Friend Sub MakeSize(ByVal width As Integer, ByVal height As Integer, ByRef result As Size)
        result = New Size(width, height)
    End Sub
End Module

Friend Module CenterHelper
    ''' <summary>
    ''' The location that centres inner within outer.
    ''' </summary>
    Friend Sub GetOffset(ByVal outer As Size, ByVal inner As Size, ByRef offset As Point)
        offset = New Point((outer.Width - inner.Width) \ 2, (outer.Height - inner.Height) \ 2)
    End Sub
End Module

Friend Module MinSizeHelper
    ''' <summary>
    ''' The smallest window that still holds the player's view (ViewHost, as PlaceView sizes it).
    ''' </summary>
    Friend Sub GetMinimum(ByVal target As Form, ByRef minimum As Size)
        minimum = FormRegistry.PlayerForm.ViewHost.Size + (target.Size - target.ClientSize)
    End Sub
End Module

Friend Module ResizeHelper
    ''' <summary>
    ''' After the player window was resized: its inner layout and the button panel follow the new
    ''' size.
    ''' </summary>
    Friend Sub Prepare()
        FormRegistry.PlayerForm.ArrangeLayout(False)
        FormRegistry.PlayerForm.PositionButtonPanel()
    End Sub
End Module

Friend Module WindowStateStore
    Friend State As FormWindowState

    Friend Sub Save(ByVal state As FormWindowState)
        WindowStateStore.State = state
    End Sub
End Module

Friend Module ScrollHelper
    ''' <summary>
    ''' The bar's value is kept in LayerTable.ScrollValue as the user scrolls.
    ''' </summary>
    Friend Sub Attach(ByVal bar As ScrollBar)
        AddHandler bar.ValueChanged, Sub(sender As Object, e As EventArgs) LayerTable.ScrollValue = CType(sender, ScrollBar).Value
    End Sub
End Module

Friend Module FocusHelper
    ''' <summary>
    ''' target becomes the player's focus host: the control whose mark is drawn again when an
    ''' option control loses the focus (OnOptionLostFocus).
    ''' </summary>
    Friend Sub Prepare(ByVal target As Control)
        FormRegistry.PlayerForm.FocusHost = target
    End Sub
End Module

Friend Module FocusTracker
    ''' <summary>
    ''' The focus mark around the player's focused control is drawn again.
    ''' </summary>
    Friend Sub Refresh()
        With FormRegistry.PlayerForm
            FocusAnimator.Animate(1, .FocusedControl, .HoveredControl, .FocusedControl)
        End With
    End Sub
End Module

Friend Module UsageLog
    Friend Sub Write(ByVal text As String)
        Trace.WriteLine(text)
    End Sub
End Module

''' <summary>
''' The links visited in this session.
''' </summary>
Friend Module VisitLog
    Friend Links As New List(Of Integer)

    Friend Sub Mark(ByVal link As Integer, ByVal visited As Boolean)
        Links.Remove(link)
        If visited Then Links.Add(link)
    End Sub
End Module

''' <summary>
''' The entries that carry a mark.
''' </summary>
Friend Module EntryMarker
    Friend Marked As New List(Of Integer)

    Friend Sub Update(ByVal entry As Integer, ByVal marked As Boolean)
        EntryMarker.Marked.Remove(entry)
        If marked Then EntryMarker.Marked.Add(entry)
    End Sub
End Module

''' <summary>
''' The cells placed on, in order, with the pointer position of each.
''' </summary>
Friend Module MarkerLog
    Friend Entries As New List(Of Point())

    Friend Sub Add(ByVal x As Integer, ByVal y As Integer, ByVal index As Integer)
        Entries.Add(New Point() {New Point(x, y), New Point(index, 0)})
    End Sub
End Module

''' <summary>
''' Changes of the slots, in order: (kind, slot index).
''' </summary>
Friend Module SlotHistory
    Friend Entries As New List(Of Point)

    Friend Sub Record(ByVal kind As Integer, ByVal index As Integer)
        Entries.Add(New Point(kind, index))
    End Sub
End Module

''' <summary>
''' The player's board canvas shows the board the painters drew into GameBoard.BackBuffer, or
''' the still picture shown in its place (VideoControl.ShowPicture) while there is one.
''' </summary>
Friend Module BoardRenderer
    Friend Sub Paint(ByVal e As PaintEventArgs)
        If GameBoard.BackBuffer IsNot Nothing AndAlso FormRegistry.PlayerForm.BoardCanvas.BackgroundImage Is Nothing Then e.Graphics.DrawImageUnscaled(GameBoard.BackBuffer, 0, 0)
    End Sub

    ''' <summary>
    ''' Paints the board again and shows it.
    ''' </summary>
    Friend Sub Redraw()
        BoardPainter.Repaint()
    End Sub
End Module

''' <summary>
''' View mode 3 shows the pages as the player's page boxes.
''' </summary>
Friend Module GridRenderer
    ''' <summary>
    ''' The page boxes are coloured again, the selected page highlighted.
    ''' </summary>
    Friend Sub Refresh()
        FormRegistry.PlayerForm.HighlightPageBoxes(2)
    End Sub
End Module

Friend Module OverlayRenderer
    Friend Sub Render(ByVal surface As PictureBox)
        surface.Invalidate()
    End Sub
End Module

Friend Module ToolbarPainter
    Friend Sub Draw(ByVal toolbar As Integer, ByVal first As Integer, ByVal last As Integer)
    End Sub
End Module

''' <summary>
''' The back button: the page before the active one; nothing on the first.
''' </summary>
Friend Module BackAction
    Friend Sub Execute()
        If GameBoard.ActivePage > 1 Then PageNavigator.OpenPage(GameBoard.ActivePage - 1, True)
    End Sub
End Module

''' <summary>
''' The forward button: the next page.
''' </summary>
Friend Module ForwardAction
    Friend Sub Execute()
        PageNavigator.MoveNext()
    End Sub
End Module

Friend Module ExtraActions
    ''' <summary>
    ''' The extra button shows the extra tool bar window (DisplayConfig.ExtraBar, whose texts the
    ''' fourth language step gives) under the button, above the player.
    ''' </summary>
    Friend Sub Run()
        Dim button As Control = FormRegistry.PlayerForm.ExtraButton
        With DisplayConfig.ExtraBar
            .Owner = FormRegistry.PlayerForm
            .StartPosition = FormStartPosition.Manual
            .Location = button.PointToScreen(New Point(0, button.Height))
            .Show()
            .BringToFront()
        End With
    End Sub
End Module

''' <summary>
''' The layout button: the next of the three layout modes, applied to the player window.
''' </summary>
Friend Module LayoutModule
    Friend Sub ApplyLayout()
        ViewSettings.LayoutMode = ViewSettings.LayoutMode Mod 3 + 1
        ' The window is sized for the new layout before it is arranged, as SetUpWindow does.
        FormRegistry.PlayerForm.ResizeForLayout()
        FormRegistry.PlayerForm.ArrangeLayout(False)
    End Sub
End Module

Friend Module SelectionModule
    ''' <summary>
    ''' index becomes the selected page and the page boxes show it (HighlightPageBoxes mode 1 by
    ''' focus, 2 by the selected page).
    ''' </summary>
    Friend Sub SetSelection(ByVal mode As Integer, ByVal index As Integer)
        GameBoard.SelectedPage = index
        FormRegistry.PlayerForm.HighlightPageBoxes(mode)
    End Sub
End Module

Friend Module EditorModule
    Friend Sub BeginEdit(ByVal mode As Integer, ByVal first As Integer, ByVal last As Integer)
    End Sub
End Module

Friend Module CellEditor
    Friend Sub Begin(ByVal cell As Integer, ByVal hitState As Integer)
    End Sub
End Module

Friend Module CellMenu
    ''' <summary>
    ''' The player's popup panel comes up with its bottom centre at (x, y) of the page box; the
    ''' board takes no press while it is shown (HidePopup closes it).
    ''' </summary>
    Friend Sub ShowAt(ByVal mode As Integer, ByVal cell As Integer, ByVal x As Integer, ByVal y As Integer)
        Dim player As AudioPlayerForm = FormRegistry.PlayerForm
        Dim anchor As Point = player.PointToClient(player.PageBoxes(cell).Parent.PointToScreen(New Point(x, y)))
        With player.PopupPanel
            .Location = New Point(anchor.X - .Width \ 2, anchor.Y - .Height)
            .Visible = True
            .BringToFront()
        End With
    End Sub
End Module

Friend Module PlaylistView
    Friend Sub Open()
    End Sub
End Module

''' <summary>
''' The up key on the main menu: the focus goes to the menu button above.
''' </summary>
Friend Module ListNavigator
    Friend Sub MoveUp()
        With FormRegistry.PlayerForm
            If .FocusedControl Is .MenuButton2 Then
                .MenuButton1.Select()
                .MarkFocused(.MenuButton1)
            End If
        End With
    End Sub
End Module

''' <summary>
''' The up key on the mode menu (level 3): the focus goes to the mode button above.
''' </summary>
Friend Module GridNavigator
    Friend Sub MoveUp()
        With FormRegistry.PlayerForm
            Dim buttons() As Control = {.ModeButton1, .ModeButton2, .ModeButton3}
            Dim index As Integer = Array.IndexOf(buttons, .FocusedControl)
            If index < 1 Then Exit Sub
            buttons(index - 1).Select()
            .MarkFocused(buttons(index - 1))
        End With
    End Sub
End Module

Friend Module PlaybackController
    ''' <summary>
    ''' Auto-advance after a page is opened: playback runs on from that page (the session's tag
    ''' screen plays it).
    ''' </summary>
    Friend Sub Advance()
        PlaybackState.IsRunning = True
        ToolbarState.SetState(2)
    End Sub
End Module

''' <summary>
''' The orderly end: the player window stops its refresh timer and hides, and the main window
''' closes, which ends the program's message loop; its close (StartUp.EndProgram) closes the
''' player and the palettes it owns. During a player session the main window waits:
''' the page loop ends the lesson on RegionHolder.ClosingRequested and the session's end comes back
''' here. Running keeps a second request (the player's Closing) from starting it again.
''' </summary>
Friend Module AppShutdown
    Friend Running As Boolean

    Friend Sub Begin()
        If Running Then Exit Sub
        If FormRegistry.PlayerForm IsNot Nothing Then FormRegistry.PlayerForm.ScrollTimer.Stop() : FormRegistry.PlayerForm.Hide()
        RegionHolder.ClosingRequested = True
        If Not ViewMode.MainWindowActive Then Exit Sub
        Running = True
        If MainHost.Main IsNot Nothing Then MainHost.Main.Close()
    End Sub
End Module

Friend Module StartupTasks
    Friend Sub Run()
    End Sub
End Module

Friend Module AudioSettings
    Friend Sub Load()
    End Sub
End Module
