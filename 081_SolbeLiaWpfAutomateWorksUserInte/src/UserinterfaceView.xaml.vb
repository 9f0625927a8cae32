' User control that displays whatever its IUserInterfacePresenter exposes as Content. On Loaded it
' takes the presenter from DataContext, copies Content and, through the WithEvents field, follows
' later changes to that property; Unloaded drops both.
Imports System.ComponentModel
Imports System.ComponentModel.Composition
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for UserinterfaceView.xaml
''' </summary>
<Represents(GetType(IUserInterfacePresenter))>
Public Class UserinterfaceView
    Inherits UserControl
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

    ''' <summary>
    ''' Assigning this WithEvents field moves the PropertyChanged handler to the new presenter, and
    ''' assigning Nothing detaches it.
    ''' </summary>
    Private WithEvents _presenter As IUserInterfacePresenter

    Private Sub _presenter_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _presenter.PropertyChanged
        If e.PropertyName = "Content" Then
            Content = _presenter.Content
        End If
    End Sub

    Private Sub UserinterfaceView_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A DataContext set after Loaded is not picked up here until the control loads again.
        _presenter = TryCast(Presenter, IUserInterfacePresenter)
        If _presenter IsNot Nothing Then
            Content = _presenter.Content
        End If
    End Sub

    Private Sub UserinterfaceView_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        ' Clearing the field first stops presenter updates from refilling Content after unload.
        _presenter = Nothing
        Content = Nothing
    End Sub
End Class
