''' <summary>
''' Service for managing a document in the CAD system
''' </summary>
Public Interface IDocumentOperationService

    ''' <summary>
    ''' Gets a value indicating whether the document is read-only
    ''' </summary>
    Function IsReadOnly(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Determines if the document can be reloaded
    ''' </summary>
    Function CanReloadDocument(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Reloads the document from disk
    ''' </summary>
    ''' <returns>True if the document was reloaded successfully, false otherwise</returns>
    Function ReloadDocument(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Determines if the document can be opened
    ''' </summary>
    Function CanOpenDocument(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Opens a document given its file name
    ''' </summary>
    ''' <returns>true if the document was opened successfully, false otherwise</returns>
    Function OpenDocument(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Determines if the document can be closed
    ''' </summary>
    Function CanCloseDocument(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Closes a document
    ''' </summary>
    ''' <param name="saveChanges">Indicates if the document should be saved first</param>
    ''' <returns>true if the document was closed successfully, false otherwise</returns>
    Function CloseDocument(ByVal document As IDocumentInfo, ByVal saveChanges As Boolean) As Boolean

    ''' <summary>
    ''' Determines if the document can be saved
    ''' </summary>
    Function CanSaveDocument(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Saves a document
    ''' </summary>
    ''' <returns>true if succeeded, false otherwise</returns>
    Function SaveDocument(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Takes the same document as SaveDocument plus three flags and has no Can companion;
    ''' SaveDocumentWithOptions2 takes the same flags keyed by path.
    ''' </summary>
    Function SaveDocumentWithOptions(ByVal document As IDocumentInfo, ByVal silent As Boolean, ByVal avoidRebuild As Boolean, ByVal references As Boolean) As Boolean

    ''' <summary>
    ''' Determines if the document can save all referenced documents
    ''' </summary>
    Function CanSaveAllReferencedDocuments(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Saves all referenced documents from the specified document
    ''' </summary>
    Function SaveAllReferencedDocuments(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Determines if the document can be saved in the new file path with a new name
    ''' </summary>
    Function CanSaveDocumentAs(ByVal document As IDocumentInfo, ByVal newFileName As String) As Boolean

    ''' <summary>
    ''' Saves a document under a new name
    ''' </summary>
    ''' <param name="newFileName">The path and new name of the document</param>
    ''' <returns>true if succeeded, false otherwise</returns>
    Function SaveDocumentAs(ByVal document As IDocumentInfo, ByVal newFileName As String) As Boolean

    ''' <summary>
    ''' Determines if the document can be copied in the new file path with a new name
    ''' </summary>
    Function CanCopyDocument(ByVal document As IDocumentInfo, ByVal newFileName As String) As Boolean

    ''' <summary>
    ''' Copies a document under a new name
    ''' </summary>
    ''' <param name="newFileName">The path and new name of the document</param>
    ''' <returns>true if succeeded, false otherwise</returns>
    Function CopyDocument(ByVal document As IDocumentInfo, ByVal newFileName As String) As Boolean

    ''' <summary>
    ''' Determines if the document can be saved as a copy in the new file path with a new name
    ''' </summary>
    Function CanSaveDocumentAsCopy(ByVal document As IDocumentInfo, ByVal newFileName As String) As Boolean

    ''' <summary>
    ''' Saves a document as a copy under a new name
    ''' </summary>
    ''' <param name="newFileName">The path and new name of the copy</param>
    ''' <returns>true if succeeded, false otherwise</returns>
    Function SaveDocumentAsCopy(ByVal document As IDocumentInfo, ByVal newFileName As String) As Boolean

    ''' <summary>
    ''' Determines if the specified document can be rebuilt
    ''' </summary>
    Function CanRebuildDocument(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Rebuilds an assembly document
    ''' </summary>
    ''' <returns>true if succeeded, false otherwise</returns>
    Function RebuildDocument(ByVal document As IDocumentInfo, ByVal buildSubAssemblies As Boolean) As Boolean

    ''' <summary>
    ''' Determines if the specified document can be rebuilt after it is opened
    ''' </summary>
    Function CanEditRebuildDocument(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Rebuild a document right after it is opened
    ''' </summary>
    Function EditRebuildDocument(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Determines if a feature can be activated in a document tree
    ''' </summary>
    ''' <param name="document">The document the tree of which contains the feature</param>
    Function CanActivateFeature(ByVal document As IDocumentInfo, ByVal feature As IFeatureInfo) As Boolean

    ''' <summary>
    ''' Activates a feature in a document tree and adds it to the document selection
    ''' </summary>
    ''' <param name="document">The document the tree of which contains the feature</param>
    ''' <param name="feature">The feature to be activated/selected</param>
    Function ActivateFeature(ByVal document As IDocumentInfo, ByVal feature As IFeatureInfo) As Boolean

    ''' <summary>
    ''' Determine if the Save flag may be set
    ''' </summary>
    Function CanSetSaveFlag(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Set Save flag
    ''' </summary>
    Function SetSaveFlag(ByVal document As IDocumentInfo) As Boolean

    ''' <summary>
    ''' Determine if the document reference may be replaced
    ''' </summary>
    Function CanReplaceReferencedDocument(ByVal document As IDocumentInfo, ByVal referencePath As String, _
                    ByVal newReferencePath As String) As Boolean

    ''' <summary>
    ''' Replaces a reference of an embedded document with new document.
    ''' The old reference of the embedded document will then be lost
    ''' and integrated with the newly referenced document whatever it
    ''' is. So the configuration and reference data can be changed and
    ''' available to parameters editing.
    ''' </summary>
    ''' <param name="referencePath">The path of the current reference</param>
    ''' <param name="newReferencePath">The path of the new reference</param>
    Function ReplaceReferencedDocument(ByVal document As IDocumentInfo, ByVal referencePath As String, _
                    ByVal newReferencePath As String) As Boolean

    ''' <summary>
    ''' Works on a directory rather than a document, paired with ShowOpenDialog below.
    ''' </summary>
    Function CanShowOpenDialog(ByVal initialDirectory As String) As Boolean

    Function ShowOpenDialog(ByVal initialDirectory As String) As Boolean

    ''' <summary>
    ''' A macro is identified by file path, module name and method name; RunMacro takes the same
    ''' three values.
    ''' </summary>
    Function CanRunMacro(ByVal filePath As String, ByVal moduleName As String, ByVal methodName As String) As Boolean

    Function RunMacro(ByVal filePath As String, ByVal moduleName As String, ByVal methodName As String) As Boolean

    ''' <summary>
    ''' Sets a parameter by name with a string value rather than a ParameterValue and has no Can
    ''' companion; SetModelParameterValue2 does the same for a document given by path.
    ''' </summary>
    Function SetModelParameterValue(document As IDocumentInfo, name As String, value As String, clearConfigValues As Boolean) As Boolean

    ''' <summary>
    ''' The old component is named by oldName, while its replacement is given as a path in newPath.
    ''' </summary>
    Function ReplaceComponents(document As IDocumentInfo, oldName As String, newPath As String, config As String, allInstances As Boolean, _
                reAttachMates As Boolean) As Boolean

    ''' <summary>
    ''' Returns plain strings, not IDocumentInfo, so callers resolve documents from them themselves.
    ''' </summary>
    Function GetVisibleDocuments() As List(Of String)

    Function GetLightweightCount(document As IDocumentInfo) As Integer

    ''' <summary>
    ''' Path-based, like the members below ending in 2, which take a path string where their
    ''' namesakes above take an IDocumentInfo.
    ''' </summary>
    Function IsOpenDocument(ByVal path As String) As Boolean

    Function SetModelParameterValue2(ByVal path As String, name As String, value As String, ByVal clearConfigValues As Boolean) As Boolean

    ''' <summary>
    ''' Takes a path and, unlike OpenDocument, has no Can companion.
    ''' </summary>
    Function OpenDocumentResolved(ByVal path As String) As Boolean

    Function SaveDocument2(ByVal path As String) As Boolean

    ''' <summary>
    ''' Path-keyed twin of RebuildDocument, with the same buildSubAssemblies flag.
    ''' </summary>
    Function Rebuild2(ByVal path As String, ByVal buildSubAssemblies As Boolean) As Boolean

    Function CloseDocument2(ByVal path As String, ByVal saveChanges As Boolean) As Boolean

    Function SaveDocumentWithOptions2(ByVal path As String, ByVal silent As Boolean, ByVal avoidRebuild As Boolean, ByVal references As Boolean) As Boolean

    ''' <summary>
    ''' Has no IDocumentInfo counterpart: SaveDocumentAsCopy takes no flags and
    ''' SaveDocumentWithOptions writes no copy.
    ''' </summary>
    Function SaveDocumentAsCopyWithOptions2(ByVal path As String, targetPath As String, ByVal silent As Boolean, ByVal avoidRebuild As Boolean, ByVal references As Boolean) As Boolean

    Function SaveAllReferencedDocuments2(ByVal path As String) As Boolean
    ''' <summary>
    ''' Returns nothing, so a caller cannot tell whether it succeeded.
    ''' </summary>
    Sub DoOfflineMagic(ByVal path As String)

    ''' <summary>
    ''' Same name as IActiveDocumentService.ActivateDocument; a class implementing both interfaces
    ''' must map each through its own Implements clause.
    ''' </summary>
    Sub ActivateDocument(ByVal path As String)

End Interface
