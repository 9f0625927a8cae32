''' <summary>
''' Named property whose string Value is writable while Name is read-only.
''' </summary>
Public Interface IPDMWProperty
    Inherits IPDMWObject
    Property Value As String
    ReadOnly Property Name As String
End Interface
