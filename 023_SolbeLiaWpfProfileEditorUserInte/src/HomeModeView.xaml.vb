' WPF view code-behind whose presenter is stored as its DataContext, making that presenter the
' source for the view's bindings.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports System.Windows

<Represents(GetType(HomeModePresenter))> Public Class HomeModeView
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
