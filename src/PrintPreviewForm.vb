' Declares a Windows Form that holds designer-created controls, a PrintDocument, bitmaps and
' Graphics surfaces, and layout numbers for preview areas, bands, pictures and rulers. The
' constructor builds the controls through InitializeComponent, and Dispose frees the designer's
' component container before the base form cleans itself up. The long run of Friend fields is
' state shared across this partial class and open to any code in the same assembly. GetDeviceCaps,
' paired with the integer index constants, lets code ask a device context for values such as
' resolution, physical page size and unprintable offsets.
Partial Friend Class PrintPreviewForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' MyBase.New must run first so the Form's window state exists, and every WithEvents control
    ''' stays Nothing until InitializeComponent assigns it, so no code may touch those controls
    ''' before this call returns.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed children are freed only when disposing is True; when this runs from a finalizer,
        ' other managed objects may already be collected and must not be touched.
        If disposing Then
            ' components is only assigned if the designer created a container, so it can be
            ' Nothing here and must be checked before use.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base call comes last so the form's own handle and child controls are released only
        ' after the extra components are gone.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are declared WithEvents, assigning a new control to one rewires any
    ''' Handles-clause handlers to the new instance and unhooks the old one.
    ''' </summary>
    Friend WithEvents ScanGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ModeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ActionButton As System.Windows.Forms.Button
    Friend WithEvents SecondaryButton As System.Windows.Forms.Button
    Friend WithEvents ConfirmButton As System.Windows.Forms.Button
    Friend WithEvents DetailsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents IconList As System.Windows.Forms.ImageList
    Friend WithEvents CaptionLabel As System.Windows.Forms.Label
    Friend WithEvents PrimaryComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SecondaryComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PrimaryGroup As System.Windows.Forms.GroupBox
    Friend WithEvents SecondaryGroup As System.Windows.Forms.GroupBox
    Friend WithEvents FirstRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents SecondRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ThirdRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents FourthRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents PrinterCombo As System.Windows.Forms.ComboBox
    Friend WithEvents FourthComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ValueLabel As System.Windows.Forms.Label
    Friend WithEvents FirstPanel As System.Windows.Forms.Panel
    Friend WithEvents MarginPanel As System.Windows.Forms.Panel
    Friend WithEvents HoverGroup As System.Windows.Forms.GroupBox
    Friend WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents WarningLabel As System.Windows.Forms.Label
    Friend WithEvents ErrorLabel As System.Windows.Forms.Label
    Friend WithEvents FooterPanel As System.Windows.Forms.Panel
    Friend WithEvents LargeIconList As System.Windows.Forms.ImageList
    Friend WithEvents SmallIconList As System.Windows.Forms.ImageList
    Friend WithEvents ToolbarImageList As System.Windows.Forms.ImageList

