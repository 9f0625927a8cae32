Imports SolbeLia.Interfaces.Application

''' <summary>
''' The port test of the licence server settings in the Light and Dark themes: host, ports and the
''' result of each port.
''' </summary>
<Represents(GetType(SolbeLia.Library.Application.PortConfigurationTestViewPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class PortConfigurationTestView2
    Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return TryCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

End Class
