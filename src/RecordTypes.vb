Imports System.Runtime.InteropServices

''' <summary>
''' Records read from the lesson files and kept in the global tables.
''' </summary>
Namespace PieceTypes

    Friend Structure PieceRecord
    End Structure

    Friend Structure ColorRecord
    End Structure

    Friend Structure TrackRecord
        Friend Title As String
        Friend Caption As String
        Friend Description As String
        Friend OptionByte As Byte
        Friend Selected As Boolean
        Friend Completed As Boolean
        Friend IsVisible As Boolean
        Friend IsEnabled As Boolean
        Friend Score As Integer
        Friend HeaderValue1 As Integer
        Friend HeaderValue2 As Integer
        Friend HeaderValue3 As Integer
        Friend HeaderValue4 As Integer
        Friend Format As Integer
        Friend Duration As Integer
        Friend Kind As Integer
        Friend Mode As Integer
        Friend TextColor As Color
        Friend BackColor As Color
        Friend ForeColor As Color
        Friend ExtraTexts As String()
        Friend SlotTexts As String()
        Friend SlotNotes As String()
        Friend SlotFiles As String()
        Friend SlotLabels As String()
        Friend Comments As String()
        Friend Lines As String()
        Friend SlotUsed As Boolean()
        Friend Enabled As Boolean()
        Friend SlotValues As Integer()
        Friend SlotIds As Integer()
        Friend SlotX As Integer()
        Friend SlotY As Integer()
        Friend SlotStarts As Integer()
        Friend SlotEnds As Integer()
    End Structure

    Friend Structure SoundEntry
        Friend Number As Integer
        Friend Title As String
        Friend FilePath As String
        Friend Caption As String
        Friend Notes As String
        Friend FileName As String
        Friend PageIndex As Integer
        Friend Placement As Integer
        Friend EntryType As Integer
        Friend LayoutMode As Integer
        Friend Side As Integer
        Friend SourceId As Integer
        Friend VariantId As Integer
        Friend Columns As Integer
        Friend Rows As Integer
        Friend Angle As Integer
        Friend OffsetX As Single
        Friend OffsetY As Single
        Friend FlipHorizontal As Boolean
        Friend FlipVertical As Boolean
        Friend Rotated As Boolean
        Friend FillColor As Color
    End Structure

    Friend Structure TextBoxRecord
        Friend Number As Integer
        Friend Title As String
        Friend FilePath As String
        Friend Caption As String
        Friend Notes As String
        Friend FontId As Integer
        Friend FontName As String
        Friend FontSize As Single
        ''' <summary>
        ''' Zero-based, inclusive offsets into the page text; -1 means the box has no text.
        ''' </summary>
        Friend TextStart As Integer
        Friend TextEnd As Integer
        Friend Placement As Integer
        Friend PageIndex As Integer
        Friend EntryType As Integer
        Friend Side As Integer
        Friend SourceId As Integer
        Friend VariantId As Integer
        Friend OffsetX As Single
        Friend OffsetY As Single
    End Structure

    Friend Structure ChartRecord
        Friend Name As String
        Friend Caption As String
        Friend IsVisible As Boolean
        Friend IsLocked As Boolean
        Friend Style As Integer
        Friend ChartKind As Integer
        Friend MarginUnits As Integer
        Friend MarginMode As Integer
        Friend LinkedIndex As Integer
        Friend Palette As Integer
        Friend PosLeft As Integer
        Friend PosTop As Integer
        Friend PosWidth As Integer
        Friend PosHeight As Integer
        Friend ZOrder As Integer
        Friend MarginLeft As Single
        Friend MarginTop As Single
        Friend ForeColor As Color
        Friend BackColor As Color
        Friend HeaderTexts As String()
        Friend LabelPrefixes As String()
        Friend LabelSuffixes As String()
        Friend LabelTexts As String()
        Friend LabelAltTexts As String()
        Friend DataLabels As String()
        Friend FrameTitles As String()
        Friend FrameCaptions As String()
        Friend FrameFonts As String()
        Friend FrameNotes As String()
        Friend SeriesKinds As Integer()
        Friend SeriesIds As Integer()
        Friend FrameKinds As Integer()
        Friend FrameIds As Integer()
        Friend LabelStyles As Integer()
        Friend DataLabelX As Integer()
        Friend DataLabelY As Integer()
        Friend FrameStyles As Integer()
        Friend FrameBorders As Integer()
        Friend LegendValues As Integer()
        Friend SeriesX As Single()
        Friend SeriesY As Single()
        Friend FrameX As Single()
        Friend FrameY As Single()
    End Structure

    Friend Structure VertexMaskTyp
        Friend Flags As Integer
        Friend VertexIndex As Integer
        Friend MaskType As Integer
        Friend ImageIndex As Integer
        Friend ForeColor As Color
        Friend OverBackColor As Color
        Friend ValueA As Single
        Friend ValueB As Single
    End Structure

    Friend Structure LabelEntry
        Friend Left As Integer
        Friend Top As Integer
        Friend Width As Integer
        Friend Height As Integer
        Friend FontSize As Integer
        Friend Alignment As Integer
        Friend ImageLeft As Integer
        Friend ImageTop As Integer
        Friend Volume As Integer
        Friend Delay As Integer
        Friend Caption As String
        Friend FontName As String
        Friend ImageFile As String
        Friend SoundFile As String
        Friend Bold As Boolean
        Friend Italic As Boolean
        Friend ForeColor As Color
        Friend BackColor As Color
    End Structure

    Friend Structure FrameRecord
        Friend Left As Integer
        Friend Top As Integer
        Friend Width As Integer
        Friend Height As Integer
        Friend BorderSize As Integer
        Friend StartTime As Integer
        Friend EndTime As Integer
        Friend OffsetX As Integer
        Friend OffsetY As Integer
        Friend Interpolation As Integer
        Friend PixelOffset As Integer
        Friend LoopCount As Integer
        Friend LinkType As Integer
        Friend LayerIndex As Integer
        Friend GroupIndex As Integer
        Friend HasBorder As Boolean
        Friend HasShadow As Boolean
        Friend IsLocked As Boolean
        Friend IsVisible As Boolean
        Friend FlipHorizontal As Boolean
        Friend FlipVertical As Boolean
        Friend IsLooped As Boolean
        Friend ForeColor As Color
        Friend BackColor As Color
        Friend KeyColor As Color
        Friend Caption As String
        Friend Comment As String
        Friend LinkName As String
        Friend LinkTitle As String
        Friend LinkTarget As String
        Friend LinkTooltip As String
        Friend Transparency As Single
        Friend ScaleFactor As Single
        Friend Scale As Single
        Friend SizeFactor As Single
        Friend Column As Integer
        Friend Row As Integer
        Friend SourceId As Integer
        Friend VariantId As Integer
        Friend MirrorX As Boolean
        Friend MirrorY As Boolean
        Friend Turned As Boolean
        Friend TurnAngle As Integer
    End Structure

    ''' <summary>
    ''' One entry of the frame, page, image, video and caption tables.
    ''' </summary>
    Friend Structure EntryRecord
        Friend Number As Integer
        Friend Title As String
        Friend FilePath As String
        Friend Caption As String
        Friend Notes As String
        Friend HasFrame As Boolean
        Friend PictureFile As String
    End Structure

End Namespace

''' <summary>
''' The winmm MCI parameter blocks, laid out as MCI_OPEN_PARMS, MCI_PLAY_PARMS, MCI_STATUS_PARMS,
''' MCI_SET_PARMS and MCI_GENERIC_PARMS for a 32-bit process.
''' </summary>
Namespace MciCommands

    <StructLayout(LayoutKind.Sequential)>
    Friend Structure OpenParams
        Friend dwCallback As Integer
        Friend wDeviceID As Integer
        Friend lpstrDeviceType As String
        Friend lpstrElementName As String
        Friend lpstrAlias As String
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Friend Structure PlayParams
        Friend dwCallback As Integer
        Friend dwFrom As Integer
        Friend dwTo As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Friend Structure StatusParams
        Friend Callback As Integer
        Friend ReturnValue As Integer
        Friend Item As Integer
        Friend Track As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Friend Structure SetParams
        Friend dwCallback As Integer
        Friend dwTimeFormat As Integer
        Friend dwAudio As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Friend Structure GenericParams
        Friend dwCallback As Integer
    End Structure

End Namespace

Namespace ColumnTypes

    Friend Structure ColumnEntry
    End Structure

End Namespace

Friend Class SampleProcessor
End Class

Friend Class ImageBrushSettings
End Class

Friend Class PlaybackInfo
End Class

Friend Class LineSettings
    Friend Shared StartValue As Integer
End Class

Friend Class LineStatusInfo
End Class

''' <summary>
''' The image lists and sizes the player window and the paged list draw with.
''' </summary>
Friend Class SessionRecord
    Friend FrameImages As New ImageList()
    Friend CornerImages As New ImageList()
    Friend IconList As New ImageList()
    Friend PlayingImages As New ImageList()
    Friend IdleImages As New ImageList()
    Friend LargeImages As New ImageList()
    Friend SmallImages As New ImageList()
    Friend TextSize As Size
    Friend DropSize As Size

    ''' <summary>
    ''' The art is missing: each list holds two blank placeholder images.
    ''' </summary>
    Friend Sub New()
        For Each list As ImageList In New ImageList() {FrameImages, CornerImages, IconList, PlayingImages, IdleImages, LargeImages, SmallImages}
            list.Images.Add(New Bitmap(16, 16))
            list.Images.Add(New Bitmap(16, 16))
        Next
    End Sub
End Class

''' <summary>
''' The video player slot of VideoState, released when media is torn down.
''' </summary>
''' <summary>
''' A clip player: the MCI device opened on the clip (Integer.MinValue when none).
''' </summary>
Friend Class MediaPlayerHandle
    Friend Handle As Integer = Integer.MinValue

    ''' <summary>
    ''' Stops the clip and closes its device.
    ''' </summary>
    Friend Sub Release()
        If Not AudioLoader.IsValid(Handle) Then Return
        PageState.mciSendCommandGeneric(Handle, &H808, 2, MciParams.GenericParams)
        AudioLoader.Close(Handle)
    End Sub

    ''' <summary>
    ''' Puts an open clip back to its start (MCI_SEEK with MCI_SEEK_TO_START).
    ''' </summary>
    Friend Sub Reset()
        If Not AudioLoader.IsValid(Handle) Then Return
        PageState.mciSendCommandGeneric(Handle, &H807, &H102, MciParams.GenericParams)
    End Sub

    ''' <summary>
    ''' Forgets the device.
    ''' </summary>
    Friend Sub Clear()
        Handle = Integer.MinValue
    End Sub
End Class
