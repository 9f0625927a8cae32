''' <summary>
''' Read-only description of one document, inheriting IVariableSource. It gives the file name, full
''' path and Key, plus flags for part, assembly, drawing, sheet metal, weldment and virtual kinds.
''' </summary>
Public Interface IDocument
    Inherits IVariableSource

    ReadOnly Property FileName As String
    ReadOnly Property FullPath As String
    ReadOnly Property IsSheetMetal As Boolean
    ReadOnly Property IsWeldment As Boolean
    ReadOnly Property IsPart As Boolean
    ReadOnly Property IsAssembly As Boolean
    ReadOnly Property IsDrawing As Boolean
    ReadOnly Property Key As String
    ReadOnly Property IsVirtual As Boolean
End Interface
