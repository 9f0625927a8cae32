''' <summary>
''' Base of the API objects that carry variables: documents, configurations, BOM rows, items and
''' ObveVik itself.
''' </summary>
Public Interface IVariableSource
    Property ValueSource As VariableValueSource
End Interface
