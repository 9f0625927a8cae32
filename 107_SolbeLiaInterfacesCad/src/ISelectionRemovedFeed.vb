''' <summary>
''' Selection manager feed for a removed selection, carrying that selection's info.
''' </summary>
Public Interface ISelectionRemovedFeed
    Inherits ISelectionManagerFeed

    ReadOnly Property Selection As ISelectionInfo
End Interface
