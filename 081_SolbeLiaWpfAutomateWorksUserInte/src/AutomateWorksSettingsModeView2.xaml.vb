Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports System.ComponentModel

<Represents(GetType(AutomateWorksSettingsModePresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class AutomateWorksSettingsModeView2
    Implements IView

    ''' <summary>
    ''' True while the box is pushing its text to the presenter, so the presenter's change notice is
    ''' not written back into the box.
    ''' </summary>
    Dim _pushingValue As Boolean = False

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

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
    ''' The presenter's PropertyChanged is moved from the old DataContext to the new one, so only
    ''' the current presenter updates the box.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)

        MyBase.OnPropertyChanged(e)

        ' If the view model property changes, we need to (un)hook important event handlers
        ' into the new or old view models.
        If e.Property Is FrameworkElement.DataContextProperty Then

            If e.OldValue IsNot Nothing Then
                RemoveHandlers(CType(e.OldValue, IPresenter))
            End If

            If e.NewValue IsNot Nothing Then
                AddHandlers(CType(e.NewValue, IPresenter))
                ' PasswordBox.Password cannot be bound, so the starting value is copied in by
                ' hand.
                PdmWorksPasswordBox.Password = CType(Presenter, AutomateWorksSettingsModePresenter).PdmWorksPassword
            End If

        End If

    End Sub

    Private Sub AddHandlers(ByVal presenter As IPresenter)
        AddHandler presenter.PropertyChanged,
            AddressOf PresenterValueChanged
    End Sub

    Private Sub RemoveHandlers(ByVal presenter As IPresenter)
        RemoveHandler presenter.PropertyChanged,
            AddressOf PresenterValueChanged
    End Sub

    ''' <summary>
    ''' An event handler that gets called whenever the model changes. This allows the UI to be updated
    ''' when the model has been changed by another view or by the doing an action through the ribbon.
    ''' </summary>
    Private Sub PresenterValueChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        ' Only the password needs code here, as it cannot be bound.
        Select Case e.PropertyName
            Case "PdmWorksPassword"
                ' Writing back during our own push would set the box again and raise
                ' PasswordChanged a second time.
                If Not _pushingValue Then
                    PdmWorksPasswordBox.Password = CType(Presenter, AutomateWorksSettingsModePresenter).PdmWorksPassword
                End If
        End Select
    End Sub

    Private Sub PdmWorksPasswordBox_PasswordChanged(sender As Object, e As RoutedEventArgs)
        Try
            _pushingValue = True
            CType(Presenter, AutomateWorksSettingsModePresenter).PdmWorksPassword = PdmWorksPasswordBox.Password
        Finally
            ' Resetting in Finally keeps later presenter changes flowing to the box even if the
            ' setter throws.
            _pushingValue = False
        End Try
    End Sub
End Class
