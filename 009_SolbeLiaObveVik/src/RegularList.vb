' Keeps a list as table rows stored in profile XML and moves that data between the XML and a
' database table. RegularListSection migrates old data into TableRowSection children from two
' sources: inline LegacyDataRows elements and a base64-encoded SQLite database that is decoded to
' a temporary file and read. SynchronizeTable rewrites the list's database table from the current
' rows. GetElementToSerialize writes the table back out as LegacyDataRows. DeserializeData loads
' those rows into the database and then removes them from the XML. RegularListsSection holds the
' lists and turns each legacy List element into a RegularListSection.
Imports System.Xml.Linq
Imports System.Data
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' A table list
''' </summary>
Public Class RegularListSection
    Inherits ListSection

    ''' <summary>
    ''' Create a new regular list section from serialized data
    ''' </summary>
    ''' <param name="parent">The parent</param>
    ''' <param name="serializedSection"></param>
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Create a new user list section
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' The table rows
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property Rows As IEnumerable(Of TableRowSection)
        Get
            ' The query result is copied into a new list, so later changes to Children do not
            ' affect a returned sequence; children of other types are skipped.
            Dim r As IEnumerable(Of TableRowSection)
            Dim l = New List(Of TableRowSection)
            r = From c In Children
                Where TypeOf c Is TableRowSection
                Select CType(c, TableRowSection)

            l.AddRange(r)
            Return l
        End Get
    End Property

    ''' <summary>
    ''' Built-in sections are populated from object model and created on first profile load. They cannot be flagged as custom.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            ' Always false, so regular lists are never treated as built-in sections.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Whether the list has legacy data rows, meaning whether the serialized data must be migrated to individual <see cref="TableRowSection"></see> elements.
    ''' </summary>
    Friend ReadOnly Property HasLegacyDataRows As Boolean
        Get
            ' True as soon as one LegacyDataRows child exists directly under the element, even if
            ' it holds no rows.
            Return Element.<cw:LegacyDataRows>.Count > 0
        End Get
    End Property

#Region "Create and children"
    Protected Overrides Function CreateElement() As XElement
        Dim el As XElement
        ' Each new list gets a fresh GUID as Id, with manual and on-start synchronization enabled
        ' and on-demand synchronization disabled.
        el = <cw:List Id=<%= Guid.NewGuid.ToString %>>
                 <cw:Synchronizations>
                     <cw:ManualSynchronization IsEnabled="True"/>
                     <cw:OnStartSynchronization IsEnabled="True"/>
                     <cw:OnDemandSynchronization IsEnabled="False"/>
                 </cw:Synchronizations>
             </cw:List>

        Return el
    End Function

    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()
    End Sub

#End Region

#Region "Legacy Data Rows"

    ''' <summary>
    ''' Runs VerifyTableExists before selecting, fills a DataSet through the adapter and returns its
    ''' first table; the command builder is disposed right after the fill.
    ''' </summary>
    Private Function ReadTable(connection As IDbConnection) As DataTable

        Dim ds As DataSet = New DataSet
        VerifyTableExists(connection)
        Using cmd As IDbCommand = CreateSelectCommand(connection)

            Dim da = CreateTableAdapter(cmd)
            Using CreateCommandBuilder(da)
                da.Fill(ds)
            End Using

        End Using

        Return ds.Tables(0)

    End Function

    Private Function TableExists() As Boolean
        ' Value on an axis query gives the text of the first matching Data element, so the result
        ' is true only when that text is not blank.
        Dim d = Me.RootSection.Lists.Element.<cw:Data>
        Return d IsNot Nothing AndAlso (Not String.IsNullOrWhiteSpace(d.Value))
    End Function

    ''' <summary>
    ''' Convert legacy data to separate complex objects, such as rows, fields...
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()

        ' Base migration runs first; rows are built from up to two legacy sources below.
        MyBase.ParseLegacyData()

        ' Factory used by the generic ParseLegacyData to build a row section from each generated
        ' TableRow element.
        Dim parseRows = Function(e As XElement) New TableRowSection(e)

        'Important!  we should migrate the data only once. It should be done now

        If HasLegacyDataRows Then

            Dim rows As New List(Of XElement)
            Dim allColumns = Me.Columns
            ' The descendant axis finds LegacyDataRow elements at any depth. Each Data child is
            ' mapped to a column by position, so the third Data value gets the Id of Columns(2).
            For Each r In Element...<cw:LegacyDataRow>
                Dim rEl As XElement = <cw:TableRow Id=<%= Guid.NewGuid.ToString %>/>

                Dim counter = 0
                For Each el In r.<cw:Data>
                    Dim column = Me.Columns(counter)
                    Dim cel As XElement = <cw:TableRowValue ColumnRef=<%= column.Id %> Value=<%= el.Value %>/>
                    rEl.Add(cel)


                    counter += 1

                Next

                rows.Add(rEl)

            Next
            ' The generic parser is called only when at least one row was built.
            If rows.Count > 0 Then
                Me.ParseLegacyData(Of TableRowSection)(rows, Nothing, parseRows)
            End If
            ' Removing LegacyDataRows makes HasLegacyDataRows false afterwards, so this migration
            ' does not run again on the same element.
            Me.Element.<cw:LegacyDataRows>.Remove()

        End If

        ' Second source: a base64 database taken from the profile's Lists Data element.
        Dim data = GetBase64Db()
        If Not String.IsNullOrWhiteSpace(data) Then
            Dim rows As New List(Of XElement)
            Dim cacheDirectory = System.IO.Path.GetTempPath
            Dim t = IO.Path.GetRandomFileName
            ' Builds a unique path in the temp directory, made of the temp path, a separator, a
            ' random name and ".db".
            Dim targetPath = cacheDirectory & IO.Path.DirectorySeparatorChar & t & ".db"

            Try


                DecodeCacheFile(data, targetPath)

                Dim constring = String.Format("Data Source={0}", targetPath)

                Using cnn = New Data.SQLite.SQLiteConnection(constring)
                    cnn.Open()
                    ' Inside this SQLite connection, each database row becomes a TableRow element.
                    ' Values are read by column Name and stored with the column Id as ColumnRef.
                    Dim table = Me.ReadTable(cnn)
                    If table IsNot Nothing Then
                        For Each row In table.Rows

                            Dim dRow = CType(row, DataRow)
                            Dim rEl As XElement = <cw:TableRow Id=<%= Guid.NewGuid.ToString %>/>

                            For Each column In Me.Columns
                                Dim value = dRow(column.Name)
                                Dim cel As XElement = <cw:TableRowValue ColumnRef=<%= column.Id %> Value=<%= value %>/>
                                rEl.Add(cel)
                            Next
                            rows.Add(rEl)
                        Next
                    End If


                End Using
            Catch ex As Exception
                ' On any failure the partly built rows are discarded, so nothing from this source
                ' is migrated.
                Trace.WriteLine(ex.Message)
                rows.Clear()

            Finally
                ' The temporary file is deleted whether or not reading succeeded, and errors while
                ' deleting are ignored.
                Try
                    If IO.File.Exists(targetPath) Then
                        System.IO.File.Delete(targetPath)

                    End If
                Catch ey As Exception
                End Try


            End Try


            If rows.Count > 0 Then
                Me.ParseLegacyData(Of TableRowSection)(rows, Nothing, parseRows)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The profile data is only in the profile section for 6.0.X and below
    ''' </summary>
    ''' <returns></returns>
    Private Function GetBase64Db() As String

        ' Returns Nothing when there is no Profile, an empty string when there is no Data element,
        ' and otherwise its text. The caller treats both empty cases as no data.
        Dim r = String.Empty
        If Me.RootSection.Profile Is Nothing Then
            Return Nothing
        End If


        Dim data = Me.RootSection.Profile.Lists.<cw:Data>.FirstOrDefault
        If data IsNot Nothing Then

            r = data.Value

        End If

        Return r


    End Function

    Private Sub DecodeCacheFile(base64 As String, targetPath As String)



        ' Creates the target directory if it does not exist yet.
        Dim d = New System.IO.DirectoryInfo(IO.Path.GetDirectoryName(targetPath))
        If Not d.Exists Then
            d.Create()
        End If

        If Not String.IsNullOrEmpty(base64) Then
            Dim bytes = Convert.FromBase64String(base64)

            ' When the first two bytes equal 31 and 139, the payload is decompressed with
            ' GZipStream; otherwise the bytes are written as they are.
            If bytes(0) = 31 And bytes(1) = 139 Then

#Region "Version 4.7 legacy"
                ' The Int32 at byte offset 4 is read as seconds after a fixed UTC base time; a
                ' value of 3600 gives one hour after that base. An existing file is rewritten only
                ' if it is older than that time.
                Dim seconds = BitConverter.ToInt32(bytes, 4)
                Dim time = New DateTime(1970, 1, 1, 0, 0, 0, 0)
                time = time.AddSeconds(seconds)

                Dim fileInfo As System.IO.FileInfo = New System.IO.FileInfo(targetPath)


                If Not fileInfo.Exists Or fileInfo.LastWriteTimeUtc < time Then
                    If fileInfo.Exists Then
                        fileInfo.Delete()
                    End If
                    ' FileMode.CreateNew fails if the file exists, which is why any existing file
                    ' is deleted first.
                    Using dest As IO.FileStream = New IO.FileStream(targetPath, IO.FileMode.CreateNew, IO.FileAccess.Write)
                        Using ms As New IO.MemoryStream(bytes)
                            Using gzip = New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Decompress)
                                Dim buffer = 1024
                                Dim dataBuffer(buffer) As Byte
                                While (True)

                                    Dim read = gzip.Read(dataBuffer, 0, buffer)
                                    dest.Write(dataBuffer, 0, read)
                                    If read <= 0 Then
                                        Exit While
                                    End If
                                End While
                            End Using
                        End Using
                    End Using

                End If
#End Region
            Else
                ' In the raw branch an existing file is left untouched and nothing is written.
                If IO.File.Exists(targetPath) Then
                    Exit Sub

                End If
                Using dest As IO.FileStream = New IO.FileStream(targetPath, IO.FileMode.CreateNew, IO.FileAccess.Write)
                    dest.Write(bytes, 0, bytes.Length)

                End Using
            End If
        End If


    End Sub

#End Region

#Region "Synchronization"

    ''' <summary>
    ''' Cancellation is checked only once, before any work starts. The table named by Id is dropped
    ''' and rebuilt through VerifyTableExists, then every row is inserted inside a single
    ''' transaction.
    ''' </summary>
    Public Overrides Sub SynchronizeTable(cancellationToken As Threading.CancellationToken, serviceContainer As Interfaces.Application.IServiceContainer)
        If cancellationToken.IsCancellationRequested Then
            Return
        End If
        Using cn = Me.RootSection.Lists.OpenConnection
            Using tr = cn.BeginTransaction
                Using cmd = cn.CreateCommand

                    ' Double quotes inside the Id are doubled, so an Id of a"b becomes the quoted
                    ' name "a""b".
                    cmd.CommandText = "drop table if exists """ & Replace(Me.Id, """", """""") & """"
                    cmd.ExecuteNonQuery()

                End Using

                VerifyTableExists(cn)

                Using cmd = CreateInsertCommand(cn)
                    For Each r In Me.Rows
                        Dim counter = 0

                        For Each c In Me.Columns
                            ' Parameters are filled by position in Columns order, so the insert
                            ' command's parameters must follow the same order.
                            Dim value = r(c.Id)

                            Dim param = CType(cmd.Parameters(counter), IDbDataParameter)
                            param.Value = value

                            counter += 1
                        Next

                        cmd.ExecuteNonQuery()

                    Next


                End Using

                ' The commit happens only after every row was inserted without error.
                tr.Commit()
            End Using
            cn.Close()
        End Using


        ' Synchronization data is updated only after the commit and after the connection is
        ' closed.
        Me.UpdateSynchronizationData(serviceContainer)


    End Sub

    Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Get the current dependency file timestamp.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function GetSynchronizationData(serviceContainer As Interfaces.Application.IServiceContainer) As String
        Dim result = String.Empty
        Try


            ' The result is the timestamp of the profile file. Any exception is traced and an
            ' empty string is returned.
            result = GetFileTimeStamp(RootSection.Profile.FileName)


        Catch ex As Exception
            Trace.WriteLine(String.Format("Exception when getting synchronization data for table '{0}'", Me.Id))
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)

        End Try

        Return result
    End Function


