''' <summary>
''' Defines a reference to a variable.
''' </summary>
Public Class VariableReference
	Inherits ProfileSectionReference

''' <summary>
''' Adds no behavior. The type alone marks the reference as a variable.
''' </summary>
Public Sub New(sectionRef As String)
    MyBase.New(sectionRef)
End Sub
End Class
