''' <summary>
''' Provides a customized view of the data in a <see cref="DataTable"/>.
''' </summary>
Public Class DataView
    Inherits System.Data.DataView

    ''' <summary>
    ''' Event raised when the value of the <see cref="DataSets"/> property is changed.
    ''' </summary>
    Public Event DataSetsChanged As EventHandler

    ''' <summary>
    ''' Event raised when the value of the <see cref="DataSetRef"/> property is changed.
    ''' </summary>
    Public Event DataSetRefChanged As EventHandler

    ''' <summary>
    ''' Event raised when the value of the <see cref="DataTableRef"/> property is changed.
    ''' </summary>
    Public Event DataTableRefChanged As EventHandler

    ''' <summary>
    ''' Overrides the default to provide initializations.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Assigning this property always re-resolves the view's Table, even when the same
    ''' dictionary is assigned again.
    ''' </summary>
    Private _dataSets As DataSetDictionary
    Public Property DataSets() As DataSetDictionary
        Get
            Return _dataSets
        End Get
        Set(value As DataSetDictionary)
            _dataSets = value
            OnDataSetsChanged(EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Raises the <see cref="DataSetsChanged"/> event for providers.
    ''' </summary>
    ''' <param name="e">The <see cref="EventArgs"/> that contains the event data.</param>
    Protected Sub OnDataSetsChanged(e As EventArgs)
        ' The table is re-resolved before DataSetsChanged is raised, so handlers already see
        ' the new Table.
        UpdateDataTable()
        RaiseEvent DataSetsChanged(Me, e)
    End Sub

    Private _dataSetRef As String = String.Empty
    ''' <summary>
    ''' Gets or sets the identifier of the dataset used as the datasource for this view.
    ''' </summary>
    Public Property DataSetRef() As String
        Get
            Return _dataSetRef
        End Get
        Set(value As String)
            ' Nothing is stored as an empty string, so the lookups in UpdateDataTable never
            ' receive Nothing.
            If value Is Nothing Then
                value = String.Empty

            End If
            _dataSetRef = value
            OnDataSetRefChanged(EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Raises the <see cref="DataSetRefChanged"/> event for providers.
    ''' </summary>
    ''' <param name="e">The <see cref="EventArgs"/> that contains the event data.</param>
    Protected Overridable Sub OnDataSetRefChanged(e As EventArgs)
        ' The event is raised before the table is re-resolved, so handlers still see the
        ' previous Table.
        RaiseEvent DataSetRefChanged(Me, e)
        UpdateDataTable()
    End Sub


    Private _dataTableRef As String = String.Empty
    ''' <summary>
    ''' Gets or sets the identifier of the table used as the datasource for this view.
    ''' </summary>
    Public Property DataTableRef() As String
        Get
            Return _dataTableRef
        End Get
        Set(value As String)
            If value Is Nothing Then
                value = String.Empty

            End If
            _dataTableRef = value
            OnDataTableRefChanged(EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Raises the <see cref="DataTableRefChanged"/> event for providers.
    ''' </summary>
    ''' <param name="e">The <see cref="EventArgs"/> that contains the event data.</param>
    Protected Overridable Sub OnDataTableRefChanged(e As EventArgs)
        ' As with DataSetRef, handlers run before the table is re-resolved and see the
        ' previous Table.
        RaiseEvent DataTableRefChanged(Me, e)
        UpdateDataTable()
    End Sub

    Private WithEvents _filters As New DataFilterCollection
    ''' <summary>
    ''' Gets the <see cref="DataFilterCollection"/> object which contains the filters applied
    ''' to the underlying <see cref="DataTable"/> object within a <see cref="DataSet"/>.
    ''' </summary>
    Public ReadOnly Property Filters As DataFilterCollection
        Get
            Return _filters
        End Get
    End Property

    ''' <summary>
    ''' Updates the internal table.
    ''' </summary>
    Private Sub UpdateDataTable()
        ' This stays Nothing when there are no data sets, no matching set or no matching
        ' table. The view is then detached instead of keeping a stale table.
        Dim sourceTable As DataTable = Nothing 'used for clear if not found
        If _dataSets IsNot Nothing Then
            If _dataSets.ContainsKey(_dataSetRef) Then
                Dim sourceSet As DataSet = Me.DataSets(_dataSetRef)
                ' The table Id is matched first and the table name is only a fallback. The
                ' typed range variable casts each table in the set to this library's
                ' DataTable.
                Dim tables = From dt As DataTable In sourceSet.Tables Where dt.Id = _dataTableRef
                ' If several tables share the same Id, the first one in the collection wins.
                If tables.Count > 0 Then
                    'get table using _dataTableRef
                    sourceTable = tables.First
                Else
                    If sourceSet.Tables.Contains(_dataTableRef) Then
                        sourceTable = CType(sourceSet.Tables(_dataTableRef), DataTable)
                    Else
                        'cannot find given table in given tableref
                        sourceTable = Nothing
                    End If
                End If
            End If
        End If
        MyBase.Table = sourceTable
    End Sub


    ''' <summary>
    ''' Any filter that is added, removed, replaced or has its value changed rebuilds the whole
    ''' RowFilter. An empty collection yields an empty string, which removes filtering.
    ''' </summary>
    Private Sub _filters_Changed(sender As Object, e As EventArgs) Handles _filters.Changed
        Me.RowFilter = Filters.ToString
    End Sub
End Class
