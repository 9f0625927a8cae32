' WPF view tagged for IMenuItemPresenter in Light and Dark themes. Presenter is a pass-through to
' DataContext for the markup's bindings.
Imports SolbeLia.Interfaces.Application

<Represents(GetType(IMenuItemPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class MenuItemView2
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
