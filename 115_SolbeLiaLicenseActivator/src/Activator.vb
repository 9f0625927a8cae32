' Activates and releases a product license through an activation controller, then moves or removes
' the license file in a configured directory. The public properties must be set before Activate or
' Release is called. Both calls build an activation context from those properties, plus server
' settings decrypted from the executable's configuration. Activation has the controller write a
' uniquely named file in the temp directory, then copies it over the configured license file and
' deletes the temporary copy. Release points the controller at the configured file and deletes
' that file afterwards.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class Activator
    Public Property Url() As String
    Public Property LicenseFileDirectoryName() As String
    Public Property Version() As Version
    Public Property HostId() As String
    Public Property Timeout() As Integer
    Public Property FileName() As String
    Public Property ProductName() As String
    Public Property ProductAbbreviation() As String
    Public Property LicenseType() As String

    ''' <summary>
    ''' Scans every app setting of the configuration opened for this class's assembly and decrypts
    ''' each key. A key whose decrypted text starts with T's type name has that name plus one more
    ''' character stripped, and the rest names the property to set. Keys that name no property of T
    ''' are skipped. Values pass through Convert.ChangeType, so each target property type must
    ''' accept that conversion.
    ''' </summary>
    Protected Function GetEncryptedSettings(Of T As New)() As T
        Dim OutputValue As T = System.Activator.CreateInstance(Of T)()
        Dim cfg As System.Configuration.Configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(Me.GetType().Assembly.Location)
        For Each key As String In cfg.AppSettings.Settings.AllKeys
            Dim decryptedKey As String = Library.Encryption.DecryptString(key)
            If decryptedKey.StartsWith(GetType(T).Name) Then
                decryptedKey = decryptedKey.Substring(GetType(T).Name.Length + 1)
                Dim pi As System.Reflection.PropertyInfo = GetType(T).GetProperty(decryptedKey)
                If pi IsNot Nothing Then
                    Dim encryptedValue As String = cfg.AppSettings.Settings(key).Value
                    Dim decryptedValue As Object
                    ' SecureString properties take the secure decryption. Every other property
                    ' type is filled from the decrypted string.
                    If pi.PropertyType Is GetType(System.Security.SecureString) Then
                        decryptedValue = Library.Encryption.DecryptSecureString(encryptedValue)
                    Else
                        decryptedValue = Library.Encryption.DecryptString(encryptedValue)
                    End If
                    pi.SetValue(OutputValue, Convert.ChangeType(decryptedValue, pi.PropertyType))
                End If
            End If
        Next
        Return OutputValue
    End Function

    Private Function CreateServerInfo() As ActivationServerInfo
        Dim Output As ActivationServerInfo = GetEncryptedSettings(Of ActivationServerInfo)()
        Return Output
    End Function

    Public Sub Activate(ByVal activationCode As String)
        ' True makes the controller write its license to a fresh temp file rather than straight
        ' over the configured file.
        Dim ctx As ActivationContext = CreateActivationContext(activationCode, True)
        Dim controller As New ActivationController(CreateControllerSettings(), ctx)
        controller.Activate()
        Dim tempLicFilePath As String
        With ctx.Workstation
            tempLicFilePath = .LicenseDirectory + _
                        System.IO.Path.DirectorySeparatorChar + _
                            .LicenseFileName
        End With
        ' The copy runs only if the controller actually produced the temp file. Overwrite is true,
        ' so an existing license is replaced, and the temp file is removed only after the copy
        ' succeeds.
        If System.IO.File.Exists(tempLicFilePath) Then
            Dim licFilePath As String = LicenseFileDirectoryName + _
                    System.IO.Path.DirectorySeparatorChar + _
                        FileName
            System.IO.File.Copy(tempLicFilePath, licFilePath, True)
            System.IO.File.Delete(tempLicFilePath)
        End If
    End Sub

    Public Sub Release(ByVal activationCode As String)
        Dim ctx As ActivationContext = CreateActivationContext(activationCode, False)
        Dim controller As New ActivationController(CreateControllerSettings(), ctx)
        ' The server release runs first, so if it throws, the local license file is left in place.
        controller.Release()
        Dim licFilePath As String = LicenseFileDirectoryName + _
                    System.IO.Path.DirectorySeparatorChar + _
                        FileName
        If System.IO.File.Exists(licFilePath) Then
            System.IO.File.Delete(licFilePath)
        End If
    End Sub

    Private Function CreateControllerSettings() As ActivationControllerSettings
        Return New ActivationControllerSettings()
    End Function

    ''' <summary>
    ''' Draws GUID-based ".LIC" names until one does not exist in dir. It returns only the file
    ''' name, because the directory is stored separately in the workstation info.
    ''' </summary>
    Private Function GetUniqueTempFileName(ByVal dir As String) As String
        Dim f As Func(Of String) = Function()
                                       Return System.IO.Path.Combine(dir, _
                                                                     String.Format("{0}.LIC", Guid.NewGuid().ToString()))
                                   End Function
        Dim tempFilePath As String = f()
        Do While System.IO.File.Exists(tempFilePath)
            tempFilePath = f()
        Loop
        Return System.IO.Path.GetFileName(tempFilePath)
    End Function

    Private Function CreateActivationContext(ByVal activationCode As String, ByVal useTempFileName As Boolean) As ActivationContext
        Dim ctx As New ActivationContext()
        ctx.ActivationKey = ActivationKeyHelper.TrimActivationKey(activationCode)
        Dim activationServerInfo As ActivationServerInfo = CreateServerInfo()
        ' Url and Timeout (in seconds) overwrite any address and timeout loaded from the encrypted
        ' settings.
        activationServerInfo.BaseAddress = New Uri(Url)
        activationServerInfo.RequestTimeout = TimeSpan.FromSeconds(Timeout)
        ctx.ActivationServer = activationServerInfo
        Dim workstationInfo As New WorksStationInfo()
        workstationInfo.HostId = HostId
        ' The trailing separator is trimmed because Activate joins directory and file name with
        ' its own separator.
        Dim tempDir As String = System.IO.Path.GetTempPath().TrimEnd({System.IO.Path.DirectorySeparatorChar})
        If useTempFileName Then
            workstationInfo.LicenseDirectory = tempDir
            workstationInfo.LicenseFileName = GetUniqueTempFileName(tempDir)
        Else
            workstationInfo.LicenseDirectory = LicenseFileDirectoryName
            workstationInfo.LicenseFileName = FileName
        End If
        workstationInfo.Name = My.Computer.Name
        ctx.Workstation = workstationInfo
        Dim versionInfo As New ProductVersionInfo()
        ' Version must be set before activation or release, since each of its parts is read here.
        versionInfo.Major = Version.Major
        versionInfo.Minor = Version.Minor
        versionInfo.Revision = Version.Revision
        versionInfo.Build = Version.Build
        ctx.Version = versionInfo
        Dim productInfo As New ProductInfo()
        productInfo.Name = ProductName
        productInfo.Abbreviation = ProductAbbreviation
        ctx.Product = productInfo
        Dim licInfo As New LicenseTypeInfo()
        licInfo.Name = LicenseType
        ctx.LicenseType = licInfo
        Return ctx
    End Function
End Class
