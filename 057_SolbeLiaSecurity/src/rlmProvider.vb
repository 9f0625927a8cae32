Imports System.IO
Imports System.Timers
Imports SolbeLia.Security.Interop
Imports System.Net
Imports System.Management
Imports System.Security.Authentication

''' <summary>
''' RLM implementation of the activation provider
''' </summary>
Public Class RlmProvider
  Inherits ActivationProvider
  Private _refreshArgs As String
  Private _refreshingLicense As Boolean = False
  Private _refreshCallBack As ActivationProvider.RefreshCallBack

  Shared Sub New()
    '  Set TLS 1.2 which is required due to gov security changes Nov 2016
    Dim ssl = SslProtocols.Tls12
    ' SslProtocols.Tls12 and SecurityProtocolType.Tls12 share the same numeric value, so the cast
    ' selects TLS 1.2. The assignment is process-wide and replaces any other enabled protocols.
    Dim prot = CType(ssl, SecurityProtocolType)
    ServicePointManager.SecurityProtocol = prot
  End Sub

  Public Sub New()
    MyBase.New()
    EnsureRegistryProductKeys()

    SetGlobalProviderType(ActivationProviderType.RLM)
    ' Initialize license and registry
    SelectedActivationType = ActivationType.Internet
    InitLicense()
    InitRegistry()
    LoadRegistry()
    '  If RLM license hasn't been initialized, this is the first time ever
    '  Let the registry provider update the license and clear any error
    If Not IsValid Then
      ' The first call creates and initializes the RLM license object; later calls only refresh
      ' it.
      UpdateRlmLicense()
    End If
  End Sub

  Public Overrides Sub UpdateRlmLicense()
    '  Create RLM license if necessary
    If RlmLicense Is Nothing Then
      CreateRlmLicense()
      '  Set the product name and serial
      RlmLicense.Initialize(Me.ProductName)
      NotifyPropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("HostId"))
    Else
      RlmLicense.UpdateLicense()
    End If

    SetValue(ActivationProvider.IsValidProperty, RlmLicense.IsLicenseValid)
    ' Roaming counts as floating. Any other type string leaves SelectedActivationType unchanged,
    ' and IsRoaming is only refreshed for floating or roaming licenses.
    Select Case RlmLicense.LicenseTypeString
      Case "NodeLocked"
        SelectedActivationType = ActivationType.Internet

      Case "Floating", "Roaming"
        SelectedActivationType = ActivationType.Floating
        IsRoaming = RlmLicense.IsRoaming

    End Select
    If RlmLicense.ExpirationDate.HasValue Then
      ' "d" is the current culture's short date pattern, so the stored text varies by locale.
      Me.ExpirationDate = RlmLicense.ExpirationDate.Value.ToString("d")
    Else
      ExpirationDate = String.Empty
    End If
    Me.LicenseType = RlmLicense.LicenseTypeString
  End Sub

  ''' <summary>
  ''' Runs on a worker thread, so the callback also runs there, not on the UI thread. Activator
  ''' errors are ignored. The flag is cleared even on failure so a later refresh is allowed.
  ''' </summary>
  Private Sub DoRefreshLicense()
    Try
      '  Note: RunActivator sets the RLM license object and updates status
      RunActivator("a", _refreshArgs)
    Catch ex As Exception
    End Try
    _refreshArgs = String.Empty
    _refreshingLicense = False
    If _refreshCallBack IsNot Nothing Then
      '  Signal that the refresh has completed
      Try
        _refreshCallBack.Invoke()
      Catch ex As Exception
      End Try
      ' Cleared so the callback fires at most once per refresh.
      _refreshCallBack = Nothing
    End If
  End Sub

  Public Overrides Sub RefreshLicense(callback As ActivationProvider.RefreshCallBack)
    ' When a refresh is not allowed, the callback is never invoked.
    If Not CanRefreshLicense Then Exit Sub

    ' Set before the thread starts so a second call is rejected by CanRefreshLicense.
    _refreshingLicense = True
    Dim args = CreateActivatorArguments("a")
    _refreshCallBack = callback
    _refreshArgs = args
    Dim th As New System.Threading.Thread(AddressOf DoRefreshLicense)
    th.Start()
  End Sub
  Public Overrides ReadOnly Property CanRefreshLicense() As Boolean
    Get
      ' Only node-locked licenses with a stored key and an existing RLM file in
      ' LicenseFileDirectory can be refreshed.
      If _refreshingLicense = False AndAlso SelectedActivationType = ActivationType.Internet Then
        If Not String.IsNullOrEmpty(ActivationKey) Then
          Dim rlmFileName = GetRLMFileName()
          Dim directory As String
          directory = LicenseFileDirectory
          Dim path1 As String = directory & Path.DirectorySeparatorChar & rlmFileName
          If File.Exists(path1) Then
            CanRefreshLicense = True
            Exit Property
          End If
        End If

      End If
      CanRefreshLicense = False
    End Get
  End Property

  Public Overrides Sub Release()
    If SelectedActivationType = ActivationType.Internet Then
      '  Return node-locked license
      RunActivator("r", "")
      Me.RlmLicense.Release()
      UpdateRlmLicense()
    ElseIf SelectedActivationType = ActivationType.Floating Then
      Try
        '  Return floating license
        RlmLicense.Release()
      Finally
        ' Status is reloaded even if the release throws.
        UpdateRlmLicense()
      End Try
    End If
  End Sub

  Public Overrides Function ActivateSingle() As ValidationResult
    Dim res As New ValidationResult()
    Try
      RunActivator("a", "")
    Catch ex As Exception
      res.Valid = False
      res.Message = ex.Message
      ' On failure, license state is not reloaded and stays as before.
      Return res
    End Try

    UpdateRlmLicense()
    ' Success is judged by the reloaded license state, not by the activator call.
    res.Valid = IsValid
    If IsValid Then
      res.Valid = True
      res.Message = "License activated."
    Else
      res.Valid = False
      res.Message = "License activation failed."
    End If
    Return res
  End Function

  ''' <summary>
  ''' Floating licenses are activated by the RLM system automatically.
  ''' Here all we want to do is load the registry info into the license
  ''' object so it can get the hostId
  ''' </summary>
  Public Overrides Function ActivateFloating() As ValidationResult
    Return ActivateRlmFloatingLicense()
  End Function

  Public Overrides Sub Roam(ByVal days As Integer)
    If Me.RlmLicense Is Nothing Then Exit Sub
    Try
      ' Acts as a toggle: roams when not roaming, otherwise returns the roamed license and ignores
      ' days.
      If Not IsRoaming Then
        Me.RlmLicense.Roam(days)
      Else
        Me.RlmLicense.ReturnRoaming()
      End If
    Finally
      UpdateRlmLicense()
    End Try
  End Sub

  Public Overrides ReadOnly Property HostId() As String
    Get
      HostId = RlmLicense.HostId
    End Get
  End Property

End Class
