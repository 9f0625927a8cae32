' Turn variable references found in expressions into expression parts. The "var" and "varname"
' converters both resolve the referenced text to a VariableSection through a supplied lookup and
' produce the same VariableSectionPart.
Namespace SolbeLia.ObveVik
Public Class VariableReferenceConverter
    Inherits ExpressionPartConverter(Of VariableSection)

    Sub New(getObject As Func(Of String, VariableSection))
        ' The "var" tag and the lookup delegate are handed to the base converter, which performs
        ' the resolution.
        MyBase.New("var", getObject)
    End Sub

    Protected Overrides Function CreatePart(o As VariableSection) As SolbeLia.Library.ExpressionPart
        Return New VariableSectionPart(o)
    End Function

End Class

Public Class VariableNameReferenceConverter
    Inherits ExpressionPartConverter(Of VariableSection)

    Sub New(getObject As Func(Of String, VariableSection))
        MyBase.New("varname", getObject)
    End Sub

    Protected Overrides Function CreatePart(o As VariableSection) As SolbeLia.Library.ExpressionPart
        Return New VariableSectionPart(o)
    End Function

End Class

Public Class VariableSectionPart
    Inherits ProfileSectionPart

    Sub New(section As VariableSection)
        MyBase.New(section)
    End Sub

End Class
End Namespace
