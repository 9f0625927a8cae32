' Shared profile section named for a mode's user interface; for example, a mode displayed as
' "Cutting" gives "User interface for Cutting".
Namespace SolbeLia.ObveVik
    Partial Public Class ModeSection

        Public Class UserInterfaceSection
            Inherits SharedProfileSection

            Public Sub New(source As ModeSection)
                MyBase.New
                Name = String.Format("User interface for {0}", source.DisplayName)
            End Sub

            Public Sub New()
                MyBase.New
                Name = String.Format("User interface for mode")
            End Sub

        End Class

    End Class
End Namespace
