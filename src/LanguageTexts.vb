' Texts of the current language, filled from sections 1 and 2 of the language file (see
' LanguageForm.LoadCommonTexts and LoadSharedTexts).

Friend Module TitleTexts
    Friend Title As String
End Module

Friend Module StatusTexts
    Friend StatusLine As String
    Friend MenuCaption1 As String
End Module

Friend Module ScrollTexts
    Friend ScrollText As String
End Module

Friend Module InputTexts
    Friend InputText As String
End Module

Friend Module FileTexts
    Friend OpenText As String
    Friend SaveAsText As String
End Module

Friend Module SaveTexts
    Friend SaveText As String
End Module

Friend Module GridTexts
    Friend GridText As String
End Module

Friend Module ColorTexts
    Friend ColorText As String
    Friend ColorHint As String
End Module

Friend Module LineTexts
    Friend LineText As String
End Module

Friend Module WidthTexts
    Friend WidthText As String
End Module

Friend Module ShapeTexts
    Friend Shape1 As String
    Friend Shape2 As String
End Module

Friend Module BorderTexts
    Friend BorderText As String
End Module

Friend Module FillTexts
    Friend Fill1 As String
    Friend Fill2 As String
    Friend Fill3 As String
End Module

Friend Module ToolTexts
    Friend ToolHint As String
    Friend ChoiceText As String
    Friend MenuCaption22 As String
End Module

Friend Module ArrowTexts
    Friend ArrowText As String
End Module

Friend Module OverlayTexts
    Friend OverlayText As String
End Module

Friend Module PenTexts
    Friend Pen1 As String
    Friend Pen2 As String
End Module

Friend Module BrushTexts
    Friend BrushText As String
End Module

Friend Module WindowTexts
    Friend Hint As String
    Friend Caption As String
End Module

Friend Module MarginTexts
    Friend MarginText As String
End Module

Friend Module SpacingTexts
    Friend SpacingText As String
End Module

Friend Module FontTexts
    Friend FontText As String
End Module

Friend Module ExportTexts
    Friend ExportTitle As String
    Friend ExportText As String
End Module

Friend Module UnitTexts
    Friend UnitText As String
End Module

Friend Module GeneralTexts
    Friend AppTitle As String
End Module

Friend Module ButtonTexts
    Friend OkText As String
    Friend StatusText As String
End Module

Friend Module CloseTexts
    Friend CloseText As String
End Module

Friend Module DialogTexts
    Friend NoText As String
End Module

Friend Module PromptTexts
    Friend Prompt As String
    Friend MenuCaption23 As String
End Module

Friend Module LabelTexts
    Friend Label1 As String
    Friend MenuCaption4 As String
End Module

Friend Module WarningTexts
    Friend Warning As String
End Module

Friend Module QuestionTexts
    Friend Question As String
End Module

Friend Module MediaTexts
    Friend ChoiceText As String
End Module

Friend Module HelpTexts
    Friend MenuCaption5 As String
    Friend Secondary As String
End Module

Friend Module ScaleTexts
    Friend MenuCaption31 As String
End Module

Friend Module ZoomTexts
    Friend MenuCaption41 As String
    Friend ZoomHint As String
End Module

Friend Module SpeedTexts
    Friend MenuCaption42 As String
End Module

Friend Module VolumeTexts
    Friend MenuCaption43 As String
End Module

Friend Module RepeatTexts
    Friend MenuCaption45 As String
End Module

Friend Module MarkTexts
    Friend MenuCaption46 As String
End Module

Friend Module CountTexts
    Friend CountText As String
End Module

Friend Module TimeTexts
    Friend TimeText As String
End Module

Friend Module SessionTexts
    Friend SessionText As String
End Module

Friend Module ImportTexts
    Friend ImportText As String
End Module
