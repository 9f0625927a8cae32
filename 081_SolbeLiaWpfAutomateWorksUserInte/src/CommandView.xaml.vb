' Code-behind for the view tied to ICommandPresenter by the Represents attribute; setting
' Presenter replaces DataContext, which is what the XAML bindings read from.
Imports System.Windows.Controls

Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for CommandView.xaml
''' </summary>
<Represents(GetType(ICommandPresenter))>
Public Class CommandView
    Implements IView

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
