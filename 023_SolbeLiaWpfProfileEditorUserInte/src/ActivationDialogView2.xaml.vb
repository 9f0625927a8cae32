' Shows the activation dialog as a WPF user control; setting Presenter only replaces the
' DataContext, so the markup binds to it.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Theme("Light")>
<Theme("Dark")>
<Represents(GetType(IActivationDialogPresenter))>
Partial Public Class ActivationDialogView2
    Inherits UserControl
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Nothing when the DataContext is not an IPresenter.
            Return TryCast(Me.DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

End Class
