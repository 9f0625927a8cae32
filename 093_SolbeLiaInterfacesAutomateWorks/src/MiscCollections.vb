' Named read-only collection types for project, user interface and message presenters. Each wraps
' the given list rather than copying it, so later changes to that list show through. The message
' collection also raises change notifications taken from its ObservableCollection.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel

Public Class ProjectPresenterCollection
    Inherits ReadOnlyCollection(Of IProjectPresenter)

    Public Sub New(items As IList(Of IProjectPresenter))
        MyBase.New(items)
    End Sub

End Class

Public Class UserInterfacePresenterCollection
    Inherits ReadOnlyCollection(Of IUserInterfacePresenter)

    Public Sub New(items As IList(Of IUserInterfacePresenter))
        MyBase.New(items)
    End Sub

End Class

Public Class MessagePresenterCollection
    Inherits ReadOnlyObservableCollection(Of IMessagePresenter)

    Public Sub New(list As ObservableCollection(Of IMessagePresenter))
        MyBase.New(list)
    End Sub

End Class
