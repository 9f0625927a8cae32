' Reads drawing revision tables and the document's reference list through the document manager
' connection held in `_document`, yielding results lazily. Revision rows are turned into
' `RevisionInfo` objects by mapping each column's type to a field, in an order set by the table's
' header position. References are found by exporting the document's XML to a temporary file and
' scanning it forward-only for the `swReference` entries that follow the model tied to the first
' `swFile`. Revision enumeration opens the connection if needed, but reference enumeration yields
' nothing unless `_document` is already set.
Partial Public Class Document
    Inherits SolbeLia.Cad.Document

#Region "Methods"

    ''' <summary>
    ''' Enumerates the revision information for the file.
    ''' </summary>
    Public Overrides Iterator Function EnumerateRevisionInfo() As IEnumerable(Of SolbeLia.Interfaces.Cad.RevisionInfo)
        ' Verify document type.
        If Me.Type = Interfaces.Cad.DocumentType.Drawing Then
            ' Ensure connection.
            If Me._document Is Nothing Then Me.OpenConnection(False)

            ' Retrieve the list of revision tables.
            Dim tableList As IEnumerable(Of String) = CType(Me._document.GetTableNames(Global.SolidWorks.Interop.swdocumentmgr.SwDmTableType.swDmTableTypeRevision), Array).Cast(Of String)()
            ' Every revision table in the drawing is read in turn, and all rows from all tables
            ' come out as one sequence.
            For Each tableName As String In tableList
                ' Retrieve the table.
                Dim revisionTable As Global.SolidWorks.Interop.swdocumentmgr.Table = Me._document.GetTable(tableName)

                ' Retrieve the dimensions of the table.
                Dim rowCount As Integer = revisionTable.GetRowCount()
                Dim iterationOrder As IEnumerable(Of Integer)
                If revisionTable.GetHeaderStyle() = Global.SolidWorks.Interop.swdocumentmgr.SwDmTableHeaderStyle.SwDmTableHeaderStyleTop Then
                    ' With the header on top, row 0 is skipped; for example, a rowCount of 4 gives
                    ' rows 1, 2 and 3.
                    iterationOrder = System.Linq.Enumerable.Range(1, rowCount - 1)
                Else
                    ' Otherwise rows 0 to rowCount-2 are read in reverse; for example, a rowCount
                    ' of 4 gives rows 2, 1 and 0, leaving out the last row.
                    iterationOrder = System.Linq.Enumerable.Reverse(System.Linq.Enumerable.Range(0, rowCount - 1))
                End If

                Dim columnCount As Integer = revisionTable.GetColumnCount()

                ' Iterate over revision information entries.
                For Each rowIndex In iterationOrder
                    ' Populate the revision information.
                    Dim info As New SolbeLia.Interfaces.Cad.RevisionInfo
                    Dim value As String
                    For columnIndex As Integer = 0 To columnCount - 1
                        ' Cleared before each cell so text from the previous column cannot be
                        ' assigned again if the read leaves it unchanged.
                        value = String.Empty
                        Call revisionTable.GetCellText(rowIndex, columnIndex, value)
                        ' Columns of any other type are ignored, and if two columns share a type,
                        ' the one to the right wins.
                        Select Case revisionTable.GetColumnType(columnIndex)
                            Case Global.SolidWorks.Interop.swdocumentmgr.SwDmColumnType.swDmColumnTypeDate
                                info.DateCreated = value
                            Case Global.SolidWorks.Interop.swdocumentmgr.SwDmColumnType.swDmColumnTypeRevision
                                info.Name = value
                            Case Global.SolidWorks.Interop.swdocumentmgr.SwDmColumnType.swDmColumnTypeUser
                                info.UserName = value
                            Case Global.SolidWorks.Interop.swdocumentmgr.SwDmColumnType.swDmColumnTypeDescription
                                info.Description = value
                        End Select
                    Next

                    ' Pass the revision information back.
                    Yield info
                Next
            Next
        End If
    End Function

    ''' <summary>
    ''' Enumerates the references contained by the document.
    ''' </summary>
    Public Overrides Iterator Function EnumerateReferences() As IEnumerable(Of String)
        ' Unlike revision enumeration, no connection is opened here, so a closed document yields
        ' no references.
        If Me._document IsNot Nothing Then
            ' The temporary file exists only for this scan and is removed in the Finally block.
            Dim tempPath As String = System.IO.Path.GetTempFileName()
            ' Finally also runs when a caller stops enumerating early and the iterator is
            ' disposed.
            Try
                ' Save the XML into the file.
                Dim errorCode As Global.SolidWorks.Interop.swdocumentmgr.SwDmXmlDataError
                Me._document.GetXmlStream(tempPath, errorCode)
                ' Any export error ends the enumeration without yielding anything.
                If errorCode = Global.SolidWorks.Interop.swdocumentmgr.SwDmXmlDataError.swDmXmlDataErrorNone Then
                    ' Load the file into the XML structure.
                    Using xmlReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(tempPath)
                        Dim swFileId As Integer?
                        While xmlReader.Read()
                            ' Retrieve the `id` of the first section.
                            If xmlReader.IsStartElement() AndAlso xmlReader.Name = "swFile" Then
                                ' Integer.Parse throws if the first `swFile` has no numeric `id`.
                                swFileId = Integer.Parse(xmlReader.GetAttribute("id"))
                                Exit While
                            End If
                        End While
                        Dim hasReferenceInformation As Boolean
                        If swFileId.HasValue Then
                            ' The reader keeps its position, so this search starts after the
                            ' `swFile` element and skips any `swModel` that points at a different
                            ' file.
                            While xmlReader.Read()
                                ' Find the first model reference if it exists.
                                If xmlReader.IsStartElement() AndAlso xmlReader.Name = "swModel" Then
                                    ' Store the model reference.
                                    Dim swFileRef As Integer = Integer.Parse(xmlReader.GetAttribute("swFileRef"))
                                    If swFileRef = swFileId.Value Then
                                        hasReferenceInformation = True
                                        Exit While
                                    End If
                                End If
                            End While
                        End If

                        ' Verify the file contains reference information.
                        If hasReferenceInformation Then
                            ' References are taken only from the elements right after the matching
                            ' `swModel`.
                            While xmlReader.Read()
                                ' Evaluate the current element.
                                If xmlReader.IsStartElement() Then
                                    Select Case xmlReader.Name
                                        ' Store the reference information.
                                        Case "swReference"
                                            Dim referencePath As String = xmlReader.GetAttribute("swName")
                                            Dim referenceId As String = xmlReader.GetAttribute("swReferenceNumber")
                                            ' For example, `swName` "A" with `swReferenceNumber`
                                            ' "2" gives "A-2".
                                            Dim reference As String = String.Format("{0}-{1}", referencePath, referenceId)
                                            Yield reference
                                        Case Else
                                            ' The first start element with any other name ends the
                                            ' reference list.
                                            Exit While
                                    End Select
                                End If
                            End While
                        End If
                    End Using
                End If
            Finally
                ' Delete the temporary file.
                System.IO.File.Delete(tempPath)
            End Try
        End If
    End Function

#End Region

End Class
