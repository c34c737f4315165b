''' <summary>
''' The two palettes beside the player window, created with the windows: the symbol palette
''' (DocumentForms.ConfirmForm) left of the player's view and the hint palette
''' (NavigationHolder.Navigation) right of it. The player's session shows them, owned by the
''' player, so they stay above it and close with it.
''' </summary>
Friend Module PaletteWindows
    Friend Sub ShowBesidePlayer()
        DocumentForms.ConfirmForm.Show(FormRegistry.PlayerForm)
        NavigationHolder.Navigation.Show(FormRegistry.PlayerForm)
        AddHandler FormRegistry.PlayerForm.VisibleChanged, AddressOf FollowPlayer
    End Sub

    ''' <summary>
    ''' The palettes are seen only with the player: hidden when the session hides it, shown again
    ''' when it comes back.
    ''' </summary>
    Friend Sub FollowPlayer(ByVal sender As Object, ByVal e As System.EventArgs)
        DocumentForms.ConfirmForm.Visible = FormRegistry.PlayerForm.Visible
        NavigationHolder.Navigation.Visible = FormRegistry.PlayerForm.Visible
    End Sub
End Module
