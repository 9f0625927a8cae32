' Maps a list section of the profile onto a SQLite table named by the section's Id, with an
' autoincrement id column followed by one varchar column per data column, in the order of Columns.
' The Create*Command methods build the SQL for that table from Columns and Id, and the reading
' code depends on that shared order: field 0 is always id and field i belongs to Columns(i - 1).
' VerifyTableExists brings an existing table into line with the configured columns by copying it
' through a temporary table, then calls DeserializeData when the table is empty. Synchronization
' state is kept as one text value per table in a Synchronization table. UpdateSynchronizationData
' writes that value and NeedsSynchronization compares it with GetSynchronizationData. The two
' Convert methods copy this list into a new section, point every ListRef attribute at the new Id
' and then remove this section.
Option Strict On
Option Explicit On
Option Infer On

Imports SolbeLia.Interfaces.Application
Imports System.Data
Imports System.Data.SQLite
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Threading
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

Partial Public MustInherit Class ListSection
    Inherits UserDefinedProfileSection

    ''' <summary>
    ''' Filled only by CreateChildren and exposed read-only through Synchronizations; elements for
    ''' which Parse returns Nothing are not kept.
    ''' </summary>
    Private ReadOnly _synchronizations As New List(Of ListSynchronizationSection)

    Protected Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New()
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()
        ' Descendants yields elements at every depth below Synchronizations, not just direct
        ' children, so each nested element is offered to Parse; the list is not cleared here, so
        ' each call appends.
        For Each e In Me.Element.Elements(GetName("Synchronizations")).Descendants()
            Dim synchronizationSection = ListSynchronizationSection.Parse(e, Me)
            If synchronizationSection IsNot Nothing Then _synchronizations.Add(synchronizationSection)
        Next
    End Sub

    Public Overridable ReadOnly Property IsEditable As Boolean
        Get
            ' Base lists are not editable; derived sections override this together with
            ' LaunchEditor.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' LaunchEditor is a function to launch a list editor or possibly another editor.
    ''' </summary>
    ''' <returns>ListEditorListener to get notification upon closing.</returns>
    Public Overridable Function LaunchEditor(listEditorExecutable As String) As ListEditorListener
        ' The base returns Nothing, meaning no editor was started and there is no listener to wait
        ' on.
        Return Nothing
    End Function

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property Name As String
            Get
                Return Me.Property("Name").Value
            End Get
            Set
                Me.Property("Name").Value = Value
            End Set
        End Property

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property Description As String
            Get
                Return Me.Property("Description").Value
            End Get
            Set
                Me.Property("Description").Value = Value
            End Set
        End Property

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property SynchronizationMode As ListSynchronizationMode
        Get
            ' The mode is stored as the enum member's name; a missing or empty value reads as
            ' Automatic, and any other text goes to Enum.Parse, which is case-sensitive and throws
            ' ArgumentException for a name not in ListSynchronizationMode.
            Dim value = Me.Property("SynchronizationMode").Value
            If String.IsNullOrEmpty(value) Then
                Return ListSynchronizationMode.Automatic
            End If

            Return CType([Enum].Parse(GetType(ListSynchronizationMode), value), ListSynchronizationMode)
        End Get
        Set
            ' Writes the member name, for example Automatic becomes "Automatic", which is the form
            ' the getter parses back.
            Me.Property("SynchronizationMode").Value = [Value].ToString
        End Set
    End Property

    Public Function CreateColumnNameToIdMap() As Dictionary(Of String, String)
        ' The indexer overwrites, so duplicate names keep the last column's Id: columns named "A"
        ' with Ids x and then y leave "A" mapped to y.
        Dim idMap As New Dictionary(Of String, String)
        For Each column In Me.Columns
            idMap.Item(column.Name) = column.Id
        Next
        Return idMap
    End Function

    Public Function CreateColumnIdToNameMap() As Dictionary(Of String, String)
        ' Add throws ArgumentException on a duplicate Id, unlike the name map above, which
        ' silently overwrites.
        Dim idMap As New Dictionary(Of String, String)
        For Each column In Me.Columns
            idMap.Add(column.Id, column.Name)
        Next
        Return idMap
    End Function

    Public Overridable ReadOnly Property Columns As IEnumerable(Of DataColumnSectionBase)
        Get
            ' The order of this sequence fixes the column order in every statement built below and
            ' the @colN numbering in CreateInsertCommand. Indexing it as cols(i) in VB resolves to
            ' ElementAtOrDefault.
            Return FindChildren(Of DataColumnSectionBase)(Nothing)
        End Get
    End Property

    Public Overridable ReadOnly Property Synchronizations As IEnumerable(Of ListSynchronizationSection)
        Get
            Return _synchronizations
        End Get
    End Property

    Public Function GetColumn(id As String) As DataColumnSection
        ' Columns that are only DataColumnSectionBase are filtered out; the result is Nothing when
        ' no DataColumnSection has the given Id.
        Return (From column In Me.Columns Where TypeOf column Is DataColumnSection And column.Id = id Select TryCast(column, DataColumnSection)).FirstOrDefault
    End Function


    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return Me.Name
        End Get
    End Property

    Public Overrides Function GetHelpTopic(ByVal groupName As String) As Tuple(Of String, String)
        If groupName = "GeneralProperties" Then
            ' Help for the general property group is taken from the enclosing ListsSection, so
            ' every list shows the same topic for it.
            Return Me.FindParent(Of ListsSection).GetHelpTopic(groupName)
        End If
        Return MyBase.GetHelpTopic(groupName)
    End Function

    Public Overrides Sub AddChild(ByVal section As ProfileSection, Optional ByVal getParentFeature As System.Func(Of UserDefinedFeatureSection) = Nothing)
        Dim column = TryCast(section, DataColumnSection)
        If column IsNot Nothing Then
            ' An unnamed column is named from the count taken before it is added: with two
            ' existing columns the new one becomes "Column 3". Both branches then add the section
            ' in the same way.
            If String.IsNullOrEmpty(column.Name) Then
                column.Name = String.Format("Column {0}", Me.Columns.Count + 1)
            End If
            MyBase.AddChild(section, getParentFeature)
        Else
            MyBase.AddChild(section, getParentFeature)
        End If
    End Sub


    Protected Overrides Sub ParseLegacyData()
        ' Legacy Column elements are turned into DataColumnSection children under the "Data
        ' columns" label before the base class parses its own legacy data.
        Me.ParseLegacyData(Of DataColumnSection)(Me.Element.Elements(GetName("Column")), "Data columns", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    ''' <summary>
    ''' The base does nothing. VerifyTableExists calls this whenever the table holds zero rows,
    ''' which gives derived lists the point at which to fill it.
    ''' </summary>
    Friend Overridable Sub DeserializeData(connection As IDbConnection)
    End Sub

    Public Sub VerifyTableExists(connection As IDbConnection)
        ' removedColumns starts with every configured column Id and loses each one found in the
        ' table; what remains is configured but missing from the table, while addedColumns
        ' collects table columns that are not configured.
        Dim addedColumns As New List(Of String)
        Dim removedColumns As New List(Of String)
        Dim currentColumns As New List(Of String)
        For Each dataColumn In Me.Columns
            removedColumns.Add(dataColumn.Id)
        Next

        ' The table is created if it is missing so that the schema query below always has a table
        ' to read.
        Using cmd = CreateCreateTableCommand(connection)
            cmd.ExecuteNonQuery()
        End Using

        Using cmd = connection.CreateCommand
            ' Only the result's schema is needed, so one row is enough. Each schema row describes
            ' one result column, and its first field is taken as that column's name.
            cmd.CommandText = "select * from """ & Me.Id & """" & " limit 1"
            Using reader = cmd.ExecuteReader()
                Dim schemaTable = reader.GetSchemaTable()
                ' The loop starts at 1 to skip the id column that CreateCreateTableCommand always
                ' puts first. For example, with configured Ids c1, c2 and a table of id, c1, c3,
                ' the result is removed = [c2], added = [c3] and current = [c1, c3].
                For i = 1 To schemaTable.Rows.Count - 1
                    Dim schemaRowId = CType(schemaTable.Rows(i)(0), String)
                    currentColumns.Add(schemaRowId)

                    If removedColumns.Contains(schemaRowId) Then
                        removedColumns.Remove(schemaRowId)
                    Else
                        addedColumns.Add(schemaRowId)
                    End If
                Next
            End Using
        End Using

        ' Any difference triggers a rebuild: copy to <Id>_temp, drop the original, recreate it
        ' from the current columns, and copy back only the columns present both before and now.
        If removedColumns.Count > 0 Or addedColumns.Count > 0 Then
            Dim tempTableName = Me.Id & "_temp"
            ' The suffix makes this check and the drop target the same name as tempTableName, so a
            ' temporary table left over from an earlier run is removed before "create table as
            ' select" needs that name.
            Using cmd = CreateTableExistsCommand(connection, "_temp")
                If CInt(cmd.ExecuteScalar) > 0 Then
                    Using cmd2 = CreateDropTableCommand(connection, "_temp")
                        cmd2.ExecuteNonQuery()

                    End Using
                End If
            End Using
            Using cmd = connection.CreateCommand
                ' "create table as select" copies rows and column names but not the primary key
                ' and autoincrement definition, which is why the real table is rebuilt from
                ' CreateCreateTableCommand rather than renamed back.
                cmd.CommandText = "create table """ & Me.Id & "_temp"" as select * from """ & Me.Id & """"
                cmd.ExecuteNonQuery()
            End Using
            Using cmd = connection.CreateCommand
                cmd.CommandText = "drop table """ & Me.Id & """"
                cmd.ExecuteNonQuery()
            End Using
            Using cmd = CreateCreateTableCommand(connection)
                cmd.ExecuteNonQuery()
            End Using
            Using cmd = connection.CreateCommand
                Dim builder As New StringBuilder
                builder.Append("select id")
                ' Only columns that were in the old table and are still configured are selected.
                ' In the example above this gives: select id, "c1" from "<Id>_temp";
                For i = 0 To currentColumns.Count - 1
                    Dim name = currentColumns(i)
                    If Not addedColumns.Contains(name) Then
                        builder.Append(", ")
                        builder.Append(""""c)
                        builder.Append(name)
                        builder.Append(""""c)
                    End If
                Next
                builder.Append(" from """)
                builder.Append(tempTableName)
                builder.Append(""";")
                cmd.CommandText = builder.ToString
                ' Insert parameters are named by position in Columns. Reader field i goes to the
                ' parameter of the column whose Id matches the field name.
                Dim columnIds = Me.Columns.Select(Function(c) c.Id).ToList()
                Using cmd2 = CreateInsertCommand(connection)
                    Using reader = cmd.ExecuteReader
                        ' A row is copied only when at least one column besides id was kept; if
                        ' nothing was kept, no rows come back and the count check below sees an
                        ' empty table.
                        If reader.FieldCount > 1 Then
                            While reader.Read
                                ' Field 0 (id) is not copied, so the copied rows receive new
                                ' autoincrement ids. The parameter objects are reused for every
                                ' row, and parameters of configured columns absent from the old
                                ' table are never assigned here.
                                For i = 1 To reader.FieldCount - 1
                                    CType(cmd2.Parameters(columnIds.IndexOf(reader.GetName(i))), System.Data.IDbDataParameter).Value = reader.GetValue(i)
                                Next
                                cmd2.ExecuteNonQuery()
                            End While
                        End If
                    End Using
                End Using
            End Using
            Using cmd As IDbCommand = connection.CreateCommand
                cmd.CommandText = "drop table if exists """ & tempTableName & """"
                cmd.ExecuteNonQuery()
            End Using
        End If
        ' This runs whether or not a rebuild happened, so a newly created table, or a rebuild that
        ' carried over no rows, leads to DeserializeData filling it.
        Using cmd = CreateCountCommand(connection)
            Dim value = CInt(cmd.ExecuteScalar)
            If value = 0 Then
                DeserializeData(connection)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' CreateCreateTableCommand
    ''' </summary>
    Friend Overridable Function CreateCreateTableCommand(connection As IDbConnection) As IDbCommand
        ' Every data column is stored as varchar under its quoted Id. For Id "L1" with columns a
        ' and b this builds: create table if not exists "L1" (id integer primary key
        ' autoincrement, "a" varchar, "b" varchar)
        Dim builder As New StringBuilder
        builder.Append("create table if not exists """)
        builder.Append(Me.Id)
        builder.Append(""" (id integer primary key autoincrement")
        For Each column In Me.Columns
            builder.Append(", ")
            builder.Append(""""c)
            builder.Append(column.Id)
            builder.Append(""""c)
            builder.Append(" varchar")
        Next
        builder.Append(")")
        Dim command = connection.CreateCommand
        command.CommandText = builder.ToString
        Return command
    End Function

    ''' <summary>
    ''' TableSchema
    ''' </summary>
    Protected Function GetTableSchema() As DataTable
        ' Opens and disposes its own connection. The returned DataTable describes every column of
        ' the table, including id, and is produced before the reader is disposed.
        Using connection = Me.RootSection.Lists.OpenConnection
            Dim commandText = String.Format("Select * from ""{0}""", Me.Id)
            Using command = connection.CreateCommand
                command.CommandText = commandText
                Using reader = command.ExecuteReader
                    Return reader.GetSchemaTable
                End Using
            End Using
        End Using
    End Function

    Public Overridable Function CreateSelectCommand(connection As IDbConnection) As IDbCommand
        Dim builder As New StringBuilder
        ' id comes first and the data columns follow in Columns order; both Convert methods rely
        ' on field i matching Columns(i - 1).
        builder.Append("select id")
        Dim cols = Me.Columns
        For i = 0 To cols.Count - 1
            builder.Append(", ")
            Dim column = cols(i)
            builder.Append(""""c)
            builder.Append(column.Id)
            builder.Append(""""c)
        Next

        builder.Append(" from """)
        builder.Append(Me.Id)
        builder.Append(""";")
        Dim command = connection.CreateCommand
        command.CommandText = builder.ToString
        Return command
    End Function

    ''' <summary>
    ''' Create Select Where Command function.
    ''' </summary>
    Public Overridable Function CreateSelectWhereCommand(connection As IDbConnection, lookupColumn As DataColumnSectionBase, valueColumn As DataColumnSectionBase) As IDbCommand
        ' Returns the id and the value column of rows whose lookup column equals @Key. The caller
        ' must set the added "Key" parameter's Value before executing.
        Dim builder As New StringBuilder
        builder.Append("select id")
        builder.Append(", ")
        builder.Append(""""c)
        builder.Append(valueColumn.Id)
        builder.Append(""""c)
        builder.Append(" from """)
        builder.Append(Me.Id)
        builder.Append(""" where ")
        builder.Append(""""c)
        builder.Append(lookupColumn.Id)
        builder.Append(""""c)
        builder.Append(" = @Key")
        builder.Append(";")
        Dim command = connection.CreateCommand
        command.CommandText = builder.ToString
        Dim parameter = command.CreateParameter
        parameter.ParameterName = "Key"
        parameter.DbType = DbType.String
        command.Parameters.Add(parameter)
        Return command
    End Function

    Public Overridable Function CreateSelectDictCommand(connection As IDbConnection, lookupColumn As DataColumnSectionBase, valueColumn As DataColumnSectionBase) As IDbCommand
        Dim builder As New StringBuilder
        ' distinct removes only exact duplicate pairs; a key that appears with two different
        ' values still produces two rows.
        builder.Append("select distinct ")
        builder.Append(""""c)
        builder.Append(lookupColumn.Id)
        builder.Append(""""c)
        builder.Append(", ")
        builder.Append(""""c)
        builder.Append(valueColumn.Id)
        builder.Append(""""c)
        builder.Append(" from """)
        builder.Append(Me.Id)
        builder.Append(""""c)
        builder.Append(";")
        Dim command = connection.CreateCommand
        command.CommandText = builder.ToString
        Return command
    End Function


    Public Function ToLookupDict(keyColumn As DataColumnSectionBase, valueColumn As DataColumnSectionBase) As IDictionary(Of String, String)
        ' Opens its own connection. Rows with a NULL key are skipped and a NULL value is stored as
        ' Nothing; when a key occurs more than once, the value read last wins, for example (k, v1)
        ' and then (k, v2) leaves k mapped to v2.
        Dim retval As New Dictionary(Of String, String)
        Using connection = Me.RootSection.Lists.OpenConnection
            Using cmd = CreateSelectDictCommand(connection, keyColumn, valueColumn)
                Using reader = cmd.ExecuteReader
                    While reader.Read
                        If Not reader.IsDBNull(0) Then
                            Dim key = reader.GetString(0)
                            If reader.IsDBNull(1) Then
                                retval(key) = Nothing
                            Else
                                retval(key) = reader.GetString(1)
                            End If
                        End If
                    End While
                End Using
            End Using
        End Using
        Return retval
    End Function
    Public Overridable Function CreateCountCommand(connection As IDbConnection) As IDbCommand
        Dim builder As New StringBuilder
        ' Returns the row count of this list's table through ExecuteScalar, which
        ' VerifyTableExists uses to decide whether to call DeserializeData.
        builder.Append("select count(*) ")
        builder.Append(" from """)
        builder.Append(Me.Id)
        builder.Append(""";")
        Dim command = connection.CreateCommand
        command.CommandText = builder.ToString
        Return command
    End Function
    Public Overridable Function CreateInsertCommand(connection As IDbConnection) As IDbCommand
        ' Parameters are named by position, @col0 to @col(n-1), and added in Columns order, so
        ' Parameters(i) belongs to Columns(i). For columns a and b this builds: insert into "L1"
        ' ("a", "b") values (@col0, @col1);
        Dim command = connection.CreateCommand
        Dim builder As New StringBuilder
        builder.Append("insert into """)
        builder.Append(Me.Id)
        builder.Append(""" (")
        Dim cols = Me.Columns
        For i = 0 To cols.Count - 1
            Dim column = cols(i)
            builder.Append(""""c)
            builder.Append(column.Id)
            builder.Append(""""c)
            If i < cols.Count - 1 Then builder.Append(", ")

            Dim parameter = command.CreateParameter
            parameter.ParameterName = String.Format("@col{0}", i)
            parameter.DbType = DbType.String
            command.Parameters.Add(parameter)
        Next
        builder.Append(") values (")
        For i = 0 To Me.Columns.Count - 1
            Dim column = Me.Columns(i)
            builder.Append(String.Format("@col{0}", i))
            If i < cols.Count - 1 Then builder.Append(", ")
        Next
        builder.Append(");")

        command.CommandText = builder.ToString
        Return command
    End Function

    Public Overridable Function CreateUpdateCommand(connection As IDbConnection) As IDbCommand
        ' Each column's parameter uses its QueryParameterName both in the SQL text and as the
        ' parameter name, added in Columns order, with the Int32 "id" parameter added last for the
        ' where clause.
        Dim command = connection.CreateCommand
        Dim builder As New StringBuilder
        builder.Append("update """)
        builder.Append(Me.Id)
        builder.Append(""" set ")
        Dim cols = Me.Columns
        For i = 0 To cols.Count - 1
            Dim column = cols(i)
            builder.Append(""""c)
            builder.Append(column.Id)
            builder.Append(""""c)
            builder.Append(" = ")
            builder.Append(column.QueryParameterName)
            If i < cols.Count - 1 Then builder.Append(", ")

            Dim parameter = command.CreateParameter
            parameter.ParameterName = column.QueryParameterName
            parameter.DbType = DbType.String
            command.Parameters.Add(parameter)
        Next
        builder.Append(" where id = @id;")
        Dim idParameter = command.CreateParameter
        idParameter.ParameterName = "id"
        idParameter.DbType = DbType.Int32
        command.Parameters.Add(idParameter)
        command.CommandText = builder.ToString
        Return command
    End Function

    Public Overridable Function CreateTableExistsCommand(connection As IDbConnection, Optional tableSuffix As String = "") As IDbCommand
        Dim command = connection.CreateCommand
        Dim builder As New StringBuilder
        ' Counts sqlite_master entries of type table named Id plus tableSuffix; a result above
        ' zero means that table exists.
        builder.Append("select count(*) from sqlite_master where type='table' and name = @tableName")

        Dim parameter = command.CreateParameter
        parameter.ParameterName = "@tableName"
        parameter.DbType = DbType.String
        parameter.Value = Me.Id & tableSuffix
        command.Parameters.Add(parameter)

        command.CommandText = builder.ToString
        Return command
    End Function

    Public Overridable Function CreateDropTableCommand(connection As IDbConnection, Optional tableSuffix As String = "") As IDbCommand
        Dim command = connection.CreateCommand
        Dim builder As New StringBuilder
        ' Has no "if exists" clause, so the table must exist when this runs; VerifyTableExists and
        ' ConvertToRegularList check with CreateTableExistsCommand first.
        builder.Append("drop table """)
        builder.Append(Me.Id)
        builder.Append(tableSuffix)
        builder.Append(""""c)
        command.CommandText = builder.ToString
        Return command
    End Function

    Public Overridable Function CreateDeleteCommand(connection As IDbConnection, Optional allRows As Boolean = False) As IDbCommand
        Dim command = connection.CreateCommand
        Dim builder As New StringBuilder
        builder.Append("delete from """)
        builder.Append(Me.Id)
        builder.Append(""""c)
        ' With allRows True every row is deleted and no parameter is added; otherwise the caller
        ' must set the "id" parameter to choose one row.
        If Not allRows Then

            builder.Append(" where id = @id;")
            Dim idParameter = command.CreateParameter
            idParameter.ParameterName = "id"
            idParameter.DbType = DbType.Int32
            command.Parameters.Add(idParameter)

        End If
        command.CommandText = builder.ToString
        Return command
    End Function

    Public Overridable Function CreateTableAdapter(selectCommand As IDbCommand) As IDbDataAdapter
        ' The select command must be an SQLiteCommand, or CType throws InvalidCastException.
        ' Source columns named by Id are mapped to dataset columns named by Name, while the
        ' unmapped id column keeps its own name.
        Dim adapter As New System.Data.SQLite.SQLiteDataAdapter(CType(selectCommand, SQLiteCommand))
        Dim map = adapter.TableMappings.Add("Table", "Table")
        For Each column In Me.Columns
            map.ColumnMappings.Add(column.Id, column.Name)
        Next
        Return adapter
    End Function

    Public Overridable Function CreateCommandBuilder(adapter As IDbDataAdapter) As System.Data.Common.DbCommandBuilder
        ' The builder derives the update, insert and delete statements from the adapter's select
        ' command, which needs the key column (id) in that select. The commands are fixed on the
        ' adapter at this point.
        Dim builder As New SQLiteCommandBuilder(CType(adapter, SQLiteDataAdapter))
        adapter.UpdateCommand = builder.GetUpdateCommand
        adapter.InsertCommand = builder.GetInsertCommand
        adapter.DeleteCommand = builder.GetDeleteCommand
        Return builder
    End Function

    Public Overridable Sub SynchronizeTable(cancellationToken As CancellationToken, serviceContainer As Interfaces.Application.IServiceContainer)
        ' The base implementation only drops this list's table on its own connection and does not
        ' use the token or the container; a later VerifyTableExists recreates the table empty and
        ' calls DeserializeData.
        Using connection = Me.RootSection.Lists.OpenConnection
            Using command As IDbCommand = connection.CreateCommand
                command.CommandText = "drop table """ & Me.Id & """"
                command.ExecuteNonQuery()
            End Using
            connection.Close()
        End Using
    End Sub

    Public Overridable ReadOnly Property SupportsSynchronizationData As Boolean
        Get
            ' With False, UpdateSynchronizationData does nothing and NeedsSynchronization always
            ' returns True.
            Return False
        End Get
    End Property

    Public Overridable Function GetSynchronizationData(serviceContainer As Interfaces.Application.IServiceContainer) As String
        Return String.Empty
    End Function

    Public Sub UpdateSynchronizationData(serviceContainer As Interfaces.Application.IServiceContainer)
        ' Stores GetSynchronizationData for this table along with a local-time comment. REPLACE
        ' removes any row that collides on a unique constraint before inserting. Any exception is
        ' written to Trace and swallowed, so a failed update shows up later as
        ' NeedsSynchronization returning True.
        If SupportsSynchronizationData Then
            Try
                Dim dataString = GetSynchronizationData(serviceContainer)
                Dim comment = String.Format("Updated {0}", DateTime.Now.ToString("dd.MM.yyyy HH.mm.ss"))
                Using connection = Me.RootSection.Lists.OpenConnection
                    Using command = connection.CreateCommand
                        command.CommandType = System.Data.CommandType.Text
                        command.CommandText = "REPLACE INTO Synchronization (TableId, TextData, Comment) VALUES (@tableId, @textData, @comment);"
                        Dim tableIdParameter = command.CreateParameter
                        tableIdParameter.ParameterName = "@tableId"
                        tableIdParameter.DbType = DbType.String
                        tableIdParameter.Value = Me.Id
                        command.Parameters.Add(tableIdParameter)
                        Dim textDataParameter = command.CreateParameter
                        textDataParameter.ParameterName = "@textData"
                        textDataParameter.DbType = DbType.String
                        ' A Nothing result is stored as an empty string, which
                        ' NeedsSynchronization treats the same as having no stored data.
                        textDataParameter.Value = If(dataString, String.Empty)
                        command.Parameters.Add(textDataParameter)
                        Dim commentParameter = command.CreateParameter
                        commentParameter.ParameterName = "@comment"
                        commentParameter.DbType = DbType.String
                        commentParameter.Value = comment
                        command.Parameters.Add(commentParameter)
                        command.ExecuteNonQuery()
                    End Using
                End Using
            Catch ex As Exception
                Trace.WriteLine(String.Format("Exception when updating synchronization data for table '{0}'", Me.Id))
                Trace.WriteLine(ex.Message)
                Trace.WriteLine(ex.StackTrace)
            End Try
        End If
    End Sub

    Public Function GetFileTimeStamp(fileName As String) As String
        Dim synchronizationData As String = String.Empty
        Try
            If Not String.IsNullOrEmpty(fileName) Then
                If System.IO.File.Exists(fileName) Then
                    ' The value is the file's last-write time in UTC ticks as an invariant decimal
                    ' string. The result is empty for an empty name, a missing file or any
                    ' exception, which is traced and swallowed.
                    synchronizationData = System.Convert.ToString(System.IO.File.GetLastWriteTimeUtc(fileName).Ticks, System.Globalization.CultureInfo.InvariantCulture)
                End If
            End If
        Catch ex As System.Exception
            Trace.WriteLine(String.Format("Exception when creating time stamp synchronization data for table '{0}'", Me.Id))
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)
        End Try

        Return synchronizationData
    End Function

    Public Overridable ReadOnly Property NeedsSynchronization(serviceContainer As Interfaces.Application.IServiceContainer) As Boolean
        Get
            ' The result is True unless a non-empty stored value equals the section's current data
            ' under an invariant-culture comparison.
            If Not SupportsSynchronizationData Then
                Return True
            End If

            Dim tableSynchronizationData As String = String.Empty
            Using connection = Me.RootSection.Lists.OpenConnection
                Using command = connection.CreateCommand
                    command.CommandType = System.Data.CommandType.Text
                    command.CommandText = "SELECT TextData From Synchronization Where TableId = @tableId"
                    Dim tableIdParameter = command.CreateParameter
                    tableIdParameter.ParameterName = "@tableId"
                    tableIdParameter.DbType = DbType.String
                    tableIdParameter.Value = Me.Id
                    command.Parameters.Add(tableIdParameter)
                    Using reader As System.Data.IDataReader = command.ExecuteReader
                        If reader.Read Then
                            ' A NULL column arrives as DBNull.Value rather than Nothing, and its
                            ' ToString is empty, so NULL and a missing row both lead to returning
                            ' True below.
                            Dim value = reader.Item("TextData")
                            If Not value Is Nothing Then
                                tableSynchronizationData = value.ToString
                            End If
                        End If
                    End Using
                End Using
            End Using

            If String.IsNullOrEmpty(tableSynchronizationData) Then
                Return True
            End If

            Dim sectionSynchronizationData = GetSynchronizationData(serviceContainer)
            Return Not String.Equals(tableSynchronizationData, sectionSynchronizationData, StringComparison.InvariantCulture)
        End Get
    End Property


    Public Function ConvertToRegularList() As RegularListSection
        If TypeOf Me Is RegularListSection Then
            ' Converting a regular list into another regular list is refused.
            Throw New InvalidOperationException(String.Format("{0} cannot be converted to {0}.", GetType(RegularListSection)))
        End If
        ' Create regular list
        Dim regularList = Me.RootSection.Lists.RegularLists.AddChild(Of RegularListSection)(AddressOf GetTargetFeatureForNewSection)
        regularList.Name = Me.Name
        regularList.Description = Me.Description

        Dim oldTableId = Me.Id

        ' Create columns
        Dim idToNameMap As New List(Of String)
        For Each column1 In Me.Columns
            idToNameMap.Add(column1.Id)
            Dim column2 = regularList.AddChild(Of DataColumnSection)(AddressOf GetTargetFeatureForNewSection)
            column2.Name = column1.Name
            ' The Id attribute is copied, so the new columns keep the old Ids, which match the
            ' column names of the old table that is renamed below.
            column2.Element.@Id = column1.Element.@Id
        Next

        ' Attributes whose names end in ListRef are grouped by the list Id they hold; every one
        ' that points at the old Id is redirected to the new list.
        Dim tableReferences = Me.RootSection.Profile.GetAttributesBySuffix(Me.RootSection.Profile.DocumentElement, "ListRef")

        ' Update table references.
        If tableReferences.ContainsKey(oldTableId) Then
            For Each attrib In tableReferences(oldTableId)
                attrib.Value = regularList.Id
            Next
        End If

        Using connection = Me.RootSection.Lists.OpenConnection()
            ' Create table.
            Using command = regularList.CreateTableExistsCommand(connection)
                ' Any table already named with the new list's Id is dropped so that the rename
                ' below cannot collide with it.
                If CInt(command.ExecuteScalar) > 0 Then
                    Using cmd2 = regularList.CreateDropTableCommand(connection)
                        cmd2.ExecuteNonQuery()
                    End Using
                End If
            End Using

            ' Copy rows
            Using command = CreateSelectCommand(connection)
                Using reader = command.ExecuteReader
                    While reader.Read
                        ' Each database row becomes a TableRowSection child, with each value
                        ' stored under its column Id as text; NULL values become empty strings
                        ' through ToString.
                        Dim tableRow = regularList.AddChild(Of TableRowSection)(AddressOf GetTargetFeatureForNewSection)
                        For i = 1 To reader.FieldCount - 1
                            Dim value = reader.GetValue(i).ToString
                            tableRow(idToNameMap(i - 1)) = value
                        Next
                    End While
                End Using
            End Using

            ' Rename table.
            Using cmd = connection.CreateCommand
                ' The old table becomes the new list's table under its Id, so its rows exist both
                ' in the database and as row sections.
                cmd.CommandText = "alter table """ & Me.Id & """ rename to """ & regularList.Id & """"
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' This section is removed only after references, rows and table have been moved.
        Me.Remove()
        Return regularList
    End Function

    ''' <summary>
    ''' Convert this list to a Text File.
    ''' </summary>
    Public Function ConvertToTextFileList(generateFileaName As System.Func(Of String)) As TextFileSection
        If TypeOf Me Is TextFileSection Then
            Throw New InvalidOperationException(String.Format("{0} cannot be converted to {0}.", GetType(TextFileSection)))
        End If
        Dim separator As Char = ";"c
        ' When the callback returns Nothing, the method returns Nothing without changing the
        ' profile or the database.
        Dim fileName = generateFileaName.Invoke

        If fileName Is Nothing Then
            Return Nothing
        End If

        Using connection = Me.RootSection.Lists.OpenConnection()
            Me.VerifyTableExists(connection)
            Me.SynchronizeTable(New System.Threading.CancellationTokenSource().Token, Nothing)
            ' False overwrites any existing file, and Encoding.Unicode writes UTF-16 with a byte
            ' order mark.
            Using textWriter As New System.IO.StreamWriter(fileName, False, System.Text.Encoding.Unicode)
                textWriter.Write("'")
                Dim cols = Me.Columns
                For Each col In cols
                    textWriter.Write(col.Name)
                    ' The separator goes between names only, so columns a, b and c give the header
                    ' 'a;b;c.
                    If col IsNot cols.Last Then textWriter.Write(separator)
                Next
                textWriter.Write(vbCrLf)
                Using command = Me.CreateSelectCommand(connection)
                    Using reader = command.ExecuteReader()
                        While reader.Read
                            ' Field 0 is id and is not written; the data values are separated by
                            ' ";" in Columns order, matching the header.
                            For i = 1 To reader.FieldCount - 1
                                textWriter.Write(reader.GetValue(i).ToString())
                                If i < reader.FieldCount - 1 Then
                                    textWriter.Write(separator)
                                End If
                            Next
                            textWriter.Write(vbCrLf)
                        End While
                    End Using

                End Using
            End Using
            Using cmd = CreateDropTableCommand(connection)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' filePath ends with a directory separator. If the profile's DirectoryName were C:\P\ and
        ' the file were C:\P\x.txt, filePath would become empty and the loop below would look for
        ' a folder whose Path is Nothing.
        Dim filePath = System.IO.Path.GetDirectoryName(fileName) & System.IO.Path.DirectorySeparatorChar
        Dim fullPath = filePath
        ' Paths under the profile directory are made relative to it. An empty result is matched
        ' only to a folder whose Path is Nothing.
        If filePath.StartsWith(Me.RootSection.Profile.DirectoryName) Then
            filePath = filePath.Substring(Me.RootSection.Profile.DirectoryName.Length)
        End If
        ' Create list folder if it does not exist.
        Dim newFolder As DataFolderSection = Nothing
        ' Each child is cast to DataFolderSection by the For Each, so a child of another type
        ' raises InvalidCastException.
        For Each folder As DataFolderSection In Me.RootSection.Lists.FileLists.Children
            If String.IsNullOrEmpty(filePath) Then
                If folder.Path Is Nothing Then
                    newFolder = folder
                    Exit For
                End If
            Else
                ' fullPath keeps its trailing separator, and folders created below are given a
                ' DirectoryInfo built from that same string, so later conversions into that
                ' directory find them here.
                If folder.Path IsNot Nothing AndAlso folder.Path.FullName = fullPath Then
                    newFolder = folder
                    Exit For
                End If
            End If

        Next
        If newFolder Is Nothing Then
            ' No matching folder was found, so a folder section for the file's directory is added
            ' under FileLists.
            newFolder = Me.RootSection.Lists.FileLists.AddChild(Of DataFolderSection)(AddressOf GetTargetFeatureForNewSection)
            newFolder.Name = "Profile folder"
            newFolder.Description = "Text files in profile folder"
            newFolder.Path = New System.IO.DirectoryInfo(fullPath)
        End If

        ' Create text file from list
        Dim textFileSection = newFolder.AddChild(Of TextFileSection)(AddressOf GetTargetFeatureForNewSection)
        textFileSection.Name = Me.Name
        textFileSection.Description = Me.Description
        textFileSection.FileName = New System.IO.FileInfo(fileName)
        Dim oldTableId = Me.Id
        For Each column In Me.Columns
            ' Create columns
            Dim newColumn = textFileSection.AddChild(Of DataColumnSection)(AddressOf GetTargetFeatureForNewSection)
            newColumn.Name = column.Name
            ' The Id attributes are copied as in ConvertToRegularList, so the text file columns
            ' keep the Ids of this list's columns.
            newColumn.Element.@Id = column.Element.@Id
        Next
        ' As in ConvertToRegularList, each ListRef attribute that points at the old list Id is
        ' moved to the new text file section.
        Dim tableReferences = (Me.RootSection.Profile.GetAttributesBySuffix(Me.RootSection.Profile.DocumentElement, "ListRef"))
        If tableReferences.ContainsKey(oldTableId) Then
            For Each attrib In tableReferences(oldTableId)
                attrib.Value = textFileSection.Id
            Next
        End If

        Me.Remove()
        Return textFileSection
    End Function


End Class
End Namespace
