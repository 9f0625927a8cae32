' Kinds of link between documents in copy mode, with short aliases for the first three.
Namespace CopyMode
Public Enum DocumentReferenceType
    ReferencedDocument
    ReferencingDocument
    MissingReference
    ''' <summary>
    ''' These aliases share values 0, 1 and 2 with the first three members, so Component, which
    ''' follows Missing, takes 3.
    ''' </summary>
    Child = ReferencedDocument
    Parent = ReferencingDocument
    Missing = MissingReference
    Component
    Rcfs
    SameLocation
    CalculatedFromDrawingNumber
    Original
    ReferenceCollection
End Enum
End Namespace
