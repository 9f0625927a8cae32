''' <summary>
''' Mutable name and description pair; IItem exposes one as its Definition.
''' </summary>
Public Interface IItemDefinition
    Property Name As String
    Property Description As String
End Interface
