''' <summary>
'''     Interaction logic for DefaultValueView2.xaml
''' </summary>
Public Partial Class DefaultValueView2
    Implements Interfaces.Application.IView

    ''' <summary>
    ''' The presenter is stored in DataContext rather than in a field, so the bindings in this
    ''' view's XAML resolve against it.
    ''' </summary>
    Public Property Presenter As Interfaces.Application.IPresenter _
        Implements Interfaces.Application.IView.Presenter
        Get
            Return CType(DataContext, Interfaces.Application.IPresenter)
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property
End Class
