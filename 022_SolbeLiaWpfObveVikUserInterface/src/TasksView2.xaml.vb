Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

''' <summary>
''' Declared as the view for TaskWindowPresenter, in light and dark themes.
''' </summary>
<Represents(GetType(TaskWindowPresenter))>
<Theme("Light")>
<Theme("Dark")> _
Public Class TasksView2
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
            ' Returns Nothing, rather than throwing, when the DataContext holds anything but a
            ' presenter.
            Return TryCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
#End Region

End Class
