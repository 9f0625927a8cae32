Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for ActivationManagerView2.xaml
''' </summary>
<Represents(GetType(IActivationManagerPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class ActivationManagerView2 : Inherits System.Windows.Controls.UserControl : Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "IView Interface"

    ''' <summary>
    ''' Gets or Sets the presenter for this view.
    ''' </summary>
    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            ' TryCast gives Nothing rather than throwing when DataContext is not an
            ' IPresenter.
            Return TryCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            ' The presenter becomes the binding source for every named element in the
            ' activation groups.
            DataContext = value
        End Set
    End Property

#End Region

End Class
