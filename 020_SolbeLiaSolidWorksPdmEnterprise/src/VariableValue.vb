''' <summary>
''' Carries a variable value with its configuration, version, variable name and id, and has no
''' logic.
''' </summary>
<CLSCompliant(False)>
Public Class VariableValue
    Public Property Configuration As String
    Public Property Version As Integer
    Public Property VariableName As String
    Public Property VariableId As Integer
    Public Property Variable As Variable
    Public Property Value As Object
End Class
