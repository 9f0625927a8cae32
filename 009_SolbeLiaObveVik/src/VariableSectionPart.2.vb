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

    End Class
End Namespace
