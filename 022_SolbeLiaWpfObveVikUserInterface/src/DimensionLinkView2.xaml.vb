Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

''' <summary>
''' Interaction logic for DimensionLinkView2.xaml
''' </summary>
<Represents(GetType(DimensionLinkPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class DimensionLinkView2
    Implements IView

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' The presenter is held as the DataContext; a DataContext that is not an IPresenter makes the
    ''' getter throw.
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
