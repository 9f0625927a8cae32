' WPF view tagged for ConfiguratorDropdownItem in Light and Dark themes. It stores its presenter
' as DataContext so the markup binds directly to the dropdown item's members.
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad

<Represents(GetType(ConfiguratorDropdownItem))>
<Theme("Light")>
<Theme("Dark")>
Public Class ConfiguratorDropdownItemView2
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
