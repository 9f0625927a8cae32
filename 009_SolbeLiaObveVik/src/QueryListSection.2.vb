' Fills a list table from a SQL query run on the parent database connection. The parent must be a
' DatabaseConnectionSection: both GetSynchronizationData and SynchronizeTable cast Parent to it
' and open their connection there. SynchronizeTable reshapes the column children to match the
' query's result schema. It then copies every row into the lists database inside one transaction
' and records synchronization data. An optional second query supplies the synchronization data
' string.
Imports System.Xml.Linq
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml

Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik


    Public Class QueryListSection
        Inherits ListSection

        Public Sub New(ByVal parent As DatabaseConnectionSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:Query Id=<%= Guid.NewGuid().ToString() %>/>
        End Function

        <IsEditableProperty()>
        Public Property QueryString As String
            Get
                Return Me.[Property]("QueryString").Value
            End Get
            Set(ByVal value As String)
                Me.[Property]("QueryString").Value = value
            End Set
        End Property

        <IsEditableProperty()>
        Public Property SynchronizationQueryString As String
            Get
                Return Me.[Property]("SynchronizationQueryString").Value
            End Get
            Set(ByVal value As String)
                Me.[Property]("SynchronizationQueryString").Value = value
            End Set
        End Property

        ''' <summary>
        ''' A blank or whitespace-only synchronization query turns synchronization data off.
        ''' </summary>
        Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(Me.SynchronizationQueryString)
            End Get
        End Property

        ''' <summary>
        ''' Returns the first column of the first row as text. No rows, a database null, or any
        ''' exception, including a parent of another type, gives the empty string; exceptions are
        ''' only traced.
        ''' </summary>
        Public Overrides Function GetSynchronizationData() As String
            Dim str As String = String.Empty
            Try
                Dim connectionSection As DatabaseConnectionSection = CType(Me.Parent, DatabaseConnectionSection)
                Using database As IDbConnection = connectionSection.OpenConnection()
                    Using cmd As IDbCommand = database.CreateCommand()
                        cmd.CommandText = Me.SynchronizationQueryString
                        Using reader As IDataReader = cmd.ExecuteReader()
                            If reader.Read() Then
                                If Not reader.IsDBNull(0) Then
                                    Dim syncData As Object = reader(0)
                                    str = syncData.ToString()
                                End If
                            End If
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                Diagnostics.Trace.WriteLine(String.Format("Exception when getting synchronization data for query '{0}'", Me.Id))
                Diagnostics.Trace.WriteLine(ex.Message)
                Diagnostics.Trace.WriteLine(ex.StackTrace)
            End Try
            Return str
        End Function

        ''' <summary>
        ''' Unlike GetSynchronizationData, nothing here catches exceptions, and a Parent of another
        ''' type fails the cast immediately.
        ''' </summary>
        Public Overrides Sub SynchronizeTable(ByVal cancellationToken As System.Threading.CancellationToken)
            Dim connectionSection As DatabaseConnectionSection = CType(Me.Parent, DatabaseConnectionSection)
            Using database As IDbConnection = connectionSection.OpenConnection()
                Using cmd As IDbCommand = database.CreateCommand()
                    cmd.CommandText = Me.QueryString
                    Using reader As IDataReader = cmd.ExecuteReader()
                        Dim targetFieldCount As Integer
                        Dim schemaTable As System.Data.DataTable = reader.GetSchemaTable()
                        ' targetFieldCount is taken before trimming. After trimming, every index
                        ' below both it and the schema row count still has a child, so the rename
                        ' branch finds one.
                        targetFieldCount = Me.Children.Count()
                        Dim nthFieldRow As Integer = schemaTable.Rows.Count
                        ' Removal runs from the end so earlier indices stay valid. Example: 5
                        ' existing columns and a 3-column result remove indices 4 and 3. With 2
                        ' columns and a 4-column result, 0 and 1 are renamed and two are added.
                        For i As Integer = targetFieldCount - 1 To nthFieldRow Step -1
                            ' Cancelling while columns are reshaped returns before the table is
                            ' touched, keeping the column edits made so far.
                            If cancellationToken.IsCancellationRequested Then
                                Return
                            End If
                            Me.Children.Item(i).Remove()
                        Next
                        For i As Integer = 0 To schemaTable.Rows.Count - 1
                            If cancellationToken.IsCancellationRequested Then
                                Return
                            End If
                            Dim row As System.Data.DataRow = schemaTable.Rows(i)
                            If i < targetFieldCount Then
                                ' The cast requires each existing child to be a DataColumnSection;
                                ' the first field of the schema row becomes its name.
                                Dim section As DataColumnSection = CType(Me.Children(i), DataColumnSection)
                                section.Name = row(0).ToString()
                            Else
                                Dim section As DataColumnSection = Me.AddChild(Of DataColumnSection)(AddressOf GetTargetFeatureForNewSection, Nothing, Nothing)
                                section.Name = row(0).ToString()
                            End If
                        Next
                        ' The source reader stays open while rows are copied, so two connections
                        ' are in use at once.
                        Using listsConnection As IDbConnection = Me.RootSection.Lists.OpenConnection()
                            Using transaction As IDbTransaction = listsConnection.BeginTransaction()
                                Using dropCmd As IDbCommand = listsConnection.CreateCommand()
                                    ' Same identifier quoting as the material list: embedded
                                    ' double quotes are doubled.
                                    dropCmd.CommandText = String.Concat("drop table if exists """, If(Me.Id, String.Empty).Replace("""", """"""), """")
                                    dropCmd.ExecuteNonQuery()
                                End Using
                                Me.VerifyTableExists(listsConnection)
                                Using insertCmd As IDbCommand = Me.CreateInsertCommand(listsConnection)
                                    ' Values go to insert parameters by position, so parameter j
                                    ' receives reader field j. Nulls are stored as Nothing and
                                    ' everything else as its ToString text. Cancelling returns
                                    ' before Commit, so the drop and inserts are not committed and
                                    ' UpdateSynchronizationData is not reached.
                                    While reader.Read()
                                        If cancellationToken.IsCancellationRequested Then
                                            Return
                                        End If
                                        For j As Integer = 0 To reader.FieldCount - 1
                                            Dim parameter As IDbDataParameter = CType(insertCmd.Parameters(j), IDbDataParameter)
                                            If reader.IsDBNull(j) Then
                                                parameter.Value = Nothing
                                            Else
                                                parameter.Value = reader.GetValue(j).ToString()
                                            End If
                                        Next
                                        insertCmd.ExecuteNonQuery()
                                    End While
                                End Using
                                transaction.Commit()
                            End Using
                        End Using
                    End Using
                End Using
            End Using
            Me.UpdateSynchronizationData()
        End Sub

    End Class

End Namespace
