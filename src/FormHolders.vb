''' <summary>
''' The entry editor: one rich text box per entry of the current table.
''' </summary>
Friend Class EntryEditorForm
    Inherits Form

    Friend EntryBoxes() As RichTextBox = New RichTextBox() {}

    Friend Sub ResetEntries()
        For Each box As RichTextBox In EntryBoxes
            If box IsNot Nothing Then box.Clear()
        Next
    End Sub

    Friend Sub RefreshEntries()
        For Each box As RichTextBox In EntryBoxes
            If box IsNot Nothing Then box.Refresh()
        Next
    End Sub
End Class

''' <summary>
''' The navigator window: the lesson tree, whose top node is RootNode.
''' </summary>
Friend Class NavigatorForm
    Inherits Form

    Friend WithEvents NodeTree As TreeView
    Friend RootNode As TreeNode

    Friend Sub New()
        MyBase.New()
        NodeTree = New TreeView With {.Name = "NodeTree", .Dock = DockStyle.Fill}
        Controls.Add(NodeTree)
    End Sub

    ''' <summary>
    ''' Gives the last node of the list, or, with deep set, the last node of the whole subtree
    ''' below it. An empty list leaves lastNode as it was.
    ''' </summary>
    Friend Sub FindLastNode(ByVal nodes As TreeNodeCollection, ByVal deep As Boolean, ByRef lastNode As TreeNode)
        If nodes.Count = 0 Then Exit Sub
        lastNode = nodes(nodes.Count - 1)
        If deep Then FindLastNode(lastNode.Nodes, True, lastNode)
    End Sub
End Class

Friend Module FormInstances
    Friend EntryEditor As EntryEditorForm
    Friend EditorForm As EditorMainForm
    Friend NavigatorWindow As NavigatorForm
End Module

''' <summary>
''' The window of the audio position slider.
''' </summary>
Friend Class SliderForm
    Inherits Form

    Friend Sub ResetSlider()
    End Sub

    Friend Sub UpdateSlider()
    End Sub

    Friend Sub RedrawSlider()
        Invalidate(True)
    End Sub
End Class

Friend Module ViewForms
    Friend SliderForm As SliderForm
End Module

''' <summary>
''' The side panel window: a scrolling panel holding the item list.
''' </summary>
Friend Class SidePanelForm
    Inherits Form

    Friend ScrollPanel As Panel
    Friend ItemList As Control

    Friend Sub New()
        MyBase.New()
        ScrollPanel = New Panel With {.Name = "ScrollPanel", .Dock = DockStyle.Fill, .AutoScroll = True}
        ItemList = New ListBox With {.Name = "ItemList", .Dock = DockStyle.Top}
        ScrollPanel.Controls.Add(ItemList)
        Controls.Add(ScrollPanel)
    End Sub

    Friend Sub ResetScroll()
        ScrollPanel.AutoScrollPosition = New Point(0, 0)
    End Sub

    Friend Sub ClearSelection()
        CType(ItemList, ListBox).ClearSelected()
    End Sub

    ''' <summary>
    ''' Docks the panel beside the owner's right edge, at the given share of the owner's height.
    ''' </summary>
    Friend Sub AttachTo(ByVal owner As Form, ByVal heightShare As Single)
        Me.Owner = owner
        Me.Bounds = New Rectangle(owner.Right, owner.Top, Me.Width, CInt(owner.Height * heightShare))
    End Sub

    ''' <summary>
    ''' Hands the panel to the window in front; changed tells whether it moved to another window.
    ''' </summary>
    Friend Sub SyncButtons(ByVal target As Form, ByRef changed As Boolean)
        changed = Me.Owner IsNot target
        Me.Owner = target
    End Sub
End Class

Friend Module OpenForms
    Friend SidePanel As SidePanelForm
    Friend MediaPlayerWindow As MediaPlayerForm
End Module

Friend Module TrayState
    Friend TrayIcon As NotifyIcon
End Module

''' <summary>
''' The search window; its caption and prompt (Text1) come from the language file.
''' </summary>
Friend Class SearchForm
    Inherits OkCancelDialog

    Friend Text1 As String
End Class
