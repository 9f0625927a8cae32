Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for DynamicPropertiesView.xaml
''' </summary>
<Represents(GetType(DynamicPropertiesPresenter))>
Public Class DynamicPropertiesView
    Implements IView
    ''' <summary>
    ''' The presenter is kept only as DataContext; this view's XAML is an empty grid that binds
    ''' nothing.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
