' Reads the revision tables of a drawing document and yields one RevisionInfo per revision row,
' sheet by sheet. It walks each sheet's revision table, picks the data rows according to where the
' header sits, and fills fields from cells by column type.
Imports System.Collections.Generic
Imports System.Linq
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
  Partial Public Class Document
    Inherits SolbeLia.Cad.Document

    Friend Overrides Iterator Function GetRevisionData() As IEnumerable(Of RevisionInfo)
      Try
        ' Only drawings carry revision tables, so any other document type, or no document, yields
        ' an empty sequence.
        If _nativeDocument IsNot Nothing AndAlso _nativeDocument.GetType() = swDocumentTypes_e.swDocDRAWING Then
          Dim drawing = DirectCast(_nativeDocument, DrawingDoc)
          Dim sheetNames = drawing.GetSheetNames().Cast(Of String)()

          For Each sheetName In sheetNames
            Dim sheet = drawing.Sheet(sheetName)
            Dim revisionTableFeature = sheet.RevisionTable
            ' Sheets without a revision table are skipped.
            If revisionTableFeature Is Nothing Then Continue For
            Dim revisionTable = CType(revisionTableFeature, TableAnnotation)
            Dim revisionRowCount = revisionTable.RowCount
            Dim revisionColumnCount = revisionTable.ColumnCount
            Dim headerPosition As swTableHeaderPosition_e = revisionTable.GetHeaderStyle()
            Dim rangeValues As IEnumerable(Of Integer)

            ' With RowCount 4 and the header on top, rows 1, 2 and 3 are read; with it at the
            ' bottom, rows 2, 1 and 0 are read, skipping header row 3.
            If headerPosition = swTableHeaderPosition_e.swTableHeader_Top Then
              'Start from the second row and work down the range of rows.
              rangeValues = Enumerable.Range(start:=1,
                                             count:=revisionRowCount - 1)

            Else
              'The header is at the bottom, so the rows are read in reverse order.
              rangeValues = Enumerable.Range(0,
                                             revisionRowCount - 1).Reverse
            End If

            For Each rowIndex In rangeValues
              ' A fresh object per row, so fields with no matching column keep their defaults.
              Dim rowData As New RevisionInfo()

              For columnIndex As Integer = 0 To revisionColumnCount - 1
                Dim text = revisionTable.Text2(rowIndex, columnIndex, False)
                Dim annotations As Object = Nothing
                Dim isCustomProperty As Boolean
                Dim cellType As swTableColumnTypes_e = revisionTable.GetColumnType3(columnIndex, False, annotations, isCustomProperty)

                ' Columns whose type matches none of these cases are ignored.
                Select Case cellType
                  Case CType(304, swTableColumnTypes_e)
                    rowData.DateCreated = text
                  Case CType(303, swTableColumnTypes_e)
                    rowData.Description = text
                  Case CType(302, swTableColumnTypes_e)
                    rowData.Name = text
                  Case CType(305, swTableColumnTypes_e)
                    rowData.UserName = text
                End Select
              Next columnIndex

              ' Rows are produced lazily, so the drawing is read only as the caller enumerates.
              Yield rowData
            Next rowIndex
          Next sheetName
        End If
      Catch ex As Exception
        ' Rethrowing keeps the original stack trace; errors surface during enumeration.
        Throw
      End Try
    End Function
  End Class
End Namespace
