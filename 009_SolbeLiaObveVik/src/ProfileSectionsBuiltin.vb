' Defines user-defined list sections of a profile and their container, which keep rows as TableRow
' XML elements and also write them to a database table. A list's table is refilled from its rows
' by dropping and recreating it, and it can be serialized to and read back from LegacyDataRows
' XML. Legacy profiles are migrated when the container parses its List children. Each list
' converts inline LegacyDataRows and an embedded base64 SQLite database, optionally
' gzip-compressed, into TableRow children. Every list reads the same embedded Data element, which
' the container clears only after the lists are parsed.
Imports System.Runtime.CompilerServices
Imports System.Xml.Linq
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Settings
Imports SolbeLia.Library.Xml
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A list whose rows are TableRowSection children and whose data is also kept in a table
    ''' reached through RootSection.Lists; SynchronizeTable names that table by the list's Id.
    ''' </summary>
    Public Class RegularListSection
        Inherits ListSection

        Public Sub New(parent As RegularListsSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public ReadOnly Property Rows As IEnumerable(Of TableRowSection)
            Get
                ' A new list is built on each call, so adding to or removing from the result does
                ' not change Children; children of other types are left out.
                Dim result = New List(Of TableRowSection)
                Dim sections = Me.Children.Where(Function(c) TypeOf (c) Is TableRowSection).Select(Function(c) CType(c, TableRowSection))
                result.AddRange(sections)
                Return result
            End Get
        End Property

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        'Legacy only. V6 only stores Id and name.
        Friend ReadOnly Property HasLegacyDataRows As Boolean
            Get
                ' ParseLegacyData and DeserializeData both remove this child after loading it,
                ' after which this returns False.
                Dim n = GetXmlNamespace(cw).GetName("LegacyDataRows")
                Return Me.Element.Elements(n).Count > 0
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim e1 As XElement
            ' A new list gets a fresh GUID Id and default synchronization settings: manual and
            ' on-start enabled, on-demand disabled.
            e1 = <cw:List Id=<%= Guid.NewGuid.ToString %>>
                     <cw:Synchronizations>
                         <cw:ManualSynchronization IsEnabled="True"/>
                         <cw:OnStartSynchronization IsEnabled="True"/>
                         <cw:OnDemandSynchronization IsEnabled="False"/>
                     </cw:Synchronizations>
                 </cw:List>
            Return e1
        End Function

        Public Overrides Sub CreateChildren()
            MyBase.CreateChildren()
        End Sub

        Private Function ReadTable(connection As IDbConnection) As DataTable
            Dim ds As New DataSet
            ' The table is created first if needed, so the select below has a table to read; the
            ' first table of the filled DataSet is returned.
            VerifyTableExists(connection)
            Using c = Me.CreateSelectCommand(connection)
                Dim a = Me.CreateTableAdapter(c)
                Using b = CreateCommandBuilder(a)
                    a.Fill(ds)
                End Using
            End Using
            Dim t = ds.Tables(0)
            Return t
        End Function

        Private Function TableExists() As Boolean
            ' Reports whether the first Data child of the Lists element holds non-blank text.
            Dim n = GetXmlNamespace(cw).GetName("Data")
            Dim e = Me.RootSection.Lists.Element.Elements(n)
            If e IsNot Nothing Then
                Return Not String.IsNullOrWhiteSpace(e.Value)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Migrates two legacy forms in order: inline LegacyDataRows XML, then the embedded base64
        ''' database. The second step runs even when the first is skipped.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            MyBase.ParseLegacyData()

            'element to row section factory
            Dim f = Function(element As XElement)
                        Dim section = New TableRowSection(element)
                        Return section
                    End Function
            If Not Me.HasLegacyDataRows Then
                GoTo readBase64
            End If

            Dim elements As New List(Of XElement)
            Dim cols = Me.Columns
            Dim n1 = GetXmlNamespace(cw).GetName("LegacyDataRow")
            Dim n3 As XName = GetXmlNamespace(cw).GetName("Data")
            Dim n7 = GetXmlNamespace(cw).GetName("LegacyDataRows")

            ' Data values map to columns by position. With columns C1 and C2, a row with Data "x"
            ' and "y" becomes a TableRow with a new GUID Id, holding ColumnRef=C1.Id "x" and
            ' ColumnRef=C2.Id "y".
            For Each a As XElement In Me.Element.Descendants(n1)
                Dim newElement = <cw:TableRow Id=<%= Guid.NewGuid.ToString %>/>
                Dim parent = newElement
                Dim index As Integer = 0
                For Each e As XElement In a.Elements(n3)
                    Dim col = Me.Columns(index)
                    Dim valueElement = <cw:TableRowValue ColumnRef=<%= col.Id %> Value=<%= e.Value %>/>
                    parent.Add(valueElement)
                    index += 1
                Next
                elements.Add(parent)
            Next

            If elements.Count > 0 Then
                Me.ParseLegacyData(Of TableRowSection)(elements, Nothing, f)
            End If
            ' Removing the block makes HasLegacyDataRows False, so a second parse does not add the
            ' same rows again.
            Me.Element.Elements(n7).Remove()
readBase64:
            Dim base64 = Me.GetBase64Db()
            ' Nothing (no Profile) and an empty string (no Data element) both mean there is no
            ' embedded database.
            If String.IsNullOrWhiteSpace(base64) Then
                Return
            End If

            Dim elements1 As New List(Of XElement)
            Dim targetFolder = System.IO.Path.GetTempPath
            Dim targetName = System.IO.Path.GetRandomFileName
            ' Each call decodes into a newly named temp file, which the Finally block deletes.
            Dim tempPath As String = $"{targetFolder}{System.IO.Path.DirectorySeparatorChar}{targetName}.db"

            Try
                DecodeCacheFile(base64, tempPath)
                Dim cnstring = $"Data Source={tempPath}"
                Using connection As New SQLite.SQLiteConnection(cnstring)
                    connection.Open()
                    Dim dt1 As DataTable = ReadTable(connection)
                    If dt1 IsNot Nothing Then
                        For Each row As Object In dt1.Rows
                            Dim r = CType(row, DataRow)
                            Dim e1 = <cw:TableRow Id=<%= Guid.NewGuid.ToString %>/>
                            Dim e2 As XElement

                            ' Unlike the XML path, values are looked up by column Name rather than
                            ' by position; each column's Id becomes the ColumnRef.
                            For Each col As DataColumnSection In Columns
                                Dim v = r(col.Name)
                                e2 = <cw:TableRowValue ColumnRef=<%= col.Id %> Value=<%= v %>/>
                                e1.Add(e2)
                            Next
                            elements1.Add(e1)
                        Next
                    End If
                End Using

            Catch ex As Exception
                Trace.WriteLine(ex.Message)
                ' Any failure is passed on, so the load fails before the caller clears the
                ' embedded database.
                Throw
            Finally
                ' Errors while deleting the temp file are swallowed, so they neither replace the
                ' exception being rethrown nor fail a successful load.
                Try
                    If System.IO.File.Exists(tempPath) Then System.IO.File.Delete(tempPath)
                Catch ex2 As Exception

                End Try

            End Try

            If elements1.Count > 0 Then
                Me.ParseLegacyData(Of TableRowSection)(elements1, Nothing, f)
            End If

        End Sub

        ''' <summary>
        ''' Returns Nothing when there is no Profile, an empty string when Profile.Lists has no Data
        ''' child, and otherwise the text of the first Data child.
        ''' </summary>
        Private Function GetBase64Db() As String
            Dim dbName = GetXmlNamespace(cw).GetName("Data")
            Dim result = String.Empty
            If Me.RootSection.Profile Is Nothing Then Return Nothing
            Dim e = Me.RootSection.Profile.Lists.Elements(dbName).FirstOrDefault
            If e IsNot Nothing Then
                result = e.Value
            End If
            Return result
        End Function

        Private Sub DecodeCacheFile(base64 As String, targetPath As String)

            ' The target folder is created before anything else; an empty base64 string then
            ' returns without writing a file.
            Dim tempInfo = New System.IO.DirectoryInfo(System.IO.Path.GetDirectoryName(targetPath))
            If tempInfo.Exists = False Then tempInfo.Create()
            If String.IsNullOrEmpty(base64) = True Then Exit Sub

            Dim ba As Byte()
            ba = Convert.FromBase64String(base64)

            ' Every gzip stream begins with the bytes 1F 8B, so data starting with them is
            ' decompressed. Anything else is written as raw database bytes.
            If ba(0) = &H1F And ba(1) = &H8B Then
                'seems gzip compressed
                Dim l = BitConverter.ToInt32(ba, 4)
                Dim dt = New DateTime(1970, 1, 1, 0, 0, 0, 0)
                dt = dt.AddSeconds(l)
                Dim fi As New System.IO.FileInfo(targetPath)
                ' The file is rewritten only if it is missing or older than that time. An existing
                ' file is deleted first because CreateNew fails when the file exists.
                If fi.Exists = False Or fi.LastWriteTimeUtc < dt Then
                    If fi.Exists Then
                        fi.Delete()
                    End If
                    Using f = New System.IO.FileStream(targetPath, IO.FileMode.CreateNew, IO.FileAccess.Write)
                        Using ms = New System.IO.MemoryStream(ba)
                            Using gz As New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Decompress)
                                Dim bufSize As Integer = 1024
                                Dim buffer(0 To bufSize) As Byte
                                ' Copies in 1024-byte chunks until Read returns 0 at the end of
                                ' the stream.
                                Do
                                    Dim l2 = gz.Read(buffer, 0, bufSize)
                                    If l2 <= 0 Then
                                        Exit Do
                                    End If
                                    f.Write(buffer, 0, l2)
                                Loop
                            End Using
                        End Using
                    End Using
                End If

            Else
                'not compressed. Assume legacy format
                If System.IO.File.Exists(targetPath) Then
                    Exit Sub
                End If
                ' Raw data is written only when no file exists at the target; an existing file is
                ' kept as it is.
                Using f = New System.IO.FileStream(targetPath, IO.FileMode.CreateNew, IO.FileAccess.Write)
                    f.Write(ba, 0, ba.Length)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Replaces the table's contents with the current Rows: the table is dropped and recreated
        ''' inside one transaction, then each row is inserted. Cancellation is checked only before
        ''' starting.
        ''' </summary>
        Public Overrides Sub SynchronizeTable(cancellationToken As Threading.CancellationToken)
            If cancellationToken.IsCancellationRequested Then Return
            Using cn = Me.RootSection.Lists.OpenConnection
                Using t = cn.BeginTransaction
                    'delete all records
                    Using cmd = cn.CreateCommand
                        ' Double quotes are doubled so the Id stays one quoted identifier: an Id
                        ' of ab"c gives drop table if exists "ab""c".
                        Dim tableName = If(Me.Id, String.Empty).Replace("""", """""")
                        cmd.CommandText = $"drop table if exists ""{tableName}"""
                        cmd.ExecuteNonQuery()
                    End Using
                    VerifyTableExists(cn)
                    Using insertCommand = CreateInsertCommand(cn)
                        For Each r In Me.Rows
                            Dim i = 0
                            ' Parameters are filled by position in Columns order, so the insert
                            ' command's parameters must follow that order; each value is looked up
                            ' in the row by column Id.
                            For Each col In Me.Columns
                                Dim v = r.Item(col.Id)
                                Dim p = CType(insertCommand.Parameters(i), System.Data.IDbDataParameter)
                                p.Value = v
                                i += 1
                            Next
                            insertCommand.ExecuteNonQuery()
                        Next
                    End Using
                    ' An exception before Commit skips both the commit and
                    ' UpdateSynchronizationData, so synchronization data changes only after the
                    ' rows are written.
                    t.Commit()
                End Using
                cn.Close()
            End Using
            Me.UpdateSynchronizationData()
        End Sub

        Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The profile file's timestamp serves as synchronization data. Any failure, including a
        ''' missing Profile, is traced and yields an empty string.
        ''' </summary>
        Public Overrides Function GetSynchronizationData() As String
            Dim result = String.Empty
            Try
                result = GetFileTimeStamp(Me.RootSection.Profile.FileName)
            Catch ex As Exception
                Trace.WriteLine($"Exception when getting synchronization data for table '{Me.Id}'")
                Trace.WriteLine(ex.Message)
                Trace.WriteLine(ex.StackTrace)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Loads inline LegacyDataRows into the database table and then removes them; without that
        ''' child only the base class runs.
        ''' </summary>
        Friend Overrides Sub DeserializeData(connection As IDbConnection)
            MyBase.DeserializeData(connection)
            Dim n1 = GetXmlNamespace(cw).GetName("LegacyDataRows")
            Dim n2 = GetXmlNamespace(cw).GetName("LegacyDataRow")
            Dim n3 = GetXmlNamespace(cw).GetName("Data")
            Dim dataListElement = Me.Element.Elements(n1).FirstOrDefault
            If dataListElement Is Nothing Then Return
            Using ec = Me.CreateTableExistsCommand(connection, "")
                ' A count above zero means the table exists, and its rows are deleted; otherwise
                ' the table is created.
                If CInt(ec.ExecuteScalar) > 0 Then
                    Using dc = Me.CreateDeleteCommand(connection, False)
                        dc.ExecuteNonQuery()
                    End Using
                Else
                    Using cc = Me.CreateCreateTableCommand(connection)
                        cc.ExecuteNonQuery()
                    End Using
                End If
            End Using

            Using c = Me.CreateInsertCommand(connection)
                For Each e In dataListElement.Elements(n2)
                    ' Data values fill parameters by position, and extra Data elements are
                    ' ignored. Unfilled parameters get DBNull, so with three parameters and two
                    ' Data values the third is NULL.
                    Dim en = c.Parameters.GetEnumerator
                    For Each e2 As XElement In e.Elements(n3)
                        If en.MoveNext Then
                            Dim p = CType(en.Current, IDataParameter)
                            p.Value = e2.Value
                        Else
                            Exit For
                        End If
                    Next
                    While en.MoveNext
                        CType(en.Current, IDataParameter).Value = DBNull.Value
                    End While
                    c.ExecuteNonQuery()
                Next
            End Using
            ' Removing the block keeps these rows from being inserted again.
            dataListElement.Remove()
        End Sub

        ''' <summary>
        ''' Writes the table back into a LegacyDataRows child of the base element, with one
        ''' LegacyDataRow per record.
        ''' </summary>
        Friend Overrides Function GetElementToSerialize() As XElement
            Dim result = MyBase.GetElementToSerialize()
            Dim e1 = <cw:LegacyDataRows/>
            result.Add(e1)
            Using c = Me.RootSection.Lists.OpenConnection
                Using cc = CreateSelectCommand(c)
                    Using r = cc.ExecuteReader
                        While r.Read
                            Dim e2 = <cw:LegacyDataRow/>
                            e1.Add(e2)
                            ' Field 0 of each record is not written. A NULL field becomes an empty
                            ' Data element, so later values keep their positions.
                            For i = 1 To r.FieldCount - 1
                                If r.IsDBNull(i) Then
                                    e2.Add(<cw:Data/>)
                                Else
                                    Dim e3 = <cw:Data><%= r.GetValue(i).ToString %></cw:Data>
                                    e2.Add(e3)
                                End If
                            Next
                        End While
                    End Using
                End Using
            End Using
            Return result
        End Function

    End Class

    ''' <summary>
    ''' Builtin container whose List children are parsed as RegularListSection sections.
    ''' </summary>
    Public Class RegularListsSection
        Inherits BuiltinProfileSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Sub ParseLegacyData()

            Dim listName = GetXmlNamespace(cw).GetName("List")
            ' The element is detached from any parent first; its own List children are still read
            ' from it below.
            If Me.Element.Parent IsNot Nothing Then Me.Element.Remove()
            Me.ParseLegacyData(Of RegularListSection)(Me.Element.Elements(listName),
                                                      "Regular lists", Nothing)
            ' The call comes after the List children are parsed. A conversion failure, which
            ' RegularListSection rethrows, therefore leaves the embedded database in place for
            ' every list.
            Me.RootSection.Lists.ClearBase64Data()
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Dim e = <cw:ProfileDataSource/>
            Return e
        End Function
    End Class

End Namespace
