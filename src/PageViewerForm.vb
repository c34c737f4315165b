''' <summary>
''' A guided tour drawn as an overlay on a host window: each page, from 0 to HighlightRects.Length -
''' 1, frames one target rectangle, shows that page's RTF text in ContentBox beside it, and keeps
''' the navigation panel in view. Load disables the form, localizes it and runs PrepareTour, which
''' opens the shade, sizes the panel, shows page 0 and re-enables the form through the first
''' activation. Each page change goes through ShowCurrentPage, which rebuilds HighlightRects, places
''' the panel and text box, and reshapes this form's Region and OverlayHost.ShadeForm's Region
''' around the target. DrawHighlight paints the frame, and closing the form also closes the shade.
''' </summary>
Friend Class PageViewerForm

    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Friend Fields "

    ''' <summary>
    ''' The Bounds fields are areas in this form's client coordinates. ComputeHighlightBounds copies
    ''' or merges them into the per-page targets held in HighlightRects.
    ''' </summary>
    Friend FormBounds As System.Drawing.Rectangle
    ''' <summary>
    ''' ShowCurrentPage assigns the page strings to ContentBox.Rtf, so any string a page shows must
    ''' hold RTF markup.
    ''' </summary>
    Friend PageTextA As String
    Friend ExtraText1 As String = "cb19cd"
    Friend HighlightBounds As System.Drawing.Rectangle
    Friend PageTextC As String
    ''' <summary>
    ''' Indexed by CurrentPage and rebuilt on every ShowCurrentPage. Slot 0 is the navigation panel,
    ''' and Length - 1 is the last page number.
    ''' </summary>
    Friend HighlightRects() As System.Drawing.Rectangle
    Friend PageTextD As String = "c6345831b1db4"
    Friend ContentBounds As System.Drawing.Rectangle
    Friend LastHighlightBounds As System.Drawing.Rectangle
    Friend NavigationBounds As System.Drawing.Rectangle
    Friend PageTextE As String = "9d1692b57a4"
    Friend PreviousBounds As System.Drawing.Rectangle
    Friend PaintBounds As System.Drawing.Rectangle
    ''' <summary>
    ''' Stays 0 until HandleActivated's first run after loading, which sets it to 1 so that setup
    ''' happens once.
    ''' </summary>
    Friend CurrentIndex As Integer = 0
    Friend PageTextF As String = "dc07b2865b95a1"
    Friend ButtonBounds As System.Drawing.Rectangle
    Friend IsLoaded As Boolean = False
    Friend PanelBounds As System.Drawing.Rectangle
    Friend Page2AltText As String
    Friend TitleBounds As System.Drawing.Rectangle
    Friend SubtitleBounds As System.Drawing.Rectangle
    Friend MarginBounds As System.Drawing.Rectangle
    Friend PageTextG As String = "5efc9d7f55e5"
    Friend PageTextH As String = "7ac08"
    Friend FooterBounds As System.Drawing.Rectangle
    Friend HeaderBounds As System.Drawing.Rectangle
    Friend PageTextI As String
    Friend StatusBounds As System.Drawing.Rectangle
    ''' <summary>
    ''' The tour page. It selects the text, the highlight rectangle, the text box placement and the
    ''' colors, and the navigation buttons keep it between 0 and HighlightRects.Length - 1.
    ''' </summary>
    Friend CurrentPage As Integer
    Friend PageTextJ As String
    Friend PageTextK As String
    Friend ToolbarBounds As System.Drawing.Rectangle
    Friend SidebarBounds As System.Drawing.Rectangle
    Friend PageTextL As String = "7b4f6ea2e0"
    Friend PageTextM As String = "c3c0ab11d"
    Friend PageTextN As String
    Friend DetailBounds As System.Drawing.Rectangle
    Friend ThumbnailBounds As System.Drawing.Rectangle
    Friend OptionsBounds As System.Drawing.Rectangle
    Friend GridBounds As System.Drawing.Rectangle
    Friend ExtraText2 As String = "9a25"
    Friend ListBounds As System.Drawing.Rectangle
    ''' <summary>
    ''' Matches the 4-pixel frame width that ShowCurrentPage, DrawHighlight and PositionContentBox
    ''' write as literals.
    ''' </summary>
    Friend Const HighlightMargin As Integer = 4
    Friend Page5AltText As String
    Friend ExtraText3 As String = "a560"
    Friend ImageBounds As System.Drawing.Rectangle
    Friend PageTextU As String
    Friend ExtraText4 As String = "2a8890950"
    Friend ScrollBounds As System.Drawing.Rectangle
    Friend CanvasBounds As System.Drawing.Rectangle
    Friend ExtraText5 As String = "cba9608"
    Friend LegendBounds As System.Drawing.Rectangle
    Friend ExtraText6 As String = "2fca47f"
    Friend Page5Text As String
    Friend ExtraText7 As String = "c5f75df5e7"
    Friend ExtraText8 As String = "ce056"
    Friend Page1Text As String
    Friend ExtraText9 As String = "6f0047fa1f"
    Friend TargetBounds As System.Drawing.Rectangle
    Friend ExtraText10 As String = "7445ccdcd2e22"
    Friend ExtraText11 As String = "90acc96f92"
    Friend ExtraText12 As String = "82fd27e9a"
    Friend Page4Text As String
    Friend ExtraText13 As String = "e5ef0688c5"
    Friend ExtraText14 As String = "75fdc6b170"
    Friend CaptionBounds As System.Drawing.Rectangle
    Friend ViewportBounds As System.Drawing.Rectangle
    Friend AnchorBounds As System.Drawing.Rectangle
    Friend ExtraText15 As String = "3de93ab398148"
    Friend PageTextO As String = "234e9982c5a"
    Friend PageListBounds As System.Drawing.Rectangle
    Friend PageTextP As String = "8943fcd38b"
    Friend InfoBounds As System.Drawing.Rectangle
    Friend IsLoading As Boolean = False
    Friend ExtraText16 As String = "ca1ccf3"
    Friend ExtraText17 As String = "190205dbbbeb2ee"
    Friend ZoomBounds As System.Drawing.Rectangle
    Friend ToolTipBounds As System.Drawing.Rectangle
    Friend PageBoxBounds As System.Drawing.Rectangle
    Friend Page7Text As String
    Friend Page6Text As String

#End Region

    ''' <summary>
    ''' Lays out the whole overlay for CurrentPage. It must run after any change to CurrentPage or
    ''' to the bounds fields, because the regions and the text box position are computed only here.
    ''' </summary>
    Friend Sub ShowCurrentPage()
        Dim bounds As System.Drawing.Rectangle
        Dim panelLeft As Integer
        Dim highlightRegion As System.Drawing.Region = Nothing
        ' The overlay covers the window it explains exactly, so client coordinates line up with
        ' that window's screen area.
        Me.Bounds = HostWindow().Bounds
        Opacity = 1.0
        PreparePages()
        ' Runs before anything indexes HighlightRects, since this call creates the array afresh.
        ComputeHighlightBounds()
        bounds = HostContent().Bounds
        ' Centers the panel horizontally on HostContent using its parent-relative Left. Example:
        ' Left 10, Width 800 and a 266-wide panel give 10 + 534 \ 2 = 277.
        panelLeft = bounds.Left + (bounds.Width - HighlightPanel.Width) \ 2
        ' The vertical position instead maps the content's bounds into this form's client
        ' coordinates, and the panel sits 4 pixels above that top edge.
        bounds = Me.RectangleToClient(HostContent().Parent.RectangleToScreen(HostContent().Bounds))
        Dim panelTop As Integer = bounds.Top - 4
        Dim shadeRegion As System.Drawing.Region = Nothing
        Dim pageText As String = Nothing
        HighlightPanel.Location = New System.Drawing.Point(panelLeft, panelTop)
        HighlightPanel.BringToFront()
        ' ComputeHighlightBounds captured the panel before this move, so slot 0 is overwritten
        ' with the placed bounds and page 0 frames the panel where it now is.
        LastHighlightBounds = HighlightPanel.Bounds
        HighlightRects(0) = LastHighlightBounds
        ' The box and label stay hidden while the text and layout change. ReadOnly is lifted only
        ' until the new Rtf is in place.
        ContentBox.Visible = False
        PageNumberLabel.Visible = False
        ContentBox.ReadOnly = False
        ' Pages 2, 3 and 5 have two texts, chosen by AppOptions.UseAlternateText. A CurrentPage
        ' outside 0 to 10 matches no branch and leaves pageText as Nothing.
        If CurrentPage = 0 Then
            pageText = PageTextI
        End If
        If CurrentPage = 1 Then
            pageText = Page1Text
        End If
        If CurrentPage = 2 Then
            If Not AppOptions.UseAlternateText Then
                pageText = PageTextU
            Else
                pageText = Page2AltText
            End If
        End If
        If CurrentPage = 3 Then
            If Not AppOptions.UseAlternateText Then
                pageText = PageTextC
            Else
                pageText = PageTextA
            End If
        End If
        If CurrentPage = 4 Then
            pageText = Page4Text
        End If
        If CurrentPage = 5 Then
            If Not AppOptions.UseAlternateText Then
                pageText = Page5Text
            Else
                pageText = Page5AltText
            End If
        End If
        If CurrentPage = 6 Then
            pageText = Page6Text
        End If
        If CurrentPage = 7 Then
            pageText = Page7Text
        End If
        If CurrentPage = 8 Then
            pageText = PageTextK
        End If
        If CurrentPage = 9 Then
            pageText = PageTextJ
        End If
        If CurrentPage = 10 Then
            pageText = PageTextN
        End If
        ContentBox.Rtf = pageText
        ContentBox.ReadOnly = True
        ' With 11 rectangles, page 4 reads "4 / 10". Page 0 never shows the label, because it is
        ' made visible only when CurrentPage > 0.
        PageNumberLabel.Text = CurrentPage.ToString() & " / " & (HighlightRects.Length - 1).ToString()
        PositionContentBox()
        With PageNumberLabel
            ' The label is parented to ContentBox, so its location is in the box's client
            ' coordinates, pinned to the bottom-right corner.
            .Parent = ContentBox
            .Location = New System.Drawing.Point(ContentBox.ClientRectangle.Right - .Width, ContentBox.ClientRectangle.Bottom - .Height)
        End With
        ContentBox.Visible = True
        If CurrentPage > 0 Then
            PageNumberLabel.Visible = True
        End If
        If highlightRegion IsNot Nothing Then
            highlightRegion.Dispose()
            highlightRegion = Nothing
        End If
        ' The form's shape becomes a 4-pixel ring around the target, plus the text box and the
        ' panel. Example: target (100,50,200,30) is inflated to (96,46,208,38) and the original is
        ' cut out, leaving the frame. Outside this shape the form neither paints nor receives
        ' mouse input.
        highlightRegion = New System.Drawing.Region()
        highlightRegion.MakeEmpty()
        bounds = HighlightRects(CurrentPage)
        bounds.Inflate(4, 4)
        highlightRegion.Union(bounds)
        highlightRegion.Exclude(HighlightRects(CurrentPage))
        highlightRegion.Union(ContentBox.Bounds)
        highlightRegion.Union(HighlightPanel.Bounds)
        Me.Region = highlightRegion
        ' The target is converted through screen coordinates into ShadeForm's client coordinates,
        ' because the two forms have different origins.
        bounds = OverlayHost.ShadeForm.RectangleToClient(Me.RectangleToScreen(HighlightRects(CurrentPage)))
        If shadeRegion IsNot Nothing Then
            shadeRegion.Dispose()
            shadeRegion = Nothing
        End If
        shadeRegion = New System.Drawing.Region()
        ' The infinite region minus the target lets the shade cover everything except the
        ' highlighted area, which shows undimmed.
        shadeRegion.MakeInfinite()
        shadeRegion.Exclude(bounds)
        OverlayHost.ShadeForm.Region = shadeRegion
        RequestRepaint()
        UpdateNavigationButtons()
    End Sub

    Friend Sub RequestRepaint()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Previous is disabled on page 0 and Next on the last page. This is the only thing that keeps
    ''' HandleNavigationClick within range, and the button colors follow the Enabled state.
    ''' </summary>
    Friend Sub UpdateNavigationButtons()
        PreviousButton.Enabled = CurrentPage > 0
        NextButton.Enabled = CurrentPage < HighlightRects.Length - 1
        CancelButton.Enabled = True
        If PreviousButton.Enabled Then
            PreviousButton.BackColor = ActiveColors.PreviousButton
        Else
            PreviousButton.BackColor = DisabledColors.Button
        End If
        If NextButton.Enabled Then
            NextButton.BackColor = NavigationColors.NextButton
        Else
            NextButton.BackColor = DisabledColors.Button
        End If
    End Sub

    ''' <summary>
    ''' The form stays disabled with a wait cursor until HandleActivated's first run after IsLoaded
    ''' is set.
    ''' </summary>
    Friend Sub HandleLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Enabled = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        IsLoading = True
        LanguageHolder.Language.LocalizeWindow(Me)
        PrepareTour()
    End Sub

    ''' <summary>
    ''' What Load does after the language step: the shade behind the tour, page 0 and the first
    ''' activation.
    ''' </summary>
    Friend Sub PrepareTour()
        OpenShade()
        ApplyTheme()
        ' IsLoaded must be set before the direct call below, or the enable step in HandleActivated
        ' would be skipped.
        IsLoaded = True
        ' Calls the handler directly so the form is enabled now. A later Activated event finds
        ' CurrentIndex = 1 and only notifies ActivityMonitor.
        HandleActivated(Nothing, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' There is no range check here: it relies on UpdateNavigationButtons disabling the button at
    ''' each end.
    ''' </summary>
    Friend Sub HandleNavigationClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PreviousButton.Click, NextButton.Click
        If sender Is PreviousButton Then
            CurrentPage -= 1
        End If
        If sender Is NextButton Then
            CurrentPage += 1
        End If
        If CurrentPage = 0 Then
            ' The intro page dims the host more heavily (0.8) than the step pages (0.4).
            OverlayHost.ShadeForm.Opacity = 0.8
        End If
        If CurrentPage > 0 Then
            OverlayHost.ShadeForm.Opacity = 0.4
        End If
        ShowCurrentPage()
    End Sub

    ''' <summary>
    ''' Fills the inflated target with the page's color. Because the form's Region cuts out the
    ''' inner rectangle, only the 4-pixel frame appears.
    ''' </summary>
    Friend Sub DrawHighlight(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim bounds As System.Drawing.Rectangle
        Dim brush As System.Drawing.SolidBrush = Nothing
        If CurrentPage = 0 Then
            brush = New System.Drawing.SolidBrush(IntroColors.Highlight)
        End If
        If CurrentPage > 0 Then
            brush = New System.Drawing.SolidBrush(StepColors.Highlight)
        End If
        bounds = HighlightRects(CurrentPage)
        bounds.Inflate(4, 4)
        e.Graphics.FillRectangle(brush, bounds)
        brush.Dispose()
        brush = Nothing
    End Sub

    Friend Sub HandleLocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
    End Sub

    ''' <summary>
    ''' Each time the form loses activation, this passes False to MediaUtilities.ProcessFrame.
    ''' </summary>
    Friend Sub HandleDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        MediaUtilities.ProcessFrame(False)
    End Sub

    ''' <summary>
    ''' target.Bounds is relative to its parent, so it is mapped through the parent's screen area.
    ''' </summary>
    Friend Function GetLabelClientBounds(ByVal target As System.Windows.Forms.Control) As System.Drawing.Rectangle
        Return Me.RectangleToClient(target.Parent.RectangleToScreen(target.Bounds))
    End Function

    ''' <summary>
    ''' Builds the 11 page targets in page order. Each target is one bounds field or the
    ''' Rectangle.Union of several, e.g. (10,10,50,20) with (70,10,30,20) gives (10,10,90,20). An
    ''' empty field still counts: Union with Rectangle.Empty stretches to the origin, so Empty with
    ''' (10,10,5,5) gives (0,0,15,15).
    ''' </summary>
    Friend Sub ComputeHighlightBounds()
        LastHighlightBounds = HighlightPanel.Bounds
        FooterBounds = AnchorBounds
        PanelBounds = MarginBounds
        ImageBounds = PaintBounds
        ContentBounds = StatusBounds
        ContentBounds = System.Drawing.Rectangle.Union(ContentBounds, CaptionBounds)
        ContentBounds = System.Drawing.Rectangle.Union(ContentBounds, ThumbnailBounds)
        ContentBounds = System.Drawing.Rectangle.Union(ContentBounds, DetailBounds)
        ContentBounds = System.Drawing.Rectangle.Union(ContentBounds, HeaderBounds)
        InfoBounds = System.Drawing.Rectangle.Union(ButtonBounds, ViewportBounds)
        ' Page 5's target is already 4 pixels larger, so its drawn frame reaches 8 pixels beyond
        ' ButtonBounds and ViewportBounds.
        InfoBounds.Inflate(4, 4)
        PreviousBounds = System.Drawing.Rectangle.Union(GridBounds, PageBoxBounds)
        PreviousBounds = System.Drawing.Rectangle.Union(PreviousBounds, PageListBounds)
        PreviousBounds = System.Drawing.Rectangle.Union(PreviousBounds, SidebarBounds)
        PreviousBounds = System.Drawing.Rectangle.Union(PreviousBounds, FormBounds)
        HighlightBounds = System.Drawing.Rectangle.Union(CanvasBounds, TitleBounds)
        ScrollBounds = ToolbarBounds
        ScrollBounds = System.Drawing.Rectangle.Union(ScrollBounds, ToolTipBounds)
        OptionsBounds = ListBounds
        OptionsBounds = System.Drawing.Rectangle.Union(OptionsBounds, NavigationBounds)
        TargetBounds = ZoomBounds
        ' The array order must match the page numbers used by ShowCurrentPage and
        ' PositionContentBox, which read the same fields per page.
        Me.HighlightRects = New System.Drawing.Rectangle() {LastHighlightBounds, FooterBounds, PanelBounds, ImageBounds, ContentBounds, InfoBounds, PreviousBounds, HighlightBounds, ScrollBounds, OptionsBounds, TargetBounds}
    End Sub

    Friend Sub HandleSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
    End Sub

    ''' <summary>
    ''' Sizes the panel to hold three buttons of PreviousButton's size with 6-pixel gaps, then shows
    ''' page 0. Example: 80x30 buttons and a 2-pixel border give 2 + 240 + 24 = 266 wide and 2 + 30
    ''' + 12 = 44 high.
    ''' </summary>
    Friend Sub ApplyTheme()
        Dim panelWidth As Integer
        BackColor = ThemeColors.Background
        ContentBox.BackColor = PanelColors.Background
        PageNumberLabel.BackColor = PanelColors.Background
        PageNumberLabel.BorderStyle = System.Windows.Forms.BorderStyle.None
        HighlightPanel.BackColor = PanelColors.Background
        PreviousButton.BackColor = ActiveColors.PreviousButton
        NextButton.BackColor = NavigationColors.NextButton
        CancelButton.BackColor = NavigationColors.CloseButton
        panelWidth = HighlightPanel.Width - HighlightPanel.ClientRectangle.Width
        panelWidth = panelWidth + PreviousButton.Width * 3 + 24
        Dim panelHeight As Integer = HighlightPanel.Height - HighlightPanel.ClientRectangle.Height
        panelHeight = panelHeight + PreviousButton.Height + 12
        HighlightPanel.Size = New System.Drawing.Size(panelWidth, panelHeight)
        PreviousButton.Location = New System.Drawing.Point(6, 6)
        NextButton.Location = New System.Drawing.Point(PreviousButton.Right + 6, 6)
        CancelButton.Location = New System.Drawing.Point(NextButton.Right + 6, 6)
        CurrentPage = 0
        ShowCurrentPage()
    End Sub

    ''' <summary>
    ''' Closing here raises Closing, which takes the shade down with the form.
    ''' </summary>
    Friend Sub HandleCancelClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Puts the text box 4 pixels clear of the page's target, beside, above or below it. Most
    ''' widths and heights are fixed per page, and some follow the target.
    ''' </summary>
    Friend Sub PositionContentBox()
        Dim boxWidth As Integer
        Dim boxLeft As Integer
        Dim boxHeight As Integer
        Dim boxTop As Integer
        If CurrentPage = 0 Then
            boxLeft = LastHighlightBounds.Left - 4
            boxTop = LastHighlightBounds.Bottom + 4
            boxWidth = LastHighlightBounds.Width + 4 + 4
            boxHeight = 300
        End If
        If CurrentPage = 1 Then
            boxLeft = FooterBounds.Right + 4
            boxTop = FooterBounds.Top - 4
            boxWidth = 300
            boxHeight = 284
        End If
        If CurrentPage = 2 Then
            boxLeft = PanelBounds.Right + 4
            boxTop = PanelBounds.Top - 4
            boxWidth = 300
            boxHeight = PanelBounds.Height + 4 + 4
        End If
        If CurrentPage = 3 Then
            boxLeft = ImageBounds.Left - 4
            ' The box sits above the target: its bottom edge is ImageBounds.Top - 4, the outer
            ' edge of the frame.
            boxTop = ImageBounds.Top - 4 - 179
            boxWidth = ImageBounds.Width + 4 + 4
            boxHeight = 179
        End If
        If CurrentPage = 4 Then
            boxLeft = ContentBounds.Right + 4
            boxTop = ContentBounds.Top - 4 - 8
            boxWidth = 700
            boxHeight = ContentBounds.Height + 4 + 4 + 8
        End If
        If CurrentPage = 5 Then
            boxLeft = InfoBounds.Left - 4
            boxTop = InfoBounds.Bottom + 4
            boxWidth = 600
            boxHeight = 69
        End If
        If CurrentPage = 6 Then
            boxLeft = PreviousBounds.Right + 4
            boxTop = PreviousBounds.Top - 4
            boxWidth = 600
            boxHeight = 252
        End If
        If CurrentPage = 7 Then
            boxLeft = HighlightBounds.Left - 4
            boxTop = HighlightBounds.Bottom + 4
            boxWidth = 500
            boxHeight = 253
        End If
        If CurrentPage = 8 Then
            ' Pages 8 and 9 right-align the 445-wide box with the frame's outer right edge, Right
            ' + 4.
            boxLeft = ScrollBounds.Right + 4 - 445
            boxTop = ScrollBounds.Bottom + 4
            boxWidth = 445
            boxHeight = 141
        End If
        If CurrentPage = 9 Then
            boxLeft = OptionsBounds.Right + 4 - 445
            boxTop = OptionsBounds.Bottom + 4
            boxWidth = 445
            boxHeight = 250
        End If
        If CurrentPage = 10 Then
            boxLeft = TargetBounds.Left - 4
            boxTop = TargetBounds.Bottom + 4
            boxWidth = 455
            boxHeight = 533
        End If
        ' The box stays inside the window.
        boxLeft = System.Math.Max(0, System.Math.Min(boxLeft, ClientSize.Width - boxWidth))
        ' Example: ClientSize 1000 wide and a 300-wide box at 800 move to 700. A box wider than
        ' the window starts at 0.
        boxTop = System.Math.Max(0, System.Math.Min(boxTop, ClientSize.Height - boxHeight))
        ContentBox.Bounds = New System.Drawing.Rectangle(boxLeft, boxTop, boxWidth, boxHeight)
        ContentBox.SelectionStart = 0
    End Sub

    ''' <summary>
    ''' Every activation notifies ActivityMonitor, and the one-time setup below follows that.
    ''' </summary>
    Friend Sub HandleActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ActivityMonitor.Touch()
        ' CurrentIndex moves from 0 to 1, so this branch runs once. Later activations only notify
        ' ActivityMonitor.
        If IsLoaded AndAlso CurrentIndex = 0 Then
            CurrentIndex = 1
            Me.Enabled = True
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            UpdateNavigationButtons()
            CancelButton.Select()
            Return
        End If
    End Sub

    ''' <summary>
    ''' Performs the same parent-to-screen-to-client mapping as GetLabelClientBounds. The target
    ''' must have a Parent.
    ''' </summary>
    Friend Function GetButtonClientBounds(ByVal target As System.Windows.Forms.Control) As System.Drawing.Rectangle
        Return Me.RectangleToClient(target.Parent.RectangleToScreen(target.Bounds))
    End Function

    ''' <summary>
    ''' Runs on every close, including through the Cancel button, so the shade never outlives the
    ''' tour.
    ''' </summary>
    Friend Sub HandleClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        CloseShade()
    End Sub

    ''' <summary>
    ''' Performs the same mapping as GetLabelClientBounds and GetButtonClientBounds, with the same
    ''' need for a Parent.
    ''' </summary>
    Friend Function GetPanelClientBounds(ByVal target As System.Windows.Forms.Control) As System.Drawing.Rectangle
        Return Me.RectangleToClient(target.Parent.RectangleToScreen(target.Bounds))
    End Function

End Class
