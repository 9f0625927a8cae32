Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

''' <summary>
''' Declared as the view for BatchProcessStepPresenter, in light and dark themes.
''' </summary>
<Represents(GetType(BatchProcessStepPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class BatchProcessStepView2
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
            ' Throws InvalidCastException if DataContext is not a presenter; Nothing is returned
            ' as Nothing.
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property
#End Region

End Class
