' Container contract that exposes its Application and closes with or without applying changes.
Namespace SolbeLia.ObveVik
    Public Interface IWizardContainer
        ReadOnly Property Application As Application
        Sub Close(applyChanges As Boolean)
    End Interface
End Namespace
