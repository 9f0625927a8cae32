' Wraps a product license from the Reprise License Manager (RLM) native API: checking it out,
' returning it, roaming, activating, revoking, refreshing, and reading its expiry and options. All
' checkout-related methods share the native handle in _licenseHandle, where zero means nothing is
' held, and keep LicenseType consistent with it through UpdateLicenseType or by setting Invalid.
' Several paths check the license in, reinitialize the LicenseManager with its current directory
' and server URI, and then call DoCheckout again. Refresh relies on RefreshCallback, which the
' native call invokes, to fill _refreshErrors before the results are checked.
Imports System.IO
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports SolbeLia.Security.Reprise
Imports SolbeLia.Security.Reprise.RlmExtra
Imports SolbeLia.Interfaces.Security

Public Class License
  Inherits SolbeLia.Security.Common.LicenseBase

  ''' <summary>
  ''' Native license handle returned by rlm_checkout. Every path that checks in or fails resets it
  ''' to IntPtr.Zero, so a non-zero value means a checkout is held.
  ''' </summary>
  Private _licenseHandle As IntPtr = IntPtr.Zero
  ''' <summary>
  ''' Filled by RefreshCallback only while Refresh is running. Refresh replaces it with a new list
  ''' on each call.
  ''' </summary>
  Private _refreshErrors As List(Of RefreshResult)

  ''' <summary>
  ''' The c++ _rlminfo handle.
  ''' </summary>
  Friend ReadOnly Property LicenseHandle() As IntPtr
    Get
      Return _licenseHandle
    End Get
  End Property

  Public Sub New(ByVal licManager As LicenseManager, ByVal productName As String, ByVal requestedVersion As Version, ByVal count As Integer)
    MyBase.New(licManager, productName, requestedVersion, count)
  End Sub

  Public Sub New(ByVal licManager As LicenseManager, ByVal productName As String)
    MyBase.New(licManager, productName)
  End Sub

  ''' <summary>
  ''' The buffer holds 513 bytes, because VB array bounds are inclusive. The text ends at the first
  ''' zero byte. For example, "No license" followed by a zero gives count 10, and those 10 bytes are
  ''' decoded as ASCII and trimmed.
  ''' </summary>
  Private Function MsgFromErrorCode(ByVal errorCode As Integer) As String
    Dim msg() As Byte = New Byte(512) {}
    Dim str As String

    RLM.rlm_errstring_num(errorCode, msg)
    Dim encoding As New System.Text.ASCIIEncoding
    Dim count As Integer = Array.IndexOf(Of Byte)(msg, Convert.ToByte(0))

    str = encoding.GetString(msg, 0, count).Trim

    Return str
  End Function

  ''' <summary>
  ''' A status of 0 re-derives the license type from the handle. Any other status marks the license
  ''' Invalid and raises RequestActivating with the RLM message for that status.
  ''' </summary>
  Friend Sub Heartbeat(ByVal status As Integer)

    Select Case status
      Case 0
        UpdateLicenseType()
        Exit Sub
      Case Else
        LicenseType = LicenseType.Invalid
        Dim errorMsg As String = MsgFromErrorCode(status)
        Dim errorResult As New SecurityResult(status, errorMsg)
        Dim e As New RequestActivatingLicenseEventArgs(errorResult)
        OnRequestActivating(e)
    End Select

  End Sub

  ''' <summary>
  ''' The order is roaming first, then server. A roaming license reports Roaming even if it has a
  ''' server, and a non-roaming one is Local only when rlm_license_server returns a null pointer.
  ''' </summary>
  Private Sub UpdateLicenseType()
    If _licenseHandle = IntPtr.Zero Then
      LicenseType = LicenseType.Invalid
      SetLicensedVersion(Nothing)
    Else
      ' Set licensed version.
      Dim lver As String = Runtime.InteropServices.Marshal.PtrToStringAnsi(RLM.rlm_license_ver(_licenseHandle)).Trim
      SetLicensedVersion(New Version(lver))

      If RLM.rlm_license_roaming(_licenseHandle) = 0 Then
        If RLM.rlm_license_server(_licenseHandle) = IntPtr.Zero Then
          LicenseType = LicenseType.Local
        Else
          LicenseType = LicenseType.Network
        End If
      Else
        LicenseType = LicenseType.Roaming

      End If
    End If
  End Sub

  ''' <summary>
  ''' Status 0 keeps the handle and sets the type. Each other listed status checks the handle in and
  ''' clears it before throwing or retrying. Status -25 leaves without throwing, with the handle
  ''' cleared and LicenseType unchanged.
  ''' </summary>
  Protected Overrides Sub DoCheckout(ByVal tryRoamingByDefault As Boolean)

    If IsValid Then
      Throw New InvalidOperationException("License is already checked out.")
    End If

    If _licenseHandle = IntPtr.Zero Then
      ' Try checking out using the default checkout type.
      Dim licManager As IntPtr = DirectCast(LicenseManager, LicenseManager).RlmHandle

      ' The roaming license file must be in the license directory before checkout. It is created
      ' only if absent.
      WriteRoamingLicenseFile()
      If tryRoamingByDefault Then
        RLM.rlm_putenv("RLM_ROAM=0")
      End If

      _licenseHandle = RLM.rlm_checkout(licManager, ProductName, RequestedVersion.ToString(2), Count)

      Dim status As Integer = RLM.rlm_license_stat(_licenseHandle)

      Dim e As New Text.StringBuilder


      Select Case status
        Case 0
          UpdateLicenseType()
          Exit Sub
        Case -3
          Dim expDateStr As String = Runtime.InteropServices.Marshal.PtrToStringAnsi(RLM.rlm_license_exp(_licenseHandle))
          ' If the expiry string is null, the exception carries the current time. If it is present
          ' but unparsable, TryParse leaves DateTime.MinValue.
          Dim expDate As DateTime = DateTime.Now

          If Not expDateStr Is Nothing Then
            DateTime.TryParse(expDateStr, CultureInfo.InvariantCulture, DateTimeStyles.None, expDate)
          End If

          RLM.rlm_checkin(_licenseHandle)
          _licenseHandle = IntPtr.Zero

          Throw New LicenseIsExpiredException(New SecurityResult(status, MsgFromErrorCode(status)), "License has expired.", expDate)
        Case Else
          RLM.rlm_checkin(_licenseHandle)
          _licenseHandle = IntPtr.Zero

          e.Append("Unable to check out license." & vbCrLf)
          e.Append(MsgFromErrorCode(status))

          Select Case status
            Case -1
              ' The manager is reinitialized before throwing, so a later checkout sees any license
              ' files added since.
              LicenseManager.Initialize(LicenseManager.LicenseDirectoryName, LicenseManager.ActivationServerUri)
              Throw New CheckoutFailedException(New SecurityResult(status, MsgFromErrorCode(status)), String.Format("No license found for product {0}.", ProductName))
            ' Status -34 on the default path is retried once as a non-roaming checkout after
            ' reinitializing. Without default roaming it is reported as a checkout failure.
            Case -34
              If tryRoamingByDefault = False Then
                Throw New CheckoutFailedException(New SecurityResult(status, MsgFromErrorCode(status)), e.ToString.Trim)
              Else
                LicenseManager.Initialize(LicenseManager.LicenseDirectoryName, LicenseManager.ActivationServerUri)
                DoCheckout(False)
                Exit Sub
              End If
            ' Status -43 is the mirror case of -34. It is retried with default roaming when that
            ' was off, and otherwise raised as BadHostException.
            Case -43
              If tryRoamingByDefault = False Then
                LicenseManager.Initialize(LicenseManager.LicenseDirectoryName, LicenseManager.ActivationServerUri)
                DoCheckout(True)
                Exit Sub
              Else
                Throw New BadHostException(New SecurityResult(status, MsgFromErrorCode(status)), e.ToString.Trim)
              End If
            Case -6
              Throw New InvalidVersionException(New SecurityResult(status, MsgFromErrorCode(status)), e.ToString.Trim)
            Case -25
            Case Else
              Throw New CheckoutFailedException(New SecurityResult(status, MsgFromErrorCode(status)), e.ToString.Trim)
          End Select

      End Select
    Else
      ' Try to return the roaming license and checkout a new one.
      Checkin()
      LicenseManager.Initialize(LicenseManager.LicenseDirectoryName, LicenseManager.ActivationServerUri)
      DoCheckout(tryRoamingByDefault)
    End If

  End Sub

  ''' <summary>
  ''' An existing roam.lic is never overwritten. The path is built with a backslash, so
  ''' LicenseDirectoryName must not end in one.
  ''' </summary>
  Friend Sub WriteRoamingLicenseFile()
    Dim roamlicname As String = String.Format("{0}\roam.lic", LicenseManager.LicenseDirectoryName)
    If Not File.Exists(roamlicname) Then
      Using sw As New StreamWriter(roamlicname)
        sw.WriteLine("ISV garneria")
        sw.WriteLine("LICENSE garneria rlm_roam 1.0 permanent uncounted hostid=ANY ")
        sw.WriteLine("max_roam=14 _ck=<ROAM_LICENSE_CHECKSUM> sig=""<ROAM_LICENSE_SIGNATURE_PART1>")
        sw.WriteLine("<ROAM_LICENSE_SIGNATURE_PART2>""")
        sw.Close()
      End Using
    End If

  End Sub

  ''' <summary>
  ''' The Finally block clears the handle and marks the license Invalid even when rlm_checkin
  ''' throws. The exception is then rethrown unchanged.
  ''' </summary>
  Public Overrides Sub Checkin()
    Try
      If _licenseHandle <> IntPtr.Zero Then
        RLM.rlm_checkin(_licenseHandle)
        _licenseHandle = IntPtr.Zero
      End If
    Catch ex As Exception
      Throw
    Finally
      _licenseHandle = IntPtr.Zero
      LicenseType = LicenseType.Invalid
    End Try
  End Sub

  ''' <summary>
  ''' The current checkout is dropped, then a checkout of count 1 is made with RLM_ROAM set to -1,
  ''' or -100 when forced. Only a status of 0 keeps the new handle, and it is recorded as Network.
  ''' </summary>
  Public Overrides Sub ReturnRoaming(ByVal force As Boolean)
    Dim val As String = "-1"
    If force Then val = "-100"
    Checkin()
    RLM.rlm_putenv("RLM_ROAM=" & val)

    Dim lh As IntPtr = RLM.rlm_checkout(DirectCast(LicenseManager, LicenseManager).RlmHandle, ProductName, RequestedVersion.ToString(2), 1)

    Dim status As Integer = RLM.rlm_license_stat(lh)
    If status = 0 Then
      _licenseHandle = lh
      LicenseType = LicenseType.Network
    Else
      LicenseType = LicenseType.Invalid
      Dim m As String = MsgFromErrorCode(status)
      Throw New RoamingFailedException(New SecurityResult(status, m))
    End If

  End Sub

  ''' <summary>
  ''' Zero or negative days are rejected. For example, 7 sets RLM_ROAM=7 before a checkout. If that
  ''' checkout succeeds it is checked in again, and DoCheckout(True) performs the checkout that
  ''' stays held.
  ''' </summary>
  Public Overrides Sub Roam(ByVal days As Integer)
    If days <= 0 Then Throw New ArgumentOutOfRangeException("days", "Days should be a positive integer.")
    If RLM.rlm_license_roaming(_licenseHandle) = 1 Then
      Throw New RoamingFailedException(New SecurityResult, "The license is already roaming.")
    End If

    Checkin()
    RLM.rlm_putenv("RLM_ROAM=" + days.ToString)


    Dim licManager As IntPtr = DirectCast(LicenseManager, LicenseManager).RlmHandle
    _licenseHandle = RLM.rlm_checkout(licManager, ProductName, RequestedVersion.ToString(2), Count)

    Dim status As Integer = RLM.rlm_license_stat(_licenseHandle)

    If status = 0 Then
      Checkin()
      LicenseManager.Initialize(LicenseManager.LicenseDirectoryName, LicenseManager.ActivationServerUri)
      DoCheckout(True)
    Else
      RLM.rlm_checkin(_licenseHandle)
      _licenseHandle = IntPtr.Zero
      MsgFromErrorCode(status)
      Throw New RoamingFailedException(New SecurityResult(status, MsgFromErrorCode(status)))
    End If

  End Sub

  ''' <summary>
  ''' The host id and the "userName=&lt;name&gt;;" text are copied to unmanaged ANSI memory and
  ''' attached to the activation handle as options 2 and 5. The Finally block frees both and
  ''' destroys the handle whether rlm_activate returns or throws.
  ''' </summary>
  Public Overloads Sub Activate(ByVal activationKey As String, ByVal hostId As String)
    Dim licManager As IntPtr = DirectCast(LicenseManager, LicenseManager).RlmHandle

    ' The buffer has 3074 bytes because of inclusive bounds. rlm_activate fills it with the
    ' license text.
    Dim alf(3073) As Byte

    Dim actHandle As IntPtr

    Dim rc As Integer
    RLM.rlm_putenv("RLM_EXTENDED_ERROR_MESSAGES=1")
    Dim phostid As IntPtr = Runtime.InteropServices.Marshal.StringToHGlobalAnsi(hostId)
    actHandle = RLM.rlm_act_new_handle(licManager)
    RLM.rlm_act_set_handle(actHandle, 2, phostid)
    Dim userName As String = Environment.UserName
    Dim pUserName As IntPtr = Runtime.InteropServices.Marshal.StringToHGlobalAnsi($"userName={userName};")
    RLM.rlm_act_set_handle(actHandle, 5, pUserName)
    Try
      rc = RLM.rlm_activate(licManager, LicenseManager.ActivationServerUri.AbsoluteUri, activationKey, CType(Count, Integer), alf, actHandle)
    Finally
      RLM.rlm_act_destroy_handle(actHandle)
      Runtime.InteropServices.Marshal.FreeHGlobal(pUserName)
      Runtime.InteropServices.Marshal.FreeHGlobal(phostid)
    End Try

    ' A non-negative rc writes <directory>\<product>.lic. FileMode.Create replaces any earlier
    ' file, and the whole buffer is decoded as ASCII and written.
    If rc >= 0 Then

      Using licFileStream As New FileStream(LicenseManager.LicenseDirectoryName & "\" & ProductName & ".lic", FileMode.Create)
        Using writer As New StreamWriter(licFileStream)
          Dim str As String = (New System.Text.ASCIIEncoding).GetString(alf)
          writer.Write(str)
        End Using
      End Using

    Else
      Dim msg As String = MsgFromErrorCode(rc)
      Throw New ActivationFailedException(New SecurityResult(rc, msg))
    End If

  End Sub

  ''' <summary>
  ''' This is the same flow as the overload above, but instead of a host id, option 6 is set to the
  ''' value 1. Only the user-name memory needs freeing here.
  ''' </summary>
  Public Overrides Sub Activate(ByVal activationKey As String)
    Dim licManager As IntPtr = DirectCast(LicenseManager, LicenseManager).RlmHandle

    Dim alf(3073) As Byte

    Dim actHandle As IntPtr

    Dim rc As Integer
    RLM.rlm_putenv("RLM_EXTENDED_ERROR_MESSAGES=1")
    actHandle = RLM.rlm_act_new_handle(licManager)
    RLM.rlm_act_set_handle(actHandle, 6, New IntPtr(1))
    Dim userName As String = Environment.UserName
    Dim pUserName As IntPtr = Runtime.InteropServices.Marshal.StringToHGlobalAnsi($"userName={userName};")
    RLM.rlm_act_set_handle(actHandle, 5, pUserName)
    Try
      rc = RLM.rlm_activate(licManager, LicenseManager.ActivationServerUri.AbsoluteUri, activationKey, CType(Count, Integer), alf, actHandle)
    Finally
      RLM.rlm_act_destroy_handle(actHandle)
      Runtime.InteropServices.Marshal.FreeHGlobal(pUserName)
    End Try

    If rc >= 0 Then
      Using licFileStream As New FileStream(LicenseManager.LicenseDirectoryName & "\" & ProductName & ".lic", FileMode.Create)
        Using writer As New StreamWriter(licFileStream)
          Dim str As String = (New System.Text.ASCIIEncoding).GetString(alf)
          writer.Write(str)
        End Using
      End Using

    Else
      Dim msg As String = MsgFromErrorCode(rc)
      Throw New ActivationFailedException(New SecurityResult(rc, msg))
    End If

  End Sub

  ''' <summary>
  ''' Revokes the product's activation on the activation server. A non-zero rc is turned into a
  ''' message by the Visual Basic ErrorToString function.
  ''' </summary>
  Public Overrides Sub Release()
    Dim licManager As IntPtr = DirectCast(LicenseManager, LicenseManager).RlmHandle
    If licManager = IntPtr.Zero Then Throw New InvalidOperationException("LicenseManager is not initialized.")
    Dim rc As Integer = RLM.rlm_act_revoke(licManager, LicenseManager.ActivationServerUri.AbsoluteUri, ProductName)
    If rc <> 0 Then
      If rc > 2147483647 Then
        Throw New SolbeLia.Interfaces.Security.ReleaseFailedException("Failed to release license for unknown reason.")
      Else
        Throw New SolbeLia.Interfaces.Security.ReleaseFailedException(ErrorToString(CType(rc, System.Int32)))
      End If
    End If
  End Sub

  ''' <summary>
  ''' The delegate is turned into a native function pointer, and rlm_act_refresh invokes
  ''' RefreshCallback once per license. Any collected error makes this throw. Status -1014 among the
  ''' errors deletes that license file and selects RehostCountExceededException. The manager is
  ''' reinitialized only when nothing is thrown.
  ''' </summary>
  Public Overrides Sub Refresh()
    _refreshErrors = New List(Of RefreshResult)
    Dim f As IntPtr = Marshal.GetFunctionPointerForDelegate(Of RlmExtra.RefreshCallback)(AddressOf RefreshCallback)
    Dim rc As Integer = RlmExtra.rlm_act_refresh(DirectCast(LicenseManager, LicenseManager).RlmHandle, "garneria", f)

    If _refreshErrors.Count > 0 Then
      Dim sb As New Text.StringBuilder
      For Each res As RefreshResult In _refreshErrors
        If Not String.IsNullOrEmpty(res.Message) Then
          sb.AppendLine(res.Message)
        End If
      Next

      Dim rehostCountExceeded As Boolean = False
      For Each res As RefreshResult In _refreshErrors
        If res.Status = -1014 Then
          rehostCountExceeded = True
          If File.Exists(res.LicenseFileFullName) Then File.Delete(res.LicenseFileFullName)
        End If
      Next

      If rehostCountExceeded Then
        Throw New RehostCountExceededException(_refreshErrors, sb.ToString)
      Else
        Throw New RefreshFailedException(_refreshErrors, sb.ToString)
      End If
    Else
      ' A positive rc with no recorded errors is reported as having no licenses to refresh.
      If rc > 0 And _refreshErrors.Count = 0 Then
        Throw New RefreshFailedException(_refreshErrors, "No licenses to refresh.")
      End If
    End If

    LicenseManager.Initialize(LicenseManager.LicenseDirectoryName, LicenseManager.ActivationServerUri)

  End Sub

  ''' <summary>
  ''' Statuses 0 and 1 count as success. Failures for a license file whose name contains "rlm_roam"
  ''' are ignored. Null native strings become empty strings in the recorded result.
  ''' </summary>
  Private Sub RefreshCallback(ByVal licenseFile As IntPtr, ByVal license As IntPtr, ByVal status As Integer)

    Select Case status
      Case 0, 1
        Trace.WriteLine("License was refreshed successfully.")
      Case Else
        Dim licFileName As String = String.Empty
        If licenseFile <> IntPtr.Zero Then
          licFileName = Marshal.PtrToStringAnsi(licenseFile)
          If licFileName.Contains("rlm_roam") Then Exit Sub
        End If
        Dim licString As String = String.Empty
        If license <> IntPtr.Zero Then
          licString = Marshal.PtrToStringAnsi(license)
        End If
        Dim errMsg As String = MsgFromErrorCode(status)
        _refreshErrors.Add(New RefreshResult(status, errMsg, licFileName, licString))
    End Select

  End Sub


  ''' <summary>
  ''' Returns Nothing when no license is held or the expiry is "permanent". Any other text is parsed
  ''' with the invariant culture, and DateTime.Parse throws if it is not a date.
  ''' </summary>
  Public Overrides ReadOnly Property ExpirationDate As Date?
    Get
      Dim result As Date? = Nothing
      If _licenseHandle <> IntPtr.Zero Then
        Dim expStr As String = Marshal.PtrToStringAnsi(RLM.rlm_license_exp(_licenseHandle))
        If Not expStr.Equals("permanent") Then
          result = DateTime.Parse(expStr, CultureInfo.InvariantCulture)
        End If
      End If
      Return result
    End Get
  End Property

  ''' <summary>
  ''' The base options are extended from the ";"-separated RLM option string. For example,
  ''' "a=1;b=2;" sets a=1 and b=2, and the trailing empty part is skipped. "k=v=w" gives key k and
  ''' value w, "flag" gives flag=flag, and a repeated key keeps its last value.
  ''' </summary>
  Public Overrides ReadOnly Property LicenseOptions As IDictionary(Of String, String)
    Get
      Dim options As IDictionary(Of String, String) = MyBase.LicenseOptions

      If _licenseHandle <> IntPtr.Zero Then
        Dim optionsStr As String = Marshal.PtrToStringAnsi(RLM.rlm_license_options(_licenseHandle))

        If Not String.IsNullOrEmpty(optionsStr) Then
          Dim parts() As String = optionsStr.Split(";"c)
          For Each part As String In parts
            If String.IsNullOrEmpty(part) Then Continue For
            Dim keyvalue() As String = part.Split("="c)
            Dim key As String = keyvalue.First
            Dim value As String = keyvalue.Last
            options(key) = value
          Next
        End If
      End If

      Return options
    End Get
  End Property

End Class
