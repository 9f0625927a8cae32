Namespace CopyMode
''' <summary>
''' Numbered from 0 in declaration order. Inserting a member changes the numbers of the members
''' after it.
''' </summary>
Public Enum DocumentReferenceType
    ReferencedDocument
    ReferencingDocument
    ''' <summary>
    ''' MissingReference marks a link whose target document was not found.
    ''' </summary>
    MissingReference
End Enum
End Namespace
