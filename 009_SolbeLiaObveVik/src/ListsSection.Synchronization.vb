' Represents a profile's lists section: it wraps a Lists XML element, owns five groups of list
' sections (regular, file, database, HTTP and material) and manages the SQLite database named by
' the root profile. The group properties and AllLists return fields that are assigned only in
' CreateChildren, so that must run before they are read. Synchronize first checks that the
' database opens and ensures a Synchronization table exists, then walks the groups in a fixed
' order, filtering each list by mode and calling its SynchronizeTable between optional callbacks.
' VerifyTablesExist checks every list's table inside one transaction.
Imports System.Data.Common
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Partial Public Class ListsSection
        Inherits BuiltinProfileSection

        ''' <summary>
        ''' The empty CachePath attribute is added here because the CachePath property reads and
        ''' writes the attribute directly and would fail on an element without it.
        ''' </summary>
        Friend Sub New(e As XElement)
            MyBase.New(e)
            If (e.Attribute("CachePath") Is Nothing) Then
                e.Add(New XAttribute("CachePath", ""))
            End If
        End Sub

        Friend Sub New()
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Relies on the CachePath attribute existing, which the element constructor and
        ''' CreateElement both guarantee.
        ''' </summary>
        Public Property CachePath As String
            Get
                Return Element.Attribute("CachePath").Value
            End Get
            Set(ByVal value As String)
                Element.Attribute("CachePath").Value = value
            End Set
        End Property

        Public ReadOnly Property RegularLists As SolbeLia.ObveVik.RegularListsSection
            Get
                Return _regularLists
            End Get
        End Property

        Public ReadOnly Property DatabaseLists As SolbeLia.ObveVik.DatabaseListsSection
            Get
                Return _databaseLists
            End Get
        End Property

        Public ReadOnly Property FileLists As SolbeLia.ObveVik.FileListsSection
            Get
                Return _fileLists
            End Get
        End Property

        Public ReadOnly Property MaterialLists As SolbeLia.ObveVik.MaterialListsSection
            Get
                Return _materialLists
            End Get
        End Property

        Public ReadOnly Property HttpLists As SolbeLia.ObveVik.HttpListsSection
            Get
                Return _httpLists
            End Get
        End Property

        ''' <summary>
        ''' The VB axis Value setter on a sequence of elements sets only the first Data child, so
        ''' this empties the first Data element's content and leaves the element in place.
        ''' </summary>
        Public Sub ClearBase64Data()
            Element.Elements(XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("Data")).Value = String.Empty
        End Sub
        ''' <summary>
        ''' Opens its own connection; IF NOT EXISTS makes repeated calls harmless, and TableId as
        ''' primary key allows one row per table.
        ''' </summary>
        Public Sub CreateSynchronizationTable()
            Using connection As IDbConnection = Me.OpenConnection
                Using command As IDbCommand = connection.CreateCommand
                    command.CommandText =
                            "CREATE TABLE IF NOT EXISTS Synchronization " &
                            "(TableId varchar PRIMARY KEY, TextData varchar, Comment varchar)"
                    command.ExecuteNonQuery()
                End Using
            End Using
        End Sub
        ''' <summary>
        ''' The filter admits a list only when every flag of the list's own SynchronizationMode is
        ''' also set in the requested modes. Then either Manual is among the requested modes, which
        ''' forces synchronization, or the list's NeedsSynchronization decides. For example, with
        ''' Automatic requested, an Automatic list is synchronized only if it reports that it needs
        ''' it.
        ''' </summary>
        Public Sub Synchronize(
                ByVal cancellationToken As Threading.CancellationToken,
                ByVal serviceContainer As Interfaces.Application.IServiceContainer,
                Optional ByVal startCallback As Action(Of ListSection) = Nothing,
                Optional ByVal endCallback As Action(Of ListSection) = Nothing,
                Optional ByVal syncModes As ListSynchronizationMode = ListSynchronizationMode.Automatic)
            Dim filter As Func(Of ListSection, ListSynchronizationMode, Boolean) =
                   Function(ls As ListSection, mode As ListSynchronizationMode) As Boolean
                       Return (ls.SynchronizationMode And mode) = ls.SynchronizationMode AndAlso
                               ((mode And ListSynchronizationMode.Manual) = ListSynchronizationMode.Manual OrElse
                               ls.NeedsSynchronization(serviceContainer))
                   End Function
            ' Collects failures that are tolerated so the remaining lists still run:
            ' FileNotFoundException for file lists and any exception for HTTP lists. Failures from
            ' regular, database and material lists are not caught here and end the whole run.
            Dim errors As New List(Of Exception)
            Try
                ' Opening and disposing a connection up front makes an unreachable database fail
                ' as a DbException or IOException before any callback runs.
                OpenConnection().Dispose()
                CreateSynchronizationTable()
                For Each lstSection As RegularListSection In Me.RegularLists.Children
                    ' On cancellation the method returns silently, and any errors collected so far
                    ' are dropped rather than reported.
                    If cancellationToken.IsCancellationRequested Then
                        Return
                    End If
                    If filter(lstSection, syncModes) Then
                        If startCallback IsNot Nothing Then startCallback(lstSection)
                        lstSection.SynchronizeTable(cancellationToken, serviceContainer)
                        If endCallback IsNot Nothing Then endCallback(lstSection)
                    End If
                Next
                ' File lists are nested: each folder section holds its data file sections.
                For Each folder As DataFolderSection In Me.FileLists.Children
                    If cancellationToken.IsCancellationRequested Then
                        Return
                    End If
                    For Each lstSection As DataFileSection In folder.Children
                        If cancellationToken.IsCancellationRequested Then
                            Return
                        End If
                        If filter(lstSection, syncModes) Then
                            ' Only a missing file is tolerated. In that case endCallback is
                            ' skipped for the list, and any other exception escapes the loop.
                            Try
                                If startCallback IsNot Nothing Then startCallback(lstSection)
                                lstSection.SynchronizeTable(cancellationToken, serviceContainer)
                                If endCallback IsNot Nothing Then endCallback(lstSection)
                            Catch ex As IO.FileNotFoundException
                                errors.Add(ex)
                            End Try
                        End If
                    Next
                Next
                For Each connection As DatabaseConnectionSection In Me.DatabaseLists.Children
                    If cancellationToken.IsCancellationRequested Then
                        Return
                    End If
                    For Each lstSection As QueryListSection In connection.Children
                        If cancellationToken.IsCancellationRequested Then
                            Return
                        End If
                        If filter(lstSection, syncModes) Then
                            If startCallback IsNot Nothing Then startCallback(lstSection)
                            lstSection.SynchronizeTable(cancellationToken, serviceContainer)
                            If endCallback IsNot Nothing Then endCallback(lstSection)
                        End If
                    Next
                Next
                For Each connection As HttpConnectionSection In Me.HttpLists.Children
                    If cancellationToken.IsCancellationRequested Then
                        Return
                    End If
                    For Each lstSection As JsonHttpListSection In connection.Children
                        If cancellationToken.IsCancellationRequested Then
                            Return
                        End If
                        If filter(lstSection, syncModes) Then
                            ' Catches every exception, including ones thrown by the callbacks, so
                            ' one failing HTTP list does not stop the others.
                            Try
                                If startCallback IsNot Nothing Then startCallback(lstSection)
                                lstSection.SynchronizeTable(cancellationToken, serviceContainer)
                                If endCallback IsNot Nothing Then endCallback(lstSection)
                            Catch ex As Exception
                                errors.Add(ex)
                            End Try
                        End If
                    Next
                Next
                ' Material lists come from the group's AllLists rather than its direct children,
                ' so nesting is resolved by that group.
                For Each lstSection As MaterialListSection In Me.MaterialLists.AllLists
                    If cancellationToken.IsCancellationRequested Then
                        Return
                    End If
                    If filter(lstSection, syncModes) Then
                        If startCallback IsNot Nothing Then startCallback(lstSection)
                        lstSection.SynchronizeTable(cancellationToken, serviceContainer)
                        If endCallback IsNot Nothing Then endCallback(lstSection)
                    End If
                Next
                ' Reports all tolerated failures together, as a header line followed by one
                ' message line per failure.
                If errors.Count > 0 Then
                    Dim builder As New Text.StringBuilder
                    builder.AppendLine("Failed to synchronize lists:")
                    For Each er As Exception In errors
                        builder.AppendLine(er.Message)
                    Next
                    Throw New Interfaces.Application.UserFriendlyException(builder.ToString)
                End If
            Catch ex As DbException
                If cancellationToken.IsCancellationRequested Then
                    Return
                Else
                    Throw New Interfaces.Application.UserFriendlyException("Failed to synchronize lists: " & ex.Message, ex)
                End If
            Catch ex As IO.IOException
                If cancellationToken.IsCancellationRequested Then
                    Return
                Else
                    Throw New Interfaces.Application.UserFriendlyException("Failed to synchronize lists: " & ex.Message, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Regular and material groups are built from their own child elements. The file, database
        ''' and HTTP groups wrap this Lists element itself. The base call runs last, after the
        ''' fields are assigned.
        ''' </summary>
        Public Overrides Sub CreateChildren()
            _regularLists = Me.AddChild(Of RegularListsSection)(
                Element.Elements(XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("ProfileDataSource")))
            _fileLists = New FileListsSection(Element)
            AddChild(_fileLists, Nothing)
            _databaseLists = New DatabaseListsSection(Element)
            AddChild(_databaseLists, Nothing)
            _materialLists = Me.AddChild(Of MaterialListsSection)(
                Element.Elements(XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("MaterialDataSource")))
            _httpLists = New HttpListsSection(Element)
            AddChild(_httpLists, Nothing)
            MyBase.CreateChildren()
        End Sub
        ''' <summary>
        ''' Builds a new list on each read, flattening group, then connection or folder, then list.
        ''' The order is regular, database, file, material, HTTP, which differs from the order
        ''' Synchronize uses. HTTP children are cast to HttpListSection.
        ''' </summary>
        Public ReadOnly Property AllLists As IEnumerable(Of ListSection)
            Get
                Dim lists As New List(Of ListSection)
                For Each lst As ProfileSection In _regularLists.Children
                    lists.Add(lst)
                Next
                For Each dbConnection As ProfileSection In _databaseLists.Children
                    For Each lst As ProfileSection In dbConnection.Children
                        lists.Add(lst)
                    Next
                Next
                For Each folder As ProfileSection In _fileLists.Children
                    For Each lst As ProfileSection In folder.Children
                        lists.Add(lst)
                    Next
                Next
                For Each lst As MaterialListSection In _materialLists.AllLists
                    lists.Add(lst)
                Next
                For Each httpConnection As ProfileSection In _httpLists.Children
                    For Each lst As ProfileSection In httpConnection.Children
                        lists.Add(CType(lst, HttpListSection))
                    Next
                Next
                Return lists
            End Get
        End Property
        ''' <summary>
        ''' The default element carries the empty CachePath attribute and an empty Data child, which
        ''' CachePath and ClearBase64Data expect.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Return <cw:Lists CachePath=""><cw:Data/></cw:Lists>
        End Function

        Public ReadOnly Property ConnectionString As String
            Get
                ' The profile's database file name is used unquoted as the SQLite data source.
                Return String.Format("Data Source={0}", RootSection.Profile.DatabaseFileName)
            End Get
        End Property
        ''' <summary>
        ''' Every call opens a new connection, and the caller owns it and must dispose it.
        ''' </summary>
        Public Function OpenConnection() As IDbConnection
            Dim result As System.Data.SQLite.SQLiteConnection = New System.Data.SQLite.SQLiteConnection(ConnectionString)
            result.Open()
            Return result
        End Function

        Public Sub VerifyTablesExist()
            ' Nothing is verified when the profile has no data cache source.
            If Me.RootSection.Profile.DataCacheSource IsNot Nothing Then
                Using connection As IDbConnection = Me.RootSection.Lists.OpenConnection
                    Using tm As New Library.Diagnostics.TimeMeasure("Opening transaction")
                        ' All tables are checked in one transaction. If any VerifyTableExists
                        ' throws, the transaction is disposed without commit and its changes are
                        ' rolled back.
                        Using transaction As IDbTransaction = connection.BeginTransaction
                            Using tm2 As New Library.Diagnostics.TimeMeasure("Verifying lists")
                                For Each lst As ListSection In AllLists
                                    lst.VerifyTableExists(connection)
                                Next
                            End Using
                            transaction.Commit()
                        End Using
                    End Using
                    connection.Close()
                End Using
            End If
        End Sub
    End Class
End Namespace
