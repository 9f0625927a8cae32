Imports System.Data
Imports System.IO
Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Application
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Represents a regular list source defined by the user in the current profile.
''' </summary>
Public Class RegularListSection
    Inherits ListSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Gets the rows for this regular list.
    ''' </summary>
    Public ReadOnly Property Rows As IEnumerable(Of TableRowSection)
        Get
            Dim result As List(Of TableRowSection) = New List(Of TableRowSection)()
            ' A new list is returned, so changing it does not change Children.
            Dim rowSections = Me.Children.Where(Function(c) TypeOf c Is TableRowSection).Select(Function(c) CType(c, TableRowSection))
            result.AddRange(rowSections)
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether the is builtin section.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether the element has legacy data rows.
    ''' </summary>
    Friend ReadOnly Property HasLegacyDataRows As Boolean
        Get
            Return Element.<cw:LegacyDataRows>.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Creates the section's element.
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function CreateElement() As XElement

        ' A new list gets a fresh GUID Id, with manual and on-start synchronization enabled and
        ' on-demand disabled.
        Dim e As XElement =
            <cw:List Id=<%= Guid.NewGuid.ToString() %>>
                <cw:Synchronizations>
                    <cw:ManualSynchronization IsEnabled="True"/>
                    <cw:OnStartSynchronization IsEnabled="True"/>
                    <cw:OnDemandSynchronization IsEnabled="False"/>
                </cw:Synchronizations>
            </cw:List>

        Return e

    End Function

    ''' <summary>
    ''' Creates the section's children.
    ''' </summary>
    Public Overrides Sub CreateChildren()

        MyBase.CreateChildren()

    End Sub

