#Region " Imports "

Imports System.Runtime.InteropServices

Imports SwDocumentMgr

Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.SolidWorks.Common

#End Region ' Imports

''' <summary>
''' Represents a SolidWorks Document.
''' </summary>
Partial Public Class Document
    Inherits Cad.Document

    ''' <summary>
    ''' As an iterator, nothing here runs, not even the connection, until the caller first
    ''' enumerates. Non-drawings yield an empty sequence.
    ''' </summary>
    Public Iterator Function GetRevisions() As IEnumerable(Of RevisionInfo)

        ' Check for implied opening of the document.
        If Me.Type = DocumentType.Drawing Then
            ' Reuses an already open document; otherwise one is opened on demand.
            If _document Is Nothing Then OpenConnection(False)

            ' Get the names of the revision tables in the document.
            ' Document manager is strict about input
            ' and output type.
            Dim tableNames = CType(_document.GetTableNames(
                SwDmTableType.swDmTableTypeRevision),
                Array
            ).
            Cast(Of String)

            ' We cannot generally know the table, so
            ' iterate through the tables looking for
            ' revisions until we find them.
            For Each tableName As String In tableNames
                Dim table = _document.GetTable(tableName)

                With table

                    Dim rowCount = .GetRowCount

                    ' Order rows.
                    Dim revisionRows As IEnumerable(Of Integer)

                    If .GetHeaderStyle = SwDmTableHeaderStyle.SwDmTableHeaderStyleTop Then
                        ' The header is row 0, so data starts at row 1. A header-only table
                        ' yields nothing.
                        revisionRows = Enumerable.Range(1, rowCount - 1)
                    Else
                        ' The header is the last row, so it is skipped and rows are read from
                        ' the one above it upward.
                        revisionRows = Enumerable.Range(0, rowCount - 1).Reverse
                    End If

                    ' In theory this is a revision table.
                    Dim columnCount = .GetColumnCount
                    For Each row As Integer In revisionRows
                        ' A new record per row; fields with no matching column keep their
                        ' defaults.
                        Dim r As New RevisionInfo

                        For column = 0 To columnCount - 1
                            Dim cellText = String.Empty
                            .GetCellText(row, column, cellText)

                            Select Case .GetColumnType(column)
                                Case SwDmColumnType.swDmColumnTypeDate
                                    r.DateCreated = cellText

                                Case SwDmColumnType.swDmColumnTypeRevision
                                    r.Name = cellText

                                Case SwDmColumnType.swDmColumnTypeUser
                                    r.UserName = cellText

                                Case SwDmColumnType.swDmColumnTypeDescription
                                    r.Description = cellText

                            End Select

                        Next

                        ' Every row of every revision table is yielded, in table order.
                        Yield r

                    Next

                End With

            Next

        End If

    End Function

End Class
