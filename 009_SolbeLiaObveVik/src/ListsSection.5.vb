' Holds the six groups of lists under a profile and gives flat access to every list beneath them.
' CreateChildren builds the groups and must run before Synchronize, AllLists or VerifyTablesExist,
' which read them. Synchronize walks file, database, HTTP, material and selector type lists in
' that order, refreshing each list's table with cancellation checks and optional progress
' callbacks. The database region opens SQLite connections to the profile's database file and, when
' a data cache source is set, has every list verify its table.
Imports System.Data.Common
Imports System.IO
Imports System.Threading
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
Public Class ListsSection
    Inherits ProfileSection

    Friend Sub New(parent As ProfileSection)
        MyBase.New(parent)
    End Sub

#Region " Child types "

    ''' <summary>
    ''' Assigned by CreateChildren through its backing field; Nothing until that has run.
    ''' </summary>
    Public ReadOnly Property RegularLists() As RegularListsSection
    Public ReadOnly Property DatabaseLists() As DatabaseListsSection
    Public ReadOnly Property FileLists() As FileListsSection
    Public ReadOnly Property MaterialLists() As MaterialListsSection
    Public ReadOnly Property HttpLists() As HttpListsSection
    Public ReadOnly Property SelectorTypeLists() As SelectorTypeListsSection

#End Region

#Region "Synchronize"

    ''' <summary>
    ''' Regular lists are not visited. Cancellation is checked before each connection, folder and
    ''' list, and ends the method quietly without an exception, leaving lists already done
    ''' synchronized. startCallback runs just before and endCallback just after each list's
    ''' SynchronizeTable, so if that call throws, the end callback is skipped for that list.
    ''' </summary>
    Public Sub Synchronize(cancellationToken As CancellationToken, Optional startCallback As Action(Of ListSection) = Nothing, Optional endCallback As Action(Of ListSection) = Nothing)
        Try

            'Synchronize file list tables.
            For Each dataFolder As DataFolderSection In FileLists.Children
                If cancellationToken.IsCancellationRequested Then
                    Return
                End If

                ' The typed loop casts each child to DataFileSection, so folders are expected to
                ' hold only data files.
                For Each dataFile As DataFileSection In dataFolder.Children
                    If cancellationToken.IsCancellationRequested Then
                        Return
                    End If

                    If startCallback IsNot Nothing Then
                        startCallback(dataFile)
                    End If

                    dataFile.SynchronizeTable(cancellationToken)

                    If endCallback IsNot Nothing Then
                        endCallback(dataFile)
                    End If
                Next
            Next

            'Synchronize database list tables.
            For Each databaseConnection As DatabaseConnectionSection In DatabaseLists.Children
                If cancellationToken.IsCancellationRequested Then
                    Return
                End If

                For Each queryList As QueryListSection In databaseConnection.Children
                    If cancellationToken.IsCancellationRequested Then
                        Return
                    End If

                    If startCallback IsNot Nothing Then
                        startCallback(queryList)
                    End If

                    queryList.SynchronizeTable(cancellationToken)

                    If endCallback IsNot Nothing Then
                        endCallback(queryList)
                    End If
                Next
            Next

            'Synchronize http list tables.
            For Each httpConnection As HttpConnectionSection In HttpLists.Children
                If cancellationToken.IsCancellationRequested Then
                    Return
                End If

                ' Each child of an HTTP connection is cast to JsonHttpListSection here, while
                ' AllLists treats the same children as HttpListSection.
                For Each httpList As JsonHttpListSection In httpConnection.Children
                    If cancellationToken.IsCancellationRequested Then
                        Return
                    End If

                    If startCallback IsNot Nothing Then
                        startCallback(httpList)
                    End If

                    httpList.SynchronizeTable(cancellationToken)

                    If endCallback IsNot Nothing Then
                        endCallback(httpList)
                    End If
                Next
            Next

            'Synchronize material list tables.
            For Each materialList In MaterialLists.AllLists
                If cancellationToken.IsCancellationRequested Then
                    Return
                End If

                If startCallback IsNot Nothing Then
                    startCallback(materialList)
                End If

                materialList.SynchronizeTable(cancellationToken)

                If endCallback IsNot Nothing Then
                    endCallback(materialList)
                End If
            Next

            'Synchronize selector type list tables.
            For Each selectorTypeList In SelectorTypeLists.AllLists
                If cancellationToken.IsCancellationRequested Then
                    Return
                End If

                If startCallback IsNot Nothing Then
                    startCallback(selectorTypeList)
                End If

                selectorTypeList.SynchronizeTable(cancellationToken)

                If endCallback IsNot Nothing Then
                    endCallback(selectorTypeList)
                End If
            Next

        Catch ex As DbException
            ' A database or IO error raised after cancellation was requested is swallowed as part
            ' of cancelling; otherwise it is wrapped in a UserFriendlyException with the original
            ' as inner exception. Other exception types pass through unwrapped.
            If cancellationToken.IsCancellationRequested Then
                Return
            End If
            Throw New UserFriendlyException("Failed to synchronize lists: " & ex.Message, ex)

        Catch ex As IOException
            If cancellationToken.IsCancellationRequested Then
                Return
            End If
            Throw New UserFriendlyException("Failed to synchronize lists: " & ex.Message, ex)

        End Try
    End Sub

#End Region

#Region "Children"

    ''' <summary>
    ''' Each group is stored in its backing field, then appended at index -1, in the order regular,
    ''' file, database, material, HTTP, selector type; the base class's child creation runs last.
    ''' </summary>
    Public Overrides Sub CreateChildren()
        _regularLists = New RegularListsSection(Me)
        AddChild(_regularLists, -1)

        _fileLists = New FileListsSection(Me)
        AddChild(_fileLists, -1)

        _databaseLists = New DatabaseListsSection(Me)
        AddChild(_databaseLists, -1)

        _materialLists = New MaterialListsSection(Me)
        AddChild(_materialLists, -1)

        _httpLists = New HttpListsSection(Me)
        AddChild(_httpLists, -1)

        _selectorTypeLists = New SelectorTypeListsSection(Me)
        AddChild(_selectorTypeLists, -1)

        MyBase.CreateChildren()
    End Sub

    ''' <summary>
    ''' Builds a new list on every call. Regular lists come straight from their group, while
    ''' database, file and HTTP lists sit one level deeper under connections and folders. Example:
    ''' two regular lists and one connection with three queries give five entries, the regular ones
    ''' first.
    ''' </summary>
    Public ReadOnly Property AllLists() As IEnumerable(Of ListSection)
        Get
            Dim result As New List(Of ListSection)
            For Each regularList In _regularLists.Children
                result.Add(DirectCast(regularList, ListSection))
            Next
            For Each databaseConnection In _databaseLists.Children
                For Each databaseList In databaseConnection.Children
                    result.Add(DirectCast(databaseList, ListSection))
                Next
            Next
            For Each dataFolder In _fileLists.Children
                For Each dataFile In dataFolder.Children
                    result.Add(DirectCast(dataFile, ListSection))
                Next
            Next
            For Each materialList In _materialLists.AllLists
                result.Add(materialList)
            Next
            For Each httpConnection In _httpLists.Children
                For Each httpList In httpConnection.Children
                    result.Add(DirectCast(httpList, HttpListSection))
                Next
            Next
            For Each selectorTypeList In _selectorTypeLists.AllLists
                result.Add(selectorTypeList)
            Next
            Return result
        End Get
    End Property
#End Region

#Region "Database"

    Public ReadOnly Property ConnectionString() As String
        Get
            ' Example: a DatabaseFileName of cache.db gives Data Source=cache.db.
            Return $"Data Source={Root.Profile.DatabaseFileName}"
        End Get
    End Property

    ''' <summary>
    ''' Returns an already opened connection; the caller owns it and must dispose it, as
    ''' VerifyTablesExist does with Using.
    ''' </summary>
    Public Function OpenConnection() As IDbConnection
        Dim result As New Data.SQLite.SQLiteConnection(ConnectionString)
        result.Open()
        Return result
    End Function

    Public Sub VerifyTablesExist()
        ' Without a data cache source the method does nothing and opens no connection.
        If Root.Profile.DataCacheSource Is Nothing Then
            Return
        End If

        ' One connection and one transaction scope are shared by every list's VerifyTableExists
        ' call, rather than one connection per list.
        Using connection = Root.Lists.OpenConnection
            Using trx = connection.BeginTransaction
                For Each item In AllLists
                    item.VerifyTableExists(connection)
                Next
            End Using
            connection.Close()
        End Using
    End Sub

#End Region

End Class
End Namespace
