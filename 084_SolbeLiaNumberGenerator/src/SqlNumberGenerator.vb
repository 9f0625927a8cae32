' Hands out sequential numbers stored in a SQL Server Counter row. GetNextNumber opens a context,
' finds the row by CounterName, advances it through IncrementValue in CounterExtensions and
' submits the change. When another writer changed the row first, it reloads the row and tries
' again. Afterwards the context is disposed, so the next call starts with a new context and reads
' current data. DatabaseExists, CreateDatabase, DeleteDatabase and OpenConnection all create the
' shared context on demand when it is Nothing.
Imports System.Data.Linq
Imports SolbeLia.NumberGenerator.Exceptions

Public Class SqlNumberGenerator
    Inherits NumberGeneratorBase

    Private ReadOnly _connectionString As String
    Private ReadOnly _counterName As String
    ''' <summary>
    ''' Nothing between calls. It is built on demand from _connectionString, and CloseConnection
    ''' sets it back to Nothing.
    ''' </summary>
    Private _dataContext As NumberGeneratorDataContext = Nothing

    Public Sub New(connectionString As String, _
                   counterName As String)

        Me._connectionString = connectionString
        Me._counterName = counterName

    End Sub

    ''' <summary>
    ''' From a profile's SqlNumberGenerator element: ConnectionString and CounterName.
    ''' </summary>
    Public Sub New(source As XElement)
        ' An attribute missing from the element yields Nothing. With a missing CounterName,
        ' GetNextNumber and GetExampleNumber throw before they touch the database.
        Me.New(source.@ConnectionString, source.@CounterName)
    End Sub


    Public ReadOnly Property ConnectionString As String
        Get
            Return Me._connectionString
        End Get
    End Property

    Public ReadOnly Property CounterName As String
        Get
            Return Me._counterName
        End Get
    End Property


    Public Property DataContext As NumberGeneratorDataContext
        Get
            Return Me._dataContext
        End Get
        Friend Set(value As NumberGeneratorDataContext)
            Me._dataContext = value
            ' The setter is Friend, so only this assembly swaps contexts, and each swap raises a
            ' change notification.
            Me.OnPropertyChanged("DataContext")
        End Set
    End Property


    Protected Overridable Sub ReConnect()
        ' CloseConnection disposes the context, so OpenConnection builds a new one from
        ' ConnectionString.
        CloseConnection()
        OpenConnection()
    End Sub


    Public Overridable Sub OpenConnection()
        'open a connection
        If (Me.DataContext Is Nothing) Then
            DataContext = New NumberGeneratorDataContext(Me.ConnectionString)
        End If

        ' Open is called only when the connection is not already open. The second check turns any
        ' state other than Open into a ConnectionFailedException.
        If Not DataContext.Connection.State = ConnectionState.Open Then
            DataContext.Connection.Open()

            If Not DataContext.Connection.State = ConnectionState.Open Then
                Throw New ConnectionFailedException("Could not connect to number database.")
            End If

        End If

    End Sub

    Public ReadOnly Property DatabaseExists() As Boolean
        Get
            If (Me.DataContext Is Nothing) Then
                DataContext = New NumberGeneratorDataContext(Me.ConnectionString)
            End If

            Return Me.DataContext.DatabaseExists()

        End Get

    End Property

    Public Sub CreateDatabase()
        If (Me.DataContext Is Nothing) Then
            DataContext = New NumberGeneratorDataContext(Me.ConnectionString)
        End If

        ' Creation is skipped when the database exists, so repeated calls keep existing counters.
        If Not Me.DataContext.DatabaseExists() Then
            Me.DataContext.CreateDatabase()
        End If
    End Sub

    Public Sub DeleteDatabase()
        If (Me.DataContext Is Nothing) Then
            DataContext = New NumberGeneratorDataContext(Me.ConnectionString)
        End If

        If Me.DataContext.DatabaseExists() Then
            Me.DataContext.DeleteDatabase()
            ' After a delete, the context is disposed and cleared, and the next use builds a new
            ' one.
            CloseConnection()
        End If
    End Sub


    Public Overridable Sub CloseConnection()
        'did you create a connection??
        If Not DataContext Is Nothing Then
            'was it already closed???
            If (Not DataContext.Connection Is Nothing) AndAlso (Not DataContext.Connection.State = ConnectionState.Closed) Then
                ' Does nothing when no context exists. Otherwise it closes any connection that is
                ' not closed and disposes the context.
                DataContext.Connection.Close()
            End If

            'dispose of the dataContext
            DataContext.Dispose()
            DataContext = Nothing
        End If
    End Sub

    'assumes the connection is already open
    'throws an exception if there is not exactly 1 instance 
    Private Function GetCounter(ByVal name As String) As Counter
        ' Count runs the query. A counter is found only when exactly one row has this Name.
        Dim counters As IEnumerable(Of Counter) = (From c As Counter In DataContext.Counters Where c.Name = name).AsEnumerable()
        If counters.Count <> 1 Then
            Throw New Exceptions.CounterNotFoundException(String.Format("Could not find counter with name {0}", name))
        End If
        Return counters.First()
    End Function


    Public Overrides Function GetNextNumber() As String
        ' The name is checked before any connection is opened.
        If String.IsNullOrEmpty(CounterName) Then
            Throw New InvalidOperationException("CounterName is not set")
        End If
        Dim filled As String = String.Empty

        'open connection to database and get counter row
        OpenConnection()

        Try

            ' Inside the Try, so a missing counter still reaches the Finally that closes the
            ' connection.
            Dim targetCounter As Counter = GetCounter(CounterName)
            Dim retry As Boolean
            Dim numAttempts As Integer = 0
            Dim maxAttempts As Integer = 10
            Dim nextValue As Long
            Do

                retry = False

                ' numAttempts is tested before it is incremented, so passes 1 through 11 may
                ' submit. The twelfth pass throws after eleven conflicts.
                If (numAttempts > maxAttempts) Then
                    Throw New NumberGeneratorException(String.Format("Failed to get next number: change conflict occured more than {0} times.", maxAttempts))
                End If

                'increment counter
                Try
                    ' Something that changes data
                    numAttempts += 1
                    ' UpperBoundException is not a ChangeConflictException. It leaves the loop
                    ' unsubmitted, and the Finally discards the in-memory change along with the
                    ' context.
                    nextValue = IncrementValue(targetCounter)
                    DataContext.SubmitChanges()

                Catch cce As System.Data.Linq.ChangeConflictException
                    System.Diagnostics.Trace.WriteLine("Change conflict occured when incrementing counter value: " & cce.Message)
                    ' OverwriteCurrentValues reloads the stored row and drops the local increment.
                    ' For example, if the row read 41 and another writer saved 42, the submit
                    ' fails, the refresh gives 42, and the retry returns 43.
                    DataContext.Refresh(RefreshMode.OverwriteCurrentValues, targetCounter)
                    retry = True
                Catch ex As Exception
                    Throw
                End Try

            Loop While retry

            'save increment to database 
            ' row autosaves...

            'return
            If (Me.NumberFormat Is Nothing) Then
                ' Without a NumberFormat the row's ValueFormat is used. For example, "INV-{0:D6}"
                ' with 42 gives "INV-000042", and an empty format gives "42".
                Dim valueFormat As String = targetCounter.ValueFormat
                If (String.IsNullOrEmpty(valueFormat)) Then
                    filled = nextValue.ToString()
                Else
                    filled = String.Format(valueFormat, nextValue)
                End If
            Else
                filled = Me.NumberFormat.GetFormattedValue(nextValue)
            End If

        Catch ex As Exception
            Throw
        Finally
            'close connection
            CloseConnection()

        End Try

        Return filled
    End Function

    ''' <summary>
    ''' Works on the existing DataContext, which must be set before the call because nothing here
    ''' opens it. Like GetNextNumber, it advances and submits the row, but it does not close the
    ''' context and it formats with ValueFormat only.
    ''' </summary>
    Public Function GetExampleNumber() As String
        If String.IsNullOrEmpty(CounterName) Then
            Throw New InvalidOperationException("CounterName is not set")
        End If

        Dim filled As String = String.Empty


        Try
            Dim targetCounter As Counter = GetCounter(CounterName)

            Dim retry As Boolean
            Dim numAttempts As Integer = 0
            Dim maxAttempts As Integer = 10
            Dim nextValue As Long
            Do

                retry = False

                If (numAttempts > maxAttempts) Then
                    Throw New NumberGeneratorException(String.Format("Failed to get next number: change conflict occured more than {0} times.", maxAttempts))
                End If

                'increment counter
                Try
                    ' Something that changes data
                    numAttempts += 1
                    nextValue = IncrementValue(targetCounter)
                    DataContext.SubmitChanges()

                Catch cce As System.Data.Linq.ChangeConflictException
                    System.Diagnostics.Trace.WriteLine("Change conflict occured when incrementing counter value: " & cce.Message)
                    DataContext.Refresh(RefreshMode.OverwriteCurrentValues, targetCounter)
                    retry = True
                Catch ex As Exception
                    Throw
                End Try

            Loop While retry

            Dim valueFormat As String = targetCounter.ValueFormat
            If (String.IsNullOrEmpty(valueFormat)) Then
                filled = nextValue.ToString()
            Else
                filled = String.Format(valueFormat, nextValue)
            End If
        Catch ex As Exception
            Throw
        End Try

        Return filled
    End Function

