' Declares UseExistingModelsPage as a ProfileWizardPage subclass, with no members in this
' declaration.
Imports SolbeLia.ObveVik.Settings

Namespace SolbeLia.ObveVik
Public Class UseExistingModelsPage
    Inherits ProfileWizardPage

End Class
End Namespace
