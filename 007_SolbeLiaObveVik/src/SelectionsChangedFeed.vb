' Defines the feed messages a selection manager presenter publishes, each with readable text and
' an optional source. The general selections-changed feed has no source, while selection feeds
' keep a DocumentReference as source and expose it typed. Value-change feeds add the changed cache
' item, and commit and clear feeds add the affected parameter ids.
Imports System.Reactive.Disposables
Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik
Public Class SelectionsChangedFeed
  Inherits SelectionManagerPresenterFeed

  Friend Sub New()
    ' Passes Nothing as source, so no single selection is attached.
    MyBase.New("Selection manager selections changed", Nothing)
  End Sub

End Class

Public Class SelectionFeed
  Inherits SelectionManagerPresenterFeed

  Protected Sub New(message As String, selection As DocumentReference)
    MyBase.New(message, selection)
  End Sub

  Public ReadOnly Property Selection As DocumentReference
    Get
      ' DirectCast throws InvalidCastException if Source holds another type.
      Return DirectCast(MyBase.Source, DocumentReference)
    End Get
  End Property
End Class

Public Class SelectionCacheItemValueChangedFeed
  Inherits SelectionFeed

  Private _cacheItem As CacheItem

  Friend Sub New(ByVal source As DocumentReference, ByVal cacheItem As CacheItem)
    ' The message is built before the base call, so a null source or cacheItem fails here with
    ' NullReferenceException.
    MyBase.New($"Selection {source.Id} variable {cacheItem.Id} changed to {cacheItem.Value}", source)
    _cacheItem = cacheItem
  End Sub

  Public ReadOnly Property CacheItem As CacheItem
    Get
      Return _cacheItem
    End Get
  End Property

End Class

Public Class PendingChangesCommittedFeed
  Inherits SelectionFeed

  Private _parameterIds As String()

  Friend Sub New(message As String, source As DocumentReference, parameterIds As String())
    MyBase.New(message, source)
    ' The caller's array is kept as is, so later edits to it show through ParameterIds.
    _parameterIds = parameterIds

  End Sub

  Friend ReadOnly Property ParameterIds As String()
    Get
      Return _parameterIds
    End Get
  End Property
End Class

Public Class PendingChangesClearedFeed
  Inherits SelectionFeed

  Private _parameterIds As String()

  Friend Sub New(message As String, source As DocumentReference, parameterIds As String())
    MyBase.New(message, source)
    _parameterIds = parameterIds
  End Sub

  Public ReadOnly Property ParameterIds As String()
    Get
      Return _parameterIds
    End Get
  End Property
End Class
End Namespace
