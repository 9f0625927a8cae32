' Borrows or returns a roaming license through the parent ActivationManagerPresenter's License,
' and keeps the command's header, tooltip and enabled state in step with that license's type.
' DoExecute raises Executing, sets a busy flag so UpdateState disables the command, and makes the
' license call. Roaming failures are passed to the parent for translation; the flag is then
' cleared and the state refreshed before Executed is raised. A LicenseTypeChanged handler on the
' license captured at construction refreshes the text whenever the type changes.
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
''' <summary>
''' Roaming licenses are borrowed for RoamDays; Provider licenses return the borrowed license. Other
''' types do nothing.
''' </summary>
Public Class RoamCommand
    Inherits CommandPresenterBase
    Private WithEvents _license As ILicense
    Private ReadOnly _activationManagerPresenter As ActivationManagerPresenter
    Friend ReadOnly Property ActivationManagerPresenter() As ActivationManagerPresenter
        Get
            Return _activationManagerPresenter
        End Get
    End Property

    ''' <summary>
    ''' Defaults to 7. The setter accepts any value and Roam receives it unchanged.
    ''' </summary>
    Private _roamDays As Integer = 7
    Public Property RoamDays() As Integer
        Get
            Return _roamDays
        End Get
        Set(ByVal Value As Integer)
            _roamDays = Value
        End Set
    End Property
    ''' <summary>
    ''' True only while DoExecute runs; UpdateState then forces CanExecute to False and skips the
    ''' translation lookups.
    ''' </summary>
    Private _executingCommand As Boolean

    Friend Sub New(ByVal parent As ActivationManagerPresenter)
        MyBase.New(parent.ServiceContainer)
        _activationManagerPresenter = parent
        _license = _activationManagerPresenter.License
        ' This runs after _license is assigned, so the first header and tooltip match the current
        ' license type; it needs the parent's License to be set already.
        UpdateState()
    End Sub

    Protected Overrides Sub DoExecute(ByVal parameter As Object)
        OnExecuting(EventArgs.Empty)
        Try
            _executingCommand = True
            UpdateState()
            Select Case _activationManagerPresenter.License.LicenseType
                Case LicenseType.Roaming
                    Try
                        _activationManagerPresenter.License.Roam(_roamDays)
                    Catch ex As RoamingFailedException
                        ' A RoamingFailedException is not rethrown, so execution goes on to
                        ' OnExecuted. Any other exception propagates, and OnExecuted is skipped
                        ' while the outer Finally still runs.
                        _activationManagerPresenter.TranslateSecurityResult(ex.Result)
                    Catch
                        Throw
                    Finally
                        ' _executingCommand is still True here, so this only disables. The outer
                        ' Finally performs the real refresh.
                        UpdateState()
                    End Try
                Case LicenseType.Provider
                    Try
                        _activationManagerPresenter.License.ReturnRoaming(False)
                    Catch ex As RoamingFailedException
                        _activationManagerPresenter.TranslateSecurityResult(ex.Result)
                    Catch
                        Throw
                    Finally
                        UpdateState()
                    End Try
            End Select
        Finally
            ' The flag must be cleared before UpdateState, or the command would stay disabled.
            ' This also runs when an exception escapes.
            _executingCommand = False
            UpdateState()
        End Try
        OnExecuted(EventArgs.Empty)
    End Sub

    Private Sub _license_LicenseTypeChanged(ByVal sender As Object, ByVal e As LicenseTypeChangedEventArgs) Handles _license.LicenseTypeChanged
        UpdateState()
    End Sub

    Friend Sub UpdateState()
        ' The early return leaves Header and ToolTip as they were while a call is in progress.
        If _executingCommand Then
            Me.CanExecute = False
            Return
        End If

        ' Keys follow the license type name, so Roaming gives
        ' "Security.Commands.Roam.Roaming.Header".
        Dim headerKey As String = String.Format("Security.Commands.Roam.{0}.Header", _activationManagerPresenter.License.LicenseType)
        Dim toolTipKey As String = String.Format("Security.Commands.Roam.{0}.Tooltip", _activationManagerPresenter.License.LicenseType)

        Me.Header = Me.ActivationManagerPresenter.TranslationProvider.Translate(headerKey)
        Me.ToolTip = Me.ActivationManagerPresenter.TranslationProvider.Translate(toolTipKey)

        ' This is enabled for every license type, including types for which DoExecute makes no
        ' license call.
        Me.CanExecute = True
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        ' Clearing the WithEvents field detaches the LicenseTypeChanged handler.
        _license = Nothing
    End Sub
End Class
End Namespace
