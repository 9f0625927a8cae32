' Defines a titled, read-only list of pending change presenters, with commands to apply or cancel
' them and to show properties; the list exposes changes but cannot be edited through this
' interface.
Imports SolbeLia.Interfaces.Application
Imports System.Collections.ObjectModel

Public Interface IPendingChangesPresenter
    Inherits SolbeLia.Interfaces.Application.IPresenter

    ReadOnly Property Title As String

    ReadOnly Property ApplyCommand As ICommandPresenter

    ReadOnly Property CancelCommand As ICommandPresenter

    ReadOnly Property ShowPropertiesCommand As ICommandPresenter

    ReadOnly Property Items As ReadOnlyObservableCollection(Of IPendingChangePresenter)

End Interface
