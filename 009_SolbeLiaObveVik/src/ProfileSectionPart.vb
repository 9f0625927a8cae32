Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Expression part whose target is a profile section, set once at construction.
    ''' </summary>
    Public Class ProfileSectionPart
        Inherits Library.ExpressionPart

        Public Sub New(section As ProfileSection)
            Target = section
        End Sub

    End Class
End Namespace
