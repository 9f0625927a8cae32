' Declares SelectDrawingsPage as a ProfileWizardPage subclass, with no members in this
' declaration.
Imports SolbeLia.Library.Settings
Imports SolbeLia.ObveVik.Settings
Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik
Public Class SelectDrawingsPage
    Inherits ProfileWizardPage

End Class
End Namespace
