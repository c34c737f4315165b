''' <summary>
''' Gives the player form a side panel of six toolbars whose buttons open the prerequisites,
''' suggestions, plain and explained facilitation, solution and procedure views. Load disables the
''' form and shows a wait cursor, localizes it, then PreparePalette lays out the bars, sets button
''' states and runs the first activation. That activation enables the form, selects the first
''' enabled bar and moves the form to GameBoard.PanelBounds. Focus and hover handlers keep
''' _activeControl and _lastClickedControl current, and FocusAnimator and PaintControlHighlight read
''' both. Mouse entry and clicks return focus to the player form.
''' </summary>
Friend Class NavigationForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    Friend Const NoneValue As Integer = 0
    ''' <summary>
    ''' Stays 0 until the first activation after _isReady is set, then becomes 1. OnFormActivated
    ''' uses it so the enabling, bar selection and positioning run only once.
    ''' </summary>
    Friend _navigationState As Integer = 0
    Friend Const SolutionIndex As Integer = 8
    Friend _isNavigating As Boolean = False
    Friend Const SuggestionIndex As Integer = 2
    ''' <summary>
    ''' Set by PreparePalette. Until then OnFormActivated does nothing, so Activated events during
    ''' Load are ignored.
    ''' </summary>
    Friend _isReady As Boolean = False
    Friend Const DefaultIndex As Integer = 2
    Friend Const ProcedureIndex As Integer = 8
    Friend Const PlainFacilitationIndex As Integer = 4
    Friend Const ProcedureImageIndex As Integer = 10
    ''' <summary>
    ''' Holds the bar under the mouse, not a clicked control. It is set on a bar's MouseEnter and
    ''' cleared on its MouseLeave.
    ''' </summary>
    Friend _lastClickedControl As System.Windows.Forms.Control
    Friend Const ExplainedFacilitationIndex As Integer = 6
    ''' <summary>
    ''' These constants match the base image indices 0 to 10 that AnimateControlFocus and
    ''' UpdateButtonEnabledState write as literals. Those methods do not read them, so a change here
    ''' does not reach them.
    ''' </summary>
    Friend Const PrerequisitesIndex As Integer = 0
    Friend Const DisabledOffset As Integer = 6
    Friend Const LastImageIndex As Integer = 10
    ''' <summary>
    ''' Holds the bar with keyboard focus. It is set on GotFocus and cleared on LostFocus.
    ''' </summary>
    Friend _activeControl As System.Windows.Forms.Control
    Friend Const ExplainedImageOffset As Integer = 4

    Friend Sub OnToolBarMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrerequisitesBar.MouseLeave, SuggestionsBar.MouseLeave, PlainFacilitationBar.MouseLeave, SolutionBar.MouseLeave, ProcedureBar.MouseLeave, ExplainedFacilitationBar.MouseLeave
        Dim target As System.Windows.Forms.Control
        target = CType(sender, System.Windows.Forms.Control)
        ' The hover reference is cleared before the animation call, so FocusAnimator sees that no
        ' bar is hovered.
        _lastClickedControl = Nothing
        FocusAnimator.Animate(4, target, _lastClickedControl, _activeControl)
        StatusDisplay.UpdateStatus()
    End Sub

    Friend Sub OnFormPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Sender is the form itself, so only highlights for controls placed directly on the form
        ' are drawn.
        PaintControlHighlight(e.Graphics, CType(sender, System.Windows.Forms.Control))
    End Sub

    Friend Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Shortcuts get the key first; KeyPreview, set in SetupForm, lets the form see keys before
        ' the focused bar does. A handled key stops here.
        Session.Shortcuts.HandleKeyDown(e)
        If e.Handled Then
            Return
        End If
        ' GetType() Is matches ToolBar exactly, so a subclass of ToolBar would not count. Enter on
        ' a focused bar re-activates the form and reselects that bar.
        If _activeControl IsNot Nothing AndAlso _activeControl.GetType() Is GetType(System.Windows.Forms.ToolBar) AndAlso e.KeyCode = System.Windows.Forms.Keys.Return Then
            Activate()
            _activeControl.Select()
        End If
    End Sub

    Friend Sub CenterToolBars()
        Dim offset As Integer
        CanvasTools.HarmonizeToolBars(New System.Windows.Forms.ToolBar() {PrerequisitesBar, SuggestionsBar, PlainFacilitationBar, ExplainedFacilitationBar, SolutionBar, ProcedureBar})
        ' Every bar is centred using PrerequisitesBar's width, so all six end up centred only if
        ' HarmonizeToolBars leaves them at one width, that of the widest button.
        offset = (ClientSize.Width - PrerequisitesBar.Width) \ 2
        PrerequisitesBar.Left = offset
        SuggestionsBar.Left = offset
        PlainFacilitationBar.Left = offset
        ExplainedFacilitationBar.Left = offset
        SolutionBar.Left = offset
        ProcedureBar.Left = offset
    End Sub

    ''' <summary>
    ''' Any control other than the six bars leaves imageIndex at 0, the Prerequisites image.
    ''' FindControlAt can pass such a control.
    ''' </summary>
    Friend Sub AnimateControlFocus(ByVal target As System.Windows.Forms.Control)
        Dim imageIndex As Integer
        If target Is PrerequisitesBar Then
            imageIndex = 0
        ElseIf target Is SuggestionsBar Then
            imageIndex = 2
        ElseIf target Is PlainFacilitationBar Then
            imageIndex = 4
        ElseIf target Is ExplainedFacilitationBar Then
            imageIndex = 6
        ElseIf target Is SolutionBar Then
            imageIndex = 8
        ElseIf target Is ProcedureBar Then
            imageIndex = 10
        End If
        ' A disabled bar uses the odd image after its base. For example, a disabled SolutionBar
        ' gets 8 + 1 = 9.
        If Not target.Enabled Then
            imageIndex += 1
        End If
        SkinManager.Current.ApplyImage(target, 1, False, 50, imageIndex)
    End Sub

    Friend Sub OnToolBarMouseEnterSelect(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter, PrerequisitesBar.MouseEnter, SuggestionsBar.MouseEnter, PlainFacilitationBar.MouseEnter, SolutionBar.MouseEnter, ProcedureBar.MouseEnter, ExplainedFacilitationBar.MouseEnter
        ' In view mode 3 the page box at GameBoard.CurrentBoxIndex takes focus; in any other mode
        ' the view host does. The two Ifs test the same value, so only one branch runs.
        If GameBoard.ViewMode <> 3 Then
            FormRegistry.PlayerForm.ViewHost.Select()
        End If
        If GameBoard.ViewMode = 3 Then
            FormRegistry.PlayerForm.PageBoxes(GameBoard.CurrentBoxIndex).Select()
        End If
    End Sub

    Friend Sub OnToolBarMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PrerequisitesBar.MouseDown, SuggestionsBar.MouseDown, PlainFacilitationBar.MouseDown, SolutionBar.MouseDown, ProcedureBar.MouseDown, ExplainedFacilitationBar.MouseDown
        ' Selecting the bar gives it focus, which raises OnToolBarGotFocus.
        CType(sender, System.Windows.Forms.ToolBar).Select()
    End Sub

    Friend Sub OnMouseEnterActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        RefreshView.Apply(True, True, True)
    End Sub

    Friend Sub ResetNavigation()
        SkinManager.Current.ResetStatus()
    End Sub

    ''' <summary>
    ''' An enabled button gets baseIndex and a disabled one gets baseIndex + 1; base 4 disabled
    ''' gives 5. ImageIndex is assigned only when it would change.
    ''' </summary>
    Friend Sub UpdateButtonImage(ByVal button As System.Windows.Forms.ToolBarButton, ByVal baseIndex As Integer)
        Dim imageIndex As Integer
        If button.Enabled Then
            imageIndex = baseIndex
        Else
            imageIndex = baseIndex + 1
        End If
        If button.ImageIndex <> imageIndex Then
            button.ImageIndex = imageIndex
        End If
    End Sub

    Friend Sub OnToolBarGotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrerequisitesBar.GotFocus, SuggestionsBar.GotFocus, PlainFacilitationBar.GotFocus, SolutionBar.GotFocus, ProcedureBar.GotFocus, ExplainedFacilitationBar.GotFocus
        Dim target As System.Windows.Forms.Control
        target = CType(sender, System.Windows.Forms.Control)
        ' _activeControl is set before Animate, so FocusAnimator receives the newly focused bar.
        _activeControl = target
        FocusAnimator.Animate(1, target, _lastClickedControl, _activeControl)
        MediaUtilities.ProcessFrame(False)
        ' Logs the form and bar names as "FormName-BarName".
        ActivityLog.Record(Me.Name & "-" & target.Name)
    End Sub

    Friend Sub OnToolBarLostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrerequisitesBar.LostFocus, SuggestionsBar.LostFocus, PlainFacilitationBar.LostFocus, SolutionBar.LostFocus, ProcedureBar.LostFocus, ExplainedFacilitationBar.LostFocus
        Dim target As System.Windows.Forms.Control
        target = CType(sender, System.Windows.Forms.Control)
        ' Cleared before Animate, so the animation sees no focused bar.
        _activeControl = Nothing
        FocusAnimator.Animate(2, target, _lastClickedControl, _activeControl)
        ResetFormLayout.Apply()
    End Sub

    Friend Sub SetupForm()
        Dim ctl As System.Windows.Forms.Control
        BackColor = ThemeColors.Background
        KeyPreview = True
        ' With AutoSize off, each toolbar keeps the width HarmonizeToolBars gives it instead of
        ' resizing to its content. The designer's FixedSingle border is replaced here.
        For i As Integer = 0 To Me.Controls.Count - 1
            ctl = Me.Controls(i)
            ' Exact type match, as in OnFormKeyDown.
            If ctl.GetType() Is GetType(System.Windows.Forms.ToolBar) Then
                With CType(ctl, System.Windows.Forms.ToolBar)
                    .BorderStyle = System.Windows.Forms.BorderStyle.None
                    .AutoSize = False
                End With
            End If
        Next
        CenterToolBars()
        CenterToolBars()
        ' Every child control becomes a tab stop, whatever the designer set.
        For Each ctl In Me.Controls
            ctl.TabStop = True
        Next
        ' The panel origin is 4 pixels right of the view host's right edge and 5 pixels above its
        ' top, converted to screen coordinates. OnFormActivated later moves the form to this
        ' location.
        GameBoard.PanelBounds.Location = FormRegistry.PlayerForm.PointToScreen(New System.Drawing.Point(FormRegistry.PlayerForm.ViewHost.Right + 4, FormRegistry.PlayerForm.ViewHost.Top - 4 - 1))
        ScreenFitter.FitToScreen(2, 4, Me, GameBoard.PanelBounds)
    End Sub

    Friend Sub UpdateCaption()
        UpdateButtonEnabledState()
        ' The caption is rebuilt from the saved Session.SolutionCaption rather than the current
        ' Text. Repeated calls therefore do not stack the progress text.
        SolutionButton.Text = Session.SolutionCaption & TrackTimeline.FormatProgress()
    End Sub

    Friend Sub OnFormMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' e.X and e.Y are form client coordinates, the same space as the Bounds of the form's
        ' child controls.
        FindControlAt(Me.Controls, e.X, e.Y)
    End Sub

    Friend Sub OnToolBarMouseEnterHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrerequisitesBar.MouseEnter, SuggestionsBar.MouseEnter, PlainFacilitationBar.MouseEnter, SolutionBar.MouseEnter, ProcedureBar.MouseEnter, ExplainedFacilitationBar.MouseEnter
        Dim target As System.Windows.Forms.Control
        target = CType(sender, System.Windows.Forms.Control)
        ' Records the hovered bar before Animate so it is passed as the hover target.
        _lastClickedControl = target
        FocusAnimator.Animate(3, target, _lastClickedControl, _activeControl)
        MediaUtilities.ProcessFrame(False)
        HoverFeedback.Notify()
    End Sub

    Friend Sub OnFormDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        MediaUtilities.ProcessFrame(True)
    End Sub

    Friend Sub UpdateButtonEnabledState()
        ' Options 49 to 54 map in order to Prerequisites, Suggestions, Plain, Explained, Solution
        ' and Procedure.
        PrerequisitesButton.Enabled = ColorPalette.Options(49)
        SuggestionsButton.Enabled = ColorPalette.Options(50)
        PlainFacilitationButton.Enabled = ColorPalette.Options(51)
        ExplainedFacilitationButton.Enabled = ColorPalette.Options(52)
        SolutionButton.Enabled = ColorPalette.Options(53)
        ProcedureButton.Enabled = ColorPalette.Options(54)
        ' Runs after the Enabled assignments because UpdateButtonImage reads button.Enabled to
        ' choose the image.
        UpdateButtonImage(PrerequisitesButton, 0)
        UpdateButtonImage(SuggestionsButton, 2)
        UpdateButtonImage(PlainFacilitationButton, 4)
        UpdateButtonImage(ExplainedFacilitationButton, 6)
        UpdateButtonImage(SolutionButton, 8)
        UpdateButtonImage(ProcedureButton, 10)
        ' The bars follow their buttons. A disabled bar is skipped by OnFormActivated's selection
        ' and gets its odd image in AnimateControlFocus.
        PrerequisitesBar.Enabled = ColorPalette.Options(49)
        SuggestionsBar.Enabled = ColorPalette.Options(50)
        PlainFacilitationBar.Enabled = ColorPalette.Options(51)
        ExplainedFacilitationBar.Enabled = ColorPalette.Options(52)
        SolutionBar.Enabled = ColorPalette.Options(53)
        ProcedureBar.Enabled = ColorPalette.Options(54)
    End Sub

    Friend Sub OnToolBarSelect(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click, PrerequisitesBar.Click, SuggestionsBar.Click, PlainFacilitationBar.Click, SolutionBar.Click, ProcedureBar.Click, ExplainedFacilitationBar.Click
        If GameBoard.ViewMode <> 3 Then
            FormRegistry.PlayerForm.ViewHost.Select()
        End If
        If GameBoard.ViewMode = 3 Then
            FormRegistry.PlayerForm.PageBoxes(GameBoard.CurrentBoxIndex).Select()
        End If
    End Sub

    Friend Sub OnToolBarMouseEnterFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrerequisitesBar.MouseEnter, SuggestionsBar.MouseEnter, PlainFacilitationBar.MouseEnter, SolutionBar.MouseEnter, ProcedureBar.MouseEnter, ExplainedFacilitationBar.MouseEnter
        RefreshView.Apply(True, True, True)
        AnimateControlFocus(CType(sender, System.Windows.Forms.Control))
    End Sub

    Friend Sub OnToolBarMouseLeaveBack(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        ResetNavigation()
    End Sub

    Friend Sub OnToolBarButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles PrerequisitesBar.ButtonClick, SuggestionsBar.ButtonClick, PlainFacilitationBar.ButtonClick, SolutionBar.ButtonClick, ProcedureBar.ButtonClick, ExplainedFacilitationBar.ButtonClick
        ' Each button is a distinct object, so at most one of the following branches runs per
        ' click.
        MediaUtilities.ProcessFrame(False)
        If e.Button Is PrerequisitesButton Then
            PrerequisitesPanel.Open()
        End If
        If e.Button Is SuggestionsButton Then
            LineBuffer.OpenSuggestion()
        End If
        If e.Button Is PlainFacilitationButton Then
            FacilitationPanel.Open()
        End If
        If e.Button Is ExplainedFacilitationButton Then
            LayerRenderer.OpenExplanation()
        End If
        If e.Button Is SolutionButton Then
            MediaTools.OpenSolution()
        End If
        If e.Button Is ProcedureButton Then
            ProcedurePanel.Open()
        End If
    End Sub

    Friend Sub PaintControlHighlight(ByVal g As System.Drawing.Graphics, ByVal container As System.Windows.Forms.Control)
        ' A bar that is both focused and hovered is drawn twice, first with style 1 and then with
        ' style 2.
        If _activeControl IsNot Nothing AndAlso _activeControl.Parent Is container Then
            HighlightPainter.Draw(1, g, _activeControl, _activeControl)
        End If
        If _lastClickedControl IsNot Nothing AndAlso _lastClickedControl.Parent Is container Then
            HighlightPainter.Draw(2, g, _lastClickedControl, _activeControl)
        End If
    End Sub

    Friend Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MediaUtilities.ApplyOffset()
        ' The form stays disabled with a wait cursor until the first ready activation re-enables
        ' it.
        Me.Enabled = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        _isNavigating = True
        ' Localization runs before PreparePalette, so the Solution caption it saves is already
        ' localized.
        LanguageHolder.Language.LocalizeWindow(Me)
        PreparePalette()
    End Sub

    ''' <summary>
    ''' What Load does after the language step: layout, button states and the first activation.
    ''' </summary>
    Friend Sub PreparePalette()
        ' The Solution caption the language step gave is kept; UpdateCaption puts the page
        ' progress after it.
        Session.SolutionCaption = SolutionButton.Text
        SetupForm()
        UpdateCaption()
        ' _isReady must be true before the direct call, or OnFormActivated would return without
        ' doing anything.
        _isReady = True
        ' Calling the handler directly runs the first-activation branch now rather than waiting
        ' for the next Activated event.
        OnFormActivated(Nothing, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Each button is hidden and shown again, so all six end Visible = True whatever their prior
    ''' state.
    ''' </summary>
    Friend Sub ResetButtonVisibility()
        With PrerequisitesButton
            .Visible = False
            .Visible = True
        End With
        With SuggestionsButton
            .Visible = False
            .Visible = True
        End With
        With PlainFacilitationButton
            .Visible = False
            .Visible = True
        End With
        With ExplainedFacilitationButton
            .Visible = False
            .Visible = True
        End With
        With SolutionButton
            .Visible = False
            .Visible = True
        End With
        With ProcedureButton
            .Visible = False
            .Visible = True
        End With
    End Sub

    Friend Sub OnFormActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If _isReady Then
            ' First ready activation: the form is enabled unless GameBoard.IsLocked, the cursor is
            ' restored and button states are refreshed.
            If _navigationState = 0 Then
                _navigationState = 1
                Me.Enabled = Not GameBoard.IsLocked
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                UpdateCaption()
                ' Selects the first enabled bar in top-to-bottom order, which raises its GotFocus.
                ' If all six are disabled, no bar is selected.
                If PrerequisitesBar.Enabled Then
                    PrerequisitesBar.Select()
                ElseIf SuggestionsBar.Enabled Then
                    SuggestionsBar.Select()
                ElseIf PlainFacilitationBar.Enabled Then
                    PlainFacilitationBar.Select()
                ElseIf ExplainedFacilitationBar.Enabled Then
                    ExplainedFacilitationBar.Select()
                ElseIf SolutionBar.Enabled Then
                    SolutionBar.Select()
                ElseIf ProcedureBar.Enabled Then
                    ProcedureBar.Select()
                End If
                DesktopLocation = GameBoard.PanelBounds.Location
                Return
            End If
            ' On later activations, if the pointer is outside the client area, focus goes back to
            ' the player form. An activation with the pointer inside keeps focus here.
            If Not Me.ClientRectangle.Contains(Me.PointToClient(System.Windows.Forms.Cursor.Position)) Then
                If GameBoard.ViewMode <> 3 Then
                    FormRegistry.PlayerForm.ViewHost.Select()
                End If
                If GameBoard.ViewMode = 3 Then
                    FormRegistry.PlayerForm.PageBoxes(GameBoard.CurrentBoxIndex).Select()
                End If
                Return
            End If
        End If
    End Sub

    Friend Sub FindControlAt(ByVal controls As System.Windows.Forms.Control.ControlCollection, ByVal x As Integer, ByVal y As Integer)
        ' Controls are checked in collection order, and the first visible one whose bounds contain
        ' the point wins. An empty collection or no hit falls through to ResetNavigation.
        For Each ctl As System.Windows.Forms.Control In controls
            If ctl.Visible Then
                If ctl.Bounds.Contains(x, y) Then
                    AnimateControlFocus(ctl)
                    Return
                End If
            End If
        Next
        ResetNavigation()
    End Sub

    Friend Sub OnToolBarMouseLeaveReset(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrerequisitesBar.MouseLeave, SuggestionsBar.MouseLeave, PlainFacilitationBar.MouseLeave, SolutionBar.MouseLeave, ProcedureBar.MouseLeave, ExplainedFacilitationBar.MouseLeave
        ResetNavigation()
    End Sub
End Class
