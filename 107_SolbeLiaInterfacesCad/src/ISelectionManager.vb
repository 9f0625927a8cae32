' Holds a document's current selections under a SelectionType filter and reports changes through
' an event, property notifications and IFeed observers; the selections can be cleared, updated or
' all reapplied.
Imports SolbeLia.Interfaces.Application
Imports System.ComponentModel

Public Interface ISelectionManager
    Inherits IObservable(Of IFeed), INotifyPropertyChanged, INotifyPropertyChanging, IDisposable

    Event SelectionsChanged As EventHandler

    Property Selections As SelectionInfoCollection
    ReadOnly Property SelectionCount As Integer
    Property SelectionFilter As SelectionType

    Sub ClearSelections()

    Property IsEnabled As Boolean

    Sub Update()

    Sub ReApplyAllSelections()
End Interface
