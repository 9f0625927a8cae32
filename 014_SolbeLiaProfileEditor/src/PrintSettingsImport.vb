' Reads print settings from a registry-backed settings resource and turns them into sections under
' a print mode: one print profile named "Default" holding printer, PDF, DXF and DWG output
' sections, plus the user variables and file-name definitions those outputs point to. Import is
' the only entry point. It builds local lambdas that share captured state: the drawings
' classification ds, the lazily created profile, and the optional "Quantity to make" variable.
' Order matters: the quantity variable is resolved before any profile exists, so the profile can
' pick it up, and getPrintProfileSection runs before each block that adds outputs. File-name
' definitions, the "Print variables" group and its variables are looked up by name before being
' created, but output sections are always appended, and each call that enables any output adds a
' new profile.
Option Strict On
Option Explicit On

Imports System.Xml.Linq
Imports System.Linq
Imports System.Reactive.Linq
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Cad

Public Class PrintSettingsImport

    ''' <summary>
    ''' Precondition: printModeSection.Classifications must be set, otherwise the import stops with
    ''' PrintSettingsImportException before anything is read or changed.
    ''' </summary>
    Public Shared Sub Import(ByVal printModeSection As PrintModeSection)
        If printModeSection.Classifications Is Nothing Then
            Throw New PrintSettingsImportException("Print mode based on mode settings has not been set.")
        End If

        ' ds is the first DrawingsClassificationSection among the classifications; every output
        ' section and every classification variable group created below is tied to this one
        ' section.
        Dim ds As DrawingsClassificationSection = printModeSection.GetClassifications().FindChildren(Of DrawingsClassificationSection)().FirstOrDefault()

        Dim key As String = "SOFTWARE\GarneRia Software\ObveVik 2007"

        Dim resource As New SolbeLia.Library.Settings.SettingResource
        resource.RegistryKeyName = key

        ' Fills resource.Sections from the registry key; every later setting is read through
        ' Sections("Print").
        resource.ReadFromRegistry()

        Dim totalCountVariable As VariableSection = Nothing

        ' Used only when a new file-name definition is built; an empty value means the parts are
        ' placed next to each other with no separator sections.
        Dim defaultFilenameTemplateSeparator As String = resource.Sections("Print").Settings("DefaultFilenameTemplateSeparator").Value
        ' Finds a file-name definition by exact name under RootSection.FileNames, or builds one. A
        ' definition that already exists is returned unchanged, even if the variable or sheet
        ' arguments now differ. A new one gets a parent value, then separator and page name when
        ' sheet is True, then separator and variable value when a variable is given. Example with
        ' separator "-", sheet True and a variable: ParentValue, "-", PageName, "-",
        ' VariableValue.
        Dim createFilenameDefinition As Func(Of String, VariableSection, Boolean, FileNameDefinitionSection) _
                            = Function(name, variableSection, sheet)
                                  Dim fn As FileNameDefinitionSection = printModeSection.RootSection.FileNames.FindChildren(Of FileNameDefinitionSection)().Where(Function(fnd) fnd.Name = name).FirstOrDefault

                                  If fn Is Nothing Then
                                      fn = printModeSection.RootSection.FileNames.AddChild(Of FileNameDefinitionSection)()
                                      fn.Name = name

                                      'Remove the default children of a new file name definition.
                                      For Each child In fn.Children.ToArray()
                                          child.Remove()
                                      Next


                                      fn.AddChild(Of ParentValueSection)()
                                      If sheet Then
                                          If Not String.IsNullOrEmpty(defaultFilenameTemplateSeparator) Then
                                              fn.AddChild(Of SeparatorSection)().Value = defaultFilenameTemplateSeparator
                                          End If

                                          fn.AddChild(Of PageNameSection)()
                                      End If
                                      If variableSection IsNot Nothing Then
                                          If Not String.IsNullOrEmpty(defaultFilenameTemplateSeparator) Then
                                              fn.AddChild(Of SeparatorSection)().Value = defaultFilenameTemplateSeparator
                                          End If

                                          fn.AddChild(Of VariableValueSection)().Parameter = variableSection
                                      End If
                                  End If

                                  Return fn
                              End Function

        ' Finds or creates the single "Print variables" group under the root's variables; both the
        ' quantity block and getUserVariableSection go through it, so all variables made here
        ' share one group.
        Dim getUserVariableGroupSection As Func(Of UserVariableGroupSection) _
                            = Function()
                                  Dim name As String = "Print variables"
                                  Dim root As RootSection = printModeSection.RootSection
                                  Dim userVariableGroup As UserVariableGroupSection = root.Variables.FindGroupByName(name)
                                  If userVariableGroup Is Nothing Then
                                      userVariableGroup = root.Variables.AddChild(Of UserVariableGroupSection)()
                                      userVariableGroup.Name = name
                                  End If

                                  Return userVariableGroup
                              End Function


        ' Gets or creates a variable in the print variables group by exact name and points its
        ' first custom-property target at cpName, adding a target if none exists. It then makes
        ' sure ds has a classification variable group for that group.
        Dim getUserVariableSection As Func(Of String, String, VariableSection) _
                        = Function(name, cpName)
                              Dim userVariableGroup As UserVariableGroupSection = getUserVariableGroupSection()
                              Dim userVariable As VariableSection = Nothing

                              userVariable = (From v As VariableSection In userVariableGroup.FindChildren(Of VariableSection)() _
                                                Where v.Name = name).FirstOrDefault

                              If userVariable Is Nothing Then
                                  userVariable = userVariableGroup.AddChild(Of VariableSection)()
                                  ' Only new variables get a text type; an existing variable keeps
                                  ' whatever type children it already has.
                                  userVariable.AddChild(Of TextVariableTypeSection)()
                              End If
                              userVariable.Name = name

                              Dim cpt As CustomPropertyVariableTargetSection = (From t As CustomPropertyVariableTargetSection In userVariable.FindChildren(Of CustomPropertyVariableTargetSection)() Select t).FirstOrDefault

                              If cpt Is Nothing Then
                                  cpt = userVariable.AddChild(Of CustomPropertyVariableTargetSection)()
                              End If
                              ' Set on both found and new targets, so a later import overwrites
                              ' the property name of an existing variable.
                              cpt.PropertyName = cpName

                              ' The lookup key is the group's Id, so ds gets at most one link per
                              ' group however many variables are added.
                              Dim scopeClassificationGroup As ClassificationVariableGroupSection =
                                        ds.FindChild(Of ClassificationVariableGroupSection)(userVariableGroup.Id)
                              If scopeClassificationGroup Is Nothing Then
                                  ds.AddChild(Of ClassificationVariableGroupSection)().VariableGroup = userVariableGroup
                              End If

                              Return userVariable
                          End Function

        'If we have a MfgQty variable then get or create the user variable QuantityToMake
        Dim CpprtyName As String = resource.Sections("Print").Settings("MfgQtyToAttribute").Value
        ' A missing, empty or whitespace-only setting skips the quantity variable, and the profile
        ' then gets no TotalCountVariable.
        If Not String.IsNullOrWhiteSpace(CpprtyName) Then
            Dim uvariables As UserVariableGroupSection = getUserVariableGroupSection()

            Dim userVariablename As String = "Quantity to make"

            ' Case-insensitive match, so "QUANTITY TO MAKE" also counts. getUserVariableSection
            ' instead uses the = comparison.
            totalCountVariable = (From v As VariableSection In uvariables.Variables
                                  Where String.Equals(v.Name, userVariablename, StringComparison.InvariantCultureIgnoreCase)
                                  ).FirstOrDefault

            ' Only a newly created variable gets a custom-property target. An existing one keeps
            ' its current target, unlike the overwrite in getUserVariableSection.
            If totalCountVariable Is Nothing Then
                totalCountVariable = uvariables.AddChild(Of VariableSection)()
                totalCountVariable.AddChild(Of TextVariableTypeSection)()
                totalCountVariable.Name = userVariablename

                Dim customPropertyTarget = totalCountVariable.AddChild(Of CustomPropertyVariableTargetSection)()
                customPropertyTarget.PropertyName = CpprtyName

            End If

            ' Same link-once-per-group rule as in getUserVariableSection, so the quantity
            ' variable's group is visible under ds.
            Dim scopeClassificationGroup As ClassificationVariableGroupSection =
                                  ds.FindChild(Of ClassificationVariableGroupSection)(uvariables.Id)
            If scopeClassificationGroup Is Nothing Then
                ds.AddChild(Of ClassificationVariableGroupSection)().VariableGroup = uvariables
            End If
        End If


        'Print Selected paper sizes
        Dim usePrinters As Boolean = False
        ' Boolean.TryParse gives False on a missing or unparsable value, so each of these flags
        ' defaults to off.
        Boolean.TryParse(resource.Sections("Print").Settings("UsePrinters").Value, usePrinters)
        Dim printOnlySheetsContainingDrawingViews = False
        Boolean.TryParse(resource.Sections("Print").Settings("PrintOnlySheetsContainingDrawingViews").Value, printOnlySheetsContainingDrawingViews)
        Dim checkBeforePrinting = False
        Boolean.TryParse(resource.Sections("Print").Settings("CheckBeforePrinting").Value, checkBeforePrinting)

        Dim defaultprintProfileSection As PrintProfileSection = Nothing

        ' Creates the profile on first call and caches it in defaultprintProfileSection, so one
        ' Import call yields at most one profile. TotalCountVariable is read at creation time,
        ' which is why the quantity block runs before any call here.
        Dim getPrintProfileSection As Func(Of PrintProfileSection) _
                    = Function()
                          Dim printProfileSection As PrintProfileSection

                          If defaultprintProfileSection IsNot Nothing Then

                              printProfileSection = defaultprintProfileSection
                          Else
                              defaultprintProfileSection = printModeSection.AddChild(Of PrintProfileSection)()
                              defaultprintProfileSection.Name = "Default"

                              defaultprintProfileSection.CheckBeforePrinting = checkBeforePrinting
                              defaultprintProfileSection.ShowTargetDirectorySelector = True

                              If totalCountVariable IsNot Nothing Then
                                  defaultprintProfileSection.TotalCountVariable = totalCountVariable
                              End If

                              printProfileSection = defaultprintProfileSection
                          End If

                          Return printProfileSection
                      End Function

        If usePrinters Then
            ' The result is discarded; the call exists so that defaultprintProfileSection is
            ' non-null before paperSizes adds outputs to it.
            getPrintProfileSection()

            ' Maps a setting prefix to a DrawingSheetSize name: "A4_Portrait" becomes
            ' "A4Vertical", any name containing "Custom" becomes "UserDefined", and "A3" stays
            ' "A3". Enum.Parse throws ArgumentException if the resulting name is not in the enum.
            Dim enumerateStringEnum As Func(Of String, DrawingSheetSize) _
                    = Function(paperSize)
                          Dim sizeName As String = paperSize
                          If paperSize.Contains("_Portrait") Then
                              sizeName = paperSize.Replace("_Portrait", "Vertical")
                          ElseIf paperSize.Contains("Custom") Then
                              sizeName = "UserDefined"
                          End If
                          Return CType([Enum].Parse(GetType(DrawingSheetSize), sizeName), DrawingSheetSize)
                      End Function

            ' Reads every per-size setting by prefix, for example "A3_Enabled" and
            ' "A3_PrinterName", and adds at most one printer output for that size.
            Dim paperSizes As New Action(Of String)(
            Sub(paperSize As String)

                Dim enabled As Boolean = False
                Boolean.TryParse(resource.Sections("Print").Settings($"{paperSize}_Enabled").Value, enabled)


                If enabled Then

                    Dim paperDataRawKind As Integer = 0
                    ' Integer.TryParse leaves 0 when the value is missing or not a number; the
                    ' same holds for the source kind and the custom width and height.
                    Integer.TryParse(resource.Sections("Print").Settings($"{paperSize}_PaperData").Value, paperDataRawKind)

                    Dim paperName As String = resource.Sections("Print").Settings($"{paperSize}_PaperName").Value

                    Dim printerName As String = resource.Sections("Print").Settings($"{paperSize}_PrinterName").Value

                    Dim sourceDataRawKind As Integer = 0
                    Integer.TryParse(resource.Sections("Print").Settings($"{paperSize}_SourceData").Value, sourceDataRawKind)

                    Dim sourceName As String = resource.Sections("Print").Settings($"{paperSize}_SourceName").Value

                    Dim landscape As Boolean = False
                    Boolean.TryParse(resource.Sections("Print").Settings($"{paperSize}_Landscape").Value, landscape)

                    Dim scaleToFit As Boolean = False
                    Boolean.TryParse(resource.Sections("Print").Settings($"{paperSize}_ScaleToFit").Value, scaleToFit)

                    Dim width As Integer = 0
                    Dim height As Integer = 0
                    ' Width and height are read only for prefixes starting with "Custom". Standard
                    ' sizes keep 0 for both and are described by RawKind and PaperName alone.
                    If paperSize.StartsWith("Custom") Then

                        Integer.TryParse(resource.Sections("Print").Settings($"{paperSize}_Width").Value, width)

                        Integer.TryParse(resource.Sections("Print").Settings($"{paperSize}_Height").Value, height)
                    End If

                    ' The PaperSize and PaperSource objects are built before the printer-name
                    ' check, so they are discarded when no output is added.
                    Dim paperSizeObject As New Drawing.Printing.PaperSize
                    paperSizeObject.PaperName = paperName
                    paperSizeObject.Height = height
                    paperSizeObject.Width = width
                    paperSizeObject.RawKind = paperDataRawKind

                    Dim paperSource As New Drawing.Printing.PaperSource
                    paperSource.SourceName = sourceName
                    paperSource.RawKind = sourceDataRawKind

                    ' An empty or whitespace printer name, or exactly "None" (case-sensitive),
                    ' means no printer output for this size even though it is enabled.
                    If Not (String.IsNullOrWhiteSpace(printerName) OrElse printerName.Equals("None")) Then

                        Dim printerOutput As PrinterOutputSection = defaultprintProfileSection.AddChild(Of PrinterOutputSection)()
                        printerOutput.SheetSize = enumerateStringEnum(paperSize)
                        printerOutput.PrinterName = printerName
                        printerOutput.ScaleToFit = scaleToFit
                        printerOutput.Landscape = landscape

                        ' The output is named by the setting prefix, such as "A4_Portrait", so
                        ' each size's output has a distinct name within the profile.
                        printerOutput.Name = paperSize

                        printerOutput.Classification = ds
                        printerOutput.PaperSize = paperSizeObject
                        printerOutput.PaperSource = paperSource
                        printerOutput.ExcludeEmptySheets = printOnlySheetsContainingDrawingViews
                    End If
                End If
            End Sub)

            ' Eighteen fixed prefixes are tried in this order, which is also the order the printer
            ' outputs are appended to the profile.
            paperSizes("A4")
            paperSizes("A4_Portrait")
            paperSizes("A3")
            paperSizes("A2")
            paperSizes("A1")
            paperSizes("A0")
            paperSizes("A")
            paperSizes("A_Portrait")
            paperSizes("B")
            paperSizes("C")
            paperSizes("D")
            paperSizes("E")
            paperSizes("Custom0")
            paperSizes("Custom1")
            paperSizes("Custom2")
            paperSizes("Custom3")
            paperSizes("Custom4")
            paperSizes("Custom5")
        End If

        'Export DXF sheet
        Dim dxfSheetContains As String = resource.Sections("Print").Settings("DxfSheetContains").Value
        If Not String.IsNullOrEmpty(dxfSheetContains) Then
            ' Trims the value and strips every asterisk: " *DXF* " becomes "DXF". A value made
            ' only of asterisks becomes empty, and hasFilter below is then False.
            dxfSheetContains = dxfSheetContains.Trim().Replace("*", "")
        End If

        Dim hasFilter As Boolean = Not String.IsNullOrWhiteSpace(dxfSheetContains)

        'Export PDF
        Dim sheetsToPDF = False
        Boolean.TryParse(resource.Sections("Print").Settings("SheetsToPDF").Value, sheetsToPDF)
        ' PDF output is added only when SheetsToPDF parses as True.
        If sheetsToPDF Then
            getPrintProfileSection()
            Dim excludeDxfSheet As Boolean = False
            Boolean.TryParse(resource.Sections("Print").Settings("PdfExcludeDxfSheet").Value, excludeDxfSheet)
            Dim pdfOutput As PdfOutputSection = defaultprintProfileSection.AddChild(Of PdfOutputSection)()
            pdfOutput.Name = "PDF"
            pdfOutput.TargetDirectory = resource.Sections("Print").Settings("PDFExportDir").Value
            pdfOutput.ExcludeEmptySheets = printOnlySheetsContainingDrawingViews

            pdfOutput.Classification = ds
            ' The DXF sheet filter becomes a PDF exclusion only when PdfExcludeDxfSheet is True
            ' and a non-blank filter exists.
            If excludeDxfSheet And hasFilter Then
                pdfOutput.ExcludeSheetsFilter = dxfSheetContains
            End If
            Dim addSheetNameToPdfFileName As Boolean = False
            Boolean.TryParse(resource.Sections("Print").Settings("AddSheetNameToPdfFileName").Value, addSheetNameToPdfFileName)
            ' The same flag also decides, through the sheet argument below, whether the PDF file
            ' name gets a page-name part.
            pdfOutput.ExportSheetsSeparately = addSheetNameToPdfFileName

            Dim pdfSuffixAttibuteName As String = resource.Sections("Print").Settings("PdfSuffixAttibuteName").Value

            Dim pdfSuffixAttibute As VariableSection = Nothing

            If Not String.IsNullOrWhiteSpace(pdfSuffixAttibuteName) Then
                ' A suffix variable is created only when an attribute name is set; otherwise the
                ' file-name definition has no variable part.
                pdfSuffixAttibute = getUserVariableSection("PDF file name suffix", pdfSuffixAttibuteName)
            End If

            Dim fn As FileNameDefinitionSection = createFilenameDefinition("PDF file name", pdfSuffixAttibute, addSheetNameToPdfFileName)
            pdfOutput.FileNameDefinition = fn

        End If

        Dim dxfSheetToFile = False
        Boolean.TryParse(resource.Sections("Print").Settings("DXFSheetToFile").Value, dxfSheetToFile)


        ' Both the flag and a non-blank filter are required. Here the filter selects the sheets to
        ' include, while the other outputs use it to exclude sheets.
        If dxfSheetToFile And hasFilter Then
            getPrintProfileSection()
            Dim dxfSheetOutput As DxfOutputSection = defaultprintProfileSection.AddChild(Of DxfOutputSection)()
            dxfSheetOutput.Name = "DXF Sheet"
            dxfSheetOutput.TargetDirectory = resource.Sections("Print").Settings("DxfDirectory").Value

            dxfSheetOutput.IncludeSheetsFilter = dxfSheetContains
            dxfSheetOutput.ExcludeEmptySheets = printOnlySheetsContainingDrawingViews
            dxfSheetOutput.Classification = ds
            Dim addDxfSheetFileNameSuffix As Boolean = False
            Boolean.TryParse(resource.Sections("Print").Settings("AddDxfSheetFileNameSuffix").Value, addDxfSheetFileNameSuffix)

            Dim dxfSheetSuffixAttibuteName As String = resource.Sections("Print").Settings("DxfSheetSuffixAttibuteName").Value

            Dim dxfSheetSuffixAttibute As VariableSection = Nothing

            If Not String.IsNullOrWhiteSpace(dxfSheetSuffixAttibuteName) Then
                dxfSheetSuffixAttibute = getUserVariableSection("DXF sheet file name suffix", dxfSheetSuffixAttibuteName)
            End If

            ' This definition gets a page-name part only when AddDxfSheetFileNameSuffix is True.
            Dim fn As FileNameDefinitionSection = createFilenameDefinition("DXF sheet file name", dxfSheetSuffixAttibute, addDxfSheetFileNameSuffix)
            dxfSheetOutput.FileNameDefinition = fn
        End If

        Dim exportSheets = False
        Boolean.TryParse(resource.Sections("Print").Settings("ExportSheets").Value, exportSheets)
        ' ExportSheets is a master switch; when it is False, SheetsToDXFFile and SheetsToDWGFile
        ' have no effect.
        If exportSheets Then

            Dim sheetsToDXFFile = False
            Boolean.TryParse(resource.Sections("Print").Settings("SheetsToDXFFile").Value, sheetsToDXFFile)

            Dim sheetsToDWGFile = False
            Boolean.TryParse(resource.Sections("Print").Settings("SheetsToDWGFile").Value, sheetsToDWGFile)

            Dim exportDir = resource.Sections("Print").Settings("ExportDir").Value

            Dim dxfDwgSuffixAttibuteName = resource.Sections("Print").Settings("DxfDwgSuffixAttibuteName").Value

            Dim addDxfDwgFileNameSuffix = False
            Boolean.TryParse(resource.Sections("Print").Settings("AddDxfDwgFileNameSuffix").Value, addDxfDwgFileNameSuffix)

            Dim dxfDwgExcludeDxfSheet = False
            Boolean.TryParse(resource.Sections("Print").Settings("DxfDwgExcludeDxfSheet").Value, dxfDwgExcludeDxfSheet)

            If sheetsToDWGFile Or sheetsToDXFFile Then
                getPrintProfileSection()
                Dim dxfDwgSuffixAttibute As VariableSection = Nothing

                If Not String.IsNullOrWhiteSpace(dxfDwgSuffixAttibuteName) Then
                    dxfDwgSuffixAttibute = getUserVariableSection("DXF and DWG file name suffix", dxfDwgSuffixAttibuteName)
                End If

                ' One file-name definition is shared by both the DXF and the DWG output.
                Dim fn As FileNameDefinitionSection = createFilenameDefinition("DXF and DWG file name", dxfDwgSuffixAttibute, addDxfDwgFileNameSuffix)

                If sheetsToDXFFile Then
                    Dim dxfSheetOutput As DxfOutputSection = defaultprintProfileSection.AddChild(Of DxfOutputSection)()
                    dxfSheetOutput.Name = "DXF"
                    dxfSheetOutput.TargetDirectory = exportDir

                    dxfSheetOutput.ExcludeEmptySheets = printOnlySheetsContainingDrawingViews
                    dxfSheetOutput.Classification = ds
                    ' Exclusion needs three conditions: AddDxfDwgFileNameSuffix,
                    ' DxfDwgExcludeDxfSheet and a non-blank filter. If the suffix flag is off, the
                    ' filter is ignored here.
                    If addDxfDwgFileNameSuffix Then
                        If dxfDwgExcludeDxfSheet And hasFilter Then
                            dxfSheetOutput.ExcludeSheetsFilter = dxfSheetContains
                        End If
                    End If
                    dxfSheetOutput.FileNameDefinition = fn
                End If

                If sheetsToDWGFile Then
                    ' Built the same way as the DXF output above, and it writes to the same
                    ' ExportDir.
                    Dim dwgSheetOutput As DwgOutputSection = defaultprintProfileSection.AddChild(Of DwgOutputSection)()
                    dwgSheetOutput.Name = "DWG"
                    dwgSheetOutput.TargetDirectory = exportDir
                    dwgSheetOutput.ExcludeEmptySheets = printOnlySheetsContainingDrawingViews
                    dwgSheetOutput.Classification = ds
                    If addDxfDwgFileNameSuffix Then
                        ' Same three-condition rule as the DXF output, so both formats exclude the
                        ' same sheets.
                        If dxfDwgExcludeDxfSheet And hasFilter Then
                            dwgSheetOutput.ExcludeSheetsFilter = dxfSheetContains
                        End If
                    End If
                    dwgSheetOutput.FileNameDefinition = fn
                End If
            End If
        End If
    End Sub

End Class
