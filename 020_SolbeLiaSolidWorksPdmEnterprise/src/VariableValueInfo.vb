' Carries one variable, the value to write and the configuration name that
' Folder.SetVariableValues uses.
Imports System

Public Class VariableValueInfo
	Public Sub New()
	End Sub

	<CLSCompliant(False)> _
	Public Property Variable() As Variable

	Public Property Value() As Object

	Public Property Configuration() As String
End Class
