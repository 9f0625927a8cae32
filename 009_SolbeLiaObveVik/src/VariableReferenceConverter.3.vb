' Works like VariableNameReferenceConverter but under the "var" prefix; both wrap the
' VariableSection handed to CreatePart in a VariableSectionPart.
Namespace SolbeLia.ObveVik
    Public Class VariableReferenceConverter
        Inherits ExpressionPartConverter(Of VariableSection)

        Public Sub New(ByVal getObject As Func(Of String, VariableSection))
            MyBase.New("var", getObject)
        End Sub

        Protected Overloads Overrides Function CreatePart(
                                                           ByVal o As VariableSection) As Library.ExpressionPart
            Return New VariableSectionPart(o)
        End Function


    End Class
End Namespace
