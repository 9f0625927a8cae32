Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Restricts the base profile section part to variable sections.
    ''' </summary>
    Public Class VariableSectionPart
        Inherits ProfileSectionPart

        Public Sub New(section As VariableSection)
            MyBase.New(section)
        End Sub

        ''' <summary>
        ''' "var:" and the variable's Id, as VariableReferenceConverter reads it back.
        ''' </summary>
        Public Overrides Function GetExpression() As String
            Return "var:" & DirectCast(Target, VariableSection).Id
        End Function

    End Class
End Namespace
