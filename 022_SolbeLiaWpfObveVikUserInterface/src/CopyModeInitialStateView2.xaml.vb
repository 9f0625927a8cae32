Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

''' <summary>
''' Declared as the view for CopyModeInitialStatePresenter, in light and dark themes.
''' </summary>
<Represents(GetType(CopyModeInitialStatePresenter))>
<Theme("Light")>
<Theme("Dark")> _
Public Class CopyModeInitialStateView2
    Implements IView

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the presenter for this view.
    ''' </summary>
    ''' <value>The presenter for this view.</value>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Throws InvalidCastException if DataContext is not a presenter.
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

    Private ReadOnly Property CopyModeInitialStatePresenter As CopyModeInitialStatePresenter
        Get
            ' Nothing for any other presenter type, so callers must check before use.
            Return TryCast(Presenter, CopyModeInitialStatePresenter)
        End Get
    End Property
#End Region

End Class
