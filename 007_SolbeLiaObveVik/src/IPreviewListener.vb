' Callback contract that passes the selector presenter whose preview changed.
Namespace SolbeLia.ObveVik
    Public Interface IPreviewListener
        Sub OnPreviewChanged(s As SelectorPresenter)
    End Interface
End Namespace
