' Provides the command that starts license activation for an ActivationManagerPresenter. Before
' anything else, DoExecute checks the RLM_LICENSE environment variable on the machine, user and
' process targets, and the user can cancel through a Yes/No message box. If the user goes on, the
' command raises OnExecuting, marks itself executing, asks the parent presenter to begin checkout
' and raises OnExecuted. UpdateState recomputes CanExecute when the parent reports a listed
' property change, when the license type changes, and when ActivationCode or IsExecuting is set.
' CanExecute depends only on the executing flag.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security

Namespace SolbeLia.Library.Application
    Public Class ActivateLicenseCommand
        Inherits CommandPresenterBase

#Region "Fields"

        ''' <summary>
        ''' Both fields are WithEvents so the Handles clauses below receive the parent's
        ''' PropertyChanged and the license's LicenseTypeChanged events. Assigning either field
        ''' rewires those handlers.
        ''' </summary>
        Private WithEvents _activationManagerPresenter As ActivationManagerPresenter
        Private _activationCode As String
        Private WithEvents _license As ILicense
        Private _isExecuting As Boolean

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Registers under the command key "Security.Commands.Activate" with the parent's service
        ''' container and takes the license from the parent. The starting state is enabled because
        ''' _isExecuting starts False.
        ''' </summary>
        Friend Sub New(ByVal parent As ActivationManagerPresenter)
            MyBase.New(parent.ServiceContainer, "Security.Commands.Activate")
            _activationManagerPresenter = parent
            _license = _activationManagerPresenter.License
            UpdateState()
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Reads the variable for one target. When it has a value and tryRemove is set, sets it to
        ''' an empty string, which removes it, then reads it again so the result shows whether
        ''' removal worked. A failed removal is swallowed and the original value is returned.
        ''' </summary>
        Private Function CheckVariable(ByVal name As String, ByVal target As EnvironmentVariableTarget, ByVal tryRemove As Boolean) As String
            Dim result = Environment.GetEnvironmentVariable(name, target)
            If Not String.IsNullOrEmpty(result) And tryRemove Then
                Try
                    Environment.SetEnvironmentVariable(name, "", target)
                    result = Environment.GetEnvironmentVariable(name, target)
                Catch ex As Exception
                End Try
            End If
            Return result
        End Function

        Private Function CheckEnvironmentVariables() As Boolean
            Dim varName = "RLM_LICENSE"

            Dim machineValue = CheckVariable(varName, EnvironmentVariableTarget.Machine, False)
            Dim userValue = CheckVariable(varName, EnvironmentVariableTarget.User, False)
            ' Only the process copy is removed. Machine and user values are reported but left in
            ' place.
            Dim processValue = CheckVariable(varName, EnvironmentVariableTarget.Process, True)

            Dim hasMachineValue = Not String.IsNullOrEmpty(machineValue)
            Dim hasUserValue = Not String.IsNullOrEmpty(userValue)
            Dim hasProcessValue = Not String.IsNullOrEmpty(processValue)
            ' Example: if only the user target holds a value, the message has a single USER line.
            ' Answering Yes returns True and activation proceeds; answering No returns False.
            If hasMachineValue Or hasUserValue Or hasProcessValue Then
                Dim msg As New Text.StringBuilder
                msg.AppendLine(String.Format("System environment variable '{0}' detected on the following targets:", varName))
                If hasMachineValue Then
                    msg.AppendLine(String.Format("MACHINE: {0}", machineValue))
                End If
                If hasUserValue Then
                    msg.AppendLine(String.Format("USER: {0}", userValue))
                End If
                If hasProcessValue Then
                    msg.AppendLine(String.Format("PROCESS: {0}", processValue))
                End If
                msg.AppendLine()
                msg.AppendLine("It is recommended to remove this variable before continuing activation.")
                msg.AppendLine("Do you want to continue activation?")

                If System.Windows.MessageBox.Show(msg.ToString, "Warning", System.Windows.MessageBoxButton.YesNo) = System.Windows.MessageBoxResult.Yes Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        End Function

        Protected Overrides Sub DoExecute(parameter As Object)
            ' Cancelling in the warning dialog returns before OnExecuting, so no events fire and
            ' the state stays the same.
            If Not CheckEnvironmentVariables() Then Return
            OnExecuting(EventArgs.Empty)
            MyBase.DoExecute(parameter)
            ' Setting the flag disables the command through UpdateState before checkout begins.
            ' Nothing in this class sets it back to False.
            IsExecuting = True
            _activationManagerPresenter.BeginCheckout()
            OnExecuted(EventArgs.Empty)
        End Sub

        Private Sub UpdateState()
            If _isExecuting Then
                CanExecute = False
            Else
                CanExecute = True
            End If
        End Sub

        Private Sub _license_LicenseTypeChanged(sender As Object, e As LicenseTypeChangedEventArgs) Handles _license.LicenseTypeChanged
            UpdateState()
        End Sub

        Private Sub _parent_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _activationManagerPresenter.PropertyChanged
            Select Case e.PropertyName
                Case "Source",
                         "LicenseFileDirectoryName",
                         "ActivationServerUrl",
                         "LicenseManagerUrl"
                    UpdateState()
            End Select
        End Sub

        ''' <summary>
        ''' Clearing the WithEvents field after base disposal detaches the LicenseTypeChanged
        ''' handler.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            _license = Nothing
        End Sub

#End Region

#Region "Properties"

        Friend ReadOnly Property ActivationManagerPresenter As ActivationManagerPresenter
            Get
                Return _activationManagerPresenter
            End Get
        End Property

        Public Property ActivationCode As String
            Get
                Return _activationCode
            End Get
            Set(ByVal value As String)
                _activationCode = value
                UpdateState()
            End Set
        End Property

        Friend Property IsExecuting As Boolean
            Get
                Return _isExecuting
            End Get
            Set(ByVal value As Boolean)
                _isExecuting = value
                UpdateState()
            End Set
        End Property

#End Region

    End Class
End Namespace
