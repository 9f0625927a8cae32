Imports SolbeLia.Interfaces.Application

''' <summary>
''' A frame of the batch view that shows a deployment warning (<see cref="DeploymentWarningFrameViewPresenter"/>).
''' </summary>
Partial Public Class DeploymentWarningFrameView
    Implements IView

    Public Shared ReadOnly PresenterProperty As DependencyProperty =
        DependencyProperty.Register("Presenter", GetType(IPresenter), GetType(DeploymentWarningFrameView), New PropertyMetadata(Nothing, AddressOf OnPresenterChanged))

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(GetValue(PresenterProperty), IPresenter)
        End Get
        Set(value As IPresenter)
            SetValue(PresenterProperty, value)
        End Set
    End Property

    Private Shared Sub OnPresenterChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, DeploymentWarningFrameView).DataContext = e.NewValue
    End Sub

End Class
