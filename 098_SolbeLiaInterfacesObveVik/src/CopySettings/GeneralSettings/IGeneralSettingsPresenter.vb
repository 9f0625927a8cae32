' General switches of a copy profile: the default operation and where to look for drawings.
Namespace CopySettings.GeneralSettings
Public Interface IGeneralSettingsPresenter
    Inherits Application.IPresenter
    Property OperationToPerform() As CopyMode.CopyOperation
    ''' <summary>
    ''' The three drawing searches cover the document folder, its subfolders and references.
    ''' </summary>
    Property SearcDrawingsInDocumentFolder() As Boolean
    Property SearchDrawingsInSubFolders() As Boolean
    Property SearcDrawingsByReference() As Boolean
    ''' <summary>
    ''' Each Recurse flag sits beside the matching Include or Search flag for referenced or
    ''' referencing documents.
    ''' </summary>
    Property IncludeReferencedDocuments() As Boolean
    Property RecurseReferencedDocuments() As Boolean
    Property SearchForReferencingDocuments() As Boolean
    Property RecurseReferencingDocuments() As Boolean
    Property DoNotCopySuppressedComponents() As Boolean
    Property OpenCopiedDocument() As Boolean
End Interface
End Namespace
