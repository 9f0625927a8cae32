' WPF view tagged to represent IAutomateModePresenter in Light and Dark themes. Its Presenter
' property simply reads and writes DataContext, so XAML bindings resolve against the presenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports System.Windows
Imports SolbeLia.AutomateWorks

<Represents(GetType(IAutomateModePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class AutomateView2
    Implements IView

    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
