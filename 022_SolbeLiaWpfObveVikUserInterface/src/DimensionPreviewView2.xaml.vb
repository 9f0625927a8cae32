Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

''' <summary>
''' Interaction logic for DimensionPreviewView2.xaml
''' </summary>
<Represents(GetType(DimensionPreviewPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class DimensionPreviewView2
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


    End Sub

    ''' <summary>
    ''' The presenter lives in DataContext, so assigning DataContext elsewhere replaces it;
    ''' non-IPresenter values make the getter throw.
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
