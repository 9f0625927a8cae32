' Defines profile sections that describe material lists and keep a database table filled from
' material database files. MaterialDataSourceSection and MaterialListsSection turn MaterialList
' child elements into MaterialListSection objects. Each MaterialListSection keeps its
' SolidWorksMaterialDatabaseSection entries under a MaterialDatabases element, with a matching set
' of Column children: four fixed columns, then one column for each distinct custom property name.
' SynchronizeTable looks up the database files the registry reports, matches them to the included
' entries and rewrites the list's table inside one transaction. GetSynchronizationData then builds
' a string from those files' time stamps.
Imports System.Text
Imports System.Xml.Linq
Imports SolbeLia.Library
Imports SolbeLia.Library.Xml

Namespace SolbeLia.ObveVik
Public Class MaterialDataSourceSection
    Inherits DataSourceSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.new(parent, serializedSection)

    End Sub

    Friend Sub New()
        MyBase.New()
    End Sub

    Friend Sub New(e As XElement)
        MyBase.new(e)

        Debug.Assert(Element.Name.LocalName = "MaterialDataSource")

    End Sub


    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Builds an empty MaterialDataSource element with a fresh random GUID as its Id, and binds the
    ''' cw prefix to the profile schema namespace.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        Dim e As XElement

        Dim xml As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim name As XName = xml.GetName("MaterialDataSource")
        Dim nameId As XName = XNamespace.None.GetName("Id")
        Dim nameCw As XName = XNamespace.Xmlns.GetName("cw")
        e = <<%= name %>
                <%= nameId %>=<%= Guid.NewGuid.ToString() %>
                <%= nameCw %>=<%= xml %>>
            </>

        Return e
    End Function


    ''' <summary>
    ''' Turns each MaterialList child into a MaterialListSection, labelled "Material Lists", before
    ''' the base class parses its own legacy data.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        Dim xml As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim listSectionName As XName = xml.GetName("MaterialList")
        ParseLegacyData(Of MaterialListSection)(Element.Elements(listSectionName), "Material Lists", Nothing)
        MyBase.ParseLegacyData()

    End Sub


End Class

Public Class MaterialListSection
    Inherits ListSection

    ''' <summary>
    ''' Id of the fixed Database column, shared by AddDefaultColumns and GetDistanceValues so the
    ''' two always refer to the same column.
    ''' </summary>
    Private _databaseColumn As String = "DatabaseColumn"

#Region "Properties"

    Public ReadOnly Property DatabaseColumn As String
        Get
            Return _databaseColumn
        End Get
    End Property

