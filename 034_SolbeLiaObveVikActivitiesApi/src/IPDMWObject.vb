''' <summary>
''' Base for objects read from a Workgroup PDM vault.
''' </summary>
Public Interface IPDMWObject
End Interface
