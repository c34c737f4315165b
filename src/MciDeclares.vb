' MCI, wave-out and timer entry points, and the device state the page playback loop reads.

Friend Module MciData
    ''' <summary>
    ''' The MCI_STATUS block GetDeviceStatus fills: Item in, ReturnValue out.
    ''' </summary>
    Friend StatusParams As MciCommands.StatusParams
End Module

Friend Module NativeMethods
    ''' <summary>
    ''' Writes the text of an MCI error code into the preallocated errorText buffer; nonzero on
    ''' success.
    ''' </summary>
    Friend Declare Function mciGetErrorString Lib "winmm.dll" Alias "mciGetErrorStringA" (ByVal errorCode As Integer, ByVal errorText As String, ByVal length As Integer) As Integer
    ''' <summary>
    ''' MCI_OPEN of a file (MCI_OPEN_ELEMENT); wDeviceID receives the new device. 0 means success.
    ''' </summary>
    Friend Declare Function mciSendCommandOpen Lib "winmm.dll" Alias "mciSendCommandA" (ByVal deviceId As Integer, ByVal myMessage As Integer, ByVal Param1 As Integer, ByRef Param2 As MciCommands.OpenParams) As Integer
End Module

Friend Module WaveApi
    ''' <summary>
    ''' Number of wave-out devices; 0 when there is none.
    ''' </summary>
    Friend Declare Function waveOutGetNumDevs Lib "winmm.dll" () As Integer
    Friend DeviceName As String
End Module

Friend Module HighResTimer
    ''' <summary>
    ''' The performance counter, in the ticks per second that QueryPerformanceFrequency gives.
    ''' </summary>
    Friend Declare Function QueryCounter Lib "kernel32" Alias "QueryPerformanceCounter" (ByRef count As Long) As Integer
End Module

''' <summary>
''' Declared at namespace level so that MciErrors.Report binds here rather than to the
''' MciStatusGlobals.MciErrors text table.
''' </summary>
Friend Module MciErrors
    ''' <summary>
    ''' Shows the error text of a failed MCI command; the device, if any, is stopped.
    ''' </summary>
    Friend Sub Report(ByVal deviceId As Integer, ByVal command As String, ByVal errorCode As Integer)
        Dim message As String = Nothing
        MediaUtilities.SendMediaCommand(deviceId, command, errorCode, message)
        MsgBox(message, MsgBoxStyle.Exclamation)
    End Sub
End Module

Friend Module AudioDevice
    Friend Target As Integer
End Module

Friend Module AudioFormat
    Friend FormatType As Integer
    ''' <summary>
    ''' Bytes per sample frame of the recording.
    ''' </summary>
    Friend BlockAlign As Integer
End Module

Friend Module MediaState
    Friend CommandNames(10) As String
    Friend AudioPosition As Integer

    Friend Sub Reset()
        AudioPosition = 0
    End Sub
End Module

Friend Module AudioMarks
    Friend ShownPosition As Integer
End Module

Friend Module PlaybackClock
    Friend LastTicks As Long
    Friend ActiveRegion As Integer
End Module

Friend Module LoopClock
    Friend NowTicks As Long
End Module
