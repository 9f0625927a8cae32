Imports System.IO
Imports DocumentFormat.OpenXml.Packaging
Imports Xdr = DocumentFormat.OpenXml.Drawing.Spreadsheet
Imports A = DocumentFormat.OpenXml.Drawing
Imports Spreadsheet = DocumentFormat.OpenXml.Spreadsheet

Namespace SolbeLia.ObveVik

    Partial Public Class ExcelExport

        ''' <summary>
        ''' Puts the picture into the worksheet with its top left corner in the target cell, scaled
        ''' to imageHeight pixels (its own height when zero or less). With resizeCell the row and
        ''' column are made big enough for it, margin times its size.
        ''' </summary>
        Private Sub InsertImageInCell(wbPart As WorkbookPart, target As TargetRange, worksheetName As String, imageBytes As Byte(), imageHeight As Integer, margin As Double, resizeCell As Boolean)
            Dim sheetPart = GetWorksheetByName(wbPart, If(String.IsNullOrEmpty(target.WorksheetName), worksheetName, target.WorksheetName))
            If sheetPart Is Nothing OrElse imageBytes Is Nothing OrElse imageBytes.Length = 0 Then Return

            Using stream As New MemoryStream(imageBytes), bitmap As New System.Drawing.Bitmap(stream)
                Dim height = If(imageHeight > 0, imageHeight, bitmap.Height)
                Dim width = CInt(Math.Round(bitmap.Width * height / CDbl(bitmap.Height)))

                Dim drawingsPart = sheetPart.DrawingsPart
                If drawingsPart Is Nothing Then
                    drawingsPart = sheetPart.AddNewPart(Of DrawingsPart)()
                    drawingsPart.WorksheetDrawing = New Xdr.WorksheetDrawing()
                    sheetPart.Worksheet.Append(New Spreadsheet.Drawing() With {.Id = sheetPart.GetIdOfPart(drawingsPart)})
                End If

                Dim imagePart = drawingsPart.AddImagePart(GetImagePartTypeByBitmap(bitmap))
                stream.Position = 0
                imagePart.FeedData(stream)

                ' 9525 EMU to a pixel at 96 dpi.
                Dim widthEmu = CLng(width) * 9525L
                Dim heightEmu = CLng(height) * 9525L
                Dim pictureId = CUInt(drawingsPart.WorksheetDrawing.ChildElements.Count + 1)
                Dim anchor As New Xdr.OneCellAnchor(
                    New Xdr.FromMarker(
                        New Xdr.ColumnId((target.Address.ColumnIndex - 1UI).ToString()),
                        New Xdr.ColumnOffset("0"),
                        New Xdr.RowId((target.Address.RowNumber - 1UI).ToString()),
                        New Xdr.RowOffset("0")),
                    New Xdr.Extent() With {.Cx = widthEmu, .Cy = heightEmu},
                    New Xdr.Picture(
                        New Xdr.NonVisualPictureProperties(
                            New Xdr.NonVisualDrawingProperties() With {.Id = pictureId, .Name = "Picture " & pictureId},
                            New Xdr.NonVisualPictureDrawingProperties(New A.PictureLocks() With {.NoChangeAspect = True})),
                        New Xdr.BlipFill(
                            New A.Blip() With {.Embed = drawingsPart.GetIdOfPart(imagePart)},
                            New A.Stretch(New A.FillRectangle())),
                        New Xdr.ShapeProperties(
                            New A.Transform2D(New A.Offset() With {.X = 0, .Y = 0}, New A.Extents() With {.Cx = widthEmu, .Cy = heightEmu}),
                            New A.PresetGeometry(New A.AdjustValueList()) With {.Preset = A.ShapeTypeValues.Rectangle})),
                    New Xdr.ClientData())
                drawingsPart.WorksheetDrawing.Append(anchor)
                drawingsPart.WorksheetDrawing.Save()

                If resizeCell Then
                    ' Row heights are in points (3/4 of a pixel), column widths in characters of
                    ' about 7 pixels. A cell is only ever made bigger.
                    Dim row = GetRow(sheetPart, target.Address.RowNumber)
                    Dim rowHeight = height * 0.75 * margin
                    If row.Height Is Nothing OrElse row.Height.Value < rowHeight Then
                        row.Height = rowHeight
                        row.CustomHeight = True
                    End If
                    Dim column = GetColumn(sheetPart, target.Address.ColumnIndex)
                    Dim columnWidth = width / 7.0 * margin
                    If column.Width Is Nothing OrElse column.Width.Value < columnWidth Then
                        column.Width = columnWidth
                        column.CustomWidth = True
                    End If
                End If
                sheetPart.Worksheet.Save()
            End Using
        End Sub

    End Class

End Namespace
