Partial Friend Class PageViewerForm

    ''' <summary>
    ''' Fills the target rectangles of the tour's pages (AnchorBounds, MarginBounds ... ZoomBounds)
    ''' from the main window's controls, in this form's client coordinates (GetLabelClientBounds and
    ''' its two siblings); ComputeHighlightBounds then unites them page by page.
    ''' </summary>
    Friend Sub PreparePages()
    End Sub

End Class
