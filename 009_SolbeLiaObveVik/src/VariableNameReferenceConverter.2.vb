' Turns expression references with the "varname" prefix into `VariableSectionPart` objects,
' resolving the text after the prefix through the supplied lookup.
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

    Public Class VariableNameReferenceConverter
        Inherits ExpressionPartConverter(Of VariableSection)

        Public Sub New(getObject As Func(Of String, VariableSection))
            MyBase.New("varname", getObject)
        End Sub

        Protected Overrides Function CreatePart(o As VariableSection) As ExpressionPart
            Return New VariableSectionPart(o)
        End Function

    End Class

End Namespace
