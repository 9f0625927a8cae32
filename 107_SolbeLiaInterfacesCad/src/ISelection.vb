''' <summary>
''' Describes one selected item in a selection tree: its name and path, whether it is the root, its
''' parent, document type and classification, and flags for part, assembly, drawing, cut list,
''' weldment, sheet metal and mirror cases. Variables are read and written by reference string
''' through the default property, and HasVariable lets callers check first.
''' </summary>
Public Interface ISelection

    ReadOnly Property [Name] As String
    ReadOnly Property [FullPath] As String
    ReadOnly Property [IsRoot] As Boolean

    Default Property VariableValue(ByVal variableRef As String) As String
    ReadOnly Property HasVariable(ByVal variableRef As String) As Boolean

    ReadOnly Property IsPart As Boolean
    ReadOnly Property IsAssembly As Boolean
    ReadOnly Property IsDrawing As Boolean

    ReadOnly Property IsCutListItem As Boolean

    ReadOnly Property IsWeldmentCutListItem As Boolean
    ReadOnly Property IsWeldmentPart As Boolean

    ReadOnly Property IsSheetMetalCutListItem As Boolean
    ReadOnly Property IsSheetMetalPart As Boolean

    ReadOnly Property IsMirrorPart As Boolean
    ReadOnly Property IsReferencingOtherPart As Boolean
    ReadOnly Property IsExternallySavedCutListItem As Boolean

    ReadOnly Property IsItem As Boolean

    ReadOnly Property DocumentType As DocumentType

    ReadOnly Property Parent As ISelection

    ReadOnly Property Classification As ClassificationBitmask
End Interface
