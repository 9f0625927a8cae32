''' <summary>
''' Holds the current selections under a selection-type filter, exposes a SelectionsChanged event,
''' and can be enabled, cleared or uninitialized.
''' </summary>
Public Interface ISelectionProvider

    Event SelectionsChanged As EventHandler

    Property Selections() As SelectionInfoCollection

    ReadOnly Property SelectionCount() As Integer

    Property SelectionFilter() As SelectionType

    Sub Uninitialize()

    Sub ClearSelections()

    Sub SelectTopLevelDocument()

    Property IsEnabled() As Boolean

End Interface
