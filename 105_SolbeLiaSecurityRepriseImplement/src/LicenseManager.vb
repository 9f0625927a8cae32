' Wraps the RLM native licensing library behind LicenseManagerBase. Initialize opens an RLM handle
' on the license directory and this assembly's folder, then registers an automatic heartbeat whose
' callback sends each status to the matching License. GetAvailableProducts walks RLM's product
' list into ProductInfo objects, and CreateLicense hands out License objects bound to this
' manager. The native handle is the shared state: Terminate closes it and resets it to zero, and
' the product query works only while it is nonzero. UpdateHostId gets the host identifier through
' the API and falls back to an external executable.
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Security.Common
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports SolbeLia.Security.Reprise
Imports System.Diagnostics

Public Class LicenseManager
    Inherits LicenseManagerBase
    
    Friend Const IsvName = "garneria"
    
    Private _isInitialized As Boolean = False
    ''' <summary>
    ''' Native RLM session handle. Zero means no open session, which both Terminate and
    ''' GetAvailableProducts check.
    ''' </summary>
    Private _rlmHandle As IntPtr

    Public ReadOnly Property IsInitialized As Boolean
        Get
            return _isInitialized
        End Get
    End Property

    Public ReadOnly Property RlmHandle() As IntPtr
        Get
            return _rlmHandle
        End Get
    End Property

    ''' <summary>
    ''' Held in a field so the delegate stays referenced while native code keeps the function
    ''' pointer made from it. A local would leave it open to garbage collection.
    ''' </summary>
    Private _notifyCallback As RlmExtra.HeartbeatCallback

    Public Overrides Function GetAvailableProducts() As IProductInfo()

        ' Without a live handle this falls through to the InvalidOperationException at the end.
        If RLMHandle <> IntPtr.Zero

            Dim resultList As New List(Of IProductInfo)

            ' see: https://www.reprisesoftware.com/rlm_toolkit/html/license-list-functions.html#rlm-product-list

            Dim products = RLM.rlm_products(_rlmHandle, VbNullString, VbNullString)
            Dim productName As String
            Dim versionString As String
            Dim expirationDateString As String
            Dim expirationDate As DateTime?
            
            If products <> IntPtr.Zero Then
                ' The cursor starts on the first entry. The do-while reads it before
                ' rlm_product_next is called, and a negative return from that call ends the loop.
                RLM.rlm_product_first(products)

                Do
                    productName = Marshal.PtrToStringAnsi(RLM.rlm_product_name(products))
                    ' rlm_roam entries are skipped and never appear in the result.
                    if productName <> "rlm_roam" then
                        versionString = Marshal.PtrToStringAnsi(RLM.rlm_product_ver(products))
                        expirationDateString = Marshal.PtrToStringAnsi(RLM.rlm_product_exp(products))
                        expirationDate = Nothing
                        ' "permanent" leaves expirationDate as Nothing. An unparsable date also
                        ' leaves it Nothing instead of failing.
                        If expirationDateString <> "permanent"
                            Dim convertedExpirationDate As DateTime
                            if DateTime.TryParse(expirationDateString, convertedExpirationDate) then
                                expirationDate = convertedExpirationDate
                            End If
                        end if
                    
                        Dim count = RLM.rlm_product_count(products)
                        Dim used = RLM.rlm_product_current_inuse(products)
                        resultList.Add(
                        New SolbeLia.Security.Common.ProductInfo(productName, count, used,  New Version(versionString), expirationDate)
                            )
                    End If

                Loop While RLM.rlm_product_next(products) >= 0

                ' The list is freed only when one was obtained, after the whole walk.
                RLM.rlm_products_free(products)

            End If

            Return resultList.ToArray
        End If

        Throw New InvalidOperationException("Failed to get product names: RLM not initialized.")
    End Function

    

    Protected Overrides Function CreateLicense(productName As String, ByVal version As Version, ByVal count As Int32) As ILicense
        Return New License(Me, productName, version, count)
    End Function

    Public Overrides Sub Initialize(licenseDirectoryName As String, activationServerUri As Uri)
        _isInitialized = True

        MyBase.Initialize(licenseDirectoryName, activationServerUri)

        ' Closes any handle left from an earlier Initialize before a new one is opened, so
        ' re-initializing does not leave two sessions.
        Terminate()

        ' Creating this directory is best effort. A lack of access is only traced, and
        ' initialization continues.
        Dim rlmRootDirectoryName = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Reprise"
        If Not Directory.Exists(rlmRootDirectoryName) Then
            Try
                Directory.CreateDirectory(rlmRootDirectoryName)
            Catch ex As UnauthorizedAccessException
                Trace.WriteLine("Failed to create top-level directory for rehostable host-id's.")
            End Try
        End If

        Dim ourLocation = MyBase.GetType().Assembly.Location
        Dim ourDirectordyName = Path.GetDirectoryName(ourLocation)
        _rlmHandle = RLM.rlm_init(licenseDirectoryName, ourDirectordyName, String.Empty)
    
        If _rlmHandle = IntPtr.Zero Then
            Throw New SecurityException("Initializing RLMhandle failed!")
        End If
    
        _notifyCallback = AddressOf HeartbeatCallback
        ' Passed to rlm_auto_hb together with the flag and a native pointer to HeartbeatCallback.
        Dim heartbeatInterval = 30 'seconds
        Dim notifyStartedFlag = 1
        RlmExtra.rlm_auto_hb(_rlmHandle, heartbeatInterval, notifyStartedFlag, Marshal.GetFunctionPointerForDelegate(Of RlmExtra.HeartbeatCallback)(_notifyCallback))
    
    End Sub

    Private Sub Terminate()
        If _rlmHandle.Equals(IntPtr.Zero) Then Return
        RLM.rlm_close(_rlmHandle)
        _rlmHandle = IntPtr.Zero
    End Sub

    Private Sub HeartbeatCallback(rlmHandle As IntPtr, licenseHandle As IntPtr, status As Integer) 
        ' Works on an array snapshot of the registered licenses, each cast to License. The first
        ' one whose handle matches gets the status. If none match, the call is ignored.
        Dim allLicenses = Licenses.Values.ToArray()
        For i As Integer = 0 To allLicenses.Length - 1
            Dim currentLicense = CType(allLicenses(i), License)
            If currentLicense.LicenseHandle = licenseHandle Then
                currentLicense.Heartbeat(status)
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Copies the fingerprint one character per byte into the native buffer, so a 10-character
    ''' value fills bytes 0 to 9. Returns 1 when there is no fingerprint or it exceeds 64
    ''' characters, and 0 otherwise.
    ''' </summary>
    Private Function HostIdCallback(hostIdReference As IntPtr, rlmHandle As IntPtr) As Integer
        Dim fingerprintValue = FingerPrint.Value()

        If fingerprintValue Is Nothing OrElse fingerprintValue.Length > 64 Then
            Return 1
        End If

        For i As Integer = 0 To fingerprintValue.Length - 1
            Marshal.WriteByte(hostIdReference, i, CType(AscW(fingerprintValue(i)), Byte))
        Next

        Return 0
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Base disposal runs first, and then the native session is closed.
        MyBase.Dispose(disposing)
        Terminate()
    End Sub

    ' see: https://www.reprisesoftware.com/rlm_toolkit/html/license-functions.html#rlm-hostid
    Private Function GetHostIdWithApi() As String

        ' Host-id types are tried in this order. The first result that is not "invalid" wins. If
        ' all three fail, the last attempt's text is returned.
        Dim retvals As Int32() = {14, 1, 3}

        Dim retval = String.Empty
        
        For Each i In retvals
            Dim returnbuf(76) As Byte
            RLM.rlm_hostid(_rlmHandle, i, returnbuf)
            ' The text is decoded up to the first zero byte of the 77-byte buffer.
            Dim Index As Integer = Array.IndexOf(returnbuf, CByte(0))
            retval = New ASCIIEncoding().GetString(returnbuf, 0, Index)
            ' For type 3, only the text from the first space onward is kept, so "a b" becomes "
            ' b".
            If i = 3 Then
                Dim position = retval.IndexOf(" "c)
                If position >= 0 Then
                    retval = retval.Substring(position)
                End If
            End If
            If Not retval.Equals("invalid") Then
                Exit For
            End If
        Next
        Return retval
    End Function

    Private Function GetHostIdUsignExe() As String
        Dim ourDirectordyName = Path.GetDirectoryName(MyBase.GetType().Assembly.Location)
        Dim exeName = $"{ourDirectordyName}\rlmhostid.exe"
        If Not File.Exists(exeName) Then
            Throw New FileNotFoundException("Failed to get host id: rlmhostid.exe not found!", exeName)
        End If

        ' Runs the tool quietly with no window and captures only standard output. The whole output
        ' is read after the process exits.
        Dim startInfo = New ProcessStartInfo(exeName, "-q") With {.CreateNoWindow = True, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = False}
        Dim proc = Process.Start(startInfo)

        proc.WaitForExit()

        Dim result = proc.StandardOutput.ReadToEnd()
        ' Only the part before the first space is kept, so "abc def" becomes "abc".
        If result.Contains(" ") Then
            result = result.Split(" "c).First()  'depends on OS
        End If
        Return result
    End Function

    Protected Overrides Sub UpdateHostId()
        MyBase.UpdateHostId()

        Dim result  as String
        ' Any exception from the API path switches to the executable. A FileNotFoundException from
        ' that path propagates out of UpdateHostId.
        try
            result = GetHostIdWithApi()
        Catch ex as Exception
            result = GetHostIdUsignExe()
        End Try

        SetHostId(result)
    End Sub

    
End Class
