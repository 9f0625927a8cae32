' WPF view tagged for WpfUiDropdownItem in Light and Dark themes. The presenter passes through
' DataContext so the markup can bind to the item.
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

<Represents(GetType(WpfUiDropdownItem))>
<Theme("Light")>
<Theme("Dark")>
Public Class WpfUiDropdownItemView2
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
