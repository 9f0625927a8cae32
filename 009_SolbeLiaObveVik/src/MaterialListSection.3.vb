' Defines a list section whose rows are materials read from installed SolidWorks material database
' files. The Databases property holds the configured database sections. Setting it rewrites the
' section's XML, rebuilding the four fixed columns plus one column per distinct custom property
' name, while CreateChildren fills the same list from existing XML. SynchronizeTable finds
' database files through the registry helper and keeps the configured ones, or all of them if none
' are configured. It then writes one row per material into the list store table in a single
' transaction.
Imports System.Data
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Cad
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class MaterialListSection
    Inherits ListSection
    Public Sub New(parent As MaterialListsSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Serves both as the Id of the first default column and as the key GetDistanceValues
    ''' recognizes. As a field initializer it is already set when the parameterless constructor's
    ''' body calls AddDefaultColumns.
    ''' </summary>
    Private _databaseColumn As String = "DatabaseColumn"
    Public ReadOnly Property DatabaseColumn As String
        Get
            Return _databaseColumn
        End Get
    End Property

    ''' <summary>
    ''' A new list starts with the four fixed columns and an empty MaterialDatabases element, which
    ''' the Databases setter later replaces.
    ''' </summary>
    Public Sub New()
        Me.AddDefaultColumns(Me.Element)
        Me.Element.Add(<cw:MaterialDatabases/>)
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Dim result As XElement

        result = <cw:MaterialList Id=<%= Guid.NewGuid.ToString() %>/>
        Return result
    End Function

    ''' <summary>
    ''' Rebuilds the in-memory database list from the saved XML by adding straight to the backing
    ''' list, so the XML is not rewritten as it would be by the setter. Only
    ''' SolidWorksMaterialDatabase entries under MaterialDatabases are read.
    ''' </summary>
    Public Overrides Sub CreateChildren()
        Dim matDbs = From row As XElement In Me.Element.<cw:MaterialDatabases>.<cw:SolidWorksMaterialDatabase> _
                     Select row

        For Each eMatDb In matDbs
            Me.Databases.Add(New SolidWorksMaterialDatabaseSection(eMatDb))
        Next
        MyBase.CreateChildren()
    End Sub

    Protected Overrides Sub ParseLegacyData()
        ' Legacy Column elements are parsed as data column sections before the base class handles
        ' its own legacy data.
        MyBase.ParseLegacyData(Of DataColumnSection)(Me.Element.<cw:Column>, "Data columns", Nothing)

        MyBase.ParseLegacyData()
    End Sub

    ''' <summary>
    ''' Offers the display names of the configured databases, in list order, as the values for the
    ''' database column. Any other column reference yields an empty list.
    ''' </summary>
    Public Overrides Function GetDistanceValues(columnRef As String) As IEnumerable(Of String)
        Dim list As New List(Of String)

        If columnRef = _databaseColumn Then
            For Each d In Databases
                list.Add(d.DisplayName)
            Next
        End If
        Return list
    End Function

    ''' <summary>
    ''' The id given here becomes the column's Id attribute, which is how the fixed columns and the
    ''' numbered property columns are told apart.
    ''' </summary>
    Private Sub AddColumn(id As String, name As String)
        Dim element As XElement
        Dim created As DataColumnSection

        element = <cw:Column Id=<%= id %> Name=<%= name %>/>
        created = New DataColumnSection(element)
        Me.AddChild(created, Nothing)
    End Sub

    ''' <summary>
    ''' Builds a column whose GroupKeys child holds one GroupKey per name, each with a fresh GUID as
    ''' its Id. Duplicate names give duplicate keys, and an empty sequence leaves GroupKeys empty.
    ''' </summary>
    Private Sub AddColumnAndKeys(id As String, name As String, groupKeys As IEnumerable(Of String))
        Dim element As XElement
        Dim created As DataColumnSection
        Dim groupKeysSection As GroupKeysSection

        element = <cw:Column Id=<%= id %> Name=<%= name %>/>
        created = New DataColumnSection(element)
        Me.AddChild(created, Nothing)

        element = <cw:GroupKeys/>
        groupKeysSection = New GroupKeysSection(element)
        created.AddChild(groupKeysSection, Nothing)

        For Each keyname In groupKeys
            element = <cw:GroupKey Id=<%= Guid.NewGuid.ToString() %> Key=<%= keyname %>/>
            groupKeysSection.AddChild(New GroupKeySection(element), Nothing)
        Next
    End Sub

    ''' <summary>
    ''' SynchronizeTable fills insert parameters 0 to 3 with database, classification, material name
    ''' and full name, in the same order as these four columns.
    ''' </summary>
    Private Sub AddDefaultColumns(e As XElement)
        Me.AddColumn(_databaseColumn, "Database")
        Me.AddColumn("ClassificationColumn", "Classification")
        Me.AddColumn("MaterialNameColumn", "Material Name")
        Me.AddColumn("MaterialValueColumn", "Material Value")
    End Sub

    ''' <summary>
    ''' Only included databases contribute. Names are compared by their upper-case form and numbered
    ''' in first-seen order. For example, "Cost" then "Vendor" become PropertyColumn1 and PropertyColumn2.
    ''' </summary>
    Private Sub AddPropertyColumns(dbs As List(Of SolidWorksMaterialDatabaseSection))
        Dim names As New List(Of String)
        Dim n As Integer
        Dim id As String

        For Each db In dbs
            If (db.IsIncluded) Then
                For Each cp In db.CustomProperties
                    If Not names.Exists(Function(x) x.ToUpper() = cp.Name.ToUpper()) Then
                        ' The first spelling seen is the one kept, so "Cost" followed by "COST"
                        ' keeps "Cost" as the column name.
                        names.Add(cp.Name)
                    End If
                Next
            End If
        Next

        n = 0
        For Each pname In names
            n += 1
            id = String.Format("{0}{1}", "PropertyColumn", n)
            Me.AddColumn(id, pname)
        Next
    End Sub

    Private _databases As List(Of SolidWorksMaterialDatabaseSection)
    Public Property Databases As List(Of SolidWorksMaterialDatabaseSection)
        Get
            ' Created lazily and not written to XML. Items added to this list directly, as
            ' CreateChildren does, do not change the XML; only assigning a new list goes through
            ' the setter below.
            If _databases Is Nothing Then
                _databases = New List(Of SolidWorksMaterialDatabaseSection)
            End If
            Return _databases
        End Get
        Set(value As List(Of SolidWorksMaterialDatabaseSection))
            ' Setting the list rebuilds everything from scratch: the old MaterialDatabases element
            ' and every child section are removed. Then the fixed columns, property columns for
            ' the included databases and a fresh MaterialDatabases element holding each database's
            ' XML are added.
            Dim eDbs As XElement = Me.Element.<cw:MaterialDatabases>.FirstOrDefault
            Dim dbs As XElement

            If eDbs IsNot Nothing Then
                eDbs.Remove()
            End If
            ' Iterates a snapshot array because each Remove changes the live children collection.
            For Each child In Me.Children.ToArray
                child.Remove()
            Next
            Me.AddDefaultColumns(Me.Element)
            Me.AddPropertyColumns(value)
            dbs = <cw:MaterialDatabases/>

            For Each db In value
                dbs.Add(db.ToXml())
            Next

            Me.Element.Add(dbs)
            _databases = value
        End Set
    End Property

    Public Overrides Sub SynchronizeTable(cancellationToken As Threading.CancellationToken)
        Dim installedLib As MaterialDataBase
        Dim instances As List(Of MaterialDataBase)
        Dim registryKeys As SolidWorksMaterialDatabaseRegistryKey()
        Dim columns As Dictionary(Of String, Integer)
        Dim values As List(Of MaterialDataBase)
        Dim files As IO.FileInfo()
        Dim cols As Integer

        ' Cancellation at any check before the transaction simply returns with nothing written.
        If cancellationToken.IsCancellationRequested Then
            Return
        End If
        instances = New List(Of MaterialDataBase)
        ' Every file listed under every registry key becomes a MaterialDataBase, whether
        ' configured or not; matching against the configuration happens afterwards.
        registryKeys = SolidWorksRegistryHelper.GetMaterialDatabases()

        For Each rkey In registryKeys
            If cancellationToken.IsCancellationRequested Then
                Return
            End If
            files = rkey.GetMaterialDatabaseFiles()

            For Each f In files
                installedLib = New MaterialDataBase(f.FullName)
                instances.Add(installedLib)
            Next
        Next

        columns = New Dictionary(Of String, Integer)
        values = New List(Of MaterialDataBase)

        'If no databases defined, include all found in registry.
        If Databases.Count = 0 Then
            values.AddRange(instances)
        Else
            ' Positions 0 to 3 hold the fixed values, so property names take positions from 4
            ' upward, in the same included-only, first-seen, upper-case order that
            ' AddPropertyColumns numbers them. For example, database A with Cost and vendor and
            ' database B with COST and Finish give COST=4, VENDOR=5, FINISH=6.
            cols = 4
            For Each matDb In Databases
                If cancellationToken.IsCancellationRequested Then
                    Return
                End If
                If (matDb.IsIncluded) Then
                    For Each cp In matDb.CustomProperties
                        Dim upperName As String

                        upperName = cp.Name.ToUpper()
                        If Not columns.ContainsKey(upperName) Then
                            columns.Add(upperName, cols)
                            cols += 1
                        End If
                    Next
                End If
            Next

            ' Each included configured database is matched to an installed file by comparing the
            ' file name with extension to its Name, ignoring case. The first match wins, and
            ' configured databases with no installed file are skipped.
            For Each matDb In Databases
                If cancellationToken.IsCancellationRequested Then
                    Return
                End If
                If (matDb.IsIncluded) Then
                    installedLib = Nothing
                    For Each matDbInstalled In instances
                        If String.Equals(matDbInstalled.NameWithExtension, matDb.Name, StringComparison.InvariantCultureIgnoreCase) Then
                            installedLib = matDbInstalled
                            Exit For
                        End If
                    Next

                    If installedLib IsNot Nothing Then
                        values.Add(installedLib)
                    End If
                End If
            Next
        End If

        Using conn As IDbConnection = Me.RootSection.Lists.OpenConnection()
            Using trans As IDbTransaction = conn.BeginTransaction

                Using cmd As IDbCommand = conn.CreateCommand()
                    ' The table named by the section's Id is dropped inside the transaction, so
                    ' each sync discards the old rows. The Id is wrapped in double quotes as an
                    ' identifier.
                    cmd.CommandText = String.Concat("drop table if exists """, Me.Id, """")
                    cmd.ExecuteNonQuery()
                End Using
                Me.VerifyTableExists(conn)

                ' One insert command is reused for every material; only its parameter values
                ' change between rows.
                Using insertCmd As IDbCommand = Me.CreateInsertCommand(conn)
                    For Each matDbLib In values
                        If cancellationToken.IsCancellationRequested Then
                            Exit For
                        End If

                        For Each eClass In matDbLib.Classifications
                            If cancellationToken.IsCancellationRequested Then
                                Exit For
                            End If
                            For Each mat In eClass.Materials
                                Dim compDb As String
                                Dim compCls As String
                                Dim compName As String
                                Dim compFullName As String
                                Dim p0 As IDbDataParameter
                                Dim p1 As IDbDataParameter
                                Dim p2 As IDbDataParameter
                                Dim p3 As IDbDataParameter
                                Dim param As IDbDataParameter

                                If cancellationToken.IsCancellationRequested Then
                                    Exit For
                                End If
                                compDb = matDbLib.Name
                                compCls = eClass.Name
                                compName = mat.Name
                                compFullName = mat.FullName

                                p0 = insertCmd.Parameters(0)
                                p1 = insertCmd.Parameters(1)
                                p2 = insertCmd.Parameters(2)
                                p3 = insertCmd.Parameters(3)

                                p0.Value = compDb
                                p1.Value = compCls
                                p2.Value = compName
                                p3.Value = compFullName


                                ' Parameters keep their values between executions, so every
                                ' property position is reset to an empty string first. Otherwise a
                                ' material without a property would inherit the previous
                                ' material's value.
                                For Each cpName In columns.Keys
                                    Dim pos As Integer

                                    pos = columns(cpName)
                                    param = insertCmd.Parameters(pos)
                                    param.Value = String.Empty
                                Next

                                ' Material property names are matched in upper case. A property on
                                ' a material that no included database declared has no position
                                ' and is ignored.
                                For Each cp In mat.CustomProperties
                                    Dim upperName As String
                                    Dim pos As Integer

                                    upperName = cp.Name.ToUpper()
                                    If columns.ContainsKey(upperName) Then
                                        pos = columns(upperName)
                                        param = insertCmd.Parameters(pos)
                                        param.Value = cp.Value
                                    End If
                                Next
                                insertCmd.ExecuteNonQuery()
                            Next
                        Next
                    Next
                End Using
                trans.Commit()
            End Using
            conn.Close()
        End Using
    End Sub
End Class
End Namespace
