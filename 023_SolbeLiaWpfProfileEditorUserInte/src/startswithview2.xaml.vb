' Shows a starts-with validation editor presenter by storing it as the element's DataContext, so
' the view's bindings read from it.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.StartsWithValidationEditorPresenter))>
Public Class StartsWithView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            ' The presenter has no separate backing field; it exists only as DataContext.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
