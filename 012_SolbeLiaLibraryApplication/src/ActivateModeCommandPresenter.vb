Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security

Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' Activates a mode of the application. It can execute only while the license is valid, unless
    ''' it was created to execute always.
    ''' </summary>
    Public Class ActivateModeCommandPresenter
        Inherits ApplicationCommandPresenterBase

        Private ReadOnly _modeDescriptor As IApplicationModeDescriptor
        Private ReadOnly _canAlwaysExecute As Boolean
        Private ReadOnly _parameters As Object()
        Private WithEvents _license As ILicense

        Public Sub New(application As IApplication, modeDescriptor As IApplicationModeDescriptor, license As ILicense, canAlwaysExecute As Boolean, parameters As Object())
            MyBase.New(application, String.Format("Modes.{0}", modeDescriptor.ModeType.Name))
            _modeDescriptor = modeDescriptor
            _license = license
            _canAlwaysExecute = canAlwaysExecute
            _parameters = parameters
            UpdateState()
        End Sub

        Public Sub New(application As IApplication, modeDescriptor As IApplicationModeDescriptor, license As ILicense, parameters As Object())
            Me.New(application, modeDescriptor, license, False, parameters)
        End Sub

        Public ReadOnly Property ModeDescriptor As IApplicationModeDescriptor
            Get
                Return _modeDescriptor
            End Get
        End Property

        Public ReadOnly Property License As ILicense
            Get
                Return _license
            End Get
        End Property

        Public Overrides ReadOnly Property IconResourceKey As Type
            Get
                Return _modeDescriptor.ModeType
            End Get
        End Property

        Protected Overridable Sub UpdateState()
            CanExecute = _canAlwaysExecute OrElse _license Is Nothing OrElse _license.IsValid
        End Sub

        Protected Overrides Sub DoExecute(parameter As Object)
            OnExecuting(EventArgs.Empty)
            If _parameters Is Nothing Then
                Application.ActivateMode(_modeDescriptor)
            Else
                Application.ActivateMode(_modeDescriptor, _parameters)
            End If
            OnExecuted(EventArgs.Empty)
        End Sub

        Private Sub _license_IsValidChanged(sender As Object, e As EventArgs) Handles _license.IsValidChanged
            UpdateState()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            _license = Nothing
        End Sub

    End Class

End Namespace
