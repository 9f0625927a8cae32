Imports SolbeLia.Library.Cad
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.ObveVik.Profile.ProfileTypes

Namespace SolbeLia.ObveVik
    Partial Public Class UseExistingModelsPage
        Inherits ProfileWizardPage

    End Class
End Namespace
