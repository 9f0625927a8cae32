' Stands in for System.Windows.DataTemplate of WPF's PresentationFramework where the runtime has no WPF (Mono),
' as a type only: the Profile Editor's mode section editors (014 ModeEditorPresenter) return one from an overridden
' method, and Mono sets up a class's methods with the class, so the mode editors could not load without it.
Namespace System.Windows

    Public Class DataTemplate
    End Class

End Namespace
