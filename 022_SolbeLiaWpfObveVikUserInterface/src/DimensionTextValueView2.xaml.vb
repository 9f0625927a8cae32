Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

''' <summary>
''' Interaction logic for DimensionTextValueView2.xaml
''' </summary>
<Represents(GetType(DimensionTextValuePresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class DimensionTextValueView2
    Implements IView


    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' DataContext doubles as the presenter; anything other than an IPresenter stored there makes
    ''' this getter throw.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property


End Class
