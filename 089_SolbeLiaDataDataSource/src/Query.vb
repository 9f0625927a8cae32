Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Xml
Imports SolbeLia.Library.Diagnostics
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

''' <summary>
''' Represents a query that is fetching data from a data source.
''' </summary>
''' <remarks></remarks>
Public Class Query
    Inherits DataTableSource

    Private _updateAutomatically As Boolean

    ''' <summary>
    ''' Gets/Sets a value indicating whether the query should be run automatically
    ''' when the data source containing the query is filled with data.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property UpdateAutomatically() As Boolean
        Get
            Return _updateAutomatically
        End Get
        Set(ByVal value As Boolean)
            _updateAutomatically = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a collection of parameters used by the query.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents _parameters As New ParameterCollection
    Public ReadOnly Property Parameters() As ParameterCollection
        Get
            Return Me._parameters
        End Get
    End Property

    Private _queryString As String
    ''' <summary>
    ''' Gets/Sets the query string.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property QueryString() As String
        Get
            Return Me._queryString
        End Get
        Set(ByVal value As String)
            ' Assigns only when the value differs; no change notification is raised.
            If _queryString <> value Then
                _queryString = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fills the table with the data retrieved from the file.
    ''' </summary>
    ''' <param name="Table">The table to be filled.</param>
    ''' <returns>True if the table was filled with data, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Overrides Function FillTable(ByVal Table As DataTable, ByVal fillData As Boolean) As Boolean
        StructuredTraceSource.Instance.TraceInformation(String.Format("Filling Table {0} by query {1}", Table.TableName, Me.Name))
        StructuredTraceSource.Instance.Enter()
        ' Stays True unless this call had to open the connection itself. The Finally block
        ' closes the connection only when the flag is False, so a connection the caller
        ' already had open is left open.
        Dim disconnectOnExit As Boolean = True
        Try
            ' An empty or missing query string leaves the table with no rows and no columns,
            ' and the method still returns True.
            If String.IsNullOrEmpty(Me.QueryString) Then
                Table.Rows.Clear()
                Table.Columns.Clear()
            Else
                'In case the connection is not open, this will MAKE SURE the connection is open.
                'We don't want to form a "dependency" to a data source, by always opening/closing its connection.
                If DirectCast(Me.DataSource, DataBaseDataSource).Connection Is Nothing Then
                    DirectCast(Me.DataSource, DataBaseDataSource).OpenConnection()
                    disconnectOnExit = False
                End If

                Dim cn As IDbConnection = DirectCast(Me.DataSource, DataBaseDataSource).Connection
                Dim cmd As DbCommand = cn.CreateCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = Me.QueryString
                Dim p As IDbDataParameter
                ' Parameters bind by name, DbType and Value. OleDb and Odbc ignore parameter
                ' names and bind by position, so for them the collection order must match the
                ' order of the ? placeholders in QueryString.
                For Each queryParameter As Parameter In Me.Parameters
                    p = cmd.CreateParameter()
                    p.ParameterName = queryParameter.Name
                    p.DbType = queryParameter.DataType
                    p.Value = queryParameter.Value

                    cmd.Parameters.Add(p)
                Next

                ' Rows go before columns, and the old layout is discarded. The table ends up
                ' holding only what the current query returns.
                Table.Clear()
                Table.Columns.Clear()
                StructuredTraceSource.Instance.TraceInformation(cmd.CommandText)
                If fillData Then
                    Dim adp As DbDataAdapter = Me.CreateAdapter(DirectCast(Me.DataSource, DataBaseDataSource).ConnectionType)
                    adp.SelectCommand = cmd
                    adp.Fill(Table)
                Else
                    ' Schema-only path. The query still runs, but only the column names and
                    ' field types are read; no rows are loaded.
                    Dim reader As IDataReader = cmd.ExecuteReader()
                    For i As Integer = 0 To reader.FieldCount - 1
                        Dim columnName As String = reader.GetName(i)
                        ' Columns were cleared above, so this check only skips repeated column
                        ' names within one result set. With two columns both named Id, only
                        ' the first is added and the second is dropped.
                        Dim schemaColumns = (From c As CustomDataColumn In Table.Columns Where c.ColumnName = columnName)
                        If schemaColumns.Count = 0 Then
                            Dim column As New CustomDataColumn
                            column.ColumnName = reader.GetName(i)
                            column.DataType = reader.GetFieldType(i)
                            Table.Columns.Add(column)
                        End If
                    Next
                    reader.Close()
                End If
            End If
        Catch ex As Exception
            StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, String.Format("Error: {0}", ex.Message))
            ' Every failure surfaces as a QueryException that carries the original exception
            ' as its inner exception.
            StructuredTraceSource.Instance.Leave()
            Throw New QueryException(String.Format("Error: {0}", ex.Message), ex)
        Finally
            If Not disconnectOnExit Then
                DirectCast(Me.DataSource, DataBaseDataSource).CloseConnection()
            End If
        End Try
        StructuredTraceSource.Instance.TraceInformation("DataTable filled successfully")

        StructuredTraceSource.Instance.Leave()
        ' Always True on return; failures are reported only through QueryException.
        Return True
    End Function

    Private Function CreateAdapter(ByVal connectionType As ConnectionType) As DbDataAdapter
        Dim adp As DbDataAdapter = Nothing

        ' Oracle, and any value not listed here, yields Nothing.
        Select Case connectionType
            Case ConnectionType.OleDb
                adp = New System.Data.OleDb.OleDbDataAdapter
            Case ConnectionType.Odbc
                adp = New System.Data.Odbc.OdbcDataAdapter
            Case ConnectionType.SqlServer
                adp = System.Data.SqlClient.SqlClientFactory.Instance.CreateDataAdapter()
            Case ConnectionType.Oracle
                adp = Nothing
        End Select

        Return adp
    End Function

    ''' <summary>
    ''' Implements the logic for parameters as DataSource objects.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _parameters_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _parameters.CollectionChanged
        Dim param As Parameter
        ' Keeps Parameter.Query pointing at the owning query. Only the Add, Remove and Replace
        ' actions update it.
        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                For Each param In e.NewItems
                    param.Query = Me
                Next
            Case NotifyCollectionChangedAction.Remove
                For Each param In e.OldItems
                    param.Query = Nothing
                Next
            Case NotifyCollectionChangedAction.Replace
                For Each param In e.OldItems
                    param.Query = Nothing
                Next
                For Each param In e.NewItems
                    param.Query = Me
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Serializes the object to XML representation.
    ''' </summary>
    ''' <returns>An XElement object that represents the object.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToXml() As System.Xml.Linq.XElement
        ' UpdateAutomatically is written with the invariant culture as True or False.
        ' Parameters are appended as child elements in collection order, which is also their
        ' binding order.
        Dim e As XElement = <data:Query
                                    Id=<%= Me.Id %>
                                    Name=<%= Me.Name %>
                                    Description=<%= Me.Description %>
                                    QueryString=<%= Me.QueryString %>
                                    DataTableRef=<%= Me.TableRef %>
                                    UpdateAutomatically=<%= Me.UpdateAutomatically.ToString(Globalization.CultureInfo.InvariantCulture) %>/>

        Dim result As XElement = e
        For Each queryParameter As Parameter In Me.Parameters
            result.Add(queryParameter.ToXml())
        Next

        Return result
    End Function

End Class
