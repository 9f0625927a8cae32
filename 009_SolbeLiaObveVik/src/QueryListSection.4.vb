' Runs the query stored on this section against the parent database connection, mirrors its result
' columns as child column sections, and copies every result row into a table in the profile's list
' store. SynchronizeTable does this in one pass: it matches the children to the reader's schema,
' drops the store table named after the section's Id, calls VerifyTableExists, then inserts the
' rows inside one store transaction. The query text is kept as an attribute on the section's XML
' element, so it is saved with the profile.
Imports System.IO
Imports System.Threading

Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml
Imports SolbeLia.ObveVik.Activities.Api
Imports Activities = SolbeLia.ObveVik.Activities.Api
Imports System.Data.SQLite

Namespace SolbeLia.ObveVik
Public Class QueryListSection
    Inherits ListSection

#Region "Public Constructors"

    ''' <summary>
    ''' Instantiates a new instance from a serialized structure.  This is usually called when de-serializing a profile file.
    ''' </summary>
    Public Sub New(parent As DatabaseConnectionSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

#End Region

#Region "Public Sub New"
    Public Sub New(parent As ProfileSection, ByVal e As XElement)
        MyBase.New(parent, e)
    End Sub

    Public Sub New(parent As ProfileSection)
        MyBase.New(parent)
    End Sub
#End Region

#Region "Protected Methods"
    ''' <summary>
    ''' Create the element for the class when creating a new instance from scratch,
    ''' rather than de-serializing the element from an existing file.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        ' A new section gets the Id "TempId", and SynchronizeTable uses the Id as the store table
        ' name.
        Return <cw:Query xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
                   Id="TempId"/>
    End Function

#End Region

#Region "Utility Members"
    Public Property QueryString() As String
        Get
            ' The XML attribute axis returns Nothing when the attribute is absent, so an unset
            ' query reads as Nothing.
            Return Element.@QueryString
        End Get
        Set(value As String)
            Element.@QueryString = value
        End Set
    End Property

#End Region

#Region "IListSection"
    Public Overrides Sub SynchronizeTable(cancellationToken As System.Threading.CancellationToken)
        ' This cast throws if the parent is any other ProfileSection, which the ProfileSection
        ' constructors allow.
        Dim connectionSection = DirectCast(Me.Parent, DatabaseConnectionSection)
        Using dbConnection = connectionSection.OpenConnection()
            Using dbCommand = dbConnection.CreateCommand()
                dbCommand.CommandText = Me.QueryString
                Using reader = dbCommand.ExecuteReader()
                    Dim schemaTable = reader.GetSchemaTable()
                    Dim originalCount = Children.Count
                    Dim fieldCount = schemaTable.Rows.Count

                    ' Removes surplus children from the highest index down so the lower indexes
                    ' stay valid. For example, with 5 children and 3 columns it removes index 4,
                    ' then 3. It does nothing when there are no surplus children.
                    For i = originalCount - 1 To fieldCount Step -1
                        If (cancellationToken.IsCancellationRequested) Then
                            Return
                        End If
                        Children(i).Remove()
                    Next

                    For i = 0 To schemaTable.Rows.Count - 1
                        If (cancellationToken.IsCancellationRequested) Then
                            Return
                        End If
                        Dim row = schemaTable.Rows(i)

                        ' Existing children are renamed in place, keeping their positions. The
                        ' first schema column holds the column name.
                        If i < originalCount Then
                            DirectCast(Children(i), DataColumnSection).Name = row(0).ToString()
                        Else
                            Dim column As New DataColumnSection(Me)
                            column.Name = row(0).ToString()
                            AddChild(column, -1)
                        End If
                    Next

                    Using dbConnectionStore = Root.Lists.OpenConnection()
                        Using dbTransaction = dbConnectionStore.BeginTransaction()
                            Using dropTable = dbConnectionStore.CreateCommand()
                                ' Doubles any embedded double quotes so the Id stays a single
                                ' quoted identifier; an Id of a"b becomes "a""b".
                                dropTable.CommandText = "drop table if exists """ & Me.Id.Replace("""", """""") & """"
                                dropTable.ExecuteNonQuery()
                            End Using

                            VerifyTableExists(dbConnectionStore)

                            Using insertCommand = Me.CreateInsertCommand(dbConnectionStore)
                                ' Rows stream from the open reader straight into the store.
                                ' Parameters are filled by position, so the insert command must
                                ' list them in result-column order.
                                While reader.Read()
                                    If (cancellationToken.IsCancellationRequested) Then
                                        ' Returning here skips Commit, so neither the drop nor any
                                        ' rows inserted so far are committed.
                                        Return
                                    End If
                                    For i = 0 To reader.FieldCount - 1
                                        Dim parameter = DirectCast(insertCommand.Parameters(i), IDbDataParameter)
                                        If reader.IsDBNull(i) Then
                                            parameter.Value = Nothing
                                        Else
                                            ' Every non-null value is stored as its string form,
                                            ' and a null is stored as Nothing.
                                            parameter.Value = reader.GetValue(i).ToString()
                                        End If
                                    Next

                                    insertCommand.ExecuteNonQuery()
                                End While
                            End Using

                            dbTransaction.Commit()
                        End Using
                    End Using

                End Using
            End Using
        End Using

    End Sub

    Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
        Get
            Return DragDropBehavior.CanBeCopied
        End Get
    End Property

#End Region

End Class
End Namespace
