Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security

Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' Base of the extensions an application loads from the registry (see
    ''' ApplicationExtensionFactory). An extension may bring its own license and modes.
    ''' </summary>
    Public MustInherit Class ApplicationExtension

        Private ReadOnly _application As ApplicationBase
        Private WithEvents _license As ILicense

        Protected Sub New(application As ApplicationBase)
            If application Is Nothing Then Throw New ArgumentNullException(NameOf(application))
            _application = application
        End Sub

        Public ReadOnly Property Application As ApplicationBase
            Get
                Return _application
            End Get
        End Property

        ''' <summary>
        ''' The extension's license, checked out under LicenseName; Nothing until Initialize, or when
        ''' the application has no license manager.
        ''' </summary>
        Public ReadOnly Property License As ILicense
            Get
                Return _license
            End Get
        End Property

        Public MustOverride ReadOnly Property LicenseName As String

        Public MustOverride ReadOnly Property ApplicationName As String

        Public Overridable ReadOnly Property IsLicensed As Boolean
            Get
                Return _license IsNot Nothing AndAlso _license.IsValid
            End Get
        End Property

        Public Overridable Sub Initialize()
            Dim manager = _application.LicenseManager
            If manager IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseName) Then
                _license = manager.GetLicense(LicenseName, _application.GetType().Assembly.GetName().Version, 1)
            End If
        End Sub

        Public Overridable Sub Terminate()
            _license = Nothing
        End Sub

        Protected Overridable Sub OnLicenseStatusChanged(sender As Object, e As EventArgs)
        End Sub

        Private Sub _license_IsValidChanged(sender As Object, e As EventArgs) Handles _license.IsValidChanged
            OnLicenseStatusChanged(sender, e)
        End Sub

        ''' <summary>
        ''' The modes the extension adds, keyed by the profile section type that configures them.
        ''' </summary>
        Public Overridable Function GetImplementedModes() As IDictionary(Of Type, IApplicationModeDescriptor)
            Return New Dictionary(Of Type, IApplicationModeDescriptor)
        End Function

    End Class

End Namespace
