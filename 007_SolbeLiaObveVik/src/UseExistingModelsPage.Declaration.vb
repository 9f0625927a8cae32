Namespace SolbeLia.ObveVik
Partial Public Class UseExistingModelsPage
    Inherits ProfileWizardPage

End Class
End Namespace
