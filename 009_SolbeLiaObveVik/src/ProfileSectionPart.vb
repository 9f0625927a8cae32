' Expression part whose Target is a ProfileSection; Section and Id read through Target, so they
' follow whatever Target currently holds.
Namespace SolbeLia.ObveVik
    Public Class ProfileSectionPart
        Inherits Library.ExpressionPart

        Public Sub New(section As ProfileSection)
            Target = section
        End Sub

        Public ReadOnly Property Section As ProfileSection
            Get
                ' DirectCast fails with InvalidCastException if Target holds anything other than a
                ' ProfileSection.
                Return DirectCast(Target, ProfileSection)
            End Get
        End Property

        Public ReadOnly Property Id As String
            Get
                Return Section.Id
            End Get
        End Property

        ''' <summary>
        ''' "ref:" and the section's Id, as ProfileSectionConverter reads it back.
        ''' </summary>
        Public Overrides Function GetExpression() As String
            Return "ref:" & DirectCast(Target, ProfileSection).Id
        End Function

    End Class
End Namespace
