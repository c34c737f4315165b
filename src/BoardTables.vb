''' <summary>
''' One board layer: its 80 piece slots (the Alt arrays serve layers of kind 7), the slot grid and
''' the caption.
''' </summary>
Friend Structure LayerRecord
    Friend Kind As Integer
    Friend LabelMode As Integer
    Friend Caption As String
    Friend TypeIds() As Integer
    Friend SubIds() As Integer
    Friend Levels() As Integer
    Friend Names() As String
    Friend Captions() As String
    Friend Tips() As String
    Friend Notes() As String
    Friend Tags() As String
    Friend Owners() As Integer
    Friend Facings() As Integer
    Friend AltTypeIds() As Integer
    Friend AltSubIds() As Integer
    Friend AltWidths() As Integer
    Friend AltHeights() As Integer
    Friend AltNames() As String
    Friend AltCaptions() As String
    Friend AltTips() As String
    Friend AltNotes() As String
    Friend Columns() As Integer
    Friend Rows() As Integer
    Friend SlotIds() As Integer
    Friend SlotStates() As Integer
End Structure

''' <summary>
''' How a layer's background is ruled (see AppRoutines.DrawBorderStyle).
''' </summary>
Friend Structure LayerStyle
    Friend BorderStyle As Integer
    Friend BorderColor As Color
    Friend CellWidth As Single
    Friend CellHeight As Single
    Friend UseCellSize As Boolean
    Friend HasOverlay As Boolean
End Structure

Friend Structure MenuEntry
    Friend TargetPage As Integer
End Structure

Friend Module LayerTable
    ''' <summary>
    ''' The board's layers; before a lesson is loaded, the current layer (0) is one with empty
    ''' slots, so placing its pieces places none.
    ''' </summary>
    Friend Layers() As LayerRecord = {New LayerRecord With {.TypeIds = New Integer(80) {}, .SubIds = New Integer(80) {}}}
    Friend Charts() As PieceTypes.ChartRecord
    Friend Entries() As MenuEntry
    Friend SelectedLayer As Integer
    Friend MenuRequested As Boolean
    Friend Offset As Integer
    Friend Top As Integer
    Friend ScrollValue As Integer
    ''' <summary>
    ''' RSA modulus of a signature key; left empty.
    ''' </summary>
    Friend Modulus() As Byte
End Module

Friend Module LayerStore
    Friend Layers() As LayerStyle
End Module

''' <summary>
''' Board items by kind. Placement 1 places an item on a page, 2 on a panel; offsets are in page
''' units.
''' </summary>
Friend Structure ImageRecord
    Friend TintColor As Color
    Friend Placement As Integer
    Friend PageIndex As Integer
    Friend OffsetX As Single
    Friend OffsetY As Single
    Friend Caption As String
    Friend SourceId As Integer
    Friend VariantId As Integer
End Structure

Friend Structure NoteRecord
    Friend Caption As String
    Friend SourceId As Integer
    Friend VariantId As Integer
End Structure

Friend Module ImageTable
    Friend Images() As ImageRecord
End Module

Friend Module NoteTable
    Friend Notes() As NoteRecord
End Module

Friend Module KindInfo
    ''' <summary>
    ''' Sound kinds are 23, 31, 42, 44 and 45; kind 43 is a panel (the same codes as
    ''' ShadingHelpers.LookupKindInfo).
    ''' </summary>
    Friend Sub GetKindFlags(ByVal kind As Integer, ByRef isSoundKind As Boolean, ByRef isPanelKind As Boolean)
        isSoundKind = (kind = 23 OrElse kind = 31 OrElse kind = 42 OrElse kind = 44 OrElse kind = 45)
        isPanelKind = (kind = 43)
    End Sub
End Module

Friend Structure ColorEntry
    Friend FillColor As Color
    Friend ItemColor As Color
End Structure

''' <summary>
''' Declared as a module so that ColorTable.Entries binds here and not to the Integer array
''' RenderSettings.ColorTable.
''' </summary>
Friend Module ColorTable
    Friend Entries() As ColorEntry
End Module

Friend Structure LineEntry
    Friend Offset As Integer
End Structure

Friend Module LineTable
    Friend Lines() As LineEntry
End Module

Friend Module LineCounts
    Friend LineCount As Integer
End Module

Friend Module RecordTotals
    Friend RecordTotal As Integer
End Module

Friend Module RecordHeader
    Friend FrameCount As Short
End Module

Friend Module ColumnTable
    Friend Values() As Integer
End Module

Friend Module ProgramNames
    Friend SortedNames() As String
End Module

Friend Module RangeEnd
    Friend Value As Integer
    Friend Levels() As Integer
    Friend StreamCounts() As Integer
End Module

Friend Module DefaultColors
    Friend BackColor As Color
End Module

Friend Module DefaultValues
    Friend Transparency As Single
End Module

Friend Module LayoutLimits
    Friend MaxPosition As Integer
End Module

''' <summary>
''' Cubic-spline input and output (ShadingHelpers.ComputeSplineCoefficients); index 1 to the point
''' count.
''' </summary>
Friend Module CurveParams
    Friend Knots() As Single
End Module

Friend Module CurvePoints
    Friend PointY() As Single
End Module

Friend Module SplineX
    Friend Derivatives() As Single
End Module

Friend Module SplineWorkX
    Friend Values() As Single
End Module
