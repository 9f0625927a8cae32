Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for ProgressView.xaml
''' </summary>
<Represents(GetType(ProgressPresenter))>
Public Class ProgressView
    Implements IView
    ''' <summary>
    ''' The presenter becomes the DataContext, and its Content is shown as the progress text.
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
