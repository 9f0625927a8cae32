''' <summary>
''' Read-only contracts for describing numbered revisions of a COM object and for a resolver that
''' reports a revision range, the available revisions and a default one.
''' </summary>
Public Interface IComObjectRevision

    ReadOnly Property Revision As Integer

    ReadOnly Property Guid As Guid

    ReadOnly Property RegistryKeyName As String

    ReadOnly Property ProgId As String

    ReadOnly Property Name As String

    ReadOnly Property Exists As Boolean

    ReadOnly Property IsDefault As Boolean

End Interface

Public Interface IComObjectRevisionResolver

    ReadOnly Property BaseClassId As String

    ReadOnly Property MinRevision As Integer

    ReadOnly Property MaxRevision As Integer

    ''' <summary>
    ''' Each revision carries its own Exists and IsDefault flags, which callers can check item by
    ''' item.
    ''' </summary>
    ReadOnly Property AvailableRevisions As IEnumerable(Of IComObjectRevision)

    ReadOnly Property DefaultRevision As IComObjectRevision

End Interface
