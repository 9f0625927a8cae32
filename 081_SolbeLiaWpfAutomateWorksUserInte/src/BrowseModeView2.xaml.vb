' WPF view tagged for BrowseModePresenterBase in Light and Dark themes. Assigning Presenter sets
' DataContext, and the XAML bindings then read from it.
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

<Represents(GetType(BrowseModePresenterBase))>
<Theme("Light")>
<Theme("Dark")>
Public Class BrowseModeView2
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
