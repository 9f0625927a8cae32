Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' One variable over all items selected in the mode: it reads and writes the caches of every
    ''' selected item at once and follows the feeds of each of them.
    ''' </summary>
    Public Class MultiSelectionVariableProxy
        Inherits VariableProxy

        Private _source As SelectedItemProxy
        Private ReadOnly _subscriptions As New List(Of IDisposable)

        Friend Sub New(source As SelectedItemProxy, definition As VariableSection, initialValue As String)
            MyBase.New(definition, initialValue)
            _source = source
            NotifySelectionsChanged()
        End Sub

        Public ReadOnly Property Selections As IList(Of Item)
            Get
                Return _source.Mode.Selections
            End Get
        End Property

        ''' <summary>
        ''' Old subscriptions are disposed before resubscribing, so each selected item feeds this
        ''' proxy once.
        ''' </summary>
        Public Sub NotifySelectionsChanged()
            For Each subscription In _subscriptions
                subscription.Dispose()
            Next
            _subscriptions.Clear()
            For Each selection In Selections.ToArray
                _subscriptions.Add(selection.Subscribe(Of FeedBase)(AddressOf HandleCacheItemFeed))
            Next
            NotifyValueChanged()
        End Sub

        Public Overrides ReadOnly Property ProxySource As IVariableSource
            Get
                Return _source
            End Get
        End Property

        Public Overrides ReadOnly Property VariableSources As IEnumerable(Of IVariableSource)
            Get
                Return Selections.Cast(Of IVariableSource)()
            End Get
        End Property

        Public Overrides ReadOnly Property Exists As Boolean
            Get
                Return ProxySource.HasVariable(Me.Definition.Id)
            End Get
        End Property

        Protected Overrides ReadOnly Property GlobalCaches As IEnumerable(Of Cache)
            Get
                Return {_source.Mode.Application.GlobalCache}
            End Get
        End Property

        Protected Overrides ReadOnly Property ConfigurationCaches As IEnumerable(Of Cache)
            Get
                Return Rows.Select(Function(r) r.ConfigurationCache).Except({Nothing})
            End Get
        End Property

        Protected Overrides ReadOnly Property ModelCaches As IEnumerable(Of Cache)
            Get
                Return Rows.Select(Function(r) r.ModelCache)
            End Get
        End Property

        Protected Overrides ReadOnly Property AllConfigurationsCaches As IEnumerable(Of Cache)
            Get
                Return Rows.SelectMany(Function(r) r.AllConfigurationsCaches)
            End Get
        End Property

        Protected Overrides ReadOnly Property DerivedConfigurationCaches As IEnumerable(Of Cache)
            Get
                Return Rows.SelectMany(Function(r) r.DerivedConfigurationCaches)
            End Get
        End Property

        Protected Overrides ReadOnly Property ItemCaches As IEnumerable(Of Cache)
            Get
                Return Selections.Select(Function(s) s.ReferencedItemCache)
            End Get
        End Property

        Protected Overrides ReadOnly Property ItemReferenceCaches As IEnumerable(Of Cache)
            Get
                Return Selections.Select(Function(s) s.ItemCache)
            End Get
        End Property

        ''' <summary>
        ''' The BOM rows of the selected items that have one.
        ''' </summary>
        Private ReadOnly Property Rows As IEnumerable(Of BomRow)
            Get
                Return Selections.Where(Function(s) s.BomRow IsNot Nothing).Select(Function(s) s.BomRow)
            End Get
        End Property

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            For Each subscription In _subscriptions
                subscription.Dispose()
            Next
            _subscriptions.Clear()
            _source = Nothing
        End Sub

    End Class

End Namespace
