' Wraps one running SolidWorks session (SldWorks) behind the IDocumentOperationService contract,
' so callers can open, save, copy, rebuild, reload, close and edit documents by file path. Almost
' every operation first looks the path up with GetOpenDocument and does nothing, returning False
' or 0, when the document is not already open; OpenDocument, OpenDocumentResolved, CopyDocument,
' ReplaceReferencedDocument, RunMacro, ShowOpenDialog and ActivateDocument are the exceptions.
' Most Can* methods repeat that same open-document check, while a few always return True. Members
' ending in 2 take a raw path instead of an IDocumentInfo. After Dispose clears the session field,
' members that call it without a Nothing check raise NullReferenceException.
Imports SolbeLia.Interfaces
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.IO

<CLSCompliant(False)>
Public Class DocumentOperationService
    Implements IDocumentOperationService, IDisposable

    ''' <summary>
    ''' Holds the single session every operation goes through; it is set once by the constructor and
    ''' cleared only by Dispose.
    ''' </summary>
    Private _solidWorks As SldWorks
    Public ReadOnly Property SolidWorks() As SldWorks
        Get
            Return _solidWorks
        End Get
    End Property

    ''' <summary>
    ''' The session is stored as given, with no Nothing check, so a Nothing session fails only
    ''' later, when an operation uses it.
    ''' </summary>
    Public Sub New(ByVal solidWorks As SldWorks)

        _solidWorks = solidWorks
    End Sub

    ''' <summary>
    ''' Only checks that the file exists on disk, which is the same condition OpenDocument enforces
    ''' before it throws.
    ''' </summary>
    Public Function CanOpenDocument(ByVal document As IDocumentInfo) As Boolean Implements IDocumentOperationService.CanOpenDocument
        Return System.IO.File.Exists(document.FullPath)
    End Function

    ''' <summary>
    ''' A document can be closed only if SolidWorks currently reports it as open under exactly this
    ''' full path.
    ''' </summary>
    Public Function CanCloseDocument(ByVal document As IDocumentInfo) As Boolean Implements IDocumentOperationService.CanCloseDocument
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then
            Return True
        Else
            Return False
        End If


    End Function

    Public Function CloseDocument(ByVal document As IDocumentInfo, ByVal saveChanges As Boolean) As Boolean Implements IDocumentOperationService.CloseDocument
        Trace.WriteLine(String.Format("Closing document {0}", document.FileName))

        ' CloseDoc is used when changes are to be kept and QuitDoc when they are to be discarded;
        ' neither call's own return value is read.
        If saveChanges Then
            SolidWorks.CloseDoc(document.FullPath)
        Else
            SolidWorks.QuitDoc(document.FullPath)
        End If

        ' Success is judged afterwards, by asking the session whether the path is still open, so a
        ' close that silently fails reports False.
        Return Not IsOpenDocument(document.FullPath)
    End Function

    Public Function OpenDocument(ByVal document As IDocumentInfo) As Boolean Implements IDocumentOperationService.OpenDocument
        Trace.WriteLine(String.Format("Opening document {0}", document.FileName))
        ' A missing file raises FileNotFoundException instead of returning False, so callers that
        ' only want a Boolean should check CanOpenDocument first.
        If Not IO.File.Exists(document.FullPath) Then
            Throw New FileNotFoundException("Could not open document. Document not found", document.FullPath)
        End If

        Dim swModel As ModelDoc2 = Nothing
        Dim swDocSpec As DocumentSpecification

        swDocSpec = SolidWorks.GetOpenDocSpec(document.FullPath)
        ' Forcing LightWeight off makes the document load fully, not as a lightweight shell,
        ' whatever the returned spec suggested.
        swDocSpec.LightWeight = False

        swModel = SolidWorks.OpenDoc7(swDocSpec)
        ' The document is activated even when OpenDoc7 returned Nothing, and the activation result
        ' is not read.
        SolidWorks.ActivateDoc(document.FullPath)

        ' The result reflects only whether OpenDoc7 produced a model, not whether the activation
        ' succeeded.
        Return Not (swModel Is Nothing)
    End Function

    Public Function CanSaveDocument(ByVal document As IDocumentInfo) As Boolean Implements IDocumentOperationService.CanSaveDocument
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Saves an already open document in place; a document that is not open leaves result at its
    ''' default False.
    ''' </summary>
    Public Function SaveDocument(ByVal document As IDocumentInfo) As Boolean Implements IDocumentOperationService.SaveDocument
        Trace.WriteLine(String.Format("Saving document {0}", document.FileName))
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        Dim result As Boolean
        If Not (model Is Nothing) Then

            Dim options As swSaveAsOptions_e = swSaveAsOptions_e.swSaveAsOptions_Silent

            Dim errors As Integer
            Dim warnings As Integer

            ' errors and warnings are filled in by Save3 but never inspected; only its Boolean
            ' result is passed back.
            result = model.Save3(options, errors, warnings)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds the Save3 flag set from the three switches; with all three False the options stay 0
    ''' and a plain save is requested.
    ''' </summary>
    Public Function SaveDocumentWithOptions(ByVal document As IDocumentInfo, ByVal silent As Boolean, ByVal avoidRebuild As Boolean, ByVal references As Boolean) As Boolean Implements IDocumentOperationService.SaveDocumentWithOptions
        Trace.WriteLine(String.Format("Saving document with options {0}", document.FileName))
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        Dim result As Boolean
        If Not (model Is Nothing) Then

            Dim options As swSaveAsOptions_e
            If silent Then
                ' Each flag is ORed onto the running value, so silent=True and references=True
                ' with avoidRebuild=False gives Silent Or SaveReferenced.
                options = options Or swSaveAsOptions_e.swSaveAsOptions_Silent
            End If
            If avoidRebuild Then
                options = options Or swSaveAsOptions_e.swSaveAsOptions_AvoidRebuildOnSave
            End If
            If references Then
                options = options Or swSaveAsOptions_e.swSaveAsOptions_SaveReferenced
            End If

            Dim errors As Integer
            Dim warnings As Integer

            result = model.Save3(options, errors, warnings)
        End If
        Return result
    End Function

    Public Function CanSaveAllReferencedDocuments(ByVal document As IDocumentInfo) As Boolean Implements IDocumentOperationService.CanSaveAllReferencedDocuments
        ' Both checks are plain Is comparisons, so using Or instead of OrElse raises nothing here
        ' even when both are Nothing.
        If _solidWorks Is Nothing Or document Is Nothing Then
            Return False
        End If

        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function SaveAllReferencedDocuments(ByVal document As IDocumentInfo) As Boolean Implements IDocumentOperationService.SaveAllReferencedDocuments
        If _solidWorks Is Nothing Or document Is Nothing Then
            Return False
        End If
        Trace.WriteLine(String.Format("Saving document {0} with all references.", document.FileName))
        Dim result As Boolean = False

        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then

            ' SaveReferenced makes Save3 also write the documents this one references, and Silent
            ' keeps the save free of prompts.
            Dim options As swSaveAsOptions_e = swSaveAsOptions_e.swSaveAsOptions_Silent Or swSaveAsOptions_e.swSaveAsOptions_SaveReferenced

            Dim errors As Integer
            Dim warnings As Integer

            result = model.Save3(options, errors, warnings)
        End If
        Return result
    End Function

    Public Function CanSaveDocumentAs(ByVal document As IDocumentInfo, ByVal newFileName As String) As Boolean Implements IDocumentOperationService.CanSaveDocumentAs
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Unlike SaveDocument this writes to newFileName in the current file format, and afterwards
    ''' the open model refers to the new file.
    ''' </summary>
    Public Function SaveDocumentAs(ByVal document As IDocumentInfo, ByVal newFileName As String) As Boolean Implements IDocumentOperationService.SaveDocumentAs
        Trace.WriteLine(String.Format("Saving document {0} as {1}", document.FileName, newFileName))
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        Dim result As Boolean
        If Not (model Is Nothing) Then
            Dim errors As Integer
            Dim warnings As Integer
            ' The options are cast to Integer because Extension.SaveAs takes them as a plain
            ' Integer bitmask; errors and warnings are not read.
            result = model.Extension.SaveAs(newFileName, swSaveAsVersion_e.swSaveAsCurrentVersion, CInt(swSaveAsOptions_e.swSaveAsOptions_Silent), Nothing, errors, warnings)
        End If
        Return result
    End Function

    Public Function CanSaveDocumentAsCopy(ByVal document As IDocumentInfo, ByVal newFileName As String) As Boolean Implements IDocumentOperationService.CanSaveDocumentAsCopy
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes a copy under newFileName while the open model keeps pointing at its original file,
    ''' because of the Copy flag.
    ''' </summary>
    Public Function SaveDocumentAsCopy(ByVal document As IDocumentInfo, ByVal newFileName As String) As Boolean Implements IDocumentOperationService.SaveDocumentAsCopy
        Trace.WriteLine(String.Format("Saving document {0} as {1}", document.FileName, newFileName))
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        Dim result As Boolean
        If Not (model Is Nothing) Then
            Dim options As swSaveAsOptions_e

            ' AvoidRebuildOnSave writes the copy as the model stands, without rebuilding it first.
            options = swSaveAsOptions_e.swSaveAsOptions_Silent Or _
                    swSaveAsOptions_e.swSaveAsOptions_Copy Or _
                    swSaveAsOptions_e.swSaveAsOptions_AvoidRebuildOnSave

            Dim errors As Integer
            Dim warnings As Integer
            result = model.Extension.SaveAs(newFileName, swSaveAsVersion_e.swSaveAsCurrentVersion, CInt(options), Nothing, errors, warnings)
        End If
        Return result
    End Function

    Public Function CanCopyDocument(ByVal document As IDocumentInfo, ByVal newFileName As String) As Boolean Implements IDocumentOperationService.CanCopyDocument
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Copies the file through SolidWorks by path alone, so unlike the other operations the
    ''' document does not need to be open.
    ''' </summary>
    Public Function CopyDocument(ByVal document As IDocumentInfo, ByVal newFileName As String) As Boolean Implements IDocumentOperationService.CopyDocument
        Dim copyError As swMoveCopyError_e
        ' The overwrite option lets the copy replace any existing file at newFileName.
        Dim copyOption As swMoveCopyOptions_e = swMoveCopyOptions_e.swMoveCopyOptionsOverwriteExistingDocs
        copyError = CType(SolidWorks.CopyDocument(document.FullPath, newFileName, String.Empty, String.Empty, CInt(copyOption)), swMoveCopyError_e)

        ' Only a zero error code counts as success; any non-zero value of swMoveCopyError_e yields
        ' False.
        If copyError = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Any exception raised while looking the document up is written to the trace and reported as
    ''' False.
    ''' </summary>
    Public Function CanRebuildDocument(ByVal document As IDocumentInfo) As Boolean Implements IDocumentOperationService.CanRebuildDocument
        If _solidWorks Is Nothing Or document Is Nothing Then
            Return False
        End If

        Dim result As Boolean = False
        Try
            Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
            If Not (model Is Nothing) Then
                result = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)
            result = False
        End Try

        Return result
    End Function

    Public Function RebuildDocument(ByVal document As IDocumentInfo, ByVal buildSubAssemblies As Boolean) As Boolean Implements IDocumentOperationService.RebuildDocument
        If _solidWorks Is Nothing Or document Is Nothing Then
            Return False
        End If

        Dim result As Boolean = False
        ' ForceRebuild3 takes a "top level only" switch, so the caller's buildSubAssemblies is
        ' inverted: True here means subassemblies are rebuilt too.
        Dim skipSubAssembly As Boolean = Not buildSubAssemblies

        Try
            Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
            If Not (model Is Nothing) Then
                ' ForceRebuild3 forces a full rebuild, whereas EditRebuildDocument uses
                ' EditRebuild3.
                result = model.ForceRebuild3(skipSubAssembly)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)
            result = False
        End Try
        Return result
    End Function

    Public Function CanEditRebuildDocument(ByVal document As IDocumentInfo) As Boolean Implements IDocumentOperationService.CanEditRebuildDocument
        Return True
    End Function

    Public Function EditRebuildDocument(ByVal document As IDocumentInfo) As Boolean Implements IDocumentOperationService.EditRebuildDocument
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        ' CanEditRebuildDocument does not check that the document is open; one that is not reports False.
        Return model IsNot Nothing AndAlso model.EditRebuild3()
    End Function

    ''' <summary>
    ''' Only sheets inside drawing documents can be activated, matching the one case ActivateFeature
    ''' handles.
    ''' </summary>
    Public Function CanActivateFeature(ByVal document As IDocumentInfo, ByVal feature As IFeatureInfo) As Boolean Implements IDocumentOperationService.CanActivateFeature
        If document.Type = DocumentType.Drawing AndAlso feature.Type = FeatureType.Sheet Then
            Return True
        End If
        Return False
    End Function

    Public Function ActivateFeature(ByVal document As IDocumentInfo, ByVal feature As IFeatureInfo) As Boolean Implements IDocumentOperationService.ActivateFeature
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then
            ' ModelDoc2.GetType, not Object.GetType, is called here; it returns the SolidWorks
            ' document type as an Integer, which is compared with the drawing constant.
            Select Case model.GetType()
                Case CInt(swDocumentTypes_e.swDocDRAWING)

                    Dim drawingDoc As DrawingDoc = DirectCast(model, DrawingDoc)
                    ' Sheets are activated by name, so feature.Name must match a sheet name in the
                    ' drawing.
                    Return drawingDoc.ActivateSheet(feature.Name)
            End Select
        End If
        ' Reached for documents that are not open and for any document type other than a drawing.
        Return False
    End Function

    Public Function CanSetSaveFlag(document As IDocumentInfo) As Boolean Implements IDocumentOperationService.CanSetSaveFlag
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function SetSaveFlag(document As IDocumentInfo) As Boolean Implements IDocumentOperationService.SetSaveFlag
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then
            ' SetSaveFlag marks the model as changed; reading GetSaveFlag back confirms the flag
            ' actually took effect before True is returned.
            model.SetSaveFlag()
            If model.GetSaveFlag = True Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Function CanReplaceReferencedDocument(document As IDocumentInfo, referencePath As String, newReferencePath As String) As Boolean Implements IDocumentOperationService.CanReplaceReferencedDocument
        Return True
    End Function

    Public Function ReplaceReferencedDocument(document As IDocumentInfo, referencePath As String, newReferencePath As String) As Boolean Implements IDocumentOperationService.ReplaceReferencedDocument
        ' The replacement is done on the session by file paths, so the referring document does not
        ' need to be open here.
        Return _solidWorks.ReplaceReferencedDocument(document.FullPath, referencePath, newReferencePath)
    End Function

