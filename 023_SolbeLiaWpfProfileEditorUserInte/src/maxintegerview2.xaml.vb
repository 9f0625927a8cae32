' Shows a max-integer validation editor presenter by storing it as the element's DataContext, the
' source for the view's bindings.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.MaxIntegerValidationEditorPresenter))>
Public Class MaxIntegerView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Replacing the presenter here makes every inheriting binding in the view re-resolve
            ' against the new one.
            DataContext = value
        End Set
    End Property

End Class
