Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for DynamicFieldGroupView.xaml
''' </summary>
<Represents(GetType(DynamicFieldGroupPresenter))>
Public Class DynamicFieldGroupView
    Implements IView
    ''' <summary>
    ''' The presenter becomes the DataContext, so the XAML lists its Content items, each in a row 30
    ''' units high.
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
