' Hosts an activity variable editor presenter as the element's DataContext, so the view's data
' bindings resolve against that presenter.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.ActivityVariableEditorPresenter))>
Public Class ActivityVariableView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Child elements without their own DataContext inherit this value.
            DataContext = value
        End Set
    End Property

End Class
