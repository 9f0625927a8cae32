' Turns expression references with the "var" prefix into `VariableSectionPart` objects, resolving
' the `Id` through the supplied lookup.
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

    Public Class VariableReferenceConverter
        Inherits ExpressionPartConverter(Of VariableSection)

        Public Sub New(getObject As Func(Of String, VariableSection))
            MyBase.New("var", getObject)
        End Sub

        Protected Overrides Function CreatePart(o As VariableSection) As ExpressionPart
            Return New VariableSectionPart(o)
        End Function

    End Class

End Namespace
