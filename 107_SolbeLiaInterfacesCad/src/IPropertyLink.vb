''' <summary>
''' Links a named property to a target chosen from PropertyLinkTarget; CurrentDocument is 0 and
''' therefore the default.
''' </summary>
Public Interface IPropertyLink

    ReadOnly Property Target As PropertyLinkTarget
    ReadOnly Property PropertyName As String
End Interface

Public Enum PropertyLinkTarget
    CurrentDocument
    ViewSpecifiedByAnnotation
    ViewSpecifiedInSheetProperties
    AnnotationTargetComponent
    AnnotationTargetCutListItem
End Enum
