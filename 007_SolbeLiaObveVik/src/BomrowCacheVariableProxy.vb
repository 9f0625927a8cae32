' Supplies the variable sources and cache lists that variable proxies resolve against, for a proxy
' bound to a row and for one bound to an item. The row proxy subscribes to the row's feeds and
' answers each cache query from the row, or with an empty sequence when it has no row. The item
' proxy passes the item's row to that base and subscribes to the item as well. It replaces the
' global, item and item-reference caches, the source list and ProxySource with the item's own, and
' exposes item PropertyChanged events through an overridable hook. Both route feeds into
' HandleCacheItemFeed and release their subscriptions in Dispose, base first.
Imports Mode = SolbeLia.Cad.Document.Mode
Imports System.ComponentModel
Imports XmlElementSectionBase = SolbeLia.ObveVik.Profile.XmlElementSectionBase
Imports System.Runtime.CompilerServices
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
    Partial Public Class BomrowVariableProxy
        Inherits VariableProxy

        '===========================================================================================
        Friend Sub New(row As BomRow, definition As Profile.VariableSection, initialValue As String)
            ' The row may be Nothing; then no subscription is made and every cache property below
            ' returns an empty sequence.
            MyBase.New(definition, initialValue)
            _bomRow = row

            If _bomRow IsNot Nothing Then
                _bomrowSubscription = _bomRow.Subscribe(Of FeedBase)(AddressOf HandleCacheItemFeed)
            End If
        End Sub

        '===========================================================================================
        Public Overrides ReadOnly Property ProxySource() As IVariableSource
            Get
                ' This is the source that Exists queries; ItemVariableProxy overrides it with the
                ' item.
                Return _bomRow
            End Get
        End Property

        '===========================================================================================
        Protected Overrides ReadOnly Property GlobalCaches() As IEnumerable(Of Cache)
            Get
                ' Like the other cache properties here, this checks _bomRow for Nothing first.
                If _bomRow Is Nothing Then
                    Return {}
                End If

                Return {_bomRow.GlobalCache}
            End Get
        End Property

        '===========================================================================================
        Public Overrides ReadOnly Property VariableSources() As IEnumerable(Of IVariableSource)
            Get
                Return {_bomRow}
            End Get
        End Property

        '===========================================================================================
        Protected Overrides ReadOnly Property ConfigurationCaches() As IEnumerable(Of Cache)
            Get
                If _bomRow Is Nothing Then
                    Return {}
                End If

                ' Except against a one-element array holding Nothing strips a missing cache and
                ' yields distinct entries: with ConfigurationCache Nothing the result is empty,
                ' otherwise it holds that one cache.
                Return {_bomRow.ConfigurationCache}.Except(Of Cache)(New Cache(0) {})
            End Get
        End Property

        '===========================================================================================
        Protected Overrides ReadOnly Property ModelCaches() As IEnumerable(Of Cache)
            Get
                If _bomRow Is Nothing Then
                    Return {}
                End If

                Return {_bomRow.ModelCache}
            End Get
        End Property

        '===========================================================================================
        Protected Overrides ReadOnly Property AllConfigurationsCaches() As IEnumerable(Of Cache)
            Get
                If _bomRow Is Nothing Then
                    Return {}
                End If

                ' Unlike the single-cache properties, this and DerivedConfigurationCaches pass the
                ' row's own sequences through unchanged.
                Return _bomRow.AllConfigurationsCaches
            End Get
        End Property

        '===========================================================================================
        Protected Overrides ReadOnly Property DerivedConfigurationCaches() As IEnumerable(Of Cache)
            Get
                If _bomRow Is Nothing Then
                    Return {}
                End If

                Return _bomRow.DerivedConfigurationCaches
            End Get
        End Property

        '===========================================================================================
        Protected Overrides ReadOnly Property ItemCaches() As IEnumerable(Of Cache)
            Get
                ' A proxy bound to a bare row has no item, so the item-level caches are always
                ' empty here; ItemVariableProxy supplies them.
                Return {}
            End Get
        End Property

        '===========================================================================================
        Protected Overrides ReadOnly Property ItemReferenceCaches() As IEnumerable(Of Cache)
            Get
                Return {}
            End Get
        End Property

        '===========================================================================================
        Protected Overrides Sub Dispose(disposing As Boolean)
            ' The base dispose runs first, then the row reference and its subscription are
            ' dropped. On a repeated call the subscription is already Nothing and is skipped.
            MyBase.Dispose(disposing)

            _bomRow = Nothing

            If _bomrowSubscription IsNot Nothing Then
                _bomrowSubscription.Dispose()
                _bomrowSubscription = Nothing
            End If
        End Sub

        '===========================================================================================
        Public Overrides ReadOnly Property Exists As Boolean
            Get
                ' Asks whichever source ProxySource returns, so for an item proxy existence is
                ' checked on the item rather than on its row.
                Return Me.ProxySource.HasVariable(Definition.Id)
            End Get
        End Property
    End Class

    '==================================================================================================
    Partial Public Class ItemVariableProxy
        Inherits BomrowVariableProxy

        '===========================================================================================
        Friend Sub New(item As Item, definition As Profile.VariableSection, initialValue As String)
            ' item.BomRow may be Nothing, in which case the base skips its row subscription. The
            ' item subscription is always made, so feeds from both row and item can reach
            ' HandleCacheItemFeed.
            MyBase.New(item.BomRow, definition, initialValue)
            _item = item
            _itemSubscription = _item.Subscribe(Of FeedBase)(AddressOf HandleCacheItemFeed)
        End Sub

        '===========================================================================================
        Private WithEvents _item As Item

        '===========================================================================================
        Public ReadOnly Property Item() As Item
            Get
                Return _item
            End Get
        End Property

        '===========================================================================================
        Public Overrides ReadOnly Property ProxySource() As IVariableSource
            Get
                Return _item
            End Get
        End Property

        '===========================================================================================
        Protected Overrides ReadOnly Property GlobalCaches() As IEnumerable(Of Cache)
            Get
                ' Global values come from the application reached through the item's mode rather
                ' than from the row, so they resolve even without a row.
                Return {_item.Mode.Application.GlobalCache}
            End Get
        End Property

        '===========================================================================================
        Protected Overrides ReadOnly Property ItemCaches() As IEnumerable(Of Cache)
            Get
                ' The item caches are the item's ReferencedItemCache, while ItemReferenceCaches
                ' below returns its ItemCache.
                Return {_item.ReferencedItemCache}
            End Get
        End Property

        '===========================================================================================
        Protected Overrides ReadOnly Property ItemReferenceCaches() As IEnumerable(Of Cache)
            Get
                Return {_item.ItemCache}
            End Get
        End Property

        '===========================================================================================
        Public Overrides ReadOnly Property VariableSources() As IEnumerable(Of IVariableSource)
            Get
                ' Sources are listed row before item: the public row if set, otherwise the
                ' internal row, otherwise only the item. Example: with BomRow Nothing and an
                ' InternalBomRow present, the result is {InternalBomRow, item}.
                If _item.BomRow Is Nothing Then
                    If _item.InternalBomRow Is Nothing Then
                        Return {_item}
                    End If

                    Return {_item.InternalBomRow, _item}
                End If

                Return {_item.BomRow, _item}
            End Get
        End Property

        '===========================================================================================
        Protected Overrides Sub Dispose(disposing As Boolean)
            ' The base dispose clears the row and its subscription first. Clearing the WithEvents
            ' _item then detaches ItemPropertyChanged before the item subscription is released.
            MyBase.Dispose(disposing)
            _item = Nothing

            If _itemSubscription IsNot Nothing Then
                _itemSubscription.Dispose()
                _itemSubscription = Nothing
            End If
        End Sub

        '===========================================================================================
        Protected Overridable Sub ItemPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _item.PropertyChanged
        End Sub
    End Class
End Namespace
