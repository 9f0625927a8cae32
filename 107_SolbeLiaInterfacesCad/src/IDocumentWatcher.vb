Public Interface IDocumentWatcher
    Event Invalidated As EventHandler(Of EventArgs)
End Interface
