' WPF view code-behind that stores its presenter as the DataContext, so the view's bindings read
' from that presenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports System.Windows

<Represents(GetType(IActivationModePresenter))> Public Class ActivationModeViewControl
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Returns DataContext as it stands, so assigning DataContext directly also changes the
            ' presenter.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
