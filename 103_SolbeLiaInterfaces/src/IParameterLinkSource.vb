''' <summary>
''' What a parameter link needs from its adapter to read and write its link data: the schemas of
''' the link document and the list the links register themselves in.
''' </summary>
Public Interface IParameterLinkSource

    ReadOnly Property ParameterLinks As System.Collections.Generic.List(Of ParameterLink)

    Function GetSchemaSource() As ISchemaSource

End Interface
