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
        PageTextB = infoArea
        AnchorBounds = listArea
        MarginBounds = listArea
        GridBounds = listArea
        PageTextR = listArea
        PageTextS = listArea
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
    ''' The dimming window behind the tour (OverlayHost.ShadeForm): borderless and black over the
    ''' whole screen of the main window, at the intro page's opacity. ShowCurrentPage cuts the
    ''' explained area out of it.
    ''' </summary>
    Friend Sub OpenShade()
        Dim shade As New System.Windows.Forms.Form
        With shade
            .FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            .ShowInTaskbar = False
            .StartPosition = System.Windows.Forms.FormStartPosition.Manual
            .BackColor = System.Drawing.Color.Black
            .Bounds = System.Windows.Forms.Screen.FromControl(MainHost.Main).Bounds
            .Opacity = 0.8
        End With
        OverlayHost.ShadeForm = shade
        shade.Show(MainHost.Main)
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
''' modeless over the main window; the loop pumps events while it is visible, and its Close
''' button ends it.
''' </summary>
Friend Module HelpScreen
    Friend Sub Open()
        If ElapsedSeconds.PageViewer Is Nothing OrElse ElapsedSeconds.PageViewer.IsDisposed Then
            ElapsedSeconds.PageViewer = New PageViewerForm()
        End If
        ElapsedSeconds.PageViewer.Show(MainHost.Main)
    End Sub

    Friend ReadOnly Property Visible() As Boolean
        Get
            Return ElapsedSeconds.PageViewer IsNot Nothing AndAlso ElapsedSeconds.PageViewer.Visible
        End Get
    End Property
End Module
