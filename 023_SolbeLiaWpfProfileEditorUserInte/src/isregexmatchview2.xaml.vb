' Shows an is-regex-match validation editor presenter by storing it as DataContext, so the view's
' bindings resolve against it.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.IsRegexMatchValidationEditorPresenter))>
Public Class IsRegexMatchView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            ' Before a presenter is set locally, this can return a DataContext inherited from a
            ' parent element.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
