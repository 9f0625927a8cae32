' Converter for the "varname" prefix. The base gets the prefix and the getObject lookup, and
' CreatePart wraps each VariableSection it receives in a VariableSectionPart.
Namespace SolbeLia.ObveVik
    Public Class VariableNameReferenceConverter
        Inherits ExpressionPartConverter(Of VariableSection)

        Public Sub New(ByVal getObject As Func(Of String, VariableSection))
            MyBase.New("varname", getObject)
        End Sub

        Protected Overloads Overrides Function CreatePart(
                                                           ByVal o As VariableSection) As Library.ExpressionPart
            Return New VariableSectionPart(o)
        End Function


    End Class
End Namespace
