Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

''' <summary>
''' Declared as the view for SuppressableMessagePresenter, in light and dark themes.
''' </summary>
<Represents(GetType(SuppressableMessagePresenter))>
<Theme("Light")>
<Theme("Dark")> _
Public Class SuppressableMessageView2
    Implements IView

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the presenter for this view.
    ''' </summary>
    ''' <value>The presenter for this view.</value>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Returns Nothing, not an exception, when the DataContext is not a presenter.
            Return TryCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
