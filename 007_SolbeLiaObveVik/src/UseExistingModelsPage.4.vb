' A wizard page type that adds no members here to ProfileWizardPage.
Imports SolbeLia.ObveVik.Components

Namespace SolbeLia.ObveVik

Public Class UseExistingModelsPage
    Inherits ProfileWizardPage
End Class
End Namespace
