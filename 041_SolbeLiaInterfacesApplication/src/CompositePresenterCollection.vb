Imports System.Collections.Generic
Imports System.Collections.ObjectModel

''' <summary>
''' Read-only view over the child list that a composite presenter keeps; children are added and removed
''' through <see cref="ICompositePresenter.AddChild"/> and <see cref="ICompositePresenter.RemoveChild"/>.
''' </summary>
Public Class CompositePresenterCollection
    Inherits ReadOnlyCollection(Of IPresenter)

    Public Sub New(list As IList(Of IPresenter))
        MyBase.New(list)
    End Sub

End Class
