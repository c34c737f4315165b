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
    End Sub
End Module
