' Code-behind for the settings view that keeps its PasswordBox and the presenter's
' PdmWorksPassword in step both ways, because the box's Password is set and read in code here
' rather than bound. When the DataContext changes, the PropertyChanged handler moves from the old
' presenter to the new one and the box is filled from the new presenter. Typing in the box writes
' to the presenter while _pushingValue is set, so the PropertyChanged that follows is not written
' back into the box. The casts expect the DataContext to be an AutomateWorksSettingsModePresenter.
Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.AutomateWorks

''' <summary>
''' Interaction logic for AutomateWorksSettingsModeView.xaml
''' </summary>
<RepresentsAttribute(GetType(AutomateWorksSettingsModePresenter))> _
Public Class AutomateWorksSettingsModeView
    Implements IView

#Region " Constructor "

    Public Sub New()
        Me.InitializeComponent()
    End Sub

#End Region

#Region " Fields "

    ''' <summary>
    ''' True only while a value typed in the box is being written to the presenter.
    ''' </summary>
    Private _pushingValue As Boolean = False

#End Region

#Region " Properties "

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            ' DirectCast throws if the DataContext is set to something that is not an IPresenter.
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

#End Region

#Region " Methods "

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        ' Unhooking the old presenter stops it from writing into this box after it has been
        ' replaced.
        If e.Property Is FrameworkElement.DataContextProperty Then
            'Old View model
            If e.OldValue IsNot Nothing Then
                Me.RemoveHandlers(DirectCast(e.OldValue, IPresenter))
            End If
            'New View model
            If e.NewValue IsNot Nothing Then
                ' The box is filled here because no PropertyChanged is raised when a presenter is
                ' first attached.
                Me.AddHandlers(DirectCast(e.NewValue, IPresenter))
                'Set the controls value from the view model.
                Me.PdmWorksPasswordBox.Password = DirectCast(Me.Presenter, AutomateWorksSettingsModePresenter).PdmWorksPassword
            End If
        End If
    End Sub

    Private Sub AddHandlers(ByVal modePresenter As IPresenter)
        AddHandler modePresenter.PropertyChanged, AddressOf Me.PresenterValueChanged
    End Sub

    Private Sub RemoveHandlers(ByVal modePresenter As IPresenter)
        RemoveHandler modePresenter.PropertyChanged, AddressOf Me.PresenterValueChanged
    End Sub

    Private Sub PresenterValueChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "PdmWorksPassword"
                ' Skips the echo of the box's own edit, which would otherwise set Password while
                ' PasswordChanged is still running.
                If Me._pushingValue = False Then
                    Me.PdmWorksPasswordBox.Password = DirectCast(Me.Presenter, AutomateWorksSettingsModePresenter).PdmWorksPassword
                End If
        End Select
    End Sub

    Private Sub PdmWorksPasswordBox_PasswordChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Finally clears the flag even if the setter throws; otherwise later presenter changes
        ' would never reach the box.
        Try
            Me._pushingValue = True
            DirectCast(Me.Presenter, AutomateWorksSettingsModePresenter).PdmWorksPassword = Me.PdmWorksPasswordBox.Password
        Finally
            Me._pushingValue = False
        End Try
    End Sub

#End Region

End Class
