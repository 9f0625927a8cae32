' Contract for tracking selector presenters: each is registered and unregistered, reports
' activation, deactivation and visibility changes, plus a parameterless Flush.
Namespace SolbeLia.ObveVik
    Public Interface ISelectorGroupManager
        Sub Flush()
        Sub Register(sp As SelectorPresenter)
        Sub Unregister(sp As SelectorPresenter)
        Sub OnDeactivated(sp As SelectorPresenter)
        Sub OnActivated(sp As SelectorPresenter)
        Sub OnBecameVisible(sp As SelectorPresenter)
        Sub OnBecameInvisible(sp As SelectorPresenter)
    End Interface
End Namespace