#Region "IDisposable Support"
    ''' <summary>
    ''' Guards Dispose so the session field is cleared only on the first call.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls


    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If

            ' Clearing the field is the only cleanup; the SolidWorks session itself is not closed.
            Me._solidWorks = Nothing
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Finalization is suppressed because Dispose has already done the work.
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    Public Function CanReloadDocument(ByVal document As IDocumentInfo) As Boolean Implements IDocumentOperationService.CanReloadDocument
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reloads the open document from its own path on disk and drops any unsaved in-memory state.
    ''' </summary>
    Public Function ReloadDocument(ByVal document As IDocumentInfo) As Boolean Implements IDocumentOperationService.ReloadDocument
        Dim result As Boolean = False
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then
            ' The model's own path name is passed as the replacement, so this is a reload rather
            ' than a swap; only a return value of 1 is treated as success.
            Dim reloadResult As Integer = model.ReloadOrReplace(False, model.GetPathName(), True)
            If reloadResult = 1 Then
                result = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' A document that is not open is reported as not read-only, so False does not prove the file
    ''' is writable.
    ''' </summary>
    Public Function IsReadOnly(ByVal document As IDocumentInfo) As Boolean Implements IDocumentOperationService.IsReadOnly
        Dim result As Boolean = False
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then
            result = model.IsOpenedReadOnly()
        End If
        Return result
    End Function

    Public Function CanShowOpenDialog(ByVal initialDirectory As String) As Boolean Implements IDocumentOperationService.CanShowOpenDialog
        Return True
    End Function

    ''' <summary>
    ''' Temporarily points the working directory at initialDirectory so the dialog opened through
    ''' the Command call starts there.
    ''' </summary>
    Public Function ShowOpenDialog(ByVal initialDirectory As String) As Boolean Implements IDocumentOperationService.ShowOpenDialog
        ' The current directory is saved first so it can be restored once the command returns.
        Dim value As String = _solidWorks.GetCurrentWorkingDirectory()
        Dim tempValue As String = value
        ' A directory that does not exist is ignored, and the dialog starts in the unchanged
        ' working directory.
        If Directory.Exists(initialDirectory) Then
            tempValue = initialDirectory
        End If
        _solidWorks.SetCurrentWorkingDirectory(tempValue)
        Dim obj As Object = _solidWorks.Command(0, Nothing)
        ' Restores the previous working directory; if Command throws, this line is skipped and the
        ' temporary directory stays set.
        _solidWorks.SetCurrentWorkingDirectory(value)
        ' Always True: neither the dialog's outcome nor the Command result is checked.
        Return True
    End Function

    Public Function CanRunMacro(ByVal filePath As String, ByVal moduleName As String, ByVal methodName As String) As Boolean Implements IDocumentOperationService.CanRunMacro
        Return True
    End Function

    Public Function RunMacro(ByVal filePath As String, ByVal moduleName As String, ByVal methodName As String) As Boolean Implements IDocumentOperationService.RunMacro
        ' Passes the macro file, module and method straight to the session and returns whatever
        ' Boolean it reports.
        Return _solidWorks.RunMacro(filePath, moduleName, methodName)
    End Function

    ''' <summary>
    ''' Used by both close methods to confirm a close; a path counts as open only if GetOpenDocument
    ''' finds a model for it.
    ''' </summary>
    Public Function IsOpenDocument(ByVal path As String) As Boolean Implements IDocumentOperationService.IsOpenDocument
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(path)
        Return Not (model Is Nothing)
    End Function

    ''' <summary>
    ''' Works like RebuildDocument but takes a raw path; a document that is not open returns False
    ''' before the Try is entered.
    ''' </summary>
    Public Function Rebuild2(ByVal path As String, ByVal buildSubAssemblies As Boolean) As Boolean Implements IDocumentOperationService.Rebuild2
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(path)
        If model Is Nothing Then
            Return False
        End If

        Try
            Dim skipSubAssembly As Boolean = Not buildSubAssemblies
            Return model.ForceRebuild3(skipSubAssembly)
        Catch ex As Exception
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works like CloseDocument but takes a raw path and does not write a trace line.
    ''' </summary>
    Public Function CloseDocument2(ByVal path As String, ByVal saveChanges As Boolean) As Boolean Implements IDocumentOperationService.CloseDocument2
        If saveChanges Then
            SolidWorks.CloseDoc(path)
        Else
            SolidWorks.QuitDoc(path)
        End If

        Return Not IsOpenDocument(path)
    End Function

    ''' <summary>
    ''' Works like SaveDocument but takes a raw path and writes no trace line.
    ''' </summary>
    Public Function SaveDocument2(ByVal path As String) As Boolean Implements IDocumentOperationService.SaveDocument2
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(path)
        Dim result As Boolean
        If Not (model Is Nothing) Then

            Dim options As swSaveAsOptions_e = swSaveAsOptions_e.swSaveAsOptions_Silent

            Dim errors As Integer
            Dim warnings As Integer

            result = model.Save3(options, errors, warnings)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Works like SetModelParameterValue but takes a raw path instead of an IDocumentInfo.
    ''' </summary>
    Public Function SetModelParameterValue2(ByVal path As String, ByVal name As String, ByVal value As String,
                                           ByVal clearConfigValues As Boolean) As Boolean Implements IDocumentOperationService.SetModelParameterValue2

        Dim result As Boolean = False

        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(path)
        If Not (model Is Nothing) Then

            ' When asked, any configuration-specific property with this name is deleted from every
            ' configuration first, so only the document-level value set below remains.
            If clearConfigValues Then
                Dim configNames As List(Of String) = GetAsList(model.GetConfigurationNames())
                For Each config As String In configNames
                    Dim cpmConfig As CustomPropertyManager = model.Extension.CustomPropertyManager(config)

                    Dim namesConfig As List(Of String) = GetAsList(cpmConfig.GetNames())
                    ' The match is case-insensitive, and the stored spelling is the one passed to
                    ' Delete.
                    Dim searchNameConfig As String = GetRawName(name, namesConfig)
                    If Not String.IsNullOrEmpty(searchNameConfig) Then
                        cpmConfig.Delete(searchNameConfig)
                    End If
                Next
            End If

            ' An empty configuration name selects the document-level custom property manager
            ' rather than a configuration.
            Dim cpm As CustomPropertyManager = model.Extension.CustomPropertyManager("")

            Dim names As List(Of String) = GetAsList(cpm.GetNames())
            Dim searchName As String = GetRawName(name, names)
            ' A name found in no case becomes a new text property; an existing one has its value
            ' replaced through Set.
            If searchName = String.Empty Then
                cpm.Add2(name, CInt(swCustomInfoType_e.swCustomInfoText), value)
            Else
                cpm.Set(name, value)
            End If
            ' True means only that the document was open; the return values of Add2 and Set are
            ' not checked.
            result = True

        End If

        Return result
    End Function

    ''' <summary>
    ''' Works like OpenDocument but takes a raw path and also disables the session's lightweight
    ''' default.
    ''' </summary>
    Public Function OpenDocumentResolved(ByVal path As String) As Boolean Implements IDocumentOperationService.OpenDocumentResolved
        Trace.WriteLine(String.Format("Opening document {0}", path))
        If Not IO.File.Exists(path) Then
            Throw New FileNotFoundException("Could not open document. Document not found", path)
        End If

        Dim swModel As ModelDoc2 = Nothing
        Dim swDocSpec As DocumentSpecification

        swDocSpec = SolidWorks.GetOpenDocSpec(path)
        swDocSpec.LightWeight = False
        ' Turning off UseLightWeightDefault stops the session default from making components
        ' lightweight again despite LightWeight being False.
        swDocSpec.UseLightWeightDefault = False

        swModel = SolidWorks.OpenDoc7(swDocSpec)
        SolidWorks.ActivateDoc(path)

        Return Not (swModel Is Nothing)
    End Function

    ''' <summary>
    ''' Writes a document-level custom text property, creating it if no property of that name exists
    ''' in any case and overwriting it otherwise.
    ''' </summary>
    Public Function SetModelParameterValue(ByVal document As IDocumentInfo, ByVal name As String, ByVal value As String,
                                           ByVal clearConfigValues As Boolean) As Boolean Implements IDocumentOperationService.SetModelParameterValue
        Dim result As Boolean = False

        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
        If Not (model Is Nothing) Then

            If clearConfigValues Then
                Dim configNames As List(Of String) = GetAsList(model.GetConfigurationNames())
                For Each config As String In configNames
                    Dim cpmConfig As CustomPropertyManager = model.Extension.CustomPropertyManager(config)

                    Dim namesConfig As List(Of String) = GetAsList(cpmConfig.GetNames())
                    Dim searchNameConfig As String = GetRawName(name, namesConfig)
                    If Not String.IsNullOrEmpty(searchNameConfig) Then
                        cpmConfig.Delete(searchNameConfig)
                    End If
                Next
            End If

            Dim cpm As CustomPropertyManager = model.Extension.CustomPropertyManager("")

            Dim names As List(Of String) = GetAsList(cpm.GetNames())
            Dim searchName As String = GetRawName(name, names)
            If searchName = String.Empty Then
                cpm.Add2(name, CInt(swCustomInfoType_e.swCustomInfoText), value)
            Else
                cpm.Set(name, value)
            End If
            result = True

        End If

        Return result
    End Function

    ''' <summary>
    ''' Finds the stored spelling of searchName in names, ignoring case, and returns String.Empty
    ''' when it is absent; for example "material" against {"Material"} returns "Material".
    ''' </summary>
    Private Function GetRawName(ByVal searchName As String, ByVal names As IEnumerable(Of String)) As String
        ' With duplicate matches that differ only in case, FirstOrDefault returns the first one in
        ' list order.
        Dim result As String = names.Where(Function(name As String) String.Equals(searchName, name, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault()
        If result Is Nothing Then
            Return String.Empty
        Else
            Return result
        End If
    End Function

    ''' <summary>
    ''' Turns the Object arrays returned by SolidWorks calls into a List(Of String); Nothing or any
    ''' non-array value gives an empty list.
    ''' </summary>
    Private Function GetAsList(ByVal array As Object) As List(Of String)
        Dim result As List(Of String) = New List(Of String)()
        Dim myArray As Array = TryCast(array, Array)

        If Not (myArray Is Nothing) Then
            Dim arrayList As ArrayList = New ArrayList(myArray)
            ' Each element is converted to String by the For Each declaration as it is added.
            For Each item As String In arrayList
                result.Add(item)
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Replaces an assembly component, selected by name, with the file at newPath using
    ''' configuration config; non-assembly documents return False at once.
    ''' </summary>
    Public Function ReplaceComponents(document As IDocumentInfo, oldName As String, newPath As String, config As String, allInstances As Boolean, reAttachMates As Boolean) As Boolean Implements IDocumentOperationService.ReplaceComponents
        If document.Type = DocumentType.Assembly Then

            Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)
            If model Is Nothing Then
                Return False
            End If

            ' Select the component
            Dim searchName As String = oldName

            ' Selects the component by name with type "COMPONENT"; the Append argument is False,
            ' so any earlier selection is replaced and ReplaceComponents acts on this one alone.
            Dim result = model.Extension.SelectByID2(searchName, "COMPONENT", 0, 0,
                                                     0, False, 0, Nothing, 0)

            ' Do we have a selection?
            Dim componentResult As Boolean = False
            If (result) Then
                ' Replace it
                Dim swAssy As AssemblyDoc = DirectCast(model, AssemblyDoc)
                componentResult = swAssy.ReplaceComponents(newPath, config, allInstances, reAttachMates)

                ' The selection is cleared after replacing so it does not carry into later
                ' operations on the model.
                model.ClearSelection2(True)

                Return componentResult
            End If

        End If
        ' Returned when the document is not an open assembly or the component could not be
        ' selected.
        Return False
    End Function

    ''' <summary>
    ''' Collects the paths of every open document the session reports as visible, in the order the
    ''' enumerator returns them.
    ''' </summary>
    Public Function GetVisibleDocuments() As List(Of System.String) Implements IDocumentOperationService.GetVisibleDocuments
        Dim swDocs As EnumDocuments2 = _solidWorks.EnumDocuments2()
        Dim swDoc As ModelDoc2 = Nothing
        Dim fetched As Integer = 0
        Dim visibleDocs As List(Of String) = New List(Of String)()

        swDoc = Nothing
        fetched = 0
        Do
            ' Next fetches one document at a time into swDoc; the loop ends at the first Nothing,
            ' which marks the end of the enumeration.
            swDocs.[Next](1, swDoc, fetched)
            If Not (swDoc Is Nothing) Then
                If swDoc.Visible Then
                    visibleDocs.Add(swDoc.GetPathName())
                End If
            End If
        Loop While Not (swDoc Is Nothing)

        Return visibleDocs
    End Function

    Public Sub CloseAllDocuments()

    End Sub

    ''' <summary>
    ''' Returns how many components of an open assembly are loaded lightweight; 0 also covers
    ''' documents that are not assemblies or are not open.
    ''' </summary>
    Function GetLightweightCount(document As IDocumentInfo) As Integer Implements IDocumentOperationService.GetLightweightCount
        If document.Type = DocumentType.Assembly Then

            Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(document.FullPath)

            If model Is Nothing Then
                ' Document not open
                Return 0
            End If

            ' The direct cast is valid only because the document type was checked as Assembly
            ' above.
            Dim assyDoc As AssemblyDoc = DirectCast(model, AssemblyDoc)

            Return assyDoc.GetLightWeightComponentCount()
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Works like SaveAllReferencedDocuments but takes a raw path; only the session is checked for
    ''' Nothing.
    ''' </summary>
    Public Function SaveAllReferencedDocuments2(ByVal path As String) As Boolean Implements IDocumentOperationService.SaveAllReferencedDocuments2
        If _solidWorks Is Nothing Then
            Return False
        End If

        Dim result As Boolean = False

        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(path)
        If Not (model Is Nothing) Then

            Dim options As swSaveAsOptions_e = swSaveAsOptions_e.swSaveAsOptions_Silent Or swSaveAsOptions_e.swSaveAsOptions_SaveReferenced

            Dim errors As Integer
            Dim warnings As Integer

            result = model.Save3(options, errors, warnings)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Works like SaveDocumentWithOptions but takes a raw path and writes no trace line.
    ''' </summary>
    Public Function SaveDocumentWithOptions2(ByVal path As String, ByVal silent As Boolean, ByVal avoidRebuild As Boolean, ByVal references As Boolean) As Boolean Implements IDocumentOperationService.SaveDocumentWithOptions2
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(path)
        Dim result As Boolean
        If Not (model Is Nothing) Then

            Dim options As swSaveAsOptions_e
            If silent Then
                options = options Or swSaveAsOptions_e.swSaveAsOptions_Silent
            End If
            If avoidRebuild Then
                options = options Or swSaveAsOptions_e.swSaveAsOptions_AvoidRebuildOnSave
            End If
            If references Then
                options = options Or swSaveAsOptions_e.swSaveAsOptions_SaveReferenced
            End If

            Dim errors As Integer
            Dim warnings As Integer

            result = model.Save3(options, errors, warnings)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Writes a copy to targetPath; Copy is always set, and the three switches add Silent,
    ''' AvoidRebuildOnSave and SaveReferenced.
    ''' </summary>
    Public Function SaveDocumentAsCopyWithOptions2(ByVal path As String, ByVal targetPath As String, silent As Boolean, avoidRebuild As Boolean, references As Boolean) As Boolean Implements IDocumentOperationService.SaveDocumentAsCopyWithOptions2
        Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(path)
        Dim result As Boolean
        If Not (model Is Nothing) Then
            ' Starting from Copy keeps the open model pointing at its original file whatever
            ' switches are chosen.
            Dim options As swSaveAsOptions_e = swSaveAsOptions_e.swSaveAsOptions_Copy
            If silent Then
                options = options Or swSaveAsOptions_e.swSaveAsOptions_Silent
            End If
            If avoidRebuild Then
                options = options Or swSaveAsOptions_e.swSaveAsOptions_AvoidRebuildOnSave
            End If
            If references Then
                options = options Or swSaveAsOptions_e.swSaveAsOptions_SaveReferenced
            End If

            Dim errors As Integer
            Dim warnings As Integer
            result = model.Extension.SaveAs(targetPath, swSaveAsVersion_e.swSaveAsCurrentVersion, CInt(options), Nothing, errors, warnings)
        End If
        Return result
    End Function

    ''' <summary>
    ''' For a document that is not open: opens it fully, marks it changed, saves it in place and
    ''' closes it again; an already open document is left untouched.
    ''' </summary>
    Public Sub DoOfflineMagic(ByVal path As String) Implements IDocumentOperationService.DoOfflineMagic
        If IsOpenDocument(path) Then

        Else
            ' A missing file makes OpenDocumentResolved throw FileNotFoundException, which
            ' propagates out of this method.
            OpenDocumentResolved(path)
            Dim model As ModelDoc2 = _solidWorks.GetOpenDocument(path)
            If Not (model Is Nothing) Then
                ' Setting the save flag makes the following save write the file even if opening
                ' left nothing changed.
                model.SetSaveFlag()
                ' Saves silently and without rebuilding, and leaves referenced documents unsaved.
                SaveDocumentWithOptions2(path, True, True, False)
                ' Closing after the save, with changes discarded, leaves the file on disk exactly
                ' as it was just written.
                CloseDocument2(path, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Brings an already open document to the front by path; a null or empty path returns without
    ''' doing anything.
    ''' </summary>
    Public Sub ActivateDocument(ByVal path As String) Implements IDocumentOperationService.ActivateDocument

        If String.IsNullOrEmpty(path) Then
            Return
        End If

        Dim errors As Integer
        ' The errors value filled in by ActivateDoc2 is not read, so a failed activation goes
        ' unreported.
        _solidWorks.ActivateDoc2(path, True, errors)
    End Sub
End Class
