' The windows the language step localizes, with the texts kept beside them.

Friend Module AboutForms
    Friend AboutForm As MainForm4
    Friend ColorWindow As ColorWindow
End Module

Friend Module DocumentForms
    Friend ConfirmForm As MainForm3
    Friend Notice As String
    Friend MenuCaption3 As String
End Module

Friend Module LinkForms
    Friend LinkWindow As LinkWindow
End Module

Friend Module NoteForms
    Friend NoteWindow As NoteWindow
End Module

Friend Module RichForms
    Friend Viewer As RichTextViewer
End Module

Friend Module ToolForms
    Friend ToolWindow As ToolWindow
End Module

Friend Module ZoomForms
    Friend ZoomBar As ZoomToolBar
End Module

Friend Module NavigationHolder
    Friend Navigation As NavigationForm
End Module

Friend Module ListForms
    Private _pagedList As PagedListForm

    ''' <summary>
    ''' The paged list; once the user has closed (and so disposed) it, a new list takes its place
    ''' for the next time the player's session shows it.
    ''' </summary>
    Friend Property PagedList As PagedListForm
        Get
            If _pagedList IsNot Nothing AndAlso _pagedList.IsDisposed Then _pagedList = New PagedListForm()
            Return _pagedList
        End Get
        Set(ByVal value As PagedListForm)
            _pagedList = value
        End Set
    End Property
    ''' <summary>
    ''' Public exponent of the key that checks the language files.
    ''' </summary>
    Friend Exponent As Byte()
End Module

Friend Module PrintForms
    Friend PrintWindow As PrintWindow
    Friend PrintText As String
End Module

Friend Module RulerForms
    Friend RulerForm As RulerWindow
    Friend RulerText As String
End Module

Friend Module ListTexts
    Friend ListForm As ListWindow
    Friend ListHint As String
    Friend ListTitle As String
End Module

Friend Module OptionForms
    Friend OptionsBar As OptionsToolBar
    Friend OptionsDialog As OptionsDialog
    Friend OptionsText As String
End Module

Friend Module PageTexts
    Friend PageTitle As String
    Friend PageNote As String
    Friend MenuCaption21 As String
    Friend MenuCaption44 As String
    Friend Titles() As String
End Module

Friend Module PageNumberState
    Friend PageLabel As String
    Friend PageText As String
    Friend Scale As Single
    Friend PageNumber As Integer
    Friend IsPlaying As Boolean
    Friend SpriteFrame As Integer
    Friend Total As Integer
    Friend Count As Integer
    Friend LoadCount As Integer
End Module

Friend Module PointerLayout
    Friend PointerText As String
    Friend NextPressed As Boolean
    Friend NextClicked As Boolean
    Friend Bounds As Rectangle
End Module

Friend Module TemplateStrings
    Friend CancelText As String
    Friend Footer As String
    Friend Assignments As String
    Friend CurrentTag As String
    Friend LanguageIndex As Integer
    Friend CurrentPosition As Integer
    Friend CurrentIndex As Integer
    Friend SelectedIndex As Integer
    Friend RepeatDelay As Integer
End Module
