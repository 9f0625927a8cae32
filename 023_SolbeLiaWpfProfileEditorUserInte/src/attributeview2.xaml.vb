' Hosts an attribute editor presenter as the element's DataContext, so child elements inherit it
' and their bindings read from the presenter.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.AttributeEditorPresenter))>
Public Class AttributeView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            ' Reads the presenter back out of DataContext.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
