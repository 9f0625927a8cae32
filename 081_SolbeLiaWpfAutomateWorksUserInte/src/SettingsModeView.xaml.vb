' Settings view whose PdmWorksPasswordBox is copied to and from the ISettingsModePresenter's
' PdmWorksPassword by hand, because PasswordBox.Password is not a bindable dependency property. A
' DataContext change moves the PropertyChanged subscription to the new presenter and loads its
' password. After that, presenter notifications refresh the box, and typing in the box writes back
' to the presenter.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks

<Represents(GetType(ISettingsModePresenter))>
Public Class SettingsModeView
  Implements IView
  ''' <summary>
  ''' True while the view itself is writing the password, so the resulting PdmWorksPassword
  ''' notification does not write the same value back into the box.
  ''' </summary>
  Private _pushingValue As Boolean = False
  Public Sub New()
    InitializeComponent()
  End Sub

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set
      DataContext = Value
    End Set
  End Property
  Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
    MyBase.OnPropertyChanged(e)
    If ReferenceEquals(e.[Property], DataContextProperty) Then
      If e.OldValue IsNot Nothing Then
        RemoveHandlers(DirectCast(e.OldValue, IPresenter))
      End If
      If e.NewValue IsNot Nothing Then
        AddHandlers(DirectCast(e.NewValue, IPresenter))
        ' Presenter now returns the new DataContext, which must implement ISettingsModePresenter.
        PdmWorksPasswordBox.Password = DirectCast(Presenter, ISettingsModePresenter).PdmWorksPassword
      End If
    End If
  End Sub
  Private Sub AddHandlers(viewPresenter As IPresenter)
    AddHandler viewPresenter.PropertyChanged, AddressOf PresenterValueChanged
  End Sub

  Private Sub RemoveHandlers(viewPresenter As IPresenter)
    RemoveHandler viewPresenter.PropertyChanged, AddressOf PresenterValueChanged
  End Sub
  Private Sub PresenterValueChanged(sender As Object, e As PropertyChangedEventArgs)
    Select Case e.PropertyName
      Case "PdmWorksPassword"
        If Not _pushingValue Then
          PdmWorksPasswordBox.Password = DirectCast(Presenter, ISettingsModePresenter).PdmWorksPassword
        End If
    End Select
  End Sub
  Private Sub PdmWorksPasswordBox_PasswordChanged(sender As Object, e As RoutedEventArgs)
    Try
      _pushingValue = True
      DirectCast(Presenter, ISettingsModePresenter).PdmWorksPassword = PdmWorksPasswordBox.Password
    Finally
      _pushingValue = False
    End Try
  End Sub
End Class
