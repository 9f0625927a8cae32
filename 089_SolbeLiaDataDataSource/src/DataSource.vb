' An abstract base for data sources that fill a data set when asked to. Subclasses supply ToXml,
' FillDataset and FillTable. The base class listens to the NeedsUpdate and TableNeedsUpdate events
' of whichever DataSet is assigned, calls the matching fill method, and traces entry, errors and
' exit around each call. It also watches its DataTableSourceCollection and keeps every item's
' DataSource pointing at the owning instance. Interface callers reach the overridable fill methods
' through private explicit implementations.
Imports System.Collections.Specialized
Imports SolbeLia.Interfaces.Data
Imports SolbeLia.Library.Diagnostics
Imports System.Xml.Linq

''' <summary>
''' Owns the table-source collection and keeps each item's DataSource back-reference in step
''' with it.
''' </summary>
Public MustInherit Class DataSource
    Implements IDataSource

    ''' <summary>
    ''' The identity fields can be written only inside this assembly, through the Friend setters,
    ''' but anyone can read them through IDataSource.
    ''' </summary>
    Private _id As String
    Private _name As String
    Private _description As String

    ''' <summary>
    ''' WithEvents moves the update handlers to whatever DataSet is assigned. Assigning Nothing
    ''' detaches them.
    ''' </summary>
    Private WithEvents _dataSet As DataSet
    Private WithEvents _dataTableSources As DataTableSourceCollection

    Public MustOverride Function ToXml() As XElement Implements IDataSource.ToXml

    ''' <summary>
    ''' The NeedsUpdate handler ignores the Boolean result, so a failure reaches the raiser only if
    ''' this method throws.
    ''' </summary>
    Public MustOverride Function FillDataset(ByVal fillData As Boolean) As Boolean

    ''' <summary>
    ''' The TableNeedsUpdate handler also discards this result, so an override must throw to signal
    ''' failure to the raiser.
    ''' </summary>
    Protected MustOverride Function FillTable(ByVal table As DataTable, ByVal fillData As Boolean) As Boolean

    Protected Sub New()
        ' Created here so the CollectionChanged handler is attached from the start. The
        ' property is read-only.
        _dataTableSources = New DataTableSourceCollection()
    End Sub

    Public Property Id() As String Implements IDataSource.Id
        Get
            Return _id
        End Get
        Friend Set(ByVal value As String)
            _id = value
        End Set
    End Property

    Public Property Name() As String Implements IDataSource.Name
        Get
            Return _name
        End Get
        Friend Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property Description() As String Implements IDataSource.Description
        Get
            Return _description
        End Get
        Friend Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public Property DataSet() As DataSet
        Get
            Return _dataSet
        End Get
        Set(ByVal value As DataSet)
            _dataSet = value
        End Set
    End Property

    Public ReadOnly Property DataTableSources() As DataTableSourceCollection
        Get
            Return _dataTableSources
        End Get
    End Property

    ''' <summary>
    ''' Sources that have no connection report success.
    ''' </summary>
    Public Overridable Function TestConnection() As Boolean
        ' Sources that have a real connection override this to do an actual check.
        Return True
    End Function

    Private Sub _dataSet_NeedsUpdate(ByVal Sender As Object, ByVal e As DataSetEventArgs) Handles _dataSet.NeedsUpdate
        StructuredTraceSource.Instance.TraceInformation("DataSet needs update...")
        ' Leave is called once on the success path and once in the catch before rethrowing, so the
        ' Enter scope is closed whether or not FillDataset throws.
        StructuredTraceSource.Instance.Enter()
        Try
            ' Exceptions are rethrown to whoever raised NeedsUpdate.
            FillDataset(e.FillData)
        Catch ex As Exception
            StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, $"Error: {ex.Message}")
            StructuredTraceSource.Instance.Leave()
            Throw

        End Try
        ' This line is reached only on success, because the catch path has already closed the
        ' scope.
        StructuredTraceSource.Instance.Leave()

        StructuredTraceSource.Instance.TraceInformation("DataSet updated successfully")
    End Sub

    Private Sub _dataSet_TableNeedsUpdate(ByVal sender As Object, ByVal e As TableEventArgs) Handles _dataSet.TableNeedsUpdate
        ' Unlike the NeedsUpdate handler, Enter runs before the first message and Leave runs after
        ' the success message, so both messages fall inside the scope.
        StructuredTraceSource.Instance.Enter()
        StructuredTraceSource.Instance.TraceInformation("DataTable needs update...")
        Try
            FillTable(e.Table, e.FillData)
        Catch ex As Exception
            ' This traces the whole exception object, while the NeedsUpdate handler traces only
            ' its message.
            StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, ex)
            StructuredTraceSource.Instance.Leave()
            Throw
        End Try
        StructuredTraceSource.Instance.TraceInformation("DataTable updated successfully")
        StructuredTraceSource.Instance.Leave()
    End Sub

    Private Sub _dataFiles_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs) Handles _dataTableSources.CollectionChanged
        ' Actions not listed here, such as Move, leave every back-reference unchanged.
        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                For Each dt As DataTableSource In e.NewItems
                    ' DataFile.UpdateTable reaches the DataSet through this back-reference.
                    dt.DataSource = Me
                Next
            Case NotifyCollectionChangedAction.Remove
                For Each dt As DataTableSource In e.OldItems
                    dt.DataSource = Nothing
                Next
            ' Old items are detached before new ones are attached, so an item that is both removed
            ' and re-added in one replace ends up pointing at this source.
            Case NotifyCollectionChangedAction.Replace
                For Each dt As DataTableSource In e.OldItems
                    dt.DataSource = Nothing
                Next
                For Each dt As DataTableSource In e.NewItems
                    dt.DataSource = Me
                Next
            Case NotifyCollectionChangedAction.Reset
                ' A Reset event may carry no OldItems, and this check avoids iterating Nothing.
                If e.OldItems IsNot Nothing Then
                    For Each dt As DataTableSource In e.OldItems
                        dt.DataSource = Nothing
                    Next
                End If
                ' Whatever the collection holds after the reset is reattached. For example, after
                ' a clear the collection is empty and the loop runs zero times.
                For Each dt As DataTableSource In _dataTableSources
                    dt.DataSource = Me
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Routes interface calls to the overridable members, so subclass overrides apply.
    ''' </summary>
    Private Function IDataSource_FillDataset(ByVal fillData As Boolean) As Boolean Implements IDataSource.FillDataset
        ' Because FillDataset is overridable, the call dispatches to the subclass override.
        Return FillDataset(fillData)
    End Function

    Private Function IDataSource_FillTable(ByVal table As System.Data.DataTable, ByVal fillData As Boolean) As Boolean Implements IDataSource.FillTable
        ' A table that is not this library's DataTable arrives as Nothing.
        Return FillTable(TryCast(table, DataTable), fillData)
    End Function
End Class
