' Supplies variable definitions as lazy sequences. The derived enumerator wraps each variable of
' the profile's root, optionally limited to one group. The base class offers an empty sequence and
' a pass-through over GetItems.
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

    Partial Public Class VariableDefinitionEnumerator : Inherits VariableEnumeratorBase

        Private Iterator Function EnumerateDefinitions() As IEnumerable(Of IVariableDefinition)

            For Each v In Me.ObveVik.DocumentManagerMode.Application.Profile.Root.Variables.AllVariables

                ' A null or empty group id turns the filter off. Otherwise only variables whose
                ' parent has that id are kept.
                If Not String.IsNullOrEmpty(Me._groupId) AndAlso v.Parent.Id <> Me._groupId Then Continue For

                Yield New VariableDefinition(v)

            Next

        End Function

    End Class

    Partial Public MustInherit Class VariableEnumeratorBase

        Protected Sub New()

        End Sub

        ''' <summary>
        ''' The body is empty, so enumeration yields zero items.
        ''' </summary>
        Private Iterator Function NoItems() As IEnumerable(Of IVariableDefinition)

        End Function

        Private Iterator Function EnumerateItems() As IEnumerable(Of IVariableDefinition)

            For Each item In Me.GetItems()

                Yield item

            Next

        End Function

    End Class

End Namespace
