Imports System.Xml.Linq
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Diagnostics
Imports SolbeLia.Library.Xml
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

''' <summary>
''' Represents one table of in-memory data.
''' </summary>
Public Class DataTable
    Inherits System.Data.DataTable

    ''' <summary>
    ''' The Id stays "TempId" until it is set. Parse overwrites it with the Id attribute, which
    ''' is Nothing when the attribute is absent.
    ''' </summary>
    Private _id As String = "TempId"
    ''' <summary>
    ''' Gets or sets the collection of ObjectId values for the elements that contain this item.
    ''' </summary>
    Public Property Id() As String
        Get
            Return _id
        End Get
        Set(value As String)
            _id = value
        End Set
    End Property

    Private _description As String
    ''' <summary>
    ''' Gets or sets the description of this item.
    ''' </summary>
    Public Shadows Property Description() As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property

    ''' <summary>
    ''' Initialises a new instance of the <see cref="DataTable"/> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initialises a new instance of the <see cref="DataTable"/> class using 
    ''' the given table name.
    ''' </summary>
    ''' <param name="tableName">The string to use as the <see cref="System.Data.DataTable.TableName"/>.</param>
    Public Sub New(tableName As String)
        MyBase.New(tableName)
    End Sub

    ''' <summary>
    ''' Reads both columns and rows. The result is False when either the Columns or the Rows
    ''' element is missing.
    ''' </summary>
    Public Function Read(source As XElement) As Boolean

        Return Read(source, True)

    End Function

    ''' <summary>
    ''' Reads the definition of the tables columns and purpose from the given source.
    ''' </summary>
    ''' <returns>True if successful, False otherwise.</returns>
    Public Function Read(source As XElement, fillData As Boolean) As Boolean
        ' Only the first Columns element is read; any further ones are ignored.
        Dim columns = source.<data:Columns>
        If columns.Count = 0 Then
            'no columns collection found!
            Return False
        End If
        For Each col In columns.First.<data:Column>
            Dim column As New CustomDataColumn
            ' A missing attribute yields Nothing for that property.
            column.Id = col.@Id
            column.ColumnName = col.@Name
            column.Description = col.@Description
            'deal with type:
            Dim dataTypeString As String = col.@DataType
            If String.IsNullOrEmpty(dataTypeString) Then
                dataTypeString = "System.String"
            End If
            ' Unqualified names get a "System." prefix, so "Int32" becomes "System.Int32".
            ' Without an assembly name, Type.GetType searches only the calling assembly and
            ' mscorlib.
            If dataTypeString.Contains(".") = False Then
                dataTypeString = "System." + dataTypeString
            End If
            ' With throwOnError False, an unknown name returns Nothing. With ignoreCase False,
            ' "int32" is not found.
            Dim dataTypeType As Type = Type.GetType(dataTypeString, False, False)
            If dataTypeType Is Nothing Then
                StructuredTraceSource.Instance.TraceInformation(String.Format("Warning: Failed to find type {0}, assuming System.Object", dataTypeString))
                ' An unresolved type falls back to a String column, so the read continues.
                dataTypeType = GetType(String)
            End If
            column.DataType = dataTypeType
            ' A column whose name already exists is skipped and keeps its current type.
            ' Reading twice therefore adds no duplicate columns, but it still appends the rows
            ' again.
            If Me.Columns.Contains(column.ColumnName) = False Then
                Me.Columns.Add(column)
            End If
        Next
        ' The columns are kept even when the Rows element is missing and False is returned.
        If fillData Then
            'now rows with data!
            Dim rows = source.<data:Rows>
            If rows.Count = 0 Then
                'no rows collection found!
                Return False
            End If
            ' Each Row element is appended to the rows already in the table.
            For Each row In rows.First.<data:Row>
                'for each row then
                Dim dataList As New List(Of Object)
                Dim dataElements As List(Of XElement) = row.<data:Data>.ToList()
                Dim columnIndex As Integer
                For Each data As XElement In dataElements
                    ' XElement compares by reference, so IndexOf gives the element's position.
                    ' The nth Data element fills the nth column, and names are not checked.
                    columnIndex = dataElements.IndexOf(data)
                    ' Data elements beyond the column count are dropped, so Rows.Add never
                    ' receives more values than there are columns. A row with fewer values
                    ' leaves the remaining columns at their defaults.
                    If columnIndex + 1 <= Me.Columns.Count Then
                        'dont check if we have already enough columns, or we trust naming sequence...
                        'if in fact it fails, then no columns have catched up with data, add no values
                        'turn the string into the required column type:
                        Dim column As DataColumn = Me.Columns(columnIndex)
                        Dim ds As String = data.Value
                        Dim obj As Object
                        Try
                            'generally for numbers, allowed to throw error here if they are bad.
                            obj = Convert.ChangeType(ds, column.DataType) 'fingers crossed.
                            dataList.Add(obj)
                        Catch ex As Exception
                            'at least give it a shot and put a null value in...
                            dataList.Add(Nothing)
                        End Try
                    End If
                Next
                ' A Row with no Data elements still adds a row of default values.
                Me.Rows.Add(dataList.ToArray)
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Parses a <see cref="DataTable"/> object from a given XElement source.
    ''' </summary>
    ''' <param name="source">The XElement containing the DataTable in xaml.</param>
    ''' <returns>A DataTable parsed from the given XElement.</returns>
    ''' <remarks>
    ''' Parse basically just reads in the definition of the table.
    ''' </remarks>
    Public Shared Function Parse(source As XElement) As DataTable
        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If
        Dim sourceName = source.Name
        Dim result = <data:DataTable/>
        ' Only a DataTable element in the schema namespace is accepted; any other element
        ' throws.
        If sourceName <> result.Name Then
            Throw New InvalidOperationException()
        End If
        Dim table As New DataTable
        table.Id = source.@Id
        table.TableName = source.@Name
        table.Description = source.@Description
        ' The Boolean result is discarded, so a source without Columns or Rows returns a
        ' partly read table without an error.
        table.Read(source)
        Return table
    End Function

    ''' <summary>
    ''' Returns a XElement for the given DataTable containing the tables name, description, data format and data.
    ''' </summary>
    ''' <returns>XElement for this DataTable.</returns>
    Public Function ToXml() As XElement

        'Build the xml for this table.
        Dim result = <data:DataTable Id=<%= Me.Id %> Name=<%= Me.TableName %> Description=<%= Me.Description %>/>
        'Build xml for columns
        Dim columns = <data:Columns/>
        For Each dataColumn As DataColumn In Me.Columns
            Dim idString As String
            ' Custom columns keep their own Id. Other columns get "ColumnName@DataSetName",
            ' for example "Price@Sales", so the table must belong to a DataSet.
            If GetType(CustomDataColumn).IsAssignableFrom(dataColumn.GetType) Then
                idString = CType(dataColumn, CustomDataColumn).Id
            Else
                'hack to assign unique id - for saved datasets, ids only need be unique within the set so table name adequate id
                'grr but the convertertorator for the lib assumes anything with an id ends in @dataset so that filtering the tables... 
                idString = dataColumn.ColumnName + "@" + Me.DataSet.DataSetName
            End If
            ' DataType is written as a full type name such as "System.Int32", which Read
            ' resolves again.
            columns.Add(<data:Column Id=<%= idString %> Name=<%= dataColumn.ColumnName %> DataType=<%= dataColumn.DataType.ToString() %>/>)
        Next
        result.Add(columns)

        'Create rows based on the default view
        Dim rows = <data:Rows/>

        ' Rows follow the DefaultView, so the XML reflects its current Sort. Its RowFilter is
        ' lifted while writing, so rows it excludes are written too.
        Dim rowFilter As String = Me.DefaultView.RowFilter
        Me.DefaultView.RowFilter = String.Empty
        For Each dataRow As System.Data.DataRowView In Me.DefaultView 'used to believed that rowview not necessary for non sorted table - is rwong.
            Dim row = <data:Row/>
            For Each dataColumn As DataColumn In Me.Columns
                'get the data value and convert to string
                Dim vs As String = String.Empty
                ' The lookup uses Caption, which matches a column only while Caption equals
                ' ColumnName, as it does by default.
                Dim v As Object = dataRow(dataColumn.Caption)
                ' DBNull is not Nothing and converts to an empty string, so null cells are
                ' written as empty Data elements.
                If v IsNot Nothing Then
                    vs = v.ToString
                End If
                row.Add(<data:Data><%= vs %></data:Data>)
            Next
            rows.Add(row)
        Next
        Me.DefaultView.RowFilter = rowFilter
        result.Add(rows)
        'Remove namespace declarations.
        XmlProcessor.RemoveNamespaceDeclarations(result)
        Return result
    End Function
    ''' <summary>
    ''' When the sort order has updated, write that updated order back to
    ''' the table.
    ''' </summary>
    ''' <remarks>
    ''' Use a hack like function to just rewrite the sort order on the table so we can sort it.
    ''' </remarks>
    Public Sub ApplySortFromDefaultView()
        ' Clone copies the schema only, with no rows.
        Dim nextTable As System.Data.DataTable = Me.Clone
        Dim rowFilter As String = Me.DefaultView.RowFilter
        Me.DefaultView.RowFilter = String.Empty
        ' The rows are copied into the clone in view order first, because Rows.Clear below
        ' empties the view as well.
        For i = 0 To Me.DefaultView.Count - 1
            Dim row = DefaultView.Item(i)
            Dim newRow As DataRow = nextTable.NewRow
            For x = 0 To Me.Columns.Count - 1
                newRow.Item(x) = row.Item(x)
            Next
            nextTable.Rows.Add(newRow)
        Next
        Me.DefaultView.RowFilter = rowFilter
        ' The RowFilter is lifted while copying, so rows it excludes are kept, and every
        ' re-added row has the Added state.
        Me.Rows.Clear()
        For i = 0 To nextTable.Rows.Count - 1
            Dim exportrow = Me.NewRow
            For x = 0 To Me.Columns.Count - 1
                exportrow.Item(x) = nextTable.Rows.Item(i).Item(x)
            Next
            ' The physical row order now matches the view's sort order, which still applies
            ' afterwards.
            Me.Rows.Add(exportrow)
        Next
    End Sub


    ''' <summary>
    ''' Event raised when the tables values have been updated. Used so
    ''' that companion report db can be updated when open.
    ''' </summary>
    Public Event NeedsUpdate As TableEventHandler


    ''' <summary>
    ''' Raises the <see cref="NeedsUpdate"/> event for providers.
    ''' </summary>
    ''' <param name="e">The <see cref="TableEventArgs"/> that contains the event data.</param>
    Protected Overridable Sub OnNeedsUpdate(e As TableEventArgs) 'protected vitrual so that derived class may override this method when raising an event.
        RaiseEvent NeedsUpdate(Me, e)
    End Sub

    ''' <summary>
    ''' Invokes the action to raise the needs update event.
    ''' </summary>
    ''' <param name="fillData">True if the underlying data should be refreshed, otherwise False.</param>
    Public Sub Update(fillData As Boolean)
        OnNeedsUpdate(New TableEventArgs(Me, fillData))
    End Sub

    ''' <summary>
    ''' Invokes the action to raise the needs update event.
    ''' </summary>
    Public Sub Update()
        OnNeedsUpdate(New TableEventArgs(Me))
    End Sub
End Class
