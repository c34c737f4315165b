' Colours of the windows and their buttons; the skin may replace them.

Partial Friend Module ThemeColors
    ''' <summary>
    ''' Background of the program's windows (player, tool windows, dialogs, page tour).
    ''' </summary>
    Friend Background As Color = SystemColors.Control
End Module

Friend Module PrimaryColors
    ''' <summary>
    ''' The main button of a dialog (Yes, Exit).
    ''' </summary>
    Friend ButtonBack As Color = SystemColors.Control
End Module

Friend Module SecondaryColors
    Friend ButtonBack As Color = SystemColors.Control
End Module

Friend Module DisabledColors
    Friend Button As Color = SystemColors.ControlDark
End Module

Friend Module ActiveColors
    Friend PreviousButton As Color = SystemColors.Control
End Module

Friend Module NavigationColors
    Friend NextButton As Color = SystemColors.Control
    Friend CloseButton As Color = SystemColors.Control
End Module

Friend Module PanelColors
    Friend Background As Color = SystemColors.Info
End Module

''' <summary>
''' The ring around the explained area on the first page of the tour.
''' </summary>
Friend Module IntroColors
    Friend Highlight As Color = SystemColors.Highlight
End Module

''' <summary>
''' The ring around the explained area on the later pages of the tour.
''' </summary>
Friend Module StepColors
    Friend Highlight As Color = SystemColors.HotTrack
End Module
