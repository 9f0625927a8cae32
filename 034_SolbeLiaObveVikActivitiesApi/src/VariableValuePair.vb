''' <summary>
''' Plain holder pairing an IEpdmVariable with a string value.
''' </summary>
Public Class VariableValuePair
	Public Property Variable As IEpdmVariable
	Public Property Value As String
End Class
