' ProfileSectionPart whose constructor accepts only a VariableSection as the target.
Namespace SolbeLia.ObveVik
    Public Class VariableSectionPart
        Inherits ProfileSectionPart

        Public Sub New(section As VariableSection)
            MyBase.New(section)
        End Sub

    End Class
End Namespace
