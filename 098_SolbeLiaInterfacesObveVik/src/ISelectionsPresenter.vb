''' <summary>
''' Exposes the current selection presenters as a read-only observable collection.
''' </summary>
Public Interface ISelectionsPresenter
    Inherits SolbeLia.Interfaces.Application.IPresenter

    ReadOnly Property SelectedItems As System.Collections.ObjectModel.ReadOnlyObservableCollection(Of ISelectionPresenter)

End Interface
