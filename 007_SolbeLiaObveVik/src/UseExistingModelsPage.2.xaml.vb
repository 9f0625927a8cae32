' Declares a profile wizard page built on ProfileWizardPage.
Imports System.Windows.Controls

Namespace SolbeLia.ObveVik
    Public Class UseExistingModelsPage
        Inherits ProfileWizardPage

    End Class
End Namespace
