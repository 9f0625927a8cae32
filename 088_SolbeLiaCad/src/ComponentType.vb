''' <summary>
''' Kinds of component, tested as flags against Component.Type. The values are the bits of the
''' SelectionType that Component.Type reports; a drawing listed under its model is a related
''' document.
''' </summary>
<Flags()>
Public Enum ComponentType
    PartComponent = 4
    AssemblyComponent = 8
    DrawingComponent = 16
    Drawing = 16
    RelatedDocument = 16
    CutListItemComponent = 64
    CutListItem = 64
End Enum