#End Region

#Region "Serialization"

    ''' <summary>
    ''' Moves LegacyDataRows into the database. The existing table is emptied, or created if
    ''' missing, and then each row is inserted.
    ''' </summary>
    Friend Overrides Sub DeserializeData(connection As IDbConnection)

        MyBase.DeserializeData(connection)
        Dim d = Element.<cw:LegacyDataRows>.FirstOrDefault
        If d Is Nothing Then
            Return
        End If
        Using ce = Me.CreateTableExistsCommand(connection, "")
            ' A scalar result above zero is taken to mean the table already exists.
            If CType(ce.ExecuteScalar, Integer) > 0 Then
                'Delete command
                Using cmd = CreateDeleteCommand(connection, False)
                    cmd.ExecuteNonQuery()

                End Using
            Else
                'Create command
                Using cmd = CreateCreateTableCommand(connection)
                    cmd.ExecuteNonQuery()
                End Using


            End If
        End Using


        'Insert command
        Using cmd = CreateInsertCommand(connection)
            ' Data elements fill the insert parameters in order, and extra Data elements are
            ' ignored. With two Data values and four parameters, the last two parameters get
            ' DBNull.
            For Each rowEl In d.<cw:LegacyDataRow>
                Dim enumerator = cmd.Parameters.GetEnumerator
                For Each el In rowEl.<cw:Data>

                    If Not enumerator.MoveNext Then
                        Exit For
                    End If

                    Dim p = CType(enumerator.Current, IDataParameter)
                    p.Value = el.Value
                Next
                While enumerator.MoveNext
                    CType(enumerator.Current, IDataParameter).Value = DBNull.Value
                End While

                cmd.ExecuteNonQuery()
            Next
        End Using
        ' The element is removed so the rows are not kept in the XML after loading.
        d.Remove()
    End Sub

    ''' <summary>
    ''' Adds a LegacyDataRows element holding one LegacyDataRow per database row. Each row gets one
    ''' Data element per field starting at index 1, so field 0 is not written; a null field becomes
    ''' an empty Data element.
    ''' </summary>
    Friend Overrides Function GetElementToSerialize() As XElement

        Dim el As XElement
        Dim r As XElement
        el = MyBase.GetElementToSerialize

        r = <cw:LegacyDataRows/>
        el.Add(r)
        Using cn = Me.RootSection.Lists.OpenConnection
            Using cmd = Me.CreateSelectCommand(cn)
                Using rd = cmd.ExecuteReader
                    While rd.Read
                        Dim row As XElement = <cw:LegacyDataRow/>
                        r.Add(row)
                        For i = 1 To rd.FieldCount - 1

                            If rd.IsDBNull(i) Then
                                row.Add(<cw:Data/>)
                            Else
                                row.Add(<cw:Data><%= rd.GetValue(i).ToString %></cw:Data>)

                            End If

                        Next
                    End While
                End Using
            End Using
        End Using

        Return el

    End Function

#End Region

End Class

''' <summary>
''' Container section that holds the regular lists.
''' </summary>
Public Class RegularListsSection
    Inherits ListTypeSection

    '' <summary>
    '' Create a new user lists section from serialized data
    '' </summary>
    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub


    '' <summary>
    '' Create a new user list section
    '' </summary>
    Friend Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Represent legacy data in a newer format
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()
        ' The element is detached from its parent, if it has one, before its List children are
        ' parsed.
        If Element.Parent IsNot Nothing Then
            Element.Remove()
        End If

        ' Each cw:List child becomes a RegularListSection, parsed under the label "Regular lists".
        ParseLegacyData(Of RegularListSection)(Element.<cw:List>, "Regular lists", Nothing)

        ' The stored base64 data is cleared after the lists are parsed, followed by the base
        ' parsing.
        Me.RootSection.Lists.ClearBase64Data()

        MyBase.ParseLegacyData()
    End Sub

    ' <summary>
    ' Create an element to be serialized
    ' </summary>
    ' <returns></returns>        
    Protected Overrides Function CreateElement() As XElement
        ' A new container is an empty ProfileDataSource element.
        Dim el = <cw:ProfileDataSource/>

        Return el

    End Function

End Class

End Namespace
