' Connects a presenter to this view by storing it as the DataContext, so bindings in the view's
' markup resolve against that presenter, and reading Presenter returns it.
Imports System.Windows.Controls.Primitives
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for ProfileUserInterfaceView.xaml
''' </summary>
<Represents(GetType(ProfileUserInterfacePresenter))>
Public Class ProfileUserInterfaceView
    Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
