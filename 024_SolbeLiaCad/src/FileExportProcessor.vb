' Saves a copy of each component's referenced document in a file format chosen per document type
' in the processor's settings. For drawings exported as DXF, it names each file after a sheet
' rather than after the document. PreProcessComponent does all the work: it builds a target path
' from the General settings, saves, then records a message and a Succesful or Failed result on the
' component. Post-processing does nothing beyond the base call, and every Should* override returns
' True.
Imports SolbeLia.Interfaces

''' <summary>
''' Handles exporting of components to file.
''' </summary>
<ComponentProcessor(True)>
Public Class FileExportProcessor
    Inherits ExportProcessorBase

    Public Sub New()
        MyBase.New(GetType(FileExportProcessor))
    End Sub

    Public Sub New(ByVal source As XElement)
        MyBase.New(source)
    End Sub

    Public Overrides Function CreateUserInterface() As System.Windows.UIElement
        Return New FileExportProcessorUI()
    End Function

    ''' <summary>
    ''' Any early miss leaves success False, so a component with no referenced document or with an
    ''' empty file name ends with the generic Failed message at the bottom.
    ''' </summary>
    Protected Overrides Sub PreProcessComponent(ByVal component As Component)
        MyBase.PreProcessComponent(component)

        Dim success As Boolean = False

        If Not component.ReferencedDocument Is Nothing Then
            'Get the extension of the documenttype
            Dim strExtension As String = String.Empty
            ' A type other than Part, Assembly or Drawing leaves the extension empty and falls
            ' into the File-type-not-specified failure below.
            Select Case component.ReferencedDocument.Type
                Case DocumentType.Part
                    strExtension = Settings.Sections("Part").Settings("FileExtension").Value
                Case DocumentType.Assembly
                    strExtension = Settings.Sections("Assembly").Settings("FileExtension").Value
                Case DocumentType.Drawing
                    strExtension = Settings.Sections("Drawing").Settings("FileExtension").Value
            End Select

            If String.IsNullOrEmpty(strExtension) Then
                'No file type specified
                Me.SetComponentMessage(component, "Failed exporting component: File type not specified.")
                Me.SetComponentResult(component, ComponentProcessorResult.Failed)
                Exit Sub
            End If
            ' Settings may hold the extension with or without its dot: "STEP" and ".STEP" both
            ' become ".STEP".
            If (Not strExtension.StartsWith(".")) Then
                strExtension = "." & strExtension
            End If

            'Determine the path to save to
            Dim strUseOriginalDirectory As String = Me.Settings.Sections("General").Settings("UseOriginalDirectory").Value
            Dim blnUseOriginalPath As Boolean = False
            ' TryParse leaves the flag False for any value that is not True or False, so a missing
            ' or mistyped setting means the configured TargetDirectoryName is used.
            Boolean.TryParse(strUseOriginalDirectory, blnUseOriginalPath)

            Dim strTargetPath As String = String.Empty
            If blnUseOriginalPath = False Then
                strTargetPath = Me.Settings.Sections("General").Settings("TargetDirectoryName").Value
            Else
                strTargetPath = System.IO.Path.GetDirectoryName(component.ReferencedDocument.FullPath)
            End If
            ' The trailing separator lets the parts be joined directly below: target "C:\Out",
            ' document "Bracket.prt" and extension "STEP" give "C:\Out\Bracket.STEP".
            If Not strTargetPath.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                strTargetPath = strTargetPath & System.IO.Path.DirectorySeparatorChar
            End If

            'Get the document's filename without extension
            Dim strFileNameWithoutExtension As String = String.Empty
            strFileNameWithoutExtension = System.IO.Path.GetFileNameWithoutExtension(component.ReferencedDocument.FileName)

            'Save a copy of the documnent
            If Not String.IsNullOrEmpty(strFileNameWithoutExtension) Then
                ' The comparison is exact, so only an extension resolved to ".DXF" takes the
                ' per-sheet branch, while ".dxf" saves the whole drawing once, like a part.
                If component.ReferencedDocument.Type = DocumentType.Drawing AndAlso strExtension = ".DXF" Then
                    'Handle drawing export
                    Dim strExportAllSheets As String = Me.Settings.Sections("Drawing").Settings("ExportAllSheets").Value
                    Dim blnExportAllSheets As Boolean = False
                    Boolean.TryParse(strExportAllSheets, blnExportAllSheets)

                    If blnExportAllSheets = True Then
                        'Get all sheets
                        For Each sheet As IFeatureInfo In component.ReferencedDocument.FeatureDefinitions
                            strFileNameWithoutExtension = sheet.Name
                            If component.ReferencedDocument.ActivateFeature(sheet) Then
                                success = component.ReferencedDocument.SaveAsCopy(strTargetPath & strFileNameWithoutExtension & strExtension) IsNot Nothing
                            End If
                        Next
                    Else
                        'Only export filtered sheets
                        Dim drawingNameFilter = Settings.Sections("Drawing").Settings("DrawingNameFilter").Value
                        'Get specified sheet
                        For Each feature As IFeatureInfo In component.ReferencedDocument.FeatureDefinitions
                            ' String.Contains is case-sensitive, and an empty filter matches every
                            ' sheet name.
                            If feature.Name.Contains(drawingNameFilter) Then
                                strFileNameWithoutExtension = feature.Name
                                If component.ReferencedDocument.ActivateFeature(feature) Then
                                    success = component.ReferencedDocument.SaveAsCopy(strTargetPath & strFileNameWithoutExtension & strExtension) IsNot Nothing
                                End If
                            End If

                        Next
                    End If
                Else
                    'Handle part and assembly export
                    success = component.ReferencedDocument.SaveAsCopy(strTargetPath & strFileNameWithoutExtension & strExtension) IsNot Nothing
                End If
            End If

        End If

        ' A save counts as successful when SaveAsCopy returns anything but Nothing. The message
        ' and result are written last so they describe the outcome of the whole method.
        If success Then
            Me.SetComponentMessage(component, "Referenced document saved succesfully.")
            Me.SetComponentResult(component, ComponentProcessorResult.Succesful)
        Else
            Me.SetComponentMessage(component, "Failed saving referenced document.")
            Me.SetComponentResult(component, ComponentProcessorResult.Failed)
        End If

    End Sub

    Protected Overrides Sub PostProcessComponent(ByVal component As Component)
        MyBase.PostProcessComponent(component)

    End Sub

    Protected Overrides Function ShouldPostProcessComponent(ByVal component As Component) As Boolean
        Return True
    End Function

    Protected Overrides Function ShouldPreProcessComponent(ByVal component As Component) As Boolean
        Return True
    End Function

    Protected Overrides Function ShouldProcessChildComponents(ByVal component As Component) As Boolean
        Return True
    End Function
End Class