#Region "Legacy Data"

    ''' <summary>
    ''' Read all data rows from a DataTable.
    ''' </summary>
    ''' <param name="connection"></param>
    ''' <returns>The DataTable.</returns>
    Private Function ReadTable(connection As IDbConnection) As DataTable

        ' Only the first table of the filled DataSet is returned.
        Dim data As New DataSet
        VerifyTableExists(connection)

        Using command = CreateSelectCommand(connection)
            Dim adapter = CreateTableAdapter(command)
            Using commandBuilder = CreateCommandBuilder(adapter)
                adapter.Fill(data)
            End Using
        End Using

        Return data.Tables(0)

    End Function

    ''' <summary>
    ''' Get a value indicating whether the table exists.
    ''' </summary>
    ''' <returns>true, if the table exists.</returns>
    Private Function TableExists() As Boolean

        Dim dataElements As IEnumerable(Of XElement) = Me.RootSection.Lists.Element.<cw:Data>

        Return If(dataElements IsNot Nothing,
            Not String.IsNullOrWhiteSpace(dataElements.Value),
            False)

    End Function

    ''' <summary>
    ''' Parses the data in the warkspace data source section.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()

        MyBase.ParseLegacyData()

        Dim parser As Func(Of XElement, TableRowSection) = Function(e) New TableRowSection(e)

        If Me.HasLegacyDataRows Then

            ' Add an old-style XML row section
            ' <cw:LegacyDataRows xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
            '   <cw:LegacyDataRow>             
            '      <cw:Data>88EBB297-6066-42B4-B62A-BFED352D2EDC</cw:Data>
            '      <cw:Data>My first profile exposure</cw:Data>
            '      <cw:Data>My first profile exposure</cw:Data>
            '   </cw:LegacyDataRow>
            ' </cw:LegacyDataRows>
            '
            ' Need to create this in the new style:
            ' <cw:List Id="41e0557a-f927-413f-9215-a2d3a9a63447" xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
            '   <cw:TableRow Id="0b7adb65-d9b0-4eca-a1d6-79f747afb319">
            '     <cw:TableRowValue ColumnRef="28e3ad63-8390-4142-873e-e7c2ae7da6ff" Value="B2C7FF55-14E3-4490-83A3-ACA974ED3246" />
            '     <cw:TableRowValue ColumnRef="07ebf963-977e-47ff-a750-e89e5dc6aaba" Value="Exposure 8" />
            '     <cw:TableRowValue ColumnRef="eb405925-b2ce-47f0-a620-de3c8bcb5641" Value="" />
            '   </cw:TableRow>
            '   <cw:TableRow Id="8b117419-df66-4752-93c8-d5734debc246">
            '     <cw:TableRowValue ColumnRef="28e3ad63-8390-4142-873e-e7c2ae7da6ff" Value="654D2FEC-241E-4189-BC6D-877AEAF68201" />
            '     <cw:TableRowValue ColumnRef="07ebf963-977e-47ff-a750-e89e5dc6aaba" Value="Exposure 7" />
            '     <cw:TableRowValue ColumnRef="eb405925-b2ce-47f0-a620-de3c8bcb5641" Value="" />
            '   </cw:TableRow>
            ' </cw:List>

            Dim newRows As List(Of XElement) = New List(Of XElement)()

            ' Read the columns to verify their presence.
            Dim dummy = Me.Columns

            ' The descendant axis finds LegacyDataRow elements at any depth below this list.
            For Each dataRow As XElement In Me.Element...<cw:LegacyDataRow>

                Dim row = <cw:TableRow Id=<%= Guid.NewGuid.ToString %>/>

                ' Data values map to columns by position. A row with three Data elements fills
                ' Columns(0), Columns(1) and Columns(2).
                Dim colIndex As Integer = 0
                For Each data As XElement In dataRow.<cw:Data>
                    Dim column As DataColumnSectionBase = Me.Columns(colIndex)
                    Dim value = <cw:TableRowValue ColumnRef=<%= column.Id %> Value=<%= data.Value %>/>
                    row.Add(value)
                    colIndex += 1
                Next
                newRows.Add(row)
            Next

            If newRows.Count > 0 Then
                Me.ParseLegacyData(Of TableRowSection)(newRows, Nothing, parser)
            End If

            ' Remove the legacy data row.
            Me.Element.<cw:LegacyDataRows>.Remove()

        End If

        ' This is a second, independent source. Rows from LegacyDataRows and from the embedded
        ' database may both be added in one parse.
        Dim base64Data As String = Me.GetBase64Db()
        If Not String.IsNullOrWhiteSpace(base64Data) Then
            ' We actually have data in the form of a base64-encoded sqlite database.
            ' The data is encoded in an XElement with name "Data", 
            ' GZip_Unix-compressed, with a compression time added as Unix time and put at offset 4 in the compressed data.

            Dim newRows As List(Of XElement) = New List(Of XElement)()

            ' A random file name gives each parse its own .db file, which the Finally block
            ' deletes.
            Dim tempFolder = Path.GetTempPath()
            Dim rFileName = Path.GetRandomFileName()
            Dim tempPath = tempFolder & Path.DirectorySeparatorChar & rFileName & ".db"

            ' Any failure while decoding or reading is traced and passed on, so the load fails
            ' before the caller clears the embedded database.
            Try

                Me.DecodeCacheFile(base64Data, tempPath)

                Dim datasource = String.Format("Data Source={0}", tempPath)
                Using connection As New System.Data.SQLite.SQLiteConnection(datasource)

                    connection.Open()

                    Dim table As DataTable = Me.ReadTable(connection)
                    If table IsNot Nothing Then

                        For Each data As System.Data.DataRow In table.Rows
                            Dim row = <cw:TableRow Id=<%= Guid.NewGuid.ToString %>/>

                            For Each column As DataColumnSectionBase In Me.Columns
                                ' SQLite values are looked up by column name, but the XML refers
                                ' to columns by Id.
                                Dim value = data(column.Name)

                                Dim rowValue = <cw:TableRowValue ColumnRef=<%= column.Id %> Value=<%= value %>/>
                                row.Add(rowValue)

                            Next
                            newRows.Add(row)
                        Next
                    End If

                End Using


            Catch ex As Exception
                Trace.WriteLine(ex.Message)
                Throw
            Finally
                ' A failed delete of the temporary file is ignored so that cleanup cannot replace
                ' the import result.
                Try
                    If File.Exists(tempPath) Then
                        File.Delete(tempPath)
                    End If
                Catch ex As Exception

                End Try
            End Try

            If newRows.Count > 0 Then
                Me.ParseLegacyData(Of TableRowSection)(newRows, Nothing, parser)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Gets the base64 data.
    ''' </summary>
    ''' <returns>The base64 data.</returns>
    Private Function GetBase64Db() As String

        Dim base64Data As String = String.Empty

        ' Find existing base64 data.
        If Me.RootSection.Profile Is Nothing Then
            ' Nothing and an empty string are treated alike by the caller's IsNullOrWhiteSpace
            ' check.
            Return Nothing
        End If

        ' Only the first cw:Data element under Lists is used.
        Dim dataElement = Me.RootSection.Profile.Lists.<cw:Data>.FirstOrDefault

        If dataElement IsNot Nothing Then
            base64Data = dataElement.Value
        End If

        Return base64Data

    End Function

    ''' <summary>
    ''' Decode a GZip_Unix-encoded database.
    ''' </summary>
    ''' <param name="base64">The base64-encoded data.</param>
    ''' <param name="targetPath">The destination path.</param>
    Private Sub DecodeCacheFile(base64 As String, targetPath As String)

        ' Ensure that the folder exists.
        Dim di As DirectoryInfo = New DirectoryInfo(System.IO.Path.GetDirectoryName(targetPath))
        If Not di.Exists Then
            di.Create()
        End If

        If Not String.IsNullOrEmpty(base64) Then

            Dim compressedData As Byte() = Convert.FromBase64String(base64)

            ' 31 and 139 are the two GZip magic bytes. Data without them is taken as an
            ' uncompressed database file.
            If compressedData(0) = 31 And compressedData(1) = 139 Then

                ' GZip_Unix.
                Dim unixTime As Integer = BitConverter.ToInt32(compressedData, 4)
                Dim compressionTime As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, 0)
                compressionTime = compressionTime.AddSeconds(unixTime)

                ' Verify that our file has a different time identifier than the one in our compressedData.
                Dim fileInfo As FileInfo = New FileInfo(targetPath)
                ' The database is only rewritten when the target file is missing or older than
                ' that compression time.
                If Not fileInfo.Exists Or fileInfo.LastWriteTimeUtc < compressionTime Then

                    ' FileMode.CreateNew throws if the file exists, so a stale file has to be
                    ' deleted first.
                    If fileInfo.Exists Then
                        fileInfo.Delete()
                    End If

                    ' Decompress.
                    Using decompressedStream As FileStream = New FileStream(targetPath, FileMode.CreateNew, FileAccess.Write)
                        Using compressedStream As MemoryStream = New MemoryStream(compressedData)
                            Using sourceStream As IO.Compression.GZipStream = New IO.Compression.GZipStream(compressedStream, IO.Compression.CompressionMode.Decompress)
                                Dim chunksize As Integer = 1024
                                Dim buffer As Byte() = New Byte(chunksize) {}
                                Dim count As Integer

                                Do
                                    count = sourceStream.Read(buffer, 0, chunksize)
                                    decompressedStream.Write(buffer, 0, count)
                                Loop While count > 0
                                Return
                            End Using
                        End Using
                    End Using
                End If
            ElseIf Not File.Exists(targetPath) Then
                ' Raw data is copied unchanged, and only when no file exists at the target yet.
                Using decompressedStream As FileStream = New FileStream(targetPath, FileMode.CreateNew, FileAccess.Write)
                    decompressedStream.Write(compressedData, 0, compressedData.Length)
                End Using
            End If
        End If

    End Sub

    ''' <summary>
    ''' Synchronizes the table.
    ''' </summary>
    ''' <param name="cancellationToken">The cancellation token.</param>
    ''' <param name="serviceContainer">The service container.</param>
    Public Overrides Sub SynchronizeTable(cancellationToken As System.Threading.CancellationToken, serviceContainer As IServiceContainer)

        ' Cancellation is checked only here. Once started, the synchronization runs to the end.
        If cancellationToken.IsCancellationRequested Then
            ' Skip the operation.
            Return
        End If

        Using connection = Me.RootSection.Lists.OpenConnection

            Using transaction As IDbTransaction = connection.BeginTransaction

                ' Drop any existing data rows.
                Using command As IDbCommand = connection.CreateCommand
                    ' The table is named after the section Id, with embedded double quotes
                    ' doubled. For example, a"b becomes "a""b". Dropping and recreating the table
                    ' makes it hold exactly the current Rows.
                    command.CommandText = "drop table if exists """ & Replace(Me.Id, """", """""") & """"
                    command.ExecuteNonQuery()
                End Using

                ' Ensure that the table exists.
                Me.VerifyTableExists(connection)

                ' Insert the data.
                Using insert = Me.CreateInsertCommand(connection)

                    For Each row As TableRowSection In Me.Rows
                        Dim paramIndex As Integer = 0
                        ' Insert parameters are assigned by index in Columns order.
                        For Each column As DataColumnSectionBase In Me.Columns
                            Dim value = row(column.Id)
                            CType(insert.Parameters(paramIndex), System.Data.IDbDataParameter).Value = value
                            paramIndex += 1
                        Next
                        insert.ExecuteNonQuery()
                    Next

                End Using

                ' Nothing is committed unless every row was inserted.
                transaction.Commit()
            End Using

            connection.Close()
        End Using

        ' Synchronization data is updated only after a completed, committed run.
        Me.UpdateSynchronizationData(serviceContainer)

    End Sub

    Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function GetSynchronizationData(serviceContainer As IServiceContainer) As String

        Dim data As String = String.Empty

        Try
            ' The synchronization data is the profile file's timestamp. On any error an empty
            ' string is returned.
            data = Me.GetFileTimeStamp(Me.RootSection.Profile.FileName)
        Catch ex As Exception
            Trace.WriteLine($"Exception when getting synchronization data for table '{Me.Id}'")
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)
        End Try

        Return data

    End Function

    Friend Overrides Sub DeserializeData(connection As IDbConnection)

        MyBase.DeserializeData(connection)

        ' Only the first LegacyDataRows element is imported.
        Dim dataElement As XElement = Me.Element.<cw:LegacyDataRows>.FirstOrDefault
        If dataElement Is Nothing Then
            ' Done.
            Return
        End If

        ' Ensure that the table exists.
        Using existsCommand = Me.CreateTableExistsCommand(connection, String.Empty)
            ' A count above zero means the table exists. Its rows are deleted rather than the
            ' table being recreated.
            If CInt(existsCommand.ExecuteScalar) > 0 Then
                ' The table exists, drop the data.
                Using deleteCommand = Me.CreateDeleteCommand(connection, False)
                    deleteCommand.ExecuteNonQuery()
                End Using
            Else
                ' Create the table.
                Using createCommand = Me.CreateCreateTableCommand(connection)
                    createCommand.ExecuteNonQuery()
                End Using
            End If
        End Using

        ' Add the new rows.
        Using insertCommand = Me.CreateInsertCommand(connection)

            For Each rowElement As XElement In dataElement.<cw:LegacyDataRow>

                ' Find parameters.
                Dim paramEnumerator As IEnumerator = insertCommand.Parameters.GetEnumerator

                ' Data values beyond the number of insert parameters are dropped.
                For Each dataElement2 As XElement In rowElement.<cw:Data>
                    If Not paramEnumerator.MoveNext Then
                        Exit For
                    End If
                    CType(paramEnumerator.Current, IDataParameter).Value = dataElement2.Value
                Next
                While paramEnumerator.MoveNext
                    CType(paramEnumerator.Current, IDataParameter).Value = DBNull.Value
                End While
                insertCommand.ExecuteNonQuery()

            Next

        End Using


        ' Remove the cw:LegacyDataRows.
        dataElement.Remove()

    End Sub

    Friend Overrides Function GetElementToSerialize() As XElement

        Dim e = MyBase.GetElementToSerialize()

        ' Add the rows.
        Dim dataElement = <cw:LegacyDataRows/>
        ' Rows are always written in the legacy LegacyDataRow form, which ParseLegacyData and
        ' DeserializeData read back.
        e.Add(dataElement)

        Using connection = Me.RootSection.Lists.OpenConnection

            Using command = CreateSelectCommand(connection)

                Using reader = command.ExecuteReader

                    While reader.Read
                        Dim rowElement = <cw:LegacyDataRow/>
                        dataElement.Add(rowElement)
                        ' Field 0 of the select is skipped. Fields 1 onward are written in reader
                        ' order.
                        For i As Integer = 1 To reader.FieldCount - 1
                            ' NULL is written as an empty cw:Data, which reads back as an empty
                            ' string.
                            If reader.IsDBNull(i) Then
                                rowElement.Add(<cw:Data/>)
                            Else
                                rowElement.Add(<cw:Data><%= reader.GetValue(i).ToString %></cw:Data>)
                            End If
                        Next
                    End While

                End Using
            End Using
        End Using

        Return e

    End Function

#End Region

End Class
End Namespace
