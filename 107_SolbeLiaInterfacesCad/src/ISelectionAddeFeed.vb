''' <summary>
''' Selection manager feed for an added selection, carrying that selection's info.
''' </summary>
Public Interface ISelectionAddeFeed
    Inherits ISelectionManagerFeed

    ReadOnly Property Selection As ISelectionInfo
End Interface
