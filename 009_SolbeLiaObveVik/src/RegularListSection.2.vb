' Represents one user list stored in the profile XML and moves its embedded legacy rows into a
' SQLite table. A new list builds a one-column List element and appends it under the first
' ProfileDataSource in the profile's Lists. A list read from existing XML wraps that element
' without moving it. ParseLegacyData clears the table, inserts one database row per LegacyDataRow,
' and then drops the legacy XML so later calls do nothing.
Imports System.Data.SQLite
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
    Public Class RegularListSection
        Inherits ListSection

        Public Sub New(parent As RegularListsSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)

        End Sub

        Public Sub New(parent As ProfileSection)
            MyBase.New(parent)

            ' First() throws if Lists has no ProfileDataSource child, so a new list cannot be
            ' created without one.
            Dim lists As XElement = Root.Profile.Lists

            Dim datalist = lists.Elements("{http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd}ProfileDataSource").First()

            datalist.Add(Element)

            CreateChildren()
        End Sub

        Public Sub New(parent As ProfileSection, e As XElement)
            MyBase.New(parent, e)
        End Sub

        Friend ReadOnly Property HasLegacyData As Boolean
            Get
                ' True when at least one LegacyDataRows block is still present, meaning
                ' ParseLegacyData has not yet consumed it.
                Return Element.Elements("{http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd}LegacyDataRows").Count > 0
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' A new list starts with the placeholder Id "TempId" and a single default column named
            ' "Column 1".
            Dim dataList = <cw:List Id="TempId" xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
                               <cw:Column Id="TempId" Name="Column 1"/>
                           </cw:List>

            Return dataList

        End Function

        Friend Sub ParseLegacyData(connection As SQLiteConnection)
            Dim legacyDataElement As XElement = Me.Element.Elements("{http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd}LegacyDataRows").FirstOrDefault()

            ' Lists without legacy data are left alone, and the table is not touched.
            If legacyDataElement Is Nothing Then Return

            Try

                VerifyTableExists(connection)

                ' Existing table rows are deleted before the inserts, so the table ends up holding
                ' only the legacy rows.
                Using deleteCmd = Me.CreateDeleteCommand(connection, False)
                    deleteCmd.ExecuteNonQuery()
                End Using

                Using insertCmd = CreateInsertCommand(connection)
                    For Each rowElement As XElement In legacyDataElement.Elements("{http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd}LegacyDataRow")
                        Dim paramIndex As Integer = 0

                        ' Every parameter is reset to DBNull for each row, so a row with fewer
                        ' Data values than parameters stores nulls instead of the previous row's
                        ' values.
                        For i As Integer = 0 To insertCmd.Parameters.Count - 1
                            insertCmd.Parameters(i).Value = DBNull.Value
                        Next

                        For Each column As XElement In rowElement.Elements("{http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd}Data")
                            ' Data values beyond the parameter count are ignored.
                            If paramIndex >= insertCmd.Parameters.Count Then Exit For

                            Dim param As IDataParameter = insertCmd.Parameters(paramIndex)

                            param.Value = column.Value

                            paramIndex += 1
                        Next
                        insertCmd.ExecuteNonQuery()
                    Next
                End Using
                ' The legacy block is removed only after every insert succeeds; if anything
                ' throws, the exception propagates and the XML is kept.
                legacyDataElement.Remove()

            Catch ex As Exception
                Throw
            End Try
        End Sub

        Public Overrides ReadOnly Property DragDropBehavior As SolbeLia.ObveVik.DragDropBehavior
            Get
                Return SolbeLia.ObveVik.DragDropBehavior.CanBeCopied
            End Get
        End Property

    End Class
End Namespace
