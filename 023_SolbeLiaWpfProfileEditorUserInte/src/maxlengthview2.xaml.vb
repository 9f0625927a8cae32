' Hosts a max-length validation editor presenter as the element's DataContext, so bindings in the
' view read from that presenter.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.MaxLengthValidationEditorPresenter))>
Public Class MaxLengthView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            ' The presenter has no separate backing field; it lives only in DataContext.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
