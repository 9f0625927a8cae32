' Two converters bind the expression tags "var" and "varname" to VariableSection lookups through
' the base ExpressionPartConverter. Both wrap the found section in a VariableSectionPart, so they
' differ only in the tag they register.
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
''' <summary>
''' Converts expressions directly containing profile section references
''' </summary>
Public Class VariableReferenceConverter
    Inherits ExpressionPartConverter(Of VariableSection)

    Public Sub New(getObject As Func(Of String, VariableSection))
        ' getObject resolves the referenced text to a VariableSection, and the base converter
        ' passes the result to CreatePart.
        MyBase.New("var", getObject)
    End Sub

    Protected Overrides Function CreatePart(o As VariableSection) As ExpressionPart
        Return New VariableSectionPart(o)
    End Function
End Class

''' <summary>
''' Converts expressions directly containing profile section references
''' </summary>
Public Class VariableNameReferenceConverter
    Inherits ExpressionPartConverter(Of VariableSection)

    Public Sub New(getObject As Func(Of String, VariableSection))
        ' Produces the same part type as VariableReferenceConverter; only the tag differs.
        MyBase.New("varname", getObject)
    End Sub

    Protected Overrides Function CreatePart(o As VariableSection) As ExpressionPart
        Return New VariableSectionPart(o)
    End Function
End Class

Public Class VariableSectionPart
    Inherits ProfileSectionPart

    Public Sub New(section As VariableSection)
        MyBase.New(section)
    End Sub

End Class
End Namespace
