' Exposes settable selections and a read-only observable list of document references.
Imports System.Collections.ObjectModel

Public Interface IComponentSelectionConverter

    Property Selections As SelectionInfoCollection
    ReadOnly Property Components As ReadOnlyObservableCollection(Of IDocumentReference)

End Interface
