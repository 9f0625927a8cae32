Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

<Represents(GetType(DynamicPropertiesPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class DynamicPropertiesView2
    Implements IView

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' The presenter is the DataContext; a non-IPresenter DataContext makes this getter throw.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
