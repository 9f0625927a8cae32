' Shows an is-not-empty validation editor presenter by storing it as DataContext, so the view's
' bindings read from that presenter.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.IsNotEmptyValidationEditorPresenter))>
Public Class IsNotEmptyView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Child elements without their own DataContext inherit the presenter from here.
            DataContext = value
        End Set
    End Property

End Class
