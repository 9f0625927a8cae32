''' <summary>
''' Read-only view of one bill-of-materials row, inheriting IVariableSource. It ties the row to its
''' nesting Level, its parent row, its keys, its document and the configuration or feature it
''' references. It adds flags for the row's kind and visibility, its position number and an optional
''' unit of measure.
''' </summary>
Public Interface IBomRow
    Inherits IVariableSource

    ReadOnly Property Level As Integer
    ''' <summary>
    ''' ObeyPromote defaults to False, so callers that leave it out get the non-promote parent
    ''' lookup.
    ''' </summary>
    ReadOnly Property Parent(Optional ObeyPromote As Boolean = False) As IBomRow
    ReadOnly Property Key As String
    ReadOnly Property InstanceKey As String
    ReadOnly Property ReferenceKey As String
    ReadOnly Property Document As IDocument
    ReadOnly Property IsPart As Boolean
    ReadOnly Property IsAssembly As Boolean
    ReadOnly Property IsDrawing As Boolean
    ReadOnly Property IsCutListItem As Boolean
    ReadOnly Property IsWeldmentCutListItem As Boolean
    ReadOnly Property IsSheetMetalCutListItem As Boolean
    ReadOnly Property ReferencedConfigurationName As String
    ReadOnly Property ReferencedFeatureName As String
    ReadOnly Property PositionNumber As Integer
    ReadOnly Property HideComponents As Boolean
    ReadOnly Property IsHidden As Boolean
    ReadOnly Property PromoteComponents As Boolean
    ReadOnly Property IsSuppressed As Boolean
    ReadOnly Property ExcludeFromBom As Boolean
    ''' <summary>
    ''' Nullable, so a row may carry no unit of measure at all.
    ''' </summary>
    ReadOnly Property UnitOfMeasure As Double?
End Interface
