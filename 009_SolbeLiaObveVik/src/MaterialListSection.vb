' Builds a list table from the material databases a profile refers to. MaterialListSection holds
' MaterialDatabaseSection children that name database files, plus data-column children.
' GetDatabases matches those file names against the database files found through
' SolidWorksRegistryHelper. SynchronizeTable reads each match and rewrites the table named by the
' section's Id, with one row per material. Four material column types carry the database,
' classification, material name and full name, and every other column is filled from the
' material's custom property of the same name. GetSynchronizationData joins the matched files'
' time stamps into one string, and MaterialListsSection groups the lists and upgrades legacy XML.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
  Public Class MaterialListSection
    Inherits ListSection
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public ReadOnly Property DatabaseColumn As String = "DatabaseColumn"

    Public Sub New
      MyBase.New
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Protected Overrides Function CreateElement() As XElement
      ' Each new list element gets a fresh Guid as its Id attribute.
      Dim e = <cw:MaterialList Id=<%= Guid.NewGuid.ToString %>/>

      Return e
    End Function

    Public Overrides Sub CreateChildren()
      MyBase.CreateChildren()

    End Sub

    Protected Overrides Sub ParseLegacyData()
      ' Legacy Column elements first become plain DataColumnSection children, so the loop below
      ' can retype them by position.
      ParseLegacyData(Of DataColumnSection)(Element.<cw:Column>, "Data columns", Nothing)

      Dim databaseElements = Element.<cw:MaterialDatabases>

      If databaseElements.Count > 0 Then
        ' Only a legacy list that has a MaterialDatabases element gets its columns retyped.
        ' Positions 0 to 3 become the database, classification, name and value columns and keep
        ' their old Ids. Columns at position 4 and beyond stay plain data columns, which matches
        ' the indexes SynchronizeTable's columnMap hands out.
        For Each c In FindChildren(Of DataColumnSectionBase)(Nothing)
          Dim oldId = c.Id
          Select Case Children(c)
            Case 0
              c = c.ReplaceWith(Of MaterialDatabaseColumnSection)(oldId)
            Case 1
              c = c.ReplaceWith(Of MaterialClassificationColumnSection)(oldId)
            Case 2
              c = c.ReplaceWith(Of MaterialNameColumnSection)(oldId)
            Case 3
              c = c.ReplaceWith(Of MaterialValueColumnSection)(oldId)
          End Select
        Next


        Dim databases = From db In databaseElements.<cw:SolidWorksMaterialDatabase>

        Dim feature As UserDefinedFeatureSection = CreatedByFeature.FindParent(Of UserDefinedFeatureSection)()
        For Each db In databases.ToArray
          ' The flag must be exactly the string "True". For a Name of "lib\steel.db" the section
          ' gets Name "steel" and FileName "lib\steel.db".
          If db.@IsIncluded = "True" Then
            Dim dbSection = AddChild(Of MaterialDatabaseSection)(Function() feature, Nothing, Nothing)
            dbSection.Name = Path.GetFileNameWithoutExtension(db.@Name)
            dbSection.FileName = db.@Name
          End If
        Next
        ' Converted database entries are stripped from the XML once their content lives in child
        ' sections.
        databases.Remove
      End If
      If databaseElements.Count > 0 Then
        databaseElements.Remove
      End If
      MyBase.ParseLegacyData
    End Sub

    Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
      Get
        Return True
      End Get
    End Property

    ''' <summary>
    ''' Yields one time stamp per matched database file, each followed by ";", so two files give
    ''' "t1;t2;". Adding, removing or touching a matched file changes the string. No matched files,
    ''' or any exception (which is traced), gives an empty string.
    ''' </summary>
    Public Overrides Function GetSynchronizationData(serviceContainer As IServiceContainer) As String
      Dim result = String.Empty
      Dim sb As New StringBuilder

      Try

        Dim databases = GetDatabases(serviceContainer)

        For Each db In databases
          Dim timeStamp = GetFileTimeStamp(db.FilePath)
          sb.Append(timeStamp)
          sb.Append(";")
        Next
        result = sb.ToString
      Catch ex As Exception
        Trace.WriteLine($"Exception when getting time stamp synchronization data for table '{Id}'")
        Trace.WriteLine(ex.Message)
        Trace.WriteLine(ex.StackTrace)
      End Try

      Return result
    End Function

    ''' <summary>
    ''' Resolves the MaterialDatabaseSection children to existing database files, matching on file
    ''' name and extension only, without case, so the folder in a stored FileName is ignored.
    ''' </summary>
    Private Function GetDatabases(serviceContainer As Interfaces.Application.IServiceContainer) As IEnumerable(Of MaterialDataBase)
      Dim databases As Dictionary(Of String, MaterialDataBase)

      Dim sources = SolidWorksRegistryHelper.GetMaterialDatabases(serviceContainer)

      Dim files = sources.SelectMany(Function(s) s.GetMaterialDatabaseFiles()).Where(Function(fi) fi.Exists)
      Dim result = files.Select(Function(fi) New MaterialDataBase(fi.FullName)).Distinct

      ' When several existing files share a name, the first one found wins.
      databases = New Dictionary(Of String, MaterialDataBase)(StringComparer.InvariantCultureIgnoreCase)
      ' The dictionary is filled eagerly here, so every enumeration of the lazy sequence returned
      ' below hands out the same MaterialDataBase objects. SynchronizeTable relies on this when it
      ' calls Read in one loop and reads Classifications in a later one.
      For Each db In result
        If Not databases.ContainsKey(db.NameWithExtension) Then
          databases.Add(db.NameWithExtension, db)
        End If
      Next


      ' Results follow child order. A section whose file was not found is skipped, and two
      ' sections naming the same file yield that database twice.
      Return FindChildren(Of MaterialDatabaseSection)(Nothing).Where(Function(s) databases.ContainsKey(Path.GetFileName(s.FileName))).Select(Function(s) databases(Path.GetFileName(s.FileName)))
    End Function

    ''' <summary>
    ''' Maps the first child column of type T to the insert parameter at that column's position
    ''' among the children, so parameter order must follow child order. Returns Nothing when the
    ''' list has no such column, and callers then leave that field unset.
    ''' </summary>
    Private Function GetParameterForDefaultColumn(Of T As MaterialListColumnSection)(command As IDbCommand) As IDbDataParameter
      Dim defaultColumn = FindChildren(GetType(T)).FirstOrDefault()

      If defaultColumn Is Nothing Then
        Return Nothing
      Else
        Dim column As Integer = Children(defaultColumn)
        Return command.Parameters(column)
      End If
    End Function

    Public Overrides Sub SynchronizeTable(cancellationToken As CancellationToken, serviceContainer As Interfaces.Application.IServiceContainer)
      If cancellationToken.IsCancellationRequested Then
        Return
      End If

      ' The result is re-evaluated on each use below (Count, the Read loop and the insert loop),
      ' but it always yields the same database objects.
      Dim databases = GetDatabases(serviceContainer)


      ' Upper-cased names of the columns other than the four material columns map to parameter
      ' indexes from 4 up; for example, columns Density and Cost give DENSITY→4 and COST→5. A name
      ' already present, ignoring case, takes no new index.
      Dim columnMap As New Dictionary(Of String, Integer)
      Dim column = 4

      For Each dc As DataColumnSectionBase In FindChildren(Of DataColumnSectionBase)(Nothing)
        If TypeOf dc Is MaterialListColumnSection Then
          Continue For
        End If
        Dim cn As String = dc.Name.ToUpper
        If Not columnMap.ContainsKey(cn) Then
          columnMap.Add(cn, column)
          column += 1
        End If
      Next

      ' With no matched database, the existing table and its synchronization data are left
      ' untouched.
      If databases.Count > 0 Then

        ' Every database is read before the connection opens, and any exception from Read leaves
        ' this method with nothing changed.
        For Each m As MaterialDataBase In databases
          m.Read()
        Next
        Using connection As IDbConnection = (RootSection.Lists).OpenConnection
          ' The drop and all inserts share one transaction. If cancellation returns before Commit,
          ' the transaction is disposed uncommitted, which normally rolls back and keeps the
          ' previous table.
          Using transaction As IDbTransaction = connection.BeginTransaction

            Using dropCommand As IDbCommand = connection.CreateCommand
              ' The table name is the section's Id wrapped in double quotes.
              dropCommand.CommandText = "drop table if exists """ & Id & """"
              dropCommand.ExecuteNonQuery()
            End Using

            VerifyTableExists(connection)

            Using insertCommand As IDbCommand = CreateInsertCommand(connection)

              For Each database As MaterialDataBase In databases
                ' Each nested check exits only its own loop, and the check after the loops then
                ' skips Commit.
                If cancellationToken.IsCancellationRequested Then
                  Exit For
                End If

                For Each mc As IMaterialClassification In database.Classifications
                  If cancellationToken.IsCancellationRequested Then
                    Exit For
                  End If

                  For Each m As IMaterialInfo In mc.Materials
                    If cancellationToken.IsCancellationRequested Then
                      Exit For
                    End If

                    ' Where they exist, the four material columns get the database name,
                    ' classification name, material name and material full name.
                    Dim p As IDbDataParameter = GetParameterForDefaultColumn(Of MaterialDatabaseColumnSection)(insertCommand)
                    If p IsNot Nothing Then
                      p.Value = database.Name
                    End If
                    p = GetParameterForDefaultColumn(Of MaterialClassificationColumnSection)(insertCommand)
                    If p IsNot Nothing Then
                      p.Value = mc.Name
                    End If
                    p = GetParameterForDefaultColumn(Of MaterialNameColumnSection)(insertCommand)
                    If p IsNot Nothing Then
                      p.Value = m.Name
                    End If
                    p = GetParameterForDefaultColumn(Of MaterialValueColumnSection)(insertCommand)
                    If p IsNot Nothing Then
                      p.Value = m.FullName
                    End If

                    ' Custom-property parameters are cleared for each material so that values from
                    ' the previous material do not carry into this row.
                    For Each cmName As String In columnMap.Keys
                      Dim cmColumn = columnMap(cmName)
                      DirectCast(insertCommand.Parameters(cmColumn), IDbDataParameter).Value = Nothing
                    Next

                    ' Properties are matched to columns by upper-cased name, so case is ignored.
                    ' Properties without a matching column are dropped.
                    For Each cp As IMaterialCustomProperty In m.CustomProperties
                      Dim cpName As String = cp.Name.ToUpper
                      If columnMap.ContainsKey(cpName) Then
                        Dim cpColumn = columnMap(cpName)
                        DirectCast(insertCommand.Parameters(cpColumn), IDbDataParameter).Value = cp.Value
                      End If
                    Next
                    insertCommand.ExecuteNonQuery()
                  Next
                Next
              Next
            End Using
            If cancellationToken.IsCancellationRequested Then
              Return
            End If
            transaction.Commit()
          End Using
          connection.Close()
        End Using
        ' Synchronization data is stored only after a committed rewrite.
        UpdateSynchronizationData(serviceContainer)
      End If
    End Sub

  End Class

  ''' <summary>
  ''' Marks the four material columns, which SynchronizeTable fills through
  ''' GetParameterForDefaultColumn and leaves out of its custom-property map.
  ''' </summary>
  Public MustInherit Class MaterialListColumnSection
    Inherits DataColumnSection

    Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New
      MyBase.New
    End Sub

    Protected Sub New(e As XElement)
      MyBase.New(e)
    End Sub
  End Class

  Public Class MaterialDatabaseSection
    Inherits UserDefinedProfileSection
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New
      MyBase.New
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property Name As String
      Get
        Return [Property]("Name").Value
      End Get
      Set(ByVal value As String)
        ' The underlying property is written only when the value actually differs; FileName below
        ' follows the same rule.
        If [Property]("Name").Value <> value Then
          [Property]("Name").Value = value
        End If
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property FileName As String
      Get
        Return [Property]("FileName").Value
      End Get
      Set(ByVal value As String)
        If [Property]("FileName").Value <> value Then
          [Property]("FileName").Value = value
        End If
      End Set
    End Property

    Protected Overrides Function CreateElement() As XElement
      Dim e = <cw:MaterialDatabaseSection Id=<%= Guid.NewGuid.ToString %>/>

      Return e
    End Function

  End Class

  ''' <summary>
  ''' GetParameterForDefaultColumn uses only the first column of this type that it finds.
  ''' </summary>
  <SingleInstanceOnly>
  Public Class MaterialDatabaseColumnSection
    Inherits MaterialListColumnSection
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New
      MyBase.New
    End Sub

    Public Sub New(e As XElement)
      MyBase.New(e)
    End Sub
  End Class

  <SingleInstanceOnly>
  Public Class MaterialClassificationColumnSection
    Inherits MaterialListColumnSection
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New
      MyBase.New
    End Sub

    Public Sub New(e As XElement)
      MyBase.New(e)
    End Sub
  End Class

  <SingleInstanceOnly>
  Public Class MaterialNameColumnSection
    Inherits MaterialListColumnSection
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New
      MyBase.New
    End Sub

    Public Sub New(e As XElement)
      MyBase.New(e)
    End Sub
  End Class

  <SingleInstanceOnly>
  Public Class MaterialValueColumnSection
    Inherits MaterialListColumnSection
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New
      MyBase.New
    End Sub

    Public Sub New(e As XElement)
      MyBase.New(e)
    End Sub
  End Class


  Public Class MaterialListsSection
    Inherits ListTypeSection

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Friend Sub New()
      MyBase.New
    End Sub

    ''' <summary>
    ''' Detaches this element from its parent if it has one, then turns each legacy MaterialList
    ''' child into a MaterialListSection.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
      If Element.Parent IsNot Nothing Then
        Element.Remove()
      End If

      ParseLegacyData(Of MaterialListSection)(Element.<cw:MaterialList>, "Material Lists", Nothing)

      MyBase.ParseLegacyData()
    End Sub

    ''' <summary>
    ''' Builds a new list on every call, holding only the MaterialListSection children in child
    ''' order.
    ''' </summary>
    Public ReadOnly Property AllLists As List(Of MaterialListSection)
      Get
        Dim result As New List(Of MaterialListSection)
        For Each section In Children
          If TypeOf section Is MaterialListSection Then
            result.Add(section)
          End If
        Next
        Return result
      End Get
    End Property
    Protected Overrides Function CreateElement() As XElement
      ' Unlike the list elements, this container element is given no Id.
      Dim e = <cw:MaterialDataSource/>

      Return e
    End Function
  End Class

End Namespace
