' Rebuilds the window and tray title from the title label and options, and toggles the side panel
' either by scrolling its list into place or by hiding, relaying out and repainting it.
Imports System.IO

Module PanelHelpers
    Friend Sub UpdateTitleText()
        Dim title As String = MainHost.Main.TitleLabel.Text

        If TitleOptions.ShowFileName Then
            ' E.g. title Main and file song.mp3 give Main / song.
            title = title & " / " & Path.GetFileNameWithoutExtension(ClipLimits.CurrentFile)
        End If

        If DeviceOptions.ShowDeviceName Then
            title = title & " / " & ScreenLayout.DeviceName.TrimEnd()
        End If

        MainHost.Main.Text = title
        TrayState.TrayIcon.Text = title
    End Sub

    Friend Sub ToggleSidePanel()
        If Not SidePanelOptions.IsDocked AndAlso Not OpenForms.SidePanel.Visible Then
            With OpenForms.SidePanel
                ' AutoScrollPosition reads back negative, so subtracting adds the current scroll
                ' offset: Top 40 scrolled 100 gives 140.
                .ScrollPanel.AutoScrollPosition = New Point(0, .ItemList.Top - .ScrollPanel.AutoScrollPosition.Y)
            End With
            MainWindowLauncher.UpdateToolbarState()
        ElseIf (Not SidePanelOptions.IsDocked AndAlso OpenForms.SidePanel.Visible) OrElse SidePanelOptions.IsDocked Then
            ControlHelpers.PrepareControl(OpenForms.SidePanel.ItemList)
            OpenForms.SidePanel.ItemList.Visible = False

            If Not RegionPainter.IsBusy Then
                LayoutManager.Rebuild()
            End If

            UiTimers.Wait(200)

            If Not RegionPainter.IsBusy Then
                RepaintHelpers.Invalidate(True)
            End If

            OpenForms.SidePanel.ItemList.Visible = True
        End If
    End Sub
End Module
