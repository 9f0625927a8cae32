' Fills a list table from a SQL query run on the parent DatabaseConnectionSection.
' SynchronizeTable runs QueryString and reshapes the child columns to match the result's columns.
' It then copies every row, as text, into the table named by Id on the lists connection inside one
' transaction. When SynchronizationQueryString is set, GetSynchronizationData returns its single
' value, and that value is stored after each completed synchronization.
Imports System.Threading
Imports SolbeLia.Interfaces.Application
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
  Public Class QueryListSection
    Inherits ListSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New
      MyBase.New
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim e = <cw:Query Id=<%= Guid.NewGuid.ToString %>/>

      Return e
    End Function

    <IsEditableProperty()>
    Public Property QueryString As String
      Get
        Return [Property]("QueryString").Value
      End Get
      Set(value As String)
        [Property]("QueryString").Value = value
      End Set
    End Property

    <IsEditableProperty()>
    Public Property SynchronizationQueryString As String
      Get
        Return [Property]("SynchronizationQueryString").Value
      End Get
      Set(value As String)
        [Property]("SynchronizationQueryString").Value = value
      End Set
    End Property

    Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
      Get
        ' Synchronization data is offered only when a non-blank synchronization query is set.
        Return Not String.IsNullOrWhiteSpace(SynchronizationQueryString)
      End Get
    End Property

    ''' <summary>
    ''' Returns the first field of the first row as text. No row, a null field or any exception
    ''' (which is traced) gives an empty string.
    ''' </summary>
    Public Overrides Function GetSynchronizationData(serviceContainer As IServiceContainer) As String
      Dim result = String.Empty

      Try
        ' Parent must be a DatabaseConnectionSection; because the cast sits inside the Try, a
        ' failed cast is traced like any other error.
        Using connection As IDbConnection = (DirectCast(Parent, DatabaseConnectionSection)).OpenConnection()
          Using command As IDbCommand = connection.CreateCommand
            command.CommandText = SynchronizationQueryString

            Using d As IDataReader = command.ExecuteReader
              ' Only expect one record
              If d.Read Then
                If Not d.IsDBNull(0) Then
                  result = d.Item(0).ToString
                End If
              End If
            End Using
          End Using
        End Using
      Catch ex As Exception
        Trace.WriteLine($"Exception when getting synchronization data for query '{Id}'")
        Trace.WriteLine(ex.Message)
        Trace.WriteLine(ex.StackTrace)
      End Try
      Return result
    End Function

    Public Overrides Sub SynchronizeTable(cancellationToken As CancellationToken, serviceContainer As IServiceContainer)

      Using connection As IDbConnection = (DirectCast(Parent, DatabaseConnectionSection)).OpenConnection()

        Using command As IDbCommand = connection.CreateCommand
          command.CommandText = QueryString

          Using d As IDataReader = command.ExecuteReader
            ' The schema table has one row per result column, so its row count is the number of
            ' columns the list must end up with.
            Dim it As DataTable = d.GetSchemaTable()
            ' For example, with five children and a three-column result, the loop below removes
            ' child 4 and then child 3. Working backwards keeps the lower positions valid, and
            ' when c is at or below the column count the loop does nothing.
            Dim c = Children.Count

            ' Delete any children that we have too many of
            For endColumn As Integer = c - 1 To it.Rows.Count Step -1
              If cancellationToken.IsCancellationRequested Then
                Return
              End If
              Children.Item(endColumn).Remove()
            Next

            For rowIndex As Integer = 0 To it.Rows.Count - 1
              ' Cancelling here returns before the table is touched, but any children already
              ' removed or renamed stay that way.
              If cancellationToken.IsCancellationRequested Then
                Return
              End If
              Dim dr = it.Rows(rowIndex)
              Dim dc As DataColumnSection
              ' Existing children are reused by position and renamed after the first field of the
              ' schema row. Extra result columns get new children added through
              ' GetTargetFeatureForNewSection.
              If rowIndex < c Then
                dc = DirectCast(Children.ElementAtOrDefault(rowIndex), DataColumnSection)
              Else
                dc = AddChild(Of DataColumnSection)(AddressOf GetTargetFeatureForNewSection, Nothing, Nothing)
              End If
              dc.Name = dr(0).ToString
            Next

            ' The lists connection is opened while the source reader is still open, so rows go
            ' straight from the query into the inserts.
            Using writeConnection As IDbConnection = (RootSection.Lists).OpenConnection
              Using transaction As IDbTransaction = writeConnection.BeginTransaction
                Using dropCommand As IDbCommand = writeConnection.CreateCommand
                  dropCommand.CommandText = "drop table if exists """ & Id & """"
                  dropCommand.ExecuteNonQuery()
                End Using

                VerifyTableExists(writeConnection)

                Using insert As IDbCommand = CreateInsertCommand(writeConnection)


                  Do While d.Read
                    ' Returning before Commit disposes the transaction uncommitted, so the
                    ' previous table normally survives and synchronization data is not updated.
                    If cancellationToken.IsCancellationRequested Then
                      Return
                    End If

                    ' The parameter index equals the result column's ordinal. Nulls become
                    ' Nothing, and every other value is stored as its string form.
                    For cv = 0 To d.FieldCount - 1
                      Dim p = DirectCast(insert.Parameters(cv), IDbDataParameter)

                      If d.IsDBNull(cv) Then
                        p.Value = Nothing
                      Else
                        p.Value = d.GetValue(cv).ToString
                      End If
                    Next

                    insert.ExecuteNonQuery()
                  Loop
                End Using

                transaction.Commit()
              End Using
            End Using

          End Using
        End Using
      End Using

      ' Save synchronization properties
      UpdateSynchronizationData(serviceContainer)
    End Sub
  End Class

End Namespace
