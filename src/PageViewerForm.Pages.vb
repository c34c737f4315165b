Partial Friend Class PageViewerForm

    ''' <summary>
    ''' Fills the target rectangles of the tour's pages (AnchorBounds, MarginBounds ... ZoomBounds)
    ''' from the main window's controls, in this form's client coordinates; ComputeHighlightBounds
    ''' then unites them page by page. The title label stands for the title, caption, header and
    ''' tool bar areas, the information bar for the status and button areas, the item list for the
    ''' list, grid, side bar and navigation areas, and the picture box for the canvas, view and
    ''' zoom areas.
    ''' </summary>
    Friend Sub PreparePages()
        Dim titleArea, infoArea, listArea, pictureArea As System.Drawing.Rectangle
        If HostWindow() Is FormRegistry.PlayerForm Then
            PreparePlayerPages()
            Exit Sub
        End If
        With MainHost.Main
            titleArea = GetLabelClientBounds(.TitleLabel)
            infoArea = GetPanelClientBounds(.InfoBar)
            listArea = GetPanelClientBounds(.ItemList)
            pictureArea = GetPanelClientBounds(.picVideo)
        End With
        TitleBounds = titleArea
        CaptionBounds = titleArea
        HeaderBounds = titleArea
        ToolbarBounds = titleArea
        ToolTipBounds = titleArea
        StatusBounds = infoArea
        ButtonBounds = infoArea
        PaintBounds = infoArea
        AnchorBounds = listArea
        MarginBounds = listArea
        GridBounds = listArea
        PageBoxBounds = listArea
        PageListBounds = listArea
        SidebarBounds = listArea
        ListBounds = listArea
        NavigationBounds = listArea
        CanvasBounds = pictureArea
        ViewportBounds = pictureArea
        ThumbnailBounds = pictureArea
        DetailBounds = pictureArea
        FormBounds = pictureArea
        ZoomBounds = pictureArea
    End Sub

    ''' <summary>
    ''' The targets on the player, each the control its field names: the title strip (title,
    ''' caption), the header with the player's buttons (header, tool bar, button tips), the board
    ''' (canvas, thumbnail), the view (viewport, form), the info box (status, detail), the progress
    ''' bar (page text B), the tool buttons (buttons), the back and forward buttons (anchor, margin,
    ''' navigation), the row of page boxes (grid, list, page texts R and S), the side panel and the
    ''' zoom bar. A control the layout hides gives way to the area named with it on its page.
    ''' </summary>
    Friend Sub PreparePlayerPages()
        With FormRegistry.PlayerForm
            HeaderBounds = GetPanelClientBounds(.HeaderCanvas)
            ToolbarBounds = HeaderBounds
            ToolTipBounds = HeaderBounds
            CanvasBounds = GetPanelClientBounds(.BoardCanvas)
            ThumbnailBounds = CanvasBounds
            ViewportBounds = GetPanelClientBounds(.ViewHost)
            FormBounds = ViewportBounds
            TitleBounds = ShownBounds(.TitleStrip, CanvasBounds)
            CaptionBounds = ShownBounds(.TitleStrip, HeaderBounds)
            StatusBounds = ShownBounds(.InfoBox, HeaderBounds)
            DetailBounds = StatusBounds
            PaintBounds = GetPanelClientBounds(.PaintPanel)
            ButtonBounds = System.Drawing.Rectangle.Union(GetButtonClientBounds(.ToolButtons(1)), GetButtonClientBounds(.ToolButtons(.ToolButtons.Length - 1)))
            AnchorBounds = GetButtonClientBounds(.PrimaryButton)
            MarginBounds = GetButtonClientBounds(.SecondButton)
            NavigationBounds = System.Drawing.Rectangle.Union(AnchorBounds, MarginBounds)
            GridBounds = System.Drawing.Rectangle.Union(ShownBounds(.PageBoxes(1), NavigationBounds), ShownBounds(.PageBoxes(System.Math.Max(1, GameBoard.PageCount)), NavigationBounds))
            ListBounds = GridBounds
            PageBoxBounds = GridBounds
            PageListBounds = GridBounds
            SidebarBounds = ShownBounds(.SidePanel, GridBounds)
            ZoomBounds = ShownBounds(.ZoomBar, ViewportBounds)
        End With
    End Sub

    Private Function ShownBounds(ByVal target As System.Windows.Forms.Control, ByVal hiddenBounds As System.Drawing.Rectangle) As System.Drawing.Rectangle
        If Not target.Visible Then Return hiddenBounds
        Return GetPanelClientBounds(target)
    End Function

    ''' <summary>
    ''' The window the tour explains: the player while its session shows it, else the main window.
    ''' </summary>
    Friend Shared Function HostWindow() As System.Windows.Forms.Form
        If FormRegistry.PlayerForm IsNot Nothing AndAlso FormRegistry.PlayerForm.Visible Then Return FormRegistry.PlayerForm
        Return MainHost.Main
    End Function

    ''' <summary>
    ''' The content area of that window: the player's view, or the main window's content panel.
    ''' </summary>
    Friend Function HostContent() As System.Windows.Forms.Control
        If HostWindow() Is FormRegistry.PlayerForm Then Return FormRegistry.PlayerForm.ViewHost
        Return MainHost.Main.ContentArea
    End Function

    ''' <summary>
    ''' The dimming window behind the tour (OverlayHost.ShadeForm): borderless and black over the
    ''' whole screen of the window it explains, at the intro page's opacity. ShowCurrentPage cuts the
    ''' explained area out of it.
    ''' </summary>
    Friend Sub OpenShade()
        Dim shade As New System.Windows.Forms.Form
        With shade
            .FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            .ShowInTaskbar = False
            .StartPosition = System.Windows.Forms.FormStartPosition.Manual
            .BackColor = System.Drawing.Color.Black
            .Bounds = System.Windows.Forms.Screen.FromControl(HostWindow()).Bounds
            .Opacity = 0.8
        End With
        OverlayHost.ShadeForm = shade
        shade.Show(HostWindow())
    End Sub

    Friend Sub CloseShade()
        If OverlayHost.ShadeForm IsNot Nothing Then
            OverlayHost.ShadeForm.Close()
            OverlayHost.ShadeForm = Nothing
        End If
    End Sub

End Class

''' <summary>
''' The help screen the page loop waits on: the page tour (ElapsedSeconds.PageViewer), shown
''' modeless over the window it explains; the loop pumps events while it is visible, and its Close
''' button ends it.
''' </summary>
Friend Module HelpScreen
    Friend Sub Open()
        If ElapsedSeconds.PageViewer Is Nothing OrElse ElapsedSeconds.PageViewer.IsDisposed Then
            ElapsedSeconds.PageViewer = New PageViewerForm()
        End If
        ElapsedSeconds.PageViewer.Show(PageViewerForm.HostWindow())
    End Sub

    Friend ReadOnly Property Visible() As Boolean
        Get
            Return ElapsedSeconds.PageViewer IsNot Nothing AndAlso ElapsedSeconds.PageViewer.Visible
        End Get
    End Property
End Module
