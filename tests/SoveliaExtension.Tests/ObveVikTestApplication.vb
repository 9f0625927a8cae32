Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik.SoveliaConnectorExtension

''' <summary>
''' The ObveVik application with the settings and the license the tests give it.
''' </summary>
Public Class ObveVikTestApplication
    Inherits SolbeLia.ObveVik.Application

    Private ReadOnly _testSettings As IApplicationSettings
    Private ReadOnly _testLicense As ILicense

    Public Sub New(settings As IApplicationSettings, license As ILicense)
        MyBase.New(Nothing)
        _testSettings = settings
        _testLicense = license
        InitializeServices()
    End Sub

    Public Overrides Function CreateSettings() As IApplicationSettings
        Return _testSettings
    End Function

    Protected Overrides Function CreateLicense() As ILicense
        Return _testLicense
    End Function

    Protected Overrides Function ResolveAvailableModes() As IApplicationModeDescriptor()
        Return {New ApplicationModeDescriptor(Me, GetType(SoveliaConnectorMode))}
    End Function

End Class
