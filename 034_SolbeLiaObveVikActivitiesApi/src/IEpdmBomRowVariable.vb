''' <summary>
''' Name and untyped Object value pair, as listed in a bill-of-materials row.
''' </summary>
Public Interface IEpdmBomRowVariable
    Property Name As String
    Property Value As Object
End Interface
