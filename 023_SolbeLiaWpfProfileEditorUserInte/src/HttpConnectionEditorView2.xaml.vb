' WPF view marked as representing HttpConnectionEditorPresenter in the Light and Dark themes.
' Setting Presenter assigns DataContext, which the XAML bindings resolve against.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(HttpConnectionEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
    Public Class HttpConnectionEditorView2
Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
