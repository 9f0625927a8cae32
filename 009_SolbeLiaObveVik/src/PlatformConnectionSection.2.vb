' Holds the settings for a connection to the platform: tenant, region and server, the login method
' and credentials, and the company, collaborative space and access role that form the security
' context. Plain text values go through Property(name).Value. The two enum settings use
' TypedProperty, reading CachedValue and writing TypedValue. SecurityContext joins role, company
' and space into one dotted string, and CreateElement presets the authentication method, region
' and server attributes.
Imports <xmlns:cw="http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd">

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
            MyBase.New()
        End Sub

        <IsEditableProperty>
        <PropertyCategory("Connection")>
        Public Property TenantId As String
            Get
                ' Each string setting uses its own name as the key via NameOf, so renaming a
                ' property changes the key it is read and written under.
                Return Me.Property(nameof(TenantId)).Value
            End Get
            Set(value As String)
                Me.Property(nameof(TenantId)).Value = value
            End Set
        End Property
        <IsEditableProperty>
        <PropertyCategory("Connection")>
        Public Property Region As String
            Get
                Return Me.Property(nameof(Region)).Value
            End Get
            Set(value As String)
                Me.Property(nameof(Region)).Value = value
            End Set
        End Property


        <IsEditableProperty>
        <PropertyCategory("Connection")>
        Public Property Server As String
            Get
                Return Me.Property(nameof(Server)).Value
            End Get
            Set(value As String)
                Me.Property(nameof(Server)).Value = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Login")>
        Public Property AuthenticationMethod As PlatformAuthenticationMethod
            Get
                ' Reads the cached typed value while the setter writes TypedValue, so reads and
                ' writes go through different members of the same typed property.
                Return TypedProperty(Of PlatformAuthenticationMethod)(NameOf(AuthenticationMethod)).CachedValue
            End Get
            Set(value As PlatformAuthenticationMethod)
                TypedProperty(Of PlatformAuthenticationMethod)(NameOf(AuthenticationMethod)).TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Login")>
        Public Property Username As String
            Get
                Return Me.Property(nameof(Username)).Value
            End Get
            Set(value As String)
                Me.Property(nameof(Username)).Value = value
            End Set
        End Property

        ''' <summary>
        ''' IsPassword marks this editable property as a password. The value is still read and
        ''' written through Property(...).Value like the other strings.
        ''' </summary>
        <IsEditableProperty(IsPassword:=True)>
        <PropertyCategory("Login")>
        Public Property Password As String
            Get
                Return Me.Property(nameof(Password)).Value
            End Get
            Set(value As String)
                Me.Property(nameof(Password)).Value = value
            End Set
        End Property

        Public ReadOnly Property DecryptedPassord As String
            Get
                Return Me.Property(nameof(Password)).EncryptedExpression
            End Get
        End Property

        <IsEditableProperty>
        <PropertyCategory("SecurityContext")>
        Public Property CompanyName As String
            Get
                Return Me.Property(nameof(CompanyName)).Value
            End Get
            Set(value As String)
                Me.Property(nameof(CompanyName)).Value = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("SecurityContext")>
        Public Property CollaborativeSpaceName() As String
            Get
                Return Me.Property(nameof(CollaborativeSpaceName)).Value
            End Get
            Set(value As String)
                Me.Property(nameof(CollaborativeSpaceName)).Value = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("SecurityContext")>
        Public Property AccessRole() As PlatformAccessRole
            Get
                Return TypedProperty(Of PlatformAccessRole)(NameOf(AccessRole)).CachedValue
            End Get
            Set(value As PlatformAccessRole)
                TypedProperty(Of PlatformAccessRole)(NameOf(AccessRole)).TypedValue = value
            End Set
        End Property

        Public ReadOnly Property SecurityContext As String
            Get
                Dim role As String
                ' Maps each of the eight roles to its role string. Any other AccessRole value,
                ' such as an integer outside the enum, throws NotSupportedException instead of
                ' building a context.
                Select Case AccessRole
                    Case PlatformAccessRole.Reader : role = "VPLMViewer"
                    Case PlatformAccessRole.Contributor : role = "VPLMExperimenter"
                    Case PlatformAccessRole.Author : role = "VPLMCreator"
                    Case PlatformAccessRole.Leader : role = "VPLMProjectLeader"
                    Case PlatformAccessRole.RestrictedReader : role = "3DSRestrictedReader"
                    Case PlatformAccessRole.RestrictedContributor : role = "3DSRestrictedContributor"
                    Case PlatformAccessRole.RestrictedAuthor : role = "3DSRestrictedAuthor"
                    Case PlatformAccessRole.RestrictedLeader : role = "3DSRestrictedLeader"
                    Case Else : Throw New NotSupportedException($"AccessRole {AccessRole} is not supported.")
                End Select
                ' Example: Author with CompanyName Company1 and CollaborativeSpaceName Space1
                ' gives VPLMCreator.Company1.Space1. An unset name interpolates as empty, so a
                ' missing company gives VPLMCreator..Space1.
                Return $"{role}.{CompanyName}.{CollaborativeSpaceName}"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' A new connection element starts with PassportAuthentication as its authentication
            ' method and with a preset region and server. Every other setting is absent from the
            ' element when it is created.
            Return <cw:PlatformConnection Id=<%= Guid.NewGuid.ToString %>
                       AuthenticationMethod="PassportAuthentication"
                       Region="eu1"
                       Server="3dexperience.3ds.com"/>
        End Function
    End Class
End Namespace
