' Hosts a variables editor presenter as the element's DataContext, so bindings throughout the view
' read from that presenter.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.VariablesEditorPresenter))>
Public Class VariablesEditorView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Child elements without their own DataContext inherit the presenter set here.
            DataContext = value
        End Set
    End Property

End Class
