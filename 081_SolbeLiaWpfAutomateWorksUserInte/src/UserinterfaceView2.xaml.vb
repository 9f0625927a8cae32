' WPF view that shows whatever content object an IUserInterfacePresenter exposes, replacing its
' own Content with it. The presenter is captured at Loaded, tracked through PropertyChanged while
' loaded, and released at Unloaded.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports System.ComponentModel
Imports System.Windows

<Represents(GetType(IUserInterfacePresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class UserinterfaceView2
    Implements IView

    Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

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
    ''' Declared WithEvents, so assigning it subscribes to PropertyChanged and setting it to Nothing
    ''' detaches the handler.
    ''' </summary>
    Private WithEvents _presenter As IUserInterfacePresenter

    Private Sub _presenter_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _presenter.PropertyChanged
        If e.PropertyName = NameOf(IUserInterfacePresenter.Content) Then Me.Content = _presenter.Content
    End Sub

    Private Sub UserinterfaceView_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        _presenter = TryCast(Presenter, IUserInterfacePresenter)
        ' A DataContext that is not an IUserInterfacePresenter leaves the view's content as it is.
        If _presenter Is Nothing Then Exit Sub
        Me.Content = _presenter.Content

    End Sub

    Private Sub UserinterfaceView_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        _presenter = Nothing
        Me.Content = Nothing
    End Sub


End Class
