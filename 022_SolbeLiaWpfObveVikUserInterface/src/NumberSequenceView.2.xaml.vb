Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for NumberSequenceView.xaml
''' </summary>
<Represents(GetType(NumberSequencePresenter))>
Public Class NumberSequenceView
    Implements IView
    ''' <summary>
    ''' The presenter becomes the DataContext that supplies NewNumberCommand to the "Get a New
    ''' Number" button.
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
