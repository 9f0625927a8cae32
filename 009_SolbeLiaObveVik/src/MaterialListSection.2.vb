Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Cad
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A section for a materials list
    ''' </summary>
    Public Class MaterialListSection
        Inherits ListSection

#Region "Public Properties/Methods"

        Public ReadOnly Property DatabaseColumn As String = "DatabaseColumn"

#End Region

#Region "Constructors"

        ''' <summary>
        ''' This method is used to deserialize a materials list section from a CWSolid file.
        ''' </summary>
        ''' <param name="parent">The <see cref="ProfileSection"/> that will be the parent of the new section.</param>
        ''' <param name="serializedSection">The <see cref="SerializedProfileSection"/> that contains the serialized materials list section data.</param>
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' This constructor is used to create a new materials list section with no Parent.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

#End Region

#Region "Protected Methods"

        ''' <summary>
        ''' This method is used to create a new element for the section, including any required attributes and namespace declarations.
        ''' </summary>
        ''' <returns>An <see cref="XElement"/> object for the new section.</returns>
        Protected Overrides Function CreateElement() As XElement
            ' Each new list gets a fresh GUID as its Id, which also names its table.
            Return <cw:MaterialList Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        Public Overrides Sub CreateChildren()
            MyBase.CreateChildren()
        End Sub

        Protected Overrides Sub ParseLegacyData()
            ' Data columns are parsed first so that the retyping below finds them.
            ParseLegacyData(Of DataColumnSection)(Element.<cw:Column>, "Data columns", Nothing)

            Dim databasesElement = Element.<cw:MaterialDatabases>
            If databasesElement.Count > 0 Then

                '
                ' replace the default columns with the material column types
                '
                For Each column In FindChildren(Of DataColumnSectionBase)(Nothing)
                    Dim columnId = column.Id
                    ' Legacy columns are retyped by position: the first four become database,
                    ' classification, name and value columns, and later columns keep their type.
                    ' Each replacement keeps the old column's Id.
                    Select Case Children(column)
                        Case 0
                            column = column.ReplaceWith(Of MaterialDatabaseColumnSection)(columnId)
                        Case 1
                            column = column.ReplaceWith(Of MaterialClassificationColumnSection)(columnId)
                        Case 2
                            column = column.ReplaceWith(Of MaterialNameColumnSection)(columnId)
                        Case 3
                            column = column.ReplaceWith(Of MaterialValueColumnSection)(columnId)
                    End Select
                Next

                '
                ' migrate included database elements to material database sections
                '
                Dim databases = From db In databasesElement.<cw:SolidWorksMaterialDatabase> Select db
                ' Migrated database sections are attributed to the user-defined feature that
                ' created this list.
                Dim feature = CreatedByFeature.FindParent(Of UserDefinedFeatureSection)
                For Each e In databases.ToArray
                    ' The flag is compared as the exact string "True". A missing attribute or any
                    ' other casing leaves the database out.
                    If e.@IsIncluded = "True" Then
                        Dim databaseSection = AddChild(Of MaterialDatabaseSection)(Function() feature, Nothing, Nothing)
                        ' get rid of the extension in the name
                        databaseSection.Name = System.IO.Path.GetFileNameWithoutExtension(e.@Name)
                        ' write the material database file name (with path) to the file name property
                        databaseSection.FileName = e.@Name
                    End If
                Next
                ' All database elements are removed once migrated, whether included or not.
                databases.Remove()
            End If

            ' remove unknown material elements so that we can verify no legacy data left.
            If databasesElement.Count > 0 Then
                databasesElement.Remove()
            End If

            ' The base class parses last, after the material elements are gone.
            MyBase.ParseLegacyData()
        End Sub

        Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
            Get
                Return True
            End Get
        End Property


        ''' <summary>
        ''' The result is each database file's time stamp followed by ";", in section order, so two
        ''' databases give "a;b;". On any exception the partial text is discarded and an empty
        ''' string is returned.
        ''' </summary>
        Public Overrides Function GetSynchronizationData(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer) As String
            Dim result As String = String.Empty
            Dim builder As New Text.StringBuilder
            Try
                For Each db In GetDatabases(serviceContainer)
                    Dim timeStamp = GetFileTimeStamp(db.FilePath)
                    builder.Append(timeStamp)
                    builder.Append(";")
                Next
                result = builder.ToString

            Catch ex As Exception
                Trace.WriteLine(String.Format("Exception when getting time stamp synchronization data for table '{0}'", Id))
                Trace.WriteLine(ex.Message)
                Trace.WriteLine(ex.StackTrace)
            End Try

            Return result
        End Function

        Private Function GetDatabases(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer) As IEnumerable(Of MaterialDataBase)
            Dim dictionary As Dictionary(Of String, MaterialDataBase)
            Dim materialDatabaseSources = SolidWorksRegistryHelper.GetMaterialDatabases(serviceContainer)
            ' Files that do not exist on disk are dropped here.
            Dim databases = materialDatabaseSources.SelectMany(Function(s) s.GetMaterialDatabaseFiles()).Where(Function(fi) fi.Exists).Select(Function(fi) New MaterialDataBase(fi.FullName)).Distinct
            dictionary = New Dictionary(Of String, MaterialDataBase)(StringComparer.InvariantCultureIgnoreCase)
            For Each db In databases
                ' When the same file name comes from more than one source, the first one found is
                ' kept.
                If dictionary.ContainsKey(db.NameWithExtension) Then
                    Continue For
                End If
                dictionary.Add(db.NameWithExtension, db)
            Next

            ' Only sections whose FileName, without any path, matches a found file name, ignoring
            ' case, are returned, in section order. A section naming a file that was not found is
            ' skipped without error.
            Return From dbSection In FindChildren(Of MaterialDatabaseSection)(Nothing) Let fileName = System.IO.Path.GetFileName(dbSection.FileName) Where dictionary.ContainsKey(fileName) Select dictionary(fileName)
        End Function


        ''' <summary>
        ''' Only the first child of type T is used. Without such a child, Nothing is returned and
        ''' that value is not written.
        ''' </summary>
        Private Overloads Function GetParameterForDefaultColumn(Of T As MaterialListColumnSection)(command As IDbCommand) As IDbDataParameter
            Dim columnType As ProfileSection = FindChildren(GetType(T)).FirstOrDefault
            If columnType Is Nothing Then
                Return Nothing
            End If

            ' The column's position among the children is used directly as the parameter index.
            Dim columnIndex = Children(columnType)
            Return command.Parameters(columnIndex)
        End Function

        Public Overrides Sub SynchronizeTable(cancellationToken As Threading.CancellationToken, serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
            If cancellationToken.IsCancellationRequested Then
                Return
            End If

            ' This deferred query is enumerated three times, by Count, Read and the write loop.
            ' Each pass yields the same instances held in its dictionary, so the objects read
            ' below are the ones written out.
            Dim allDbs = GetDatabases(serviceContainer)
            Dim currentColumnIndex As Integer
            Dim columnMap = New Dictionary(Of String, Integer)
            ' Columns that are not one of the four material types get parameter slots from 4
            ' upward, in child order, after the four material slots. Names are compared
            ' upper-cased and a repeated name keeps its first slot. Children Database, Class,
            ' Name, Value, Density, density, Color map DENSITY to 4 and COLOR to 5.
            currentColumnIndex = 4
            For Each column In FindChildren(Of DataColumnSectionBase)(Nothing)
                If TypeOf column Is MaterialListColumnSection Then
                    Continue For
                End If

                Dim columnName = column.Name.ToUpper
                If Not columnMap.ContainsKey(columnName) Then
                    columnMap.Add(columnName, currentColumnIndex)
                    currentColumnIndex += 1
                End If
            Next

            ' With no matching database files, the table is left as it was and the synchronization
            ' data is not refreshed.
            If allDbs.Count > 0 Then

                '
                ' read the data from the material database files
                '
                For Each db In allDbs
                    ' Every file is read before the connection opens, so a file that fails to read
                    ' throws before the existing table is dropped.
                    db.Read()
                Next

                Using connection = RootSection.Lists.OpenConnection
                    ' The drop and the refill run in one transaction. If anything throws before
                    ' Commit, disposing the transaction rolls it back and the previous table
                    ' stays.
                    Using transaction = connection.BeginTransaction

                        Using deleteCommand = connection.CreateCommand
                            ' The Id is double-quoted because it is used as the table name, and a
                            ' GUID Id contains hyphens.
                            deleteCommand.CommandText = "drop table if exists """ & Id & """"
                            deleteCommand.ExecuteNonQuery()
                        End Using

                        VerifyTableExists(connection)

                        Using command = CreateInsertCommand(connection)

                            '
                            '  write the data from the material database files to the SQLite database table
                            '
                            For Each db In allDbs
                                ' Each nested loop checks cancellation because Exit For leaves
                                ' only the innermost loop.
                                If cancellationToken.IsCancellationRequested Then
                                    Exit For
                                End If

                                For Each classification In db.Classifications
                                    If cancellationToken.IsCancellationRequested Then
                                        Exit For
                                    End If

                                    For Each material In classification.Materials
                                        If cancellationToken.IsCancellationRequested Then
                                            Exit For
                                        End If

                                        Dim parameter = GetParameterForDefaultColumn(Of MaterialDatabaseColumnSection)(command)
                                        If parameter IsNot Nothing Then
                                            parameter.Value = db.Name
                                        End If

                                        parameter = GetParameterForDefaultColumn(Of MaterialClassificationColumnSection)(command)
                                        If parameter IsNot Nothing Then
                                            parameter.Value = classification.Name
                                        End If

                                        parameter = GetParameterForDefaultColumn(Of MaterialNameColumnSection)(command)
                                        If parameter IsNot Nothing Then
                                            parameter.Value = material.Name
                                        End If

                                        parameter = GetParameterForDefaultColumn(Of MaterialValueColumnSection)(command)
                                        If parameter IsNot Nothing Then
                                            parameter.Value = material.FullName
                                        End If

                                        ' The insert command is reused for every row, so every
                                        ' custom column is reset to null first. Otherwise a
                                        ' material without a property would carry the previous
                                        ' material's value.
                                        For Each columnType In columnMap.Keys
                                            Dim columnIndex = columnMap(columnType)
                                            Dim columnParameter As IDbDataParameter = command.Parameters(columnIndex)
                                            columnParameter.Value = Nothing
                                        Next

                                        For Each customProperty In material.CustomProperties
                                            ' Properties are matched by upper-cased name, so
                                            ' "Density" and "DENSITY" fill the same column. A
                                            ' property with no matching column is dropped.
                                            Dim columnType = customProperty.Name.ToUpper
                                            If columnMap.ContainsKey(columnType) Then
                                                Dim columnIndex = columnMap(columnType)
                                                Dim columnParameter As IDbDataParameter = command.Parameters(columnIndex)
                                                columnParameter.Value = customProperty.Value
                                            End If
                                        Next

                                        command.ExecuteNonQuery()
                                    Next
                                Next
                            Next
                        End Using

                        If cancellationToken.IsCancellationRequested Then
                            Exit Sub
                        End If

                        transaction.Commit()
                    End Using

                    connection.Close()
                End Using

                UpdateSynchronizationData(serviceContainer)

            End If

        End Sub

#End Region

    End Class

    Public MustInherit Class MaterialListColumnSection
        Inherits DataColumnSection

        ''' <summary>
        ''' This method is used to deserialize a section from a CWSolid file.
        ''' </summary>
        ''' <param name="parent">The <see cref="ProfileSection"/> that will be the parent of the new section.</param>
        ''' <param name="serializedSection">The <see cref="SerializedProfileSection"/> that contains the serialized section data.</param>
        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' This constructor is used to create a section without a parent.
        ''' </summary>
        Protected Sub New()
            MyBase.New()
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

    End Class

    ''' <summary>
    ''' A section for a material database
    ''' </summary>
    Public Class MaterialDatabaseSection
        Inherits UserDefinedProfileSection


        ''' <summary>
        ''' This method is used to deserialize a section from a CWSolid file.
        ''' </summary>
        ''' <param name="parent">The <see cref="ProfileSection"/> that will be the parent of the new section.</param>
        ''' <param name="serializedSection">The <see cref="SerializedProfileSection"/> that contains the serialized section data.</param>
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' This constructor is used to create a section without a parent.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub


        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub


        ''' <summary>
        ''' This method is used to create a new element for the section, including any required attributes and namespace declarations.
        ''' </summary>
        ''' <returns>An <see cref="XElement"/> object for the new section.</returns>
        Protected Overrides Function CreateElement() As XElement
            Return <cw:MaterialDatabaseSection Id=<%= Guid.NewGuid.ToString %>/>
        End Function


        ''' <summary>
        ''' Shadows hides the base Name, so code holding the section as a base type still reaches
        ''' the base property.
        ''' </summary>
        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Shadows Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                ' VB string comparison treats Nothing and "" as equal, so assigning "" to an unset
                ' name leaves it unset.
                If [Property]("Name").Value <> value Then
                    [Property]("Name").Value = value
                End If
            End Set
        End Property

        <IsEditableProperty, PropertyCategory("GeneralProperties")>
        Public Property FileName As String
            Get
                Return [Property]("FileName").Value
            End Get
            Set(value As String)
                ' As with Name, assigning "" to an unset file name leaves it unset.
                If [Property]("FileName").Value <> value Then
                    [Property]("FileName").Value = value
                End If
            End Set
        End Property

    End Class

    <SingleInstanceOnly>
    Public Class MaterialDatabaseColumnSection
        Inherits MaterialListColumnSection


        ''' <summary>
        ''' This method is used to deserialize a section from a CWSolid file.
        ''' </summary>
        ''' <param name="parent">The <see cref="ProfileSection"/> that will be the parent of the new section.</param>
        ''' <param name="serializedSection">The <see cref="SerializedProfileSection"/> that contains the serialized section data.</param>
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' This constructor is used to create a section without a parent.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub


        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

    End Class

    <SingleInstanceOnly>
    Public Class MaterialClassificationColumnSection
        Inherits MaterialListColumnSection


        ''' <summary>
        ''' This method is used to deserialize a section from a CWSolid file.
        ''' </summary>
        ''' <param name="parent">The <see cref="ProfileSection"/> that will be the parent of the new section.</param>
        ''' <param name="serializedSection">The <see cref="SerializedProfileSection"/> that contains the serialized section data.</param>
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' This constructor is used to create a section without a parent.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub


        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

    End Class

    <SingleInstanceOnly>
    Public Class MaterialNameColumnSection
        Inherits MaterialListColumnSection


        ''' <summary>
        ''' This method is used to deserialize a section from a CWSolid file.
        ''' </summary>
        ''' <param name="parent">The <see cref="ProfileSection"/> that will be the parent of the new section.</param>
        ''' <param name="serializedSection">The <see cref="SerializedProfileSection"/> that contains the serialized section data.</param>
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' This constructor is used to create a section without a parent.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub


        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

    End Class

    <SingleInstanceOnly>
    Public Class MaterialValueColumnSection
        Inherits MaterialListColumnSection


        ''' <summary>
        ''' This method is used to deserialize a section from a CWSolid file.
        ''' </summary>
        ''' <param name="parent">The <see cref="ProfileSection"/> that will be the parent of the new section.</param>
        ''' <param name="serializedSection">The <see cref="SerializedProfileSection"/> that contains the serialized section data.</param>
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' This constructor is used to create a section without a parent.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub


        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

    End Class

    ''' <summary>
    ''' A section for a material list
    ''' </summary>
    <ValidChildSectionType(GetType(MaterialListSection))>
    Public Class MaterialListsSection
        Inherits ListTypeSection


        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub


        Protected Overrides Sub ParseLegacyData()
            '
            ' delete the material data so it won't be found and parsed again
            '
            If Element.Parent IsNot Nothing Then
                ' The detached element's children stay readable for the parse below.
                Element.Remove()
            End If

            ParseLegacyData(Of MaterialListSection)(Element.<cw:MaterialList>, "Material Lists", Nothing)

            '
            ' allow the base class to parse other data
            '
            MyBase.ParseLegacyData()
        End Sub

        ''' <summary>
        ''' A new list is built on each call, so adding to it or removing from it does not change
        ''' the children.
        ''' </summary>
        Public ReadOnly Property AllLists As List(Of MaterialListSection)
            Get
                Dim result = New List(Of MaterialListSection)
                For Each c In Children
                    If TypeOf c Is MaterialListSection Then
                        result.Add(c)
                    End If
                Next
                Return result
            End Get
        End Property

        ''' <summary>
        ''' This method is used to create a new element for the section, including any required attributes and namespace declarations.
        ''' </summary>
        ''' <returns>An <see cref="XElement"/> object for the new section.</returns>
        Protected Overrides Function CreateElement() As XElement
            Return <cw:MaterialDataSource/>
        End Function
    End Class

    Public Class QueryListSection
        Inherits ListSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            ' Each new query list gets a fresh GUID as its Id, which also names its table.
            Return <cw:Query Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        <IsEditableProperty>
        Public Property QueryString As String
            Get
                Return [Property]("QueryString").Value
            End Get
            Set(value As String)
                [Property]("QueryString").Value = value
            End Set
        End Property

