' Fills a list from an arbitrary query run on the parent database connection. SynchronizeTable
' executes QueryString and reshapes the child column sections to match the result's schema. It
' then copies every result row as text into the list store table inside a transaction. Column
' sections are matched to result fields by position only.
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class QueryListSection
    Inherits ListSection

    Public Sub New(parent As DatabaseConnectionSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Dim result As XElement

        result = <cw:Query Id=<%= Guid.NewGuid.ToString() %>/>
        Return result
    End Function

    ''' <summary>
    ''' The query text lives in the section's QueryString property and is marked editable.
    ''' </summary>
    <IsEditableProperty()>
    Public Property QueryString As String
        Get
            Return Me.[Property]("QueryString").Value
        End Get
        Set(value As String)
            Me.[Property]("QueryString").Value = value
        End Set
    End Property

    Public Overrides Sub SynchronizeTable(cancellationToken As Threading.CancellationToken)
        Dim dbSection As DatabaseConnectionSection

        ' The parent must be a DatabaseConnectionSection, as the first constructor requires; its
        ' connection runs the query.
        dbSection = Me.Parent
        Using conn As IDbConnection = dbSection.OpenConnection()
            Using cmd As IDbCommand = conn.CreateCommand()
                cmd.CommandText = Me.QueryString
                Using dr As IDataReader = cmd.ExecuteReader()
                    Dim table As DataTable
                    Dim existingColumnCount As Integer
                    Dim changedColumnCount As Integer

                    table = dr.GetSchemaTable()
                    existingColumnCount = Me.Children.Count
                    changedColumnCount = table.Rows.Count

                    ' Surplus columns are removed from the end backwards so earlier indexes stay
                    ' valid. With 5 existing columns and 3 result fields, indexes 4 and then 3 go;
                    ' nothing is removed when the result has at least as many fields.
                    For n = existingColumnCount - 1 To changedColumnCount Step -1
                        If cancellationToken.IsCancellationRequested Then
                            Return
                        End If

                        Me.Children.Item(n).Remove()
                    Next

                    For n = 0 To table.Rows.Count - 1
                        Dim existingColumnSection As DataColumnSection
                        Dim row As DataRow
                        Dim columnSection As DataColumnSection

                        If cancellationToken.IsCancellationRequested Then
                            Return
                        End If

                        row = table.Rows(n)
                        ' Existing column sections are renamed in place while extra fields get new
                        ' sections. The name is the first item of each schema row.
                        If n < existingColumnCount Then
                            existingColumnSection = Me.Children(n)
                            existingColumnSection.Name = row.Item(0).ToString()
                        Else
                            columnSection = Me.AddChild(Of DataColumnSection)(AddressOf Me.GetTargetFeatureForNewSection, Nothing)
                            columnSection.Name = row.Item(0).ToString()
                        End If
                    Next

                    ' A second connection to the list store is opened because the reader still
                    ' holds the source connection.
                    Using connStore As IDbConnection = Me.RootSection.Lists.OpenConnection()
                        Using trans As IDbTransaction = connStore.BeginTransaction
                            Using trunc As IDbCommand = connStore.CreateCommand()
                                trunc.CommandText = String.Concat("drop table if exists """, Me.Id, """")
                                trunc.ExecuteNonQuery()
                            End Using
                            Me.VerifyTableExists(connStore)

                            Using xfer As IDbCommand = Me.CreateInsertCommand(connStore)
                                ' Cancellation here returns before Commit, so the drop and inserts
                                ' of this run are not committed, although the column changes above
                                ' stay.
                                While dr.Read()
                                    If cancellationToken.IsCancellationRequested Then
                                        Return
                                    End If
                                    ' Insert parameters are filled by field index, so field n goes
                                    ' to parameter n. Values are stored as their ToString text and
                                    ' database nulls as Nothing.
                                    For index = 0 To dr.FieldCount - 1
                                        Dim xferParam As IDbDataParameter
                                        xferParam = xfer.Parameters(index)
                                        If dr.IsDBNull(index) Then
                                            xferParam.Value = Nothing
                                        Else
                                            xferParam.Value = dr.GetValue(index).ToString()
                                        End If
                                    Next
                                    xfer.ExecuteNonQuery()
                                End While
                            End Using
                            trans.Commit()
                        End Using
                    End Using
                End Using
            End Using
        End Using
    End Sub
End Class
End Namespace
