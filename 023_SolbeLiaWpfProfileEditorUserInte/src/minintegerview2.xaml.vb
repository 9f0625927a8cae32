' Shows a min-integer validation editor presenter by storing it as the element's DataContext, the
' source for the view's bindings.
Imports System.Windows

Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<ThemeAttribute("Dark")>
<ThemeAttribute("Light")>
<Represents(GetType(SolbeLia.ProfileEditor.MinIntegerValidationEditorPresenter))>
Public Class MinIntegerView2
    Implements IView

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Child elements without their own DataContext inherit this presenter, so their
            ' bindings read from it.
            DataContext = value
        End Set
    End Property

End Class
