''' <summary>
''' Plain holder pairing a variable's value with its name, id, configuration and version.
''' </summary>
Public Class VariableValue
	Public Property Configuration As String
	Public Property Version As Integer
	Public Property VariableName As String
	Public Property VariableId As Integer
	Public Property Variable As IEpdmVariable
	Public Property Value As Object
End Class
