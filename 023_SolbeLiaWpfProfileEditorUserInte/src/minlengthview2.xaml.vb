' Hosts a min-length validation editor presenter as the element's DataContext, so bindings in the
' view resolve against it.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.MinLengthValidationEditorPresenter))>
Public Class MinLengthView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            ' If nothing was set locally, WPF returns a DataContext inherited from a parent
            ' element.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
