' Provides the command that starts license activation from the activation manager screen. It wires
' itself to its parent presenter and to that presenter's license through WithEvents handlers, and
' re-evaluates whether it can run whenever the activation code, the execution flag, the license
' type or selected parent settings change. Running it marks the command as executing and then asks
' the parent presenter to begin checkout.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library
Imports System.Windows.Forms

Namespace SolbeLia.ObveVik
    Public Class ActivateLicenseCommand
        Inherits CommandPresenterBase

#Region "Private properties And fields"
        Private WithEvents _activationManagerPresenter As ActivationManagerPresenter
        Private _activationCode As String
        Private WithEvents _license As ILicense
        Private _isExecuting As Boolean
#End Region

#Region "Construction and initialization"
        Friend Sub New(parent As ActivationManagerPresenter)
            ' The string key is handed to the base class, which goes with the translation keys
            ' used in the neighbouring files.
            MyBase.New("Security.Commands.Activate")
            Me._activationManagerPresenter = parent
            ' The license is read once here, so the LicenseTypeChanged handler stays attached to
            ' this instance even if the parent later exposes another one.
            _license = _activationManagerPresenter.License
            UpdateState()
        End Sub

#End Region

#Region "Public properties"
        Friend ReadOnly Property ActivationManagerPresenter As ActivationManagerPresenter
            Get
                Return _activationManagerPresenter
            End Get
        End Property

        Public Property ActivationCode As String
            Get
                Return _activationCode
            End Get
            Set(value As String)
                _activationCode = value
                UpdateState()
            End Set
        End Property


        ''' <summary>
        ''' DoExecute only ever sets this to True, so the command stays disabled until some caller
        ''' with Friend access clears it.
        ''' </summary>
        Friend Property IsExecuting As Boolean
            Get
                Return _isExecuting
            End Get
            Set(value As Boolean)
                _isExecuting = value
                UpdateState()
            End Set
        End Property
#End Region

#Region "Public methods"
        Protected Overrides Sub DoExecute(parameter As Object)
            MyBase.OnExecuting(EventArgs.Empty)
            MyBase.DoExecute(parameter)
            ' Set before checkout starts, so CanExecute is already False while BeginCheckout runs
            ' and a second click cannot start another checkout.
            IsExecuting = True

            UsageProxy.ObveVik6.ActivateLicenseMode.ActivateLicense()
            _activationManagerPresenter.BeginCheckout()


            MyBase.OnExecuted(EventArgs.Empty)
        End Sub
#End Region

#Region "Private methods"
        ''' <summary>
        ''' The result depends only on the execution flag; a change to the code, the license type or
        ''' parent settings just re-raises the same check.
        ''' </summary>
        Private Sub UpdateState()
            If Me._isExecuting Then
                MyBase.CanExecute = False
                Return
            End If

            MyBase.CanExecute = True
        End Sub


        Private Sub _license_LicenseTypeChanged(sender As Object, e As LicenseTypeChangedEventArgs) Handles _license.LicenseTypeChanged
            UpdateState()
        End Sub

        Private Sub _parent_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _activationManagerPresenter.PropertyChanged
            Select Case e.PropertyName
                ' Names are matched as plain strings, so renaming one of these parent properties
                ' silently stops it triggering a refresh.
                Case "Source", "LicenseFileDirectoryName", "ActivationServerUrl", "LicenseManagerUrl"
                    UpdateState()
            End Select
        End Sub
#End Region
    End Class

End Namespace
