' Code-behind for a user control that shows the activation manager presenter. The presenter is
' stored as the control's DataContext, so the XAML bindings resolve against it.
Imports System.Windows.Controls

<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.Library.Application.ActivationManagerPresenter))>
Partial Public Class ActivationManagerView
    Inherits UserControl
    Implements SolbeLia.Interfaces.Application.IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As SolbeLia.Interfaces.Application.IPresenter Implements SolbeLia.Interfaces.Application.IView.Presenter
        Get
            ' TryCast returns Nothing when DataContext holds something other than a presenter.
            Return TryCast(Me.DataContext, SolbeLia.Interfaces.Application.IPresenter)
        End Get
        Set(ByVal value As SolbeLia.Interfaces.Application.IPresenter)
            Me.DataContext = value
        End Set
    End Property

End Class
