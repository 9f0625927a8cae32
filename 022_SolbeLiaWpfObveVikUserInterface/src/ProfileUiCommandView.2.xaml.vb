Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for ProfileUiCommandView.xaml
''' </summary>
<Represents(GetType(CommandPresenter))>
Public Class ProfileUiCommandView
    Implements IView
    ''' <summary>
    ''' Keeps the presenter as DataContext; the XAML defines no content, so nothing binds to it.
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
