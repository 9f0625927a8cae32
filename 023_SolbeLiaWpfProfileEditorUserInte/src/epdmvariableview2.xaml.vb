' Hosts an EPDM variable type editor presenter as the element's DataContext, so bindings in the
' view resolve against that presenter.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.EpdmVariableTypeEditorPresenter))>
Public Class EpdmVariableView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Storing the presenter here is the only state this view keeps.
            DataContext = value
        End Set
    End Property

End Class
