Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for GroupBoxView.xaml
''' </summary>
<Represents(GetType(GroupBoxPresenter))>
Public Class GroupBoxView
    Implements IView
    ''' <summary>
    ''' Becomes the DataContext; the XAML lists the presenter's Content items, each capped at 100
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
