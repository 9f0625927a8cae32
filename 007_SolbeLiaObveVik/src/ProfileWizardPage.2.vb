Namespace SolbeLia.ObveVik

    '''<summary>
    ''' Extended wizard page, that has a reference to the configuration and settings of a standard.
    '''</summary>
    Partial Public Class ProfileWizardPage
        Inherits WizardPage

    End Class

End Namespace
