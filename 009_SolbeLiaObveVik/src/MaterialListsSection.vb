' Mirrors material databases found through the registry into a list table, and defines the
' container section that holds such lists. Assigning Databases is the main configuration step. It
' rebuilds the list's column children and its MaterialDatabases XML together: four fixed columns
' first, then one column per distinct custom property of the included databases. SynchronizeTable
' resolves the included database sections to files through GetDatabases and reads them. It then
' rewrites the list's table in one transaction, numbering custom property parameters in the same
' traversal order that column building used. GetSynchronizationData turns the same resolved files
' into a string of file timestamps.
Imports System.Text
Imports System.Xml.Linq

Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml

Imports SolbeLia.Library

Imports SolbeLia.Interfaces.Cad

Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' One material list: its column children describe the table layout, and its MaterialDatabases
    ''' element stores the serialized database sections that Databases exposes.
    ''' </summary>
    Public Class MaterialListSection
        Inherits ListSection

        Public Sub New(ByVal parent As MaterialListsSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public ReadOnly Property DatabaseColumn As String
            Get
                Return Me._databaseColumn
            End Get
        End Property

        ''' <summary>
        ''' The _databaseColumn initializer has already run when this body executes, so the first
        ''' default column gets that Id; the empty MaterialDatabases element gives a new list an
        ''' empty serialized database collection.
        ''' </summary>
        Public Sub New()
            Me.AddDefaultColumns(Me.Element)
            Me.Element.Add(<cw:MaterialDatabases/>)
        End Sub

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:MaterialList Id=<%= Guid.NewGuid().ToString() %>/>
        End Function

        ''' <summary>
        ''' Wraps each serialized database element in a section object and appends it to Databases
        ''' before the base class builds the remaining children. The getter creates the list on
        ''' demand, so this works on a freshly loaded section.
        ''' </summary>
        Public Overrides Sub CreateChildren()
            For Each databaseElement In From db In Me.Element.<cw:MaterialDatabases>.<cw:SolidWorksMaterialDatabase>
                Me.Databases.Add(New SolidWorksMaterialDatabaseSection(databaseElement))
            Next
            MyBase.CreateChildren()
        End Sub

        ''' <summary>
        ''' Legacy Column elements are read as data columns before the base class runs its own
        ''' legacy parsing.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            Me.ParseLegacyData(Of DataColumnSection)(Me.Element.<cw:Column>, "Data columns", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        ''' <summary>
        ''' Only the database column has a fixed value set: the display names of every database
        ''' section, included or not. Any other column reference yields an empty list rather than
        ''' Nothing.
        ''' </summary>
        Public Overrides Function GetDistanceValues(ByVal columnRef As String) As IEnumerable(Of String)
            Dim distanceValues As New List(Of String)
            If columnRef = Me._databaseColumn Then
                For Each db In Me.Databases
                    distanceValues.Add(db.DisplayName)
                Next
            End If
            Return distanceValues
        End Function

        Private Sub AddColumn(ByVal id As String, ByVal name As String)
            Dim columnElement As XElement = <cw:Column Id=<%= id %> Name=<%= name %>/>
            Dim column As DataColumnSection = New DataColumnSection(columnElement)
            Me.AddChild(column, Nothing)
        End Sub

        ''' <summary>
        ''' Builds a column with a GroupKeys child holding one GroupKey per input key, each with a
        ''' fresh GUID Id; an empty key sequence leaves an empty GroupKeys element.
        ''' </summary>
        Private Sub AddColumnAndKeys(ByVal id As String, ByVal name As String, ByVal groupKeys As IEnumerable(Of String))
            Dim sectionElement As XElement = <cw:Column Id=<%= id %> Name=<%= name %>/>
            Dim column As DataColumnSection = New DataColumnSection(sectionElement)
            Me.AddChild(column, Nothing)
            sectionElement = <cw:GroupKeys/>
            Dim keysSection As GroupKeysSection = New GroupKeysSection(sectionElement)
            column.AddChild(keysSection, Nothing)
            For Each groupKey As String In groupKeys
                sectionElement = <cw:GroupKey Id=<%= Guid.NewGuid().ToString() %> Key=<%= groupKey %>/>
                keysSection.AddChild(New GroupKeySection(sectionElement), Nothing)
            Next
        End Sub

        ''' <summary>
        ''' Adds the four fixed columns in the same order in which SynchronizeTable fills parameters
        ''' 0 to 3: database name, classification, material name, material value.
        ''' </summary>
        Private Sub AddDefaultColumns(ByVal e As XElement)
            Me.AddColumn(Me._databaseColumn, "Database")
            Me.AddColumn("ClassificationColumn", "Classification")
            Me.AddColumn("MaterialNameColumn", "Material Name")
            Me.AddColumn("MaterialValueColumn", "Material Value")
        End Sub

        ''' <summary>
        ''' Collects custom property names from included databases only and drops case-insensitive
        ''' repeats, so the first spelling seen wins. It then numbers the columns from 1. Example:
        ''' included A with Cost and Supplier, then B with COST and Grade, gives PropertyColumn1
        ''' Cost, PropertyColumn2 Supplier, PropertyColumn3 Grade. SynchronizeTable builds its index
        ''' map with the same traversal and case folding, starting at 4.
        ''' </summary>
        Private Sub AddPropertyColumns(ByVal dbs As List(Of SolidWorksMaterialDatabaseSection))
            Dim propsList As New List(Of String)
            For Each db In dbs
                If db.IsIncluded Then
                    For Each prop In db.CustomProperties
                        If Not propsList.Exists(Function(p) p.ToUpper() = prop.Name.ToUpper()) Then
                            propsList.Add(prop.Name)
                        End If
                    Next
                End If
            Next
            Dim idx As Integer = 0
            For Each prop In propsList
                idx += 1
                Dim propColId As String = String.Format("{0}{1}", "PropertyColumn", idx)
                Me.AddColumn(propColId, prop)
            Next
        End Sub

        ''' <summary>
        ''' Assigning replaces both XML and columns. The old MaterialDatabases element and every
        ''' child section are removed, and columns are rebuilt from the new value. Each database
        ''' section is then serialized into a new MaterialDatabases element appended to Element. The
        ''' getter rebuilds nothing; it only creates an empty list on first read.
        ''' </summary>
        Public Property Databases As List(Of SolidWorksMaterialDatabaseSection)
            Set(ByVal value As List(Of SolidWorksMaterialDatabaseSection))
                Dim previousSibling As XElement
                Dim databasesElement As XElement
                Dim newElement As XElement
                previousSibling = Me.Element.<cw:MaterialDatabases>.FirstOrDefault()
                If previousSibling IsNot Nothing Then
                    previousSibling.Remove()
                End If
                ' Children is copied to an array first, so removing sections does not alter the
                ' sequence being iterated.
                Dim mvarChildren As ProfileSection() = Me.Children.ToArray()
                For i = 0 To mvarChildren.Length - 1
                    Dim child As ProfileSection = mvarChildren(i)
                    child.Remove()
                Next
                ' Columns are rebuilt before _databases is replaced, so AddPropertyColumns reads
                ' IsIncluded and CustomProperties from the incoming value, not the previous one.
                Me.AddDefaultColumns(Me.Element)
                Me.AddPropertyColumns(value)
                newElement = <cw:MaterialDatabases/>
                databasesElement = newElement
                For Each databaseSection As SolidWorksMaterialDatabaseSection In value
                    databasesElement.Add(databaseSection.ToXml())
                Next
                Me.Element.Add(databasesElement)
                Me._databases = value
            End Set
            Get
                If Me._databases Is Nothing Then
                    Me._databases = New List(Of SolidWorksMaterialDatabaseSection)()
                End If
                Return Me._databases
            End Get
        End Property

        Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Joins the file timestamps of the resolved included databases, each followed by a
        ''' semicolon; two files give "t1;t2;". Any exception is traced and the result is the empty
        ''' string, because str is assigned only after the loop finishes.
        ''' </summary>
        Public Overrides Function GetSynchronizationData() As String
            Dim str As String = String.Empty
            Dim builder As New StringBuilder()
            Try
                Dim includedDatabases As List(Of MaterialDataBase) = Me.GetDatabases()
                For Each current As MaterialDataBase In includedDatabases
                    Dim fileTimeStamp As String = MyBase.GetFileTimeStamp(current.FilePath)
                    builder.Append(fileTimeStamp)
                    builder.Append(";")
                Next
                str = builder.ToString()
            Catch ex As Exception
                Diagnostics.Trace.WriteLine(String.Format("Exception when getting time stamp synchronization data for table '{0}'", Me.Id))
                Diagnostics.Trace.WriteLine(ex.Message)
                Diagnostics.Trace.WriteLine(ex.StackTrace)
            End Try
            Return str
        End Function

        ''' <summary>
        ''' Every existing file reported by each registry key becomes a candidate. Each included
        ''' section then takes the first candidate whose NameWithExtension equals its Name, ignoring
        ''' case. Sections with no matching file are skipped silently, so the result can be shorter
        ''' than the included set; its order follows Databases.
        ''' </summary>
        Private Function GetDatabases() As List(Of MaterialDataBase)
            Dim registryKeys As SolidWorksMaterialDatabaseRegistryKey()
            Dim allDbs As New List(Of MaterialDataBase)()
            registryKeys = SolidWorksRegistryHelper.GetMaterialDatabases()
            For Each key In registryKeys
                Dim files As IO.FileInfo() = key.GetMaterialDatabaseFiles()
                For Each file In files
                    If file.Exists Then
                        Dim db As New MaterialDataBase(file.FullName)
                        allDbs.Add(db)
                    End If
                Next
            Next
            ' Get all the included databases
            Dim includedDbs As New List(Of MaterialDataBase)()
            For Each d In Me.Databases
                If d.IsIncluded Then
                    Dim match As MaterialDataBase = Nothing
                    For Each f In allDbs
                        If String.Equals(f.NameWithExtension, d.Name, StringComparison.InvariantCultureIgnoreCase) Then
                            match = f
                            Exit For
                        End If
                    Next
                    ' If we found a match...
                    If match IsNot Nothing Then
                        includedDbs.Add(match)
                    End If
                End If
            Next
            Return includedDbs
        End Function

        ''' <summary>
        ''' Does nothing if cancellation is already requested. If no included database resolves to a
        ''' file, the table and synchronization data are left untouched. Exceptions are not caught
        ''' here, so a failure before Commit leaves the transaction uncommitted.
        ''' </summary>
        Public Overrides Sub SynchronizeTable(ByVal cancellationToken As System.Threading.CancellationToken)
            Dim includedDatabases As List(Of MaterialDataBase)
            Dim customColumns As Dictionary(Of String, Integer)
            Dim idx As Integer
            Dim cleanProp As String
            Dim propertyKey As String
            Dim parameter2 As IDbDataParameter
            If Not cancellationToken.IsCancellationRequested Then
                includedDatabases = Me.GetDatabases()
                customColumns = New Dictionary(Of String, Integer)()
                If Me.Databases.Count <> 0 Then
                    ' Custom property parameters follow the four fixed ones, so indices start at
                    ' 4. Names are upper-cased so the same property across databases or casings
                    ' shares one parameter. Cancelling during this loop returns before any table
                    ' work.
                    idx = 4
                    For Each databaseSection As SolidWorksMaterialDatabaseSection In Me.Databases
                        If cancellationToken.IsCancellationRequested Then
                            Return
                        End If
                        If databaseSection.IsIncluded Then
                            For Each propertySection As SolidWorksMaterialDatabaseCustomPropertySection In databaseSection.CustomProperties
                                cleanProp = propertySection.Name.ToUpper()
                                If Not customColumns.ContainsKey(cleanProp) Then
                                    customColumns.Add(cleanProp, idx)
                                    idx += 1
                                End If
                            Next
                        End If
                    Next
                End If
                If includedDatabases.Count > 0 Then
                    For Each includedSection As MaterialDataBase In includedDatabases
                        includedSection.Read()
                    Next
                    ' The drop, the recreate and all inserts share one transaction on the lists
                    ' connection.
                    Using database As IDbConnection = Me.RootSection.Lists.OpenConnection()
                        Using dbTransaction As IDbTransaction = database.BeginTransaction()
                            Using cmd As IDbCommand = database.CreateCommand()
                                ' The Id is quoted as an identifier, with any embedded double
                                ' quote doubled: an Id of a"b becomes "a""b".
                                cmd.CommandText = String.Concat("drop table if exists """, If(Me.Id, String.Empty).Replace("""", """"""), """")
                                cmd.ExecuteNonQuery()
                            End Using
                            MyBase.VerifyTableExists(database)
                            Using inCmd As IDbCommand = MyBase.CreateInsertCommand(database)
                                For Each db As MaterialDataBase In includedDatabases
                                    ' Cancellation ends these loops. The transaction below is
                                    ' then not committed, so the old table is kept.
                                    If cancellationToken.IsCancellationRequested Then
                                        Exit For
                                    End If
                                    For Each classification As IMaterialClassification In db.Classifications
                                        If cancellationToken.IsCancellationRequested Then
                                            Exit For
                                        End If
                                        For Each material As IMaterialInfo In classification.Materials
                                            If cancellationToken.IsCancellationRequested Then
                                                Exit For
                                            End If
                                            Dim dbName As String = db.Name
                                            Dim classification1 As String = classification.Name
                                            Dim materialName As String = material.Name
                                            Dim materialValue As String = material.FullName
                                            CType(inCmd.Parameters(0), IDbDataParameter).Value = dbName
                                            CType(inCmd.Parameters(1), IDbDataParameter).Value = classification1
                                            CType(inCmd.Parameters(2), IDbDataParameter).Value = materialName
                                            CType(inCmd.Parameters(3), IDbDataParameter).Value = materialValue
                                            ' Every custom parameter is reset to the empty string
                                            ' first, so a material lacking a property does not
                                            ' inherit the previous material's value.
                                            For Each columnKey As String In customColumns.Keys
                                                Dim num As Integer = customColumns(columnKey)
                                                Dim parameter1 As IDbDataParameter = CType(inCmd.Parameters(num), IDbDataParameter)
                                                parameter1.Value = String.Empty
                                            Next
                                            ' Properties whose upper-cased name is not in the map,
                                            ' such as ones not listed on any included database
                                            ' section, are ignored.
                                            For Each prop As IMaterialCustomProperty In material.CustomProperties
                                                propertyKey = prop.Name.ToUpper()
                                                If customColumns.ContainsKey(propertyKey) Then
                                                    Dim parameterIndex As Integer = customColumns(propertyKey)
                                                    parameter2 = CType(inCmd.Parameters(parameterIndex), IDbDataParameter)
                                                    parameter2.Value = prop.Value
                                                End If
                                            Next
                                            inCmd.ExecuteNonQuery()
                                        Next
                                    Next
                                Next
                            End Using
                            ' Returning here means UpdateSynchronizationData is reached only after
                            ' a commit.
                            If cancellationToken.IsCancellationRequested Then
                                Return
                            End If
                            dbTransaction.Commit()
                        End Using
                        database.Close()
                    End Using
                    Me.UpdateSynchronizationData()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Id of the first fixed column; GetDistanceValues compares column references against it.
        ''' </summary>
        Private _databaseColumn As String = "DatabaseColumn"
        Private _databases As List(Of SolidWorksMaterialDatabaseSection)

    End Class

    ''' <summary>
    ''' Container whose children are material lists; its own element is a MaterialDataSource with no
    ''' Id attribute.
    ''' </summary>
    Public Class MaterialListsSection
        Inherits BuiltinProfileSection

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Detaches the element from any parent before reading legacy MaterialList children into
        ''' list sections, then lets the base class continue.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            If Me.Element.Parent IsNot Nothing Then
                Me.Element.Remove()
            End If
            Me.ParseLegacyData(Of MaterialListSection)(Me.Element.<cw:MaterialList>, "Material Lists", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        ''' <summary>
        ''' Builds a new list on each read holding only the children that are material lists, so
        ''' changing the returned list does not change Children.
        ''' </summary>
        Public ReadOnly Property AllLists As List(Of MaterialListSection)
            Get
                Dim list As List(Of MaterialListSection) = New List(Of MaterialListSection)()
                For Each child In Me.Children
                    If TypeOf child Is MaterialListSection Then
                        list.Add(CType(child, MaterialListSection))
                    End If
                Next
                Return list
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:MaterialDataSource/>
        End Function

    End Class

End Namespace
