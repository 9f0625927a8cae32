' Declares delegate signatures for license-related event handlers, each receiving the raising
' object and a typed arguments object.
Imports System.Security.Permissions
Imports System.Security.Cryptography

Public Delegate Sub InvalidLicenseWarningHandler(ByVal sender As System.Object, ByVal e As SolbeLia.Interfaces.Security.InvalidLicenseWarningEventArgs)
Public Delegate Sub LicenseTypeChangedHandler(ByVal sender As System.Object, ByVal e As SolbeLia.Interfaces.Security.LicenseTypeChangedEventArgs)
