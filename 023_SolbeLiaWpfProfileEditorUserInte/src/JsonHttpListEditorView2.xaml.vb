' WPF view marked as representing JsonHttpListEditorPresenter in the Light and Dark themes,
' holding that presenter as its DataContext for bindings.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(JsonHttpListEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
    Public Class JsonHttpListEditorView2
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
