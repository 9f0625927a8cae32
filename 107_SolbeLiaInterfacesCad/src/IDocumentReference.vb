' Declares one entry in a document's reference tree, with the referenced file and configuration,
' display and suppression state, BOM data, classification and mass properties. Children holds the
' nested references, so the tree is walked from the top entry downward.
Imports SolbeLia.ObveVik.Activities.Api

''' <summary>
''' Represents a solid component of an assembly
''' </summary>
''' <remarks></remarks>
Public Interface IDocumentReference
    Inherits IDisposable

    ReadOnly Property Name As String
    ReadOnly Property ReferencedDocumentPath As String
    ReadOnly Property ReferencedConfigurationName As String
    ReadOnly Property IsSuppressed As Boolean
    ReadOnly Property IsVirtual As Boolean

    ReadOnly Property ExcludeFromBom As Boolean
    ReadOnly Property IsEnvelope As Boolean

    ReadOnly Property ComponentReference As String
    ''' <summary>
    ''' Nullable, so Nothing stays distinct from ComponentDisplayState.Unknown.
    ''' </summary>
    ReadOnly Property ComponentDisplayState As ComponentDisplayState?
    ReadOnly Property PartNumber As String

    ReadOnly Property Children As IEnumerable(Of IDocumentReference)

    ReadOnly Property ClassificationBitmask As ClassificationBitmask

    ReadOnly Property IsPart As Boolean
    ReadOnly Property IsDrawing As Boolean

    ReadOnly Property IsCutListItem As Boolean
    ReadOnly Property IsAssembly As Boolean

    ReadOnly Property Key As String

    Property Index As Integer
    Property RowNumber As Integer

    ReadOnly Property MassProperties As IMassProperties
    Property Variables As IDictionary(Of String, Object)

    ''' <summary>
    ''' HasBomQuantity tells whether BomQuantity holds a real value, since a Double cannot be
    ''' Nothing.
    ''' </summary>
    ReadOnly Property BomQuantity As Double
    ReadOnly Property HasBomQuantity As Boolean

    ReadOnly Property BomQuantityPropertyName As String
End Interface
