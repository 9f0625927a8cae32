' Reads two kinds of data from a document held through the SolidWorks Document Manager: the rows
' of a drawing's revision tables and the references recorded in the document's XML stream. Both
' members are iterators, so nothing is read until a caller enumerates them, and each value is
' yielded as soon as it is parsed. The revision-table reader opens a connection when none is held.
' The reference list yields nothing unless the document is already open.
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.SolidWorks.Common
Imports SolidWorks.Interop.swdocumentmgr

Partial Public Class Document
    Inherits SolbeLia.Cad.Document

    ''' <summary>
    ''' Yields nothing for documents that are not drawings; otherwise each data row of every
    ''' revision table becomes one RevisionInfo.
    ''' </summary>
    Public Overrides Iterator Function GetRevisionTable() As IEnumerable(Of RevisionInfo)
        If Me.Type = DocumentType.Drawing Then
            If _document Is Nothing Then OpenConnection(False)
            Dim tableNames As IEnumerable(Of String) = CType(_document.GetTableNames(SwDmTableType.swDmTableTypeRevision), Array).Cast(Of String)()

            For Each tableName In tableNames
                Dim revTable = _document.GetTable(tableName)
                Dim rowCount = revTable.GetRowCount()
                Dim rows As IEnumerable(Of Integer)

                ' With a top header, row 0 is skipped. Otherwise the last row is treated as the
                ' header and skipped, and the rest are read bottom-up. With four rows, a top
                ' header gives rows 1, 2, 3 and a bottom header gives 2, 1, 0. A table that
                ' reports zero rows makes Enumerable.Range throw on the negative count.
                If revTable.GetHeaderStyle() = SwDmTableHeaderStyle.swDmTableHeaderStyleTop Then
                    rows = Enumerable.Range(1, rowCount - 1)
                Else
                    rows = Enumerable.Range(0, rowCount - 1).Reverse
                End If

                Dim columnCount = revTable.GetColumnCount

                For Each row As Integer In rows
                    ' Fields are filled by column type, not by position. Columns of other types
                    ' are ignored, and if two columns share a type, the rightmost one wins.
                    Dim revInfo As RevisionInfo = Nothing

                    For c As Integer = 0 To columnCount - 1
                        Dim val As String = String.Empty
                        revTable.GetCellText(row, c, val)
                        Select Case revTable.GetColumnType(c)
                            Case SwDmColumnType.swDmColumnTypeDate
                                revInfo.DateCreated = val
                                Continue For
                            Case SwDmColumnType.swDmColumnTypeRevision
                                revInfo.Name = val
                                Continue For
                            Case SwDmColumnType.swDmColumnTypeUser
                                revInfo.UserName = val
                                Continue For
                            Case SwDmColumnType.swDmColumnTypeDescription
                                revInfo.Description = val
                                Continue For
                        End Select
                    Next
                    Yield revInfo
                Next
            Next
        End If
    End Function

    ''' <summary>
    ''' The XML is written to a temporary file and then read forward-only by one reader in three
    ''' loops: find the current version, find its model, then read the references.
    ''' </summary>
    Public Overrides ReadOnly Iterator Property ReferencedDocuments As IEnumerable(Of String)
        Get
            If Not _document Is Nothing Then
                Dim tempListFile As String = System.IO.Path.GetTempFileName

                Try
                    'Get the file path information using the SolidWorks API.
                    Dim xmlError As SwDmXmlDataError
                    _document.GetXmlStream(tempListFile, xmlError)

                    ' Any error from GetXmlStream leaves the sequence empty, but the temporary
                    ' file is still deleted.
                    If xmlError = SwDmXmlDataError.swDmXmlDataErrorNone Then
                        'Extract the Referenced Paths.
                        Using xmlReader As  _
                            System.Xml.XmlReader = System.Xml.XmlReader.Create(tempListFile)

                            'The "id" attribute of the first swFile element identifies
                            'the current version of the model.
                            Dim CurrentVersionPathAsNumber As Integer? = Nothing
                            While xmlReader.Read
                                If xmlReader.IsStartElement AndAlso xmlReader.Name = "swFile" Then
                                    ' Integer.Parse throws if the first swFile element lacks a
                                    ' numeric id attribute.
                                    CurrentVersionPathAsNumber = Integer.Parse(xmlReader.GetAttribute("id"))
                                    Exit While
                                End If
                            End While

                            Dim readingReferences As Boolean = False
                            If CurrentVersionPathAsNumber.HasValue Then
                                While xmlReader.Read
                                    ' Stops at the swModel element whose swFileRef matches the
                                    ' current version, so the references are read from the
                                    ' elements that follow it.
                                    If xmlReader.IsStartElement AndAlso xmlReader.Name = "swModel" Then
                                        Dim CurrentModelPathIndexAsNumber As Integer = Integer.Parse(xmlReader.GetAttribute("swFileRef"))
                                        If CurrentModelPathIndexAsNumber = CurrentVersionPathAsNumber.Value Then
                                            readingReferences = True
                                            Exit While
                                        End If
                                    End If
                                End While
                            End If

                            'Check if currently reading References.
                            If readingReferences Then
                                'If the XML Parser is reading References (associated
                                'with the current version in the code above),
                                'then pass the file path along.
                                While xmlReader.Read
                                    ' Only start elements are tested, so closing tags are passed
                                    ' over, and the first start element not named swReference ends
                                    ' the list. Name and number are joined by a hyphen, so A and 3
                                    ' give A-3.
                                    If xmlReader.IsStartElement Then
                                        Dim elementName As String = xmlReader.Name
                                        If elementName <> "swReference" Then Exit While
                                        Dim revisionName = xmlReader.GetAttribute("swName")
                                        Dim revisionNumber = xmlReader.GetAttribute("swReferenceNumber")
                                        Dim key As String = String.Format("{0}-{1}", revisionName, revisionNumber)
                                        Yield key
                                    End If
                                End While
                            End If
                        End Using
                    End If

                Finally
                    ' This runs after Using has closed the reader. It also runs when a caller
                    ' stops enumerating early and the iterator is disposed.
                    System.IO.File.Delete(tempListFile)

                End Try
            End If
        End Get
    End Property
End Class
