' Writes grid items into an .xlsx workbook with the Open XML SDK. The target is either a new
' one-sheet workbook or a copy of a template whose defined names place the table, a preview image
' and single top-level values. ExportItems drives the run: it resolves the output file and builds
' a SharedStringHelper over the workbook's shared string part. It then turns range names or
' addresses into TargetRange values and writes header, top-level and item cells through
' InsertCellInWorkbook, which finds the sheet by name and keeps rows and cells in order.
' GetCellValueAndType turns values into cell contents, and GetCellStyleIndex turns background
' brushes into appended fill and cell-format records, cached in _cellStyles for the life of the
' instance. The shared string table and the workbook are saved only at the end of ExportItems,
' after all cells are written.
Imports System.Drawing.Imaging
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.IO
Imports System.Text.RegularExpressions

Namespace SolbeLia.ObveVik
    <CLSCompliant(False)>
    Partial Public Class ExcelExport
        Inherits Export

        ''' <summary>
        ''' Maps a style key to the cell-format index created for it. The key is the colour hex
        ''' alone or "hex@baseStyleIndex", so one colour on one base style adds only a single fill
        ''' and format per instance.
        ''' </summary>
        Private _cellStyles As Dictionary(Of String, UInteger) = New Dictionary(Of String, UInteger)

        Friend Sub New(grid As TableViewGridPresenter, section As ExportSection)
            MyBase.New(grid, section)
        End Sub

        ''' <summary>
        ''' Narrows the base section; the cast throws when the section is not an ExcelExportSection.
        ''' </summary>
        Public Shadows ReadOnly Property ExportSection As ExcelExportSection
            Get
                Return CType(MyBase.ExportSection, ExcelExportSection)
            End Get
        End Property

        Friend Overrides ReadOnly Property DefaultFileExtension As String
            Get
                Return ".xlsx"
            End Get
        End Property

        ''' <summary>
        ''' Three dialog filter entries, each a description and a pattern separated by "|", matching
        ''' the two extensions ValidateTargetRangeExists accepts for templates.
        ''' </summary>
        Public Overrides ReadOnly Property Filter As String
            Get
                Return "Excel files (*.xlsx)|*.xlsx|Excel Macro-enabled files (*.xlsm)|*.xlsm|All files (*.*)|*.*"
            End Get
        End Property

        ''' <summary>
        ''' Returns True for a bare address without a sheet name, since it needs no lookup, and
        ''' False when the text cannot be parsed. Otherwise it opens the template read-only and
        ''' looks for a defined name, or for the sheet of a sheet-qualified address, both compared
        ''' without case. Only the sheet is checked for addresses: "Sheet2!Z99" passes whenever
        ''' Sheet2 exists. A wrong extension or a missing file throws rather than returning False.
        ''' </summary>
        Public Shared Function ValidateTargetRangeExists(templatePath As String, rangeNameOrAddress As String) As Boolean
            'Parse the range name or address
            Dim target As TargetRange

            Try
                ' The one-argument constructor has no defined names, so a name is only marked as
                ' named here and the lookup is left to the template check below.
                target = New TargetRange(rangeNameOrAddress)
                If Not target.IsNamedRange And String.IsNullOrEmpty(target.WorksheetName) Then Return True
            Catch ex As InvalidOperationException
                Return False
            End Try

            'Check that the template file exists
            Select Case Path.GetExtension(templatePath).ToLower
                ' Both workbook extensions fall through to the checks below; the comparison uses
                ' the lower-cased extension, so ".XLSX" also passes.
                Case ".xlsx", ".xlsm"
                Case Else
                    Throw New InvalidOperationException("Template file is of incorrect file type.")
            End Select
            If Not File.Exists(templatePath) Then Throw New FileNotFoundException($"Template file not found: {templatePath}")

            'Load the template and validate the address
            Using document As SpreadsheetDocument = SpreadsheetDocument.Open(templatePath, False)
                Dim templatePart As WorkbookPart = document.WorkbookPart

                If target.IsNamedRange Then
                    Dim name = target.RangeName.ToLower

                    Dim names = templatePart.Workbook.DefinedNames
                    If names IsNot Nothing Then
                        For Each element As DefinedName In names
                            ' Names match without case, so "Total" finds a defined name "TOTAL".
                            If element.Name.Value.ToLower = name Then Return True
                        Next
                    End If
                Else
                    'Target is a sheet. Ensure it exists and the address is defined
                    Dim sheetName = target.WorksheetName.ToLower

                    For Each element As Sheet In templatePart.Workbook.Sheets
                        If element.Name.Value.ToLower = sheetName Then Return True
                    Next
                End If

            End Using

            ' Reached when no defined name or sheet matched.
            Return False
        End Function

        ''' <summary>
        ''' Returns the path of the written file. Order matters: the header row comes first, then
        ''' the preview image and top-level variables at their own ranges, then one row per item
        ''' below the header. The shared string table is saved before the workbook, and an exception
        ''' still disposes the document in Finally.
        ''' </summary>
        Protected Overrides Function ExportItems(token As Threading.CancellationToken, items As IEnumerable(Of TableViewItemPresenter), Optional useFileName As String = "") As String
            ' The base call receives an empty file name and its return value is discarded; the
            ' name used here is resolved below.
            MyBase.ExportItems(token, items, "")

            Dim templateFileName = ExportSection.TemplateFileName

            Dim fileName As String = useFileName
            If String.IsNullOrEmpty(useFileName) Then
                ' Without an explicit name, the path comes from the first item, so an empty item
                ' list throws from First.
                fileName = FullPath(items.First)
                If Me.ExportSection.PromptForFileName Then
                    ' PromptForFileName switches to RootFullPath instead of the first item's path.
                    fileName = RootFullPath
                End If
            End If
            EnsurePath(fileName)

            Dim document As SpreadsheetDocument = Nothing
            Dim templatePart As WorkbookPart
            Dim firstSheetPart As WorksheetPart
            ' Case-insensitive, so a range name from the section finds the template's defined name
            ' whatever its casing; TargetRange looks names up here.
            Dim sheetDefinedNames As New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
            Dim sharedStringsPart As SharedStringTablePart
            Dim worksheetName As String

            Try
            If String.IsNullOrEmpty(templateFileName) Then
                'Create a new workbook
                document = SpreadsheetDocument.Create(fileName, SpreadsheetDocumentType.Workbook)

                ' A new workbook gets the minimum parts: the workbook, one worksheet with empty
                ' SheetData, a shared string part and a sheet list.
                templatePart = document.AddWorkbookPart()
                templatePart.Workbook = New Workbook

                firstSheetPart = templatePart.AddNewPart(Of WorksheetPart)()
                Dim newSheetData As SheetData = New SheetData
                sharedStringsPart = templatePart.AddNewPart(Of SharedStringTablePart)

                firstSheetPart.Worksheet = New Worksheet(newSheetData)

                Dim sheetList As Sheets = templatePart.Workbook.AppendChild(Of Sheets)(New Sheets)

                ' The single sheet is named after the parent table section's display name, and
                ' that name is the default sheet for every target without one.
                worksheetName = ExportSection.FindParent(Of ItemTableSection).DisplayName
                ' The sheet entry points at the worksheet part through its relationship id;
                ' SheetId 1 is the only sheet.
                Dim newSheet As Sheet = New Sheet() With {.Id = document.WorkbookPart.GetIdOfPart(firstSheetPart), .SheetId = 1, .Name = worksheetName}
                sheetList.Append(newSheet)
            Else
                'Open an existing workbook
                If Not Path.IsPathRooted(templateFileName) Then templateFileName = Path.GetDirectoryName(Me.Table.Mode.Application.Profile.FullPath) & Path.DirectorySeparatorChar & templateFileName
                If Not File.Exists(templateFileName) Then
                    Throw New FileNotFoundException($"Template file does not exist: {templateFileName}")
                End If

                'Copy the template to the output file
                File.Copy(templateFileName, fileName, True)
                Dim templateInfo As FileInfo = New FileInfo(fileName)
                ' File.Copy carries over the read-only attribute, which would make the writable
                ' Open below fail.
                templateInfo.IsReadOnly = False

                document = SpreadsheetDocument.Open(fileName, True)
                templatePart = document.WorkbookPart

                ' The first sheet listed in the workbook becomes the default sheet for targets
                ' that give no sheet name.
                worksheetName = CType(templatePart.Workbook.Sheets.First, Sheet).Name
                firstSheetPart = templatePart.WorksheetParts.FirstOrDefault()
                ' Templates without text cells may lack a shared string part; one is added so
                ' SharedStringHelper and the final save always have a table.
                If templatePart.SharedStringTablePart Is Nothing Then
                    sharedStringsPart = templatePart.AddNewPart(Of SharedStringTablePart)
                Else
                    sharedStringsPart = templatePart.SharedStringTablePart
                End If

                'Read in the defined names
                Dim names As DefinedNames = templatePart.Workbook.DefinedNames
                If names IsNot Nothing Then
                    For Each currentName As DefinedName In names
                        ' The name's text is its reference formula, such as "Sheet1!$B$3". A name
                        ' defined twice, for example once per sheet scope, keeps its first reference.
                        If Not sheetDefinedNames.ContainsKey(currentName.Name) Then sheetDefinedNames.Add(currentName.Name, currentName.Text)
                    Next
                End If
            End If

            ' Reads the existing strings first, so new ids continue after the template's own
            ' entries.
            Dim sharedStrings As New SharedStringHelper(sharedStringsPart)
            Dim currentRange As TargetRange

            'Locate the table's top left cell
            If Not String.IsNullOrEmpty(ExportSection.TableRangeName) Then
                currentRange = New TargetRange(sheetDefinedNames, ExportSection.TableRangeName, worksheetName)
            Else
                ' Without a configured table range, the table starts at A1 of the default sheet.
                currentRange = New TargetRange(sheetDefinedNames, "A1", worksheetName)
            End If

            'Extract the column names, getters
            Dim columnNames As IEnumerable(Of String) = Me.Columns.Select(Function(c) c.ColumnName)
            ' One getter per column, in column order. A getter yields Nothing for items that lack
            ' the column, and the row loop writes that as an empty, styled cell.
            Dim headers As IEnumerable(Of Func(Of ItemItemPresenter, Object)) = Me.Columns.Select(Of Func(Of ItemItemPresenter, Object))(Function(c) Function(ip As ItemItemPresenter) If(c.HasColumn(ip), c.Getter(ip), Nothing))
            ' Background getters run parallel to the value getters, index for index.
            Dim backgrounds As IEnumerable(Of Func(Of ItemItemPresenter, System.Windows.Media.Brush)) = Me.Columns.Select(Of Func(Of ItemItemPresenter, System.Windows.Media.Brush))(Function(c) Function(ip As ItemItemPresenter) If(c.HasColumn(ip), ip.CellBackgroundColor(c.VariableId), Nothing))

            'Setup helpers to calculate positions
            Dim topLeft As TargetRange = currentRange
            Dim topLeftNoHeader As TargetRange = currentRange

            If Not ExportSection.ExcludeHeaderRow Then
                'Insert the headers
                Dim insertTo = currentRange
                ' Headers go left to right from the table's top-left cell, each stored as a shared
                ' string since GetCellValueAndType treats a String as text.
                For Each header As String In columnNames
                    Dim headerCell = InsertCellInWorkbook(templatePart, insertTo)
                    Dim valueAndType = GetCellValueAndType(sharedStrings, header)
                    headerCell.CellValue = valueAndType.Value
                    headerCell.DataType = valueAndType.ValueType
                    insertTo = insertTo.Offset(0, 1)
                Next
                ' Item rows start one row below the headers; with ExcludeHeaderRow they start on
                ' the table's first row.
                currentRange = currentRange.Offset(1, 0)
            End If

            'Create image if needed
            Dim topLevelBom As VariableSource = CType(Table, ItemGridPresenter).CurrentRoot
            Dim topLevelItem As ItemItemPresenter = items.Cast(Of ItemItemPresenter).Where(Function(ip) ip.Item.BomRow Is topLevelBom).FirstOrDefault

            If topLevelItem IsNot Nothing Then topLevelBom = topLevelItem.Item

            If Not String.IsNullOrEmpty(ExportSection.TopLevelPreviewRangeName) Then
                Dim previewBytes As Byte() = Nothing

                If topLevelItem IsNot Nothing Then
                    previewBytes = topLevelItem.GetPreviewBitmapBytes
                Else
                    ' Without a matching item, the root itself must be a BomRow; the cast throws
                    ' otherwise.
                    previewBytes = CType(topLevelBom, BomRow).GetPreviewBitmapBytes
                End If

                ' No bytes means no preview, and the template's range is left as it is.
                If previewBytes IsNot Nothing Then
                    Dim imageTarget As New TargetRange(sheetDefinedNames, ExportSection.TopLevelPreviewRangeName, worksheetName)
                    InsertImageInCell(templatePart, imageTarget, worksheetName, previewBytes, ExportSection.TopLevelPreviewImageHeight, 1.1, False)
                End If
            End If

            'Add any top level variables
            Dim topLevelVariables = ExportSection.TopLevelVariables.FindChildren(Of ExcelTopLevelVariableTargetRangeSection)()
            ' Only entries with both a variable and a range name are written, and a Nothing value
            ' leaves the template cell untouched. Each value lands in exactly one cell, at its
            ' range's top-left address.
            If topLevelVariables.Count > 0 Then
                For Each rangeConfig In topLevelVariables
                    If rangeConfig.Variable IsNot Nothing And Not String.IsNullOrEmpty(rangeConfig.RangeName) Then
                        Dim topLevelValue = topLevelBom.Variable(rangeConfig.Variable.Id)

                        If topLevelValue IsNot Nothing Then
                            Dim target As New TargetRange(sheetDefinedNames, rangeConfig.RangeName, worksheetName)
                            Dim addedCell = InsertCellInWorkbook(templatePart, target)
                            Dim valueAndType = GetCellValueAndType(sharedStrings, topLevelValue)
                            addedCell.CellValue = valueAndType.Value
                            addedCell.DataType = valueAndType.ValueType
                        End If
                    End If
                Next
            End If

            'Add all item rows
            Dim jobEngine As New AsyncJobEngine
            jobEngine.Threads = Environment.ProcessorCount

            Dim imageHeight = Me.ExportSection.PreviewImageHeight
            'Don't skip any row if we don't insert the top level (the summary row)
            Dim skipTopLevelRow As Boolean = Not Me.ExportSection.FindParent(Of ItemTableSection).Flatten And Me.ExportSection.ExcludeTopLevelRow

            For Each item As ItemItemPresenter In items
                ' The flag is cleared on first use, so only the first item, the top-level row, is
                ' skipped. With NoStructure only one row is ever written, so skipping that row
                ' writes none and the loop ends.
                If skipTopLevelRow Then
                    skipTopLevelRow = False
                    If Not Me.ExportSection.NoStructure Then Continue For Else Exit For
                End If

                'Insert all of the top level stuff
                Dim cellRange = currentRange
                Dim formulaTopLeft = topLeft

                For i = 0 To headers.Count - 1
                    Dim header = headers(i)
                    Dim backgroundGetter = backgrounds(i)
                    Dim h As System.Windows.Media.Brush = Nothing
                    Dim v As Object = Nothing

                    ' A failing getter is reported and its column left blank; the positions still
                    ' advance so later values stay under their headers.
                    Try
                        v = header(item)
                    Catch ex As Exception
                        Table.Mode.Application.SubmitError(Me, "Failed to read variable value: {0}", ex.Message)
                        cellRange = cellRange.Offset(0, 1)
                        formulaTopLeft = formulaTopLeft.Offset(0, 1)
                        Continue For
                    End Try

                    Try
                        h = backgroundGetter(item)
                    Catch ex As Exception
                        Table.Mode.Application.SubmitError(Me, "Failed to read cell color: {0}", ex.Message)
                        cellRange = cellRange.Offset(0, 1)
                        formulaTopLeft = formulaTopLeft.Offset(0, 1)
                        Continue For
                    End Try

                    ' An empty value still gets a cell, so the row keeps the column's style or
                    ' background.
                    If v Is Nothing Then
                        'Error or like BOM or a VL with no image. Insert a cell
                        Dim newCell = InsertCellInWorkbook(templatePart, cellRange)
                        If h Is Nothing Then
                            'Copy down the top cell
                            Dim sampleCell = GetCellInWorkbook(templatePart, formulaTopLeft)
                            ' Copying the style index reuses the template's formatting, e.g. a top
                            ' cell with StyleIndex 4 makes every cell below it use format 4.
                            If sampleCell IsNot Nothing AndAlso sampleCell.StyleIndex IsNot Nothing AndAlso sampleCell.StyleIndex.HasValue Then
                                newCell.StyleIndex = sampleCell.StyleIndex.Value
                            End If
                        Else
                            'Style the cell background
                            Dim cellStyle = GetCellStyleIndex(templatePart, h, formulaTopLeft)
                            If cellStyle.HasValue Then
                                newCell.StyleIndex = cellStyle.Value
                            End If
                        End If
                    Else
                        ' Byte arrays are image data and become a picture at the cell instead of a
                        ' cell value.
                        If TypeOf v Is Byte() Then
                            'Insert image
                            Using New Library.Diagnostics.TimeMeasure("Insert image in workbook")
                                InsertImageInCell(templatePart, cellRange, worksheetName, v, imageHeight, 1.1, True)
                            End Using
                        Else
                            'Insert cell
                            Dim newCell = InsertCellInWorkbook(templatePart, cellRange)
                            If h Is Nothing Then
                                'Copy down the top cell
                                Dim sampleCell = GetCellInWorkbook(templatePart, formulaTopLeft)
                                If sampleCell IsNot Nothing AndAlso sampleCell.StyleIndex IsNot Nothing AndAlso sampleCell.StyleIndex.HasValue Then
                                    newCell.StyleIndex = sampleCell.StyleIndex.Value
                                End If
                            Else
                                'Style the cell background
                                Dim cellStyle = GetCellStyleIndex(templatePart, h, formulaTopLeft)
                                If cellStyle.HasValue Then
                                    newCell.StyleIndex = cellStyle.Value
                                End If
                            End If

                            ' Value and type are set after the style, so the cell carries all
                            ' three; GetCellValueAndType decides between an inline value and a
                            ' shared string index.
                            Dim valueAndType = GetCellValueAndType(sharedStrings, v)

                            newCell.CellValue = valueAndType.Value
                            newCell.DataType = valueAndType.ValueType
                        End If
                    End If

                    'New column
                    cellRange = cellRange.Offset(0, 1)
                    formulaTopLeft = formulaTopLeft.Offset(0, 1)
                Next

                'Next Row
                currentRange = currentRange.Offset(1, 0)

                ' NoStructure exports only the first written item.
                If Me.ExportSection.NoStructure Then
                    Exit For
                End If
            Next

            'Save and close
            templatePart.SharedStringTablePart.SharedStringTable.Save()

            templatePart.Workbook.Save()
            document.Close()
            document.Dispose()

            Return fileName
            Finally
                If document IsNot Nothing Then document.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Returns the index of a cell format with a solid fill in the brush's colour, based on the
        ''' style source cell's format when it has one. For a solid colour brush, ToString gives
        ''' "#AARRGGBB", so "#FFFF0000" becomes the ARGB value "FFFF0000" that the fill's Rgb holds.
        ''' The first request for a key appends one fill and one format to the stylesheet; later
        ''' requests return the cached index.
        ''' </summary>
        Private Function GetCellStyleIndex(wbPart As WorkbookPart, background As System.Windows.Media.Brush, copyStyleFrom As TargetRange) As UInteger?
            Dim hex = background.ToString.Replace("#", "")
            Dim tmplCell = GetCellInWorkbook(wbPart, copyStyleFrom)

            ' The key includes the base style, so the same colour over two base formats gets two
            ' formats: "FFFF0000" alone, or "FFFF0000@3" over format 3.
            Dim styleKey = hex
            If tmplCell IsNot Nothing AndAlso tmplCell.StyleIndex IsNot Nothing AndAlso tmplCell.StyleIndex.HasValue Then
                styleKey = String.Format("{0}@{1}", hex, tmplCell.StyleIndex.Value)
            End If

            If _cellStyles.ContainsKey(styleKey) Then
                Return _cellStyles(styleKey)
            Else
                Dim workbookStyles As WorkbookStylesPart = wbPart.GetPartsOfType(Of WorkbookStylesPart).FirstOrDefault
                Dim sheetStyles As Stylesheet

                ' A workbook without a styles part gets a minimal stylesheet. It holds one font,
                ' the none and gray125 fills that spreadsheet readers expect at positions 0 and 1,
                ' one default cell format and one empty border.
                If workbookStyles Is Nothing Then
                    workbookStyles = wbPart.AddNewPart(Of WorkbookStylesPart)
                    sheetStyles = New Stylesheet
                    workbookStyles.Stylesheet = sheetStyles

                    Dim defaultFont As New Spreadsheet.Font({
                        New FontSize() With {.Val = 10},
                        New Spreadsheet.FontFamily() With {.Val = 2}, 'Swiss
                        New FontName() With {.Val = "Calibri"}})

                    sheetStyles.Fonts = New Fonts(defaultFont)

                    'Fills
                    Dim fill0 As New Fill(New PatternFill() With {.PatternType = PatternValues.None})
                    Dim fill1 As New Fill(New PatternFill() With {.PatternType = PatternValues.Gray125})

                    sheetStyles.Fills = New Fills(fill0, fill1)

                    'Cell format (this is what we actually use for cells :-))
                    'Actually has nothing to do with backgrounds (inherited later by set)
                    Dim defaultFormat As New CellFormat() With {
                            .BorderId = 0,
                            .FillId = 0,
                            .FontId = 0,
                            .NumberFormatId = 0,
                            .FormatId = 0
                    }
                    sheetStyles.CellFormats = New CellFormats(defaultFormat)

                    sheetStyles.Borders = New Borders(New Border({New LeftBorder, New RightBorder, New TopBorder, New BottomBorder, New DiagonalBorder})) With {.Count = 1}
                Else
                    sheetStyles = workbookStyles.Stylesheet
                End If

                'Create the style
                Dim newFill = New PatternFill
                ' A solid pattern fill displays its foreground colour, so the brush colour goes
                ' there.
                newFill.ForegroundColor = New ForegroundColor With {.Rgb = New HexBinaryValue With {.Value = hex}}
                newFill.BackgroundColor = New BackgroundColor With {.Indexed = 64}
                newFill.PatternType = PatternValues.Solid

                sheetStyles.Fills.Append(New Fill(newFill))
                ' Fill ids are positions in the Fills list. With one PatternFill per fill, the
                ' count after appending gives the new id: the two default fills plus this one make
                ' 3, so the id is 2. The Count attribute is updated to match.
                Dim fillCount = sheetStyles.Fills.Descendants(Of PatternFill).Count
                sheetStyles.Fills.Count = fillCount
                Dim fillId As UInteger = fillCount - 1

                'Cell format (this is what we actually use for cells :-))
                Dim newFormat As CellFormat
                If tmplCell IsNot Nothing AndAlso tmplCell.StyleIndex IsNot Nothing AndAlso tmplCell.StyleIndex.HasValue Then
                    ' The source cell's style index is a position in CellFormats, so the base
                    ' format is found by position and deep-cloned, leaving the original untouched
                    ' for cells that still use it.
                    newFormat = sheetStyles.CellFormats.Descendants(Of CellFormat).ToArray()(tmplCell.StyleIndex.Value)
                    newFormat = CType(newFormat.CloneNode(True), CellFormat)
                    newFormat.FillId = fillId
                    newFormat.ApplyFill = True
                Else
                    ' Without a source format, the new format uses the default font, border and
                    ' number format with only the fill set.
                    newFormat = New CellFormat() With {
                        .BorderId = 0,
                        .FontId = 0,
                        .FillId = fillId,
                        .ApplyFill = True,
                        .NumberFormatId = 0,
                        .FormatId = 0
                        }
                End If

                sheetStyles.CellFormats.AppendChild(newFormat)

                ' The appended format's index is its position, e.g. 6 formats after appending give
                ' index 5, which is the value StyleIndex refers to.
                Dim formatCount = sheetStyles.CellFormats.Descendants(Of CellFormat).Count
                sheetStyles.CellFormats.Count = formatCount
                Dim formatIndex As UInteger = formatCount - 1

                ' Cached only once the stylesheet holds the new format; the save writes the styles
                ' part.
                _cellStyles(styleKey) = formatIndex
                sheetStyles.Save()

                Return formatIndex
            End If
        End Function

        ''' <summary>
        ''' Maps the bitmap's stored format to the matching image part type; any format not listed
        ''' throws InvalidOperationException.
        ''' </summary>
        Private Function GetImagePartTypeByBitmap(bm As System.Drawing.Bitmap) As ImagePartType
            Dim imgFormat = bm.RawFormat

            Select Case True
                Case ImageFormat.Bmp.Equals(imgFormat) : Return ImagePartType.Bmp
                Case ImageFormat.Gif.Equals(imgFormat) : Return ImagePartType.Gif
                Case ImageFormat.Png.Equals(imgFormat) : Return ImagePartType.Png
                Case ImageFormat.Tiff.Equals(imgFormat) : Return ImagePartType.Tiff
                Case ImageFormat.Icon.Equals(imgFormat) : Return ImagePartType.Icon
                Case ImageFormat.Jpeg.Equals(imgFormat) : Return ImagePartType.Jpeg
                Case ImageFormat.Emf.Equals(imgFormat) : Return ImagePartType.Emf
                Case ImageFormat.Wmf.Equals(imgFormat) : Return ImagePartType.Wmf
                Case Else : Throw New InvalidOperationException("Invalid image format.")
            End Select
        End Function

        Private Function GetWorksheetByName(wbPart As WorkbookPart, name As String) As WorksheetPart
            ' The sheet name is matched without regard to case. Nothing is returned when no sheet
            ' matches.
            Dim targetSheet = CType(wbPart.Workbook.Sheets.Where(Function(s) String.Equals(DirectCast(s, Sheet).Name.Value, name, StringComparison.CurrentCultureIgnoreCase)).Select(Function(s) s).FirstOrDefault, Sheet)

            If targetSheet Is Nothing Then
                Return Nothing
            Else
                ' The sheet's Id is the relationship id of its worksheet part, which GetPartById
                ' resolves.
                Return CType(wbPart.GetPartById(targetSheet.Id), WorksheetPart)
            End If
        End Function

        ''' <summary>
        ''' Resolves the target's sheet by name and creates the cell if absent, returning the
        ''' existing cell otherwise.
        ''' </summary>
        Private Function InsertCellInWorkbook(wbPart As WorkbookPart, target As TargetRange) As Cell
            Dim sheetPart = GetWorksheetByName(wbPart, target.WorksheetName)
            Return InsertCellInWorksheet(sheetPart, target.Address)
        End Function

        ''' <summary>
        ''' Lookup only; returns Nothing when the row or cell does not exist yet.
        ''' </summary>
        Private Function GetCellInWorkbook(wbPart As WorkbookPart, target As TargetRange) As Cell
            Dim sheetPart = GetWorksheetByName(wbPart, target.WorksheetName)
            Return GetCellInWorksheet(sheetPart, target.Address)
        End Function

        ''' <summary>
        ''' Returns the column element that covers exactly this one column, adding it when missing.
        ''' A column element spanning a wider Min..Max range is not matched, so a separate
        ''' one-column element is appended.
        ''' </summary>
        Private Function GetColumn(sheetPart As WorksheetPart, columnIndex As UInteger) As Column
            Dim ws As Worksheet = sheetPart.Worksheet
            Dim columnList As Columns = ws.GetFirstChild(Of Columns)()
            If columnList Is Nothing Then
                columnList = New Columns
                Dim data As SheetData = ws.GetFirstChild(Of SheetData)()
                ' The cols element is placed before sheetData because the worksheet schema
                ' requires that order.
                sheetPart.Worksheet.InsertBefore(columnList, data)
            End If
            Dim found As Column = columnList.Descendants(Of Column).Where(Function(c) c.Min.Value = columnIndex And c.Max.Value = columnIndex).FirstOrDefault()
            If found Is Nothing Then
                found = New Column With {.Min = columnIndex, .Max = columnIndex}
                columnList.AppendChild(found)
            End If

            Return found
        End Function

        ''' <summary>
        ''' Finds the row with this index or appends a new one at the end of sheetData, without
        ''' sorting.
        ''' </summary>
        Private Function GetRow(sheetPart As WorksheetPart, rowIndex As UInteger) As Row
            Dim data As SheetData = sheetPart.Worksheet.GetFirstChild(Of SheetData)()

            Dim found As Row = (From r In data.Elements(Of Row)() Where r.RowIndex.Value = rowIndex).FirstOrDefault()

            If found Is Nothing Then
                found = New Row()
                found.RowIndex = rowIndex
                data.Append(found)
            End If

            Return found
        End Function

        ''' <summary>
        ''' Collects letters and digits separately, ignoring "$" and other characters, and reads the
        ''' letters as a base-26 number with A = 1. For example, "$AB$12" gives (28, 12), from 1 ×
        ''' 26 + 2. A text without digits fails in Integer.Parse.
        ''' </summary>
        Public Function ParseExcelAddress(address As String) As (Integer, Integer)
            Dim colPart As String = ""
            Dim rowPart As String = ""

            For Each c In address.ToUpper
                If Char.IsLetter(c) Then
                    colPart += c
                ElseIf Char.IsDigit(c) Then
                    rowPart += c
                End If
            Next

            ' Convert column string to number
            Dim colNumber As Integer = 0
            For Each ch In colPart
                colNumber = colNumber * 26 + (Asc(ch) - AscW("A"c) + 1)
            Next

            ' Convert row string to number
            Dim rowNumber As Integer = Integer.Parse(rowPart)

            Return (colNumber, rowNumber)
        End Function

        ''' <summary>
        ''' Inverse of ParseExcelAddress; subtracting 1 before each step makes the digits run 1 to
        ''' 26. For (28, 5), remainder 1 gives "B", then 27 \ 26 = 1 gives "A", so the result is
        ''' "AB5".
        ''' </summary>
        Public Function ExcelAddressFromTuple(column As Integer, row As Integer) As String
            Dim columnExt As String = ""
            Dim nextCol As Integer = column

            Do While nextCol > 0
                Dim remainder As Integer = (nextCol - 1) Mod 26
                columnExt = Chr(AscW("A"c) + remainder) & columnExt
                nextCol = (nextCol - 1) \ 26
            Loop

            Return String.Format("{0}{1}", columnExt, row)
        End Function

        ''' <summary>
        ''' Creates the cell at the address when absent, keeping rows and cells in ascending order
        ''' as spreadsheet readers require.
        ''' </summary>
        Private Function InsertCellInWorksheet(sheetPart As WorksheetPart, address As CellAddress) As Cell
            Dim ws As Worksheet = sheetPart.Worksheet
            Dim data As SheetData = ws.GetFirstChild(Of SheetData)()
            Dim cellReference As String = address.CellReference

            Dim targetRow As Row = data.Elements(Of Row).Where(Function(r) r.RowIndex.Value = address.RowNumber).FirstOrDefault

            ' A missing row is placed after the last row numbered below it, or first when there is
            ' none, e.g. row 7 goes after row 5 when rows 5 and 9 exist.
            If targetRow Is Nothing Then
                'Get the last row with a row number less than the target
                Dim indexOfLastRow = data.Elements(Of Row).Where(Function(r) r.RowIndex.Value < address.RowNumber).OrderBy(Function(r) r.RowIndex.Value).LastOrDefault
                targetRow = New Row()
                targetRow.RowIndex = address.RowNumber

                If indexOfLastRow Is Nothing Then
                    data.PrependChild(targetRow)
                Else
                    data.InsertAfter(targetRow, indexOfLastRow)
                End If
            End If

            'If there is no Cell in this row with the given address then insert it
            Dim targetIndex = ParseExcelAddress(cellReference).Item1
            Dim found As Cell = targetRow.Elements(Of Cell).Where(Function(c) c.CellReference.Value = cellReference).FirstOrDefault

            If found Is Nothing Then
                Dim refCell As Cell = Nothing

                ' The new cell goes before the first existing cell with a higher column. When
                ' there is none, InsertBefore gets Nothing and appends at the end of the row.
                For Each existing In targetRow.Elements(Of Cell)
                    Dim cellIndex = ParseExcelAddress(existing.CellReference.Value).Item1
                    If cellIndex > targetIndex Then
                        refCell = existing
                        Exit For
                    End If
                Next

                Dim newCell As Cell = New Cell()
                newCell.CellReference = cellReference

                targetRow.InsertBefore(newCell, refCell)
                ' The worksheet part is saved after each new cell.
                ws.Save()
                Return newCell
            Else
                Return found
            End If
        End Function

        ''' <summary>
        ''' The reference is compared as an exact string, so it must match the stored reference's
        ''' case and carry no "$".
        ''' </summary>
        Private Function GetCellInWorksheet(sheetPart As WorksheetPart, address As CellAddress) As Cell
            Dim data As SheetData = sheetPart.Worksheet.GetFirstChild(Of SheetData)()
            Dim cellReference As String = address.CellReference

            Dim targetRow As Row = (From r In data.Elements(Of Row)() Where r.RowIndex.Value = address.RowNumber).FirstOrDefault

            If targetRow Is Nothing Then
                Return Nothing
            Else
                Return (From c In targetRow.Elements(Of Cell)() Where c.CellReference.Value = cellReference).FirstOrDefault()
            End If
        End Function

        ''' <summary>
        ''' Variant taking a column name and row index. A missing row is appended at the end of
        ''' sheetData, and cells are ordered by comparing whole references as text without case,
        ''' e.g. a new "B3" goes before an existing "C3".
        ''' </summary>
        Private Function InsertCellInWorksheet(sheetPart As WorksheetPart, columnName As String, rowIndex As UInteger) As Cell
            Dim ws As Worksheet = sheetPart.Worksheet
            Dim data As SheetData = ws.GetFirstChild(Of SheetData)()
            Dim cellReference As String = columnName & rowIndex.ToString()

            Dim targetRow As Row = data.Elements(Of Row)().Where(Function(r) r.RowIndex.Value = rowIndex).FirstOrDefault()
            If targetRow Is Nothing Then
                targetRow = New Row()
                targetRow.RowIndex = rowIndex
                data.Append(targetRow)
            End If

            Dim found As Cell = targetRow.Elements(Of Cell)().Where(Function(c) c.CellReference.Value = cellReference).FirstOrDefault()
            If found Is Nothing Then

                Dim refCell As Cell = Nothing

                For Each existing As Cell In targetRow.Elements(Of Cell)()
                    If String.Compare(existing.CellReference.Value, cellReference, True) > 0 Then
                        refCell = existing
                        Exit For
                    End If
                Next

                Dim newCell As Cell = New Cell()
                newCell.CellReference = cellReference

                targetRow.InsertBefore(newCell, refCell)
                ws.Save()
                Return newCell
            Else
                Return found
            End If
        End Function

        ''' <summary>
        ''' Numbers and booleans are stored inline with their type. Strings and everything else go
        ''' to the shared string table, and the cell holds the returned index, e.g. "abc" as index 7
        ''' with type SharedString. A VariableProxy is converted by its definition's data type;
        ''' other data types leave Value as Nothing with type Number.
        ''' </summary>
        Public Shared Function GetCellValueAndType(sharedStrings As SharedStringHelper, value As Object) As CellValueAndType
            Dim result As New CellValueAndType

            Dim valueType As CellValues = CellValues.Number
            If TypeOf value Is Integer Then
                result.Value = New CellValue(CInt(value))

            ElseIf TypeOf value Is Double Then
                result.Value = New CellValue(CDbl(value))

            ElseIf TypeOf value Is Decimal Then
                result.Value = New CellValue(CDec(value))

            ElseIf TypeOf value Is Boolean Then
                valueType = CellValues.Boolean
                result.Value = New CellValue(CBool(value))
            ElseIf TypeOf value Is VariableProxy Then
                Dim lvar As VariableProxy = CType(value, VariableProxy)
                Select Case lvar.Definition.DataType
                    Case VariableDataType.Number : result.Value = New CellValue(CDbl(lvar.Value))
                    Case VariableDataType.Integer : result.Value = New CellValue(CType(lvar.Value, Integer))
                    Case VariableDataType.String : valueType = CellValues.SharedString : result.Value = New CellValue(sharedStrings.GetStringId(lvar.Value))
                End Select
            Else
                valueType = CellValues.SharedString
                ' Any other object goes through CStr, and its text is stored as a shared string.
                result.Value = New CellValue(sharedStrings.GetStringId(CStr(value)))
            End If

            result.ValueType = New EnumValue(Of CellValues)(valueType)

            Return result
        End Function

        ''' <summary>
        ''' Keeps text-to-index lookups for one shared string table, so repeated texts reuse one
        ''' entry and new texts are appended with the next free index.
        ''' </summary>
        Public Class SharedStringHelper

            Private _sharedStrings As SharedStringTablePart
            Private _strings As New Dictionary(Of String, UInteger)
            ''' <summary>
            ''' The index the next appended item gets, which equals the number of items in the
            ''' table.
            ''' </summary>
            Private _nextId As UInteger

            Friend Sub New(sharedStrings As SharedStringTablePart)
                _sharedStrings = sharedStrings
                LoadStrings()
            End Sub

            Private Sub LoadStrings()
                'Load string from the string table
                Dim sstable As SharedStringTable = _sharedStrings.SharedStringTable
                If sstable Is Nothing Then
                    sstable = New SharedStringTable()
                    _sharedStrings.SharedStringTable = sstable
                End If

                Dim strings As IEnumerable(Of SharedStringItem) = sstable.Descendants(Of SharedStringItem)()
                ' Every item advances the index, even one whose text is not a single plain Text,
                ' such as rich-text runs, so stored ids stay equal to table positions. Duplicate
                ' texts keep their first index.
                Dim nextId As UInteger = 0
                For Each item In strings
                    Dim itemText As String = If(item.Text Is Nothing, Nothing, item.Text.Text)
                    If itemText IsNot Nothing AndAlso Not _strings.ContainsKey(itemText) Then _strings.Add(itemText, nextId)
                    nextId += 1
                Next
                _nextId = nextId
            End Sub

            Public Function GetStringId(value As String) As UInteger
                ' Nothing is stored as the empty string, so it shares that entry.
                If value Is Nothing Then value = String.Empty
                If _strings.ContainsKey(value) Then
                    Return _strings(value)
                Else
                    Dim sstable As SharedStringTable = _sharedStrings.SharedStringTable
                    ' For example, a table loaded with 3 items gives a new "Total" id 3 and moves
                    ' _nextId to 4.
                    sstable.Append(New SharedStringItem(New Spreadsheet.Text(value)))

                    Dim returnValue As UInteger = _nextId
                    _strings(value) = _nextId
                    _nextId += 1

                    Return returnValue
                End If
            End Function
        End Class

        ''' <summary>
        ''' A parsed position: the sheet name and top-left cell of an address or of a defined name's
        ''' reference, plus the name when one was given.
        ''' </summary>
        Public Structure TargetRange

            Public ReadOnly RangeName As String
            Public ReadOnly WorksheetName As String
            Public ReadOnly Address As CellAddress
            Public ReadOnly IsNamedRange As Boolean

            ''' <summary>
            ''' Shared by all instances and created on first use.
            ''' </summary>
            Private Shared _addressRegex As Regex

            Public Sub New(nameOrAddress As String)
                Me.New(Nothing, nameOrAddress, Nothing)
            End Sub

            Public Sub New(definedNames As IDictionary(Of String, String), nameOrAddress As String, firstSheetName As String)
                ' Accepts an optional sheet name, optionally quoted, and an address with optional
                ' "$" signs, such as "Sheet1!$B$3", or a range whose top-left cell is used. Anything
                ' else is treated as a range name.
                If _addressRegex Is Nothing Then _addressRegex = New Regex("^\'?((?<sheet>[^\!]*?)\'?\!)?(?<address>\$?[A-Za-z]+\$?\d+)(\:\$?[A-Za-z]+\$?\d+)?$")
                ' Examples: "'My Sheet'!$C$5:$F$9" gives sheet My Sheet and address C5, while "B2"
                ' gives no sheet, so firstSheetName is used.
                Dim addressMatch = _addressRegex.Match(nameOrAddress)
                If Not addressMatch.Success Then
                    'Assume a name
                    IsNamedRange = True
                    RangeName = nameOrAddress

                    If definedNames IsNot Nothing Then
                        If definedNames.ContainsKey(nameOrAddress) Then
                            addressMatch = _addressRegex.Match(definedNames(nameOrAddress))
                            If Not addressMatch.Success Then
                                Throw New UserFriendlyException($"Named range ""{nameOrAddress}"" is has a broken reference in the excel template. Please fix the template and try exporting again.")
                            End If
                        Else
                            Throw New UserFriendlyException($"Named range ""{nameOrAddress}"" is not defined in the excel template. Please fix the template and try exporting again. ")
                        End If
                    End If
                End If

                For Each currentGroup As System.Text.RegularExpressions.Group In addressMatch.Groups
                    If currentGroup.Name = "sheet" Then WorksheetName = currentGroup.Value
                    If currentGroup.Name = "address" Then Address = New CellAddress(currentGroup.Value)
                Next

                ' A name or address without a sheet falls back to firstSheetName, which is Nothing
                ' for the one-argument constructor.
                If String.IsNullOrEmpty(WorksheetName) Then WorksheetName = firstSheetName
            End Sub

            ''' <summary>
            ''' Re-parses the shifted address as plain text, passing the current sheet as the
            ''' fallback, so the result keeps the sheet but is no longer a named range. For example,
            ''' a range "Total" at Sheet1!B3 offset by (1, 0) gives Sheet1 B4 with RangeName
            ''' Nothing.
            ''' </summary>
            Public Function Offset(rowOffset As Integer, columnOffset As Integer) As TargetRange
                Dim addr = Address.Offset(rowOffset, columnOffset)
                Return New TargetRange(Nothing, addr.ToString, WorksheetName)
            End Function
        End Structure

        ''' <summary>
        ''' Pairs a CellValue with its cell data type; GetCellValueAndType produces both together
        ''' and callers copy both onto a Cell.
        ''' </summary>
        Public Structure CellValueAndType

            Public Property Value As CellValue
            Public Property ValueType As EnumValue(Of CellValues)

        End Structure

        ''' <summary>
        ''' A single cell position holding the column letters as written, the 1-based row and the
        ''' 1-based column number.
        ''' </summary>
        Public Structure CellAddress

            Public ReadOnly ColumnName As String
            Public ReadOnly RowNumber As UInteger
            Public Property ColumnIndex As UInteger

            Private Shared _columnRowRegex As Regex

            Public ReadOnly Property CellReference As String
                Get
                    Return ColumnName & RowNumber
                End Get
            End Property

            Public Sub New(address As String)
                ' Accepts letters then digits, each optionally preceded by "$", e.g. "$AB$12".
                ' Anything else, including a range or a sheet prefix, throws
                ' InvalidOperationException.
                If _columnRowRegex Is Nothing Then _columnRowRegex = New Regex("^(\$?)(?<column>[A-Za-z]+)(\$?)(?<row>[\d]+)$")
                Dim addressMatch = _columnRowRegex.Match(address)
                If Not addressMatch.Success Then Throw New InvalidOperationException("Cell address if of invalid format: " & address)

                For Each currentGroup As System.Text.RegularExpressions.Group In addressMatch.Groups
                    If currentGroup.Name = "column" Then ColumnName = currentGroup.Value
                    ' The row digits are converted to UInteger on assignment.
                    If currentGroup.Name = "row" Then RowNumber = currentGroup.Value
                Next

                'Caluclate Column Index
                Dim power As UInteger = 1
                Dim charOffset As Integer = Asc("A") - 1
                Dim Base As UInteger = 26 'A to Z

                ' Reads the letters right to left as base-26 digits with A = 1: "AB" gives B = 2 ×
                ' 1 plus A = 1 × 26, so ColumnIndex is 28.
                For Each currentChar As Char In ColumnName.ToUpper.Reverse()
                    Dim digitValue As Integer = Asc(currentChar) - charOffset
                    ColumnIndex += digitValue * power
                    power *= Base
                Next
            End Sub

            ''' <summary>
            ''' Builds the letters from a 1-based column number, least significant letter first,
            ''' then reverses them.
            ''' </summary>
            Public Sub New(rowIndex As UInteger, columnIndex As UInteger)
                RowNumber = rowIndex
                Me.ColumnIndex = columnIndex

                Dim s As New System.Text.StringBuilder
                Dim charOffset As Integer = Asc("A")
                Dim base As Integer = 26 'A to Z

                Do While columnIndex > 0
                    Dim digitValue As UInteger = (columnIndex - 1) Mod base
                    s.Append(Convert.ToChar(charOffset + digitValue))
                    ' The quotient here is always q + 1/26 for a whole q, which CUInt rounds to q.
                    ' For 28, digit 1 gives "B" and (28 − 1) / 26 ≈ 1.04 gives 1; then digit 0
                    ' gives "A" and 1 / 26 gives 0, so the result is "AB".
                    columnIndex = CUInt((columnIndex - digitValue) / base)
                Loop
                Dim arr As Char() = s.ToString.ToCharArray
                Array.Reverse(arr)
                ColumnName = New String(arr)
            End Sub

            Public Overrides Function ToString() As String
                Return ColumnName & RowNumber
            End Function

            ''' <summary>
            ''' Returns a new address shifted by the offsets, e.g. B3 offset by (0, 1) is C3 and by
            ''' (1, 0) is B4. A negative offset from row 1 or column 1 throws
            ''' InvalidOperationException.
            ''' </summary>
            Public Function Offset(rowOffset As Integer, columnOffset As Integer) As CellAddress
                If RowNumber = 1UL And rowOffset < 0 Then Throw New InvalidOperationException($"Row offset is invalid: Row = {RowNumber}, Offset = {rowOffset}")
                If ColumnIndex = 1UL And columnOffset < 0 Then Throw New InvalidOperationException($"Column offset is invalid: Column = {ColumnIndex}, Offset = {columnOffset}")

                Return New CellAddress(CUInt(RowNumber + rowOffset), CUInt(ColumnIndex + columnOffset))
            End Function
        End Structure

    End Class
End Namespace
