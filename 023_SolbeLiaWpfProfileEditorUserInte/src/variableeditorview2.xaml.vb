' Hosts a variable editor presenter as the element's DataContext, so the view's bindings and child
' elements resolve against that presenter.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.VariableEditorPresenter))>
Public Class VariableEditorView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            ' Before a presenter is set locally, this may return an inherited DataContext.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
