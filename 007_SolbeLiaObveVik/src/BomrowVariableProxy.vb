' Adapts a BOM row to the variable proxy base class. The row acts as the proxy source and provides
' the global, configuration, model and all-configurations caches. The item and item-reference
' caches are always empty. When a row is given, the constructor subscribes to its feed, routing it
' to HandleCacheItemFeed, and Dispose clears the row and ends that subscription. When the row is
' Nothing, every row-based cache property returns an empty sequence.
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
Partial Public Class BomrowVariableProxy : Inherits VariableProxy

    Friend Sub New(row As BomRow, definition As VariableSection)
        MyBase.New(definition)
        _bomRow = row
        If _bomRow IsNot Nothing Then
            ' The subscription is kept in a field so Dispose can end it. With no row, nothing is
            ' subscribed and the field stays Nothing.
            _bomrowSubscription =
          _bomRow.Subscribe(AddressOf HandleCacheItemFeed)
        End If

    End Sub

    Public Overrides ReadOnly Property ProxySource As IVariableSource
        Get
            Return _bomRow
        End Get
    End Property

    Protected Overrides ReadOnly Property GlobalCaches As IEnumerable(Of Cache)
        Get
            If _bomRow Is Nothing Then
                Return {}
            Else
                Return {_bomRow.GlobalCache}
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property VariableSources As IEnumerable(Of IVariableSource)
        Get
            Return {_bomRow}
        End Get
    End Property

    Protected Overrides ReadOnly Property ConfigurationCaches As IEnumerable(Of Cache)
        Get

            If _bomRow Is Nothing Then
                Return {}
            Else
                ' Except removes a Nothing configuration cache, so a row without one gives an
                ' empty sequence rather than one holding Nothing.
                Return {_bomRow.ConfigurationCache}.Except({Nothing})
            End If

        End Get
    End Property

    Protected Overrides ReadOnly Property ModelCaches As IEnumerable(Of Cache)
        Get
            If _bomRow Is Nothing Then
                Return {}
            Else
                Return {_bomRow.ModelCache}
            End If


        End Get
    End Property

    Protected Overrides ReadOnly Property AllConfigurationsCaches As IEnumerable(Of Cache)
        Get
            If _bomRow Is Nothing Then
                Return {}
            Else
                ' The row's sequence is returned as it is, unlike the other cache properties,
                ' which each wrap one cache in an array.
                Return _bomRow.AllConfigurationsCaches
            End If


        End Get
    End Property

    Protected Overrides ReadOnly Property ItemCaches As IEnumerable(Of Cache)
        Get
            Return {}
        End Get
    End Property

    Protected Overrides ReadOnly Property ItemReferenceCaches As IEnumerable(Of Cache)
        Get
            Return {}
        End Get
    End Property

    Protected Overrides Sub Dispose(disposing As Boolean)

        ' The base is disposed first. Then the row reference is cleared and the subscription is
        ' disposed once and set to Nothing.
        MyBase.Dispose(disposing)
        _bomRow = Nothing
        If _bomrowSubscription IsNot Nothing Then
            _bomrowSubscription.Dispose()
            _bomrowSubscription = Nothing
        End If
    End Sub

    Public Overrides ReadOnly Property Exists As Boolean
        Get
            ' The proxy exists when its source row holds a variable with this definition's Id.
            Return ProxySource.HasVariable(Definition.Id)
        End Get
    End Property

End Class
End Namespace
