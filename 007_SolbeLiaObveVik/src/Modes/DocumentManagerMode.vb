' After the base entry logic runs, posts a ribbon-loading notification that callers cannot await.
Namespace SolbeLia.ObveVik.Modes
    Public MustInherit Class DocumentManagerMode
        Inherits ModeBase

        Protected Overrides Async Sub EnterImplementation()
            MyBase.EnterImplementation()
            Await Application.Presenter.Notifications.Notify("Loading ObveVik Ribbon.")
        End Sub

    End Class
End Namespace
