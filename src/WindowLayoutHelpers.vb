Option Strict Off
Option Explicit On
Module WindowLayoutHelpers
    ''' <summary>
    ''' maskIndex -1 reads an Int16 count, then that many masks into slots 1 to count. Any other
    ''' value reads one mask into that slot, with no count.
    ''' </summary>
    Friend Sub ReadMasks(ByVal reader As System.IO.BinaryReader, ByVal maskIndex As Integer)
        Dim lngUptoIndex As Integer
        Dim udtMask As PieceTypes.VertexMaskTyp
        Dim lngMaskType As Integer
        Dim I As Integer
        Dim lngStartIndex As Integer
        'történik Bin olvasás
        If maskIndex = -1 Then ScreenLayout.MaskCount = reader.ReadInt16()
        ' Counts outside 0..1000 raise error 4008 before anything is resized. A count of 0 reads
        ' no records.
        If maskIndex = -1 Then If ScreenLayout.MaskCount < 0 OrElse ScreenLayout.MaskCount > 1000 Then Err.Raise(4008)
        If maskIndex = -1 Then LayerSlicer.ResizeMasks(ScreenLayout.MaskCount)

        If maskIndex = -1 Then
            lngStartIndex = 1
            lngUptoIndex = ScreenLayout.MaskCount
        End If
        If maskIndex <> -1 Then
            lngStartIndex = maskIndex
            lngUptoIndex = maskIndex
        End If
        For I = lngStartIndex To lngUptoIndex
            ' udtMask is reused, so fields a mask type does not read are reset rather than kept
            ' from the previous record.
            udtMask.ImageIndex = 0
            udtMask.ForeColor = System.Drawing.Color.Black 'ForeColor
            udtMask.OverBackColor = System.Drawing.Color.Black 'OverBackColor
            udtMask.ValueA = 0
            udtMask.ValueB = 0
            ' Read order must match the writer: flags byte, vertex Int16, type byte, then by type
            ' 1 an image Int16 and fore color, 2 the over-back color, 3 one Single, 4 two Singles,
            ' other types nothing. A type 4 record takes 1+2+1+4+4 = 12 bytes.
            udtMask.Flags = reader.ReadByte
            udtMask.VertexIndex = reader.ReadInt16
            lngMaskType = reader.ReadByte
            udtMask.MaskType = lngMaskType
            If lngMaskType = 1 Then udtMask.ImageIndex = reader.ReadInt16 : Call ColorReader.ReadColor(reader, udtMask.ForeColor)
            If lngMaskType = 2 Then Call ColorReader.ReadColor(reader, udtMask.OverBackColor)
            If lngMaskType = 3 Then udtMask.ValueA = reader.ReadSingle
            If lngMaskType = 4 Then udtMask.ValueA = reader.ReadSingle : udtMask.ValueB = reader.ReadSingle
            FrameCounter.Masks(I) = udtMask
        Next I
    End Sub

    ''' <summary>
    ''' Closes the memory stream and binary writer of the editor
    ''' </summary>
    ''' <param name="memStream">memory stream to be closed</param>
    ''' <param name="writer">binary writer to be closed</param>
    Friend Sub CloseStreams(ByRef memStream As System.IO.MemoryStream, ByRef writer As System.IO.BinaryWriter)
        ' Errors are ignored so the stream is still closed if closing the writer fails.
        On Error Resume Next
        ' The writer closes first so its data is flushed before the stream closes. The caller's
        ' variables are cleared, so a second call does nothing.
        If writer Is Nothing = False Then writer.Close() : writer = Nothing
        If memStream Is Nothing = False Then memStream.Close() : memStream = Nothing
    End Sub

    Friend Sub LayoutPanels(ByVal mode As Integer)
        Dim HotSpotBounds As System.Drawing.Rectangle
        Dim PanelBounds As System.Drawing.Rectangle
        Dim hostWnd As System.Windows.Forms.Form

        ' Mode 4 turns alpha mode on; any other mode turns it off.
        If RegionPainter.IsEditing = True Then TitleColumns.Editor.SetMaskState(2) : TitleColumns.Editor.SetAlphaMode(mode = 4) : TitleColumns.Editor.ResetTools() : TitleColumns.Editor.RefreshMenus() : TitleColumns.Editor.RebuildGrid() : TitleColumns.Editor.ShowEditor()
        ' Only the animator path closes an open preview.
        If RegionPainter.IsEditing = False Then AnimatorHost.Animator.SetMaskState(2, 1) : SuspendFlags.Suspended = True : AnimatorHost.Animator.SetAlphaMode(mode = 4) : SuspendFlags.Suspended = False : AnimatorHost.Animator.ResetTools() : AnimatorHost.Animator.SelectTab(3) : AnimatorHost.Animator.ShowAnimator() : If Workspace.Preview IsNot Nothing AndAlso Workspace.Preview.IsOpen Then Workspace.Preview.ClosePreview()
        If DockSettings.Docked = False Then
            ' Undocked, zoom and rulers go back to 1.0.
            If RegionPainter.IsEditing = True Then ZoomTools.Zoomer.SetZoom(TitleColumns.Editor, 1.0F) : RefreshOverlay.Rulers.SetZoom(TitleColumns.Editor, 1.0F)
            If RegionPainter.IsEditing = False Then ZoomTools.Zoomer.SetZoom(AnimatorHost.Animator, 1.0F) : RefreshOverlay.Rulers.SetZoom(AnimatorHost.Animator, 1.0F)
        End If
        If DockSettings.Docked = True Then
            If RegionPainter.IsEditing = True Then hostWnd = TitleColumns.Editor : PanelBounds = TitleColumns.Editor.CanvasPanel.Bounds
            If RegionPainter.IsEditing = False Then hostWnd = AnimatorHost.Animator : PanelBounds = AnimatorHost.Animator.AnimationPanel.Bounds

            Dim frmOrg_Panel, frmNew_Panel, frmTool_Panel As System.Windows.Forms.Panel
            Dim PanelBnd, OverlayBnd As System.Drawing.Rectangle

            ' PanelBnd, HotSpotBounds and OverlayBnd come back from SplitBounds and size the three
            ' panels below; zoom fits PanelBnd.
            Call DockLayout.SplitBounds(hostWnd, PanelBounds, PanelBnd, HotSpotBounds, OverlayBnd)
            Call ZoomTools.Zoomer.FitTo(PanelBnd)
            Call DisplayConfig.Host.Reattach()
            frmOrg_Panel = DockPanels.MainPanel : frmOrg_Panel.Bounds = PanelBnd : frmOrg_Panel.Visible = True : frmOrg_Panel = Nothing
            frmNew_Panel = ScreenLayout.HotSpotPanel : frmNew_Panel.Bounds = HotSpotBounds : frmNew_Panel.Visible = True : frmNew_Panel = Nothing
            frmTool_Panel = EditorState.ToolPanel : frmTool_Panel.Bounds = OverlayBnd : frmTool_Panel.Visible = True : frmTool_Panel = Nothing
            hostWnd.Activate()

        End If
        ' Runs last for both docked and undocked layouts.
        Call EditModes.ApplyMode(mode)
    End Sub
End Module
