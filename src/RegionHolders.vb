''' <summary>
''' Size mode and frame of a board piece (BoardLayout.GetScaledSize).
''' </summary>
Friend Structure PieceSizing
    Friend SizeMode As Integer
    Friend FrameNumber As Integer
End Structure

''' <summary>
''' Flip and rotation of a piece or overlay (RegionLayout.ResolveFlags).
''' </summary>
Friend Structure PieceTransform
    Friend FlipHorizontal As Boolean
    Friend FlipVertical As Boolean
    Friend Rotated As Boolean
    Friend Angle As Integer
End Structure

Friend Structure SlotPanel
    Friend HasBorder As Boolean
End Structure

''' <summary>
''' A kind-3 item: its border flag and the caption and ids LookupKindInfo reports.
''' </summary>
Friend Structure TitleColumn
    Friend HasBorder As Boolean
    Friend Caption As String
    Friend SourceId As Integer
    Friend VariantId As Integer
End Structure

''' <summary>
''' The two language variants of a kind-3 piece text.
''' </summary>
Friend Structure TitleEntry
    Friend PrimaryText As String
    Friend SecondaryText As String
End Structure

Friend Structure ViewEntry
    Friend Kind As Integer
    Friend LayoutIndex As Integer
    Friend Scale As Single
End Structure


Friend Module DisplayConfig

    Friend Pieces() As PieceSizing

    Friend Overlays() As PieceTransform

    Friend Panel As Panel

    ''' <summary>
    ''' Kind-43 items: the text boxes and panels of a page.
    ''' </summary>
    Friend TextBoxes() As PieceTypes.TextBoxRecord

    Friend Modes() As Integer

    Friend Offsets() As Long

    Friend SlotSettings(50) As Integer

    Friend RecentPages(50) As Integer

    Friend CurrentView As Integer

    Friend ShownImage As Image

    Friend Canvas As Graphics

    Friend PreviewView As CanvasView

    Friend ExtraBar As ToolBarWindow

    Friend Host As DockHostForm

    Friend OwnerForm As Form

    Friend PanelColor As Color = SystemColors.Control

    Friend TabletMode As Boolean

    Friend HighContrast As Boolean

    Friend SuppressNext As Boolean

    Friend SkipNextClick As Boolean

    Friend RefreshCount As Integer

    Friend CallCount As Integer

    Friend DrawCount As Integer

    Friend CaptureCount As Integer

    Friend ResizeCount As Integer

    Friend ClickCount As Integer

    Friend SnapshotCalls As Integer

End Module


''' <summary>
''' The eight recent files; SessionStore saves these columns and HistoryModule keeps them in
''' most-recent-first order.
''' </summary>
Friend Module PathColumns
    ''' <summary>
    ''' Empty until a file is opened (UiHelpers.CountPaths counts up to the first empty one).
    ''' </summary>
    Friend Paths() As String = {"", "", "", "", "", "", "", "", ""}
    Friend Values() As Integer
End Module


Friend Module PathTable
    Friend Folders(8) As String
    Friend MenuCaption7 As String
    Friend FolderText As String
    Friend CurrentIndex As Integer = Integer.MinValue

    ''' <summary>
    ''' &amp;H80000000 means no handle is open.
    ''' </summary>
    Friend CurrentHandle As Integer = &H80000000
End Module


Friend Module TitleColumns
    Friend Titles(8) As String
    Friend Subtitles(8) As String
    Friend Columns() As TitleColumn
    Friend Entries() As TitleEntry
    Friend MainBar As ToolBarWindow
    Friend ViewerBar As ToolBarWindow
    Friend MainView As MainWindow
    Friend Editor As CanvasEditorForm
    Friend HostForm As DockHostForm
    Friend BottomMarginRounded As Single
    Friend KeepWhole As Boolean
    Friend ShapeCount As Integer
    Friend TitlesLoaded As Boolean
    Friend Count As Integer
End Module


Friend Module IconColumns
    Friend Icons(8) As Integer
    Friend Positions() As Long
    Friend Offsets() As Long
    Friend CanvasBitmap As Bitmap
    Friend SelectedIndex As Integer = -1
    Friend PreferencesForm As PreferencesWindow
End Module


Friend Module ItemValues
    Friend Values(8) As Integer
    Friend SelectedBack As Color = SystemColors.Highlight
    Friend RefreshTimer As System.Windows.Forms.Timer
    Friend Style As Integer

    ''' <summary>
    ''' Dash lengths from LabelStyler.ComputeDashPattern, indices 1 to 1999.
    ''' </summary>
    Friend Pattern(1999) As Integer
End Module


Friend Module FileOptions
    Friend SlotFiles(50) As String
    Friend RecentClips(50) As Integer
    Friend SplineWorkY() As Single
    Friend DefaultFormat As Integer
    Friend ScrollLeft As Integer
    Friend ZoomIndex As Integer
    Friend TempFilePath As String = ""
    Friend FileName As String = ""
    Friend SelectedIndex As Integer = -1
    Friend ElapsedTime As Single
    Friend FillCount As Single
    Friend Progress As Single
    Friend Weight As Single
End Module


Friend Module SlotCaptions
    Friend Captions(50) As String
End Module

Friend Module SlotPositions
    Friend Positions(50) As Integer
End Module

Friend Module SlotSizes
    Friend Sizes(50) As Integer
End Module

Friend Module SlotStyles
    Friend Styles(50) As Integer
End Module

Friend Module SlotFonts
    Friend Fonts(50) As String
End Module

Friend Module SlotStates
    Friend States(50) As Integer
End Module

Friend Module SlotPanels
    Friend Names(50) As String
    Friend Panels() As SlotPanel
End Module


Friend Module RecentHistory
    Friend Names(50) As String
End Module

Friend Module RecentStates
    Friend Positions(50) As Integer
End Module

Friend Module RecentViews
    Friend Views(50) As Integer
End Module

Friend Module RecentSnapshots
    Friend Snapshots(50) As Bitmap
End Module

Friend Module RecentForms
    Friend Layouts(50) As Integer
End Module

Friend Module RecentImages
    Friend Images(50) As Bitmap
End Module

Friend Module LayoutHistory
    Friend Layouts(50) As Integer
    Friend AutoSave As Boolean
End Module


Friend Module PageStore
    Friend PageFlags() As Integer
End Module

Friend Module PageStyles
    Friend BackgroundIds() As Integer
End Module

Friend Module PageNotes
    Friend Notes() As String
End Module

Friend Module PageMedia
    Friend SoundFiles() As String
End Module

Friend Module PageCache
    Friend Records() As Bitmap
End Module


Friend Module SheetData
    Friend Sheets() As Integer
End Module

Friend Module SheetNames
    Friend Titles() As String
End Module


Friend Module PieceLayout
    Friend Pieces() As PieceTransform
End Module


Friend Module ViewData
    Friend Views() As ViewEntry
End Module


Friend Module ScratchBuffers
    Friend Values() As Integer
End Module