#End Region


    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' A new list starts with the four default columns and an empty MaterialDatabases element, so
    ''' CreateChildren and the Databases setter find the container they expect.
    ''' </summary>
    Public Sub New()
        Dim xml As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim tableSetsName = xml.GetName("MaterialDatabases")
        Dim nameCw As XName = XNamespace.Xmlns.GetName("cw")

        AddDefaultColumns(Element)

        Element.Add(<<%= tableSetsName %>
                        <%= nameCw %>=<%= xml %>>
                    </>)

    End Sub

    Friend Sub New(e As XElement)
        MyBase.new(e)
        Debug.Assert(Element.Name.LocalName = "MaterialList")

    End Sub

    ''' <summary>
    ''' Each new MaterialList element gets its own random GUID as its Id.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        Dim e As XElement

        Dim xml As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim newListName As XName = xml.GetName("MaterialList")
        Dim nameId As XName = XNamespace.None.GetName("Id")
        Dim nameCw As XName = XNamespace.Xmlns.GetName("cw")

        e = <<%= newListName %>
                <%= nameId %>=<%= Guid.NewGuid.ToString() %>
                <%= nameCw %>=<%= xml %>>
            </>

        Return e

    End Function

    Public Overrides Sub CreateChildren()
        'Get the name of the databases sets section.
        Dim xml As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim tableSetsName = xml.GetName("MaterialDatabases")

        'For each table set element (falls through if nothing exists), create table set section object and add to the children.
        Dim msdbName = xml.GetName("SolidWorksMaterialDatabase")
        ' If MaterialDatabases is missing, this query is empty and no databases are added.
        Dim srcs = From e In Element.Elements(tableSetsName).Elements(msdbName)
                   Select e

        For Each src In srcs
            ' Goes through the Databases getter, which creates the list on first use.
            Databases.Add(New SolidWorksMaterialDatabaseSection(src))
        Next

        MyBase.CreateChildren()

    End Sub

    Protected Overrides Sub ParseLegacyData()
        Dim xml As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim dataColumnName = xml.GetName("Column")
        ' Existing Column elements become DataColumnSection children before the base class parses
        ' its own legacy data.
        ParseLegacyData(Of DataColumnSection)(Element.Elements(dataColumnName), "Data columns", Nothing)
        MyBase.ParseLegacyData()

    End Sub

    ''' <summary>
    ''' Only the Database column has a list of values: the display names of all database entries,
    ''' whether included or not, in list order. Any other column reference returns an empty list.
    ''' </summary>
    Public Overrides Function GetDistanceValues(columnRef As String) As IEnumerable(Of String)
        Dim values As New List(Of String)
        If (columnRef = _databaseColumn) Then
            For Each db In Databases
                values.Add(db.DisplayName)
            Next
        End If
        Return values
    End Function

    ''' <summary>
    ''' Builds a Column element with the given Id and Name and attaches it as a DataColumnSection
    ''' child, so it appears in both the section tree and the XML.
    ''' </summary>
    Private Sub AddColumn(ByVal id As String, ByVal name As String)

        'Add default columns.
        Dim xml As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim groupName As XName = xml.GetName("Column")
        Dim nameId As XName = XNamespace.None.GetName("Id")
        Dim nameName As XName = XNamespace.None.GetName("Name")
        Dim nameCw As XName = XNamespace.Xmlns.GetName("cw")
        Dim e As XElement

        e = New XElement(groupName)
        e.Add(New XAttribute(nameId, id))
        e.Add(New XAttribute(nameName, name))
        e.Add(New XAttribute(nameCw, xml))

        Dim ps As New DataColumnSection(e)
        AddChild(ps, Nothing)


    End Sub

    ''' <summary>
    ''' Adds a column like AddColumn, then nests a GroupKeys section under it holding one GroupKey
    ''' per key, each with its own new GUID. An empty key sequence leaves an empty GroupKeys
    ''' section.
    ''' </summary>
    Private Sub AddColumnAndKeys(ByVal id As String, ByVal name As String, ByVal groupKeys As IEnumerable(Of String))

        'Add default columns.
        Dim xml As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim groupName As XName = xml.GetName("Column")
        Dim nameId As XName = XNamespace.None.GetName("Id")
        Dim nameName As XName = XNamespace.None.GetName("Name")
        Dim nameCw As XName = XNamespace.Xmlns.GetName("cw")
        Dim groupKeysName As XName = xml.GetName("GroupKeys")
        Dim groupKeyName As XName = xml.GetName("GroupKey")
        Dim nameKey As XName = XNamespace.None.GetName("Key")
        Dim e As XElement

        e = New XElement(groupName)
        e.Add(New XAttribute(nameId, id))
        e.Add(New XAttribute(nameName, name))
        e.Add(New XAttribute(nameCw, xml))

        Dim ps As New DataColumnSection(e)
        AddChild(ps, Nothing)

        e = New XElement(groupKeysName)
        e.Add(New XAttribute(nameCw, xml))
        Dim group As New GroupKeysSection(e)
        ps.AddChild(group, Nothing)

        For Each key In groupKeys
            e = New XElement(groupKeyName)
            e.Add(New XAttribute(nameId, Guid.NewGuid.ToString()))
            e.Add(New XAttribute(nameKey, key))
            e.Add(New XAttribute(nameCw, xml))
            group.AddChild(New GroupKeySection(e), Nothing)
        Next

    End Sub

    ''' <summary>
    ''' Adds the columns in a fixed order: Database, Classification, Material Name and Material
    ''' Value. SynchronizeTable relies on that order when it sets insert parameters 0 to 3.
    ''' </summary>
    Private Sub AddDefaultColumns(ByVal e As XElement)

        AddColumn(_databaseColumn, "Database")
        AddColumn("ClassificationColumn", "Classification")
        AddColumn("MaterialNameColumn", "Material Name")
        AddColumn("MaterialValueColumn", "Material Value")
    End Sub

    Private Sub AddPropertyColumns(ByVal dbs As List(Of SolidWorksMaterialDatabaseSection))
        'Add custom properties as columns.
        Dim props As New List(Of String)

        ' Only included databases add columns; duplicate names are added once, ignoring case the
        ' same way the sync does.
        For Each db In dbs
            If (db.IsIncluded) Then
                For Each prop In db.CustomProperties
                    ' Keeps the first spelling it meets. If one database has "Color" and a later
                    ' one has "COLOR", only "Color" becomes a column.
                    If Not props.Exists(Function(p) p.ToUpper() = prop.Name.ToUpper()) Then
                        props.Add(prop.Name)
                    End If
                Next
            End If
        Next

        ' Columns are numbered from 1 in the order the names were first met. For example, names
        ' Color and Finish become PropertyColumn1 and PropertyColumn2.
        Dim i As Integer = 0
        For Each prop In props
            i = i + 1
            Dim id As String = $"PropertyColumn{i}"
            AddColumn(id, prop)
        Next

    End Sub

#Region "Databases property"

    ''' <summary>
    ''' Gets or sets the list of material databases.
    ''' </summary>
    Public Property Databases() As List(Of SolidWorksMaterialDatabaseSection)
        Get
            ' Created lazily, so callers never get Nothing even before CreateChildren runs.
            If (_databases Is Nothing) Then
                _databases = New List(Of SolidWorksMaterialDatabaseSection)
            End If
            Return _databases
        End Get
        Set(value As List(Of SolidWorksMaterialDatabaseSection))

            'Clear the element for when we add every thing back.
            Dim xml As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
            Dim dbsName As XName = xml.GetName("MaterialDatabases")
            Dim nameCw As XName = XNamespace.Xmlns.GetName("cw")

            Dim e As XElement
            Dim sset As XElement

            ' The old MaterialDatabases element is dropped so the new list fully replaces it
            ' rather than being appended.
            e = Element.Elements(dbsName).FirstOrDefault()
            If (Not e Is Nothing) Then
                e.Remove()
            End If

            ' Takes a snapshot with ToArray because Remove changes Children during the loop. Every
            ' child is removed, including the columns, which are rebuilt below from the new list.
            For Each child As ProfileSection In Children.ToArray()
                child.Remove()
            Next

            AddDefaultColumns(Element)
            ' value must not be Nothing: both this call and the loop below enumerate it.
            AddPropertyColumns(value)

            sset = <<%= dbsName %>
                       <%= nameCw %>=<%= xml %>>
                   </>
            For Each ss In value
                ' Each database entry adds its own XML under the new container, in list order.
                sset.Add(ss.ToXml)
            Next

            Element.Add(sset)

            ' The field is set only after the XML is rebuilt. If an earlier step throws, the old
            ' list stays in place.
            _databases = value
        End Set
    End Property
    Private _databases As List(Of SolidWorksMaterialDatabaseSection)