#Region "Synchronization Query"
        ''' <summary>
        ''' The Query to return a string string used to determine if the query results have changed.
        ''' </summary>
        <IsEditableProperty>
        Public Property SynchronizationQueryString As String
            Get
                Return [Property]("SynchronizationQueryString").Value
            End Get
            Set(value As String)
                [Property]("SynchronizationQueryString").Value = value
            End Set
        End Property

        Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(SynchronizationQueryString)
            End Get
        End Property

        ''' <summary>
        ''' Only the first field of the first row is used. No rows or a null field gives an empty
        ''' string, as does any exception, including a parent that is not a
        ''' DatabaseConnectionSection.
        ''' </summary>
        Public Overrides Function GetSynchronizationData(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer) As String
            Dim result As String = String.Empty
            Try


                Dim dbConnectionSection = CType(Parent, DatabaseConnectionSection)
                Using dbConnection = dbConnectionSection.OpenConnection()
                    Using dbCommand = dbConnection.CreateCommand()
                        dbCommand.CommandText = SynchronizationQueryString
                        Using dr As System.Data.IDataReader = dbCommand.ExecuteReader()
                            If dr.Read Then
                                If Not dr.IsDBNull(0) Then
                                    result = dr.Item(0).ToString
                                End If
                            End If
                        End Using
                    End Using
                End Using

            Catch ex As Exception
                Trace.WriteLine(String.Format("Exception when getting synchronization data for query '{0}'", Id))
                Trace.WriteLine(ex.Message)
                Trace.WriteLine(ex.StackTrace)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Execute the query to update the database table.
        ''' </summary>
        Public Overrides Sub SynchronizeTable(cancellationToken As Threading.CancellationToken, serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
            ' The parent must be a DatabaseConnectionSection. Here a cast failure propagates to
            ' the caller, unlike in GetSynchronizationData.
            Dim dbConnectionSection = CType(Parent, DatabaseConnectionSection)
            Using dbConnection = dbConnectionSection.OpenConnection()
                Using dbCommand = dbConnection.CreateCommand()

                    dbCommand.CommandText = QueryString
                    Using reader As System.Data.IDataReader = dbCommand.ExecuteReader()
                        '
                        ' sync the columns.
                        '
                        Dim schemaTable As DataTable = reader.GetSchemaTable

                        Dim columnSectionCount As Integer = Children.Count()
                        ' Surplus column sections are removed from the end backward, so the
                        ' indices still to be visited stay valid. With five sections and three
                        ' result columns, sections 4 and 3 go.
                        For i = columnSectionCount - 1 To schemaTable.Rows.Count Step -1
                            If cancellationToken.IsCancellationRequested Then
                                ' Cancelling here leaves the column sections partly synchronized
                                ' and the table untouched.
                                Exit Sub
                            End If
                            Children(i).Remove()
                        Next

                        ' Existing sections are renamed and missing ones added, so section i ends
                        ' up matching result column i. The parameter index below relies on this.
                        For i = 0 To schemaTable.Rows.Count - 1
                            If cancellationToken.IsCancellationRequested Then
                                Exit Sub
                            End If

                            Dim row As System.Data.DataRow = schemaTable.Rows(i)

                            If i < columnSectionCount Then
                                ' Every child is expected to be a DataColumnSection, and any other
                                ' type makes CType throw. The schema row's first field is taken as
                                ' the column name.
                                CType(Children.ElementAtOrDefault(i), DataColumnSection).Name = row.Item(0).ToString
                            Else
                                Dim column As DataColumnSection = AddChild(Of DataColumnSection)(AddressOf GetTargetFeatureForNewSection, Nothing, Nothing)
                                column.Name = row.Item(0).ToString
                            End If

                        Next

                        Using connection = RootSection.Lists.OpenConnection
                            Using transaction = connection.BeginTransaction

                                Using deleteCommand = connection.CreateCommand
                                    deleteCommand.CommandText = "drop table if exists """ & Id & """"
                                    deleteCommand.ExecuteNonQuery()
                                End Using

                                VerifyTableExists(connection)

                                Using command = CreateInsertCommand(connection)

                                    ' The source reader stays open while its rows are written
                                    ' through a second connection.
                                    While reader.Read()
                                        If cancellationToken.IsCancellationRequested Then
                                            ' Exit Sub inside the Using blocks disposes the
                                            ' transaction without Commit. The drop is rolled back,
                                            ' the old table stays, and the synchronization data is
                                            ' not updated.
                                            Exit Sub
                                        End If

                                        For i = 0 To reader.FieldCount - 1
                                            Dim parameter As IDbDataParameter = command.Parameters.Item(i)
                                            If reader.IsDBNull(i) Then
                                                parameter.Value = Nothing
                                            Else
                                                ' Every non-null value is stored as its string form,
                                                ' and nulls are stored as null.
                                                parameter.Value = reader.GetValue(i).ToString
                                            End If
                                        Next

                                        command.ExecuteNonQuery()
                                    End While
                                End Using
                                transaction.Commit()
                            End Using
                        End Using
                    End Using
                End Using
            End Using

            ' This is reached only after a commit. Cancellation and exceptions skip it.
            UpdateSynchronizationData(serviceContainer)
        End Sub
#End Region

    End Class

End Namespace
