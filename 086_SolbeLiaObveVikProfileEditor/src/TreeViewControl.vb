Imports System.Windows.Controls

''' <summary>
''' The profile tree of the editor window (MainWindow): the profile tree control, which opens the
''' profile's Modes when a profile is shown.
''' </summary>
Public Class TreeViewControl
    Inherits ProfileTreeControl

    ''' <summary>
    ''' Expands the top-level Modes items of the tree; items not yet generated are left as they are.
    ''' </summary>
    Public Sub ExpandModes()
        For Each item In ProfileTreeView.Items
            Dim element = TryCast(item, XElement)
            If element Is Nothing OrElse element.Name.LocalName <> "Modes" Then Continue For
            Dim container = TryCast(ProfileTreeView.ItemContainerGenerator.ContainerFromItem(item), TreeViewItem)
            If container IsNot Nothing Then container.IsExpanded = True
        Next
    End Sub

End Class
