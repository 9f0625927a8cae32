Imports System.Globalization
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security

Partial Public Class RegistrySettings

    ''' <summary>
    ''' "automateworks" in any letter case is the top-level Security LicenseSource; every other name
    ''' has its own subsection under Security.
    ''' </summary>
    Public Property LicenseSourceFor(licensedApplicationName As String) As LicenseSource Implements IApplicationSettings.LicenseSourceFor
        Get
            If licensedApplicationName.ToLower = "automateworks" Then
                Return Me.LicenseSource
            End If

            Dim licenseSourceText As String = Me.Sections("Security").Sections(licensedApplicationName).Settings("LicenseSource").Value

            Return If(String.IsNullOrEmpty(licenseSourceText), CType(0, LicenseSource), CType([Enum].Parse(GetType(LicenseSource), licenseSourceText), LicenseSource))
        End Get
        Set(value As LicenseSource)
            If licensedApplicationName.ToLower = "automateworks" Then
                Me.LicenseSource = value
            Else
                Me.Sections("Security").Sections(licensedApplicationName).Settings("LicenseSource").Value = value.ToString()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same routing as LicenseSourceFor.
    ''' </summary>
    Public Property ActivationCodeFor(licensedApplicationName As String) As String Implements IApplicationSettings.ActivationCodeFor
        Get
            If licensedApplicationName.ToLower = "automateworks" Then
                Return Me.ActivationCode
            End If

            Return Me.Sections("Security").Sections(licensedApplicationName).Settings("ActivationCode").Value
        End Get
        Set(value As String)
            If licensedApplicationName.ToLower = "automateworks" Then
                Me.ActivationCode = value
            Else
                Me.Sections("Security").Sections(licensedApplicationName).Settings("ActivationCode").Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept under the ActivationServerUrl key; empty text gives Nothing.
    ''' </summary>
    Public Property ActivationServerUri As Uri Implements IApplicationSettings.ActivationServerUri
        Get
            Dim v As String = Me.ActivationServerUrl

            Return If(String.IsNullOrEmpty(v), Nothing, New Uri(v))
        End Get
        Set(value As Uri)
            Me.ActivationServerUrl = If(value Is Nothing, String.Empty, value.AbsoluteUri)
        End Set
    End Property

    Public Property ActivationTimeout As Integer Implements IApplicationSettings.ActivationTimeout
        Get
            Dim timeout As Integer = 0
            Integer.TryParse(Me.Sections("Security").Settings("ActivationTimeout").Value, timeout)
            Return timeout
        End Get
        Set(value As Integer)
            Me.Sections("Security").Settings("ActivationTimeout").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    ''' <summary>
    ''' The host name is kept under the LicenseManagerUrl key that the settings mode edits.
    ''' </summary>
    Public Property LicenseManagerHostName As String Implements IApplicationSettings.LicenseManagerHostName
        Get
            Return Me.LicenseManagerUrl
        End Get
        Set(value As String)
            Me.LicenseManagerUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Empty text reads as "Classic".
    ''' </summary>
    Public Property Theme As String Implements IApplicationSettings.Theme
        Get
            Dim v As String = Me.Sections("UserInterface").Settings("Theme").Value

            Return If(String.IsNullOrEmpty(v), "Classic", v)
        End Get
        Set(value As String)
            Me.Sections("UserInterface").Settings("Theme").Value = value
        End Set
    End Property

    Public Property ShowProfileOptions As Boolean Implements IApplicationSettings.ShowProfileOptions
        Get
            Dim v As String = Me.Sections("UserInterface").Settings("ShowProfileOptions").Value

            Return Not String.IsNullOrEmpty(v) AndAlso Convert.ToBoolean(v, CultureInfo.InvariantCulture)
        End Get
        Set(value As Boolean)
            Me.Sections("UserInterface").Settings("ShowProfileOptions").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    ''' <summary>
    ''' Whether a run writes each step's status into the configurator's status column; on unless the
    ''' General section says otherwise.
    ''' </summary>
    Public Overridable Property UpdateExcelStatusColumn As Boolean
        Get
            Dim v As String = Me.Sections("General").Settings("UpdateExcelStatusColumn").Value

            Return String.IsNullOrEmpty(v) OrElse Convert.ToBoolean(v, CultureInfo.InvariantCulture)
        End Get
        Set(value As Boolean)
            Me.Sections("General").Settings("UpdateExcelStatusColumn").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

End Class
