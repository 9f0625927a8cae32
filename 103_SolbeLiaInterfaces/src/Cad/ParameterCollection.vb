' Wraps a list of IParameter values in a read-only view, so callers cannot add or remove items.
Imports System.Collections.ObjectModel

Namespace Cad

Public Class ParameterCollection
    Inherits ReadOnlyCollection(Of IParameter)

    Public Sub New(ByVal collection As IList(Of IParameter))
        MyBase.New(collection)
    End Sub

End Class

End Namespace
