' Attaches a custom property editor presenter by making it the DataContext that the view's
' bindings and child elements resolve against.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.CustomPropertyEditorPresenter))>
Public Class CustomPropertyView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            ' If nothing was set on this element, WPF returns a DataContext inherited from a
            ' parent.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
