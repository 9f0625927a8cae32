' Reads and writes settings as string values under one fixed registry key in HKEY_LOCAL_MACHINE
' and exposes them as shared typed properties. Each getter fetches the raw text through GetValue,
' parses it and bounds it with Clamp. Each setter clamps numeric input and writes through one of
' the Set helpers. Nothing is cached, so every access opens the key again, and read or write
' failures are only traced, never thrown. RefreshIntervalInMinutes reads IsTraceEnabled to choose
' its lower bound.
Imports System.Globalization
Imports Microsoft.Win32
Imports SolbeLia.Library

Public Class SettingsHelper
    Private Const REFRESH_SERVICE_SUBKEY_NAME As String = "SOFTWARE\GarneRia Software\Network License Manager"

    ''' <summary>
    ''' Negative values are replaced by defaultValue before the range check, so the default is also
    ''' bounded by min and max. Example: Clamp(-1, 30, 365, 365) gives 365, while Clamp(10, 30, 365,
    ''' 365) gives 30.
    ''' </summary>
    Private Shared Function Clamp(value As Integer, min As Integer, max As Integer, defaultValue As Integer) As Integer
        Dim v = value
        If (v < 0) Then
            v = defaultValue
        End If
        If (v < min) Then
            Return min
        End If

        If (v > max) Then
            Return max
        End If

        Return v
    End Function

    ''' <summary>
    ''' A null or empty stored value yields valueWhenEmpty, but if opening or reading the key
    ''' throws, result is still String.Empty, so callers then get an empty string instead of
    ''' valueWhenEmpty.
    ''' </summary>
    Private Shared Function GetValue(valueName As String, Optional valueWhenEmpty As String = "") As String
        Dim result As String = String.Empty
        Try
            Using registryKey = RegistryHelper.GetRegistryKey(REFRESH_SERVICE_SUBKEY_NAME, Registry.LocalMachine, False)
                result = RegistryHelper.ReadRegistryValue(registryKey, valueName, False)
                If String.IsNullOrEmpty(result) Then
                    Return valueWhenEmpty
                End If
            End Using
        Catch ex As Exception
            Dim message = String.Format("Failed to read value '{0}' from registy: '{1}'", valueName, ex.Message)
            Trace.WriteLine(message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' The number is written as invariant-culture text; errors such as lacking write access to the
    ''' key are traced and swallowed.
    ''' </summary>
    Private Shared Sub SetIntegerValue(valueName As String, value As Integer)
        Try
            Using registryKey = RegistryHelper.GetRegistryKey(REFRESH_SERVICE_SUBKEY_NAME, Registry.LocalMachine, True)
                RegistryHelper.WriteRegistryValue(registryKey, valueName, value.ToString(CultureInfo.InvariantCulture))
            End Using
        Catch ex As Exception
            Dim message = String.Format("Failed to write value '{0}' to registy: '{1}'", valueName, ex.Message)
            Trace.WriteLine(message)
        End Try
    End Sub

    ''' <summary>
    ''' Convert.ToString writes "True" or "False", which Boolean.TryParse in IsTraceEnabled reads
    ''' back.
    ''' </summary>
    Private Shared Sub SetBooleanValue(valueName As String, value As Boolean)
        Try
            Using registryKey = RegistryHelper.GetRegistryKey(REFRESH_SERVICE_SUBKEY_NAME, Registry.LocalMachine, True)
                RegistryHelper.WriteRegistryValue(registryKey, valueName, Convert.ToString(value, CultureInfo.InvariantCulture))
            End Using
        Catch ex As Exception
            Dim message = String.Format("Failed to write value '{0}' to registy: '{1}'", valueName, ex.Message)
            Trace.WriteLine(message)
        End Try
    End Sub

    Private Shared Sub SetStringValue(valueName As String, value As String)
        Try
            Using registryKey = RegistryHelper.GetRegistryKey(REFRESH_SERVICE_SUBKEY_NAME, Registry.LocalMachine, True)
                RegistryHelper.WriteRegistryValue(registryKey, valueName, value)
            End Using
        Catch ex As Exception
            Dim message = String.Format("Failed to write value '{0}' to registy: '{1}'", valueName, ex.Message)
            Trace.WriteLine(message)
        End Try
    End Sub

    Public Shared Property ActivateForDays() As Integer
        Get
            Dim result = -1
            ' TryParse sets result to 0 when the text is empty or not a number, so a missing value
            ' clamps up to 30 rather than taking the default 365; only a stored negative number
            ' yields 365.
            Int32.TryParse(GetValue("ActivateForDays"), result)
            Return Clamp(result, 30, 365, 365)
        End Get
        Set
            Dim v = Clamp(value, 30, 365, 365)
            SetIntegerValue("ActivateForDays", v)
        End Set
    End Property

    Public Shared Property RefreshIntervalInMinutes() As Integer
        Get
            Dim minimumAllowedRefreshIntervalInMinutes = 60

            ' With tracing on, the read minimum drops from 60 to 3 minutes, while the setter still
            ' raises anything under 1440 to 1440.
            If IsTraceEnabled Then
                minimumAllowedRefreshIntervalInMinutes = 3
            End If

            Dim result = -1
            Int32.TryParse(GetValue("RefreshInterval"), result)
            ' The range is 60 (or 3) to 525600 minutes; a stored negative gives 4320, three days,
            ' while a missing value parses to 0 and becomes the minimum.
            Return Clamp(result, minimumAllowedRefreshIntervalInMinutes, 1440 * 365, 1440 * 3)
        End Get
        Set
            Dim v = Clamp(value, 1440, 1440 * 365, 1440 * 3)
            SetIntegerValue("RefreshInterval", v)
        End Set
    End Property

    Public Shared Property ServerPort() As Integer
        Get
            Dim result = -1
            ' An empty value arrives as "-1" and parses to -1, which Clamp turns into the
            ' default 5053.
            Int32.TryParse(GetValue("ServerPort", "-1"), result)
            ' A stored or unparseable 0 passes through unchanged because the lower bound is -1;
            ' the upper bound allows 65536.
            Return Clamp(result, -1, 65536, 5053)
        End Get
        Set
            Dim v = Clamp(value, 0, 65536, 5053)
            SetIntegerValue("ServerPort", v)
        End Set
    End Property

    Public Shared Property ISVPort() As Integer
        Get
            Dim result = -1
            Int32.TryParse(GetValue("ISVPort", "-1"), result)
            ' Same rules as ServerPort, with 5055 as the default.
            Return Clamp(result, -1, 65536, 5055)
        End Get
        Set
            Dim v = Clamp(value, 0, 65536, 5055)
            SetIntegerValue("ISVPort", v)
        End Set
    End Property

    Public Shared Property ActivationServerUrl() As String
        Get
            Dim value = GetValue("ActivationServerUrl")
            Return value
        End Get
        Set
            SetStringValue("ActivationServerUrl", value)
        End Set
    End Property

    Public Shared Property IsTraceEnabled() As Boolean
        Get
            Dim value = GetValue("Trace")
            Dim result = False
            ' Parsing ignores case; any other text, or a failed read, leaves result False.
            Boolean.TryParse(value, result)
            Return result
        End Get
        Set(value As Boolean)
            SetBooleanValue("Trace", value)
        End Set
    End Property
End Class
