Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports System.ComponentModel

Namespace SolbeLia.Library.Application
''' <summary>
''' Represents a menu item making it
''' possible to activate a mode.
''' </summary>
Public Class ActivateModeMenuItem
    Inherits ApplicationMenuItem

#Region "Constructors"

    ''' <summary>
    '''   Creates and initialize the menu item presenter for activating the mode passed as parameter.
    ''' </summary>
    Public Sub New(applicationPresenter As IApplicationPresenter,
                   modeDescriptor As IApplicationModeDescriptor,
                   Optional parameters As Object() = Nothing)

        ' Call in the shared initialization phase
        MyBase.New(applicationPresenter,
                   GetModeHeaderPath(Nothing, modeDescriptor),
                   String.Format("ActivateMode_{0}", modeDescriptor.ModeType.Name))

        ' Set the mode descriptor that will be used during the
        ' execution of the command.
        _modeDescriptor = modeDescriptor

        ' Set up the license that will be required before
        ' dependency is 
        _license = applicationPresenter.Application.License

        ' Set up the startup parameters
        _parameters = parameters

        ' Set up the initial state of the menu
        UpdateCanExecute()

    End Sub

    ''' <summary>
    ''' Creates a new instance of the class.
    ''' </summary>
    Public Sub New(parent As IMenuItemPresenter,
                   applicationPresenter As IApplicationPresenter,
                   modeDescriptor As IApplicationModeDescriptor,
                   Optional parameters As Object() = Nothing)

        ' Call in the instance initialization
        MyBase.New(
            parent,
            applicationPresenter,
            GetModeHeaderPath(parent, modeDescriptor),
            String.Format("ActivateMode_{0}", modeDescriptor.ModeType.Name))

        ' Set the mode descriptor that will be used during the
        ' execution of the command.
        _modeDescriptor = modeDescriptor

        ' Set up the license that will be required before
        ' dependency is 
        _license = applicationPresenter.Application.License

        ' Set up the start up parameters
        _parameters = parameters

        ' Set up the initial state of the menu
        UpdateCanExecute()

    End Sub

    Public Sub New(parent As IMenuItemPresenter,
                   applicationPresenter As IApplicationPresenter,
                   modeDescriptor As IApplicationModeDescriptor,
                   canAlwaysExecute As Boolean)

        Me.New(parent, applicationPresenter, modeDescriptor)

        _canAlwaysExecute = canAlwaysExecute
        UpdateCanExecute()

    End Sub

    Public Sub New(applicationPresenter As IApplicationPresenter,
                   modeDescriptor As IApplicationModeDescriptor,
                   canAlwaysExecute As Boolean)

        Me.New(applicationPresenter, modeDescriptor)

        _canAlwaysExecute = canAlwaysExecute
        UpdateCanExecute()

    End Sub

