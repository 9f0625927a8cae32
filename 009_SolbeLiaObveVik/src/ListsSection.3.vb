' Wraps a profile's Lists XML element, builds its five groups of list sections (regular, file,
' database, material, web) in CreateChildren, and manages the SQLite cache database those lists
' use. OpenConnection hands out a fresh connection to the file named by the root profile, and
' CreateSynchronizationTable, VerifyTablesExist and Synchronize each open their own. Synchronize
' walks the groups one after another and calls SynchronizeTable on each qualifying list, with
' optional start and end callbacks around each call. It gathers some per-list failures and reports
' them together at the end. The group fields are assigned only in CreateChildren, so Synchronize,
' AllLists and VerifyTablesExist depend on it having run.
Imports SolbeLia.Library.Diagnostics
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.IO
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class ListsSection : Inherits BuiltinProfileSection

        ''' <summary>
        ''' The CachePath property reads and writes this attribute directly, so it must exist before
        ''' either accessor runs.
        ''' </summary>
        Friend Sub New(e As XElement)
            MyBase.New(e)
            ' An existing attribute is kept as it is, even when it is empty; only a missing one is
            ' added, with an empty value.
            If e.Attribute("CachePath") Is Nothing Then
                e.Add(New XAttribute("CachePath", ""))
            End If
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                ' Always true for this section.
                Return True
            End Get
        End Property

        Public Property CachePath As String
            Get
                ' Returns the stored text, which is the empty string when no cache path has been
                ' set.
                Return Element.Attribute("CachePath").Value
            End Get
            Set(value As String)
                Element.Attribute("CachePath").Value = value
            End Set
        End Property

        Public ReadOnly Property RegularLists As RegularListsSection
            Get
                Return _regularLists
            End Get
        End Property
        ''' <summary>
        ''' Assigned only in CreateChildren, and Nothing before that, as are the other four group
        ''' fields.
        ''' </summary>
        Private _regularLists As RegularListsSection

        Public ReadOnly Property DatabaseLists As DatabaseListsSection
            Get
                Return _databaseLists
            End Get
        End Property
        Private _databaseLists As DatabaseListsSection

        Public ReadOnly Property FileLists As FileListsSection
            Get
                Return _fileLists
            End Get
        End Property
        Private _fileLists As FileListsSection

        Public ReadOnly Property MaterialLists As MaterialListsSection
            Get
                Return _materialLists
            End Get
        End Property
        Private _materialLists As MaterialListsSection

        Public ReadOnly Property HttpLists As HttpListsSection
            Get
                Return _httpLists
            End Get
        End Property
        Private _httpLists As HttpListsSection

        Public Sub ClearBase64Data()
            ' This sets the value of the first Data child only, and does nothing if the element
            ' has no Data child.
            Element.<cw:Data>.Value = String.Empty
        End Sub

        Public Sub CreateSynchronizationTable()
            ' Using disposes the connection when the command finishes, so each call opens and
            ' closes its own connection to the database named by ConnectionString.
            Using dbConnection = OpenConnection()
                Using cmd = dbConnection.CreateCommand
                    ' IF NOT EXISTS makes this safe to run at the start of every synchronization.
                    cmd.CommandText = "CREATE TABLE IF NOT EXISTS Synchronization (TableId varchar PRIMARY KEY, TextData varchar, Comment varchar)"
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' The start callback runs just before a list's SynchronizeTable call, and the end callback
        ''' runs only if that call returns without throwing. Either callback may be Nothing.
        ''' </summary>
        Public Sub Synchronize(cancellationToken As Threading.CancellationToken,
                                  Optional startCallback As Action(Of ListSection) = Nothing,
                                  Optional endCallback As Action(Of ListSection) = Nothing,
                                  Optional syncModes As ListSynchronizationMode = ListSynchronizationMode.Automatic)

            ' A list qualifies only when every flag in its own SynchronizationMode is also in
            ' syncModes; a list whose mode has no flags always passes this part. Unless syncModes
            ' includes Manual, the list must also report NeedsSynchronization, so a Manual request
            ' re-syncs lists whether or not they are stale.
            Dim shouldBeSynchronized As Func(Of ListSection, ListSynchronizationMode, Boolean) =
                Function(ls As ListSection, mode As ListSynchronizationMode) (ls.SynchronizationMode And mode) = ls.SynchronizationMode AndAlso
                       If((mode And ListSynchronizationMode.Manual) <> ListSynchronizationMode.Manual, ls.NeedsSynchronization, True)
            ' Only two kinds of failure are gathered here: a FileNotFoundException from a file
            ' list, and any exception from a web list. Everything else ends the pass at once.
            Dim exceptions As New List(Of Exception)
            Try
                ' The connection is opened and disposed at once, so a missing or unusable database
                ' file fails here, as a DbException or IOException caught below, before any list
                ' is touched.
                OpenConnection().Dispose()
                ' The Synchronization table is created before any list's SynchronizeTable runs.
                CreateSynchronizationTable()
                ' Regular lists have no per-list handler, so an error from one of them ends the
                ' whole pass, and errors already gathered are discarded.
                For Each lr As RegularListSection In RegularLists.Children
                    If cancellationToken.IsCancellationRequested Then
                        ' Cancellation returns normally from any of these checks, and errors
                        ' collected so far are dropped without being reported.
                        Exit Sub
                    End If
                    ' For example, a list whose mode is A Or B is skipped when syncModes holds
                    ' only A, because (A Or B) And A gives A, which does not equal the list's own
                    ' mode.
                    If shouldBeSynchronized(lr, syncModes) Then
                        If startCallback IsNot Nothing Then
                            startCallback(lr)
                        End If
                        lr.SynchronizeTable(cancellationToken)
                        If endCallback IsNot Nothing Then
                            endCallback(lr)
                        End If
                    End If
                Next
                For Each dataFolder As DataFolderSection In FileLists.Children
                    If cancellationToken.IsCancellationRequested Then
                        Exit Sub
                    End If
                    For Each dataFile As DataFileSection In dataFolder.Children
                        If cancellationToken.IsCancellationRequested Then
                            Exit Sub
                        End If
                        If shouldBeSynchronized(dataFile, syncModes) Then
                            ' Only a FileNotFoundException is caught here. Since it derives from
                            ' IOException, it would otherwise reach the outer handler and end the
                            ' whole pass. Other file errors still do.
                            Try
                                If startCallback IsNot Nothing Then
                                    startCallback(dataFile)
                                End If
                                dataFile.SynchronizeTable(cancellationToken)
                                If endCallback IsNot Nothing Then
                                    endCallback(dataFile)
                                End If
                            Catch ex As FileNotFoundException
                                ' The end callback is not called for a list that failed, so a
                                ' caller sees a start callback with no matching end.
                                exceptions.Add(ex)
                            End Try
                        End If
                    Next
                Next
                For Each DatabaseConnection As DatabaseConnectionSection In DatabaseLists.Children
                    If cancellationToken.IsCancellationRequested Then
                        Exit Sub
                    End If
                    ' Query lists, like regular lists, have no per-list handler, so any error from
                    ' one of them stops the remaining lists.
                    For Each queryList As QueryListSection In DatabaseConnection.Children
                        If cancellationToken.IsCancellationRequested Then
                            Exit Sub
                        End If
                        If shouldBeSynchronized(queryList, syncModes) Then
                            If startCallback IsNot Nothing Then
                                startCallback(queryList)
                            End If
                            queryList.SynchronizeTable(cancellationToken)
                            If endCallback IsNot Nothing Then
                                endCallback(queryList)
                            End If
                        End If
                    Next
                Next
                For Each httpConnection As HttpConnectionSection In HttpLists.Children
                    If cancellationToken.IsCancellationRequested Then
                        Exit Sub
                    End If
                    For Each httpList As JsonHttpListSection In httpConnection.Children
                        If cancellationToken.IsCancellationRequested Then
                            Exit Sub
                        End If
                        If shouldBeSynchronized(httpList, syncModes) Then
                            ' This handler catches every exception type, including ones thrown by
                            ' the callbacks, so one failing web list does not stop the others.
                            Try
                                If startCallback IsNot Nothing Then
                                    startCallback(httpList)
                                End If
                                httpList.SynchronizeTable(cancellationToken)
                                If endCallback IsNot Nothing Then
                                    endCallback(httpList)
                                End If
                            Catch ex As Exception
                                exceptions.Add(ex)
                            End Try
                        End If
                    Next
                Next
                ' Material lists are walked as one flat sequence, so cancellation is checked once
                ' per list rather than once per group.
                For Each materialList In MaterialLists.AllLists
                    If cancellationToken.IsCancellationRequested Then
                        Exit Sub
                    End If
                    If shouldBeSynchronized(materialList, syncModes) Then
                        If startCallback IsNot Nothing Then
                            startCallback(materialList)
                        End If
                        materialList.SynchronizeTable(cancellationToken)
                        If endCallback IsNot Nothing Then
                            endCallback(materialList)
                        End If
                    End If
                Next
                ' Collected failures are raised together only after every list has been attempted,
                ' one message per line.
                If exceptions.Count > 0 Then
                    ' For example, two failures give the header line and then one line for each
                    ' exception message, three lines in all.
                    Dim sb As New Text.StringBuilder
                    sb.AppendLine("Failed to synchronize lists:")
                    For Each ex In exceptions
                        sb.AppendLine(ex.Message)
                    Next
                    Throw New Interfaces.Application.UserFriendlyException(sb.ToString)
                End If
            Catch ex As DbException
                ' A database error that arrives while cancellation is requested is swallowed, and
                ' the method returns normally.
                If cancellationToken.IsCancellationRequested Then
                    Exit Sub
                End If
                Throw New Interfaces.Application.UserFriendlyException("Failed to synchronize lists: " & ex.Message, ex)
            Catch ex As IOException
                ' The same applies to I/O errors, which include a FileNotFoundException thrown by
                ' a regular, database or material list.
                If cancellationToken.IsCancellationRequested Then
                    Exit Sub
                End If
                Throw New Interfaces.Application.UserFriendlyException("Failed to synchronize lists: " & ex.Message, ex)
            End Try
        End Sub

        ''' <summary>
        ''' The file, database and web sections are built over this same Lists element rather than a
        ''' child element. The base call runs last, after these fields are assigned.
        ''' </summary>
        Public Overrides Sub CreateChildren()
            ' Regular and material lists are built from their own child elements,
            ' ProfileDataSource and MaterialDataSource. The other three groups are built over this
            ' element and are passed Nothing as the second AddChild argument.
            _regularLists = AddChild(Of RegularListsSection)(Element.<cw:ProfileDataSource>)
            _fileLists = New FileListsSection(Element)
            AddChild(_fileLists, Nothing)
            _databaseLists = New DatabaseListsSection(Element)
            AddChild(_databaseLists, Nothing)
            _materialLists = AddChild(Of MaterialListsSection)(Element.<cw:MaterialDataSource>)
            _httpLists = New HttpListsSection(Element)
            AddChild(_httpLists, Nothing)
            MyBase.CreateChildren()
        End Sub

        ''' <summary>
        ''' A new list is built on each read, in the order regular, database, file, material, web.
        ''' This differs from the order Synchronize uses.
        ''' </summary>
        Public ReadOnly Property AllLists As IEnumerable(Of ListSection)
            Get
                ' Each child is cast with DirectCast, so a child that is not a list section throws
                ' InvalidCastException rather than being skipped.
                Dim result As New List(Of ListSection)
                For Each rl In _regularLists.Children
                    result.Add(DirectCast(rl, ListSection))
                Next
                For Each dbl In _databaseLists.Children
                    For Each ql In dbl.Children
                        result.Add(DirectCast(ql, ListSection))
                    Next
                Next
                For Each fp In _fileLists.Children
                    For Each fl In fp.Children
                        result.Add(DirectCast(fl, ListSection))
                    Next
                Next
                ' Material lists come from that section's own AllLists, already flattened, so no
                ' inner loop is needed.
                For Each msl In _materialLists.AllLists
                    result.Add(msl)
                Next
                For Each hplc In _httpLists.Children
                    For Each httpl In hplc.Children
                        ' Web lists are cast to HttpListSection, while Synchronize iterates them
                        ' as JsonHttpListSection.
                        result.Add(DirectCast(httpl, HttpListSection))
                    Next
                Next
                Return result
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' A new element starts with an empty CachePath and one empty Data child. These are the
            ' attribute the CachePath property reads and the child ClearBase64Data clears.
            Return <cw:Lists CachePath=""><cw:Data/></cw:Lists>
        End Function

        Public ReadOnly Property ConnectionString As String
            Get
                ' The file name is read from the root profile on every call, so a changed
                ' DatabaseFileName takes effect on the next OpenConnection.
                Return $"Data Source={RootSection.Profile.DatabaseFileName}"
            End Get
        End Property

        ''' <summary>
        ''' Each call returns a new open connection, and the caller is responsible for disposing it.
        ''' </summary>
        Public Function OpenConnection() As IDbConnection
            ' The connection is returned as IDbConnection, so callers use only the general ADO.NET
            ' interface and never the SQLite-specific type.
            Dim conn = New SQLiteConnection(ConnectionString)
            conn.Open()
            Return conn
        End Function

        ''' <summary>
        ''' Nothing is checked unless the profile has a data cache source.
        ''' </summary>
        Public Sub VerifyTablesExist()
            ' Without a data cache source, the method returns without opening a connection.
            If RootSection.Profile.DataCacheSource IsNot Nothing Then
                ' verify regular lists exist, list tables exist
                Using conn As IDbConnection = RootSection.Lists.OpenConnection
                    ' The two TimeMeasure scopes separately time opening the transaction and the
                    ' verification loop.
                    Using tmTransaction As New TimeMeasure("Opening transaction"),
                    transaction As IDbTransaction = conn.BeginTransaction
                        Using tm As New TimeMeasure("Verifying lists")
                            ' Lists are checked in AllLists order: regular, database, file,
                            ' material, then web.
                            For Each list In AllLists
                                list.VerifyTableExists(conn)
                            Next
                        End Using
                        transaction.Commit()
                    End Using
                    ' The connection is closed explicitly, after the transaction scope has ended
                    ' and before the Using block disposes it.
                    conn.Close()
                End Using
            End If
        End Sub

    End Class

End Namespace