#End Region

    Friend WithEvents CloseButton3 As System.Windows.Forms.Button

    Friend _encodedText1 As String = "2adf2a7698580f"
    ''' <summary>
    ''' These constants are GDI GetDeviceCaps index values, passed as nIndex. For example,
    ''' HorzResIndex 8 asks for the width in pixels, and PhysicalOffsetXIndex 112 asks for the
    ''' unprintable left margin in device pixels. Several duplicate pairs, such as VertResIndex and
    ''' VertResIndex2, share the same value, so either name returns the same capability.
    ''' </summary>
    Friend Const AspectXIndex As Integer = 40
    Friend PictureTop As Integer
    Friend PictureWidth As Integer
    Friend _previewBandBottomMargin As Integer
    Friend Const HeaderOffset As Integer = 52
    Friend _activeControl As System.Windows.Forms.Control
    Friend Const VertResIndex As Integer = 10
    Friend HorizontalResolution As Integer
    Friend Const PolygonalCapsIndex As Integer = 32
    Friend RightMarginRounded As Integer
    Friend _previewAreaTop As Integer
    Friend _areaBottomMargin As Integer
    Friend _dialogOutcome As Integer
    Friend _areaWidth As Integer
    ''' <summary>
    ''' ComponentHolder fields are WithEvents too, so reassigning one moves its event handlers the
    ''' same way the designer controls do.
    ''' </summary>
    Friend WithEvents PreviousButton As ComponentHolder
    Friend IsPrinting As Boolean
    Friend Const NumMarkersIndex As Integer = 20
    Friend HardMarginX As Integer
    Friend _widthRulerHeight As Integer
    Friend _isLoading As Boolean = False
    Friend _previewBandHeight As Integer
    Friend _dragStartTop As Integer
    Friend _previewBandWidth As Integer
    Friend _encodedText2 As String = "e1fb52b"
    Friend Const RowHeight As Integer = 30
    Friend _rowIndex As Integer
    Friend _sourceName As String = "6957"
    Friend _pageButton As System.Windows.Forms.Button
    Friend _noPrinterMessage As String
    Friend Const Padding As Integer = 18
    ''' <summary>
    ''' PhysicalWidthIndex and PhysicalHeightIndex return the full sheet size in device pixels,
    ''' which includes the unprintable border that PhysicalOffsetX and PhysicalOffsetY measure.
    ''' </summary>
    Friend Const PhysicalHeightIndex As Integer = 111
    Friend _areaTop As Integer
    Friend _previewBandRightMargin As Integer
    Friend _areaHeight As Integer
    Friend _areaLeft As Integer
    Friend Const VertResIndex2 As Integer = 10
    Friend Const PhysicalWidthIndex As Integer = 110
    Friend _isEnabled As Boolean
    Friend _dataKey As String
    Friend Const ThresholdValue As Integer = 827
    Friend Const PhysicalOffsetXIndex As Integer = 112
    Friend _isDragging As Boolean = False
    Friend _userLabel As String = "65661"
    Friend _bandBottomMargin As Integer
    Friend IsReady As Boolean
    Friend WithEvents NextButton As ComponentHolder
    Friend Const MaxAttempts As Integer = 3
    Friend _counter As Integer
    ''' <summary>
    ''' 1169 hundredths of an inch is 11.69 inches, the height of an A4 sheet, given in the same
    ''' hundredths-of-an-inch unit that PrintDocument page settings use.
    ''' </summary>
    Friend Const A4HeightHundredths As Integer = 1169
    Friend _previewAreaLeft As Integer
    Friend _searchTerm As String = "ee34d72dea"
    Friend CmLabel As String
    Friend _activeButton As System.Windows.Forms.Button
    Friend _selectedIndices As Integer()
    Friend _titleSuffix As String = "c68202a66dd9368"
    Friend Const TechnologyIndex As Integer = 2
    Friend _inchSuffix As String
    Friend Const RasterCapsIndex As Integer = 38
    Friend _fileFilter As String
    Friend _bandHeight As Integer
    Friend Const PercentScale As Integer = 100
    Friend _logMessage As String = "d2846"
    Friend _previewBandTop As Integer
    Friend _caption As String
    ''' <summary>
    ''' PreviewImage and the other Bitmap fields own native GDI+ memory; replacing one without
    ''' calling Dispose on the old bitmap leaves that memory held until finalization.
    ''' </summary>
    Friend PreviewImage As System.Drawing.Bitmap
    Friend _pageIndex As Integer
    Friend WithEvents CloseButton2 As ComponentHolder
    ''' <summary>
    ''' Windows.Forms.Timer raises Tick on the UI thread, so its handlers can update controls
    ''' directly without Invoke.
    ''' </summary>
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend _maxPreviewWidth As Integer
    Friend _isExpanded As Boolean
    Friend _iconBitmap As System.Drawing.Bitmap
    Friend _noteText As String = "80ea210"
    Friend SelectedControl As System.Windows.Forms.Control
    Friend _cmSuffix As String
    Friend HardMarginY As Integer
    Friend _isSelected As Boolean
    Friend _hoverCursor As System.Windows.Forms.Cursor
    Friend WithEvents ZoomButton As ComponentHolder
    Friend _areaRightMargin As Integer
    Friend _previewAreaWidth As Integer
    Friend _dragOriginY As Integer
    Friend Const BitsPixelIndex As Integer = 12
    Friend _y As Integer
    Friend Const ClipCapsIndex As Integer = 36
    Friend Const PhysicalOffsetYIndex As Integer = 113
    Friend Const NumColorsIndex As Integer = 24
    Friend _heightRulerWidth As Integer
    Friend Const AspectXYIndex As Integer = 44
    Friend Const A4HeightHundredths2 As Integer = 1169
    Friend _pageBitmap As System.Drawing.Bitmap
    Friend _pageHeight As Integer
    Friend _statusText As String
    Friend WithEvents HostControl As CanvasPanel
    Friend Const FieldWidth As Integer = 80
    Friend Const UnitStep As Integer = 1
    Friend _columnIndex As Integer = 0
    Friend _title As String
    Friend PictureHeight As Integer
    Friend _description As String
    Friend _columnCount As Integer
    Friend _isReadOnly As Boolean
    Friend _headerText As String = "e48848a1971e584"
    Friend Const HorzSizeIndex As Integer = 4
    Friend _defaultPictureHeight As Integer
    Friend _fileExtension As String
    Friend _previewAreaRightMargin As Integer
    Friend Const UnitStep2 As Integer = 1
    Friend BottomMarginRounded As Integer
    Friend WithEvents FitButton As ComponentHolder
    Friend _printerName As String
    Friend _isMetric As Boolean
    Friend _secondaryButtonBaseText As String
    Friend Const TechnologyIndex2 As Integer = 2
    Friend _tooltipText As String = "752771d9"
    Friend VerticalResolution As Integer
    Friend PictureLeft As Integer
    Friend _bandLeft As Integer
    Friend PhysicalOffsetY As Integer
    Friend Const DriverVersionIndex As Integer = 0
    Friend _previewPictureWidth As Integer
    Friend _scaleFactor As Single
    Friend _encodedText3 As String = "2578380b1e5c58"
    Friend _cultureName As String = "f070da1beea56"
    Friend Const HorzResIndex As Integer = 8
    Friend _formatString As String = "990282ce9a6"
    Friend UnprintableBottomPixels As Integer
    Friend _connectionName As String = "0ef910d9"
    Friend Const HorzResIndex2 As Integer = 8
    ''' <summary>
    ''' Graphics objects held in fields keep their drawing surface locked while alive; each one
    ''' should be disposed before the bitmap or device it draws on is released or replaced.
    ''' </summary>
    Friend _canvas As System.Drawing.Graphics
    Friend _selectedLayerPage As Integer
    Friend _previewAreaHeight As Integer
    Friend HeightLabelPrefix As String
    Friend _previewPictureHeight As Integer
    Friend _previewPictureLeft As Integer
    Friend Const ExtraOffset As Integer = 46
    Friend _defaultPictureWidth As Integer
    Friend Const CurveCapsIndex As Integer = 28
    Friend Const NumBrushesIndex As Integer = 16
    Friend _overlayCanvas As System.Drawing.Graphics
    Friend Const NumFontsIndex As Integer = 22
    Friend UnprintableBottom As Single
    Friend WidthLabelPrefix As String
    Friend _localeCode As String
    ''' <summary>
    ''' With WithEvents on Document, handlers such as PrintPage receive the events of whichever
    ''' PrintDocument is currently assigned here.
    ''' </summary>
    Friend WithEvents Document As System.Drawing.Printing.PrintDocument
    Friend Const DeviceSizeIndex As Integer = 26
    Friend Const HalfPercent As Integer = 50
    Friend _messageText As String
    Friend _isPrinting As Boolean
    Friend _encodedText4 As String = "a3db09f07f"
    Friend Const TextCapsIndex As Integer = 34
    Friend Const LabelOffset As Integer = 48
    Friend _encodedText5 As String = "e142d95e5b"
    Friend _outputPath As String
    Friend Const AspectYIndex As Integer = 42
    Friend _dragStartLeft As Integer
    Friend _pageNumber As Integer
    Friend PhysicalHeight As Integer
    Friend Const PlanesIndex As Integer = 14
    Friend WithEvents PrintButton As ComponentHolder
    ''' <summary>
    ''' Tick fields hold Long values, so a difference such as _endTicks minus _startTicks stays
    ''' exact; at 10,000,000 ticks per second, a gap of 25,000,000 works out to 2.5 seconds.
    ''' </summary>
    Friend _startTicks As Long
    Friend _endTicks As Long
    Friend _sourcePath As String
    Friend _printGraphics As System.Drawing.Graphics
    Friend _marginLeft As Integer
    Friend PhysicalWidth As Integer
    Friend UnprintableRightPixels As Integer
    Friend Const TechnologyIndex3 As Integer = 2
    Friend ShowPageNumbers As Boolean
    Friend PhysicalOffsetX As Integer
    Friend _previewPictureTop As Integer
    Friend _zoomFactor As Single
    Friend _backgroundCanvas As System.Drawing.Graphics
    Friend IsPreviewInitialized As Boolean = False
    Friend UnprintableLeft As Single
    Friend WithEvents SettingsButton As ComponentHolder
    Friend Const VertSizeIndex As Integer = 6
    Friend _summaryText As String
    Friend _maxPreviewHeight As Integer
    Friend _previewBandLeft As Integer
    Friend _currentLine As Integer

    ''' <summary>
    ''' hdc must be a live device context, for example one from Graphics.GetHdc that is released
    ''' afterward with ReleaseHdc. The call returns the integer value for nIndex, for instance
    ''' HorzResIndex on a 600 dpi printer returns the page width in pixels at that resolution.
    ''' </summary>
    Friend Declare Function GetDeviceCaps Lib "Gdi32" Alias "GetDeviceCaps" (ByVal hdc As IntPtr, ByVal nIndex As Int32) As Int32


End Class
