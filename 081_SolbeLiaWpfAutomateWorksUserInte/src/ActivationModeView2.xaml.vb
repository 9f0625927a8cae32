Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for ActivationModeView2.xaml
''' </summary>
<Represents(GetType(IActivationModePresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class ActivationModeView2 : Inherits System.Windows.Controls.UserControl : Implements IView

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
            ' CType throws InvalidCastException if DataContext holds a non-IPresenter object.
            ' It returns Nothing only when DataContext is Nothing.
            Return CType(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            ' The presenter becomes the binding source for this view, including the Close
            ' button.
            Me.DataContext = value
        End Set
    End Property

#End Region

End Class
