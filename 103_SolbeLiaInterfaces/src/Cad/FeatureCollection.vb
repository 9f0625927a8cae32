' Wraps a list of IFeature values in a read-only view, so callers cannot add or remove items.
Imports System.Collections.ObjectModel

Namespace Cad

Public Class FeatureCollection
    Inherits ReadOnlyCollection(Of IFeature)

    Public Sub New(ByVal collection As IList(Of IFeature))
        MyBase.New(collection)
    End Sub

End Class

End Namespace
