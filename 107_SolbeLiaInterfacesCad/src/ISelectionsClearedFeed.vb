''' <summary>
''' Announces that all selections were cleared. It carries no selection.
''' </summary>
Public Interface ISelectionsClearedFeed
    Inherits ISelectionManagerFeed
End Interface
