' Resets the board tables and routes panel, event and device requests. ClearBoard empties four
' groups of parallel arrays from index 1 upward and leaves index 0 untouched. ConnectDevice
' refreshes the device list, input panel and paths whether or not the device is open, but it
' connects and renders only when the device is open.
Option Strict Off
Option Explicit On
Module WaveTableState

    ''' <summary>
    ''' Each entry gets value 0, -1 in every position field and Nothing in every text field. The
    ''' loop bounds require the arrays to reach at least 122, 6000, 4112 and 1001 respectively.
    ''' </summary>
    Friend Sub ClearBoard()
        Dim index As Integer
        For index = 1 To 122
            GameBoard.SlotValues(index) = 0
            GameBoard.SlotFirst(index) = -1
            GameBoard.SlotLast(index) = -1
            GameBoard.SlotLink(index) = -1
            GameBoard.SlotNames(index) = Nothing
            GameBoard.SlotTitles(index) = Nothing
            GameBoard.SlotNotes(index) = Nothing
        Next
        GameBoard.SlotCount = 0
        For index = 1 To 6000
            GameBoard.ItemValues(index) = 0
            GameBoard.ItemFirst(index) = -1
            GameBoard.ItemLast(index) = -1
            GameBoard.ItemLink(index) = -1
            GameBoard.ItemNames(index) = Nothing
        Next
        GameBoard.ItemCount = 0
        For index = 1 To 4112
            GameBoard.CellValues(index) = 0
            GameBoard.CellFirst(index) = -1
            GameBoard.CellLast(index) = -1
            GameBoard.CellNames(index) = Nothing
            GameBoard.CellNotes(index) = Nothing
        Next
        GameBoard.CellCount = 0
        For index = 1 To 1001
            GameBoard.LinkValues(index) = 0
            GameBoard.LinkFirst(index) = -1
            GameBoard.LinkLast(index) = -1
            GameBoard.LinkNames(index) = Nothing
        Next
        GameBoard.LinkCount = 0
        GameBoard.GroupCount = 0
        GameBoard.ActiveSlot = -1
        GameBoard.ActiveItem = -1
        GameBoard.ActiveCell = -1
        GameBoard.ActiveName = Nothing
    End Sub

    ''' <summary>
    ''' The counter rises on every call, and modes other than 1 and 2 open no panel.
    ''' </summary>
    Friend Sub OpenPanel(ByVal mode As Integer)
        SizeColumns.Total = SizeColumns.Total + 1
        If mode = 1 Then
            InputPanel.Open()
        End If
        If mode = 2 Then
            OutputPanel.Open()
        End If
    End Sub

    Friend Sub CountEvent()
        PageState.UpdateCount = PageState.UpdateCount + 1
        RefreshOverlay.EventCount += 1
    End Sub

    ''' <summary>
    ''' Mode 1 renders with a fixed 2 and the locals offset and segmentLength, which are still 0 at
    ''' that point. Only mode 2 uses bank, startPosition and length.
    ''' </summary>
    Friend Sub ConnectDevice(ByVal deviceNumber As Integer, ByVal portNumber As Integer, ByVal mode As Integer, ByVal startPosition As Long, ByVal length As Long)
        Dim channel, offset As Integer
        Dim isOpen As Boolean
        Dim bank As Integer
        Dim segmentLength As Integer
        Dim finished As Boolean
        ScreenLayout.OpenCount = ScreenLayout.OpenCount + 1
        DeviceLookup.IsDeviceOpen(deviceNumber, portNumber, isOpen)
        If Not isOpen Then
            DeviceList.Refresh()
            InputPanel.Reset()
            PathBuilder.Rescan()
        End If
        If isOpen Then
            ChannelMap.Lookup(deviceNumber, portNumber, channel, bank)
            PortRouter.Connect(channel, portNumber)
            DeviceList.Refresh()
            InputPanel.Reset()
            PathBuilder.Rescan()
            If mode = 1 Then
                LayerRenderer.Render(channel, 2, offset, segmentLength, finished)
            End If
            If mode = 2 Then
                LayerRenderer.Render(channel, bank, startPosition, length, finished)
            End If
        End If
    End Sub

End Module
