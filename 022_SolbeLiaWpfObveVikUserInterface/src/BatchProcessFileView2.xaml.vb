Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

''' <summary>
''' Declared as the view for BatchProcessFilePresenter, in light and dark themes.
''' </summary>
<Represents(GetType(BatchProcessFilePresenter))>
<Theme("Light")>
<Theme("Dark")> _
Public Class BatchProcessFileView2
    Implements IView

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BatchProcessFileView2"/> class.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the presenter for this view.
    ''' </summary>
    ''' <value>The presenter for this view.</value>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DirectCast throws InvalidCastException when DataContext is not a presenter, while
            ' Nothing passes through as Nothing.
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property
#End Region

End Class
