Imports SolbeLia.Cad
Imports SolbeLia.SolidWorks.Common
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Collections.Generic
Imports System.Linq
Imports CSSolidWorks = SolbeLia.SolidWorks
Imports InterfaceCad = SolbeLia.Interfaces.Cad
Namespace SolbeLia.SolidWorks.CadSession
    ''' <summary>
    ''' Revisions is an iterator, so nothing is read from the drawing until the caller enumerates
    ''' it. A missing or non-drawing document, or a sheet without a revision table, adds no entries.
    ''' </summary>
    Public Class Document
        Inherits SolbeLia.Cad.Document

        ' This override is used to retrieve revision data from the drawing document.
        Public Overrides Iterator Function Revisions() As System.Collections.Generic.IEnumerable(Of InterfaceCad.RevisionInfo)

            ' Initialized for readability.
            Dim revisionInfo As New InterfaceCad.RevisionInfo

            ' Make sure the native sessions is established and the native document is valid and it is a drawing.
            If _nativeDocument IsNot Nothing AndAlso _nativeDocument.GetType = swDocumentTypes_e.swDocDRAWING Then
                ' Cast the document Reference to a drawing document.
                Dim drawingDocument As DrawingDoc = CType(_nativeDocument, DrawingDoc)
                ' Iterate over sheet names
                For Each sheetName As String In CType(drawingDocument.GetSheetNames(), Array).Cast(Of String)()
                    ' Get reference to the sheet.
                    Dim sheet As Sheet = drawingDocument.Sheet(sheetName)
                    ' Reference to the RevisionTable
                    Dim revisionTable As RevisionTableAnnotation = sheet.RevisionTable
                    ' Verify that there is a revision table on this sheet
                    If revisionTable IsNot Nothing Then

                        ' Change reference to the combined type.
                        Dim annotation As TableAnnotation = CType(revisionTable, TableAnnotation)

                        ' Get row and column count.
                        Dim rowCount As Integer = annotation.RowCount
                        Dim columnCount As Integer = annotation.ColumnCount

                        ' Get the header style.
                        Dim headerStyle As swTableHeaderPosition_e = CType(annotation.GetHeaderStyle(), swTableHeaderPosition_e)

                        ' The row indexes chosen below always leave out the header row.
                        Dim rowCollection As IEnumerable(Of Integer)

                        ' The order of the remaining rows in the revision table depends on the header style on the sheet.
                        If headerStyle = swTableHeaderPosition_e.swTableHeader_Top Then
                            ' The header is row 0, so data starts at row 1. With 5 rows this
                            ' yields 1, 2, 3, 4.
                            rowCollection = Enumerable.Range(1, rowCount - 1)
                        Else
                            ' The header is the last row, so it is left out and the rest are read
                            ' bottom-up. With 5 rows this yields 3, 2, 1, 0.
                            rowCollection = Enumerable.Range(0, rowCount - 1).Reverse()
                        End If

                        ' Retrieve data for the entries in the revision table.
                        For Each rowValue As Integer In rowCollection
                            ' Each row gets a fresh instance so that every yielded item stays
                            ' independent. Reusing one would let later rows overwrite items the
                            ' caller already holds.
                            revisionInfo = New InterfaceCad.RevisionInfo
                            For columnValue = 0 To columnCount - 1
                                ' Get text in the table for the current column.
                                Dim text As String = annotation.Text2(rowValue, columnValue, False)

                                ' Get column source.
                                Dim dataType As swTableColumnTypes_e = CType(annotation.GetColumnType3(columnValue, False, Nothing, Nothing), swTableColumnTypes_e)

                                ' Populate the class depending on the source of the current column.
                                Select Case dataType

                                    ' Columns of any other type are ignored, and a field with no
                                    ' matching column keeps its default value. If two columns
                                    ' share a type, the later column wins.
                                    Case swTableColumnTypes_e.swRevisionTableColumnType_Description
                                        revisionInfo.Description = text

                                    Case swTableColumnTypes_e.swRevisionTableColumnType_Revision
                                        revisionInfo.Name = text

                                    Case swTableColumnTypes_e.swRevisionTableColumnType_Date
                                        ' The date is kept as the cell text and is not parsed.
                                        revisionInfo.DateCreated = text

                                    Case swTableColumnTypes_e.swRevisionTableColumnType_Approved
                                        revisionInfo.UserName = text

                                End Select
                            Next

                            ' Ship a copy of the data currently in local memory.
                            Yield revisionInfo

                        Next

                    End If

                Next

            End If

        End Function
    End Class
End Namespace
