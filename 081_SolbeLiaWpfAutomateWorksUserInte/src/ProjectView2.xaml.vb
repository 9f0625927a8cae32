' WPF view tagged for IProjectPresenter in Light and Dark themes. Setting Presenter stores it as
' DataContext, and the XAML bindings take their data from there.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks

<Represents(GetType(IProjectPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class ProjectView2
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
