''' <summary>
''' Pairs a settable collection of selection descriptors with a read-only collection of selections.
''' </summary>
Public Interface ISelectionConverter

    Property SelectionInfos() As SelectionInfoCollection
    ReadOnly Property Selections() As SelectionCollection


End Interface
