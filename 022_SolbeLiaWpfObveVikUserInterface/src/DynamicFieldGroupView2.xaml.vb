Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

<Represents(GetType(DynamicFieldGroupPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class DynamicFieldGroupView2
    Implements IView

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' The presenter is the DataContext; a DataContext that is not an IPresenter makes this getter
    ''' throw.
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
