' Holds the connection and login settings for a platform service, each stored as a named property
' of the section's XML element. Text properties read and write Value directly. The
' AuthenticationMethod and AccessRole getters return CachedValue, while their setters write
' TypedValue. SecurityContext is derived from AccessRole, CompanyName and CollaborativeSpaceName.
' A new element starts with AuthenticationMethod, Region and Server already set.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class PlatformConnectionSection
  Inherits ConnectionSectionBase

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

  <IsEditableProperty>
  <PropertyCategory("Connection")>
  Public Property TenantId As String
    Get
      ' Returns the element's stored string for "TenantId"; the other text properties read their
      ' own names the same way.
      Return Me.Property("TenantId").Value
    End Get
    Set(value As String)
      Me.Property("TenantId").Value = value
    End Set
  End Property

  <IsEditableProperty>
  <PropertyCategory("Connection")>
  Public Property Region As String
    Get
      Return Me.Property("Region").Value
    End Get
    Set(value As String)
      Me.Property("Region").Value = value
    End Set
  End Property

  <IsEditableProperty>
  <PropertyCategory("Connection")>
  Public Property Server As String
    Get
      Return Me.Property("Server").Value
    End Get
    Set(value As String)
      Me.Property("Server").Value = value
    End Set
  End Property

  <IsEditableProperty>
  <PropertyCategory("Login")>
  Public Property AuthenticationMethod As PlatformAuthenticationMethod
    Get
      ' The getter reads the cached typed value, whereas the setter writes through TypedValue;
      ' AccessRole below follows the same split.
      Return TypedProperty(Of PlatformAuthenticationMethod)("AuthenticationMethod").CachedValue
    End Get
    Set(value As PlatformAuthenticationMethod)
      TypedProperty(Of PlatformAuthenticationMethod)("AuthenticationMethod").TypedValue = value
    End Set
  End Property

  <IsEditableProperty>
  <PropertyCategory("Login")>
  Public Property Username As String
    Get
      Return Me.Property("Username").Value
    End Get
    Set(value As String)
      Me.Property("Username").Value = value
    End Set
  End Property

  ''' <summary>
  ''' Marked as a password for the property editor; like the other text settings, it is stored under
  ''' its own name.
  ''' </summary>
  <IsEditableProperty(IsPassword:=True)>
  <PropertyCategory("Login")>
  Public Property Password As String
    Get
      Return Me.Property("Password").Value
    End Get
    Set(value As String)
      Me.Property("Password").Value = value
    End Set
  End Property

  Public ReadOnly Property DecryptedPassord As String
    Get
      Return Me.Property("Password").EncryptedExpression
    End Get
  End Property

  <IsEditableProperty>
  <PropertyCategory("SecurityContext")>
  Public Property CompanyName As String
    Get
      Return Me.Property("CompanyName").Value
    End Get
    Set(value As String)
      Me.Property("CompanyName").Value = value
    End Set
  End Property

  <IsEditableProperty>
  <PropertyCategory("SecurityContext")>
  Public Property CollaborativeSpaceName As String
    Get
      Return Me.Property("CollaborativeSpaceName").Value
    End Get
    Set(value As String)
      Me.Property("CollaborativeSpaceName").Value = value
    End Set
  End Property

  <IsEditableProperty>
  <PropertyCategory("SecurityContext")>
  Public Property AccessRole As PlatformAccessRole
    Get
      Return TypedProperty(Of PlatformAccessRole)("AccessRole").CachedValue
    End Get
    Set(value As PlatformAccessRole)
      TypedProperty(Of PlatformAccessRole)("AccessRole").TypedValue = value
    End Set
  End Property

  ''' <summary>
  ''' Builds the security context as three dot-separated parts: a fixed prefix picked by AccessRole,
  ''' then CompanyName, then CollaborativeSpaceName. For example, Author with "Co1" and "Space1"
  ''' gives "VPLMCreator.Co1.Space1".
  ''' </summary>
  Public ReadOnly Property SecurityContext As String
    Get
      Dim securityContextPrefix As String
      Select Case AccessRole
        Case PlatformAccessRole.Reader : securityContextPrefix = "VPLMViewer"
        Case PlatformAccessRole.Contributor : securityContextPrefix = "VPLMExperimenter"
        Case PlatformAccessRole.Author : securityContextPrefix = "VPLMCreator"
        Case PlatformAccessRole.Leader : securityContextPrefix = "VPLMProjectLeader"
        Case PlatformAccessRole.RestrictedReader : securityContextPrefix = "3DSRestrictedReader"
        Case PlatformAccessRole.RestrictedContributor : securityContextPrefix = "3DSRestrictedContributor"
        Case PlatformAccessRole.RestrictedAuthor : securityContextPrefix = "3DSRestrictedAuthor"
        Case PlatformAccessRole.RestrictedLeader : securityContextPrefix = "3DSRestrictedLeader"
        ' Any AccessRole outside the eight listed values throws, so reading SecurityContext fails
        ' rather than yielding a context with no prefix.
        Case Else : Throw New NotSupportedException($"AccessRole {AccessRole} is not supported.")
      End Select
      ' The parts are not checked: an empty CompanyName gives "VPLMCreator..Space1".
      Return $"{securityContextPrefix}.{CompanyName}.{CollaborativeSpaceName}"
    End Get
  End Property

  Protected Overrides Function CreateElement() As XElement
    ' The preset attributes give a fresh connection its starting AuthenticationMethod, Region and
    ' Server; all other properties start absent.
    Dim e As XElement = <cw:PlatformConnection Id=<%= Guid.NewGuid().ToString %> AuthenticationMethod="PassportAuthentication" Region="eu1" Server="3dexperience.3ds.com"/>
    Return e
  End Function
End Class
End Namespace