#End Region
#Region "Properties"

    ''' <summary>
    ''' When True, UpdateCanExecute enables the item whatever the licence state.
    ''' </summary>
    Private ReadOnly _canAlwaysExecute As Boolean = False
    Private ReadOnly _parameters As Object()

    ''' <summary>
    ''' Shared because it is evaluated inside the MyBase.New argument list, before the instance
    ''' exists. Example: mode type Survey with no parent gives "Modes.Survey". Under a parent whose
    ''' LocalizationPath is "Menu.Tools" it gives "Menu.Tools.Survey".
    ''' </summary>
    Private Shared Function GetModeHeaderPath(parent As IMenuItemPresenter, mode As IApplicationModeDescriptor) As String
        Return If(parent Is Nothing,
               String.Format("Modes.{0}", mode.ModeType.Name),
               String.Format("{0}.{1}", parent.LocalizationPath, mode.ModeType.Name))
    End Function

    Protected ReadOnly Property Parameters As Object()
        Get
            Return _parameters
        End Get
    End Property

    ''' <summary>
    ''' Independent of the base class's private licence field. WithEvents attaches IsValidChanged so
    ''' that validity changes re-evaluate the item. Clearing it in Dispose detaches that handler.
    ''' </summary>
    Private WithEvents _license As ILicense

    Private ReadOnly _modeDescriptor As IApplicationModeDescriptor

    ''' <summary>
    ''' Gets a reference to the menu item descriptor.
    ''' </summary>
    Public ReadOnly Property ModeDescriptor As IApplicationModeDescriptor
        Get
            Return _modeDescriptor
        End Get
    End Property

    ''' <summary>
    ''' Gets the key associated to this menu item presenter.
    ''' </summary>
    ''' <remarks>This key activates the Mode upon execution.</remarks>
    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            Return _modeDescriptor.ModeType
        End Get
    End Property

#End Region
#Region "Methods"

    ''' <summary>
    ''' Provides the implementation for activating mode.
    ''' </summary>
    Protected Overrides Sub DoExecute(parameter As Object)

        ' Call in the base implementation to support raising of
        ' command executed event and calling to DoExecute
        MyBase.DoExecute(parameter)

        ' Get a shortcut to the application object
        Dim app = ApplicationPresenter.Application

        ' Verify if the active mode is the mode of this menu item
        If app.ActiveMode IsNot Nothing AndAlso
            app.ActiveMode.Key = ModeDescriptor.Key Then

            ' If the main user interface exists then
            ' activate it
            If app.MainUserInterface IsNot Nothing Then
                ' Choosing the mode that is already active only brings the main user interface
                ' forward. The mode is not activated again.
                app.MainUserInterface.Activate()
            End If

        ElseIf _parameters Is Nothing Then

            ' Activate the mode
            app.ActivateMode(ModeDescriptor)

        Else

            ' Activate the mode, passing the startup parameters
            app.ActivateMode(ModeDescriptor, _parameters)

        End If

    End Sub

    Protected Overrides Sub OnApplicationPropertyChanged(sender As Object, e As PropertyChangedEventArgs)

        ' Call in the base class so that event
        ' is dispatched properly.
        MyBase.OnApplicationPropertyChanged(sender, e)

        ' Verify whether the active mode has changed
        If e.PropertyName = NameOf(ApplicationPresenter.Application.ActiveMode) Then
            ' NameOf yields only "ActiveMode", which must match the name the application raises.
            UpdateCanExecute()
        End If

    End Sub

    Private Sub _license_IsValidChanged(sender As Object, e As EventArgs) Handles _license.IsValidChanged
        UpdateCanExecute()
    End Sub

    Private _isChecked As Boolean

    ''' <summary>
    ''' Not derived on read. It changes only in UpdateCanExecute or SetIsChecked.
    ''' </summary>
    Public Overrides ReadOnly Property IsChecked As Boolean
        Get
            Return _isChecked
        End Get
    End Property


    ''' <summary>
    ''' Raises no IsChecked notification. Callers must notify if the UI should update.
    ''' </summary>
    Protected Sub SetIsChecked(value As Boolean)
        _isChecked = value
    End Sub

    Protected Overridable Sub UpdateCanExecute()

        ' A licence of Nothing counts as valid. The item is checked only when enabled and its mode
        ' is the active one, compared by Key.
        If _canAlwaysExecute OrElse _license Is Nothing OrElse _license.IsValid Then

            Me.CanExecute = True

            If ApplicationPresenter.Application.ActiveMode Is Nothing Then

                _isChecked = False

            ElseIf ApplicationPresenter.Application.ActiveMode.Key = ModeDescriptor.Key Then
                _isChecked = True

            Else

                _isChecked = False

            End If

        Else

            Me.CanExecute = False
            _isChecked = False

        End If

        ' Raised on every call, even when IsChecked did not change.
        OnPropertyChanged(New PropertyChangedEventArgs("IsChecked"))

    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _license = Nothing
    End Sub
#End Region

End Class
End Namespace
