' Holds the login settings for one named vault and wraps a Vault object created for that name.
' OpenConnection logs in only when that vault is not already logged in, using either automatic
' login or the stored user and password. The shared helpers read this machine's vault views
' through a new EdmVault5 on each call. From those views they derive view infos, vault names, ids,
' view roots, variables, and the vault that owns a local path. Create builds a connection from XML
' attributes.
Imports System


Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports EPDM.Interop.epdm
Imports SolbeLia.Interfaces.Cad

<CLSCompliant (False), _
 [Serializable]> _
Public Class VaultConnection
    Implements ObveVik.Activities.Api.IEpdmVaultConnection
    Implements Interfaces.Cad.IVaultConnection

    Public ReadOnly Property Vault() As Vault
        Get
            Return _vault
        End Get
    End Property
    Private _vault As Vault
#Region "Interface Interfaces.Cad.IVaultConnection"
    Private ReadOnly Property IVaultConnection_Vault() As Interfaces.Cad.IVault Implements Interfaces.Cad.IVaultConnection.Vault
        Get
            Return _vault
        End Get
    End Property
#End Region ' Interface Interfaces.Cad.IVaultConnection

    Public ReadOnly Property VaultName() As String Implements Interfaces.Cad.IVaultConnection.VaultName
        Get
            Return _VaultName
        End Get
    End Property
    Private _VaultName As String
    Private _loginAuto As Boolean
    Private _user As String
    Private _password As String

    ''' <summary>
    ''' Creates the Vault wrapper right away but does not log in; the login happens later, in
    ''' OpenConnection.
    ''' </summary>
    Public Sub New(vaultName As String, loginAuto As Boolean, user As String, password As String)
        _VaultName = vaultName
        _vault = New Vault(vaultName)
        _loginAuto = loginAuto
        _user = user
        _password = password
    End Sub

    Public Shared Function GetViewInfos() As IEnumerable(Of ViewInfo)
        Dim viewInfos = GetEdmViewInfos()
        Dim infos = New List (Of ViewInfo) ()
        For Each info In viewInfos
            Dim viewInfo As New ViewInfo(info)
            infos.Add(viewInfo)
        Next
        Return infos
    End Function

    ''' <summary>
    ''' Starts from an empty array that GetVaultViews replaces with one entry per local view. With
    ''' no views, the result stays empty. The view list is read again on each call.
    ''' </summary>
    Protected Shared Function GetEdmViewInfos() As IEnumerable(Of EdmViewInfo)
        Dim pVault5 As IEdmVault11 = New EdmVault5()
        Dim viewsInfo As EdmViewInfo() = New EdmViewInfo(-1) {}
        ' Array where the info for each vault view will be stored.
        pVault5.GetVaultViews(viewsInfo)
        Return viewsInfo
    End Function

    ''' <summary>
    ''' Upper-cases both sides so the prefix match ignores case. It also appends a separator to each
    ''' view root, so a root D:\Pdm does not match D:\Pdm2\a.sldprt. A path equal to the bare root
    ''' finds no view. When several views match, the first in API order is used.
    ''' </summary>
    Public Shared Function GetVaultNameFromPath(absolutePath As String) As String
        If String.IsNullOrEmpty(absolutePath) Then
            Throw New ArgumentNullException("absolutePath", "parameter is an empty string")
        End If

        Dim vaultName As String
        Dim infos As IEnumerable(Of EdmViewInfo) = Nothing

        ' Any failure while reading the views is rethrown as VaultViewsNotFoundException with a
        ' fixed message.
        Try
            infos = GetEdmViewInfos()
        Catch ex As Exception
            Throw New VaultViewsNotFoundException("Could not get vault view infos. PDM client API is most likely not installed.")
        End Try

        Dim matching = infos.Where(Function(i) absolutePath.ToUpperInvariant().StartsWith((i.mbsPath & Path.DirectorySeparatorChar).ToUpperInvariant ()))

        If matching.Count () > 0 Then
            vaultName = matching.First().mbsVaultName
        Else
            Throw New VaultViewNotFoundException(String.Format("No vault view found for absolute path: '{0}'", absolutePath))
        End If

        Return vaultName
    End Function

    ''' <summary>
    ''' Reads the views once, then projects the names lazily. A vault with several local views
    ''' appears once per view.
    ''' </summary>
    Public Shared Function GetVaultNames() As IEnumerable(Of String)
        Dim viewInfos As IEnumerable(Of EdmViewInfo) = GetEdmViewInfos()
        Return viewInfos.Select(Function(vi) vi.mbsVaultName)
    End Function


    ''' <summary>
    ''' Returns the id from the first view whose name matches, or Nothing when no view has that
    ''' name.
    ''' </summary>
    Public Shared Function GetVaultId(vaultName As String) As String
        Dim viewInfos = GetEdmViewInfos().Where(Function(vi) vi.mbsVaultName = vaultName)

        Return viewInfos.Select(Function(vi) vi.mbsVaultID).FirstOrDefault()
    End Function


    Public Shared Function GetViewId(vaultName As String) As String
        Dim viewInfos = GetEdmViewInfos().Where(Function(vi) vi.mbsVaultName = vaultName)

        Return viewInfos.Select(Function(vi) vi.mbsViewID).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Compares each view's vault id with id and returns the root folder of the first match, or an
    ''' empty string when none matches.
    ''' </summary>
    Public Shared Function GetViewRoot(id As String) As String
        Dim pVault5 As IEdmVault11 = New EdmVault5()
        Dim viewsInfo As EdmViewInfo() = New EdmViewInfo(-1) {}
        ' Array where the info for each vault view will be stored.
        pVault5.GetVaultViews(viewsInfo)
        For Each viewInfo In viewsInfo
            If viewInfo.mbsVaultID = id Then
                Return viewInfo.mbsPath
            End If
        Next viewInfo
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns variables only when the first view whose name matches, ignoring case, reports a
    ''' logged-in session. An unknown or logged-out vault gives an empty array rather than an error.
    ''' </summary>
    Public Shared Function GetVaultVariables(vaultName As String) As IEnumerable (Of Variable)
        Dim infos = GetEdmViewInfos().Where (Function (i) String.Equals(vaultName, i.mbsVaultName, StringComparison.InvariantCultureIgnoreCase))
        Dim vars As IEnumerable (Of Variable)

        If infos.Count () > 0 AndAlso infos.First ().mbLoggedIn <> 0 Then
            Dim vault = new Vault(vaultName)
            vars = vault.Variables
        Else
            vars = New Variable () {}
        End If

        Return vars
    End Function

    ''' <summary>
    ''' Uses the same name and login check as GetVaultVariables, but also calls LoginAuto on the new
    ''' Vault before reading its variables.
    ''' </summary>
    Public Shared Function GetVaultTemplates(vaultName As String) As IEnumerable (Of Variable)
        Dim infos = GetEdmViewInfos().Where (Function (i) String.Equals(vaultName, i.mbsVaultName, StringComparison.InvariantCultureIgnoreCase))
        Dim vars As IEnumerable (Of Variable)

        If infos.Count () > 0 AndAlso infos.First ().mbLoggedIn <> 0 Then
            Dim vault = new Vault(vaultName)
            vault.LoginAuto ()
            vars = vault.Variables
        Else
            vars = New Variable () {}
        End If

        Return vars
    End Function

    ''' <summary>
    ''' Reads the VaultName, AutoLogin, User and Password attributes. A missing attribute arrives as
    ''' Nothing. TryParse leaves auto login False when AutoLogin is missing or not a boolean.
    ''' </summary>
    Public Shared Function Create(xml As System.Xml.Linq.XElement) As VaultConnection
        Dim autoConnect = False
        Boolean.TryParse (xml.@AutoLogin, autoConnect)
        Dim conn As New VaultConnection (xml.@VaultName, autoConnect, xml.@User, xml.@Password)
        Return conn
    End Function


    ''' <summary>
    ''' Does nothing when IsOpen is already true. Otherwise it logs in automatically or with
    ''' explicit credentials, as chosen at construction.
    ''' </summary>
    Public Sub OpenConnection() Implements ObveVik.Activities.Api.IEpdmVaultConnection.OpenConnection, Interfaces.Cad.IVaultConnection.OpenConnection
        If Not IsOpen Then
            If _loginAuto Then
                Vault.LoginAuto ()
            Else
                _vault.Login(_user, _password)
            End If
        End If
    End Sub

    Public Sub Open()
        OpenConnection()
    End Sub

    ''' <summary>
    ''' Reports the live session state of the wrapped vault; no flag is kept here.
    ''' </summary>
    Public ReadOnly Property IsOpen() As Boolean Implements Interfaces.Cad.IVaultConnection.IsOpen
        Get
            Return Vault.Vault15.IsLoggedIn
        End Get
    End Property
End Class