#End Region

    Public Overrides ReadOnly Property SupportsSynchronizationData() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Appends each matched database file's time stamp followed by ";", so two files give "t1;t2;".
    ''' If any step throws, the error is traced and an empty string is returned instead of a partial
    ''' result.
    ''' </summary>
    Public Overrides Function GetSynchronizationData() As String
        Dim s As String = String.Empty
        Dim result As New StringBuilder

        Try

            Dim files = GetDatabases()
            For Each file In files
                Dim d As String = GetFileTimeStamp(file.FilePath)
                result.Append(d)
                result.Append(";")

            Next
            s = result.ToString()
        Catch ex As Exception
            Trace.WriteLine($"Exception when getting time stamp synchronization data for table '{Id}'")
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)
        End Try

        Return s

    End Function

    ''' <summary>
    ''' Collects every file that exists in the material database folders listed in the registry. It
    ''' then matches each included entry, in Databases order, to the first file whose name with
    ''' extension equals the entry's Name, ignoring case. Included entries with no matching file are
    ''' skipped.
    ''' </summary>
    Private Function GetDatabases() As List(Of SolbeLia.Library.MaterialDataBase)

        Dim allFiles As New List(Of MaterialDataBase)

        Dim regKeys = SolbeLia.Library.SolidWorksRegistryHelper.GetMaterialDatabases()
        For Each key In regKeys
            Dim fileInfos = key.GetMaterialDatabaseFiles()
            For Each file In fileInfos
                If file.Exists() Then
                    Dim db = New MaterialDataBase(file.FullName)
                    allFiles.Add(db)
                End If
            Next
        Next

        Dim result As New List(Of MaterialDataBase)
        For Each tsdb In Me.Databases
            If tsdb.IsIncluded Then
                Dim db As MaterialDataBase = Nothing
                For Each dbb In allFiles
                    If String.Equals(dbb.NameWithExtension, tsdb.Name, StringComparison.InvariantCultureIgnoreCase) Then
                        db = dbb
                        Exit For
                    End If
                Next
                If Not db Is Nothing Then

                    result.Add(db)
                End If
            End If
        Next

        Return result

    End Function

    Public Overrides Sub SynchronizeTable(ByVal cancellationToken As Threading.CancellationToken)

        If cancellationToken.IsCancellationRequested Then
            Return
        End If

        'Get the 'enabled' material tables.
        Dim files = GetDatabases()

        Dim customColumns As New Dictionary(Of String, Integer)
        ' Parameters 0 to 3 hold the four fixed columns, so custom properties start at 4. They are
        ' numbered in the same walk and with the same case-insensitive removal of duplicates as
        ' AddPropertyColumns. For example, names Color, color and Finish give COLOR=4 and
        ' FINISH=5.
        Dim index As Integer = 4

        If Me.Databases.Count <> 0 Then
            For Each db In Me.Databases
                If cancellationToken.IsCancellationRequested Then
                    Return
                End If

                If db.IsIncluded Then
                    For Each cust In db.CustomProperties
                        Dim name As String = cust.Name.ToUpper
                        If Not customColumns.ContainsKey(name) Then
                            customColumns.Add(name, index)
                            index = index + 1
                        End If
                    Next
                End If
            Next
        End If

        'Do nothing if no matching databases found.
        If files.Count = 0 Then
            Return
        End If

        'Read the databases.
        For Each db In files
            ' Each file is fully read before the connection opens, so a read failure leaves the
            ' existing table untouched.
            db.Read()
        Next

        'Get connection to lists, shared database.
        Using connection = RootSection.Lists.OpenConnection

            'Use a transaction, has significant performance improvement.
            Using transaction = connection.BeginTransaction

                'Drop the table.
                Using cmd = connection.CreateCommand()
                    ' The table is named after the section Id. Double quotes inside the Id are
                    ' doubled so the name stays a single quoted SQL identifier.
                    cmd.CommandText = "drop table if exists """ & Id.Replace("""", """""") & """"
                    cmd.ExecuteNonQuery()
                End Using

                'Create the table.
                VerifyTableExists(connection)

                'Use an insert command for the table.
                Using cmd = CreateInsertCommand(connection)

                    'Add data to the table.
                    For Each db In files
                        ' Exit For leaves only the innermost loop; the outer loops stop on their
                        ' own check. The rows inserted before cancellation are not committed.
                        If cancellationToken.IsCancellationRequested Then
                            Exit For
                        End If

                        For Each cl In db.Classifications
                            If cancellationToken.IsCancellationRequested Then
                                Exit For
                            End If
                            For Each fl In cl.Materials
                                If cancellationToken.IsCancellationRequested Then
                                    Exit For
                                End If


                                'Assign parameter values.
                                Dim databaseName = db.Name
                                Dim classificationName = cl.Name
                                Dim materialName = fl.Name
                                Dim materialValue = fl.FullName
                                CType(cmd.Parameters(0), IDbDataParameter).Value = databaseName
                                CType(cmd.Parameters(1), IDbDataParameter).Value = classificationName
                                CType(cmd.Parameters(2), IDbDataParameter).Value = materialName
                                CType(cmd.Parameters(3), IDbDataParameter).Value = materialValue


                                ' Every custom parameter is reset to an empty string for each row,
                                ' so a value from the previous material cannot carry over when
                                ' this material lacks that property.
                                For Each col In customColumns.Keys
                                    Dim i As Integer = customColumns(col)
                                    Dim ip As IDbDataParameter = CType(cmd.Parameters(i), IDbDataParameter)
                                    ip.Value = String.Empty
                                Next
                                'Update the custom parameters.
                                For Each prop In fl.CustomProperties
                                    ' Property names are matched in upper case to the map keys. A
                                    ' property whose name is not in the map has no column and is
                                    ' ignored.
                                    Dim col As String = prop.Name.ToUpper()
                                    If customColumns.ContainsKey(col) Then
                                        Dim i As Integer = customColumns(col)
                                        Dim ip As IDbDataParameter = CType(cmd.Parameters(i), IDbDataParameter)
                                        ip.Value = prop.Value
                                    End If
                                Next

                                cmd.ExecuteNonQuery()
                            Next
                        Next
                    Next
                End Using

                If cancellationToken.IsCancellationRequested Then
                    Return
                End If

                ' Commits only when the loops finished without cancellation. The drop and all
                ' inserts take effect together.
                transaction.Commit()
            End Using

            connection.Close()
        End Using

        ' Stored synchronization data is refreshed only after a successful commit. The early
        ' returns for cancellation or no matching files skip it.
        UpdateSynchronizationData()


    End Sub

End Class

Public Class MaterialListsSection
    Inherits ListTypeSection

    Friend Sub New(e As XElement)
        MyBase.New(e)
        Debug.Assert(Element.Name.LocalName = "ReportElements")

    End Sub

    Friend Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Detaches the element from any parent, then parses its MaterialList children into
    ''' MaterialListSection objects before the base class parses its own legacy data.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        Dim xml As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim listSectionName As XName = xml.GetName("MaterialList")

        If Element.Parent IsNot Nothing Then
            Element.Remove()
        End If

        'Once the element is associated with the root element there will not be a need for adding a top level material list
        ParseLegacyData(Of MaterialListSection)(Element.Elements(listSectionName), "Material Lists", Nothing)
        MyBase.ParseLegacyData()

    End Sub

    ''' <summary>
    ''' Builds a new list on each call with only the children that are MaterialListSection objects.
    ''' Other child types are skipped.
    ''' </summary>
    Public ReadOnly Property AllLists As List(Of MaterialListSection)
        Get

            Dim t As New List(Of MaterialListSection)

            For Each child As ProfileSection In Children
                Dim mlSection As MaterialListSection = TryCast(child, MaterialListSection)
                If mlSection IsNot Nothing Then
                    t.Add(mlSection)
                End If
            Next

            Return t

        End Get
    End Property

    ''' <summary>
    ''' Unlike the other sections, this element gets no Id attribute, only the cw prefix binding.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement

        Dim xml As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
        Dim newListName As XName = xml.GetName("MaterialDataSource")
        Dim nameCw As XName = XNamespace.Xmlns.GetName("cw")


        Dim e As XElement = <<%= newListName %>
                                <%= nameCw %>=<%= xml %>>
                            </>


        Return e

    End Function



End Class

End Namespace
