' Activation manager view whose presenter lives in DataContext so markup bindings see it; the
' getter yields Nothing rather than throwing when DataContext is not an IPresenter.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application


<Represents(GetType(IActivationManagerPresenter))>
Partial Public Class ActivationManagerView
    Inherits UserControl
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return TryCast(DataContext, IPresenter)
        End Get

        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
