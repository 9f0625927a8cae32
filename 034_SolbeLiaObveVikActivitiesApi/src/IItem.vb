' Item in a tree, inheriting IVariableSource. Each item links to its parent and child items, to
' its backing BOM row and document, and to a definition. It also exposes a level, position, unit
' of measure and an untyped variables dictionary.
Imports System.Collections.Generic
Imports System.Collections

Public Interface IItem
    Inherits IVariableSource

    ReadOnly Property Parent As IItem
    ReadOnly Property Id As String
    ReadOnly Property BomRow As IBomRow
    ReadOnly Property Document As IDocument
    ''' <summary>
    ''' LevelOffset is the only writable member of this interface.
    ''' </summary>
    Property LevelOffset As Integer
    ReadOnly Property Level As Integer
    ReadOnly Property ChildItems As IEnumerable(Of IItem)
    ReadOnly Property Variables As IDictionary
    ReadOnly Property Position As Integer
    ReadOnly Property Definition As IItemDefinition
    ReadOnly Property UnitOfMeasure As Double?

End Interface
