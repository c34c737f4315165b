Friend Class ConfirmDialog

#Region "Declarations"

    Friend _valueSlot01 As String = "493ea"

    Friend _isBusy As Boolean = False

    Friend _valueSlot02 As String = "1cf42dd0"

    Friend _hasLoaded As Boolean = False

    Friend _valueSlot03 As String = "4bbd25e46"

    Friend _valueSlot04 As String = "1282"

    Friend _valueSlot05 As String = "33347d4406c009c"
    Friend _valueSlot06 As String = "d92401b67acbd"
    Friend _valueSlot07 As String = "7e1ebc08577"
    Friend _valueSlot08 As String = "9e8fe4319c24"
    Friend _valueSlot09 As String = "ec995159b5a"
    Friend _valueSlot10 As String = "2f776df7459"
    Friend _valueSlot11 As String = "e6980a94f771821"

    Friend _activationStage As Integer = 0
    Friend _valueSlot12 As String = "1dc130c9e"
    Friend _valueSlot13 As String = "4f8ffbbd90"
    Friend _valueSlot14 As String = "b2d9a893d85d38"
    Friend _valueSlot15 As String = "d753bc45bd0784"
    Friend _valueSlot16 As String = "9aadf9"
    Friend _valueSlot17 As String = "b8ae1771fe19ee"
    Friend _valueSlot18 As String = "e76fe9c"
    Friend _valueSlot19 As String = "f79437472bff543"

    Friend _valueSlot20 As String = "0245"
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Event Handlers"

    Friend Sub ConfirmDialog_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged

        HitCounter.HitCount = HitCounter.HitCount + 1
        ResizeCounter.ResizeValue = ResizeCounter.ResizeValue + 1

    End Sub

    ' Centers the dialog over the main form's content area
    Friend Sub ApplyLayout()

        Dim area As System.Drawing.Rectangle
        Dim x As Integer
        Dim y As Integer

        Dim layoutCount As Integer = ScreenLayout.LayoutCount
        Dim frameValue As Single = FrameCounter.FrameValue
        ScreenLayout.LayoutCount = layoutCount + 1
        FrameCounter.FrameValue = frameValue + 1
        HitCounter.HitCount = layoutCount + CInt(frameValue)

        BackColor = _
        ThemeColors.Background

        area = _
        MainHost.Main.RectangleToScreen(MainHost.Main.ContentArea.Bounds)


        x = area.Left + (area.Width - Width) \ 2
        y = area.Top + (area.Height - Height) \ 2
        Location = New System.Drawing.Point(x, y)

        NoButton.BackColor = SecondaryColors.ButtonBack
        YesButton.BackColor = PrimaryColors.ButtonBack

    End Sub

    Friend Sub ConfirmDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SizeColumns.LoadCount = SizeColumns.LoadCount + 1
        Enabled = False
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        _isBusy = True

        LanguageHolder.Language.LocalizeWindow(Me)

        PrepareDialog()

    End Sub

    ''' <summary>
    ''' What Load does after the language step: placement, colours and the first activation.
    ''' </summary>
    Friend Sub PrepareDialog()

        ApplyLayout()

        Me._hasLoaded = True
        ConfirmDialog_Activated(Nothing, New EventArgs)

    End Sub

    Friend Sub ConfirmDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        DialogHost.Release()

        PageState.CloseCount = PageState.CloseCount + 1

    End Sub

    Friend Sub ConfirmDialog_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate

        CallCounter.DeactivateCount += 1

        MediaUtilities.ProcessFrame(False)

    End Sub

    Friend Sub YesButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles YesButton.Click

        DialogResult = DialogResult.Yes
        Close()

    End Sub

    Friend Sub ConfirmDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        HitCounter.HitCount = HitCounter.HitCount + 1
        FloatDefaults.ActivateValue = FloatDefaults.ActivateValue + 1

        If _hasLoaded Then
            If _activationStage = 0 Then
                _activationStage = 1
                Enabled = True
                System.Windows.Forms.Cursor.Current = Cursors.Default
                YesButton.Select()
            End If

        End If
    End Sub

    Friend Sub ConfirmDialog_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
    End Sub

    Friend Sub NoButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NoButton.Click

        DisplayConfig.ClickCount = DisplayConfig.ClickCount + 1

        DialogResult = DialogResult.No
        Close()

    End Sub


#End Region

End Class