End Class


Public Module CounterExtensions

    'assumes the context is open
    'to be called by the number generator...
    Friend Function IncrementValue(ByVal c As Counter) As Long
        Try
            ' A value below LowerBound jumps to LowerBound itself without checking the upper
            ' bound. With LowerBound 100, Increment 5 and a stored value of 0, the call returns
            ' 100 and the next returns 105.
            If (c.CurrentValue < c.LowerBound) Then
                c.CurrentValue = c.LowerBound
            Else
                c.CurrentValue += c.Increment
                If c.UpperBound.HasValue Then
                    ' An UpperBound below LowerBound is rejected before the new value is compared.
                    If Not IsUpperBoundValid(c) Then
                        Throw New UpperBoundException(String.Format("Counter {0} upper bound is not valid: Lower Bound = {1}, Upper Bound = {2}", c.Name, c.LowerBound, c.UpperBound))
                    End If
                    ' Reaching the bound is allowed. With UpperBound 10 and Increment 3, 7 becomes
                    ' 10, but 10 becomes 13 and throws, leaving CurrentValue at 13 in memory.
                    If c.CurrentValue > c.UpperBound.Value Then
                        Throw New UpperBoundException("The counter has reached the upper bound.")
                    End If
                End If
            End If
            Return c.CurrentValue

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function IsUpperBoundValid(ByVal target As Counter) As Boolean
        ' Returns True when no upper bound is set.
        IsUpperBoundValid = True
        If target.UpperBound.HasValue Then
            If target.UpperBound < target.LowerBound Then
                IsUpperBoundValid = False
            End If
        End If
    End Function

End Module
