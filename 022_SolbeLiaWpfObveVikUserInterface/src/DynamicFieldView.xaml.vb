Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for DynamicFieldView.xaml
''' </summary>
<Represents(GetType(DynamicFieldPresenter))>
Public Class DynamicFieldView
    Implements IView
    ''' <summary>
    ''' Setting the presenter makes it the DataContext, which supplies DeleteButtonCommand to the
    ''' delete button.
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
