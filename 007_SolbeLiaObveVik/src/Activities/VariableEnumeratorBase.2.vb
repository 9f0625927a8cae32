' Subclasses choose what is enumerated by overriding GetItems, and the enumerator walks that
' sequence lazily. The base GetItems yields nothing.
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
Partial Public MustInherit Class VariableEnumeratorBase
    Protected Overridable Iterator Function GetItems() As IEnumerable(Of IVariableDefinition)
    End Function

    Private Iterator Function GetEnumeratorImpl() As IEnumerator(Of IVariableDefinition)
        For Each v In GetItems()
            Yield v
        Next
    End Function

End Class
End Namespace
