''' <summary>
''' Feed that reports one removed selection and carries it for handlers. The short constructor
''' builds the message "Selection removed: " plus the selection's name, so it needs a non-Nothing
''' selection. The long constructor takes any message.
''' </summary>
Public Class SelectionRemovedFeed
    Inherits Library.FeedBase
    Implements Interfaces.Cad.ISelectionRemovedFeed

    Private _selection As Interfaces.Cad.ISelectionInfo

    Sub New(ByVal source As Object, ByVal selection As Interfaces.Cad.ISelectionInfo)
        Me.New($"Selection removed: {selection.Name}", source, selection)
    End Sub

    Sub New(ByVal message As String, ByVal source As Object, ByVal selection As Interfaces.Cad.ISelectionInfo)
        MyBase.New(message, source)
        _selection = selection
    End Sub

    Public ReadOnly Property Selection As Interfaces.Cad.ISelectionInfo Implements Interfaces.Cad.ISelectionRemovedFeed.Selection
        Get
            Return _selection
        End Get
    End Property
End Class
