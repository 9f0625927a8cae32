' Logs in to a vault in one of three ways: automatic login, explicit credentials, or Windows
' login.
Imports System
Imports System.Threading


Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad

Imports EPDM.Interop.epdm

Public Class PdmLoginCommandImplementation
    Inherits PdmVaultCommandImplementation(Of PdmLoginCommand)
    Public Sub New(info As PdmLoginCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)
        ' A blank or whitespace-only user name selects automatic login and ignores any password.
        If (String.IsNullOrWhiteSpace(Me.Command.UserName)) Then
            Me.Vault.LoginAuto()
        Else
            Me.Vault.Login(Me.Command.UserName, Me.Command.Password)
        End If
    End Sub
End Class

Public Class PdmLoginWindowsCommandImplementation
    Inherits PdmVaultCommandImplementation(Of PdmLoginWindowsCommand)
    Public Sub New(info As PdmLoginWindowsCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)
        ' Credentials are passed through even when empty, with no fallback to automatic login.
        Me.Vault.LoginWindows(Me.Command.UserName, Me.Command.Password)
    End Sub
End Class
