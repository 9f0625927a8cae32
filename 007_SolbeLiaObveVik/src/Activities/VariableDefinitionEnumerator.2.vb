' Supplies the items for the base enumerator by wrapping every variable of the application
' profile's root in a VariableDefinition.
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
Partial Public Class VariableDefinitionEnumerator
    Inherits VariableEnumeratorBase

    Protected Overrides Iterator Function GetItems() As IEnumerable(Of IVariableDefinition)
        For Each letVariableSection In ObveVik.DocumentManagerMode.Application.Profile.Root.Variables.AllVariables
            ' A null or empty _groupId yields every variable; otherwise only variables whose
            ' parent Id matches are yielded.
            If String.IsNullOrEmpty(_groupId) OrElse letVariableSection.Parent.Id = _groupId Then
                Yield New VariableDefinition(letVariableSection)
            End If
        Next
    End Function

End Class
End Namespace
