''' <summary>
''' Code-behind for the connection-status view. The presenter is kept in DataContext so the markup's
''' bindings read from it, and the constructor only builds the XAML content.
''' </summary>
<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.ObveVik.ConnectionStatusPresenter))>
Public Class ConnectionStatusView
    Implements SolbeLia.Interfaces.Application.IView

    Public Property Presenter As SolbeLia.Interfaces.Application.IPresenter Implements SolbeLia.Interfaces.Application.IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(value As SolbeLia.Interfaces.Application.IPresenter)

            Me.DataContext = value
        End Set
    End Property


    Sub New()
        InitializeComponent()
    End Sub

End Class
