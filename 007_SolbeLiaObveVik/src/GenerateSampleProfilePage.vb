' Wizard page reached from the welcome page, with the previous page exposed as its welcome-page
' type. Its generation step is overridden with an empty body.
Namespace SolbeLia.ObveVik
Public Class GenerateSampleProfilePage
    Inherits GenerateProfilePage

    Public Sub New(parent As ProfileWizardPresenter, previousPage As WelcomePagePresenter)
        MyBase.New(parent, previousPage)
    End Sub

    Public Overloads ReadOnly Property PreviousPage As WelcomePagePresenter
        Get
            Return DirectCast(MyBase.PreviousPage, WelcomePagePresenter)
        End Get
    End Property

    Protected Overrides Sub GenerateProfile()
    End Sub
End Class
End Namespace
