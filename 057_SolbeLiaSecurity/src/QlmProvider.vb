Imports System.ComponentModel
Imports SolbeLia.Security.Interop

Public Class QlmProvider
  Inherits ActivationProvider
  Dim _license As QlmLicenseWrapper

  Public ReadOnly Property SwKey() As String
    Get
      Return Get16CharacterSolidWorksSerial()
    End Get
  End Property
  Public Overrides ReadOnly Property HostId As String
    Get
      Return RlmLicense.HostId
    End Get
  End Property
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
    ' An invalid license keeps the current activation type. IsRoaming is updated for every license
    ' type here.
    If IsValid Then SelectedActivationType = ActivationType.Floating
    IsRoaming = RlmLicense.IsRoaming
    If RlmLicense.ExpirationDate.HasValue Then
      Me.ExpirationDate = RlmLicense.ExpirationDate.Value.ToString("d")
    Else
      ExpirationDate = String.Empty
    End If
    LicenseType = RlmLicense.LicenseTypeString
  End Sub
  Sub New()
    EnsureRegistryProductKeys()
    SetGlobalProviderType(ActivationProviderType.QLM)
    ' Must exist before InitLicense, which writes its settings.
    _license = New QlmLicenseWrapper(Me)
    ' Skips license and registry access inside the WPF designer.
    If (DesignerProperties.GetIsInDesignMode(Me) = False) Then
      ' Initialize license and registry
      SelectedActivationType = ActivationType.Internet
      InitLicense()
      InitRegistry()
      LoadRegistry()
      '  If RLM license hasn't been initialized, this is the first time ever
      '  Let the registry provider update the license and clear any error
      If Not IsValid Then
        UpdateRlmLicense()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Load the activation key, serial and licensing API
  ''' </summary>
  Protected Overrides Sub UpdateProperties()
    MyBase.UpdateProperties()
    ' Validity comes from the QLM wrapper here, while UpdateRlmLicense sets it from RLM, so
    ' whichever runs last wins.
    Me.SetValue(ActivationProvider.IsValidProperty, _license.IsValid)
  End Sub

  Public Overrides Function ActivateSingle() As ValidationResult

    Return Activate()
  End Function

  Public Overrides Function ActivateFloating() As ValidationResult
    Return ActivateRlmFloatingLicense()
  End Function

  Private Function Activate() As ValidationResult
    Dim vr As New ValidationResult()
    vr.Valid = False
    vr.Message = String.Empty

    Dim th As Exception = Nothing
    Try
      ' Properties are written even when validation fails, then the error is rethrown. Callers
      ' never receive a result with Valid = False.
      _license.Validate()
      vr.Valid = True
      vr.Message = "License activated."
    Catch ex As Exception
      th = ex
      vr.Valid = False
      vr.Message = ex.Message
    End Try

    ' Write the properties out to the registry
    UpdateProperties()

    If (th IsNot Nothing) Then
      Throw th
    End If
    Return vr
  End Function

  ''' <summary>
  ''' Load the publickey, productguid and access infromation
  ''' </summary>
  Protected Overrides Sub InitLicense()
    MyBase.InitLicense()
    _license.EncryptionKey = "{ENCRYPTION-KEY-PLACEHOLDER}"
    _license.ProductGuid = "{PRODUCT-GUID-PLACEHOLDER}"
    _license.ProductId = 1

    _license.MajorVersion = 5
    _license.MinorVersion = 0
    _license.LicensingVersion = "5.0.00"

    _license.CommunicationEncryptionKey = "{COMMUNICATION-KEY-PLACEHOLDER}"
    _license.ServerAddress = "http://licensing.example/qlm/qlmservice.asmx"
    ' The settings above are assigned before LoadKeys runs.
    _license.LoadKeys()

    If _license.IsValid Then
      ' Clear any errors and write out the activation key
      SetRegistryValue("ActivationKey", ActivationKey)
    End If
    ' Write the properties out to the registry
    UpdateProperties()
  End Sub

  Public Overrides Sub Release()
    If SelectedActivationType = ActivationType.Internet Then
      '  RLM licensing is forced with CE currently
      If ActivationProvider.ForceRlm Then
        SetValue(ActivationProvider.IsValidProperty, False)
        SetRegistryValue("ActivationProvider", "RLM")
        Exit Sub
      End If

      Try
        _license.Release()
        UpdateRlmLicense()
      Catch ex As Exception
        ' The registry reflects the partial state before the error propagates.
        UpdateProperties()
        Throw ex
      End Try
      UpdateProperties()
      Return
    ElseIf SelectedActivationType = ActivationType.Floating Then
      '  Return floating license
      Try
        RlmLicense.Release()
      Finally
        UpdateRlmLicense()
      End Try
    End If

  End Sub
  Public Overrides Sub Roam(ByVal days As Integer)
    If Me.RlmLicense Is Nothing Then Exit Sub
    Try
      ' Same toggle as RLM: roam, or return when already roaming.
      If Not IsRoaming Then
        Me.RlmLicense.Roam(days)
      Else
        Me.RlmLicense.ReturnRoaming()
      End If
    Finally
      UpdateRlmLicense()
    End Try
  End Sub
End Class
