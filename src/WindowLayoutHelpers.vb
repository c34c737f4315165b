' Loads vertex mask records from a binary reader into FrameCounter.Masks, closes an editor's
' writer and memory stream, and lays out the editing or animation window. ReadMasks either reads a
' counted table of masks or refills a single slot. LayoutPanels picks the editor or the animator
' from RegionPainter.IsEditing. When undocked it resets zoom to 1.0. When docked it splits the
' host area into three dock panels. Both paths end in EditModes.ApplyMode.
Option Strict Off
Option Explicit On
Module WindowLayoutHelpers
    ''' <summary>
    ''' A maskIndex of -1 reads an Int16 count and then masks 1 through that count. Any other value
    ''' reads one record with no count into that slot, so maskIndex 5 fills only Masks(5).
    ''' </summary>
    Friend Sub ReadMasks(ByVal reader As System.IO.BinaryReader, ByVal maskIndex As Integer)
        Dim lastMask As Integer
        Dim mask As PieceTypes.VertexMaskTyp
        Dim maskType As Integer
        Dim i As Integer
        Dim firstMask As Integer
        'történik Bin olvasás
        If maskIndex = -1 Then ScreenLayout.MaskCount = reader.ReadInt16()
        ' Error 4008 is raised for a count outside 0 to 1000 before ResizeMasks runs. A count of 0
        ' passes, and the loop from 1 to 0 then reads nothing.
        If maskIndex = -1 Then If ScreenLayout.MaskCount < 0 OrElse ScreenLayout.MaskCount > 1000 Then Err.Raise(4008)
        If maskIndex = -1 Then LayerSlicer.ResizeMasks(ScreenLayout.MaskCount)

        If maskIndex = -1 Then
            firstMask = 1
            lastMask = ScreenLayout.MaskCount
        End If
        If maskIndex <> -1 Then
            firstMask = maskIndex
            lastMask = maskIndex
        End If
        For i = firstMask To lastMask
            ' mask is reused, so fields a mask type does not read are reset rather than kept
            ' from the previous record.
            mask.ImageIndex = 0
            mask.ForeColor = System.Drawing.Color.Black 'ForeColor
            mask.OverBackColor = System.Drawing.Color.Black 'OverBackColor
            mask.ValueA = 0
            mask.ValueB = 0
            ' The reads must keep this order: a Flags byte, an Int16 vertex, and a type byte. Then
            ' comes a payload: type 1 has an Int16 image plus a color, type 2 a color, type 3 one
            ' Single, and type 4 two Singles. Any other type has no payload.
            mask.Flags = reader.ReadByte
            mask.VertexIndex = reader.ReadInt16
            maskType = reader.ReadByte
            mask.MaskType = maskType
            If maskType = 1 Then mask.ImageIndex = reader.ReadInt16 : Call ColorReader.ReadColor(reader, mask.ForeColor)
            If maskType = 2 Then Call ColorReader.ReadColor(reader, mask.OverBackColor)
            If maskType = 3 Then mask.ValueA = reader.ReadSingle
            If maskType = 4 Then mask.ValueA = reader.ReadSingle : mask.ValueB = reader.ReadSingle
            FrameCounter.Masks(i) = mask
        Next i
    End Sub

    ''' <summary>
    ''' Closes the memory stream and binary writer of the editor
    ''' </summary>
    ''' <param name="memStream">memory stream to be closed</param>
    ''' <param name="writer">binary writer to be closed</param>
    Friend Sub CloseStreams(ByRef memStream As System.IO.MemoryStream, ByRef writer As System.IO.BinaryWriter)
        ' A failing Close does not stop the rest of the sub. The writer is closed before the
        ' stream, and the ByRef parameters leave the caller's variables as Nothing.
        On Error Resume Next
        If writer Is Nothing = False Then writer.Close() : writer = Nothing
        If memStream Is Nothing = False Then memStream.Close() : memStream = Nothing
    End Sub

    Friend Sub LayoutPanels(ByVal mode As Integer)
        Dim hotSpotBounds As System.Drawing.Rectangle
        Dim hostArea As System.Drawing.Rectangle
        Dim editorHost As System.Windows.Forms.Form

        If RegionPainter.IsEditing = True Then TitleColumns.Editor.SetMaskState(2) : TitleColumns.Editor.SetAlphaMode(mode = 4) : TitleColumns.Editor.ResetTools() : TitleColumns.Editor.RefreshMenus() : TitleColumns.Editor.RebuildGrid() : TitleColumns.Editor.ShowEditor()
        ' Suspended is True only around SetAlphaMode. Alpha mode is on exactly when mode is 4, and
        ' an open preview is closed.
        If RegionPainter.IsEditing = False Then AnimatorHost.Animator.SetMaskState(2, 1) : SuspendFlags.Suspended = True : AnimatorHost.Animator.SetAlphaMode(mode = 4) : SuspendFlags.Suspended = False : AnimatorHost.Animator.ResetTools() : AnimatorHost.Animator.SelectTab(3) : AnimatorHost.Animator.ShowAnimator() : If Workspace.Preview IsNot Nothing AndAlso Workspace.Preview.IsOpen Then Workspace.Preview.ClosePreview()
        If DockSettings.Docked = False Then
            ' Undocked, the zoomer and the rulers are both set to 1.0 on whichever form is active.
            If RegionPainter.IsEditing = True Then ZoomTools.Zoomer.SetZoom(TitleColumns.Editor, 1.0F) : RefreshOverlay.Rulers.SetZoom(TitleColumns.Editor, 1.0F)
            If RegionPainter.IsEditing = False Then ZoomTools.Zoomer.SetZoom(AnimatorHost.Animator, 1.0F) : RefreshOverlay.Rulers.SetZoom(AnimatorHost.Animator, 1.0F)
        End If
        If DockSettings.Docked = True Then
            If RegionPainter.IsEditing = True Then editorHost = TitleColumns.Editor : hostArea = TitleColumns.Editor.CanvasPanel.Bounds
            If RegionPainter.IsEditing = False Then editorHost = AnimatorHost.Animator : hostArea = AnimatorHost.Animator.AnimationPanel.Bounds

            Dim mainDockPanel, hotSpotDockPanel, toolDockPanel As System.Windows.Forms.Panel
            Dim mainPanelBounds, overlayBounds As System.Drawing.Rectangle

            ' mainPanelBounds, hotSpotBounds and overlayBounds come back from SplitBounds and size
            ' the three panels below; zoom fits mainPanelBounds.
            Call DockLayout.SplitBounds(editorHost, hostArea, mainPanelBounds, hotSpotBounds, overlayBounds)
            ' Zoom is fitted to the main panel's share of the host area, not to the whole area.
            Call ZoomTools.Zoomer.FitTo(mainPanelBounds)
            Call DisplayConfig.Host.Reattach()
            ' Each panel takes its bounds from SplitBounds and is made visible, and only then is
            ' the host activated.
            mainDockPanel = DockPanels.MainPanel : mainDockPanel.Bounds = mainPanelBounds : mainDockPanel.Visible = True : mainDockPanel = Nothing
            hotSpotDockPanel = ScreenLayout.HotSpotPanel : hotSpotDockPanel.Bounds = hotSpotBounds : hotSpotDockPanel.Visible = True : hotSpotDockPanel = Nothing
            toolDockPanel = EditorState.ToolPanel : toolDockPanel.Bounds = overlayBounds : toolDockPanel.Visible = True : toolDockPanel = Nothing
            editorHost.Activate()

        End If
        ' ApplyMode runs last whether or not the window is docked.
        Call EditModes.ApplyMode(mode)
    End Sub
End Module
