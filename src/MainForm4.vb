' Runs a tabbed window of rich-text pages and turns the link markers in those pages into clickable
' ranges. It also keeps hover and focus highlighting, and the stored window bounds, in step with
' the form. Load disables the form and localizes it, then PrepareTabs lays out the pages, loads
' each RTF string and has ExtractLinks turn every HHH marker into a start, end and URL entry
' stored per tab. The text mouse handlers read the selected tab's entries through LoadLinkRanges
' to change the cursor or start the URL. Hover and focus handlers keep ControlUnderPointer and
' ControlWithFocus current for FocusAnimator and for painting, and IsReady gates both the one-time
' enabling and the copying of location and size into ElapsedSeconds.Bounds.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Management
Imports System.ComponentModel

#End Region

''' <summary>
''' Shared state lives in the fields at the end: the two tracked controls, five sets of parallel
''' link arrays indexed by tab, the RTF strings and the startup flags.
''' </summary>
Friend Class MainForm4

#Region "Procedure"

#Region "Procedure non modificabili"
#Region "Form"

    ''' <summary>
    ''' Records the entered control as the one under the pointer before calling Animate with code 3,
    ''' so the call sees the new value both as the control argument and in ControlUnderPointer.
    ''' </summary>
    Friend Sub OnControlHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitButton.MouseEnter, MainTabControl.MouseEnter
        Dim hoveredControl As System.Windows.Forms.Control
        hoveredControl = CType(sender, System.Windows.Forms.Control)
        Me.ControlUnderPointer = hoveredControl
        FocusAnimator.Animate(3, hoveredControl, Me.ControlUnderPointer, Me.ControlWithFocus)
        MediaUtilities.ProcessFrame(False)
        HoverFeedback.Notify()
    End Sub

    ''' <summary>
    ''' Picks the image index from the control and its enabled state: MainTabControl gives 0,
    ''' ExitButton 2, and a disabled control adds 1, so a disabled ExitButton gets 3; any other
    ''' control starts from 0.
    ''' </summary>
    Friend Sub UpdateControlImage(ByVal target As System.Windows.Forms.Control)

        Dim state As Integer
        If target Is MainTabControl Then
            state = 0
        ElseIf target Is ExitButton Then
            state = 2
        End If
        If target.Enabled = False Then
            state += 1
        End If
        SkinManager.Current.ApplyImage(target, 1, False, 58, state)

    End Sub

    ''' <summary>
    ''' Copies the form's position into ElapsedSeconds.Bounds only after startup and only in the
    ''' Normal state, so moves made during layout and the positions of a minimized or maximized
    ''' window are not stored.
    ''' </summary>
    Friend Sub SyncFormLocation(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        If IsReady Then
            If Me.WindowState = Windows.Forms.FormWindowState.Normal Then ElapsedSeconds.Bounds.Location = DesktopBounds.Location
        End If
    End Sub

    Friend Sub ResetStatusOnLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitButton.MouseLeave, MainTabControl.MouseLeave
        Me.ResetStatus()
    End Sub

    ''' <summary>
    ''' Shows the Hand cursor over a link range of the selected tab and the IBeam cursor elsewhere;
    ''' the ranges come from the selected tab rather than from the sender, which is the box on the
    ''' visible page.
    ''' </summary>
    Friend Sub OnTextMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ReferenceText.MouseMove, FeatureText.MouseMove, LicenseText.MouseMove, IntroText.MouseMove, CreditText.MouseMove
        Dim box As System.Windows.Forms.RichTextBox
        box = CType(sender, System.Windows.Forms.RichTextBox)
        Dim urls() As String
        Dim linkStarts() As Integer, linkEnds() As Integer
        LoadLinkRanges(linkStarts, linkEnds, urls)

        Dim charIndex, i As Integer, overLink As Boolean

        charIndex = box.GetCharIndexFromPosition(New System.Drawing.Point(e.X, e.Y))

        overLink = False

        ' When the selected tab has no links, or its index is outside 0 to 4, the cursor is left
        ' as it is.
        If Not linkStarts Is Nothing Then

            For i = 0 To linkStarts.Length - 1

                ' Both bounds are inclusive: for a link from 10 to 15, index 15 still counts and
                ' 16 does not.
                If linkStarts(i) <= charIndex And charIndex <= linkEnds(i) Then
                    overLink = True
                    Exit For
                End If

            Next

            If overLink = False Then
                box.Cursor = System.Windows.Forms.Cursors.IBeam
            Else
                box.Cursor = System.Windows.Forms.Cursors.Hand
            End If

        End If

    End Sub

    Friend Sub OnControlLostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitButton.LostFocus, MainTabControl.LostFocus

        Dim lostControl As System.Windows.Forms.Control
        lostControl = CType(sender, System.Windows.Forms.Control)
        ' ControlWithFocus is cleared before the call, so the call receives Nothing for it.
        ControlWithFocus = Nothing
        FocusAnimator.Animate(2, lostControl, Me.ControlUnderPointer, Me.ControlWithFocus)
        ResetFormLayout.Apply()

    End Sub

    ''' <summary>
    ''' Scales the logo to fill the panel; SourceCopy writes the image pixels over the background
    ''' instead of blending them, and the bicubic and pixel-offset settings set the quality of the
    ''' resize.
    ''' </summary>
    Friend Sub OnPaintLogo(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles IntroPanel.Paint

        With e.Graphics

            .CompositingMode = Drawing2D.CompositingMode.SourceCopy
            .CompositingQuality = Drawing2D.CompositingQuality.HighQuality
            .InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            .PageUnit = GraphicsUnit.Display
            .PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality

        End With
        e.Graphics.DrawImage(LogoPicture.Image, IntroPanel.ClientRectangle)

    End Sub

    Friend Sub OnTabEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitButton.MouseEnter, MainTabControl.MouseEnter

        Me.UpdateControlImage(CType(sender, System.Windows.Forms.Control))

    End Sub

    ''' <summary>
    ''' Stores the focused control before calling Animate with code 1, then logs the form name, a
    ''' dash and the control name; for the tab control the selected index follows the name with no
    ''' separator, so on tab 2 the entry ends with the name and then 2.
    ''' </summary>
    Friend Sub OnControlGotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitButton.GotFocus, MainTabControl.GotFocus

        Dim focusedControl As Control
        focusedControl = CType(sender, Control)
        Me.ControlWithFocus = focusedControl
        FocusAnimator.Animate(1, focusedControl, Me.ControlUnderPointer, Me.ControlWithFocus)
        MediaUtilities.ProcessFrame(False)

        If focusedControl Is MainTabControl Then
            ActivityLog.Record(Me.Name & "-" & focusedControl.Name & MainTabControl.SelectedIndex.ToString)
        End If
        If focusedControl IsNot MainTabControl Then
            ActivityLog.Record(Me.Name & "-" & focusedControl.Name)
        End If

    End Sub

    ''' <summary>
    ''' Starts the URL of the link under the pointer when a mouse button is released over it; which
    ''' button it was is not checked.
    ''' </summary>
    Friend Sub OnTextMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ReferenceText.MouseUp, FeatureText.MouseUp, LicenseText.MouseUp, IntroText.MouseUp, CreditText.MouseUp

        Dim charIndex As Integer
        Dim urls() As String
        Dim linkStarts(), linkEnds() As Integer

        Dim box As System.Windows.Forms.RichTextBox
        box = CType(sender, System.Windows.Forms.RichTextBox)

        LoadLinkRanges(linkStarts, linkEnds, urls)
        charIndex = box.GetCharIndexFromPosition(New System.Drawing.Point(e.X, e.Y))

        Dim overLink As Boolean = False

        If Not linkStarts Is Nothing Then

            Dim k As Integer
            For k = 0 To linkStarts.Length - 1

                If linkStarts(k) <= charIndex And charIndex <= linkEnds(k) Then
                    overLink = True
                    Exit For
                End If

            Next

            ' After Exit For, k still holds the matching entry, and urls is parallel to the range
            ' arrays, so urls(k) is that link's URL; when nothing matched, k is past the end and
            ' is not used.
            If overLink = True Then
                Process.Start(urls(k))
            End If

        End If

    End Sub

    Friend Sub OnExitClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Places the box with a 6-pixel margin on each side of its page: a 400 by 300 page gives a box
    ''' at (6, 6) sized 388 by 288.
    ''' </summary>
    Friend Sub LayoutTextBox(ByVal box As System.Windows.Forms.RichTextBox, ByVal page As Windows.Forms.TabPage)
        With box
            .Location = New System.Drawing.Point(6, 6)
            .Width = page.Width - 12
            .Height = page.Height - 12
        End With
    End Sub

    Friend Sub OnFormDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        MediaUtilities.ProcessFrame(False)
    End Sub

    Friend Overloads Sub OnClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        DialogHost.Release()
    End Sub

    ''' <summary>
    ''' Clears ControlUnderPointer before calling Animate with code 4, so the call receives Nothing
    ''' for it while still getting the control that was left.
    ''' </summary>
    Friend Sub OnTabLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitButton.MouseLeave, MainTabControl.MouseLeave
        Dim leftControl As System.Windows.Forms.Control
        leftControl = CType(sender, System.Windows.Forms.Control)
        Me.ControlUnderPointer = Nothing
        FocusAnimator.Animate(4, leftControl, Me.ControlUnderPointer, Me.ControlWithFocus)
        StatusDisplay.UpdateStatus()
    End Sub

    ''' <summary>
    ''' Set 0 to 4 follow the order in which the tabs are added to MainTabControl and the order of
    ''' the ExtractLinks calls. For any other index the arguments are left untouched, so the mouse
    ''' handlers find Nothing and do nothing.
    ''' </summary>
    Friend Sub LoadLinkRanges(ByRef starts As Integer(), ByRef ends As Integer(), ByRef words As String())
        Select Case MainTabControl.SelectedIndex
            Case 0
                starts = LinkStarts0
                ends = LinkEnds0
                words = LinkUrls0
            Case 1
                starts = LinkStarts1
                ends = LinkEnds1
                words = LinkUrls1
            Case 2
                starts = LinkStarts2
                ends = LinkEnds2
                words = LinkUrls2
            Case 3
                starts = LinkStarts3
                ends = LinkEnds3
                words = LinkUrls3
            Case 4
                starts = LinkStarts4
                ends = LinkEnds4
                words = LinkUrls4
        End Select
    End Sub

    Friend Sub DrawTabSelection(ByVal g As System.Drawing.Graphics, ByVal container As System.Windows.Forms.Control)
        ' Only controls placed directly on the painted container are drawn, with the focused
        ' control first and the one under the pointer over it.
        If ControlWithFocus IsNot Nothing AndAlso ControlWithFocus.Parent Is container Then
            HighlightPainter.Draw(1, g, ControlWithFocus, ControlWithFocus)
        End If
        If Me.ControlUnderPointer IsNot Nothing AndAlso Me.ControlUnderPointer.Parent Is container Then
            HighlightPainter.Draw(2, g, Me.ControlUnderPointer, ControlWithFocus)
        End If
    End Sub

    ''' <summary>
    ''' Runs before IsReady is set, so moves and resizes made by FitToScreen here are not written
    ''' back by the location and size handlers.
    ''' </summary>
    Friend Sub InitializeLayout()
        Me.BackColor = ThemeColors.Background
        IntroPanel.BorderStyle = System.Windows.Forms.BorderStyle.None
        IntroPanel.Left = 6
        ' The intro box sits 12 pixels below the logo panel and stops 6 pixels short of the page
        ' bottom: with the panel ending at 100 on a 400-high tab, Top is 112 and Height is 282.
        With IntroText
            .Left = 6
            .Top = IntroPanel.Bottom + 12
            .Width = IntroTab.Width - 12
            .Height = IntroTab.Height - .Top - 6
        End With
        LayoutTextBox(ReferenceText, ReferenceTab)
        LayoutTextBox(FeatureText, FeatureTab)
        LayoutTextBox(LicenseText, LicenseTab)
        LayoutTextBox(CreditText, CreditTab)
        ExitButton.BackColor = PrimaryColors.ButtonBack
        ScreenFitter.FitToScreen(2, 2, Me, ElapsedSeconds.Bounds)
        ' The RTF must be loaded before ExtractLinks, which scans the box text for markers.
        IntroText.Rtf = IntroRtf
        ReferenceText.Rtf = ReferenceRtf
        FeatureText.Rtf = FeatureRtf
        LicenseText.Rtf = LicenseRtf
        CreditText.Rtf = CreditRtf
        ExtractLinks(IntroText, LinkStarts0, LinkEnds0, LinkUrls0)
        ExtractLinks(ReferenceText, LinkStarts1, LinkEnds1, LinkUrls1)
        ExtractLinks(FeatureText, LinkStarts2, LinkEnds2, LinkUrls2)
        ExtractLinks(LicenseText, LinkStarts3, LinkEnds3, LinkUrls3)
        ExtractLinks(CreditText, LinkStarts4, LinkEnds4, LinkUrls4)
        ' Selecting tab 0 last makes LoadLinkRanges start from the intro links.
        MainTabControl.SelectedIndex = 0
    End Sub

    Friend Sub ResetStatus()
        SkinManager.Current.ResetStatus()
    End Sub

    ''' <summary>
    ''' Keeps the form disabled with a wait cursor until OnStartupComplete finishes the first
    ''' activation.
    ''' </summary>
    Friend Sub OnStartup(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Enabled = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        IsInitialized = True
        LanguageHolder.Language.LocalizeWindow(Me)
        PrepareTabs()
    End Sub

    ''' <summary>
    ''' What Load does after the language step: the tabs, their texts and links, and the first
    ''' activation.
    ''' </summary>
    Friend Sub PrepareTabs()
        Me.InitializeLayout()
        ' Set only after layout, so the bounds handlers ignore changes made while the form is
        ' fitted, and the first-activation block below is allowed to run.
        IsReady = True
        ' The direct call runs the first-activation step now; later Activated events find
        ' StartupStep at 1 and only touch ActivityMonitor.
        Me.OnStartupComplete(Nothing, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Runs on every activation, but the block below runs once: IsReady must be set and StartupStep
    ''' still 0, and setting StartupStep to 1 first keeps the block from running again.
    ''' </summary>
    Friend Sub OnStartupComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ActivityMonitor.Touch()
        If IsReady AndAlso StartupStep = 0 Then
            StartupStep = 1
            Me.Enabled = True
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MainTabControl.Select()
            ' Moving the form raises LocationChanged, which writes the same location back into
            ' ElapsedSeconds.Bounds now that IsReady is set.
            Me.DesktopLocation = ElapsedSeconds.Bounds.Location
            RefreshView.Apply(True, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Passes the form itself as the container, so only controls placed directly on the form get a
    ''' highlight.
    ''' </summary>
    Friend Sub OnFormPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Me.DrawTabSelection(e.Graphics, CType(sender, System.Windows.Forms.Control))
    End Sub

    ''' <summary>
    ''' For each marker, deletes the code, then records the underlined run that follows as one link
    ''' with that code's URL, so the three arrays hold one parallel entry per marker in text order.
    ''' </summary>
    Friend Sub ExtractLinks(ByVal box As System.Windows.Forms.RichTextBox, ByRef starts As Integer(), ByRef ends As Integer(), ByRef words As String())
        Dim pos As Integer, count As Integer, endPos As Integer
        Dim i As Integer, k As Integer, startPos As Integer, keyLen As Integer
        ' ReadOnly is lifted while codes are deleted through SelectedText and restored to its
        ' earlier value at the end.
        Dim wasReadOnly As Boolean = box.ReadOnly
        box.ReadOnly = False
        pos = 0
        Do
            ' The search restarts at pos without advancing: the code found there has been deleted,
            ' so that index now holds link text and the next marker lies further on.
            pos = box.Text.IndexOf("HHH", pos)
            If pos = GameBoard.NotFound Then
                Exit Do
            End If
            ' HelpCodes and HelpUrls are parallel, so k after the match selects the URL stored
            ' below; no code is the start of another, so the order of the list does not change
            ' which one matches.
            For k = 0 To HelpCodes.Length - 1
                keyLen = HelpCodes(k).Length
                If box.Text.Substring(pos, keyLen) = HelpCodes(k) Then
                    box.Select(pos, keyLen)
                    box.SelectedText = ""
                    Exit For
                End If
            Next
            ' After the code is deleted, the link text begins at the marker's own position, and
            ' runs to the end of the text unless a plain character ends it first.
            startPos = pos
            endPos = box.TextLength - 1
            For i = pos + 1 To box.TextLength - 1
                ' The format at a caret is that of the character before it, read here from that
                ' character itself.
                box.Select(i - 1, 1)
                If Not box.SelectionFont.Underline Then
                    ' The range ends at the last underlined character. For example, with the first
                    ' plain character at 16, i is 17 and endPos is 15.
                    endPos = i - 2
                    Exit For
                End If
            Next
            ' count is the index of the new entry: 0 while the arrays are still Nothing, then one
            ' more per marker, so three markers fill indexes 0, 1 and 2.
            If starts Is Nothing Then
                count = 0
            Else
                count += 1
            End If
            ' The three arrays are resized together to stay parallel, and the writes below use
            ' index count.
            RegionState.ResizeArray(starts, count)
            RegionState.ResizeArray(ends, count)
            ArrayTools.ResizeNames(words, count)
            starts(count) = startPos
            ends(count) = endPos
            words(count) = HelpUrls(k)
        Loop
        box.ReadOnly = wasReadOnly
    End Sub

    ''' <summary>
    ''' Like SyncFormLocation, stores the size only after startup and only in the Normal state.
    ''' </summary>
    Friend Sub SyncFormSize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged

        If IsReady Then
            If Me.WindowState = Windows.Forms.FormWindowState.Normal Then ElapsedSeconds.Bounds.Size = DesktopBounds.Size
        End If

    End Sub
#End Region
#End Region
#End Region

#Region "Pannello Parametri"
    Friend ConfigValue1 As String = "cf6ed2"
    ''' <summary>
    ''' The control under the pointer, recorded for drawing; assigning it never moves keyboard
    ''' focus.
    ''' </summary>
    Friend ControlUnderPointer As System.Windows.Forms.Control
    Friend Const StartupMode As Integer = 2
    ''' <summary>
    ''' Link table for tab 0, filled from IntroText: entry i is one link, with inclusive start and
    ''' end character indexes and its URL.
    ''' </summary>
    Friend LinkStarts0 As Integer()
    Friend LinkEnds0 As Integer()
    Friend LinkUrls0 As String()
    Friend ConfigValue2 As String = "2a698d61"
    Friend ConfigValue3 As String = "eddc54fe513fba"
    Friend ConfigValue4 As String = "18339cab119977d"
    Friend ConfigValue5 As String = "be616155933d6a2"
    Friend ConfigValue6 As String = "91757e71"
    Friend ConfigValue7 As String = "9de1768d4ea9"
    Friend ConfigValue8 As String = "77e7c5270759f39"
    Friend ConfigValue9 As String = "d79a78f3c7f2e"
    ''' <summary>
    ''' Link table for tab 1, filled from ReferenceText.
    ''' </summary>
    Friend LinkStarts1 As Integer()
    Friend LinkEnds1 As Integer()
    Friend LinkUrls1 As String()
    Friend ConfigValue10 As String = "f89d0231"
    ''' <summary>
    ''' The control with keyboard focus, set on GotFocus and cleared on LostFocus; DrawTabSelection
    ''' draws it first.
    ''' </summary>
    Friend ControlWithFocus As System.Windows.Forms.Control
    Friend ConfigValue11 As String = "f8d3cb0d"
    Friend ConfigValue12 As String = "2d99c69"
    ''' <summary>
    ''' Link table for tab 3, filled from LicenseText.
    ''' </summary>
    Friend LinkStarts3 As Integer()
    Friend LinkEnds3 As Integer()
    Friend LinkUrls3 As String()
    Friend ConfigValue13 As String = "9be2"
    Friend ConfigValue14 As String = "84350d0be2fd0"
    Friend ConfigValue15 As String = "ae59dbce8b4cd58"
    Friend ConfigValue16 As String = "625736c6b"
    ''' <summary>
    ''' Link table for tab 2, filled from FeatureText.
    ''' </summary>
    Friend LinkStarts2 As Integer()
    Friend LinkEnds2 As Integer()
    Friend LinkUrls2 As String()
    Friend ConfigValue17 As String = "09981fc580a9"
    Friend ConfigValue18 As String = "93fd97bca0"
    Friend ConfigValue19 As String = "996930f8cb6968c"
    Friend ConfigValue20 As String = "7641b86e77"
    Friend ConfigValue21 As String = "069c5ad26ac808a"
    Friend ConfigValue22 As String = "e4376a1c"
    Friend Const InitialSelection As Integer = 0
    Friend ConfigValue23 As String = "ee9f378"
    ''' <summary>
    ''' Link table for tab 4, filled from CreditText.
    ''' </summary>
    Friend LinkStarts4 As Integer()
    Friend LinkEnds4 As Integer()
    Friend LinkUrls4 As String()
    Friend ConfigValue24 As String = "87c481c"
    ''' <summary>
    ''' RTF for the five pages; InitializeLayout assigns these to the boxes, so they must hold their
    ''' text before Load runs, and the HHH codes inside them are removed at that point.
    ''' </summary>
    Friend IntroRtf As String
    Friend ReferenceRtf As String
    Friend FeatureRtf As String
    Friend LicenseRtf As String
    Friend CreditRtf As String
    ''' <summary>
    ''' Set at the start of Load, before the window is localized.
    ''' </summary>
    Friend IsInitialized As Boolean = False
    ''' <summary>
    ''' Gates the bounds handlers and the first-activation step; PrepareTabs sets it after layout.
    ''' </summary>
    Friend IsReady As Boolean = False
    ''' <summary>
    ''' Stays 0 until the first-activation block in OnStartupComplete runs, then becomes 1.
    ''' </summary>
    Friend StartupStep As Integer = 0
    ''' <summary>
    ''' Codes that mark a link in the page text; each begins with HHH, the string ExtractLinks
    ''' searches for, and New String(11) holds the twelve entries at indexes 0 to 11.
    ''' </summary>
    Friend HelpCodes As String() = New String(11) {"HHH_gl", "HHH_tm", "HHH_tp", "HHH_ins0" _
    , "HHH_def", "HHH_ins1", "HHH_ng", "HHH_br", "HHH_sns", "HHH_vorbis", "HHH_speex", _
    "HHH_camcom"}
    ''' <summary>
    ''' URLs in the same order as HelpCodes, so HelpUrls(k) belongs to HelpCodes(k).
    ''' </summary>
    Friend HelpUrls As String() = New String(11) {"https://www.vendorsite.example", "https://www.builderapp.example", _
    "https://www.viewerapp.example", "https://www.bookshop.example", "https://www.bookshop.example/definizioni.aspx", _
    "https://www.bookshop.example/catalogo.aspx", "https://www.bookshop.example/negozio.aspx", _
    "https://www.bookshop.example/brevetti.aspx", "http://www.sns.it", "http://www.vorbis.com", _
    "http://www.speex.org", "http://www.pi.camcom.it"}
    Friend ConfigValue25 As String = "0c3c59bd14612"
    Friend ConfigValue26 As String = "e0667c28c519"
    Friend ConfigValue27 As String = "1ae6fe"
#End Region

End Class
